// Stands in for the WMI providers behind the classes with behaviour the programs use: __namespace,
// __SystemSecurity, StdRegProv (over this machine's registry), Win32_LogicalShareSecuritySetting,
// SMS_InventoryReport, SMS_Client and the ID-assigning SMS_Package / SMS_Program / SMS_Query.
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Microsoft.Win32;

namespace System.Management
{
    internal sealed class MethodParam
    {
        public string Name; public CimType Type; public bool IsArray; public bool In;
        public MethodParam(string name, CimType type, bool isArray, bool isIn) { Name = name; Type = type; IsArray = isArray; In = isIn; }
    }

    internal sealed class MethodCall
    {
        public string Ns, Class, Method;
        public WmiObj Target;   // the instance the method runs on; null for a static call
        public WmiObj In, Out;
        public object this[string name] { get => In.Get(name); set => Out.Set(name, value); }
    }

    internal sealed class MethodDef
    {
        public string Name;
        public MethodParam[] Params;   // index = parameter ID (in and out share the numbering)
        public Func<MethodCall, uint> Body;   // returns ReturnValue
        public string ReturnName = "ReturnValue";
    }

    /// <summary>What a class does beyond stored data. Every member is optional.</summary>
    internal sealed class Behaviour
    {
        public Func<string, WmiObj> Definition;                       // ns -> class (when no file holds it)
        public Func<string, List<WmiObj>> Enumerate;                  // ns -> instances (instead of stored ones)
        public Func<string, WmiObj, WmiObj> Put;                      // ns, instance -> stored (instead of storing)
        public Action<string, WmiObj, List<WmiObj>> BeforePut;        // ns, instance, stored instances
        public Action<string, IDictionary<string, object>> Delete;    // ns, keys (instead of stored delete)
        public Dictionary<string, MethodDef> Methods = new Dictionary<string, MethodDef>(StringComparer.OrdinalIgnoreCase);

        public Behaviour Method(string name, Func<MethodCall, uint> body, params MethodParam[] ps)
        {
            Methods[name] = new MethodDef { Name = name, Params = ps, Body = body };
            return this;
        }
    }

    internal static class Behaviours
    {
        public static readonly Dictionary<string, Behaviour> Table = new Dictionary<string, Behaviour>(StringComparer.OrdinalIgnoreCase);
        /// <summary>Asked (ns, class) for classes not in Table, first answer wins (e.g. hosted providers).</summary>
        public static readonly List<Func<string, string, Behaviour>> Resolvers = new List<Func<string, string, Behaviour>>();

        public static Behaviour For(string ns, string cls)
        {
            if (cls == null) return null;
            if (Table.TryGetValue(cls, out var b)) return b;
            foreach (var r in Resolvers.ToArray()) { b = r(ObjPath.NormNs(ns), cls); if (b != null) return b; }
            return null;
        }

        static MethodParam In(string n, CimType t, bool arr = false) => new MethodParam(n, t, arr, true);
        static MethodParam Out(string n, CimType t, bool arr = false) => new MethodParam(n, t, arr, false);
        static WmiObj Empty(string cls) => new WmiObj { ClassName = cls, IsClass = true };

        public static MethodDef Method(string ns, string cls, string method)
        {
            MethodDef m = null;
            if (For(ns, cls)?.Methods.TryGetValue(method ?? "", out m) != true) throw Err.NotFound(ObjPath.NormNs(ns));
            return m;
        }

        /// <summary>An empty in-parameters object of a method.</summary>
        public static WmiObj InParams(string ns, string cls, string method)
        {
            var o = new WmiObj { ClassName = "__PARAMETERS" };
            foreach (var p in Method(ns, cls, method).Params.Where(p => p.In)) o.Add(p.Name, p.Type, p.IsArray, null);
            return o;
        }

        /// <summary>Runs a method; returns its out-parameters (with ReturnValue).</summary>
        public static WmiObj Invoke(string ns, string cls, string method, WmiObj target, WmiObj inParams)
        {
            var m = Method(ns, cls, method);
            var call = new MethodCall { Ns = ObjPath.NormNs(ns), Class = cls, Method = m.Name, Target = target, In = InParams(ns, cls, method), Out = new WmiObj { ClassName = "__PARAMETERS" } };
            if (inParams != null)
                foreach (var p in inParams.Props) if (call.In.Find(p.Name) != null) call.In.Set(p.Name, p.Value);
            call.Out.Add(m.ReturnName, CimType.UInt32, false, null);
            foreach (var p in m.Params.Where(p => !p.In)) call.Out.Add(p.Name, p.Type, p.IsArray, null);
            call.Out.Set(m.ReturnName, m.Body(call));
            return call.Out;
        }

