// Stand-in for Microsoft SQL Server: a TDS 7.4 endpoint (127.0.0.1:1433) for System.Data.SqlClient.
// It answers the pre-login with "no encryption", takes SQL logins (checked by MariaDB with the same
// user and password) and integrated logins (the client's SSPI token is taken as it comes; they run as
// the MariaDB account given on the command line), and hands every batch, sp_executesql call and
// stored-procedure call (input and output parameters, result sets, rows affected) on to MariaDB
// through MySqlConnector, with the T-SQL translated as far as the parts' statements need.
// Usage: mono SqlServer.exe [port] [MariaDB server] [integrated-login user] [its password]
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using MySqlConnector;

namespace SqlServer
{
    static class Program
    {
        internal static string MariaDb = "127.0.0.1", TrustedUser = "pellelix", TrustedPassword = "";

        static void Main(string[] args)
        {
            int port = args.Length > 0 ? int.Parse(args[0]) : 1433;
            if (args.Length > 1) MariaDb = args[1];
            if (args.Length > 2) TrustedUser = args[2];
            if (args.Length > 3) TrustedPassword = args[3];
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" + port);
            while (true)
            {
                var client = listener.AcceptTcpClient();
                new Thread(() => new Session(client).Run()) { IsBackground = true }.Start();
            }
        }
    }

    /// <summary>Token stream of one reply (little-endian, as TDS writes all but its packet header).</summary>
    class Tokens : BinaryWriter
    {
        public Tokens() : base(new MemoryStream(), Encoding.Unicode) { }
        public byte[] Bytes { get { return ((MemoryStream)BaseStream).ToArray(); } }
        public void BVarChar(string s) { Write((byte)s.Length); Write(Encoding.Unicode.GetBytes(s)); }
        public void UsVarChar(string s) { Write((ushort)s.Length); Write(Encoding.Unicode.GetBytes(s)); }

        public void EnvChange(byte type, string value, string old)
        {
            var t = new Tokens();
            t.Write(type); t.BVarChar(value); t.BVarChar(old);
            Block(0xE3, t.Bytes);
        }

        public void Block(byte token, byte[] body) { Write(token); Write((ushort)body.Length); Write(body); }

        public void Done(byte token, ushort status, ushort command, long count)
        {
            Write(token); Write(status); Write(command); Write(count);
        }

        public void Error(int number, byte severity, string message)
        {
            var t = new Tokens();
            t.Write(number); t.Write((byte)1); t.Write(severity); t.UsVarChar(message);
            t.BVarChar("localhost"); t.BVarChar(""); t.Write(1);
            Block(0xAA, t.Bytes);
        }

        /// <summary>TYPE_INFO of a value of type: INTN, BITN, FLTN, DATETIMN, VARBINARY or NVARCHAR.</summary>
        public void TypeInfo(Type type, bool plp)
        {
            // In this stub, decimal values go out as 8-byte FLTN floats, and every other type not
            // listed goes out as NVARCHAR with one fixed collation. SQL Server describes decimal
            // columns as DECIMALN with their precision and scale, and gives each column its own
            // type and collation.
            if (type == typeof(int) || type == typeof(short) || type == typeof(sbyte) || type == typeof(byte) || type == typeof(ushort)) { Write((byte)0x26); Write((byte)4); }
            else if (type == typeof(long) || type == typeof(uint) || type == typeof(ulong)) { Write((byte)0x26); Write((byte)8); }
            else if (type == typeof(bool)) { Write((byte)0x68); Write((byte)1); }
            else if (type == typeof(double) || type == typeof(float) || type == typeof(decimal)) { Write((byte)0x6D); Write((byte)8); }
            else if (type == typeof(DateTime)) { Write((byte)0x6F); Write((byte)8); }
            else if (type == typeof(byte[])) { Write((byte)0xA5); Write(plp ? (ushort)0xFFFF : (ushort)8000); }
            else { Write((byte)0xE7); Write(plp ? (ushort)0xFFFF : (ushort)8000); Write(new byte[] { 0x09, 0x04, 0xD0, 0x00, 0x34 }); }
        }

