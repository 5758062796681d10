/*
 * Moves 5498-ESA form records between in-memory objects and the [Forms2021].[5498-ESA] SQL Server
 * table. Every batch travels as one table-valued parameter named @rows. A caller must call
 * SetConnection first. Each Select, Insert, Update or Delete call then keeps only the items that
 * implement I_5498_ESA, copies them into a DataTable shaped like the Forms2021.5498-ESA_tbl table
 * type, and runs one generated statement joined on Id. The DataTable layout and the SQL text both
 * follow that table type's column list, which is read from the server catalog on first use and
 * cached in a static list shared by all instances. Select then copies the returned rows back onto
 * the same objects, matched by Id through a dictionary rebuilt before each run, and errors raised
 * while a statement runs come back as a failed DatabaseOperationResult instead of being thrown.
 */
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;


namespace RalriTo.Forms2021
{
    [FormType("5498-ESA")]
	[FormYear(2021)]
	[DataOperations]
	public class _5498_ESA_DatabaseOperations : IDatabaseOperations
    {
        /// <summary>
        /// Set only by SetConnection, and CheckConnection treats null as not yet configured. The
        /// execute methods open this connection when it is closed but never close it, so its
        /// lifetime belongs to whoever supplied it.
        /// </summary>
        private SqlConnection _connection = null;
        /// <summary>
        /// Optional. When it is non-null it is attached to every command built here, including the
        /// catalog query, so all statements run inside the caller's transaction.
        /// </summary>
        private SqlTransaction _transaction = null;
		
		private Func<string, string> _encrypt;
		
		private Func<string, string> _decrypt;
		
		public void SetEncryptionMethods(Func<string, string> encrypt, Func<string, string> decrypt)
		{
			_encrypt = encrypt;
			_decrypt = decrypt;
		}
		
        /// <summary>
        /// Must run before Select, Insert, Update or Delete. It copies the two references out of
        /// the wrapper once, so if the wrapper's properties are reassigned later, this instance
        /// keeps the old ones.
        /// </summary>
        public void SetConnection(IDatabaseConnection connection)
        {
            this._connection = connection.Connection;
            this._transaction = connection.Transaction;
        }
        
        /// <summary>
        /// Builds the SELECT, indexes the items by Id, then runs the query and overwrites each
        /// matching item's fields with the stored values. The returned result only signals success;
        /// the data itself arrives in the passed objects.
        /// </summary>
        public DatabaseOperationResult Select(List<object> dataItems)
        {
            this.CheckConnection();
            string sql = GetSelectSql();
			// The dictionary must be filled before ExecuteData, which looks up each result row's
			// Id in it. Duplicate Ids among the items make ToDictionary throw here, outside
			// ExecuteData's try block, so that error reaches the caller as an exception.
			FillDictionary(ChangeListType(dataItems));
            // ChangeListType runs again and gives a new list over the same object references, so
            // the objects written back are the ones just indexed.
            return ExecuteData(ChangeListType(dataItems), sql);
        }

        public DatabaseOperationResult Insert(List<object> dataItems)
        {
            this.CheckConnection();
            string sql = GetInsertSql();
            return ExecuteSql(ChangeListType(dataItems), sql);
        }

        /// <summary>
        /// Updates only rows whose Id matches an item. Items with no matching row are skipped by
        /// the inner join, and the result does not report how many rows changed.
        /// </summary>
        public DatabaseOperationResult Update(List<object> dataItems)
        {
            this.CheckConnection();
            string sql = GetUpdateSql();
			// Duplicate Ids make FillDictionary throw before any SQL is built into a command.
			FillDictionary(ChangeListType(dataItems));
            return ExecuteSql(ChangeListType(dataItems), sql);
        }

        public DatabaseOperationResult Delete(List<object> dataItems)
        {
            this.CheckConnection();
            string sql = GetDeleteSql();
			FillDictionary(ChangeListType(dataItems));
            return ExecuteSql(ChangeListType(dataItems), sql);
        }

        /// <summary>
        /// Keeps the entries whose runtime type implements I_5498_ESA and drops the rest without
        /// error; a null entry makes GetType throw. Example: a list holding one I_5498_ESA item and
        /// one string yields a one-item list.
        /// </summary>
        private List<I_5498_ESA> ChangeListType(List<object> objects)
        {
            Type type = typeof(I_5498_ESA);
            List<I_5498_ESA> list = objects.Where(q => type.IsAssignableFrom(q.GetType())).Select(q => (I_5498_ESA)q).ToList();
            return list;
        }
		
		/// <summary>
		/// Uses the same filter as ChangeListType but returns the matches as plain objects, so a
		/// caller can see which items in a mixed list this class acts on.
		/// </summary>
		public List<object> ExtractOperableItems(List<object> objects)
		{
            Type type = typeof(I_5498_ESA);
            List<object> list = objects.Where(q => type.IsAssignableFrom(q.GetType())).ToList();
			return list;
		}

