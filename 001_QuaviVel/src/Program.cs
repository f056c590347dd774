using System;
using System.Collections.Generic;

namespace QuaviVel
{
    static class Program
    {
        /// <summary>
        /// Reads the settings, then either removes the Ralrato namespace (/Uninstall) or runs one
        /// inventory pass; the exit code is whatever the run set on Environment.ExitCode.
        /// </summary>
        static int Main(string[] args)
        {
            Logger.Initialize(false);
            ConfigIO configIO = new ConfigIO();

            bool verboseValue = false;
            configIO.ReadBoolFromConfig("Verbose", ref verboseValue);
            // The command line can only turn Verbose on, never off.
            foreach (string arg in args)
                if (arg.ToLower() == "-v" || arg.ToLower() == "/v" || arg.ToLower() == "-verbose" || arg.ToLower() == "/verbose")
                    verboseValue = true;
            Logger.Verbose = verboseValue;

            if (Array.Exists(args, arg => arg.ToLower() == "/uninstall"))
            {
                WmiOps.UninstallNamespace();
                return Environment.ExitCode;
            }

            string licenseKeyValue = string.Empty;
            configIO.ReadStringFromConfig("LicenseKey", ref licenseKeyValue);

            string companyNameValue = string.Empty;
            configIO.ReadStringFromConfig("CompanyName", ref companyNameValue);

            // The config keys are the enum member names; a missing key leaves the module off.
            Dictionary<RalratoModuleType, bool> modulesConfigCheck = new Dictionary<RalratoModuleType, bool>();
            foreach (RalratoModuleType moduleType in Enum.GetValues(typeof(RalratoModuleType)))
            {
                bool enabled = false;
                configIO.ReadBoolFromConfig(moduleType.ToString(), ref enabled);
                modulesConfigCheck[moduleType] = enabled;
            }

            // Groups given access to root\Ralrato: account names or SIDs, separated by commas.
            string[] secGroups = new string[0];
            configIO.ReadStringArrayFromConfig("SecurityGroups", ref secGroups);
            List<string> secGroupSIDs = new List<string>();
            foreach (string group in secGroups)
            {
                string sid = group.Trim();
                if (sid == string.Empty) continue;
                // Where names cannot be looked up (no account management assembly), the entry is
                // used as given, as GetSIDFromUser does with a name it cannot resolve.
                try { sid = WmiOps.GetSIDFromUser(sid); }
                catch (Exception ex) { Logger.AddLine("GetSIDFromUser: " + ex.Message, 3); }
                secGroupSIDs.Add(sid);
            }
            string[] secGroupSIDArray = secGroupSIDs.ToArray();

            EWR_Plus.Run(ref licenseKeyValue, ref companyNameValue, ref modulesConfigCheck, ref secGroupSIDArray);
            EWR_Plus.SetMainError();

            return Environment.ExitCode;
        }
    }
}
