/*
 * Moves 1099-SA records between I_1099_SA objects and the [Forms2021].[1099-SA] table using
 * set-based SQL Server statements. SetConnection has to be called first. Each public operation
 * keeps only the I_1099_SA items from the list it receives and packs them into a DataTable. That
 * table is sent as the structured @rows parameter, and the statement inserts from it or joins to
 * it on Id. Every column list comes from the table type's columns, so a field is sent, selected or
 * updated only when the type declares it. Select also indexes the items by Id so that each
 * returned row is written back onto its own object.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;
using RalriTo;
using RalriTo.Forms2021;

namespace RalriTo.Forms2021
{
  [DataOperationsAttribute]
  [FormTypeAttribute("1099-SA")]
  [FormYearAttribute(2021)]
  public partial class _1099_SA_DatabaseOperations: IDatabaseOperations
  {
    #region IDatabaseOperations

    /// <summary>
    /// Maps Id to the caller's object. FillDictionary rebuilds it on every Select, Update and
    /// Delete, but only the result mapping in Select reads it.
    /// </summary>
    Dictionary<long, I_1099_SA> _IdDataObjectDict = new Dictionary<long, I_1099_SA>();
		Dictionary<Guid, I_1099_SA> _ObjectIdDataObjectDict = new Dictionary<Guid, I_1099_SA>();

    public void SetEncryptionMethods(Func<string, string> encrypt,
      Func<string, string> decrypt)
    {
      _encrypt = encrypt;
      _decrypt = decrypt;
    }
    /// <summary>
    /// Both values are taken from the same wrapper. A null Transaction means commands run without
    /// one. This call is the precondition that CheckConnection enforces.
    /// </summary>
    public void SetConnection(IDatabaseConnection connection)
    {
      _connection = connection.Connection;
      _transaction = connection.Transaction;
    }

    /// <summary>
    /// The objects passed in are updated in place with the stored values. Items whose Id has no row
    /// in the table are left unchanged. The result only reports success or failure.
    /// </summary>
    public DatabaseOperationResult Select(List<object> dataItems)
    {
      CheckConnection();

      var sql = GetSelectSql();

      // The map has to be filled before the query runs, because ExecuteData looks up each returned
      // row by Id. The two ChangeListType calls build separate lists that hold the same object
      // references.
      FillDictionary(ChangeListType(dataItems));

      return ExecuteData(ChangeListType(dataItems), sql);
    }

    /// <summary>
    /// The map is not filled here. The Id values come from the objects themselves and are inserted
    /// as they are, so callers must set them before inserting.
    /// </summary>
    public DatabaseOperationResult Insert(List<object> dataItems)
    {
      CheckConnection();

      var sql = GetInsertSql();
      return ExecuteSql(ChangeListType(dataItems), sql);
    }

    public DatabaseOperationResult Update(List<object> dataItems)
    {
      CheckConnection();

      var sql = GetUpdateSql();

      // Duplicate Ids make FillDictionary throw before any SQL runs. That exception is thrown to
      // the caller instead of being returned as a failed result.
      FillDictionary(ChangeListType(dataItems));

      return ExecuteSql(ChangeListType(dataItems), sql);
    }

    public DatabaseOperationResult Delete(List<object> dataItems)
    {
      CheckConnection();

      var sql = GetDeleteSql();

      // Only the Id column of @rows affects the delete, but the full DataTable is still built and
      // sent.
      FillDictionary(ChangeListType(dataItems));

      return ExecuteSql(ChangeListType(dataItems), sql);
    }

    /// <summary>
    /// Items that do not implement I_1099_SA are dropped without notice. A null item throws
    /// NullReferenceException, because GetType is called on it. For non-null items the test is the
    /// same as "is I_1099_SA".
    /// </summary>
    List<I_1099_SA> ChangeListType(List<object> objects)
    {
      var type = typeof(I_1099_SA);
      return objects.Where(q => type.IsAssignableFrom(q.GetType())).Select(q => (I_1099_SA) q).ToList();
    }

    /// <summary>
    /// Uses the same filter as ChangeListType but returns the items untyped, so a caller can see
    /// which objects this class will act on.
    /// </summary>
    public List<object> ExtractOperableItems(List<object> objects)
    {
      var type = typeof(I_1099_SA);
      return objects.Where(q => type.IsAssignableFrom(q.GetType())).ToList();
    }

    /// <summary>
    /// Checks only that SetConnection supplied a connection, not whether that connection is open.
    /// The Execute methods open it when it is closed.
    /// </summary>
    void CheckConnection()
    {
      if (_connection == null)
      {
        throw new Exception("SetConnection must be called before other methods");
      }
    }

    void ClearDictionaries()
    {
			_IdDataObjectDict.Clear();
    }

    /// <summary>
    /// ToDictionary throws ArgumentException on a repeated Id. For example, items with Ids 5, 7 and
    /// 5 stop the operation at the second 5.
    /// </summary>
    void FillDictionary(List<I_1099_SA> dataItems)
    {
      ClearDictionaries();
			
			
			
			_IdDataObjectDict = dataItems.ToDictionary(x => x.Id, x => x);
    }

    /// <summary>
    /// Runs the SELECT built by GetSelectSql and copies each result row onto the object with the
    /// same Id. Errors thrown inside the try block are returned as a failed result that carries the
    /// exception and the SQL text. Errors thrown while opening the connection or building the
    /// parameter are not caught here.
    /// </summary>
    DatabaseOperationResult ExecuteData(List<I_1099_SA> dataItems, string sql)
    {
      // The connection is left open afterwards, so its lifetime belongs to whoever created it.
      if (_connection.State == System.Data.ConnectionState.Closed)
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
        command.CommandType = System.Data.CommandType.Text;
        command.CommandText = sql;

        var dataTable = GetDataIntoTableValue(dataItems);
        // The TypeName must name the table type whose columns GetTableParameterColumnNames
        // returned, so that the DataTable's columns line up with it by position.
        var param = new SqlParameter("@rows", System.Data.SqlDbType.Structured)
        {
          Value = dataTable,
          TypeName = "Forms2021.1099-SA_tbl"
        };
        command.Parameters.Add(param);

        try
        {
          using (var adapter = new SqlDataAdapter(command))
          {
            var ds = new System.Data.DataSet();
            // The connection is already open at this point, so Fill leaves it open.
            adapter.Fill(ds);
            var resultTable = ds.Tables[0];
            foreach (System.Data.DataRow row in resultTable.Rows)
            {
              var dataObject = FindDataObjectUsingDataRow(row);
              // A returned Id that is not in the map throws, and the catch below turns that into a
              // failed result. Objects already filled from earlier rows keep their new values.
              if (dataObject == null)
              {
                throw new Exception("Value not found when mapping results");
              }
              FillObjectFromDataRow(row, dataObject);
            }
          }
          // A success carries no exception and an empty SQL string. Only a failure reports the
          // statement that was run.
          return new DatabaseOperationResult(true, null, "");
        }
        catch (Exception ex)
        {
          return new DatabaseOperationResult(false, ex, sql);
        }
      }
    }

    /// <summary>
    /// The cast requires the Id column to come back as a 64-bit integer. Any other type throws
    /// InvalidCastException. Returns null when the Id was not among the items passed to Select.
    /// </summary>
    I_1099_SA FindDataObjectUsingDataRow(System.Data.DataRow row)
    {
      long Id = (long)row["Id"];
			
      
			if (_IdDataObjectDict.ContainsKey(Id))
			{
			  return _IdDataObjectDict[Id];
			}
			

      return null;
    }

    /// <summary>
    /// Each property is set only when the table type declares its column, and GetSelectSql selects
    /// exactly that set of columns, so every column read here exists in the row. A database NULL
    /// becomes null for string and nullable properties.
    /// </summary>
    void FillObjectFromDataRow(System.Data.DataRow row, I_1099_SA dataObject)
    {
      // The cached list is returned after the first query, so building this set for each row does
      // not reach the database again.
      var returnedColumns = GetTableParameterColumnNames("Forms2021", "1099-SA_tbl");
      var fieldHash = new System.Collections.Generic.HashSet<string>();
      foreach (var val in returnedColumns)
      {
        fieldHash.Add(val);
      }

      // Id is copied unconditionally because every statement in this class includes it.
      dataObject.Id = (long)row["Id"];
      if (fieldHash.Contains("VOID_"))
      {
        dataObject.VOID_ = row.Field<bool?>("VOID_");
      }
      if (fieldHash.Contains("calendar_year_"))
      {
        dataObject.calendar_year_ = row.Field<string>("calendar_year_");
      }
      if (fieldHash.Contains("CORRECTED_"))
      {
        dataObject.CORRECTED_ = row.Field<bool?>("CORRECTED_");
      }
      if (fieldHash.Contains("Distribution_code_"))
      {
        dataObject.Distribution_code_ = row.Field<string>("Distribution_code_");
      }
      if (fieldHash.Contains("Earnings_on_excess_cont_"))
      {
        dataObject.Earnings_on_excess_cont_ = row.Field<decimal?>("Earnings_on_excess_cont_");
      }
      if (fieldHash.Contains("FMV_date_of_death_"))
      {
        dataObject.FMV_date_of_death_ = row.Field<decimal?>("FMV_date_of_death_");
      }
      if (fieldHash.Contains("Type_of_account_"))
      {
        // The stored value is unboxed straight to the enum type, so a NULL in this column throws
        // inside the try block of ExecuteData.
        dataObject.Type_of_account_ = row.Field<e_1099_SAType_of_account_>("Type_of_account_");
      }
      if (fieldHash.Contains("TRUSTEES_Name1_"))
      {
        dataObject.TRUSTEES_Name1_ = row.Field<string>("TRUSTEES_Name1_");
      }
      if (fieldHash.Contains("TRUSTEES_Name2_"))
      {
        dataObject.TRUSTEES_Name2_ = row.Field<string>("TRUSTEES_Name2_");
      }
      if (fieldHash.Contains("TRUSTEES_address_1_"))
      {
        dataObject.TRUSTEES_address_1_ = row.Field<string>("TRUSTEES_address_1_");
      }
      if (fieldHash.Contains("TRUSTEES_address_2_"))
      {
        dataObject.TRUSTEES_address_2_ = row.Field<string>("TRUSTEES_address_2_");
      }
      if (fieldHash.Contains("TRUSTEES_city_"))
      {
        dataObject.TRUSTEES_city_ = row.Field<string>("TRUSTEES_city_");
      }
      if (fieldHash.Contains("TRUSTEES_state_"))
      {
        dataObject.TRUSTEES_state_ = row.Field<string>("TRUSTEES_state_");
      }
      if (fieldHash.Contains("TRUSTEES_country_code_"))
      {
        dataObject.TRUSTEES_country_code_ = row.Field<string>("TRUSTEES_country_code_");
      }
      if (fieldHash.Contains("TRUSTEES_ZIP_code_"))
      {
        dataObject.TRUSTEES_ZIP_code_ = row.Field<string>("TRUSTEES_ZIP_code_");
      }
      if (fieldHash.Contains("RECIPIENTS_TIN_"))
      {
        dataObject.RECIPIENTS_TIN_ = row.Field<string>("RECIPIENTS_TIN_");
      }
      if (fieldHash.Contains("RECIPIENTS_Name1_"))
      {
        dataObject.RECIPIENTS_Name1_ = row.Field<string>("RECIPIENTS_Name1_");
      }
      if (fieldHash.Contains("RECIPIENTS_city_"))
      {
        dataObject.RECIPIENTS_city_ = row.Field<string>("RECIPIENTS_city_");
      }
      if (fieldHash.Contains("RECIPIENTS_state_"))
      {
        dataObject.RECIPIENTS_state_ = row.Field<string>("RECIPIENTS_state_");
      }
      if (fieldHash.Contains("RECIPIENTS_country_"))
      {
        dataObject.RECIPIENTS_country_ = row.Field<string>("RECIPIENTS_country_");
      }
      if (fieldHash.Contains("RECIPIENTS_ZIP_"))
      {
        dataObject.RECIPIENTS_ZIP_ = row.Field<string>("RECIPIENTS_ZIP_");
      }
      if (fieldHash.Contains("TRUSTEES_telephone_number_"))
      {
        dataObject.TRUSTEES_telephone_number_ = row.Field<string>("TRUSTEES_telephone_number_");
      }
      if (fieldHash.Contains("Gross_distribution_"))
      {
        dataObject.Gross_distribution_ = row.Field<decimal?>("Gross_distribution_");
      }
      if (fieldHash.Contains("RECIPIENTS_Name2_"))
      {
        dataObject.RECIPIENTS_Name2_ = row.Field<string>("RECIPIENTS_Name2_");
      }
      if (fieldHash.Contains("RECIPIENTS_address_"))
      {
        dataObject.RECIPIENTS_address_ = row.Field<string>("RECIPIENTS_address_");
      }
      if (fieldHash.Contains("Account_number_"))
      {
        dataObject.Account_number_ = row.Field<string>("Account_number_");
      }
      if (fieldHash.Contains("TRUSTEES_email_"))
      {
        dataObject.TRUSTEES_email_ = row.Field<string>("TRUSTEES_email_");
      }
      if (fieldHash.Contains("RECIPIENTS_email_"))
      {
        dataObject.RECIPIENTS_email_ = row.Field<string>("RECIPIENTS_email_");
      }
      if (fieldHash.Contains("RECIPIENTS_phone_"))
      {
        dataObject.RECIPIENTS_phone_ = row.Field<string>("RECIPIENTS_phone_");
      }
      if (fieldHash.Contains("TRUSTEES_TIN_"))
      {
        dataObject.TRUSTEES_TIN_ = row.Field<string>("TRUSTEES_TIN_");
      }
		}
    #endregion

    #region Helper Methods

    /// <summary>
    /// Used by Insert, Update and Delete. The number of rows affected is discarded, so a statement
    /// that matches no rows still reports success.
    /// </summary>
    DatabaseOperationResult ExecuteSql(List<I_1099_SA> dataItems, string sql)
    {
      if (_connection.State == System.Data.ConnectionState.Closed)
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
        command.CommandType = System.Data.CommandType.Text;
        command.CommandText = sql;

        var dataTable = GetDataIntoTableValue(dataItems);
        var param = new SqlParameter("@rows", System.Data.SqlDbType.Structured)
        {
          Value = dataTable,
          TypeName = "Forms2021.1099-SA_tbl"
        };
        command.Parameters.Add(param);

        try
        {
          // Nothing is rolled back here on failure. Any transaction supplied through SetConnection
          // stays with the caller to commit or roll back.
          command.ExecuteNonQuery();
          return new DatabaseOperationResult(true, null, "");
        }
        catch (Exception ex)
        {
          return new DatabaseOperationResult(false, ex, sql);
        }
      }
    }
		
    /// <summary>
    /// Builds one DataTable row per item, with one column per table-type column, in declared order.
    /// Columns.Add(name) creates text columns, which is why the ColumnChanging handler formats
    /// values.
    /// </summary>
    System.Data.DataTable GetDataIntoTableValue(List<I_1099_SA> dataItems)
    {
			var dataTable = new System.Data.DataTable();
			// The columns hold text: amounts and dates are written in the invariant culture, which the server reads.
			dataTable.ColumnChanging += (sender, e) => e.ProposedValue = (e.ProposedValue as IFormattable)?.ToString(null, System.Globalization.CultureInfo.InvariantCulture) ?? e.ProposedValue;

      // Columns are added in column_id order, which matches the positional mapping of the
      // structured parameter.
      var returnedColumns = GetTableParameterColumnNames("Forms2021", "1099-SA_tbl");
      var returnedFieldHash = new System.Collections.Generic.HashSet<string>();
      foreach (var val in returnedColumns)
      {
				dataTable.Columns.Add(val);
        returnedFieldHash.Add(val);
			}

			foreach (var dataItem in dataItems)
			{
				var dataRow = dataTable.NewRow();
				
				// Id is always written, so the table type must declare an Id column, or the row
				// indexer throws.
				dataRow["Id"] = dataItem.Id;
        
				if (returnedFieldHash.Contains("VOID_"))
				{
				  // Nullable values are written as DBNull when empty. A column that no branch
				  // below sets keeps the new row's default of DBNull.
				  if (dataItem.VOID_ != null)
				  {
            dataRow["VOID_"] = dataItem.VOID_;
					}
					else
					{
						dataRow["VOID_"] = DBNull.Value;
					}
				}
				if (returnedFieldHash.Contains("CORRECTED_"))
				{
				  if (dataItem.CORRECTED_ != null)
				  {
            dataRow["CORRECTED_"] = dataItem.CORRECTED_;
					}
					else
					{
						dataRow["CORRECTED_"] = DBNull.Value;
					}
				}
				if (returnedFieldHash.Contains("Distribution_code_"))
				{
				  dataRow["Distribution_code_"] = dataItem.Distribution_code_;
				}
				if (returnedFieldHash.Contains("Earnings_on_excess_cont_"))
				{
				  if (dataItem.Earnings_on_excess_cont_ != null)
				  {
            dataRow["Earnings_on_excess_cont_"] = dataItem.Earnings_on_excess_cont_;
					}
					else
					{
						dataRow["Earnings_on_excess_cont_"] = DBNull.Value;
					}
				}
				if (returnedFieldHash.Contains("FMV_date_of_death_"))
				{
				  if (dataItem.FMV_date_of_death_ != null)
				  {
            dataRow["FMV_date_of_death_"] = dataItem.FMV_date_of_death_;
					}
					else
					{
						dataRow["FMV_date_of_death_"] = DBNull.Value;
					}
				}
				if (returnedFieldHash.Contains("Type_of_account_"))
				{
          // The enum is stored as its integer value. Because the column holds text, the handler
          // turns the int into its invariant string, so an underlying value of 2 is sent as "2".
          dataRow["Type_of_account_"] = (int)dataItem.Type_of_account_;
				}
				if (returnedFieldHash.Contains("TRUSTEES_Name1_"))
				{
				  dataRow["TRUSTEES_Name1_"] = dataItem.TRUSTEES_Name1_;
				}
				if (returnedFieldHash.Contains("TRUSTEES_Name2_"))
				{
				  dataRow["TRUSTEES_Name2_"] = dataItem.TRUSTEES_Name2_;
				}
				if (returnedFieldHash.Contains("TRUSTEES_address_1_"))
				{
				  dataRow["TRUSTEES_address_1_"] = dataItem.TRUSTEES_address_1_;
				}
				if (returnedFieldHash.Contains("TRUSTEES_address_2_"))
				{
				  dataRow["TRUSTEES_address_2_"] = dataItem.TRUSTEES_address_2_;
				}
				if (returnedFieldHash.Contains("TRUSTEES_city_"))
				{
				  dataRow["TRUSTEES_city_"] = dataItem.TRUSTEES_city_;
				}
				if (returnedFieldHash.Contains("TRUSTEES_state_"))
				{
				  dataRow["TRUSTEES_state_"] = dataItem.TRUSTEES_state_;
				}
				if (returnedFieldHash.Contains("TRUSTEES_country_code_"))
				{
				  dataRow["TRUSTEES_country_code_"] = dataItem.TRUSTEES_country_code_;
				}
				if (returnedFieldHash.Contains("TRUSTEES_ZIP_code_"))
				{
				  dataRow["TRUSTEES_ZIP_code_"] = dataItem.TRUSTEES_ZIP_code_;
				}
				if (returnedFieldHash.Contains("RECIPIENTS_TIN_"))
				{
				  dataRow["RECIPIENTS_TIN_"] = dataItem.RECIPIENTS_TIN_;
				}
				if (returnedFieldHash.Contains("RECIPIENTS_Name1_"))
				{
				  dataRow["RECIPIENTS_Name1_"] = dataItem.RECIPIENTS_Name1_;
				}
				if (returnedFieldHash.Contains("RECIPIENTS_city_"))
				{
				  dataRow["RECIPIENTS_city_"] = dataItem.RECIPIENTS_city_;
				}
				if (returnedFieldHash.Contains("RECIPIENTS_state_"))
				{
				  dataRow["RECIPIENTS_state_"] = dataItem.RECIPIENTS_state_;
				}
				if (returnedFieldHash.Contains("RECIPIENTS_country_"))
				{
				  dataRow["RECIPIENTS_country_"] = dataItem.RECIPIENTS_country_;
				}
				if (returnedFieldHash.Contains("RECIPIENTS_ZIP_"))
				{
				  dataRow["RECIPIENTS_ZIP_"] = dataItem.RECIPIENTS_ZIP_;
				}
				if (returnedFieldHash.Contains("TRUSTEES_telephone_number_"))
				{
				  dataRow["TRUSTEES_telephone_number_"] = dataItem.TRUSTEES_telephone_number_;
				}
				if (returnedFieldHash.Contains("Gross_distribution_"))
				{
				  // The amount is formatted with the invariant culture by the ColumnChanging
				  // handler. For example, 1234.5 is sent as "1234.5" whatever the current culture
				  // is.
				  dataRow["Gross_distribution_"] = dataItem.Gross_distribution_;
				}
				if (returnedFieldHash.Contains("RECIPIENTS_Name2_"))
				{
				  dataRow["RECIPIENTS_Name2_"] = dataItem.RECIPIENTS_Name2_;
				}
				if (returnedFieldHash.Contains("RECIPIENTS_address_"))
				{
				  dataRow["RECIPIENTS_address_"] = dataItem.RECIPIENTS_address_;
				}
				if (returnedFieldHash.Contains("Account_number_"))
				{
				  dataRow["Account_number_"] = dataItem.Account_number_;
				}
				if (returnedFieldHash.Contains("TRUSTEES_email_"))
				{
				  dataRow["TRUSTEES_email_"] = dataItem.TRUSTEES_email_;
				}
				if (returnedFieldHash.Contains("RECIPIENTS_email_"))
				{
				  dataRow["RECIPIENTS_email_"] = dataItem.RECIPIENTS_email_;
				}
				if (returnedFieldHash.Contains("RECIPIENTS_phone_"))
				{
				  dataRow["RECIPIENTS_phone_"] = dataItem.RECIPIENTS_phone_;
				}
				if (returnedFieldHash.Contains("TRUSTEES_TIN_"))
				{
				  dataRow["TRUSTEES_TIN_"] = dataItem.TRUSTEES_TIN_;
				}
				if (returnedFieldHash.Contains("calendar_year_"))
				{
				  dataRow["calendar_year_"] = dataItem.calendar_year_;
				}
				dataTable.Rows.Add(dataRow);
			}
			return dataTable;
    }

    string GetInsertSql()
    {
      var returnedColumns = GetTableParameterColumnNames("Forms2021", "1099-SA_tbl");
      var fieldHash = new System.Collections.Generic.HashSet<string>();
			foreach (var val in returnedColumns)
		  {
        fieldHash.Add(val);
      }

      var insertClause = "INSERT INTO [Forms2021].[1099-SA] (";
      var selectClause = ") SELECT ";
      
      // [Id] is added to both clauses before any optional column, so each clause always ends in ",
      // " for the trim below to remove.
      insertClause += "[Id], ";
			selectClause += "[Id], ";
      
	  if (fieldHash.Contains("VOID_"))
	  {
		insertClause += "[VOID_], ";
        selectClause += "[VOID_], ";
      }
	  if (fieldHash.Contains("CORRECTED_"))
	  {
		insertClause += "[CORRECTED_], ";
        selectClause += "[CORRECTED_], ";
      }
	  if (fieldHash.Contains("Distribution_code_"))
	  {
		insertClause += "[Distribution_code_], ";
        selectClause += "[Distribution_code_], ";
      }
	  if (fieldHash.Contains("Earnings_on_excess_cont_"))
	  {
		insertClause += "[Earnings_on_excess_cont_], ";
        selectClause += "[Earnings_on_excess_cont_], ";
      }
	  if (fieldHash.Contains("FMV_date_of_death_"))
	  {
		insertClause += "[FMV_date_of_death_], ";
        selectClause += "[FMV_date_of_death_], ";
      }
	  if (fieldHash.Contains("Type_of_account_"))
	  {
		insertClause += "[Type_of_account_], ";
        selectClause += "[Type_of_account_], ";
      }
	  if (fieldHash.Contains("TRUSTEES_Name1_"))
	  {
		insertClause += "[TRUSTEES_Name1_], ";
        selectClause += "[TRUSTEES_Name1_], ";
      }
	  if (fieldHash.Contains("TRUSTEES_Name2_"))
	  {
		insertClause += "[TRUSTEES_Name2_], ";
        selectClause += "[TRUSTEES_Name2_], ";
      }
	  if (fieldHash.Contains("TRUSTEES_address_1_"))
	  {
		insertClause += "[TRUSTEES_address_1_], ";
        selectClause += "[TRUSTEES_address_1_], ";
      }
	  if (fieldHash.Contains("TRUSTEES_address_2_"))
	  {
		insertClause += "[TRUSTEES_address_2_], ";
        selectClause += "[TRUSTEES_address_2_], ";
      }
	  if (fieldHash.Contains("TRUSTEES_city_"))
	  {
		insertClause += "[TRUSTEES_city_], ";
        selectClause += "[TRUSTEES_city_], ";
      }
	  if (fieldHash.Contains("TRUSTEES_state_"))
	  {
		insertClause += "[TRUSTEES_state_], ";
        selectClause += "[TRUSTEES_state_], ";
      }
	  if (fieldHash.Contains("TRUSTEES_country_code_"))
	  {
		insertClause += "[TRUSTEES_country_code_], ";
        selectClause += "[TRUSTEES_country_code_], ";
      }
	  if (fieldHash.Contains("TRUSTEES_ZIP_code_"))
	  {
		insertClause += "[TRUSTEES_ZIP_code_], ";
        selectClause += "[TRUSTEES_ZIP_code_], ";
      }
	  if (fieldHash.Contains("RECIPIENTS_TIN_"))
	  {
		insertClause += "[RECIPIENTS_TIN_], ";
        selectClause += "[RECIPIENTS_TIN_], ";
      }
	  if (fieldHash.Contains("RECIPIENTS_Name1_"))
	  {
		insertClause += "[RECIPIENTS_Name1_], ";
        selectClause += "[RECIPIENTS_Name1_], ";
      }
	  if (fieldHash.Contains("RECIPIENTS_city_"))
	  {
		insertClause += "[RECIPIENTS_city_], ";
        selectClause += "[RECIPIENTS_city_], ";
      }
	  if (fieldHash.Contains("RECIPIENTS_state_"))
	  {
		insertClause += "[RECIPIENTS_state_], ";
        selectClause += "[RECIPIENTS_state_], ";
      }
	  if (fieldHash.Contains("RECIPIENTS_country_"))
	  {
		insertClause += "[RECIPIENTS_country_], ";
        selectClause += "[RECIPIENTS_country_], ";
      }
	  if (fieldHash.Contains("RECIPIENTS_ZIP_"))
	  {
		insertClause += "[RECIPIENTS_ZIP_], ";
        selectClause += "[RECIPIENTS_ZIP_], ";
      }
	  if (fieldHash.Contains("TRUSTEES_telephone_number_"))
	  {
		insertClause += "[TRUSTEES_telephone_number_], ";
        selectClause += "[TRUSTEES_telephone_number_], ";
      }
	  if (fieldHash.Contains("Gross_distribution_"))
	  {
		insertClause += "[Gross_distribution_], ";
        selectClause += "[Gross_distribution_], ";
      }
	  if (fieldHash.Contains("RECIPIENTS_Name2_"))
	  {
		insertClause += "[RECIPIENTS_Name2_], ";
        selectClause += "[RECIPIENTS_Name2_], ";
      }
	  if (fieldHash.Contains("RECIPIENTS_address_"))
	  {
		insertClause += "[RECIPIENTS_address_], ";
        selectClause += "[RECIPIENTS_address_], ";
      }
	  if (fieldHash.Contains("Account_number_"))
	  {
		insertClause += "[Account_number_], ";
        selectClause += "[Account_number_], ";
      }
	  if (fieldHash.Contains("TRUSTEES_email_"))
	  {
		insertClause += "[TRUSTEES_email_], ";
        selectClause += "[TRUSTEES_email_], ";
      }
	  if (fieldHash.Contains("RECIPIENTS_email_"))
	  {
		insertClause += "[RECIPIENTS_email_], ";
        selectClause += "[RECIPIENTS_email_], ";
      }
	  if (fieldHash.Contains("RECIPIENTS_phone_"))
	  {
		insertClause += "[RECIPIENTS_phone_], ";
        selectClause += "[RECIPIENTS_phone_], ";
      }
	  if (fieldHash.Contains("TRUSTEES_TIN_"))
	  {
		insertClause += "[TRUSTEES_TIN_], ";
        selectClause += "[TRUSTEES_TIN_], ";
      }
	  if (fieldHash.Contains("calendar_year_"))
	  {
		insertClause += "[calendar_year_], ";
        selectClause += "[calendar_year_], ";
      }
      // Removes the trailing ", " left by the last column added to each clause.
      insertClause = insertClause.Substring(0, insertClause.Length - 2);
      selectClause = selectClause.Substring(0, selectClause.Length - 2);

      return insertClause + selectClause + " FROM @rows";
    }

    string GetUpdateSql()
    {
      var returnedColumns = GetTableParameterColumnNames("Forms2021", "1099-SA_tbl");
      var fieldHash = new System.Collections.Generic.HashSet<string>();
			foreach (var val in returnedColumns)
		  {
        fieldHash.Add(val);
      }

      var updateClause = "UPDATE a SET ";
      var fromClause = " FROM [Forms2021].[1099-SA] a INNER JOIN @rows b ";
      var onClause = "ON a.[Id] = b.Id";
      if (fieldHash.Contains("VOID_"))
	  {
  	    updateClause += "a.[VOID_] = b.[VOID_], ";
	  }
      if (fieldHash.Contains("CORRECTED_"))
	  {
  	    updateClause += "a.[CORRECTED_] = b.[CORRECTED_], ";
	  }
      if (fieldHash.Contains("Distribution_code_"))
	  {
  	    updateClause += "a.[Distribution_code_] = b.[Distribution_code_], ";
	  }
      if (fieldHash.Contains("Earnings_on_excess_cont_"))
	  {
  	    updateClause += "a.[Earnings_on_excess_cont_] = b.[Earnings_on_excess_cont_], ";
	  }
      if (fieldHash.Contains("FMV_date_of_death_"))
	  {
  	    updateClause += "a.[FMV_date_of_death_] = b.[FMV_date_of_death_], ";
	  }
      if (fieldHash.Contains("Type_of_account_"))
	  {
  	    updateClause += "a.[Type_of_account_] = b.[Type_of_account_], ";
	  }
      if (fieldHash.Contains("TRUSTEES_Name1_"))
	  {
  	    updateClause += "a.[TRUSTEES_Name1_] = b.[TRUSTEES_Name1_], ";
	  }
      if (fieldHash.Contains("TRUSTEES_Name2_"))
	  {
  	    updateClause += "a.[TRUSTEES_Name2_] = b.[TRUSTEES_Name2_], ";
	  }
      if (fieldHash.Contains("TRUSTEES_address_1_"))
	  {
  	    updateClause += "a.[TRUSTEES_address_1_] = b.[TRUSTEES_address_1_], ";
	  }
      if (fieldHash.Contains("TRUSTEES_address_2_"))
	  {
  	    updateClause += "a.[TRUSTEES_address_2_] = b.[TRUSTEES_address_2_], ";
	  }
      if (fieldHash.Contains("TRUSTEES_city_"))
	  {
  	    updateClause += "a.[TRUSTEES_city_] = b.[TRUSTEES_city_], ";
	  }
      if (fieldHash.Contains("TRUSTEES_state_"))
	  {
  	    updateClause += "a.[TRUSTEES_state_] = b.[TRUSTEES_state_], ";
	  }
      if (fieldHash.Contains("TRUSTEES_country_code_"))
	  {
  	    updateClause += "a.[TRUSTEES_country_code_] = b.[TRUSTEES_country_code_], ";
	  }
      if (fieldHash.Contains("TRUSTEES_ZIP_code_"))
	  {
  	    updateClause += "a.[TRUSTEES_ZIP_code_] = b.[TRUSTEES_ZIP_code_], ";
	  }
      if (fieldHash.Contains("RECIPIENTS_TIN_"))
	  {
  	    updateClause += "a.[RECIPIENTS_TIN_] = b.[RECIPIENTS_TIN_], ";
	  }
      if (fieldHash.Contains("RECIPIENTS_Name1_"))
	  {
  	    updateClause += "a.[RECIPIENTS_Name1_] = b.[RECIPIENTS_Name1_], ";
	  }
      if (fieldHash.Contains("RECIPIENTS_city_"))
	  {
  	    updateClause += "a.[RECIPIENTS_city_] = b.[RECIPIENTS_city_], ";
	  }
      if (fieldHash.Contains("RECIPIENTS_state_"))
	  {
  	    updateClause += "a.[RECIPIENTS_state_] = b.[RECIPIENTS_state_], ";
	  }
      if (fieldHash.Contains("RECIPIENTS_country_"))
	  {
  	    updateClause += "a.[RECIPIENTS_country_] = b.[RECIPIENTS_country_], ";
	  }
      if (fieldHash.Contains("RECIPIENTS_ZIP_"))
	  {
  	    updateClause += "a.[RECIPIENTS_ZIP_] = b.[RECIPIENTS_ZIP_], ";
	  }
      if (fieldHash.Contains("TRUSTEES_telephone_number_"))
	  {
  	    updateClause += "a.[TRUSTEES_telephone_number_] = b.[TRUSTEES_telephone_number_], ";
	  }
      if (fieldHash.Contains("Gross_distribution_"))
	  {
  	    updateClause += "a.[Gross_distribution_] = b.[Gross_distribution_], ";
	  }
      if (fieldHash.Contains("RECIPIENTS_Name2_"))
	  {
  	    updateClause += "a.[RECIPIENTS_Name2_] = b.[RECIPIENTS_Name2_], ";
	  }
      if (fieldHash.Contains("RECIPIENTS_address_"))
	  {
  	    updateClause += "a.[RECIPIENTS_address_] = b.[RECIPIENTS_address_], ";
	  }
      if (fieldHash.Contains("Account_number_"))
	  {
  	    updateClause += "a.[Account_number_] = b.[Account_number_], ";
	  }
      if (fieldHash.Contains("TRUSTEES_email_"))
	  {
  	    updateClause += "a.[TRUSTEES_email_] = b.[TRUSTEES_email_], ";
	  }
      if (fieldHash.Contains("RECIPIENTS_email_"))
	  {
  	    updateClause += "a.[RECIPIENTS_email_] = b.[RECIPIENTS_email_], ";
	  }
      if (fieldHash.Contains("RECIPIENTS_phone_"))
	  {
  	    updateClause += "a.[RECIPIENTS_phone_] = b.[RECIPIENTS_phone_], ";
	  }
      if (fieldHash.Contains("TRUSTEES_TIN_"))
	  {
  	    updateClause += "a.[TRUSTEES_TIN_] = b.[TRUSTEES_TIN_], ";
	  }
      if (fieldHash.Contains("calendar_year_"))
	  {
  	    updateClause += "a.[calendar_year_] = b.[calendar_year_], ";
	  }
      // Removes the ", " that follows the last assignment.
      updateClause = updateClause.Substring(0, updateClause.Length - 2);

      return updateClause + fromClause + onClause;
    }

    string GetSelectSql()
    {
      var returnedColumns = GetTableParameterColumnNames("Forms2021", "1099-SA_tbl");
      var fieldHash = new System.Collections.Generic.HashSet<string>();
			foreach (var val in returnedColumns)
		  {
        fieldHash.Add(val);
      }

      // a.[Id] is always selected first, because FindDataObjectUsingDataRow and
      // FillObjectFromDataRow read it from every row.
      var selectClause = "SELECT a.[Id], ";
      var fromClause = " FROM [Forms2021].[1099-SA] a INNER JOIN @rows b ";
      var onClause = "ON a.[Id] = b.Id";
      

      if (fieldHash.Contains("VOID_"))
	  {
  	    selectClause += "a.[VOID_], ";
	  }
      if (fieldHash.Contains("CORRECTED_"))
	  {
  	    selectClause += "a.[CORRECTED_], ";
	  }
      if (fieldHash.Contains("Distribution_code_"))
	  {
  	    selectClause += "a.[Distribution_code_], ";
	  }
      if (fieldHash.Contains("Earnings_on_excess_cont_"))
	  {
  	    selectClause += "a.[Earnings_on_excess_cont_], ";
	  }
      if (fieldHash.Contains("FMV_date_of_death_"))
	  {
  	    selectClause += "a.[FMV_date_of_death_], ";
	  }
      if (fieldHash.Contains("Type_of_account_"))
	  {
  	    selectClause += "a.[Type_of_account_], ";
	  }
      if (fieldHash.Contains("TRUSTEES_Name1_"))
	  {
  	    selectClause += "a.[TRUSTEES_Name1_], ";
	  }
      if (fieldHash.Contains("TRUSTEES_Name2_"))
	  {
  	    selectClause += "a.[TRUSTEES_Name2_], ";
	  }
      if (fieldHash.Contains("TRUSTEES_address_1_"))
	  {
  	    selectClause += "a.[TRUSTEES_address_1_], ";
	  }
      if (fieldHash.Contains("TRUSTEES_address_2_"))
	  {
  	    selectClause += "a.[TRUSTEES_address_2_], ";
	  }
      if (fieldHash.Contains("TRUSTEES_city_"))
	  {
  	    selectClause += "a.[TRUSTEES_city_], ";
	  }
      if (fieldHash.Contains("TRUSTEES_state_"))
	  {
  	    selectClause += "a.[TRUSTEES_state_], ";
	  }
      if (fieldHash.Contains("TRUSTEES_country_code_"))
	  {
  	    selectClause += "a.[TRUSTEES_country_code_], ";
	  }
      if (fieldHash.Contains("TRUSTEES_ZIP_code_"))
	  {
  	    selectClause += "a.[TRUSTEES_ZIP_code_], ";
	  }
      if (fieldHash.Contains("RECIPIENTS_TIN_"))
	  {
  	    selectClause += "a.[RECIPIENTS_TIN_], ";
	  }
      if (fieldHash.Contains("RECIPIENTS_Name1_"))
	  {
  	    selectClause += "a.[RECIPIENTS_Name1_], ";
	  }
      if (fieldHash.Contains("RECIPIENTS_city_"))
	  {
  	    selectClause += "a.[RECIPIENTS_city_], ";
	  }
      if (fieldHash.Contains("RECIPIENTS_state_"))
	  {
  	    selectClause += "a.[RECIPIENTS_state_], ";
	  }
      if (fieldHash.Contains("RECIPIENTS_country_"))
	  {
  	    selectClause += "a.[RECIPIENTS_country_], ";
	  }
      if (fieldHash.Contains("RECIPIENTS_ZIP_"))
	  {
  	    selectClause += "a.[RECIPIENTS_ZIP_], ";
	  }
      if (fieldHash.Contains("TRUSTEES_telephone_number_"))
	  {
  	    selectClause += "a.[TRUSTEES_telephone_number_], ";
	  }
      if (fieldHash.Contains("Gross_distribution_"))
	  {
  	    selectClause += "a.[Gross_distribution_], ";
	  }
      if (fieldHash.Contains("RECIPIENTS_Name2_"))
	  {
  	    selectClause += "a.[RECIPIENTS_Name2_], ";
	  }
      if (fieldHash.Contains("RECIPIENTS_address_"))
	  {
  	    selectClause += "a.[RECIPIENTS_address_], ";
	  }
      if (fieldHash.Contains("Account_number_"))
	  {
  	    selectClause += "a.[Account_number_], ";
	  }
      if (fieldHash.Contains("TRUSTEES_email_"))
	  {
  	    selectClause += "a.[TRUSTEES_email_], ";
	  }
      if (fieldHash.Contains("RECIPIENTS_email_"))
	  {
  	    selectClause += "a.[RECIPIENTS_email_], ";
	  }
      if (fieldHash.Contains("RECIPIENTS_phone_"))
	  {
  	    selectClause += "a.[RECIPIENTS_phone_], ";
	  }
      if (fieldHash.Contains("TRUSTEES_TIN_"))
	  {
  	    selectClause += "a.[TRUSTEES_TIN_], ";
	  }
      if (fieldHash.Contains("calendar_year_"))
	  {
  	    selectClause += "a.[calendar_year_], ";
	  }
      selectClause = selectClause.Substring(0, selectClause.Length - 2);

      var sql = selectClause + fromClause + onClause;
      
      return sql;
    }

    string GetDeleteSql()
    {
      var deleteClause = "DELETE a ";
      var fromClause = "FROM [Forms2021].[1099-SA] a INNER JOIN @rows b ";
      var onClause = "ON a.[Id] = b.Id";

      return deleteClause + fromClause + onClause;
    }
    #endregion
  }
}
