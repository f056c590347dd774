Imports Microsoft.Win32

Module GeneralModule

    Public Declare Function GetUserName Lib "advapi32.dll" _
         Alias "GetUserNameA" _
         (ByVal lpBuffer As String, ByRef nSize As Integer) _
         As Integer

    Private msCurrentUser As String

    ''' <summary>
    ''' The 32-bit registry view is tried first and the 64-bit view only when the key is missing
    ''' there. If neither has the key, or its log folder cannot be written, the log goes to the
    ''' temp folder.
    ''' </summary>
    Public Sub GetLogFilePath()

        'Check if SMS is installed...
        Dim oBaseKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
        oBaseKey = oBaseKey.OpenSubKey("SOFTWARE\Microsoft\SMS\Client\Configuration\Client Properties")
        If oBaseKey IsNot Nothing Then
            gsLogFileName = oBaseKey.GetValue("Local SMS Path") & "logs\MidaTia.log"
            CheckForDirectoryAccess()
            oBaseKey.Close()
        Else
            oBaseKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
            oBaseKey = oBaseKey.OpenSubKey("SOFTWARE\Microsoft\SMS\Client\Configuration\Client Properties")
            If oBaseKey IsNot Nothing Then
                gsLogFileName = oBaseKey.GetValue("Local SMS Path", "") & "logs\MidaTia.log"
                ' On failure the probe moves gsLogFileName to the temp folder.
                CheckForDirectoryAccess()
                oBaseKey.Close()
            Else
                FindTempDirectory()
            End If
        End If
    End Sub

    ''' <summary>
    ''' gsLogFileName must already be set (see GetLogFilePath), because every AddLine opens that
    ''' path. This also sets gsComputerName as a side effect.
    ''' </summary>
    Public Sub AddIntroToLogFile()
        AddLine("::::::::::::::::::::::::::::::::::", BASIC)
        AddLine("MidaTia", BASIC)
        AddLine("Version: " + gsVersion, BASIC)
        AddLine("Ralrato Inc.", BASIC)
        AddLine(" ", BASIC)
        AddLine("Date: " + DateTime.Now, BASIC)
        msCurrentUser = SystemInformation.UserName
        AddLine("Current User: " + msCurrentUser, BASIC)
        AddLine(" ", BASIC)
        gsComputerName = My.Computer.Name
        AddLine("Computer Name: " + gsComputerName, BASIC)
        AddLine("OS (Enviroment): " + Environment.Version.ToString(), BASIC)
        AddLine("::::::::::::::::::::::::::::::::::", BASIC)

        GetWMIOS()
    End Sub

    Private Sub CheckForDirectoryAccess()
        Try
            ' Opening for write only checks that the log can be created or written. No data is
            ' written here.
            Dim oFS As System.IO.FileStream = New System.IO.FileStream(gsLogFileName, IO.FileMode.OpenOrCreate, IO.FileAccess.Write)
            oFS.Close()
        Catch ex As Exception
            ' The path is switched before the notice is logged, so the notice lands in the temp
            ' log rather than the unwritable one.
            FindTempDirectory()
            AddLine(" ", BASIC)
            AddLine("Current User does not have permissions to Local SMS Path.", BASIC)
        End Try
    End Sub

    Private Sub FindTempDirectory()
        Dim sDir As String, sCheck As String = ""
        Dim nCount As Integer, nTailLength As Integer

        ' GetTempFileName creates an empty file and returns its full path. Only the folder part is
        ' kept, and the file is deleted.
        sDir = My.Computer.FileSystem.GetTempFileName()
        IO.File.Delete(sDir)

        nCount = sDir.Length
        ' This walks back from the end to the last backslash or slash. nTailLength counts the characters
        ' from there to the end. For example, "C:\Temp\tmp1A.tmp" becomes "C:\Temp\MidaTia.log".
        While Not (sCheck = "\" Or sCheck = "/" Or nCount = 1)
            nCount -= 1
            sCheck = sDir.Substring(nCount, 1)
            nTailLength += 1
        End While
        gsLogFileName = sDir.Remove(nCount, nTailLength) & "\MidaTia.log"
    End Sub

    ''' <summary>
    ''' The file is opened and closed on every call, so no handle is held between entries. Type goes
    ''' into the entry's type attribute.
    ''' </summary>
    Public Sub AddLine(ByVal Line As String, Optional ByVal Type As Integer = 1)
        Dim oFS As System.IO.FileStream = New System.IO.FileStream(gsLogFileName, IO.FileMode.OpenOrCreate, IO.FileAccess.Write)
        Dim oStreamW As System.IO.StreamWriter = New System.IO.StreamWriter(oFS)
        ' Seeking to the end makes each entry an append, even though the file is opened with
        ' OpenOrCreate.
        oStreamW.BaseStream.Seek(0, IO.SeekOrigin.End)
        Dim sComponent As String = Application.ProductName()
        Dim sThread As String = "0"
        Dim sExecutablePath As String = Application.ExecutablePath()
        Dim nSize As Integer = 2000000

        ' Right("0" + n, 2) zero-pads each time part, so 7 becomes "07".
        oStreamW.WriteLine("<![LOG[" + Line + "]LOG]!><time=""" + Strings.Right("0" + CStr(Hour(Now())), 2) + ":" + Strings.Right("0" + CStr(Minute(Now())), 2) + ":" + Strings.Right("0" + CStr(Second(Now())), 2) + ".000+240"" date=""" + LogDate(CStr(Today())) + """ component=""" + sComponent + """ context=""" + """ type=""" + CStr(Type) + """ thread=""" + sThread + """ file=""" + sExecutablePath + """>")

        oStreamW.Close()

        ' Size is checked after each write, so the log can pass 2,000,000 bytes by at most one
        ' entry before it is rotated.
        CheckLogfile(nSize)

    End Sub

    Private Sub CheckLogfile(ByVal logsize As Long)
        Dim sFile As String = gsLogFileName

        Dim oFileInfo As New IO.FileInfo(gsLogFileName)
        If oFileInfo.Length > logsize Then

            ' The rotated copy keeps the name with its last character replaced, so MidaTia.log
            ' becomes MidaTia.lo_. Any older copy is deleted first, because MoveTo fails if the
            ' target exists. The next AddLine then starts a fresh file.
            sFile = sFile.Remove(sFile.Length - 1) + "_"
            Dim oFI As New IO.FileInfo(sFile)
            oFI.Delete()

            Dim oLogFileInfo As New IO.FileInfo(gsLogFileName)
            oLogFileInfo.MoveTo(sFile)
        End If

    End Sub

    ''' <summary>
    ''' Day and month are not zero-padded, so 5 January 2000 gives "1-5-2000".
    ''' </summary>
    Private Function LogDate(ByVal sDate As String) As String

        Dim sDay As String = DateAndTime.Day(CDate(sDate))
        Dim sMonth As String = Month(CDate(sDate))
        Dim sYear As String = Year(CDate(sDate))

        Return sMonth + "-" + sDay + "-" + sYear
    End Function

    Private Sub GetWMIOS()

        Dim oMOSearcher As New System.Management.ManagementObjectSearcher
        Dim oMOCollection As System.Management.ManagementObjectCollection

        Dim sName As String
        Dim sVersion As String
        Dim oMO As System.Management.ManagementObject

        oMO = New System.Management.ManagementObject
        oMOSearcher.Query.QueryString = "Select * from win32_OperatingSystem"

        oMOCollection = oMOSearcher.Get
        For Each oMO In oMOCollection
            sName = oMO.Item("name").ToString
            sVersion = oMO.Item("version").ToString
            AddLine("OS (WMI)): " + sName, BASIC)
            AddLine("OS version: " + sVersion, BASIC)
        Next 'Each oMO In oMOCollection

    End Sub

    'Check if Verbose Logging is turned on
    Public Sub CheckForVerboseLogging()
        Dim oBaseKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Ralrato\EWR", False)
        If oBaseKey Is Nothing Then
            AddLine("Verbose logging is not enabled", BASIC)
        Else
            Try
                ' Only the exact string "True" turns verbose on. Any other value leaves gbVerbose
                ' unchanged.
                If CStr(oBaseKey.GetValue("Verbose")) = "True" Then
                    gbVerbose = True
                    AddLine("Verbose logging turned on", BASIC)
                End If
            Catch ex As Exception
                AddLine("Verbose logging is not enabled", BASIC)
            End Try
            oBaseKey.Close()
        End If
    End Sub

    ''' <summary>
    ''' This formats a known date (5 January 2000) in the current culture. If the result starts with
    ''' the day, fields at offsets 0 and 3 are swapped, so "01/05/2000" becomes "05/01/2000". Input
    ''' needs two-digit fields and at least 6 characters.
    ''' </summary>
    Public Sub CheckDateFormatvsComputer(ByRef sDate As String)
        Dim oDate As Date
        oDate = CDate("January 5, 2000")
        Dim sTemp As String
        sTemp = oDate.ToShortDateString
        If sTemp.Substring(0, 2) = "05" Or sTemp.Substring(0, 1) = "5" Then
            ' dd/mm/yyyy
            sDate = sDate.Substring(3, 2) + "/" + sDate.Substring(0, 2) + "/" + sDate.Substring(6)
        End If
    End Sub

    Public Function Decrypt(ByVal vstrstringToBeDecrypted As String) As String

        ' Declare a UTF8Encoding object so we may use the GetByte
        ' method to transform the strEncrKey variable into a Byte()
        Dim UTF8 As New System.Text.UTF8Encoding
        Dim strKey As String

        ' Byte array to hold the encrypting characters
        Dim encryptionKey() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
        Dim RMCrypto As New System.Security.Cryptography.RijndaelManaged
        Dim Buffer() As Byte
        Dim DecryptedText As String = String.Empty
        Dim bData() As Byte
        Dim keyBytes() As Byte
        Dim strDummyKey As String
        Dim iLenKey As Integer
        Dim iLenDummy As Integer

        If gbVerbose Then
            AddLine("Starting Decrypt", BASIC)
        End If

        ' Create temp byte array to old the value of the byte array
        ' made from the value passed in to the function
        bData = Convert.FromBase64String(vstrstringToBeDecrypted)

        '32 character string from the key. This string must be same as
        ' one that is used for encryption
        strKey = "KEY_PLACEHOLDER"

        iLenKey = Len(strKey)

        ' The key is cut or padded with "X" to exactly 32 ASCII characters, which gives a 256-bit
        ' key. A 20-character key gets 12 X's.
        If iLenKey >= 32 Then
            strKey = Strings.Left(strKey, 32)
        Else
            iLenKey = Len(strKey)
            iLenDummy = 32 - iLenKey
            strDummyKey = Strings.StrDup(iLenDummy, "X")
            strKey = strKey + strDummyKey
        End If

        keyBytes = System.Text.Encoding.ASCII.GetBytes(strKey.ToCharArray())

        ' Create an array of Bytes with the same length of the
        ' value of the current bData array.
        ReDim Buffer(bData.Length)

        ' Create a new MemoryStream using the passed array of encrypted data
        Dim memStream As New System.IO.MemoryStream(bData)

        ' Any error while decrypting is swallowed, and the buffer is returned as filled so far.
        Try
            Dim decStream As New System.Security.Cryptography.CryptoStream(memStream, RMCrypto.CreateDecryptor(keyBytes, encryptionKey), Security.Cryptography.CryptoStreamMode.Read)

            ' Read the encrypted value from the Crypto Stream
            decStream.Read(Buffer, 0, Buffer.Length)
            decStream.FlushFinalBlock()

            ' Close the Stream Objects
            memStream.Close()
            decStream.Close()
        Catch

        End Try

        ' Return the decrypted value as a string with the unusuable characters removed
        Return (StripNullCharacters(System.Text.Encoding.ASCII.GetString(Buffer)))

    End Function

    Public Function StripNullCharacters(ByVal vstrstringWithNulls As String) As String

        ' This function strips the unusuable Null characters from the
        ' decrypted string.  When comparing strings in SQL Server the presence
        ' of the "null character" can cause unpredictable results when comparing literals
        ' which are built by converting a LoginKey value back to expected string.
        ' Parameters:
        '           vstrStringWithNulls:    String that contains Nulls
        ' Returns:     The input string with the Nulls removed
        Dim intLoc As Integer
        Dim strWorking As String

        If gbVerbose Then
            AddLine("Starting StripNullcharacters", BASIC)
        End If

        strWorking = vstrstringWithNulls

        intLoc = 1

        While intLoc > 0
            ' Find location of next null character (if any)
            intLoc = InStr(intLoc, strWorking, Chr(0))
            If intLoc > 0 Then
                ' InStr is 1-based, so intLoc - 1 is the 0-based index of the null.
                strWorking = strWorking.Substring(0, intLoc - 1) + strWorking.Substring(intLoc)
            End If
            ' Make sure start location is still within string
            If intLoc > strWorking.Length Then
                Exit While
            End If
        End While

        Return (strWorking)

    End Function

    Public Sub CleanServer()
        Dim nPos As Integer = gsServer.IndexOf("\")
        ' Only the part before the first backslash is kept, so "SQL01\INST" becomes "SQL01". A
        ' leading backslash or none leaves gsServer unchanged.
        If nPos > 0 Then
            gsServer = gsServer.Substring(0, nPos)
        End If
    End Sub

End Module
