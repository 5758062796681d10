/*
 * Holds the connection and transaction that every command in this class runs on, plus the two
 * string functions passed to SetEncryptionMethods.
 */
using System;
using System.Data.SqlClient;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;

namespace RalriTo.Forms2021
{
  public partial class _1099_SA_DatabaseOperations
  {
    #region private members
		SqlConnection _connection;
		SqlTransaction _transaction;
		Func<string, string> _encrypt;
		Func<string, string> _decrypt;
		#endregion

    delegate void SetSqlParameters(SqlParameterCollection parameters, I_1099_SA data);
  }
}
