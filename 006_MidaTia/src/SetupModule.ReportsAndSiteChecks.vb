' Deploys report definitions and site settings for a Configuration Manager (SMS) site. It writes a
' WMI query, copies RDL files to each reporting point's install folder, sets SRSInitializeState in
' that server's registry, and publishes reports to Reporting Services through oRS2010. Module
' fields carry state between steps. msCurrServer and msDestinationFolder are set for each
' reporting point and read by the copy and registry routines. gsCategory, gsSRSFolder and
' gsParentFolder must be set before CreateIndividualReports and CreateSRSReport read them. It also
' checks whether this machine is a site server, the Max MIF Size setting and the display registry
' key, and most routines log failures through AddLine rather than throw.
Imports System.IO
Imports System.Management
Imports System.Security.AccessControl
Imports System.Threading
Imports System.Net
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Web.Services.Protocols

Partial Module SetupModule

    ''' <summary>
    ''' Replaces the site's MIR_Query by deleting any existing query of that name and then writing a
    ''' new one, so repeated runs leave a single copy. The query lists SMS_R_System resources that
    ''' have no row in the MIR inventory class, because the left join gives them a null
    ''' ES_MonitorName.
    ''' </summary>
    Private Sub CreateCMQuery()
        Dim col As Object
        Dim sQuery As String
        Dim oQueryResults As Object
        Dim sID As String = ""
        Dim aoQueryResults As Object
        Try
            AddLine("Creating CM Query", BASIC)

            sQuery = "Select * from sms_query where Name = 'MIR_Query'"
            ' wbemFlagReturnImmediately makes ExecQuery return at once instead of waiting for the
            ' full result set.
            aoQueryResults = goWQLConnection.ExecQuery(sQuery, , wbemFlagReturnImmediately)
            ' Only the first match's QueryID is taken, since the loop exits after one result.
            For Each oQueryResults In aoQueryResults
                sID = oQueryResults.QueryID
                AddLine("sID: " & sID, BASIC)
                col = oQueryResults
                Exit For
            Next

            If sID <> "" Then
                'copy query is found. Delete it so it can be re-populated
                oQueryResults = goWQLConnection.Get("SMS_Query.QueryID='" & sID & "'")
                oQueryResults.Delete_()
                AddLine("Old query deleted successfully", BASIC)
            End If
            ' SpawnInstance_ on the SMS_Query class gives a new, unsaved instance, and nothing is
            ' stored on the site until Put_ below.
            col = goWQLConnection.Get("SMS_Query").SpawnInstance_()
            col.Comments = "A query to see which workstations/servers need to re-run Monitor Information Reporting"
            col.Expression = "select * from SMS_R_System left join SMS_G_System_Ralrato_MIR_v5_1_0 on SMS_G_System_Ralrato_MIR_v5_1_0.ResourceID = SMS_R_System.ResourceId where SMS_G_System_Ralrato_MIR_v5_1_0.ES_MonitorName is null"
            col.LimitToCollectionID = Nothing
            col.Name = "MIR_Query"
            col.TargetClassName = "SMS_R_System"
            col.Put_()
            AddLine("MIR_Query created successfully", BASIC)

        Catch ex As Exception
            AddLine("Error in CreateCMQuery: " & ex.Message, CRITICAL)
        End Try
    End Sub



    ''' <summary>
    ''' For each reporting point URL in gsSRSConnect, reduces the URL to a host name, reads that
    ''' host's install folder from its registry, copies the RDL files there and sets
    ''' SRSInitializeState. Each step logs its own errors, so the loop goes on to later servers, and
    ''' only an exception raised in this routine ends it.
    ''' </summary>
    Private Sub UploadRDLs()
        Dim i As Integer, iCount As Integer
        Try
            iCount = gsSRSConnect.Count - 1
            For i = 0 To iCount
                msCurrServer = gsSRSConnect(i)
                AddLine("Current Reporting Point: " & msCurrServer, BASIC)
                GetDestinationServerName()
                ' After GetDestinationServerName, a value that still holds "/" was not reduced to
                ' a bare host, and that server is skipped.
                If msCurrServer.IndexOf("/") = -1 Then
                    ' msDestinationFolder is module state, cleared for each server so that a lookup
                    ' that finds nothing skips this server rather than use an earlier one's folder.
                    msDestinationFolder = ""
                    FindDestinationFolder()
                    If msDestinationFolder <> "" Then
                        CopyRDLsToDestinationFolder(i)
                        UpdateRegistryKeyToPickUpRDLs()
                    End If
                End If

            Next
        Catch ex As Exception
            AddLine("Error in UploadRDLs: " & ex.Message, CRITICAL)
        End Try
    End Sub


    Private Sub GetDestinationServerName()
        Dim iPos As Int32
        Try
            iPos = msCurrServer.IndexOf("//")
            msCurrServer = msCurrServer.Substring(iPos + 2)
            iPos = msCurrServer.IndexOf("/")
            msCurrServer = msCurrServer.Substring(0, iPos)
            AddLine("Destination Server: " & msCurrServer, BASIC)
        Catch ex As Exception
            AddLine("Error in GetDestinationServerName:  " + ex.Message, CRITICAL)
            mbErrorInUploadingRDLs = True
        End Try
    End Sub



    ''' <summary>
    ''' Copies every report listed in gsReports into "Reports\MidaTia\&lt;category&gt;" under
    ''' msDestinationFolder, creating folders as needed. The parameter i is the reporting point's
    ''' index and is passed on to the linked-server steps. msDestinationFolder is joined to
    ''' "Reports" with no separator, so it must already end in one.
    ''' </summary>
    Private Sub CopyRDLsToDestinationFolder(ByVal i As Int32)
        Dim iPos As Int32
        Dim sTemp, sSource, sDest As String

        Dim bIsThere As Boolean = False


        Try
            If System.IO.Directory.Exists(msDestinationFolder & "Reports\MidaTia") Then
            Else
                Directory.CreateDirectory(msDestinationFolder & "Reports\MidaTia")
                AddLine("MidaTia directory successfully created.", BASIC)
            End If
            ' Each entry has the form "category-name" and is split at the first dash, so "Computer
            ' Details-Summary" gives category "Computer Details" and file "Summary.rdl". An entry
            ' with no dash makes Substring throw, which ends the copy for this server.
            For Each sTemp In gsReports
                sTemp = sTemp.ToString
                iPos = sTemp.IndexOf("-")
                gsCategory = sTemp.Substring(0, iPos)
                If gsCategory = "Computer Details" Then bIsThere = True
                sTemp = sTemp.Substring(iPos + 1)
                If System.IO.Directory.Exists(msDestinationFolder & "Reports\MidaTia\" & gsCategory) Then
                Else
                    Directory.CreateDirectory(msDestinationFolder & "Reports\MidaTia\" & gsCategory)
                    AddLine("Category: " & gsCategory & " successfully created", BASIC)
                End If
                sDest = msDestinationFolder & "Reports\MidaTia\" & gsCategory & "\" & sTemp & ".rdl"
                ' gbRBA chooses the CM12 set of RDL files over the CM07 set, and the file name is
                ' the same in both.
                If gbRBA = False Then
                    sSource = gsDIR & "\Reports\" & gsCategory & "\CM07\" & sTemp & ".rdl"
                Else
                    sSource = gsDIR & "\Reports\" & gsCategory & "\CM12\" & sTemp & ".rdl"
                End If
                ' File.Copy without overwrite throws when the target exists, so any earlier copy
                ' is deleted first.
                If System.IO.File.Exists(sDest) Then File.Delete(sDest)
                System.IO.File.Copy(sSource, sDest)
                AddLine("File: " & sTemp & " successfully copied", BASIC)
                ' The progress bar advances once for each copied report.
                frmMain.IncrementProgress()
            Next

            ' The linked-server steps run once per server, after all files are copied, and only
            ' when some report is in the "Computer Details" category. They run in the order shown,
            ' each for index i.
            If bIsThere = True Then

                VerifyLinkedServer(i)
                CreateLinkedServer(i)
                UpdateHiddenPrompt(i)
            End If


        Catch ex As Exception
            AddLine("Error in CopyRDLsToDestinationFolder: " + ex.Message, CRITICAL)
        End Try
    End Sub


    ''' <summary>
    ''' Sets SRSInitializeState to DWORD 0 under HKLM\SOFTWARE\Microsoft\SMS\SRSRP on msCurrServer.
    ''' The local registry is opened directly when msCurrServer matches gsComputerName, ignoring
    ''' case and surrounding spaces, and the remote registry is used otherwise. The 32-bit view is
    ''' tried first and the 64-bit view only when the key is missing there. If the key is missing in
    ''' both views, the SetValue call fails and the error is logged.
    ''' </summary>
    Private Sub UpdateRegistryKeyToPickUpRDLs()
        Dim oKey As Microsoft.Win32.RegistryKey
        Try
            If msCurrServer.Trim.ToUpper = gsComputerName.Trim.ToUpper Then
                oKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
                ' The second argument opens the key as writable, which SetValue requires.
                oKey = oKey.OpenSubKey("SOFTWARE\Microsoft\SMS\SRSRP", True)
                If Not oKey Is Nothing Then
                    oKey.SetValue("SRSInitializeState", 0, Microsoft.Win32.RegistryValueKind.DWord)
                    AddLine("Updated registry SRS value 32 local", BASIC)
                Else
                    oKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
                    oKey = oKey.OpenSubKey("SOFTWARE\Microsoft\SMS\SRSRP", True)
                    oKey.SetValue("SRSInitializeState", 0, Microsoft.Win32.RegistryValueKind.DWord)
                    AddLine("Updated registry SRS value 64 local", BASIC)
                End If
            Else
                oKey = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, msCurrServer, Microsoft.Win32.RegistryView.Registry32)
                oKey = oKey.OpenSubKey("SOFTWARE\Microsoft\SMS\SRSRP", True)
                If Not oKey Is Nothing Then
                    oKey.SetValue("SRSInitializeState", 0, Microsoft.Win32.RegistryValueKind.DWord)
                    AddLine("Updated registry SRS value 32 remote", BASIC)
                Else
                    oKey = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, msCurrServer, Microsoft.Win32.RegistryView.Registry64)
                    oKey = oKey.OpenSubKey("SOFTWARE\Microsoft\SMS\SRSRP", True)
                    oKey.SetValue("SRSInitializeState", 0, Microsoft.Win32.RegistryValueKind.DWord)
                    AddLine("Updated registry SRS value 64 remote", BASIC)
                End If
            End If
        Catch ex As Exception
            AddLine("Error in UpdateRegistryKeyToPickupRDLs: " & ex.Message, CRITICAL)
        End Try
    End Sub


    ''' <summary>
    ''' Reads InstallDIR from the SRSRP key on msCurrServer and stores it in msDestinationFolder. It
    ''' uses the same local-or-remote choice and 32-then-64-bit order as
    ''' UpdateRegistryKeyToPickUpRDLs. An empty value leaves msDestinationFolder unchanged.
    ''' </summary>
    Private Sub FindDestinationFolder()
        Dim sTemp As String

        Dim oKey As Microsoft.Win32.RegistryKey
        Try

            If msCurrServer.Trim.ToUpper = gsComputerName.Trim.ToUpper Then
                oKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
                oKey = oKey.OpenSubKey("SOFTWARE\Microsoft\SMS\SRSRP")
                If Not oKey Is Nothing Then
                    sTemp = oKey.GetValue("InstallDIR")
                Else
                    oKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
                    oKey = oKey.OpenSubKey("SOFTWARE\Microsoft\SMS\SRSRP")
                    sTemp = oKey.GetValue("InstallDIR")
                End If
            Else
                oKey = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, msCurrServer, Microsoft.Win32.RegistryView.Registry32)
                oKey = oKey.OpenSubKey("SOFTWARE\Microsoft\SMS\SRSRP")
                If Not oKey Is Nothing Then
                    sTemp = oKey.GetValue("InstallDIR")
                    ' InstallDIR is read from the remote server's registry, so it is reached from this
                    ' machine through the drive's administrative share: "D:\X" gives "\\server\D$\X".
                    sTemp = "\\" & msCurrServer & "\" & Replace(sTemp, ":", "$")
                Else
                    oKey = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, msCurrServer, Microsoft.Win32.RegistryView.Registry64)
                    oKey = oKey.OpenSubKey("SOFTWARE\Microsoft\SMS\SRSRP")
                    sTemp = oKey.GetValue("InstallDIR")
                    sTemp = "\\" & msCurrServer & "\" & Replace(sTemp, ":", "$")
                End If
            End If

            AddLine("RDL Install DIR: HKLM\SOFTWARE\Microsoft\SMS\SRSRP", BASIC)
            AddLine(".....Location: " & sTemp, BASIC)

            ' In VB, a string that is Nothing compares equal to "", so a missing local value is
            ' also treated as empty.
            If sTemp <> "" Then
                msDestinationFolder = sTemp
            Else
                AddLine("RDL Destination folder is not found. Using secondary method to upload rdls", 2)
            End If
        Catch ex As Exception
            AddLine("Error in FindDestinationFolder: " & ex.Message, CRITICAL)
        End Try
    End Sub
    ''' <summary>
    ''' Reads HKLM\SOFTWARE\Microsoft\SMS\Setup\Type to decide whether this machine is a site server
    ''' or a CAS, and sets gbSiteServer and gbCAS to match. Type 1 is logged as a site server and 8
    ''' as a CAS. For any other value, it fills gsDIR through GetDirectoryPath and tells the user
    ''' where the client setup is. If the key is absent in both registry views, the read fails and
    ''' the catch marks the machine as not a site server.
    ''' </summary>
    Public Sub VerifySiteServer()
        Dim iType As Integer
        Dim oKey As Microsoft.Win32.RegistryKey

        Try
            oKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
            oKey = oKey.OpenSubKey("SOFTWARE\Microsoft\SMS\Setup")
            If Not oKey Is Nothing Then
                ' Assigning GetValue's Object result to an Integer converts it, and a missing
                ' value (Nothing) becomes 0.
                iType = oKey.GetValue("Type")
            Else
                oKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
                oKey = oKey.OpenSubKey("SOFTWARE\Microsoft\SMS\Setup")
                iType = oKey.GetValue("Type")
            End If

            ' Both flags are cleared first, so at most one of them is True after the checks.
            gbSiteServer = False
            gbCAS = False
            ' iType is an Integer, so VB converts "1" and "8" and compares them as numbers.
            If iType = "1" Then
                AddLine("This is a SMS Server", BASIC)
                gbSiteServer = True
            ElseIf iType = "8" Then
                AddLine("This is a CAS", BASIC)
                gbCAS = True
            Else
                GetDirectoryPath()
                MsgBox("This is not a System Management Site Server. You can manually run the Client setup which is located: " & gsDIR, MsgBoxStyle.Exclamation, "MidaTia")
                AddLine("Not a SMS site Server", CRITICAL)
                gbSiteServer = False
            End If

        Catch ex As Exception
            AddLine("Error in VerifySiteServer: " & ex.Message, CRITICAL)
            AddLine("Not a SMS site Server", CRITICAL)
            gbSiteServer = False
        End Try
    End Sub


    Public Sub GetDirectoryPath()
        Dim sTemp As String
        Dim iPos As Int32
        Try
            sTemp = Application.StartupPath
            AddLine("sTemp: " & sTemp, BASIC)
            ' The startup path must contain "\bin\Setup" (with either separator), and gsDIR is what
            ' precedes its last occurrence. For example, "C:\Tool\bin\Setup" gives "C:\Tool". Without it,
            ' Substring throws and gsDIR is left unchanged.
            iPos = sTemp.Replace("/", "\").LastIndexOf("\bin\Setup")
            gsDIR = sTemp.Substring(0, iPos)
            AddLine("gsdir: " & gsDIR, BASIC)
        Catch ex As Exception
            AddLine("Error in GetDirectoryPath: " & ex.Message, CRITICAL)
        End Try
    End Sub

    ''' <summary>
    ''' Looks for SYSTEM\CurrentControlSet\Enum\Display in the 32-bit view and then the 64-bit view.
    ''' When the key is in neither, it opens an elevated, minimized command prompt and types a
    ''' command that silently imports ehn030c2.reg from gsDIR\MIR. The registry lookups are outside
    ''' the Try, so their exceptions reach the caller, while failures in the prompt step are logged.
    ''' </summary>
    Public Sub CheckForDisplayKey()
        Dim oKey As Microsoft.Win32.RegistryKey
        Dim oStart As New ProcessStartInfo
        Dim oCMD As Process
        Dim sCommand As String
        AddLine("Checking for existing monitors.", BASIC)
        oKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Enum\Display", False)
        oKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
        oKey = oKey.OpenSubKey("SYSTEM\CurrentControlSet\Enum\Display")
        If oKey Is Nothing Then
            oKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
            oKey = oKey.OpenSubKey("SYSTEM\CurrentControlSet\Enum\Display")
        End If
		If oKey Is Nothing Then

			Try
				' The runas verb requires UseShellExecute to be True, and it asks Windows to start
				' cmd.exe elevated.
				oStart.UseShellExecute = True
				oStart.Verb = "runas"
				oStart.Arguments = "/env /user:Administrator"
				oStart.FileName = "cmd.exe "
				oStart.WindowStyle = ProcessWindowStyle.Minimized
				oCMD = Process.Start(oStart)
				' SendKeys types into whichever window has focus, so this wait gives the new
				' prompt time to open and take focus before the command is sent.
				System.Threading.Thread.Sleep(2000)
				' The file's path is quoted for the prompt, and SendKeys' own codes (+ ^ % ~ ( ) { } [ ]) in it
				' are put in braces so that they are typed as they are.
				sCommand = """" & gsDIR & "\MIR\ehn030c2.reg"""
				SendKeys.Send("psexec -s regedit /s " + System.Text.RegularExpressions.Regex.Replace(sCommand, "[+^%~(){}\[\]]", "{$0}") & vbCrLf)
				' The second wait gives the prompt time to take the typed command before Kill ends
				' it.
				System.Threading.Thread.Sleep(2000)
				oCMD.Kill()
				AddLine("Sample Data registry key was successfully put in the registry.", BASIC)

			Catch ex As Exception
				AddLine("Error putting sample data in registry key: " & ex.Message, CRITICAL)
			End Try

		Else
			AddLine("Display Registry Key exists.", BASIC)
        End If
	End Sub

	''' <summary>
	''' Returns True when the site's Max MIF Size under SMS_Inventory_Data_Loader is at least
	''' 50,000,000. A smaller, missing or non-numeric value, or a read error, returns False. For
	''' example, "52428800" returns True, while "5242880" returns False and logs a recommendation.
	''' </summary>
	Public Function CheckMIFSize() As Boolean
        Dim sTemp As String
        Dim iTemp As Integer
        Dim oKey As Microsoft.Win32.RegistryKey
        Try
            oKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
            oKey = oKey.OpenSubKey("SOFTWARE\Microsoft\SMS\Components\SMS_Inventory_Data_Loader")
            If Not oKey Is Nothing Then
                sTemp = oKey.GetValue("Max MIF Size")
            Else
                oKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
                oKey = oKey.OpenSubKey("SOFTWARE\Microsoft\SMS\Components\SMS_Inventory_Data_Loader")
                sTemp = oKey.GetValue("Max MIF Size")
            End If
            AddLine("MIF Size Reg Key: HKLM\SOFTWARE\Microsoft\SMS\Components\SMS_Inventory_Data_Loader", BASIC)
            AddLine("Current MIF Size: " & sTemp, BASIC)
            ' iTemp stays 0 unless sTemp is numeric, which sends missing or text values to the
            ' False branch.
            If IsNumeric(sTemp) Then iTemp = sTemp
            If iTemp >= 50000000 Then
                CheckMIFSize = True
            Else
                AddLine("Ralrato recommends that the Max MIF Size be set to 50MB", 2)
                CheckMIFSize = False
            End If

        Catch ex As Exception
            AddLine("Error in CheckMIFSize: " & ex.Message, CRITICAL)
            CheckMIFSize = False
        End Try
	End Function
	''' <summary>
	''' When gbCreateReports is set, publishes reports to each reporting point in gsSRSConnect.
	''' SetupSRSReports is called first with the point's index. If gbConnectedToRP is then True,
	''' each gsReports entry whose name appears in gsListofReports is built by
	''' CreateIndividualReports.
	''' </summary>
	Private Sub CreateReports()
		Dim i, iIndex As Int32
		Dim sTemp As String
		' bIsThere is reset per server, so RunCDSetup runs only for a connected server that sees a
		' Computer Details report.
		Dim bIsThere As Boolean = False
		If gbCreateReports = True Then
			For iIndex = 0 To gsSRSConnect.Count - 1 Step 1
				bIsThere = False
                SetupSRSReports(iIndex)
				If gbConnectedToRP = True Then
					' Entries have the same "category-name" form as in
					' CopyRDLsToDestinationFolder. gsCategory must be set here because
					' CreateIndividualReports and CreateSRSReport read it.
					For Each sTemp In gsReports
						i = sTemp.IndexOf("-")
                        gsCategory = sTemp.Substring(0, i)
                        If gsCategory = "Computer Details" Then bIsThere = True
						sTemp = sTemp.Substring(i + 1)
						' gsListofReports is read from index 1 to giReportCount, and i is reused
						' as the counter once the dash position is no longer needed. Only the
						' first name match is passed on.
						For i = 1 To giReportCount
							If sTemp = gsListofReports(i).sName Then
								CreateIndividualReports(sTemp)
								Exit For
							End If
						Next
						' Progress advances for each entry, whether it matched or not.
						frmMain.IncrementProgress()
					Next
                End If
                If bIsThere = True Then RunCDSetup(iIndex)
            Next
		End If
	End Sub
	''' <summary>
	''' Builds the first entry in gsListofReports whose name is sReport and whose category is
	''' gsCategory. It creates that entry's SQL entries, calls AddInFolder and publishes its RDL.
	''' Later entries with the same positive iLink and category are published into the same folder
	''' and hidden. Any exception sets gbError.
	''' </summary>
	Private Sub CreateIndividualReports(ByVal sReport As String)
		Dim i, iSQL, j As Integer
		Dim sType As String
		Try
            AddLine("Creating: " & sReport, BASIC)
            For i = 1 To giReportCount
                If sReport = gsListofReports(i).sName And gsListofReports(i).sCategory = gsCategory Then
                    ' A report's SQL entries are a run in goSQL that starts at iSQLEntryPoint and
                    ' has length iNumSQL. For example, entry point 10 and count 3 give 10, 11 and
                    ' 12, and a count of 0 runs none.
                    For iSQL = gsListofReports(i).iSQLEntryPoint To gsListofReports(i).iSQLEntryPoint + gsListofReports(i).iNumSQL - 1 Step 1
                        sType = goSQL(iSQL).sType
                        CreateSQL(iSQL, sType)
                    Next
                    ' AddInFolder changes gsSRSFolder and gsParentFolder, so the CreateSRSReport
                    ' and HideReport calls that follow use the category folder.
                    AddInFolder(i)
                    CreateSRSReport(gsListofReports(i).sRDL, gsListofReports(i).sName)
                    If gsListofReports(i).iLink > 0 Then
                        ' Only entries after i are searched, so a linked report must come later in
                        ' the list than the report it is linked to.
                        For j = i + 1 To giReportCount
                            If gsListofReports(i).iLink = gsListofReports(j).iLink And gsListofReports(i).sCategory = gsListofReports(j).sCategory Then
                                AddLine("Creating: " & gsListofReports(j).sName, BASIC)
                                AddLine("Link: " & gsListofReports(i).iLink.ToString & " " & gsListofReports(j).iLink.ToString, BASIC)
                                For iSQL = gsListofReports(j).iSQLEntryPoint To gsListofReports(j).iSQLEntryPoint + gsListofReports(j).iNumSQL - 1 Step 1
                                    sType = goSQL(iSQL).sType
                                    CreateSQL(iSQL, sType)
                                Next
                                CreateSRSReport(gsListofReports(j).sRDL, gsListofReports(j).sName)

                                'here is where we will hide the report
                                HideReport("/" & gsSRSFolder & "/" & gsParentFolder & "/" & gsListofReports(j).sName)
                            End If
                        Next
                    End If
                    ' RecreateDefaultFolders is called after the report and all its linked
                    ' reports, before the search exits.
                    RecreateDefaultFolders()
                    Exit For
                End If
            Next
        Catch ex As Exception
            AddLine("Error handler triggered in CreateIndividualReports: " & ex.Message, CRITICAL)
            gbError = True
        End Try
	End Sub
    ''' <summary>
    ''' Uploads the RDL file sRDLFile from gsDIR\Reports\&lt;gsCategory&gt; to Reporting Services as
    ''' report sName in folder "/gsSRSFolder/gsParentFolder", overwriting any item with that name.
    ''' The file comes from the CM12 subfolder when gbRBA is set and from CM07 otherwise. It then
    ''' calls SetReportDataSources on the report's path. Server warnings are joined into one log
    ''' line, and errors are logged and set gbError.
    ''' </summary>
    Public Sub CreateSRSReport(ByVal sRDLFile As String, ByVal sName As String)
        Dim FStream As System.IO.FileStream
        Dim rdl As Byte()
        Dim warnings() As ReportService2010.Warning = Nothing
        Try
            Dim warning As ReportService2010.Warning
            Dim sTemp As String
            If gbRBA = False Then
                sTemp = gsDIR & "\Reports\" & gsCategory & "\CM07\" & sRDLFile & ".rdl"
            Else
                sTemp = gsDIR & "\Reports\" & gsCategory & "\CM12\" & sRDLFile & ".rdl"
            End If

            AddLine("Creating Report: " & sTemp, BASIC)
            'Read the RDL File
            FStream = File.OpenRead(sTemp)
            ' ReDim takes the upper bound, so Length - 1 gives an array of exactly Length bytes.
            ReDim rdl(FStream.Length - 1)
            ' The whole file is read into that array with a single Read call.
            FStream.Read(rdl, 0, CInt(FStream.Length))
            FStream.Close()

            oRS2010.CreateCatalogItem("Report", sName, "/" & gsSRSFolder & "/" & gsParentFolder, True, rdl, Nothing, warnings)
            If Not warnings Is Nothing Then
                ' sTemp is reused here to build the message, which starts with the RDL path it
                ' held.
                sTemp = "A warning condition was encountered setting up the report '" & sTemp & "'." & vbCrLf
                For Each warning In warnings
                    sTemp = sTemp & warning.Message & vbCrLf
                Next
                AddLine(sTemp, BASIC)
            Else
                AddLine(sRDLFile & " SRS Report has been created.", BASIC)
            End If
            SetReportDataSources("/" & gsSRSFolder & "/" & gsParentFolder & "/" & sName)

        Catch ex As Exception
            AddLine("Error handle triggered in CreateSRSReport." & ex.Message, CRITICAL)
            gbError = True
        End Try
    End Sub

    ''' <summary>
    ''' Switches gsSRSFolder and gsParentFolder to entry i's category below the current folder, then
    ''' calls CreateSRSFolder, which therefore sees the new pair.
    ''' </summary>
    Public Sub AddInFolder(ByVal i As Integer)
        If gbVerbose = True Then AddLine("Starting AddInfolder", BASIC)
        msSavedSRSFolder = gsSRSFolder
        msSavedParentFolder = gsParentFolder
        ' Nests the category under the current folder. For example, gsSRSFolder "A",
        ' gsParentFolder "B" and category "C" become gsSRSFolder "A/B" and gsParentFolder "C". The
        ' previous pair is kept in msSavedSRSFolder and msSavedParentFolder.
        gsSRSFolder = gsSRSFolder & "/" & gsParentFolder
        gsParentFolder = gsListofReports(i).sCategory
        AddLine("Creating Folder: " & gsParentFolder, BASIC)
        CreateSRSFolder()
    End Sub

    ''' <summary>
    ''' Sets the Reporting Services property Hidden to "True" on the item at sPath, using the
    ''' process's default credentials. A SoapException is logged with its Detail XML, which carries
    ''' the server's error information, while other exceptions log only their message.
    ''' </summary>
    Public Sub HideReport(ByVal sPath As String)
        Dim myProperty As ReportService2010.Property
        oRS2010.Credentials = System.Net.CredentialCache.DefaultCredentials
        Dim retProperties(0) As ReportService2010.Property
        myProperty = New ReportService2010.Property
        myProperty.Name = "Hidden"
        myProperty.Value = "True"
        retProperties(0) = myProperty
        Try
            oRS2010.SetProperties(sPath, retProperties)
            AddLine("Hide report: " & sPath, BASIC)
        Catch e As SoapException
            AddLine("Error in Hide Report: " & e.Detail.OuterXml, CRITICAL)
        Catch ex As Exception
            AddLine("Error in Hide Report: " & ex.Message, CRITICAL)
        End Try
    End Sub

End Module
