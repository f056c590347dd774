// Stands in for SQL Server: the TDS 7.4 tokens the stand-in answers with (MS-TDS 2.2.7).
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
}
