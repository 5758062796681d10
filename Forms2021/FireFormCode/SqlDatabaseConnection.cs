using System;
using System.Data.SqlClient;
using FireFormInterfaces;

namespace FireFormCode
{
    /// <summary>
    /// The SQL Server connection, and the transaction when the caller set one, that the
    /// *_DatabaseOperations classes run on.
    /// </summary>
    public class SqlDatabaseConnection : IDatabaseConnection, IDisposable
    {
        public SqlDatabaseConnection(string connectionString)
        {
            Connection = new SqlConnection(connectionString);
        }

        public SqlConnection Connection { get; }
        public SqlTransaction Transaction { get; set; }

        public void Dispose()
        {
            Transaction?.Dispose();
            Connection.Dispose();
        }
    }
}
