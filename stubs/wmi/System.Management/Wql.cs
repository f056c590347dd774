// Stands in for WMI's object path parser and WQL query engine (the subset the programs use),
// answering over the file repository (Repository.cs).
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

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

    /// <summary>SELECT * | p1, p2 FROM Class [WHERE expr] with AND/OR/NOT, comparisons, LIKE, IS [NOT] NULL.</summary>
    internal sealed class Wql
    {
        public List<string> Select;   // null: *
        public string From;
        Node where;

        abstract class Node { public abstract bool Eval(WmiObj o); }
        sealed class And : Node { public Node A, B; public override bool Eval(WmiObj o) => A.Eval(o) && B.Eval(o); }
        sealed class Or : Node { public Node A, B; public override bool Eval(WmiObj o) => A.Eval(o) || B.Eval(o); }
        sealed class Not : Node { public Node A; public override bool Eval(WmiObj o) => !A.Eval(o); }
        sealed class Cmp : Node
        {
            public string Prop, Op; public object Lit;
            public override bool Eval(WmiObj o) => Compare(Value(o, Prop), Op, Lit);
        }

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
                if (w.at < w.toks.Count) { w.Expect("WHERE"); w.where = w.OrExpr(); }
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
                if ("<>!".IndexOf(c) >= 0)
                {
                    int n = i + 1 < q.Length && (q[i + 1] == '=' || (c == '<' && q[i + 1] == '>')) ? 2 : 1;
                    t.Add(q.Substring(i, n)); i += n; continue;
                }
                if ("=,()*".IndexOf(c) >= 0) { t.Add(c.ToString()); i++; continue; }
                int s = i;
                while (i < q.Length && !char.IsWhiteSpace(q[i]) && "'\"<>!=,()*".IndexOf(q[i]) < 0) i++;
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

        Node OrExpr()
        {
            var a = AndExpr();
            while (IsWord("OR")) { at++; a = new Or { A = a, B = AndExpr() }; }
            return a;
        }

        Node AndExpr()
        {
            var a = Unary();
            while (IsWord("AND")) { at++; a = new And { A = a, B = Unary() }; }
            return a;
        }

        Node Unary()
        {
            if (IsWord("NOT")) { at++; return new Not { A = Unary() }; }
            if (Peek() == "(") { at++; var e = OrExpr(); if (Peek() != ")") throw Err.InvalidQuery(); at++; return e; }
            var prop = Ident();
            if (IsWord("IS"))
            {
                at++;
                bool not = IsWord("NOT");
                if (not) at++;
                Expect("NULL");
                return new Cmp { Prop = prop, Op = not ? "<>" : "=", Lit = null };
            }
            var op = toks[at++].ToUpperInvariant();
            if (op == "!=") op = "<>";
            if (!new[] { "=", "<>", "<", ">", "<=", ">=", "LIKE" }.Contains(op)) throw Err.InvalidQuery();
            return new Cmp { Prop = prop, Op = op, Lit = Literal(toks[at++]) };
        }

        static object Literal(string t)
        {
            if (t.StartsWith("'")) return t.Substring(1);
            if (t.Equals("TRUE", StringComparison.OrdinalIgnoreCase)) return true;
            if (t.Equals("FALSE", StringComparison.OrdinalIgnoreCase)) return false;
            if (t.Equals("NULL", StringComparison.OrdinalIgnoreCase)) return null;
            if (double.TryParse(t, NumberStyles.Float, CultureInfo.InvariantCulture, out double d)) return d;
            throw Err.InvalidQuery();
        }

        /// <summary>A property or system property (__CLASS, __PATH, __RELPATH, ...) of an object.</summary>
        internal static object Value(WmiObj o, string name)
        {
            if (name.StartsWith("__"))
            {
                switch (name.ToUpperInvariant())
                {
                    case "__CLASS": return o.ClassName;
                    case "__DYNASTY": return o.ClassName;
                    case "__SUPERCLASS": return null;
                    case "__PATH": return o.FullPath;
                    case "__RELPATH": return o.RelPath;
                    case "__NAMESPACE": return o.Namespace;
                    case "__SERVER": return Environment.MachineName;
                    case "__GENUS": return o.IsClass ? 1 : 2;
                    case "__PROPERTY_COUNT": return o.Props.Count;
                }
            }
            var p = o.Find(name);
            if (p == null) throw Err.NotFound(o.Namespace);
            return p.Value;
        }

        static bool Compare(object v, string op, object lit)
        {
            if (lit == null || v == null) return op == "=" ? v == lit : op == "<>" && (v == null) != (lit == null);
            if (v is Array || v is WmiObj) return false;
            int c;
            if (v is bool vb) c = vb.CompareTo(lit is bool lb ? lb : lit is double ld ? ld != 0 : Cim.Convert(lit, CimType.Boolean, false) is bool cb && cb);
            else if (v is string vs)
            {
                var ls = Cim.ToText(lit);
                if (op == "LIKE") return Like(vs, ls);
                c = string.Compare(vs, ls, StringComparison.OrdinalIgnoreCase);
                if (c != 0 && (op == "=" || op == "<>") && ObjPath.SameObject(vs, ls)) c = 0;
            }
            else
            {
                double dv = Convert.ToDouble(v is char ch ? (int)ch : v, CultureInfo.InvariantCulture);
                double dl;
                if (lit is double d) dl = d;
                else if (lit is bool b) dl = b ? 1 : 0;
                else if (!double.TryParse(Cim.ToText(lit), NumberStyles.Float, CultureInfo.InvariantCulture, out dl)) return op == "<>";
                c = dv.CompareTo(dl);
            }
            switch (op)
            {
                case "=": return c == 0;
                case "<>": return c != 0;
                case "<": return c < 0;
                case ">": return c > 0;
                case "<=": return c <= 0;
                case ">=": return c >= 0;
                default: return false;
            }
        }

        static bool Like(string v, string pattern)
        {
            var rx = new StringBuilder("^");
            for (int i = 0; i < pattern.Length; i++)
            {
                char c = pattern[i];
                if (c == '%') rx.Append(".*");
                else if (c == '_') rx.Append('.');
                else if (c == '[') { int e = pattern.IndexOf(']', i); if (e < 0) e = pattern.Length - 1; rx.Append(pattern, i, e - i + 1); i = e; }
                else rx.Append(Regex.Escape(c.ToString()));
            }
            return Regex.IsMatch(v, rx.Append('$').ToString(), RegexOptions.IgnoreCase | RegexOptions.Singleline);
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
                try { if (q.where != null && !q.where.Eval(o)) continue; }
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
