// Stands in for the WMI repository (CIM object store) on machines without WMI: classes and their
// instances kept in plain text files, one folder per namespace (format: stubs/wmi/README.md).
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

namespace System.Management
{
    internal sealed class WmiProp
    {
        public string Name;
        public CimType Type;
        public bool IsArray;
        public bool Key;
        public object Value;   // CLR value of Type (arrays typed; embedded objects as WmiObj / WmiObj[])

        public WmiProp Clone()
        {
            var p = (WmiProp)MemberwiseClone();
            p.Value = Cim.CloneValue(Value);
            return p;
        }
    }

    /// <summary>A class definition (IsClass) or an instance / embedded object.</summary>
    internal sealed class WmiObj
    {
        public string ClassName;
        public string Namespace;   // "root\cimv2"; null for embedded objects and parameters
        public bool IsClass;
        public List<WmiProp> Props = new List<WmiProp>();

        public WmiProp Find(string name) => Props.FirstOrDefault(p => string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase));

        public WmiProp Add(string name, CimType type, bool isArray, object value)
        {
            var p = Find(name);
            if (p == null) { p = new WmiProp { Name = name }; Props.Add(p); }
            p.Type = type; p.IsArray = isArray; p.Value = Cim.Convert(value, type, isArray);
            return p;
        }

        public object Get(string name) => Find(name)?.Value;

        public void Set(string name, object value)
        {
            var p = Find(name);
            if (p == null) throw Err.NotFound();
            p.Value = Cim.Convert(value, p.Type, p.IsArray);
        }

        public WmiObj Clone()
        {
            var o = (WmiObj)MemberwiseClone();
            o.Props = Props.Select(p => p.Clone()).ToList();
            return o;
        }

        /// <summary>A new instance of this class: its properties with their default values.</summary>
        public WmiObj Spawn()
        {
            var o = Clone();
            o.IsClass = false;
            return o;
        }

        public List<WmiProp> Keys => Props.Where(p => p.Key).OrderBy(p => p.Name, StringComparer.OrdinalIgnoreCase).ToList();

        /// <summary>Class, or Class.Key="v",... (keys sorted), or Class=@ for a keyless instance.</summary>
        public string RelPath
        {
            get
            {
                if (IsClass || ClassName == null) return ClassName ?? "";
                var keys = Keys;
                if (keys.Count == 0) return ClassName + "=@";
                return ClassName + "." + string.Join(",", keys.Select(k => k.Name + "=" + ObjPath.FormatKeyValue(k.Value)));
            }
        }

        public string FullPath => Namespace == null || ClassName == null ? "" : @"\\" + Environment.MachineName + @"\" + Namespace + ":" + RelPath;

        /// <summary>Same identity: every key of this object equals the given key values (keyless: singleton).</summary>
        public bool MatchesKeys(IDictionary<string, object> keys)
        {
            foreach (var k in Keys)
            {
                object v = null;
                foreach (var kv in keys) if (string.Equals(kv.Key, k.Name, StringComparison.OrdinalIgnoreCase)) v = kv.Value;
                if (keys.Count == 1 && Keys.Count == 1 && v == null && keys.ContainsKey("")) v = keys[""];
                if (!string.Equals(Cim.ToText(k.Value), Cim.ToText(v), StringComparison.OrdinalIgnoreCase)) return false;
            }
            return true;
        }

