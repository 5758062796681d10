Imports LanraNix.Utilities

Namespace Global.LanraNix.TaxSoftware.ViewModel

    ' A recipient kept in the table Recipient of the program's database, under its payer
    ' (ParentFilerVm; the row's FilerId). TaxId is stored encrypted.
    Public Class RecipientVm
        ''' <summary>
        ''' An empty Id means the recipient is not stored yet. Save then inserts a row and sets Id
        ''' to the new row id.
        ''' </summary>
        Public Property Id As String
        Public Property ParentFilerVm As FilerVm
        ''' <summary>
        ''' TaxId is held in plain text in memory. Save encrypts only its digits, so "12-3456789" is
        ''' reloaded by FromRow as "123456789".
        ''' </summary>
        Public Property TaxId As String
        ''' <summary>
        ''' A new recipient starts out marked as having an SSN.
        ''' </summary>
        Public Property IsTaxIdSSN As Boolean = True
        Public Property EntityName1 As String
        Public Property EntityName2 As String
        Public Property AccountNumber As String
        Public Property EntityAddress As AddressInfo
        Public Property Email As String
        Public Property Phone As PhoneNumberVm

        Public Overrides Function ToString() As String
            Return EntityName1
        End Function

        ''' <summary>The reasons this recipient can't be saved; empty when it can.</summary>
        Public Function Validate() As List(Of String)
            ' The errors come in a fixed order: payer, name, TIN, then address. The payer must
            ' itself have been saved so that its Id can fill the row's FilerId.
            Dim errors As New List(Of String)
            If ParentFilerVm Is Nothing OrElse PayerDb.Text(ParentFilerVm.Id) = String.Empty Then errors.Add("Recipient has no saved payer.")
            If PayerDb.Text(EntityName1) = String.Empty Then errors.Add("Recipient name is required.")
            PayerDb.CheckTin(TaxId, "Recipient", errors)
            PayerDb.CheckAddress(EntityAddress, "Recipient", errors)
            Return errors
        End Function

        ''' <summary>Adds or updates the recipient; refuses one that doesn't validate.</summary>
        Public Sub Save()
            Dim errors = Validate()
            ' A recipient that fails validation writes nothing. All of its reasons are thrown at
            ' once, joined by newlines.
            If errors.Count > 0 Then Throw New ArgumentException(String.Join(Environment.NewLine, errors))
            Dim args As New List(Of Object) From {
                "@Id", If(PayerDb.Text(Id) = String.Empty, Nothing, Id), "@FilerId", ParentFilerVm.Id,
                "@TaxId", DataEncryption.Encrypt(PayerDb.Digits(TaxId)), "@IsTaxIdSSN", IsTaxIdSSN,
                "@EntityName1", PayerDb.Text(EntityName1), "@EntityName2", PayerDb.Text(EntityName2),
                "@AccountNumber", PayerDb.Text(AccountNumber), "@Email", PayerDb.Text(Email), "@Phone", PayerDb.Text(Phone?.Number)}
            ' The address pairs are appended after the recipient's own pairs, and their names
            ' match the address parameters in both statements below.
            args.AddRange(PayerDb.AddressArgs(EntityAddress))
            If PayerDb.Text(Id) = String.Empty Then
                ' The insert and the LastInsertRowId read share one connection, because SQLite
                ' reports the last inserted row id per connection.
                Using conn = PayerDb.Open()
                    PayerDb.ExecuteOn(conn,
                        "INSERT INTO Recipient (FilerId, TaxId, IsTaxIdSSN, EntityName1, EntityName2, AccountNumber, " &
                        "AddressStreetLine1, AddressStreetLine2, AddressCity, AddressStateOrProvince, AddressPostalCode, AddressCountryCode, Email, Phone) " &
                        "VALUES (@FilerId, @TaxId, @IsTaxIdSSN, @EntityName1, @EntityName2, @AccountNumber, " &
                        "@AddressStreetLine1, @AddressStreetLine2, @AddressCity, @AddressStateOrProvince, @AddressPostalCode, @AddressCountryCode, @Email, @Phone)",
                        args.ToArray())
                    Id = conn.LastInsertRowId.ToString()
                End Using
            Else
                ' The update also rewrites FilerId, so giving the recipient another saved
                ' ParentFilerVm moves the row to that payer.
                PayerDb.Execute(
                    "UPDATE Recipient SET FilerId = @FilerId, TaxId = @TaxId, IsTaxIdSSN = @IsTaxIdSSN, EntityName1 = @EntityName1, " &
                    "EntityName2 = @EntityName2, AccountNumber = @AccountNumber, AddressStreetLine1 = @AddressStreetLine1, " &
                    "AddressStreetLine2 = @AddressStreetLine2, AddressCity = @AddressCity, AddressStateOrProvince = @AddressStateOrProvince, " &
                    "AddressPostalCode = @AddressPostalCode, AddressCountryCode = @AddressCountryCode, Email = @Email, Phone = @Phone WHERE Id = @Id",
                    args.ToArray())
            End If
        End Sub

        Public Sub Delete()
            ' Deleting an unsaved recipient does nothing. After a delete, Id is emptied, so a
            ' later Save inserts the recipient again as a new row.
            If PayerDb.Text(Id) = String.Empty Then Return
            PayerDb.Execute("DELETE FROM Recipient WHERE Id = @Id", "@Id", Id)
            Id = String.Empty
        End Sub

        ''' <summary>
        ''' IsTaxIdSSN is true only when the column's text is "True". Phone always gets an object,
        ''' even when the column is empty.
        ''' </summary>
        Friend Shared Function FromRow(r As DataRow, payer As FilerVm) As RecipientVm
            Return New RecipientVm With {
                .Id = r("Id").ToString(), .ParentFilerVm = payer, .TaxId = DataEncryption.Decrypt(r("TaxId").ToString()),
                .IsTaxIdSSN = r("IsTaxIdSSN").ToString() = "True", .EntityName1 = r("EntityName1").ToString(),
                .EntityName2 = r("EntityName2").ToString(), .AccountNumber = r("AccountNumber").ToString(),
                .EntityAddress = PayerDb.AddressFromRow(r), .Email = r("Email").ToString(),
                .Phone = New PhoneNumberVm With {.Number = r("Phone").ToString()}}
        End Function
    End Class

End Namespace
