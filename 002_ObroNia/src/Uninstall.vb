''' <summary>
''' Uninstalls the MidaTia extension from a Configuration Manager site server. It checks that the
''' machine is a site server, connects to the site's SMS provider over WMI and works out the product
''' version. It then removes the report stored procedures, the report folders on each reporting
''' point, the uploaded RDL folders, the custom inventory classes, the packages and the leftover
''' files. Main gathers the shared state into module and global variables, and Run uses it in a
''' fixed order. Most steps log their own failures through AddLine and carry on, so one failed step
''' does not stop the later ones.
''' </summary>
Module Uninstall
    Dim msConnectionString As String
    ''' <summary>
    ''' Set by FindDestinationFolder and read by RemoveUploadedRDLs and DeleteDestinationFolder; an
    ''' empty value means no folder location was found for the current server.
    ''' </summary>
    Dim msDestinationFolder As String
    ''' <summary>
    ''' Reporting point being processed, shared by RemoveUploadedRDLs and the methods it calls;
    ''' GetDestinationServerName cuts it from a full URI down to a bare host name.
    ''' </summary>
    Dim msCurrServer As String
    ''' <summary>
    ''' Passed as the flags argument of every ExecQuery call, so the WMI query returns without
    ''' waiting for the whole result set.
    ''' </summary>
    Const wbemFlagReturnImmediately = &H10
    ''' <summary>
    ''' Reused by ExecuteSQLStmt, which replaces both with new objects on each call, so they hold
    ''' nothing from one statement to the next.
    ''' </summary>
    Dim mSQLconn As SqlClient.SqlConnection = Nothing
    Dim mSQLcmd As SqlClient.SqlCommand = Nothing
    ''' <summary>
    ''' One reporting services proxy shared by SetSRSCredentials, which sets its Url and
    ''' credentials, and DeleteReports, which calls it; its Url is whatever was probed last.
    ''' </summary>
    Dim oRS2010 As New ReportService2010.ReportingService2010

    Sub Main()

        ' Order matters: logging is set up first, VerifySiteServer sets gbSiteServer, and the WMI
        ' connection sets gsSiteCode, which DetermineSCCMVersion and every later site query rely
        ' on.
        GetLogFilePath()
        AddIntroToLogFile()
        VerifySiteServer()
        ' An empty server name and empty credentials connect to the local machine's provider; on
        ' failure the result is an empty string, and later queries on it throw inside their own
        ' Try blocks.
        goWQLConnection = ConnectToWMI("", "", "")
        ' VerifySiteServer may already have called Application.Exit, but that does not return from
        ' Main; this flag is what skips all remaining work on a machine that is not a site server.
        If gbSiteServer Then
            DetermineSCCMVersion()

            ' Silent mode removes inventory classes and reports but leaves gbUninstallPkg as it
            ' was, so packages are deleted only when something else sets that flag.
            If ReadCommandLine("/SILENT") = True Then
                gbSilent = True
                gbUninstallInventory = True
                gbUninstallReports = True
                Run()
            Else
                frmMain.ShowDialog()
            End If

        End If

    End Sub

    Public Sub Run()
        ' GetDirectoryPath must run before ReadXMLFiles, which reads from gsDIR. ReadXMLFiles must
        ' run before the progress bar setup, which sizes itself from giReportCount.
        If gbUninstallReports Then
            AddLine("Uninstalling: ER", L_INFO)
            GetDirectoryPath()
            ReadXMLFiles()

            If Not gbSilent Then
                ' Two steps per report, so 5 reports give a maximum of 10; the later assignment of
                ' Maximum to Value fills the bar whatever the increments added up to.
                frmMain.prgUninstall.Maximum = giReportCount * 2
                frmMain.prgUninstall.Visible = True
                frmMain.lblUninstall.Visible = True
                frmMain.prgUninstall.Increment(1)
            End If
            ' DeleteSPs has to come first: its call to GetDatabaseName sets gsServer, which
            ' SetSRSCredentials uses to build the report server URL on ConfigMgr 2007.
            DeleteSPs()
            DeleteReports()
        End If
        If gbUninstallInventory Then
            DeleteMOF()
        End If
        If Not gbSilent Then
            frmMain.prgUninstall.Increment(1)
        End If
        If gbUninstallPkg Then
            DeletePkg()
        End If

        ' Not tied to any option, so the file cleanup runs on every uninstall.
        DeleteERFiles()

        If Not gbSilent Then
            frmMain.prgUninstall.Value = frmMain.prgUninstall.Maximum
            frmMain.prgUninstall.Visible = False
            frmMain.lblUninstall.Visible = False
            MsgBox("Uninstall Completed.")
        End If
        AddLine("Uninstall completed.", L_INFO)
        ' Ends the application after the uninstall, in both silent and interactive mode.
        Application.Exit()
    End Sub
    ''' <summary>
    ''' Removes every sub-folder of gsDIR\Reports with its contents, then gives any .zip file left
    ''' in that folder the name ER.eis. RenameFile takes only the new name, so the file stays in the
    ''' same folder. With two .zip files, the second rename meets the existing ER.eis and throws,
    ''' and the catch logs that error in place of the success line.
    ''' </summary>
    Private Sub DeleteERFiles()
        Dim oFileInfo As System.IO.FileInfo
        Dim asDir() As String
        Dim i As Integer

        AddLine("Cleaning up Files", L_INFO)
        Try
            ' Delete with True is recursive; a failure on any folder jumps to the catch and skips
            ' the rename step.
            asDir = System.IO.Directory.GetDirectories(gsDIR & "\Reports")
            For i = 0 To asDir.Length - 1
                System.IO.Directory.Delete(asDir(i), True)
            Next

            Dim oDirInfo As New System.IO.DirectoryInfo(gsDIR & "\Reports")
            Dim acolFiles() As System.IO.FileInfo


            acolFiles = oDirInfo.GetFiles
            For Each oFileInfo In acolFiles
                If oFileInfo.Extension = ".zip" Then
                    My.Computer.FileSystem.RenameFile(oFileInfo.FullName, "ER.eis")
                End If
            Next

            AddLine("Clean up successful", L_INFO)
        Catch ex As Exception
            AddLine("Error in DeleteERFiles: " & ex.Message, L_ERR)
        End Try
    End Sub
    ''' <summary>
    ''' Removes the custom hardware inventory classes from the site, then the .mof files in
    ''' gsDIR\MOF. Only CM12 and CM12R2 do anything: CM07 is an explicit no-op, and any other value
    ''' of gsSCCMVer matches no case. Each class is deleted in its own Try, so a class that is
    ''' already gone logs an error and the loop moves on.
    ''' </summary>
    Private Sub DeleteMOF()
        Dim sQuery As String
        Dim sClass As String

        Try
            Select Case gsSCCMVer
                Case "CM07"
                    'does not work for ConfigMgr 2007
                Case "CM12", "CM12R2"
                    ' The twenty cases give the SMSClassID of each class to remove, in the form
                    ' owner|class|version; each number maps to exactly one class.
                    For i = 1 To 20
                        Select Case i
                            Case 1
                                sClass = "Ralrato|ESP_CM12Application|1.0"
                            Case 2
                                sClass = "Ralrato|ESP_CM12Package|1.0"
                            Case 3
                                sClass = "Ralrato|ESP_Database|1.0"
                            Case 4
                                sClass = "Ralrato|RALSAZO|1.0"
                            Case 5
                                sClass = "Ralrato|ESP_LocalGroup|1.0"
                            Case 6
                                sClass = "Ralrato|ESP_LocalUser|1.0"
                            Case 7
                                sClass = "Ralrato|ESP_UserDrive|1.0"
                            Case 8
                                sClass = "Ralrato|ESP_UserPrinter|1.0"
                            Case 9
                                sClass = "Ralrato|MIR_v5|1.0"
                            Case 10
                                sClass = "Ralrato|MIR_Res_v5|1.0"
                            Case 11
                                sClass = "Ralrato|ESP_NIC|1.0"
                            Case 12
                                sClass = "Ralrato|ESP_Proxy|1.0"
                            Case 13
                                sClass = "Ralrato|ES_SERVICES|1.0"
                            Case 14
                                sClass = "Ralrato|ESP_Share|1.0"
                            Case 15
                                sClass = "Ralrato|ESP_SharePerm|1.0"
                            Case 16
                                sClass = "Ralrato|ESP_SQL|1.0"
                            Case 17
                                sClass = "Ralrato|ESP_UserArp|1.0"
                            Case 18
                                sClass = "Ralrato|ESP_Volume|1.0"
                            Case 19
                                sClass = "Ralrato|ES_DotNETFrameworks|1.0"
                            Case 20
                                sClass = "Ralrato|ES_TLS|1.0"
                        End Select
                        AddLine("sClass: " & sClass, L_INFO)
                        ' Builds a WMI object path rather than a query. For example, site code ABC
                        ' and case 11 give
                        ' \root\sms\site_ABC:SMS_InventoryClass.SMSClassID='Ralrato|ESP_NIC|1.0'.
                        ' Binding to that path and calling Delete removes the class definition
                        ' from the site.
                        sQuery = "\root\sms\site_" & gsSiteCode & ":SMS_InventoryClass.SMSClassID='" & sClass & "'"
                        Try
                            Dim instance As New System.Management.ManagementObject(sQuery)
                            instance.Delete()
                        Catch ex As Exception
                            AddLine("Error deleting " & sClass & " :" & ex.Message, L_ERR)
                        End Try
                    Next
                    Dim oDirInfo As New System.IO.DirectoryInfo(gsDIR & "\MOF")
                    Dim acolFiles() As System.IO.FileInfo
                    Dim oFileInfo As System.IO.FileInfo

                    ' After the classes are gone, every .mof file in gsDIR\MOF is deleted.
                    acolFiles = oDirInfo.GetFiles

                    ' A failure deleting one file ends this loop, so the later .mof files stay;
                    ' the success line below is logged either way.
                    Try
                        For Each oFileInfo In acolFiles
                            If oFileInfo.Extension = ".mof" Then
                                oFileInfo.Delete()
                            End If
                        Next
                    Catch ex As Exception
                        AddLine("Error in ReadXMLFiles: " & ex.Message, L_ERR)
                    End Try
                    AddLine("MOF Deleted successfully.", L_INFO)
            End Select
        Catch ex As Exception
            AddLine("Error in DeleteMOF: " & ex.Message, L_ERR)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every package named 'MidaTia -MIR', then every one named 'MidaTia -ER', through the
    ''' site's WMI connection. Zero matches is not an error. Any exception ends the method, so a
    ''' failing first query also skips the second.
    ''' </summary>
    Private Sub DeletePkg()
        Dim sQuery As String
        Dim oColl

        Try
            sQuery = "Select * from sms_package where Name = 'MidaTia -MIR'"
            oColl = goWQLConnection.ExecQuery(sQuery, , wbemFlagReturnImmediately)
            For Each item In oColl
                ' delete_ is the scripting WMI object's own delete method, which removes that
                ' package instance from the site.
                item.delete_()
            Next
            sQuery = "Select * from sms_package where Name = 'MidaTia -ER'"
            oColl = goWQLConnection.ExecQuery(sQuery, , wbemFlagReturnImmediately)
            For Each item In oColl
                item.delete_()
            Next
            AddLine("Package deleted successfully", L_INFO)
        Catch ex As Exception
            AddLine("Error in DeletePkg: " & ex.Message, L_ERR)
        End Try
    End Sub
    ''' <summary>
    ''' Reads the Type value from the SMS Setup key, checking the 32-bit registry view first and the
    ''' 64-bit view only when the key is missing there. Type 1 is logged as an SMS server and 8 as a
    ''' CAS; both set gbSiteServer. If the key is missing in both views, GetValue is called on
    ''' Nothing and throws, and the catch clears the flag.
    ''' </summary>
    Sub VerifySiteServer()
        Dim hklm As Microsoft.Win32.RegistryKey
        Dim iType As Integer
        Try
            hklm = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
            hklm = hklm.OpenSubKey("SOFTWARE\Microsoft\SMS\Setup")
            If Not hklm Is Nothing Then
                iType = hklm.GetValue("Type")
            Else
                hklm = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
                hklm = hklm.OpenSubKey("SOFTWARE\Microsoft\SMS\Setup")
                iType = hklm.GetValue("Type")
            End If
            ' iType is an Integer, so VB converts it to compare with the string cases; a missing
            ' Type value is read as 0 and falls to Case Else.
            Select Case iType
                Case "1"
                    AddLine("This is a SMS Server", L_INFO)
                    gbSiteServer = True
                Case "8"
                    AddLine("This is a CAS", L_INFO)
                    gbSiteServer = True
                Case Else
                    AddLine("Not a SMS site Server", L_ERR)
                    gbSiteServer = False
                    Application.Exit()
            End Select
        Catch ex As Exception
            AddLine("Error in VerifySiteServer: " & ex.Message, L_ERR)
            AddLine("Not a SMS site Server", L_ERR)
            gbSiteServer = False

        End Try
    End Sub
    ''' <summary>
    ''' Sets gsDIR from the Path value of the product's registry key, 32-bit view first, then
    ''' 64-bit. If the key is in neither view, the call on Nothing throws and gsDIR keeps whatever
    ''' it held.
    ''' </summary>
    Sub GetDirectoryPath()
        Dim hklm As Microsoft.Win32.RegistryKey

        Try
            hklm = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
            hklm = hklm.OpenSubKey("SOFTWARE\Ralrato\MidaTia")
            If hklm Is Nothing Then
                hklm = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
                hklm = hklm.OpenSubKey("SOFTWARE\Ralrato\MidaTia")
            End If
            gsDIR = hklm.GetValue("Path")
            AddLine("gsDir: " & gsDIR, L_INFO)
        Catch ex As Exception
            AddLine("Error in GetDirectoryPath: " & ex.Message, L_ERR)
        End Try
    End Sub
    ''' <summary>
    ''' Fills gsListofReports and goSQL from every .xml file in gsDIR\Reports\XML. Each Report
    ''' element gives a Name, a NumSQL count, and SQLName1..SQLNameN with matching SQLType elements.
    ''' For example, reports with NumSQL 2 and then 3 get entry points 1 and 3 and fill goSQL(1) to
    ''' goSQL(5). The counters add to what they already held. A missing element throws, which stops
    ''' reading all remaining files but keeps what was already read.
    ''' </summary>
    Private Sub ReadXMLFiles()
        ' Each report's procedures take consecutive goSQL slots from iSQLEntryPoint; slot 0 of
        ' both arrays stays unused.
        Dim oXML As New Xml.XmlDocument
        Dim oNode As Xml.XmlNode
        Dim nNumSQL As Integer

        Try
            For Each sFile As String In System.IO.Directory.GetFiles(gsDIR & "\Reports\XML", "*.xml")
                oXML.Load(sFile)
                For Each oNode In oXML.SelectNodes("/EWR/Reports/Report")
                    giReportCount += 1
                    ' Grows the array by one element each time, keeping giReportCount as the index
                    ' of the newest report.
                    ReDim Preserve gsListofReports(giReportCount)
                    gsListofReports(giReportCount).sName = oNode.Item("Name").InnerText
                    ' The NumSQL text is converted to Integer implicitly; non-numeric text throws
                    ' and ends the whole read.
                    nNumSQL = oNode.Item("NumSQL").InnerText
                    gsListofReports(giReportCount).iNumSQL = nNumSQL
                    gsListofReports(giReportCount).iSQLEntryPoint = gnTotalSQL + 1
                    For i = 1 To nNumSQL
                        gnTotalSQL += 1
                        ReDim Preserve goSQL(gnTotalSQL)
                        goSQL(gnTotalSQL).sName = oNode.Item("SQLName" & i).InnerText
                        goSQL(gnTotalSQL).sType = oNode.Item("SQLType" & i).InnerText
                    Next
                Next
            Next
            AddLine("Reports read: " & giReportCount, L_INFO)
        Catch ex As Exception
            AddLine("Error in ReadXMLFiles: " & ex.Message, L_ERR)
        End Try
    End Sub
    ''' <summary>
    ''' For each reporting services URI that GetBaseFolder finds, connects, deletes the MidaTia
    ''' folder under the site's report folder, then calls RemoveUploadedRDLs for that server.
    ''' gsReportServerURI is filled from index 1, so Count - 1 is its highest index and the loop
    ''' visits each URI once. RemoveUploadedRDLs runs even when the web service could not be
    ''' reached, because it works through the file system and the registry.
    ''' </summary>
    Private Sub DeleteReports()
        Dim sFolder
        Dim sItem As String


        GetBaseFolder()
        Try
            'Uninstalls are server based not site based.

            sFolder = gsListofReports(1)
            For i = 1 To gsReportServerURI.Count - 1
                gsSRSConnect = gsReportServerURI(i) & "/ReportService2010.asmx"
                AddLine("Uninstalling: " & gsReportServerURI(i), L_INFO)
                ' Sets gbConnectedToRP; the folder deletion is attempted only when one of its
                ' probe calls succeeded.
                SetSRSCredentials()

                If gbConnectedToRP Then
                    'This will delete the folder MidaTia and all sub folders and reports 
                    If Not gbSilent Then
                        frmMain.prgUninstall.Increment(1)
                    End If

                    AddLine("Deleteing reports", L_INFO)
                    ' For example, a base folder of ConfigMgr_ABC gives /ConfigMgr_ABC/MidaTia.
                    sItem = "/" & gsSRSFolder & "/MidaTia"
                    Try
                        oRS2010.DeleteItem(sItem)
                    Catch ex As Exception
                        AddLine("Error in DeleteReports: " & ex.Message, L_ERR)
                    End Try
                End If

                'if rpeorting site role installed need to remove the rdls that where uploaded.
                RemoveUploadedRDLs(i)
            Next
        Catch ex As Exception
            AddLine("Error in Uninstall reports: " & ex.Message, L_ERR)
        End Try


    End Sub
    ''' <summary>
    ''' Takes the host name from the j-th report server URI. For that host, it deletes the uploaded
    ''' report folder and resets the reporting point's initialize state. Both steps run only when
    ''' msCurrServer holds no slash after parsing and a destination folder was found; otherwise the
    ''' registry is left alone as well.
    ''' </summary>
    Private Sub RemoveUploadedRDLs(ByVal j As Integer)
        msCurrServer = gsReportServerURI(j)
        AddLine("Current Reporting Point: " & msCurrServer, L_INFO)
        GetDestinationServerName()
        If msCurrServer.IndexOf("/") = -1 Then
            FindDestinationFolder()
            If msDestinationFolder <> "" Then
                DeleteDestinationFolder()
                UpdateRegistryKeyToPickUpRDLs()
            End If
        End If

    End Sub
    Private Sub GetDestinationServerName()
        Dim iPos As Integer
        Try
            iPos = msCurrServer.IndexOf("//")
            msCurrServer = msCurrServer.Substring(iPos + 2)
            iPos = msCurrServer.IndexOf("/")
            msCurrServer = msCurrServer.Substring(0, iPos)
            AddLine("Destination Server: " & msCurrServer, L_INFO)
        Catch ex As Exception
            AddLine("Error in GetDestinationServerName:  " & ex.Message, L_ERR)
        End Try
    End Sub
    Private Sub DeleteDestinationFolder()
        Try
            ' msDestinationFolder must end in a backslash, because "Reports" is appended to it
            ' directly. The folder is deleted with its category sub-folders and reports.
            If System.IO.Directory.Exists(msDestinationFolder & "Reports\MidaTia") Then
                ' Deleting only when the folder exists means a server without the upload, or a
                ' second run, raises no error and logs nothing.
                System.IO.Directory.Delete(msDestinationFolder & "Reports\MidaTia", True)
                AddLine("MidaTia directory successfully deleted.", L_INFO)
            End If

        Catch ex As Exception
            AddLine("Error in DeleteDestinationFolder: " & ex.Message, L_ERR)
        End Try
    End Sub
    ''' <summary>
    ''' Sets SRSInitializeState to 0 under the reporting point's SRSRP key. It uses the local
    ''' registry when msCurrServer matches this computer's name, ignoring case and surrounding
    ''' spaces, and the remote registry otherwise. Each branch tries the 32-bit view and falls back
    ''' to the 64-bit view when the key is missing; if it is missing in both, the call on Nothing
    ''' throws and is logged. The key is opened writable, which SetValue requires.
    ''' </summary>
    Private Sub UpdateRegistryKeyToPickUpRDLs()
        Dim hklm As Microsoft.Win32.RegistryKey

        Try
            If msCurrServer.Trim.ToUpper = gsComputerName.Trim.ToUpper Then
                hklm = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
                hklm = hklm.OpenSubKey("SOFTWARE\Microsoft\SMS\SRSRP", True)
                If Not hklm Is Nothing Then
                    hklm.SetValue("SRSInitializeState", 0, Microsoft.Win32.RegistryValueKind.DWord)
                    AddLine("Updated registry SRS value 32 local", L_INFO)
                Else
                    hklm = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
                    hklm = hklm.OpenSubKey("SOFTWARE\Microsoft\SMS\SRSRP", True)
                    hklm.SetValue("SRSInitializeState", 0, Microsoft.Win32.RegistryValueKind.DWord)
                    AddLine("Updated registry SRS value 64 local", L_INFO)
                End If
            Else
                ' Opening a remote base key goes through that host's remote registry service and
                ' needs rights there; a refusal throws into the catch.
                hklm = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, msCurrServer, Microsoft.Win32.RegistryView.Registry32)
                hklm = hklm.OpenSubKey("SOFTWARE\Microsoft\SMS\SRSRP", True)
                If Not hklm Is Nothing Then
                    hklm.SetValue("SRSInitializeState", 0, Microsoft.Win32.RegistryValueKind.DWord)
                    AddLine("Updated registry SRS value 32 remote", L_INFO)
                Else
                    hklm = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, msCurrServer, Microsoft.Win32.RegistryView.Registry64)
                    hklm = hklm.OpenSubKey("SOFTWARE\Microsoft\SMS\SRSRP", True)
                    hklm.SetValue("SRSInitializeState", 0, Microsoft.Win32.RegistryValueKind.DWord)
                    AddLine("Updated registry SRS value 64 remote", L_INFO)
                End If
            End If

        Catch ex As Exception
            AddLine("Error in UpdateRegistryKeyToPickupRDLs: " & ex.Message, L_ERR)
        End Try
    End Sub
    ''' <summary>
    ''' Reads InstallDIR from the reporting point's SRSRP key, locally or on the remote host, with
    ''' the same 32-bit then 64-bit fallback as the registry update. A remote location is turned
    ''' into an administrative-share path so this machine can reach it. An exception leaves
    ''' msDestinationFolder empty, which makes RemoveUploadedRDLs skip both the delete and the
    ''' registry step.
    ''' </summary>
    Private Sub FindDestinationFolder()
        Dim sFoldLoc As String
        Dim hklm As Microsoft.Win32.RegistryKey

        ' Cleared first, so a server whose location is not found does not reuse an earlier server's folder.
        msDestinationFolder = ""
        Try
            If msCurrServer.Trim.ToUpper = gsComputerName.Trim.ToUpper Then
                hklm = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
                hklm = hklm.OpenSubKey("SOFTWARE\Microsoft\SMS\SRSRP")
                If Not hklm Is Nothing Then
                    sFoldLoc = hklm.GetValue("InstallDIR")
                Else
                    hklm = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
                    hklm = hklm.OpenSubKey("SOFTWARE\Microsoft\SMS\SRSRP")
                    sFoldLoc = hklm.GetValue("InstallDIR")
                End If
            Else
                hklm = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, msCurrServer, Microsoft.Win32.RegistryView.Registry32)
                hklm = hklm.OpenSubKey("SOFTWARE\Microsoft\SMS\SRSRP")
                If Not hklm Is Nothing Then
                    sFoldLoc = hklm.GetValue("InstallDIR")
                    ' The remote folder is built as a UNC path by putting the server in front of
                    ' InstallDIR, its drive reached through the drive's administrative share. For
                    ' example, InstallDIR "D:\X\" on RS01 gives "\\RS01\D$\X\".
                    sFoldLoc = "\\" & msCurrServer & "\" & Replace(sFoldLoc, ":", "$")
                Else
                    hklm = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, msCurrServer, Microsoft.Win32.RegistryView.Registry64)
                    hklm = hklm.OpenSubKey("SOFTWARE\Microsoft\SMS\SRSRP")
                    sFoldLoc = hklm.GetValue("InstallDIR")
                    sFoldLoc = "\\" & msCurrServer & "\" & Replace(sFoldLoc, ":", "$")
                End If
            End If
            AddLine("RDL Install DIR: HKLM\SOFTWARE\Microsoft\SMS\SRSRP", L_INFO)
            AddLine(".....Location: " & sFoldLoc, L_INFO)
            ' msDestinationFolder is only set when a location was found.
            If sFoldLoc <> "" Then
                msDestinationFolder = sFoldLoc
            Else
                AddLine("RDL Destination folder is not found. Using secondary method to upload rdls", L_WARN)
            End If
        Catch ex As Exception
            AddLine("Error in FindDestinationFolder: " & ex.Message, L_ERR)
        End Try
    End Sub
    ''' <summary>
    ''' For each report with stored procedures, walks its consecutive goSQL slots from
    ''' iSQLEntryPoint and drops each procedure that exists. GetDatabaseName must run first because
    ''' it builds gsConnectionString. ExecuteSQLStmt logs a SQL error on one procedure and the loop
    ''' continues; any other exception, such as a failed connection, ends the whole loop.
    ''' </summary>
    Private Sub DeleteSPs()
        GetDatabaseName()

        Try
            For i = 1 To giReportCount 'for each report
                If gsListofReports(i).iNumSQL > 0 Then
                    Dim iEntryPoint As Integer
                    Dim sSPName As String


                    iEntryPoint = gsListofReports(i).iSQLEntryPoint
                    ' For example, entry point 3 with iNumSQL 3 covers slots 3, 4 and 5.
                    For j = iEntryPoint To iEntryPoint + gsListofReports(i).iNumSQL - 1
                        sSPName = goSQL(j).sName
                        AddLine("Sql Name: " & sSPName, L_INFO)
                        ' The name is placed in the statement text, so single quotes are doubled
                        ' for the string literal and closing brackets are doubled for the
                        ' bracketed identifier: a'b]c becomes 'a''b]c' and [a'b]]c]. The EXISTS
                        ' check against sysobjects with type 'P' makes a missing procedure a
                        ' no-op.
                        ExecuteSQLStmt("IF EXISTS (SELECT name FROM sysobjects WHERE name = '" & sSPName.Replace("'", "''") & "' AND type = 'P') " _
                                   & "Drop Procedure [" & sSPName.Replace("]", "]]") & "]", sSPName)
                        iEntryPoint = iEntryPoint + 1
                        If Not gbSilent Then
                            frmMain.prgUninstall.Increment(1)
                        End If

                    Next

                End If
            Next
            AddLine("Successfully deleted SP's", L_INFO)
        Catch ex As Exception
            AddLine("Error in DeleteSPs: " & ex.Message, L_ERR)
        End Try
    End Sub
    ''' <summary>
    ''' Opens a fresh connection with gsConnectionString for each statement, runs it, then disposes
    ''' the command and closes the connection. Only SqlException is caught here, and it is logged
    ''' with the procedure name and the statement text. A failure to open the connection, or any
    ''' other exception, goes to the caller.
    ''' </summary>
    Private Sub ExecuteSQLStmt(ByVal sql As String, ByVal sName As String)
        mSQLconn = New SqlClient.SqlConnection(gsConnectionString)
        If mSQLconn.State = ConnectionState.Open Then
            mSQLconn.Close()
        End If
        mSQLconn.ConnectionString = gsConnectionString
        mSQLconn.Open()

        mSQLcmd = New SqlClient.SqlCommand(sql, mSQLconn)
        Try
            mSQLcmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            AddLine("Error handler triggered in ExecuteSQLStmt: " & ex.Message.ToString() & sName, L_ERR)
            AddLine("Sql query: " & sql, L_INFO)
        End Try

        mSQLcmd.Dispose()
        mSQLconn.Close()
    End Sub
    ''' <summary>
    ''' Finds the site database server and name from the SMS SQL Server site system entry, then the
    ''' SQL port, and builds gsConnectionString with Windows authentication. SiteObject is parsed
    ''' right to left with a small state machine: End skips trailing backslashes, DB collects the
    ''' database name up to the next backslash, Middle skips backslashes, and Bracket collects
    ''' everything, backslashes included, until it meets a ']'.
    ''' </summary>
    Sub GetDatabaseName()
        Dim sQuery
        Dim oColl
        Dim oObj
        Dim sChar As String
        Dim i As Integer
        Dim sSiteObject As String
        Dim sSQLInstance As String = Nothing
        Dim sState As String

        Try
            'query to get sql database name

            sQuery = "Select SiteSystem, SiteObject from SMS_SiteSystemSummarizer where role = 'SMS SQL Server' and objecttype = '1' and sitecode = '" & gsSiteCode & "'"
            oColl = goWQLConnection.ExecQuery(sQuery, , wbemFlagReturnImmediately)
            For Each oObj In oColl
                sSiteObject = oObj.siteobject
                i = sSiteObject.Length
                sState = ("End")
                ' For a SiteObject ending in [x]\\SQL01\CM_ABC\, the trailing backslash is skipped
                ' and CM_ABC becomes gsDB. Then \\SQL01 is collected until the ']', and its
                ' leading backslashes are stripped to give gsServer SQL01. An instance such as
                ' SQL01\INST keeps its inner backslash, because Bracket accepts backslashes.
                For j = i - 1 To 0 Step -1
                    sChar = sSiteObject.Substring(j, 1)
                    If sChar <> "\" Or sState = ("Bracket") Then
                        Select Case sState
                            Case ("End")
                                sState = ("DB")
                                sSQLInstance = sChar
                            Case ("DB")
                                sSQLInstance = sChar & sSQLInstance
                            Case ("Middle")
                                sState = ("Bracket")
                                sSQLInstance = sChar
                            Case ("Bracket")
                                If sChar = "]" Then
                                    i = 0
                                    For k = 0 To sSQLInstance.Length - 1
                                        sChar = sSQLInstance.Substring(k, 1)
                                        If sChar <> "\" Then
                                            Exit For
                                        Else
                                            i = i + 1
                                        End If
                                    Next
                                    gsServer = sSQLInstance.Substring(i)
                                    AddLine("Report Server: " & gsServer, L_INFO)
                                    ' Exit For leaves only the character loop; the outer loop goes
                                    ' on to the next matching site system, whose values would
                                    ' overwrite these.
                                    Exit For
                                Else
                                    sSQLInstance = sChar & sSQLInstance
                                End If
                        End Select
                    Else
                        If sState = ("DB") Then
                            gsDB = sSQLInstance
                            AddLine("Report DB: " & gsDB, L_INFO)
                            sSQLInstance = ""
                            sState = ("Middle")
                        End If
                    End If


                Next
            Next

            ' Only versions other than CM07 read the port from the site configuration with RoleID
            ' 3; on CM07, gsPort keeps whatever it held.
            If gsSCCMVer <> "CM07" Then
                'get port value to use in connection string
                sQuery = "Select * from SMS_CMSiteConfiguration where RoleID = '3'  and sitecode = '" & gsSiteCode & "'"
                oColl = goWQLConnection.ExecQuery(sQuery, , wbemFlagReturnImmediately)
                For Each oObj In oColl
                    gsPort = oObj.configuration
                    AddLine("SQL Port: " & gsPort, L_INFO)
                Next
            End If

            ' The port follows a comma in the server part only when it is not 1433: SQL01 with
            ' port 1500 and CM_ABC gives Server=SQL01,1500;Database=CM_ABC;
            ' Trusted_Connection=True;.
            If gsPort <> "1433" Then
                gsConnectionString = "Server=" & gsServer & "," & gsPort & ";Database=" & gsDB & "; Trusted_Connection=True;"
            Else
                gsConnectionString = "Server=" & gsServer & ";Database=" & gsDB & "; Trusted_Connection=True;"
            End If
        Catch ex As Exception
            AddLine("Error in GetDatabaseName: " & ex.Message, L_ERR)
        End Try
    End Sub
    ''' <summary>
    ''' Points oRS2010 at gsSRSConnect with the current Windows credentials and makes one probe
    ''' call, GetSystemPermissions, to show the connection works. If that fails, it retries once
    ''' with https: replaced by http: in the URL. gbConnectedToRP ends True only when one of the
    ''' probes succeeded. On CM07 the URL is rebuilt from gsServer and the reportserver path,
    ''' replacing the one DeleteReports set.
    ''' </summary>
    Private Sub SetSRSCredentials()

        Dim bSuccess As Boolean = False

        AddLine("Setting up SRS Credentials", L_INFO)

        If gsSCCMVer = "CM07" Then
            gsSRSConnect = ("https://") & gsServer & ("/reportserver/ReportService2010.asmx")
        End If
        ' bSuccess is cleared only by the catch, so it is True exactly when the first probe
        ' returned without an exception.
        bSuccess = True
        Try
            oRS2010.Url = gsSRSConnect
            oRS2010.Credentials = System.Net.CredentialCache.DefaultCredentials

            oRS2010.GetSystemPermissions()

        Catch ex As Exception
            AddLine("Error when connecting to SRS URL: " & gsSRSConnect & " " & ex.Message, L_ERR)
            bSuccess = False
        End Try
        If bSuccess Then
            gbConnectedToRP = True
        Else
            Try
                ' The http URL stays in gsSRSConnect, but DeleteReports rebuilds it from the next
                ' URI on each pass.
                gsSRSConnect = gsSRSConnect.Replace("https:", "http:")
                AddLine("Trying http: " & gsSRSConnect, L_INFO)
                oRS2010.Url = gsSRSConnect
                oRS2010.Credentials = System.Net.CredentialCache.DefaultCredentials
                oRS2010.GetSystemPermissions()
                gbConnectedToRP = True
            Catch ex As Exception
                AddLine("Error when connecting to SRS URL: " & gsSRSConnect & " " & ex.Message, L_ERR)
                gbConnectedToRP = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Connects to the SMS provider namespace, finds the provider for the local site, and
    ''' reconnects to that site's namespace, setting gsSiteCode on the way. With On Error Resume
    ''' Next nothing throws, so each connection is checked through Err.Number. The result is the
    ''' site's services object, or an empty string when a connection fails or no provider reports
    ''' ProviderForLocalSite.
    ''' </summary>
    Public Function ConnectToWMI(ByVal server As Object, ByVal userName As Object, ByVal userPassword As Object) As Object
        On Error Resume Next
        Dim objNetwork As Object
        Dim objLocator As Object = CreateObject("WbemScripting.SWbemLocator")
        objLocator.Security_.AuthenticationLevel = 6
        objNetwork = CreateObject("WScript.NetWork")
        Dim objServices, colProviders, objProvider As Object
        ' The local machine is connected to as itself (".") and without credentials: a local
        ' connection runs as the current user, and WMI refuses a user name and password for it.
        If UCase(objNetwork.ComputerName) = UCase(server) Then
            userName = ""
            userPassword = ""
            server = "."
        End If
        objServices = objLocator.ConnectServer(server, "root\sms", userName, userPassword)
        If Err.Number <> 0 Then
            AddLine("Couldn't connect: " & Err.Description, L_INFO)
            ConnectToWMI = ""
        Else
            ' Each SMS_ProviderLocation instance names a machine and a site code; only the first
            ' one with ProviderForLocalSite True is used.
            colProviders = objServices.InstancesOf("SMS_ProviderLocation")
            For Each objProvider In colProviders
                If objProvider.ProviderForLocalSite = True Then
                    objServices = objLocator.ConnectServer(objProvider.Machine, "root\sms\site_" + objProvider.SiteCode, userName, userPassword)
                    gsSiteCode = objProvider.sitecode
                    If Err.Number <> 0 Then
                        AddLine("Couldn't connect:" & Err.Description, L_INFO)
                        ConnectToWMI = ""
                        Exit Function
                    End If
                    ConnectToWMI = objServices
                    Exit Function
                End If
            Next
            ConnectToWMI = ""
        End If
    End Function

    ''' <summary>
    ''' Reads the site version from sms_site, or from sms_siteandsubsites when that gives nothing,
    ''' and sets gsSCCMVer from its first character: 4 gives CM07, and 5 leads to build-number
    ''' checks. If SMS_FeatureExtension exists, an exposed feature row with a build above 8324 gives
    ''' CM16, otherwise CM12R2. Without that class, a build above 7804 gives CM12R2, else CM12. CM16
    ''' is then folded into CM12R2. An empty version throws at Substring and leaves gsSCCMVer
    ''' unchanged.
    ''' </summary>
    Private Sub DetermineSCCMVersion()
        Dim sQuery As String = ""
        Dim oColl = Nothing
        Dim oObj
        Dim sVersion As String = ""
        Dim iBuildNumber As Integer

        Try
            sQuery = "Select Version from sms_site"
            oColl = goWQLConnection.ExecQuery(sQuery, , wbemFlagReturnImmediately)
            For Each oObj In oColl
                sVersion = oObj.version
            Next

            If sVersion = "" Then
                'get version of SCCM from the sms_siteandsubsites for SCCM 2016
                sQuery = "Select version from sms_siteandsubsites"
                oColl = goWQLConnection.ExecQuery(sQuery, , wbemFlagReturnImmediately)
                For Each oObj In oColl
                    sVersion = oObj.version
                Next
            End If
            AddLine("Version of CM: " & sVersion, L_INFO)

            'this is to get the major number of CM, the numbers will be 4 for CM07 or 5 for CM12 and later
            Select Case sVersion.Substring(0, 1)
                Case "4"
                    gsSCCMVer = "CM07"
                Case "5"
                    gsSCCMVer = "CM12"
                    sQuery = "Select BuildNumber from sms_site"
                    oColl = goWQLConnection.ExecQuery(sQuery, , wbemFlagReturnImmediately)
                    For Each oObj In oColl
                        sVersion = oObj.buildnumber
                    Next
                    If IsNumeric(sVersion) Then
                        iBuildNumber = sVersion
                    End If

                    If WMIClassExists("SMS_FeatureExtension") Then
                        sQuery = "SELECT * FROM SMS_FeatureExtension WHERE FeatureId='1D4E9459-1A0C-4A8F-8F47-4010AAA8F9FC' AND IsExposed='1'"
                        oColl = goWQLConnection.ExecQuery(sQuery, , wbemFlagReturnImmediately)
                        For Each oObj In oColl
                            ' For example, build 8325 gives CM16 and 8324 gives CM12R2; if the
                            ' query returns no row, gsSCCMVer stays CM12.
                            If iBuildNumber > 8324 Then


                                gsSCCMVer = "CM16"
                            Else
                                gsSCCMVer = "CM12R2"
                            End If
                        Next
                    Else
                        sQuery = "Select BuildNumber from sms_site"
                        oColl = goWQLConnection.ExecQuery(sQuery, , wbemFlagReturnImmediately)
                        For Each oObj In oColl
                            sVersion = oObj.buildnumber
                        Next
                        If IsNumeric(sVersion) Then
                            iBuildNumber = sVersion
                            If iBuildNumber > 7804 Then
                                gsSCCMVer = "CM12R2"
                            Else
                                gsSCCMVer = "CM12"
                            End If
                        End If
                    End If
                          
                      
            End Select
            AddLine("This is:" & gsSCCMVer, L_INFO)


            If gsSCCMVer = "CM16" Then
                gsSCCMVer = "CM12R2"
            End If
        Catch ex As Exception
            AddLine("Error in DetermineSCCMVersion: " & ex.Message, L_ERR)
        End Try

    End Sub
    ''' <summary>
    ''' Lists the classes of this computer's site namespace and returns True when any class path
    ''' contains sName. InStr returns the match position, and any nonzero position counts as True,
    ''' so a longer class name that contains sName also matches.
    ''' </summary>
    Private Function WMIClassExists(ByVal sName As String) As Boolean
        Dim colItems As Object

        WMIClassExists = False

        colItems = GetObject("winmgmts:\\" & My.Computer.Name & "\root\sms\site_" & gsSiteCode).subclassesof
        For Each objItem In colItems
            If InStr(objItem.path_.Path, sName) Then
                WMIClassExists = True
                Exit For
            End If
        Next
        colItems = Nothing

    End Function
    ''' <summary>
    ''' Reads the reporting point's site system properties. REPORT FOLDER or ROOTFOLDER goes into
    ''' gsSRSFolder, SERVER REMOTE NAME into gsSRSServerName, and each REPORTSERVERURI into
    ''' gsReportServerURI from index 1. With several matching properties, the last folder and server
    ''' name read win, while the URIs accumulate.
    ''' </summary>
    Public Sub GetBaseFolder()
        'gets the base folder and srs instance server name

        Dim sQuery As String
        Dim oColl = Nothing
        Dim oObj
        Dim oProp
        Dim iCount As Integer

        Try

            ' Cleared first, so a site with no reporting point logs an empty base folder instead
            ' of an earlier value.
            gsSRSFolder = ("")
            sQuery = "Select Props from SMS_SCI_SysResUse where sitecode='" & gsSiteCode & "' and rolename='SMS SRS Reporting Point'"
            oColl = goWQLConnection.ExecQuery(sQuery, , wbemFlagReturnImmediately)
            For Each oObj In oColl
                For Each oProp In oObj.props
                    If UCase(oProp.propertyname) = ("REPORT FOLDER") Or UCase(oProp.propertyname) = ("ROOTFOLDER") Then
                        gsSRSFolder = oProp.value2.ToString()
                    End If
                    If UCase(oProp.propertyname) = "SERVER REMOTE NAME" Then
                        gsSRSServerName = oProp.value1.ToString()
                    End If
                    If UCase(oProp.propertyname) = "REPORTSERVERURI" Then
                        ' iCount is local and starts at 0 on each call, so a repeated call
                        ' rebuilds gsReportServerURI from index 1 instead of appending.
                        iCount = iCount + 1

                        ReDim Preserve gsReportServerURI(iCount)

                        gsReportServerURI(iCount) = oProp.value2.ToString
                        AddLine("Report Server URI: " & gsReportServerURI(iCount), L_INFO)
                    End If
                Next
            Next
            AddLine("Base folder: " & gsSRSFolder, L_INFO)
            AddLine("SRS Report Server: " & gsSRSServerName, L_INFO)

        Catch ex As Exception
            AddLine("Error handler triggered in GetBaseFolder: " & ex.Message, L_ERR)
        End Try
    End Sub

End Module
