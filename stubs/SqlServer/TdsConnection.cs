// Stands in for SQL Server: one client connection speaking TDS 7.x (prelogin, login7, batches, RPC, transactions, attention).
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Sockets;
using System.Text;

namespace SqlServerStandIn
{
    sealed class TdsConnection
    {
        // message types (MS-TDS 2.2.1)
        const byte SqlBatch = 0x01, Rpc = 0x03, TabularResult = 0x04, Attention = 0x06, TransactionManager = 0x0E, Login7 = 0x10, PreLogin = 0x12;
        // tokens (MS-TDS 2.2.7)
        const byte ColMetadata = 0x81, Row = 0xD1, Done = 0xFD, DoneProc = 0xFE, DoneInProc = 0xFF, Error = 0xAA, Info = 0xAB,
            EnvChange = 0xE3, LoginAck = 0xAD, ReturnStatus = 0x79;
        // DONE status bits
        const int DoneFinal = 0x00, DoneMore = 0x01, DoneError = 0x02, DoneInXact = 0x04, DoneCount = 0x10, DoneAttn = 0x20;
        const int CmdSelect = 0xC1, CmdInsert = 0xC3;
        const string ServerName = "SQLSTANDIN";

        /// <summary>SQL_Latin1_General_CP1_CI_AS: LCID 0x0409, case- and accent-insensitive flags, sort id 52.</summary>
        public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };

        static int _nextSpid = 51;

        readonly TcpClient _client;
        readonly NetworkStream _stream;
        readonly string _dataFolder;
        readonly int _spid;
        int _packetSize = 4096;
        uint _tdsVersion = 0x74000004;
        bool _tds72 = true;
        string _database = "master";
        IEngineSession? _session;
        long _nextTransaction = 1;
        byte[] _transaction = new byte[8];
        byte _packetId;

        public TdsConnection(TcpClient client, string dataFolder)
        {
            _client = client;
            _stream = client.GetStream();
            _dataFolder = dataFolder;
            _spid = System.Threading.Interlocked.Increment(ref _nextSpid);
        }

        public void Run()
        {
            try
            {
                while (true)
                {
                    var msg = ReadMessage(out byte type, out byte status);
                    if (msg == null) break;
                    var w = new TdsWriter();
                    try
                    {
                        if ((status & 0x18) != 0 && _session != null) ResetConnection((status & 0x10) != 0);
                        switch (type)
                        {
                            case PreLogin: Send(PreLoginAnswer()); continue;
                            case Login7:
                                {
                                    bool ok = HandleLogin(msg, w, out int size);
                                    Send(w);
                                    if (!ok) return;
                                    _packetSize = size;
                                    continue;
                                }
                            case SqlBatch: HandleBatch(msg, w); break;
                            case Rpc: HandleRpc(msg, w); break;
                            case TransactionManager: HandleTransaction(msg, w); break;
                            // An attention only gets a DONE with the attention bit set. Requests
                            // are handled one at a time, so an attention is read only after the
                            // request before it has finished and nothing is cancelled, whereas SQL
                            // Server stops the running request.
                            case Attention: WriteDone(w, Done, DoneAttn, 0, 0); break;
                            default: throw new SqlServerError($"The stand-in does not take TDS messages of type {type}.", 4002);
                        }
                    }
                    catch (SqlServerError e)
                    {
                        WriteError(w, e.Number, e.Message);
                        WriteDone(w, Done, DoneError, 0, 0);
                    }
                    catch (Exception e) when (e is not IOException && e is not SocketException)
                    {
                        Console.Error.WriteLine($"[spid {_spid}] {e}");
                        WriteError(w, 50000, "SQL Server stand-in: " + e.Message);
                        WriteDone(w, Done, DoneError, 0, 0);
                    }
                    Send(w);
                }
            }
            catch (IOException) { }
            catch (SocketException) { }
            catch (ObjectDisposedException) { }
            finally
            {
                try { _session?.Dispose(); } catch (Exception e) { Console.Error.WriteLine($"[spid {_spid}] closing: {e.Message}"); }
                _client.Close();
            }
        }

        // ---- packets ----

