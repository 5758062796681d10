Namespace Global.LanraNix.TaxSoftware.ViewModel
    ''' <summary>A payer (filer) as the tax form screens show it.</summary>
    Partial Public Class FilerVm
        Public Property Id As String
        Public Property TaxId As String
        Public Property EntityName1 As String
        Public Property EntityName2 As String
        Public Property ContactPerson As String
        Public Property Email As String
        Public Property EntityAddress As AddressInfo
        Public Property Phone As PhoneNumberVm
    End Class
End Namespace
