using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Management;
using System.Reflection;
using Microsoft.Win32;
using RALSAZO_User;
using Xunit;

namespace QuaviVel.Tests
{
    /// <summary>
    /// ER-Computer's jobs on the WMI stand-in. Each test seeds its own repository (WMI_REPOSITORY,
    /// class files as stubs/wmi/README.md describes); the tests of this class run one after another.
    /// </summary>
    public class ErComputerTests
    {
        static readonly string M = Environment.MachineName;

        static ErComputerTests() { Logger.Initialize(true); }

        /// <summary>A class file: properties "Name[:type][ key]" separated by commas, one row per
        /// instance with values separated by '|' (an empty value leaves the property null).</summary>
        static string Cls(string name, string props, params string[] rows)
        {
            string[] p = props.Split(',');
            string text = "class " + name + "\n" + string.Concat(p.Select(d => d.Split(':', ' ')[0] + " : " + (d.Contains(':') ? d.Split(':')[1].Split(' ')[0] : "string") + (d.EndsWith(" key") ? " key\n" : "\n")));
            foreach (string row in rows)
            {
                string[] v = row.Split('|');
                text += "instance\n" + string.Concat(v.Select((x, i) => x == "" ? "" : p[i].Split(':', ' ')[0] + " = " + x + "\n"));
            }
            return text;
        }

        /// <summary>A new repository for this process (and the children it starts), seeded with
        /// (namespace folder, class file) pairs.</summary>
        static string Repository(params (string ns, string text)[] seeds)
        {
            string repo = Path.Combine(Path.GetTempPath(), "er-computer-" + Guid.NewGuid().ToString("N"));
            foreach (var s in seeds)
            {
                Directory.CreateDirectory(Path.Combine(repo, s.ns));
                File.WriteAllText(Path.Combine(repo, s.ns, s.text.Substring(6, s.text.IndexOf('\n') - 6).Trim() + ".txt"), s.text);
            }
            Environment.SetEnvironmentVariable("WMI_REPOSITORY", repo);
            return repo;
        }

        static List<ManagementBaseObject> Rows(string cls) =>
            new ManagementClass(@"\root\Ralrato:" + cls).GetInstances().Cast<ManagementBaseObject>().ToList();

        static string[] Rows(string cls, params string[] props) =>
            Rows(cls).Select(r => string.Join("|", props.Select(p => r[p]?.ToString()))).OrderBy(r => r).ToArray();

        static string Status(string module) => Rows("RALSAZO").Single(r => (string)r["Module"] == module)["Error"].ToString();

        /// <summary>
        /// The run as the program starts it, up to the licence check that no key passes; then, for
        /// the one enabled module, the steps past the check: its status row as the reset leaves it,
        /// collection and write.
        /// </summary>
        static void Collect(RalratoModuleType module)
        {
            var modules = Enum.GetValues(typeof(RalratoModuleType)).Cast<RalratoModuleType>().ToDictionary(m => m, m => m == module);
            string key = "", company = "";
            string[] sids = new string[0];
            EWR_Plus.Run(ref key, ref company, ref modules, ref sids);
            const BindingFlags f = BindingFlags.NonPublic | BindingFlags.Static;
            ((Dictionary<string, ManagementObject>)typeof(EWR_Plus).GetField("EWR5Objects", f).GetValue(null))[module.ToString()]["Error"] = RalratoUtils.strNotAvailable;
            ((Dictionary<string, ManagementClass>)typeof(EWR_Plus).GetField("ralratoScopeClasses", f).GetValue(null))[module.ToString()] = WmiOps.GetWmiClass(RalratoUtils.RalratoScope, module.ToString());
            typeof(EWR_Plus).GetMethod("PopulateModuleClass", f).Invoke(null, new object[] { module });
            typeof(EWR_Plus).GetMethod("WriteToWmi", f).Invoke(null, new object[] { modules });
        }

