' Lets the user name a client machine, collect its monitor records and browse them one monitor at
' a time. Connect runs GetData, which clears the fields, remembers the client name in the combo
' list, resets giMonCount to -1, calls ReadWMI and then AddDataToForm. AddDataToForm lists goMon
' entries 0 through giMonCount and sets the selected index, which raises SelectedIndexChanged to
' copy that monitor's values into the controls. The form height captured at load is used to
' restore or shrink the form for each monitor. Menu items export, scrub, email support, show About
' and report the log path.
Imports System.Environment 'For SYSTEM PATH search
Imports Ionic.Zip 'For Zip, stored in MIR Installation directory

Public Class frmInterface

    Private mbLoaded As Boolean = False
    Private miOnTop As Integer
    Private miOnHeight As Integer
    Private miOKTop As Integer
    ''' <summary>
    ''' Design-time form height, captured at load so the selection handler can restore it after
    ''' shrinking the form.
    ''' </summary>
    Private miFormHeight As Integer
    Private milblResTop As Integer


    Private Sub frmInterface_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Seeds the default client; the export handler checks for this exact text to name the file
        ' after the local computer.
        cboClient.Items.Add("localhost")
        cboClient.SelectedItem = "localhost"

        ' Captured after the designer layout is applied and before any handler changes the form
        ' size.
        miOnHeight = chkOn.Height
        miOnTop = chkOn.Location.Y
        miOKTop = b_OK.Location.Y
        miFormHeight = Me.Height
        milblResTop = lblResolution.Location.Y

        mbLoaded = True

    End Sub

    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click

        AddLine("Connect has been clicked.", 1)
        GetData()

    End Sub


    Private Sub cb_Monitor_Number_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_Monitor_Number.SelectedIndexChanged

        Try

            ClearScreen()
            ' The handler's Try block catches any failure while indexing goMon or assigning its
            ' fields and logs it at level 3, so a bad record does not crash the form.
            Dim lsMon As Integer = cb_Monitor_Number.SelectedIndex

            'Copy values here.
            SetActiveMonitor(goMon(lsMon).ActiveMonitor)
            ' ClearScreen has already emptied these boxes, so a field the record leaves blank
            ' shows as empty rather than keeping the previous monitor's value.
            txtPNPID.Text = goMon(lsMon).PNPID
            tb_Year.Text = goMon(lsMon).Year
            tb_Week.Text = goMon(lsMon).Week
            tb_ManufactureID.Text = goMon(lsMon).ManufactureID
            tb_SerialNumber.Text = goMon(lsMon).Serial_Number
            tb_DeviceID.Text = goMon(lsMon).DeviceID
            tb_Model.Text = goMon(lsMon).Model
            tb_EDIDVersion.Text = goMon(lsMon).EDIDVer
            tbHorizontal.Text = goMon(lsMon).MaxHoriz
            tbVertical.Text = goMon(lsMon).MaxVert
            tbCMDiag.Text = goMon(lsMon).MaxDiag
            tbInchHor.Text = goMon(lsMon).MaxInchHoriz
            tbInchVert.Text = goMon(lsMon).MaxInchVert
            tbInchDiag.Text = goMon(lsMon).MaxInchDiag

            ' The power flags are held as text, so only the exact string "True" checks a box;
            ' "False", empty or any other value leaves it unchecked.
            If goMon(lsMon).LowPower = "True" Then chkLowPower.Checked = True Else chkLowPower.Checked = False
            If goMon(lsMon).Standby = "True" Then chkStandby.Checked = True Else chkStandby.Checked = False
            If goMon(lsMon).Suspend = "True" Then chkSuspend.Checked = True Else chkSuspend.Checked = False
            If goMon(lsMon).IsOn = "True" Then chkOn.Checked = True Else chkOn.Checked = False

            tb_CalcSerial.Text = goMon(lsMon).Alt_SN1
            txtHorizRes.Text = goMon(lsMon).HorizontalResolution
            txtVertRes.Text = goMon(lsMon).VerticalResolution
            ' Only one button of each pair is set here; ClearScreen cleared both beforehand, so
            ' the other stays unchecked.
            If goMon(lsMon).Analog = "True" Then btnAnalog.Checked = True Else btnDigital.Checked = True
            ' A CalculatedSerial of "1" selects the calculated-serial option; any other value
            ' selects the default serial.
            If goMon(lsMon).CalculatedSerial = "1" Then rbtnCalc.Checked = True Else rbtnDefault.Checked = True

            txtAspect.Text = goMon(lsMon).AspectRatio
            txtResAcro.Text = goMon(lsMon).ResAcronym

            txtCurrentHorRes.Text = goMon(lsMon).CurResX
            txtCurrVertRes.Text = goMon(lsMon).CurResY
            txtCurrHorPos.Text = goMon(lsMon).CurPosX
            txtCurrVertPos.Text = goMon(lsMon).CurPosY

            txtVideoConnection.Text = goMon(lsMon).VideoConnection

            If goMon(lsMon).PrimaryMonitor = True Then
                chkPrimary.Checked = True
            Else
                chkPrimary.Checked = False
            End If
            If goMon(lsMon).ClonedMonitor = True Then
                chkCloned.Checked = True
                chkStandAlone.Checked = False
            Else
                chkCloned.Checked = False
                chkStandAlone.Checked = True
            End If
            ' An empty current horizontal resolution hides the current-settings panel and shrinks
            ' the form to 84% of its design height, for example 600 becomes CInt(504.0) = 504.
            If txtCurrentHorRes.Text <> "" Then

                Me.Height = miFormHeight
                Panel3.Visible = True
                Label16.Visible = True
                txtVideoConnection.Visible = True

            Else
                Me.Height = CInt(miFormHeight * 0.84)
                Panel3.Visible = False
                Label16.Visible = False
                txtVideoConnection.Visible = False

            End If

            ' A virtual monitor is recognised only by this literal manufacturer text.
            If tb_ManufactureID.Text = "(Virtual Monitor)" Then
                optVirtual.Checked = True
            Else
                optVirtual.Checked = False
            End If

            txtVersion.Text = goMon(lsMon).Version

        Catch ex As Exception
            AddLine("Error Handle Triggered in frmDisplay.cb_Monitor_Number.SelectIndexChanged: " & ex.Message, 3)
        End Try

    End Sub

    Private Sub b_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_OK.Click

        AddLine("MIR has been completed.", 1)
        ' Ends the whole application, closing every open form, not just this one.
        Application.Exit()

    End Sub

    Private Sub ScrubRegistryDisplayToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScrubRegistryDisplayToolStripMenuItem.Click

        Scrub()

    End Sub

    Private Sub ExportDisplayDataToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportDisplayDataToolStripMenuItem.Click

        ' Builds the suggested file name, for example WS1_MIR_Export for local computer WS1. If
        ' the dialog is cancelled, gsExportedFileName keeps this suggestion and no export runs.
        If gsClient = "localhost" Then
            gsExportedFileName = My.Computer.Name & "_MIR_Export"
        Else
            gsExportedFileName = gsClient & "_MIR_Export"
        End If
        SaveFileDialog1.OverwritePrompt = True
        SaveFileDialog1.FileName = gsExportedFileName


        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then

            gsExportedFileName = SaveFileDialog1.FileName

            ExportDisplayKey()

        End If

    End Sub

    Private Sub TroubleshootToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TroubleshootToolStripMenuItem.Click

        SendSupportEmail()

    End Sub

    Private Sub AboutMonitorInformationReportingToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutMonitorInformationReportingToolStripMenuItem.Click

        frmAbout.Show()

    End Sub

    Private Sub GetData()

        'Clears screen.
        ClearScreen()

        ' Uses the combo text, so a typed name is accepted even when it is not in the list.
        gsClient = cboClient.Text

        AddToList()

        AddLine("Searching for: " & gsClient, 1)

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor


        ' -1 means no monitors; the final log line adds one, so -1 is reported as a count of 0.
        giMonCount = -1
        ReadWMI()

        AddDataToForm()

        SetInitialValues()
        Me.Cursor = System.Windows.Forms.Cursors.Default

        AddLine("Monitor Count: " & (giMonCount + 1).ToString(), 1)

    End Sub

    ''' <summary>
    ''' chkOn, chkStandAlone, optVirtual and txtVersion are not reset here; the selection handler
    ''' assigns each of them on every selection.
    ''' </summary>
    Public Sub ClearScreen()

        btnActiveFalse.Checked = False
        btnActiveTrue.Checked = False
        btnMarkedTrue.Checked = False
        chkLowPower.Checked = False
        chkStandby.Checked = False
        chkSuspend.Checked = False
        tb_CalcSerial.Text = ""
        rbtnCalc.Checked = False
        rbtnDefault.Checked = False

        txtHorizRes.Text = ""
        txtVertRes.Text = ""
        txtAspect.Text = ""
        txtCurrentHorRes.Text = ""
        txtCurrHorPos.Text = ""
        txtCurrVertPos.Text = ""
        txtCurrVertRes.Text = ""
        txtResAcro.Text = ""
        txtVideoConnection.Text = ""


        txtPNPID.Text = ""
        tb_Year.Text = ""
        tb_Week.Text = ""
        tb_ManufactureID.Text = ""
        tb_SerialNumber.Text = ""
        tb_DeviceID.Text = ""
        tb_Model.Text = ""
        tb_EDIDVersion.Text = ""
        tbHorizontal.Text = ""
        tbVertical.Text = ""
        tbCMDiag.Text = ""
        tbInchHor.Text = ""
        tbInchVert.Text = ""
        tbInchDiag.Text = ""

        chkLowPower.Checked = False
        chkStandby.Checked = False
        chkSuspend.Checked = False
        tb_CalcSerial.Text = ""
        txtHorizRes.Text = ""
        txtVertRes.Text = ""

        btnDigital.Checked = False
        btnAnalog.Checked = False
        rbtnDefault.Checked = False

        chkCloned.Checked = False
        chkPrimary.Checked = False

    End Sub

    ''' <summary>
    ''' Adds the client name to the combo list once. The comparison between the Object item and the
    ''' string is late bound, so under the default binary comparison names that differ only in case
    ''' are added as separate entries.
    ''' </summary>
    Private Sub AddToList()

        'gsClient is the currently active connection.
        Dim mbFound As Boolean = False
        Dim lsClient As Object

        For Each lsClient In cboClient.Items
            If lsClient = gsClient Then
                mbFound = True
                Exit For
            End If

        Next

        If Not mbFound Then
            cboClient.Items.Add(gsClient)
        End If

    End Sub

    ''' <summary>
    ''' An unrecognised value checks none of the three buttons, and they stay cleared from
    ''' ClearScreen.
    ''' </summary>
    Private Sub SetActiveMonitor(ByVal sValue As String)

        Select Case sValue

            Case "Active"
                btnActiveTrue.Checked = True

            Case "Marked Active"
                btnMarkedTrue.Checked = True

            Case "Non-Active"
                btnActiveFalse.Checked = True

        End Select

    End Sub

    ''' <summary>
    ''' Picks the monitor shown first. An active primary monitor wins; otherwise the first active
    ''' monitor is used; with none active the index stays -1. Example: entries Non-Active, Active,
    ''' Active+Primary give m = 1 and then 2. A later active primary always replaces an earlier
    ''' choice.
    ''' </summary>
    Private Sub AddDataToForm()

        Dim l As Integer
        Dim m As Integer = -1

        AddLine("Adding Data to Form", 1)

        cb_Monitor_Number.Items.Clear()

        ' With giMonCount at -1 the loop body never runs and the list stays empty.
        For l = 0 To giMonCount
            cb_Monitor_Number.Items.Add(goMon(l).ES_MonitorName)

            'SelectIndex
            If goMon(l).ActiveMonitor = "Active" Then
                If goMon(l).PrimaryMonitor Then
                    m = l
                Else
                    If m = -1 Then
                        m = l   'l is from For loop
                    End If
                End If

            End If
        Next
        ' Changing the index raises SelectedIndexChanged, which fills the fields for monitor m.
        cb_Monitor_Number.SelectedIndex = m

    End Sub

    Private Sub LogFileLocationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LogFileLocationToolStripMenuItem.Click

        ' Shows the path held in gsLogFileName.
        MsgBox("The MIR Interface log is located: " & gsLogFileName)

    End Sub


End Class
