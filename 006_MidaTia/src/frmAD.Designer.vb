<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAD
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAD))
        Me.lblText = New System.Windows.Forms.Label()
        Me.lstAD = New System.Windows.Forms.ListBox()
        Me.tvAD = New System.Windows.Forms.TreeView()
        Me.txtOU = New System.Windows.Forms.TextBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblText
        '
        Me.lblText.AutoSize = True
        Me.lblText.Location = New System.Drawing.Point(9, 15)
        Me.lblText.Name = "lblText"
        Me.lblText.Size = New System.Drawing.Size(142, 13)
        Me.lblText.TabIndex = 11
        Me.lblText.Text = "Select SSrs Reader Group:"
        '
        'lstAD
        '
        Me.lstAD.FormattingEnabled = True
        Me.lstAD.Location = New System.Drawing.Point(272, 31)
        Me.lstAD.Name = "lstAD"
        Me.lstAD.Size = New System.Drawing.Size(204, 212)
        Me.lstAD.Sorted = True
        Me.lstAD.TabIndex = 10
        '
        'tvAD
        '
        Me.tvAD.Location = New System.Drawing.Point(9, 31)
        Me.tvAD.Name = "tvAD"
        Me.tvAD.Size = New System.Drawing.Size(257, 211)
        Me.tvAD.TabIndex = 9
        '
        'txtOU
        '
        Me.txtOU.Location = New System.Drawing.Point(9, 248)
        Me.txtOU.Name = "txtOU"
        Me.txtOU.Size = New System.Drawing.Size(218, 20)
        Me.txtOU.TabIndex = 8
        Me.txtOU.Visible = False
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(339, 249)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(66, 19)
        Me.btnOK.TabIndex = 7
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(411, 249)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(66, 19)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmAD
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(486, 283)
        Me.Controls.Add(Me.lblText)
        Me.Controls.Add(Me.lstAD)
        Me.Controls.Add(Me.tvAD)
        Me.Controls.Add(Me.txtOU)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmAD"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Select SSrs Reader Group"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblText As System.Windows.Forms.Label
    Friend WithEvents lstAD As System.Windows.Forms.ListBox
    Friend WithEvents tvAD As System.Windows.Forms.TreeView
    Friend WithEvents txtOU As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
