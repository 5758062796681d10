/*
 * Reads and writes 2021 W-2G form objects against the SQL Server table [Forms2021].[W-2G], sending
 * each batch as a single table-valued parameter named @rows. Each public operation first keeps
 * only the IW_2G items. It then builds its SQL from the column list of the table type
 * Forms2021.W-2G_tbl, turns the items into a DataTable with GetDataIntoTableValue and runs one
 * command. Select also copies the returned columns back into the same objects, matched by Id
 * through a dictionary filled just before the query. SetConnection has to be called first, and the
 * column list is read from the server once and kept in a static field shared by every instance.
 * Errors raised while the command runs or while results are mapped come back as a
 * DatabaseOperationResult; errors raised before that point propagate.
 */
using System;
using System.Collections.Generic;
using FireFormInterfaces;
using System.Data.SqlClient;
using System.Data;
using System.Linq;
using FireFormInterfaces.Forms2021;

namespace RalriTo.Forms2021
{
    /// <summary>
    /// Tagged as the 2021 W-2G data operations. The instance holds the connection, the optional
    /// transaction and the Id map that Select, Update and Delete rebuild, so two operations running
    /// at once on one instance would replace each other's map.
    /// </summary>
    [FormType("W-2G"), FormYear(2021), DataOperations]
    public class W_2G_DatabaseOperations : IDatabaseOperations
    {
        /// <summary>
        /// Leaves every field unset; SetConnection has to follow before Select, Insert, Update or
        /// Delete, which otherwise throw from CheckConnection.
        /// </summary>
        public W_2G_DatabaseOperations() { }

        /// <summary>
        /// Taken from the IDatabaseConnection in SetConnection. It is opened on demand when found
        /// Closed and is left open afterwards.
        /// </summary>
        private SqlConnection _connection;
        /// <summary>
        /// Optional. When null, commands run outside any transaction; otherwise every command built
        /// in this class is enlisted in it.
        /// </summary>
        private SqlTransaction _transaction;
        private Func<string, string> _encrypt;
        private Func<string, string> _decrypt;
        /// <summary>
        /// Column names of the table type in declaration order, cached after the first lookup that
        /// returns any. Because the field is static, the cache is shared by all instances and by
        /// calls with different schema or type arguments.
        /// </summary>
        private static List<string> _tableColumnNames = new List<string>();

        /// <summary>
        /// Maps Id to the caller's object, so rows returned by Select are written into the objects
        /// that were passed in. Each Select, Update and Delete replaces the map rather than merging
        /// into it.
        /// </summary>
        private Dictionary<long, IW_2G> _IdDataObjectDict = new Dictionary<long, IW_2G>();
        private Dictionary<Guid, IW_2G> _ObjectIdDataObjectDict = new Dictionary<Guid, IW_2G>();


        private delegate void SetSqlParameters(SqlParameterCollection parameters, IW_2G data);

        public void SetEncryptionMethods(Func<string, string> encrypt, Func<string, string> decrypt)
        {
            _encrypt = encrypt;
            _decrypt = decrypt;
        }

        /// <summary>
        /// Copies the connection and the transaction out of the wrapper. A null Connection is not
        /// noticed here; CheckConnection rejects it on the next operation.
        /// </summary>
        public void SetConnection(IDatabaseConnection connection)
        {
            _connection = connection.Connection;
            _transaction = connection.Transaction;
        }

        #region Database Operations

        public DatabaseOperationResult Select(List<object> dataItems)
        {
            CheckConnection();
            var sql = GetSelectSql();
            // Must run before ExecuteData, which looks objects up by Id in this map. Duplicate Ids
            // make ToDictionary throw here, before any SQL runs, and that exception is not turned
            // into a result.
            FillDictionary(ChangeListType(dataItems));
            return ExecuteData(ChangeListType(dataItems), sql);
        }

        /// <summary>
        /// Inserts each IW_2G item under its own Id value, which the generated statement writes
        /// explicitly. The Id map is not rebuilt here, so duplicate Ids in the list are left for
        /// the server to accept or reject.
        /// </summary>
        public DatabaseOperationResult Insert(List<object> dataItems)
        {
            CheckConnection();
            var sql = GetInsertSql();
            return ExecuteSql(ChangeListType(dataItems), sql);
        }

        /// <summary>
        /// Overwrites every known column of the stored rows whose Id matches an input object.
        /// Properties that are null are written as NULL, and Id itself is only used to match rows.
        /// </summary>
        public DatabaseOperationResult Update(List<object> dataItems)
        {
            CheckConnection();
            var sql = GetUpdateSql();
            // As in Select, duplicate Ids throw here before the command is sent.
            FillDictionary(ChangeListType(dataItems));
            return ExecuteSql(ChangeListType(dataItems), sql);
        }

        public DatabaseOperationResult Delete(List<object> dataItems)
        {
            CheckConnection();
            var sql = GetDeleteSql();
            // Duplicate Ids throw here as well, even though the delete statement never consults
            // the map.
            FillDictionary(ChangeListType(dataItems));
            return ExecuteSql(ChangeListType(dataItems), sql);
        }

        #endregion
        #region Table Functions

        private List<IW_2G> ChangeListType(List<object> objects)
        {
            var type = typeof(IW_2G);
            return objects.Where(q => type.IsAssignableFrom(q.GetType())).Select(q => (IW_2G)q).ToList();
        }

        /// <summary>
        /// Applies the same filter as ChangeListType but returns the items uncast, so a caller can
        /// see which objects this class would act on.
        /// </summary>
        public List<object> ExtractOperableItems(List<object> objects)
        {
            var type = typeof(IW_2G);
            return objects.Where(q => type.IsAssignableFrom(q.GetType())).ToList();
        }

        /// <summary>
        /// Guards only against a missing connection; it checks neither the connection state nor the
        /// transaction.
        /// </summary>
        private void CheckConnection()
        {
            if (_connection != null) { }
            else throw new Exception("SetConnection must be called before other methods");
        }
        #endregion
        #region Dictionaries

        /// <summary>
        /// Clears only the Id map.
        /// </summary>
        private void ClearDictionaries()
        {
            _IdDataObjectDict.Clear();
        }

        private void FillDictionary(List<IW_2G> dataItems)
        {
            ClearDictionaries();
            // ToDictionary builds a fresh dictionary that replaces the cleared one. For items with
            // Ids 5, 7 and 5 it throws ArgumentException on the second 5.
            _IdDataObjectDict = dataItems.ToDictionary(x => x.Id, x => x);
        }