        static Behaviours()
        {
            // __namespace: the child folders of a namespace
            Table["__NAMESPACE"] = new Behaviour
            {
                Definition = ns => { var d = Empty("__NAMESPACE"); d.Add("Name", CimType.String, false, null).Key = true; return d; },
                Enumerate = ns => Repo.ChildNamespaces(ns).Select(n =>
                {
                    var o = new WmiObj { ClassName = "__NAMESPACE", Namespace = ns };
                    o.Add("Name", CimType.String, false, n).Key = true;
                    return o;
                }).ToList(),
                Put = (ns, inst) => { Repo.CreateNamespace(ns, (string)inst.Get("Name")); return inst; },
                Delete = (ns, keys) => Repo.DeleteNamespace(ns, Cim.ToText(keys.Values.FirstOrDefault())),
            };

            // __SystemSecurity: the namespace's security descriptor as SDDL text bytes + NUL
            Table["__SystemSecurity"] = new Behaviour { Definition = ns => Empty("__SystemSecurity") }
                .Method("GetSD", c => { c["SD"] = Encoding.UTF8.GetBytes(GetSddl(c.Ns) + "\0"); return 0; }, Out("SD", CimType.UInt8, true))
                .Method("SetSD", c =>
                {
                    lock (Repo.Lock) File.WriteAllText(Path.Combine(Repo.RequireNs(c.Ns), SddlFile), Encoding.UTF8.GetString((byte[])c["SD"]).TrimEnd('\0'));
                    return 0;
                }, In("SD", CimType.UInt8, true));

            // StdRegProv over Microsoft.Win32.Registry (Mono's registry)
            var reg = new Behaviour { Definition = ns => Empty("StdRegProv") }
                .Method("EnumKey", c => WithKey(c, k => { c["sNames"] = k.GetSubKeyNames(); return 0; }),
                    In("hDefKey", CimType.UInt32), In("sSubKeyName", CimType.String), Out("sNames", CimType.String, true))
                .Method("EnumValues", c => WithKey(c, k =>
                {
                    var names = k.GetValueNames();
                    c["sNames"] = names;
                    c["Types"] = names.Select(n => RegType(k.GetValueKind(n))).ToArray();
                    return 0;
                }), In("hDefKey", CimType.UInt32), In("sSubKeyName", CimType.String), Out("sNames", CimType.String, true), Out("Types", CimType.SInt32, true))
                .Method("GetStringValue", c => WithKey(c, k =>
                {
                    var v = k.GetValue((string)c["sValueName"] ?? "", null, RegistryValueOptions.DoNotExpandEnvironmentNames);
                    if (v == null || v is string[] || v is byte[]) return v == null ? 1u : 0x80041005;
                    c["sValue"] = Cim.ToText(v);
                    return 0;
                }), In("hDefKey", CimType.UInt32), In("sSubKeyName", CimType.String), In("sValueName", CimType.String), Out("sValue", CimType.String))
                .Method("GetDWORDValue", c => WithKey(c, k =>
                {
                    var v = k.GetValue((string)c["sValueName"] ?? "");
                    if (v == null) return 1;
                    if (!(v is int) && !(v is uint) && !(v is long)) return 0x80041005;   // type mismatch
                    c["uValue"] = unchecked((uint)Convert.ToInt64(v));
                    return 0;
                }), In("hDefKey", CimType.UInt32), In("sSubKeyName", CimType.String), In("sValueName", CimType.String), Out("uValue", CimType.UInt32));
            Table["StdRegProv"] = reg;

            // Win32_LogicalShareSecuritySetting: descriptor from the stored instance
            Table["Win32_LogicalShareSecuritySetting"] = new Behaviour()
                .Method("GetSecurityDescriptor", c =>
                {
                    if (c.Target == null) throw Err.NotFound(c.Ns);
                    var d = new WmiObj { ClassName = "Win32_SecurityDescriptor" };
                    foreach (var n in new[] { "ControlFlags", "DACL" })
                    {
                        var p = c.Target.Find(n);
                        if (p != null) d.Props.Add(p.Clone());
                    }
                    c["Descriptor"] = d;
                    return 0;
                }, Out("Descriptor", CimType.Object));

            // SMS methods whose effect is recorded in __MethodCall
            var inv = new Behaviour { Definition = ns => Empty("SMS_InventoryReport") }
                .Method("ImportInventoryReport", c => { Record(c); return 0; },
                    In("InventoryReportID", CimType.String), In("ImportType", CimType.UInt32), In("MofBuffer", CimType.String));
            inv.Methods["ImportInventoryReport"].ReturnName = "StatusCode";
            Table["SMS_InventoryReport"] = inv;
            Table["SMS_Client"] = new Behaviour { Definition = ns => Empty("SMS_Client") }
                .Method("TriggerSchedule", c => { Record(c); return 0; }, In("sScheduleID", CimType.String));

            // SMS objects that get their ID from the site on Put
            Table["SMS_Package"] = new Behaviour { BeforePut = (ns, o, all) => AssignId(ns, o, all, "PackageID") };
            Table["SMS_Program"] = new Behaviour { BeforePut = (ns, o, all) => AssignId(ns, o, all, "PackageID") };
            Table["SMS_Query"] = new Behaviour { BeforePut = (ns, o, all) => AssignId(ns, o, all, "QueryID") };
        }

