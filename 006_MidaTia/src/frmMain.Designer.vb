<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.pnl0 = New System.Windows.Forms.Panel()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.cmdCancel0 = New System.Windows.Forms.Button()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.txtKey = New System.Windows.Forms.TextBox()
        Me.lblCompany = New System.Windows.Forms.Label()
        Me.cmdNext0 = New System.Windows.Forms.Button()
        Me.pnl1 = New System.Windows.Forms.Panel()
        Me.chkTrack = New System.Windows.Forms.CheckBox()
        Me.cmdCancel1 = New System.Windows.Forms.Button()
        Me.cmdNext1 = New System.Windows.Forms.Button()
        Me.cmdBack1 = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.rtbText = New System.Windows.Forms.RichTextBox()
        Me.pnl2 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.txtSrsReader = New System.Windows.Forms.TextBox()
        Me.chkCreatePkg = New System.Windows.Forms.CheckBox()
        Me.chkNoRBAC = New System.Windows.Forms.CheckBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.chkCreateReports = New System.Windows.Forms.CheckBox()
        Me.chkEditMof = New System.Windows.Forms.CheckBox()
        Me.cmdBrowse2 = New System.Windows.Forms.Button()
        Me.txtMOF = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmdCancel2 = New System.Windows.Forms.Button()
        Me.cmdNext2 = New System.Windows.Forms.Button()
        Me.cmdBack2 = New System.Windows.Forms.Button()
        Me.pnl3 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lstSrsConnect = New System.Windows.Forms.CheckedListBox()
        Me.txtSrsFolder = New System.Windows.Forms.TextBox()
        Me.txtPort = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.PictureBox6 = New System.Windows.Forms.PictureBox()
        Me.cmdCancel3 = New System.Windows.Forms.Button()
        Me.cmdNext3 = New System.Windows.Forms.Button()
        Me.cmdBack3 = New System.Windows.Forms.Button()
        Me.pnl4 = New System.Windows.Forms.Panel()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.lstSort = New System.Windows.Forms.ListBox()
        Me.chkSelectAll = New System.Windows.Forms.CheckBox()
        Me.tvReports = New System.Windows.Forms.TreeView()
        Me.cmdCancel4 = New System.Windows.Forms.Button()
        Me.cmdNext4 = New System.Windows.Forms.Button()
        Me.cmdBack4 = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.pnl5 = New System.Windows.Forms.Panel()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.lnkLog = New System.Windows.Forms.LinkLabel()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.cmdCancel5 = New System.Windows.Forms.Button()
        Me.prgBar = New System.Windows.Forms.ProgressBar()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.pnl6 = New System.Windows.Forms.Panel()
        Me.lblLog = New System.Windows.Forms.Label()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.cmdOpen = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cmdFinish = New System.Windows.Forms.Button()
        Me.pnl1a = New System.Windows.Forms.Panel()
        Me.lnkLog1a = New System.Windows.Forms.LinkLabel()
        Me.PictureBox7 = New System.Windows.Forms.PictureBox()
        Me.cmdCancel1a = New System.Windows.Forms.Button()
        Me.cmdNext1a = New System.Windows.Forms.Button()
        Me.cmdBack1a = New System.Windows.Forms.Button()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.pnlMIF = New System.Windows.Forms.Panel()
        Me.pnlCM = New System.Windows.Forms.Panel()
        Me.pnlSite = New System.Windows.Forms.Panel()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.pnl2a = New System.Windows.Forms.Panel()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.lnkLog2a = New System.Windows.Forms.LinkLabel()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.prgExtract = New System.Windows.Forms.ProgressBar()
        Me.txtText = New System.Windows.Forms.TextBox()
        Me.PictureBox8 = New System.Windows.Forms.PictureBox()
        Me.pnl0.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnl1.SuspendLayout()
        Me.pnl2.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnl3.SuspendLayout()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnl4.SuspendLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnl5.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnl6.SuspendLayout()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnl1a.SuspendLayout()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnl2a.SuspendLayout()
        CType(Me.PictureBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnl0
        '
        Me.pnl0.Controls.Add(Me.PictureBox2)
        Me.pnl0.Controls.Add(Me.cmdCancel0)
        Me.pnl0.Controls.Add(Me.cmdBrowse)
        Me.pnl0.Controls.Add(Me.txtKey)
        Me.pnl0.Controls.Add(Me.lblCompany)
        Me.pnl0.Controls.Add(Me.cmdNext0)
        Me.pnl0.Location = New System.Drawing.Point(12, 427)
        Me.pnl0.Name = "pnl0"
        Me.pnl0.Size = New System.Drawing.Size(50, 50)
        Me.pnl0.TabIndex = 1
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = My.Resources.Resources.e
        Me.PictureBox2.InitialImage = My.Resources.Resources.e
        Me.PictureBox2.Location = New System.Drawing.Point(474, 16)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(80, 60)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 97
        Me.PictureBox2.TabStop = False
        '
        'cmdCancel0
        '
        Me.cmdCancel0.BackColor = System.Drawing.Color.White
        Me.cmdCancel0.Location = New System.Drawing.Point(489, 280)
        Me.cmdCancel0.Name = "cmdCancel0"
        Me.cmdCancel0.Size = New System.Drawing.Size(57, 22)
        Me.cmdCancel0.TabIndex = 96
        Me.cmdCancel0.Text = "Cancel"
        Me.cmdCancel0.UseVisualStyleBackColor = False
        '
        'cmdBrowse
        '
        Me.cmdBrowse.BackColor = System.Drawing.Color.White
        Me.cmdBrowse.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBrowse.Location = New System.Drawing.Point(248, 244)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(83, 21)
        Me.cmdBrowse.TabIndex = 95
        Me.cmdBrowse.Text = "Browse"
        Me.cmdBrowse.UseVisualStyleBackColor = False
        '
        'txtKey
        '
        Me.txtKey.Enabled = False
        Me.txtKey.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtKey.Location = New System.Drawing.Point(74, 156)
        Me.txtKey.Multiline = True
        Me.txtKey.Name = "txtKey"
        Me.txtKey.Size = New System.Drawing.Size(421, 50)
        Me.txtKey.TabIndex = 94
        '
        'lblCompany
        '
        Me.lblCompany.AutoSize = True
        Me.lblCompany.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCompany.Location = New System.Drawing.Point(207, 106)
        Me.lblCompany.Name = "lblCompany"
        Me.lblCompany.Size = New System.Drawing.Size(174, 17)
        Me.lblCompany.TabIndex = 93
        Me.lblCompany.Text = "Import License Key File:"
        '
        'cmdNext0
        '
        Me.cmdNext0.BackColor = System.Drawing.Color.White
        Me.cmdNext0.Enabled = False
        Me.cmdNext0.Location = New System.Drawing.Point(426, 280)
        Me.cmdNext0.Name = "cmdNext0"
        Me.cmdNext0.Size = New System.Drawing.Size(57, 22)
        Me.cmdNext0.TabIndex = 92
        Me.cmdNext0.Text = "Next"
        Me.cmdNext0.UseVisualStyleBackColor = False
        '
        'pnl1
        '
        Me.pnl1.Controls.Add(Me.chkTrack)
        Me.pnl1.Controls.Add(Me.cmdCancel1)
        Me.pnl1.Controls.Add(Me.cmdNext1)
        Me.pnl1.Controls.Add(Me.cmdBack1)
        Me.pnl1.Controls.Add(Me.Label8)
        Me.pnl1.Controls.Add(Me.rtbText)
        Me.pnl1.Location = New System.Drawing.Point(77, 425)
        Me.pnl1.Name = "pnl1"
        Me.pnl1.Size = New System.Drawing.Size(50, 50)
        Me.pnl1.TabIndex = 3
        '
        'chkTrack
        '
        Me.chkTrack.AutoSize = True
        Me.chkTrack.Checked = True
        Me.chkTrack.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkTrack.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkTrack.Location = New System.Drawing.Point(21, 317)
        Me.chkTrack.Name = "chkTrack"
        Me.chkTrack.Size = New System.Drawing.Size(124, 17)
        Me.chkTrack.TabIndex = 152
        Me.chkTrack.Text = "Allow Telemetry data"
        Me.chkTrack.UseVisualStyleBackColor = True
        '
        'cmdCancel1
        '
        Me.cmdCancel1.BackColor = System.Drawing.Color.White
        Me.cmdCancel1.Location = New System.Drawing.Point(501, 317)
        Me.cmdCancel1.Name = "cmdCancel1"
        Me.cmdCancel1.Size = New System.Drawing.Size(57, 22)
        Me.cmdCancel1.TabIndex = 151
        Me.cmdCancel1.Text = "Cancel"
        Me.cmdCancel1.UseVisualStyleBackColor = False
        '
        'cmdNext1
        '
        Me.cmdNext1.BackColor = System.Drawing.Color.White
        Me.cmdNext1.Location = New System.Drawing.Point(438, 317)
        Me.cmdNext1.Name = "cmdNext1"
        Me.cmdNext1.Size = New System.Drawing.Size(57, 22)
        Me.cmdNext1.TabIndex = 150
        Me.cmdNext1.Text = "Next"
        Me.cmdNext1.UseVisualStyleBackColor = False
        '
        'cmdBack1
        '
        Me.cmdBack1.BackColor = System.Drawing.Color.White
        Me.cmdBack1.Location = New System.Drawing.Point(375, 317)
        Me.cmdBack1.Name = "cmdBack1"
        Me.cmdBack1.Size = New System.Drawing.Size(57, 22)
        Me.cmdBack1.TabIndex = 149
        Me.cmdBack1.Text = "Back"
        Me.cmdBack1.UseVisualStyleBackColor = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(19, 20)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(153, 13)
        Me.Label8.TabIndex = 148
        Me.Label8.Text = "Diagnostic and Telemetry Data"
        '
        'rtbText
        '
        Me.rtbText.Location = New System.Drawing.Point(19, 46)
        Me.rtbText.Name = "rtbText"
        Me.rtbText.Size = New System.Drawing.Size(539, 265)
        Me.rtbText.TabIndex = 147
        Me.rtbText.Text = ""
        '
        'pnl2
        '
        Me.pnl2.Controls.Add(Me.Label2)
        Me.pnl2.Controls.Add(Me.btnBrowse)
        Me.pnl2.Controls.Add(Me.txtSrsReader)
        Me.pnl2.Controls.Add(Me.chkCreatePkg)
        Me.pnl2.Controls.Add(Me.chkNoRBAC)
        Me.pnl2.Controls.Add(Me.PictureBox1)
        Me.pnl2.Controls.Add(Me.chkCreateReports)
        Me.pnl2.Controls.Add(Me.chkEditMof)
        Me.pnl2.Controls.Add(Me.cmdBrowse2)
        Me.pnl2.Controls.Add(Me.txtMOF)
        Me.pnl2.Controls.Add(Me.Label3)
        Me.pnl2.Controls.Add(Me.cmdCancel2)
        Me.pnl2.Controls.Add(Me.cmdNext2)
        Me.pnl2.Controls.Add(Me.cmdBack2)
        Me.pnl2.Location = New System.Drawing.Point(12, 12)
        Me.pnl2.Name = "pnl2"
        Me.pnl2.Size = New System.Drawing.Size(600, 400)
        Me.pnl2.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(16, 259)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(148, 19)
        Me.Label2.TabIndex = 142
        Me.Label2.Text = "SSRS Reader Group"
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(314, 290)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(96, 20)
        Me.btnBrowse.TabIndex = 141
        Me.btnBrowse.Text = "Browse"
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'txtSrsReader
        '
        Me.txtSrsReader.Location = New System.Drawing.Point(11, 290)
        Me.txtSrsReader.Name = "txtSrsReader"
        Me.txtSrsReader.Size = New System.Drawing.Size(274, 20)
        Me.txtSrsReader.TabIndex = 140
        '
        'chkCreatePkg
        '
        Me.chkCreatePkg.AutoSize = True
        Me.chkCreatePkg.BackColor = System.Drawing.Color.Transparent
        Me.chkCreatePkg.Checked = True
        Me.chkCreatePkg.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCreatePkg.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCreatePkg.Location = New System.Drawing.Point(11, 130)
        Me.chkCreatePkg.Name = "chkCreatePkg"
        Me.chkCreatePkg.Size = New System.Drawing.Size(231, 23)
        Me.chkCreatePkg.TabIndex = 138
        Me.chkCreatePkg.Text = "Create Package and Programs"
        Me.chkCreatePkg.UseVisualStyleBackColor = False
        '
        'chkNoRBAC
        '
        Me.chkNoRBAC.AutoSize = True
        Me.chkNoRBAC.Checked = True
        Me.chkNoRBAC.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkNoRBAC.Enabled = False
        Me.chkNoRBAC.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkNoRBAC.Location = New System.Drawing.Point(51, 211)
        Me.chkNoRBAC.Name = "chkNoRBAC"
        Me.chkNoRBAC.Size = New System.Drawing.Size(264, 18)
        Me.chkNoRBAC.TabIndex = 137
        Me.chkNoRBAC.Text = "Do not create RBA Reports (CM12R2/CMCB only)"
        Me.chkNoRBAC.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.e
        Me.PictureBox1.Location = New System.Drawing.Point(519, 6)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(80, 60)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 136
        Me.PictureBox1.TabStop = False
        '
        'chkCreateReports
        '
        Me.chkCreateReports.AutoSize = True
        Me.chkCreateReports.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCreateReports.Location = New System.Drawing.Point(11, 182)
        Me.chkCreateReports.Name = "chkCreateReports"
        Me.chkCreateReports.Size = New System.Drawing.Size(409, 23)
        Me.chkCreateReports.TabIndex = 135
        Me.chkCreateReports.Text = "Create Reports (SQL Server Reporting Services - SSRS)"
        Me.chkCreateReports.UseVisualStyleBackColor = True
        '
        'chkEditMof
        '
        Me.chkEditMof.AutoSize = True
        Me.chkEditMof.Checked = True
        Me.chkEditMof.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkEditMof.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEditMof.Location = New System.Drawing.Point(11, 8)
        Me.chkEditMof.Name = "chkEditMof"
        Me.chkEditMof.Size = New System.Drawing.Size(164, 23)
        Me.chkEditMof.TabIndex = 134
        Me.chkEditMof.Text = "Update sms_def.mof"
        Me.chkEditMof.UseVisualStyleBackColor = True
        '
        'cmdBrowse2
        '
        Me.cmdBrowse2.BackColor = System.Drawing.Color.White
        Me.cmdBrowse2.Location = New System.Drawing.Point(494, 71)
        Me.cmdBrowse2.Name = "cmdBrowse2"
        Me.cmdBrowse2.Size = New System.Drawing.Size(79, 26)
        Me.cmdBrowse2.TabIndex = 133
        Me.cmdBrowse2.Text = "Browse"
        Me.cmdBrowse2.UseVisualStyleBackColor = False
        '
        'txtMOF
        '
        Me.txtMOF.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMOF.Location = New System.Drawing.Point(51, 56)
        Me.txtMOF.Multiline = True
        Me.txtMOF.Name = "txtMOF"
        Me.txtMOF.ReadOnly = True
        Me.txtMOF.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtMOF.Size = New System.Drawing.Size(436, 56)
        Me.txtMOF.TabIndex = 132
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(47, 34)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(320, 19)
        Me.Label3.TabIndex = 131
        Me.Label3.Text = "Select the sms_def.mof file that is to be edited:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'cmdCancel2
        '
        Me.cmdCancel2.BackColor = System.Drawing.Color.White
        Me.cmdCancel2.Location = New System.Drawing.Point(534, 314)
        Me.cmdCancel2.Name = "cmdCancel2"
        Me.cmdCancel2.Size = New System.Drawing.Size(57, 22)
        Me.cmdCancel2.TabIndex = 130
        Me.cmdCancel2.Text = "Cancel"
        Me.cmdCancel2.UseVisualStyleBackColor = False
        '
        'cmdNext2
        '
        Me.cmdNext2.BackColor = System.Drawing.Color.White
        Me.cmdNext2.Location = New System.Drawing.Point(471, 314)
        Me.cmdNext2.Name = "cmdNext2"
        Me.cmdNext2.Size = New System.Drawing.Size(57, 22)
        Me.cmdNext2.TabIndex = 129
        Me.cmdNext2.Text = "Next"
        Me.cmdNext2.UseVisualStyleBackColor = False
        '
        'cmdBack2
        '
        Me.cmdBack2.BackColor = System.Drawing.Color.White
        Me.cmdBack2.Location = New System.Drawing.Point(408, 314)
        Me.cmdBack2.Name = "cmdBack2"
        Me.cmdBack2.Size = New System.Drawing.Size(57, 22)
        Me.cmdBack2.TabIndex = 128
        Me.cmdBack2.Text = "Back"
        Me.cmdBack2.UseVisualStyleBackColor = False
        '
        'pnl3
        '
        Me.pnl3.Controls.Add(Me.Label1)
        Me.pnl3.Controls.Add(Me.Label4)
        Me.pnl3.Controls.Add(Me.lstSrsConnect)
        Me.pnl3.Controls.Add(Me.txtSrsFolder)
        Me.pnl3.Controls.Add(Me.txtPort)
        Me.pnl3.Controls.Add(Me.Label5)
        Me.pnl3.Controls.Add(Me.PictureBox6)
        Me.pnl3.Controls.Add(Me.cmdCancel3)
        Me.pnl3.Controls.Add(Me.cmdNext3)
        Me.pnl3.Controls.Add(Me.cmdBack3)
        Me.pnl3.Location = New System.Drawing.Point(343, 430)
        Me.pnl3.Name = "pnl3"
        Me.pnl3.Size = New System.Drawing.Size(50, 50)
        Me.pnl3.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(21, 206)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(58, 15)
        Me.Label1.TabIndex = 160
        Me.Label1.Text = "SQL Port:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(21, 136)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(83, 15)
        Me.Label4.TabIndex = 159
        Me.Label4.Text = "Report Folder:"
        '
        'lstSrsConnect
        '
        Me.lstSrsConnect.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstSrsConnect.FormattingEnabled = True
        Me.lstSrsConnect.Location = New System.Drawing.Point(21, 65)
        Me.lstSrsConnect.Name = "lstSrsConnect"
        Me.lstSrsConnect.Size = New System.Drawing.Size(386, 45)
        Me.lstSrsConnect.TabIndex = 158
        '
        'txtSrsFolder
        '
        Me.txtSrsFolder.Location = New System.Drawing.Point(21, 157)
        Me.txtSrsFolder.Name = "txtSrsFolder"
        Me.txtSrsFolder.Size = New System.Drawing.Size(389, 20)
        Me.txtSrsFolder.TabIndex = 157
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(21, 227)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(95, 20)
        Me.txtPort.TabIndex = 156
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(21, 36)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(211, 15)
        Me.Label5.TabIndex = 155
        Me.Label5.Text = "Reporting Services Connection String:"
        '
        'PictureBox6
        '
        Me.PictureBox6.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.PictureBox6.Location = New System.Drawing.Point(507, 15)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(80, 60)
        Me.PictureBox6.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox6.TabIndex = 154
        Me.PictureBox6.TabStop = False
        '
        'cmdCancel3
        '
        Me.cmdCancel3.BackColor = System.Drawing.Color.White
        Me.cmdCancel3.Location = New System.Drawing.Point(501, 317)
        Me.cmdCancel3.Name = "cmdCancel3"
        Me.cmdCancel3.Size = New System.Drawing.Size(57, 22)
        Me.cmdCancel3.TabIndex = 153
        Me.cmdCancel3.Text = "Cancel"
        Me.cmdCancel3.UseVisualStyleBackColor = False
        '
        'cmdNext3
        '
        Me.cmdNext3.BackColor = System.Drawing.Color.White
        Me.cmdNext3.Location = New System.Drawing.Point(438, 317)
        Me.cmdNext3.Name = "cmdNext3"
        Me.cmdNext3.Size = New System.Drawing.Size(57, 22)
        Me.cmdNext3.TabIndex = 152
        Me.cmdNext3.Text = "Next"
        Me.cmdNext3.UseVisualStyleBackColor = False
        '
        'cmdBack3
        '
        Me.cmdBack3.BackColor = System.Drawing.Color.White
        Me.cmdBack3.Location = New System.Drawing.Point(375, 317)
        Me.cmdBack3.Name = "cmdBack3"
        Me.cmdBack3.Size = New System.Drawing.Size(57, 22)
        Me.cmdBack3.TabIndex = 151
        Me.cmdBack3.Text = "Back"
        Me.cmdBack3.UseVisualStyleBackColor = False
        '
        'pnl4
        '
        Me.pnl4.Controls.Add(Me.PictureBox4)
        Me.pnl4.Controls.Add(Me.lstSort)
        Me.pnl4.Controls.Add(Me.chkSelectAll)
        Me.pnl4.Controls.Add(Me.tvReports)
        Me.pnl4.Controls.Add(Me.cmdCancel4)
        Me.pnl4.Controls.Add(Me.cmdNext4)
        Me.pnl4.Controls.Add(Me.cmdBack4)
        Me.pnl4.Controls.Add(Me.Label11)
        Me.pnl4.Location = New System.Drawing.Point(409, 427)
        Me.pnl4.Name = "pnl4"
        Me.pnl4.Size = New System.Drawing.Size(50, 50)
        Me.pnl4.TabIndex = 6
        '
        'PictureBox4
        '
        Me.PictureBox4.Image = My.Resources.Resources.e
        Me.PictureBox4.InitialImage = My.Resources.Resources.e
        Me.PictureBox4.Location = New System.Drawing.Point(525, 3)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(80, 60)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox4.TabIndex = 49
        Me.PictureBox4.TabStop = False
        '
        'lstSort
        '
        Me.lstSort.FormattingEnabled = True
        Me.lstSort.Location = New System.Drawing.Point(186, 357)
        Me.lstSort.Name = "lstSort"
        Me.lstSort.Size = New System.Drawing.Size(58, 30)
        Me.lstSort.Sorted = True
        Me.lstSort.TabIndex = 48
        Me.lstSort.Visible = False
        '
        'chkSelectAll
        '
        Me.chkSelectAll.AutoSize = True
        Me.chkSelectAll.Location = New System.Drawing.Point(14, 320)
        Me.chkSelectAll.Name = "chkSelectAll"
        Me.chkSelectAll.Size = New System.Drawing.Size(70, 17)
        Me.chkSelectAll.TabIndex = 47
        Me.chkSelectAll.Text = "Select All"
        Me.chkSelectAll.UseVisualStyleBackColor = True
        '
        'tvReports
        '
        Me.tvReports.CheckBoxes = True
        Me.tvReports.FullRowSelect = True
        Me.tvReports.HideSelection = False
        Me.tvReports.Location = New System.Drawing.Point(12, 58)
        Me.tvReports.Name = "tvReports"
        Me.tvReports.Size = New System.Drawing.Size(399, 248)
        Me.tvReports.TabIndex = 46
        '
        'cmdCancel4
        '
        Me.cmdCancel4.BackColor = System.Drawing.Color.White
        Me.cmdCancel4.Location = New System.Drawing.Point(536, 323)
        Me.cmdCancel4.Name = "cmdCancel4"
        Me.cmdCancel4.Size = New System.Drawing.Size(57, 22)
        Me.cmdCancel4.TabIndex = 45
        Me.cmdCancel4.Text = "Cancel"
        Me.cmdCancel4.UseVisualStyleBackColor = False
        '
        'cmdNext4
        '
        Me.cmdNext4.BackColor = System.Drawing.Color.White
        Me.cmdNext4.Location = New System.Drawing.Point(473, 323)
        Me.cmdNext4.Name = "cmdNext4"
        Me.cmdNext4.Size = New System.Drawing.Size(57, 22)
        Me.cmdNext4.TabIndex = 44
        Me.cmdNext4.Text = "Next"
        Me.cmdNext4.UseVisualStyleBackColor = False
        '
        'cmdBack4
        '
        Me.cmdBack4.BackColor = System.Drawing.Color.White
        Me.cmdBack4.Location = New System.Drawing.Point(409, 323)
        Me.cmdBack4.Name = "cmdBack4"
        Me.cmdBack4.Size = New System.Drawing.Size(57, 22)
        Me.cmdBack4.TabIndex = 43
        Me.cmdBack4.Text = "Back"
        Me.cmdBack4.UseVisualStyleBackColor = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.Color.SeaShell
        Me.Label11.Location = New System.Drawing.Point(11, 25)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(211, 13)
        Me.Label11.TabIndex = 42
        Me.Label11.Text = "Please select the reports you wish to install:"
        '
        'pnl5
        '
        Me.pnl5.Controls.Add(Me.Label9)
        Me.pnl5.Controls.Add(Me.lnkLog)
        Me.pnl5.Controls.Add(Me.PictureBox3)
        Me.pnl5.Controls.Add(Me.cmdCancel5)
        Me.pnl5.Controls.Add(Me.prgBar)
        Me.pnl5.Controls.Add(Me.lblDescription)
        Me.pnl5.Location = New System.Drawing.Point(486, 427)
        Me.pnl5.Name = "pnl5"
        Me.pnl5.Size = New System.Drawing.Size(50, 50)
        Me.pnl5.TabIndex = 7
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(32, 289)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(125, 13)
        Me.Label9.TabIndex = 68
        Me.Label9.Text = "Your log file is located at:"
        '
        'lnkLog
        '
        Me.lnkLog.AutoSize = True
        Me.lnkLog.Location = New System.Drawing.Point(177, 289)
        Me.lnkLog.Name = "lnkLog"
        Me.lnkLog.Size = New System.Drawing.Size(0, 13)
        Me.lnkLog.TabIndex = 67
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = My.Resources.Resources.e
        Me.PictureBox3.Location = New System.Drawing.Point(449, 17)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(80, 60)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox3.TabIndex = 66
        Me.PictureBox3.TabStop = False
        '
        'cmdCancel5
        '
        Me.cmdCancel5.BackColor = System.Drawing.Color.White
        Me.cmdCancel5.Location = New System.Drawing.Point(501, 317)
        Me.cmdCancel5.Name = "cmdCancel5"
        Me.cmdCancel5.Size = New System.Drawing.Size(57, 22)
        Me.cmdCancel5.TabIndex = 65
        Me.cmdCancel5.Text = "Cancel"
        Me.cmdCancel5.UseVisualStyleBackColor = False
        '
        'prgBar
        '
        Me.prgBar.Location = New System.Drawing.Point(87, 188)
        Me.prgBar.Maximum = 35
        Me.prgBar.Name = "prgBar"
        Me.prgBar.Size = New System.Drawing.Size(415, 31)
        Me.prgBar.Step = 1
        Me.prgBar.TabIndex = 64
        '
        'lblDescription
        '
        Me.lblDescription.AutoSize = True
        Me.lblDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.Location = New System.Drawing.Point(32, 94)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(294, 16)
        Me.lblDescription.TabIndex = 63
        Me.lblDescription.Text = "Please wait. This may take a few minutes."
        '
        'pnl6
        '
        Me.pnl6.Controls.Add(Me.lblLog)
        Me.pnl6.Controls.Add(Me.PictureBox5)
        Me.pnl6.Controls.Add(Me.cmdOpen)
        Me.pnl6.Controls.Add(Me.Label6)
        Me.pnl6.Controls.Add(Me.Label7)
        Me.pnl6.Controls.Add(Me.cmdFinish)
        Me.pnl6.Location = New System.Drawing.Point(570, 423)
        Me.pnl6.Name = "pnl6"
        Me.pnl6.Size = New System.Drawing.Size(50, 50)
        Me.pnl6.TabIndex = 8
        '
        'lblLog
        '
        Me.lblLog.AutoSize = True
        Me.lblLog.Location = New System.Drawing.Point(44, 258)
        Me.lblLog.Name = "lblLog"
        Me.lblLog.Size = New System.Drawing.Size(25, 13)
        Me.lblLog.TabIndex = 70
        Me.lblLog.Text = "Log"
        '
        'PictureBox5
        '
        Me.PictureBox5.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.PictureBox5.Location = New System.Drawing.Point(436, 14)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(80, 60)
        Me.PictureBox5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox5.TabIndex = 68
        Me.PictureBox5.TabStop = False
        '
        'cmdOpen
        '
        Me.cmdOpen.BackColor = System.Drawing.Color.White
        Me.cmdOpen.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOpen.Location = New System.Drawing.Point(47, 192)
        Me.cmdOpen.Name = "cmdOpen"
        Me.cmdOpen.Size = New System.Drawing.Size(171, 21)
        Me.cmdOpen.TabIndex = 67
        Me.cmdOpen.Tag = "Open Log File"
        Me.cmdOpen.Text = "Open Log File"
        Me.cmdOpen.UseVisualStyleBackColor = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(38, 96)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(229, 15)
        Me.Label6.TabIndex = 66
        Me.Label6.Text = "Setup has finished updating your system."
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(37, 55)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(119, 19)
        Me.Label7.TabIndex = 65
        Me.Label7.Text = "Setup Complete."
        '
        'cmdFinish
        '
        Me.cmdFinish.BackColor = System.Drawing.Color.White
        Me.cmdFinish.Location = New System.Drawing.Point(501, 317)
        Me.cmdFinish.Name = "cmdFinish"
        Me.cmdFinish.Size = New System.Drawing.Size(57, 22)
        Me.cmdFinish.TabIndex = 64
        Me.cmdFinish.Text = "Finish"
        Me.cmdFinish.UseVisualStyleBackColor = False
        '
        'pnl1a
        '
        Me.pnl1a.Controls.Add(Me.lnkLog1a)
        Me.pnl1a.Controls.Add(Me.PictureBox7)
        Me.pnl1a.Controls.Add(Me.cmdCancel1a)
        Me.pnl1a.Controls.Add(Me.cmdNext1a)
        Me.pnl1a.Controls.Add(Me.cmdBack1a)
        Me.pnl1a.Controls.Add(Me.Label15)
        Me.pnl1a.Controls.Add(Me.Label14)
        Me.pnl1a.Controls.Add(Me.Label13)
        Me.pnl1a.Controls.Add(Me.Label12)
        Me.pnl1a.Controls.Add(Me.pnlMIF)
        Me.pnl1a.Controls.Add(Me.pnlCM)
        Me.pnl1a.Controls.Add(Me.pnlSite)
        Me.pnl1a.Controls.Add(Me.Label10)
        Me.pnl1a.Location = New System.Drawing.Point(133, 427)
        Me.pnl1a.Name = "pnl1a"
        Me.pnl1a.Size = New System.Drawing.Size(50, 50)
        Me.pnl1a.TabIndex = 71
        '
        'lnkLog1a
        '
        Me.lnkLog1a.AutoSize = True
        Me.lnkLog1a.Location = New System.Drawing.Point(176, 245)
        Me.lnkLog1a.Name = "lnkLog1a"
        Me.lnkLog1a.Size = New System.Drawing.Size(0, 13)
        Me.lnkLog1a.TabIndex = 141
        '
        'PictureBox7
        '
        Me.PictureBox7.Image = My.Resources.Resources.e
        Me.PictureBox7.InitialImage = My.Resources.Resources.e
        Me.PictureBox7.Location = New System.Drawing.Point(503, 3)
        Me.PictureBox7.Name = "PictureBox7"
        Me.PictureBox7.Size = New System.Drawing.Size(80, 60)
        Me.PictureBox7.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox7.TabIndex = 134
        Me.PictureBox7.TabStop = False
        '
        'cmdCancel1a
        '
        Me.cmdCancel1a.BackColor = System.Drawing.Color.White
        Me.cmdCancel1a.Location = New System.Drawing.Point(512, 286)
        Me.cmdCancel1a.Name = "cmdCancel1a"
        Me.cmdCancel1a.Size = New System.Drawing.Size(57, 22)
        Me.cmdCancel1a.TabIndex = 133
        Me.cmdCancel1a.Text = "Cancel"
        Me.cmdCancel1a.UseVisualStyleBackColor = False
        '
        'cmdNext1a
        '
        Me.cmdNext1a.BackColor = System.Drawing.Color.White
        Me.cmdNext1a.Location = New System.Drawing.Point(449, 286)
        Me.cmdNext1a.Name = "cmdNext1a"
        Me.cmdNext1a.Size = New System.Drawing.Size(57, 22)
        Me.cmdNext1a.TabIndex = 132
        Me.cmdNext1a.Text = "Next"
        Me.cmdNext1a.UseVisualStyleBackColor = False
        '
        'cmdBack1a
        '
        Me.cmdBack1a.BackColor = System.Drawing.Color.White
        Me.cmdBack1a.Location = New System.Drawing.Point(386, 286)
        Me.cmdBack1a.Name = "cmdBack1a"
        Me.cmdBack1a.Size = New System.Drawing.Size(57, 22)
        Me.cmdBack1a.TabIndex = 131
        Me.cmdBack1a.Text = "Back"
        Me.cmdBack1a.UseVisualStyleBackColor = False
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(134, 212)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(313, 13)
        Me.Label15.TabIndex = 7
        Me.Label15.Text = "Note: Review the log file for further details on the system checks."
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(237, 169)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(128, 16)
        Me.Label14.TabIndex = 6
        Me.Label14.Text = "MIF Size Verification"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(240, 118)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(233, 16)
        Me.Label13.TabIndex = 5
        Me.Label13.Text = "Configuration Manager Version Check"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(240, 67)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(143, 16)
        Me.Label12.TabIndex = 4
        Me.Label12.Text = "Site Server Verification"
        '
        'pnlMIF
        '
        Me.pnlMIF.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlMIF.Location = New System.Drawing.Point(179, 166)
        Me.pnlMIF.Name = "pnlMIF"
        Me.pnlMIF.Size = New System.Drawing.Size(21, 19)
        Me.pnlMIF.TabIndex = 3
        '
        'pnlCM
        '
        Me.pnlCM.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlCM.Location = New System.Drawing.Point(179, 116)
        Me.pnlCM.Name = "pnlCM"
        Me.pnlCM.Size = New System.Drawing.Size(21, 19)
        Me.pnlCM.TabIndex = 2
        '
        'pnlSite
        '
        Me.pnlSite.BackColor = System.Drawing.SystemColors.ControlLight
        Me.pnlSite.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlSite.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.pnlSite.Location = New System.Drawing.Point(179, 65)
        Me.pnlSite.Name = "pnlSite"
        Me.pnlSite.Size = New System.Drawing.Size(21, 19)
        Me.pnlSite.TabIndex = 1
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(18, 21)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(118, 16)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "System Checks:"
        '
        'pnl2a
        '
        Me.pnl2a.Controls.Add(Me.Label17)
        Me.pnl2a.Controls.Add(Me.lnkLog2a)
        Me.pnl2a.Controls.Add(Me.Label16)
        Me.pnl2a.Controls.Add(Me.prgExtract)
        Me.pnl2a.Controls.Add(Me.txtText)
        Me.pnl2a.Controls.Add(Me.PictureBox8)
        Me.pnl2a.Location = New System.Drawing.Point(287, 427)
        Me.pnl2a.Name = "pnl2a"
        Me.pnl2a.Size = New System.Drawing.Size(50, 50)
        Me.pnl2a.TabIndex = 72
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(129, 302)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(125, 13)
        Me.Label17.TabIndex = 141
        Me.Label17.Text = "Your log file is located at:"
        '
        'lnkLog2a
        '
        Me.lnkLog2a.AutoSize = True
        Me.lnkLog2a.Location = New System.Drawing.Point(274, 302)
        Me.lnkLog2a.Name = "lnkLog2a"
        Me.lnkLog2a.Size = New System.Drawing.Size(0, 13)
        Me.lnkLog2a.TabIndex = 140
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(215, 102)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(140, 20)
        Me.Label16.TabIndex = 139
        Me.Label16.Text = "Processing files:"
        '
        'prgExtract
        '
        Me.prgExtract.Location = New System.Drawing.Point(149, 179)
        Me.prgExtract.Name = "prgExtract"
        Me.prgExtract.Size = New System.Drawing.Size(273, 23)
        Me.prgExtract.TabIndex = 138
        '
        'txtText
        '
        Me.txtText.Location = New System.Drawing.Point(149, 239)
        Me.txtText.Name = "txtText"
        Me.txtText.Size = New System.Drawing.Size(273, 20)
        Me.txtText.TabIndex = 137
        '
        'PictureBox8
        '
        Me.PictureBox8.Image = My.Resources.Resources.e
        Me.PictureBox8.InitialImage = My.Resources.Resources.e
        Me.PictureBox8.Location = New System.Drawing.Point(503, 13)
        Me.PictureBox8.Name = "PictureBox8"
        Me.PictureBox8.Size = New System.Drawing.Size(80, 60)
        Me.PictureBox8.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox8.TabIndex = 135
        Me.PictureBox8.TabStop = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(623, 489)
        Me.Controls.Add(Me.pnl2a)
        Me.Controls.Add(Me.pnl1a)
        Me.Controls.Add(Me.pnl6)
        Me.Controls.Add(Me.pnl5)
        Me.Controls.Add(Me.pnl4)
        Me.Controls.Add(Me.pnl3)
        Me.Controls.Add(Me.pnl2)
        Me.Controls.Add(Me.pnl1)
        Me.Controls.Add(Me.pnl0)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MidaTia"
        Me.pnl0.ResumeLayout(False)
        Me.pnl0.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnl1.ResumeLayout(False)
        Me.pnl1.PerformLayout()
        Me.pnl2.ResumeLayout(False)
        Me.pnl2.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnl3.ResumeLayout(False)
        Me.pnl3.PerformLayout()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnl4.ResumeLayout(False)
        Me.pnl4.PerformLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnl5.ResumeLayout(False)
        Me.pnl5.PerformLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnl6.ResumeLayout(False)
        Me.pnl6.PerformLayout()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnl1a.ResumeLayout(False)
        Me.pnl1a.PerformLayout()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnl2a.ResumeLayout(False)
        Me.pnl2a.PerformLayout()
        CType(Me.PictureBox8, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnl0 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents cmdCancel0 As System.Windows.Forms.Button
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents txtKey As System.Windows.Forms.TextBox
    Friend WithEvents lblCompany As System.Windows.Forms.Label
    Friend WithEvents cmdNext0 As System.Windows.Forms.Button
    Friend WithEvents pnl1 As System.Windows.Forms.Panel
    Friend WithEvents chkTrack As System.Windows.Forms.CheckBox
    Friend WithEvents cmdCancel1 As System.Windows.Forms.Button
    Friend WithEvents cmdNext1 As System.Windows.Forms.Button
    Friend WithEvents cmdBack1 As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents rtbText As System.Windows.Forms.RichTextBox
    Friend WithEvents pnl2 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents txtSrsReader As System.Windows.Forms.TextBox
    Friend WithEvents chkCreatePkg As System.Windows.Forms.CheckBox
    Friend WithEvents chkNoRBAC As System.Windows.Forms.CheckBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents chkCreateReports As System.Windows.Forms.CheckBox
    Friend WithEvents chkEditMof As System.Windows.Forms.CheckBox
    Friend WithEvents cmdBrowse2 As System.Windows.Forms.Button
    Friend WithEvents txtMOF As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmdCancel2 As System.Windows.Forms.Button
    Friend WithEvents cmdNext2 As System.Windows.Forms.Button
    Friend WithEvents cmdBack2 As System.Windows.Forms.Button
    Friend WithEvents pnl3 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lstSrsConnect As System.Windows.Forms.CheckedListBox
    Friend WithEvents txtSrsFolder As System.Windows.Forms.TextBox
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents PictureBox6 As System.Windows.Forms.PictureBox
    Friend WithEvents cmdCancel3 As System.Windows.Forms.Button
    Friend WithEvents cmdNext3 As System.Windows.Forms.Button
    Friend WithEvents cmdBack3 As System.Windows.Forms.Button
    Friend WithEvents pnl4 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents lstSort As System.Windows.Forms.ListBox
    Friend WithEvents chkSelectAll As System.Windows.Forms.CheckBox
    Friend WithEvents tvReports As System.Windows.Forms.TreeView
    Friend WithEvents cmdCancel4 As System.Windows.Forms.Button
    Friend WithEvents cmdNext4 As System.Windows.Forms.Button
    Friend WithEvents cmdBack4 As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents pnl5 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents cmdCancel5 As System.Windows.Forms.Button
    Friend WithEvents prgBar As System.Windows.Forms.ProgressBar
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents pnl6 As System.Windows.Forms.Panel
    Friend WithEvents lblLog As System.Windows.Forms.Label
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents cmdOpen As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cmdFinish As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents lnkLog As System.Windows.Forms.LinkLabel
    Friend WithEvents pnl1a As System.Windows.Forms.Panel
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents pnlMIF As System.Windows.Forms.Panel
    Friend WithEvents pnlCM As System.Windows.Forms.Panel
    Friend WithEvents pnlSite As System.Windows.Forms.Panel
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cmdCancel1a As System.Windows.Forms.Button
    Friend WithEvents cmdNext1a As System.Windows.Forms.Button
    Friend WithEvents cmdBack1a As System.Windows.Forms.Button
    Friend WithEvents PictureBox7 As System.Windows.Forms.PictureBox
    Friend WithEvents pnl2a As System.Windows.Forms.Panel
    Friend WithEvents txtText As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox8 As System.Windows.Forms.PictureBox
    Friend WithEvents prgExtract As System.Windows.Forms.ProgressBar
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents lnkLog2a As System.Windows.Forms.LinkLabel
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents lnkLog1a As System.Windows.Forms.LinkLabel

End Class
