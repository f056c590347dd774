' Prepares a reporting installation by appending hardware-inventory class definitions to the MOF
' file at msPathToEdit, granting SQL Server logins read access to ReportServer, setting up a
' linked server and report parameters, writing licence details into config files and the registry,
' and creating distribution packages. Each MOF appender first asks CheckMOFforEdit whether its
' class is already in the file, so a repeat install does not add a class twice. RunCDSetup drives
' the linked-server path, and VerifyLinkedServer must set gbLinkedServer before CreateLinkedServer
' and UpdateHiddenPrompt read it. SQL is built in the shared msSQL field before each
' ExecuteSQLStmt call, with SqlText and SqlName escaping the names. Every Catch here logs through
' AddLine and none rethrows.
Imports System.Security.Principal
Imports System.DirectoryServices.AccountManagement
Imports System.IO
Partial Module SetupModule

#Region "Edit MOFs"
    Private Sub SQLPlusMOFEdit()
        'Check if the edit annouced has allready happened. This could be because the user has installed this a second time.

        If CheckMOFforEdit("Class ESP_SQL") = True Then
        Else
            ' Append mode (True) adds the block after whatever earlier edits msPathToEdit already
            ' holds.
            Dim oSW As New System.IO.StreamWriter(msPathToEdit, True)

            If gbVerbose = True Then
                AddLine("SQL MOF Edit")
            End If

            Try
                AddLine("Starting SQL MOF Edit")

                oSW.WriteLine("")
                ' The start and end marker comments set off this block from the other edits that
                ' are appended to the same file.
                oSW.WriteLine("// Ralrato - Start Ralrato SQL")

                oSW.WriteLine("//----------------------------------------------------")
                oSW.WriteLine("[SMS_Report(TRUE), SMS_Group_Name(""ESP SQL""), SMS_Class_ID(""Ralrato|ESP_SQL|1.0""),")
                oSW.WriteLine("SMS_Namespace (False), Namespace (""\\\\\\\\localhost\\\\root\\\\Ralrato"") ]")
                oSW.WriteLine("")
                oSW.WriteLine("Class ESP_SQL: SMS_Class_Template")
                oSW.WriteLine("{")
                ' Component and SQLInstance are the two key properties, so each inventory row is
                ' identified by that pair.
                oSW.WriteLine("[SMS_Report(TRUE),key] string Component;")
                oSW.WriteLine("[SMS_Report(TRUE),key] string SQLInstance;")
                oSW.WriteLine("[SMS_Report(TRUE)]   string Architecture;")
                oSW.WriteLine("[SMS_Report(TRUE)]   string Directory;")
                oSW.WriteLine("[SMS_Report(TRUE)]   string Edition;")
                oSW.WriteLine("[SMS_Report(TRUE)]   string Version;")
                oSW.WriteLine("[SMS_Report(TRUE)]   string PatchLevel;")
                oSW.WriteLine("[SMS_Report(TRUE)]   string Collation;")
                oSW.WriteLine("[SMS_Report(TRUE)]   string TCPPort;")
                oSW.WriteLine("};")

                oSW.WriteLine("// Ralrato - End Ralrato SQL")
                oSW.WriteLine("")
                ' Flush followed by Close writes the buffered block to disk before the next
                ' appender opens the same file.
                oSW.Flush()
                oSW.Close()
                AddLine("Finished SQL Edit")
            Catch ex As Exception
                AddLine("Error handler triggered in SQL.", CRITICAL)
            End Try
        End If
    End Sub

    Private Sub SIMOFEdit()
        ' Write to config file
        AddLine("Start SI MOF edit.")

        ' The search text matches the class line written below, which lets a second install see
        ' that this edit already exists.
        If CheckMOFforEdit("Class ES_DotNETFrameworks") = True Then
        Else ' not found edit
            Dim oSW As New System.IO.StreamWriter(msPathToEdit, True)
            If gbVerbose = True Then
                AddLine("WriteServMOFEdit")
            End If

            Try
                ' Write out details to the end of the config file.
                oSW.WriteLine("")
                oSW.WriteLine("//----------------------------------------------------")
                oSW.WriteLine("//Ralrato DotNet View")
                oSW.WriteLine("//----------------------------------------------------")
                oSW.WriteLine("[SMS_Report(TRUE), SMS_Group_Name("".Net Frameworks""), SMS_Class_ID(""ES_DotNETFrameworks"")]")
                oSW.WriteLine("")
                oSW.WriteLine("Class ES_DotNETFrameworks: SMS_Class_Template")
                oSW.WriteLine("{")
                oSW.WriteLine("[SMS_Report (TRUE)]" & vbTab & "string" & vbTab & "BuildNumber;")
                oSW.WriteLine("[SMS_Report (TRUE)]" & vbTab & "string" & vbTab & "Installed;;")
                ' Version is the only key, so each row is one framework version.
                oSW.WriteLine("[SMS_Report (TRUE),key]" & vbTab & "string" & vbTab & "Version;")
                oSW.WriteLine("[SMS_Report (TRUE)]" & vbTab & "string" & vbTab & "ServicePack;")
                oSW.WriteLine("[SMS_Report (TRUE)]" & vbTab & "UInt32" & vbTab & "Release;")
                oSW.WriteLine("};")
                oSW.WriteLine("// Ralrato - End Ralrato SI")
                oSW.WriteLine("")
                oSW.Flush()
                oSW.Close()
            Catch ex As Exception
                AddLine("Error handler triggered in ServMOFEdit.", CRITICAL)
            End Try

            AddLine("End Serv MOF edit.")
        End If
    End Sub

    Private Sub WriteConfigMOFs()
        'Following write all the details from config mofs into the MOFEdit.mof.
        Dim sLine As String
        Try
            ' GetFiles returns full paths, so the "Config" and category tests below match anywhere
            ' in the path, and Contains is case-sensitive.
            For Each FFile As String In Directory.GetFiles(gsDIR & "\MOF") 'Loop through the config mofs

                If FFile.Contains("Config") = True Then
                    ' A file is copied once for each selected entry whose category appears in its
                    ' path, and only while IfEditDoesntExist still reports that its class is
                    ' absent.
                    For Each o As KeyValuePair(Of String, GlobalVariables.MOFEdit) In gdViewNames ' loop through the views text file
                        If FFile.Contains(o.Value.sCategory) = True Then
                            If o.Value.bSelected = True Then
                                If IfEditDoesntExist(FFile) = True Then
                                    AddLine("Config MOF edit: " & FFile)
                                    Dim oSR As StreamReader = File.OpenText(FFile)
                                    ' A new append-mode writer is opened for each copied file, and
                                    ' the file is copied line by line to the end of msPathToEdit.
                                    Dim oSW As New System.IO.StreamWriter(msPathToEdit, True)
                                    Do While oSR.EndOfStream = False
                                        sLine = oSR.ReadLine()
                                        oSW.WriteLine(sLine)
                                    Loop
                                    oSR.Close()
                                    oSW.Close()
                                    AddLine(FFile & " updated in config mof")
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            AddLine("Error In WriteConfigMOFs: " & ex.Message, CRITICAL)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the file has a class line and CheckMOFforEdit cannot find that class
    ''' text. A file with no class line, or any read error, gives False, so WriteConfigMOFs skips
    ''' it.
    ''' </summary>
    Private Function IfEditDoesntExist(ByVal sFile As String) As Boolean
        Dim sLine As String
        Dim sClass As String = ""
        Dim iStart As Integer
        Try
            Dim oSR As StreamReader = File.OpenText(sFile)
            Dim sTmp As String
            Do While oSR.EndOfStream = False
                sLine = oSR.ReadLine()
                ' Matching is done on a lower-cased copy, but the class text is cut from the
                ' original line, so its casing is kept for the search.
                sTmp = sLine.ToLower
                If sTmp.Contains("class ") = True Then
                    iStart = sTmp.IndexOf("class ")
                    ' Everything from "class " to the end of the line is kept. For example, "
                    ' Class ES_Foo : SMS_Class_Template" gives "Class ES_Foo : SMS_Class_Template"
                    ' after Trim.
                    sClass = sLine.Substring(iStart)
                    sClass = sClass.Trim
                    ' Only the first line that contains "class " is used.
                    Exit Do
                End If
            Loop
            oSR.Close()
            If sClass <> "" Then
                If CheckMOFforEdit(sClass) = True Then
                    IfEditDoesntExist = False
                Else
                    IfEditDoesntExist = True
                End If
            Else
                IfEditDoesntExist = False
            End If
        Catch ex As Exception
            AddLine("Error Integer IfEditExist: " & ex.Message, CRITICAL)
            IfEditDoesntExist = False
        End Try
    End Function
#End Region

#Region "Linked Server"
    ''' <summary>
    ''' The order is fixed. Account grants run only when a reader account is set, and
    ''' VerifyLinkedServer has to run before the two calls that read gbLinkedServer.
    ''' </summary>
    Private Sub RunCDSetup(ByVal j As Integer) 'j is the Linked Server
        AddLine("Starting Setup of Computer Details.")

        AddLine("SSRS Reader Account:  " & gsSRSReaderAccount)
        If gsSRSReaderAccount = "" Then
            AddLine("Skipping the granting of Domain Access as the SRS Reader Account is null.", 2)
        Else
            GrantDomainAccess()
            GrantExecutionAccess()
        End If

        VerifyLinkedServer(j)
        CreateLinkedServer(j)
        UpdateHiddenPrompt(j)
    End Sub

    ''' <summary>
    ''' For example, O'Brien becomes O''Brien, so it can sit inside '...' in the statements below.
    ''' </summary>
    Private Function SqlText(ByVal sValue As String) As String
        'Doubles single quotes for use inside a SQL string literal.
        Return Replace(sValue, "'", "''")
    End Function

    ''' <summary>
    ''' For example, a]b becomes a]]b, so the name cannot end a [...] identifier early.
    ''' </summary>
    Private Function SqlName(ByVal sValue As String) As String
        'Doubles closing brackets for use inside a bracketed SQL name.
        Return Replace(sValue, "]", "]]")
    End Function

    Private Sub GrantDomainAccess()
        'To enable the use of windows account, the reader account needs to be granted domain access to the SSRS database.
        'This is done for all readers.
        '(It is essentially done twice. Once through the execution account and the another through the reader account.) 
        'If the reader account and the execution account are the same, only one domain grant will be made.
        Try
            AddLine("....Granting domain account access to the SSRS database.")

            'Grant domain access
            msSQL = "Use [master] "
            ' IF NOT EXISTS lets setup run again without failing on a login that already exists.
            msSQL = msSQL + "IF NOT EXISTS (Select loginname FROM master.dbo.syslogins WHERE name='" & SqlText(gsSRSReaderAccount) & "') "
            msSQL = msSQL + "BEGIN "
            ' The name is escaped with SqlText where it sits inside quotes and with SqlName where
            ' it sits inside brackets.
            msSQL = msSQL + "CREATE LOGIN [" & SqlName(gsSRSReaderAccount) & "] FROM WINDOWS WITH DEFAULT_DATABASE=[master] end"
            ExecuteSQLStmt("Create Login")

            'Grant account access to reportserver database
            msSQL = "Use [ReportServer] "
            ' The user check is made in ReportServer's own sys.database_principals, which is why
            ' the USE comes first.
            msSQL = msSQL + "IF NOT EXISTS (SELECT name FROM sys.database_principals WHERE name = '" & SqlText(gsSRSReaderAccount) & "') "
            msSQL = msSQL + "BEGIN "
            msSQL = msSQL + "CREATE USER [" & SqlName(gsSRSReaderAccount) & "] FOR LOGIN [" & SqlName(gsSRSReaderAccount) & "] end "
            ExecuteSQLStmt("Create User")

            'Grant datareader to user
            If gsSQLVer.Contains("2008") Then
                msSQL = ""
                msSQL = "Use [ReportServer] "
                msSQL = msSQL + "execute sp_addrolemember [db_datareader], [" & SqlName(gsSRSReaderAccount) & "]"
            Else
                msSQL = ""
                msSQL = "Use [ReportServer] "
                msSQL = msSQL + "ALTER ROLE [db_datareader] ADD MEMBER [" & SqlName(gsSRSReaderAccount) & "]"
            End If
            ExecuteSQLStmt("Alter Role")
        Catch ex As Exception
            AddLine("Error in GrantDomainAccess: " & ex.Message, CRITICAL)
        End Try
    End Sub

    Private Sub GrantExecutionAccess()
        'To enable the use of windows account, the execution account needs to be granted domain access to the SSRS database.

        Dim sSQL As String
        Dim oResult = Nothing
        Dim sValue As String = ""
        Try
            AddLine("....Granting Execution Access")
            ' The reporting point's settings are read through WMI from the site control entry for
            ' this site code and role name.
            sSQL = "Select Props from SMS_SCI_SysResUse where sitecode='" & gsSiteCode & "' and rolename='SMS SRS Reporting Point'"
            oResult = goWQLConnection.ExecQuery(sSQL, , wbemFlagReturnImmediately)
            'Process each record
            For Each oResult1 In oResult
                ' Process each element in the array 'props'
                For Each oProp In oResult1.props
                    'Get the Value for a given key name
                    If UCase(oProp.propertyname) = "USERNAME" Then
                        sValue = oProp.value2.ToString
                    End If
                Next
            Next

            ' If no execution account is found, no statements are run and the method simply
            ' returns.
            If sValue <> "" Then
                AddLine("....Found execution account: " & sValue)
                'Grant domain access
                msSQL = "Use [master] "
                ' These are the same three steps as in GrantDomainAccess, applied to the execution
                ' account.
                msSQL = msSQL + "IF NOT EXISTS (Select loginname FROM master.dbo.syslogins WHERE name='" & SqlText(sValue) & "') "
                msSQL = msSQL + "BEGIN "
                msSQL = msSQL + "CREATE LOGIN [" & SqlName(sValue) & "] FROM WINDOWS WITH DEFAULT_DATABASE=[master] end"
                ExecuteSQLStmt("Create Login")

                'Grant account access to reportserver database
                msSQL = "Use [ReportServer] "
                msSQL = msSQL + "IF NOT EXISTS (SELECT name FROM sys.database_principals WHERE name = '" & SqlText(sValue) & "') "
                msSQL = msSQL + "BEGIN "
                msSQL = msSQL + "CREATE USER [" & SqlName(sValue) & "] FOR LOGIN [" & SqlName(sValue) & "] end"
                ExecuteSQLStmt("Create User")

                'Grant datareader to user
                If gsSQLVer.Contains("2008") Then 'If SQL 2008
                    msSQL = ""
                    msSQL = "Use [ReportServer] "
                    msSQL = msSQL + "execute sp_addrolemember [db_datareader], [" & SqlName(sValue) & "]"
                Else
                    msSQL = ""
                    msSQL = "Use [ReportServer] "
                    msSQL = msSQL + "ALTER ROLE [db_datareader] ADD MEMBER [" & SqlName(sValue) & "]"
                End If
                ExecuteSQLStmt("Alter Role")
            End If


        Catch ex As Exception
            AddLine("Error in GrantExecutionAccess: " & ex.Message, CRITICAL)
        End Try
    End Sub

    Private Sub VerifyLinkedServer(ByVal i As Integer)
        'This makes sure there is enough information to make a linkedserver call
        Dim sLinkServer As String
        Try
            ' A server counts as linked only when its name differs from gsServer and has a dot
            ' whose left part also differs. For example, "SQL01" against "SQL02.corp.local" sets
            ' the flag, "SQL01.corp.local" does not, and a dotless "SQL02" does not.
            If gsServer <> gsSRSServer(i) Then
                Dim iStart = gsSRSServer(i).IndexOf(".")
                ' See if the not linked server is a Fully Qualified Domain Name
                If iStart > -1 Then
                    sLinkServer = gsSRSServer(i).Substring(0, iStart)
                    If sLinkServer <> gsServer Then
                        ' The flag is only ever set to True here, never cleared, so its value
                        ' carries over to later calls.
                        gbLinkedServer = True
                        AddLine(gsSRSServer(i) & " is a Linked Server")
                    End If
                End If
            End If
        Catch ex As Exception
            AddLine("Error in VerifyLinkedServer: " & ex.Message, CRITICAL)
        End Try
    End Sub

    Private Sub CreateLinkedServer(ByVal i As Integer)
        'This creates a linked server, so the remote SSRS database can be accessed.
        If gbLinkedServer = True Then
            AddLine("....Creating Linked Server")
            ' The drop has its own Try, so an exception when no such server exists is only logged
            ' and creation still goes ahead.
            Try ' Drop the link server in case it allready exists
                msSQL = "exec master.dbo.sp_dropserver '" & SqlText(gsSRSServer(i)) & "'"
                ExecuteSQLStmt("Drop Server")
            Catch ex As Exception
                AddLine("Linked Server " & gsSRSServer(i) & " doesn't not exist: " & ex.Message)
            End Try

            'Create the link server
            Try
                ' sp-addserver is the way to go, but it doesn't work. Use this for now.
                msSQL = "Exec master.dbo.sp_addlinkedserver @server='" & SqlText(gsSRSServer(i)) & "', @srvproduct=N'', @provider=N'SQLNCLI',  @provstr='Trusted_Connection=yes;Integrated Security=SSPI;Data Source=" & SqlText(gsSRSServer(i)) & ";Initial Catalog=master' " & _
                       "Exec master.dbo.sp_addlinkedsrvlogin @rmtsrvname = '" & SqlText(gsSRSServer(i)) & "', @locallogin = NULL, @useself = N'True'"
                ExecuteSQLStmt("Create Linked Server")
            Catch ex As Exception
                AddLine("Error in CreateLinkedServer: " & ex.Message, CRITICAL)
            End Try
        End If
    End Sub

    Private Sub UpdateHiddenPrompt(ByVal i As Integer)
        'Update the prompt on Computer Details Report
        Try
            Dim spromptRefObj As String
            Dim sName(0) As ReportService2010.ItemParameter
            Dim sValue(0) As String
            ' Nothing is changed unless VerifyLinkedServer flagged a linked server.
            If gbLinkedServer = True Then
                spromptRefObj = "/" & gsSRSFolder & "/" & gsParentFolder & "/Computer Details/Computer Details"

                If gsServer <> gsSRSServer(i) Then
                    ' The bracketed server name followed by .ReportServer becomes the default
                    ' value that lets the report reach the remote database.
                    sValue(0) = "[" & gsSRSServer(i) & "].ReportServer"
                Else
                    sValue(0) = "Reportserver"
                End If

                AddLine("....Updating prompt with : " & sValue(0))
                sName(0) = New ReportService2010.ItemParameter
                ' RPS2 is hidden from users (PromptUser False, empty prompt) and keeps only the
                ' default value set here.
                sName(0).Name = "RPS2"
                sName(0).DefaultValues = sValue
                sName(0).PromptUser = False
                sName(0).Prompt = ""
                ' SetItemParameters is given the item path and an array that holds just this one
                ' parameter.
                oRS2010.SetItemParameters(spromptRefObj, sName)

                If gsServer <> gsSRSServer(i) Then
                    ' For a remote server, the PC parameter gets "PC1" as its default and is shown
                    ' to the user.
                    sValue(0) = "PC1"
                    sName(0) = New ReportService2010.ItemParameter
                    sName(0).Name = "PC"
                    sName(0).DefaultValues = sValue
                    sName(0).PromptUser = True ' false does not allow passing this parameter change to stored procedure dataset
                    sName(0).Prompt = "Select Computer Name"
                    oRS2010.SetItemParameters(spromptRefObj, sName)
                End If

                AddLine("....Computer Details Parameters updated.")
            End If
        Catch ex As Exception
            AddLine("Error in UpdateHiddenPrompt: " & ex.Message, CRITICAL)
        End Try
    End Sub

#End Region

#Region "Write License Key"
    Private Sub WriteLKToConfigFiles()
        ' Both client config files receive the same licence key and company name.
        EditConfigFile(gsDIR & "\bin\ER\ER-Computer.exe.Config")
        EditConfigFile(gsDIR & "\bin\ER\ER-User.exe.Config")
    End Sub

    Public Sub EditConfigFile(ByVal sFile As String)

        'Create Config file
        Dim sFileTEMP As String = gsDIR & "\bin\EWR-Plus.txt"

        Try
            Dim sSearchString As String
            If My.Computer.FileSystem.FileExists(sFileTEMP) = True Then
                ' The leftover copy is deleted first because CopyFile does not overwrite an
                ' existing target.
                My.Computer.FileSystem.DeleteFile(sFileTEMP)
            End If
            My.Computer.FileSystem.CopyFile(sFile, sFileTEMP)

            sSearchString = My.Computer.FileSystem.ReadAllText(sFileTEMP)

            Dim iStart As Integer
            Dim iEnd As Integer
            Dim sRest As String

            ' Licensekey
            iStart = InStr(sSearchString, "LicenseKey")
            If iStart > 0 Then
                ' The offset assumes the exact layout LicenseKey" value=". With the name at
                ' 0-based index k, the first k+19 characters run up to and include the quote that
                ' opens the value.
                Dim s1 As String = sSearchString.Substring(0, iStart + 18)
                sRest = sSearchString.Substring(iStart)
                iEnd = InStr(sRest, "/>")
                ' iStart + iEnd - 1 is the index of "/>" in the whole string, so the old value and
                ' everything before "/>" are replaced and the entry ends as value="<key>"/>.
                sRest = sSearchString.Substring(iStart + iEnd - 1)
                sSearchString = s1 & gsLicenseKey & Chr(34) & sRest
            End If
            'CompanyName
            iStart = InStr(sSearchString, "CompanyName")
            If iStart > 0 Then
                ' The offset is one larger than for LicenseKey because CompanyName is one
                ' character longer.
                Dim s1 As String = sSearchString.Substring(0, iStart + 19)
                sRest = sSearchString.Substring(iStart)
                iEnd = InStr(sRest, "/>")
                sRest = sSearchString.Substring(iStart + iEnd - 1)
                sSearchString = s1 & gsCompanyName & Chr(34) & sRest
            End If

            ' create a writer and open the file
            Dim fs As New FileStream(sFileTEMP, FileMode.Create)
            Dim sw As New StreamWriter(fs)
            Dim j As Integer

            j = sSearchString.IndexOfAny("" & vbCrLf)
            ' write a line of text to the file
            Try
                ' The text is split at each CRLF and every piece is written with WriteLine. A last
                ' piece with no CRLF still gets a line ending.
                Do Until sSearchString = ""
                    j = sSearchString.IndexOf(vbCrLf)
                    If j <> -1 Then
                        Dim sData As String = sSearchString.Substring(0, j)
                        sw.WriteLine(sData)
                        sSearchString = sSearchString.Substring(j + 2)
                    Else
                        sw.WriteLine(sSearchString)
                        Exit Do
                    End If
                Loop
            Catch ex As Exception
                AddLine("Error handler triggered in RecreateFile", CRITICAL)
            End Try
            ' close the stream
            sw.Close()
            fs.Close()

            ' The original file is replaced by deleting it and copying the edited temporary file
            ' back, and then the temporary file is removed.
            My.Computer.FileSystem.DeleteFile(sFile)
            My.Computer.FileSystem.CopyFile(sFileTEMP, sFile)
            My.Computer.FileSystem.DeleteFile(sFileTEMP)
        Catch ex As Exception
            AddLine("Error occurred in EditConfigFile: " & ex.Message, CRITICAL)
        End Try
    End Sub
#End Region

#Region "Run Registry"

    Public Sub RunTimerForOneMinute()
        'Wait for 1 minute
        AddLine("Waiting for SQL view to be created.")

        ' 60000 ms is one minute, and the calling thread is blocked for all of it.
        Threading.Thread.Sleep(60000)

    End Sub

    Public Sub WriteLKInfoToReg()
        Dim oKey As Microsoft.Win32.RegistryKey
        Dim sRingCode As String = "Slow"

        ' Cleanup runs first, and it keeps the main key, so an existing RingCode can still be read
        ' below.
        CleanUpRegistry()

        AddLine("Writing LK to the registry")
        Try
            oKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Ralrato\MidaTia", True)
            ' If the key is missing, oKey is Nothing and the exception sends control to the Catch,
            ' so sRingCode stays "Slow".
            sRingCode = oKey.GetValue("RingCode")

            oKey.Close()
            oKey = Nothing
        Catch ex As Exception
            AddLine("There are no entries int the registry for MidaTia")
        End Try
        AddLine("RingCode: " & sRingCode)
        ' A missing value makes GetValue return Nothing, which Visual Basic treats as equal to "",
        ' so the default is applied again.
        If sRingCode = "" Then sRingCode = "Slow" 'Because during upgrade, Ring Code is not written.

        Try
            oKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software", True)
            ' CreateSubKey opens the key if it already exists and creates Ralrato as well if
            ' needed. Writing under LocalMachine needs the process to run elevated.
            oKey.CreateSubKey("Ralrato\MidaTia")
            oKey.Close()

            ' The key is reopened with write access after CreateSubKey, and every value below is
            ' written to it.
            oKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Ralrato\MidaTia", True)
            oKey.SetValue("LKType", gsLicenseKeyType)
            ' An expiry date is written only when the licence type equals 2.
            If gsLicenseKeyType = 2 Then
                oKey.SetValue("LKExpiry", gsExpiryDate)
            End If
            oKey.SetValue("LicenseKey", gsLicenseKey)
            oKey.SetValue("CompanyName", gsCompanyName)
            oKey.SetValue("Version", gsVersion)
            oKey.SetValue("RingCode", sRingCode)
            oKey.SetValue("Path", gsDIR)
            oKey.Close()
            oKey = Nothing
        Catch ex As Exception
            AddLine("Error in Write LK to the Registry: " & ex.Message, CRITICAL)
        End Try

    End Sub

    Private Sub DeleteERFiles()
        AddLine("Cleaning up Files")
        Try
            Dim FFile As FileInfo

            ' Every subfolder of Reports is deleted recursively before the files are scanned.
            For Each sDir As String In Directory.GetDirectories(gsDIR & "\Reports")
                Directory.Delete(sDir, True)
            Next

            Dim di As New IO.DirectoryInfo(gsDIR & "\Reports")
            Dim aryFi As IO.FileInfo() = di.GetFiles
            For Each FFile In aryFi
                ' The extension test is case-sensitive, and each matching file is renamed in place
                ' to the fixed name ER.eis.
                If FFile.Extension = ".zip" Then
                    My.Computer.FileSystem.RenameFile(FFile.FullName, "ER.eis")
                End If
            Next
            AddLine("Clean up successful")
        Catch ex As Exception
            AddLine("Error in DeleteERFiles: " & ex.Message, CRITICAL)
        End Try
    End Sub

    Public Sub CleanUpRegistry()
        'We have to remember to clean what gets written to the Registry.
        AddLine("CleanUpRegistry")
        Try
            Dim sKey As String
            ' Contains is case-sensitive, so any subkey with "MidaTia-" or an upper-case "ER"
            ' anywhere in its name is removed. "MidaTia" itself is kept, which lets
            ' WriteLKInfoToReg read RingCode after this runs. A missing Software\Ralrato key ends
            ' up in the Catch.
            Dim oKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Ralrato", True)
            ' GetSubKeyNames returns an array, so deleting subkeys inside the loop does not affect
            ' the loop itself.
            For Each sKey In oKey.GetSubKeyNames
                If sKey.Contains("MidaTia-") Or sKey.Contains("ER") Then
                    ' Passing False means a subkey that is already gone raises no error.
                    oKey.DeleteSubKeyTree(sKey, False)
                End If
            Next
            oKey.Close()
        Catch ex As Exception
            AddLine("Registry is clean.")
        End Try
    End Sub

    Private Sub CreatePackageandProgram()

        'Create Package
        Dim sPkgName As String = "MidaTia"
        Dim sPkgDesc As String = "MidaTia"
        Dim sCmdLine As String
        Dim iPkgFlag As Integer = 4
        ' Packages are created only when gbCreatePkg is set. Each CreateProgram call follows the
        ' CreatePackage it belongs with, and moPkgID is overwritten by the second package.
        If gbCreatePkg = True Then
            'Monitor Information Reporting
            moPkgID = CreatePackage(sPkgName & " -MIR", sPkgDesc, iPkgFlag, gsDIR & "\bin\MIR\")
            ' The doubled quotes produce literal quotes, giving for example MIRClientInstall.exe
            ' /CO"X" /LK"key" /qn.
            sCmdLine = "MIRClientInstall.exe /CO""" & gsCompanyName & """ /LK""" & gsLicenseKey & """ /qn"
            CreateProgram("MIRv5", "Monitor Information Reporting", sCmdLine, 30, ADMINRIGHTS Or MOMALERTONFAIL Or USEUNCPATH Or SUPPRESS_NOTIFICATIONS Or ANY_PLATFORM)

            ' The /x switch is the uninstall switch.
            sCmdLine = "Msiexec /x  Monitor_Information_Reportingv5.msi /qn "
            CreateProgram("MIRv5_Uninstall", "Monitor Information Reporting", sCmdLine, 30, ADMINRIGHTS Or MOMALERTONFAIL Or USEUNCPATH Or SUPPRESS_NOTIFICATIONS Or ANY_PLATFORM)

            moPkgID = CreatePackage(sPkgName & " -ER", sPkgDesc, iPkgFlag, gsDIR & "\bin\ER\")
            ' The user program differs from the computer programs by adding the user-context and
            ' every-user flags and leaving out the admin-rights and alert flags.
            CreateProgram("ER-User", "Enhanced Web Reporting User", "ER-User.exe", 30, USEUNCPATH Or HIDEWINDOW Or SUPPRESS_NOTIFICATIONS Or ANY_PLATFORM Or USERCONTEXT Or EVERYUSER)
            CreateProgram("ER-Computer", "MidaTia Computer", "ER-Computer.exe", 30, ADMINRIGHTS Or MOMALERTONFAIL Or USEUNCPATH Or HIDEWINDOW Or SUPPRESS_NOTIFICATIONS Or ANY_PLATFORM)
            CreateProgram("ER-Uninstall", "MidaTia Uninstall", "ER-Computer.exe /Uninstall", 30, ADMINRIGHTS Or MOMALERTONFAIL Or USEUNCPATH Or HIDEWINDOW Or SUPPRESS_NOTIFICATIONS Or ANY_PLATFORM)
        Else
            AddLine("Package and Program not created as per user.")
        End If
        ' Progress is advanced whether or not packages were created.
        frmMain.IncrementProgress()
    End Sub

#End Region

End Module
