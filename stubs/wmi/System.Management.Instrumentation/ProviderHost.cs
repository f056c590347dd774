// Stands in for the WMI provider extension's registration and hosting: the [ManagementEntity] classes of
// a provider assembly become class definitions in the WMI stand-in's repository, a WMI_extension
// instance (root\cimv2) records the assembly and its classes, and a query of such a class runs the
// provider's [ManagementEnumerator] and maps its [ManagementKey]/[ManagementProbe] members to properties.
// The attribute types live in the framework's System.Core, which Mono's lacks, so they are read from the
// assembly's metadata and never loaded.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Mono.Cecil;

namespace System.Management.Instrumentation
{
    internal static class ProviderHost
    {
        const string ExtNs = @"root\cimv2", ExtClass = "WMI_extension";
        const string Attr = "System.Management.Instrumentation.";
        static readonly string[] HostingModels = { "Decoupled:Com", "NetworkService", "LocalService", "LocalSystem" };

        sealed class Entity { public WmiObj Def; public string Entry; }

        static CustomAttribute Find(Mono.Cecil.ICustomAttributeProvider p, string name)
            => p.CustomAttributes.FirstOrDefault(a => a.AttributeType.FullName == Attr + name);

        static object Named(CustomAttribute a, string name)
            => a.Properties.Concat(a.Fields).Where(n => n.Name == name).Select(n => n.Argument.Value).FirstOrDefault();

        /// <summary>[WmiConfiguration(scope, HostingModel = ...)] read from its blob: the enum's type is not
        /// to be had, so the metadata library cannot decode it.</summary>
        static void ReadConfiguration(byte[] b, ref string ns, ref string hosting)
        {
            int i = 2;
            ns = SerString(b, ref i) ?? ns;
            int count = b[i] | b[i + 1] << 8;
            i += 2;
            for (int n = 0; n < count; n++)
            {
                i++;   // field or property
                byte type = b[i++];
                if (type == 0x55) SerString(b, ref i);   // enum: its type name
                string name = SerString(b, ref i);
                if (type == 0x55 || type == 0x08) { int v = BitConverter.ToInt32(b, i); i += 4; if (name == "HostingModel") hosting = HostingModels[v]; }
                else if (type == 0x0E) SerString(b, ref i);
                else if (type == 0x02) i++;
                else return;
            }
        }

        static string SerString(byte[] b, ref int i)
        {
            if (b[i] == 0xFF) { i++; return null; }
            int len;
            if ((b[i] & 0x80) == 0) len = b[i++];
            else if ((b[i] & 0xC0) == 0x80) { len = (b[i] & 0x3F) << 8 | b[i + 1]; i += 2; }
            else { len = (b[i] & 0x1F) << 24 | b[i + 1] << 16 | b[i + 2] << 8 | b[i + 3]; i += 4; }
            var s = Text.Encoding.UTF8.GetString(b, i, len);
            i += len;
            return s;
        }

        static CimType TypeOf(TypeReference t)
        {
            switch (t.FullName)
            {
                case "System.Boolean": return CimType.Boolean;
                case "System.SByte": return CimType.SInt8;
                case "System.Byte": return CimType.UInt8;
                case "System.Int16": return CimType.SInt16;
                case "System.UInt16": return CimType.UInt16;
                case "System.Int32": return CimType.SInt32;
                case "System.UInt32": return CimType.UInt32;
                case "System.Int64": return CimType.SInt64;
                case "System.UInt64": return CimType.UInt64;
                case "System.Single": return CimType.Real32;
                case "System.Double": return CimType.Real64;
                case "System.Char": return CimType.Char16;
                case "System.DateTime": return CimType.DateTime;
                default: return CimType.String;
            }
        }

        /// <summary>The provider namespace, hosting model and entity classes of an assembly, from its metadata.</summary>
        static List<Entity> Read(string path, out string ns, out string hosting)
        {
            var list = new List<Entity>();
            using (var m = ModuleDefinition.ReadModule(path))
            {
                ns = @"root\default";
                hosting = HostingModels[0];
                var cfg = Find(m.Assembly, "WmiConfigurationAttribute");
                if (cfg != null) ReadConfiguration(cfg.GetBlob(), ref ns, ref hosting);
                foreach (var t in m.GetTypes())
                {
                    var ent = Find(t, "ManagementEntityAttribute");
                    if (ent == null) continue;
                    var def = new WmiObj { ClassName = Named(ent, "Name") as string ?? t.Name, Namespace = ns, IsClass = true };
                    var members = t.Properties.Select(p => (IMemberDefinition)p).Concat(t.Fields);
                    foreach (var mb in members)
                    {
                        bool key = Find(mb, "ManagementKeyAttribute") != null;
                        if (!key && Find(mb, "ManagementProbeAttribute") == null && Find(mb, "ManagementConfigurationAttribute") == null) continue;
                        var type = mb is PropertyDefinition pd ? pd.PropertyType : ((FieldDefinition)mb).FieldType;
                        var p = def.Add(mb.Name, TypeOf(type.IsArray ? type.GetElementType() : type), type.IsArray, null);
                        if (key) { p.Key = true; p.Qualifiers["Key"] = true; }
                    }
                    var en = t.Methods.FirstOrDefault(x => x.IsStatic && Find(x, "ManagementEnumeratorAttribute") != null);
                    list.Add(new Entity { Def = def, Entry = def.ClassName + "=" + t.FullName.Replace('/', '+') + "." + en?.Name });
                }
            }
            return list;
        }

