// Stand-in for Microsoft SQL Server: a TDS 7.4 endpoint on 127.0.0.1 for System.Data.SqlClient, each database a SQLite file.
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Ralvaria.Utilities;

namespace SqlServerStandIn
{
    static class Program
    {
        internal static string Folder, User, Password;

        // Usage: SqlServer.exe <port> <folder> <user> <password>
        static void Main(string[] args)
        {
            if (args.Length != 4)
            {
                Console.Error.WriteLine("usage: SqlServer.exe <port> <folder> <user> <password>");
                Environment.Exit(2);
            }
            Folder = Path.GetFullPath(args[1]);
            User = args[2];
            Password = args[3];
            Directory.CreateDirectory(Folder);
            var listener = new TcpListener(IPAddress.Loopback, int.Parse(args[0]));
            listener.Start();
            Console.WriteLine("SQL Server stand-in on 127.0.0.1:" + args[0] + ", databases in " + Folder);
            while (true)
            {
                var client = listener.AcceptTcpClient();
                new Thread(() => new Session(client).Run()) { IsBackground = true }.Start();
            }
        }
    }

    /// <summary>A SQL Server error, sent to the client as an ERROR token.</summary>
    class ServerError : Exception
    {
        public readonly int Number;
        public ServerError(int number, string message) : base(message) { Number = number; }
    }

    /// <summary>One client connection: TDS messages in, tokens out, statements run on the current database's SQLite file.</summary>
    class Session
    {
        enum Kind { Int, BigInt, Float, Bit, Date, Str, Bin }

        const string NamePattern = @"(\[(?:[^\]]|\]\])+\]|\w+)";
        const RegexOptions I = RegexOptions.IgnoreCase | RegexOptions.Singleline;
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        static long s_lastTransaction;

        readonly TcpClient m_client;
        Stream m_net;
        int m_packetSize = 4096;
        readonly MemoryStream m_out = new MemoryStream();
        readonly BinaryWriter w;
        string m_db;
        DbConnection m_lite;
        DbTransaction m_tx;
        long m_txId;

        public Session(TcpClient client)
        {
            m_client = client;
            w = new BinaryWriter(m_out);
        }

        public void Run()
        {
            try
            {
                m_net = m_client.GetStream();
                while (true)
                {
                    byte type, status;
                    byte[] msg = ReadMessage(out type, out status);
                    if (msg == null) break;
                    // A pooled connection being reused: whatever transaction it had is gone.
                    if ((status & 0x18) != 0 && m_tx != null) { m_tx.Rollback(); m_tx = null; }
                    switch (type)
                    {
                        case 0x12: PreLogin(); break;
                        case 0x10: if (!Login(msg)) { Flush(); return; } break;
                        case 0x01: Batch(msg); break;
                        case 0x03: Rpc(msg); break;
                        case 0x0E: TransactionManager(msg); break;
                        case 0x06: Done(0xFD, 0x20, 0, 0); break; // attention acknowledged
                    }
                    Flush();
                }
            }
            catch (Exception e)
            {
                if (!(e is IOException)) Console.Error.WriteLine(e);
            }
            finally
            {
                m_tx?.Dispose();
                m_lite?.Dispose();
                m_client.Close();
            }
        }

        // ---- packets ----

        byte[] ReadMessage(out byte type, out byte status)
        {
            var msg = new MemoryStream();
            var header = new byte[8];
            type = status = 0;
            bool first = true;
            do
            {
                if (!ReadFull(header)) return null;
                if (first) { type = header[0]; status = header[1]; first = false; }
                var body = new byte[((header[2] << 8) | header[3]) - 8];
                if (!ReadFull(body)) return null;
                msg.Write(body, 0, body.Length);
            } while ((header[1] & 0x01) == 0);
            return msg.ToArray();
        }

        bool ReadFull(byte[] buf)
        {
            for (int got = 0, n; got < buf.Length; got += n)
                if ((n = m_net.Read(buf, got, buf.Length - got)) == 0) return false;
            return true;
        }