        public void Value(Type type, bool plp, object value)
        {
            bool isNull = value == null || value is DBNull;
            if (type == typeof(int) || type == typeof(short) || type == typeof(sbyte) || type == typeof(byte) || type == typeof(ushort))
            { if (isNull) Write((byte)0); else { Write((byte)4); Write(Convert.ToInt32(value)); } }
            else if (type == typeof(long) || type == typeof(uint) || type == typeof(ulong))
            { if (isNull) Write((byte)0); else { Write((byte)8); Write(Convert.ToInt64(value)); } }
            else if (type == typeof(bool))
            { if (isNull) Write((byte)0); else { Write((byte)1); Write(Convert.ToBoolean(value)); } }
            else if (type == typeof(double) || type == typeof(float) || type == typeof(decimal))
            { if (isNull) Write((byte)0); else { Write((byte)8); Write(Convert.ToDouble(value)); } }
            else if (type == typeof(DateTime))
            {
                if (isNull) { Write((byte)0); return; }
                var d = (DateTime)value;
                Write((byte)8); Write((d.Date - new DateTime(1900, 1, 1)).Days); Write((uint)Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3));
            }
            else
            {
                byte[] data = isNull ? null : type == typeof(byte[]) ? (byte[])value : Encoding.Unicode.GetBytes(Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture));
                if (!plp) { if (isNull) Write((ushort)0xFFFF); else { Write((ushort)data.Length); Write(data); } }
                else if (isNull) Write(ulong.MaxValue);
                else { Write((ulong)data.Length); if (data.Length > 0) { Write(data.Length); Write(data); } Write(0); }
            }
        }
    }

    /// <summary>One client connection: its TDS messages in, its MariaDB session out.</summary>
    class Session
    {
        readonly TcpClient client;
        readonly NetworkStream stream;
        MySqlConnection db;
        string database;
        int packetSize = 4096;
        byte packetId;

        public Session(TcpClient client) { this.client = client; stream = client.GetStream(); }

        public void Run()
        {
            try
            {
                byte type;
                while ((type = Receive(out byte[] data)) != 0)
                {
                    switch (type)
                    {
                        case 0x12: Send(PreLogin()); break;
                        case 0x10: if (!Login(data)) return; break;
                        case 0x01: Send(Batch(Encoding.Unicode.GetString(data, BitConverter.ToInt32(data, 0), data.Length - BitConverter.ToInt32(data, 0)))); break;
                        case 0x03: Send(Rpc(data)); break;
                        case 0x06: var t = new Tokens(); t.Done(0xFD, 0x20, 0, 0); Send(t.Bytes); break;
                        // A transaction manager request gets only a bare DONE in this stub, and
                        // nothing is begun, committed or rolled back in MariaDB. SQL Server
                        // carries out the request, and for a begin it also sends an ENVCHANGE with
                        // the new transaction descriptor.
                        case 0x0E: var tm = new Tokens(); tm.Done(0xFD, 0, 0, 0); Send(tm.Bytes); break;
                    }
                }
            }
            catch (IOException) { }
            catch (Exception e) { Console.Error.WriteLine(e); }
            finally { if (db != null) db.Dispose(); client.Close(); }
        }

        /// <summary>Reads one message (packets up to the one marked end of message); 0 at end of stream.</summary>
        byte Receive(out byte[] data)
        {
            var message = new MemoryStream();
            byte type = 0;
            var header = new byte[8];
            do
            {
                if (!Fill(header)) { data = null; return 0; }
                type = header[0];
                var body = new byte[(header[2] << 8 | header[3]) - 8];
                if (!Fill(body)) { data = null; return 0; }
                // On reset, only the current database is put back here. MariaDB user variables
                // such as the @outN ones, and other session settings, carry over to the next user
                // of the pooled connection. SQL Server's reset clears that session state.
                message.Write(body, 0, body.Length);
                // A pooled connection handed out again comes with "reset connection": back to the login's database.
                if ((header[1] & 0x18) != 0 && db != null) db.ChangeDatabase(database);
            } while ((header[1] & 1) == 0);
            data = message.ToArray();
            return type;
        }

        bool Fill(byte[] buffer)
        {
            for (int read = 0, n; read < buffer.Length; read += n)
                if ((n = stream.Read(buffer, read, buffer.Length - read)) == 0) return false;
            return true;
        }

        /// <summary>Sends a reply (type 4) in packets of the agreed size.</summary>
        void Send(byte[] data)
        {
            int offset = 0;
            do
            {
                int n = Math.Min(packetSize - 8, data.Length - offset);
                bool last = offset + n == data.Length;
                var packet = new byte[n + 8];
                packet[0] = 4; packet[1] = (byte)(last ? 1 : 0);
                packet[2] = (byte)((n + 8) >> 8); packet[3] = (byte)(n + 8);
                // Every packet carries the same SPID, 0x33, for all connections in this stub,
                // whereas SQL Server puts each session's own id in the header.
                packet[5] = 0x33; packet[6] = ++packetId;
                Buffer.BlockCopy(data, offset, packet, 8, n);
                stream.Write(packet, 0, packet.Length);
                offset += n;
            } while (offset < data.Length);
        }

        static byte[] PreLogin()
        {
            // VERSION 15.0.2000, ENCRYPTION not supported, INSTOPT, THREADID, MARS off.
            var options = new[] { new byte[] { 0x0F, 0x00, 0x07, 0xD0, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[0], new byte[] { 0 } };
            var t = new Tokens();
            int offset = options.Length * 5 + 1;
            for (int i = 0; i < options.Length; i++)
            {
                t.Write((byte)i); t.Write((byte)(offset >> 8)); t.Write((byte)offset);
                t.Write((byte)0); t.Write((byte)options[i].Length);
                offset += options[i].Length;
            }
            t.Write((byte)0xFF);
            foreach (var o in options) t.Write(o);
            return t.Bytes;
        }

        static string Field(byte[] d, int at)
        {
            return Encoding.Unicode.GetString(d, BitConverter.ToUInt16(d, at), BitConverter.ToUInt16(d, at + 2) * 2);
        }

        /// <summary>LOGIN7: opens the MariaDB session as the login says; answers LOGINACK or error 18456/4060.</summary>
        bool Login(byte[] d)
        {
            bool integrated = (d[25] & 0x80) != 0;
            string user = Field(d, 40);
            database = Field(d, 68);
            var pw = new byte[BitConverter.ToUInt16(d, 46) * 2];
            for (int i = 0; i < pw.Length; i++)
            {
                byte b = (byte)(d[BitConverter.ToUInt16(d, 44) + i] ^ 0xA5);
                pw[i] = (byte)(b << 4 | b >> 4);
            }
            packetSize = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(d, 8)));
            var t = new Tokens();
            var builder = new MySqlConnectionStringBuilder
            {
                Server = Program.MariaDb, UserID = integrated ? Program.TrustedUser : user,
                Password = integrated ? Program.TrustedPassword : Encoding.Unicode.GetString(pw), Database = database,
                AllowUserVariables = true, ConvertZeroDateTime = true, GuidFormat = MySqlGuidFormat.None, CharacterSet = "utf8mb4"
            };
            try
            {
                db = new MySqlConnection(builder.ConnectionString);
                db.Open();
                new MySqlCommand("SET SESSION sql_mode = CONCAT(@@sql_mode, ',NO_BACKSLASH_ESCAPES,ANSI_QUOTES')", db).ExecuteNonQuery();
            }
            catch (MySqlException e)
            {
                if (e.Number == 1049 || e.Number == 1044) t.Error(4060, 11, "Cannot open database \"" + database + "\" requested by the login. The login failed.");
                else t.Error(18456, 14, "Login failed for user '" + builder.UserID + "'.");
                t.Done(0xFD, 2, 0, 0);
                Send(t.Bytes);
                return false;
            }
            t.EnvChange(1, database, "master");
            var collation = new Tokens();
            collation.Write((byte)7); collation.Write((byte)5); collation.Write(new byte[] { 0x09, 0x04, 0xD0, 0x00, 0x34 }); collation.Write((byte)0);
            t.Block(0xE3, collation.Bytes);
            t.EnvChange(4, packetSize.ToString(), "4096");
            var ack = new Tokens();
            // The LOGINACK always names TDS 7.4 and server version 15.0.2000, whatever TDS version
            // the client's LOGIN7 asked for. SQL Server answers with the version it agrees on with
            // the client.
            ack.Write((byte)1); ack.Write(new byte[] { 0x74, 0, 0, 4 }); ack.BVarChar("Microsoft SQL Server"); ack.Write(new byte[] { 15, 0, 7, 0xD0 });
            t.Block(0xAD, ack.Bytes);
            if ((d[27] & 0x10) != 0) { t.Write((byte)0xAE); t.Write((byte)0xFF); }
            t.Done(0xFD, 0, 0, 0);
            Send(t.Bytes);
            return true;
        }

        static readonly Regex Dml = new Regex(@"\b(insert|update|delete|replace)\b", RegexOptions.IgnoreCase);

        /// <summary>A SQL batch: its result sets, then a final DONE counting the rows a DML statement touched.</summary>
        byte[] Batch(string sql, List<MySqlParameter> parameters = null)
        {
            var t = new Tokens();
            sql = Translate(sql);
            try
            {
                var cmd = new MySqlCommand(sql, db);
                if (parameters != null) cmd.Parameters.AddRange(parameters.ToArray());
                int affected = Results(cmd, t, 0xFD);
                if (Regex.IsMatch(sql, @"^\s*use\s", RegexOptions.IgnoreCase))
                    t.EnvChange(1, (string)new MySqlCommand("SELECT DATABASE()", db).ExecuteScalar(), database);
                if (Dml.IsMatch(sql) && affected >= 0) t.Done(0xFD, 0x10, 0xC3, affected);
                else t.Done(0xFD, 0, 0, 0);
            }
            catch (MySqlException e) { t.Error(50000 + e.Number, 16, e.Message); t.Done(0xFD, 2, 0, 0); }
            return t.Bytes;
        }

        /// <summary>Writes every result set of cmd (COLMETADATA, ROWs, DONE) and returns the rows affected.</summary>
        static int Results(MySqlCommand cmd, Tokens t, byte done)
        {
            using (var r = cmd.ExecuteReader())
            {
                do
                {
                    if (r.FieldCount == 0) continue;
                    var rows = new List<object[]>();
                    while (r.Read()) { var row = new object[r.FieldCount]; r.GetValues(row); rows.Add(row); }
                    // A BIGINT column whose values all fit (COUNT(*), for one) goes out as INT, as SQL Server's would.
                    var types = Enumerable.Range(0, r.FieldCount).Select(i => r.GetFieldType(i) == typeof(long)
                        && rows.All(row => row[i] is DBNull || (long)row[i] == (int)(long)row[i]) ? typeof(int) : r.GetFieldType(i)).ToArray();
                    var plp = Enumerable.Range(0, r.FieldCount).Select(i => rows.Any(row => row[i] is string && ((string)row[i]).Length > 4000 || row[i] is byte[] && ((byte[])row[i]).Length > 8000)).ToArray();
                    t.Write((byte)0x81); t.Write((ushort)r.FieldCount);
                    for (int i = 0; i < r.FieldCount; i++)
                    {
                        t.Write(0); t.Write((ushort)1); t.TypeInfo(types[i], plp[i]); t.BVarChar(r.GetName(i));
                    }
                    foreach (var row in rows)
                    {
                        t.Write((byte)0xD1);
                        for (int i = 0; i < row.Length; i++) t.Value(types[i], plp[i], row[i]);
                    }
                    t.Done(done, 0x11, 0xC1, rows.Count);
                } while (r.NextResult());
                return r.RecordsAffected;
            }
        }

        /// <summary>An RPC: sp_executesql runs its statement with its parameters; any other name is a
        /// MariaDB procedure, called with the parameters matched by name (output ones through user
        /// variables, given back as RETURNVALUE tokens).</summary>
        byte[] Rpc(byte[] d)
        {
            int p = BitConverter.ToInt32(d, 0);
            int nameLength = BitConverter.ToUInt16(d, p); p += 2;
            string name;
            if (nameLength == 0xFFFF) { name = BitConverter.ToUInt16(d, p) == 10 ? "sp_executesql" : "#" + BitConverter.ToUInt16(d, p); p += 2; }
            else { name = Encoding.Unicode.GetString(d, p, nameLength * 2); p += nameLength * 2; }
            p += 2;
            var parameters = new List<Parameter>();
            while (p < d.Length && d[p] != 0x80 && d[p] != 0xFF)
            {
                var parameter = new Parameter { Name = Encoding.Unicode.GetString(d, p + 1, d[p] * 2) };
                p += 1 + d[p] * 2;
                parameter.Output = (d[p++] & 1) != 0;
                parameter.Value = ReadValue(d, ref p);
                parameters.Add(parameter);
            }
            if (name == "sp_executesql")
                return Batch((string)parameters[0].Value, parameters.Skip(2).Select(x => new MySqlParameter(x.Name, x.Value)).ToList());

            var t = new Tokens();
            try
            {
                name = Regex.Replace(name, @"^(\[?\w+\]?\.)*\[?|\]$", "");
                var procedure = new MySqlCommand("SELECT PARAMETER_NAME, PARAMETER_MODE FROM information_schema.PARAMETERS WHERE SPECIFIC_SCHEMA = DATABASE() AND SPECIFIC_NAME = @name AND ROUTINE_TYPE = 'PROCEDURE' ORDER BY ORDINAL_POSITION", db);
                procedure.Parameters.AddWithValue("@name", name);
                var declared = new List<KeyValuePair<string, string>>();
                using (var r = procedure.ExecuteReader())
                    while (r.Read()) declared.Add(new KeyValuePair<string, string>(r.GetString(0), r.GetString(1)));
                // Only surplus parameter names are rejected here, and a procedure that
                // information_schema does not list gets no check at all. A declared parameter that
                // the call leaves out is passed as NULL below, whereas SQL Server rejects a call
                // that omits a parameter that has no default.
                if (declared.Count > 0 && parameters.Any(x => !declared.Any(y => string.Equals(x.Name.TrimStart('@'), y.Key, StringComparison.OrdinalIgnoreCase))))
                { t.Error(8144, 16, "Procedure or function " + name + " has too many arguments specified."); t.Done(0xFE, 2, 0, 0); return t.Bytes; }
                var call = new MySqlCommand("", db);
                var arguments = new List<string>();
                var outputs = new List<KeyValuePair<string, Parameter>>();
                for (int i = 0; i < declared.Count; i++)
                {
                    var given = parameters.FirstOrDefault(x => string.Equals(x.Name.TrimStart('@'), declared[i].Key, StringComparison.OrdinalIgnoreCase));
                    if (declared[i].Value == "IN")
                    {
                        arguments.Add(given == null ? "NULL" : "@p" + i);
                        if (given != null) call.Parameters.AddWithValue("@p" + i, given.Value);
                        continue;
                    }
                    var set = new MySqlCommand("SET @out" + i + " = @v", db);
                    set.Parameters.AddWithValue("@v", given == null ? null : given.Value);
                    set.ExecuteNonQuery();
                    arguments.Add("@out" + i);
                    if (given != null && given.Output) outputs.Add(new KeyValuePair<string, Parameter>("@out" + i, given));
                }
                call.CommandText = "CALL `" + name + "`(" + string.Join(", ", arguments) + ")";
                int affected = Results(call, t, 0xFF);
                // The RETURNSTATUS token is always 0 in this stub, whatever the procedure does.
                // SQL Server sends the value of the procedure's RETURN statement.
                t.Write((byte)0x79); t.Write(0);
                if (outputs.Count > 0)
                    using (var r = new MySqlCommand("SELECT " + string.Join(", ", outputs.Select(o => o.Key)), db).ExecuteReader())
                    {
                        r.Read();
                        for (int i = 0; i < outputs.Count; i++)
                        {
                            object value = r.GetValue(i);
                            Type type = value is DBNull ? typeof(string) : value.GetType();
                            bool plp = value is string && ((string)value).Length > 4000;
                            t.Write((byte)0xAC); t.Write((ushort)parameters.IndexOf(outputs[i].Value)); t.BVarChar(outputs[i].Value.Name);
                            t.Write((byte)1); t.Write(0); t.Write((ushort)1); t.TypeInfo(type, plp); t.Value(type, plp, value);
                        }
                    }
                t.Done(0xFE, (ushort)(affected > 0 ? 0x10 : 0), 0xE0, Math.Max(0, affected));
            }
            catch (MySqlException e) { t.Error(50000 + e.Number, 16, e.Message); t.Done(0xFE, 2, 0, 0); }
            return t.Bytes;
        }

        class Parameter
        {
            public string Name;
            public bool Output;
            public object Value;
        }

        /// <summary>Reads a parameter's TYPE_INFO and value (the types SqlClient sends for the parts' parameters).</summary>
        static object ReadValue(byte[] d, ref int p)
        {
            byte type = d[p++];
            int n;
            switch (type)
            {
                case 0x26: case 0x68: case 0x6D: case 0x6F: case 0x24:
                    p++; n = d[p++];
                    int at = p; p += n;
                    if (n == 0) return null;
                    if (type == 0x68) return d[at] != 0;
                    if (type == 0x24) return new Guid(d.Skip(at).Take(16).ToArray()).ToString().ToUpper();
                    if (type == 0x6D) return n == 4 ? BitConverter.ToSingle(d, at) : BitConverter.ToDouble(d, at);
                    if (type == 0x6F) return new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(d, at)).AddMilliseconds(BitConverter.ToUInt32(d, at + 4) / 0.3);
                    return n == 1 ? d[at] : n == 2 ? BitConverter.ToInt16(d, at) : n == 4 ? BitConverter.ToInt32(d, at) : (object)BitConverter.ToInt64(d, at);
                case 0xE7: case 0xEF: case 0xA7: case 0xAF: case 0xA5: case 0xAD:
                    bool max = BitConverter.ToUInt16(d, p) == 0xFFFF;
                    p += (type & 0x40) != 0 || type == 0xA7 || type == 0xAF ? 7 : 2;
                    byte[] data;
                    if (!max)
                    {
                        n = BitConverter.ToUInt16(d, p); p += 2;
                        if (n == 0xFFFF) return null;
                        data = d.Skip(p).Take(n).ToArray(); p += n;
                    }
                    else
                    {
                        if (BitConverter.ToUInt64(d, p) == ulong.MaxValue) { p += 8; return null; }
                        p += 8;
                        var chunks = new MemoryStream();
                        while ((n = BitConverter.ToInt32(d, p)) != 0) { chunks.Write(d, p + 4, n); p += 4 + n; }
                        p += 4;
                        data = chunks.ToArray();
                    }
                    if (type == 0xA5 || type == 0xAD) return data;
                    return type == 0xE7 || type == 0xEF ? Encoding.Unicode.GetString(data) : Encoding.Default.GetString(data);
                case 0x63:
                    p += 9; n = BitConverter.ToInt32(d, p); p += 4;
                    if (n == -1) return null;
                    p += n;
                    return Encoding.Unicode.GetString(d, p - n, n);
                default:
                    // A parameter type not handled here throws; Run catches and logs it and then
                    // closes the connection. SQL Server accepts such parameters.
                    throw new NotSupportedException("Parameter type 0x" + type.ToString("X2"));
            }
        }

        static readonly Regex Tsql = new Regex(@"(?<s>'(?:[^']|'')*')|N(?<s>'(?:[^']|'')*')|\[dbo\]\.|\[(?<id>[^\]]*)\]|\bdbo\.|(?<f>\bGETDATE\(\)|\bISNULL\(|\bLEN\(|\bNEWID\(\))|\bSET\s+NOCOUNT\s+(ON|OFF)\b;?", RegexOptions.IgnoreCase);
        static readonly Dictionary<string, string> Functions = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
            { { "GETDATE()", "NOW()" }, { "ISNULL(", "IFNULL(" }, { "LEN(", "CHAR_LENGTH(" }, { "NEWID()", "UUID()" } };

        // 015: "alias=object_definition(object_id(name))" reads a procedure's body, and "CREATE PROC name
        // @p type, ... AS BEGIN body END" makes a MariaDB procedure that copies each parameter into the
        // @ variable its body uses.
        static readonly Regex ObjectDefinition = new Regex(@"(?<a>\w+)\s*=\s*object_definition\(\s*object_id\((?<x>[^()]*)\)\s*\)", RegexOptions.IgnoreCase);
        static readonly Regex CreateProc = new Regex(@"^\s*CREATE\s+PROC(EDURE)?\s+(?<name>\S+)\s+(?<p>@.*?)?\s*AS\s+BEGIN\b(?<body>.*)\bEND\s*$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
        static readonly Regex ProcParameter = new Regex(@"@(?<n>\w+)\s+(?<t>[^,]+)");

        /// <summary>T-SQL to MariaDB: strings and N'' strings, [names], dbo., a few functions, SET NOCOUNT,
        /// object_definition and CREATE PROC.</summary>
        static string Translate(string sql)
        {
            sql = ObjectDefinition.Replace(sql, "(SELECT ROUTINE_DEFINITION FROM information_schema.ROUTINES WHERE ROUTINE_SCHEMA = DATABASE() AND ROUTINE_NAME = SUBSTRING_INDEX(${x}, '.', -1)) AS ${a}");
            sql = Tsql.Replace(sql, m => m.Groups["s"].Success ? m.Groups["s"].Value
                : m.Groups["id"].Success ? "`" + m.Groups["id"].Value + "`"
                : m.Groups["f"].Success ? Functions[m.Groups["f"].Value.ToUpper()] : "");
            var proc = CreateProc.Match(sql);
            if (!proc.Success) return sql;
            var parameters = ProcParameter.Matches(proc.Groups["p"].Value).Cast<Match>().ToList();
            return "CREATE PROCEDURE " + proc.Groups["name"].Value + "(" + string.Join(", ", parameters.Select(m => "IN " + m.Groups["n"].Value + " " + m.Groups["t"].Value.Trim()))
                + ") BEGIN " + string.Concat(parameters.Select(m => "SET @" + m.Groups["n"].Value + " = " + m.Groups["n"].Value + "; ")) + proc.Groups["body"].Value + " END";
        }
    }
}
