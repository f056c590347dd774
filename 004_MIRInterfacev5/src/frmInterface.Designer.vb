<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInterface
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInterface))
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ScrubRegistryDisplayToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportDisplayDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TroubleshootToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutMonitorInformationReportingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cboClient = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LogFileLocationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnActiveTrue = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnAnalog = New System.Windows.Forms.RadioButton()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.btnDigital = New System.Windows.Forms.RadioButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnMarkedTrue = New System.Windows.Forms.RadioButton()
        Me.btnActiveFalse = New System.Windows.Forms.RadioButton()
        Me.txtVertRes = New System.Windows.Forms.TextBox()
        Me.txtHorizRes = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.txtPNPID = New System.Windows.Forms.TextBox()
        Me.rbtnDefault = New System.Windows.Forms.RadioButton()
        Me.rbtnCalc = New System.Windows.Forms.RadioButton()
        Me.chkLowPower = New System.Windows.Forms.CheckBox()
        Me.chkSuspend = New System.Windows.Forms.CheckBox()
        Me.chkStandby = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.tb_CalcSerial = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tbInchDiag = New System.Windows.Forms.TextBox()
        Me.tbCMDiag = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbInchVert = New System.Windows.Forms.TextBox()
        Me.tbInchHor = New System.Windows.Forms.TextBox()
        Me.lblCM = New System.Windows.Forms.Label()
        Me.tbVertical = New System.Windows.Forms.TextBox()
        Me.tbHorizontal = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.lblVertical = New System.Windows.Forms.Label()
        Me.lblScreen = New System.Windows.Forms.Label()
        Me.tb_EDIDVersion = New System.Windows.Forms.TextBox()
        Me.Lbl_version = New System.Windows.Forms.Label()
        Me.lblWeek = New System.Windows.Forms.Label()
        Me.tb_Week = New System.Windows.Forms.TextBox()
        Me.lblYear = New System.Windows.Forms.Label()
        Me.b_OK = New System.Windows.Forms.Button()
        Me.tb_SerialNumber = New System.Windows.Forms.TextBox()
        Me.lbl_SerialNumber = New System.Windows.Forms.Label()
        Me.tb_Year = New System.Windows.Forms.TextBox()
        Me.lbl_ManufactureDate = New System.Windows.Forms.Label()
        Me.tb_Model = New System.Windows.Forms.TextBox()
        Me.lbl_Model = New System.Windows.Forms.Label()
        Me.tb_ManufactureID = New System.Windows.Forms.TextBox()
        Me.lblManufactureID = New System.Windows.Forms.Label()
        Me.tb_DeviceID = New System.Windows.Forms.TextBox()
        Me.lbl_DeviceID = New System.Windows.Forms.Label()
        Me.cb_Monitor_Number = New System.Windows.Forms.ComboBox()
        Me.lblMonitor_num = New System.Windows.Forms.Label()
        Me.MenuStrip2 = New System.Windows.Forms.MenuStrip()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtAspect = New System.Windows.Forms.TextBox()
        Me.txtResAcro = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtCurrVertPos = New System.Windows.Forms.TextBox()
        Me.txtCurrHorPos = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtCurrVertRes = New System.Windows.Forms.TextBox()
        Me.txtCurrentHorRes = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtVideoConnection = New System.Windows.Forms.TextBox()
        Me.chkCloned = New System.Windows.Forms.CheckBox()
        Me.chkPrimary = New System.Windows.Forms.CheckBox()
        Me.lblResolution = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txtVersion = New System.Windows.Forms.TextBox()
        Me.chkOn = New System.Windows.Forms.CheckBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.chkStandAlone = New System.Windows.Forms.CheckBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.optVirtual = New System.Windows.Forms.RadioButton()
        Me.Panel4 = New System.Windows.Forms.Panel()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.MenuStrip2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolsToolStripMenuItem
        '
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ScrubRegistryDisplayToolStripMenuItem, Me.ExportDisplayDataToolStripMenuItem, Me.TroubleshootToolStripMenuItem})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsToolStripMenuItem.Size = New System.Drawing.Size(46, 20)
        Me.ToolsToolStripMenuItem.Text = "Tools"
        '
        'ScrubRegistryDisplayToolStripMenuItem
        '
        Me.ScrubRegistryDisplayToolStripMenuItem.Name = "ScrubRegistryDisplayToolStripMenuItem"
        Me.ScrubRegistryDisplayToolStripMenuItem.Size = New System.Drawing.Size(176, 22)
        Me.ScrubRegistryDisplayToolStripMenuItem.Text = "Scrub Display Data"
        '
        'ExportDisplayDataToolStripMenuItem
        '
        Me.ExportDisplayDataToolStripMenuItem.Name = "ExportDisplayDataToolStripMenuItem"
        Me.ExportDisplayDataToolStripMenuItem.Size = New System.Drawing.Size(176, 22)
        Me.ExportDisplayDataToolStripMenuItem.Text = "Export Display Data"
        '
        'TroubleshootToolStripMenuItem
        '
        Me.TroubleshootToolStripMenuItem.Name = "TroubleshootToolStripMenuItem"
        Me.TroubleshootToolStripMenuItem.Size = New System.Drawing.Size(176, 22)
        Me.TroubleshootToolStripMenuItem.Text = "Troubleshoot"
        Me.TroubleshootToolStripMenuItem.Visible = False
        '
        'AboutMonitorInformationReportingToolStripMenuItem
        '
        Me.AboutMonitorInformationReportingToolStripMenuItem.Name = "AboutMonitorInformationReportingToolStripMenuItem"
        Me.AboutMonitorInformationReportingToolStripMenuItem.Size = New System.Drawing.Size(274, 22)
        Me.AboutMonitorInformationReportingToolStripMenuItem.Text = "About Monitor Information Reporting"
        '
        'cboClient
        '
        Me.cboClient.FormattingEnabled = True
        Me.cboClient.Location = New System.Drawing.Point(112, 40)
        Me.cboClient.Name = "cboClient"
        Me.cboClient.Size = New System.Drawing.Size(169, 21)
        Me.cboClient.Sorted = True
        Me.cboClient.TabIndex = 309
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(47, 40)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(56, 18)
        Me.Label9.TabIndex = 307
        Me.Label9.Text = "Client:"
        '
        'btnConnect
        '
        Me.btnConnect.Location = New System.Drawing.Point(287, 40)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(102, 21)
        Me.btnConnect.TabIndex = 308
        Me.btnConnect.Text = "Connect"
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AboutMonitorInformationReportingToolStripMenuItem, Me.LogFileLocationToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'LogFileLocationToolStripMenuItem
        '
        Me.LogFileLocationToolStripMenuItem.Name = "LogFileLocationToolStripMenuItem"
        Me.LogFileLocationToolStripMenuItem.Size = New System.Drawing.Size(274, 22)
        Me.LogFileLocationToolStripMenuItem.Text = "Log File Location"
        '
        'btnActiveTrue
        '
        Me.btnActiveTrue.AutoSize = True
        Me.btnActiveTrue.Location = New System.Drawing.Point(11, 24)
        Me.btnActiveTrue.Name = "btnActiveTrue"
        Me.btnActiveTrue.Size = New System.Drawing.Size(55, 17)
        Me.btnActiveTrue.TabIndex = 98
        Me.btnActiveTrue.TabStop = True
        Me.btnActiveTrue.Text = "Active"
        Me.btnActiveTrue.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(8, 4)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(75, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Active Monitor"
        '
        'btnAnalog
        '
        Me.btnAnalog.AutoSize = True
        Me.btnAnalog.Location = New System.Drawing.Point(11, 49)
        Me.btnAnalog.Name = "btnAnalog"
        Me.btnAnalog.Size = New System.Drawing.Size(58, 17)
        Me.btnAnalog.TabIndex = 99
        Me.btnAnalog.TabStop = True
        Me.btnAnalog.Text = "Analog"
        Me.btnAnalog.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(637, 40)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(104, 53)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 306
        Me.PictureBox1.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnAnalog)
        Me.Panel2.Controls.Add(Me.Label8)
        Me.Panel2.Controls.Add(Me.btnDigital)
        Me.Panel2.Location = New System.Drawing.Point(170, 280)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(108, 77)
        Me.Panel2.TabIndex = 305
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(8, 6)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(61, 13)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "Video Input"
        '
        'btnDigital
        '
        Me.btnDigital.AutoSize = True
        Me.btnDigital.Location = New System.Drawing.Point(11, 26)
        Me.btnDigital.Name = "btnDigital"
        Me.btnDigital.Size = New System.Drawing.Size(54, 17)
        Me.btnDigital.TabIndex = 98
        Me.btnDigital.TabStop = True
        Me.btnDigital.Text = "Digital"
        Me.btnDigital.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnMarkedTrue)
        Me.Panel1.Controls.Add(Me.btnActiveFalse)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.btnActiveTrue)
        Me.Panel1.Location = New System.Drawing.Point(22, 280)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(132, 104)
        Me.Panel1.TabIndex = 304
        '
        'btnMarkedTrue
        '
        Me.btnMarkedTrue.AutoSize = True
        Me.btnMarkedTrue.Location = New System.Drawing.Point(11, 47)
        Me.btnMarkedTrue.Name = "btnMarkedTrue"
        Me.btnMarkedTrue.Size = New System.Drawing.Size(94, 17)
        Me.btnMarkedTrue.TabIndex = 99
        Me.btnMarkedTrue.TabStop = True
        Me.btnMarkedTrue.Text = "Marked Active"
        Me.btnMarkedTrue.UseVisualStyleBackColor = True
        '
        'btnActiveFalse
        '
        Me.btnActiveFalse.AutoSize = True
        Me.btnActiveFalse.Location = New System.Drawing.Point(11, 70)
        Me.btnActiveFalse.Name = "btnActiveFalse"
        Me.btnActiveFalse.Size = New System.Drawing.Size(78, 17)
        Me.btnActiveFalse.TabIndex = 100
        Me.btnActiveFalse.TabStop = True
        Me.btnActiveFalse.Text = "Non-Active"
        Me.btnActiveFalse.UseVisualStyleBackColor = True
        '
        'txtVertRes
        '
        Me.txtVertRes.Location = New System.Drawing.Point(445, 263)
        Me.txtVertRes.MaxLength = 4
        Me.txtVertRes.Name = "txtVertRes"
        Me.txtVertRes.ReadOnly = True
        Me.txtVertRes.Size = New System.Drawing.Size(48, 20)
        Me.txtVertRes.TabIndex = 303
        '
        'txtHorizRes
        '
        Me.txtHorizRes.Location = New System.Drawing.Point(382, 263)
        Me.txtHorizRes.MaxLength = 4
        Me.txtHorizRes.Name = "txtHorizRes"
        Me.txtHorizRes.ReadOnly = True
        Me.txtHorizRes.Size = New System.Drawing.Size(48, 20)
        Me.txtHorizRes.TabIndex = 302
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(274, 266)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(98, 13)
        Me.Label7.TabIndex = 301
        Me.Label7.Text = "Native Pixel Format"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPNPID
        '
        Me.txtPNPID.Location = New System.Drawing.Point(382, 86)
        Me.txtPNPID.Name = "txtPNPID"
        Me.txtPNPID.ReadOnly = True
        Me.txtPNPID.Size = New System.Drawing.Size(242, 20)
        Me.txtPNPID.TabIndex = 300
        '
        'rbtnDefault
        '
        Me.rbtnDefault.AutoSize = True
        Me.rbtnDefault.BackColor = System.Drawing.Color.Transparent
        Me.rbtnDefault.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtnDefault.Location = New System.Drawing.Point(201, 235)
        Me.rbtnDefault.Name = "rbtnDefault"
        Me.rbtnDefault.Size = New System.Drawing.Size(64, 19)
        Me.rbtnDefault.TabIndex = 299
        Me.rbtnDefault.TabStop = True
        Me.rbtnDefault.Text = "Default"
        Me.rbtnDefault.UseVisualStyleBackColor = False
        '
        'rbtnCalc
        '
        Me.rbtnCalc.AutoSize = True
        Me.rbtnCalc.BackColor = System.Drawing.Color.Transparent
        Me.rbtnCalc.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtnCalc.Location = New System.Drawing.Point(114, 235)
        Me.rbtnCalc.Name = "rbtnCalc"
        Me.rbtnCalc.Size = New System.Drawing.Size(83, 19)
        Me.rbtnCalc.TabIndex = 298
        Me.rbtnCalc.TabStop = True
        Me.rbtnCalc.Text = "Calculated"
        Me.rbtnCalc.UseVisualStyleBackColor = False
        '
        'chkLowPower
        '
        Me.chkLowPower.AutoSize = True
        Me.chkLowPower.BackColor = System.Drawing.Color.Transparent
        Me.chkLowPower.Location = New System.Drawing.Point(382, 417)
        Me.chkLowPower.Name = "chkLowPower"
        Me.chkLowPower.Size = New System.Drawing.Size(129, 17)
        Me.chkLowPower.TabIndex = 264
        Me.chkLowPower.Text = "Active-off/Low Power"
        Me.chkLowPower.UseVisualStyleBackColor = False
        '
        'chkSuspend
        '
        Me.chkSuspend.AutoSize = True
        Me.chkSuspend.BackColor = System.Drawing.Color.Transparent
        Me.chkSuspend.Location = New System.Drawing.Point(382, 395)
        Me.chkSuspend.Name = "chkSuspend"
        Me.chkSuspend.Size = New System.Drawing.Size(68, 17)
        Me.chkSuspend.TabIndex = 263
        Me.chkSuspend.Text = "Suspend"
        Me.chkSuspend.UseVisualStyleBackColor = False
        '
        'chkStandby
        '
        Me.chkStandby.AutoSize = True
        Me.chkStandby.BackColor = System.Drawing.Color.Transparent
        Me.chkStandby.Location = New System.Drawing.Point(382, 371)
        Me.chkStandby.Name = "chkStandby"
        Me.chkStandby.Size = New System.Drawing.Size(65, 17)
        Me.chkStandby.TabIndex = 262
        Me.chkStandby.Text = "Standby"
        Me.chkStandby.UseVisualStyleBackColor = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(19, 207)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(86, 13)
        Me.Label4.TabIndex = 297
        Me.Label4.Text = "Calculated Serial"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(379, 329)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(141, 13)
        Me.Label5.TabIndex = 261
        Me.Label5.Text = "Power Management Options"
        '
        'tb_CalcSerial
        '
        Me.tb_CalcSerial.Location = New System.Drawing.Point(112, 204)
        Me.tb_CalcSerial.Name = "tb_CalcSerial"
        Me.tb_CalcSerial.ReadOnly = True
        Me.tb_CalcSerial.Size = New System.Drawing.Size(147, 20)
        Me.tb_CalcSerial.TabIndex = 296
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(330, 88)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(40, 13)
        Me.Label2.TabIndex = 295
        Me.Label2.Text = "PNPID"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'tbInchDiag
        '
        Me.tbInchDiag.Location = New System.Drawing.Point(507, 237)
        Me.tbInchDiag.MaxLength = 4
        Me.tbInchDiag.Name = "tbInchDiag"
        Me.tbInchDiag.ReadOnly = True
        Me.tbInchDiag.Size = New System.Drawing.Size(48, 20)
        Me.tbInchDiag.TabIndex = 294
        '
        'tbCMDiag
        '
        Me.tbCMDiag.Location = New System.Drawing.Point(507, 211)
        Me.tbCMDiag.MaxLength = 4
        Me.tbCMDiag.Name = "tbCMDiag"
        Me.tbCMDiag.ReadOnly = True
        Me.tbCMDiag.Size = New System.Drawing.Size(48, 20)
        Me.tbCMDiag.TabIndex = 293
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(335, 240)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(43, 15)
        Me.Label1.TabIndex = 291
        Me.Label1.Text = "Inches"
        '
        'tbInchVert
        '
        Me.tbInchVert.Location = New System.Drawing.Point(445, 237)
        Me.tbInchVert.MaxLength = 4
        Me.tbInchVert.Name = "tbInchVert"
        Me.tbInchVert.ReadOnly = True
        Me.tbInchVert.Size = New System.Drawing.Size(48, 20)
        Me.tbInchVert.TabIndex = 290
        '
        'tbInchHor
        '
        Me.tbInchHor.Location = New System.Drawing.Point(382, 237)
        Me.tbInchHor.MaxLength = 4
        Me.tbInchHor.Name = "tbInchHor"
        Me.tbInchHor.ReadOnly = True
        Me.tbInchHor.Size = New System.Drawing.Size(48, 20)
        Me.tbInchHor.TabIndex = 289
        '
        'lblCM
        '
        Me.lblCM.AutoSize = True
        Me.lblCM.BackColor = System.Drawing.Color.Transparent
        Me.lblCM.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCM.Location = New System.Drawing.Point(354, 214)
        Me.lblCM.Name = "lblCM"
        Me.lblCM.Size = New System.Drawing.Size(24, 15)
        Me.lblCM.TabIndex = 288
        Me.lblCM.Text = "cm"
        '
        'tbVertical
        '
        Me.tbVertical.Location = New System.Drawing.Point(445, 211)
        Me.tbVertical.Name = "tbVertical"
        Me.tbVertical.ReadOnly = True
        Me.tbVertical.Size = New System.Drawing.Size(48, 20)
        Me.tbVertical.TabIndex = 287
        '
        'tbHorizontal
        '
        Me.tbHorizontal.Location = New System.Drawing.Point(382, 211)
        Me.tbHorizontal.Name = "tbHorizontal"
        Me.tbHorizontal.ReadOnly = True
        Me.tbHorizontal.Size = New System.Drawing.Size(48, 20)
        Me.tbHorizontal.TabIndex = 286
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(454, 455)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(54, 13)
        Me.Label12.TabIndex = 284
        Me.Label12.Text = "Horizontal"
        '
        'lblVertical
        '
        Me.lblVertical.AutoSize = True
        Me.lblVertical.BackColor = System.Drawing.Color.Transparent
        Me.lblVertical.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVertical.Location = New System.Drawing.Point(523, 455)
        Me.lblVertical.Name = "lblVertical"
        Me.lblVertical.Size = New System.Drawing.Size(42, 13)
        Me.lblVertical.TabIndex = 285
        Me.lblVertical.Text = "Vertical"
        '
        'lblScreen
        '
        Me.lblScreen.AutoSize = True
        Me.lblScreen.BackColor = System.Drawing.Color.Transparent
        Me.lblScreen.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblScreen.Location = New System.Drawing.Point(307, 191)
        Me.lblScreen.Name = "lblScreen"
        Me.lblScreen.Size = New System.Drawing.Size(64, 13)
        Me.lblScreen.TabIndex = 283
        Me.lblScreen.Text = "Screen Size"
        '
        'tb_EDIDVersion
        '
        Me.tb_EDIDVersion.Location = New System.Drawing.Point(382, 145)
        Me.tb_EDIDVersion.Name = "tb_EDIDVersion"
        Me.tb_EDIDVersion.ReadOnly = True
        Me.tb_EDIDVersion.Size = New System.Drawing.Size(100, 20)
        Me.tb_EDIDVersion.TabIndex = 282
        '
        'Lbl_version
        '
        Me.Lbl_version.AutoSize = True
        Me.Lbl_version.Location = New System.Drawing.Point(299, 148)
        Me.Lbl_version.Name = "Lbl_version"
        Me.Lbl_version.Size = New System.Drawing.Size(71, 13)
        Me.Lbl_version.TabIndex = 281
        Me.Lbl_version.Text = "EDID Version"
        Me.Lbl_version.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'lblWeek
        '
        Me.lblWeek.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWeek.Location = New System.Drawing.Point(648, 214)
        Me.lblWeek.Name = "lblWeek"
        Me.lblWeek.Size = New System.Drawing.Size(54, 15)
        Me.lblWeek.TabIndex = 280
        Me.lblWeek.Text = "Week"
        '
        'tb_Week
        '
        Me.tb_Week.Location = New System.Drawing.Point(647, 236)
        Me.tb_Week.Name = "tb_Week"
        Me.tb_Week.ReadOnly = True
        Me.tb_Week.Size = New System.Drawing.Size(39, 20)
        Me.tb_Week.TabIndex = 279
        '
        'lblYear
        '
        Me.lblYear.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblYear.Location = New System.Drawing.Point(598, 214)
        Me.lblYear.Name = "lblYear"
        Me.lblYear.Size = New System.Drawing.Size(42, 15)
        Me.lblYear.TabIndex = 278
        Me.lblYear.Text = "Year"
        '
        'b_OK
        '
        Me.b_OK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.b_OK.Location = New System.Drawing.Point(637, 498)
        Me.b_OK.Name = "b_OK"
        Me.b_OK.Size = New System.Drawing.Size(75, 23)
        Me.b_OK.TabIndex = 277
        Me.b_OK.Text = "OK"
        Me.b_OK.UseVisualStyleBackColor = True
        '
        'tb_SerialNumber
        '
        Me.tb_SerialNumber.Location = New System.Drawing.Point(112, 174)
        Me.tb_SerialNumber.Name = "tb_SerialNumber"
        Me.tb_SerialNumber.ReadOnly = True
        Me.tb_SerialNumber.Size = New System.Drawing.Size(100, 20)
        Me.tb_SerialNumber.TabIndex = 276
        '
        'lbl_SerialNumber
        '
        Me.lbl_SerialNumber.AutoSize = True
        Me.lbl_SerialNumber.Location = New System.Drawing.Point(31, 177)
        Me.lbl_SerialNumber.Name = "lbl_SerialNumber"
        Me.lbl_SerialNumber.Size = New System.Drawing.Size(73, 13)
        Me.lbl_SerialNumber.TabIndex = 275
        Me.lbl_SerialNumber.Text = "Serial Number"
        '
        'tb_Year
        '
        Me.tb_Year.Location = New System.Drawing.Point(597, 236)
        Me.tb_Year.Name = "tb_Year"
        Me.tb_Year.ReadOnly = True
        Me.tb_Year.Size = New System.Drawing.Size(39, 20)
        Me.tb_Year.TabIndex = 274
        '
        'lbl_ManufactureDate
        '
        Me.lbl_ManufactureDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_ManufactureDate.Location = New System.Drawing.Point(592, 189)
        Me.lbl_ManufactureDate.Name = "lbl_ManufactureDate"
        Me.lbl_ManufactureDate.Size = New System.Drawing.Size(104, 15)
        Me.lbl_ManufactureDate.TabIndex = 273
        Me.lbl_ManufactureDate.Text = "Manufactured Date"
        '
        'tb_Model
        '
        Me.tb_Model.Location = New System.Drawing.Point(112, 145)
        Me.tb_Model.Name = "tb_Model"
        Me.tb_Model.ReadOnly = True
        Me.tb_Model.Size = New System.Drawing.Size(100, 20)
        Me.tb_Model.TabIndex = 272
        '
        'lbl_Model
        '
        Me.lbl_Model.AutoSize = True
        Me.lbl_Model.Location = New System.Drawing.Point(67, 148)
        Me.lbl_Model.Name = "lbl_Model"
        Me.lbl_Model.Size = New System.Drawing.Size(36, 13)
        Me.lbl_Model.TabIndex = 271
        Me.lbl_Model.Text = "Model"
        '
        'tb_ManufactureID
        '
        Me.tb_ManufactureID.Location = New System.Drawing.Point(112, 115)
        Me.tb_ManufactureID.Name = "tb_ManufactureID"
        Me.tb_ManufactureID.ReadOnly = True
        Me.tb_ManufactureID.Size = New System.Drawing.Size(139, 20)
        Me.tb_ManufactureID.TabIndex = 268
        '
        'lblManufactureID
        '
        Me.lblManufactureID.AutoSize = True
        Me.lblManufactureID.Location = New System.Drawing.Point(34, 117)
        Me.lblManufactureID.Name = "lblManufactureID"
        Me.lblManufactureID.Size = New System.Drawing.Size(70, 13)
        Me.lblManufactureID.TabIndex = 267
        Me.lblManufactureID.Text = "Manufacturer"
        Me.lblManufactureID.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'tb_DeviceID
        '
        Me.tb_DeviceID.Location = New System.Drawing.Point(382, 117)
        Me.tb_DeviceID.Name = "tb_DeviceID"
        Me.tb_DeviceID.ReadOnly = True
        Me.tb_DeviceID.Size = New System.Drawing.Size(100, 20)
        Me.tb_DeviceID.TabIndex = 270
        '
        'lbl_DeviceID
        '
        Me.lbl_DeviceID.AutoSize = True
        Me.lbl_DeviceID.Location = New System.Drawing.Point(316, 120)
        Me.lbl_DeviceID.Name = "lbl_DeviceID"
        Me.lbl_DeviceID.Size = New System.Drawing.Size(55, 13)
        Me.lbl_DeviceID.TabIndex = 269
        Me.lbl_DeviceID.Text = "Device ID"
        Me.lbl_DeviceID.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'cb_Monitor_Number
        '
        Me.cb_Monitor_Number.AllowDrop = True
        Me.cb_Monitor_Number.FormattingEnabled = True
        Me.cb_Monitor_Number.Location = New System.Drawing.Point(112, 83)
        Me.cb_Monitor_Number.Name = "cb_Monitor_Number"
        Me.cb_Monitor_Number.Size = New System.Drawing.Size(114, 21)
        Me.cb_Monitor_Number.TabIndex = 266
        '
        'lblMonitor_num
        '
        Me.lblMonitor_num.AutoSize = True
        Me.lblMonitor_num.Location = New System.Drawing.Point(61, 86)
        Me.lblMonitor_num.Name = "lblMonitor_num"
        Me.lblMonitor_num.Size = New System.Drawing.Size(42, 13)
        Me.lblMonitor_num.TabIndex = 265
        Me.lblMonitor_num.Text = "Monitor"
        '
        'MenuStrip2
        '
        Me.MenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolsToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip2.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip2.Name = "MenuStrip2"
        Me.MenuStrip2.Size = New System.Drawing.Size(744, 24)
        Me.MenuStrip2.TabIndex = 310
        Me.MenuStrip2.Text = "MenuStrip2"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(308, 291)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(68, 13)
        Me.Label6.TabIndex = 311
        Me.Label6.Text = "Aspect Ratio"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtAspect
        '
        Me.txtAspect.Location = New System.Drawing.Point(382, 289)
        Me.txtAspect.MaxLength = 4
        Me.txtAspect.Name = "txtAspect"
        Me.txtAspect.ReadOnly = True
        Me.txtAspect.Size = New System.Drawing.Size(48, 20)
        Me.txtAspect.TabIndex = 312
        '
        'txtResAcro
        '
        Me.txtResAcro.Location = New System.Drawing.Point(551, 289)
        Me.txtResAcro.MaxLength = 4
        Me.txtResAcro.Name = "txtResAcro"
        Me.txtResAcro.ReadOnly = True
        Me.txtResAcro.Size = New System.Drawing.Size(124, 20)
        Me.txtResAcro.TabIndex = 313
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Location = New System.Drawing.Point(444, 292)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(101, 13)
        Me.Label10.TabIndex = 314
        Me.Label10.Text = "Resolution Acronym"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label11.Location = New System.Drawing.Point(369, 503)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(81, 13)
        Me.Label11.TabIndex = 322
        Me.Label11.Text = "Current Position"
        '
        'txtCurrVertPos
        '
        Me.txtCurrVertPos.Location = New System.Drawing.Point(517, 500)
        Me.txtCurrVertPos.MaxLength = 4
        Me.txtCurrVertPos.Name = "txtCurrVertPos"
        Me.txtCurrVertPos.ReadOnly = True
        Me.txtCurrVertPos.Size = New System.Drawing.Size(48, 20)
        Me.txtCurrVertPos.TabIndex = 321
        '
        'txtCurrHorPos
        '
        Me.txtCurrHorPos.Location = New System.Drawing.Point(454, 500)
        Me.txtCurrHorPos.MaxLength = 4
        Me.txtCurrHorPos.Name = "txtCurrHorPos"
        Me.txtCurrHorPos.ReadOnly = True
        Me.txtCurrHorPos.Size = New System.Drawing.Size(48, 20)
        Me.txtCurrHorPos.TabIndex = 320
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label13.Location = New System.Drawing.Point(354, 478)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(94, 13)
        Me.Label13.TabIndex = 319
        Me.Label13.Text = "Current Resolution"
        '
        'txtCurrVertRes
        '
        Me.txtCurrVertRes.Location = New System.Drawing.Point(517, 474)
        Me.txtCurrVertRes.Name = "txtCurrVertRes"
        Me.txtCurrVertRes.ReadOnly = True
        Me.txtCurrVertRes.Size = New System.Drawing.Size(48, 20)
        Me.txtCurrVertRes.TabIndex = 318
        '
        'txtCurrentHorRes
        '
        Me.txtCurrentHorRes.Location = New System.Drawing.Point(454, 474)
        Me.txtCurrentHorRes.Name = "txtCurrentHorRes"
        Me.txtCurrentHorRes.ReadOnly = True
        Me.txtCurrentHorRes.Size = New System.Drawing.Size(48, 20)
        Me.txtCurrentHorRes.TabIndex = 317
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.BackColor = System.Drawing.Color.Transparent
        Me.Label16.Location = New System.Drawing.Point(170, 404)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(91, 13)
        Me.Label16.TabIndex = 324
        Me.Label16.Text = "Video Connection"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtVideoConnection
        '
        Me.txtVideoConnection.Location = New System.Drawing.Point(170, 420)
        Me.txtVideoConnection.MaxLength = 4
        Me.txtVideoConnection.Name = "txtVideoConnection"
        Me.txtVideoConnection.ReadOnly = True
        Me.txtVideoConnection.Size = New System.Drawing.Size(162, 20)
        Me.txtVideoConnection.TabIndex = 323
        '
        'chkCloned
        '
        Me.chkCloned.AutoSize = True
        Me.chkCloned.BackColor = System.Drawing.Color.Transparent
        Me.chkCloned.Location = New System.Drawing.Point(4, 34)
        Me.chkCloned.Name = "chkCloned"
        Me.chkCloned.Size = New System.Drawing.Size(97, 17)
        Me.chkCloned.TabIndex = 326
        Me.chkCloned.Text = "Cloned Monitor"
        Me.chkCloned.UseVisualStyleBackColor = False
        '
        'chkPrimary
        '
        Me.chkPrimary.AutoSize = True
        Me.chkPrimary.BackColor = System.Drawing.Color.Transparent
        Me.chkPrimary.Location = New System.Drawing.Point(4, 62)
        Me.chkPrimary.Name = "chkPrimary"
        Me.chkPrimary.Size = New System.Drawing.Size(98, 17)
        Me.chkPrimary.TabIndex = 325
        Me.chkPrimary.Text = "Primary Monitor"
        Me.chkPrimary.UseVisualStyleBackColor = False
        '
        'lblResolution
        '
        Me.lblResolution.AutoSize = True
        Me.lblResolution.BackColor = System.Drawing.Color.Transparent
        Me.lblResolution.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblResolution.Location = New System.Drawing.Point(356, 455)
        Me.lblResolution.Name = "lblResolution"
        Me.lblResolution.Size = New System.Drawing.Size(94, 13)
        Me.lblResolution.TabIndex = 327
        Me.lblResolution.Text = "Screen Resolution"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(508, 191)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(49, 13)
        Me.Label15.TabIndex = 330
        Me.Label15.Text = "Diagonal"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.BackColor = System.Drawing.Color.Transparent
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(381, 191)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(54, 13)
        Me.Label17.TabIndex = 328
        Me.Label17.Text = "Horizontal"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.BackColor = System.Drawing.Color.Transparent
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(446, 191)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(42, 13)
        Me.Label18.TabIndex = 329
        Me.Label18.Text = "Vertical"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(504, 148)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(74, 13)
        Me.Label19.TabIndex = 331
        Me.Label19.Text = "Client Version:"
        '
        'txtVersion
        '
        Me.txtVersion.Location = New System.Drawing.Point(579, 145)
        Me.txtVersion.MaxLength = 4
        Me.txtVersion.Name = "txtVersion"
        Me.txtVersion.ReadOnly = True
        Me.txtVersion.Size = New System.Drawing.Size(57, 20)
        Me.txtVersion.TabIndex = 332
        '
        'chkOn
        '
        Me.chkOn.AutoSize = True
        Me.chkOn.BackColor = System.Drawing.Color.Transparent
        Me.chkOn.Location = New System.Drawing.Point(382, 348)
        Me.chkOn.Name = "chkOn"
        Me.chkOn.Size = New System.Drawing.Size(40, 17)
        Me.chkOn.TabIndex = 333
        Me.chkOn.Text = "On"
        Me.chkOn.UseVisualStyleBackColor = False
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.chkStandAlone)
        Me.Panel3.Controls.Add(Me.Label14)
        Me.Panel3.Controls.Add(Me.chkCloned)
        Me.Panel3.Controls.Add(Me.chkPrimary)
        Me.Panel3.Location = New System.Drawing.Point(22, 398)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(132, 118)
        Me.Panel3.TabIndex = 334
        '
        'chkStandAlone
        '
        Me.chkStandAlone.AutoSize = True
        Me.chkStandAlone.BackColor = System.Drawing.Color.Transparent
        Me.chkStandAlone.Location = New System.Drawing.Point(4, 89)
        Me.chkStandAlone.Name = "chkStandAlone"
        Me.chkStandAlone.Size = New System.Drawing.Size(118, 17)
        Me.chkStandAlone.TabIndex = 335
        Me.chkStandAlone.Text = "Standalone Monitor"
        Me.chkStandAlone.UseVisualStyleBackColor = False
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(14, 10)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(82, 13)
        Me.Label14.TabIndex = 1
        Me.Label14.Text = "Display Settings"
        '
        'optVirtual
        '
        Me.optVirtual.AutoSize = True
        Me.optVirtual.Location = New System.Drawing.Point(3, 5)
        Me.optVirtual.Name = "optVirtual"
        Me.optVirtual.Size = New System.Drawing.Size(92, 17)
        Me.optVirtual.TabIndex = 335
        Me.optVirtual.TabStop = True
        Me.optVirtual.Text = "Virtual Monitor"
        Me.optVirtual.UseVisualStyleBackColor = True
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.optVirtual)
        Me.Panel4.Location = New System.Drawing.Point(170, 455)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(162, 31)
        Me.Panel4.TabIndex = 336
        '
        'frmInterface
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(744, 538)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.chkOn)
        Me.Controls.Add(Me.txtVersion)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.lblResolution)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.txtVideoConnection)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.txtCurrVertPos)
        Me.Controls.Add(Me.txtCurrHorPos)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.txtCurrVertRes)
        Me.Controls.Add(Me.txtCurrentHorRes)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.txtResAcro)
        Me.Controls.Add(Me.txtAspect)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.cboClient)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.btnConnect)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.txtVertRes)
        Me.Controls.Add(Me.txtHorizRes)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtPNPID)
        Me.Controls.Add(Me.rbtnDefault)
        Me.Controls.Add(Me.rbtnCalc)
        Me.Controls.Add(Me.chkLowPower)
        Me.Controls.Add(Me.chkSuspend)
        Me.Controls.Add(Me.chkStandby)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.tb_CalcSerial)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.tbInchDiag)
        Me.Controls.Add(Me.tbCMDiag)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tbInchVert)
        Me.Controls.Add(Me.tbInchHor)
        Me.Controls.Add(Me.lblCM)
        Me.Controls.Add(Me.tbVertical)
        Me.Controls.Add(Me.tbHorizontal)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.lblVertical)
        Me.Controls.Add(Me.lblScreen)
        Me.Controls.Add(Me.tb_EDIDVersion)
        Me.Controls.Add(Me.Lbl_version)
        Me.Controls.Add(Me.lblWeek)
        Me.Controls.Add(Me.tb_Week)
        Me.Controls.Add(Me.lblYear)
        Me.Controls.Add(Me.b_OK)
        Me.Controls.Add(Me.tb_SerialNumber)
        Me.Controls.Add(Me.lbl_SerialNumber)
        Me.Controls.Add(Me.tb_Year)
        Me.Controls.Add(Me.lbl_ManufactureDate)
        Me.Controls.Add(Me.tb_Model)
        Me.Controls.Add(Me.lbl_Model)
        Me.Controls.Add(Me.tb_ManufactureID)
        Me.Controls.Add(Me.lblManufactureID)
        Me.Controls.Add(Me.tb_DeviceID)
        Me.Controls.Add(Me.lbl_DeviceID)
        Me.Controls.Add(Me.cb_Monitor_Number)
        Me.Controls.Add(Me.lblMonitor_num)
        Me.Controls.Add(Me.MenuStrip2)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmInterface"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Monitor Information Reporting v5"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.MenuStrip2.ResumeLayout(False)
        Me.MenuStrip2.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ScrubRegistryDisplayToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportDisplayDataToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TroubleshootToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutMonitorInformationReportingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cboClient As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnActiveTrue As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnAnalog As System.Windows.Forms.RadioButton
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents btnDigital As System.Windows.Forms.RadioButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnMarkedTrue As System.Windows.Forms.RadioButton
    Friend WithEvents btnActiveFalse As System.Windows.Forms.RadioButton
    Friend WithEvents txtVertRes As System.Windows.Forms.TextBox
    Friend WithEvents txtHorizRes As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents txtPNPID As System.Windows.Forms.TextBox
    Friend WithEvents rbtnDefault As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnCalc As System.Windows.Forms.RadioButton
    Friend WithEvents chkLowPower As System.Windows.Forms.CheckBox
    Friend WithEvents chkSuspend As System.Windows.Forms.CheckBox
    Friend WithEvents chkStandby As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents tb_CalcSerial As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tbInchDiag As System.Windows.Forms.TextBox
    Friend WithEvents tbCMDiag As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbInchVert As System.Windows.Forms.TextBox
    Friend WithEvents tbInchHor As System.Windows.Forms.TextBox
    Friend WithEvents lblCM As System.Windows.Forms.Label
    Friend WithEvents tbVertical As System.Windows.Forms.TextBox
    Friend WithEvents tbHorizontal As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblVertical As System.Windows.Forms.Label
    Friend WithEvents lblScreen As System.Windows.Forms.Label
    Friend WithEvents tb_EDIDVersion As System.Windows.Forms.TextBox
    Friend WithEvents Lbl_version As System.Windows.Forms.Label
    Friend WithEvents lblWeek As System.Windows.Forms.Label
    Friend WithEvents tb_Week As System.Windows.Forms.TextBox
    Friend WithEvents lblYear As System.Windows.Forms.Label
    Friend WithEvents b_OK As System.Windows.Forms.Button
    Friend WithEvents tb_SerialNumber As System.Windows.Forms.TextBox
    Friend WithEvents lbl_SerialNumber As System.Windows.Forms.Label
    Friend WithEvents tb_Year As System.Windows.Forms.TextBox
    Friend WithEvents lbl_ManufactureDate As System.Windows.Forms.Label
    Friend WithEvents tb_Model As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Model As System.Windows.Forms.Label
    Friend WithEvents tb_ManufactureID As System.Windows.Forms.TextBox
    Friend WithEvents lblManufactureID As System.Windows.Forms.Label
    Friend WithEvents tb_DeviceID As System.Windows.Forms.TextBox
    Friend WithEvents lbl_DeviceID As System.Windows.Forms.Label
    Friend WithEvents cb_Monitor_Number As System.Windows.Forms.ComboBox
    Friend WithEvents lblMonitor_num As System.Windows.Forms.Label
    Friend WithEvents MenuStrip2 As System.Windows.Forms.MenuStrip
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtAspect As System.Windows.Forms.TextBox
    Friend WithEvents txtResAcro As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtCurrVertPos As System.Windows.Forms.TextBox
    Friend WithEvents txtCurrHorPos As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtCurrVertRes As System.Windows.Forms.TextBox
    Friend WithEvents txtCurrentHorRes As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtVideoConnection As System.Windows.Forms.TextBox
    Friend WithEvents chkCloned As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrimary As System.Windows.Forms.CheckBox
    Friend WithEvents lblResolution As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtVersion As System.Windows.Forms.TextBox
    Friend WithEvents chkOn As System.Windows.Forms.CheckBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents chkStandAlone As System.Windows.Forms.CheckBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents optVirtual As System.Windows.Forms.RadioButton
    Friend WithEvents LogFileLocationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel4 As System.Windows.Forms.Panel

End Class