        /// <summary>Reads packets up to the one marked end-of-message and joins their payloads; null at end of stream.</summary>
        byte[]? ReadMessage(out byte type, out byte firstStatus)
        {
            type = 0; firstStatus = 0;
            var payload = new MemoryStream();
            var header = new byte[8];
            bool first = true;
            while (true)
            {
                if (!ReadFully(header, 8)) return null;
                int length = (header[2] << 8) | header[3];
                if (length < 8) throw new IOException("bad TDS packet length");
                var body = new byte[length - 8];
                if (!ReadFully(body, body.Length)) return null;
                if (first) { type = header[0]; firstStatus = header[1]; first = false; }
                if ((header[1] & 0x02) == 0) payload.Write(body, 0, body.Length); // 0x02: ignore this message
                if ((header[1] & 0x01) != 0) break;
            }
            return payload.ToArray();
        }

        bool ReadFully(byte[] buf, int n)
        {
            int got = 0;
            while (got < n)
            {
                int r = _stream.Read(buf, got, n - got);
                if (r <= 0) return false;
                got += r;
            }
            return true;
        }

        /// <summary>Sends a response message split into packets of the negotiated size.</summary>
        void Send(TdsWriter w)
        {
            var data = w.ToArray();
            int max = _packetSize - 8;
            int pos = 0;
            var output = new MemoryStream();
            do
            {
                int n = Math.Min(max, data.Length - pos);
                bool last = pos + n >= data.Length;
                output.WriteByte(TabularResult);
                output.WriteByte((byte)(last ? 0x01 : 0x00));
                output.WriteByte((byte)((n + 8) >> 8));
                output.WriteByte((byte)(n + 8));
                output.WriteByte((byte)(_spid >> 8));
                output.WriteByte((byte)_spid);
                output.WriteByte(++_packetId);
                output.WriteByte(0);
                output.Write(data, pos, n);
                pos += n;
            } while (pos < data.Length);
            output.WriteTo(_stream);
            _stream.Flush();
        }

        // ---- prelogin and login ----

        TdsWriter PreLoginAnswer()
        {
            // options: VERSION, ENCRYPTION (not supported: no TLS), INSTOPT, THREADID, MARS (off)
            var options = new (byte token, byte[] data)[]
            {
                (0x00, new byte[] { 16, 0, 0x07, 0xD0, 0, 0 }),
                (0x01, new byte[] { 0x02 }),
                (0x02, new byte[] { 0x00 }),
                (0x03, Array.Empty<byte>()),
                (0x04, new byte[] { 0x00 }),
            };
            var w = new TdsWriter();
            int offset = options.Length * 5 + 1;
            foreach (var (token, data) in options)
            {
                w.Byte(token);
                w.Byte(offset >> 8); w.Byte(offset);
                w.Byte(data.Length >> 8); w.Byte(data.Length);
                offset += data.Length;
            }
            w.Byte(0xFF);
            foreach (var (_, data) in options) w.Bytes(data);
            return w;
        }

