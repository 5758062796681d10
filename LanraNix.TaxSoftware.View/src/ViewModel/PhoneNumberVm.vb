Namespace Global.LanraNix.TaxSoftware.ViewModel
    ''' <summary>A contact telephone number.</summary>
    Partial Public Class PhoneNumberVm
        Public Property Number As String
    End Class
End Namespace
