Imports LanraNix.TaxSoftware.ViewModel
Imports Xunit

' The Reports window's summary and totals, through ReportsVm, from payers, recipients and forms
' stored as the form lists store them.
Public Class ReportsTests
    Implements IClassFixture(Of FormRecordsServer)

    ''' <summary>
    ''' Taking FormRecordsServer as a class fixture makes xUnit create one instance and share it
    ''' across this class's tests.
    ''' </summary>
    Public Sub New(server As FormRecordsServer)
    End Sub

    Private Shared Function NewPayer(name As String) As FilerVm
        ' Every payer gets the same TIN and is told apart by name.
        Dim payer As New FilerVm With {.EntityName1 = name, .TaxId = "12-3456789",
            .EntityAddress = New AddressInfo With {.AddressLine1 = "1 Main St", .City = "Austin", .StateOrProvince = "TX", .PostalCode = "78701"}}
        payer.Save()
        Return payer
    End Function

    ' Stores one form of the type for a new recipient of the payer, with these boxes (name, value).
    Private Shared Sub StoreForm(payer As FilerVm, formType As String, ParamArray boxes As Object())
        Dim recipient As New RecipientVm With {.ParentFilerVm = payer, .EntityName1 = "Rae Doe", .TaxId = "123-45-6789",
            .EntityAddress = New AddressInfo With {.AddressLine1 = "2 Oak Ave", .City = "Dallas", .StateOrProvince = "TX", .PostalCode = "75201"}}
        recipient.Save()
        Dim list As New FormListVm(formType)
        Dim form = list.NewForm(payer, recipient)
        ' Boxes come as name/value pairs, hence Step 2. Each name must be a public property of the
        ' form class, which is set by reflection.
        For i = 0 To boxes.Length - 1 Step 2
            form.GetType().GetProperty(CStr(boxes(i))).SetValue(form, boxes(i + 1))
        Next
        list.SaveForm(payer.Id, recipient.Id, form)
    End Sub

    ' A report row as text, amounts with two decimals.
    Private Shared Function Line(r As DataRow, ParamArray skip As Integer()) As String
        ' skip lists column indexes to leave out. Decimals use the invariant culture so the
        ' separator is '.' on any machine.
        Return String.Join("|", r.ItemArray.Where(Function(v, i) Not skip.Contains(i)).
            Select(Function(v) If(TypeOf v Is Decimal, CDec(v).ToString("0.00", Globalization.CultureInfo.InvariantCulture), v.ToString())))
    End Function

    <Fact>
    Public Sub SummaryAndTotalsCountFormsAndAmountsByPayerAndFormType()
        Dim acme = NewPayer("Acme Works")
        Dim birch = NewPayer("Birch Farms")
        Const G = "Unemployment_compensation_", GTax = "Federal_tax_withheld_"
        StoreForm(acme, "1099-G", G, 100D, GTax, 10D)
        StoreForm(acme, "1099-G", G, 250.5D, GTax, 25.05D)
        StoreForm(acme, "1098-E", "Student_loan_interest_", 500D)
        StoreForm(birch, "1099-G", G, 40D, GTax, 4D)
        Dim host As New MdiHostVm()
        host.GetData()
        Dim vm As New ReportsVm(host)

        ' Column 1 is left out. Each row reads payer, type, count, tax, amount. Acme's 1099-G has
        ' 2 forms, 10 + 25.05 = 35.05 tax and 100 + 250.5 = 350.50 amount.
        Dim summary = vm.Summary(Nothing, Nothing).Rows.Cast(Of DataRow)().
            Select(Function(r) Line(r, 1)).ToList()
        Assert.Equal({"Acme Works|1098-E|1|0.00|500.00", "Acme Works|1099-G|2|35.05|350.50", "Birch Farms|1099-G|1|4.00|40.00"}, summary)
        ' Filtering on one payer keeps only that payer's single row.
        Assert.Single(vm.Summary(birch, Nothing).Rows)

        ' Totals per type: the 1099-G row has 2 payers, 3 forms, 39.05 tax and 390.50 amount. The
        ' total row counts distinct payers (2, not 1 + 2), 4 forms and 390.50 + 500 = 890.50.
        Dim totals = vm.Compute(host.ReportTotals, Nothing, Nothing, Nothing, Nothing).Rows.Cast(Of DataRow)().
            Select(Function(r) Line(r)).ToList()
        Assert.Equal({"1098-E|1|1|0.00|500.00", "1099-G|2|3|39.05|390.50", ReportsVm.TotalRow & "|2|4|39.05|890.50"}, totals)
        Assert.Equal({"1099-G|2|3|39.05|390.50"}, vm.Totals("1099-G").Rows.Cast(Of DataRow)().Select(Function(r) Line(r)))
        ' A type with no stored forms yields no rows at all, not a row of zeros.
        Assert.Empty(vm.Totals("1099-CAP").Rows)
    End Sub
End Class
