Imports System.Text.RegularExpressions

Namespace Global.LanraNix.TaxSoftware.ViewModel

    ''' <summary>The checks of a Form 1096's contact details before it is saved.</summary>
    Public Class Validator1096
        ''' <summary>The errors by field (empty when the 1096 can be saved).</summary>
        Public Function ValidForm(vm As IrsForm1096Vm) As Dictionary(Of String, String)
            ' Keyed by the view model's property name, so each message can be shown beside its own
            ' field; an empty dictionary means the 1096 passes.
            Dim errs As New Dictionary(Of String, String)
            If String.IsNullOrWhiteSpace(vm.ContactName) Then errs("ContactName") = "Name of person to contact is required."
            ' A blank phone gets only the required message; the format check runs only on a
            ' non-blank value, so a field never gets both messages.
            If String.IsNullOrWhiteSpace(vm.ContactNum) Then
                errs("ContactNum") = "Telephone number is required."
            ElseIf Not IsPhone(vm.ContactNum) Then
                errs("ContactNum") = "Please enter a valid phone number."
            End If
            If Not String.IsNullOrWhiteSpace(vm.ContactFaxNum) AndAlso Not IsPhone(vm.ContactFaxNum) Then errs("ContactFaxNum") = "Please enter a valid fax number."
            If Not String.IsNullOrWhiteSpace(vm.ContactEmail) AndAlso Not Regex.IsMatch(vm.ContactEmail.Trim(), "^[^@\s]+@[a-zA-Z0-9-]+\.[a-zA-Z0-9-.]+$") Then errs("ContactEmail") = "Please enter a valid email."
            Return errs
        End Function

        ' Ten digits, as (555) 123-4567, 555-123-4567 or 5551234567.
        Private Shared Function IsPhone(value As String) As Boolean
            ' "555.123.4567" fails because only hyphens and spaces may separate the groups, and
            ' "1-555-123-4567" fails because it has eleven digits.
            Return Regex.IsMatch(value.Trim(), "^\(?\d{3}\)?[- ]*\d{3}[- ]*\d{4}$")
        End Function
    End Class
End Namespace
