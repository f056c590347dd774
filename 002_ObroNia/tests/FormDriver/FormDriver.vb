Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>Starts ObroNia.exe (beside this program) in this process and works its form as a user does:
''' ticks the check boxes named on the command line, clicks Uninstall and closes the message box that follows.</summary>
Module FormDriver
    Private msBoxes() As String
    Private mbClicked As Boolean

    Sub Main(args() As String)
        msBoxes = args
        AddHandler Application.Idle, AddressOf OnIdle
        Assembly.LoadFrom(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ObroNia.exe")).EntryPoint.Invoke(Nothing, Nothing)
    End Sub

    Private Sub OnIdle(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If f.Name <> "frmMain" Then
                f.Close()
            ElseIf Not mbClicked Then
                mbClicked = True
                For Each sBox In msBoxes
                    DirectCast(f.Controls(sBox), CheckBox).Checked = True
                Next
                DirectCast(f.Controls("btnUninstall"), Button).PerformClick()
            End If
        Next
    End Sub
End Module