        public Dictionary<string, object> KeyValues() => Keys.ToDictionary(k => k.Name, k => k.Value, StringComparer.OrdinalIgnoreCase);
    }

    internal static class Err
    {
        public static ManagementException Make(ManagementStatus code, string message, string ns = null)
            => new ManagementException(message, code, ns);
        public static ManagementException NotFound(string ns = null) => Make(ManagementStatus.NotFound, "Not found", ns);
        public static ManagementException InvalidNamespace(string ns = null) => Make(ManagementStatus.InvalidNamespace, "Invalid namespace", ns);
        public static ManagementException InvalidClass(string ns = null) => Make(ManagementStatus.InvalidClass, "Invalid class", ns);
        public static ManagementException InvalidQuery(string ns = null) => Make(ManagementStatus.InvalidQuery, "Invalid query", ns);
        public static ManagementException InvalidPath(string ns = null) => Make(ManagementStatus.InvalidObjectPath, "Invalid object path", ns);
    }

    /// <summary>CIM values: conversion to the CLR type of each CimType, text form.</summary>
    internal static class Cim
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        public static Type ClrType(CimType t)
        {
            switch (t)
            {
                case CimType.SInt8: return typeof(sbyte);
                case CimType.UInt8: return typeof(byte);
                case CimType.SInt16: return typeof(short);
                case CimType.UInt16: return typeof(ushort);
                case CimType.SInt32: return typeof(int);
                case CimType.UInt32: return typeof(uint);
                case CimType.SInt64: return typeof(long);
                case CimType.UInt64: return typeof(ulong);
                case CimType.Real32: return typeof(float);
                case CimType.Real64: return typeof(double);
                case CimType.Boolean: return typeof(bool);
                case CimType.Char16: return typeof(char);
                case CimType.Object: return typeof(WmiObj);
                default: return typeof(string);
            }
        }

        /// <summary>A value as the CLR type of a CIM type (arrays element-wise); "Type mismatch" when it cannot be.</summary>
        public static object Convert(object v, CimType t, bool isArray)
        {
            try { return ConvertCore(v, t, isArray); }
            catch (Exception e) when (e is FormatException || e is InvalidCastException || e is OverflowException)
            {
                throw Err.Make(ManagementStatus.TypeMismatch, "Type mismatch");
            }
        }

        static object ConvertCore(object v, CimType t, bool isArray)
        {
            if (v == null || v is DBNull) return null;
            if (isArray)
            {
                var src = v is Array a && !(v is string) ? a : new[] { v };
                var et = ClrType(t);
                var dst = Array.CreateInstance(et, src.Length);
                for (int i = 0; i < src.Length; i++) dst.SetValue(ConvertCore(src.GetValue(i), t, false), i);
                return dst;
            }
            if (v is Array arr && !(v is string) && arr.Length > 0 && t != CimType.UInt8) v = arr.GetValue(0);
            switch (t)
            {
                case CimType.Object:
                    if (v is ManagementBaseObject mbo) return mbo.Data;
                    if (v is WmiObj) return v;
                    throw Err.Make(ManagementStatus.TypeMismatch, "Type mismatch");
                case CimType.DateTime:
                    return v is DateTime d ? ManagementDateTimeConverter.ToDmtfDateTime(d) : ToText(v);
                case CimType.Boolean:
                    if (v is string s)
                    {
                        s = s.Trim();
                        if (bool.TryParse(s, out bool b)) return b;
                        return double.Parse(s, Inv) != 0;
                    }
                    return System.Convert.ToDouble(v, Inv) != 0;
                case CimType.Char16:
                    return v is string cs ? (cs.Length > 0 ? cs[0] : '\0') : System.Convert.ToChar(v, Inv);
                case CimType.String:
                case CimType.Reference:
                case CimType.None:
                    return ToText(v);
                default:
                    var ct = ClrType(t);
                    if (v is string ns)
                    {
                        ns = ns.Trim();
                        if (bool.TryParse(ns, out bool nb)) return System.Convert.ChangeType(nb ? 1 : 0, ct, Inv);
                        if ((t == CimType.Real32 || t == CimType.Real64)) return System.Convert.ChangeType(double.Parse(ns, Inv), ct, Inv);
                        if (ns.StartsWith("-")) return System.Convert.ChangeType(long.Parse(ns, Inv), ct, Inv);
                        return System.Convert.ChangeType(ulong.Parse(ns, Inv), ct, Inv);
                    }
                    if (v is bool vb) v = vb ? 1 : 0;
                    if (v is char vc) v = (int)vc;
                    try { return System.Convert.ChangeType(v, ct, Inv); }
                    catch (OverflowException)
                    {   // WMI takes the bits of a signed value for an unsigned property (and back)
                        return System.Convert.ChangeType(unchecked(System.Convert.ToInt64(v, Inv) & Mask(ct)), ct, Inv);
                    }
            }
        }

        static long Mask(Type t) => t == typeof(byte) || t == typeof(sbyte) ? 0xFF : t == typeof(short) || t == typeof(ushort) ? 0xFFFF : t == typeof(int) || t == typeof(uint) ? 0xFFFFFFFFL : -1L;

        public static string ToText(object v)
        {
            switch (v)
            {
                case null: return null;
                case string s: return s;
                case bool b: return b ? "True" : "False";
                case float f: return f.ToString("R", Inv);
                case double d: return d.ToString("R", Inv);
                case DateTime dt: return ManagementDateTimeConverter.ToDmtfDateTime(dt);
                case IFormattable fm: return fm.ToString(null, Inv);
                default: return v.ToString();
            }
        }

        public static object CloneValue(object v)
        {
            if (v is WmiObj o) return o.Clone();
            if (v is WmiObj[] oa) return oa.Select(x => x?.Clone()).ToArray();
            if (v is Array a && !(v is string)) return a.Clone();
            return v;
        }

        /// <summary>The value as handed to callers: embedded objects wrapped, arrays copied.</summary>
        public static object Out(object v)
        {
            if (v is WmiObj o) return new ManagementBaseObject(o);
            if (v is WmiObj[] oa) return oa.Select(x => x == null ? null : new ManagementBaseObject(x)).ToArray();
            if (v is Array a && !(v is string)) return a.Clone();
            return v;
        }
    }

    /// <summary>Reads and writes the class file format (README.md).</summary>
    internal static class ClassFile
    {
        public static WmiObj Read(string file, string ns, out List<WmiObj> instances)
        {
            var lines = File.ReadAllLines(file);
            int i = 0;
            WmiObj def = null;
            instances = new List<WmiObj>();
            WmiObj cur = null;
            for (; i < lines.Length; i++)
            {
                var line = lines[i].Trim();
                if (line.Length == 0 || line.StartsWith("#")) continue;
                if (line.IndexOf('=') < 0 && line.IndexOf(':') < 0)
                {
                    var words = line.Split((char[])null, StringSplitOptions.RemoveEmptyEntries);
                    if (words[0].Equals("class", StringComparison.OrdinalIgnoreCase) && words.Length > 1)
                    {
                        def = new WmiObj { ClassName = words[1], Namespace = ns, IsClass = true };
                        cur = def;
                        continue;
                    }
                    if (words[0].Equals("instance", StringComparison.OrdinalIgnoreCase) && words.Length == 1)
                    {
                        if (def == null) def = new WmiObj { ClassName = Path.GetFileNameWithoutExtension(file), Namespace = ns, IsClass = true };
                        cur = def.Spawn();
                        instances.Add(cur);
                        continue;
                    }
                }
                if (cur == null) throw new FormatException(file + ":" + (i + 1) + ": 'class <Name>' expected");
                ReadProp(lines, ref i, cur, file);
            }
            if (def == null) def = new WmiObj { ClassName = Path.GetFileNameWithoutExtension(file), Namespace = ns, IsClass = true };
            return def;
        }

        static void ReadProp(string[] lines, ref int i, WmiObj target, string file)
        {
            var line = lines[i].Trim();
            int eq = line.IndexOf('=');
            string left = (eq < 0 ? line : line.Substring(0, eq)).Trim();
            string right = eq < 0 ? null : line.Substring(eq + 1).Trim();
            string decl = null;
            int colon = left.IndexOf(':');
            if (colon >= 0) { decl = left.Substring(colon + 1).Trim(); left = left.Substring(0, colon).Trim(); }
            bool append = left.EndsWith("[]");
            string name = append ? left.Substring(0, left.Length - 2).Trim() : left;
            if (name.Equals("__class", StringComparison.OrdinalIgnoreCase)) { target.ClassName = right; return; }

            var p = target.Find(name);
            if (decl != null)
            {
                var words = decl.Split((char[])null, StringSplitOptions.RemoveEmptyEntries);
                string tn = words.Length > 0 ? words[0] : "string";
                bool arr = tn.EndsWith("[]");
                if (arr) tn = tn.Substring(0, tn.Length - 2);
                if (!Enum.TryParse(tn, true, out CimType t)) throw new FormatException(file + ":" + (i + 1) + ": unknown type '" + tn + "'");
                if (p == null) { p = new WmiProp { Name = name }; target.Props.Add(p); }
                p.Type = t; p.IsArray = arr || append; p.Value = null;
                p.Key = words.Skip(1).Any(w => w.Equals("key", StringComparison.OrdinalIgnoreCase));
            }
            else if (p == null)
            {
                p = new WmiProp { Name = name, Type = CimType.String, IsArray = append };
                target.Props.Add(p);
            }
            if (right == null) return;

            object v;
            if (right == "{")
            {
                var o = new WmiObj();
                for (i++; i < lines.Length && lines[i].Trim() != "}"; i++)
                {
                    var l = lines[i].Trim();
                    if (l.Length == 0 || l.StartsWith("#")) continue;
                    ReadProp(lines, ref i, o, file);
                }
                if (p.Type != CimType.Object && decl == null) p.Type = CimType.Object;
                v = o;
            }
            else if (right == "[]") { p.Value = Cim.Convert(new object[0], p.Type, true); p.IsArray = true; return; }
            else if (right.Length >= 2 && right[0] == '"' && right[right.Length - 1] == '"') v = Unquote(right);
            else if (right.Length == 0 && p.Type != CimType.String && p.Type != CimType.Reference && p.Type != CimType.DateTime) v = null;
            else v = right;

            if (append)
            {
                var old = p.Value as Array;
                var list = new List<object>();
                if (old != null) foreach (var e in old) list.Add(e);
                list.Add(v is WmiObj ? v : Cim.Convert(v, p.Type, false));
                p.IsArray = true;
                p.Value = Cim.Convert(list.ToArray(), p.Type, true);
            }
            else p.Value = Cim.Convert(v, p.Type, p.IsArray);
        }

        static string Unquote(string s)
        {
            var sb = new StringBuilder();
            for (int i = 1; i < s.Length - 1; i++)
            {
                char c = s[i];
                if (c == '\\' && i + 1 < s.Length - 1)
                {
                    char n = s[++i];
                    sb.Append(n == 'n' ? '\n' : n == 'r' ? '\r' : n == 't' ? '\t' : n == '0' ? '\0' : n);
                }
                else sb.Append(c);
            }
            return sb.ToString();
        }

        static string Quote(string s)
        {
            bool plain = s.Length > 0 && s.Trim() == s && s[0] != '"' && s != "{" && s != "[]"
                         && s.IndexOfAny(new[] { '\n', '\r', '\0', '\t' }) < 0;
            if (plain) return s;
            if (s.Length == 0) return "";
            var sb = new StringBuilder("\"");
            foreach (char c in s)
                sb.Append(c == '\\' ? "\\\\" : c == '"' ? "\\\"" : c == '\n' ? "\\n" : c == '\r' ? "\\r" : c == '\t' ? "\\t" : c == '\0' ? "\\0" : c.ToString());
            return sb.Append('"').ToString();
        }

        static string TypeName(WmiProp p) => p.Type.ToString().ToLowerInvariant() + (p.IsArray ? "[]" : "");

        public static void Write(string file, WmiObj def, IEnumerable<WmiObj> instances)
        {
            var sb = new StringBuilder();
            sb.Append("class ").Append(def.ClassName).Append('\n');
            foreach (var p in def.Props)
            {
                sb.Append("  ").Append(p.Name).Append(" : ").Append(TypeName(p)).Append(p.Key ? " key" : "");
                if (p.Value != null && !p.IsArray) WriteValue(sb, "  ", p);
                else { sb.Append('\n'); if (p.Value != null) WriteValue(sb, "  ", p); }
            }
            foreach (var inst in instances)
            {
                sb.Append("\ninstance\n");
                foreach (var p in inst.Props)
                {
                    if (p.Value == null) continue;
                    var d = def.Find(p.Name);
                    bool typed = d == null || d.Type != p.Type || d.IsArray != p.IsArray;
                    WriteProp(sb, "  ", p, typed);
                }
            }
            string tmp = file + ".tmp";
            File.WriteAllText(tmp, sb.ToString());
            if (File.Exists(file)) File.Delete(file);
            File.Move(tmp, file);
        }

        static void WriteProp(StringBuilder sb, string ind, WmiProp p, bool typed)
        {
            bool decl = typed && (p.Type != CimType.String || p.IsArray || p.Key);
            if (p.IsArray)
            {
                if (decl) sb.Append(ind).Append(p.Name).Append(" : ").Append(TypeName(p)).Append(p.Key ? " key" : "").Append('\n');
                WriteValue(sb, ind, p);
                return;
            }
            sb.Append(ind).Append(p.Name);
            if (decl) sb.Append(" : ").Append(TypeName(p)).Append(p.Key ? " key" : "");
            WriteValue(sb, ind, p);
        }

        // Writes " = value" after the name, or whole "Name[] = v" lines for arrays.
        static void WriteValue(StringBuilder sb, string ind, WmiProp p)
        {
            if (p.IsArray && p.Value is Array a)
            {
                if (a.Length == 0) { sb.Append(ind).Append(p.Name).Append(" = []\n"); return; }
                foreach (var e in a) { sb.Append(ind).Append(p.Name).Append("[] ="); WriteScalar(sb, ind, e); }
                return;
            }
            sb.Append(" =");
            WriteScalar(sb, ind, p.Value);
        }

        static void WriteScalar(StringBuilder sb, string ind, object v)
        {
            if (v is WmiObj o)
            {
                sb.Append(" {\n");
                if (o.ClassName != null) sb.Append(ind).Append("  __class = ").Append(o.ClassName).Append('\n');
                foreach (var p in o.Props) if (p.Value != null) WriteProp(sb, ind + "  ", p, true);
                sb.Append(ind).Append("}\n");
                return;
            }
            var t = v == null ? "" : Quote(Cim.ToText(v));
            sb.Append(t.Length > 0 ? " " : "").Append(t).Append('\n');
        }
    }

    /// <summary>The repository: namespace folders with one file per class (README.md).</summary>
    internal static class Repo
    {
        internal static readonly object Lock = new object();
        const string Ext = ".txt";

        public static string Root
        {
            get
            {
                var r = Environment.GetEnvironmentVariable("WMI_REPOSITORY");
                return string.IsNullOrEmpty(r) ? Path.Combine(Path.GetTempPath(), "wmi-repository") : r;
            }
        }

        static string Entry(string dir, string name, bool isDir)
        {
            if (!Directory.Exists(dir)) return null;
            var exact = Path.Combine(dir, name);
            if (isDir ? Directory.Exists(exact) : File.Exists(exact)) return exact;
            var all = isDir ? Directory.GetDirectories(dir) : Directory.GetFiles(dir);
            return all.FirstOrDefault(e => string.Equals(Path.GetFileName(e), name, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>The folder of a namespace, or null.</summary>
        public static string NsDir(string ns)
        {
            ns = ObjPath.NormNs(ns);
            if (string.IsNullOrEmpty(ns)) return null;
            string dir = Root;
            var parts = ns.Split('\\');
            string lower = ns.ToLowerInvariant();
            if (lower == "root" || lower == @"root\default" || lower == @"root\cimv2")
            {
                Directory.CreateDirectory(Root);
                foreach (var part in parts)
                    dir = Entry(dir, part, true) ?? Directory.CreateDirectory(Path.Combine(dir, part)).FullName;
                return dir;
            }
            foreach (var part in parts)
            {
                dir = Entry(dir, part, true);
                if (dir == null) return null;
            }
            return dir;
        }

        public static bool NamespaceExists(string ns) { lock (Lock) return NsDir(ns) != null; }

        public static string RequireNs(string ns) => NsDir(ns) ?? throw Err.InvalidNamespace(ObjPath.NormNs(ns));

        public static List<string> ChildNamespaces(string ns)
        {
            lock (Lock) return Directory.GetDirectories(RequireNs(ns)).Select(Path.GetFileName).OrderBy(n => n, StringComparer.OrdinalIgnoreCase).ToList();
        }

        public static void CreateNamespace(string parent, string name)
        {
            lock (Lock)
            {
                var dir = RequireNs(parent);
                if (Entry(dir, name, true) == null) Directory.CreateDirectory(Path.Combine(dir, name));
            }
        }

        public static void DeleteNamespace(string parent, string name)
        {
            lock (Lock)
            {
                var d = Entry(RequireNs(parent), name, true) ?? throw Err.NotFound();
                Directory.Delete(d, true);
            }
        }

        static string ClassFilePath(string dir, string cls) => Entry(dir, cls + Ext, false);

        /// <summary>Classes stored in a namespace (file names), in order.</summary>
        public static List<string> ClassNames(string ns)
        {
            lock (Lock)
                return Directory.GetFiles(RequireNs(ns), "*" + Ext).Select(Path.GetFileNameWithoutExtension)
                    .OrderBy(n => n, StringComparer.OrdinalIgnoreCase).ToList();
        }

        /// <summary>A stored class with its instances, or null when no file holds it.</summary>
        public static WmiObj LoadStored(string ns, string cls, out List<WmiObj> instances)
        {
            lock (Lock)
            {
                instances = new List<WmiObj>();
                var f = ClassFilePath(RequireNs(ns), cls);
                if (f == null) return null;
                var def = ClassFile.Read(f, ObjPath.NormNs(ns), out instances);
                foreach (var i in instances) i.Namespace = def.Namespace;
                return def;
            }
        }

        /// <summary>The class definition (stored, else from its behaviour), or null.</summary>
        public static WmiObj GetClass(string ns, string cls)
        {
            if (string.IsNullOrEmpty(cls)) return null;
            var def = LoadStored(ns, cls, out _);
            if (def != null) return def;
            var b = Behaviours.For(ns, cls);
            var d = b?.Definition?.Invoke(ObjPath.NormNs(ns));
            if (d != null) { d.Namespace = ObjPath.NormNs(ns); d.IsClass = true; }
            return d;
        }

        public static WmiObj RequireClass(string ns, string cls) => GetClass(ns, cls) ?? throw Err.NotFound(ObjPath.NormNs(ns));

        public static void PutClass(WmiObj def)
        {
            lock (Lock)
            {
                var dir = RequireNs(def.Namespace);
                var old = LoadStored(def.Namespace, def.ClassName, out var insts);
                var f = ClassFilePath(dir, def.ClassName) ?? Path.Combine(dir, def.ClassName + Ext);
                var d = def.Clone();
                d.IsClass = true;
                // instances keep the values of properties the class still has
                var kept = insts.Select(i =>
                {
                    var n = d.Spawn();
                    foreach (var p in n.Props) { var o = i.Find(p.Name); if (o != null && o.Type == p.Type && o.IsArray == p.IsArray) p.Value = o.Value; }
                    return n;
                }).ToList();
                ClassFile.Write(f, d, kept);
            }
        }

        public static void DeleteClass(string ns, string cls)
        {
            lock (Lock)
            {
                var f = ClassFilePath(RequireNs(ns), cls) ?? throw Err.NotFound(ObjPath.NormNs(ns));
                File.Delete(f);
            }
        }

        /// <summary>All instances of a class (behaviour first, else stored); throws Not found for no class.</summary>
        public static List<WmiObj> Instances(string ns, string cls)
        {
            ns = ObjPath.NormNs(ns);
            lock (Lock) RequireNs(ns);
            var b = Behaviours.For(ns, cls);
            if (b?.Enumerate != null) return b.Enumerate(ns);
            var def = LoadStored(ns, cls, out var insts);
            if (def == null && b?.Definition == null) throw Err.NotFound(ns);
            return insts;
        }

        public static WmiObj GetInstance(string ns, string cls, IDictionary<string, object> keys)
            => Instances(ns, cls).FirstOrDefault(i => i.MatchesKeys(keys)) ?? throw Err.NotFound(ObjPath.NormNs(ns));

        /// <summary>Stores an instance (replacing the one with the same keys); returns what was stored.</summary>
        public static WmiObj PutInstance(WmiObj inst)
        {
            var ns = ObjPath.NormNs(inst.Namespace);
            var b = Behaviours.For(ns, inst.ClassName);
            if (b?.Put != null) return b.Put(ns, inst);
            lock (Lock)
            {
                var def = LoadStored(ns, inst.ClassName, out var insts) ?? throw Err.InvalidClass(ns);
                var n = inst.Clone();
                n.Namespace = ns; n.IsClass = false; n.ClassName = def.ClassName;
                foreach (var dp in def.Props) { var p = n.Find(dp.Name); if (p != null) p.Key = dp.Key; }
                b?.BeforePut?.Invoke(ns, n, insts);
                var keys = n.KeyValues();
                int at = insts.FindIndex(i => i.MatchesKeys(keys));
                if (at >= 0) insts[at] = n; else insts.Add(n);
                ClassFile.Write(ClassFilePath(RequireNs(ns), def.ClassName), def, insts);
                return n;
            }
        }

        public static void DeleteInstance(string ns, string cls, IDictionary<string, object> keys)
        {
            ns = ObjPath.NormNs(ns);
            var b = Behaviours.For(ns, cls);
            if (b?.Delete != null) { b.Delete(ns, keys); return; }
            lock (Lock)
            {
                var def = LoadStored(ns, cls, out var insts) ?? throw Err.NotFound(ns);
                int at = insts.FindIndex(i => i.MatchesKeys(keys));
                if (at < 0) throw Err.NotFound(ns);
                insts.RemoveAt(at);
                ClassFile.Write(ClassFilePath(RequireNs(ns), def.ClassName), def, insts);
            }
        }
    }
}
