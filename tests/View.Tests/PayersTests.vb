Imports System.Data.SQLite
Imports System.IO
Imports ClosedXML.Excel
Imports LanraNix.TaxSoftware.ViewModel
Imports LanraNix.Utilities
Imports Xunit

' Payers and recipients: each test works on a database of its own in a new folder.
Public Class PayersTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so each test gets its own folder
    ''' from this field.
    ''' </summary>
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "payers-" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' Runs before each test: it creates the folder, points DataDirectory at it and creates the
    ''' database schema there.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(_dir)
        AppDomain.CurrentDomain.SetData("DataDirectory", _dir)
        BaseVm.EnsureDatabase()
    End Sub

    ''' <summary>
    ''' Runs after each test. ClearAllPools closes pooled SQLite connections that would keep the
    ''' database file open and block the recursive Directory.Delete.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        AppDomain.CurrentDomain.SetData("DataDirectory", Nothing)
        SQLiteConnection.ClearAllPools()
        Directory.Delete(_dir, True)
    End Sub

    ''' <summary>
    ''' The TIN may be given with a dash. The first test reads it back as digits only.
    ''' </summary>
    Private Shared Function NewPayer(name As String, tin As String) As FilerVm
        Return New FilerVm With {.EntityName1 = name, .TaxId = tin,
            .EntityAddress = New AddressInfo With {.AddressLine1 = "1 Main St", .City = "Albany", .StateOrProvince = "NY", .PostalCode = "12207"}}
    End Function

    Private Shared Function NewRecipient(payer As FilerVm, name As String, tin As String) As RecipientVm
        Return New RecipientVm With {.ParentFilerVm = payer, .EntityName1 = name, .TaxId = tin,
            .EntityAddress = New AddressInfo With {.AddressLine1 = "2 Elm St", .City = "Troy", .StateOrProvince = "NY", .PostalCode = "12180"}}
    End Function

    ''' <summary>
    ''' Returns the row count of the named table, read as the first cell of the result.
    ''' </summary>
    Private Shared Function Count(table As String) As Integer
        Return CInt(DbUtils.ExecuteSqLiteDataset(BaseVm.ConnectionString, "SELECT COUNT(*) FROM " & table).Tables(0).Rows(0)(0))
    End Function

    <Fact>
    Public Sub PayerIsSavedWithEncryptedTinChangedAndDeletedWithItsRecipients()
        Dim host As New MdiHostVm()
        Dim payer = NewPayer("Acme Corp", "12-3456789")
        ' The first Save inserts the payer. The second Save, after EntityName2 changes, must
        ' update that same row, as the count of one filer below confirms.
        payer.Save()
        NewRecipient(payer, "Bob Smith", "111-22-3333").Save()
        payer.EntityName2 = "Accounts Dept"
        payer.Save()

        host.GetData()
        Assert.Equal(1, host.Filers.Count)
        Assert.Equal("Accounts Dept", host.Filers(0).EntityName2)
        ' "12-3456789" comes back as "123456789", so the dash is dropped when stored.
        Assert.Equal("123456789", host.Filers(0).TaxId)
        Assert.Equal("Bob Smith", host.Filers(0).Recipients.Single().EntityName1)
        ' Reads the raw column without going through the view model. It must differ from the
        ' digits yet decrypt to them, which shows TINs are encrypted on write and decrypted on
        ' read.
        Dim stored = DbUtils.ExecuteSqLiteDataset(BaseVm.ConnectionString, "SELECT TaxId FROM Filer").Tables(0).Rows(0)(0).ToString()
        Assert.NotEqual("123456789", stored)
        Assert.Equal("123456789", DataEncryption.Decrypt(stored))

        ' Deleting the payer also removes its recipient. GetFilers returns how many filers are
        ' left.
        host.Filers(0).Delete()
        Assert.Equal(0, host.GetFilers())
        Assert.Equal(0, Count("Recipient"))
    End Sub

    <Fact>
    Public Sub PayerWithEmptyRequiredFieldIsRefused()
        ' An empty name and a 4-digit ZIP both fail. Both messages appear in one exception, so
        ' validation gathers every error before throwing, and no row is written.
        Dim payer = NewPayer("", "123456789")
        payer.EntityAddress.PostalCode = "1220"

        Dim ex = Assert.Throws(Of ArgumentException)(Sub() payer.Save())
        Assert.Contains("Payer name is required.", ex.Message)
        Assert.Contains("ZIP code must have 5 or 9 digits", ex.Message)
        Assert.Equal(0, Count("Filer"))
    End Sub

    <Fact>
    Public Sub ExcelImportStoresGoodRowsAndRecordsTheRejectedRow()
        ' This existing payer lets the import show that a row carrying its TIN joins it instead of
        ' adding a duplicate.
        NewPayer("Acme Corp", "123456789").Save()
        Dim file = Path.Combine(_dir, "import.xlsx")
        Using wb As New XLWorkbook()
            Dim ws = wb.Worksheets.Add("Recipients")
            ' Row 1 is the header. Row 2 brings a new payer with dashed TINs. Row 3 has the
            ' existing payer's TIN and blank payer address cells. Row 4 has a 5-digit payer TIN,
            ' no recipient TIN and a spelled-out state.
            Dim rows = {
                ({"PayerTIN", "PayerName", "PayerAddress", "PayerCity", "PayerState", "PayerZip", "RecipientTIN", "RecipientName", "RecipientAddress", "RecipientCity", "RecipientState", "RecipientZip"}),
                ({"98-7654321", "Beta LLC", "5 Oak Ave", "Austin", "TX", "73301", "222-33-4444", "Carl Jones", "6 Pine Rd", "Austin", "TX", "73301"}),
                ({"123456789", "Acme Corp", "", "", "", "", "333445555", "Dana Lee", "7 Ash Ln", "Miami", "FL", "33101"}),
                ({"98765", "Gamma Inc", "8 Elm St", "Dallas", "TX", "75001", "", "Eve Ray", "9 Fir St", "Dallas", "Texas", "75001"})}
            For r = 0 To rows.Length - 1
                For c = 0 To rows(r).Length - 1
                    ' ClosedXML numbers cells from 1, hence the +1 on both indexes.
                    ws.Cell(r + 1, c + 1).Value = rows(r)(c)
                Next
            Next
            wb.SaveAs(file)
        End Using

        Dim import As New ExcelImportVm()
        import.Import(file)

        ' Sheet rows 2 and 3 are stored and row 4 is rejected.
        Assert.Equal(2, import.Imported)
        Assert.Equal(1, import.Rejected)
        Dim host As New MdiHostVm()
        host.GetData()
        ' The second row joins the payer already kept under its TIN.
        Assert.Equal({"Acme Corp", "Beta LLC"}, host.Filers.Select(Function(p) p.EntityName1).ToArray())
        Assert.Equal("Dana Lee", host.Filers(0).Recipients.Single().EntityName1)
        ' Each rejected row is recorded with its sheet row number, header included, so the third
        ' data row is 4.
        Dim rejected = ImportErrorVm.LoadAll().Rows.Cast(Of DataRow)().Single()
        Assert.Equal(4L, CLng(rejected("Row")))
        ' All three failures of the row are joined into one reason text, in this order.
        Assert.Equal("Payer TIN must have 9 digits. Recipient TIN is required. Recipient state must be a two-letter code.", rejected("Reason"))
    End Sub

    <Fact>
    Public Sub ExcelImportRefusesASheetWithoutTheRequiredColumns()
        Dim file = Path.Combine(_dir, "bad.xlsx")
        Using wb As New XLWorkbook()
            ' The sheet has only PayerTIN. The message names the missing required columns,
            ' comma-separated.
            wb.Worksheets.Add("S").Cell(1, 1).Value = "PayerTIN"
            wb.SaveAs(file)
        End Using

        ' In VB a statement can't begin with New, hence Call.
        Dim ex = Assert.Throws(Of ArgumentException)(Sub() Call New ExcelImportVm().Import(file))
        Assert.Contains("PayerName, RecipientTIN, RecipientName", ex.Message)
    End Sub

    <Fact>
    Public Sub RolloverCopiesOnePayerThenTheRestFromLastYearsDatabase()
        ' Last year's database: made by the program in another folder, with two payers.
        Dim priorDir = Path.Combine(_dir, "2020")
        ' Switching DataDirectory to a subfolder makes the same save code write a second, separate
        ' database that serves as last year's.
        Directory.CreateDirectory(priorDir)
        AppDomain.CurrentDomain.SetData("DataDirectory", priorDir)
        Dim acme = NewPayer("Acme Corp", "123456789")
        acme.Save()
        NewRecipient(acme, "Bob Smith", "111223333").Save()
        NewRecipient(acme, "Dana Lee", "333445555").Save()
        NewPayer("Beta LLC", "987654321").Save()
        ' Read while DataDirectory still points at the prior folder, so this is the prior
        ' database's path.
        Dim priorFile = BaseVm.DatabaseFile
        AppDomain.CurrentDomain.SetData("DataDirectory", _dir)
        ' Stores the prior folder in the Setting table. CheckLastYearDataImport then returns the
        ' database file found there.
        DbUtils.ExecuteSqLiteNonQuery(BaseVm.ConnectionString, "UPDATE Setting SET PriorVersion_DirectoryName = @dir",
                                      New SQLiteParameter("@dir", priorDir))

        Dim rollover As New RolloverDataVm()
        Assert.Equal(priorFile, rollover.CheckLastYearDataImport())
        ' Rolling over one payer by Id copies that payer and its two recipients, and sets
        ' BRollover.
        rollover.Rollover(priorFile, rollover.GetPriorPayers(priorFile).First(Function(p) p.EntityName1 = "Acme Corp").Id)
        Assert.Equal(1, rollover.PayersCopied)
        Assert.Equal(2, rollover.RecipientsCopied)
        Assert.True(BaseVm.BRollover)

        ' Without an Id the rest is copied. Only the other payer (no recipients) is new, so the
        ' payer already copied is not copied again, leaving two filers.
        rollover.Rollover(priorFile)
        Assert.Equal(1, rollover.PayersCopied)
        Assert.Equal(0, rollover.RecipientsCopied)
        Assert.Equal(2, New MdiHostVm().GetFilers())
        ' Once every prior payer is present, the check returns "NoAction".
        Assert.Equal("NoAction", rollover.CheckLastYearDataImport())
    End Sub
End Class
