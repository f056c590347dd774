using System;
using System.Collections.Generic;
using System.Management;
using System.Reflection;

namespace RALSAZO_User
{
    /// <summary>
    /// Static state for one per-user inventory pass, the same pipeline as ER-Computer's run for the
    /// four user modules. Module classes are shared by every user of the machine, so only the rows
    /// of the current user (UserDomain, UserName) are replaced; other users' rows stay.
    /// </summary>
    class EWR_Plus
    {
        private static ManagementClass EWR5Class = null;
        /// <summary>
        /// RALSAZO status instances keyed by their "Module" property: Main plus one per module.
        /// Form1 shows the module entries of this run.
        /// </summary>
        internal static Dictionary<string, ManagementObject> EWR5Objects = null;
        private static Dictionary<string, ManagementClass> ralratoScopeClasses = null;

        //modules to populate
        private static List<Proxy_T> ProxyInstances = null;
        private static List<UserARP_T> UserARPInstances = null;
        private static List<UserPrinter_T> UserPrinterInstances = null;
        private static List<UserDrive_T> UserDriveInstances = null;

        private static bool LicenseKeyValid = false;

        public static void Run(ref string licenseKey, ref string companyName, ref Dictionary<RalratoModuleType, bool> modulesConfigCheck)
        {
            EWR5Objects = new Dictionary<string, ManagementObject>();
            ralratoScopeClasses = new Dictionary<string, ManagementClass>();
            LicenseKeyValid = false;

            #region Create Ralrato Namespace
            Logger.AddLine("================", 1);
            Logger.AddLine("Checking For Ralrato Namespace.", 1);
            if (!WmiOps.WmiNamespaceExists(RalratoUtils.rootScope, RalratoUtils.strRalrato))
                WmiOps.CreateWmiNamespace(RalratoUtils.rootScope, RalratoUtils.strRalrato);
            #endregion

            #region Create RALSAZO Class And Instances
            Logger.AddLine("================", 1);
            Logger.AddLine("Checking For root\\Ralrato:RALSAZO Class.", 1);
            EWR5Class = CheckClass(RalratoUtils.strRALSAZO, typeof(RALSAZO_Module));

            Logger.AddLine("================", 1);
            Logger.AddLine("Checking For root\\Ralrato:RALSAZO Module Class Instances.", 1);
            try
            {
                foreach (ManagementObject EWR5ExistingInstance in EWR5Class.GetInstances())
                {
                    try
                    {
                        Logger.AddLine("Found Module: " + EWR5ExistingInstance["Module"].ToString(), 1);
                        EWR5Objects[EWR5ExistingInstance["Module"].ToString()] = EWR5ExistingInstance;
                    }
                    catch (Exception ex) { Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 1); }
                }
            }
            catch (Exception ex) { Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 1); }

