/*
 * Reads and writes objects implementing IForm3922 against the [Forms2021].[3922] table on SQL
 * Server, sending each batch as one table-valued parameter @rows of type Forms2021.3922_tbl.
 * SetConnection must run before any operation. Each SQL statement is then built from the column
 * list of that table type, which is read from the catalog once and kept in a static cache shared
 * by every instance. That one column list decides which properties go into @rows, which columns
 * INSERT, UPDATE and SELECT name, and which properties a SELECT writes back. Select, Update and
 * Delete first index the items by Id, and Select uses that index to match each returned row to its
 * object. Failures while the statement runs come back as an unsuccessful DatabaseOperationResult,
 * while failures while preparing it are thrown.
 */
using FireFormInterfaces;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using FireFormInterfaces.Forms2021;

namespace RalriTo.Forms2021
{
    /// <summary>
    /// The attributes tag the class with form type "3922", year 2021 and as a data-operations
    /// class; no member of this class reads them.
    /// </summary>
    [FormType("3922")]
    [FormYear(2021)]
    [DataOperations()]
	public class _3922_DatabaseOperations : IDatabaseOperations
	{
        /// <summary>
        /// Index from Id to object for the current batch. FillDictionary replaces it on each
        /// Select, Update or Delete, and only FindDataObjectUsingDataRow reads it. Insert leaves it
        /// holding the previous batch.
        /// </summary>
        private Dictionary<long, IForm3922> _IdDataObjectDict = new Dictionary<long, IForm3922>();
        private Dictionary<Guid, IForm3922> _ObjectIdDataObjectDict = new Dictionary<Guid, IForm3922>();
		/// <summary>
		/// Set by SetConnection. Every command built here uses this connection and joins
		/// _transaction whenever one is set.
		/// </summary>
		private SqlConnection _connection;
		private SqlTransaction _transaction;
		/// <summary>
		/// Because the field is static, the first non-empty column list fetched by any instance is
		/// reused by all instances in the process.
		/// </summary>
		private static List<string> _tableColumnNames = new List<string>();

		private Func<string, string> _encrypt;
		private Func<string, string> _decrypt;

		public void SetEncryptionMethods(Func<string, string> encrypt, Func<string, string> decrypt)
		{
			_encrypt = encrypt;
			_decrypt = decrypt;
		}

		/// <summary>
		/// Only the two references are kept. The connection is opened later by whichever method
		/// finds it closed, and nothing here closes it, so its lifetime stays with the caller.
		/// </summary>
		public void SetConnection(IDatabaseConnection connection)
		{
			_connection = connection.Connection;
			_transaction = connection.Transaction;
		}

		/// <summary>
		/// Loads stored values into the given objects. Items whose Id has no row in the table are
		/// left unchanged, and entries that are not IForm3922 are dropped without notice.
		/// </summary>
		public DatabaseOperationResult Select(List<object> dataItems)
		{
			CheckConnection();
			var sql = GetSelectSql();

			// The index must be filled before the query because ExecuteData looks up every
			// returned row in it. Both ChangeListType calls return the caller's own object
			// references, so filling them changes what the caller holds.
			FillDictionary(ChangeListType(dataItems));

			return ExecuteData(ChangeListType(dataItems), sql);
		}

		/// <summary>
		/// Writes every filtered item as a new row under the Id it already carries.
		/// </summary>
		public DatabaseOperationResult Insert(List<object> dataItems)
		{
			CheckConnection();
			var sql = GetInsertSql();
			return ExecuteSql(ChangeListType(dataItems), sql);
		}

		/// <summary>
		/// Overwrites every listed column of the rows whose Id matches an item; an item with no
		/// matching row changes nothing. Filling the index here also makes duplicate Ids throw
		/// before any SQL runs.
		/// </summary>
		public DatabaseOperationResult Update(List<object> dataItems)
		{
			CheckConnection();
			var sql = GetUpdateSql();

			FillDictionary(ChangeListType(dataItems));
			return ExecuteSql(ChangeListType(dataItems), sql);
		}

		public DatabaseOperationResult Delete(List<object> dataItems)
		{
			CheckConnection();
			var sql = GetDeleteSql();

			FillDictionary(ChangeListType(dataItems));
			return ExecuteSql(ChangeListType(dataItems), sql);
		}

		/// <summary>
		/// Keeps, in order, only entries whose runtime type implements IForm3922 and casts them. A
		/// null entry throws NullReferenceException at GetType. An empty result still runs the SQL,
		/// which then touches no rows.
		/// </summary>
		private List<IForm3922> ChangeListType(List<object> objects)
		{
			var desiredType = typeof(IForm3922);
			return objects
					.Where(q => desiredType.IsAssignableFrom(q.GetType()))
					.Select(q => (IForm3922)q)
					.ToList();
		}

		/// <summary>
		/// Applies the same filter as ChangeListType but keeps the items typed as object, so a
		/// caller can pick out what this class will act on.
		/// </summary>
		public List<object> ExtractOperableItems(List<object> objects)
		{
			var desiredType = typeof(IForm3922);
			return objects
					.Where(q => desiredType.IsAssignableFrom(q.GetType()))
					.ToList();
		}

		private delegate void SetSqlParameters(SqlParameterCollection parameters, IForm3922 data);

		/// <summary>
		/// Guards the four public operations. GetTableParameterColumnNames, which is also public,
		/// has no such guard and needs SetConnection to have run first.
		/// </summary>
		private void CheckConnection()
        {
			if (_connection == null)
			{
				throw new Exception("SetConnection must be called before other methods");
			}
        }

		private void ClearDictionaries()
		{
			_IdDataObjectDict.Clear();
		}

		/// <summary>
		/// ToDictionary throws ArgumentException when two items share an Id, for example two forms
		/// both with Id 5. This happens outside any try, so the caller gets the exception rather
		/// than a failed result.
		/// </summary>
		private void FillDictionary(List<IForm3922> dataItems)
        {
			ClearDictionaries();
			_IdDataObjectDict = dataItems
				.ToDictionary(x => x.Id, x => x);
        }

