Imports LanraNix.TaxSoftware.ViewModel

' The totals of the checked form type, and the contact boxes' clicks.
Partial Public Class IrsForm1096Uc

    ' The number of forms that the totals on screen count.
    Private mintCount As Integer

    ''' <summary>
    ''' Fills the totals (boxes 3, 4 and 5) from the payer's stored forms of the form type of a
    ''' check box; "1" when there are none, and an empty box name clears them.
    ''' </summary>
    Public Function SetTaxForm(boxName As String, filerId As String, decimals As Integer) As String
        ResetTaxData()
        Dim result = Vm.SetTaxData(FormListVm.FormTypeOfBox(boxName), filerId, decimals)
        mintCount = If(result = "1", 0, CInt(BaseIrsFormVm.DtTax.Rows(0)("totalForms")))
        FillTaxData()
        FormatTaxData()
        Return result
    End Function

    ' Process.Start(document) opens the instructions through ShellOpen, which reaches the system's
    ' opener where Mono's own Process.Start doesn't (as in MdiHost).
    Private Class Process
        Inherits System.Diagnostics.Process

        Public Overloads Shared Function Start(fileName As String) As System.Diagnostics.Process
            ShellOpen.OpenDocument(fileName)
            Return Nothing
        End Function
    End Class

    ' A click in a contact box selects its text, so that typing replaces it.
    Private Sub txtContact_Click(sender As Object, e As EventArgs) Handles txtEmailAddress.Click, txtFaxNum.Click, txtPersonName.Click, txtPhone.Click
        DirectCast(sender, TextBox).SelectAll()
    End Sub
End Class
