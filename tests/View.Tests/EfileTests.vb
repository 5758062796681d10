Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports LanraNix.TaxSoftware.ViewModel
Imports LanraNix.Utilities
Imports Xunit

' E-file: the account, sign-in and a submission's status, through MdiHostVm against the e-file
' service stand-in (stubs/EfileService) on a free loopback port.
Public Class EfileTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own temp folder and an empty
    ''' database.
    ''' </summary>
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "h9-efile-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _service As EfileService.Server

    Public Sub New()
        Directory.CreateDirectory(_folder)
        ' DataDirectory is process-wide, and EnsureDatabase builds the database under it, so it
        ' has to be set first.
        AppDomain.CurrentDomain.SetData("DataDirectory", _folder)
        BaseVm.EnsureDatabase()
        ' Port 0 lets the OS pick a free loopback port. The listener is stopped at once so the
        ' e-file service can bind that port.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        _service = New EfileService.Server(port, Path.Combine(_folder, "efile.xml"))
        _service.Start()
        ' This is a shared setting, so every MdiHostVm made after this line reaches the service
        ' started above.
        MdiHostVm.EfileServiceAddress = "http://127.0.0.1:" & port & "/"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _service.Dispose()
    End Sub

    ''' <summary>
    ''' Each call creates a new account on the service. Calling it again with a user id already in
    ''' use throws EfileException.
    ''' </summary>
    Private Shared Function NewAccount(userId As String) As MdiHostVm
        Dim vm As New MdiHostVm()
        vm.CreateEfileAccount(New EfileAccountVm With {.UserId = userId, .FirstName = "Ann", .LastName = "Lee", .Email = "ann@example.com"}, "secret1")
        Return vm
    End Function

    <Fact>
    Public Sub CreatedAccountSignsInWithItsPasswordOnly()
        Dim vm = NewAccount("ann")

        ' The menus read IsUsed as text; the account file is what Your E-file Account shows.
        Dim preparer = DbUtils.ExecuteSqLiteDataset(BaseVm.ConnectionString, QueryBuilder.GetPreparer()).Tables(0).Rows(0)
        Assert.Equal("True", preparer("IsUsed").ToString())
        Assert.Contains("User ID: ann", vm.RetrieveEfileAccount())
        ' The user id is already taken by the account made above.
        Assert.Throws(Of EfileException)(Sub() NewAccount("ann"))

        ' A fresh MdiHostVm has no sign-in of its own. A wrong password returns False and leaves
        ' EfileToken empty.
        Dim other As New MdiHostVm()
        Assert.False(other.EfileLogin("ann", "wrong-password"))
        Assert.Equal("", other.EfileToken)
        Assert.True(other.EfileLogin("ann", "secret1"))
    End Sub

    <Fact>
    Public Sub SubmittedFormsShowTheirStatus()
        Dim vm = NewAccount("bob")
        Dim payer As New FilerVm With {.Id = "1", .EntityName1 = "Acme", .TaxId = "12-3456789"}
        Dim form = Function(recordId As String, tin As String) New EfileFormVm With {
            .FormType = "1099-G", .RecordId = recordId, .Payer = payer, .Recipient = New RecipientVm With {.EntityName1 = "Joe", .TaxId = tin}}

        ' The first submission of record "1" comes back "Received". Sending the same record id
        ' again throws.
        Assert.Equal("Received", vm.SubmitForm(form("1", "123-45-6789")).Status)
        Assert.Throws(Of EfileException)(Sub() vm.SubmitForm(form("1", "123-45-6789")))

        ' The rejected resubmission adds nothing, so status and progress each list exactly one
        ' submission.
        Assert.Equal({"Received"}, vm.GetEfileStatuses().Select(Function(s) s.Status))
        Assert.Equal({"1"}, vm.GetEfileProgress().Select(Function(s) s.RecordId))
    End Sub

    <Fact>
    Public Sub ExportSendsEveryPayerWithItsRecipients()
        Dim vm = NewAccount("cy")
        Dim payer As New FilerVm With {.EntityName1 = "Acme", .TaxId = "12-3456789",
            .EntityAddress = New AddressInfo With {.AddressLine1 = "1 Main St", .City = "Austin", .StateOrProvince = "TX", .PostalCode = "78701"}}
        ' The payer is saved first so the recipients can be saved under it through ParentFilerVm.
        payer.Save()
        For Each name In {"Bo Smith", "Cy Jones"}
            Dim recipient As New RecipientVm With {.ParentFilerVm = payer, .EntityName1 = name, .TaxId = "123-45-6789",
                .EntityAddress = New AddressInfo With {.AddressLine1 = "2 Oak Ave", .City = "Dallas", .StateOrProvince = "TX", .PostalCode = "75201"}}
            recipient.Save()
        Next

        vm.CreateExportPayerTable()

        ' The exported TIN keeps digits only, so "123-45-6789" becomes "123456789".
        Assert.Equal("123456789", vm.ExportPayerTable.Rows(1)("RecipientTin"))
        ' Both recipients are counted even though they share a TIN.
        Assert.StartsWith("1 payer(s) and 2 recipient(s)", vm.ExportPayerList())
    End Sub
End Class