        bool HandleLogin(byte[] msg, TdsWriter w, out int size)
        {
            size = 4096;
            var r = new TdsReader(msg);
            r.Pos = 4;
            uint requested = r.UInt();
            int packetSize = r.Int();
            string Field(int at)
            {
                r.Pos = at;
                int off = r.UShort(), len = r.UShort();
                if (len == 0 || off + len * 2 > msg.Length) return "";
                r.Pos = off;
                return r.Ucs2(len);
            }
            // Only the user, application and database fields are read, and the password is never
            // checked. A login succeeds whenever the database can be opened, whereas SQL Server
            // authenticates the login first.
            string user = Field(40), app = Field(48), database = Field(68);
            // answer with the highest version this side speaks that is not above the client's
            _tdsVersion = requested >= 0x74000004 ? 0x74000004u : requested >= 0x730B0003 ? 0x730B0003
                : requested >= 0x72090002 ? 0x72090002u : 0x71000001u;
            _tds72 = _tdsVersion >= 0x72090002;
            if (database.Length > 0) _database = database;
            Console.WriteLine($"[spid {_spid}] login user '{user}' app '{app}' database '{_database}' TDS 0x{requested:X8} -> 0x{_tdsVersion:X8}");
            // When no file exists yet for the requested database, the login still goes on to open
            // it and may run the schema file into it. SQL Server instead rejects a login to a
            // database that does not exist.
            bool isNew = !File.Exists(Path.Combine(_dataFolder, _database + ".db"));
            try
            {
                _session = EngineSession.Open(_dataFolder, _database);
                if (isNew && Program.SchemaFile != null)
                    _session.Execute(File.ReadAllText(Program.SchemaFile), new Dictionary<string, object?>(), _ => { });
            }
            catch (Exception e)
            {
                WriteError(w, 4060, $"Cannot open database \"{_database}\" requested by the login. The login failed. ({e.Message})", 11);
                WriteDone(w, Done, DoneError, 0, 0);
                return false;
            }
            WriteEnvChange(w, 1, _database, "master");
            WriteInfo(w, 5701, $"Changed database context to '{_database}'.");
            WriteEnvChange(w, 2, "us_english", "");
            WriteEnvChangeBytes(w, 7, Collation, Array.Empty<byte>());
            // LOGINACK
            const string prog = "Microsoft SQL Server";
            w.Byte(LoginAck);
            w.UShort(1 + 4 + 1 + prog.Length * 2 + 4);
            w.Byte(1);
            w.Byte((int)(_tdsVersion >> 24)); w.Byte((int)(_tdsVersion >> 16)); w.Byte((int)(_tdsVersion >> 8)); w.Byte((int)_tdsVersion);
            w.BVarChar(prog);
            w.Byte(16); w.Byte(0); w.Byte(0x07); w.Byte(0xD0); // 16.0.2000
            size = packetSize <= 0 ? 4096 : Math.Clamp(packetSize, 512, 32767);
            WriteEnvChange(w, 4, size.ToString(), "4096");
            WriteDone(w, Done, DoneFinal, 0, 0);
            return true;
        }

        /// <summary>
        /// Only an open transaction is rolled back here. SQL Server's connection reset also clears
        /// other session state, such as temporary tables and SET options, which this method does
        /// not touch.
        /// </summary>
        void ResetConnection(bool keepTransaction)
        {
            if (!keepTransaction && _session!.InTransaction)
            {
                _session.Rollback();
            }
        }

        // ---- requests ----

        void SkipAllHeaders(TdsReader r)
        {
            if (!_tds72 || r.Length < 4) return;
            int total = r.Int();
            if (total < 4 || total > r.Length) { r.Pos = 0; return; }
            r.Pos = total;
        }

        void HandleBatch(byte[] msg, TdsWriter w)
        {
            var r = new TdsReader(msg);
            SkipAllHeaders(r);
            string sql = r.Ucs2((r.Length - r.Pos) / 2);
            Run(sql, new Dictionary<string, object?>(StringComparer.OrdinalIgnoreCase), w, inProc: false);
        }

        void HandleRpc(byte[] msg, TdsWriter w)
        {
            var r = new TdsReader(msg);
            SkipAllHeaders(r);
            while (!r.AtEnd)
            {
                int nameLen = r.UShort();
                string proc = nameLen == 0xFFFF ? ProcName(r.UShort()) : r.Ucs2(nameLen);
                r.UShort(); // option flags
                var positional = new List<object?>();
                var named = new Dictionary<string, object?>(StringComparer.OrdinalIgnoreCase);
                while (!r.AtEnd)
                {
                    byte next = msg[r.Pos];
                    if (next == 0x80 || next == 0xFF || next == 0xFE) { r.Pos++; break; } // next RPC in the same request
                    string name = r.BVarChar();
                    r.Byte(); // status flags
                    var value = TdsTypes.ReadValue(r);
                    if (name.Length == 0) positional.Add(value);
                    else named[name.StartsWith("@") ? name : "@" + name] = value;
                }
                string p = proc.ToLowerInvariant();
                if (p.StartsWith("sys.")) p = p.Substring(4);
                if (p.StartsWith("dbo.")) p = p.Substring(4);
                if (p == "sp_executesql")
                {
                    string? stmt = positional.Count > 0 ? positional[0] as string : null;
                    if (stmt == null && named.TryGetValue("@stmt", out var s)) stmt = s as string;
                    named.Remove("@stmt"); named.Remove("@params");
                    Run(stmt ?? "", named, w, inProc: true);
                }
                else if (p == "sp_reset_connection")
                {
                    ResetConnection(false);
                    WriteProcEnd(w, 0);
                }
                else
                {
                    var sb = new StringBuilder("EXEC ").Append(proc);
                    bool firstArg = true;
                    foreach (var k in named.Keys) { sb.Append(firstArg ? " " : ", ").Append(k).Append(" = ").Append(k); firstArg = false; }
                    Run(sb.ToString(), named, w, inProc: true);
                }
            }
        }

