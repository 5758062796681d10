Imports LanraNix.TaxSoftware.ViewModel

' The notice shown before the W-2C list opens: what a W-2C corrects, and that a W-3C goes with it.
Public Class CorrectionFormNotice
    Private ReadOnly _mdiHostVm As MdiHostVm

    Public Sub New(ByVal vm As MdiHostVm)
        InitializeComponent()
        _mdiHostVm = vm
    End Sub

    Private Sub CorrectionFormNotice_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LanraNix.Utilities.View.WinForms.Style.ChangeFormColors(Me)
        LanraNix.Utilities.View.WinForms.Style.ChangeControlColors(Me)
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Close()
    End Sub
End Class
