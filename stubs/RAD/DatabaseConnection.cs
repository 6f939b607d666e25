/*
 * Stand-in for RAD.AppFramework.Data.DatabaseConnection, the generator runtime's connection to
 * the application database. It reaches the same local data file as the Jet stand-in (through
 * JetStandIn.JetStore): table names and saved queries run as they do there.
 */
using System.Collections.Generic;
using System.Data;
using JetStandIn;
using Mono.Data.Sqlite;

namespace RAD.AppFramework.Data
{
    public class DatabaseConnection
    {
        public DatabaseConnection(string connectionString)
        {
            ConnectionString = connectionString;
        }

        public string ConnectionString { get; private set; }

        /// <summary>
        /// Fills the table with the rows of a saved query or a statement, the values bound by
        /// position; returns the number of rows added.
        /// </summary>
        public int Fill(DataTable table, string commandText, CommandType commandType, params object[] values)
        {
            using (SqliteConnection connection = JetStore.Open(ConnectionString))
            using (SqliteCommand command = new SqliteCommand(JetStore.Translate(connection, commandText, commandType == CommandType.StoredProcedure), connection))
            using (SqliteDataAdapter adapter = new SqliteDataAdapter(command))
            {
                JetStore.Bind(command, new List<object>(values));
                return adapter.Fill(table);
            }
        }
    }
}
