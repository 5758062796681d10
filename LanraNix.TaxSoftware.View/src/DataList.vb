Imports LanraNix.TaxSoftware.Enums
Imports LanraNix.TaxSoftware.ViewModel
Imports LanraNix.Utilities
Imports LanraNix.Utilities.View.WinForms

' The list window of one form type (Tax Forms menu): a payer, its recipients split into forms not
' ready and ready to file, and the selected recipient's form, edited box by box and checked with
' the form's own Validate(). Form 1096 shows the 1096 summary panel instead.
Public Class DataList
    Private ReadOnly _mdiHostVm As MdiHostVm
    Private ReadOnly _formType As IrsFormType
    Private ReadOnly _vm As FormListVm
    Private ReadOnly _uc1096 As IrsForm1096Uc
    Private _payer As FilerVm
    Private _entries As New List(Of RecipientFormVm)
    Private _current As RecipientFormVm
    ' True while the form on screen has changes that are not saved.
    Private _changed As Boolean
    ' True while the lists are being refilled, so their selection events are ignored.
    Private _filling As Boolean

    Public Sub New(ByVal vm As MdiHostVm, ByVal formType As IrsFormType)
        InitializeComponent()
        _mdiHostVm = vm
        _formType = formType
        _vm = New FormListVm(EnumUtil.GetEnumDescription(formType))
        Text = "Form " & _vm.FormType & " - " & Text
        If formType = IrsFormType.Form1096 Then
            _uc1096 = New IrsForm1096Uc With {.Location = New Point(0, 0), .CurrentMdiHostVm = vm}
            pnlForm.Controls.Clear()
            pnlForm.Controls.Add(_uc1096)
            gbxRecipients.Visible = False
            lblShow.Visible = False
            cbGetEfile.Visible = False
            ' The panel takes the room of the recipient lists' column.
            Dim shift = 70
            cbCompany.Width -= shift
            btnSave.Width -= shift \ 2
            btnClose.Width -= shift \ 2
            btnClose.Left -= shift \ 2
            pnlForm.Left -= shift
            pnlForm.Width += shift
        End If
        cbGetEfile.SelectedIndex = 0
    End Sub

    Private Sub DataList_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Style.ChangeFormColors(Me)
        Style.ChangeControlColors(Me)
        If _uc1096 IsNot Nothing Then _uc1096.ResetWithoutRecipient()
        If _vm.DataClass Is Nothing AndAlso _uc1096 Is Nothing Then
            pgForm.Visible = False
            txtErrors.Text = "Form " & _vm.FormType & " is not filled in here; the list shows the payer's recipients."
        End If
        cbCompany.Items.AddRange(FilerVm.LoadAll().ToArray())
        If cbCompany.Items.Count > 0 Then cbCompany.SelectedIndex = 0
    End Sub

    Private Sub cbCompany_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbCompany.SelectedIndexChanged
        If _filling Then Return
        If Not AskToSave() Then
            _filling = True
            cbCompany.SelectedItem = _payer
            _filling = False
            Return
        End If
        _payer = TryCast(cbCompany.SelectedItem, FilerVm)
        If _payer Is Nothing Then Return
        Try
            Cursor = Cursors.WaitCursor
            If _uc1096 IsNot Nothing Then
                _uc1096.SetViewModel(CInt(_payer.Id))
            Else
                _entries = _vm.RecipientForms(_payer)
                ShowForm(Nothing)
                FillLists()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Text)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ' Fills the two lists from the entries, as cbGetEfile chooses, keeping the selected recipient.
    Private Sub FillLists()
        _filling = True
        lstNotReady.Items.Clear()
        lstReady.Items.Clear()
        For Each entry In _entries
            If entry.IsReady Then
                If cbGetEfile.SelectedIndex <> 1 Then lstReady.Items.Add(entry)
            ElseIf cbGetEfile.SelectedIndex <> 2 Then
                lstNotReady.Items.Add(entry)
            End If
        Next
        If _current IsNot Nothing Then
            If lstReady.Items.Contains(_current) Then lstReady.SelectedItem = _current
            If lstNotReady.Items.Contains(_current) Then lstNotReady.SelectedItem = _current
        End If
        _filling = False
    End Sub

    Private Sub cbGetEfile_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbGetEfile.SelectedIndexChanged
        If _uc1096 Is Nothing Then FillLists()
    End Sub

    Private Sub lstRecipients_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstNotReady.SelectedIndexChanged, lstReady.SelectedIndexChanged
        If _filling Then Return
        Dim entry = TryCast(DirectCast(sender, ListBox).SelectedItem, RecipientFormVm)
        If entry Is Nothing OrElse entry Is _current Then Return
        If Not AskToSave() Then
            FillLists()
            Return
        End If
        ' Only one recipient is selected across both lists.
        _filling = True
        If sender Is lstReady Then lstNotReady.ClearSelected() Else lstReady.ClearSelected()
        _filling = False
        ShowForm(entry)
    End Sub

    ' Shows a recipient's form in the grid (a new one filled from the payer and recipient when none
    ' is stored) with its errors.
    Private Sub ShowForm(entry As RecipientFormVm)
        _current = entry
        _changed = False
        If entry Is Nothing OrElse _vm.DataClass Is Nothing Then
            pgForm.SelectedObject = Nothing
            btnSave.Enabled = False
            Return
        End If
        If entry.Form Is Nothing Then entry.Form = _vm.NewForm(_payer, entry.Recipient)
        pgForm.SelectedObject = entry.Form
        btnSave.Enabled = True
        ShowErrors()
    End Sub

    Private Sub ShowErrors()
        Dim errors As List(Of String) = Nothing
        If FormListVm.CheckForm(_current.Form, errors) Then
            txtErrors.ForeColor = Color.DarkGreen
            txtErrors.Text = "This form is ready to file."
        Else
            txtErrors.ForeColor = Color.DarkRed
            txtErrors.Text = "This form is not ready to file:" & vbCrLf & String.Join(vbCrLf, errors)
        End If
    End Sub

    Private Sub pgForm_PropertyValueChanged(s As Object, e As PropertyValueChangedEventArgs) Handles pgForm.PropertyValueChanged
        _changed = True
        ShowErrors()
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        If _uc1096 IsNot Nothing Then
            Save1096()
        Else
            SaveForm()
        End If
    End Sub

    Private Function Save1096() As Boolean
        Dim errs = _uc1096.Save()
        If errs.Count > 0 Then
            MsgBox("The 1096 was not saved:" & vbCrLf & String.Join(vbCrLf, errs.Values), MsgBoxStyle.Exclamation, "Form 1096")
            Return False
        End If
        MsgBox("The 1096 contact details were saved.", MsgBoxStyle.Information, "Form 1096")
        Return True
    End Function

    ' Stores the recipient's form and moves it to the list it now belongs to.
    Private Function SaveForm() As Boolean
        If _current Is Nothing OrElse _current.Form Is Nothing Then Return True
        Try
            Cursor = Cursors.WaitCursor
            _vm.SaveForm(_payer.Id, _current.Recipient.Id, _current.Form)
            _changed = False
            _current.Check()
            FillLists()
            pgForm.Refresh()
            ShowErrors()
            Return True
        Catch ex As Exception
            MsgBox("The form was not saved: " & ex.Message, MsgBoxStyle.Critical, Text)
            Return False
        Finally
            Cursor = Cursors.Default
        End Try
    End Function

    ' Offers to save unsaved changes; False when the user cancels (or the save fails).
    Private Function AskToSave() As Boolean
        Dim changed = _changed OrElse (_uc1096 IsNot Nothing AndAlso _uc1096.Changes())
        If Not changed Then Return True
        Select Case MsgBox("Do you want to save your changes?", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, Text)
            Case MsgBoxResult.Yes
                Return If(_uc1096 IsNot Nothing, Save1096(), SaveForm())
            Case MsgBoxResult.No
                ' The unsaved changes are dropped: the form is read again when it is shown next.
                If _current IsNot Nothing Then
                    _current.Form = _vm.LoadForm(_payer.Id, _current.Recipient.Id)
                    _current.Check()
                End If
                If _uc1096 IsNot Nothing Then _uc1096.BChange = False
                _changed = False
                Return True
            Case Else
                Return False
        End Select
    End Function

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub

    Private Sub DataList_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If Not AskToSave() Then e.Cancel = True
    End Sub
End Class