        static string ProcName(int id) => id switch
        {
            10 => "sp_executesql",
            11 => "sp_prepare",
            12 => "sp_execute",
            13 => "sp_prepexec",
            15 => "sp_unprepare",
            _ => "sp_proc" + id,
        };

        /// <summary>Runs T-SQL through the engine and writes its results; errors end the request with an ERROR token.</summary>
        void Run(string sql, Dictionary<string, object?> parameters, TdsWriter w, bool inProc)
        {
            var session = _session ?? throw new SqlServerError("Not logged in.", 18456);
            bool wasInTx = session.InTransaction;
            long lastDone = -1;
            int tail = _tds72 ? 12 : 8; // the DONE token's status sits this many bytes before its end
            try
            {
                session.Execute(sql, parameters, result =>
                {
                    var part = new TdsWriter();
                    WriteResult(part, result, inProc);
                    lastDone = w.Position + part.Position - tail;
                    w.Append(part);
                });
            }
            catch (Exception e) when (e is not IOException && e is not SocketException)
            {
                if (e is not SqlServerError) Console.Error.WriteLine($"[spid {_spid}] {e}");
                TransactionChange(w, wasInTx, session.InTransaction);
                WriteError(w, e is SqlServerError se ? se.Number : 50000, e.Message);
                if (inProc) WriteProcEnd(w, DoneError);
                else WriteDone(w, Done, DoneError, 0, 0);
                return;
            }
            TransactionChange(w, wasInTx, session.InTransaction);
            if (inProc) WriteProcEnd(w, 0);
            else if (lastDone >= 0 && lastDone + tail == w.Position) w.PatchUShort(lastDone, w.ReadUShortAt(lastDone) & ~DoneMore);
            else WriteDone(w, Done, DoneFinal, 0, 0);
        }

        void WriteProcEnd(TdsWriter w, int status)
        {
            w.Byte(ReturnStatus);
            w.Int(status == 0 ? 0 : -6);
            WriteDone(w, DoneProc, status, 0, 0);
        }

        /// <summary>ENVCHANGE for a transaction the batch itself began or ended (BEGIN TRAN, COMMIT, ROLLBACK in T-SQL).</summary>
        void TransactionChange(TdsWriter w, bool before, bool after)
        {
            if (before == after) return;
            if (after) WriteBeginTransaction(w);
            else WriteEnvChangeBytes(w, 9, Array.Empty<byte>(), _transaction);
        }

        void WriteBeginTransaction(TdsWriter w)
        {
            _transaction = BitConverter.GetBytes(((long)_spid << 32) | _nextTransaction++);
            WriteEnvChangeBytes(w, 8, _transaction, Array.Empty<byte>());
        }

        void WriteResult(TdsWriter w, StatementResult result, bool inProc)
        {
            int doneToken = inProc ? DoneInProc : Done;
            if (result.Columns == null || result.Columns.Count == 0)
            {
                if (result.RowsAffected >= 0) WriteDone(w, doneToken, DoneMore | DoneCount, CmdInsert, result.RowsAffected);
                else WriteDone(w, doneToken, DoneMore, 0, 0);
                return;
            }
            var plans = new List<TdsTypes.ColumnPlan>();
            foreach (var c in result.Columns) plans.Add(TdsTypes.ColumnPlan.For(c));
            var rows = new List<object?[]>(result.Rows.Count);
            foreach (var row in result.Rows)
            {
                var converted = new object?[plans.Count];
                for (int i = 0; i < plans.Count; i++) converted[i] = plans[i].Convert(i < row.Length ? row[i] : null);
                rows.Add(converted);
            }
            for (int i = 0; i < plans.Count; i++) plans[i].Fit(rows, i);
            w.Byte(ColMetadata);
            w.UShort(plans.Count);
            foreach (var p in plans) p.WriteMetadata(w, _tds72);
            foreach (var row in rows)
            {
                w.Byte(Row);
                for (int i = 0; i < plans.Count; i++) plans[i].WriteValue(w, row[i], _tds72);
            }
            WriteDone(w, doneToken, DoneMore | DoneCount, CmdSelect, rows.Count);
        }

