// Stands in for SQL Server: the server's catalog (databases, objects, logins, users, roles, role members,
// linked servers and their logins, grants, view rows), kept in the text file catalog.txt of the data
// folder, one record a line, fields separated by tabs; every batch received is appended to batches.log.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace SqlServerStandIn
{
    class CatalogStore
    {
        readonly string catalogFile, batchFile;

        public CatalogStore(string folder)
        {
            catalogFile = Path.Combine(folder, "catalog.txt");
            batchFile = Path.Combine(folder, "batches.log");
        }

        /// <summary>Read anew for every batch, so a file changed by hand between batches counts.</summary>
        public Catalog Load()
        {
            var catalog = new Catalog();
            if (File.Exists(catalogFile))
                foreach (string line in File.ReadAllLines(catalogFile, Encoding.UTF8))
                    if (line.Trim().Length > 0) catalog.Records.Add(line.Split('\t'));
            return catalog;
        }

        public void Save(Catalog catalog)
        {
            File.WriteAllLines(catalogFile, catalog.Records.Select(r => string.Join("\t", r)), new UTF8Encoding(false));
        }

        public void Record(string database, string sql)
        {
            File.AppendAllText(batchFile, "-- " + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " [" + database + "]\n" + sql + "\nGO\n", new UTF8Encoding(false));
        }
    }

    class Catalog
    {
        /// <summary>Fixed database roles every database has (the one the callers use).</summary>
        public static readonly string[] FixedRoles = { "db_datareader" };

        public readonly List<string[]> Records = new List<string[]>();
        public bool Changed;

        static bool Same(string a, string b) { return string.Equals(a, b, StringComparison.OrdinalIgnoreCase); }

        /// <summary>Records of a kind whose first fields equal the given ones (in any case).</summary>
        public IEnumerable<string[]> Where(string kind, params string[] fields)
        {
            return Records.Where(r => Same(r[0], kind) && r.Length > fields.Length
                && fields.Select((f, i) => f == null || Same(r[i + 1], f)).All(x => x));
        }

        public string[] Find(string kind, params string[] fields) { return Where(kind, fields).FirstOrDefault(); }

        public void Add(params string[] record) { Records.Add(record); Changed = true; }

        public void Remove(string kind, params string[] fields)
        {
            foreach (string[] r in Where(kind, fields).ToList()) { Records.Remove(r); Changed = true; }
        }

        public string Field(string[] record, int index) { return record != null && record.Length > index ? record[index] : ""; }

        /// <summary>The database's name as the catalog spells it, or null.</summary>
        public string FindDatabase(string name) { string[] r = Find("database", name); return r == null ? null : r[1]; }

        public string[] FindObject(string database, string name) { return Find("object", database, name); }

        public bool PrincipalExists(string database, string name)
        {
            return FixedRoles.Any(f => Same(f, name)) || Find("user", database, name) != null || Find("role", database, name) != null;
        }

        /// <summary>The columns of a view: the names listed in its object record.</summary>
        public string[] ViewColumns(string[] view)
        {
            return Field(view, 4).Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries).Select(c => c.Trim()).ToArray();
        }
    }
}
