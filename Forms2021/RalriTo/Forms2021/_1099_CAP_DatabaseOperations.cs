/*
 * Stores, reads, updates and deletes 1099-CAP form records in SQL Server by sending each batch of
 * items as the table-valued parameter @rows. Before building any SQL or row data, it asks the
 * server which columns the Forms2021 table type "1099-CAP_tbl" has, and caches that list for the
 * process. Only properties whose column appears in that list are written, selected or read back.
 * SetConnection must be called before Select, Insert, Update or Delete, because each of those
 * calls CheckConnection first. Select, Update and Delete also rebuild a map from Id to item, which
 * Select then uses to copy the returned rows back into the caller's objects.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;
namespace RalriTo.Forms2021
{
    /// <summary>
    /// Implements IDatabaseOperations for one form type. One instance keeps a borrowed connection
    /// and transaction, plus an Id map that holds only the batch from the latest Select, Update or
    /// Delete. The column-name cache is static, so all instances share it.
    /// </summary>
    [FormType("1099-CAP")]
    [FormYear(2021)]
    [DataOperations]
    public class _1099_CAP_DatabaseOperations : IDatabaseOperations 
    {
        private delegate void SetSqlParameters(SqlParameterCollection parameters, I_1099_CAP data);

        /// <summary>
        /// Both fields come from the IDatabaseConnection passed to SetConnection. This class opens
        /// the connection when it finds it closed, but no method here closes or disposes it or the
        /// transaction, so the caller owns their lifetime.
        /// </summary>
        private SqlConnection _connection;
        private SqlTransaction _transaction;
        private Func<string, string> _encrypt;
        private Func<string, string> _decrypt;
        
        /// <summary>
        /// This cache is static, so it is shared by every instance in the process.
        /// GetTableParameterColumnNames fills it on its first call. After that it returns the same
        /// list object whatever schema and type names are passed.
        /// </summary>
        private static List<string> _tableColumnNames = new List<string>();

        /// <summary>
        /// The map is keyed by the item's Id. FillDictionary replaces the whole map on each Select,
        /// Update or Delete, so after a call it holds only that call's items.
        /// </summary>
        private Dictionary<long, I_1099_CAP> _IdDataObjectDict = new Dictionary<long, I_1099_CAP>();
        private Dictionary<Guid, I_1099_CAP> _ObjectIdDataObjectDict = new Dictionary<Guid, I_1099_CAP>();
        
        public void SetEncryptionMethods(Func<string, string> encrypt, Func<string, string> decrypt)
        {
            _encrypt = encrypt;
            _decrypt = decrypt;
        }

        /// <summary>
        /// The connection is stored without any state check, and a null Transaction is allowed.
        /// When Transaction is null, commands are sent without one. CheckConnection only tests that
        /// the stored connection is non-null, so this must be called once before any data
        /// operation.
        /// </summary>
        public void SetConnection(IDatabaseConnection connection)
        {
            _connection = connection.Connection;
            _transaction = connection.Transaction;
        }

        /// <summary>
        /// Reads the current database values for the given items, matched by Id, and writes them
        /// back into those same objects. The table data is not returned in the result object. Items
        /// of other types in the list are ignored. Items whose Id has no table row are left
        /// unchanged.
        /// </summary>
        public DatabaseOperationResult Select(List<object> dataItems) 
        {
            CheckConnection();
            
            var sql = GetSelectSql();
            // The map must be filled before ExecuteData runs, because the row mapping looks each
            // returned Id up in it. ChangeListType builds a new list on each call, but both lists
            // hold the same item objects, so the values written back reach the caller's items.
            // Duplicate Ids make ToDictionary throw here, outside the try in ExecuteData, so that
            // exception reaches the caller instead of becoming a failed result.
            FillDictionary(ChangeListType(dataItems));
            return ExecuteData(ChangeListType(dataItems), sql);
        }
        
        /// <summary>
        /// Inserts one table row per matching item, using each item's own Id as given. No Id map is
        /// built and nothing is read back, so the items are not changed.
        /// </summary>
        public DatabaseOperationResult Insert(List<object> dataItems)
        {
            CheckConnection();
            
            var sql = GetInsertSql();
            
            return ExecuteSql(ChangeListType(dataItems), sql);
        }

        /// <summary>
        /// Overwrites every column that the table type has, except Id, for table rows whose Id
        /// matches an item. Null item values are written as NULL, so an item with an empty property
        /// clears that column.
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
        /// Keeps only the elements whose runtime type implements I_1099_CAP and drops the rest
        /// without error. For example, a list with two such items and one string yields two items.
        /// A null element makes q.GetType() throw NullReferenceException.
        /// </summary>
        private List<I_1099_CAP> ChangeListType(List<object> objects)
        {
            Type t = typeof(I_1099_CAP);
            return objects.Where(q => t.IsAssignableFrom(q.GetType())).Select(q => (I_1099_CAP)q).ToList();
        }
        
        /// <summary>
        /// Uses the same type filter as ChangeListType but returns the objects uncast. This lets a
        /// caller pick out the items this class would process from a mixed list.
        /// </summary>
        public List<object> ExtractOperableItems(List<object> objects)
        {
            Type t = typeof(I_1099_CAP);
            return objects.Where(q => t.IsAssignableFrom(q.GetType())).ToList();
        }

        /// <summary>
        /// Checks only that SetConnection has stored a connection. It does not check whether that
        /// connection is open; the execute methods open it when it is closed.
        /// </summary>
        private void CheckConnection()
        {
            if (_connection == null)
            {
                throw new Exception( "SetConnection must be called before other methods");
            }
        }

        private void ClearDictionaries()
        {
            _IdDataObjectDict.Clear();
        }

        /// <summary>
        /// ToDictionary throws ArgumentException when two items share an Id. For example, two items
        /// with Id 7 fail before any SQL is sent. An empty list gives an empty map.
        /// </summary>
        private void FillDictionary(List<I_1099_CAP> dataItems)
        {
            ClearDictionaries();

            _IdDataObjectDict = dataItems.ToDictionary(x => x.Id, x => x);
        }

        private DatabaseOperationResult ExecuteData(List<I_1099_CAP> dataItems, string sql)
        {
            // Only the Closed state triggers Open. A connection the caller already opened is used
            // as is, which lets several operations run on one connection and transaction.
            if(_connection.State == ConnectionState.Closed)
            {
                _connection.Open();
            }
            
            using (SqlCommand command = new SqlCommand())
            {
                // SqlClient rejects a command on a connection with a pending local transaction
                // unless the command's Transaction is set. Assigning the stored one keeps every
                // statement inside the caller's transaction.
                if(_transaction != null)
                {
                    command.Transaction = _transaction;
                }
                
                command.Connection = _connection;
                command.CommandType = CommandType.Text;

                command.CommandText = sql;

                // The DataTable is built outside the try. An error here, such as a table type
                // without an Id column, propagates to the caller instead of coming back as a
                // failed result.
                var dataTable = GetDataIntoTableValue(dataItems);

                // The TypeName must name the same table type whose columns
                // GetTableParameterColumnNames read. Otherwise the DataTable's columns would not
                // line up with the type the server expects.
                var parameter = new SqlParameter("@rows", SqlDbType.Structured)
                {
                    Value = dataTable,
                    TypeName = "Forms2021.1099-CAP_tbl"
                };
                command.Parameters.Add(parameter);

                try
                {
                    using (SqlDataAdapter adapter = new SqlDataAdapter(command))
                    {
                        DataSet result = new DataSet();
                        // The SELECT returns a single result set, so Tables[0] holds one row for
                        // each item Id that exists in the table.
                        adapter.Fill(result);

                        var resultTable = result.Tables[0];

                        //Map results to data items
                        foreach (DataRow row in resultTable.Rows)
                        {
                            // A returned Id that is not in the map stops the loop with an
                            // exception, which the catch below turns into a failed result.
                            var dataObject = FindDataObjectUsingDataRow(row);
                            if (dataObject == null)
                            {
                                throw new Exception("Value not found when mapping results");
                            }
                            FillObjectFromDataRow(row, dataObject);
                        }
                    }
                    // A success result carries a null exception and empty SQL text; only a failure
                    // carries the statement that was run.
                    return new DatabaseOperationResult(true, null, "");
                }
                catch (Exception e)
                {
                    // The failed result carries the exception and the SQL text, so the caller can
                    // see which generated statement failed.
                    return new DatabaseOperationResult(false, e, sql);
                }
            }
        }

        /// <summary>
        /// The cast to long needs the Id column to come back as a non-null SQL bigint. An int
        /// column or a NULL value makes the cast throw InvalidCastException. It returns null when
        /// the Id is not in the current map.
        /// </summary>
        private I_1099_CAP FindDataObjectUsingDataRow(DataRow row)
        {
            var id = (long)row["Id"];
                
            if (_IdDataObjectDict.ContainsKey(id))
            {
                return _IdDataObjectDict[id];
            }
            return null;
        }

        /// <summary>
        /// Copies the selected values into the item. Presence is checked against the table type's
        /// column list rather than the result set. This works because GetSelectSql selects exactly
        /// those columns, so every column checked here exists in the row. DataRow.Field returns
        /// null for a NULL value when the type is nullable or a reference type.
        /// </summary>
        private void FillObjectFromDataRow(DataRow row, I_1099_CAP dataObject)
        {
            var columns = GetTableParameterColumnNames("Forms2021", "1099-CAP_tbl");
            HashSet<string> columnSet = new HashSet<string>();

            foreach (var column in columns)
            {
                columnSet.Add(column);
            }

            // Id is set before the other columns. It is the same value the row was looked up by,
            // so this assignment does not change which item is updated.
            dataObject.Id = (long)row["Id"];
            
            if (columnSet.Contains("VOID_"))
            {
                // Field<bool?> needs the server column to arrive as a SQL bit. Any other type
                // throws InvalidCastException, which ExecuteData reports as a failed result.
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
            if (columnSet.Contains("CREDITORS_telephone_number_"))
            {
                dataObject.CREDITORS_telephone_number_ = row.Field<string>("CREDITORS_telephone_number_");
            }
            if (columnSet.Contains("Account_number_"))
            {
                dataObject.Account_number_ = row.Field<string>("Account_number_");
            }
            if (columnSet.Contains("CORPORATIONS_Name1_"))
            {
                dataObject.CORPORATIONS_Name1_ = row.Field<string>("CORPORATIONS_Name1_");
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
            if (columnSet.Contains("SHAREHOLDERS_TIN_"))
            {
                dataObject.SHAREHOLDERS_TIN_ = row.Field<string>("SHAREHOLDERS_TIN_");
            }
            if (columnSet.Contains("SHAREHOLDERS_Name1_"))
            {
                dataObject.SHAREHOLDERS_Name1_ = row.Field<string>("SHAREHOLDERS_Name1_");
            }
            if (columnSet.Contains("SHAREHOLDERS_Name2_"))
            {
                dataObject.SHAREHOLDERS_Name2_ = row.Field<string>("SHAREHOLDERS_Name2_");
            }
            if (columnSet.Contains("SHAREHOLDERS_city_"))
            {
                dataObject.SHAREHOLDERS_city_ = row.Field<string>("SHAREHOLDERS_city_");
            }
            if (columnSet.Contains("SHAREHOLDERS_country_"))
            {
                dataObject.SHAREHOLDERS_country_ = row.Field<string>("SHAREHOLDERS_country_");
            }
            if (columnSet.Contains("SHAREHOLDERS_ZIP_"))
            {
                dataObject.SHAREHOLDERS_ZIP_ = row.Field<string>("SHAREHOLDERS_ZIP_");
            }
            if (columnSet.Contains("Date_sale_exchange_"))
            {
                // A NULL date becomes null on the item. A non-null value must be a SQL date or
                // datetime type so that it arrives as DateTime.
                dataObject.Date_sale_exchange_ = row.Field<DateTime?>("Date_sale_exchange_");
            }
            if (columnSet.Contains("CORPORATIONS_TIN_"))
            {
                dataObject.CORPORATIONS_TIN_ = row.Field<string>("CORPORATIONS_TIN_");
            }
            if (columnSet.Contains("No_shares_exchange_"))
            {
                // Field does not widen or narrow types, so this column must be a SQL int. A bigint
                // or smallint column would throw InvalidCastException.
                dataObject.No_shares_exchange_ = row.Field<int?>("No_shares_exchange_");
            }
            if (columnSet.Contains("Box5_"))
            {
                dataObject.Box5_ = row.Field<string>("Box5_");
            }
            if (columnSet.Contains("Classes_stock_exchange_"))
            {
                dataObject.Classes_stock_exchange_ = row.Field<string>("Classes_stock_exchange_");
            }
            if (columnSet.Contains("CORPORATIONS_Name2_"))
            {
                dataObject.CORPORATIONS_Name2_ = row.Field<string>("CORPORATIONS_Name2_");
            }
            if (columnSet.Contains("CORPORATIONS_city_"))
            {
                dataObject.CORPORATIONS_city_ = row.Field<string>("CORPORATIONS_city_");
            }
            if (columnSet.Contains("CORPORATIONS_address1_"))
            {
                dataObject.CORPORATIONS_address1_ = row.Field<string>("CORPORATIONS_address1_");
            }
            if (columnSet.Contains("CORPORATIONS_address2_"))
            {
                dataObject.CORPORATIONS_address2_ = row.Field<string>("CORPORATIONS_address2_");
            }
            if (columnSet.Contains("SHAREHOLDERS_address1_"))
            {
                dataObject.SHAREHOLDERS_address1_ = row.Field<string>("SHAREHOLDERS_address1_");
            }
            if (columnSet.Contains("SHAREHOLDERS_address2_"))
            {
                dataObject.SHAREHOLDERS_address2_ = row.Field<string>("SHAREHOLDERS_address2_");
            }
            if (columnSet.Contains("Aggregate_amount_"))
            {
                // The amount column must arrive as decimal, from a SQL decimal, numeric or money
                // column, for Field<decimal?> to succeed.
                dataObject.Aggregate_amount_ = row.Field<decimal?>("Aggregate_amount_");
            }
            if (columnSet.Contains("For_calendar_year_"))
            {
                dataObject.For_calendar_year_ = row.Field<string>("For_calendar_year_");
            }
            if (columnSet.Contains("SHAREHOLDERS_state_"))
            {
                dataObject.SHAREHOLDERS_state_ = row.Field<string>("SHAREHOLDERS_state_");
            }
            if (columnSet.Contains("SHAREHOLDERS_phone_"))
            {
                dataObject.SHAREHOLDERS_phone_ = row.Field<string>("SHAREHOLDERS_phone_");
            }
            if (columnSet.Contains("SHAREHOLDERS_email_"))
            {
                dataObject.SHAREHOLDERS_email_ = row.Field<string>("SHAREHOLDERS_email_");
            }
            if (columnSet.Contains("CORPORATIONS_email_"))
            {
                dataObject.CORPORATIONS_email_ = row.Field<string>("CORPORATIONS_email_");
            }
            
        }

        private DatabaseOperationResult ExecuteSql(List<I_1099_CAP> dataItems, string sql)
        {
            if(_connection.State == ConnectionState.Closed)
            {
                _connection.Open();
            }
            
            using (SqlCommand command = new SqlCommand())
            {
                if(_transaction != null)
                {
                    command.Transaction = _transaction;
                }
                
                command.Connection = _connection;
                command.CommandType = CommandType.Text;

                command.CommandText = sql;

                var dataTable = GetDataIntoTableValue(dataItems);

                var parameter = new SqlParameter("@rows", SqlDbType.Structured)
                {
                    Value = dataTable,
                    TypeName = "Forms2021.1099-CAP_tbl"
                };
                command.Parameters.Add(parameter);

                try
                {
                    // The affected row count is discarded. An Update or Delete whose Ids match no
                    // table rows still returns success. An empty item list sends an empty @rows
                    // and also succeeds.
                    command.ExecuteNonQuery();
                    return new DatabaseOperationResult(true, null, "");
                }
                catch (Exception e)
                {
                    return new DatabaseOperationResult(false, e, sql);
                }
            }
        }
        
        private DataTable GetDataIntoTableValue(List <I_1099_CAP> dataItems)
        {
            var result = new DataTable();
            // The columns hold text: amounts and dates are written in the invariant culture, which the server reads.
            result.ColumnChanging += (sender, e) => e.ProposedValue = (e.ProposedValue as IFormattable)?.ToString(null, System.Globalization.CultureInfo.InvariantCulture) ?? e.ProposedValue;
            //Could be a problem with SQL Injection, but the other option is to have all columns
            //In our database mapped to objects.
            //In generic terms, this means that if a column isn't in our data object that it gets ignored here
            
            var tableColumns = GetTableParameterColumnNames("Forms2021", "1099-CAP_tbl");
            HashSet<string> columns = new HashSet<string>();
            
            foreach (var columnName in tableColumns)
            {
                // Columns.Add with only a name creates string columns. Every value set below
                // therefore passes through the ColumnChanging handler and is stored as text.
                result.Columns.Add(columnName);
                columns.Add(columnName);
            }

            foreach (var dataItem in dataItems)
            {
                DataRow row = result.NewRow();
                // Id is set unconditionally, so the table type must have an Id column. Without
                // one, the DataRow indexer throws ArgumentException.
                row["Id"] = dataItem.Id;
                
                if (columns.Contains("VOID_"))
                {
                    // An empty nullable is written as DBNull.Value so that the server receives
                    // NULL for this row's VOID_ value.
                    if (dataItem.VOID_.HasValue)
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
                    if (dataItem.CORRECTED_.HasValue)
                    {
                        row["CORRECTED_"] = dataItem.CORRECTED_;
                    }
                    else
                    {
                        row["CORRECTED_"] = DBNull.Value;
                    }
                }
                if (columns.Contains("CREDITORS_telephone_number_"))
                {
                    
                    // String properties are assigned directly, with no HasValue check, because a
                    // string has no Nullable wrapper.
                    row["CREDITORS_telephone_number_"] = dataItem.CREDITORS_telephone_number_;
                    
                }
                if (columns.Contains("Account_number_"))
                {
                    
                    row["Account_number_"] = dataItem.Account_number_;
                    
                }
                if (columns.Contains("CORPORATIONS_Name1_"))
                {
                    
                    row["CORPORATIONS_Name1_"] = dataItem.CORPORATIONS_Name1_;
                    
                }
                if (columns.Contains("CORPORATIONS_state_"))
                {
                    
                    row["CORPORATIONS_state_"] = dataItem.CORPORATIONS_state_;
                    
                }
                if (columns.Contains("CORPORATIONS_country_code_"))
                {
                    
                    row["CORPORATIONS_country_code_"] = dataItem.CORPORATIONS_country_code_;
                    
                }
                if (columns.Contains("CORPORATIONS_ZIP_code_"))
                {
                    
                    row["CORPORATIONS_ZIP_code_"] = dataItem.CORPORATIONS_ZIP_code_;
                    
                }
                if (columns.Contains("SHAREHOLDERS_TIN_"))
                {
                    
                    row["SHAREHOLDERS_TIN_"] = dataItem.SHAREHOLDERS_TIN_;
                    
                }
                if (columns.Contains("SHAREHOLDERS_Name1_"))
                {
                    
                    row["SHAREHOLDERS_Name1_"] = dataItem.SHAREHOLDERS_Name1_;
                    
                }
                if (columns.Contains("SHAREHOLDERS_Name2_"))
                {
                    
                    row["SHAREHOLDERS_Name2_"] = dataItem.SHAREHOLDERS_Name2_;
                    
                }
                if (columns.Contains("SHAREHOLDERS_city_"))
                {
                    
                    row["SHAREHOLDERS_city_"] = dataItem.SHAREHOLDERS_city_;
                    
                }
                if (columns.Contains("SHAREHOLDERS_country_"))
                {
                    
                    row["SHAREHOLDERS_country_"] = dataItem.SHAREHOLDERS_country_;
                    
                }
                if (columns.Contains("SHAREHOLDERS_ZIP_"))
                {
                    
                    row["SHAREHOLDERS_ZIP_"] = dataItem.SHAREHOLDERS_ZIP_;
                    
                }
                if (columns.Contains("Date_sale_exchange_"))
                {
                    
                    // The date is assigned without a HasValue branch. A set value becomes
                    // invariant-culture text through the ColumnChanging handler, so its form does
                    // not depend on the machine's culture.
                    row["Date_sale_exchange_"] = dataItem.Date_sale_exchange_;
                    
                }
                if (columns.Contains("CORPORATIONS_TIN_"))
                {
                    
                    row["CORPORATIONS_TIN_"] = dataItem.CORPORATIONS_TIN_;
                    
                }
                if (columns.Contains("No_shares_exchange_"))
                {
                    if (dataItem.No_shares_exchange_.HasValue)
                    {
                        row["No_shares_exchange_"] = dataItem.No_shares_exchange_;
                    }
                    else
                    {
                        row["No_shares_exchange_"] = DBNull.Value;
                    }
                }
                if (columns.Contains("Box5_"))
                {
                    
                    row["Box5_"] = dataItem.Box5_;
                    
                }
                if (columns.Contains("Classes_stock_exchange_"))
                {
                    
                    row["Classes_stock_exchange_"] = dataItem.Classes_stock_exchange_;
                    
                }
                if (columns.Contains("CORPORATIONS_Name2_"))
                {
                    
                    row["CORPORATIONS_Name2_"] = dataItem.CORPORATIONS_Name2_;
                    
                }
                if (columns.Contains("CORPORATIONS_city_"))
                {
                    
                    row["CORPORATIONS_city_"] = dataItem.CORPORATIONS_city_;
                    
                }
                if (columns.Contains("CORPORATIONS_address1_"))
                {
                    
                    row["CORPORATIONS_address1_"] = dataItem.CORPORATIONS_address1_;
                    
                }
                if (columns.Contains("CORPORATIONS_address2_"))
                {
                    
                    row["CORPORATIONS_address2_"] = dataItem.CORPORATIONS_address2_;
                    
                }
                if (columns.Contains("SHAREHOLDERS_address1_"))
                {
                    
                    row["SHAREHOLDERS_address1_"] = dataItem.SHAREHOLDERS_address1_;
                    
                }
                if (columns.Contains("SHAREHOLDERS_address2_"))
                {
                    
                    row["SHAREHOLDERS_address2_"] = dataItem.SHAREHOLDERS_address2_;
                    
                }
                if (columns.Contains("Aggregate_amount_"))
                {
                    if (dataItem.Aggregate_amount_.HasValue)
                    {
                        // For example, 1234.5m reaches the row as the text "1234.5" even where the
                        // current culture would write "1234,5". The server can then read the value
                        // back as 1234.5.
                        row["Aggregate_amount_"] = dataItem.Aggregate_amount_;
                    }
                    else
                    {
                        row["Aggregate_amount_"] = DBNull.Value;
                    }
                }
                if (columns.Contains("For_calendar_year_"))
                {
                    
                    row["For_calendar_year_"] = dataItem.For_calendar_year_;
                    
                }
                if (columns.Contains("SHAREHOLDERS_state_"))
                {
                    
                    row["SHAREHOLDERS_state_"] = dataItem.SHAREHOLDERS_state_;
                    
                }
                if (columns.Contains("SHAREHOLDERS_phone_"))
                {
                    
                    row["SHAREHOLDERS_phone_"] = dataItem.SHAREHOLDERS_phone_;
                    
                }
                if (columns.Contains("SHAREHOLDERS_email_"))
                {
                    
                    row["SHAREHOLDERS_email_"] = dataItem.SHAREHOLDERS_email_;
                    
                }
                if (columns.Contains("CORPORATIONS_email_"))
                {
                    
                    row["CORPORATIONS_email_"] = dataItem.CORPORATIONS_email_;
                    
                }
                if (columns.Contains("CORPORATIONS_phone_"))
                {
                    
                    row["CORPORATIONS_phone_"] = dataItem.CORPORATIONS_phone_;
                    
                }
                // The row is added only after all its columns are set. For example, three items
                // give a DataTable with three rows, in the same order as the item list.
                result.Rows.Add(row);
            }

            return result;
        }

        private string GetInsertSql()
        {
            var columns = GetTableParameterColumnNames("Forms2021", "1099-CAP_tbl");
            HashSet<string> columnSet = new HashSet<string>();

            foreach (var column in columns)
            {
                columnSet.Add(column);
            }
            
            var firstPartSql =    "INSERT INTO [Forms2021].[1099-CAP] (";
            var secondPartSql =   ") SELECT ";
            
            // Id is always listed, so each inserted row keeps the Id the item carried. Because of
            // this, both parts end in ", " before the trim below.
            firstPartSql += "[Id], ";
            secondPartSql += "[Id], ";
            if (columnSet.Contains("VOID_"))
            {
                firstPartSql += "[VOID_], ";
                secondPartSql += "[VOID_], ";
            }
            if (columnSet.Contains("CORRECTED_"))
            {
                firstPartSql += "[CORRECTED_], ";
                secondPartSql += "[CORRECTED_], ";
            }
            if (columnSet.Contains("CREDITORS_telephone_number_"))
            {
                firstPartSql += "[CREDITORS_telephone_number_], ";
                secondPartSql += "[CREDITORS_telephone_number_], ";
            }
            if (columnSet.Contains("Account_number_"))
            {
                firstPartSql += "[Account_number_], ";
                secondPartSql += "[Account_number_], ";
            }
            if (columnSet.Contains("CORPORATIONS_Name1_"))
            {
                firstPartSql += "[CORPORATIONS_Name1_], ";
                secondPartSql += "[CORPORATIONS_Name1_], ";
            }
            if (columnSet.Contains("CORPORATIONS_state_"))
            {
                firstPartSql += "[CORPORATIONS_state_], ";
                secondPartSql += "[CORPORATIONS_state_], ";
            }
            if (columnSet.Contains("CORPORATIONS_country_code_"))
            {
                firstPartSql += "[CORPORATIONS_country_code_], ";
                secondPartSql += "[CORPORATIONS_country_code_], ";
            }
            if (columnSet.Contains("CORPORATIONS_ZIP_code_"))
            {
                firstPartSql += "[CORPORATIONS_ZIP_code_], ";
                secondPartSql += "[CORPORATIONS_ZIP_code_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_TIN_"))
            {
                firstPartSql += "[SHAREHOLDERS_TIN_], ";
                secondPartSql += "[SHAREHOLDERS_TIN_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_Name1_"))
            {
                firstPartSql += "[SHAREHOLDERS_Name1_], ";
                secondPartSql += "[SHAREHOLDERS_Name1_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_Name2_"))
            {
                firstPartSql += "[SHAREHOLDERS_Name2_], ";
                secondPartSql += "[SHAREHOLDERS_Name2_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_city_"))
            {
                firstPartSql += "[SHAREHOLDERS_city_], ";
                secondPartSql += "[SHAREHOLDERS_city_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_country_"))
            {
                firstPartSql += "[SHAREHOLDERS_country_], ";
                secondPartSql += "[SHAREHOLDERS_country_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_ZIP_"))
            {
                firstPartSql += "[SHAREHOLDERS_ZIP_], ";
                secondPartSql += "[SHAREHOLDERS_ZIP_], ";
            }
            if (columnSet.Contains("Date_sale_exchange_"))
            {
                firstPartSql += "[Date_sale_exchange_], ";
                secondPartSql += "[Date_sale_exchange_], ";
            }
            if (columnSet.Contains("CORPORATIONS_TIN_"))
            {
                firstPartSql += "[CORPORATIONS_TIN_], ";
                secondPartSql += "[CORPORATIONS_TIN_], ";
            }
            if (columnSet.Contains("No_shares_exchange_"))
            {
                firstPartSql += "[No_shares_exchange_], ";
                secondPartSql += "[No_shares_exchange_], ";
            }
            if (columnSet.Contains("Box5_"))
            {
                firstPartSql += "[Box5_], ";
                secondPartSql += "[Box5_], ";
            }
            if (columnSet.Contains("Classes_stock_exchange_"))
            {
                firstPartSql += "[Classes_stock_exchange_], ";
                secondPartSql += "[Classes_stock_exchange_], ";
            }
            if (columnSet.Contains("CORPORATIONS_Name2_"))
            {
                firstPartSql += "[CORPORATIONS_Name2_], ";
                secondPartSql += "[CORPORATIONS_Name2_], ";
            }
            if (columnSet.Contains("CORPORATIONS_city_"))
            {
                firstPartSql += "[CORPORATIONS_city_], ";
                secondPartSql += "[CORPORATIONS_city_], ";
            }
            if (columnSet.Contains("CORPORATIONS_address1_"))
            {
                firstPartSql += "[CORPORATIONS_address1_], ";
                secondPartSql += "[CORPORATIONS_address1_], ";
            }
            if (columnSet.Contains("CORPORATIONS_address2_"))
            {
                firstPartSql += "[CORPORATIONS_address2_], ";
                secondPartSql += "[CORPORATIONS_address2_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_address1_"))
            {
                firstPartSql += "[SHAREHOLDERS_address1_], ";
                secondPartSql += "[SHAREHOLDERS_address1_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_address2_"))
            {
                firstPartSql += "[SHAREHOLDERS_address2_], ";
                secondPartSql += "[SHAREHOLDERS_address2_], ";
            }
            if (columnSet.Contains("Aggregate_amount_"))
            {
                firstPartSql += "[Aggregate_amount_], ";
                secondPartSql += "[Aggregate_amount_], ";
            }
            if (columnSet.Contains("For_calendar_year_"))
            {
                firstPartSql += "[For_calendar_year_], ";
                secondPartSql += "[For_calendar_year_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_state_"))
            {
                firstPartSql += "[SHAREHOLDERS_state_], ";
                secondPartSql += "[SHAREHOLDERS_state_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_phone_"))
            {
                firstPartSql += "[SHAREHOLDERS_phone_], ";
                secondPartSql += "[SHAREHOLDERS_phone_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_email_"))
            {
                firstPartSql += "[SHAREHOLDERS_email_], ";
                secondPartSql += "[SHAREHOLDERS_email_], ";
            }
            if (columnSet.Contains("CORPORATIONS_email_"))
            {
                firstPartSql += "[CORPORATIONS_email_], ";
                secondPartSql += "[CORPORATIONS_email_], ";
            }
            if (columnSet.Contains("CORPORATIONS_phone_"))
            {
                firstPartSql += "[CORPORATIONS_phone_], ";
                secondPartSql += "[CORPORATIONS_phone_], ";
            }
            
            // Each appended name ends with ", ", so cutting the last two characters removes only
            // the final separator. For example, "...([Id], [VOID_], " becomes "...([Id], [VOID_]".
            firstPartSql = firstPartSql.Substring(0, firstPartSql.Length - 2);
            secondPartSql = secondPartSql.Substring(0, secondPartSql.Length - 2);
            
            // The leading space in " FROM @rows" is needed because the trim left the select list
            // without a trailing space.
            var sql = firstPartSql + secondPartSql + " FROM @rows";
            
            return sql;
        }

        private string GetUpdateSql()
        {
            var columns = GetTableParameterColumnNames("Forms2021", "1099-CAP_tbl");
            HashSet<string> columnSet = new HashSet<string>();

            foreach (var column in columns)
            {
                columnSet.Add(column);
            }
            
            var firstPartSql =  "UPDATE a SET ";
            var secondPartSql = " FROM [Forms2021].[1099-CAP] a INNER JOIN @rows b ";
            // The join limits the update to table rows that have an Id in @rows. Rows with other
            // Ids are untouched.
            var thirdPartSql =  "ON a.[Id] = b.Id";

            if (columnSet.Contains("VOID_"))
            {
                firstPartSql += "a.[VOID_] = b.[VOID_], ";
            }
            if (columnSet.Contains("CORRECTED_"))
            {
                firstPartSql += "a.[CORRECTED_] = b.[CORRECTED_], ";
            }
            if (columnSet.Contains("CREDITORS_telephone_number_"))
            {
                firstPartSql += "a.[CREDITORS_telephone_number_] = b.[CREDITORS_telephone_number_], ";
            }
            if (columnSet.Contains("Account_number_"))
            {
                firstPartSql += "a.[Account_number_] = b.[Account_number_], ";
            }
            if (columnSet.Contains("CORPORATIONS_Name1_"))
            {
                firstPartSql += "a.[CORPORATIONS_Name1_] = b.[CORPORATIONS_Name1_], ";
            }
            if (columnSet.Contains("CORPORATIONS_state_"))
            {
                firstPartSql += "a.[CORPORATIONS_state_] = b.[CORPORATIONS_state_], ";
            }
            if (columnSet.Contains("CORPORATIONS_country_code_"))
            {
                firstPartSql += "a.[CORPORATIONS_country_code_] = b.[CORPORATIONS_country_code_], ";
            }
            if (columnSet.Contains("CORPORATIONS_ZIP_code_"))
            {
                firstPartSql += "a.[CORPORATIONS_ZIP_code_] = b.[CORPORATIONS_ZIP_code_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_TIN_"))
            {
                firstPartSql += "a.[SHAREHOLDERS_TIN_] = b.[SHAREHOLDERS_TIN_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_Name1_"))
            {
                firstPartSql += "a.[SHAREHOLDERS_Name1_] = b.[SHAREHOLDERS_Name1_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_Name2_"))
            {
                firstPartSql += "a.[SHAREHOLDERS_Name2_] = b.[SHAREHOLDERS_Name2_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_city_"))
            {
                firstPartSql += "a.[SHAREHOLDERS_city_] = b.[SHAREHOLDERS_city_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_country_"))
            {
                firstPartSql += "a.[SHAREHOLDERS_country_] = b.[SHAREHOLDERS_country_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_ZIP_"))
            {
                firstPartSql += "a.[SHAREHOLDERS_ZIP_] = b.[SHAREHOLDERS_ZIP_], ";
            }
            if (columnSet.Contains("Date_sale_exchange_"))
            {
                firstPartSql += "a.[Date_sale_exchange_] = b.[Date_sale_exchange_], ";
            }
            if (columnSet.Contains("CORPORATIONS_TIN_"))
            {
                firstPartSql += "a.[CORPORATIONS_TIN_] = b.[CORPORATIONS_TIN_], ";
            }
            if (columnSet.Contains("No_shares_exchange_"))
            {
                firstPartSql += "a.[No_shares_exchange_] = b.[No_shares_exchange_], ";
            }
            if (columnSet.Contains("Box5_"))
            {
                firstPartSql += "a.[Box5_] = b.[Box5_], ";
            }
            if (columnSet.Contains("Classes_stock_exchange_"))
            {
                firstPartSql += "a.[Classes_stock_exchange_] = b.[Classes_stock_exchange_], ";
            }
            if (columnSet.Contains("CORPORATIONS_Name2_"))
            {
                firstPartSql += "a.[CORPORATIONS_Name2_] = b.[CORPORATIONS_Name2_], ";
            }
            if (columnSet.Contains("CORPORATIONS_city_"))
            {
                firstPartSql += "a.[CORPORATIONS_city_] = b.[CORPORATIONS_city_], ";
            }
            if (columnSet.Contains("CORPORATIONS_address1_"))
            {
                firstPartSql += "a.[CORPORATIONS_address1_] = b.[CORPORATIONS_address1_], ";
            }
            if (columnSet.Contains("CORPORATIONS_address2_"))
            {
                firstPartSql += "a.[CORPORATIONS_address2_] = b.[CORPORATIONS_address2_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_address1_"))
            {
                firstPartSql += "a.[SHAREHOLDERS_address1_] = b.[SHAREHOLDERS_address1_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_address2_"))
            {
                firstPartSql += "a.[SHAREHOLDERS_address2_] = b.[SHAREHOLDERS_address2_], ";
            }
            if (columnSet.Contains("Aggregate_amount_"))
            {
                firstPartSql += "a.[Aggregate_amount_] = b.[Aggregate_amount_], ";
            }
            if (columnSet.Contains("For_calendar_year_"))
            {
                firstPartSql += "a.[For_calendar_year_] = b.[For_calendar_year_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_state_"))
            {
                firstPartSql += "a.[SHAREHOLDERS_state_] = b.[SHAREHOLDERS_state_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_phone_"))
            {
                firstPartSql += "a.[SHAREHOLDERS_phone_] = b.[SHAREHOLDERS_phone_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_email_"))
            {
                firstPartSql += "a.[SHAREHOLDERS_email_] = b.[SHAREHOLDERS_email_], ";
            }
            if (columnSet.Contains("CORPORATIONS_email_"))
            {
                firstPartSql += "a.[CORPORATIONS_email_] = b.[CORPORATIONS_email_], ";
            }
            if (columnSet.Contains("CORPORATIONS_phone_"))
            {
                firstPartSql += "a.[CORPORATIONS_phone_] = b.[CORPORATIONS_phone_], ";
            }
            
            // This removes the final ", " after the last assignment. The FROM part starts with a
            // space, so the join text still follows the SET list correctly.
            firstPartSql = firstPartSql.Substring(0, firstPartSql.Length - 2);
            
            var sql = firstPartSql + secondPartSql + thirdPartSql;
            
            return sql;
        }

        private string GetSelectSql()
        {
            var columns = GetTableParameterColumnNames("Forms2021", "1099-CAP_tbl");
            HashSet<string> columnSet = new HashSet<string>();

            foreach (var column in columns)
            {
                columnSet.Add(column);
            }
            
            // Starting with "a.[Id], " means the text always ends in ", " before the trim, even
            // when the type has no other columns. That case yields "SELECT a.[Id] FROM ...".
            var firstPartSql =  "SELECT a.[Id], ";
            var secondPartSql = " FROM [Forms2021].[1099-CAP] a INNER JOIN @rows b ";
            var thirdPartSql =  "ON a.[Id] = b.Id";

            if (columnSet.Contains("VOID_"))
            {
                firstPartSql += "a.[VOID_], ";
            }
            if (columnSet.Contains("CORRECTED_"))
            {
                firstPartSql += "a.[CORRECTED_], ";
            }
            if (columnSet.Contains("CREDITORS_telephone_number_"))
            {
                firstPartSql += "a.[CREDITORS_telephone_number_], ";
            }
            if (columnSet.Contains("Account_number_"))
            {
                firstPartSql += "a.[Account_number_], ";
            }
            if (columnSet.Contains("CORPORATIONS_Name1_"))
            {
                firstPartSql += "a.[CORPORATIONS_Name1_], ";
            }
            if (columnSet.Contains("CORPORATIONS_state_"))
            {
                firstPartSql += "a.[CORPORATIONS_state_], ";
            }
            if (columnSet.Contains("CORPORATIONS_country_code_"))
            {
                firstPartSql += "a.[CORPORATIONS_country_code_], ";
            }
            if (columnSet.Contains("CORPORATIONS_ZIP_code_"))
            {
                firstPartSql += "a.[CORPORATIONS_ZIP_code_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_TIN_"))
            {
                firstPartSql += "a.[SHAREHOLDERS_TIN_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_Name1_"))
            {
                firstPartSql += "a.[SHAREHOLDERS_Name1_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_Name2_"))
            {
                firstPartSql += "a.[SHAREHOLDERS_Name2_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_city_"))
            {
                firstPartSql += "a.[SHAREHOLDERS_city_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_country_"))
            {
                firstPartSql += "a.[SHAREHOLDERS_country_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_ZIP_"))
            {
                firstPartSql += "a.[SHAREHOLDERS_ZIP_], ";
            }
            if (columnSet.Contains("Date_sale_exchange_"))
            {
                firstPartSql += "a.[Date_sale_exchange_], ";
            }
            if (columnSet.Contains("CORPORATIONS_TIN_"))
            {
                firstPartSql += "a.[CORPORATIONS_TIN_], ";
            }
            if (columnSet.Contains("No_shares_exchange_"))
            {
                firstPartSql += "a.[No_shares_exchange_], ";
            }
            if (columnSet.Contains("Box5_"))
            {
                firstPartSql += "a.[Box5_], ";
            }
            if (columnSet.Contains("Classes_stock_exchange_"))
            {
                firstPartSql += "a.[Classes_stock_exchange_], ";
            }
            if (columnSet.Contains("CORPORATIONS_Name2_"))
            {
                firstPartSql += "a.[CORPORATIONS_Name2_], ";
            }
            if (columnSet.Contains("CORPORATIONS_city_"))
            {
                firstPartSql += "a.[CORPORATIONS_city_], ";
            }
            if (columnSet.Contains("CORPORATIONS_address1_"))
            {
                firstPartSql += "a.[CORPORATIONS_address1_], ";
            }
            if (columnSet.Contains("CORPORATIONS_address2_"))
            {
                firstPartSql += "a.[CORPORATIONS_address2_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_address1_"))
            {
                firstPartSql += "a.[SHAREHOLDERS_address1_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_address2_"))
            {
                firstPartSql += "a.[SHAREHOLDERS_address2_], ";
            }
            if (columnSet.Contains("Aggregate_amount_"))
            {
                firstPartSql += "a.[Aggregate_amount_], ";
            }
            if (columnSet.Contains("For_calendar_year_"))
            {
                firstPartSql += "a.[For_calendar_year_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_state_"))
            {
                firstPartSql += "a.[SHAREHOLDERS_state_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_phone_"))
            {
                firstPartSql += "a.[SHAREHOLDERS_phone_], ";
            }
            if (columnSet.Contains("SHAREHOLDERS_email_"))
            {
                firstPartSql += "a.[SHAREHOLDERS_email_], ";
            }
            if (columnSet.Contains("CORPORATIONS_email_"))
            {
                firstPartSql += "a.[CORPORATIONS_email_], ";
            }
            if (columnSet.Contains("CORPORATIONS_phone_"))
            {
                firstPartSql += "a.[CORPORATIONS_phone_], ";
            }
            
            // This cut removes the trailing separator. The selected column names then match the
            // names FillObjectFromDataRow reads from the returned row.
            firstPartSql = firstPartSql.Substring(0, firstPartSql.Length - 2);
            
            var sql = firstPartSql + secondPartSql + thirdPartSql;
            
            return sql;
        }

        /// <summary>
        /// The DELETE matches on Id alone, so it needs no column list and makes no call to the
        /// server to read one.
        /// </summary>
        private string GetDeleteSql()
        {
            var firstPartSql =  "DELETE a ";
            var secondPartSql = "FROM [Forms2021].[1099-CAP] a INNER JOIN @rows b ";
            var thirdPartSql =  "ON a.[Id] = b.Id";

            var sql = firstPartSql + secondPartSql + thirdPartSql;
            
            return sql;
        }
        
        /// <summary>
        /// Returns the names of the table type's columns, ordered by column_id, from the SQL Server
        /// catalog views. The generated SQL and the DataTable use these names to decide which
        /// properties take part. Once the static cache is filled, later calls return that list
        /// without a query.
        /// </summary>
        public List<string> GetTableParameterColumnNames(string schemaName, string tableTypeName)
        {
            // A non-empty cache is returned at once, so a changed table type is only seen after
            // the process restarts. An empty query result is stored, but the next call queries
            // again because the count is still zero.
            if (_tableColumnNames.Count > 0)
            {
                return _tableColumnNames;
            }
            
            if(_connection.State == ConnectionState.Closed)
            {
                _connection.Open();
            }

            List<string> result = new List<string>();
            
            // The ORDER BY c.column_id gives the columns in their declared order.
            // GetDataIntoTableValue adds its DataTable columns in this same order, which the
            // structured parameter relies on because it matches DataTable columns to the table
            // type by position.
            var sql = @"SELECT c.name AS ColumnName
                FROM sys.table_types tt
                	INNER JOIN sys.columns c ON c.object_id = tt.type_table_object_id
                	INNER JOIN sys.schemas s ON tt.schema_id=s.schema_id
                WHERE tt.name=@tableTypeName
                	AND s.name=@schemaName
                	ORDER BY tt.name, c.column_id";

            using (SqlCommand command = new SqlCommand())
            {
                if(_transaction != null)
                {
                    // This query runs on the caller's transaction for the same reason as the data
                    // commands. A pending local transaction on the connection would otherwise make
                    // SqlClient refuse the command.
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
                    DataTable table = dataSet.Tables[0];

                    foreach (DataRow row in table.Rows)
                    {
                        // Each name is taken as text from the ColumnName alias given in the query.
                        // For example, a type with columns Id and VOID_ yields the list ["Id",
                        // "VOID_"].
                        result.Add(row["ColumnName"].ToString());
                    }
                }
            }

            // The list is stored in the static field before it is returned. Every instance in the
            // process, and every later operation, then reuses it.
            _tableColumnNames = result;

            return result;
        }
    }
}
