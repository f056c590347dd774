/*
 * Keeps one static log file for the whole process and appends one marked-up record per call. Each
 * record is tagged with a type (1 information, 2 warning, 3 error), the time and the date.
 * Initialize must run first: it records the user, takes the log path from the SMS client registry
 * setting or, when that is missing or unwritable, from the temp folder, and then writes the intro
 * banner. Every AddLine overload ends in AddLine(string, int), which opens, appends to and closes
 * the file each time, then rolls it over once it passes 2,000,000 bytes. The AddVLine overloads
 * write only while Verbose is set.
 */
using System;
using System.IO;
using System.Reflection;
using System.Security.Principal;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Win32;
using System.Windows.Forms;
using System.Management;

namespace RALSAZO_User
{
    class Logger
    {
        /// <summary>
        /// Read once from the running assembly; the Version property exposes it as text.
        /// </summary>
        static Version version = Assembly.GetExecutingAssembly().GetName().Version;

        /// <summary>
        /// Captured at type initialization, so the intro date and ExecutionDate both show that
        /// moment rather than the time of any later call.
        /// </summary>
        static DateTime startDate = DateTime.Now;

        public static string CurrentUser { get; private set; }
        public static string CurrentUserDomain { get; private set; }
        public static string CurrentUserName { get; private set; }
        public static string ExecutionDate { get; private set; }
        public static string LogFile { get; private set; }
        public static string Version
        {
            get { return version.ToString(); }
        }
        public static bool Verbose { get; set; }

        /// <summary>
        /// Probes LogFile by opening it for writing and creating it if absent; any failure switches
        /// LogFile to the temp folder.
        /// </summary>
        private static void CheckForDirectoryAccess()
        {
            //Test writing to directory, otherwise find temp directory
            try
            {
                //Make sure we can write to the directory
                FileStream fs = new FileStream(LogFile, FileMode.OpenOrCreate, FileAccess.Write);
                fs.Close();

                fs = new FileStream(LogFile, FileMode.OpenOrCreate, FileAccess.Write);
                fs.Close();
            }
            catch
            {
                // Runs before the AddLine so that the message is written to the new path rather
                // than the one that just failed.
                FindTempDirectory();
                AddLine("Current User does not have permissions to Local SMS Path.", 1);
            }
        }

        /// <summary>
        /// Derives the temp folder from a temp file name. The loop walks back to the last
        /// backslash (or slash, as in Mono's "/tmp/tmp12.tmp"), counting the file name plus the
        /// separator in j, and Remove strips both. For
        /// "C:\Temp\tmp12.tmp" (length 17) the loop stops at i = 7 with j = 10, giving
        /// "C:\Temp\&lt;ProductName&gt;.log".
        /// </summary>
        private static void FindTempDirectory()
        {
            string path = null;
            string character = null;
            int i = 0;
            int j = 0;
            character = "";

            //get temp filePath
            path = Path.GetTempFileName();
            // Only its folder is used; the empty file it creates is deleted.
            File.Delete(path);

            //Charecter count of path
            i = path.Length;

            // Stops at the last separator, or at index 1 when none is found, in which case only
            // the first character of the path is kept.
            while (!(character == "\\" | character == "/" | i == 1))
            {
                i = i - 1;
                character = path.Substring(i, 1);
                j = j + 1;
            }
            LogFile = path.Remove(i, j) + "\\" + Application.ProductName + ".log";
        }

        /// <summary>
        /// Writes a rule of Count copies of Character as one record. For example, FillLine('=', 1)
        /// gives 80 equals signs.
        /// </summary>
        public static void FillLine(char Character, int Type, int Count = 80)
        {
            StringBuilder TextLine = new StringBuilder();
            for (int i = 0; i < Count; i++)
                TextLine.Append(Character);

            AddLine(TextLine.ToString(), Type);
        }

