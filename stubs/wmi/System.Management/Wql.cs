// Stands in for WMI's object path parser and WQL query engine (the subset the programs use),
// answering over the file repository (Repository.cs).
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;

namespace System.Management
{
    /// <summary>An object path: [\\server\]namespace:Class[.Key=value,...|=value|=@].</summary>
    internal sealed class ObjPath
    {
        public const string DefaultNs = @"root\cimv2";
        public string Server, Namespace, ClassName;
        public Dictionary<string, object> Keys;   // null: a class path; "" key: Class=value form

        public bool IsInstance => Keys != null;

        /// <summary>root\cimv2 from \\HOST\root\cimv2, //HOST/root/cimv2, \root\cimv2, root/cimv2.</summary>
        public static string NormNs(string ns)
        {
            if (ns == null) return null;
            var s = ns.Trim().Replace('/', '\\');
            if (s.StartsWith(@"\\"))
            {
                s = s.Substring(2);
                int i = s.IndexOf('\\');
                s = i < 0 ? "" : s.Substring(i + 1);
            }
            return s.Trim('\\');
        }

        public static ObjPath Parse(string path, string defaultNs)
        {
            var p = new ObjPath();
            var s = (path ?? "").Trim();
            if (s.StartsWith(@"\\") || s.StartsWith("//"))
            {
                int i = s.IndexOfAny(new[] { '\\', '/' }, 2);
                p.Server = i < 0 ? s.Substring(2) : s.Substring(2, i - 2);
                s = i < 0 ? "" : s.Substring(i);
            }
            int colon = -1;
            for (int i = 0; i < s.Length; i++)
            {
                char c = s[i];
                if (c == '.' || c == '=' || c == '"' || c == '\'') break;
                if (c == ':') { colon = i; break; }
            }
            if (colon >= 0) { p.Namespace = NormNs(s.Substring(0, colon)); s = s.Substring(colon + 1); }
            else if (p.Server != null || s.Contains("\\")) { p.Namespace = NormNs(s); s = ""; }
            if (string.IsNullOrEmpty(p.Namespace)) p.Namespace = NormNs(defaultNs) ?? DefaultNs;
            int k = s.IndexOfAny(new[] { '.', '=' });
            p.ClassName = (k < 0 ? s : s.Substring(0, k)).Trim();
            if (p.ClassName.Length == 0) p.ClassName = null;
            if (k < 0) return p;
            p.Keys = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
            int pos = k;
            if (s[k] == '=')
            {
                var rest = s.Substring(k + 1).Trim();
                if (rest != "@") { pos = k + 1; p.Keys[""] = ReadValue(s, ref pos); }
                return p;
            }
            pos = k + 1;
            while (pos < s.Length)
            {
                int eq = s.IndexOf('=', pos);
                if (eq < 0) throw Err.InvalidPath();
                var name = s.Substring(pos, eq - pos).Trim();
                pos = eq + 1;
                p.Keys[name] = ReadValue(s, ref pos);
                while (pos < s.Length && (s[pos] == ',' || s[pos] == ' ')) pos++;
            }
            return p;
        }

        static object ReadValue(string s, ref int pos)
        {
            while (pos < s.Length && s[pos] == ' ') pos++;
            if (pos < s.Length && (s[pos] == '"' || s[pos] == '\''))
            {
                char q = s[pos++];
                var sb = new StringBuilder();
                while (pos < s.Length && s[pos] != q)
                {
                    if (s[pos] == '\\' && pos + 1 < s.Length && (s[pos + 1] == q || s[pos + 1] == '\\')) pos++;
                    sb.Append(s[pos++]);
                }
                pos++;
                return sb.ToString();
            }
            int start = pos;
            while (pos < s.Length && s[pos] != ',') pos++;
            var raw = s.Substring(start, pos - start).Trim();
            if (raw.Equals("TRUE", StringComparison.OrdinalIgnoreCase)) return true;
            if (raw.Equals("FALSE", StringComparison.OrdinalIgnoreCase)) return false;
            return raw;
        }

