' Runs the setup: Main prepares logging and shows the main form, and RunSetup carries out the
' chosen steps in a fixed order, from inventory MOF changes through package, query, view and
' report creation to tracking and cleanup. The MOF work shares three module-level paths.
' EditSMSDefMof sets them, BackupMOF copies the live file to a working copy, the *MOFEdit routines
' append class blocks to that copy when CheckMOFforEdit finds no marker, and RenameMOF swaps the
' edited copy in while keeping the old file under a backup name. When the site version is not
' CM07, MOF files from the program's MOF folder are imported through WMI by UploadMOFEdit instead.
' The report categories the user picked decide which view entries are flagged, and the flags
' decide which of those files are imported.
Imports System.IO
Imports System.Management
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports MidaTia.GlobalVariables
Imports MidaTia.ResourceStrings
Imports System.Reflection
Imports MidaTia.ReportService2010


Partial Module SetupModule

    Dim msSQLConnectionString As String
    Dim msSQL As String

    ''' <summary>
    ''' Paths shared by the MOF steps: msPath is the live MOF, msPathToEdit the working copy that
    ''' edits are appended to, and msPathEdited the name the working copy takes before it replaces
    ''' the live file. EditSMSDefMof sets all three before each BackupMOF call, and BackupMOF may
    ''' change msPathToEdit.
    ''' </summary>
    Dim msPathEdited As String
    Dim msPathToEdit As String
    Dim msPath As String

    Dim moSQLConn As SqlConnection = Nothing
    Dim moSQLcmd As SqlCommand = Nothing
    Dim moPkgID As Object

    Dim mbCreated As Boolean

    Dim msSavedSRSFolder As String
    Dim msSavedParentFolder As String

    Const BOTHCLASSANDREPORT As Integer = 3
    Const PT_R As Integer = 0
    ''' <summary>
    ''' Each value in this group from ADMINRIGHTS onward is a single power of two, so any set of
    ''' them can be combined with Or without overlapping bits.
    ''' </summary>
    Const ADMINRIGHTS As Integer = 32768
    Const MOMALERTONFAIL As Integer = 64
    Const USEUNCPATH As Integer = 1048576
    Const HIDEWINDOW As Integer = 16777216
    Const SUPPRESS_NOTIFICATIONS As Integer = 1024
    Const ANY_PLATFORM As Integer = 134217728
    Const USERCONTEXT As Integer = 16384
    Const EVERYUSER As Integer = 65536
    Const DISABLEMOMALERT As Integer = 32

    Dim msDestinationFolder As String
    Dim msCurrServer As String
    Dim oRS2010 As New ReportService2010.ReportingService2010

    Dim mbErrorInUploadingRDLs As Boolean = False
    Dim msTracking As com.ralratodownloads.TrackerData
    Dim msTrackerWeb As com.ralratodownloads.Tracker_Service

    ''' <summary>
    ''' Logging is prepared before the form opens so that anything the form starts can write to the
    ''' log; ShowDialog blocks, so Main returns only after the main form closes.
    ''' </summary>
    Sub Main()

        GetLogFilePath()
        AddIntroToLogFile()
        CheckForVerboseLogging()

        frmMain.ShowDialog()

    End Sub

    Sub RunSetup()
        ' gbCreateReports is tested twice so that CheckForSQLViews runs before CreateReports; only
        ' the second test logs the skip message. Progress is advanced and LoadComplete called only
        ' after DeleteERFiles.
        GetSQLVersion()

        ' A machine policy request is sent only when the MOF was edited, while the hardware
        ' inventory cycle below is requested in both cases.
        If gbEditMof = True Then
            EditSMSDefMof()
            RunSCCMAction("Request & Evaluate Machine Policy")
        Else
            AddLine("SMS_Def.mof not edited as per user choice.", BASIC)
        End If

        CheckForDisplayKey()
        RunSCCMAction("Hardware Inventory Collection Cycle")

        If gbCreatePkg = True Then
            WriteLKToConfigFiles()
            CreatePackageandProgram()
        End If

        CreateCMQuery()

        If gbCreateReports = True Then
            CheckForSQLViews()
        End If

        If gbCreateReports = True Then
            CreateReports()
        Else
            AddLine("Reports not created as per user choice.", BASIC)
        End If

        If gbTrack Then
            SendTrackerData()
        End If

        DeleteERFiles()

        AddLine("Completed", BASIC)

        frmMain.IncrementProgress()
        frmMain.LoadComplete()
        AddLine("Setup complete.", BASIC)
        AddLine("Time: " & Now.ToString, Basic)


    End Sub

    Sub EditSMSDefMof()

        If gbVerbose Then AddLine("Start of EditSMSDefMOF", BASIC)

        'This loops through the reports to be created and selects the appropriate
        'queries/views to be edited.
        SelectMOFEdits()

        ' SelectMOFEdits runs outside this Try, so its exceptions reach RunSetup; any exception
        ' from here on is logged as critical and the rest of this method is skipped.
        Try


            If gbConfigMOFExists Then
                AddLine("Starting Configuration MOF Edits", BASIC)
                msPath = gsSMSDefMof
                ' msPathEdited briefly holds the folder of the main MOF, and the edited path must
                ' be built last because it overwrites that folder value. E.g. a main MOF at
                ' C:\Site\hinv\sms_def.mof gives C:\Site\hinv\Configuration.mof,
                ' ConfigurationBackup.mof and ConfigurationEdited.mof in that folder.
                msPathEdited = My.Computer.FileSystem.GetParentPath(msPath)
                msPath = msPathEdited & "\Configuration.mof"
                msPathToEdit = msPathEdited & "\ConfigurationBackup.mof"
                msPathEdited = msPathEdited & "\ConfigurationEdited.mof"

                If gbVerbose Then
                    AddLine("msPath: " & msPath, BASIC)
                    AddLine("msPathEdited: " & msPathEdited, BASIC)
                    AddLine("msPathToEdit: " & msPathToEdit, BASIC)
                End If

                ' These calls must run in this order: BackupMOF makes the working copy, the writer
                ' fills it, and RenameMOF swaps it in. Without the copy nothing is written or swapped.
                If BackupMOF("ConfigurationBackup") Then
                    WriteConfigMOFs()
                    RenameMOF("Configuration")
                End If
            Else
                AddLine("Configuration MOF does Not exist. Therefore the config mof edits are Not being created.", BASIC)
            End If

            ' CM07 sites get sms_def.mof itself edited on disk; any other version imports the
            ' prepared MOF files through WMI instead, so the marker checks and file swaps apply to
            ' the main MOF only for CM07.
            If gsSCCMVer = "CM07" Then
                If Not My.Computer.FileSystem.FileExists(gsSMSDefMof) Then
                    AddLine("sms_def.mof could not be found", CRITICAL)
                Else
                    msPath = gsSMSDefMof
                    ' Same folder step as the configuration branch; here the live file is
                    ' gsSMSDefMof itself, so msPath needs no rebuild.
                    msPathEdited = My.Computer.FileSystem.GetParentPath(msPath)
                    msPathToEdit = msPathEdited & "\sms_defBackup.mof"
                    msPathEdited = msPathEdited & "\sms_defEdited.mof"
                    If gbVerbose Then
                        AddLine("msPath: " & msPath, BASIC)
                        AddLine("msPathEdited: " & msPathEdited, BASIC)
                        AddLine("msPathToEdit: " & msPathToEdit, BASIC)
                    End If
                    If BackupMOF("sms_defBackup") Then
                        EditSMSMOF()
                        RenameMOF("sms_def")
                    End If
                End If
            Else
                WriteMOFToFiles()
            End If
        Catch ex As Exception
            AddLine("Error handler triggered in EditSMSDefMOF: " & ex.Message, CRITICAL)
        End Try
    End Sub

    ''' <summary>
    ''' Each report entry is read as category, hyphen, name: the text before the first hyphen is the
    ''' category, e.g. "Hardware-Disk" gives "Hardware", and every view entry with that category is
    ''' flagged. A name with no hyphen makes IndexOf return -1 and Substring throw. Flags are only
    ''' set here, never cleared, so selections build up across reports, and gsCategory is left
    ''' holding the last report's category.
    ''' </summary>
    Private Sub SelectMOFEdits()
        frmMain.IncrementProgress()
        For Each strReport In gsReports

            Dim strName As String = strReport.ToString
            Dim pos As Integer = strName.IndexOf("-")
            gsCategory = strName.Substring(0, pos)

            'Select the required MOF Edit based on the Report Category
            For Each kvp In gdViewNames
                If kvp.Value.sCategory = gsCategory Then
                    gdViewNames(kvp.Key).bSelected = True
                End If
            Next

        Next
    End Sub

    ''' <summary>
    ''' Imports one MOF file through the site's WMI provider: the whole file text goes in the
    ''' MofBuffer parameter of SMS_InventoryReport.ImportInventoryReport, and a StatusCode of 0 is
    ''' the only result counted as imported. Other codes are logged as critical. Exceptions are
    ''' logged as errors and not rethrown, so the caller moves on to the next file.
    ''' </summary>
    Private Sub UploadMOFEdit(sFile As String)
        Try
            If gbVerbose Then AddLine("sFile has been set: " & sFile, Basic)

            Dim sMof As String
            sMof = My.Computer.FileSystem.ReadAllText(sFile)

            If gbVerbose Then AddLine("sMOF has been set and text read", BASIC)

            ' The scope has no server part, so it refers to the local machine; e.g. site code ABC
            ' gives root\sms\site_ABC.
            Dim sScope As String = String.Format("root\sms\site_{0}", gsSiteCode)
            If gbVerbose Then AddLine("Scope has been set", Basic)

            Dim mc As New ManagementClass(sScope, "SMS_InventoryReport", Nothing)
            If gbVerbose Then AddLine("SMS_InventoryReport class has been set", Basic)

            Dim inParams As ManagementBaseObject = mc.GetMethodParameters("ImportInventoryReport")
            If gbVerbose Then AddLine("inParams has been created.", Basic)

            'mandatory since SCCM 2007 OOB
            inParams("InventoryReportID") = "{00000000-0000-0000-0000-000000000001}"
            If gbVerbose Then AddLine("InventoryReportID has been set", Basic)

            'mandatory since SCCM 2007 OOB
            inParams("ImportType") = 3
            If gbVerbose Then AddLine("ImportType has been set", Basic)

            inParams("MofBuffer") = sMof
            If gbVerbose Then AddLine("Mofbuffer has been set", Basic)

            Dim outParams As ManagementBaseObject = mc.InvokeMethod("ImportInventoryReport", inParams, Nothing)
            If gbVerbose Then AddLine("Method has been invoked", Basic)

            Dim rc As UInteger = CUInt(outParams("StatusCode"))
            If gbVerbose Then AddLine("Result code has been returned", Basic)

            If rc = 0 Then
                AddLine("" & sFile & " MOF File was imported", Basic)
            Else
                AddLine("" & sFile & " MOF file was not imported.", CRITICAL)
            End If

        Catch ex As Exception
            AddLine("Error in Importing: " & sFile & ". " & ex.Message, [ERROR])
        End Try
    End Sub


    ''' <summary>
    ''' Scans the MOF folder under gsDIR. A file whose name contains "ER Base Reports" is imported
    ''' whatever is selected. Any other file, unless its name contains "Config", is imported when
    ''' its name contains the category of a view entry flagged by SelectMOFEdits. Exit For limits
    ''' that second test to one import per file even when several categories match.
    ''' </summary>
    Private Sub WriteMOFToFiles()
        AddLine("Starting WriteMOFToFiles", BASIC)
        Try
            ' CreateDirectory does nothing when the folder already exists, so this only fails when
            ' the folder cannot be created at all.
            System.IO.Directory.CreateDirectory(gsDIR & "\MOF")
        Catch ex As Exception
            AddLine("Error in Creating MOF directory", CRITICAL)
        End Try
        Dim Files() As String
        Files = System.IO.Directory.GetFiles(gsDIR & "\MOF")
        For Each Filename In Files
            If Filename.Contains("ER Base Reports") Then
                UploadMOFEdit(Filename)
            End If
            If Not Filename.Contains("Config") Then
                For Each kvp In gdViewNames
                    If Filename.Contains(kvp.Value.sCategory) Then
                        If kvp.Value.bSelected Then
                            AddLine("Uploading: " & Filename, BASIC)
                            UploadMOFEdit(Filename)
                            Exit For
                        End If
                    End If
                Next
            End If
        Next
        frmMain.IncrementProgress()
    End Sub

    ''' <summary>
    ''' Copies the live MOF (msPath) to msPathToEdit, which then serves as the working copy that the
    ''' edit routines append to. CopyFile does not overwrite, so when that name is taken a numbered
    ''' name is chosen first and msPathToEdit is changed to it. Later steps use the changed path.
    ''' Returns False when the copy was not made.
    ''' </summary>
    Private Function BackupMOF(sType As String) As Boolean
        Try

            If gbVerbose = True Then AddLine("Start of Backup MOF", BASIC)

            ' E.g. with sType "sms_defBackup" and sms_defBackup.mof already present, the loop
            ' tries sms_defBackup1.mof through sms_defBackup10.mof and takes the first free name.
            If My.Computer.FileSystem.FileExists(msPathToEdit) Then
                Dim n As Integer

                Dim bCreated As Boolean = False
                n = 1

                Do

                    Dim sFolderPath As String
                    Dim sFileName As String

                    sFolderPath = My.Computer.FileSystem.GetParentPath(msPathToEdit)
                    sFileName = sType & n.ToString & ".mof"

                    If Not My.Computer.FileSystem.FileExists(sFolderPath & "\" & sFileName) Then
                        msPathToEdit = sFolderPath & "\" & sFileName
                        bCreated = True
                        Exit Do
                    End If

                    n = n + 1

                Loop While n <= 10

                ' The original working-copy name is freed by deleting that file only when all ten
                ' numbered names are taken, so the copy below can reuse it.
                If Not bCreated Then

                    My.Computer.FileSystem.DeleteFile(msPathToEdit)

                End If

            End If

            ' An exception here or earlier returns False, and EditSMSDefMof then skips both the
            ' edits and the swap for this file.
            My.Computer.FileSystem.CopyFile(msPath, msPathToEdit)

            AddLine("Backup Complete: " & sType, BASIC)
            Return True
        Catch ex As Exception
            AddLine("Error handler triggered in BackupMOF.", CRITICAL)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Swaps the edited working copy in for the live MOF with three renames inside the same folder.
    ''' E.g. for sms_def: sms_defBackup.mof becomes sms_defEdited.mof, then sms_def.mof becomes
    ''' sms_defBackup.mof, the name that was just freed, and finally sms_defEdited.mof becomes
    ''' sms_def.mof.
    ''' </summary>
    Private Sub RenameMOF(sType As String)
        Dim sFileName As String
        sFileName = msPathToEdit
        If gbVerbose Then AddLine("RenameMOF", BASIC)
        Try

            ' RenameFile takes only a new name, so the file stays in its folder and ends up at the
            ' path held in msPathEdited. A failure here is shown in a message box, and the live
            ' file stays in place.
            My.Computer.FileSystem.RenameFile(msPathToEdit, sType & "Edited.mof")

        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try
        Dim bCreated As Boolean = False
        Dim n As Integer = 0
        ' Tries sTypeBackup.mof first, then Backup1 to Backup10. RenameFile throws when the target
        ' name exists, and that moves the loop to the next number; the flag test at the top of the
        ' loop ends it after the first success.
        Do

            If bCreated = True Then Exit Do
            Try
                If n = 0 Then
                    My.Computer.FileSystem.RenameFile(msPath, sType & "Backup.mof")
                Else
                    My.Computer.FileSystem.RenameFile(msPath, sType & "Backup" & n.ToString & ".mof")
                End If

                bCreated = True
            Catch ex As Exception
                bCreated = False
            End Try


            n = n + 1
        Loop While n <= 10

        If bCreated = False Then

            My.Computer.FileSystem.DeleteFile(sFileName)
            My.Computer.FileSystem.RenameFile(msPath, sType & "Backup.mof")

        End If

        ' Renaming to the live name works only because the live file was moved away above. This
        ' call has no Try of its own, so a failure reaches EditSMSDefMof's handler.
        My.Computer.FileSystem.RenameFile(msPathEdited, sType & ".mof")
    End Sub

    ''' <summary>
    ''' Overwrites the working copy (FileMode.Create truncates it) with sLine, writing each
    ''' CRLF-terminated piece as its own line. E.g. "a" CRLF "b" writes lines a and b. A trailing
    ''' CRLF leaves sLine empty, so the loop stops without an extra blank line, and an empty sLine
    ''' leaves the file empty.
    ''' </summary>
    Private Sub RecreateMOFFile(sLine As String)
        Dim loc As Integer
        Dim strReader As FileStream
        strReader = New FileStream(msPathToEdit, FileMode.Create)
        Dim srReader As StreamWriter = New StreamWriter(strReader)
        If gbVerbose Then AddLine("Recreating MOF File", BASIC)
        loc = sLine.IndexOfAny("" & Chr(13) & Chr(10))
        Try

            While sLine <> ""

                ' Only the two-character CRLF pair splits lines; a lone CR or LF stays inside the
                ' written line.
                loc = sLine.IndexOf("" & Chr(13) & Chr(10))

                If loc <> -1 Then
                    Dim sSubstring As String = sLine.Substring(0, loc)
                    srReader.WriteLine(sSubstring)
                    sLine = sLine.Substring(loc + 2)
                Else
                    srReader.WriteLine(sLine)
                    Exit While
                End If


            End While

        Catch ex As Exception
            AddLine("Error handler triggered in RecreateMOFFile", CRITICAL)
        End Try
        ' The writer is closed before its underlying stream so that its buffered text is flushed
        ' to the file.
        srReader.Close()
        strReader.Close()
    End Sub

    ''' <summary>
    ''' Searches the whole working copy for the marker text; InStr gives a 1-based position, or 0
    ''' when the text is absent. If reading throws, the function value is never assigned, so it
    ''' returns False and the caller appends its block.
    ''' </summary>
    Private Function CheckMOFforEdit(sstring As String) As Boolean
        Try
            Dim sr As System.IO.StreamReader = System.IO.File.OpenText(msPathToEdit)
            If InStr(sr.ReadToEnd(), sstring) <> 0 Then
                CheckMOFforEdit = True
                AddLine("MOF edit exists for: " & sstring, BASIC)
            Else
                CheckMOFforEdit = False
            End If
            sr.Close()

        Catch ex As Exception
            AddLine("Error handler triggered in CheckMOFforEdit: " & ex.Message, CRITICAL)
        End Try
    End Function

    ''' <summary>
    ''' Each flag selects one or two class blocks to append to the working copy, and the call order
    ''' here sets the order of the blocks in the file. Each routine checks its own marker first, so
    ''' running this again over a copy that already holds a block skips that block.
    ''' </summary>
    Private Sub EditSMSMOF()

        If gbAppMOFEdit = True Then
            AppMOFEdit()
            PkgMOFEdit()
        End If

        If gbSQLMOFEdit Then
            DBMOFEdit()
            SQLPlusMOFEdit()
        End If

        If gbSIEdit Then
            SIMOFEdit()
        End If

        ' RALSAZO is added on every pass whatever the user selected; its marker check still prevents
        ' a duplicate.
        EWRPLUSMOFEdit()

        If gbLUGMOFEdit = True Then
            LocalGroupMOFEdit()
            LocalUserMOFEdit()
        End If

        If gbMappedDriveEdit = True Then
            MappedDriveMOFEdit()
        End If

        If gbMappedPrinterEdit = True Then
            MappedPrinterMOFEdit()
        End If

        If gbNICMOFEdit Then
            NICMOFEdit()
        End If

        If gbProxyMOFEdit = True Then
            ProxyMOFEdit()
        End If

        If gbServicesEdit Then
            ServMofEdit()
        End If

        If gbShareEdit Then
            SharePlusMOFEdit()
            SharePermissionMOFEdit()
        End If

        If gbUserProgramEdit Then
            UserProgramMOFEdit()
        End If

        If gbVolumesMOFEdit = True Then
            VolumesMOFEdit()
        End If

        frmMain.IncrementProgress()
    End Sub

    Private Sub AppMOFEdit()
        ' The marker passed to CheckMOFforEdit is the exact Class line written below, so the two
        ' must change together or a rerun appends a second copy of the class. The writer opens in
        ' append mode, so the block goes after the copied MOF and any earlier edits.
        If Not CheckMOFforEdit("Class ESP_CM12Application") Then
            Dim sw As New System.IO.StreamWriter(msPathToEdit, True)
            If gbVerbose Then AddLine("AppMOFEdit", Basic)
            Try
                AddLine("Starting AppMOFEdit", BASIC)
                sw.WriteLine("")
                sw.WriteLine("// Ralrato - Start Ralrato Application")
                sw.WriteLine("//----------------------------------------------------")
                ' SMS_Report(TRUE) on the class and on each property marks it for inventory
                ' reporting. The properties marked key together identify one instance, here Id,
                ' IsMachineTarget and Revision.
                sw.WriteLine("[SMS_Report(TRUE), SMS_Group_Name(""ESP Application""), SMS_Class_ID(""Ralrato|ESP_CM12Application|1.0""),")
                sw.WriteLine("SMS_Namespace (False), Namespace (""\\\\\\\\localhost\\\\root\\\\Ralrato"") ]")
                sw.WriteLine("")
                sw.WriteLine("Class ESP_CM12Application: SMS_Class_Template")
                sw.WriteLine("{")
                sw.WriteLine("[SMS_Report(TRUE),key] string Id;")
                sw.WriteLine("[SMS_Report(TRUE),key] string IsMachineTarget;")
                sw.WriteLine("[SMS_Report(TRUE),key] string Revision;")
                sw.WriteLine("[SMS_Report(TRUE)]   string InstallState;")
                sw.WriteLine("[SMS_Report(TRUE)]   string IsPreflightOnly;")
                sw.WriteLine("[SMS_Report(TRUE)]   DateTime LastEvalTime;")
                sw.WriteLine("[SMS_Report(TRUE)]   DateTime LastInstallTime;")
                sw.WriteLine("[SMS_Report(TRUE)]   string Name;")
                sw.WriteLine("[SMS_Report(TRUE)]   DateTime ReleaseDate;")
                sw.WriteLine("[SMS_Report(TRUE)]   string Publisher;")
                sw.WriteLine("[SMS_Report(TRUE)]   DateTime StartTime;")
                sw.WriteLine("[SMS_Report(TRUE)]   string SoftwareVersion;")
                sw.WriteLine("[SMS_Report(TRUE)]   string UserUIExperience;")
                sw.WriteLine("};")
                sw.WriteLine("// Ralrato - End Ralrato App")
                sw.WriteLine("")
                sw.Flush()
                sw.Close()
                AddLine("Finished App_Packages Edit", BASIC)
            Catch ex As Exception
                AddLine("Error handler triggered in App", CRITICAL)
            End Try
        End If

    End Sub

    Private Sub PkgMOFEdit()
        ' Same pattern as the application block: a marker check on the Class line, an append, and
        ' a package class keyed on PackageID, ProgramID and UserID, so each user's run of each
        ' program gets its own instance.
        If Not CheckMOFforEdit("Class ESP_CM12Package") Then
            Dim sw As New System.IO.StreamWriter(msPathToEdit, True)
            If gbVerbose Then AddLine("PkgMOFEdit", Basic)

            Try
                AddLine("Starting PkgMOFEdit", BASIC)
                sw.WriteLine("")
                sw.WriteLine("// Ralrato - Start Ralrato Package")
                sw.WriteLine("//----------------------------------------------------")
                sw.WriteLine("[SMS_Report(TRUE), SMS_Group_Name(""ESP Package""), SMS_Class_ID(""Ralrato|ESP_CM12Package|1.0""),")
                sw.WriteLine("SMS_Namespace (False), Namespace (""\\\\\\\\localhost\\\\root\\\\Ralrato"") ]")
                sw.WriteLine("")
                sw.WriteLine("Class ESP_CM12Package: SMS_Class_Template")
                sw.WriteLine("{")
                sw.WriteLine("[SMS_Report(TRUE),key] string PackageID;")
                sw.WriteLine("[SMS_Report(TRUE),key] string ProgramID;")
                sw.WriteLine("[SMS_Report(TRUE),key] string UserID;")
                sw.WriteLine("[SMS_Report(TRUE)]   string State;")
                sw.WriteLine("[SMS_Report(TRUE)]   string SuccessOrFailureCode;")
                sw.WriteLine("[SMS_Report(TRUE)]   DateTime RunStartTime;")
                sw.WriteLine("[SMS_Report(TRUE)]   string SuccessOrFailureReason;")
                sw.WriteLine("};")
                sw.WriteLine("// Ralrato - End Ralrato Packages")
                sw.WriteLine("")
                sw.Flush()
                sw.Close()
                AddLine("Finished Packages Edit", BASIC)
            Catch ex As Exception
                AddLine("Error handler triggered in Packages.", CRITICAL)
            End Try
        End If
    End Sub

    Private Sub EWRPLUSMOFEdit()
        ' Appends the module status class keyed on Module alone, so each module reports as a
        ' single instance; the marker is the "Class RALSAZO" line written below.
        If Not CheckMOFforEdit("Class RALSAZO") Then
            Dim sw As New System.IO.StreamWriter(msPathToEdit, True)

            Try
                AddLine("Starting RALSAZO MOF edit", BASIC)
                sw.WriteLine("")
                sw.WriteLine("// Ralrato - Start Ralrato RALSAZO  ")
                sw.WriteLine("//----------------------------------------------------")
                sw.WriteLine("[SMS_Report(TRUE), SMS_Group_Name(""RALSAZO Modules""), SMS_Class_ID(""Ralrato|RALSAZO|1.0""),")
                sw.WriteLine("SMS_Namespace (False), Namespace (""\\\\\\\\localhost\\\\root\\\\Ralrato"") ]")
                sw.WriteLine("")
                sw.WriteLine("Class RALSAZO: SMS_Class_Template")
                sw.WriteLine("{")
                sw.WriteLine("[SMS_Report(TRUE),key] string Module;")
                sw.WriteLine("[SMS_Report(TRUE)] string Enabled;")
                sw.WriteLine("[SMS_Report(TRUE)]   string Error;")
                sw.WriteLine("[SMS_Report(TRUE)]   DateTime EWRLastRunDate;")
                sw.WriteLine("[SMS_Report(TRUE)]   string EWRVersion;")
                sw.WriteLine("[SMS_Report(TRUE)]   string License;")
                sw.WriteLine("[SMS_Report(TRUE)]   string LogFileLocation;")
                sw.WriteLine("[SMS_Report(TRUE)]   string EWRLastUser;")
                sw.WriteLine("};")
                sw.WriteLine("// Ralrato - End Ralrato RALSAZO")
                sw.WriteLine("")
                sw.Flush()
                sw.Close()

                AddLine("Finished RALSAZO Edit", BASIC)

            Catch ex As Exception
                AddLine("Error handler triggered in RALSAZO.", CRITICAL)
            End Try
        End If
    End Sub

    Private Sub DBMOFEdit()
        ' Keyed on both DatabaseName and SQLServerName, so the same database name on two servers
        ' yields two separate instances.
        If Not CheckMOFforEdit("Class ESP_Database") Then
            Dim sw As New System.IO.StreamWriter(msPathToEdit, True)
            If gbVerbose Then AddLine("DBMOFEdit", Basic)
            Try
                AddLine("Starting DBMOFEdit", BASIC)
                sw.WriteLine("")
                sw.WriteLine("// Ralrato - Start Ralrato Databases ")
                sw.WriteLine("//----------------------------------------------------")
                sw.WriteLine("[SMS_Report(TRUE), SMS_Group_Name(""ESP Database""), SMS_Class_ID(""Ralrato|ESP_Database|1.0""),")
                sw.WriteLine("SMS_Namespace (False), Namespace (""\\\\\\\\localhost\\\\root\\\\Ralrato"") ]")
                sw.WriteLine("")
                sw.WriteLine("Class ESP_Database: SMS_Class_Template")
                sw.WriteLine("{")
                sw.WriteLine("[SMS_Report(TRUE),key] string DatabaseName;")
                sw.WriteLine("[SMS_Report(TRUE),key] string SQLServerName;")
                sw.WriteLine("[SMS_Report(TRUE)]   string CompatibilityLevel;")
                sw.WriteLine("};")
                sw.WriteLine("// Ralrato - End Ralrato Databases")
                sw.WriteLine("")
                sw.Flush()
                sw.Close()
                AddLine("Finished Databases Edit", BASIC)
            Catch ex As Exception
                AddLine("Error handler triggered in Databases.", CRITICAL)
            End Try
        End If
    End Sub


    Private Sub LocalGroupMOFEdit()
        ' Keys are UserName, LocalGroupName and UserDomain, so one user in several groups, and
        ' same-named users from different domains, each produce separate instances.
        If Not CheckMOFforEdit("Class ESP_LocalGroup") Then
            Dim sw As New System.IO.StreamWriter(msPathToEdit, True)
            If gbVerbose Then AddLine("LocalGroupMOFEdit", Basic)
            Try
                AddLine("Starting LocalGroup MOF Edit", BASIC)

                sw.WriteLine("")
                sw.WriteLine("// Ralrato - Start Ralrato LocalGroup ")
                sw.WriteLine("//----------------------------------------------------")
                sw.WriteLine("[SMS_Report(TRUE), SMS_Group_Name(""ESP LocalGroup""), SMS_Class_ID(""Ralrato|ESP_LocalGroup|1.0""),")
                sw.WriteLine("SMS_Namespace (False), Namespace (""\\\\\\\\localhost\\\\root\\\\Ralrato"") ]")
                sw.WriteLine("")
                sw.WriteLine("Class ESP_LocalGroup: SMS_Class_Template")
                sw.WriteLine("{")
                sw.WriteLine("[SMS_Report(TRUE),key] string UserName;")
                sw.WriteLine("[SMS_Report(TRUE),key] string LocalGroupName;")
                sw.WriteLine("[SMS_Report(TRUE)]   string Category;")
                sw.WriteLine("[SMS_Report(TRUE),key]   string UserDomain;")
                sw.WriteLine("[SMS_Report(TRUE)]   string Type;")
                sw.WriteLine("[SMS_Report(TRUE)]   string SID;")
                sw.WriteLine("[SMS_Report(TRUE)]   string WellKnownGroup;")
                sw.WriteLine("};")
                sw.WriteLine("// Ralrato - End Ralrato LocalGroup")
                sw.WriteLine("")
                sw.Flush()
                sw.Close()
                AddLine("Finished LocalGroup Edit", BASIC)
            Catch ex As Exception
                AddLine("Error handler triggered in LocalGroup.", CRITICAL)
            End Try
        End If
    End Sub



End Module