        #endregion
        #region Data Actions

        private DatabaseOperationResult ExecuteData(List<IW_2G> dataItems, string sql)
        {
            // Only the Closed state triggers Open, and the connection stays open after the
            // command.
            if (_connection.State == ConnectionState.Closed)
            {
                _connection.Open();
            }

            using (SqlCommand command = new SqlCommand())
            {
                if (_transaction != null)
                {
                    command.Transaction = _transaction;
                }
                command.Connection = _connection;
                command.CommandType = CommandType.Text;
                command.CommandText = sql;

                // The whole list goes into one table, so a batch of any size costs a single
                // command.
                var table = GetDataIntoTableValue(dataItems);
                // The structured parameter has to name the server's table type exactly, including
                // its schema, or the server rejects the command.
                var parameter = new SqlParameter("@rows", SqlDbType.Structured) { Value = table, TypeName = "Forms2021.W-2G_tbl" };

                command.Parameters.Add(parameter);

                try
                {
                    // Fill finds the connection already open and leaves it open. Only the first
                    // result set, Tables[0], is read.
                    using (var adapter = new System.Data.SqlClient.SqlDataAdapter(command))
                    {
                        // Init objects
                        var dataSet = new DataSet();

                        // Fill dataset
                        adapter.Fill(dataSet);

                        // Get data table
                        var dataTable = dataSet.Tables[0];

                        // Fill objects
                        foreach (DataRow row in dataTable.Rows)
                        {
                            // A returned Id missing from the map throws below. Rows handled
                            // earlier in the loop have already been written into their objects, so
                            // a failure can leave the batch partly refreshed.
                            var obj = FindDataObjectUsingDataRow(row);

                            if (obj == null)
                            {
                                // Thrown inside the try, so it reaches the caller as a failed
                                // result that carries this exception and the SQL text.
                                throw new Exception("Value not found when mapping results");
                            }

                            FillObjectFromDataRow(row, obj);
                        }
                    }

                    // A success result carries no exception and an empty SQL string.
                    return new DatabaseOperationResult(true, null, "");
                }
                catch (Exception ex)
                {
                    // Failures in Fill or in mapping become a failed result holding the exception
                    // and the SQL that was run. Opening the connection, the metadata lookup and
                    // building the DataTable all happen before the try, so their errors propagate
                    // instead.
                    return new DatabaseOperationResult(false, ex, sql);
                }
            }
        }

        /// <summary>
        /// Returns the caller's object for the row's Id, or null when the map has no such key.
        /// </summary>
        private IW_2G FindDataObjectUsingDataRow(DataRow row)
        {
            // Unboxes straight to long, so the Id column has to come back as a 64-bit integer
            // (bigint); any other type throws InvalidCastException.
            long id = (long)row["Id"];
            if (_IdDataObjectDict.ContainsKey(id))
            {
                return _IdDataObjectDict[id];
            }
            else
                return null;
        }

