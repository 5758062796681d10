Namespace Global.LanraNix.TaxSoftware.ViewModel

    ' PENDING: members of MdiHostVm that the menu handlers of MdiHost use and that later issues
    ' bring (declared here only so that the program builds). Each helper moves its members out of
    ' this file into a file of its own (MdiHostVm is Partial) and does them for real; delete this
    ' file when it is empty.
    Partial Public Class MdiHostVm

        Private Shared Function Pending(issue As String) As NotImplementedException
            Return New NotImplementedException("This comes with the issue """ & issue & """.")
        End Function

        ' Issue 10: Reports.
        Public ReadOnly Property ReportSummary As String
            Get
                Throw Pending("Reports")
            End Get
        End Property
        Public ReadOnly Property ReportMaster As String
            Get
                Throw Pending("Reports")
            End Get
        End Property
        Public ReadOnly Property ReportPayerList As String
            Get
                Throw Pending("Reports")
            End Get
        End Property
        Public ReadOnly Property ReportTotals As String
            Get
                Throw Pending("Reports")
            End Get
        End Property
        Public ReadOnly Property AcaReportTitle As String
            Get
                Throw Pending("Reports")
            End Get
        End Property
        Public ReadOnly Property AcaReportCompanyList As String
            Get
                Throw Pending("Reports")
            End Get
        End Property

        ' Issue 11: E-file.
        Public ReadOnly Property EfileInfoPath As String
            Get
                Throw Pending("E-file")
            End Get
        End Property
        Public ReadOnly Property LoginToExport As String
            Get
                Throw Pending("E-file")
            End Get
        End Property
        Public Function RetrieveEfileAccount() As String
            Throw Pending("E-file")
        End Function
        Public Function InternetConnection() As String
            Throw Pending("E-file")
        End Function
        Public Sub CreateExportPayerTable()
            Throw Pending("E-file")
        End Sub
    End Class
End Namespace
