Namespace Global.LanraNix.TaxSoftware.ViewModel

    ''' <summary>
    ''' The form lists' shared tables. Started for the build of the program's start; the form
    ''' lists issue (DataList, IrsForm1096Uc) completes it (DtFiler and the rest).
    ''' </summary>
    Partial Public Class BaseIrsFormVm
        Inherits BaseVm

        ''' <summary>The tax totals of the open form list (number of forms, withholding, amount).</summary>
        Public Shared DtTax As New DataTable()
    End Class
End Namespace
