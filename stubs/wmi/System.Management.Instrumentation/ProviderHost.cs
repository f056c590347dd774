// Stands in for the WMI provider extension's registration and hosting: the [ManagementEntity] classes of
// a provider assembly become class definitions in the WMI stand-in's repository, a WMI_extension
// instance (root\cimv2) records the assembly and its classes, and a query of such a class runs the
// provider's [ManagementEnumerator] and maps its [ManagementKey]/[ManagementProbe] properties (string or
// bool) to WMI properties.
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

        sealed class Entity { public WmiObj Def; public string Entry; }

        static CustomAttribute Find(Mono.Cecil.ICustomAttributeProvider p, string name)
            => p.CustomAttributes.FirstOrDefault(a => a.AttributeType.FullName == Attr + name);

        static object Named(CustomAttribute a, string name)
            => a.Properties.Concat(a.Fields).Where(n => n.Name == name).Select(n => n.Argument.Value).FirstOrDefault();

        /// <summary>The provider namespace and entity classes of an assembly, from its metadata.</summary>
        static List<Entity> Read(string path, out string ns)
        {
            var list = new List<Entity>();
            using (var m = ModuleDefinition.ReadModule(path))
            {
                // [WmiConfiguration(scope, HostingModel = ...)]: the scope is read from the blob (prolog, length,
                // UTF-8), as the enum's type is not to be had and the metadata library cannot decode the named argument.
                var blob = Find(m.Assembly, "WmiConfigurationAttribute").GetBlob();
                ns = Text.Encoding.UTF8.GetString(blob, 3, blob[2]);
                foreach (var t in m.GetTypes())
                {
                    var ent = Find(t, "ManagementEntityAttribute");
                    if (ent == null) continue;
                    var def = new WmiObj { ClassName = Named(ent, "Name") as string ?? t.Name, Namespace = ns, IsClass = true };
                    foreach (var pd in t.Properties)
                    {
                        bool key = Find(pd, "ManagementKeyAttribute") != null;
                        if (!key && Find(pd, "ManagementProbeAttribute") == null) continue;
                        def.Add(pd.Name, pd.PropertyType.FullName == "System.Boolean" ? CimType.Boolean : CimType.String, false, null).Key = key;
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
            var ents = Read(path, out string ns);
            CreateNamespace(ns);
            foreach (var e in ents) Repo.PutClass(e.Def);
            if (Repo.GetClass(ExtNs, ExtClass) == null)
            {
                var d = new WmiObj { ClassName = ExtClass, Namespace = ExtNs, IsClass = true };
                d.Add("Name", CimType.String, false, null).Key = true;
                foreach (var n in new[] { "AssemblyPath", "Namespace" }) d.Add(n, CimType.String, false, null);
                d.Add("Classes", CimType.String, true, null);
                Repo.PutClass(d);
            }
            var ext = new WmiObj { ClassName = ExtClass, Namespace = ExtNs };
            ext.Add("Name", CimType.String, false, asm.Name).Key = true;
            ext.Add("AssemblyPath", CimType.String, false, path);
            ext.Add("Namespace", CimType.String, false, ns);
            ext.Add("Classes", CimType.String, true, ents.Select(e => e.Entry).ToArray());
            Repo.PutInstance(ext);
        }

        public static void Unregister(string path)
        {
            var ents = Read(path, out string ns);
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
                        o.Set(p.Name, type.GetProperty(p.Name, all).GetValue(item, null));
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
