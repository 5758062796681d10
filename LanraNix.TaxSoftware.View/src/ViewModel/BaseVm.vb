Imports System.Configuration
Imports System.Data.SQLite
Imports System.IO
Imports LanraNix.Utilities

Namespace Global.LanraNix.TaxSoftware.ViewModel

    ''' <summary>
    ''' What every view model shares: the program's title and tax year, the rollover flag, and the
    ''' program's SQLite database (connection string TaxSoftwareConnection), which is created from
    ''' the schema that ships in the program (Database\TaxSoftware.sql) when its file is missing.
    ''' </summary>
    Partial Public Class BaseVm

        Public Shared Property BRollover As Boolean
        Public Shared Property SoftwareTitle As String = String.Empty
        Public Shared Property SoftwareTaxYear As String = "2021"

        Private Shared _checkedDatabase As String

        Public Shared ReadOnly Property ConnectionString As String
            Get
                Return ConfigurationManager.ConnectionStrings("TaxSoftwareConnection").ConnectionString
            End Get
        End Property

        Public Shared ReadOnly Property DatabaseFile As String
            Get
                Return DbUtils.GetSqLiteFilePath(ConnectionString)
            End Get
        End Property

        ''' <summary>
        ''' Creates the database from the shipped schema when its file is missing. A script that
        ''' fails leaves no file behind, so the next start tries again.
        ''' </summary>
        Public Shared Sub EnsureDatabase()
            Dim dbFile As String = DatabaseFile
            If dbFile = _checkedDatabase AndAlso File.Exists(dbFile) Then Return
            If Not File.Exists(dbFile) Then
                Dim folder As String = Path.GetDirectoryName(Path.GetFullPath(dbFile))
                If Not String.IsNullOrEmpty(folder) Then Directory.CreateDirectory(folder)
                Dim script As String
                Using stream As Stream = GetType(BaseVm).Assembly.GetManifestResourceStream("TaxSoftware.sql"),
                      reader As New StreamReader(stream)
                    script = reader.ReadToEnd()
                End Using
                Try
                    DbUtils.ExecuteSqLiteNonQuery(ConnectionString, script)
                Catch
                    SQLiteConnection.ClearAllPools()
                    File.Delete(dbFile)
                    Throw
                End Try
            End If
            _checkedDatabase = dbFile
        End Sub

        Protected Shared Function GetTable(query As String, ParamArray parameters As SQLiteParameter()) As DataTable
            EnsureDatabase()
            Return DbUtils.ExecuteSqLiteDataset(ConnectionString, query, parameters).Tables(0)
        End Function

        Protected Shared Function Execute(query As String, ParamArray parameters As SQLiteParameter()) As Integer
            EnsureDatabase()
            Return DbUtils.ExecuteSqLiteNonQuery(ConnectionString, query, parameters)
        End Function

        ''' <summary>
        ''' True when the query runs; the probe queries of QueryBuilder fail on a missing table or column.
        ''' </summary>
        Protected Shared Function QueryRuns(query As String) As Boolean
            Try
                GetTable(query)
                Return True
            Catch ex As SQLiteException
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The program's preparer record (the first row of Preparer), or Nothing.
        ''' </summary>
        Protected Shared Function GetPreparerRow() As DataRow
            Dim dt As DataTable = GetTable(QueryBuilder.GetPreparer())
            If dt.Rows.Count = 0 Then Return Nothing
            Return dt.Rows(0)
        End Function

        ''' <summary>
        ''' Reads a BIT column that the program stores as 1/0 or as 'TRUE'/'FALSE'.
        ''' </summary>
        Protected Shared Function IsTrue(value As Object) As Boolean
            Dim text As String = If(value Is Nothing OrElse IsDBNull(value), "", value.ToString().Trim())
            Return text = "1" OrElse String.Equals(text, "True", StringComparison.OrdinalIgnoreCase)
        End Function
    End Class
End Namespace
