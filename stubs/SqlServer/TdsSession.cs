// Plain stand-in for Microsoft SQL Server: one client connection, answered in TDS 7.4 with no data (every read finds nothing, every write is accepted).
using System;
using System.IO;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

namespace SqlServer
{
    /// <summary>Answers PRELOGIN (no encryption), LOGIN7 (any user and password), SQL batches and RPCs (one empty result
    /// set, or a listed procedure's empty result sets; return status 0), transaction manager requests and attentions,
    /// and writes one line per call.</summary>
    public class TdsSession
    {
        private const byte SqlBatch = 1, Rpc = 3, TabularResult = 4, Attention = 6, TransactionManager = 14, Login7 = 16, PreLogin = 18;
        private const ushort TmBegin = 5, TmCommit = 7, TmRollback = 8, TmSave = 9;
        private const ushort ProcIdExecuteSql = 10;
        private static readonly string[] ProcIdNames =
        {
            "", "sp_cursor", "sp_cursoropen", "sp_cursorprepare", "sp_cursorexecute", "sp_cursorprepexec", "sp_cursorunprepare",
            "sp_cursorfetch", "sp_cursoroption", "sp_cursorclose", "sp_executesql", "sp_prepare", "sp_execute", "sp_prepexec",
            "sp_prepexecrpc", "sp_unprepare"
        };
        private static long _lastTransaction;
        private readonly TcpClient _client;
        private readonly int _id;
        private readonly ResultSets _resultSets;
        private TdsChannel _channel;
        private ulong _transaction;
        private string _transactionName = "";
        private string _note = "";

        public TdsSession(TcpClient client, int id, ResultSets resultSets)
        {
            _client = client;
            _id = id;
            _resultSets = resultSets;
        }

        public void Run()
        {
            try
            {
                using (_client)
                {
                    _channel = new TdsChannel(_client.GetStream(), _id);
                    byte type, status;
                    byte[] message;
                    while ((message = _channel.ReadMessage(out type, out status)) != null)
                        Answer(type, status, new TdsReader(message));
                }
            }
            catch (IOException) { }
            catch (Exception ex) { Log("dropped: " + ex.Message); }
        }

        private void Answer(byte type, byte status, TdsReader request)
        {
            if (type == PreLogin)
            {
                _channel.WriteMessage(TabularResult, PreLoginReply());
                return;
            }
            var reply = new TdsTokenWriter();
            // A reset here only clears the transaction descriptor, and only for the plain reset
            // flag; it keeps the transaction name and all other session state, whereas SQL Server
            // resets the whole session, such as temporary tables and SET options.
            if ((status & (TdsChannel.StatusResetConnection | TdsChannel.StatusResetConnectionKeepTransaction)) != 0)
            {
                if ((status & TdsChannel.StatusResetConnection) != 0) _transaction = 0;
                _note = " (connection reset)";
                reply.EnvChange(TdsTokenWriter.EnvResetConnectionAck, new byte[0], new byte[0]);
            }
            switch (type)
            {
                case Login7:
                    int packetSize = Login(request, reply);
                    _channel.WriteMessage(TabularResult, reply.ToArray());
                    _channel.PacketSize = packetSize;
                    return;
                case SqlBatch:
                    ulong batchTransaction = request.ReadAllHeaders();
                    Log("batch " + FirstWords(request.ReadUnicode(request.Remaining / 2)) + InTransaction(batchTransaction));
                    // Every batch gets this one empty result set whatever its statements, where
                    // SQL Server answers an UPDATE or a CREATE with a row count or with no result
                    // set at all.
                    reply.ColumnMetadata(ResultSets.OneIntColumn);
                    reply.DoneToken(TdsTokenWriter.Done, 0, TdsTokenWriter.CmdSelect);
                    break;
                case Rpc:
                    ulong rpcTransaction = request.ReadAllHeaders();
                    string procedure = ProcedureName(request);
                    Log("proc " + procedure + InTransaction(rpcTransaction));
                    foreach (TdsColumn[] columns in _resultSets.For(procedure))
                    {
                        reply.ColumnMetadata(columns);
                        reply.DoneToken(TdsTokenWriter.DoneInProc, 0, TdsTokenWriter.CmdSelect);
                    }
                    reply.ReturnStatus(0);
                    reply.DoneToken(TdsTokenWriter.DoneProc, 0, 0);
                    break;
                case TransactionManager:
                    Transaction(request, reply);
                    reply.DoneToken(TdsTokenWriter.Done, 0, 0);
                    break;
                case Attention:
                    Log("attention");
                    reply.DoneToken(TdsTokenWriter.Done, TdsTokenWriter.DoneAttention, 0);
                    break;
                default:
                    Log("message type " + type + " (not served)");
                    reply.DoneToken(TdsTokenWriter.Done, 0, 0);
                    break;
            }
            _channel.WriteMessage(TabularResult, reply.ToArray());
        }