        static void CreateNamespace(string ns)
        {
            var parts = ObjPath.NormNs(ns).Split('\\');
            for (int i = 1; i < parts.Length; i++)
            {
                var parent = string.Join("\\", parts, 0, i);
                if (!Repo.NamespaceExists(parent + "\\" + parts[i])) Repo.CreateNamespace(parent, parts[i]);
            }
        }

        public static void Register(string path)
        {
            var asm = AssemblyName.GetAssemblyName(path);
            var ents = Read(path, out string ns, out string hosting);
            CreateNamespace(ns);
            foreach (var e in ents) Repo.PutClass(e.Def);
            if (Repo.GetClass(ExtNs, ExtClass) == null)
            {
                var d = new WmiObj { ClassName = ExtClass, Namespace = ExtNs, IsClass = true };
                d.Add("Name", CimType.String, false, null).Key = true;
                foreach (var n in new[] { "AssemblyName", "AssemblyPath", "HostingModel", "Namespace" }) d.Add(n, CimType.String, false, null);
                d.Add("Classes", CimType.String, true, null);
                Repo.PutClass(d);
            }
            var ext = new WmiObj { ClassName = ExtClass, Namespace = ExtNs };
            ext.Add("Name", CimType.String, false, asm.Name).Key = true;
            ext.Add("AssemblyName", CimType.String, false, asm.FullName);
            ext.Add("AssemblyPath", CimType.String, false, path);
            ext.Add("HostingModel", CimType.String, false, hosting);
            ext.Add("Namespace", CimType.String, false, ns);
            ext.Add("Classes", CimType.String, true, ents.Select(e => e.Entry).ToArray());
            Repo.PutInstance(ext);
        }

        public static void Unregister(string path)
        {
            var ents = Read(path, out string ns, out _);
            foreach (var e in ents)
                if (Repo.NamespaceExists(ns) && Repo.LoadStored(ns, e.Def.ClassName, out _) != null) Repo.DeleteClass(ns, e.Def.ClassName);
            var name = AssemblyName.GetAssemblyName(path).Name;
            if (Repo.LoadStored(ExtNs, ExtClass, out var exts) != null && exts.Any(x => string.Equals(Cim.ToText(x.Get("Name")), name, StringComparison.OrdinalIgnoreCase)))
                Repo.DeleteInstance(ExtNs, ExtClass, new Dictionary<string, object> { { "Name", name } });
        }

        /// <summary>The behaviour of a class a registered provider serves in a namespace, or null.</summary>
        public static object Resolve(string ns, string cls)
        {
            if (cls.StartsWith("__") || string.Equals(cls, ExtClass, StringComparison.OrdinalIgnoreCase)) return null;
            if (Repo.LoadStored(ExtNs, ExtClass, out var exts) == null) return null;
            foreach (var x in exts)
            {
                if (!string.Equals(ObjPath.NormNs(Cim.ToText(x.Get("Namespace"))), ns, StringComparison.OrdinalIgnoreCase)) continue;
                foreach (var entry in x.Get("Classes") as string[] ?? new string[0])
                {
                    int eq = entry.IndexOf('=');
                    if (eq < 0 || !string.Equals(entry.Substring(0, eq), cls, StringComparison.OrdinalIgnoreCase)) continue;
                    string path = Cim.ToText(x.Get("AssemblyPath")), target = entry.Substring(eq + 1);
                    return new Behaviour { Enumerate = n => Enumerate(n, cls, path, target) };
                }
            }
            return null;
        }

        /// <summary>Runs the provider's enumerator; each object it yields becomes an instance of the class.</summary>
        static List<WmiObj> Enumerate(string ns, string cls, string path, string target)
        {
            var def = Repo.GetClass(ns, cls) ?? throw Err.InvalidClass(ns);
            int dot = target.LastIndexOf('.');
            var type = Assembly.LoadFrom(path).GetType(target.Substring(0, dot), true);
            const BindingFlags all = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static | BindingFlags.Instance | BindingFlags.IgnoreCase;
            var list = new List<WmiObj>();
            try
            {
                foreach (var item in (IEnumerable)type.GetMethod(target.Substring(dot + 1), all).Invoke(null, null))
                {
                    var o = def.Spawn();
                    foreach (var p in o.Props)
                    {
                        var pi = type.GetProperty(p.Name, all);
                        o.Set(p.Name, pi != null ? pi.GetValue(item, null) : type.GetField(p.Name, all)?.GetValue(item));
                    }
                    list.Add(o);
                }
            }
            catch (Exception e) when (!(e is ManagementException))
            {
                throw Err.Make(ManagementStatus.Failed, "Provider failure: " + (e is TargetInvocationException ? e.InnerException : e).Message, ns);
            }
            return list;
        }
    }
}
