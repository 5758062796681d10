/*
 * Moves 1098-E records between in-memory I_1098_E objects and the [Forms2021].[1098-E] SQL Server
 * table, sending each batch as one table-valued parameter @rows of type Forms2021.1098-E_tbl.
 * Select, Insert, Update and Delete first check that SetConnection has run, then build their
 * statement text and wrap the items in a DataTable. Select runs through ExecuteData and the others
 * through ExecuteSql. The table type's column list is read once from the server catalog and cached
 * in a static list, and each SQL builder, row builder and row reader includes a field only when
 * its column is in that list. Select, Update and Delete index the items by Id, which lets Select
 * write returned rows back into the caller's own objects.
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
    /// Handles the 2021 form type 1098-E through the IDatabaseOperations contract, as the
    /// attributes mark it. Callers must call SetConnection before any operation method. The
    /// instance keeps per-call state in its Id dictionary, so one instance should not run two
    /// operations at the same time.
    /// </summary>
    [FormType("1098-E")]
    [FormYear(2021)]
    [DataOperations]
    public class _1098_E_DatabaseOperations : IDatabaseOperations
    {
        /// <summary>
        /// Maps Id to the caller's object for the batch in progress; it is replaced on every
        /// Select, Update and Delete, and ExecuteData uses it to route each result row back to its
        /// object.
        /// </summary>
        private Dictionary<long, I_1098_E> _IdDataObjectDict = new Dictionary<long, I_1098_E>();
        private Dictionary<Guid, I_1098_E> _ObjectIdDataObjectDict = new Dictionary<Guid, I_1098_E>();

        /// <summary>
        /// Set only by SetConnection; CheckConnection throws while it is still null.
        /// </summary>
        private SqlConnection _connection;
        /// <summary>
        /// May be null, in which case commands run outside any transaction; when set, every command
        /// built here, including the catalog lookup, joins it.
        /// </summary>
        private SqlTransaction _transaction;

        private Func<string, string> _encrypt;
        private Func<string, string> _decrypt;

        private delegate void SetSqlParameters(SqlParameterCollection parameters, I_1098_E data);

        public void SetEncryptionMethods(Func<string, string> encrypt, Func<string, string> decrypt)
        {
            _encrypt = encrypt;
            _decrypt = decrypt;
        }

        /// <summary>
        /// Copies the connection and transaction references out of the wrapper, so a transaction
        /// begun on the wrapper afterwards is not seen here until SetConnection is called again.
        /// </summary>
        public void SetConnection(IDatabaseConnection connection)
        {
            _connection = connection.Connection;
            _transaction = connection.Transaction;
        }
        
        /// <summary>
        /// Reads the stored rows for the given items and overwrites the items' fields in place; it
        /// returns only a success flag, not new objects. Items that are not I_1098_E are silently
        /// dropped by ChangeListType. Two items with the same Id make FillDictionary throw before
        /// any SQL runs, and that exception is not caught.
        /// </summary>
        public DatabaseOperationResult Select(List<object> dataItems)
        {
            CheckConnection();
            string sql = GetSelectSql();
            // The dictionary must be filled before ExecuteData, because the results are matched to
            // objects through it.
            FillDictionary(ChangeListType(dataItems));
            // ChangeListType is called a second time here; it yields the same objects as the list
            // used for the dictionary, so rows and dictionary entries refer to the same instances.
            return ExecuteData(ChangeListType(dataItems), sql);
        }

        public DatabaseOperationResult Insert(List<object> dataItems)
        {
            CheckConnection();
            string sql = GetInsertSql();
            return ExecuteSql(ChangeListType(dataItems), sql);
        }

        /// <summary>
        /// Overwrites every column of the table type for each stored row whose Id matches an item.
        /// Items with no matching row are skipped without error, since the statement uses an inner
        /// join.
        /// </summary>
        public DatabaseOperationResult Update(List<object> dataItems)
        {
            CheckConnection();
            string sql = GetUpdateSql();
            // Only the duplicate-Id check matters here: ExecuteSql does not read the dictionary,
            // but ToDictionary still throws when two items share an Id.
            FillDictionary(ChangeListType(dataItems));
            return ExecuteSql(ChangeListType(dataItems), sql);
        }

        /// <summary>
        /// Deletes the stored rows whose Id matches an item. Only Id is used to match, but the full
        /// row is still built and sent as the parameter.
        /// </summary>
        public DatabaseOperationResult Delete(List<object> dataItems)
        {
            CheckConnection();
            string sql = GetDeleteSql();
            FillDictionary(ChangeListType(dataItems));
            return ExecuteSql(ChangeListType(dataItems), sql);
        }

        /// <summary>
        /// Filters by the runtime type and casts, so any object implementing I_1098_E passes and
        /// everything else is dropped without notice. A null element throws NullReferenceException
        /// at GetType.
        /// </summary>
        private List<I_1098_E> ChangeListType(List<object> objects)
        {
            Type type = typeof(I_1098_E);
            return objects.Where(q => type.IsAssignableFrom(q.GetType())).Select(q=> (I_1098_E)q).ToList();
        }

        /// <summary>
        /// Applies the same filter as ChangeListType but keeps the elements typed as object. This
        /// lets a caller split a mixed list before handing each part to the matching operations
        /// class.
        /// </summary>
        public List<object> ExtractOperableItems(List<object> objects)
        {
            Type type = typeof(I_1098_E);
            return objects.Where(q => type.IsAssignableFrom(q.GetType())).ToList();
        }
        /// <summary>
        /// The only guard against a missing connection; the Execute methods and
        /// GetTableParameterColumnNames rely on this check and dereference _connection directly.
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
        /// ToDictionary builds a new dictionary, so the clearing step before it has no effect on
        /// the result. Duplicate Ids throw ArgumentException. An empty list gives an empty
        /// dictionary, and any row returned by Select then fails the lookup.
        /// </summary>
        private void FillDictionary(List<I_1098_E> dataItems)
        {
            ClearDictionaries();
            _IdDataObjectDict = dataItems.ToDictionary(x => x.Id, x => x);
        }

        

        /// <summary>
        /// Runs the SELECT built by GetSelectSql and copies each returned row into the object with
        /// the same Id. A closed connection is opened and left open. Every failure inside the try
        /// becomes a false result carrying the exception and the SQL text, including an Id missing
        /// from the dictionary and a column whose type does not match the Field cast. An exception
        /// thrown while building the parameter table is not caught.
        /// </summary>
        private DatabaseOperationResult ExecuteData(List<I_1098_E> dataItems, string sql)
        {
            if (_connection.State == ConnectionState.Closed)
            {
                _connection.Open();
            }
            DatabaseOperationResult result;
            using (SqlCommand cmd = new SqlCommand())
            {
                if (_transaction != null)
                {
                    // When a transaction is active on the connection, SqlClient refuses a command
                    // that has no Transaction set. Assigning it here keeps the command inside the
                    // caller's unit of work.
                    cmd.Transaction = _transaction;
                }
                cmd.Connection = _connection;
                cmd.CommandType = CommandType.Text;
                cmd.CommandText = sql;

                var rows = GetDataIntoTableValue(dataItems);
                // A Structured parameter sends the whole DataTable to the server as one value.
                // TypeName must name the user-defined table type that the SQL reads from as @rows.
                var rowsParameter = new SqlParameter("@rows", SqlDbType.Structured);
                rowsParameter.Value = rows;
                // The schema and type name here must match the two arguments passed to
                // GetTableParameterColumnNames, because the DataTable columns come from that
                // lookup.
                rowsParameter.TypeName = "Forms2021.1098-E_tbl";
                cmd.Parameters.Add(rowsParameter);

                try
                {
                    using (var da = new SqlDataAdapter(cmd))
                    {
                        var ds = new DataSet();
                        // Fill opens nothing new: the connection is already open, so the adapter
                        // leaves it open after reading.
                        da.Fill(ds);
                        var tbl = ds.Tables[0];
                        foreach (DataRow row in tbl.Rows)
                        {
                            // Each returned row carries an Id taken from the table. With a correct
                            // join, every Id is one of the Ids sent in @rows.
                            var thisDataObject = FindDataObjectUsingDataRow(row);
                            if (thisDataObject == null)
                            {
                                // Thrown inside the try, so the caller sees a false result rather
                                // than this exception. Rows already filled before the throw keep
                                // their new values.
                                throw new Exception("Value not found when mapping results");
                            }

                            FillObjectFromDataRow(row, thisDataObject);
                        }
                    }
                    // Success carries no exception and an empty SQL string; only failures carry
                    // the statement text.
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
        /// The cast to long requires the Id column to come back as bigint; any other type throws
        /// InvalidCastException, which ExecuteData turns into a failed result.
        /// </summary>
        private I_1098_E FindDataObjectUsingDataRow(DataRow row)
        {
            long Id = (long) row["Id"];
            
            if (_IdDataObjectDict.ContainsKey(Id))
            {
                return _IdDataObjectDict[Id];
            }

            return null;
        }
        
        /// <summary>
        /// Writes every column present in the table type from the row into the object, with Id
        /// first. Field&lt;T&gt; maps DBNull to null for the nullable and string targets.
        /// Field&lt;bool?&gt; and Field&lt;decimal?&gt; require the stored columns to be bit and a
        /// decimal type. The column names are checked against the table type list, not the result
        /// set. This works because GetSelectSql selects exactly those names from the table.
        /// </summary>
        private void FillObjectFromDataRow(DataRow row, I_1098_E dataObject)
        {
            // Served from the static cache after the first call, so this costs a list copy into a
            // set for every row rather than a database round trip.
            var tableColumnNames = GetTableParameterColumnNames("Forms2021", "1098-E_tbl");
            var tableColumnNamesHash = new HashSet<string>();
            foreach (string str in tableColumnNames)
            {
                tableColumnNamesHash.Add(str);
            }
                        dataObject.Id = (long)row["Id"];
            if (tableColumnNamesHash.Contains("VOID_"))
            {
                dataObject.VOID_ = row.Field<bool?>("VOID_");
            }
            if (tableColumnNamesHash.Contains("CORRECTED_"))
            {
                dataObject.CORRECTED_ = row.Field<bool?>("CORRECTED_");
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_state_"))
            {
                dataObject.RECIPIENTS_state_ = row.Field<string>("RECIPIENTS_state_");
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_Name1_"))
            {
                dataObject.RECIPIENTS_Name1_ = row.Field<string>("RECIPIENTS_Name1_");
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_Name2_"))
            {
                dataObject.RECIPIENTS_Name2_ = row.Field<string>("RECIPIENTS_Name2_");
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_address_1_"))
            {
                dataObject.RECIPIENTS_address_1_ = row.Field<string>("RECIPIENTS_address_1_");
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_address_2_"))
            {
                dataObject.RECIPIENTS_address_2_ = row.Field<string>("RECIPIENTS_address_2_");
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_city_"))
            {
                dataObject.RECIPIENTS_city_ = row.Field<string>("RECIPIENTS_city_");
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_country_code_"))
            {
                dataObject.RECIPIENTS_country_code_ = row.Field<string>("RECIPIENTS_country_code_");
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_ZIP_code_"))
            {
                dataObject.RECIPIENTS_ZIP_code_ = row.Field<string>("RECIPIENTS_ZIP_code_");
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_telephone_number_"))
            {
                dataObject.RECIPIENTS_telephone_number_ = row.Field<string>("RECIPIENTS_telephone_number_");
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_TIN_"))
            {
                dataObject.RECIPIENTS_TIN_ = row.Field<string>("RECIPIENTS_TIN_");
            }
            if (tableColumnNamesHash.Contains("BORROWERS_TIN_"))
            {
                dataObject.BORROWERS_TIN_ = row.Field<string>("BORROWERS_TIN_");
            }
            if (tableColumnNamesHash.Contains("BORROWERS_Name1_"))
            {
                dataObject.BORROWERS_Name1_ = row.Field<string>("BORROWERS_Name1_");
            }
            if (tableColumnNamesHash.Contains("BORROWERS_Name2_"))
            {
                dataObject.BORROWERS_Name2_ = row.Field<string>("BORROWERS_Name2_");
            }
            if (tableColumnNamesHash.Contains("BORROWERS_address_1_"))
            {
                dataObject.BORROWERS_address_1_ = row.Field<string>("BORROWERS_address_1_");
            }
            if (tableColumnNamesHash.Contains("BORROWERS_address_2_"))
            {
                dataObject.BORROWERS_address_2_ = row.Field<string>("BORROWERS_address_2_");
            }
            if (tableColumnNamesHash.Contains("BORROWERS_city_"))
            {
                dataObject.BORROWERS_city_ = row.Field<string>("BORROWERS_city_");
            }
            if (tableColumnNamesHash.Contains("Student_loan_interest_"))
            {
                dataObject.Student_loan_interest_ = row.Field<decimal?>("Student_loan_interest_");
            }
            if (tableColumnNamesHash.Contains("BORROWERS_state_"))
            {
                dataObject.BORROWERS_state_ = row.Field<string>("BORROWERS_state_");
            }
            if (tableColumnNamesHash.Contains("BORROWERS_country_"))
            {
                dataObject.BORROWERS_country_ = row.Field<string>("BORROWERS_country_");
            }
            if (tableColumnNamesHash.Contains("BORROWERS_ZIP_"))
            {
                dataObject.BORROWERS_ZIP_ = row.Field<string>("BORROWERS_ZIP_");
            }
            if (tableColumnNamesHash.Contains("loan_origination_fees_"))
            {
                dataObject.loan_origination_fees_ = row.Field<bool?>("loan_origination_fees_");
            }
            if (tableColumnNamesHash.Contains("Account_number_"))
            {
                dataObject.Account_number_ = row.Field<string>("Account_number_");
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_email_"))
            {
                dataObject.RECIPIENTS_email_ = row.Field<string>("RECIPIENTS_email_");
            }
            if (tableColumnNamesHash.Contains("BORROWERS_email_"))
            {
                dataObject.BORROWERS_email_ = row.Field<string>("BORROWERS_email_");
            }
            if (tableColumnNamesHash.Contains("BORROWERS_phone_"))
            {
                dataObject.BORROWERS_phone_ = row.Field<string>("BORROWERS_phone_");
            }
        }
        
        private DatabaseOperationResult ExecuteSql(List<I_1098_E> dataItems, string sql)
        {
            if (_connection.State == ConnectionState.Closed)
            {
                _connection.Open();
            }
            DatabaseOperationResult result;
            using (SqlCommand cmd = new SqlCommand())
            {
                if (_transaction != null)
                {
                    cmd.Transaction = _transaction;
                }
                cmd.Connection = _connection;
                cmd.CommandType = CommandType.Text;
                cmd.CommandText = sql;

                var rows = GetDataIntoTableValue(dataItems);
                var rowsParameter = new SqlParameter("@rows", SqlDbType.Structured);
                rowsParameter.Value = rows;
                rowsParameter.TypeName = "Forms2021.1098-E_tbl";
                cmd.Parameters.Add(rowsParameter);

                try
                {
                    // All items go to the server in one statement, so a constraint failure on one
                    // row fails the whole batch. The caught exception becomes a false result
                    // instead of propagating.
                    cmd.ExecuteNonQuery();
                    result = new DatabaseOperationResult(true, null, "");

                }
                catch (Exception e)
                {
                    result = new DatabaseOperationResult(false, e, sql);
                }
            }

            return result;
        }

        private DataTable GetDataIntoTableValue(List<I_1098_E> dataItems)
        {
            var table = new DataTable();
            // The columns hold text: amounts and dates are written in the invariant culture, which the server reads.
            table.ColumnChanging += (sender, e) => e.ProposedValue = (e.ProposedValue as IFormattable)?.ToString(null, System.Globalization.CultureInfo.InvariantCulture) ?? e.ProposedValue;

            var tableColumnNames = GetTableParameterColumnNames("Forms2021", "1098-E_tbl");
            var tableColumnNamesHash = new HashSet<string>();
            foreach (var str in tableColumnNames)
            {
                // Columns.Add with only a name creates a string column. That is why the
                // ColumnChanging handler above turns formattable values such as Id and the
                // interest amount into text.
                table.Columns.Add(str);
                tableColumnNamesHash.Add(str);
            }
            
            foreach (var dataItem in dataItems)
            {
                DataRow row1 = table.NewRow();
                                row1["Id"] = dataItem.Id;
                // The bool? fields are written through an explicit null check that stores
                // DBNull.Value when there is no value. The string and decimal fields below are
                // assigned directly.
                if (tableColumnNamesHash.Contains("VOID_"))
                {
                    if (dataItem.VOID_ != null)
                    {
                        row1["VOID_"] = dataItem.VOID_;
                    }
                    else
                    {
                        row1["VOID_"] = DBNull.Value;
                    }
                }
                if (tableColumnNamesHash.Contains("CORRECTED_"))
                {
                    if (dataItem.CORRECTED_ != null)
                    {
                        row1["CORRECTED_"] = dataItem.CORRECTED_;
                    }
                    else
                    {
                        row1["CORRECTED_"] = DBNull.Value;
                    }
                }
                if (tableColumnNamesHash.Contains("RECIPIENTS_state_"))
                {
                    row1["RECIPIENTS_state_"] = dataItem.RECIPIENTS_state_;
                }
                if (tableColumnNamesHash.Contains("RECIPIENTS_Name1_"))
                {
                    row1["RECIPIENTS_Name1_"] = dataItem.RECIPIENTS_Name1_;
                }
                if (tableColumnNamesHash.Contains("RECIPIENTS_Name2_"))
                {
                    row1["RECIPIENTS_Name2_"] = dataItem.RECIPIENTS_Name2_;
                }
                if (tableColumnNamesHash.Contains("RECIPIENTS_address_1_"))
                {
                    row1["RECIPIENTS_address_1_"] = dataItem.RECIPIENTS_address_1_;
                }
                if (tableColumnNamesHash.Contains("RECIPIENTS_address_2_"))
                {
                    row1["RECIPIENTS_address_2_"] = dataItem.RECIPIENTS_address_2_;
                }
                if (tableColumnNamesHash.Contains("RECIPIENTS_city_"))
                {
                    row1["RECIPIENTS_city_"] = dataItem.RECIPIENTS_city_;
                }
                if (tableColumnNamesHash.Contains("RECIPIENTS_country_code_"))
                {
                    row1["RECIPIENTS_country_code_"] = dataItem.RECIPIENTS_country_code_;
                }
                if (tableColumnNamesHash.Contains("RECIPIENTS_ZIP_code_"))
                {
                    row1["RECIPIENTS_ZIP_code_"] = dataItem.RECIPIENTS_ZIP_code_;
                }
                if (tableColumnNamesHash.Contains("RECIPIENTS_telephone_number_"))
                {
                    row1["RECIPIENTS_telephone_number_"] = dataItem.RECIPIENTS_telephone_number_;
                }
                if (tableColumnNamesHash.Contains("RECIPIENTS_TIN_"))
                {
                    row1["RECIPIENTS_TIN_"] = dataItem.RECIPIENTS_TIN_;
                }
                if (tableColumnNamesHash.Contains("BORROWERS_TIN_"))
                {
                    row1["BORROWERS_TIN_"] = dataItem.BORROWERS_TIN_;
                }
                if (tableColumnNamesHash.Contains("Student_loan_interest_"))
                {
                    // A decimal such as 1234.5 passes through the ColumnChanging handler and is
                    // stored as the text "1234.5" in any thread culture. The server then converts
                    // that text back to the column's numeric type.
                    row1["Student_loan_interest_"] = dataItem.Student_loan_interest_;
                }
                if (tableColumnNamesHash.Contains("BORROWERS_Name1_"))
                {
                    row1["BORROWERS_Name1_"] = dataItem.BORROWERS_Name1_;
                }
                if (tableColumnNamesHash.Contains("BORROWERS_Name2_"))
                {
                    row1["BORROWERS_Name2_"] = dataItem.BORROWERS_Name2_;
                }
                if (tableColumnNamesHash.Contains("BORROWERS_address_1_"))
                {
                    row1["BORROWERS_address_1_"] = dataItem.BORROWERS_address_1_;
                }
                if (tableColumnNamesHash.Contains("BORROWERS_address_2_"))
                {
                    row1["BORROWERS_address_2_"] = dataItem.BORROWERS_address_2_;
                }
                if (tableColumnNamesHash.Contains("BORROWERS_city_"))
                {
                    row1["BORROWERS_city_"] = dataItem.BORROWERS_city_;
                }
                if (tableColumnNamesHash.Contains("BORROWERS_state_"))
                {
                    row1["BORROWERS_state_"] = dataItem.BORROWERS_state_;
                }
                if (tableColumnNamesHash.Contains("BORROWERS_country_"))
                {
                    row1["BORROWERS_country_"] = dataItem.BORROWERS_country_;
                }
                if (tableColumnNamesHash.Contains("BORROWERS_ZIP_"))
                {
                    row1["BORROWERS_ZIP_"] = dataItem.BORROWERS_ZIP_;
                }
                if (tableColumnNamesHash.Contains("loan_origination_fees_"))
                {
                    if (dataItem.loan_origination_fees_ != null)
                    {
                        row1["loan_origination_fees_"] = dataItem.loan_origination_fees_;
                    }
                    else
                    {
                        row1["loan_origination_fees_"] = DBNull.Value;
                    }
                }
                if (tableColumnNamesHash.Contains("Account_number_"))
                {
                    row1["Account_number_"] = dataItem.Account_number_;
                }
                if (tableColumnNamesHash.Contains("RECIPIENTS_email_"))
                {
                    row1["RECIPIENTS_email_"] = dataItem.RECIPIENTS_email_;
                }
                if (tableColumnNamesHash.Contains("BORROWERS_email_"))
                {
                    row1["BORROWERS_email_"] = dataItem.BORROWERS_email_;
                }
                if (tableColumnNamesHash.Contains("BORROWERS_phone_"))
                {
                    row1["BORROWERS_phone_"] = dataItem.BORROWERS_phone_;
                }

                // Rows are added only after all their fields are set. Nothing checks Ids here, so
                // duplicates reach the server unless FillDictionary has already rejected them.
                table.Rows.Add(row1);
            }

            
            return table;
        }

        private string GetInsertSql()
        {
            var tableColumnNames = GetTableParameterColumnNames("Forms2021", "1098-E_tbl");
            var tableColumnNamesHash = new HashSet<string>();
            foreach (string str in tableColumnNames)
            {
                tableColumnNamesHash.Add(str);
            }

            // The names are taken from the table type but used as columns of the table, so each
            // table type column must also exist in [Forms2021].[1098-E].
            string sql1 = "INSERT INTO [Forms2021].[1098-E] (";
            string sql2 = ") SELECT ";
            sql1 += "[Id], ";
            sql2 += "[Id], ";
            if (tableColumnNamesHash.Contains("VOID_"))
            {
                sql1 += "[VOID_], ";
                sql2 += "[VOID_], ";
            }
            if (tableColumnNamesHash.Contains("CORRECTED_"))
            {
                sql1 += "[CORRECTED_], ";
                sql2 += "[CORRECTED_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_state_"))
            {
                sql1 += "[RECIPIENTS_state_], ";
                sql2 += "[RECIPIENTS_state_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_Name1_"))
            {
                sql1 += "[RECIPIENTS_Name1_], ";
                sql2 += "[RECIPIENTS_Name1_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_Name2_"))
            {
                sql1 += "[RECIPIENTS_Name2_], ";
                sql2 += "[RECIPIENTS_Name2_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_address_1_"))
            {
                sql1 += "[RECIPIENTS_address_1_], ";
                sql2 += "[RECIPIENTS_address_1_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_address_2_"))
            {
                sql1 += "[RECIPIENTS_address_2_], ";
                sql2 += "[RECIPIENTS_address_2_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_city_"))
            {
                sql1 += "[RECIPIENTS_city_], ";
                sql2 += "[RECIPIENTS_city_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_country_code_"))
            {
                sql1 += "[RECIPIENTS_country_code_], ";
                sql2 += "[RECIPIENTS_country_code_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_ZIP_code_"))
            {
                sql1 += "[RECIPIENTS_ZIP_code_], ";
                sql2 += "[RECIPIENTS_ZIP_code_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_telephone_number_"))
            {
                sql1 += "[RECIPIENTS_telephone_number_], ";
                sql2 += "[RECIPIENTS_telephone_number_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_TIN_"))
            {
                sql1 += "[RECIPIENTS_TIN_], ";
                sql2 += "[RECIPIENTS_TIN_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_TIN_"))
            {
                sql1 += "[BORROWERS_TIN_], ";
                sql2 += "[BORROWERS_TIN_], ";
            }
            if (tableColumnNamesHash.Contains("Student_loan_interest_"))
            {
                sql1 += "[Student_loan_interest_], ";
                sql2 += "[Student_loan_interest_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_Name1_"))
            {
                sql1 += "[BORROWERS_Name1_], ";
                sql2 += "[BORROWERS_Name1_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_Name2_"))
            {
                sql1 += "[BORROWERS_Name2_], ";
                sql2 += "[BORROWERS_Name2_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_address_1_"))
            {
                sql1 += "[BORROWERS_address_1_], ";
                sql2 += "[BORROWERS_address_1_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_address_2_"))
            {
                sql1 += "[BORROWERS_address_2_], ";
                sql2 += "[BORROWERS_address_2_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_city_"))
            {
                sql1 += "[BORROWERS_city_], ";
                sql2 += "[BORROWERS_city_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_state_"))
            {
                sql1 += "[BORROWERS_state_], ";
                sql2 += "[BORROWERS_state_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_country_"))
            {
                sql1 += "[BORROWERS_country_], ";
                sql2 += "[BORROWERS_country_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_ZIP_"))
            {
                sql1 += "[BORROWERS_ZIP_], ";
                sql2 += "[BORROWERS_ZIP_], ";
            }
            if (tableColumnNamesHash.Contains("loan_origination_fees_"))
            {
                sql1 += "[loan_origination_fees_], ";
                sql2 += "[loan_origination_fees_], ";
            }
            if (tableColumnNamesHash.Contains("Account_number_"))
            {
                sql1 += "[Account_number_], ";
                sql2 += "[Account_number_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_email_"))
            {
                sql1 += "[RECIPIENTS_email_], ";
                sql2 += "[RECIPIENTS_email_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_email_"))
            {
                sql1 += "[BORROWERS_email_], ";
                sql2 += "[BORROWERS_email_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_phone_"))
            {
                sql1 += "[BORROWERS_phone_], ";
                sql2 += "[BORROWERS_phone_], ";
            }

            
            // Each fragment ends in ", ", so cutting the last two characters removes the final
            // separator. Id is always added, so both lists have at least one entry to trim.
            sql1 = sql1.Substring(0, sql1.Length - 2);
            sql2 = sql2.Substring(0, sql2.Length - 2);

            string sql3 = sql1 + sql2 + " FROM @rows";

            return sql3;
        }

        private string GetUpdateSql()
        {
            var tableColumnNames = GetTableParameterColumnNames("Forms2021", "1098-E_tbl");
            var tableColumnNamesHash = new HashSet<string>();
            foreach (string str in tableColumnNames)
            {
                tableColumnNamesHash.Add(str);
            }

            string sql1 = "UPDATE a SET ";
            string sql2 = " FROM [Forms2021].[1098-E] a INNER JOIN @rows b ";
            // The join key is the Id sent in @rows. Since Id is sent as text, the server converts
            // it to the table column's type during the comparison.
            string sql3 = "ON a.[Id] = b.Id";
            if (tableColumnNamesHash.Contains("VOID_"))
            {
                sql1 += "a.[VOID_] = b.[VOID_], ";
            }
            if (tableColumnNamesHash.Contains("CORRECTED_"))
            {
                sql1 += "a.[CORRECTED_] = b.[CORRECTED_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_state_"))
            {
                sql1 += "a.[RECIPIENTS_state_] = b.[RECIPIENTS_state_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_Name1_"))
            {
                sql1 += "a.[RECIPIENTS_Name1_] = b.[RECIPIENTS_Name1_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_Name2_"))
            {
                sql1 += "a.[RECIPIENTS_Name2_] = b.[RECIPIENTS_Name2_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_address_1_"))
            {
                sql1 += "a.[RECIPIENTS_address_1_] = b.[RECIPIENTS_address_1_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_address_2_"))
            {
                sql1 += "a.[RECIPIENTS_address_2_] = b.[RECIPIENTS_address_2_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_city_"))
            {
                sql1 += "a.[RECIPIENTS_city_] = b.[RECIPIENTS_city_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_country_code_"))
            {
                sql1 += "a.[RECIPIENTS_country_code_] = b.[RECIPIENTS_country_code_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_ZIP_code_"))
            {
                sql1 += "a.[RECIPIENTS_ZIP_code_] = b.[RECIPIENTS_ZIP_code_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_telephone_number_"))
            {
                sql1 += "a.[RECIPIENTS_telephone_number_] = b.[RECIPIENTS_telephone_number_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_TIN_"))
            {
                sql1 += "a.[RECIPIENTS_TIN_] = b.[RECIPIENTS_TIN_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_TIN_"))
            {
                sql1 += "a.[BORROWERS_TIN_] = b.[BORROWERS_TIN_], ";
            }
            if (tableColumnNamesHash.Contains("Student_loan_interest_"))
            {
                sql1 += "a.[Student_loan_interest_] = b.[Student_loan_interest_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_Name1_"))
            {
                sql1 += "a.[BORROWERS_Name1_] = b.[BORROWERS_Name1_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_Name2_"))
            {
                sql1 += "a.[BORROWERS_Name2_] = b.[BORROWERS_Name2_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_address_1_"))
            {
                sql1 += "a.[BORROWERS_address_1_] = b.[BORROWERS_address_1_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_address_2_"))
            {
                sql1 += "a.[BORROWERS_address_2_] = b.[BORROWERS_address_2_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_city_"))
            {
                sql1 += "a.[BORROWERS_city_] = b.[BORROWERS_city_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_state_"))
            {
                sql1 += "a.[BORROWERS_state_] = b.[BORROWERS_state_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_country_"))
            {
                sql1 += "a.[BORROWERS_country_] = b.[BORROWERS_country_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_ZIP_"))
            {
                sql1 += "a.[BORROWERS_ZIP_] = b.[BORROWERS_ZIP_], ";
            }
            if (tableColumnNamesHash.Contains("loan_origination_fees_"))
            {
                sql1 += "a.[loan_origination_fees_] = b.[loan_origination_fees_], ";
            }
            if (tableColumnNamesHash.Contains("Account_number_"))
            {
                sql1 += "a.[Account_number_] = b.[Account_number_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_email_"))
            {
                sql1 += "a.[RECIPIENTS_email_] = b.[RECIPIENTS_email_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_email_"))
            {
                sql1 += "a.[BORROWERS_email_] = b.[BORROWERS_email_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_phone_"))
            {
                sql1 += "a.[BORROWERS_phone_] = b.[BORROWERS_phone_], ";
            }

            
            // Removes the trailing ", " left by the last assignment. The trim assumes that at
            // least one column besides Id was appended.
            sql1 = sql1.Substring(0, sql1.Length - 2);

            string sql = sql1 + sql2 + sql3;

            return sql;
        }

        private string GetSelectSql()
        {
            var tableColumnNames = GetTableParameterColumnNames("Forms2021", "1098-E_tbl");
            var tableColumnNamesHash = new HashSet<string>();
            foreach (string str in tableColumnNames)
            {
                tableColumnNamesHash.Add(str);
            }

            // Id is placed first and unconditionally because FindDataObjectUsingDataRow reads it
            // from every row.
            string sql1 = "SELECT a.[Id], ";
            string sql2 = " FROM [Forms2021].[1098-E] a INNER JOIN @rows b ";
            string sql3 = "ON a.[Id] = b.Id";
            if (tableColumnNamesHash.Contains("VOID_"))
            {
                sql1 += "a.[VOID_], ";
            }
            if (tableColumnNamesHash.Contains("CORRECTED_"))
            {
                sql1 += "a.[CORRECTED_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_state_"))
            {
                sql1 += "a.[RECIPIENTS_state_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_Name1_"))
            {
                sql1 += "a.[RECIPIENTS_Name1_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_Name2_"))
            {
                sql1 += "a.[RECIPIENTS_Name2_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_address_1_"))
            {
                sql1 += "a.[RECIPIENTS_address_1_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_address_2_"))
            {
                sql1 += "a.[RECIPIENTS_address_2_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_city_"))
            {
                sql1 += "a.[RECIPIENTS_city_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_country_code_"))
            {
                sql1 += "a.[RECIPIENTS_country_code_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_ZIP_code_"))
            {
                sql1 += "a.[RECIPIENTS_ZIP_code_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_telephone_number_"))
            {
                sql1 += "a.[RECIPIENTS_telephone_number_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_TIN_"))
            {
                sql1 += "a.[RECIPIENTS_TIN_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_TIN_"))
            {
                sql1 += "a.[BORROWERS_TIN_], ";
            }
            if (tableColumnNamesHash.Contains("Student_loan_interest_"))
            {
                sql1 += "a.[Student_loan_interest_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_Name1_"))
            {
                sql1 += "a.[BORROWERS_Name1_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_Name2_"))
            {
                sql1 += "a.[BORROWERS_Name2_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_address_1_"))
            {
                sql1 += "a.[BORROWERS_address_1_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_address_2_"))
            {
                sql1 += "a.[BORROWERS_address_2_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_city_"))
            {
                sql1 += "a.[BORROWERS_city_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_state_"))
            {
                sql1 += "a.[BORROWERS_state_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_country_"))
            {
                sql1 += "a.[BORROWERS_country_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_ZIP_"))
            {
                sql1 += "a.[BORROWERS_ZIP_], ";
            }
            if (tableColumnNamesHash.Contains("loan_origination_fees_"))
            {
                sql1 += "a.[loan_origination_fees_], ";
            }
            if (tableColumnNamesHash.Contains("Account_number_"))
            {
                sql1 += "a.[Account_number_], ";
            }
            if (tableColumnNamesHash.Contains("RECIPIENTS_email_"))
            {
                sql1 += "a.[RECIPIENTS_email_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_email_"))
            {
                sql1 += "a.[BORROWERS_email_], ";
            }
            if (tableColumnNamesHash.Contains("BORROWERS_phone_"))
            {
                sql1 += "a.[BORROWERS_phone_], ";
            }
            
            sql1 = sql1.Substring(0, sql1.Length - 2);

            string sql = sql1 + sql2 + sql3;

            return sql;
        }

        private string GetDeleteSql()
        {
            string sql1 = "DELETE a ";
            string sql2 = "FROM [Forms2021].[1098-E] a INNER JOIN @rows b ";
            string sql3 = "ON a.[Id] = b.Id";

            string sql = sql1 + sql2 + sql3;
            return sql;
        }

        /// <summary>
        /// Static, so the first successful lookup is shared by every instance in the process and
        /// kept for its lifetime. A change to the table type on the server is not seen until the
        /// process restarts.
        /// </summary>
        private static List<string> _tableColumnNames = new List<string>();

        /// <summary>
        /// Returns the columns of the user-defined table type in column_id order. The query reads
        /// sys.table_types, sys.columns and sys.schemas, filtered by type name and schema name.
        /// Once the cache is non-empty, it returns the cached list without looking at its
        /// arguments. An empty result is not cached, so a missing type triggers the query again on
        /// every call.
        /// </summary>
        public List<string> GetTableParameterColumnNames(string schemaName, string tableTypeName)
        {
            if (_tableColumnNames.Count > 0)
            {
                return _tableColumnNames;
            }
            
            // This method is public, does not call CheckConnection and dereferences _connection
            // directly. It therefore needs SetConnection to have been called first, just like the
            // operation methods.
            if (_connection.State == ConnectionState.Closed)
            {
                _connection.Open();
            }
            List<string> columnNames = new List<string>();
            string sql = @"SELECT c.name AS ColumnName
                FROM sys.table_types tt
                	INNER JOIN sys.columns c ON c.object_id = tt.type_table_object_id
                	INNER JOIN sys.schemas s ON tt.schema_id=s.schema_id
                WHERE tt.name=@tableTypeName
                	AND s.name=@schemaName
                	ORDER BY tt.name, c.column_id";
            
            using (SqlCommand cmd = new SqlCommand())
            {
                if (_transaction != null)
                {
                    cmd.Transaction = _transaction;
                }
                cmd.Connection = _connection;
                cmd.CommandType = CommandType.Text;
                cmd.CommandText = sql;
                // The names go in as parameters rather than being spliced into the query text. The
                // hyphen in 1098-E_tbl therefore needs no quoting.
                cmd.Parameters.AddWithValue("tableTypeName", tableTypeName);
                cmd.Parameters.AddWithValue("schemaName", schemaName);
                
                using (var da = new SqlDataAdapter(cmd))
                {
                    var ds = new DataSet();
                    da.Fill(ds);
                    var tbl = ds.Tables[0];
                    foreach (DataRow row in tbl.Rows)
                    {
                        columnNames.Add(row["ColumnName"].ToString());
                    }

                }
            }

            // The cache is assigned only after the read finishes, so a query that throws leaves
            // the cache as it was. That exception is not caught here and reaches the caller, even
            // from inside Select or Insert, because those call this before their try blocks.
            _tableColumnNames = columnNames;
            return columnNames;
        }
    }
}
