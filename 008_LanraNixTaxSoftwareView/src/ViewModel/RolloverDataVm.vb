Namespace Global.LanraNix.TaxSoftware.ViewModel

    ''' <summary>
    ''' Import of the prior year's payers and recipients (CheckLastYearDataImport, which startup
    ''' calls, and the copy are in RolloverDataVm.Rollover.vb).
    ''' </summary>
    Partial Public Class RolloverDataVm
        Inherits BaseVm
    End Class
End Namespace
