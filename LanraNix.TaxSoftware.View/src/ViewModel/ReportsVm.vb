Imports System.Data.SQLite
Imports LanraNix.TaxSoftware.Enums

Namespace Global.LanraNix.TaxSoftware.ViewModel

    ' The names of the Reports window's reports (the Reports menu opens it with one chosen).
    Partial Public Class MdiHostVm
        Public ReadOnly Property ReportSummary As String = "Summary Report"
        Public ReadOnly Property ReportMaster As String = "Master Database Report"
        Public ReadOnly Property ReportPayerList As String = "Payer/Recipient Report"
        Public ReadOnly Property ReportTotals As String = "Totals Report"
        Public ReadOnly Property AcaReportTitle As String = "Company/Employee Reports"
        Public ReadOnly Property AcaReportCompanyList As String = "Company/Employee Report"
    End Class

    ''' <summary>
    ''' The rows of the Reports window's reports, from the payers and recipients that
    ''' MdiHostVm.GetData loaded and from the stored forms (their totals as the Form 1096 counts them).
    ''' </summary>
    Public Class ReportsVm
        Inherits BaseVm

        Public Const AllPayers As String = "(All payers)"
        Public Const AllRecipients As String = "(All recipients)"
        Public Const AllFormTypes As String = "(All form types)"
        Public Const TotalRow As String = "All form types"

        Public ReadOnly Property Host As MdiHostVm
        Public ReadOnly Property SortChoices As String() = {"Name", "TIN", "City", "ZIP code"}

        Private ReadOnly _formLists As New Dictionary(Of String, FormListVm)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(host As MdiHostVm)
            Me.Host = host
        End Sub

        ''' <summary>The reports of the edition (the ACA edition lists companies and employees, and has no totals).</summary>
        Public Function ReportNames() As List(Of String)
            If Host.SoftwareVersion = ApplicationPermissionEnum.ACA Then
                Return New List(Of String) From {Host.ReportSummary, Host.ReportMaster, Host.AcaReportCompanyList}
            End If
            Return New List(Of String) From {Host.ReportSummary, Host.ReportMaster, Host.ReportPayerList, Host.ReportTotals}
        End Function

        Public Function IsPayerList(report As String) As Boolean
            Return report = Host.ReportPayerList OrElse report = Host.AcaReportCompanyList
        End Function

        ''' <summary>The form types whose forms the program stores (they have a data class), in order.</summary>
        Public Function FormTypes() As List(Of String)
            Return FormListVm.DataClasses().Keys.OrderBy(Function(f) f).ToList()
        End Function

        ''' <summary>What the window says when a report (its title, with the choices made) has no rows.</summary>
        Public Function NoDataMessage(title As String) As String
            Return "There is no data for the " & title & "."
        End Function

        ''' <summary>The rows of a report; payer, recipient and form type Nothing for all of them.</summary>
        Public Function Compute(report As String, payer As FilerVm, recipient As RecipientVm, formType As String, sortBy As String) As DataTable
            If report = Host.ReportMaster Then Return Master()
            If IsPayerList(report) Then Return PayerList(payer, recipient, sortBy)
            If report = Host.ReportSummary Then Return Summary(payer, formType)
            If report = Host.ReportTotals Then Return Totals(formType)
            Throw New ArgumentException("Choose a report.")
        End Function

        Private Shared Function Address(a As AddressInfo) As String
            If a Is Nothing Then Return String.Empty
            Dim lines = {a.AddressLine1, a.AddressLine2, a.City, (a.StateOrProvince & " " & a.PostalCode).Trim()}
            Return String.Join(", ", lines.Where(Function(s) Not String.IsNullOrWhiteSpace(s)).Select(Function(s) s.Trim()))
        End Function

        ''' <summary>Every payer with each of its recipients (a payer without recipients on a row of its own).</summary>
        Public Function Master() As DataTable
            Dim dt As New DataTable("Master")
            For Each name In {"Payer", "Payer TIN", "Payer address", "Payer phone", "Recipient", "Recipient TIN", "Recipient address", "Account number"}
                dt.Columns.Add(name, GetType(String))
            Next
            For Each payer In Host.Filers
                Dim payerCells As Object() = {payer.EntityName1, payer.TaxId, Address(payer.EntityAddress), payer.Phone?.Number}
                If payer.Recipients.Count = 0 Then dt.Rows.Add(payerCells.Concat({"", "", "", ""}).ToArray())
                For Each r In payer.Recipients
                    dt.Rows.Add(payerCells.Concat({r.EntityName1, r.TaxId, Address(r.EntityAddress), r.AccountNumber}).ToArray())
                Next
            Next
            Return dt
        End Function

        Private Function SortKey(sortBy As String, name As String, tin As String, address As AddressInfo) As String
            Select Case sortBy
                Case SortChoices(1) : Return If(tin, "")
                Case SortChoices(2) : Return If(address?.City, "")
                Case SortChoices(3) : Return If(address?.PostalCode, "")
                Case Else : Return If(name, "")
            End Select
        End Function

        ''' <summary>
        ''' The payers (or one) and their recipients (or one), the payers sorted by the chosen key
        ''' and each payer's recipients by the same key.
        ''' </summary>
        Public Function PayerList(payer As FilerVm, recipient As RecipientVm, sortBy As String) As DataTable
            Dim dt As New DataTable("PayerList")
            For Each name In {"Payer", "Payer TIN", "Payer city", "Payer ZIP code", "Recipient", "Recipient TIN", "Recipient city", "Recipient ZIP code"}
                dt.Columns.Add(name, GetType(String))
            Next
            Dim payers = Host.Filers.Where(Function(p) payer Is Nothing OrElse p.Id = payer.Id).
                OrderBy(Function(p) SortKey(sortBy, p.EntityName1, p.TaxId, p.EntityAddress), StringComparer.OrdinalIgnoreCase)
            For Each p In payers
                Dim payerCells As Object() = {p.EntityName1, p.TaxId, p.EntityAddress?.City, p.EntityAddress?.PostalCode}
                Dim recipients = p.Recipients.Where(Function(r) recipient Is Nothing OrElse r.Id = recipient.Id).
                    OrderBy(Function(r) SortKey(sortBy, r.EntityName1, r.TaxId, r.EntityAddress), StringComparer.OrdinalIgnoreCase).ToList()
                If recipients.Count = 0 AndAlso recipient Is Nothing Then dt.Rows.Add(payerCells.Concat({"", "", "", ""}).ToArray())
                For Each r In recipients
                    dt.Rows.Add(payerCells.Concat({r.EntityName1, r.TaxId, r.EntityAddress?.City, r.EntityAddress?.PostalCode}).ToArray())
                Next
            Next
            Return dt
        End Function

        Private Function FormList(formType As String) As FormListVm
            If Not _formLists.ContainsKey(formType) Then _formLists(formType) = New FormListVm(formType)
            Return _formLists(formType)
        End Function

        ''' <summary>
        ''' Per payer (or one) and form type (or one) that has stored forms: the number of forms, the
        ''' federal income tax withheld and the total of the other amounts, as the Form 1096 totals them.
        ''' </summary>
        Private Function FormTotals(payer As FilerVm, formType As String) As List(Of (Payer As FilerVm, FormType As String, Count As Integer, Federal As Decimal, Amount As Decimal))
            Dim list As New List(Of (Payer As FilerVm, FormType As String, Count As Integer, Federal As Decimal, Amount As Decimal))
            Dim known = FormTypes()
            For Each p In Host.Filers.Where(Function(f) payer Is Nothing OrElse f.Id = payer.Id)
                Dim stored = GetTable("SELECT DISTINCT FormType FROM FormRecord WHERE FilerId = @filerId", New SQLiteParameter("@filerId", p.Id)).
                    Rows.Cast(Of DataRow)().Select(Function(r) r("FormType").ToString()).ToList()
                For Each ft In known.Where(Function(k) stored.Contains(k, StringComparer.OrdinalIgnoreCase) AndAlso
                                               (String.IsNullOrEmpty(formType) OrElse String.Equals(k, formType, StringComparison.OrdinalIgnoreCase)))
                    Dim federal, amount As Decimal
                    Dim count = FormList(ft).Totals(p.Id, federal, amount)
                    If count > 0 Then list.Add((p, ft, count, federal, amount))
                Next
            Next
            Return list
        End Function

        ''' <summary>The payers' totals by form type (FormTotals), a row each.</summary>
        Public Function Summary(payer As FilerVm, formType As String) As DataTable
            Dim dt As New DataTable("Summary")
            dt.Columns.Add("Payer", GetType(String))
            dt.Columns.Add("Payer TIN", GetType(String))
            dt.Columns.Add("Form type", GetType(String))
            dt.Columns.Add("Number of forms", GetType(Integer))
            dt.Columns.Add("Federal tax withheld", GetType(Decimal))
            dt.Columns.Add("Total amount", GetType(Decimal))
            For Each t In FormTotals(payer, formType)
                dt.Rows.Add(t.Payer.EntityName1, t.Payer.TaxId, t.FormType, t.Count, t.Federal, t.Amount)
            Next
            Return dt
        End Function

        ''' <summary>
        ''' Per form type (or one), over all payers: the number of payers and of forms and the
        ''' amounts; then a row of all form types together when there are more than one.
        ''' </summary>
        Public Function Totals(formType As String) As DataTable
            Dim dt As New DataTable("Totals")
            dt.Columns.Add("Form type", GetType(String))
            dt.Columns.Add("Number of payers", GetType(Integer))
            dt.Columns.Add("Number of forms", GetType(Integer))
            dt.Columns.Add("Federal tax withheld", GetType(Decimal))
            dt.Columns.Add("Total amount", GetType(Decimal))
            Dim all = FormTotals(Nothing, formType)
            For Each g In all.GroupBy(Function(t) t.FormType).OrderBy(Function(x) x.Key)
                dt.Rows.Add(g.Key, g.Count(), g.Sum(Function(t) t.Count), g.Sum(Function(t) t.Federal), g.Sum(Function(t) t.Amount))
            Next
            If dt.Rows.Count > 1 Then
                dt.Rows.Add(TotalRow, all.Select(Function(t) t.Payer).Distinct().Count(), all.Sum(Function(t) t.Count),
                            all.Sum(Function(t) t.Federal), all.Sum(Function(t) t.Amount))
            End If
            Return dt
        End Function
    End Class
End Namespace
