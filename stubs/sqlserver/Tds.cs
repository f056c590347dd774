// Stands in for SQL Server: the TDS 7.4 tokens the stand-in answers with (MS-TDS 2.2.7), and the RPC
// parameter values it reads (MS-TDS 2.2.5.5).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;

namespace SqlServerStandIn
{
    /// <summary>An error as SQL Server reports it: number, severity class, message.</summary>
    class SqlError : Exception
    {
        public readonly int Number, Class;
        public readonly bool AbortsBatch;
        public SqlError(int number, int severity, string message, bool abortsBatch = false) : base(message)
        {
            Number = number; Class = severity; AbortsBatch = abortsBatch;
        }
    }

    /// <summary>A result column: nvarchar or tinyint.</summary>
    class Column
    {
        public string Name;
        public bool TinyInt;
        public Column(string name, bool tinyInt = false) { Name = name; TinyInt = tinyInt; }
    }

    class TokenWriter
    {
        static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
        readonly MemoryStream data = new MemoryStream();

        public byte[] ToArray() { return data.ToArray(); }
        public void Byte(int b) { data.WriteByte((byte)b); }
        public void Bytes(byte[] b) { data.Write(b, 0, b.Length); }
        public void UInt16(int v) { Byte(v); Byte(v >> 8); }
        public void Int32(int v) { UInt16(v); UInt16(v >> 16); }
        public void BigEndian16(int v) { Byte(v >> 8); Byte(v); }
        void BVarChar(string s) { Byte(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
        void UsVarChar(string s) { UInt16(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }

        /// <summary>Writes a token whose body starts with its 2-byte length.</summary>
        void Sized(byte token, Action<TokenWriter> body)
        {
            var inner = new TokenWriter();
            body(inner);
            byte[] b = inner.ToArray();
            Byte(token); UInt16(b.Length); Bytes(b);
        }

        public void EnvChange(int type, string newValue, string oldValue)
        {
            Sized(0xE3, t => { t.Byte(type); t.BVarChar(newValue); t.BVarChar(oldValue); });
        }

        public void EnvChangeBytes(int type, byte[] newValue, byte[] oldValue)
        {
            Sized(0xE3, t => { t.Byte(type); t.Byte(newValue.Length); t.Bytes(newValue); t.Byte(oldValue.Length); t.Bytes(oldValue); });
        }

        public void LoginAck()
        {
            Sized(0xAD, t =>
            {
                t.Byte(1);                                  // interface: T-SQL
                t.Bytes(new byte[] { 0x74, 0x00, 0x00, 0x04 }); // TDS 7.4
                t.BVarChar("Microsoft SQL Server");
                t.Bytes(new byte[] { 11, 0, 0x0B, 0xB8 });   // 11.0.3000
            });
        }

        public void Error(SqlError e) { Message(0xAA, e.Number, e.Class, e.Message); }
        public void Info(int number, string text) { Message(0xAB, number, 0, text); }

        void Message(byte token, int number, int severity, string text)
        {
            Sized(token, t =>
            {
                t.Int32(number); t.Byte(1); t.Byte(severity);
                t.UsVarChar(text); t.BVarChar(Environment.MachineName); t.BVarChar(""); t.Int32(1);
            });
        }

        public void Done(int status, int command, long rows)
        {
            Byte(0xFD); UInt16(status); UInt16(command); Int32((int)rows); Int32((int)(rows >> 32));
        }

        public void Result(IList<Column> columns, IEnumerable<object[]> rows)
        {
            Byte(0x81); UInt16(columns.Count);
            foreach (Column c in columns)
            {
                Int32(0);
                if (c.TinyInt) { UInt16(0x0000); Byte(0x30); }
                else { UInt16(0x0001); Byte(0xE7); UInt16(8000); Bytes(Collation); }
                BVarChar(c.Name);
            }
            foreach (object[] row in rows)
            {
                Byte(0xD1);
                for (int i = 0; i < columns.Count; i++)
                {
                    if (columns[i].TinyInt) { Byte(Convert.ToByte(row[i] ?? 0)); continue; }
                    if (row[i] == null) { UInt16(0xFFFF); continue; }
                    byte[] b = Encoding.Unicode.GetBytes(Convert.ToString(row[i], CultureInfo.InvariantCulture));
                    UInt16(b.Length); Bytes(b);
                }
            }
        }
    }

    /// <summary>One RPC parameter value, read from its TYPE_INFO and written back as a T-SQL literal.</summary>
    static class RpcValue
    {
        public static string Read(BinaryReader r)
        {
            byte type = r.ReadByte();
            switch (type)
            {
                case 0xE7: case 0xA7: case 0xEF: case 0xAF: // nvarchar, varchar, nchar, char
                {
                    int max = r.ReadUInt16();
                    r.ReadBytes(5);
                    byte[] raw = max == 0xFFFF ? ReadPlp(r) : ReadShortLength(r);
                    if (raw == null) return "NULL";
                    string s = type == 0xE7 || type == 0xEF ? Encoding.Unicode.GetString(raw) : Encoding.Default.GetString(raw);
                    return "N'" + s.Replace("'", "''") + "'";
                }
                case 0x63: case 0x23: // ntext, text
                {
                    r.ReadInt32();
                    r.ReadBytes(5);
                    int length = r.ReadInt32();
                    if (length == -1) return "NULL";
                    byte[] raw = r.ReadBytes(length);
                    return "N'" + (type == 0x63 ? Encoding.Unicode.GetString(raw) : Encoding.Default.GetString(raw)).Replace("'", "''") + "'";
                }
                case 0x26: case 0x68: // intN, bitN
                {
                    r.ReadByte();
                    int length = r.ReadByte();
                    if (length == 0) return "NULL";
                    byte[] b = r.ReadBytes(length);
                    long v = 0;
                    for (int i = length - 1; i >= 0; i--) v = (v << 8) | b[i];
                    if (length == 4) v = (int)v; else if (length == 2) v = (short)v;
                    return v.ToString(CultureInfo.InvariantCulture);
                }
                default:
                    throw new SqlError(8016, 16, "The incoming tabular data stream (TDS) remote procedure call (RPC) protocol stream is incorrect. Type 0x" + type.ToString("X2") + " is not supported.");
            }
        }

        static byte[] ReadShortLength(BinaryReader r)
        {
            int length = r.ReadUInt16();
            return length == 0xFFFF ? null : r.ReadBytes(length);
        }

        static byte[] ReadPlp(BinaryReader r)
        {
            ulong total = r.ReadUInt64();
            if (total == ulong.MaxValue) return null;
            var all = new MemoryStream();
            for (uint chunk = r.ReadUInt32(); chunk != 0; chunk = r.ReadUInt32())
                all.Write(r.ReadBytes((int)chunk), 0, (int)chunk);
            return all.ToArray();
        }
    }
}
