/*
 * Exposes one WMI.NET provider instance per monitor, carrying its resolution, position, mode and
 * connection details. The enumerator GetMonitorResolution drives all of it: it picks a log file
 * and writes a header, then loads the company name, license key and verbosity from the registry
 * and checks the key. Only a key that is not in evaluation mode leads to ReadData, which lists
 * monitors from the root\wmi monitor classes. ReadData then adds the connection type and the
 * display configuration from the GraphicsDrivers registry tree, and falls back to virtual-machine
 * registry lookups if the WMI reads fail. All data lives in static fields, chiefly the goMon array
 * and Mon_count, which every step reads and writes, so the calls must run in the order shown. Each
 * enumeration resets that state and yields either the gathered records or a single placeholder.
 */
using System;
using System.CodeDom;
using System.Collections;
using System.Configuration.Install;
using System.IO;
using System.Management;
using Microsoft.Win32;
using System.Management.Instrumentation;
using System.Reflection;
using System.Security.Principal;

namespace ES_MIR_v5_Res
{
    /// <summary>
    /// Registers the class as a WMI.NET provider entity under the given class name. The
    /// ManagementKey properties together identify an instance, and the ManagementProbe properties
    /// are read-only data exposed to WMI consumers.
    /// </summary>
    [ManagementEntity(Name = "ES_MIRv5_CRes")]
    public class ResolutionDetails
    {
        /// <summary>
        /// Assembly version as text, read once when the class is initialized. The log header prints
        /// it in full, and ReadVersionFromKey compares only its first character with a digit from
        /// the license key.
        /// </summary>
        public static string gsVersion = Assembly.GetExecutingAssembly().GetName().Version.ToString();

     
        /// <summary>
        /// Model part of the device instance name (for example "DEL56C8", per the parsing in
        /// ReadData), "Default_Monitor" on one VM path, or placeholder text when no data is read.
        /// </summary>
        [ManagementKey()]
        public string ES_MonitorName { set; get; }
      
        /// <summary>
        /// Device instance part that follows the model in the instance name; WMI identifies an
        /// instance by this and ES_MonitorName taken together.
        /// </summary>
        [ManagementKey()]
        public string PNPID { set; get; }

        /// <summary>
        /// Set by GetResolution: the only configured monitor, every monitor when one path serves
        /// several, or a monitor positioned at 0,0 in the grouped and per-monitor cases.
        /// </summary>
        [ManagementProbe()]
        public bool Primary { set; get; }

        /// <summary>
        /// True only when GetResolution finds the monitor in a configuration group that lists more
        /// than one member; every other path leaves it false.
        /// </summary>
        [ManagementProbe()]
        public bool Cloned { set; get; }

        /// <summary>
        /// Kept as text. "0" means it was not read (the SetDefaults value), and expired or missing
        /// data carries placeholder text instead of a number.
        /// </summary>
        [ManagementProbe()]
        public string Current_HorizRes { set; get; }

        /// <summary>
        /// Always filled together with Current_HorizRes, from the same registry key or from the
        /// same comma-separated MaxResolution value.
        /// </summary>
        [ManagementProbe()]
        public string Current_VertRes { set; get; }

        /// <summary>
        /// Starts as the decoded SerialNumberID from WMI. It is then replaced by the serial found
        /// in the configuration name when matched, or by "(Internal Monitor)" for an internal
        /// connection.
        /// </summary>
        [ManagementProbe()]
        public string Serial_Number { set; get; }

        /// <summary>
        /// Readable connection type produced by GetVideoType; it stays "Unknown" until
        /// GetVideoInput matches the monitor.
        /// </summary>
        [ManagementProbe()]
        public string VideoOutput { set; get; }

        /// <summary>
        /// Desktop position from Position.cx and Position.cy; "0","0" is what marks a monitor as
        /// primary in the grouped and per-monitor branches of GetResolution.
        /// </summary>
        [ManagementProbe()]
        public string HorizPos { set; get; }

        [ManagementProbe()]
        public string VertPos { set; get; }

        /// <summary>
        /// Flags, PixelRate, Rotation, Scaling and VideoStandard come from a mode subkey one level
        /// below the monitor's path key. Stride, ColorBasis and PixelFormat come from the path key
        /// itself.
        /// </summary>
        [ManagementProbe()]
        public string Flags { set; get; }

        [ManagementProbe()]
        public string PixelRate { set; get; }

        [ManagementProbe()]
        public string Rotation { set; get; }

        [ManagementProbe()]
        public string Scaling { set; get; }

        [ManagementProbe()]
        public string VideoStandard { set; get; }

        [ManagementProbe()]
        public string Stride { set; get; }

        [ManagementProbe()]
        public string ColorBasis { set; get; }

        [ManagementProbe()]
        public string PixelFormat { set; get; }

        /// <summary>
        /// Timestamp in the CIM datetime form built by CreateWMIDate. It is set when defaults are
        /// applied and set again when the connection type is found.
        /// </summary>
        [ManagementProbe()]
        public string CheckedDate { set; get; }

        /// <summary>
        /// Origin marker: "1" for monitors listed through the WMI monitor class and "2" for those
        /// found by the virtual-machine registry fallbacks. The expired-key record carries text
        /// instead.
        /// </summary>
        [ManagementProbe()]
        public string MIRFlags { set; get; }
        /// <summary>
        /// Copies each argument into its property. The parameter order differs from the declaration
        /// order (PNPID comes second, right after the monitor name), so callers must pass values in
        /// this parameter order.
        /// </summary>
        public ResolutionDetails(string sMonitorName, string sPNPID, bool bPrimary, bool bCloned, string sCurHorizRes, string sCurVertRes, string sSerial, string sVideoOutput, string sHorizPos, string sVertPos, string sFlags, string sPixelRate, string sRotation, string sScaling, string sVideoStandard, string sStride, string sColorBasis, string sPixelFormat, string dChecked, string sMIRFlags)
        {
            ES_MonitorName = sMonitorName;
            Primary = bPrimary;
            Cloned = bCloned;
            Current_HorizRes = sCurHorizRes;
            Current_VertRes = sCurVertRes;
            Serial_Number = sSerial;
            PNPID = sPNPID;
            VideoOutput = sVideoOutput;
            HorizPos = sHorizPos;
            VertPos = sVertPos;
            Flags = sFlags;
            PixelRate = sPixelRate;
            Rotation = sRotation;
            Scaling = sScaling;
            VideoStandard = sVideoStandard;
            Stride = sStride;
            ColorBasis = sColorBasis;
            PixelFormat = sPixelFormat;
            CheckedDate = dChecked;
            MIRFlags = sMIRFlags;
        }

        /// <summary>
        /// Iterator that WMI calls to list instances. Because it uses yield, nothing below runs
        /// until the consumer asks for the first item. Every call then clears Mon_count and
        /// replaces goMon, so one enumeration never sees records from the previous one.
        /// </summary>
        [ManagementEnumerator]
        public static IEnumerable GetMonitorResolution()
        {
            int i;
            
            // initialize the count that stores the number of monitors
            Mon_count = 0;

            // Starting capacity only. ReadData and the fallbacks resize the array to the number of
            // monitors they find, and AddExpiredData resizes it to two.
            goMon = new Res_data[257];
            // Must come first: every AddLine writes to msLogFileName, which stays unset until this
            // call.
            GetLogFilePath();
            // Needed before AddLogIntro, which prints the account name.
            GetCurrentUser();
            AddLogIntro();
            // Loads msCompany, msLicenseKey and mbVerbose, which ParseLicenseKey reads next;
            // verbose output from earlier steps depends on the value left by a previous
            // enumeration.
            ReadDefaultsFromRegistry();
            // Leaves miLicenseKeyType at EvaluationMode unless every key check passes. An expired
            // date-limited key instead stores one placeholder record and sets Mon_count to 1.
            ParseLicenseKey();

            // Monitor data is gathered only for a key that passed the checks. In evaluation mode
            // Mon_count keeps what ParseLicenseKey left: 0, or 1 for the expired-key record.
            if (miLicenseKeyType != EvaluationMode)
            {
                ReadData();
            }

            if (Mon_count == 0)
            {
                // Single placeholder instance, so WMI still returns one object; both resolution
                // values are "0" and every other text is "n/a".
                yield return new ResolutionDetails("Data does not exist", "n/a", false, false, "0", "0", "n/a", "n/a", "n/a" ,"n/a" ,"n/a" ,"n/a" ,"n/a" ,"n/a" ,"n/a" ,"n/a" ,"n/a","n/a" ,"n/a", "n/a");
             }
            else
            {
                i = 0;

                // Yields only the first Mon_count entries. goMon can be longer (after
                // AddExpiredData, for example), and the extra elements are ignored.
                for(i  = 0; i <= Mon_count-1; i++)
                {
                     yield return new ResolutionDetails(goMon[i].ES_MonitorName, goMon[i].sPNPID, goMon[i].bPrimary, goMon[i].bCloned, goMon[i].sCurrentRes_Horiz, goMon[i].sCurrentRes_Vert, goMon[i].sSerial, goMon[i].sVideoOutput, goMon[i].sPosition_Horiz, goMon[i].sPosition_Vert, goMon[i].sFlags, goMon[i].sPixelRate, goMon[i].sRotation, goMon[i].sScaling, goMon[i].sVideoStandard, goMon[i].sStride, goMon[i].sColorBasis, goMon[i].sPixelFormat, goMon[i].sDateChecked, goMon[i].sMIRFlags);
                }

                // Logged only after the consumer has pulled every record, because code after the
                // last yield runs only when enumeration reaches the end.
                AddLine("MIRv5 Resolution Data collected.", 1);
            }

        }

