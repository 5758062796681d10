Imports System.Net
Imports LanraNix.TaxSoftware.ViewModel

''' <summary>
''' E-File › Create an E-file Account: creates the preparer's account with the e-file service, or
''' signs in with an account made before. GetLoginin tells the caller what happened: "getLoginin"
''' (created), "getchange" (an existing account is used now); a caller that sets "getexport" gets
''' the payer list exported once the account is there.
''' </summary>
Public Class CreateAcount
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The caller reads this after the dialog closes. A caller that set "getexport" beforehand
    ''' keeps that value, and the export runs instead of the value being replaced.
    ''' </summary>
    Public Property GetLoginin As String = ""

    Private ReadOnly _vm As MdiHostVm
    ''' <summary>
    ''' Caption to TextBox. The captions in the loop below are the keys used throughout, so renaming
    ''' a caption means changing every lookup of it.
    ''' </summary>
    Private ReadOnly _fields As New Dictionary(Of String, TextBox)
    Friend WithEvents chkExisting As CheckBox
    Friend WithEvents btnCreate As Button
    Friend WithEvents btnCancel As Button
    ''' <summary>
    ''' Aliases into _fields for the three boxes that the sign-in and validation code use by name.
    ''' </summary>
    Friend txtUserId, txtPassword, txtConfirm As TextBox

    Public Sub New(vm As MdiHostVm)
        _vm = vm
        ' A fixed 130-pixel label column and a box column that fills the rest. There are 13 rows
        ' of 26 pixels each, which gives 338 and matches the panel height.
        Dim table As New TableLayoutPanel With {.Location = New Point(12, 40), .Size = New Size(400, 338), .ColumnCount = 2}
        table.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 130))
        table.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        For Each caption In {"First name", "Last name", "Company", "Address", "Address 2", "City", "State", "ZIP code", "Phone", "E-mail",
                             "User ID", "Password", "Confirm password"}
            Dim box As New TextBox With {.Dock = DockStyle.Fill}
            table.RowStyles.Add(New RowStyle(SizeType.Absolute, 26))
            ' "Password" matches only the Password caption and "Confirm" only Confirm password, so
            ' exactly those two boxes are masked.
            If caption.StartsWith("Password") OrElse caption.StartsWith("Confirm") Then box.UseSystemPasswordChar = True
            table.Controls.Add(New Label With {.Text = caption, .AutoSize = True, .Anchor = AnchorStyles.Left})
            ' With ColumnCount 2, each label and its box fill one row, label first.
            table.Controls.Add(box)
            _fields(caption) = box
        Next
        txtUserId = _fields("User ID")
        txtPassword = _fields("Password")
        txtConfirm = _fields("Confirm password")
        ' The boxes are prefilled from the stored details; both password boxes start empty.
        Dim details = vm.GetEfileAccountDetails()
        _fields("First name").Text = details.FirstName : _fields("Last name").Text = details.LastName
        _fields("Company").Text = details.Company : _fields("Address").Text = details.Address1
        _fields("Address 2").Text = details.Address2 : _fields("City").Text = details.City
        _fields("State").Text = details.State : _fields("ZIP code").Text = details.ZipCode
        _fields("Phone").Text = details.Phone : _fields("E-mail").Text = details.Email
        txtUserId.Text = details.UserId

        chkExisting = New CheckBox With {.Text = "I have an e-file account: sign in with it", .Location = New Point(12, 10), .Size = New Size(400, 24)}
        btnCreate = New Button With {.Text = "Create Account", .Location = New Point(200, 390), .Size = New Size(110, 28)}
        btnCancel = New Button With {.Text = "Cancel", .Location = New Point(320, 390), .Size = New Size(90, 28), .DialogResult = DialogResult.Cancel}
        Controls.AddRange(New Control() {chkExisting, table, btnCreate, btnCancel})
        AcceptButton = btnCreate
        CancelButton = btnCancel
        ClientSize = New Size(424, 430)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        Text = "Create an E-file Account"
    End Sub

    ''' <summary>An existing account needs only its user ID and password.</summary>
    Private Sub chkExisting_CheckedChanged(sender As Object, e As EventArgs) Handles chkExisting.CheckedChanged
        For Each pair In _fields
            ' When the box is checked, only User ID and Password stay enabled (Confirm password
            ' too is disabled); when it is unchecked, every box is enabled.
            pair.Value.Enabled = Not chkExisting.Checked OrElse pair.Value Is txtUserId OrElse pair.Value Is txtPassword
        Next
        btnCreate.Text = If(chkExisting.Checked, "Sign In", "Create Account")
    End Sub

    Private Sub btnCreate_Click(sender As Object, e As EventArgs) Handles btnCreate.Click
        Try
            Dim result As String
            If chkExisting.Checked Then
                ' A failed sign-in shows the message and keeps the dialog open; GetLoginin and
                ' DialogResult stay unchanged.
                If Not _vm.EfileLogin(txtUserId.Text, txtPassword.Text) Then
                    MsgBox("The user ID or the password is wrong.", MsgBoxStyle.Exclamation, Text)
                    Return
                End If
                result = "getchange"
            Else
                Dim account As New EfileAccountVm With {
                    .FirstName = _fields("First name").Text, .LastName = _fields("Last name").Text, .Company = _fields("Company").Text,
                    .Address1 = _fields("Address").Text, .Address2 = _fields("Address 2").Text, .City = _fields("City").Text,
                    .State = _fields("State").Text, .ZipCode = _fields("ZIP code").Text, .Phone = _fields("Phone").Text,
                    .Email = _fields("E-mail").Text, .UserId = txtUserId.Text}
                ' Validate gets both password texts. If any message comes back, the service is not
                ' called, and all messages are shown at once.
                Dim errors = account.Validate(txtPassword.Text, txtConfirm.Text)
                If errors.Count > 0 Then
                    MsgBox(String.Join(vbCrLf, errors), MsgBoxStyle.Exclamation, Text)
                    Return
                End If
                _vm.CreateEfileAccount(account, txtPassword.Text)
                ' The message uses EfileUserId from the view model after creation, not the text
                ' typed in the box.
                MsgBox("Your e-file account " & _vm.EfileUserId & " was created.", MsgBoxStyle.Information, Text)
                result = "getLoginin"
            End If
            ' With "getexport", the payer table is built and exported and GetLoginin keeps
            ' "getexport", so that caller can't tell creation from sign-in. Otherwise the result
            ' string is stored.
            If GetLoginin = "getexport" Then
                _vm.CreateExportPayerTable()
                MsgBox(_vm.ExportPayerList(), MsgBoxStyle.Information, "Export Payers & Recipients")
            Else
                GetLoginin = result
            End If
            ' Only a successful path sets OK; Cancel leaves the dialog with DialogResult.Cancel.
            DialogResult = DialogResult.OK
            Close()
        Catch ex As EfileException
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Text)
        Catch ex As WebException
            MsgBox("The e-file service can't be reached." & vbCrLf & _vm.InternetConnection(), MsgBoxStyle.Exclamation, Text)
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Close()
    End Sub
End Class
