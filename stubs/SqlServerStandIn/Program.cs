// Stands in for Microsoft SQL Server, which cannot be had on these machines: a small TDS 7.4 server
// on 127.0.0.1 that answers System.Data.SqlClient (PRELOGIN without encryption, LOGIN7, SQL batches,
// sp_executesql with table-valued parameters, begin/commit/rollback) and keeps its data in SQLite.
//
//   mono SqlServerStandIn.exe <port> [schema script] [SQLite data file]
//
// The schema script (default: Forms2021.sql beside the program) runs when the data file is new.
// The data file defaults to SqlServerStandIn.db in the working folder.
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace SqlServerStandIn
{
    internal static class Program
    {
        public const string ServerName = "SqlServerStandIn";

        private static int Main(string[] args)
        {
            if (args.Length < 1 || !int.TryParse(args[0], out int port))
            {
                Console.Error.WriteLine("usage: SqlServerStandIn.exe <port> [schema script] [SQLite data file]");
                return 2;
            }
            var schema = args.Length > 1 ? args[1] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Forms2021.sql");
            var data = args.Length > 2 ? args[2] : Path.GetFullPath("SqlServerStandIn.db");
            var engine = new Engine(data, schema);
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{port}, data in {data}");
            while (true)
            {
                var client = listener.AcceptTcpClient();
                new Thread(() => new Session(engine, client).Run()) { IsBackground = true }.Start();
            }
        }
    }

    /// <summary>One client connection: the TDS conversation and its SQLite connection and transaction.</summary>
    internal sealed class Session
    {
        private readonly Engine _engine;
        private readonly TcpClient _client;
        private SQLiteConnection _db;
        private long _transactionId;
        private static long _nextTransactionId;

        public Session(Engine engine, TcpClient client)
        {
            _engine = engine;
            _client = client;
        }

        public void Run()
        {
            try
            {
                using (_client)
                using (_db = _engine.Open())
                {
                    var tds = new TdsStream(_client.GetStream());
                    TdsMessage message;
                    while ((message = tds.Read()) != null)
                    {
                        if (message.ResetConnection) RollbackOpenTransaction();
                        var response = new TdsResponse();
                        switch (message.Type)
                        {
                            case TdsStream.PreLogin: tds.Write(TdsStream.TabularResult, PreLoginResponse()); continue;
                            case TdsStream.Login7: Login(message.Data, response); break;
                            case TdsStream.SqlBatch: Batch(message.Data, response); break;
                            case TdsStream.Rpc: Rpc(message.Data, response); break;
                            case TdsStream.TransactionManager: TransactionRequest(message.Data, response); break;
                            // An attention is only acknowledged: each request here is answered in
                            // full before the next is read, so there is no running batch to cancel
                            // as SQL Server would.
                            case TdsStream.Attention: response.Done(0xFD, TdsResponse.DoneAttention, 0, 0); break;
                            default:
                                response.Error(40000, 20, $"The stand-in does not take TDS message type 0x{message.Type:X2}.", Program.ServerName);
                                response.Done(0xFD, TdsResponse.DoneError, 0, 0);
                                break;
                        }
                        tds.Write(TdsStream.TabularResult, response.ToArray());
                    }
                }
            }
            catch (IOException) { }
            catch (SocketException) { }
            catch (Exception e) { Console.Error.WriteLine(e); }
        }

        private static byte[] PreLoginResponse()
        {
            // VERSION, ENCRYPTION (ENCRYPT_NOT_SUP), INSTOPT, THREADID, MARS, terminator.
            var options = new (byte token, byte[] data)[]
            {
                (0, new byte[] { 13, 0, 0x10, 0x00, 0, 0 }), (1, new byte[] { 2 }), (2, new byte[] { 0 }), (3, new byte[0]), (4, new byte[] { 0 }),
            };
            var result = new List<byte>();
            int offset = options.Length * 5 + 1;
            foreach (var (token, data) in options)
            {
                result.AddRange(new[] { token, (byte)(offset >> 8), (byte)offset, (byte)(data.Length >> 8), (byte)data.Length });
                offset += data.Length;
            }
            result.Add(0xFF);
            foreach (var (_, data) in options) result.AddRange(data);
            return result.ToArray();
        }

        private static void Login(byte[] data, TdsResponse response)
        {
            var r = new TdsReader(data);
            int packetSize = BitConverter.ToInt32(data, 8);
            // Offsets/lengths of HostName, UserName, Password, AppName, ServerName, Extension, CltIntName, Language, Database.
            int databaseOffset = BitConverter.ToUInt16(data, 36 + 8 * 4), databaseLength = BitConverter.ToUInt16(data, 38 + 8 * 4);
            r.Position = databaseOffset;
            var database = databaseLength > 0 ? r.Unicode(databaseLength) : "master";
            // User name and password are never read, so every login succeeds here, unlike SQL
            // Server, which checks them and fails a bad login with error 18456.
            response.LoginAck(Program.ServerName);
            // The requested database is echoed back without a check, whereas SQL Server fails the
            // login when it cannot open that database.
            response.EnvChange(1, database, "master");
            response.EnvChangeBytes(7, TdsResponse.Collation, new byte[0]);
            response.EnvChange(2, "us_english", "");
            response.EnvChange(4, packetSize.ToString(), packetSize.ToString());
            response.Done(0xFD, 0, 0, 0);
        }

        private void Batch(byte[] data, TdsResponse response)
        {
            var r = new TdsReader(data);
            r.SkipAllHeaders();
            var sql = r.Unicode((data.Length - r.Position) / 2);
            Execute(sql, new Dictionary<string, object>(), response, false);
        }

        private void Rpc(byte[] data, TdsResponse response)
        {
            var r = new TdsReader(data);
            r.SkipAllHeaders();
            int nameLength = r.UShort();
            // Only sp_executesql is served, by name or by procedure id 10; every other procedure,
            // including the system procedures SQL Server provides, is answered with error 2812
            // below.
            string procedure = nameLength == 0xFFFF ? (r.UShort() == 10 ? "sp_executesql" : "#proc") : r.Unicode(nameLength);
            r.UShort();
            var values = new List<(string name, object value)>();
            try
            {
                while (!r.AtEnd && r.Peek() != 0x80 && r.Peek() != 0xFF)
                {
                    var name = r.BVarChar();
                    r.Byte();
                    values.Add((name, ReadParameterValue(r)));
                }
            }
            catch (Exception e)
            {
                SendError(response, new SqlError(8016, 16, "The stand-in could not read the request: " + e.Message), true);
                return;
            }
            if (!procedure.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) || values.Count < 1)
            {
                SendError(response, new SqlError(2812, 16, $"Could not find stored procedure '{procedure}'."), true);
                return;
            }
            var parameters = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
            // values[1], the parameter declaration list, is skipped, so declared types are never
            // checked against the sent values, as SQL Server checks them.
            for (int i = 2; i < values.Count; i++) parameters[values[i].name.StartsWith("@") ? values[i].name : "@" + values[i].name] = values[i].value;
            Execute((string)values[0].value, parameters, response, true);
        }

        private static object ReadParameterValue(TdsReader r)
        {
            if (r.Peek() != 0xF3) return TdsType.ReadTypeInfo(r).ReadValue(r);
            r.Byte();
            r.BVarChar();
            var value = new TableValue { Schema = r.BVarChar(), TypeName = r.BVarChar() };
            var columns = new List<(TdsType type, bool isDefault)>();
            int count = r.UShort();
            if (count != 0xFFFF)
            {
                for (int i = 0; i < count; i++)
                {
                    r.UInt();
                    int flags = r.UShort();
                    var type = TdsType.ReadTypeInfo(r);
                    r.BVarChar();
                    columns.Add((type, (flags & 0x0200) != 0));
                }
            }
            while (r.Peek() != 0x00)
            {
                byte token = r.Byte();
                int n = r.UShort();
                r.Bytes(n * (token == 0x10 ? 3 : 2));
            }
            r.Byte();
            value.ColumnCount = count == 0xFFFF ? -1 : columns.Count;   // -1: sent as null, an empty table
            while (r.Byte() == 0x01)
            {
                var row = new object[columns.Count];
                for (int i = 0; i < columns.Count; i++)
                    row[i] = columns[i].isDefault ? null : columns[i].type.ReadValue(r);
                value.Rows.Add(row);
            }
            return value;
        }

        private void Execute(string sql, Dictionary<string, object> parameters, TdsResponse response, bool inProcedure)
        {
            try
            {
                var result = _engine.Execute(_db, sql, parameters, out long rowCount);
                ushort command = result != null ? (ushort)0xC1 : (ushort)0xC3;
                if (result != null)
                {
                    response.ColumnMetadata(result.Columns);
                    foreach (var row in result.Rows) response.Row(result.Columns, row);
                    rowCount = result.Rows.Count;
                }
                if (inProcedure)
                {
                    response.Done(0xFF, TdsResponse.DoneMore | TdsResponse.DoneCount, command, rowCount);
                    response.ReturnStatus(0);
                    response.Done(0xFE, 0, 0xE0, 0);
                }
                else
                    response.Done(0xFD, TdsResponse.DoneCount, command, rowCount);
            }
            catch (SqlError e)
            {
                SendError(response, e, inProcedure);
            }
            catch (Exception e)
            {
                SendError(response, new SqlError(50000, 16, "The stand-in failed: " + e.Message), inProcedure);
            }
        }

        private static void SendError(TdsResponse response, SqlError e, bool inProcedure)
        {
            response.Error(e.Number, e.Severity, e.Message, Program.ServerName);
            if (inProcedure)
            {
                response.Done(0xFF, TdsResponse.DoneMore | TdsResponse.DoneError, 0, 0);
                response.ReturnStatus(-6);
                response.Done(0xFE, TdsResponse.DoneError, 0xE0, 0);
            }
            else
                response.Done(0xFD, TdsResponse.DoneError, 0, 0);
        }

        private void TransactionRequest(byte[] data, TdsResponse response)
        {
            var r = new TdsReader(data);
            r.SkipAllHeaders();
            int request = r.UShort();
            try
            {
                switch (request)
                {
                    case 5:   // TM_BEGIN_XACT
                        // SQL Server nests BEGIN TRANSACTION by raising @@TRANCOUNT; this stub
                        // refuses a second begin with error 266 instead.
                        if (_transactionId != 0) throw new SqlError(266, 16, "Nested transactions are not supported by the stand-in.");
                        Run("BEGIN");
                        _transactionId = Interlocked.Increment(ref _nextTransactionId);
                        response.EnvChangeBytes(8, BitConverter.GetBytes(_transactionId), new byte[0]);
                        break;
                    case 7:   // TM_COMMIT_XACT
                    case 8:   // TM_ROLLBACK_XACT
                        if (_transactionId == 0) throw new SqlError(3902, 16, "The COMMIT/ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.");
                        Run(request == 7 ? "COMMIT" : "ROLLBACK");
                        response.EnvChangeBytes((byte)(request == 7 ? 10 : 9), new byte[0], BitConverter.GetBytes(_transactionId));
                        _transactionId = 0;
                        break;
                    default:
                        throw new SqlError(40000, 16, $"The stand-in does not take transaction manager request {request}.");
                }
                response.Done(0xFD, 0, 0, 0);
            }
            catch (SqlError e)
            {
                SendError(response, e, false);
            }
        }

        private void RollbackOpenTransaction()
        {
            if (_transactionId == 0) return;
            Run("ROLLBACK");
            _transactionId = 0;
        }

        private void Run(string sql)
        {
            using (var cmd = new SQLiteCommand(sql, _db)) cmd.ExecuteNonQuery();
        }
    }
}