            Logger.AddLine("================", 1);
            Logger.AddLine("Creating Non-Existing root\\Ralrato:RALSAZO Module Class Instances.", 1);
            List<string> statusNames = new List<string>() { RalratoUtils.strMain };
            foreach (RalratoModuleType moduleType in modulesConfigCheck.Keys)
                statusNames.Add(moduleType.ToString());
            foreach (string name in statusNames)
            {
                if (!EWR5Objects.ContainsKey(name))
                {
                    try
                    {
                        Logger.AddLine("Creating Module: " + name, 1);
                        EWR5Objects[name] = EWR5Class.CreateInstance();
                    }
                    catch (Exception ex) { Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 3); }
                }
            }
            #endregion

            Logger.AddLine("================", 1);
            Logger.AddLine("Updating root\\Ralrato:RALSAZO Main Module Instance.", 1);
            try
            {
                EWR5Objects[RalratoUtils.strMain]["Module"] = RalratoUtils.strMain;
                EWR5Objects[RalratoUtils.strMain]["Enabled"] = RalratoUtils.strNotApplicable;
                EWR5Objects[RalratoUtils.strMain]["EWRLastRunDate"] = ManagementDateTimeConverter.ToDmtfDateTime(DateTime.Now);
                EWR5Objects[RalratoUtils.strMain]["EWRLastUser"] = Logger.CurrentUser;
                EWR5Objects[RalratoUtils.strMain]["EWRVersion"] = Logger.Version;
                LicenseKeyValid = Licensing.ParseLicenseKey(ref licenseKey, ref companyName);
                EWR5Objects[RalratoUtils.strMain]["License"] = (LicenseKeyValid) ? LicenseType.Valid.ToString() : LicenseType.Invalid.ToString();
                EWR5Objects[RalratoUtils.strMain]["LogFileLocation"] = Logger.LogFile;
            }
            catch (Exception ex) { Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 3); }
            try { EWR5Objects[RalratoUtils.strMain].Put(); }
            catch (Exception ex) { Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 3); }

            #region Create Ralrato Module Classes
            Logger.AddLine("================", 1);
            Logger.AddLine("Checking For Ralrato Module Classes.", 1);
            foreach (RalratoModuleType moduleType in modulesConfigCheck.Keys)
            {
                if (modulesConfigCheck[moduleType])
                {
                    CheckClass(moduleType.ToString(), RalratoUtils.ModuleClasses[moduleType]);
                    Logger.AddLine();
                }
            }
            #endregion

            Logger.AddLine("================", 1);
            Logger.AddLine("Resetting root\\Ralrato:RALSAZO Module Class Instances.", 1);
            #region Gather RALSAZO_Module properties for each module and reset
            foreach (RalratoModuleType moduleType in modulesConfigCheck.Keys)
            {
                ManagementObject status = null;
                try
                {
                    Logger.AddLine("Resetting " + moduleType.ToString() + " module.", 1);
                    status = EWR5Objects[moduleType.ToString()];
                    status["Module"] = moduleType.ToString();
                    status["Enabled"] = modulesConfigCheck[moduleType].ToString();
                    status["License"] = (LicenseKeyValid) ? LicenseType.Valid.ToString() : LicenseType.Invalid.ToString();
                    if (!modulesConfigCheck[moduleType])
                    {
                        if (status["Error"] == null) status["Error"] = RalratoUtils.strNotAvailable;
                        if (status["EWRLastRunDate"] == null) status["EWRLastRunDate"] = ManagementDateTimeConverter.ToDmtfDateTime(RalratoUtils.dateNotAvailable);
                        if (status["EWRLastUser"] == null) status["EWRLastUser"] = RalratoUtils.strNotAvailable;
                        if (status["EWRVersion"] == null) status["EWRVersion"] = RalratoUtils.strNotAvailable;
                        if (status["LogFileLocation"] == null) status["LogFileLocation"] = RalratoUtils.strNotAvailable;
                    }
                    else
                        status["Error"] = RalratoUtils.strNotAvailable;
                    status.Put();
                }
                catch (Exception ex) { Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 3); }
            }
            #endregion
            Logger.AddLine("================", 1);

            #region Check License
            Logger.AddLine("Checking License Key Validity.", 1);
            if (!LicenseKeyValid)
            {
                Logger.AddLine("License Key Invalid. Clearing Ralrato Data.", 1);
                foreach (string t in Enum.GetNames(typeof(RalratoModuleType)))
                {
                    if (WmiOps.WmiClassExists(RalratoUtils.RalratoScope, t))
                        DeleteCurrentUserInstances(WmiOps.GetWmiClass(RalratoUtils.RalratoScope, t));
                    try
                    {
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
                Logger.AddLogOutro();
                Environment.ExitCode = 12;
                return;
            }
            Logger.AddLine("License Key Valid.", 1);
            #endregion

            CollectAndWrite(modulesConfigCheck);
            Logger.AddLogOutro();
        }

        /// <summary>
        /// The licensed part of the run: collect every enabled module, then write the results.
        /// </summary>
        internal static void CollectAndWrite(Dictionary<RalratoModuleType, bool> modulesConfigCheck)
        {
            ProxyInstances = new List<Proxy_T>();
            UserARPInstances = new List<UserARP_T>();
            UserPrinterInstances = new List<UserPrinter_T>();
            UserDriveInstances = new List<UserDrive_T>();

            Logger.AddLine("================", 1);
            Logger.AddLine("Beginning Ralrato Data Collection.", 1);
            foreach (RalratoModuleType moduleType in modulesConfigCheck.Keys)
            {
                if (modulesConfigCheck[moduleType])
                {
                    ralratoScopeClasses[moduleType.ToString()] = WmiOps.GetWmiClass(RalratoUtils.RalratoScope, moduleType.ToString());
                    PopulateModuleClass(moduleType);
                }
            }
            WriteToWmi(modulesConfigCheck);
        }

        /// <summary>
        /// Returns the class, created or rebuilt from the field layout when absent or out of date.
        /// </summary>
        private static ManagementClass CheckClass(string name, Type classType)
        {
            Logger.AddLine("Checking for existence of '" + RalratoUtils.RalratoScope + ":" + name + "' WMI class.", 1);
            if (WmiOps.WmiClassExists(RalratoUtils.RalratoScope, name))
            {
                ManagementClass mc = WmiOps.GetWmiClass(RalratoUtils.RalratoScope, name);
                if (RalratoModule.CompareClassProperties(mc, classType))
                    return mc;
                Logger.AddLine("WMI class '" + RalratoUtils.RalratoScope + ":" + name + "' properties are out of date.", 1);
                try { mc.Delete(); }
                catch (Exception) { Logger.AddLine("Could not delete and update wmi class \"" + name + "\".", 2); }
            }
            if (!WmiOps.CreateWmiClass(RalratoUtils.RalratoScope, name))
            {
                Logger.AddLine("Could not create wmi class \"" + name + "\".", 2);
                return null;
            }
            ManagementClass newClass = WmiOps.GetWmiClass(RalratoUtils.RalratoScope, name);
            Logger.AddLine("Setting '" + RalratoUtils.RalratoScope + ":" + name + "' properties.", 1);
            RalratoModule.SetClassProperties(newClass, classType, false, (string[])classType.GetField("__keys").GetValue(null));
            return newClass;
        }

        private static void DeleteCurrentUserInstances(ManagementClass mc)
        {
            WmiOps.DeleteWmiInstancesWithMatchingProperties(mc, new string[] { "UserDomain", "UserName" }, new object[] { Logger.CurrentUserDomain, Logger.CurrentUserName });
        }

        private static void PopulateModuleClass(RalratoModuleType m)
        {
            Logger.AddLine("--------", 1);
            Logger.AddLine("Collecting data for " + m.ToString() + " module.", 1);
            List<string> data = new List<string>();
            switch (m)
            {
                case RalratoModuleType.ESP_Proxy:
                    data = RalratoModule.ESP_ProxyDetails(ref ProxyInstances);
                    break;
                case RalratoModuleType.ESP_UserARP:
                    data = RalratoModule.ESP_UserARPDetails(ref UserARPInstances);
                    break;
                case RalratoModuleType.ESP_UserPrinter:
                    data = RalratoModule.ESP_UserPrinterDetails(ref UserPrinterInstances);
                    break;
                case RalratoModuleType.ESP_UserDrive:
                    data = RalratoModule.ESP_UserDriveDetails(ref UserDriveInstances);
                    break;
            }

            RalratoModule.UpdateModuleError(EWR5Objects[m.ToString()], data);
            try
            {
                EWR5Objects[m.ToString()]["EWRLastRunDate"] = ManagementDateTimeConverter.ToDmtfDateTime(DateTime.Now);
                EWR5Objects[m.ToString()]["EWRLastUser"] = Logger.CurrentUser;
                EWR5Objects[m.ToString()]["EWRVersion"] = Logger.Version;
                EWR5Objects[m.ToString()]["LogFileLocation"] = Logger.LogFile;
                EWR5Objects[m.ToString()].Put();
            }
            catch (Exception ex) { Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 1); }
        }

        /// <summary>
        /// Replaces the current user's rows of each enabled module with this run's results.
        /// </summary>
        private static void WriteToWmi(Dictionary<RalratoModuleType, bool> checkedModules)
        {
            Logger.AddLine("================", 1);
            Logger.AddLine("Writing Ralrato Data To WMI.", 1);
            foreach (RalratoModuleType m in checkedModules.Keys)
            {
                if (!checkedModules[m])
                    continue;
                Logger.AddLine("--------", 1);
                ManagementClass mc = ralratoScopeClasses[m.ToString()];
                List<string> results = new List<string>();
                DeleteCurrentUserInstances(mc);
                Logger.AddLine("Writing new " + m.ToString() + " instances.", 1);
                foreach (RALSAZO_T row in Instances(m))
                    if (row.__exists)
                        results.AddRange(RalratoModule.CreateOrUpdateClassInstance(mc, row, RalratoUtils.ModuleClasses[m]));
                RalratoModule.UpdateModuleError(EWR5Objects[m.ToString()], results);
            }
        }

        private static IEnumerable<RALSAZO_T> Instances(RalratoModuleType m)
        {
            switch (m)
            {
                case RalratoModuleType.ESP_Proxy: return ProxyInstances;
                case RalratoModuleType.ESP_UserARP: return UserARPInstances;
                case RalratoModuleType.ESP_UserPrinter: return UserPrinterInstances;
                default: return UserDriveInstances;
            }
        }

        /// <summary>
        /// Records the process exit code on the Main status entry as "Exit Code: N - Name".
        /// </summary>
        public static void SetMainError()
        {
            try
            {
                EWR5Objects[RalratoUtils.strMain]["Error"] = "Exit Code: " + Environment.ExitCode.ToString() + " - " + ((SystemError)Environment.ExitCode).ToString();
                EWR5Objects[RalratoUtils.strMain].Put();
            }
            catch (Exception) { }
        }
    }
}
