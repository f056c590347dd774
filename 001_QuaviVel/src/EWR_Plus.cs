/*
 * Gathers inventory data from the local machine into classes in a custom WMI namespace, and keeps
 * one status instance per module plus a main instance. Run sets up the namespace and its
 * permissions. It then rebuilds any class whose stored schema no longer matches its reflected
 * type, loads or creates the status instances, records run details and the licence result on the
 * main instance, and resets every module's status. On a valid licence it calls PopulateModuleClass
 * for each enabled module to fill that module's static list, then WriteToWmi turns those lists
 * into WMI instances. All three methods share the static dictionaries and lists that Run sets up,
 * so PopulateModuleClass, WriteToWmi and SetMainError depend on Run having run first.
 */
using System;
using System.Collections.Generic;
using System.Management;
using System.Reflection;
namespace QuaviVel {
    class EWR_Plus {
        /// <summary>
        /// Handle to the status class. Run sets it after creating the class, loading it or
        /// rebuilding it, and it is then used to read the existing status instances and to create
        /// missing ones.
        /// </summary>
        private static ManagementClass EWR5Class = null;
        /// <summary>
        /// WMI status instances of the RALSAZO class, keyed by their "Module" property: the main entry
        /// under RalratoUtils.strMain plus one entry per module type name.
        /// </summary>
        private static Dictionary<string, ManagementObject> EWR5Objects = null;
        /// <summary>
        /// Module class handles keyed by enum name. They are filled only in the collection loop and
        /// only for enabled modules, and WriteToWmi reads them by the same key. A module that is
        /// enabled in the map WriteToWmi receives must therefore have passed through that loop, or
        /// the lookup throws.
        /// </summary>
        private static Dictionary<string, ManagementClass> ralratoScopeClasses = null;
        /// <summary>
        /// When true, the CM12 application collector is not called and "Skipped." becomes that
        /// module's error data. Its list stays empty, so WriteToWmi clears the class and writes
        /// nothing to it.
        /// </summary>
        public static bool CM07 {get;set;}
        //modules to populate
        private static List<NetworkInterfaceCard_T> NICInstances = null;
        private static List<Proxy_T> ProxyInstances = null;

        private static List<CM12Package_T> CM12PackageInstances = null;
        private static List<CM12Application_T> CM12ApplicationInstances = null;

        private static List<LocalUser_T> LocalUserInstances = null;
        private static List<LocalGroup_T> LocalGroupInstances = null;

        private static List<SQL_T> SQLInstances = null;
        private static List<Database_T> DatabaseInstances = null;
        private static List<Share_T> ShareInstances = null;
        private static List<SharePerm_T> SharePermInstances = null;
        private static List<IIS6_T> IIS6Instances = null;
        private static List<IIS7_T> IIS7Instances = null;

        private static List<Volume_T> VolumeInstances = null;

        /// <summary>
        /// Reset at the start of each Run and set only by the licence parse inside the
        /// main-instance try. If any earlier assignment in that try throws, it stays false and Run
        /// takes the invalid-licence path.
        /// </summary>
        private static bool LicenseKeyValid = false;
        /// <summary>
        /// Records whether the namespace check created the namespace ("Created") or found it
        /// ("Exists").
        /// </summary>
        private static string RalratoNamespaceStatus = string.Empty;

