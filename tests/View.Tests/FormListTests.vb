Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports ClosedXML.Excel
Imports LanraNix.TaxSoftware.ViewModel
Imports RalriTo.Forms2021
Imports Xunit

' The test classes share the process-wide DataDirectory (the program's database folder), so they
' run one after the other.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The SQL Server stand-in (stubs/SqlServerStandIn, copied beside the tests) on a free loopback
''' port with a fresh data file, where the form lists store their records; and the program's
''' database in a new folder.
''' </summary>
Public NotInheritable Class FormRecordsServer
    Implements IDisposable

    ''' <summary>
    ''' This process serves the form records over the SQL Server protocol. Dispose kills it.
    ''' </summary>
    Private ReadOnly _server As Process
    ''' <summary>
    ''' A unique temp path, so no run sees another run's records. Dispose deletes it.
    ''' </summary>
    Private ReadOnly _dataFile As String = Path.Combine(Path.GetTempPath(), "formlist_" & Guid.NewGuid().ToString("N") & ".db")

    ''' <summary>
    ''' IClassFixture makes xUnit build this once for all FormListTests. The server and the database
    ''' folder are therefore shared, which is why each test makes its own uniquely named payer.
    ''' </summary>
    Public Sub New()
        Dim dataFolder = Path.Combine(Path.GetTempPath(), "FormListTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dataFolder)
        ' Set before any view model opens the program's database, because that database is found
        ' through DataDirectory.
        AppDomain.CurrentDomain.SetData("DataDirectory", dataFolder)
        Dim folder = AppDomain.CurrentDomain.BaseDirectory
        ' Port 0 lets the OS pick a free port. The port is read, then released so the child
        ' process can bind it.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        ' The arguments are the port, the Forms2021.sql script and the data file, with paths
        ' quoted so spaces survive. Standard output is redirected so the readiness line can be
        ' read.
        _server = Process.Start(New ProcessStartInfo("mono", $"""{Path.Combine(folder, "SqlServerStandIn.exe")}"" {port} ""{Path.Combine(folder, "Forms2021.sql")}"" ""{_dataFile}""") With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        ' Setup waits for the first output line. Nothing means the process closed its output
        ' before serving, so setup fails here instead of at the first connection.
        If _server.StandardOutput.ReadLine() Is Nothing Then Throw New InvalidOperationException("The SQL Server stand-in did not start.")
        ' Every FormListVm stores and loads its records through this shared connection string.
        ' Pooling is off, so no pooled connection outlives the process.
        FormListVm.SqlServerConnectionString = $"Data Source=127.0.0.1,{port};Initial Catalog=Forms2021;User ID=sa;Password=stand-in;Encrypt=False;Pooling=False"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The process is killed only if it is still running. Waiting up to five seconds lets it
        ' let go of the data file before that file is deleted.
        If Not _server.HasExited Then _server.Kill()
        _server.WaitForExit(5000)
        File.Delete(_dataFile)
    End Sub
End Class

''' <summary>
''' The fixture parameter is not used. Asking for it makes xUnit start the server before any test
''' here runs.
''' </summary>
Public Class FormListTests
    Implements IClassFixture(Of FormRecordsServer)

    Public Sub New(server As FormRecordsServer)
    End Sub

    Private Shared Function NewPayer() As FilerVm
        ' Six hex characters of a GUID keep payer names apart in the shared database.
        Dim payer As New FilerVm With {.EntityName1 = "Acme Works " & Guid.NewGuid().ToString("N").Substring(0, 6), .TaxId = "12-3456789",
            .ContactPerson = "Ann Lee", .Phone = New PhoneNumberVm With {.Number = "555-123-4567"},
            .EntityAddress = New AddressInfo With {.AddressLine1 = "1 Main St", .City = "Austin", .StateOrProvince = "TX", .PostalCode = "78701", .CountryCode = "US"}}
        payer.Save()
        Return payer
    End Function

    Private Shared Function NewRecipient(payer As FilerVm, name As String) As RecipientVm
        ' Every recipient has the same TIN, so the tests tell them apart by name.
        Dim recipient As New RecipientVm With {.ParentFilerVm = payer, .EntityName1 = name, .TaxId = "123-45-6789",
            .EntityAddress = New AddressInfo With {.AddressLine1 = "2 Oak Ave", .City = "Dallas", .StateOrProvince = "TX", .PostalCode = "75201", .CountryCode = "US"}}
        recipient.Save()
        Return recipient
    End Function

    <Fact>
    Public Sub SavedFormComesBackFilledFromPayerAndRecipient()
        Dim payer = NewPayer()
        Dim recipient = NewRecipient(payer, "Bo Smith")
        Dim vm As New FormListVm("1099-G")
        ' The generated _1099_G class names its properties after the form's boxes.
        Dim form = CType(vm.NewForm(payer, recipient), _1099_G)
        form.Unemployment_compensation_ = 1234.56D
        ' The form is stored under the payer and recipient ids, and LoadForm with the same pair
        ' returns it.
        vm.SaveForm(payer.Id, recipient.Id, form)

        ' Besides the amount, the payer and recipient names that NewForm filled in survive the
        ' save and load.
        Dim back = CType(vm.LoadForm(payer.Id, recipient.Id), _1099_G)
        Assert.Equal(form.Id, back.Id)
        Assert.Equal(payer.EntityName1, back.PAYERS_Name1_)
        Assert.Equal("Bo Smith", back.RECIPIENTS_name_1_)
        Assert.Equal(1234.56D, back.Unemployment_compensation_)
        ' A recipient with no saved form gives Nothing, not an empty form.
        Assert.Null(vm.LoadForm(payer.Id, NewRecipient(payer, "Cy Jones").Id))
    End Sub

    <Fact>
    Public Sub Form1096TotalsCountThePayersFormsOfTheCheckedType()
        Dim payer = NewPayer()
        Dim vm As New FormListVm("1099-G")
        ' Two forms are saved: amounts 100 and 250.5, each withholding a tenth of its amount.
        For Each amount In {100D, 250.5D}
            Dim recipient = NewRecipient(payer, "R " & amount)
            Dim form = CType(vm.NewForm(payer, recipient), _1099_G)
            form.Unemployment_compensation_ = amount
            form.Federal_tax_withheld_ = amount / 10
            vm.SaveForm(payer.Id, recipient.Id, form)
        Next

        Dim f1096 As New IrsForm1096Vm(Nothing)
        ' "0" means forms were found. The totals land in the shared DtTax table: 2 forms, 10 +
        ' 25.05 = 35.05 withheld, and 100 + 250.5 = 350.5 in total.
        Assert.Equal("0", f1096.SetTaxData(FormListVm.FormTypeOfBox("IrsFormData1099G"), payer.Id, 2))
        Dim row = BaseIrsFormVm.DtTax.Rows(0)
        Assert.Equal(2, CInt(row("totalForms")))
        Assert.Equal(35.05D, CDec(row("FederalIncomeTaxWithheld")))
        Assert.Equal(350.5D, CDec(row("TotalAmount")))
        ' The result is "1" for a form type this payer has no forms of.
        Assert.Equal("1", f1096.SetTaxData(FormListVm.FormTypeOfBox("IrsFormData1099Cap"), payer.Id, 2))
    End Sub

    <Fact>
    Public Sub RecipientsSplitIntoReadyAndNotReadyByValidate()
        Dim payer = NewPayer()
        Dim vm As New FormListVm("W-2C")
        For Each name In {"Di Valid", "Ed Invalid"}
            Dim recipient = NewRecipient(payer, name)
            Dim form = CType(vm.NewForm(payer, recipient), W_2C)
            If name = "Di Valid" Then
                ' Only the first recipient gets payer and employer kind codes and wages. The
                ' second recipient's form is saved without them.
                form.Kind_of_Payer_Previous_ = "R" : form.Kind_of_Payer_Corrected_ = "R"
                form.Kind_of_Employer_Previous_ = "N" : form.Kind_of_Employer_Corrected_ = "N"
                form.Wages_tips_prev_ = 1000D : form.Wages_tips_corr_ = 1200D
            End If
            vm.SaveForm(payer.Id, recipient.Id, form)
        Next
        ' A third recipient who has no form at all.
        NewRecipient(payer, "Flo Noform")

        ' RecipientForms lists every recipient of the payer, whether or not a form exists. Here
        ' they are keyed by name.
        Dim entries = vm.RecipientForms(payer).ToDictionary(Function(e) e.Recipient.EntityName1)
        ' The joined errors form the failure message, so a failure shows what Validate objected
        ' to.
        Assert.True(entries("Di Valid").IsReady, String.Join(" / ", entries("Di Valid").Errors))
        Assert.False(entries("Ed Invalid").IsReady)
        Assert.Contains(entries("Ed Invalid").Errors, Function(m) m.Contains("Kind of Payer"))
        ' A recipient without a form is never ready.
        Assert.False(entries("Flo Noform").IsReady)
    End Sub

    <Fact>
    Public Sub NewFormOfEveryFormTypeShowsThePayersAndRecipientsTinNameAndAddress()
        Dim payer = NewPayer()
        Dim recipient = NewRecipient(payer, "Bo Smith")
        ' Loops over every form type that has a data class.
        For Each formType In FormListVm.DataClasses().Keys
            Dim form = New FormListVm(formType).NewForm(payer, recipient)
            ' What the form prints and e-files.
            Dim values = CType(form.GetType().GetMethod("ToFieldData").Invoke(form, Nothing), List(Of LanviLor.FieldData)).
                Select(Function(f) Convert.ToString(f.ObjectValue)).ToList()
            ' A value counts when any field contains it, so the last name alone is enough for the
            ' recipient.
            For Each expected In {payer.TaxId, payer.EntityName1, "1 Main St", recipient.TaxId, "Smith", "2 Oak Ave"}
                Assert.True(values.Any(Function(v) v.Contains(expected)), formType & " lacks " & expected)
            Next
        Next
    End Sub

    <Fact>
    Public Sub ExcelImportStoresEachRowsFormAndListsTheRowsThatDontFit()
        Dim existing = NewPayer()
        ' A random TIN, so a payer left from another test or run can't match this one.
        existing.TaxId = "55-" & New Random().Next(1000000, 9999999)
        existing.Save()
        ' The new payer's TIN has digits only and is random for the same reason.
        Dim newTin = "66" & New Random().Next(1000000, 9999999)
        Dim file = Path.Combine(Path.GetTempPath(), "forms_" & Guid.NewGuid().ToString("N") & ".xlsx")
        ' Builds one sheet row: payer columns, recipient columns, the form type, then the 1099-G
        ' box and the W-2G box. The header row below names each column.
        Dim row = Function(payerTin As String, payerName As String, tin As String, name As String, formType As String, g As Object, w As Object) _
            New Object() {payerTin, payerName, "5 Oak Ave", "Austin", "TX", "73301", tin, name, "6 Pine Rd", "Austin", "TX", "73301", formType, g, w}
        ' Five data rows: a new payer, two forms of different types for the existing payer, an
        ' unknown form type, and an amount that is not a number.
        Dim rows = {
            New Object() {"PayerTIN", "PayerName", "PayerAddress", "PayerCity", "PayerState", "PayerZip", "RecipientTIN", "RecipientName", "RecipientAddress",
                          "RecipientCity", "RecipientState", "RecipientZip", "FormType", "Unemployment_compensation_", "Reportable_winnings_"},
            row(newTin, "Beta LLC", "222-33-4444", "Carl Jones", "1099-G", 1500.25, ""),
            row(existing.TaxId, existing.EntityName1, "333-44-5555", "Dana Lee", "1099-G", 700, ""),
            row(existing.TaxId, existing.EntityName1, "444-55-6666", "Eve Ray", "W-2G", "", 2500),
            row(existing.TaxId, existing.EntityName1, "555-66-7777", "Fay Ng", "1099-XYZ", 10, ""),
            row(existing.TaxId, existing.EntityName1, "666-77-8888", "Gus Poe", "1099-G", "abc", "")}
        Using wb As New XLWorkbook()
            Dim ws = wb.Worksheets.Add("Forms")
            For r = 0 To rows.Length - 1
                For c = 0 To rows(r).Length - 1
                    ' FromObject keeps numbers numeric and strings as text, so "abc" reaches the
                    ' import as text in an amount column.
                    ws.Cell(r + 1, c + 1).Value = XLCellValue.FromObject(rows(r)(c))
                Next
            Next
            wb.SaveAs(file)
        End Using

        Dim import As New ExcelImportVm()
        import.Import(file)

        ' Three of the five rows are stored. The other two go to the import error list.
        Assert.Equal(3, import.Imported)
        ' Gives "name amount" for each recipient with a stored form of that type, reading the box
        ' by property name. Amounts are formatted to two places.
        Dim amounts = Function(payer As FilerVm, formType As String, box As String) New FormListVm(formType).RecipientForms(payer).
            Where(Function(e) e.Form IsNot Nothing).Select(Function(e) e.Recipient.EntityName1 & " " & CDec(e.Form.GetType().GetProperty(box).GetValue(e.Form)).ToString("0.00")).ToList()
        ' The import created this payer from its TIN.
        Dim beta = FilerVm.LoadAll().Single(Function(p) p.TaxId = newTin)
        Assert.Equal({"Carl Jones 1500.25"}, amounts(beta, "1099-G", "Unemployment_compensation_"))
        ' Rows with the existing payer's TIN and name are stored under that payer, one form per
        ' type.
        Assert.Equal({"Dana Lee 700.00"}, amounts(existing, "1099-G", "Unemployment_compensation_"))
        Assert.Equal({"Eve Ray 2500.00"}, amounts(existing, "W-2G", "Reportable_winnings_"))
        ' Each rejected row is kept with its recipient and reason. Both rejected rows are compared
        ' in sheet order.
        Dim reasons = ImportErrorVm.LoadAll().Rows.Cast(Of DataRow)().Select(Function(r) r("Recipient") & ": " & r("Reason")).ToList()
        Assert.Equal({"Fay Ng: Form type 1099-XYZ is not a form that can be filled in.",
                      "Gus Poe: Unemployment_compensation_: ""abc"" is not an amount."}, reasons)
    End Sub
End Class
