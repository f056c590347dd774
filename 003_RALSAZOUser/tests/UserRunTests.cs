using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Management;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using Xunit;

namespace RALSAZO_User.Tests
{
    /// <summary>
    /// One WMI repository for this class; the tests run one after another (static run state).
    /// </summary>
    public class UserRunTests
    {
        static readonly string Dir = Path.Combine(Path.GetTempPath(), "eruser-" + Guid.NewGuid().ToString("N"));
        static readonly string Repository = Path.Combine(Dir, "wmi");
        const string OtherDomain = "OTHERDOM", OtherUser = "other-" + "user";

        public UserRunTests()
        {
            Directory.CreateDirectory(Path.Combine(Dir, "logs"));
            Directory.CreateDirectory(Repository);
            Environment.SetEnvironmentVariable("WMI_REPOSITORY", Repository);
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"Software\Microsoft\SMS\Client\Configuration\Client Properties"))
                key.SetValue("Local SMS Path", Dir + "/");
        }

        static List<ManagementObject> Rows(string scope, string cls)
        {
            return new ManagementClass(new ManagementScope(scope), new ManagementPath(cls), null).GetInstances().Cast<ManagementObject>().ToList();
        }

        static ManagementObject Status(string module)
        {
            return Rows(RalratoUtils.RalratoScope, RalratoUtils.strRALSAZO).Single(r => (string)r["Module"] == module);
        }

        /// <summary>Defines the class (from the values' types, keyed by the first) when absent, then adds one instance.</summary>
        static void Seed(string scope, string cls, params object[] nameValues)
        {
            ManagementScope ms = new ManagementScope(scope);
            ManagementClass mc = new ManagementClass(ms, new ManagementPath(cls), null);
            try { mc.Get(); }
            catch (ManagementException)
            {
                mc = new ManagementClass(ms, new ManagementPath(String.Empty), null);
                mc["__class"] = cls;
                for (int i = 0; i < nameValues.Length; i += 2)
                {
                    object v = nameValues[i + 1];
                    CimType t = v is bool ? CimType.Boolean : v is uint ? CimType.UInt32 : v is ulong ? CimType.UInt64 : CimType.String;
                    mc.Properties.Add((string)nameValues[i], t, false);
                    if (i == 0) mc.Properties[(string)nameValues[i]].Qualifiers.Add("Key", true);
                }
                mc.Put();
                mc = new ManagementClass(ms, new ManagementPath(cls), null);
            }
            ManagementObject mo = mc.CreateInstance();
            for (int i = 0; i < nameValues.Length; i += 2)
                mo[(string)nameValues[i]] = nameValues[i + 1];
            mo.Put();
        }

        /// <summary>
        /// Licence check in force: Run with no key prepares the classes and status rows and stops there;
        /// the licensed part of the run is then called directly for the one module, after a row of
        /// another user and a stale row of the current user are seeded.
        /// </summary>
        static void RunPastLicence(RalratoModuleType module, params object[] otherUserRow)
        {
            Logger.Initialize(false);
            Dictionary<RalratoModuleType, bool> modules = Enum.GetValues(typeof(RalratoModuleType)).Cast<RalratoModuleType>().ToDictionary(m => m, m => m == module);
            string key = "", company = "";
            EWR_Plus.Run(ref key, ref company, ref modules);
            Environment.ExitCode = 0;
            // The status entry as the reset before the check leaves an enabled module.
            EWR_Plus.EWR5Objects[module.ToString()]["Error"] = RalratoUtils.strNotAvailable;
            Seed(RalratoUtils.RalratoScope, module.ToString(), new object[] { "UserDomain", OtherDomain, "UserName", OtherUser }.Concat(otherUserRow).ToArray());
            Seed(RalratoUtils.RalratoScope, module.ToString(), new object[] { "UserDomain", Logger.CurrentUserDomain, "UserName", Logger.CurrentUserName }.Concat(otherUserRow).ToArray());
            EWR_Plus.CollectAndWrite(modules);
        }

        static List<ManagementObject> CurrentUserRows(RalratoModuleType module)
        {
            return Rows(RalratoUtils.RalratoScope, module.ToString()).Where(r => (string)r["UserName"] == Logger.CurrentUserName).ToList();
        }

        static void AssertOtherUserRowStays(RalratoModuleType module)
        {
            Assert.Single(Rows(RalratoUtils.RalratoScope, module.ToString()), r => (string)r["UserDomain"] == OtherDomain && (string)r["UserName"] == OtherUser);
        }

        [Fact]
        public void AutoRunWithInvalidKeyMarksEveryModuleAndExitsWith12()
        {
            string run = Path.Combine(Dir, "run");
            Directory.CreateDirectory(run);
            foreach (string file in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory).Where(f => f.EndsWith(".dll") || f.EndsWith(".so") || f.EndsWith("ER-User.exe")))
                File.Copy(file, Path.Combine(run, Path.GetFileName(file)), true);
            File.WriteAllText(Path.Combine(run, "ER-User.exe.config"), "<?xml version=\"1.0\" encoding=\"utf-8\"?><configuration><appSettings>" +
                "<add key=\"LicenseKey\" value=\"AAAAA-BBBBB-CCCCC-DDDDD-EEEEE\"/><add key=\"CompanyName\" value=\"Acme\"/>" +
                string.Concat(Enum.GetNames(typeof(RalratoModuleType)).Select(m => "<add key=\"" + m + "\" value=\"true\"/>")) + "</appSettings></configuration>");
            ProcessStartInfo start = new ProcessStartInfo("xvfb-run", "-a mono \"" + Path.Combine(run, "ER-User.exe") + "\" -a") { UseShellExecute = false };
            start.EnvironmentVariables["WMI_REPOSITORY"] = Repository;
            start.EnvironmentVariables["TMPDIR"] = run;
            using (Process p = Process.Start(start))
            {
                p.WaitForExit();
                Assert.Equal(12, p.ExitCode);
            }
            foreach (string module in Enum.GetNames(typeof(RalratoModuleType)))
            {
                Assert.Equal("License Key Invalid.", Status(module)["Error"]);
                Assert.Equal("False", Status(module)["Enabled"]);
            }
            Assert.Equal("Invalid", Status(RalratoUtils.strMain)["License"]);
            Assert.Equal("Exit Code: 12 - ERROR_INVALID_ACCESS", Status(RalratoUtils.strMain)["Error"]);
        }

        [Fact]
        public void InteractiveRunClosesTheWaitWindowAndShowsTheStatusForm()
        {
            // Collection run once in this process ends before the process's first window is up.
            Logger.Initialize(false);
            Dictionary<RalratoModuleType, bool> modules = new Dictionary<RalratoModuleType, bool>();
            string key = "", company = "";
            EWR_Plus.Run(ref key, ref company, ref modules);
            Exception error = null;
            Thread main = new Thread(() => { try { typeof(Form1).Assembly.EntryPoint.Invoke(null, null); } catch (Exception e) { error = e; } });
            main.SetApartmentState(ApartmentState.STA);
            main.Start();
            Form1 form = null;
            for (int i = 0; i < 600 && form == null && main.IsAlive; i++)
            {
                Thread.Sleep(100);
                form = Application.OpenForms.OfType<Form1>().FirstOrDefault();
            }
            Environment.ExitCode = 0;
            Assert.Null(error);
            Assert.NotNull(form);
            Assert.DoesNotContain(Application.OpenForms.Cast<Form>(), f => f is LoadingForm);
            form.Invoke(new MethodInvoker(form.Close));
            Assert.True(main.Join(10000));
        }

        [Fact]
        public void ProxyReplacesTheCurrentUsersRowFromInternetSettings()
        {
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(@"Software\Microsoft\Windows\CurrentVersion\Internet Settings"))
            {
                key.SetValue("ProxyEnable", 1, RegistryValueKind.DWord);
                key.SetValue("ProxyServer", "proxy.test:8080");
                key.SetValue("ProxyOverride", "<local>");
            }
            RunPastLicence(RalratoModuleType.ESP_Proxy, "ProxyServer", "old:1");
            ManagementObject row = Assert.Single(CurrentUserRows(RalratoModuleType.ESP_Proxy));
            Assert.Equal("proxy.test:8080", row["ProxyServer"]);
            Assert.Equal("<local>", row["ProxyOverride"]);
            Assert.Equal("True", row["ProxyEnable"]);
            AssertOtherUserRowStays(RalratoModuleType.ESP_Proxy);
            Assert.Equal("Success", Status("ESP_Proxy")["Error"]);
        }

        [Fact]
        public void UserARPWritesOneRowPerUninstallKey()
        {
            string product = "{" + Guid.NewGuid().ToString() + "}", product32 = "{" + Guid.NewGuid().ToString() + "}";
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(@"Software\Microsoft\Windows\CurrentVersion\Uninstall\" + product))
            {
                key.SetValue("DisplayName", "Tool");
                key.SetValue("Publisher", "Maker");
                key.SetValue("DisplayVersion", "2.1");
            }
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(@"Software\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall\" + product32))
                key.SetValue("DisplayName", "Tool32");
            RunPastLicence(RalratoModuleType.ESP_UserARP, "ProductId", "gone");
            List<ManagementObject> rows = CurrentUserRows(RalratoModuleType.ESP_UserARP);
            Assert.DoesNotContain(rows, r => (string)r["ProductId"] == "gone");
            ManagementObject row = Assert.Single(rows, r => (string)r["ProductId"] == product);
            Assert.Equal("Tool", row["DisplayName"]);
            Assert.Equal("Maker", row["Publisher"]);
            Assert.Equal("2.1", row["Version"]);
            Assert.Equal("[Not Available]", row["InstallDate"]);
            Assert.Equal("x64", row["Architecture"]);
            Assert.Equal("x86", Assert.Single(rows, r => (string)r["ProductId"] == product32)["Architecture"]);
            AssertOtherUserRowStays(RalratoModuleType.ESP_UserARP);
        }

        [Fact]
        public void UserPrinterWritesTheCurrentUsersPrinters()
        {
            Seed(RalratoUtils.cimv2Scope, "Win32_Printer", "DeviceID", "Office", "PortName", "IP_10", "DriverName", "Generic", "Location", "Floor 2",
                "Comment", "", "ServerName", @"\\print", "ShareName", "office", "Network", true, "Default", false);
            RunPastLicence(RalratoModuleType.ESP_UserPrinter, "DeviceId", "Old printer");
            ManagementObject row = Assert.Single(CurrentUserRows(RalratoModuleType.ESP_UserPrinter));
            Assert.Equal("Office", row["DeviceId"]);
            Assert.Equal("Floor 2", row["Location"]);
            Assert.Equal(@"\\print", row["ServerName"]);
            Assert.Equal("True", row["IsNetworkPrinter"]);
            Assert.Equal("False", row["IsDefaultPrinter"]);
            AssertOtherUserRowStays(RalratoModuleType.ESP_UserPrinter);
            Assert.Equal("Success", Status("ESP_UserPrinter")["Error"]);
        }

        [Fact]
        public void UserDriveJoinsLogicalMappedAndConnectedDrives()
        {
            Registry.CurrentUser.DeleteSubKeyTree("Network", false);
            Seed(RalratoUtils.cimv2Scope, "Win32_LogicalDisk", "DeviceID", "C:", "Compressed", false, "Description", "Local Fixed Disk", "DriveType", 3u,
                "FileSystem", "NTFS", "FreeSpace", 10ul, "MediaType", 12u, "Name", "C:", "ProviderName", "", "Size", 20ul, "VolumeName", "OS", "VolumeSerialNumber", "AB12");
            Seed(RalratoUtils.cimv2Scope, "Win32_LogicalDisk", "DeviceID", "M:", "Compressed", false, "Description", "Network Connection", "DriveType", 4u,
                "FileSystem", "NTFS", "FreeSpace", 1ul, "MediaType", 0u, "Name", "M:", "ProviderName", @"\\srv\home", "Size", 2ul, "VolumeName", "Home", "VolumeSerialNumber", "EF56");
            Seed(RalratoUtils.cimv2Scope, "Win32_NetworkConnection", "LocalName", "C:");
            Seed(RalratoUtils.cimv2Scope, "Win32_NetworkConnection", "LocalName", "M:");
            Seed(RalratoUtils.cimv2Scope, "Win32_MappedLogicalDisk", "DeviceID", "Y:", "Compressed", false, "FileSystem", "NTFS", "ProviderName", @"\\srv\data",
                "VolumeName", "Data", "FreeSpace", 5ul, "VolumeSerialNumber", "CD34", "Size", 8ul);
            Seed(RalratoUtils.cimv2Scope, "Win32_MappedLogicalDisk", "DeviceID", "M:");
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(@"Network\M"))
                key.SetValue("RemotePath", @"\\srv\home");
            RunPastLicence(RalratoModuleType.ESP_UserDrive, "DeviceID", "Q:");
            List<ManagementObject> rows = CurrentUserRows(RalratoModuleType.ESP_UserDrive);
            Assert.Equal(new[] { "C:", "M:", "Y:" }, rows.Select(r => (string)r["DeviceID"]).OrderBy(d => d));
            ManagementObject local = rows.Single(r => (string)r["DeviceID"] == "C:");
            Assert.Equal("Local Disk", local["DriveType"]);
            Assert.Equal("FixedMedia", local["MediaType"]);
            Assert.Equal(3, local["DetectionMethod"]);
            ManagementObject mapped = rows.Single(r => (string)r["DeviceID"] == "Y:");
            Assert.Equal("Share", mapped["DriveType"]);
            Assert.Equal("Data", mapped["VolumeName"]);
            Assert.Equal(@"\\srv\data", mapped["ProviderName"]);
            // a drive in every source, HKCU\Network too, is the logical disk's row
            ManagementObject network = rows.Single(r => (string)r["DeviceID"] == "M:");
            Assert.Equal(15, network["DetectionMethod"]);
            Assert.Equal("Network Drive", network["DriveType"]);
            Assert.Equal("Home", network["VolumeName"]);
            AssertOtherUserRowStays(RalratoModuleType.ESP_UserDrive);
            Assert.Equal("Success", Status("ESP_UserDrive")["Error"]);
        }
    }
}