		private DatabaseOperationResult ExecuteData(List<IForm3922> dataItems, string sql)
		{
			// The connection is opened only when Closed; in any other state it is used as is.
			if (_connection.State == ConnectionState.Closed)
			{
				_connection.Open();
			}

			using (SqlCommand command = new SqlCommand())
			{
                // SqlClient refuses to run a command on a connection with a pending local
                // transaction unless the command carries that transaction.
                if (_transaction != null)
                {
					command.Transaction = _transaction;
                }
				command.Connection = _connection;
				command.CommandType = CommandType.Text;
				command.CommandText = sql;
				// Built outside the try, so an error here, such as a table type without an Id
				// column, is thrown instead of returned as a failed result.
				var tableValue = GetDataIntoTableValue(dataItems);

				// TypeName must name the same table type whose columns shaped both the DataTable
				// and the SELECT list, or the server will not accept the rows.
				var parameterRows = new SqlParameter("@rows", SqlDbType.Structured)
				{
					Value = tableValue,
					TypeName = "Forms2021.3922_tbl"
				};
				command.Parameters.Add(parameterRows);

				try
				{
					using (SqlDataAdapter adapter = new SqlDataAdapter(command))
					{
						var dataSet = new DataSet();
						// The SELECT yields a single result set, so Tables[0] holds all matched
						// rows.
						adapter.Fill(dataSet);
						var table = dataSet.Tables[0];

						foreach (DataRow row in table.Rows)
						{
							// Returning null here means the row's Id was not in this batch. With
							// an INNER JOIN on @rows, that can only happen if the index and @rows
							// were built from different lists.
							var dataObject = FindDataObjectUsingDataRow(row);
							if (dataObject == null) { throw new Exception("Value not found when mapping results"); }

							FillObjectFromDataRow(row, dataObject);
						}
					}
					// On success no exception or SQL text is returned. The failure path below
					// passes the statement text along with the exception.
					return new DatabaseOperationResult(true, null, "");
				}
				catch (Exception ex)
				{
					// Catches errors from Fill and from the mapping loop, including the not-found
					// exception above and bad casts, and returns them instead of throwing.
					return new DatabaseOperationResult(false, ex, sql);
				}
			}
		}

		/// <summary>
		/// The unboxing cast requires Id to come back as bigint. Any other type, or NULL, throws
		/// InvalidCastException, which ExecuteData reports as failure.
		/// </summary>
		private IForm3922 FindDataObjectUsingDataRow(DataRow row)
        {
			var Id = (long)row["Id"];
            if (_IdDataObjectDict.ContainsKey(Id))
            {
                return _IdDataObjectDict[Id];
			}

			return null;
		}