        /// <summary>
        /// Writes an empty information record, used as a spacer.
        /// </summary>
        public static void AddLine()
        {
            AddLine(String.Empty, 1);
        }

        /// <summary>
        /// The levels map onto the line types: Maint is information (1), Invalid a warning (2),
        /// Error an error (3).
        /// </summary>
        public enum Levels { Maint = 1, Invalid = 2, Error = 3 }

        public static void AddLine(string Line)
        {
            AddLine(Line, 1);
        }

        public static void AddLine(string Line, Levels Level)
        {
            AddLine(Line, (int)Level);
        }

        /// <summary>
        /// Every overload ends here. Type 2 gets a WARNING: prefix and type 3 an ERROR: prefix. Any
        /// other number is written as is, and the number is copied into the type attribute.
        /// </summary>
        public static void AddLine(string Line, int Type)
        {
            string component = null;
            string thread = null;
            string file = null;

            string hour = null;
            string minute = null;
            string second = null;

            int logsize = 0;

            DateTime From_Time = DateTime.Now;

            string ModifiedLineBase = Line;

            if (Type == 2)
                ModifiedLineBase = "WARNING: " + ModifiedLineBase;
            if (Type == 3)
                ModifiedLineBase = "ERROR: " + ModifiedLineBase;

            // Outside error records, every "fail" in any letter case becomes the literal
            // "[F-A-I-L]". For example, "Failed" becomes "[F-A-I-L]ed", so the plain word appears
            // only in type 3 lines.
            if (Type != 3) ModifiedLineBase = Regex.Replace(ModifiedLineBase, "fail", "[F-A-I-L]", RegexOptions.IgnoreCase);

            // OpenOrCreate keeps the existing content, and the seek to the end turns the write
            // into an append. The file is opened and closed per record, so no handle is held
            // between calls.
            StreamWriter str = new StreamWriter(new FileStream(LogFile, FileMode.OpenOrCreate, FileAccess.Write));
            str.BaseStream.Seek(0, SeekOrigin.End);

            component = "Enhanced Web Reporting v5";
            thread = "0";
            file = "";
            logsize = 2000000;

            // Hour, minute and second are not zero-padded, so 9:05:03 is written as 9:5:3. The
            // text that follows them is fixed.
            hour = From_Time.Hour.ToString();
            minute = From_Time.Minute.ToString();
            second = From_Time.Second.ToString();

            str.WriteLine("<![LOG[" + ModifiedLineBase + "]LOG]!>" + "<time=\"" + hour + ":" + minute + ":" + second + ".000+240\"" + " date=\"" + LogDate() + "\" component=\"" + component + "\" " + "context=\"\" type=\"" + Type + "\" thread=\"" + thread + "\" file=\"" + file + "\">");

            str.Close();

            // Runs after the writer is closed, so the size check and any rename see the finished
            // file.
            CheckLogfile(logsize);
        }

        public static void AddVLine(string Line, int Type)
        {
            if (Logger.Verbose)
            {
                AddLine(Line, Type);
            }
        }

        public static void AddVLine(string Line)
        {
            AddVLine(Line, 1);
        }

        public static void AddVLine(string Line, Levels Level)
        {
            AddVLine(Line, (int)Level);
        }

        /// <summary>
        /// Once the file exceeds logsize bytes, it becomes the single backup: the last character of
        /// its name is replaced with '_', so X.log becomes X.lo_, after any older backup is
        /// deleted. The next AddLine then starts a fresh file.
        /// </summary>
        private static void CheckLogfile(long logsize)
        {
            string lfilepath = null;

            lfilepath = LogFile;
            FileInfo fi = new FileInfo(LogFile);

            if (fi.Length > logsize)
            {
                lfilepath = lfilepath.Remove(lfilepath.Length - 1) + "_";
                (new FileInfo(lfilepath)).Delete();
                FileInfo fi2 = new FileInfo(LogFile);
                fi2.MoveTo(lfilepath);
            }
        }

