Imports System.IO
Imports Microsoft.Win32
Imports Xunit

<Collection("Installer runs")>
Public Class CommandLineTests

    Friend Const ConfigValues As String = "<add key=""MSI Name"" value=""Client.msi""/><add key=""LicenseKey"" value=""ConfigKey""/><add key=""CompanyName"" value=""ConfigCo""/>"

    ''' <summary>Runs a copy of MIRClientInstall.exe in its own folder with the given config values and command line,
    ''' msiexec.exe answered by the stand-in in stubs/msiexec unless bMsiexec is False. The log goes to the SMS client's
    ''' log folder, seeded here in the registry of the run (MONO_REGISTRY_PATH), or without bSmsClient to the temp
    ''' folder, which is sDir. sMsiexecDir names another folder whose msiexec.exe answers instead of the stand-in.</summary>
    Friend Shared Function RunInstaller(sDir As String, sConfig As String, sArgs As String, Optional bMsiexec As Boolean = True, Optional bSmsClient As Boolean = True, Optional sMsiexecDir As String = Nothing) As Integer
        Directory.CreateDirectory(Path.Combine(sDir, "logs"))
        If bSmsClient Then
            Using oKey = Registry.LocalMachine.CreateSubKey("Software\Microsoft\SMS\Client\Configuration\Client Properties")
                oKey.SetValue("Local SMS Path", sDir & "/")
                oKey.Flush()
            End Using
        Else
            Registry.LocalMachine.DeleteSubKeyTree("Software\Microsoft\SMS\Client\Configuration\Client Properties", False)
        End If
        Dim sExe = Path.Combine(sDir, "MIRClientInstall.exe")
        For Each sFile In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "System.Management*.dll").Concat({Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MIRClientInstall.exe")})
            File.Copy(sFile, Path.Combine(sDir, Path.GetFileName(sFile)), True)
        Next
        File.WriteAllText(sExe & ".config", "<?xml version=""1.0"" encoding=""utf-8""?><configuration><appSettings>" & sConfig & "</appSettings></configuration>")
        Dim oStart As New ProcessStartInfo("mono", """" & sExe & """ " & sArgs) With {.UseShellExecute = False}
        If bMsiexec Then oStart.EnvironmentVariables("PATH") = If(sMsiexecDir, Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/msiexec"))) & ":" & oStart.EnvironmentVariables("PATH")
        oStart.EnvironmentVariables("MSIEXEC_CALLS") = Path.Combine(sDir, "msiexec-calls.log")
        oStart.EnvironmentVariables("WMI_REPOSITORY") = Path.Combine(sDir, "wmi")
        oStart.EnvironmentVariables("TMPDIR") = sDir
        Using p = Process.Start(oStart)
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function

    Friend Shared Function NewFolder() As String
        Return Path.Combine(Path.GetTempPath(), "mirci-" & Guid.NewGuid().ToString("N"))
    End Function

    <Fact>
    Public Sub CommandLineValuesOverrideConfigAndReachTheInstall()
        Dim sDir = NewFolder()
        Assert.Equal(0, RunInstaller(sDir, ConfigValues, "/CO\""Acme\"" /QN"))
        Dim sLog = File.ReadAllText(Path.Combine(sDir, "logs", "MIRClientInstall.log "))
        Assert.Contains("...From config CO: ConfigCo", sLog)
        Assert.Contains("....Company: Acme]LOG]", sLog)
        Assert.Contains("....LK: ConfigKey]LOG]", sLog)
        Assert.Contains("....Silent: True]LOG]", sLog)
        Assert.Equal({"/i Client.msi CO=Acme LK=ConfigKey /L*V " & sDir & "/logs\MIRClientMSI.log /qn"}, File.ReadAllLines(Path.Combine(sDir, "msiexec-calls.log")))
    End Sub

    <Fact>
    Public Sub MsiexecThatCannotStartWithoutSmsClientSetsExitCodeOneAndLogsInTemp()
        Dim sDir = NewFolder()
        Assert.Equal(1, RunInstaller(sDir, ConfigValues, "/LK\""K1\"" /QN", bMsiexec:=False, bSmsClient:=False))
        Assert.Contains("Error in MIR install", File.ReadAllText(Path.Combine(sDir, "MIRClientInstall.log")))
    End Sub

    <Fact>
    Public Sub FailedInstallGivesMsiexecReturnCodeAsExitCode()
        Dim sDir = NewFolder()
        Dim sMsiexec = Path.Combine(sDir, "bin", "msiexec.exe")
        Directory.CreateDirectory(Path.GetDirectoryName(sMsiexec))
        File.WriteAllText(sMsiexec, "#!/bin/sh" & vbLf & "exit 87" & vbLf)
        Process.Start("chmod", "+x """ & sMsiexec & """").WaitForExit()
        Assert.Equal(87, RunInstaller(sDir, ConfigValues, "/QN", sMsiexecDir:=Path.GetDirectoryName(sMsiexec)))
    End Sub

End Class