        /// <summary>
        /// Copies each known column into the object when the table type has that column. The row
        /// comes from GetSelectSql, which selects exactly the same set of names, so each name
        /// tested here is present in the row.
        /// </summary>
        private void FillObjectFromDataRow(DataRow row, IW_2G dataObject)
        {
            // GetSelectSql has already filled the static cache, so calling this once per row does
            // not query the server again.
            List<string> columns = GetTableParameterColumnNames("Forms2021", "W-2G_tbl");
            HashSet<string> columnsHash = new HashSet<string>();
            foreach (var c in columns) { columnsHash.Add(c); }

            var id = (long)row["Id"];
            // Writes the Id back, although it already equals the key that found this object.
            dataObject.Id = id;
            // Field<bool?> turns DBNull into null, so a NULL column clears the property rather
            // than keeping its old value. The string, decimal? and DateTime? fields below behave
            // the same way.
            if (columnsHash.Contains("VOID_")) { dataObject.VOID_ = row.Field<bool?>("VOID_"); }
            if (columnsHash.Contains("For_calendar_year_")) { dataObject.For_calendar_year_ = row.Field<string>("For_calendar_year_"); }
            if (columnsHash.Contains("CORRECTED_")) { dataObject.CORRECTED_ = row.Field<bool?>("CORRECTED_"); }
            if (columnsHash.Contains("Payer_phone_")) { dataObject.Payer_phone_ = row.Field<string>("Payer_phone_"); }
            if (columnsHash.Contains("WINNERS_name1_")) { dataObject.WINNERS_name1_ = row.Field<string>("WINNERS_name1_"); }
            if (columnsHash.Contains("Recipient_phone_")) { dataObject.Recipient_phone_ = row.Field<string>("Recipient_phone_"); }
            if (columnsHash.Contains("WINNERS_name2_")) { dataObject.WINNERS_name2_ = row.Field<string>("WINNERS_name2_"); }
            if (columnsHash.Contains("WINNERS_city_")) { dataObject.WINNERS_city_ = row.Field<string>("WINNERS_city_"); }
            if (columnsHash.Contains("WINNERS_state_")) { dataObject.WINNERS_state_ = row.Field<string>("WINNERS_state_"); }
            if (columnsHash.Contains("Payer_email_")) { dataObject.Payer_email_ = row.Field<string>("Payer_email_"); }
            if (columnsHash.Contains("WINNERS_country_")) { dataObject.WINNERS_country_ = row.Field<string>("WINNERS_country_"); }
            if (columnsHash.Contains("Recipient_email_")) { dataObject.Recipient_email_ = row.Field<string>("Recipient_email_"); }
            if (columnsHash.Contains("WINNERS_ZIP_")) { dataObject.WINNERS_ZIP_ = row.Field<string>("WINNERS_ZIP_"); }
            if (columnsHash.Contains("WINNERS_street_address1_")) { dataObject.WINNERS_street_address1_ = row.Field<string>("WINNERS_street_address1_"); }
            if (columnsHash.Contains("Type_of_wager_")) { dataObject.Type_of_wager_ = row.Field<string>("Type_of_wager_"); }
            if (columnsHash.Contains("WINNERS_street_address2_")) { dataObject.WINNERS_street_address2_ = row.Field<string>("WINNERS_street_address2_"); }
            // Field<decimal?> needs the value to arrive as System.Decimal. A column of another
            // numeric type throws InvalidCastException, which ExecuteData reports as a failed
            // result.
            if (columnsHash.Contains("Federal_income_tax_withheld_")) { dataObject.Federal_income_tax_withheld_ = row.Field<decimal?>("Federal_income_tax_withheld_"); }
            if (columnsHash.Contains("Race_")) { dataObject.Race_ = row.Field<string>("Race_"); }
            if (columnsHash.Contains("Transaction_")) { dataObject.Transaction_ = row.Field<string>("Transaction_"); }
            if (columnsHash.Contains("Winners_TIN_")) { dataObject.Winners_TIN_ = row.Field<string>("Winners_TIN_"); }
            if (columnsHash.Contains("Cashier_")) { dataObject.Cashier_ = row.Field<string>("Cashier_"); }
            if (columnsHash.Contains("Window_")) { dataObject.Window_ = row.Field<string>("Window_"); }
            if (columnsHash.Contains("Second_ID_")) { dataObject.Second_ID_ = row.Field<string>("Second_ID_"); }
            if (columnsHash.Contains("First_ID_")) { dataObject.First_ID_ = row.Field<string>("First_ID_"); }
            if (columnsHash.Contains("Winnings_identical_wagers_")) { dataObject.Winnings_identical_wagers_ = row.Field<decimal?>("Winnings_identical_wagers_"); }
            if (columnsHash.Contains("State_winnings_")) { dataObject.State_winnings_ = row.Field<decimal?>("State_winnings_"); }
            if (columnsHash.Contains("Local_winnings_")) { dataObject.Local_winnings_ = row.Field<decimal?>("Local_winnings_"); }
            if (columnsHash.Contains("Name_of_Locality_")) { dataObject.Name_of_Locality_ = row.Field<string>("Name_of_Locality_"); }
            if (columnsHash.Contains("State_income_tax_withheld_")) { dataObject.State_income_tax_withheld_ = row.Field<decimal?>("State_income_tax_withheld_"); }
            if (columnsHash.Contains("Local_income_tax_withheld_")) { dataObject.Local_income_tax_withheld_ = row.Field<decimal?>("Local_income_tax_withheld_"); }
            if (columnsHash.Contains("Reportable_winnings_")) { dataObject.Reportable_winnings_ = row.Field<decimal?>("Reportable_winnings_"); }
            // Date_won_ has to arrive as DateTime; SQL date, datetime and datetime2 columns all
            // do.
            if (columnsHash.Contains("Date_won_")) { dataObject.Date_won_ = row.Field<DateTime?>("Date_won_"); }
            if (columnsHash.Contains("PAYERS_Federal_TIN_")) { dataObject.PAYERS_Federal_TIN_ = row.Field<string>("PAYERS_Federal_TIN_"); }
            if (columnsHash.Contains("PAYERS_Telephone_number_")) { dataObject.PAYERS_Telephone_number_ = row.Field<string>("PAYERS_Telephone_number_"); }
            if (columnsHash.Contains("WINNERS_street_address_")) { dataObject.WINNERS_street_address_ = row.Field<string>("WINNERS_street_address_"); }
            if (columnsHash.Contains("PAYERS_name1_")) { dataObject.PAYERS_name1_ = row.Field<string>("PAYERS_name1_"); }
            if (columnsHash.Contains("PAYERS_city_")) { dataObject.PAYERS_city_ = row.Field<string>("PAYERS_city_"); }
            if (columnsHash.Contains("PAYERS_state_")) { dataObject.PAYERS_state_ = row.Field<string>("PAYERS_state_"); }
            if (columnsHash.Contains("PAYERS_country_")) { dataObject.PAYERS_country_ = row.Field<string>("PAYERS_country_"); }
            if (columnsHash.Contains("PAYERS_postal_code_")) { dataObject.PAYERS_postal_code_ = row.Field<string>("PAYERS_postal_code_"); }
            if (columnsHash.Contains("State_")) { dataObject.State_ = row.Field<string>("State_"); }
            if (columnsHash.Contains("State_identification_no_")) { dataObject.State_identification_no_ = row.Field<string>("State_identification_no_"); }
            if (columnsHash.Contains("PAYERS_street_address1_")) { dataObject.PAYERS_street_address1_ = row.Field<string>("PAYERS_street_address1_"); }
            if (columnsHash.Contains("PAYERS_street_address2_")) { dataObject.PAYERS_street_address2_ = row.Field<string>("PAYERS_street_address2_"); }
            if (columnsHash.Contains("PAYERS_email_")) { dataObject.PAYERS_email_ = row.Field<string>("PAYERS_email_"); }
            if (columnsHash.Contains("WINNERS_email_")) { dataObject.WINNERS_email_ = row.Field<string>("WINNERS_email_"); }
            if (columnsHash.Contains("WINNERS_phone_")) { dataObject.WINNERS_phone_ = row.Field<string>("WINNERS_phone_"); }
        }

        private DatabaseOperationResult ExecuteSql(List<IW_2G> dataItems, string sql)
        {
            // As in ExecuteData, only the Closed state triggers Open.
            if (_connection.State == ConnectionState.Closed)
            {
                _connection.Open();
            }

            using (SqlCommand command = new SqlCommand())
            {
                if (_transaction != null)
                {
                    command.Transaction = _transaction;
                }
                command.Connection = _connection;
                command.CommandType = CommandType.Text;
                command.CommandText = sql;

                var table = GetDataIntoTableValue(dataItems);
                var parameter = new SqlParameter("@rows", SqlDbType.Structured) { Value = table, TypeName = "Forms2021.W-2G_tbl" };

                command.Parameters.Add(parameter);

                try
                {
                    // The affected-row count is discarded, so an Update or Delete that matches no
                    // Id still reports success.
                    command.ExecuteNonQuery();
                    return new DatabaseOperationResult(true, null, "");
                }
                catch (Exception ex)
                {
                    return new DatabaseOperationResult(false, ex, sql);
                }
            }
        }

