Namespace Global.LanraNix.TaxSoftware.UpdateCheck

    ''' <summary>
    ''' Asks the vendor's update service whether a newer version than the running one exists for a
    ''' product (MdiHostVm.ProductId*). CheckNewVersion sets NewVersionFile: the newest version's
    ''' file name (with its MD5, as MdiHost.GetMd5FromFileName reads it), or empty when the running
    ''' version is the newest. The service's side stands in stubs/UpdateService.
    ''' </summary>
    Partial Public Class UpdateChecker

        Public ReadOnly Property CurrentVersion As String
        Public ReadOnly Property ProductId As Integer
        Public Property NewVersionFile As String = String.Empty

        Public Sub New(currentVersion As String, productId As Integer)
            Me.CurrentVersion = currentVersion
            Me.ProductId = productId
        End Sub
    End Class
End Namespace
