''' <summary>
''' Writes the uninstall program's log and decides where the log lives. GetLogFilePath must run
''' before any AddLine call, because it sets gsLogFileName from a registry path or from a temp
''' folder. CheckForDirectoryAccess switches to the temp folder when the registry-based file cannot
''' be opened for writing. AddLine appends each entry and then calls CheckLogfile, which rolls the
''' file over once it passes a size limit.
''' </summary>
Module General

    'Added to permit retrieving user name
    Declare Function GetUserName Lib "advapi32.dll" Alias _
        "GetUserNameA" (ByVal lpBuffer As String, ByRef nSize As _
    Integer) As Integer

    ' Adds the Date/User/Computer/OS to the logfile. This should only need to be called once at the top of the logfile.
    Public Sub AddIntroToLogFile()
        Dim sUserName As String = GetCurrentUser()
        AddLine("::::::::::::::::::::::::::::::::::", L_INFO)
        AddLine("Uninstall Program", L_INFO)
        AddLine("Writen by Ralrato Inc.", L_INFO)
        AddLine("Version: " & My.Application.Info.Version.ToString, L_INFO)
        AddLine(" ", L_INFO)
        AddLine("Date: " & Now, L_INFO)
        AddLine("Current User: " & sUserName, L_INFO)
        gsComputerName = My.Computer.Name
        AddLine("Computer Name: " & gsComputerName, L_INFO)
        AddLine("OS (Enviroment): " & Environment.Version.ToString, L_INFO)
    End Sub

    'Gets the current user
    Private Function GetCurrentUser() As String
        ' Fixed length string
        Dim sStrBuffer As New String(" ", 50)
        ' Passed ByRef: it gives the buffer capacity going in and receives back the length used,
        ' including the terminating null.
        Dim iStrLen As Integer = 50
        GetUserName(sStrBuffer, iStrLen)
        ' Cutting at the first Chr(0) drops both the null and the trailing spaces left in the
        ' 50-character buffer.
        GetCurrentUser = sStrBuffer.Substring(0, sStrBuffer.IndexOf(Chr(0)))
    End Function

    Private Sub CheckForDirectoryAccess()
        Try
            Dim fsLogWrite As New System.IO.FileStream(gsLogFileName, IO.FileMode.OpenOrCreate, IO.FileAccess.Write)
            fsLogWrite.Close()
        Catch ex As Exception
            ' The fallback path is set first, so the notice below lands in the temp-folder log
            ' rather than the unwritable one.
            FindTempDirectory()
            AddLine(" ", L_INFO)
            AddLine("Current User does not have permissions to Local SMS Path.", L_INFO)
        End Try

    End Sub

    Private Sub FindTempDirectory()
        Dim sCheck As String = ""
        Dim sTempFile As String
        Dim iLen As Integer
        Dim iStartOfFileName As Integer
        sTempFile = My.Computer.FileSystem.GetTempFileName
        iLen = sTempFile.Length
        iStartOfFileName = 0
        ' Scans backwards to the last backslash. For C:\T\tmp1.tmp, which has length 13, the loop
        ' ends with iLen at 4 and iStartOfFileName at 9, so Remove(4, 9) leaves C:\T.
        While Not (sCheck = "\" Or iLen = 1)
            iLen = iLen - 1
            sCheck = sTempFile.Substring(iLen, 1)
            iStartOfFileName = iStartOfFileName + 1
        End While
        gsLogFileName = sTempFile.Remove(iLen, iStartOfFileName) & "\ER_Uninstall.log"
        ' GetTempFileName created the file only to name the temp folder.
        IO.File.Delete(sTempFile)
    End Sub

    Public Sub GetLogFilePath()
        Dim oRegKey As Microsoft.Win32.RegistryKey
        Dim sregpath As String = "Software\\Microsoft\\SMS\\Client\\Configuration\\Client Properties"
        oRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(sregpath, True)

        If Not (oRegKey Is Nothing) Then
            ' The registry value is joined directly to logs\, so it must end in a backslash. A
            ' missing value leaves a relative path.
            gsLogFileName = oRegKey.GetValue("Local SMS Path", "") & "logs\ER_Uninstall.log"

            CheckForDirectoryAccess()
            oRegKey.Close()
        Else
            FindTempDirectory()
        End If

    End Sub

    Public Function LogDate(ByVal sDate As String) As String
        Dim sDay As String
        Dim sMonth As String
        Dim sYear As String

        sDay = DateAndTime.Day(sDate)
        sMonth = Month(sDate)
        sYear = Year(sDate)

        LogDate = sMonth & "-" & sDay & "-" & sYear

    End Function

    Public Sub CheckLogfile(ByVal logsize As Long)
        Dim sNewLogFileName As String
        sNewLogFileName = gsLogFileName
        Dim fInfo As New System.IO.FileInfo(gsLogFileName)
        If fInfo.Length > logsize Then
            ' Replacing the last character with an underscore turns ER_Uninstall.log into
            ' ER_Uninstall.lo_, so only one older copy is ever kept.
            sNewLogFileName = sNewLogFileName.Remove(sNewLogFileName.Length - 1)
            sNewLogFileName = sNewLogFileName & "_"
            fInfo = New IO.FileInfo(sNewLogFileName)
            ' MoveTo fails when the destination already exists, so the old backup is removed
            ' first.
            fInfo.Delete()

            fInfo = New IO.FileInfo(gsLogFileName)
            fInfo.MoveTo(sNewLogFileName)
        End If
    End Sub


    Public Sub AddLine(ByVal Line As String, ByVal [Type] As Integer)
        ' create filestream object
        Dim fsLogfile As New System.IO.FileStream(gsLogFileName, IO.FileMode.OpenOrCreate, IO.FileAccess.Write)
        '  Get File Object
        Dim LogFile As New IO.StreamWriter(fsLogfile)
        ' Move to the end of the file
        LogFile.BaseStream.Seek(0, IO.SeekOrigin.End)
        ' Each entry is a single line. The time carries the UTC offset in minutes with the sign
        ' flipped, so a zone two hours ahead of UTC writes -120.
        Dim component As String = System.Windows.Forms.Application.ProductName
        Dim thread As String = "0"
        Dim file As String = System.Windows.Forms.Application.ExecutablePath
        ' This limit is in bytes and is checked only after writing, so the file can exceed it by
        ' one entry before rotation.
        Dim logsize As Integer = 2000000

        ' Write the current line of data to the log file
        LogFile.WriteLine("<![LOG[" + Line + "]LOG]!><time=""" + Right("0" & _
                     Hour(Now), 2) + ":" + Right("0" & _
                     Minute(Now), 2) + ":" + Right("0" & _
                     Second(Now), 2) + ".000" + Format(-TimeZoneInfo.Local.GetUtcOffset(Now).TotalMinutes, "+000;-000") + """ date=""" + LogDate(Today) + """ component=""" + component + _
       """ context="""" type=""" & [Type] & """ thread=""" + thread + """ file=""" + file + """>")


        ' Release the variable for the next call
        LogFile.Close()

        CheckLogfile(logsize)

    End Sub

    Public Function ReadCommandLine(ByVal sStringToBeSearched As String)
        ' Only the command line is upper-cased, so matching ignores case only when callers pass
        ' upper-case text.
        If Command().ToUpper.Contains(sStringToBeSearched) Then
            ReadCommandLine = True
        Else
            ReadCommandLine = False
        End If

    End Function


End Module
