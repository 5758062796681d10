Imports LanraNix.TaxSoftware.ViewModel
Imports Microsoft.Reporting.WinForms

''' <summary>
''' The Reports window: choose a report (summary, master, payer/recipient list, totals), narrow it
''' to a payer, a recipient or a form type where the report allows, and preview it in the report
''' viewer, which can print it. The rows come from ReportsVm.
''' </summary>
Public Class Reports
    Inherits System.Windows.Forms.Form

    Private ReadOnly _vm As ReportsVm

    Friend WithEvents lblReport As Label
    Friend WithEvents cboReports As ComboBox
    Friend WithEvents pnlPayer As Panel
    Friend WithEvents lblPayer As Label
    Friend WithEvents cboPayer As ComboBox
    Friend WithEvents pnlRecipient As Panel
    Friend WithEvents lblRecipient As Label
    Friend WithEvents cboRecipient As ComboBox
    Friend WithEvents pnlTaxForm As Panel
    Friend WithEvents lblTaxForm As Label
    Friend WithEvents cboTaxForms As ComboBox
    Friend WithEvents lblSort As Label
    Friend WithEvents cboSort As ComboBox
    Friend WithEvents cmdPreview As Button
    Friend WithEvents cmdClose As Button

    Friend Sub New(vm As MdiHostVm)
        InitializeComponent()
        LanraNix.Utilities.View.WinForms.Style.ChangeFormColors(Me)
        _vm = New ReportsVm(vm)
        cboReports.Items.AddRange(_vm.ReportNames().ToArray())
        ' The all-payers entry sits at index 0, ahead of the host's payers. Selecting it next
        ' raises cboPayer_SelectedIndexChanged, which fills the recipient list before any report
        ' is chosen.
        cboPayer.Items.Add(ReportsVm.AllPayers)
        cboPayer.Items.AddRange(vm.Filers.ToArray())
        cboPayer.SelectedIndex = 0
        cboSort.Items.AddRange(_vm.SortChoices)
        cboSort.SelectedIndex = 0
        FillTaxForms()
        ' The report is chosen last, once every list is filled and _vm is set, so
        ' cboReports_SelectedValueChanged sets the panels from complete data.
        cboReports.SelectedIndex = 0
    End Sub

    Private Sub InitializeComponent()
        lblReport = New Label With {.Text = "Report:", .Location = New Point(12, 15), .AutoSize = True}
        cboReports = New ComboBox With {.Name = "cboReports", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(110, 12), .Width = 340}
        lblPayer = New Label With {.Text = "Payer:", .Location = New Point(0, 3), .AutoSize = True}
        cboPayer = New ComboBox With {.Name = "cboPayer", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(98, 0), .Width = 340}
        pnlPayer = New Panel With {.Name = "pnlPayer", .Location = New Point(12, 47), .Size = New Size(440, 26)}
        pnlPayer.Controls.AddRange({lblPayer, cboPayer})
        lblRecipient = New Label With {.Text = "Recipient:", .Location = New Point(0, 3), .AutoSize = True}
        cboRecipient = New ComboBox With {.Name = "cboRecipient", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(98, 0), .Width = 340}
        pnlRecipient = New Panel With {.Name = "pnlRecipient", .Location = New Point(12, 80), .Size = New Size(440, 26)}
        pnlRecipient.Controls.AddRange({lblRecipient, cboRecipient})
        lblTaxForm = New Label With {.Text = "Form type:", .Location = New Point(0, 3), .AutoSize = True}
        cboTaxForms = New ComboBox With {.Name = "cboTaxForms", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(98, 0), .Width = 200}
        pnlTaxForm = New Panel With {.Name = "pnlTaxForm", .Location = New Point(12, 113), .Size = New Size(440, 26)}
        pnlTaxForm.Controls.AddRange({lblTaxForm, cboTaxForms})
        lblSort = New Label With {.Text = "Sort by:", .Location = New Point(12, 149), .AutoSize = True}
        cboSort = New ComboBox With {.Name = "cboSort", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(110, 146), .Width = 200}
        cmdPreview = New Button With {.Name = "cmdPreview", .Text = "Preview", .Location = New Point(262, 195), .Size = New Size(90, 28)}
        cmdClose = New Button With {.Name = "cmdClose", .Text = "Close", .Location = New Point(362, 195), .Size = New Size(90, 28), .DialogResult = DialogResult.Cancel}
        Controls.AddRange({lblReport, cboReports, pnlPayer, pnlRecipient, pnlTaxForm, lblSort, cboSort, cmdPreview, cmdClose})
        Name = "Reports"
        Text = "Reports"
        ClientSize = New Size(468, 238)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        AcceptButton = cmdPreview
        CancelButton = cmdClose
    End Sub

    ''' <summary>The form types that forms are stored for, after "all form types".</summary>
    Private Sub FillTaxForms()
        cboTaxForms.Items.Clear()
        cboTaxForms.Items.Add(ReportsVm.AllFormTypes)
        cboTaxForms.Items.AddRange(_vm.FormTypes().ToArray())
        cboTaxForms.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Sets the panels for the chosen report: the master report lists everything; the payer list
    ''' takes a payer (then one of its recipients) and a sort order; the summary a payer and a form
    ''' type; the totals a form type.
    ''' </summary>
    Public Sub cboReports_SelectedValueChanged(sender As Object, e As EventArgs) Handles cboReports.SelectedValueChanged
        ' Returns while the view model is not yet assigned, in case a selection event is raised
        ' during construction.
        If _vm Is Nothing Then Return
        Dim report = cboReports.Text
        Dim isList = _vm.IsPayerList(report)
        Dim isSummary = report = _vm.Host.ReportSummary
        Dim isTotals = report = _vm.Host.ReportTotals
        ' Refills the form types if the list has been emptied, so the form type panel has its
        ' all-types entry again.
        If cboTaxForms.Items.Count = 0 Then FillTaxForms()
        ' Each panel is enabled only for the reports that take its filter. cmdPreview_Click reads
        ' these Enabled flags to decide which filters to pass, so they also shape the query.
        pnlPayer.Enabled = isList OrElse isSummary
        pnlTaxForm.Enabled = isSummary OrElse isTotals
        cboTaxForms.Enabled = pnlTaxForm.Enabled
        cboSort.Enabled = isList
        lblSort.Enabled = isList
        SetRecipientPanel()
        cmdPreview.Enabled = report <> String.Empty
    End Sub

    ' The recipients of the chosen payer; a recipient is chosen for the payer list only.
    Private Sub cboPayer_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboPayer.SelectedIndexChanged
        cboRecipient.Items.Clear()
        cboRecipient.Items.Add(ReportsVm.AllRecipients)
        Dim payer = TryCast(cboPayer.SelectedItem, FilerVm)
        If payer IsNot Nothing Then cboRecipient.Items.AddRange(payer.Recipients.ToArray())
        cboRecipient.SelectedIndex = 0
        SetRecipientPanel()
    End Sub

    Private Sub SetRecipientPanel()
        If _vm Is Nothing Then Return
        ' The recipient filter applies only to the payer list, and only when the chosen payer item
        ' is a FilerVm, whose recipients cboPayer_SelectedIndexChanged loaded into cboRecipient.
        pnlRecipient.Enabled = _vm.IsPayerList(cboReports.Text) AndAlso TypeOf cboPayer.SelectedItem Is FilerVm
        cboRecipient.Enabled = pnlRecipient.Enabled
    End Sub

    ''' <summary>Computes the chosen report and shows it in the report viewer; says so when it has no rows.</summary>
    Private Sub cmdPreview_Click(sender As Object, e As EventArgs) Handles cmdPreview.Click
        Dim report = cboReports.Text
        If report = String.Empty Then
            MsgBox("Choose a report.", MsgBoxStyle.Information, Text)
            Return
        End If
        ' A filter whose panel is disabled is passed as Nothing, so a choice left in a disabled
        ' panel does not narrow the report. Index 0 of the form types is the all-types entry,
        ' which also passes Nothing.
        Dim payer = If(pnlPayer.Enabled, TryCast(cboPayer.SelectedItem, FilerVm), Nothing)
        Dim recipient = If(pnlRecipient.Enabled AndAlso cboRecipient.Enabled, TryCast(cboRecipient.SelectedItem, RecipientVm), Nothing)
        Dim formType = If(pnlTaxForm.Enabled AndAlso cboTaxForms.Enabled AndAlso cboTaxForms.SelectedIndex > 0, cboTaxForms.Text, Nothing)
        Dim rows As DataTable
        ' The cursor is reset separately in the Catch because that branch returns before the reset
        ' after the Try.
        Cursor = Cursors.WaitCursor
        Try
            rows = _vm.Compute(report, payer, recipient, formType, cboSort.Text)
        Catch ex As Exception
            Cursor = Cursors.Default
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Text)
            Return
        End Try
        Cursor = Cursors.Default
        Dim sortedBy = If(_vm.IsPayerList(report), "by " & cboSort.Text, Nothing)
        ' Empty parts are dropped before joining, so there are no stray dashes: for report R,
        ' payer P, no recipient, no form type and a payer list sorted by S, the title is "R - P -
        ' by S".
        Dim title = String.Join(" - ", {report, payer?.EntityName1, recipient?.EntityName1, formType, sortedBy}.Where(Function(s) Not String.IsNullOrEmpty(s)))
        ' With no rows the viewer is not opened, and the message names the report by its title.
        If rows.Rows.Count = 0 Then
            MsgBox(_vm.NoDataMessage(title), MsgBoxStyle.Information, Text)
            Return
        End If
        ' The viewer is a plain modal form built on the spot; Using disposes it once the user
        ' closes it.
        Using viewer As New Form With {.Text = title, .Size = New Size(960, 520), .StartPosition = FormStartPosition.CenterScreen, .ShowInTaskbar = False}
            Dim rv As New ReportViewer With {.Dock = DockStyle.Fill}
            rv.LocalReport.DisplayName = title
            ' Local report datasets are matched by name, so the data source takes the DataTable's
            ' TableName.
            rv.LocalReport.DataSources.Add(New ReportDataSource(rows.TableName, rows))
            viewer.Controls.Add(rv)
            rv.RefreshReport()
            viewer.ShowDialog(Me)
        End Using
    End Sub
End Class
