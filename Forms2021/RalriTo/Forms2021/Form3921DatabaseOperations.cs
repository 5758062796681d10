/*
 * Moves lists of 3921 records between the program and the [Forms2021].[3921] table on SQL Server,
 * sending each whole list in one round trip as a table-valued parameter named @rows of type
 * Forms2021.3921_tbl. Every generated statement and every packed DataTable is shaped by that table
 * type's column list, which is read from the system catalog once and then cached for the process,
 * so a column takes part only if the type declares it and a branch below names it. SetConnection
 * must run before Select, Insert, Update or Delete. Each of those filters the incoming objects to
 * IForm3921Record, builds its SQL, packs the records and executes. Select, Update and Delete also
 * index the records by Id, and Select uses that index to write the returned columns back into the
 * same objects, while errors raised by the command itself come back inside a failed
 * DatabaseOperationResult instead of being thrown.
 */
using FireFormInterfaces; using FireFormInterfaces.Forms2021; using System; using System.Collections.Generic;
using System.Data; using System.Data.SqlClient; using System.Linq;

namespace RalriTo.Forms2021 {
    /// <summary>
    /// Each instance holds its own connection, transaction and Id index, but the table-type column
    /// list is static, so every instance shares the first list that was loaded.
    /// </summary>
    [FormType("3921"), FormYear(2021), DataOperations]
    public class Form3921DatabaseOperations : IDatabaseOperations {
        
        /// <summary>
        /// Stores the two string transforms in _encrypt and _decrypt for this instance.
        /// </summary>
        public void SetEncryptionMethods(Func<string, string> encrypt,
        Func<string, string> decrypt) { _encrypt = encrypt; _decrypt = decrypt; }
        
