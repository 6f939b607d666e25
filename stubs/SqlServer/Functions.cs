/*
 * Stand-in for Microsoft SQL Server: the T-SQL functions that the program's queries call, as
 * SQLite functions. They answer for the session whose statement is running on this thread.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace SqlServerStandIn
{
    /// <summary>
    /// Supplies T-SQL built-in functions to SQLite by registering each nested SqliteFunction
    /// subclass. The functions read catalog data from the Session held in the thread-static Current
    /// field.
    /// </summary>
    public static class Functions
    {
        [ThreadStatic] public static Session Current;

        /// <summary>Registers the functions; connections opened afterwards have them.</summary>
        public static void Init()
        {
            foreach (Type type in typeof(Functions).GetNestedTypes())
                if (typeof(SqliteFunction).IsAssignableFrom(type)) SqliteFunction.RegisterFunction(type);
        }

        private static CatalogObject Find(object id)
        {
            if (id == null || id is DBNull || Current == null) return null;
            long value = Convert.ToInt64(id);
            return Current.Objects.Find(o => o.Id == value);
        }

        private static CatalogForeignKey FindKey(object id)
        {
            if (id == null || id is DBNull || Current == null) return null;
            long value = Convert.ToInt64(id);
            foreach (CatalogObject o in Current.Objects)
            {
                CatalogForeignKey key = o.ForeignKeys.Find(k => k.Id == value);
                if (key != null) return key;
            }
            return null;
        }

        [SqliteFunction(Name = "USER_NAME", Arguments = -1, FuncType = FunctionType.Scalar)]
        public class UserName : SqliteFunction
        {
            /// <summary>
            /// Gives dbo for any argument or none, unlike SQL Server, where USER_NAME returns the
            /// current user or the user with the given id.
            /// </summary>
            public override object Invoke(object[] args) { return "dbo"; }
        }

        [SqliteFunction(Name = "DB_NAME", Arguments = -1, FuncType = FunctionType.Scalar)]
        public class DbName : SqliteFunction
        {
            /// <summary>
            /// Ignores any id argument and names the current database, unlike SQL Server, where
            /// DB_NAME(id) names the database with that id.
            /// </summary>
            public override object Invoke(object[] args) { return Current == null ? "master" : Current.DatabaseName; }
        }

        [SqliteFunction(Name = "OBJECT_NAME", Arguments = 1, FuncType = FunctionType.Scalar)]
        public class ObjectName : SqliteFunction
        {
            public override object Invoke(object[] args)
            {
                CatalogObject o = Find(args[0]);
                if (o != null) return o.Name;
                CatalogForeignKey key = FindKey(args[0]);
                return key == null ? (object)DBNull.Value : key.Name;
            }
        }

        [SqliteFunction(Name = "COL_NAME", Arguments = 2, FuncType = FunctionType.Scalar)]
        public class ColName : SqliteFunction
        {
            public override object Invoke(object[] args)
            {
                CatalogObject o = Find(args[0]);
                if (o == null || args[1] is DBNull) return DBNull.Value;
                CatalogColumn c = o.Columns.Find(x => x.Ordinal == Convert.ToInt32(args[1]));
                return c == null ? (object)DBNull.Value : c.Name;
            }
        }

        [SqliteFunction(Name = "OBJECTPROPERTY", Arguments = 2, FuncType = FunctionType.Scalar)]
        public class ObjectProperty : SqliteFunction
        {
            public override object Invoke(object[] args)
            {
                string property = Convert.ToString(args[1]);
                CatalogForeignKey key = FindKey(args[0]);
                if (property.Equals("CnstIsUpdateCascade", StringComparison.OrdinalIgnoreCase)) return key == null ? (object)DBNull.Value : (key.OnUpdateCascade ? 1 : 0);
                if (property.Equals("CnstIsDeleteCascade", StringComparison.OrdinalIgnoreCase)) return key == null ? (object)DBNull.Value : (key.OnDeleteCascade ? 1 : 0);
                if (property.Equals("CnstIsDisabled", StringComparison.OrdinalIgnoreCase) || property.Equals("CnstIsNotRepl", StringComparison.OrdinalIgnoreCase)) return key == null ? (object)DBNull.Value : 0;
                CatalogObject o = Find(args[0]);
                if (o == null) return DBNull.Value;
                if (property.Equals("IsUserTable", StringComparison.OrdinalIgnoreCase)) return o.Kind == "table" ? 1 : 0;
                if (property.Equals("IsView", StringComparison.OrdinalIgnoreCase)) return o.Kind == "view" ? 1 : 0;
                if (property.Equals("IsMSShipped", StringComparison.OrdinalIgnoreCase)) return 0;
                return DBNull.Value;
            }
        }

        [SqliteFunction(Name = "SERVERPROPERTY", Arguments = 1, FuncType = FunctionType.Scalar)]
        public class ServerProperty : SqliteFunction
        {
            public override object Invoke(object[] args)
            {
                switch (Convert.ToString(args[0]).ToLowerInvariant())
                {
                    case "productversion": return Settings.ProductVersion;
                    case "collation": return Settings.Collation;
                    case "servername": case "machinename": return Settings.ServerName;
                    case "edition": return "Developer Edition";
                    case "productlevel": return "SP4";
                    case "instancedefaultdatapath": return System.IO.Path.GetFullPath(Settings.DataFolder);
                    default: return DBNull.Value;
                }
            }
        }

        [SqliteFunction(Name = "DATABASEPROPERTYEX", Arguments = 2, FuncType = FunctionType.Scalar)]
        public class DatabasePropertyEx : SqliteFunction
        {
            public override object Invoke(object[] args)
            {
                // Ignores the database argument, so an unknown database still gets these values,
                // where SQL Server returns NULL.
                switch (Convert.ToString(args[1]).ToLowerInvariant())
                {
                    case "collation": return Settings.Collation;
                    case "version": return 539;
                    case "status": return "ONLINE";
                    default: return DBNull.Value;
                }
            }
        }

        /// <summary>CHARINDEX(find, text [, start]): the 1-based place of find in text, or 0.</summary>
        [SqliteFunction(Name = "CHARINDEX", Arguments = -1, FuncType = FunctionType.Scalar)]
        public class CharIndex : SqliteFunction
        {
            public override object Invoke(object[] args)
            {
                if (args.Length < 2 || args[0] is DBNull || args[1] is DBNull) return DBNull.Value;
                string find = Convert.ToString(args[0]), text = Convert.ToString(args[1]);
                int start = args.Length > 2 && !(args[2] is DBNull) ? Math.Max(1, Convert.ToInt32(args[2])) : 1;
                if (start > text.Length) return 0;
                return text.IndexOf(find, start - 1, StringComparison.OrdinalIgnoreCase) + 1;
            }
        }

        /// <summary>
        /// value LIKE pattern as T-SQL reads it, case-insensitive: % and _ are wildcards and [...]
        /// a set of characters ([^...] the others), so [%] stands for a percent sign itself.
        /// </summary>
        [SqliteFunction(Name = "LIKE", Arguments = 2, FuncType = FunctionType.Scalar)]
        public class Like : SqliteFunction
        {
            private static readonly Dictionary<string, Regex> Patterns = new Dictionary<string, Regex>();

            public override object Invoke(object[] args)
            {
                if (args[0] is DBNull || args[1] is DBNull) return DBNull.Value;
                string pattern = Convert.ToString(args[0]);
                Regex regex;
                lock (Patterns)
                    if (!Patterns.TryGetValue(pattern, out regex)) Patterns[pattern] = regex = ToRegex(pattern);
                return regex.IsMatch(Convert.ToString(args[1])) ? 1 : 0;
            }

            private static Regex ToRegex(string pattern)
            {
                StringBuilder regex = new StringBuilder("^");
                for (int i = 0; i < pattern.Length; i++)
                {
                    char c = pattern[i];
                    int close = c == '[' && i + 2 <= pattern.Length ? pattern.IndexOf(']', i + 2) : -1;
                    if (c == '%') regex.Append(".*");
                    else if (c == '_') regex.Append('.');
                    else if (close > 0)
                    {
                        regex.Append('[');
                        for (int k = i + 1; k < close; k++)
                            regex.Append(k == i + 1 && pattern[k] == '^' ? "^" : pattern[k] == '-' ? "-" : Regex.Escape(pattern[k].ToString()));
                        regex.Append(']');
                        i = close;
                    }
                    else regex.Append(Regex.Escape(c.ToString()));
                }
                return new Regex(regex.Append('$').ToString(), RegexOptions.IgnoreCase | RegexOptions.Singleline);
            }
        }

        /// <summary>DATALENGTH(value): the bytes the value takes (two a character of text).</summary>
        [SqliteFunction(Name = "DATALENGTH", Arguments = 1, FuncType = FunctionType.Scalar)]
        public class DataLength : SqliteFunction
        {
            public override object Invoke(object[] args)
            {
                object v = args[0];
                if (v == null || v is DBNull) return DBNull.Value;
                if (v is byte[]) return ((byte[])v).Length;
                if (v is string) return Encoding.Unicode.GetByteCount((string)v);
                // Any other value counts as 8 bytes, and each text character as two. SQL Server
                // instead gives the size of the value's own type, such as 4 for an int or one byte
                // per character of varchar.
                return 8;
            }
        }
    }
}