        internal const string SddlFile = "__SystemSecurity.sddl";
        internal const string DefaultSddl = "O:BAG:BAD:(A;CIID;CCDCLCSWRPWPRCWD;;;BA)(A;CIID;CCDCRP;;;NS)(A;CIID;CCDCRP;;;LS)(A;CIID;CCDCRP;;;AU)";

        static string GetSddl(string ns)
        {
            lock (Repo.Lock)
            {
                Repo.RequireNs(ns);
                for (var n = ObjPath.NormNs(ns); ; n = n.Substring(0, n.LastIndexOf('\\')))
                {
                    var f = Path.Combine(Repo.NsDir(n), SddlFile);
                    if (File.Exists(f)) return File.ReadAllText(f).Trim();
                    if (n.IndexOf('\\') < 0) return DefaultSddl;
                }
            }
        }

        static uint WithKey(MethodCall c, Func<RegistryKey, uint> f)
        {
            RegistryKey hive;
            switch (Convert.ToUInt32(c["hDefKey"] ?? 0x80000002u))
            {
                case 0x80000001: hive = Registry.CurrentUser; break;
                case 0x80000002: hive = Registry.LocalMachine; break;
                default: return 0x80041008;   // WBEM_E_INVALID_PARAMETER
            }
            var path = (string)c["sSubKeyName"] ?? "";
            using (var k = path.Length == 0 ? hive : hive.OpenSubKey(path, false))
                return k == null ? 2u : f(k);
        }

        static int RegType(RegistryValueKind k)
        {
            switch (k)
            {
                case RegistryValueKind.String: return 1;
                case RegistryValueKind.ExpandString: return 2;
                case RegistryValueKind.Binary: return 3;
                case RegistryValueKind.DWord: return 4;
                case RegistryValueKind.MultiString: return 7;
                case RegistryValueKind.QWord: return 11;
                default: return 0;
            }
        }

        /// <summary>Appends the call (class, method, time, in-parameters) to __MethodCall of its namespace.</summary>
        static void Record(MethodCall c)
        {
            lock (Repo.Lock)
            {
                var def = Repo.LoadStored(c.Ns, "__MethodCall", out var calls);
                if (def == null)
                {
                    def = new WmiObj { ClassName = "__MethodCall", Namespace = c.Ns, IsClass = true };
                    def.Add("Id", CimType.UInt32, false, null).Key = true;
                    def.Add("Class", CimType.String, false, null);
                    def.Add("Method", CimType.String, false, null);
                    def.Add("Time", CimType.DateTime, false, null);
                }
                bool changed = false;
                foreach (var p in c.In.Props)
                    if (def.Find(p.Name) == null) { def.Add(p.Name, p.Type, p.IsArray, null); changed = true; }
                if (changed || calls.Count == 0) Repo.PutClass(def);
                var o = Repo.GetClass(c.Ns, "__MethodCall").Spawn();
                o.Set("Id", calls.Count == 0 ? 1u : calls.Max(x => Convert.ToUInt32(x.Get("Id") ?? 0u)) + 1);
                o.Set("Class", c.Class);
                o.Set("Method", c.Method);
                o.Set("Time", DateTime.Now);
                foreach (var p in c.In.Props) o.Find(p.Name).Value = Cim.CloneValue(p.Value);
                Repo.PutInstance(o);
            }
        }

        static void AssignId(string ns, WmiObj o, List<WmiObj> all, string prop)
        {
            var p = o.Find(prop);
            if (p == null || !string.IsNullOrEmpty(Cim.ToText(p.Value))) return;
            var last = ns.Substring(ns.LastIndexOf('\\') + 1);
            var site = last.StartsWith("site_", StringComparison.OrdinalIgnoreCase) ? last.Substring(5).ToUpperInvariant() : "SMS";
            int max = 0;
            foreach (var i in all)
            {
                var id = Cim.ToText(i.Get(prop)) ?? "";
                if (id.StartsWith(site, StringComparison.OrdinalIgnoreCase) && int.TryParse(id.Substring(site.Length), Globalization.NumberStyles.HexNumber, null, out int n))
                    max = Math.Max(max, n);
            }
            p.Value = site + (max + 1).ToString("X5");
        }
    }
}