        /// <summary>
        /// Guards every public data operation. It checks only for null, not whether the connection
        /// is open, because the execute methods open a closed connection themselves.
        /// </summary>
        private void CheckConnection()
        {
            if (this._connection == null)
            {
                throw new Exception("SetConnection must be called before other methods");
            }
        }
		
		private void ClearDictionaries()
		{
			_IdDataObjectDict.Clear();
		}
		
		/// <summary>
		/// Maps Id to item for the current call. FillDictionary replaces it wholesale, so it
		/// reflects only the latest Select, Update or Delete batch.
		/// </summary>
		private Dictionary<long, I_5498_ESA> _IdDataObjectDict = new Dictionary<long, I_5498_ESA>();
		
		private Dictionary<Guid, I_5498_ESA> _ObjectIdDataObjectDict = new Dictionary<Guid, I_5498_ESA>();
		
        private void FillDictionary(List<I_5498_ESA> dataItems)
		{
			ClearDictionaries();
			// ToDictionary builds a fresh dictionary that replaces the cleared one. An item not
			// implementing IId throws InvalidCastException, and two items sharing an Id throw
			// ArgumentException; in both cases the field is left holding the just-cleared, empty
			// dictionary.
			_IdDataObjectDict = dataItems.ToDictionary(x => ((IId)x).Id, x => x);
		}

        /// <summary>
        /// Runs a query that must return an Id column plus the selected fields, then writes each
        /// returned row onto the item with the same Id, in the order the server returns the rows.
        /// </summary>
        private DatabaseOperationResult ExecuteData(List<I_5498_ESA> dataItems, string sql)
        {
            // Only a Closed connection is opened, and it stays open after the call;
            // SqlDataAdapter.Fill leaves an already open connection open.
            if (this._connection.State == ConnectionState.Closed)
            {
                this._connection.Open();
            }
            DatabaseOperationResult databaseResult;
            // The command is disposed when the using block ends; the shared connection is not.
            using (SqlCommand command = new SqlCommand())
            {
                // SqlClient refuses to run a command on a connection with a pending local
                // transaction unless that transaction is attached, so it is set whenever one was
                // supplied.
                if (this._transaction != null)
                {
                    command.Transaction = this._transaction;
                }
                command.Connection = this._connection;
                command.CommandType = CommandType.Text;
                command.CommandText = sql;
                // The table-valued parameter is built outside the try block. Errors there,
                // including a failed catalog lookup, therefore propagate as exceptions rather than
                // as a failed result.
                var tableValue = GetDataIntoTableValue(dataItems);
                // Structured plus TypeName sends the DataTable as a table-valued parameter of the
                // server type Forms2021.5498-ESA_tbl, which the SQL names @rows. DataTable columns
                // are matched to the type's columns by position, which is why the table is built
                // in catalog column order.
                var parameter = new SqlParameter("@rows", SqlDbType.Structured)
                {
                    Value = tableValue,
                    TypeName = "Forms2021.5498-ESA_tbl"
                };
                command.Parameters.Add(parameter);
                try
                {
                    using (SqlDataAdapter adapter = new SqlDataAdapter(command))
                    {
                        DataSet dataSet = new DataSet();
                        // Fill runs the whole SELECT and buffers its output, and only the first
                        // result set is read.
                        adapter.Fill(dataSet);
                        DataTable table = dataSet.Tables[0];
                        foreach (DataRow row in table.Rows)
                        {
                            I_5498_ESA dataObject = FindDataObjectUsingDataRow(row);
                            // A returned row whose Id is not in the batch stops the mapping. The
                            // exception is caught below and reported as a failure, but items
                            // already filled from earlier rows keep their new values.
                            if (dataObject == null)
                            {
                                throw new Exception("Value not found when mapping results");
                            }
                            FillObjectFromDataRow(row, dataObject);
                        }
                    }
                    // A success result carries no exception and an empty SQL string, and the
                    // caller receives no row count.
                    databaseResult = new DatabaseOperationResult(true, null, "");
                }
                catch (Exception ex)
                {
                    // Any exception from running or mapping becomes a failed result holding the
                    // exception and the SQL text. Callers must inspect the result rather than wait
                    // for a throw.
                    databaseResult = new DatabaseOperationResult(false, ex, sql);
                }
            }
            return databaseResult;
        }
		
		private I_5498_ESA FindDataObjectUsingDataRow(DataRow row)
		{
            // The cast unboxes, so the column must come back as bigint. A NULL or any other type
            // throws InvalidCastException, which ExecuteData reports as a failed result.
            var id = (long)row["Id"];
            if (this._IdDataObjectDict.ContainsKey(id))
            {
                return this._IdDataObjectDict[id];
            }
			// Null tells ExecuteData that the row matches no item in the batch.
			return null;
		}
		
