/*
 * Stores, updates, deletes and reloads W-2C correction records in SQL Server. Each operation packs
 * the caller's objects into a table-valued parameter named @rows and runs one set-based statement
 * against [Forms2021].[W-2C]. Each public operation checks the connection and filters the input to
 * IW_2C items. It then builds its SQL from the column list of the Forms2021 "W-2C_tbl" table type,
 * which is read once from the catalog and kept in a static cache, and passes the items and SQL to
 * a shared executor. SetConnection must be called first, while SetEncryptionMethods is optional
 * and decides how the employer tax number and employee social security number are stored and read.
 * Select, Update and Delete rebuild an Id-to-object lookup, which Select uses to copy each
 * returned row into the caller's own instance. Errors from running the statement come back as a
 * failed result, while a missing connection, a failed open, a duplicate Id, a catalog failure or
 * an error while building @rows is thrown.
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
    /// <summary>
    /// The three attributes attach the form code "W-2C", the year 2021 and a data-operations marker
    /// to the class as metadata; no method in this class reads them.
    /// </summary>
    [FormType("W-2C")]
    [FormYear(2021)]
    [DataOperations]
    public class W_2C_DatabaseOperations : IDatabaseOperations
    {
        /// <summary>
        /// Maps Id to the caller's object so that rows returned by a select can be written back
        /// into the same instances. FillDictionary replaces it on each Select, Update and Delete.
        /// </summary>
        private Dictionary<long, IW_2C> _IdDataObjectDict = new Dictionary<long, IW_2C>();
        private Dictionary<Guid, IW_2C> _ObjectIdDataObjectDict = new Dictionary<Guid, IW_2C>();
        /// <summary>
        /// Declared here but not used by any method in this class.
        /// </summary>
        private delegate void SetSqlParameters(SqlParameterCollection parameters, IW_2C data);
        
        /// <summary>
        /// The constructor sets nothing, so a new instance has no connection and no encryption
        /// functions until SetConnection and SetEncryptionMethods are called.
        /// </summary>
        public W_2C_DatabaseOperations()
        {
        }

        #region Interface methods


        /// <summary>
        /// Null until SetConnection runs. CheckConnection tests this field at the start of every
        /// public operation, and every command built in this class runs on it.
        /// </summary>
        private SqlConnection _connection;
        /// <summary>
        /// May stay null for work outside a transaction; when set, ExecuteData, ExecuteSql and the
        /// catalog query all attach it to their commands.
        /// </summary>
        private SqlTransaction _transaction;
        /// <summary>
        /// When set, the employer tax number and the employee social security number are written in
        /// encrypted form. Each is written to its "_enc" column, and its plain column is set to an
        /// empty string.
        /// </summary>
        private Func<string, string> _encrypt;
        /// <summary>
        /// When set, a blank plain column on read is taken as the sign that the value lives in the
        /// "_enc" column and must be decrypted.
        /// </summary>
        private Func<string, string> _decrypt;

        /// <summary>
        /// Either argument may be null. A null encrypt stores the plain value, and a null decrypt
        /// reads the plain column only. The two are independent, so data written with encryption
        /// can only be read back if a decrypt function is also given.
        /// </summary>
        public void SetEncryptionMethods(Func<string, string> encrypt, Func<string, string> decrypt)
        {
            // Each call replaces both functions, so calling this with (encrypt, null) after
            // (encrypt, decrypt) turns decryption off for every later select.
            _encrypt = encrypt;
            _decrypt = decrypt;
        }

        /// <summary>
        /// Must be called before any other operation, or CheckConnection throws. The transaction
        /// may be null. When it is not null, every command built here is enlisted in it. The
        /// connection is opened on demand but never closed here, so its lifetime belongs to the
        /// caller.
        /// </summary>
        public void SetConnection(IDatabaseConnection connection)
        {
            // Only the SqlConnection and SqlTransaction are copied out of the wrapper. A null
            // argument throws NullReferenceException here, before either field changes.
            _connection = connection.Connection;
             // A second call switches connection and transaction for later operations, but the
             // static column-name cache keeps the list that was read through the first connection.
             _transaction = connection.Transaction;
        }

        /// <summary>
        /// Loads database values into the given objects. Only the Id of each item is used to find
        /// rows. Items whose Id has no row in the table are left unchanged, and the rest are
        /// overwritten field by field.
        /// </summary>
        public DatabaseOperationResult Select(List<object> dataItems)
        {
            // Runs before GetSelectSql, because building the SQL may query the catalog for column
            // names and needs the connection.
            CheckConnection();
            // The catalog query reached through GetSelectSql is not inside any try block, so a
            // failure there reaches the caller as an exception rather than as a failed result.
            string sql = GetSelectSql();
            // The Id lookup must be filled before ExecuteData maps the result rows back. Two items
            // with the same Id make ToDictionary throw here, outside the try block in ExecuteData,
            // so the caller receives the exception instead of a failed result.
            FillDictionary(ChangeListType(dataItems));
            // ChangeListType builds a fresh list of the same objects in the same order. The lookup
            // therefore holds the caller's own instances, and rows are written straight into them.
            return ExecuteData(ChangeListType(dataItems), sql);
        }

        /// <summary>
        /// Inserts every item, including its Id, so Ids must be assigned by the caller and must not
        /// already exist in the table. Unlike the other operations, this one does not touch the Id
        /// lookup.
        /// </summary>
        public DatabaseOperationResult Insert(List<object> dataItems)
        {
            // Insert does not fill the lookup, so two items with the same Id are not caught in
            // this class and reach the server as two rows carrying that Id.
            CheckConnection();
            // GetInsertSql names only columns that the table type has, so an object field with no
            // matching type column is never stored by an insert.
            string sql = GetInsertSql();
            // A server error, such as an Id that already exists when the table enforces unique
            // Ids, is caught in ExecuteSql and returned inside the result.
            return ExecuteSql(ChangeListType(dataItems), sql);
        }

        /// <summary>
        /// Overwrites every mapped column of each matching row with the item's values, null
        /// included. There is no partial update: a field left null on the object clears the stored
        /// value. Items whose Id has no row are ignored without error.
        /// </summary>
        public DatabaseOperationResult Update(List<object> dataItems)
        {
            CheckConnection();
            // As in Select, the SQL is built before the lookup is filled, so on the first call in
            // the process this step may open the connection to read the column names.
            string sql = GetUpdateSql();
            // Two items with the same Id throw here, before any SQL runs.
            FillDictionary(ChangeListType(dataItems));
            // ExecuteSql does not read the lookup; the UPDATE matches stored rows to @rows by Id
            // alone. The duplicate check above is what keeps one stored row from being joined to
            // two items.
            return ExecuteSql(ChangeListType(dataItems), sql);
        }

        public DatabaseOperationResult Delete(List<object> dataItems)
        {
            // Throws before anything else happens, so the lookup is left untouched when the
            // connection is missing.
            CheckConnection();
            string sql = GetDeleteSql();
            // The duplicate-Id check here stops the delete before any SQL runs, even though a
            // delete that joins on repeated Ids would still remove each stored row once.
            FillDictionary(ChangeListType(dataItems));
            // Ids with no stored row delete nothing and still give a successful result, because
            // the affected-row count is not checked.
            return ExecuteSql(ChangeListType(dataItems), sql);
        }

        /// <summary>
        /// Keeps only the items that implement IW_2C and silently drops the rest. A null element
        /// throws, because GetType is called on it.
        /// </summary>
        private List<IW_2C> ChangeListType(List<object> objects)
        {
            // The type object is taken once, outside the lambdas. IsAssignableFrom accepts any
            // class that implements IW_2C, directly or through a base class.
            var interfaceType = typeof(IW_2C);
            // Order follows the input. Example: [formA, "text", formB] gives [formA, formB]. An
            // empty input gives an empty list, which later produces an empty @rows and no effect.
            return objects.Where(q => interfaceType.IsAssignableFrom(q.GetType())).Select(q => (IW_2C)q).ToList();
        }

        /// <summary>
        /// Filters the same way as ChangeListType but keeps the items as object, so callers can
        /// tell which items this class will act on.
        /// </summary>
        public List<object> ExtractOperableItems(List<object> objects)
        {
            // Shares the predicate with ChangeListType, so the two agree on which items count; a
            // null element throws here as well.
            var interfaceType = typeof(IW_2C);
            // The result holds the same object references in input order, so callers can match
            // them back to their own list.
            return objects.Where(q => interfaceType.IsAssignableFrom(q.GetType())).ToList();
        }

        #endregion

        #region Private methods for Select

        /// <summary>
        /// Only the connection is checked. A connection that is set but broken fails later, inside
        /// the try blocks, and is reported as a failed result.
        /// </summary>
        private void CheckConnection() {
            // Only a null field fails here; the connection's state is not checked, and ExecuteData
            // and ExecuteSql open it when it is Closed.
            if (_connection == null)
            {
                // A plain Exception is thrown, so callers cannot catch this case by a narrower
                // exception type.
                throw new Exception("SetConnection must be called before other methods");
            }
        }

        /// <summary>
        /// Only the Id lookup is cleared; the Guid-keyed dictionary is left as it is.
        /// </summary>
        private void ClearDictionaries()
        {
            // The old dictionary is emptied before ToDictionary builds the new one. A duplicate Id
            // therefore leaves the class with an empty lookup, not with the entries from the
            // previous call.
            _IdDataObjectDict.Clear();
        }

        /// <summary>
        /// Replaces the lookup entirely, so objects from an earlier call cannot receive rows from
        /// this one.
        /// </summary>
        private void FillDictionary(List<IW_2C> dataItems)
        {
            // Select, Update and Delete each call this before executing, so the lookup reflects
            // the list most recently passed to one of those three operations.
            ClearDictionaries();
            // Throws ArgumentException on a duplicate Id.
            _IdDataObjectDict = dataItems.ToDictionary(x => x.Id, x => x);
        }

        /// <summary>
        /// Runs the select and copies each returned row into the matching caller object. Any
        /// database or mapping error is caught and returned as a failed result that carries the SQL
        /// text. Objects already filled before the error keep their new values, since nothing is
        /// rolled back on the objects.
        /// </summary>
        private DatabaseOperationResult ExecuteData(List<IW_2C> dataItems, string sql)
        {
            // Only a Closed state triggers Open. A connection that is Broken or still connecting
            // is used as is.
            if (_connection.State == ConnectionState.Closed)
            {
                // Opening happens before the try block, so a connection that cannot be opened
                // throws to the caller instead of producing a failed result.
                _connection.Open();
            }
            // Assigned on both paths of the try block below and returned after the command has
            // been disposed.
            DatabaseOperationResult result;
            // Disposing the command leaves the connection open and the transaction active; both
            // stay under the caller's control.
            using (var command = new SqlCommand())
            {
                // Commands on a connection with an open transaction must be enlisted in it, or
                // SqlClient rejects them.
                if(_transaction != null)
                {
                    command.Transaction = _transaction;
                }
                // The command reuses the caller's connection rather than opening its own, so it
                // runs in the same session as the caller's other work on that connection.
                command.Connection = _connection;
                // The statement from GetSelectSql is sent as text, with @rows as its only
                // parameter.
                command.CommandType = CommandType.Text;
                // The SQL contains only column names taken from the catalog and never any field
                // values; all data travels inside @rows.
                command.CommandText = sql;
                //Declaring a temporary DataTable object designed to match the structure of an SQL table-valued parameter.
                var dt = GetDataIntoTableValue(dataItems);
                //Passing the rows as a table-valued parameter named @rows.
                var pList = new SqlParameter("@rows", SqlDbType.Structured) { Value = dt, TypeName = "Forms2021.W-2C_tbl"};
                // The type name must match the schema and type whose columns GetDataIntoTableValue
                // used. The server matches the DataTable to the type by column position, not by
                // name.
                command.Parameters.Add(pList);
                // The try block starts only after @rows is built. An exception from
                // GetDataIntoTableValue, such as a table type lacking an "_enc" column or an
                // encrypt function that throws, escapes to the caller instead of becoming a failed
                // result.
                try
                {
                    // The adapter uses the command as its select command, and the outer using
                    // disposes the command after the adapter is done with it.
                    using (var adapter = new SqlDataAdapter(command))
                    {
                        // A new DataSet per call keeps rows from earlier selects out of this
                        // mapping.
                        var retSet = new DataSet();
                        // Fill adds one DataTable per result set. When no Id matches, that table
                        // is present but empty, and the loop below does nothing.
                        adapter.Fill(retSet);
                        // The select produces exactly one result set, so only the first table is
                        // read.
                        var returnData = retSet.Tables[0];
                        // Rows arrive in whatever order the server returns them; the order does
                        // not matter because each row is matched to its object by Id.
                        foreach (DataRow row in returnData.Rows)
                        {
                            // Select filled the lookup just before this call, from the same items
                            // that went into @rows.
                            var dataObject = FindDataObjectUsingDataRow(row);
                            // Every returned Id came from @rows, so a miss means the lookup no
                            // longer matches the items that were sent. Throwing here turns the
                            // whole select into a failed result.
                            if (dataObject == null)
                            {
                                // The message does not say which Id failed; the catch below stores
                                // this exception together with the SQL text.
                                throw new Exception("Value not found when mapping results");
                            }
                            // If this throws part way through, for example on a column whose
                            // stored type does not match its Field<T> call, the object keeps the
                            // fields already copied and misses the rest.
                            FillObjectFromDataRow(row, dataObject);
                        }
                    }
                    // The success result carries no exception and an empty string; only a failure
                    // reports the statement text.
                    result = new DatabaseOperationResult(true, null, "");
                }
                catch (Exception e)
                {
                    // Any exception from the try block, including a mapping error thrown in the
                    // loop above, is folded into the result along with the SQL that was run.
                    result = new DatabaseOperationResult(false, e, sql);
                }
            }
            // Callers must inspect the result, because errors raised inside the try block never
            // leave this method as exceptions.
            return result;
        }

        /// <summary>
        /// Returns null instead of throwing, so that ExecuteData can raise its own mapping error.
        /// The cast requires the Id column to come back as a 64-bit integer; another numeric type
        /// would throw InvalidCastException.
        /// </summary>
        private IW_2C FindDataObjectUsingDataRow(DataRow row)
        {
            // A DBNull Id would also throw InvalidCastException. Both cases happen inside
            // ExecuteData's try block and end as a failed result.
            long id = (long)row["Id"];
            // With Id 42 registered, this returns the object stored under 42; for any Id not in
            // the lookup it falls through and returns null.
            if (_IdDataObjectDict.ContainsKey(id)) {
                return _IdDataObjectDict[id];
            }
            return null;
        }

        /// <summary>
        /// Copies one result row into the object. Each field is guarded by the same column check
        /// that GetSelectSql used, so only selected columns are read. Changing the set of columns
        /// in one place without the other makes Field&lt;T&gt; throw for a column that is missing
        /// from the row.
        /// </summary>
        private void FillObjectFromDataRow(DataRow row, IW_2C dataObject)
        {
            // Called once per row, but the column list is cached after the first call, so this
            // costs only the HashSet rebuild.
            var columnNames = GetTableParameterColumnNames("Forms2021", "W-2C_tbl");
            // The set only speeds up the many membership tests below; it holds exactly the names
            // in the cached column list of the table type.
            var columnsHash = new HashSet<string>();
            foreach (var columnName in columnNames)
            {
                columnsHash.Add(columnName);
            }
            // Writes back the same Id the object was found by, so in practice the Id is left
            // unchanged.
            dataObject.Id = (long)row["Id"];
            // The select returns the "_enc" column whenever the plain column exists, so both can
            // be read here.
            if (columnsHash.Contains("Employers_FED_EIN_")){
                // A set decrypt function switches the read to the plain-first, encrypted-fallback
                // rule; without one the plain column is copied as it is.
                if(_decrypt != null)
                {
                    // A non-blank plain value always wins, which keeps rows written without
                    // encryption readable after a decrypt function is added. Example: plain "" and
                    // enc "X" gives decrypt("X"); plain "12" gives "12", and the enc column is
                    // ignored.
                    if (!string.IsNullOrWhiteSpace(row.Field<string>("Employers_FED_EIN_")))
                    {
                        // The plain value is returned exactly as stored, including any surrounding
                        // spaces, because the whitespace test only decides which column to use.
                        dataObject.Employers_FED_EIN_ = row.Field<string>("Employers_FED_EIN_");
                    }
                    else
                    {
                        // If both columns are blank, the decrypt function receives whatever the
                        // "_enc" column holds, null included, and must cope with it.
                        dataObject.Employers_FED_EIN_ = _decrypt(row.Field<string>("Employers_FED_EIN__enc"));
                    }

                }
                else
                {
                    // Without a decrypt function, rows stored encrypted come back with an empty
                    // value, because the plain column holds "".
                    dataObject.Employers_FED_EIN_ = row.Field<string>("Employers_FED_EIN_");
                }
            }
            // Text fields use Field<string>, which turns a database NULL into null. A column of
            // another type under one of these names makes the cast throw, and ExecuteData then
            // returns a failed result.
            if (columnsHash.Contains("Employers_name_")) {
                
                    // Each field is replaced, not merged, so a NULL in the row clears a value the
                    // object held before the select.
                    dataObject.Employers_name_ = row.Field<string>("Employers_name_");
                
            }
            // The employer address is read from separate columns; nothing here joins, trims or
            // validates the parts.
            if (columnsHash.Contains("Employers_address1_")) {
                
                    dataObject.Employers_address1_ = row.Field<string>("Employers_address1_");
                
            }
            if (columnsHash.Contains("Employers_address2_")) {
                
                    dataObject.Employers_address2_ = row.Field<string>("Employers_address2_");
                
            }
            if (columnsHash.Contains("Employers_city_")) {
                
                    dataObject.Employers_city_ = row.Field<string>("Employers_city_");
                
            }
            // State, code and country come back exactly as written; this class applies no format
            // check to them on read or write.
            if (columnsHash.Contains("Employers_state_")) {
                
                    dataObject.Employers_state_ = row.Field<string>("Employers_state_");
                
            }
            // Employers_code_ is read as text, so any leading zeros stored in the column are kept.
            if (columnsHash.Contains("Employers_code_")) {
                
                    dataObject.Employers_code_ = row.Field<string>("Employers_code_");
                
            }
            if (columnsHash.Contains("Employers_country_")) {
                
                    dataObject.Employers_country_ = row.Field<string>("Employers_country_");
                
            }
            // Phone and email are plain text columns and are never encrypted, unlike the employer
            // tax number above and the employee social security number below.
            if (columnsHash.Contains("Employers_phone_")) {
                
                    dataObject.Employers_phone_ = row.Field<string>("Employers_phone_");
                
            }
            if (columnsHash.Contains("Employers_email_")) {
                
                    dataObject.Employers_email_ = row.Field<string>("Employers_email_");
                
            }
            // Same read rule as the employer tax number: a non-blank plain value first, otherwise
            // the decrypted "_enc" column.
            if (columnsHash.Contains("Employees_SSN_")){
                if(_decrypt != null)
                {
                    // IsNullOrWhiteSpace treats null, "" and "   " alike, so a plain column
                    // holding only spaces also sends the read to the encrypted column.
                    if (!string.IsNullOrWhiteSpace(row.Field<string>("Employees_SSN_")))
                    {

                        dataObject.Employees_SSN_ = row.Field<string>("Employees_SSN_");
                    }
                    else
                    {

                        // The decrypted text replaces the field even when the decrypt function
                        // returns null or an empty string.
                        dataObject.Employees_SSN_ = _decrypt(row.Field<string>("Employees_SSN__enc"));
                    }
                }
                else
                {
                    dataObject.Employees_SSN_ = row.Field<string>("Employees_SSN_");
                }
            }
            // The employee name parts are read here in a different order from the write side; the
            // order does not matter because every column is addressed by name.
            if (columnsHash.Contains("Employees_first_")) {
                
                    dataObject.Employees_first_ = row.Field<string>("Employees_first_");
                
            }
            // Initiat_ is read as text of any length; this class enforces no single-character
            // rule.
            if (columnsHash.Contains("Initiat_")) {
                
                    dataObject.Initiat_ = row.Field<string>("Initiat_");
                
            }
            if (columnsHash.Contains("Employees_last_")) {
                
                    dataObject.Employees_last_ = row.Field<string>("Employees_last_");
                
            }
            if (columnsHash.Contains("Suff_")) {
                
                    dataObject.Suff_ = row.Field<string>("Suff_");
                
            }
            // The employee address fields mirror the employer block above and follow the same
            // NULL-to-null rule.
            if (columnsHash.Contains("Employees_address1_")) {
                
                    dataObject.Employees_address1_ = row.Field<string>("Employees_address1_");
                
            }
            if (columnsHash.Contains("Employees_address2_")) {
                
                    dataObject.Employees_address2_ = row.Field<string>("Employees_address2_");
                
            }
            if (columnsHash.Contains("Employees_city_")) {
                
                    dataObject.Employees_city_ = row.Field<string>("Employees_city_");
                
            }
            if (columnsHash.Contains("Employees_state_")) {
                
                    dataObject.Employees_state_ = row.Field<string>("Employees_state_");
                
            }
            if (columnsHash.Contains("Employees_code_")) {
                
                    dataObject.Employees_code_ = row.Field<string>("Employees_code_");
                
            }
            // The employee country is read like every other text column, with no check against a
            // list of codes.
            if (columnsHash.Contains("Employees_country_")) {
                
                    dataObject.Employees_country_ = row.Field<string>("Employees_country_");
                
            }
            if (columnsHash.Contains("Employees_phone_")) {
                
                    dataObject.Employees_phone_ = row.Field<string>("Employees_phone_");
                
            }
            if (columnsHash.Contains("Employees_email_")) {
                
                    dataObject.Employees_email_ = row.Field<string>("Employees_email_");
                
            }
            // Money columns are read as nullable decimals, so a database NULL gives null rather
            // than zero. The database column must be a decimal-compatible type, or Field<decimal?>
            // throws.
            if (columnsHash.Contains("Wages_tips_prev_")) {
                
                    dataObject.Wages_tips_prev_ = row.Field<decimal?>("Wages_tips_prev_");
                
            }
            // Each amount has separate _prev_ and _corr_ columns. Nothing here compares them or
            // derives one from the other, so the two are stored and returned independently.
            if (columnsHash.Contains("Wages_tips_corr_")) {
                
                    dataObject.Wages_tips_corr_ = row.Field<decimal?>("Wages_tips_corr_");
                
            }
            // Example: a stored 1500.00 comes back as 1500.00m, and a NULL comes back as null
            // rather than 0.
            if (columnsHash.Contains("Federal_tax_withheld_prev_")) {
                
                    dataObject.Federal_tax_withheld_prev_ = row.Field<decimal?>("Federal_tax_withheld_prev_");
                
            }
            if (columnsHash.Contains("Federal_tax_withheld_corr_")) {
                
                    dataObject.Federal_tax_withheld_corr_ = row.Field<decimal?>("Federal_tax_withheld_corr_");
                
            }
            if (columnsHash.Contains("Social_security_wages_prev_")) {
                
                    dataObject.Social_security_wages_prev_ = row.Field<decimal?>("Social_security_wages_prev_");
                
            }
            if (columnsHash.Contains("Social_security_wages_corr_")) {
                
                    dataObject.Social_security_wages_corr_ = row.Field<decimal?>("Social_security_wages_corr_");
                
            }
            if (columnsHash.Contains("Social_security_withheld_prev_")) {
                
                    dataObject.Social_security_withheld_prev_ = row.Field<decimal?>("Social_security_withheld_prev_");
                
            }
            if (columnsHash.Contains("Social_security_withheld_corr_")) {
                
                    dataObject.Social_security_withheld_corr_ = row.Field<decimal?>("Social_security_withheld_corr_");
                
            }
            // A text column placed among the amounts; the position of the block has no effect
            // because each read is by column name.
            if (columnsHash.Contains("Kind_of_Employer_Previous_")) {
                
                    dataObject.Kind_of_Employer_Previous_ = row.Field<string>("Kind_of_Employer_Previous_");
                

            }
            if (columnsHash.Contains("Kind_of_Payer_Previous_")) {
                
                    dataObject.Kind_of_Payer_Previous_ = row.Field<string>("Kind_of_Payer_Previous_");
                
            }
            // The Medicare amounts follow the same prev and corr pairing and the same nullable
            // decimal read as the amounts above.
            if (columnsHash.Contains("Medicare_wages_prev_")) {
                
                    dataObject.Medicare_wages_prev_ = row.Field<decimal?>("Medicare_wages_prev_");
                
            }
            if (columnsHash.Contains("Medicare_wages_corr_")) {
                
                    dataObject.Medicare_wages_corr_ = row.Field<decimal?>("Medicare_wages_corr_");
                
            }
            if (columnsHash.Contains("Social_security_tips_prev_")) {
                
                    dataObject.Social_security_tips_prev_ = row.Field<decimal?>("Social_security_tips_prev_");
                
            }
            if (columnsHash.Contains("Social_security_tips_corr_")) {
                
                    dataObject.Social_security_tips_corr_ = row.Field<decimal?>("Social_security_tips_corr_");
                
            }
            if (columnsHash.Contains("Medicare_tax_withheld_prev_")) {
                
                    dataObject.Medicare_tax_withheld_prev_ = row.Field<decimal?>("Medicare_tax_withheld_prev_");
                
            }
            if (columnsHash.Contains("Medicare_tax_withheld_corr_")) {
                
                    dataObject.Medicare_tax_withheld_corr_ = row.Field<decimal?>("Medicare_tax_withheld_corr_");
                
            }
            // The allocated tips amounts are read independently; a NULL in one column does not
            // affect its partner.
            if (columnsHash.Contains("Allocated_tips_prev_")) {
                
                    dataObject.Allocated_tips_prev_ = row.Field<decimal?>("Allocated_tips_prev_");
                
            }
            if (columnsHash.Contains("Allocated_tips_corr_")) {
                
                    dataObject.Allocated_tips_corr_ = row.Field<decimal?>("Allocated_tips_corr_");
                
            }
            if (columnsHash.Contains("Dependent_care_prev_")) {
                
                    dataObject.Dependent_care_prev_ = row.Field<decimal?>("Dependent_care_prev_");
                
            }
            if (columnsHash.Contains("Dependent_care_corr_")) {
                
                    dataObject.Dependent_care_corr_ = row.Field<decimal?>("Dependent_care_corr_");
                
            }
            if (columnsHash.Contains("Nonqualified_457_prev_")) {
                
                    dataObject.Nonqualified_457_prev_ = row.Field<decimal?>("Nonqualified_457_prev_");
                
            }
            if (columnsHash.Contains("Nonqualified_457_corr_")) {
                
                    dataObject.Nonqualified_457_corr_ = row.Field<decimal?>("Nonqualified_457_corr_");
                
            }
            // The _12_ fields form four slots, a to d. Each slot has a text code and a decimal
            // amount for both the previous and the corrected value, four columns per slot and
            // sixteen in all.
            if (columnsHash.Contains("_12_code_a_prev_")) {
                
                    dataObject._12_code_a_prev_ = row.Field<string>("_12_code_a_prev_");
                
            }
            if (columnsHash.Contains("_12_code_a_corr_")) {
                
                    dataObject._12_code_a_corr_ = row.Field<string>("_12_code_a_corr_");
                
            }
            // The amount names put the letter last (_12_prev_amt_a_), while the code names put it
            // in the middle (_12_code_a_prev_). A column named after the other pattern would fail
            // the Contains check and be skipped.
            if (columnsHash.Contains("_12_prev_amt_a_")) {
                
                    dataObject._12_prev_amt_a_ = row.Field<decimal?>("_12_prev_amt_a_");
                
            }
            if (columnsHash.Contains("_12_corr_amt_a_")) {
                
                    dataObject._12_corr_amt_a_ = row.Field<decimal?>("_12_corr_amt_a_");
                
            }
            if (columnsHash.Contains("_12_code_b_prev_")) {
                
                    dataObject._12_code_b_prev_ = row.Field<string>("_12_code_b_prev_");
                
            }
            if (columnsHash.Contains("_12_code_b_corr_")) {
                
                    dataObject._12_code_b_corr_ = row.Field<string>("_12_code_b_corr_");
                
            }
            if (columnsHash.Contains("_12_prev_amt_b_")) {
                
                    dataObject._12_prev_amt_b_ = row.Field<decimal?>("_12_prev_amt_b_");
                
            }
            if (columnsHash.Contains("_12_corr_amt_b_")) {
                
                    dataObject._12_corr_amt_b_ = row.Field<decimal?>("_12_corr_amt_b_");
                
            }
            if (columnsHash.Contains("_12_code_c_prev_")) {
                
                    dataObject._12_code_c_prev_ = row.Field<string>("_12_code_c_prev_");
                
            }
            if (columnsHash.Contains("_12_code_c_corr_")) {
                
                    dataObject._12_code_c_corr_ = row.Field<string>("_12_code_c_corr_");
                
            }
            if (columnsHash.Contains("_12_prev_amt_c_")) {
                
                    dataObject._12_prev_amt_c_ = row.Field<decimal?>("_12_prev_amt_c_");
                
            }
            if (columnsHash.Contains("_12_corr_amt_c_")) {
                
                    dataObject._12_corr_amt_c_ = row.Field<decimal?>("_12_corr_amt_c_");
                
            }
            if (columnsHash.Contains("_12_code_d_prev_")) {
                
                    dataObject._12_code_d_prev_ = row.Field<string>("_12_code_d_prev_");
                
            }
            if (columnsHash.Contains("_12_code_d_corr_")) {
                
                    dataObject._12_code_d_corr_ = row.Field<string>("_12_code_d_corr_");
                
            }
            if (columnsHash.Contains("_12_prev_amt_d_")) {
                
                    dataObject._12_prev_amt_d_ = row.Field<decimal?>("_12_prev_amt_d_");
                
            }
            if (columnsHash.Contains("_12_corr_amt_d_")) {
                
                    dataObject._12_corr_amt_d_ = row.Field<decimal?>("_12_corr_amt_d_");
                
            }
            // Flag columns are read as nullable booleans. A NULL stays null rather than becoming
            // false.
            if (columnsHash.Contains("Statutory_employee_prev_")) {
                
                    dataObject.Statutory_employee_prev_ = row.Field<bool?>("Statutory_employee_prev_");
                
            }
            // Each flag has prev and corr columns, so the three flags read here give six columns.
            if (columnsHash.Contains("Statutory_employee_corr_")) {
                
                    dataObject.Statutory_employee_corr_ = row.Field<bool?>("Statutory_employee_corr_");
                
            }
            if (columnsHash.Contains("Retirement_plan_prev_")) {
                
                    dataObject.Retirement_plan_prev_ = row.Field<bool?>("Retirement_plan_prev_");
                
            }
            if (columnsHash.Contains("Retirement_plan_corr_")) {
                
                    dataObject.Retirement_plan_corr_ = row.Field<bool?>("Retirement_plan_corr_");
                
            }
            if (columnsHash.Contains("Thirdparty_sick_pay_prev_")) {
                
                    dataObject.Thirdparty_sick_pay_prev_ = row.Field<bool?>("Thirdparty_sick_pay_prev_");
                
            }
            if (columnsHash.Contains("Thirdparty_sick_pay_corr_")) {
                
                    dataObject.Thirdparty_sick_pay_corr_ = row.Field<bool?>("Thirdparty_sick_pay_corr_");
                
            }
            // The Other_ slots a, b and c each pair a text column with a decimal amount, for both
            // previous and corrected values.
            if (columnsHash.Contains("Other_prev_a_")) {
                
                    dataObject.Other_prev_a_ = row.Field<string>("Other_prev_a_");
                
            }
            if (columnsHash.Contains("Other_corr_a_")) {
                
                    dataObject.Other_corr_a_ = row.Field<string>("Other_corr_a_");
                
            }
            if (columnsHash.Contains("Other_amt_prev_a_")) {
                
                    dataObject.Other_amt_prev_a_ = row.Field<decimal?>("Other_amt_prev_a_");
                
            }
            if (columnsHash.Contains("Other_amt_corr_a_")) {
                
                    dataObject.Other_amt_corr_a_ = row.Field<decimal?>("Other_amt_corr_a_");
                
            }
            if (columnsHash.Contains("Other_prev_b_")) {
                
                    dataObject.Other_prev_b_ = row.Field<string>("Other_prev_b_");
                
            }
            if (columnsHash.Contains("Other_corr_b_")) {
                
                    dataObject.Other_corr_b_ = row.Field<string>("Other_corr_b_");
                
            }
            if (columnsHash.Contains("Other_amt_prev_b_")) {
                
                    dataObject.Other_amt_prev_b_ = row.Field<decimal?>("Other_amt_prev_b_");
                
            }
            if (columnsHash.Contains("Other_amt_corr_b_")) {
                
                    dataObject.Other_amt_corr_b_ = row.Field<decimal?>("Other_amt_corr_b_");
                
            }
            if (columnsHash.Contains("Other_prev_c_")) {
                
                    dataObject.Other_prev_c_ = row.Field<string>("Other_prev_c_");
                
            }
            if (columnsHash.Contains("Other_corr_c_")) {
                
                    dataObject.Other_corr_c_ = row.Field<string>("Other_corr_c_");
                
            }
            if (columnsHash.Contains("Other_amt_prev_c_")) {
                
                    dataObject.Other_amt_prev_c_ = row.Field<decimal?>("Other_amt_prev_c_");
                
            }
            if (columnsHash.Contains("Other_amt_corr_c_")) {
                
                    dataObject.Other_amt_corr_c_ = row.Field<decimal?>("Other_amt_corr_c_");
                
            }
            // The two state slots, a and b, each hold a state, an employer state ID, state wages,
            // state income tax, local wages, local income tax and a locality name. Each has prev
            // and corr columns, fourteen per slot.
            if (columnsHash.Contains("State_prev_a_")) {
                
                    dataObject.State_prev_a_ = row.Field<string>("State_prev_a_");
                
            }
            if (columnsHash.Contains("State_corr_a_")) {
                
                    dataObject.State_corr_a_ = row.Field<string>("State_corr_a_");
                
            }
            // The employer state ID is read as text, so any letters or separators stored with it
            // are preserved.
            if (columnsHash.Contains("Employers_state_ID_prev_no_a_")) {
                
                    dataObject.Employers_state_ID_prev_no_a_ = row.Field<string>("Employers_state_ID_prev_no_a_");
                
            }
            if (columnsHash.Contains("Employers_state_ID_corr_no_a_")) {
                
                    dataObject.Employers_state_ID_corr_no_a_ = row.Field<string>("Employers_state_ID_corr_no_a_");
                
            }
            if (columnsHash.Contains("State_wages_tips_prev_a_")) {
                
                    dataObject.State_wages_tips_prev_a_ = row.Field<decimal?>("State_wages_tips_prev_a_");
                
            }
            if (columnsHash.Contains("State_wages_tips_corr_a_")) {
                
                    dataObject.State_wages_tips_corr_a_ = row.Field<decimal?>("State_wages_tips_corr_a_");
                
            }
            if (columnsHash.Contains("State_income_tax_prev_a_")) {
                
                    dataObject.State_income_tax_prev_a_ = row.Field<decimal?>("State_income_tax_prev_a_");
                
            }
            if (columnsHash.Contains("State_income_tax_corr_a_")) {
                
                    dataObject.State_income_tax_corr_a_ = row.Field<decimal?>("State_income_tax_corr_a_");
                
            }
            // Local amounts are read the same way as the state amounts, as nullable decimals.
            if (columnsHash.Contains("Local_wages_tips_prev_a_")) {
                
                    dataObject.Local_wages_tips_prev_a_ = row.Field<decimal?>("Local_wages_tips_prev_a_");
                
            }
            if (columnsHash.Contains("Local_wages_tips_corr_a_")) {
                
                    dataObject.Local_wages_tips_corr_a_ = row.Field<decimal?>("Local_wages_tips_corr_a_");
                
            }
            if (columnsHash.Contains("Local_income_tax_prev_a_")) {
                
                    dataObject.Local_income_tax_prev_a_ = row.Field<decimal?>("Local_income_tax_prev_a_");
                
            }
            if (columnsHash.Contains("Local_income_tax_corr_a_")) {
                
                    dataObject.Local_income_tax_corr_a_ = row.Field<decimal?>("Local_income_tax_corr_a_");
                
            }
            if (columnsHash.Contains("Locality_name_prev_a_")) {
                
                    dataObject.Locality_name_prev_a_ = row.Field<string>("Locality_name_prev_a_");
                
            }
            if (columnsHash.Contains("Locality_name_corr_a_")) {
                
                    dataObject.Locality_name_corr_a_ = row.Field<string>("Locality_name_corr_a_");
                
            }
            // Slot b repeats slot a's layout column for column, with the suffix _b_ in place of
            // _a_.
            if (columnsHash.Contains("State_prev_b_")) {
                
                    dataObject.State_prev_b_ = row.Field<string>("State_prev_b_");
                
            }
            if (columnsHash.Contains("State_corr_b_")) {
                
                    dataObject.State_corr_b_ = row.Field<string>("State_corr_b_");
                
            }
            if (columnsHash.Contains("Employers_state_ID_prev_no_b_")) {
                
                    dataObject.Employers_state_ID_prev_no_b_ = row.Field<string>("Employers_state_ID_prev_no_b_");
                
            }
            if (columnsHash.Contains("Employers_state_ID_corr_no_b_")) {
                
                    dataObject.Employers_state_ID_corr_no_b_ = row.Field<string>("Employers_state_ID_corr_no_b_");
                
            }
            if (columnsHash.Contains("State_wages_tips_prev_b_")) {
                
                    dataObject.State_wages_tips_prev_b_ = row.Field<decimal?>("State_wages_tips_prev_b_");
                
            }
            if (columnsHash.Contains("State_wages_tips_corr_b_")) {
                
                    dataObject.State_wages_tips_corr_b_ = row.Field<decimal?>("State_wages_tips_corr_b_");
                
            }
            if (columnsHash.Contains("State_income_tax_prev_b_")) {
                
                    dataObject.State_income_tax_prev_b_ = row.Field<decimal?>("State_income_tax_prev_b_");
                
            }
            if (columnsHash.Contains("State_income_tax_corr_b_")) {
                
                    dataObject.State_income_tax_corr_b_ = row.Field<decimal?>("State_income_tax_corr_b_");
                
            }
            if (columnsHash.Contains("Local_wages_tips_prev_b_")) {
                
                    dataObject.Local_wages_tips_prev_b_ = row.Field<decimal?>("Local_wages_tips_prev_b_");
                
            }
            if (columnsHash.Contains("Local_wages_tips_corr_b_")) {
                
                    dataObject.Local_wages_tips_corr_b_ = row.Field<decimal?>("Local_wages_tips_corr_b_");
                
            }
            if (columnsHash.Contains("Local_income_tax_prev_b_")) {
                
                    dataObject.Local_income_tax_prev_b_ = row.Field<decimal?>("Local_income_tax_prev_b_");
                
            }
            if (columnsHash.Contains("Local_income_tax_corr_b_")) {
                
                    dataObject.Local_income_tax_corr_b_ = row.Field<decimal?>("Local_income_tax_corr_b_");
                
            }
            if (columnsHash.Contains("Locality_name_prev_b_")) {
                
                    dataObject.Locality_name_prev_b_ = row.Field<string>("Locality_name_prev_b_");
                
            }
            if (columnsHash.Contains("Locality_name_corr_b_")) {
                
                    dataObject.Locality_name_corr_b_ = row.Field<string>("Locality_name_corr_b_");
                
            }
            // The corrected kind fields are read here, far from their previous counterparts
            // earlier in the method; both are plain text.
            if (columnsHash.Contains("Kind_of_Payer_Corrected_")) {
                
                    dataObject.Kind_of_Payer_Corrected_ = row.Field<string>("Kind_of_Payer_Corrected_");
                
            }
            if (columnsHash.Contains("Kind_of_Employer_Corrected_")) {
                
                    dataObject.Kind_of_Employer_Corrected_ = row.Field<string>("Kind_of_Employer_Corrected_");
                
            }
            // The _prev_ name fields are read as text, separately from the current name fields
            // above; nothing copies one into the other.
            if (columnsHash.Contains("Employees_prev_last_")) {
                
                    dataObject.Employees_prev_last_ = row.Field<string>("Employees_prev_last_");
                
            }
            // Tax_year_ is read as text, not as a number, so a stored value comes back as the same
            // characters, for example "2021".
            if (columnsHash.Contains("Tax_year_")) {
                
                    dataObject.Tax_year_ = row.Field<string>("Tax_year_");
                
            }
            if (columnsHash.Contains("Prev_Initiat_")) {
                
                    dataObject.Prev_Initiat_ = row.Field<string>("Prev_Initiat_");
                
            }
            if (columnsHash.Contains("Employees_prev_name_")) {
                
                    dataObject.Employees_prev_name_ = row.Field<string>("Employees_prev_name_");
                
            }
            // Read as a nullable boolean like the other flags, so the column must be a bit type in
            // the result.
            if (columnsHash.Contains("Corrected_SSN_")) {
                
                    dataObject.Corrected_SSN_ = row.Field<bool?>("Corrected_SSN_");
                
            }
            if (columnsHash.Contains("Prev_suff_")) {
                
                    dataObject.Prev_suff_ = row.Field<string>("Prev_suff_");
                
            }
            // The previous social security number has no encrypted counterpart and is always read
            // and written in plain form.
            if (columnsHash.Contains("Employees_prev_SSN_")) {
                
                    dataObject.Employees_prev_SSN_ = row.Field<string>("Employees_prev_SSN_");
                
            }
        }

        #endregion

        #region Private methods for Update
        private DatabaseOperationResult ExecuteSql(List<IW_2C> dataItems, string sql)
        {
            // As in ExecuteData, a failed Open throws before the try block and is not turned into
            // a result.
            if (_connection.State == ConnectionState.Closed)
            {
                _connection.Open();
            }
            DatabaseOperationResult result;
            using (var command = new SqlCommand())
            {
                if(_transaction != null)
                {
                    command.Transaction = _transaction;
                }
                command.Connection = _connection;
                command.CommandType = CommandType.Text;
                command.CommandText = sql;
                //Declaring a temporary DataTable object designed to match the structure of an SQL table-valued parameter.
                var dt = GetDataIntoTableValue(dataItems);
                //Passing the rows as a table-valued parameter named @rows.
                var pList = new SqlParameter("@rows", SqlDbType.Structured) { Value = dt, TypeName = "Forms2021.W-2C_tbl"};
                // @rows is the only parameter. The statements from GetInsertSql, GetUpdateSql and
                // GetDeleteSql all refer to it by that name.
                command.Parameters.Add(pList);
                // Only execution is guarded here; building @rows above can still throw straight to
                // the caller.
                try
                {
                    // When a transaction is set, a failure here leaves it open. Committing or
                    // rolling back belongs to the caller.
                    command.ExecuteNonQuery();
                    // The affected-row count from ExecuteNonQuery is discarded, so an update or
                    // delete that matched no rows still reports success.
                    result = new DatabaseOperationResult(true, null, "");
                }
                catch (Exception e)
                {
                    // The exception is swallowed into the result. Callers must check the result,
                    // because nothing is thrown for SQL errors.
                    result = new DatabaseOperationResult(false, e, sql);
                }
            }
            return result;

        }

        /// <summary>
        /// Builds the table-valued parameter. The columns are added in the order the catalog
        /// reports them, by column_id, because SQL Server matches a structured parameter by
        /// position. Reordering this loop or sorting the names would shift values into the wrong
        /// columns.
        /// </summary>
        private DataTable GetDataIntoTableValue(List<IW_2C> dataItems)
        {
            // A new table is built on every call; its columns come from the table type, not from
            // the properties of IW_2C.
            var dataTable = new DataTable();
            // The columns hold text: amounts and dates are written in the invariant culture, which the server reads.
            dataTable.ColumnChanging += (sender, e) => e.ProposedValue = (e.ProposedValue as IFormattable)?.ToString(null, System.Globalization.CultureInfo.InvariantCulture) ?? e.ProposedValue;
            //Getting all the columns for the User-Defined Table Type
            var columnNames = GetTableParameterColumnNames("Forms2021", "W-2C_tbl");
            //Add/Fill a HashSet for fast lookup of the columns
            var columnsHash = new HashSet<string>();
            //Adding all columns to the DataTable that is the same as the sql table
            foreach (var columnName in columnNames)
            {
                // Columns are added without a type, so each one is a string column. Values are
                // converted to strings here and converted back by the server into the declared
                // column types, so a value the server cannot convert fails the whole call.
                dataTable.Columns.Add(columnName);
                // The same names fill the set, so each Contains check below tests membership in
                // the table type.
                columnsHash.Add(columnName);
            }
            foreach (var dataObject in dataItems)
            {
                // A new row starts with DBNull in every column. Any type column not assigned below
                // stays DBNull and arrives at the server as NULL.
                var dataRow = dataTable.NewRow();
                // Id is written without a column check, so the table type must have a column named
                // exactly "Id".
                dataRow["Id"] = dataObject.Id;
                // Each assignment is guarded, so a type without this column simply does not
                // receive the value.
                if (columnsHash.Contains("Employers_name_")) {
                    
                        // A null name is stored as DBNull and is then inserted or updated as NULL.
                        dataRow["Employers_name_"] = dataObject.Employers_name_;
                    
                }
                // The encrypted column is set without its own check. Whenever the plain column
                // exists, the table type must also have "Employers_FED_EIN__enc", or setting it
                // throws ArgumentException before any SQL runs.
                if (columnsHash.Contains("Employers_FED_EIN_")){
                // The check reads the current field once per item, so items in one call are all
                // written encrypted or all written plain unless SetEncryptionMethods is called
                // while the table is being built.
                if(_encrypt!= null)
                {
                    // An empty string, not null, marks the plain column as unused. The read side
                    // relies on this, because any non-blank plain value would be taken in
                    // preference to decrypting.
                    dataRow["Employers_FED_EIN_"] = string.Empty;
                    // Whatever the function returns is stored unchanged in the "_enc" column.
                    dataRow["Employers_FED_EIN__enc"] = _encrypt(dataObject.Employers_FED_EIN_);
                }
                else
                {
                    // The "_enc" column is cleared when no encryption function is set, so an
                    // update without encryption removes an earlier encrypted copy instead of
                    // leaving a stale one beside the new plain value.
                    dataRow["Employers_FED_EIN_"] = dataObject.Employers_FED_EIN_;
                    // Example without encryption: a tax number "12" is written as plain "12" with
                    // "" in "_enc", and a later read takes "12" because the plain value is not
                    // blank.
                    dataRow["Employers_FED_EIN__enc"] = string.Empty;
                }
                }
                if (columnsHash.Contains("Wages_tips_prev_")) {
                    
                        // Decimals pass through the ColumnChanging handler: 1234.50m becomes the
                        // text "1234.50" even where the current culture would format it as
                        // "1234,50".
                        dataRow["Wages_tips_prev_"] = dataObject.Wages_tips_prev_;
                    
                }
                if (columnsHash.Contains("Wages_tips_corr_")) {
                    
                        dataRow["Wages_tips_corr_"] = dataObject.Wages_tips_corr_;
                    
                }
                if (columnsHash.Contains("Federal_tax_withheld_prev_")) {
                    
                        dataRow["Federal_tax_withheld_prev_"] = dataObject.Federal_tax_withheld_prev_;
                    
                }
                if (columnsHash.Contains("Federal_tax_withheld_corr_")) {
                    
                        dataRow["Federal_tax_withheld_corr_"] = dataObject.Federal_tax_withheld_corr_;
                    
                }
                if (columnsHash.Contains("Social_security_wages_prev_")) {
                    
                        dataRow["Social_security_wages_prev_"] = dataObject.Social_security_wages_prev_;
                    
                }
                if (columnsHash.Contains("Social_security_wages_corr_")) {
                    
                        dataRow["Social_security_wages_corr_"] = dataObject.Social_security_wages_corr_;
                    
                }
                if (columnsHash.Contains("Social_security_withheld_prev_")) {
                    
                        dataRow["Social_security_withheld_prev_"] = dataObject.Social_security_withheld_prev_;
                    
                }
                if (columnsHash.Contains("Social_security_withheld_corr_")) {
                    
                        dataRow["Social_security_withheld_corr_"] = dataObject.Social_security_withheld_corr_;
                    
                }
                // Text values need no conversion, so the string on the object is stored as given.
                if (columnsHash.Contains("Kind_of_Employer_Previous_")) {
                    
                        dataRow["Kind_of_Employer_Previous_"] = dataObject.Kind_of_Employer_Previous_;
                    

                }
                // Same rule as the tax number: the type must also contain "Employees_SSN__enc"
                // whenever "Employees_SSN_" is present.
                if (columnsHash.Contains("Employees_SSN_")){
                if(_encrypt!= null)
                {
                    // The encrypt function is called even when the number is null, so it must
                    // accept null.
                    dataRow["Employees_SSN_"] = string.Empty;
                    dataRow["Employees_SSN__enc"] = _encrypt(dataObject.Employees_SSN_);
                }
                else
                {
                    // Without encryption the number is stored in plain form exactly as held on the
                    // object.
                    dataRow["Employees_SSN_"] = dataObject.Employees_SSN_;
                    // If the number itself is null, the plain column gets NULL and "_enc" gets "".
                    // A later read with a decrypt function set then calls it with "".
                    dataRow["Employees_SSN__enc"] = string.Empty;
                }
                }
                if (columnsHash.Contains("Kind_of_Payer_Previous_")) {
                    
                        dataRow["Kind_of_Payer_Previous_"] = dataObject.Kind_of_Payer_Previous_;
                    
                }
                // Medicare amounts use the same culture-neutral text conversion as every other
                // decimal.
                if (columnsHash.Contains("Medicare_wages_prev_")) {
                    
                        dataRow["Medicare_wages_prev_"] = dataObject.Medicare_wages_prev_;
                    
                }
                if (columnsHash.Contains("Medicare_wages_corr_")) {
                    
                        dataRow["Medicare_wages_corr_"] = dataObject.Medicare_wages_corr_;
                    
                }
                if (columnsHash.Contains("Social_security_tips_prev_")) {
                    
                        dataRow["Social_security_tips_prev_"] = dataObject.Social_security_tips_prev_;
                    
                }
                if (columnsHash.Contains("Social_security_tips_corr_")) {
                    
                        dataRow["Social_security_tips_corr_"] = dataObject.Social_security_tips_corr_;
                    
                }
                if (columnsHash.Contains("Medicare_tax_withheld_prev_")) {
                    
                        dataRow["Medicare_tax_withheld_prev_"] = dataObject.Medicare_tax_withheld_prev_;
                    
                }
                if (columnsHash.Contains("Medicare_tax_withheld_corr_")) {
                    
                        dataRow["Medicare_tax_withheld_corr_"] = dataObject.Medicare_tax_withheld_corr_;
                    
                }
                if (columnsHash.Contains("Allocated_tips_prev_")) {
                    
                        dataRow["Allocated_tips_prev_"] = dataObject.Allocated_tips_prev_;
                    
                }
                if (columnsHash.Contains("Allocated_tips_corr_")) {
                    
                        dataRow["Allocated_tips_corr_"] = dataObject.Allocated_tips_corr_;
                    
                }
                if (columnsHash.Contains("Dependent_care_prev_")) {
                    
                        dataRow["Dependent_care_prev_"] = dataObject.Dependent_care_prev_;
                    
                }
                if (columnsHash.Contains("Dependent_care_corr_")) {
                    
                        dataRow["Dependent_care_corr_"] = dataObject.Dependent_care_corr_;
                    
                }
                if (columnsHash.Contains("Nonqualified_457_prev_")) {
                    
                        dataRow["Nonqualified_457_prev_"] = dataObject.Nonqualified_457_prev_;
                    
                }
                if (columnsHash.Contains("Nonqualified_457_corr_")) {
                    
                        dataRow["Nonqualified_457_corr_"] = dataObject.Nonqualified_457_corr_;
                    
                }
                // Blocks here run in a different order from the read side and the SQL builders.
                // Each value is set by column name, while the positional order sent to the server
                // was fixed by the column loop above.
                if (columnsHash.Contains("_12_code_a_prev_")) {
                    
                        dataRow["_12_code_a_prev_"] = dataObject._12_code_a_prev_;
                    
                }
                if (columnsHash.Contains("_12_code_b_prev_")) {
                    
                        dataRow["_12_code_b_prev_"] = dataObject._12_code_b_prev_;
                    
                }
                if (columnsHash.Contains("_12_code_c_prev_")) {
                    
                        dataRow["_12_code_c_prev_"] = dataObject._12_code_c_prev_;
                    
                }
                if (columnsHash.Contains("_12_code_d_prev_")) {
                    
                        dataRow["_12_code_d_prev_"] = dataObject._12_code_d_prev_;
                    
                }
                // The previous _12_ amounts are written after all four previous codes; only the
                // column names link each value to its slot.
                if (columnsHash.Contains("_12_prev_amt_a_")) {
                    
                        dataRow["_12_prev_amt_a_"] = dataObject._12_prev_amt_a_;
                    
                }
                if (columnsHash.Contains("_12_prev_amt_b_")) {
                    
                        dataRow["_12_prev_amt_b_"] = dataObject._12_prev_amt_b_;
                    
                }
                if (columnsHash.Contains("_12_prev_amt_c_")) {
                    
                        dataRow["_12_prev_amt_c_"] = dataObject._12_prev_amt_c_;
                    
                }
                if (columnsHash.Contains("_12_prev_amt_d_")) {
                    
                        dataRow["_12_prev_amt_d_"] = dataObject._12_prev_amt_d_;
                    
                }
                // The employer state IDs for both slots are written before the state amounts; as
                // text they pass through without culture formatting.
                if (columnsHash.Contains("Employers_state_ID_prev_no_a_")) {
                    
                        dataRow["Employers_state_ID_prev_no_a_"] = dataObject.Employers_state_ID_prev_no_a_;
                    
                }
                if (columnsHash.Contains("Employers_state_ID_prev_no_b_")) {
                    
                        dataRow["Employers_state_ID_prev_no_b_"] = dataObject.Employers_state_ID_prev_no_b_;
                    
                }
                if (columnsHash.Contains("Employers_state_ID_corr_no_a_")) {
                    
                        dataRow["Employers_state_ID_corr_no_a_"] = dataObject.Employers_state_ID_corr_no_a_;
                    
                }
                if (columnsHash.Contains("Employers_state_ID_corr_no_b_")) {
                    
                        dataRow["Employers_state_ID_corr_no_b_"] = dataObject.Employers_state_ID_corr_no_b_;
                    
                }
                // State wages for slots a and b are interleaved here, but each value still lands
                // in the column named for its own slot.
                if (columnsHash.Contains("State_wages_tips_prev_a_")) {
                    
                        dataRow["State_wages_tips_prev_a_"] = dataObject.State_wages_tips_prev_a_;
                    
                }
                if (columnsHash.Contains("State_wages_tips_prev_b_")) {
                    
                        dataRow["State_wages_tips_prev_b_"] = dataObject.State_wages_tips_prev_b_;
                    
                }
                if (columnsHash.Contains("State_wages_tips_corr_a_")) {
                    
                        dataRow["State_wages_tips_corr_a_"] = dataObject.State_wages_tips_corr_a_;
                    
                }
                if (columnsHash.Contains("State_wages_tips_corr_b_")) {
                    
                        dataRow["State_wages_tips_corr_b_"] = dataObject.State_wages_tips_corr_b_;
                    
                }
                if (columnsHash.Contains("State_income_tax_prev_a_")) {
                    
                        dataRow["State_income_tax_prev_a_"] = dataObject.State_income_tax_prev_a_;
                    
                }
                if (columnsHash.Contains("State_income_tax_prev_b_")) {
                    
                        dataRow["State_income_tax_prev_b_"] = dataObject.State_income_tax_prev_b_;
                    
                }
                if (columnsHash.Contains("State_income_tax_corr_a_")) {
                    
                        dataRow["State_income_tax_corr_a_"] = dataObject.State_income_tax_corr_a_;
                    
                }
                if (columnsHash.Contains("State_income_tax_corr_b_")) {
                    
                        dataRow["State_income_tax_corr_b_"] = dataObject.State_income_tax_corr_b_;
                    
                }
                if (columnsHash.Contains("Local_wages_tips_prev_a_")) {
                    
                        dataRow["Local_wages_tips_prev_a_"] = dataObject.Local_wages_tips_prev_a_;
                    
                }
                if (columnsHash.Contains("Local_wages_tips_prev_b_")) {
                    
                        dataRow["Local_wages_tips_prev_b_"] = dataObject.Local_wages_tips_prev_b_;
                    
                }
                if (columnsHash.Contains("Local_wages_tips_corr_a_")) {
                    
                        dataRow["Local_wages_tips_corr_a_"] = dataObject.Local_wages_tips_corr_a_;
                    
                }
                if (columnsHash.Contains("Local_wages_tips_corr_b_")) {
                    
                        dataRow["Local_wages_tips_corr_b_"] = dataObject.Local_wages_tips_corr_b_;
                    
                }
                if (columnsHash.Contains("Local_income_tax_prev_a_")) {
                    
                        dataRow["Local_income_tax_prev_a_"] = dataObject.Local_income_tax_prev_a_;
                    
                }
                if (columnsHash.Contains("Local_income_tax_prev_b_")) {
                    
                        dataRow["Local_income_tax_prev_b_"] = dataObject.Local_income_tax_prev_b_;
                    
                }
                if (columnsHash.Contains("Local_income_tax_corr_a_")) {
                    
                        dataRow["Local_income_tax_corr_a_"] = dataObject.Local_income_tax_corr_a_;
                    
                }
                if (columnsHash.Contains("Local_income_tax_corr_b_")) {
                    
                        dataRow["Local_income_tax_corr_b_"] = dataObject.Local_income_tax_corr_b_;
                    
                }
                if (columnsHash.Contains("Locality_name_prev_a_")) {
                    
                        dataRow["Locality_name_prev_a_"] = dataObject.Locality_name_prev_a_;
                    
                }
                if (columnsHash.Contains("Locality_name_prev_b_")) {
                    
                        dataRow["Locality_name_prev_b_"] = dataObject.Locality_name_prev_b_;
                    
                }
                if (columnsHash.Contains("Locality_name_corr_a_")) {
                    
                        dataRow["Locality_name_corr_a_"] = dataObject.Locality_name_corr_a_;
                    
                }
                if (columnsHash.Contains("Locality_name_corr_b_")) {
                    
                        dataRow["Locality_name_corr_b_"] = dataObject.Locality_name_corr_b_;
                    
                }
                // The Other_ text columns are written before their amounts; a null text value and
                // a null amount both end as NULL.
                if (columnsHash.Contains("Other_prev_a_")) {
                    
                        dataRow["Other_prev_a_"] = dataObject.Other_prev_a_;
                    
                }
                if (columnsHash.Contains("Other_prev_b_")) {
                    
                        dataRow["Other_prev_b_"] = dataObject.Other_prev_b_;
                    
                }
                if (columnsHash.Contains("Other_prev_c_")) {
                    
                        dataRow["Other_prev_c_"] = dataObject.Other_prev_c_;
                    
                }
                if (columnsHash.Contains("Other_corr_a_")) {
                    
                        dataRow["Other_corr_a_"] = dataObject.Other_corr_a_;
                    
                }
                if (columnsHash.Contains("Other_corr_b_")) {
                    
                        dataRow["Other_corr_b_"] = dataObject.Other_corr_b_;
                    
                }
                if (columnsHash.Contains("Other_corr_c_")) {
                    
                        dataRow["Other_corr_c_"] = dataObject.Other_corr_c_;
                    
                }
                if (columnsHash.Contains("Other_amt_prev_a_")) {
                    
                        dataRow["Other_amt_prev_a_"] = dataObject.Other_amt_prev_a_;
                    
                }
                if (columnsHash.Contains("Other_amt_prev_b_")) {
                    
                        dataRow["Other_amt_prev_b_"] = dataObject.Other_amt_prev_b_;
                    
                }
                if (columnsHash.Contains("Other_amt_prev_c_")) {
                    
                        dataRow["Other_amt_prev_c_"] = dataObject.Other_amt_prev_c_;
                    
                }
                if (columnsHash.Contains("Other_amt_corr_a_")) {
                    
                        dataRow["Other_amt_corr_a_"] = dataObject.Other_amt_corr_a_;
                    
                }
                if (columnsHash.Contains("Other_amt_corr_b_")) {
                    
                        dataRow["Other_amt_corr_b_"] = dataObject.Other_amt_corr_b_;
                    
                }
                if (columnsHash.Contains("Other_amt_corr_c_")) {
                    
                        dataRow["Other_amt_corr_c_"] = dataObject.Other_amt_corr_c_;
                    
                }
                if (columnsHash.Contains("Kind_of_Employer_Corrected_")) {
                    
                        dataRow["Kind_of_Employer_Corrected_"] = dataObject.Kind_of_Employer_Corrected_;
                    
                }
                // A bool is not IFormattable, so the ColumnChanging handler passes it through
                // unchanged and the string column's own conversion stores it as text.
                if (columnsHash.Contains("Statutory_employee_prev_")) {
                    
                        dataRow["Statutory_employee_prev_"] = dataObject.Statutory_employee_prev_;
                    
                }
                if (columnsHash.Contains("Retirement_plan_prev_")) {
                    
                        dataRow["Retirement_plan_prev_"] = dataObject.Retirement_plan_prev_;
                    
                }
                if (columnsHash.Contains("Thirdparty_sick_pay_prev_")) {
                    
                        dataRow["Thirdparty_sick_pay_prev_"] = dataObject.Thirdparty_sick_pay_prev_;
                    
                }
                if (columnsHash.Contains("Statutory_employee_corr_")) {
                    
                        dataRow["Statutory_employee_corr_"] = dataObject.Statutory_employee_corr_;
                    
                }
                if (columnsHash.Contains("Retirement_plan_corr_")) {
                    
                        dataRow["Retirement_plan_corr_"] = dataObject.Retirement_plan_corr_;
                    
                }
                if (columnsHash.Contains("Thirdparty_sick_pay_corr_")) {
                    
                        dataRow["Thirdparty_sick_pay_corr_"] = dataObject.Thirdparty_sick_pay_corr_;
                    
                }
                // The corrected _12_ amounts go through the same decimal conversion as the
                // previous ones.
                if (columnsHash.Contains("_12_corr_amt_a_")) {
                    
                        dataRow["_12_corr_amt_a_"] = dataObject._12_corr_amt_a_;
                    
                }
                if (columnsHash.Contains("_12_corr_amt_b_")) {
                    
                        dataRow["_12_corr_amt_b_"] = dataObject._12_corr_amt_b_;
                    
                }
                if (columnsHash.Contains("_12_corr_amt_c_")) {
                    
                        dataRow["_12_corr_amt_c_"] = dataObject._12_corr_amt_c_;
                    
                }
                if (columnsHash.Contains("_12_corr_amt_d_")) {
                    
                        dataRow["_12_corr_amt_d_"] = dataObject._12_corr_amt_d_;
                    
                }
                if (columnsHash.Contains("_12_code_a_corr_")) {
                    
                        dataRow["_12_code_a_corr_"] = dataObject._12_code_a_corr_;
                    
                }
                if (columnsHash.Contains("_12_code_b_corr_")) {
                    
                        dataRow["_12_code_b_corr_"] = dataObject._12_code_b_corr_;
                    
                }
                if (columnsHash.Contains("_12_code_c_corr_")) {
                    
                        dataRow["_12_code_c_corr_"] = dataObject._12_code_c_corr_;
                    
                }
                if (columnsHash.Contains("_12_code_d_corr_")) {
                    
                        dataRow["_12_code_d_corr_"] = dataObject._12_code_d_corr_;
                    
                }
                // The employee name parts are written one by one; an empty string is stored as an
                // empty string, not as NULL.
                if (columnsHash.Contains("Employees_first_")) {
                    
                        dataRow["Employees_first_"] = dataObject.Employees_first_;
                    
                }
                if (columnsHash.Contains("Kind_of_Payer_Corrected_")) {
                    
                        dataRow["Kind_of_Payer_Corrected_"] = dataObject.Kind_of_Payer_Corrected_;
                    
                }
                // Initiat_ is written with whatever length it has; no truncation happens in this
                // class.
                if (columnsHash.Contains("Initiat_")) {
                    
                        dataRow["Initiat_"] = dataObject.Initiat_;
                    
                }
                if (columnsHash.Contains("Employees_last_")) {
                    
                        dataRow["Employees_last_"] = dataObject.Employees_last_;
                    
                }
                if (columnsHash.Contains("Suff_")) {
                    
                        dataRow["Suff_"] = dataObject.Suff_;
                    
                }
                // The employer city, state and code come after the employee name block here; the
                // placement does not affect the table.
                if (columnsHash.Contains("Employers_city_")) {
                    
                        dataRow["Employers_city_"] = dataObject.Employers_city_;
                    
                }
                if (columnsHash.Contains("Employers_state_")) {
                    
                        dataRow["Employers_state_"] = dataObject.Employers_state_;
                    
                }
                if (columnsHash.Contains("Employers_code_")) {
                    
                        dataRow["Employers_code_"] = dataObject.Employers_code_;
                    
                }
                if (columnsHash.Contains("Employees_city_")) {
                    
                        dataRow["Employees_city_"] = dataObject.Employees_city_;
                    
                }
                if (columnsHash.Contains("Employees_state_")) {
                    
                        dataRow["Employees_state_"] = dataObject.Employees_state_;
                    
                }
                if (columnsHash.Contains("Employees_country_")) {
                    
                        dataRow["Employees_country_"] = dataObject.Employees_country_;
                    
                }
                if (columnsHash.Contains("Employees_code_")) {
                    
                        dataRow["Employees_code_"] = dataObject.Employees_code_;
                    
                }
                // Phone numbers are stored as the text on the object, with any punctuation the
                // caller kept.
                if (columnsHash.Contains("Employers_phone_")) {
                    
                        dataRow["Employers_phone_"] = dataObject.Employers_phone_;
                    
                }
                if (columnsHash.Contains("Employees_phone_")) {
                    
                        dataRow["Employees_phone_"] = dataObject.Employees_phone_;
                    
                }
                if (columnsHash.Contains("Employers_email_")) {
                    
                        dataRow["Employers_email_"] = dataObject.Employers_email_;
                    
                }
                if (columnsHash.Contains("Employees_email_")) {
                    
                        dataRow["Employees_email_"] = dataObject.Employees_email_;
                    
                }
                if (columnsHash.Contains("Employers_address1_")) {
                    
                        dataRow["Employers_address1_"] = dataObject.Employers_address1_;
                    
                }
                if (columnsHash.Contains("Employers_address2_")) {
                    
                        dataRow["Employers_address2_"] = dataObject.Employers_address2_;
                    
                }
                if (columnsHash.Contains("Employees_address1_")) {
                    
                        dataRow["Employees_address1_"] = dataObject.Employees_address1_;
                    
                }
                if (columnsHash.Contains("Employees_address2_")) {
                    
                        dataRow["Employees_address2_"] = dataObject.Employees_address2_;
                    
                }
                // The state codes for both slots are written as plain text.
                if (columnsHash.Contains("State_prev_a_")) {
                    
                        dataRow["State_prev_a_"] = dataObject.State_prev_a_;
                    
                }
                if (columnsHash.Contains("State_corr_a_")) {
                    
                        dataRow["State_corr_a_"] = dataObject.State_corr_a_;
                    
                }
                if (columnsHash.Contains("State_prev_b_")) {
                    
                        dataRow["State_prev_b_"] = dataObject.State_prev_b_;
                    
                }
                if (columnsHash.Contains("State_corr_b_")) {
                    
                        dataRow["State_corr_b_"] = dataObject.State_corr_b_;
                    
                }
                // The employer country is written last among the employer fields; as with every
                // field, its position in this method has no effect.
                if (columnsHash.Contains("Employers_country_")) {
                    
                        dataRow["Employers_country_"] = dataObject.Employers_country_;
                    
                }
                if (columnsHash.Contains("Employees_prev_SSN_")) {
                    
                        dataRow["Employees_prev_SSN_"] = dataObject.Employees_prev_SSN_;
                    
                }
                // This is the only field given an explicit DBNull. The other nullable values are
                // assigned directly, and the DataRow stores a null assignment as DBNull as well.
                if (columnsHash.Contains("Corrected_SSN_")) {
                    
                    // A non-null flag is boxed as a bool and stored through the string column,
                    // like the other flags.
                    if (dataObject.Corrected_SSN_ == null) {
                        dataRow["Corrected_SSN_"] = DBNull.Value;
                    } else {
                        dataRow["Corrected_SSN_"] = dataObject.Corrected_SSN_;
                    }
                    
                }
                // The previous name fields are written as text, independently of the current name
                // fields.
                if (columnsHash.Contains("Employees_prev_name_")) {
                    
                        dataRow["Employees_prev_name_"] = dataObject.Employees_prev_name_;
                    
                }
                if (columnsHash.Contains("Prev_Initiat_")) {
                    
                        dataRow["Prev_Initiat_"] = dataObject.Prev_Initiat_;
                    
                }
                if (columnsHash.Contains("Employees_prev_last_")) {
                    
                        dataRow["Employees_prev_last_"] = dataObject.Employees_prev_last_;
                    
                }
                if (columnsHash.Contains("Prev_suff_")) {
                    
                        dataRow["Prev_suff_"] = dataObject.Prev_suff_;
                    
                }
                if (columnsHash.Contains("Tax_year_")) {
                    
                        // Tax_year_ is text on the object, so it passes through without culture
                        // formatting.
                        dataRow["Tax_year_"] = dataObject.Tax_year_;
                    
                }
                // Rows are added in the order of the items. The statements join on Id, so the
                // order has no effect on the result.
                dataTable.Rows.Add(dataRow);
            }
            // An empty item list gives a table with columns but no rows. Every statement then
            // matches nothing, and the call succeeds with no effect.
            return dataTable;
        }

        #endregion

        #region Private methods for delete

        /// <summary>
        /// Builds a fixed statement. It is the only SQL builder that does not read the table type's
        /// columns, because it needs only Id.
        /// </summary>
        private string GetDeleteSql()
            {
                string deleteClause = "DELETE a ";
                // The brackets are required because the table name contains a hyphen; without them
                // W-2C would not parse as a single name.
                string fromClause = "FROM [Forms2021].[W-2C] a INNER JOIN @rows b ";
                // b.Id comes from the table type's Id column, which GetDataIntoTableValue fills
                // for every row.
                string joinClause = "ON a.[Id] = b.Id";
                // Example result: "DELETE a FROM [Forms2021].[W-2C] a INNER JOIN @rows b ON a.[Id]
                // = b.Id". The trailing spaces in the pieces keep the words apart.
                string sql = deleteClause + fromClause + joinClause;
                return sql;
            }

        #endregion

        #region General methods

        /// <summary>
        /// Reads the column names of a user-defined table type, ordered by column_id. That order is
        /// the positional order the server expects in the table-valued parameter.
        /// </summary>
        public List<string> GetTableParameterColumnNames(string schemaName, string tableTypeName)
        {
            //caches the names in a class variable
            if (_tableColumnNames.Count > 0)
            {
                // The cache is a static field, so it is shared by all instances and, once filled,
                // returned regardless of the schema and type names passed. A change to the table
                // type is not seen until the process restarts.
                return _tableColumnNames;
            }
            else
            {
                // May be reached from the SQL builders before ExecuteSql or ExecuteData runs, so
                // it opens the connection itself.
                if (_connection.State == ConnectionState.Closed)
                {
                    // A failure to open here throws out of the SQL builder that asked for the
                    // names, outside every try block.
                    _connection.Open();
                }
                // Filled in catalog order, and stored in the cache only after the whole query has
                // succeeded.
                var names = new List<string>();
                // The WHERE clause fixes tt.name to one value, so ORDER BY tt.name has no effect
                // and the rows come back in c.column_id order.
                string sql = @"SELECT c.name AS ColumnName
                FROM sys.table_types tt
                	INNER JOIN sys.columns c ON c.object_id = tt.type_table_object_id
                	INNER JOIN sys.schemas s ON tt.schema_id=s.schema_id
                WHERE tt.name=@tableTypeName
                	AND s.name=@schemaName
                	ORDER BY tt.name, c.column_id";
                using (var command = new SqlCommand())
                {
                    // The catalog query must join the caller's transaction like every other
                    // command on this connection, or SqlClient refuses to run it.
                    if (_transaction != null)
                    {
                        command.Transaction = _transaction;
                    }
                    // The catalog query runs on the same connection as the data statements, so it
                    // reads the table type of the database that connection points to.
                    command.Connection = _connection;
                    command.CommandType = CommandType.Text;
                    command.CommandText = sql;
                    // Parameter names are given without "@". SqlClient accepts this and matches
                    // them to @tableTypeName and @schemaName.
                    command.Parameters.AddWithValue("tableTypeName", tableTypeName);
                    command.Parameters.AddWithValue("schemaName", schemaName);
                    using (var adapter = new SqlDataAdapter(command))
                    {
                        var retSet = new DataSet();
                        // Fill runs the catalog query; an exception here is not caught in this
                        // method and propagates to the operation that asked for the names.
                        adapter.Fill(retSet);
                        // The query returns one result set. An unknown type gives an empty table
                        // rather than an error.
                        var returnData = retSet.Tables[0];
                        foreach (DataRow row in returnData.Rows)
                        {
                            // ToString gives the plain column name, for example "Employers_name_".
                            // The builders compare it with exact, case-sensitive matches through
                            // HashSet<string>.
                            names.Add(row["ColumnName"].ToString());
                        }
                    }
                    
                }
                // An unknown type name returns no rows and leaves the cache empty, so the catalog
                // is queried again on the next call.
                _tableColumnNames = names;
                // The returned list is the cached instance itself, not a copy, so a caller that
                // modified it would change what every later call sees.
                return names;
            }
            
        }

        /// <summary>
        /// Static, so one list serves every instance in the process. It starts empty, which is what
        /// makes the first call query the catalog.
        /// </summary>
        private static List<string> _tableColumnNames = new List<string>();

        #endregion

        private string GetInsertSql()
        {
            // Uses the cached list; on the first call in the process this is where the catalog is
            // read.
            var columnNames = GetTableParameterColumnNames("Forms2021", "W-2C_tbl");
            var columnHash = new HashSet<string>();
            foreach (var columnName in columnNames)
            {
                columnHash.Add(columnName);
            }
                // The column list and the select list are built side by side with the same names
                // in the same order, because INSERT ... SELECT pairs them by position.
                string insertClause = "INSERT INTO [Forms2021].[W-2C] (";
                // The select list reads @rows by column name, so the positional order of the table
                // type does not matter for this statement.
                string selectClause = ") SELECT ";
                {
            // Id is always inserted, so the caller supplies the key and the table's Id column
            // cannot be an identity column without identity insert.
            insertClause += "[Id], ";
            selectClause += "[Id], ";
            }
		// Each block adds one name to both lists. With only Id before it, this block gives "([Id],
		// [Employers_name_], " and ") SELECT [Id], [Employers_name_], ".
		if (columnHash.Contains("Employers_name_"))
		{
			insertClause += "[Employers_name_], ";
			selectClause += "[Employers_name_], ";
		}
		
		// The plain and encrypted columns are added as a pair. When the table type has the plain
		// column, the target table must also have the "_enc" column, or the server rejects the
		// statement.
		if (columnHash.Contains("Employers_FED_EIN_"))
		{
			insertClause += "[Employers_FED_EIN_], ";
			selectClause += "[Employers_FED_EIN_], ";
                // The encrypted column travels with the plain column, matching the way
                // GetDataIntoTableValue fills both of them.
                insertClause += "[Employers_FED_EIN__enc], ";
                selectClause += "[Employers_FED_EIN__enc], ";
		}
		
		// Amounts are copied column to column from @rows; no expression or rounding is applied in
		// the SQL.
		if (columnHash.Contains("Wages_tips_prev_"))
		{
			insertClause += "[Wages_tips_prev_], ";
			selectClause += "[Wages_tips_prev_], ";
		}
		
		if (columnHash.Contains("Wages_tips_corr_"))
		{
			insertClause += "[Wages_tips_corr_], ";
			selectClause += "[Wages_tips_corr_], ";
		}
		
		if (columnHash.Contains("Federal_tax_withheld_prev_"))
		{
			insertClause += "[Federal_tax_withheld_prev_], ";
			selectClause += "[Federal_tax_withheld_prev_], ";
		}
		
		if (columnHash.Contains("Federal_tax_withheld_corr_"))
		{
			insertClause += "[Federal_tax_withheld_corr_], ";
			selectClause += "[Federal_tax_withheld_corr_], ";
		}
		
		if (columnHash.Contains("Social_security_wages_prev_"))
		{
			insertClause += "[Social_security_wages_prev_], ";
			selectClause += "[Social_security_wages_prev_], ";
		}
		
		if (columnHash.Contains("Social_security_wages_corr_"))
		{
			insertClause += "[Social_security_wages_corr_], ";
			selectClause += "[Social_security_wages_corr_], ";
		}
		
		if (columnHash.Contains("Social_security_withheld_prev_"))
		{
			insertClause += "[Social_security_withheld_prev_], ";
			selectClause += "[Social_security_withheld_prev_], ";
		}
		
		if (columnHash.Contains("Social_security_withheld_corr_"))
		{
			insertClause += "[Social_security_withheld_corr_], ";
			selectClause += "[Social_security_withheld_corr_], ";
		}
		
		// Text columns are copied the same way as amounts, with no trimming or checking in the
		// statement.
		if (columnHash.Contains("Kind_of_Employer_Previous_"))
		{
			insertClause += "[Kind_of_Employer_Previous_], ";
			selectClause += "[Kind_of_Employer_Previous_], ";
		}
		
		// The social security number pair follows the same plain-plus-"_enc" rule as the tax
		// number.
		if (columnHash.Contains("Employees_SSN_"))
		{
			insertClause += "[Employees_SSN_], ";
			selectClause += "[Employees_SSN_], ";
                insertClause += "[Employees_SSN__enc], ";
                selectClause += "[Employees_SSN__enc], ";
		}
		
		if (columnHash.Contains("Kind_of_Payer_Previous_"))
		{
			insertClause += "[Kind_of_Payer_Previous_], ";
			selectClause += "[Kind_of_Payer_Previous_], ";
		}
		
		if (columnHash.Contains("Medicare_wages_prev_"))
		{
			insertClause += "[Medicare_wages_prev_], ";
			selectClause += "[Medicare_wages_prev_], ";
		}
		
		if (columnHash.Contains("Medicare_wages_corr_"))
		{
			insertClause += "[Medicare_wages_corr_], ";
			selectClause += "[Medicare_wages_corr_], ";
		}
		
		if (columnHash.Contains("Social_security_tips_prev_"))
		{
			insertClause += "[Social_security_tips_prev_], ";
			selectClause += "[Social_security_tips_prev_], ";
		}
		
		if (columnHash.Contains("Social_security_tips_corr_"))
		{
			insertClause += "[Social_security_tips_corr_], ";
			selectClause += "[Social_security_tips_corr_], ";
		}
		
		if (columnHash.Contains("Medicare_tax_withheld_prev_"))
		{
			insertClause += "[Medicare_tax_withheld_prev_], ";
			selectClause += "[Medicare_tax_withheld_prev_], ";
		}
		
		if (columnHash.Contains("Medicare_tax_withheld_corr_"))
		{
			insertClause += "[Medicare_tax_withheld_corr_], ";
			selectClause += "[Medicare_tax_withheld_corr_], ";
		}
		
		if (columnHash.Contains("Allocated_tips_prev_"))
		{
			insertClause += "[Allocated_tips_prev_], ";
			selectClause += "[Allocated_tips_prev_], ";
		}
		
		if (columnHash.Contains("Allocated_tips_corr_"))
		{
			insertClause += "[Allocated_tips_corr_], ";
			selectClause += "[Allocated_tips_corr_], ";
		}
		
		if (columnHash.Contains("Dependent_care_prev_"))
		{
			insertClause += "[Dependent_care_prev_], ";
			selectClause += "[Dependent_care_prev_], ";
		}
		
		if (columnHash.Contains("Dependent_care_corr_"))
		{
			insertClause += "[Dependent_care_corr_], ";
			selectClause += "[Dependent_care_corr_], ";
		}
		
		if (columnHash.Contains("Nonqualified_457_prev_"))
		{
			insertClause += "[Nonqualified_457_prev_], ";
			selectClause += "[Nonqualified_457_prev_], ";
		}
		
		if (columnHash.Contains("Nonqualified_457_corr_"))
		{
			insertClause += "[Nonqualified_457_corr_], ";
			selectClause += "[Nonqualified_457_corr_], ";
		}
		
		// The _12_ columns are listed slot by slot here, while the write side groups codes and
		// amounts separately; only the pairing of the two lists within this method matters.
		if (columnHash.Contains("_12_code_a_prev_"))
		{
			insertClause += "[_12_code_a_prev_], ";
			selectClause += "[_12_code_a_prev_], ";
		}
		
		if (columnHash.Contains("_12_code_a_corr_"))
		{
			insertClause += "[_12_code_a_corr_], ";
			selectClause += "[_12_code_a_corr_], ";
		}
		
		if (columnHash.Contains("_12_prev_amt_a_"))
		{
			insertClause += "[_12_prev_amt_a_], ";
			selectClause += "[_12_prev_amt_a_], ";
		}
		
		if (columnHash.Contains("_12_corr_amt_a_"))
		{
			insertClause += "[_12_corr_amt_a_], ";
			selectClause += "[_12_corr_amt_a_], ";
		}
		
		if (columnHash.Contains("_12_code_b_prev_"))
		{
			insertClause += "[_12_code_b_prev_], ";
			selectClause += "[_12_code_b_prev_], ";
		}
		
		if (columnHash.Contains("_12_code_b_corr_"))
		{
			insertClause += "[_12_code_b_corr_], ";
			selectClause += "[_12_code_b_corr_], ";
		}
		
		if (columnHash.Contains("_12_prev_amt_b_"))
		{
			insertClause += "[_12_prev_amt_b_], ";
			selectClause += "[_12_prev_amt_b_], ";
		}
		
		if (columnHash.Contains("_12_corr_amt_b_"))
		{
			insertClause += "[_12_corr_amt_b_], ";
			selectClause += "[_12_corr_amt_b_], ";
		}
		
		if (columnHash.Contains("_12_code_c_prev_"))
		{
			insertClause += "[_12_code_c_prev_], ";
			selectClause += "[_12_code_c_prev_], ";
		}
		
		if (columnHash.Contains("_12_code_c_corr_"))
		{
			insertClause += "[_12_code_c_corr_], ";
			selectClause += "[_12_code_c_corr_], ";
		}
		
		if (columnHash.Contains("_12_prev_amt_c_"))
		{
			insertClause += "[_12_prev_amt_c_], ";
			selectClause += "[_12_prev_amt_c_], ";
		}
		
		if (columnHash.Contains("_12_corr_amt_c_"))
		{
			insertClause += "[_12_corr_amt_c_], ";
			selectClause += "[_12_corr_amt_c_], ";
		}
		
		if (columnHash.Contains("_12_code_d_prev_"))
		{
			insertClause += "[_12_code_d_prev_], ";
			selectClause += "[_12_code_d_prev_], ";
		}
		
		if (columnHash.Contains("_12_code_d_corr_"))
		{
			insertClause += "[_12_code_d_corr_], ";
			selectClause += "[_12_code_d_corr_], ";
		}
		
		if (columnHash.Contains("_12_prev_amt_d_"))
		{
			insertClause += "[_12_prev_amt_d_], ";
			selectClause += "[_12_prev_amt_d_], ";
		}
		
		if (columnHash.Contains("_12_corr_amt_d_"))
		{
			insertClause += "[_12_corr_amt_d_], ";
			selectClause += "[_12_corr_amt_d_], ";
		}
		
		// Flag columns are inserted as whatever values @rows holds, NULL included, so an unset
		// flag is stored as NULL rather than false.
		if (columnHash.Contains("Statutory_employee_prev_"))
		{
			insertClause += "[Statutory_employee_prev_], ";
			selectClause += "[Statutory_employee_prev_], ";
		}
		
		if (columnHash.Contains("Statutory_employee_corr_"))
		{
			insertClause += "[Statutory_employee_corr_], ";
			selectClause += "[Statutory_employee_corr_], ";
		}
		
		if (columnHash.Contains("Retirement_plan_prev_"))
		{
			insertClause += "[Retirement_plan_prev_], ";
			selectClause += "[Retirement_plan_prev_], ";
		}
		
		if (columnHash.Contains("Retirement_plan_corr_"))
		{
			insertClause += "[Retirement_plan_corr_], ";
			selectClause += "[Retirement_plan_corr_], ";
		}
		
		if (columnHash.Contains("Thirdparty_sick_pay_prev_"))
		{
			insertClause += "[Thirdparty_sick_pay_prev_], ";
			selectClause += "[Thirdparty_sick_pay_prev_], ";
		}
		
		if (columnHash.Contains("Thirdparty_sick_pay_corr_"))
		{
			insertClause += "[Thirdparty_sick_pay_corr_], ";
			selectClause += "[Thirdparty_sick_pay_corr_], ";
		}
		
		// The Other_ slots are listed in the same prev, corr, amount order as on the read side.
		if (columnHash.Contains("Other_prev_a_"))
		{
			insertClause += "[Other_prev_a_], ";
			selectClause += "[Other_prev_a_], ";
		}
		
		if (columnHash.Contains("Other_corr_a_"))
		{
			insertClause += "[Other_corr_a_], ";
			selectClause += "[Other_corr_a_], ";
		}
		
		if (columnHash.Contains("Other_amt_prev_a_"))
		{
			insertClause += "[Other_amt_prev_a_], ";
			selectClause += "[Other_amt_prev_a_], ";
		}
		
		if (columnHash.Contains("Other_amt_corr_a_"))
		{
			insertClause += "[Other_amt_corr_a_], ";
			selectClause += "[Other_amt_corr_a_], ";
		}
		
		if (columnHash.Contains("Other_prev_b_"))
		{
			insertClause += "[Other_prev_b_], ";
			selectClause += "[Other_prev_b_], ";
		}
		
		if (columnHash.Contains("Other_corr_b_"))
		{
			insertClause += "[Other_corr_b_], ";
			selectClause += "[Other_corr_b_], ";
		}
		
		if (columnHash.Contains("Other_amt_prev_b_"))
		{
			insertClause += "[Other_amt_prev_b_], ";
			selectClause += "[Other_amt_prev_b_], ";
		}
		
		if (columnHash.Contains("Other_amt_corr_b_"))
		{
			insertClause += "[Other_amt_corr_b_], ";
			selectClause += "[Other_amt_corr_b_], ";
		}
		
		if (columnHash.Contains("Other_prev_c_"))
		{
			insertClause += "[Other_prev_c_], ";
			selectClause += "[Other_prev_c_], ";
		}
		
		if (columnHash.Contains("Other_corr_c_"))
		{
			insertClause += "[Other_corr_c_], ";
			selectClause += "[Other_corr_c_], ";
		}
		
		if (columnHash.Contains("Other_amt_prev_c_"))
		{
			insertClause += "[Other_amt_prev_c_], ";
			selectClause += "[Other_amt_prev_c_], ";
		}
		
		if (columnHash.Contains("Other_amt_corr_c_"))
		{
			insertClause += "[Other_amt_corr_c_], ";
			selectClause += "[Other_amt_corr_c_], ";
		}
		
		// State slot a is inserted as fourteen columns when the table type has all of them; any
		// missing one is left out of both lists together.
		if (columnHash.Contains("State_prev_a_"))
		{
			insertClause += "[State_prev_a_], ";
			selectClause += "[State_prev_a_], ";
		}
		
		if (columnHash.Contains("State_corr_a_"))
		{
			insertClause += "[State_corr_a_], ";
			selectClause += "[State_corr_a_], ";
		}
		
		if (columnHash.Contains("Employers_state_ID_prev_no_a_"))
		{
			insertClause += "[Employers_state_ID_prev_no_a_], ";
			selectClause += "[Employers_state_ID_prev_no_a_], ";
		}
		
		if (columnHash.Contains("Employers_state_ID_corr_no_a_"))
		{
			insertClause += "[Employers_state_ID_corr_no_a_], ";
			selectClause += "[Employers_state_ID_corr_no_a_], ";
		}
		
		if (columnHash.Contains("State_wages_tips_prev_a_"))
		{
			insertClause += "[State_wages_tips_prev_a_], ";
			selectClause += "[State_wages_tips_prev_a_], ";
		}
		
		if (columnHash.Contains("State_wages_tips_corr_a_"))
		{
			insertClause += "[State_wages_tips_corr_a_], ";
			selectClause += "[State_wages_tips_corr_a_], ";
		}
		
		if (columnHash.Contains("State_income_tax_prev_a_"))
		{
			insertClause += "[State_income_tax_prev_a_], ";
			selectClause += "[State_income_tax_prev_a_], ";
		}
		
		if (columnHash.Contains("State_income_tax_corr_a_"))
		{
			insertClause += "[State_income_tax_corr_a_], ";
			selectClause += "[State_income_tax_corr_a_], ";
		}
		
		if (columnHash.Contains("Local_wages_tips_prev_a_"))
		{
			insertClause += "[Local_wages_tips_prev_a_], ";
			selectClause += "[Local_wages_tips_prev_a_], ";
		}
		
		if (columnHash.Contains("Local_wages_tips_corr_a_"))
		{
			insertClause += "[Local_wages_tips_corr_a_], ";
			selectClause += "[Local_wages_tips_corr_a_], ";
		}
		
		if (columnHash.Contains("Local_income_tax_prev_a_"))
		{
			insertClause += "[Local_income_tax_prev_a_], ";
			selectClause += "[Local_income_tax_prev_a_], ";
		}
		
		if (columnHash.Contains("Local_income_tax_corr_a_"))
		{
			insertClause += "[Local_income_tax_corr_a_], ";
			selectClause += "[Local_income_tax_corr_a_], ";
		}
		
		if (columnHash.Contains("Locality_name_prev_a_"))
		{
			insertClause += "[Locality_name_prev_a_], ";
			selectClause += "[Locality_name_prev_a_], ";
		}
		
		if (columnHash.Contains("Locality_name_corr_a_"))
		{
			insertClause += "[Locality_name_corr_a_], ";
			selectClause += "[Locality_name_corr_a_], ";
		}
		
		// State slot b follows the same pattern with its _b_ names.
		if (columnHash.Contains("State_prev_b_"))
		{
			insertClause += "[State_prev_b_], ";
			selectClause += "[State_prev_b_], ";
		}
		
		if (columnHash.Contains("State_corr_b_"))
		{
			insertClause += "[State_corr_b_], ";
			selectClause += "[State_corr_b_], ";
		}
		
		if (columnHash.Contains("Employers_state_ID_prev_no_b_"))
		{
			insertClause += "[Employers_state_ID_prev_no_b_], ";
			selectClause += "[Employers_state_ID_prev_no_b_], ";
		}
		
		if (columnHash.Contains("Employers_state_ID_corr_no_b_"))
		{
			insertClause += "[Employers_state_ID_corr_no_b_], ";
			selectClause += "[Employers_state_ID_corr_no_b_], ";
		}
		
		if (columnHash.Contains("State_wages_tips_prev_b_"))
		{
			insertClause += "[State_wages_tips_prev_b_], ";
			selectClause += "[State_wages_tips_prev_b_], ";
		}
		
		if (columnHash.Contains("State_wages_tips_corr_b_"))
		{
			insertClause += "[State_wages_tips_corr_b_], ";
			selectClause += "[State_wages_tips_corr_b_], ";
		}
		
		if (columnHash.Contains("State_income_tax_prev_b_"))
		{
			insertClause += "[State_income_tax_prev_b_], ";
			selectClause += "[State_income_tax_prev_b_], ";
		}
		
		if (columnHash.Contains("State_income_tax_corr_b_"))
		{
			insertClause += "[State_income_tax_corr_b_], ";
			selectClause += "[State_income_tax_corr_b_], ";
		}
		
		if (columnHash.Contains("Local_wages_tips_prev_b_"))
		{
			insertClause += "[Local_wages_tips_prev_b_], ";
			selectClause += "[Local_wages_tips_prev_b_], ";
		}
		
		if (columnHash.Contains("Local_wages_tips_corr_b_"))
		{
			insertClause += "[Local_wages_tips_corr_b_], ";
			selectClause += "[Local_wages_tips_corr_b_], ";
		}
		
		if (columnHash.Contains("Local_income_tax_prev_b_"))
		{
			insertClause += "[Local_income_tax_prev_b_], ";
			selectClause += "[Local_income_tax_prev_b_], ";
		}
		
		if (columnHash.Contains("Local_income_tax_corr_b_"))
		{
			insertClause += "[Local_income_tax_corr_b_], ";
			selectClause += "[Local_income_tax_corr_b_], ";
		}
		
		if (columnHash.Contains("Locality_name_prev_b_"))
		{
			insertClause += "[Locality_name_prev_b_], ";
			selectClause += "[Locality_name_prev_b_], ";
		}
		
		if (columnHash.Contains("Locality_name_corr_b_"))
		{
			insertClause += "[Locality_name_corr_b_], ";
			selectClause += "[Locality_name_corr_b_], ";
		}
		
		// The corrected kind fields are inserted after the state slots; the position only has to
		// agree between the two lists.
		if (columnHash.Contains("Kind_of_Employer_Corrected_"))
		{
			insertClause += "[Kind_of_Employer_Corrected_], ";
			selectClause += "[Kind_of_Employer_Corrected_], ";
		}
		
		if (columnHash.Contains("Kind_of_Payer_Corrected_"))
		{
			insertClause += "[Kind_of_Payer_Corrected_], ";
			selectClause += "[Kind_of_Payer_Corrected_], ";
		}
		
		// The employee name and address fields follow; a null on the object inserts NULL.
		if (columnHash.Contains("Employees_first_"))
		{
			insertClause += "[Employees_first_], ";
			selectClause += "[Employees_first_], ";
		}
		
		if (columnHash.Contains("Initiat_"))
		{
			insertClause += "[Initiat_], ";
			selectClause += "[Initiat_], ";
		}
		
		if (columnHash.Contains("Employees_last_"))
		{
			insertClause += "[Employees_last_], ";
			selectClause += "[Employees_last_], ";
		}
		
		if (columnHash.Contains("Suff_"))
		{
			insertClause += "[Suff_], ";
			selectClause += "[Suff_], ";
		}
		
		if (columnHash.Contains("Employees_address1_"))
		{
			insertClause += "[Employees_address1_], ";
			selectClause += "[Employees_address1_], ";
		}
		
		if (columnHash.Contains("Employees_address2_"))
		{
			insertClause += "[Employees_address2_], ";
			selectClause += "[Employees_address2_], ";
		}
		
		if (columnHash.Contains("Employees_city_"))
		{
			insertClause += "[Employees_city_], ";
			selectClause += "[Employees_city_], ";
		}
		
		if (columnHash.Contains("Employees_state_"))
		{
			insertClause += "[Employees_state_], ";
			selectClause += "[Employees_state_], ";
		}
		
		if (columnHash.Contains("Employees_country_"))
		{
			insertClause += "[Employees_country_], ";
			selectClause += "[Employees_country_], ";
		}
		
		if (columnHash.Contains("Employees_code_"))
		{
			insertClause += "[Employees_code_], ";
			selectClause += "[Employees_code_], ";
		}
		
		// Phone and email columns for employer and employee are inserted as plain text.
		if (columnHash.Contains("Employers_phone_"))
		{
			insertClause += "[Employers_phone_], ";
			selectClause += "[Employers_phone_], ";
		}
		
		if (columnHash.Contains("Employees_phone_"))
		{
			insertClause += "[Employees_phone_], ";
			selectClause += "[Employees_phone_], ";
		}
		
		if (columnHash.Contains("Employers_email_"))
		{
			insertClause += "[Employers_email_], ";
			selectClause += "[Employers_email_], ";
		}
		
		if (columnHash.Contains("Employees_email_"))
		{
			insertClause += "[Employees_email_], ";
			selectClause += "[Employees_email_], ";
		}
		
		if (columnHash.Contains("Employers_address1_"))
		{
			insertClause += "[Employers_address1_], ";
			selectClause += "[Employers_address1_], ";
		}
		
		if (columnHash.Contains("Employers_address2_"))
		{
			insertClause += "[Employers_address2_], ";
			selectClause += "[Employers_address2_], ";
		}
		
		if (columnHash.Contains("Employers_city_"))
		{
			insertClause += "[Employers_city_], ";
			selectClause += "[Employers_city_], ";
		}
		
		if (columnHash.Contains("Employers_state_"))
		{
			insertClause += "[Employers_state_], ";
			selectClause += "[Employers_state_], ";
		}
		
		if (columnHash.Contains("Employers_code_"))
		{
			insertClause += "[Employers_code_], ";
			selectClause += "[Employers_code_], ";
		}
		
		if (columnHash.Contains("Employers_country_"))
		{
			insertClause += "[Employers_country_], ";
			selectClause += "[Employers_country_], ";
		}
		
		if (columnHash.Contains("Employees_prev_SSN_"))
		{
			insertClause += "[Employees_prev_SSN_], ";
			selectClause += "[Employees_prev_SSN_], ";
		}
		
		// Corrected_SSN_ is copied like the other flags, so NULL in @rows stays NULL in the table.
		if (columnHash.Contains("Corrected_SSN_"))
		{
			insertClause += "[Corrected_SSN_], ";
			selectClause += "[Corrected_SSN_], ";
		}
		
		if (columnHash.Contains("Employees_prev_name_"))
		{
			insertClause += "[Employees_prev_name_], ";
			selectClause += "[Employees_prev_name_], ";
		}
		
		if (columnHash.Contains("Prev_Initiat_"))
		{
			insertClause += "[Prev_Initiat_], ";
			selectClause += "[Prev_Initiat_], ";
		}
		
		if (columnHash.Contains("Employees_prev_last_"))
		{
			insertClause += "[Employees_prev_last_], ";
			selectClause += "[Employees_prev_last_], ";
		}
		
		if (columnHash.Contains("Prev_suff_"))
		{
			insertClause += "[Prev_suff_], ";
			selectClause += "[Prev_suff_], ";
		}
		
		// The last block still ends with ", ", which the trimming below removes.
		if (columnHash.Contains("Tax_year_"))
		{
			insertClause += "[Tax_year_], ";
			selectClause += "[Tax_year_], ";
		}
            // Drops the trailing ", " left by the last column. Example: ") SELECT [Id],
            // [Tax_year_], " becomes ") SELECT [Id], [Tax_year_]". Id is always present, so there
            // is always a comma to remove.
            insertClause = insertClause.Substring(0, insertClause.Length - 2);
            selectClause = selectClause.Substring(0, selectClause.Length - 2);
            // The result reads like "INSERT INTO [Forms2021].[W-2C] ([Id], ...) SELECT [Id], ...
            // FROM @rows".
            string sql = insertClause + selectClause + " FROM @rows";
            // Example: with a type holding only Id and Employers_name_, the result is "INSERT INTO
            // [Forms2021].[W-2C] ([Id], [Employers_name_]) SELECT [Id], [Employers_name_] FROM
            // @rows".
            return sql;
        }

        private string GetUpdateSql()
        {
            // Reads the same cached list as the other builders, so the columns updated here match
            // the columns filled in @rows.
            var columnNames = GetTableParameterColumnNames("Forms2021", "W-2C_tbl");
            var columnHash = new HashSet<string>();
            foreach (var columnName in columnNames)
            {
                columnHash.Add(columnName);
            }
                // The SET list starts empty, so the table type must contain at least one mapped
                // column besides Id for the trimmed statement to be valid SQL.
                string setClause = "UPDATE a SET ";
                // a and b are aliases; "UPDATE a" updates the stored table through its alias in
                // this FROM clause.
                string fromClause = " FROM [Forms2021].[W-2C] a INNER JOIN @rows b ";
                // Id is the join key and never appears in the SET list, so an update cannot change
                // a row's Id.
                string onClause = "ON a.[Id] = b.Id";
            
            if (columnHash.Contains("Employers_name_"))
            {
                // Every mapped column is assigned from @rows, so a null on the object overwrites
                // the stored value with NULL.
                setClause += $"a.[Employers_name_] = b.[Employers_name_], ";
            }
            
            if (columnHash.Contains("Employers_FED_EIN_"))
            {
                setClause += $"a.[Employers_FED_EIN_] = b.[Employers_FED_EIN_], ";
                // Both forms are always written together, so switching the encryption on or off
                // for an update replaces both the plain and the encrypted copy.
                setClause += $"a.[Employers_FED_EIN__enc] = b.[Employers_FED_EIN__enc], ";
            }
            
            // Amounts are assigned straight from @rows, so a null amount on the object becomes
            // NULL in the table, not 0.
            if (columnHash.Contains("Wages_tips_prev_"))
            {
                setClause += $"a.[Wages_tips_prev_] = b.[Wages_tips_prev_], ";
            }
            
            if (columnHash.Contains("Wages_tips_corr_"))
            {
                setClause += $"a.[Wages_tips_corr_] = b.[Wages_tips_corr_], ";
            }
            
            if (columnHash.Contains("Federal_tax_withheld_prev_"))
            {
                setClause += $"a.[Federal_tax_withheld_prev_] = b.[Federal_tax_withheld_prev_], ";
            }
            
            if (columnHash.Contains("Federal_tax_withheld_corr_"))
            {
                setClause += $"a.[Federal_tax_withheld_corr_] = b.[Federal_tax_withheld_corr_], ";
            }
            
            if (columnHash.Contains("Social_security_wages_prev_"))
            {
                setClause += $"a.[Social_security_wages_prev_] = b.[Social_security_wages_prev_], ";
            }
            
            if (columnHash.Contains("Social_security_wages_corr_"))
            {
                setClause += $"a.[Social_security_wages_corr_] = b.[Social_security_wages_corr_], ";
            }
            
            if (columnHash.Contains("Social_security_withheld_prev_"))
            {
                setClause += $"a.[Social_security_withheld_prev_] = b.[Social_security_withheld_prev_], ";
            }
            
            if (columnHash.Contains("Social_security_withheld_corr_"))
            {
                setClause += $"a.[Social_security_withheld_corr_] = b.[Social_security_withheld_corr_], ";
            }
            
            // Text columns are assigned the same way, with no trimming or default applied in the
            // SQL.
            if (columnHash.Contains("Kind_of_Employer_Previous_"))
            {
                setClause += $"a.[Kind_of_Employer_Previous_] = b.[Kind_of_Employer_Previous_], ";
            }
            
            // The social security number and its "_enc" partner are assigned together, matching
            // the pair filled in @rows.
            if (columnHash.Contains("Employees_SSN_"))
            {
                setClause += $"a.[Employees_SSN_] = b.[Employees_SSN_], ";
                setClause += $"a.[Employees_SSN__enc] = b.[Employees_SSN__enc], ";
            }
            
            if (columnHash.Contains("Kind_of_Payer_Previous_"))
            {
                setClause += $"a.[Kind_of_Payer_Previous_] = b.[Kind_of_Payer_Previous_], ";
            }
            
            if (columnHash.Contains("Medicare_wages_prev_"))
            {
                setClause += $"a.[Medicare_wages_prev_] = b.[Medicare_wages_prev_], ";
            }
            
            if (columnHash.Contains("Medicare_wages_corr_"))
            {
                setClause += $"a.[Medicare_wages_corr_] = b.[Medicare_wages_corr_], ";
            }
            
            if (columnHash.Contains("Social_security_tips_prev_"))
            {
                setClause += $"a.[Social_security_tips_prev_] = b.[Social_security_tips_prev_], ";
            }
            
            if (columnHash.Contains("Social_security_tips_corr_"))
            {
                setClause += $"a.[Social_security_tips_corr_] = b.[Social_security_tips_corr_], ";
            }
            
            if (columnHash.Contains("Medicare_tax_withheld_prev_"))
            {
                setClause += $"a.[Medicare_tax_withheld_prev_] = b.[Medicare_tax_withheld_prev_], ";
            }
            
            if (columnHash.Contains("Medicare_tax_withheld_corr_"))
            {
                setClause += $"a.[Medicare_tax_withheld_corr_] = b.[Medicare_tax_withheld_corr_], ";
            }
            
            if (columnHash.Contains("Allocated_tips_prev_"))
            {
                setClause += $"a.[Allocated_tips_prev_] = b.[Allocated_tips_prev_], ";
            }
            
            if (columnHash.Contains("Allocated_tips_corr_"))
            {
                setClause += $"a.[Allocated_tips_corr_] = b.[Allocated_tips_corr_], ";
            }
            
            if (columnHash.Contains("Dependent_care_prev_"))
            {
                setClause += $"a.[Dependent_care_prev_] = b.[Dependent_care_prev_], ";
            }
            
            if (columnHash.Contains("Dependent_care_corr_"))
            {
                setClause += $"a.[Dependent_care_corr_] = b.[Dependent_care_corr_], ";
            }
            
            if (columnHash.Contains("Nonqualified_457_prev_"))
            {
                setClause += $"a.[Nonqualified_457_prev_] = b.[Nonqualified_457_prev_], ";
            }
            
            if (columnHash.Contains("Nonqualified_457_corr_"))
            {
                setClause += $"a.[Nonqualified_457_corr_] = b.[Nonqualified_457_corr_], ";
            }
            
            // The _12_ slot columns are set one by one; a slot whose columns the type lacks is
            // left untouched in the table.
            if (columnHash.Contains("_12_code_a_prev_"))
            {
                setClause += $"a.[_12_code_a_prev_] = b.[_12_code_a_prev_], ";
            }
            
            if (columnHash.Contains("_12_code_a_corr_"))
            {
                setClause += $"a.[_12_code_a_corr_] = b.[_12_code_a_corr_], ";
            }
            
            if (columnHash.Contains("_12_prev_amt_a_"))
            {
                setClause += $"a.[_12_prev_amt_a_] = b.[_12_prev_amt_a_], ";
            }
            
            if (columnHash.Contains("_12_corr_amt_a_"))
            {
                setClause += $"a.[_12_corr_amt_a_] = b.[_12_corr_amt_a_], ";
            }
            
            if (columnHash.Contains("_12_code_b_prev_"))
            {
                setClause += $"a.[_12_code_b_prev_] = b.[_12_code_b_prev_], ";
            }
            
            if (columnHash.Contains("_12_code_b_corr_"))
            {
                setClause += $"a.[_12_code_b_corr_] = b.[_12_code_b_corr_], ";
            }
            
            if (columnHash.Contains("_12_prev_amt_b_"))
            {
                setClause += $"a.[_12_prev_amt_b_] = b.[_12_prev_amt_b_], ";
            }
            
            if (columnHash.Contains("_12_corr_amt_b_"))
            {
                setClause += $"a.[_12_corr_amt_b_] = b.[_12_corr_amt_b_], ";
            }
            
            if (columnHash.Contains("_12_code_c_prev_"))
            {
                setClause += $"a.[_12_code_c_prev_] = b.[_12_code_c_prev_], ";
            }
            
            if (columnHash.Contains("_12_code_c_corr_"))
            {
                setClause += $"a.[_12_code_c_corr_] = b.[_12_code_c_corr_], ";
            }
            
            if (columnHash.Contains("_12_prev_amt_c_"))
            {
                setClause += $"a.[_12_prev_amt_c_] = b.[_12_prev_amt_c_], ";
            }
            
            if (columnHash.Contains("_12_corr_amt_c_"))
            {
                setClause += $"a.[_12_corr_amt_c_] = b.[_12_corr_amt_c_], ";
            }
            
            if (columnHash.Contains("_12_code_d_prev_"))
            {
                setClause += $"a.[_12_code_d_prev_] = b.[_12_code_d_prev_], ";
            }
            
            if (columnHash.Contains("_12_code_d_corr_"))
            {
                setClause += $"a.[_12_code_d_corr_] = b.[_12_code_d_corr_], ";
            }
            
            if (columnHash.Contains("_12_prev_amt_d_"))
            {
                setClause += $"a.[_12_prev_amt_d_] = b.[_12_prev_amt_d_], ";
            }
            
            if (columnHash.Contains("_12_corr_amt_d_"))
            {
                setClause += $"a.[_12_corr_amt_d_] = b.[_12_corr_amt_d_], ";
            }
            
            // Flag columns take the @rows value directly, so a null flag on the object clears the
            // stored flag.
            if (columnHash.Contains("Statutory_employee_prev_"))
            {
                setClause += $"a.[Statutory_employee_prev_] = b.[Statutory_employee_prev_], ";
            }
            
            if (columnHash.Contains("Statutory_employee_corr_"))
            {
                setClause += $"a.[Statutory_employee_corr_] = b.[Statutory_employee_corr_], ";
            }
            
            if (columnHash.Contains("Retirement_plan_prev_"))
            {
                setClause += $"a.[Retirement_plan_prev_] = b.[Retirement_plan_prev_], ";
            }
            
            if (columnHash.Contains("Retirement_plan_corr_"))
            {
                setClause += $"a.[Retirement_plan_corr_] = b.[Retirement_plan_corr_], ";
            }
            
            if (columnHash.Contains("Thirdparty_sick_pay_prev_"))
            {
                setClause += $"a.[Thirdparty_sick_pay_prev_] = b.[Thirdparty_sick_pay_prev_], ";
            }
            
            if (columnHash.Contains("Thirdparty_sick_pay_corr_"))
            {
                setClause += $"a.[Thirdparty_sick_pay_corr_] = b.[Thirdparty_sick_pay_corr_], ";
            }
            
            // The Other_ slots are updated as text and amount pairs, each from its own @rows
            // column.
            if (columnHash.Contains("Other_prev_a_"))
            {
                setClause += $"a.[Other_prev_a_] = b.[Other_prev_a_], ";
            }
            
            if (columnHash.Contains("Other_corr_a_"))
            {
                setClause += $"a.[Other_corr_a_] = b.[Other_corr_a_], ";
            }
            
            if (columnHash.Contains("Other_amt_prev_a_"))
            {
                setClause += $"a.[Other_amt_prev_a_] = b.[Other_amt_prev_a_], ";
            }
            
            if (columnHash.Contains("Other_amt_corr_a_"))
            {
                setClause += $"a.[Other_amt_corr_a_] = b.[Other_amt_corr_a_], ";
            }
            
            if (columnHash.Contains("Other_prev_b_"))
            {
                setClause += $"a.[Other_prev_b_] = b.[Other_prev_b_], ";
            }
            
            if (columnHash.Contains("Other_corr_b_"))
            {
                setClause += $"a.[Other_corr_b_] = b.[Other_corr_b_], ";
            }
            
            if (columnHash.Contains("Other_amt_prev_b_"))
            {
                setClause += $"a.[Other_amt_prev_b_] = b.[Other_amt_prev_b_], ";
            }
            
            if (columnHash.Contains("Other_amt_corr_b_"))
            {
                setClause += $"a.[Other_amt_corr_b_] = b.[Other_amt_corr_b_], ";
            }
            
            if (columnHash.Contains("Other_prev_c_"))
            {
                setClause += $"a.[Other_prev_c_] = b.[Other_prev_c_], ";
            }
            
            if (columnHash.Contains("Other_corr_c_"))
            {
                setClause += $"a.[Other_corr_c_] = b.[Other_corr_c_], ";
            }
            
            if (columnHash.Contains("Other_amt_prev_c_"))
            {
                setClause += $"a.[Other_amt_prev_c_] = b.[Other_amt_prev_c_], ";
            }
            
            if (columnHash.Contains("Other_amt_corr_c_"))
            {
                setClause += $"a.[Other_amt_corr_c_] = b.[Other_amt_corr_c_], ";
            }
            
            // State slot a is rewritten in full; there is no check that the state and its amounts
            // were changed.
            if (columnHash.Contains("State_prev_a_"))
            {
                setClause += $"a.[State_prev_a_] = b.[State_prev_a_], ";
            }
            
            if (columnHash.Contains("State_corr_a_"))
            {
                setClause += $"a.[State_corr_a_] = b.[State_corr_a_], ";
            }
            
            if (columnHash.Contains("Employers_state_ID_prev_no_a_"))
            {
                setClause += $"a.[Employers_state_ID_prev_no_a_] = b.[Employers_state_ID_prev_no_a_], ";
            }
            
            if (columnHash.Contains("Employers_state_ID_corr_no_a_"))
            {
                setClause += $"a.[Employers_state_ID_corr_no_a_] = b.[Employers_state_ID_corr_no_a_], ";
            }
            
            if (columnHash.Contains("State_wages_tips_prev_a_"))
            {
                setClause += $"a.[State_wages_tips_prev_a_] = b.[State_wages_tips_prev_a_], ";
            }
            
            if (columnHash.Contains("State_wages_tips_corr_a_"))
            {
                setClause += $"a.[State_wages_tips_corr_a_] = b.[State_wages_tips_corr_a_], ";
            }
            
            if (columnHash.Contains("State_income_tax_prev_a_"))
            {
                setClause += $"a.[State_income_tax_prev_a_] = b.[State_income_tax_prev_a_], ";
            }
            
            if (columnHash.Contains("State_income_tax_corr_a_"))
            {
                setClause += $"a.[State_income_tax_corr_a_] = b.[State_income_tax_corr_a_], ";
            }
            
            if (columnHash.Contains("Local_wages_tips_prev_a_"))
            {
                setClause += $"a.[Local_wages_tips_prev_a_] = b.[Local_wages_tips_prev_a_], ";
            }
            
            if (columnHash.Contains("Local_wages_tips_corr_a_"))
            {
                setClause += $"a.[Local_wages_tips_corr_a_] = b.[Local_wages_tips_corr_a_], ";
            }
            
            if (columnHash.Contains("Local_income_tax_prev_a_"))
            {
                setClause += $"a.[Local_income_tax_prev_a_] = b.[Local_income_tax_prev_a_], ";
            }
            
            if (columnHash.Contains("Local_income_tax_corr_a_"))
            {
                setClause += $"a.[Local_income_tax_corr_a_] = b.[Local_income_tax_corr_a_], ";
            }
            
            if (columnHash.Contains("Locality_name_prev_a_"))
            {
                setClause += $"a.[Locality_name_prev_a_] = b.[Locality_name_prev_a_], ";
            }
            
            if (columnHash.Contains("Locality_name_corr_a_"))
            {
                setClause += $"a.[Locality_name_corr_a_] = b.[Locality_name_corr_a_], ";
            }
            
            // State slot b is rewritten the same way as slot a.
            if (columnHash.Contains("State_prev_b_"))
            {
                setClause += $"a.[State_prev_b_] = b.[State_prev_b_], ";
            }
            
            if (columnHash.Contains("State_corr_b_"))
            {
                setClause += $"a.[State_corr_b_] = b.[State_corr_b_], ";
            }
            
            if (columnHash.Contains("Employers_state_ID_prev_no_b_"))
            {
                setClause += $"a.[Employers_state_ID_prev_no_b_] = b.[Employers_state_ID_prev_no_b_], ";
            }
            
            if (columnHash.Contains("Employers_state_ID_corr_no_b_"))
            {
                setClause += $"a.[Employers_state_ID_corr_no_b_] = b.[Employers_state_ID_corr_no_b_], ";
            }
            
            if (columnHash.Contains("State_wages_tips_prev_b_"))
            {
                setClause += $"a.[State_wages_tips_prev_b_] = b.[State_wages_tips_prev_b_], ";
            }
            
            if (columnHash.Contains("State_wages_tips_corr_b_"))
            {
                setClause += $"a.[State_wages_tips_corr_b_] = b.[State_wages_tips_corr_b_], ";
            }
            
            if (columnHash.Contains("State_income_tax_prev_b_"))
            {
                setClause += $"a.[State_income_tax_prev_b_] = b.[State_income_tax_prev_b_], ";
            }
            
            if (columnHash.Contains("State_income_tax_corr_b_"))
            {
                setClause += $"a.[State_income_tax_corr_b_] = b.[State_income_tax_corr_b_], ";
            }
            
            if (columnHash.Contains("Local_wages_tips_prev_b_"))
            {
                setClause += $"a.[Local_wages_tips_prev_b_] = b.[Local_wages_tips_prev_b_], ";
            }
            
            if (columnHash.Contains("Local_wages_tips_corr_b_"))
            {
                setClause += $"a.[Local_wages_tips_corr_b_] = b.[Local_wages_tips_corr_b_], ";
            }
            
            if (columnHash.Contains("Local_income_tax_prev_b_"))
            {
                setClause += $"a.[Local_income_tax_prev_b_] = b.[Local_income_tax_prev_b_], ";
            }
            
            if (columnHash.Contains("Local_income_tax_corr_b_"))
            {
                setClause += $"a.[Local_income_tax_corr_b_] = b.[Local_income_tax_corr_b_], ";
            }
            
            if (columnHash.Contains("Locality_name_prev_b_"))
            {
                setClause += $"a.[Locality_name_prev_b_] = b.[Locality_name_prev_b_], ";
            }
            
            if (columnHash.Contains("Locality_name_corr_b_"))
            {
                setClause += $"a.[Locality_name_corr_b_] = b.[Locality_name_corr_b_], ";
            }
            
            // The corrected kind fields are assigned here, independently of the previous kind
            // fields set earlier.
            if (columnHash.Contains("Kind_of_Employer_Corrected_"))
            {
                setClause += $"a.[Kind_of_Employer_Corrected_] = b.[Kind_of_Employer_Corrected_], ";
            }
            
            if (columnHash.Contains("Kind_of_Payer_Corrected_"))
            {
                setClause += $"a.[Kind_of_Payer_Corrected_] = b.[Kind_of_Payer_Corrected_], ";
            }
            
            // Employee name fields are replaced as given; an empty string stays empty rather than
            // becoming NULL.
            if (columnHash.Contains("Employees_first_"))
            {
                setClause += $"a.[Employees_first_] = b.[Employees_first_], ";
            }
            
            if (columnHash.Contains("Initiat_"))
            {
                setClause += $"a.[Initiat_] = b.[Initiat_], ";
            }
            
            if (columnHash.Contains("Employees_last_"))
            {
                setClause += $"a.[Employees_last_] = b.[Employees_last_], ";
            }
            
            if (columnHash.Contains("Suff_"))
            {
                setClause += $"a.[Suff_] = b.[Suff_], ";
            }
            
            if (columnHash.Contains("Employees_address1_"))
            {
                setClause += $"a.[Employees_address1_] = b.[Employees_address1_], ";
            }
            
            if (columnHash.Contains("Employees_address2_"))
            {
                setClause += $"a.[Employees_address2_] = b.[Employees_address2_], ";
            }
            
            if (columnHash.Contains("Employees_city_"))
            {
                setClause += $"a.[Employees_city_] = b.[Employees_city_], ";
            }
            
            if (columnHash.Contains("Employees_state_"))
            {
                setClause += $"a.[Employees_state_] = b.[Employees_state_], ";
            }
            
            if (columnHash.Contains("Employees_country_"))
            {
                setClause += $"a.[Employees_country_] = b.[Employees_country_], ";
            }
            
            if (columnHash.Contains("Employees_code_"))
            {
                setClause += $"a.[Employees_code_] = b.[Employees_code_], ";
            }
            
            // Phone and email columns are overwritten as plain text.
            if (columnHash.Contains("Employers_phone_"))
            {
                setClause += $"a.[Employers_phone_] = b.[Employers_phone_], ";
            }
            
            if (columnHash.Contains("Employees_phone_"))
            {
                setClause += $"a.[Employees_phone_] = b.[Employees_phone_], ";
            }
            
            if (columnHash.Contains("Employers_email_"))
            {
                setClause += $"a.[Employers_email_] = b.[Employers_email_], ";
            }
            
            if (columnHash.Contains("Employees_email_"))
            {
                setClause += $"a.[Employees_email_] = b.[Employees_email_], ";
            }
            
            if (columnHash.Contains("Employers_address1_"))
            {
                setClause += $"a.[Employers_address1_] = b.[Employers_address1_], ";
            }
            
            if (columnHash.Contains("Employers_address2_"))
            {
                setClause += $"a.[Employers_address2_] = b.[Employers_address2_], ";
            }
            
            if (columnHash.Contains("Employers_city_"))
            {
                setClause += $"a.[Employers_city_] = b.[Employers_city_], ";
            }
            
            if (columnHash.Contains("Employers_state_"))
            {
                setClause += $"a.[Employers_state_] = b.[Employers_state_], ";
            }
            
            if (columnHash.Contains("Employers_code_"))
            {
                setClause += $"a.[Employers_code_] = b.[Employers_code_], ";
            }
            
            if (columnHash.Contains("Employers_country_"))
            {
                setClause += $"a.[Employers_country_] = b.[Employers_country_], ";
            }
            
            if (columnHash.Contains("Employees_prev_SSN_"))
            {
                setClause += $"a.[Employees_prev_SSN_] = b.[Employees_prev_SSN_], ";
            }
            
            // Corrected_SSN_ is assigned like any other flag column, NULL included.
            if (columnHash.Contains("Corrected_SSN_"))
            {
                setClause += $"a.[Corrected_SSN_] = b.[Corrected_SSN_], ";
            }
            
            if (columnHash.Contains("Employees_prev_name_"))
            {
                setClause += $"a.[Employees_prev_name_] = b.[Employees_prev_name_], ";
            }
            
            if (columnHash.Contains("Prev_Initiat_"))
            {
                setClause += $"a.[Prev_Initiat_] = b.[Prev_Initiat_], ";
            }
            
            if (columnHash.Contains("Employees_prev_last_"))
            {
                setClause += $"a.[Employees_prev_last_] = b.[Employees_prev_last_], ";
            }
            
            if (columnHash.Contains("Prev_suff_"))
            {
                setClause += $"a.[Prev_suff_] = b.[Prev_suff_], ";
            }
            
            // The last assignment still ends with ", ", which the trimming below removes.
            if (columnHash.Contains("Tax_year_"))
            {
                setClause += $"a.[Tax_year_] = b.[Tax_year_], ";
            }
            // Removes the trailing ", " after the last assignment before the FROM clause is
            // appended.
            setClause = setClause.Substring(0, setClause.Length - 2);
            // Example: with a type holding Id and Employers_name_, the result is "UPDATE a SET
            // a.[Employers_name_] = b.[Employers_name_] FROM [Forms2021].[W-2C] a INNER JOIN @rows
            // b ON a.[Id] = b.Id".
            string sql = setClause + fromClause + onClause;
            return sql;
        }

        /// <summary>
        /// Builds the select whose columns FillObjectFromDataRow reads back. It must stay in step
        /// with that method: a column selected here but not read is ignored, and a column read
        /// there but not selected throws.
        /// </summary>
        private string GetSelectSql()
        {
            // Reads the same cached column list, so the selected columns match the ones
            // FillObjectFromDataRow checks for.
            var columnNames = GetTableParameterColumnNames("Forms2021", "W-2C_tbl");
            var columnHash = new HashSet<string>();
            foreach (var columnName in columnNames)
            {
                columnHash.Add(columnName);
            }
                // Id is always selected first, because the mapping looks each row up by Id.
                string setClause = $"SELECT a.[Id], ";
                // a and b are aliases as in the update; only a's columns are selected, so @rows
                // contributes nothing but the matching Ids.
                string fromClause = " FROM [Forms2021].[W-2C] a INNER JOIN @rows b ";
                // The inner join drops items whose Id has no stored row, which is why those
                // objects stay unchanged after a select.
                string onClause = "ON a.[Id] = b.Id";
            
            // Each selected column is prefixed with a., so names that also exist in @rows are not
            // ambiguous.
            if (columnHash.Contains("Employers_name_"))
            {
                setClause += $"a.[Employers_name_], ";
            }
            
            if (columnHash.Contains("Employers_FED_EIN_"))
            {
                setClause += $"a.[Employers_FED_EIN_], ";
                // The encrypted column is selected alongside the plain one so the read side can
                // fall back to it when the plain column is blank.
                setClause += $"a.[Employers_FED_EIN__enc], ";
            }
            
            // Amounts are returned with their stored type; FillObjectFromDataRow reads them as
            // nullable decimals.
            if (columnHash.Contains("Wages_tips_prev_"))
            {
                setClause += $"a.[Wages_tips_prev_], ";
            }
            
            if (columnHash.Contains("Wages_tips_corr_"))
            {
                setClause += $"a.[Wages_tips_corr_], ";
            }
            
            if (columnHash.Contains("Federal_tax_withheld_prev_"))
            {
                setClause += $"a.[Federal_tax_withheld_prev_], ";
            }
            
            if (columnHash.Contains("Federal_tax_withheld_corr_"))
            {
                setClause += $"a.[Federal_tax_withheld_corr_], ";
            }
            
            if (columnHash.Contains("Social_security_wages_prev_"))
            {
                setClause += $"a.[Social_security_wages_prev_], ";
            }
            
            if (columnHash.Contains("Social_security_wages_corr_"))
            {
                setClause += $"a.[Social_security_wages_corr_], ";
            }
            
            if (columnHash.Contains("Social_security_withheld_prev_"))
            {
                setClause += $"a.[Social_security_withheld_prev_], ";
            }
            
            if (columnHash.Contains("Social_security_withheld_corr_"))
            {
                setClause += $"a.[Social_security_withheld_corr_], ";
            }
            
            if (columnHash.Contains("Kind_of_Employer_Previous_"))
            {
                setClause += $"a.[Kind_of_Employer_Previous_], ";
            }
            
            // Both the plain and the "_enc" social security number are selected, so the read side
            // can choose between them without a second query.
            if (columnHash.Contains("Employees_SSN_"))
            {
                setClause += $"a.[Employees_SSN_], ";
                setClause += $"a.[Employees_SSN__enc], ";
            }
            
            if (columnHash.Contains("Kind_of_Payer_Previous_"))
            {
                setClause += $"a.[Kind_of_Payer_Previous_], ";
            }
            
            if (columnHash.Contains("Medicare_wages_prev_"))
            {
                setClause += $"a.[Medicare_wages_prev_], ";
            }
            
            if (columnHash.Contains("Medicare_wages_corr_"))
            {
                setClause += $"a.[Medicare_wages_corr_], ";
            }
            
            if (columnHash.Contains("Social_security_tips_prev_"))
            {
                setClause += $"a.[Social_security_tips_prev_], ";
            }
            
            if (columnHash.Contains("Social_security_tips_corr_"))
            {
                setClause += $"a.[Social_security_tips_corr_], ";
            }
            
            if (columnHash.Contains("Medicare_tax_withheld_prev_"))
            {
                setClause += $"a.[Medicare_tax_withheld_prev_], ";
            }
            
            if (columnHash.Contains("Medicare_tax_withheld_corr_"))
            {
                setClause += $"a.[Medicare_tax_withheld_corr_], ";
            }
            
            if (columnHash.Contains("Allocated_tips_prev_"))
            {
                setClause += $"a.[Allocated_tips_prev_], ";
            }
            
            if (columnHash.Contains("Allocated_tips_corr_"))
            {
                setClause += $"a.[Allocated_tips_corr_], ";
            }
            
            if (columnHash.Contains("Dependent_care_prev_"))
            {
                setClause += $"a.[Dependent_care_prev_], ";
            }
            
            if (columnHash.Contains("Dependent_care_corr_"))
            {
                setClause += $"a.[Dependent_care_corr_], ";
            }
            
            if (columnHash.Contains("Nonqualified_457_prev_"))
            {
                setClause += $"a.[Nonqualified_457_prev_], ";
            }
            
            if (columnHash.Contains("Nonqualified_457_corr_"))
            {
                setClause += $"a.[Nonqualified_457_corr_], ";
            }
            
            // The _12_ slot columns are selected in slot order; the read side looks them up by
            // name, so this order is free.
            if (columnHash.Contains("_12_code_a_prev_"))
            {
                setClause += $"a.[_12_code_a_prev_], ";
            }
            
            if (columnHash.Contains("_12_code_a_corr_"))
            {
                setClause += $"a.[_12_code_a_corr_], ";
            }
            
            if (columnHash.Contains("_12_prev_amt_a_"))
            {
                setClause += $"a.[_12_prev_amt_a_], ";
            }
            
            if (columnHash.Contains("_12_corr_amt_a_"))
            {
                setClause += $"a.[_12_corr_amt_a_], ";
            }
            
            if (columnHash.Contains("_12_code_b_prev_"))
            {
                setClause += $"a.[_12_code_b_prev_], ";
            }
            
            if (columnHash.Contains("_12_code_b_corr_"))
            {
                setClause += $"a.[_12_code_b_corr_], ";
            }
            
            if (columnHash.Contains("_12_prev_amt_b_"))
            {
                setClause += $"a.[_12_prev_amt_b_], ";
            }
            
            if (columnHash.Contains("_12_corr_amt_b_"))
            {
                setClause += $"a.[_12_corr_amt_b_], ";
            }
            
            if (columnHash.Contains("_12_code_c_prev_"))
            {
                setClause += $"a.[_12_code_c_prev_], ";
            }
            
            if (columnHash.Contains("_12_code_c_corr_"))
            {
                setClause += $"a.[_12_code_c_corr_], ";
            }
            
            if (columnHash.Contains("_12_prev_amt_c_"))
            {
                setClause += $"a.[_12_prev_amt_c_], ";
            }
            
            if (columnHash.Contains("_12_corr_amt_c_"))
            {
                setClause += $"a.[_12_corr_amt_c_], ";
            }
            
            if (columnHash.Contains("_12_code_d_prev_"))
            {
                setClause += $"a.[_12_code_d_prev_], ";
            }
            
            if (columnHash.Contains("_12_code_d_corr_"))
            {
                setClause += $"a.[_12_code_d_corr_], ";
            }
            
            if (columnHash.Contains("_12_prev_amt_d_"))
            {
                setClause += $"a.[_12_prev_amt_d_], ";
            }
            
            if (columnHash.Contains("_12_corr_amt_d_"))
            {
                setClause += $"a.[_12_corr_amt_d_], ";
            }
            
            // Flag columns are selected as stored, and NULL comes back as DBNull for the read side
            // to turn into null.
            if (columnHash.Contains("Statutory_employee_prev_"))
            {
                setClause += $"a.[Statutory_employee_prev_], ";
            }
            
            if (columnHash.Contains("Statutory_employee_corr_"))
            {
                setClause += $"a.[Statutory_employee_corr_], ";
            }
            
            if (columnHash.Contains("Retirement_plan_prev_"))
            {
                setClause += $"a.[Retirement_plan_prev_], ";
            }
            
            if (columnHash.Contains("Retirement_plan_corr_"))
            {
                setClause += $"a.[Retirement_plan_corr_], ";
            }
            
            if (columnHash.Contains("Thirdparty_sick_pay_prev_"))
            {
                setClause += $"a.[Thirdparty_sick_pay_prev_], ";
            }
            
            if (columnHash.Contains("Thirdparty_sick_pay_corr_"))
            {
                setClause += $"a.[Thirdparty_sick_pay_corr_], ";
            }
            
            // The Other_ slot columns are selected only when the table type has them, the same
            // guard the read side uses.
            if (columnHash.Contains("Other_prev_a_"))
            {
                setClause += $"a.[Other_prev_a_], ";
            }
            
            if (columnHash.Contains("Other_corr_a_"))
            {
                setClause += $"a.[Other_corr_a_], ";
            }
            
            if (columnHash.Contains("Other_amt_prev_a_"))
            {
                setClause += $"a.[Other_amt_prev_a_], ";
            }
            
            if (columnHash.Contains("Other_amt_corr_a_"))
            {
                setClause += $"a.[Other_amt_corr_a_], ";
            }
            
            if (columnHash.Contains("Other_prev_b_"))
            {
                setClause += $"a.[Other_prev_b_], ";
            }
            
            if (columnHash.Contains("Other_corr_b_"))
            {
                setClause += $"a.[Other_corr_b_], ";
            }
            
            if (columnHash.Contains("Other_amt_prev_b_"))
            {
                setClause += $"a.[Other_amt_prev_b_], ";
            }
            
            if (columnHash.Contains("Other_amt_corr_b_"))
            {
                setClause += $"a.[Other_amt_corr_b_], ";
            }
            
            if (columnHash.Contains("Other_prev_c_"))
            {
                setClause += $"a.[Other_prev_c_], ";
            }
            
            if (columnHash.Contains("Other_corr_c_"))
            {
                setClause += $"a.[Other_corr_c_], ";
            }
            
            if (columnHash.Contains("Other_amt_prev_c_"))
            {
                setClause += $"a.[Other_amt_prev_c_], ";
            }
            
            if (columnHash.Contains("Other_amt_corr_c_"))
            {
                setClause += $"a.[Other_amt_corr_c_], ";
            }
            
            // State slot a is selected column by column under the same guards as the write side.
            if (columnHash.Contains("State_prev_a_"))
            {
                setClause += $"a.[State_prev_a_], ";
            }
            
            if (columnHash.Contains("State_corr_a_"))
            {
                setClause += $"a.[State_corr_a_], ";
            }
            
            if (columnHash.Contains("Employers_state_ID_prev_no_a_"))
            {
                setClause += $"a.[Employers_state_ID_prev_no_a_], ";
            }
            
            if (columnHash.Contains("Employers_state_ID_corr_no_a_"))
            {
                setClause += $"a.[Employers_state_ID_corr_no_a_], ";
            }
            
            if (columnHash.Contains("State_wages_tips_prev_a_"))
            {
                setClause += $"a.[State_wages_tips_prev_a_], ";
            }
            
            if (columnHash.Contains("State_wages_tips_corr_a_"))
            {
                setClause += $"a.[State_wages_tips_corr_a_], ";
            }
            
            if (columnHash.Contains("State_income_tax_prev_a_"))
            {
                setClause += $"a.[State_income_tax_prev_a_], ";
            }
            
            if (columnHash.Contains("State_income_tax_corr_a_"))
            {
                setClause += $"a.[State_income_tax_corr_a_], ";
            }
            
            if (columnHash.Contains("Local_wages_tips_prev_a_"))
            {
                setClause += $"a.[Local_wages_tips_prev_a_], ";
            }
            
            if (columnHash.Contains("Local_wages_tips_corr_a_"))
            {
                setClause += $"a.[Local_wages_tips_corr_a_], ";
            }
            
            if (columnHash.Contains("Local_income_tax_prev_a_"))
            {
                setClause += $"a.[Local_income_tax_prev_a_], ";
            }
            
            if (columnHash.Contains("Local_income_tax_corr_a_"))
            {
                setClause += $"a.[Local_income_tax_corr_a_], ";
            }
            
            if (columnHash.Contains("Locality_name_prev_a_"))
            {
                setClause += $"a.[Locality_name_prev_a_], ";
            }
            
            if (columnHash.Contains("Locality_name_corr_a_"))
            {
                setClause += $"a.[Locality_name_corr_a_], ";
            }
            
            // State slot b follows slot a's pattern with its _b_ names.
            if (columnHash.Contains("State_prev_b_"))
            {
                setClause += $"a.[State_prev_b_], ";
            }
            
            if (columnHash.Contains("State_corr_b_"))
            {
                setClause += $"a.[State_corr_b_], ";
            }
            
            if (columnHash.Contains("Employers_state_ID_prev_no_b_"))
            {
                setClause += $"a.[Employers_state_ID_prev_no_b_], ";
            }
            
            if (columnHash.Contains("Employers_state_ID_corr_no_b_"))
            {
                setClause += $"a.[Employers_state_ID_corr_no_b_], ";
            }
            
            if (columnHash.Contains("State_wages_tips_prev_b_"))
            {
                setClause += $"a.[State_wages_tips_prev_b_], ";
            }
            
            if (columnHash.Contains("State_wages_tips_corr_b_"))
            {
                setClause += $"a.[State_wages_tips_corr_b_], ";
            }
            
            if (columnHash.Contains("State_income_tax_prev_b_"))
            {
                setClause += $"a.[State_income_tax_prev_b_], ";
            }
            
            if (columnHash.Contains("State_income_tax_corr_b_"))
            {
                setClause += $"a.[State_income_tax_corr_b_], ";
            }
            
            if (columnHash.Contains("Local_wages_tips_prev_b_"))
            {
                setClause += $"a.[Local_wages_tips_prev_b_], ";
            }
            
            if (columnHash.Contains("Local_wages_tips_corr_b_"))
            {
                setClause += $"a.[Local_wages_tips_corr_b_], ";
            }
            
            if (columnHash.Contains("Local_income_tax_prev_b_"))
            {
                setClause += $"a.[Local_income_tax_prev_b_], ";
            }
            
            if (columnHash.Contains("Local_income_tax_corr_b_"))
            {
                setClause += $"a.[Local_income_tax_corr_b_], ";
            }
            
            if (columnHash.Contains("Locality_name_prev_b_"))
            {
                setClause += $"a.[Locality_name_prev_b_], ";
            }
            
            if (columnHash.Contains("Locality_name_corr_b_"))
            {
                setClause += $"a.[Locality_name_corr_b_], ";
            }
            
            // The corrected kind fields are selected here, matching their reads near the end of
            // FillObjectFromDataRow.
            if (columnHash.Contains("Kind_of_Employer_Corrected_"))
            {
                setClause += $"a.[Kind_of_Employer_Corrected_], ";
            }
            
            if (columnHash.Contains("Kind_of_Payer_Corrected_"))
            {
                setClause += $"a.[Kind_of_Payer_Corrected_], ";
            }
            
            // Employee name fields are selected individually; nothing combines them into a full
            // name.
            if (columnHash.Contains("Employees_first_"))
            {
                setClause += $"a.[Employees_first_], ";
            }
            
            if (columnHash.Contains("Initiat_"))
            {
                setClause += $"a.[Initiat_], ";
            }
            
            if (columnHash.Contains("Employees_last_"))
            {
                setClause += $"a.[Employees_last_], ";
            }
            
            if (columnHash.Contains("Suff_"))
            {
                setClause += $"a.[Suff_], ";
            }
            
            if (columnHash.Contains("Employees_address1_"))
            {
                setClause += $"a.[Employees_address1_], ";
            }
            
            if (columnHash.Contains("Employees_address2_"))
            {
                setClause += $"a.[Employees_address2_], ";
            }
            
            if (columnHash.Contains("Employees_city_"))
            {
                setClause += $"a.[Employees_city_], ";
            }
            
            if (columnHash.Contains("Employees_state_"))
            {
                setClause += $"a.[Employees_state_], ";
            }
            
            if (columnHash.Contains("Employees_country_"))
            {
                setClause += $"a.[Employees_country_], ";
            }
            
            if (columnHash.Contains("Employees_code_"))
            {
                setClause += $"a.[Employees_code_], ";
            }
            
            // Phone and email columns are returned as stored, with no formatting.
            if (columnHash.Contains("Employers_phone_"))
            {
                setClause += $"a.[Employers_phone_], ";
            }
            
            if (columnHash.Contains("Employees_phone_"))
            {
                setClause += $"a.[Employees_phone_], ";
            }
            
            if (columnHash.Contains("Employers_email_"))
            {
                setClause += $"a.[Employers_email_], ";
            }
            
            if (columnHash.Contains("Employees_email_"))
            {
                setClause += $"a.[Employees_email_], ";
            }
            
            if (columnHash.Contains("Employers_address1_"))
            {
                setClause += $"a.[Employers_address1_], ";
            }
            
            if (columnHash.Contains("Employers_address2_"))
            {
                setClause += $"a.[Employers_address2_], ";
            }
            
            if (columnHash.Contains("Employers_city_"))
            {
                setClause += $"a.[Employers_city_], ";
            }
            
            if (columnHash.Contains("Employers_state_"))
            {
                setClause += $"a.[Employers_state_], ";
            }
            
            if (columnHash.Contains("Employers_code_"))
            {
                setClause += $"a.[Employers_code_], ";
            }
            
            if (columnHash.Contains("Employers_country_"))
            {
                setClause += $"a.[Employers_country_], ";
            }
            
            // Employees_prev_SSN_ is selected alone, with no "_enc" partner, matching its plain
            // read.
            if (columnHash.Contains("Employees_prev_SSN_"))
            {
                setClause += $"a.[Employees_prev_SSN_], ";
            }
            
            // Corrected_SSN_ is selected like the other flags and read back as a nullable boolean.
            if (columnHash.Contains("Corrected_SSN_"))
            {
                setClause += $"a.[Corrected_SSN_], ";
            }
            
            if (columnHash.Contains("Employees_prev_name_"))
            {
                setClause += $"a.[Employees_prev_name_], ";
            }
            
            if (columnHash.Contains("Prev_Initiat_"))
            {
                setClause += $"a.[Prev_Initiat_], ";
            }
            
            if (columnHash.Contains("Employees_prev_last_"))
            {
                setClause += $"a.[Employees_prev_last_], ";
            }
            
            if (columnHash.Contains("Prev_suff_"))
            {
                setClause += $"a.[Prev_suff_], ";
            }
            
            // The last selected column still ends with ", ", which the trimming below removes.
            if (columnHash.Contains("Tax_year_"))
            {
                setClause += $"a.[Tax_year_], ";
            }
            // Removes the trailing ", ". Since a.[Id] is always present, the select list is never
            // empty after trimming.
            setClause = setClause.Substring(0, setClause.Length - 2);
            // The result reads like "SELECT a.[Id], ... FROM [Forms2021].[W-2C] a INNER JOIN @rows
            // b ON a.[Id] = b.Id". Only rows whose Id appears in @rows are returned.
            string sql = setClause + fromClause + onClause;
            // The statement returns one row per stored row whose Id appears in @rows. ExecuteData
            // maps each one back to its object through the lookup.
            return sql;
        }
    }
}
