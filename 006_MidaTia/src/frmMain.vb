''' <summary>
''' Runs a multi-step setup wizard on one fixed-size form by changing which panel is visible: each
''' step moves its own panel to the same spot and size and hides the others. The steps run from the
''' license file (pnl0) through the disclosure text (pnl1), system checks (pnl1a), options (pnl2),
''' reporting-point choice (pnl3) and report tree (pnl4) to progress (pnl5) and completion (pnl6).
''' The reporting steps are skipped when no reports are to be created. Each Next handler copies its
''' page's choices into shared globals such as gbTrack, gsSMSDefMof, gsSRSConnect, gsSRSFolder and
''' gsReports before it loads the next page, and RunSetup is called only after ShowProgess.
''' IncrementProgress and LoadComplete are public and update the progress bar and final page; every
''' Cancel and Finish button ends the application.
''' </summary>
Public Class frmMain
    Dim iCtr As Integer
    ''' <summary>
    ''' Starts True and is set False only in LoadOptions, for "CM07" with an empty installation
    ''' directory. cmdNext2 then accepts a MOF path that does not name sms_def.mof instead of
    ''' blocking the page.
    ''' </summary>
    Dim mbMOFExists As Boolean = True

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The window has a fixed border and size, and every panel is later placed at Left 3, Top
        ' 12, 600 by 400, so exactly one page fills the form at a time.
        Me.Height = 400
        Me.Width = 620
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle

        ' Every panel except pnl0 is hidden; pnl0 is never set visible here, so the first page
        ' depends on its designer state.
        pnl6.Visible = False
        pnl5.Visible = False
        pnl1.Visible = False
        pnl2.Visible = False
        pnl3.Visible = False
        pnl4.Visible = False
        pnl1a.Visible = False
        pnl2a.Visible = False

        pnl0.Left = 3
        pnl0.Top = 12
        pnl0.Height = 400
        pnl0.Width = 600
    End Sub

    Private Sub cmdNext0_Click(sender As Object, e As EventArgs) Handles cmdNext0.Click
        ' InStr returns the match position, and any nonzero value counts as True. Because of that,
        ' any path containing ".lic" in any letter case passes: "C:\Keys\MidaTia.LIC" and
        ' "c:\a.lic" both do.
        If InStr(txtKey.Text.ToUpper, ".LIC") Then
            If MsgBox("Are you sure you would like to import this file?", MsgBoxStyle.YesNo, "MidaTia") = MsgBoxResult.Yes Then

                ' ReadLicenseFile takes no argument, so the chosen path reaches it through
                ' gsLicenseFile, which must be set before the call.
                gsLicenseFile = txtKey.Text
                Me.Cursor = Cursors.WaitCursor

                ' The wait cursor is set back to default inside LoadTracking, whether or not the
                ' disclosure file has loaded.
                If ReadLicenseFile() Then
                    ' LoadTracking runs only after the license reads successfully, so the
                    ' disclosure text is loaded before pnl1 is shown.
                    LoadTracking()

                    pnl5.Visible = False
                    pnl0.Visible = False
                    pnl2.Visible = False
                    pnl3.Visible = False
                    pnl4.Visible = False
                    pnl1a.Visible = False
                    pnl2a.Visible = False

                    pnl1.Left = 3
                    pnl1.Top = 12
                    pnl1.Height = 400
                    pnl1.Width = 600
                    pnl1.Visible = True
                Else
                    Me.Cursor = Cursors.Default
                    ' Answering Yes leaves pnl0 on screen with the same path so another file can
                    ' be browsed; answering No ends the application.
                    If MsgBox("License Key in License file is invalid. Would you like to enter another License Key?", MsgBoxStyle.YesNo, "MidaTia") = MsgBoxResult.No Then
                        Application.Exit()
                    End If
                End If
            End If
        Else
            Me.Cursor = Cursors.Default
            ' Reached when the path has no ".lic" anywhere. The same Yes/No choice applies: Yes
            ' stays on pnl0, No exits.
            If MsgBox("Invalid License File.  Would you like to enter another License Key?", MsgBoxStyle.YesNo, "MidaTia") = MsgBoxResult.No Then
                Application.Exit()
            End If
        End If
    End Sub

    Private Sub cmdBrowse_Click(sender As Object, e As EventArgs) Handles cmdBrowse.Click
        Dim ofdFile As New OpenFileDialog
        Dim sTempString As String

        ' The dialog starts with the expected file name filled in, and the filter shows only .lic
        ' files.
        ofdFile.Title = "Select the MidaTia.lic file the contains the License Key."
        ofdFile.FileName = "MidaTia.lic"
        ofdFile.Filter = "(*.lic)|*.lic"


        If ofdFile.ShowDialog = DialogResult.OK Then
            sTempString = ofdFile.FileName
            ' A path is accepted only if the file exists when the dialog closes. cmdNext0 is
            ' enabled only here, so Next stays unusable until a real file has been chosen.
            If My.Computer.FileSystem.FileExists(sTempString) Then
                txtKey.Text = sTempString
                cmdNext0.Enabled = True
            End If
        End If
    End Sub
    Private Sub cmdCancel0_Click(sender As Object, e As EventArgs) Handles cmdCancel0.Click
        Application.Exit()
    End Sub
    Private Sub LoadTracking()
        Try
            ' The disclosure file must be in gsDIR. If loading fails, the box stays empty and the
            ' error is logged.
            rtbText.LoadFile(gsDIR & "\TelemetryDisclosure.rtf")
            ' The cursor is reset in both branches, so the wait cursor set in cmdNext0 never
            ' outlives this call.
            Me.Cursor = Cursors.Default

            AddLine("Loaded Telemetry", BASIC)
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            AddLine("Error in LoadTracking: " & ex.Message, CRITICAL)
        End Try
    End Sub
    Private Sub cmdBack1_Click(sender As Object, e As EventArgs) Handles cmdBack1.Click
        ' Go back to panel 1

        pnl6.Visible = False
        pnl5.Visible = False
        pnl1.Visible = False
        pnl2.Visible = False
        pnl3.Visible = False
        pnl4.Visible = False
        pnl1a.Visible = False
        pnl2a.Visible = False

        ' pnl0 comes back with txtKey still holding the earlier path, so Next can be pressed again
        ' without browsing.
        pnl0.Left = 3
        pnl0.Top = 12
        pnl0.Height = 400
        pnl0.Width = 600
        pnl0.Visible = True
    End Sub

    Private Sub cmdCancel1_Click(sender As Object, e As EventArgs) Handles cmdCancel1.Click
        Application.Exit()
    End Sub

    Private Sub cmdNext1_Click(sender As Object, e As EventArgs) Handles cmdNext1.Click
        ' Load system checks

        If chkTrack.Checked Then
            ' The tracking choice is stored before WriteLKInfoToReg runs, so that call sees the
            ' current checkbox state.
            gbTrack = True
        Else
            gbTrack = False
        End If

        WriteLKInfoToReg()

        ' The checks run before pnl1a is shown, so the colored status boxes are already set when
        ' the page appears.
        LoadSystemChecks()

        pnl6.Visible = False
        pnl5.Visible = False
        pnl0.Visible = False
        pnl3.Visible = False
        pnl4.Visible = False
        pnl1.Visible = False
        pnl2.Visible = False
        pnl2a.Visible = False

        pnl1a.Left = 3
        pnl1a.Top = 12
        pnl1a.Height = 400
        pnl1a.Width = 600
        pnl1a.Visible = True
    End Sub

    Private Sub LoadSystemChecks()
        ' VerifySiteServer runs first because the tests below read the gbSiteServer and gbCAS
        ' flags.
        VerifySiteServer()
        ' The site box is green when either flag is set. When both are False it turns red and
        ' cmdNext1a is disabled, which stops the wizard at this page.
        If gbSiteServer Or gbCAS Then
            pnlSite.BackColor = Color.Green
        ElseIf gbSiteServer = False And gbCAS = False Then
            pnlSite.BackColor = Color.Red
            cmdNext1a.Enabled = False
        Else
            pnlSite.BackColor = Color.Green
        End If
        ' "CM07" gets a yellow warning and a log line, but unlike the site check it does not
        ' disable Next.
        If gsSCCMVer = "CM07" Then
            pnlCM.BackColor = Color.Yellow
            AddLine("CM07 is not longer supported by Microsoft and Ralrato", BASIC)
        Else
            pnlCM.BackColor = Color.Green
        End If

        ' A failed MIF size check also only turns the box yellow; the wizard can still go on.
        If CheckMIFSize() Then
            pnlMIF.BackColor = Color.Green
        Else
            pnlMIF.BackColor = Color.Yellow
        End If

        ' The link shows the log path, and Refresh repaints it at once.
        lnkLog1a.Text = gsLogFileName
        lnkLog1a.Refresh()
    End Sub
    Private Sub cmdBack1a_Click(sender As Object, e As EventArgs) Handles cmdBack1a.Click
        ' Back to panel 1

        pnl5.Visible = False
        pnl0.Visible = False
        pnl2.Visible = False
        pnl3.Visible = False
        pnl4.Visible = False
        pnl1a.Visible = False
        pnl2a.Visible = False

        ' Returning to pnl1 keeps the tracking checkbox as it was. Pressing Next again repeats the
        ' registry write and the system checks.
        pnl1.Left = 3
        pnl1.Top = 12
        pnl1.Height = 400
        pnl1.Width = 600
        pnl1.Visible = True
    End Sub

    Private Sub cmdNext1a_Click(sender As Object, e As EventArgs) Handles cmdNext1a.Click
        ' Load options screen

        LoadOptions()

        pnl5.Visible = False
        pnl0.Visible = False
        pnl1.Visible = False
        pnl3.Visible = False
        pnl4.Visible = False
        pnl1a.Visible = False
        pnl2a.Visible = False

        pnl2.Left = 3
        pnl2.Top = 12
        pnl2.Height = 400
        pnl2.Width = 600
        pnl2.Visible = True
    End Sub

    Private Sub cmdCancel1a_Click(sender As Object, e As EventArgs) Handles cmdCancel1a.Click
        Application.Exit()
    End Sub

    Private Sub LoadOptions()
        AddLine("Loading Options", BASIC)


        Try
            Dim sTempString As String
            Dim sMOF As String

            ' The 32-bit registry view is tried first. OpenSubKey returns Nothing when the key is
            ' missing, and that case falls back to the 64-bit view.
            Dim rkRegKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
            rkRegKey = rkRegKey.OpenSubKey("SOFTWARE\Microsoft\SMS\Setup")

            If Not rkRegKey Is Nothing Then
                sTempString = rkRegKey.GetValue("Installation Directory")
            Else
                rkRegKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
                rkRegKey = rkRegKey.OpenSubKey("SOFTWARE\Microsoft\SMS\Setup")
                ' If the key is missing in both views, rkRegKey is Nothing and GetValue throws.
                ' The Catch then logs the error, and the rest of this method is skipped, including
                ' the reporting-point test.
                sTempString = rkRegKey.GetValue("Installation Directory")
            End If
            rkRegKey.Close()

            Select Case gsSCCMVer
                Case "CM07"

                    ' An empty installation directory means no default MOF path can be built.
                    ' mbMOFExists is cleared so that cmdNext2 will not insist on an sms_def.mof
                    ' file.
                    If sTempString = "" Then
                        mbMOFExists = False
                    Else
                        cmdBrowse2.Enabled = True

                        ' For example, a directory "D:\SMS" gives
                        ' "D:\SMS\inboxes\clifiles.src\hinv\sms_def.mof". The box is filled only
                        ' if that file exists; otherwise it stays empty for browsing.
                        sMOF = sTempString & "\inboxes\clifiles.src\hinv\sms_def.mof"
                        If My.Computer.FileSystem.FileExists(sMOF) Then
                            txtMOF.Text = sMOF
                        End If
                        If sTempString.IndexOfAny("Program Files") > 0 Then
                            sTempString.IndexOf("Program Files")
                        End If
                    End If

                Case "CM12", "CM12R2", "CM16"
                    chkEditMof.Text = "Configure Hardware Inventory to Import ER Settings"
                    ' For these versions the MOF box and its browse button are disabled. That
                    ' makes cmdNext2 skip its sms_def.mof check, because the check requires txtMOF
                    ' to be enabled.
                    txtMOF.Enabled = False
                    cmdBrowse2.Enabled = False
                    CheckForsrsReader()

                    If sTempString <> "" Then
                        ' gsSMSDefMof points at configuration.mof instead of sms_def.mof. When the
                        ' directory is empty, it keeps whatever value it already had.
                        gsSMSDefMof = sTempString & "\inboxes\clifiles.src\hinv\configuration.mof"
                    End If

                    ' The prompt appears only on a site server whose configuration.mof is missing.
                    ' gbConfigMOFExists is cleared, and answering No ends the application.
                    If My.Computer.FileSystem.FileExists(gsSMSDefMof) = False And gbSiteServer = True Then
                        Dim MsgReturn As MsgBoxResult
                        MsgReturn = MsgBox("The configuration.mof file does not exist on this Primary. Please run the setup on the CAS first. Would you like to continue?", MsgBoxStyle.YesNo)
                        AddLine("Configuration.mof file does not exist on this primary. The setup must be run on the CAS first.", 2)
                        gbConfigMOFExists = False
                        If MsgReturn = MsgBoxResult.No Then
                            Application.Exit()
                        End If
                    End If

                    chkCreateReports.Checked = True

                    If gsSCCMVer = "CM12R2" Or gsSCCMVer = "CM16" Then
                        ' chkNoRBAC is enabled only for "CM12R2" and "CM16", which is what limits
                        ' the non-RBAC switch in cmdNext2 to those versions.
                        chkNoRBAC.Enabled = True
                    End If
            End Select
            ' This test runs for every version. Without a reporting point, report creation is
            ' unchecked and locked, so gbCreateReports ends up False and cmdNext2 skips the
            ' reporting pages.
            If CheckForSRS() = False Then
                AddLine("SSRS Reporting Point does not exist on your system.", 2)

                chkCreateReports.Checked = False
                chkCreateReports.Enabled = False
            End If

        Catch ex As Exception
            AddLine("Error triggered in frmOptions_Load: " & ex.Message, CRITICAL)
        End Try
    End Sub

    Private Sub CheckForsrsReader()
        AddLine("Checking for SrsReader", BASIC)

        Try
            Dim rkMainKey As Microsoft.Win32.RegistryKey
            ' If the key does not exist, rkMainKey is Nothing and GetValue throws. The error is
            ' logged, and txtSrsReader keeps its current text.
            rkMainKey = My.Computer.Registry.LocalMachine.OpenSubKey("Software\Ralrato\MidaTia", True)

            txtSrsReader.Text = rkMainKey.GetValue("SrsReader")
            AddLine("SRS Reader: " & txtSrsReader.Text, BASIC)
        Catch ex As Exception
            AddLine("Error in CheckForsrsReader: " & ex.Message, CRITICAL)
        End Try
    End Sub
    Private Sub cmdBack2_Click(sender As Object, e As EventArgs) Handles cmdBack2.Click
        ' Going back from pnl2 resets the window size and border as well as the panel, then shows
        ' the system-check page again with its earlier colors.
        Me.Height = 400
        Me.Width = 620
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle

        pnl6.Visible = False
        pnl5.Visible = False
        pnl0.Visible = False
        pnl2.Visible = False
        pnl3.Visible = False
        pnl4.Visible = False
        pnl1.Visible = False
        pnl2a.Visible = False

        pnl1a.Left = 3
        pnl1a.Top = 12
        pnl1a.Height = 400
        pnl1a.Width = 600
        pnl1a.Visible = True
    End Sub

    Private Sub cmdNext2_Click(sender As Object, e As EventArgs) Handles cmdNext2.Click
        Try
            Dim sSMSDef As String

            ' gbEditMof follows the checkbox even when the MOF text box is disabled, as it is for
            ' the "CM12" family.
            gbEditMof = chkEditMof.Checked

            If chkEditMof.Checked And txtMOF.Enabled = True Then
                sSMSDef = txtMOF.Text

                ' The test is a case-insensitive substring match, so "C:\x\SMS_DEF.MOF" passes.
                ' When mbMOFExists is False, a non-matching path is let through and gsSMSDefMof is
                ' left unchanged.
                If InStr(sSMSDef.ToLower, "sms_def.mof") Then
                    gsSMSDefMof = sSMSDef
                    AddLine("SMS_Def.mof file to be edited is: " & sSMSDef, BASIC)
                    AddLine("MOF chosen to be edited: " & chkEditMof.Checked.ToString, BASIC)
                ElseIf mbMOFExists Then
                    ' The wizard stays on this page so that another file can be chosen.
                    MsgBox("The file chosen as the sms_def.mof is not a sms_def.mof. Please choose another file.", MsgBoxStyle.OkOnly, "MidaTia")
                    Exit Sub
                End If
            End If
            AddLine("MOF chosen to be edited: " & chkEditMof.Checked.ToString, BASIC)
            gbCreateReports = chkCreateReports.Checked
            AddLine("Reports chosen to be created: " & chkCreateReports.Checked.ToString, BASIC)
            gbCreatePkg = chkCreatePkg.Checked
            AddLine("Package chosen to be edited: " & chkCreatePkg.Checked.ToString, BASIC)

            ' The box starts checked but is enabled only for CM12R2 and CM16, so only there does
            ' gsSCCMVer become "CM12", unless the user clears the box.
            If chkNoRBAC.Checked And chkNoRBAC.Enabled Then
                gsSCCMVer = "CM12"
                gbRBA = False
                AddLine("Non-RBAC reports have been chosen to be installed.", BASIC)
            End If

            ' With a blank account, Yes returns to pnl2 so it can be typed in. No logs the
            ' consequence and continues without saving anything.
            If txtSrsReader.Text = "" Then
                If MsgBox("The SSRS Reader Account is blank. This account must be inputted for the Computer Details Report to function correctly. Would you like to enter the SSRS Reader Account?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    Exit Sub
                Else
                    AddLine("Computer Details reports will not work due to SSrs Reader Account information not being provided.", BASIC)
                End If
            Else
                gsSRSReaderAccount = txtSrsReader.Text
                ' Stored under HKLM\Software\Ralrato\MidaTia, where CheckForsrsReader reads it
                ' back.
                SaveSrsReaderToReg()
            End If

            ' On the reports path, pnl2a is shown and LoadUnZippingForm is called. Since
            ' gbCreateReports is True here, that method goes on to pnl3.
            If gbCreateReports Then
                ' Load selecting reporting formats
                pnl6.Visible = False
                pnl5.Visible = False
                pnl1.Visible = False
                pnl0.Visible = False
                pnl2.Visible = False
                pnl4.Visible = False
                pnl1a.Visible = False
                pnl3.Visible = False

                pnl2a.Left = 3
                pnl2a.Top = 12
                pnl2a.Height = 400
                pnl2a.Width = 600
                pnl2a.Visible = True

                LoadUnZippingForm()
            Else
                ' Without reports, both reporting pages are skipped. The progress bar is sized
                ' from the current gsReports count before RunSetup starts.
                ShowProgess()
                RunSetup()
            End If
        Catch ex As Exception
            AddLine("Error in Options form: " + ex.Message, CRITICAL)
        End Try
    End Sub

    Private Sub SaveSrsReaderToReg()

        AddLine("Writing Srs Reader to the Reg Key", BASIC)
        Try
            Dim rkMainKey As Microsoft.Win32.RegistryKey

            ' The parent key is opened writable so that CreateSubKey can make the nested path.
            ' CreateSubKey also opens the key if it already exists.
            rkMainKey = My.Computer.Registry.LocalMachine.OpenSubKey("Software", True)
            rkMainKey.CreateSubKey("Ralrato\MidaTia")
            rkMainKey.Close()

            ' The subkey is opened again with write access because the key returned by
            ' CreateSubKey is not kept.
            rkMainKey = My.Computer.Registry.LocalMachine.OpenSubKey("Software\Ralrato\MidaTia", True)

            rkMainKey.SetValue("SrsReader", txtSrsReader.Text)
            rkMainKey.Close()

        Catch ex As Exception
            AddLine("Error in SaveSrsReaderToReg: " & ex.Message, CRITICAL)
        End Try
    End Sub
    Private Sub cmdCancel2_Click(sender As Object, e As EventArgs) Handles cmdCancel2.Click
        Application.Exit()
    End Sub

    Private Sub cmdBrowse2_Click(sender As Object, e As EventArgs) Handles cmdBrowse2.Click
        Dim ofdSMSDef As New OpenFileDialog
        Dim sTempString As String

        ofdSMSDef.Title = "Select the sms_def.mof file you wish to modify."
        ' The starting folder is taken from the MOF box, which may hold a full file path rather
        ' than a folder.
        ofdSMSDef.InitialDirectory = txtMOF.Text

        If ofdSMSDef.ShowDialog = DialogResult.OK Then
            sTempString = ofdSMSDef.FileName

            ' The box changes only when the chosen file exists, so cancelling the dialog or
            ' picking a missing file leaves the earlier path in place.
            If My.Computer.FileSystem.FileExists(sTempString) Then
                txtMOF.Text = sTempString
            End If
        End If

        ofdSMSDef.Dispose()
    End Sub

    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        ' frmAD is shown modally, so this page waits until it closes.
        frmAD.ShowDialog()
    End Sub
    Private Sub LoadUnZippingForm()
        ' The log link and label are repainted at once, before the XML read below.
        lnkLog2a.Text = gsLogFileName
        lnkLog2a.Refresh()
        Label17.Refresh()

        ' ReadNewXMLFileFormat runs before LoadSrs and before the report tree is built on the
        ' later pages.
        ReadNewXMLFileFormat()

        If gbCreateReports Then
            LoadSrs()

            ' Load selecting reporting formats
            pnl6.Visible = False
            pnl5.Visible = False
            pnl1.Visible = False
            pnl0.Visible = False
            pnl2.Visible = False
            pnl4.Visible = False
            pnl1a.Visible = False
            pnl2a.Visible = False

            pnl3.Left = 3
            pnl3.Top = 12
            pnl3.Height = 400
            pnl3.Width = 600
            pnl3.Visible = True
        Else
            ShowProgess()
            RunSetup()
        End If
    End Sub
    Private Sub LoadSrs()
        Try
            Dim iCntr As Integer

            lstSrsConnect.Items.Clear()
            ' "CM07" gets a single https address built from gsServer. Other versions take entries
            ' from gsReportServerURI starting at index 1, so element 0 is skipped: a Count of 3
            ' adds items 1 and 2.
            If gsSCCMVer = "CM07" Then
                lstSrsConnect.Items.Add("https://" & gsServer & "/reportserver")
            Else
                For iCntr = 1 To gsReportServerURI.Count - 1
                    lstSrsConnect.Items.Add(gsReportServerURI(iCntr))
                Next
            End If

            ' Every listed reporting point starts checked, and cmdNext3 uses only the checked
            ' ones.
            For iCntr = 0 To lstSrsConnect.Items.Count - 1
                lstSrsConnect.SetItemChecked(iCntr, True)
            Next

            ' RemoveFolder splits the "/MidaTia" part off again when the user moves on.
            txtSrsFolder.Text = gsSRSFolder & "/" & "MidaTia"
            ' The port is shown as stored in gsPort. cmdNext3 copies any edit back to it.
            txtPort.Text = gsPort
        Catch ex As Exception
            AddLine("Error in LoadSRS: " & ex.Message, CRITICAL)
        End Try
    End Sub

    Private Sub cmdBack3_Click(sender As Object, e As EventArgs) Handles cmdBack3.Click
        pnl6.Visible = False
        pnl5.Visible = False
        pnl0.Visible = False
        pnl1.Visible = False
        pnl3.Visible = False
        pnl4.Visible = False
        pnl1a.Visible = False

        pnl2.Left = 3
        pnl2.Top = 12
        pnl2.Height = 400
        pnl2.Width = 600
        pnl2.Visible = True
    End Sub

    Private Sub cmdCancel3_Click(sender As Object, e As EventArgs) Handles cmdCancel3.Click
        Application.Exit()
    End Sub

    Private Sub cmdNext3_Click(sender As Object, e As EventArgs) Handles cmdNext3.Click
        ' Go to step 4
        Dim iCntr As Integer
        Dim bSelected As Boolean = False

        ' Each checked item X becomes X & "/ReportService2010.asmx". ReDim Preserve grows the
        ' array by one each pass, so it ends with exactly as many entries as there are checked
        ' items.
        For iCntr = 0 To lstSrsConnect.CheckedItems.Count - 1
            ReDim Preserve gsSRSConnect(iCntr)
            gsSRSConnect(iCntr) = lstSrsConnect.CheckedItems(iCntr) + "/ReportService2010.asmx"
            AddLine("Srs Connect: " & gsSRSConnect(iCntr), BASIC)
            bSelected = True
        Next

        ' If nothing is checked, the loop never runs, so gsSRSConnect keeps its previous contents
        ' and the page stays open.
        If Not bSelected Then
            MsgBox("At least one reporting point must be selected to continue.")
            Exit Sub
        End If

        ' The folder is copied as typed, including the "/MidaTia" part added in LoadSrs, and
        ' RemoveFolder then splits it.
        gsSRSFolder = txtSrsFolder.Text
        gsPort = txtPort.Text

        RemoveFolder()

        ' Go to step 4
        pnl6.Visible = False
        pnl5.Visible = False
        pnl3.Visible = False
        pnl2.Visible = False
        pnl1.Visible = False
        pnl0.Visible = False
        pnl1a.Visible = False

        pnl4.Left = 3
        pnl4.Top = 12
        pnl4.Height = 400
        pnl4.Width = 600
        pnl4.Visible = True

        ' The tree is rebuilt each time pnl4 is entered, so the categories follow the current
        ' gsListofReports.
        LoadReports()
    End Sub

    ''' <summary>
    ''' Splits gsSRSFolder at its last "/". For example, "Reports/MidaTia" gives gsParentFolder
    ''' "MidaTia" and gsSRSFolder "Reports", while "/MidaTia" and "MidaTia" both give "MidaTia" and
    ''' an empty folder.
    ''' </summary>
    Private Sub RemoveFolder()
        Dim iPos As Integer

        iPos = gsSRSFolder.LastIndexOf("/")
        gsParentFolder = gsSRSFolder.Substring(iPos + 1)
        gsSRSFolder = gsSRSFolder.Substring(0, Math.Max(iPos, 0))
    End Sub

    Private Sub LoadReports()
        WriteCategories()
        ' CheckedChanged fires only when the value changes, so the box is cleared first and the
        ' rebuilt tree is checked on a later visit too.
        chkSelectAll.Checked = False
        chkSelectAll.Checked = True
    End Sub

    ''' <summary>
    ''' Builds one top-level node per distinct category. The category must not be "N/A" and must
    ''' belong to a report that is not hidden. Each non-hidden report is then added as a child under
    ''' the node whose trimmed text matches its trimmed category.
    ''' </summary>
    Private Sub WriteCategories()
        Dim iCntr1, iCntr2 As Integer
        Dim strArray() As String = Nothing
        Dim strCntr As Integer
        Dim strCategory As String
        Dim bAdd As Boolean = True

        lstSort.Items.Clear()
        tvReports.Nodes.Clear()

        Try
            ' gsListofReports is read from index 1 to giReportCount. strArray is also used from
            ' index 1, so its slot 0 stays empty.
            For iCntr1 = 1 To giReportCount
                If Not gsListofReports(iCntr1).bHidden Then
                    If gsListofReports(iCntr1).sCategory = "N/A" Then
                    Else
                        strCategory = gsListofReports(iCntr1).sCategory
                        bAdd = True
                        ' On the first new category strCntr is 0, so this loop does not run and
                        ' the Nothing array is never read. Duplicates are found by a linear scan
                        ' over the categories kept so far.
                        For iCntr2 = 1 To strCntr
                            If strCategory = strArray(iCntr2) Then
                                bAdd = False
                                Exit For
                            End If
                        Next

                        If bAdd = True Then
                            strCntr = strCntr + 1
                            ReDim Preserve strArray(strCntr)
                            strArray(strCntr) = strCategory
                            lstSort.Items.Add(strCategory)
                        End If
                    End If
                End If
            Next

            For iCntr1 = 0 To lstSort.Items.Count - 1
                strCategory = lstSort.Items(iCntr1)
                tvReports.Nodes.Add(strCategory)
            Next

            ' Reports in category "N/A" find no matching node and are left out of the tree. The
            ' same happens to a category that appears only on hidden reports.
            For iCntr1 = 1 To giReportCount
                For iCntr2 = 0 To tvReports.Nodes.Count - 1
                    If tvReports.Nodes.Item(iCntr2).Text.Trim = gsListofReports(iCntr1).sCategory.Trim Then
                        ' SelectedNode serves to reach the matching node, which leaves the tree's
                        ' selection on the last category matched.
                        tvReports.SelectedNode = tvReports.Nodes.Item(iCntr2)
                        If Not (gsListofReports(iCntr1).bHidden) Then
                            tvReports.SelectedNode.Nodes.Add(gsListofReports(iCntr1).sName)
                        End If
                    End If
                Next
            Next
        Catch ex As Exception
            AddLine("Error triggered in frmReports.WriteCategories: " & ex.Message, CRITICAL)
        End Try
    End Sub
    Private Sub chkSelectAll_CheckedChanged(sender As Object, e As EventArgs) Handles chkSelectAll.CheckedChanged
        Dim oNode As TreeNode
        Dim iCntr As Integer
        Dim oNode2 As TreeNode

        ' Setting Checked from code raises AfterCheck with TreeViewAction.Unknown.
        ' tvReports_AfterCheck ignores that action, so this loop sets parents and children
        ' directly without the handler recursing.
        If chkSelectAll.Checked = True Then
            For Each oNode In tvReports.Nodes
                oNode.Checked = True
                If oNode.Level = 0 Then
                    oNode.Expand()
                    oNode2 = oNode.FirstNode
                    ' Children are walked through FirstNode and NextNode, with GetNodeCount(False)
                    ' counting only direct children.
                    For iCntr = 0 To oNode.GetNodeCount(False) - 1
                        oNode2.Checked = True
                        oNode2 = oNode2.NextNode
                    Next
                End If
                oNode2 = Nothing
            Next

            AddLine("All reports have been selected to be installed.", BASIC)
        Else
            For Each oNode In tvReports.Nodes
                oNode.Checked = False
                If oNode.Level = 0 Then
                    oNode2 = oNode.FirstNode
                    For iCntr = 0 To oNode.GetNodeCount(False) - 1
                        oNode2.Checked = False
                        oNode2 = oNode2.NextNode
                    Next
                End If
                oNode2 = Nothing
            Next
        End If

    End Sub

    Private Sub tvReports_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles tvReports.AfterCheck
        ' Only checks made by the user are passed on. Without this filter, each Checked change
        ' made inside CheckAllChildNodes would re-enter the handler.
        If e.Action <> TreeViewAction.Unknown Then
            CheckAllChildNodes(e.Node, e.Node.Checked)
        End If
    End Sub

    ''' <summary>
    ''' Copies a node's new state to its children, then makes the parent checked only if every
    ''' sibling is checked. With three reports under one category, unchecking one clears the
    ''' category; checking it again checks the category.
    ''' </summary>
    Private Sub CheckAllChildNodes(
    ByVal oNode As TreeNode,
    ByVal nodeChecked As Boolean)

        Dim bUnchecked As Boolean = False

        For Each node As TreeNode In oNode.Nodes
            node.Checked = nodeChecked
        Next node

        If nodeChecked = False Then
            If oNode.Parent IsNot Nothing Then
                oNode.Parent.Checked = False
            End If
        End If

        If oNode.Parent IsNot Nothing Then
            For Each node As TreeNode In oNode.Parent.Nodes
                If node.Checked = False Then
                    bUnchecked = True
                End If
            Next node

            If bUnchecked = False Then
                oNode.Parent.Checked = True
            Else
                oNode.Parent.Checked = False
            End If

        End If

    End Sub

    Private Sub ViewList_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles tvReports.NodeMouseClick
        Try
            Dim p As New System.Drawing.Point(e.X, e.Y)

            Dim tnCurrent As TreeNode = tvReports.GetNodeAt(p)

            ' Clicking an unchecked node clears its parent. On a top-level node Parent is Nothing,
            ' and the resulting exception is caught and ignored.
            If tnCurrent.Checked = True Then
            Else
                tnCurrent.Parent.Checked = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cmdBack4_Click(sender As Object, e As EventArgs) Handles cmdBack4.Click
        ' Got to step 3
        pnl6.Visible = False
        pnl5.Visible = False
        pnl0.Visible = False
        pnl1.Visible = False
        pnl2.Visible = False
        pnl4.Visible = False
        pnl1a.Visible = False

        pnl3.Left = 3
        pnl3.Top = 12
        pnl3.Height = 400
        pnl3.Width = 600
        pnl3.Visible = True
    End Sub

    Private Sub cmdCancel4_Click(sender As Object, e As EventArgs) Handles cmdCancel4.Click
        Application.Exit()
    End Sub

    Private Sub cmdNext4_Click(sender As Object, e As EventArgs) Handles cmdNext4.Click
        Dim oNode As TreeNode
        Dim oNode2 As TreeNode
        Dim iCntr As Integer
        Dim sReportType As String
        Dim sReportName As String = ""

        ' Each entry has the form "category-report". "Hardware" with child "Disk" gives
        ' "Hardware-Disk". A child is added when its category is checked or when the child itself
        ' is checked.
        For Each oNode In tvReports.Nodes
            If oNode.Level = 0 Then
                oNode.Expand()

                sReportType = oNode.Text
                oNode2 = oNode.FirstNode

                For iCntr = 0 To oNode.GetNodeCount(False) - 1
                    If oNode.Checked Then
                        sReportName = sReportType & "-" & oNode2.Text
                        gsReports.Add(sReportName)
                    ElseIf oNode2.Checked Then
                        sReportName = sReportType & "-" & oNode2.Text
                        gsReports.Add(sReportName)
                    End If
                    oNode2 = oNode2.NextNode
                Next
            End If
        Next

        ShowProgess()
        RunSetup()
    End Sub
    Private Sub ShowProgess()
        ' Load selecting reporting formats
        pnl6.Visible = False
        pnl5.Visible = False
        pnl3.Visible = False
        pnl2.Visible = False
        pnl1.Visible = False
        pnl0.Visible = False

        pnl5.Left = 3
        pnl5.Top = 12
        pnl5.Height = 400
        pnl5.Width = 600

        ' The maximum is 1.75 steps per selected report, truncated: 8 reports give 14, and 0
        ' reports give 0.
        prgBar.Maximum = CInt(Fix(gsReports.Count * 1.75))

        lnkLog.Text = gsLogFileName
        lnkLog.Refresh()

        pnl5.Visible = True
    End Sub
    Public Sub IncrementProgress()

        Try
            ' The current giValue is shown first and then incremented. A value above Maximum
            ' throws, and the Catch ignores it, so the bar simply stays full.
            prgBar.Value = giValue
            giValue = giValue + 1
            lblDescription.Text = "Please wait. This may take a few minutes."
            ' Refresh repaints immediately instead of waiting for the message loop, so the bar and
            ' text update between steps.
            Me.Refresh()
            lblDescription.Refresh()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub lnkLog_Click(sender As Object, e As EventArgs) Handles lnkLog.Click
        ' Process.Start on a file path opens it with the program Windows associates with that file
        ' type.
        Process.Start(lnkLog.Text)
    End Sub

    Private Sub cmdCancel5_Click(sender As Object, e As EventArgs) Handles cmdCancel5.Click
        Application.Exit()
    End Sub

    Public Sub LoadComplete()
        pnl5.Visible = False
        pnl4.Visible = False
        pnl3.Visible = False
        pnl2.Visible = False
        pnl1.Visible = False
        pnl0.Visible = False
        pnl1a.Visible = False

        pnl6.Left = 3
        pnl6.Top = 12
        pnl6.Height = 400
        pnl6.Width = 600
        pnl6.Visible = True

        lblLog.Text = "Your Log file is located at: " & gsLogFileName

        Try
            ' Index 0 is skipped as in LoadSrs, so a Count of 3 means two reporting points and
            ' raises the warning. If gsReportServerURI is Nothing, the exception is caught and no
            ' warning appears.
            If gsReportServerURI.Count - 1 > 1 Then
                MsgBox("A remote reporting point has been detected. A manual step is required to ensure that the Computer Details report works correctly. Please refer to the documentation for more details.", MsgBoxStyle.SystemModal, "Warning")
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cmdOpen_Click(sender As Object, e As EventArgs) Handles cmdOpen.Click
        ' The log file is opened with its associated program, just as the progress page's link
        ' does.
        Process.Start(gsLogFileName)
    End Sub
    Private Sub cmdFinish_Click(sender As Object, e As EventArgs) Handles cmdFinish.Click
        Application.Exit()
    End Sub
End Class
