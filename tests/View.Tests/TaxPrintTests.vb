Imports System.IO
Imports LanraNix.TaxSoftware.ViewModel
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.Advanced
Imports PdfSharp.Pdf.IO
Imports RalriTo.Forms2021
Imports Xunit

' Print Tax Forms through its view model: the copies of a form type from the forms library, and
' the chosen copy filled with the recipients' forms.
Public Class TaxPrintTests
    Implements IClassFixture(Of FormRecordsServer)

    ''' <summary>
    ''' Shares one FormRecordsServer instance across the class's tests.
    ''' </summary>
    Public Sub New(server As FormRecordsServer)
    End Sub

    ' A payer whose three recipients have stored 1099-OID forms, read back as the window lists them.
    Private Shared Function StoredRecords(vm As TaxPrintVm) As List(Of Object)
        ' A lambda, so each call builds a new AddressInfo and no two entities share one instance.
        Dim address = Function() New AddressInfo With {.AddressLine1 = "1 Main St", .City = "Austin", .StateOrProvince = "TX", .PostalCode = "78701", .CountryCode = "US"}
        Dim payer As New FilerVm With {.EntityName1 = "Print Payer", .TaxId = "12-3456789", .EntityAddress = address()}
        payer.Save()
        Dim list As New FormListVm("1099-OID")
        For i = 1 To 3
            ' TINs end in 1 to 3. The discount 100.25 * i gives 100.25, 200.50 and 300.75.
            Dim recipient As New RecipientVm With {.ParentFilerVm = payer, .EntityName1 = "Holder " & i, .TaxId = "123-45-678" & i, .EntityAddress = address()}
            recipient.Save()
            Dim form = CType(list.NewForm(payer, recipient), _1099_OID)
            form.Issue_discount_ = 100.25D * i
            list.SaveForm(payer.Id, recipient.Id, form)
        Next
        ' Only the Form objects of the listed rows are passed on to printing.
        Return vm.StoredForms(payer, "1099-OID").Select(Function(r) r.Form).ToList()
    End Function

    ' Field name to value of every field, a dictionary a page.
    Private Shared Function PageFields(pdf As Stream) As List(Of Dictionary(Of String, String))
        ' Each page's /Annots entries are resolved to their dictionaries. /T is the field name and
        ' /V its value, with "" when /V is absent. PdfSharp writes string values inside
        ' parentheses.
        Using doc As PdfDocument = PdfReader.Open(pdf, PdfDocumentOpenMode.Import)
            Return doc.Pages.Cast(Of PdfPage)().Select(
                Function(page) page.Elements.GetArray("/Annots").Elements.
                    Select(Function(item) CType(CType(item, PdfReference).Value, PdfDictionary)).
                    ToDictionary(Function(w) w.Elements.GetString("/T"), Function(w) If(w.Elements("/V")?.ToString(), ""))).ToList()
        End Using
    End Function

    <Fact>
    Public Sub TheChosenCopyFillsThePdfWithTheStoredRecordsValues()
        ' Flatten off keeps the fields as fields, so PageFields can read them back.
        Dim vm As New TaxPrintVm With {.Flatten = False}
        Dim records = StoredRecords(vm)
        Assert.Contains("1099-OID", vm.FormTypes())
        Dim copy = vm.Copies("1099-OID").Single(Function(c) c.FileName = "5164_LOB-1099OID-2021-OUTPUT.pdf")
        ' Two forms per page: the field names on a page carry #1 and #2 for the two slots.
        Assert.Equal(2, copy.FormsPerPage)

        ' Three records at two per page give two pages: Holders 1 and 2 on page one, Holder 3 in
        ' slot #1 of page two.
        Dim together = PageFields(vm.PrintToPdf(copy, records))

        Assert.Equal(2, together.Count)
        Assert.Equal("(Holder 1)", together(0)("RECIPIENTS_name1_#1"))
        Assert.Equal("(Holder 2)", together(0)("RECIPIENTS_name1_#2"))
        Assert.Equal("(200.50)", together(0)("Issue_discount_#2"))
        Assert.Equal("(Holder 3)", together(1)("RECIPIENTS_name1_#1"))

        vm.RecipientPerPage = True
        ' With a page per recipient there are three pages, and the third has Holder 3 in slot #2.
        Dim perRecipient = PageFields(vm.PrintToPdf(copy, records))

        Assert.Equal(3, perRecipient.Count)
        Assert.Equal("(Holder 3)", perRecipient(2)("RECIPIENTS_name1_#2"))
    End Sub

    <Fact>
    Public Sub PrintingWithNoFormsSelectedSaysSo()
        Dim vm As New TaxPrintVm()
        Dim copy = vm.Copies("1099-OID").First()

        ' An empty selection throws, with the NoFormsSelected constant as the message.
        Dim ex = Assert.Throws(Of InvalidOperationException)(Sub() vm.Print(copy, New List(Of Object)))

        Assert.Equal(TaxPrintVm.NoFormsSelected, ex.Message)
    End Sub

    <Fact>
    Public Sub FormsReadyToFileComeUpTicked()
        Dim payer As New FilerVm With {.EntityName1 = "Tick Payer", .TaxId = "12-3456789",
            .EntityAddress = New AddressInfo With {.AddressLine1 = "1 Main St", .City = "Austin", .StateOrProvince = "TX", .PostalCode = "78701"}}
        payer.Save()
        Dim list As New FormListVm("W-2C")
        ' Only the names ending in " Ready" get the kind and wage boxes filled, so three forms are
        ' complete and one is not.
        For Each name In {"Al Ready", "Bo Ready", "Cy Ready", "Di Notready"}
            Dim recipient As New RecipientVm With {.ParentFilerVm = payer, .EntityName1 = name, .TaxId = "123-45-6789", .EntityAddress = payer.EntityAddress}
            recipient.Save()
            Dim form = CType(list.NewForm(payer, recipient), W_2C)
            If name.EndsWith(" Ready") Then
                form.Kind_of_Payer_Previous_ = "R" : form.Kind_of_Payer_Corrected_ = "R"
                form.Kind_of_Employer_Previous_ = "N" : form.Kind_of_Employer_Corrected_ = "N"
                form.Wages_tips_prev_ = 1000D : form.Wages_tips_corr_ = 1200D
            End If
            list.SaveForm(payer.Id, recipient.Id, form)
        Next

        ' Show raises the form's Load, which fills clbForms with the payer's W-2C forms.
        Using window As New LanraNix.TaxSoftware.View.TaxPrint(Nothing, payer, LanraNix.TaxSoftware.Enums.IrsFormType.FormW2C)
            window.Show()
            Assert.Equal(4, window.clbForms.Items.Count)
            ' The items are RecipientFormVm objects. Only the three complete forms come up ticked,
            ' in the order they were saved.
            Assert.Equal({"Al Ready", "Bo Ready", "Cy Ready"},
                         window.clbForms.CheckedItems.Cast(Of RecipientFormVm)().Select(Function(r) r.Recipient.EntityName1).ToArray())
        End Using
    End Sub
End Class
