/*
 * Moves batches of I_5498_SA objects to and from the [Forms2021].[5498-SA] table by sending the
 * whole batch as one table-valued parameter named @rows. Each public operation checks that
 * SetConnection has run, builds its SQL from the column list of the user-defined table type, turns
 * the objects into a DataTable with those same columns, and runs the statement on the stored
 * connection and optional transaction. Select also indexes the input objects by Id so that each
 * returned row is copied back onto its object. The column list is read from the catalog once and
 * then kept in a static list that every instance shares. Errors raised while the statement runs
 * come back inside a DatabaseOperationResult; errors while opening the connection, reading the
 * column list or building the table are thrown.
 */
namespace RalriTo.Forms2021
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Linq;
    using FireFormInterfaces;

    /// <summary>
    /// The two attributes record the form code and year this class handles, and the third marks it
    /// as a data-operations class.
    /// </summary>
    [global::FireFormInterfaces.FormType("5498-SA")]
    [global::FireFormInterfaces.FormYear(2021)]
    [global::FireFormInterfaces.DataOperations]
    public class _5498_SA_DatabaseOperations : IDatabaseOperations
    {
        /// <summary>
        /// Copied from the wrapper in SetConnection; a null value here makes every public operation
        /// throw through CheckConnection.
        /// </summary>
        private SqlConnection _connection;
        /// <summary>
        /// May be null, in which case each command runs without a transaction; when set, every
        /// command, including the catalog query for column names, is enlisted in it.
        /// </summary>
        private SqlTransaction _transaction;
        /// <summary>
        /// Stored as given by SetEncryptionMethods; null delegates are accepted without a check.
        /// </summary>
        private Func<string, string> _encrypt;
        private Func<string, string> _decrypt;
        /// <summary>
        /// Static, so one list serves every instance in the process, whatever connection it uses.
        /// It is filled by the first call to GetTableParameterColumnNames that finds at least one
        /// column.
        /// </summary>
        private static List<string> _tableColumnNames = new List<string>();

        #region DatabaseMethods
        /// <summary>
        /// Replaces both delegates on each call; earlier values are not kept.
        /// </summary>
        public void SetEncryptionMethods(Func<string, string> encrypt, Func<string, string> decrypt)
        {
            _encrypt = encrypt;
            _decrypt = decrypt;
        }
        
        /// <summary>
        /// Only the two references are read out of the wrapper. If the wrapper later gets a
        /// different connection or transaction, this object keeps the old ones until SetConnection
        /// is called again. A null wrapper throws here.
        /// </summary>
        public void SetConnection(IDatabaseConnection connection)
        {
            _connection = connection.Connection;
            _transaction = connection.Transaction;
        }

        /// <summary>
        /// The SQL is built first, which may open the connection and fill the column cache. The Id
        /// map must be filled before ExecuteData runs, because each result row is matched to its
        /// object through that map. The objects passed in are updated in place. Two items with the
        /// same Id make the map build throw before anything is sent.
        /// </summary>
        public DatabaseOperationResult Select(List<object> dataItems)
        {
            CheckConnection();
            var sql = GetSelectSql();
            
            FillDictionary(ChangeListType(dataItems));
            // ChangeListType runs again here and builds a second list holding the same objects, so
            // the mapped objects are the very instances the caller passed.
            return ExecuteData(ChangeListType(dataItems), sql);
        }

        /// <summary>
        /// The Id map is not built here, so items with the same Id still reach the server and are
        /// inserted as separate rows in the statement. Each Id value is written as given.
        /// </summary>
        public DatabaseOperationResult Insert(List<object> dataItems)
        {
            CheckConnection();
            var sql = GetInsertSql();
            
            return ExecuteSql(ChangeListType(dataItems), sql);
        }

        /// <summary>
        /// Rows are matched on Id. Items whose Id is not in the table change nothing, and the call
        /// still reports success. Two items sharing an Id make FillDictionary throw before the
        /// statement runs.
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
        /// Keeps only the objects whose runtime type implements I_5498_SA and drops the rest
        /// without notice. For example, [a form object, "text", 5] becomes a one-item list. A null
        /// entry throws at GetType.
        /// </summary>
        private List<global::FireFormInterfaces.Forms2021.I_5498_SA> ChangeListType(List<object> objects)
        {
            var type = typeof(global::FireFormInterfaces.Forms2021.I_5498_SA);
            var list = objects.Where(q => type.IsAssignableFrom(q.GetType()))
                               .Select(q => (global::FireFormInterfaces.Forms2021.I_5498_SA)q)
                               .ToList();

            return list;
        }
        
        /// <summary>
        /// Uses the same test as ChangeListType but keeps the items typed as object. This lets a
        /// caller pull this form's items out of a mixed list before calling the operations.
        /// </summary>
        public List<object> ExtractOperableItems(List<object> objects)
        {
            var type = typeof(global::FireFormInterfaces.Forms2021.I_5498_SA);
            var list = objects.Where(q => type.IsAssignableFrom(q.GetType())).ToList();

            return list;
        }
        
        /// <summary>
        /// Tests only for null. A closed connection passes this check and is opened later by the
        /// execute methods.
        /// </summary>
        private void CheckConnection()
        {
            if (_connection == null)
            {
                throw new Exception("SetConnection must be called before other methods");
            }
        }
        
        /// <summary>
        /// Clears the Id-to-object map in place.
        /// </summary>
        private void ClearDictionaries()
        {
            _IdDataObjectDict.Clear();
        }
        
        /// <summary>
        /// If ToDictionary throws on a duplicate Id, the field keeps the old dictionary, which is
        /// now empty, and nothing else changes. On success the field points to a new dictionary
        /// built from this batch only.
        /// </summary>
        private void FillDictionary(List<global::FireFormInterfaces.Forms2021.I_5498_SA> dataItems)
        {
            ClearDictionaries();

            _IdDataObjectDict = dataItems.ToDictionary(x => x.Id, x => x);
        }

        /// <summary>
        /// Opens the connection only when its state is Closed. The connection is left open
        /// afterward, so closing it is up to the owner of the connection. The statement must return
        /// the Id column in its first result set, because each row is matched back to an input
        /// object by Id.
        /// </summary>
        private DatabaseOperationResult ExecuteData(List<global::FireFormInterfaces.Forms2021.I_5498_SA> dataItems, string sql)
        {
            if (_connection.State == ConnectionState.Closed)
            {
                _connection.Open();
            }

            DatabaseOperationResult result;
            // The using block disposes the command, but the connection and transaction stay open
            // for later calls.
            using (var command = new SqlCommand())
            {
                if (_transaction != null)
                {
                    command.Transaction = _transaction;
                }
                command.Connection = _connection;
                command.CommandType = CommandType.Text;
                command.CommandText = sql;
                
                // Built outside the try block, so an error while building the table is thrown, not
                // returned as a failed result.
                var dataTable = GetDataIntoTableValue(dataItems);
                // The type name must name the same schema and table type that
                // GetTableParameterColumnNames queried. The DataTable columns are built from that
                // type's column list, and their order follows it.
                SqlParameter tableParameter = new SqlParameter ("@rows", SqlDbType.Structured)
                {
                    Value = dataTable,
                    TypeName = "Forms2021.5498-SA_tbl"
                };
                
                command.Parameters.Add(tableParameter);
                
                // Any exception from here on, including a row that matches no object, becomes a
                // failed result that carries the exception and the SQL text.
                try
                {
                    using (SqlDataAdapter adapter = new SqlDataAdapter(command))
                    {
                        DataSet dataSet = new DataSet();
                        adapter.Fill(dataSet);
                        // Only the first result set is read. Fill adds a table even when no rows
                        // match, so index 0 exists for a valid SELECT.
                        var table = dataSet.Tables[0];

                        foreach (DataRow row in table.Rows)
                        {
                            // Each row is copied straight onto its object, so if a later row
                            // fails, the objects updated before it keep their new values.
                            var dataObject = FindDataObjectUsingDataRow(row);
                            
                            if (dataObject == null)
                            {
                                throw new Exception("Value not found when mapping results");
                            }
                            
                            FillObjectFromDataRow(row, dataObject);
                        }
                    }
                    
                    // A success result has a null exception and an empty SQL string. An empty
                    // batch also gives success.
                    result = new DatabaseOperationResult(true, null, "");
                }
                catch (Exception e)
                {
                    // Returns the SQL text along with the exception so the caller can see which
                    // statement failed.
                    result = new DatabaseOperationResult(false, e, sql);
                }
            }
            
            return result;
        }

        /// <summary>
        /// The cast unboxes row["Id"] directly to long. A NULL Id, or an Id column of another
        /// numeric type, throws InvalidCastException here, and ExecuteData turns that into a failed
        /// result. A null return means the Id was not in the batch.
        /// </summary>
        private global::FireFormInterfaces.Forms2021.I_5498_SA FindDataObjectUsingDataRow(DataRow row)
        {
			var id = (long)(row["Id"]);
			if (_IdDataObjectDict.ContainsKey(id))
			{
				return _IdDataObjectDict[id];
			}
	
            return null;
        }

        private void FillObjectFromDataRow(DataRow row, global::FireFormInterfaces.Forms2021.I_5498_SA dataObject)
        {
            // Uses the cached list, so a column is read only when the table type declares it.
            // GetSelectSql builds its column list from the same names, so each column checked here
            // is also selected.
            var columnNames = GetTableParameterColumnNames("Forms2021", "5498-SA_tbl");
            var columns = new HashSet<string>();
            foreach (var columnName in columnNames)
            {
                columns.Add(columnName);
            }
            // Id is copied first in every case. It already equals the map key, because that is how
            // this object was found.
            dataObject.Id = (long) row["Id"];
			if (columns.Contains("VOID_"))
			{
				// Field with a nullable type maps a database NULL to null instead of throwing. The
				// string and decimal fields below follow the same rule.
				dataObject.VOID_ = row.Field<bool?>("VOID_");
			}

			if (columns.Contains("TRUSTEES_phone_"))
			{
				dataObject.TRUSTEES_phone_ = row.Field<string>("TRUSTEES_phone_");
			}

			if (columns.Contains("CORRECTED_"))
			{
				dataObject.CORRECTED_ = row.Field<bool?>("CORRECTED_");
			}

			if (columns.Contains("TRUSTEES_Name1_"))
			{
				dataObject.TRUSTEES_Name1_ = row.Field<string>("TRUSTEES_Name1_");
			}

			if (columns.Contains("TRUSTEES_Name2_"))
			{
				dataObject.TRUSTEES_Name2_ = row.Field<string>("TRUSTEES_Name2_");
			}

			if (columns.Contains("TRUSTEES_address_1_"))
			{
				dataObject.TRUSTEES_address_1_ = row.Field<string>("TRUSTEES_address_1_");
			}

			if (columns.Contains("TRUSTEES_address_2_"))
			{
				dataObject.TRUSTEES_address_2_ = row.Field<string>("TRUSTEES_address_2_");
			}

			if (columns.Contains("TRUSTEES_city_"))
			{
				dataObject.TRUSTEES_city_ = row.Field<string>("TRUSTEES_city_");
			}

			if (columns.Contains("TRUSTEES_state_"))
			{
				dataObject.TRUSTEES_state_ = row.Field<string>("TRUSTEES_state_");
			}

			if (columns.Contains("TRUSTEES_country_code_"))
			{
				dataObject.TRUSTEES_country_code_ = row.Field<string>("TRUSTEES_country_code_");
			}

			if (columns.Contains("TRUSTEES_ZIP_code_"))
			{
				dataObject.TRUSTEES_ZIP_code_ = row.Field<string>("TRUSTEES_ZIP_code_");
			}

			if (columns.Contains("TRUSTEES_telephone_number_"))
			{
				dataObject.TRUSTEES_telephone_number_ = row.Field<string>("TRUSTEES_telephone_number_");
			}

			if (columns.Contains("TRUSTEES_TIN_"))
			{
				dataObject.TRUSTEES_TIN_ = row.Field<string>("TRUSTEES_TIN_");
			}

			if (columns.Contains("PARTICIPANTS_TIN_"))
			{
				dataObject.PARTICIPANTS_TIN_ = row.Field<string>("PARTICIPANTS_TIN_");
			}

			if (columns.Contains("PARTICIPANTS_Name1_"))
			{
				dataObject.PARTICIPANTS_Name1_ = row.Field<string>("PARTICIPANTS_Name1_");
			}

			if (columns.Contains("PARTICIPANTS_Name2_"))
			{
				dataObject.PARTICIPANTS_Name2_ = row.Field<string>("PARTICIPANTS_Name2_");
			}

			if (columns.Contains("PARTICIPANTS_address_1_"))
			{
				dataObject.PARTICIPANTS_address_1_ = row.Field<string>("PARTICIPANTS_address_1_");
			}

			if (columns.Contains("PARTICIPANTS_city_"))
			{
				dataObject.PARTICIPANTS_city_ = row.Field<string>("PARTICIPANTS_city_");
			}

			if (columns.Contains("PARTICIPANTS_state_"))
			{
				dataObject.PARTICIPANTS_state_ = row.Field<string>("PARTICIPANTS_state_");
			}

			if (columns.Contains("PARTICIPANTS_country_"))
			{
				dataObject.PARTICIPANTS_country_ = row.Field<string>("PARTICIPANTS_country_");
			}

			if (columns.Contains("PARTICIPANTS_ZIP_"))
			{
				dataObject.PARTICIPANTS_ZIP_ = row.Field<string>("PARTICIPANTS_ZIP_");
			}

			if (columns.Contains("Account_number_"))
			{
				dataObject.Account_number_ = row.Field<string>("Account_number_");
			}

			if (columns.Contains("Total_contributions_made_2018_"))
			{
				dataObject.Total_contributions_made_2018_ = row.Field<decimal?>("Total_contributions_made_2018_");
			}

			if (columns.Contains("Archer_MSA_made_2018_"))
			{
				dataObject.Archer_MSA_made_2018_ = row.Field<decimal?>("Archer_MSA_made_2018_");
			}

			if (columns.Contains("FMV_"))
			{
				dataObject.FMV_ = row.Field<decimal?>("FMV_");
			}

			if (columns.Contains("Type_of_account_"))
			{
				// This field is read as the enum type itself, not a nullable one, so a NULL in
				// this column makes Field throw InvalidCastException.
				dataObject.Type_of_account_ = row.Field<global::FireFormInterfaces.Forms2021.e_5498_SAType_of_account_>("Type_of_account_");
			}

			if (columns.Contains("Rollover_contributions_"))
			{
				dataObject.Rollover_contributions_ = row.Field<decimal?>("Rollover_contributions_");
			}

			if (columns.Contains("Total_contrib_2019_"))
			{
				dataObject.Total_contrib_2019_ = row.Field<decimal?>("Total_contrib_2019_");
			}

			if (columns.Contains("TRUSTEES_email_"))
			{
				dataObject.TRUSTEES_email_ = row.Field<string>("TRUSTEES_email_");
			}

			if (columns.Contains("PARTICIPANTS_email_"))
			{
				dataObject.PARTICIPANTS_email_ = row.Field<string>("PARTICIPANTS_email_");
			}

			if (columns.Contains("PARTICIPANTS_phone_"))
			{
				dataObject.PARTICIPANTS_phone_ = row.Field<string>("PARTICIPANTS_phone_");
			}

        }
        
        /// <summary>
        /// Same command setup as ExecuteData, but the statement returns no rows and the count of
        /// affected rows is discarded. Success therefore means the statement ran without error, not
        /// that any row changed; for example, updating three Ids that are not in the table still
        /// reports success.
        /// </summary>
        private DatabaseOperationResult ExecuteSql(List<global::FireFormInterfaces.Forms2021.I_5498_SA> dataItems, string sql)
        {
            if (_connection.State == ConnectionState.Closed)
            {
                _connection.Open();
            }

            DatabaseOperationResult result;
            using (var command = new SqlCommand())
            {
                if (_transaction != null)
                {
                    command.Transaction = _transaction;
                }
                command.Connection = _connection;
                command.CommandType = CommandType.Text;
                command.CommandText = sql;
                
                var dataTable = GetDataIntoTableValue(dataItems);
                SqlParameter tableParameter = new SqlParameter ("@rows", SqlDbType.Structured)
                {
                    Value = dataTable,
                    TypeName = "Forms2021.5498-SA_tbl"
                };
                
                command.Parameters.Add(tableParameter);
                
                try
                {
                    // Runs inside the caller's transaction when one was set, so committing or
                    // rolling back is left to whoever owns that transaction.
                    command.ExecuteNonQuery();
                    
                    result = new DatabaseOperationResult(true, null, "");
                }
                catch (Exception e)
                {
                    result = new DatabaseOperationResult(false, e, sql);
                }
            }

            return result;
        }
        
        /// <summary>
        /// The returned table has one column per name in the cached list, in catalog order, and one
        /// row per item. The table-valued parameter is sent with its columns in this order.
        /// </summary>
        private DataTable GetDataIntoTableValue(List<global::FireFormInterfaces.Forms2021.I_5498_SA> dataItems)
        {

            var dataTable = new DataTable();
            // The columns hold text: amounts and dates are written in the invariant culture, which the server reads.
            dataTable.ColumnChanging += (sender, e) => e.ProposedValue = (e.ProposedValue as IFormattable)?.ToString(null, System.Globalization.CultureInfo.InvariantCulture) ?? e.ProposedValue;
            // The list comes back ordered by column_id, so the DataTable columns follow the order
            // in which the table type declares them.
            var columnNames = GetTableParameterColumnNames("Forms2021", "5498-SA_tbl");
            var columns = new HashSet<string>();
            foreach (var columnName in columnNames)
            {
                // Columns.Add with only a name creates a string column, so every value is stored
                // as text. This is why the ColumnChanging handler above formats values before they
                // are stored.
                dataTable.Columns.Add(columnName);
                columns.Add(columnName);
            }
            foreach (var dataItem in dataItems)
            {
                var row = dataTable.NewRow();
                // Id is set without a column check, so the table type must have an Id column; if
                // it does not, the indexer throws ArgumentException.
                row["Id"] = dataItem.Id;
				if (columns.Contains("VOID_"))
				{
					// A null nullable value is stored as DBNull.Value, so the server receives NULL
					// for that cell.
					if (dataItem.VOID_ != null)
					{
						row["VOID_"] = dataItem.VOID_;
					}
					else
					{
						row["VOID_"] = DBNull.Value;
					}
				}
				if (columns.Contains("CORRECTED_"))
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
				if (columns.Contains("TRUSTEES_Name1_"))
				{
					row["TRUSTEES_Name1_"] = dataItem.TRUSTEES_Name1_;
				}
				if (columns.Contains("TRUSTEES_Name2_"))
				{
					row["TRUSTEES_Name2_"] = dataItem.TRUSTEES_Name2_;
				}
				if (columns.Contains("TRUSTEES_address_1_"))
				{
					row["TRUSTEES_address_1_"] = dataItem.TRUSTEES_address_1_;
				}
				if (columns.Contains("TRUSTEES_address_2_"))
				{
					row["TRUSTEES_address_2_"] = dataItem.TRUSTEES_address_2_;
				}
				if (columns.Contains("TRUSTEES_city_"))
				{
					row["TRUSTEES_city_"] = dataItem.TRUSTEES_city_;
				}
				if (columns.Contains("TRUSTEES_state_"))
				{
					row["TRUSTEES_state_"] = dataItem.TRUSTEES_state_;
				}
				if (columns.Contains("TRUSTEES_country_code_"))
				{
					row["TRUSTEES_country_code_"] = dataItem.TRUSTEES_country_code_;
				}
				if (columns.Contains("TRUSTEES_ZIP_code_"))
				{
					row["TRUSTEES_ZIP_code_"] = dataItem.TRUSTEES_ZIP_code_;
				}
				if (columns.Contains("TRUSTEES_telephone_number_"))
				{
					row["TRUSTEES_telephone_number_"] = dataItem.TRUSTEES_telephone_number_;
				}
				if (columns.Contains("TRUSTEES_TIN_"))
				{
					row["TRUSTEES_TIN_"] = dataItem.TRUSTEES_TIN_;
				}
				if (columns.Contains("PARTICIPANTS_TIN_"))
				{
					row["PARTICIPANTS_TIN_"] = dataItem.PARTICIPANTS_TIN_;
				}
				if (columns.Contains("PARTICIPANTS_Name1_"))
				{
					row["PARTICIPANTS_Name1_"] = dataItem.PARTICIPANTS_Name1_;
				}
				if (columns.Contains("PARTICIPANTS_Name2_"))
				{
					row["PARTICIPANTS_Name2_"] = dataItem.PARTICIPANTS_Name2_;
				}
				if (columns.Contains("PARTICIPANTS_address_1_"))
				{
					row["PARTICIPANTS_address_1_"] = dataItem.PARTICIPANTS_address_1_;
				}
				if (columns.Contains("PARTICIPANTS_city_"))
				{
					row["PARTICIPANTS_city_"] = dataItem.PARTICIPANTS_city_;
				}
				if (columns.Contains("PARTICIPANTS_state_"))
				{
					row["PARTICIPANTS_state_"] = dataItem.PARTICIPANTS_state_;
				}
				if (columns.Contains("PARTICIPANTS_country_"))
				{
					row["PARTICIPANTS_country_"] = dataItem.PARTICIPANTS_country_;
				}
				if (columns.Contains("PARTICIPANTS_ZIP_"))
				{
					row["PARTICIPANTS_ZIP_"] = dataItem.PARTICIPANTS_ZIP_;
				}
				if (columns.Contains("Account_number_"))
				{
					row["Account_number_"] = dataItem.Account_number_;
				}
				if (columns.Contains("Total_contributions_made_2018_"))
				{
					if (dataItem.Total_contributions_made_2018_ != null)
					{
						// The handler formats the decimal in the invariant culture: 1234.50m is
						// stored as "1234.50" even when the thread culture writes a comma decimal
						// separator.
						row["Total_contributions_made_2018_"] = dataItem.Total_contributions_made_2018_;
					}
					else
					{
						row["Total_contributions_made_2018_"] = DBNull.Value;
					}
				}
				if (columns.Contains("Archer_MSA_made_2018_"))
				{
					if (dataItem.Archer_MSA_made_2018_ != null)
					{
						row["Archer_MSA_made_2018_"] = dataItem.Archer_MSA_made_2018_;
					}
					else
					{
						row["Archer_MSA_made_2018_"] = DBNull.Value;
					}
				}
				if (columns.Contains("FMV_"))
				{
					row["FMV_"] = dataItem.FMV_;
				}
				if (columns.Contains("Type_of_account_"))
				{
					// The enum is cast to int and so is sent as its numeric value; a member whose
					// value is 2 is stored as the text "2".
					row["Type_of_account_"] = (int)dataItem.Type_of_account_;
				}
				if (columns.Contains("Rollover_contributions_"))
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
				if (columns.Contains("Total_contrib_2019_"))
				{
					if (dataItem.Total_contrib_2019_ != null)
					{
						row["Total_contrib_2019_"] = dataItem.Total_contrib_2019_;
					}
					else
					{
						row["Total_contrib_2019_"] = DBNull.Value;
					}
				}
				if (columns.Contains("TRUSTEES_email_"))
				{
					row["TRUSTEES_email_"] = dataItem.TRUSTEES_email_;
				}
				if (columns.Contains("PARTICIPANTS_email_"))
				{
					row["PARTICIPANTS_email_"] = dataItem.PARTICIPANTS_email_;
				}
				if (columns.Contains("PARTICIPANTS_phone_"))
				{
					row["PARTICIPANTS_phone_"] = dataItem.PARTICIPANTS_phone_;
				}
				if (columns.Contains("TRUSTEES_phone_"))
				{
					row["TRUSTEES_phone_"] = dataItem.TRUSTEES_phone_;
				}

                // A row is added for every item that passed the type filter, and the rows keep the
                // order of the input list.
                dataTable.Rows.Add(row);
            }

            return dataTable;
        }
        
        private string GetInsertSql()
        {
            // The same cached list decides which column names appear in the statement, so the SQL
            // and the DataTable name the same columns.
            var columnNames = GetTableParameterColumnNames("Forms2021", "5498-SA_tbl");
            var columns = new HashSet<string>();
            foreach (var columnName in columnNames)
            {
                columns.Add(columnName);
            }
            
			// Each column that is present is appended to both the column list and the SELECT list
			// in the same order, so the two lists line up by position.
			var sql = "INSERT INTO [Forms2021].[5498-SA] (";
			var sqlFrag2 = ") SELECT ";
			// [Id] is always added, so neither fragment is empty when its trailing comma is
			// trimmed.
			sql += "[Id], ";
			sqlFrag2 += "[Id], ";
			if (columns.Contains("VOID_"))
			{
				sql += "[VOID_], ";
				sqlFrag2 += "[VOID_], ";
			}
			if (columns.Contains("CORRECTED_"))
			{
				sql += "[CORRECTED_], ";
				sqlFrag2 += "[CORRECTED_], ";
			}
			if (columns.Contains("TRUSTEES_Name1_"))
			{
				sql += "[TRUSTEES_Name1_], ";
				sqlFrag2 += "[TRUSTEES_Name1_], ";
			}
			if (columns.Contains("TRUSTEES_Name2_"))
			{
				sql += "[TRUSTEES_Name2_], ";
				sqlFrag2 += "[TRUSTEES_Name2_], ";
			}
			if (columns.Contains("TRUSTEES_address_1_"))
			{
				sql += "[TRUSTEES_address_1_], ";
				sqlFrag2 += "[TRUSTEES_address_1_], ";
			}
			if (columns.Contains("TRUSTEES_address_2_"))
			{
				sql += "[TRUSTEES_address_2_], ";
				sqlFrag2 += "[TRUSTEES_address_2_], ";
			}
			if (columns.Contains("TRUSTEES_city_"))
			{
				sql += "[TRUSTEES_city_], ";
				sqlFrag2 += "[TRUSTEES_city_], ";
			}
			if (columns.Contains("TRUSTEES_state_"))
			{
				sql += "[TRUSTEES_state_], ";
				sqlFrag2 += "[TRUSTEES_state_], ";
			}
			if (columns.Contains("TRUSTEES_country_code_"))
			{
				sql += "[TRUSTEES_country_code_], ";
				sqlFrag2 += "[TRUSTEES_country_code_], ";
			}
			if (columns.Contains("TRUSTEES_ZIP_code_"))
			{
				sql += "[TRUSTEES_ZIP_code_], ";
				sqlFrag2 += "[TRUSTEES_ZIP_code_], ";
			}
			if (columns.Contains("TRUSTEES_telephone_number_"))
			{
				sql += "[TRUSTEES_telephone_number_], ";
				sqlFrag2 += "[TRUSTEES_telephone_number_], ";
			}
			if (columns.Contains("TRUSTEES_TIN_"))
			{
				sql += "[TRUSTEES_TIN_], ";
				sqlFrag2 += "[TRUSTEES_TIN_], ";
			}
			if (columns.Contains("PARTICIPANTS_TIN_"))
			{
				sql += "[PARTICIPANTS_TIN_], ";
				sqlFrag2 += "[PARTICIPANTS_TIN_], ";
			}
			if (columns.Contains("PARTICIPANTS_Name1_"))
			{
				sql += "[PARTICIPANTS_Name1_], ";
				sqlFrag2 += "[PARTICIPANTS_Name1_], ";
			}
			if (columns.Contains("PARTICIPANTS_Name2_"))
			{
				sql += "[PARTICIPANTS_Name2_], ";
				sqlFrag2 += "[PARTICIPANTS_Name2_], ";
			}
			if (columns.Contains("PARTICIPANTS_address_1_"))
			{
				sql += "[PARTICIPANTS_address_1_], ";
				sqlFrag2 += "[PARTICIPANTS_address_1_], ";
			}
			if (columns.Contains("PARTICIPANTS_city_"))
			{
				sql += "[PARTICIPANTS_city_], ";
				sqlFrag2 += "[PARTICIPANTS_city_], ";
			}
			if (columns.Contains("PARTICIPANTS_state_"))
			{
				sql += "[PARTICIPANTS_state_], ";
				sqlFrag2 += "[PARTICIPANTS_state_], ";
			}
			if (columns.Contains("PARTICIPANTS_country_"))
			{
				sql += "[PARTICIPANTS_country_], ";
				sqlFrag2 += "[PARTICIPANTS_country_], ";
			}
			if (columns.Contains("PARTICIPANTS_ZIP_"))
			{
				sql += "[PARTICIPANTS_ZIP_], ";
				sqlFrag2 += "[PARTICIPANTS_ZIP_], ";
			}
			if (columns.Contains("Account_number_"))
			{
				sql += "[Account_number_], ";
				sqlFrag2 += "[Account_number_], ";
			}
			if (columns.Contains("Total_contributions_made_2018_"))
			{
				sql += "[Total_contributions_made_2018_], ";
				sqlFrag2 += "[Total_contributions_made_2018_], ";
			}
			if (columns.Contains("Archer_MSA_made_2018_"))
			{
				sql += "[Archer_MSA_made_2018_], ";
				sqlFrag2 += "[Archer_MSA_made_2018_], ";
			}
			if (columns.Contains("FMV_"))
			{
				sql += "[FMV_], ";
				sqlFrag2 += "[FMV_], ";
			}
			if (columns.Contains("Type_of_account_"))
			{
				sql += "[Type_of_account_], ";
				sqlFrag2 += "[Type_of_account_], ";
			}
			if (columns.Contains("Rollover_contributions_"))
			{
				sql += "[Rollover_contributions_], ";
				sqlFrag2 += "[Rollover_contributions_], ";
			}
			if (columns.Contains("Total_contrib_2019_"))
			{
				sql += "[Total_contrib_2019_], ";
				sqlFrag2 += "[Total_contrib_2019_], ";
			}
			if (columns.Contains("TRUSTEES_email_"))
			{
				sql += "[TRUSTEES_email_], ";
				sqlFrag2 += "[TRUSTEES_email_], ";
			}
			if (columns.Contains("PARTICIPANTS_email_"))
			{
				sql += "[PARTICIPANTS_email_], ";
				sqlFrag2 += "[PARTICIPANTS_email_], ";
			}
			if (columns.Contains("PARTICIPANTS_phone_"))
			{
				sql += "[PARTICIPANTS_phone_], ";
				sqlFrag2 += "[PARTICIPANTS_phone_], ";
			}
			if (columns.Contains("TRUSTEES_phone_"))
			{
				sql += "[TRUSTEES_phone_], ";
				sqlFrag2 += "[TRUSTEES_phone_], ";
			}
			// Removes the final ", " from each fragment. With only Id and VOID_ in the type, the
			// result is INSERT INTO [Forms2021].[5498-SA] ([Id], [VOID_]) SELECT [Id], [VOID_]
			// FROM @rows.
			sql = sql.Substring(0, sql.Length - 2);
			sqlFrag2 = sqlFrag2.Substring(0, sqlFrag2.Length - 2);
			var sqlFinal = sql + sqlFrag2 + " FROM @rows";
			
            return sqlFinal;
        }
        
        private string GetUpdateSql()
        {
            var columnNames = GetTableParameterColumnNames("Forms2021", "5498-SA_tbl");
            var columns = new HashSet<string>();
            foreach (var columnName in columnNames)
            {
                columns.Add(columnName);
            }
            
			var sql = "UPDATE a SET ";
			var sqlFrag2 = " FROM [Forms2021].[5498-SA] a INNER JOIN @rows b ";
			// Only the join uses Id, so the update never changes a row's Id.
			var sqlFrag3 = "ON a.[Id] = b.Id";
			if (columns.Contains("VOID_"))
			{
				sql += "a.[VOID_] = b.[VOID_], ";
			}
			if (columns.Contains("CORRECTED_"))
			{
				sql += "a.[CORRECTED_] = b.[CORRECTED_], ";
			}
			if (columns.Contains("TRUSTEES_Name1_"))
			{
				sql += "a.[TRUSTEES_Name1_] = b.[TRUSTEES_Name1_], ";
			}
			if (columns.Contains("TRUSTEES_Name2_"))
			{
				sql += "a.[TRUSTEES_Name2_] = b.[TRUSTEES_Name2_], ";
			}
			if (columns.Contains("TRUSTEES_address_1_"))
			{
				sql += "a.[TRUSTEES_address_1_] = b.[TRUSTEES_address_1_], ";
			}
			if (columns.Contains("TRUSTEES_address_2_"))
			{
				sql += "a.[TRUSTEES_address_2_] = b.[TRUSTEES_address_2_], ";
			}
			if (columns.Contains("TRUSTEES_city_"))
			{
				sql += "a.[TRUSTEES_city_] = b.[TRUSTEES_city_], ";
			}
			if (columns.Contains("TRUSTEES_state_"))
			{
				sql += "a.[TRUSTEES_state_] = b.[TRUSTEES_state_], ";
			}
			if (columns.Contains("TRUSTEES_country_code_"))
			{
				sql += "a.[TRUSTEES_country_code_] = b.[TRUSTEES_country_code_], ";
			}
			if (columns.Contains("TRUSTEES_ZIP_code_"))
			{
				sql += "a.[TRUSTEES_ZIP_code_] = b.[TRUSTEES_ZIP_code_], ";
			}
			if (columns.Contains("TRUSTEES_telephone_number_"))
			{
				sql += "a.[TRUSTEES_telephone_number_] = b.[TRUSTEES_telephone_number_], ";
			}
			if (columns.Contains("TRUSTEES_TIN_"))
			{
				sql += "a.[TRUSTEES_TIN_] = b.[TRUSTEES_TIN_], ";
			}
			if (columns.Contains("PARTICIPANTS_TIN_"))
			{
				sql += "a.[PARTICIPANTS_TIN_] = b.[PARTICIPANTS_TIN_], ";
			}
			if (columns.Contains("PARTICIPANTS_Name1_"))
			{
				sql += "a.[PARTICIPANTS_Name1_] = b.[PARTICIPANTS_Name1_], ";
			}
			if (columns.Contains("PARTICIPANTS_Name2_"))
			{
				sql += "a.[PARTICIPANTS_Name2_] = b.[PARTICIPANTS_Name2_], ";
			}
			if (columns.Contains("PARTICIPANTS_address_1_"))
			{
				sql += "a.[PARTICIPANTS_address_1_] = b.[PARTICIPANTS_address_1_], ";
			}
			if (columns.Contains("PARTICIPANTS_city_"))
			{
				sql += "a.[PARTICIPANTS_city_] = b.[PARTICIPANTS_city_], ";
			}
			if (columns.Contains("PARTICIPANTS_state_"))
			{
				sql += "a.[PARTICIPANTS_state_] = b.[PARTICIPANTS_state_], ";
			}
			if (columns.Contains("PARTICIPANTS_country_"))
			{
				sql += "a.[PARTICIPANTS_country_] = b.[PARTICIPANTS_country_], ";
			}
			if (columns.Contains("PARTICIPANTS_ZIP_"))
			{
				sql += "a.[PARTICIPANTS_ZIP_] = b.[PARTICIPANTS_ZIP_], ";
			}
			if (columns.Contains("Account_number_"))
			{
				sql += "a.[Account_number_] = b.[Account_number_], ";
			}
			if (columns.Contains("Total_contributions_made_2018_"))
			{
				sql += "a.[Total_contributions_made_2018_] = b.[Total_contributions_made_2018_], ";
			}
			if (columns.Contains("Archer_MSA_made_2018_"))
			{
				sql += "a.[Archer_MSA_made_2018_] = b.[Archer_MSA_made_2018_], ";
			}
			if (columns.Contains("FMV_"))
			{
				sql += "a.[FMV_] = b.[FMV_], ";
			}
			if (columns.Contains("Type_of_account_"))
			{
				sql += "a.[Type_of_account_] = b.[Type_of_account_], ";
			}
			if (columns.Contains("Rollover_contributions_"))
			{
				sql += "a.[Rollover_contributions_] = b.[Rollover_contributions_], ";
			}
			if (columns.Contains("Total_contrib_2019_"))
			{
				sql += "a.[Total_contrib_2019_] = b.[Total_contrib_2019_], ";
			}
			if (columns.Contains("TRUSTEES_email_"))
			{
				sql += "a.[TRUSTEES_email_] = b.[TRUSTEES_email_], ";
			}
			if (columns.Contains("PARTICIPANTS_email_"))
			{
				sql += "a.[PARTICIPANTS_email_] = b.[PARTICIPANTS_email_], ";
			}
			if (columns.Contains("PARTICIPANTS_phone_"))
			{
				sql += "a.[PARTICIPANTS_phone_] = b.[PARTICIPANTS_phone_], ";
			}
			if (columns.Contains("TRUSTEES_phone_"))
			{
				sql += "a.[TRUSTEES_phone_] = b.[TRUSTEES_phone_], ";
			}
			// Removes the trailing ", ". With only VOID_ besides Id, the result is UPDATE a SET
			// a.[VOID_] = b.[VOID_] FROM [Forms2021].[5498-SA] a INNER JOIN @rows b ON a.[Id] =
			// b.Id.
			sql = sql.Substring(0, sql.Length - 2);
			var sqlFinal = sql + sqlFrag2 + sqlFrag3;
			
            return sqlFinal;
        }
        
        private string GetSelectSql()
        {
            var columnNames = GetTableParameterColumnNames("Forms2021", "5498-SA_tbl");
            var columns = new HashSet<string>();
            foreach (var columnName in columnNames)
            {
                columns.Add(columnName);
            }
            
			// Because a.[Id] is always present, the trim at the end always has a column to keep.
			var sql = "SELECT a.[Id], ";
			var sqlFrag2 = " FROM [Forms2021].[5498-SA] a INNER JOIN @rows b ";
			var sqlFrag3 = "ON a.[Id] = b.Id";
			if (columns.Contains("VOID_"))
			{
				sql += "a.[VOID_], ";
			}
			if (columns.Contains("CORRECTED_"))
			{
				sql += "a.[CORRECTED_], ";
			}
			if (columns.Contains("TRUSTEES_Name1_"))
			{
				sql += "a.[TRUSTEES_Name1_], ";
			}
			if (columns.Contains("TRUSTEES_Name2_"))
			{
				sql += "a.[TRUSTEES_Name2_], ";
			}
			if (columns.Contains("TRUSTEES_address_1_"))
			{
				sql += "a.[TRUSTEES_address_1_], ";
			}
			if (columns.Contains("TRUSTEES_address_2_"))
			{
				sql += "a.[TRUSTEES_address_2_], ";
			}
			if (columns.Contains("TRUSTEES_city_"))
			{
				sql += "a.[TRUSTEES_city_], ";
			}
			if (columns.Contains("TRUSTEES_state_"))
			{
				sql += "a.[TRUSTEES_state_], ";
			}
			if (columns.Contains("TRUSTEES_country_code_"))
			{
				sql += "a.[TRUSTEES_country_code_], ";
			}
			if (columns.Contains("TRUSTEES_ZIP_code_"))
			{
				sql += "a.[TRUSTEES_ZIP_code_], ";
			}
			if (columns.Contains("TRUSTEES_telephone_number_"))
			{
				sql += "a.[TRUSTEES_telephone_number_], ";
			}
			if (columns.Contains("TRUSTEES_TIN_"))
			{
				sql += "a.[TRUSTEES_TIN_], ";
			}
			if (columns.Contains("PARTICIPANTS_TIN_"))
			{
				sql += "a.[PARTICIPANTS_TIN_], ";
			}
			if (columns.Contains("PARTICIPANTS_Name1_"))
			{
				sql += "a.[PARTICIPANTS_Name1_], ";
			}
			if (columns.Contains("PARTICIPANTS_Name2_"))
			{
				sql += "a.[PARTICIPANTS_Name2_], ";
			}
			if (columns.Contains("PARTICIPANTS_address_1_"))
			{
				sql += "a.[PARTICIPANTS_address_1_], ";
			}
			if (columns.Contains("PARTICIPANTS_city_"))
			{
				sql += "a.[PARTICIPANTS_city_], ";
			}
			if (columns.Contains("PARTICIPANTS_state_"))
			{
				sql += "a.[PARTICIPANTS_state_], ";
			}
			if (columns.Contains("PARTICIPANTS_country_"))
			{
				sql += "a.[PARTICIPANTS_country_], ";
			}
			if (columns.Contains("PARTICIPANTS_ZIP_"))
			{
				sql += "a.[PARTICIPANTS_ZIP_], ";
			}
			if (columns.Contains("Account_number_"))
			{
				sql += "a.[Account_number_], ";
			}
			if (columns.Contains("Total_contributions_made_2018_"))
			{
				sql += "a.[Total_contributions_made_2018_], ";
			}
			if (columns.Contains("Archer_MSA_made_2018_"))
			{
				sql += "a.[Archer_MSA_made_2018_], ";
			}
			if (columns.Contains("FMV_"))
			{
				sql += "a.[FMV_], ";
			}
			if (columns.Contains("Type_of_account_"))
			{
				sql += "a.[Type_of_account_], ";
			}
			if (columns.Contains("Rollover_contributions_"))
			{
				sql += "a.[Rollover_contributions_], ";
			}
			if (columns.Contains("Total_contrib_2019_"))
			{
				sql += "a.[Total_contrib_2019_], ";
			}
			if (columns.Contains("TRUSTEES_email_"))
			{
				sql += "a.[TRUSTEES_email_], ";
			}
			if (columns.Contains("PARTICIPANTS_email_"))
			{
				sql += "a.[PARTICIPANTS_email_], ";
			}
			if (columns.Contains("PARTICIPANTS_phone_"))
			{
				sql += "a.[PARTICIPANTS_phone_], ";
			}
			if (columns.Contains("TRUSTEES_phone_"))
			{
				sql += "a.[TRUSTEES_phone_], ";
			}
			// Removes the trailing ", " before the FROM and join clauses are appended.
			sql = sql.Substring(0, sql.Length - 2);
			var sqlFinal = sql + sqlFrag2 + sqlFrag3;
			
            return sqlFinal;
        }
        
        private string GetDeleteSql()
        {
            var sql = "DELETE a ";
            var sqlFrag2 = "FROM [Forms2021].[5498-SA] a INNER JOIN @rows b ";
            var sqlFrag3 = "ON a.[Id] = b.Id";
            var sqlFinal = sql + sqlFrag2 + sqlFrag3;
            
            return sqlFinal;
        }
        
        /// <summary>
        /// Returns the cached list whenever it is non-empty, even if the schema or type name passed
        /// in differs. Otherwise it queries the catalog on the stored connection, which must
        /// already be set, because this public method does not call CheckConnection. The cached
        /// list itself is returned, so callers must not modify it.
        /// </summary>
        public List<string> GetTableParameterColumnNames(string schemaName, string tableTypeName)
        {
            // Checks only that the list has entries, so a lookup that found no columns is run
            // again on the next call.
            if (_tableColumnNames.Count > 0)
            {
                return _tableColumnNames;
            }
            
            // Opened here when Closed and left open, which ExecuteData and ExecuteSql then reuse.
            if (_connection.State == ConnectionState.Closed)
            {
                _connection.Open();
            }

            var list = new List<string>();
            
            // Joins the table type to its columns and its schema. The ORDER BY column_id returns
            // names in declared order, which sets the column order of the DataTable built for
            // @rows.
            var sql = @"SELECT c.name AS ColumnName
                FROM sys.table_types tt
                	INNER JOIN sys.columns c ON c.object_id = tt.type_table_object_id
                	INNER JOIN sys.schemas s ON tt.schema_id=s.schema_id
                WHERE tt.name=@tableTypeName
                	AND s.name=@schemaName
                	ORDER BY tt.name, c.column_id";

            using (var command = new SqlCommand())
            {
                // Enlisted in the stored transaction when there is one, since a command on a
                // connection with an open transaction must use it.
                if (_transaction != null)
                {
                    command.Transaction = _transaction;
                }
                command.Connection = _connection;
                command.CommandType = CommandType.Text;
                command.CommandText = sql;
				command.Parameters.AddWithValue("tableTypeName", tableTypeName);
				command.Parameters.AddWithValue("schemaName", schemaName);
                using (SqlDataAdapter adapter = new SqlDataAdapter(command))
                {
                    DataSet dataSet = new DataSet();
                    adapter.Fill(dataSet);
                    var table = dataSet.Tables[0];

                    foreach (DataRow row in table.Rows)
                    {
                        // ToString turns each name cell into text for the list.
                        list.Add(row["ColumnName"].ToString());
                    }
                }
            }

            // The list is stored only after every row has been read, so an exception part-way
            // through leaves the cache as it was.
            _tableColumnNames = list;
            
            return list;
        }

        /// <summary>
        /// Maps each Id in the current batch to its object. FillDictionary rebuilds it for Select,
        /// Update and Delete, and FindDataObjectUsingDataRow reads it. Because it is instance
        /// state, one instance cannot run two operations at once.
        /// </summary>
        private Dictionary<long, global::FireFormInterfaces.Forms2021.I_5498_SA> _IdDataObjectDict = new Dictionary<long, global::FireFormInterfaces.Forms2021.I_5498_SA>();
        private Dictionary<Guid, global::FireFormInterfaces.Forms2021.I_5498_SA> _ObjectIdDataObjectDict = new Dictionary<Guid, global::FireFormInterfaces.Forms2021.I_5498_SA>();
        #endregion
    }
}
