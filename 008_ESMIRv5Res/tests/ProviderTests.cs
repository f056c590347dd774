using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Management;
using System.Reflection;
using Microsoft.Win32;
using Xunit;

// The provider keeps its state in statics and reads fixed registry keys: one test at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ES_MIR_v5_Res.Tests
{
    /// <summary>
    /// MIRv5_Res.dll as installutil and WMI use it (on the WMI stand-in: WMI_REPOSITORY, class files as
    /// stubs/wmi/README.md describes), and its resolution reader behind the licence check.
    /// </summary>
    public class ProviderTests
    {
        static readonly string Bin = AppDomain.CurrentDomain.BaseDirectory;

        static string NewRepository()
        {
            string repo = Path.Combine(Path.GetTempPath(), "mir008-wmi-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(repo, "root", "cimv2"));
            Environment.SetEnvironmentVariable("WMI_REPOSITORY", repo);
            return repo;
        }

        /// <summary>Mono's installutil, run from the provider's folder (where the stand-ins are) as the README does.</summary>
        static void InstallUtil(params string[] args)
        {
            var psi = new ProcessStartInfo("mono", "installutil.exe " + string.Join(" ", args))
            {
                WorkingDirectory = Bin, UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true
            };
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (var p = Process.Start(psi))
            {
                string output = p.StandardOutput.ReadToEnd() + p.StandardError.ReadToEnd();
                p.WaitForExit();
                Assert.True(p.ExitCode == 0 && !output.Contains("Can not create installer"), output);
            }
        }

        static ManagementObject[] Query(string wql)
            => new ManagementObjectSearcher(new ManagementScope(@"root\cimv2"), new ObjectQuery(wql)).Get().Cast<ManagementObject>().ToArray();

        [Fact]
        public void InstallRegistersProviderClassAndExtension()
        {
            string repo = NewRepository();
            InstallUtil("MIRv5_Res.dll");

            var cls = new ManagementClass(@"root\cimv2:ES_MIRv5_CRes");
            string definition = File.ReadAllText(Path.Combine(repo, "root", "cimv2", "ES_MIRv5_CRes.txt"));
            Assert.Contains("ES_MonitorName : string key", definition);
            Assert.Contains("PNPID : string key", definition);
            Assert.Equal(CimType.Boolean, cls.Properties["Primary"].Type);
            var ext = Query("select * from WMI_extension where Name = 'MIRv5_Res'").Single();
            Assert.Equal(Path.Combine(Bin, "MIRv5_Res.dll"), ext["AssemblyPath"]);
        }

        [Fact]
        public void QueryRunsTheEnumeratorWhichGivesItsPlaceholderRowWithoutValidLicence()
        {
            NewRepository();
            InstallUtil("MIRv5_Res.dll");
            string sms = Path.Combine(Path.GetTempPath(), "mir008-ccm-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(sms, "logs"));
            using (var k = Registry.LocalMachine.CreateSubKey(@"Software\Microsoft\SMS\Client\Configuration\Client Properties"))
                k.SetValue("Local SMS Path", sms + Path.DirectorySeparatorChar);
            using (var k = Registry.LocalMachine.CreateSubKey(@"Software\Ralrato\MIR v5 Client"))
            {
                k.SetValue("CompanyName", "Example Co");
                k.SetValue("LicenseKey", "XXXXX-XXXXX-XXXXX-XXXXX-XXXXX");
            }

            var row = Query("select * from ES_MIRv5_CRes").Single();

            Assert.Equal("Data does not exist", row["ES_MonitorName"]);
            Assert.Equal("n/a", row["PNPID"]);
            Assert.Contains("Error in reading Company Name from License Key", File.ReadAllText(Path.Combine(sms, "logs", "MIR5Res.log")));
        }

        [Fact]
        public void QueryWithoutClientSettingsLogsInTheTempFolderAndLeavesNoTempFile()
        {
            NewRepository();
            InstallUtil("MIRv5_Res.dll");
            Registry.LocalMachine.DeleteSubKeyTree(@"Software\Microsoft\SMS\Client\Configuration\Client Properties", false);
            using (var k = Registry.LocalMachine.CreateSubKey(@"Software\Ralrato\MIR v5 Client"))
            {
                k.SetValue("CompanyName", "Example Co");
                k.SetValue("LicenseKey", "XXXXX-XXXXX-XXXXX-XXXXX-XXXXX");
            }
            string[] before = Directory.GetFiles(Path.GetTempPath(), "tmp*.tmp");

            Query("select * from ES_MIRv5_CRes");

            Assert.Equal(Path.GetTempPath(), Path.GetDirectoryName(ResolutionDetails.msLogFileName.Replace('\\', '/')) + "/");
            Assert.Empty(Directory.GetFiles(Path.GetTempPath(), "tmp*.tmp").Except(before));
        }

        [Fact]
        public void UninstallRemovesRegistrationAndMonitorClass()
        {
            string repo = NewRepository();
            File.WriteAllText(Path.Combine(repo, "root", "cimv2", "ES_MIRv5.txt"), "class ES_MIRv5\n  ES_MonitorName : string key\n");
            InstallUtil("MIRv5_Res.dll");
            InstallUtil("/u", "MIRv5_Res.dll");

            var e = Assert.Throws<ManagementException>(() => Query("select * from ES_MIRv5_CRes"));
            Assert.Equal(ManagementStatus.InvalidClass, e.ErrorCode);
            Assert.Empty(Query("select * from WMI_extension"));
            Assert.Throws<ManagementException>(() => new ManagementClass(@"root\cimv2:ES_MIRv5").Get());
        }

        // ReadData and its steps come after the licence check (GetMonitorResolution): called directly.

        const string Config = @"System\CurrentControlSet\Control\GraphicsDrivers\Configuration";

        /// <summary>root\wmi monitors "name|PNP instance|serial|video output", as the WMI monitor classes give them.</summary>
        static void SeedMonitors(params string[] monitors)
        {
            string wmi = Path.Combine(NewRepository(), "root", "wmi");
            Directory.CreateDirectory(wmi);
            string ids = "class WmiMonitorID\n  InstanceName : string key\n  SerialNumberID : uint16[]\n";
            string conn = "class WmiMonitorConnectionParams\n  InstanceName : string key\n  VideoOutputTechnology : uint32\n";
            foreach (var m in monitors.Select(x => x.Split('|')))
            {
                string instance = @"DISPLAY\" + m[0] + @"\" + m[1] + "_0";
                ids += "instance\n  InstanceName = " + instance + "\n" + string.Concat(m[2].PadRight(16, '\0').Select(c => "  SerialNumberID[] = " + (int)c + "\n"));
                conn += "instance\n  InstanceName = " + instance + "\n  VideoOutputTechnology = " + m[3] + "\n";
            }
            File.WriteAllText(Path.Combine(wmi, "WmiMonitorID.txt"), ids);
            File.WriteAllText(Path.Combine(wmi, "WmiMonitorConnectionParams.txt"), conn);
        }

        /// <summary>The display configuration: one key named after its paths, one subkey per path
        /// "width,height,x,y" with one timing subkey per target.</summary>
        static void SeedConfiguration(string name, params string[] paths)
        {
            Registry.LocalMachine.DeleteSubKeyTree(Config, false);
            using (var cfg = Registry.LocalMachine.CreateSubKey(Config + @"\" + name))
            {
                cfg.SetValue("Timestamp", 132000000000000000L, RegistryValueKind.QWord);
                for (int i = 0; i < paths.Length; i++)
                    using (var path = cfg.CreateSubKey(i.ToString("00")))
                    {
                        var v = paths[i].Split(',');
                        path.SetValue("PrimSurfSize.cx", int.Parse(v[0]), RegistryValueKind.DWord);
                        path.SetValue("PrimSurfSize.cy", int.Parse(v[1]), RegistryValueKind.DWord);
                        path.SetValue("Position.cx", int.Parse(v[2]), RegistryValueKind.DWord);
                        path.SetValue("Position.cy", int.Parse(v[3]), RegistryValueKind.DWord);
                        foreach (var n in new[] { "ColorBasis", "PixelFormat", "Stride" }) path.SetValue(n, 1, RegistryValueKind.DWord);
                        for (int t = 0; t < (v.Length > 4 ? int.Parse(v[4]) : 1); t++)
                            using (var target = path.CreateSubKey(t.ToString("00")))
                                foreach (var n in new[] { "Flags", "PixelRate", "Rotation", "Scaling", "VideoStandard" }) target.SetValue(n, 1, RegistryValueKind.DWord);
                    }
            }
        }

        static ResolutionDetails.Res_data[] ReadData()
        {
            ResolutionDetails.msLogFileName = Path.Combine(Path.GetTempPath(), "mir008-" + Guid.NewGuid().ToString("N") + ".log");
            const BindingFlags f = BindingFlags.NonPublic | BindingFlags.Static;
            typeof(ResolutionDetails).GetMethod("ReadData", f).Invoke(null, null);
            int count = (int)typeof(ResolutionDetails).GetField("Mon_count", f).GetValue(null);
            return ((ResolutionDetails.Res_data[])typeof(ResolutionDetails).GetField("goMon", f).GetValue(null)).Take(count).ToArray();
        }

        // Mono's registry gives key names back lower-cased: the monitor names are seeded that way.

        [Fact]
        public void ResolutionReaderOneMonitor()
        {
            SeedMonitors(@"del40a0|4&1a2b&0&UID256|J3W8D45|10");
            SeedConfiguration("del40a0j3w8d45_00_07e4_3c^1a2b3c", "1920,1080,0,0");

            var m = ReadData().Single();

            Assert.Equal(("1920", "1080", "0", "0", true, false), (m.sCurrentRes_Horiz, m.sCurrentRes_Vert, m.sPosition_Horiz, m.sPosition_Vert, m.bPrimary, m.bCloned));
            Assert.Equal("External display port", m.sVideoOutput);
            Assert.Matches(@"^\d{14}\.000000[+-]\d{3}$", m.sDateChecked);   // a CIM datetime in every time zone
        }

        [Fact]
        public void ResolutionReaderTwoExtendedMonitors()
        {
            SeedMonitors("del40a0|4&1a2b&0&UID256|sn0001|10", "sam0f9a|4&1a2b&0&UID257|sn0002|5");
            SeedConfiguration("del40a0sn0001_00_07e4_3c^1a2b3c+sam0f9asn0002_00_07e4_3c^4d5e6f", "1920,1080,0,0", "1280,1024,1920,0");

            var m = ReadData();

            Assert.Equal(("1920", "1080", "0", "0", true, false), (m[0].sCurrentRes_Horiz, m[0].sCurrentRes_Vert, m[0].sPosition_Horiz, m[0].sPosition_Vert, m[0].bPrimary, m[0].bCloned));
            Assert.Equal(("1280", "1024", "1920", "0", false, false), (m[1].sCurrentRes_Horiz, m[1].sCurrentRes_Vert, m[1].sPosition_Horiz, m[1].sPosition_Vert, m[1].bPrimary, m[1].bCloned));
        }

        [Fact]
        public void ResolutionReaderTwoClonedMonitorsBesideAnExtendedOne()
        {
            SeedMonitors("del40a0|4&1a2b&0&UID256|sn0001|10", "sam0f9a|4&1a2b&0&UID257|sn0002|5", "len6543|4&1a2b&0&UID258|sn0003|0");
            SeedConfiguration("del40a0sn0001_00_07e4_3c^1a2b*sam0f9asn0002_01_07e4_3c^4d5e+len6543sn0003_00_07e4_3c^7a8b",
                "1920,1080,0,0,2", "1600,900,1920,0");

            var m = ReadData();

            Assert.Equal(("1920", "1080", "0", "0", true, true), (m[0].sCurrentRes_Horiz, m[0].sCurrentRes_Vert, m[0].sPosition_Horiz, m[0].sPosition_Vert, m[0].bPrimary, m[0].bCloned));
            Assert.Equal(("1920", "1080", "0", "0", true, true), (m[1].sCurrentRes_Horiz, m[1].sCurrentRes_Vert, m[1].sPosition_Horiz, m[1].sPosition_Vert, m[1].bPrimary, m[1].bCloned));
            Assert.Equal(("1600", "900", "1920", "0", false, false), (m[2].sCurrentRes_Horiz, m[2].sCurrentRes_Vert, m[2].sPosition_Horiz, m[2].sPosition_Vert, m[2].bPrimary, m[2].bCloned));
        }
    }
}
