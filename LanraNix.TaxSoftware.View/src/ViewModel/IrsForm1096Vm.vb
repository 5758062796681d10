Imports System.Data.SQLite
Imports System.Globalization

Namespace Global.LanraNix.TaxSoftware.ViewModel

    ''' <summary>
    ''' The Form 1096 summary of a payer: its contact details (kept in the payer's record) and the
    ''' totals of its stored forms of one form type.
    ''' </summary>
    Public Class IrsForm1096Vm
        Inherits BaseIrsFormVm

        Public Property CurrRecipientVm As RecipientVm
        Public Property ContactName As String
        Public Property ContactNum As String
        Public Property ContactEmail As String
        Public Property ContactFaxNum As String
        Public Property TotalAmout As String
        Public Property Federal As String
        ''' <summary>
        ''' The folder of the program that holds the IRS instructions, and the 1096's (Form 1096 is
        ''' explained in the General Instructions for Information Returns).
        ''' </summary>
        Public ReadOnly Property StrFolder As String = "Help\Instructions"
        Public ReadOnly Property F1096Instruction As String = "General Instructions for Information Returns.html"

        Public Sub New(recipientVm As RecipientVm)
            CurrRecipientVm = recipientVm
        End Sub

        ''' <summary>Reads the payer into DtFiler (its Id is also the column filerId).</summary>
        Public Sub RetrievePayerData(ByRef filerId As Integer)
            DtFiler = GetTable("SELECT *, Id AS filerId FROM Filer WHERE Id = @id", New SQLiteParameter("@id", filerId))
        End Sub

        ''' <summary>The English name of a two-letter country code; the code when it is not known.</summary>
        Public Function GetCountry(code As String) As String
            Try
                Return New RegionInfo(code).EnglishName
            Catch ex As ArgumentException
                Return code
            End Try
        End Function

        ''' <summary>
        ''' Fills DtTax with the number of forms, federal income tax withheld and total amount of the
        ''' payer's stored forms of one form type; "1" when there are none.
        ''' </summary>
        Public Function SetTaxData(formType As String, filerId As String, decimals As Integer) As String
            EnsureTaxColumns()
            DtTax.Clear()
            If String.IsNullOrEmpty(formType) Then Return "1"
            Dim federalTax, amount As Decimal
            Dim count = New FormListVm(formType).Totals(filerId, federalTax, amount)
            If count = 0 Then Return "1"
            DtTax.Rows.Add(count, Math.Round(federalTax, decimals), Math.Round(amount, decimals))
            Return "0"
        End Function

        ''' <summary>
        ''' Saves the 1096's contact details into the payer's record. The errors by field; empty
        ''' when it was saved.
        ''' </summary>
        Public Function UpdateTaxData(formType As String) As Dictionary(Of String, String)
            Dim errs As New Dictionary(Of String, String)
            If String.IsNullOrEmpty(formType) Then
                errs("FormType") = "Choose the type of form this 1096 transmits."
                Return errs
            End If
            Try
                Execute("UPDATE Filer SET CompContactName = @name, Phone = @phone, CompContactEmail = @email, Fax = @fax WHERE Id = @id",
                        New SQLiteParameter("@name", If(ContactName, "").Trim()), New SQLiteParameter("@phone", If(ContactNum, "").Trim()),
                        New SQLiteParameter("@email", If(ContactEmail, "").Trim()), New SQLiteParameter("@fax", If(ContactFaxNum, "").Trim()),
                        New SQLiteParameter("@id", CurrRecipientVm.ParentFilerVm.Id))
                CurrRecipientVm.ParentFilerVm.ContactPerson = ContactName
                CurrRecipientVm.ParentFilerVm.Email = ContactEmail
            Catch ex As SQLiteException
                errs("Save") = ex.Message
            End Try
            Return errs
        End Function
    End Class
End Namespace
