/*
 * Stand-in for Microsoft SQL Server (not to be had here). It listens on 127.0.0.1 at the port of
 * its settings, accepts the one SQL login of its settings, keeps each database as a SQLite file
 * (<name>.db) in the folder of its settings and hands each statement to SQLite, after turning the
 * T-SQL that the program sends into SQLite's: [dbo]. names, the catalog views it reads
 * (sysobjects, syscolumns, systypes, sysforeignkeys, sysdatabases), the functions and globals it
 * calls, sp_executesql parameters, xp_msver and sp_depends, and SQL Server's error texts.
 *   mono SqlServerStandIn.exe [--port=N] [--data=folder] [--version=ProductVersion] [--create=Name=script.sql]
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Globalization;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Mono.Data.Sqlite;

namespace SqlServerStandIn
{
    /// <summary>
    /// Runs a TDS listener with one background thread and one Session per client. Each Session
    /// answers pre-login and login, then runs batches and RPC calls against a SQLite file per
    /// database, or an in-memory database for master. Statements are split and rewritten from T-SQL
    /// by Translate, then answered as token streams, with SQLite failures turned into SQL Server
    /// error numbers. Queries that name the catalog views first rebuild temp tables of them from
    /// the database's schema, and Functions.Current is set so the registered functions see the same
    /// session. Settings come from app settings with fallbacks, and Main's arguments override them
    /// before anything starts.
    /// </summary>
    public static class Settings
    {
        public static int Port = int.Parse(Get("Port", "1433"));
        public static string DataFolder = Get("DataFolder", "databases");
        public static string ServerName = Get("ServerName", "SQLAUDITOR");
        public static string ProductVersion = Get("ProductVersion", "8.00.2039");
        public static string Collation = Get("Collation", "SQL_Latin1_General_CP1_CI_AS");
        public static string LoginName = Get("LoginName", "sa");
        public static string LoginPassword = Get("LoginPassword", "sa");

        /// <summary>A 7.00.x server holds level-70 databases and calls itself SQL Server 7.00; an 8.00.x one, level 80 and 2000.</summary>
        public static int CompatibilityLevel { get { return ProductVersion.StartsWith("7.", StringComparison.Ordinal) ? 70 : 80; } }
        public static string Release { get { return CompatibilityLevel == 70 ? "7.00" : "2000"; } }

        private static string Get(string key, string fallback)
        {
            return ConfigurationManager.AppSettings[key] ?? fallback;
        }

        public static string DatabaseFile(string database)
        {
            return Path.Combine(DataFolder, database + ".db");
        }
    }

    /// <summary>A failure that the client receives as SQL Server's error token.</summary>
    public class ServerError : Exception
    {
        public int Number;
        public byte Severity;
        public ServerError(int number, byte severity, string message) : base(message) { Number = number; Severity = severity; }
    }

    public static class Program
    {
        public static void Main(string[] args)
        {
            foreach (string arg in args)
            {
                if (arg.StartsWith("--port=", StringComparison.Ordinal)) Settings.Port = int.Parse(arg.Substring(7));
                if (arg.StartsWith("--data=", StringComparison.Ordinal)) Settings.DataFolder = arg.Substring(7);
                if (arg.StartsWith("--version=", StringComparison.Ordinal)) Settings.ProductVersion = arg.Substring(10);
            }
            Directory.CreateDirectory(Settings.DataFolder);
            Functions.Init();
            foreach (string arg in args)
                if (arg.StartsWith("--create=", StringComparison.Ordinal))
                {
                    string[] database = arg.Substring(9).Split(new[] { '=' }, 2);
                    if (!File.Exists(Settings.DatabaseFile(database[0]))) new Session(null).RunScript(database[0], File.ReadAllText(database[1]));
                }
            TcpListener listener = new TcpListener(IPAddress.Loopback, Settings.Port);
            listener.Start();
            Console.WriteLine("SQL Server stand-in {0} listening on 127.0.0.1:{1}, databases in {2}", Settings.ServerName, Settings.Port, Path.GetFullPath(Settings.DataFolder));
            while (true)
            {
                TcpClient client = listener.AcceptTcpClient();
                Thread thread = new Thread(() => new Session(client).Run());
                thread.IsBackground = true;
                thread.Start();
            }
        }
    }

    public class Session
    {
        private readonly TcpClient m_client;
        private readonly TdsStream m_tds;
        private string m_database = "master";
        private SqliteConnection m_db;

        public Session(TcpClient client)
        {
            m_client = client;
            if (client != null) m_tds = new TdsStream(client.GetStream());
        }

        /// <summary>Creates a database and runs a script in it, as a client's batch would.</summary>
        public void RunScript(string database, string script)
        {
            CreateDatabase(database);
            Use(database);
            Execute(script, new Dictionary<string, object>(), new TokenWriter(), false);
            m_db.Dispose();
            Console.WriteLine("Created database {0}", database);
        }

        public void Run()
        {
            try
            {
                byte type;
                for (byte[] message = m_tds.ReadMessage(out type); message != null; message = m_tds.ReadMessage(out type))
                {
                    if (type == TdsStream.PreLogin) PreLogin();
                    else if (type == TdsStream.Login7) { if (!Login(message)) break; }
                    else if (type == TdsStream.Batch) Respond(w => Batch(message, w));
                    else if (type == TdsStream.Rpc) Respond(w => Rpc(message, w));
                    else if (type == TdsStream.Attention)
                    {
                        TokenWriter w = new TokenWriter();
                        w.Done(TokenWriter.DoneAttention, 0);
                        m_tds.WriteMessage(0x04, w.ToArray());
                    }
                }
            }
            catch (IOException) { }
            catch (SocketException) { }
            finally
            {
                if (m_db != null) m_db.Dispose();
                m_client.Close();
            }
        }

        private void PreLogin()
        {
            byte[] reply = {
                0x00, 0x00, 0x15, 0x00, 0x06, 0x01, 0x00, 0x1B, 0x00, 0x01, 0x02, 0x00, 0x1C, 0x00, 0x01,
                0x04, 0x00, 0x1D, 0x00, 0x01, 0xFF,
                0x08, 0x00, 0x07, 0xF7, 0x00, 0x00, 0x02, 0x00, 0x00 };
            m_tds.WriteMessage(0x04, reply);
        }

        private static string LoginField(byte[] data, int at)
        {
            int offset = BitConverter.ToUInt16(data, at), length = BitConverter.ToUInt16(data, at + 2);
            return Encoding.Unicode.GetString(data, offset, length * 2);
        }

        private bool Login(byte[] data)
        {
            uint version = BitConverter.ToUInt32(data, 4);
            int packetSize = BitConverter.ToInt32(data, 8);
            bool integrated = (data[25] & 0x80) != 0;
            string user = LoginField(data, 40);
            int passwordOffset = BitConverter.ToUInt16(data, 44), passwordLength = BitConverter.ToUInt16(data, 46);
            byte[] password = new byte[passwordLength * 2];
            for (int i = 0; i < password.Length; i++)
            {
                byte b = (byte)(data[passwordOffset + i] ^ 0xA5);
                password[i] = (byte)((b << 4) | (b >> 4));
            }
            string database = LoginField(data, 68);

            TokenWriter w = new TokenWriter();
            string failure = null;
            int number = 18456;
            // Windows authentication is always refused and only the single configured login is
            // accepted, unlike SQL Server, which can accept integrated logins and many SQL logins.
            if (integrated) failure = "Login failed. The login is from an untrusted domain and cannot be used with Windows authentication.";
            else if (user != Settings.LoginName || Encoding.Unicode.GetString(password) != Settings.LoginPassword) failure = string.Format("Login failed for user '{0}'.", user);
            else if (database.Length > 0 && !Exists(database))
            {
                number = 4060;
                failure = string.Format("Cannot open database \"{0}\" requested by the login. The login failed.", database);
            }
            if (failure != null)
            {
                w.Message(number, 1, 14, failure, Settings.ServerName);
                w.Done(TokenWriter.DoneError, 0);
                m_tds.WriteMessage(0x04, w.ToArray());
                return false;
            }
            if (database.Length > 0) Use(database);
            m_tds.PacketSize = Math.Max(512, Math.Min(packetSize, 32767));
            w.EnvChange(1, m_database, "master");
            w.CollationChange();
            w.LoginAck(version);
            w.EnvChange(4, m_tds.PacketSize.ToString(CultureInfo.InvariantCulture), "4096");
            w.Done(0, 0);
            m_tds.WriteMessage(0x04, w.ToArray());
            return true;
        }

        private static bool Exists(string database)
        {
            return database.Equals("master", StringComparison.OrdinalIgnoreCase) || File.Exists(Settings.DatabaseFile(database));
        }

        private void Use(string database)
        {
            if (!Exists(database))
                throw new ServerError(911, 16, string.Format("Database '{0}' does not exist. Make sure that the name is entered correctly.", database));
            if (m_db != null) m_db.Dispose();
            m_db = null;
            m_database = database;
            if (!database.Equals("master", StringComparison.OrdinalIgnoreCase))
            {
                m_db = new SqliteConnection("Data Source=" + Settings.DatabaseFile(database));
                m_db.Open();
                // Foreign keys are not enforced in these files, unlike SQL Server, which rejects
                // rows that break them.
                using (SqliteCommand pragma = new SqliteCommand("PRAGMA foreign_keys = OFF", m_db)) pragma.ExecuteNonQuery();
            }
        }

        /// <summary>Runs a request, turning a failure into SQL Server's error token.</summary>
        private void Respond(Action<TokenWriter> request)
        {
            TokenWriter w = new TokenWriter();
            try
            {
                request(w);
            }
            catch (ServerError e)
            {
                w.Message(e.Number, 1, e.Severity, e.Message, Settings.ServerName);
                w.Done(TokenWriter.DoneError, 0);
            }
            catch (Exception e)
            {
                w.Message(50000, 1, 16, e.Message, Settings.ServerName);
                w.Done(TokenWriter.DoneError, 0);
            }
            m_tds.WriteMessage(0x04, w.ToArray());
        }

        private void Batch(byte[] message, TokenWriter w)
        {
            TokenReader reader = new TokenReader(message);
            reader.SkipAllHeaders();
            Execute(reader.RestAsText(), new Dictionary<string, object>(), w, false);
            w.Done(0, 0);
        }

        private void Rpc(byte[] message, TokenWriter w)
        {
            TokenReader reader = new TokenReader(message);
            reader.SkipAllHeaders();
            ushort nameLength = reader.UShort();
            string name = nameLength == 0xFFFF ? (reader.UShort() == 10 ? "sp_executesql" : "") : reader.Chars(nameLength);
            reader.UShort();
            List<KeyValuePair<string, object>> arguments = new List<KeyValuePair<string, object>>();
            while (!reader.AtEnd)
            {
                string parameter = reader.Chars(reader.Byte());
                reader.Byte();
                arguments.Add(new KeyValuePair<string, object>(parameter, reader.ParameterValue()));
            }
            Procedure(name, arguments, w);
            w.ReturnStatus(0);
            w.DoneProc(0);
        }

        private void Procedure(string name, List<KeyValuePair<string, object>> arguments, TokenWriter w)
        {
            string bare = Regex.Replace(name.Trim(), @"^(\[?master\]?\s*\.\s*(\[?dbo\]?)?\s*\.|\[?dbo\]?\s*\.)", "", RegexOptions.IgnoreCase).Trim('[', ']').ToLowerInvariant();
            if (bare == "sp_executesql")
            {
                Dictionary<string, object> values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
                for (int i = 2; i < arguments.Count; i++) values[arguments[i].Key] = arguments[i].Value;
                Execute(Convert.ToString(arguments[0].Value), values, w, true);
            }
            else if (bare == "xp_msver")
            {
                ResultSet result = new ResultSet();
                result.Names.AddRange(new[] { "Index", "Name", "Internal_Value", "Character_Value" });
                result.Kinds.AddRange(new[] { ColumnKind.Int, ColumnKind.Text, ColumnKind.Int, ColumnKind.Text });
                result.Rows.Add(new object[] { 1, "ProductName", null, "Microsoft SQL Server" });
                result.Rows.Add(new object[] { 2, "ProductVersion", 524288, Settings.ProductVersion });
                result.Rows.Add(new object[] { 3, "Language", 1033, "English (United States)" });
                w.Result(result);
                w.DoneInProc(TokenWriter.DoneCount, result.Rows.Count);
            }
            else if (bare == "sp_depends")
            {
                // Reports no dependencies for any object, where SQL Server lists the objects it
                // finds.
                w.Message(0, 1, 0, "Object does not reference any object, and no objects reference it.", Settings.ServerName);
                w.DoneInProc(0, 0);
            }
            else
                throw new ServerError(2812, 16, string.Format("Could not find stored procedure '{0}'.", name));
        }

        /// <summary>Runs each statement of a batch, writing its rows or row count.</summary>
        private void Execute(string batch, Dictionary<string, object> parameters, TokenWriter w, bool inProcedure)
        {
            foreach (string statement in Statements(batch))
            {
                string text = Regex.Replace(statement, @"^(\s|--[^\n]*\n?|/\*.*?\*/)+", "", RegexOptions.Singleline).Trim();
                if (text.Length == 0) continue;
                Match m;
                // Among these branches, a SET statement is accepted and has no effect, where SQL
                // Server applies the option to the session.
                if ((m = Regex.Match(text, @"^USE\s+" + NamePattern + @"$", RegexOptions.IgnoreCase)).Success)
                    Use(Unbracket(m.Groups[1].Value));
                else if ((m = Regex.Match(text, @"^CREATE\s+DATABASE\s+" + NamePattern, RegexOptions.IgnoreCase)).Success)
                    CreateDatabase(Unbracket(m.Groups[1].Value));
                else if ((m = Regex.Match(text, @"^DROP\s+DATABASE\s+" + NamePattern, RegexOptions.IgnoreCase)).Success)
                    DropDatabase(Unbracket(m.Groups[1].Value));
                else if (Regex.IsMatch(text, @"^SET\s", RegexOptions.IgnoreCase)) { }
                else if ((m = Regex.Match(text, @"^PRINT\s+'((?:[^']|'')*)'", RegexOptions.IgnoreCase | RegexOptions.Singleline)).Success)
                    w.Message(0, 1, 0, m.Groups[1].Value.Replace("''", "'"), Settings.ServerName);
                else if ((m = Regex.Match(text, @"^(?:EXEC(?:UTE)?\s+)?((?:\[?master\]?\.\.)?\[?(?:xp_msver|sp_depends)\]?)(.*)$", RegexOptions.IgnoreCase | RegexOptions.Singleline)).Success)
                {
                    List<KeyValuePair<string, object>> arguments = new List<KeyValuePair<string, object>>();
                    foreach (Match a in Regex.Matches(m.Groups[2].Value, @"'((?:[^']|'')*)'")) arguments.Add(new KeyValuePair<string, object>("", a.Groups[1].Value));
                    Procedure(m.Groups[1].Value, arguments, w);
                    continue;
                }
                else
                {
                    Query(text, parameters, w, inProcedure);
                    continue;
                }
                if (inProcedure) w.DoneInProc(TokenWriter.DoneMore, 0); else w.Done(TokenWriter.DoneMore, 0);
            }
        }

        private const string NamePattern = @"(\[[^\]]+\]|""[^""]+""|[\w#$]+)";

        private static string Unbracket(string name)
        {
            return name.Trim('[', ']', '"');
        }

        private void CreateDatabase(string name)
        {
            if (Exists(name)) throw new ServerError(1801, 16, string.Format("Database '{0}' already exists. Choose a different database name.", name));
            using (SqliteConnection created = new SqliteConnection("Data Source=" + Settings.DatabaseFile(name))) created.Open();
        }

        private void DropDatabase(string name)
        {
            if (name.Equals("master", StringComparison.OrdinalIgnoreCase) || !Exists(name))
                throw new ServerError(3701, 11, string.Format("Cannot drop the database '{0}', because it does not exist or you do not have permission.", name));
            // Dropping the database in use switches the session to master first, where SQL Server
            // refuses because the database is in use.
            if (m_database.Equals(name, StringComparison.OrdinalIgnoreCase)) Use("master");
            SqliteConnection.ClearAllPools();
            File.Delete(Settings.DatabaseFile(name));
        }

        /// <summary>Splits a batch on the semicolons that stand outside quotes, brackets and comments.</summary>
        private static List<string> Statements(string batch)
        {
            List<string> statements = new List<string>();
            StringBuilder current = new StringBuilder();
            for (int i = 0; i < batch.Length; i++)
            {
                char c = batch[i];
                if (c == '\'' || c == '"' || c == '[')
                {
                    char close = c == '[' ? ']' : c;
                    int end = batch.IndexOf(close, i + 1);
                    while (end >= 0 && close != ']' && end + 1 < batch.Length && batch[end + 1] == close) end = batch.IndexOf(close, end + 2);
                    if (end < 0) end = batch.Length - 1;
                    current.Append(batch, i, end - i + 1);
                    i = end;
                }
                else if (c == '-' && i + 1 < batch.Length && batch[i + 1] == '-')
                {
                    int end = batch.IndexOf('\n', i);
                    if (end < 0) end = batch.Length - 1;
                    current.Append(batch, i, end - i + 1);
                    i = end;
                }
                else if (c == '/' && i + 1 < batch.Length && batch[i + 1] == '*')
                {
                    int end = batch.IndexOf("*/", i + 2, StringComparison.Ordinal);
                    end = end < 0 ? batch.Length - 1 : end + 1;
                    current.Append(batch, i, end - i + 1);
                    i = end;
                }
                else if (c == ';') { statements.Add(current.ToString()); current.Length = 0; }
                else current.Append(c);
            }
            statements.Add(current.ToString());
            return statements;
        }

        private void Query(string text, Dictionary<string, object> parameters, TokenWriter w, bool inProcedure)
        {
            string sql = Translate(text);
            if (m_db == null)
            {
                m_db = new SqliteConnection("Data Source=:memory:");
                m_db.Open();
            }
            Functions.Current = this;
            if (Regex.IsMatch(sql, @"\bsys(objects|columns|types|foreignkeys|databases)\b", RegexOptions.IgnoreCase)) RefreshCatalog();
            sql = FillIdentity(sql);
            try
            {
                using (SqliteCommand command = new SqliteCommand(sql, m_db))
                {
                    foreach (Match p in Regex.Matches(sql, @"@\w+"))
                    {
                        object value;
                        if (command.Parameters.Contains(p.Value) || !parameters.TryGetValue(p.Value, out value)) continue;
                        if (value is DateTime) value = ((DateTime)value).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture);
                        command.Parameters.AddWithValue(p.Value, value);
                    }
                    using (SqliteDataReader reader = command.ExecuteReader())
                    {
                        if (reader.FieldCount > 0)
                        {
                            ResultSet result = Read(reader);
                            w.Result(result);
                            Done(w, inProcedure, TokenWriter.DoneMore | TokenWriter.DoneCount, result.Rows.Count);
                        }
                        else
                        {
                            reader.Close();
                            bool changes = Regex.IsMatch(sql, @"^\s*(INSERT|UPDATE|DELETE)\b", RegexOptions.IgnoreCase);
                            using (SqliteCommand count = new SqliteCommand("SELECT changes()", m_db))
                                Done(w, inProcedure, changes ? (ushort)(TokenWriter.DoneMore | TokenWriter.DoneCount) : TokenWriter.DoneMore, changes ? Convert.ToInt64(count.ExecuteScalar()) : 0, 0xC3);
                        }
                    }
                }
            }
            catch (SqliteException e)
            {
                throw Translate(e);
            }
        }

        /// <summary>
        /// An INSERT ... VALUES that leaves out a table's IDENTITY column gets the next value of it,
        /// as SQL Server gives one (SQLite numbers only INTEGER PRIMARY KEY columns itself).
        /// </summary>
        private string FillIdentity(string sql)
        {
            Match m = Regex.Match(sql, @"^\s*INSERT\s+INTO\s+" + NamePattern + @"\s*\(([^)]*)\)\s*VALUES\s*\(", RegexOptions.IgnoreCase);
            if (!m.Success || m_database.Equals("master", StringComparison.OrdinalIgnoreCase)) return sql;
            string table = Unbracket(m.Groups[1].Value);
            CatalogObject o = Catalog.Read(m_db).Find(x => x.Kind == "table" && x.Name.Equals(table, StringComparison.OrdinalIgnoreCase));
            CatalogColumn identity = o == null ? null : o.Columns.Find(c => c.Identity);
            if (identity == null) return sql;
            foreach (string column in Catalog.SplitTopLevel(m.Groups[2].Value))
                if (Unbracket(column.Trim()).Equals(identity.Name, StringComparison.OrdinalIgnoreCase)) return sql;
            string next = string.Format("(SELECT IFNULL(MAX([{0}]), {1}) + {2} FROM [{3}])", identity.Name, identity.Seed - identity.Increment, identity.Increment, o.Name);
            return sql.Substring(0, m.Groups[2].Index) + "[" + identity.Name + "], " + m.Groups[2].Value + ") VALUES (" + next + ", " + sql.Substring(m.Index + m.Length);
        }

        private static void Done(TokenWriter w, bool inProcedure, ushort status, long count, ushort command = 0xC1)
        {
            if (inProcedure) w.DoneInProc(status, count, command); else w.Done(status, count, command);
        }

        /// <summary>The rows of a result, each column typed by its declared type or, failing that, by its values.</summary>
        private static ResultSet Read(SqliteDataReader reader)
        {
            ResultSet result = new ResultSet();
            for (int i = 0; i < reader.FieldCount; i++)
            {
                string name = reader.GetName(i);
                result.Names.Add(name.StartsWith("COUNT(", StringComparison.OrdinalIgnoreCase) || name.StartsWith("SUM(", StringComparison.OrdinalIgnoreCase) ? "" : name);
                string declared = reader.GetDataTypeName(i) ?? "";
                result.Kinds.Add(KindOf(Regex.Match(declared.ToLowerInvariant(), @"^\s*(\w*)").Groups[1].Value));
            }
            while (reader.Read())
            {
                object[] row = new object[reader.FieldCount];
                for (int i = 0; i < row.Length; i++)
                {
                    try { row[i] = reader.GetValue(i); }
                    catch (FormatException) { row[i] = reader.GetString(i); }
                }
                result.Rows.Add(row);
            }
            for (int i = 0; i < result.Kinds.Count; i++)
            {
                if (result.Kinds[i] != ColumnKind.Text || !IsUntyped(reader.GetDataTypeName(i))) continue;
                ColumnKind kind = ColumnKind.Text;
                bool first = true;
                foreach (object[] row in result.Rows)
                {
                    object v = row[i];
                    if (v == null || v is DBNull) continue;
                    ColumnKind k = v is long || v is int ? (Convert.ToInt64(v) >= int.MinValue && Convert.ToInt64(v) <= int.MaxValue ? ColumnKind.Int : ColumnKind.BigInt)
                        : v is double || v is float || v is decimal ? ColumnKind.Float : v is byte[] ? ColumnKind.Binary : v is DateTime ? ColumnKind.DateTime : v is bool ? ColumnKind.Bit : ColumnKind.Text;
                    if (first) { kind = k; first = false; }
                    else if (kind != k) kind = (kind == ColumnKind.Int && k == ColumnKind.BigInt) || (kind == ColumnKind.BigInt && k == ColumnKind.Int) ? ColumnKind.BigInt : ColumnKind.Text;
                }
                result.Kinds[i] = kind;
            }
            return result;
        }

        private static bool IsUntyped(string declared)
        {
            string d = (declared ?? "").ToLowerInvariant();
            return d == "" || d == "integer" || d == "numeric" || d == "real" || d == "blob";
        }

        private static ColumnKind KindOf(string type)
        {
            switch (type)
            {
                case "bit": case "boolean": return ColumnKind.Bit;
                case "int": case "smallint": case "tinyint": return ColumnKind.Int;
                case "bigint": return ColumnKind.BigInt;
                case "float": case "real": case "money": case "smallmoney": case "decimal": case "numeric": return ColumnKind.Float;
                case "datetime": case "smalldatetime": case "date": return ColumnKind.DateTime;
                case "image": case "varbinary": case "binary": case "timestamp": return ColumnKind.Binary;
                default: return ColumnKind.Text;
            }
        }

        /// <summary>SQLite's failure in SQL Server's words.</summary>
        private static ServerError Translate(SqliteException e)
        {
            string message = e.Message;
            Match m;
            if ((m = Regex.Match(message, @"no such table: (?:\w+\.)?(\S+)")).Success)
                return new ServerError(208, 16, string.Format("Invalid object name '{0}'.", m.Groups[1].Value));
            if ((m = Regex.Match(message, @"no such column: (?:[^.\s]+\.)?(\S+)")).Success)
                return new ServerError(207, 16, string.Format("Invalid column name '{0}'.", m.Groups[1].Value));
            if ((m = Regex.Match(message, @"(?:table|view) (\S+) already exists")).Success)
                return new ServerError(2714, 16, string.Format("There is already an object named '{0}' in the database.", m.Groups[1].Value));
            if ((m = Regex.Match(message, @"NOT NULL constraint failed: (\w+)\.(\w+)")).Success)
                return new ServerError(515, 16, string.Format("Cannot insert the value NULL into column '{0}', table '{1}'; column does not allow nulls. INSERT fails.", m.Groups[2].Value, m.Groups[1].Value));
            // Every UNIQUE failure is reported as a primary key violation whose text names no
            // constraint or object, unlike SQL Server's message.
            if (message.Contains("UNIQUE constraint failed"))
                return new ServerError(2627, 14, "Violation of PRIMARY KEY constraint. Cannot insert duplicate key in object.");
            if ((m = Regex.Match(message, @"near ""([^""]*)"": syntax error")).Success)
                return new ServerError(102, 15, string.Format("Incorrect syntax near '{0}'.", m.Groups[1].Value));
            if ((m = Regex.Match(message, @"no such function: (\w+)")).Success)
                return new ServerError(195, 15, string.Format("'{0}' is not a recognized built-in function name.", m.Groups[1].Value));
            return new ServerError(50000, 16, message);
        }

        /// <summary>T-SQL as SQLite takes it; string literals are left as they are.</summary>
        public static string Translate(string sql)
        {
            StringBuilder result = new StringBuilder();
            foreach (Match part in Regex.Matches(sql, @"'(?:[^']|'')*'|[^']+"))
            {
                string text = part.Value;
                if (text.StartsWith("'", StringComparison.Ordinal)) { result.Append(text); continue; }
                text = Regex.Replace(text, @"\bN$", "");
                text = Regex.Replace(text, @"(?:\[master\]|\bmaster)\s*\.\s*(?:\[dbo\]|dbo)?\s*\.\s*", "", RegexOptions.IgnoreCase);
                text = Regex.Replace(text, @"(?:\[dbo\]|\bdbo)\s*\.\s*(?=[\[\w""])", "", RegexOptions.IgnoreCase);
                text = Regex.Replace(text, @"@@SERVERNAME\b", "'" + Settings.ServerName + "'", RegexOptions.IgnoreCase);
                text = Regex.Replace(text, @"@@VERSION\b", "'Microsoft SQL Server " + Settings.Release + " - " + Settings.ProductVersion + "'", RegexOptions.IgnoreCase);
                // @@TRANCOUNT is always 0 here, even after BEGIN TRANSACTION, unlike SQL Server,
                // which counts open transactions.
                text = Regex.Replace(text, @"@@TRANCOUNT\b", "0", RegexOptions.IgnoreCase);
                text = Regex.Replace(text, @"\bAS\s+(?:small)?datetime\s*\)", "AS TEXT)", RegexOptions.IgnoreCase);
                text = Regex.Replace(text, @"\bISNULL\s*\(", "IFNULL(", RegexOptions.IgnoreCase);
                // SQLite's LENGTH counts trailing spaces, which SQL Server's LEN leaves out, so
                // results can differ for padded text.
                text = Regex.Replace(text, @"\bLEN\s*\(", "LENGTH(", RegexOptions.IgnoreCase);
                text = Regex.Replace(text, @"\bGETDATE\s*\(\s*\)", "datetime('now','localtime')", RegexOptions.IgnoreCase);
                text = Regex.Replace(text, @"^\s*BEGIN\s+TRAN(SACTION)?\b", "BEGIN TRANSACTION", RegexOptions.IgnoreCase);
                result.Append(text);
            }
            string translated = result.ToString();
            Match top = Regex.Match(translated, @"^\s*SELECT\s+(DISTINCT\s+)?TOP\s+(\d+)\s+", RegexOptions.IgnoreCase);
            if (top.Success) translated = "SELECT " + top.Groups[1].Value + translated.Substring(top.Length) + " LIMIT " + top.Groups[2].Value;
            return translated;
        }

        public string DatabaseName { get { return m_database; } }

        public List<CatalogObject> Objects = new List<CatalogObject>();

        /// <summary>Fills this connection's catalog tables from what the database holds now.</summary>
        private void RefreshCatalog()
        {
            Objects = m_database.Equals("master", StringComparison.OrdinalIgnoreCase) ? new List<CatalogObject>() : Catalog.Read(m_db);
            StringBuilder sql = new StringBuilder(
                "CREATE TEMP TABLE IF NOT EXISTS sysobjects (id INTEGER, name TEXT, xtype TEXT, type TEXT, uid INTEGER, status INTEGER, parent_obj INTEGER, crdate DATETIME);" +
                "CREATE TEMP TABLE IF NOT EXISTS syscolumns (id INTEGER, colid INTEGER, colorder INTEGER, name TEXT, xtype INTEGER, xusertype INTEGER, length INTEGER, prec INTEGER, scale INTEGER, isnullable INTEGER);" +
                "CREATE TEMP TABLE IF NOT EXISTS systypes (name TEXT, xtype INTEGER, xusertype INTEGER, variable INTEGER, length INTEGER);" +
                "CREATE TEMP TABLE IF NOT EXISTS sysforeignkeys (constid INTEGER, fkeyid INTEGER, rkeyid INTEGER, fkey INTEGER, rkey INTEGER, keyno INTEGER);" +
                "CREATE TEMP TABLE IF NOT EXISTS sysdatabases (dbid INTEGER, name TEXT, cmptlevel INTEGER, crdate DATETIME);" +
                "DELETE FROM temp.sysobjects; DELETE FROM temp.syscolumns; DELETE FROM temp.systypes; DELETE FROM temp.sysforeignkeys; DELETE FROM temp.sysdatabases;");
            using (SqliteCommand command = new SqliteCommand(sql.ToString(), m_db)) command.ExecuteNonQuery();
            using (SqliteTransaction transaction = m_db.BeginTransaction())
            {
                foreach (CatalogObject o in Objects)
                {
                    string xtype = o.Kind == "table" ? "U" : o.Kind == "view" ? "V" : "TR";
                    CatalogObject parent = Objects.Find(p => p.Kind == "table" && p.Name.Equals(o.ParentTable, StringComparison.OrdinalIgnoreCase));
                    Insert("sysobjects", o.Id, o.Name, xtype, xtype, 1, 1, o.Kind == "trigger" && parent != null ? parent.Id : 0, "2000-01-01 00:00:00");
                    foreach (CatalogColumn c in o.Columns)
                    {
                        int x = CatalogColumn.XType(c.TypeName);
                        Insert("syscolumns", o.Id, c.Ordinal, c.Ordinal, c.Name, x, x, c.Length, c.Precision, c.Scale, c.Nullable ? 1 : 0);
                    }
                    foreach (CatalogForeignKey k in o.ForeignKeys)
                    {
                        CatalogObject referenced = Objects.Find(p => p.Name.Equals(k.RefTable, StringComparison.OrdinalIgnoreCase));
                        Insert("sysobjects", k.Id, k.Name, "F", "F", 1, 1, o.Id, "2000-01-01 00:00:00");
                        for (int i = 0; i < k.Columns.Count && referenced != null; i++)
                        {
                            CatalogColumn from = o.Column(k.Columns[i]), to = referenced.Column(k.RefColumns[i]);
                            Insert("sysforeignkeys", k.Id, o.Id, referenced.Id, from == null ? 0 : from.Ordinal, to == null ? 0 : to.Ordinal, i + 1);
                        }
                    }
                }
                foreach (string type in new[] { "image", "text", "uniqueidentifier", "tinyint", "smallint", "int", "smalldatetime", "real", "money", "datetime", "float", "sql_variant", "ntext", "bit", "decimal", "numeric", "smallmoney", "bigint", "varbinary", "varchar", "binary", "char", "timestamp", "nvarchar", "nchar" })
                {
                    int x = CatalogColumn.XType(type);
                    Insert("systypes", type, x, x, CatalogColumn.IsVariable(type) ? 1 : 0, CatalogColumn.FixedLength(type));
                }
                Insert("sysdatabases", 1, "master", Settings.CompatibilityLevel, "2000-01-01 00:00:00");
                int id = 5;
                foreach (string file in Directory.GetFiles(Settings.DataFolder, "*.db"))
                    Insert("sysdatabases", id++, Path.GetFileNameWithoutExtension(file), Settings.CompatibilityLevel, File.GetCreationTime(file).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture));
                transaction.Commit();
            }
        }

        private void Insert(string table, params object[] values)
        {
            StringBuilder sql = new StringBuilder("INSERT INTO temp." + table + " VALUES (");
            using (SqliteCommand command = new SqliteCommand(m_db))
            {
                for (int i = 0; i < values.Length; i++)
                {
                    sql.Append(i == 0 ? "@v0" : ", @v" + i);
                    command.Parameters.AddWithValue("@v" + i, values[i]);
                }
                command.CommandText = sql.Append(")").ToString();
                command.ExecuteNonQuery();
            }
        }
    }
}
