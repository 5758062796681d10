<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ManagePayersAndRecipients
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.gbxPayers = New System.Windows.Forms.GroupBox()
        Me.lstPayers = New System.Windows.Forms.ListBox()
        Me.btnNewPayer = New System.Windows.Forms.Button()
        Me.btnDeletePayer = New System.Windows.Forms.Button()
        Me.gbxPayer = New System.Windows.Forms.GroupBox()
        Me.lblPayerName1 = New System.Windows.Forms.Label()
        Me.txtPayerName1 = New System.Windows.Forms.TextBox()
        Me.lblPayerName2 = New System.Windows.Forms.Label()
        Me.txtPayerName2 = New System.Windows.Forms.TextBox()
        Me.lblPayerTin = New System.Windows.Forms.Label()
        Me.txtPayerTin = New System.Windows.Forms.TextBox()
        Me.chkPayerSsn = New System.Windows.Forms.CheckBox()
        Me.lblPayerAddress1 = New System.Windows.Forms.Label()
        Me.txtPayerAddress1 = New System.Windows.Forms.TextBox()
        Me.lblPayerAddress2 = New System.Windows.Forms.Label()
        Me.txtPayerAddress2 = New System.Windows.Forms.TextBox()
        Me.lblPayerCity = New System.Windows.Forms.Label()
        Me.txtPayerCity = New System.Windows.Forms.TextBox()
        Me.lblPayerState = New System.Windows.Forms.Label()
        Me.txtPayerState = New System.Windows.Forms.TextBox()
        Me.lblPayerZip = New System.Windows.Forms.Label()
        Me.txtPayerZip = New System.Windows.Forms.TextBox()
        Me.lblPayerCountry = New System.Windows.Forms.Label()
        Me.txtPayerCountry = New System.Windows.Forms.TextBox()
        Me.lblPayerContact = New System.Windows.Forms.Label()
        Me.txtPayerContact = New System.Windows.Forms.TextBox()
        Me.lblPayerEmail = New System.Windows.Forms.Label()
        Me.txtPayerEmail = New System.Windows.Forms.TextBox()
        Me.lblPayerPhone = New System.Windows.Forms.Label()
        Me.txtPayerPhone = New System.Windows.Forms.TextBox()
        Me.lblPayerFax = New System.Windows.Forms.Label()
        Me.txtPayerFax = New System.Windows.Forms.TextBox()
        Me.btnSavePayer = New System.Windows.Forms.Button()
        Me.gbxRecipients = New System.Windows.Forms.GroupBox()
        Me.lstRecipients = New System.Windows.Forms.ListBox()
        Me.btnNewRecipient = New System.Windows.Forms.Button()
        Me.btnDeleteRecipient = New System.Windows.Forms.Button()
        Me.lblRecName1 = New System.Windows.Forms.Label()
        Me.txtRecName1 = New System.Windows.Forms.TextBox()
        Me.lblRecName2 = New System.Windows.Forms.Label()
        Me.txtRecName2 = New System.Windows.Forms.TextBox()
        Me.lblRecTin = New System.Windows.Forms.Label()
        Me.txtRecTin = New System.Windows.Forms.TextBox()
        Me.chkRecSsn = New System.Windows.Forms.CheckBox()
        Me.lblRecAccount = New System.Windows.Forms.Label()
        Me.txtRecAccount = New System.Windows.Forms.TextBox()
        Me.lblRecAddress1 = New System.Windows.Forms.Label()
        Me.txtRecAddress1 = New System.Windows.Forms.TextBox()
        Me.lblRecAddress2 = New System.Windows.Forms.Label()
        Me.txtRecAddress2 = New System.Windows.Forms.TextBox()
        Me.lblRecCity = New System.Windows.Forms.Label()
        Me.txtRecCity = New System.Windows.Forms.TextBox()
        Me.lblRecState = New System.Windows.Forms.Label()
        Me.txtRecState = New System.Windows.Forms.TextBox()
        Me.lblRecZip = New System.Windows.Forms.Label()
        Me.txtRecZip = New System.Windows.Forms.TextBox()
        Me.lblRecCountry = New System.Windows.Forms.Label()
        Me.txtRecCountry = New System.Windows.Forms.TextBox()
        Me.lblRecEmail = New System.Windows.Forms.Label()
        Me.txtRecEmail = New System.Windows.Forms.TextBox()
        Me.lblRecPhone = New System.Windows.Forms.Label()
        Me.txtRecPhone = New System.Windows.Forms.TextBox()
        Me.btnSaveRecipient = New System.Windows.Forms.Button()
        Me.gbxPayers.SuspendLayout()
        Me.gbxPayer.SuspendLayout()
        Me.gbxRecipients.SuspendLayout()
        Me.SuspendLayout()
        Me.gbxPayers.Location = New System.Drawing.Point(10, 10)
        Me.gbxPayers.Size = New System.Drawing.Size(230, 560)
        Me.gbxPayers.Name = "gbxPayers"
        Me.gbxPayers.Text = "Payers"
        Me.lstPayers.Location = New System.Drawing.Point(10, 22)
        Me.lstPayers.Size = New System.Drawing.Size(210, 480)
        Me.lstPayers.Name = "lstPayers"
        Me.lstPayers.IntegralHeight = False
        Me.btnNewPayer.Location = New System.Drawing.Point(10, 515)
        Me.btnNewPayer.Size = New System.Drawing.Size(100, 28)
        Me.btnNewPayer.Name = "btnNewPayer"
        Me.btnNewPayer.Text = "New payer"
        Me.btnNewPayer.UseVisualStyleBackColor = True
        Me.btnDeletePayer.Location = New System.Drawing.Point(120, 515)
        Me.btnDeletePayer.Size = New System.Drawing.Size(100, 28)
        Me.btnDeletePayer.Name = "btnDeletePayer"
        Me.btnDeletePayer.Text = "Delete payer"
        Me.btnDeletePayer.UseVisualStyleBackColor = True
        Me.gbxPayer.Location = New System.Drawing.Point(250, 10)
        Me.gbxPayer.Size = New System.Drawing.Size(380, 560)
        Me.gbxPayer.Name = "gbxPayer"
        Me.gbxPayer.Text = "Payer"
        Me.lblPayerName1.AutoSize = True
        Me.lblPayerName1.Location = New System.Drawing.Point(10, 28)
        Me.lblPayerName1.Name = "lblPayerName1"
        Me.lblPayerName1.Text = "Name"
        Me.txtPayerName1.Location = New System.Drawing.Point(160, 25)
        Me.txtPayerName1.Name = "txtPayerName1"
        Me.txtPayerName1.Size = New System.Drawing.Size(210, 22)
        Me.txtPayerName1.TabIndex = 10
        Me.lblPayerName2.AutoSize = True
        Me.lblPayerName2.Location = New System.Drawing.Point(10, 56)
        Me.lblPayerName2.Name = "lblPayerName2"
        Me.lblPayerName2.Text = "Name (line 2)"
        Me.txtPayerName2.Location = New System.Drawing.Point(160, 53)
        Me.txtPayerName2.Name = "txtPayerName2"
        Me.txtPayerName2.Size = New System.Drawing.Size(210, 22)
        Me.txtPayerName2.TabIndex = 11
        Me.lblPayerTin.AutoSize = True
        Me.lblPayerTin.Location = New System.Drawing.Point(10, 84)
        Me.lblPayerTin.Name = "lblPayerTin"
        Me.lblPayerTin.Text = "TIN"
        Me.txtPayerTin.Location = New System.Drawing.Point(160, 81)
        Me.txtPayerTin.Name = "txtPayerTin"
        Me.txtPayerTin.Size = New System.Drawing.Size(210, 22)
        Me.txtPayerTin.TabIndex = 12
        Me.chkPayerSsn.Location = New System.Drawing.Point(160, 109)
        Me.chkPayerSsn.Name = "chkPayerSsn"
        Me.chkPayerSsn.Size = New System.Drawing.Size(200, 22)
        Me.chkPayerSsn.Text = "TIN is an SSN"
        Me.chkPayerSsn.TabIndex = 13
        Me.lblPayerAddress1.AutoSize = True
        Me.lblPayerAddress1.Location = New System.Drawing.Point(10, 140)
        Me.lblPayerAddress1.Name = "lblPayerAddress1"
        Me.lblPayerAddress1.Text = "Street address"
        Me.txtPayerAddress1.Location = New System.Drawing.Point(160, 137)
        Me.txtPayerAddress1.Name = "txtPayerAddress1"
        Me.txtPayerAddress1.Size = New System.Drawing.Size(210, 22)
        Me.txtPayerAddress1.TabIndex = 14
        Me.lblPayerAddress2.AutoSize = True
        Me.lblPayerAddress2.Location = New System.Drawing.Point(10, 168)
        Me.lblPayerAddress2.Name = "lblPayerAddress2"
        Me.lblPayerAddress2.Text = "Street address (line 2)"
        Me.txtPayerAddress2.Location = New System.Drawing.Point(160, 165)
        Me.txtPayerAddress2.Name = "txtPayerAddress2"
        Me.txtPayerAddress2.Size = New System.Drawing.Size(210, 22)
        Me.txtPayerAddress2.TabIndex = 15
        Me.lblPayerCity.AutoSize = True
        Me.lblPayerCity.Location = New System.Drawing.Point(10, 196)
        Me.lblPayerCity.Name = "lblPayerCity"
        Me.lblPayerCity.Text = "City"
        Me.txtPayerCity.Location = New System.Drawing.Point(160, 193)
        Me.txtPayerCity.Name = "txtPayerCity"
        Me.txtPayerCity.Size = New System.Drawing.Size(210, 22)
        Me.txtPayerCity.TabIndex = 16
        Me.lblPayerState.AutoSize = True
        Me.lblPayerState.Location = New System.Drawing.Point(10, 224)
        Me.lblPayerState.Name = "lblPayerState"
        Me.lblPayerState.Text = "State"
        Me.txtPayerState.Location = New System.Drawing.Point(160, 221)
        Me.txtPayerState.Name = "txtPayerState"
        Me.txtPayerState.Size = New System.Drawing.Size(210, 22)
        Me.txtPayerState.TabIndex = 17
        Me.lblPayerZip.AutoSize = True
        Me.lblPayerZip.Location = New System.Drawing.Point(10, 252)
        Me.lblPayerZip.Name = "lblPayerZip"
        Me.lblPayerZip.Text = "ZIP code"
        Me.txtPayerZip.Location = New System.Drawing.Point(160, 249)
        Me.txtPayerZip.Name = "txtPayerZip"
        Me.txtPayerZip.Size = New System.Drawing.Size(210, 22)
        Me.txtPayerZip.TabIndex = 18
        Me.lblPayerCountry.AutoSize = True
        Me.lblPayerCountry.Location = New System.Drawing.Point(10, 280)
        Me.lblPayerCountry.Name = "lblPayerCountry"
        Me.lblPayerCountry.Text = "Country code"
        Me.txtPayerCountry.Location = New System.Drawing.Point(160, 277)
        Me.txtPayerCountry.Name = "txtPayerCountry"
        Me.txtPayerCountry.Size = New System.Drawing.Size(210, 22)
        Me.txtPayerCountry.TabIndex = 19
        Me.lblPayerContact.AutoSize = True
        Me.lblPayerContact.Location = New System.Drawing.Point(10, 308)
        Me.lblPayerContact.Name = "lblPayerContact"
        Me.lblPayerContact.Text = "Contact name"
        Me.txtPayerContact.Location = New System.Drawing.Point(160, 305)
        Me.txtPayerContact.Name = "txtPayerContact"
        Me.txtPayerContact.Size = New System.Drawing.Size(210, 22)
        Me.txtPayerContact.TabIndex = 20
        Me.lblPayerEmail.AutoSize = True
        Me.lblPayerEmail.Location = New System.Drawing.Point(10, 336)
        Me.lblPayerEmail.Name = "lblPayerEmail"
        Me.lblPayerEmail.Text = "Contact email"
        Me.txtPayerEmail.Location = New System.Drawing.Point(160, 333)
        Me.txtPayerEmail.Name = "txtPayerEmail"
        Me.txtPayerEmail.Size = New System.Drawing.Size(210, 22)
        Me.txtPayerEmail.TabIndex = 21
        Me.lblPayerPhone.AutoSize = True
        Me.lblPayerPhone.Location = New System.Drawing.Point(10, 364)
        Me.lblPayerPhone.Name = "lblPayerPhone"
        Me.lblPayerPhone.Text = "Phone"
        Me.txtPayerPhone.Location = New System.Drawing.Point(160, 361)
        Me.txtPayerPhone.Name = "txtPayerPhone"
        Me.txtPayerPhone.Size = New System.Drawing.Size(210, 22)
        Me.txtPayerPhone.TabIndex = 22
        Me.lblPayerFax.AutoSize = True
        Me.lblPayerFax.Location = New System.Drawing.Point(10, 392)
        Me.lblPayerFax.Name = "lblPayerFax"
        Me.lblPayerFax.Text = "Fax"
        Me.txtPayerFax.Location = New System.Drawing.Point(160, 389)
        Me.txtPayerFax.Name = "txtPayerFax"
        Me.txtPayerFax.Size = New System.Drawing.Size(210, 22)
        Me.txtPayerFax.TabIndex = 23
        Me.btnSavePayer.Location = New System.Drawing.Point(260, 427)
        Me.btnSavePayer.Size = New System.Drawing.Size(110, 28)
        Me.btnSavePayer.Name = "btnSavePayer"
        Me.btnSavePayer.Text = "Save payer"
        Me.btnSavePayer.UseVisualStyleBackColor = True
        Me.gbxRecipients.Location = New System.Drawing.Point(640, 10)
        Me.gbxRecipients.Size = New System.Drawing.Size(600, 560)
        Me.gbxRecipients.Name = "gbxRecipients"
        Me.gbxRecipients.Text = "Recipients of the payer"
        Me.lstRecipients.Location = New System.Drawing.Point(10, 22)
        Me.lstRecipients.Size = New System.Drawing.Size(200, 480)
        Me.lstRecipients.Name = "lstRecipients"
        Me.lstRecipients.IntegralHeight = False
        Me.btnNewRecipient.Location = New System.Drawing.Point(10, 515)
        Me.btnNewRecipient.Size = New System.Drawing.Size(95, 28)
        Me.btnNewRecipient.Name = "btnNewRecipient"
        Me.btnNewRecipient.Text = "New"
        Me.btnNewRecipient.UseVisualStyleBackColor = True
        Me.btnDeleteRecipient.Location = New System.Drawing.Point(115, 515)
        Me.btnDeleteRecipient.Size = New System.Drawing.Size(95, 28)
        Me.btnDeleteRecipient.Name = "btnDeleteRecipient"
        Me.btnDeleteRecipient.Text = "Delete"
        Me.btnDeleteRecipient.UseVisualStyleBackColor = True
        Me.lblRecName1.AutoSize = True
        Me.lblRecName1.Location = New System.Drawing.Point(220, 28)
        Me.lblRecName1.Name = "lblRecName1"
        Me.lblRecName1.Text = "Name"
        Me.txtRecName1.Location = New System.Drawing.Point(370, 25)
        Me.txtRecName1.Name = "txtRecName1"
        Me.txtRecName1.Size = New System.Drawing.Size(210, 22)
        Me.txtRecName1.TabIndex = 10
        Me.lblRecName2.AutoSize = True
        Me.lblRecName2.Location = New System.Drawing.Point(220, 56)
        Me.lblRecName2.Name = "lblRecName2"
        Me.lblRecName2.Text = "Name (line 2)"
        Me.txtRecName2.Location = New System.Drawing.Point(370, 53)
        Me.txtRecName2.Name = "txtRecName2"
        Me.txtRecName2.Size = New System.Drawing.Size(210, 22)
        Me.txtRecName2.TabIndex = 11
        Me.lblRecTin.AutoSize = True
        Me.lblRecTin.Location = New System.Drawing.Point(220, 84)
        Me.lblRecTin.Name = "lblRecTin"
        Me.lblRecTin.Text = "TIN"
        Me.txtRecTin.Location = New System.Drawing.Point(370, 81)
        Me.txtRecTin.Name = "txtRecTin"
        Me.txtRecTin.Size = New System.Drawing.Size(210, 22)
        Me.txtRecTin.TabIndex = 12
        Me.chkRecSsn.Location = New System.Drawing.Point(370, 109)
        Me.chkRecSsn.Name = "chkRecSsn"
        Me.chkRecSsn.Size = New System.Drawing.Size(200, 22)
        Me.chkRecSsn.Text = "TIN is an SSN"
        Me.chkRecSsn.TabIndex = 13
        Me.lblRecAccount.AutoSize = True
        Me.lblRecAccount.Location = New System.Drawing.Point(220, 140)
        Me.lblRecAccount.Name = "lblRecAccount"
        Me.lblRecAccount.Text = "Account number"
        Me.txtRecAccount.Location = New System.Drawing.Point(370, 137)
        Me.txtRecAccount.Name = "txtRecAccount"
        Me.txtRecAccount.Size = New System.Drawing.Size(210, 22)
        Me.txtRecAccount.TabIndex = 14
        Me.lblRecAddress1.AutoSize = True
        Me.lblRecAddress1.Location = New System.Drawing.Point(220, 168)
        Me.lblRecAddress1.Name = "lblRecAddress1"
        Me.lblRecAddress1.Text = "Street address"
        Me.txtRecAddress1.Location = New System.Drawing.Point(370, 165)
        Me.txtRecAddress1.Name = "txtRecAddress1"
        Me.txtRecAddress1.Size = New System.Drawing.Size(210, 22)
        Me.txtRecAddress1.TabIndex = 15
        Me.lblRecAddress2.AutoSize = True
        Me.lblRecAddress2.Location = New System.Drawing.Point(220, 196)
        Me.lblRecAddress2.Name = "lblRecAddress2"
        Me.lblRecAddress2.Text = "Street address (line 2)"
        Me.txtRecAddress2.Location = New System.Drawing.Point(370, 193)
        Me.txtRecAddress2.Name = "txtRecAddress2"
        Me.txtRecAddress2.Size = New System.Drawing.Size(210, 22)
        Me.txtRecAddress2.TabIndex = 16
        Me.lblRecCity.AutoSize = True
        Me.lblRecCity.Location = New System.Drawing.Point(220, 224)
        Me.lblRecCity.Name = "lblRecCity"
        Me.lblRecCity.Text = "City"
        Me.txtRecCity.Location = New System.Drawing.Point(370, 221)
        Me.txtRecCity.Name = "txtRecCity"
        Me.txtRecCity.Size = New System.Drawing.Size(210, 22)
        Me.txtRecCity.TabIndex = 17
        Me.lblRecState.AutoSize = True
        Me.lblRecState.Location = New System.Drawing.Point(220, 252)
        Me.lblRecState.Name = "lblRecState"
        Me.lblRecState.Text = "State"
        Me.txtRecState.Location = New System.Drawing.Point(370, 249)
        Me.txtRecState.Name = "txtRecState"
        Me.txtRecState.Size = New System.Drawing.Size(210, 22)
        Me.txtRecState.TabIndex = 18
        Me.lblRecZip.AutoSize = True
        Me.lblRecZip.Location = New System.Drawing.Point(220, 280)
        Me.lblRecZip.Name = "lblRecZip"
        Me.lblRecZip.Text = "ZIP code"
        Me.txtRecZip.Location = New System.Drawing.Point(370, 277)
        Me.txtRecZip.Name = "txtRecZip"
        Me.txtRecZip.Size = New System.Drawing.Size(210, 22)
        Me.txtRecZip.TabIndex = 19
        Me.lblRecCountry.AutoSize = True
        Me.lblRecCountry.Location = New System.Drawing.Point(220, 308)
        Me.lblRecCountry.Name = "lblRecCountry"
        Me.lblRecCountry.Text = "Country code"
        Me.txtRecCountry.Location = New System.Drawing.Point(370, 305)
        Me.txtRecCountry.Name = "txtRecCountry"
        Me.txtRecCountry.Size = New System.Drawing.Size(210, 22)
        Me.txtRecCountry.TabIndex = 20
        Me.lblRecEmail.AutoSize = True
        Me.lblRecEmail.Location = New System.Drawing.Point(220, 336)
        Me.lblRecEmail.Name = "lblRecEmail"
        Me.lblRecEmail.Text = "Email"
        Me.txtRecEmail.Location = New System.Drawing.Point(370, 333)
        Me.txtRecEmail.Name = "txtRecEmail"
        Me.txtRecEmail.Size = New System.Drawing.Size(210, 22)
        Me.txtRecEmail.TabIndex = 21
        Me.lblRecPhone.AutoSize = True
        Me.lblRecPhone.Location = New System.Drawing.Point(220, 364)
        Me.lblRecPhone.Name = "lblRecPhone"
        Me.lblRecPhone.Text = "Phone"
        Me.txtRecPhone.Location = New System.Drawing.Point(370, 361)
        Me.txtRecPhone.Name = "txtRecPhone"
        Me.txtRecPhone.Size = New System.Drawing.Size(210, 22)
        Me.txtRecPhone.TabIndex = 22
        Me.btnSaveRecipient.Location = New System.Drawing.Point(460, 399)
        Me.btnSaveRecipient.Size = New System.Drawing.Size(120, 28)
        Me.btnSaveRecipient.Name = "btnSaveRecipient"
        Me.btnSaveRecipient.Text = "Save recipient"
        Me.btnSaveRecipient.UseVisualStyleBackColor = True
        Me.gbxPayers.Controls.Add(Me.lstPayers)
        Me.gbxPayers.Controls.Add(Me.btnNewPayer)
        Me.gbxPayers.Controls.Add(Me.btnDeletePayer)
        Me.gbxPayer.Controls.Add(Me.lblPayerName1)
        Me.gbxPayer.Controls.Add(Me.txtPayerName1)
        Me.gbxPayer.Controls.Add(Me.lblPayerName2)
        Me.gbxPayer.Controls.Add(Me.txtPayerName2)
        Me.gbxPayer.Controls.Add(Me.lblPayerTin)
        Me.gbxPayer.Controls.Add(Me.txtPayerTin)
        Me.gbxPayer.Controls.Add(Me.chkPayerSsn)
        Me.gbxPayer.Controls.Add(Me.lblPayerAddress1)
        Me.gbxPayer.Controls.Add(Me.txtPayerAddress1)
        Me.gbxPayer.Controls.Add(Me.lblPayerAddress2)
        Me.gbxPayer.Controls.Add(Me.txtPayerAddress2)
        Me.gbxPayer.Controls.Add(Me.lblPayerCity)
        Me.gbxPayer.Controls.Add(Me.txtPayerCity)
        Me.gbxPayer.Controls.Add(Me.lblPayerState)
        Me.gbxPayer.Controls.Add(Me.txtPayerState)
        Me.gbxPayer.Controls.Add(Me.lblPayerZip)
        Me.gbxPayer.Controls.Add(Me.txtPayerZip)
        Me.gbxPayer.Controls.Add(Me.lblPayerCountry)
        Me.gbxPayer.Controls.Add(Me.txtPayerCountry)
        Me.gbxPayer.Controls.Add(Me.lblPayerContact)
        Me.gbxPayer.Controls.Add(Me.txtPayerContact)
        Me.gbxPayer.Controls.Add(Me.lblPayerEmail)
        Me.gbxPayer.Controls.Add(Me.txtPayerEmail)
        Me.gbxPayer.Controls.Add(Me.lblPayerPhone)
        Me.gbxPayer.Controls.Add(Me.txtPayerPhone)
        Me.gbxPayer.Controls.Add(Me.lblPayerFax)
        Me.gbxPayer.Controls.Add(Me.txtPayerFax)
        Me.gbxPayer.Controls.Add(Me.btnSavePayer)
        Me.gbxRecipients.Controls.Add(Me.lstRecipients)
        Me.gbxRecipients.Controls.Add(Me.btnNewRecipient)
        Me.gbxRecipients.Controls.Add(Me.btnDeleteRecipient)
        Me.gbxRecipients.Controls.Add(Me.lblRecName1)
        Me.gbxRecipients.Controls.Add(Me.txtRecName1)
        Me.gbxRecipients.Controls.Add(Me.lblRecName2)
        Me.gbxRecipients.Controls.Add(Me.txtRecName2)
        Me.gbxRecipients.Controls.Add(Me.lblRecTin)
        Me.gbxRecipients.Controls.Add(Me.txtRecTin)
        Me.gbxRecipients.Controls.Add(Me.chkRecSsn)
        Me.gbxRecipients.Controls.Add(Me.lblRecAccount)
        Me.gbxRecipients.Controls.Add(Me.txtRecAccount)
        Me.gbxRecipients.Controls.Add(Me.lblRecAddress1)
        Me.gbxRecipients.Controls.Add(Me.txtRecAddress1)
        Me.gbxRecipients.Controls.Add(Me.lblRecAddress2)
        Me.gbxRecipients.Controls.Add(Me.txtRecAddress2)
        Me.gbxRecipients.Controls.Add(Me.lblRecCity)
        Me.gbxRecipients.Controls.Add(Me.txtRecCity)
        Me.gbxRecipients.Controls.Add(Me.lblRecState)
        Me.gbxRecipients.Controls.Add(Me.txtRecState)
        Me.gbxRecipients.Controls.Add(Me.lblRecZip)
        Me.gbxRecipients.Controls.Add(Me.txtRecZip)
        Me.gbxRecipients.Controls.Add(Me.lblRecCountry)
        Me.gbxRecipients.Controls.Add(Me.txtRecCountry)
        Me.gbxRecipients.Controls.Add(Me.lblRecEmail)
        Me.gbxRecipients.Controls.Add(Me.txtRecEmail)
        Me.gbxRecipients.Controls.Add(Me.lblRecPhone)
        Me.gbxRecipients.Controls.Add(Me.txtRecPhone)
        Me.gbxRecipients.Controls.Add(Me.btnSaveRecipient)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1250, 580)
        Me.Controls.Add(Me.gbxPayers)
        Me.Controls.Add(Me.gbxPayer)
        Me.Controls.Add(Me.gbxRecipients)
        Me.Name = "ManagePayersAndRecipients"
        Me.Text = "Manage Payers & Recipients"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.gbxPayers.ResumeLayout(False)
        Me.gbxPayers.PerformLayout()
        Me.gbxPayer.ResumeLayout(False)
        Me.gbxPayer.PerformLayout()
        Me.gbxRecipients.ResumeLayout(False)
        Me.gbxRecipients.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents gbxPayers As System.Windows.Forms.GroupBox
    Friend WithEvents lstPayers As System.Windows.Forms.ListBox
    Friend WithEvents btnNewPayer As System.Windows.Forms.Button
    Friend WithEvents btnDeletePayer As System.Windows.Forms.Button
    Friend WithEvents gbxPayer As System.Windows.Forms.GroupBox
    Friend WithEvents lblPayerName1 As System.Windows.Forms.Label
    Friend WithEvents txtPayerName1 As System.Windows.Forms.TextBox
    Friend WithEvents lblPayerName2 As System.Windows.Forms.Label
    Friend WithEvents txtPayerName2 As System.Windows.Forms.TextBox
    Friend WithEvents lblPayerTin As System.Windows.Forms.Label
    Friend WithEvents txtPayerTin As System.Windows.Forms.TextBox
    Friend WithEvents chkPayerSsn As System.Windows.Forms.CheckBox
    Friend WithEvents lblPayerAddress1 As System.Windows.Forms.Label
    Friend WithEvents txtPayerAddress1 As System.Windows.Forms.TextBox
    Friend WithEvents lblPayerAddress2 As System.Windows.Forms.Label
    Friend WithEvents txtPayerAddress2 As System.Windows.Forms.TextBox
    Friend WithEvents lblPayerCity As System.Windows.Forms.Label
    Friend WithEvents txtPayerCity As System.Windows.Forms.TextBox
    Friend WithEvents lblPayerState As System.Windows.Forms.Label
    Friend WithEvents txtPayerState As System.Windows.Forms.TextBox
    Friend WithEvents lblPayerZip As System.Windows.Forms.Label
    Friend WithEvents txtPayerZip As System.Windows.Forms.TextBox
    Friend WithEvents lblPayerCountry As System.Windows.Forms.Label
    Friend WithEvents txtPayerCountry As System.Windows.Forms.TextBox
    Friend WithEvents lblPayerContact As System.Windows.Forms.Label
    Friend WithEvents txtPayerContact As System.Windows.Forms.TextBox
    Friend WithEvents lblPayerEmail As System.Windows.Forms.Label
    Friend WithEvents txtPayerEmail As System.Windows.Forms.TextBox
    Friend WithEvents lblPayerPhone As System.Windows.Forms.Label
    Friend WithEvents txtPayerPhone As System.Windows.Forms.TextBox
    Friend WithEvents lblPayerFax As System.Windows.Forms.Label
    Friend WithEvents txtPayerFax As System.Windows.Forms.TextBox
    Friend WithEvents btnSavePayer As System.Windows.Forms.Button
    Friend WithEvents gbxRecipients As System.Windows.Forms.GroupBox
    Friend WithEvents lstRecipients As System.Windows.Forms.ListBox
    Friend WithEvents btnNewRecipient As System.Windows.Forms.Button
    Friend WithEvents btnDeleteRecipient As System.Windows.Forms.Button
    Friend WithEvents lblRecName1 As System.Windows.Forms.Label
    Friend WithEvents txtRecName1 As System.Windows.Forms.TextBox
    Friend WithEvents lblRecName2 As System.Windows.Forms.Label
    Friend WithEvents txtRecName2 As System.Windows.Forms.TextBox
    Friend WithEvents lblRecTin As System.Windows.Forms.Label
    Friend WithEvents txtRecTin As System.Windows.Forms.TextBox
    Friend WithEvents chkRecSsn As System.Windows.Forms.CheckBox
    Friend WithEvents lblRecAccount As System.Windows.Forms.Label
    Friend WithEvents txtRecAccount As System.Windows.Forms.TextBox
    Friend WithEvents lblRecAddress1 As System.Windows.Forms.Label
    Friend WithEvents txtRecAddress1 As System.Windows.Forms.TextBox
    Friend WithEvents lblRecAddress2 As System.Windows.Forms.Label
    Friend WithEvents txtRecAddress2 As System.Windows.Forms.TextBox
    Friend WithEvents lblRecCity As System.Windows.Forms.Label
    Friend WithEvents txtRecCity As System.Windows.Forms.TextBox
    Friend WithEvents lblRecState As System.Windows.Forms.Label
    Friend WithEvents txtRecState As System.Windows.Forms.TextBox
    Friend WithEvents lblRecZip As System.Windows.Forms.Label
    Friend WithEvents txtRecZip As System.Windows.Forms.TextBox
    Friend WithEvents lblRecCountry As System.Windows.Forms.Label
    Friend WithEvents txtRecCountry As System.Windows.Forms.TextBox
    Friend WithEvents lblRecEmail As System.Windows.Forms.Label
    Friend WithEvents txtRecEmail As System.Windows.Forms.TextBox
    Friend WithEvents lblRecPhone As System.Windows.Forms.Label
    Friend WithEvents txtRecPhone As System.Windows.Forms.TextBox
    Friend WithEvents btnSaveRecipient As System.Windows.Forms.Button
End Class