        /// <summary>
        /// Full path used by every AddLine call; set by GetLogFilePath or FindTempDirectory.
        /// </summary>
        public static string msLogFileName = null;
        public static string msCurrentUser = null;
        /// <summary>
        /// License key text. The checks read single characters at fixed positions up to index 28,
        /// so a shorter key makes Substring throw.
        /// </summary>
        public static string msLicenseKey = null;
        public static string msCompany = null;
        /// <summary>
        /// Sum of the character codes of msCompany, computed by ChangeCompanyNametoNumber and
        /// compared with digits taken from the key.
        /// </summary>
        public static int miInputtedCompanyName = 0;
        /// <summary>
        /// Result of the key checks, holding one of the constants below. ParseLicenseKey resets it
        /// to EvaluationMode at the start of every enumeration.
        /// </summary>
        public static int miLicenseKeyType = 0;
        /// <summary>
        /// Codes stored in miLicenseKeyType; only EvaluationMode stops data collection in
        /// GetMonitorResolution.
        /// </summary>
        public const int ValidLicenseKey = 1;
        public const int DateExpirerLicenseKey = 2;
        public const int DateExpirerCompanyFilterLicenseKey = 3;
        public const int ValidatedThruWebServiceLicenseKey = 4;
        public const int EvaluationMode = 5;
        /// <summary>
        /// Set by ReadCompanyFilterFromKey from a single digit in the key through
        /// GetCompanyFilterName.
        /// </summary>
        public static string msCompanyFilter = null;
        /// <summary>
        /// Changed only when the registry value reads exactly "True" or "False". Otherwise it keeps
        /// its previous value, which persists between enumerations because the field is static.
        /// </summary>
        public static bool mbVerbose;
        /// <summary>
        /// Per-monitor records shared by all the reading steps. The entries are structs, so each
        /// goMon[i].field assignment changes the array element in place.
        /// </summary>
        private static Res_data[] goMon;
        /// <summary>
        /// Working record for one monitor, copied field by field into a ResolutionDetails when the
        /// enumerator yields.
        /// </summary>
        public struct Res_data
        {
            public string ES_MonitorName;
            public bool bPrimary;
            public bool bCloned;
            public string sPNPID;
            public string sSerial;
            public string sCurrentRes_Horiz;
            public string sCurrentRes_Vert;
            public string sVideoOutput;
            public string sPosition_Horiz;
            public string sPosition_Vert;
            public string sFlags;
            public string sPixelRate;
            public string sRotation;
            public string sScaling;
            public string sVideoStandard;
            public string sStride;
            public string sColorBasis;
            public string sPixelFormat;
            public string sDateChecked;
            public string sMIRFlags;
        };
        /// <summary>
        /// One member of a clone group parsed from a configuration name in GetResolution: its
        /// seven-character model name, its serial, and the two-character index that selects its
        /// mode subkey.
        /// </summary>
        public struct Temp_Data
        {
            public string sName;
            public string sSN;
            public string sIndex;
        }
        /// <summary>
        /// Number of valid entries at the front of goMon; the enumerator yields exactly this many
        /// records, or one placeholder when it is 0.
        /// </summary>
        private static int Mon_count = 0;


        // read the path of the log file
        private static void GetLogFilePath()
        {
            RegistryKey key = null;
            string sKey = null;
            
            try
            {
                sKey = "Software\\Microsoft\\SMS\\Client\\Configuration\\Client Properties";
                // Opened read-only; a missing key returns null rather than throwing, which sends
                // the log to the temp folder.
                key = Registry.LocalMachine.OpenSubKey(sKey);

                if (key != null)
                {
                    // The folder value is joined directly to "logs\MIR5Res.log" with no separator
                    // added, so it must end with a backslash. A missing value defaults to an empty
                    // string, giving a path relative to the current directory.
                    msLogFileName = key.GetValue("Local SMS Path", "").ToString() + @"logs\MIR5Res.log";
                    // Tests the chosen path by opening it for writing, and switches to the temp
                    // folder if that fails.
                    CheckForDirectoryAccess();
                    key.Close();
                    
                }
                else
                {
                    FindTempDirectory();
                }
            }
            catch (Exception oEx)
            {
                // The log moves to the temp folder first, as msLogFileName may not be set yet.
                FindTempDirectory();
                AddLine("Error in GetLogFilePath: " + oEx.Message, 3);                
            }
        }

