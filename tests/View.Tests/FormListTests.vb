Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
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

    Private ReadOnly _server As Process
    Private ReadOnly _dataFile As String = Path.Combine(Path.GetTempPath(), "formlist_" & Guid.NewGuid().ToString("N") & ".db")

    Public Sub New()
        Dim dataFolder = Path.Combine(Path.GetTempPath(), "FormListTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dataFolder)
        AppDomain.CurrentDomain.SetData("DataDirectory", dataFolder)
        Dim folder = AppDomain.CurrentDomain.BaseDirectory
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        _server = Process.Start(New ProcessStartInfo("mono", $"""{Path.Combine(folder, "SqlServerStandIn.exe")}"" {port} ""{Path.Combine(folder, "Forms2021.sql")}"" ""{_dataFile}""") With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        If _server.StandardOutput.ReadLine() Is Nothing Then Throw New InvalidOperationException("The SQL Server stand-in did not start.")
        FormListVm.SqlServerConnectionString = $"Data Source=127.0.0.1,{port};Initial Catalog=Forms2021;User ID=sa;Password=stand-in;Encrypt=False;Pooling=False"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _server.HasExited Then _server.Kill()
        _server.WaitForExit(5000)
        File.Delete(_dataFile)
    End Sub
End Class

Public Class FormListTests
    Implements IClassFixture(Of FormRecordsServer)

    Public Sub New(server As FormRecordsServer)
    End Sub

    Private Shared Function NewPayer() As FilerVm
        Dim payer As New FilerVm With {.EntityName1 = "Acme Works " & Guid.NewGuid().ToString("N").Substring(0, 6), .TaxId = "12-3456789",
            .ContactPerson = "Ann Lee", .Phone = New PhoneNumberVm With {.Number = "555-123-4567"},
            .EntityAddress = New AddressInfo With {.AddressLine1 = "1 Main St", .City = "Austin", .StateOrProvince = "TX", .PostalCode = "78701", .CountryCode = "US"}}
        payer.Save()
        Return payer
    End Function

    Private Shared Function NewRecipient(payer As FilerVm, name As String) As RecipientVm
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
        Dim form = CType(vm.NewForm(payer, recipient), _1099_G)
        form.Unemployment_compensation_ = 1234.56D
        vm.SaveForm(payer.Id, recipient.Id, form)

        Dim back = CType(vm.LoadForm(payer.Id, recipient.Id), _1099_G)
        Assert.Equal(form.Id, back.Id)
        Assert.Equal(payer.EntityName1, back.PAYERS_Name1_)
        Assert.Equal("Bo Smith", back.RECIPIENTS_name_1_)
        Assert.Equal(1234.56D, back.Unemployment_compensation_)
        Assert.Null(vm.LoadForm(payer.Id, NewRecipient(payer, "Cy Jones").Id))
    End Sub

    <Fact>
    Public Sub Form1096TotalsCountThePayersFormsOfTheCheckedType()
        Dim payer = NewPayer()
        Dim vm As New FormListVm("1099-G")
        For Each amount In {100D, 250.5D}
            Dim recipient = NewRecipient(payer, "R " & amount)
            Dim form = CType(vm.NewForm(payer, recipient), _1099_G)
            form.Unemployment_compensation_ = amount
            form.Federal_tax_withheld_ = amount / 10
            vm.SaveForm(payer.Id, recipient.Id, form)
        Next

        Dim f1096 As New IrsForm1096Vm(Nothing)
        Assert.Equal("0", f1096.SetTaxData(FormListVm.FormTypeOfBox("IrsFormData1099G"), payer.Id, 2))
        Dim row = BaseIrsFormVm.DtTax.Rows(0)
        Assert.Equal(2, CInt(row("totalForms")))
        Assert.Equal(35.05D, CDec(row("FederalIncomeTaxWithheld")))
        Assert.Equal(350.5D, CDec(row("TotalAmount")))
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
                form.Kind_of_Payer_Previous_ = "R" : form.Kind_of_Payer_Corrected_ = "R"
                form.Kind_of_Employer_Previous_ = "N" : form.Kind_of_Employer_Corrected_ = "N"
                form.Wages_tips_prev_ = 1000D : form.Wages_tips_corr_ = 1200D
            End If
            vm.SaveForm(payer.Id, recipient.Id, form)
        Next
        NewRecipient(payer, "Flo Noform")

        Dim entries = vm.RecipientForms(payer).ToDictionary(Function(e) e.Recipient.EntityName1)
        Assert.True(entries("Di Valid").IsReady, String.Join(" / ", entries("Di Valid").Errors))
        Assert.False(entries("Ed Invalid").IsReady)
        Assert.Contains(entries("Ed Invalid").Errors, Function(m) m.Contains("Kind of Payer"))
        Assert.False(entries("Flo Noform").IsReady)
    End Sub
End Class
