// Stand-in for Microsoft SQL Server: one client connection. It answers pre-login and login, runs
// SQL batches, RPC calls of stored procedures and sp_executesql, and transaction requests, all
// against the SQLite file of the session's current database.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn
{
    public class SqlError : Exception
    {
        public readonly int Number;
        public SqlError(int number, string message) : base(message) { Number = number; }
    }

    public class Session
    {
        private const RegexOptions Options = RegexOptions.IgnoreCase | RegexOptions.Singleline;
        private static readonly byte[] Empty = new byte[0];
        private readonly TcpClient m_Client;
        private readonly string m_Folder;
        private TdsConnection m_Tds;
        private SqliteConnection m_Db;
        private string m_Database = "", m_LoginDatabase = "master";
        private byte[] m_Transaction;
        private long m_TransactionCount;
        private bool m_NoCount;

        public Session(TcpClient client, string folder)
        {
            m_Client = client;
            m_Folder = folder;
        }

        public void Run()
        {
            try
            {
                m_Tds = new TdsConnection(m_Client.GetStream());
                while (true)
                {
                    byte type, status;
                    byte[] message = m_Tds.ReadMessage(out type, out status);
                    if (message == null) break;
                    if (type == TdsConnection.PreLogin) { m_Tds.Send(TdsConnection.Reply, PreLoginReply()); continue; }
                    TokenWriter t = new TokenWriter();
                    if ((status & 0x18) != 0) ResetConnection(t, (status & 0x08) != 0);
                    switch (type)
                    {
                        case TdsConnection.Login7: Login(message, t); break;
                        case TdsConnection.Batch: Batch(message, t); break;
                        case TdsConnection.Rpc: Rpc(message, t); break;
                        case TdsConnection.TransactionManager: TransactionRequest(message, t); break;
                        case TdsConnection.Attention: t.DoneToken(TokenWriter.Done, 0x20, 0, 0); break;
                        default: t.Error(50000, "Unsupported request type " + type, ""); t.DoneToken(TokenWriter.Done, TokenWriter.DoneError, 0, 0); break;
                    }
                    m_Tds.Send(TdsConnection.Reply, t.ToArray());
                }
            }
            catch (IOException) { }
            catch (SocketException) { }
            finally
            {
                if (m_Db != null) m_Db.Dispose();
                m_Client.Close();
            }
        }

        #region Login

        private static byte[] PreLoginReply()
        {
            // VERSION, ENCRYPTION (ENCRYPT_NOT_SUP), INSTOPT, THREADID, MARS, then the terminator.
            byte[][] options = { new byte[] { 11, 0, 0, 0, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, Empty, new byte[] { 0 } };
            MemoryStream m = new MemoryStream();
            int offset = options.Length * 5 + 1;
            for (int i = 0; i < options.Length; i++)
            {
                m.WriteByte((byte)i);
                m.WriteByte((byte)(offset >> 8)); m.WriteByte((byte)offset);
                m.WriteByte((byte)(options[i].Length >> 8)); m.WriteByte((byte)options[i].Length);
                offset += options[i].Length;
            }
            m.WriteByte(0xFF);
            foreach (byte[] o in options) m.Write(o, 0, o.Length);
            return m.ToArray();
        }

        private void Login(byte[] data, TokenWriter t)
        {
            byte[] version = new byte[] { data[7], data[6], data[5], data[4] };
            m_Tds.PacketSize = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(data, 8)));
            int offset = BitConverter.ToUInt16(data, 68), length = BitConverter.ToUInt16(data, 70);
            string database = Encoding.Unicode.GetString(data, offset, length * 2);
            if (database == "") database = "master";
            try
            {
                Open(database);
                m_LoginDatabase = database;
            }
            catch (SqlError e)
            {
                t.Error(4060, "Cannot open database \"" + database + "\" requested by the login. The login failed. " + e.Message, "");
                t.DoneToken(TokenWriter.Done, TokenWriter.DoneError, 0, 0);
                return;
            }
            t.EnvChange(1, database, "master");
            t.EnvChange(7, TokenWriter.Collation, Empty);
            t.EnvChange(4, m_Tds.PacketSize.ToString(), m_Tds.PacketSize.ToString());
            t.LoginAck(version);
            t.DoneToken(TokenWriter.Done, 0, 0, 0);
        }

        private void ResetConnection(TokenWriter t, bool rollback)
        {
            if (rollback && m_Transaction != null) { Execute("ROLLBACK"); m_Transaction = null; }
            m_NoCount = false;
            if (!string.Equals(m_Database, m_LoginDatabase, StringComparison.OrdinalIgnoreCase)) Open(m_LoginDatabase);
            t.EnvChange(18, Empty, Empty);
        }

        #endregion

        #region Databases

        private string FileOf(string database)
        {
            return Path.Combine(m_Folder, database.ToLowerInvariant() + ".db");
        }

        private void Open(string database)
        {
            string file = FileOf(database);
            if (!File.Exists(file) && !database.Equals("master", StringComparison.OrdinalIgnoreCase))
                throw new SqlError(911, "Database '" + database + "' does not exist. Make sure that the name is entered correctly.");
            if (m_Transaction != null) { Execute("ROLLBACK"); m_Transaction = null; }
            if (m_Db != null) m_Db.Dispose();
            m_Db = new SqliteConnection("Data Source=" + file + ";Pooling=False");
            m_Db.Open();
            m_Db.DefaultTimeout = 60;
            Execute("PRAGMA busy_timeout = 60000; PRAGMA journal_mode = WAL;");
            Execute("CREATE TABLE IF NOT EXISTS __procedures (name nvarchar PRIMARY KEY COLLATE NOCASE, body nvarchar);" +
                    "CREATE TABLE IF NOT EXISTS __parameters (SPECIFIC_NAME nvarchar COLLATE NOCASE, ORDINAL_POSITION int, PARAMETER_MODE nvarchar, PARAMETER_NAME nvarchar, DATA_TYPE nvarchar, CHARACTER_MAXIMUM_LENGTH int);" +
                    "ATTACH DATABASE ':memory:' AS INFORMATION_SCHEMA;" +
                    "CREATE TABLE INFORMATION_SCHEMA.PARAMETERS AS SELECT * FROM __parameters WHERE 0;" +
                    "CREATE TEMP TABLE sysdatabases (name nvarchar COLLATE NOCASE);");
            m_Db.CreateFunction<string, string, long>("charindex", (find, text) => find == null || text == null ? 0 : text.IndexOf(find, StringComparison.OrdinalIgnoreCase) + 1);
            m_Database = database;
        }

        private void Use(string database, TokenWriter t)
        {
            string old = m_Database;
            Open(database);
            t.EnvChange(1, database, old);
        }

        private void CreateDatabase(string database)
        {
            string file = FileOf(database);
            if (File.Exists(file) || database.Equals("master", StringComparison.OrdinalIgnoreCase))
                throw new SqlError(1801, "Database '" + database + "' already exists. Choose a different database name.");
            using (SqliteConnection created = new SqliteConnection("Data Source=" + file + ";Pooling=False"))
            {
                created.Open();
                using (SqliteCommand command = created.CreateCommand())
                {
                    command.CommandText = "PRAGMA journal_mode = WAL; CREATE TABLE __rowversion (v INTEGER NOT NULL); INSERT INTO __rowversion VALUES (0);";
                    command.ExecuteNonQuery();
                }
            }
        }

        private void DropDatabase(string database)
        {
            if (string.Equals(database, m_Database, StringComparison.OrdinalIgnoreCase))
                throw new SqlError(3702, "Cannot drop database \"" + database + "\" because it is currently in use.");
            string file = FileOf(database);
            if (!File.Exists(file) || database.Equals("master", StringComparison.OrdinalIgnoreCase))
                throw new SqlError(3701, "Cannot drop the database '" + database + "', because it does not exist or you do not have permission.");
            foreach (string part in new[] { file, file + "-wal", file + "-shm" })
                if (File.Exists(part)) File.Delete(part);
        }

        /// <summary>Fills the catalog views that a statement names: sysdatabases and INFORMATION_SCHEMA.PARAMETERS.</summary>
        private void RefreshCatalog(string sql)
        {
            if (sql.IndexOf("sysdatabases", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                Execute("DELETE FROM temp.sysdatabases");
                foreach (string name in new[] { "master" }.Concat(Directory.GetFiles(m_Folder, "*.db").Select(Path.GetFileNameWithoutExtension)).Distinct())
                    Execute("INSERT INTO temp.sysdatabases (name) VALUES (@name)", new Dictionary<string, object> { { "@name", name } });
            }
            if (sql.IndexOf("INFORMATION_SCHEMA", StringComparison.OrdinalIgnoreCase) >= 0)
                Execute("DELETE FROM INFORMATION_SCHEMA.PARAMETERS; INSERT INTO INFORMATION_SCHEMA.PARAMETERS SELECT * FROM main.__parameters;");
        }

        #endregion

        #region Requests

        private void Batch(byte[] data, TokenWriter t)
        {
            RequestReader r = new RequestReader(data);
            r.SkipAllHeaders();
            string sql = r.Unicode((data.Length - r.Position) / 2);
            try
            {
                RunBatch(sql, new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase), t, TokenWriter.Done);
                t.DoneToken(TokenWriter.Done, 0, 0, 0);
            }
            catch (Exception e)
            {
                Fail(t, e, "", TokenWriter.Done);
            }
        }

        private void Rpc(byte[] data, TokenWriter t)
        {
            RequestReader r = new RequestReader(data);
            r.SkipAllHeaders();
            while (!r.AtEnd)
            {
                ushort nameLength = r.UShort();
                string name = nameLength == 0xFFFF ? (r.UShort() == 10 ? "sp_executesql" : "") : r.Unicode(nameLength);
                name = name.Trim().Trim('[', ']');
                r.UShort();
                List<KeyValuePair<string, object>> parameters = new List<KeyValuePair<string, object>>();
                try
                {
                    while (!r.AtEnd)
                    {
                        byte next = r.Byte();
                        if (next == 0x80 || next == 0xFF || next == 0xFE) break;
                        string parameter = r.Unicode(next);
                        r.Byte();
                        parameters.Add(new KeyValuePair<string, object>(parameter, r.Value()));
                    }
                    if (name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
                    {
                        Dictionary<string, object> values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
                        foreach (KeyValuePair<string, object> p in parameters.Skip(2)) values[p.Key] = p.Value;
                        RunBatch(Convert.ToString(parameters[0].Value), values, t, TokenWriter.DoneInProc);
                    }
                    else
                        RunProcedure(name, parameters, t);
                    t.ReturnStatus(0);
                    t.DoneToken(TokenWriter.DoneProc, r.AtEnd ? (ushort)0 : TokenWriter.DoneMore, 0, 0);
                }
                catch (Exception e)
                {
                    Fail(t, e, name, TokenWriter.DoneProc);
                    return;
                }
            }
        }

        private void TransactionRequest(byte[] data, TokenWriter t)
        {
            RequestReader r = new RequestReader(data);
            r.SkipAllHeaders();
            ushort request = r.UShort();
            try
            {
                if (request == 5)
                {
                    if (m_Transaction != null) throw new SqlError(50000, "The stand-in takes no nested transactions.");
                    Execute("BEGIN IMMEDIATE");
                    m_Transaction = BitConverter.GetBytes(++m_TransactionCount);
                    t.EnvChange(8, m_Transaction, Empty);
                }
                else if (request == 7 || request == 8)
                {
                    if (m_Transaction == null) throw new SqlError(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.");
                    Execute(request == 7 ? "COMMIT" : "ROLLBACK");
                    t.EnvChange((byte)(request == 7 ? 9 : 10), Empty, m_Transaction);
                    m_Transaction = null;
                }
                else throw new SqlError(50000, "Unsupported transaction request " + request);
                t.DoneToken(TokenWriter.Done, 0, 0, 0);
            }
            catch (Exception e)
            {
                Fail(t, e, "", TokenWriter.Done);
            }
        }

        private static void Fail(TokenWriter t, Exception e, string procedure, byte doneToken)
        {
            SqlError error = e as SqlError;
            SqliteException sqlite = e as SqliteException;
            int number = error != null ? error.Number : sqlite != null && sqlite.SqliteErrorCode == 19 ? 2627 : 50000;
            t.Error(number, e.Message, procedure);
            t.DoneToken(doneToken, TokenWriter.DoneError, 0, 0);
        }

        #endregion

        #region SQL

        /// <summary>Runs the statements of a batch (or of a procedure body), answering each with its result and count.</summary>
        private void RunBatch(string sql, Dictionary<string, object> parameters, TokenWriter t, byte doneToken)
        {
            Match m;
            string text = string.Join("\n", sql.Split('\n').Where(line => !line.TrimStart().StartsWith("--"))).Trim().TrimEnd(';').Trim();
            if ((m = Regex.Match(text, @"^use\s+\[?([^\]\s;]+)\]?$", Options)).Success) { Use(m.Groups[1].Value, t); t.DoneToken(doneToken, TokenWriter.DoneMore, 0, 0); return; }
            if ((m = Regex.Match(text, @"^create\s+database\s+\[?([^\]\s;]+)\]?$", Options)).Success) { CreateDatabase(m.Groups[1].Value); t.DoneToken(doneToken, TokenWriter.DoneMore, 0, 0); return; }
            if ((m = Regex.Match(text, @"^drop\s+database\s+\[?([^\]\s;]+)\]?$", Options)).Success) { DropDatabase(m.Groups[1].Value); t.DoneToken(doneToken, TokenWriter.DoneMore, 0, 0); return; }
            if (Regex.IsMatch(text, @"^create\s+proc(edure)?\s", Options)) { CreateProcedure(text); t.DoneToken(doneToken, TokenWriter.DoneMore, 0, 0); return; }
            if ((m = Regex.Match(text, @"^if\s+exists\s*\(", Options)).Success)
            {
                int close = MatchingParenthesis(text, m.Length - 1);
                string condition = text.Substring(m.Length, close - m.Length);
                Match branches = Regex.Match(text.Substring(close + 1), @"^\s*(.*?)(?:\s+else\s+(.*))?$", Options);
                RefreshCatalog(condition);
                bool exists = Convert.ToInt64(Scalar("SELECT EXISTS (" + condition + ")", parameters)) != 0;
                string chosen = exists ? branches.Groups[1].Value : branches.Groups[2].Value;
                if (chosen.Trim() != "") RunBatch(chosen, parameters, t, doneToken);
                return;
            }
            foreach (string statement in SplitTopLevel(text, ';').Select(s => s.Trim()).Where(s => s != ""))
                RunStatement(statement, parameters, t, doneToken);
        }

        private void RunStatement(string statement, Dictionary<string, object> parameters, TokenWriter t, byte doneToken)
        {
            Match m;
            if ((m = Regex.Match(statement, @"^set\s+nocount\s+(on|off)", Options)).Success) { m_NoCount = m.Groups[1].Value.ToLower() == "on"; return; }
            if (Regex.IsMatch(statement, @"^set\s", Options)) return;
            RefreshCatalog(statement);
            string verb = statement.Split(new[] { ' ', '\t', '\r', '\n', '(' }, 2)[0].ToLowerInvariant();
            using (SqliteCommand command = Command(statement, parameters))
            using (SqliteDataReader reader = command.ExecuteReader())
            {
                if (reader.FieldCount > 0)
                {
                    List<object[]> rows = new List<object[]>();
                    string[] declared = new string[reader.FieldCount];
                    while (reader.Read())
                    {
                        object[] row = new object[reader.FieldCount];
                        reader.GetValues(row);
                        if (rows.Count == 0) for (int i = 0; i < declared.Length; i++) declared[i] = reader.GetDataTypeName(i);
                        rows.Add(row);
                    }
                    List<Column> columns = new List<Column>();
                    for (int i = 0; i < reader.FieldCount; i++)
                    {
                        if (declared[i] == null) try { declared[i] = reader.GetDataTypeName(i); } catch (Exception) { declared[i] = ""; }
                        columns.Add(new Column { Name = reader.GetName(i), Type = TypeOf(declared[i], rows.Select(r => r[i]).FirstOrDefault(v => !(v is DBNull))) });
                    }
                    t.ColumnMetadata(columns);
                    foreach (object[] row in rows) t.Row(columns, row);
                    t.DoneToken(doneToken, (ushort)(TokenWriter.DoneMore | (m_NoCount ? 0 : TokenWriter.DoneCount)), TokenWriter.CmdSelect, rows.Count);
                }
                else
                {
                    ushort kind = verb == "insert" ? TokenWriter.CmdInsert : verb == "update" ? TokenWriter.CmdUpdate : verb == "delete" ? TokenWriter.CmdDelete : (ushort)0;
                    bool counted = kind != 0 && !m_NoCount;
                    t.DoneToken(doneToken, (ushort)(TokenWriter.DoneMore | (counted ? TokenWriter.DoneCount : 0)), kind, counted ? reader.RecordsAffected : 0);
                }
            }
            if ((m = Regex.Match(statement, @"^create\s+table\s+(?:\[?dbo\]?\.)?\[?(\w+)\]?", Options)).Success)
                AddRowVersion(m.Groups[1].Value);
        }

        /// <summary>A timestamp (rowversion) column gets a new value from the database's counter on every insert and update.</summary>
        private void AddRowVersion(string table)
        {
            List<string> columns = new List<string>();
            using (SqliteCommand command = Command("PRAGMA table_info([" + table + "])", null))
            using (SqliteDataReader reader = command.ExecuteReader())
                while (reader.Read())
                {
                    string type = reader.GetString(2).ToLowerInvariant();
                    if (type.Contains("timestamp") || type.Contains("rowversion")) columns.Add(reader.GetString(1));
                }
            foreach (string column in columns)
                foreach (string when in new[] { "INSERT", "UPDATE" })
                    Execute("CREATE TRIGGER [__rowversion_" + when + "_" + table + "] AFTER " + when + " ON [" + table + "] BEGIN " +
                            "UPDATE __rowversion SET v = v + 1; UPDATE [" + table + "] SET [" + column + "] = (SELECT v FROM __rowversion) WHERE rowid = NEW.rowid; END;");
        }

        private static ColumnType TypeOf(string declared, object sample)
        {
            string d = (declared ?? "").ToLowerInvariant();
            if (d.Contains("timestamp") || d.Contains("rowversion")) return ColumnType.Binary8;
            if (d == "bit") return ColumnType.Bit;
            if (d.Contains("bigint")) return ColumnType.BigInt;
            if (d.Contains("int")) return sample is long && ((long)sample > int.MaxValue || (long)sample < int.MinValue) ? ColumnType.BigInt : ColumnType.Int;
            if (d.Contains("float") || d.Contains("real") || d.Contains("double")) return ColumnType.Float;
            if (d.Contains("date")) return ColumnType.DateTime;
            if (d.Contains("binary") || d.Contains("image") || d.Contains("blob")) return ColumnType.VarBinary;
            return ColumnType.NVarChar;
        }

        private void CreateProcedure(string text)
        {
            Match m = Regex.Match(text, @"^create\s+proc(?:edure)?\s+(?:\[?dbo\]?\.)?\[?(\w+)\]?\s*(.*?)\s*\bas\b\s*(.*)$", Options);
            if (!m.Success) throw new SqlError(102, "Incorrect syntax near 'PROCEDURE'.");
            string name = m.Groups[1].Value, list = m.Groups[2].Value.Trim();
            if (Convert.ToInt64(Scalar("SELECT count(*) FROM __procedures WHERE name = @name", new Dictionary<string, object> { { "@name", name } })) > 0)
                throw new SqlError(2714, "There is already an object named '" + name + "' in the database.");
            if (list.StartsWith("(") && list.EndsWith(")")) list = list.Substring(1, list.Length - 2);
            Execute("INSERT INTO __procedures (name, body) VALUES (@name, @body)", new Dictionary<string, object> { { "@name", name }, { "@body", m.Groups[3].Value } });
            int ordinal = 0;
            foreach (string declaration in SplitTopLevel(list, ','))
            {
                Match p = Regex.Match(declaration.Trim(), @"^(@\w+)\s+(?:as\s+)?(\w+)\s*(?:\(\s*(\w+)\s*(?:,\s*\d+\s*)?\))?(.*)$", Options);
                if (!p.Success) continue;
                string type = p.Groups[2].Value.ToLowerInvariant();
                object length = DBNull.Value;
                if (type == "text") length = int.MaxValue;
                else if (type == "ntext") length = 1073741823;
                else if (type.Contains("char") || type.Contains("binary"))
                    length = p.Groups[3].Value == "" ? 1 : p.Groups[3].Value.ToLowerInvariant() == "max" ? -1 : int.Parse(p.Groups[3].Value);
                bool output = Regex.IsMatch(p.Groups[4].Value, @"\bout(put)?\b", Options);
                Execute("INSERT INTO __parameters VALUES (@name, @ordinal, @mode, @parameter, @type, @length)", new Dictionary<string, object> {
                    { "@name", name }, { "@ordinal", ++ordinal }, { "@mode", output ? "INOUT" : "IN" }, { "@parameter", p.Groups[1].Value }, { "@type", type }, { "@length", length } });
            }
        }

        private void RunProcedure(string name, List<KeyValuePair<string, object>> given, TokenWriter t)
        {
            object body = Scalar("SELECT body FROM __procedures WHERE name = @name", new Dictionary<string, object> { { "@name", name } });
            if (body == null) throw new SqlError(2812, "Could not find stored procedure '" + name + "'.");
            Dictionary<string, object> values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
            using (SqliteCommand command = Command("SELECT PARAMETER_NAME FROM __parameters WHERE SPECIFIC_NAME = @name ORDER BY ORDINAL_POSITION", new Dictionary<string, object> { { "@name", name } }))
            using (SqliteDataReader reader = command.ExecuteReader())
                while (reader.Read()) values[reader.GetString(0)] = DBNull.Value;
            int position = 0;
            List<string> declared = values.Keys.ToList();
            foreach (KeyValuePair<string, object> p in given)
            {
                string key = p.Key != "" ? p.Key : position < declared.Count ? declared[position] : null;
                position++;
                if (key == null || !values.ContainsKey(key))
                    throw new SqlError(8145, key + " is not a parameter for procedure " + name + ".");
                values[key] = p.Value;
            }
            bool noCount = m_NoCount;
            try { RunBatch((string)body, values, t, TokenWriter.DoneInProc); }
            finally { m_NoCount = noCount; }
        }

        private SqliteCommand Command(string sql, Dictionary<string, object> parameters)
        {
            SqliteCommand command = m_Db.CreateCommand();
            command.CommandText = sql;
            if (parameters != null)
                foreach (KeyValuePair<string, object> p in parameters)
                    if (Regex.IsMatch(sql, Regex.Escape(p.Key) + @"\b", RegexOptions.IgnoreCase))
                        command.Parameters.AddWithValue(p.Key, Values.ToSqlite(p.Value));
            return command;
        }

        private void Execute(string sql, Dictionary<string, object> parameters = null)
        {
            using (SqliteCommand command = Command(sql, parameters)) command.ExecuteNonQuery();
        }

        private object Scalar(string sql, Dictionary<string, object> parameters)
        {
            using (SqliteCommand command = Command(sql, parameters)) return command.ExecuteScalar();
        }

        private static int MatchingParenthesis(string text, int open)
        {
            int depth = 0;
            bool quoted = false;
            for (int i = open; i < text.Length; i++)
            {
                char c = text[i];
                if (c == '\'') quoted = !quoted;
                else if (!quoted && c == '(') depth++;
                else if (!quoted && c == ')' && --depth == 0) return i;
            }
            throw new SqlError(102, "Incorrect syntax: unbalanced parentheses.");
        }

        /// <summary>Splits at the separator outside quotes, brackets and parentheses.</summary>
        private static List<string> SplitTopLevel(string text, char separator)
        {
            List<string> parts = new List<string>();
            StringBuilder current = new StringBuilder();
            int depth = 0;
            char quote = '\0';
            foreach (char c in text)
            {
                if (quote != '\0') { if (c == quote) quote = '\0'; }
                else if (c == '\'' || c == '"') quote = c;
                else if (c == '[') quote = ']';
                else if (c == '(') depth++;
                else if (c == ')') depth--;
                else if (c == separator && depth == 0) { parts.Add(current.ToString()); current.Clear(); continue; }
                current.Append(c);
            }
            parts.Add(current.ToString());
            return parts;
        }

        #endregion
    }
}