        private DataTable GetDataIntoTableValue(List<IW_2G> dataItems)
        {
            DataTable table = new DataTable();
            // The columns hold text: amounts and dates are written in the invariant culture, which the server reads.
            table.ColumnChanging += (sender, e) => e.ProposedValue = (e.ProposedValue as IFormattable)?.ToString(null, System.Globalization.CultureInfo.InvariantCulture) ?? e.ProposedValue;


            // Served from the static cache after the first lookup.
            List<string> colums = GetTableParameterColumnNames("Forms2021", "W-2G_tbl");
            HashSet<string> columnsHash = new HashSet<string>();
            foreach (var c in colums)
            {
                // Columns are added in the cached column_id order, so column k of this table lines
                // up with column k of the table type, because the structured parameter is matched
                // by position. A table-type column not handled below stays null in every row.
                table.Columns.Add(c);
                columnsHash.Add(c);
            }

            foreach (var item in dataItems)
            {
                var row = table.NewRow();
                // Id is set unconditionally, so the table type must have an Id column or this
                // indexer throws ArgumentException. Through the ColumnChanging handler, an Id of
                // 42 is stored as the text "42".
                row["Id"] = item.Id;
                if (columnsHash.Contains("VOID_"))
                {
                    if (item.VOID_ != null)
                    {
                        // Null flags get DBNull explicitly. A bool is not IFormattable, so the
                        // handler hands it to the column unchanged.
                        row["VOID_"] = item.VOID_;
                    }
                    else
                    {
                        row["VOID_"] = DBNull.Value;
                    }

                }
                if (columnsHash.Contains("CORRECTED_"))
                {
                    if (item.CORRECTED_ != null)
                    {
                        row["CORRECTED_"] = item.CORRECTED_;
                    }
                    else
                    {
                        row["CORRECTED_"] = DBNull.Value;
                    }

                }
                if (columnsHash.Contains("WINNERS_name1_")) { row["WINNERS_name1_"] = item.WINNERS_name1_; }
                if (columnsHash.Contains("WINNERS_name2_")) { row["WINNERS_name2_"] = item.WINNERS_name2_; }
                if (columnsHash.Contains("WINNERS_city_")) { row["WINNERS_city_"] = item.WINNERS_city_; }
                if (columnsHash.Contains("WINNERS_state_")) { row["WINNERS_state_"] = item.WINNERS_state_; }
                if (columnsHash.Contains("WINNERS_country_")) { row["WINNERS_country_"] = item.WINNERS_country_; }
                if (columnsHash.Contains("WINNERS_ZIP_")) { row["WINNERS_ZIP_"] = item.WINNERS_ZIP_; }
                if (columnsHash.Contains("Type_of_wager_")) { row["Type_of_wager_"] = item.Type_of_wager_; }
                // Amounts go through the ColumnChanging handler. Even under a German thread
                // culture, 1234.50m is stored as "1234.50" and not "1234,50".
                if (columnsHash.Contains("Federal_income_tax_withheld_")) { row["Federal_income_tax_withheld_"] = item.Federal_income_tax_withheld_; }
                if (columnsHash.Contains("Race_")) { row["Race_"] = item.Race_; }
                if (columnsHash.Contains("Transaction_")) { row["Transaction_"] = item.Transaction_; }
                if (columnsHash.Contains("Winners_TIN_")) { row["Winners_TIN_"] = item.Winners_TIN_; }
                if (columnsHash.Contains("Cashier_")) { row["Cashier_"] = item.Cashier_; }
                if (columnsHash.Contains("Window_")) { row["Window_"] = item.Window_; }
                if (columnsHash.Contains("Second_ID_")) { row["Second_ID_"] = item.Second_ID_; }
                if (columnsHash.Contains("First_ID_")) { row["First_ID_"] = item.First_ID_; }
                if (columnsHash.Contains("Winnings_identical_wagers_")) { row["Winnings_identical_wagers_"] = item.Winnings_identical_wagers_; }
                if (columnsHash.Contains("State_winnings_"))
                {
                    if (item.State_winnings_ != null)
                    {
                        row["State_winnings_"] = item.State_winnings_;
                    }
                    else
                    {
                        row["State_winnings_"] = DBNull.Value;
                    }

                }
                if (columnsHash.Contains("Local_winnings_"))
                {
                    if (item.Local_winnings_ != null)
                    {
                        row["Local_winnings_"] = item.Local_winnings_;
                    }
                    else
                    {
                        row["Local_winnings_"] = DBNull.Value;
                    }

                }
                if (columnsHash.Contains("Name_of_Locality_")) { row["Name_of_Locality_"] = item.Name_of_Locality_; }
                if (columnsHash.Contains("State_income_tax_withheld_"))
                {
                    if (item.State_income_tax_withheld_ != null)
                    {
                        row["State_income_tax_withheld_"] = item.State_income_tax_withheld_;
                    }
                    else
                    {
                        row["State_income_tax_withheld_"] = DBNull.Value;
                    }

                }
                if (columnsHash.Contains("Local_income_tax_withheld_"))
                {
                    if (item.Local_income_tax_withheld_ != null)
                    {
                        row["Local_income_tax_withheld_"] = item.Local_income_tax_withheld_;
                    }
                    else
                    {
                        row["Local_income_tax_withheld_"] = DBNull.Value;
                    }

                }
                if (columnsHash.Contains("Reportable_winnings_")) { row["Reportable_winnings_"] = item.Reportable_winnings_; }
                // A Date_won_ of 15 March 2021 is handed over as "03/15/2021 00:00:00", the
                // invariant general format.
                if (columnsHash.Contains("Date_won_")) { row["Date_won_"] = item.Date_won_; }
                if (columnsHash.Contains("PAYERS_Federal_TIN_")) { row["PAYERS_Federal_TIN_"] = item.PAYERS_Federal_TIN_; }
                if (columnsHash.Contains("PAYERS_Telephone_number_")) { row["PAYERS_Telephone_number_"] = item.PAYERS_Telephone_number_; }
                if (columnsHash.Contains("WINNERS_street_address_")) { row["WINNERS_street_address_"] = item.WINNERS_street_address_; }
                if (columnsHash.Contains("PAYERS_name1_")) { row["PAYERS_name1_"] = item.PAYERS_name1_; }
                if (columnsHash.Contains("PAYERS_city_")) { row["PAYERS_city_"] = item.PAYERS_city_; }
                if (columnsHash.Contains("PAYERS_state_")) { row["PAYERS_state_"] = item.PAYERS_state_; }
                if (columnsHash.Contains("PAYERS_country_")) { row["PAYERS_country_"] = item.PAYERS_country_; }
                if (columnsHash.Contains("PAYERS_postal_code_")) { row["PAYERS_postal_code_"] = item.PAYERS_postal_code_; }
                if (columnsHash.Contains("State_")) { row["State_"] = item.State_; }
                if (columnsHash.Contains("State_identification_no_")) { row["State_identification_no_"] = item.State_identification_no_; }
                if (columnsHash.Contains("PAYERS_street_address1_")) { row["PAYERS_street_address1_"] = item.PAYERS_street_address1_; }
                if (columnsHash.Contains("PAYERS_street_address2_")) { row["PAYERS_street_address2_"] = item.PAYERS_street_address2_; }
                if (columnsHash.Contains("PAYERS_email_")) { row["PAYERS_email_"] = item.PAYERS_email_; }
                if (columnsHash.Contains("WINNERS_email_")) { row["WINNERS_email_"] = item.WINNERS_email_; }
                if (columnsHash.Contains("WINNERS_phone_")) { row["WINNERS_phone_"] = item.WINNERS_phone_; }
                if (columnsHash.Contains("For_calendar_year_")) { row["For_calendar_year_"] = item.For_calendar_year_; }
                if (columnsHash.Contains("Payer_phone_")) { row["Payer_phone_"] = item.Payer_phone_; }
                if (columnsHash.Contains("Recipient_phone_")) { row["Recipient_phone_"] = item.Recipient_phone_; }
                if (columnsHash.Contains("Payer_email_")) { row["Payer_email_"] = item.Payer_email_; }
                if (columnsHash.Contains("Recipient_email_")) { row["Recipient_email_"] = item.Recipient_email_; }
                if (columnsHash.Contains("WINNERS_street_address1_")) { row["WINNERS_street_address1_"] = item.WINNERS_street_address1_; }
                if (columnsHash.Contains("WINNERS_street_address2_")) { row["WINNERS_street_address2_"] = item.WINNERS_street_address2_; }

                table.Rows.Add(row);
            }
            return table;
        }

