Namespace Global.LanraNix.TaxSoftware.ViewModel

    ''' <summary>
    ''' A recipient of the open form list and its form: ready to file when the form is stored and
    ''' passes its own Validate(); otherwise the reasons.
    ''' </summary>
    Public Class RecipientFormVm
        Public Property Recipient As RecipientVm
        ''' <summary>The form object of the form type's data class; Nothing until one is stored or started.</summary>
        Public Property Form As Object
        Public Property IsReady As Boolean
        Public Property Errors As New List(Of String)

        ''' <summary>Checks the form: ready to file when it is stored and valid.</summary>
        Public Sub Check()
            If Form Is Nothing Then
                IsReady = False
                Errors = New List(Of String) From {"No form has been saved for this recipient."}
                Return
            End If
            Dim errs As List(Of String) = Nothing
            IsReady = FormListVm.CheckForm(Form, errs)
            Errors = errs
        End Sub

        Public Overrides Function ToString() As String
            Return Recipient.EntityName1
        End Function
    End Class

    Partial Public Class FormListVm
        ''' <summary>
        ''' The payer's recipients with their stored forms of this type, each checked (ready to file or
        ''' not, with the errors).
        ''' </summary>
        Public Function RecipientForms(payer As FilerVm) As List(Of RecipientFormVm)
            Dim list As New List(Of RecipientFormVm)
            For Each recipient In payer.LoadRecipients()
                Dim entry As New RecipientFormVm With {.Recipient = recipient}
                If DataClass IsNot Nothing Then entry.Form = LoadForm(payer.Id, recipient.Id)
                entry.Check()
                list.Add(entry)
            Next
            Return list
        End Function
    End Class
End Namespace
