Imports System.IO
Imports Microsoft.Win32
Imports Xunit

Public Class CommandLineTests

    ''' <summary>Runs a copy of MIRClientInstall.exe in its own folder with the given config values and command line; returns its log.
    ''' The log goes to the SMS client's log folder, seeded here in the registry of the run (MONO_REGISTRY_PATH).</summary>
    Friend Shared Function RunInstaller(sDir As String, sConfig As String, sArgs As String) As String
        Directory.CreateDirectory(Path.Combine(sDir, "logs"))
        Using oKey = Registry.LocalMachine.CreateSubKey("Software\Microsoft\SMS\Client\Configuration\Client Properties")
            oKey.SetValue("Local SMS Path", sDir & "/")
            oKey.Flush()
        End Using
        Dim sExe = Path.Combine(sDir, "MIRClientInstall.exe")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MIRClientInstall.exe"), sExe, True)
        File.WriteAllText(sExe & ".config", "<?xml version=""1.0"" encoding=""utf-8""?><configuration><appSettings>" & sConfig & "</appSettings></configuration>")
        Dim oStart As New ProcessStartInfo("mono", """" & sExe & """ " & sArgs) With {.UseShellExecute = False}
        Using p = Process.Start(oStart)
            p.WaitForExit()
        End Using
        Return File.ReadAllText(Path.Combine(sDir, "logs", "MIRClientInstall.log "))
    End Function

    <Fact>
    Public Sub CommandLineValuesOverrideConfigAndQNSetsSilent()
        Dim sDir = Path.Combine(Path.GetTempPath(), "mirci-" & Guid.NewGuid().ToString("N"))
        Dim sLog = RunInstaller(sDir, "<add key=""MSI Name"" value=""Client.msi""/><add key=""LicenseKey"" value=""ConfigKey""/><add key=""CompanyName"" value=""ConfigCo""/>", "/CO\""Acme\"" /QN")
        Assert.Contains("...From config CO: ConfigCo", sLog)
        Assert.Contains("....Company: Acme]LOG]", sLog)
        Assert.Contains("....LK: ConfigKey]LOG]", sLog)
        Assert.Contains("....Silent: True]LOG]", sLog)
    End Sub

End Class