        /// <summary>
        /// Copies one result row onto an item, setting only the fields whose names are among the
        /// cached table-type columns. The check uses the table type, not the result set; this works
        /// because GetSelectSql selects the same known columns from the same list.
        /// </summary>
        private void FillObjectFromDataRow(DataRow row, I_5498_ESA dataObject)
        {
            // The list is normally cached after the first lookup, so this does not query the
            // server for every row.
            var columnNames = GetTableParameterColumnNames("Forms2021", "5498-ESA_tbl");
            HashSet<string> columnNamesSet = new HashSet<string>();
            foreach (var columnName in columnNames)
            {
                columnNamesSet.Add(columnName);
            }
            ((IId)dataObject).Id = row.Field<long>("Id");
            if (columnNamesSet.Contains("VOID_"))
            {
                // Field with a nullable type turns a database NULL into null, whereas the
                // non-nullable long used for Id would throw on NULL.
                dataObject.VOID_ = row.Field<bool?>("VOID_");
            }
            if (columnNamesSet.Contains("CORRECTED_"))
            {
                dataObject.CORRECTED_ = row.Field<bool?>("CORRECTED_");
            }
            if (columnNamesSet.Contains("Account_number_"))
            {
                dataObject.Account_number_ = row.Field<string>("Account_number_");
            }
            if (columnNamesSet.Contains("Coverdell_ESA_contributions_"))
            {
                // Read as decimal?, so the query must return a decimal column here; a value of
                // another numeric type such as float makes Field throw InvalidCastException.
                dataObject.Coverdell_ESA_contributions_ = row.Field<decimal?>("Coverdell_ESA_contributions_");
            }
            if (columnNamesSet.Contains("Rollover_contributions_"))
            {
                dataObject.Rollover_contributions_ = row.Field<decimal?>("Rollover_contributions_");
            }
            if (columnNamesSet.Contains("TRUSTEES_TIN_"))
            {
                dataObject.TRUSTEES_TIN_ = row.Field<string>("TRUSTEES_TIN_");
            }
            if (columnNamesSet.Contains("BENEFICIARYS_TIN_"))
            {
                dataObject.BENEFICIARYS_TIN_ = row.Field<string>("BENEFICIARYS_TIN_");
            }
            if (columnNamesSet.Contains("BENEFICIARYS_Name1_"))
            {
                dataObject.BENEFICIARYS_Name1_ = row.Field<string>("BENEFICIARYS_Name1_");
            }
            if (columnNamesSet.Contains("BENEFICIARYS_Name2_"))
            {
                dataObject.BENEFICIARYS_Name2_ = row.Field<string>("BENEFICIARYS_Name2_");
            }
            if (columnNamesSet.Contains("BENEFICIARYS_address_"))
            {
                dataObject.BENEFICIARYS_address_ = row.Field<string>("BENEFICIARYS_address_");
            }
            if (columnNamesSet.Contains("BENEFICIARYS_city_"))
            {
                dataObject.BENEFICIARYS_city_ = row.Field<string>("BENEFICIARYS_city_");
            }
            if (columnNamesSet.Contains("BENEFICIARYS_state_"))
            {
                dataObject.BENEFICIARYS_state_ = row.Field<string>("BENEFICIARYS_state_");
            }
            if (columnNamesSet.Contains("BENEFICIARYS_country_"))
            {
                dataObject.BENEFICIARYS_country_ = row.Field<string>("BENEFICIARYS_country_");
            }
            if (columnNamesSet.Contains("BENEFICIARYS_ZIP_"))
            {
                dataObject.BENEFICIARYS_ZIP_ = row.Field<string>("BENEFICIARYS_ZIP_");
            }
            if (columnNamesSet.Contains("TRUSTEES_name1_"))
            {
                dataObject.TRUSTEES_name1_ = row.Field<string>("TRUSTEES_name1_");
            }
            if (columnNamesSet.Contains("TRUSTEES_name2_"))
            {
                dataObject.TRUSTEES_name2_ = row.Field<string>("TRUSTEES_name2_");
            }
            if (columnNamesSet.Contains("TRUSTEES_address1_"))
            {
                dataObject.TRUSTEES_address1_ = row.Field<string>("TRUSTEES_address1_");
            }
            if (columnNamesSet.Contains("TRUSTEES_address2_"))
            {
                dataObject.TRUSTEES_address2_ = row.Field<string>("TRUSTEES_address2_");
            }
            if (columnNamesSet.Contains("TRUSTEES_city_"))
            {
                dataObject.TRUSTEES_city_ = row.Field<string>("TRUSTEES_city_");
            }
            if (columnNamesSet.Contains("TRUSTEES_state_"))
            {
                dataObject.TRUSTEES_state_ = row.Field<string>("TRUSTEES_state_");
            }
            if (columnNamesSet.Contains("TRUSTEES_country_code_"))
            {
                dataObject.TRUSTEES_country_code_ = row.Field<string>("TRUSTEES_country_code_");
            }
            if (columnNamesSet.Contains("TRUSTEES_ZIP_code_"))
            {
                dataObject.TRUSTEES_ZIP_code_ = row.Field<string>("TRUSTEES_ZIP_code_");
            }
            if (columnNamesSet.Contains("TRUSTEES_telephone_number_"))
            {
                dataObject.TRUSTEES_telephone_number_ = row.Field<string>("TRUSTEES_telephone_number_");
            }
            if (columnNamesSet.Contains("TRUSTEES_email_"))
            {
                dataObject.TRUSTEES_email_ = row.Field<string>("TRUSTEES_email_");
            }
            if (columnNamesSet.Contains("BENEFICIARYS_email_"))
            {
                dataObject.BENEFICIARYS_email_ = row.Field<string>("BENEFICIARYS_email_");
            }
            if (columnNamesSet.Contains("BENEFICIARYS_phone_"))
            {
                dataObject.BENEFICIARYS_phone_ = row.Field<string>("BENEFICIARYS_phone_");
            }
        }

