/*
 * Moves 1099-LTC form objects between memory and the SQL Server table [Forms2021].[1099-LTC]. It
 * packs the objects into one table-valued parameter named @rows and runs a single set-based
 * statement against the table. The columns of the table type Forms2021.1099-LTC_tbl are read from
 * the server catalog once and cached for the process. That list then decides which DataTable
 * columns exist, which properties are copied into and out of rows, and which columns the generated
 * INSERT, UPDATE and SELECT name. SetConnection must be called before Select, Insert, Update or
 * Delete. Select writes the returned rows back onto the same objects, matched by Id through a
 * per-call map, while the other operations only execute and report the outcome in a
 * DatabaseOperationResult.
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
    /// Implements IDatabaseOperations for one form kind. An instance keeps the connection and
    /// transaction from SetConnection and an Id map that each Select, Update or Delete replaces, so
    /// overlapping calls on one instance would share and overwrite that map.
    /// </summary>
    [FormType("1099-LTC")]
    [FormYear(2021)]
    [DataOperations]

    public class Form1099LTCDatabaseOperations: IDatabaseOperations
    {
        private delegate void SetSqlParameters(SqlParameterCollection parameters, ILongTermCareForm data);

        /// <summary>
        /// Connection supplied by SetConnection and null until then, which CheckConnection turns
        /// into an exception. The execute methods open it when it is closed and never close it, so
        /// closing stays with whoever owns the IDatabaseConnection.
        /// </summary>
        private SqlConnection _connection;

        /// <summary>
        /// Optional transaction. When it is not null, every command built here is enlisted in it,
        /// which SqlClient requires whenever the connection already has a local transaction open.
        /// </summary>
        private SqlTransaction _transaction;

        private Func<string, string> _encrypt;

        private Func<string, string> _decrypt;

        /// <summary>
        /// Column names of the table type, shared by every instance in the process because the
        /// field is static. It is set by GetTableParameterColumnNames and returned as is once it
        /// holds at least one name.
        /// </summary>
        private static List<string> _tableColumnNames = new List<string>();

        /// <summary>
        /// Maps Id to the caller's own object for the current call. Select uses it to send each
        /// returned row back to the object that asked for it.
        /// </summary>
        private Dictionary<long, ILongTermCareForm> _IdDataObjectDict = new Dictionary<long, ILongTermCareForm>();

        private Dictionary<Guid, ILongTermCareForm> _ObjectIdDataObjectDict = new Dictionary<Guid, ILongTermCareForm>();

        public void SetEncryptionMethods(Func<string, string> encrypt, Func<string, string> decrypt)
        {
            _encrypt = encrypt;
            _decrypt = decrypt;
        }

        /// <summary>
        /// Copies the connection and the transaction out of the wrapper at call time, so later
        /// changes to the wrapper are not seen until this is called again. A null argument throws
        /// NullReferenceException on the first property read.
        /// </summary>
        public void SetConnection(IDatabaseConnection connection)
        {
            _connection = connection.Connection;
            _transaction = connection.Transaction;
        }

        /// <summary>
        /// Reads the stored rows whose Id matches an item and writes their values onto those same
        /// items. The Id map is built before execution because ExecuteData looks up each result row
        /// in it. Both ChangeListType calls return the same object references, so the map and the
        /// parameter rows describe identical objects. Items with no stored row are left unchanged.
        /// A duplicate Id among the items makes ToDictionary throw here, outside the result
        /// wrapper.
        /// </summary>
        public DatabaseOperationResult Select(List<object> dataItems)
        {
            CheckConnection();
            // The SQL and the later row mapping both come from the same cached column list, which
            // keeps the selected columns and the properties written back in step.
            var sql = GetSelectSql();
            FillDictionary(ChangeListType(dataItems));
            return ExecuteData(ChangeListType(dataItems), sql);
        }

        public DatabaseOperationResult Insert(List<object> dataItems)
        {
            CheckConnection();
            var sql = GetInsertSql();
            return ExecuteSql(ChangeListType(dataItems), sql);
        }

        /// <summary>
        /// Overwrites every table-type column except Id on stored rows whose Id matches an item;
        /// items with no stored row change nothing. ExecuteSql does not read the map filled here.
        /// Building it still makes a duplicate Id throw ArgumentException before any SQL runs.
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
        /// Keeps, in order, only the elements whose runtime type implements ILongTermCareForm, and
        /// casts them. Anything else is dropped without notice, so a list with no such elements
        /// gives an empty list and an operation over zero rows. A null element throws
        /// NullReferenceException from GetType.
        /// </summary>
        private List<ILongTermCareForm> ChangeListType(List<object> objects)
        {
            var operableUnitInterfaceType = typeof(ILongTermCareForm);

            var convertedUnits = objects
                .Where(q => operableUnitInterfaceType.IsAssignableFrom(q.GetType()))
                .Select(q => (ILongTermCareForm)q)
                .ToList();

            return convertedUnits;
        }

        /// <summary>
        /// Applies the same filter as ChangeListType but returns the elements still typed as
        /// object, which suits a caller sorting mixed items before handing them to Select, Insert,
        /// Update or Delete. Order is preserved and a null element throws.
        /// </summary>
        public List<object> ExtractOperableItems(List<object> objects)
        {
            var operableUnitInterfaceType = typeof(ILongTermCareForm);

            var convertedUnits = objects
                .Where(q => operableUnitInterfaceType.IsAssignableFrom(q.GetType()))
                .ToList();

            return convertedUnits;
        }

        /// <summary>
        /// Guards each public data operation. It only checks for null; opening a closed connection
        /// is left to the execute methods.
        /// </summary>
        private void CheckConnection()
        {
            if (_connection == null)
            {
                throw new Exception("SetConnection must be called before other methods");
            }
        }

        /// <summary>
        /// Empties only the Id map.
        /// </summary>
        private void ClearDictionaries()
        {
            _IdDataObjectDict.Clear();

        }

        /// <summary>
        /// Clears the map, then replaces it with a fresh dictionary keyed by Id. Example: items
        /// with Ids 5 and 9 give two entries, while items with Ids 5 and 5 make ToDictionary throw
        /// ArgumentException. That exception reaches the caller of Select, Update or Delete instead
        /// of becoming a failed DatabaseOperationResult.
        /// </summary>
        private void FillDictionary(List<ILongTermCareForm> dataItems)
        {
            ClearDictionaries();

            _IdDataObjectDict = dataItems
                .ToDictionary(x => x.Id, x => x);
        }

        private DatabaseOperationResult ExecuteData(List<ILongTermCareForm> dataItems, string sql)
        {
            // Opens only a closed connection; a connection in any other state is used as found and
            // left open afterwards.
            if (_connection.State == ConnectionState.Closed)
            {
                _connection.Open();
            }

            using (var command = new SqlCommand())
            {
                // The command is enlisted only when a transaction was supplied; otherwise it runs
                // outside any explicit transaction.
                if (_transaction != null)
                {
                    command.Transaction = _transaction;
                }

                command.Connection = _connection;
                command.CommandType = CommandType.Text;
                command.CommandText = sql;

                // Column order in this table follows the table type because SqlClient matches
                // DataTable columns to table-type columns by position. It is built before the try,
                // so a failure here, such as a type with no Id column, reaches the caller
                // directly.
                var table = GetDataIntoTableValue(dataItems);

                // TypeName names the server table type. It is the same type whose columns
                // GetTableParameterColumnNames reads, which is what keeps the positions lined up.
                SqlParameter parameter = new SqlParameter("@rows", SqlDbType.Structured)
                {
                    Value = table,
                    TypeName = "Forms2021.1099-LTC_tbl"
                };

                command.Parameters.Add(parameter);

                // The try covers only execution and mapping. Opening the connection and building
                // @rows above it throw straight to the caller.
                try
                {
                    using (var dataAdapter = new SqlDataAdapter(command))
                    {
                        var ds = new DataSet();

                        // Fill runs the command on the already open connection and loads the
                        // result into the DataSet; Tables[0] holds the rows from the SELECT built
                        // by GetSelectSql.
                        dataAdapter.Fill(ds);

                        var dataTable = ds.Tables[0];

                        foreach (DataRow row in dataTable.Rows)
                        {
                            // A row whose Id is not in the map was not requested by any item. The
                            // exception is caught below and reported as a failed result, after
                            // earlier rows have already been copied.
                            var unit = FindDataObjectUsingDataRow(row);
                            if (unit == null)
                            {
                                throw new Exception("Value not found when mapping results");
                            }
                            FillObjectFromDataRow(row, unit);

                        }
                    }

                    // Success carries no exception and an empty SQL string; only a failure returns
                    // the SQL text.
                    return new DatabaseOperationResult(true, null, "");
                }
                catch (Exception e)
                {
                    return new DatabaseOperationResult(false, e, sql);
                }
            }
        }

        /// <summary>
        /// Looks up the row's Id in the map filled by Select and returns null when the Id is
        /// unknown. The cast to long needs the Id column to come back as bigint; any other type
        /// throws InvalidCastException, which ExecuteData turns into a failed result.
        /// </summary>
        private ILongTermCareForm FindDataObjectUsingDataRow(DataRow row)
        {
            var id = (long)row["Id"];

            if (_IdDataObjectDict.ContainsKey(id))
            {
                return _IdDataObjectDict[id];
            }

            return null;
        }

        /// <summary>
        /// Copies the row onto the object one property at a time. It only touches properties whose
        /// column is in the table-type column list; properties without a column keep their current
        /// values. For strings and nullable types, Field returns null when the row holds DBNull.
        /// </summary>
        private void FillObjectFromDataRow(DataRow row, ILongTermCareForm dataObject)
        {
            // The column set is rebuilt for each row from the cached list; no catalog query runs
            // after the first one that found columns.
            var columnNames = GetTableParameterColumnNames("Forms2021", "1099-LTC_tbl");
            var setColumns = new HashSet<string>();
            foreach (var column in columnNames)
            {
                setColumns.Add(column);
            }

            // Id is written back without a column check, although it already equals the key used
            // to find this object.
            dataObject.Id = (long)row["Id"];

            if (setColumns.Contains("Account_number_"))
            {
                dataObject.Account_number_ = row.Field<string>("Account_number_");
            }

            if (setColumns.Contains("calendar_year_"))
            {
                // Read here, second in order, but written last when parameter rows are built.
                // Every access is by column name, so the order of these blocks has no effect.
                dataObject.calendar_year_ = row.Field<string>("calendar_year_");
            }

            if (setColumns.Contains("Qualified_contract_"))
            {
                // Reading as bool? lets a database NULL become null instead of throwing.
                dataObject.Qualified_contract_ = row.Field<bool?>("Qualified_contract_");
            }

            if (setColumns.Contains("Longterm_care_benefits_"))
            {
                // Amounts are read as decimal?, which a SQL decimal or money column returns.
                dataObject.Longterm_care_benefits_ = row.Field<decimal?>("Longterm_care_benefits_");
            }

            if (setColumns.Contains("Chronically_ill_"))
            {
                dataObject.Chronically_ill_ = row.Field<bool?>("Chronically_ill_");
            }

            if (setColumns.Contains("Terminally_ill_"))
            {
                dataObject.Terminally_ill_ = row.Field<bool?>("Terminally_ill_");
            }

            if (setColumns.Contains("INSUREDS_TIN_"))
            {
                dataObject.INSUREDS_TIN_ = row.Field<string>("INSUREDS_TIN_");
            }

            if (setColumns.Contains("Date_certified_"))
            {
                // Read as DateTime?, so the column must come back as a date or datetime type. A
                // text value would throw InvalidCastException inside ExecuteData's try block.
                dataObject.Date_certified_ = row.Field<DateTime?>("Date_certified_");
            }

            if (setColumns.Contains("VOID_"))
            {
                dataObject.VOID_ = row.Field<bool?>("VOID_");
            }

            if (setColumns.Contains("CORRECTED_"))
            {
                dataObject.CORRECTED_ = row.Field<bool?>("CORRECTED_");
            }

            if (setColumns.Contains("PAYERS_address2_"))
            {
                // Payer address and contact fields are all plain strings, so DBNull becomes null.
                dataObject.PAYERS_address2_ = row.Field<string>("PAYERS_address2_");
            }

            if (setColumns.Contains("PAYERS_city_"))
            {
                dataObject.PAYERS_city_ = row.Field<string>("PAYERS_city_");
            }

            if (setColumns.Contains("PAYERS_state_"))
            {
                dataObject.PAYERS_state_ = row.Field<string>("PAYERS_state_");
            }

            if (setColumns.Contains("PAYERS_country_code_"))
            {
                dataObject.PAYERS_country_code_ = row.Field<string>("PAYERS_country_code_");
            }

            if (setColumns.Contains("PAYERS_postal_code_"))
            {
                dataObject.PAYERS_postal_code_ = row.Field<string>("PAYERS_postal_code_");
            }

            if (setColumns.Contains("PAYERS_telephone_no_"))
            {
                dataObject.PAYERS_telephone_no_ = row.Field<string>("PAYERS_telephone_no_");
            }

            if (setColumns.Contains("PAYERS_TIN_"))
            {
                dataObject.PAYERS_TIN_ = row.Field<string>("PAYERS_TIN_");
            }

            if (setColumns.Contains("PAYERS_Name1_"))
            {
                dataObject.PAYERS_Name1_ = row.Field<string>("PAYERS_Name1_");
            }

            if (setColumns.Contains("PAYERS_Name2_"))
            {
                dataObject.PAYERS_Name2_ = row.Field<string>("PAYERS_Name2_");
            }

            if (setColumns.Contains("PAYERS_address1_"))
            {
                dataObject.PAYERS_address1_ = row.Field<string>("PAYERS_address1_");
            }

            if (setColumns.Contains("Accelerated_death_benefits_"))
            {
                dataObject.Accelerated_death_benefits_ = row.Field<decimal?>("Accelerated_death_benefits_");
            }

            if (setColumns.Contains("Type_Payments_"))
            {
                // Read with the enum type itself, not a nullable one, so a NULL in this column
                // throws InvalidCastException. Field unboxes the stored value, so it must arrive
                // as the enum's underlying integer type.
                dataObject.Type_Payments_ = row.Field<e_1099_LTCType_Payments_>("Type_Payments_");
            }

            if (setColumns.Contains("INSUREDS_Street_address_"))
            {
                // Insured name and address fields are plain strings, read the same way as the
                // payer fields.
                dataObject.INSUREDS_Street_address_ = row.Field<string>("INSUREDS_Street_address_");
            }

            if (setColumns.Contains("INSUREDS_name_"))
            {
                dataObject.INSUREDS_name_ = row.Field<string>("INSUREDS_name_");
            }

            if (setColumns.Contains("INSUREDS_state_"))
            {
                dataObject.INSUREDS_state_ = row.Field<string>("INSUREDS_state_");
            }

            if (setColumns.Contains("INSUREDS_country_"))
            {
                dataObject.INSUREDS_country_ = row.Field<string>("INSUREDS_country_");
            }

            if (setColumns.Contains("INSUREDS_postal_code_"))
            {
                dataObject.INSUREDS_postal_code_ = row.Field<string>("INSUREDS_postal_code_");
            }

            if (setColumns.Contains("INSUREDS_city_"))
            {
                dataObject.INSUREDS_city_ = row.Field<string>("INSUREDS_city_");
            }

            if (setColumns.Contains("PAYERS_email_"))
            {
                dataObject.PAYERS_email_ = row.Field<string>("PAYERS_email_");
            }

            if (setColumns.Contains("POLICYHOLDERS_name1_"))
            {
                // Policyholder fields are plain strings as well; each is copied only when its
                // column exists in the table type.
                dataObject.POLICYHOLDERS_name1_ = row.Field<string>("POLICYHOLDERS_name1_");
            }

            if (setColumns.Contains("POLICYHOLDERS_TIN_"))
            {
                dataObject.POLICYHOLDERS_TIN_ = row.Field<string>("POLICYHOLDERS_TIN_");
            }

            if (setColumns.Contains("POLICYHOLDERS_name2_"))
            {
                dataObject.POLICYHOLDERS_name2_ = row.Field<string>("POLICYHOLDERS_name2_");
            }

            if (setColumns.Contains("POLICYHOLDERS_address1_"))
            {
                dataObject.POLICYHOLDERS_address1_ = row.Field<string>("POLICYHOLDERS_address1_");
            }

            if (setColumns.Contains("POLICYHOLDERS_address2_"))
            {
                dataObject.POLICYHOLDERS_address2_ = row.Field<string>("POLICYHOLDERS_address2_");
            }

            if (setColumns.Contains("POLICYHOLDERS_city_"))
            {
                dataObject.POLICYHOLDERS_city_ = row.Field<string>("POLICYHOLDERS_city_");
            }

            if (setColumns.Contains("POLICYHOLDERS_state_"))
            {
                dataObject.POLICYHOLDERS_state_ = row.Field<string>("POLICYHOLDERS_state_");
            }

            if (setColumns.Contains("POLICYHOLDERS_country_"))
            {
                dataObject.POLICYHOLDERS_country_ = row.Field<string>("POLICYHOLDERS_country_");
            }

            if (setColumns.Contains("POLICYHOLDERS_postal_code_"))
            {
                dataObject.POLICYHOLDERS_postal_code_ = row.Field<string>("POLICYHOLDERS_postal_code_");
            }

            if (setColumns.Contains("POLICYHOLDERS_email_"))
            {
                dataObject.POLICYHOLDERS_email_ = row.Field<string>("POLICYHOLDERS_email_");
            }

            if (setColumns.Contains("POLICYHOLDERS_phone_"))
            {
                dataObject.POLICYHOLDERS_phone_ = row.Field<string>("POLICYHOLDERS_phone_");
            }
        }

        private DatabaseOperationResult ExecuteSql(List<ILongTermCareForm> dataItems, string sql)
        {
            if (_connection.State == ConnectionState.Closed)
            {
                _connection.Open();
            }

            // The command is disposed when the using block ends; the connection it used is not.
            using (var command = new SqlCommand())
            {
                if (_transaction != null)
                {
                    command.Transaction = _transaction;
                }

                command.Connection = _connection;
                command.CommandType = CommandType.Text;
                command.CommandText = sql;

                // As in ExecuteData, the table is built outside the try, so errors while building
                // it propagate instead of producing a failed result.
                var table = GetDataIntoTableValue(dataItems);

                SqlParameter parameter = new SqlParameter("@rows", SqlDbType.Structured)
                {
                    Value = table,
                    TypeName = "Forms2021.1099-LTC_tbl"
                };

                command.Parameters.Add(parameter);

                try
                {
                    // The count of affected rows returned here is discarded.
                    command.ExecuteNonQuery();
                    return new DatabaseOperationResult(true, null, "");
                }
                catch (Exception e)
                {
                    return new DatabaseOperationResult(false, e, sql);
                }
            }
        }

        private DataTable GetDataIntoTableValue(List<ILongTermCareForm> dataItems)
        {
            var table = new DataTable();
            // The columns hold text: amounts and dates are written in the invariant culture, which the server reads.
            table.ColumnChanging += (sender, e) => e.ProposedValue = (e.ProposedValue as IFormattable)?.ToString(null, System.Globalization.CultureInfo.InvariantCulture) ?? e.ProposedValue;

            // Uses the cached column list, so the table, the SQL text and the read-back in
            // FillObjectFromDataRow all agree on the same columns.
            var columnNames = GetTableParameterColumnNames("Forms2021", "1099-LTC_tbl");
            var setColumns = new HashSet<string>();
            foreach (var column in columnNames)
            {
                // Columns.Add with only a name creates a string column. Example with the handler
                // above: a decimal 1234.50 is stored as "1234.50" and a long Id 42 as "42",
                // whatever the thread culture. DBNull, strings and bools are not IFormattable, so
                // the handler passes them through unchanged.
                table.Columns.Add(column);
                setColumns.Add(column);
            }

            foreach (var dataItem in dataItems)
            {
                var row = table.NewRow();
                // Id is set without a column check, so the table type needs a column named Id or
                // this indexer throws ArgumentException.
                row["Id"] = dataItem.Id;

                if (setColumns.Contains("Account_number_"))
                {
                    // String properties are assigned directly, with no DBNull branch.
                    row["Account_number_"] = dataItem.Account_number_;
                }

                if (setColumns.Contains("Qualified_contract_"))
                {
                    // Nullable values are tested first so that a missing value is stored as DBNull
                    // explicitly; a present value is boxed as its underlying type.
                    if (dataItem.Qualified_contract_ != null)
                    {
                        row["Qualified_contract_"] = dataItem.Qualified_contract_;
                    }
                    else
                    {
                        row["Qualified_contract_"] = DBNull.Value;
                    }
                }

                if (setColumns.Contains("Longterm_care_benefits_"))
                {
                    if (dataItem.Longterm_care_benefits_ != null)
                    {
                        row["Longterm_care_benefits_"] = dataItem.Longterm_care_benefits_;
                    }
                    else
                    {
                        row["Longterm_care_benefits_"] = DBNull.Value;
                    }
                }

                if (setColumns.Contains("Chronically_ill_"))
                {
                    if (dataItem.Chronically_ill_ != null)
                    {
                        row["Chronically_ill_"] = dataItem.Chronically_ill_;
                    }
                    else
                    {
                        row["Chronically_ill_"] = DBNull.Value;
                    }
                }

                if (setColumns.Contains("Terminally_ill_"))
                {
                    if (dataItem.Terminally_ill_ != null)
                    {
                        row["Terminally_ill_"] = dataItem.Terminally_ill_;
                    }
                    else
                    {
                        row["Terminally_ill_"] = DBNull.Value;
                    }
                }

                if (setColumns.Contains("INSUREDS_TIN_"))
                {
                    row["INSUREDS_TIN_"] = dataItem.INSUREDS_TIN_;
                }

                if (setColumns.Contains("Date_certified_"))
                {
                    if (dataItem.Date_certified_ != null)
                    {
                        // A DateTime is IFormattable, so the handler turns it into invariant text
                        // such as 03/15/2021 00:00:00. The server must parse that text back into
                        // the column's date type.
                        row["Date_certified_"] = dataItem.Date_certified_;
                    }
                    else
                    {
                        row["Date_certified_"] = DBNull.Value;
                    }
                }

                if (setColumns.Contains("VOID_"))
                {
                    if (dataItem.VOID_ != null)
                    {
                        row["VOID_"] = dataItem.VOID_;
                    }
                    else
                    {
                        row["VOID_"] = DBNull.Value;
                    }
                }

                if (setColumns.Contains("CORRECTED_"))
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

                if (setColumns.Contains("PAYERS_address2_"))
                {
                    row["PAYERS_address2_"] = dataItem.PAYERS_address2_;
                }

                if (setColumns.Contains("PAYERS_city_"))
                {
                    row["PAYERS_city_"] = dataItem.PAYERS_city_;
                }

                if (setColumns.Contains("PAYERS_state_"))
                {
                    row["PAYERS_state_"] = dataItem.PAYERS_state_;
                }

                if (setColumns.Contains("PAYERS_country_code_"))
                {
                    row["PAYERS_country_code_"] = dataItem.PAYERS_country_code_;
                }

                if (setColumns.Contains("PAYERS_postal_code_"))
                {
                    row["PAYERS_postal_code_"] = dataItem.PAYERS_postal_code_;
                }

                if (setColumns.Contains("PAYERS_telephone_no_"))
                {
                    row["PAYERS_telephone_no_"] = dataItem.PAYERS_telephone_no_;
                }

                if (setColumns.Contains("PAYERS_TIN_"))
                {
                    row["PAYERS_TIN_"] = dataItem.PAYERS_TIN_;
                }

                if (setColumns.Contains("PAYERS_Name1_"))
                {
                    row["PAYERS_Name1_"] = dataItem.PAYERS_Name1_;
                }

                if (setColumns.Contains("PAYERS_Name2_"))
                {
                    row["PAYERS_Name2_"] = dataItem.PAYERS_Name2_;
                }

                if (setColumns.Contains("PAYERS_address1_"))
                {
                    row["PAYERS_address1_"] = dataItem.PAYERS_address1_;
                }

                if (setColumns.Contains("Accelerated_death_benefits_"))
                {
                    if (dataItem.Accelerated_death_benefits_ != null)
                    {
                        // A decimal keeps its scale when formatted, so 100.00 is sent as "100.00",
                        // not "100".
                        row["Accelerated_death_benefits_"] = dataItem.Accelerated_death_benefits_;
                    }
                    else
                    {
                        row["Accelerated_death_benefits_"] = DBNull.Value;
                    }
                }

                if (setColumns.Contains("Type_Payments_"))
                {
                    // The enum is cast to int, and the handler then writes the number as text, so
                    // a member whose value is 2 is sent as "2". Unlike the nullable properties
                    // above, this one has no DBNull branch.
                    row["Type_Payments_"] = (int)dataItem.Type_Payments_;
                }

                if (setColumns.Contains("INSUREDS_Street_address_"))
                {
                    row["INSUREDS_Street_address_"] = dataItem.INSUREDS_Street_address_;
                }

                if (setColumns.Contains("INSUREDS_name_"))
                {
                    row["INSUREDS_name_"] = dataItem.INSUREDS_name_;
                }

                if (setColumns.Contains("INSUREDS_state_"))
                {
                    row["INSUREDS_state_"] = dataItem.INSUREDS_state_;
                }

                if (setColumns.Contains("INSUREDS_country_"))
                {
                    row["INSUREDS_country_"] = dataItem.INSUREDS_country_;
                }

                if (setColumns.Contains("INSUREDS_postal_code_"))
                {
                    row["INSUREDS_postal_code_"] = dataItem.INSUREDS_postal_code_;
                }

                if (setColumns.Contains("INSUREDS_city_"))
                {
                    row["INSUREDS_city_"] = dataItem.INSUREDS_city_;
                }

                if (setColumns.Contains("PAYERS_email_"))
                {
                    row["PAYERS_email_"] = dataItem.PAYERS_email_;
                }

                if (setColumns.Contains("POLICYHOLDERS_name1_"))
                {
                    row["POLICYHOLDERS_name1_"] = dataItem.POLICYHOLDERS_name1_;
                }

                if (setColumns.Contains("POLICYHOLDERS_TIN_"))
                {
                    row["POLICYHOLDERS_TIN_"] = dataItem.POLICYHOLDERS_TIN_;
                }

                if (setColumns.Contains("POLICYHOLDERS_name2_"))
                {
                    row["POLICYHOLDERS_name2_"] = dataItem.POLICYHOLDERS_name2_;
                }

                if (setColumns.Contains("POLICYHOLDERS_address1_"))
                {
                    row["POLICYHOLDERS_address1_"] = dataItem.POLICYHOLDERS_address1_;
                }

                if (setColumns.Contains("POLICYHOLDERS_address2_"))
                {
                    row["POLICYHOLDERS_address2_"] = dataItem.POLICYHOLDERS_address2_;
                }

                if (setColumns.Contains("POLICYHOLDERS_city_"))
                {
                    row["POLICYHOLDERS_city_"] = dataItem.POLICYHOLDERS_city_;
                }

                if (setColumns.Contains("POLICYHOLDERS_state_"))
                {
                    row["POLICYHOLDERS_state_"] = dataItem.POLICYHOLDERS_state_;
                }

                if (setColumns.Contains("POLICYHOLDERS_country_"))
                {
                    row["POLICYHOLDERS_country_"] = dataItem.POLICYHOLDERS_country_;
                }

                if (setColumns.Contains("POLICYHOLDERS_postal_code_"))
                {
                    row["POLICYHOLDERS_postal_code_"] = dataItem.POLICYHOLDERS_postal_code_;
                }

                if (setColumns.Contains("POLICYHOLDERS_email_"))
                {
                    row["POLICYHOLDERS_email_"] = dataItem.POLICYHOLDERS_email_;
                }

                if (setColumns.Contains("POLICYHOLDERS_phone_"))
                {
                    row["POLICYHOLDERS_phone_"] = dataItem.POLICYHOLDERS_phone_;
                }

                if (setColumns.Contains("calendar_year_"))
                {
                    // Written last, although it is read second in FillObjectFromDataRow. Values
                    // are set by column name, so the position of this block does not change column
                    // order, which comes only from the catalog.
                    row["calendar_year_"] = dataItem.calendar_year_;
                }


                table.Rows.Add(row);
            }

            // An empty item list gives a table with columns and no rows, so the statement still
            // runs, against an empty @rows.
            return table;
        }

        private string GetInsertSql()
        {
            var columnNames = GetTableParameterColumnNames("Forms2021", "1099-LTC_tbl");
            var setColumns = new HashSet<string>();
            foreach (var column in columnNames)
            {
                setColumns.Add(column);
            }
            // The names string opens the column list and the values string closes it with ")
            // SELECT ", so joining them yields the whole statement except its FROM.
            var sqlFormattedColumnNames = "INSERT INTO [Forms2021].[1099-LTC] (";
            var sqlFormattedColumnValues = ") SELECT ";
            // Id is always included, so both strings end in ", " before trimming and the later
            // Substring calls never cut into a column name.
            sqlFormattedColumnNames += "[Id], ";
            sqlFormattedColumnValues += "[Id], ";

            if (setColumns.Contains("Account_number_"))
            {
                sqlFormattedColumnNames += "[Account_number_], ";
                sqlFormattedColumnValues += "[Account_number_], ";
            }

            if (setColumns.Contains("Qualified_contract_"))
            {
                sqlFormattedColumnNames += "[Qualified_contract_], ";
                sqlFormattedColumnValues += "[Qualified_contract_], ";
            }

            if (setColumns.Contains("Longterm_care_benefits_"))
            {
                sqlFormattedColumnNames += "[Longterm_care_benefits_], ";
                sqlFormattedColumnValues += "[Longterm_care_benefits_], ";
            }

            if (setColumns.Contains("Chronically_ill_"))
            {
                sqlFormattedColumnNames += "[Chronically_ill_], ";
                sqlFormattedColumnValues += "[Chronically_ill_], ";
            }

            if (setColumns.Contains("Terminally_ill_"))
            {
                sqlFormattedColumnNames += "[Terminally_ill_], ";
                sqlFormattedColumnValues += "[Terminally_ill_], ";
            }

            if (setColumns.Contains("INSUREDS_TIN_"))
            {
                sqlFormattedColumnNames += "[INSUREDS_TIN_], ";
                sqlFormattedColumnValues += "[INSUREDS_TIN_], ";
            }

            if (setColumns.Contains("Date_certified_"))
            {
                sqlFormattedColumnNames += "[Date_certified_], ";
                sqlFormattedColumnValues += "[Date_certified_], ";
            }

            if (setColumns.Contains("VOID_"))
            {
                sqlFormattedColumnNames += "[VOID_], ";
                sqlFormattedColumnValues += "[VOID_], ";
            }

            if (setColumns.Contains("CORRECTED_"))
            {
                sqlFormattedColumnNames += "[CORRECTED_], ";
                sqlFormattedColumnValues += "[CORRECTED_], ";
            }

            if (setColumns.Contains("PAYERS_address2_"))
            {
                sqlFormattedColumnNames += "[PAYERS_address2_], ";
                sqlFormattedColumnValues += "[PAYERS_address2_], ";
            }

            if (setColumns.Contains("PAYERS_city_"))
            {
                sqlFormattedColumnNames += "[PAYERS_city_], ";
                sqlFormattedColumnValues += "[PAYERS_city_], ";
            }

            if (setColumns.Contains("PAYERS_state_"))
            {
                sqlFormattedColumnNames += "[PAYERS_state_], ";
                sqlFormattedColumnValues += "[PAYERS_state_], ";
            }

            if (setColumns.Contains("PAYERS_country_code_"))
            {
                sqlFormattedColumnNames += "[PAYERS_country_code_], ";
                sqlFormattedColumnValues += "[PAYERS_country_code_], ";
            }

            if (setColumns.Contains("PAYERS_postal_code_"))
            {
                sqlFormattedColumnNames += "[PAYERS_postal_code_], ";
                sqlFormattedColumnValues += "[PAYERS_postal_code_], ";
            }

            if (setColumns.Contains("PAYERS_telephone_no_"))
            {
                sqlFormattedColumnNames += "[PAYERS_telephone_no_], ";
                sqlFormattedColumnValues += "[PAYERS_telephone_no_], ";
            }

            if (setColumns.Contains("PAYERS_TIN_"))
            {
                sqlFormattedColumnNames += "[PAYERS_TIN_], ";
                sqlFormattedColumnValues += "[PAYERS_TIN_], ";
            }

            if (setColumns.Contains("PAYERS_Name1_"))
            {
                sqlFormattedColumnNames += "[PAYERS_Name1_], ";
                sqlFormattedColumnValues += "[PAYERS_Name1_], ";
            }

            if (setColumns.Contains("PAYERS_Name2_"))
            {
                sqlFormattedColumnNames += "[PAYERS_Name2_], ";
                sqlFormattedColumnValues += "[PAYERS_Name2_], ";
            }

            if (setColumns.Contains("PAYERS_address1_"))
            {
                sqlFormattedColumnNames += "[PAYERS_address1_], ";
                sqlFormattedColumnValues += "[PAYERS_address1_], ";
            }

            if (setColumns.Contains("Accelerated_death_benefits_"))
            {
                sqlFormattedColumnNames += "[Accelerated_death_benefits_], ";
                sqlFormattedColumnValues += "[Accelerated_death_benefits_], ";
            }

            if (setColumns.Contains("Type_Payments_"))
            {
                sqlFormattedColumnNames += "[Type_Payments_], ";
                sqlFormattedColumnValues += "[Type_Payments_], ";
            }

            if (setColumns.Contains("INSUREDS_Street_address_"))
            {
                sqlFormattedColumnNames += "[INSUREDS_Street_address_], ";
                sqlFormattedColumnValues += "[INSUREDS_Street_address_], ";
            }

            if (setColumns.Contains("INSUREDS_name_"))
            {
                sqlFormattedColumnNames += "[INSUREDS_name_], ";
                sqlFormattedColumnValues += "[INSUREDS_name_], ";
            }

            if (setColumns.Contains("INSUREDS_state_"))
            {
                sqlFormattedColumnNames += "[INSUREDS_state_], ";
                sqlFormattedColumnValues += "[INSUREDS_state_], ";
            }

            if (setColumns.Contains("INSUREDS_country_"))
            {
                sqlFormattedColumnNames += "[INSUREDS_country_], ";
                sqlFormattedColumnValues += "[INSUREDS_country_], ";
            }

            if (setColumns.Contains("INSUREDS_postal_code_"))
            {
                sqlFormattedColumnNames += "[INSUREDS_postal_code_], ";
                sqlFormattedColumnValues += "[INSUREDS_postal_code_], ";
            }

            if (setColumns.Contains("INSUREDS_city_"))
            {
                sqlFormattedColumnNames += "[INSUREDS_city_], ";
                sqlFormattedColumnValues += "[INSUREDS_city_], ";
            }

            if (setColumns.Contains("PAYERS_email_"))
            {
                sqlFormattedColumnNames += "[PAYERS_email_], ";
                sqlFormattedColumnValues += "[PAYERS_email_], ";
            }

            if (setColumns.Contains("POLICYHOLDERS_name1_"))
            {
                sqlFormattedColumnNames += "[POLICYHOLDERS_name1_], ";
                sqlFormattedColumnValues += "[POLICYHOLDERS_name1_], ";
            }

            if (setColumns.Contains("POLICYHOLDERS_TIN_"))
            {
                sqlFormattedColumnNames += "[POLICYHOLDERS_TIN_], ";
                sqlFormattedColumnValues += "[POLICYHOLDERS_TIN_], ";
            }

            if (setColumns.Contains("POLICYHOLDERS_name2_"))
            {
                sqlFormattedColumnNames += "[POLICYHOLDERS_name2_], ";
                sqlFormattedColumnValues += "[POLICYHOLDERS_name2_], ";
            }

            if (setColumns.Contains("POLICYHOLDERS_address1_"))
            {
                sqlFormattedColumnNames += "[POLICYHOLDERS_address1_], ";
                sqlFormattedColumnValues += "[POLICYHOLDERS_address1_], ";
            }

            if (setColumns.Contains("POLICYHOLDERS_address2_"))
            {
                sqlFormattedColumnNames += "[POLICYHOLDERS_address2_], ";
                sqlFormattedColumnValues += "[POLICYHOLDERS_address2_], ";
            }

            if (setColumns.Contains("POLICYHOLDERS_city_"))
            {
                sqlFormattedColumnNames += "[POLICYHOLDERS_city_], ";
                sqlFormattedColumnValues += "[POLICYHOLDERS_city_], ";
            }

            if (setColumns.Contains("POLICYHOLDERS_state_"))
            {
                sqlFormattedColumnNames += "[POLICYHOLDERS_state_], ";
                sqlFormattedColumnValues += "[POLICYHOLDERS_state_], ";
            }

            if (setColumns.Contains("POLICYHOLDERS_country_"))
            {
                sqlFormattedColumnNames += "[POLICYHOLDERS_country_], ";
                sqlFormattedColumnValues += "[POLICYHOLDERS_country_], ";
            }

            if (setColumns.Contains("POLICYHOLDERS_postal_code_"))
            {
                sqlFormattedColumnNames += "[POLICYHOLDERS_postal_code_], ";
                sqlFormattedColumnValues += "[POLICYHOLDERS_postal_code_], ";
            }

            if (setColumns.Contains("POLICYHOLDERS_email_"))
            {
                sqlFormattedColumnNames += "[POLICYHOLDERS_email_], ";
                sqlFormattedColumnValues += "[POLICYHOLDERS_email_], ";
            }

            if (setColumns.Contains("POLICYHOLDERS_phone_"))
            {
                sqlFormattedColumnNames += "[POLICYHOLDERS_phone_], ";
                sqlFormattedColumnValues += "[POLICYHOLDERS_phone_], ";
            }

            if (setColumns.Contains("calendar_year_"))
            {
                sqlFormattedColumnNames += "[calendar_year_], ";
                sqlFormattedColumnValues += "[calendar_year_], ";
            }


            // Example: "([Id], [Account_number_], " loses its last two characters and ends in
            // "[Account_number_]"; the values string is trimmed the same way.
            sqlFormattedColumnNames = sqlFormattedColumnNames.Substring(0, sqlFormattedColumnNames.Length - 2); //remove last comma
            sqlFormattedColumnValues = sqlFormattedColumnValues.Substring(0, sqlFormattedColumnValues.Length - 2); //remove last comma

            // Example when the type holds only Id and Account_number_: INSERT INTO
            // [Forms2021].[1099-LTC] ([Id], [Account_number_]) SELECT [Id], [Account_number_] FROM
            // @rows.
            string sql = sqlFormattedColumnNames + sqlFormattedColumnValues + " FROM @rows";

            return sql;
        }

        private string GetUpdateSql()
        {
            var columnNames = GetTableParameterColumnNames("Forms2021", "1099-LTC_tbl");
            var setColumns = new HashSet<string>();
            foreach (var column in columnNames)
            {
                setColumns.Add(column);
            }
            var setPortion = "UPDATE a SET ";
            // Despite its name, wherePortion holds the FROM clause and the join, and joinPortion
            // holds the ON condition; they are joined in that order after the SET list is trimmed.
            var wherePortion = " FROM [Forms2021].[1099-LTC] a INNER JOIN @rows b ";
            var joinPortion = "ON a.[Id] = b.Id";

            if (setColumns.Contains("Account_number_"))
            {
                setPortion += "a.[Account_number_] = b.[Account_number_], ";
            }
            if (setColumns.Contains("Qualified_contract_"))
            {
                setPortion += "a.[Qualified_contract_] = b.[Qualified_contract_], ";
            }
            if (setColumns.Contains("Longterm_care_benefits_"))
            {
                setPortion += "a.[Longterm_care_benefits_] = b.[Longterm_care_benefits_], ";
            }
            if (setColumns.Contains("Chronically_ill_"))
            {
                setPortion += "a.[Chronically_ill_] = b.[Chronically_ill_], ";
            }
            if (setColumns.Contains("Terminally_ill_"))
            {
                setPortion += "a.[Terminally_ill_] = b.[Terminally_ill_], ";
            }
            if (setColumns.Contains("INSUREDS_TIN_"))
            {
                setPortion += "a.[INSUREDS_TIN_] = b.[INSUREDS_TIN_], ";
            }
            if (setColumns.Contains("Date_certified_"))
            {
                setPortion += "a.[Date_certified_] = b.[Date_certified_], ";
            }
            if (setColumns.Contains("VOID_"))
            {
                setPortion += "a.[VOID_] = b.[VOID_], ";
            }
            if (setColumns.Contains("CORRECTED_"))
            {
                setPortion += "a.[CORRECTED_] = b.[CORRECTED_], ";
            }
            if (setColumns.Contains("PAYERS_address2_"))
            {
                setPortion += "a.[PAYERS_address2_] = b.[PAYERS_address2_], ";
            }
            if (setColumns.Contains("PAYERS_city_"))
            {
                setPortion += "a.[PAYERS_city_] = b.[PAYERS_city_], ";
            }
            if (setColumns.Contains("PAYERS_state_"))
            {
                setPortion += "a.[PAYERS_state_] = b.[PAYERS_state_], ";
            }
            if (setColumns.Contains("PAYERS_country_code_"))
            {
                setPortion += "a.[PAYERS_country_code_] = b.[PAYERS_country_code_], ";
            }
            if (setColumns.Contains("PAYERS_postal_code_"))
            {
                setPortion += "a.[PAYERS_postal_code_] = b.[PAYERS_postal_code_], ";
            }
            if (setColumns.Contains("PAYERS_telephone_no_"))
            {
                setPortion += "a.[PAYERS_telephone_no_] = b.[PAYERS_telephone_no_], ";
            }
            if (setColumns.Contains("PAYERS_TIN_"))
            {
                setPortion += "a.[PAYERS_TIN_] = b.[PAYERS_TIN_], ";
            }
            if (setColumns.Contains("PAYERS_Name1_"))
            {
                setPortion += "a.[PAYERS_Name1_] = b.[PAYERS_Name1_], ";
            }
            if (setColumns.Contains("PAYERS_Name2_"))
            {
                setPortion += "a.[PAYERS_Name2_] = b.[PAYERS_Name2_], ";
            }
            if (setColumns.Contains("PAYERS_address1_"))
            {
                setPortion += "a.[PAYERS_address1_] = b.[PAYERS_address1_], ";
            }
            if (setColumns.Contains("Accelerated_death_benefits_"))
            {
                setPortion += "a.[Accelerated_death_benefits_] = b.[Accelerated_death_benefits_], ";
            }
            if (setColumns.Contains("Type_Payments_"))
            {
                setPortion += "a.[Type_Payments_] = b.[Type_Payments_], ";
            }
            if (setColumns.Contains("INSUREDS_Street_address_"))
            {
                setPortion += "a.[INSUREDS_Street_address_] = b.[INSUREDS_Street_address_], ";
            }
            if (setColumns.Contains("INSUREDS_name_"))
            {
                setPortion += "a.[INSUREDS_name_] = b.[INSUREDS_name_], ";
            }
            if (setColumns.Contains("INSUREDS_state_"))
            {
                setPortion += "a.[INSUREDS_state_] = b.[INSUREDS_state_], ";
            }
            if (setColumns.Contains("INSUREDS_country_"))
            {
                setPortion += "a.[INSUREDS_country_] = b.[INSUREDS_country_], ";
            }
            if (setColumns.Contains("INSUREDS_postal_code_"))
            {
                setPortion += "a.[INSUREDS_postal_code_] = b.[INSUREDS_postal_code_], ";
            }
            if (setColumns.Contains("INSUREDS_city_"))
            {
                setPortion += "a.[INSUREDS_city_] = b.[INSUREDS_city_], ";
            }
            if (setColumns.Contains("PAYERS_email_"))
            {
                setPortion += "a.[PAYERS_email_] = b.[PAYERS_email_], ";
            }
            if (setColumns.Contains("POLICYHOLDERS_name1_"))
            {
                setPortion += "a.[POLICYHOLDERS_name1_] = b.[POLICYHOLDERS_name1_], ";
            }
            if (setColumns.Contains("POLICYHOLDERS_TIN_"))
            {
                setPortion += "a.[POLICYHOLDERS_TIN_] = b.[POLICYHOLDERS_TIN_], ";
            }
            if (setColumns.Contains("POLICYHOLDERS_name2_"))
            {
                setPortion += "a.[POLICYHOLDERS_name2_] = b.[POLICYHOLDERS_name2_], ";
            }
            if (setColumns.Contains("POLICYHOLDERS_address1_"))
            {
                setPortion += "a.[POLICYHOLDERS_address1_] = b.[POLICYHOLDERS_address1_], ";
            }
            if (setColumns.Contains("POLICYHOLDERS_address2_"))
            {
                setPortion += "a.[POLICYHOLDERS_address2_] = b.[POLICYHOLDERS_address2_], ";
            }
            if (setColumns.Contains("POLICYHOLDERS_city_"))
            {
                setPortion += "a.[POLICYHOLDERS_city_] = b.[POLICYHOLDERS_city_], ";
            }
            if (setColumns.Contains("POLICYHOLDERS_state_"))
            {
                setPortion += "a.[POLICYHOLDERS_state_] = b.[POLICYHOLDERS_state_], ";
            }
            if (setColumns.Contains("POLICYHOLDERS_country_"))
            {
                setPortion += "a.[POLICYHOLDERS_country_] = b.[POLICYHOLDERS_country_], ";
            }
            if (setColumns.Contains("POLICYHOLDERS_postal_code_"))
            {
                setPortion += "a.[POLICYHOLDERS_postal_code_] = b.[POLICYHOLDERS_postal_code_], ";
            }
            if (setColumns.Contains("POLICYHOLDERS_email_"))
            {
                setPortion += "a.[POLICYHOLDERS_email_] = b.[POLICYHOLDERS_email_], ";
            }
            if (setColumns.Contains("POLICYHOLDERS_phone_"))
            {
                setPortion += "a.[POLICYHOLDERS_phone_] = b.[POLICYHOLDERS_phone_], ";
            }
            if (setColumns.Contains("calendar_year_"))
            {
                setPortion += "a.[calendar_year_] = b.[calendar_year_], ";
            }


            // Drops the ", " left after the last assignment.
            setPortion = setPortion.Substring(0, setPortion.Length - 2); //remove last comma

            var sql = setPortion + wherePortion + joinPortion;

            return sql;
        }

        private string GetSelectSql()
        {
            var columnNames = GetTableParameterColumnNames("Forms2021", "1099-LTC_tbl");
            var setColumns = new HashSet<string>();
            foreach (var column in columnNames)
            {
                setColumns.Add(column);
            }
            var setPortion = "SELECT a.[Id], ";
            var wherePortion = " FROM [Forms2021].[1099-LTC] a INNER JOIN @rows b ";
            var joinPortion = "ON a.[Id] = b.Id";

            if (setColumns.Contains("Account_number_"))
            {
                setPortion += "a.[Account_number_], ";
            }
            if (setColumns.Contains("Qualified_contract_"))
            {
                setPortion += "a.[Qualified_contract_], ";
            }
            if (setColumns.Contains("Longterm_care_benefits_"))
            {
                setPortion += "a.[Longterm_care_benefits_], ";
            }
            if (setColumns.Contains("Chronically_ill_"))
            {
                setPortion += "a.[Chronically_ill_], ";
            }
            if (setColumns.Contains("Terminally_ill_"))
            {
                setPortion += "a.[Terminally_ill_], ";
            }
            if (setColumns.Contains("INSUREDS_TIN_"))
            {
                setPortion += "a.[INSUREDS_TIN_], ";
            }
            if (setColumns.Contains("Date_certified_"))
            {
                setPortion += "a.[Date_certified_], ";
            }
            if (setColumns.Contains("VOID_"))
            {
                setPortion += "a.[VOID_], ";
            }
            if (setColumns.Contains("CORRECTED_"))
            {
                setPortion += "a.[CORRECTED_], ";
            }
            if (setColumns.Contains("PAYERS_address2_"))
            {
                setPortion += "a.[PAYERS_address2_], ";
            }
            if (setColumns.Contains("PAYERS_city_"))
            {
                setPortion += "a.[PAYERS_city_], ";
            }
            if (setColumns.Contains("PAYERS_state_"))
            {
                setPortion += "a.[PAYERS_state_], ";
            }
            if (setColumns.Contains("PAYERS_country_code_"))
            {
                setPortion += "a.[PAYERS_country_code_], ";
            }
            if (setColumns.Contains("PAYERS_postal_code_"))
            {
                setPortion += "a.[PAYERS_postal_code_], ";
            }
            if (setColumns.Contains("PAYERS_telephone_no_"))
            {
                setPortion += "a.[PAYERS_telephone_no_], ";
            }
            if (setColumns.Contains("PAYERS_TIN_"))
            {
                setPortion += "a.[PAYERS_TIN_], ";
            }
            if (setColumns.Contains("PAYERS_Name1_"))
            {
                setPortion += "a.[PAYERS_Name1_], ";
            }
            if (setColumns.Contains("PAYERS_Name2_"))
            {
                setPortion += "a.[PAYERS_Name2_], ";
            }
            if (setColumns.Contains("PAYERS_address1_"))
            {
                setPortion += "a.[PAYERS_address1_], ";
            }
            if (setColumns.Contains("Accelerated_death_benefits_"))
            {
                setPortion += "a.[Accelerated_death_benefits_], ";
            }
            if (setColumns.Contains("Type_Payments_"))
            {
                setPortion += "a.[Type_Payments_], ";
            }
            if (setColumns.Contains("INSUREDS_Street_address_"))
            {
                setPortion += "a.[INSUREDS_Street_address_], ";
            }
            if (setColumns.Contains("INSUREDS_name_"))
            {
                setPortion += "a.[INSUREDS_name_], ";
            }
            if (setColumns.Contains("INSUREDS_state_"))
            {
                setPortion += "a.[INSUREDS_state_], ";
            }
            if (setColumns.Contains("INSUREDS_country_"))
            {
                setPortion += "a.[INSUREDS_country_], ";
            }
            if (setColumns.Contains("INSUREDS_postal_code_"))
            {
                setPortion += "a.[INSUREDS_postal_code_], ";
            }
            if (setColumns.Contains("INSUREDS_city_"))
            {
                setPortion += "a.[INSUREDS_city_], ";
            }
            if (setColumns.Contains("PAYERS_email_"))
            {
                setPortion += "a.[PAYERS_email_], ";
            }
            if (setColumns.Contains("POLICYHOLDERS_name1_"))
            {
                setPortion += "a.[POLICYHOLDERS_name1_], ";
            }
            if (setColumns.Contains("POLICYHOLDERS_TIN_"))
            {
                setPortion += "a.[POLICYHOLDERS_TIN_], ";
            }
            if (setColumns.Contains("POLICYHOLDERS_name2_"))
            {
                setPortion += "a.[POLICYHOLDERS_name2_], ";
            }
            if (setColumns.Contains("POLICYHOLDERS_address1_"))
            {
                setPortion += "a.[POLICYHOLDERS_address1_], ";
            }
            if (setColumns.Contains("POLICYHOLDERS_address2_"))
            {
                setPortion += "a.[POLICYHOLDERS_address2_], ";
            }
            if (setColumns.Contains("POLICYHOLDERS_city_"))
            {
                setPortion += "a.[POLICYHOLDERS_city_], ";
            }
            if (setColumns.Contains("POLICYHOLDERS_state_"))
            {
                setPortion += "a.[POLICYHOLDERS_state_], ";
            }
            if (setColumns.Contains("POLICYHOLDERS_country_"))
            {
                setPortion += "a.[POLICYHOLDERS_country_], ";
            }
            if (setColumns.Contains("POLICYHOLDERS_postal_code_"))
            {
                setPortion += "a.[POLICYHOLDERS_postal_code_], ";
            }
            if (setColumns.Contains("POLICYHOLDERS_email_"))
            {
                setPortion += "a.[POLICYHOLDERS_email_], ";
            }
            if (setColumns.Contains("POLICYHOLDERS_phone_"))
            {
                setPortion += "a.[POLICYHOLDERS_phone_], ";
            }
            if (setColumns.Contains("calendar_year_"))
            {
                setPortion += "a.[calendar_year_], ";
            }


            // Example when the type holds only Id and VOID_: SELECT a.[Id], a.[VOID_] FROM
            // [Forms2021].[1099-LTC] a INNER JOIN @rows b ON a.[Id] = b.Id.
            setPortion = setPortion.Substring(0, setPortion.Length - 2); //remove last comma

            var sql = setPortion + wherePortion + joinPortion;

            return sql;
        }

        private string GetDeleteSql()
        {
            var setPortion = "DELETE a ";
            // There is no leading space here because "DELETE a " already ends with one.
            var wherePortion = "FROM [Forms2021].[1099-LTC] a INNER JOIN @rows b ";
            var joinPortion = "ON a.[Id] = b.Id";

            var sql = setPortion + wherePortion + joinPortion;

            return sql;
        }

        /// <summary>
        /// Returns the column names of a user-defined table type in column_id order, the order the
        /// structured parameter's columns must follow. Once the static cache holds names, it is
        /// returned for any arguments, and every caller in this class passes the same schema and
        /// type names. This method does not call CheckConnection; with an empty cache and no
        /// connection set, reading _connection.State throws NullReferenceException.
        /// </summary>
        public List<string> GetTableParameterColumnNames(string schemaName, string tableTypeName)
        {
            // Only an empty cache leads to a query. A type with no columns, or a name that matches
            // nothing, leaves the cache empty, so every later call queries again.
            if (_tableColumnNames.Count != 0)
            {
                return _tableColumnNames;
            }

            if (_connection.State == ConnectionState.Closed)
            {
                _connection.Open();
            }

            List<string> columnNames = new List<string>();
            // sys.table_types finds the type, sys.columns lists its columns through
            // type_table_object_id, and sys.schemas limits the match to the named schema. Ordering
            // by c.column_id keeps the order in which the columns were declared.
            var sql = @"SELECT c.name AS ColumnName
                FROM sys.table_types tt
                	INNER JOIN sys.columns c ON c.object_id = tt.type_table_object_id
                	INNER JOIN sys.schemas s ON tt.schema_id=s.schema_id
                WHERE tt.name=@tableTypeName
                	AND s.name=@schemaName
                	ORDER BY tt.name, c.column_id";

            using (var command = new SqlCommand())
            {
                if (_transaction != null)
                {
                    command.Transaction = _transaction;
                }
                command.Connection = _connection;
                command.CommandType = CommandType.Text;
                command.CommandText = sql;

                // The names are bound as parameters rather than spliced into the text; SqlClient
                // accepts parameter names given without a leading @.
                command.Parameters.AddWithValue("tableTypeName", tableTypeName);
                command.Parameters.AddWithValue("schemaName", schemaName);

                using (var dataAdapter = new SqlDataAdapter(command))
                {
                    var ds = new DataSet();
                    dataAdapter.Fill(ds);

                    var dataTable = ds.Tables[0];

                    foreach (DataRow row in dataTable.Rows)
                    {
                        // Each catalog name is copied as a string in the order the query returned
                        // it.
                        columnNames.Add(row["ColumnName"].ToString());
                    }
                }
            }

            // The cache and the return value are the same list object, so a caller that changes
            // the returned list changes what every later call sees.
            _tableColumnNames = columnNames;
            return columnNames;
        }
    }
}
