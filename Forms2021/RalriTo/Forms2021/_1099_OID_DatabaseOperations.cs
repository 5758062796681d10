/*
 * Moves 1099-OID form objects between memory and the SQL Server table [Forms2021].[1099-OID]. Each
 * operation runs as one statement that reads or joins a table-valued parameter named @rows, of the
 * table type Forms2021.1099-OID_tbl. SetConnection must be called first. After that, each public
 * operation keeps only the I_1099_OID items, builds its SQL text from the table type's column
 * list, packs the items into a DataTable and runs one command, inside the supplied transaction if
 * there is one. The column list is read once from the server catalog and cached statically, and it
 * decides which properties are sent, written and read back. Errors while the command executes come
 * back as a failed DatabaseOperationResult. Errors before that point are thrown, such as duplicate
 * Ids or a missing connection.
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
    /// The fields below are per-instance state that each call overwrites, except the static
    /// column-name cache further down, which every instance shares.
    /// </summary>
    [FormType("1099-OID")]
    [FormYear(2021)]
    [DataOperations]
    public class _1099_OID_DatabaseOperations : IDatabaseOperations
    {
        /// <summary>
        /// Maps Id to the caller's own object, and holds only the items of the most recent Select,
        /// Update or Delete, because FillDictionary replaces it each time and Insert never touches
        /// it.
        /// </summary>
        Dictionary<long, I_1099_OID> _IdDataObjectDict = new Dictionary<long, I_1099_OID>();
        Dictionary<Guid, I_1099_OID> _ObjectIdDataObjectDict = new Dictionary<Guid, I_1099_OID>();
        /// <summary>
        /// Both values are only referenced here. This class opens the connection when it finds it
        /// Closed but never closes or disposes it, and a null transaction means commands run
        /// outside any transaction.
        /// </summary>
        private SqlConnection _connection = null;
        private SqlTransaction _transaction = null;
        private Func<string, string> _encrypt = null;
        private Func<string, string> _decrypt = null;

        public void SetEncryptionMethods(Func<string, string> encrypt, Func<string, string> decrypt)
        {
            _encrypt = encrypt;
            _decrypt = decrypt;
        }

        /// <summary>
        /// Must run before any other operation, since CheckConnection throws while the connection
        /// is still null; calling it again simply redirects later commands to the new connection
        /// and transaction.
        /// </summary>
        public void SetConnection(IDatabaseConnection connection)
        {
            _connection = connection.Connection;
            _transaction = connection.Transaction;
        }

        public DatabaseOperationResult Select(List<object> dataItems)
        {
            CheckConnection();
            var sql = GetSelectSql();
            // The index has to exist before the query so returned rows can be routed back to their
            // objects. Duplicate Ids make ToDictionary throw here, outside ExecuteData's try, so
            // the caller gets an exception rather than a failed result.
            FillDictionary(ChangeListType(dataItems));
            // ChangeListType is evaluated a second time, giving a new list that holds the same
            // object references as the one just indexed.
            return ExecuteData(ChangeListType(dataItems), sql);
        }

        public DatabaseOperationResult Insert(List<object> dataItems)
        {
            CheckConnection();
            var sql = GetInsertSql();
            return ExecuteSql(ChangeListType(dataItems), sql);
        }

        /// <summary>
        /// Overwrites every mapped column of each existing row whose Id matches an item, writing
        /// NULL wherever the property is null. Items without a matching row are passed over without
        /// error.
        /// </summary>
        public DatabaseOperationResult Update(List<object> dataItems)
        {
            CheckConnection();
            var sql = GetUpdateSql();
            // Rebuilds the Id index; as in Select, duplicate Ids throw ArgumentException here
            // before any SQL is sent.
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

        private List<I_1099_OID> ChangeListType(List<object> objects)
        {
            var t = typeof(I_1099_OID);
            return objects
                .Where(q => t.IsAssignableFrom(q.GetType()))
                .Select(q => { return (I_1099_OID) q; }).ToList();
        }

        /// <summary>
        /// Applies the same filter as ChangeListType but without the cast, so a caller can see
        /// which of its objects this class would act on.
        /// </summary>
        public List<object> ExtractOperableItems(List<object> objects)
        {
            var t = typeof(I_1099_OID);
            return objects
                .Where(q => t.IsAssignableFrom(q.GetType()))
                .ToList();
        }

        /// <summary>
        /// Guards only against SetConnection never having been called; the connection's open or
        /// closed state is handled later by the execute methods.
        /// </summary>
        private void CheckConnection()
        {
            if (_connection == null) { throw new Exception("SetConnection must be called before other methods"); }
        }

        private void ClearDictionaries()
        {
            _IdDataObjectDict.Clear();
        }

        /// <summary>
        /// Two items sharing an Id make ToDictionary throw ArgumentException; the field then still
        /// holds the previous dictionary, which has just been emptied.
        /// </summary>
        private void FillDictionary(List<I_1099_OID> dataItems)
        {
            ClearDictionaries();
            _IdDataObjectDict = dataItems.ToDictionary(x => x.Id, x => x);
        }

        /// <summary>
        /// Runs a query that returns rows and copies each row onto the object with the same Id from
        /// _IdDataObjectDict, so FillDictionary must already have run with the same items. Any
        /// exception thrown by the query or the mapping becomes a result of (false, exception,
        /// sql).
        /// </summary>
        private DatabaseOperationResult ExecuteData(List<I_1099_OID> dataItems, string sql)
        {
            // Only a Closed connection is opened, and it stays open afterwards so later calls
            // reuse it.
            if (_connection.State is ConnectionState.Closed) { _connection.Open(); }
            using (SqlCommand cmd = new SqlCommand())
            {
                // A command on a connection with a pending local transaction must carry that
                // transaction, or SqlClient refuses to execute it.
                if (_transaction != null) { cmd.Transaction = _transaction; }
                cmd.Connection = _connection;
                cmd.CommandType = CommandType.Text;
                cmd.CommandText = sql;
                // Built outside the try block, so a failure here, including the column-name query
                // it triggers, propagates as an exception instead of a failed result.
                DataTable parameter = GetDataIntoTableValue(dataItems);
                // Structured makes @rows a table-valued parameter, and TypeName must name the
                // server table type. The DataTable's columns are matched to that type by position,
                // which is why the column list is read in column_id order.
                SqlParameter tableParameter = new SqlParameter("@rows", SqlDbType.Structured)
                    { Value = parameter, TypeName = "Forms2021.1099-OID_tbl" };
                cmd.Parameters.Add(tableParameter);
                try
                {
                    using (SqlDataAdapter dataAdapter = new SqlDataAdapter(cmd))
                    {
                        DataSet dataSet = new DataSet();
                        // The SELECT produces one result set, which Fill loads as Tables[0]; an
                        // empty @rows just gives a table with no rows.
                        dataAdapter.Fill(dataSet);
                        DataTable table = dataSet.Tables[0];
                        // Rows are applied one at a time, so if a later row fails, objects mapped
                        // from earlier rows already hold their new values.
                        foreach (DataRow row in table.Rows)
                        {
                            var result = FindDataObjectUsingDataRow(row);
                            // A returned Id missing from the index aborts the loop; the catch
                            // below turns the exception into a failed result.
                            if (result is null) { throw new Exception("Value not found when mapping results"); }
                            FillObjectFromDataRow(row, result);
                        }
                    }
                    return new DatabaseOperationResult(true, null, "");
                }
                catch (Exception ex)
                {
                    // The generated SQL is returned together with the exception so the caller can
                    // see which statement failed.
                    return new DatabaseOperationResult(false, ex, sql);
                }
            }
        }

        /// <summary>
        /// Looks up the caller's object by the row's Id, returning null rather than throwing when
        /// it is absent so ExecuteData can raise its own message.
        /// </summary>
        private I_1099_OID FindDataObjectUsingDataRow(DataRow row)
        {
            // Unboxing to Int64 needs the Id column to arrive as bigint; any other type, or
            // DBNull, throws InvalidCastException.
            var id = (Int64)row["Id"];
            if (_IdDataObjectDict.ContainsKey(id))
            {
                return _IdDataObjectDict[id];
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Copies every column the table type defines from the result row into the matching
        /// property. Properties whose column is not in the type keep their in-memory values.
        /// Field&lt;T&gt; turns DBNull into null for the nullable bool, decimal and string targets.
        /// </summary>
        private void FillObjectFromDataRow(DataRow row, I_1099_OID dataObject)
        {
            // After the first call this is served from the static cache, so calling it once per
            // row adds no round trip.
            List<string> parameterList = GetTableParameterColumnNames("Forms2021",
                "1099-OID_tbl");
            HashSet<string> parameters = new HashSet<string>();
            foreach (var p in parameterList) { parameters.Add(p); }
            // Writes back the same Id that was used to find this object.
            dataObject.Id = (Int64)row["Id"];
                                    // Each check depends on GetSelectSql having selected exactly
                                    // the columns in this list, so every name tested here exists
                                    // in the row.
                                    if (parameters.Contains("VOID_")) { dataObject.VOID_ = row.Field<bool?>("VOID_"); }
            if (parameters.Contains("calendar_year_")) { dataObject.calendar_year_ = row.Field<string>("calendar_year_"); }
            if (parameters.Contains("PAYERS_phone_")) { dataObject.PAYERS_phone_ = row.Field<string>("PAYERS_phone_"); }
            if (parameters.Contains("CORRECTED_")) { dataObject.CORRECTED_ = row.Field<bool?>("CORRECTED_"); }
            if (parameters.Contains("PAYERS_name1_")) { dataObject.PAYERS_name1_ = row.Field<string>("PAYERS_name1_"); }
            if (parameters.Contains("PAYERS_city_")) { dataObject.PAYERS_city_ = row.Field<string>("PAYERS_city_"); }
            if (parameters.Contains("PAYERS_state_")) { dataObject.PAYERS_state_ = row.Field<string>("PAYERS_state_"); }
            if (parameters.Contains("PAYERS_country_")) { dataObject.PAYERS_country_ = row.Field<string>("PAYERS_country_"); }
            if (parameters.Contains("PAYERS_postal_code_")) { dataObject.PAYERS_postal_code_ = row.Field<string>("PAYERS_postal_code_"); }
            if (parameters.Contains("PAYERS_telephone_number_")) { dataObject.PAYERS_telephone_number_ = row.Field<string>("PAYERS_telephone_number_"); }
            if (parameters.Contains("PAYERS_TIN_")) { dataObject.PAYERS_TIN_ = row.Field<string>("PAYERS_TIN_"); }
            if (parameters.Contains("RECIPIENTS_TIN_")) { dataObject.RECIPIENTS_TIN_ = row.Field<string>("RECIPIENTS_TIN_"); }
            if (parameters.Contains("RECIPIENTS_name1_")) { dataObject.RECIPIENTS_name1_ = row.Field<string>("RECIPIENTS_name1_"); }
            if (parameters.Contains("RECIPIENTS_name2_")) { dataObject.RECIPIENTS_name2_ = row.Field<string>("RECIPIENTS_name2_"); }
            if (parameters.Contains("RECIPIENTS_address2_")) { dataObject.RECIPIENTS_address2_ = row.Field<string>("RECIPIENTS_address2_"); }
            if (parameters.Contains("RECIPIENTS_address1_")) { dataObject.RECIPIENTS_address1_ = row.Field<string>("RECIPIENTS_address1_"); }
            if (parameters.Contains("RECIPIENTS_city_")) { dataObject.RECIPIENTS_city_ = row.Field<string>("RECIPIENTS_city_"); }
            if (parameters.Contains("RECIPIENTS_state_")) { dataObject.RECIPIENTS_state_ = row.Field<string>("RECIPIENTS_state_"); }
            if (parameters.Contains("RECIPIENTS_country_")) { dataObject.RECIPIENTS_country_ = row.Field<string>("RECIPIENTS_country_"); }
            if (parameters.Contains("RECIPIENTS_ZIP_")) { dataObject.RECIPIENTS_ZIP_ = row.Field<string>("RECIPIENTS_ZIP_"); }
            if (parameters.Contains("Account_number_")) { dataObject.Account_number_ = row.Field<string>("Account_number_"); }
            // This column name is spelled identically in the property, the four SQL builders and
            // the DataRow lookups; renaming it means changing all of them together with the table
            // and table type.
            if (parameters.Contains("FATCA_filiing_requirement_")) { dataObject.FATCA_filiing_requirement_ = row.Field<bool?>("FATCA_filiing_requirement_"); }
            if (parameters.Contains("_2nd_TIN_not_")) { dataObject._2nd_TIN_not_ = row.Field<bool?>("_2nd_TIN_not_"); }
            if (parameters.Contains("State_identification_b_")) { dataObject.State_identification_b_ = row.Field<string>("State_identification_b_"); }
            if (parameters.Contains("State_identification_a_")) { dataObject.State_identification_a_ = row.Field<string>("State_identification_a_"); }
            // Field<decimal?> needs the column's CLR type to be decimal, which is how SqlClient
            // returns decimal, numeric and money columns; a float column would throw
            // InvalidCastException.
            if (parameters.Contains("State_tax_withheld_a_")) { dataObject.State_tax_withheld_a_ = row.Field<decimal?>("State_tax_withheld_a_"); }
            if (parameters.Contains("State_tax_withheld_b_")) { dataObject.State_tax_withheld_b_ = row.Field<decimal?>("State_tax_withheld_b_"); }
            if (parameters.Contains("Issue_discount_")) { dataObject.Issue_discount_ = row.Field<decimal?>("Issue_discount_"); }
            if (parameters.Contains("periodic_interest_")) { dataObject.periodic_interest_ = row.Field<decimal?>("periodic_interest_"); }
            if (parameters.Contains("Fed_incometax_withheld_")) { dataObject.Fed_incometax_withheld_ = row.Field<decimal?>("Fed_incometax_withheld_"); }
            if (parameters.Contains("early_withdrawal_penalty_")) { dataObject.early_withdrawal_penalty_ = row.Field<decimal?>("early_withdrawal_penalty_"); }
            if (parameters.Contains("Acquisition_premium_")) { dataObject.Acquisition_premium_ = row.Field<decimal?>("Acquisition_premium_"); }
            if (parameters.Contains("Market_discount_")) { dataObject.Market_discount_ = row.Field<decimal?>("Market_discount_"); }
            if (parameters.Contains("Discount_USTreasury_obligations_")) { dataObject.Discount_USTreasury_obligations_ = row.Field<decimal?>("Discount_USTreasury_obligations_"); }
            if (parameters.Contains("Investment_expenses_")) { dataObject.Investment_expenses_ = row.Field<decimal?>("Investment_expenses_"); }
            if (parameters.Contains("Bond_premium_")) { dataObject.Bond_premium_ = row.Field<decimal?>("Bond_premium_"); }
            if (parameters.Contains("Tax_exempt_OID_")) { dataObject.Tax_exempt_OID_ = row.Field<decimal?>("Tax_exempt_OID_"); }
            if (parameters.Contains("State_a2_")) { dataObject.State_a2_ = row.Field<string>("State_a2_"); }
            if (parameters.Contains("State_b2_")) { dataObject.State_b2_ = row.Field<string>("State_b2_"); }
            if (parameters.Contains("Description_")) { dataObject.Description_ = row.Field<string>("Description_"); }
            if (parameters.Contains("PAYERS_email_")) { dataObject.PAYERS_email_ = row.Field<string>("PAYERS_email_"); }
            if (parameters.Contains("RECIPIENTS_email_")) { dataObject.RECIPIENTS_email_ = row.Field<string>("RECIPIENTS_email_"); }
            if (parameters.Contains("RECIPIENTS_phone_")) { dataObject.RECIPIENTS_phone_ = row.Field<string>("RECIPIENTS_phone_"); }
            if (parameters.Contains("PAYERS_street_address1_")) { dataObject.PAYERS_street_address1_ = row.Field<string>("PAYERS_street_address1_"); }
            if (parameters.Contains("PAYERS_street_address2_")) { dataObject.PAYERS_street_address2_ = row.Field<string>("PAYERS_street_address2_"); }
        }

        /// <summary>
        /// Sets up the command the same way ExecuteData does but runs it with ExecuteNonQuery and
        /// ignores the affected-row count, so a statement that matched zero rows still counts as
        /// success.
        /// </summary>
        private DatabaseOperationResult ExecuteSql(List<I_1099_OID> dataItems, string sql)
        {
            // Opened only when Closed and then left open, as in ExecuteData.
            if (_connection.State is ConnectionState.Closed) { _connection.Open(); }
            using (SqlCommand cmd = new SqlCommand())
            {
                if (_transaction != null) { cmd.Transaction = _transaction; }
                cmd.Connection = _connection;
                cmd.CommandType = CommandType.Text;
                cmd.CommandText = sql;
                DataTable parameter = GetDataIntoTableValue(dataItems);
                SqlParameter tableParameter = new SqlParameter("@rows", SqlDbType.Structured)
                    { Value = parameter, TypeName = "Forms2021.1099-OID_tbl" };
                cmd.Parameters.Add(tableParameter);
                try
                {
                    cmd.ExecuteNonQuery();
                    return new DatabaseOperationResult(true, null, "");
                }
                catch (Exception ex)
                {
                    return new DatabaseOperationResult(false, ex, sql);
                }
            }
        }

        private DataTable GetDataIntoTableValue(List<I_1099_OID> dataItems)
        {
            DataTable retVal = new DataTable();
            // The columns hold text: amounts and dates are written in the invariant culture, which the server reads.
            retVal.ColumnChanging += (sender, e) => e.ProposedValue = (e.ProposedValue as IFormattable)?.ToString(null, System.Globalization.CultureInfo.InvariantCulture) ?? e.ProposedValue;
            List<string> parameterList = GetTableParameterColumnNames("Forms2021",
                "1099-OID_tbl");
            HashSet<string> parameters = new HashSet<string>();
            // The set turns each per-property check below into a constant-time lookup. Columns
            // that nothing below assigns stay DBNull in every new row.
            foreach (var p in parameterList) { retVal.Columns.Add(p); parameters.Add(p); }
            foreach (var dataObject in dataItems)
            {
                var dr = retVal.NewRow();
                // Id is written unconditionally, so the table type must have an Id column; if the
                // catalog query found no columns at all, this indexer throws ArgumentException.
                dr["Id"] = dataObject.Id;
                                                // An empty nullable value is written as DBNull.Value
                                                // so the table-type column receives SQL NULL; a null
                                                // VOID_, for example, arrives as NULL, while a set
                                                // value is stored as text.
                                                if (parameters.Contains("VOID_"))
                {
                    if (dataObject.VOID_.HasValue) { dr["VOID_"] = dataObject.VOID_; }
                    else { dr["VOID_"] = DBNull.Value; }
                }

                if (parameters.Contains("CORRECTED_"))
                {
                    if (dataObject.CORRECTED_.HasValue) { dr["CORRECTED_"] = dataObject.CORRECTED_; }
                    else { dr["CORRECTED_"] = DBNull.Value; }
                }

                // Reference-type properties are assigned directly, without the HasValue check that
                // the nullable properties go through.
                if (parameters.Contains("PAYERS_name1_")) { dr["PAYERS_name1_"] = dataObject.PAYERS_name1_; }
                if (parameters.Contains("PAYERS_city_")) { dr["PAYERS_city_"] = dataObject.PAYERS_city_; }
                if (parameters.Contains("PAYERS_state_")) { dr["PAYERS_state_"] = dataObject.PAYERS_state_; }
                if (parameters.Contains("PAYERS_country_")) { dr["PAYERS_country_"] = dataObject.PAYERS_country_; }
                if (parameters.Contains("PAYERS_postal_code_")) { dr["PAYERS_postal_code_"] = dataObject.PAYERS_postal_code_; }
                if (parameters.Contains("PAYERS_telephone_number_")) { dr["PAYERS_telephone_number_"] = dataObject.PAYERS_telephone_number_; }
                if (parameters.Contains("PAYERS_TIN_")) { dr["PAYERS_TIN_"] = dataObject.PAYERS_TIN_; }
                if (parameters.Contains("RECIPIENTS_TIN_")) { dr["RECIPIENTS_TIN_"] = dataObject.RECIPIENTS_TIN_; }
                if (parameters.Contains("RECIPIENTS_name1_")) { dr["RECIPIENTS_name1_"] = dataObject.RECIPIENTS_name1_; }
                if (parameters.Contains("RECIPIENTS_name2_")) { dr["RECIPIENTS_name2_"] = dataObject.RECIPIENTS_name2_; }
                if (parameters.Contains("RECIPIENTS_address2_")) { dr["RECIPIENTS_address2_"] = dataObject.RECIPIENTS_address2_; }
                if (parameters.Contains("RECIPIENTS_address1_")) { dr["RECIPIENTS_address1_"] = dataObject.RECIPIENTS_address1_; }
                if (parameters.Contains("RECIPIENTS_city_")) { dr["RECIPIENTS_city_"] = dataObject.RECIPIENTS_city_; }
                if (parameters.Contains("RECIPIENTS_state_")) { dr["RECIPIENTS_state_"] = dataObject.RECIPIENTS_state_; }
                if (parameters.Contains("RECIPIENTS_country_")) { dr["RECIPIENTS_country_"] = dataObject.RECIPIENTS_country_; }
                if (parameters.Contains("RECIPIENTS_ZIP_")) { dr["RECIPIENTS_ZIP_"] = dataObject.RECIPIENTS_ZIP_; }
                if (parameters.Contains("Account_number_")) { dr["Account_number_"] = dataObject.Account_number_; }
                if (parameters.Contains("FATCA_filiing_requirement_"))
                {
                    if (dataObject.FATCA_filiing_requirement_.HasValue) { dr["FATCA_filiing_requirement_"] = dataObject.FATCA_filiing_requirement_; }
                    else { dr["FATCA_filiing_requirement_"] = DBNull.Value; }
                }

                if (parameters.Contains("_2nd_TIN_not_"))
                {
                    if (dataObject._2nd_TIN_not_.HasValue) { dr["_2nd_TIN_not_"] = dataObject._2nd_TIN_not_; }
                    else { dr["_2nd_TIN_not_"] = DBNull.Value; }
                }

                if (parameters.Contains("State_identification_b_")) { dr["State_identification_b_"] = dataObject.State_identification_b_; }
                if (parameters.Contains("State_identification_a_")) { dr["State_identification_a_"] = dataObject.State_identification_a_; }
                if (parameters.Contains("State_tax_withheld_a_"))
                {
                    if (dataObject.State_tax_withheld_a_.HasValue) { dr["State_tax_withheld_a_"] = dataObject.State_tax_withheld_a_; }
                    else { dr["State_tax_withheld_a_"] = DBNull.Value; }
                }

                if (parameters.Contains("State_tax_withheld_b_"))
                {
                    if (dataObject.State_tax_withheld_b_.HasValue) { dr["State_tax_withheld_b_"] = dataObject.State_tax_withheld_b_; }
                    else { dr["State_tax_withheld_b_"] = DBNull.Value; }
                }

                // A decimal passes through the ColumnChanging handler and is stored in invariant
                // form, so 1234.5 is sent as "1234.5" even under a culture that writes "1234,5".
                if (parameters.Contains("Issue_discount_"))
                {
                    if (dataObject.Issue_discount_.HasValue) { dr["Issue_discount_"] = dataObject.Issue_discount_; }
                    else { dr["Issue_discount_"] = DBNull.Value; }
                }

                if (parameters.Contains("periodic_interest_"))
                {
                    if (dataObject.periodic_interest_.HasValue) { dr["periodic_interest_"] = dataObject.periodic_interest_; }
                    else { dr["periodic_interest_"] = DBNull.Value; }
                }

                if (parameters.Contains("Fed_incometax_withheld_"))
                {
                    if (dataObject.Fed_incometax_withheld_.HasValue) { dr["Fed_incometax_withheld_"] = dataObject.Fed_incometax_withheld_; }
                    else { dr["Fed_incometax_withheld_"] = DBNull.Value; }
                }

                if (parameters.Contains("early_withdrawal_penalty_"))
                {
                    if (dataObject.early_withdrawal_penalty_.HasValue) { dr["early_withdrawal_penalty_"] = dataObject.early_withdrawal_penalty_; }
                    else { dr["early_withdrawal_penalty_"] = DBNull.Value; }
                }

                if (parameters.Contains("Acquisition_premium_"))
                {
                    if (dataObject.Acquisition_premium_.HasValue) { dr["Acquisition_premium_"] = dataObject.Acquisition_premium_; }
                    else { dr["Acquisition_premium_"] = DBNull.Value; }
                }

                if (parameters.Contains("Market_discount_"))
                {
                    if (dataObject.Market_discount_.HasValue) { dr["Market_discount_"] = dataObject.Market_discount_; }
                    else { dr["Market_discount_"] = DBNull.Value; }
                }

                if (parameters.Contains("Discount_USTreasury_obligations_"))
                {
                    if (dataObject.Discount_USTreasury_obligations_.HasValue) { dr["Discount_USTreasury_obligations_"] = dataObject.Discount_USTreasury_obligations_; }
                    else { dr["Discount_USTreasury_obligations_"] = DBNull.Value; }
                }

                if (parameters.Contains("Investment_expenses_"))
                {
                    if (dataObject.Investment_expenses_.HasValue) { dr["Investment_expenses_"] = dataObject.Investment_expenses_; }
                    else { dr["Investment_expenses_"] = DBNull.Value; }
                }

                if (parameters.Contains("Bond_premium_"))
                {
                    if (dataObject.Bond_premium_.HasValue) { dr["Bond_premium_"] = dataObject.Bond_premium_; }
                    else { dr["Bond_premium_"] = DBNull.Value; }
                }

                if (parameters.Contains("Tax_exempt_OID_"))
                {
                    if (dataObject.Tax_exempt_OID_.HasValue) { dr["Tax_exempt_OID_"] = dataObject.Tax_exempt_OID_; }
                    else { dr["Tax_exempt_OID_"] = DBNull.Value; }
                }

                if (parameters.Contains("State_a2_")) { dr["State_a2_"] = dataObject.State_a2_; }
                if (parameters.Contains("State_b2_")) { dr["State_b2_"] = dataObject.State_b2_; }
                if (parameters.Contains("Description_")) { dr["Description_"] = dataObject.Description_; }
                if (parameters.Contains("PAYERS_email_")) { dr["PAYERS_email_"] = dataObject.PAYERS_email_; }
                if (parameters.Contains("RECIPIENTS_email_")) { dr["RECIPIENTS_email_"] = dataObject.RECIPIENTS_email_; }
                if (parameters.Contains("RECIPIENTS_phone_")) { dr["RECIPIENTS_phone_"] = dataObject.RECIPIENTS_phone_; }
                if (parameters.Contains("PAYERS_street_address1_")) { dr["PAYERS_street_address1_"] = dataObject.PAYERS_street_address1_; }
                if (parameters.Contains("PAYERS_street_address2_")) { dr["PAYERS_street_address2_"] = dataObject.PAYERS_street_address2_; }
                // These two columns are assigned last, which is harmless because DataRow columns
                // are addressed by name here and the DataTable's positional order was already
                // fixed when the columns were added.
                if (parameters.Contains("calendar_year_")) { dr["calendar_year_"] = dataObject.calendar_year_; }
                if (parameters.Contains("PAYERS_phone_")) { dr["PAYERS_phone_"] = dataObject.PAYERS_phone_; }
                // Rows are added in list order; every statement joins on Id, so this order has no
                // effect on what the server does.
                retVal.Rows.Add(dr);
            }

            return retVal;
        }

        private string GetInsertSql()
        {
            List<string> parameterList = GetTableParameterColumnNames("Forms2021",
                "1099-OID_tbl");
            HashSet<string> parameters = new HashSet<string>();
            foreach (var p in parameterList) { parameters.Add(p); }
            string retVal = "INSERT INTO [Forms2021].[1099-OID] (";
            string end = ") SELECT ";
            // Id is always included, so both lists are non-empty when their trailing separators
            // are trimmed below.
            retVal += "[Id], "; end += "[Id], ";
            if (parameters.Contains("VOID_")) { retVal += "[VOID_], "; end += "[VOID_], "; }
            if (parameters.Contains("CORRECTED_")) { retVal += "[CORRECTED_], "; end += "[CORRECTED_], "; }
            if (parameters.Contains("PAYERS_name1_")) { retVal += "[PAYERS_name1_], "; end += "[PAYERS_name1_], "; }
            if (parameters.Contains("PAYERS_city_")) { retVal += "[PAYERS_city_], "; end += "[PAYERS_city_], "; }
            if (parameters.Contains("PAYERS_state_")) { retVal += "[PAYERS_state_], "; end += "[PAYERS_state_], "; }
            if (parameters.Contains("PAYERS_country_")) { retVal += "[PAYERS_country_], "; end += "[PAYERS_country_], "; }
            if (parameters.Contains("PAYERS_postal_code_")) { retVal += "[PAYERS_postal_code_], "; end += "[PAYERS_postal_code_], "; }
            if (parameters.Contains("PAYERS_telephone_number_")) { retVal += "[PAYERS_telephone_number_], "; end += "[PAYERS_telephone_number_], "; }
            if (parameters.Contains("PAYERS_TIN_")) { retVal += "[PAYERS_TIN_], "; end += "[PAYERS_TIN_], "; }
            if (parameters.Contains("RECIPIENTS_TIN_")) { retVal += "[RECIPIENTS_TIN_], "; end += "[RECIPIENTS_TIN_], "; }
            if (parameters.Contains("RECIPIENTS_name1_")) { retVal += "[RECIPIENTS_name1_], "; end += "[RECIPIENTS_name1_], "; }
            if (parameters.Contains("RECIPIENTS_name2_")) { retVal += "[RECIPIENTS_name2_], "; end += "[RECIPIENTS_name2_], "; }
            if (parameters.Contains("RECIPIENTS_address2_")) { retVal += "[RECIPIENTS_address2_], "; end += "[RECIPIENTS_address2_], "; }
            if (parameters.Contains("RECIPIENTS_address1_")) { retVal += "[RECIPIENTS_address1_], "; end += "[RECIPIENTS_address1_], "; }
            if (parameters.Contains("RECIPIENTS_city_")) { retVal += "[RECIPIENTS_city_], "; end += "[RECIPIENTS_city_], "; }
            if (parameters.Contains("RECIPIENTS_state_")) { retVal += "[RECIPIENTS_state_], "; end += "[RECIPIENTS_state_], "; }
            if (parameters.Contains("RECIPIENTS_country_")) { retVal += "[RECIPIENTS_country_], "; end += "[RECIPIENTS_country_], "; }
            if (parameters.Contains("RECIPIENTS_ZIP_")) { retVal += "[RECIPIENTS_ZIP_], "; end += "[RECIPIENTS_ZIP_], "; }
            if (parameters.Contains("Account_number_")) { retVal += "[Account_number_], "; end += "[Account_number_], "; }
            if (parameters.Contains("FATCA_filiing_requirement_")) { retVal += "[FATCA_filiing_requirement_], "; end += "[FATCA_filiing_requirement_], "; }
            if (parameters.Contains("_2nd_TIN_not_")) { retVal += "[_2nd_TIN_not_], "; end += "[_2nd_TIN_not_], "; }
            if (parameters.Contains("State_identification_b_")) { retVal += "[State_identification_b_], "; end += "[State_identification_b_], "; }
            if (parameters.Contains("State_identification_a_")) { retVal += "[State_identification_a_], "; end += "[State_identification_a_], "; }
            if (parameters.Contains("State_tax_withheld_a_")) { retVal += "[State_tax_withheld_a_], "; end += "[State_tax_withheld_a_], "; }
            if (parameters.Contains("State_tax_withheld_b_")) { retVal += "[State_tax_withheld_b_], "; end += "[State_tax_withheld_b_], "; }
            if (parameters.Contains("Issue_discount_")) { retVal += "[Issue_discount_], "; end += "[Issue_discount_], "; }
            if (parameters.Contains("periodic_interest_")) { retVal += "[periodic_interest_], "; end += "[periodic_interest_], "; }
            if (parameters.Contains("Fed_incometax_withheld_")) { retVal += "[Fed_incometax_withheld_], "; end += "[Fed_incometax_withheld_], "; }
            if (parameters.Contains("early_withdrawal_penalty_")) { retVal += "[early_withdrawal_penalty_], "; end += "[early_withdrawal_penalty_], "; }
            if (parameters.Contains("Acquisition_premium_")) { retVal += "[Acquisition_premium_], "; end += "[Acquisition_premium_], "; }
            if (parameters.Contains("Market_discount_")) { retVal += "[Market_discount_], "; end += "[Market_discount_], "; }
            if (parameters.Contains("Discount_USTreasury_obligations_")) { retVal += "[Discount_USTreasury_obligations_], "; end += "[Discount_USTreasury_obligations_], "; }
            if (parameters.Contains("Investment_expenses_")) { retVal += "[Investment_expenses_], "; end += "[Investment_expenses_], "; }
            if (parameters.Contains("Bond_premium_")) { retVal += "[Bond_premium_], "; end += "[Bond_premium_], "; }
            if (parameters.Contains("Tax_exempt_OID_")) { retVal += "[Tax_exempt_OID_], "; end += "[Tax_exempt_OID_], "; }
            if (parameters.Contains("State_a2_")) { retVal += "[State_a2_], "; end += "[State_a2_], "; }
            if (parameters.Contains("State_b2_")) { retVal += "[State_b2_], "; end += "[State_b2_], "; }
            if (parameters.Contains("Description_")) { retVal += "[Description_], "; end += "[Description_], "; }
            if (parameters.Contains("PAYERS_email_")) { retVal += "[PAYERS_email_], "; end += "[PAYERS_email_], "; }
            if (parameters.Contains("RECIPIENTS_email_")) { retVal += "[RECIPIENTS_email_], "; end += "[RECIPIENTS_email_], "; }
            if (parameters.Contains("RECIPIENTS_phone_")) { retVal += "[RECIPIENTS_phone_], "; end += "[RECIPIENTS_phone_], "; }
            if (parameters.Contains("PAYERS_street_address1_")) { retVal += "[PAYERS_street_address1_], "; end += "[PAYERS_street_address1_], "; }
            if (parameters.Contains("PAYERS_street_address2_")) { retVal += "[PAYERS_street_address2_], "; end += "[PAYERS_street_address2_], "; }
            if (parameters.Contains("calendar_year_")) { retVal += "[calendar_year_], "; end += "[calendar_year_], "; }
            if (parameters.Contains("PAYERS_phone_")) { retVal += "[PAYERS_phone_], "; end += "[PAYERS_phone_], "; }
                            // Every column was appended with a trailing ", ", so cutting two
                            // characters from each list removes only the last one, turning
                            // "[VOID_], " into "[VOID_]".
                            retVal = retVal.Substring(0, retVal.Length - 2);
            end = end.Substring(0, end.Length - 2);
            string sql = retVal + end + " FROM @rows";
            return sql;
        }

        private string GetUpdateSql()
        {
            List<string> parameterList = GetTableParameterColumnNames("Forms2021",
                "1099-OID_tbl");
            HashSet<string> parameters = new HashSet<string>();
            foreach (var p in parameterList) { parameters.Add(p); }
            string retVal = "UPDATE a SET ";
            string end = " FROM [Forms2021].[1099-OID] a INNER JOIN @rows "
                + "b ";
            string where = "ON a.[Id] = b.Id";
            if (parameters.Contains("VOID_")) { retVal += "a.[VOID_] = b.[VOID_], "; }
            if (parameters.Contains("CORRECTED_")) { retVal += "a.[CORRECTED_] = b.[CORRECTED_], "; }
            if (parameters.Contains("PAYERS_name1_")) { retVal += "a.[PAYERS_name1_] = b.[PAYERS_name1_], "; }
            if (parameters.Contains("PAYERS_city_")) { retVal += "a.[PAYERS_city_] = b.[PAYERS_city_], "; }
            if (parameters.Contains("PAYERS_state_")) { retVal += "a.[PAYERS_state_] = b.[PAYERS_state_], "; }
            if (parameters.Contains("PAYERS_country_")) { retVal += "a.[PAYERS_country_] = b.[PAYERS_country_], "; }
            if (parameters.Contains("PAYERS_postal_code_")) { retVal += "a.[PAYERS_postal_code_] = b.[PAYERS_postal_code_], "; }
            if (parameters.Contains("PAYERS_telephone_number_")) { retVal += "a.[PAYERS_telephone_number_] = b.[PAYERS_telephone_number_], "; }
            if (parameters.Contains("PAYERS_TIN_")) { retVal += "a.[PAYERS_TIN_] = b.[PAYERS_TIN_], "; }
            if (parameters.Contains("RECIPIENTS_TIN_")) { retVal += "a.[RECIPIENTS_TIN_] = b.[RECIPIENTS_TIN_], "; }
            if (parameters.Contains("RECIPIENTS_name1_")) { retVal += "a.[RECIPIENTS_name1_] = b.[RECIPIENTS_name1_], "; }
            if (parameters.Contains("RECIPIENTS_name2_")) { retVal += "a.[RECIPIENTS_name2_] = b.[RECIPIENTS_name2_], "; }
            if (parameters.Contains("RECIPIENTS_address2_")) { retVal += "a.[RECIPIENTS_address2_] = b.[RECIPIENTS_address2_], "; }
            if (parameters.Contains("RECIPIENTS_address1_")) { retVal += "a.[RECIPIENTS_address1_] = b.[RECIPIENTS_address1_], "; }
            if (parameters.Contains("RECIPIENTS_city_")) { retVal += "a.[RECIPIENTS_city_] = b.[RECIPIENTS_city_], "; }
            if (parameters.Contains("RECIPIENTS_state_")) { retVal += "a.[RECIPIENTS_state_] = b.[RECIPIENTS_state_], "; }
            if (parameters.Contains("RECIPIENTS_country_")) { retVal += "a.[RECIPIENTS_country_] = b.[RECIPIENTS_country_], "; }
            if (parameters.Contains("RECIPIENTS_ZIP_")) { retVal += "a.[RECIPIENTS_ZIP_] = b.[RECIPIENTS_ZIP_], "; }
            if (parameters.Contains("Account_number_")) { retVal += "a.[Account_number_] = b.[Account_number_], "; }
            if (parameters.Contains("FATCA_filiing_requirement_")) { retVal += "a.[FATCA_filiing_requirement_] = b.[FATCA_filiing_requirement_], "; }
            if (parameters.Contains("_2nd_TIN_not_")) { retVal += "a.[_2nd_TIN_not_] = b.[_2nd_TIN_not_], "; }
            if (parameters.Contains("State_identification_b_")) { retVal += "a.[State_identification_b_] = b.[State_identification_b_], "; }
            if (parameters.Contains("State_identification_a_")) { retVal += "a.[State_identification_a_] = b.[State_identification_a_], "; }
            if (parameters.Contains("State_tax_withheld_a_")) { retVal += "a.[State_tax_withheld_a_] = b.[State_tax_withheld_a_], "; }
            if (parameters.Contains("State_tax_withheld_b_")) { retVal += "a.[State_tax_withheld_b_] = b.[State_tax_withheld_b_], "; }
            if (parameters.Contains("Issue_discount_")) { retVal += "a.[Issue_discount_] = b.[Issue_discount_], "; }
            if (parameters.Contains("periodic_interest_")) { retVal += "a.[periodic_interest_] = b.[periodic_interest_], "; }
            if (parameters.Contains("Fed_incometax_withheld_")) { retVal += "a.[Fed_incometax_withheld_] = b.[Fed_incometax_withheld_], "; }
            if (parameters.Contains("early_withdrawal_penalty_")) { retVal += "a.[early_withdrawal_penalty_] = b.[early_withdrawal_penalty_], "; }
            if (parameters.Contains("Acquisition_premium_")) { retVal += "a.[Acquisition_premium_] = b.[Acquisition_premium_], "; }
            if (parameters.Contains("Market_discount_")) { retVal += "a.[Market_discount_] = b.[Market_discount_], "; }
            if (parameters.Contains("Discount_USTreasury_obligations_")) { retVal += "a.[Discount_USTreasury_obligations_] = b.[Discount_USTreasury_obligations_], "; }
            if (parameters.Contains("Investment_expenses_")) { retVal += "a.[Investment_expenses_] = b.[Investment_expenses_], "; }
            if (parameters.Contains("Bond_premium_")) { retVal += "a.[Bond_premium_] = b.[Bond_premium_], "; }
            if (parameters.Contains("Tax_exempt_OID_")) { retVal += "a.[Tax_exempt_OID_] = b.[Tax_exempt_OID_], "; }
            if (parameters.Contains("State_a2_")) { retVal += "a.[State_a2_] = b.[State_a2_], "; }
            if (parameters.Contains("State_b2_")) { retVal += "a.[State_b2_] = b.[State_b2_], "; }
            if (parameters.Contains("Description_")) { retVal += "a.[Description_] = b.[Description_], "; }
            if (parameters.Contains("PAYERS_email_")) { retVal += "a.[PAYERS_email_] = b.[PAYERS_email_], "; }
            if (parameters.Contains("RECIPIENTS_email_")) { retVal += "a.[RECIPIENTS_email_] = b.[RECIPIENTS_email_], "; }
            if (parameters.Contains("RECIPIENTS_phone_")) { retVal += "a.[RECIPIENTS_phone_] = b.[RECIPIENTS_phone_], "; }
            if (parameters.Contains("PAYERS_street_address1_")) { retVal += "a.[PAYERS_street_address1_] = b.[PAYERS_street_address1_], "; }
            if (parameters.Contains("PAYERS_street_address2_")) { retVal += "a.[PAYERS_street_address2_] = b.[PAYERS_street_address2_], "; }
            if (parameters.Contains("calendar_year_")) { retVal += "a.[calendar_year_] = b.[calendar_year_], "; }
            if (parameters.Contains("PAYERS_phone_")) { retVal += "a.[PAYERS_phone_] = b.[PAYERS_phone_], "; }
            // Removes the ", " left by the last assignment appended above.
            retVal = retVal.Substring(0, retVal.Length - 2);
            string final = retVal + end + where;
            return final;
        }

        private string GetSelectSql()
        {
            List<string> parameterList = GetTableParameterColumnNames("Forms2021",
                "1099-OID_tbl");
            HashSet<string> parameters = new HashSet<string>();
            foreach (var p in parameterList) { parameters.Add(p); }
            // Columns come from alias a, the stored table, so the values returned are the
            // database's and not the ones sent in @rows.
            string retVal = "SELECT a.[Id], ";
            string end = " FROM [Forms2021].[1099-OID] a INNER JOIN @rows "
                + "b ";
            string where = "ON a.[Id] = b.Id";
            if (parameters.Contains("VOID_")) { retVal += "a.[VOID_], "; }
            if (parameters.Contains("CORRECTED_")) { retVal += "a.[CORRECTED_], "; }
            if (parameters.Contains("PAYERS_name1_")) { retVal += "a.[PAYERS_name1_], "; }
            if (parameters.Contains("PAYERS_city_")) { retVal += "a.[PAYERS_city_], "; }
            if (parameters.Contains("PAYERS_state_")) { retVal += "a.[PAYERS_state_], "; }
            if (parameters.Contains("PAYERS_country_")) { retVal += "a.[PAYERS_country_], "; }
            if (parameters.Contains("PAYERS_postal_code_")) { retVal += "a.[PAYERS_postal_code_], "; }
            if (parameters.Contains("PAYERS_telephone_number_")) { retVal += "a.[PAYERS_telephone_number_], "; }
            if (parameters.Contains("PAYERS_TIN_")) { retVal += "a.[PAYERS_TIN_], "; }
            if (parameters.Contains("RECIPIENTS_TIN_")) { retVal += "a.[RECIPIENTS_TIN_], "; }
            if (parameters.Contains("RECIPIENTS_name1_")) { retVal += "a.[RECIPIENTS_name1_], "; }
            if (parameters.Contains("RECIPIENTS_name2_")) { retVal += "a.[RECIPIENTS_name2_], "; }
            if (parameters.Contains("RECIPIENTS_address2_")) { retVal += "a.[RECIPIENTS_address2_], "; }
            if (parameters.Contains("RECIPIENTS_address1_")) { retVal += "a.[RECIPIENTS_address1_], "; }
            if (parameters.Contains("RECIPIENTS_city_")) { retVal += "a.[RECIPIENTS_city_], "; }
            if (parameters.Contains("RECIPIENTS_state_")) { retVal += "a.[RECIPIENTS_state_], "; }
            if (parameters.Contains("RECIPIENTS_country_")) { retVal += "a.[RECIPIENTS_country_], "; }
            if (parameters.Contains("RECIPIENTS_ZIP_")) { retVal += "a.[RECIPIENTS_ZIP_], "; }
            if (parameters.Contains("Account_number_")) { retVal += "a.[Account_number_], "; }
            if (parameters.Contains("FATCA_filiing_requirement_")) { retVal += "a.[FATCA_filiing_requirement_], "; }
            if (parameters.Contains("_2nd_TIN_not_")) { retVal += "a.[_2nd_TIN_not_], "; }
            if (parameters.Contains("State_identification_b_")) { retVal += "a.[State_identification_b_], "; }
            if (parameters.Contains("State_identification_a_")) { retVal += "a.[State_identification_a_], "; }
            if (parameters.Contains("State_tax_withheld_a_")) { retVal += "a.[State_tax_withheld_a_], "; }
            if (parameters.Contains("State_tax_withheld_b_")) { retVal += "a.[State_tax_withheld_b_], "; }
            if (parameters.Contains("Issue_discount_")) { retVal += "a.[Issue_discount_], "; }
            if (parameters.Contains("periodic_interest_")) { retVal += "a.[periodic_interest_], "; }
            if (parameters.Contains("Fed_incometax_withheld_")) { retVal += "a.[Fed_incometax_withheld_], "; }
            if (parameters.Contains("early_withdrawal_penalty_")) { retVal += "a.[early_withdrawal_penalty_], "; }
            if (parameters.Contains("Acquisition_premium_")) { retVal += "a.[Acquisition_premium_], "; }
            if (parameters.Contains("Market_discount_")) { retVal += "a.[Market_discount_], "; }
            if (parameters.Contains("Discount_USTreasury_obligations_")) { retVal += "a.[Discount_USTreasury_obligations_], "; }
            if (parameters.Contains("Investment_expenses_")) { retVal += "a.[Investment_expenses_], "; }
            if (parameters.Contains("Bond_premium_")) { retVal += "a.[Bond_premium_], "; }
            if (parameters.Contains("Tax_exempt_OID_")) { retVal += "a.[Tax_exempt_OID_], "; }
            if (parameters.Contains("State_a2_")) { retVal += "a.[State_a2_], "; }
            if (parameters.Contains("State_b2_")) { retVal += "a.[State_b2_], "; }
            if (parameters.Contains("Description_")) { retVal += "a.[Description_], "; }
            if (parameters.Contains("PAYERS_email_")) { retVal += "a.[PAYERS_email_], "; }
            if (parameters.Contains("RECIPIENTS_email_")) { retVal += "a.[RECIPIENTS_email_], "; }
            if (parameters.Contains("RECIPIENTS_phone_")) { retVal += "a.[RECIPIENTS_phone_], "; }
            if (parameters.Contains("PAYERS_street_address1_")) { retVal += "a.[PAYERS_street_address1_], "; }
            if (parameters.Contains("PAYERS_street_address2_")) { retVal += "a.[PAYERS_street_address2_], "; }
            if (parameters.Contains("calendar_year_")) { retVal += "a.[calendar_year_], "; }
            if (parameters.Contains("PAYERS_phone_")) { retVal += "a.[PAYERS_phone_], "; }
            // When no optional column matched, this trims "SELECT a.[Id], " to "SELECT a.[Id]".
            retVal = retVal.Substring(0, retVal.Length - 2);
            string final = retVal + end + where;
            return final;
        }

        private string GetDeleteSql()
        {
            string delete = "DELETE a ";
            string from = "FROM [Forms2021].[1099-OID] a INNER JOIN @rows "
                + "b ";
            string where = "ON a.[Id] = b.Id";
            string sql = delete + from + where;
            return sql;
        }

        /// <summary>
        /// Static, so every instance of this class shares one list. Once it is filled, it is
        /// returned without looking at the schemaName and tableTypeName arguments; every call in
        /// this class passes the same pair.
        /// </summary>
        static List<string> _tableColumnNames = new List<string>();
        /// <summary>
        /// This runs an SQL query to try and determine the columns that are in the tables which can be added to the SqlParameter.
        /// The goal of it is to prevent insert, select and update SQL from being sent an invalid field which will cause a sql
        /// exception to be thrown.
        /// </summary>
        public List<string> GetTableParameterColumnNames(string schemaName, string tableTypeName)
        {
            // Any non-empty cache wins, so a table type changed on the server is not seen while
            // this list stays loaded; a query that found no columns is tried again on the next
            // call.
            if (_tableColumnNames.Count != 0) { return _tableColumnNames; }
            // The catalog query needs an open connection even when it runs before any data command
            // has opened one.
            if (_connection.State is ConnectionState.Closed) { _connection.Open(); }
            List<string> retVal = new List<string>();
            // This SQL Query will pull the list of parameters that a table uses.
            string sql = @"SELECT c.name AS ColumnName
                FROM sys.table_types tt
                	INNER JOIN sys.columns c ON c.object_id = tt.type_table_object_id
                	INNER JOIN sys.schemas s ON tt.schema_id=s.schema_id
                WHERE tt.name=@tableTypeName
                	AND s.name=@schemaName
                	ORDER BY tt.name, c.column_id";
            using (SqlCommand cmd = new SqlCommand())
            {
                // Enlisted in the pending transaction for the same reason as the data commands.
                if (_transaction != null) { cmd.Transaction = _transaction; }
                cmd.Connection = _connection;
                cmd.CommandType = CommandType.Text;
                cmd.CommandText = sql;
                // The names are bound as parameters that match @tableTypeName and @schemaName in
                // the query text, rather than being spliced into it.
                cmd.Parameters.AddWithValue("tableTypeName", tableTypeName);
                cmd.Parameters.AddWithValue("schemaName", schemaName);
                using (SqlDataAdapter dataAdapter = new SqlDataAdapter(cmd))
                {
                    DataSet dataSet = new DataSet();
                    dataAdapter.Fill(dataSet);
                    // The query returns one result set with a single ColumnName column, whose rows
                    // are already in column_id order.
                    DataTable table = dataSet.Tables[0];
                    foreach (DataRow dr in table.Rows)
                    {
                        retVal.Add(dr["ColumnName"].ToString());
                    }
                }
            }
            // Stored only after the whole query has succeeded, so a failed query leaves the cache
            // empty and the next call retries.
            _tableColumnNames = retVal;
            return retVal;
        }
    }
}