        /// <summary>
        /// Copies each column present in the table type onto its property. The SELECT names the
        /// same set, so every Field call reads a column that exists in the row. Field turns NULL
        /// into null for nullable and string types, so a NULL in the table clears the property.
        /// Properties whose column is absent from the type keep their values.
        /// </summary>
        private void FillObjectFromDataRow(DataRow row, IForm3922 dataObject)
        {
			// Served from the static cache after the first call, so rebuilding the set for each
			// row costs no round trip.
			var columns = GetTableParameterColumnNames("Forms2021", "3922_tbl");
            HashSet<string> columnSet = new HashSet<string>();
            foreach (var column in columns)
            {
                columnSet.Add(column);
			}
			// Id is rewritten with the same value that was used to look up this object.
			dataObject.Id = (long)row["Id"];
            if (columnSet.Contains("VOID_"))
            {
				dataObject.VOID_ = row.Field<bool?>("VOID_");
			}
			if (columnSet.Contains("CORPORATIONS_phone_"))
			{
				dataObject.CORPORATIONS_phone_ = row.Field<string>("CORPORATIONS_phone_");
			}
			if (columnSet.Contains("CORRECTED_"))
            {
				dataObject.CORRECTED_ = row.Field<bool?>("CORRECTED_");
			}
			if (columnSet.Contains("EMPLOYEES_Name1_"))
            {
				dataObject.EMPLOYEES_Name1_ = row.Field<string>("EMPLOYEES_Name1_");
			}
			if (columnSet.Contains("EMPLOYEES_Name2_"))
            {
				dataObject.EMPLOYEES_Name2_ = row.Field<string>("EMPLOYEES_Name2_");
			}
			if (columnSet.Contains("No_shares_transferred_"))
            {
				dataObject.No_shares_transferred_ = row.Field<string>("No_shares_transferred_");
			}
			if (columnSet.Contains("EMPLOYEES_state_"))
            {
				dataObject.EMPLOYEES_state_ = row.Field<string>("EMPLOYEES_state_");
			}
			if (columnSet.Contains("EMPLOYEES_city_"))
            {
				dataObject.EMPLOYEES_city_ = row.Field<string>("EMPLOYEES_city_");
			}
			if (columnSet.Contains("EMPLOYEES_country_"))
            {
				dataObject.EMPLOYEES_country_ = row.Field<string>("EMPLOYEES_country_");
			}
			if (columnSet.Contains("EMPLOYEES_ZIP_"))
            {
				dataObject.EMPLOYEES_ZIP_ = row.Field<string>("EMPLOYEES_ZIP_");
			}
			if (columnSet.Contains("Account_number_"))
            {
				dataObject.Account_number_ = row.Field<string>("Account_number_");
			}
			if (columnSet.Contains("FMV_PerShare_exercise_date_"))
            {
				// Field<decimal?> throws InvalidCastException if the column's SQL type does not
				// map to decimal; ExecuteData catches it.
				dataObject.FMV_PerShare_exercise_date_ = row.Field<decimal?>("FMV_PerShare_exercise_date_");
			}
			if (columnSet.Contains("Date_option_exercised_"))
            {
				dataObject.Date_option_exercised_ = row.Field<DateTime?>("Date_option_exercised_");
			}
			if (columnSet.Contains("Date_option_granted_"))
            {
				dataObject.Date_option_granted_ = row.Field<DateTime?>("Date_option_granted_");
			}
			if (columnSet.Contains("CORPORATIONS_name1_"))
            {
				dataObject.CORPORATIONS_name1_ = row.Field<string>("CORPORATIONS_name1_");
			}
			if (columnSet.Contains("CORPORATIONS_city_"))
            {
				dataObject.CORPORATIONS_city_ = row.Field<string>("CORPORATIONS_city_");
			}
			if (columnSet.Contains("CORPORATIONS_state_"))
            {
				dataObject.CORPORATIONS_state_ = row.Field<string>("CORPORATIONS_state_");
			}
			if (columnSet.Contains("CORPORATIONS_country_code_"))
            {
				dataObject.CORPORATIONS_country_code_ = row.Field<string>("CORPORATIONS_country_code_");
			}
			if (columnSet.Contains("CORPORATIONS_ZIP_code_"))
            {
				dataObject.CORPORATIONS_ZIP_code_ = row.Field<string>("CORPORATIONS_ZIP_code_");
			}
			if (columnSet.Contains("CORPORATIONS_telephone_number_"))
            {
				dataObject.CORPORATIONS_telephone_number_ = row.Field<string>("CORPORATIONS_telephone_number_");
			}
			if (columnSet.Contains("CORPORATIONS_TIN_"))
            {
				dataObject.CORPORATIONS_TIN_ = row.Field<string>("CORPORATIONS_TIN_");
			}
			if (columnSet.Contains("EMPLOYEES_TIN_"))
            {
				dataObject.EMPLOYEES_TIN_ = row.Field<string>("EMPLOYEES_TIN_");
			}
			if (columnSet.Contains("Exercise_price_paid_"))
            {
				dataObject.Exercise_price_paid_ = row.Field<decimal?>("Exercise_price_paid_");
			}
			if (columnSet.Contains("Date_title_transferred_"))
            {
				dataObject.Date_title_transferred_ = row.Field<DateTime?>("Date_title_transferred_");
			}
			if (columnSet.Contains("Exercise_price_PerShare_"))
            {
				dataObject.Exercise_price_PerShare_ = row.Field<decimal?>("Exercise_price_PerShare_");
			}
			if (columnSet.Contains("Exercise_price_option_"))
            {
				dataObject.Exercise_price_option_ = row.Field<decimal?>("Exercise_price_option_");
			}
			if (columnSet.Contains("CORPORATIONS_address1_"))
            {
				dataObject.CORPORATIONS_address1_ = row.Field<string>("CORPORATIONS_address1_");
			}
			if (columnSet.Contains("CORPORATIONS_address2_"))
            {
				dataObject.CORPORATIONS_address2_ = row.Field<string>("CORPORATIONS_address2_");
			}
			if (columnSet.Contains("EMPLOYEES_address_"))
            {
				dataObject.EMPLOYEES_address_ = row.Field<string>("EMPLOYEES_address_");
			}
			if (columnSet.Contains("CORPORATIONS_email_"))
            {
				dataObject.CORPORATIONS_email_ = row.Field<string>("CORPORATIONS_email_");
			}
			if (columnSet.Contains("EMPLOYEES_email_"))
            {
				dataObject.EMPLOYEES_email_ = row.Field<string>("EMPLOYEES_email_");
			}
			if (columnSet.Contains("EMPLOYEES_phone_"))
            {
				dataObject.EMPLOYEES_phone_ = row.Field<string>("EMPLOYEES_phone_");
			}
		}

		private DatabaseOperationResult ExecuteSql(List<IForm3922> dataItems, string sql)
		{
			// As in ExecuteData, a Closed connection is opened, and a connection in any other
			// state is used as is.
			if (_connection.State == ConnectionState.Closed)
			{
				_connection.Open();
			}

			using (SqlCommand command = new SqlCommand())
			{
                // Same transaction rule as in ExecuteData, for the same reason.
                if (_transaction != null)
                {
					command.Transaction = _transaction;
                }
				command.Connection = _connection;
				command.CommandType = CommandType.Text;
				command.CommandText = sql;
				DataTable tableValue = GetDataIntoTableValue(dataItems);

				var parameterRows = new SqlParameter("@rows", SqlDbType.Structured)
				{
					Value = tableValue,
					TypeName = "Forms2021.3922_tbl"
				};
				command.Parameters.Add(parameterRows);

				try
				{
					// The count of affected rows is discarded, so an Update or Delete that matches
					// no row still reports success.
					command.ExecuteNonQuery();
					return new DatabaseOperationResult(true, null, "");
				}
				catch (Exception ex)
				{
					// Only errors from running the statement land here. Errors from building @rows
					// or fetching the column list, above the try, are thrown.
					return new DatabaseOperationResult(false, ex, sql);
				}
			}
		}

