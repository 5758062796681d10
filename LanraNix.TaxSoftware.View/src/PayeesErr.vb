Imports LanraNix.TaxSoftware.ViewModel

' Payers & Recipients › View Import Error List: the rows the last Excel import rejected, with reasons.
Public Class PayeesErr
    Private ReadOnly _vm As MdiHostVm

    Public Sub New(ByVal vm As MdiHostVm)
        InitializeComponent()
        _vm = vm
    End Sub

    Private Sub PayeesErr_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LoadErrors()
    End Sub

    ''' <summary>
    ''' Rebinds the grid to a fresh load of the stored import errors and sizes the columns to their
    ''' contents. Clear is enabled only when there is a row to clear, and an empty list gets its own
    ''' message.
    ''' </summary>
    Private Sub LoadErrors()
        Dim errors = ImportErrorVm.LoadAll()
        dgvErrors.DataSource = errors
        dgvErrors.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        lblCount.Text = If(errors.Rows.Count = 0, "The last import rejected no rows.", errors.Rows.Count & " row(s) rejected by the last import.")
        btnClear.Enabled = errors.Rows.Count > 0
    End Sub

    Private Sub btnClear_Click(sender As Object, e As EventArgs) Handles btnClear.Click
        ' Clears the stored errors, then reloads so the grid, the count and the Clear button all
        ' show the now empty list.
        ImportErrorVm.Clear()
        LoadErrors()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub
End Class
