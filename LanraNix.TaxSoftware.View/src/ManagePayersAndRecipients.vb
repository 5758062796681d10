Imports LanraNix.TaxSoftware.ViewModel

' Payers & Recipients › Manage Payers & Recipients: add, change and delete payers and, for the
' selected payer, its recipients. Opens as a child of the main window.
Public Class ManagePayersAndRecipients
    ''' <summary>
    ''' _payer and _recipient hold the records on screen. Save and delete work from their Id, and an
    ''' empty Id marks an unsaved record. Starting them as blank objects keeps those Id checks from
    ''' meeting Nothing before Load runs.
    ''' </summary>
    Private ReadOnly _vm As MdiHostVm
    Private _payer As New FilerVm()
    Private _recipient As New RecipientVm()

    Public Sub New(ByVal vm As MdiHostVm)
        InitializeComponent()
        _vm = vm
        ' The form becomes a child of the first open form that is an MDI container. If there is
        ' none, it opens on its own.
        Dim host = Application.OpenForms.OfType(Of Form)().FirstOrDefault(Function(f) f.IsMdiContainer)
        If host IsNot Nothing Then MdiParent = host
    End Sub

    Private Sub ManagePayersAndRecipients_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LoadPayers(Nothing)
    End Sub

#Region "Payers"

    Private Sub LoadPayers(selectId As String)
        ' GetFilers refreshes _vm.Filers before the list is rebuilt. Clearing the list resets the
        ' selection, so setting SelectedItem or SelectedIndex raises
        ' lstPayers_SelectedIndexChanged, which calls ShowPayer.
        _vm.GetFilers()
        lstPayers.Items.Clear()
        lstPayers.Items.AddRange(_vm.Filers.ToArray())
        ' selectId keeps a just-saved payer selected. If it is Nothing or not found, the first
        ' payer is selected, and an empty list shows a blank payer.
        Dim selected = _vm.Filers.FirstOrDefault(Function(p) p.Id = selectId)
        If selected IsNot Nothing Then
            lstPayers.SelectedItem = selected
        ElseIf lstPayers.Items.Count > 0 Then
            lstPayers.SelectedIndex = 0
        Else
            ShowPayer(New FilerVm())
        End If
    End Sub

    Private Sub ShowPayer(payer As FilerVm)
        _payer = payer
        txtPayerName1.Text = payer.EntityName1
        txtPayerName2.Text = payer.EntityName2
        txtPayerTin.Text = payer.TaxId
        chkPayerSsn.Checked = payer.IsTaxIdSSN
        ' A payer with no address shows empty fields with country "US", so a new payer starts as a
        ' US address.
        Dim address = If(payer.EntityAddress, New AddressInfo With {.CountryCode = "US"})
        txtPayerAddress1.Text = address.AddressLine1
        txtPayerAddress2.Text = address.AddressLine2
        txtPayerCity.Text = address.City
        txtPayerState.Text = address.StateOrProvince
        txtPayerZip.Text = address.PostalCode
        txtPayerCountry.Text = address.CountryCode
        txtPayerContact.Text = payer.ContactPerson
        txtPayerEmail.Text = payer.Email
        txtPayerPhone.Text = payer.Phone?.Number
        txtPayerFax.Text = payer.Fax
        ' Recipients belong to a saved payer.
        gbxRecipients.Enabled = Not String.IsNullOrEmpty(payer.Id)
        ' Recipients are reloaded for whichever payer is now shown. An unsaved payer gets an empty
        ' list and a blank recipient.
        LoadRecipients(Nothing)
    End Sub

    ''' <summary>
    ''' The payer is rebuilt from the text boxes with only the Id taken from _payer, so edits do not
    ''' touch _payer until a save reloads it. The phone is always wrapped in a new PhoneNumberVm.
    ''' </summary>
    Private Function ReadPayer() As FilerVm
        Return New FilerVm With {
            .Id = _payer.Id, .EntityName1 = txtPayerName1.Text, .EntityName2 = txtPayerName2.Text, .TaxId = txtPayerTin.Text,
            .IsTaxIdSSN = chkPayerSsn.Checked,
            .EntityAddress = New AddressInfo With {
                .AddressLine1 = txtPayerAddress1.Text, .AddressLine2 = txtPayerAddress2.Text, .City = txtPayerCity.Text,
                .StateOrProvince = txtPayerState.Text, .PostalCode = txtPayerZip.Text, .CountryCode = txtPayerCountry.Text},
            .ContactPerson = txtPayerContact.Text, .Email = txtPayerEmail.Text,
            .Phone = New PhoneNumberVm With {.Number = txtPayerPhone.Text}, .Fax = txtPayerFax.Text}
    End Function

    Private Sub lstPayers_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstPayers.SelectedIndexChanged
        Dim payer = TryCast(lstPayers.SelectedItem, FilerVm)
        If payer IsNot Nothing Then ShowPayer(payer)
    End Sub

    Private Sub btnNewPayer_Click(sender As Object, e As EventArgs) Handles btnNewPayer.Click
        ' The selection is cleared so no listed payer looks selected while a blank one is being
        ' edited.
        lstPayers.ClearSelected()
        ShowPayer(New FilerVm())
        txtPayerName1.Focus()
    End Sub

    Private Sub btnSavePayer_Click(sender As Object, e As EventArgs) Handles btnSavePayer.Click
        Dim payer = ReadPayer()
        ' Validate returns messages. Any message stops the save and lists them one per line. After
        ' Save, the list reloads and reselects by the payer's Id.
        Dim errors = payer.Validate()
        If errors.Count > 0 Then
            MsgBox("The payer was not saved:" & vbCrLf & String.Join(vbCrLf, errors), MsgBoxStyle.Exclamation, "Payer")
            Return
        End If
        payer.Save()
        LoadPayers(payer.Id)
    End Sub

    Private Sub btnDeletePayer_Click(sender As Object, e As EventArgs) Handles btnDeletePayer.Click
        ' An unsaved payer has nothing to delete. The prompt counts the payer's loaded recipients,
        ' for example "and its 3 recipient(s)?". After deletion, the list reloads with the first
        ' payer selected.
        If String.IsNullOrEmpty(_payer.Id) Then Return
        Dim count = _payer.LoadRecipients().Count
        If MsgBox("Delete the payer """ & _payer.EntityName1 & """ and its " & count & " recipient(s)?",
                  CType(MsgBoxStyle.YesNo + MsgBoxStyle.Question, MsgBoxStyle), "Payer") = MsgBoxResult.Yes Then
            _payer.Delete()
            LoadPayers(Nothing)
        End If
    End Sub

#End Region

#Region "Recipients"

    Private Sub LoadRecipients(selectId As String)
        lstRecipients.Items.Clear()
        If Not String.IsNullOrEmpty(_payer.Id) Then lstRecipients.Items.AddRange(_payer.LoadRecipients().ToArray())
        Dim selected = lstRecipients.Items.Cast(Of RecipientVm)().FirstOrDefault(Function(r) r.Id = selectId)
        If selected IsNot Nothing Then
            lstRecipients.SelectedItem = selected
        ElseIf lstRecipients.Items.Count > 0 Then
            lstRecipients.SelectedIndex = 0
        Else
            ' The blank recipient is tied to _payer, so saving it attaches it to the payer on
            ' screen.
            ShowRecipient(New RecipientVm With {.ParentFilerVm = _payer})
        End If
    End Sub

    Private Sub ShowRecipient(recipient As RecipientVm)
        _recipient = recipient
        txtRecName1.Text = recipient.EntityName1
        txtRecName2.Text = recipient.EntityName2
        txtRecTin.Text = recipient.TaxId
        chkRecSsn.Checked = recipient.IsTaxIdSSN
        txtRecAccount.Text = recipient.AccountNumber
        Dim address = If(recipient.EntityAddress, New AddressInfo With {.CountryCode = "US"})
        txtRecAddress1.Text = address.AddressLine1
        txtRecAddress2.Text = address.AddressLine2
        txtRecCity.Text = address.City
        txtRecState.Text = address.StateOrProvince
        txtRecZip.Text = address.PostalCode
        txtRecCountry.Text = address.CountryCode
        txtRecEmail.Text = recipient.Email
        txtRecPhone.Text = recipient.Phone?.Number
    End Sub

    Private Sub lstRecipients_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstRecipients.SelectedIndexChanged
        Dim recipient = TryCast(lstRecipients.SelectedItem, RecipientVm)
        If recipient IsNot Nothing Then ShowRecipient(recipient)
    End Sub

    Private Sub btnNewRecipient_Click(sender As Object, e As EventArgs) Handles btnNewRecipient.Click
        lstRecipients.ClearSelected()
        ShowRecipient(New RecipientVm With {.ParentFilerVm = _payer})
        txtRecName1.Focus()
    End Sub

    Private Sub btnSaveRecipient_Click(sender As Object, e As EventArgs) Handles btnSaveRecipient.Click
        ' As with ReadPayer, a fresh RecipientVm is built from the fields, keeping _recipient's Id
        ' and the current payer as parent.
        Dim recipient As New RecipientVm With {
            .Id = _recipient.Id, .ParentFilerVm = _payer, .EntityName1 = txtRecName1.Text, .EntityName2 = txtRecName2.Text,
            .TaxId = txtRecTin.Text, .IsTaxIdSSN = chkRecSsn.Checked, .AccountNumber = txtRecAccount.Text,
            .EntityAddress = New AddressInfo With {
                .AddressLine1 = txtRecAddress1.Text, .AddressLine2 = txtRecAddress2.Text, .City = txtRecCity.Text,
                .StateOrProvince = txtRecState.Text, .PostalCode = txtRecZip.Text, .CountryCode = txtRecCountry.Text},
            .Email = txtRecEmail.Text, .Phone = New PhoneNumberVm With {.Number = txtRecPhone.Text}}
        Dim errors = recipient.Validate()
        If errors.Count > 0 Then
            MsgBox("The recipient was not saved:" & vbCrLf & String.Join(vbCrLf, errors), MsgBoxStyle.Exclamation, "Recipient")
            Return
        End If
        recipient.Save()
        LoadRecipients(recipient.Id)
    End Sub

    Private Sub btnDeleteRecipient_Click(sender As Object, e As EventArgs) Handles btnDeleteRecipient.Click
        ' An unsaved recipient is ignored. After deletion, the list reloads and selects the first
        ' remaining recipient, or shows a blank one.
        If String.IsNullOrEmpty(_recipient.Id) Then Return
        If MsgBox("Delete the recipient """ & _recipient.EntityName1 & """?",
                  CType(MsgBoxStyle.YesNo + MsgBoxStyle.Question, MsgBoxStyle), "Recipient") = MsgBoxResult.Yes Then
            _recipient.Delete()
            LoadRecipients(Nothing)
        End If
    End Sub

#End Region

End Class
