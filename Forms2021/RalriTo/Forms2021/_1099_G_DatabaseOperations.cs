/*
 * Moves 1099-G form objects between C# objects and the [Forms2021].[1099-G] SQL Server table. Each
 * operation packs its objects into a table-valued parameter named @rows and runs one set-based
 * INSERT, UPDATE, DELETE or SELECT joined on Id. SetConnection must be called first. Each public
 * operation then drops inputs that do not implement I_1099_G, builds SQL from the user-defined
 * table type's column list, fills a DataTable with one row per object, and runs the command on the
 * shared connection and optional transaction. Select also maps each result row back onto the
 * caller's object through an Id dictionary. The column names are read once from the catalog and
 * cached statically, so the table type decides which properties take part in every statement.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;
using System.Data.SqlClient;
using System.Data;

namespace RalriTo.Forms2021
{
    /// <summary>
    /// These attributes label the class with form type "1099-G" and year 2021. No code in this
    /// class reads them, so changing them only affects code that inspects the attributes.
    /// </summary>
    [FireFormInterfaces.FormType("1099-G")]
    [FireFormInterfaces.FormYear(2021)]
    [FireFormInterfaces.DataOperations]
    
    public class _1099_G_DatabaseOperations : IDatabaseOperations
    {
        /// <summary>
        /// Maps each Id to the caller's object for the current operation. FillDictionary replaces
        /// it on every Select, Update and Delete, and FindDataObjectUsingDataRow reads it while
        /// mapping result rows. Because it is instance state, two operations running at once on one
        /// instance would overwrite each other's map.
        /// </summary>
        Dictionary<long, I_1099_G> _IdDataObjectDict = new Dictionary<long, I_1099_G>();
        Dictionary<Guid, I_1099_G> _ObjectIdDataObjectDict = new Dictionary<Guid, I_1099_G>();

        
        /// <summary>
        /// Set only by SetConnection. Every command in this class runs on this connection. The
        /// class opens it when it is closed but never closes or disposes it.
        /// </summary>
        private SqlConnection _connection;
        /// <summary>
        /// May be null. When set, it is attached to every command, including the catalog query for
        /// column names.
        /// </summary>
        private SqlTransaction _transaction;
        private Func<string, string> _encrypt;
        private Func<string, string> _decrypt;
        /// <summary>
        /// Sets methods to use for encrypting and decrypting data for transmission to the database.  This is only used for database operations
        /// that require encryption.
        /// </summary>
        /// <param name="encrypt">Method to encrypt a string and return a base64 encoded value</param>
        /// <param name="decrypt">Method to decrypt a base64 encoded value and return a string</param>
        public void SetEncryptionMethods(Func<string, string> encrypt, Func<string, string> decrypt)
        {
            _encrypt = encrypt;
            _decrypt = decrypt;
        }
        /// <summary>
        /// Set's a connection to use for database operations along with a transaction.
        /// </summary>
        /// <param name="connection">Connection to use for database operations</param>
        public void SetConnection(IDatabaseConnection connection)
        {
            // Both values are taken from the wrapper in one call, and a later call replaces both.
            // A null Transaction is accepted, and commands then run without one. A null argument
            // throws NullReferenceException here.
            _connection = connection.Connection;
            _transaction = connection.Transaction;
        }
        /// <summary>
        /// Select items from the database.  The items to be selected are inside the dataItems.  The objects in the dataItems with have their
        /// properties updated with the new data.
        /// </summary>
        /// <param name="dataItems"></param>
        /// <returns></returns>
        public DatabaseOperationResult Select(List<object> dataItems)
        {
            // Fails before any SQL is built, because building the SQL reads column names through
            // _connection.
            CheckConnection();

            // Building the statement may open the connection and, on first use, query the catalog
            // for the table type's columns.
            var sql = GetSelectSql();

            // Two items with the same Id make ToDictionary throw ArgumentException. That happens
            // here, outside the try in ExecuteData, so the exception reaches the caller instead of
            // a failed result. The second ChangeListType call below yields the same object
            // references, so result rows are written onto the caller's own objects.
            FillDictionary(ChangeListType(dataItems));

            // Objects whose Id has no stored row get no result row and keep their current values.
            // Only matched objects are overwritten.
            return ExecuteData(ChangeListType(dataItems), sql);
        }
        /// <summary>
        /// Insert items into the database.
        /// </summary>
        /// <param name="dataItems">Items to be inserted.</param>
        /// <returns>Results of the operation.</returns>
        public DatabaseOperationResult Insert(List<object> dataItems)
        {
            // Without SetConnection this throws a plain Exception instead of returning a failed
            // result.
            CheckConnection();

            // Insert needs no Id map because nothing is read back. Duplicate Ids in the input go
            // to the database, and the database decides whether they are accepted.
            var sql = GetInsertSql();

            // Non-form objects in the list are dropped silently. An input with no forms still runs
            // the INSERT with an empty @rows, which inserts nothing and reports success.
            return ExecuteSql(ChangeListType(dataItems), sql);
        }
        /// <summary>
        /// Updates items in the database.
        /// </summary>
        /// <param name="dataItems">Items to be updated.</param>
        /// <returns>Results of the database operation.</returns>
        public DatabaseOperationResult Update(List<object> dataItems)
        {
            CheckConnection();

            // The UPDATE sets every column in the table type from @rows, so the whole stored row
            // for each Id is replaced, not merged.
            var sql = GetUpdateSql();

            // Rebuilding the Id map means duplicate Ids in the input throw ArgumentException here,
            // before any SQL runs.
            FillDictionary(ChangeListType(dataItems));

            // The affected-row count is not checked, so an item whose Id matches no stored row
            // still gives a successful result.
            return ExecuteSql(ChangeListType(dataItems), sql);
        }
        /// <summary>
        /// Deletes items in the database.  The rows matching the ids of the items are removed.
        /// </summary>
        /// <param name="dataItems">Items to be deleted.</param>
        /// <returns>Results of the deletation transaction.</returns>
        public DatabaseOperationResult Delete(List<object> dataItems)
        {
            CheckConnection();

            // The DELETE only reads b.Id, but ExecuteSql still packs every table-type column of
            // each item into @rows.
            var sql = GetDeleteSql();

            // As in Update, duplicate Ids throw here before the delete is attempted.
            FillDictionary(ChangeListType(dataItems));

            return ExecuteSql(ChangeListType(dataItems), sql);
        }
        /// <summary>
        /// Helper method returns list of items that can be operated.  This removes items that do not apply to the implementation of the forms.
        /// </summary>
        /// <param name="dataItems">List of objects which represent data.</param>
        /// <returns>New list of data items with the objects not implementing the needed interface removed.</returns>
        private List<I_1099_G> ChangeListType(List<object> objects)
        {
            // Matching uses the runtime type, so any class implementing I_1099_G is accepted,
            // including derived types.
            var t = typeof(I_1099_G);

            // Keeps matching items in their original order and casts them. Other items are dropped
            // without error. Example: [form A, a string, form B] gives [A, B]. A null element
            // makes q.GetType() throw NullReferenceException.
            var ret = objects.Where(q => t.IsAssignableFrom(q.GetType()))
                       .Select(q => (I_1099_G)q).ToList();

            return ret;
        }
        /// <summary>
        /// Extracts those objects which can be operated upon.
        /// </summary>
        /// <param name="objects">Objects to be extracted from.</param>
        /// <returns>List of objects that can be used (implementing the data types interface I_1099_G).</returns>
        public List<object> ExtractOperableItems(List<object> objects)
        {
            var t = typeof(I_1099_G);

            // Uses the same filter as ChangeListType but returns the original objects still typed
            // as object. A caller can use it to see which items this class will act on. An empty
            // input gives an empty list.
            var ret = objects.Where(q => t.IsAssignableFrom(q.GetType())).ToList();

            return ret;
        }

        /// <summary>
        /// Check's to see if the connection has been set, throws an exception if it has not.
        /// </summary>
        private void CheckConnection()
        {
            // Only the connection is checked. A missing transaction is allowed.
            if(_connection == null)
            {
                throw new Exception("SetConnection must be called before other methods");
            }
        }
        /// <summary>
        /// Clear's out the dictionaries used to map items.
        /// </summary>
        private void ClearDictionaries()
        {            
            _IdDataObjectDict.Clear();            
        }
        /// <summary>
        /// Fill's the Id dictionary with rows to be updated from the database.
        /// </summary>
        /// <param name="dataItems">Data items to place in the dictionaries</param>
        private void FillDictionary(List<I_1099_G> dataItems)
        {
            ClearDictionaries();
            // Builds a new map keyed by Id. An empty list gives an empty map, and then any
            // returned row counts as unmatched.
            _IdDataObjectDict = dataItems.ToDictionary(x => x.Id, x => x);
        }
        /// <summary>
        /// Execute's a database select using a sql string to select values from the database using the ids of the objects supplied as a specialized Table type.
        /// </summary>
        /// <param name="dataItems">Data items that have their ids used to select from the database.</param>
        /// <param name="sql">Sql to execute.</param>
        /// <returns>Results from the database operation.</returns>
        private DatabaseOperationResult ExecuteData(List<I_1099_G> dataItems, string sql)
        {
            // Only a Closed connection is opened. An open one is reused and left open afterwards,
            // so later calls keep sharing it and its transaction.
            if(_connection.State == ConnectionState.Closed)
            {
                _connection.Open();
            }

            using (SqlCommand command = new SqlCommand())
            {
                // SqlClient rejects a command that lacks the transaction when its connection has a
                // pending local transaction, so the shared transaction is attached whenever one is
                // set.
                if(_transaction != null)
                {
                    command.Transaction = _transaction;
                }
                command.Connection = _connection;
                command.CommandType = CommandType.Text;
                command.CommandText = sql;

                // The table is filled before the try, so an error here propagates instead of
                // becoming a failed result. An example is a table type without an Id column.
                DataTable dataTable = GetDataIntoTableValue(dataItems);

                // The whole list goes as one structured parameter of the user-defined table type.
                // The SQL joins against it as @rows, so any number of items takes one round trip.
                var parameter = new SqlParameter("@rows", SqlDbType.Structured)
                {
                    Value = dataTable,
                    TypeName = "Forms2021.1099-G_tbl"
                };

                command.Parameters.Add(parameter);

                try
                {
                    // The connection is already open here, so SqlDataAdapter.Fill uses it and
                    // leaves it open.
                    using (var adapter = new SqlDataAdapter(command))
                    {
                        DataSet dataSet = new DataSet();

                        // Runs the SELECT joined on Id and loads the result into the first table
                        // of a new DataSet.
                        adapter.Fill(dataSet);

                        // A SELECT always returns one result set, even with no rows, so Tables[0]
                        // exists. With zero input items the loop simply does nothing.
                        var dt = dataSet.Tables[0];

                        foreach (DataRow row in dt.Rows)
                        {
                            // Each row is matched to the caller's object through the Id map that
                            // Select filled before this call.
                            var dataObject = FindDataObjectUsingDataRow(row);
                            
                            if(dataObject == null)
                            {
                                // An unmatched Id becomes an exception, which the catch below
                                // turns into a failed result. Objects filled by earlier rows of
                                // the same result keep their new values.
                                throw new Exception("Value not found when mapping results");
                            }

                            // Overwrites the matched object's properties in place. This is the
                            // only way Select delivers data back to the caller.
                            FillObjectFromDataRow(row, dataObject);
                        }
                    }

                    // On success there is no exception, and an empty string is passed in place of
                    // the SQL.
                    return new DatabaseOperationResult(true, null, "");
                }
                catch (Exception e)
                {
                    // Any exception from the query or the mapping is returned, not thrown, with
                    // the SQL text attached.
                    return new DatabaseOperationResult(false, e, sql);
                }
            }
        }
        /// <summary>
        /// Finds the appropriate data object from a returned data row using the Id column in the row.
        /// </summary>
        /// <param name="row">Row with Id column set that corresponds to a data object</param>
        /// <returns>The data object with matching Id, null if no value is found.</returns>
        private I_1099_G FindDataObjectUsingDataRow(DataRow row)
        {
            // The unboxing cast needs the Id column to arrive as bigint. A column of any other
            // type throws InvalidCastException, and so does a NULL Id.
            var id = (long)row["Id"];

            // Returns null for an unknown Id instead of throwing, and ExecuteData decides what to
            // do.
            if(_IdDataObjectDict.ContainsKey(id))
            {
                return _IdDataObjectDict[id];
            }            

            return null;
        }
        /// <summary>
        /// Fill's a C# object with the values returned from the database.
        /// </summary>
        /// <param name="row">Row with results from select SQL</param>
        /// <param name="dataObject">Associated C# object with the row</param>
        private void FillObjectFromDataRow(DataRow row, I_1099_G dataObject)
        {
            // The property list comes from the table type's columns, the same list GetSelectSql
            // used, so every column tested below is present in the result row. After the first
            // call this is the static cache, not a query.
            var columnNames = GetTableParameterColumnNames("Forms2021", "1099-G_tbl");
            HashSet<string> columns = new HashSet<string>();

            foreach(var columnName in columnNames)
            {
                columns.Add(columnName);
            }
            
            

            // Id is always copied back, whatever columns the table type holds.
            dataObject.Id = (long)row["Id"];

            // Field<T> turns a database NULL into null for nullable and reference types, so a NULL
            // in the table clears any existing value on the object. A bool? column must come back
            // as bit or the cast throws.
            if(columns.Contains("VOID_"))
            {
                dataObject.VOID_ = row.Field<bool?>("VOID_");
            }
            if(columns.Contains("PAYERS_city_"))
            {
                // String properties are read as they are, and NULL becomes a null string.
                dataObject.PAYERS_city_ = row.Field<string>("PAYERS_city_");
            }
            if(columns.Contains("PAYERS_state_"))
            {
                dataObject.PAYERS_state_ = row.Field<string>("PAYERS_state_");
            }
            if(columns.Contains("PAYERS_country_code_"))
            {
                dataObject.PAYERS_country_code_ = row.Field<string>("PAYERS_country_code_");
            }
            if(columns.Contains("PAYERS_postal_code_"))
            {
                dataObject.PAYERS_postal_code_ = row.Field<string>("PAYERS_postal_code_");
            }
            if(columns.Contains("PAYERS_TIN_"))
            {
                dataObject.PAYERS_TIN_ = row.Field<string>("PAYERS_TIN_");
            }
            if(columns.Contains("RECIPIENTS_TIN_"))
            {
                dataObject.RECIPIENTS_TIN_ = row.Field<string>("RECIPIENTS_TIN_");
            }
            if(columns.Contains("RECIPIENTS_name_1_"))
            {
                dataObject.RECIPIENTS_name_1_ = row.Field<string>("RECIPIENTS_name_1_");
            }
            if(columns.Contains("RECIPIENTS_name_2_"))
            {
                dataObject.RECIPIENTS_name_2_ = row.Field<string>("RECIPIENTS_name_2_");
            }
            if(columns.Contains("RECIPIENTS_address_1_"))
            {
                dataObject.RECIPIENTS_address_1_ = row.Field<string>("RECIPIENTS_address_1_");
            }
            if(columns.Contains("RECIPIENTS_city_"))
            {
                dataObject.RECIPIENTS_city_ = row.Field<string>("RECIPIENTS_city_");
            }
            if(columns.Contains("RECIPIENTS_state_"))
            {
                dataObject.RECIPIENTS_state_ = row.Field<string>("RECIPIENTS_state_");
            }
            if(columns.Contains("RECIPIENTS_country_"))
            {
                dataObject.RECIPIENTS_country_ = row.Field<string>("RECIPIENTS_country_");
            }
            if(columns.Contains("RECIPIENTS_postal_code_"))
            {
                dataObject.RECIPIENTS_postal_code_ = row.Field<string>("RECIPIENTS_postal_code_");
            }
            if(columns.Contains("Account_number_"))
            {
                dataObject.Account_number_ = row.Field<string>("Account_number_");
            }
            if(columns.Contains("Unemployment_compensation_"))
            {
                // Field<decimal?> needs the stored column to come back as decimal. A float or
                // money column of another CLR type would throw InvalidCastException.
                dataObject.Unemployment_compensation_ = row.Field<decimal?>("Unemployment_compensation_");
            }
            if(columns.Contains("Box2_amount_taxyear_"))
            {
                // This is the only int-typed field. The column must come back as int, because
                // Field<int?> does not convert bigint or decimal values.
                dataObject.Box2_amount_taxyear_ = row.Field<int?>("Box2_amount_taxyear_");
            }
            if(columns.Contains("Taxable_grants_"))
            {
                dataObject.Taxable_grants_ = row.Field<decimal?>("Taxable_grants_");
            }
            if(columns.Contains("RTAA_payments_"))
            {
                dataObject.RTAA_payments_ = row.Field<decimal?>("RTAA_payments_");
            }
            if(columns.Contains("CORRECTED_"))
            {
                dataObject.CORRECTED_ = row.Field<bool?>("CORRECTED_");
            }
            if(columns.Contains("Agriculture_payments_"))
            {
                dataObject.Agriculture_payments_ = row.Field<decimal?>("Agriculture_payments_");
            }
            if(columns.Contains("Market_gain_"))
            {
                dataObject.Market_gain_ = row.Field<decimal?>("Market_gain_");
            }
            if(columns.Contains("State_a1_"))
            {
                dataObject.State_a1_ = row.Field<string>("State_a1_");
            }
            if(columns.Contains("State_identification_a_"))
            {
                dataObject.State_identification_a_ = row.Field<string>("State_identification_a_");
            }
            if(columns.Contains("State_tax_withheld_a_"))
            {
                dataObject.State_tax_withheld_a_ = row.Field<decimal?>("State_tax_withheld_a_");
            }
            if(columns.Contains("State_b1_"))
            {
                dataObject.State_b1_ = row.Field<string>("State_b1_");
            }
            if(columns.Contains("State_identification_b_"))
            {
                dataObject.State_identification_b_ = row.Field<string>("State_identification_b_");
            }
            if(columns.Contains("State_tax_withheld_b_"))
            {
                dataObject.State_tax_withheld_b_ = row.Field<decimal?>("State_tax_withheld_b_");
            }
            if(columns.Contains("RECIPIENTS_address_2_"))
            {
                dataObject.RECIPIENTS_address_2_ = row.Field<string>("RECIPIENTS_address_2_");
            }
            if(columns.Contains("PAYERS_telephone_no_"))
            {
                dataObject.PAYERS_telephone_no_ = row.Field<string>("PAYERS_telephone_no_");
            }
            if(columns.Contains("PAYERS_Name1_"))
            {
                dataObject.PAYERS_Name1_ = row.Field<string>("PAYERS_Name1_");
            }
            if(columns.Contains("PAYERS_address1_"))
            {
                dataObject.PAYERS_address1_ = row.Field<string>("PAYERS_address1_");
            }
            if(columns.Contains("PAYERS_address2_"))
            {
                dataObject.PAYERS_address2_ = row.Field<string>("PAYERS_address2_");
            }
            if(columns.Contains("StateLocal_Tax_RefundsCredits_"))
            {
                dataObject.StateLocal_Tax_RefundsCredits_ = row.Field<decimal?>("StateLocal_Tax_RefundsCredits_");
            }
            if(columns.Contains("Federal_tax_withheld_"))
            {
                dataObject.Federal_tax_withheld_ = row.Field<decimal?>("Federal_tax_withheld_");
            }
            if(columns.Contains("trade_business_income_"))
            {
                dataObject.trade_business_income_ = row.Field<bool?>("trade_business_income_");
            }
            if(columns.Contains("_2nd_TIN_not_"))
            {
                dataObject._2nd_TIN_not_ = row.Field<bool?>("_2nd_TIN_not_");
            }
            if(columns.Contains("PAYERS_email_"))
            {
                dataObject.PAYERS_email_ = row.Field<string>("PAYERS_email_");
            }
            if(columns.Contains("RECIPIENTS_email_"))
            {
                dataObject.RECIPIENTS_email_ = row.Field<string>("RECIPIENTS_email_");
            }
            // Properties whose column is missing from the table type keep the values they had
            // before the select.
            if(columns.Contains("RECIPIENTS_phone_"))
            {
                dataObject.RECIPIENTS_phone_ = row.Field<string>("RECIPIENTS_phone_");
            }
        }

        private delegate void SetSqlParameters(SqlParameterCollection parameters, I_1099_G data);
        /// <summary>
        /// Execute's a database operation using a sql string based on a list of items.
        /// </summary>
        /// <param name="dataItems">Items to be operated upon.</param>
        /// <param name="sql">Sql to execute.</param>
        /// <returns>Results of the database operation.</returns>
        private DatabaseOperationResult ExecuteSql(List<I_1099_G> dataItems, string sql)
        {
            // Opens the connection and attaches the transaction exactly as ExecuteData does. Only
            // the execution step differs.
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

                // Built before the try, so errors while filling the table propagate to the caller
                // instead of becoming a failed result.
                DataTable dataTable = GetDataIntoTableValue(dataItems);
                
                // Uses the same structured parameter name and table type as ExecuteData. All
                // statements built below refer to @rows.
                var parameter = new SqlParameter("@rows", SqlDbType.Structured)
                {
                    Value = dataTable,
                    TypeName = "Forms2021.1099-G_tbl"
                };

                command.Parameters.Add(parameter);
                
                try
                {
                    // Runs the insert, update or delete as one statement over all rows in @rows.
                    // The returned count of affected rows is discarded.
                    command.ExecuteNonQuery();

                    return new DatabaseOperationResult(true, null, "");
                }
                catch (Exception e)
                {
                    // A failure is reported with the SQL text. This method does not roll back the
                    // shared transaction.
                    return new DatabaseOperationResult(false, e, sql);
                }
            }
        }
        /// <summary>
        /// Fill's a data table with needed values to operate.
        /// </summary>
        /// <param name="dataItems">List of items to put in a datatable.</param>
        /// <returns>Datatable with values filled - one row for each data item.</returns>
        private DataTable GetDataIntoTableValue(List<I_1099_G> dataItems)
        {
            // Columns are added without a data type, so each one is a string column. The handler
            // below stores formatted values as text. Example: a decimal 1234.50 arrives as
            // "1234.50" in any culture, and an Id of 42 as "42".
            DataTable dataTable = new DataTable();
            // The columns hold text: amounts and dates are written in the invariant culture, which the server reads.
            dataTable.ColumnChanging += (sender, e) => e.ProposedValue = (e.ProposedValue as IFormattable)?.ToString(null, System.Globalization.CultureInfo.InvariantCulture) ?? e.ProposedValue;
            // The order from column_id becomes the DataTable's column order. SqlClient sends
            // structured parameter columns by position, so this order must match the type
            // definition.
            var columns = GetTableParameterColumnNames("Forms2021", "1099-G_tbl");
            HashSet<string> tableColumns = new HashSet<string>();

            foreach (var column in columns)
            {
                // Every column of the type is created, including any that no property maps to.
                // Those stay DBNull in each row.
                dataTable.Columns.Add(column);
                tableColumns.Add(column);
            }

            foreach(var dataItem in dataItems)
            {
                DataRow dataRow = dataTable.NewRow();

                // Id is written without a check, so the table type must have a column named Id or
                // this assignment throws ArgumentException.
                dataRow["Id"] = dataItem.Id;

                // Nullable values are written as DBNull when empty, so the parameter row holds a
                // database NULL. When a value is present, the boxed bool is stored.
                if(tableColumns.Contains("VOID_"))
                {
                    if(dataItem.VOID_.HasValue)
                    {
                        dataRow["VOID_"] = dataItem.VOID_;
                    }
                    else
                    {
                        dataRow["VOID_"] = System.DBNull.Value;

                    }
                }
                
                // Reference-typed properties are assigned as they are, with no HasValue check.
                if(tableColumns.Contains("PAYERS_city_"))
                {
                    dataRow["PAYERS_city_"] = dataItem.PAYERS_city_;
                }
                
                if(tableColumns.Contains("PAYERS_state_"))
                {
                    dataRow["PAYERS_state_"] = dataItem.PAYERS_state_;
                }
                
                if(tableColumns.Contains("PAYERS_country_code_"))
                {
                    dataRow["PAYERS_country_code_"] = dataItem.PAYERS_country_code_;
                }
                
                if(tableColumns.Contains("PAYERS_postal_code_"))
                {
                    dataRow["PAYERS_postal_code_"] = dataItem.PAYERS_postal_code_;
                }
                
                if(tableColumns.Contains("PAYERS_TIN_"))
                {
                    dataRow["PAYERS_TIN_"] = dataItem.PAYERS_TIN_;
                }
                
                if(tableColumns.Contains("RECIPIENTS_TIN_"))
                {
                    dataRow["RECIPIENTS_TIN_"] = dataItem.RECIPIENTS_TIN_;
                }
                
                if(tableColumns.Contains("RECIPIENTS_name_1_"))
                {
                    dataRow["RECIPIENTS_name_1_"] = dataItem.RECIPIENTS_name_1_;
                }
                
                if(tableColumns.Contains("RECIPIENTS_name_2_"))
                {
                    dataRow["RECIPIENTS_name_2_"] = dataItem.RECIPIENTS_name_2_;
                }
                
                if(tableColumns.Contains("RECIPIENTS_address_1_"))
                {
                    dataRow["RECIPIENTS_address_1_"] = dataItem.RECIPIENTS_address_1_;
                }
                
                if(tableColumns.Contains("RECIPIENTS_city_"))
                {
                    dataRow["RECIPIENTS_city_"] = dataItem.RECIPIENTS_city_;
                }
                
                if(tableColumns.Contains("RECIPIENTS_state_"))
                {
                    dataRow["RECIPIENTS_state_"] = dataItem.RECIPIENTS_state_;
                }
                
                if(tableColumns.Contains("RECIPIENTS_country_"))
                {
                    dataRow["RECIPIENTS_country_"] = dataItem.RECIPIENTS_country_;
                }
                
                if(tableColumns.Contains("RECIPIENTS_postal_code_"))
                {
                    dataRow["RECIPIENTS_postal_code_"] = dataItem.RECIPIENTS_postal_code_;
                }
                
                if(tableColumns.Contains("Account_number_"))
                {
                    dataRow["Account_number_"] = dataItem.Account_number_;
                }
                
                if(tableColumns.Contains("Unemployment_compensation_"))
                {
                    // A null decimal becomes DBNull. A present one goes through the
                    // invariant-culture handler, so the decimal separator is always a point.
                    if(dataItem.Unemployment_compensation_.HasValue)
                    {
                        dataRow["Unemployment_compensation_"] = dataItem.Unemployment_compensation_;
                    }
                    else
                    {
                        dataRow["Unemployment_compensation_"] = System.DBNull.Value;

                    }
                }
                
                if(tableColumns.Contains("Box2_amount_taxyear_"))
                {
                    // The int field follows the same HasValue pattern, and its text form is read
                    // back by the server into the type's column.
                    if(dataItem.Box2_amount_taxyear_.HasValue)
                    {
                        dataRow["Box2_amount_taxyear_"] = dataItem.Box2_amount_taxyear_;
                    }
                    else
                    {
                        dataRow["Box2_amount_taxyear_"] = System.DBNull.Value;

                    }
                }
                
                if(tableColumns.Contains("Taxable_grants_"))
                {
                    if(dataItem.Taxable_grants_.HasValue)
                    {
                        dataRow["Taxable_grants_"] = dataItem.Taxable_grants_;
                    }
                    else
                    {
                        dataRow["Taxable_grants_"] = System.DBNull.Value;

                    }
                }
                
                if(tableColumns.Contains("RTAA_payments_"))
                {
                    if(dataItem.RTAA_payments_.HasValue)
                    {
                        dataRow["RTAA_payments_"] = dataItem.RTAA_payments_;
                    }
                    else
                    {
                        dataRow["RTAA_payments_"] = System.DBNull.Value;

                    }
                }
                
                if(tableColumns.Contains("CORRECTED_"))
                {
                    if(dataItem.CORRECTED_.HasValue)
                    {
                        dataRow["CORRECTED_"] = dataItem.CORRECTED_;
                    }
                    else
                    {
                        dataRow["CORRECTED_"] = System.DBNull.Value;

                    }
                }
                
                if(tableColumns.Contains("Agriculture_payments_"))
                {
                    if(dataItem.Agriculture_payments_.HasValue)
                    {
                        dataRow["Agriculture_payments_"] = dataItem.Agriculture_payments_;
                    }
                    else
                    {
                        dataRow["Agriculture_payments_"] = System.DBNull.Value;

                    }
                }
                
                if(tableColumns.Contains("Market_gain_"))
                {
                    if(dataItem.Market_gain_.HasValue)
                    {
                        dataRow["Market_gain_"] = dataItem.Market_gain_;
                    }
                    else
                    {
                        dataRow["Market_gain_"] = System.DBNull.Value;

                    }
                }
                
                // State_a1_ and the other state strings are copied as they are. Only the nullable
                // amounts and flags need the explicit DBNull branch.
                if(tableColumns.Contains("State_a1_"))
                {
                    dataRow["State_a1_"] = dataItem.State_a1_;
                }
                
                if(tableColumns.Contains("State_identification_a_"))
                {
                    dataRow["State_identification_a_"] = dataItem.State_identification_a_;
                }
                
                if(tableColumns.Contains("State_tax_withheld_a_"))
                {
                    if(dataItem.State_tax_withheld_a_.HasValue)
                    {
                        dataRow["State_tax_withheld_a_"] = dataItem.State_tax_withheld_a_;
                    }
                    else
                    {
                        dataRow["State_tax_withheld_a_"] = System.DBNull.Value;

                    }
                }
                
                if(tableColumns.Contains("State_b1_"))
                {
                    dataRow["State_b1_"] = dataItem.State_b1_;
                }
                
                if(tableColumns.Contains("State_identification_b_"))
                {
                    dataRow["State_identification_b_"] = dataItem.State_identification_b_;
                }
                
                if(tableColumns.Contains("State_tax_withheld_b_"))
                {
                    if(dataItem.State_tax_withheld_b_.HasValue)
                    {
                        dataRow["State_tax_withheld_b_"] = dataItem.State_tax_withheld_b_;
                    }
                    else
                    {
                        dataRow["State_tax_withheld_b_"] = System.DBNull.Value;

                    }
                }
                
                if(tableColumns.Contains("RECIPIENTS_address_2_"))
                {
                    dataRow["RECIPIENTS_address_2_"] = dataItem.RECIPIENTS_address_2_;
                }
                
                if(tableColumns.Contains("PAYERS_telephone_no_"))
                {
                    dataRow["PAYERS_telephone_no_"] = dataItem.PAYERS_telephone_no_;
                }
                
                if(tableColumns.Contains("PAYERS_Name1_"))
                {
                    dataRow["PAYERS_Name1_"] = dataItem.PAYERS_Name1_;
                }
                
                if(tableColumns.Contains("PAYERS_address1_"))
                {
                    dataRow["PAYERS_address1_"] = dataItem.PAYERS_address1_;
                }
                
                if(tableColumns.Contains("PAYERS_address2_"))
                {
                    dataRow["PAYERS_address2_"] = dataItem.PAYERS_address2_;
                }
                
                if(tableColumns.Contains("StateLocal_Tax_RefundsCredits_"))
                {
                    if(dataItem.StateLocal_Tax_RefundsCredits_.HasValue)
                    {
                        dataRow["StateLocal_Tax_RefundsCredits_"] = dataItem.StateLocal_Tax_RefundsCredits_;
                    }
                    else
                    {
                        dataRow["StateLocal_Tax_RefundsCredits_"] = System.DBNull.Value;

                    }
                }
                
                if(tableColumns.Contains("Federal_tax_withheld_"))
                {
                    if(dataItem.Federal_tax_withheld_.HasValue)
                    {
                        dataRow["Federal_tax_withheld_"] = dataItem.Federal_tax_withheld_;
                    }
                    else
                    {
                        dataRow["Federal_tax_withheld_"] = System.DBNull.Value;

                    }
                }
                
                if(tableColumns.Contains("trade_business_income_"))
                {
                    if(dataItem.trade_business_income_.HasValue)
                    {
                        dataRow["trade_business_income_"] = dataItem.trade_business_income_;
                    }
                    else
                    {
                        dataRow["trade_business_income_"] = System.DBNull.Value;

                    }
                }
                
                if(tableColumns.Contains("_2nd_TIN_not_"))
                {
                    if(dataItem._2nd_TIN_not_.HasValue)
                    {
                        dataRow["_2nd_TIN_not_"] = dataItem._2nd_TIN_not_;
                    }
                    else
                    {
                        dataRow["_2nd_TIN_not_"] = System.DBNull.Value;

                    }
                }
                
                if(tableColumns.Contains("PAYERS_email_"))
                {
                    dataRow["PAYERS_email_"] = dataItem.PAYERS_email_;
                }
                
                if(tableColumns.Contains("RECIPIENTS_email_"))
                {
                    dataRow["RECIPIENTS_email_"] = dataItem.RECIPIENTS_email_;
                }
                
                if(tableColumns.Contains("RECIPIENTS_phone_"))
                {
                    dataRow["RECIPIENTS_phone_"] = dataItem.RECIPIENTS_phone_;
                }
                

                // Rows are added only after all fields are set. An empty input list gives a table
                // with columns and no rows, which every statement treats as an empty @rows.
                dataTable.Rows.Add(dataRow);
            }

            return dataTable;
        }
        /// <summary>
        /// Get's sql to insert values into a database.  It only has variables that correspond to data that is in the in parameter.
        /// </summary>
        /// <returns>Sql to insert values into the database.</returns>
        private string GetInsertSql()
        {
            // The INSERT list and its SELECT list get the same columns in the same order, so each
            // value lands in the stored column of the same name.
            var columnNames = GetTableParameterColumnNames("Forms2021", "1099-G_tbl");
            HashSet<string> columns = new HashSet<string>();

            foreach (var columnName in columnNames)
            {
                columns.Add(columnName);
            }

            var insertSql = "INSERT INTO [Forms2021].[1099-G] (";
            var selectSql = ") SELECT ";
                        
            // Id is always listed, so neither list is ever empty and the trimming below always
            // removes a real trailing separator. Id values are supplied from the objects, not
            // generated here.
            insertSql += "[Id], ";
            selectSql += "[Id], ";

            // Each column of the table type adds the same bracketed name to both lists. Names the
            // code does not know are never inserted, even if the type has them.
            if (columns.Contains("VOID_"))
            {
                insertSql += "[VOID_], ";
                selectSql += "[VOID_], ";
            }
            
            if (columns.Contains("PAYERS_city_"))
            {
                insertSql += "[PAYERS_city_], ";
                selectSql += "[PAYERS_city_], ";
            }
            
            if (columns.Contains("PAYERS_state_"))
            {
                insertSql += "[PAYERS_state_], ";
                selectSql += "[PAYERS_state_], ";
            }
            
            if (columns.Contains("PAYERS_country_code_"))
            {
                insertSql += "[PAYERS_country_code_], ";
                selectSql += "[PAYERS_country_code_], ";
            }
            
            if (columns.Contains("PAYERS_postal_code_"))
            {
                insertSql += "[PAYERS_postal_code_], ";
                selectSql += "[PAYERS_postal_code_], ";
            }
            
            if (columns.Contains("PAYERS_TIN_"))
            {
                insertSql += "[PAYERS_TIN_], ";
                selectSql += "[PAYERS_TIN_], ";
            }
            
            if (columns.Contains("RECIPIENTS_TIN_"))
            {
                insertSql += "[RECIPIENTS_TIN_], ";
                selectSql += "[RECIPIENTS_TIN_], ";
            }
            
            if (columns.Contains("RECIPIENTS_name_1_"))
            {
                insertSql += "[RECIPIENTS_name_1_], ";
                selectSql += "[RECIPIENTS_name_1_], ";
            }
            
            if (columns.Contains("RECIPIENTS_name_2_"))
            {
                insertSql += "[RECIPIENTS_name_2_], ";
                selectSql += "[RECIPIENTS_name_2_], ";
            }
            
            if (columns.Contains("RECIPIENTS_address_1_"))
            {
                insertSql += "[RECIPIENTS_address_1_], ";
                selectSql += "[RECIPIENTS_address_1_], ";
            }
            
            if (columns.Contains("RECIPIENTS_city_"))
            {
                insertSql += "[RECIPIENTS_city_], ";
                selectSql += "[RECIPIENTS_city_], ";
            }
            
            if (columns.Contains("RECIPIENTS_state_"))
            {
                insertSql += "[RECIPIENTS_state_], ";
                selectSql += "[RECIPIENTS_state_], ";
            }
            
            if (columns.Contains("RECIPIENTS_country_"))
            {
                insertSql += "[RECIPIENTS_country_], ";
                selectSql += "[RECIPIENTS_country_], ";
            }
            
            if (columns.Contains("RECIPIENTS_postal_code_"))
            {
                insertSql += "[RECIPIENTS_postal_code_], ";
                selectSql += "[RECIPIENTS_postal_code_], ";
            }
            
            if (columns.Contains("Account_number_"))
            {
                insertSql += "[Account_number_], ";
                selectSql += "[Account_number_], ";
            }
            
            if (columns.Contains("Unemployment_compensation_"))
            {
                insertSql += "[Unemployment_compensation_], ";
                selectSql += "[Unemployment_compensation_], ";
            }
            
            if (columns.Contains("Box2_amount_taxyear_"))
            {
                insertSql += "[Box2_amount_taxyear_], ";
                selectSql += "[Box2_amount_taxyear_], ";
            }
            
            if (columns.Contains("Taxable_grants_"))
            {
                insertSql += "[Taxable_grants_], ";
                selectSql += "[Taxable_grants_], ";
            }
            
            if (columns.Contains("RTAA_payments_"))
            {
                insertSql += "[RTAA_payments_], ";
                selectSql += "[RTAA_payments_], ";
            }
            
            if (columns.Contains("CORRECTED_"))
            {
                insertSql += "[CORRECTED_], ";
                selectSql += "[CORRECTED_], ";
            }
            
            if (columns.Contains("Agriculture_payments_"))
            {
                insertSql += "[Agriculture_payments_], ";
                selectSql += "[Agriculture_payments_], ";
            }
            
            if (columns.Contains("Market_gain_"))
            {
                insertSql += "[Market_gain_], ";
                selectSql += "[Market_gain_], ";
            }
            
            if (columns.Contains("State_a1_"))
            {
                insertSql += "[State_a1_], ";
                selectSql += "[State_a1_], ";
            }
            
            if (columns.Contains("State_identification_a_"))
            {
                insertSql += "[State_identification_a_], ";
                selectSql += "[State_identification_a_], ";
            }
            
            if (columns.Contains("State_tax_withheld_a_"))
            {
                insertSql += "[State_tax_withheld_a_], ";
                selectSql += "[State_tax_withheld_a_], ";
            }
            
            if (columns.Contains("State_b1_"))
            {
                insertSql += "[State_b1_], ";
                selectSql += "[State_b1_], ";
            }
            
            if (columns.Contains("State_identification_b_"))
            {
                insertSql += "[State_identification_b_], ";
                selectSql += "[State_identification_b_], ";
            }
            
            if (columns.Contains("State_tax_withheld_b_"))
            {
                insertSql += "[State_tax_withheld_b_], ";
                selectSql += "[State_tax_withheld_b_], ";
            }
            
            if (columns.Contains("RECIPIENTS_address_2_"))
            {
                insertSql += "[RECIPIENTS_address_2_], ";
                selectSql += "[RECIPIENTS_address_2_], ";
            }
            
            if (columns.Contains("PAYERS_telephone_no_"))
            {
                insertSql += "[PAYERS_telephone_no_], ";
                selectSql += "[PAYERS_telephone_no_], ";
            }
            
            if (columns.Contains("PAYERS_Name1_"))
            {
                insertSql += "[PAYERS_Name1_], ";
                selectSql += "[PAYERS_Name1_], ";
            }
            
            if (columns.Contains("PAYERS_address1_"))
            {
                insertSql += "[PAYERS_address1_], ";
                selectSql += "[PAYERS_address1_], ";
            }
            
            if (columns.Contains("PAYERS_address2_"))
            {
                insertSql += "[PAYERS_address2_], ";
                selectSql += "[PAYERS_address2_], ";
            }
            
            if (columns.Contains("StateLocal_Tax_RefundsCredits_"))
            {
                insertSql += "[StateLocal_Tax_RefundsCredits_], ";
                selectSql += "[StateLocal_Tax_RefundsCredits_], ";
            }
            
            if (columns.Contains("Federal_tax_withheld_"))
            {
                insertSql += "[Federal_tax_withheld_], ";
                selectSql += "[Federal_tax_withheld_], ";
            }
            
            if (columns.Contains("trade_business_income_"))
            {
                insertSql += "[trade_business_income_], ";
                selectSql += "[trade_business_income_], ";
            }
            
            if (columns.Contains("_2nd_TIN_not_"))
            {
                insertSql += "[_2nd_TIN_not_], ";
                selectSql += "[_2nd_TIN_not_], ";
            }
            
            if (columns.Contains("PAYERS_email_"))
            {
                insertSql += "[PAYERS_email_], ";
                selectSql += "[PAYERS_email_], ";
            }
            
            if (columns.Contains("RECIPIENTS_email_"))
            {
                insertSql += "[RECIPIENTS_email_], ";
                selectSql += "[RECIPIENTS_email_], ";
            }
            
            if (columns.Contains("RECIPIENTS_phone_"))
            {
                insertSql += "[RECIPIENTS_phone_], ";
                selectSql += "[RECIPIENTS_phone_], ";
            }
            

            // Removes the trailing ", " left by the last column. Example: with Id, VOID_ and
            // PAYERS_city_ in the type, the statement is INSERT INTO [Forms2021].[1099-G] ([Id],
            // [VOID_], [PAYERS_city_]) SELECT [Id], [VOID_], [PAYERS_city_] FROM @rows.
            insertSql = insertSql.Substring(0, insertSql.Length - 2);
            selectSql = selectSql.Substring(0, selectSql.Length - 2);

            var sql = insertSql + selectSql + " FROM @rows";

            return sql;
        }
        /// <summary>
        /// Get's sql to update values in a database.  It only has variables that correspond to data that is in the in parameter.
        /// </summary>
        /// <returns>Sql to update values in database.</returns>
        private string GetUpdateSql()
        {
            var columnNames = GetTableParameterColumnNames("Forms2021", "1099-G_tbl");
            HashSet<string> columns = new HashSet<string>();

            foreach (var columnName in columnNames)
            {
                columns.Add(columnName);
            }

            // Alias a is the stored table and b the parameter rows. The join on Id limits the
            // update to stored rows whose Id appears in the input. Id itself is never assigned.
            var sql = "UPDATE a SET ";
            var fromSql = " FROM [Forms2021].[1099-G] a INNER JOIN @rows b ";
            var onSql = "ON a.[Id] = b.Id";
            
            // Each column present in the table type becomes a SET pair copying b to a. A NULL in
            // @rows therefore overwrites the stored value with NULL.
            if (columns.Contains("VOID_"))
            {
                sql += "a.[VOID_] = b.[VOID_], ";
            }
            
            if (columns.Contains("PAYERS_city_"))
            {
                sql += "a.[PAYERS_city_] = b.[PAYERS_city_], ";
            }
            
            if (columns.Contains("PAYERS_state_"))
            {
                sql += "a.[PAYERS_state_] = b.[PAYERS_state_], ";
            }
            
            if (columns.Contains("PAYERS_country_code_"))
            {
                sql += "a.[PAYERS_country_code_] = b.[PAYERS_country_code_], ";
            }
            
            if (columns.Contains("PAYERS_postal_code_"))
            {
                sql += "a.[PAYERS_postal_code_] = b.[PAYERS_postal_code_], ";
            }
            
            if (columns.Contains("PAYERS_TIN_"))
            {
                sql += "a.[PAYERS_TIN_] = b.[PAYERS_TIN_], ";
            }
            
            if (columns.Contains("RECIPIENTS_TIN_"))
            {
                sql += "a.[RECIPIENTS_TIN_] = b.[RECIPIENTS_TIN_], ";
            }
            
            if (columns.Contains("RECIPIENTS_name_1_"))
            {
                sql += "a.[RECIPIENTS_name_1_] = b.[RECIPIENTS_name_1_], ";
            }
            
            if (columns.Contains("RECIPIENTS_name_2_"))
            {
                sql += "a.[RECIPIENTS_name_2_] = b.[RECIPIENTS_name_2_], ";
            }
            
            if (columns.Contains("RECIPIENTS_address_1_"))
            {
                sql += "a.[RECIPIENTS_address_1_] = b.[RECIPIENTS_address_1_], ";
            }
            
            if (columns.Contains("RECIPIENTS_city_"))
            {
                sql += "a.[RECIPIENTS_city_] = b.[RECIPIENTS_city_], ";
            }
            
            if (columns.Contains("RECIPIENTS_state_"))
            {
                sql += "a.[RECIPIENTS_state_] = b.[RECIPIENTS_state_], ";
            }
            
            if (columns.Contains("RECIPIENTS_country_"))
            {
                sql += "a.[RECIPIENTS_country_] = b.[RECIPIENTS_country_], ";
            }
            
            if (columns.Contains("RECIPIENTS_postal_code_"))
            {
                sql += "a.[RECIPIENTS_postal_code_] = b.[RECIPIENTS_postal_code_], ";
            }
            
            if (columns.Contains("Account_number_"))
            {
                sql += "a.[Account_number_] = b.[Account_number_], ";
            }
            
            if (columns.Contains("Unemployment_compensation_"))
            {
                sql += "a.[Unemployment_compensation_] = b.[Unemployment_compensation_], ";
            }
            
            if (columns.Contains("Box2_amount_taxyear_"))
            {
                sql += "a.[Box2_amount_taxyear_] = b.[Box2_amount_taxyear_], ";
            }
            
            if (columns.Contains("Taxable_grants_"))
            {
                sql += "a.[Taxable_grants_] = b.[Taxable_grants_], ";
            }
            
            if (columns.Contains("RTAA_payments_"))
            {
                sql += "a.[RTAA_payments_] = b.[RTAA_payments_], ";
            }
            
            if (columns.Contains("CORRECTED_"))
            {
                sql += "a.[CORRECTED_] = b.[CORRECTED_], ";
            }
            
            if (columns.Contains("Agriculture_payments_"))
            {
                sql += "a.[Agriculture_payments_] = b.[Agriculture_payments_], ";
            }
            
            if (columns.Contains("Market_gain_"))
            {
                sql += "a.[Market_gain_] = b.[Market_gain_], ";
            }
            
            if (columns.Contains("State_a1_"))
            {
                sql += "a.[State_a1_] = b.[State_a1_], ";
            }
            
            if (columns.Contains("State_identification_a_"))
            {
                sql += "a.[State_identification_a_] = b.[State_identification_a_], ";
            }
            
            if (columns.Contains("State_tax_withheld_a_"))
            {
                sql += "a.[State_tax_withheld_a_] = b.[State_tax_withheld_a_], ";
            }
            
            if (columns.Contains("State_b1_"))
            {
                sql += "a.[State_b1_] = b.[State_b1_], ";
            }
            
            if (columns.Contains("State_identification_b_"))
            {
                sql += "a.[State_identification_b_] = b.[State_identification_b_], ";
            }
            
            if (columns.Contains("State_tax_withheld_b_"))
            {
                sql += "a.[State_tax_withheld_b_] = b.[State_tax_withheld_b_], ";
            }
            
            if (columns.Contains("RECIPIENTS_address_2_"))
            {
                sql += "a.[RECIPIENTS_address_2_] = b.[RECIPIENTS_address_2_], ";
            }
            
            if (columns.Contains("PAYERS_telephone_no_"))
            {
                sql += "a.[PAYERS_telephone_no_] = b.[PAYERS_telephone_no_], ";
            }
            
            if (columns.Contains("PAYERS_Name1_"))
            {
                sql += "a.[PAYERS_Name1_] = b.[PAYERS_Name1_], ";
            }
            
            if (columns.Contains("PAYERS_address1_"))
            {
                sql += "a.[PAYERS_address1_] = b.[PAYERS_address1_], ";
            }
            
            if (columns.Contains("PAYERS_address2_"))
            {
                sql += "a.[PAYERS_address2_] = b.[PAYERS_address2_], ";
            }
            
            if (columns.Contains("StateLocal_Tax_RefundsCredits_"))
            {
                sql += "a.[StateLocal_Tax_RefundsCredits_] = b.[StateLocal_Tax_RefundsCredits_], ";
            }
            
            if (columns.Contains("Federal_tax_withheld_"))
            {
                sql += "a.[Federal_tax_withheld_] = b.[Federal_tax_withheld_], ";
            }
            
            if (columns.Contains("trade_business_income_"))
            {
                sql += "a.[trade_business_income_] = b.[trade_business_income_], ";
            }
            
            if (columns.Contains("_2nd_TIN_not_"))
            {
                sql += "a.[_2nd_TIN_not_] = b.[_2nd_TIN_not_], ";
            }
            
            if (columns.Contains("PAYERS_email_"))
            {
                sql += "a.[PAYERS_email_] = b.[PAYERS_email_], ";
            }
            
            if (columns.Contains("RECIPIENTS_email_"))
            {
                sql += "a.[RECIPIENTS_email_] = b.[RECIPIENTS_email_], ";
            }
            
            if (columns.Contains("RECIPIENTS_phone_"))
            {
                sql += "a.[RECIPIENTS_phone_] = b.[RECIPIENTS_phone_], ";
            }
            
            // Removes the trailing ", ". Example: with Id, VOID_ and Market_gain_ in the type, the
            // statement is UPDATE a SET a.[VOID_] = b.[VOID_], a.[Market_gain_] = b.[Market_gain_]
            // FROM [Forms2021].[1099-G] a INNER JOIN @rows b ON a.[Id] = b.Id.
            sql = sql.Substring(0, sql.Length - 2);

            var updateSql = sql + fromSql + onSql;

            return updateSql;
        }
        /// <summary>
        /// Get's sql to select values from a database.  It only has variables that correspond to data that is in the in parameter.
        /// </summary>
        /// <returns>Sql to select values from the database.</returns>
        private string GetSelectSql()
        {
            var columnNames = GetTableParameterColumnNames("Forms2021", "1099-G_tbl");
            HashSet<string> columns = new HashSet<string>();

            foreach (var columnName in columnNames)
            {
                columns.Add(columnName);
            }

            // Id is selected first so FindDataObjectUsingDataRow can map each row. Values are read
            // from a, the stored table, while b only supplies the Ids to look up.
            var sql = "SELECT a.[Id], ";
            var fromSql = " FROM [Forms2021].[1099-G] a INNER JOIN @rows b ";
            var onSql = "ON a.[Id] = b.Id";
            
            // The column set matches what FillObjectFromDataRow tests, because both come from the
            // same cached list.
            if (columns.Contains("VOID_"))
            {
                sql += "a.[VOID_], ";
            }
            
            if (columns.Contains("PAYERS_city_"))
            {
                sql += "a.[PAYERS_city_], ";
            }
            
            if (columns.Contains("PAYERS_state_"))
            {
                sql += "a.[PAYERS_state_], ";
            }
            
            if (columns.Contains("PAYERS_country_code_"))
            {
                sql += "a.[PAYERS_country_code_], ";
            }
            
            if (columns.Contains("PAYERS_postal_code_"))
            {
                sql += "a.[PAYERS_postal_code_], ";
            }
            
            if (columns.Contains("PAYERS_TIN_"))
            {
                sql += "a.[PAYERS_TIN_], ";
            }
            
            if (columns.Contains("RECIPIENTS_TIN_"))
            {
                sql += "a.[RECIPIENTS_TIN_], ";
            }
            
            if (columns.Contains("RECIPIENTS_name_1_"))
            {
                sql += "a.[RECIPIENTS_name_1_], ";
            }
            
            if (columns.Contains("RECIPIENTS_name_2_"))
            {
                sql += "a.[RECIPIENTS_name_2_], ";
            }
            
            if (columns.Contains("RECIPIENTS_address_1_"))
            {
                sql += "a.[RECIPIENTS_address_1_], ";
            }
            
            if (columns.Contains("RECIPIENTS_city_"))
            {
                sql += "a.[RECIPIENTS_city_], ";
            }
            
            if (columns.Contains("RECIPIENTS_state_"))
            {
                sql += "a.[RECIPIENTS_state_], ";
            }
            
            if (columns.Contains("RECIPIENTS_country_"))
            {
                sql += "a.[RECIPIENTS_country_], ";
            }
            
            if (columns.Contains("RECIPIENTS_postal_code_"))
            {
                sql += "a.[RECIPIENTS_postal_code_], ";
            }
            
            if (columns.Contains("Account_number_"))
            {
                sql += "a.[Account_number_], ";
            }
            
            if (columns.Contains("Unemployment_compensation_"))
            {
                sql += "a.[Unemployment_compensation_], ";
            }
            
            if (columns.Contains("Box2_amount_taxyear_"))
            {
                sql += "a.[Box2_amount_taxyear_], ";
            }
            
            if (columns.Contains("Taxable_grants_"))
            {
                sql += "a.[Taxable_grants_], ";
            }
            
            if (columns.Contains("RTAA_payments_"))
            {
                sql += "a.[RTAA_payments_], ";
            }
            
            if (columns.Contains("CORRECTED_"))
            {
                sql += "a.[CORRECTED_], ";
            }
            
            if (columns.Contains("Agriculture_payments_"))
            {
                sql += "a.[Agriculture_payments_], ";
            }
            
            if (columns.Contains("Market_gain_"))
            {
                sql += "a.[Market_gain_], ";
            }
            
            if (columns.Contains("State_a1_"))
            {
                sql += "a.[State_a1_], ";
            }
            
            if (columns.Contains("State_identification_a_"))
            {
                sql += "a.[State_identification_a_], ";
            }
            
            if (columns.Contains("State_tax_withheld_a_"))
            {
                sql += "a.[State_tax_withheld_a_], ";
            }
            
            if (columns.Contains("State_b1_"))
            {
                sql += "a.[State_b1_], ";
            }
            
            if (columns.Contains("State_identification_b_"))
            {
                sql += "a.[State_identification_b_], ";
            }
            
            if (columns.Contains("State_tax_withheld_b_"))
            {
                sql += "a.[State_tax_withheld_b_], ";
            }
            
            if (columns.Contains("RECIPIENTS_address_2_"))
            {
                sql += "a.[RECIPIENTS_address_2_], ";
            }
            
            if (columns.Contains("PAYERS_telephone_no_"))
            {
                sql += "a.[PAYERS_telephone_no_], ";
            }
            
            if (columns.Contains("PAYERS_Name1_"))
            {
                sql += "a.[PAYERS_Name1_], ";
            }
            
            if (columns.Contains("PAYERS_address1_"))
            {
                sql += "a.[PAYERS_address1_], ";
            }
            
            if (columns.Contains("PAYERS_address2_"))
            {
                sql += "a.[PAYERS_address2_], ";
            }
            
            if (columns.Contains("StateLocal_Tax_RefundsCredits_"))
            {
                sql += "a.[StateLocal_Tax_RefundsCredits_], ";
            }
            
            if (columns.Contains("Federal_tax_withheld_"))
            {
                sql += "a.[Federal_tax_withheld_], ";
            }
            
            if (columns.Contains("trade_business_income_"))
            {
                sql += "a.[trade_business_income_], ";
            }
            
            if (columns.Contains("_2nd_TIN_not_"))
            {
                sql += "a.[_2nd_TIN_not_], ";
            }
            
            if (columns.Contains("PAYERS_email_"))
            {
                sql += "a.[PAYERS_email_], ";
            }
            
            if (columns.Contains("RECIPIENTS_email_"))
            {
                sql += "a.[RECIPIENTS_email_], ";
            }
            
            if (columns.Contains("RECIPIENTS_phone_"))
            {
                sql += "a.[RECIPIENTS_phone_], ";
            }
            
            // Removes the trailing ", ". Example: with Id and VOID_ in the type, the statement is
            // SELECT a.[Id], a.[VOID_] FROM [Forms2021].[1099-G] a INNER JOIN @rows b ON a.[Id] =
            // b.Id. Duplicate Ids in @rows would return a stored row once per duplicate.
            sql = sql.Substring(0, sql.Length - 2);

            var selectSql = sql + fromSql + onSql;

            return selectSql;
        }
        /// <summary>
        /// Get's sql to delete values from a database.
        /// </summary>
        /// <returns>Sql to delete values from the database.</returns>
        private string GetDeleteSql()
        {
            // Deletes each stored row whose Id appears in @rows. Ids with no stored row are
            // skipped without error, and no column list is needed.
            var sql = "DELETE a ";
            var fromSql = "FROM [Forms2021].[1099-G] a INNER JOIN @rows b ";
            var onSql = "ON a.[Id] = b.Id";

            var deleteSql = sql + fromSql + onSql;

            return deleteSql;
        }
        /// <summary>
        /// Static, so the first non-empty column list is shared by every instance in the process.
        /// Once filled, it is returned for any schema and type name passed. Nothing here clears it,
        /// so a changed table type is not seen until the process restarts.
        /// </summary>
        private static List<string> _tableColumnNames = new List<string>();
        /// <summary>
        /// Get's the names of the columns in a database type.
        /// </summary>
        /// <param name="schemaName">The SQL schema that has the table type.</param>
        /// <param name="tableTypeName">The table type name to retrieve column values from</param>
        /// <returns>List of column names.</returns>
        public List<string> GetTableParameterColumnNames(string schemaName, string tableTypeName)
        {
            // Returns the cached list itself, not a copy, so a caller that modifies it changes the
            // columns of every later statement. An empty result is never cached, so the catalog is
            // queried again on the next call.
            if (_tableColumnNames.Count > 0)
            {
                return _tableColumnNames;
            }

            // Must run after SetConnection. Before that, _connection is null and this line throws
            // NullReferenceException, because this public method does not call CheckConnection.
            if (_connection.State == ConnectionState.Closed)
            {
                _connection.Open();
            }

            List<string> ret = new List<string>();

            // Reads the columns of the named user-defined table type by joining its catalog entry
            // to its columns and its schema. Ordering by column_id returns them in declared order,
            // which the DataTable build depends on.
            string sql = @"SELECT c.name AS ColumnName
                FROM sys.table_types tt
                	INNER JOIN sys.columns c ON c.object_id = tt.type_table_object_id
                	INNER JOIN sys.schemas s ON tt.schema_id=s.schema_id
                WHERE tt.name=@tableTypeName
                	AND s.name=@schemaName
                	ORDER BY tt.name, c.column_id";

            using (SqlCommand command = new SqlCommand())
            {
                // When a transaction is set, the catalog query runs inside it too, which SqlClient
                // requires on a connection with a pending transaction.
                if(_transaction != null)
                {
                    command.Transaction = _transaction;
                }
                command.Connection = _connection;
                command.CommandType = CommandType.Text;
                command.CommandText = sql;

                // The schema and type name go as parameters, so names with characters such as the
                // hyphen in 1099-G_tbl need no quoting.
                command.Parameters.AddWithValue("tableTypeName", tableTypeName);
                command.Parameters.AddWithValue("schemaName", schemaName);
                                                
                using (var adapter = new SqlDataAdapter(command))
                {
                    DataSet dataSet = new DataSet();

                    adapter.Fill(dataSet);

                    var dt = dataSet.Tables[0];

                    foreach (DataRow row in dt.Rows)
                    {
                        // One entry per column, in catalog order. A type with no columns, or a
                        // name that does not match, gives an empty list.
                        ret.Add(row["ColumnName"].ToString());
                    }
                }
            }

            // The result is cached only after the whole query has succeeded. If the query throws,
            // the cache stays empty and the next call tries again.
            _tableColumnNames = ret;

            return ret;
        }
    }
}
