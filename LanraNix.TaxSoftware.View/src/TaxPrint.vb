Imports System.IO
Imports LanraNix.TaxSoftware.Enums
Imports LanraNix.TaxSoftware.ViewModel
Imports LanraNix.Utilities

' Print Forms › Print Tax Forms: a payer, a form type, the copy to print (a print class of the
' forms library) and the recipients' stored forms, with the print options. View writes the PDF
' where the user says and opens it; Print sends it to the default printer.
Public Class TaxPrint
    ''' <summary>
    ''' The host's view model is read only for the default printer name; the Load handler tolerates
    ''' Nothing here.
    ''' </summary>
    Private ReadOnly _mdiHostVm As MdiHostVm
    Private ReadOnly _vm As New TaxPrintVm()
    ''' <summary>
    ''' The payer and form type to open at. Nothing and IrsFormType.None leave the first item of
    ''' each list selected.
    ''' </summary>
    Private ReadOnly _payer As FilerVm
    Private ReadOnly _formType As IrsFormType

    ''' <summary>The window, opened on a payer and form type when they are given.</summary>
    Public Sub New(ByVal vm As MdiHostVm, ByVal payer As FilerVm, ByVal formType As IrsFormType)
        InitializeComponent()
        _mdiHostVm = vm
        _payer = payer
        _formType = formType
        ' The window becomes a child of the first open MDI container form; with none open,
        ' MdiParent is Nothing and it stays a top-level window.
        MdiParent = Application.OpenForms.OfType(Of Form)().FirstOrDefault(Function(f) f.IsMdiContainer)
    End Sub

    Private Sub TaxPrint_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LanraNix.Utilities.View.WinForms.Style.ChangeFormColors(Me)
        LanraNix.Utilities.View.WinForms.Style.ChangeControlColors(Me)
        lblPrinter.Text = "Printer: " & If(String.IsNullOrEmpty(_mdiHostVm?.DefaultPrinter), "(no default printer)", _mdiHostVm.DefaultPrinter)
        Try
            cbFormType.Items.AddRange(_vm.FormTypes().ToArray())
            Dim payers = FilerVm.LoadAll()
            cbPayer.Items.AddRange(payers.ToArray())
            ' The form type list holds enum descriptions, so the given type is selected by its
            ' description. If that text is not in the list, nothing is selected and the next line
            ' falls back to the first item.
            If _formType <> IrsFormType.None Then cbFormType.SelectedItem = EnumUtil.GetEnumDescription(_formType)
            If cbFormType.SelectedIndex < 0 AndAlso cbFormType.Items.Count > 0 Then cbFormType.SelectedIndex = 0
            ' The payer is matched by Id among the freshly loaded payers because SelectedItem
            ' selects only an object the list holds. No match leaves the index at -1 for the
            ' fallback below.
            If _payer IsNot Nothing Then cbPayer.SelectedItem = payers.FirstOrDefault(Function(p) p.Id = _payer.Id)
            If cbPayer.SelectedIndex < 0 AndAlso cbPayer.Items.Count > 0 Then cbPayer.SelectedIndex = 0
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Text)
        End Try
    End Sub

    Private Sub cbFormType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbFormType.SelectedIndexChanged
        cbCopy.Items.Clear()
        ' Each form type has its own print copies, so the copy list is rebuilt on every change.
        ' The form list is reloaded too because it depends on the form type.
        Dim copies = _vm.Copies(CStr(cbFormType.SelectedItem))
        cbCopy.Items.AddRange(copies.ToArray())
        ' The copy that holds the most forms a page comes first (the plain output copy).
        If copies.Count > 0 Then cbCopy.SelectedItem = copies.OrderByDescending(Function(c) c.FormsPerPage).First()
        LoadForms()
    End Sub

    Private Sub cbPayer_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbPayer.SelectedIndexChanged
        LoadForms()
    End Sub

    ' Lists the payer's stored forms of the form type; those ready to file are ticked.
    Private Sub LoadForms()
        clbForms.Items.Clear()
        Dim payer = TryCast(cbPayer.SelectedItem, FilerVm)
        ' Both a payer and a form type are needed; with either missing, the list stays empty.
        If payer Is Nothing OrElse cbFormType.SelectedItem Is Nothing Then Return
        Try
            Cursor = Cursors.WaitCursor
            For Each entry In _vm.StoredForms(payer, CStr(cbFormType.SelectedItem))
                ' Items.Add returns the new item's index, which is used at once to tick the
                ' entries that are ready to file.
                clbForms.SetItemChecked(clbForms.Items.Add(entry), entry.IsReady)
            Next
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Text)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves both buttons, and the sender decides whether every entry is ticked or
    ''' cleared.
    ''' </summary>
    Private Sub btnSelectAll_Click(sender As Object, e As EventArgs) Handles btnSelectAll.Click, btnClearAll.Click
        For i = 0 To clbForms.Items.Count - 1
            clbForms.SetItemChecked(i, sender Is btnSelectAll)
        Next
    End Sub

    ' The ticked forms, with the options set on the view model; Nothing (and says so) when none is ticked.
    Private Function SelectedForms() As List(Of Object)
        ' The ticked entries are RecipientFormVm objects; only their Form objects are handed to
        ' the view model.
        Dim forms = clbForms.CheckedItems.Cast(Of RecipientFormVm)().Select(Function(r) r.Form).ToList()
        If forms.Count = 0 Then
            MsgBox(TaxPrintVm.NoFormsSelected, MsgBoxStyle.Information, Text)
            Return Nothing
        End If
        If cbCopy.SelectedItem Is Nothing Then
            MsgBox("Choose the copy to print.", MsgBoxStyle.Information, Text)
            Return Nothing
        End If
        ' The options are copied to the view model just before each View or Print, so both use
        ' what the window shows at that moment. The offsets shift and resize the output for
        ' pre-printed paper.
        _vm.IsDraft = chkDraft.Checked
        _vm.RecipientPerPage = rbRecipientPerPage.Checked
        _vm.Flatten = chkFlatten.Checked
        _vm.PrePrintedOffset = New Point(CInt(nudOffsetX.Value), CInt(nudOffsetY.Value))
        _vm.PrePrintedSizeOffset = New Size(CInt(nudSizeWidth.Value), CInt(nudSizeHeight.Value))
        Return forms
    End Function

    Private Sub btnView_Click(sender As Object, e As EventArgs) Handles btnView.Click
        Dim forms = SelectedForms()
        If forms Is Nothing Then Return
        Dim copy = CType(cbCopy.SelectedItem, PrintCopyVm)
        Using dialog As New SaveFileDialog With {.Filter = "PDF files (*.pdf)|*.pdf", .DefaultExt = "pdf",
                                                 .FileName = Path.GetFileNameWithoutExtension(copy.FileName) & ".pdf"}
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            Try
                Cursor = Cursors.WaitCursor
                ' If saving fails, the message is shown and nothing is opened; Finally resets the
                ' cursor on both paths.
                _vm.SavePdf(copy, forms, dialog.FileName)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, Text)
                Return
            Finally
                Cursor = Cursors.Default
            End Try
            Try
                ' OpenDocument opens the saved PDF, using xdg-open on Unix. A failure here is only
                ' reported, since the file has already been written.
                OpenDocument(dialog.FileName)
            Catch ex As Exception
                MsgBox("The forms were saved to " & dialog.FileName & "." & vbCrLf & "No PDF viewer could open them: " & ex.Message, MsgBoxStyle.Information, Text)
            End Try
        End Using
    End Sub

    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click
        Dim forms = SelectedForms()
        If forms Is Nothing Then Return
        Try
            Cursor = Cursors.WaitCursor
            ' The cursor is reset inside both the Try and the Catch, so the wait cursor ends
            ' before either message box appears.
            _vm.Print(CType(cbCopy.SelectedItem, PrintCopyVm), forms)
            Cursor = Cursors.Default
            MsgBox(forms.Count & " form(s) sent to the printer.", MsgBoxStyle.Information, Text)
        Catch ex As Exception
            Cursor = Cursors.Default
            MsgBox(ex.Message, MsgBoxStyle.Critical, Text)
        End Try
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub
End Class
