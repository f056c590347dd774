Partial Module SetupModule

#Region "Program Functions"
    ''' <summary>
    ''' Adds a program to the package last created (moPkgID). Errors are only logged.
    ''' </summary>
    Private Sub CreateProgram(ByVal newProgramName, ByVal newProgramComment, ByVal newProgramCommandLine, ByVal newProgramDuration, ByVal newProgramFlags)
        Try
            Dim objProgram = goWQLConnection.Get("SMS_Program").SpawnInstance_()

            objProgram.PackageID = moPkgID
            objProgram.ProgramName = newProgramName
            objProgram.Comment = newProgramComment
            objProgram.CommandLine = newProgramCommandLine
            objProgram.Duration = newProgramDuration
            objProgram.ProgramFlags = newProgramFlags
            objProgram.Put_()

            AddLine("Program created: " & newProgramName, BASIC)
        Catch Exception As System.Exception
            AddLine("Error handler triggered in CreateProgram: " & Exception.Message, CRITICAL)
        End Try
    End Sub
#End Region

#Region "Edit MOFs"
    ' Edits whose flags no step of the wizard sets; they add nothing to the working copy.
    Private Sub LocalUserMOFEdit()
    End Sub

    Private Sub MappedDriveMOFEdit()
    End Sub

    Private Sub MappedPrinterMOFEdit()
    End Sub

    Private Sub NICMOFEdit()
    End Sub

    Private Sub ProxyMOFEdit()
    End Sub

    Private Sub ServMofEdit()
    End Sub

    Private Sub SharePlusMOFEdit()
    End Sub

    Private Sub SharePermissionMOFEdit()
    End Sub

    Private Sub UserProgramMOFEdit()
    End Sub

    Private Sub VolumesMOFEdit()
    End Sub
#End Region

End Module