        /// <summary>
        /// Order matters: namespace, then RALSAZO schema, then status instances, then licence, then
        /// module schemas, then reset, then collection and write. modulesConfigCheck must hold a
        /// key for every module type read by index below, or the indexer throws
        /// KeyNotFoundException before any WMI work starts.
        /// </summary>
        public static void Run(ref string licenseKey, ref string companyName, ref Dictionary <RalratoModuleType, bool> modulesConfigCheck, ref string[] secGroupSIDs) {
            // New dictionaries on each call, so no handles from an earlier Run are reused. The
            // status entries are loaded again from WMI below.
            EWR5Objects = new Dictionary<string, ManagementObject>();
            ralratoScopeClasses = new Dictionary<string, ManagementClass>();

            // Each indexer read throws KeyNotFoundException if the key is absent. A key present
            // with false leaves that list unallocated; the collection and write steps skip that
            // module.
            if (modulesConfigCheck
                [RalratoModuleType.ESP_NIC])
                NICInstances = new List<NetworkInterfaceCard_T>();
            if (modulesConfigCheck
                [RalratoModuleType.ESP_Proxy])
                ProxyInstances = new List<Proxy_T>();
            if (modulesConfigCheck
                [RalratoModuleType.ESP_CM12Package])
                CM12PackageInstances = new List<CM12Package_T>();
            if (modulesConfigCheck
                [RalratoModuleType.ESP_CM12Application])
                CM12ApplicationInstances = new List<CM12Application_T>();
            if (modulesConfigCheck
                [RalratoModuleType.ESP_LocalUser])
                LocalUserInstances = new List<LocalUser_T>();
            if (modulesConfigCheck
                [RalratoModuleType.ESP_LocalGroup])
                LocalGroupInstances = new List<LocalGroup_T>();
            if (modulesConfigCheck
                [RalratoModuleType.ESP_SQL])
                SQLInstances = new List<SQL_T>();
            if (modulesConfigCheck
                [RalratoModuleType.ESP_Database])
                DatabaseInstances = new List<Database_T>();
            if (modulesConfigCheck
                [RalratoModuleType.ESP_Share])
                ShareInstances = new List<Share_T>();
            if (modulesConfigCheck
                [RalratoModuleType.ESP_SharePerm])
                SharePermInstances = new List<SharePerm_T>();
            if (modulesConfigCheck
                [RalratoModuleType.ESP_IIS6])
                IIS6Instances = new List<IIS6_T>();
            if (modulesConfigCheck
                [RalratoModuleType.ESP_IIS7])
                IIS7Instances = new List<IIS7_T>();
            if (modulesConfigCheck
                [RalratoModuleType.ESP_Volume])
                VolumeInstances = new List<Volume_T>();

            // Per-run state is cleared before any WMI work, so a failure part-way through never
            // leaves the previous run's licence result in place.
            LicenseKeyValid = false;
            RalratoNamespaceStatus = string.Empty;

            #region Create Ralrato Namespace
            Logger.AddLine("================", 1);
            Logger.AddLine("Checking For Ralrato Namespace.", 1);
            // The namespace is created under the root scope only when missing.
            if (!WmiOps.WmiNamespaceExists(RalratoUtils.rootScope, RalratoUtils.strRalrato)) {
                RalratoNamespaceStatus = "Created";
                WmiOps.CreateWmiNamespace(RalratoUtils.rootScope, RalratoUtils.strRalrato);
            }
            else
                RalratoNamespaceStatus = "Exists";

            // Permissions are applied on every run, whether the namespace was just created or
            // already existed, using the group SIDs passed in by the caller.
            WmiOps.SetWmiNamespaceSecurityPermissions(RalratoUtils.RalratoScope, secGroupSIDs);
            #endregion

            #region Create RALSAZO Class And Instances
            Logger.AddLine("================", 1);
            Logger.AddLine("Checking For root\\Ralrato:EWR5S Class.", 1);
            // A new class gets its properties and key list from the RALSAZO_Module type through
            // reflection. That type must expose a static "__keys" string array, or GetField
            // returns null and this line throws.
            if (!WmiOps.WmiClassExists(RalratoUtils.RalratoScope, RalratoUtils.strRALSAZO)) {
                // On first creation the class is fetched again right after it is made, so that
                // SetClassProperties works on a handle to the new class.
                WmiOps.CreateWmiClass(RalratoUtils.RalratoScope, RalratoUtils.strRALSAZO);
                EWR5Class = WmiOps.GetWmiClass(RalratoUtils.RalratoScope, RalratoUtils.strRALSAZO);
                RalratoModule.SetClassProperties(EWR5Class, typeof(RALSAZO_Module), false, (string[])typeof(RALSAZO_Module).GetField("__keys").GetValue(null));
            }
            else {
                // An existing class is loaded first, so its properties can be compared with the
                // RALSAZO_Module type before deciding to rebuild.
                EWR5Class = WmiOps.GetWmiClass(RalratoUtils.RalratoScope, RalratoUtils.strRALSAZO);
                // When the stored schema no longer matches RALSAZO_Module, the class is dropped and
                // rebuilt. Deleting a WMI class also removes its instances, so earlier status rows
                // are lost. If the delete fails, only a log line is written and creation is still
                // attempted.
                if (!RalratoModule.CompareClassProperties(EWR5Class, typeof(RALSAZO_Module))) {
                    try { EWR5Class.Delete(); }
                    catch (Exception) { Logger.AddLine("Could not delete and update wmi class \"" + RalratoUtils.strRALSAZO + "\".", 2); }
                    if (!WmiOps.CreateWmiClass(RalratoUtils.RalratoScope, RalratoUtils.strRALSAZO))
                        Logger.AddLine("Could not create wmi class \"" + RalratoUtils.strRALSAZO + "\".", 2);
                    EWR5Class = WmiOps.GetWmiClass(RalratoUtils.RalratoScope, RalratoUtils.strRALSAZO);
                    RalratoModule.SetClassProperties(EWR5Class, typeof(RALSAZO_Module), false, (string[])typeof(RALSAZO_Module).GetField("__keys").GetValue(null));
                }
            }

            Logger.AddLine("================", 1);
            Logger.AddLine("Checking For root\\Ralrato:RALSAZO Module Class Instances.", 1);
            // If GetInstances throws, this stays null. The foreach below then throws
            // NullReferenceException, which the outer catch logs, and EWR5Objects stays empty, so
            // every status entry is created new further down.
            ManagementObjectCollection EWR5ExistingInstances = null;
            try { EWR5ExistingInstances = EWR5Class.GetInstances(); }
            catch (Exception ex) { Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 1); }

