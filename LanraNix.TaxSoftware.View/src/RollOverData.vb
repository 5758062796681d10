Imports LanraNix.TaxSoftware.ViewModel

' Utilities › Import Prior Year Payer & Recipient Data (also offered at startup with txtPath set):
' copies all payers, or one, with their recipients from last year's database file.
Public Class RollOverData
    Private ReadOnly _vm As New RolloverDataVm()

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        If dlgOpen.ShowDialog(Me) = DialogResult.OK Then txtPath.Text = dlgOpen.FileName
    End Sub

    ' The payer list of the chosen file fills as soon as the file is there.
    Private Sub txtPath_TextChanged(sender As Object, e As EventArgs) Handles txtPath.TextChanged
        cboCompany.Items.Clear()
        If Not IO.File.Exists(txtPath.Text) Then Return
        Try
            cboCompany.Items.AddRange(_vm.GetPriorPayers(txtPath.Text).ToArray())
            If cboCompany.Items.Count > 0 Then cboCompany.SelectedIndex = 0
        Catch ex As Exception
            ' Not a database of this program: Import says so.
        End Try
    End Sub

    Private Sub optSingleCompany_CheckedChanged(sender As Object, e As EventArgs) Handles optSingleCompany.CheckedChanged
        cboCompany.Enabled = optSingleCompany.Checked
    End Sub

    Private Sub btnImport_Click(sender As Object, e As EventArgs) Handles btnImport.Click
        If Not IO.File.Exists(txtPath.Text) Then
            MsgBox("Choose last year's database file.", MsgBoxStyle.Exclamation, Text)
            Return
        End If
        Dim payer = TryCast(cboCompany.SelectedItem, FilerVm)
        If optSingleCompany.Checked AndAlso payer Is Nothing Then
            MsgBox("Choose the payer to import.", MsgBoxStyle.Exclamation, Text)
            Return
        End If
        Try
            Cursor = Cursors.WaitCursor
            _vm.Rollover(txtPath.Text, If(optSingleCompany.Checked, payer.Id, Nothing))
        Catch ex As Exception
            MsgBox("The prior year's data could not be imported: " & ex.Message, MsgBoxStyle.Exclamation, Text)
            Return
        Finally
            Cursor = Cursors.Default
        End Try
        MsgBox(_vm.PayersCopied & " payer(s) and " & _vm.RecipientsCopied & " recipient(s) imported.", MsgBoxStyle.Information, Text)
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Close()
    End Sub
End Class
