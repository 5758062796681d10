Imports System.ComponentModel
Imports System.Net
Imports LanraNix.TaxSoftware.ViewModel

''' <summary>
''' Signs in to the e-file account, then does the job of its mode: "ElectronicFiling" submits the
''' payer's ready-to-file forms, "EfileProgress" lists the forms submitted and not yet accepted,
''' "EfiledStatus" lists every submitted form with its status, "EfileSite" and "EfileSettings" open
''' the service's dashboard and settings pages in the browser, "ExportPayerList" sends the payers
''' and recipients to the service.
''' </summary>
Public Class LoginIn
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' _vm does every sign-in and e-file call this dialog makes, and it also supplies the user ID
    ''' shown at start.
    ''' </summary>
    Private ReadOnly _vm As MdiHostVm
    Private ReadOnly _host As MdiHost
    ''' <summary>
    ''' _mode holds one of the literal mode names the host passes in. It picks the window title,
    ''' which work-panel controls are visible, and what DoModeJob does after sign-in. A name that
    ''' matches no Case gets the generic title and, after sign-in, the full status list, because
    ''' ShowWork treats every mode other than ElectronicFiling and EfileProgress that way.
    ''' </summary>
    Private ReadOnly _mode As String

    ''' <summary>
    ''' lblLogin is Friend so the host can replace its text before showing the dialog, as the export
    ''' menu does.
    ''' </summary>
    Friend lblLogin As Label
    Friend txtUserId, txtPassword As TextBox
    Friend WithEvents btnLogin As Button
    Friend WithEvents btnCancel As Button
    Friend pnlLogin, pnlWork As Panel
    Friend WithEvents cboPayer As ComboBox
    Friend lvForms As ListView
    Friend WithEvents btnEfile As Button
    Friend WithEvents btnClose As Button

    Friend Sub New(vm As MdiHostVm, host As MdiHost, mode As String)
        _vm = vm
        _host = host
        _mode = mode
        lblLogin = New Label With {.Text = "Sign in to your e-file account.", .Location = New Point(12, 10), .Size = New Size(360, 36)}
        ' The user ID is filled in from the stored account details. When it is not empty, focus
        ' starts on the password box.
        txtUserId = New TextBox With {.Location = New Point(110, 52), .Size = New Size(250, 22), .Text = vm.GetEfileAccountDetails().UserId}
        txtPassword = New TextBox With {.Location = New Point(110, 82), .Size = New Size(250, 22), .UseSystemPasswordChar = True}
        btnLogin = New Button With {.Text = "Sign In", .Location = New Point(170, 116), .Size = New Size(90, 28)}
        btnCancel = New Button With {.Text = "Cancel", .Location = New Point(270, 116), .Size = New Size(90, 28), .DialogResult = DialogResult.Cancel}
        pnlLogin = New Panel With {.Dock = DockStyle.Fill}
        pnlLogin.Controls.AddRange(New Control() {
            lblLogin, New Label With {.Text = "User ID", .Location = New Point(12, 55), .AutoSize = True}, txtUserId,
            New Label With {.Text = "Password", .Location = New Point(12, 85), .AutoSize = True}, txtPassword, btnLogin, btnCancel})

        ' The payer list, the row check boxes and the e-file button are shown only in
        ' ElectronicFiling mode. Every other mode shows a plain list.
        cboPayer = New ComboBox With {.Location = New Point(12, 10), .Size = New Size(400, 24), .DropDownStyle = ComboBoxStyle.DropDownList,
                                      .Visible = mode = "ElectronicFiling"}
        lvForms = New ListView With {.Location = New Point(12, 42), .Size = New Size(660, 300), .View = System.Windows.Forms.View.Details, .FullRowSelect = True,
                                     .CheckBoxes = mode = "ElectronicFiling"}
        btnEfile = New Button With {.Text = "E-file Checked Forms", .Location = New Point(12, 352), .Size = New Size(160, 28),
                                    .Visible = mode = "ElectronicFiling"}
        btnClose = New Button With {.Text = "Close", .Location = New Point(582, 352), .Size = New Size(90, 28)}
        pnlWork = New Panel With {.Dock = DockStyle.Fill, .Visible = False}
        pnlWork.Controls.AddRange(New Control() {cboPayer, lvForms, btnEfile, btnClose})

        ' Both panels fill the form. pnlWork starts hidden, so only the sign-in panel is seen
        ' until ShowWork swaps them.
        Controls.AddRange(New Control() {pnlWork, pnlLogin})
        ' While signing in, Enter runs btnLogin and Esc cancels. ShowWork later changes both.
        AcceptButton = btnLogin
        CancelButton = btnCancel
        If txtUserId.Text <> "" Then ActiveControl = txtPassword
        ' This size fits the sign-in panel only. ShowWork enlarges the form to 684x392 for the
        ' list.
        ClientSize = New Size(380, 156)
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        FormBorderStyle = FormBorderStyle.FixedDialog
        Select Case mode
            Case "ElectronicFiling" : Text = "E-file My Forms"
            Case "EfileProgress" : Text = "Forms in Progress"
            Case "EfiledStatus" : Text = "Status of E-filed Forms"
            Case "EfileSite" : Text = "E-file Dashboard"
            Case "EfileSettings" : Text = "E-file Account Settings"
            Case "ExportPayerList" : Text = "Export Payers & Recipients"
            Case Else : Text = "E-file Sign In"
        End Select
    End Sub

    ''' <summary>
    ''' One handler serves Cancel on the sign-in panel and Close on the work panel.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click, btnClose.Click
        Close()
    End Sub

    Private Sub btnLogin_Click(sender As Object, e As EventArgs) Handles btnLogin.Click
        Try
            ' On a rejected sign-in, the password is cleared and focused and the user ID is kept,
            ' so the dialog stays open for another try. EfileException and WebException raised
            ' here or in DoModeJob are shown as messages; other exceptions are not caught.
            If Not _vm.EfileLogin(txtUserId.Text, txtPassword.Text) Then
                MsgBox("The user ID or the password is wrong.", MsgBoxStyle.Exclamation, Text)
                txtPassword.Clear()
                txtPassword.Focus()
                Return
            End If
            DoModeJob()
        Catch ex As EfileException
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Text)
        Catch ex As WebException
            MsgBox("The e-file service can't be reached." & vbCrLf & _vm.InternetConnection(), MsgBoxStyle.Exclamation, Text)
        End Try
    End Sub

    ''' <summary>What the mode does once signed in.</summary>
    Private Sub DoModeJob()
        Select Case _mode
            Case "EfileSite", "EfileSettings"
                ' The mode maps to the page key "site" or "settings". The dialog closes after the
                ' attempt even when no browser opens, once the message has been shown.
                Dim address = _vm.EfilePageAddress(If(_mode = "EfileSite", "site", "settings"))
                Try
                    ShellOpen.OpenDocument(address)
                Catch ex As Win32Exception
                    MsgBox("No browser could open " & address & "." & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, Text)
                End Try
                Close()
            Case "ExportPayerList"
                ' The export table is built first, then the text returned by ExportPayerList is
                ' shown and the dialog closes.
                _vm.CreateExportPayerTable()
                MsgBox(_vm.ExportPayerList(), MsgBoxStyle.Information, Text)
                Close()
            Case Else
                ShowWork()
        End Select
    End Sub

    Private Sub ShowWork()
        pnlLogin.Visible = False
        pnlWork.Visible = True
        ' AcceptButton is cleared so Enter no longer runs sign-in again. Esc now triggers Close.
        AcceptButton = Nothing
        CancelButton = btnClose
        ClientSize = New Size(684, 392)
        CenterToScreen()
        If _mode = "ElectronicFiling" Then
            lvForms.Columns.Add("Form", 80) : lvForms.Columns.Add("Recipient", 260) : lvForms.Columns.Add("Record", 80)
            ' Setting SelectedIndex to 0 raises cboPayer_SelectedIndexChanged, which fills the
            ' list. With no payers, the list stays empty, and clicking the e-file button only
            ' brings up the "check the forms" message.
            cboPayer.Items.AddRange(FilerVm.LoadAll().ToArray())
            If cboPayer.Items.Count = 0 Then
                MsgBox("There are no payers yet. Add them from Payers & Recipients.", MsgBoxStyle.Information, Text)
            Else
                cboPayer.SelectedIndex = 0
            End If
        Else
            lvForms.Columns.Add("#", 40) : lvForms.Columns.Add("Form", 80) : lvForms.Columns.Add("Payer", 130)
            lvForms.Columns.Add("Recipient", 130) : lvForms.Columns.Add("Status", 140) : lvForms.Columns.Add("Submitted (UTC)", 130)
            ' Each status row joins status and reason: status S with reason R shows "S: R", and an
            ' empty reason shows S alone.
            Dim list = If(_mode = "EfileProgress", _vm.GetEfileProgress(), _vm.GetEfileStatuses())
            For Each s In list
                lvForms.Items.Add(New ListViewItem({s.SubmissionId, s.FormType, s.PayerName, s.RecipientName,
                                                    s.Status & If(s.Reason = "", "", ": " & s.Reason), s.Submitted}))
            Next
            If list.Count = 0 Then
                MsgBox(If(_mode = "EfileProgress", "No submitted form is waiting for its outcome.", "No forms have been e-filed yet."),
                       MsgBoxStyle.Information, Text)
            End If
        End If
    End Sub

    ''' <summary>The selected payer's forms that are ready to file and not e-filed yet, all checked.</summary>
    Private Sub cboPayer_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboPayer.SelectedIndexChanged
        ' The rows are cleared first, so each payer change replaces them. Each row's Tag keeps its
        ' EfileFormVm for btnEfile_Click. If reading fails partway, rows added before the error
        ' stay, and the button is enabled only if at least one row was added.
        lvForms.Items.Clear()
        Dim payer = TryCast(cboPayer.SelectedItem, FilerVm)
        If payer Is Nothing Then Return
        Try
            For Each f In _vm.ReadyToFileForms(payer)
                lvForms.Items.Add(New ListViewItem({f.FormType, f.Recipient.EntityName1, f.RecordId}) With {.Tag = f, .Checked = True})
            Next
        Catch ex As Exception
            MsgBox("The forms could not be read: " & ex.Message, MsgBoxStyle.Exclamation, Text)
        End Try
        btnEfile.Enabled = lvForms.Items.Count > 0
    End Sub

    Private Sub btnEfile_Click(sender As Object, e As EventArgs) Handles btnEfile.Click
        ' Only checked rows are sent. The cast relies on every row's Tag being an EfileFormVm,
        ' which holds because rows in this mode come only from cboPayer_SelectedIndexChanged.
        Dim forms = lvForms.CheckedItems.Cast(Of ListViewItem).Select(Function(i) CType(i.Tag, EfileFormVm)).ToList()
        If forms.Count = 0 Then
            MsgBox("Check the forms to e-file.", MsgBoxStyle.Information, Text)
            Return
        End If
        Dim lines As New List(Of String)
        ' Each form is submitted on its own. An EfileException becomes that form's line, and the
        ' loop goes on to the next form. Any other exception ends the loop and leaves this
        ' handler.
        For Each f In forms
            Try
                Dim s = _vm.SubmitForm(f)
                lines.Add(f.FormType & " " & f.Recipient.EntityName1 & ": " & s.Status & If(s.Reason = "", "", " (" & s.Reason & ")"))
            Catch ex As EfileException
                lines.Add(f.FormType & " " & f.Recipient.EntityName1 & ": " & ex.Message)
            End Try
        Next
        MsgBox(String.Join(vbCrLf, lines), MsgBoxStyle.Information, Text)
        ' Calling the selection handler directly reloads the current payer's rows from the view
        ' model after the submissions.
        cboPayer_SelectedIndexChanged(cboPayer, EventArgs.Empty)
    End Sub
End Class
