/*
 * Moves 2021 form 5498 records between IForm5498 objects and the [Forms2021].[5498] table, sending
 * each batch as one table-valued parameter named @rows of server type Forms2021.5498_tbl. Each
 * public operation checks that SetConnection has run, builds its SQL text, packs the objects into
 * a DataTable whose columns come from the table type's definition, and runs one command against
 * @rows. Select also keeps an Id-to-object dictionary so that returned rows are written back into
 * the caller's own objects. The column list is queried once and cached in a static field, so the
 * DataTable, the insert, update and select builders and the row reader all use the same set of
 * fields. Errors raised while a command executes come back as a failed DatabaseOperationResult,
 * while errors in the steps before execution propagate to the caller.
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
    /// Tagged with form type 5498 and year 2021 and marked as a data-operations class. The instance
    /// keeps one connection, transaction and Id lookup at a time, and each SetConnection call
    /// overwrites the previous pair.
    /// </summary>
    [FormType("5498")]
    [FormYear(2021)]
    [DataOperations]
    public class Form5498DatabaseOperations: IDatabaseOperations
    {
        /// <summary>
        /// Column names of the Forms2021.5498_tbl table type, in declared order, shared by every
        /// instance of the class. The list is filled on the first non-empty lookup and this class
        /// never refreshes it afterwards, so a later change to the table type is not picked up by
        /// the running process.
        /// </summary>
        private static List<string> _tableColumnNames = new List<string>();


        /// <summary>
        /// Holds the connection given to SetConnection and stays null until that call, which
        /// CheckConnection turns into an exception.
        /// </summary>
        private SqlConnection _connection;
        /// <summary>
        /// Optional. When it is non-null, every command built in this class is enlisted in it, so
        /// commit and rollback stay with whoever owns the transaction.
        /// </summary>
        private SqlTransaction _transaction;
        private Func<string, string> _encrypt;
        private Func<string, string> _decrypt;

        /// <summary>
        /// Maps each input object's Id to the object itself, so rows returned by a SELECT are
        /// written into the same instances the caller passed. Select, Update and Delete rebuild it;
        /// Insert leaves the previous contents in place.
        /// </summary>
        private Dictionary<long, IForm5498> _IdDataObjectDict = new Dictionary<long, IForm5498>();
        private Dictionary<Guid, IForm5498> _ObjectIdDataObjectDict = new Dictionary<Guid, IForm5498>();
        private delegate void SetSqlParameters(SqlParameterCollection parameters, IForm5498 data);


        /// <summary>
        /// Stores the caller's two string transforms on the instance, replacing any pair set
        /// earlier. Null values are stored as given.
        /// </summary>
        public void SetEncryptionMethods(Func<string, string> encrypt, Func<string, string> decrypt)
        {
            _encrypt = encrypt;
            _decrypt = decrypt;
        }

        /// <summary>
        /// Copies the connection and transaction references out of the wrapper at call time. A null
        /// Transaction is allowed and means that commands run without one.
        /// </summary>
        public void SetConnection(IDatabaseConnection connection)
        {
            _connection = connection.Connection;
            _transaction = connection.Transaction;
            
        }

        public DatabaseOperationResult Select(List<Object> dataItems)
        {
            CheckConnection();
            var sql = GetSelectSql();
            // Duplicate Ids make ToDictionary throw here, before any SQL runs and outside any try,
            // so the caller gets an exception instead of a failed result. ChangeListType is called
            // twice but returns the same object references each time, so the dictionary entries
            // and the objects sent are the same instances.
            FillDictionary(ChangeListType(dataItems));
            return ExecuteData(ChangeListType(dataItems), sql);
        }


        /// <summary>
        /// Adds one table row per object, taking Id and every table-type column from the object. No
        /// dictionary is built because nothing is read back. An Id that the table refuses shows up
        /// only as a failed result from ExecuteSql.
        /// </summary>
        public DatabaseOperationResult Insert(List<Object> dataItems)
        {
            CheckConnection();
            var sql = GetInsertSql();
            return ExecuteSql(ChangeListType(dataItems), sql);

        }

        /// <summary>
        /// Overwrites every table-type column except Id on the rows whose Id matches an object.
        /// Objects with no matching row change nothing. ExecuteSql never reads the dictionary, so
        /// filling it here only has the effect of throwing on a repeated Id before any SQL runs.
        /// </summary>
        public DatabaseOperationResult Update(List<Object> dataItems)
        {
            CheckConnection();
            var sql = GetUpdateSql();
            FillDictionary(ChangeListType(dataItems));
            return ExecuteSql(ChangeListType(dataItems), sql);

        }

        public DatabaseOperationResult Delete(List<Object> dataItems)
        {
            CheckConnection();
            var sql = GetDeleteSql();
            FillDictionary(ChangeListType(dataItems));
            return ExecuteSql(ChangeListType(dataItems),  sql);
        }

        /// <summary>
        /// Keeps only the items whose runtime type implements IForm5498 and casts them, dropping
        /// everything else without error. For example, a list holding one IForm5498 and one string
        /// yields a one-item list. Items must be non-null, because GetType is called on each one.
        /// </summary>
        private List<IForm5498> ChangeListType(List<Object> objects)
        {
            var interfaceType = typeof(IForm5498);
            var items =
                objects.Where(q => interfaceType.IsAssignableFrom(q.GetType())).Select(q => (IForm5498) q).ToList();
            return items;
        }

        /// <summary>
        /// Applies the same filter as ChangeListType but returns the items still typed as object,
        /// so a caller can pick out the items of a mixed list that this class would act on.
        /// </summary>
        public List<Object> ExtractOperableItems(List<Object> objects)
        {
            var interfaceType = typeof(IForm5498);
            var items =
                objects.Where(q => interfaceType.IsAssignableFrom(q.GetType())).ToList();
            return items;
        }

        /// <summary>
        /// Guards the public operations. It checks only that a connection exists, not its state,
        /// because each execute path opens a closed connection itself.
        /// </summary>
        private void CheckConnection()
        {
            if (_connection == null)
            {
                throw new Exception("SetConnection must be called before other methods");
            }
        }

        /// <summary>
        /// Clears only the Id dictionary. FillDictionary then assigns a new dictionary, so the
        /// clear matters only when ToDictionary throws and the old instance stays in place, now
        /// empty.
        /// </summary>
        private void ClearDictionaries()
        {
            _IdDataObjectDict.Clear();
        }

        /// <summary>
        /// Rebuilds the Id lookup from the current batch so that results are matched only against
        /// this call's objects. ToDictionary throws ArgumentException on a repeated Id; in that
        /// case the field keeps the old dictionary, already emptied.
        /// </summary>
        private void FillDictionary(List<IForm5498> dataItems)
        {
            ClearDictionaries();
            _IdDataObjectDict = dataItems.ToDictionary(x => x.Id, x => x);
        }

        private DatabaseOperationResult ExecuteData(List<IForm5498> dataItems, string sql)
        {
            // Only a Closed connection is opened here. A connection the caller opened is reused,
            // and this method never closes it, so the connection stays open for later calls.
            if (_connection.State == ConnectionState.Closed)
            {
                _connection.Open();
            }

            using (var command = new SqlCommand())
            {
                // The command must carry the pending local transaction, because SqlClient refuses
                // to run a command on a connection that has one unless the command is enlisted in
                // it.
                if (_transaction != null)
                {
                    command.Transaction = _transaction;
                }

                command.Connection = _connection;
                // Plain text, not a stored procedure: the statement comes from one of the SQL
                // builders below.
                command.CommandType = CommandType.Text;
                command.CommandText = sql;
                // The DataTable's column order follows the table type's column_id order, which is
                // how SQL Server lines the structured parameter up with Forms2021.5498_tbl, by
                // position.
                DataTable dataInput = GetDataIntoTableValue(dataItems);

                {
                    // The name @rows must match the one used in every SQL builder, and TypeName
                    // must name the same table type whose columns GetTableParameterColumnNames
                    // reads.
                    SqlParameter dataParameter = new SqlParameter("@rows", SqlDbType.Structured);
                    dataParameter.Value = dataInput;
                    dataParameter.TypeName = "Forms2021.5498_tbl";
                    command.Parameters.Add(dataParameter);
                }

                try
                {
                    using (SqlDataAdapter dataAdapter = new SqlDataAdapter(command))
                    {
                        DataSet set = new DataSet();
                        // Fill runs the SELECT. Because of the inner join with @rows, each
                        // returned Id comes from the batch, so the lookup below finds an object
                        // whenever the batch and the dictionary match.
                        dataAdapter.Fill(set);
                        // The SELECT returns exactly one result set, so the first table holds
                        // every matched row.
                        DataTable dataTable = set.Tables[0];
                        foreach (DataRow row in dataTable.Rows)
                        {
                            // A missing match throws into the catch below and turns the whole call
                            // into a failed result, even if earlier rows were already mapped.
                            IForm5498 dataObject = FindDataObjectUsingDataRow(row);
                            if (dataObject == null)
                            {
                                throw new Exception("Value not found when mapping results");
                            }

                            FillObjectFromDataRow(row, dataObject);
                        }
                    }

                    // The error argument is null on success; callers tell the two outcomes apart
                    // by the boolean flag.
                    return new DatabaseOperationResult(true, null);
                }
                catch (Exception e)
                {
                    // The SQL text goes back with the error so the failing statement can be
                    // inspected. The exception is not rethrown.
                    return new DatabaseOperationResult(false, e, sql);
                }
            }
        }

        /// <summary>
        /// Reads Id as a long, so the column must come back as bigint; any other type throws
        /// InvalidCastException. Returns null when the Id was not part of the current call's batch.
        /// </summary>
        private IForm5498 FindDataObjectUsingDataRow(DataRow row)
        {
            var Id = (long) row["Id"];
            if (_IdDataObjectDict.ContainsKey(Id))
            {
                return _IdDataObjectDict[Id];
            }

            return null;
        }
        
        /// <summary>
        /// Copies each column the table type declares from the result row into the object, using
        /// DataRow.Field for the conversion. The SELECT list is built from the same names, so every
        /// name checked here is present in the row. For nullable and reference types, Field returns
        /// null when the stored value is DBNull.
        /// </summary>
        private void FillObjectFromDataRow(DataRow row, IForm5498 dataObject)
        {
            // The list is cached after its first successful load, so calling this once per row
            // costs only the HashSet build, not a catalog query.
            List<string> columnNames = GetTableParameterColumnNames("Forms2021", "5498_tbl");
            HashSet<string> names = new HashSet<string>();
            foreach (string c in columnNames)
            {
                names.Add(c);
            }
            // Copied without a names check because the SELECT always returns a.[Id]. The value
            // equals the object's existing Id, since the match was made on it.
            dataObject.Id = (long) row["Id"];

            if (names.Contains("VOID_"))
            {
                // Bit columns come back as bool, so the nullable bool conversion needs no parsing.
                dataObject.VOID_=  row.Field<bool?>("VOID_");
            }

            if (names.Contains("CORRECTED_"))
            {
                dataObject.CORRECTED_=  row.Field<bool?>("CORRECTED_");
            }

            if (names.Contains("Type_of_account_"))
            {
                // Unlike the fields around it, the target here is a non-nullable enum, so a NULL
                // in this column throws. The stored integer is unboxed straight to the enum, which
                // needs the column type to match the enum's underlying type.
                dataObject.Type_of_account_=  row.Field<e_5498Type_of_account_>("Type_of_account_");
            }

            if (names.Contains("RMD_for_2019_"))
            {
                dataObject.RMD_for_2019_=  row.Field<bool?>("RMD_for_2019_");
            }

            if (names.Contains("IRA_contributions_"))
            {
                // Money amounts come back from the server as decimal values, so the invariant-text
                // formatting used when sending plays no part on the way back.
                dataObject.IRA_contributions_=  row.Field<decimal?>("IRA_contributions_");
            }

            if (names.Contains("Rollover_contributions_"))
            {
                dataObject.Rollover_contributions_=  row.Field<decimal?>("Rollover_contributions_");
            }

            if (names.Contains("FMV_of_account_"))
            {
                dataObject.FMV_of_account_=  row.Field<decimal?>("FMV_of_account_");
            }

            if (names.Contains("Life_insurance_cost_"))
            {
                dataObject.Life_insurance_cost_=  row.Field<decimal?>("Life_insurance_cost_");
            }

            if (names.Contains("Roth_IRA_conversion_amt_"))
            {
                dataObject.Roth_IRA_conversion_amt_=  row.Field<decimal?>("Roth_IRA_conversion_amt_");
            }

            if (names.Contains("Recharacterized_contrib_"))
            {
                dataObject.Recharacterized_contrib_=  row.Field<decimal?>("Recharacterized_contrib_");
            }

            if (names.Contains("SEP_contributions_"))
            {
                dataObject.SEP_contributions_=  row.Field<decimal?>("SEP_contributions_");
            }

            if (names.Contains("SIMPLE_contributions_"))
            {
                dataObject.SIMPLE_contributions_=  row.Field<decimal?>("SIMPLE_contributions_");
            }

            if (names.Contains("RMD_amount_"))
            {
                dataObject.RMD_amount_=  row.Field<decimal?>("RMD_amount_");
            }

            if (names.Contains("Roth_IRA_contributions_"))
            {
                dataObject.Roth_IRA_contributions_=  row.Field<decimal?>("Roth_IRA_contributions_");
            }

            if (names.Contains("RMD_date_"))
            {
                // A date arrives as DateTime, so reading it back involves no culture-based
                // parsing.
                dataObject.RMD_date_=  row.Field<DateTime?>("RMD_date_");
            }

            if (names.Contains("Late_contrib_"))
            {
                dataObject.Late_contrib_=  row.Field<decimal?>("Late_contrib_");
            }

            if (names.Contains("Repayments_"))
            {
                dataObject.Repayments_=  row.Field<decimal?>("Repayments_");
            }

            if (names.Contains("FMV_specified_assets_"))
            {
                dataObject.FMV_specified_assets_=  row.Field<decimal?>("FMV_specified_assets_");
            }

            if (names.Contains("Late_Contrib_Year_"))
            {
                // Read as Int32?, so the column must be int; a smallint or bigint column would
                // fail the cast.
                dataObject.Late_Contrib_Year_=  row.Field<Int32?>("Late_Contrib_Year_");
            }

            if (names.Contains("Late_Contrib_Code_"))
            {
                // String columns are copied as they are, and a NULL becomes a null string.
                dataObject.Late_Contrib_Code_=  row.Field<string>("Late_Contrib_Code_");
            }

            if (names.Contains("Repayment_Code_"))
            {
                dataObject.Repayment_Code_=  row.Field<string>("Repayment_Code_");
            }

            if (names.Contains("specified_asset_codes_"))
            {
                dataObject.specified_asset_codes_=  row.Field<string>("specified_asset_codes_");
            }

            if (names.Contains("TRUSTEES_name1_"))
            {
                dataObject.TRUSTEES_name1_=  row.Field<string>("TRUSTEES_name1_");
            }

            if (names.Contains("TRUSTEES_city_"))
            {
                dataObject.TRUSTEES_city_=  row.Field<string>("TRUSTEES_city_");
            }

            if (names.Contains("TRUSTEES_state_"))
            {
                dataObject.TRUSTEES_state_=  row.Field<string>("TRUSTEES_state_");
            }

            if (names.Contains("TRUSTEES_country_"))
            {
                dataObject.TRUSTEES_country_=  row.Field<string>("TRUSTEES_country_");
            }

            if (names.Contains("TRUSTEES_postal_code_"))
            {
                dataObject.TRUSTEES_postal_code_=  row.Field<string>("TRUSTEES_postal_code_");
            }

            if (names.Contains("TRUSTEES_telephone_number_"))
            {
                dataObject.TRUSTEES_telephone_number_=  row.Field<string>("TRUSTEES_telephone_number_");
            }

            if (names.Contains("TRUSTEES_TIN_"))
            {
                // Copied as stored; nothing between the row and the property changes the text.
                dataObject.TRUSTEES_TIN_=  row.Field<string>("TRUSTEES_TIN_");
            }

            if (names.Contains("PARTICIPANTS_TIN_"))
            {
                dataObject.PARTICIPANTS_TIN_=  row.Field<string>("PARTICIPANTS_TIN_");
            }

            if (names.Contains("PARTICIPANTS_name1_"))
            {
                dataObject.PARTICIPANTS_name1_=  row.Field<string>("PARTICIPANTS_name1_");
            }

            if (names.Contains("PARTICIPANTS_name2_"))
            {
                dataObject.PARTICIPANTS_name2_=  row.Field<string>("PARTICIPANTS_name2_");
            }

            if (names.Contains("PARTICIPANTS_address1_"))
            {
                dataObject.PARTICIPANTS_address1_=  row.Field<string>("PARTICIPANTS_address1_");
            }

            if (names.Contains("PARTICIPANTS_address2_"))
            {
                dataObject.PARTICIPANTS_address2_=  row.Field<string>("PARTICIPANTS_address2_");
            }

            if (names.Contains("PARTICIPANTS_city_"))
            {
                dataObject.PARTICIPANTS_city_=  row.Field<string>("PARTICIPANTS_city_");
            }

            if (names.Contains("PARTICIPANTS_state_"))
            {
                dataObject.PARTICIPANTS_state_=  row.Field<string>("PARTICIPANTS_state_");
            }

            if (names.Contains("PARTICIPANTS_country_"))
            {
                dataObject.PARTICIPANTS_country_=  row.Field<string>("PARTICIPANTS_country_");
            }

            if (names.Contains("PARTICIPANTS_ZIP_"))
            {
                dataObject.PARTICIPANTS_ZIP_=  row.Field<string>("PARTICIPANTS_ZIP_");
            }

            if (names.Contains("Account_number_"))
            {
                dataObject.Account_number_=  row.Field<string>("Account_number_");
            }

            if (names.Contains("TRUSTEES_email_"))
            {
                dataObject.TRUSTEES_email_=  row.Field<string>("TRUSTEES_email_");
            }

            if (names.Contains("PARTICIPANTS_email_"))
            {
                dataObject.PARTICIPANTS_email_=  row.Field<string>("PARTICIPANTS_email_");
            }

            if (names.Contains("PARTICIPANTS_phone_"))
            {
                dataObject.PARTICIPANTS_phone_=  row.Field<string>("PARTICIPANTS_phone_");
            }

            if (names.Contains("TRUSTEES_street_address2_"))
            {
                dataObject.TRUSTEES_street_address2_=  row.Field<string>("TRUSTEES_street_address2_");
            }

            if (names.Contains("TRUSTEES_street_address1_"))
            {
                // The last column in this list. A column added to the table type also needs a
                // block here, or its value is never read back even though the SELECT returns it.
                dataObject.TRUSTEES_street_address1_=  row.Field<string>("TRUSTEES_street_address1_");
            }

        }


        private DatabaseOperationResult ExecuteSql(List<IForm5498> dataItems, string sql )
        {
            // Opens only a Closed connection and never closes it, as in ExecuteData.
            if (_connection.State == ConnectionState.Closed)
            {
                _connection.Open();
            }

            using (var command = new SqlCommand())
            {
                if (_transaction != null)
                {
                    command.Transaction = _transaction;
                }
                command.Connection = _connection;
                command.CommandType = CommandType.Text;
                command.CommandText = sql;


                // Built outside the try, as in ExecuteData, so a value the DataTable cannot hold,
                // or a table type without an Id column, throws to the caller instead of returning
                // a failed result.
                DataTable dataInput = GetDataIntoTableValue(dataItems);


                {
                    // The parameter name and the type name must agree with the SQL builders and
                    // the column lookup, exactly as in ExecuteData.
                    SqlParameter dataParameter = new SqlParameter("@rows", SqlDbType.Structured);
                    dataParameter.Value = dataInput;
                    dataParameter.TypeName = "Forms2021.5498_tbl";
                    command.Parameters.Add(dataParameter);
                }



                try
                {
                    // One statement handles the whole batch, so on the server the rows of one call
                    // succeed or fail together as a single statement.
                    command.ExecuteNonQuery();
                    return new DatabaseOperationResult(true, null);
                }
                catch (Exception e)
                {
                    // The failed result carries the statement text so the caller can see which SQL
                    // failed. The exception is not rethrown.
                    return new DatabaseOperationResult(false, e, sql);
                }
            }
        }

        private DataTable GetDataIntoTableValue(List<IForm5498> dataItems)
        {
            var dataInput = new DataTable();
            // The columns hold text: amounts and dates are written in the invariant culture, which the server reads.
            dataInput.ColumnChanging += (sender, e) => e.ProposedValue = (e.ProposedValue as IFormattable)?.ToString(null, System.Globalization.CultureInfo.InvariantCulture) ?? e.ProposedValue;

            // The same cached list drives the SQL builders, so a column added here is also named
            // in the statements.
            List<string> columnNames = GetTableParameterColumnNames("Forms2021", "5498_tbl");
            HashSet<string> names = new HashSet<string>();
            foreach (string c in columnNames)
            {
                // Columns.Add with only a name creates a string column, which is why values are
                // turned into invariant text by the handler above before they are stored.
                dataInput.Columns.Add(c);
                names.Add(c);
            }

            // Each object gets its own row. Unlike FillDictionary, this loop does not check for
            // duplicate Ids.
            foreach (var data in dataItems)
            {
                var row = dataInput.NewRow();
                // Written without a names check, so the table type must contain an Id column or
                // this indexer throws. A long such as 42 passes through the ColumnChanging handler
                // and is stored as the text "42".
                row["Id"] = data.Id;

                if (names.Contains("VOID_"))
                {
                    // Nullable value properties are written as DBNull when empty, so the table
                    // type receives SQL NULL for them.
                    if (data.VOID_ == null)
                    {
                        row["VOID_"] = DBNull.Value;
                    }
                    else
                    {
                        row["VOID_"] =  data.VOID_;
                    }

                }

                if (names.Contains("CORRECTED_"))
                {
                    if (data.CORRECTED_ == null)
                    {
                        row["CORRECTED_"] = DBNull.Value;
                    }
                    else
                    {
                        row["CORRECTED_"] =  data.CORRECTED_;
                    }

                }

                if (names.Contains("Type_of_account_"))
                {
                        // Has no null check. The enum is cast to its integer value, which the
                        // handler then stores as text: an enum member whose value is 2 is stored
                        // as "2".
                        row["Type_of_account_"] =  (int) data.Type_of_account_;
                }

                if (names.Contains("RMD_for_2019_"))
                {
                    if (data.RMD_for_2019_ == null)
                    {
                        row["RMD_for_2019_"] = DBNull.Value;
                    }
                    else
                    {
                        row["RMD_for_2019_"] =  data.RMD_for_2019_;
                    }

                }

                if (names.Contains("IRA_contributions_"))
                {
                    if (data.IRA_contributions_ == null)
                    {
                        row["IRA_contributions_"] = DBNull.Value;
                    }
                    else
                    {
                        // A decimal such as 1234.50m passes through the handler and is stored as
                        // "1234.50" whatever the thread culture, where a comma-decimal culture's
                        // own formatting would give "1234,50".
                        row["IRA_contributions_"] =  data.IRA_contributions_;
                    }

                }

                if (names.Contains("Rollover_contributions_"))
                {
                    if (data.Rollover_contributions_ == null)
                    {
                        row["Rollover_contributions_"] = DBNull.Value;
                    }
                    else
                    {
                        row["Rollover_contributions_"] =  data.Rollover_contributions_;
                    }

                }

                if (names.Contains("FMV_of_account_"))
                {
                    if (data.FMV_of_account_ == null)
                    {
                        row["FMV_of_account_"] = DBNull.Value;
                    }
                    else
                    {
                        row["FMV_of_account_"] =  data.FMV_of_account_;
                    }

                }

                if (names.Contains("Life_insurance_cost_"))
                {
                    if (data.Life_insurance_cost_ == null)
                    {
                        row["Life_insurance_cost_"] = DBNull.Value;
                    }
                    else
                    {
                        row["Life_insurance_cost_"] =  data.Life_insurance_cost_;
                    }

                }

                if (names.Contains("Roth_IRA_conversion_amt_"))
                {
                    if (data.Roth_IRA_conversion_amt_ == null)
                    {
                        row["Roth_IRA_conversion_amt_"] = DBNull.Value;
                    }
                    else
                    {
                        row["Roth_IRA_conversion_amt_"] =  data.Roth_IRA_conversion_amt_;
                    }

                }

                if (names.Contains("Recharacterized_contrib_"))
                {
                    if (data.Recharacterized_contrib_ == null)
                    {
                        row["Recharacterized_contrib_"] = DBNull.Value;
                    }
                    else
                    {
                        row["Recharacterized_contrib_"] =  data.Recharacterized_contrib_;
                    }

                }

                if (names.Contains("SEP_contributions_"))
                {
                    if (data.SEP_contributions_ == null)
                    {
                        row["SEP_contributions_"] = DBNull.Value;
                    }
                    else
                    {
                        row["SEP_contributions_"] =  data.SEP_contributions_;
                    }

                }

                if (names.Contains("SIMPLE_contributions_"))
                {
                    if (data.SIMPLE_contributions_ == null)
                    {
                        row["SIMPLE_contributions_"] = DBNull.Value;
                    }
                    else
                    {
                        row["SIMPLE_contributions_"] =  data.SIMPLE_contributions_;
                    }

                }

                if (names.Contains("RMD_amount_"))
                {
                    if (data.RMD_amount_ == null)
                    {
                        row["RMD_amount_"] = DBNull.Value;
                    }
                    else
                    {
                        row["RMD_amount_"] =  data.RMD_amount_;
                    }

                }

                if (names.Contains("Roth_IRA_contributions_"))
                {
                    if (data.Roth_IRA_contributions_ == null)
                    {
                        row["Roth_IRA_contributions_"] = DBNull.Value;
                    }
                    else
                    {
                        row["Roth_IRA_contributions_"] =  data.Roth_IRA_contributions_;
                    }

                }

                if (names.Contains("RMD_date_"))
                {
                    if (data.RMD_date_ == null)
                    {
                        row["RMD_date_"] = DBNull.Value;
                    }
                    else
                    {
                        // A DateTime is formatted with the invariant general pattern: two-digit
                        // month, then day, then four-digit year, followed by 24-hour time with
                        // seconds.
                        row["RMD_date_"] =  data.RMD_date_;
                    }

                }

                if (names.Contains("Late_contrib_"))
                {
                    if (data.Late_contrib_ == null)
                    {
                        row["Late_contrib_"] = DBNull.Value;
                    }
                    else
                    {
                        row["Late_contrib_"] =  data.Late_contrib_;
                    }

                }

                if (names.Contains("Repayments_"))
                {
                    if (data.Repayments_ == null)
                    {
                        row["Repayments_"] = DBNull.Value;
                    }
                    else
                    {
                        row["Repayments_"] =  data.Repayments_;
                    }

                }

                if (names.Contains("FMV_specified_assets_"))
                {
                    if (data.FMV_specified_assets_ == null)
                    {
                        row["FMV_specified_assets_"] = DBNull.Value;
                    }
                    else
                    {
                        row["FMV_specified_assets_"] =  data.FMV_specified_assets_;
                    }

                }

                if (names.Contains("Late_Contrib_Year_"))
                {
                    if (data.Late_Contrib_Year_ == null)
                    {
                        row["Late_Contrib_Year_"] = DBNull.Value;
                    }
                    else
                    {
                        // An int year passes through the handler as plain digits, since invariant
                        // formatting adds no group separators.
                        row["Late_Contrib_Year_"] =  data.Late_Contrib_Year_;
                    }

                }

                if (names.Contains("Late_Contrib_Code_"))
                {
                        // Strings are assigned without a null check, unlike the nullable value
                        // fields above. The handler leaves strings as they are because string does
                        // not implement IFormattable.
                        row["Late_Contrib_Code_"] =  data.Late_Contrib_Code_;
                }

                if (names.Contains("Repayment_Code_"))
                {
                        row["Repayment_Code_"] =  data.Repayment_Code_;
                }

                if (names.Contains("specified_asset_codes_"))
                {
                        row["specified_asset_codes_"] =  data.specified_asset_codes_;
                }

                if (names.Contains("TRUSTEES_name1_"))
                {
                        row["TRUSTEES_name1_"] =  data.TRUSTEES_name1_;
                }

                if (names.Contains("TRUSTEES_city_"))
                {
                        row["TRUSTEES_city_"] =  data.TRUSTEES_city_;
                }

                if (names.Contains("TRUSTEES_state_"))
                {
                        row["TRUSTEES_state_"] =  data.TRUSTEES_state_;
                }

                if (names.Contains("TRUSTEES_country_"))
                {
                        row["TRUSTEES_country_"] =  data.TRUSTEES_country_;
                }

                if (names.Contains("TRUSTEES_postal_code_"))
                {
                        row["TRUSTEES_postal_code_"] =  data.TRUSTEES_postal_code_;
                }

                if (names.Contains("TRUSTEES_telephone_number_"))
                {
                        row["TRUSTEES_telephone_number_"] =  data.TRUSTEES_telephone_number_;
                }

                if (names.Contains("TRUSTEES_TIN_"))
                {
                        // Written as the object holds it, so the table type receives exactly the
                        // text that is in the property.
                        row["TRUSTEES_TIN_"] =  data.TRUSTEES_TIN_;
                }

                if (names.Contains("PARTICIPANTS_TIN_"))
                {
                        row["PARTICIPANTS_TIN_"] =  data.PARTICIPANTS_TIN_;
                }

                if (names.Contains("PARTICIPANTS_name1_"))
                {
                        row["PARTICIPANTS_name1_"] =  data.PARTICIPANTS_name1_;
                }

                if (names.Contains("PARTICIPANTS_name2_"))
                {
                        row["PARTICIPANTS_name2_"] =  data.PARTICIPANTS_name2_;
                }

                if (names.Contains("PARTICIPANTS_address1_"))
                {
                        row["PARTICIPANTS_address1_"] =  data.PARTICIPANTS_address1_;
                }

                if (names.Contains("PARTICIPANTS_address2_"))
                {
                        row["PARTICIPANTS_address2_"] =  data.PARTICIPANTS_address2_;
                }

                if (names.Contains("PARTICIPANTS_city_"))
                {
                        row["PARTICIPANTS_city_"] =  data.PARTICIPANTS_city_;
                }

                if (names.Contains("PARTICIPANTS_state_"))
                {
                        row["PARTICIPANTS_state_"] =  data.PARTICIPANTS_state_;
                }

                if (names.Contains("PARTICIPANTS_country_"))
                {
                        row["PARTICIPANTS_country_"] =  data.PARTICIPANTS_country_;
                }

                if (names.Contains("PARTICIPANTS_ZIP_"))
                {
                        row["PARTICIPANTS_ZIP_"] =  data.PARTICIPANTS_ZIP_;
                }

                if (names.Contains("Account_number_"))
                {
                        row["Account_number_"] =  data.Account_number_;
                }

                if (names.Contains("TRUSTEES_email_"))
                {
                        row["TRUSTEES_email_"] =  data.TRUSTEES_email_;
                }

                if (names.Contains("PARTICIPANTS_email_"))
                {
                        row["PARTICIPANTS_email_"] =  data.PARTICIPANTS_email_;
                }

                if (names.Contains("PARTICIPANTS_phone_"))
                {
                        row["PARTICIPANTS_phone_"] =  data.PARTICIPANTS_phone_;
                }

                if (names.Contains("TRUSTEES_street_address2_"))
                {
                        row["TRUSTEES_street_address2_"] =  data.TRUSTEES_street_address2_;
                }

                if (names.Contains("TRUSTEES_street_address1_"))
                {
                        // The last column in this list. A new table-type column also needs a block
                        // here, or its value is sent empty in every row.
                        row["TRUSTEES_street_address1_"] =  data.TRUSTEES_street_address1_;
                }


                // Rows keep list order, but every statement matches on Id, so the order has no
                // effect on the outcome.
                dataInput.Rows.Add(row);
            }

            return dataInput;

        }



        private string GetInsertSql()
        {
            var columnNames = GetTableParameterColumnNames("Forms2021", "5498_tbl");
            HashSet<string> names = new HashSet<string>();
            foreach (string c in columnNames)
            {
                names.Add(c);
            }
            // The column list and the select list grow side by side so that their positions stay
            // paired; adding a name to only one of them would shift values into the wrong table
            // columns.
            var beginSql = "INSERT INTO [Forms2021].[5498] (";
            var endSql = ") SELECT ";
            // Added without a names check, so Id is always first in both lists, in line with the
            // unconditional Id write in GetDataIntoTableValue.
            beginSql += "[Id], ";
            endSql += "[Id], ";

            if (names.Contains("VOID_"))
            {
                beginSql += "[VOID_], ";
                endSql += "[VOID_], ";
            }

            if (names.Contains("CORRECTED_"))
            {
                beginSql += "[CORRECTED_], ";
                endSql += "[CORRECTED_], ";
            }

            if (names.Contains("Type_of_account_"))
            {
                beginSql += "[Type_of_account_], ";
                endSql += "[Type_of_account_], ";
            }

            if (names.Contains("RMD_for_2019_"))
            {
                beginSql += "[RMD_for_2019_], ";
                endSql += "[RMD_for_2019_], ";
            }

            if (names.Contains("IRA_contributions_"))
            {
                beginSql += "[IRA_contributions_], ";
                endSql += "[IRA_contributions_], ";
            }

            if (names.Contains("Rollover_contributions_"))
            {
                beginSql += "[Rollover_contributions_], ";
                endSql += "[Rollover_contributions_], ";
            }

            if (names.Contains("FMV_of_account_"))
            {
                beginSql += "[FMV_of_account_], ";
                endSql += "[FMV_of_account_], ";
            }

            if (names.Contains("Life_insurance_cost_"))
            {
                beginSql += "[Life_insurance_cost_], ";
                endSql += "[Life_insurance_cost_], ";
            }

            if (names.Contains("Roth_IRA_conversion_amt_"))
            {
                beginSql += "[Roth_IRA_conversion_amt_], ";
                endSql += "[Roth_IRA_conversion_amt_], ";
            }

            if (names.Contains("Recharacterized_contrib_"))
            {
                beginSql += "[Recharacterized_contrib_], ";
                endSql += "[Recharacterized_contrib_], ";
            }

            if (names.Contains("SEP_contributions_"))
            {
                beginSql += "[SEP_contributions_], ";
                endSql += "[SEP_contributions_], ";
            }

            if (names.Contains("SIMPLE_contributions_"))
            {
                beginSql += "[SIMPLE_contributions_], ";
                endSql += "[SIMPLE_contributions_], ";
            }

            if (names.Contains("RMD_amount_"))
            {
                beginSql += "[RMD_amount_], ";
                endSql += "[RMD_amount_], ";
            }

            if (names.Contains("Roth_IRA_contributions_"))
            {
                beginSql += "[Roth_IRA_contributions_], ";
                endSql += "[Roth_IRA_contributions_], ";
            }

            if (names.Contains("RMD_date_"))
            {
                beginSql += "[RMD_date_], ";
                endSql += "[RMD_date_], ";
            }

            if (names.Contains("Late_contrib_"))
            {
                beginSql += "[Late_contrib_], ";
                endSql += "[Late_contrib_], ";
            }

            if (names.Contains("Repayments_"))
            {
                beginSql += "[Repayments_], ";
                endSql += "[Repayments_], ";
            }

            if (names.Contains("FMV_specified_assets_"))
            {
                beginSql += "[FMV_specified_assets_], ";
                endSql += "[FMV_specified_assets_], ";
            }

            if (names.Contains("Late_Contrib_Year_"))
            {
                beginSql += "[Late_Contrib_Year_], ";
                endSql += "[Late_Contrib_Year_], ";
            }

            if (names.Contains("Late_Contrib_Code_"))
            {
                beginSql += "[Late_Contrib_Code_], ";
                endSql += "[Late_Contrib_Code_], ";
            }

            if (names.Contains("Repayment_Code_"))
            {
                beginSql += "[Repayment_Code_], ";
                endSql += "[Repayment_Code_], ";
            }

            if (names.Contains("specified_asset_codes_"))
            {
                beginSql += "[specified_asset_codes_], ";
                endSql += "[specified_asset_codes_], ";
            }

            if (names.Contains("TRUSTEES_name1_"))
            {
                beginSql += "[TRUSTEES_name1_], ";
                endSql += "[TRUSTEES_name1_], ";
            }

            if (names.Contains("TRUSTEES_city_"))
            {
                beginSql += "[TRUSTEES_city_], ";
                endSql += "[TRUSTEES_city_], ";
            }

            if (names.Contains("TRUSTEES_state_"))
            {
                beginSql += "[TRUSTEES_state_], ";
                endSql += "[TRUSTEES_state_], ";
            }

            if (names.Contains("TRUSTEES_country_"))
            {
                beginSql += "[TRUSTEES_country_], ";
                endSql += "[TRUSTEES_country_], ";
            }

            if (names.Contains("TRUSTEES_postal_code_"))
            {
                beginSql += "[TRUSTEES_postal_code_], ";
                endSql += "[TRUSTEES_postal_code_], ";
            }

            if (names.Contains("TRUSTEES_telephone_number_"))
            {
                beginSql += "[TRUSTEES_telephone_number_], ";
                endSql += "[TRUSTEES_telephone_number_], ";
            }

            if (names.Contains("TRUSTEES_TIN_"))
            {
                beginSql += "[TRUSTEES_TIN_], ";
                endSql += "[TRUSTEES_TIN_], ";
            }

            if (names.Contains("PARTICIPANTS_TIN_"))
            {
                beginSql += "[PARTICIPANTS_TIN_], ";
                endSql += "[PARTICIPANTS_TIN_], ";
            }

            if (names.Contains("PARTICIPANTS_name1_"))
            {
                beginSql += "[PARTICIPANTS_name1_], ";
                endSql += "[PARTICIPANTS_name1_], ";
            }

            if (names.Contains("PARTICIPANTS_name2_"))
            {
                beginSql += "[PARTICIPANTS_name2_], ";
                endSql += "[PARTICIPANTS_name2_], ";
            }

            if (names.Contains("PARTICIPANTS_address1_"))
            {
                beginSql += "[PARTICIPANTS_address1_], ";
                endSql += "[PARTICIPANTS_address1_], ";
            }

            if (names.Contains("PARTICIPANTS_address2_"))
            {
                beginSql += "[PARTICIPANTS_address2_], ";
                endSql += "[PARTICIPANTS_address2_], ";
            }

            if (names.Contains("PARTICIPANTS_city_"))
            {
                beginSql += "[PARTICIPANTS_city_], ";
                endSql += "[PARTICIPANTS_city_], ";
            }

            if (names.Contains("PARTICIPANTS_state_"))
            {
                beginSql += "[PARTICIPANTS_state_], ";
                endSql += "[PARTICIPANTS_state_], ";
            }

            if (names.Contains("PARTICIPANTS_country_"))
            {
                beginSql += "[PARTICIPANTS_country_], ";
                endSql += "[PARTICIPANTS_country_], ";
            }

            if (names.Contains("PARTICIPANTS_ZIP_"))
            {
                beginSql += "[PARTICIPANTS_ZIP_], ";
                endSql += "[PARTICIPANTS_ZIP_], ";
            }

            if (names.Contains("Account_number_"))
            {
                beginSql += "[Account_number_], ";
                endSql += "[Account_number_], ";
            }

            if (names.Contains("TRUSTEES_email_"))
            {
                beginSql += "[TRUSTEES_email_], ";
                endSql += "[TRUSTEES_email_], ";
            }

            if (names.Contains("PARTICIPANTS_email_"))
            {
                beginSql += "[PARTICIPANTS_email_], ";
                endSql += "[PARTICIPANTS_email_], ";
            }

            if (names.Contains("PARTICIPANTS_phone_"))
            {
                beginSql += "[PARTICIPANTS_phone_], ";
                endSql += "[PARTICIPANTS_phone_], ";
            }

            if (names.Contains("TRUSTEES_street_address2_"))
            {
                beginSql += "[TRUSTEES_street_address2_], ";
                endSql += "[TRUSTEES_street_address2_], ";
            }

            if (names.Contains("TRUSTEES_street_address1_"))
            {
                beginSql += "[TRUSTEES_street_address1_], ";
                endSql += "[TRUSTEES_street_address1_], ";
            }
            // Each entry ends with ", ", so dropping the last two characters removes only the
            // final separator. Id guarantees that each list has at least one entry.
            beginSql = beginSql.Substring(0, beginSql.Length - 2);
            endSql = endSql.Substring(0, endSql.Length - 2);
            // Both lists now end on a column name, so the join gives ...[VOID_]) SELECT [Id],
            // [VOID_] FROM @rows for the two-column example.
            var overallSql = beginSql + endSql + " FROM @rows";

            return overallSql;
        }

        private string GetUpdateSql()
        {
            var columnNames = GetTableParameterColumnNames("Forms2021", "5498_tbl");
            HashSet<string> names = new HashSet<string>();
            foreach (string c in columnNames)
            {
                names.Add(c);
            }
            // Unlike the insert and select builders, nothing is added before the column blocks, so
            // at least one column besides Id must exist for the final trim to remove a separator
            // and nothing else.
            var beginSql = "UPDATE a SET ";
            var centerSql = " FROM [Forms2021].[5498] a INNER JOIN @rows b ";
            // Id is the join key and is never assigned, so an update cannot change a row's Id.
            var endSql = "ON a.[Id] = b.Id";


            if (names.Contains("VOID_"))
            {
                beginSql += "a.[VOID_] = b.[VOID_], ";
            }

            if (names.Contains("CORRECTED_"))
            {
                beginSql += "a.[CORRECTED_] = b.[CORRECTED_], ";
            }

            if (names.Contains("Type_of_account_"))
            {
                beginSql += "a.[Type_of_account_] = b.[Type_of_account_], ";
            }

            if (names.Contains("RMD_for_2019_"))
            {
                beginSql += "a.[RMD_for_2019_] = b.[RMD_for_2019_], ";
            }

            if (names.Contains("IRA_contributions_"))
            {
                beginSql += "a.[IRA_contributions_] = b.[IRA_contributions_], ";
            }

            if (names.Contains("Rollover_contributions_"))
            {
                beginSql += "a.[Rollover_contributions_] = b.[Rollover_contributions_], ";
            }

            if (names.Contains("FMV_of_account_"))
            {
                beginSql += "a.[FMV_of_account_] = b.[FMV_of_account_], ";
            }

            if (names.Contains("Life_insurance_cost_"))
            {
                beginSql += "a.[Life_insurance_cost_] = b.[Life_insurance_cost_], ";
            }

            if (names.Contains("Roth_IRA_conversion_amt_"))
            {
                beginSql += "a.[Roth_IRA_conversion_amt_] = b.[Roth_IRA_conversion_amt_], ";
            }

            if (names.Contains("Recharacterized_contrib_"))
            {
                beginSql += "a.[Recharacterized_contrib_] = b.[Recharacterized_contrib_], ";
            }

            if (names.Contains("SEP_contributions_"))
            {
                beginSql += "a.[SEP_contributions_] = b.[SEP_contributions_], ";
            }

            if (names.Contains("SIMPLE_contributions_"))
            {
                beginSql += "a.[SIMPLE_contributions_] = b.[SIMPLE_contributions_], ";
            }

            if (names.Contains("RMD_amount_"))
            {
                beginSql += "a.[RMD_amount_] = b.[RMD_amount_], ";
            }

            if (names.Contains("Roth_IRA_contributions_"))
            {
                beginSql += "a.[Roth_IRA_contributions_] = b.[Roth_IRA_contributions_], ";
            }

            if (names.Contains("RMD_date_"))
            {
                beginSql += "a.[RMD_date_] = b.[RMD_date_], ";
            }

            if (names.Contains("Late_contrib_"))
            {
                beginSql += "a.[Late_contrib_] = b.[Late_contrib_], ";
            }

            if (names.Contains("Repayments_"))
            {
                beginSql += "a.[Repayments_] = b.[Repayments_], ";
            }

            if (names.Contains("FMV_specified_assets_"))
            {
                beginSql += "a.[FMV_specified_assets_] = b.[FMV_specified_assets_], ";
            }

            if (names.Contains("Late_Contrib_Year_"))
            {
                beginSql += "a.[Late_Contrib_Year_] = b.[Late_Contrib_Year_], ";
            }

            if (names.Contains("Late_Contrib_Code_"))
            {
                beginSql += "a.[Late_Contrib_Code_] = b.[Late_Contrib_Code_], ";
            }

            if (names.Contains("Repayment_Code_"))
            {
                beginSql += "a.[Repayment_Code_] = b.[Repayment_Code_], ";
            }

            if (names.Contains("specified_asset_codes_"))
            {
                beginSql += "a.[specified_asset_codes_] = b.[specified_asset_codes_], ";
            }

            if (names.Contains("TRUSTEES_name1_"))
            {
                beginSql += "a.[TRUSTEES_name1_] = b.[TRUSTEES_name1_], ";
            }

            if (names.Contains("TRUSTEES_city_"))
            {
                beginSql += "a.[TRUSTEES_city_] = b.[TRUSTEES_city_], ";
            }

            if (names.Contains("TRUSTEES_state_"))
            {
                beginSql += "a.[TRUSTEES_state_] = b.[TRUSTEES_state_], ";
            }

            if (names.Contains("TRUSTEES_country_"))
            {
                beginSql += "a.[TRUSTEES_country_] = b.[TRUSTEES_country_], ";
            }

            if (names.Contains("TRUSTEES_postal_code_"))
            {
                beginSql += "a.[TRUSTEES_postal_code_] = b.[TRUSTEES_postal_code_], ";
            }

            if (names.Contains("TRUSTEES_telephone_number_"))
            {
                beginSql += "a.[TRUSTEES_telephone_number_] = b.[TRUSTEES_telephone_number_], ";
            }

            if (names.Contains("TRUSTEES_TIN_"))
            {
                beginSql += "a.[TRUSTEES_TIN_] = b.[TRUSTEES_TIN_], ";
            }

            if (names.Contains("PARTICIPANTS_TIN_"))
            {
                beginSql += "a.[PARTICIPANTS_TIN_] = b.[PARTICIPANTS_TIN_], ";
            }

            if (names.Contains("PARTICIPANTS_name1_"))
            {
                beginSql += "a.[PARTICIPANTS_name1_] = b.[PARTICIPANTS_name1_], ";
            }

            if (names.Contains("PARTICIPANTS_name2_"))
            {
                beginSql += "a.[PARTICIPANTS_name2_] = b.[PARTICIPANTS_name2_], ";
            }

            if (names.Contains("PARTICIPANTS_address1_"))
            {
                beginSql += "a.[PARTICIPANTS_address1_] = b.[PARTICIPANTS_address1_], ";
            }

            if (names.Contains("PARTICIPANTS_address2_"))
            {
                beginSql += "a.[PARTICIPANTS_address2_] = b.[PARTICIPANTS_address2_], ";
            }

            if (names.Contains("PARTICIPANTS_city_"))
            {
                beginSql += "a.[PARTICIPANTS_city_] = b.[PARTICIPANTS_city_], ";
            }

            if (names.Contains("PARTICIPANTS_state_"))
            {
                beginSql += "a.[PARTICIPANTS_state_] = b.[PARTICIPANTS_state_], ";
            }

            if (names.Contains("PARTICIPANTS_country_"))
            {
                beginSql += "a.[PARTICIPANTS_country_] = b.[PARTICIPANTS_country_], ";
            }

            if (names.Contains("PARTICIPANTS_ZIP_"))
            {
                beginSql += "a.[PARTICIPANTS_ZIP_] = b.[PARTICIPANTS_ZIP_], ";
            }

            if (names.Contains("Account_number_"))
            {
                beginSql += "a.[Account_number_] = b.[Account_number_], ";
            }

            if (names.Contains("TRUSTEES_email_"))
            {
                beginSql += "a.[TRUSTEES_email_] = b.[TRUSTEES_email_], ";
            }

            if (names.Contains("PARTICIPANTS_email_"))
            {
                beginSql += "a.[PARTICIPANTS_email_] = b.[PARTICIPANTS_email_], ";
            }

            if (names.Contains("PARTICIPANTS_phone_"))
            {
                beginSql += "a.[PARTICIPANTS_phone_] = b.[PARTICIPANTS_phone_], ";
            }

            if (names.Contains("TRUSTEES_street_address2_"))
            {
                beginSql += "a.[TRUSTEES_street_address2_] = b.[TRUSTEES_street_address2_], ";
            }

            if (names.Contains("TRUSTEES_street_address1_"))
            {
                beginSql += "a.[TRUSTEES_street_address1_] = b.[TRUSTEES_street_address1_], ";
            }
            // Removes the trailing ", ". centerSql starts with a space, so the SET list and the
            // FROM clause join without running together.
            beginSql = beginSql.Substring(0, beginSql.Length - 2);
            var overallSql = beginSql + centerSql + endSql;

            return overallSql;
        }

        private string GetSelectSql()
        {
            var columnNames = GetTableParameterColumnNames("Forms2021", "5498_tbl");
            HashSet<string> names = new HashSet<string>();
            foreach (string c in columnNames)
            {
                names.Add(c);
            }
            // a.[Id] is selected unconditionally because FindDataObjectUsingDataRow and
            // FillObjectFromDataRow read it from every row.
            var beginSql = "SELECT a.[Id], ";
            var centerSql = " FROM [Forms2021].[5498] a INNER JOIN @rows b ";
            // Only the Ids from @rows are used in this statement; the other @rows columns are sent
            // but not read.
            var endSql = "ON a.[Id] = b.Id";

            if (names.Contains("VOID_"))
            {
                beginSql += "a.[VOID_], ";
            }

            if (names.Contains("CORRECTED_"))
            {
                beginSql += "a.[CORRECTED_], ";
            }

            if (names.Contains("Type_of_account_"))
            {
                beginSql += "a.[Type_of_account_], ";
            }

            if (names.Contains("RMD_for_2019_"))
            {
                beginSql += "a.[RMD_for_2019_], ";
            }

            if (names.Contains("IRA_contributions_"))
            {
                beginSql += "a.[IRA_contributions_], ";
            }

            if (names.Contains("Rollover_contributions_"))
            {
                beginSql += "a.[Rollover_contributions_], ";
            }

            if (names.Contains("FMV_of_account_"))
            {
                beginSql += "a.[FMV_of_account_], ";
            }

            if (names.Contains("Life_insurance_cost_"))
            {
                beginSql += "a.[Life_insurance_cost_], ";
            }

            if (names.Contains("Roth_IRA_conversion_amt_"))
            {
                beginSql += "a.[Roth_IRA_conversion_amt_], ";
            }

            if (names.Contains("Recharacterized_contrib_"))
            {
                beginSql += "a.[Recharacterized_contrib_], ";
            }

            if (names.Contains("SEP_contributions_"))
            {
                beginSql += "a.[SEP_contributions_], ";
            }

            if (names.Contains("SIMPLE_contributions_"))
            {
                beginSql += "a.[SIMPLE_contributions_], ";
            }

            if (names.Contains("RMD_amount_"))
            {
                beginSql += "a.[RMD_amount_], ";
            }

            if (names.Contains("Roth_IRA_contributions_"))
            {
                beginSql += "a.[Roth_IRA_contributions_], ";
            }

            if (names.Contains("RMD_date_"))
            {
                beginSql += "a.[RMD_date_], ";
            }

            if (names.Contains("Late_contrib_"))
            {
                beginSql += "a.[Late_contrib_], ";
            }

            if (names.Contains("Repayments_"))
            {
                beginSql += "a.[Repayments_], ";
            }

            if (names.Contains("FMV_specified_assets_"))
            {
                beginSql += "a.[FMV_specified_assets_], ";
            }

            if (names.Contains("Late_Contrib_Year_"))
            {
                beginSql += "a.[Late_Contrib_Year_], ";
            }

            if (names.Contains("Late_Contrib_Code_"))
            {
                beginSql += "a.[Late_Contrib_Code_], ";
            }

            if (names.Contains("Repayment_Code_"))
            {
                beginSql += "a.[Repayment_Code_], ";
            }

            if (names.Contains("specified_asset_codes_"))
            {
                beginSql += "a.[specified_asset_codes_], ";
            }

            if (names.Contains("TRUSTEES_name1_"))
            {
                beginSql += "a.[TRUSTEES_name1_], ";
            }

            if (names.Contains("TRUSTEES_city_"))
            {
                beginSql += "a.[TRUSTEES_city_], ";
            }

            if (names.Contains("TRUSTEES_state_"))
            {
                beginSql += "a.[TRUSTEES_state_], ";
            }

            if (names.Contains("TRUSTEES_country_"))
            {
                beginSql += "a.[TRUSTEES_country_], ";
            }

            if (names.Contains("TRUSTEES_postal_code_"))
            {
                beginSql += "a.[TRUSTEES_postal_code_], ";
            }

            if (names.Contains("TRUSTEES_telephone_number_"))
            {
                beginSql += "a.[TRUSTEES_telephone_number_], ";
            }

            if (names.Contains("TRUSTEES_TIN_"))
            {
                beginSql += "a.[TRUSTEES_TIN_], ";
            }

            if (names.Contains("PARTICIPANTS_TIN_"))
            {
                beginSql += "a.[PARTICIPANTS_TIN_], ";
            }

            if (names.Contains("PARTICIPANTS_name1_"))
            {
                beginSql += "a.[PARTICIPANTS_name1_], ";
            }

            if (names.Contains("PARTICIPANTS_name2_"))
            {
                beginSql += "a.[PARTICIPANTS_name2_], ";
            }

            if (names.Contains("PARTICIPANTS_address1_"))
            {
                beginSql += "a.[PARTICIPANTS_address1_], ";
            }

            if (names.Contains("PARTICIPANTS_address2_"))
            {
                beginSql += "a.[PARTICIPANTS_address2_], ";
            }

            if (names.Contains("PARTICIPANTS_city_"))
            {
                beginSql += "a.[PARTICIPANTS_city_], ";
            }

            if (names.Contains("PARTICIPANTS_state_"))
            {
                beginSql += "a.[PARTICIPANTS_state_], ";
            }

            if (names.Contains("PARTICIPANTS_country_"))
            {
                beginSql += "a.[PARTICIPANTS_country_], ";
            }

            if (names.Contains("PARTICIPANTS_ZIP_"))
            {
                beginSql += "a.[PARTICIPANTS_ZIP_], ";
            }

            if (names.Contains("Account_number_"))
            {
                beginSql += "a.[Account_number_], ";
            }

            if (names.Contains("TRUSTEES_email_"))
            {
                beginSql += "a.[TRUSTEES_email_], ";
            }

            if (names.Contains("PARTICIPANTS_email_"))
            {
                beginSql += "a.[PARTICIPANTS_email_], ";
            }

            if (names.Contains("PARTICIPANTS_phone_"))
            {
                beginSql += "a.[PARTICIPANTS_phone_], ";
            }

            if (names.Contains("TRUSTEES_street_address2_"))
            {
                beginSql += "a.[TRUSTEES_street_address2_], ";
            }

            if (names.Contains("TRUSTEES_street_address1_"))
            {
                beginSql += "a.[TRUSTEES_street_address1_], ";
            }
            // Id at the start means the list is never empty, so the two-character trim always
            // removes a separator.
            beginSql = beginSql.Substring(0, beginSql.Length - 2);
            return beginSql + centerSql + endSql;
        }
        
        private string GetDeleteSql()
        {
            var beginSql = "DELETE a ";
            var centerSql = "FROM [Forms2021].[5498] a INNER JOIN @rows b ";
            var endSql = "ON a.[Id] = b.Id";
            return beginSql + centerSql + endSql;
        }
        
        

        /// <summary>
        /// Returns the column names of a user-defined table type in declared order, read from the
        /// system catalog. Once a non-empty list is cached, it is returned for any later call
        /// whatever schema and type names are passed, and callers receive the cached list itself,
        /// not a copy. An empty result is not cached, so a missing type is queried again on each
        /// call.
        /// </summary>
        public List<string> GetTableParameterColumnNames(string schemaName, string tableTypeName)
        {

            if (_tableColumnNames.Count > 0)
            {
                return _tableColumnNames;
            }

            // The first lookup runs on this instance's connection, so SetConnection must have been
            // called by then. Calls answered from the cache never touch the connection.
            if (_connection.State == ConnectionState.Closed)
            {
                _connection.Open();
            }
            List<string> names = new List<string>();

            // ORDER BY column_id gives the declared column order, which the DataTable built from
            // this list must keep so that the structured parameter lines up with the table type.
            string columnsSql = @"SELECT c.name AS ColumnName
                FROM sys.table_types tt
                	INNER JOIN sys.columns c ON c.object_id = tt.type_table_object_id
                	INNER JOIN sys.schemas s ON tt.schema_id=s.schema_id
                WHERE tt.name=@tableTypeName
                	AND s.name=@schemaName
                	ORDER BY tt.name, c.column_id";
            
            using (var command = new SqlCommand())
            {
                // Enlisted for the same reason as the data commands: the connection may already
                // have a pending local transaction.
                if (_transaction != null)
                {
                    command.Transaction = _transaction;
                }
                command.Connection = _connection;
                command.CommandType = CommandType.Text;
                command.CommandText = columnsSql;
                // The schema and type names are passed as parameters, not spliced into the query
                // text.
                command.Parameters.AddWithValue("tableTypeName", tableTypeName);
                command.Parameters.AddWithValue("schemaName", schemaName);

                using (SqlDataAdapter dataAdapter = new SqlDataAdapter(command))
                {
                    DataSet set = new DataSet();
                    dataAdapter.Fill(set);
                    DataTable dataTable = set.Tables[0];
                    foreach (DataRow row in dataTable.Rows)
                    {
                        // Each catalog row holds one column name, and rows are added in catalog
                        // order, so list position equals declared position.
                        names.Add(row["ColumnName"].ToString());
                    }


                }
            }

            // Stores the result in the static cache shared by all instances. An empty list leaves
            // Count at zero, so the next call queries the database again.
            _tableColumnNames = names;
            return names;

        }
        
        
    }
}
