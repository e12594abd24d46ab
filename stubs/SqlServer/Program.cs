// Stand-in for SQL Server for this project: listens for TDS on 127.0.0.1:1433 and serves the database
// ProductDB to 004_ProductWebSrv's SqlClient (login, SQL batches, sp_executesql, transactions), with
// SQLite doing the SQL work in a file that lasts across restarts.
// Usage: dotnet SqlServer.dll [schema.sql [database file]]
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace SqlServer
{
    static class Program
    {
        static void Main(string[] args)
        {
            string root = Path.Combine(AppContext.BaseDirectory, "..", "..", "..");
            var engine = new Engine(
                args.Length > 0 ? args[0] : Path.Combine(root, "004_ProductWebSrv", "src", "ProductDB.sql"),
                args.Length > 1 ? args[1] : Path.Combine(root, "stubs", "SqlServer", "data", "ProductDB.db"));
            var listener = new TcpListener(IPAddress.Loopback, 1433);
            listener.Start();
            Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:1433");
            while (true)
            {
                var client = listener.AcceptTcpClient();
                new Thread(() => new Session(client, engine).Run()) { IsBackground = true }.Start();
            }
        }
    }

    // One client connection.
    sealed class Session
    {
        readonly TcpClient client;
        readonly NetworkStream stream;
        readonly Engine engine;
        int packetSize = 4096;
        bool inTransaction;
        static long transactions;
        byte[] transaction = new byte[8];

        public Session(TcpClient client, Engine engine)
        {
            this.client = client;
            stream = client.GetStream();
            this.engine = engine;
        }

        public void Run()
        {
            try
            {
                while (ReadMessage(out int type, out int status, out byte[] data))
                {
                    // Only an open transaction is rolled back here; SQL Server's connection reset
                    // also clears other session state, such as temporary tables and SET options.
                    if ((status & 0x08) != 0) EndTransaction(false); // RESETCONNECTION of a pooled connection
                    var w = new TdsWriter();
                    switch (type)
                    {
                        case 0x12: PreLogin(w); break;
                        case 0x10: Login(data, w); break;
                        case 0x01: Batch(data, w); break;
                        case 0x03: Rpc(data, w); break;
                        case 0x0E: TransactionRequest(data, w); break;
                        case 0x06: w.Done(0xFD, 0x20, 0, 0); break; // ATTENTION: nothing is left running
                        default: w.Error(50000, $"TDS packet type {type} is not supported"); w.Done(0xFD, 2, 0, 0); break;
                    }
                    Send(w.ToArray());
                }
            }
            catch (Exception e) when (e is IOException || e is SocketException) { }
            catch (Exception e) { Console.WriteLine(e); }
            finally
            {
                EndTransaction(false);
                client.Close();
            }
        }

        // A message is one or more packets: 8-byte header (type, status, big-endian length, ...) + data.
        bool ReadMessage(out int type, out int status, out byte[] data)
        {
            var ms = new MemoryStream();
            var header = new byte[8];
            type = status = 0;
            do
            {
                if (!ReadExactly(header)) { data = null; return false; }
                if (ms.Length == 0) { type = header[0]; status = header[1]; }
                var part = new byte[(header[2] << 8 | header[3]) - 8];
                if (!ReadExactly(part)) { data = null; return false; }
                ms.Write(part);
            } while ((header[1] & 0x01) == 0);
            data = ms.ToArray();
            return true;
        }

        bool ReadExactly(byte[] buffer)
        {
            for (int n = 0, got; n < buffer.Length; n += got)
                if ((got = stream.Read(buffer, n, buffer.Length - n)) == 0) return false;
            return true;
        }

        void Send(byte[] payload)
        {
            int id = 1, off = 0;
            do
            {
                int n = Math.Min(packetSize - 8, payload.Length - off);
                bool last = off + n >= payload.Length;
                // Each packet header carries the fixed SPID 51, where SQL Server gives each
                // session its own.
                stream.Write(new byte[] { 0x04, (byte)(last ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, 51, (byte)id++, 0 });
                stream.Write(payload, off, n);
                off += n;
            } while (off < payload.Length);
        }

        // PRELOGIN answer: VERSION, ENCRYPTION = NOT_SUP, INSTOPT, MARS off.
        static void PreLogin(TdsWriter w)
        {
            (int token, byte[] value)[] options = { (0, new byte[] { 11, 0, 0, 0, 0, 0 }), (1, new byte[] { 2 }), (2, new byte[] { 0 }), (4, new byte[] { 0 }) };
            int offset = options.Length * 5 + 1;
            foreach (var (token, value) in options)
            {
                w.U8(token);
                w.U8(offset >> 8); w.U8(offset);
                w.U8(0); w.U8(value.Length);
                offset += value.Length;
            }
            w.U8(0xFF);
            foreach (var (_, value) in options) w.Bytes(value);
        }

        // LOGIN7 is taken as it is (its SSPI data is not checked).
        void Login(byte[] data, TdsWriter w)
        {
            int size = BitConverter.ToInt32(data, 8);
            if (size >= 512) packetSize = size;
            // The database is always ProductDB, whatever the login asks for; SQL Server switches
            // to the requested database or refuses the login.
            w.EnvChange(1, "ProductDB", "master");
            w.EnvChange(7, TdsWriter.Collation, Array.Empty<byte>());
            w.EnvChange(4, packetSize.ToString(), packetSize.ToString());
            w.LoginAck();
            w.Done(0xFD, 0, 0, 0);
        }

        void Batch(byte[] data, TdsWriter w)
        {
            var r = new TdsReader(data);
            r.SkipAllHeaders();
            Execute(r.Rest(), new List<KeyValuePair<string, object>>(), w, false);
        }

        // RPC: only sp_executesql (ProcID 10), with @stmt, @params and then the parameter values.
        void Rpc(byte[] data, TdsWriter w)
        {
            var r = new TdsReader(data);
            r.SkipAllHeaders();
            int nameLength = r.U16();
            // Any procedure given by ProcID other than 10 is refused, where SQL Server runs every
            // special procedure such as sp_prepare.
            string proc = nameLength == 0xFFFF ? (r.U16() == 10 ? "sp_executesql" : "") : r.Str(nameLength);
            r.U16(); // option flags
            var values = new List<KeyValuePair<string, object>>();
            bool ok = false;
            try
            {
                if (!proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
                    throw new NotSupportedException($"Stored procedure '{proc}' is not supported");
                while (r.More)
                {
                    string name = r.Str(r.U8());
                    r.U8(); // status flags
                    values.Add(new KeyValuePair<string, object>(name, r.Value()));
                }
                ok = true;
            }
            catch (Exception e) { w.Error(50000, e.Message); }
            // The @params declarations are skipped and the values keep their own types; SQL Server
            // types and checks the values by those declarations.
            if (ok) ok = Execute((string)values[0].Value, values.Skip(2).ToList(), w, true);
            w.ReturnStatus(ok ? 0 : 1);
            w.Done(0xFE, ok ? 0 : 2, 0xE0, 0);
        }

        // Runs each statement of the command; each one ends with its own DONE (DONEINPROC in an RPC).
        bool Execute(string sql, List<KeyValuePair<string, object>> parameters, TdsWriter w, bool inProc)
        {
            Console.WriteLine(sql);
            var statements = Engine.Split(sql);
            int token = inProc ? 0xFF : 0xFD;
            if (statements.Count == 0 && !inProc) w.Done(token, 0, 0, 0);
            if (!inTransaction) engine.Lock.Wait();
            try
            {
                for (int i = 0; i < statements.Count; i++)
                {
                    int more = inProc || i < statements.Count - 1 ? 1 : 0;
                    Result res;
                    try { res = engine.Run(statements[i], parameters); }
                    catch (Exception e)
                    {
                        Console.WriteLine(e.Message);
                        w.Error(50000, e.Message);
                        // Any error ends the rest of the batch; SQL Server carries on after many
                        // statement-level errors.
                        w.Done(token, 2 | (inProc ? 1 : 0), 0, 0);
                        return false;
                    }
                    if (res.Names != null) w.Rows(res);
                    w.Done(token, more | (res.CurCmd != 0 ? 0x10 : 0), res.CurCmd, res.Count);
                }
                return true;
            }
            finally { if (!inTransaction) engine.Lock.Release(); }
        }

        // Transaction manager request: 5 begin, 7 commit, 8 rollback; answered with ENVCHANGE 8 / 9 / 10.
        void TransactionRequest(byte[] data, TdsWriter w)
        {
            var r = new TdsReader(data);
            r.SkipAllHeaders();
            int request = r.U16();
            if (request == 5)
            {
                EndTransaction(false);
                engine.Lock.Wait();
                inTransaction = true;
                engine.Exec("BEGIN");
                transaction = BitConverter.GetBytes(Interlocked.Increment(ref transactions));
                w.EnvChange(8, transaction, Array.Empty<byte>());
            }
            else if (request == 7 || request == 8)
            {
                EndTransaction(request == 7);
                w.EnvChange(request == 7 ? 9 : 10, Array.Empty<byte>(), transaction);
            }
            else
            {
                w.Error(50000, $"Transaction manager request {request} is not supported");
                w.Done(0xFD, 2, 0, 0);
                return;
            }
            w.Done(0xFD, 0, 0, 0);
        }

        void EndTransaction(bool commit)
        {
            if (!inTransaction) return;
            inTransaction = false;
            try { engine.Exec(commit ? "COMMIT" : "ROLLBACK"); }
            finally { engine.Lock.Release(); }
        }
    }
}
