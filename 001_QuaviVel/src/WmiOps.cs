/*
 * Static helpers that drive WMI through System.Management. They create, test and delete namespaces
 * and classes, clear or remove class properties, delete instances, and rewrite a namespace's
 * security descriptor through the __SystemSecurity GetSD and SetSD methods with two Advapi32
 * conversions between binary and SDDL string form. They also build a WMI datetime string and
 * translate between account names and SIDs. Most methods log failures through Logger and return
 * false, null or their input. UninstallNamespace, GetUserFromSID and the two conversion helpers
 * let exceptions reach the caller.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.DirectoryServices;
using System.DirectoryServices.AccountManagement;
using System.Management;
using System.Runtime.InteropServices;
using System.Security.Principal;
using System.Reflection;
using System.Security.AccessControl;

namespace QuaviVel
{
    internal class WmiOps
    {
        /// <summary>
        /// Bit flags combined with OR; ConvertSDtoStringSD requests owner, group, DACL and SACL
        /// together (0x1 | 0x2 | 0x4 | 0x8 = 0xF).
        /// </summary>
        enum SecurityInformation : uint
        {
            OWNER_SECURITY_INFORMATION = 0x00000001,
            GROUP_SECURITY_INFORMATION = 0x00000002,
            DACL_SECURITY_INFORMATION = 0x00000004,
            SACL_SECURITY_INFORMATION = 0x00000008,
            PROTECTED_DACL_SECURITY_INFORMATION = 0x80000000,
            PROTECTED_SACL_SECURITY_INFORMATION = 0x40000000,
            UNPROTECTED_DACL_SECURITY_INFORMATION = 0x20000000,
            UNPROTECTED_SACL_SECURITY_INFORMATION = 0x10000000,

        }

        /// <summary>
        /// On success the OS allocates the returned string, and the caller must release it. On
        /// Windows Marshal.FreeHGlobal calls LocalFree, so the finally block in
        /// SetWmiNamespaceSecurityPermissions can free it. CharSet.Auto picks the wide-character
        /// entry point, which is why Marshal.PtrToStringAuto reads the result correctly.
        /// </summary>
        [DllImport("Advapi32.dll", SetLastError = true, CharSet = CharSet.Auto)]
        static extern bool ConvertSecurityDescriptorToStringSecurityDescriptor(
            [In] byte[] SecurityDescriptor,
            [In] int RequestedStringSDRevision,
            [In] SecurityInformation SecurityInformation,
            out IntPtr StringSecurityDescriptor,
            out int StringSecurityDescriptorLen);

        /// <summary>
        /// Produces a self-relative binary descriptor in OS-allocated memory; the caller copies it
        /// into a managed array and frees the pointer.
        /// </summary>
        [DllImport("Advapi32.dll", SetLastError = true, CharSet = CharSet.Auto)]
        static extern bool ConvertStringSecurityDescriptorToSecurityDescriptor(
          [In] string StringSecurityDescriptor,
          [In] uint StringSDRevision,
          out IntPtr SecurityDescriptor,
          out int SecurityDescriptorSize);


        /// <summary>
        /// Instantiates the __namespace system class under scope and writes an instance whose Name
        /// is nsName. If GetWmiClass fails it returns null, CreateInstance then throws inside the
        /// try, and the method returns false.
        /// </summary>
        public static bool CreateWmiNamespace(string scope, string nsName)
        {
            Logger.AddLine("Creating WMI Namespace '" + scope + "\\" + nsName + "'.");

            try
            {
                ManagementClass nsClass = GetWmiClass(scope, "__namespace");
                ManagementObject newNS = nsClass.CreateInstance();
                newNS["Name"] = nsName;
                newNS.Put();

            }
            catch (Exception ex)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 3);
                return false;
            }

            Logger.AddVLine("Namespace '" + scope + "\\" + nsName + "' has been successfully created in WMI repository.");

            return true;
        }

        /// <summary>
        /// Deletes every __namespace instance whose Name equals nsName by exact, case-sensitive
        /// comparison. It returns true even when no instance matched.
        /// </summary>
        public static bool DeleteWmiNamespace(string scope, string nsName)
        {
            Logger.AddLine("Deleting WMI Namespace '" + scope + "\\" + nsName + "'.");

            try
            {
                ManagementClass nsClass = GetWmiClass(scope, "__namespace");
                foreach (ManagementObject instance in nsClass.GetInstances())
                    if (instance["Name"].ToString() == nsName)
                        instance.Delete();

            }
            catch (Exception ex)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name  + ": " + ex.Message, 3);
                return false;
            }

            Logger.AddVLine("Namespace '" + scope + "\\" + nsName + "' has been successfully deleted from WMI repository.");

            return true;
        }

        /// <summary>
        /// Returns true at the first exact name match. An error is logged and also gives false, so
        /// false means either absent or could not be checked.
        /// </summary>
        public static bool WmiNamespaceExists(string scope, string nsName)
        {

            try
            {
                ManagementClass nsClass = GetWmiClass(scope, "__namespace");
                foreach (ManagementObject instance in nsClass.GetInstances())
                    if (instance["Name"].ToString() == nsName)
                    {
                        Logger.AddLine("WMI Namespace '" + scope + "\\" + nsName + "' exists.");
                        return true;
                    }
            }
            catch (Exception ex)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 3);

            }

            return false;
        }

        /// <summary>
        /// Read access here only means that connecting to the scope succeeds; failures log at level
        /// 2 rather than 3.
        /// </summary>
        public static bool WmiNamespaceReadAccess(string scope)
        {

            try
            {
                ManagementScope mScope = new ManagementScope(scope);
                mScope.Connect();

            }
            catch (Exception ex)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 2);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Probes write access by writing a class named EWRP_WRITE_TEST into the scope and deleting
        /// it again. If Put succeeds but Delete throws, the test class stays behind and false is
        /// returned.
        /// </summary>
        public static bool WmiNamespaceWriteAccess(string scope)
        {

            try
            {
                ManagementPath mPath = new ManagementPath();
                ManagementScope mScope = new ManagementScope(scope);
                ObjectGetOptions ogo = new ObjectGetOptions();

                ManagementClass mc = new ManagementClass(mScope, mPath, ogo);
                mc["__Class"] = "EWRP_WRITE_TEST";
                mc.Put();
                mc.Delete();

            }
            catch (Exception ex)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 2);
                return false;
            }

            return true;
        }

        public static bool WmiNamespaceFullAccess(string scope)
        {
            // && short-circuits, so the write probe is skipped when the connection already fails.
            return WmiNamespaceReadAccess(scope) && WmiNamespaceWriteAccess(scope);
        }

        /// <summary>
        /// Replaces a namespace's security descriptor with a fixed base DACL plus one allow ACE per
        /// SID in groupSIDs, calling SetSD once per SID with the accumulated text. For SIDs [A, B],
        /// the first SetSD sends base+A and the second sends base+A+B. An empty array calls SetSD
        /// zero times, leaving the namespace untouched. The method returns true on every path, so
        /// callers learn of failures only from the log.
        /// </summary>
        public static bool SetWmiNamespaceSecurityPermissions(string scope, string[] groupSIDs)
        {
            // Pointers start at IntPtr.Zero so the finally block frees only buffers that a
            // conversion actually allocated.
            IntPtr pSD = IntPtr.Zero;
            IntPtr newStringSDPtr = IntPtr.Zero;
            int sdLength = 0;
            int newSDLength = 0;

            Logger.AddLine("Updating '" + scope + "' WMI Namespace Security Permissions.");
            try //<- try/finally block to free strings converted between pointers.
            {
                ManagementClass sysSec = new ManagementClass(scope + ":__SystemSecurity");
                ManagementBaseObject invmbo = sysSec.InvokeMethod("GetSD", null, null);
                // A nonzero GetSD result is only logged; execution continues and the SD cast below
                // throws into the outer catch if no descriptor came back.
                if ((uint)invmbo["ReturnValue"] != 0)
                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": GetSD returned an error: " + invmbo["ReturnValue"], 3);

                // The descriptor must still convert successfully here, or the exception skips
                // every SetSD.
                ConvertSDtoStringSD((byte[])invmbo["SD"], out pSD, out sdLength);

                string newStringSD = Marshal.PtrToStringAuto(pSD);

                // Fixed SDDL text sets owner and group to BA (Builtin Administrators) and grants
                // ACEs to BA, NS, LS and AU. The GetSD result read above does not contribute to
                // what is written.
                newStringSD = "O:BAG:BAD:(A;CIID;CCDCLCSWRPWPRCWD;;;BA)(A;CIID;CCDCRP;;;NS)(A;CIID;CCDCRP;;;LS)(A;CIID;CCDCRP;;;AU)";

                foreach (string s in groupSIDs)
                {
                    try
                    {
                        // GetUserFromSID throws for a malformed or untranslatable SID. The append
                        // below is then skipped, but the SetSD step still runs with the previous
                        // text.
                        Logger.AddLine("....Setting security permissions for " + GetUserFromSID(s));
                        // CI (container inherit) lets the ACE flow down to child namespaces.
                        newStringSD += "(A;CI;CCDCLCSWRP;;;" + s + ")"; //Base
                    }
                    catch (Exception ex)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 3);
                    }

                    try
                    {
                        // The whole cumulative string is converted on each pass, not just the new
                        // ACE.
                        ConvertStringSDtoSD(newStringSD, out newStringSDPtr, out newSDLength); // convert back to byte array
                        byte[] newByteSD = new byte[newSDLength];
                        Marshal.Copy(newStringSDPtr, newByteSD, 0, newSDLength);
                        // Each pass makes a new descriptor, so this one is released here.
                        Marshal.FreeHGlobal(newStringSDPtr);
                        // Resetting to Zero keeps the finally block from freeing this buffer a
                        // second time.
                        newStringSDPtr = IntPtr.Zero;

                        //get the input parameters for the method
                        ManagementBaseObject inParams = sysSec.GetMethodParameters("SetSD");

                        //set the input parameter values
                        inParams["SD"] = newByteSD;

                        // SetSD replaces the namespace's entire descriptor rather than merging
                        // with it, which is why the full string is resent each pass.
                        invmbo = sysSec.InvokeMethod("SetSD", inParams, null);
                        if ((uint)invmbo["ReturnValue"] != 0)
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": GetSD returned an error: " + invmbo["ReturnValue"], 3);

                    }
                    catch (Exception ex)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 3);
                    }
                }
            }
            catch (Exception ceEx)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ceEx.Message, 3);
            }
            finally
            {
                // Non-zero here only when an exception struck between conversion and the in-loop
                // free, such as in Marshal.Copy.
                if (newStringSDPtr != IntPtr.Zero)
                {
                    Marshal.FreeHGlobal(newStringSDPtr);
                    newStringSDPtr = IntPtr.Zero;
                }
                if (pSD != IntPtr.Zero)
                {
                    Marshal.FreeHGlobal(pSD);
                    pSD = IntPtr.Zero;
                }
            }

            return true;
        }

        /// <summary>
        /// Removes the root\Ralrato namespace. Nothing here is caught, so a failure reaches the
        /// caller.
        /// </summary>
        public static void UninstallNamespace()
        {
            // Scope is fixed to root, so only a direct child named exactly Ralrato
            // (case-sensitive) is matched.
            ManagementPath mPath = new ManagementPath("__namespace");
            ManagementScope mScope = new ManagementScope("root");
            ObjectGetOptions ogo = new ObjectGetOptions();
            ManagementClass nsClass = new ManagementClass(mScope, mPath, ogo);

            foreach (ManagementObject mo in nsClass.GetInstances())
                if (mo["Name"].ToString() == "Ralrato")
                {
                    mo.Delete();
                    Logger.AddLine("Deleting WMI Namespace");
                }

        }

        /// <summary>
        /// An empty ManagementPath plus a __class value defines a new class rather than binding to
        /// an existing one, and Put writes that definition into the scope. Only ManagementException
        /// is caught; any other exception type propagates to the caller.
        /// </summary>
        public static bool CreateWmiClass(string scope, string path)
        {
            Logger.AddLine("Creating WMI Class '" + scope + ":" + path + "'.");

            try
            {
                ManagementPath mPath = new ManagementPath();
                ManagementScope mScope = new ManagementScope(scope);
                ObjectGetOptions ogo = new ObjectGetOptions();

                ManagementClass NewClass = new ManagementClass(mScope, mPath, ogo);
                NewClass["__class"] = path;

                NewClass.Put();
            }
            catch (ManagementException me)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + me.Message, 3);
                return false;
            }

            Logger.AddVLine("Management class '" + scope + ":" + path + "' has been successfully created in WMI repository.");

            return true;
        }

        /// <summary>
        /// Binds to the named class and deletes its definition. A missing class surfaces as a
        /// ManagementException and gives false.
        /// </summary>
        public static bool DeleteWmiClass(string scope, string path)
        {
            Logger.AddLine("Deleting WMI Class '" + scope + ":" + path + "'.");

            try
            {
                ManagementPath mPath = new ManagementPath(path);
                ManagementScope mScope = new ManagementScope(scope);
                ObjectGetOptions ogo = new ObjectGetOptions();
                ManagementClass mc = new ManagementClass(mScope, mPath, ogo);

                mc.Delete();
            }
            catch (ManagementException me)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + me.Message, 3);
                return false;
            }

            Logger.AddVLine("Management class '" + scope + ":" + path + "' has been successfully deleted.");

            return true;
        }

        /// <summary>
        /// The meta_class query enumerates every class definition in the scope, then compares
        /// __class by exact, case-sensitive equality. Query errors are logged and give false.
        /// </summary>
        public static bool WmiClassExists(string scope, string path)
        {

            try
            {

                ManagementObjectSearcher mosearcher = new ManagementObjectSearcher(new ManagementScope(scope), new WqlObjectQuery("select * from meta_class"));
                ManagementObjectCollection moCol = mosearcher.Get();
                foreach (ManagementClass mc in moCol)
                    if (mc["__class"].ToString() == path)
                    {
                        Logger.AddLine("WMI Class '" + mc.Path.ToString() + "' exists.");
                        return true;
                    }
            }
            catch (Exception ex)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 3);
            }

            return false;
        }

        /// <summary>
        /// The explicit Get forces binding now. A missing class or unreachable scope therefore
        /// yields null here instead of an object that fails on first use.
        /// </summary>
        public static ManagementClass GetWmiClass(string scope, string path)
        {
            ManagementClass mc = null;
            try
            {
                ManagementScope mScope = new ManagementScope(scope);
                ManagementPath mPath = new ManagementPath(path);
                ObjectGetOptions ogo = new ObjectGetOptions();
                mc = new ManagementClass(mScope, mPath, ogo);
                mc.Get();

            }
            catch (Exception ex)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 3);
                return null;
            }
            return mc;
        }


        /// <summary>
        /// Sets every property value on the class definition to null and saves it with Put; the
        /// properties themselves remain. A null argument logs a level-2 warning and returns false.
        /// </summary>
        public static bool ClearWmiProperties(ManagementClass mc)
        {

            if (mc != null)
            {
                try
                {
                    Logger.AddLine("Clearing '" + mc.Path.ToString() + "' WMI Class Properties.");

                    foreach (PropertyData p in mc.Properties)
                        p.Value = null;
                    mc.Put();
                }
                catch (Exception ex)
                {
                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 3);
                    return false;
                }
                Logger.AddVLine("Successfully Cleared '" + mc.Path.ToString() + "' WMI Class Properties.");

                return true;
            }
            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": Attempted to modify null WMI class.", 2);

            return false;
        }

        /// <summary>
        /// Removes every property from the class definition and saves it, unlike
        /// ClearWmiProperties, which keeps them with null values.
        /// </summary>
        public static bool RemoveWmiProperties(ManagementClass mc)
        {

            if (mc != null)
            {
                try
                {
                    Logger.AddLine("Clearing '" + mc.Path.ToString() + "' WMI Class Properties.");


                    // Names are collected first because removing from mc.Properties while
                    // enumerating it would invalidate the enumeration.
                    List<string> PropNameList = new List<string>();

                    foreach (PropertyData p in mc.Properties)
                        PropNameList.Add(p.Name);

                    foreach (string s in PropNameList)
                        mc.Properties.Remove(s);

                    mc.Put();
                }
                catch (Exception ex)
                {
                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 3);
                    return false;
                }
                Logger.AddVLine("Successfully Cleared '" + mc.Path.ToString() + "' WMI Class Properties.");

                return true;
            }
            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": Attempted to modify null WMI class.", 2);

            return false;
        }

        /// <summary>
        /// Deletes each instance one by one, then saves the class. A failure partway leaves the
        /// instances already deleted gone and returns false.
        /// </summary>
        public static bool DeleteWmiInstances(ManagementClass mc)
        {

            if (mc != null)
            {
                try
                {
                    Logger.AddLine("Deleting '" + mc.Path.ToString() + "' WMI Class Instances.");

                    foreach (ManagementObject mo in mc.GetInstances())
                        mo.Delete();

                    mc.Put();
                }
                catch (Exception ex)
                {
                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 3);
                    return false;
                }
                Logger.AddVLine("Successfully Deleted '" + mc.Path.ToString() + "' WMI Class Instances.");

                return true;
            }
            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": Attempted to modify null WMI class.", 2);

            return false;
        }

        /// <summary>
        /// Deletes each instance whose named properties all equal the given values, compared as
        /// strings, so an int 5 matches "5". Only min(names, values) pairs are compared; with 3
        /// names and 2 values only the first two count, and with 0 pairs nothing is deleted because
        /// match stays false. A null array throws before the try and reaches the caller.
        /// </summary>
        public static void DeleteWmiInstancesWithMatchingProperties(ManagementClass mc, string[] propertyNames, Object[] propertyValues)
        {
            int i;
            int count = propertyValues.Length < propertyNames.Length ? propertyValues.Length : propertyNames.Length;
            try
            {
                bool match;
                foreach (ManagementObject mo in mc.GetInstances())
                {
                    match = false;
                    for (i = 0; i < count; i++)
                    {
                        match = true;
                        try
                        {
                            if (mo[propertyNames[i]].ToString() != propertyValues[i].ToString())
                            { match = false; break; }
                        }
                        catch (Exception)
                        {
                            // A missing property or a null value, whose ToString throws, counts as
                            // a mismatch.
                            match = false;
                            break;
                        }

                    }
                    if (match) mo.Delete();
                }
            }
            catch (Exception ex)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 2);
            }
        }


        /// <summary>
        /// Builds a WMI (CIM) datetime string in the form yyyymmddHHMMSS.mmmmmm followed by a sign
        /// and three-digit UTC offset in minutes. Microseconds are always written as zeros. On
        /// failure the initial fallback text is returned, and it is not in that format.
        /// </summary>
        public static string CreateWMIDate(DateTime date)
        {
            string wmiDateString = "Jan. 1, 1980";
            Logger.AddVLine("Creating WMI date");

            try
            {
                TimeZone curTimeZone = TimeZone.CurrentTimeZone;
                // The round-trip through default ToString and Convert.ToDateTime uses the current
                // culture and drops fractional seconds.
                DateTime dateTime = Convert.ToDateTime(date.ToString());
                // The offset comes from the local time zone for this moment regardless of the
                // DateTime's Kind.
                TimeSpan offset = curTimeZone.GetUtcOffset(dateTime);


                double min = offset.TotalMinutes;
                string offsetMin = min.ToString();
                Logger.AddVLine("WMI date offset" + offsetMin);
                // The "000" format pads to three digits: -300 minutes gives "-300", +60 gives
                // "+060" and 0 gives "+000".
                offsetMin = (min < 0 ? "-" : "+") + Math.Abs(min).ToString("000");

                int year = dateTime.Year;
                string month = dateTime.Month.ToString();
                Logger.AddVLine("WMI Month" + month);
                // Single-digit parts get a leading zero: month 7 becomes "07" and hour 9 becomes
                // "09".
                if (month.Length == 1) month = "0" + month;

                string day = dateTime.Day.ToString();
                if (day.Length == 1) day = "0" + day;

                string hour = dateTime.Hour.ToString();
                if (hour.Length == 1) hour = "0" + hour;

                string minute = dateTime.Minute.ToString();
                if (minute.Length == 1) minute = "0" + minute;

                string second = dateTime.Second.ToString();
                if (second.Length == 1) second = "0" + second;

                wmiDateString = year.ToString() +
                    month +
                    day + hour + minute + second + ".000000" + offsetMin;
            }
            catch (Exception ex)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 3);
            }
            return wmiDateString;
        }


        /// <summary>
        /// Resolves a name to a SID string by one of three routes chosen by the input's form. Any
        /// failure returns the input unchanged, so callers cannot tell an unresolved name from a
        /// result except by its form. A null input throws on Split, is logged, and null is
        /// returned.
        /// </summary>
        public static string GetSIDFromUser(string user)
        {
            try
            {
                if (user.Split('\\').Length > 1 || user.Split('/').Length > 1)
                {
                    try
                    {
                        using (DirectoryEntry gpe = new DirectoryEntry("WinNT://" + user.Replace('\\', '/')))
                        {
                            // objectSid holds the binary SID; offset 0 reads it from the start of
                            // the array.
                            SecurityIdentifier sid = new SecurityIdentifier((byte[])gpe.Properties["objectSid"][0], 0);
                            return sid.Value;
                        }
                    }
                    catch (Exception ex)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 3);
                        return user;
                    }
                }
                else if (RalratoUtils.SIDStrings.ContainsKey(user.ToLower()))
                    return RalratoUtils.SIDStrings[user.ToLower()];
                else
                {
                    UserPrincipal up;
                    // The domain is tried before the local machine, so a name present in both
                    // resolves to the domain account. Outside a domain the domain context throws,
                    // and the local machine is still tried.
                    try
                    {
                        using (PrincipalContext domain = new PrincipalContext(ContextType.Domain))
                        using (up = UserPrincipal.FindByIdentity(domain, user))
                            if (up != null)
                                return up.Sid.ToString();
                    }
                    catch (Exception ex)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 3);
                    }
                    // Reached when the domain search found nothing or threw; exceptions here go to
                    // the outer catch.
                    using (PrincipalContext machine = new PrincipalContext(ContextType.Machine))
                    using (up = UserPrincipal.FindByIdentity(machine, user))
                        if (up != null)
                            return up.Sid.ToString();
                }

            }
            catch (System.Exception ex)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + ex.Message, 3);
            }


            return user;
        }

        /// <summary>
        /// True only when the name translates to a SID; any translation failure gives false.
        /// </summary>
        public static bool IsUserName(string userName)
        {
            try
            {
                NTAccount nt = new NTAccount(userName);
                nt.Translate(typeof(SecurityIdentifier));
            }
            catch (System.Exception)
            {
                return false;
            }
            return true;
        }

        public static string GetUserFromSID(string sid)
        {
            // The SecurityIdentifier constructor throws on a malformed SID string, and nothing
            // here catches it.
            return GetUserFromSID(new SecurityIdentifier(sid));
        }

        public static string GetUserFromSID(SecurityIdentifier sid)
        {
            string user = null;

            try
            {
                // Translate throws when the SID maps to no account, and the catch rethrows it.
                // SetWmiNamespaceSecurityPermissions relies on that throw to skip the ACE.
                user = sid.Translate(typeof(NTAccount)).Value;
            }
            catch (Exception ex)
            {

                throw ex;
            }
            return user;
        }

        public static void ConvertSDtoStringSD(byte[] securityDescriptor, out IntPtr stringSecurityDescriptorPtr, out int stringSecurityDescriptorSize)
        {
            // Revision 1 is the only SDDL revision. On failure the Win32 last error is wrapped in
            // a Win32Exception and thrown.
            if (!ConvertSecurityDescriptorToStringSecurityDescriptor(securityDescriptor,
                    1, SecurityInformation.DACL_SECURITY_INFORMATION | SecurityInformation.GROUP_SECURITY_INFORMATION | SecurityInformation.SACL_SECURITY_INFORMATION | SecurityInformation.OWNER_SECURITY_INFORMATION,
                    out stringSecurityDescriptorPtr,
                    out stringSecurityDescriptorSize))
            {
                Console.WriteLine("Fail to convert SD to string SD:");
                throw new Win32Exception(Marshal.GetLastWin32Error());
            }
        }

        public static void ConvertStringSDtoSD(string stringSecurityDescriptor, out IntPtr securityDescriptorPtr, out int securityDescriptorSize)
        {
            // The out pointer is OS-allocated; the caller must copy securityDescriptorSize bytes
            // and then free it.
            if (!ConvertStringSecurityDescriptorToSecurityDescriptor(stringSecurityDescriptor,
                    1,
                    out securityDescriptorPtr,
                    out securityDescriptorSize))
            {
                Console.WriteLine("Fail to convert string SD to SD:");
                throw new Win32Exception(Marshal.GetLastWin32Error());
            }
        }
    }
}