        private string GetInsertSql()
        {
            List<string> colums = GetTableParameterColumnNames("Forms2021", "W-2G_tbl");
            HashSet<string> columnsHash = new HashSet<string>();
            foreach (var c in colums) { columnsHash.Add(c); }

            string start = "INSERT INTO [Forms2021].[W-2G] (";
            string mid = ") SELECT ";
            // Id leads both lists, so each list ends with ", " and the trim below is safe even
            // when no other column is known.
            start += "[Id], ";
            mid += "[Id], ";
            if (columnsHash.Contains("VOID_")) { start += "[VOID_], "; mid += "[VOID_], "; }
            if (columnsHash.Contains("CORRECTED_")) { start += "[CORRECTED_], "; mid += "[CORRECTED_], "; }
            if (columnsHash.Contains("WINNERS_name1_")) { start += "[WINNERS_name1_], "; mid += "[WINNERS_name1_], "; }
            if (columnsHash.Contains("WINNERS_name2_")) { start += "[WINNERS_name2_], "; mid += "[WINNERS_name2_], "; }
            if (columnsHash.Contains("WINNERS_city_")) { start += "[WINNERS_city_], "; mid += "[WINNERS_city_], "; }
            if (columnsHash.Contains("WINNERS_state_")) { start += "[WINNERS_state_], "; mid += "[WINNERS_state_], "; }
            if (columnsHash.Contains("WINNERS_country_")) { start += "[WINNERS_country_], "; mid += "[WINNERS_country_], "; }
            if (columnsHash.Contains("WINNERS_ZIP_")) { start += "[WINNERS_ZIP_], "; mid += "[WINNERS_ZIP_], "; }
            if (columnsHash.Contains("Type_of_wager_")) { start += "[Type_of_wager_], "; mid += "[Type_of_wager_], "; }
            if (columnsHash.Contains("Federal_income_tax_withheld_")) { start += "[Federal_income_tax_withheld_], "; mid += "[Federal_income_tax_withheld_], "; }
            if (columnsHash.Contains("Race_")) { start += "[Race_], "; mid += "[Race_], "; }
            if (columnsHash.Contains("Transaction_")) { start += "[Transaction_], "; mid += "[Transaction_], "; }
            if (columnsHash.Contains("Winners_TIN_")) { start += "[Winners_TIN_], "; mid += "[Winners_TIN_], "; }
            if (columnsHash.Contains("Cashier_")) { start += "[Cashier_], "; mid += "[Cashier_], "; }
            if (columnsHash.Contains("Window_")) { start += "[Window_], "; mid += "[Window_], "; }
            if (columnsHash.Contains("Second_ID_")) { start += "[Second_ID_], "; mid += "[Second_ID_], "; }
            if (columnsHash.Contains("First_ID_")) { start += "[First_ID_], "; mid += "[First_ID_], "; }
            if (columnsHash.Contains("Winnings_identical_wagers_")) { start += "[Winnings_identical_wagers_], "; mid += "[Winnings_identical_wagers_], "; }
            if (columnsHash.Contains("State_winnings_")) { start += "[State_winnings_], "; mid += "[State_winnings_], "; }
            if (columnsHash.Contains("Local_winnings_")) { start += "[Local_winnings_], "; mid += "[Local_winnings_], "; }
            if (columnsHash.Contains("Name_of_Locality_")) { start += "[Name_of_Locality_], "; mid += "[Name_of_Locality_], "; }
            if (columnsHash.Contains("State_income_tax_withheld_")) { start += "[State_income_tax_withheld_], "; mid += "[State_income_tax_withheld_], "; }
            if (columnsHash.Contains("Local_income_tax_withheld_")) { start += "[Local_income_tax_withheld_], "; mid += "[Local_income_tax_withheld_], "; }
            if (columnsHash.Contains("Reportable_winnings_")) { start += "[Reportable_winnings_], "; mid += "[Reportable_winnings_], "; }
            if (columnsHash.Contains("Date_won_")) { start += "[Date_won_], "; mid += "[Date_won_], "; }
            if (columnsHash.Contains("PAYERS_Federal_TIN_")) { start += "[PAYERS_Federal_TIN_], "; mid += "[PAYERS_Federal_TIN_], "; }
            if (columnsHash.Contains("PAYERS_Telephone_number_")) { start += "[PAYERS_Telephone_number_], "; mid += "[PAYERS_Telephone_number_], "; }
            if (columnsHash.Contains("WINNERS_street_address_")) { start += "[WINNERS_street_address_], "; mid += "[WINNERS_street_address_], "; }
            if (columnsHash.Contains("PAYERS_name1_")) { start += "[PAYERS_name1_], "; mid += "[PAYERS_name1_], "; }
            if (columnsHash.Contains("PAYERS_city_")) { start += "[PAYERS_city_], "; mid += "[PAYERS_city_], "; }
            if (columnsHash.Contains("PAYERS_state_")) { start += "[PAYERS_state_], "; mid += "[PAYERS_state_], "; }
            if (columnsHash.Contains("PAYERS_country_")) { start += "[PAYERS_country_], "; mid += "[PAYERS_country_], "; }
            if (columnsHash.Contains("PAYERS_postal_code_")) { start += "[PAYERS_postal_code_], "; mid += "[PAYERS_postal_code_], "; }
            if (columnsHash.Contains("State_")) { start += "[State_], "; mid += "[State_], "; }
            if (columnsHash.Contains("State_identification_no_")) { start += "[State_identification_no_], "; mid += "[State_identification_no_], "; }
            if (columnsHash.Contains("PAYERS_street_address1_")) { start += "[PAYERS_street_address1_], "; mid += "[PAYERS_street_address1_], "; }
            if (columnsHash.Contains("PAYERS_street_address2_")) { start += "[PAYERS_street_address2_], "; mid += "[PAYERS_street_address2_], "; }
            if (columnsHash.Contains("PAYERS_email_")) { start += "[PAYERS_email_], "; mid += "[PAYERS_email_], "; }
            if (columnsHash.Contains("WINNERS_email_")) { start += "[WINNERS_email_], "; mid += "[WINNERS_email_], "; }
            if (columnsHash.Contains("WINNERS_phone_")) { start += "[WINNERS_phone_], "; mid += "[WINNERS_phone_], "; }
            if (columnsHash.Contains("For_calendar_year_")) { start += "[For_calendar_year_], "; mid += "[For_calendar_year_], "; }
            if (columnsHash.Contains("Payer_phone_")) { start += "[Payer_phone_], "; mid += "[Payer_phone_], "; }
            if (columnsHash.Contains("Recipient_phone_")) { start += "[Recipient_phone_], "; mid += "[Recipient_phone_], "; }
            if (columnsHash.Contains("Payer_email_")) { start += "[Payer_email_], "; mid += "[Payer_email_], "; }
            if (columnsHash.Contains("Recipient_email_")) { start += "[Recipient_email_], "; mid += "[Recipient_email_], "; }
            if (columnsHash.Contains("WINNERS_street_address1_")) { start += "[WINNERS_street_address1_], "; mid += "[WINNERS_street_address1_], "; }
            if (columnsHash.Contains("WINNERS_street_address2_")) { start += "[WINNERS_street_address2_], "; mid += "[WINNERS_street_address2_], "; }

            // Drops the final ", ". When the type has only Id and VOID_, the result is INSERT INTO
            // [Forms2021].[W-2G] ([Id], [VOID_]) SELECT [Id], [VOID_] FROM @rows.
            start = start.Substring(0, start.Length - 2);
            mid = mid.Substring(0, mid.Length - 2);
            string result = start + mid + " FROM @rows";

            return result;
        }