        /// <summary>
        /// Runs a statement that returns no rows, used by Insert, Update and Delete. Connection
        /// opening and transaction attachment work the same way as in ExecuteData.
        /// </summary>
        private DatabaseOperationResult ExecuteSql(List<I_5498_ESA> dataItems, string sql)
        {
            if (this._connection.State == ConnectionState.Closed)
            {
                this._connection.Open();
            }
            DatabaseOperationResult databaseResult;
            using (SqlCommand command = new SqlCommand())
            {
                if (this._transaction != null)
                {
                    command.Transaction = this._transaction;
                }
                command.Connection = this._connection;
                command.CommandType = CommandType.Text;
                command.CommandText = sql;
                var tableValue = GetDataIntoTableValue(dataItems);
                var parameter = new SqlParameter("@rows", SqlDbType.Structured)
                {
                    Value = tableValue,
                    TypeName = "Forms2021.5498-ESA_tbl"
                };
                command.Parameters.Add(parameter);
                try
                {
                    // The affected-row count from ExecuteNonQuery is discarded, so an UPDATE or
                    // DELETE that matches nothing still reports success.
                    command.ExecuteNonQuery();
                    databaseResult = new DatabaseOperationResult(true, null, "");
                }
                catch (Exception ex)
                {
                    // The SQL text is returned for diagnosis. Because the values travel in @rows,
                    // that text contains no item data.
                    databaseResult = new DatabaseOperationResult(false, ex, sql);
                }
            }
            return databaseResult;
        }

