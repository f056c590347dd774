/*
 * Defines the record shapes for machine inventory data and the constants used to gather it. Each
 * record class derives from RALSAZO_T and starts every field at a placeholder: the not-available
 * text, "False", zero or a fixed sentinel date. Each also publishes a static __keys array naming
 * the fields that together identify one record. RalratoUtils holds the WMI namespace paths,
 * registry root values, lookup tables for share types, drive types and SDDL account abbreviations,
 * and two tables tying each module type to its record class. The record constructors read their
 * placeholders from RalratoUtils, whose static fields are set up before first use.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data.Common;
using System.Data.SqlClient;
using System.Data.Sql;
using System.Data.SqlTypes;
using System.DirectoryServices;
using System.DirectoryServices.AccountManagement;
using System.IO;
using System.IO.Compression;
using System.Management;
using System.Reflection;
using System.Security.Principal;
using System.Windows.Forms;
using Microsoft.Win32;

namespace QuaviVel
{
    /// <summary>
    /// Run status of one module. A fresh instance reports Success, N/A and an Invalid license until
    /// a caller overwrites these fields.
    /// </summary>
    internal class RALSAZO_Module
    {
        #region Fields
        public string Module;
        public string Enabled;
        public string Error;
        public DateTime EWRLastRunDate;
        public string EWRLastUser;
        public string EWRVersion;
        public string License;
        public string LogFileLocation;

        /// <summary>
        /// Module alone identifies a status row; nameof keeps the key text in step if the field is
        /// renamed.
        /// </summary>
        public static readonly string[] __keys = new string[] { nameof(Module) };
        #endregion

        public RALSAZO_Module()
        {
            // Module starts as the not-available text, so an instance whose name is never set keys
            // on that placeholder.
            Module = RalratoUtils.strNotAvailable;
            Enabled = RalratoUtils.strNotApplicable;
            Error = RalratoUtils.strSuccess;
            EWRLastRunDate = RalratoUtils.dateNotAvailable;
            // The Logger values are copied when the instance is built, so a later change to
            // Logger.CurrentUser or Logger.Version does not reach an existing object.
            EWRLastUser = Logger.CurrentUser;
            EWRVersion = Logger.Version;
            // Enum ToString yields the member name, so License holds the text "Invalid" rather
            // than a number.
            License = LicenseType.Invalid.ToString();
            LogFileLocation = Logger.LogFile;
        }
    }

    /// <summary>
    /// Base of every record type here. None of the derived constructors touch __exists, so each new
    /// record starts with it false.
    /// </summary>
    internal class RALSAZO_T
    {
        #region Fields
        public bool __exists;
        #endregion

        public RALSAZO_T()
        {
            __exists = false;
        }
    }

    /// <summary>
    /// Adds a last-run date for per-user records. Of the classes here only Proxy_T derives from it,
    /// so only proxy rows carry that date.
    /// </summary>
    internal class User_RALSAZO_T : RALSAZO_T
    {
        #region Fields
        public DateTime EWRLastRunDate;
        #endregion

        public User_RALSAZO_T()
        {
            EWRLastRunDate = RalratoUtils.dateNotAvailable;
        }
    }

    /// <summary>
    /// One network adapter, keyed on Name plus MACAddress, so two adapters with the same name stay
    /// distinct by address.
    /// </summary>
    internal class NetworkInterfaceCard_T : RALSAZO_T
    {
        #region Fields
        public string Name;
        public string MACAddress;
        public string PowerWakeDeviceInstanceName;
        public string PowerWakeEnable;
        public string PowerWakeActive;
        public string WakeOnMagicPacketOnlyEnable;
        public string WakeOnMagicPacketOnlyActive;

        public static readonly string[] __keys = new string[] { nameof(Name), nameof(MACAddress) };
        #endregion

        public NetworkInterfaceCard_T()
        {
            Name = RalratoUtils.strNotAvailable;
            MACAddress = RalratoUtils.strNotAvailable;
            PowerWakeDeviceInstanceName = RalratoUtils.strNotAvailable;
            // bool.ToString gives "False" or "True" whatever the culture. These flags are strings,
            // so callers compare text rather than booleans.
            PowerWakeEnable = false.ToString();
            PowerWakeActive = false.ToString();
            WakeOnMagicPacketOnlyEnable = false.ToString();
            WakeOnMagicPacketOnlyActive = false.ToString();
        }
    }

    /// <summary>
    /// Proxy settings for one user, keyed on domain plus user name. It inherits EWRLastRunDate and
    /// __exists through its base classes.
    /// </summary>
    internal class Proxy_T : User_RALSAZO_T
    {
        #region Fields
        public string UserDomain;
        public string UserName;
        public string ProxyEnable;
        public string ProxyServer;
        public string ProxyOverride;
        public string AutoConfigProxy;
        public string MigrateProxy;

        /// <summary>
        /// Neither base class declares __keys, so this is the only key list in Proxy_T's chain.
        /// </summary>
        public static readonly string[] __keys = new string[] { nameof(UserDomain), nameof(UserName) };
        #endregion

        public Proxy_T()
        {
            UserDomain = RalratoUtils.strNotAvailable;
            UserName = RalratoUtils.strNotAvailable;
            ProxyEnable = false.ToString();
            ProxyServer = RalratoUtils.strNotAvailable;
            ProxyOverride = RalratoUtils.strNotAvailable;
            AutoConfigProxy = RalratoUtils.strNotAvailable;
            MigrateProxy = false.ToString();
        }
    }

    /// <summary>
    /// One package program run. User, package and program IDs together form the key, so the same
    /// program run by two users gives two records.
    /// </summary>
    internal class CM12Package_T : RALSAZO_T
    {
        #region Fields
        public string UserID;
        public string PackageID;
        public string ProgramID;
        public DateTime RunStartTime;
        public string State;
        public string SuccessOrFailureCode;
        public string SuccessOrFailureReason;

        public static readonly string[] __keys = new string[] { nameof(UserID), nameof(PackageID), nameof(ProgramID) };
        #endregion

        public CM12Package_T()
        {
            UserID = RalratoUtils.strNotAvailable;
            PackageID = RalratoUtils.strNotAvailable;
            ProgramID = RalratoUtils.strNotAvailable;
            RunStartTime = RalratoUtils.dateNotAvailable;
            State = RalratoUtils.strNotAvailable;
            SuccessOrFailureCode = RalratoUtils.strNotAvailable;
            SuccessOrFailureReason = RalratoUtils.strNotAvailable;
        }
    }

    /// <summary>
    /// One application deployment. The key includes IsMachineTarget and Revision, so machine- and
    /// user-targeted entries, and each revision of one Id, are separate rows.
    /// </summary>
    internal class CM12Application_T : RALSAZO_T
    {
        #region Fields
        // http://msdn.microsoft.com/en-us/library/cc145893.aspx
        public string Id;
        // https://msdn.microsoft.com/en-us/library/jj899795.aspx
        public string InstallState;
        public string IsMachineTarget;
        public string IsPreflightOnly;
        /// <summary>
        /// Every date field starts at dateNotAvailable, so "never read" is detected by equality
        /// with that constant, not by DateTime.MinValue.
        /// </summary>
        public DateTime LastEvalTime;
        public DateTime LastInstallTime;
        public string Name;
        public string Publisher;
        public DateTime ReleaseDate;
        public string Revision;
        public string SoftwareVersion;
        public DateTime StartTime;
        public string UserUIExperience;

        public static readonly string[] __keys = new string[] { nameof(Id), nameof(IsMachineTarget), nameof(Revision) };
        #endregion

        public CM12Application_T()
        {
            Id = RalratoUtils.strNotAvailable;
            InstallState = RalratoUtils.strNotAvailable;
            IsMachineTarget = false.ToString();
            IsPreflightOnly = false.ToString();
            LastEvalTime = RalratoUtils.dateNotAvailable;
            LastInstallTime = RalratoUtils.dateNotAvailable;
            Name = RalratoUtils.strNotAvailable;
            Publisher = RalratoUtils.strNotAvailable;
            ReleaseDate = RalratoUtils.dateNotAvailable;
            Revision = RalratoUtils.strNotAvailable;
            SoftwareVersion = RalratoUtils.strNotAvailable;
            StartTime = RalratoUtils.dateNotAvailable; 
            UserUIExperience = false.ToString();
        }
    }

    /// <summary>
    /// One local account, keyed on Domain plus Name. Status flags such as Disabled and Lockout are
    /// text that starts as "False".
    /// </summary>
    internal class LocalUser_T : RALSAZO_T
    {
        #region Fields
        public string Caption;
        public string Description;
        public string Disabled;
        public string Domain;
        public string FullName;
        public string Lockout;
        public string Name;
        public string PasswordChangeable;
        public string PasswordExpires;
        public string SID;
        public string WellKnownUser;

        public static readonly string[] __keys = new string[] { nameof(Domain), nameof(Name) };
        #endregion

        public LocalUser_T()
        {
            Caption = RalratoUtils.strNotAvailable;
            Description = RalratoUtils.strNotAvailable;
            Disabled = false.ToString();
            Domain = RalratoUtils.strNotAvailable;
            FullName = RalratoUtils.strNotAvailable;
            Lockout = false.ToString();
            Name = RalratoUtils.strNotAvailable;
            PasswordChangeable = false.ToString();
            PasswordExpires = false.ToString();
            SID = RalratoUtils.strNotAvailable;
            WellKnownUser = false.ToString();
        }
    }

    /// <summary>
    /// One membership of a user in a local group. The key is user name, user domain and group name,
    /// so a user in three groups gives three rows.
    /// </summary>
    internal class LocalGroup_T : RALSAZO_T
    {
        #region Fields
        public string UserName;
        public string Category;
        public string UserDomain;
        public string LocalGroupName;
        public string Type;
        public string SID;
        public string WellKnownGroup;

        public static readonly string[] __keys = new string[] { nameof(UserName), nameof(UserDomain), nameof(LocalGroupName) };
        #endregion

        public LocalGroup_T()
        {
            UserName = RalratoUtils.strNotAvailable;
            Category = RalratoUtils.strNotAvailable;
            UserDomain = RalratoUtils.strNotAvailable;
            LocalGroupName = RalratoUtils.strNotAvailable;
            Type = RalratoUtils.strNotAvailable;
            SID = RalratoUtils.strNotAvailable;
            WellKnownGroup = false.ToString();
        }
    }

    /// <summary>
    /// One SQL Server component within an instance, keyed on instance plus component. Version, port
    /// and the other details are kept as the text read, not parsed values.
    /// </summary>
    internal class SQL_T : RALSAZO_T
    {
        #region Fields
        public string SQLInstance;
        public string Component;
        public string Edition;
        public string Version;
        public string PatchLevel;
        public string Collation;
        public string TCPPort;
        public string Directory;
        public string Architecture;

        public static readonly string[] __keys = new string[] { nameof(SQLInstance), nameof(Component) };
        #endregion

        public SQL_T()
        {
            SQLInstance = RalratoUtils.strNotAvailable;
            Component = RalratoUtils.strNotAvailable;
            Edition = RalratoUtils.strNotAvailable;
            Version = RalratoUtils.strNotAvailable;
            PatchLevel = RalratoUtils.strNotAvailable;
            Collation = RalratoUtils.strNotAvailable;
            TCPPort = RalratoUtils.strNotAvailable;
            Directory = RalratoUtils.strNotAvailable;
            Architecture = RalratoUtils.strNotAvailable;
        }
    }

    /// <summary>
    /// One database on a server with its compatibility level held as text; server and database name
    /// form the key.
    /// </summary>
    internal class Database_T : RALSAZO_T
    {
        #region Fields
        public string SQLServerName;
        public string DatabaseName;
        public string CompatibilityLevel;

        public static readonly string[] __keys = new string[] { nameof(SQLServerName), nameof(DatabaseName) };
        #endregion

        public Database_T()
        {
            SQLServerName = RalratoUtils.strNotAvailable;
            DatabaseName = RalratoUtils.strNotAvailable;
            CompatibilityLevel = RalratoUtils.strNotAvailable;
        }
    }

    /// <summary>
    /// One share, keyed on Name alone, so two entries with the same name cannot be told apart by
    /// key.
    /// </summary>
    internal class Share_T : RALSAZO_T
    {
        #region Fields
        public string Caption;
        public string Name;
        public string Path;
        public string Type;

        public static readonly string[] __keys = new string[] { nameof(Name) };
        #endregion

        public Share_T()
        {
            Caption = RalratoUtils.strNotAvailable;
            Name = RalratoUtils.strNotAvailable;
            Path = RalratoUtils.strNotAvailable;
            Type = RalratoUtils.strNotAvailable;
        }
    }

    /// <summary>
    /// One access entry on a share, keyed on share name plus trustee domain and name.
    /// </summary>
    internal class SharePerm_T : RALSAZO_T
    {
        #region Fields
        public string Access;
        public string Allowed;
        public string TrusteeDomain;
        public string ShareName;
        public string TrusteeName;

        public static readonly string[] __keys = new string[] { nameof(TrusteeDomain), nameof(ShareName), nameof(TrusteeName) };
        #endregion

        public SharePerm_T()
        {
            Allowed = false.ToString();
            // The trustee domain defaults to this computer's name rather than the not-available
            // text. An entry whose domain is never filled in is therefore keyed as an account of
            // this machine.
            TrusteeDomain = Environment.MachineName;
            ShareName = RalratoUtils.strNotAvailable;
            TrusteeName = RalratoUtils.strNotAvailable;
            Access = RalratoUtils.strNotAvailable;
        }
    }

    /// <summary>
    /// One IIS 6 virtual directory, keyed on Name alone. ElementType is a fixed label, as in
    /// IIS7_T, so rows of both kinds can be told apart in one list.
    /// </summary>
    internal class IIS6_T : RALSAZO_T
    {
        #region Fields
        public string AppFriendlyName;
        public string AppPoolId;
        public string ElementType;
        public string Name;
        public string Path;
        public string SiteName;

        public static readonly string[] __keys = new string[] { nameof(Name) };
        #endregion

        public IIS6_T()
        {
            AppFriendlyName = RalratoUtils.strNotAvailable;
            AppPoolId = RalratoUtils.strNotAvailable;
            ElementType = "IIS 6 Virtual Directory";
            Name = RalratoUtils.strNotAvailable;
            Path = RalratoUtils.strNotAvailable;
            SiteName = RalratoUtils.strNotAvailable;
        }
    }

    /// <summary>
    /// One IIS 7 virtual directory. The key joins application path, path and site name, since one
    /// path can appear under several sites and applications.
    /// </summary>
    internal class IIS7_T : RALSAZO_T
    {
        #region Fields
        public string ApplicationPath;
        public string ApplicationPool;
        public string ElementType;
        public string Path;
        public string PhysicalPath;
        public string SiteName;

        public static readonly string[] __keys = new string[] { nameof(ApplicationPath), nameof(Path), nameof(SiteName) };
        #endregion

        public IIS7_T()
        {
            ApplicationPath = RalratoUtils.strNotAvailable;
            ApplicationPool = RalratoUtils.strNotAvailable;
            ElementType = "IIS 7 Virtual Directory";
            Path = RalratoUtils.strNotAvailable;
            PhysicalPath = RalratoUtils.strNotAvailable;
            SiteName = RalratoUtils.strNotAvailable;
        }
    }

    /// <summary>
    /// One volume, keyed on Caption plus DeviceID. Capacity and FreeSpace start at zero, so an
    /// unread volume and one reporting zero look alike.
    /// </summary>
    internal class Volume_T : RALSAZO_T
    {
        #region Fields
        public string BootVolume;
        public ulong Capacity;
        public string Caption;
        public string DeviceID;
        public string DriveLetter;
        public string DriveType;
        public ulong FreeSpace;
        public string Label;
        public string SerialNumber;
        public string SystemVolume;

        public static readonly string[] __keys = new string[] { nameof(Caption), nameof(DeviceID) };
        #endregion

        public Volume_T()
        {
            BootVolume = false.ToString();
            Capacity = 0;
            Caption = RalratoUtils.strNotAvailable;
            DeviceID = RalratoUtils.strNotAvailable;
            DriveLetter = RalratoUtils.strNotAvailable;
            DriveType = RalratoUtils.strNotAvailable;
            FreeSpace = 0;
            Label = RalratoUtils.strNotAvailable;
            SerialNumber = RalratoUtils.strNotAvailable;
            SystemVolume = false.ToString();
        }
    }

    /// <summary>
    /// static class for RALSAZO
    /// </summary>
    internal static class RalratoUtils
    {
        #region Fields
        #region WMI Namespaces and Classes
        /// <summary>
        /// Names spliced into the custom namespace paths below; changing one moves RalratoScope or
        /// EWR5Scope with it.
        /// </summary>
        public static readonly string strRALSAZO = "RALSAZO";
        public static readonly string strRalrato = "Ralrato";

        /// <summary>
        /// Static initialisers run in text order, so rootScope must stay above the scopes built
        /// from it. If it moved below them it would still be null there, and ccmScope would become
        /// just \ccm.
        /// </summary>
        public static readonly string rootScope = @"\root";
        public static readonly string ccmScope = rootScope + @"\ccm";
        public static readonly string cimv2Scope = rootScope + @"\cimv2";
        public static readonly string defaultScope = rootScope + @"\default";
        /// <summary>
        /// IIS7AndUp is true when the OS major version is 6 or more: major version 10 gives true
        /// and 5 gives false. The IIS6_T and IIS7_T records match those two cases.
        /// </summary>
        public static readonly string microsoftIISv2Scope = rootScope + @"\MicrosoftIISv2";
        public static readonly string webAdministrationScope = rootScope + @"\WebAdministration";
        public static readonly string wmiScope = rootScope + @"\wmi";

        // RALSAZO Scopes
        public static readonly string RalratoScope = rootScope + @"\" + strRalrato;
        /// <summary>
        /// Built by concatenation: ccmScope is \root\ccm, so clientSDKScope is \root\ccm\clientSDK,
        /// and smsScope is \root\cimv2\sms.
        /// </summary>
        public static readonly string clientSDKScope = ccmScope + @"\clientSDK";
        public static readonly string smsScope = cimv2Scope + @"\sms";
        /// <summary>
        /// Nests the module name under cimv2, giving \root\cimv2\RALSAZO; RalratoScope, by
        /// contrast, sits directly under root as \root\Ralrato.
        /// </summary>
        public static readonly string EWR5Scope = cimv2Scope + @"\" + strRALSAZO;
        #endregion

        public static readonly string strMain = "Main";
        public static readonly string strModules = "Modules";

        #region Account Maintenance Fields
        /// <summary>
        /// This is read on each use from the identity running the process. WindowsIdentity
        /// returns null here for an account whose SID has no domain part, such as a built-in
        /// service account. Any use must allow for that.
        /// </summary>
        public static SecurityIdentifier AccountDomainSid => WindowsIdentity.GetCurrent().User.AccountDomainSid;

        /// <summary>
        /// SecurityIdentifier accepts a null domain SID for these well-known types, since their
        /// value does not depend on a domain.
        /// </summary>
        public static readonly SecurityIdentifier LocalSystemSID = new SecurityIdentifier(WellKnownSidType.LocalSystemSid, null);

        /// <summary>
        /// Relative IDs are held as text so they can be compared with the last part of a SID's
        /// string form; a SID string ending in -500 matches AdministratorSIDSuffix.
        /// </summary>
        public static readonly string AdministratorSIDSuffix = "500";
        public static readonly string GuestSIDSuffix = "501";
        public static readonly string KrbtgtSIDSuffix = "502";

        public static readonly SecurityIdentifier CreatorOwnerSID = new SecurityIdentifier(WellKnownSidType.CreatorOwnerSid, null);
        public static readonly SecurityIdentifier InteractiveSID = new SecurityIdentifier(WellKnownSidType.InteractiveSid, null);
        public static readonly SecurityIdentifier AnonymousSID = new SecurityIdentifier(WellKnownSidType.AnonymousSid, null);

        /// <summary>
        /// Both lists start empty and are shared, writable statics. List&lt;T&gt; is not
        /// synchronised, so filling them from several threads at once needs outside locking.
        /// </summary>
        public static List<string> WellKnownUserAccounts = new List<string>();
        public static List<string> WellKnownGroupAccounts = new List<string>();
        #endregion

        // Used for determining whether to gather IIS 6 or IIS 7 information
        // http://msdn.microsoft.com/en-us/library/windows/desktop/ms724833%28v=vs.85%29.aspx
        public static readonly bool IIS7AndUp = Environment.OSVersion.Version.Major >= 6;

        // HKEY
        public static readonly uint HKEY_CLASSES_ROOT    = 0x80000000;
        /// <summary>
        /// These match the Win32 predefined root-key handle values, for calls that take the hive as
        /// a number rather than a RegistryKey. Each is the classes-root value plus an offset of 1
        /// to 4.
        /// </summary>
        public static readonly uint HKEY_CURRENT_USER    = 0x80000001;
        public static readonly uint HKEY_LOCAL_MACHINE   = 0x80000002;
        public static readonly uint HKEY_USERS           = 0x80000003;
        public static readonly uint HKEY_CURRENT_CONFIG  = 0x80000004;

        // Some commonly used strings
        public static readonly string strNotAvailable = "[Not Available]";
        /// <summary>
        /// Placeholder for fields that do not apply; RALSAZO_Module.Enabled starts with it.
        /// </summary>
        public static readonly string strNotApplicable = "N/A";
        /// <summary>
        /// Fixed UTC sentinel for dates that could not be read, and the starting value of every
        /// DateTime field in the record classes. Compare against this field, not a literal, so
        /// value and kind stay in step.
        /// </summary>
        public static readonly DateTime dateNotAvailable = new DateTime(1980, 1, 1, 0, 0, 0, DateTimeKind.Utc);
        /// <summary>
        /// Default Error text of a module, so a status that no step overwrites reads as a success.
        /// </summary>
        public static readonly string strSuccess = "Success";

        /// <summary>
        /// An int count of seconds; a wait API that takes milliseconds needs it scaled, so 2
        /// becomes 2000.
        /// </summary>
        public static readonly int reconnectWaitTime = 2; // Seconds

        /// <summary>
        /// Each record type maps to the module that gathers it. RalratoModuleClassDict holds the
        /// same pairs, so a new record type needs an entry in both.
        /// </summary>
        public static readonly Dictionary<RalratoModuleType, Type> ModuleClasses = new Dictionary<RalratoModuleType, Type>()
            {
                { RalratoModuleType.ESP_NIC         , typeof(NetworkInterfaceCard_T) },
                { RalratoModuleType.ESP_Proxy       , typeof(Proxy_T)                },
                { RalratoModuleType.ESP_CM12Package , typeof(CM12Package_T)          },
                { RalratoModuleType.ESP_CM12Application, typeof(CM12Application_T)   },
                { RalratoModuleType.ESP_LocalUser   , typeof(LocalUser_T)            },
                { RalratoModuleType.ESP_LocalGroup  , typeof(LocalGroup_T)           },
                { RalratoModuleType.ESP_SQL         , typeof(SQL_T)                  },
                { RalratoModuleType.ESP_Database    , typeof(Database_T)             },
                { RalratoModuleType.ESP_Share       , typeof(Share_T)                },
                { RalratoModuleType.ESP_SharePerm   , typeof(SharePerm_T)            },
                { RalratoModuleType.ESP_IIS6        , typeof(IIS6_T)                 },
                { RalratoModuleType.ESP_IIS7        , typeof(IIS7_T)                 },
                { RalratoModuleType.ESP_Volume        , typeof(Volume_T)             },
            };

        /// <summary>
        /// Maps lower-case account and group names to SDDL two-letter SID abbreviations, with
        /// several spellings sharing one code: "administrators", "admins" and "built-in admins" all
        /// give BA. The default comparer is case-sensitive, so a caller must lower-case a name
        /// first. "Administrators" finds nothing, and the indexer then throws KeyNotFoundException.
        /// </summary>
        public static readonly Dictionary<string, string> SIDStrings = new Dictionary<string, string>()
        {
            {  "anonymous logon", "AN" },
            {  "account operators", "AO" },
            {  "authenticated users", "AU" },
            {  "built-in administrators", "BA" },
            {  "built-in admins", "BA" },
            {  "administrators", "BA" },
            {  "admins", "BA" },
            {  "built-in guests", "BG" },
            {  "guests", "BG" },
            {  "backup operators", "BO" },
            {  "built-in users", "BU" },
            {  "users", "BU" },
            {  "certificate publishers", "CA" },
            { "certsvc dcom access group", "CD" },
            {  "creator group", "CG" },
            {  "creator owner", "CO" },
            {  "domain administrators", "DA" },
            {  "domain admins", "DA" },
            {  "domain computers", "DC" },
            {  "domain controllers", "DD" },
            {  "domain guests", "DG" },
            {  "domain users", "DU" },
            {  "enterprise administrators", "EA" },
            {  "enterprise admins", "EA" },
            {  "enterprise domain controllers", "ED" },
            {  "high integrity level", "HI" },
            {  "interactively logged-on user", "IU" },
            {  "local administrator", "LA" },
            {  "local admin", "LA" },
            {  "local guest", "LG" },
            {  "local service account", "LS" },
            {  "low integrity level", "LW" },
            {  "medium integrity level", "ME" },
            {  "performance monitor users", "MU" },
            {  "network configuration operators", "NO" },
            {  "network service account", "NS" },
            {  "network logon user", "NU" },
            {  "group policy administrators", "PA" },
            {  "group policy admins", "PA" },
            {  "printer operators", "PO" },
            {  "principal self", "PS" },
            {  "power users", "PU" },
            {  "restricted code", "RC" },
            {  "terminal server users", "RD" },
            {  "replicator", "RE" },
            {  "enterprise read-only domain controllers", "RO" },
            {  "ras servers group", "RS" },
            {  "prew2kcompaccess", "RU" },
            {  "schema administrators", "SA" },
            {  "schema admins", "SA" },
            {  "system integrity level", "SI" },
            {  "server operators", "SO" },
            {  "service logon user", "SU" },
            {  "local system", "SY" },
            {  "everyone", "WD" }
        };

        /// <summary>
        /// Share type codes. The admin variants are the base codes with the high bit 0x80000000
        /// set, so 0x80000003 is IPC plus that bit. Any other code is absent, and indexing with it
        /// throws KeyNotFoundException.
        /// </summary>
        public static readonly Dictionary<uint, string> Win32_ShareTypes = new Dictionary<uint, string>()
        {
            { 0, "Disk Drive" },
            { 1, "Print Queue" },
            { 2, "Device" },
            { 3, "IPC" },
            { 0x80000000, "Disk Drive Admin" },
            { 0x80000001, "Print Queue Admin" },
            { 0x80000002, "Device Admin" },
            { 0x80000003, "IPC Admin" }
        };

        /// <summary>
        /// Drive type codes 0 to 6 mapped to labels. Any other value is missing, so the indexer
        /// throws on it, while TryGetValue reports false.
        /// </summary>
        public static readonly Dictionary<uint, string> Win32_VolumeDriveTypes = new Dictionary<uint, string>()
        {
            { 0, "Unknown" },
            { 1, "No Root Directory" },
            { 2, "Removable Disk" },
            { 3, "Local Disk" },
            { 4, "Network Drive" },
            { 5, "Compact Disk" },
            { 6, "RAM Disk" }

        };

        /// <summary>
        /// Entries are listed alphabetically by module type, unlike ModuleClasses. A lookup by key
        /// gives the same class in either table, but a loop over the two may visit the types in a
        /// different order.
        /// </summary>
        public static readonly Dictionary<RalratoModuleType, Type> RalratoModuleClassDict = new Dictionary<RalratoModuleType, Type>()
        {
            { RalratoModuleType.ESP_CM12Application, typeof(CM12Application_T) },
            { RalratoModuleType.ESP_CM12Package    , typeof(CM12Package_T)     },
            { RalratoModuleType.ESP_Database       , typeof(Database_T)        },
            { RalratoModuleType.ESP_IIS6           , typeof(IIS6_T)            },
            { RalratoModuleType.ESP_IIS7           , typeof(IIS7_T)            },
            { RalratoModuleType.ESP_LocalGroup     , typeof(LocalGroup_T)      },
            { RalratoModuleType.ESP_LocalUser      , typeof(LocalUser_T)       },
            { RalratoModuleType.ESP_NIC            , typeof(NetworkInterfaceCard_T) },
            { RalratoModuleType.ESP_Proxy          , typeof(Proxy_T)           },
            { RalratoModuleType.ESP_Share          , typeof(Share_T)           },
            { RalratoModuleType.ESP_SharePerm      , typeof(SharePerm_T)       },
            { RalratoModuleType.ESP_SQL            , typeof(SQL_T)             },
            { RalratoModuleType.ESP_Volume         , typeof(Volume_T)          }
        };
        #endregion
    }
}