        /// <summary>Runs a copy of ER-Computer.exe (with the stand-ins beside it) on the repository
        /// with the given appSettings; returns the exit code.</summary>
        static int RunProgram(string repo, string settings, string args)
        {
            string dir = repo + "-bin";
            Directory.CreateDirectory(dir);
            foreach (string file in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory))
                File.Copy(file, Path.Combine(dir, Path.GetFileName(file)));
            File.WriteAllText(Path.Combine(dir, "ER-Computer.exe.config"), "<?xml version=\"1.0\" encoding=\"utf-8\"?><configuration><appSettings>" + settings + "</appSettings></configuration>");
            var start = new ProcessStartInfo("mono", "\"" + Path.Combine(dir, "ER-Computer.exe") + "\" " + args) { UseShellExecute = false };
            start.EnvironmentVariables["WMI_REPOSITORY"] = repo;
            using (Process p = Process.Start(start))
            {
                p.WaitForExit();
                return p.ExitCode;
            }
        }

        static void SetValues(RegistryKey hive, string path, params object[] nameValues)
        {
            using (RegistryKey k = hive.CreateSubKey(path))
                for (int i = 0; i < nameValues.Length; i += 2)
                    k.SetValue((string)nameValues[i], nameValues[i + 1], nameValues[i + 1] is int ? RegistryValueKind.DWord : RegistryValueKind.String);
        }

        [Fact]
        public void StartWithInvalidKeyWritesStatusRowsClearsModuleDataSetsSecurityAndExits12()
        {
            string repo = Repository(("root/Ralrato", Cls("ESP_Share", "Caption,Name key,Path,Type", "Old|Old|C:\\Old|Disk Drive")));
            string modules = string.Concat(Enum.GetNames(typeof(RalratoModuleType)).Select(m => "<add key=\"" + m + "\" value=\"true\" />"));
            int exit = RunProgram(repo, "<add key=\"LicenseKey\" value=\"ABCDE-FGHIJ-KLMNO-PQRST-UVWXY\" /><add key=\"CompanyName\" value=\"Acme\" />"
                + "<add key=\"SecurityGroups\" value=\"S-1-5-32-545, BA\" />" + modules, "-v");

            Assert.Equal(12, exit);
            Assert.Equal(new[] { "Main|N/A|Invalid|Exit Code: 12 - ERROR_INVALID_ACCESS" }, Rows("RALSAZO", "Module", "Enabled", "License", "Error").Where(r => r.StartsWith("Main|")));
            Assert.Equal(Enum.GetNames(typeof(RalratoModuleType)).Select(m => m + "|False|Invalid|License Key Invalid.").OrderBy(r => r),
                Rows("RALSAZO", "Module", "Enabled", "License", "Error").Where(r => !r.StartsWith("Main|")));
            Assert.Empty(Rows("ESP_Share"));
            Assert.Equal("O:BAG:BAD:(A;CIID;CCDCLCSWRPWPRCWD;;;BA)(A;CIID;CCDCRP;;;NS)(A;CIID;CCDCRP;;;LS)(A;CIID;CCDCRP;;;AU)(A;CI;CCDCLCSWRP;;;S-1-5-32-545)(A;CI;CCDCLCSWRP;;;BA)",
                File.ReadAllText(Path.Combine(repo, "root", "Ralrato", "__SystemSecurity.sddl")).Trim());
        }

        [Fact]
        public void UninstallRemovesTheRalratoNamespace()
        {
            string repo = Repository(("root/Ralrato", Cls("RALSAZO", "Module key,Error", "Main|Success")), ("root/cimv2", Cls("Win32_Share", "Name key", "C$")));
            Assert.Equal(0, RunProgram(repo, "", "/Uninstall"));
            Assert.False(Directory.Exists(Path.Combine(repo, "root", "Ralrato")));
            Assert.True(File.Exists(Path.Combine(repo, "root", "cimv2", "Win32_Share.txt")));
        }