        private static void CheckForDirectoryAccess()
        {
            try
            {
                // OpenOrCreate creates the file if it is missing, so a successful test leaves an
                // empty log behind. Any failure, such as a missing logs folder or denied access,
                // lands in the catch.
                FileStream oTestStream = new FileStream(msLogFileName, FileMode.OpenOrCreate, FileAccess.Write);
                oTestStream.Close();
            }
            catch
            {
                FindTempDirectory();
                // Logged after the switch, so the message goes to the temp-folder log rather than
                // to the path that just failed.
                AddLine("Current User does not have permissions to Local SMS Path.", 1);
            }
          
        }
        private static void FindTempDirectory()
        {
            string sFile = null;
            string sTemp = null;
            int iTemp = 0;
            int j = 0;

            sTemp = "";

            sFile = Path.GetTempFileName();
            // Only its folder is used; the empty file it creates is deleted.
            File.Delete(sFile);
            iTemp = sFile.Length;

            // The loop scans back from the end of the temporary file name to the last backslash
            // (or slash, as in Mono's "/tmp/tmp1.tmp"). The name is then removed, leaving the
            // directory, which gets "\MIR4.log" appended.
            // For example, "C:\T\tmp1.tmp" gives "C:\T\MIR4.log".
            while (!(sTemp == @"\" | sTemp == "/" | iTemp == 1))
            {
                iTemp = iTemp - 1;
                sTemp = sFile.Substring(iTemp, 1);
                j = j + 1;
            }

            // Remove drops j characters starting at iTemp, which are the separator and everything
            // after it. If no separator exists, the loop stops at iTemp 1 and only the first
            // character is kept.
            msLogFileName = sFile.Remove(iTemp, j) + @"\MIR4.log";
        }

        // add data to log file
        private static void AddLine(string Line, int Type)
        {
            string sComponent = null;
            string sThread = null;
            string sFile = null;
            string sHour = null;
            string sMin = null;
            string sSec = null;
            int lLogSize;
            DateTime dTemp = DateTime.Now;

            // Opens, appends and closes the file on every call, so no handle is held between
            // lines. The seek to the end makes OpenOrCreate append instead of overwriting from the
            // start.
            StreamWriter sw = new StreamWriter(new FileStream(msLogFileName, FileMode.OpenOrCreate, FileAccess.Write));
            sw.BaseStream.Seek(0, SeekOrigin.End);

            sComponent = "Monitor Information Reporting";
            sThread = "0";
            sFile = "";
            // Size limit in bytes handed to CheckLogfile; once the file grows past it, the file is
            // rotated.
            lLogSize = 2000000;

            // Not zero-padded, so a time of 9:05:03 is written as 9:5:3.
            sHour = dTemp.Hour.ToString();
            sMin = dTemp.Minute.ToString();
            sSec = dTemp.Second.ToString();

            // One line per entry: the text inside <![LOG[ ... ]LOG]!>, then time, date, component,
            // context, type, thread and file attributes. This class passes type 1 for ordinary
            // messages, 2 for fallback notices and 3 for errors.
            sw.WriteLine("<![LOG[" + Line + "]LOG]!><time=\"" + sHour + ":" + sMin + ":" + sSec + ".000+240\" date=\"" + LogDate() + "\" component=\"" + sComponent + "\" context=\"\" type=\"" + Type.ToString() + "\" thread=\"" + sThread + "\" file=\"" + sFile + "\">");
            sw.Close();

            // Checked after each write, so the file can exceed the limit by at most one entry
            // before it is rotated.
            CheckLogfile(lLogSize);
        }

        private static void CheckLogfile(long logsize)
        {
            string sFileName = null;

            sFileName = msLogFileName;

            FileInfo oTempLogFile = new FileInfo(msLogFileName);

            if (oTempLogFile.Length > logsize)
            {
                // The backup name replaces the last character of the path with "_", so MIR5Res.log
                // becomes MIR5Res.lo_.
                sFileName = sFileName.Remove(sFileName.Length - 1) + "_";

                FileInfo oldLogFile = new FileInfo(sFileName);
                // The earlier backup is removed first because FileInfo.MoveTo fails when the
                // target exists, so at most one backup is kept.
                oldLogFile.Delete();

                FileInfo curLogFile = new FileInfo(msLogFileName);
                curLogFile.MoveTo(sFileName);
            }
        }

        private static string LogDate()
        {
            string sDay;
            string sMonth = null;
            string sYear = null;

            sDay = DateTime.Now.Day.ToString();
            sMonth = DateTime.Now.Month.ToString();
            sYear = DateTime.Now.Year.ToString();

            // Month-day-year without padding: month 3, day 7 gives "3-7-" followed by the
            // four-digit year.
            return (sMonth + "-" + sDay + "-" + sYear);
        }

        private static void GetCurrentUser()
        {
            msCurrentUser = WindowsIdentity.GetCurrent().Name.ToString();
        }
        private static void AddLogIntro()
        {
            string sUser = null;

            AddLine("::::::::::::::::::::::::::::::::::", 1);
            sUser = msCurrentUser;
            AddLine("::::::::::::::::::::::::::::::::::", 1);
            AddLine("Monitor Information Reporting DLL v5", 1);
            AddLine("Version: " + gsVersion, 1);
            AddLine("Ralrato Inc.", 1);
            AddLine(" ", 1);
            // Full local date and time of this run in the current culture's format, unlike the
            // numeric date attribute on each line.
            AddLine("Date: " + DateTime.Now.ToString(), 1);
            AddLine("Current User: " + sUser, 1);
            AddLine(" ", 1);
            AddLine("::::::::::::::::::::::::::::::::::", 1);
        }


        private static void ParseLicenseKey()
        {
            // Starts at the lowest level: only a successful license type read raises it, and later
            // failures set it back.
            miLicenseKeyType = EvaluationMode;

            if (mbVerbose)
            {
                AddLine("Company Name: " + msCompany, 1);
            }

            // Must run before ReadCompanyInfoFromKey, which compares the key's digits with the
            // number computed here; msCompany must already be set.
            ChangeCompanyNametoNumber();

            // The checks run in a fixed order and the first failure stops the rest. Failures
            // before ReadLicenseTypeFromKey need no reset because the type has not been raised
            // yet.
            if (!ReadCompanyInfoFromKey())
            {
                AddLine("Error in reading Company Name from License Key", 3);
                return;
            }

            if (!ReadProductCodeFromKey())
            {
                AddLine("Error in reading Product Code from License Key", 3);
                return;
            }

            if (!ReadLicenseTypeFromKey())
            {
                AddLine("Error in reading License Key Type from License Key", 3);
                return;
            }

            // From here on the type may already be raised, so each failure puts it back to
            // EvaluationMode.
            if (!ReadCompanyFilterFromKey())
            {
                AddLine("Error in reading Company Filter from License Key.", 3);
                miLicenseKeyType = EvaluationMode;
                return;
            }

            if (!ReadVersionFromKey())
            {
                AddLine("Error in reading Version from License Key.", 3);
                miLicenseKeyType = EvaluationMode;
                return;
            }
        }

        private static bool ReadCompanyFilterFromKey()
        {
            bool bReadCompanyFilter = false;
            string sKeyValue = null;

            // check if it is a company filtered license key
            sKeyValue = msLicenseKey.Substring(7, 1);
            // Character 7 set to "Y" marks a filtered key; any other value passes without touching
            // the key type.
            if (sKeyValue == "Y")
            {
                // get the number from 15th value
                sKeyValue = msLicenseKey.Substring(15, 1);

                // check if the value is a number
                if (IsNumeric(sKeyValue))
                {
                    // A digit selects the filter name and upgrades the type to
                    // DateExpirerCompanyFilterLicenseKey, replacing the type set by
                    // ReadLicenseTypeFromKey.
                    if (Convert.ToInt32(sKeyValue) < 10)
                    {
                        msCompanyFilter = GetCompanyFilterName(sKeyValue);

                        // license key expiry date is valid
                        miLicenseKeyType = DateExpirerCompanyFilterLicenseKey;

                        //inputted license key is valid
                        bReadCompanyFilter = true;
                    }
                    else
                    {
                        bReadCompanyFilter = false;
                    }
                }
                else
                {
                    bReadCompanyFilter = false;
                }
                
               
            }
            else
            {
                bReadCompanyFilter = true;                
            }

            return (bReadCompanyFilter);
        }

        public static string CheckDateFormatvsComputer(ref string sDate)
        {
            string sShortFormat = null;
            DateTime dToday;

            dToday = new DateTime();
            // Probe date with day 5 and month 1. Rendering it in the current culture's short
            // format shows whether that culture writes the day first.
            dToday = Convert.ToDateTime("January 5, 2000");
            sShortFormat = dToday.ToShortDateString();
            // A day-first culture prints "05..." or "5...", so the text is swapped from MM/dd to
            // dd/MM: "03/15/..." becomes "15/03/...", with everything from index 6 on kept. The
            // swap expects the fixed layout built by ReadDateFromKey.
            if (sShortFormat.Substring(0, 2) == "05" | sShortFormat.Substring(0, 1) == "5")
            {
                sDate = sDate.Substring(3, 2) + "/" + sDate.Substring(0, 2) + "/" + sDate.Substring(6);
            }

            return sDate;
        }

        private static string ConvertLettertoNumber(string sLetter, ref string sNumber)
        {
            // Letters A to L map to "01" through "12". Any other text leaves sNumber as the caller
            // passed it, which is empty in ReadDateFromKey.
            switch ((sLetter))
            {
                case "A":
                    {
                        sNumber = "01";
                        break;
                    }

                case "B":
                    {
                        sNumber = "02";
                        break;
                    }

                case "C":
                    {
                        sNumber = "03";
                        break;
                    }

                case "D":
                    {
                        sNumber = "04";
                        break;
                    }

                case "E":
                    {
                        sNumber = "05";
                        break;
                    }

                case "F":
                    {
                        sNumber = "06";
                        break;
                    }

                case "G":
                    {
                        sNumber = "07";
                        break;
                    }

                case "H":
                    {
                        sNumber = "08";
                        break;
                    }

                case "I":
                    {
                        sNumber = "09";
                        break;
                    }

                case "J":
                    {
                        sNumber = "10";
                        break;
                    }

                case "K":
                    {
                        sNumber = "11";
                        break;
                    }

                case "L":
                    {
                        sNumber = "12";
                        break;
                    }
            }

            return sNumber;
        }

        private static string GetCompanyFilterName(string sHolder)
        {
            string sName = null;
            // Maps one digit to a fixed name; anything else returns an empty string.
            switch ((sHolder))
            {
                case "0":
                    {
                        sName = "Acer";
                        break;
                    }

                case "1":
                    {
                        sName = "Dell";
                        break;
                    }

                case "2":
                    {
                        sName = "Gateway";
                        break;
                    }

                case "3":
                    {
                        sName = "HP";
                        break;
                    }

                case "4":
                    {
                        sName = "IBM";
                        break;
                    }

                case "5":
                    {
                        sName = "Lenavo";
                        break;
                    }

                case "6":
                    {
                        sName = "Mind";
                        break;
                    }

                case "7":
                    {
                        sName = "Northern Micro";
                        break;
                    }

                case "8":
                    {
                        sName = "Seanix Technology";
                        break;
                    }

                case "9":
                    {
                        sName = "Toshiba";
                        break;
                    }
                default:
                    {
                        sName = "";
                        break;
                    }
            }

            return sName;
        }

        private static bool ReadProductCodeFromKey()
        {
            bool bRead = false;
            string sKeyValue = null;

            // Character 14 is the product code, and only "E", "S" or "M" pass. ReadVersionFromKey
            // reads the same character again to choose its rule.
            sKeyValue = msLicenseKey.Substring(14, 1);

            if (mbVerbose)
            {
                AddLine("Product Code: " + sKeyValue, 1);
            }

            if (sKeyValue == "E" | sKeyValue == "S" | sKeyValue == "M")
            {
                bRead = true;
            }
            else
            {
                bRead = false;
            }

            return bRead;
        }

        private static bool ReadLicenseTypeFromKey()
        {
            bool bRead = false;
            string sKeyValue = null;

            // Character 21 selects the type. "F" is accepted outright as ValidLicenseKey, "D"
            // passes only if ReadDateFromKey finds a future expiry date, and anything else fails.
            sKeyValue = msLicenseKey.Substring(21, 1);
            AddLine("This is License Key Type: " + sKeyValue, 1);

            if (sKeyValue == "F")
            {
                miLicenseKeyType = ValidLicenseKey;
                bRead = true;
            }
            else if (sKeyValue == "D")
            {
                // ReadDateFromKey sets the type itself on success. On expiry it also stores the
                // expired-key record, which is what the enumerator then yields.
                if (ReadDateFromKey())
                {
                    bRead = true;
                }
                else
                {
                    bRead = false;
                }
            }

            else
            {
                bRead = false;
            }
            return bRead;
        }

        private static bool ReadVersionFromKey()
        {
            bool bRead = false;
            string sTemp = "";
            string sKeyValue = null;

            // Character 25 is kept only if numeric; otherwise sTemp stays empty and cannot satisfy
            // either rule below.
            sKeyValue = msLicenseKey.Substring(25, 1);
            if (IsNumeric(sKeyValue))
            {
                sTemp = sKeyValue;
            }

            // For product code "E" the digit must equal the first character of the assembly
            // version; for the other codes it must be "3".
            if (msLicenseKey.Substring(14, 1) == "E")
            {
                if (sTemp == gsVersion.Substring(0, 1))
                {
                    bRead = true;
                }
                else
                {
                    bRead = false;
                    AddLine("Version of License Key (" + sTemp + ") doesn't match that of program (" + gsVersion, 1);
                }
            }
            else if (sTemp == "3")
            {
                bRead = true;
            }
            else
            {
                bRead = false;
            }

            return bRead;
        }

        private static bool ReadDateFromKey()
        {
            bool bRead = false;
            string sKeyValue = null;
            string sDate = null;

            sDate = "";
            // Builds MM/dd/20yy from scattered key characters: the month letter at 28, the day
            // characters at 20 then 1, and the year characters at 12 then 10. A month letter C
            // with day characters 1 and 5 gives "03/15/20" followed by the two year characters.
            sKeyValue = msLicenseKey.Substring(28, 1);
            ConvertLettertoNumber(sKeyValue, ref sDate);
            sDate += "/";
            AddLine("This is Month: " + sDate, 1);

            sKeyValue = msLicenseKey.Substring(20, 1);
            sDate += sKeyValue;
            AddLine("This is day 1: " + sKeyValue, 1);

            sKeyValue = msLicenseKey.Substring(1, 1);
            AddLine("This is day 2: " + sKeyValue, 1);
            sDate += sKeyValue;
            sDate += "/";

            sKeyValue = msLicenseKey.Substring(12, 1);
            AddLine("This is year 1: " + sKeyValue, 1);
            sDate += "20";
            sDate += sKeyValue;

            sKeyValue = msLicenseKey.Substring(10, 1);
            AddLine("This is year 2: " + sKeyValue, 1);
            sDate += sKeyValue;

            AddLine("This is date: " + sDate, 1);
            // The ref argument is rewritten in place for day-first cultures, so the parse below
            // reads the text in the machine's own order.
            CheckDateFormatvsComputer(ref sDate);

            if (mbVerbose)
            {
                AddLine("LK expiry date: " + sDate, 1);
            }

            // IsDate and Convert.ToDateTime both parse with the current culture. Text that will
            // not parse fails without the expiry message or the expired-key record.
            if (IsDate(sDate))
            {
                // Compared with the current local time. A date-only value parses as midnight, so a
                // key is already treated as expired during its own expiry day.
                if (Convert.ToDateTime(sDate) > DateTime.Now)
                {
                    // license key expiry date is valid
                    miLicenseKeyType = DateExpirerLicenseKey;

                    //inputted license key is valid
                    bRead = true;
                }
                else
                {
                    bRead = false;
                    AddLine("The date in License Key has expired. Please see Ralrato.", 3);

                    // Stores the placeholder record. The type stays at EvaluationMode, so the
                    // enumerator skips ReadData and yields this record instead.
                    AddExpiredData();

                }
            }
            else
            {
                bRead = false;
            }
            return bRead;
        }
        private static void AddExpiredData()
        {
            try
            {
                int iExpiredIndex = 0;

                // Reports one record: the array gets length Mon_count + 1, which is 2, and only
                // index 0 is filled and yielded.
                Mon_count = 1;
                Array.Resize<Res_data>(ref goMon, (Mon_count + 1));
                iExpiredIndex = Mon_count - 1;

                goMon[iExpiredIndex].sCurrentRes_Horiz = "License Key Expired";

                goMon[iExpiredIndex].sCurrentRes_Vert = "License Key Expired";

                goMon[iExpiredIndex].sFlags = "License Key Expired";

                goMon[iExpiredIndex].sMIRFlags = "License Key Expired";

                goMon[iExpiredIndex].sSerial = "License Key Expired";

                goMon[iExpiredIndex].sPixelFormat = "License Key Expired";

                goMon[iExpiredIndex].ES_MonitorName = "License Key Expired";

                goMon[iExpiredIndex].sPixelRate = "License Key Expired";

                goMon[iExpiredIndex].sPosition_Horiz = "License Key Expired";

                // Receives a real timestamp instead of the placeholder text; both booleans below
                // end up false.
                goMon[iExpiredIndex].sDateChecked = CreateWMIDate();

                goMon[iExpiredIndex].sPosition_Vert = "License Key Expired";

                goMon[iExpiredIndex].sRotation = "License Key Expired";

                goMon[iExpiredIndex].sPNPID = "License Key Expired";

                goMon[iExpiredIndex].bPrimary = (Convert.ToBoolean("False"));

                goMon[iExpiredIndex].bCloned = (Convert.ToBoolean("False"));

                goMon[iExpiredIndex].sStride = "License Key Expired";

                goMon[iExpiredIndex].sVideoOutput = "License Key Expired";

                goMon[iExpiredIndex].sVideoStandard = "License Key Expired";

                goMon[iExpiredIndex].sScaling = "License Key Expired";

                goMon[iExpiredIndex].sPixelFormat = "License Key Expired";
            }
            catch (Exception oEx)
            {
                AddLine("Error Handle Triggared in AddExpiredData: " + oEx.Message, 3);

            }
        }
        public static bool IsDate(string Expression)
        {
            DateTime oDataTemp;
            // Parses with the current culture and discards the value; only success matters.
            return DateTime.TryParse(Expression, out oDataTemp);
        }

        private static bool ReadCompanyInfoFromKey()
        {
            bool bRead = false;
            string sHolder = null;
            string sKeyValue = null;

            sHolder = "";

            //Read Company Info from LK
            sKeyValue = msLicenseKey.Substring(27, 1);
            // Digits are collected in the order 27, 26, 4, 3. A non-digit character is skipped,
            // which shortens the number rather than failing the check.
            if (IsNumeric(sKeyValue))
            {
                sHolder = sKeyValue;
            }

            sKeyValue = msLicenseKey.Substring(26, 1);
            if (IsNumeric(sKeyValue))
            {
                sHolder += sKeyValue;
            }

            sKeyValue = msLicenseKey.Substring(4, 1);
            if (IsNumeric(sKeyValue))
            {
                sHolder += sKeyValue;
            }

            sKeyValue = msLicenseKey.Substring(3, 1);
            if (IsNumeric(sKeyValue))
            {
                sHolder += sKeyValue;
            }

            //compare Company Info in LK to user input
            if (IsNumeric(sHolder))
            {
                // Leading zeros vanish in the conversion. For example, company "AB" sums to 65 +
                // 66 = 131, and key digits 0, 1, 3, 1 give "0131", which converts to 131 and
                // matches.
                if (Convert.ToInt32(sHolder) == miInputtedCompanyName)
                {
                    bRead = true;
                }
                else
                {
                    bRead = false;
                }
            }
            else
            {
                // Reached when all four characters were non-digits, leaving an empty string that
                // IsNumeric rejects.
                bRead = false;
            }

            return bRead;
        }

        public static bool IsNumeric(object Expression)
        {

            // Null and DateTime count as non-numeric, while numeric value types and bool count as
            // numeric without any parsing.
            if (Expression == null || Expression is DateTime)
            {
                return false;
            }

            if (Expression is Int16 || Expression is Int32 || Expression is Int64 || Expression is Decimal || Expression is Single || Expression is Double || Expression is Boolean)
            {
                return true;
            }

            // Any other value is tried as text with Double.Parse in the current culture; a parse
            // exception is swallowed and turned into false.
            try
            {
                if (Expression is string)
                    Double.Parse(Expression as string);
                else
                    Double.Parse(Expression.ToString());

                return true;
            }
            catch
            {
            }

            return false;
        }

        private static void ChangeCompanyNametoNumber()
        {
            string sCName = null;
            int iLen = 0;
            int i = 0;
            int iTemp = 0;
            int iTotal = 0;

            sCName = msCompany;
            // Sums the UTF-16 code of every character, so the result ignores order: "AB" and "BA"
            // both give 131.
            iLen = sCName.Length;
            for (i = 0; i <= iLen - 1; i++)
            {
                iTemp = Convert.ToInt32(Convert.ToChar(sCName.Substring(i, 1)));
                iTotal += iTemp;
            }
            miInputtedCompanyName = iTotal;
        }

        // read data from registry and WMI
        private static void ReadData()
        {
            int j = 0;
            string sInfo = null;
            int iSTemp = 0;

            try
            {
                // Each instance of this root\wmi class describes one monitor; its InstanceName and
                // SerialNumberID supply the name, PNPID and serial.
                ManagementClass MI = new ManagementClass("root\\wmi:wmiMonitorID");
                foreach (ManagementObject MO in MI.GetInstances())
                {
                    j++;

                    // Get the monitor name "DEL56C8" from the InstanceName property value
                    sInfo = MO["InstanceName"].ToString();

                    // remove "DISPLAY\" from the InstanceName property value
                    iSTemp = sInfo.IndexOf(@"\");
                    sInfo = sInfo.Substring(iSTemp + 1);

                    // remove "DEL56C8\" from the InstanceName property value
                    iSTemp = sInfo.IndexOf(@"\");

                    // removed "_0" from the result
                    string sPNPID = sInfo.Substring(iSTemp + 1);
                    // Drops the last two characters (the "_0" suffix), so the result can equal the
                    // ID that GetVideoInput cuts at the first underscore.
                    sPNPID = sPNPID.Substring(0, sPNPID.Length - 2);
                    sInfo = sInfo.Substring(0, iSTemp);

                    // get serial number
                    string temp = "";
                    // SerialNumberID is an array of UInt16 character codes; zero entries are
                    // skipped, so the serial ends where the real characters end.
                    foreach (UInt16 z in (UInt16[])MO["SerialNumberID"])
                        if (z != 0)
                            temp += Convert.ToChar(z);

                    // store data in the declared variables
                    Array.Resize<Res_data>(ref goMon, j);
                    // goMon was just resized to j entries, keeping the earlier ones, so j - 1 is
                    // the new slot. The first resize shrinks the initial 257-element array.
                    goMon[j - 1].ES_MonitorName = sInfo;
                    goMon[j - 1].sPNPID = sPNPID;
                    goMon[j - 1].sMIRFlags = "1";
                    goMon[j - 1].sSerial = temp;
                    AddLine("Monitor: " + sInfo, 1);
                    AddLine("PNPID: " + sPNPID, 1);
                    AddLine("SN: " + temp, 1);
                    // Fills every other field with defaults, including a zero resolution, before
                    // the later steps overwrite what they can read. The name, PNPID, flag and
                    // serial set above are not touched.
                    SetDefaults(j - 1);
                }
                // Mon_count is set only after the loop, and the calls below rely on it.
                // GetResolution matches monitors on the WMI serial, so CheckForInternalSN, which
                // replaces that serial, must come last.
                Mon_count = j;
                GetVideoInput();
                GetResolution();
                CheckForInternalSN();
            }
            catch (Exception oEx)
            {
                // Errors from the WMI loop reach this catch, while GetVideoInput and GetResolution
                // catch their own. The registry-based fallbacks then refill goMon starting at
                // index 0.
                AddLine("Error in ReadData: " + oEx.Message, 1);
                GetDisplayInfoIfVM();
                
            }

        }
        
        private static void CheckForInternalSN()
        {
            int i = 0;

            for(i=0; i<=Mon_count-1; i ++)
            {
                // A monitor whose connection GetVideoType reported as "Internal" gets a fixed
                // serial label in place of the value read earlier.
                if (goMon[i].sVideoOutput == "Internal")
                {
                    goMon[i].sSerial = "(Internal Monitor)";
                    AddLine("Updating " + goMon[i].ES_MonitorName + " SN as it is a laptop monitor.", 1);
                }
            }
        }

        // get the connection type
        private static void GetVideoInput()
        {
            string sKey = null;
            int j = 0;
            try
            {
                // A second root\wmi class supplies connection parameters; its InstanceName has the
                // same shape as the monitor class's, which is how results are matched back to
                // goMon.
                ManagementClass MI1 = new ManagementClass("root\\wmi:wmiMonitorConnectionParams");
                foreach (ManagementObject MO in MI1.GetInstances())
                {
                    sKey = MO["InstanceName"].ToString();

                    string sHolder = null;
                    string sType = null;

                    j++;

                    int iSTemp = sKey.IndexOf(@"\");
                    sKey = sKey.Substring(iSTemp + 1);
                    iSTemp = sKey.IndexOf(@"\");
                    string sID = sKey.Substring(iSTemp + 1);
                    sKey = sKey.Substring(0, iSTemp);

                    //remove any suffix on PNPID
                    iSTemp = sID.IndexOf("_");
                    // Cuts the ID at its first underscore. An ID without one gives IndexOf -1, so
                    // Substring throws and the catch ends the pass, leaving the remaining monitors
                    // at "Unknown".
                    sID = sID.Substring(0, iSTemp);
                    iSTemp = 0;

                    for (iSTemp = 0; iSTemp <= Mon_count - 1; iSTemp++)
                    {
                        // Both the model name and the PNPID must match; the first match wins and
                        // the search stops.
                        if (sKey == goMon[iSTemp].ES_MonitorName & sID == goMon[iSTemp].sPNPID)
                        {
                            sHolder = MO["VideoOutputTechnology"].ToString();
                            // The numeric VideoOutputTechnology value is turned into text, and the
                            // date is stamped only for matched monitors.
                            sType = GetVideoType(ref sHolder);

                            goMon[iSTemp].sVideoOutput = sType;
                            goMon[iSTemp].sDateChecked = CreateWMIDate();           
                            break;
                        }
                    }
                }
            }
            catch (Exception oEx)
            {
                AddLine("Error in GetVideoInput: " + oEx.Message, 1);               
            }

        }

        private static void GetResolution()
        {
            RegistryKey key;
            string[] sConfig;
            Int64 lLatestStamp;
            Int64 lTimeStamp = 0;
            int j = 0;
            int k = 0;
            string sActive = "";
            string sRes = "";
            int iMon = 0;
            int i;
            // Scratch list for the members of one configuration group in the duplicate-monitor
            // branch.
            Temp_Data[] Temp = new Temp_Data[25];

            try
            {
                key = Registry.LocalMachine;

                // find the sub key under Configuration key with the largest Timestamp
                using (RegistryKey oKey = key.OpenSubKey(@"System\CurrentControlSet\Control\GraphicsDrivers\Configuration"))
                    sConfig = oKey.GetSubKeyNames();
                // Each configuration subkey carries a Timestamp; the loop remembers the 1-based
                // position k of the newest one, taking the first on ties. If none is above 0, k
                // stays 0 and no configuration is chosen.
                foreach (string sKey in sConfig)
                {
                    if (mbVerbose)
                    {
                        AddLine("Get Resolution key (Timestamp): " + sKey, 1);
                    }
                    j ++;
                    using (RegistryKey oKey = key.OpenSubKey(@"System\CurrentControlSet\Control\GraphicsDrivers\Configuration\" + sKey))
                        lLatestStamp = Convert.ToInt64(oKey.GetValue("Timestamp"));
                    if (lLatestStamp > lTimeStamp)
                    {
                        lTimeStamp = lLatestStamp;
                        k = j;
                    }

                }

                if (mbVerbose)
                {
                    AddLine("iStoredIndex: " + k.ToString(), 1);
                }
                // get the present resolver setting

                j = 0;
                // Second pass finds the chosen subkey by its position, since only the index was
                // kept.
                foreach (string sKey in sConfig)
                {
                    j++;
                    if (j == k)
                    {
                        string[] sSubConfig;
                        using (RegistryKey oKey = key.OpenSubKey(@"System\CurrentControlSet\Control\GraphicsDrivers\Configuration\" + sKey))
                            sSubConfig = oKey.GetSubKeyNames();

                        // The name of the chosen subkey describes its monitors. The branches below
                        // split it on "+" and "*" and read each entry as a seven-character model
                        // name followed by the serial up to the next underscore.
                        sActive = sKey;

                        if (mbVerbose)
                        {
                            AddLine("Get Resolution key(Active Monitors): " + sKey, 1);
                        }

                        sRes = @"System\CurrentControlSet\Control\GraphicsDrivers\Configuration\" + sActive;

                        // iMon becomes the number of path subkeys under the chosen configuration;
                        // comparing it with Mon_count decides which branch reads the data.
                        foreach (string sKey2 in sSubConfig)
                        {
                            iMon++;
                        }

                        break;
                    }
                }

                // Read resolution if no duplicate monitors and only one monitor found
                if (Mon_count == 1 & iMon == 1)
                {
                    if (mbVerbose)
                    {
                        AddLine("Get Resolution- monitors = 1", 1);
                    }

                    // With one monitor, the serial is the text from character 7 up to the first
                    // underscore: a name starting "DEL56C8" then "1234_" gives "1234". Without an
                    // underscore, Substring throws and the catch ends the method.
                    if (sActive.Length > 0)
                    {
                        j = sActive.IndexOf("_");
                        String SN = sActive.Substring(7, j - 7);
                        goMon[0].sSerial = SN;
                    }

                    // Surface values come from path 00 and mode values from its subkey 00\00. A
                    // missing value makes ToString throw, leaving every later field at its
                    // default.
                    goMon[0].sCurrentRes_Horiz = key.OpenSubKey(sRes + @"\00").GetValue("PrimSurfSize.cx").ToString();

                    goMon[0].sCurrentRes_Vert = key.OpenSubKey(sRes + @"\00").GetValue("PrimSurfSize.cy").ToString();

                    goMon[0].sColorBasis = key.OpenSubKey(sRes + @"\00").GetValue("ColorBasis").ToString();

                    goMon[0].sPixelFormat = key.OpenSubKey(sRes + @"\00").GetValue("PixelFormat").ToString();

                    goMon[0].sStride = key.OpenSubKey(sRes + @"\00").GetValue("Stride").ToString();

                    goMon[0].sPosition_Horiz = key.OpenSubKey(sRes + @"\00").GetValue("Position.cx").ToString();

                    goMon[0].sPosition_Vert = key.OpenSubKey(sRes + @"\00").GetValue("Position.cy").ToString();

                    goMon[0].sFlags = key.OpenSubKey(sRes + @"\00\00").GetValue("Flags").ToString();

                    goMon[0].sPixelRate = key.OpenSubKey(sRes + @"\00\00").GetValue("PixelRate").ToString();

                    goMon[0].sRotation = key.OpenSubKey(sRes + @"\00\00").GetValue("Rotation").ToString();

                    goMon[0].sScaling = key.OpenSubKey(sRes + @"\00\00").GetValue("Scaling").ToString();

                    goMon[0].sVideoStandard = key.OpenSubKey(sRes + @"\00\00").GetValue("VideoStandard").ToString();

                    goMon[0].bCloned = false;

                    // The only monitor is always primary and never cloned.
                    goMon[0].bPrimary = true;
                }
                // Read resolution if no duplicate but monitors more than one
                else if (Mon_count > 1 & iMon == 1)
                {
                    if (mbVerbose)
                    {
                        AddLine("Get Resolution- monitors > 1", 1);
                    }

                    // read primary monitor resolution
                    int hRes = Convert.ToInt32(key.OpenSubKey(sRes + @"\00").GetValue("PrimSurfSize.cx"));
                    int vRes = Convert.ToInt32(key.OpenSubKey(sRes + @"\00").GetValue("PrimSurfSize.cy"));


                    // assign primary monitor resolution to all monitors
                    j = 0;
                    for (j = 0; j <= Mon_count - 1; j++)
                    {
                        goMon[j].sCurrentRes_Horiz = hRes.ToString();
                        goMon[j].sCurrentRes_Vert = vRes.ToString();
                        goMon[j].sColorBasis = key.OpenSubKey(sRes + @"\00").GetValue("ColorBasis").ToString();
                        goMon[j].sPixelFormat = key.OpenSubKey(sRes + @"\00").GetValue("PixelFormat").ToString();
                        goMon[j].sStride = key.OpenSubKey(sRes + @"\00").GetValue("Stride").ToString();
                        goMon[j].sPosition_Horiz = key.OpenSubKey(sRes + @"\00").GetValue("Position.cx").ToString();
                        goMon[j].sPosition_Vert = key.OpenSubKey(sRes + @"\00").GetValue("Position.cy").ToString();
                        goMon[j].bPrimary = true;
                        goMon[j].bCloned = false;
                    }

                    // assign specific resolution settings to monitors
                    k = -1;
                    // sRes now ends in "\00\0". Each pass appends the single digit k to name the
                    // mode subkey (00\00, 00\01, ...) and trims it again afterwards, so k must
                    // stay below 10, which the five-pass cap ensures.
                    sRes = sRes + @"\00\0";

                    if (sActive.Length > 0)
                    {
                        int iErrorLimit = 0;
                        // The configuration name lists its monitors separated by "*". Each pass
                        // handles the head of that list and then drops everything up to the next
                        // "*", also when it matches no monitor. iErrorLimit caps the loop at 5
                        // passes.
                        do
                        {
                            iErrorLimit++;
                            string sHead = sActive;
                            j = sActive.IndexOf("_");
                            string sName = sActive.Substring(0, 7);
                            String SN = sActive.Substring(7, j - 7);
                            AddLine("sSerial: " + SN, 1);

                            // k advances on every pass, matched or not, so it follows the entry's
                            // position in the list.
                            k++;
                            j = 0;
                            for (j = 0; j <= Mon_count - 1; j++)
                            {
                                // Matching needs the WMI serial to equal the serial in the name; a
                                // monitor whose two serials differ keeps its default mode values.
                                if (sName == goMon[j].ES_MonitorName & SN == goMon[j].sSerial)
                                {
                                    sRes += k.ToString();
                                    goMon[j].sFlags = key.OpenSubKey(sRes).GetValue("Flags").ToString();
                                    goMon[j].sPixelRate = key.OpenSubKey(sRes).GetValue("PixelRate").ToString();
                                    goMon[j].sRotation = key.OpenSubKey(sRes).GetValue("Rotation").ToString();
                                    goMon[j].sScaling = key.OpenSubKey(sRes).GetValue("Scaling").ToString();
                                    goMon[j].sVideoStandard = key.OpenSubKey(sRes).GetValue("VideoStandard").ToString();
                                    goMon[j].sSerial = SN;

                                    j = sActive.IndexOf("*");
                                    if (j > 0)
                                    {
                                        sActive = sActive.Substring(j + 1);
                                    }
                                    else
                                    {
                                        sActive = "";
                                    }
                                    // Removes the digit appended above, so the next pass can
                                    // append its own.
                                    sRes = sRes.Substring(0, sRes.Length - 1);
                                    break;
                                }

                            }
                            // A head that matched no monitor is dropped here.
                            if (sActive == sHead)
                            {
                                j = sActive.IndexOf("*");
                                sActive = (j > 0) ? sActive.Substring(j + 1) : "";
                            }
                        }
                        while (sActive.Length > 0 & iErrorLimit < 5);
                    }
                }
                // Read monitor info with duplicate monitors
                else if (Mon_count > 1 & iMon != Mon_count)
                {
                    // Several paths whose count differs from the monitor count. "+" separates
                    // paths, numbered by k from 0, and "*" separates the monitors sharing one
                    // path, which are flagged as clones.
                    String sMonMaster = null;
                    int iMonMaster = 0;
                    int iErrorLimit = 0;

                    k = -1;

                    do
                    {
                        // Takes the text up to the next "+" as this group. The last group has no
                        // "+", which empties sActive and ends the outer loop.
                        j = sActive.IndexOf("+");
                        k++;
                        if (j > 0)
                        {
                            sMonMaster = sActive.Substring(0, j);
                            sActive = sActive.Substring(j + 1);
                        }
                        else
                        {
                            sMonMaster = sActive;
                            sActive = "";
                        }

                        j = sMonMaster.IndexOf("*");

                        iMonMaster = 0;  //number of monitor info packets- 1

                        if (j > 0)
                        {
                            // iErrorLimit is shared by all groups and never reset. After five
                            // member passes in total, each later group still runs the body once
                            // and records only its first member.
                            do
                            {
                                iErrorLimit++;
                                Temp[iMonMaster].sName = sMonMaster.Substring(0, 7);
                                j = sMonMaster.IndexOf("_");

                                if (j > 0)
                                {
                                    Temp[iMonMaster].sSN = sMonMaster.Substring(7, j - 7);
                                    // The two characters after the underscore select the member's
                                    // mode subkey below its path key.
                                    Temp[iMonMaster].sIndex = sMonMaster.Substring(j + 1, 2);
                                }

                                j = sMonMaster.IndexOf("*");
                                if (j > 0)
                                {
                                    sMonMaster = sMonMaster.Substring(j + 1);
                                }
                                else
                                {
                                    sMonMaster = "";
                                }
                                iMonMaster++;
                            }
                            while (sMonMaster.Length > 0 & iErrorLimit < 5);
                        }
                        else
                        {
                            // A group with a single monitor uses mode subkey 00 and counts one
                            // member.
                            Temp[0].sName = sMonMaster.Substring(0, 7);
                            Temp[0].sIndex = "00";
                            j = sMonMaster.IndexOf("_");
                            if (j > 0)
                            {
                                Temp[0].sSN = sMonMaster.Substring(7, j - 7);
                            }
                            iMonMaster = 1;
                        }


                        int l = 0;
                        for (l = 0; l <= iMonMaster - 1; l++)
                        {
                            string sName = Temp[l].sName;
                            string sSN = Temp[l].sSN;

                            // Reuses iMon, which no longer counts paths here, as the monitor
                            // index.
                            for (iMon = 0; iMon <= Mon_count - 1; iMon++)
                            {
                                if (sName == goMon[iMon].ES_MonitorName & sSN == goMon[iMon].sSerial)
                                {
                                    // Surface values come from path key 0k: \00 for the first
                                    // group, \01 for the second.
                                    goMon[iMon].sCurrentRes_Horiz = Convert.ToInt32(key.OpenSubKey(sRes + @"\0" + k.ToString()).GetValue("PrimSurfSize.cx")).ToString();
                                    goMon[iMon].sCurrentRes_Vert = Convert.ToInt32(key.OpenSubKey(sRes + @"\0" + k.ToString()).GetValue("PrimSurfSize.cy")).ToString();

                                    goMon[iMon].sColorBasis = key.OpenSubKey(sRes + @"\0" + k.ToString()).GetValue("ColorBasis").ToString();

                                    goMon[iMon].sPixelFormat = key.OpenSubKey(sRes + @"\0" + k.ToString()).GetValue("PixelFormat").ToString();

                                    goMon[iMon].sStride = key.OpenSubKey(sRes + @"\0" + k.ToString()).GetValue("Stride").ToString();

                                    goMon[iMon].sPosition_Horiz = key.OpenSubKey(sRes + @"\0" + k.ToString()).GetValue("Position.cx").ToString();

                                    goMon[iMon].sPosition_Vert = key.OpenSubKey(sRes + @"\0" + k.ToString()).GetValue("Position.cy").ToString();
                                    
                                    try   //if this data doesn't exist in the registry, don't complain
                                    {
                                        // Mode values sit under the member's own index, as in
                                        // 01\00 for the first member of the second group.
                                        goMon[iMon].sFlags = key.OpenSubKey(sRes + @"\0" + k.ToString() + @"\" + Temp[l].sIndex).GetValue("Flags").ToString();
                                        goMon[iMon].sPixelRate = key.OpenSubKey(sRes + @"\0" + k.ToString() + @"\" + Temp[l].sIndex).GetValue("PixelRate").ToString();
                                        goMon[iMon].sRotation = key.OpenSubKey(sRes + @"\0" + k.ToString() + @"\" + Temp[l].sIndex).GetValue("Rotation").ToString();
                                        goMon[iMon].sScaling = key.OpenSubKey(sRes + @"\0" + k.ToString() + @"\" + Temp[l].sIndex).GetValue("Scaling").ToString();
                                        goMon[iMon].sVideoStandard = key.OpenSubKey(sRes + @"\0" + k.ToString() + @"\" + Temp[l].sIndex).GetValue("VideoStandard").ToString();
                                    }
                                    catch
                                    {
                                    }

                                    
                                    goMon[iMon].sSerial = Temp[l].sSN;

                                    // A monitor at position 0,0 is taken as the primary one.
                                    if (goMon[iMon].sPosition_Vert == "0" & goMon[iMon].sPosition_Horiz == "0")
                                    {
                                        goMon[iMon].bPrimary = true;
                                    }
                                    else
                                    {
                                        goMon[iMon].bPrimary = false;
                                    }

                                    // A group with more than one member means its monitors share
                                    // one path, so each is flagged cloned. The break ends the
                                    // search for this member.
                                    if (iMonMaster > 1)
                                    {
                                        goMon[iMon].bCloned = true;
                                        break;
                                    }
                                    else
                                    {
                                        goMon[iMon].bCloned = false;
                                        break;
                                    }
                                }
                            }
                        }
                    }
                    while (sActive.Length > 0);


                }
                // Read monitor info with unactive monitors
                else if (Mon_count == iMon)
                {

                    if (mbVerbose)
                    {
                        AddLine("Get Resolution- monitors = mon_count", 1);
                    }

                    // One path per monitor. Entries are separated by "+", and k counts only
                    // matched entries, so the n-th matched monitor reads path \0n with mode subkey
                    // \0n\00.
                    k = -1;
                    sRes = sRes + @"\0";
                    if (sActive.Length > 0)
                    {
                        int iErrorLimit = 0;

                        do
                        {
                            iErrorLimit++;

                            // sActive moves on only after a match, so an entry that matches no
                            // monitor is parsed again on each pass until iErrorLimit reaches 5.
                            j = sActive.IndexOf("_");
                            string sName = sActive.Substring(0, 7);
                            String SN = sActive.Substring(7, j - 7);

                            AddLine("sSerial: " + SN, 1);
                            i = 0;

                            for (i = 0; i <= Mon_count - 1; i++)
                            {
                                if (sName == goMon[i].ES_MonitorName & SN == goMon[i].sSerial)
                                {
                                    k++;
                                    sRes += k.ToString();

                                    goMon[i].sCurrentRes_Horiz = key.OpenSubKey(sRes).GetValue("PrimSurfSize.cx").ToString();
                                    goMon[i].sCurrentRes_Vert = key.OpenSubKey(sRes).GetValue("PrimSurfSize.cy").ToString();

                                    goMon[i].sColorBasis = key.OpenSubKey(sRes).GetValue("ColorBasis").ToString();
                                    goMon[i].sPixelFormat = key.OpenSubKey(sRes).GetValue("PixelFormat").ToString();

                                    goMon[i].sStride = key.OpenSubKey(sRes).GetValue("Stride").ToString();

                                    goMon[i].sPosition_Horiz = key.OpenSubKey(sRes).GetValue("Position.cx").ToString();
                                    goMon[i].sPosition_Vert = key.OpenSubKey(sRes).GetValue("Position.cy").ToString();

                                    goMon[i].sFlags = key.OpenSubKey(sRes + @"\00").GetValue("Flags").ToString();
                                    goMon[i].sPixelRate = key.OpenSubKey(sRes + @"\00").GetValue("PixelRate").ToString();
                                    goMon[i].sRotation = key.OpenSubKey(sRes + @"\00").GetValue("Rotation").ToString();
                                    goMon[i].sScaling = key.OpenSubKey(sRes + @"\00").GetValue("Scaling").ToString();
                                    goMon[i].sVideoStandard = key.OpenSubKey(sRes + @"\00").GetValue("VideoStandard").ToString();

                                    goMon[i].sSerial = SN;
                                    if (goMon[i].sPosition_Vert == "0" & goMon[i].sPosition_Horiz == "0")
                                    {
                                        goMon[i].bPrimary = true;
                                    }
                                    else
                                    {
                                        goMon[i].bPrimary = false;
                                    }

                                    goMon[i].bCloned = false;

                                    j = sActive.IndexOf("+");
                                    if (j > 0)
                                    {
                                        sActive = sActive.Substring(j + 1);
                                    }
                                    else
                                    {
                                        sActive = "";
                                    }
                                    sRes = sRes.Substring(0, sRes.Length - 1);
                                    break;
                                }

                            }

                        }
                        while (sActive.Length > 0 & iErrorLimit < 5);
                    }
                }



            }
            catch (Exception oEx)
            {
                // Any failed registry read ends the whole method; monitors not yet filled keep
                // their SetDefaults values.
                AddLine("Error in GetResolution: " + oEx.Message, 3);               
            }

        }

        private static string GetVideoType(ref string sType)
        {
            // Maps the decimal text of VideoOutputTechnology to a description by exact text match.
            // Values without a case, such as "7", return "Error".
            switch (sType)
            {
                case "-2":
                    {
                        return "Uninitialized";
                    }

                case "-1":
                    {
                        return "Other";
                    }

                case "0":
                    {
                        return "HD15 (VGA) connector";
                    }

                case "1":
                    {
                        return "S-video connector";
                    }

                case "2":
                    {
                        return "Composite video connectors";
                    }

                case "3":
                    {
                        return "Component video connectors";
                    }

                case "4":
                    {
                        return "Digital Video Interface (DVI) connector";
                    }

                case "5":
                    {
                        return "High-Definition Multimedia Interface (HDMI) connector";
                    }

                case "6":
                    {
                        return "Low Voltage Differential Swing (LVDS) or Mobile Industry Processor Interface (MIPI) Digital Serial Interface (DSI) connector";
                    }

                case "8":
                    {
                        return "D-Jpn connector";
                    }

                case "9":
                    {
                        return "SDI connector";
                    }

                case "10":
                    {
                        return "External display port";
                    }

                case "11":
                    {
                        return "Embedded display port";
                    }

                case "12":
                    {
                        return "Unified Display Interface (UDI)";
                    }

                case "13":
                    {
                        return "Embedded UDI";
                    }

                case "14":
                    {
                        return "Dongle cable that supports SDTV";
                    }

                case "15":
                    {
                        return "Wireless displays (Miracast)";
                    }

                case "2147483648":
                    {
                        return "Internal";
                    }

                case "4294967295":
                    {
                        return "Virtual Monitor";
                    }
                default:
                    {
                        return "Error";
                    }
            }
        }


        // Get VM Display Info
        private static void GetDisplayInfoIfVM()
        {
            string sKey = @"System\CurrentControlSet\Services\Monitor\Enum";
            int j;
            int iSTemp = 0;
            int i = 0;
            string sKeyName = null;
            string sPNPID = null;

            AddLine("Reading Display information for VM.", 1);
            try
            {
                // if Count exists in Key then computer is a VM
                j = Convert.ToInt32(Registry.LocalMachine.OpenSubKey(sKey).GetValue("Count"));
                // A missing Count value converts to 0 and skips the loop. A missing Monitor\Enum
                // key throws on the line above instead and sends control to method 2.
                if (j > 0)
                {
                    // read Key values up to Count
                    for (i = 0; i <= j - 1; i++)
                    {
                        // get key at index [i]
                        sKeyName = Registry.LocalMachine.OpenSubKey(sKey).GetValue(i.ToString()).ToString();
                        // Each value is a device path of the form DISPLAY\model\instance. The
                        // model becomes the monitor name, and everything after the second
                        // backslash becomes the PNPID, with no suffix trimmed.
                        iSTemp = sKeyName.IndexOf(@"\");
                        sKeyName = sKeyName.Substring(iSTemp + 1);
                        iSTemp = sKeyName.IndexOf(@"\");
                        sPNPID = sKeyName.Substring(iSTemp + 1);
                        sKeyName = sKeyName.Substring(0, iSTemp);

                        // store values 
                        Array.Resize<Res_data>(ref goMon, (i + 1));
                        goMon[i].ES_MonitorName = sKeyName;
                        goMon[i].sPNPID = sPNPID;

                        goMon[i].sCurrentRes_Horiz = "0";
                        goMon[i].sCurrentRes_Vert = "0";
                        // Marks the record as coming from the VM fallback.
                        goMon[i].sMIRFlags = "2";
                        SetDefaults(i);

                        // Tracks the loop, so Mon_count stays correct even if a later value fails.
                        Mon_count = i + 1;
                    }
                }

                // Runs even when Count is 0. An exception from it also lands in the catch and
                // starts method 2.
                ReadResolutionDataForVM();
            }
            catch (Exception oEx)
            {
                AddLine("Count in Monitor key doesn't exist. Trying method 2 for VM. " + oEx.Message, 2);
                // Runs inside this catch block, so an exception it throws leaves both this method
                // and ReadData's catch.
                ReadResolution2ForVM();
            }

        }

        private static void ReadResolution2ForVM()
        {
            bool bDefaultPNPIDFound = false;
            string sTempKey = null;
            string sGUID = null;
            string sDriverKey = null;
            int iPos = 0;
            string sMaxResolution = null;
            string sPNPID = null;

            AddLine("Reading Resolution2 information for VM.", 1);

            // Only the Default_Monitor device class under Enum\display is examined.
            string[] dispkeys = Registry.LocalMachine.OpenSubKey(@"SYSTEM\CurrentControlSet\Enum\display").GetSubKeyNames();

            foreach (string disp in dispkeys)
            {
                if (disp == "Default_Monitor")
                {
                    string[] Hardkeys = Registry.LocalMachine.OpenSubKey(@"SYSTEM\CurrentControlSet\Enum\display\" + disp).GetSubKeyNames();

                    foreach (string Hardkey in Hardkeys)
                    {
                        string[] Otherkeys = Registry.LocalMachine.OpenSubKey(@"SYSTEM\CurrentControlSet\Enum\display\" + disp + @"\" + Hardkey).GetSubKeyNames();

                        // An instance with a Control subkey is taken as the active one. The break
                        // leaves only this inner loop, so when several instances have one, the
                        // last in enumeration order wins.
                        foreach (string Otherkey in Otherkeys)
                        {
                            if (Otherkey == "Control")
                            {
                                bDefaultPNPIDFound = true;
                                sPNPID = Hardkey;
                                AddLine("PNPID: " + sPNPID, 1);
                                break;
                            }
                        }
                    }
                    if (bDefaultPNPIDFound)
                    {
                        sTempKey = @"SYSTEM\CurrentControlSet\Enum\display\" + disp + @"\" + sPNPID;
                        // The Driver value has the form class GUID, backslash, index; it is split
                        // at the backslash to build the driver's key under Control\Class.
                        String sSubKey = (String)Registry.LocalMachine.OpenSubKey(sTempKey).GetValue("Driver");

                        iPos = sSubKey.IndexOf(@"\");
                        sGUID = sSubKey.Substring(0, iPos);
                        sDriverKey = sSubKey.Substring(iPos + 1);

                        AddLine("GUID: " + sGUID, 1);
                        AddLine("Key: " + sDriverKey, 1);

              
                        sTempKey = @"SYSTEM\CurrentControlSet\Control\Class\" + sGUID + @"\" + sDriverKey;


                        try
                        {
                            // MaxResolution holds "width,height". A missing value or a missing
                            // comma makes the code below throw, and the catch stores a 0 by 0
                            // default instead.
                            sMaxResolution = (String)Registry.LocalMachine.OpenSubKey(sTempKey).GetValue("MaxResolution");

                            iPos = sMaxResolution.IndexOf(",");

                            // Replaces any earlier records with a single Default_Monitor entry.
                            // Defaults are applied before the resolution, so they do not overwrite
                            // it.
                            Array.Resize<Res_data>(ref goMon, 1);

                            goMon[0].ES_MonitorName = "Default_Monitor";

                            goMon[0].sPNPID = sPNPID;

                            goMon[0].sMIRFlags = "2";
                            SetDefaults(0);
                            Mon_count = 1;

                            goMon[0].sCurrentRes_Horiz = sMaxResolution.Substring(0, iPos);
                            goMon[0].sCurrentRes_Vert = sMaxResolution.Substring(iPos + 1);

                            AddLine("Resolution is: " + goMon[0].sCurrentRes_Horiz + "," + goMon[0].sCurrentRes_Vert, 1);
                         }
                        catch (Exception)
                        {
                            AddLine("Resolution does not exist for " + disp + ". Adding default info.", 2);

                            Array.Resize<Res_data>(ref goMon, 1);

                            goMon[0].ES_MonitorName = "Default_Monitor";

                            goMon[0].sPNPID = sPNPID;
                            goMon[0].sMIRFlags = "2";
                            SetDefaults(0);
                            Mon_count = 1;

                            goMon[0].sCurrentRes_Horiz = "0";
                            goMon[0].sCurrentRes_Vert = "0";

                            continue;
                        }

                        // Ends the scan once a resolution has been stored.
                        break;
                     
                    }
                }
            }


        }

       //add data for resolution rather than current resolution
        private static void ReadResolutionDataForVM()
        {
            string sTempKey = null;
            string sGUID = null;
            string sDriverKey = null;
            int iPos = 0;
            string sMaxResolution = null;
            int iTemp = 0;

            AddLine("Reading Resolution information for VM.", 1);

            string[] dispkeys = Registry.LocalMachine.OpenSubKey(@"SYSTEM\CurrentControlSet\Enum\display").GetSubKeyNames();

            // Visits each device class named like a stored monitor, then the instance key equal to
            // that monitor's PNPID, and reads the resolution from the driver's MaxResolution
            // value.
            foreach (string disp in dispkeys)
            {
                for (iTemp = 0; iTemp <= Mon_count - 1; iTemp++)
                {
                    if (disp == goMon[iTemp].ES_MonitorName)
                    {

                        string[] Hardkeys = Registry.LocalMachine.OpenSubKey(@"SYSTEM\CurrentControlSet\Enum\display\" + disp).GetSubKeyNames();

                        foreach (string Hardkey in Hardkeys)
                        {
                            if (Hardkey == goMon[iTemp].sPNPID)
                            {
                                sTempKey = @"SYSTEM\CurrentControlSet\Enum\display\" + disp + @"\" + Hardkey;
                                // A missing Driver value makes IndexOf below throw outside the
                                // inner try. That ends this method and, through
                                // GetDisplayInfoIfVM's catch, starts method 2.
                                String sSubKey = (String)Registry.LocalMachine.OpenSubKey(sTempKey).GetValue("Driver");

                                iPos = sSubKey.IndexOf(@"\");
                                sGUID = sSubKey.Substring(0, iPos);
                                sDriverKey = sSubKey.Substring(iPos + 1);

                                AddLine("GUID: " + sGUID, 1);
                                AddLine("Key: " + sDriverKey, 1);

                                sTempKey = @"SYSTEM\CurrentControlSet\Control\Class\" + sGUID + @"\" + sDriverKey;


                                try
                                {
                                    sMaxResolution = (String)Registry.LocalMachine.OpenSubKey(sTempKey).GetValue("MaxResolution");

                                    // For "1024,768" the comma is at index 4, giving "1024" and
                                    // "768". Without a comma, Substring throws, the catch logs it,
                                    // and the monitor keeps resolution 0.
                                    iPos = sMaxResolution.IndexOf(",");

                                    goMon[iTemp].sCurrentRes_Horiz = sMaxResolution.Substring(0, iPos);
                                    goMon[iTemp].sCurrentRes_Vert = sMaxResolution.Substring(iPos + 1);

                                    AddLine("Resolution is: " + goMon[iTemp].sCurrentRes_Horiz + "," + goMon[iTemp].sCurrentRes_Vert, 1);
                                }
                                catch (Exception)
                                {
                                    AddLine("Resolution doesn't exist for " + disp, 2);
                                }


                            }
                        }
                    }
                }
            }
        }

        private static string CreateWMIDate()
        {
            // Returned unchanged when building the timestamp fails.
            string dTime = "Jan. 1, 1980";
            if (mbVerbose)
            {
                AddLine("Creating WMI date", 1);
            }
            try
            {
                TimeZone zone = TimeZone.CurrentTimeZone;
                // Round-trips through text, which drops the fractional seconds; dNow then supplies
                // both the offset and the time of day.
                DateTime dNow = Convert.ToDateTime(DateTime.Now.ToString());

                TimeSpan difference = zone.GetUtcOffset(dNow);
                Double dOffsetMinutes = difference.TotalMinutes;

                string TimeZoneDifference = dOffsetMinutes.ToString();
                if (mbVerbose)
                {
                    AddLine("WMI date offset" + TimeZoneDifference, 1);
                }
                // The offset in minutes is written as a sign and three digits, for example "-240"
                // or "+060".
                TimeZoneDifference = (dOffsetMinutes < 0 ? "-" : "+") + Math.Abs(dOffsetMinutes).ToString("000");

                // Year, month and day come from DateTime.Today rather than dNow, and each part
                // below is padded to two digits.
                int iyear = System.DateTime.Today.Year;
                string sMonth = System.DateTime.Today.Month.ToString();
                if (mbVerbose)
                {
                    AddLine("WMI Month" + sMonth, 1);
                }
                if (sMonth.Length == 1)
                {
                    sMonth = "0" + sMonth;
                }

                string sDay = System.DateTime.Today.Day.ToString();
                if (sDay.Length == 1)
                {
                    sDay = "0" + sDay;
                }

                string sHour = dNow.Hour.ToString();
                if (sHour.Length == 1)
                {
                    sHour = "0" + sHour;
                }

                string sMin = dNow.Minute.ToString();
                if (sMin.Length == 1)
                {
                    sMin = "0" + sMin;
                }

                string sSec = dNow.Second.ToString();
                if (sSec.Length == 1)
                {
                    sSec = "0" + sSec;
                }

                // Produces the CIM datetime layout yyyymmddHHMMSS.mmmmmm followed by the signed
                // minute offset, with microseconds always zero; 14:05:09 at offset +060 ends in
                // "140509.000000+060".
                dTime = iyear + sMonth + sDay + sHour + sMin + sSec + ".000000" + TimeZoneDifference;
            }
            catch (Exception oEx)
            {
                AddLine("Error Handle Triggared in frmDisplay.CreateWMIDate: " + oEx.Message, 3);
            }
            return dTime;
        }

        public static void ReadDefaultsFromRegistry()
        {
            RegistryKey key = null;
            string sKey = null;

            sKey = @"Software\Ralrato\MIR v5 Client";
            try
            {
                AddLine("Starting Reading Defaults from Registry", 1);
                // Opened read-only. It returns null when absent, which triggers the alternate key
                // below.
                key = Registry.LocalMachine.OpenSubKey(sKey, false);

                // for 64 bit registry
                if(key == null)
                {
                    sKey = @"Software\\Ralrato_32\\MIR v5 Client";                    
                    key = Registry.LocalMachine.OpenSubKey(sKey);                    
                }

                if (key != null)
                {

                    // Value names are matched by substring, so any name containing "CompanyName",
                    // "LicenseKey" or "Verbose" is taken, and a later match overwrites an earlier
                    // one.
                    foreach (string eachValueName in key.GetValueNames())
                    {
                        AddLine("Value Name: " + eachValueName, 1);
                        if (eachValueName.IndexOf("CompanyName") > -1)
                        {
                            // Trimmed, since ChangeCompanyNametoNumber sums every character and
                            // each surrounding space would otherwise add 32.
                            msCompany = key.GetValue(eachValueName).ToString().Trim();
                            AddLine("Company: " + msCompany, 1);
                        }

                        if (eachValueName.IndexOf("LicenseKey") > -1)
                        {
                            msLicenseKey = key.GetValue(eachValueName).ToString();
                            AddLine("License Key found.", 1);
                        }

                        if (eachValueName.IndexOf("Verbose") > -1)
                        {
                            // sKey is reused to hold the value text; the path is no longer needed
                            // once the key is open.
                            sKey = key.GetValue(eachValueName).ToString();
                            AddLine("KeyValue: " + sKey, 1);
                           
                        
                            // Only the exact texts "True" and "False" change mbVerbose.
                            if (sKey == "True")
                            {
                                mbVerbose = true;

                            }

                            if (sKey == "False")
                            {
                                mbVerbose = false;
                            }
                   
                            AddLine("mbVerbose: " + Convert.ToString(mbVerbose), 1);
                        }


                    }

                    AddLine("Defaults Found in Registry", 1);
                    key.Close();
                }
                else
                {
                    AddLine(@"Reg is not found.", 1);
                }

            }
            catch (Exception oEx)
            {
                // After an error, msCompany and msLicenseKey keep their values from an earlier
                // enumeration, or null, and ParseLicenseKey reads both directly.
                AddLine("Error reading from Registry: " + oEx.Message, 3);
            }


        }

        private static void SetDefaults(int iIndex)
        {
            AddLine("Setting Defaults", 1);
            // Resets every field except the name, PNPID, serial and MIRFlags. Callers set those
            // first and store real readings only after this call, since it overwrites the
            // resolution with "0" and the connection with "Unknown".
            goMon[iIndex].bCloned = false;
            goMon[iIndex].bPrimary= false;
            goMon[iIndex].sColorBasis = "n/a";
            goMon[iIndex].sCurrentRes_Horiz = "0";
            goMon[iIndex].sCurrentRes_Vert = "0";
            goMon[iIndex].sFlags = "0";
            goMon[iIndex].sPixelFormat = "n/a";
            goMon[iIndex].sPixelRate = "n/a";
            goMon[iIndex].sPosition_Horiz = "0";
            goMon[iIndex].sPosition_Vert = "0";
            goMon[iIndex].sRotation = "0";
            goMon[iIndex].sScaling = "n/a";
            goMon[iIndex].sStride = "n/a";
            goMon[iIndex].sVideoOutput = "Unknown";
            goMon[iIndex].sVideoStandard = "n/a";
            // CreateWMIDate logs on its own when verbose is on, so each call can add several log
            // lines.
            goMon[iIndex].sDateChecked = CreateWMIDate();
            AddLine("Setting Defaults", 1);

        }
    }  //end public class ResolutionDetails
}
