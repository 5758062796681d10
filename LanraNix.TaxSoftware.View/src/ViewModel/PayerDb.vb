Imports System.Data.SQLite
Imports LanraNix.Utilities

Namespace Global.LanraNix.TaxSoftware.ViewModel

    ''' <summary>
    ''' Parameterised access to the program's SQLite database (or another database file of this
    ''' program, the prior year's) for payers, recipients and import errors, and the rules their
    ''' fields follow.
    ''' </summary>
    Friend Module PayerDb

        ''' <summary>
        ''' With no file, this makes sure the program's database exists and resolves the configured
        ''' connection string. With a file, the connection string names only that file as its
        ''' DataSource. The connection comes back already open, and the caller must dispose of it.
        ''' </summary>
        Friend Function Open(Optional dbFile As String = Nothing) As SQLiteConnection
            Dim cs As String
            If dbFile Is Nothing Then
                BaseVm.EnsureDatabase()
                cs = DbUtils.ResolveConnectionString(BaseVm.ConnectionString)
            Else
                cs = New SQLiteConnectionStringBuilder With {.DataSource = dbFile}.ToString()
            End If
            Dim conn As New SQLiteConnection(cs)
            conn.Open()
            Return conn
        End Function

        ''' <summary>
        ''' The args are a flat array of name, value pairs. The loop steps by two and stops at
        ''' Length - 2, so five elements give two parameters and the odd trailing name is dropped;
        ''' an empty array gives none. A value of Nothing is bound as DBNull.Value, which SQLite
        ''' stores as NULL.
        ''' </summary>
        Private Function MakeCommand(conn As SQLiteConnection, sql As String, args() As Object) As SQLiteCommand
            Dim cmd As New SQLiteCommand(sql, conn)
            For i = 0 To args.Length - 2 Step 2
                cmd.Parameters.AddWithValue(CStr(args(i)), If(args(i + 1), DBNull.Value))
            Next
            Return cmd
        End Function

        ''' <summary>Runs one statement on the program's database; args are name, value pairs.</summary>
        Friend Function Execute(sql As String, ParamArray args() As Object) As Integer
            ' Each call opens and closes its own connection. Use ExecuteOn with a shared
            ' connection when later work needs that connection's state, as RecipientVm.Save does
            ' with LastInsertRowId.
            Using conn = Open()
                Return ExecuteOn(conn, sql, args)
            End Using
        End Function

        ''' <summary>
        ''' Returns the number of rows that ExecuteNonQuery reports as affected.
        ''' </summary>
        Friend Function ExecuteOn(conn As SQLiteConnection, sql As String, ParamArray args() As Object) As Integer
            Using cmd = MakeCommand(conn, sql, args)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Friend Function Query(sql As String, ParamArray args() As Object) As DataTable
            Using conn = Open()
                Return QueryOn(conn, sql, args)
            End Using
        End Function

        ''' <summary>
        ''' The adapter fills a detached DataTable, so the result is still usable after Query has
        ''' closed the connection.
        ''' </summary>
        Friend Function QueryOn(conn As SQLiteConnection, sql As String, ParamArray args() As Object) As DataTable
            Using cmd = MakeCommand(conn, sql, args), adapter As New SQLiteDataAdapter(cmd)
                Dim dt As New DataTable()
                adapter.Fill(dt)
                Return dt
            End Using
        End Function

        ''' <summary>
        ''' Every emptiness check here goes through this function, so Nothing and whitespace-only
        ''' values both count as empty.
        ''' </summary>
        Friend Function Text(value As String) As String
            Return If(value, String.Empty).Trim()
        End Function

        ''' <summary>
        ''' This keeps the digit characters only. For example, " 12-345 6789 " becomes "123456789".
        ''' </summary>
        Friend Function Digits(value As String) As String
            Return New String(Text(value).Where(Function(c) Char.IsDigit(c)).ToArray())
        End Function

        ''' <summary>
        ''' An empty TIN reports only "required". Otherwise the TIN needs exactly nine digits and no
        ''' characters other than digits or hyphens. "12-3456789" passes; "123 456 789" fails on its
        ''' inner spaces; "12345678" fails on its count.
        ''' </summary>
        Friend Sub CheckTin(tin As String, who As String, errors As List(Of String))
            If Text(tin) = String.Empty Then
                errors.Add(who & " TIN is required.")
            ElseIf Digits(tin).Length <> 9 OrElse Text(tin).Any(Function(c) Not (Char.IsDigit(c) OrElse c = "-"c)) Then
                errors.Add(who & " TIN must have 9 digits.")
            End If
        End Sub

        ''' <summary>
        ''' A missing address is checked as an empty one, so each of the four required fields
        ''' reports an error. Errors are appended to the caller's list, which is never cleared here.
        ''' </summary>
        Friend Sub CheckAddress(address As AddressInfo, who As String, errors As List(Of String))
            If address Is Nothing Then address = New AddressInfo()
            If Text(address.AddressLine1) = String.Empty Then errors.Add(who & " street address is required.")
            If Text(address.City) = String.Empty Then errors.Add(who & " city is required.")
            If Text(address.StateOrProvince) = String.Empty Then errors.Add(who & " state is required.")
            If Text(address.PostalCode) = String.Empty Then errors.Add(who & " ZIP code is required.")
            ' US addresses: a two-letter state and a 5 or 9 digit ZIP code.
            If Text(address.CountryCode) = String.Empty OrElse Text(address.CountryCode).ToUpper() = "US" Then
                Dim st = Text(address.StateOrProvince)
                ' The format is checked only when a state was entered, so an empty state gets just
                ' one message. Case is not checked: "ca" passes, and AddressArgs uppercases it
                ' when saving.
                If st <> String.Empty AndAlso (st.Length <> 2 OrElse Not st.All(Function(c) Char.IsLetter(c))) Then
                    errors.Add(who & " state must be a two-letter code.")
                End If
                Dim zip = Text(address.PostalCode)
                ' "12345-6789" has nine digits and passes. "1234" fails on its count, and "12345
                ' 6789" fails on its space.
                If zip <> String.Empty AndAlso (Not {5, 9}.Contains(Digits(zip).Length) OrElse zip.Any(Function(c) Not (Char.IsDigit(c) OrElse c = "-"c))) Then
                    errors.Add(who & " ZIP code must have 5 or 9 digits.")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Each column is read with ToString, so a NULL column becomes an empty string.
        ''' </summary>
        Friend Function AddressFromRow(r As DataRow) As AddressInfo
            Return New AddressInfo With {
                .AddressLine1 = r("AddressStreetLine1").ToString(), .AddressLine2 = r("AddressStreetLine2").ToString(),
                .City = r("AddressCity").ToString(), .StateOrProvince = r("AddressStateOrProvince").ToString(),
                .PostalCode = r("AddressPostalCode").ToString(), .CountryCode = r("AddressCountryCode").ToString()}
        End Function

        ''' <summary>The name, value pairs of an address's columns.</summary>
        Friend Function AddressArgs(a As AddressInfo) As Object()
            ' The names match the address parameters of the Recipient INSERT and UPDATE. State and
            ' country are stored uppercased and trimmed, and a blank country is stored as "US".
            If a Is Nothing Then a = New AddressInfo()
            Dim country = Text(a.CountryCode).ToUpper()
            Return {"@AddressStreetLine1", Text(a.AddressLine1), "@AddressStreetLine2", Text(a.AddressLine2),
                    "@AddressCity", Text(a.City), "@AddressStateOrProvince", Text(a.StateOrProvince).ToUpper(),
                    "@AddressPostalCode", Text(a.PostalCode), "@AddressCountryCode", If(country = String.Empty, "US", country)}
        End Function
    End Module

End Namespace
