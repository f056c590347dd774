Imports System.IO
Imports Microsoft.Win32
Imports Xunit

<Collection("Installer runs")>
Public Class LeftoverTests

    ''' <summary>Whether a key stands in the registry files of the run: the child process changed them, and this
    ''' process's registry keeps the keys it has read.</summary>
    Private Shared Function KeyOnDisk(sHive As String, sKey As String) As Boolean
        Return Directory.Exists(Path.Combine(Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH"), sHive, sKey.ToLower().Replace("\", "/")))
    End Function

    Private Shared Sub SetValues(oHive As RegistryKey, sKey As String, ParamArray aValues() As String)
        Using oKey = oHive.CreateSubKey(sKey)
            For i = 0 To aValues.Length - 1 Step 2
                oKey.SetValue(aValues(i), aValues(i + 1))
            Next
            oKey.Flush()
        End Using
    End Sub

    <Fact>
    Public Sub EarlierInstallsAreUninstalledAndTheirLeftoversRemoved()
        Dim sDir = CommandLineTests.NewFolder()
        Dim sUninstall = "Software\Microsoft\Windows\CurrentVersion\Uninstall\"
        SetValues(Registry.LocalMachine, "Software\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall\{aa11}", "DisplayName", "Monitor_Information_Reporting v4")
        SetValues(Registry.LocalMachine, sUninstall & "{bb22}", "DisplayName", "Monitor_Information_Reporting v5", "UninstallString", "MsiExec.exe /I{bb22}")
        SetValues(Registry.LocalMachine, sUninstall & "{cc33}", "DisplayName", "Other Product", "UninstallString", "MsiExec.exe /I{cc33}")
        SetValues(Registry.ClassesRoot, "Installer\Products\11AA", "ProductName", "Monitor_Information_Reporting v5")
        SetValues(Registry.ClassesRoot, "Installer\Products\22BB", "ProductName", "Other Product")
        SetValues(Registry.LocalMachine, "Software\Classes\Installer\Products\33CC", "ProductName", "Monitor_Information_Reporting v4")
        Directory.CreateDirectory(Path.Combine(sDir, "MIR"))
        File.WriteAllText(Path.Combine(sDir, "MIR", "MIRv5.InstallState"), "")
        SetValues(Registry.LocalMachine, "Software\Ralrato\MIR v5 Client", "PNPIDXML", sDir & "/MIR\MIRv5.xml")
        Dim sExtensions = Path.Combine(sDir, "wmi", "root", "cimv2", "WMI_extension.txt")
        Directory.CreateDirectory(Path.GetDirectoryName(sExtensions))
        File.WriteAllLines(sExtensions, {"class WMI_extension", "  Name : string key", "instance", "  Name = MIRv5", "instance", "  Name = Other Provider", "instance", "  Name = MIRv5_Res"})

        Assert.Equal(0, CommandLineTests.RunInstaller(sDir, CommandLineTests.ConfigValues, "/QN"))

        Assert.Equal({"/x {AA11} /qn", "/x {BB22} /qn", "/i Client.msi CO=ConfigCo LK=ConfigKey /L*V " & sDir & "/logs\MIRClientMSI.log /qn"}, File.ReadAllLines(Path.Combine(sDir, "msiexec-calls.log")))
        Assert.False(KeyOnDisk("ClassesRoot", "Installer\Products\11AA"))
        Assert.True(KeyOnDisk("ClassesRoot", "Installer\Products\22BB"))
        Assert.False(KeyOnDisk("LocalMachine", "Software\Classes\Installer\Products\33CC"))
        Assert.False(Directory.Exists(Path.Combine(sDir, "MIR")))
        Dim sLeft = File.ReadAllText(sExtensions)
        Assert.Contains("Other Provider", sLeft)
        Assert.DoesNotContain("MIRv5", sLeft)
    End Sub

End Class
