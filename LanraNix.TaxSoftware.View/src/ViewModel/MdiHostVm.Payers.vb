Namespace Global.LanraNix.TaxSoftware.ViewModel

    ' The payers (and, after GetData, their recipients) that the main window's jobs work on.
    Partial Public Class MdiHostVm
        Public Property Filers As New List(Of FilerVm)

        ' The rollover window's choices in the ACA edition, where payers are employers.
        Public ReadOnly Property AcaRollDataAllCompanies As String = "All companies and their employees"
        Public ReadOnly Property AcaRollDataSingleCompany As String = "One company and its employees"

        ''' <summary>Reloads the payers from the database into Filers; returns how many there are.</summary>
        Public Function GetFilers() As Integer
            Filers = FilerVm.LoadAll()
            BaseVm.BRollover = False
            Return Filers.Count
        End Function

        ''' <summary>Reloads the payers and each payer's recipients.</summary>
        Public Sub GetData()
            GetFilers()
            For Each payer In Filers
                payer.LoadRecipients()
            Next
        End Sub
    End Class

End Namespace
