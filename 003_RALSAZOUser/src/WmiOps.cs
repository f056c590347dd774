/*
 * Wraps System.Management calls for WMI namespaces, classes, instances and namespace security. It
 * also converts between account names and SIDs, and builds DMTF-style date strings. Most methods
 * log what they attempt through Logger, catch their own errors, log them and return false, null or
 * the input instead of throwing; GetUserFromSID and the two descriptor converters throw instead.
 * GetWmiClass binds classes for the other methods; the namespace methods use it with the
 * __namespace system class, whose instances are the child namespaces of a scope. Security changes
 * go through the GetSD and SetSD methods of __SystemSecurity, with the Advapi32 converters turning
 * binary descriptors into SDDL text and back.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel;
using System.Management;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.DirectoryServices;
using System.DirectoryServices.AccountManagement;
using System.Security.Principal;


namespace RALSAZO_User
{
    class WmiOps
    {
        /// <summary>
        /// Bit flags for the SECURITY_INFORMATION argument. ConvertSDtoStringSD combines the owner,
        /// group, DACL and SACL bits.
        /// </summary>
        [Flags]
        private enum SecurityInformation : uint
        {
            OWNER_SECURITY_INFORMATION = 0x00000001,
            GROUP_SECURITY_INFORMATION = 0x00000002,
            DACL_SECURITY_INFORMATION = 0x00000004,
            SACL_SECURITY_INFORMATION = 0x00000008,
            PROTECTED_DACL_SECURITY_INFORMATION = 0x80000000,
            PROTECTED_SACL_SECURITY_INFORMATION = 0x40000000,
            UNPROTECTED_DACL_SECURITY_INFORMATION = 0x20000000,
            UNPROTECTED_SACL_SECURITY_INFORMATION = 0x10000000
        }
        
        /// <summary>
        /// Both imports set SetLastError so that the wrappers can report Marshal.GetLastWin32Error.
        /// The buffers they return through the out pointer are freed by
        /// SetWmiNamespaceSecurityPermissions.
        /// </summary>
        [DllImport("Advapi32.dll", SetLastError = true, EntryPoint = "ConvertSecurityDescriptorToStringSecurityDescriptor", CharSet = CharSet.Auto)]
        private static extern bool ConvertSecurityDescriptorToStringSecurityDescriptor([In] byte[] SecurityDescriptor, [In] int RequestedStringSDRevision, [In] SecurityInformation SecurityInformation, out IntPtr StringSecurityDescriptor, out int StringSecurityDescriptorLen);

        [DllImport("Advapi32.dll", SetLastError = true, EntryPoint = "ConvertStringSecurityDescriptorToSecurityDescriptor", CharSet = CharSet.Auto)]
        private static extern bool ConvertStringSecurityDescriptorToSecurityDescriptor([In] string StringSecurityDescriptor, [In] uint StringSDRevision, out IntPtr SecurityDescriptor, out int SecurityDescriptorSize);

        /// <summary>
        /// Creates the namespace as a new __namespace instance under scope with Name set. If
        /// GetWmiClass returns null, CreateInstance throws into the catch and the method returns
        /// false.
        /// </summary>
        public static bool CreateWmiNamespace(string scope, string nsName)
        {
            Logger.AddLine("Creating WMI Namespace '" + scope + @"\" + nsName + "'.", 1);
            try
            {
                ManagementObject objNamespace = GetWmiClass(scope, "__namespace").CreateInstance();
                objNamespace["Name"] = nsName;
                objNamespace.Put();
            }

            catch (Exception err)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + err.Message, 3);
                return false;
            }
            Logger.AddVLine("Namespace '" + scope + @"\" + nsName + "' has been successfully created in WMI repository.", 1);
            return true;
        }


        /// <summary>
        /// Deletes every child namespace whose Name equals nsName exactly. Finding none still
        /// returns true.
        /// </summary>
        public static bool DeleteWmiNamespace(string scope, string nsName)
        {
            Logger.AddLine("Deleting WMI Namespace '" + scope + @"\" + nsName + "'.", 1);
            try
            {
                foreach (ManagementObject ns in GetWmiClass(scope, "__namespace").GetInstances())
                {
                    if (ns["Name"].ToString() == nsName)
                    {
                        ns.Delete();
                    }
                }
            }
            catch (Exception err)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + err.Message, 3);
                return false;
            }
            Logger.AddVLine("Namespace '" + scope + @"\" + nsName + "' has been successfully deleted from WMI repository.", 1);
            return true;
        }


        /// <summary>
        /// Tests if a WMI Namespace exists given the namespace "scope" and namespace "name"
        /// </summary>
        /// <param name="scope">the scope path of the namespace, seperataed by "\"</param>
        /// <param name="nsName">nsName: The name of the namespace</param>
        /// <returns>boolean: True if namespace exists, false if not</returns> 
        public static bool WmiNamespaceExists(string scope, string nsName)
        {
            try
            {
                foreach (ManagementObject ns in GetWmiClass(scope, "__namespace").GetInstances())
                {
                    // The comparison is ordinal and case-sensitive, so a name that differs only in
                    // case counts as absent. Any error also gives false.
                    if (ns["Name"].ToString() == nsName)
                    {
                        Logger.AddLine("WMI Namespace '" + scope + @"\" + nsName + "' exists.", 1);
                        return true;
                    }
                }
            }
            catch (Exception err)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + err.Message, 3);
            }
            return false;
        }


        /// <summary>
        /// Tests read access to a WMI namespace given the namespace "scope"
        /// </summary>
        /// <param name="scope">the scope path of the namespace, seperataed by "\"</param>
        /// <returns>bool:True if user can connect to the namespace, false if not</returns>
        public static bool WmiNamespaceReadAccess(string scope)
        {
            try
            {
                // Connect fails when the scope is missing or cannot be opened; either way a
                // warning is logged and the result is false.
                ManagementScope ms = new ManagementScope(scope);
                ms.Connect();
            }
            catch (Exception err)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + err.Message, 2);
                return false;
            }
            return true;
        }


        /// <summary>
        /// Tests write access to a WMI namespace given the namespace "scope"
        /// </summary>
        /// <param name="scope">the scope path of the namespace, seperataed by "\"</param>
        /// <returns>bool:True if user has write access, false if no write access</returns>
        public static bool WmiNamespaceWriteAccess(string scope)
        {
            try
            {
                // An unnamed class with an empty path is given a class name, saved and removed
                // again; a successful Put shows write access. If only the Delete fails, the test
                // class remains and the result is still false.
                ManagementClass objTest = new ManagementClass(new ManagementScope(scope), new ManagementPath(String.Empty), null);

                objTest["__Class"] = "EWRP_WRITE_TEST";
                objTest.Put();

                objTest.Delete();
            }
            catch (Exception err)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + err.Message, 2);
                return false;
            }
            return true;
        }


        /// <summary>
        /// Short-circuits, so the write test runs only when the read test passes.
        /// </summary>
        public static bool WmiNamespaceFullAccess(string scope)
        {
            return (WmiNamespaceReadAccess(scope) && WmiNamespaceWriteAccess(scope));
        }


        /// <summary>
        /// Returns false when the descriptor cannot be read or a SID cannot be translated; a SID
        /// whose new descriptor fails is only logged.
        /// </summary>
        public static bool SetWmiNamespaceSecurityPermissions(string scope, string[] groupSIDs)
        {
            // Both pointers start at zero, so finally frees only buffers that were actually
            // allocated.
            IntPtr pSD = IntPtr.Zero;
            IntPtr pSecurity = IntPtr.Zero;
            int bufferSize = 0;
            int iBufferSize = 0;
            Logger.AddLine("Updating '" + scope + "' WMI Namespace Security Permissions.", 1);

            try
            {
                ManagementClass sysSec = new ManagementClass(scope + ":__SystemSecurity");
                // GetSD takes no input. A nonzero ReturnValue is logged, and the method still goes
                // on to read SD.
                ManagementBaseObject objOutParams = sysSec.InvokeMethod("GetSD", null, null);

                if ((uint)objOutParams["ReturnValue"] != 0)
                {
                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": GetSD returned an error: " + objOutParams["ReturnValue"], 3);
                }

                // pSD receives the current descriptor as SDDL text and is freed in finally.
                ConvertSDtoStringSD((byte[])objOutParams["SD"], out pSD, out bufferSize);

                string sSD = Marshal.PtrToStringAuto(pSD);
                // Each SID's ACE is appended to this fixed SDDL string, so the descriptor written
                // is this string plus the added ACEs.
                sSD = @"O:BAG:BAD:(A;CIID;CCDCLCSWRPWPRCWD;;;BA)(A;CIID;CCDCRP;;;NS)(A;CIID;CCDCRP;;;LS)(A;CIID;CCDCRP;;;AU)";

                foreach (string sid in groupSIDs)
                {
                    // Keeps the string from before this SID's ACE, so an exception in this step
                    // can roll back to it. A nonzero SetSD ReturnValue is only logged, and the ACE
                    // stays.
                    string sSDCopy = sSD;
                    Logger.AddLine("....Setting security permissions for " + GetUserFromSID(sid), 1);
                    // Appends one allow ACE with container inherit for the SID. For example, two
                    // SIDs give two SetSD calls: the first writes the fixed string plus one ACE,
                    // the second the fixed string plus both.
                    sSD = sSD + @"(A;CI;CCDCLCSWRP;;;" + sid + ")";

                    try
                    {
                        ConvertStringSDtoSD(sSD, out pSecurity, out iBufferSize);

                        byte[] SecurityDescriptor = new byte[iBufferSize];

                        // The system buffer is copied into a managed array, then freed and zeroed
                        // at once, so finally frees it only if an exception came between
                        // allocation and this point.
                        Marshal.Copy(pSecurity, SecurityDescriptor, 0, iBufferSize);
                        Marshal.FreeHGlobal(pSecurity);
                        pSecurity = IntPtr.Zero;

                        ManagementBaseObject objInParam = sysSec.GetMethodParameters("SetSD");

                        objInParam["SD"] = SecurityDescriptor;
                        objOutParams = sysSec.InvokeMethod("SetSD", objInParam, null);

                        if ((uint)objOutParams["ReturnValue"] != 0)
                        {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": GetSD returned an error: " + objOutParams["ReturnValue"], 3);
                        }
                    }
                    catch (Exception err)
                    {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + err.Message, 3);
                        // Drops the failed ACE so that later SIDs build on the last string that
                        // worked.
                        sSD = sSDCopy;
                    }
                }

            }
            catch (Exception err)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + err.Message, 3);
                return false;
            }
            finally
            {
                if (pSecurity != IntPtr.Zero)
                {
                    Marshal.FreeHGlobal(pSecurity);
                    pSecurity = IntPtr.Zero;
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
        /// Only ManagementException is caught, so other exceptions reach the caller. An empty path
        /// with __class set makes a new class definition, which Put saves under scope.
        /// </summary>
        public static bool CreateWmiClass(string scope, string path)
        {
            Logger.AddLine("Creating WMI Class '" + scope + ":" + path + "'.", 1);
            try
            {
                ManagementScope ms = new ManagementScope(scope);
                ManagementPath newPath = new ManagementPath(String.Empty);
                ManagementClass newClass = new ManagementClass(ms, newPath, null);
                newClass["__class"] = path;
                newClass.Put();
            }
            catch (ManagementException err)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + err.Message, 3);
                return false;
            }
            Logger.AddVLine("Management class '" + scope + ":" + path + "' has been successfully created in WMI repository.", 1);
            return true;
        }


        /// <summary>
        /// WmiObjects.DeleteWmiClass(scope, path)
        /// Deletes a WMI Class given the scope and path.  
        /// </summary>
        /// <param name="scope">The scope path of the namespace the class located in, seperated by \ </param>
        /// <param name="path">The path to the class as it exists in the namespace</param>
        /// <returns>Returns true if successful, returns false if not successful</returns>
        public static bool DeleteWmiClass(string scope, string path)
        {
            Logger.AddLine("Deleting WMI Class '" + scope + ":" + path + "'.", 1);
            try
            {
                ManagementScope ms = new ManagementScope(scope);
                // Only ManagementException is caught; a class that does not exist reports as a
                // logged error and false.
                ManagementPath Path = new ManagementPath(path);
                ManagementClass delClass = new ManagementClass(ms, Path, null);
                delClass.Delete();
            }
            catch (ManagementException err)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + err.Message, 3);
                return false;
            }
            Logger.AddVLine("Management class '" + scope + ":" + path + "' has been successfully deleted.", 1);
            return true;
        }


        /// <summary>
        /// Lists every class definition in scope and compares __class with path exactly. A miss or
        /// any error gives false.
        /// </summary>
        public static bool WmiClassExists(string scope, string path)
        {
            try
            {
                ManagementScope ms = new ManagementScope(scope);

                ObjectQuery Query = new WqlObjectQuery("select * from meta_class");
                ManagementObjectSearcher searcher = new ManagementObjectSearcher(ms, Query);

                foreach (ManagementClass classItem in searcher.Get())
                {
                    if (classItem["__class"].ToString() == path)
                    {
                        Logger.AddLine("WMI Class '" + classItem.Path + "' exists.", 1);
                        return true;
                    }
                }
            }
            catch (Exception err)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + err.Message, 3);
            }
            return false;
        }


        /// <summary>
        /// Get binds the class at once, so a missing class fails here and returns null.
        /// ClearWmiProperties, RemoveWmiProperties and DeleteWmiInstances turn that null into a
        /// warning and false.
        /// </summary>
        public static ManagementClass GetWmiClass(string scope, string path)
        {
            ManagementClass theClass = null;
            try
            {
                ManagementScope ms = new ManagementScope(scope);
                ManagementPath Path = new ManagementPath(path);
                theClass = new ManagementClass(ms, Path, null);
                theClass.Get();
            }
            catch (Exception err)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + err.Message, 3);
                return null;
            }
            return theClass;
        }


        /// <summary>
        /// Sets every property value on the class definition to null and saves it. Unlike
        /// RemoveWmiProperties, the properties themselves remain.
        /// </summary>
        public static bool ClearWmiProperties(ManagementClass mc)
        {
            if (mc != null)
            {
                try
                {
                    Logger.AddLine("Clearing '" + mc.Path + "' WMI Class Properties.", 1);

                    foreach (PropertyData property in mc.Properties)
                    {
                        property.Value = null;
                    }
                    mc.Put();
                }
                catch (Exception err)
                {
                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + err.Message, 3);
                    return false;
                }
                Logger.AddVLine("Successfully Cleared '" + mc.Path + "' WMI Class Properties.", 1);
                return true;
            }
            else
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": Attempted to modify null WMI class.", 2);
                return false;
            }
        }


        public static bool RemoveWmiProperties(ManagementClass mc)
        {
            if (mc != null)
            {
                try
                {
                    Logger.AddLine("Clearing '" + mc.Path + "' WMI Class Properties.", 1);

                    // Names are gathered first, so the property collection is not changed while it
                    // is being enumerated.
                    List<string> nullPropertyList = new List<string>();
                    foreach (PropertyData property in mc.Properties)
                    {
                        nullPropertyList.Add(property.Name);
                    }
                    foreach (string propertyName in nullPropertyList)
                    {
                        mc.Properties.Remove(propertyName);
                    }
                    mc.Put();
                }
                catch (Exception err)
                {
                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + err.Message, 3);
                    return false;
                }
                Logger.AddVLine("Successfully Cleared '" + mc.Path + "' WMI Class Properties.", 1);
                return true;
            }
            else
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": Attempted to modify null WMI class.", 2);
                return false;
            }
        }


        /// <summary>
        /// Deletes each instance one by one, then saves the class definition.
        /// </summary>
        public static bool DeleteWmiInstances(ManagementClass mc)
        {
          if(mc !=null)
          {
            try
            {
              Logger.AddLine("Deleting '" + mc.Path + "' WMI Class Instances.", 1);
              foreach (ManagementObject instance in mc.GetInstances())
              {
                  instance.Delete();
              }
              mc.Put();
            }

            catch (Exception err)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + err.Message, 3);
                return false;
            }
            Logger.AddVLine("Successfully Deleted '" + mc.Path + "' WMI Class Instances.", 1);
            return true;
          }
          else
          {
              Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": Attempted to modify null WMI class.", 2);
              return false;
          }
        }


        /// <summary>
        /// Deletes WMI Instances that contain matching property names and values
        /// </summary>
        /// <param name="mc">The WMI class to use</param>
        /// <param name="propertyNames">The property names to use for comparison</param>
        /// <param name="propertyValues">The property values to be used for comparison</param>
        public static void DeleteWmiInstancesWithMatchingProperties(ManagementClass mc, string[] propertyNames, object[] propertyValues) 
        {
          // Only the first min pairs are compared. For example, three names and two values compare
          // two properties.
          int min = (propertyValues.Length < propertyNames.Length) ? propertyValues.Length : propertyNames.Length;
          try
          {
            foreach (ManagementObject instance in mc.GetInstances())
            {
              // Starts false so that when there is nothing to compare (min is 0) nothing is
              // deleted. Each compared pair sets it true, and a mismatch clears it.
              bool allMatching = false;
              for (int p=0; p<min; p++)
              {
                try 
                {
                  allMatching=true;
                  // Values are compared as text through ToString. A null value or a missing
                  // property throws and counts as a mismatch.
                  if (instance[propertyNames[p]].ToString() != propertyValues[p].ToString())
                  {
                    allMatching=false;
                    break;
                  }
                }
                catch (Exception)
                {
                  allMatching = false;
                  break;
                }
              }
              if(allMatching)
              {
                instance.Delete();
              }
            }
          }
          catch (Exception e)
          {
          // Errors while listing or deleting are logged as warnings. Instances deleted before the
          // error stay deleted.
          Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
          }
        }

        /// <summary>
        /// Builds yyyymmddHHMMSS.000000 followed by a sign and a three-digit offset from UTC in
        /// minutes. For example, UTC-5 gives -300 and UTC+1 gives +060. On error, the default text
        /// is returned.
        /// </summary>
        public static string CreateWMIDate(DateTime date)
        {
            string wmiDate = "Jan. 1, 1980";
            Logger.AddVLine("Creating WMI date", 1);
            try
            {
                TimeZone curTimeZone = TimeZone.CurrentTimeZone;
                // The round trip through text drops any fraction of a second.
                DateTime dateTime = System.Convert.ToDateTime(date.ToString());
                TimeSpan CurOffset = curTimeZone.GetUtcOffset(dateTime);


                double offset = CurOffset.TotalMinutes;
                string textOffset = offset.ToString();
                Logger.AddVLine("WMI date offset" + textOffset, 1);
                // The offset is cut to whole minutes and padded to three digits.
                textOffset = (offset < 0 ? "-" : "+") + Math.Abs((int)offset).ToString("000");



                int yearInt = dateTime.Year;
                string month = dateTime.Month.ToString();
                Logger.AddVLine("WMI Month" + month, 1);

                // Each field is padded to two digits, so month 3 becomes 03.
                if (month.Length == 1)
                    month = "0" + month;
                string day = dateTime.Day.ToString();
                if (day.Length == 1)
                    day = "0" + day;

                string hour = dateTime.Hour.ToString();
                if (hour.Length == 1)
                    hour = "0" + hour;

                string minute = dateTime.Minute.ToString();
                if (minute.Length == 1)
                    minute = "0" + minute;

                string second = dateTime.Second.ToString();
                if (second.Length == 1)
                    second = "0" + second;


                //Create the WMI expiration date
                wmiDate = yearInt.ToString() + month + day + hour + minute + second + ".000000" + textOffset;
            }
            catch (Exception err)
            {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + err.Message, 3);
            }

            return wmiDate;
        }


        public static string GetSIDFromUser(string user)
        {
            try
            {
              if(user.Split('\\').Length > 1 || user.Split('/').Length > 1)
              {
                try
                {
                  DirectoryEntry AD = new DirectoryEntry("WinNT://" + user.Replace('\\', '/'), null, null, AuthenticationTypes.Secure);
                  // objectSid holds the binary SID, which is returned in its S-1-... text form.
                  return (new SecurityIdentifier((byte[])AD.Properties["objectSid"][0], 0)).Value;

                }
                catch (Exception err)
                {
                  Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + err.Message, 3);
                  return user;
                }
              }
              else
              {
                // Unqualified names are tried first in RalratoUtils.SIDStrings under the
                // lower-case name, then as a domain user, then as a local machine user. When
                // nothing matches, the input comes back unchanged.
                if (RalratoUtils.SIDStrings.ContainsKey(user.ToLower()))
                {
                    return RalratoUtils.SIDStrings[user.ToLower()];
                }
                else
                {
                    // An exception from the domain lookup goes to the outer catch, which logs it
                    // and returns the input without trying the machine lookup.
                    UserPrincipal up = UserPrincipal.FindByIdentity(new PrincipalContext(ContextType.Domain), user);
                    if (up != null)
                    {
                        return up.Sid.ToString();
                    }
                    else
                    {
                        up = UserPrincipal.FindByIdentity(new PrincipalContext(ContextType.Machine), user);
                        if (up != null)
                        {
                            return up.Sid.ToString();
                        }
                        else
                            return user;

                    }
                }
              }
            }
            catch (Exception err)
            {
              Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + err.Message, 3);
            }
            return user;
        }


        /// <summary>
        /// True only when the name translates to a SID on this system.
        /// </summary>
        public static bool IsUserName(string userName)
        {
            try
            {
                NTAccount nta = new NTAccount(userName);
                nta.Translate(typeof(SecurityIdentifier));
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }


        /// <summary>
        /// An invalid SID string throws from the SecurityIdentifier constructor, and nothing here
        /// catches it.
        /// </summary>
        public static string GetUserFromSID(string sid)
        {
            return GetUserFromSID(new SecurityIdentifier(sid));
        }


        /// <summary>
        /// Translate throws when the SID maps to no account, and the catch rethrows.
        /// SetWmiNamespaceSecurityPermissions therefore stops at that SID and returns false.
        /// </summary>
        public static string GetUserFromSID(SecurityIdentifier sid)
        {
            string account = null;

            try
            {
              account = sid.Translate(typeof(NTAccount)).Value;
            }
            catch (Exception e)
            { throw e; }

            return account;
        }


        /// <summary>
        /// Requests owner, group, DACL and SACL as revision 1 SDDL text. On failure it writes a
        /// console note and throws a Win32Exception that carries the last error code.
        /// </summary>
        public static void ConvertSDtoStringSD(byte[] securityDescriptor, out IntPtr stringSecurityDescriptorPtr, out int stringSecurityDescriptorSize)
        {
            //Convert and Validate SD to a string representation
            if (!(ConvertSecurityDescriptorToStringSecurityDescriptor(securityDescriptor, 1, SecurityInformation.OWNER_SECURITY_INFORMATION | SecurityInformation.GROUP_SECURITY_INFORMATION | SecurityInformation.DACL_SECURITY_INFORMATION | SecurityInformation.SACL_SECURITY_INFORMATION, out stringSecurityDescriptorPtr, out stringSecurityDescriptorSize)))
            {
                Console.WriteLine("Fail to convert SD to string SD:");
                throw new Win32Exception(Marshal.GetLastWin32Error());
            }

        }

        /// <summary>
        /// Converts revision 1 SDDL text into a self-contained binary descriptor. On failure it
        /// throws a Win32Exception that carries the last error code.
        /// </summary>
        public static void ConvertStringSDtoSD(string stringSecurityDescriptor, out IntPtr securityDescriptorPtr, out int securityDescriptorSize)
        {
            //Convert and Validate string SD to a binary SD
            if (!(ConvertStringSecurityDescriptorToSecurityDescriptor(stringSecurityDescriptor, 1, out securityDescriptorPtr, out securityDescriptorSize)))
            {
                Console.WriteLine("Fail to convert string SD to SD:");
                throw new Win32Exception(Marshal.GetLastWin32Error());
            }
        }
    }
}
