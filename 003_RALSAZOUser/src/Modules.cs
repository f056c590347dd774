using System;
using System.IO;
using System.Windows.Forms;
using Microsoft.Win32;


namespace RALSAZO_User
{
    internal class RALSAZO_Module
    {
        public string               Module;
        public string Enabled;

        public string Error;

        public DateTime        EWRLastRunDate;
        public string          EWRLastUser;
        public string          EWRVersion;

        public string          License;
        public string          LogFileLocation;

        public RALSAZO_Module()
        {
            Module = RalratoUtils.strNotAvailable;

            Enabled = RalratoUtils.strNotApplicable;

            Error = RalratoUtils.strSuccess;

            EWRLastRunDate = RalratoUtils.dateNotAvailable;
            EWRLastUser = Logger.CurrentUser;
            EWRVersion  = Logger.Version;

            License = LicenseType.Invalid.ToString();
            LogFileLocation = Logger.LogFile;
        }

        public static readonly string[] __keys = new string[] { "Module" };
    }

    internal class RALSAZO_T
    {
        public bool                 __exists;

        public RALSAZO_T()
        {
            __exists = false;
        }
    }

    internal class User_RALSAZO_T : RALSAZO_T
    {
        // common properties
        public DateTime             EWRLastRunDate;

        public User_RALSAZO_T()
        {
            EWRLastRunDate = RalratoUtils.dateNotAvailable;
        }
    }

    internal class Proxy_T : User_RALSAZO_T
    {
        // key properties
        public string               UserDomain;
        public string               UserName;

        // properties
        public string               ProxyEnable;
        public string               ProxyServer;
        public string               ProxyOverride;
        public string               AutoConfigProxy;

        public string               MigrateProxy;

        public Proxy_T()
        {
            UserDomain      = RalratoUtils.strNotAvailable;
            UserName        = RalratoUtils.strNotAvailable;

            ProxyEnable     = Boolean.FalseString;
            ProxyServer     = RalratoUtils.strNotAvailable;
            ProxyOverride   = RalratoUtils.strNotAvailable;
            AutoConfigProxy = RalratoUtils.strNotAvailable;

            MigrateProxy    = Boolean.FalseString;
        }

        public static readonly string[] __keys = new string[] { "UserDomain", "UserName" };
    }

    internal class UserARP_T : User_RALSAZO_T
    {
        public string               Architecture;
        public string               DisplayName;
        public string               InstallDate;
        public string               ProductId;
        public string               Publisher;
        public string               Version;

        // key properties
        public string UserDomain;
        public string               UserName;

        public UserARP_T()
        {
            UserDomain          = RalratoUtils.strNotAvailable;
            UserName            = RalratoUtils.strNotAvailable;
            ProductId           = RalratoUtils.strNotAvailable;
            DisplayName         = RalratoUtils.strNotAvailable;
            InstallDate         = RalratoUtils.strNotAvailable;
            Publisher           = RalratoUtils.strNotAvailable;
            Version             = RalratoUtils.strNotAvailable;
            Architecture        = RalratoUtils.strNotAvailable;
        }

        public static readonly string[] __keys = new string[] { "UserDomain", "UserName", "ProductId" };
    }

    internal class UserPrinter_T : User_RALSAZO_T
    {
        // key properties
        public string UserDomain;
        public string UserName;

        public string               PortName;
        public string               DeviceId;

        // properties
        public string               DriverName;
        public string               Location;
        public string               Comment;
        public string               ServerName;
        public string               ShareName;
        public string               IsNetworkPrinter;

        public string               IsDefaultPrinter;
        public UserPrinter_T()
        {
            UserDomain          = RalratoUtils.strNotAvailable;
            UserName            = RalratoUtils.strNotAvailable;
            PortName            = RalratoUtils.strNotAvailable;
            DeviceId            = RalratoUtils.strNotAvailable;

            DriverName          = RalratoUtils.strNotAvailable;
            Location            = RalratoUtils.strNotAvailable;
            Comment             = RalratoUtils.strNotAvailable;
            ServerName          = RalratoUtils.strNotAvailable;
            ShareName           = RalratoUtils.strNotAvailable;
            IsNetworkPrinter    = Boolean.FalseString;
            IsDefaultPrinter    = Boolean.FalseString;
        }

        public static readonly string[] __keys = new string[] { "UserDomain", "UserName", "DeviceId" };
    }

    internal class UserDrive_T : User_RALSAZO_T
    {
        // common
        public string               Description;
        public string               FileSystem;
        public string               Name;
        public ulong                Size;
        public string               DeviceID;

        public string               DriveType;
        public ulong                FreeSpace;
        public string               MediaType;

        public string               ProviderName;
        public int                  DetectionMethod;
        public string               Compressed;

        // per-user
        // key properties
        public string UserDomain;
        public string               UserName;

        public string               VolumeName;
        public string               VolumeSerialNumber;

        public UserDrive_T()
            : base()
        {
            Description           = RalratoUtils.strNotAvailable;
            FileSystem            = RalratoUtils.strNotAvailable;
            Name                  = RalratoUtils.strNotAvailable;
            Size                  = 0;
            DeviceID              = RalratoUtils.strNotAvailable;

            DriveType             = RalratoUtils.strNotAvailable;
            FreeSpace             = 0;
            MediaType             = RalratoUtils.strNotAvailable;

            ProviderName          = RalratoUtils.strNotAvailable;
            DetectionMethod       = 0;
            Compressed            = Boolean.FalseString;

            UserDomain            = RalratoUtils.strNotAvailable;
            UserName              = RalratoUtils.strNotAvailable;
            VolumeName            = RalratoUtils.strNotAvailable;
            VolumeSerialNumber    = RalratoUtils.strNotAvailable;
        }

        public static readonly string[] __keys = new string[] { "DeviceID", "UserDomain", "UserName" };
    }
}