        /// <summary>Sends the tokens written so far as one reply message.</summary>
        void Flush()
        {
            byte[] data = m_out.ToArray();
            m_out.SetLength(0);
            int chunk = m_packetSize - 8, id = 1, at = 0;
            do
            {
                int n = Math.Min(chunk, data.Length - at);
                bool last = at + n == data.Length;
                var packet = new byte[n + 8];
                packet[0] = 0x04;
                packet[1] = (byte)(last ? 0x01 : 0x00);
                packet[2] = (byte)((n + 8) >> 8);
                packet[3] = (byte)(n + 8);
                packet[6] = (byte)id++;
                Array.Copy(data, at, packet, 8, n);
                m_net.Write(packet, 0, packet.Length);
                at += n;
            } while (at < data.Length);
        }

        // ---- login ----

        void PreLogin()
        {
            // Options VERSION, ENCRYPTION, INSTOPT, MARS, then their data: version 15.0.2000,
            // ENCRYPT_NOT_SUP, instance matched, MARS off.
            w.Write(new byte[] {
                0x00, 0, 21, 0, 6,
                0x01, 0, 27, 0, 1,
                0x02, 0, 28, 0, 1,
                0x04, 0, 29, 0, 1,
                0xFF,
                15, 0, 0x07, 0xD0, 0, 0,
                0x02,
                0x00,
                0x00 });
        }

        bool Login(byte[] msg)
        {
            Func<int, string> field = at => Encoding.Unicode.GetString(msg, U16(msg, at), U16(msg, at + 2) * 2);
            int size = BitConverter.ToInt32(msg, 8);
            if (size >= 512) m_packetSize = size;
            string user = field(40);
            var pw = new byte[U16(msg, 46) * 2];
            for (int i = 0; i < pw.Length; i++)
            {
                int b = msg[U16(msg, 44) + i] ^ 0xA5;
                pw[i] = (byte)((b >> 4) | (b << 4));
            }
            string db = field(68);
            if (db == "") db = "master";
            if (user != Program.User || Encoding.Unicode.GetString(pw) != Program.Password)
                return LoginFailed(18456, 14, "Login failed for user '" + user + "'.");
            if (!Exists(db))
                return LoginFailed(4060, 11, "Cannot open database \"" + db + "\" requested by the login. The login failed.");
            OpenDatabase(db);
            EnvChange(1, db, "master");
            // SQL collation Latin1_General_CI_AS; SqlClient sends it back with string parameters.
            w.Write((byte)0xE3); w.Write((ushort)8); w.Write((byte)7);
            w.Write((byte)5); w.Write(new byte[] { 0x09, 0x04, 0xD0, 0x00, 0x34 }); w.Write((byte)0);
            EnvChange(4, m_packetSize.ToString(Inv), "4096");
            const string prog = "Microsoft SQL Server";
            w.Write((byte)0xAD); w.Write((ushort)(1 + 4 + 1 + prog.Length * 2 + 4));
            w.Write((byte)1); w.Write(new byte[] { 0x74, 0, 0, 4 }); BVarChar(prog); w.Write(new byte[] { 15, 0, 0x07, 0xD0 });
            Done(0xFD, 0, 0, 0);
            return true;
        }

        bool LoginFailed(int number, byte severity, string message)
        {
            Error(number, severity, message);
            Done(0xFD, 0x02, 0, 0);
            return false;
        }

        // ---- requests ----

        void Batch(byte[] msg)
        {
            int headers = BitConverter.ToInt32(msg, 0);
            Execute(Encoding.Unicode.GetString(msg, headers, msg.Length - headers), new List<KeyValuePair<string, object>>(), false);
        }

