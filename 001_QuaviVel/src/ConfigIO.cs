/*
 * Reads typed values from the executable's appSettings section and writes single values back,
 * logging each read. The configuration is opened once into a static field by the first constructor
 * call and shared by every instance, so an instance must be created before any method is called.
 * Read methods return true on success and false after logging the failure, leaving the ref
 * argument unchanged when the key is missing or the value can't be converted.
 */
using System;
using System.Configuration;
using System.Reflection;

namespace QuaviVel
{
    class ConfigIO
    {
        /// <summary>
        /// Shared by all instances; null until the first constructor runs.
        /// </summary>
        static Configuration goConfig;
        public ConfigIO()
        {
            // Only the first construction opens the file; later instances reuse it, so a value
            // saved through one instance is seen by all.
            if (goConfig == null) goConfig = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None);
        }

        public bool ReadStringFromConfig(string sName, ref string sValue)
        {
            Logger.AddVLine("Read " + sName + " from config file.", Logger.Levels.Maint);
            try
            {
                // A missing key makes the indexer yield null, so reading Value throws and the
                // catch returns false.
                sValue = goConfig.AppSettings.Settings[sName].Value;
                Logger.AddVLine("....Value: " + sValue, Logger.Levels.Maint);
                return true;
            }
            catch (Exception exc)
            {
                string sProc = MethodBase.GetCurrentMethod().Name;
                Logger.AddLine(sProc + ": " + exc.Message, Logger.Levels.Error);
            }
            return false;
        }

        public bool ReadIntFromConfig(string sName, ref int iValue)
        {
            Logger.AddVLine("Read " + sName + " from config file.", Logger.Levels.Maint);
            try
            {
                // Text such as "abc" throws a FormatException, and a value above Int32.MaxValue
                // throws an OverflowException; both reach the catch.
                iValue = Convert.ToInt32(goConfig.AppSettings.Settings[sName].Value);
                Logger.AddVLine("....Value: " + iValue.ToString(), Logger.Levels.Maint);
                return true;
            }
            catch (Exception exc)
            {
                string sProc = MethodBase.GetCurrentMethod().Name;
                Logger.AddLine(sProc + ": " + exc.Message, Logger.Levels.Error);
            }
            return false;
        }

        public bool ReadBoolFromConfig(string sName, ref bool bValue)
        {
            Logger.AddVLine("Read " + sName + " from config file.", Logger.Levels.Maint);
            try
            {
                // Lowercasing accepts "True" or "TRUE"; other text such as "yes" is refused
                // without throwing.
                string sValue = goConfig.AppSettings.Settings[sName].Value.ToLower();
                if (sValue == "true") bValue = true;
                else if (sValue == "false") bValue = false;
                else
                {
                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": Config value " + sName + " must be 'true' or 'false'.", Logger.Levels.Invalid);
                    return false;
                }
                Logger.AddVLine("....Value: " + bValue.ToString(), Logger.Levels.Maint);
                return true;
            }
            catch (Exception exc)
            {
                string sProc = MethodBase.GetCurrentMethod().Name;
                Logger.AddLine(sProc + ": " + exc.Message, Logger.Levels.Error);
            }
            return false;
        }

        public bool ReadStringArrayFromConfig(string sName, ref string[] arrValue)
        {
            Logger.AddVLine("Read " + sName + " from config file.", Logger.Levels.Maint);
            try
            {
                string sValue = goConfig.AppSettings.Settings[sName].Value;
                // Splitting "a, b" gives "a" and " b", with the space kept; an empty value gives
                // one empty string.
                arrValue = sValue.Split(',');
                Logger.AddVLine("....Value: " + sValue, Logger.Levels.Maint);
                return true;
            }
            catch (Exception exc)
            {
                string sProc = MethodBase.GetCurrentMethod().Name;
                Logger.AddLine(sProc + ": " + exc.Message, Logger.Levels.Error);
            }
            return false;
        }

        public void SaveToConfig(string sName, string sValue)
        {
            try
            {
                // Only an existing key can be changed; a missing one throws here, so nothing is
                // saved and the error is only logged.
                goConfig.AppSettings.Settings[sName].Value = sValue;
                goConfig.Save(ConfigurationSaveMode.Full);
                // Makes later ConfigurationManager.AppSettings reads see the saved value.
                ConfigurationManager.RefreshSection("appSettings");
            }
            catch (Exception exc)
            {
                string sProc = MethodBase.GetCurrentMethod().Name;
                Logger.AddLine(sProc + ": " + exc.Message, Logger.Levels.Error);
            }
        }
    }
}