        /// <summary>PRELOGIN options: VERSION 14.0.1000, ENCRYPTION not supported, INSTOPT matched, THREADID, MARS off.</summary>
        private static byte[] PreLoginReply()
        {
            byte[][] values = { new byte[] { 14, 0, 0x03, 0xE8, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[0], new byte[] { 0 } };
            var reply = new MemoryStream();
            int offset = values.Length * 5 + 1;
            for (int option = 0; option < values.Length; option++)
            {
                reply.Write(new[] { (byte)option, (byte)(offset >> 8), (byte)offset, (byte)0, (byte)values[option].Length }, 0, 5);
                offset += values[option].Length;
            }
            reply.WriteByte(0xFF);
            foreach (byte[] value in values) reply.Write(value, 0, value.Length);
            return reply.ToArray();
        }

        /// <summary>Accepts any user and password; returns the packet size the client asked for, used from then on.</summary>
        private int Login(TdsReader request, TdsTokenWriter reply)
        {
            request.Position = 8;
            int packetSize = Math.Max(512, Math.Min(32767, (int)request.ReadUInt32()));
            request.Position = 40;
            string user = request.UnicodeAt(request.ReadUInt16(), request.ReadUInt16());
            request.Position = 68;
            string database = request.UnicodeAt(request.ReadUInt16(), request.ReadUInt16());
            if (database.Length == 0) database = "master";
            Log("login " + user + " to " + database);
            // Any database name is accepted and reported as current, where SQL Server refuses a
            // login to a database that doesn't exist or that the user may not open.
            reply.EnvChange(TdsTokenWriter.EnvDatabase, database, "master");
            reply.EnvChange(TdsTokenWriter.EnvCollation, TdsTokenWriter.Collation, new byte[0]);
            reply.EnvChange(TdsTokenWriter.EnvLanguage, "us_english", "");
            reply.LoginAck("SQL Server stand-in");
            reply.EnvChange(TdsTokenWriter.EnvPacketSize, packetSize.ToString(), "4096");
            reply.DoneToken(TdsTokenWriter.Done, 0, 0);
            return packetSize;
        }

        /// <summary>The procedure's name, by name or by ProcID; for sp_executesql, the first words of its statement.</summary>
        private static string ProcedureName(TdsReader request)
        {
            ushort length = request.ReadUInt16();
            if (length != 0xFFFF) return request.ReadUnicode(length);
            ushort procId = request.ReadUInt16();
            string name = procId < ProcIdNames.Length ? ProcIdNames[procId] : "procedure " + procId;
            if (procId != ProcIdExecuteSql) return name;
            request.ReadUInt16();
            request.ReadBVarChar();
            request.ReadByte();
            byte type = request.ReadByte();
            if (type != 0xE7 && type != 0xEF && type != 0x63) return name;
            bool plp = type == 0x63 ? request.ReadUInt32() == 0 : request.ReadUInt16() == 0xFFFF;
            request.Skip(5);
            var text = new StringBuilder();
            if (type == 0x63)
                text.Append(request.ReadUnicode((int)request.ReadUInt32() / 2));
            else if (!plp)
                text.Append(request.ReadUnicode(request.ReadUInt16() / 2));
            else if (request.ReadUInt64() != ulong.MaxValue)
                for (uint chunk; (chunk = request.ReadUInt32()) != 0 && text.Length < 200; )
                    text.Append(request.ReadUnicode((int)chunk / 2));
            return name + " " + FirstWords(text.ToString());
        }

        /// <summary>Begin, commit and rollback change the transaction (ENVCHANGE with its 8-byte descriptor); a commit or
        /// rollback ends the transaction its ALL_HEADERS names. A save point, or a rollback to one, changes nothing.</summary>
        private void Transaction(TdsReader request, TdsTokenWriter reply)
        {
            ulong named = request.ReadAllHeaders();
            ushort kind = request.ReadUInt16();
            if (kind == TmBegin)
            {
                Begin(request, reply);
                return;
            }
            if (kind != TmCommit && kind != TmRollback)
            {
                Log((kind == TmSave ? "save transaction " + TransactionName(request) : "transaction request " + kind) + InTransaction(named));
                return;
            }
            string name = TransactionName(request);
            byte flags = request.Remaining > 0 ? request.ReadByte() : (byte)0;
            ulong ending = named != 0 ? named : _transaction;
            // Save points aren't recorded, so a rollback to a name that was never saved passes
            // silently, where SQL Server reports that no transaction or save point of that name
            // exists.
            if (kind == TmRollback && name.Length > 0 && name != _transactionName)
            {
                Log("rollback to " + name + InTransaction(ending));
                return;
            }
            Log((kind == TmCommit ? "commit" : "rollback") + InTransaction(ending));
            // A commit or rollback outside any transaction only logs and answers DONE, where SQL
            // Server raises an error that the request has no corresponding BEGIN TRANSACTION.
            if (ending != 0)
            {
                byte type = kind == TmCommit ? TdsTokenWriter.EnvCommitTransaction : TdsTokenWriter.EnvRollbackTransaction;
                reply.EnvChange(type, new byte[0], BitConverter.GetBytes(ending));
            }
            _transaction = 0;
            _transactionName = "";
            if ((flags & 1) != 0) Begin(request, reply);
        }

        private void Begin(TdsReader request, TdsTokenWriter reply)
        {
            request.ReadByte();
            _transactionName = TransactionName(request);
            _transaction = (ulong)Interlocked.Increment(ref _lastTransaction);
            Log("begin" + InTransaction(_transaction));
            reply.EnvChange(TdsTokenWriter.EnvBeginTransaction, BitConverter.GetBytes(_transaction), new byte[0]);
        }

        /// <summary>A transaction or save point name: a byte of length in bytes, then UCS-2 text.</summary>
        private static string TransactionName(TdsReader request)
        {
            return request.ReadUnicode(request.ReadByte() / 2);
        }

        private static string InTransaction(ulong descriptor)
        {
            return descriptor == 0 ? "" : " (transaction " + descriptor + ")";
        }

        private static string FirstWords(string text)
        {
            string words = Regex.Replace(text, @"\s+", " ").Trim();
            return words.Length <= 80 ? words : words.Substring(0, 80) + " ...";
        }

        private void Log(string line)
        {
            Console.WriteLine("#" + _id + " " + line + _note);
            _note = "";
        }
    }
}