        private string GetUpdateSql()
        {
            List<string> colums = GetTableParameterColumnNames("Forms2021", "W-2G_tbl");
            HashSet<string> columnsHash = new HashSet<string>();
            foreach (var c in colums) { columnsHash.Add(c); }

            string start = "UPDATE a SET ";
            string mid = " FROM [Forms2021].[W-2G] a INNER JOIN @rows b ";
            string end = "ON a.[Id] = b.Id";
            if (columnsHash.Contains("VOID_"))
            {
                start += "a.[VOID_] = b.[VOID_], ";
            }
            if (columnsHash.Contains("CORRECTED_"))
            {
                start += "a.[CORRECTED_] = b.[CORRECTED_], ";
            }
            if (columnsHash.Contains("WINNERS_name1_")) { start += "a.[WINNERS_name1_] = b.[WINNERS_name1_], "; }
            if (columnsHash.Contains("WINNERS_name2_")) { start += "a.[WINNERS_name2_] = b.[WINNERS_name2_], "; }
            if (columnsHash.Contains("WINNERS_city_")) { start += "a.[WINNERS_city_] = b.[WINNERS_city_], "; }
            if (columnsHash.Contains("WINNERS_state_")) { start += "a.[WINNERS_state_] = b.[WINNERS_state_], "; }
            if (columnsHash.Contains("WINNERS_country_")) { start += "a.[WINNERS_country_] = b.[WINNERS_country_], "; }
            if (columnsHash.Contains("WINNERS_ZIP_")) { start += "a.[WINNERS_ZIP_] = b.[WINNERS_ZIP_], "; }
            if (columnsHash.Contains("Type_of_wager_")) { start += "a.[Type_of_wager_] = b.[Type_of_wager_], "; }
            if (columnsHash.Contains("Federal_income_tax_withheld_")) { start += "a.[Federal_income_tax_withheld_] = b.[Federal_income_tax_withheld_], "; }
            if (columnsHash.Contains("Race_")) { start += "a.[Race_] = b.[Race_], "; }
            if (columnsHash.Contains("Transaction_")) { start += "a.[Transaction_] = b.[Transaction_], "; }
            if (columnsHash.Contains("Winners_TIN_")) { start += "a.[Winners_TIN_] = b.[Winners_TIN_], "; }
            if (columnsHash.Contains("Cashier_")) { start += "a.[Cashier_] = b.[Cashier_], "; }
            if (columnsHash.Contains("Window_")) { start += "a.[Window_] = b.[Window_], "; }
            if (columnsHash.Contains("Second_ID_")) { start += "a.[Second_ID_] = b.[Second_ID_], "; }
            if (columnsHash.Contains("First_ID_")) { start += "a.[First_ID_] = b.[First_ID_], "; }
            if (columnsHash.Contains("Winnings_identical_wagers_")) { start += "a.[Winnings_identical_wagers_] = b.[Winnings_identical_wagers_], "; }
            if (columnsHash.Contains("State_winnings_")) { start += "a.[State_winnings_] = b.[State_winnings_], "; }
            if (columnsHash.Contains("Local_winnings_")) { start += "a.[Local_winnings_] = b.[Local_winnings_], "; }
            if (columnsHash.Contains("Name_of_Locality_")) { start += "a.[Name_of_Locality_] = b.[Name_of_Locality_], "; }
            if (columnsHash.Contains("State_income_tax_withheld_")) { start += "a.[State_income_tax_withheld_] = b.[State_income_tax_withheld_], "; }
            if (columnsHash.Contains("Local_income_tax_withheld_")) { start += "a.[Local_income_tax_withheld_] = b.[Local_income_tax_withheld_], "; }
            if (columnsHash.Contains("Reportable_winnings_")) { start += "a.[Reportable_winnings_] = b.[Reportable_winnings_], "; }
            if (columnsHash.Contains("Date_won_")) { start += "a.[Date_won_] = b.[Date_won_], "; }
            if (columnsHash.Contains("PAYERS_Federal_TIN_")) { start += "a.[PAYERS_Federal_TIN_] = b.[PAYERS_Federal_TIN_], "; }
            if (columnsHash.Contains("PAYERS_Telephone_number_")) { start += "a.[PAYERS_Telephone_number_] = b.[PAYERS_Telephone_number_], "; }
            if (columnsHash.Contains("WINNERS_street_address_")) { start += "a.[WINNERS_street_address_] = b.[WINNERS_street_address_], "; }
            if (columnsHash.Contains("PAYERS_name1_")) { start += "a.[PAYERS_name1_] = b.[PAYERS_name1_], "; }
            if (columnsHash.Contains("PAYERS_city_")) { start += "a.[PAYERS_city_] = b.[PAYERS_city_], "; }
            if (columnsHash.Contains("PAYERS_state_")) { start += "a.[PAYERS_state_] = b.[PAYERS_state_], "; }
            if (columnsHash.Contains("PAYERS_country_")) { start += "a.[PAYERS_country_] = b.[PAYERS_country_], "; }
            if (columnsHash.Contains("PAYERS_postal_code_")) { start += "a.[PAYERS_postal_code_] = b.[PAYERS_postal_code_], "; }
            if (columnsHash.Contains("State_")) { start += "a.[State_] = b.[State_], "; }
            if (columnsHash.Contains("State_identification_no_")) { start += "a.[State_identification_no_] = b.[State_identification_no_], "; }
            if (columnsHash.Contains("PAYERS_street_address1_")) { start += "a.[PAYERS_street_address1_] = b.[PAYERS_street_address1_], "; }
            if (columnsHash.Contains("PAYERS_street_address2_")) { start += "a.[PAYERS_street_address2_] = b.[PAYERS_street_address2_], "; }
            if (columnsHash.Contains("PAYERS_email_")) { start += "a.[PAYERS_email_] = b.[PAYERS_email_], "; }
            if (columnsHash.Contains("WINNERS_email_")) { start += "a.[WINNERS_email_] = b.[WINNERS_email_], "; }
            if (columnsHash.Contains("WINNERS_phone_")) { start += "a.[WINNERS_phone_] = b.[WINNERS_phone_], "; }
            if (columnsHash.Contains("For_calendar_year_")) { start += "a.[For_calendar_year_] = b.[For_calendar_year_], "; }
            if (columnsHash.Contains("Payer_phone_")) { start += "a.[Payer_phone_] = b.[Payer_phone_], "; }
            if (columnsHash.Contains("Recipient_phone_")) { start += "a.[Recipient_phone_] = b.[Recipient_phone_], "; }
            if (columnsHash.Contains("Payer_email_")) { start += "a.[Payer_email_] = b.[Payer_email_], "; }
            if (columnsHash.Contains("Recipient_email_")) { start += "a.[Recipient_email_] = b.[Recipient_email_], "; }
            if (columnsHash.Contains("WINNERS_street_address1_")) { start += "a.[WINNERS_street_address1_] = b.[WINNERS_street_address1_], "; }
            if (columnsHash.Contains("WINNERS_street_address2_")) { start += "a.[WINNERS_street_address2_] = b.[WINNERS_street_address2_], "; }
            // Removes the trailing ", ". With only VOID_ known, the text becomes UPDATE a SET
            // a.[VOID_] = b.[VOID_] FROM [Forms2021].[W-2G] a INNER JOIN @rows b ON a.[Id] = b.Id.
            start = start.Substring(0, start.Length - 2);

            string result = start + mid + end;
            return result;
        }

