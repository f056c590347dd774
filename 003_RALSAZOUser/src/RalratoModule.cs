using System;
using System.Management;
using System.Reflection;
using System.Windows.Forms;
using System.Configuration;
using Microsoft.Win32;
using System.Collections.Generic;
using System.Reflection.Emit;
using System.DirectoryServices;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Security.Principal;

namespace RALSAZO_User
{
    class RalratoModule
    {
        [Obsolete()]
        public static bool CreateModuleClass(string scope, string modName)
        {
            if (WmiOps.CreateWmiClass(scope, modName) != true)
            {
                Logger.AddLine("Could not create wmi class \"" + modName + "\".", 2);
                return false;
            }

            ManagementClass mc = WmiOps.GetWmiClass(scope, modName);
            try
            {
                mc.Properties.Add("Version", null, CimType.String);
                mc.Properties.Add("LastRunDate", null, CimType.DateTime);
                mc.Properties.Add("ErrorCoding", 0, CimType.SInt32);

                mc.Put();
            }
            catch (Exception e)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                return false;
            }
            
            return true;
        }

        public static bool CompareClassProperties(ManagementClass mc, Type classType)
        {
            try
            {
                int num = 0;
                foreach (FieldInfo f in classType.GetFields())
                {
                    if (f.Name.StartsWith("__"))
                    {
                        num++;
                    }
                }

                if (classType.GetFields().Length - num != mc.Properties.Count)
                {
                    return false;
                }

                foreach (FieldInfo f in classType.GetFields())
                {
                    if (!f.Name.StartsWith("__"))
                    {
                        bool found = false;
                        foreach (PropertyData pd in mc.Properties)
                        {
                            if (f.Name == pd.Name && GetCimType(f.FieldType) == pd.Type)
                            {
                                found = true;
                                break;
                            }
                        }

                        if (!found)
                        {
                            return false;
                        }
                    }
                }
            }
            catch (Exception e)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                return false;
            }