        /// <summary>
        /// Copies the connection and transaction out of the wrapper. Every command this instance
        /// builds gets that connection, and it gets the transaction too when the transaction is not
        /// null. Calling this again replaces both.
        /// </summary>
        public void SetConnection(IDatabaseConnection connection) {
            _connection = connection.Connection; _transaction = connection.Transaction; }
        /// <summary>
        /// Reads the stored row for every record whose Id appears in the list and writes its
        /// columns back into that same object. Records with no stored row are left unchanged, and
        /// the result does not say which ones were found.
        /// </summary>
        public DatabaseOperationResult Select(List<object> dataItems) {
            CheckConnection(); var sql = GetSelectSql();
            // The Id index must exist before ExecuteData runs, because result rows are routed to
            // objects through it. A repeated Id makes ToDictionary throw here, before the try
            // block, so that exception leaves Select instead of coming back in the result.
            FillDictionary(ChangeListType(dataItems)); return ExecuteData(ChangeListType(dataItems), sql); }
        public DatabaseOperationResult Insert(List<object> dataItems) {
            CheckConnection(); var sql = GetInsertSql(); return ExecuteSql(ChangeListType(dataItems), sql); }
        /// <summary>
        /// Overwrites every known table-type column except Id in the stored rows whose Id matches a
        /// record. Records with no matching row change nothing, and success does not report how
        /// many rows were hit.
        /// </summary>
        public DatabaseOperationResult Update(List<object> dataItems) {
            CheckConnection(); var sql = GetUpdateSql();
            FillDictionary(ChangeListType(dataItems)); return ExecuteSql(ChangeListType(dataItems), sql); }
        public DatabaseOperationResult Delete(List<object> dataItems) {
            CheckConnection(); var sql = GetDeleteSql();
            FillDictionary(ChangeListType(dataItems)); return ExecuteSql(ChangeListType(dataItems), sql); }
        /// <summary>
        /// Keeps, in list order, only the elements whose runtime type implements IForm3921Record,
        /// casts them, and drops any other objects without error. A null element makes q.GetType()
        /// throw NullReferenceException.
        /// </summary>
        private List<IForm3921Record> ChangeListType(List<object> objects) { var type = typeof(IForm3921Record);
            var output = objects.Where(q => type.IsAssignableFrom(q.GetType())).
                Select(q => (IForm3921Record)q).ToList(); return output; }
        /// <summary>
        /// Applies the same filter as ChangeListType but returns the objects uncast, which shows a
        /// caller beforehand which items these operations will act on.
        /// </summary>
        public List<object> ExtractOperableItems(List<object> objects) { var type = typeof(IForm3921Record);
            var output = objects.Where(q => type.IsAssignableFrom(q.GetType())).ToList(); return output; }
        /// <summary>
        /// Runs first in every public data operation. It requires SetConnection to have supplied a
        /// non-null connection.
        /// </summary>
        private void CheckConnection() { 
            if (_connection == null) { throw new Exception("SetConnection must be called before other methods"); } }
        private void ClearDictionaries() { _IdDataObjectDict.Clear(); }
        /// <summary>
        /// Replaces the Id index with one built from this list. ToDictionary throws
        /// ArgumentException on a repeated key, for example two records that both have Id 7, so a
        /// batch must carry distinct Ids.
        /// </summary>
        private void FillDictionary(List<IForm3921Record> dataItems) { ClearDictionaries();
            _IdDataObjectDict = dataItems.ToDictionary(x => x.Id, x => x); }
        private DatabaseOperationResult ExecuteData(List<IForm3921Record> dataItems, string sql) {
            if (_connection.State == ConnectionState.Closed) { _connection.Open(); }
            using (var cmd = new SqlCommand()) { if (_transaction != null) { cmd.Transaction = _transaction; }
                cmd.Connection = _connection; cmd.CommandType = CommandType.Text; cmd.CommandText = sql;
                // The structured parameter names the server's table type. Its DataTable columns
                // are matched to that type by position, so GetDataIntoTableValue must add them in
                // the catalog's column order.
                var dataTable = GetDataIntoTableValue(dataItems);  var param = new SqlParameter("@rows", SqlDbType.Structured) { 
                    Value = dataTable, TypeName = "Forms2021.3921_tbl" }; cmd.Parameters.Add(param);
                // Only the first result table is read. A result row whose Id is not in the index
                // throws inside the try, so it comes back as a failed result, but objects already
                // filled from earlier rows keep their new values.
                try { using (var dataAdapter = new SqlDataAdapter(cmd)) { DataSet dataSet = new DataSet();
                        dataAdapter.Fill(dataSet); var dataTable2 = dataSet.Tables[0];
                        foreach (DataRow dataRow in dataTable2.Rows) { var dataObject = FindDataObjectUsingDataRow(dataRow);
                            if (dataObject == null) { throw new Exception("Value not found when mapping results"); }
                            FillObjectFromDataRow(dataRow, dataObject); } }
                    return new DatabaseOperationResult(true, null, ""); }
                catch (Exception e) { return new DatabaseOperationResult(false, e, sql); } } 
        }
        /// <summary>
        /// Reads Id by casting straight to long, so the result column must arrive as bigint. It
        /// returns null when no record in the current index has that Id.
        /// </summary>
        private IForm3921Record FindDataObjectUsingDataRow(DataRow row) { var id = (long)row["Id"]; if (_IdDataObjectDict.ContainsKey(id)) {
                return _IdDataObjectDict[id]; } return null; }
        /// <summary>
        /// Copies each known column from the result row into the record, but only the columns the
        /// table type declares, because GetSelectSql selects exactly those. A property whose column
        /// is absent from the type keeps its old value. Field&lt;T&gt; with nullable or string
        /// types turns a database NULL into null, so a NULL in the table clears the property.
        /// </summary>
        private void FillObjectFromDataRow(DataRow row, IForm3921Record dataObject) {
            // After the first call this comes from the static cache, so mapping a row does not
            // query the catalog again.
            var columnNames = GetTableParameterColumnNames("Forms2021", "3921_tbl"); var columnNameHash = new HashSet<string>();
            foreach (var item in columnNames) { columnNameHash.Add(item); } dataObject.Id = (long)row["Id"];
            if (columnNameHash.Contains("VOID_")) { dataObject.VOID_ = row.Field<bool?>("VOID_"); }
            if (columnNameHash.Contains("CORRECTED_")) { dataObject.CORRECTED_ = row.Field<bool?>("CORRECTED_"); }
            if (columnNameHash.Contains("TRANSFERORS_Name1_")) { dataObject.TRANSFERORS_Name1_ = row.Field<string>("TRANSFERORS_Name1_"); }
            if (columnNameHash.Contains("TRANSFERORS_address_1_")) { dataObject.TRANSFERORS_address_1_ = row.Field<string>("TRANSFERORS_address_1_"); }
            if (columnNameHash.Contains("TRANSFERORS_address_2_")) { dataObject.TRANSFERORS_address_2_ = row.Field<string>("TRANSFERORS_address_2_"); }
            if (columnNameHash.Contains("TRANSFERORS_city_")) { dataObject.TRANSFERORS_city_ = row.Field<string>("TRANSFERORS_city_"); }
            if (columnNameHash.Contains("TRANSFERORS_country_code_")) { dataObject.TRANSFERORS_country_code_ = row.Field<string>("TRANSFERORS_country_code_"); }
            if (columnNameHash.Contains("TRANSFERORS_ZIP_code_")) { dataObject.TRANSFERORS_ZIP_code_ = row.Field<string>("TRANSFERORS_ZIP_code_"); }
            if (columnNameHash.Contains("TRANSFERORS_TIN_")) { dataObject.TRANSFERORS_TIN_ = row.Field<string>("TRANSFERORS_TIN_"); }
            if (columnNameHash.Contains("EMPLOYEES_TIN_")) { dataObject.EMPLOYEES_TIN_ = row.Field<string>("EMPLOYEES_TIN_"); }
            if (columnNameHash.Contains("EMPLOYEES_Name1_")) { dataObject.EMPLOYEES_Name1_ = row.Field<string>("EMPLOYEES_Name1_"); }
            if (columnNameHash.Contains("EMPLOYEES_Name2_")) { dataObject.EMPLOYEES_Name2_ = row.Field<string>("EMPLOYEES_Name2_"); }
            if (columnNameHash.Contains("EMPLOYEES_address_1_")) { dataObject.EMPLOYEES_address_1_ = row.Field<string>("EMPLOYEES_address_1_"); }
            if (columnNameHash.Contains("EMPLOYEES_city_")) { dataObject.EMPLOYEES_city_ = row.Field<string>("EMPLOYEES_city_"); }
            if (columnNameHash.Contains("EMPLOYEES_state_")) { dataObject.EMPLOYEES_state_ = row.Field<string>("EMPLOYEES_state_"); }
            if (columnNameHash.Contains("EMPLOYEES_country_")) { dataObject.EMPLOYEES_country_ = row.Field<string>("EMPLOYEES_country_"); }
            if (columnNameHash.Contains("EMPLOYEES_ZIP_")) { dataObject.EMPLOYEES_ZIP_ = row.Field<string>("EMPLOYEES_ZIP_"); }
            // Dates and amounts are read as nullable DateTime and decimal, so the result columns
            // must have those types, or Field<T> throws InvalidCastException inside ExecuteData's
            // try.
            if (columnNameHash.Contains("Date_option_granted_")) { dataObject.Date_option_granted_ = row.Field<DateTime?>("Date_option_granted_"); }
            if (columnNameHash.Contains("Date_option_exercised_")) { dataObject.Date_option_exercised_ = row.Field<DateTime?>("Date_option_exercised_"); }
            if (columnNameHash.Contains("Exercise_price_PerShare_")) { dataObject.Exercise_price_PerShare_ = row.Field<decimal?>("Exercise_price_PerShare_"); }
            if (columnNameHash.Contains("FMV_PerShare_exercise_date_")) { dataObject.FMV_PerShare_exercise_date_ = row.Field<decimal?>("FMV_PerShare_exercise_date_"); }
            // The share count is read as a string, so this column must come back as text and not
            // as a numeric type.
            if (columnNameHash.Contains("No_shares_transferred_")) { dataObject.No_shares_transferred_ = row.Field<string>("No_shares_transferred_"); }
            if (columnNameHash.Contains("Other_than_transferor_info_")) { dataObject.Other_than_transferor_info_ = row.Field<string>("Other_than_transferor_info_"); }
            if (columnNameHash.Contains("Account_number_")) { dataObject.Account_number_ = row.Field<string>("Account_number_"); }
            if (columnNameHash.Contains("TRANSFERORS_telephone_number_")) { dataObject.TRANSFERORS_telephone_number_ = row.Field<string>("TRANSFERORS_telephone_number_"); }
            if (columnNameHash.Contains("TRANSFERORS_state_")) { dataObject.TRANSFERORS_state_ = row.Field<string>("TRANSFERORS_state_"); }
            if (columnNameHash.Contains("TRANSFERORS_email_")) { dataObject.TRANSFERORS_email_ = row.Field<string>("TRANSFERORS_email_"); }
            if (columnNameHash.Contains("EMPLOYEES_email_")) { dataObject.EMPLOYEES_email_ = row.Field<string>("EMPLOYEES_email_"); }
            if (columnNameHash.Contains("EMPLOYEES_phone_")) { dataObject.EMPLOYEES_phone_ = row.Field<string>("EMPLOYEES_phone_"); }
            if (columnNameHash.Contains("TRANSFERORS_phone_")) { dataObject.TRANSFERORS_phone_ = row.Field<string>("TRANSFERORS_phone_"); }
        }
        private DatabaseOperationResult ExecuteSql(List<IForm3921Record> dataItems, string sql) {
            if (_connection.State == ConnectionState.Closed) { _connection.Open(); }
            using (var cmd = new SqlCommand()) { if (_transaction != null) { cmd.Transaction = _transaction; }
                cmd.Connection = _connection; cmd.CommandType = CommandType.Text; cmd.CommandText = sql;
                var dataTable = GetDataIntoTableValue(dataItems);  var param = new SqlParameter("@rows", SqlDbType.Structured) {
                    Value = dataTable, TypeName = "Forms2021.3921_tbl" }; cmd.Parameters.Add(param);
                try { cmd.ExecuteNonQuery(); return new DatabaseOperationResult(true, null, ""); }
                catch (Exception e) { return new DatabaseOperationResult(false, e, sql); } }
        }
        private DataTable GetDataIntoTableValue(List<IForm3921Record> dataItems) {
            var dataTable = new DataTable(); var columnNames = GetTableParameterColumnNames("Forms2021", "3921_tbl");
            // The columns hold text: amounts and dates are written in the invariant culture, which the server reads.
            dataTable.ColumnChanging += (sender, e) => e.ProposedValue = (e.ProposedValue as IFormattable)?.ToString(null, System.Globalization.CultureInfo.InvariantCulture) ?? e.ProposedValue;
            // The hash set gives the per-column checks below constant-time lookups against the
            // same list that defined the DataTable's columns.
            var columnNameHash = new HashSet<string>(); foreach (var item in columnNames) { dataTable.Columns.Add(item); columnNameHash.Add(item); }
            // Id is written unconditionally, so the table type must declare a column named Id, or
            // this indexer throws ArgumentException.
            foreach (var item in dataItems) { var row = dataTable.NewRow(); row["Id"] = item.Id;
                // Only VOID_ and CORRECTED_ turn a null value into DBNull explicitly. The other
                // properties are assigned as they are.
                if (columnNameHash.Contains("VOID_")) { if (item.VOID_ != null) { row["VOID_"] = item.VOID_; }
                    else { row["VOID_"] = DBNull.Value; } } if (columnNameHash.Contains("CORRECTED_")) {
                    if (item.CORRECTED_ != null) { row["CORRECTED_"] = item.CORRECTED_; } else { row["CORRECTED_"] = DBNull.Value; } }
                if (columnNameHash.Contains("TRANSFERORS_Name1_")) { row["TRANSFERORS_Name1_"] = item.TRANSFERORS_Name1_; }
                if (columnNameHash.Contains("TRANSFERORS_address_1_")) { row["TRANSFERORS_address_1_"] = item.TRANSFERORS_address_1_; }
                if (columnNameHash.Contains("TRANSFERORS_address_2_")) { row["TRANSFERORS_address_2_"] = item.TRANSFERORS_address_2_; }
                if (columnNameHash.Contains("TRANSFERORS_city_")) { row["TRANSFERORS_city_"] = item.TRANSFERORS_city_; }
                if (columnNameHash.Contains("TRANSFERORS_country_code_")) { row["TRANSFERORS_country_code_"] = item.TRANSFERORS_country_code_; }
                if (columnNameHash.Contains("TRANSFERORS_ZIP_code_")) { row["TRANSFERORS_ZIP_code_"] = item.TRANSFERORS_ZIP_code_; }
                if (columnNameHash.Contains("TRANSFERORS_TIN_")) { row["TRANSFERORS_TIN_"] = item.TRANSFERORS_TIN_; }
                if (columnNameHash.Contains("EMPLOYEES_TIN_")) { row["EMPLOYEES_TIN_"] = item.EMPLOYEES_TIN_; }
                if (columnNameHash.Contains("EMPLOYEES_Name1_")) { row["EMPLOYEES_Name1_"] = item.EMPLOYEES_Name1_; }
                if (columnNameHash.Contains("EMPLOYEES_Name2_")) { row["EMPLOYEES_Name2_"] = item.EMPLOYEES_Name2_; }
                if (columnNameHash.Contains("EMPLOYEES_address_1_")) { row["EMPLOYEES_address_1_"] = item.EMPLOYEES_address_1_; }
                if (columnNameHash.Contains("EMPLOYEES_city_")) { row["EMPLOYEES_city_"] = item.EMPLOYEES_city_; }
                if (columnNameHash.Contains("EMPLOYEES_state_")) { row["EMPLOYEES_state_"] = item.EMPLOYEES_state_; }
                if (columnNameHash.Contains("EMPLOYEES_country_")) { row["EMPLOYEES_country_"] = item.EMPLOYEES_country_; }
                if (columnNameHash.Contains("EMPLOYEES_ZIP_")) { row["EMPLOYEES_ZIP_"] = item.EMPLOYEES_ZIP_; }
                // Each of these assignments passes through the ColumnChanging handler above. For
                // example, a decimal 12.5 is stored as the text "12.5" whatever the thread
                // culture.
                if (columnNameHash.Contains("Date_option_granted_")) { row["Date_option_granted_"] = item.Date_option_granted_; }
                if (columnNameHash.Contains("Date_option_exercised_")) { row["Date_option_exercised_"] = item.Date_option_exercised_; }
                if (columnNameHash.Contains("Exercise_price_PerShare_")) { row["Exercise_price_PerShare_"] = item.Exercise_price_PerShare_; }
                if (columnNameHash.Contains("FMV_PerShare_exercise_date_")) { row["FMV_PerShare_exercise_date_"] = item.FMV_PerShare_exercise_date_; }
                if (columnNameHash.Contains("No_shares_transferred_")) { row["No_shares_transferred_"] = item.No_shares_transferred_; }
                if (columnNameHash.Contains("Other_than_transferor_info_")) { row["Other_than_transferor_info_"] = item.Other_than_transferor_info_; }
                if (columnNameHash.Contains("Account_number_")) { row["Account_number_"] = item.Account_number_; }
                if (columnNameHash.Contains("TRANSFERORS_telephone_number_")) { row["TRANSFERORS_telephone_number_"] = item.TRANSFERORS_telephone_number_; }
                if (columnNameHash.Contains("TRANSFERORS_state_")) { row["TRANSFERORS_state_"] = item.TRANSFERORS_state_; }
                if (columnNameHash.Contains("TRANSFERORS_email_")) { row["TRANSFERORS_email_"] = item.TRANSFERORS_email_; }
                if (columnNameHash.Contains("EMPLOYEES_email_")) { row["EMPLOYEES_email_"] = item.EMPLOYEES_email_; }
                if (columnNameHash.Contains("EMPLOYEES_phone_")) { row["EMPLOYEES_phone_"] = item.EMPLOYEES_phone_; }
                if (columnNameHash.Contains("TRANSFERORS_phone_")) { row["TRANSFERORS_phone_"] = item.TRANSFERORS_phone_; }
                dataTable.Rows.Add(row); } return dataTable;
        }