        [Fact]
        public void NicModuleWritesEnabledPhysicalAdaptersWithTheirWakeSettings()
        {
            const string pnp = "PCI\\VEN_8086&DEV_100E\\3&1";
            Repository(("root/cimv2", Cls("Win32_NetworkAdapter", "DeviceID key,Name,MACAddress,PNPDeviceID,PhysicalAdapter:boolean,NetEnabled:boolean",
                    "1|Ethernet|00:15:5D:01:02:03|" + pnp + "|True|True", "2|Virtual|00:15:5D:01:02:04||False|True", "3|Off|00:15:5D:01:02:05||True|False")),
                ("root/wmi", Cls("MSPower_DeviceWakeEnable", "InstanceName key,Enable:boolean,Active:boolean", pnp.ToLower() + "_0|True|True")),
                ("root/wmi", Cls("MSNdis_DeviceWakeOnMagicPacketOnly", "InstanceName key,EnableWakeOnMagicPacketOnly:boolean,Active:boolean", pnp + "_0|False|True")));
            Collect(RalratoModuleType.ESP_NIC);
            Assert.Equal(new[] { "Ethernet|00:15:5D:01:02:03|" + pnp.ToUpper() + "|True|True|False|True" },
                Rows("ESP_NIC", "Name", "MACAddress", "PowerWakeDeviceInstanceName", "PowerWakeEnable", "PowerWakeActive", "WakeOnMagicPacketOnlyEnable", "WakeOnMagicPacketOnlyActive"));
            Assert.Equal("Success", Status("ESP_NIC"));
        }

        [Fact]
        public void ProxyModuleWritesTheCurrentUsersInternetSettings()
        {
            Repository();
            SetValues(Registry.CurrentUser, @"Software\Microsoft\Windows\CurrentVersion\Internet Settings",
                "ProxyEnable", 1, "ProxyServer", "proxy.example:8080", "ProxyOverride", "<local>", "AutoConfigProxy", "wininet.dll", "MigrateProxy", 0);
            Collect(RalratoModuleType.ESP_Proxy);
            Assert.Equal(new[] { Logger.CurrentUserName + "|True|proxy.example:8080|<local>|wininet.dll|False" },
                Rows("ESP_Proxy", "UserName", "ProxyEnable", "ProxyServer", "ProxyOverride", "AutoConfigProxy", "MigrateProxy"));
            Assert.Equal("Success", Status("ESP_Proxy"));
        }

        [Fact]
        public void CM12PackageModuleWritesTheExecutionHistory()
        {
            Repository();
            SetValues(Registry.LocalMachine, @"Software\Microsoft\SMS\Mobile Client\Software Distribution\Execution History\S-1-5-18\ABC00001\{5B1E4B1D-0000-4000-8000-000000000001}",
                "_ProgramID", "Install", "_RunStartTime", "2024-01-31 12:00:00", "_State", "Success", "SuccessOrFailureCode", "0", "SuccessOrFailureReason", "Done");
            Collect(RalratoModuleType.ESP_CM12Package);
            Assert.Contains("abc00001|Install|Success|0|Done", Rows("ESP_CM12Package", "PackageID", "ProgramID", "State", "SuccessOrFailureCode", "SuccessOrFailureReason"), StringComparer.OrdinalIgnoreCase);
            Assert.Equal("Success", Status("ESP_CM12Package"));
        }

        [Fact]
        public void CM12ApplicationModuleWritesTheClientsApplications()
        {
            const string t = "20240131120000.000000+000";
            Repository(("root/ccm/clientSDK", Cls("CCM_Application", "Id key,Revision key,IsMachineTarget:boolean key,InstallState,IsPreflightOnly:boolean,LastEvalTime:datetime,"
                + "LastInstallTime:datetime,Name,Publisher,ReleaseDate:datetime,SoftwareVersion,StartTime:datetime,UserUIExperience:boolean",
                $"ScopeId_1/Application_2|3|True|Installed|False|{t}|{t}|Viewer|Contoso|{t}|2.1|{t}|True")));
            Collect(RalratoModuleType.ESP_CM12Application);
            Assert.Equal(new[] { "ScopeId_1/Application_2|3|True|Installed|Viewer|Contoso|2.1|True" },
                Rows("ESP_CM12Application", "Id", "Revision", "IsMachineTarget", "InstallState", "Name", "Publisher", "SoftwareVersion", "UserUIExperience"));
            Assert.Equal("Success", Status("ESP_CM12Application"));
        }

