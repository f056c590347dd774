// Stands in for SQL Server: parses a batch into its statements and carries them out on the catalog:
// USE, IF [NOT] EXISTS (SELECT ...) ..., BEGIN ... END, SELECT (@@VERSION, sysdatabases, sysobjects,
// syslogins, sys.database_principals, views), CREATE/DROP PROCEDURE/FUNCTION, GRANT, CREATE LOGIN, CREATE USER,
// ALTER ROLE ... ADD MEMBER, EXEC sp_addrolemember / sp_dropserver / sp_addlinkedserver / sp_addlinkedsrvlogin.
// Errors carry SQL Server's numbers and messages.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace SqlServerStandIn
{
    class Executor
    {
        const int More = 0x01, Failed = 0x02, Count = 0x10;

        readonly Catalog catalog;
        readonly ClientConnection connection;
        readonly TokenWriter output;
        List<Token> tokens;
        int pos;
        string sql;

        public Executor(Catalog catalog, ClientConnection connection, TokenWriter output)
        {
            this.catalog = catalog; this.connection = connection; this.output = output;
        }

        /// <summary>Parses the whole batch first (a syntax error runs none of it), then runs each statement;
        /// an error ends its statement, and the batch too where SQL Server ends it.</summary>
        public void RunBatch(string batch)
        {
            var statements = new List<Action>();
            try
            {
                sql = batch;
                tokens = Lexer.Split(batch);
                pos = 0;
                while (Skip(";") || pos < tokens.Count) if (pos < tokens.Count) statements.Add(Statement());
            }
            catch (SqlError e) { Fail(e); statements.Clear(); }
            foreach (Action statement in statements)
            {
                try { statement(); }
                catch (SqlError e) { Fail(e); if (e.AbortsBatch) break; }
            }
            output.Done(0, 0, 0);
        }

        void Fail(SqlError e) { output.Error(e); output.Done(More | Failed, 0, 0); }

        // ---- parsing ----

        Token Peek(int ahead = 0) { return pos + ahead < tokens.Count ? tokens[pos + ahead] : null; }
        bool PeekIs(string word) { return Peek() != null && Peek().Is(word); }
        bool Accept(string word) { if (!PeekIs(word)) return false; pos++; return true; }
        bool Skip(string symbol) { if (Peek() == null || Peek().Kind != TokenKind.Symbol || Peek().Value != symbol) return false; pos++; return true; }

        Token Next()
        {
            if (pos >= tokens.Count) throw new SqlError(102, 15, "Incorrect syntax near '" + (tokens.Count > 0 ? tokens[tokens.Count - 1].Value : "") + "'.", true);
            return tokens[pos++];
        }

        SqlError Syntax(Token t) { return new SqlError(102, 15, "Incorrect syntax near '" + (t == null ? "" : t.Value) + "'.", true); }
        void Expect(string word) { Token t = Next(); if (!t.Is(word) && !(t.Kind == TokenKind.Symbol && t.Value == word)) throw Syntax(t); }

        /// <summary>A one- to three-part name ([db].[schema].[object]): its parts.</summary>
        string[] Name()
        {
            var parts = new List<string>();
            while (true)
            {
                Token t = Peek();
                if (t == null || !(t.Kind == TokenKind.Name || t.Kind == TokenKind.Word)) throw Syntax(t);
                parts.Add(t.Value); pos++;
                if (!Skip(".")) return parts.ToArray();
            }
        }

        static string Last(string[] name) { return name[name.Length - 1]; }
        string DatabaseOf(string[] name) { return name.Length >= 3 ? name[0] : connection.Database; }

        Action Statement()
        {
            Token t = Peek();
            if (Accept("USE")) { string[] db = Name(); return () => Use(Last(db)); }
            if (Accept("IF"))
            {
                bool not = Accept("NOT");
                Expect("EXISTS"); Expect("(");
                Func<List<object[]>> query = Select().Rows;
                Expect(")");
                Action then = Statement();
                return () => { if ((query().Count > 0) != not) then(); };
            }
            if (Accept("BEGIN"))
            {
                var block = new List<Action>();
                while (!PeekIs("END")) { if (!Skip(";")) block.Add(Statement()); }
                pos++;
                return () => block.ForEach(s => s());
            }
            if (PeekIs("SELECT")) { Query q = Select(); return () => { var rows = q.Rows(); output.Result(q.Columns, rows); output.Done(More | Count, 0xC1, rows.Count); }; }
            if (Accept("DROP")) return Drop();
            if (Accept("CREATE"))
            {
                if (PeekIs("PROCEDURE") || PeekIs("FUNCTION")) return CreateModule();
                if (Accept("LOGIN")) return CreateLogin();
                if (Accept("USER")) return CreateUser();
            }
            if (Accept("GRANT")) return Grant();
            if (Accept("ALTER") && Accept("ROLE")) return AlterRole();
            if (Accept("EXEC") || Accept("EXECUTE")) return Exec();
            throw Syntax(t);
        }

        // ---- SELECT ----

        class Query
        {
            public List<Column> Columns;
            public Func<List<object[]>> Rows;
        }

        Query Select()
        {
            Expect("SELECT");
            var wanted = new List<string>();
            do
            {
                if (Skip("*")) wanted.Add("*");
                else if (Peek() != null && Peek().Value.StartsWith("@@")) wanted.Add(Next().Value);
                else wanted.Add(Last(Name()));
            } while (Skip(","));
            string[] table = null;
            var where = new List<KeyValuePair<string, string>>();
            string order = null;
            if (Accept("FROM"))
            {
                table = Name();
                if (Accept("AS")) Name();
            }
            if (Accept("WHERE"))
                do
                {
                    string column = Last(Name());
                    Expect("=");
                    where.Add(new KeyValuePair<string, string>(column, Next().Value));
                } while (Accept("AND"));
            if (Accept("ORDER")) { Expect("BY"); order = Last(Name()); }
            if (Accept("OPTION")) { Expect("("); int depth = 1; while (depth > 0) { Token t = Next(); if (t.Value == "(" && t.Kind == TokenKind.Symbol) depth++; if (t.Value == ")" && t.Kind == TokenKind.Symbol) depth--; } }

            // The columns are known when the statement runs (the catalog may change in the batch before it).
            var q = new Query();
            q.Rows = () =>
            {
                List<Column> source; List<object[]> rows;
                Table(table, out source, out rows);
                Func<string, int> index = name =>
                {
                    int i = source.FindIndex(c => string.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase));
                    if (i < 0) throw new SqlError(207, 16, "Invalid column name '" + name + "'.", true);
                    return i;
                };
                foreach (var w in where)
                {
                    int i = index(w.Key);
                    rows = rows.Where(r => string.Equals(Convert.ToString(r[i], CultureInfo.InvariantCulture)?.TrimEnd(), w.Value.TrimEnd(), StringComparison.OrdinalIgnoreCase)).ToList();
                }
                if (order != null)
                {
                    int i = index(order);
                    rows.Sort((a, b) => string.Compare(Convert.ToString(a[i]), Convert.ToString(b[i]), StringComparison.OrdinalIgnoreCase));
                }
                q.Columns = new List<Column>();
                var picks = new List<int>();
                foreach (string w in wanted)
                {
                    if (w == "*") { for (int i = 0; i < source.Count; i++) { picks.Add(i); q.Columns.Add(source[i]); } continue; }
                    int at = index(w);
                    picks.Add(at);
                    q.Columns.Add(new Column(w.StartsWith("@@") ? "" : w, source[at].TinyInt));
                }
                return rows.Select(r => picks.Select(p => r[p]).ToArray()).ToList();
            };
            return q;
        }

        /// <summary>The columns and rows of a table: the system views the callers read, or a seeded view.</summary>
        void Table(string[] name, out List<Column> columns, out List<object[]> rows)
        {
            rows = new List<object[]>();
            if (name == null)
            {
                string version = catalog.Field(catalog.Find("version"), 1);
                columns = new List<Column> { new Column("@@VERSION") };
                rows.Add(new object[] { version.Length > 0 ? version : (object)DBNull.Value });
                return;
            }
            string table = Last(name).ToLowerInvariant(), db = DatabaseOf(name);
            switch (table)
            {
                case "sysdatabases":
                    columns = new List<Column> { new Column("name"), new Column("cmptlevel", true) };
                    foreach (string[] d in catalog.Where("database"))
                        rows.Add(new object[] { d[1], byte.Parse(catalog.Field(d, 2).Length > 0 ? d[2] : "110", CultureInfo.InvariantCulture) });
                    return;
                case "sysobjects":
                    columns = new List<Column> { new Column("name"), new Column("type") };
                    foreach (string[] o in catalog.Where("object", db)) rows.Add(new object[] { o[2], o[3] });
                    return;
                case "syslogins":
                    columns = new List<Column> { new Column("name"), new Column("loginname") };
                    foreach (string[] l in catalog.Where("login")) rows.Add(new object[] { l[1], l[1] });
                    return;
                case "database_principals":
                    columns = new List<Column> { new Column("name") };
                    foreach (string role in Catalog.FixedRoles) rows.Add(new object[] { role });
                    foreach (string[] u in catalog.Where("user", db)) rows.Add(new object[] { u[2] });
                    foreach (string[] r in catalog.Where("role", db)) rows.Add(new object[] { r[2] });
                    return;
            }
            string[] view = catalog.FindObject(db, Last(name));
            if (catalog.FindDatabase(db) == null || view == null || view[3] != "V")
                throw new SqlError(208, 16, "Invalid object name '" + string.Join(".", name) + "'.", true);
            columns = catalog.ViewColumns(view).Select(c => new Column(c)).ToList();
            int width = columns.Count;
            foreach (string[] r in catalog.Where("row", db, view[2]))
                rows.Add(Enumerable.Range(0, width).Select(i => { string v = catalog.Field(r, i + 3); return v == "\\N" ? null : (object)v; }).ToArray());
        }

        // ---- statements on the catalog ----

        void Use(string db)
        {
            string found = catalog.FindDatabase(db);
            if (found == null) throw new SqlError(911, 16, "Database '" + db + "' does not exist. Make sure that the name is entered correctly.", true);
            output.EnvChange(1, found, connection.Database);
            output.Info(5701, "Changed database context to '" + found + "'.");
            connection.Database = found;
            output.Done(More, 0, 0);
        }

        Action Drop()
        {
            Token kind = Next();
            string noun = kind.Is("FUNCTION") ? "function" : kind.Is("PROCEDURE") ? "procedure" : null;
            if (noun == null) throw Syntax(kind);
            string[] name = Name();
            return () =>
            {
                string db = DatabaseOf(name);
                string[] o = catalog.FindObject(db, Last(name));
                bool fits = o != null && (noun == "procedure" ? o[3] == "P" : o[3] == "FN" || o[3] == "TF");
                if (!fits) throw new SqlError(3701, 11, "Cannot drop the " + noun + " '" + string.Join(".", name) + "', because it does not exist or you do not have permission.");
                catalog.Remove("object", db, o[2]);
                catalog.Remove("grant", db, null, o[2]);
                output.Done(More, 0, 0);
            };
        }

        /// <summary>CREATE PROCEDURE/FUNCTION name ... [WITH options] AS body: the rest of the batch is the body.
        /// The catalog keeps the name, the type (P, FN or TF) and the ENCRYPTION option.</summary>
        Action CreateModule()
        {
            bool function = Next().Is("FUNCTION");
            string[] name = Name();
            string type = function ? "FN" : "P";
            bool encrypted = false, options = false;
            int depth = 0;
            while (true)
            {
                Token t = Next();
                if (t.Kind == TokenKind.Symbol) { depth += t.Value == "(" ? 1 : t.Value == ")" ? -1 : 0; continue; }
                if (depth > 0) continue;
                if (function && t.Is("RETURNS") && Peek() != null && Peek().Value.StartsWith("@") && Peek(1) != null && Peek(1).Is("TABLE")) type = "TF";
                else if (t.Is("WITH")) options = true;
                else if (options && t.Is("ENCRYPTION")) encrypted = true;
                else if (t.Is("AS")) break;
            }
            if (pos >= tokens.Count) throw Syntax(tokens[tokens.Count - 1]);
            pos = tokens.Count;
            return () =>
            {
                string db = DatabaseOf(name);
                if (catalog.FindObject(db, Last(name)) != null) throw new SqlError(2714, 16, "There is already an object named '" + Last(name) + "' in the database.");
                catalog.Add("object", db, Last(name), type, encrypted ? "ENCRYPTION" : "");
                output.Done(More, 0, 0);
            };
        }

        Action Grant()
        {
            var permissions = new List<string>();
            do permissions.Add(Next().Value.ToUpperInvariant()); while (Skip(","));
            Expect("ON");
            string[] target = Name();
            Expect("TO");
            var principals = new List<string>();
            do principals.Add(Last(Name())); while (Skip(","));
            return () =>
            {
                string db = DatabaseOf(target);
                string[] o = catalog.FindObject(db, Last(target));
                if (o == null) throw new SqlError(15151, 16, "Cannot find the object '" + Last(target) + "', because it does not exist or you do not have permission.");
                foreach (string p in principals)
                {
                    if (!catalog.PrincipalExists(db, p)) throw new SqlError(15151, 16, "Cannot find the user '" + p + "', because it does not exist or you do not have permission.");
                    foreach (string permission in permissions)
                        if (catalog.Find("grant", db, permission, o[2], p) == null) catalog.Add("grant", db, permission, o[2], p);
                }
                output.Done(More, 0, 0);
            };
        }

        Action CreateLogin()
        {
            string name = Last(Name());
            Expect("FROM"); Expect("WINDOWS"); Expect("WITH"); Expect("DEFAULT_DATABASE"); Expect("=");
            string defaultDb = Last(Name());
            return () =>
            {
                if (catalog.Find("login", name) != null) throw new SqlError(15025, 16, "The server principal '" + name + "' already exists.");
                catalog.Add("login", name, defaultDb);
                output.Done(More, 0, 0);
            };
        }

        Action CreateUser()
        {
            string name = Last(Name());
            Expect("FOR"); Expect("LOGIN");
            string login = Last(Name());
            return () =>
            {
                string db = connection.Database;
                if (catalog.Find("login", login) == null) throw new SqlError(15007, 16, "'" + login + "' is not a valid login or you do not have permission.");
                if (catalog.PrincipalExists(db, name)) throw new SqlError(15023, 16, "User, group, or role '" + name + "' already exists in the current database.");
                catalog.Add("user", db, name, login);
                output.Done(More, 0, 0);
            };
        }

        bool RoleExists(string db, string role)
        {
            return Catalog.FixedRoles.Any(f => f.Equals(role, StringComparison.OrdinalIgnoreCase)) || catalog.Find("role", db, role) != null;
        }

        void AddMember(string db, string role, string member)
        {
            if (catalog.Find("member", db, role, member) == null) catalog.Add("member", db, role, member);
            output.Done(More, 0, 0);
        }

        Action AlterRole()
        {
            string role = Last(Name());
            Expect("ADD"); Expect("MEMBER");
            string member = Last(Name());
            return () =>
            {
                string db = connection.Database;
                if (!RoleExists(db, role)) throw new SqlError(15151, 16, "Cannot alter the role '" + role + "', because it does not exist or you do not have permission.");
                if (!catalog.PrincipalExists(db, member)) throw new SqlError(15151, 16, "Cannot add the principal '" + member + "', because it does not exist or you do not have permission.");
                AddMember(db, role, member);
            };
        }

        /// <summary>EXEC procedure [@name =] value, ...: the system procedures the callers use.</summary>
        Action Exec()
        {
            string[] procedure = Name();
            var args = new List<KeyValuePair<string, string>>();
            Token t = Peek();
            if (t != null && (t.Kind == TokenKind.Text || t.Kind == TokenKind.Name || t.Value.StartsWith("@")))
                do
                {
                    string name = null;
                    if (Peek() != null && Peek().Value.StartsWith("@") && Peek(1) != null && Peek(1).Value == "=") { name = Next().Value.TrimStart('@'); pos++; }
                    Token v = Next();
                    args.Add(new KeyValuePair<string, string>(name, v.Is("NULL") ? null : v.Value));
                } while (Skip(","));
            Func<int, string, string> arg = (index, name) =>
            {
                foreach (var a in args) if (a.Key != null && a.Key.Equals(name, StringComparison.OrdinalIgnoreCase)) return a.Value;
                return index < args.Count && args[index].Key == null ? args[index].Value : null;
            };
            return () =>
            {
                string db = connection.Database;
                switch (Last(procedure).ToLowerInvariant())
                {
                    case "sp_addrolemember":
                    {
                        string role = arg(0, "rolename"), member = arg(1, "membername");
                        if (!RoleExists(db, role)) throw new SqlError(15014, 16, "The role '" + role + "' does not exist in the current database.");
                        if (!catalog.PrincipalExists(db, member)) throw new SqlError(15410, 11, "User or role '" + member + "' does not exist in this database.");
                        AddMember(db, role, member);
                        return;
                    }
                    case "sp_dropserver":
                    {
                        string server = arg(0, "server");
                        if (catalog.Find("linkedserver", server) == null) throw new SqlError(15015, 16, "The server '" + server + "' does not exist. Use sp_helpserver to show available servers.");
                        catalog.Remove("linkedserver", server);
                        catalog.Remove("linkedlogin", server);
                        break;
                    }
                    case "sp_addlinkedserver":
                    {
                        string server = arg(0, "server");
                        if (catalog.Find("linkedserver", server) != null) throw new SqlError(15028, 16, "The server '" + server + "' already exists.");
                        catalog.Add("linkedserver", server, arg(1, "srvproduct"), arg(2, "provider"), arg(5, "provstr"));
                        break;
                    }
                    case "sp_addlinkedsrvlogin":
                    {
                        string server = arg(0, "rmtsrvname"), local = arg(2, "locallogin") ?? "";
                        if (catalog.Find("linkedserver", server) == null) throw new SqlError(15015, 16, "The server '" + server + "' does not exist. Use sp_helpserver to show available servers.");
                        catalog.Remove("linkedlogin", server, local);
                        catalog.Add("linkedlogin", server, local, arg(1, "useself"));
                        break;
                    }
                    default:
                        throw new SqlError(2812, 16, "Could not find stored procedure '" + string.Join(".", procedure) + "'.");
                }
                output.Done(More, 0, 0);
            };
        }
    }
}