		private DataTable GetDataIntoTableValue(List<IForm3922> dataItems)
		{
			var result = new DataTable();
			// The columns hold text: amounts and dates are written in the invariant culture, which the server reads.
			result.ColumnChanging += (sender, e) => e.ProposedValue = (e.ProposedValue as IFormattable)?.ToString(null, System.Globalization.CultureInfo.InvariantCulture) ?? e.ProposedValue;
            var columns = GetTableParameterColumnNames("Forms2021", "3922_tbl");
            HashSet<string> columnSet = new HashSet<string>();
            foreach (var column in columns)
            {
                // Columns are added in the order the catalog query returns them, column_id.
                // SqlClient matches DataTable columns to a table type by position, not by name.
                result.Columns.Add(column);
				columnSet.Add(column);
			}

			foreach (var dataItem in dataItems)
			{
				var row = result.NewRow();
				// Written without a membership check, so the table type must have a column named
				// Id; otherwise the DataRow indexer throws ArgumentException.
				row["Id"] = dataItem.Id;
                if (columnSet.Contains("VOID_"))
				{
					// For nullable values, null is turned into DBNull.Value so the cell reaches
					// the server as SQL NULL.
					if (dataItem.VOID_.HasValue)
					{
						row["VOID_"] = dataItem.VOID_;
					}
                    else
                    {
						row["VOID_"] = DBNull.Value;
					}
				}
                if (columnSet.Contains("CORRECTED_"))
				{
					if (dataItem.CORRECTED_.HasValue)
					{
						row["CORRECTED_"] = dataItem.CORRECTED_;
					}
                    else
                    {
						row["CORRECTED_"] = DBNull.Value;
					}
				}
                if (columnSet.Contains("EMPLOYEES_Name1_"))
				{
					row["EMPLOYEES_Name1_"] = dataItem.EMPLOYEES_Name1_;
				}
                if (columnSet.Contains("EMPLOYEES_Name2_"))
				{
					row["EMPLOYEES_Name2_"] = dataItem.EMPLOYEES_Name2_;
				}
                if (columnSet.Contains("No_shares_transferred_"))
				{
					row["No_shares_transferred_"] = dataItem.No_shares_transferred_;
				}
                if (columnSet.Contains("EMPLOYEES_state_"))
				{
					row["EMPLOYEES_state_"] = dataItem.EMPLOYEES_state_;
				}
                if (columnSet.Contains("EMPLOYEES_city_"))
				{
					row["EMPLOYEES_city_"] = dataItem.EMPLOYEES_city_;
				}
                if (columnSet.Contains("EMPLOYEES_country_"))
				{
					row["EMPLOYEES_country_"] = dataItem.EMPLOYEES_country_;
				}
                if (columnSet.Contains("EMPLOYEES_ZIP_"))
				{
					row["EMPLOYEES_ZIP_"] = dataItem.EMPLOYEES_ZIP_;
				}
                if (columnSet.Contains("Account_number_"))
				{
					row["Account_number_"] = dataItem.Account_number_;
				}
                // The nullable decimal fields get the same null handling as the bool flags above.
                if (columnSet.Contains("FMV_PerShare_exercise_date_"))
				{
					if (dataItem.FMV_PerShare_exercise_date_.HasValue)
					{
						row["FMV_PerShare_exercise_date_"] = dataItem.FMV_PerShare_exercise_date_;
					}
                    else
                    {
						row["FMV_PerShare_exercise_date_"] = DBNull.Value;
					}
				}
                // The date fields are assigned as they are, with no HasValue check.
                if (columnSet.Contains("Date_option_exercised_"))
				{
					row["Date_option_exercised_"] = dataItem.Date_option_exercised_;
				}
                if (columnSet.Contains("Date_option_granted_"))
				{
					row["Date_option_granted_"] = dataItem.Date_option_granted_;
				}
                if (columnSet.Contains("CORPORATIONS_name1_"))
				{
					row["CORPORATIONS_name1_"] = dataItem.CORPORATIONS_name1_;
				}
                if (columnSet.Contains("CORPORATIONS_city_"))
				{
					row["CORPORATIONS_city_"] = dataItem.CORPORATIONS_city_;
				}
                if (columnSet.Contains("CORPORATIONS_state_"))
				{
					row["CORPORATIONS_state_"] = dataItem.CORPORATIONS_state_;
				}
                if (columnSet.Contains("CORPORATIONS_country_code_"))
				{
					row["CORPORATIONS_country_code_"] = dataItem.CORPORATIONS_country_code_;
				}
                if (columnSet.Contains("CORPORATIONS_ZIP_code_"))
				{
					row["CORPORATIONS_ZIP_code_"] = dataItem.CORPORATIONS_ZIP_code_;
				}
                if (columnSet.Contains("CORPORATIONS_telephone_number_"))
				{
					row["CORPORATIONS_telephone_number_"] = dataItem.CORPORATIONS_telephone_number_;
				}
                if (columnSet.Contains("CORPORATIONS_TIN_"))
				{
					row["CORPORATIONS_TIN_"] = dataItem.CORPORATIONS_TIN_;
				}
                if (columnSet.Contains("EMPLOYEES_TIN_"))
				{
					row["EMPLOYEES_TIN_"] = dataItem.EMPLOYEES_TIN_;
				}
                if (columnSet.Contains("Exercise_price_paid_"))
				{
					if (dataItem.Exercise_price_paid_.HasValue)
					{
						row["Exercise_price_paid_"] = dataItem.Exercise_price_paid_;
					}
                    else
                    {
						row["Exercise_price_paid_"] = DBNull.Value;
					}
				}
                if (columnSet.Contains("Date_title_transferred_"))
				{
					row["Date_title_transferred_"] = dataItem.Date_title_transferred_;
				}
                if (columnSet.Contains("Exercise_price_PerShare_"))
				{
					if (dataItem.Exercise_price_PerShare_.HasValue)
					{
						row["Exercise_price_PerShare_"] = dataItem.Exercise_price_PerShare_;
					}
                    else
                    {
						row["Exercise_price_PerShare_"] = DBNull.Value;
					}
				}
                if (columnSet.Contains("Exercise_price_option_"))
				{
					if (dataItem.Exercise_price_option_.HasValue)
					{
						row["Exercise_price_option_"] = dataItem.Exercise_price_option_;
					}
                    else
                    {
						row["Exercise_price_option_"] = DBNull.Value;
					}
				}
                if (columnSet.Contains("CORPORATIONS_address1_"))
				{
					row["CORPORATIONS_address1_"] = dataItem.CORPORATIONS_address1_;
				}
                if (columnSet.Contains("CORPORATIONS_address2_"))
				{
					row["CORPORATIONS_address2_"] = dataItem.CORPORATIONS_address2_;
				}
                if (columnSet.Contains("EMPLOYEES_address_"))
				{
					row["EMPLOYEES_address_"] = dataItem.EMPLOYEES_address_;
				}
                if (columnSet.Contains("CORPORATIONS_email_"))
				{
					row["CORPORATIONS_email_"] = dataItem.CORPORATIONS_email_;
				}
                if (columnSet.Contains("EMPLOYEES_email_"))
				{
					row["EMPLOYEES_email_"] = dataItem.EMPLOYEES_email_;
				}
                if (columnSet.Contains("EMPLOYEES_phone_"))
				{
					row["EMPLOYEES_phone_"] = dataItem.EMPLOYEES_phone_;
				}
                if (columnSet.Contains("CORPORATIONS_phone_"))
				{
					row["CORPORATIONS_phone_"] = dataItem.CORPORATIONS_phone_;
				}
				
				// Every item adds exactly one row, so @rows has as many rows as the filtered list.
				result.Rows.Add(row);
			}
			return result;
		}

