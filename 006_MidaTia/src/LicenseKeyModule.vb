Imports System.Configuration

''' <summary>
''' Validates a license key and company name taken from a license file, first through a web service
''' and, if that call fails, by checking fields stored at fixed character positions inside the key.
''' ReadLicenseFile fills the shared gsLicenseKey and gsCompanyName globals, which CheckLKThruWeb
''' and the Read...FromKey checks then read. Offline, ParseInfoFromLicenseKey must run
''' ChangeCompanyNametoNumber before the company check, then tests product, license type or date,
''' and version in that order, stopping at the first failure. On success the offline path saves the
''' key and name to the app config, and both success paths call AssignVariables.
''' </summary>
Module LicenseKeyModule
    ''' <summary>
    ''' Sum of the character codes of gsCompanyName; ChangeCompanyNametoNumber sets it and
    ''' ReadCompanyInfoFromKey compares the key's digits against it.
    ''' </summary>
    Public miInputtedCompanyName As Integer
    ''' <summary>
    ''' Message codes passed to ErrorInKey to pick which prompt is shown.
    ''' </summary>
    Public Const CompanyNameInputError As Integer = 1
    Public Const ProductCodeError As Integer = 2
    Public Const IncorrectDate As Integer = 3
    Public Const InvalidKey As Integer = 4
    Public Const InvalidCompanyFilter As Integer = 5
    Public Const InvalidVersion As Integer = 6
    ''' <summary>
    ''' Opened once when the module is first used; SaveToConfig writes through this shared object.
    ''' </summary>
    Private oConfig As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)

    Public Function ReadLicenseFile() As Boolean
        Dim bReturn As Boolean = False, sContent As String, iStart As Integer
        Try
            sContent = My.Computer.FileSystem.ReadAllText(gsLicenseFile)
            ' The file is expected to hold the company name after a colon, followed later by
            ' "LicenseKey:" and the key, e.g. "Company: Acme" then "LicenseKey: ABC..."; a match
            ' at position 0 or no match skips everything and returns False.
            iStart = sContent.IndexOf("LicenseKey")
            If iStart > 0 Then
                Dim sKey As String = sContent.Substring(iStart), iEnd As Integer
                iEnd = sKey.IndexOf(":")
                ' The key is everything after the first colon that follows "LicenseKey", trimmed.
                gsLicenseKey = sKey.Substring(iEnd + 1).Trim
                'since you read License Key successfully, read company name here
                sContent = sContent.Substring(0, iStart - 1)
                iEnd = sContent.IndexOf(":")
                sContent = sContent.Substring(iEnd + 1)
                gsCompanyName = sContent.Trim
                'Now Check LK thru webservice
                Const cNoWebAccess As String = "NoWebAccess"
                Dim sCheckLikthruWeb As String = CheckLKThruWeb()
                ' A failed web call yields "NoWebAccess", so only then is the key checked offline;
                ' any other reply except "Valid" is logged and rejected.
                If sCheckLikthruWeb = cNoWebAccess Then
                    If ParseInfoFromLicenseKey() Then
                        AddLine("License Key read from .lic file is valid")
                        AddLine("CompanyName: " & gsCompanyName)
                        bReturn = True
                    Else
                        AddLine("License Key File is incorrect.", 3)
                        bReturn = False
                    End If
                ElseIf sCheckLikthruWeb = "Valid" Then
                    AddLine("Ralrato Webservice returned that this LK is Valid")
                    AssignVariables()
                    bReturn = True
                Else
                    AddLine("Velvofen webservice returned: " & sCheckLikthruWeb, 2)
                    bReturn = False
                End If
            End If
        Catch ex As Exception
            ' Also reached when the file is missing or the key is too short for the fixed-position
            ' Substring calls in the offline checks.
            AddLine("License Key File is incorrect", 3)
            bReturn = False
        End Try
        Return bReturn
    End Function

    Public Function CheckLKThruWeb() As String
        ' Sets TLS 1.2 for the whole process before the service call.
        Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
        Try
            Dim oES As New LorleVik.BasicHttpsBinding_IESInfo
            Dim oCompanyInput As New LorleVik.CompanyInput
            oES.Timeout = 10000000
            oCompanyInput.LK = gsLicenseKey
            oCompanyInput.CompanyName = gsCompanyName
            oCompanyInput.Product = "ER"
            CheckLKThruWeb = oES.ValidLK(oCompanyInput)
            AddLine("CheckLKThru: " & CheckLKThruWeb)
            Return CheckLKThruWeb
        Catch ex As Exception
            AddLine("Error in CheckLK: " & ex.Message, 3)
            ' Any exception, including a timeout, maps to the value ReadLicenseFile treats as
            ' offline.
            Return "NoWebAccess"
        End Try
    End Function

    Public Function ParseInfoFromLicenseKey() As Boolean
        AddLine("Parsing License Key")
        Dim bReturn, bHasExpired As Boolean
        ' Must precede ReadCompanyInfoFromKey, which compares against the sum computed here.
        ChangeCompanyNametoNumber()
        If Not ReadCompanyInfoFromKey() Then
            Call ErrorInKey(CompanyNameInputError)
            bReturn = False
        ElseIf Not ReadProductCodeFromKey() Then
            Call ErrorInKey(ProductCodeError)
            bReturn = False
        ElseIf Not ReadLicenseTypeFromKey(bHasExpired) Then
            If bHasExpired Then
                Call ErrorInKey(IncorrectDate)
                bReturn = False
            Else
                Call ErrorInKey(InvalidKey)
                bReturn = False
            End If
        ElseIf Not ReadVersionFromKey() Then
            Call ErrorInKey(InvalidVersion)
            bReturn = False
        Else
            ' Only a key passing every check is written to the config file.
            Call AssignVariables()
            bReturn = True
            SaveToConfig("LicenseKey", gsLicenseKey)
            SaveToConfig("CompanyName", gsCompanyName)
        End If
        Return bReturn
    End Function

    Private Sub AssignVariables()
        GetDirectoryPath()
        goWQLConnection = ConnectToWMI("", "", "")
        GetDatabaseName()
        GetBaseFolder()
        DetermineSCCMVersion()
    End Sub

    Private Sub RunPopUp()
        Dim oProcess As New Process, sFile As String
        Try
            AddLine("Running Popup")
            sFile = gsDIR & "\bin\ESPopUp.exe"
            oProcess.StartInfo.FileName = sFile
            oProcess.StartInfo.UseShellExecute = True
            ' The "runas" verb asks Windows for elevation and works only with UseShellExecute set
            ' to True.
            oProcess.StartInfo.Verb = "runas"
            oProcess.Start()
        Catch ex As Exception
            AddLine("Error in RunPopUp: " & ex.Message, 2)
        End Try
    End Sub

    Private Sub CheckForRenewal()
        Try
            ' A missing registry key makes OpenSubKey return Nothing, so the
            ' NullReferenceException is caught and only logged; only the exact value "Expired"
            ' closes the application.
            Dim sRenewal As String = CStr(My.Computer.Registry.LocalMachine.OpenSubKey("Software\Ralrato\MidaTia", True).GetValue("Renewal")).Trim
            If sRenewal = "Expired" Then
                AddLine("Your License Key has not been renewed. Please contact www.Ralrato.com", 3)
                MsgBox("Your License Key has not been renewed. Please contact www.Ralrato.com")
                Application.Exit()
            End If
        Catch ex As Exception
            AddLine("Error in CheckForRenewal: " & ex.Message, 3)
        End Try
    End Sub

    Private Sub ChangeCompanyNametoNumber()
        Dim sCompanyName As String = gsCompanyName
        Dim iPos As Integer, iAsc As Integer, iNumber As Integer = 0
        ' GetChar is 1-based, so this covers every character; e.g. "AB" gives 65 + 66 = 131.
        For iPos = 1 To sCompanyName.Length
            iAsc = Asc(GetChar(sCompanyName, iPos))
            iNumber = iNumber + iAsc
        Next
        miInputtedCompanyName = CInt(iNumber)
    End Sub

    ''' <summary>
    ''' Builds a number from the characters at positions 27, 26, 4 and 3 in that order, skipping any
    ''' that are not digits; e.g. "1", "3", "1" and a letter give "131", which matches the company
    ''' name "AB".
    ''' </summary>
    Private Function ReadCompanyInfoFromKey() As Boolean
        Dim sDigit, sNumber As String
        sNumber = ""
        sDigit = gsLicenseKey.Substring(27, 1)
        If IsNumeric(sDigit) Then
            sNumber = sDigit
        End If
        sDigit = gsLicenseKey.Substring(26, 1)
        If IsNumeric(sDigit) Then
            sNumber = sNumber & sDigit
        End If
        sDigit = gsLicenseKey.Substring(4, 1)
        If IsNumeric(sDigit) Then
            sNumber = sNumber & sDigit
        End If
        sDigit = gsLicenseKey.Substring(3, 1)
        If IsNumeric(sDigit) Then
            sNumber = sNumber & sDigit
        End If
        If IsNumeric(sNumber) Then
            If miInputtedCompanyName = CInt(sNumber) Then
                ReadCompanyInfoFromKey = True
            Else
                ReadCompanyInfoFromKey = False
            End If
            ' Logged whenever the digits form a number, even when they did not match.
            AddLine("ReadCompanyInfoFromKey is valid")
        Else
            Return False
        End If
    End Function

    Private Function ErrorInKey(ByVal iMsg As Integer) As Boolean
        Dim iResponse As MsgBoxResult
        Select Case iMsg
            Case CompanyNameInputError
                iResponse = MsgBox("The License Key entered does not match your inputted Company Name. Would you like to re-enter?", MsgBoxStyle.YesNo, "MidaTia Setup")
            Case ProductCodeError
                iResponse = MsgBox("The License Key you entered is invalid for ER. Would you like to re-enter?", MsgBoxStyle.YesNo, "MidaTia Setup")
            Case IncorrectDate
                iResponse = MsgBox("The License Key entered has an incorrect date. Would you like to re-enter?", MsgBoxStyle.YesNo, "MidaTia Setup")
            Case InvalidKey
                iResponse = MsgBox("The License Key you entered is invalid. Would you like to re-enter?", MsgBoxStyle.YesNo, "MidaTia Setup")
            Case InvalidCompanyFilter
                iResponse = MsgBox("The License Key you entered has an invalid company filter. Would you like to re-enter?", MsgBoxStyle.YesNo, "MidaTia Setup")
        End Select
        ' Returns True only when the user answers Yes; a code with no case, such as
        ' InvalidVersion, shows no box and returns False.
        If iResponse = vbYes Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function ReadProductCodeFromKey() As Boolean
        Dim sProduct As String
        sProduct = gsLicenseKey.Substring(14, 1)
        ' Position 14 holds the product letter; ReadVersionFromKey reads the same character.
        If sProduct = "S" OrElse sProduct = "E" Then
            ReadProductCodeFromKey = True
            AddLine("ReadProductCodeFromKey is valid")
        Else
            Return False
        End If
    End Function

    Private Function ReadLicenseTypeFromKey(Optional ByVal bDate As Boolean = True) As Boolean
        Dim sIsDate As String
        sIsDate = gsLicenseKey.Substring(21, 1)
        AddLine("This is License Key Type: " & sIsDate)
        ' "F" sets type 1 with no date check; "D" or "S" defers to ReadDateFromKey, which sets
        ' type 2 on success; any other letter fails.
        If sIsDate = "F" Then
            gsLicenseKeyType = 1
            ReadLicenseTypeFromKey = True
            AddLine("ReadLicenseTypeFromKey is valid")
        ElseIf sIsDate = "D" Or sIsDate = "S" Then
            If ReadDateFromKey() Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Assembles a month/day/year string: month letter at position 28, day digits at 20 and 1, year
    ''' digits at 12 and 10 after "20". For example "C", "1", "5", "3", "0" give "03/15/2030".
    ''' </summary>
    Private Function ReadDateFromKey() As Boolean
        Dim sDigit, sDate As String, dDate As Date
        sDate = ""
        sDigit = gsLicenseKey.Substring(28, 1)
        ConvertLettertoNumber(sDigit, sDate)
        sDate = sDate & "/"
        AddLine("This is Month: " & sDate)
        sDigit = gsLicenseKey.Substring(20, 1)
        sDate = sDate & sDigit
        AddLine("This is day 1: " & sDigit)
        sDigit = gsLicenseKey.Substring(1, 1)
        AddLine("This is day 2: " & sDigit)
        sDate = sDate & sDigit
        sDate = sDate & "/"
        sDigit = gsLicenseKey.Substring(12, 1)
        AddLine("This is year 1: " & sDigit)
        sDate = sDate & "20"
        sDate = sDate & sDigit
        sDigit = gsLicenseKey.Substring(10, 1)
        AddLine("This is year 2: " & sDigit)
        sDate = sDate & sDigit
        AddLine("This is date: " & sDate)
        ' The string goes through CheckDateFormatvsComputer before IsDate and CDate parse it.
        CheckDateFormatvsComputer(sDate)
        AddLine("After computer date format check the date is: " & sDate)
        If IsDate(sDate) Then
            dDate = CDate(sDate)
            ' The date must be strictly later than now; an expired or unparsable date returns
            ' False.
            If dDate > Now() Then
                gsLicenseKeyType = 2
                ' Written without zero padding, e.g. 2030-3-15.
                gsExpiryDate = dDate.Year.ToString & "-" & dDate.Month.ToString & "-" & dDate.Day.ToString
                gdExpiryDate = dDate
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Maps A to L onto "01" to "12"; any other letter leaves sNumber as passed in.
    ''' </summary>
    Private Sub ConvertLettertoNumber(ByVal sLetter As String, ByRef sNumber As String)
        Select Case sLetter
            Case "A"
                sNumber = "01"
            Case "B"
                sNumber = "02"
            Case "C"
                sNumber = "03"
            Case "D"
                sNumber = "04"
            Case "E"
                sNumber = "05"
            Case "F"
                sNumber = "06"
            Case "G"
                sNumber = "07"
            Case "H"
                sNumber = "08"
            Case "I"
                sNumber = "09"
            Case "J"
                sNumber = "10"
            Case "K"
                sNumber = "11"
            Case "L"
                sNumber = "12"
        End Select
    End Sub

    Private Function ReadVersionFromKey() As Boolean
        Dim sDigit, sVersion, sNumber As String
        sVersion = ""
        ' Position 25 holds the version digit; a non-digit leaves sVersion empty, which fails both
        ' comparisons below.
        sDigit = gsLicenseKey.Substring(25, 1)
        If IsNumeric(sDigit) Then sVersion = sDigit
        sNumber = gsLicenseKey.Substring(14, 1)
        AddLine("Product Code: " & sNumber)
        ' For "M" or "E" products the digit must equal the first character of gsVersion; for any
        ' other product, including "S", it must be "3".
        If sNumber = "M" Or sNumber = "E" Then
            AddLine("Version: " & sVersion)
            AddLine("gsVersion: " + gsVersion)
            If sVersion = gsVersion.Substring(0, 1) Then
                ReadVersionFromKey = True
                AddLine("ReadVersion from key is valid")
            Else
                ReadVersionFromKey = False
                AddLine("Version of License Key (" + sVersion + ") doesn't match that of program (" + gsVersion)
            End If
        ElseIf sVersion = "3" Then
            ReadVersionFromKey = True
            AddLine("ReadVersionFromKey is valid")
        Else
            Return False
        End If
    End Function

    Public Sub SaveToConfig(ByVal sName As Object, ByRef sValue As Object)
        Try
            ' If sName is not already an appSettings key, Settings returns Nothing and the
            ' NullReferenceException is caught and logged, so no new key is added.
            oConfig.AppSettings.Settings(CStr(sName)).Value = CStr(sValue)
            oConfig.Save(ConfigurationSaveMode.Full)
            ' Makes later ConfigurationManager.AppSettings reads see the saved value instead of
            ' the cached one.
            ConfigurationManager.RefreshSection("appSettings")
        Catch ex As Exception
            AddLine("Error in SaveToConfig: " & ex.Message, 3)
        End Try
    End Sub


End Module