        private string GetSelectSql()
        {
            List<string> colums = GetTableParameterColumnNames("Forms2021", "W-2G_tbl");
            HashSet<string> columnsHash = new HashSet<string>();
            foreach (var c in colums) { columnsHash.Add(c); }

            // a.[Id] leads the list, so the trim below has a trailing ", " to remove, and
            // FindDataObjectUsingDataRow can read Id from every returned row.
            string start = "SELECT a.[Id], ";
            string mid = " FROM [Forms2021].[W-2G] a INNER JOIN @rows b ";
            string end = "ON a.[Id] = b.Id";
            if (columnsHash.Contains("VOID_")) { start += "a.[VOID_], "; }
            if (columnsHash.Contains("CORRECTED_")) { start += "a.[CORRECTED_], "; }
            if (columnsHash.Contains("WINNERS_name1_")) { start += "a.[WINNERS_name1_], "; }
            if (columnsHash.Contains("WINNERS_name2_")) { start += "a.[WINNERS_name2_], "; }
            if (columnsHash.Contains("WINNERS_city_")) { start += "a.[WINNERS_city_], "; }
            if (columnsHash.Contains("WINNERS_state_")) { start += "a.[WINNERS_state_], "; }
            if (columnsHash.Contains("WINNERS_country_")) { start += "a.[WINNERS_country_], "; }
            if (columnsHash.Contains("WINNERS_ZIP_")) { start += "a.[WINNERS_ZIP_], "; }
            if (columnsHash.Contains("Type_of_wager_")) { start += "a.[Type_of_wager_], "; }
            if (columnsHash.Contains("Federal_income_tax_withheld_")) { start += "a.[Federal_income_tax_withheld_], "; }
            if (columnsHash.Contains("Race_")) { start += "a.[Race_], "; }
            if (columnsHash.Contains("Transaction_")) { start += "a.[Transaction_], "; }
            if (columnsHash.Contains("Winners_TIN_")) { start += "a.[Winners_TIN_], "; }
            if (columnsHash.Contains("Cashier_")) { start += "a.[Cashier_], "; }
            if (columnsHash.Contains("Window_")) { start += "a.[Window_], "; }
            if (columnsHash.Contains("Second_ID_")) { start += "a.[Second_ID_], "; }
            if (columnsHash.Contains("First_ID_")) { start += "a.[First_ID_], "; }
            if (columnsHash.Contains("Winnings_identical_wagers_")) { start += "a.[Winnings_identical_wagers_], "; }
            if (columnsHash.Contains("State_winnings_")) { start += "a.[State_winnings_], "; }
            if (columnsHash.Contains("Local_winnings_")) { start += "a.[Local_winnings_], "; }
            if (columnsHash.Contains("Name_of_Locality_")) { start += "a.[Name_of_Locality_], "; }
            if (columnsHash.Contains("State_income_tax_withheld_")) { start += "a.[State_income_tax_withheld_], "; }
            if (columnsHash.Contains("Local_income_tax_withheld_")) { start += "a.[Local_income_tax_withheld_], "; }
            if (columnsHash.Contains("Reportable_winnings_")) { start += "a.[Reportable_winnings_], "; }
            if (columnsHash.Contains("Date_won_")) { start += "a.[Date_won_], "; }
            if (columnsHash.Contains("PAYERS_Federal_TIN_")) { start += "a.[PAYERS_Federal_TIN_], "; }
            if (columnsHash.Contains("PAYERS_Telephone_number_")) { start += "a.[PAYERS_Telephone_number_], "; }
            if (columnsHash.Contains("WINNERS_street_address_")) { start += "a.[WINNERS_street_address_], "; }
            if (columnsHash.Contains("PAYERS_name1_")) { start += "a.[PAYERS_name1_], "; }
            if (columnsHash.Contains("PAYERS_city_")) { start += "a.[PAYERS_city_], "; }
            if (columnsHash.Contains("PAYERS_state_")) { start += "a.[PAYERS_state_], "; }
            if (columnsHash.Contains("PAYERS_country_")) { start += "a.[PAYERS_country_], "; }
            if (columnsHash.Contains("PAYERS_postal_code_")) { start += "a.[PAYERS_postal_code_], "; }
            if (columnsHash.Contains("State_")) { start += "a.[State_], "; }
            if (columnsHash.Contains("State_identification_no_")) { start += "a.[State_identification_no_], "; }
            if (columnsHash.Contains("PAYERS_street_address1_")) { start += "a.[PAYERS_street_address1_], "; }
            if (columnsHash.Contains("PAYERS_street_address2_")) { start += "a.[PAYERS_street_address2_], "; }
            if (columnsHash.Contains("PAYERS_email_")) { start += "a.[PAYERS_email_], "; }
            if (columnsHash.Contains("WINNERS_email_")) { start += "a.[WINNERS_email_], "; }
            if (columnsHash.Contains("WINNERS_phone_")) { start += "a.[WINNERS_phone_], "; }
            if (columnsHash.Contains("For_calendar_year_")) { start += "a.[For_calendar_year_], "; }
            if (columnsHash.Contains("Payer_phone_")) { start += "a.[Payer_phone_], "; }
            if (columnsHash.Contains("Recipient_phone_")) { start += "a.[Recipient_phone_], "; }
            if (columnsHash.Contains("Payer_email_")) { start += "a.[Payer_email_], "; }
            if (columnsHash.Contains("Recipient_email_")) { start += "a.[Recipient_email_], "; }
            if (columnsHash.Contains("WINNERS_street_address1_")) { start += "a.[WINNERS_street_address1_], "; }
            if (columnsHash.Contains("WINNERS_street_address2_")) { start += "a.[WINNERS_street_address2_], "; }
            start = start.Substring(0, start.Length - 2);

            string result = start + mid + end;
            return result;
        }