		private string GetInsertSql()
		{
            var columns = GetTableParameterColumnNames("Forms2021", "3922_tbl");
            HashSet<string> columnSet = new HashSet<string>();
            foreach (var column in columns)
            {
                columnSet.Add(column);
			}
			var sqlPart1 = "INSERT INTO [Forms2021].[3922] (";
			var sqlPart2 = ") SELECT ";
			// Id is always listed, so each part always ends with a ", " for the trim below to
			// remove.
			sqlPart1 += "[Id], ";
			sqlPart2 += "[Id], ";
			if (columnSet.Contains("VOID_"))
			{
				sqlPart1 += "[VOID_], ";
				sqlPart2 += "[VOID_], ";
			}
			if (columnSet.Contains("CORRECTED_"))
			{
				sqlPart1 += "[CORRECTED_], ";
				sqlPart2 += "[CORRECTED_], ";
			}
			if (columnSet.Contains("EMPLOYEES_Name1_"))
			{
				sqlPart1 += "[EMPLOYEES_Name1_], ";
				sqlPart2 += "[EMPLOYEES_Name1_], ";
			}
			if (columnSet.Contains("EMPLOYEES_Name2_"))
			{
				sqlPart1 += "[EMPLOYEES_Name2_], ";
				sqlPart2 += "[EMPLOYEES_Name2_], ";
			}
			if (columnSet.Contains("No_shares_transferred_"))
			{
				sqlPart1 += "[No_shares_transferred_], ";
				sqlPart2 += "[No_shares_transferred_], ";
			}
			if (columnSet.Contains("EMPLOYEES_state_"))
			{
				sqlPart1 += "[EMPLOYEES_state_], ";
				sqlPart2 += "[EMPLOYEES_state_], ";
			}
			if (columnSet.Contains("EMPLOYEES_city_"))
			{
				sqlPart1 += "[EMPLOYEES_city_], ";
				sqlPart2 += "[EMPLOYEES_city_], ";
			}
			if (columnSet.Contains("EMPLOYEES_country_"))
			{
				sqlPart1 += "[EMPLOYEES_country_], ";
				sqlPart2 += "[EMPLOYEES_country_], ";
			}
			if (columnSet.Contains("EMPLOYEES_ZIP_"))
			{
				sqlPart1 += "[EMPLOYEES_ZIP_], ";
				sqlPart2 += "[EMPLOYEES_ZIP_], ";
			}
			if (columnSet.Contains("Account_number_"))
			{
				sqlPart1 += "[Account_number_], ";
				sqlPart2 += "[Account_number_], ";
			}
			if (columnSet.Contains("FMV_PerShare_exercise_date_"))
			{
				sqlPart1 += "[FMV_PerShare_exercise_date_], ";
				sqlPart2 += "[FMV_PerShare_exercise_date_], ";
			}
			if (columnSet.Contains("Date_option_exercised_"))
			{
				sqlPart1 += "[Date_option_exercised_], ";
				sqlPart2 += "[Date_option_exercised_], ";
			}
			if (columnSet.Contains("Date_option_granted_"))
			{
				sqlPart1 += "[Date_option_granted_], ";
				sqlPart2 += "[Date_option_granted_], ";
			}
			if (columnSet.Contains("CORPORATIONS_name1_"))
			{
				sqlPart1 += "[CORPORATIONS_name1_], ";
				sqlPart2 += "[CORPORATIONS_name1_], ";
			}
			if (columnSet.Contains("CORPORATIONS_city_"))
			{
				sqlPart1 += "[CORPORATIONS_city_], ";
				sqlPart2 += "[CORPORATIONS_city_], ";
			}
			if (columnSet.Contains("CORPORATIONS_state_"))
			{
				sqlPart1 += "[CORPORATIONS_state_], ";
				sqlPart2 += "[CORPORATIONS_state_], ";
			}
			if (columnSet.Contains("CORPORATIONS_country_code_"))
			{
				sqlPart1 += "[CORPORATIONS_country_code_], ";
				sqlPart2 += "[CORPORATIONS_country_code_], ";
			}
			if (columnSet.Contains("CORPORATIONS_ZIP_code_"))
			{
				sqlPart1 += "[CORPORATIONS_ZIP_code_], ";
				sqlPart2 += "[CORPORATIONS_ZIP_code_], ";
			}
			if (columnSet.Contains("CORPORATIONS_telephone_number_"))
			{
				sqlPart1 += "[CORPORATIONS_telephone_number_], ";
				sqlPart2 += "[CORPORATIONS_telephone_number_], ";
			}
			if (columnSet.Contains("CORPORATIONS_TIN_"))
			{
				sqlPart1 += "[CORPORATIONS_TIN_], ";
				sqlPart2 += "[CORPORATIONS_TIN_], ";
			}
			if (columnSet.Contains("EMPLOYEES_TIN_"))
			{
				sqlPart1 += "[EMPLOYEES_TIN_], ";
				sqlPart2 += "[EMPLOYEES_TIN_], ";
			}
			if (columnSet.Contains("Exercise_price_paid_"))
			{
				sqlPart1 += "[Exercise_price_paid_], ";
				sqlPart2 += "[Exercise_price_paid_], ";
			}
			if (columnSet.Contains("Date_title_transferred_"))
			{
				sqlPart1 += "[Date_title_transferred_], ";
				sqlPart2 += "[Date_title_transferred_], ";
			}
			if (columnSet.Contains("Exercise_price_PerShare_"))
			{
				sqlPart1 += "[Exercise_price_PerShare_], ";
				sqlPart2 += "[Exercise_price_PerShare_], ";
			}
			if (columnSet.Contains("Exercise_price_option_"))
			{
				sqlPart1 += "[Exercise_price_option_], ";
				sqlPart2 += "[Exercise_price_option_], ";
			}
			if (columnSet.Contains("CORPORATIONS_address1_"))
			{
				sqlPart1 += "[CORPORATIONS_address1_], ";
				sqlPart2 += "[CORPORATIONS_address1_], ";
			}
			if (columnSet.Contains("CORPORATIONS_address2_"))
			{
				sqlPart1 += "[CORPORATIONS_address2_], ";
				sqlPart2 += "[CORPORATIONS_address2_], ";
			}
			if (columnSet.Contains("EMPLOYEES_address_"))
			{
				sqlPart1 += "[EMPLOYEES_address_], ";
				sqlPart2 += "[EMPLOYEES_address_], ";
			}
			if (columnSet.Contains("CORPORATIONS_email_"))
			{
				sqlPart1 += "[CORPORATIONS_email_], ";
				sqlPart2 += "[CORPORATIONS_email_], ";
			}
			if (columnSet.Contains("EMPLOYEES_email_"))
			{
				sqlPart1 += "[EMPLOYEES_email_], ";
				sqlPart2 += "[EMPLOYEES_email_], ";
			}
			if (columnSet.Contains("EMPLOYEES_phone_"))
			{
				sqlPart1 += "[EMPLOYEES_phone_], ";
				sqlPart2 += "[EMPLOYEES_phone_], ";
			}
			if (columnSet.Contains("CORPORATIONS_phone_"))
			{
				sqlPart1 += "[CORPORATIONS_phone_], ";
				sqlPart2 += "[CORPORATIONS_phone_], ";
			}
			// Each Substring drops the final ", ". Because sqlPart2 starts with ") SELECT ",
			// joining the two parts closes the column list right before SELECT.
			sqlPart1 = sqlPart1.Substring(0, sqlPart1.Length - 2);
			sqlPart2 = sqlPart2.Substring(0, sqlPart2.Length - 2);
			return $"{sqlPart1}{sqlPart2} FROM @rows";
		}

