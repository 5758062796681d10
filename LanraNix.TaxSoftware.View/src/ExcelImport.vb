Imports LanraNix.TaxSoftware.ViewModel

' Utilities › Import Current Year Tax Forms: imports payers and recipients from an .xlsx file.
' The rows it rejects are listed by PayeesErr.
Public Class ExcelImport
    ''' <summary>
    ''' Host view model; it is reloaded after a successful import and passed to the error list, so
    ''' both show the newly stored data.
    ''' </summary>
    Private ReadOnly _vm As MdiHostVm

    ''' <param name="ownerForm">The window the dialog belongs to, when there is one.</param>
    Public Sub New(ByVal vm As MdiHostVm, ByVal ownerForm As Form)
        InitializeComponent()
        _vm = vm
        Owner = ownerForm
        ' Appends the column names the importer accepts to the label's existing text, so the
        ' instructions always match ExcelImportVm.Columns.
        lblInfo.Text &= String.Join(", ", ExcelImportVm.Columns) & ". PayerTIN, PayerName, RecipientTIN and RecipientName are required. " &
            "A row with a FormType (1099-G, W-2G, ... as the Tax Forms menu names them) stores that recipient's form too, " &
            "its boxes in columns named as the form's boxes (Unemployment_compensation_, Federal_tax_withheld_, ...)."
    End Sub

    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        If dlgOpen.ShowDialog(Me) = DialogResult.OK Then txtFile.Text = dlgOpen.FileName
    End Sub

    Private Sub btnImport_Click(sender As Object, e As EventArgs) Handles btnImport.Click
        If Not IO.File.Exists(txtFile.Text) Then
            MsgBox("Choose an Excel file to import.", MsgBoxStyle.Exclamation, Text)
            Return
        End If
        ' A new importer for each click, so Imported and Rejected count only this file.
        Dim importVm As New ExcelImportVm()
        Try
            Cursor = Cursors.WaitCursor
            importVm.Import(txtFile.Text)
        Catch ex As Exception
            ' Returning here skips the host reload and the result line.
            MsgBox("The file could not be imported: " & ex.Message, MsgBoxStyle.Exclamation, Text)
            Return
        Finally
            ' Runs on both the success path and the Return in the Catch, so the wait cursor never
            ' stays on.
            Cursor = Cursors.Default
        End Try
        _vm.GetData()
        lblResult.Text = importVm.Imported & " row(s) imported, " & importVm.Rejected & " row(s) rejected."
        If importVm.Rejected > 0 AndAlso
           MsgBox(importVm.Rejected & " row(s) were rejected. View the import error list now?",
                  CType(MsgBoxStyle.YesNo + MsgBoxStyle.Question, MsgBoxStyle), Text) = MsgBoxResult.Yes Then
            Dim errorList As New PayeesErr(_vm)
            errorList.ShowDialog(Me)
        End If
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub
End Class
