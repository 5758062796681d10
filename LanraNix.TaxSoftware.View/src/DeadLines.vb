Imports LanraNix.TaxSoftware.ViewModel

''' <summary>Help › Important Filing Deadlines: the filing deadlines of the edition's forms.</summary>
Public Class DeadLines
    Inherits System.Windows.Forms.Form

    Friend WithEvents dgvDeadlines As DataGridView
    Friend WithEvents lblNote As Label
    Friend WithEvents cmdClose As Button

    Public Sub New(vm As MdiHostVm)
        ' AutoGenerateColumns is off, so only the four columns added below appear, whatever other
        ' properties the rows carry. The grid is read-only and rows can't be added or deleted.
        dgvDeadlines = New DataGridView With {
            .Location = New Point(12, 12), .Size = New Size(560, 360), .AutoGenerateColumns = False,
            .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
        ' Each pair is {property name, header}. The property name is used as both DataPropertyName
        ' and Name, so the rows from GetFilingDeadlines need properties with these names to fill
        ' the cells.
        For Each column As String() In {
                New String() {"FormType", "Form"}, New String() {"RecipientCopy", "Recipient Copy"},
                New String() {"PaperFiling", "Paper Filing"}, New String() {"ElectronicFiling", "Electronic Filing"}}
            dgvDeadlines.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = column(0), .HeaderText = column(1), .Name = column(0)})
        Next
        ' The columns exist before the data source is set, so binding fills them instead of making
        ' new ones.
        dgvDeadlines.DataSource = vm.GetFilingDeadlines()
        lblNote = New Label With {
            .Text = "Deadlines for tax year " & BaseVm.SoftwareTaxYear & " returns. A date that falls on a weekend or legal holiday moves to the next business day." & vbCrLf &
                    "Dates marked * or ** have exceptions: see the form's instructions.",
            .Location = New Point(12, 380), .Size = New Size(560, 50)}
        ' Close is also the CancelButton, so Esc and the button both close with
        ' DialogResult.Cancel.
        cmdClose = New Button With {.Text = "Close", .Location = New Point(472, 436), .Size = New Size(100, 28), .DialogResult = DialogResult.Cancel}
        Controls.AddRange(New Control() {dgvDeadlines, lblNote, cmdClose})
        CancelButton = cmdClose
        ClientSize = New Size(584, 476)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        Text = "Important Filing Deadlines"
    End Sub
End Class