        /// <summary>
        /// Needs no column list, because the statement uses only b.Id to join each batch row to the
        /// stored row it removes.
        /// </summary>
        private string GetDeleteSql()
        {
            string start = "DELETE a ";
            string mid = "FROM [Forms2021].[W-2G] a INNER JOIN @rows b ";
            string end = "ON a.[Id] = b.Id";

            string result = start + mid + end;
            return result;
        }

        /// <summary>
        /// Returns the column names of the table type schemaName.tableTypeName in column_id order.
        /// It uses _connection without CheckConnection, so SetConnection has to come first or a
        /// NullReferenceException follows.
        /// </summary>
        public List<string> GetTableParameterColumnNames(string schemaName, string tableTypeName)
        {
            // Any non-empty cache is returned whatever the arguments, and it is the cached list
            // object itself, so a caller that changes it changes what every instance sees. An
            // empty lookup is not cached, so the query runs again on the next call.
            if (_tableColumnNames.Count != 0)
            {
                return _tableColumnNames;
            }
            else
            {
                // Opens the connection if it is Closed and leaves it open for the operation that
                // follows.
                if (_connection.State == ConnectionState.Closed)
                {
                    _connection.Open();
                }

                List<string> data = new List<string>();

                // Joins the table type to its columns through type_table_object_id and filters on
                // the type and schema names. Ordering by column_id gives declaration order, which
                // GetDataIntoTableValue relies on.
                string sql =
                    @"SELECT c.name AS ColumnName
                FROM sys.table_types tt
                	INNER JOIN sys.columns c ON c.object_id = tt.type_table_object_id
                	INNER JOIN sys.schemas s ON tt.schema_id=s.schema_id
                WHERE tt.name=@tableTypeName
                	AND s.name=@schemaName
                	ORDER BY tt.name, c.column_id";

                using (SqlCommand command = new SqlCommand())
                {
                    if (_transaction != null)
                    {
                        command.Transaction = _transaction;
                    }
                    command.Connection = _connection;
                    command.CommandType = CommandType.Text;
                    command.CommandText = sql;
                    // The names are bound as parameters rather than spliced into the text, so a
                    // name such as W-2G_tbl needs no quoting.
                    command.Parameters.AddWithValue("tableTypeName", tableTypeName);
                    command.Parameters.AddWithValue("schemaName", schemaName);

                    using (var adapter = new System.Data.SqlClient.SqlDataAdapter(command))
                    {
                        // Init objects
                        var dataSet = new DataSet();

                        // Fill dataset
                        adapter.Fill(dataSet);

                        // Get data table
                        var dataTable = dataSet.Tables[0];
                        foreach (DataRow row in dataTable.Rows)
                        {
                            data.Add(row["ColumnName"].ToString());
                        }
                    }
                }

                // Stored only after the whole result has been read, so an exception during the
                // query leaves the cache empty.
                _tableColumnNames = data;

                return data;
            }
        }

        #endregion
    }
}
