/*
 * Looks up the column names of a SQL Server table type, in the order they are declared, and caches
 * them in a static list. The rest of the class uses this list to decide which fields go into the
 * @rows parameter, which columns the generated SQL names and which values are copied back onto
 * objects.
 */
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Data;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;

namespace RalriTo.Forms2021
{
  public partial class _1099_SA_DatabaseOperations
  {
    static List<string> _tableColumnNames = new List<string>();

    public List<string> GetTableParameterColumnNames(string schemaName, string tableTypeName)
    {
      // Once any call has stored a non-empty list, every later call returns it without querying,
      // whatever schema or type name it passes. All callers in this class pass the same pair. If
      // the query finds no columns, the list stays empty and the next call queries again.
      if (_tableColumnNames.Count > 0)
      {
        return _tableColumnNames;
      }
      // The connection is opened here if needed and left open afterwards.
      if (_connection.State == System.Data.ConnectionState.Closed)
      {
        _connection.Open();
      }

      var results = new List<string>();

      // Ordering by column_id keeps the declared order of the table type. GetDataIntoTableValue
      // adds its DataTable columns in this order, and a structured parameter is matched to the
      // type by column position.
      var sql = @"SELECT c.name AS ColumnName
                FROM sys.table_types tt
                	INNER JOIN sys.columns c ON c.object_id = tt.type_table_object_id
                	INNER JOIN sys.schemas s ON tt.schema_id=s.schema_id
                WHERE tt.name=@tableTypeName
                	AND s.name=@schemaName
                	ORDER BY tt.name, c.column_id";




      using (var command = new SqlCommand())
      {
        // When the connection has a pending transaction, SqlClient rejects a command that is not
        // given that transaction.
        if (_transaction != null)
        {
          command.Transaction = _transaction;
        }
        command.Connection = _connection;
        command.CommandType = System.Data.CommandType.Text;
        command.CommandText = sql;

        command.Parameters.AddWithValue("tableTypeName", tableTypeName);
        command.Parameters.AddWithValue("schemaName", schemaName);

        using (var adapter = new SqlDataAdapter(command))
        {
          var ds = new System.Data.DataSet();

          adapter.Fill(ds);

          var table = ds.Tables[0];

          foreach (DataRow row in table.Rows)
          {
            results.Add(row["ColumnName"].ToString());
          }
        }
      }

      _tableColumnNames = results;
      return results;
    }
  }
}
