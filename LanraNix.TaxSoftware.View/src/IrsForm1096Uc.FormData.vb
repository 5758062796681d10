' Loads a filer's details and the tax totals into the Form 1096 panel, tracks edits, and copies
' the contact and total fields into the view model for saving. FillData copies the first row of
' BaseIrsFormVm.DtFiler into both Vm.CurrRecipientVm.ParentFilerVm and the text boxes. FillTaxData
' fills the totals from BaseIrsFormVm.DtTax. Checking a form-type box sets CheckedBoxName and
' CheckedFormType and calls SetTaxForm, and Save later passes CheckedBoxName to UpdateTaxData.
' BChange is set by TextChanged on the four contact boxes and cleared on Load, after a fill that
' finds rows, and after Save passes validation.
Imports System.ComponentModel
Imports LanraNix.TaxSoftware.ViewModel
Imports LanraNix.Utilities

Partial Public Class IrsForm1096Uc
    Inherits UserControl


    ''' <summary>
    ''' lblFormYear shows BaseVm.SoftwareTaxYear, which is set on Load.
    ''' </summary>
    Public WithEvents lblFormYear As Label
    Public WithEvents txtFilerEntityName1 As TextBox
    Public WithEvents txtFilerAddressLine2 As TextBox
    Public WithEvents txtFilerAddressLine1 As TextBox
    Public WithEvents txtFilerEntityName2 As TextBox
    Public WithEvents txtFilerAddressCityStateZip As TextBox
    ''' <summary>
    ''' FillData writes the filer's decrypted TaxId into either this box or txtSSN, chosen by the
    ''' IsTaxIdSSN column; the other box is left as it was.
    ''' </summary>
    Public WithEvents txtTaxpayerNo As TextBox
    Public WithEvents txtFederal As TextBox
    ''' <summary>
    ''' The three total boxes are filled from DtTax and are read-only after ResetTaxData.
    ''' </summary>
    Public WithEvents txtTotalForm As TextBox
    Public WithEvents txtSSN As TextBox
    Public WithEvents txtTotalAmout As TextBox

    ''' <summary>
    ''' Only the first DtFiler row is read. When the table is empty, the method only makes sure a
    ''' RecipientVm exists, and no box or filer property changes.
    ''' </summary>
    Private Sub FillData()
        If Vm.CurrRecipientVm Is Nothing Then
            Vm.CurrRecipientVm = New RecipientVm()
        End If

        If BaseIrsFormVm.DtFiler.Rows.Count > 0 Then
            If Vm.CurrRecipientVm.ParentFilerVm Is Nothing Then
                Vm.CurrRecipientVm.ParentFilerVm = New FilerVm()
            End If

            ' TaxId is stored encrypted and is decrypted here before it reaches the view model
            ' and, below, txtSSN or txtTaxpayerNo.
            Vm.CurrRecipientVm.ParentFilerVm.TaxId = DataEncryption.Decrypt(BaseIrsFormVm.DtFiler.Rows(0)("TaxId").ToString())
            Vm.CurrRecipientVm.ParentFilerVm.EntityName1 = BaseIrsFormVm.DtFiler.Rows(0)("EntityName1").ToString()
            Vm.CurrRecipientVm.ParentFilerVm.EntityName2 = BaseIrsFormVm.DtFiler.Rows(0)("EntityName2").ToString()
            txtFilerEntityName1.Text = BaseIrsFormVm.DtFiler.Rows(0)("EntityName1").ToString()
            txtFilerEntityName2.Text = BaseIrsFormVm.DtFiler.Rows(0)("EntityName2").ToString()
            Vm.CurrRecipientVm.ParentFilerVm.ContactPerson = BaseIrsFormVm.DtFiler.Rows(0)("CompContactName").ToString()
            txtPersonName.Text = Vm.CurrRecipientVm.ParentFilerVm.ContactPerson
            ' The address object is created before any address field is set, so the assignments
            ' below never reach through Nothing.
            If Vm.CurrRecipientVm.ParentFilerVm.EntityAddress Is Nothing Then
                Vm.CurrRecipientVm.ParentFilerVm.EntityAddress = New AddressInfo()
            End If
            Vm.CurrRecipientVm.ParentFilerVm.Email = BaseIrsFormVm.DtFiler.Rows(0)("CompContactEmail").ToString()
            txtEmailAddress.Text = Vm.CurrRecipientVm.ParentFilerVm.Email
            Vm.CurrRecipientVm.ParentFilerVm.EntityAddress.AddressLine1 = BaseIrsFormVm.DtFiler.Rows(0)("AddressStreetLine1").ToString()
            txtFilerAddressLine1.Text = BaseIrsFormVm.DtFiler.Rows(0)("AddressStreetLine1").ToString()
            Vm.CurrRecipientVm.ParentFilerVm.EntityAddress.AddressLine2 = BaseIrsFormVm.DtFiler.Rows(0)("AddressStreetLine2").ToString()
            txtFilerAddressLine2.Text = BaseIrsFormVm.DtFiler.Rows(0)("AddressStreetLine2").ToString()
            Vm.CurrRecipientVm.ParentFilerVm.EntityAddress.City = BaseIrsFormVm.DtFiler.Rows(0)("AddressCity").ToString()
            Vm.CurrRecipientVm.ParentFilerVm.EntityAddress.StateOrProvince = BaseIrsFormVm.DtFiler.Rows(0)("AddressStateOrProvince").ToString()
            Vm.CurrRecipientVm.ParentFilerVm.EntityAddress.PostalCode = BaseIrsFormVm.DtFiler.Rows(0)("AddressPostalCode").ToString()
            Dim cntryName As String
            ' The check ignores case, so "us" also counts as domestic. For City "Springfield",
            ' state "IL", postal "62701" and code "US", the box shows "Springfield, IL 62701".
            ' With code "CA" it shows "Springfield, IL, <name from GetCountry>, 62701".
            If UCase(BaseIrsFormVm.DtFiler.Rows(0)("AddressCountryCode").ToString()) <> "US" Then
                cntryName = ", " & Vm.GetCountry(BaseIrsFormVm.DtFiler.Rows(0)("AddressCountryCode").ToString()) & ", "

            Else
                cntryName = " "
            End If


            txtFilerAddressCityStateZip.Text = BaseIrsFormVm.DtFiler.Rows(0)("AddressCity").ToString() & ", " &
                                             BaseIrsFormVm.DtFiler.Rows(0)("AddressStateOrProvince").ToString() & cntryName &
                                             BaseIrsFormVm.DtFiler.Rows(0)("AddressPostalCode").ToString()

            If Vm.CurrRecipientVm.ParentFilerVm.Phone Is Nothing Then
                Vm.CurrRecipientVm.ParentFilerVm.Phone = New PhoneNumberVm()
            End If
            ' The column is compared as text, so only a value whose ToString is exactly "True"
            ' selects the SSN box.
            If BaseIrsFormVm.DtFiler.Rows(0)("IsTaxIdSSN").ToString() = "True" Then
                txtSSN.Text = Vm.CurrRecipientVm.ParentFilerVm.TaxId
            Else
                txtTaxpayerNo.Text = Vm.CurrRecipientVm.ParentFilerVm.TaxId
            End If
            Vm.CurrRecipientVm.ParentFilerVm.Phone.Number = BaseIrsFormVm.DtFiler.Rows(0)("Phone").ToString()
            txtPhone.Text = BaseIrsFormVm.DtFiler.Rows(0)("Phone").ToString()
            Vm.CurrRecipientVm.ParentFilerVm.Id = BaseIrsFormVm.DtFiler.Rows(0)("filerId").ToString()
            Vm.CurrRecipientVm.Id = BaseIrsFormVm.DtFiler.Rows(0)("id").ToString()
            txtFaxNum.Text = BaseIrsFormVm.DtFiler.Rows(0)("Fax").ToString()
            ' Setting txtPersonName, txtPhone, txtFaxNum and txtEmailAddress above can raise
            ' TextChanged and set BChange once the Load handlers are attached. The flag is cleared
            ' so that a load does not count as an edit.
            BChange = False
        End If
    End Sub
    ''' <summary>
    ''' Copies the contact boxes and the two amount boxes into Vm as typed, without formatting;
    ''' txtTotalForm is not copied.
    ''' </summary>
    Private Sub CopyViewToVm()
        Vm.ContactName = txtPersonName.Text
        Vm.ContactNum = txtPhone.Text
        Vm.ContactEmail = txtEmailAddress.Text
        Vm.ContactFaxNum = txtFaxNum.Text
        Vm.TotalAmout = txtTotalAmout.Text
        Vm.Federal = txtFederal.Text
    End Sub

    ''' <summary>
    ''' Validation runs on the copied values first. If Validator1096 returns any entries, nothing is
    ''' saved and BChange stays as it was. Otherwise the dictionary from UpdateTaxData is returned,
    ''' and BChange is cleared whether or not that dictionary holds entries.
    ''' </summary>
    Public Function Save() As Dictionary(Of String, String)
        CopyViewToVm()
        Dim errs = New Validator1096().ValidForm(Me.Vm)
        If errs.Count > 0 Then
            Return errs
        Else
            ' The save is made under the current CheckedBoxName, which is empty when no form type is
            ' selected.
            errs = Vm.UpdateTaxData(CheckedBoxName)
            BChange = False
            Return errs
        End If
    End Function
    ''' <summary>
    ''' The TextChanged handlers are attached only here, so text set before Load does not touch
    ''' BChange; the flag is still cleared after attaching.
    ''' </summary>
    Private Sub frm1096_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LanraNix.Utilities.View.WinForms.Style.ChangeFormColors(Me)
        LanraNix.Utilities.View.WinForms.Style.ChangeControlColors(Me)

        mintCount = 0
        SetEventHandlers()
        BChange = False
        lblFormYear.Text = BaseVm.SoftwareTaxYear
    End Sub

    ''' <summary>
    ''' Only these four contact boxes mark the control as changed; the address, tax-id and total
    ''' boxes are not tracked.
    ''' </summary>
    Private Sub SetEventHandlers()
        AddHandler txtPersonName.TextChanged, AddressOf TextBox_TextChanged
        AddHandler txtPhone.TextChanged, AddressOf TextBox_TextChanged
        AddHandler txtFaxNum.TextChanged, AddressOf TextBox_TextChanged
        AddHandler txtEmailAddress.TextChanged, AddressOf TextBox_TextChanged

    End Sub
    ''' <summary>
    ''' Clears the three totals and locks them; FillTaxData writes them again when DtTax has rows.
    ''' </summary>
    Private Sub ResetTaxData()
        txtTotalForm.Text = String.Empty
        txtFederal.Text = String.Empty
        txtTotalAmout.Text = String.Empty
        ' The totals come from the stored forms, so they can't be edited.
        txtTotalForm.ReadOnly = True
        txtTotalAmout.ReadOnly = True
        txtFederal.ReadOnly = True
    End Sub
    Private Sub lblInstruction_Click(sender As Object, e As EventArgs) Handles lblInstruction.Click
        ' Process.Start hands the path, built from the application folder, StrFolder and
        ' F1096Instruction, to the shell's default program for that file type.
        Process.Start(My.Application.Info.DirectoryPath & "\" & Vm.StrFolder & "\" & Vm.F1096Instruction)
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' This handler is shared by the contact boxes. Any edit, even one that restores the old text,
    ''' leaves BChange True until a fill, a validated Save or Load clears it.
    ''' </summary>
    Private Sub TextBox_TextChanged(sender As Object, e As EventArgs)
        BChange = True
    End Sub
    ''' <summary>
    ''' Save on the parent DataList is enabled only when DtTax has rows. A single row is shown as
    ''' stored, while several rows are summed with DataTable.Compute over all rows because the
    ''' filter is empty. Any exception, including the one raised when ParentForm is not a DataList
    ''' and parentF is Nothing, is shown in a message box and not thrown.
    ''' </summary>
    Private Sub FillTaxData()
        Try
            Dim parentF = TryCast(ParentForm, DataList)
            If BaseIrsFormVm.DtTax.Rows.Count > 0 Then
                parentF.btnSave.Enabled = True
                If BaseIrsFormVm.DtTax.Rows.Count > 1 Then
                    ' Every row is summed. For example, totalForms values of 3 and 5 show 8. The
                    ' amounts are held as Decimal, so their cents are kept.
                    Dim formNum As Integer = BaseIrsFormVm.DtTax.Compute("Sum(totalForms)", "")
                    Dim federal As Decimal = BaseIrsFormVm.DtTax.Compute("Sum(FederalIncomeTaxWithheld)", "")
                    Dim totalTax As Decimal = BaseIrsFormVm.DtTax.Compute("Sum(TotalAmount)", "")
                    ' The Integer and Decimal sums become text by implicit conversion, with no
                    ' added formatting; FormatTaxData formats the two amounts.
                    txtTotalForm.Text = formNum
                    txtFederal.Text = federal
                    txtTotalAmout.Text = totalTax
                Else
                    txtTotalForm.Text = BaseIrsFormVm.DtTax.Rows(0)("totalForms").ToString()
                    txtFederal.Text = BaseIrsFormVm.DtTax.Rows(0)("FederalIncomeTaxWithheld").ToString()
                    txtTotalAmout.Text = BaseIrsFormVm.DtTax.Rows(0)("TotalAmount").ToString()
                End If
                BChange = False
            Else
                parentF.btnSave.Enabled = False
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Form 1096")
        End Try
    End Sub

    ''' <summary>
    ''' Reformats the two amount boxes through ValidationList.FormatNumber; txtTotalForm is left
    ''' unchanged.
    ''' </summary>
    Private Sub FormatTaxData()
        txtFederal.Text = ValidationList.FormatNumber(txtFederal.Text, False)
        txtTotalAmout.Text = ValidationList.FormatNumber(txtTotalAmout.Text, False)
    End Sub
    ''' <summary>
    ''' With a box given, every other box in _formTypeBoxes is unchecked and the given one is kept,
    ''' matched by Name. With Nothing, all boxes are unchecked.
    ''' </summary>
    Public Sub ResetCheckbox(Optional ByVal checkedCb As CheckBox = Nothing)
        ' Boxes are compared by Name and not by reference, so any box sharing the given box's Name
        ' is also kept.
        For Each cb As CheckBox In _formTypeBoxes
            If checkedCb IsNot Nothing Then
                If cb.Name <> checkedCb.Name Then cb.CheckState = CheckState.Unchecked
            End If
            If checkedCb Is Nothing Then
                cb.CheckState = CheckState.Unchecked
            End If
        Next
    End Sub

    ''' <summary>
    ''' Disables the whole control and clears every payer and total box. Clearing the contact boxes
    ''' can raise TextChanged and set BChange, and nothing here clears it.
    ''' </summary>
    Public Sub ResetWithoutRecipient()
        Enabled = False
        ResetPayerData()
        ResetTaxData()
    End Sub
    Private Sub ResetPayerData()
        txtFilerEntityName1.Text = String.Empty
        txtFilerEntityName2.Text = String.Empty
        txtFilerAddressLine1.Text = String.Empty
        txtFilerAddressLine2.Text = String.Empty
        txtFilerAddressCityStateZip.Text = String.Empty
        txtPersonName.Text = String.Empty
        txtPhone.Text = String.Empty
        txtEmailAddress.Text = String.Empty
        txtFaxNum.Text = String.Empty
        txtTaxpayerNo.Text = String.Empty
        txtSSN.Text = String.Empty
    End Sub

    ''' <summary>
    ''' These three boxes are also wired to IrsFormData_CheckedChanged. CBool is True for Checked
    ''' (1) and Indeterminate (2), so any state other than Unchecked is set straight back to
    ''' Unchecked.
    ''' </summary>
    Private Sub IrsFormUnFinished_CheckedChanged(sender As Object, e As EventArgs) Handles IrsFormData5498QA.CheckedChanged, IrsFormData1099QA.CheckedChanged, IrsFormData1099SB.CheckedChanged
        If CBool(sender.CheckState) Then
            sender.CheckState = CheckState.Unchecked
        End If
    End Sub
    ''' <summary>
    ''' The sender is late bound, so CheckState, Name and the assignments are resolved at run time.
    ''' Checking a box makes it the only checked one, records its name and calls SetTaxForm for that
    ''' form type. Unchecking the recorded box clears the record and calls SetTaxForm with an empty
    ''' name. Both paths read Vm.CurrRecipientVm.ParentFilerVm.Id, which FillData sets only when
    ''' DtFiler has rows.
    ''' </summary>
    Private Sub IrsFormData_CheckedChanged(sender As Object, e As EventArgs) Handles IrsFormData5498Esa.CheckedChanged, IrsFormData5498QA.CheckedChanged, IrsFormData1099Q.CheckedChanged, IrsFormData1099Sa.CheckedChanged, IrsFormData1099R.CheckedChanged, IrsFormData1099S.CheckedChanged, IrsFormData1099QA.CheckedChanged, IrsFormData1099SB.CheckedChanged, IrsFormData3921.CheckedChanged, IrsFormData1099Patr.CheckedChanged, IrsFormData1099Oid.CheckedChanged, IrsFormData1099Nec.CheckedChanged, IrsFormDataW2g.CheckedChanged, IrsFormData1097BTC.CheckedChanged, IrsFormData1098.CheckedChanged, IrsFormData1098C.CheckedChanged, IrsFormData1098E.CheckedChanged, IrsFormData1098F.CheckedChanged, IrsFormData1098Q.CheckedChanged, IrsFormData1098t.CheckedChanged, IrsFormData1099A.CheckedChanged, IrsFormData1099b.CheckedChanged, IrsFormData1099c.CheckedChanged, IrsFormData1099Cap.CheckedChanged, IrsFormData1099Div.CheckedChanged, IrsFormData1099G.CheckedChanged, IrsFormData1099Int.CheckedChanged, IrsFormData1099K.CheckedChanged, IrsFormData1099LS.CheckedChanged, IrsFormData1099Ltc.CheckedChanged, IrsFormData1099Misc.CheckedChanged, IrsFormData3922.CheckedChanged, IrsFormData5498.CheckedChanged, IrsFormData5498Sa.CheckedChanged
        If sender.CheckState = CheckState.Checked Then
            CheckedBoxName = sender.Name()
            ' CheckedBoxName must already hold this box's name. Each box unchecked here raises
            ' CheckedChanged with state 0 and a different name, so none of them reaches the
            ' SetTaxForm call in the ElseIf.
            ResetCheckbox(sender)
            ' A result of "1" means there is no 1096 data for this form type. CheckedBoxName is
            ' cleared before the box is unchecked so that the CheckedChanged raised by the uncheck
            ' fails the ElseIf test and does not call SetTaxForm a second time.
            If SetTaxForm(sender.Name, Vm.CurrRecipientVm.ParentFilerVm.Id, 2) = "1" Then
                MsgBox("No 1096 information for this form type.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "1096")
                CheckedBoxName = String.Empty
                sender.CheckState = CheckState.Unchecked
            Else
                TryCast(ParentForm, DataList).cbGetEfile.Text = "All"
            End If
            ' This runs after a possible rejection, so a cleared CheckedBoxName leads to an empty
            ' CheckedFormType. The keys are the control names exactly as declared.
            Select Case CheckedBoxName
                Case "IrsFormData1098"
                    CheckedFormType = "1098"
                Case "IrsFormData1098E"
                    CheckedFormType = "1098-E"
                Case "IrsFormData1098t"
                    CheckedFormType = "1098-T"
                Case "IrsFormData1099A"
                    CheckedFormType = "1099-A"
                Case "IrsFormData1099b"
                    CheckedFormType = "1099-B"
                Case "IrsFormData1099c"
                    CheckedFormType = "1099-C"
                Case "IrsFormData1099Cap"
                    CheckedFormType = "1099-CAP"
                Case "IrsFormData1099Div"
                    CheckedFormType = "1099-DIV"
                Case "IrsFormData1099G"
                    CheckedFormType = "1099-G"
                Case "IrsFormData1099Int"
                    CheckedFormType = "1099-INT"
                Case "IrsFormData1099Ltc"
                    CheckedFormType = "1099-LTC"
                Case "IrsFormData1099Misc"
                    CheckedFormType = "1099-MISC"
                Case "IrsFormData1099Nec"
                    CheckedFormType = "1099-NEC"
                Case "IrsFormData1099Oid"
                    CheckedFormType = "1099-OID"
                Case "IrsFormData1099Patr"
                    CheckedFormType = "1099-PATR"
                Case "IrsFormData1099Q"
                    CheckedFormType = "1099-Q"
                Case "IrsFormData1099R"
                    CheckedFormType = "1099-R"
                Case "IrsFormData1099S"
                    CheckedFormType = "1099-S"
                Case "IrsFormData1099Sa"
                    CheckedFormType = "1099-SA"
                Case "IrsFormData3921"
                    CheckedFormType = "3921"
                Case "IrsFormData3922"
                    CheckedFormType = "3922"
                Case "IrsFormData5498"
                    CheckedFormType = "5498"
                Case "IrsFormData5498Esa"
                    CheckedFormType = "5498-ESA"
                Case "IrsFormData5498Sa"
                    CheckedFormType = "5498-SA"
                Case "IrsFormDataW2g"
                    CheckedFormType = "W-2G"

                ' Boxes without a case here, such as IrsFormData1098C, IrsFormData1099K or
                ' IrsFormData5498QA, give an empty CheckedFormType even when SetTaxForm accepts
                ' them.
                Case Else
                    CheckedFormType = String.Empty
            End Select
        ElseIf sender.CheckState = CheckState.Unchecked AndAlso sender.name = CheckedBoxName Then
            sender.checkstate = 0
            CheckedBoxName = String.Empty
            SetTaxForm(String.Empty, Vm.CurrRecipientVm.ParentFilerVm.Id, 2)
        End If
    End Sub


End Class
