Imports System.IO
Imports Microsoft.Win32
Imports System.Configuration
Imports System.Management


Module ProcessingCode
    '***************************************************************************************************
    'Our Log File location
    Dim gsLogFileName As String
    Dim gsLogPath As String
    Dim gsCommandLine As String
    Dim gsCompanyName, gsLK, gsMSIName As String
    Dim gbSilent As Boolean
    ''' <summary>
    ''' Holds two kinds of entries. The 32-bit scan adds uninstall subkey names, and the 64-bit
    ''' scan adds UninstallString values. UninstallMIR strips both down to a msiexec /x
    ''' argument.
    ''' </summary>
    Dim gsMIRGUID As New List(Of String)
    Dim gbFoundMIR As Boolean = False
    Dim gsConnect As String
    Dim giNumInstances As Integer = 0
    ''' <summary>
    ''' One-based: the first match goes to index 1 and index 0 is never used. giNumInstances is
    ''' the highest used index, and DeleteInstances loops from 1 to that value.
    ''' </summary>
    Dim gsInstances() As String
    ''' <summary>
    ''' The msiexec return code of the install, or 1 when the install step throws; uninstall
    ''' return codes are only logged.
    ''' </summary>
    Dim giExitCode As Integer = 0
    'Retrieve the location of the config file
    Public goConfig As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)

    '''' <summary>
    '''' The main entry point for the application.
    '''' </summary>
    Public Sub Main()
        ' Order matters. The log path must exist before the first AddLine, and config is read
        ' before the command line so that /CO and /LK override the config values.
        Try
            GetLogFilePath()
            AddLogIntro()
            'Need to get the current Install Codes from the Config file if present
            ReadConfigSettings()
            'Need to read in the options from the command line
            ReadCommandLines()

            CheckForMIRInstalls()

            'If there is an existing install of MIR already on the machine, uninstall all
            'versions of MIR.

            If gbFoundMIR Then
                UninstallMIR()
            End If

            'Run MIR_Utility

            RunMIR_Utility()

            InstallNewMIR()

            AddLine("Completed MIR Client Install", 1)


            System.Environment.ExitCode = giExitCode
            If gbSilent = False Then
                MsgBox("MIR Client Install is complete")
            End If

        Catch ex As Exception
            AddLine("Error in Main: " & ex.Message, 3)
        End Try


    End Sub

    Private Sub CheckForMIRInstalls()
        Dim Key As RegistryKey
        Dim sValue As String

        Try
            AddLine("Searching 32 bit Registry Entries for HKLM\Software\Microsoft\Windows\CurrentVersion\Uninstall", 1)
            Key = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
            ' Any exception ends the scan of this view only; the 64-bit scan below still runs.
            ' Opening the key writable needs administrative rights.
            For Each sEntry In Key.OpenSubKey("Software\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall", True).GetSubKeyNames
                sValue = Key.OpenSubKey("Software\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall\" & sEntry).GetValue("DisplayName")
                ' VB compares a String with Nothing as if it were "", so entries with a
                ' missing or empty DisplayName are skipped.
                If sValue <> Nothing Then
                    If sValue.IndexOf("Monitor_Information_Reporting") > -1 Then
                        'Value exist for the Key name
                        gsMIRGUID.Add(sEntry)
                        AddLine("Found MIR installs: " & sEntry.ToString, 1)
                        gbFoundMIR = True
                    End If
                End If
            Next
        Catch ex As Exception
            AddLine("Error in searching 32Bit Reg: " & ex.Message, 3)
        End Try

        Try
            AddLine("Searching 64 bit Registry Entries for HKLM\Software\Microsoft\Windows\CurrentVersion\Uninstall", 1)
            Key = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
            For Each sEntry In Key.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Uninstall", True).GetSubKeyNames
                sValue = Key.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Uninstall\" & sEntry).GetValue("DisplayName")
                If sValue <> Nothing Then
                    If sValue.IndexOf("Monitor_Information_Reporting") > -1 Then
                        'Value exist for the Key name
                        gsMIRGUID.Add(Key.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Uninstall\" & sEntry).GetValue("UninstallString"))
                        AddLine("Found MIR installs: " + Key.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Uninstall\" & sEntry).GetValue("UninstallString"), 1)
                        gbFoundMIR = True
                    End If
                End If
            Next
        Catch ex As Exception
            AddLine("Error in searching 64Bit Reg: " & ex.Message, 3)
        End Try


    End Sub

    Private Sub UninstallMIR()
        Dim p As System.Diagnostics.Process
        Try
            'go thru and uninstall the product.

            For Each sProduct In gsMIRGUID
                ' Replace is case-sensitive, so upper-casing first lets "MsiExec.exe /I{...}"
                ' reduce to "{...}". Every "/I" in the string is removed, not only the leading
                ' switch.
                sProduct = sProduct.ToUpper
                sProduct = sProduct.Replace("MSIEXEC.EXE", "")
                sProduct = sProduct.Replace("/I", "")


                AddLine("Uninstalling: " & sProduct, 1)

                p = New System.Diagnostics.Process
                p.StartInfo.FileName = "msiexec.exe"
                p.StartInfo.CreateNoWindow = False
                p.StartInfo.UseShellExecute = True
                If gbSilent = False Then
                    p.StartInfo.Arguments = "/x " & sProduct
                Else
                    p.StartInfo.Arguments = "/x " & sProduct & " /qn"

                End If
                p.Start()
                ' Each uninstall is awaited before the next starts, because Windows Installer
                ' runs one installation at a time. A non-zero return code is only logged, and
                ' the loop goes on.
                p.WaitForExit()
                AddLine("MSI return code for uninstall: " & p.ExitCode.ToString, 1)
                If p.ExitCode.ToString = "0" Then
                    AddLine("Uninstalled correctly", 1)

                End If

            Next
        Catch ex As Exception
            AddLine("Error Integer Uninstall MIR: " & ex.Message, 3)
        End Try

    End Sub


    Private Sub InstallNewMIR()
        Dim p As New System.Diagnostics.Process
        Dim sargs As String
        Dim sLogname As String

        AddLine("Installing New version Of MIR", 1)
        Try
            ' An unset config value leaves gsMSIName as Nothing, which VB also treats as equal
            ' to "".
            If gsMSIName = "" Then
                'Must be version 5 of MIR as this does not support new cmd values: LK, CF and CO
                gsMSIName = "Monitor_Information_Reportingv5.msi"
            End If
            ' gsLogPath is set only in the registry branch of GetLogFilePath and cleared when the
            ' log falls back to the temp folder. With the temp-folder log, the MSI log name is
            ' relative and resolves against the current directory.
            sLogname = gsLogPath & "MIRClientMSI.log"

            p.StartInfo.FileName = "msiexec.exe"
            p.StartInfo.CreateNoWindow = False
            p.StartInfo.UseShellExecute = True

            'Quotes inside property values are doubled so that they stay part of the value
            sargs = "/i " & gsMSIName & " CO=""" & Replace(gsCompanyName, """", """""") & """ LK=""" & Replace(gsLK, """", """""") & """ /L*V """ & sLogname & """"
            AddLine("Arguments: " & sargs, 1)
            If gbSilent = False Then
                p.StartInfo.Arguments = sargs
            Else
                p.StartInfo.Arguments = sargs & " /qn"
            End If
            p.Start()
            p.WaitForExit()
            AddLine("MSI return code for install: " & p.ExitCode.ToString, 1)
            giExitCode = p.ExitCode
            If p.ExitCode.ToString = "0" Then
                AddLine("MIR Installed succesfully", 1)
            End If


        Catch ex As Exception
            AddLine("Error in MIR install: " & ex.Message, 3)
            giExitCode = 1
        End Try

    End Sub

    Private Sub ReadCommandLines()
        AddLine("Getting Command Lines", 1)
        gsCommandLine = Command.ToString
        AddLine(gsCommandLine, 1)
        'Check for a company name first
        If ReadCommandLine("/CO") = True Then
            gsCompanyName = ReadInfofromCommandLine("CO")
        End If
        'Check for a LK
        If ReadCommandLine("/LK") = True Then
            gsLK = ReadInfofromCommandLine("LK")
        End If
        gbSilent = ReadCommandLine("/QN")

        AddLine(CStr("....Company: ") & CStr(gsCompanyName), 1)
        AddLine("....LK: " & CStr(gsLK), 1)

        AddLine("....Silent: " & gbSilent.ToString, 1)

    End Sub

    '''<summary>
    '''We need to read the command line with everything in quotes.
    '''1st quote encountered, get everthing until final quote.
    '''Search command line for switch.
    '''</summary>
    Public Function ReadInfofromCommandLine(ByVal sSwitch As String) As Object
        '----------------------------------------------------------------------------------------
        ' Reads a String from specified Field
        '
        ' In Parameters:    sSwitch         Switch that want first value for 
        ' Out Parameters:   ReadInfofromCommandLine
        ' In/Out Parameters: -
        ' Global Variables: -
        ' External Functions: -
        '----------------------------------------------------------------------------------------
        Dim sCommand As String = ""
        Dim iPos As Integer
        Dim sChar As String = ""
        Dim sPart As String = ""
        Dim bFoundStart As Boolean = False
        Dim bFoundEnd As Boolean = False
        ' Stays False if an exception occurs; it becomes "" only when the whole line is
        ' scanned without finding a closing quote.
        Dim sRetVal As Object = False

        Try


            sCommand = CStr(Command)

            ' The value must follow the switch directly in quotes, as /CO"Some Name"; with /CO
            ' "Some Name", the space becomes part of sPart and the switch does not match. A
            ' "/" inside a value restarts switch scanning, so values cannot contain one.
            For iPos = 0 To sCommand.Length - 1
                sChar = sCommand.Substring(iPos, 1)
                If sChar = "/" Then
                    bFoundStart = True
                    sPart = ""
                Else
                    If sChar = Chr(34) And bFoundStart = True Then
                        ' Only sPart is upper-cased, so sSwitch must be passed in upper case.
                        If sSwitch = sPart.ToUpper Then
                            bFoundStart = False
                            bFoundEnd = True
                            sPart = ""
                        Else
                            bFoundStart = False
                            sPart = ""
                        End If
                    Else
                        If sChar = Chr(34) And bFoundEnd = True Then
                            sRetVal = sPart
                            Return sRetVal
                        Else
                            If bFoundStart Or bFoundEnd Then
                                sPart = sPart & sChar
                            End If

                        End If
                    End If
                End If
            Next iPos
            sRetVal = ""
        Catch ex As Exception
            AddLine("Error Handler Triggered in ReadInfoFromCommandLine", 3)
        End Try

        Return sRetVal

    End Function
    Public Function ReadCommandLine(ByVal sStringToBeSearched As String) As Object
        '----------------------------------------------------------------------------------------
        ' Searches Command Line for specified strings
        '
        ' In Parameters:    sStringToBeSearched     String we are searching for in the commandline 
        ' Out Parameters:   ReadCommandLine
        ' In/Out Parameters: -
        ' Global Variables: gsCommandLine
        ' External Functions: -
        '----------------------------------------------------------------------------------------

        Try


            If gsCommandLine.ToUpper.Contains(sStringToBeSearched) Then
                ReadCommandLine = True
            Else
                ReadCommandLine = False
            End If
        Catch ex As Exception
            ReadCommandLine = ""
        End Try
    End Function

    Private Sub ReadConfigSettings()
        'Here we need to get the MSI name

        Try
            ' Each key is read independently. A missing key makes Settings(...) Nothing,
            ' ReadFromConfig logs the error, and the field keeps its previous value.
            ReadFromConfig("MSI Name", gsMSIName)
            'Here we need to get the current LicenseKey if set
            ReadFromConfig("LicenseKey", gsLK)
            'Here we need to get the Company information configured
            ReadFromConfig("CompanyName", gsCompanyName)

            AddLine("...From config msiname: " & gsMSIName, 1)
            AddLine("...From config LK: " & gsLK, 1)
            AddLine("...From config CO: " & gsCompanyName, 1)

        Catch ex As Exception
            AddLine("Error in ReadConfigSettings: " & ex.Message, 3)
        End Try

    End Sub


    ''' <summary>
    ''' The untyped parameters are Object. Passing ByRef writes the value back into the caller's
    ''' field.
    ''' </summary>
    Public Sub ReadFromConfig(ByVal sName, ByRef sValue)
        '----------------------------------------------------------------------------------------
        ' Reads a specific value from given field in the Config file
        '
        ' In Parameters:    sName         Field that want read 
        ' Out Parameters:   sValue
        ' In/Out Parameters: -
        ' Global Variables: goConfig
        ' External Functions: -
        '----------------------------------------------------------------------------------------

        Try
            sValue = goConfig.AppSettings.Settings(sName).Value

        Catch ex As Exception
            AddLine("Error Handler Triggered in ReadFromConfig: " & ex.Message, 3)
        End Try

    End Sub
    ''' <summary>
    ''' Only updates a key that already exists in appSettings; a missing key throws and is
    ''' logged. RefreshSection makes later ConfigurationManager reads see the saved value.
    ''' </summary>
    Public Sub SaveToConfig(ByVal sName, ByVal sValue)
        '----------------------------------------------------------------------------------------
        ' Write a specific value for a specified field in the Config file
        '
        ' In Parameters:    sName     Value/field that want to write to  
        '                   sValue    Value that want write 
        ' Out Parameters:   -
        ' In/Out Parameters: -
        ' Global Variables: goConfig
        ' External Functions: -
        '----------------------------------------------------------------------------------------

        Try

            goConfig.AppSettings.Settings(sName).Value = CStr(sValue)
            goConfig.Save(ConfigurationSaveMode.Full)
            ConfigurationManager.RefreshSection("appSettings")
        Catch ex As Exception
            AddLine("Error Handler Triggered in SaveToConfig: " & ex.Message, 3)

        End Try

    End Sub

    Private Sub RunMIR_Utility()

        ' DeleteInstances must come after CollectWMIInstances, because it reads the names
        ' collected there.
        DeleteGACEntries()
        FindRegistryEntries()
        'Remove the InstallState File.
        DeleteInstallState()
        CollectWMIInstances()
        'Check to see if there are any instances of MIR
        AddLine("Num Instances: " & giNumInstances.ToString, 1)
        DeleteInstances()


    End Sub


    Private Sub DeleteGACEntries()
        Dim sDir As String
        sDir = "C:\windows\assembly\GAC_MSIL\MIRv5"


        Try
            If Directory.Exists(sDir) Then
                'Need to delete all the files in that Directory first

                'Find if MIR files exist.

                AddLine("MIRv5 exists in the GAC", 1)

                'Search for files and delete if found
                For Each item As String In My.Computer.FileSystem.GetFiles(sDir, FileIO.SearchOption.SearchAllSubDirectories)
                    My.Computer.FileSystem.DeleteFile(item)
                    AddLine("Deleted file: " & item, 1)
                Next item
            End If


            'Search for files and delete if found
            sDir = sDir & "_Res"

            If Directory.Exists(sDir) Then

                'Find if MIR files exist.

                AddLine("MIRv5_Res exists in the GAC", 1)

                'Search for files and delete if found
                For Each item As String In My.Computer.FileSystem.GetFiles(sDir, FileIO.SearchOption.SearchAllSubDirectories)
                    My.Computer.FileSystem.DeleteFile(item)
                    AddLine("Deleted file: " & item, 1)
                Next item
            End If

        Catch ex As Exception
            AddLine("Error in DeleteGACEntries: " & ex.Message, 3)
        End Try
    End Sub

    Private Sub FindRegistryEntries()
        Dim Key As RegistryKey
        Dim sValue As String
        Dim aListGUIDS As New List(Of String)

        Try
            AddLine("Finding Registry Entries Root\Installer\Products", 1)
            Key = Registry.ClassesRoot

            ' Matching names are collected first and deleted after the loop, so the key is not
            ' changed while its subkeys are being enumerated. A product key without
            ' ProductName throws at IndexOf and ends this pass as a warning.
            For Each sEntry In Key.OpenSubKey("Installer\Products", True).GetSubKeyNames
                sValue = Key.OpenSubKey("Installer\Products\" & sEntry).GetValue("ProductName")
                'Need to delete this key and all sub keys
                'Now we need to delete this GUID key.

                If sValue.IndexOf("Monitor_Information_Reporting") > -1 Then
                    'Need to delete this key
                    aListGUIDS.Add(sEntry)

                End If

            Next

            'Now that we know what keys to delete lets delete them.

            For Each Item In aListGUIDS
                AddLine("Deleting: " & Item.ToString, 1)
                My.Computer.Registry.ClassesRoot.DeleteSubKeyTree("Installer\Products\" & Item)

            Next
        Catch ex As Exception
            AddLine("Warning in FindRegistryEntries: " & ex.Message, 2)

        End Try


        'Need to search for MIRv5 under system wide
        Try


            AddLine("Finding Registry Entries LocalMachine\Software\Classes\Installer\Products", 1)
            Key = Registry.LocalMachine
            aListGUIDS.Clear()

            For Each sEntry In Key.OpenSubKey("Software\Classes\Installer\Products", True).GetSubKeyNames
                sValue = Key.OpenSubKey("Software\Classes\Installer\Products\" & sEntry).GetValue("ProductName")
                'Need to delete this key and all sub keys
                'Now we need to delete this GUID key.

                If sValue.IndexOf("Monitor_Information_Reporting") > -1 Then
                    'Need to delete this key
                    aListGUIDS.Add(sEntry)

                End If

            Next

            'Now that we know what keys to delete lets delete them.

            For Each Item In aListGUIDS
                AddLine("Deleting: " & Item.ToString, 1)
                My.Computer.Registry.LocalMachine.DeleteSubKeyTree("Software\Classes\Installer\Products\" & Item)

            Next

        Catch ex As Exception
            AddLine("Warning in FindRegistryEntries: " & ex.Message, 2)

        End Try

    End Sub

    Private Sub DeleteInstallState()
        Dim RegMain As RegistryKey = Nothing
        Dim RegKeyPath As String = Nothing
        Dim iFoundPoint As Integer
        Dim sDir As String

        RegKeyPath = "Software\Ralrato\MIR v5 Client"

        Try

            AddLine("Starting Reading Defaults from Registry", 1)
            Dim sPath As String
            'Delete the Install State file as MSI was updated
            RegMain = Registry.LocalMachine.OpenSubKey(RegKeyPath, False)

            'Check to see if that was a 64 bit installation
            If RegMain Is Nothing Then
                RegKeyPath = "Software\\Ralrato_32\\MIR v5 Client"
                RegMain = Registry.LocalMachine.OpenSubKey(RegKeyPath)
            End If

            If Not RegMain Is Nothing Then
                For Each sValue In RegMain.GetValueNames
                    iFoundPoint = sValue.IndexOf("PNPIDXML")
                    If iFoundPoint > -1 Then
                        sPath = RegMain.GetValue(sValue).ToString
                        AddLine("Path: " & sPath, 1)
                    End If

                Next

                'Need to strip off MIRv5.xml to get the directory
                iFoundPoint = sPath.LastIndexOf("\")
                sPath = sPath.Substring(0, iFoundPoint)
                AddLine("sDIR: " & sPath, 1)
                sDir = sPath
                'Now delete the install state file
                If Directory.Exists(sPath) Then
                    Dim sExt As String
                    Dim dirinfo As New DirectoryInfo(sPath)
                    For Each myFile As FileInfo In dirinfo.GetFiles
                        AddLine("file: " & myFile.Extension, 1)
                        sExt = myFile.Extension
                        ' The extension comparison is case-sensitive.
                        If sExt = ".InstallState" Then
                            AddLine("sFile: " & myFile.Name, 1)
                            myFile.Delete()
                        End If
                    Next
                    AddLine("Files deleted.", 1)
                End If

            Else

                sDir = "C:\Program files (x86)\Ralrato\Monitor_Information_Reportingv5"
                If Directory.Exists(sDir) Then
                    Dim sExt As String
                    Dim dirinfo As New DirectoryInfo(sDir)
                    For Each myFile As FileInfo In dirinfo.GetFiles
                        sExt = myFile.Extension
                        If sExt = ".InstallState" Then
                            AddLine("sFile: " & myFile.Name, 1)
                            myFile.Delete()
                        End If
                    Next
                    AddLine("Files deleted.", 1)
                Else
                    AddLine("Reg is not found.", 1)
                End If

            End If

            ' Removes sDir and everything under it in both branches, not just the
            ' .InstallState files. If sDir does not exist, this throws and is logged as a
            ' warning.
            Directory.Delete(sDir, True)


        Catch ex As Exception
            AddLine("Warning in DeleteInstallState: " & ex.Message, 2)
        End Try
    End Sub

    Private Sub CollectWMIInstances()
        Dim sQuery As String
        Dim sName As String

        Dim moc As ManagementObjectCollection
        Dim moi As ManagementBaseObject

        gsConnect = "\\" + My.Computer.Name + "\root\cimv2"

        Try
            'localhost = \\Comptuer\
            sQuery = gsConnect & ":wmi_extension"
            Dim c As ManagementClass = New ManagementClass(sQuery)

            moc = c.GetInstances

            For Each moi In moc
                sName = moi("Name").ToString
                AddLine("Found: " & sName, 1)
                If sName.IndexOf("MIRv5") > -1 Or sName.IndexOf("Monitor Information Reporting") > -1 Then
                    giNumInstances += 1
                    'Need to make the array bigger
                    ReDim Preserve gsInstances(giNumInstances)
                    gsInstances(giNumInstances) = sName
                End If
            Next

        Catch ex As Exception
            AddLine("Error in CollectWMIInstances: " & ex.Message, 3)
        End Try

    End Sub

    Private Sub DeleteInstances()
        Dim mo As ManagementObject

        'localhost = \\Comptuer\

        Try
            For iCtr = 1 To giNumInstances
                AddLine("Name: " & gsConnect & ":WMI_extension.Name=""" & gsInstances(iCtr) & """", 1)
                ' One failed delete ends the loop, and the remaining instances are left.
                mo = New ManagementObject(gsConnect & ":WMI_extension.Name=""" & gsInstances(iCtr) & """")
                AddLine("Object: " & mo.ToString, 1)
                mo.Delete()
                AddLine("Deleted: " & gsInstances(iCtr), 1)
            Next
        Catch ex As Exception
            AddLine("Error DeleteInstances: " & ex.Message, 3)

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
            ' OpenOrCreate does not truncate, so without this seek each line would overwrite
            ' the start of the file.
            logWriter.BaseStream.Seek(0, SeekOrigin.End)
            ComponentName = My.Application.Info.ProductName
            Thread = "0"
            File = AppDomain.CurrentDomain.BaseDirectory
            LogSize = 2000000
            ' The line is in the management-agent log layout. Hours, minutes and seconds are
            ' zero-padded ("9" gives "09"), milliseconds are always 000, and the offset is the
            ' local zone's minutes behind UTC ("+240" for UTC-4).
            logWriter.WriteLine("<![LOG[" & Line & "]LOG]!><" & "time=""" & Right("0" & CStr(Hour(Now)), 2) & ":" & Right("0" & CStr(Minute(Now)), 2) & ":" & Right("0" & CStr(Second(Now)), 2) & ".000" & Format(-TimeZoneInfo.Local.GetUtcOffset(Now).TotalMinutes, "+000;-000") & """ date=""" & LogDate(CStr(Today)) & """ component=""" & ComponentName & """ context="""" type=""" & Type & """ thread=""" & Thread & """ file=""" & File & """>")
            'Writes the log Date
            logWriter.Close()
            ' Runs after Close, because the file must be closed before it can be moved.
            CheckLogfile(LogSize)
        Catch ex As Exception
            'Now we cannot add line due to an error so no reason for an error message

        End Try

    End Sub

    ''' <summary>
    ''' Once the file exceeds logsize bytes (2,000,000 from AddLine), it is renamed with its
    ''' last character replaced by "_". The previous rotated file is deleted first, because
    ''' MoveTo fails when the target exists.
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

    Public Sub GetLogFilePath()
        'Get the log name from the registry for ConfigMan clients
        'No Error Handling or notification here.  If the Local path is null then use the Temp directory
        Dim sRegKey As String
        Dim objRegKey As RegistryKey
        Try

            sRegKey = "Software\\Microsoft\\SMS\\Client\\Configuration\\Client Properties"

            ' Opened writable, so without write access this throws and the temp folder is
            ' used.
            objRegKey = Registry.LocalMachine.OpenSubKey(sRegKey, True)
            'Checks if the local path is defined if not, then check workstation
            If Not objRegKey Is Nothing Then
                ' This name ends in a space, so on rotation the space is the character
                ' replaced: the rotated file gets the name ending .log_. The temp-folder name
                ' has no trailing space and rotates to .lo_. "Local SMS Path" is expected to
                ' end with a backslash.
                gsLogFileName = objRegKey.GetValue("Local SMS Path", "") & "logs\MIRClientInstall.log "
                gsLogPath = objRegKey.GetValue("Local SMS Path", "") & "logs\"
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
            ' The fallback runs before the AddLine call, so this message is written to the
            ' temp-folder log.
            FindTempDirectory()
            AddLine("Current User does not have permissions to Local SMS Path: " & gsLogFileName, 1)
        End Try

    End Sub
    Private Sub FindTempDirectory()
        Dim sTempFile As String
        Dim iLengthString As Integer
        Dim sSearch As String
        Dim iCtr As Integer

        Try
            sSearch = ""

            ' GetTempFileName creates an empty file, deleted below, and returns its path. The loop walks back
            ' to the last backslash or slash, and iCtr counts the characters to cut off. For example,
            ' "C:\T\tmp1.tmp" becomes "C:\T\MIRClientInstall.log".
            sTempFile = My.Computer.FileSystem.GetTempFileName
            iLengthString = sTempFile.Length
            While sSearch <> "\" And sSearch <> "/" And iLengthString <> 1
                'Loop while not found last \ or / or end of the string name (in error)
                iLengthString = iLengthString - 1
                sSearch = sTempFile.Substring(iLengthString, 1)
                iCtr += 1
            End While
            gsLogFileName = sTempFile.Remove(iLengthString, iCtr) & "\MIRClientInstall.log"
            gsLogPath = ""
            File.Delete(sTempFile)

        Catch ex As Exception
            gsLogFileName = "C:\MIRClientInstall.log"
        End Try
    End Sub
    ''' <summary>
    ''' Month-day-year without zero padding, so March 5 gives "3-5-" followed by the year. The
    ''' string is parsed back with the current culture.
    ''' </summary>
    Public Function LogDate(ByVal sDate As String) As String
        'This formats the Date proper for the Log file

        Dim sDay As String
        Dim sMonth As String
        Dim sYear As String

        sDay = Day(CDate(sDate))
        sMonth = Month(CDate(sDate))
        sYear = Year(CDate(sDate))

        LogDate = sMonth & "-" & sDay & "-" & sYear

    End Function
    ''' <summary>
    ''' Needs gsLogFileName set by GetLogFilePath first.
    ''' </summary>
    Public Sub AddLogIntro()
        '----------------------------------------------------------------------------------------
        ' Adds the intro lines to the log file
        '
        ' In Parameters:    -
        ' Out Parameters:    -
        ' In/Out Parameters: -
        ' External Functions: -
        '----------------------------------------------------------------------------------------


        Try

            AddLine("::::::::::::::::::::::::::::::::::", 1)
            AddLine("MIR Client Install", 1)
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
