// Stands in for SQL Server: a plain TDS server on 127.0.0.1 (PRELOGIN, LOGIN7 with SSPI, SQL_BATCH,
// attention) that carries out each batch on the catalog of its data folder.
// Start: mono SqlServerStandIn.exe [port] [data folder]   (port 1433, data folder "." by default)
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace SqlServerStandIn
{
    static class Program
    {
        static int Main(string[] args)
        {
            int port = args.Length > 0 ? int.Parse(args[0]) : 1433;
            string dataFolder = Path.GetFullPath(args.Length > 1 ? args[1] : ".");
            Directory.CreateDirectory(dataFolder);
            var store = new CatalogStore(dataFolder);
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine("listening on 127.0.0.1:" + port + ", data folder " + dataFolder);
            Console.Out.Flush();
            while (true)
            {
                TcpClient client = listener.AcceptTcpClient();
                var connection = new ClientConnection(client, store);
                new Thread(connection.Run) { IsBackground = true }.Start();
            }
        }
    }

    /// <summary>One client connection: TDS messages in, token streams out.</summary>
    class ClientConnection
    {
        const byte SqlBatch = 0x01, Reply = 0x04, Attention = 0x06, Login7 = 0x10, Sspi = 0x11, PreLogin = 0x12;
        readonly TcpClient client;
        readonly NetworkStream stream;
        readonly CatalogStore store;
        int packetSize = 4096;
        string loginDatabase = "master";
        public string Database = "master";
        public string LoginName = "";

        public ClientConnection(TcpClient client, CatalogStore store)
        {
            this.client = client;
            this.stream = client.GetStream();
            this.store = store;
        }

        public void Run()
        {
            try
            {
                while (true)
                {
                    byte type, status;
                    byte[] message = ReadMessage(out type, out status);
                    if (message == null) break;
                    if ((status & 0x08) != 0 || (status & 0x10) != 0) Database = loginDatabase; // reset connection
                    switch (type)
                    {
                        case PreLogin: SendPreLogin(); break;
                        case Login7: if (!DoLogin(message)) return; break;
                        case Sspi: break; // the rest of the NTLM exchange: accepted as it comes
                        case SqlBatch: RunBatch(Encoding.Unicode.GetString(message, SkipHeaders(message), message.Length - SkipHeaders(message))); break;
                        case Attention: var w = new TokenWriter(); w.Done(0x0020, 0, 0); Send(w); break;
                        default:
                            var e = new TokenWriter(); e.Error(new SqlError(40000, 16, "The TDS message type " + type + " is not supported.")); e.Done(0x0002, 0, 0); Send(e); break;
                    }
                }
            }
            catch (IOException) { }
            catch (SocketException) { }
            catch (Exception ex) { Console.Error.WriteLine(ex); }
            finally { client.Close(); }
        }

        byte[] ReadMessage(out byte type, out byte status)
        {
            var body = new MemoryStream();
            type = 0; status = 0;
            while (true)
            {
                byte[] header = ReadExactly(8);
                if (header == null) return null;
                type = header[0]; status = header[1];
                int length = (header[2] << 8) | header[3];
                byte[] data = ReadExactly(length - 8);
                if (data == null) return null;
                body.Write(data, 0, data.Length);
                if ((status & 0x01) != 0) return body.ToArray();
            }
        }

        byte[] ReadExactly(int count)
        {
            byte[] buffer = new byte[count];
            int read = 0;
            while (read < count)
            {
                int n = stream.Read(buffer, read, count - read);
                if (n <= 0) return null;
                read += n;
            }
            return buffer;
        }

        void Send(TokenWriter tokens)
        {
            byte[] data = tokens.ToArray();
            int chunk = packetSize - 8, offset = 0;
            byte packetId = 1;
            do
            {
                int n = Math.Min(chunk, data.Length - offset);
                byte[] packet = new byte[n + 8];
                packet[0] = Reply;
                packet[1] = (byte)(offset + n >= data.Length ? 0x01 : 0x00);
                packet[2] = (byte)((n + 8) >> 8); packet[3] = (byte)(n + 8);
                packet[6] = packetId++;
                Buffer.BlockCopy(data, offset, packet, 8, n);
                stream.Write(packet, 0, packet.Length);
                offset += n;
            } while (offset < data.Length);
            stream.Flush();
        }

        /// <summary>PRELOGIN answer: version 11.0, encryption not supported, no MARS.</summary>
        void SendPreLogin()
        {
            var options = new List<KeyValuePair<byte, byte[]>> {
                new KeyValuePair<byte, byte[]>(0x00, new byte[] { 11, 0, 0x0B, 0xB8, 0, 0 }), // VERSION
                new KeyValuePair<byte, byte[]>(0x01, new byte[] { 0x02 }),                   // ENCRYPTION: NOT_SUP
                new KeyValuePair<byte, byte[]>(0x02, new byte[] { 0x00 }),                   // INSTOPT
                new KeyValuePair<byte, byte[]>(0x04, new byte[] { 0x00 }),                   // MARS off
            };
            var w = new TokenWriter();
            int offset = options.Count * 5 + 1;
            foreach (var o in options)
            {
                w.Byte(o.Key); w.BigEndian16(offset); w.BigEndian16(o.Value.Length);
                offset += o.Value.Length;
            }
            w.Byte(0xFF);
            foreach (var o in options) w.Bytes(o.Value);
            Send(w);
        }

        bool DoLogin(byte[] m)
        {
            Func<int, string> text = at =>
            {
                int offset = BitConverter.ToUInt16(m, at), chars = BitConverter.ToUInt16(m, at + 2);
                return Encoding.Unicode.GetString(m, offset, chars * 2);
            };
            int requested = BitConverter.ToInt32(m, 8);
            if (requested >= 512 && requested <= 32767) packetSize = requested;
            LoginName = (m[25] & 0x80) != 0 ? Environment.UserName : text(40);
            string database = text(68);
            if (database.Length > 0) loginDatabase = database;
            var w = new TokenWriter();
            lock (store)
            {
                Catalog catalog = store.Load();
                string found = catalog.FindDatabase(loginDatabase);
                if (found == null)
                {
                    w.Error(new SqlError(4060, 11, "Cannot open database \"" + loginDatabase + "\" requested by the login. The login failed."));
                    w.Error(new SqlError(18456, 14, "Login failed for user '" + LoginName + "'."));
                    w.Done(0x0002, 0, 0);
                    Send(w);
                    return false;
                }
                loginDatabase = Database = found;
            }
            w.EnvChange(1, Database, "master");
            w.EnvChangeBytes(7, new byte[] { 0x09, 0x04, 0xD0, 0x00, 0x34 }, new byte[0]); // SQL_Latin1_General_CP1_CI_AS
            w.LoginAck();
            w.EnvChange(4, packetSize.ToString(), "4096");
            w.Done(0, 0, 0);
            Send(w);
            return true;
        }

        /// <summary>Length of ALL_HEADERS in front of a SQL_BATCH or RPC request.</summary>
        static int SkipHeaders(byte[] m)
        {
            if (m.Length < 4) return 0;
            int total = BitConverter.ToInt32(m, 0);
            return total >= 4 && total <= m.Length ? total : 0;
        }

        void RunBatch(string sql)
        {
            var w = new TokenWriter();
            lock (store)
            {
                store.Record(Database, sql);
                Catalog catalog = store.Load();
                new Executor(catalog, this, w).RunBatch(sql);
                if (catalog.Changed) store.Save(catalog);
            }
            Send(w);
        }
    }
}
