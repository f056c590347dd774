''' <summary>
''' Form that stores three uninstall checkbox choices in globals and then calls Run synchronously;
''' checking inventory also forces reports on.
''' </summary>
Public Class frmMain
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Application.Exit()
    End Sub
    Private Sub btnUninstall_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUninstall.Click
        ' Store the choices in the globals before calling Run.
        gbUninstallInventory = chkInventory.Checked
        gbUninstallReports = chkReports.Checked
        gbUninstallPkg = chkPackages.Checked
        ' Run blocks the UI thread, so the wait cursor stays until it returns.
        Me.Cursor = Cursors.WaitCursor
        Call Run()
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub chkInventory_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkInventory.CheckedChanged
        ' Unchecking inventory re-enables reports but leaves it checked.
        If chkInventory.Checked Then
            chkReports.Checked = True
            chkReports.Enabled = False
        Else
            chkReports.Enabled = True
        End If
    End Sub

End Class
