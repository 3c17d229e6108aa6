/*
 * Answers queries from an SQLite database that lives in memory only while its connection stays
 * open. The constructor opens that connection and runs the embedded script as a single command to
 * build the tables, so every later query sees that data. Each readDataTable overload creates a
 * command on the shared connection, binds its parameters in its own way and passes it to Read.
 * Read loads the reader's rows into a DataTable named by the caller. Dispose closes the
 * connection, which discards the database.
 */
using System.Data;
using System.Data.OleDb;
using System.IO;
using GARSARIX.Contracts;
using Microsoft.Data.Sqlite;

namespace GARSARIX.Calculation
{
    /// <summary>
    /// The product and material tables of the calculation, held in an SQLite database in memory that
    /// is built from the script shipped in this assembly (Data/GARSARIX.sql).
    /// </summary>
    internal class DataBaseService : IDataBaseService
    {
        private readonly SqliteConnection connection = new SqliteConnection("Data Source=:memory:");

        public DataBaseService()
        {
            connection.Open();
            // If the resource name does not match, the stream is null and the StreamReader
            // constructor throws, so no service is created.
            using (var script = new StreamReader(typeof(DataBaseService).Assembly.GetManifestResourceStream("GARSARIX.Calculation.Data.GARSARIX.sql")))
            using (var command = connection.CreateCommand())
            {
                command.CommandText = script.ReadToEnd();
                command.ExecuteNonQuery();
            }
        }

        public string Name
        {
            get { return GetType().FullName; }
        }

        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
        }

        public DataTable readDataTable(string sql, string tableName)
        {
            using (var command = connection.CreateCommand())
            {
                command.CommandText = sql;
                return Read(command, tableName);
            }
        }

        /// <summary>
        /// Runs the text of an OLE DB command with its parameters, taken by their names.
        /// </summary>
        public DataTable readDataTable(OleDbCommand command, string tableName)
        {
            using (var sqliteCommand = connection.CreateCommand())
            {
                sqliteCommand.CommandText = command.CommandText;
                // Only each parameter's name and value carry over, and the OLE DB command itself
                // is never executed.
                foreach (OleDbParameter parameter in command.Parameters)
                    sqliteCommand.Parameters.AddWithValue(parameter.ParameterName, parameter.Value);
                return Read(sqliteCommand, tableName);
            }
        }

        public DataTable readDataTable(string sql, string tableName, params object[] values)
        {
            using (var command = connection.CreateCommand())
            {
                command.CommandText = sql;
                // Values are bound by position as @p0, @p1 and so on, so the SQL must use those
                // names; for example, two values fill @p0 and @p1.
                for (int i = 0; i < values.Length; i++)
                    command.Parameters.AddWithValue("@p" + i, values[i]);
                return Read(command, tableName);
            }
        }

        private static DataTable Read(SqliteCommand command, string tableName)
        {
            var table = new DataTable(tableName);
            using (var reader = command.ExecuteReader())
                table.Load(reader);
            return table;
        }

        public void Dispose()
        {
            connection.Dispose();
        }
    }
}