        /// <summary>\\MACHINE\namespace:Class[.Key="v",...|="v"|=@] (keys sorted).</summary>
        public string Format()
        {
            var s = @"\\" + Environment.MachineName + @"\" + Namespace + ":" + ClassName;
            if (Keys == null) return s;
            if (Keys.Count == 0) return s + "=@";
            if (Keys.ContainsKey("")) return s + "=" + FormatKeyValue(Keys[""]);
            return s + "." + string.Join(",", Keys.OrderBy(k => k.Key, StringComparer.OrdinalIgnoreCase).Select(k => k.Key + "=" + FormatKeyValue(k.Value)));
        }

        public static string FormatKeyValue(object v)
        {
            switch (v)
            {
                case null: return "\"\"";
                case string s: return "\"" + s.Replace("\\", "\\\\").Replace("\"", "\\\"") + "\"";
                case bool b: return b ? "TRUE" : "FALSE";
                default: return Cim.ToText(v);
            }
        }

        /// <summary>Same object: class and key values equal, in any case (server and namespace ignored).</summary>
        public static bool SameObject(string a, string b)
        {
            try
            {
                var pa = Parse(a, null); var pb = Parse(b, null);
                if (!pa.IsInstance || !pb.IsInstance || !string.Equals(pa.ClassName, pb.ClassName, StringComparison.OrdinalIgnoreCase) || pa.Keys.Count != pb.Keys.Count) return false;
                foreach (var kv in pa.Keys)
                    if (!pb.Keys.TryGetValue(kv.Key, out var v) || !string.Equals(Cim.ToText(kv.Value), Cim.ToText(v), StringComparison.OrdinalIgnoreCase)) return false;
                return true;
            }
            catch (ManagementException) { return false; }
        }
    }

    /// <summary>SELECT * | p1, p2 FROM Class [WHERE p = literal [AND ...]].</summary>
    internal sealed class Wql
    {
        public List<string> Select;   // null: *
        public string From;
        readonly List<KeyValuePair<string, object>> where = new List<KeyValuePair<string, object>>();

        List<string> toks; int at;

        public static Wql Parse(string q)
        {
            var w = new Wql { toks = Tokenize(q ?? "") };
            try
            {
                w.Expect("SELECT");
                if (w.Peek() == "*") { w.at++; }
                else
                {
                    w.Select = new List<string> { w.Ident() };
                    while (w.Peek() == ",") { w.at++; w.Select.Add(w.Ident()); }
                }
                w.Expect("FROM");
                w.From = w.Ident();
                if (w.at < w.toks.Count)
                {
                    w.Expect("WHERE");
                    while (true)
                    {
                        var prop = w.Ident();
                        w.Expect("=");
                        w.where.Add(new KeyValuePair<string, object>(prop, Literal(w.toks[w.at++])));
                        if (!w.IsWord("AND")) break;
                        w.at++;
                    }
                }
                if (w.at < w.toks.Count) throw Err.InvalidQuery();
            }
            catch (ArgumentOutOfRangeException) { throw Err.InvalidQuery(); }
            return w;
        }

        static List<string> Tokenize(string q)
        {
            var t = new List<string>();
            for (int i = 0; i < q.Length;)
            {
                char c = q[i];
                if (char.IsWhiteSpace(c)) { i++; continue; }
                if (c == '\'' || c == '"')
                {
                    var sb = new StringBuilder("'");
                    for (i++; i < q.Length && q[i] != c; i++)
                    {
                        if (q[i] == '\\' && i + 1 < q.Length) i++;
                        sb.Append(q[i]);
                    }
                    i++;
                    t.Add(sb.ToString());
                    continue;
                }
                if ("=,*".IndexOf(c) >= 0) { t.Add(c.ToString()); i++; continue; }
                int s = i;
                while (i < q.Length && !char.IsWhiteSpace(q[i]) && "'\"=,*".IndexOf(q[i]) < 0) i++;
                t.Add(q.Substring(s, i - s));
            }
            return t;
        }

