using System;
using System.Collections.Generic;
using System.Data.SqlClient;

namespace FireFormInterfaces
{
    /// <summary>
    /// A record stored under a database Id.
    /// </summary>
    public interface IId
    {
        long Id { get; set; }
    }

    /// <summary>
    /// The connection, and the transaction if one is open, that database operations run on.
    /// </summary>
    public interface IDatabaseConnection
    {
        SqlConnection Connection { get; }
        SqlTransaction Transaction { get; }
    }

    /// <summary>
    /// Select, insert, update and delete of one form type's records. Each method takes the items
    /// of a mixed list that the class can store and leaves the others alone.
    /// </summary>
    public interface IDatabaseOperations
    {
        void SetEncryptionMethods(Func<string, string> encrypt, Func<string, string> decrypt);
        void SetConnection(IDatabaseConnection connection);
        DatabaseOperationResult Select(List<object> dataItems);
        DatabaseOperationResult Insert(List<object> dataItems);
        DatabaseOperationResult Update(List<object> dataItems);
        DatabaseOperationResult Delete(List<object> dataItems);
        List<object> ExtractOperableItems(List<object> objects);
        List<string> GetTableParameterColumnNames(string schemaName, string tableTypeName);
    }

    /// <summary>
    /// The outcome of a database operation: on failure the exception and the SQL that failed.
    /// </summary>
    public class DatabaseOperationResult
    {
        public DatabaseOperationResult(bool success, Exception exception, string sql)
        {
            Success = success;
            Exception = exception;
            Sql = sql;
        }

        public DatabaseOperationResult(bool success, Exception exception)
            : this(success, exception, "")
        {
        }

        public bool Success { get; }
        public Exception Exception { get; }
        public string Sql { get; }
    }
}

namespace FireFormInterfaces.DataLayer.Operations
{
    // Imported by the W-2C data class; the operations themselves are in FireFormInterfaces.
}
