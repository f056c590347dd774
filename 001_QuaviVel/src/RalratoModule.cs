/*
 * Gathers inventory from the local machine through WMI queries, StdRegProv registry calls, direct
 * registry reads and SQL queries, and keeps WMI classes whose schema mirrors the record types that
 * hold the results. Each ESP_ method receives a typed list by ref and appends records to it, each
 * with __exists set to true. Instead of letting most failures escape, it returns a list of error
 * messages, so the caller still gets a partial result when some reads fail. The schema helpers
 * work by reflection on the public fields of a record type: CompareClassProperties checks a WMI
 * class against them, SetClassProperties adds what is missing, CreateOrUpdateClassInstance copies
 * one record into a WMI instance, and UpdateModuleError folds an error list into an instance's
 * Error property. Fields whose names start with "__" are bookkeeping and are never turned into WMI
 * properties, and the class itself keeps no state between calls.
 */
using System;
using System.Reflection;
using System.Security.Principal;
using System.Threading;
using System.Windows.Forms;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Runtime.InteropServices;

using System.Management;

using Microsoft.Win32;

using System.IO;
using System.Configuration;
using System.Security.AccessControl;
using System.Linq;
using System.DirectoryServices.AccountManagement;

namespace QuaviVel {
    /// <summary>
    /// Holds only static methods and no fields. The schema helpers work on a ManagementClass that
    /// the caller fetched. The ESP_ collectors append to a list the caller owns and never clear it,
    /// so records already in the list stay there.
    /// </summary>
    class RalratoModule {
        #region "ESP_Module Handling"
        /// <summary>
        /// Creates a WMI class named modName in the given namespace through WmiOps, then adds three
        /// properties: Version as a string, LastRunDate as a datetime, and ErrorCoding as a signed
        /// 32-bit integer with a default of 0. It logs and returns false when the class cannot be
        /// created, or when adding a property or saving the class throws.
        /// </summary>
        [Obsolete]
        public static bool CreateModuleClass (string scope, string modName) {
            // CreateWmiClass reports success as a bool; on false nothing further is attempted and
            // no properties are added.
            if (!WmiOps.CreateWmiClass (scope, modName)) {
                Logger.AddLine ("Could not create wmi class \"" + modName + "\".", 2);
                return false;
            }
            ManagementClass newClass = WmiOps.GetWmiClass (scope, modName);
            try {
                newClass.Properties.Add ("Version", null, CimType.String);
                newClass.Properties.Add ("LastRunDate", null, CimType.DateTime);
                newClass.Properties.Add ("ErrorCoding", 0, CimType.SInt32);
                // Put writes the changed schema back to the WMI repository; without it the three
                // properties would exist only on this local copy of the class.
                newClass.Put ();
            } catch (Exception e) {
                Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Returns true when the WMI class holds exactly the public fields of classType that do not
        /// start with "__", matched by name and by the CimType GetCimType gives for each field
        /// type. For a type with fields Name (string), Count (int) and __exists, the class must
        /// hold exactly two properties, Name as String and Count as SInt32. A third property, a
        /// missing one, or Count stored as UInt32 each give false. Any exception is logged and also
        /// gives false.
        /// </summary>
        public static bool CompareClassProperties (ManagementClass mc, Type classType) {
            try {
                // Counts the bookkeeping fields so they can be taken off the field total before
                // the count test below.
                int numProps = 0;
                //Get number of properties in object that are not part of the object
                foreach (FieldInfo finfo in classType.GetFields ()) {
                    if (finfo.Name.StartsWith ("__"))
                        numProps++;
                }

                // ManagementClass.Properties lists the class's own properties without the WMI
                // system properties, so the two counts are comparable. Because the counts must
                // agree first, once every remaining field has found its match there is no
                // unmatched WMI property left over.
                if ((classType.GetFields ().Length - numProps) != mc.Properties.Count) {
                    return false;
                }

                // Second pass: each non-bookkeeping field must find a property with the same name
                // and CimType, and the first field without one ends the method with false.
                foreach (FieldInfo fi in classType.GetFields ()) {
                    if (!fi.Name.StartsWith ("__")) {
                        bool match = false;
                        foreach (PropertyData pd in mc.Properties) {
                            // Names compare case-sensitively. A field type that GetCimType does
                            // not map gives CimType.None, so such a field can match only a
                            // property reported with that type.
                            if ((fi.Name == pd.Name) && (GetCimType (fi.FieldType) == pd.Type)) {
                                match = true;
                                break;
                            }

                        }
                        if (!match) {
                            return false;
                        }
                    }
                }
            } catch (Exception e) {
                Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Brings the WMI class schema in line with the public fields of classType, marks the
        /// properties named in keys as keys, and then saves the class once. With overwrite set,
        /// existing properties are removed through WmiOps first and each non-"__" field is added.
        /// Without it, a field is skipped when a property of the same name and CimType already
        /// exists, and added otherwise. Failures on single fields or keys are logged and passed
        /// over. Only a failure of the final Put, or of something outside the per-item handlers,
        /// returns false.
        /// </summary>
        public static bool SetClassProperties (ManagementClass mc, Type classType, bool overwrite, params string[] keys) {
            if (overwrite) {
                WmiOps.RemoveWmiProperties (mc);
            }
            // Maps property name to CimType for the properties already on the class; this map is
            // what lets an unchanged property be skipped below.
            Dictionary<string, CimType> currentProperties = new Dictionary<string, CimType> ();
            foreach (PropertyData pd in mc.Properties) {
                // With overwrite set, the map stays empty on purpose: the properties were just
                // removed, and an empty map makes the loop below add each non-bookkeeping field
                // instead of skipping any.
                if (!overwrite) {
                    currentProperties[pd.Name] = pd.Type;
                }
            }
            try {
                foreach (FieldInfo fi in classType.GetFields ()) {
                    try {
                        // A field whose name exists with a different CimType is not skipped; it
                        // goes to Add with the type the field now maps to.
                        if (currentProperties.ContainsKey (fi.Name) && currentProperties[fi.Name] == GetCimType (fi.FieldType)) { // if property is already there
                            continue;
                        } else { // if property doesn't exist or the type doesn't match
                            if (!fi.Name.StartsWith ("__")) {
                                // The isArray flag comes from the field type, while GetCimType
                                // maps both T and T[] to one CimType. A string[] field therefore
                                // becomes a String property with the array flag set.
                                mc.Properties.Add (fi.Name, GetCimType (fi.FieldType), fi.FieldType.IsArray);
                            }
                        }
                    } catch (Exception e) {
                        // A failure on one field is logged and the loop moves on, so one unusable
                        // field type does not keep the others from being added.
                        Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                    }
                }

                // Adds the Key qualifier, with value true, to each named property. A key name that
                // no property carries makes the indexer throw; that is logged, the next key is
                // tried, and the class is still saved.
                foreach (string key in keys) {
                    try {
                        mc.Properties[key].Qualifiers.Add ("Key", true);
                    } catch (Exception e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                    }
                }

                // One Put after all additions writes fields and key qualifiers together. If it
                // throws, the method returns false even when no per-field error occurred above.
                mc.Put ();
            } catch (Exception e) {
                Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Copies the public fields of inst, read through the classType metadata, into a new
        /// instance of the WMI class and saves it, returning one message per failure. An empty list
        /// means each non-"__" field was set and the save succeeded. inst must be an instance of
        /// classType or of a type derived from it, because FieldInfo.GetValue throws for an object
        /// of an unrelated type.
        /// </summary>
        public static List<string> CreateOrUpdateClassInstance (ManagementClass mc, object inst, Type classType) {
            List<string> err = new List<string> ();
            // Reads the __class system property for the log line; the null-conditional keeps a
            // missing value from throwing here.
            Logger.AddLine ("....Creating instance of class '" + mc["__class"]?.ToString () + "'.", 1);
            try {
                // The new instance is filled only from inst. Which stored instance the save
                // touches depends on the values given to the class's key properties.
                ManagementObject moInst = mc.CreateInstance ();

                foreach (FieldInfo fi in classType.GetFields ()) {
                    try {
                        if (!fi.Name.StartsWith ("__")) {
                            // WMI datetime properties take DMTF strings rather than DateTime
                            // values, so DateTime fields go through ManagementDateTimeConverter,
                            // which writes the time together with its offset from UTC.
                            if (fi.FieldType == typeof (DateTime)) {
                                Logger.AddVLine ("........Setting property '" + fi.Name + "' to '" + ManagementDateTimeConverter.ToDmtfDateTime ((DateTime)fi.GetValue (inst)) + "'.", 1);
                                moInst[fi.Name] = ManagementDateTimeConverter.ToDmtfDateTime ((DateTime)fi.GetValue (inst));
                            } else {
                                Logger.AddVLine ("........Setting property '" + fi.Name + "' to '" + fi.GetValue (inst)?.ToString () + "'.", 1);
                                // Other values are assigned as they are. If a value does not fit
                                // the property's type, the assignment throws, a message is
                                // recorded for that field, and the remaining fields are still set.
                                moInst[fi.Name] = fi.GetValue (inst);
                            }
                        }
                    } catch (Exception e) {
                        // The message goes to both the log and the returned list, and the list has
                        // the shape UpdateModuleError takes.
                        Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                        err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                    }
                }

                // Put with default options uses PutType.UpdateOrCreate: an instance with the same
                // key values is replaced, and otherwise a new one is created. A failure here, or
                // in CreateInstance, adds one message and ends the copy.
                moInst.Put ();
            } catch (Exception e) {
                Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
            }
            // A blank log line separates this instance's entries from whatever is logged next.
            Logger.AddLine ();
            return err;
        }

        /// <summary>
        /// Folds the messages in err into the Error string property of o and saves it. If o holds
        /// no error yet (missing, empty, or one of the RalratoUtils success or not-available
        /// strings), the result is either the success string or "Error 1 of N: " followed by the
        /// first new message. If o already holds an error, only its count is raised by err.Count
        /// and the first stored message is kept. Any failure, including an Error text not in that
        /// format, is logged and leaves o unsaved.
        /// </summary>
        public static void UpdateModuleError (ManagementObject o, List<string> err) {
            try {
                string error = null;
                try {
                    // Reading a missing property, or calling ToString on a null value, throws.
                    // That is swallowed, so error stays null and the instance is treated as having
                    // no prior error.
                    error = o["Error"].ToString ();
                } catch (Exception) {
                    // OK
                }
                if (string.IsNullOrEmpty (error) || error == RalratoUtils.strSuccess || error == RalratoUtils.strNotAvailable) {
                    if (err.Count > 0) {
                        // With three new messages the text becomes "Error 1 of 3: " plus the first
                        // message; the other two messages are counted but not stored.
                        error = "Error 1 of " + err.Count.ToString () + ": " + err[0];
                    } else {
                        // With no new messages the success string is written, which also replaces
                        // a stored empty or not-available value.
                        error = RalratoUtils.strSuccess;
                    }
                } else {
                    // Relies on the layout written above. Splitting "Error 1 of 3: disk full" on
                    // spaces gives Error, 1, of, 3: and the message words, so element 3 holds the
                    // count with its colon.
                    string[] splitErr = error.Split (' ');
                    // Traced with err holding two messages: "3:" trims to 3, plus 2 gives 5, and
                    // the joined text becomes "Error 1 of 5: disk full". A text with fewer than
                    // four words, or a non-numeric fourth word, throws here and is caught below,
                    // so nothing is written.
                    int e = Convert.ToInt32 (splitErr[3].Trim (':')) + err.Count;
                    splitErr[3] = e.ToString () + ":";
                    error = String.Join (" ", splitErr);
                }
                // The new text is stored on the object and then saved with Put; without Put the
                // change would stay on the local copy.
                o["Error"] = error;
                o.Put ();
            } catch (Exception e) {
                Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
            }

        }
        #endregion
        #region "ESP_Module: NIC Details"

        /// <summary>
        /// Collects one record per enabled physical network adapter by joining three WMI result
        /// sets: the adapters, their wake-enable power settings, and their
        /// wake-on-magic-packet-only settings. The join compares a device's InstanceName, cut to
        /// the length of the adapter's PNPDeviceID and upper-cased, with that PNPDeviceID. Each
        /// query failure is recorded and collection carries on with what is available. Within the
        /// loop, an adapter is dropped only when its Name or MACAddress cannot be read.
        /// </summary>
        public static List<string> ESP_NICDetails (ref List<NetworkInterfaceCard_T> NICList) {
            List<string> err = new List<string> ();
            ManagementObjectCollection NICAdapters = null;
            ManagementObjectCollection PowerWakeEnableDevices = null;
            ManagementObjectCollection WakeOnMagicPacketOnlyEnableDevices = null;

            Logger.AddLine ("....Enumerating Network Adapters", 1);
            try {
                // Restricts the list to physical adapters that are currently enabled. A failure
                // leaves NICAdapters null; the adapter loop further down then throws, the
                // outermost handler records it, and no adapter is added.
                NICAdapters = new ManagementObjectSearcher (new ManagementScope (RalratoUtils.cimv2Scope), new WqlObjectQuery ("select * from Win32_NetworkAdapter where PhysicalAdapter = True and NetEnabled = True")).Get ();
            } catch (NullReferenceException e) {
                Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
            } catch (Exception e) {
                Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
            }
            Logger.AddLine ("....Enumerating Wake Enable Devices", 1);
            try {
                // Read from wmiScope rather than cimv2Scope, as the power classes are queried in
                // that separate namespace. The whole collection is fetched once and searched again
                // for each adapter.
                PowerWakeEnableDevices = new ManagementObjectSearcher (new ManagementScope (RalratoUtils.wmiScope), new WqlObjectQuery ("select * from MSPower_DeviceWakeEnable")).Get ();
            } catch (NullReferenceException e) {
                Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
            } catch (Exception e) {
                Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
            }
            Logger.AddLine ("....Enumerating Wake On Magic Packet Only Devices", 1);
            try {
                // Only the three columns used below are selected. If this query fails, the
                // collection stays null, the per-adapter walk over it throws and is caught at the
                // end of the magic-packet section, and the adapter is still added without these
                // values.
                WakeOnMagicPacketOnlyEnableDevices = new ManagementObjectSearcher (new ManagementScope (RalratoUtils.wmiScope), new WqlObjectQuery ("select InstanceName, Active, EnableWakeOnMagicPacketOnly from MSNdis_DeviceWakeOnMagicPacketOnly")).Get ();
            } catch (NullReferenceException e) {
                Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
            } catch (Exception e) {
                Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
            }

            Logger.AddLine ("....Iterating Over Network Adapters", 1);
            try {
                // A new record is built for each adapter; only the three shared collections are
                // carried between iterations.
                foreach (ManagementObject nic in NICAdapters) {
                    NetworkInterfaceCard_T net = new NetworkInterfaceCard_T ();
                    try {
                        // Name and MACAddress are required: if either is missing, ToString on null
                        // throws and the continue in the handlers drops this adapter.
                        net.Name = nic["Name"].ToString ();
                        net.MACAddress = nic["MACAddress"].ToString ();
                    } catch (NullReferenceException e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                        err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                        continue;
                    } catch (Exception e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                        err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                        continue;
                    }
                    // From here on the adapter is kept; later failures only leave wake fields
                    // unset.
                    Logger.AddLine ("....Network Interface Card: " + net.Name + " [" + net.MACAddress + "]", 1);
                    string myDeviceInstanceName = string.Empty;
                    try {
                        // Upper-casing makes the comparison with the upper-cased device names
                        // case-insensitive. If PNPDeviceID cannot be read, myDeviceInstanceName
                        // stays empty. Each device name is then cut to zero characters and matches
                        // it, so the values of the last device listed end up on this adapter.
                        myDeviceInstanceName = nic["PNPDeviceID"].ToString ().ToUpper ();
                    } catch (NullReferenceException e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                        err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                        // do not skip
                    } catch (Exception e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                        err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                        // do not skip
                    }
                    #region "PowerWakeEnableDevices"
                    Logger.AddLine ("........Finding PowerWakeEnable Devices", 1);
                    try {
                        // The searches use default EnumerationOptions, which return rewindable
                        // collections, so this collection can be walked again for every adapter.
                        foreach (ManagementObject powerEnableDevice in PowerWakeEnableDevices) {
                            string deviceInstanceName = string.Empty;
                            try {
                                string tempStr = powerEnableDevice["InstanceName"].ToString ();
                                Logger.AddLine ("............Found Device: " + tempStr, 1);
                                // Builds the comparison key by cutting the device's InstanceName
                                // to the adapter's PNPDeviceID length. With PNPDeviceID ABC\DEF\1
                                // and InstanceName abc\def\1_0, the first nine characters
                                // upper-cased give ABC\DEF\1 and the two match. A device name
                                // shorter than the ID is kept whole and, being shorter, cannot
                                // equal it.
                                deviceInstanceName = tempStr.Substring (0, Math.Min (tempStr.Length, myDeviceInstanceName.Length)).ToUpper ();
                            } catch (NullReferenceException e) {
                                Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                                err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                                continue;
                            } catch (Exception e) {
                                Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                                err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                                continue;
                            }
                            // On a match the fields are overwritten, so if several devices share
                            // the prefix, the last one in the collection wins.
                            if (myDeviceInstanceName.Equals (deviceInstanceName)) {
                                Logger.AddLine ("............PowerWakeEnable Device Instance Name: " + deviceInstanceName, 1);
                                net.PowerWakeDeviceInstanceName = deviceInstanceName;
                                Logger.AddLine ("................Get PowerWakeEnable", 1);
                                try {
                                    string tempStr = powerEnableDevice["Enable"].ToString ();
                                    // Normalizes the value to "True" or "False". A boolean prints
                                    // as True and a numeric one as 1, and both give "True"; 0,
                                    // False or anything else gives "False". A missing value throws
                                    // on ToString, is recorded, and leaves the field as it was.
                                    net.PowerWakeEnable = (tempStr == "True" || tempStr == "1").ToString ();
                                } catch (NullReferenceException e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                                    err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                                    err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                                }
                                Logger.AddVLine ("....................Value: " + net.PowerWakeEnable, 1);
                                Logger.AddLine ("................Get PowerWakeActive", 1);
                                try {
                                    string tempStr = powerEnableDevice["Active"].ToString ();
                                    net.PowerWakeActive = (tempStr == "True" || tempStr == "1").ToString ();
                                } catch (NullReferenceException e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                                    err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                                    err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                                }
                                Logger.AddVLine ("....................Value: " + net.PowerWakeActive, 1);
                            }
                        }
                    } catch (NullReferenceException e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                        err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                        err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                    }
                    #endregion
                    #region "MagicPacketOnly"
                    Logger.AddLine ("........Finding MagicPacketOnly Devices", 1);
                    try {
                        // Same prefix join as the power section, against the magic-packet
                        // collection. Only this section's two fields are written here, and
                        // PowerWakeDeviceInstanceName keeps the value set above.
                        foreach (ManagementObject magicPacketEnableDevice in WakeOnMagicPacketOnlyEnableDevices) {
                            string deviceInstanceName = string.Empty;
                            try {
                                string tempStr = magicPacketEnableDevice["InstanceName"].ToString ();
                                Logger.AddLine ("............Found Device: " + tempStr, 1);
                                deviceInstanceName = tempStr.Substring (0, Math.Min (tempStr.Length, myDeviceInstanceName.Length)).ToUpper ();
                            } catch (NullReferenceException e) {
                                Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                                err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                                continue;
                            } catch (Exception e) {
                                Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                                err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                                continue;
                            }
                            if (myDeviceInstanceName.Equals (deviceInstanceName)) {
                                Logger.AddLine ("........MagicPacketOnly Device Instance Name: " + deviceInstanceName, 1);
                                Logger.AddLine ("............Get WakeOnMagicPacketOnlyEnable", 1);
                                try {
                                    string tempStr = magicPacketEnableDevice["EnableWakeOnMagicPacketOnly"].ToString ();
                                    net.WakeOnMagicPacketOnlyEnable = (tempStr == "True" || tempStr == "1").ToString ();
                                } catch (NullReferenceException e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                                    err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                                    err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                                }
                                Logger.AddVLine ("................Value: " + net.WakeOnMagicPacketOnlyEnable, 1);
                                Logger.AddLine ("............Get WakeOnMagicPacketOnlyActive", 1);
                                try {
                                    string tempStr = magicPacketEnableDevice["Active"].ToString ();
                                    net.WakeOnMagicPacketOnlyActive = (tempStr == "True" || tempStr == "1").ToString ();
                                } catch (NullReferenceException e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                                    err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                                    err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                                }
                                Logger.AddVLine ("................Value: " + net.WakeOnMagicPacketOnlyActive, 1);
                            }
                        }
                    } catch (NullReferenceException e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                        err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                        err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                    }
                    #endregion
                    // The record is marked present and added whether or not any wake device
                    // matched; unmatched wake fields keep the defaults of NetworkInterfaceCard_T.
                    net.__exists = true;
                    NICList.Add (net);
                    Logger.AddLine ();
                }
            } catch (NullReferenceException e) {
                Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
            } catch (Exception e) {
                Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
            }
            return err;
        }
        #endregion
        #region "ESP_Module: Proxy Details"
        /// <summary>
        /// Reads the proxy values under Internet Settings in HKEY_CURRENT_USER through the WMI
        /// StdRegProv class, and appends one Proxy_T stamped with Logger's current user and the
        /// local time. The value names are enumerated first, then each of five known names is read
        /// with the getter that fits its type, and other names are ignored. Read failures are
        /// recorded but do not keep the record from being added.
        /// </summary>
        public static List<string> ESP_ProxyDetails (ref List<Proxy_T> ProxyList) {
            List<string> err = new List<string> ();
            string checkKey = @"Software\Microsoft\Windows\CurrentVersion\Internet Settings";
            // StdRegProv methods are static, so they are invoked on the class object itself and no
            // instance is fetched.
            ManagementClass registry = new ManagementClass (new ManagementScope (RalratoUtils.defaultScope), new ManagementPath ("StdRegProv"), null);
            // One array serves every call: element 0 is the hive, 1 the key path, and 2 and 3
            // carry the value name and the output. InvokeMethod copies the method's out parameters
            // back into this array, which is how results are read after each call.
            object[] param = new object[4];

            #region "Get Registry Keys"
            // The user in this log line comes from Logger and is the one later stamped on the
            // record.
            Logger.AddLine ("....Checking for Internet Settings for current user: " + Logger.CurrentUserDomain + "\\" + Logger.CurrentUserName, 1);
            param[0] = RalratoUtils.HKEY_CURRENT_USER;
            param[1] = checkKey;
            param[2] = null;
            param[3] = null;
            string[] names = null;
            int[] types = null;
            try {
                registry.InvokeMethod ("EnumValues", param);
                // For EnumValues the out parameters are the value names in element 2 and their
                // types in element 3. If the call throws, names stays null, the loop below throws
                // NullReferenceException and that is recorded; the record is still added with only
                // user and date filled.
                names = (string[])param[2];
                types = (int[])param[3];
            } catch (NullReferenceException e) {
                Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
            } catch (Exception e) {
                Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
            }
            // A single record gathers all values read from this one key.
            Proxy_T proxyInfo = new Proxy_T ();
            try {
                for (int j = 0; j < names.Length; j++) {
                    // Null and empty names are passed over.
                    if (names[j] != string.Empty && names[j] != null && names[j] != "") {
                        // Element 2 is overwritten with the value name to read; the enumerated
                        // names are kept in the local names array.
                        param[2] = names[j];
                        // Matching is case-sensitive, so a value stored under a differently cased
                        // name is not read.
                        switch (names[j]) {
                            #region "AutoConfigProxy"

                            case "AutoConfigProxy":
                                Logger.AddLine ("........Get AutoConfigProxy", 1);
                                try {
                                    registry.InvokeMethod ("GetStringValue", param);
                                    // GetStringValue returns the string data in element 3, which
                                    // is stored directly.
                                    proxyInfo.AutoConfigProxy = (string)param[3];
                                } catch (NullReferenceException e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                                    err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                                    err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                                }
                                Logger.AddVLine ("............Value: " + proxyInfo.AutoConfigProxy, 1);
                                break;
                            #endregion
                            #region "ProxyEnable"
                            case "ProxyEnable":
                                Logger.AddLine ("........Get ProxyEnable", 1);
                                try {
                                    registry.InvokeMethod ("GetDWORDValue", param);
                                    // GetDWORDValue returns the data as a boxed uint, so the
                                    // unboxing cast has to use uint. The value 1 gives "True", and
                                    // 0 or any other number gives "False". A null or differently
                                    // typed result throws and is recorded, leaving ProxyEnable
                                    // unchanged.
                                    proxyInfo.ProxyEnable = ((uint)param[3] == 1).ToString ();
                                } catch (NullReferenceException e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                                    err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                                    err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                                }
                                Logger.AddVLine ("............Value: " + proxyInfo.ProxyEnable, 1);
                                break;
                            #endregion
                            #region "ProxyServer"
                            case "ProxyServer":
                                Logger.AddLine ("........Get ProxyServer", 1);
                                try {
                                    registry.InvokeMethod ("GetStringValue", param);
                                    proxyInfo.ProxyServer = (string)param[3];
                                } catch (NullReferenceException e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                                    err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                                    err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                                }
                                Logger.AddVLine ("............Value: " + proxyInfo.ProxyServer, 1);
                                break;
                            #endregion
                            #region "ProxyOverride"
                            case "ProxyOverride":
                                Logger.AddLine ("........Get ProxyOverride", 1);
                                try {
                                    registry.InvokeMethod ("GetStringValue", param);
                                    proxyInfo.ProxyOverride = (string)param[3];
                                } catch (NullReferenceException e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                                    err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                                    err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                                }
                                Logger.AddVLine ("............Value: " + proxyInfo.ProxyOverride, 1);
                                break;
                            #endregion
                            #region "MigrateProxy"
                            case "MigrateProxy":
                                Logger.AddLine ("........Get MigrateProxy", 1);
                                try {
                                    registry.InvokeMethod ("GetDWORDValue", param);
                                    // Same DWORD handling as ProxyEnable: only the value 1 counts
                                    // as "True".
                                    proxyInfo.MigrateProxy = ((uint)param[3] == 1).ToString ();
                                } catch (NullReferenceException e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                                    err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                                    err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                                }
                                Logger.AddVLine ("............Value: " + proxyInfo.MigrateProxy, 1);
                                break;
                                #endregion
                        }
                    }
                }
            } catch (NullReferenceException e) {
                Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
            } catch (Exception e) {
                Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
            }
            #endregion
            // These three fields are set after the registry reads, so they are filled even when
            // every read above failed; EWRLastRunDate is local time from DateTime.Now.
            proxyInfo.UserDomain = Logger.CurrentUserDomain;
            proxyInfo.UserName = Logger.CurrentUserName;
            proxyInfo.EWRLastRunDate = DateTime.Now;
            proxyInfo.__exists = true;
            ProxyList.Add (proxyInfo);
            Logger.AddLine ();
            return err;
        }
        #endregion
        #region "ESP_Module: CM12 Package Details"
        /// <summary>
        /// Walks the Execution History key under HKEY_LOCAL_MACHINE three levels deep, user then
        /// package ID then GUID, and appends one CM12Package_T per GUID subkey with the values read
        /// from it. Keys are opened directly with RegistryKey, first in the 64-bit view and in the
        /// 32-bit view when the subkey is absent there. Only SID-to-name conversion failures go
        /// into the returned list; other failures are logged and skip the level where they occur.
        /// </summary>
        public static List<string> ESP_CM12PackageDetails (ref List<CM12Package_T> CM12PackageList) {
            List<string> err = new List<string> ();
            string[] Users;
            string[] PackageIDs = null;
            string[] GUIDs = null;
            RegistryKey reg;
            // The same relative path is looked up in both registry views; at each level the first
            // view that has it is used.
            string checkKeyExecution = @"Software\Microsoft\SMS\Mobile Client\Software Distribution\Execution History";

            #region "Get Registry Keys"
            Logger.AddLine ("....Checking for inventory packages", 1);
            try {
                // OpenSubKey returns null when the path does not exist in this view, which
                // triggers the 32-bit attempt. If the key is in neither view, reg is null,
                // GetSubKeyNames throws, and the outermost handler logs it and returns an empty
                // list.
                reg = RegistryKey.OpenBaseKey (RegistryHive.LocalMachine, RegistryView.Registry64);
                reg = reg.OpenSubKey (checkKeyExecution);
                if (reg != null) {
                    Users = reg.GetSubKeyNames ();
                } else {
                    reg = RegistryKey.OpenBaseKey (RegistryHive.LocalMachine, RegistryView.Registry32);
                    reg = reg.OpenSubKey (checkKeyExecution);
                    Users = reg.GetSubKeyNames ();
                }
                // Subkeys at this level identify users, either by name or by SID.
                foreach (string username in Users) {
                    string userSubKey = checkKeyExecution + @"\" + username;
                    Logger.AddLine ("........User ID: " + username, 1);
                    string userName = null;
                    //test whether user is username, or SID
                    if (!WmiOps.IsUserName (username)) {
                        try {
                            Logger.AddLine ("........Attempting to convert user Sid to user name.", 1);
                            // A failed conversion is recorded and the raw subkey name is used as
                            // UserID instead, so the record is still built.
                            userName = WmiOps.GetUserFromSID (username);
                            Logger.AddLine ("........Result: " + userName, 1);
                        } catch (NullReferenceException e) {
                            Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                            err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                            userName = username;
                        } catch (Exception e) {
                            Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                            err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
                            userName = username;
                        }
                    } else {
                        userName = username;
                    }

                    // Each level reopens the base key and repeats the 64-bit then 32-bit lookup
                    // with the longer path, so a level present in only one view is still found.
                    reg = RegistryKey.OpenBaseKey (RegistryHive.LocalMachine, RegistryView.Registry64);
                    reg = reg.OpenSubKey (userSubKey);
                    if (reg != null) {
                        PackageIDs = reg.GetSubKeyNames ();
                    } else {
                        reg = RegistryKey.OpenBaseKey (RegistryHive.LocalMachine, RegistryView.Registry32);
                        reg = reg.OpenSubKey (userSubKey);
                        PackageIDs = reg.GetSubKeyNames ();
                    }
                    try {
                        // Errors while walking this user's packages, including a package key
                        // missing from both views, are logged by the handler after this loop, and
                        // the walk goes on with the next user.
                        foreach (string packageID in PackageIDs) {
                            string packageIDSubKey = userSubKey + @"\" + packageID;
                            string program = packageID;
                            Logger.AddLine ("............Package ID: " + program, 1);

                            // A package key missing from both views throws below and ends the
                            // remaining packages of this user through the handler after the loop.
                            reg = RegistryKey.OpenBaseKey (RegistryHive.LocalMachine, RegistryView.Registry64);
                            reg = reg.OpenSubKey (packageIDSubKey);
                            if (reg != null) {
                                GUIDs = reg.GetSubKeyNames ();
                            } else {
                                reg = RegistryKey.OpenBaseKey (RegistryHive.LocalMachine, RegistryView.Registry32);
                                reg = reg.OpenSubKey (packageIDSubKey);
                                GUIDs = reg.GetSubKeyNames ();
                            }
                            try {
                                foreach (string GUID in GUIDs) {
                                    string GUIDSubKey = packageIDSubKey + @"\" + GUID;
                                    string keyname = GUID;
                                    Logger.AddLine ("................GUID: " + keyname, 1);
                                    // reg stays on the GUID key, and the values below are read
                                    // from it. If the key is missing from both views, the access
                                    // throws and the remaining GUIDs of this package are skipped.
                                    reg = RegistryKey.OpenBaseKey (RegistryHive.LocalMachine, RegistryView.Registry64);
                                    reg = reg.OpenSubKey (GUIDSubKey);
                                    if (reg != null) {
                                        reg.GetSubKeyNames ();
                                    } else {
                                        reg = RegistryKey.OpenBaseKey (RegistryHive.LocalMachine, RegistryView.Registry32);
                                        reg = reg.OpenSubKey (GUIDSubKey);
                                        reg.GetSubKeyNames ();
                                    }

                                    try {
                                        // The record takes the resolved user name and the package
                                        // subkey name; the GUID itself is not stored in it.
                                        CM12Package_T packageStatus = new CM12Package_T ();
                                        packageStatus.UserID = userName;
                                        packageStatus.PackageID = program;
                                        Logger.AddLine ("....................Package UserID: " + packageStatus.UserID, 1);
                                        Logger.AddLine ("....................Package PackageID: " + packageStatus.PackageID, 1);
                                        try {
                                            // Each value is optional: GetValue returns null for a
                                            // missing name, ToString then throws, and only this
                                            // field is left unset while the record is still added.
                                            packageStatus.ProgramID = reg.GetValue ("_ProgramID").ToString ();
                                            Logger.AddLine ("....................ProgramID: " + packageStatus.ProgramID, 1);
                                        } catch (Exception) {
                                            Logger.AddLine (".................... ProgramID not found", 2);
                                        }
                                        try {
                                            string tempStr = reg.GetValue ("_RunStartTime").ToString ();
                                            // Convert.ToDateTime parses with the current culture,
                                            // so the stored text has to be in a format that
                                            // culture accepts; otherwise RunStartTime keeps its
                                            // default.
                                            packageStatus.RunStartTime = Convert.ToDateTime (tempStr);
                                            Logger.AddLine ("....................RunStartTime: " + tempStr, 1);
                                        } catch (Exception) {
                                            Logger.AddLine (".................... RunStartTime not found", 2);
                                        }
                                        try {
                                            // _State and the two SuccessOrFailure values are
                                            // stored as text through ToString, whatever their
                                            // registry type.
                                            packageStatus.State = reg.GetValue ("_State").ToString ();
                                            Logger.AddLine ("...................._State: " + packageStatus.State, 1);
                                        } catch (Exception) {
                                            Logger.AddLine (".................... _State not found", 2);
                                        }
                                        try {
                                            packageStatus.SuccessOrFailureCode = reg.GetValue ("SuccessOrFailureCode").ToString ();
                                            Logger.AddLine ("....................SuccessOrFailureCode: " + packageStatus.SuccessOrFailureCode, 1);
                                        } catch (Exception) {
                                            Logger.AddLine (".................... SuccessOrFailureCode not found", 2);
                                        }
                                        try {
                                            packageStatus.SuccessOrFailureReason = reg.GetValue ("SuccessOrFailureReason").ToString ();
                                            Logger.AddLine ("....................SuccessOrFailureReason: " + packageStatus.SuccessOrFailureReason, 1);
                                        } catch (Exception) {
                                            Logger.AddLine (".................... SuccessOrFailureReason not found", 2);
                                        }
                                        packageStatus.__exists = true;
                                        CM12PackageList.Add (packageStatus);
                                        Logger.AddLine ();

                                    } catch (Exception) {
                                        Logger.AddLine (".................... RegKeys not found", 2);
                                    }
                                }
                            } catch (Exception) {
                                Logger.AddLine (".................... GUID not found", 2);
                            }
                        }

                    } catch (Exception) {
                        Logger.AddLine (".................... PackageID not found", 2);
                    }


                }
            } catch (Exception) {
                Logger.AddLine (".................... Packages User not found", 2);
            }
            #endregion
            return err;

        }
        #endregion
        #region "ESP_Module: CM12 Package 3 Details"
        /// <summary>
        /// Does the same walk as ESP_CM12PackageDetails, user then package ID then GUID under
        /// Execution History in HKEY_LOCAL_MACHINE, but through WMI StdRegProv, so no registry view
        /// is chosen here. For each GUID key it lists the value names, reads each as a string, and
        /// keeps five known names. Every failure is both logged and recorded, and a failing level
        /// skips only the keys below it.
        /// </summary>
        public static List<string> ESP_CM12PackageDetails3 (ref List<CM12Package_T> CM12PackageList) {
            List<string> err = new List<string>();
            // StdRegProv is used as a class object, with its static methods invoked directly on
            // it.
            ManagementClass registry = new ManagementClass (new ManagementScope(RalratoUtils.defaultScope), new ManagementPath("StdRegProv"), null);
            string checkKeyExecution = @"Software\Microsoft\SMS\Mobile Client\Software Distribution\Execution History";
            // The same four-element array is reused for every call: element 1 is rewritten before
            // each EnumKey or EnumValues, and outputs come back in elements 2 and 3.
            object[] param = new object[4];
            param[0] = RalratoUtils.HKEY_LOCAL_MACHINE;
            param[1] = checkKeyExecution;
            param[2] = null;
            param[3] = null;
            string[] Users = null;
            string[] PackageIDs = null;
            string[] GUIDs = null;
            string[] Names = null;
            Logger.AddLine("....Checking for inventory packages", 1);
            try {
                registry.InvokeMethod("EnumKey", param);
                // If EnumKey throws, Users stays null, and the foreach below throws and is
                // recorded by the last handler.
                Users = (string[])param[2];
            } catch (NullReferenceException e) {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            } catch (Exception e) {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }

            try {
                foreach (string username in Users) {
                    string userSubKey = checkKeyExecution + "\\" + username;
                    Logger.AddLine("........User ID: " + username, 1);
                    string userName = null;
                    // Identifiers that are not user names are treated as SIDs and converted; a
                    // failed conversion falls back to the raw subkey name.
                    if (!WmiOps.IsUserName(username)) {
                        try {
                            Logger.AddLine("........Attempting to convert user Sid to user name.", 1);
                            // The value returned by WmiOps.GetUserFromSID is stored as the
                            // record's UserID as it is.
                            userName = WmiOps.GetUserFromSID(username);
                            Logger.AddLine("........Result: " + userName , 1);
                        } catch (NullReferenceException e) {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            userName = username;
                        } catch (Exception e) {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            userName = username;
                        }
                    } else {
                        userName = username;
                    }

                    param[1] = userSubKey;
                    // Reset before the call so that a failed enumeration cannot leave the previous
                    // user's package list in place. A null list then throws in the foreach, and
                    // the handler after it skips that user.
                    PackageIDs = null;
                    try {
                        registry.InvokeMethod("EnumKey", param);
                        PackageIDs = (string[])param[2];
                    } catch (NullReferenceException e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    try {
                        // A null PackageIDs throws here and is caught by the handler after this
                        // loop, moving on to the next user.
                        foreach (string packageID in PackageIDs) {
                            string packageIDSubKey = userSubKey + "\\" + packageID;
                            string program = packageID;
                            Logger.AddLine("............Package ID: " + program , 1);
                            param[1] = packageIDSubKey;
                            // Reset for the same reason as PackageIDs: a failed EnumKey must not
                            // reuse the previous package's GUID list.
                            GUIDs = null;
                            try {
                                registry.InvokeMethod("EnumKey", param);
                                GUIDs = (string[])param[2];
                            } catch (NullReferenceException e) {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            } catch (Exception e) {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            }

                            try {
                                // A null GUIDs throws here; the handler after this loop logs it
                                // and moves on to the next package.
                                foreach (string guid in GUIDs) {
                                    string GUIDSubKey = packageIDSubKey + "\\" + guid;
                                    string keyname = guid;
                                    Logger.AddLine("................GUID: " + keyname , 1);    
                                    param[1] = GUIDSubKey;
                                    // Reset so that a failed EnumValues produces no record instead
                                    // of the previous GUID's values; a null list throws in the
                                    // foreach below and this GUID is skipped.
                                    Names = null;
                                    try {
                                        registry.InvokeMethod("EnumValues", param);
                                        Names = (string[])param[2];
                                    } catch (NullReferenceException e) {
                                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                    } catch (Exception e) {
                                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                    }

                                    try {
                                        // A record is started for each GUID key but added only if
                                        // the value loop completes, so a GUID whose values could
                                        // not be listed yields no record.
                                        CM12Package_T packageStatus = new CM12Package_T();
                                        packageStatus.UserID = userName;
                                        packageStatus.PackageID = program;
                                        Logger.AddLine("....................Package UserID: " + packageStatus.UserID , 1);
                                        Logger.AddLine("....................Package PackageID: " + packageStatus.PackageID , 1);
                                        foreach (string str in Names) {
                                            // Each value name is read with GetStringValue whatever
                                            // its registry type; the result in element 3 is used
                                            // only if the name is one of the five below.
                                            param[2] = str;
                                            try {
                                                registry.InvokeMethod("GetStringValue", param);
                                            } catch (NullReferenceException e) {
                                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                            } catch (Exception e) {
                                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                            }
                                            if (str == "_ProgramID") {
                                                Logger.AddLine("....................Get _ProgramID" , 1);
                                                try {
                                                    // An empty string is not stored, so the field keeps
                                                    // its default; a null result throws at Length and is
                                                    // recorded.
                                                    if (((string)param[3]).Length > 0) {
                                                        packageStatus.ProgramID = (string)param[3];
                                                    }                                                    
                                                } catch (NullReferenceException e) {
                                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                                } catch (Exception e) {
                                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                                }
                                                Logger.AddVLine("........................Value: " + packageStatus.ProgramID , 1);
                                            } else if (str == "_RunStartTime") {
                                                Logger.AddLine("....................Get _RunStartTime" , 1);
                                                try {
                                                    if (((string)param[3]).Length > 0) {
                                                        // Parsed with Convert.ToDateTime under the current
                                                        // culture; text it cannot parse throws
                                                        // FormatException, which is recorded, and
                                                        // RunStartTime keeps its default.
                                                        packageStatus.RunStartTime = Convert.ToDateTime((string)param[3]);
                                                    }

                                                } catch (NullReferenceException e) {
                                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                                } catch (Exception e) {
                                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                                }
                                                Logger.AddVLine("........................Value: " + packageStatus.RunStartTime.ToString() , 1);
                                            } else if (str == "_State") {
                                            Logger.AddLine("....................Get _State" , 1);
                                                try {
                                                    if (((string)param[3]).Length > 0) {
                                                        packageStatus.State = (string)param[3];
                                                    }
                                                       
                                                } catch (NullReferenceException e) {
                                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                                } catch (Exception e) {
                                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                                }
                                                Logger.AddVLine("........................Value: " + packageStatus.State , 1);
                                            } else if (str == "SuccessOrFailureCode") {
                                            Logger.AddLine("....................Get SuccessOrFailureCode" , 1);
                                                try {
                                                    if (((string)param[3]).Length > 0) {
                                                        packageStatus.SuccessOrFailureCode = (string)param[3];
                                                    }
                                                    
                                                } catch (NullReferenceException e) {
                                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                                } catch (Exception e) {
                                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                                }
                                                Logger.AddVLine("........................Value: " + packageStatus.SuccessOrFailureCode , 1);
                                            } else if (str == "SuccessOrFailureReason") {
                                            Logger.AddLine("....................Get SuccessOrFailureReason" , 1);
                                                try {
                                                    if (((string)param[3]).Length > 0) {
                                                        packageStatus.SuccessOrFailureReason = (string)param[3];
                                                    }                                                        
                                                } catch (NullReferenceException e) {
                                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                                } catch (Exception e) {
                                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                                }
                                                Logger.AddVLine("........................Value: " + packageStatus.SuccessOrFailureReason , 1);
                                            }
                                        }
                                        // Marked present and added once all value names have been
                                        // visited, whether or not any of the five were found.
                                        packageStatus.__exists = true;
                                        CM12PackageList.Add(packageStatus);
                                        Logger.AddLine();
                                    } catch (NullReferenceException e) {
                                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                    } catch (Exception e) {
                                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                    }
                                }
                            } catch (NullReferenceException e) {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            } catch (Exception e) {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            }
                        }
                    } catch (NullReferenceException e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                }
            } catch (NullReferenceException e) {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            } catch (Exception e) {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }            
            return err;
        }
        #endregion
        #region "ESP_Module: CM12 Application Details"
        /// <summary>
        /// Enumerates CCM_Application instances in the clientSDKScope namespace and appends one
        /// CM12Application_T per instance. Id, IsMachineTarget and Revision are required: if any of
        /// them cannot be read, the instance is skipped. Other properties are optional, and a
        /// failure leaves that field at its default. When the namespace does not exist, one message
        /// is returned and nothing is added.
        /// </summary>
        public static List<string> ESP_CM12ApplicationDetails (ref List<CM12Application_T> CM12ApplicationList) {
            List<string> err = new List<string>();
            ManagementClass applications = new ManagementClass (new ManagementScope(RalratoUtils.clientSDKScope), new ManagementPath("CCM_Application"), null);
            ManagementObjectCollection instances = null;

            try {
                EnumerationOptions enumOpts = new EnumerationOptions();
                // Lets the enumeration run for up to five minutes before it times out.
                enumOpts.Timeout = new TimeSpan (0, 5, 0);
                instances = applications.GetInstances (enumOpts);
            } catch (NullReferenceException e) {
                Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            } catch (Exception e) {
                // The missing-namespace case is told apart by the exception's message text; the
                // method then returns at once with a single message and adds no records.
                if (e.Message.Trim () == "Invalid namespace") {
                    Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": No Applications found", 1);
                    err.Add (MethodBase.GetCurrentMethod().Name + ": No Applications found");
                    return err;
                } else {
                    Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                    err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                }
            }

            try {
                // instances is null after any other enumeration failure; the foreach then throws
                // and the handler at the end records it.
                foreach (ManagementObject instance in instances) {
                    CM12Application_T application = new CM12Application_T ();
                    try {
                        // Id is read before anything else; if it is missing the instance is
                        // skipped.
                        Logger.AddLine ("....Id: " + instance["Id"].ToString(), 1);
                        application.Id = instance["Id"].ToString ();
                    } catch (NullReferenceException e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        continue;
                    } catch (Exception e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        continue;
                    }
                    #region "InstallState"
                    Logger.AddLine ("........Get InstallState", 1);
                    try {
                        // InstallState is kept as text; a missing value leaves the field unset
                        // without skipping the instance.
                        application.InstallState = instance["InstallState"].ToString ();
                    } catch (NullReferenceException e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine ("................Value: " + application.InstallState, 1);
                    #endregion
                    #region "IsMachineTarget"
                    Logger.AddLine ("........Get IsMachineTarget", 1);
                    try {
                        // The value is unboxed as bool: a missing value throws
                        // NullReferenceException and a value of another type InvalidCastException.
                        // Either one skips this instance, as the handlers log, because this
                        // property is required.
                        application.IsMachineTarget = ((bool)instance["IsMachineTarget"]).ToString ();
                    } catch (NullReferenceException e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        Logger.AddLine ("Missing key property. Skipping object.", 2);
                        continue;
                    } catch (Exception e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        Logger.AddLine ("Missing key property. Skipping object.", 2);
                        continue;
                    }
                    Logger.AddVLine ("................Value: " + application.IsMachineTarget, 1);
                    #endregion
                    #region "IsPreflightOnly"
                    Logger.AddLine ("........Get IsPreflightOnly", 1);
                    try {
                        application.IsPreflightOnly = ((bool)instance["IsPreflightOnly"]).ToString ();
                    } catch (NullReferenceException e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine ("................Value: " + application.IsPreflightOnly, 1);
                    #endregion
                    #region "LastEvalTime"
                    Logger.AddLine ("........Get LastEvalTime", 1);
                    try {
                        // The stored value is a DMTF datetime string converted to a DateTime. If
                        // the converter throws ArgumentOutOfRangeException, the log line also
                        // carries the raw text, and the field keeps its default.
                        application.LastEvalTime = ManagementDateTimeConverter.ToDateTime (instance["LastEvalTime"].ToString ());
                    } catch (ArgumentOutOfRangeException e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message + " DateTime: " + instance["LastEvalTime"].ToString (), 2);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (NullReferenceException e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine ("................Value: " + application.LastEvalTime.ToString (), 1);
                    #endregion
                    #region "LastInstallTime"
                    Logger.AddLine ("........Get LastInstallTime", 1);
                    try {
                        application.LastInstallTime = ManagementDateTimeConverter.ToDateTime (instance["LastInstallTime"].ToString ());
                    } catch (ArgumentOutOfRangeException e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message + " DateTime: " + instance["LastInstallTime"].ToString (), 2);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (NullReferenceException e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine ("................Value: " + application.LastInstallTime.ToString (), 1);
                    #endregion
                    #region "Name"
                    Logger.AddLine ("........Get Name", 1);
                    try {
                        application.Name = instance["Name"].ToString ();
                    } catch (NullReferenceException e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine ("................Value: " + application.Name, 1);
                    #endregion
                    #region "Publisher"
                    Logger.AddLine ("........Get Publisher", 1);
                    try {
                        application.Publisher = instance["Publisher"].ToString ();
                    } catch (NullReferenceException e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine ("................Value: " + application.Publisher, 1);
                    #endregion
                    #region "ReleaseDate"
                    Logger.AddLine ("........Get ReleaseDate", 1);
                    try {
                        application.ReleaseDate = ManagementDateTimeConverter.ToDateTime (instance["ReleaseDate"].ToString ());
                    } catch (ArgumentOutOfRangeException e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message + " DateTime: " + instance["ReleaseDate"].ToString (), 2);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (NullReferenceException e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine ("................Value: " + application.ReleaseDate.ToString (), 1);
                    #endregion
                    #region "Revision"
                    Logger.AddLine ("........Get Revision", 1);
                    try {
                        // Revision is the third required property: a failure here discards the
                        // record even though the fields above were already filled.
                        application.Revision = instance["Revision"].ToString ();
                    } catch (NullReferenceException e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        Logger.AddLine ("Missing key property. Skipping object.", 2);
                        continue;
                    } catch (Exception e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        Logger.AddLine ("Missing key property. Skipping object.", 2);
                        continue;
                    }
                    Logger.AddVLine ("................Value: " + application.Revision, 1);
                    #endregion
                    #region "SoftwareVersion"
                    Logger.AddLine ("........Get SoftwareVersion", 1);
                    try {
                        application.SoftwareVersion = instance["SoftwareVersion"].ToString ();
                    } catch (NullReferenceException e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine ("................Value: " + application.SoftwareVersion, 1);
                    #endregion
                    #region "StartTime"
                    Logger.AddLine ("........Get StartTime", 1);
                    try {
                        application.StartTime = ManagementDateTimeConverter.ToDateTime (instance["StartTime"].ToString ());
                    } catch (ArgumentOutOfRangeException e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message + " DateTime: " + instance["StartTime"].ToString (), 2);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (NullReferenceException e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine ("................Value: " + application.StartTime.ToString (), 1);
                    #endregion
                    #region "UserUIExperience"
                    Logger.AddLine ("........Get UserUIExperience", 1);
                    try {
                        // UserUIExperience is unboxed as bool like the target flags, but a failure
                        // here does not cost the record.
                        application.UserUIExperience = ((bool)instance["UserUIExperience"]).ToString ();
                    } catch (NullReferenceException e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine ("................Value: " + application.UserUIExperience, 1);
                    #endregion
                    application.__exists = true;
                    CM12ApplicationList.Add (application);
                    Logger.AddLine ();
                }
            } catch (NullReferenceException e) {
                Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
            } catch (Exception e) {
                Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                err.Add (MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
            }
            return err;
        }
        #endregion
        #region "ESP_Module: LocalUsers Details"
        /// <summary>
        /// Appends one LocalUser_T per local account from Win32_UserAccount, unless the machine's
        /// DomainRole marks it as a domain controller, in which case nothing is collected. Each
        /// property is read on its own, so a failure leaves only that field at its default.
        /// WellKnownUser is derived first from the SID and then from the account name.
        /// </summary>
        public static List<string> ESP_LocalUserDetails (ref List<LocalUser_T> LocalUserList) {
            List<string> err = new List<string>();
            try {
                // The outer loop runs over Win32_ComputerSystem results only to read DomainRole;
                // the user query runs once for each row that is not skipped.
                foreach (ManagementObject role in (new ManagementObjectSearcher(new ManagementScope(RalratoUtils.cimv2Scope), new WqlObjectQuery("select DomainRole from Win32_ComputerSystem"))).Get()) {
                    // Convert.ToInt32 accepts the boxed integer WMI returns for DomainRole; a null
                    // value converts to 0 and is not skipped.
                    if ((Convert.ToInt32(role["DomainRole"]) == 4) || (System.Convert.ToInt32(role["DomainRole"]) == 5)) {
                        //if computer is Backup or Primary Domain Controller skip it
                        Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": Skipping Domain Controller", 1);
                        continue;
                    } else {
                        try {
                            // LocalAccount = true limits the query to accounts defined on this
                            // machine.
                            ManagementObjectSearcher useracct = new ManagementObjectSearcher(new ManagementScope(RalratoUtils.cimv2Scope), new WqlObjectQuery("select * from Win32_UserAccount where LocalAccount = true"));
                            foreach (ManagementObject o in useracct.Get()) {
                                LocalUser_T user;
                                
                                try {
                                    // The null-conditional reads keep this log line from throwing
                                    // when Domain or Name is null.
                                    Logger.AddLine ("....User: " + o["Domain"]?.ToString () + "\\" + o["Name"]?.ToString (), 1);
                                } catch (NullReferenceException e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                    err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                    continue;
                                } catch (Exception e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                    err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                    continue;
                                }
                                user = new LocalUser_T ();
                                // Domain and Name have no handler of their own: if either throws,
                                // control goes to the handler around the whole user query, and
                                // users not yet read are not collected.
                                user.Domain = o["Domain"].ToString ();
                                user.Name = o["Name"].ToString ();
                                
                                #region "Caption"
                                Logger.AddLine ("........Get Caption", 1);
                                try {
                                    // Caption, Description and FullName are stored as text; a null
                                    // value throws on ToString, is recorded, and leaves the field
                                    // unset.
                                    user.Caption = o["Caption"].ToString ();
                                } catch (NullReferenceException e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                    err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                    err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }
                                Logger.AddVLine ("............Value: " + user.Caption, 1);
                                #endregion
                                #region "Description"
                                Logger.AddLine ("........Get Description", 1);
                                try {
                                    user.Description = o["Description"].ToString ();
                                } catch (NullReferenceException e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                    err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                    err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }
                                Logger.AddVLine ("............Value: " + user.Description, 1);
                                #endregion
                                #region "Disabled"
                                Logger.AddLine ("........Get Disabled", 1);
                                try {
                                    // Boolean WMI properties are unboxed as bool and stored as the
                                    // text "True" or "False"; a null value throws and is recorded.
                                    user.Disabled = ((bool)o["Disabled"]).ToString ();
                                } catch (NullReferenceException e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                    err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                    err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }
                                Logger.AddVLine ("............Value: " + user.Disabled, 1);
                                #endregion
                                #region "FullName"
                                Logger.AddLine ("........Get FullName", 1);
                                try {
                                    user.FullName = o["FullName"].ToString ();
                                } catch (NullReferenceException e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                    err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                    err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }
                                Logger.AddVLine ("............Value: " + user.FullName, 1);
                                #endregion
                                #region "Lockout"
                                Logger.AddLine ("........Get Lockout", 1);
                                try {
                                    user.Lockout = ((bool)o["Lockout"]).ToString ();
                                } catch (NullReferenceException e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                    err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                    err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }
                                Logger.AddVLine ("............Value: " + user.Lockout, 1);
                                #endregion
                                #region "PasswordChangeable"
                                Logger.AddLine ("........Get PasswordChangeable", 1);
                                try {
                                    user.PasswordChangeable = ((bool)o["PasswordChangeable"]).ToString ();
                                } catch (NullReferenceException e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                    err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                    err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }
                                Logger.AddVLine ("............Value: " + user.PasswordChangeable, 1);
                                #endregion
                                #region "PasswordExpires"
                                Logger.AddLine ("........Get PasswordExpires", 1);
                                try {
                                    user.PasswordExpires = ((bool)o["PasswordExpires"]).ToString ();
                                } catch (NullReferenceException e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                    err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                    err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }
                                Logger.AddVLine ("............Value: " + user.PasswordExpires, 1);
                                #endregion
                                #region "SID"
                                Logger.AddLine ("........Get SID", 1);
                                try {
                                    // SID is read before WellKnownUser, which depends on it; if
                                    // SID holds null, the Split in the next block throws and
                                    // WellKnownUser is left unset.
                                    user.SID = o["SID"].ToString ();
                                } catch (NullReferenceException e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                    err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                    err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }
                                Logger.AddVLine ("............Value: " + user.SID, 1);
                                #endregion
                                #region "WellKnownUser"
                                Logger.AddLine ("........Get WellKnownUser", 1);
                                try {
                                    // Get last element of SID, split off of '-'. A few well known SIDS
                                    // Administrator, Guest, and krbtgt are hard-coded. All other local 
                                    // accounts are compared to RalratoUtils.WellKnownUserAccounts
                                    string[] usrSID = user.SID.Split ('-');
                                    // The last dash-separated part is compared with three suffix
                                    // constants, and the whole SID with three full SIDs. For
                                    // S-1-5-21-1-2-3-1001 the last part is 1001, so the account
                                    // counts as well known only if a suffix constant equals 1001
                                    // or the full SID matches.
                                    if ( (usrSID[usrSID.Length-1] == RalratoUtils.AdministratorSIDSuffix) || 
                                         (usrSID[usrSID.Length - 1] == RalratoUtils.GuestSIDSuffix) ||
                                         (usrSID[usrSID.Length - 1] == RalratoUtils.KrbtgtSIDSuffix) ||
                                         (user.SID == RalratoUtils.CreatorOwnerSID.Value) ||
                                         (user.SID == RalratoUtils.InteractiveSID.Value) ||
                                         (user.SID == RalratoUtils.AnonymousSID.Value) ) {
                                            // true.ToString() gives "True", the same text form the
                                            // other flags use.
                                            user.WellKnownUser = true.ToString ();
                                    }
                                    // Second check for well known users by name
                                    // This should get run after the SID checks.
                                    if (!Convert.ToBoolean(user.WellKnownUser)) {   // no need to reparse already known well known users
                                        foreach (String WKULocalUser in RalratoUtils.WellKnownUserAccounts) {
                                            // The account name is lowered before comparing, so
                                            // entries in WellKnownUserAccounts must be lower case
                                            // to match.
                                            if (user.Name.ToLower () == WKULocalUser) {
                                                user.WellKnownUser = true.ToString ();                                            
                                            }
                                        }
                                    }
                                    
                                    
                                } catch (NullReferenceException e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                    err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                    err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }
                                Logger.AddVLine ("............Value: " + user.WellKnownUser, 1);
                                #endregion
                                // The record is added even when some of the property reads above
                                // failed.
                                user.__exists = true;
                                LocalUserList.Add (user);
                                Logger.AddLine ();
                            }
                        } catch (Exception e) {
                            Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                            err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        }
                    }
                }
            } catch (Exception e) {
                Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }
            return err;
        }
        #endregion
        #region "ESP_Module: LocalGroup Details"
        /// <summary>
        /// Builds one LocalGroup_T per membership of a local group, unless the machine is a domain
        /// controller. A first pass queries Win32_Group for local groups and, for each,
        /// Win32_GroupUser for its members, packing group name, member object path, member SID and
        /// well-known flag into one "!"-separated string. A second pass splits those strings and
        /// the member path into domain, name, local-or-domain type and account category. Each
        /// membership has its own try, so one unusable entry is recorded and skipped.
        /// </summary>
        public static List<string> ESP_LocalGroupDetails (ref List<LocalGroup_T> LocalGroupList) {
            List<string> err = new List<string>();
            // The machine name serves as the group's Domain in the association query, so members
            // are looked up only for groups whose Domain equals this name.
            string MachineName = System.Environment.MachineName;
            try {
                #region "foreach"
                foreach (ManagementObject role in (new ManagementObjectSearcher(new ManagementScope(RalratoUtils.cimv2Scope), new WqlObjectQuery("select DomainRole from Win32_ComputerSystem"))).Get()) {
                    // Same DomainRole test as in ESP_LocalUserDetails; a controller yields no
                    // group records.
                    if ((Convert.ToInt32(role["DomainRole"]) == 4) || (System.Convert.ToInt32(role["DomainRole"]) == 5)) {
                        //if computer is Backup or Primary Domain Controller skip it
                        Logger.AddLine (MethodBase.GetCurrentMethod ().Name + ": Skipping Domain Controller", 1);
                        continue;
                    } else {
                        // Holds the packed strings of the first pass; it is created per
                        // Win32_ComputerSystem row and read by the parse loop below.
                        List<string> grouplist = new List<string>();
                        try {
                            Logger.AddLine ("....Searching Local Groups", 1);
                            ManagementObjectSearcher localgroups = new ManagementObjectSearcher(new ManagementScope(RalratoUtils.cimv2Scope), new WqlObjectQuery("select * from win32_group where localaccount=1"));
                            foreach (ManagementObject o in localgroups.Get()) {
                                try {
                                    Logger.AddLine ("........Found Group: " + (string)o["Name"], 1);
                                    WqlObjectQuery localgroupusers = new WqlObjectQuery("select PartComponent from win32_groupuser where GroupComponent=\"Win32_Group.Domain='" + MachineName + "',Name='" + (string)o["Name"] + "'\"");
                                    ManagementObjectSearcher lgusers = new ManagementObjectSearcher(new ManagementScope(RalratoUtils.cimv2Scope), localgroupusers);
                                    foreach (ManagementObject LocalGroupUser in lgusers.Get()) {
                                        try {
                                            // PartComponent is a WMI object path. For
                                            // \\HOST\root\cimv2:Win32_UserAccount.Domain="DOM",Name="ann",
                                            // splitting on double quotes gives the prefix ending
                                            // in Domain=, then DOM, then ,Name=, then ann. Parts 1
                                            // and 3 are the member's domain and name, and part 0
                                            // holds the class.
                                            string[] arrLgUserParts = LocalGroupUser["PartComponent"].ToString().Split('\"');
                                            // Joins domain and name as DOM\ann, the form
                                            // GetGroupSID splits on the backslash.
                                            string groupUserAccount = arrLgUserParts[1]+"\\"+arrLgUserParts[3];
                                            Logger.AddLine ("............Found Group User: " + groupUserAccount, 1);
                                            string strSID = "";
                                            string strWellKnown = "";
                                            // GetGroupSID fills strSID and strWellKnown; both
                                            // start empty, so a member whose SID is not found
                                            // keeps an empty SID, and strWellKnown stays empty
                                            // only if GetGroupSID fails before setting its
                                            // default.
                                            GetGroupSID(groupUserAccount,arrLgUserParts[0], ref strSID, ref strWellKnown);
                        
                                            // The four fields are joined with "!", and the parse
                                            // below expects exactly this order: group name, full
                                            // PartComponent path, SID, well-known flag.
                                            grouplist.Add((string)o["Name"] + "!" +
                                                           LocalGroupUser["PartComponent"]?.ToString() + "!" +
                                                           strSID + "!" +
                                                           strWellKnown);

                                        } catch (NullReferenceException e) {
                                            Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                            err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                        } catch (Exception e) {
                                            Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                            err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                        }

                                    }
                                } catch (NullReferenceException e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                    err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                    err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }

                            }
                        } catch (NullReferenceException e) {
                            Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                            err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        } catch (Exception e) {
                            Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                            err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        }
                        // The parse pass runs after the group queries of this row are finished,
                        // over the strings gathered in grouplist.
                        Logger.AddLine ();

                        //Now to clean up the results. Seperate value by comma, take the last value after "Name"
                        foreach (string gitem in grouplist) {
                            try {
                                LocalGroup_T localgroup = new LocalGroup_T();
                                // Traced with the member path above: element 1 is the full path,
                                // and splitting it on commas leaves
                                // \\HOST\root\cimv2:Win32_UserAccount.Domain="DOM" and Name="ann".
                                string[] gitemdata = gitem.Split('!');
                                string localgroupname = gitemdata[0];
                                string[] grpdata = gitemdata[1].Split(',');
                                // Splitting the first part on backslashes gives two empty strings,
                                // HOST, root, and cimv2:Win32_UserAccount.Domain="DOM", so element
                                // 2 is the host and element 4 holds class and domain.
                                string[] UserAccountArray = grpdata[0].Split('\\');
                                // Element 4 split on double quotes gives
                                // cimv2:Win32_UserAccount.Domain= and DOM. The second is the
                                // member's domain, and the first, kept in LocalAccountArray, picks
                                // the category below. Name="ann" split the same way gives ann.
                                string userdomain = (UserAccountArray[4].Split('\"'))[1];
                                string username = (grpdata[1].Split('\"'))[1];
                                string LocalAccountArray = (UserAccountArray[4].Split('\"'))[0];
                                Logger.AddLine ("....Group User: " + userdomain+"\\"+username, 1);
                                
                                // A member whose domain equals the host name, compared
                                // case-insensitively, is typed Local; any other domain, DOM in the
                                // example, gives Domain.
                                if (UserAccountArray[2].ToLower () == userdomain.ToLower ()) {
                                    localgroup.Type = "Local";
                                } else {
                                    localgroup.Type = "Domain";
                                }
                                Logger.AddLine ("........Type: " + localgroup.Type, 1);

                                localgroup.UserDomain = userdomain;
                                Logger.AddLine ("........UserDomain: " + localgroup.UserDomain, 1);

                                localgroup.UserName = username;
                                Logger.AddLine ("........UserName: " + localgroup.UserName, 1);
                                
                                localgroup.LocalGroupName = localgroupname;
                                Logger.AddLine ("........LocalGroupName: " + localgroup.LocalGroupName, 1);
                                
                                // The SID and well-known flag are copied as GetGroupSID produced
                                // them; a member whose SID was not found has an empty SID here.
                                localgroup.SID = gitemdata[2];
                                Logger.AddLine ("........LocalGroupSID: " + localgroup.SID, 1);
                                
                                localgroup.WellKnownGroup = gitemdata[3];
                                Logger.AddLine("........LocalGroup Well Known: " + localgroup.WellKnownGroup, 1);
                                
                                // The lowered class prefix chooses the category: user account,
                                // group or system account. Any other class, or a path from a
                                // namespace other than cimv2, gives "unknown".
                                switch (LocalAccountArray.ToLower ()) {
                                    case "cimv2:win32_useraccount.domain=":
                                        localgroup.Category = "User Account";
                                        break;
                                    case "cimv2:win32_group.domain=":
                                        localgroup.Category = "Group";
                                        break;
                                    case "cimv2:win32_systemaccount.domain=":
                                        localgroup.Category = "System Account";
                                        break;
                                    default:
                                        localgroup.Category = "unknown";
                                        break;
                                    }
                                Logger.AddLine ("........Category: " + localgroup.Category, 1);
                                


                                // The record is added only after every split above succeeded; an
                                // entry whose path lacks the expected shape throws
                                // IndexOutOfRangeException and is recorded instead.
                                localgroup.__exists = true;
                                LocalGroupList.Add(localgroup);
                                Logger.AddLine();
                            } catch (NullReferenceException e) {
                                Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            } catch (Exception e) {
                                Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            }

                        }
                    }
                #endregion
                }
            } catch (NullReferenceException e) {
                Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            } catch (Exception e) {
                Logger.AddLine (MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                err.Add (MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }
            return err;
        }

        /// <summary>
        /// Looks up the SID of a group member and decides whether it is well known. sInfoIn is
        /// domain\name, and sClass is the part of the member's object path before the first double
        /// quote, from which the WMI class name is cut. The query result goes to sSID; sWellKnown
        /// is set to "False" and then raised to "True" by a list of three-character endings, a list
        /// of full SIDs, or a name list. Errors are logged only, leaving the outputs as far as they
        /// got.
        /// </summary>
        private static void GetGroupSID(string sInfoIn, string sClass, ref string sSID, ref string sWellKnown) {
            
            try {
                WqlObjectQuery grpQuery;
                string[] arrInfoSplit;
                string[] arrClassSplit;
                arrInfoSplit = sInfoIn.Split('\\');
                    
                // From \\HOST\root\cimv2:Win32_UserAccount.Domain= the part after the colon is
                // Win32_UserAccount.Domain=, and the part of that before the dot is the class to
                // query.
                arrClassSplit = sClass.Split(':');
                sClass = arrClassSplit[1];
                    
                arrClassSplit = sClass.Split('.');
                // Single quotes in domain and name are escaped with a backslash, as a
                // single-quoted WQL string needs, giving select SID from Win32_UserAccount where
                // Domain='DOM' and Name='ann'.
                grpQuery = new WqlObjectQuery("select SID from " + arrClassSplit[0] + " where Domain='" + arrInfoSplit[0].Replace("'", "\\'") + "' and Name='" + arrInfoSplit[1].Replace("'", "\\'") + "'");
                ManagementObjectSearcher sSIDquery = new ManagementObjectSearcher(new ManagementScope(RalratoUtils.cimv2Scope), grpQuery);
                    
                // If several rows come back, the SID of the last one is kept.
                foreach (ManagementObject sSIDItem in sSIDquery.Get()) {
                    sSID = sSIDItem["SID"].ToString();
                }
                sWellKnown = "False";
                // With no row found, sSID still holds the empty string the caller passed, and the
                // method returns with sWellKnown "False".
                if (sSID != null && sSID.Length == 0) {
                    return;
                }
                // Takes the last three characters of the SID text, not its last dash-separated
                // part, so a SID ending in -1500 yields the same 500 as one ending in -500. A SID
                // shorter than three characters makes Substring throw, and the handler leaves
                // sWellKnown at "False".
                string strTest = sSID.Substring(sSID.Length - 3);
                switch (strTest) {
                    case "500":
                        sWellKnown = "True";
                        break;
                    case "501":
                        sWellKnown = "True";
                        break;
                    case "502":
                        sWellKnown = "True";
                        break;
                    case "503":
                        sWellKnown = "True";
                        break;
                    case "512":
                        sWellKnown = "True";
                        break;
                    case "513":
                        sWellKnown = "True";
                        break;
                    case "515":
                        sWellKnown = "True";
                        break;
                    case "519":
                        sWellKnown = "True";
                        break;
                    case "544":
                        sWellKnown = "True";
                        break;
                    case "545":
                        sWellKnown = "True";
                        break;
                    case "547":
                        sWellKnown = "True";
                        break;
                    case "548":
                        sWellKnown = "True";
                        break;
                    case "549":
                        sWellKnown = "True";
                        break;
                    case "550":
                        sWellKnown = "True";
                        break;
                    case "551":
                        sWellKnown = "True";
                        break;
                }

                // Exact matches against a short list of full SID strings also give "True".
                switch (sSID) {
                    case "S-1-5":
                        sWellKnown = "True";
                        break;
                    case "S-1-5-2":
                        sWellKnown = "True";
                        break;
                    case "S-1-5-6":
                        sWellKnown = "True";
                        break;
                    case "S-1-5-18":
                        sWellKnown = "True";
                        break;
                    case "S-1-5-19":
                        sWellKnown = "True";
                        break;
                    case "S-1-5-20":
                        sWellKnown = "True";
                        break;
                }

                // Finally the domain\name text, lower-cased, is compared with
                // WellKnownGroupAccounts, so those entries must be lower case in the same
                // domain\name form.
                foreach (String WKGlobalUser in RalratoUtils.WellKnownGroupAccounts) {
                    if (sInfoIn.ToLower() == WKGlobalUser) {
                        sWellKnown = "True";
                    }
                }
            } catch (Exception e) {
                Logger.AddLine ("Error in GetGroupSID: " + e.Message, 3);
            }            
        }
        #endregion
        #region "ESP_Module: SQL Details"
        /// <summary>
        /// Reads one string value for a SQL Server instance folder from HKEY_LOCAL_MACHINE through
        /// StdRegProv and returns it, or null when the call throws, with the message then appended
        /// to err. The path is the SQL Server key plus the instance folder plus subPath; for
        /// instance folder INST1 and subPath \Setup, the value is read from the INST1\Setup subkey.
        /// </summary>
        private static string GatherRegInformation(ref List<string> err, ArchType arch ,string strInstance, string subPath, string strValue) {
            ManagementClass registry = new ManagementClass(new ManagementScope(RalratoUtils.defaultScope), new ManagementPath("StdRegProv"), null);
            string mPath = @"Software\Microsoft\Microsoft SQL Server\" + strInstance + subPath;
            // ArchType.x86 switches to the Wow6432Node branch, where 32-bit registrations are
            // kept; the rest of the path and the value name stay the same.
            if (arch == ArchType.x86)  {
                mPath = @"Software\Wow6432Node\Microsoft\Microsoft SQL Server\" + strInstance + subPath;
            }
            object[] param = new object[4];
            param[0] = RalratoUtils.HKEY_LOCAL_MACHINE;
            param[1] = mPath;
            param[2] = strValue;
            param[3] = null;
            string retVal = null;
            try {
                registry.InvokeMethod("GetStringValue", param);
                retVal = (string)param[3];
            } catch (NullReferenceException e) {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            } catch (Exception e) {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }

            return retVal;
        }        
        /// <summary>
        /// Reports whether a record in sqlList has __exists set and an SQLInstance equal to value;
        /// a null value is never a duplicate. The comparison is case-sensitive.
        /// </summary>
        private static bool CheckForDuplicate (ref List<SQL_T> sqlList, string value) {
            // Records with __exists false are ignored by the comparison.
            if (value != null) {
                foreach (SQL_T sqlItem in sqlList) {
                    if (sqlItem.__exists) {
                        if (sqlItem.SQLInstance == value) {
                            return true;
                        }
                    }
                }
            }
            return false;
        }
        /// <summary>
        /// Lists SQL Server instances for one registry view and appends one SQL_T per new one.
        /// Under Instance Names, the OLAP, RS and SQL subkeys each hold values. The data of each
        /// value, not its name, is used as the instance identifier and as the folder for the Setup
        /// and TCP reads. Errors go into err, and the caller's list keeps the records from earlier
        /// calls.
        /// </summary>
        private static void GetRegList (ref List<string> err, ref List<SQL_T> SQLList, ArchType arch) {
            Logger.AddLine("....Searching for " + arch.ToString() + " SQL Server instances", 1);
            string componentType;
            ManagementClass registry = new ManagementClass(new ManagementScope(RalratoUtils.defaultScope), new ManagementPath("StdRegProv"), null);
            string mPath = @"Software\Microsoft\Microsoft SQL Server\Instance Names";
            if (arch == ArchType.x86) {
                mPath = @"Software\Wow6432Node\Microsoft\Microsoft SQL Server\Instance Names";
            }
            object[] param = new object[4];
            param[0] = RalratoUtils.HKEY_LOCAL_MACHINE;
            param[1] = mPath;
            param[2] = null;
            param[3] = null;
            // If EnumKey throws, names stays null, and the foreach below throws
            // NullReferenceException, which the outermost handler records.
            string[] names = null;

            try {
                registry.InvokeMethod("EnumKey", param);
                names = (string[])param[2];
            } catch (NullReferenceException) {
                Logger.AddLine("Instances do not exist.", 1);
            } catch (Exception e) {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }

            try {
                foreach (string nReg in names) {
                    // Only these three subkeys are component lists. Any other subkey under
                    // Instance Names is ignored. Key names compare in any case, as the registry
                    // does (Mono's returns them lower-cased).
                    if (nReg.ToUpper() == "OLAP") {
                        componentType = "Analysis Services";
                    } else if (nReg.ToUpper() == "RS") {
                        componentType = "Reporting Services";
                    } else if (nReg.ToUpper() == "SQL") {
                        componentType = "SQL Server";
                    } else {
                        continue;
                    }
                    Logger.AddLine("........Found instances of " + arch.ToString() + " " +  componentType, 1);
                    // The value names under this component subkey are listed next; element 2 then
                    // holds them and is overwritten with each name in turn for GetStringValue.
                    string innerPath = mPath + "\\" + nReg;
                    param[1] = innerPath;
                    string[] innerNames = null;
                    try {
                        // EnumValues returns the value names in element 2; element 3 receives
                        // their types, which are not used.
                        registry.InvokeMethod("EnumValues", param);
                        innerNames = (string[])param[2];
                    } catch (NullReferenceException e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddLine("............Enumerating instances", 1);
                    
                    try {
                        // A null innerNames throws here and is recorded after the loop; the next
                        // component subkey is still tried.
                        foreach (string instance in innerNames) {
                            Logger.AddLine("................Value name: " + instance, 1);
                            param[2] = instance;
                            // refValue stays null if the read fails; a null is never a duplicate,
                            // so a record is still made with a null instance.
                            string refValue = null;
                            try {
                                registry.InvokeMethod("GetStringValue", param);
                                refValue = (string)param[3];
                            } catch (NullReferenceException e) {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            } catch (Exception e) {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            }
                            // A value whose data equals the SQLInstance of a record already in the
                            // list, from this call or from the earlier x64 call, is skipped.
                            if (!(CheckForDuplicate(ref SQLList, refValue))) {
                                SQL_T SQLInstance = new SQL_T();
                                // These two folder names are recorded under the instance name
                                // MSSQLServer, while the Setup lookups below still use the folder
                                // name in refValue.
                                if ((refValue == "MSSQLServerOLAPService") || (refValue == "ReportServer")) {
                                    SQLInstance.SQLInstance = "MSSQLServer";
                                } else {
                                    SQLInstance.SQLInstance = refValue;
                                }
                                Logger.AddLine("................SQL Instance: " + refValue, 1);                                
                                SQLInstance.Component = componentType;
                                Logger.AddLine("....................Getting Edition", 1);
                                // A lookup that returns null leaves the field at the SQL_T default
                                // instead of overwriting it.
                                var tempEdition = GatherRegInformation(ref err, arch, refValue, @"\Setup", "Edition");
                                if (tempEdition != null) {
                                    SQLInstance.Edition = tempEdition;
                                }
                                Logger.AddVLine("........................Value: " + SQLInstance.Edition, 1);
                                Logger.AddLine("....................Getting Version", 1);
                                var tempVersion = GatherRegInformation(ref err, arch, refValue, @"\Setup", "Version");
                                if (tempVersion != null) {
                                    SQLInstance.Version = tempVersion;
                                }
                                Logger.AddVLine("........................Value: " + SQLInstance.Version, 1);
                                Logger.AddLine("....................Getting SQLPath", 1);
                                var tempSQL = GatherRegInformation(ref err, arch, refValue, @"\Setup", "SQLPath");
                                if (tempSQL != null) {
                                    SQLInstance.Directory = tempSQL;
                                }
                                Logger.AddVLine("........................Value: " + SQLInstance.Directory, 1);
                                Logger.AddLine("....................Getting PatchLevel", 1);
                                var tempPatchLevel = GatherRegInformation(ref err, arch, refValue, @"\Setup", "PatchLevel");
                                if (tempPatchLevel != null) {
                                    SQLInstance.PatchLevel = tempPatchLevel;
                                }
                                Logger.AddVLine("........................Value: " + SQLInstance.PatchLevel, 1);
                                Logger.AddLine("....................Getting Collation", 1);
                                var tempCollation = GatherRegInformation(ref err, arch, refValue, @"\Setup", "Collation");
                                if (tempCollation != null) {
                                    SQLInstance.Collation = tempCollation;
                                }
                                Logger.AddVLine("........................Value: " + SQLInstance.Collation, 1);
                                Logger.AddLine("....................Getting TcpPort", 1);
                                // TcpPort is read from the IPAll subkey of the instance's network
                                // settings.
                                var tempTCPPort = GatherRegInformation(ref err, arch ,refValue, @"\MSSQLServer\SuperSocketNetLib\Tcp\IPAll", "TcpPort");
                                if (tempTCPPort != null) {
                                    SQLInstance.TCPPort = tempTCPPort;
                                }
                                Logger.AddVLine("........................Value: " + SQLInstance.TCPPort, 1);
                                SQLInstance.Architecture = arch.ToString ();

                                // The record is marked present before it is added, which lets
                                // CheckForDuplicate see it when later values are checked.
                                SQLInstance.__exists = true;
                                SQLList.Add(SQLInstance);
                                Logger.AddLine();
                            }
                        }
                    } catch (NullReferenceException e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                }
            } catch (NullReferenceException e) {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            } catch (Exception e) {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }
        }
        /// <summary>
        /// Runs the 64-bit view first and the 32-bit view second, so an instance whose data matches
        /// in both is recorded once, from the x64 pass.
        /// </summary>
        public static List<string> ESP_SQLDetails (ref List<SQL_T> SQLList) {
            List<string> err = new List<string>();
            Logger.AddLine("....Beginning search for SQL Server instances", 1);
            GetRegList(ref err, ref SQLList, ArchType.x64);
            GetRegList(ref err, ref SQLList, ArchType.x86);
                        
            return err;
        }

        #endregion
        #region "ESP_Module: SQL Server Databases"
        /// <summary>
        /// Returns the WMI namespaces to query for SQL Server data: MicrosoftSQLServer under
        /// rootScope if it exists, and each child of Microsoft\SqlServer under rootScope whose name
        /// contains ComputerManagement. It walks __NAMESPACE instances one level at a time; errors
        /// are added to err and the paths found so far are returned.
        /// </summary>
        private static List<string> GetWMIProviderList(ref List<string> err) {
            List<string> provList = new List<string>();
            Logger.AddLine("....Getting SQL Server Provider List", 1);
            try {
                // __NAMESPACE instances list the child namespaces of the namespace they are read
                // from.
                ManagementClass provider = new ManagementClass(new ManagementScope(RalratoUtils.rootScope), new ManagementPath("__NAMESPACE"), null);
                ManagementObjectCollection instances = provider.GetInstances();
                foreach (ManagementObject instance in instances) {
                    string pName = null;
                    try {
                        pName = instance["Name"].ToString();
                    } catch (NullReferenceException e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        continue;
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        continue;
                    }
                    // Only these two top-level names are of interest; any other namespace falls
                    // through the switch and is ignored.
                    switch (pName) {
                        case "MicrosoftSQLServer":
                            Logger.AddLine("........Found Provider: " + pName, 1);
                            // The full namespace path is stored, built from rootScope and the
                            // child name.
                            provList.Add(RalratoUtils.rootScope + "\\" + pName);
                            break;

                        case "Microsoft":
                            try {
                                // For the Microsoft namespace the search goes two levels down, to
                                // its SqlServer child and then to that child's children.
                                ManagementClass innerProvider = new ManagementClass(new ManagementScope(RalratoUtils.rootScope + "\\" + pName), new ManagementPath("__NAMESPACE"), null);
                                ManagementObjectCollection innerInstances = innerProvider.GetInstances();
                                foreach (ManagementObject innerInstance in innerInstances) {
                                    string innerPName = null;
                                    try {
                                        innerPName = innerInstance["Name"].ToString();
                                    } catch (NullReferenceException e) {
                                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                        continue;
                                    } catch (Exception e) {
                                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                        continue;
                                    } 
                                    if (innerPName == "SqlServer") {
                                        try {
                                            ManagementClass innerInnerProvider = new ManagementClass(new ManagementScope(RalratoUtils.rootScope + "\\" + pName + "\\" + innerPName), new ManagementPath("__NAMESPACE"), null);
                                            ManagementObjectCollection innerInnerInstances = innerInnerProvider.GetInstances();
                                            foreach (ManagementObject innerInnerInstance in innerInnerInstances) {
                                                string innerInnerPName = null;
                                                try {
                                                    innerInnerPName = innerInnerInstance["Name"].ToString();
                                                } catch (NullReferenceException e) {
                                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                                } catch (Exception e) {
                                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                                }
                                                // Each child whose name contains ComputerManagement
                                                // adds its own path.
                                                if (innerInnerPName.Contains("ComputerManagement")) {
                                                    Logger.AddLine("........Found Provider: " + innerInnerPName, 1);
                                                    provList.Add(RalratoUtils.rootScope + "\\" + pName + "\\" + innerPName + "\\" + innerInnerPName);
                                                }
                                            }
                                        } catch (NullReferenceException e) {
                                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                        } catch (Exception e) {
                                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                        }
                                    }
                                }
                            } catch (NullReferenceException e) {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            } catch (Exception e) {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            }
                            break;
                    }
                }
            } catch (NullReferenceException e) {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            } catch (Exception e) {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }
            // An empty list comes back when no SQL namespace is present; the caller then relies on
            // the registry route alone.
            return provList;
        }
        /// <summary>
        /// Connects to the master database of one instance, lists its databases from sysdatabases
        /// ordered by name, and appends one Database_T per row with its compatibility level.
        /// sqlServer is stored as the server name of each record. Failures are added to err; a
        /// failed connection adds no records.
        /// </summary>
        private static void GatherSQLInformation(ref List<string> err, ref List<Database_T> dbList, String databaseConnection, string sqlServer) {
            string databaseName = "master";
            try {
                // databaseConnection ends with DATABASE=, so appending master completes it; for
                // .\INST1 the string ends in DATA SOURCE=.\INST1;DATABASE=master.
                using (SqlConnection conn = new SqlConnection(databaseConnection + databaseName)) {
                    conn.Open();
                    using (SqlDataAdapter da = new SqlDataAdapter("select name, CmptLevel from sysdatabases order by name", conn)) {
                        using (DataSet DS = new DataSet()) {
                            try {
                                // A failed Fill is recorded here and leaves the DataSet without
                                // tables, so Tables[0] below throws and is recorded by the handler
                                // after the loop.
                                da.Fill(DS);
                            } catch (Exception e) {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            }
                            try {
                                // len takes the row count once; the loop adds at most one record
                                // per row.
                                for (int i = 0, len = DS.Tables[0].Rows.Count; i < len; i++) {
                                    Database_T New_db = new Database_T();
                                    New_db.SQLServerName = sqlServer;
                                    try {
                                        // The query selects the column as name; DataRow lookup by
                                        // column name falls back to a case-insensitive match, so
                                        // "Name" finds it. A row whose name cannot be read is
                                        // skipped.
                                        New_db.DatabaseName = DS.Tables[0].Rows[i].Field<string>("Name");
                                    } catch (NullReferenceException e) {
                                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                        continue;
                                    } catch (Exception e) {
                                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                        continue;
                                    }
                                    Logger.AddLine("........Database: " + New_db.DatabaseName, 1);
                                    try {
                                        // Field<byte> needs the column to come back as a byte; any
                                        // other type throws InvalidCastException, which is
                                        // recorded, and the database is still added without a
                                        // level.
                                        New_db.CompatibilityLevel = DS.Tables[0].Rows[i].Field<byte>("CmptLevel").ToString();
                                    } catch (NullReferenceException e) {
                                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                    } catch (Exception e) {
                                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                    }
                                    Logger.AddLine("........Compatibility Level: " + New_db.CompatibilityLevel, 1);

                                    // Records from this route carry the server name the caller
                                    // passed, such as "." or .\INST1.
                                    New_db.__exists = true;
                                    dbList.Add(New_db);
                                    Logger.AddLine();
                                }
                            } catch (Exception e) {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            }
                            DS.Dispose();
                        }
                        da.Dispose();
                    }
                    try {
                        // Close is called inside its own handler so that an error on closing is
                        // recorded separately from the query errors.
                        conn.Close();
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                }
            } catch (Exception e) {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }
        }        
        /// <summary>
        /// Returns the value names found under Instance Names\SQL in one registry view. Unlike
        /// GetRegList it keeps the value names themselves, not their data, and looks at no other
        /// component subkey. Errors go to err, and an empty list comes back when nothing is found.
        /// </summary>
        private static List<string> GetRegDatabases (ref List<string> err, ArchType arch) {
            List<string> regList = new List<string>();
            Logger.AddLine("....Checking for additional " + arch.ToString() + " SQL Server database instances", 1);
            ManagementClass registry = new ManagementClass(new ManagementScope(RalratoUtils.defaultScope), new ManagementPath("StdRegProv"), null);
            string mPath = @"Software\Microsoft\Microsoft SQL Server\Instance Names";
            if (arch == ArchType.x86) {
                mPath = @"Software\Wow6432Node\Microsoft\Microsoft SQL Server\Instance Names";
            }
            object[] param = new object[4];
            param[0] = RalratoUtils.HKEY_LOCAL_MACHINE;
            param[1] = mPath;
            param[2] = null;
            param[3] = null;
            string[] names = null;

            Logger.AddLine("........Enumerating instances", 1);
            try {
                // If EnumKey throws, names stays null; the foreach then throws, that is recorded,
                // and the list stays empty.
                registry.InvokeMethod("EnumKey", param);
                names = (string[])param[2];
            } catch (NullReferenceException) {
                Logger.AddLine("Additional Instances do not exist.", 1);
            } catch (Exception e) {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }
            try {
                foreach (string name in names) {
                    Logger.AddVLine("............Found: " + name, 1);
                    // The comparison is on the upper-cased key name, so sql or Sql also match.
                    if (name.ToUpper() == "SQL") {
                        string innerPath = mPath + "\\" + name;
                        param[1] = innerPath;
                        string[] innerNames = null;
                        try {
                            registry.InvokeMethod("EnumValues", param);
                            innerNames = (string[])param[2];
                        } catch (NullReferenceException e) {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        } catch (Exception e) {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        }
                        try {
                            // The value names are added as found; repeats are sorted out later by
                            // the caller's dupCheck.
                            foreach (string strInstance in innerNames) {
                                Logger.AddLine("................Found " + name + " instance: " + strInstance, 1);
                                regList.Add(strInstance);
                            }
                        } catch (NullReferenceException e) {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        } catch (Exception e) {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        }
                    }
                }
            } catch (NullReferenceException e) {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            } catch (Exception e) {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }
            return regList;
        }        
        /// <summary>
        /// Builds the database list from two sources. First, for each SQL WMI namespace from
        /// GetWMIProviderList: MicrosoftSQLServer yields MSSQL_Database rows directly, and the
        /// ComputerManagement namespaces yield SQL service names whose instances are queried
        /// through their master database. Then the instances named in the registry for both views
        /// are queried. dupCheck holds every connection string already used, so an instance reached
        /// by several routes is queried once.
        /// </summary>
        public static List<string> ESP_DatabaseDetails (ref List<Database_T> DatabaseList) {
            List<string> err = new List<string>();
            // The connection string is built as conn_1 plus a data source plus conn_2, with
            // integrated Windows authentication; GatherSQLInformation appends the database name,
            // and tempInstance "." names the local default instance.
            string conn_1 = "Integrated Security=SSPI;Persist Security Info=False;DATA SOURCE=";
            string conn_2 = ";DATABASE=";
            string tempInstance = ".";
            string databaseConnection = conn_1 + tempInstance + conn_2;
            // Errors from the namespace search go straight into this method's err list.
            List<string> hvSQLProviders = GetWMIProviderList(ref err);
            List<string> dupCheck = new List<string>();

            Logger.AddLine("....Getting database information", 1);
            try {
                foreach (string sqlProvider in hvSQLProviders) {
                    // The MicrosoftSQLServer namespace exposes databases as WMI objects, read
                    // directly; any other entry in the list is a ComputerManagement namespace that
                    // describes services.
                    if (sqlProvider == RalratoUtils.rootScope + "\\MicrosoftSQLServer") {
                        string[] splitProv = sqlProvider.Split('\\');
                        Logger.AddLine("....Getting database information from '" + splitProv[splitProv.Length - 1] + "' provider", 1);
                        try {
                            // These rows are added without touching dupCheck.
                            ManagementObjectSearcher sql2005 = new ManagementObjectSearcher(new ManagementScope(sqlProvider), new WqlObjectQuery("select CompatibilityLevel, Name, SQLServerName from MSSQL_Database"));
                            foreach (ManagementObject db in sql2005.Get()) {
                                Database_T database = new Database_T();                                
                                Logger.AddLine("........Get SQLServer", 1);
                                try {
                                    database.SQLServerName = db["SQLServerName"].ToString();
                                } catch (NullReferenceException e) {
                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }
                                Logger.AddVLine("............Value: " + database.SQLServerName, 1);
                                Logger.AddLine("........Get DatabaseName", 1);
                                try {
                                    database.DatabaseName = db["Name"].ToString();
                                } catch (NullReferenceException e) {
                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }
                                Logger.AddVLine("............Value: " + database.DatabaseName, 1);
                                Logger.AddLine("........Get CompatibilityLevel", 1);
                                try {
                                    database.CompatibilityLevel = db["CompatibilityLevel"].ToString();
                                } catch (NullReferenceException e) {
                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }
                                Logger.AddVLine("............Value: " + database.CompatibilityLevel, 1);
                                database.__exists = true;
                                DatabaseList.Add(database);
                                Logger.AddLine();
                            }
                        } catch (NullReferenceException e) {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        } catch (Exception e) {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        }
                    } else {
                        string[] splitProv = sqlProvider.Split('\\');
                        Logger.AddLine("....Getting database information from '" + splitProv[splitProv.Length - 1] + "' provider", 1);
                        try {
                            // Filtering on SKUNAME gives one advanced-property row per SQL
                            // service, which is used only for the service name.
                            ManagementObjectSearcher instances = new ManagementObjectSearcher(new ManagementScope(sqlProvider), new WqlObjectQuery("select PropertyName, ServiceName from sqlServiceAdvancedProperty where PropertyName ='SKUNAME'"));
                            foreach (ManagementObject instance in instances.Get()) {
                                // tempInst starts at "." for each service, so a service whose name
                                // cannot be read is treated as the default instance.
                                string tempInst = tempInstance;
                                try {
                                    Logger.AddLine("....Found service: " + instance["ServiceName"].ToString(), 1);
                                    // A service name containing MSSQL$ is cut after that marker:
                                    // MSSQL$INST1 gives data source .\INST1. Any other name leaves
                                    // the default ".".
                                    if (instance["ServiceName"].ToString().Contains("MSSQL$")) {
                                        string serv = instance["ServiceName"].ToString();
                                        string subServ = serv.Substring(serv.IndexOf("MSSQL$") + "MSSQL$".Length);
                                        tempInst = tempInstance + "\\" + subServ;
                                    } else {
                                        tempInst = tempInstance;
                                    }
                                } catch (NullReferenceException e) {
                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }
                                try {
                                    // MSSQLSERVER is mapped to "." explicitly.
                                    if (instance["ServiceName"].ToString() == "MSSQLSERVER") {
                                        tempInst = tempInstance;
                                    }
                                } catch (NullReferenceException e) {
                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }

                                // databaseConnection is switched to this instance for the check
                                // and restored afterwards, so it holds the default-instance string
                                // between iterations. The string goes into dupCheck after the
                                // query, and a later service or registry entry naming the same
                                // instance is skipped.
                                string savedConnection = databaseConnection;
                                databaseConnection = conn_1 + tempInst + conn_2;
                                if (!dupCheck.Contains(databaseConnection)) {
                                    GatherSQLInformation(ref err, ref DatabaseList, databaseConnection, tempInst);
                                    dupCheck.Add(databaseConnection);
                                } else {
                                    Logger.AddVLine("....Skipping duplicate: " + tempInst, 1);
                                }
                                databaseConnection = savedConnection;
                            }
                        } catch (NullReferenceException e) {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        } catch (Exception e) {
                            if (e.Message == "Invalid class") {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": sqlServiceAdvancedProperty does not exist.", 2);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": sqlServiceAdvancedProperty does not exist.");
                            } else {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            }
                        }
                    }
                }
            } catch (NullReferenceException e) {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            } catch (Exception e) {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }

            // The registry names for both views are gathered after the WMI pass, so instances
            // already queried there are skipped through dupCheck.
            List<string> registryList64 = GetRegDatabases(ref err, ArchType.x64);
            List<string> registryList32 = GetRegDatabases(ref err, ArchType.x86);
            Logger.AddLine("....Getting database information from additional databases", 1);
            foreach (string service in registryList64) {
                string sqlServer = tempInstance + "\\" + service;
                // The value name MSSQLSERVER maps to the data source "."; any other name becomes
                // .\name, so INST1 gives .\INST1.
                if (service == "MSSQLSERVER") {
                    sqlServer = tempInstance;
                }

                string savedConnection = databaseConnection;
                databaseConnection = conn_1 + sqlServer + conn_2;
                if (!dupCheck.Contains(databaseConnection)) {
                    GatherSQLInformation(ref err, ref DatabaseList, databaseConnection, sqlServer);
                    dupCheck.Add(databaseConnection);
                } else {
                    Logger.AddVLine("....Skipping duplicate: " + sqlServer , 1);
                }
                databaseConnection = savedConnection;
            }
            // The 32-bit names are handled the same way after the 64-bit ones; an instance already
            // seen is skipped.
            foreach (string service in registryList32) {
                string sqlServer = tempInstance + "\\" + service;
                if (service == "MSSQLSERVER") {
                    sqlServer = tempInstance;
                }

                string savedConnection = databaseConnection;
                databaseConnection = conn_1 + sqlServer + conn_2;
                if (!dupCheck.Contains(databaseConnection)) {
                    GatherSQLInformation(ref err, ref DatabaseList, databaseConnection, sqlServer);
                    dupCheck.Add(databaseConnection);
                } else {
                    Logger.AddVLine("....Skipping duplicate: " + sqlServer, 1);
                }
                databaseConnection = savedConnection;
            }

            return err;
        }
        #endregion
        #region "ESP_Module: Share Details"

        /// <summary>
        /// Appends one Share_T per Win32_Share instance with name, caption, path and share type
        /// text. A share whose Name cannot be read is skipped; other failures leave that field at
        /// its default.
        /// </summary>
        public static List<string> ESP_ShareDetails (ref List<Share_T> ShareList) {
            List<string> err = new List<string>();
            ManagementClass shares = new ManagementClass(new ManagementScope(RalratoUtils.cimv2Scope), new ManagementPath("Win32_Share"), null);
            
            try {
                // A failure while enumerating ends the loop through the handlers at the end, and
                // shares already added stay in the list.
                foreach (ManagementObject instance in shares.GetInstances()) {
                    Share_T share = new Share_T();
                    try {
                        share.Name = instance["Name"].ToString();
                    } catch (NullReferenceException e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        continue;
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        continue;
                    }
                    Logger.AddLine("....Share: " + share.Name, 1);

                    #region "Caption"
                    Logger.AddLine ("........Get Caption", 1);
                    try {
                        share.Caption = instance["Caption"].ToString();
                    } catch (NullReferenceException e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine ("............Value: " + share.Caption, 1);
                    #endregion
                    #region "Path"
                    Logger.AddLine ("........Get Path", 1);
                    try {
                        share.Path = instance["Path"].ToString();
                    } catch (NullReferenceException e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine ("............Value: " + share.Path, 1);
                    #endregion
                    #region "Type"
                    Logger.AddLine ("........Get Type", 1);
                    try {
                        // Type comes back as a uint and is translated through the Win32_ShareTypes
                        // lookup; a code the lookup does not hold throws and is recorded, and Type
                        // keeps its default.
                        share.Type = RalratoUtils.Win32_ShareTypes [ (uint)instance["Type"] ];
                    } catch (NullReferenceException e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine ("............Value: " + share.Type, 1);
                    #endregion

                    share.__exists = true;
                    ShareList.Add(share);
                    Logger.AddLine();
                }
            } catch (NullReferenceException e) {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            } catch (Exception e) {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }
            return err;
        }
        #endregion
        #region "ESP_Module: Share Permission Details"

        /// <summary>
        /// Reads share-level permissions through
        /// Win32_LogicalShareSecuritySetting.GetSecurityDescriptor and appends one SharePerm_T per
        /// access control entry, or a single "No DACL" record when the descriptor has no DACL or an
        /// empty one. Default shares, ADMIN$ and IPC$ are skipped. Each entry records trustee name
        /// and domain, allow or deny, and a READ, CHANGE or FULL level derived from the access
        /// mask.
        /// </summary>
        public static List<string> ESP_SharePermDetails (ref List<SharePerm_T> SharePermList) {
            List<string> err = new List<string>();
            // SE_DACL_PRESENT is the control-flag bit tested for a DACL, the two ACE type values
            // tell allow from deny, and the three masks are tested from narrowest to widest below.
            int SE_DACL_PRESENT = 4;
            int ACE_ACCESS_ALLOWED_ACE_TYPE = 0;
            int ACE_ACCESS_DENIED_ACE_TYPE = 1;
            int FULLCTRL = 2032127;
            int CHANGE = 1245631;
            int READ = 1179817;
            // Starts true and becomes false the first time a share's descriptor call fails with
            // Not found. It is never reset, so from then on NullReferenceExceptions in the
            // descriptor block below are not recorded for any later share.
            bool displayErrs = true;
            Logger.AddLine("....Retrieving share list", 1);
            ManagementClass shares = new ManagementClass(new ManagementScope(RalratoUtils.cimv2Scope), new ManagementPath("Win32_Share"), null);
            try {
                foreach (ManagementObject instance in shares.GetInstances()) {
                    string shareName = null; 
                    try {
                        // A share whose Name cannot be read is skipped, as the name is needed for
                        // the security-setting lookup.
                        shareName = instance["Name"].ToString();
                    } catch (NullReferenceException e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        continue;
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        continue;
                    }
                    string shareDescription = null;
                    try {
                        shareDescription = instance["Description"].ToString();
                    } catch (NullReferenceException e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddLine("........Share: " + shareName, 1);
                    // Default shares, ADMIN$ and IPC$ are skipped. If Description could not be
                    // read, shareDescription is null and the share is not taken as a default one.
                    if ((shareDescription?.ToLower() == "default share") || (shareName.ToLower() == "admin$") || (shareName.ToLower() == "ipc$")) {
                        Logger.AddLine("............Skipping.", 1);
                    } else {
                        // The object path has no namespace, so it resolves in ManagementPath's
                        // default namespace, root\cimv2, with the share name quoted as the key.
                        ManagementObject o = new ManagementObject("Win32_LogicalShareSecuritySetting='" + shareName + "'");
                        object[] inParams = new object[1];
                        ManagementBaseObject sdResult = null;
                        try {
                            // GetSecurityDescriptor has one out parameter, the descriptor, which
                            // InvokeMethod writes back into inParams[0]. If the call throws,
                            // sdResult stays null and the DACL test below throws
                            // NullReferenceException.
                            o.InvokeMethod("GetSecurityDescriptor", inParams);
                            sdResult = (ManagementBaseObject)inParams[0];
                        } catch (NullReferenceException e) {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        } catch (Exception e) {
                            // A Not found message is recorded as "No share permissions listed."
                            // and also clears displayErrs; in both branches the raw message is
                            // added to err as well.
                            if (e.Message.Trim() == "Not found") {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + " No share permissions listed.", 2);
                                err.Add(MethodBase.GetCurrentMethod().Name + " No share permissions listed.");
                                displayErrs = false;
                            } else {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                            }
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        }
                        try {
                            // ControlFlags is a uint; AND with SE_DACL_PRESENT is non-zero when
                            // that bit is set, and Convert.ToBoolean turns any non-zero result
                            // into true.
                            if (Convert.ToBoolean((uint)sdResult["ControlFlags"] & SE_DACL_PRESENT)) {
                                try {
                                    // DACL is an array of embedded ACE objects; a null DACL makes
                                    // ACEs.Length throw, and the handler below records it.
                                    ManagementBaseObject[] ACEs = (ManagementBaseObject[])sdResult["DACL"];
                                    
                                    // An empty DACL yields one "No DACL" record, and continue
                                    // moves on to the next share.
                                    if (ACEs.Length == 0) {
                                        Logger.AddLine("............No DACL", 1);
                                        SharePerm_T sharePerms1 = new SharePerm_T();
                                        try {
                                            sharePerms1.ShareName = shareName;
                                        } catch (NullReferenceException e) {
                                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                        } catch (Exception e) {
                                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                        }
                                        // The trustee fields carry the marker text No DACL so such
                                        // records can be told from ones with a real trustee.
                                        sharePerms1.TrusteeName = "No DACL";
                                        sharePerms1.TrusteeDomain = "No DACL";
                                        sharePerms1.__exists = true;
                                        SharePermList.Add(sharePerms1);
                                        continue;
                                    }

                                    // One record per ACE, so a share with three entries yields
                                    // three records.
                                    foreach (ManagementBaseObject ACE in ACEs) {
                                        SharePerm_T sharePerms = new SharePerm_T();
                                        try {
                                            sharePerms.ShareName = shareName;
                                        } catch (NullReferenceException e) {
                                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                            continue;
                                        } catch (Exception e) {
                                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                            continue;
                                        }
                                        ManagementBaseObject Trustee = null;
                                        try {
                                            // Trustee is an embedded object with the account name
                                            // and domain; an ACE without a readable trustee name
                                            // is skipped.
                                            Trustee = (ManagementBaseObject)ACE["Trustee"];
                                        } catch (NullReferenceException e) {
                                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                            continue;
                                        } catch (Exception e) {
                                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                            continue;
                                        }
                                        try {
                                            sharePerms.TrusteeName = Trustee["Name"].ToString();
                                        } catch (NullReferenceException e) {
                                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                            continue;
                                        } catch (Exception e) {
                                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                            continue;
                                        }
                                        Logger.AddLine("............'" + shareName + "' share Trustee: " + sharePerms.TrusteeName , 1);
                                        #region "TrusteeDomain"
                                        Logger.AddLine("................Get Trustee Domain", 1);
                                        try {
                                            // A trustee with no domain whose name is everyone, in
                                            // any case, gets BUILTIN as its domain with no error;
                                            // other trustees without a domain are recorded and
                                            // keep the default.
                                            sharePerms.TrusteeDomain = Trustee["Domain"].ToString();
                                        } catch (NullReferenceException e) {
                                            if (sharePerms.TrusteeName.ToLower() == "everyone") {
                                                sharePerms.TrusteeDomain = "BUILTIN";
                                            } else {
                                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                            }
                                        } catch (Exception e) {
                                            if (sharePerms.TrusteeName.ToLower() == "everyone") {
                                                sharePerms.TrusteeDomain = "BUILTIN";
                                            } else {
                                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                            }
                                        }
                                        Logger.AddVLine("....................Value: " + sharePerms.TrusteeDomain , 1);
                                        #endregion
                                        // Empty unless the ACE is a deny entry, in which case it
                                        // holds the DENIED prefix.
                                        string aceTyp = "";
                                        #region "Allowed"
                                        Logger.AddLine("................Get Allowed", 1);
                                        try {
                                            // Only these two ACE types set Allowed; any other type
                                            // leaves Allowed at its default and adds no prefix.
                                            if (Convert.ToInt32(ACE["AceType"]) == ACE_ACCESS_ALLOWED_ACE_TYPE) {
                                                sharePerms.Allowed = true.ToString();

                                            } else if (Convert.ToInt32(ACE["AceType"]) == ACE_ACCESS_DENIED_ACE_TYPE) {
                                                sharePerms.Allowed = false.ToString();
                                                aceTyp = "DENIED ";
                                            } 
                                        } catch (NullReferenceException e) {
                                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                        } catch (Exception e) {
                                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                        }
                                        Logger.AddVLine("....................Value: " + sharePerms.Allowed , 1);
                                        #endregion
                                        // Starts as the not-available text and is replaced only
                                        // when the mask contains the whole of a known level.
                                        string acs = RalratoUtils.strNotAvailable;
                                        #region "Access"
                                        Logger.AddLine("................Get Access", 1);
                                        try {
                                            // The three tests run from narrowest mask to widest,
                                            // and each match overwrites acs, so the widest level
                                            // wholly contained in the mask wins. A mask of
                                            // 1245631, equal to CHANGE, passes the READ and CHANGE
                                            // tests but not FULL, giving CHANGE; a mask containing
                                            // none of the three keeps the not-available text.
                                            if ((Convert.ToUInt32(ACE["AccessMask"]) & READ) == READ) {
                                                acs = "READ";
                                            }
                                            if ((Convert.ToUInt32(ACE["AccessMask"]) & CHANGE) == CHANGE) {
                                                acs = "CHANGE";
                                            }
                                            if ((Convert.ToUInt32(ACE["AccessMask"]) & FULLCTRL) == FULLCTRL) {
                                                acs = "FULL";
                                            }
                                        } catch (NullReferenceException e) {
                                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                        } catch (Exception e) {
                                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                        }
                                        // A deny entry prefixes the level, so a denied CHANGE mask
                                        // is stored as DENIED CHANGE.
                                        sharePerms.Access = aceTyp + acs;
                                        Logger.AddVLine("....................Value: " + sharePerms.Access , 1);
                                        #endregion

                                        // Each ACE record is added even if Allowed or Access could
                                        // not be read.
                                        sharePerms.__exists = true;
                                        SharePermList.Add(sharePerms);
                                        Logger.AddLine();
                                    }
                                } catch (NullReferenceException e) {
                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }
                            } else {
                                // Without the DACL-present flag the share gets a single "No DACL"
                                // record, as for an empty DACL.
                                Logger.AddLine("........No DACL", 1);
                                SharePerm_T sharePerms = new SharePerm_T();
                                try {
                                    sharePerms.ShareName = shareName;
                                } catch (NullReferenceException e) {
                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                } catch (Exception e) {
                                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                    err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                }
                                sharePerms.TrusteeName = "No DACL";
                                sharePerms.TrusteeDomain = "No DACL";
                                sharePerms.__exists = true;
                                SharePermList.Add(sharePerms);
                                Logger.AddLine();
                            }
                        } catch (NullReferenceException e) {
                            // Reached when sdResult is null because GetSecurityDescriptor failed;
                            // after a Not found on any earlier share, this is no longer recorded.
                            if (displayErrs) {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            }
                        } catch (Exception e) {
                            Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                            err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        }
                    }
                }
            } catch (NullReferenceException e) {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            } catch (Exception e) {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }
            return err;
        }
        #endregion
        #region "ESP_Module: IIS6 Details"
        /// <summary>
        /// Appends one IIS6_T per IIsWebVirtualDirSetting instance in microsoftIISv2Scope, with the
        /// site name taken from the IIsWebServerSetting whose Name matches the directory's leading
        /// path. A directory without a readable Name is skipped. If the namespace does not exist,
        /// that is logged as such and the message is also returned in err.
        /// </summary>
        public static List<string> ESP_IIS6Details (ref List<IIS6_T> IIS6List) {
            List<string> err = new List<string>();
            Logger.AddLine("....Finding IIS virtual directory settings", 1);
            ManagementClass vDirs = new ManagementClass(new ManagementScope(RalratoUtils.microsoftIISv2Scope), new ManagementPath("IIsWebVirtualDirSetting"), null);
            try {
                foreach (ManagementObject instance in vDirs.GetInstances()) {
                    IIS6_T vDir = new IIS6_T();
                    try {
                        // The directory's Name is required: it is shown in the log and is the
                        // source of the site match below.
                        vDir.Name = instance["Name"].ToString();
                    } catch (NullReferenceException e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        continue;
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        continue;
                    }
                    Logger.AddLine("........Found '" + vDir.Name + "'", 1);
                    #region "AppFriendlyName"
                    Logger.AddLine("............Get AppFriendlyName", 1);
                    try {
                        vDir.AppFriendlyName = instance["AppFriendlyName"].ToString();
                    } catch (NullReferenceException e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine("................Value: " + vDir.AppFriendlyName, 1);
                    #endregion
                    #region "AppPoolId"
                    Logger.AddLine("............Get AppPoolId", 1);
                    try {
                        vDir.AppPoolId = instance["AppPoolId"].ToString();
                    } catch (NullReferenceException e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine("................Value: " + vDir.AppPoolId, 1);
                    #endregion
                    #region "Path"
                    Logger.AddLine("............Get Path", 1);
                    try {
                        vDir.Path = instance["Path"].ToString();
                    } catch (NullReferenceException e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine("................Value: " + vDir.Path, 1);
                    #endregion
                    #region "SiteName"
                    // The site list is enumerated again for every directory, and the first site
                    // whose Name matches supplies SiteName from its ServerComment.
                    ManagementClass siteName = new ManagementClass(new ManagementScope(RalratoUtils.microsoftIISv2Scope), new ManagementPath("IIsWebServerSetting"), null);
                    try {
                        foreach (ManagementObject inst in siteName.GetInstances()) {
                            try {
                                // The first two slash-separated parts of the directory name form
                                // the site's Name: X/1/ROOT/app gives X/1. A directory name with
                                // fewer than two parts throws here, once for each site compared,
                                // and each is recorded.
                                string[] matchBase = vDir.Name.Split('/');
                                string matchPath = matchBase[0] + "/" + matchBase[1];
                                if (matchPath == inst["Name"].ToString()) {
                                    Logger.AddLine ("............Get SiteName", 1);
                                    try {
                                        vDir.SiteName = inst["ServerComment"].ToString();
                                        // break leaves the site loop at the first match; the Value
                                        // log line after the handlers is reached only when reading
                                        // ServerComment threw.
                                        break;
                                    } catch (NullReferenceException e) {
                                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                    } catch (Exception e) {
                                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                    }
                                    Logger.AddVLine("................Value: " + vDir.SiteName, 1);
                                } 
                            } catch (NullReferenceException e) {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            } catch (Exception e) {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            }
                        }
                    } catch (NullReferenceException e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    #endregion

                    vDir.__exists = true;
                    IIS6List.Add(vDir);
                    Logger.AddLine();
                }
            } catch (NullReferenceException e) {
                Logger.AddLine(MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 2);
                err.Add(MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
            } catch (Exception e) {
                // The missing-namespace case is recognised by its message text and logged as an
                // absence; in either case the raw message is added to err.
                if (e.Message.Trim () == "Invalid namespace") {
                    Logger.AddLine ("................IIS6 is not on this computer", 1);
                } else {
                    Logger.AddLine(MethodBase.GetCurrentMethod ().Name + ": " + e.Message, 3);
                }
                err.Add(MethodBase.GetCurrentMethod ().Name + ": " + e.Message);
            }
            return err;
        }
        #endregion        
        #region "ESP_Module: IIS7 Details"
        /// <summary>
        /// Appends one IIS7_T per VirtualDirectory instance in webAdministrationScope. SiteName is
        /// required; ApplicationPath, Path and PhysicalPath are optional. For a directory matched
        /// to an application in the Application class, the application pool is stored and
        /// ElementType is set.
        /// </summary>
        public static List<string> ESP_IIS7Details(ref List<IIS7_T> IIS7List) {            
            List<string> err = new List<string>();
            Logger.AddLine("....Finding IIS virtual directory settings", 1);
            // A missing namespace surfaces as an exception at enumeration and is handled at the
            // end of the method.
            ManagementClass vDirs = new ManagementClass(new ManagementScope(RalratoUtils.webAdministrationScope), new ManagementPath("VirtualDirectory"), null);
            try {
                foreach (ManagementObject instance in vDirs.GetInstances()) {
                    IIS7_T vDir = new IIS7_T();
                    try {
                        vDir.SiteName = instance["SiteName"].ToString();
                    } catch (NullReferenceException e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        continue;
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                        continue;
                    }
                    Logger.AddLine("........Found '" + vDir.SiteName + "'", 1);

                    #region "ApplicationPath"
                    Logger.AddLine("............Get ApplicationPath", 1);
                    try {
                        vDir.ApplicationPath = instance["ApplicationPath"].ToString();
                    } catch (NullReferenceException e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine("................Value: " + vDir.ApplicationPath, 1);
                    #endregion
                    #region "Path"
                    Logger.AddLine("............Get Path", 1);
                    try {
                        vDir.Path = instance["Path"].ToString();
                    } catch (NullReferenceException e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine("................Value: " + vDir.Path, 1);
                    #endregion
                    #region "PhysicalPath"
                    Logger.AddLine("............Get PhysicalPath", 1);
                    try {
                        vDir.PhysicalPath = instance["PhysicalPath"].ToString();
                    } catch (NullReferenceException e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine("................Value: " + vDir.PhysicalPath, 1);
                    #endregion
                    #region "ApplicationPool"
                    // The Application class is enumerated again for each virtual directory.
                    ManagementClass applicationPool = new ManagementClass(new ManagementScope(RalratoUtils.webAdministrationScope), new ManagementPath("Application"), null);
                    try {
                        foreach (ManagementObject inst in applicationPool.GetInstances()) {
                            try {
                                // Only a directory whose Path is "/" and whose ApplicationPath and
                                // SiteName equal the application's Path and SiteName takes the
                                // pool; other directories keep ApplicationPool and ElementType at
                                // their defaults.
                                if ( (vDir.ApplicationPath == inst["Path"].ToString()) && 
                                     (vDir.SiteName == inst["SiteName"].ToString()) && 
                                     (vDir.Path == "/" ) ) {
                                    Logger.AddLine("............Get ApplicationPool", 1);
                                    try {
                                        vDir.ApplicationPool = inst["ApplicationPool"].ToString();
                                        vDir.ElementType = "IIS 7 Application";
                                        // break stops at the first matching application.
                                        break;
                                    } catch (NullReferenceException e) {
                                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                    } catch (Exception e) {
                                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                                    }
                                    Logger.AddVLine("................Value: " + vDir.ApplicationPool, 1);
                                }
                            } catch (NullReferenceException e) {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            } catch (Exception e) {
                                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                            } 
                        }
                    } catch (NullReferenceException e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    #endregion

                    vDir.__exists = true;
                    IIS7List.Add(vDir);
                    Logger.AddLine();
                }
            } catch (NullReferenceException e) {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            } catch (Exception e) {
                // When the namespace is missing, err receives both a plain not-installed message
                // and the raw message.
                if (e.Message.Trim() == "Invalid namespace") {
                    Logger.AddLine ("................IIS7 is not installed on this computer", 1);
                    err.Add("IIS7 is not installed on this computer");
                } else {
                    Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                }
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }
            return err;
        }        
        #endregion
        #region "ESP_Module: Volume Details"
        /// <summary>
        /// Appends one Volume_T per Win32_Volume instance. Unlike the other collectors, no property
        /// is required: a volume whose Caption cannot be read is still added, and each missing
        /// property adds its own short not-found message to err.
        /// </summary>
        public static List<string> ESP_VolumeDetails(ref List<Volume_T> VolumeList) {
            List<string> err = new List<string>();
            Logger.AddLine("....Retrieving volumes", 1);
            ManagementClass volumes = new ManagementClass(new ManagementScope(RalratoUtils.cimv2Scope), new ManagementPath("Win32_Volume"), null);
            try {
                foreach (ManagementObject instance in volumes.GetInstances()) {
                    Volume_T volume = new Volume_T();
                    try {
                        // A missing Caption is recorded but does not skip the volume, which is
                        // then logged with an empty name.
                        volume.Caption = instance["Caption"].ToString();
                    } catch (NullReferenceException) {
                        Logger.AddLine("................Caption not found", 1);
                        err.Add("Caption not found");
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddLine("........Volume: " + volume.Caption, 1);
                    #region "BootVolume"
                    Logger.AddLine("............Get BootVolume", 1);
                    try {
                        // BootVolume and SystemVolume are unboxed as bool and stored as the text
                        // True or False.
                        volume.BootVolume = ((bool)instance["BootVolume"]).ToString();
                    } catch (NullReferenceException) {
                        Logger.AddLine("................Boot Volume not found", 1);
                        err.Add("Boot Volume not found");
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine("................Value: " + volume.BootVolume, 1);
                    #endregion
                    #region "Capacity"
                    Logger.AddLine("............Get Capacity", 1);
                    try {
                        // Capacity and FreeSpace are unboxed as ulong; a null value throws
                        // NullReferenceException and is recorded as not found.
                        volume.Capacity = (ulong)instance["Capacity"];
                    } catch (NullReferenceException) {
                        Logger.AddLine("................Capacity not found", 1);
                        err.Add("Capacity not found");
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine("................Value: " + volume.Capacity.ToString(), 1);
                    #endregion
                    #region "DeviceID"
                    Logger.AddLine("............Get DeviceID", 1);
                    try {
                        volume.DeviceID = instance["DeviceID"].ToString();
                    } catch (NullReferenceException) {
                        Logger.AddLine("................DeviceID not found", 1);
                        err.Add("DeviceID not found");
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine("................Value: " + volume.DeviceID, 1);
                    #endregion
                    #region "DriveLetter"
                    Logger.AddLine("............Get DriveLetter", 1);
                    try {
                        // A volume whose DriveLetter is null records Drive Letter not found and
                        // keeps the default letter.
                        volume.DriveLetter = instance["DriveLetter"].ToString();
                    } catch (NullReferenceException) {
                        Logger.AddLine("................Drive Letter not found", 1);
                        err.Add("Drive Letter not found");
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine("................Value: " + volume.DriveLetter, 1);
                    #endregion
                    #region "DriveType"
                    Logger.AddLine("............Get DriveType", 1);
                    try {
                        // DriveType is looked up in Win32_VolumeDriveTypes by its uint code; a
                        // code the lookup does not hold throws and is recorded with the method
                        // name.
                        volume.DriveType = RalratoUtils.Win32_VolumeDriveTypes[(uint)instance["DriveType"]];
                    } catch (NullReferenceException) {
                        Logger.AddLine("................Drive Type not found", 1);
                        err.Add("Drive Type not found");
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine("................Value: " + volume.DriveType, 1);
                    #endregion
                    #region "FreeSpace"
                    Logger.AddLine("............Get FreeSpace", 1);
                    try {
                        volume.FreeSpace = (ulong)instance["FreeSpace"];
                    } catch (NullReferenceException) {
                        Logger.AddLine("................Free Space not found", 1);
                        err.Add("Free Space not found");
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine("................Value: " + volume.FreeSpace.ToString(), 1);
                    #endregion
                    #region "Label"
                    Logger.AddLine("............Get Label", 1);
                    try {
                        volume.Label = instance["Label"].ToString();
                    } catch (NullReferenceException) {
                        Logger.AddLine("................Label not found", 1);
                        err.Add("Label not found");
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine("................Value: " + volume.Label, 1);
                    #endregion
                    #region "SerialNumber"
                    Logger.AddLine("............Get SerialNumber", 1);
                    try {
                        // The serial number is stored as upper-case hexadecimal without padding,
                        // so 305419896 becomes 12345678 and 255 becomes FF.
                        volume.SerialNumber = ((uint)instance["SerialNumber"]).ToString("X");
                    } catch (NullReferenceException) {
                        Logger.AddLine("................SN not found", 1);
                        err.Add("SN not found");
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine("................Value: " + volume.SerialNumber, 1);
                    #endregion
                    #region "SystemVolume"
                    Logger.AddLine("............Get SystemVolume", 1);
                    try {
                        volume.SystemVolume = ((bool)instance["SystemVolume"]).ToString();
                    } catch (NullReferenceException) {
                        Logger.AddLine("................System Volume not found", 1);
                        err.Add("System Volume not found");
                    } catch (Exception e) {
                        Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                        err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
                    }
                    Logger.AddVLine("................Value: " + volume.SystemVolume, 1);
                    #endregion

                    volume.__exists = true;
                    VolumeList.Add(volume);
                    Logger.AddLine();
                }
            } catch (NullReferenceException e) {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 2);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            } catch (Exception e) {
                Logger.AddLine(MethodBase.GetCurrentMethod().Name + ": " + e.Message, 3);
                err.Add(MethodBase.GetCurrentMethod().Name + ": " + e.Message);
            }
            return err;
        }
        #endregion

        #region "Helper Methods"
        /// <summary>
        /// Maps a .NET field type to the CimType used when adding or comparing WMI properties. A
        /// scalar type and its one-dimensional array type map to the same CimType, because
        /// array-ness is passed separately. Matching is by exact type, so enums, nullable types,
        /// jagged arrays and any type not listed return CimType.None.
        /// </summary>
        private static CimType GetCimType (Type t) {
            if (t == typeof (bool) || t == typeof (bool[]))
                return CimType.Boolean;
            else if (t == typeof (char) || t == typeof (char[]))
                return CimType.Char16;
            else if (t == typeof (DateTime) || t == typeof (DateTime[]))
                return CimType.DateTime;
            else if (t == typeof (object) || t == typeof (object[]))
                return CimType.Object;
            else if (t == typeof (float) || t == typeof (float[]))
                return CimType.Real32;
            else if (t == typeof (double) || t == typeof (double[]))
                return CimType.Real64;
            else if (t == typeof (short) || t == typeof (short[]))
                return CimType.SInt16;
            else if (t == typeof (int) || t == typeof (int[]))
                return CimType.SInt32;
            else if (t == typeof (long) || t == typeof (long[]))
                return CimType.SInt64;
            else if (t == typeof (sbyte) || t == typeof (sbyte[]))
                return CimType.SInt8;
            else if (t == typeof (string) || t == typeof (string[]))
                return CimType.String;
            else if (t == typeof (ushort) || t == typeof (ushort[]))
                return CimType.UInt16;
            else if (t == typeof (uint) || t == typeof (uint[]))
                return CimType.UInt32;
            else if (t == typeof (ulong) || t == typeof (ulong[]))
                return CimType.UInt64;
            else if (t == typeof (byte) || t == typeof (byte[]))
                return CimType.UInt8;

            // CimType.None goes back to the callers: CompareClassProperties can then match only a
            // property reported with that type, and SetClassProperties passes it on to
            // Properties.Add.
            return CimType.None;
        }
        #endregion


    }
}
