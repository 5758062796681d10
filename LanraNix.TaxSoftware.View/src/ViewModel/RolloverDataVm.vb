Namespace Global.LanraNix.TaxSoftware.ViewModel

    ' Rollover: copies payers and recipients from the prior year's database file of this program.
    Public Class RolloverDataVm
        Inherits BaseVm

        Public Property PayersCopied As Integer
        Public Property RecipientsCopied As Integer

        ''' <summary>
        ''' The prior year's database file to offer for import, or "NoAction" when there is none
        ''' (no prior version folder in Setting, no database file there, or payers are already kept).
        ''' </summary>
        Public Function CheckLastYearDataImport() As String
            Dim dt = PayerDb.Query("SELECT PriorVersion_DirectoryName FROM Setting")
            Dim dir = If(dt.Rows.Count > 0, dt.Rows(0)(0).ToString().Trim(), String.Empty)
            If dir = String.Empty Then Return "NoAction"
            Dim currentFile As String
            Using conn = PayerDb.Open()
                currentFile = conn.FileName
            End Using
            Dim file = IO.Path.Combine(dir, IO.Path.GetFileName(currentFile))
            If Not IO.File.Exists(file) OrElse IO.Path.GetFullPath(file) = IO.Path.GetFullPath(currentFile) Then Return "NoAction"
            If CInt(PayerDb.Query("SELECT COUNT(*) FROM Filer").Rows(0)(0)) > 0 Then Return "NoAction"
            Return file
        End Function

        ''' <summary>The payers kept in a prior year's database file.</summary>
        Public Function GetPriorPayers(priorDbFile As String) As List(Of FilerVm)
            Using src = PayerDb.Open(priorDbFile)
                Return PayerDb.QueryOn(src, "SELECT * FROM Filer ORDER BY EntityName1").Rows.Cast(Of DataRow)().
                    Select(Function(r) FilerVm.FromRow(r)).ToList()
            End Using
        End Function

        ''' <summary>
        ''' Copies the payers (all, or only the one whose Id in the prior year's file is given) and
        ''' their recipients from the prior year's database into this one. A payer whose TIN and name
        ''' are already kept here takes the missing recipients only; a recipient with a TIN the payer
        ''' already has is not copied again.
        ''' </summary>
        Public Sub Rollover(priorDbFile As String, Optional priorFilerId As String = Nothing)
            If Not IO.File.Exists(priorDbFile) Then Throw New IO.FileNotFoundException("The prior year's database file was not found.", priorDbFile)
            PayersCopied = 0
            RecipientsCopied = 0
            Dim current = FilerVm.LoadAll()
            For Each prior In GetPriorPayers(priorDbFile).Where(Function(p) priorFilerId Is Nothing OrElse p.Id = priorFilerId)
                Dim priorId = prior.Id
                Dim payer = current.FirstOrDefault(Function(p) PayerDb.Digits(p.TaxId) = PayerDb.Digits(prior.TaxId) AndAlso
                                                               String.Equals(PayerDb.Text(p.EntityName1), PayerDb.Text(prior.EntityName1), StringComparison.OrdinalIgnoreCase))
                If payer Is Nothing Then
                    payer = prior
                    payer.Id = String.Empty
                    payer.Save()
                    current.Add(payer)
                    PayersCopied += 1
                End If
                Dim kept = payer.LoadRecipients().Select(Function(r) PayerDb.Digits(r.TaxId)).ToList()
                Dim priorRecipients As DataTable
                Using src = PayerDb.Open(priorDbFile)
                    priorRecipients = PayerDb.QueryOn(src, "SELECT * FROM Recipient WHERE FilerId = @FilerId", "@FilerId", priorId)
                End Using
                For Each row As DataRow In priorRecipients.Rows
                    Dim recipient = RecipientVm.FromRow(row, payer)
                    If kept.Contains(PayerDb.Digits(recipient.TaxId)) Then Continue For
                    recipient.Id = String.Empty
                    recipient.Save()
                    kept.Add(PayerDb.Digits(recipient.TaxId))
                    RecipientsCopied += 1
                Next
            Next
            BaseVm.BRollover = True
        End Sub
    End Class

End Namespace
