// Stand-in for Microsoft SQL Server: one client connection (pre-login, login, batches, RPC, transactions).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Net.Sockets;
using System.Text;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn
{
    class Session
    {
        const byte DoneFinal = 0x00, DoneMore = 0x01, DoneError = 0x02, DoneCount = 0x10, DoneAttn = 0x20;
        const ushort CmdSelect = 0xC1;
        static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 }; // Latin1_General, case-insensitive
        static long _nextTransaction;

        readonly TcpClient _client;
        readonly Stream _s;
        readonly TdsWriter _w = new TdsWriter();
        SqliteConnection _conn;
        long _transaction;

        public Session(TcpClient client)
        {
            _client = client;
            _s = client.GetStream();
        }

        public void Run()
        {
            var reader = new TdsReader(_s);
            try
            {
                while (true)
                {
                    byte[] p;
                    byte type = reader.ReadMessage(out p);
                    switch (type)
                    {
                        case TdsType.PreLogin: PreLogin(); break;
                        case TdsType.Login7: if (!Login7(p)) return; break;
                        case TdsType.Batch: Batch(p); break;
                        case TdsType.Rpc: Rpc(p); break;
                        case TdsType.TransactionManager: TransactionManager(p); break;
                        case TdsType.Attention: Done(0xFD, DoneAttn, 0, 0); break;
                        default: Error(0, "Unsupported TDS message type " + type, 16); Done(0xFD, DoneError, 0, 0); break;
                    }
                    _w.Flush(_s);
                }
            }
            catch (EndOfStreamException) { }
            catch (IOException) { }
            catch (Exception ex) { Console.Error.WriteLine("session closed: " + ex); }
            finally
            {
                if (_conn != null) _conn.Dispose();
                _client.Close();
            }
        }

        void PreLogin()
        {
            // Options: VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS; then the terminator.
            var opts = new List<KeyValuePair<byte, byte[]>>
            {
                new KeyValuePair<byte, byte[]>(0, new byte[] { 11, 0, 0x0C, 0x38, 0, 0 }),
                new KeyValuePair<byte, byte[]>(1, new byte[] { 2 }),
                new KeyValuePair<byte, byte[]>(2, new byte[] { 0 }),
                new KeyValuePair<byte, byte[]>(3, new byte[0]),
                new KeyValuePair<byte, byte[]>(4, new byte[] { 0 }),
            };
            int offset = opts.Count * 5 + 1;
            foreach (var o in opts)
            {
                _w.Byte(o.Key);
                _w.Byte((byte)(offset >> 8)); _w.Byte((byte)offset);
                _w.Byte((byte)(o.Value.Length >> 8)); _w.Byte((byte)o.Value.Length);
                offset += o.Value.Length;
            }
            _w.Byte(0xFF);
            foreach (var o in opts) _w.Bytes(o.Value);
        }

        static string Field(byte[] p, int at)
        {
            int ib = BitConverter.ToUInt16(p, at), cch = BitConverter.ToUInt16(p, at + 2);
            return Encoding.Unicode.GetString(p, ib, cch * 2);
        }

        /// <summary>Any login and password are taken; the catalogue asked for must exist.</summary>
        bool Login7(byte[] p)
        {
            int packetSize = BitConverter.ToInt32(p, 8);
            string database = Field(p, 68);
            if (database.Length == 0) database = "master";

            if (!File.Exists(Engine.PathOf(database)))
            {
                Error(4060, "Cannot open database \"" + database + "\" requested by the login. The login failed.", 11);
                Done(0xFD, DoneError, 0, 0);
                _w.Flush(_s);
                return false;
            }
            _conn = Engine.Open(database);

            if (packetSize >= 512 && packetSize <= 32767) _w.PacketSize = packetSize;
            EnvChange(1, database, "master");
            EnvChangeBytes(7, Collation, new byte[0]);
            EnvChange(2, "us_english", "");
            EnvChange(4, _w.PacketSize.ToString(CultureInfo.InvariantCulture), "4096");

            // LOGINACK: SQL interface, TDS 7.4, program name and version.
            var name = "Microsoft SQL Server";
            _w.Byte(0xAD);
            _w.UShort(1 + 4 + 1 + name.Length * 2 + 4);
            _w.Byte(1);
            _w.Bytes(new byte[] { 0x74, 0x00, 0x00, 0x04 });
            _w.BVarChar(name);
            _w.Bytes(new byte[] { 11, 0, 0x0C, 0x38 });
            Done(0xFD, DoneFinal, 0, 0);
            return true;
        }

        void EnvChange(byte type, string newValue, string oldValue)
        {
            _w.Byte(0xE3);
            _w.UShort(1 + 1 + newValue.Length * 2 + 1 + oldValue.Length * 2);
            _w.Byte(type);
            _w.BVarChar(newValue);
            _w.BVarChar(oldValue);
        }

        void EnvChangeBytes(byte type, byte[] newValue, byte[] oldValue)
        {
            _w.Byte(0xE3);
            _w.UShort(1 + 1 + newValue.Length + 1 + oldValue.Length);
            _w.Byte(type);
            _w.Byte((byte)newValue.Length); _w.Bytes(newValue);
            _w.Byte((byte)oldValue.Length); _w.Bytes(oldValue);
        }

        void Error(int number, string message, byte severity)
        {
            string server = "127.0.0.1";
            _w.Byte(0xAA);
            _w.UShort(4 + 1 + 1 + 2 + message.Length * 2 + 1 + server.Length * 2 + 1 + 4);
            _w.Int(number);
            _w.Byte(1);
            _w.Byte(severity);
            _w.UsVarChar(message);
            _w.BVarChar(server);
            _w.BVarChar("");
            _w.Int(1);
        }

        void Done(byte token, int status, ushort cmd, long count)
        {
            _w.Byte(token);
            _w.UShort(status);
            _w.UShort(cmd);
            _w.Long(count);
        }

        void Batch(byte[] p)
        {
            var r = new PayloadReader(p);
            r.SkipAllHeaders();
            string sql = Encoding.Unicode.GetString(p, r.Pos, p.Length - r.Pos);
            Execute(sql, null, false);
        }

        /// <summary>Runs the statements and writes their results; the last DONE closes the reply.</summary>
        void Execute(string sql, List<SqliteParameter> prms, bool inProc)
        {
            byte token = inProc ? (byte)0xFF : (byte)0xFD;
            StatementResult pending = null;
            try
            {
                foreach (var res in Engine.Run(_conn, sql, prms))
                {
                    if (pending != null) WriteResult(pending, token, DoneMore);
                    pending = res;
                }
            }
            catch (Exception ex)
            {
                if (pending != null) WriteResult(pending, token, DoneMore);
                // Every SQLite error is reported as number 102 and any other failure as 50000,
                // where SQL Server gives the number of the actual error.
                Error(ex is SqliteException ? 102 : 50000, Message(ex), 16);
                if (inProc) { ReturnStatus(-6); Done(0xFE, DoneError, 0, 0); }
                else Done(0xFD, DoneError, 0, 0);
                return;
            }
            if (inProc)
            {
                if (pending != null) WriteResult(pending, token, DoneMore);
                ReturnStatus(0);
                Done(0xFE, DoneFinal, 0, 0);
            }
            else if (pending != null) WriteResult(pending, token, DoneFinal);
            else Done(0xFD, DoneFinal, 0, 0);
        }

        static string Message(Exception ex)
        {
            var m = System.Text.RegularExpressions.Regex.Match(ex.Message, @"^SQLite Error \d+: '(.*)'\.$", System.Text.RegularExpressions.RegexOptions.Singleline);
            return m.Success ? m.Groups[1].Value : ex.Message;
        }

        void ReturnStatus(int v) { _w.Byte(0x79); _w.Int(v); }

        void WriteResult(StatementResult res, byte token, byte more)
        {
            if (res.Set == null) { Done(token, more | DoneCount, 0xC3, res.Count); return; }
            var set = res.Set;
            _w.Byte(0x81);
            _w.UShort(set.Names.Length);
            for (int i = 0; i < set.Names.Length; i++)
            {
                _w.UInt(0);
                // Every column is described as nullable and never as an identity, whatever its
                // definition, unlike SQL Server, which reports the real column properties.
                _w.UShort(0x0001 | 0x0008);
                TypeInfo(set.Kinds[i]);
                _w.BVarChar(set.Names[i] ?? "");
            }
            foreach (var row in set.Rows)
            {
                _w.Byte(0xD1);
                for (int i = 0; i < row.Length; i++) Value(set.Kinds[i], row[i]);
            }
            Done(token, more | DoneCount, CmdSelect, set.Rows.Count);
        }

        void TypeInfo(ColKind k)
        {
            switch (k)
            {
                case ColKind.Int: _w.Byte(0x26); _w.Byte(4); break;
                case ColKind.BigInt: _w.Byte(0x26); _w.Byte(8); break;
                case ColKind.Bit: _w.Byte(0x68); _w.Byte(1); break;
                case ColKind.Float: _w.Byte(0x6D); _w.Byte(8); break;
                case ColKind.DateTime: _w.Byte(0x6F); _w.Byte(8); break;
                // Text columns are always described as nvarchar(max) and binary columns as
                // varbinary(max), whatever length was declared, where SQL Server reports the
                // declared type.
                case ColKind.NVarChar: _w.Byte(0xE7); _w.UShort(0xFFFF); _w.Bytes(Collation); break;
                case ColKind.VarBinary: _w.Byte(0xA5); _w.UShort(0xFFFF); break;
            }
        }

        void Value(ColKind k, object stored)
        {
            object v = stored == null || stored is DBNull ? null : Engine.ConvertTo(k, stored);
            switch (k)
            {
                case ColKind.Int: if (v == null) _w.Byte(0); else { _w.Byte(4); _w.Int((int)v); } break;
                case ColKind.BigInt: if (v == null) _w.Byte(0); else { _w.Byte(8); _w.Long((long)v); } break;
                case ColKind.Bit: if (v == null) _w.Byte(0); else { _w.Byte(1); _w.Byte((bool)v ? (byte)1 : (byte)0); } break;
                case ColKind.Float: if (v == null) _w.Byte(0); else { _w.Byte(8); _w.Bytes(BitConverter.GetBytes((double)v)); } break;
                case ColKind.DateTime:
                    if (v == null) _w.Byte(0);
                    else
                    {
                        var d = (DateTime)v;
                        _w.Byte(8);
                        _w.Int((d.Date - new DateTime(1900, 1, 1)).Days);
                        _w.UInt((uint)Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3));
                    }
                    break;
                case ColKind.NVarChar: Plp(v == null ? null : Encoding.Unicode.GetBytes((string)v)); break;
                case ColKind.VarBinary: Plp((byte[])v); break;
            }
        }

        void Plp(byte[] data)
        {
            if (data == null) { _w.Long(-1); return; }
            _w.Long(data.Length);
            if (data.Length > 0) { _w.Int(data.Length); _w.Bytes(data); }
            _w.Int(0);
        }

        void Rpc(byte[] p)
        {
            var r = new PayloadReader(p);
            r.SkipAllHeaders();
            string proc;
            int nameLen = r.UShort();
            if (nameLen == 0xFFFF) proc = r.UShort() == 10 ? "sp_executesql" : "#" + BitConverter.ToUInt16(p, r.Pos - 2);
            else proc = r.Unicode(nameLen);
            r.UShort(); // option flags
            var args = new List<KeyValuePair<string, object>>();
            try
            {
                while (!r.End)
                {
                    string name = r.BVarChar();
                    r.Byte(); // status flags
                    args.Add(new KeyValuePair<string, object>(name, Params.Read(r)));
                }
            }
            catch (NotSupportedException ex)
            {
                Error(8016, ex.Message, 16);
                Done(0xFE, DoneError, 0, 0);
                return;
            }
            // Only sp_executesql runs. Any other procedure, whether named or given by a number
            // other than 10, gets error 2812, while SQL Server would run it.
            if (!string.Equals(proc, "sp_executesql", StringComparison.OrdinalIgnoreCase) || args.Count == 0)
            {
                Error(2812, "Could not find stored procedure '" + proc + "'.", 16);
                Done(0xFE, DoneError, 0, 0);
                return;
            }
            var prms = new List<SqliteParameter>();
            // The declaration string in the second argument is skipped, so parameters keep the
            // types they arrived with instead of the types declared there.
            for (int i = 2; i < args.Count; i++)
            {
                string n = args[i].Key.StartsWith("@") ? args[i].Key : "@" + args[i].Key;
                prms.Add(new SqliteParameter(n, args[i].Value ?? DBNull.Value));
            }
            Execute(Convert.ToString(args[0].Value), prms, true);
        }

        void TransactionManager(byte[] p)
        {
            var r = new PayloadReader(p);
            r.SkipAllHeaders();
            int request = r.UShort();
            try
            {
                switch (request)
                {
                    // The isolation level and transaction name carried by the request are not read
                    // here, while SQL Server applies them.
                    case 5: // begin
                        Exec("BEGIN");
                        _transaction = System.Threading.Interlocked.Increment(ref _nextTransaction);
                        EnvChangeBytes(8, BitConverter.GetBytes(_transaction), new byte[0]);
                        break;
                    case 7: // commit
                        Exec("COMMIT");
                        EnvChangeBytes(9, new byte[0], BitConverter.GetBytes(_transaction));
                        _transaction = 0;
                        break;
                    case 8: // rollback
                        Exec("ROLLBACK");
                        EnvChangeBytes(10, new byte[0], BitConverter.GetBytes(_transaction));
                        _transaction = 0;
                        break;
                    // Other requests, such as save points, get error 3933 here, while SQL Server
                    // serves them.
                    default:
                        Error(3933, "Transaction request " + request + " is not supported.", 16);
                        Done(0xFD, DoneError, 0, 0);
                        return;
                }
            }
            catch (SqliteException ex)
            {
                Error(3902, Message(ex), 16);
                Done(0xFD, DoneError, 0, 0);
                return;
            }
            Done(0xFD, DoneFinal, 0, 0);
        }

        void Exec(string sql)
        {
            using (var cmd = _conn.CreateCommand()) { cmd.CommandText = sql; cmd.ExecuteNonQuery(); }
        }
    }
}
