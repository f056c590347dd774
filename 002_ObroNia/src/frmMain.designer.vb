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
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.chkInventory = New System.Windows.Forms.CheckBox()
        Me.chkReports = New System.Windows.Forms.CheckBox()
        Me.chkPackages = New System.Windows.Forms.CheckBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnUninstall = New System.Windows.Forms.Button()
        Me.prgUninstall = New System.Windows.Forms.ProgressBar()
        Me.lblUninstall = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(405, 19)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(166, 145)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 26
        Me.PictureBox1.TabStop = False
        '
        'chkInventory
        '
        Me.chkInventory.AutoSize = True
        Me.chkInventory.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkInventory.Location = New System.Drawing.Point(37, 131)
        Me.chkInventory.Name = "chkInventory"
        Me.chkInventory.Size = New System.Drawing.Size(146, 22)
        Me.chkInventory.TabIndex = 25
        Me.chkInventory.Text = "Uninstall Inventory"
        Me.chkInventory.UseVisualStyleBackColor = True
        '
        'chkReports
        '
        Me.chkReports.AutoSize = True
        Me.chkReports.Checked = True
        Me.chkReports.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkReports.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkReports.Location = New System.Drawing.Point(37, 83)
        Me.chkReports.Name = "chkReports"
        Me.chkReports.Size = New System.Drawing.Size(140, 22)
        Me.chkReports.TabIndex = 24
        Me.chkReports.Text = "Uninstall Reports"
        Me.chkReports.UseVisualStyleBackColor = True
        '
        'chkPackages
        '
        Me.chkPackages.AutoSize = True
        Me.chkPackages.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPackages.Location = New System.Drawing.Point(37, 31)
        Me.chkPackages.Name = "chkPackages"
        Me.chkPackages.Size = New System.Drawing.Size(153, 22)
        Me.chkPackages.TabIndex = 23
        Me.chkPackages.Text = "Uninstall Packages"
        Me.chkPackages.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(460, 312)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(108, 36)
        Me.btnCancel.TabIndex = 22
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnUninstall
        '
        Me.btnUninstall.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUninstall.Location = New System.Drawing.Point(334, 312)
        Me.btnUninstall.Name = "btnUninstall"
        Me.btnUninstall.Size = New System.Drawing.Size(108, 36)
        Me.btnUninstall.TabIndex = 21
        Me.btnUninstall.Text = "Uninstall"
        Me.btnUninstall.UseVisualStyleBackColor = True
        '
        'prgUninstall
        '
        Me.prgUninstall.ForeColor = System.Drawing.Color.Red
        Me.prgUninstall.Location = New System.Drawing.Point(277, 236)
        Me.prgUninstall.Name = "prgUninstall"
        Me.prgUninstall.Size = New System.Drawing.Size(155, 23)
        Me.prgUninstall.Step = 1
        Me.prgUninstall.TabIndex = 27
        Me.prgUninstall.Visible = False
        '
        'lblUninstall
        '
        Me.lblUninstall.AutoSize = True
        Me.lblUninstall.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUninstall.Location = New System.Drawing.Point(174, 238)
        Me.lblUninstall.Name = "lblUninstall"
        Me.lblUninstall.Size = New System.Drawing.Size(97, 16)
        Me.lblUninstall.TabIndex = 28
        Me.lblUninstall.Text = "Uninstalling: "
        Me.lblUninstall.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(34, 182)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(237, 13)
        Me.Label1.TabIndex = 72
        Me.Label1.Text = "NOTE: Uninstall Reports ONLY when upgrading."
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(609, 366)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblUninstall)
        Me.Controls.Add(Me.prgUninstall)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.chkInventory)
        Me.Controls.Add(Me.chkReports)
        Me.Controls.Add(Me.chkPackages)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnUninstall)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ObroNia"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents chkInventory As System.Windows.Forms.CheckBox
    Friend WithEvents chkReports As System.Windows.Forms.CheckBox
    Friend WithEvents chkPackages As System.Windows.Forms.CheckBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnUninstall As System.Windows.Forms.Button
    Friend WithEvents prgUninstall As System.Windows.Forms.ProgressBar
    Friend WithEvents lblUninstall As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
