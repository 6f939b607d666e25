/*
 * Stand-in for Microsoft SQL Server: what a database holds, read from its SQLite file. Tables,
 * views and triggers from sqlite_master; columns with the declared SQL Server type kept as
 * written (nvarchar(40), int IDENTITY(1,1), uniqueidentifier ROWGUIDCOL); keys, indexes, checks
 * and defaults with the constraint names the CREATE TABLE text gives them. The catalog views of
 * the server and the SQL-DMO stand-in both read it.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace SqlServerStandIn
{
    public class CatalogColumn
    {
        public string Name, TypeName, Default, DefaultName;
        public int Ordinal, Length, Precision, Scale, Seed, Increment;
        public bool Nullable, Identity, RowGuid, InPrimaryKey;

        /// <summary>SQL Server's type number (syscolumns.xtype) of a base type name.</summary>
        public static int XType(string type)
        {
            switch (type)
            {
                case "image": return 34; case "text": return 35; case "uniqueidentifier": return 36;
                case "tinyint": return 48; case "smallint": return 52; case "int": return 56;
                case "smalldatetime": return 58; case "real": return 59; case "money": return 60;
                case "datetime": return 61; case "float": return 62; case "sql_variant": return 98;
                case "ntext": return 99; case "bit": return 104; case "decimal": return 106;
                case "numeric": return 108; case "smallmoney": return 122; case "bigint": return 127;
                case "varbinary": return 165; case "varchar": return 167; case "binary": return 173;
                case "char": return 175; case "timestamp": return 189; case "nvarchar": return 231;
                // Every unknown name falls back to 231 here, so types such as date, time or xml
                // report nvarchar's number, whereas SQL Server gives each of those types its own
                // xtype.
                case "nchar": return 239; default: return 231;
            }
        }

        public static bool IsVariable(string type)
        {
            return type == "varchar" || type == "nvarchar" || type == "varbinary" || type == "text" || type == "ntext" || type == "image" || type == "sql_variant";
        }

        /// <summary>The bytes a value of the type takes, or at most takes.</summary>
        public static int FixedLength(string type)
        {
            switch (type)
            {
                case "tinyint": case "bit": return 1;
                case "smallint": return 2;
                case "int": case "real": case "smalldatetime": case "smallmoney": return 4;
                case "bigint": case "datetime": case "float": case "money": case "timestamp": return 8;
                case "uniqueidentifier": case "text": case "ntext": case "image": return 16;
                // Always 9 in this stub, whereas SQL Server stores decimal and numeric in 5, 9, 13
                // or 17 bytes depending on the precision.
                case "decimal": case "numeric": return 9;
                default: return 0;
            }
        }
    }

    public class CatalogForeignKey
    {
        public string Name, Table, RefTable;
        public List<string> Columns = new List<string>(), RefColumns = new List<string>();
        public bool OnUpdateCascade, OnDeleteCascade;
        public int Id;
    }

    public class CatalogIndex
    {
        public string Name;
        public List<string> Columns = new List<string>();
        public List<bool> Descending = new List<bool>();
        public bool Unique, PrimaryKey, UniqueConstraint;
    }

    public class CatalogCheck { public string Name, Text; }

    public class CatalogObject
    {
        public string Name, Kind, Sql, ParentTable;
        public int Id;
        public List<CatalogColumn> Columns = new List<CatalogColumn>();
        public List<CatalogForeignKey> ForeignKeys = new List<CatalogForeignKey>();
        public List<CatalogIndex> Indexes = new List<CatalogIndex>();
        public List<CatalogCheck> Checks = new List<CatalogCheck>();

        public CatalogColumn Column(string name)
        {
            return Columns.Find(c => string.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase));
        }
    }

    public static class Catalog
    {
        private const string Name = @"(?:\[([^\]]+)\]|""([^""]+)""|(\w+))";

        private static string Unquote(Match m, int first)
        {
            for (int i = first; i < first + 3; i++) if (m.Groups[i].Success) return m.Groups[i].Value;
            return null;
        }

        public static List<CatalogObject> Read(SqliteConnection connection)
        {
            List<CatalogObject> objects = new List<CatalogObject>();
            // Only tables, views and triggers are read, so stored procedures and functions, which
            // SQL Server's catalog also lists, never appear.
            using (SqliteCommand command = new SqliteCommand("SELECT rowid, name, type, tbl_name, sql FROM sqlite_master WHERE type IN ('table','view','trigger') AND name NOT LIKE 'sqlite_%' ORDER BY rowid", connection))
            using (SqliteDataReader reader = command.ExecuteReader())
                while (reader.Read())
                    objects.Add(new CatalogObject { Id = reader.GetInt32(0), Name = reader.GetString(1), Kind = reader.GetString(2), ParentTable = reader.GetString(3), Sql = reader.IsDBNull(4) ? "" : reader.GetString(4) });
            foreach (CatalogObject o in objects)
            {
                if (o.Kind == "trigger") continue;
                ReadColumns(connection, o);
                if (o.Kind != "table") continue;
                ReadForeignKeys(connection, o);
                ReadIndexes(connection, o);
                ReadConstraintNames(o);
            }
            return objects;
        }

        private static void ReadColumns(SqliteConnection connection, CatalogObject o)
        {
            using (SqliteCommand command = new SqliteCommand("SELECT cid, name, type, \"notnull\", dflt_value, pk FROM pragma_table_info(@t)", connection))
            {
                command.Parameters.AddWithValue("@t", o.Name);
                using (SqliteDataReader reader = command.ExecuteReader())
                    while (reader.Read())
                    {
                        CatalogColumn c = new CatalogColumn { Ordinal = reader.GetInt32(0) + 1, Name = reader.GetString(1), Nullable = !Convert.ToBoolean(reader.GetValue(3)), InPrimaryKey = Convert.ToInt32(reader.GetValue(5)) > 0 };
                        c.Default = reader.IsDBNull(4) ? null : reader.GetString(4);
                        Describe(c, reader.IsDBNull(2) ? "" : reader.GetString(2));
                        if (c.InPrimaryKey) c.Nullable = false;
                        o.Columns.Add(c);
                    }
            }
        }

        /// <summary>Reads the declared type text: base type, length, precision, identity, rowguid.</summary>
        private static void Describe(CatalogColumn c, string declared)
        {
            Match m = Regex.Match(declared, @"^\s*(\w+)\s*(?:\(\s*(\w+)\s*(?:,\s*(\d+)\s*)?\))?", RegexOptions.IgnoreCase);
            c.TypeName = m.Success && m.Groups[1].Value.Length > 0 ? m.Groups[1].Value.ToLowerInvariant() : "sql_variant";
            if (c.TypeName == "integer") c.TypeName = "int";
            int size;
            bool sized = m.Groups[2].Success && int.TryParse(m.Groups[2].Value, out size);
            size = sized ? int.Parse(m.Groups[2].Value) : 0;
            if (c.TypeName == "decimal" || c.TypeName == "numeric")
            {
                c.Precision = sized ? size : 18;
                c.Scale = m.Groups[3].Success ? int.Parse(m.Groups[3].Value) : 0;
                c.Length = CatalogColumn.FixedLength(c.TypeName);
            }
            else if (c.TypeName == "varchar" || c.TypeName == "char" || c.TypeName == "varbinary" || c.TypeName == "binary")
                c.Length = c.Precision = sized ? size : (m.Groups[2].Value.ToLowerInvariant() == "max" ? -1 : 1);
            else if (c.TypeName == "nvarchar" || c.TypeName == "nchar")
            {
                c.Precision = sized ? size : (m.Groups[2].Value.ToLowerInvariant() == "max" ? -1 : 1);
                c.Length = c.Precision < 0 ? -1 : c.Precision * 2;
            }
            else
            {
                c.Length = CatalogColumn.FixedLength(c.TypeName);
                c.Precision = c.TypeName == "int" ? 10 : c.TypeName == "smallint" ? 5 : c.TypeName == "tinyint" ? 3 : c.TypeName == "bigint" ? 19 : 0;
            }
            Match identity = Regex.Match(declared, @"\bIDENTITY\s*(?:\(\s*(-?\d+)\s*,\s*(-?\d+)\s*\))?", RegexOptions.IgnoreCase);
            if (identity.Success)
            {
                c.Identity = true;
                c.Seed = identity.Groups[1].Success ? int.Parse(identity.Groups[1].Value) : 1;
                c.Increment = identity.Groups[2].Success ? int.Parse(identity.Groups[2].Value) : 1;
            }
            c.RowGuid = Regex.IsMatch(declared, @"\bROWGUIDCOL\b", RegexOptions.IgnoreCase);
        }

        private static void ReadForeignKeys(SqliteConnection connection, CatalogObject o)
        {
            Dictionary<int, CatalogForeignKey> keys = new Dictionary<int, CatalogForeignKey>();
            using (SqliteCommand command = new SqliteCommand("SELECT id, seq, \"table\", \"from\", \"to\", on_update, on_delete FROM pragma_foreign_key_list(@t) ORDER BY id, seq", connection))
            {
                command.Parameters.AddWithValue("@t", o.Name);
                using (SqliteDataReader reader = command.ExecuteReader())
                    while (reader.Read())
                    {
                        int id = reader.GetInt32(0);
                        CatalogForeignKey key;
                        if (!keys.TryGetValue(id, out key))
                        {
                            key = new CatalogForeignKey { Id = o.Id * 100 + id + 1, Table = o.Name, RefTable = reader.GetString(2), OnUpdateCascade = reader.GetString(5) == "CASCADE", OnDeleteCascade = reader.GetString(6) == "CASCADE" };
                            keys.Add(id, key);
                        }
                        key.Columns.Add(reader.GetString(3));
                        key.RefColumns.Add(reader.IsDBNull(4) ? reader.GetString(3) : reader.GetString(4));
                    }
            }
            o.ForeignKeys.AddRange(keys.Values);
        }

        private static void ReadIndexes(SqliteConnection connection, CatalogObject o)
        {
            List<CatalogIndex> indexes = new List<CatalogIndex>();
            using (SqliteCommand command = new SqliteCommand("SELECT name, \"unique\", origin FROM pragma_index_list(@t) ORDER BY seq DESC", connection))
            {
                command.Parameters.AddWithValue("@t", o.Name);
                using (SqliteDataReader reader = command.ExecuteReader())
                    while (reader.Read())
                        indexes.Add(new CatalogIndex { Name = reader.GetString(0), Unique = Convert.ToBoolean(reader.GetValue(1)), PrimaryKey = reader.GetString(2) == "pk", UniqueConstraint = reader.GetString(2) == "u" });
            }
            foreach (CatalogIndex index in indexes)
                using (SqliteCommand command = new SqliteCommand("SELECT name, \"desc\" FROM pragma_index_xinfo(@i) WHERE key = 1 ORDER BY seqno", connection))
                {
                    command.Parameters.AddWithValue("@i", index.Name);
                    using (SqliteDataReader reader = command.ExecuteReader())
                        while (reader.Read())
                        {
                            index.Columns.Add(reader.GetString(0));
                            index.Descending.Add(Convert.ToBoolean(reader.GetValue(1)));
                        }
                }
            if (!indexes.Exists(i => i.PrimaryKey) && o.Columns.Exists(c => c.InPrimaryKey))
            {
                CatalogIndex key = new CatalogIndex { Unique = true, PrimaryKey = true };
                foreach (CatalogColumn c in o.Columns) if (c.InPrimaryKey) { key.Columns.Add(c.Name); key.Descending.Add(false); }
                indexes.Insert(0, key);
            }
            o.Indexes.AddRange(indexes);
        }

        /// <summary>
        /// Gives the keys, checks and defaults the names that the CREATE TABLE text declares
        /// (CONSTRAINT name ...), and SQL Server's style of name where it declares none.
        /// </summary>
        private static void ReadConstraintNames(CatalogObject o)
        {
            // Names made up here are plain and predictable, such as PK_Orders, DF_Orders_Qty or
            // FK_Orders_Customers, unlike SQL Server, which adds double underscores and a
            // generated hex suffix to the names it makes up.
            string body = Body(o.Sql);
            List<string> fkNames = new List<string>();
            int checks = 0;
            foreach (string element in SplitTopLevel(body))
            {
                string columnName = null;
                Match first = Regex.Match(element, @"^\s*" + Name);
                if (first.Success && !Regex.IsMatch(element, @"^\s*(CONSTRAINT|PRIMARY|FOREIGN|UNIQUE|CHECK)\b", RegexOptions.IgnoreCase)) columnName = Unquote(first, 1);
                foreach (Match m in Regex.Matches(element, @"(?:\bCONSTRAINT\s+" + Name + @"\s+)?\b(PRIMARY\s+KEY|FOREIGN\s+KEY|REFERENCES|UNIQUE|CHECK|DEFAULT)\b", RegexOptions.IgnoreCase))
                {
                    string name = Unquote(m, 1);
                    string kind = Regex.Replace(m.Groups[4].Value.ToUpperInvariant(), @"\s+", " ");
                    if (kind == "PRIMARY KEY")
                    {
                        CatalogIndex key = o.Indexes.Find(i => i.PrimaryKey);
                        if (key != null) key.Name = name ?? "PK_" + o.Name;
                    }
                    else if (kind == "FOREIGN KEY" || (kind == "REFERENCES" && columnName != null))
                    {
                        if (kind == "REFERENCES" && element.Substring(0, m.Index).IndexOf("FOREIGN", StringComparison.OrdinalIgnoreCase) >= 0) continue;
                        fkNames.Add(name);
                    }
                    else if (kind == "CHECK")
                    {
                        checks++;
                        o.Checks.Add(new CatalogCheck { Name = name ?? string.Format("CK_{0}_{1}", o.Name, columnName ?? checks.ToString(CultureInfo.InvariantCulture)), Text = Parenthesized(element, m.Index + m.Length) });
                    }
                    else if (kind == "DEFAULT" && columnName != null)
                    {
                        CatalogColumn c = o.Column(columnName);
                        if (c != null) c.DefaultName = name ?? string.Format("DF_{0}_{1}", o.Name, c.Name);
                    }
                    else if (kind == "UNIQUE" && name != null)
                    {
                        CatalogIndex unique = o.Indexes.Find(i => i.UniqueConstraint && i.Name.StartsWith("sqlite_autoindex_", StringComparison.Ordinal));
                        if (unique != null) unique.Name = name;
                    }
                }
            }
            // pragma_foreign_key_list numbers the keys from the last declared to the first.
            List<CatalogForeignKey> keys = new List<CatalogForeignKey>(o.ForeignKeys);
            keys.Sort((a, b) => b.Id.CompareTo(a.Id));
            for (int i = 0; i < keys.Count; i++)
                keys[i].Name = (i < fkNames.Count ? fkNames[i] : null) ?? string.Format("FK_{0}_{1}", o.Name, keys[i].RefTable);
            foreach (CatalogIndex index in o.Indexes)
                if (index.Name.StartsWith("sqlite_autoindex_", StringComparison.Ordinal)) index.Name = "UQ_" + o.Name + "_" + string.Join("_", index.Columns.ToArray());
        }

        private static string Body(string sql)
        {
            int open = sql.IndexOf('('), close = sql.LastIndexOf(')');
            return open >= 0 && close > open ? sql.Substring(open + 1, close - open - 1) : "";
        }

        private static string Parenthesized(string text, int from)
        {
            int open = text.IndexOf('(', from);
            if (open < 0) return "";
            int depth = 0;
            for (int i = open; i < text.Length; i++)
            {
                if (text[i] == '(') depth++;
                else if (text[i] == ')' && --depth == 0) return text.Substring(open, i - open + 1);
            }
            return text.Substring(open);
        }

        /// <summary>Splits on the commas that stand outside parentheses and quotes.</summary>
        public static List<string> SplitTopLevel(string text)
        {
            List<string> parts = new List<string>();
            int depth = 0, start = 0;
            char quote = '\0';
            for (int i = 0; i < text.Length; i++)
            {
                char c = text[i];
                if (quote != '\0') { if (c == quote) quote = '\0'; continue; }
                if (c == '\'' || c == '"') quote = c;
                else if (c == '[') quote = ']';
                else if (c == '(') depth++;
                else if (c == ')') depth--;
                else if (c == ',' && depth == 0) { parts.Add(text.Substring(start, i - start)); start = i + 1; }
            }
            parts.Add(text.Substring(start));
            return parts;
        }
    }
}