		private string GetUpdateSql()
		{
            var columns = GetTableParameterColumnNames("Forms2021", "3922_tbl");
            HashSet<string> columnSet = new HashSet<string>();
            foreach (var column in columns)
            {
                columnSet.Add(column);
			}
			var sqlPart1 = "UPDATE a SET ";
			// The leading space separates the last assignment from FROM once the trailing ", " is
			// trimmed.
			var sqlPart2 = $" FROM [Forms2021].[3922] a INNER JOIN @rows b ";
			var sqlPart3 = $"ON a.[Id] = b.Id";
			if (columnSet.Contains("VOID_"))
			{
				sqlPart1 += "a.[VOID_] = b.[VOID_], ";
			}
			if (columnSet.Contains("CORRECTED_"))
			{
				sqlPart1 += "a.[CORRECTED_] = b.[CORRECTED_], ";
			}
			if (columnSet.Contains("EMPLOYEES_Name1_"))
			{
				sqlPart1 += "a.[EMPLOYEES_Name1_] = b.[EMPLOYEES_Name1_], ";
			}
			if (columnSet.Contains("EMPLOYEES_Name2_"))
			{
				sqlPart1 += "a.[EMPLOYEES_Name2_] = b.[EMPLOYEES_Name2_], ";
			}
			if (columnSet.Contains("No_shares_transferred_"))
			{
				sqlPart1 += "a.[No_shares_transferred_] = b.[No_shares_transferred_], ";
			}
			if (columnSet.Contains("EMPLOYEES_state_"))
			{
				sqlPart1 += "a.[EMPLOYEES_state_] = b.[EMPLOYEES_state_], ";
			}
			if (columnSet.Contains("EMPLOYEES_city_"))
			{
				sqlPart1 += "a.[EMPLOYEES_city_] = b.[EMPLOYEES_city_], ";
			}
			if (columnSet.Contains("EMPLOYEES_country_"))
			{
				sqlPart1 += "a.[EMPLOYEES_country_] = b.[EMPLOYEES_country_], ";
			}
			if (columnSet.Contains("EMPLOYEES_ZIP_"))
			{
				sqlPart1 += "a.[EMPLOYEES_ZIP_] = b.[EMPLOYEES_ZIP_], ";
			}
			if (columnSet.Contains("Account_number_"))
			{
				sqlPart1 += "a.[Account_number_] = b.[Account_number_], ";
			}
			if (columnSet.Contains("FMV_PerShare_exercise_date_"))
			{
				sqlPart1 += "a.[FMV_PerShare_exercise_date_] = b.[FMV_PerShare_exercise_date_], ";
			}
			if (columnSet.Contains("Date_option_exercised_"))
			{
				sqlPart1 += "a.[Date_option_exercised_] = b.[Date_option_exercised_], ";
			}
			if (columnSet.Contains("Date_option_granted_"))
			{
				sqlPart1 += "a.[Date_option_granted_] = b.[Date_option_granted_], ";
			}
			if (columnSet.Contains("CORPORATIONS_name1_"))
			{
				sqlPart1 += "a.[CORPORATIONS_name1_] = b.[CORPORATIONS_name1_], ";
			}
			if (columnSet.Contains("CORPORATIONS_city_"))
			{
				sqlPart1 += "a.[CORPORATIONS_city_] = b.[CORPORATIONS_city_], ";
			}
			if (columnSet.Contains("CORPORATIONS_state_"))
			{
				sqlPart1 += "a.[CORPORATIONS_state_] = b.[CORPORATIONS_state_], ";
			}
			if (columnSet.Contains("CORPORATIONS_country_code_"))
			{
				sqlPart1 += "a.[CORPORATIONS_country_code_] = b.[CORPORATIONS_country_code_], ";
			}
			if (columnSet.Contains("CORPORATIONS_ZIP_code_"))
			{
				sqlPart1 += "a.[CORPORATIONS_ZIP_code_] = b.[CORPORATIONS_ZIP_code_], ";
			}
			if (columnSet.Contains("CORPORATIONS_telephone_number_"))
			{
				sqlPart1 += "a.[CORPORATIONS_telephone_number_] = b.[CORPORATIONS_telephone_number_], ";
			}
			if (columnSet.Contains("CORPORATIONS_TIN_"))
			{
				sqlPart1 += "a.[CORPORATIONS_TIN_] = b.[CORPORATIONS_TIN_], ";
			}
			if (columnSet.Contains("EMPLOYEES_TIN_"))
			{
				sqlPart1 += "a.[EMPLOYEES_TIN_] = b.[EMPLOYEES_TIN_], ";
			}
			if (columnSet.Contains("Exercise_price_paid_"))
			{
				sqlPart1 += "a.[Exercise_price_paid_] = b.[Exercise_price_paid_], ";
			}
			if (columnSet.Contains("Date_title_transferred_"))
			{
				sqlPart1 += "a.[Date_title_transferred_] = b.[Date_title_transferred_], ";
			}
			if (columnSet.Contains("Exercise_price_PerShare_"))
			{
				sqlPart1 += "a.[Exercise_price_PerShare_] = b.[Exercise_price_PerShare_], ";
			}
			if (columnSet.Contains("Exercise_price_option_"))
			{
				sqlPart1 += "a.[Exercise_price_option_] = b.[Exercise_price_option_], ";
			}
			if (columnSet.Contains("CORPORATIONS_address1_"))
			{
				sqlPart1 += "a.[CORPORATIONS_address1_] = b.[CORPORATIONS_address1_], ";
			}
			if (columnSet.Contains("CORPORATIONS_address2_"))
			{
				sqlPart1 += "a.[CORPORATIONS_address2_] = b.[CORPORATIONS_address2_], ";
			}
			if (columnSet.Contains("EMPLOYEES_address_"))
			{
				sqlPart1 += "a.[EMPLOYEES_address_] = b.[EMPLOYEES_address_], ";
			}
			if (columnSet.Contains("CORPORATIONS_email_"))
			{
				sqlPart1 += "a.[CORPORATIONS_email_] = b.[CORPORATIONS_email_], ";
			}
			if (columnSet.Contains("EMPLOYEES_email_"))
			{
				sqlPart1 += "a.[EMPLOYEES_email_] = b.[EMPLOYEES_email_], ";
			}
			if (columnSet.Contains("EMPLOYEES_phone_"))
			{
				sqlPart1 += "a.[EMPLOYEES_phone_] = b.[EMPLOYEES_phone_], ";
			}
			if (columnSet.Contains("CORPORATIONS_phone_"))
			{
				sqlPart1 += "a.[CORPORATIONS_phone_] = b.[CORPORATIONS_phone_], ";
			}
			// Drops the ", " left after the last assignment.
			sqlPart1 = sqlPart1.Substring(0, sqlPart1.Length - 2);
			return $"{sqlPart1}{sqlPart2}{sqlPart3}";
		}