        private string GetInsertSql() {
            var columnNames = GetTableParameterColumnNames("Forms2021", "3921_tbl"); var columnNameHash = new HashSet<string>();
            foreach (var item in columnNames) { columnNameHash.Add(item); } var sql = "INSERT INTO [Forms2021].[3921] (";
            // Id is always listed, so both lists are non-empty before trimming.
            var sqlVars = ") SELECT "; sql += "[Id], "; sqlVars += "[Id], "; if (columnNameHash.Contains("VOID_")) {sql += "[VOID_], "; sqlVars += "[VOID_], "; }
            if (columnNameHash.Contains("CORRECTED_")) {sql += "[CORRECTED_], "; sqlVars += "[CORRECTED_], "; }
            if (columnNameHash.Contains("TRANSFERORS_Name1_")) {sql += "[TRANSFERORS_Name1_], "; sqlVars += "[TRANSFERORS_Name1_], "; }
            if (columnNameHash.Contains("TRANSFERORS_address_1_")) {sql += "[TRANSFERORS_address_1_], "; sqlVars += "[TRANSFERORS_address_1_], "; }
            if (columnNameHash.Contains("TRANSFERORS_address_2_")) {sql += "[TRANSFERORS_address_2_], "; sqlVars += "[TRANSFERORS_address_2_], "; }
            if (columnNameHash.Contains("TRANSFERORS_city_")) {sql += "[TRANSFERORS_city_], "; sqlVars += "[TRANSFERORS_city_], "; }
            if (columnNameHash.Contains("TRANSFERORS_country_code_")) {sql += "[TRANSFERORS_country_code_], "; sqlVars += "[TRANSFERORS_country_code_], "; }
            if (columnNameHash.Contains("TRANSFERORS_ZIP_code_")) {sql += "[TRANSFERORS_ZIP_code_], "; sqlVars += "[TRANSFERORS_ZIP_code_], "; }
            if (columnNameHash.Contains("TRANSFERORS_TIN_")) {sql += "[TRANSFERORS_TIN_], "; sqlVars += "[TRANSFERORS_TIN_], "; }
            if (columnNameHash.Contains("EMPLOYEES_TIN_")) {sql += "[EMPLOYEES_TIN_], "; sqlVars += "[EMPLOYEES_TIN_], "; }
            if (columnNameHash.Contains("EMPLOYEES_Name1_")) {sql += "[EMPLOYEES_Name1_], "; sqlVars += "[EMPLOYEES_Name1_], "; }
            if (columnNameHash.Contains("EMPLOYEES_Name2_")) {sql += "[EMPLOYEES_Name2_], "; sqlVars += "[EMPLOYEES_Name2_], "; }
            if (columnNameHash.Contains("EMPLOYEES_address_1_")) {sql += "[EMPLOYEES_address_1_], "; sqlVars += "[EMPLOYEES_address_1_], "; }
            if (columnNameHash.Contains("EMPLOYEES_city_")) {sql += "[EMPLOYEES_city_], "; sqlVars += "[EMPLOYEES_city_], "; }
            if (columnNameHash.Contains("EMPLOYEES_state_")) {sql += "[EMPLOYEES_state_], "; sqlVars += "[EMPLOYEES_state_], "; }
            if (columnNameHash.Contains("EMPLOYEES_country_")) {sql += "[EMPLOYEES_country_], "; sqlVars += "[EMPLOYEES_country_], "; }
            if (columnNameHash.Contains("EMPLOYEES_ZIP_")) {sql += "[EMPLOYEES_ZIP_], "; sqlVars += "[EMPLOYEES_ZIP_], "; }
            if (columnNameHash.Contains("Date_option_granted_")) {sql += "[Date_option_granted_], "; sqlVars += "[Date_option_granted_], "; }
            if (columnNameHash.Contains("Date_option_exercised_")) {sql += "[Date_option_exercised_], "; sqlVars += "[Date_option_exercised_], "; }
            if (columnNameHash.Contains("Exercise_price_PerShare_")) {sql += "[Exercise_price_PerShare_], "; sqlVars += "[Exercise_price_PerShare_], "; }
            if (columnNameHash.Contains("FMV_PerShare_exercise_date_")) {sql += "[FMV_PerShare_exercise_date_], "; sqlVars += "[FMV_PerShare_exercise_date_], "; }
            if (columnNameHash.Contains("No_shares_transferred_")) {sql += "[No_shares_transferred_], "; sqlVars += "[No_shares_transferred_], "; }
            if (columnNameHash.Contains("Other_than_transferor_info_")) {sql += "[Other_than_transferor_info_], "; sqlVars += "[Other_than_transferor_info_], "; }
            if (columnNameHash.Contains("Account_number_")) {sql += "[Account_number_], "; sqlVars += "[Account_number_], "; }
            if (columnNameHash.Contains("TRANSFERORS_telephone_number_")) {sql += "[TRANSFERORS_telephone_number_], "; sqlVars += "[TRANSFERORS_telephone_number_], "; }
            if (columnNameHash.Contains("TRANSFERORS_state_")) {sql += "[TRANSFERORS_state_], "; sqlVars += "[TRANSFERORS_state_], "; }
            if (columnNameHash.Contains("TRANSFERORS_email_")) {sql += "[TRANSFERORS_email_], "; sqlVars += "[TRANSFERORS_email_], "; }
            if (columnNameHash.Contains("EMPLOYEES_email_")) {sql += "[EMPLOYEES_email_], "; sqlVars += "[EMPLOYEES_email_], "; }
            if (columnNameHash.Contains("EMPLOYEES_phone_")) {sql += "[EMPLOYEES_phone_], ";sqlVars += "[EMPLOYEES_phone_], "; }
            if (columnNameHash.Contains("TRANSFERORS_phone_")) {sql += "[TRANSFERORS_phone_], ";sqlVars += "[TRANSFERORS_phone_], "; }
 
            // Each fragment ends in ", ", and cutting the last two characters removes the trailing
            // separator from both lists. The first list's closing parenthesis comes from the start
            // of sqlVars.
            sql = sql.Substring(0, sql.Length - 2); sqlVars = sqlVars.Substring(0, sqlVars.Length - 2);
            return sql + sqlVars + " FROM @rows";
        }
        private string GetUpdateSql() {
            var columnNames = GetTableParameterColumnNames("Forms2021", "3921_tbl"); var columnNameHash = new HashSet<string>();
            foreach (var item in columnNames) { columnNameHash.Add(item); } var sql = "UPDATE a SET "; var sqlVars = " FROM [Forms2021].[3921] a INNER JOIN @rows b ";
            var sqlJoin = "ON a.[Id] = b.Id"; if (columnNameHash.Contains("VOID_")) { sql += "a.[VOID_] = b.[VOID_], "; }
            if (columnNameHash.Contains("CORRECTED_")) { sql += "a.[CORRECTED_] = b.[CORRECTED_], "; }
            if (columnNameHash.Contains("TRANSFERORS_Name1_")) { sql += "a.[TRANSFERORS_Name1_] = b.[TRANSFERORS_Name1_], "; }
            if (columnNameHash.Contains("TRANSFERORS_address_1_")) { sql += "a.[TRANSFERORS_address_1_] = b.[TRANSFERORS_address_1_], "; }
            if (columnNameHash.Contains("TRANSFERORS_address_2_")) { sql += "a.[TRANSFERORS_address_2_] = b.[TRANSFERORS_address_2_], "; }
            if (columnNameHash.Contains("TRANSFERORS_city_")) { sql += "a.[TRANSFERORS_city_] = b.[TRANSFERORS_city_], "; }
            if (columnNameHash.Contains("TRANSFERORS_country_code_")) { sql += "a.[TRANSFERORS_country_code_] = b.[TRANSFERORS_country_code_], "; }
            if (columnNameHash.Contains("TRANSFERORS_ZIP_code_")) { sql += "a.[TRANSFERORS_ZIP_code_] = b.[TRANSFERORS_ZIP_code_], "; }
            if (columnNameHash.Contains("TRANSFERORS_TIN_")) { sql += "a.[TRANSFERORS_TIN_] = b.[TRANSFERORS_TIN_], "; }
            if (columnNameHash.Contains("EMPLOYEES_TIN_")) { sql += "a.[EMPLOYEES_TIN_] = b.[EMPLOYEES_TIN_], "; }
            if (columnNameHash.Contains("EMPLOYEES_Name1_")) { sql += "a.[EMPLOYEES_Name1_] = b.[EMPLOYEES_Name1_], "; }
            if (columnNameHash.Contains("EMPLOYEES_Name2_")) { sql += "a.[EMPLOYEES_Name2_] = b.[EMPLOYEES_Name2_], "; }
            if (columnNameHash.Contains("EMPLOYEES_address_1_")) { sql += "a.[EMPLOYEES_address_1_] = b.[EMPLOYEES_address_1_], "; }
            if (columnNameHash.Contains("EMPLOYEES_city_")) { sql += "a.[EMPLOYEES_city_] = b.[EMPLOYEES_city_], "; }
            if (columnNameHash.Contains("EMPLOYEES_state_")) { sql += "a.[EMPLOYEES_state_] = b.[EMPLOYEES_state_], "; }
            if (columnNameHash.Contains("EMPLOYEES_country_")) { sql += "a.[EMPLOYEES_country_] = b.[EMPLOYEES_country_], "; }
            if (columnNameHash.Contains("EMPLOYEES_ZIP_")) { sql += "a.[EMPLOYEES_ZIP_] = b.[EMPLOYEES_ZIP_], "; }
            if (columnNameHash.Contains("Date_option_granted_")) { sql += "a.[Date_option_granted_] = b.[Date_option_granted_], "; }
            if (columnNameHash.Contains("Date_option_exercised_")) { sql += "a.[Date_option_exercised_] = b.[Date_option_exercised_], "; }
            if (columnNameHash.Contains("Exercise_price_PerShare_")) { sql += "a.[Exercise_price_PerShare_] = b.[Exercise_price_PerShare_], "; }
            if (columnNameHash.Contains("FMV_PerShare_exercise_date_")) { sql += "a.[FMV_PerShare_exercise_date_] = b.[FMV_PerShare_exercise_date_], "; }
            if (columnNameHash.Contains("No_shares_transferred_")) { sql += "a.[No_shares_transferred_] = b.[No_shares_transferred_], "; }
            if (columnNameHash.Contains("Other_than_transferor_info_")) { sql += "a.[Other_than_transferor_info_] = b.[Other_than_transferor_info_], "; }
            if (columnNameHash.Contains("Account_number_")) { sql += "a.[Account_number_] = b.[Account_number_], "; }
            if (columnNameHash.Contains("TRANSFERORS_telephone_number_")) { sql += "a.[TRANSFERORS_telephone_number_] = b.[TRANSFERORS_telephone_number_], "; }
            if (columnNameHash.Contains("TRANSFERORS_state_")) { sql += "a.[TRANSFERORS_state_] = b.[TRANSFERORS_state_], "; }
            if (columnNameHash.Contains("TRANSFERORS_email_")) { sql += "a.[TRANSFERORS_email_] = b.[TRANSFERORS_email_], "; }
            if (columnNameHash.Contains("EMPLOYEES_email_")) { sql += "a.[EMPLOYEES_email_] = b.[EMPLOYEES_email_], "; }
            if (columnNameHash.Contains("EMPLOYEES_phone_")) { sql += "a.[EMPLOYEES_phone_] = b.[EMPLOYEES_phone_], "; }
            if (columnNameHash.Contains("TRANSFERORS_phone_")) { sql += "a.[TRANSFERORS_phone_] = b.[TRANSFERORS_phone_], "; }


            // Removes the trailing ", " of the last assignment before the FROM and join are
            // appended.
            sql = sql.Substring(0, sql.Length - 2); var output = sql + sqlVars + sqlJoin;
            return output;
        }
        private string GetSelectSql() {
            var columnNames = GetTableParameterColumnNames("Forms2021", "3921_tbl"); var columnNameHash = new HashSet<string>();
            foreach (var item in columnNames) { columnNameHash.Add(item); } var sql = "SELECT a.[Id], ";
            var sqlVars = " FROM [Forms2021].[3921] a INNER JOIN @rows b ";
            var sqlJoin = "ON a.[Id] = b.Id"; if (columnNameHash.Contains("VOID_")) { sql += "a.[VOID_], "; }
            if (columnNameHash.Contains("CORRECTED_")) { sql += "a.[CORRECTED_], "; }
            if (columnNameHash.Contains("TRANSFERORS_Name1_")) { sql += "a.[TRANSFERORS_Name1_], "; }
            if (columnNameHash.Contains("TRANSFERORS_address_1_")) { sql += "a.[TRANSFERORS_address_1_], "; }
            if (columnNameHash.Contains("TRANSFERORS_address_2_")) { sql += "a.[TRANSFERORS_address_2_], "; }
            if (columnNameHash.Contains("TRANSFERORS_city_")) { sql += "a.[TRANSFERORS_city_], "; }
            if (columnNameHash.Contains("TRANSFERORS_country_code_")) { sql += "a.[TRANSFERORS_country_code_], "; }
            if (columnNameHash.Contains("TRANSFERORS_ZIP_code_")) { sql += "a.[TRANSFERORS_ZIP_code_], "; }
            if (columnNameHash.Contains("TRANSFERORS_TIN_")) { sql += "a.[TRANSFERORS_TIN_], "; }
            if (columnNameHash.Contains("EMPLOYEES_TIN_")) { sql += "a.[EMPLOYEES_TIN_], "; }
            if (columnNameHash.Contains("EMPLOYEES_Name1_")) { sql += "a.[EMPLOYEES_Name1_], "; }
            if (columnNameHash.Contains("EMPLOYEES_Name2_")) { sql += "a.[EMPLOYEES_Name2_], "; }
            if (columnNameHash.Contains("EMPLOYEES_address_1_")) { sql += "a.[EMPLOYEES_address_1_], "; }
            if (columnNameHash.Contains("EMPLOYEES_city_")) { sql += "a.[EMPLOYEES_city_], "; }
            if (columnNameHash.Contains("EMPLOYEES_state_")) { sql += "a.[EMPLOYEES_state_], "; }
            if (columnNameHash.Contains("EMPLOYEES_country_")) { sql += "a.[EMPLOYEES_country_], "; }
            if (columnNameHash.Contains("EMPLOYEES_ZIP_")) { sql += "a.[EMPLOYEES_ZIP_], "; }
            if (columnNameHash.Contains("Date_option_granted_")) { sql += "a.[Date_option_granted_], "; }
            if (columnNameHash.Contains("Date_option_exercised_")) { sql += "a.[Date_option_exercised_], "; }
            if (columnNameHash.Contains("Exercise_price_PerShare_")) { sql += "a.[Exercise_price_PerShare_], "; }
            if (columnNameHash.Contains("FMV_PerShare_exercise_date_")) { sql += "a.[FMV_PerShare_exercise_date_], "; }
            if (columnNameHash.Contains("No_shares_transferred_")) { sql += "a.[No_shares_transferred_], "; }
            if (columnNameHash.Contains("Other_than_transferor_info_")) { sql += "a.[Other_than_transferor_info_], "; }
            if (columnNameHash.Contains("Account_number_")) { sql += "a.[Account_number_], "; }
            if (columnNameHash.Contains("TRANSFERORS_telephone_number_")) { sql += "a.[TRANSFERORS_telephone_number_], "; }
            if (columnNameHash.Contains("TRANSFERORS_state_")) { sql += "a.[TRANSFERORS_state_], "; }
            if (columnNameHash.Contains("TRANSFERORS_email_")) { sql += "a.[TRANSFERORS_email_], "; }
            if (columnNameHash.Contains("EMPLOYEES_email_")) { sql += "a.[EMPLOYEES_email_], "; }
            if (columnNameHash.Contains("EMPLOYEES_phone_")) { sql += "a.[EMPLOYEES_phone_], "; }
            if (columnNameHash.Contains("TRANSFERORS_phone_")) { sql += "a.[TRANSFERORS_phone_], "; }


            // Id is always selected first, so after the trailing ", " is removed a valid column
            // list remains even when no other column is known.
            sql = sql.Substring(0, sql.Length - 2); var output = sql + sqlVars + sqlJoin;
            return output;
        }
        private string GetDeleteSql() {
            string part1 = "DELETE a ";
            string part2 = "FROM [Forms2021].[3921] a INNER JOIN @rows b ";
            string part3 = "ON a.[Id] = b.Id"; string sql = part1 + part2 + part3;
            return sql;
        }
        private delegate void SetSqlParameters(SqlParameterCollection parameters, IForm3921Record data);

