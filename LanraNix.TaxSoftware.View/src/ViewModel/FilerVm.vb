' Holds a payer's fields, with TaxId in plain text, and stores it in the Filer table. Validate
' decides whether Save may write: Save inserts when Id is empty and sets Id from the new row,
' otherwise it updates that row. FromRow and LoadAll read payers back, decrypting TaxId.
' LoadRecipients fills Recipients from the Recipient table with this payer as their parent. Delete
' removes the recipients and then the payer, and clears Id.
Imports LanraNix.Utilities

Namespace Global.LanraNix.TaxSoftware.ViewModel

    ' A payer kept in the table Filer of the program's database (Id is the row's Id). TaxId is
    ' stored encrypted and held here in plain text.
    Public Class FilerVm
        ''' <summary>
        ''' Empty or Nothing means not yet stored; Save sets it and Delete clears it.
        ''' </summary>
        Public Property Id As String
        Public Property TaxId As String
        Public Property EntityName1 As String
        Public Property EntityName2 As String
        Public Property ContactPerson As String
        Public Property Email As String
        Public Property EntityAddress As AddressInfo
        Public Property Phone As PhoneNumberVm
        ''' <summary>
        ''' Read back by comparing the stored text with "True".
        ''' </summary>
        Public Property IsTaxIdSSN As Boolean
        Public Property Fax As String
        ''' <summary>
        ''' Filled only by LoadRecipients; Save does not write it.
        ''' </summary>
        Public Property Recipients As New List(Of RecipientVm)

        Public Overrides Function ToString() As String
            Return EntityName1
        End Function

        ''' <summary>The reasons this payer can't be saved; empty when it can.</summary>
        Public Function Validate() As List(Of String)
            Dim errors As New List(Of String)
            If PayerDb.Text(EntityName1) = String.Empty Then errors.Add("Payer name is required.")
            ' TIN and address checks are shared; the label "Payer" is passed to them.
            PayerDb.CheckTin(TaxId, "Payer", errors)
            PayerDb.CheckAddress(EntityAddress, "Payer", errors)
            Return errors
        End Function

        ''' <summary>Adds or updates the payer; refuses one that doesn't validate.</summary>
        Public Sub Save()
            Dim errors = Validate()
            ' Every reason is reported, one per line, and nothing is written.
            If errors.Count > 0 Then Throw New ArgumentException(String.Join(Environment.NewLine, errors))
            ' Name/value pairs for PayerDb; @Id is Nothing for a new payer, and only the TIN's
            ' digits are encrypted and stored.
            Dim args As New List(Of Object) From {
                "@Id", If(PayerDb.Text(Id) = String.Empty, Nothing, Id),
                "@TaxId", DataEncryption.Encrypt(PayerDb.Digits(TaxId)), "@IsTaxIdSSN", IsTaxIdSSN,
                "@EntityName1", PayerDb.Text(EntityName1), "@EntityName2", PayerDb.Text(EntityName2),
                "@CompContactName", PayerDb.Text(ContactPerson), "@CompContactEmail", PayerDb.Text(Email),
                "@Phone", PayerDb.Text(Phone?.Number), "@Fax", PayerDb.Text(Fax)}
            args.AddRange(PayerDb.AddressArgs(EntityAddress))
            If PayerDb.Text(Id) = String.Empty Then
                ' Insert and LastInsertRowId share one connection, because SQLite reports the last
                ' insert row id per connection.
                Using conn = PayerDb.Open()
                    PayerDb.ExecuteOn(conn,
                        "INSERT INTO Filer (TaxId, IsTaxIdSSN, EntityName1, EntityName2, CompContactName, CompContactEmail, " &
                        "AddressStreetLine1, AddressStreetLine2, AddressCity, AddressStateOrProvince, AddressPostalCode, AddressCountryCode, Phone, Fax) " &
                        "VALUES (@TaxId, @IsTaxIdSSN, @EntityName1, @EntityName2, @CompContactName, @CompContactEmail, " &
                        "@AddressStreetLine1, @AddressStreetLine2, @AddressCity, @AddressStateOrProvince, @AddressPostalCode, @AddressCountryCode, @Phone, @Fax)",
                        args.ToArray())
                    Id = conn.LastInsertRowId.ToString()
                End Using
            Else
                ' An Id that names no row updates nothing and raises no error.
                PayerDb.Execute(
                    "UPDATE Filer SET TaxId = @TaxId, IsTaxIdSSN = @IsTaxIdSSN, EntityName1 = @EntityName1, EntityName2 = @EntityName2, " &
                    "CompContactName = @CompContactName, CompContactEmail = @CompContactEmail, AddressStreetLine1 = @AddressStreetLine1, " &
                    "AddressStreetLine2 = @AddressStreetLine2, AddressCity = @AddressCity, AddressStateOrProvince = @AddressStateOrProvince, " &
                    "AddressPostalCode = @AddressPostalCode, AddressCountryCode = @AddressCountryCode, Phone = @Phone, Fax = @Fax WHERE Id = @Id",
                    args.ToArray())
            End If
        End Sub

        ''' <summary>Deletes the payer and its recipients.</summary>
        Public Sub Delete()
            If PayerDb.Text(Id) = String.Empty Then Return
            ' Recipients go first so no Recipient row keeps a FilerId whose Filer is gone.
            PayerDb.Execute("DELETE FROM Recipient WHERE FilerId = @Id", "@Id", Id)
            PayerDb.Execute("DELETE FROM Filer WHERE Id = @Id", "@Id", Id)
            ' With Id cleared, a later Save inserts the payer as new.
            Id = String.Empty
        End Sub

        ''' <summary>Reads this payer's recipients from the database into Recipients.</summary>
        Public Function LoadRecipients() As List(Of RecipientVm)
            ' Each recipient gets this payer as its parent; the list is replaced, not merged.
            Recipients = PayerDb.Query("SELECT * FROM Recipient WHERE FilerId = @Id ORDER BY EntityName1", "@Id", Id).
                Rows.Cast(Of DataRow)().Select(Function(r) RecipientVm.FromRow(r, Me)).ToList()
            Return Recipients
        End Function

        Friend Shared Function FromRow(r As DataRow) As FilerVm
            ' Database nulls become empty strings through ToString, and TaxId is decrypted on the
            ' way in.
            Return New FilerVm With {
                .Id = r("Id").ToString(), .TaxId = DataEncryption.Decrypt(r("TaxId").ToString()),
                .IsTaxIdSSN = r("IsTaxIdSSN").ToString() = "True", .EntityName1 = r("EntityName1").ToString(),
                .EntityName2 = r("EntityName2").ToString(), .ContactPerson = r("CompContactName").ToString(),
                .Email = r("CompContactEmail").ToString(), .EntityAddress = PayerDb.AddressFromRow(r),
                .Phone = New PhoneNumberVm With {.Number = r("Phone").ToString()}, .Fax = r("Fax").ToString()}
        End Function

        ''' <summary>All payers of the database, by name.</summary>
        Public Shared Function LoadAll() As List(Of FilerVm)
            ' Recipients are not loaded here; call LoadRecipients per payer.
            Return PayerDb.Query("SELECT * FROM Filer ORDER BY EntityName1").Rows.Cast(Of DataRow)().Select(Function(r) FromRow(r)).ToList()
        End Function
    End Class

End Namespace