        /// <summary>
        /// Builds month-day-year without padding, so the fifth of March is written as 3-5 followed
        /// by the year.
        /// </summary>
        public static string LogDate()
        {
            string day;

            string month = null;
            string year = null;

            day = System.DateTime.Now.Day.ToString();
            month = System.DateTime.Now.Month.ToString();
            year = System.DateTime.Now.Year.ToString();

            return month + "-" + day + "-" + year;
        }

        /// <summary>
        /// Splits the account name at backslashes. The last piece is the name and the rest,
        /// rejoined, is the domain, so a name without a backslash gives an empty domain.
        /// </summary>
        private static void GetCurrentUser()
        {
            CurrentUser = WindowsIdentity.GetCurrent().Name;
            var fullUsername = CurrentUser.Split('\\');
            CurrentUserName = fullUsername[fullUsername.Length - 1];
            CurrentUserDomain = String.Join("\\", fullUsername, 0, fullUsername.Length - 1);
        }

        /// <summary>
        /// Depends on GetCurrentUser and GetLogFilePath having run first, as Initialize arranges,
        /// because it prints the user and writes to LogFile.
        /// </summary>
        private static void AddLogIntro()
        {
            string currentUser = null;
            AddLine("::::::::::::::::::::::::::::::::::", 1);
            currentUser = Logger.CurrentUser;
            AddLine("::::::::::::::::::::::::::::::::::", 1);
            // The same file logs for ER-Computer and ER-User; only the user collector says "-User".
            AddLine("Enhanced Web Reporting v5" + (Assembly.GetExecutingAssembly().GetName().Name == "ER-Computer" ? "" : "-User"), 1);
            AddLine("Version: " + Logger.Version, 1);
            AddLine("Ralrato Inc.", 1);

            AddLine(" ", 1);
            AddLine("Date: " + startDate.ToString(), 1);
            AddLine("Current User: " + currentUser, 1);

            AddLine(" ", 1);
            AddLine("::::::::::::::::::::::::::::::::::", 1);
        }

        public static void AddLogOutro()
        {
            AddLine("--------", 1);
            AddLine("Done.", 1);
            AddLine("================", 1);
        }

        /// <summary>
        /// Uses the client's Local SMS Path value plus logs\ when the registry key exists, and the
        /// temp folder otherwise or on any error. In the catch, FindTempDirectory runs first so
        /// that the error record has a path to go to.
        /// </summary>
        private static void GetLogFilePath()
        {
            RegistryKey ClientInfoKey = null;
            // SMS Client Registry Key
            string LocalPath = null;
            try
            {
                LocalPath = @"Software\Microsoft\SMS\Client\Configuration\Client Properties";
                ClientInfoKey = Registry.LocalMachine.OpenSubKey(LocalPath);
                if (ClientInfoKey != null)
                {
                    // The value is joined without adding a separator. A missing value becomes an
                    // empty string, which leaves a path relative to the current directory.
                    LogFile = ClientInfoKey.GetValue("Local SMS Path", String.Empty) + "logs\\" + Application.ProductName + ".log";
                    CheckForDirectoryAccess();
                    ClientInfoKey.Close();
                }
                else
                    FindTempDirectory();
            }
            catch (Exception e)
            {
                FindTempDirectory();
                AddLine("Error in GetLogFilePath: " + e.Message, 3);
            }
        }

        /// <summary>
        /// Order matters: the user must be known before the intro prints it, and LogFile must be
        /// set before anything writes. ExecutionDate keeps the start time in DMTF text form.
        /// </summary>
        public static void Initialize(bool verboseFlag = false)
        {
            Verbose = verboseFlag;
            GetCurrentUser();
            GetLogFilePath();
            AddLogIntro();
            ExecutionDate = ManagementDateTimeConverter.ToDmtfDateTime(startDate);
        }
    }
}