        [Fact]
        public void LocalUserModuleWritesLocalAccountsAndMarksWellKnownOnes()
        {
            Repository(("root/cimv2", Cls("Win32_ComputerSystem", "Name key,DomainRole:uint16", M + "|2")),
                ("root/cimv2", Cls("Win32_UserAccount", "Domain key,Name key,Caption,Description,Disabled:boolean,FullName,Lockout:boolean,PasswordChangeable:boolean,PasswordExpires:boolean,SID,LocalAccount:boolean",
                    $"{M}|Alice|{M}\\Alice|Staff|False|Alice A|False|True|False|S-1-5-21-1-2-3-1001|True",
                    $"{M}|Administrator|{M}\\Administrator|Built-in|True|Administrator|False|False|False|S-1-5-21-1-2-3-500|True",
                    "CORP|Bob|CORP\\Bob|Domain user|False|Bob B|False|True|True|S-1-5-21-9-9-9-1105|False")));
            Collect(RalratoModuleType.ESP_LocalUser);
            Assert.Equal(new[] { M + "|Administrator|True|True", M + "|Alice|False|False" }, Rows("ESP_LocalUser", "Domain", "Name", "Disabled", "WellKnownUser"));
            Assert.Equal("Success", Status("ESP_LocalUser"));
        }

        [Fact]
        public void LocalGroupModuleWritesEachMemberWithItsSid()
        {
            string group = $"\\\\{M}\\root\\cimv2:Win32_Group.Domain=\"{M}\",Name=\"Administrators\"";
            Repository(("root/cimv2", Cls("Win32_ComputerSystem", "Name key,DomainRole:uint16", M + "|2")),
                ("root/cimv2", Cls("Win32_GroupUser", "GroupComponent:reference key,PartComponent:reference key",
                    $"{group}|\\\\{M}\\root\\cimv2:Win32_UserAccount.Domain=\"{M}\",Name=\"Alice\"",
                    $"{group}|\\\\{M}\\root\\cimv2:Win32_Group.Domain=\"CORP\",Name=\"Domain Admins\"")),
                ("root/cimv2", Cls("Win32_UserAccount", "Domain key,Name key,SID", $"{M}|Alice|S-1-5-21-1-2-3-1001")),
                ("root/cimv2", Cls("Win32_Group", "Domain key,Name key,LocalAccount:boolean,SID", $"{M}|Administrators|True|S-1-5-32-544", "CORP|Domain Admins|False|S-1-5-21-9-9-9-512")));
            Collect(RalratoModuleType.ESP_LocalGroup);
            Assert.Equal(new[] { $"Administrators|Alice|{M}|Local|User Account|S-1-5-21-1-2-3-1001|False", "Administrators|Domain Admins|CORP|Domain|Group|S-1-5-21-9-9-9-512|True" },
                Rows("ESP_LocalGroup", "LocalGroupName", "UserName", "UserDomain", "Type", "Category", "SID", "WellKnownGroup"));
            Assert.Equal("Success", Status("ESP_LocalGroup"));
        }

        [Fact]
        public void SqlModuleWritesTheRegisteredInstances()
        {
            Repository();
            const string sql = @"Software\Microsoft\Microsoft SQL Server\";
            Registry.LocalMachine.DeleteSubKeyTree(sql, false);
            SetValues(Registry.LocalMachine, @"Software\Wow6432Node\Microsoft\Microsoft SQL Server\Instance Names");
            SetValues(Registry.LocalMachine, sql + @"Instance Names\SQL", "MSSQLSERVER", "MSSQL15.MSSQLSERVER");
            SetValues(Registry.LocalMachine, sql + @"MSSQL15.MSSQLSERVER\Setup", "Edition", "Developer Edition", "Version", "15.0.2000.5", "SQLPath", @"C:\SQL", "PatchLevel", "15.0.4153.1", "Collation", "Latin1_General_CI_AS");
            SetValues(Registry.LocalMachine, sql + @"MSSQL15.MSSQLSERVER\MSSQLServer\SuperSocketNetLib\Tcp\IPAll", "TcpPort", "1433");
            Collect(RalratoModuleType.ESP_SQL);
            Assert.Equal(new[] { @"MSSQL15.MSSQLSERVER|SQL Server|Developer Edition|15.0.2000.5|15.0.4153.1|Latin1_General_CI_AS|1433|C:\SQL|x64" },
                Rows("ESP_SQL", "SQLInstance", "Component", "Edition", "Version", "PatchLevel", "Collation", "TCPPort", "Directory", "Architecture"));
            Assert.Equal("Success", Status("ESP_SQL"));
        }