        /// <summary>
        /// Returns the column names of the user-defined table type, loading them once and then
        /// serving every later call from the static cache.
        /// </summary>
        public List<string> GetTableParameterColumnNames(string schemaName, string tableTypeName) {
            // Once any call has loaded a non-empty list, later calls on any instance get that same
            // list object back, whatever schema and type names they pass. An empty result is not
            // cached, so the catalog is queried again on the next call.
            if (_tableColumnNames.Count > 0) { return _tableColumnNames; }
            // This public method does not call CheckConnection, so SetConnection must have run
            // before it.
            if (_connection.State == ConnectionState.Closed) { _connection.Open(); }
            // Lists the columns of the table type with the given name in the given schema, ordered
            // by column_id, which is declaration order. GetDataIntoTableValue relies on that order
            // for positional matching.
            var output = new List<string>(); var sqlText = @"SELECT c.name AS ColumnName
                FROM sys.table_types tt
	                INNER JOIN sys.columns c ON c.object_id = tt.type_table_object_id
	                INNER JOIN sys.schemas s ON tt.schema_id=s.schema_id
                WHERE tt.name=@tableTypeName
	                AND s.name=@schemaName
	                ORDER BY tt.name, c.column_id";
            using (var cmd = new SqlCommand()) { if (_transaction != null) { cmd.Transaction = _transaction; }
                cmd.Connection = _connection; cmd.CommandType = CommandType.Text; cmd.CommandText = sqlText;
                cmd.Parameters.AddWithValue("tableTypeName", tableTypeName);
                cmd.Parameters.AddWithValue("schemaName", schemaName); using (var dataAdapter = new SqlDataAdapter(cmd)) {
                    var dataSet = new DataSet(); dataAdapter.Fill(dataSet); var dataTable = dataSet.Tables[0];
                    foreach (DataRow dataRow in dataTable.Rows) { output.Add(dataRow["ColumnName"].ToString()); } } }
            // The shared cache is replaced with this new list, not appended to.
            _tableColumnNames = output; return output; }
        /// <summary>
        /// Static, so it is shared by every instance in the process. GetTableParameterColumnNames
        /// fills it, and each SQL builder and mapper reads it.
        /// </summary>
        private static List<string> _tableColumnNames = new List<string>();
        /// <summary>
        /// Set only by SetConnection. Every command is built on this connection, and on this
        /// transaction when it is not null.
        /// </summary>
        private SqlConnection _connection; private SqlTransaction _transaction;
        private Func<string, string> _encrypt; private Func<string, string> _decrypt;      
        /// <summary>
        /// The Id-to-record index from the latest Select, Update or Delete. ExecuteData uses it to
        /// route each result row to its object.
        /// </summary>
        private Dictionary<long, IForm3921Record> _IdDataObjectDict = new Dictionary<long, IForm3921Record>();
        private Dictionary<Guid, IForm3921Record> _ObjectIdDataObjectDict = new Dictionary<Guid, IForm3921Record>();
     }    
}