		private string GetSelectSql()
		{
            var columns = GetTableParameterColumnNames("Forms2021", "3922_tbl");
            HashSet<string> columnSet = new HashSet<string>();
            foreach (var column in columns)
            {
                columnSet.Add(column);
			}
			// a.[Id] is always selected because FindDataObjectUsingDataRow needs it to route each
			// row.
			var sqlPart1 = "SELECT a.[Id], ";
			var sqlPart2 = $" FROM [Forms2021].[3922] a INNER JOIN @rows b ";
			var sqlPart3 = $"ON a.[Id] = b.Id";
			if (columnSet.Contains("VOID_"))
			{
				sqlPart1 += "a.[VOID_], ";
			}
			if (columnSet.Contains("CORRECTED_"))
			{
				sqlPart1 += "a.[CORRECTED_], ";
			}
			if (columnSet.Contains("EMPLOYEES_Name1_"))
			{
				sqlPart1 += "a.[EMPLOYEES_Name1_], ";
			}
			if (columnSet.Contains("EMPLOYEES_Name2_"))
			{
				sqlPart1 += "a.[EMPLOYEES_Name2_], ";
			}
			if (columnSet.Contains("No_shares_transferred_"))
			{
				sqlPart1 += "a.[No_shares_transferred_], ";
			}
			if (columnSet.Contains("EMPLOYEES_state_"))
			{
				sqlPart1 += "a.[EMPLOYEES_state_], ";
			}
			if (columnSet.Contains("EMPLOYEES_city_"))
			{
				sqlPart1 += "a.[EMPLOYEES_city_], ";
			}
			if (columnSet.Contains("EMPLOYEES_country_"))
			{
				sqlPart1 += "a.[EMPLOYEES_country_], ";
			}
			if (columnSet.Contains("EMPLOYEES_ZIP_"))
			{
				sqlPart1 += "a.[EMPLOYEES_ZIP_], ";
			}
			if (columnSet.Contains("Account_number_"))
			{
				sqlPart1 += "a.[Account_number_], ";
			}
			if (columnSet.Contains("FMV_PerShare_exercise_date_"))
			{
				sqlPart1 += "a.[FMV_PerShare_exercise_date_], ";
			}
			if (columnSet.Contains("Date_option_exercised_"))
			{
				sqlPart1 += "a.[Date_option_exercised_], ";
			}
			if (columnSet.Contains("Date_option_granted_"))
			{
				sqlPart1 += "a.[Date_option_granted_], ";
			}
			if (columnSet.Contains("CORPORATIONS_name1_"))
			{
				sqlPart1 += "a.[CORPORATIONS_name1_], ";
			}
			if (columnSet.Contains("CORPORATIONS_city_"))
			{
				sqlPart1 += "a.[CORPORATIONS_city_], ";
			}
			if (columnSet.Contains("CORPORATIONS_state_"))
			{
				sqlPart1 += "a.[CORPORATIONS_state_], ";
			}
			if (columnSet.Contains("CORPORATIONS_country_code_"))
			{
				sqlPart1 += "a.[CORPORATIONS_country_code_], ";
			}
			if (columnSet.Contains("CORPORATIONS_ZIP_code_"))
			{
				sqlPart1 += "a.[CORPORATIONS_ZIP_code_], ";
			}
			if (columnSet.Contains("CORPORATIONS_telephone_number_"))
			{
				sqlPart1 += "a.[CORPORATIONS_telephone_number_], ";
			}
			if (columnSet.Contains("CORPORATIONS_TIN_"))
			{
				sqlPart1 += "a.[CORPORATIONS_TIN_], ";
			}
			if (columnSet.Contains("EMPLOYEES_TIN_"))
			{
				sqlPart1 += "a.[EMPLOYEES_TIN_], ";
			}
			if (columnSet.Contains("Exercise_price_paid_"))
			{
				sqlPart1 += "a.[Exercise_price_paid_], ";
			}
			if (columnSet.Contains("Date_title_transferred_"))
			{
				sqlPart1 += "a.[Date_title_transferred_], ";
			}
			if (columnSet.Contains("Exercise_price_PerShare_"))
			{
				sqlPart1 += "a.[Exercise_price_PerShare_], ";
			}
			if (columnSet.Contains("Exercise_price_option_"))
			{
				sqlPart1 += "a.[Exercise_price_option_], ";
			}
			if (columnSet.Contains("CORPORATIONS_address1_"))
			{
				sqlPart1 += "a.[CORPORATIONS_address1_], ";
			}
			if (columnSet.Contains("CORPORATIONS_address2_"))
			{
				sqlPart1 += "a.[CORPORATIONS_address2_], ";
			}
			if (columnSet.Contains("EMPLOYEES_address_"))
			{
				sqlPart1 += "a.[EMPLOYEES_address_], ";
			}
			if (columnSet.Contains("CORPORATIONS_email_"))
			{
				sqlPart1 += "a.[CORPORATIONS_email_], ";
			}
			if (columnSet.Contains("EMPLOYEES_email_"))
			{
				sqlPart1 += "a.[EMPLOYEES_email_], ";
			}
			if (columnSet.Contains("EMPLOYEES_phone_"))
			{
				sqlPart1 += "a.[EMPLOYEES_phone_], ";
			}
			if (columnSet.Contains("CORPORATIONS_phone_"))
			{
				sqlPart1 += "a.[CORPORATIONS_phone_], ";
			}
			// Drops the trailing ", "; sqlPart2 starts with a space, so FROM stays separated.
			sqlPart1 = sqlPart1.Substring(0, sqlPart1.Length - 2);
			return $"{sqlPart1}{sqlPart2}{sqlPart3}";
		}