        private DataTable GetDataIntoTableValue(List<I_5498_ESA> dataItems)
        {
            var table = new DataTable();
            // The columns hold text: amounts and dates are written in the invariant culture, which the server reads.
            table.ColumnChanging += (sender, e) => e.ProposedValue = (e.ProposedValue as IFormattable)?.ToString(null, System.Globalization.CultureInfo.InvariantCulture) ?? e.ProposedValue;
            var columnNames = GetTableParameterColumnNames("Forms2021", "5498-ESA_tbl");
            HashSet<string> columnNamesSet = new HashSet<string>();
            foreach (var columnName in columnNames)
            {
                // Columns.Add with only a name creates a string column, so every value is sent as
                // text, in the column_id order from the catalog.
                table.Columns.Add(columnName);
				columnNamesSet.Add(columnName);
            }
            // An empty item list yields a table with columns but no rows. Every statement then
            // runs, touches nothing and reports success.
            foreach (var dataItem in dataItems)
            {
                DataRow row = table.NewRow();
                // Id is written without checking the column set, so the table type must have an Id
                // column or this indexer throws ArgumentException. Through the ColumnChanging
                // handler, an Id of 42 is stored as the string "42".
                row["Id"] = ((IId)dataItem).Id;
                if (columnNamesSet.Contains("VOID_"))
                {
                    // A null flag is written as DBNull.Value so the server receives SQL NULL. A
                    // set bool is not IFormattable, so the handler passes it through unchanged for
                    // the string column to convert.
                    if (dataItem.VOID_ != null)
                    {
                        row["VOID_"] = dataItem.VOID_;
                    }
                    else
                    {
                        row["VOID_"] = DBNull.Value;
                    }
                }
                if (columnNamesSet.Contains("CORRECTED_"))
                {
                    if (dataItem.CORRECTED_ != null)
                    {
                        row["CORRECTED_"] = dataItem.CORRECTED_;
                    }
                    else
                    {
                        row["CORRECTED_"] = DBNull.Value;
                    }
                }
                if (columnNamesSet.Contains("Account_number_"))
                {
                    row["Account_number_"] = dataItem.Account_number_;
                }
                if (columnNamesSet.Contains("Coverdell_ESA_contributions_"))
                {
                    // A set amount passes through the ColumnChanging handler: 1234.5m is stored as
                    // "1234.5" even when the current culture would write "1234,5". A null amount
                    // becomes DBNull.Value.
                    if (dataItem.Coverdell_ESA_contributions_ != null)
                    {
                        row["Coverdell_ESA_contributions_"] = dataItem.Coverdell_ESA_contributions_;
                    }
                    else
                    {
                        row["Coverdell_ESA_contributions_"] = DBNull.Value;
                    }
                }
                if (columnNamesSet.Contains("Rollover_contributions_"))
                {
                    if (dataItem.Rollover_contributions_ != null)
                    {
                        row["Rollover_contributions_"] = dataItem.Rollover_contributions_;
                    }
                    else
                    {
                        row["Rollover_contributions_"] = DBNull.Value;
                    }
                }
                if (columnNamesSet.Contains("TRUSTEES_TIN_"))
                {
                    row["TRUSTEES_TIN_"] = dataItem.TRUSTEES_TIN_;
                }
                if (columnNamesSet.Contains("BENEFICIARYS_TIN_"))
                {
                    row["BENEFICIARYS_TIN_"] = dataItem.BENEFICIARYS_TIN_;
                }
                if (columnNamesSet.Contains("BENEFICIARYS_Name1_"))
                {
                    row["BENEFICIARYS_Name1_"] = dataItem.BENEFICIARYS_Name1_;
                }
                if (columnNamesSet.Contains("BENEFICIARYS_Name2_"))
                {
                    row["BENEFICIARYS_Name2_"] = dataItem.BENEFICIARYS_Name2_;
                }
                if (columnNamesSet.Contains("BENEFICIARYS_address_"))
                {
                    row["BENEFICIARYS_address_"] = dataItem.BENEFICIARYS_address_;
                }
                if (columnNamesSet.Contains("BENEFICIARYS_city_"))
                {
                    row["BENEFICIARYS_city_"] = dataItem.BENEFICIARYS_city_;
                }
                if (columnNamesSet.Contains("BENEFICIARYS_state_"))
                {
                    row["BENEFICIARYS_state_"] = dataItem.BENEFICIARYS_state_;
                }
                if (columnNamesSet.Contains("BENEFICIARYS_country_"))
                {
                    row["BENEFICIARYS_country_"] = dataItem.BENEFICIARYS_country_;
                }
                if (columnNamesSet.Contains("BENEFICIARYS_ZIP_"))
                {
                    row["BENEFICIARYS_ZIP_"] = dataItem.BENEFICIARYS_ZIP_;
                }
                if (columnNamesSet.Contains("TRUSTEES_name1_"))
                {
                    row["TRUSTEES_name1_"] = dataItem.TRUSTEES_name1_;
                }
                if (columnNamesSet.Contains("TRUSTEES_name2_"))
                {
                    row["TRUSTEES_name2_"] = dataItem.TRUSTEES_name2_;
                }
                if (columnNamesSet.Contains("TRUSTEES_address1_"))
                {
                    row["TRUSTEES_address1_"] = dataItem.TRUSTEES_address1_;
                }
                if (columnNamesSet.Contains("TRUSTEES_address2_"))
                {
                    row["TRUSTEES_address2_"] = dataItem.TRUSTEES_address2_;
                }
                if (columnNamesSet.Contains("TRUSTEES_city_"))
                {
                    row["TRUSTEES_city_"] = dataItem.TRUSTEES_city_;
                }
                if (columnNamesSet.Contains("TRUSTEES_state_"))
                {
                    row["TRUSTEES_state_"] = dataItem.TRUSTEES_state_;
                }
                if (columnNamesSet.Contains("TRUSTEES_country_code_"))
                {
                    row["TRUSTEES_country_code_"] = dataItem.TRUSTEES_country_code_;
                }
                if (columnNamesSet.Contains("TRUSTEES_ZIP_code_"))
                {
                    row["TRUSTEES_ZIP_code_"] = dataItem.TRUSTEES_ZIP_code_;
                }
                if (columnNamesSet.Contains("TRUSTEES_telephone_number_"))
                {
                    row["TRUSTEES_telephone_number_"] = dataItem.TRUSTEES_telephone_number_;
                }
                if (columnNamesSet.Contains("TRUSTEES_email_"))
                {
                    row["TRUSTEES_email_"] = dataItem.TRUSTEES_email_;
                }
                if (columnNamesSet.Contains("BENEFICIARYS_email_"))
                {
                    row["BENEFICIARYS_email_"] = dataItem.BENEFICIARYS_email_;
                }
                if (columnNamesSet.Contains("BENEFICIARYS_phone_"))
                {
                    row["BENEFICIARYS_phone_"] = dataItem.BENEFICIARYS_phone_;
                }
                // The row joins the table only after all of its fields are set, and the finished
                // table is returned to be sent as @rows.
                table.Rows.Add(row);
            }
            return table;
        }