            return true;
        }

        public static bool SetClassProperties(ManagementClass mc, Type classType, bool overwrite, params string[] keys)
        {
            if (overwrite)
            {
                WmiOps.RemoveWmiProperties(mc);
            }

            Dictionary<string, CimType> currentProperties = new Dictionary<string, CimType>();
            try
            {
                foreach (PropertyData pd in mc.Properties)
                {
                    
                    if (!overwrite)
                    {
                        currentProperties[pd.Name] = pd.Type;
                    }
                }
            }
            catch (Exception)
            {
            }

            try
            {
                foreach (FieldInfo f in classType.GetFields())
                {
                    try
                    {
                        if (currentProperties.ContainsKey(f.Name) && currentProperties[f.Name] == GetCimType(f.FieldType))
                        {
                            continue;
                        }
                        else
                        {
                            if(!f.Name.StartsWith("__"))
                            {
                                mc.Properties.Add(f.Name, GetCimType(f.FieldType), f.FieldType.IsArray);
                            }
                        }
                    }
                    catch (Exception e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                }

                foreach (string k in keys)
                {
                    try
                    {
                        mc.Properties[k].Qualifiers.Add("Key", true);
                    }
                    catch (Exception e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                }

                mc.Put();
            }
            catch (Exception e)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                return false;
            }
            return true;
        }

        public static List<string> CreateOrUpdateClassInstance(ManagementClass mc, Object inst, Type classType)
        {
            List<string> err = new List<string>();

            Logger.AddLine("....Creating instance of class '" + mc["__class"] + "'.", 1);
            try
            {
                ManagementObject mo = mc.CreateInstance();
                foreach (FieldInfo f in classType.GetFields())
                {
                    try
                    {
                        if (!f.Name.StartsWith("__"))
                        {
                            if (f.FieldType == typeof(System.DateTime))
                            {
                                Logger.AddVLine("........Setting property '" + f.Name + "' to '" + ManagementDateTimeConverter.ToDmtfDateTime((DateTime)f.GetValue(inst)) + "'.", 1);
                                mo[f.Name] = ManagementDateTimeConverter.ToDmtfDateTime((DateTime)f.GetValue(inst));
                            }
                            else
                            {
                                Logger.AddVLine("........Setting property '" + f.Name + "' to '" + f.GetValue(inst) + "'.", 1);
                                mo[f.Name] = f.GetValue(inst);
                            }
                        }
                    }
                    catch (Exception e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                }
                mo.Put();
            }
            catch (Exception e)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }

            Logger.AddLine();

            return err;
        }

        public static void UpdateModuleError(ManagementObject o, List<string> err)
        {
            try
            {
                string Error = null;
                try
                {
                    Error = o["Error"].ToString();
                }
                catch (Exception)
                {
                }

                if (String.IsNullOrEmpty(Error) || Error == RalratoUtils.strSuccess || Error == RalratoUtils.strNotAvailable)
                {
                    if (err.Count > 0)
                    {
                        Error = "Error 1 of " + err.Count.ToString() + ": " + err[0];
                    }
                    else
                    {
                        Error = RalratoUtils.strSuccess;
                    }
                }
                else
                {
                    string[] parts = Error.Split(' ');
                    int errCount = Convert.ToInt32(parts[3].Trim(new char[]{':'})) + err.Count;
                    parts[3] = errCount.ToString() + ":";
                    Error = string.Join(" ", parts);
                }

                o["Error"] = Error;
                o.Put();
            }
            catch (Exception e)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }
        }

        public static List<string> ESP_ProxyDetails(ref List<Proxy_T> ProxyList)
        {
            List<string> err = new List<string>();
            string objKeyPath = @"Software\Microsoft\Windows\CurrentVersion\Internet Settings";

            ManagementClass oReg = new ManagementClass(new ManagementScope(RalratoUtils.defaultScope),
                                                       new ManagementPath("StdRegProv"), null);

            Logger.AddLine("....Checking for Internet Settings for current user: " + Logger.CurrentUserDomain + @"\" + Logger.CurrentUserName, 1);

            object[] oInArgs = { RalratoUtils.HKEY_CURRENT_USER, objKeyPath, null, null };

            string[] valueNames = null;
            try
            {
                oReg.InvokeMethod("EnumValues", oInArgs);
                valueNames = (string[])oInArgs[2];
                int[] types = (int[])oInArgs[3];
            }
            catch (NullReferenceException e)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }
            catch (Exception e)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }

            Proxy_T pt = new Proxy_T();
            try
            {
                for (int i = 0; i < valueNames.Length; i++)
                {
                    if (valueNames[i] != String.Empty && valueNames[i] != null && valueNames[i] != "")
                    {
                        oInArgs[2] = valueNames[i];
                        switch (valueNames[i])
                        {
                            case "AutoConfigProxy":
                                Logger.AddLine("........Get AutoConfigProxy", 1);
                                try
                                {
                                    oReg.InvokeMethod("GetStringValue", oInArgs);
                                    pt.AutoConfigProxy = (string)oInArgs[3];
                                }
                                catch (NullReferenceException e)
                                {
                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }
                                catch (Exception e)
                                {
                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }
                                Logger.AddVLine("............Value: " + pt.AutoConfigProxy, 1);
                                break;
                            case "ProxyEnable":
                                Logger.AddLine("........Get ProxyEnable", 1);
                                try
                                {
                                    oReg.InvokeMethod("GetDWORDValue", oInArgs);
                                    pt.ProxyEnable = ((uint)oInArgs[3] == 1).ToString();
                                }
                                catch (NullReferenceException e)
                                {
                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }
                                catch (Exception e)
                                {
                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }
                                Logger.AddVLine("............Value: " + pt.ProxyEnable, 1);
                                break;
                            case "ProxyServer":
                                Logger.AddLine("........Get ProxyServer", 1);
                                try
                                {
                                    oReg.InvokeMethod("GetStringValue", oInArgs);
                                    pt.ProxyServer = (string)oInArgs[3];
                                }
                                catch (NullReferenceException e)
                                {
                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }
                                catch (Exception e)
                                {
                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }
                                Logger.AddVLine("............Value: " + pt.ProxyServer, 1);
                                break;
                            case "ProxyOverride":
                                Logger.AddLine("........Get ProxyOverride", 1);
                                try
                                {
                                    oReg.InvokeMethod("GetStringValue", oInArgs);
                                    pt.ProxyOverride = (string)oInArgs[3];
                                }
                                catch (NullReferenceException e)
                                {
                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }
                                catch (Exception e)
                                {
                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }
                                Logger.AddVLine("............Value: " + pt.ProxyOverride, 1);
                                break;
                            case "MigrateProxy":
                                Logger.AddLine("........Get MigrateProxy", 1);
                                try
                                {
                                    oReg.InvokeMethod("GetDWORDValue", oInArgs);
                                    pt.MigrateProxy = ((uint)oInArgs[3] == 1).ToString();
                                }
                                catch (NullReferenceException e)
                                {
                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }
                                catch (Exception e)
                                {
                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }
                                Logger.AddVLine("............Value: " + pt.MigrateProxy, 1);
                                break;
                            default:
                                break;
                        }
                    }
                }
            }
            catch (NullReferenceException e)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }
            catch (Exception e)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }

            pt.UserDomain = Logger.CurrentUserDomain;
            pt.UserName = Logger.CurrentUserName;
            pt.EWRLastRunDate = DateTime.Now;
            pt.__exists = true;
            ProxyList.Add(pt);

            Logger.AddLine();

            return err;
        }

        private static void GetProgramsInfo(ref List<string> err, ref List<UserARP_T> UserARPList, string strKeyPath, string[] subKeys, ArchType arch)
        {
            try
            {
                ManagementClass oReg = new ManagementClass(new ManagementScope(RalratoUtils.defaultScope),
                                                           new ManagementPath("StdRegProv"), null);

                Logger.AddLine("....Iterating over " + arch.ToString() + " Add/Remove Programs", 1);
                foreach (string subkey in subKeys)
                {
                    Logger.AddLine("........Product ID: " + subkey, 1);
                    string displayName = null;
                    string installDate = null;
                    string publisher = null;
                    string displayVersion = null;

                    UserARP_T up = new UserARP_T();
                    up.UserDomain = Logger.CurrentUserDomain;
                    up.UserName = Logger.CurrentUserName;
                    up.ProductId = subkey;
                    up.Architecture = arch.ToString();

                    string fullSubKey = strKeyPath + @"\" + subkey;

                    Logger.AddLine("............Get DisplayName", 1);
                    object[] oInArgs = new object[] { 
                                       RalratoUtils.HKEY_CURRENT_USER,
                                       fullSubKey,
                                       "DisplayName",
                                       null
                                      };

                    try
                    {
                        oReg.InvokeMethod("GetStringValue", oInArgs);
                        displayName = (string)oInArgs[3];
                    }
                    catch (NullReferenceException e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    catch (Exception e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine("................Value: " + displayName, 1);

                    if (String.IsNullOrEmpty(displayName))
                    {
                        Logger.AddLine("................Trying QuietDisplayName", 1);
                        oInArgs[2] = "QuietDisplayName";
                        try
                        {
                            oReg.InvokeMethod("GetStringValue", oInArgs);
                            displayName = (string)oInArgs[3];
                        }
                        catch (NullReferenceException e)
                        {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        }
                        catch (Exception e)
                        {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        }
                        Logger.AddVLine("....................Value: " + displayName, 1);
                    }

                    Logger.AddLine("............Get InstallDate", 1);
                    oInArgs[2] = "InstallDate";
                    try
                    {
                        oReg.InvokeMethod("GetStringValue", oInArgs);
                        installDate = (string)oInArgs[3];
                    }
                    catch (NullReferenceException e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    catch (Exception e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine("................Value: " + installDate, 1);

                    Logger.AddLine("............Get Publisher", 1);
                    oInArgs[2] = "Publisher";
                    try
                    {
                        oReg.InvokeMethod("GetStringValue", oInArgs);
                        publisher = (string)oInArgs[3];
                    }
                    catch (NullReferenceException e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    catch (Exception e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine("................Value: " + publisher, 1);

                    Logger.AddLine("............Get DisplayVersion", 1);
                    oInArgs[2] = "DisplayVersion";
                    try
                    {
                        oReg.InvokeMethod("GetStringValue", oInArgs);
                        displayVersion = (string)oInArgs[3];
                    }
                    catch (NullReferenceException e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    catch (Exception e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine("................Value: " + displayVersion, 1);

                    if (!String.IsNullOrEmpty(displayName)) { up.DisplayName = displayName; }
                    if (!String.IsNullOrEmpty(installDate)) { up.InstallDate = installDate; }
                    if (!String.IsNullOrEmpty(publisher)) { up.Publisher = publisher; }
                    if (!String.IsNullOrEmpty(displayVersion)) { up.Version = displayVersion; }

                    up.EWRLastRunDate = DateTime.Now;
                    up.__exists = true;
                    UserARPList.Add(up);
                    Logger.AddLine();
                }
            }
            catch (NullReferenceException e)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }
            catch (Exception e)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }
        }

        public static List<string> ESP_UserARPDetails(ref List<UserARP_T> UserARPList)
        {
            List<string> err = new List<string>();
            string strKeyPath = @"Software\Microsoft\Windows\CurrentVersion\Uninstall";

            ManagementClass oReg = new ManagementClass(new ManagementScope(RalratoUtils.defaultScope),
                                                       new ManagementPath("StdRegProv"), null);

            bool IsWoW64 = false;

            Logger.AddLine("....Testing for x86 Add/Remove Programs", 1);

            object[] oInArgs;
            oInArgs = new object[] { RalratoUtils.HKEY_CURRENT_USER, "Software", null, null };

            string[] subKeys = null;
            try
            {
                oReg.InvokeMethod("EnumKey", oInArgs);
                subKeys = (string[])oInArgs[2];
                foreach (string subkey in subKeys)
                {
                    if (subkey.ToUpper() == "WOW6432NODE")
                    {
                        IsWoW64 = true;
                        break;
                    }
                }
            }
            catch (NullReferenceException e)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }
            catch (Exception e)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }

            oInArgs[1] = strKeyPath;
            subKeys = null;

            try
            {
                Logger.AddLine("....Finding " + (IsWoW64 ? "x64" : "x86") + " Add/Remove Programs", 1);
                oReg.InvokeMethod("EnumKey", oInArgs);
                subKeys = (string[])oInArgs[2];
            }
            catch (NullReferenceException e)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }
            catch (Exception e)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }

            if (IsWoW64)
            {
                if (subKeys != null && subKeys.Length > 0)
                {
                    GetProgramsInfo(ref err, ref UserARPList, strKeyPath, subKeys, ArchType.x64);
                }

                strKeyPath = @"Software\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall";
                oInArgs[1] = strKeyPath;
                subKeys = null;

                try
                {
                    Logger.AddLine("....Finding x86 Add/Remove Programs", 1);
                    oReg.InvokeMethod("EnumKey", oInArgs);
                    subKeys = (string[])oInArgs[2];
                }
                catch (NullReferenceException e)
                {
                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                }
                catch (Exception e)
                {
                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                }

                if (subKeys != null && subKeys.Length > 0)
                {
                    GetProgramsInfo(ref err, ref UserARPList, strKeyPath, subKeys, ArchType.x86);
                }
            }
            else
            {
                if (subKeys != null && subKeys.Length > 0)
                {
                    GetProgramsInfo(ref err, ref UserARPList, strKeyPath, subKeys, ArchType.x86);
                }
            }

            return err;
        }

        public static List<string> ESP_UserPrinterDetails(ref List<UserPrinter_T> UserPrinterList)
        {
            List<string> err = new List<string>();

            Logger.AddLine("....Waiting a bit for disconnected printers to reconnect", 1);
            System.Threading.Thread.Sleep(RalratoUtils.reconnectWaitTime * 1000);

            try
            {
                Logger.AddLine("....Finding printers", 1);
                EnumerationOptions en = new EnumerationOptions();
                en.Timeout = new TimeSpan(0, 5, 0);

                ManagementObjectCollection moc = new ManagementObjectSearcher(
                                                    new ManagementScope(RalratoUtils.cimv2Scope),
                                                        new WqlObjectQuery("select * from win32_printer"),
                                                            en
                                                 ).Get();
                Logger.AddLine("....Iterating over list of printers", 1);
                foreach (ManagementObject mo in moc)
                {
                    UserPrinter_T up = new UserPrinter_T();
                    up.UserDomain = Logger.CurrentUserDomain;
                    up.UserName = Logger.CurrentUserName;

                    try
                    {
                        up.DeviceId = mo["DeviceId"].ToString();
                    }
                    catch (NullReferenceException e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    catch (Exception e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }

                    if (!String.IsNullOrEmpty(up.DeviceId) && up.DeviceId != RalratoUtils.strNotAvailable) //Skip printers that don't have a device ID
                    {
                        Logger.AddLine("........Printer DeviceId: " + up.DeviceId, 1);

                        Logger.AddLine("............Get PortName", 1);
                        try
                        {
                            up.PortName = mo["PortName"].ToString();
                        }
                        catch (NullReferenceException e)
                        {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        }
                        catch (Exception e)
                        {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        }

                        Logger.AddVLine("................Value: " + up.PortName, 1);

                        Logger.AddLine("............Get DriverName", 1);
                        try
                        {
                            up.DriverName = mo["DriverName"].ToString();
                        }
                        catch (NullReferenceException e)
                        {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        }
                        catch (Exception e)
                        {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        }

                        Logger.AddVLine("................Value: " + up.DriverName, 1);

                        Logger.AddLine("............Get Location", 1);
                        try
                        {
                            up.Location = mo["Location"].ToString();
                        }
                        catch (NullReferenceException e)
                        {
                            Logger.AddLine("............Location does not exist for this printer", 1);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        }
                        catch (Exception e)
                        {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        }

                        Logger.AddVLine("................Value: " + up.Location, 1);

                        Logger.AddLine("............Get Comment", 1);
                        try
                        {
                            up.Comment = mo["Comment"].ToString();
                        }
                        catch (NullReferenceException e)
                        {
                            Logger.AddLine("................Comment does not exist for this printer", 1);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        }
                        catch (Exception e)
                        {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        }

                        Logger.AddVLine("................Value: " + up.Comment, 1);

                        Logger.AddLine("............Get ServerName", 1);
                        try
                        {
                            up.ServerName = mo["ServerName"].ToString();
                        }
                        catch (NullReferenceException e)
                        {
                            Logger.AddLine("...............Server names does not exist for this printer.", 1);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        }
                        catch (Exception e)
                        {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        }

                        Logger.AddVLine("................Value: " + up.ServerName, 1);

                        Logger.AddLine("............Get ShareName", 1);
                        try
                        {
                            up.ShareName = mo["ShareName"].ToString();
                        }
                        catch (NullReferenceException e)
                        {
                            Logger.AddLine("...............Share name does not exist for this printer", 1);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        }
                        catch (Exception e)
                        {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        }

                        Logger.AddVLine("................Value: " + up.ShareName, 1);

                        Logger.AddLine("............Get IsNetworkPrinter", 1);
                        try
                        {
                            up.IsNetworkPrinter = ((bool)mo["Network"]).ToString();
                        }
                        catch (NullReferenceException e)
                        {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        }
                        catch (Exception e)
                        {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        }

                        Logger.AddVLine("................Value: " + up.IsNetworkPrinter, 1);

                        Logger.AddLine("............Get IsDefaultPrinter", 1);
                        try
                        {
                            up.IsDefaultPrinter = ((bool)mo["Default"]).ToString();
                        }
                        catch (NullReferenceException e)
                        {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        }
                        catch (Exception e)
                        {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        }

                        Logger.AddVLine("................Value: " + up.IsDefaultPrinter, 1);

                        up.EWRLastRunDate = DateTime.Now;
                        up.__exists = true;
                        UserPrinterList.Add(up);

                        Logger.AddLine();
                    }
                }
            }
            catch (NullReferenceException e)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }
            catch (Exception e)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }

            return err;
        }

        public static List<string> ESP_UserDriveDetails(ref List<UserDrive_T> UserDriveList)
        {
            List<string> err = new List<string>();

            Logger.AddLine("....Waiting a bit for disconnected drives to reconnect", 1);
            System.Threading.Thread.Sleep(RalratoUtils.reconnectWaitTime * 1000);

            try
            {
                Logger.AddLine("....Finding drives", 1);
                ManagementClass mc = new ManagementClass(new ManagementScope(RalratoUtils.cimv2Scope), new ManagementPath("win32_logicaldisk"), null);
                EnumerationOptions en = new EnumerationOptions();
                en.Timeout = new TimeSpan(0, 5, 0);
                ManagementObjectCollection moc = mc.GetInstances(en);
                Logger.AddLine("....Iterating over list of drives", 1);
                foreach (ManagementObject mo in moc)
                {
                    UserDrive_T ud = new UserDrive_T();
                    ud.UserDomain = Logger.CurrentUserDomain;
                    ud.UserName = Logger.CurrentUserName;

                    try
                    {
                        ud.DeviceID = mo["DeviceID"].ToString();
                    }
                    catch (NullReferenceException e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        continue;
                    }
                    catch (Exception e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        continue;
                    }

                    Logger.AddLine("........Drive: " + ud.DeviceID, 1);

                    Logger.AddLine("............Get Compressed", 1);
                    try
                    {
                        ud.Compressed = ((bool)mo["Compressed"]).ToString();
                    }
                    catch (NullReferenceException e)
                    {
                        Logger.AddLine("................Compressed value does not exist on this UserDrive", 1);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    catch (Exception e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }

                    Logger.AddLine("................Value: " + ud.Compressed, 1);

                    Logger.AddLine("............Get Description", 1);
                    try
                    {
                        ud.Description = mo["Description"].ToString();
                    }
                    catch (NullReferenceException e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    catch (Exception e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }

                    Logger.AddLine("................Value: " + ud.Description, 1);

                    Logger.AddLine("............Get DriveType", 1);
                    try
                    {
                        ud.DriveType = RalratoUtils.Win32_LogicalDiskDriveTypes[(UInt32)mo["DriveType"]];
                    }
                    catch (NullReferenceException e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    catch (Exception e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }

                    Logger.AddLine("................Value: " + ud.DriveType, 1);

                    Logger.AddLine("............Get FileSystem", 1);
                    try
                    {
                        ud.FileSystem = mo["FileSystem"].ToString();
                    }
                    catch (NullReferenceException e)
                    {
                        Logger.AddLine("................File System does not exist for this User Drive", 1);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    catch (Exception e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }

                    Logger.AddLine("................Value: " + ud.FileSystem, 1);

                    Logger.AddLine("............Get FreeSpace", 1);
                    try
                    {
                        ud.FreeSpace = (UInt64)mo["FreeSpace"];
                    }
                    catch (NullReferenceException e)
                    {
                        Logger.AddLine("................Free Space does not exist for this User Drive", 1);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    catch (Exception e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }

                    Logger.AddLine("................Value: " + ud.FreeSpace, 1);

                    Logger.AddLine("............Get MediaType", 1);
                    try
                    {
                        ud.MediaType = RalratoUtils.Win32_LogicalDiskMediaTypes[(uint)mo["MediaType"]];
                    }
                    catch (NullReferenceException e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    catch (Exception e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }

                    Logger.AddLine("................Value: " + ud.MediaType, 1);

                    Logger.AddLine("............Get Name", 1);
                    try
                    {
                        ud.Name = mo["Name"].ToString();
                    }
                    catch (NullReferenceException e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    catch (Exception e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }

                    Logger.AddLine("................Value: " + ud.Name, 1);

                    Logger.AddLine("............Get ProviderName", 1);
                    try
                    {
                        ud.ProviderName = mo["ProviderName"].ToString();
                    }
                    catch (NullReferenceException e)
                    {
                        Logger.AddLine("................Provider Name does  not exist for this UserDrive", 1);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    catch (Exception e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }

                    Logger.AddLine("................Value: " + ud.ProviderName, 1);

                    Logger.AddLine("............Get Size", 1);
                    try
                    {
                        ud.Size = (UInt64)mo["Size"];
                    }
                    catch (NullReferenceException e)
                    {
                        Logger.AddLine("................Size does not exist for this User Drive", 1);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    catch (Exception e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }

                    Logger.AddLine("................Value: " + ud.Size, 1);

                    Logger.AddLine("............Get VolumeName", 1);
                    try
                    {
                        ud.VolumeName = mo["VolumeName"].ToString();
                    }
                    catch (NullReferenceException e)
                    {
                        Logger.AddLine("................VolumeName does not exist for this UserDrive", 1);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    catch (Exception e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }

                    Logger.AddLine("................Value: " + ud.VolumeName, 1);

                    Logger.AddLine("............Get VolumeSerialNumber", 1);
                    try
                    {
                        ud.VolumeSerialNumber = mo["VolumeSerialNumber"].ToString();
                    }
                    catch (NullReferenceException e)
                    {
                        Logger.AddLine("................Volume Serial Number does not exist on this UserDrive", 1);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    catch (Exception e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }

                    Logger.AddLine("................Value: " + ud.VolumeSerialNumber, 1);

                    ud.DetectionMethod = 1;

                    ud.EWRLastRunDate = DateTime.Now;
                    ud.__exists = true;
                    UserDriveList.Add(ud);

                    Logger.AddLine();
                }
            }
            catch (NullReferenceException e)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }
            catch (Exception e)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }

            string DeviceID = null;
            bool replace = false;

            try
            {
                Logger.AddLine("....Finding drives using Win32_NetworkConnection", 1);
                ManagementClass mc = new ManagementClass(new ManagementScope(RalratoUtils.cimv2Scope), new ManagementPath("win32_networkconnection"), null);
                EnumerationOptions en = new EnumerationOptions();
                en.Timeout = new TimeSpan(0, 5, 0);
                ManagementObjectCollection moc = mc.GetInstances(en);
                Logger.AddLine("....Iterating over list of drives", 1);
                foreach (ManagementObject mo in moc)
                {
                    try
                    {
                        DeviceID = mo["LocalName"].ToString();

                        replace = false;

                        for (int i = 0; i < UserDriveList.Count; i++)
                        {
                            if (DeviceID == UserDriveList[i].DeviceID)
                            {
                                UserDriveList[i].DetectionMethod |= 2;
                                replace = true;
                                Logger.AddLine(".........LocalName: " + DeviceID, 1);
                                break;
                            }
                        }

                        if (!replace)
                        {
                            UserDrive_T ud = new UserDrive_T();
                            ud.UserDomain = Logger.CurrentUserDomain;
                            ud.UserName = Logger.CurrentUserName;
                            ud.DeviceID = DeviceID;

                            Logger.AddLine("............Get Description", 1);
                            try
                            {
                                ud.Description = mo["Description"].ToString();
                            }
                            catch (NullReferenceException)
                            {
                                Logger.AddLine("................Description value does not exist on this UserDrive", 1);
                            }
                            catch (Exception e)
                            {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            }

                            Logger.AddLine("................Value: " + ud.Description, 1);

                            Logger.AddLine("............Get DriveType", 1);
                            try
                            {
                                ud.DriveType = mo["DisplayType"].ToString();
                            }
                            catch (NullReferenceException)
                            {
                                Logger.AddLine("................DriveType value does not exist on this UserDrive", 1);
                            }
                            catch (Exception e)
                            {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            }

                            Logger.AddLine("................Value: " + ud.DriveType, 1);

                            Logger.AddLine("............Get MediaType", 1);
                            try
                            {
                                ud.MediaType = mo["ResourceType"].ToString();
                            }
                            catch (NullReferenceException)
                            {
                                Logger.AddLine("................MediaType value does not exist on this UserDrive", 1);
                            }
                            catch (Exception e)
                            {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            }

                            Logger.AddLine("................Value: " + ud.MediaType, 1);

                            Logger.AddLine("............Get ProviderName", 1);
                            try
                            {
                                ud.ProviderName = mo["RemotePath"].ToString();
                            }
                            catch (NullReferenceException)
                            {
                                Logger.AddLine("................ProviderName value does not exist on this UserDrive", 1);
                            }
                            catch (Exception e)
                            {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            }

                            Logger.AddLine("................Value: " + ud.ProviderName, 1);

                            Logger.AddLine("............Get VolumeName", 1);
                            try
                            {
                                ud.VolumeName = mo["ConnectionType"].ToString();
                            }
                            catch (NullReferenceException)
                            {
                                Logger.AddLine("................VolumeName value does not exist on this UserDrive", 1);
                            }
                            catch (Exception e)
                            {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            }

                            Logger.AddLine("................Value: " + ud.VolumeName, 1);

                            ud.DetectionMethod |= 2;

                            ud.EWRLastRunDate = DateTime.Now;
                            ud.__exists = true;
                            UserDriveList.Add(ud);

                            Logger.AddLine();
                        }
                    }
                    catch (NullReferenceException e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                    }
                }
            }
            catch (NullReferenceException e)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }
            catch (Exception e)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }

            try
            {
                Logger.AddLine("....Finding drives using Win32_MappedLogicalDisk", 1);
                ManagementClass mc = new ManagementClass(new ManagementScope(RalratoUtils.cimv2Scope), new ManagementPath("win32_MappedLogicalDisk"), null);
                EnumerationOptions en = new EnumerationOptions();
                en.Timeout = new TimeSpan(0, 5, 0);
                ManagementObjectCollection moc = mc.GetInstances(en);
                Logger.AddLine("....Iterating over list of drives", 1);
                foreach (ManagementObject mo in moc)
                {
                    try
                    {
                        DeviceID = mo["DeviceID"].ToString();

                        replace = false;

                        for (int i = 0; i < UserDriveList.Count; i++)
                        {
                            if (DeviceID == UserDriveList[i].DeviceID)
                            {
                                UserDriveList[i].DetectionMethod |= 4;
                                replace = true;
                                Logger.AddLine("..........Device ID: " + DeviceID, 1);
                                break;
                            }
                        }

                        if (!replace)
                        {
                            UserDrive_T ud = new UserDrive_T();
                            ud.UserDomain = Logger.CurrentUserDomain;
                            ud.UserName = Logger.CurrentUserName;
                            ud.DeviceID = DeviceID;

                            Logger.AddLine("............Get Compressed", 1);
                            try
                            {
                                ud.Compressed = ((bool)mo["Compressed"]).ToString();
                            }
                            catch (NullReferenceException)
                            {
                                Logger.AddLine("................Compression value does not exist on this UserDrive", 1);
                            }
                            catch (Exception e)
                            {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            }

                            Logger.AddLine("................Value: " + ud.Compressed, 1);

                            Logger.AddLine("............Set DriveType to Share", 1);
                            ud.DriveType = "Share";

                            Logger.AddLine("............Get FileSystem", 1);
                            try
                            {
                                ud.FileSystem = mo["FileSystem"].ToString();
                            }
                            catch (NullReferenceException)
                            {
                                Logger.AddLine("................FileSystem value does not exist on this UserDrive", 1);
                            }
                            catch (Exception e)
                            {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            }

                            Logger.AddLine("................Value: " + ud.FileSystem, 1);

                            Logger.AddLine("............Get ProviderName", 1);
                            try
                            {
                                ud.ProviderName = mo["ProviderName"].ToString();
                            }
                            catch (NullReferenceException)
                            {
                                Logger.AddLine("................ProviderName value does not exist on this UserDrive", 1);
                            }
                            catch (Exception e)
                            {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            }

                            Logger.AddLine("................Value: " + ud.ProviderName, 1);

                            Logger.AddLine("............Get VolumeName", 1);
                            try
                            {
                                ud.VolumeName = mo["VolumeName"].ToString();
                            }
                            catch (NullReferenceException)
                            {
                                Logger.AddLine("................VolumeName value does not exist on this UserDrive", 1);
                            }
                            catch (Exception e)
                            {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            }

                            Logger.AddLine("................Value: " + ud.VolumeName, 1);

                            Logger.AddLine("............Get FreeSpace", 1);
                            try
                            {
                                ud.FreeSpace = (UInt64)mo["FreeSpace"];
                            }
                            catch (NullReferenceException)
                            {
                                Logger.AddLine("................FreeSpace value does not exist on this UserDrive", 1);
                            }
                            catch (Exception e)
                            {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            }

                            Logger.AddLine("................Value: " + ud.FreeSpace, 1);

                            Logger.AddLine("............Get VolumeSerialNumber", 1);
                            try
                            {
                                ud.VolumeSerialNumber = mo["VolumeSerialNumber"].ToString();
                            }
                            catch (NullReferenceException)
                            {
                                Logger.AddLine("................Volume Serial Number does not exist on this UserDrive", 1);
                            }
                            catch (Exception e)
                            {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            }

                            Logger.AddLine("................Value: " + ud.VolumeSerialNumber, 1);

                            Logger.AddLine("............Get Size", 1);
                            try
                            {
                                ud.Size = (UInt64)mo["Size"];
                            }
                            catch (NullReferenceException)
                            {
                                Logger.AddLine("................Size does not exist for this User Drive", 1);
                            }
                            catch (Exception e)
                            {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            }

                            Logger.AddLine("................Value: " + ud.Size, 1);

                            ud.DetectionMethod |= 4;

                            ud.EWRLastRunDate = DateTime.Now;
                            ud.__exists = true;
                            UserDriveList.Add(ud);

                            Logger.AddLine();
                        }
                    }
                    catch (NullReferenceException e)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                    }
                }
            }
            catch (NullReferenceException e)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }
            catch (Exception e)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }

            Logger.AddLine("....Finding drives in HKey_CurrentUser", 1);
            try
            {
                string[] netshares = Registry.CurrentUser.OpenSubKey("Network")?.GetSubKeyNames() ?? new string[0];
                foreach (string drive in netshares)
                {
                    DeviceID = drive.ToUpper() + ":";

                    replace = false;

                    for (int i = 0; i < UserDriveList.Count; i++)
                    {
                        if (DeviceID == UserDriveList[i].DeviceID)
                        {
                            UserDriveList[i].DetectionMethod |= 8;
                            replace = true;
                            Logger.AddLine(".........NetworkName: " + DeviceID, 1);
                            break;
                        }
                    }

                    if (!replace)
                    {
                        UserDrive_T ud = new UserDrive_T();
                        ud.UserDomain = Logger.CurrentUserDomain;
                        ud.UserName = Logger.CurrentUserName;
                        ud.DeviceID = DeviceID;
                        ud.Name = DeviceID;

                        Logger.AddLine(".........Found: " + DeviceID, 1);

                        Logger.AddLine("............Set DriveType to Drive Redirection", 1);
                        ud.DriveType = "Drive Redirection";
                        ud.Compressed = "n/a";
                        ud.Description = "n/a";
                        ud.FileSystem = "n/a";
                        ud.FreeSpace = 0;
                        ud.MediaType = "n/a";
                        ud.Size = 0;
                        ud.VolumeName = "n/a";
                        ud.VolumeSerialNumber = "n/a";

                        RegistryKey rk = Registry.CurrentUser.OpenSubKey("Network\\" + drive, true);
                        try
                        {
                            string prov = rk.GetValue("RemotePath").ToString();
                            ud.ProviderName = prov;
                            Logger.AddLine("......ProviderName: " + prov, 1);
                        }
                        catch (Exception)
                        {
                            Logger.AddLine("Unable to find ProviderName", 1);
                        }

                        ud.DetectionMethod = 8;
                        ud.EWRLastRunDate = DateTime.Now;
                        ud.__exists = true;
                        UserDriveList.Add(ud);

                        Logger.AddLine();
                    }
                }
            }
            catch (Exception e)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }

            return err;
        }
        
        private static CimType GetCimType(Type t)
        {
            if (t == typeof(Boolean) || t == typeof(Boolean[]))
            {
                return CimType.Boolean;
            }
            if (t == typeof(Char) || t == typeof(Char[]))
            {
                return CimType.Char16;
            }
            if (t == typeof(DateTime) || t == typeof(DateTime[]))
            {
                return CimType.DateTime;
            }
            if (t == typeof(object) || t == typeof(object[]))
            {
                return CimType.Object;
            }
            if (t == typeof(Single) || t == typeof(Single[]))
            {
                return CimType.Real32;
            }
            if (t == typeof(Double) || t == typeof(Double[]))
            {
                return CimType.Real64;
            }
            if (t == typeof(Int16) || t == typeof(Int16[]))
            {
                return CimType.SInt16;
            }
            if (t == typeof(Int32) || t == typeof(Int32[]))
            {
                return CimType.SInt32;
            }
            if (t == typeof(Int64) || t == typeof(Int64[]))
            {
                return CimType.SInt64;
            }
            if (t == typeof(SByte) || t == typeof(SByte[]))
            {
                return CimType.SInt8;
            }
            if (t == typeof(String) || t == typeof(String[]))
            {
                return CimType.String;
            }
            if (t == typeof(UInt16) || t == typeof(UInt16[]))
            {
                return CimType.UInt16;
            }
            if (t == typeof(UInt32) || t == typeof(UInt32[]))
            {
                return CimType.UInt32;
            }
            if (t == typeof(UInt64) || t == typeof(UInt64[]))
            {
                return CimType.UInt64;
            }
            if (t == typeof(Byte) || t == typeof(Byte[]))
            {
                return CimType.UInt8;
            }
            return CimType.None;
        }
    }
}