        string Peek() => at < toks.Count ? toks[at] : null;
        bool IsWord(string w) => string.Equals(Peek(), w, StringComparison.OrdinalIgnoreCase);
        void Expect(string w) { if (!IsWord(w)) throw Err.InvalidQuery(); at++; }
        string Ident()
        {
            var t = toks[at++];
            if (t.StartsWith("'") || !(char.IsLetter(t[0]) || t[0] == '_')) throw Err.InvalidQuery();
            return t;
        }

        static object Literal(string t)
        {
            if (t.StartsWith("'")) return t.Substring(1);
            if (t.Equals("TRUE", StringComparison.OrdinalIgnoreCase)) return true;
            if (t.Equals("FALSE", StringComparison.OrdinalIgnoreCase)) return false;
            if (double.TryParse(t, NumberStyles.Float, CultureInfo.InvariantCulture, out double d)) return d;
            throw Err.InvalidQuery();
        }

        /// <summary>A property or the system property __CLASS of an object.</summary>
        internal static object Value(WmiObj o, string name)
        {
            if (string.Equals(name, "__CLASS", StringComparison.OrdinalIgnoreCase)) return o.ClassName;
            var p = o.Find(name);
            if (p == null) throw Err.NotFound(o.Namespace);
            return p.Value;
        }

        /// <summary>Equality as WQL has it: text in any case (an object path also matches the same object's
        /// other path form), booleans and numbers by value.</summary>
        static bool Equal(object v, object lit)
        {
            if (v == null || v is Array || v is WmiObj) return false;
            if (v is bool vb) return vb == (lit is bool lb ? lb : lit is double ld ? ld != 0 : Cim.Convert(lit, CimType.Boolean, false) is bool cb && cb);
            if (v is string vs)
            {
                var ls = Cim.ToText(lit);
                return string.Equals(vs, ls, StringComparison.OrdinalIgnoreCase) || ObjPath.SameObject(vs, ls);
            }
            double dv = Convert.ToDouble(v is char ch ? (int)ch : v, CultureInfo.InvariantCulture);
            if (lit is double d) return dv == d;
            if (lit is bool b) return dv == (b ? 1 : 0);
            return double.TryParse(Cim.ToText(lit), NumberStyles.Float, CultureInfo.InvariantCulture, out double dl) && dv == dl;
        }

        /// <summary>Runs a query in a namespace: instances, or class definitions for meta_class.</summary>
        public static List<WmiObj> Run(string ns, string query)
        {
            var q = Parse(query);
            ns = ObjPath.NormNs(ns);
            Repo.RequireNs(ns);
            List<WmiObj> all;
            WmiObj def = null;
            if (q.From.Equals("meta_class", StringComparison.OrdinalIgnoreCase))
                all = Repo.ClassNames(ns).Select(n => Repo.GetClass(ns, n)).Where(c => c != null).ToList();
            else
            {
                def = Repo.GetClass(ns, q.From) ?? throw Err.InvalidClass(ns);
                all = Repo.Instances(ns, q.From);
            }
            if (def != null && q.Select != null)
                foreach (var s in q.Select) if (!s.StartsWith("__") && def.Find(s) == null) throw Err.InvalidQuery(ns);
            var res = new List<WmiObj>();
            foreach (var o in all)
            {
                try { if (!q.where.All(w => Equal(Value(o, w.Key), w.Value))) continue; }
                catch (ManagementException) { throw Err.InvalidQuery(ns); }
                if (q.Select == null || o.IsClass) { res.Add(o); continue; }
                var r = o.Clone();
                r.Props = o.Props.Where(p => q.Select.Any(s => string.Equals(s, p.Name, StringComparison.OrdinalIgnoreCase))).Select(p => p.Clone()).ToList();
                res.Add(r);
            }
            return res;
        }
    }
}