        private string GetInsertSql()
        {
            var columnNames = GetTableParameterColumnNames("Forms2021", "5498-ESA_tbl");
            HashSet<string> columnNamesSet = new HashSet<string>();
            foreach (var columnName in columnNames)
            {
                columnNamesSet.Add(columnName);
            }
            string sql = "INSERT INTO [Forms2021].[5498-ESA] (";
            string sql2 = ") SELECT ";
            // Id always leads both lists, so neither list is empty and the trim below always has a
            // trailing ", " to cut.
            sql += "[Id], ";
            sql2 += "[Id], ";
            if (columnNamesSet.Contains("VOID_"))
            {
                sql += "[VOID_], ";
                sql2 += "[VOID_], ";
            }
            if (columnNamesSet.Contains("CORRECTED_"))
            {
                sql += "[CORRECTED_], ";
                sql2 += "[CORRECTED_], ";
            }
            if (columnNamesSet.Contains("Account_number_"))
            {
                sql += "[Account_number_], ";
                sql2 += "[Account_number_], ";
            }
            if (columnNamesSet.Contains("Coverdell_ESA_contributions_"))
            {
                sql += "[Coverdell_ESA_contributions_], ";
                sql2 += "[Coverdell_ESA_contributions_], ";
            }
            if (columnNamesSet.Contains("Rollover_contributions_"))
            {
                sql += "[Rollover_contributions_], ";
                sql2 += "[Rollover_contributions_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_TIN_"))
            {
                sql += "[TRUSTEES_TIN_], ";
                sql2 += "[TRUSTEES_TIN_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_TIN_"))
            {
                sql += "[BENEFICIARYS_TIN_], ";
                sql2 += "[BENEFICIARYS_TIN_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_Name1_"))
            {
                sql += "[BENEFICIARYS_Name1_], ";
                sql2 += "[BENEFICIARYS_Name1_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_Name2_"))
            {
                sql += "[BENEFICIARYS_Name2_], ";
                sql2 += "[BENEFICIARYS_Name2_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_address_"))
            {
                sql += "[BENEFICIARYS_address_], ";
                sql2 += "[BENEFICIARYS_address_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_city_"))
            {
                sql += "[BENEFICIARYS_city_], ";
                sql2 += "[BENEFICIARYS_city_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_state_"))
            {
                sql += "[BENEFICIARYS_state_], ";
                sql2 += "[BENEFICIARYS_state_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_country_"))
            {
                sql += "[BENEFICIARYS_country_], ";
                sql2 += "[BENEFICIARYS_country_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_ZIP_"))
            {
                sql += "[BENEFICIARYS_ZIP_], ";
                sql2 += "[BENEFICIARYS_ZIP_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_name1_"))
            {
                sql += "[TRUSTEES_name1_], ";
                sql2 += "[TRUSTEES_name1_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_name2_"))
            {
                sql += "[TRUSTEES_name2_], ";
                sql2 += "[TRUSTEES_name2_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_address1_"))
            {
                sql += "[TRUSTEES_address1_], ";
                sql2 += "[TRUSTEES_address1_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_address2_"))
            {
                sql += "[TRUSTEES_address2_], ";
                sql2 += "[TRUSTEES_address2_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_city_"))
            {
                sql += "[TRUSTEES_city_], ";
                sql2 += "[TRUSTEES_city_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_state_"))
            {
                sql += "[TRUSTEES_state_], ";
                sql2 += "[TRUSTEES_state_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_country_code_"))
            {
                sql += "[TRUSTEES_country_code_], ";
                sql2 += "[TRUSTEES_country_code_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_ZIP_code_"))
            {
                sql += "[TRUSTEES_ZIP_code_], ";
                sql2 += "[TRUSTEES_ZIP_code_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_telephone_number_"))
            {
                sql += "[TRUSTEES_telephone_number_], ";
                sql2 += "[TRUSTEES_telephone_number_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_email_"))
            {
                sql += "[TRUSTEES_email_], ";
                sql2 += "[TRUSTEES_email_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_email_"))
            {
                sql += "[BENEFICIARYS_email_], ";
                sql2 += "[BENEFICIARYS_email_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_phone_"))
            {
                sql += "[BENEFICIARYS_phone_], ";
                sql2 += "[BENEFICIARYS_phone_], ";
            }
            // Each list ends with ", ". Cutting the last two characters turns "... [VOID_], " into
            // "... [VOID_]" before the two halves are joined.
            sql = sql.Substring(0, sql.Length - 2);
            sql2 = sql2.Substring(0, sql2.Length - 2);
            string tsql = sql + sql2 + " FROM @rows";
            return tsql;
        }

        private string GetUpdateSql()
        {
            var columnNames = GetTableParameterColumnNames("Forms2021", "5498-ESA_tbl");
            HashSet<string> columnNamesSet = new HashSet<string>();
            foreach (var columnName in columnNames)
            {
                columnNamesSet.Add(columnName);
            }
            string sql = "UPDATE a SET ";
            string sql2 = " FROM [Forms2021].[5498-ESA] a INNER JOIN @rows b ";
            // The join limits the update to rows whose Id is in @rows; a row in @rows whose Id is
            // absent from the table changes nothing.
            string sql3 = "ON a.[Id] = b.Id";
            if (columnNamesSet.Contains("VOID_"))
            {
                sql += "a.[VOID_] = b.[VOID_], ";
            }
            if (columnNamesSet.Contains("CORRECTED_"))
            {
                sql += "a.[CORRECTED_] = b.[CORRECTED_], ";
            }
            if (columnNamesSet.Contains("Account_number_"))
            {
                sql += "a.[Account_number_] = b.[Account_number_], ";
            }
            if (columnNamesSet.Contains("Coverdell_ESA_contributions_"))
            {
                sql += "a.[Coverdell_ESA_contributions_] = b.[Coverdell_ESA_contributions_], ";
            }
            if (columnNamesSet.Contains("Rollover_contributions_"))
            {
                sql += "a.[Rollover_contributions_] = b.[Rollover_contributions_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_TIN_"))
            {
                sql += "a.[TRUSTEES_TIN_] = b.[TRUSTEES_TIN_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_TIN_"))
            {
                sql += "a.[BENEFICIARYS_TIN_] = b.[BENEFICIARYS_TIN_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_Name1_"))
            {
                sql += "a.[BENEFICIARYS_Name1_] = b.[BENEFICIARYS_Name1_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_Name2_"))
            {
                sql += "a.[BENEFICIARYS_Name2_] = b.[BENEFICIARYS_Name2_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_address_"))
            {
                sql += "a.[BENEFICIARYS_address_] = b.[BENEFICIARYS_address_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_city_"))
            {
                sql += "a.[BENEFICIARYS_city_] = b.[BENEFICIARYS_city_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_state_"))
            {
                sql += "a.[BENEFICIARYS_state_] = b.[BENEFICIARYS_state_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_country_"))
            {
                sql += "a.[BENEFICIARYS_country_] = b.[BENEFICIARYS_country_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_ZIP_"))
            {
                sql += "a.[BENEFICIARYS_ZIP_] = b.[BENEFICIARYS_ZIP_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_name1_"))
            {
                sql += "a.[TRUSTEES_name1_] = b.[TRUSTEES_name1_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_name2_"))
            {
                sql += "a.[TRUSTEES_name2_] = b.[TRUSTEES_name2_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_address1_"))
            {
                sql += "a.[TRUSTEES_address1_] = b.[TRUSTEES_address1_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_address2_"))
            {
                sql += "a.[TRUSTEES_address2_] = b.[TRUSTEES_address2_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_city_"))
            {
                sql += "a.[TRUSTEES_city_] = b.[TRUSTEES_city_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_state_"))
            {
                sql += "a.[TRUSTEES_state_] = b.[TRUSTEES_state_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_country_code_"))
            {
                sql += "a.[TRUSTEES_country_code_] = b.[TRUSTEES_country_code_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_ZIP_code_"))
            {
                sql += "a.[TRUSTEES_ZIP_code_] = b.[TRUSTEES_ZIP_code_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_telephone_number_"))
            {
                sql += "a.[TRUSTEES_telephone_number_] = b.[TRUSTEES_telephone_number_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_email_"))
            {
                sql += "a.[TRUSTEES_email_] = b.[TRUSTEES_email_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_email_"))
            {
                sql += "a.[BENEFICIARYS_email_] = b.[BENEFICIARYS_email_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_phone_"))
            {
                sql += "a.[BENEFICIARYS_phone_] = b.[BENEFICIARYS_phone_], ";
            }
            // Removes the ", " left by the last assignment before the FROM clause is appended.
            sql = sql.Substring(0, sql.Length - 2);
            string tsql = sql + sql2 + sql3;
            return tsql;
        }

        /// <summary>
        /// Builds the query used by Select: a.[Id] first, then each known column present in the
        /// table type. FillObjectFromDataRow reads back exactly this set.
        /// </summary>
        private string GetSelectSql()
        {
            var columnNames = GetTableParameterColumnNames("Forms2021", "5498-ESA_tbl");
            HashSet<string> columnNamesSet = new HashSet<string>();
            foreach (var columnName in columnNames)
            {
                columnNamesSet.Add(columnName);
            }
            string sql = "SELECT a.[Id], ";
            // Reading through alias a returns the stored values, while the inner join with b
            // limits the result to the Ids sent in @rows.
            string sql2 = " FROM [Forms2021].[5498-ESA] a INNER JOIN @rows b ";
            string sql3 = "ON a.[Id] = b.Id";
            if (columnNamesSet.Contains("VOID_"))
            {
                sql += "a.[VOID_], ";
            }
            if (columnNamesSet.Contains("CORRECTED_"))
            {
                sql += "a.[CORRECTED_], ";
            }
            if (columnNamesSet.Contains("Account_number_"))
            {
                sql += "a.[Account_number_], ";
            }
            if (columnNamesSet.Contains("Coverdell_ESA_contributions_"))
            {
                sql += "a.[Coverdell_ESA_contributions_], ";
            }
            if (columnNamesSet.Contains("Rollover_contributions_"))
            {
                sql += "a.[Rollover_contributions_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_TIN_"))
            {
                sql += "a.[TRUSTEES_TIN_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_TIN_"))
            {
                sql += "a.[BENEFICIARYS_TIN_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_Name1_"))
            {
                sql += "a.[BENEFICIARYS_Name1_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_Name2_"))
            {
                sql += "a.[BENEFICIARYS_Name2_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_address_"))
            {
                sql += "a.[BENEFICIARYS_address_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_city_"))
            {
                sql += "a.[BENEFICIARYS_city_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_state_"))
            {
                sql += "a.[BENEFICIARYS_state_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_country_"))
            {
                sql += "a.[BENEFICIARYS_country_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_ZIP_"))
            {
                sql += "a.[BENEFICIARYS_ZIP_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_name1_"))
            {
                sql += "a.[TRUSTEES_name1_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_name2_"))
            {
                sql += "a.[TRUSTEES_name2_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_address1_"))
            {
                sql += "a.[TRUSTEES_address1_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_address2_"))
            {
                sql += "a.[TRUSTEES_address2_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_city_"))
            {
                sql += "a.[TRUSTEES_city_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_state_"))
            {
                sql += "a.[TRUSTEES_state_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_country_code_"))
            {
                sql += "a.[TRUSTEES_country_code_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_ZIP_code_"))
            {
                sql += "a.[TRUSTEES_ZIP_code_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_telephone_number_"))
            {
                sql += "a.[TRUSTEES_telephone_number_], ";
            }
            if (columnNamesSet.Contains("TRUSTEES_email_"))
            {
                sql += "a.[TRUSTEES_email_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_email_"))
            {
                sql += "a.[BENEFICIARYS_email_], ";
            }
            if (columnNamesSet.Contains("BENEFICIARYS_phone_"))
            {
                sql += "a.[BENEFICIARYS_phone_], ";
            }
            // a.[Id] guarantees at least one listed column, so the trim always removes a real
            // trailing ", ".
            sql = sql.Substring(0, sql.Length - 2);
            string tsql = sql + sql2 + sql3;
            return tsql;
        }

        private string GetDeleteSql()
        {
            string sql = "DELETE a ";
            string sql2 = "FROM [Forms2021].[5498-ESA] a INNER JOIN @rows b ";
            string sql3 = "ON a.[Id] = b.Id";
            string tsql = sql + sql2 + sql3;
            return tsql;
        }

        /// <summary>
        /// Static, so one list is shared by every instance and every call. It stays empty until a
        /// catalog lookup returns at least one column.
        /// </summary>
        private static List<string> _tableColumnNames = new List<string>();

        /// <summary>
        /// Returns the column names of a user-defined table type in column_id order, which both the
        /// DataTable layout and all the generated SQL depend on.
        /// </summary>
        public List<string> GetTableParameterColumnNames(string schemaName, string tableTypeName)
        {
            // Once the cache is filled, it is returned whatever schema and type names are passed,
            // so a lookup for another table type would receive this type's columns.
            if (_tableColumnNames.Count != 0)
            {
                return _tableColumnNames;
            }
            if (this._connection.State == ConnectionState.Closed)
            {
                this._connection.Open();
            }
            List<string> columnNames = new List<string>();
            // Reads the table type's columns from the sys catalog views, filtered by type name and
            // schema name. An unknown type yields no rows and leaves the cache empty, so the next
            // call queries again.
            string sql = @"SELECT c.name AS ColumnName
                FROM sys.table_types tt
                	INNER JOIN sys.columns c ON c.object_id = tt.type_table_object_id
                	INNER JOIN sys.schemas s ON tt.schema_id=s.schema_id
                WHERE tt.name=@tableTypeName
                	AND s.name=@schemaName
                	ORDER BY tt.name, c.column_id";
            using (SqlCommand command = new SqlCommand())
            {
                if (this._transaction != null)
                {
                    command.Transaction = this._transaction;
                }
                command.Connection = this._connection;
                command.CommandType = CommandType.Text;
                command.CommandText = sql;
                command.Parameters.AddWithValue("tableTypeName", tableTypeName);
                command.Parameters.AddWithValue("schemaName", schemaName);
                using (SqlDataAdapter adapter = new SqlDataAdapter(command))
                {
                    DataSet dataSet = new DataSet();
                    adapter.Fill(dataSet);
                    DataTable table = dataSet.Tables[0];
                    foreach (DataRow row in table.Rows)
                    {
                        columnNames.Add(row["ColumnName"].ToString());
                    }
                }
            }
            // The cache is replaced only after the whole list is built, and callers receive the
            // same list instance that is now cached.
            _tableColumnNames = columnNames;
            return columnNames;
        }

        private delegate void SetSqlParameters(SqlParameterCollection parameters, I_5498_ESA data);
    }
}