        void HandleTransaction(byte[] msg, TdsWriter w)
        {
            var r = new TdsReader(msg);
            SkipAllHeaders(r);
            int request = r.UShort();
            var session = _session ?? throw new SqlServerError("Not logged in.", 18456);
            switch (request)
            {
                case 5: // TM_BEGIN_XACT
                    if (!session.InTransaction) session.BeginTransaction();
                    WriteBeginTransaction(w);
                    break;
                case 7: // TM_COMMIT_XACT
                case 8: // TM_ROLLBACK_XACT
                    {
                        string name = r.AtEnd ? "" : r.BVarChar();
                        bool beginAgain = !r.AtEnd && (r.Byte() & 0x01) != 0;
                        // Rolling back to a named savepoint does nothing and leaves the whole
                        // transaction open. SQL Server instead undoes the work done since that
                        // savepoint.
                        if (request == 8 && name.Length > 0 && session.InTransaction) break; // rollback to a savepoint: not kept, the transaction stays
                        if (!session.InTransaction)
                            throw new SqlServerError(request == 7
                                ? "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION."
                                : "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.", request == 7 ? 3902 : 3903);
                        if (request == 7) session.Commit(); else session.Rollback();
                        WriteEnvChangeBytes(w, request == 7 ? 9 : 10, Array.Empty<byte>(), _transaction);
                        if (beginAgain) { session.BeginTransaction(); WriteBeginTransaction(w); }
                        break;
                    }
                // No savepoint is recorded, so a later rollback to it cannot undo anything. SQL
                // Server keeps the savepoint within the transaction.
                case 9: // TM_SAVE_XACT: savepoints are not kept
                    break;
                default:
                    // Any other transaction-manager request is refused with an error, including
                    // the distributed-transaction requests that SQL Server accepts.
                    throw new SqlServerError("Distributed transactions are not supported by the SQL Server stand-in.", 8501);
            }
            WriteDone(w, Done, session.InTransaction ? DoneInXact : DoneFinal, 0, 0);
        }

        // ---- tokens ----

        void WriteDone(TdsWriter w, int token, int status, int curCmd, long count)
        {
            w.Byte(token);
            w.UShort(status);
            w.UShort(curCmd);
            if (_tds72) w.Long(count); else w.Int((int)count);
        }

        void WriteError(TdsWriter w, int number, string message, int severity = 16) => WriteMessage(w, Error, number, message, severity);
        void WriteInfo(TdsWriter w, int number, string message) => WriteMessage(w, Info, number, message, 0);

        void WriteMessage(TdsWriter w, byte token, int number, string message, int severity)
        {
            if (message.Length > 4000) message = message.Substring(0, 4000);
            w.Byte(token);
            w.UShort(4 + 1 + 1 + 2 + message.Length * 2 + 1 + ServerName.Length * 2 + 1 + (_tds72 ? 4 : 2));
            w.Int(number);
            w.Byte(1);          // state
            w.Byte(severity);   // class
            w.UsVarChar(message);
            w.BVarChar(ServerName);
            w.BVarChar("");     // procedure
            // The line number is always sent as 1, whereas SQL Server reports the line of the
            // batch that raised the message.
            if (_tds72) w.Int(1); else w.UShort(1);
        }

        static void WriteEnvChange(TdsWriter w, int type, string newValue, string oldValue)
        {
            w.Byte(EnvChange);
            w.UShort(1 + 1 + newValue.Length * 2 + 1 + oldValue.Length * 2);
            w.Byte(type);
            w.BVarChar(newValue);
            w.BVarChar(oldValue);
        }

        static void WriteEnvChangeBytes(TdsWriter w, int type, byte[] newValue, byte[] oldValue)
        {
            w.Byte(EnvChange);
            w.UShort(1 + 1 + newValue.Length + 1 + oldValue.Length);
            w.Byte(type);
            w.Byte(newValue.Length); w.Bytes(newValue);
            w.Byte(oldValue.Length); w.Bytes(oldValue);
        }
    }
}
