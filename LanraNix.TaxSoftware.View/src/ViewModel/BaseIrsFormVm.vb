Namespace Global.LanraNix.TaxSoftware.ViewModel

    ''' <summary>
    ''' The form lists' shared tables: the payer of the open form list (one row of Filer, with
    ''' its Id also as filerId) and the tax totals.
    ''' </summary>
    Public Class BaseIrsFormVm
        Inherits BaseVm

        ''' <summary>The tax totals of the open form list (number of forms, withholding, amount).</summary>
        Public Shared DtTax As New DataTable()
        Public Shared DtFiler As New DataTable()

        ''' <summary>Gives DtTax its columns (number of forms, federal tax withheld, total amount).</summary>
        Protected Shared Sub EnsureTaxColumns()
            If DtTax.Columns.Count > 0 Then Return
            DtTax.Columns.Add("totalForms", GetType(Integer))
            DtTax.Columns.Add("FederalIncomeTaxWithheld", GetType(Decimal))
            DtTax.Columns.Add("TotalAmount", GetType(Decimal))
        End Sub
    End Class
End Namespace
