Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' Runs before the main form is created, so the log file is known before the first AddLine.
        ''' </summary>
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            GetLogFilePath()
            AddLogIntro()
        End Sub

    End Class

End Namespace