        [Fact]
        public void DatabaseModuleWritesTheDatabasesOfTheSqlProviderAndOfEachSqlService()
        {
            Registry.LocalMachine.DeleteSubKeyTree(@"Software\Microsoft\Microsoft SQL Server", false);
            SetValues(Registry.LocalMachine, @"Software\Microsoft\Microsoft SQL Server\Instance Names");
            SetValues(Registry.LocalMachine, @"Software\Wow6432Node\Microsoft\Microsoft SQL Server\Instance Names");
            string repo = Repository(("root/MicrosoftSQLServer", Cls("MSSQL_Database", "SQLServerName key,Name key,CompatibilityLevel:uint32", M + "|master|150", M + "|Sales|130")),
                ("root/Microsoft/SqlServer/ComputerManagement15", Cls("SqlServiceAdvancedProperty", "ServiceName key,PropertyName key,PropertyStrValue", "MSSQLSERVER|SKUNAME|Developer Edition")));
            // The SQL stand-in answers the default instance ("." on port 1433) from its catalog.
            Directory.CreateDirectory(repo + "-sql");
            File.WriteAllText(Path.Combine(repo + "-sql", "catalog.txt"), "database\tmaster\t150\ndatabase\tInventory\t140\n");
            File.WriteAllText(Path.Combine(repo + "-sql", "ntlm.txt"), "WORKGROUP:reporter:secret\n");
            Environment.SetEnvironmentVariable("NTLM_USER_FILE", Path.Combine(repo + "-sql", "ntlm.txt"));
            var start = new ProcessStartInfo("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/sqlserver/bin/Debug/SqlServerStandIn.exe")
                + "\" 1433 \"" + repo + "-sql\"") { UseShellExecute = false, RedirectStandardOutput = true };
            using (Process sql = Process.Start(start))
            {
                try
                {
                    sql.StandardOutput.ReadLine();
                    Collect(RalratoModuleType.ESP_Database);
                }
                finally { sql.Kill(); }
            }
            Assert.Equal(new[] { ".|Inventory|140", ".|master|150", M + "|master|150", M + "|Sales|130" }, Rows("ESP_Database", "SQLServerName", "DatabaseName", "CompatibilityLevel"));
            Assert.Equal("Success", Status("ESP_Database"));
        }

        [Fact]
        public void ShareModuleWritesSharesWithTheirTypeNamesAndCountsAnUnknownTypeOnTheStatusRow()
        {
            Repository(("root/cimv2", Cls("Win32_Share", "Name key,Caption,Path,Type:uint32", "Data|Data files|D:\\Data|0", "C$|Default share|C:\\|2147483648", "Odd|Odd|D:\\Odd|7")));
            Collect(RalratoModuleType.ESP_Share);
            Assert.Equal(new[] { "C$|C:\\|Disk Drive Admin", "Data|D:\\Data|Disk Drive", "Odd|D:\\Odd|[Not Available]" }, Rows("ESP_Share", "Name", "Path", "Type"));
            Assert.StartsWith("Error 1 of 1: ESP_ShareDetails: ", Status("ESP_Share"));
        }

        [Fact]
        public void SharePermModuleWritesOneRowPerAceOfEachNonDefaultShare()
        {
            Repository(("root/cimv2", Cls("Win32_Share", "Name key,Description", "Data|Data files", "Open|Open files", "C$|Default share")),
                ("root/cimv2", Cls("Win32_LogicalShareSecuritySetting", "Name key,ControlFlags:uint32,DACL:object[]", "Open|4") + @"DACL = []
instance
Name = Data
ControlFlags = 4
DACL[] = {
__class = Win32_ACE
AceType : uint32 = 0
AccessMask : uint32 = 2032127
Trustee = {
__class = Win32_Trustee
Name = Everyone
}
}
DACL[] = {
__class = Win32_ACE
AceType : uint32 = 1
AccessMask : uint32 = 1179817
Trustee = {
__class = Win32_Trustee
Name = Bob
Domain = CORP
}
}
"));
            Collect(RalratoModuleType.ESP_SharePerm);
            Assert.Equal(new[] { "Data|Bob|CORP|False|DENIED READ", "Data|Everyone|BUILTIN|True|FULL", "Open|No DACL|No DACL|False|[Not Available]" },
                Rows("ESP_SharePerm", "ShareName", "TrusteeName", "TrusteeDomain", "Allowed", "Access"));
            Assert.Equal("Success", Status("ESP_SharePerm"));
        }

        [Fact]
        public void SharePermModuleGoesOnPastAShareWithoutDescription()
        {
            Repository(("root/cimv2", Cls("Win32_Share", "Name key,Description", "Plain|", "Data|Data files")),
                ("root/cimv2", Cls("Win32_LogicalShareSecuritySetting", "Name key,ControlFlags:uint32", "Plain|0", "Data|0")));
            Collect(RalratoModuleType.ESP_SharePerm);
            Assert.Equal(new[] { "Data|No DACL", "Plain|No DACL" }, Rows("ESP_SharePerm", "ShareName", "TrusteeName"));
        }

        [Fact]
        public void IIS6ModuleWritesVirtualDirectoriesWithTheirSiteName()
        {
            Repository(("root/MicrosoftIISv2", Cls("IIsWebVirtualDirSetting", "Name key,AppFriendlyName,AppPoolId,Path", "W3SVC/1/ROOT/App|App|AppPool1|C:\\inetpub\\app")),
                ("root/MicrosoftIISv2", Cls("IIsWebServerSetting", "Name key,ServerComment", "W3SVC/1|Default Web Site", "W3SVC/2|Other")));
            Collect(RalratoModuleType.ESP_IIS6);
            Assert.Equal(new[] { "W3SVC/1/ROOT/App|App|AppPool1|C:\\inetpub\\app|Default Web Site" }, Rows("ESP_IIS6", "Name", "AppFriendlyName", "AppPoolId", "Path", "SiteName"));
            Assert.Equal("Success", Status("ESP_IIS6"));
        }

        [Fact]
        public void IIS7ModuleWritesVirtualDirectoriesAndTheApplicationPoolOfApplicationRoots()
        {
            Repository(("root/WebAdministration", Cls("VirtualDirectory", "SiteName key,ApplicationPath key,Path key,PhysicalPath",
                    "Default Web Site|/app|/|C:\\inetpub\\app", "Default Web Site|/app|/img|C:\\img")),
                ("root/WebAdministration", Cls("Application", "SiteName key,Path key,ApplicationPool", "Default Web Site|/app|AppPool1")));
            Collect(RalratoModuleType.ESP_IIS7);
            Assert.Equal(new[] { "/app|/|C:\\inetpub\\app|AppPool1|IIS 7 Application", "/app|/img|C:\\img|[Not Available]|IIS 7 Virtual Directory" },
                Rows("ESP_IIS7", "ApplicationPath", "Path", "PhysicalPath", "ApplicationPool", "ElementType"));
            Assert.Equal("Success", Status("ESP_IIS7"));
        }

        [Fact]
        public void VolumeModuleWritesVolumes()
        {
            Repository(("root/cimv2", Cls("Win32_Volume", "DeviceID key,Caption,BootVolume:boolean,Capacity:uint64,DriveLetter,DriveType:uint32,FreeSpace:uint64,Label,SerialNumber:uint32,SystemVolume:boolean",
                "\\\\?\\Volume{1}\\|C:\\|True|107374182400|C:|3|53687091200|OS|2882343476|False")));
            Collect(RalratoModuleType.ESP_Volume);
            Assert.Equal(new[] { "C:\\|C:|Local Disk|107374182400|53687091200|OS|ABCD1234|True" },
                Rows("ESP_Volume", "Caption", "DriveLetter", "DriveType", "Capacity", "FreeSpace", "Label", "SerialNumber", "BootVolume"));
            Assert.Equal("Success", Status("ESP_Volume"));
        }
    }
}
