using System;
using System.Data.SqlClient;
using FireFormInterfaces;

namespace FireFormCode
{
    /// <summary>
    /// The SQL Server connection, and the transaction when one is open, that the
    /// *_DatabaseOperations classes run on.
    /// </summary>
    public class SqlDatabaseConnection : IDatabaseConnection, IDisposable
    {
        public SqlDatabaseConnection(string connectionString)
        {
            Connection = new SqlConnection(connectionString);
        }

        public SqlConnection Connection { get; }
        public SqlTransaction Transaction { get; private set; }

        /// <summary>
        /// Opens the connection if needed and starts a transaction; operations given this
        /// connection afterwards join it.
        /// </summary>
        public void BeginTransaction()
        {
            if (Connection.State != System.Data.ConnectionState.Open)
            {
                Connection.Open();
            }
            Transaction = Connection.BeginTransaction();
        }

        public void Commit()
        {
            Transaction.Commit();
            Transaction = null;
        }

        public void Rollback()
        {
            Transaction.Rollback();
            Transaction = null;
        }

        public void Dispose()
        {
            Transaction?.Dispose();
            Connection.Dispose();
        }
    }
}
