Namespace Global.LanraNix.TaxSoftware.ViewModel
    ''' <summary>A recipient of a tax form and the payer it belongs to.</summary>
    Partial Public Class RecipientVm
        Public Property Id As String
        Public Property ParentFilerVm As FilerVm
    End Class
End Namespace
