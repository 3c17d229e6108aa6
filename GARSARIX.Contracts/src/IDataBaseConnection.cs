using System;
using System.Data;

namespace GARSARIX.Contracts
{
    using System.Data.OleDb;

    using GARSARIX.Contracts;

    /// <summary>
    /// Interface IDataBaseConnection
    /// </summary>
    public interface IDataBaseConnection : IDataBaseCommandProvider
    {
        /// <summary>
        /// Reads the data table.
        /// </summary>
        /// <param name="sql">The SQL.</param>
        /// <param name="tableName">Name of the table.</param>
        /// <returns>DataTable.</returns>
        DataTable readDataTable(String sql, String tableName);

        /// <summary>
        /// Reads the data table.
        /// </summary>
        /// <param name="command">The command.</param>
        /// <param name="tableName">Name of the table.</param>
        /// <returns>DataTable.</returns>
        DataTable readDataTable(OleDbCommand command, string tableName);

        /// <summary>
        /// Reads the data table of an SQL text whose values are parameters: the first value is @p0,
        /// the next @p1 and so on (OLE DB commands do not run under Mono).
        /// </summary>
        DataTable readDataTable(String sql, String tableName, params object[] values);
    }
}