            try {
                // Each existing instance is filed under its Module value. If two instances share a
                // value, the later one in enumeration order replaces the earlier one.
                foreach (ManagementObject EWR5ExistingInstance in EWR5ExistingInstances) {
                    try {
                        // An instance with a null Module property throws on ToString here. The
                        // inner catch logs it and moves on, so one bad row does not stop the rest
                        // from loading.
                        Logger.AddLine("Found Module: " + EWR5ExistingInstance["Module"].ToString(), 1);
                        EWR5Objects[EWR5ExistingInstance["Module"].ToString()] = EWR5ExistingInstance;
                    }
                    catch (Exception ex) { Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 1); }
                }
            }
            catch (Exception ex) { Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 1); }
            #endregion

            Logger.AddLine("================", 1);
            Logger.AddLine("Creating Non-Existing root\\Ralrato:RALSAZO Module Class Instances.", 1);
            // CreateInstance returns an unsaved instance in memory. It is written to WMI only by
            // the Put further down, after its properties are set.
            if (!EWR5Objects.ContainsKey(RalratoUtils.strMain)) {
                try {
                    Logger.AddLine("Creating Module: " + RalratoUtils.strMain, 1);
                    EWR5Objects[RalratoUtils.strMain] = EWR5Class.CreateInstance();
                }
                catch (Exception ex) { Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 3); }
            }
            // Status entries are created for every configured key, enabled or not. The key is the
            // enum name, for example ESP_NIC becomes "ESP_NIC", which is also the Module value
            // written during the reset step.
            foreach (RalratoModuleType moduleType in modulesConfigCheck.Keys) {
                if (!EWR5Objects.ContainsKey(moduleType.ToString())) {
                    try {
                        Logger.AddLine("Creating Module: " + moduleType.ToString(), 1);
                        EWR5Objects[moduleType.ToString()] = EWR5Class.CreateInstance();
                    }
                    catch (Exception ex) { Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 3); }
                }
            }

            Logger.AddLine("================", 1);
            Logger.AddLine("Updating root\\Ralrato:RALSAZO Main Module Instance.", 1);
            try {
                // If the main entry could not be created, this first indexer throws
                // KeyNotFoundException. The licence parse below is then skipped, LicenseKeyValid
                // stays false and the run ends on the invalid-licence path.
                EWR5Objects[RalratoUtils.strMain]["Module"] = RalratoUtils.strMain;
                EWR5Objects[RalratoUtils.strMain]["Enabled"] = RalratoUtils.strNotApplicable;
                // WMI datetime properties take DMTF strings in the form yyyymmddHHMMSS.mmmmmmsUUU,
                // which ManagementDateTimeConverter builds from the local time.
                EWR5Objects[RalratoUtils.strMain]["EWRLastRunDate"] = ManagementDateTimeConverter.ToDmtfDateTime(DateTime.Now);
                EWR5Objects[RalratoUtils.strMain]["EWRLastUser"] = Logger.CurrentUser;
                EWR5Objects[RalratoUtils.strMain]["EWRVersion"] = Logger.Version;
                // Both strings go by ref, so ParseLicenseKey may change the caller's values. Its
                // result drives the License text here and the branch after the reset step.
                LicenseKeyValid = Licensing.ParseLicenseKey(ref licenseKey, ref companyName);
                EWR5Objects[RalratoUtils.strMain]["License"] = (LicenseKeyValid) ? LicenseType.Valid.ToString() : LicenseType.Invalid.ToString();
                EWR5Objects[RalratoUtils.strMain]["LogFileLocation"] = Logger.LogFile;
            }
            catch (Exception ex) { Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 3); }
            // Put has its own try, so values already assigned are still saved when a later
            // assignment above failed.
            try { EWR5Objects[RalratoUtils.strMain].Put(); }
            catch (Exception ex) { Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 3); }

            #region Create Ralrato Module Classes
            Logger.AddLine("================", 1);
            Logger.AddLine("Checking For Ralrato Module Classes.", 1);
            foreach (RalratoModuleType moduleType in modulesConfigCheck.Keys) {
                // Module classes are only checked for enabled modules; a disabled module's class
                // is left as it is. Each module type must have an entry in
                // RalratoUtils.ModuleClasses, and that type must have a static "__keys" field.
                if (modulesConfigCheck[moduleType]) {
                    Logger.AddLine("Checking for existence of '" + RalratoUtils.RalratoScope + ":" + moduleType.ToString() + "' WMI class.", 1);
                    // This lookup and the GetField calls below sit outside any try. A missing
                    // entry or a missing "__keys" field throws out of Run and skips all later
                    // steps.
                    Type moduleClassType = RalratoUtils.ModuleClasses[moduleType];
                    if (!WmiOps.WmiClassExists(RalratoUtils.RalratoScope, moduleType.ToString())) {
                        // On creation failure, continue skips setting the schema and also the
                        // blank log line that ends each iteration.
                        if (!WmiOps.CreateWmiClass(RalratoUtils.RalratoScope, moduleType.ToString())) {
                            Logger.AddLine("Could not create wmi class \"" + moduleType.ToString() + "\".", 2);
                            continue;
                        }
                        // The class is fetched again after creation, so the properties are set on
                        // the stored class rather than on a stale handle.
                        ManagementClass moduleClass = WmiOps.GetWmiClass(RalratoUtils.RalratoScope, moduleType.ToString());
                        Logger.AddLine("Setting '" + RalratoUtils.RalratoScope + ":" + moduleType.ToString() + "' properties.", 1);
                        RalratoModule.SetClassProperties(moduleClass, moduleClassType, false, (string[])moduleClassType.GetField("__keys").GetValue(null));
                    }
                    else {
                        // An existing class is checked against its reflected type; a matching
                        // class is left untouched, instances included.
                        ManagementClass moduleClass = WmiOps.GetWmiClass(RalratoUtils.RalratoScope, moduleType.ToString());
                        if (!RalratoModule.CompareClassProperties(moduleClass, moduleClassType)) {
                            Logger.AddLine("WMI class '" + RalratoUtils.RalratoScope + ":" + moduleType.ToString() + "' properties are out of date.", 1);
                            // Same rebuild as for RALSAZO: schema drift removes the class and all its
                            // collected instances.
                            try { moduleClass.Delete(); }
                            catch (Exception) { Logger.AddLine("Could not delete and update wmi class \"" + moduleType.ToString() + "\".", 2); }
                            // If recreation fails after the delete, the class is gone for this
                            // module, and the same continue as above skips its schema.
                            if (!WmiOps.CreateWmiClass(RalratoUtils.RalratoScope, moduleType.ToString())) {
                                Logger.AddLine("Could not create wmi class \"" + moduleType.ToString() + "\".", 2);
                                continue;
                            }
                            moduleClass = WmiOps.GetWmiClass(RalratoUtils.RalratoScope, moduleType.ToString());
                            Logger.AddLine("Setting '" + RalratoUtils.RalratoScope + ":" + moduleType.ToString() + "' properties.", 1);
                            RalratoModule.SetClassProperties(moduleClass, moduleClassType, false, (string[])moduleClassType.GetField("__keys").GetValue(null));
                        }
                    }
                    Logger.AddLine();
                }
            }
            #endregion
            Logger.AddLine("================", 1);

            Logger.AddLine("Resetting root\\Ralrato:RALSAZO Module Class Instances.", 1);
            #region Gather RALSAZO_Module properties for each module and reset
            // Every configured key is reset, enabled or not. An enabled module gets Error set to
            // the not-available text, which PopulateModuleClass later replaces. A disabled module
            // keeps the values from its last enabled run, and only missing values are filled.
            foreach (RalratoModuleType moduleType in modulesConfigCheck.Keys) {
                try {
                    Logger.AddLine("Resetting " + moduleType.ToString() + " module.", 1);
                    EWR5Objects[moduleType.ToString()]["Module"] = moduleType.ToString();
                    // bool.ToString yields "True" or "False", so Enabled holds text, not a WMI
                    // boolean.
                    EWR5Objects[moduleType.ToString()]["Enabled"] = modulesConfigCheck[moduleType].ToString();
                    EWR5Objects[moduleType.ToString()]["License"] = (LicenseKeyValid) ? LicenseType.Valid.ToString() : LicenseType.Invalid.ToString();
                    if (!modulesConfigCheck[moduleType]) {
                        // The null checks only fill a row that has never held values, such as one
                        // just created. For example, a new disabled ESP_Proxy row gets "False",
                        // the not-available error, user, version and log path, and a DMTF form of
                        // dateNotAvailable.
                        if (EWR5Objects[moduleType.ToString()]["Error"] == null)
                            EWR5Objects[moduleType.ToString()]["Error"] = RalratoUtils.strNotAvailable;
                        if (EWR5Objects[moduleType.ToString()]["EWRLastRunDate"] == null)
                            EWR5Objects[moduleType.ToString()]["EWRLastRunDate"] = ManagementDateTimeConverter.ToDmtfDateTime(RalratoUtils.dateNotAvailable);
                        if (EWR5Objects[moduleType.ToString()]["EWRLastUser"] == null)
                            EWR5Objects[moduleType.ToString()]["EWRLastUser"] = RalratoUtils.strNotAvailable;
                        if (EWR5Objects[moduleType.ToString()]["EWRVersion"] == null)
                            EWR5Objects[moduleType.ToString()]["EWRVersion"] = RalratoUtils.strNotAvailable;
                        if (EWR5Objects[moduleType.ToString()]["LogFileLocation"] == null)
                            EWR5Objects[moduleType.ToString()]["LogFileLocation"] = RalratoUtils.strNotAvailable;
                    }
                    else
                        EWR5Objects[moduleType.ToString()]["Error"] = RalratoUtils.strNotAvailable;
                    // Each module is saved on its own. A missing status entry or a failed Put is
                    // logged for that module only, and the loop goes on.
                    EWR5Objects[moduleType.ToString()].Put();
                }
                catch (Exception ex) { Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 3); }
            }
            #endregion
            Logger.AddLine("================", 1);

            #region Check License and enumerate ralrato scope classes
            Logger.AddLine("Checking License Key Validity.", 1);
            // The invalid-licence path walks every name in RalratoModuleType, not only the
            // configured keys. It deletes collected instances where a class exists and marks every
            // status entry disabled. A name with no status entry throws inside the try and is only
            // logged.
            if (!LicenseKeyValid) {
                Logger.AddLine("License Key Invalid. Clearing Ralrato Data.", 1);
                //clear object data
                foreach (string t in Enum.GetNames(typeof(RalratoModuleType))) {
                    //null esp classes (if exist)
                    if (WmiOps.WmiClassExists(RalratoUtils.RalratoScope, t))
                        WmiOps.DeleteWmiInstances(WmiOps.GetWmiClass(RalratoUtils.RalratoScope, t));
                    try {
                        EWR5Objects[t]["Enabled"] = false.ToString();
                        EWR5Objects[t]["Error"] = "License Key Invalid.";
                        EWR5Objects[t]["EWRLastRunDate"] = ManagementDateTimeConverter.ToDmtfDateTime(DateTime.Now);
                        EWR5Objects[t]["EWRLastUser"] = Logger.CurrentUser;
                        EWR5Objects[t]["EWRVersion"] = Logger.Version;
                        EWR5Objects[t]["LogFileLocation"] = Logger.LogFile;
                        EWR5Objects[t].Put();
                    }
                    catch (Exception ex) { Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 3); }
                }
                // The log is closed and exit code 12 is set before returning, so no collection or
                // write step runs. SetMainError, if called afterwards, copies this code into the
                // main entry.
                Logger.AddLogOutro();
                Environment.ExitCode = 12;
                return;
            }
            Logger.AddLine("License Key Valid.", 1);
            #endregion

            #region Get Data For Each Module
            Logger.AddLine("================", 1);
            Logger.AddLine("Beginning Ralrato Data Collection.", 1);
            // For each enabled module, the class handle is cached before its collector runs. Both
            // steps finish for every module before WriteToWmi starts, so all lists are full before
            // any old instances are deleted.
            foreach (RalratoModuleType moduleType in modulesConfigCheck.Keys) {
                if (modulesConfigCheck[moduleType]) {
                    ralratoScopeClasses[moduleType.ToString()] = WmiOps.GetWmiClass(RalratoUtils.RalratoScope, moduleType.ToString());
                    PopulateModuleClass(moduleType);
                }
            }
            #endregion
            //write results
            WriteToWmi(modulesConfigCheck);
            //finish up
            Logger.AddLogOutro();
        }

        /// <summary>
        /// Dispatches to the matching collector, which fills the module's static list by ref and
        /// returns messages. Those messages go to UpdateModuleError on the module's status entry,
        /// which is then stamped with run details and saved. It needs Run to have allocated the
        /// list and created the status entry first.
        /// </summary>
        private static void PopulateModuleClass(RalratoModuleType m) {
            Logger.AddLine("--------", 1);
            Logger.AddLine("Collecting data for " + m.ToString() + " module.", 1);
            // Starts empty, so the default branch, or a skipped module, hands UpdateModuleError
            // either an empty list or a single message.
            List<string> data = new List<string>();
            switch (m) {
                case RalratoModuleType.ESP_NIC:
                    data = RalratoModule.ESP_NICDetails(ref NICInstances);
                    break;
                case RalratoModuleType.ESP_Proxy:
                    data = RalratoModule.ESP_ProxyDetails(ref ProxyInstances);
                    break;
                case RalratoModuleType.ESP_CM12Package:
                    data = RalratoModule.ESP_CM12PackageDetails(ref CM12PackageInstances);
                    break;
                case RalratoModuleType.ESP_CM12Application:
                    // With CM07 set, the list allocated in Run stays empty. WriteToWmi still
                    // deletes the class's existing instances, so earlier CM12 application rows are
                    // removed and none are written.
                    if (CM07) {
                        data.Add("Skipped.");
                        Logger.AddLine("CM07 true. Skipping", 1);
                    }
                    else
                        data = RalratoModule.ESP_CM12ApplicationDetails(ref CM12ApplicationInstances);
                    break;
                case RalratoModuleType.ESP_LocalUser:
                    data = RalratoModule.ESP_LocalUserDetails(ref LocalUserInstances);
                    break;
                case RalratoModuleType.ESP_LocalGroup:
                    data = RalratoModule.ESP_LocalGroupDetails(ref LocalGroupInstances);
                    break;
                case RalratoModuleType.ESP_SQL:
                    data = RalratoModule.ESP_SQLDetails(ref SQLInstances);
                    break;
                case RalratoModuleType.ESP_Database:
                    data = RalratoModule.ESP_DatabaseDetails(ref DatabaseInstances);
                    break;
                case RalratoModuleType.ESP_Share:
                    data = RalratoModule.ESP_ShareDetails(ref ShareInstances);
                    break;
                case RalratoModuleType.ESP_SharePerm:
                    data = RalratoModule.ESP_SharePermDetails(ref SharePermInstances);
                    break;
                case RalratoModuleType.ESP_IIS6:
                    data = RalratoModule.ESP_IIS6Details(ref IIS6Instances);
                    break;
                case RalratoModuleType.ESP_IIS7:
                    data = RalratoModule.ESP_IIS7Details(ref IIS7Instances);
                    break;
                case RalratoModuleType.ESP_Volume:
                    data = RalratoModule.ESP_VolumeDetails(ref VolumeInstances);
                    break;
                default:
                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": Invalid WMI module '" + m.ToString() + "'.", 2);
                    break;
            }

            #region Populate Module EWR Data
            // This call sits outside the try. A missing status entry, or an exception thrown
            // inside UpdateModuleError, leaves this method and Run, and WriteToWmi is skipped.
            RalratoModule.UpdateModuleError(EWR5Objects[m.ToString()], data);
            try {
                EWR5Objects[m.ToString()]["EWRLastRunDate"] = ManagementDateTimeConverter.ToDmtfDateTime(DateTime.Now);
                EWR5Objects[m.ToString()]["EWRLastUser"] = Logger.CurrentUser;
                EWR5Objects[m.ToString()]["EWRVersion"] = Logger.Version;
                EWR5Objects[m.ToString()]["LogFileLocation"] = Logger.LogFile;
                // One Put saves both the error data from UpdateModuleError and the run details set
                // above.
                EWR5Objects[m.ToString()].Put();
            }
            catch (Exception ex) { Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 1); }
            #endregion
        }

        /// <summary>
        /// Goes through the enabled modules in a fixed order, not the configuration order. For each
        /// one it clears the class, writes one instance per collected item flagged __exists, and
        /// passes the messages returned to UpdateModuleError. Every module type read here must be a
        /// key in checkedModules, or the indexer throws and the remaining modules are not written.
        /// </summary>
        private static void WriteToWmi(Dictionary<RalratoModuleType, bool> checkedModules) {
            #region ESP_NIC_CIM
            Logger.AddLine("================", 1);
            Logger.AddLine("Writing Ralrato Data To WMI.", 1);
            if (checkedModules[RalratoModuleType.ESP_NIC]) {
                Logger.AddLine("--------", 1);
                ManagementClass esp_nic = ralratoScopeClasses[RalratoModuleType.ESP_NIC.ToString()];
                ManagementObject esp_nic_data = EWR5Objects[RalratoModuleType.ESP_NIC.ToString()];
                List<string> esp_nic_data_results = new List<string>();
                // Old instances are deleted before writing, so items gone since the last run leave
                // no rows behind.
                WmiOps.DeleteWmiInstances(esp_nic);
                Logger.AddLine("Writing new ESP_NIC instances.", 1);
                // Items whose __exists flag is false are skipped and produce no instance and no
                // message. With three collected NICs of which one is unflagged, two instances are
                // written.
                for (int i = 0; i < NICInstances.Count; i++)
                    if (NICInstances[i].__exists)
                        esp_nic_data_results.AddRange(RalratoModule.CreateOrUpdateClassInstance(esp_nic, NICInstances[i], typeof(NetworkInterfaceCard_T)));
                RalratoModule.UpdateModuleError(esp_nic_data, esp_nic_data_results);
            }
            #endregion

            #region ESP_Proxy_CIM
            // Unlike every other module here, existing proxy instances are not deleted first. Rows
            // from earlier runs stay, and only the collected items are created or updated.
            if (checkedModules[RalratoModuleType.ESP_Proxy]) {
                Logger.AddLine("--------", 1);
                ManagementClass esp_proxy = ralratoScopeClasses[RalratoModuleType.ESP_Proxy.ToString()];
                ManagementObject esp_proxy_data = EWR5Objects[RalratoModuleType.ESP_Proxy.ToString()];
                List<string> esp_proxy_data_results = new List<string>();
                Logger.AddLine("Writing new ESP_Proxy instances.", 1);
                for (int i = 0; i < ProxyInstances.Count; i++)
                    if (ProxyInstances[i].__exists)
                        esp_proxy_data_results.AddRange(RalratoModule.CreateOrUpdateClassInstance(esp_proxy, ProxyInstances[i], typeof(Proxy_T)));
                RalratoModule.UpdateModuleError(esp_proxy_data, esp_proxy_data_results);
            }
            #endregion

            #region ESP_CM12Package_CIM
            if (checkedModules[RalratoModuleType.ESP_CM12Package]) {
                Logger.AddLine("--------", 1);
                ManagementClass esp_cm12Package = ralratoScopeClasses[RalratoModuleType.ESP_CM12Package.ToString()];
                ManagementObject esp_cm12Package_data = EWR5Objects[RalratoModuleType.ESP_CM12Package.ToString()];
                List<string> esp_cm12Package_data_results = new List<string>();
                WmiOps.DeleteWmiInstances(esp_cm12Package);
                Logger.AddLine("Writing new ESP_CM12Package instances.", 1);
                for (int i = 0; i < CM12PackageInstances.Count; i++)
                    if (CM12PackageInstances[i].__exists)
                        esp_cm12Package_data_results.AddRange(RalratoModule.CreateOrUpdateClassInstance(esp_cm12Package, CM12PackageInstances[i], typeof(CM12Package_T)));
                RalratoModule.UpdateModuleError(esp_cm12Package_data, esp_cm12Package_data_results);
            }
            #endregion

            #region ESP_CM12Application_CIM
            // This block runs whenever the module is enabled, even when CM07 caused collection to
            // be skipped. In that case the empty list means the class ends up with no instances.
            if (checkedModules[RalratoModuleType.ESP_CM12Application]) {
                Logger.AddLine("--------", 1);
                ManagementClass esp_cm12Application = ralratoScopeClasses[RalratoModuleType.ESP_CM12Application.ToString()];
                ManagementObject esp_cm12Application_data = EWR5Objects[RalratoModuleType.ESP_CM12Application.ToString()];
                List<string> esp_cm12Application_data_results = new List<string>();
                WmiOps.DeleteWmiInstances(esp_cm12Application);
                Logger.AddLine("Writing new ESP_CM12Application instances.", 1);
                for (int i = 0; i < CM12ApplicationInstances.Count; i++)
                    if (CM12ApplicationInstances[i].__exists)
                        esp_cm12Application_data_results.AddRange(RalratoModule.CreateOrUpdateClassInstance(esp_cm12Application, CM12ApplicationInstances[i], typeof(CM12Application_T)));
                RalratoModule.UpdateModuleError(esp_cm12Application_data, esp_cm12Application_data_results);
            }
            #endregion

            #region ESP_LocalUser_CIM
            // Same pattern as the NIC block: clear, write flagged items, report the messages
            // returned.
            if (checkedModules[RalratoModuleType.ESP_LocalUser]) {
                Logger.AddLine("--------", 1);
                ManagementClass esp_localUser = ralratoScopeClasses[RalratoModuleType.ESP_LocalUser.ToString()];
                ManagementObject esp_localUser_data = EWR5Objects[RalratoModuleType.ESP_LocalUser.ToString()];
                List<string> esp_localUser_data_results = new List<string>();
                WmiOps.DeleteWmiInstances(esp_localUser);
                Logger.AddLine("Writing new ESP_LocalUser instances.", 1);
                for (int i = 0; i < LocalUserInstances.Count; i++)
                    if (LocalUserInstances[i].__exists)
                        esp_localUser_data_results.AddRange(RalratoModule.CreateOrUpdateClassInstance(esp_localUser, LocalUserInstances[i], typeof(LocalUser_T)));
                RalratoModule.UpdateModuleError(esp_localUser_data, esp_localUser_data_results);
            }
            #endregion

            #region ESP_localGroup_CIM
            if (checkedModules[RalratoModuleType.ESP_LocalGroup]) {
                Logger.AddLine("--------", 1);
                ManagementClass esp_localGroup = ralratoScopeClasses[RalratoModuleType.ESP_LocalGroup.ToString()];
                ManagementObject esp_localGroup_data = EWR5Objects[RalratoModuleType.ESP_LocalGroup.ToString()];
                List<string> esp_localGroup_data_results = new List<string>();
                WmiOps.DeleteWmiInstances(esp_localGroup);
                Logger.AddLine("Writing new ESP_LocalGroup instances.", 1);
                for (int i = 0; i < LocalGroupInstances.Count; i++)
                    if (LocalGroupInstances[i].__exists)
                        esp_localGroup_data_results.AddRange(RalratoModule.CreateOrUpdateClassInstance(esp_localGroup, LocalGroupInstances[i], typeof(LocalGroup_T)));
                RalratoModule.UpdateModuleError(esp_localGroup_data, esp_localGroup_data_results);
            }
            #endregion

            #region ESP_SQL_CIM
            if (checkedModules[RalratoModuleType.ESP_SQL]) {
                Logger.AddLine("--------", 1);
                ManagementClass esp_sql = ralratoScopeClasses[RalratoModuleType.ESP_SQL.ToString()];
                ManagementObject esp_sql_data = EWR5Objects[RalratoModuleType.ESP_SQL.ToString()];
                List<string> esp_sql_data_results = new List<string>();
                WmiOps.DeleteWmiInstances(esp_sql);
                Logger.AddLine("Writing new ESP_SQL instances.", 1);
                for (int i = 0; i < SQLInstances.Count; i++)
                    if (SQLInstances[i].__exists)
                        esp_sql_data_results.AddRange(RalratoModule.CreateOrUpdateClassInstance(esp_sql, SQLInstances[i], typeof(SQL_T)));
                RalratoModule.UpdateModuleError(esp_sql_data, esp_sql_data_results);
            }
            #endregion

            #region ESP_Database_CIM
            if (checkedModules[RalratoModuleType.ESP_Database]) {
                Logger.AddLine("--------", 1);
                ManagementClass esp_database = ralratoScopeClasses[RalratoModuleType.ESP_Database.ToString()];
                ManagementObject esp_database_data = EWR5Objects[RalratoModuleType.ESP_Database.ToString()];
                List<string> esp_database_data_results = new List<string>();
                WmiOps.DeleteWmiInstances(esp_database);
                Logger.AddLine("Writing new ESP_Database instances.", 1);
                for (int i = 0; i < DatabaseInstances.Count; i++)
                    if (DatabaseInstances[i].__exists)
                        esp_database_data_results.AddRange(RalratoModule.CreateOrUpdateClassInstance(esp_database, DatabaseInstances[i], typeof(Database_T)));
                RalratoModule.UpdateModuleError(esp_database_data, esp_database_data_results);
            }
            #endregion

            #region ESP_Share_CIM
            if (checkedModules[RalratoModuleType.ESP_Share]) {
                Logger.AddLine("--------", 1);
                ManagementClass esp_share = ralratoScopeClasses[RalratoModuleType.ESP_Share.ToString()];
                ManagementObject esp_share_data = EWR5Objects[RalratoModuleType.ESP_Share.ToString()];
                List<string> esp_share_data_results = new List<string>();
                WmiOps.DeleteWmiInstances(esp_share);
                Logger.AddLine("Writing new ESP_Share instances.", 1);
                for (int i = 0; i < ShareInstances.Count; i++)
                    if (ShareInstances[i].__exists)
                        esp_share_data_results.AddRange(RalratoModule.CreateOrUpdateClassInstance(esp_share, ShareInstances[i], typeof(Share_T)));
                RalratoModule.UpdateModuleError(esp_share_data, esp_share_data_results);
            }
            #endregion

            #region ESP_SharePerm_CIM
            if (checkedModules[RalratoModuleType.ESP_SharePerm]) {
                Logger.AddLine("--------", 1);
                ManagementClass esp_sharePerm = ralratoScopeClasses[RalratoModuleType.ESP_SharePerm.ToString()];
                ManagementObject esp_sharePerm_data = EWR5Objects[RalratoModuleType.ESP_SharePerm.ToString()];
                List<string> esp_sharePerm_data_results = new List<string>();
                WmiOps.DeleteWmiInstances(esp_sharePerm);
                Logger.AddLine("Writing new ESP_SharePerm instances.", 1);
                for (int i = 0; i < SharePermInstances.Count; i++)
                    if (SharePermInstances[i].__exists)
                        esp_sharePerm_data_results.AddRange(RalratoModule.CreateOrUpdateClassInstance(esp_sharePerm, SharePermInstances[i], typeof(SharePerm_T)));
                RalratoModule.UpdateModuleError(esp_sharePerm_data, esp_sharePerm_data_results);
            }
            #endregion

            #region ESP_IIS_CIM
            // The IIS6 and IIS7 blocks log the same "ESP_IIS" text, so the log alone does not show
            // which of the two is being written.
            if (checkedModules[RalratoModuleType.ESP_IIS6]) {
                Logger.AddLine("--------", 1);
                ManagementClass esp_iis6 = ralratoScopeClasses[RalratoModuleType.ESP_IIS6.ToString()];
                ManagementObject esp_iis6_data = EWR5Objects[RalratoModuleType.ESP_IIS6.ToString()];
                List<string> esp_iis6_data_results = new List<string>();
                WmiOps.DeleteWmiInstances(esp_iis6);
                Logger.AddLine("Writing new ESP_IIS instances.", 1);
                for (int i = 0; i < IIS6Instances.Count; i++)
                    if (IIS6Instances[i].__exists)
                        esp_iis6_data_results.AddRange(RalratoModule.CreateOrUpdateClassInstance(esp_iis6, IIS6Instances[i], typeof(IIS6_T)));
                RalratoModule.UpdateModuleError(esp_iis6_data, esp_iis6_data_results);
            }
            #endregion

            #region ESP_IIS_CIM
            if (checkedModules[RalratoModuleType.ESP_IIS7]) {
                Logger.AddLine("--------", 1);
                ManagementClass esp_iis7 = ralratoScopeClasses[RalratoModuleType.ESP_IIS7.ToString()];
                ManagementObject esp_iis7_data = EWR5Objects[RalratoModuleType.ESP_IIS7.ToString()];
                List<string> esp_iis7_data_results = new List<string>();
                WmiOps.DeleteWmiInstances(esp_iis7);
                Logger.AddLine("Writing new ESP_IIS instances.", 1);
                for (int i = 0; i < IIS7Instances.Count; i++)
                    if (IIS7Instances[i].__exists)
                        esp_iis7_data_results.AddRange(RalratoModule.CreateOrUpdateClassInstance(esp_iis7, IIS7Instances[i], typeof(IIS7_T)));
                RalratoModule.UpdateModuleError(esp_iis7_data, esp_iis7_data_results);
            }
            #endregion

            #region ESP_Volume_CIM
            // Volume is the last module written; nothing after it in this method saves the status
            // entries.
            if (checkedModules[RalratoModuleType.ESP_Volume]) {
                Logger.AddLine("--------", 1);
                ManagementClass esp_volume = ralratoScopeClasses[RalratoModuleType.ESP_Volume.ToString()];
                ManagementObject esp_volume_data = EWR5Objects[RalratoModuleType.ESP_Volume.ToString()];
                List<string> esp_volume_data_results = new List<string>();
                WmiOps.DeleteWmiInstances(esp_volume);
                Logger.AddLine("Writing new ESP_Volume instances.", 1);
                for (int i = 0; i < VolumeInstances.Count; i++)
                    if (VolumeInstances[i].__exists)
                        esp_volume_data_results.AddRange(RalratoModule.CreateOrUpdateClassInstance(esp_volume, VolumeInstances[i], typeof(Volume_T)));
                RalratoModule.UpdateModuleError(esp_volume_data, esp_volume_data_results);
            }
            #endregion
        }

        /// <summary>
        /// Writes the current exit code and its SystemError name into the main entry. With ExitCode
        /// 12 it stores "Exit Code: 12 - " followed by the enum member name for 12, or "12" again
        /// if SystemError has no such member. Any failure is swallowed, including EWR5Objects still
        /// being null when Run has not been called.
        /// </summary>
        public static void SetMainError() {
            try {
                EWR5Objects[RalratoUtils.strMain]["Error"] = "Exit Code: " + Environment.ExitCode.ToString() + " - " + ((SystemError)Environment.ExitCode).ToString();
                EWR5Objects[RalratoUtils.strMain].Put();
            }
            catch (Exception) { }
        }

        private static bool CheckLicenseKeyValid(ref string licenseKey, ref string companyName) {
            return (companyName == "Ralrato" && licenseKey == "XXXXX-XXXXX-XXXXX-XXXXX-XXXXX");
        }
    }
}
