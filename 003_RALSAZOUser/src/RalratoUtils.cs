using System;
using System.Collections.Generic;
using System.Security.Principal;

namespace RALSAZO_User
{
    internal static class RalratoUtils
    {
        public static readonly string strRALSAZO                       = "RALSAZO";
        public static readonly string strRalrato                  = "Ralrato";

        public static readonly string rootScope                     = "root";
        public static readonly string ccmScope                      = rootScope + "\\ccm";
        public static readonly string cimv2Scope                    = rootScope + "\\cimv2";
        public static readonly string defaultScope                  = rootScope + "\\default";
        public static readonly string microsoftIISv2Scope           = rootScope + "\\MicrosoftIISv2";
        public static readonly string webAdministrationScope        = rootScope + "\\WebAdministration";
        public static readonly string wmiScope                      = rootScope + "\\wmi";

        // sub-scopes
        public static readonly string RalratoScope                = rootScope + "\\" + strRalrato;
        public static readonly string clientSDKScope                = ccmScope  + "\\clientSDK";
        public static readonly string smsScope                      = cimv2Scope + "\\sms";

        public static readonly string EWR5Scope                     = cimv2Scope + "\\" + strRALSAZO;

        public static readonly string strMain                       = "Main";
        public static readonly string strModules                    = "Modules";

        public static readonly SecurityIdentifier LocalSystemSID    = new SecurityIdentifier(WellKnownSidType.LocalSystemSid, null);

        public static readonly UInt32 HKEY_CLASSES_ROOT             = 0x80000000;
        public static readonly UInt32 HKEY_CURRENT_USER             = 0x80000001;
        public static readonly UInt32 HKEY_LOCAL_MACHINE            = 0x80000002;
        public static readonly UInt32 HKEY_USERS                    = 0x80000003;
        public static readonly UInt32 HKEY_CURRENT_CONFIG           = 0x80000004;

        public static readonly bool IIS7AndUp                       = Environment.OSVersion.Version.Major >= 6;

        public static readonly string strNotAvailable               = "[Not Available]";
        public static readonly string strNotApplicable              = "N/A";
        public static readonly DateTime dateNotAvailable            = new DateTime(1980, 01, 01, 0, 0, 0, DateTimeKind.Utc);
        public static readonly string strSuccess                    = "Success";

        public static readonly int reconnectWaitTime                = 2;

