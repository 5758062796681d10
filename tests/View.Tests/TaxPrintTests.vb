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

    Private Shared Function Records() As List(Of Object)
        Return Enumerable.Range(1, 3).Select(Function(i) CObj(New _1099_OID With {
            .RECIPIENTS_name1_ = "Holder " & i, .Issue_discount_ = 100.25D * i})).ToList()
    End Function

    ' Field name to value of every field, a dictionary a page.
    Private Shared Function PageFields(pdf As Stream) As List(Of Dictionary(Of String, String))
        Using doc As PdfDocument = PdfReader.Open(pdf, PdfDocumentOpenMode.Import)
            Return doc.Pages.Cast(Of PdfPage)().Select(
                Function(page) page.Elements.GetArray("/Annots").Elements.
                    Select(Function(item) CType(CType(item, PdfReference).Value, PdfDictionary)).
                    ToDictionary(Function(w) w.Elements.GetString("/T"), Function(w) If(w.Elements("/V")?.ToString(), ""))).ToList()
        End Using
    End Function

    <Fact>
    Public Sub TheChosenCopyFillsThePdfWithTheRecordsValues()
        Dim vm As New TaxPrintVm With {.Flatten = False}
        Assert.Contains("1099-OID", vm.FormTypes())
        Dim copy = vm.Copies("1099-OID").Single(Function(c) c.FileName = "5164_LOB-1099OID-2021-OUTPUT.pdf")
        Assert.Equal(2, copy.FormsPerPage)

        Dim together = PageFields(vm.PrintToPdf(copy, Records()))

        Assert.Equal(2, together.Count)
        Assert.Equal("(Holder 1)", together(0)("RECIPIENTS_name1_#1"))
        Assert.Equal("(Holder 2)", together(0)("RECIPIENTS_name1_#2"))
        Assert.Equal("(200.50)", together(0)("Issue_discount_#2"))
        Assert.Equal("(Holder 3)", together(1)("RECIPIENTS_name1_#1"))

        vm.RecipientPerPage = True
        Dim perRecipient = PageFields(vm.PrintToPdf(copy, Records()))

        Assert.Equal(3, perRecipient.Count)
        Assert.Equal("(Holder 3)", perRecipient(2)("RECIPIENTS_name1_#2"))
    End Sub

    <Fact>
    Public Sub PrintingWithNoFormsSelectedSaysSo()
        Dim vm As New TaxPrintVm()
        Dim copy = vm.Copies("1099-OID").First()

        Dim ex = Assert.Throws(Of InvalidOperationException)(Sub() vm.Print(copy, New List(Of Object)))

        Assert.Equal(TaxPrintVm.NoFormsSelected, ex.Message)
    End Sub
End Class
