' Imports payers, recipients and optional forms from the first worksheet of an .xlsx file, one
' spreadsheet row at a time. The header row maps column names to sheet columns, and each later row
' builds a payer (an existing one matched by TIN, or a new one) and a recipient. If the row has a
' form type, it also builds a form that FormListVm prefills and SetBoxes overlays with the row's
' other columns. A row with any error is written to ImportError through ImportErrorVm and nothing
' of it is stored. Otherwise the payer is saved if new, then the recipient, then the form, in that
' order, so each has the Ids the next one needs.
Imports System.Reflection
Imports ClosedXML.Excel

Namespace Global.LanraNix.TaxSoftware.ViewModel

    ''' <summary>
    ''' Reads payers and recipients from an .xlsx file: the first row of the first sheet names the
    ''' columns, each later row is one recipient of one payer. A row with a FormType ("1099-G", as the
    ''' Tax Forms menu names it) carries that recipient's form too, its boxes in columns named as the
    ''' properties of the form type's data class. Good rows are stored; the rejected rows of the last
    ''' import are kept in the table ImportError with their reasons.
    ''' </summary>
    Public Class ExcelImportVm
        ''' <summary>
        ''' Fixed column names; SetBoxes skips these and treats every other header as a possible
        ''' form box.
        ''' </summary>
        Public Shared ReadOnly Columns As String() = {
            "PayerTIN", "PayerName", "PayerName2", "PayerAddress", "PayerAddress2", "PayerCity", "PayerState", "PayerZip",
            "PayerPhone", "PayerEmail", "PayerContact",
            "RecipientTIN", "RecipientName", "RecipientName2", "RecipientAddress", "RecipientAddress2", "RecipientCity",
            "RecipientState", "RecipientZip", "RecipientEmail", "AccountNumber", "FormType"}
        ''' <summary>
        ''' Only the presence of these headers is required; empty values in them are left to
        ''' Validate.
        ''' </summary>
        Private Shared ReadOnly RequiredColumns As String() = {"PayerTIN", "PayerName", "RecipientTIN", "RecipientName"}

        Public Property Imported As Integer
        Public Property Rejected As Integer

        ''' <summary>Imports the file; returns the number of rows stored.</summary>
        Public Function Import(fileName As String) As Integer
            ' Counts and the ImportError table are reset before the file is opened, so earlier
            ' errors are gone even if opening fails.
            Imported = 0
            Rejected = 0
            ImportErrorVm.Clear()
            Using wb As New XLWorkbook(fileName)
                Dim ws = wb.Worksheet(1)
                Dim used = ws.RangeUsed()
                ' A sheet with no used cells imports nothing and raises no error.
                If used Is Nothing Then Return 0
                ' The header is the first used row, and empty rows in between are skipped.
                Dim rows = used.RowsUsed().ToList()
                Dim header As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
                For Each c In rows(0).Cells()
                    ' Spaces are removed and the lookup ignores case, so "payer tin" matches
                    ' PayerTIN; if a name repeats, its leftmost column wins.
                    Dim name = c.GetString().Replace(" ", "").Trim()
                    If name <> String.Empty AndAlso Not header.ContainsKey(name) Then header(name) = c.Address.ColumnNumber
                Next
                Dim missing = RequiredColumns.Where(Function(n) Not header.ContainsKey(n)).ToList()
                If missing.Count > 0 Then
                    ' A missing required header stops the import before any row is stored.
                    Throw New ArgumentException("The first row of the sheet lacks the columns: " & String.Join(", ", missing))
                End If

                Dim payers = FilerVm.LoadAll()
                ' Saved payers are keyed by PayerDb.Digits of their TIN; among duplicates, the
                ' first by name order (LoadAll's order) is used.
                Dim payersByTin = payers.GroupBy(Function(p) PayerDb.Digits(p.TaxId)).ToDictionary(Function(g) g.Key, Function(g) g.First())
                For Each row In rows.Skip(1)
                    Dim cell = Function(col As String) As String
                                   ' An absent column reads as an empty string, and values are
                                   ' trimmed.
                                   Return If(header.ContainsKey(col), ws.Cell(row.RowNumber(), header(col)).GetString().Trim(), String.Empty)
                               End Function
                    Dim payerName = cell("PayerName")
                    Dim recipientName = cell("RecipientName")
                    Dim errors As New List(Of String)

                    Dim payer As FilerVm = Nothing
                    Dim payerTin = PayerDb.Digits(cell("PayerTIN"))
                    ' A matched payer is used as stored: the row's other payer columns are ignored
                    ' and it is not validated again.
                    If payerTin.Length = 9 AndAlso payersByTin.ContainsKey(payerTin) Then
                        payer = payersByTin(payerTin)
                    Else
                        payer = New FilerVm With {
                            .TaxId = cell("PayerTIN"), .EntityName1 = payerName, .EntityName2 = cell("PayerName2"),
                            .EntityAddress = New AddressInfo With {
                                .AddressLine1 = cell("PayerAddress"), .AddressLine2 = cell("PayerAddress2"), .City = cell("PayerCity"),
                                .StateOrProvince = cell("PayerState"), .PostalCode = cell("PayerZip")},
                            .Phone = New PhoneNumberVm With {.Number = cell("PayerPhone")},
                            .Email = cell("PayerEmail"), .ContactPerson = cell("PayerContact")}
                        ' Only a newly built payer's errors count against the row.
                        errors.AddRange(payer.Validate())
                    End If

                    ' The parent may still be unsaved here; its Id is set only once the row
                    ' passes.
                    Dim recipient As New RecipientVm With {
                        .ParentFilerVm = payer, .TaxId = cell("RecipientTIN"), .EntityName1 = recipientName, .EntityName2 = cell("RecipientName2"),
                        .EntityAddress = New AddressInfo With {
                            .AddressLine1 = cell("RecipientAddress"), .AddressLine2 = cell("RecipientAddress2"), .City = cell("RecipientCity"),
                            .StateOrProvince = cell("RecipientState"), .PostalCode = cell("RecipientZip")},
                        .Email = cell("RecipientEmail"), .AccountNumber = cell("AccountNumber")}
                    ' The payer is checked above; here only the recipient's own fields count.
                    errors.AddRange(recipient.Validate().Where(Function(e) Not e.StartsWith("Recipient has no saved payer")))

                    ' The row's form: a new one filled from the payer and the recipient, then the row's boxes.
                    Dim formList As FormListVm = Nothing
                    Dim form As Object = Nothing
                    Dim formType = cell("FormType")
                    If formType <> String.Empty Then
                        ' FormListVm looks up the data class by form type; DataClass is Nothing
                        ' for an unknown type.
                        formList = New FormListVm(formType)
                        If formList.DataClass Is Nothing Then
                            errors.Add("Form type " & formType & " is not a form that can be filled in.")
                        Else
                            ' NewForm fills the payer and recipient boxes, and then SetBoxes may
                            ' overwrite any of them from the row.
                            form = formList.NewForm(payer, recipient)
                            errors.AddRange(SetBoxes(form, header.Keys, cell))
                        End If
                    End If

                    If errors.Count > 0 Then
                        ' One ImportError record per rejected row, with its sheet row number and
                        ' all its reasons joined by spaces.
                        ImportErrorVm.Add(IO.Path.GetFileName(fileName), row.RowNumber(), payerName, recipientName, String.Join(" ", errors))
                        Rejected += 1
                        Continue For
                    End If

                    If PayerDb.Text(payer.Id) = String.Empty Then
                        ' Save, SaveForm and recipient.Save are not caught here: a failure ends
                        ' the import, and rows stored before it remain.
                        payer.Save()
                        payers.Add(payer)
                        ' Registering the new payer lets later rows with the same TIN reuse it
                        ' instead of saving it again.
                        payersByTin(payerTin) = payer
                    End If
                    ' A recipient already kept for this payer under the same TIN is updated, not doubled.
                    Dim existing = payer.LoadRecipients().FirstOrDefault(Function(r) PayerDb.Digits(r.TaxId) = PayerDb.Digits(recipient.TaxId))
                    ' Taking the stored Id makes recipient.Save update that row; LoadRecipients
                    ' also replaces payer.Recipients.
                    If existing IsNot Nothing Then recipient.Id = existing.Id
                    recipient.Save()
                    ' Runs after recipient.Save so that recipient.Id is set.
                    If form IsNot Nothing Then formList.SaveForm(payer.Id, recipient.Id, form)
                    Imported += 1
                Next
            End Using
            Return Imported
        End Function

        ''' <summary>Sets the boxes of the form that the row's columns name; the reasons of the values that don't fit.</summary>
        Private Shared Function SetBoxes(form As Object, columnNames As IEnumerable(Of String), cell As Func(Of String, String)) As List(Of String)
            Dim errors As New List(Of String)
            ' Every header outside Columns is tried as a property name, ignoring case.
            For Each column In columnNames.Where(Function(c) Not Columns.Contains(c, StringComparer.OrdinalIgnoreCase))
                Dim box = form.GetType().GetProperty(column, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
                Dim text = cell(column)
                ' An unknown column, a read-only property or an empty cell is skipped silently, so
                ' an empty cell keeps NewForm's value.
                If box Is Nothing OrElse Not box.CanWrite OrElse text = String.Empty Then Continue For
                ' Nullable boxes convert to their underlying type, e.g. a Decimal? box with
                ' "12.50" gets 12.5D.
                Dim boxType = If(Nullable.GetUnderlyingType(box.PropertyType), box.PropertyType)
                Try
                    box.SetValue(form, Convert.ChangeType(text, boxType))
                Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                    ' E.g. "abc" in a Decimal box gives "Box: "abc" is not an amount."; other
                    ' types name the .NET type.
                    errors.Add(box.Name & ": """ & text & """ is not " & If(boxType Is GetType(Decimal), "an amount", "a " & boxType.Name) & ".")
                End Try
            Next
            Return errors
        End Function
    End Class

    ''' <summary>The rows the last Excel import rejected (table ImportError).</summary>
    Public Class ImportErrorVm
        Public Shared Function LoadAll() As DataTable
            ' Columns are renamed for display and ordered by insertion.
            Return PayerDb.Query("SELECT FileName AS [File], RowNumber AS [Row], PayerName AS [Payer], RecipientName AS [Recipient], " &
                                 "Reason, ImportedOn AS [Imported] FROM ImportError ORDER BY id")
        End Function

        Public Shared Sub Add(fileName As String, rowNumber As Integer, payerName As String, recipientName As String, reason As String)
            PayerDb.Execute("INSERT INTO ImportError (FileName, RowNumber, PayerName, RecipientName, Reason, ImportedOn) " &
                            "VALUES (@FileName, @RowNumber, @PayerName, @RecipientName, @Reason, @ImportedOn)",
                            "@FileName", fileName, "@RowNumber", rowNumber, "@PayerName", payerName, "@RecipientName", recipientName,
                            "@Reason", reason, "@ImportedOn", DateTime.Now.ToString("yyyy-MM-dd HH:mm"))
        End Sub

        Public Shared Sub Clear()
            ' Clears all rows, not only those of one file.
            PayerDb.Execute("DELETE FROM ImportError")
        End Sub
    End Class

End Namespace