		private string GetDeleteSql()
		{
			var sqlPart1 = "DELETE a ";
			var sqlPart2 = "FROM [Forms2021].[3922] a INNER JOIN @rows b ";
			var sqlPart3 = "ON a.[Id] = b.Id";
			return $"{sqlPart1}{sqlPart2}{sqlPart3}";
		}

		/// <summary>
		/// Returns the column names of a user-defined table type in column_id order, read from
		/// sys.table_types, sys.columns and sys.schemas. The first non-empty result is cached and
		/// returned by every later call from any instance, whatever schema and type name are
		/// passed. An empty result is not cached, so a missing type is looked up again on the next
		/// call.
		/// </summary>
		public List<string> GetTableParameterColumnNames(string schemaName, string tableTypeName)
		{
			// Returns the shared cached list itself, so a caller that changes it changes what
			// every statement builder sees.
			if (_tableColumnNames.Count > 0) { return _tableColumnNames; }

			// Needs _connection to be set already. If this opens the connection, it stays open for
			// the commands that follow.
			if (_connection.State == ConnectionState.Closed)
			{
				_connection.Open();
			}

			var columns = new List<string>();

			var query = $@"SELECT c.name AS ColumnName
                FROM sys.table_types tt
                	INNER JOIN sys.columns c ON c.object_id = tt.type_table_object_id
                	INNER JOIN sys.schemas s ON tt.schema_id=s.schema_id
                WHERE tt.name=@tableTypeName
                	AND s.name=@schemaName
                	ORDER BY tt.name, c.column_id";

			using (SqlCommand command = new SqlCommand())
			{
                // Same transaction rule as the other commands, since this query can run while a
                // transaction is pending.
                if (_transaction != null)
                {
					command.Transaction = _transaction;
                }
				command.Connection = _connection;
				command.CommandType = CommandType.Text;
				command.CommandText = query;
				// Schema and type names are passed as parameters rather than spliced into the
				// query text.
				command.Parameters.AddWithValue("tableTypeName", tableTypeName);
				command.Parameters.AddWithValue("schemaName", schemaName);

				using (SqlDataAdapter adapter = new SqlDataAdapter(command))
				{
					DataSet dataSet = new DataSet();
					adapter.Fill(dataSet);
					var table = dataSet.Tables[0];

					foreach (DataRow row in table.Rows)
					{
						columns.Add(row["ColumnName"].ToString());
					}
				}
			}
			// The cache is assigned only after the whole read succeeds, so an exception during the
			// query leaves it as it was.
			_tableColumnNames = columns;
			return columns;
		}
	}
}
