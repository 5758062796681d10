/*
 * Moves records of the form type registered as "1099-Q" for 2021 between caller objects and the
 * SQL Server table [Forms2021].[1099-Q], sending each batch as one table-valued parameter named
 * @rows. A caller first hands over a connection with SetConnection, then calls Select, Insert,
 * Update or Delete with a mixed list. Each operation filters the list to I_1099_Q items, builds
 * SQL text and a DataTable whose columns follow the server table type Forms2021.1099-Q_tbl, and
 * runs one statement. Column names are read from the server catalog and held in a static list, so
 * the SQL builders, the DataTable builder and the row reader all work from the same column set.
 * Select also keeps an Id-to-object map in instance state, so result rows are written back into
 * the caller's own objects; failures while a statement runs come back as a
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
    /// Instances keep the connection, transaction and Id map between calls, and Select replaces the
    /// map on every call, so overlapping calls on one instance would replace each other's map; the
    /// column cache is static and shared by all instances.
    /// </summary>
    [FormType("1099-Q")]
    [FormYear(2021)]
    [DataOperations]
    public class _1099_Q_DatabaseOperations : IDatabaseOperations
    {
        #region implementation
        /// <summary>
        /// Taken from the IDatabaseConnection in SetConnection; every statement and the catalog
        /// lookup run on it, and CheckConnection rejects the four operations while it is null.
        /// </summary>
        private SqlConnection _connection = null;
        /// <summary>
        /// When not null, attached to every command built in this class, including the catalog
        /// query for column names.
        /// </summary>
        private SqlTransaction _transaction = null;
        private Func<string, string> _encrypt = null;
        private Func<string, string> _decrypt = null;

        public void SetEncryptionMethods(Func<string, string> encrypt, Func<string, string> decrypt)
        {
            _encrypt = encrypt;
            _decrypt = decrypt;
        }
        
        /// <summary>
        /// Both properties are read once here, so a later change to the IDatabaseConnection's
        /// Connection or Transaction is not seen until SetConnection is called again; a null
        /// argument throws NullReferenceException.
        /// </summary>
        public void SetConnection(IDatabaseConnection connection)
        {
            // The transaction may be null, and commands then run without one.
            _connection = connection.Connection;
            _transaction = connection.Transaction;
        }
        
        /// <summary>
        /// Reports success even when no record matched, since items with no stored record simply
        /// produce no result row; the objects are changed in place and the returned result carries
        /// no data.
        /// </summary>
        public DatabaseOperationResult Select(List<object> dataItems)
        {
            CheckConnection();

            string sql = GetSelectSql();
            // The Id map must be filled before ExecuteData, which looks each returned row up in
            // it.
            FillDictionary(ChangeListType(dataItems));

            // ChangeListType is called again here, so the list passed on is a fresh filter of
            // dataItems, holding the same objects as the map.
            return ExecuteData(ChangeListType(dataItems), sql);
        }
        
        public DatabaseOperationResult Insert(List<object> dataItems)
        {
            CheckConnection();

            string sql = GetInsertSql();

            // Insert skips the map, so duplicate Ids in the list reach the server and are handled
            // by its keys.
            return ExecuteSql(ChangeListType(dataItems), sql);
        }
        
        /// <summary>
        /// Overwrites every known column of each matched record with the object's values, so
        /// nullable amounts and flags that have no value clear the stored column rather than
        /// keeping it.
        /// </summary>
        public DatabaseOperationResult Update(List<object> dataItems)
        {
            CheckConnection();

            string sql = GetUpdateSql();
            // Update and Delete fill the map, which only ExecuteData reads; duplicate Ids still
            // fail at this step.
            FillDictionary(ChangeListType(dataItems));

            return ExecuteSql(ChangeListType(dataItems), sql);
        }
        
        /// <summary>
        /// Only Id takes part in the delete, but GetDataIntoTableValue still fills every column of
        /// each row sent.
        /// </summary>
        public DatabaseOperationResult Delete(List<object> dataItems)
        {
            CheckConnection();

            string sql = GetDeleteSql();
            FillDictionary(ChangeListType(dataItems));

            return ExecuteSql(ChangeListType(dataItems), sql);
        }
        
        // This kind of sucks and I wish I didn't have to write this type of method
        private List<I_1099_Q> ChangeListType(List<object> objects)
        {
            // Subclasses and any other implementers pass the IsAssignableFrom test; a null element
            // in the list throws NullReferenceException at q.GetType().
            Type objectType = typeof(I_1099_Q);
            // Items that do not implement I_1099_Q are dropped without error, so a list of other
            // types yields an empty table parameter and the statement touches no rows.
            return objects.Where(q => objectType.IsAssignableFrom(q.GetType())).Select(q => (I_1099_Q)q).ToList();
        }

        /// <summary>
        /// Public counterpart of ChangeListType: the result is a new list in the original order,
        /// and the input list is left unchanged.
        /// </summary>
        public List<object> ExtractOperableItems(List<object> objects)
        {
            Type objectType = typeof(I_1099_Q);
            // Same filter as ChangeListType but keeps the items as object, for callers that route
            // mixed lists to the matching form handler.
            return objects.Where(q => objectType.IsAssignableFrom(q.GetType())).ToList();
        }

        /// <summary>
        /// Called first by each of the four operations, before any SQL text is built or the column
        /// lookup runs.
        /// </summary>
        private void CheckConnection()
        {
            // Only the connection is checked; the encryption delegates and transaction may still
            // be null.
            if (_connection == null)
            {
                throw new Exception("SetConnection must be called before other methods");
            }
        }

        #endregion

        /// <summary>
        /// Maps record Id to the caller's object so result rows from Select can be written back
        /// into the same instances.
        /// </summary>
        private Dictionary<long, I_1099_Q> _IdDataObjectDict = new Dictionary<long, I_1099_Q>();
        private Dictionary<Guid, I_1099_Q> _ObjectIdDataObjectDict = new Dictionary<Guid, I_1099_Q>();

        private void ClearDictionaries()
        {
            _IdDataObjectDict.Clear();
        }

        /// <summary>
        /// Needs unique Ids. Example: items with Ids 5, 7 and 5 make ToDictionary throw on the
        /// second 5. This happens outside ExecuteData and ExecuteSql, so it reaches the caller of
        /// Select, Update or Delete as an exception, not as a failed result.
        /// </summary>
        private void FillDictionary(List<I_1099_Q> dataItems)
        {
            ClearDictionaries();

            // ToDictionary throws ArgumentException when two items share an Id, so Select, Update
            // and Delete reject a list with duplicate Ids before any SQL runs. It also replaces
            // the dictionary, so the Clear before it affects only the old instance.
            _IdDataObjectDict = dataItems.ToDictionary(x => x.Id, x=>x);
        }

        /// <summary>
        /// Runs a query and copies each result row into the object held in the Id map; only Select
        /// calls it, so the map must describe the same objects as dataItems.
        /// </summary>
        private DatabaseOperationResult ExecuteData(List<I_1099_Q> dataItems, string sql)
        {
            // A closed connection is opened here and left open afterwards; closing it is up to the
            // owner of the connection.
            if (_connection.State == ConnectionState.Closed)
            {
                _connection.Open();
            }

            // The command is disposed at the end of the using block; the connection is not.
            using (SqlCommand command = new SqlCommand())
            {
                // SqlClient refuses to run a command on a connection with a pending local
                // transaction unless the command carries that transaction, so it is copied onto
                // each command.
                if (_transaction != null)
                {
                    command.Transaction = _transaction;
                }
                command.Connection = _connection;
                command.CommandType = CommandType.Text;
                command.CommandText = sql;

                // Built from the same items whose objects are in the map, so every Id sent in
                // @rows has a map entry.
                var table = GetDataIntoTableValue(dataItems);
                // Structured is the SqlDbType for a table-valued parameter; @rows is the name each
                // generated statement selects or joins from.
                SqlParameter parameter = new SqlParameter("@rows", SqlDbType.Structured);
                parameter.Value = table;
                // TypeName must name the server table type matching the columns built in
                // GetDataIntoTableValue, or SQL Server rejects the parameter.
                parameter.TypeName = "Forms2021.1099-Q_tbl";
                command.Parameters.Add(parameter);
            
                try
                {
                    // The adapter runs the command as its select command; because the connection
                    // is already open, Fill leaves it open.
                    using (SqlDataAdapter da = new SqlDataAdapter(command))
                    {
                        DataSet dataSet = new DataSet();
                        // Only the first result set is read; GetSelectSql produces exactly one.
                        da.Fill(dataSet);
                        // With no matching records, the table still has its columns but no rows,
                        // so the loop does nothing and the call succeeds.
                        var resultTable = dataSet.Tables[0];
                        foreach (DataRow row in resultTable.Rows)
                        {
                            // Every returned row must have an Id sent in @rows; because of the
                            // inner join on Id this holds unless Ids repeat in the table.
                            var item = FindDataObjectUsingDataRow(row);
                            if (item == null)
                            {
                                // Thrown inside the try, so it reaches the caller as a failed
                                // DatabaseOperationResult, not as an exception.
                                throw new Exception("Value not found when mapping results");
                            }
                            
                            // Rows are applied in result order, and objects whose Id matched no
                            // row keep their previous values.
                            FillObjectFromDataRow( row, item );
                        }
                    }

                    // A success result carries no exception and an empty SQL string; the changed
                    // objects are the only output.
                    return new DatabaseOperationResult(true, null, "");
                }
                catch (Exception ex)
                {
                    // Failures are returned, not thrown, with the SQL text, so callers must check
                    // the result. Errors from building the table or opening the connection happen
                    // before the try and still throw.
                    return new DatabaseOperationResult(false, ex, sql);
                }
            }
        }

#region DataRow mapping
        /// <summary>
        /// Looks up the caller's object for a result row by its Id; returns null when the Id is not
        /// in the map, which ExecuteData turns into a failed result.
        /// </summary>
        private I_1099_Q FindDataObjectUsingDataRow(DataRow row)
        {
            // The cast needs Id to come back as bigint; another SQL type makes the unboxing throw
            // InvalidCastException.
            long id = (long)row["Id"];
            if (_IdDataObjectDict.ContainsKey(id))
            {
                return _IdDataObjectDict[id];
            }

            return null;
        }
        
        /// <summary>
        /// Copies each known column of a result row into the matching property. A column added to
        /// the table type is ignored here unless a branch for it is added to this method, to
        /// GetDataIntoTableValue and to each SQL builder.
        /// </summary>
        private void FillObjectFromDataRow( DataRow row, I_1099_Q dataObject )
        {
            // Fields are read only for columns present in the table type, so a form version
            // without a column leaves that property unchanged.
            var columnNames = GetTableParameterColumnNames( "Forms2021", "1099-Q_tbl" );
            // The hash set is rebuilt for every row, but holds the same names for each row of one
            // Select.
            var columnNamesHashSet = new HashSet<string>();
            foreach (var colName in columnNames)
            {
                columnNamesHashSet.Add(colName);
            }
            
            // Read with the same cast as in FindDataObjectUsingDataRow, so it equals the key the
            // object was found under.
            dataObject.Id = (long) row["Id"];
            if (columnNamesHashSet.Contains("VOID_"))
            {
                // row.Field maps DBNull to null for nullable and reference types.
                dataObject.VOID_ = row.Field<Nullable<System.Boolean>>("VOID_");
            }
            if (columnNamesHashSet.Contains("calendar_year_"))
            {
                // Text columns come back as a string, or as null for a NULL column; no trimming or
                // conversion is applied.
                dataObject.calendar_year_ = row.Field<System.String>("calendar_year_");
            }
            if (columnNamesHashSet.Contains("PAYERS_phone_"))
            {
                // PAYERS_phone_ and PAYERS_telephone_number_ are separate columns, and each is
                // copied only when the table type has it.
                dataObject.PAYERS_phone_ = row.Field<System.String>("PAYERS_phone_");
            }
            if (columnNamesHashSet.Contains("Account_number_"))
            {
                dataObject.Account_number_ = row.Field<System.String>("Account_number_");
            }
            if (columnNamesHashSet.Contains("PAYERS_Name1_"))
            {
                dataObject.PAYERS_Name1_ = row.Field<System.String>("PAYERS_Name1_");
            }
            if (columnNamesHashSet.Contains("PAYERS_TRUSTEES_TIN_"))
            {
                dataObject.PAYERS_TRUSTEES_TIN_ = row.Field<System.String>("PAYERS_TRUSTEES_TIN_");
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_TIN_"))
            {
                dataObject.RECIPIENTS_TIN_ = row.Field<System.String>("RECIPIENTS_TIN_");
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_Name1_"))
            {
                dataObject.RECIPIENTS_Name1_ = row.Field<System.String>("RECIPIENTS_Name1_");
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_Name2_"))
            {
                dataObject.RECIPIENTS_Name2_ = row.Field<System.String>("RECIPIENTS_Name2_");
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_city_"))
            {
                dataObject.RECIPIENTS_city_ = row.Field<System.String>("RECIPIENTS_city_");
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_state_"))
            {
                dataObject.RECIPIENTS_state_ = row.Field<System.String>("RECIPIENTS_state_");
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_country_"))
            {
                dataObject.RECIPIENTS_country_ = row.Field<System.String>("RECIPIENTS_country_");
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_ZIP_"))
            {
                dataObject.RECIPIENTS_ZIP_ = row.Field<System.String>("RECIPIENTS_ZIP_");
            }
            if (columnNamesHashSet.Contains("Gross_distribution_"))
            {
                // Amounts are read as nullable decimal, so a NULL column gives a null property
                // rather than zero; a column of another SQL type, such as float, makes the
                // unboxing in Field throw InvalidCastException.
                dataObject.Gross_distribution_ = row.Field<Nullable<System.Decimal>>("Gross_distribution_");
            }
            if (columnNamesHashSet.Contains("Earnings_"))
            {
                dataObject.Earnings_ = row.Field<Nullable<System.Decimal>>("Earnings_");
            }
            if (columnNamesHashSet.Contains("Basis_"))
            {
                dataObject.Basis_ = row.Field<Nullable<System.Decimal>>("Basis_");
            }
            if (columnNamesHashSet.Contains("CORRECTED_"))
            {
                dataObject.CORRECTED_ = row.Field<Nullable<System.Boolean>>("CORRECTED_");
            }
            if (columnNamesHashSet.Contains("Trustee_trustee_"))
            {
                dataObject.Trustee_trustee_ = row.Field<Nullable<System.Boolean>>("Trustee_trustee_");
            }
            if (columnNamesHashSet.Contains("Designated_beneficiary_"))
            {
                dataObject.Designated_beneficiary_ = row.Field<Nullable<System.Boolean>>("Designated_beneficiary_");
            }
            if (columnNamesHashSet.Contains("Distribution_from_"))
            {
                // Distribution_from_ is read with a non-nullable enum type, so a NULL in this
                // column makes Field throw.
                dataObject.Distribution_from_ = row.Field<e_1099_QDistribution_from_>("Distribution_from_");
            }
            if (columnNamesHashSet.Contains("PAYERS_state_"))
            {
                dataObject.PAYERS_state_ = row.Field<System.String>("PAYERS_state_");
            }
            if (columnNamesHashSet.Contains("PAYERS_country_code_"))
            {
                dataObject.PAYERS_country_code_ = row.Field<System.String>("PAYERS_country_code_");
            }
            if (columnNamesHashSet.Contains("PAYERS_ZIP_code_"))
            {
                dataObject.PAYERS_ZIP_code_ = row.Field<System.String>("PAYERS_ZIP_code_");
            }
            if (columnNamesHashSet.Contains("PAYERS_telephone_number_"))
            {
                dataObject.PAYERS_telephone_number_ = row.Field<System.String>("PAYERS_telephone_number_");
            }
            if (columnNamesHashSet.Contains("PAYERS_Name2_"))
            {
                dataObject.PAYERS_Name2_ = row.Field<System.String>("PAYERS_Name2_");
            }
            if (columnNamesHashSet.Contains("PAYERS_city_"))
            {
                dataObject.PAYERS_city_ = row.Field<System.String>("PAYERS_city_");
            }
            if (columnNamesHashSet.Contains("PAYERS_address1_"))
            {
                dataObject.PAYERS_address1_ = row.Field<System.String>("PAYERS_address1_");
            }
            if (columnNamesHashSet.Contains("PAYERS_address2_"))
            {
                dataObject.PAYERS_address2_ = row.Field<System.String>("PAYERS_address2_");
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_address1_"))
            {
                dataObject.RECIPIENTS_address1_ = row.Field<System.String>("RECIPIENTS_address1_");
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_address2_"))
            {
                dataObject.RECIPIENTS_address2_ = row.Field<System.String>("RECIPIENTS_address2_");
            }
            if (columnNamesHashSet.Contains("Fair_market_value_"))
            {
                dataObject.Fair_market_value_ = row.Field<Nullable<System.Decimal>>("Fair_market_value_");
            }
            if (columnNamesHashSet.Contains("Distribution_code_"))
            {
                dataObject.Distribution_code_ = row.Field<System.String>("Distribution_code_");
            }
            if (columnNamesHashSet.Contains("PAYERS_email_"))
            {
                dataObject.PAYERS_email_ = row.Field<System.String>("PAYERS_email_");
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_email_"))
            {
                dataObject.RECIPIENTS_email_ = row.Field<System.String>("RECIPIENTS_email_");
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_phone_"))
            {
                dataObject.RECIPIENTS_phone_ = row.Field<System.String>("RECIPIENTS_phone_");
            }
        }
#endregion

        /// <summary>
        /// Runs a statement that returns no rows, for Insert, Update and Delete; unlike ExecuteData
        /// it writes nothing back, so these operations never change the caller's objects.
        /// </summary>
        private DatabaseOperationResult ExecuteSql(List<I_1099_Q> dataItems, string sql)
        {
            // Opened here if closed and left open, as in ExecuteData; in another state, such as
            // Broken, the connection is used as it is, and the command then fails inside the try.
            if (_connection.State == ConnectionState.Closed)
            {
                _connection.Open();
            }
            
            using (SqlCommand command = new SqlCommand())
            {
                // Attached for the same reason as in ExecuteData.
                if (_transaction != null)
                {
                    command.Transaction = _transaction;
                }
                command.Connection = _connection;
                command.CommandType = CommandType.Text;
                command.CommandText = sql;

                // Insert takes every value from this table, Id included; Update takes the new
                // column values from it; Delete reads only its Id column.
                var table = GetDataIntoTableValue(dataItems);
                SqlParameter parameter = new SqlParameter("@rows", SqlDbType.Structured);
                parameter.Value = table;
                // Must stay in step with the schema and type names passed to
                // GetTableParameterColumnNames, since the DataTable's columns come from that
                // lookup.
                parameter.TypeName = "Forms2021.1099-Q_tbl";
                command.Parameters.Add(parameter);

                try
                {
                    // Affected row counts are not checked, so Update or Delete for Ids absent from
                    // the table still reports success.
                    command.ExecuteNonQuery();
                    
                    return new DatabaseOperationResult(true, null, "");
                }
                catch (Exception ex)
                {
                    // The failed result holds the SQL text, but not the @rows values.
                    return new DatabaseOperationResult(false, ex, sql);
                }
            }
        }

        private DataTable GetDataIntoTableValue(List<I_1099_Q> dataItems)
        {
            // Columns are added untyped, as strings, so every value set below is converted to text
            // in the DataTable and converted again by the server to the table type's column types.
            DataTable table = new DataTable();
            // The columns hold text: amounts and dates are written in the invariant culture, which the server reads.
            table.ColumnChanging += (sender, e) => e.ProposedValue = (e.ProposedValue as IFormattable)?.ToString(null, System.Globalization.CultureInfo.InvariantCulture) ?? e.ProposedValue;

            // May run the catalog query the first time, on the same connection and transaction as
            // the statement that follows.
            var columnNames = GetTableParameterColumnNames( "Forms2021", "1099-Q_tbl" );
            var columnNamesHashSet = new HashSet<string>();
            foreach (var colName in columnNames)
            {
                // Every column of the table type is added even when no property below fills it;
                // such columns stay null in each row.
                table.Columns.Add(colName);
                columnNamesHashSet.Add(colName);
            }

            foreach (var item in dataItems)
            {
                DataRow row = table.NewRow();

                // Id is written without a column check, so the table type must have an Id column
                // or this assignment throws.
                row["Id"] = item.Id;
                if (columnNamesHashSet.Contains("VOID_"))
                {
                    // Nullable values are written as DBNull when empty so the row holds SQL NULL
                    // rather than a missing value.
                    if(item.VOID_.HasValue)
                    {
                        // A boxed bool passes through the ColumnChanging handler unchanged,
                        // because bool is not IFormattable.
                        row["VOID_"] = item.VOID_;
                    }
                    else
                    {
                        row["VOID_"] = DBNull.Value;
                    }
                }
                if (columnNamesHashSet.Contains("Account_number_"))
                {
                    // Strings are assigned as they are; the ColumnChanging handler leaves them
                    // alone, because string is not IFormattable.
                    row["Account_number_"] = item.Account_number_;
                }
                if (columnNamesHashSet.Contains("PAYERS_Name1_"))
                {
                    row["PAYERS_Name1_"] = item.PAYERS_Name1_;
                }
                if (columnNamesHashSet.Contains("PAYERS_TRUSTEES_TIN_"))
                {
                    row["PAYERS_TRUSTEES_TIN_"] = item.PAYERS_TRUSTEES_TIN_;
                }
                if (columnNamesHashSet.Contains("RECIPIENTS_TIN_"))
                {
                    row["RECIPIENTS_TIN_"] = item.RECIPIENTS_TIN_;
                }
                if (columnNamesHashSet.Contains("RECIPIENTS_Name1_"))
                {
                    row["RECIPIENTS_Name1_"] = item.RECIPIENTS_Name1_;
                }
                if (columnNamesHashSet.Contains("RECIPIENTS_Name2_"))
                {
                    row["RECIPIENTS_Name2_"] = item.RECIPIENTS_Name2_;
                }
                if (columnNamesHashSet.Contains("RECIPIENTS_city_"))
                {
                    row["RECIPIENTS_city_"] = item.RECIPIENTS_city_;
                }
                if (columnNamesHashSet.Contains("RECIPIENTS_state_"))
                {
                    row["RECIPIENTS_state_"] = item.RECIPIENTS_state_;
                }
                if (columnNamesHashSet.Contains("RECIPIENTS_country_"))
                {
                    row["RECIPIENTS_country_"] = item.RECIPIENTS_country_;
                }
                if (columnNamesHashSet.Contains("RECIPIENTS_ZIP_"))
                {
                    row["RECIPIENTS_ZIP_"] = item.RECIPIENTS_ZIP_;
                }
                if (columnNamesHashSet.Contains("Gross_distribution_"))
                {
                    if(item.Gross_distribution_.HasValue)
                    {
                        // Example: a value of 1234.50m reaches the ColumnChanging handler as a
                        // boxed decimal and is stored as the text "1234.50", whatever decimal
                        // separator the current culture uses.
                        row["Gross_distribution_"] = item.Gross_distribution_;
                    }
                    else
                    {
                        row["Gross_distribution_"] = DBNull.Value;
                    }
                }
                if (columnNamesHashSet.Contains("Earnings_"))
                {
                    if(item.Earnings_.HasValue)
                    {
                        row["Earnings_"] = item.Earnings_;
                    }
                    else
                    {
                        row["Earnings_"] = DBNull.Value;
                    }
                }
                if (columnNamesHashSet.Contains("Basis_"))
                {
                    if(item.Basis_.HasValue)
                    {
                        row["Basis_"] = item.Basis_;
                    }
                    else
                    {
                        row["Basis_"] = DBNull.Value;
                    }
                }
                if (columnNamesHashSet.Contains("CORRECTED_"))
                {
                    if(item.CORRECTED_.HasValue)
                    {
                        row["CORRECTED_"] = item.CORRECTED_;
                    }
                    else
                    {
                        row["CORRECTED_"] = DBNull.Value;
                    }
                }
                if (columnNamesHashSet.Contains("Trustee_trustee_"))
                {
                    if(item.Trustee_trustee_.HasValue)
                    {
                        row["Trustee_trustee_"] = item.Trustee_trustee_;
                    }
                    else
                    {
                        row["Trustee_trustee_"] = DBNull.Value;
                    }
                }
                if (columnNamesHashSet.Contains("Designated_beneficiary_"))
                {
                    if(item.Designated_beneficiary_.HasValue)
                    {
                        row["Designated_beneficiary_"] = item.Designated_beneficiary_;
                    }
                    else
                    {
                        row["Designated_beneficiary_"] = DBNull.Value;
                    }
                }
                // Example: an enum member whose number is 2 is stored as the text "2" once the
                // handler formats the int.
                if (columnNamesHashSet.Contains("Distribution_from_"))
                {
                    // The enum goes in as its integer value, and FillObjectFromDataRow reads it
                    // back through row.Field with the enum type.
                    row["Distribution_from_"] = (int)item.Distribution_from_;
                }
                if (columnNamesHashSet.Contains("PAYERS_state_"))
                {
                    row["PAYERS_state_"] = item.PAYERS_state_;
                }
                if (columnNamesHashSet.Contains("PAYERS_country_code_"))
                {
                    row["PAYERS_country_code_"] = item.PAYERS_country_code_;
                }
                if (columnNamesHashSet.Contains("PAYERS_ZIP_code_"))
                {
                    row["PAYERS_ZIP_code_"] = item.PAYERS_ZIP_code_;
                }
                if (columnNamesHashSet.Contains("PAYERS_telephone_number_"))
                {
                    row["PAYERS_telephone_number_"] = item.PAYERS_telephone_number_;
                }
                if (columnNamesHashSet.Contains("PAYERS_Name2_"))
                {
                    row["PAYERS_Name2_"] = item.PAYERS_Name2_;
                }
                if (columnNamesHashSet.Contains("PAYERS_city_"))
                {
                    row["PAYERS_city_"] = item.PAYERS_city_;
                }
                if (columnNamesHashSet.Contains("PAYERS_address1_"))
                {
                    row["PAYERS_address1_"] = item.PAYERS_address1_;
                }
                if (columnNamesHashSet.Contains("PAYERS_address2_"))
                {
                    row["PAYERS_address2_"] = item.PAYERS_address2_;
                }
                if (columnNamesHashSet.Contains("RECIPIENTS_address1_"))
                {
                    row["RECIPIENTS_address1_"] = item.RECIPIENTS_address1_;
                }
                if (columnNamesHashSet.Contains("RECIPIENTS_address2_"))
                {
                    row["RECIPIENTS_address2_"] = item.RECIPIENTS_address2_;
                }
                if (columnNamesHashSet.Contains("Fair_market_value_"))
                {
                    if(item.Fair_market_value_.HasValue)
                    {
                        row["Fair_market_value_"] = item.Fair_market_value_;
                    }
                    else
                    {
                        row["Fair_market_value_"] = DBNull.Value;
                    }
                }
                if (columnNamesHashSet.Contains("Distribution_code_"))
                {
                    row["Distribution_code_"] = item.Distribution_code_;
                }
                if (columnNamesHashSet.Contains("PAYERS_email_"))
                {
                    row["PAYERS_email_"] = item.PAYERS_email_;
                }
                if (columnNamesHashSet.Contains("RECIPIENTS_email_"))
                {
                    row["RECIPIENTS_email_"] = item.RECIPIENTS_email_;
                }
                if (columnNamesHashSet.Contains("RECIPIENTS_phone_"))
                {
                    row["RECIPIENTS_phone_"] = item.RECIPIENTS_phone_;
                }
                // calendar_year_ and PAYERS_phone_ come last here and in the SQL builders but
                // early in FillObjectFromDataRow. The order of these branches does not affect the
                // row, because columns are addressed by name and the DataTable's column order
                // comes from the lookup.
                if (columnNamesHashSet.Contains("calendar_year_"))
                {
                    row["calendar_year_"] = item.calendar_year_;
                }
                if (columnNamesHashSet.Contains("PAYERS_phone_"))
                {
                    row["PAYERS_phone_"] = item.PAYERS_phone_;
                }

                // The row is added only after all its fields are set, and rows follow the order of
                // dataItems.
                table.Rows.Add(row);
            }
            
            return table;
        }

        /// <summary>
        /// Builds an INSERT whose column list and SELECT list name the same columns in the same
        /// order, so each value lands in its own column; both lists grow together in one pass over
        /// the branches.
        /// </summary>
        private string GetInsertSql()
        {
            // A column is named only when the table type has it, but it must also exist in
            // [Forms2021].[1099-Q], which the INSERT writes; a table-type column missing from that
            // table makes the statement fail.
            var columnNames = GetTableParameterColumnNames( "Forms2021", "1099-Q_tbl" );
            var columnNamesHashSet = new HashSet<string>();
            foreach (var colName in columnNames)
            {
                columnNamesHashSet.Add(colName);
            }
            
            // INSERT ... SELECT from @rows inserts all records in one statement, with Id taken
            // from the caller rather than generated by the server.
            string sql = @"INSERT INTO [Forms2021].[1099-Q] (";
            string values = @") SELECT ";

            // Id is named without a check, matching GetDataIntoTableValue, which writes it
            // unconditionally.
            sql += "[Id], ";
            values += "[Id], ";

            if (columnNamesHashSet.Contains("VOID_"))
            {
                sql += "[VOID_], ";
                values += "[VOID_], ";
            }
            if (columnNamesHashSet.Contains("Account_number_"))
            {
                sql += "[Account_number_], ";
                values += "[Account_number_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_Name1_"))
            {
                sql += "[PAYERS_Name1_], ";
                values += "[PAYERS_Name1_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_TRUSTEES_TIN_"))
            {
                sql += "[PAYERS_TRUSTEES_TIN_], ";
                values += "[PAYERS_TRUSTEES_TIN_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_TIN_"))
            {
                sql += "[RECIPIENTS_TIN_], ";
                values += "[RECIPIENTS_TIN_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_Name1_"))
            {
                sql += "[RECIPIENTS_Name1_], ";
                values += "[RECIPIENTS_Name1_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_Name2_"))
            {
                sql += "[RECIPIENTS_Name2_], ";
                values += "[RECIPIENTS_Name2_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_city_"))
            {
                sql += "[RECIPIENTS_city_], ";
                values += "[RECIPIENTS_city_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_state_"))
            {
                sql += "[RECIPIENTS_state_], ";
                values += "[RECIPIENTS_state_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_country_"))
            {
                sql += "[RECIPIENTS_country_], ";
                values += "[RECIPIENTS_country_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_ZIP_"))
            {
                sql += "[RECIPIENTS_ZIP_], ";
                values += "[RECIPIENTS_ZIP_], ";
            }
            if (columnNamesHashSet.Contains("Gross_distribution_"))
            {
                sql += "[Gross_distribution_], ";
                values += "[Gross_distribution_], ";
            }
            if (columnNamesHashSet.Contains("Earnings_"))
            {
                sql += "[Earnings_], ";
                values += "[Earnings_], ";
            }
            if (columnNamesHashSet.Contains("Basis_"))
            {
                sql += "[Basis_], ";
                values += "[Basis_], ";
            }
            if (columnNamesHashSet.Contains("CORRECTED_"))
            {
                sql += "[CORRECTED_], ";
                values += "[CORRECTED_], ";
            }
            if (columnNamesHashSet.Contains("Trustee_trustee_"))
            {
                sql += "[Trustee_trustee_], ";
                values += "[Trustee_trustee_], ";
            }
            if (columnNamesHashSet.Contains("Designated_beneficiary_"))
            {
                sql += "[Designated_beneficiary_], ";
                values += "[Designated_beneficiary_], ";
            }
            if (columnNamesHashSet.Contains("Distribution_from_"))
            {
                sql += "[Distribution_from_], ";
                values += "[Distribution_from_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_state_"))
            {
                sql += "[PAYERS_state_], ";
                values += "[PAYERS_state_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_country_code_"))
            {
                sql += "[PAYERS_country_code_], ";
                values += "[PAYERS_country_code_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_ZIP_code_"))
            {
                sql += "[PAYERS_ZIP_code_], ";
                values += "[PAYERS_ZIP_code_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_telephone_number_"))
            {
                sql += "[PAYERS_telephone_number_], ";
                values += "[PAYERS_telephone_number_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_Name2_"))
            {
                sql += "[PAYERS_Name2_], ";
                values += "[PAYERS_Name2_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_city_"))
            {
                sql += "[PAYERS_city_], ";
                values += "[PAYERS_city_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_address1_"))
            {
                sql += "[PAYERS_address1_], ";
                values += "[PAYERS_address1_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_address2_"))
            {
                sql += "[PAYERS_address2_], ";
                values += "[PAYERS_address2_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_address1_"))
            {
                sql += "[RECIPIENTS_address1_], ";
                values += "[RECIPIENTS_address1_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_address2_"))
            {
                sql += "[RECIPIENTS_address2_], ";
                values += "[RECIPIENTS_address2_], ";
            }
            if (columnNamesHashSet.Contains("Fair_market_value_"))
            {
                sql += "[Fair_market_value_], ";
                values += "[Fair_market_value_], ";
            }
            if (columnNamesHashSet.Contains("Distribution_code_"))
            {
                sql += "[Distribution_code_], ";
                values += "[Distribution_code_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_email_"))
            {
                sql += "[PAYERS_email_], ";
                values += "[PAYERS_email_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_email_"))
            {
                sql += "[RECIPIENTS_email_], ";
                values += "[RECIPIENTS_email_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_phone_"))
            {
                sql += "[RECIPIENTS_phone_], ";
                values += "[RECIPIENTS_phone_], ";
            }
            if (columnNamesHashSet.Contains("calendar_year_"))
            {
                sql += "[calendar_year_], ";
                values += "[calendar_year_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_phone_"))
            {
                sql += "[PAYERS_phone_], ";
                values += "[PAYERS_phone_], ";
            }

            // Removes the trailing ", " left by the last column appended. Id is always appended,
            // so neither list is ever empty here.
            sql = sql.Substring(0, sql.Length - 2);
            values = values.Substring(0, values.Length - 2);

            // Example with only Id and VOID_: "INSERT INTO [Forms2021].[1099-Q] ([Id], [VOID_])
            // SELECT [Id], [VOID_] FROM @rows".
            string combined = sql + values + " FROM @rows";

            return combined;
        }

        private string GetUpdateSql()
        {
            var columnNames = GetTableParameterColumnNames( "Forms2021", "1099-Q_tbl" );
            var columnNamesHashSet = new HashSet<string>();
            foreach (var colName in columnNames)
            {
                columnNamesHashSet.Add(colName);
            }
            
            // Id is never set, only used to join, so an update cannot change a record's Id.
            string sql = @"UPDATE a SET ";
            // The leading space keeps FROM apart from the last SET item once its trailing
            // separator is cut.
            string values = @" FROM [Forms2021].[1099-Q] a INNER JOIN @rows b ";
            string ons = @"ON a.[Id] = b.Id";

            if (columnNamesHashSet.Contains("VOID_"))
            {
                sql += "a.[VOID_] = b.[VOID_], ";
            }
            if (columnNamesHashSet.Contains("Account_number_"))
            {
                sql += "a.[Account_number_] = b.[Account_number_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_Name1_"))
            {
                sql += "a.[PAYERS_Name1_] = b.[PAYERS_Name1_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_TRUSTEES_TIN_"))
            {
                sql += "a.[PAYERS_TRUSTEES_TIN_] = b.[PAYERS_TRUSTEES_TIN_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_TIN_"))
            {
                sql += "a.[RECIPIENTS_TIN_] = b.[RECIPIENTS_TIN_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_Name1_"))
            {
                sql += "a.[RECIPIENTS_Name1_] = b.[RECIPIENTS_Name1_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_Name2_"))
            {
                sql += "a.[RECIPIENTS_Name2_] = b.[RECIPIENTS_Name2_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_city_"))
            {
                sql += "a.[RECIPIENTS_city_] = b.[RECIPIENTS_city_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_state_"))
            {
                sql += "a.[RECIPIENTS_state_] = b.[RECIPIENTS_state_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_country_"))
            {
                sql += "a.[RECIPIENTS_country_] = b.[RECIPIENTS_country_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_ZIP_"))
            {
                sql += "a.[RECIPIENTS_ZIP_] = b.[RECIPIENTS_ZIP_], ";
            }
            if (columnNamesHashSet.Contains("Gross_distribution_"))
            {
                sql += "a.[Gross_distribution_] = b.[Gross_distribution_], ";
            }
            if (columnNamesHashSet.Contains("Earnings_"))
            {
                sql += "a.[Earnings_] = b.[Earnings_], ";
            }
            if (columnNamesHashSet.Contains("Basis_"))
            {
                sql += "a.[Basis_] = b.[Basis_], ";
            }
            if (columnNamesHashSet.Contains("CORRECTED_"))
            {
                sql += "a.[CORRECTED_] = b.[CORRECTED_], ";
            }
            if (columnNamesHashSet.Contains("Trustee_trustee_"))
            {
                sql += "a.[Trustee_trustee_] = b.[Trustee_trustee_], ";
            }
            if (columnNamesHashSet.Contains("Designated_beneficiary_"))
            {
                sql += "a.[Designated_beneficiary_] = b.[Designated_beneficiary_], ";
            }
            if (columnNamesHashSet.Contains("Distribution_from_"))
            {
                sql += "a.[Distribution_from_] = b.[Distribution_from_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_state_"))
            {
                sql += "a.[PAYERS_state_] = b.[PAYERS_state_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_country_code_"))
            {
                sql += "a.[PAYERS_country_code_] = b.[PAYERS_country_code_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_ZIP_code_"))
            {
                sql += "a.[PAYERS_ZIP_code_] = b.[PAYERS_ZIP_code_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_telephone_number_"))
            {
                sql += "a.[PAYERS_telephone_number_] = b.[PAYERS_telephone_number_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_Name2_"))
            {
                sql += "a.[PAYERS_Name2_] = b.[PAYERS_Name2_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_city_"))
            {
                sql += "a.[PAYERS_city_] = b.[PAYERS_city_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_address1_"))
            {
                sql += "a.[PAYERS_address1_] = b.[PAYERS_address1_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_address2_"))
            {
                sql += "a.[PAYERS_address2_] = b.[PAYERS_address2_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_address1_"))
            {
                sql += "a.[RECIPIENTS_address1_] = b.[RECIPIENTS_address1_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_address2_"))
            {
                sql += "a.[RECIPIENTS_address2_] = b.[RECIPIENTS_address2_], ";
            }
            if (columnNamesHashSet.Contains("Fair_market_value_"))
            {
                sql += "a.[Fair_market_value_] = b.[Fair_market_value_], ";
            }
            if (columnNamesHashSet.Contains("Distribution_code_"))
            {
                sql += "a.[Distribution_code_] = b.[Distribution_code_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_email_"))
            {
                sql += "a.[PAYERS_email_] = b.[PAYERS_email_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_email_"))
            {
                sql += "a.[RECIPIENTS_email_] = b.[RECIPIENTS_email_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_phone_"))
            {
                sql += "a.[RECIPIENTS_phone_] = b.[RECIPIENTS_phone_], ";
            }
            if (columnNamesHashSet.Contains("calendar_year_"))
            {
                sql += "a.[calendar_year_] = b.[calendar_year_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_phone_"))
            {
                sql += "a.[PAYERS_phone_] = b.[PAYERS_phone_], ";
            }

            // If the table type had no column besides Id, nothing was appended and this cut would
            // damage "UPDATE a SET", giving invalid SQL.
            sql = sql.Substring(0, sql.Length - 2);

            // Example with only VOID_ and Basis_ in the type: "UPDATE a SET a.[VOID_] = b.[VOID_],
            // a.[Basis_] = b.[Basis_] FROM [Forms2021].[1099-Q] a INNER JOIN @rows b ON a.[Id] =
            // b.Id".
            string combined = sql + values + ons;

            return combined;
        }

        private string GetSelectSql()
        {
            var columnNames = GetTableParameterColumnNames( "Forms2021", "1099-Q_tbl" );
            var columnNamesHashSet = new HashSet<string>();
            foreach (var colName in columnNames)
            {
                columnNamesHashSet.Add(colName);
            }
            
            // a.[Id] is always selected so FindDataObjectUsingDataRow can match each row to its
            // object.
            string sql = @"SELECT a.[Id], ";
            // No ORDER BY is given, so rows arrive in whatever order the server chooses;
            // ExecuteData maps them by Id, so the order does not matter.
            string values = @" FROM [Forms2021].[1099-Q] a INNER JOIN @rows b ";
            string ons = @"ON a.[Id] = b.Id";

            if (columnNamesHashSet.Contains("VOID_"))
            {
                sql += "a.[VOID_], ";
            }
            if (columnNamesHashSet.Contains("Account_number_"))
            {
                sql += "a.[Account_number_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_Name1_"))
            {
                sql += "a.[PAYERS_Name1_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_TRUSTEES_TIN_"))
            {
                sql += "a.[PAYERS_TRUSTEES_TIN_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_TIN_"))
            {
                sql += "a.[RECIPIENTS_TIN_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_Name1_"))
            {
                sql += "a.[RECIPIENTS_Name1_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_Name2_"))
            {
                sql += "a.[RECIPIENTS_Name2_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_city_"))
            {
                sql += "a.[RECIPIENTS_city_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_state_"))
            {
                sql += "a.[RECIPIENTS_state_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_country_"))
            {
                sql += "a.[RECIPIENTS_country_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_ZIP_"))
            {
                sql += "a.[RECIPIENTS_ZIP_], ";
            }
            if (columnNamesHashSet.Contains("Gross_distribution_"))
            {
                sql += "a.[Gross_distribution_], ";
            }
            if (columnNamesHashSet.Contains("Earnings_"))
            {
                sql += "a.[Earnings_], ";
            }
            if (columnNamesHashSet.Contains("Basis_"))
            {
                sql += "a.[Basis_], ";
            }
            if (columnNamesHashSet.Contains("CORRECTED_"))
            {
                sql += "a.[CORRECTED_], ";
            }
            if (columnNamesHashSet.Contains("Trustee_trustee_"))
            {
                sql += "a.[Trustee_trustee_], ";
            }
            if (columnNamesHashSet.Contains("Designated_beneficiary_"))
            {
                sql += "a.[Designated_beneficiary_], ";
            }
            if (columnNamesHashSet.Contains("Distribution_from_"))
            {
                sql += "a.[Distribution_from_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_state_"))
            {
                sql += "a.[PAYERS_state_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_country_code_"))
            {
                sql += "a.[PAYERS_country_code_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_ZIP_code_"))
            {
                sql += "a.[PAYERS_ZIP_code_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_telephone_number_"))
            {
                sql += "a.[PAYERS_telephone_number_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_Name2_"))
            {
                sql += "a.[PAYERS_Name2_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_city_"))
            {
                sql += "a.[PAYERS_city_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_address1_"))
            {
                sql += "a.[PAYERS_address1_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_address2_"))
            {
                sql += "a.[PAYERS_address2_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_address1_"))
            {
                sql += "a.[RECIPIENTS_address1_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_address2_"))
            {
                sql += "a.[RECIPIENTS_address2_], ";
            }
            if (columnNamesHashSet.Contains("Fair_market_value_"))
            {
                sql += "a.[Fair_market_value_], ";
            }
            if (columnNamesHashSet.Contains("Distribution_code_"))
            {
                sql += "a.[Distribution_code_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_email_"))
            {
                sql += "a.[PAYERS_email_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_email_"))
            {
                sql += "a.[RECIPIENTS_email_], ";
            }
            if (columnNamesHashSet.Contains("RECIPIENTS_phone_"))
            {
                sql += "a.[RECIPIENTS_phone_], ";
            }
            if (columnNamesHashSet.Contains("calendar_year_"))
            {
                sql += "a.[calendar_year_], ";
            }
            if (columnNamesHashSet.Contains("PAYERS_phone_"))
            {
                sql += "a.[PAYERS_phone_], ";
            }

            // Removes the trailing ", " of the last selected column; with only Id it trims the
            // separator after a.[Id].
            sql = sql.Substring(0, sql.Length - 2);

            // Example with only Id and Basis_ in the type: "SELECT a.[Id], a.[Basis_] FROM
            // [Forms2021].[1099-Q] a INNER JOIN @rows b ON a.[Id] = b.Id".
            string combined = sql + values + ons;

            return combined;
        }

        private string GetDeleteSql()
        {
            // Deletes only records whose Id is in @rows; the other columns sent are ignored.
            string sql = @"DELETE a ";
            string values = @"FROM [Forms2021].[1099-Q] a INNER JOIN @rows b ";
            string ons = @"ON a.[Id] = b.Id";

            // Example: "DELETE a FROM [Forms2021].[1099-Q] a INNER JOIN @rows b ON a.[Id] = b.Id";
            // with Ids 5 and 7 in @rows, only records with those Ids can be removed.
            string combined = sql + values + ons;

            return combined;
        }

        /// <summary>
        /// Column names are cached in a static list shared by every instance and every schema/type
        /// pair, so only the first call per process queries the server; a change to the table type
        /// after that is not seen until restart.
        /// </summary>
        private static List<string> _tableColumnNames = new List<string>();
        /// <summary>
        /// Returns the table type's column names in column_id order; the table parameter built from
        /// them must match that type, since SQL Server maps structured parameter columns by
        /// position.
        /// </summary>
        public List<string> GetTableParameterColumnNames( string schemaName, string tableTypeName )
        {
            // If we've already found them, don't look for them again.
            if( _tableColumnNames.Count != 0)
            {
                // The cache is private to this class, and every call here passes Forms2021 and
                // 1099-Q_tbl, so a cached hit answers for that type.
                return _tableColumnNames;
            }

            // Needs SetConnection first when the cache is empty: _connection is used here without
            // CheckConnection, and a null value throws NullReferenceException.
            if(_connection.State == ConnectionState.Closed)
            {
                _connection.Open();
            }

            List<string> columnNames = new List<string>();

            // Ordering by column_id keeps the DataTable columns in the same order as the server's
            // table type.
            string sql = @"SELECT c.name AS ColumnName
                FROM sys.table_types tt
                	INNER JOIN sys.columns c ON c.object_id = tt.type_table_object_id
                	INNER JOIN sys.schemas s ON tt.schema_id=s.schema_id
                WHERE tt.name=@tableTypeName
                	AND s.name=@schemaName
                	ORDER BY tt.name, c.column_id";
            
            using (SqlCommand command = new SqlCommand())
            {
                // Attached for the same reason as in ExecuteData, since the lookup can run in the
                // middle of a caller's transaction.
                if (_transaction != null)
                {
                    command.Transaction = _transaction;
                }
                command.Connection = _connection;
                command.CommandType = CommandType.Text;
                command.CommandText = sql;
                // Parameter names without the @ prefix are accepted by SqlClient and bound to
                // @tableTypeName and @schemaName in the text.
                command.Parameters.AddWithValue("tableTypeName", tableTypeName);
                command.Parameters.AddWithValue("schemaName", schemaName);
                
                using (SqlDataAdapter da = new SqlDataAdapter(command))
                {
                    DataSet dataSet = new DataSet();
                    da.Fill(dataSet);
                    var resultTable = dataSet.Tables[0];
                    foreach (DataRow row in resultTable.Rows)
                    {
                        // Names keep their case as stored in sys.columns. The HashSet lookups
                        // elsewhere use the default case-sensitive comparer, so a type column
                        // spelled with different case from the names in this class counts as
                        // absent.
                        columnNames.Add(row["ColumnName"].ToString());
                    }
                }
            }
            
            // The cache is filled only after the query succeeds, so a failing lookup leaves it
            // empty and the next call tries again. A type with no columns also leaves it empty,
            // which makes every call query again.
            _tableColumnNames = columnNames;

            return columnNames;
        }
        
        /// <summary>
        /// Delegate type declared for setting parameters from one record.
        /// </summary>
        private delegate void SetSqlParameters( SqlParameterCollection parameters, I_1099_Q data );
    }
}
