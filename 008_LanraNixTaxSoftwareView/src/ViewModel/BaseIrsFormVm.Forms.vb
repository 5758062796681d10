Namespace Global.LanraNix.TaxSoftware.ViewModel

    ' The payer of the open form list (one row of Filer, with its Id also as filerId), and the
    ' columns of the tax totals.
    Partial Public Class BaseIrsFormVm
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
