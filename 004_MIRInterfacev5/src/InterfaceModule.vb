Imports System.IO
Imports System.Text
Imports System.Management
Imports Microsoft.Win32
Imports Ionic.Zip

Module InterfaceModule
    '***************************************************************************************************
    ''' <summary>
    ''' One monitor as the client's provider reports it (class ES_MIRv5), with the current display
    ''' settings of class ES_MIRv5_CRes (CurResX to VideoConnection, PrimaryMonitor, ClonedMonitor).
    ''' </summary>
    Public Structure MonitorData
        Dim ES_MonitorName As String
        Dim PNPID As String
        Dim ActiveMonitor As String
        Dim Year As String
        Dim Week As String
        Dim ManufactureID As String
        Dim Serial_Number As String
        Dim DeviceID As String
        Dim Model As String
        Dim EDIDVer As String
        Dim MaxHoriz As String
        Dim MaxVert As String
        Dim MaxDiag As String
        Dim MaxInchHoriz As String
        Dim MaxInchVert As String
        Dim MaxInchDiag As String
        Dim LowPower As String
        Dim Standby As String
        Dim Suspend As String
        Dim IsOn As String
        Dim Alt_SN1 As String
        Dim HorizontalResolution As String
        Dim VerticalResolution As String
        Dim Analog As String
        Dim CalculatedSerial As String
        Dim AspectRatio As String
        Dim ResAcronym As String
        Dim Version As String
        Dim CurResX As String
        Dim CurResY As String
        Dim CurPosX As String
        Dim CurPosY As String
        Dim VideoConnection As String
        Dim PrimaryMonitor As Boolean
        Dim ClonedMonitor As Boolean
    End Structure

    Public goMon() As MonitorData
    ''' <summary>
    ''' Highest used index of goMon; -1 when no monitor was read.
    ''' </summary>
    Public giMonCount As Integer = -1
    'The client being read; "localhost" for this computer
    Public gsClient As String = "localhost"
    Public gsExportedFileName As String
    'Our Log File location
    Public gsLogFileName As String
    Public gsLogPath As String

    Const csDisplayKey As String = "SYSTEM\CurrentControlSet\Enum\DISPLAY"
    Const csDisplayKeyName As String = "HKEY_LOCAL_MACHINE\" & csDisplayKey

    ''' <summary>
    ''' Reads every ES_MIRv5 instance of gsClient into goMon after index giMonCount, then adds the
    ''' current display settings of the ES_MIRv5_CRes instance with the same ES_MonitorName and PNPID.
    ''' A monitor without such an instance keeps CurResX "".
    ''' </summary>
    Public Sub ReadWMI()
        Dim oScope As ManagementScope
        Dim oSearcher As ManagementObjectSearcher
        Dim i As Integer

        Try
            AddLine("Reading ES_MIRv5 on: " & gsClient, 1)
            oScope = New ManagementScope("\\" & gsClient & "\root\cimv2")
            oScope.Connect()

            oSearcher = New ManagementObjectSearcher(oScope, New ObjectQuery("SELECT * FROM ES_MIRv5"))
            For Each oMO As ManagementObject In oSearcher.Get()
                giMonCount += 1
                ReDim Preserve goMon(giMonCount)
                With goMon(giMonCount)
                    .ES_MonitorName = WMIValue(oMO, "ES_MonitorName")
                    .PNPID = WMIValue(oMO, "PNPID")
                    .ActiveMonitor = WMIValue(oMO, "ActiveMonitor")
                    .Year = WMIValue(oMO, "Year")
                    .Week = WMIValue(oMO, "Week")
                    .ManufactureID = WMIValue(oMO, "ManufactureID")
                    .Serial_Number = WMIValue(oMO, "Serial_Number")
                    .DeviceID = WMIValue(oMO, "DeviceID")
                    .Model = WMIValue(oMO, "Model")
                    .EDIDVer = WMIValue(oMO, "EDIDVer")
                    .MaxHoriz = WMIValue(oMO, "MaxHoriz")
                    .MaxVert = WMIValue(oMO, "MaxVert")
                    .MaxDiag = WMIValue(oMO, "MaxDiag")
                    .MaxInchHoriz = WMIValue(oMO, "MaxInchHoriz")
                    .MaxInchVert = WMIValue(oMO, "MaxInchVert")
                    .MaxInchDiag = WMIValue(oMO, "MaxInchDiag")
                    .LowPower = WMIValue(oMO, "LowPower")
                    .Standby = WMIValue(oMO, "Standby")
                    .Suspend = WMIValue(oMO, "Suspend")
                    .IsOn = WMIValue(oMO, "IsOn")
                    .Alt_SN1 = WMIValue(oMO, "Alt_SN1")
                    .HorizontalResolution = WMIValue(oMO, "HorizontalResolution")
                    .VerticalResolution = WMIValue(oMO, "VerticalResolution")
                    .Analog = WMIValue(oMO, "Analog")
                    .CalculatedSerial = WMIValue(oMO, "CalculatedSerial")
                    .AspectRatio = WMIValue(oMO, "AspectRatio")
                    .ResAcronym = WMIValue(oMO, "ResAcronym")
                    .Version = WMIValue(oMO, "Version")
                    .CurResX = ""
                    .CurResY = ""
                    .CurPosX = ""
                    .CurPosY = ""
                    .VideoConnection = ""
                    .PrimaryMonitor = False
                    .ClonedMonitor = False
                End With
                AddLine("Monitor: " & goMon(giMonCount).ES_MonitorName & " PNPID: " & goMon(giMonCount).PNPID, 1)
            Next
        Catch ex As Exception
            AddLine("Error Handle Triggered in ReadWMI (ES_MIRv5): " & ex.Message, 3)
            Exit Sub
        End Try

        Try
            oSearcher = New ManagementObjectSearcher(oScope, New ObjectQuery("SELECT * FROM ES_MIRv5_CRes"))
            For Each oRes As ManagementObject In oSearcher.Get()
                For i = 0 To giMonCount
                    If goMon(i).ES_MonitorName = WMIValue(oRes, "ES_MonitorName") And goMon(i).PNPID = WMIValue(oRes, "PNPID") Then
                        With goMon(i)
                            .CurResX = WMIValue(oRes, "Current_HorizRes")
                            .CurResY = WMIValue(oRes, "Current_VertRes")
                            .CurPosX = WMIValue(oRes, "HorizPos")
                            .CurPosY = WMIValue(oRes, "VertPos")
                            .VideoConnection = WMIValue(oRes, "VideoOutput")
                            .PrimaryMonitor = (WMIValue(oRes, "Primary") = "True")
                            .ClonedMonitor = (WMIValue(oRes, "Cloned") = "True")
                        End With
                    End If
                Next
            Next
        Catch ex As Exception
            AddLine("Error Handle Triggered in ReadWMI (ES_MIRv5_CRes): " & ex.Message, 3)
        End Try

    End Sub

    'A property's value as text; "" when it is null
    Private Function WMIValue(ByVal oMO As ManagementBaseObject, ByVal sName As String) As String
        Dim oValue As Object = oMO(sName)
        If oValue Is Nothing Then Return ""
        Return CStr(oValue)
    End Function

    ''' <summary>
    ''' Logs what was read for each monitor.
    ''' </summary>
    Public Sub SetInitialValues()
        Dim i As Integer
        Try
            For i = 0 To giMonCount
                AddLine(goMon(i).ES_MonitorName & ": " & goMon(i).ActiveMonitor & ", Primary: " & goMon(i).PrimaryMonitor & ", Current Resolution: " & goMon(i).CurResX & "x" & goMon(i).CurResY, 1)
            Next
        Catch ex As Exception
            AddLine("Error Handle Triggered in SetInitialValues: " & ex.Message, 3)
        End Try
    End Sub

    ''' <summary>
    ''' HKEY_LOCAL_MACHINE of gsClient: this computer's own for "localhost" or its name, else the
    ''' remote registry.
    ''' </summary>
    Private Function OpenLocalMachine() As RegistryKey
        If String.Compare(gsClient, "localhost", True) = 0 Or String.Compare(gsClient, My.Computer.Name, True) = 0 Then
            Return Registry.LocalMachine
        End If
        Return RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, gsClient)
    End Function

    ''' <summary>
    ''' Removes from the display key of gsClient every DISPLAY\monitor\PNPID entry that is not a monitor
    ''' read as "Active" or "Marked Active", and a monitor key left without entries. Needs the monitors
    ''' read first (Connect).
    ''' </summary>
    Public Sub Scrub()
        Dim oDisplay As RegistryKey
        Dim oMonitor As RegistryKey

        Try
            AddLine("Scrubbing display data on: " & gsClient, 1)
            If giMonCount = -1 Then
                AddLine("No monitors read from " & gsClient & ", nothing is removed.", 2)
                Exit Sub
            End If

            oDisplay = OpenLocalMachine().OpenSubKey(csDisplayKey, True)
            For Each sMonitor As String In oDisplay.GetSubKeyNames()
                oMonitor = oDisplay.OpenSubKey(sMonitor, True)
                For Each sPNPID As String In oMonitor.GetSubKeyNames()
                    If Not IsActive(sMonitor, sPNPID) Then
                        oMonitor.DeleteSubKeyTree(sPNPID)
                        AddLine("Removed display entry: " & sMonitor & "\" & sPNPID, 1)
                    End If
                Next
                If oMonitor.SubKeyCount = 0 Then
                    oMonitor.Close()
                    oDisplay.DeleteSubKeyTree(sMonitor)
                    AddLine("Removed display key: " & sMonitor, 1)
                Else
                    oMonitor.Close()
                End If
            Next
            oDisplay.Close()
            AddLine("Scrub completed.", 1)
        Catch ex As Exception
            AddLine("Error Handle Triggered in Scrub: " & ex.Message, 3)
        End Try

    End Sub

    'Registry names compare in any case
    Private Function IsActive(ByVal sMonitor As String, ByVal sPNPID As String) As Boolean
        Dim i As Integer
        For i = 0 To giMonCount
            If String.Compare(goMon(i).ES_MonitorName, sMonitor, True) = 0 And String.Compare(goMon(i).PNPID, sPNPID, True) = 0 Then
                If goMon(i).ActiveMonitor = "Active" Or goMon(i).ActiveMonitor = "Marked Active" Then Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Writes the display key of gsClient with all its subkeys and values to gsExportedFileName as a
    ''' registry file (".reg" is added to a name without extension).
    ''' </summary>
    Public Sub ExportDisplayKey()
        Dim oDisplay As RegistryKey

        Try
            If Path.GetExtension(gsExportedFileName) = "" Then gsExportedFileName = gsExportedFileName & ".reg"
            AddLine("Exporting display data of " & gsClient & " to: " & gsExportedFileName, 1)

            oDisplay = OpenLocalMachine().OpenSubKey(csDisplayKey)
            Dim sbReg As New StringBuilder
            sbReg.Append("Windows Registry Editor Version 5.00" & vbCrLf)
            sbReg.Append(vbCrLf)
            ExportKey(oDisplay, csDisplayKeyName, sbReg)
            oDisplay.Close()

            File.WriteAllText(gsExportedFileName, sbReg.ToString(), Encoding.Unicode)
            AddLine("Export completed.", 1)
        Catch ex As Exception
            AddLine("Error Handle Triggered in ExportDisplayKey: " & ex.Message, 3)
        End Try

    End Sub

    Private Sub ExportKey(ByVal oKey As RegistryKey, ByVal sKeyName As String, ByVal sbReg As StringBuilder)
        Dim sLine As String

        sbReg.Append("[" & sKeyName & "]" & vbCrLf)
        For Each sValue As String In oKey.GetValueNames()
            If sValue = "" Then sLine = "@=" Else sLine = """" & RegEscape(sValue) & """="
            Dim oValue As Object = oKey.GetValue(sValue, Nothing, RegistryValueOptions.DoNotExpandEnvironmentNames)
            Select Case oKey.GetValueKind(sValue)
                Case RegistryValueKind.String
                    sLine = sLine & """" & RegEscape(CStr(oValue)) & """"
                Case RegistryValueKind.DWord
                    sLine = sLine & "dword:" & CInt(oValue).ToString("x8")
                Case RegistryValueKind.QWord
                    sLine = sLine & "hex(b):" & HexBytes(BitConverter.GetBytes(CLng(oValue)))
                Case RegistryValueKind.ExpandString
                    sLine = sLine & "hex(2):" & HexBytes(Encoding.Unicode.GetBytes(CStr(oValue) & vbNullChar))
                Case RegistryValueKind.MultiString
                    sLine = sLine & "hex(7):" & HexBytes(Encoding.Unicode.GetBytes(String.Join(vbNullChar, CType(oValue, String())) & vbNullChar & vbNullChar))
                Case Else
                    sLine = sLine & "hex:" & HexBytes(CType(oValue, Byte()))
            End Select
            sbReg.Append(sLine & vbCrLf)
        Next
        sbReg.Append(vbCrLf)

        For Each sSubKey As String In oKey.GetSubKeyNames()
            Dim oSubKey As RegistryKey = oKey.OpenSubKey(sSubKey)
            ExportKey(oSubKey, sKeyName & "\" & sSubKey, sbReg)
            oSubKey.Close()
        Next
    End Sub

    Private Function RegEscape(ByVal sText As String) As String
        Return sText.Replace("\", "\\").Replace("""", "\""")
    End Function

    Private Function HexBytes(ByVal bBytes As Byte()) As String
        If bBytes Is Nothing Then Return ""
        Return BitConverter.ToString(bBytes).Replace("-", ",").ToLower()
    End Function

    ''' <summary>
    ''' Exports the display data of gsClient beside the log, zips it with the log file and opens a new
    ''' mail message naming the zip file for support.
    ''' </summary>
    Public Sub SendSupportEmail()
        Dim sClient As String = gsClient
        Dim sZip As String

        Try
            If sClient = "localhost" Then sClient = My.Computer.Name
            gsExportedFileName = Path.Combine(Path.GetDirectoryName(gsLogFileName), sClient & "_MIR_Export.reg")
            ExportDisplayKey()

            sZip = Path.Combine(Path.GetDirectoryName(gsLogFileName), sClient & "_MIR_Support.zip")
            AddLine("Creating support file: " & sZip, 1)
            Using oZip As New ZipFile()
                oZip.AddFile(gsExportedFileName, "")
                oZip.AddFile(gsLogFileName, "")
                oZip.Save(sZip)
            End Using

            Process.Start("mailto:?subject=" & Uri.EscapeDataString(My.Application.Info.ProductName & " support: " & sClient) & "&body=" & Uri.EscapeDataString("Please attach: " & sZip))
        Catch ex As Exception
            AddLine("Error Handle Triggered in SendSupportEmail: " & ex.Message, 3)
        End Try

    End Sub

    ''' <summary>
    ''' Opens, appends and closes the file on every call. Any failure is swallowed, so logging
    ''' never throws into its caller.
    ''' </summary>
    Public Sub AddLine(ByVal Line As String, ByVal Type As Integer)
        'Type is 1 for information
        '2 for warning 
        '3 for error
        Try

            Dim logStream As FileStream
            Dim logWriter As StreamWriter
            Dim ComponentName As String
            Dim Thread As String
            Dim File As String
            Dim LogSize As Integer

            logStream = New FileStream(gsLogFileName, FileMode.OpenOrCreate, FileAccess.Write)
            logWriter = New StreamWriter(logStream)
            logWriter.BaseStream.Seek(0, SeekOrigin.End)
            ComponentName = My.Application.Info.ProductName
            Thread = "0"
            File = AppDomain.CurrentDomain.BaseDirectory
            LogSize = 2000000
            logWriter.WriteLine("<![LOG[" & Line & "]LOG]!><" & "time=""" & Right("0" & CStr(Hour(Now)), 2) & ":" & Right("0" & CStr(Minute(Now)), 2) & ":" & Right("0" & CStr(Second(Now)), 2) & ".000+240" & """ date=""" & LogDate(CStr(Today)) & """ component=""" & ComponentName & """ context="""" type=""" & Type & """ thread=""" & Thread & """ file=""" & File & """>")
            logWriter.Close()
            CheckLogfile(LogSize)
        Catch ex As Exception
            'Now we cannot add line due to an error so no reason for an error message

        End Try

    End Sub

    ''' <summary>
    ''' Once the file exceeds logsize bytes, it is renamed with its last character replaced by "_".
    ''' </summary>
    Public Sub CheckLogfile(ByVal logsize As Long)
        Try
            Dim sRotatedName As String = gsLogFileName
            Dim filesize As Long
            'Checks if the file is bigger than the given size
            Dim fidetails As New FileInfo(gsLogFileName)
            filesize = fidetails.Length
            If filesize > logsize Then
                sRotatedName = sRotatedName.Remove(sRotatedName.Length - 1)
                sRotatedName = sRotatedName & "_"

                'Now we need to delete the _ one as there is already the preceeding one
                Dim rotatedFile As New FileInfo(sRotatedName)
                rotatedFile.Delete()
                'Lets make the change now
                Dim thisFile As New FileInfo(gsLogFileName)
                thisFile.MoveTo(sRotatedName)

            End If
        Catch ex As Exception
            ' skip the Error is file is locked

        End Try
    End Sub

    ''' <summary>
    ''' The log goes into the SMS client's logs folder ("Local SMS Path"), else into the temp folder.
    ''' </summary>
    Public Sub GetLogFilePath()
        Dim sRegKey As String
        Dim objRegKey As RegistryKey
        Try

            sRegKey = "Software\Microsoft\SMS\Client\Configuration\Client Properties"

            objRegKey = Registry.LocalMachine.OpenSubKey(sRegKey, True)
            If Not objRegKey Is Nothing Then
                gsLogPath = objRegKey.GetValue("Local SMS Path", "") & "logs\"
                gsLogFileName = gsLogPath & "MIRInterfacev5.log"
                CheckForDirectoryAccess()
                objRegKey.Close()

            Else
                FindTempDirectory()
            End If


        Catch ex As Exception
            FindTempDirectory()

        End Try
    End Sub

    Private Sub CheckForDirectoryAccess()
        Dim logStream As FileStream
        Try
            'Now to check if I have access to the file
            logStream = New FileStream(gsLogFileName, FileMode.OpenOrCreate, FileAccess.Write)
            logStream.Close()
        Catch ex As Exception
            FindTempDirectory()
            AddLine("Current User does not have permissions to Local SMS Path: " & gsLogPath, 1)
        End Try

    End Sub

    Private Sub FindTempDirectory()
        Try
            gsLogPath = Path.GetTempPath()
            gsLogFileName = Path.Combine(gsLogPath, "MIRInterfacev5.log")
        Catch ex As Exception
            gsLogFileName = "C:\MIRInterfacev5.log"
        End Try
    End Sub

    ''' <summary>
    ''' Month-day-year without zero padding.
    ''' </summary>
    Public Function LogDate(ByVal sDate As String) As String
        'This formats the Date proper for the Log file

        Dim sDay As String
        Dim sMonth As String
        Dim sYear As String

        sDay = DateAndTime.Day(CDate(sDate))
        sMonth = Month(CDate(sDate))
        sYear = Year(CDate(sDate))

        LogDate = sMonth & "-" & sDay & "-" & sYear

    End Function

    ''' <summary>
    ''' Needs gsLogFileName set by GetLogFilePath first.
    ''' </summary>
    Public Sub AddLogIntro()
        Try

            AddLine("::::::::::::::::::::::::::::::::::", 1)
            AddLine("MIR Interface v5", 1)
            AddLine("Ralrato Inc.", 1)
            AddLine(" ", 1)
            AddLine("Date: " & CStr(Now), 1)
            AddLine("Computer Name: " & My.Computer.Name, 1)
            AddLine("::::::::::::::::::::::::::::::::::", 1)
        Catch EX As Exception
            AddLine("Error Handler Triggered in AddLogIntro: " & EX.Message, 3)

        End Try

    End Sub

End Module