        /// <summary>An RPC request: only sp_executesql (by id 10 or by name), its statement run with the typed parameters bound by name.</summary>
        void Rpc(byte[] msg)
        {
            var r = new BinaryReader(new MemoryStream(msg));
            r.BaseStream.Position = r.ReadInt32();
            ushort nameLength = r.ReadUInt16();
            string proc = nameLength == 0xFFFF ? (r.ReadUInt16() == 10 ? "sp_executesql" : "?") : Encoding.Unicode.GetString(r.ReadBytes(nameLength * 2));
            r.ReadUInt16();
            var prms = new List<KeyValuePair<string, object>>();
            while (r.BaseStream.Position < msg.Length)
            {
                string name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2));
                r.ReadByte();
                // A parameter type that ReadValue does not handle, such as decimal or datetime2,
                // throws out of Run and closes the connection, whereas SQL Server accepts every
                // TDS parameter type.
                prms.Add(new KeyValuePair<string, object>(name, ReadValue(r)));
            }
            // Only sp_executesql runs here, and any other procedure name gets error 2812, unlike
            // SQL Server, which runs any stored procedure that exists.
            if (!proc.EndsWith("sp_executesql", StringComparison.OrdinalIgnoreCase) || prms.Count == 0)
            {
                Error(2812, 16, "Could not find stored procedure '" + proc + "'.");
                Done(0xFE, 0x02, 0, 0);
                return;
            }
            Execute(prms[0].Value as string ?? "", prms.Skip(2).ToList(), true);
        }

        /// <summary>Transaction manager request: begin, commit or rollback, answered with the descriptor in ENVCHANGE.</summary>
        void TransactionManager(byte[] msg)
        {
            ushort request = BitConverter.ToUInt16(msg, BitConverter.ToInt32(msg, 0));
            try
            {
                if (request == 5)
                {
                    if (m_tx != null) throw new ServerError(3902, "A transaction is already open on this connection.");
                    m_tx = m_lite.BeginTransaction();
                    m_txId = Interlocked.Increment(ref s_lastTransaction);
                    EnvTransaction(8, m_txId, 0);
                }
                else if (request == 7 || request == 8)
                {
                    if (m_tx == null) throw new ServerError(3902, "The " + (request == 7 ? "COMMIT" : "ROLLBACK") + " TRANSACTION request has no corresponding BEGIN TRANSACTION.");
                    if (request == 7) m_tx.Commit(); else m_tx.Rollback();
                    m_tx = null;
                    EnvTransaction((byte)(request == 7 ? 9 : 10), 0, m_txId);
                }
                else throw new ServerError(40000, "Transaction request " + request + " is not supported.");
                Done(0xFD, 0, 0, 0);
            }
            catch (Exception e)
            {
                SendError(e);
                Done(0xFD, 0x02, 0, 0);
            }
        }

        /// <summary>Runs each statement of the text, sending its result set or row count; stops at the first error.</summary>
        void Execute(string sql, List<KeyValuePair<string, object>> prms, bool rpc)
        {
            byte done = rpc ? (byte)0xFF : (byte)0xFD;
            ushort status = 0;
            foreach (string stmt in Split(sql))
            {
                try
                {
                    Statement(stmt, prms, done);
                }
                catch (Exception e)
                {
                    SendError(e);
                    status = 0x02;
                    // Stopping at the first failing statement differs from SQL Server, where many
                    // statement errors of severity 16, such as a constraint violation, let the
                    // rest of the batch run.
                    break;
                }
            }
            if (rpc) { w.Write((byte)0x79); w.Write(0); }
            Done(rpc ? (byte)0xFE : (byte)0xFD, status, 0, 0);
        }

        void Statement(string stmt, List<KeyValuePair<string, object>> prms, byte done)
        {
            Match m;
            if ((m = Regex.Match(stmt, @"^USE\s+" + NamePattern + "$", I)).Success)
            {
                string name = Unquote(m.Groups[1].Value);
                if (!Exists(name)) throw new ServerError(911, "Database '" + name + "' does not exist. Make sure that the name is entered correctly.");
                string old = m_db;
                OpenDatabase(name);
                EnvChange(1, name, old);
                Done(done, 0x01, 0, 0);
                return;
            }
            if ((m = Regex.Match(stmt, @"^CREATE\s+DATABASE\s+" + NamePattern + "$", I)).Success)
            {
                string name = Unquote(m.Groups[1].Value);
                if (Exists(name)) throw new ServerError(1801, "Database '" + name + "' already exists. Choose a different database name.");
                File.WriteAllBytes(DatabaseFile(name), new byte[0]); // an empty file is an empty SQLite database
                Done(done, 0x01, 0, 0);
                return;
            }
            // The database is only checked for existence and its recovery model is never changed,
            // unlike SQL Server, which switches the database to the named model.
            if ((m = Regex.Match(stmt, @"^ALTER\s+DATABASE\s+" + NamePattern + @"\s+SET\s+RECOVERY\s+\w+$", I)).Success)
            {
                string name = Unquote(m.Groups[1].Value);
                if (!Exists(name)) throw new ServerError(5011, "User does not have permission to alter database '" + name + "', the database does not exist, or the database is not in a state that allows access checks.");
                Done(done, 0x01, 0, 0);
                return;
            }
            // sp_addextendedproperty and sp_updateextendedproperty both become INSERT OR REPLACE
            // here, so adding an existing property or updating a missing one succeeds, where SQL
            // Server raises an error. Level types and the level0 name are ignored.
            if ((m = Regex.Match(stmt, @"^EXEC(UTE)?\s+(sys\.)?sp_(add|update)extendedproperty\s+(.*)$", I)).Success)
            {
                var args = Regex.Matches(m.Groups[4].Value, @"@(\w+)\s*=\s*N?'((?:[^']|'')*)'")
                    .Cast<Match>().ToDictionary(a => a.Groups[1].Value.ToLowerInvariant(), a => a.Groups[2].Value.Replace("''", "'"));
                string table, name, value;
                args.TryGetValue("level1name", out table);
                args.TryGetValue("name", out name);
                args.TryGetValue("value", out value);
                RunSQLite("INSERT OR REPLACE INTO xp.props (db, tbl, name, value) VALUES (@db, @tbl, @name, @value)",
                    new[] { Param("@db", m_db), Param("@tbl", table ?? ""), Param("@name", name ?? ""), Param("@value", value) }.ToList(), done);
                return;
            }
            string sqlite = Regex.Replace(stmt, @"\bsys\.databases\b", m2 => DatabasesTable(), I);
            sqlite = Regex.Replace(sqlite, @"\bdb_id\s*\(\s*(?:N?'((?:[^']|'')*)')?\s*\)", m2 =>
            {
                int id = DatabaseId(m2.Groups[1].Success ? m2.Groups[1].Value.Replace("''", "'") : m_db);
                return id > 0 ? id.ToString(Inv) : "NULL";
            }, I);
            sqlite = Regex.Replace(sqlite, @"\bfn_listextendedproperty\s*\(((?:N?'(?:[^']|'')*'|[^')])*)\)", m2 =>
            {
                var args = Regex.Matches(m2.Groups[1].Value, @"N?'((?:[^']|'')*)'|\b(default|null)\b", I).Cast<Match>()
                    .Select(a => a.Groups[1].Success ? a.Groups[1].Value.Replace("''", "'") : null).ToList();
                // Only the property name (first argument) and the level1 name (fifth argument)
                // filter the rows, and objtype is always 'TABLE', whereas SQL Server's
                // fn_listextendedproperty also honours the level types and the level0 name.
                string where = "db = " + Quote(m_db);
                if (args.Count > 0 && args[0] != null) where += " AND name = " + Quote(args[0]);
                if (args.Count > 4 && args[4] != null) where += " AND tbl = " + Quote(args[4]);
                return "(SELECT 'TABLE' AS objtype, tbl AS objname, name, value FROM xp.props WHERE " + where + ")";
            }, I);
            sqlite = cDb.AdaptSQLForSQLite(sqlite);
            if (!string.IsNullOrWhiteSpace(sqlite)) RunSQLite(sqlite, prms, done);
        }

        /// <summary>Runs one statement on SQLite and sends its rows (COLMETADATA, ROW) or its row count in a DONE token.</summary>
        void RunSQLite(string sql, List<KeyValuePair<string, object>> prms, byte done)
        {
            using (var cmd = m_lite.CreateCommand())
            {
                cmd.CommandText = sql;
                cmd.Transaction = m_tx;
                foreach (var p in prms)
                {
                    var sp = cmd.CreateParameter();
                    sp.ParameterName = p.Key;
                    sp.Value = p.Value ?? DBNull.Value;
                    cmd.Parameters.Add(sp);
                }
                using (var r = cmd.ExecuteReader())
                {
                    if (r.FieldCount > 0)
                    {
                        var rows = new List<object[]>();
                        while (r.Read())
                        {
                            var row = new object[r.FieldCount];
                            r.GetValues(row);
                            rows.Add(row);
                        }
                        SendRows(r, rows);
                        Done(done, 0x11, 0xC1, rows.Count);
                        return;
                    }
                    r.Close();
                    string verb = Regex.Match(sql, @"^\s*(\w+)").Groups[1].Value.ToUpperInvariant();
                    ushort curCmd = verb == "INSERT" ? (ushort)0xC3 : verb == "DELETE" ? (ushort)0xC4 : verb == "UPDATE" ? (ushort)0xC5 : (ushort)0;
                    // As on SQL Server, only INSERT, UPDATE and DELETE report a row count.
                    if (curCmd != 0) Done(done, 0x11, curCmd, r.RecordsAffected);
                    else Done(done, 0x01, 0, 0);
                }
            }
        }

        // ---- result sets ----

        void SendRows(DbDataReader r, List<object[]> rows)
        {
            int n = r.FieldCount;
            var kinds = new Kind[n];
            for (int i = 0; i < n; i++)
            {
                object first = rows.Select(row => row[i]).FirstOrDefault(v => !(v is DBNull));
                // Column types are guessed from SQLite's declared type and from the values, so a
                // decimal column comes back as float and any text as nvarchar(max), unlike SQL
                // Server, which describes each column by its declared type, length and precision.
                Kind k = Regex.IsMatch(r.GetDataTypeName(i) ?? "", "DATE|TIME", I) ? Kind.Date
                    : KindOf(r.GetFieldType(i)) ?? (first == null ? (Kind?)null : KindOf(first.GetType())) ?? Kind.Str;
                // SQLite keeps any value in any column: a value that does not fit makes the column text.
                if (!rows.All(row => Fits(k, row[i]))) k = Kind.Str;
                if (k == Kind.Int && rows.Any(row => !(row[i] is DBNull) && (long)To(k, row[i]) != (int)(long)To(k, row[i]))) k = Kind.BigInt;
                kinds[i] = k;
            }
            w.Write((byte)0x81); w.Write((ushort)n);
            for (int i = 0; i < n; i++)
            {
                w.Write(0); w.Write((ushort)0x0001); // user type; nullable
                switch (kinds[i])
                {
                    case Kind.Int: w.Write((byte)0x26); w.Write((byte)4); break;
                    case Kind.BigInt: w.Write((byte)0x26); w.Write((byte)8); break;
                    case Kind.Float: w.Write((byte)0x6D); w.Write((byte)8); break;
                    case Kind.Bit: w.Write((byte)0x68); w.Write((byte)1); break;
                    case Kind.Date: w.Write((byte)0x2A); w.Write((byte)7); break;
                    case Kind.Str: w.Write((byte)0xE7); w.Write((ushort)0xFFFF); w.Write(new byte[] { 0x09, 0x04, 0xD0, 0x00, 0x34 }); break;
                    case Kind.Bin: w.Write((byte)0xA5); w.Write((ushort)0xFFFF); break;
                }
                string name = r.GetName(i) ?? "";
                BVarChar(name.Length > 128 ? name.Substring(0, 128) : name);
            }
            foreach (var row in rows)
            {
                w.Write((byte)0xD1);
                for (int i = 0; i < n; i++) WriteValue(kinds[i], row[i] is DBNull ? null : To(kinds[i], row[i]));
            }
        }

        static Kind? KindOf(Type t)
        {
            if (t == typeof(bool)) return Kind.Bit;
            if (t == typeof(DateTime)) return Kind.Date;
            if (t == typeof(byte[])) return Kind.Bin;
            if (t == typeof(string)) return Kind.Str;
            if (t == typeof(double) || t == typeof(float) || t == typeof(decimal)) return Kind.Float;
            if (t == typeof(long) || t == typeof(int) || t == typeof(short) || t == typeof(byte)) return Kind.Int;
            return null;
        }

        static bool Fits(Kind k, object v)
        {
            if (v is DBNull) return true;
            try { To(k, v); return true; }
            catch (Exception) { return false; }
        }

        /// <summary>The value as the column kind's CLR type; throws when it does not convert.</summary>
        static object To(Kind k, object v)
        {
            string s = v as string;
            switch (k)
            {
                case Kind.Int:
                case Kind.BigInt:
                    return v is bool ? ((bool)v ? 1L : 0L) : s != null ? long.Parse(s, Inv) : Convert.ToInt64(v, Inv);
                case Kind.Float:
                    return s != null ? double.Parse(s, Inv) : Convert.ToDouble(v, Inv);
                case Kind.Bit:
                    if (s == null) return v is bool ? (bool)v : Convert.ToInt64(v, Inv) != 0;
                    if (s == "1" || s.Equals("true", StringComparison.OrdinalIgnoreCase)) return true;
                    if (s == "0" || s.Equals("false", StringComparison.OrdinalIgnoreCase)) return false;
                    throw new FormatException();
                case Kind.Date:
                    return v is DateTime ? v : DateTime.Parse(s ?? throw new FormatException(), Inv);
                case Kind.Bin:
                    return (byte[])v;
                default:
                    if (v is byte[]) return Encoding.UTF8.GetString((byte[])v);
                    if (v is DateTime) return ((DateTime)v).ToString("yyyy-MM-dd HH:mm:ss.FFFFFFF", Inv);
                    return Convert.ToString(v, Inv);
            }
        }

        void WriteValue(Kind k, object v)
        {
            if (v == null && k != Kind.Str && k != Kind.Bin) { w.Write((byte)0); return; }
            switch (k)
            {
                case Kind.Int: w.Write((byte)4); w.Write((int)(long)v); break;
                case Kind.BigInt: w.Write((byte)8); w.Write((long)v); break;
                case Kind.Float: w.Write((byte)8); w.Write((double)v); break;
                case Kind.Bit: w.Write((byte)1); w.Write((bool)v ? (byte)1 : (byte)0); break;
                case Kind.Date:
                    var d = (DateTime)v;
                    long time = d.TimeOfDay.Ticks;
                    int days = (int)(d.Date - DateTime.MinValue).TotalDays;
                    w.Write((byte)8);
                    for (int i = 0; i < 5; i++) w.Write((byte)(time >> (8 * i)));
                    for (int i = 0; i < 3; i++) w.Write((byte)(days >> (8 * i)));
                    break;
                default:
                    // nvarchar(max)/varbinary(max): total length, one chunk, terminator
                    if (v == null) { w.Write(ulong.MaxValue); return; }
                    byte[] b = k == Kind.Str ? Encoding.Unicode.GetBytes((string)v) : (byte[])v;
                    w.Write((ulong)b.Length);
                    if (b.Length > 0) { w.Write(b.Length); w.Write(b); }
                    w.Write(0);
                    break;
            }
        }

        // ---- RPC parameter values (TYPE_INFO then value, as SqlClient writes them) ----

        static object ReadValue(BinaryReader r)
        {
            byte t = r.ReadByte();
            byte[] b;
            switch (t)
            {
                case 0x26: // intN
                case 0x68: // bitN
                case 0x6D: // floatN
                case 0x6F: // datetimeN
                    r.ReadByte();
                    b = r.ReadBytes(r.ReadByte());
                    if (b.Length == 0) return DBNull.Value;
                    if (t == 0x68) return b[0] != 0;
                    if (t == 0x26) return b.Length == 1 ? b[0] : b.Length == 2 ? BitConverter.ToInt16(b, 0) : b.Length == 4 ? BitConverter.ToInt32(b, 0) : (object)BitConverter.ToInt64(b, 0);
                    if (t == 0x6D) return b.Length == 4 ? BitConverter.ToSingle(b, 0) : BitConverter.ToDouble(b, 0);
                    // days since 1900-01-01, then 1/300 seconds since midnight
                    return new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddTicks((long)Math.Round(BitConverter.ToUInt32(b, 4) * (TimeSpan.TicksPerSecond / 300.0)));
                case 0xE7: // nvarchar
                case 0xA5: // varbinary
                    ushort max = r.ReadUInt16();
                    if (t == 0xE7) r.ReadBytes(5); // collation
                    if (max == 0xFFFF) b = ReadPlp(r);
                    else { ushort n = r.ReadUInt16(); b = n == 0xFFFF ? null : r.ReadBytes(n); }
                    return b == null ? DBNull.Value : t == 0xA5 ? b : (object)Encoding.Unicode.GetString(b);
                case 0x63: // ntext: a statement longer than 4000 characters
                    r.ReadBytes(4 + 5);
                    int length = r.ReadInt32();
                    return length == -1 ? DBNull.Value : (object)Encoding.Unicode.GetString(r.ReadBytes(length));
                default:
                    throw new NotSupportedException("TDS type 0x" + t.ToString("X2") + " is not supported by the stand-in.");
            }
        }

        static byte[] ReadPlp(BinaryReader r)
        {
            if (r.ReadUInt64() == ulong.MaxValue) return null;
            var ms = new MemoryStream();
            for (int n; (n = r.ReadInt32()) > 0;) ms.Write(r.ReadBytes(n), 0, n);
            return ms.ToArray();
        }

        // ---- databases ----

        static string DatabaseFile(string name) => Path.Combine(Program.Folder, name + ".db");

        static bool Exists(string name) => name.Equals("master", StringComparison.OrdinalIgnoreCase) || File.Exists(DatabaseFile(name));

        /// <summary>master, then the database files by name.</summary>
        static List<string> Databases()
        {
            var names = Directory.GetFiles(Program.Folder, "*.db").Select(Path.GetFileNameWithoutExtension)
                .Where(n => !n.Equals("master", StringComparison.OrdinalIgnoreCase)).OrderBy(n => n, StringComparer.OrdinalIgnoreCase).ToList();
            names.Insert(0, "master");
            return names;
        }

        /// <summary>master is 1, user databases count from 5 as on SQL Server; 0 when there is no such database.</summary>
        static int DatabaseId(string name)
        {
            // Ids follow the alphabetical order of the files, so creating a database can change
            // the ids of others, unlike SQL Server, where a database keeps its database_id.
            int i = Databases().FindIndex(n => n.Equals(name, StringComparison.OrdinalIgnoreCase));
            return i < 0 ? 0 : i == 0 ? 1 : i + 4;
        }

        static string DatabasesTable()
        {
            var names = Databases();
            return "(SELECT column1 AS name, column2 AS database_id FROM (VALUES " +
                string.Join(",", names.Select((n, i) => "(" + Quote(n) + "," + DatabaseId(n) + ")")) + "))";
        }

        /// <summary>Opens the database's SQLite file through cDb, with the shared extended property store attached as xp.</summary>
        void OpenDatabase(string name)
        {
            // A USE switch disposes any open transaction, unlike SQL Server, where the transaction
            // stays open across USE.
            m_tx?.Dispose();
            m_tx = null;
            m_lite?.Dispose();
            string err = "";
            m_lite = new cDb("Data Source=" + DatabaseFile(name) + ";Default Timeout=30", cDb.SQLITE_PROVIDER).CreateDbConnection(ref err);
            if (m_lite == null) throw new ServerError(4060, err);
            m_lite.Open();
            using (var cmd = m_lite.CreateCommand())
            {
                cmd.CommandText = "ATTACH DATABASE " + Quote(Path.Combine(Program.Folder, "extended_properties.sqlite")) + " AS xp;" +
                    "CREATE TABLE IF NOT EXISTS xp.props (db TEXT, tbl TEXT, name TEXT, value TEXT, PRIMARY KEY (db, tbl, name))";
                cmd.ExecuteNonQuery();
            }
            m_db = name;
        }

        // ---- SQL text ----

        /// <summary>The statements of a batch: split at semicolons outside quotes and brackets.</summary>
        static IEnumerable<string> Split(string sql)
        {
            var sb = new StringBuilder();
            char quote = '\0';
            foreach (char c in sql)
            {
                if (quote != '\0') { if (c == quote) quote = '\0'; }
                else if (c == '\'' || c == '"') quote = c;
                else if (c == '[') quote = ']';
                else if (c == ';') { if (sb.ToString().Trim() != "") yield return sb.ToString().Trim(); sb.Clear(); continue; }
                sb.Append(c);
            }
            if (sb.ToString().Trim() != "") yield return sb.ToString().Trim();
        }

        static string Unquote(string name) => name.StartsWith("[") ? name.Substring(1, name.Length - 2).Replace("]]", "]") : name;

        static string Quote(string s) => "'" + s.Replace("'", "''") + "'";

        static KeyValuePair<string, object> Param(string name, object value) => new KeyValuePair<string, object>(name, value ?? DBNull.Value);

        static ushort U16(byte[] b, int at) => BitConverter.ToUInt16(b, at);

        // ---- tokens ----

        void BVarChar(string s)
        {
            w.Write((byte)s.Length);
            w.Write(Encoding.Unicode.GetBytes(s));
        }

        void EnvChange(byte type, string newValue, string oldValue)
        {
            w.Write((byte)0xE3);
            w.Write((ushort)(3 + (newValue.Length + oldValue.Length) * 2));
            w.Write(type);
            BVarChar(newValue);
            BVarChar(oldValue);
        }

        /// <summary>Begin (8), commit (9) or rollback (10) with the 8-byte transaction descriptor; 0 means none.</summary>
        void EnvTransaction(byte type, long newId, long oldId)
        {
            w.Write((byte)0xE3);
            w.Write((ushort)(3 + (newId != 0 ? 8 : 0) + (oldId != 0 ? 8 : 0)));
            w.Write(type);
            foreach (long id in new[] { newId, oldId })
            {
                w.Write((byte)(id != 0 ? 8 : 0));
                if (id != 0) w.Write(id);
            }
        }

        void SendError(Exception e)
        {
            var server = e as ServerError;
            string message = e.Message.Replace("SQLite error\r\n", "").Replace("SQLite error\n", "");
            // Errors not raised as ServerError, SQLite's own included, all get number 50000 and
            // severity 16, unlike SQL Server, whose errors carry their own numbers and severities.
            Error(server?.Number ?? 50000, 16, message);
        }

        void Error(int number, byte severity, string message)
        {
            // The server name is always localhost, the procedure name empty and the line number 1,
            // whereas SQL Server reports its own name and the batch line where the error occurred.
            const string server = "localhost";
            if (message.Length > 4000) message = message.Substring(0, 4000);
            w.Write((byte)0xAA);
            w.Write((ushort)(4 + 1 + 1 + 2 + message.Length * 2 + 1 + server.Length * 2 + 1 + 4));
            w.Write(number);
            w.Write((byte)1);
            w.Write(severity);
            w.Write((ushort)message.Length);
            w.Write(Encoding.Unicode.GetBytes(message));
            BVarChar(server);
            BVarChar("");
            w.Write(1);
        }

        void Done(byte token, ushort status, ushort curCmd, long rowCount)
        {
            w.Write(token);
            w.Write(status);
            w.Write(curCmd);
            w.Write(rowCount);
        }
    }
}