        public static readonly Dictionary<RalratoModuleType, Type> ModuleClasses = new Dictionary<RalratoModuleType, Type>()
        {
            { RalratoModuleType.ESP_Proxy,                        typeof( Proxy_T )       }, // per-user
            { RalratoModuleType.ESP_UserARP,                      typeof( UserARP_T )     }, // per-user
            { RalratoModuleType.ESP_UserPrinter,                  typeof( UserPrinter_T ) }, // per-user
            { RalratoModuleType.ESP_UserDrive,                    typeof( UserDrive_T )   }, // per-user
        };
        public static readonly Dictionary<string, string> SIDStrings = new Dictionary<string, string>()
        {
            { "anonymous logon",                                    "AN" },
            { "account operators",                                  "AO" },
            { "authenticated users",                                "AU" },
            { "built-in administrators",                            "BA" },
            { "built-in admins",                                    "BA" },
            { "administrators",                                     "BA" },
            { "admins",                                             "BA" },
            { "built-in guests",                                    "BG" },
            { "guests",                                             "BG" },
            { "backup operators",                                   "BO" },
            { "built-in users",                                     "BU" },
            { "users",                                              "BU" },
            { "certificate publishers",                             "CA" },
            { "certsvc dcom access group",                          "CD" },
            { "creator group",                                      "CG" },
            { "creator owner",                                      "CO" },
            { "domain administrators",                              "DA" },
            { "domain admins",                                      "DA" },
            { "domain computers",                                   "DC" },
            { "domain controllers",                                 "DD" },
            { "domain guests",                                      "DG" },
            { "domain users",                                       "DU" },
            { "enterprise administrators",                          "EA" },
            { "enterprise admins",                                  "EA" },
            { "enterprise domain controllers",                      "ED" },
            { "high integrity level",                               "HI" },
            { "interactively logged-on user",                       "IU" },
            { "local administrator",                                "LA" },
            { "local admin",                                        "LA" },
            { "local guest",                                        "LG" },
            { "local service account",                              "LS" },
            { "low integrity level",                                "LW" },
            { "medium integrity level",                             "ME" },
            { "performance monitor users",                          "MU" },
            { "network configuration operators",                    "NO" },
            { "network service account",                            "NS" },
            { "network logon user",                                 "NU" },
            { "group policy administrators",                        "PA" },
            { "group policy admins",                                "PA" },
            { "printer operators",                                  "PO" },
            { "principal self",                                     "PS" },
            { "power users",                                        "PU" },
            { "restricted code",                                    "RC" },
            { "terminal server users",                              "RD" },
            { "replicator",                                         "RE" },
            { "enterprise read-only domain controllers",            "RO" },
            { "ras servers group",                                  "RS" },
            { "prew2kcompaccess",                                   "RU" },
            { "schema administrators",                              "SA" },
            { "schema admins",                                      "SA" },
            { "system integrity level",                             "SI" },
            { "server operators",                                   "SO" },
            { "service logon user",                                 "SU" },
            { "local system",                                       "SY" },
            { "everyone",                                           "WD" },
        };
        public static readonly Dictionary<UInt32, string> Win32_ShareTypes = new Dictionary<uint, string>()
        {
            { 0,                                                    "Disk Drive"        },
            { 1,                                                    "Print Queue"       },
            { 2,                                                    "Device"            },
            { 3,                                                    "IPC"               },
            { 0x80000000,                                           "Disk Drive Admin"  },
            { 0x80000001,                                           "Print Queue Admin" },
            { 0x80000002,                                           "Device Admin"      },
            { 0x80000003,                                           "IPC Admin"         },
        };
        public static readonly Dictionary<UInt32, string> Win32_VolumeDriveTypes = new Dictionary<uint, string>()
        {
            { 0,                                                    "Unknown"           },
            { 1,                                                    "No Root Directory" },
            { 2,                                                    "Removable Disk"    },
            { 3,                                                    "Local Disk"        },
            { 4,                                                    "Network Drive"     },
            { 5,                                                    "Compact Disk"      },
            { 6,                                                    "RAM Disk"          },
        };
        public static readonly Dictionary<UInt32, string> Win32_LogicalDiskDriveTypes = new Dictionary<uint, string>()
        {
            { 0,                                                    "Unknown"           },
            { 1,                                                    "No Root Directory" },
            { 2,                                                    "Removable Disk"    },
            { 3,                                                    "Local Disk"        },
            { 4,                                                    "Network Drive"     },
            { 5,                                                    "Compact Disc"      },
            { 6,                                                    "RAM Disk"          },
        };
        public static readonly Dictionary<UInt32, string> Win32_LogicalDiskMediaTypes = new Dictionary<uint, string>()
        {
            { 0,                                                    "Unknown"                   },
            { 1,                                                    "F5_1Pt2_512"               },
            { 2,                                                    "F3_1Pt44_512"              },
            { 3,                                                    "F3_2Pt88_512"              },
            { 4,                                                    "F3_20Pt8_512"              },
            { 5,                                                    "F3_720_512"                },
            { 6,                                                    "F5_360_512"                },
            { 7,                                                    "F5_320_512"                },
            { 8,                                                    "F5_320_1024"               },
            { 9,                                                    "F5_180_512"                },
            { 10,                                                   "F5_160_512"                },
            { 11,                                                   "RemovableMedia"            },
            { 12,                                                   "FixedMedia"                },
            { 13,                                                   "F3_120M_512"               },
            { 14,                                                   "F3_640_512"                },
            { 15,                                                   "F5_640_512"                },
            { 16,                                                   "F5_720_512"                },
            { 17,                                                   "F3_1Pt2_512"               },
            { 18,                                                   "F3_1Pt23_1024"             },
            { 19,                                                   "F5_1Pt23_1024"             },
            { 20,                                                   "F3_128Mb_512"              },
            { 21,                                                   "F3_230Mb_512"              },
            { 22,                                                   "F8_256_128"                },
        };
    }
}
