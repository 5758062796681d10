Partial Public Class IrsForm1096Uc

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblFormYear = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblInstruction = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.lbFilerName = New System.Windows.Forms.Label()
        Me.txtFilerEntityName1 = New System.Windows.Forms.TextBox()
        Me.txtFilerEntityName2 = New System.Windows.Forms.TextBox()
        Me.lbAddress = New System.Windows.Forms.Label()
        Me.txtFilerAddressLine1 = New System.Windows.Forms.TextBox()
        Me.txtFilerAddressLine2 = New System.Windows.Forms.TextBox()
        Me.lbCityStateZip = New System.Windows.Forms.Label()
        Me.txtFilerAddressCityStateZip = New System.Windows.Forms.TextBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.lbContactName = New System.Windows.Forms.Label()
        Me.txtPersonName = New System.Windows.Forms.TextBox()
        Me.lbPhone = New System.Windows.Forms.Label()
        Me.txtPhone = New System.Windows.Forms.TextBox()
        Me.lbEmail = New System.Windows.Forms.Label()
        Me.txtEmailAddress = New System.Windows.Forms.TextBox()
        Me.lbFax = New System.Windows.Forms.Label()
        Me.txtFaxNum = New System.Windows.Forms.TextBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Panel14 = New System.Windows.Forms.Panel()
        Me.Panel15 = New System.Windows.Forms.Panel()
        Me.Panel16 = New System.Windows.Forms.Panel()
        Me.Panel17 = New System.Windows.Forms.Panel()
        Me.Panel18 = New System.Windows.Forms.Panel()
        Me.Panel19 = New System.Windows.Forms.Panel()
        Me.Panel21 = New System.Windows.Forms.Panel()
        Me.Panel22 = New System.Windows.Forms.Panel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.lbEIN = New System.Windows.Forms.Label()
        Me.txtTaxpayerNo = New System.Windows.Forms.TextBox()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.lbSSN = New System.Windows.Forms.Label()
        Me.txtSSN = New System.Windows.Forms.TextBox()
        Me.Panel10 = New System.Windows.Forms.Panel()
        Me.lbTotalForms = New System.Windows.Forms.Label()
        Me.txtTotalForm = New System.Windows.Forms.TextBox()
        Me.Panel11 = New System.Windows.Forms.Panel()
        Me.lbFedTax = New System.Windows.Forms.Label()
        Me.txtFederal = New System.Windows.Forms.TextBox()
        Me.Panel12 = New System.Windows.Forms.Panel()
        Me.lbTotalAmount = New System.Windows.Forms.Label()
        Me.txtTotalAmout = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Panel31 = New System.Windows.Forms.Panel()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.IrsFormDataW2g = New System.Windows.Forms.CheckBox()
        Me.Panel32 = New System.Windows.Forms.Panel()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.IrsFormData1097BTC = New System.Windows.Forms.CheckBox()
        Me.Panel33 = New System.Windows.Forms.Panel()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.IrsFormData1098 = New System.Windows.Forms.CheckBox()
        Me.Panel34 = New System.Windows.Forms.Panel()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.IrsFormData1098C = New System.Windows.Forms.CheckBox()
        Me.Panel45 = New System.Windows.Forms.Panel()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.IrsFormData1098E = New System.Windows.Forms.CheckBox()
        Me.Panel64 = New System.Windows.Forms.Panel()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.IrsFormData1098F = New System.Windows.Forms.CheckBox()
        Me.Panel44 = New System.Windows.Forms.Panel()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.IrsFormData1098Q = New System.Windows.Forms.CheckBox()
        Me.Panel51 = New System.Windows.Forms.Panel()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.IrsFormData1098t = New System.Windows.Forms.CheckBox()
        Me.Panel35 = New System.Windows.Forms.Panel()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.IrsFormData1099A = New System.Windows.Forms.CheckBox()
        Me.Panel48 = New System.Windows.Forms.Panel()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.IrsFormData1099b = New System.Windows.Forms.CheckBox()
        Me.Panel49 = New System.Windows.Forms.Panel()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.IrsFormData1099c = New System.Windows.Forms.CheckBox()
        Me.Panel50 = New System.Windows.Forms.Panel()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.IrsFormData1099Cap = New System.Windows.Forms.CheckBox()
        Me.Panel40 = New System.Windows.Forms.Panel()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.IrsFormData1099Div = New System.Windows.Forms.CheckBox()
        Me.Panel41 = New System.Windows.Forms.Panel()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.IrsFormData1099G = New System.Windows.Forms.CheckBox()
        Me.Panel42 = New System.Windows.Forms.Panel()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.IrsFormData1099Int = New System.Windows.Forms.CheckBox()
        Me.Panel43 = New System.Windows.Forms.Panel()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.IrsFormData1099K = New System.Windows.Forms.CheckBox()
        Me.Panel62 = New System.Windows.Forms.Panel()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.IrsFormData1099LS = New System.Windows.Forms.CheckBox()
        Me.Panel60 = New System.Windows.Forms.Panel()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.IrsFormData1099Ltc = New System.Windows.Forms.CheckBox()
        Me.Panel59 = New System.Windows.Forms.Panel()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.IrsFormData1099Misc = New System.Windows.Forms.CheckBox()
        Me.Panel58 = New System.Windows.Forms.Panel()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.IrsFormData1099Nec = New System.Windows.Forms.CheckBox()
        Me.Panel57 = New System.Windows.Forms.Panel()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.IrsFormData1099Oid = New System.Windows.Forms.CheckBox()
        Me.Panel56 = New System.Windows.Forms.Panel()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.IrsFormData1099Patr = New System.Windows.Forms.CheckBox()
        Me.Panel55 = New System.Windows.Forms.Panel()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.IrsFormData1099Q = New System.Windows.Forms.CheckBox()
        Me.Panel54 = New System.Windows.Forms.Panel()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.IrsFormData1099QA = New System.Windows.Forms.CheckBox()
        Me.Panel53 = New System.Windows.Forms.Panel()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.IrsFormData1099R = New System.Windows.Forms.CheckBox()
        Me.Panel52 = New System.Windows.Forms.Panel()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.IrsFormData1099S = New System.Windows.Forms.CheckBox()
        Me.Panel47 = New System.Windows.Forms.Panel()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.IrsFormData1099Sa = New System.Windows.Forms.CheckBox()
        Me.Panel46 = New System.Windows.Forms.Panel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.IrsFormData1099SB = New System.Windows.Forms.CheckBox()
        Me.Panel39 = New System.Windows.Forms.Panel()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.IrsFormData3921 = New System.Windows.Forms.CheckBox()
        Me.Panel38 = New System.Windows.Forms.Panel()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.IrsFormData3922 = New System.Windows.Forms.CheckBox()
        Me.Panel37 = New System.Windows.Forms.Panel()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.IrsFormData5498 = New System.Windows.Forms.CheckBox()
        Me.Panel36 = New System.Windows.Forms.Panel()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.IrsFormData5498Esa = New System.Windows.Forms.CheckBox()
        Me.Panel63 = New System.Windows.Forms.Panel()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.IrsFormData5498QA = New System.Windows.Forms.CheckBox()
        Me.Panel61 = New System.Windows.Forms.Panel()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.IrsFormData5498Sa = New System.Windows.Forms.CheckBox()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.Panel13 = New System.Windows.Forms.Panel()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Panel23 = New System.Windows.Forms.Panel()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Panel24 = New System.Windows.Forms.Panel()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Panel25 = New System.Windows.Forms.Panel()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.Panel26 = New System.Windows.Forms.Panel()
        Me.Panel27 = New System.Windows.Forms.Panel()
        Me.Panel28 = New System.Windows.Forms.Panel()
        Me.Panel29 = New System.Windows.Forms.Panel()
        Me.Panel30 = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.Panel10.SuspendLayout()
        Me.Panel11.SuspendLayout()
        Me.Panel12.SuspendLayout()
        Me.Panel31.SuspendLayout()
        Me.Panel32.SuspendLayout()
        Me.Panel33.SuspendLayout()
        Me.Panel34.SuspendLayout()
        Me.Panel45.SuspendLayout()
        Me.Panel64.SuspendLayout()
        Me.Panel44.SuspendLayout()
        Me.Panel51.SuspendLayout()
        Me.Panel35.SuspendLayout()
        Me.Panel48.SuspendLayout()
        Me.Panel49.SuspendLayout()
        Me.Panel50.SuspendLayout()
        Me.Panel40.SuspendLayout()
        Me.Panel41.SuspendLayout()
        Me.Panel42.SuspendLayout()
        Me.Panel43.SuspendLayout()
        Me.Panel62.SuspendLayout()
        Me.Panel60.SuspendLayout()
        Me.Panel59.SuspendLayout()
        Me.Panel58.SuspendLayout()
        Me.Panel57.SuspendLayout()
        Me.Panel56.SuspendLayout()
        Me.Panel55.SuspendLayout()
        Me.Panel54.SuspendLayout()
        Me.Panel53.SuspendLayout()
        Me.Panel52.SuspendLayout()
        Me.Panel47.SuspendLayout()
        Me.Panel46.SuspendLayout()
        Me.Panel39.SuspendLayout()
        Me.Panel38.SuspendLayout()
        Me.Panel37.SuspendLayout()
        Me.Panel36.SuspendLayout()
        Me.Panel63.SuspendLayout()
        Me.Panel61.SuspendLayout()
        Me.Panel13.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.lblFormYear)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.lblInstruction)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Size = New System.Drawing.Size(800, 44)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Name = "Panel1"
        '
        'Label1
        '
        Me.Label1.AutoSize = False
        Me.Label1.Location = New System.Drawing.Point(4, 8)
        Me.Label1.Size = New System.Drawing.Size(124, 26)
        Me.Label1.Text = "Form 1096"
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold)
        Me.Label1.Name = "Label1"
        '
        'lblFormYear
        '
        Me.lblFormYear.AutoSize = False
        Me.lblFormYear.Location = New System.Drawing.Point(128, 8)
        Me.lblFormYear.Size = New System.Drawing.Size(64, 26)
        Me.lblFormYear.Text = "2021"
        Me.lblFormYear.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold)
        Me.lblFormYear.Name = "lblFormYear"
        '
        'Label2
        '
        Me.Label2.AutoSize = False
        Me.Label2.Location = New System.Drawing.Point(196, 5)
        Me.Label2.Size = New System.Drawing.Size(420, 16)
        Me.Label2.Text = "Annual Summary and Transmittal of U.S. Information Returns"
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label2.Name = "Label2"
        '
        'Label3
        '
        Me.Label3.AutoSize = False
        Me.Label3.Location = New System.Drawing.Point(196, 23)
        Me.Label3.Size = New System.Drawing.Size(420, 14)
        Me.Label3.Text = "Department of the Treasury - Internal Revenue Service"
        Me.Label3.Name = "Label3"
        '
        'Label4
        '
        Me.Label4.AutoSize = False
        Me.Label4.Location = New System.Drawing.Point(630, 5)
        Me.Label4.Size = New System.Drawing.Size(160, 14)
        Me.Label4.Text = "OMB No. 1545-0108"
        Me.Label4.Name = "Label4"
        '
        'lblInstruction
        '
        Me.lblInstruction.AutoSize = False
        Me.lblInstruction.Location = New System.Drawing.Point(630, 23)
        Me.lblInstruction.Size = New System.Drawing.Size(160, 14)
        Me.lblInstruction.Text = "Form 1096 instructions"
        Me.lblInstruction.ForeColor = System.Drawing.Color.Blue
        Me.lblInstruction.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblInstruction.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline)
        Me.lblInstruction.Name = "lblInstruction"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.lbFilerName)
        Me.Panel2.Controls.Add(Me.txtFilerEntityName1)
        Me.Panel2.Controls.Add(Me.txtFilerEntityName2)
        Me.Panel2.Controls.Add(Me.lbAddress)
        Me.Panel2.Controls.Add(Me.txtFilerAddressLine1)
        Me.Panel2.Controls.Add(Me.txtFilerAddressLine2)
        Me.Panel2.Controls.Add(Me.lbCityStateZip)
        Me.Panel2.Controls.Add(Me.txtFilerAddressCityStateZip)
        Me.Panel2.Location = New System.Drawing.Point(0, 48)
        Me.Panel2.Size = New System.Drawing.Size(490, 156)
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Name = "Panel2"
        '
        'lbFilerName
        '
        Me.lbFilerName.AutoSize = False
        Me.lbFilerName.Location = New System.Drawing.Point(4, 2)
        Me.lbFilerName.Size = New System.Drawing.Size(490, 14)
        Me.lbFilerName.Text = "FILER'S name"
        Me.lbFilerName.Name = "lbFilerName"
        '
        'txtFilerEntityName1
        '
        Me.txtFilerEntityName1.Location = New System.Drawing.Point(4, 17)
        Me.txtFilerEntityName1.Size = New System.Drawing.Size(480, 20)
        Me.txtFilerEntityName1.ReadOnly = True
        Me.txtFilerEntityName1.Name = "txtFilerEntityName1"
        Me.txtFilerEntityName1.TabIndex = 0
        '
        'txtFilerEntityName2
        '
        Me.txtFilerEntityName2.Location = New System.Drawing.Point(4, 39)
        Me.txtFilerEntityName2.Size = New System.Drawing.Size(480, 20)
        Me.txtFilerEntityName2.ReadOnly = True
        Me.txtFilerEntityName2.Name = "txtFilerEntityName2"
        Me.txtFilerEntityName2.TabIndex = 1
        '
        'lbAddress
        '
        Me.lbAddress.AutoSize = False
        Me.lbAddress.Location = New System.Drawing.Point(4, 61)
        Me.lbAddress.Size = New System.Drawing.Size(480, 14)
        Me.lbAddress.Text = "Street address (including room or suite number)"
        Me.lbAddress.Name = "lbAddress"
        '
        'txtFilerAddressLine1
        '
        Me.txtFilerAddressLine1.Location = New System.Drawing.Point(4, 76)
        Me.txtFilerAddressLine1.Size = New System.Drawing.Size(480, 20)
        Me.txtFilerAddressLine1.ReadOnly = True
        Me.txtFilerAddressLine1.Name = "txtFilerAddressLine1"
        Me.txtFilerAddressLine1.TabIndex = 2
        '
        'txtFilerAddressLine2
        '
        Me.txtFilerAddressLine2.Location = New System.Drawing.Point(4, 98)
        Me.txtFilerAddressLine2.Size = New System.Drawing.Size(480, 20)
        Me.txtFilerAddressLine2.ReadOnly = True
        Me.txtFilerAddressLine2.Name = "txtFilerAddressLine2"
        Me.txtFilerAddressLine2.TabIndex = 3
        '
        'lbCityStateZip
        '
        Me.lbCityStateZip.AutoSize = False
        Me.lbCityStateZip.Location = New System.Drawing.Point(4, 119)
        Me.lbCityStateZip.Size = New System.Drawing.Size(480, 12)
        Me.lbCityStateZip.Text = "City or town, state or province, country, and ZIP or foreign postal code"
        Me.lbCityStateZip.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.lbCityStateZip.Name = "lbCityStateZip"
        '
        'txtFilerAddressCityStateZip
        '
        Me.txtFilerAddressCityStateZip.Location = New System.Drawing.Point(4, 132)
        Me.txtFilerAddressCityStateZip.Size = New System.Drawing.Size(480, 20)
        Me.txtFilerAddressCityStateZip.ReadOnly = True
        Me.txtFilerAddressCityStateZip.Name = "txtFilerAddressCityStateZip"
        Me.txtFilerAddressCityStateZip.TabIndex = 4
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.lbContactName)
        Me.Panel3.Controls.Add(Me.txtPersonName)
        Me.Panel3.Controls.Add(Me.lbPhone)
        Me.Panel3.Controls.Add(Me.txtPhone)
        Me.Panel3.Controls.Add(Me.lbEmail)
        Me.Panel3.Controls.Add(Me.txtEmailAddress)
        Me.Panel3.Controls.Add(Me.lbFax)
        Me.Panel3.Controls.Add(Me.txtFaxNum)
        Me.Panel3.Location = New System.Drawing.Point(0, 206)
        Me.Panel3.Size = New System.Drawing.Size(490, 92)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Name = "Panel3"
        '
        'lbContactName
        '
        Me.lbContactName.AutoSize = False
        Me.lbContactName.Location = New System.Drawing.Point(4, 2)
        Me.lbContactName.Size = New System.Drawing.Size(240, 14)
        Me.lbContactName.Text = "Name of person to contact"
        Me.lbContactName.Name = "lbContactName"
        '
        'txtPersonName
        '
        Me.txtPersonName.Location = New System.Drawing.Point(4, 17)
        Me.txtPersonName.Size = New System.Drawing.Size(235, 20)
        Me.txtPersonName.MaxLength = 40
        Me.txtPersonName.Name = "txtPersonName"
        Me.txtPersonName.TabIndex = 5
        '
        'lbPhone
        '
        Me.lbPhone.AutoSize = False
        Me.lbPhone.Location = New System.Drawing.Point(245, 2)
        Me.lbPhone.Size = New System.Drawing.Size(235, 14)
        Me.lbPhone.Text = "Telephone number"
        Me.lbPhone.Name = "lbPhone"
        '
        'txtPhone
        '
        Me.txtPhone.Location = New System.Drawing.Point(245, 17)
        Me.txtPhone.Size = New System.Drawing.Size(235, 20)
        Me.txtPhone.MaxLength = 20
        Me.txtPhone.Name = "txtPhone"
        Me.txtPhone.TabIndex = 6
        '
        'lbEmail
        '
        Me.lbEmail.AutoSize = False
        Me.lbEmail.Location = New System.Drawing.Point(4, 46)
        Me.lbEmail.Size = New System.Drawing.Size(240, 14)
        Me.lbEmail.Text = "Email address"
        Me.lbEmail.Name = "lbEmail"
        '
        'txtEmailAddress
        '
        Me.txtEmailAddress.Location = New System.Drawing.Point(4, 61)
        Me.txtEmailAddress.Size = New System.Drawing.Size(235, 20)
        Me.txtEmailAddress.MaxLength = 100
        Me.txtEmailAddress.Name = "txtEmailAddress"
        Me.txtEmailAddress.TabIndex = 7
        '
        'lbFax
        '
        Me.lbFax.AutoSize = False
        Me.lbFax.Location = New System.Drawing.Point(245, 46)
        Me.lbFax.Size = New System.Drawing.Size(235, 14)
        Me.lbFax.Text = "Fax number"
        Me.lbFax.Name = "lbFax"
        '
        'txtFaxNum
        '
        Me.txtFaxNum.Location = New System.Drawing.Point(245, 61)
        Me.txtFaxNum.Size = New System.Drawing.Size(235, 20)
        Me.txtFaxNum.MaxLength = 20
        Me.txtFaxNum.Name = "txtFaxNum"
        Me.txtFaxNum.TabIndex = 8
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.Label9)
        Me.Panel4.Controls.Add(Me.Panel14)
        Me.Panel4.Controls.Add(Me.Panel15)
        Me.Panel4.Controls.Add(Me.Panel16)
        Me.Panel4.Controls.Add(Me.Panel17)
        Me.Panel4.Controls.Add(Me.Panel18)
        Me.Panel4.Controls.Add(Me.Panel19)
        Me.Panel4.Controls.Add(Me.Panel21)
        Me.Panel4.Controls.Add(Me.Panel22)
        Me.Panel4.Controls.Add(Me.Label8)
        Me.Panel4.Controls.Add(Me.Label6)
        Me.Panel4.Controls.Add(Me.Label5)
        Me.Panel4.Location = New System.Drawing.Point(494, 48)
        Me.Panel4.Size = New System.Drawing.Size(306, 250)
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Name = "Panel4"
        '
        'Label9
        '
        Me.Label9.AutoSize = False
        Me.Label9.Location = New System.Drawing.Point(4, 4)
        Me.Label9.Size = New System.Drawing.Size(296, 16)
        Me.Label9.Text = "For Official Use Only"
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label9.Name = "Label9"
        '
        'Panel14
        '
        Me.Panel14.Location = New System.Drawing.Point(10, 26)
        Me.Panel14.Size = New System.Drawing.Size(68, 30)
        Me.Panel14.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel14.Name = "Panel14"
        '
        'Panel15
        '
        Me.Panel15.Location = New System.Drawing.Point(82, 26)
        Me.Panel15.Size = New System.Drawing.Size(68, 30)
        Me.Panel15.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel15.Name = "Panel15"
        '
        'Panel16
        '
        Me.Panel16.Location = New System.Drawing.Point(154, 26)
        Me.Panel16.Size = New System.Drawing.Size(68, 30)
        Me.Panel16.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel16.Name = "Panel16"
        '
        'Panel17
        '
        Me.Panel17.Location = New System.Drawing.Point(226, 26)
        Me.Panel17.Size = New System.Drawing.Size(68, 30)
        Me.Panel17.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel17.Name = "Panel17"
        '
        'Panel18
        '
        Me.Panel18.Location = New System.Drawing.Point(10, 60)
        Me.Panel18.Size = New System.Drawing.Size(68, 30)
        Me.Panel18.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel18.Name = "Panel18"
        '
        'Panel19
        '
        Me.Panel19.Location = New System.Drawing.Point(82, 60)
        Me.Panel19.Size = New System.Drawing.Size(68, 30)
        Me.Panel19.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel19.Name = "Panel19"
        '
        'Panel21
        '
        Me.Panel21.Location = New System.Drawing.Point(154, 60)
        Me.Panel21.Size = New System.Drawing.Size(68, 30)
        Me.Panel21.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel21.Name = "Panel21"
        '
        'Panel22
        '
        Me.Panel22.Location = New System.Drawing.Point(226, 60)
        Me.Panel22.Size = New System.Drawing.Size(68, 30)
        Me.Panel22.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel22.Name = "Panel22"
        '
        'Label8
        '
        Me.Label8.AutoSize = False
        Me.Label8.Location = New System.Drawing.Point(4, 100)
        Me.Label8.Size = New System.Drawing.Size(296, 16)
        Me.Label8.Text = "Do Not Staple"
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label8.Name = "Label8"
        '
        'Label6
        '
        Me.Label6.AutoSize = False
        Me.Label6.Location = New System.Drawing.Point(4, 122)
        Me.Label6.Size = New System.Drawing.Size(296, 60)
        Me.Label6.Text = "Send this form with Copy A of the forms it transmits to the Internal Revenue Service Center of the filer's state. A separate Form 1096 goes with each type of form."
        Me.Label6.Name = "Label6"
        '
        'Label5
        '
        Me.Label5.AutoSize = False
        Me.Label5.Location = New System.Drawing.Point(4, 186)
        Me.Label5.Size = New System.Drawing.Size(296, 56)
        Me.Label5.Text = "Enter the filer's name, address, TIN and contact as they appear on the forms. Boxes 3, 4 and 5 total the forms of the type checked below."
        Me.Label5.Name = "Label5"
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.Panel8)
        Me.Panel6.Controls.Add(Me.Panel9)
        Me.Panel6.Controls.Add(Me.Panel10)
        Me.Panel6.Controls.Add(Me.Panel11)
        Me.Panel6.Controls.Add(Me.Panel12)
        Me.Panel6.Location = New System.Drawing.Point(0, 300)
        Me.Panel6.Size = New System.Drawing.Size(800, 50)
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel6.Name = "Panel6"
        '
        'Panel8
        '
        Me.Panel8.Controls.Add(Me.lbEIN)
        Me.Panel8.Controls.Add(Me.txtTaxpayerNo)
        Me.Panel8.Location = New System.Drawing.Point(1, 1)
        Me.Panel8.Size = New System.Drawing.Size(158, 46)
        Me.Panel8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel8.Name = "Panel8"
        '
        'lbEIN
        '
        Me.lbEIN.AutoSize = False
        Me.lbEIN.Location = New System.Drawing.Point(2, 1)
        Me.lbEIN.Size = New System.Drawing.Size(152, 14)
        Me.lbEIN.Text = "1 Employer identification number"
        Me.lbEIN.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.lbEIN.Name = "lbEIN"
        '
        'txtTaxpayerNo
        '
        Me.txtTaxpayerNo.Location = New System.Drawing.Point(2, 20)
        Me.txtTaxpayerNo.Size = New System.Drawing.Size(150, 20)
        Me.txtTaxpayerNo.ReadOnly = True
        Me.txtTaxpayerNo.Name = "txtTaxpayerNo"
        Me.txtTaxpayerNo.TabIndex = 9
        '
        'Panel9
        '
        Me.Panel9.Controls.Add(Me.lbSSN)
        Me.Panel9.Controls.Add(Me.txtSSN)
        Me.Panel9.Location = New System.Drawing.Point(160, 1)
        Me.Panel9.Size = New System.Drawing.Size(158, 46)
        Me.Panel9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel9.Name = "Panel9"
        '
        'lbSSN
        '
        Me.lbSSN.AutoSize = False
        Me.lbSSN.Location = New System.Drawing.Point(2, 1)
        Me.lbSSN.Size = New System.Drawing.Size(152, 14)
        Me.lbSSN.Text = "2 Social security number"
        Me.lbSSN.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.lbSSN.Name = "lbSSN"
        '
        'txtSSN
        '
        Me.txtSSN.Location = New System.Drawing.Point(2, 20)
        Me.txtSSN.Size = New System.Drawing.Size(150, 20)
        Me.txtSSN.ReadOnly = True
        Me.txtSSN.Name = "txtSSN"
        Me.txtSSN.TabIndex = 10
        '
        'Panel10
        '
        Me.Panel10.Controls.Add(Me.lbTotalForms)
        Me.Panel10.Controls.Add(Me.txtTotalForm)
        Me.Panel10.Location = New System.Drawing.Point(319, 1)
        Me.Panel10.Size = New System.Drawing.Size(158, 46)
        Me.Panel10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel10.Name = "Panel10"
        '
        'lbTotalForms
        '
        Me.lbTotalForms.AutoSize = False
        Me.lbTotalForms.Location = New System.Drawing.Point(2, 1)
        Me.lbTotalForms.Size = New System.Drawing.Size(152, 14)
        Me.lbTotalForms.Text = "3 Total number of forms"
        Me.lbTotalForms.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.lbTotalForms.Name = "lbTotalForms"
        '
        'txtTotalForm
        '
        Me.txtTotalForm.Location = New System.Drawing.Point(2, 20)
        Me.txtTotalForm.Size = New System.Drawing.Size(150, 20)
        Me.txtTotalForm.ReadOnly = True
        Me.txtTotalForm.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtTotalForm.Name = "txtTotalForm"
        Me.txtTotalForm.TabIndex = 11
        '
        'Panel11
        '
        Me.Panel11.Controls.Add(Me.lbFedTax)
        Me.Panel11.Controls.Add(Me.txtFederal)
        Me.Panel11.Location = New System.Drawing.Point(478, 1)
        Me.Panel11.Size = New System.Drawing.Size(158, 46)
        Me.Panel11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel11.Name = "Panel11"
        '
        'lbFedTax
        '
        Me.lbFedTax.AutoSize = False
        Me.lbFedTax.Location = New System.Drawing.Point(2, 1)
        Me.lbFedTax.Size = New System.Drawing.Size(152, 14)
        Me.lbFedTax.Text = "4 Federal income tax withheld"
        Me.lbFedTax.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.lbFedTax.Name = "lbFedTax"
        '
        'txtFederal
        '
        Me.txtFederal.Location = New System.Drawing.Point(2, 20)
        Me.txtFederal.Size = New System.Drawing.Size(150, 20)
        Me.txtFederal.ReadOnly = True
        Me.txtFederal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtFederal.Name = "txtFederal"
        Me.txtFederal.TabIndex = 12
        '
        'Panel12
        '
        Me.Panel12.Controls.Add(Me.lbTotalAmount)
        Me.Panel12.Controls.Add(Me.txtTotalAmout)
        Me.Panel12.Location = New System.Drawing.Point(637, 1)
        Me.Panel12.Size = New System.Drawing.Size(158, 46)
        Me.Panel12.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel12.Name = "Panel12"
        '
        'lbTotalAmount
        '
        Me.lbTotalAmount.AutoSize = False
        Me.lbTotalAmount.Location = New System.Drawing.Point(2, 1)
        Me.lbTotalAmount.Size = New System.Drawing.Size(152, 14)
        Me.lbTotalAmount.Text = "5 Total amount reported with this Form 1096"
        Me.lbTotalAmount.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.lbTotalAmount.Name = "lbTotalAmount"
        '
        'txtTotalAmout
        '
        Me.txtTotalAmout.Location = New System.Drawing.Point(2, 20)
        Me.txtTotalAmout.Size = New System.Drawing.Size(150, 20)
        Me.txtTotalAmout.ReadOnly = True
        Me.txtTotalAmout.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtTotalAmout.Name = "txtTotalAmout"
        Me.txtTotalAmout.TabIndex = 13
        '
        'Label19
        '
        Me.Label19.AutoSize = False
        Me.Label19.Location = New System.Drawing.Point(0, 354)
        Me.Label19.Size = New System.Drawing.Size(800, 16)
        Me.Label19.Text = "6  Enter an ""X"" in only one box below to indicate the type of form being filed."
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label19.Name = "Label19"
        '
        'Panel31
        '
        Me.Panel31.Controls.Add(Me.Label22)
        Me.Panel31.Controls.Add(Me.IrsFormDataW2g)
        Me.Panel31.Location = New System.Drawing.Point(1, 372)
        Me.Panel31.Size = New System.Drawing.Size(65, 39)
        Me.Panel31.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel31.Name = "Panel31"
        '
        'Label22
        '
        Me.Label22.AutoSize = False
        Me.Label22.Location = New System.Drawing.Point(0, 1)
        Me.Label22.Size = New System.Drawing.Size(63, 16)
        Me.Label22.Text = "W-2G 32"
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label22.Name = "Label22"
        '
        'IrsFormDataW2g
        '
        Me.IrsFormDataW2g.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormDataW2g.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormDataW2g.UseVisualStyleBackColor = True
        Me.IrsFormDataW2g.Name = "IrsFormDataW2g"
        Me.IrsFormDataW2g.TabIndex = 14
        '
        'Panel32
        '
        Me.Panel32.Controls.Add(Me.Label23)
        Me.Panel32.Controls.Add(Me.IrsFormData1097BTC)
        Me.Panel32.Location = New System.Drawing.Point(67, 372)
        Me.Panel32.Size = New System.Drawing.Size(65, 39)
        Me.Panel32.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel32.Name = "Panel32"
        '
        'Label23
        '
        Me.Label23.AutoSize = False
        Me.Label23.Location = New System.Drawing.Point(0, 1)
        Me.Label23.Size = New System.Drawing.Size(63, 16)
        Me.Label23.Text = "1097-BTC 50"
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label23.Name = "Label23"
        '
        'IrsFormData1097BTC
        '
        Me.IrsFormData1097BTC.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1097BTC.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1097BTC.UseVisualStyleBackColor = True
        Me.IrsFormData1097BTC.Name = "IrsFormData1097BTC"
        Me.IrsFormData1097BTC.TabIndex = 15
        '
        'Panel33
        '
        Me.Panel33.Controls.Add(Me.Label24)
        Me.Panel33.Controls.Add(Me.IrsFormData1098)
        Me.Panel33.Location = New System.Drawing.Point(133, 372)
        Me.Panel33.Size = New System.Drawing.Size(65, 39)
        Me.Panel33.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel33.Name = "Panel33"
        '
        'Label24
        '
        Me.Label24.AutoSize = False
        Me.Label24.Location = New System.Drawing.Point(0, 1)
        Me.Label24.Size = New System.Drawing.Size(63, 16)
        Me.Label24.Text = "1098 81"
        Me.Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label24.Name = "Label24"
        '
        'IrsFormData1098
        '
        Me.IrsFormData1098.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1098.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1098.UseVisualStyleBackColor = True
        Me.IrsFormData1098.Name = "IrsFormData1098"
        Me.IrsFormData1098.TabIndex = 16
        '
        'Panel34
        '
        Me.Panel34.Controls.Add(Me.Label25)
        Me.Panel34.Controls.Add(Me.IrsFormData1098C)
        Me.Panel34.Location = New System.Drawing.Point(199, 372)
        Me.Panel34.Size = New System.Drawing.Size(65, 39)
        Me.Panel34.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel34.Name = "Panel34"
        '
        'Label25
        '
        Me.Label25.AutoSize = False
        Me.Label25.Location = New System.Drawing.Point(0, 1)
        Me.Label25.Size = New System.Drawing.Size(63, 16)
        Me.Label25.Text = "1098-C 78"
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label25.Name = "Label25"
        '
        'IrsFormData1098C
        '
        Me.IrsFormData1098C.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1098C.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1098C.UseVisualStyleBackColor = True
        Me.IrsFormData1098C.Name = "IrsFormData1098C"
        Me.IrsFormData1098C.TabIndex = 17
        '
        'Panel45
        '
        Me.Panel45.Controls.Add(Me.Label37)
        Me.Panel45.Controls.Add(Me.IrsFormData1098E)
        Me.Panel45.Location = New System.Drawing.Point(265, 372)
        Me.Panel45.Size = New System.Drawing.Size(65, 39)
        Me.Panel45.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel45.Name = "Panel45"
        '
        'Label37
        '
        Me.Label37.AutoSize = False
        Me.Label37.Location = New System.Drawing.Point(0, 1)
        Me.Label37.Size = New System.Drawing.Size(63, 16)
        Me.Label37.Text = "1098-E 84"
        Me.Label37.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label37.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label37.Name = "Label37"
        '
        'IrsFormData1098E
        '
        Me.IrsFormData1098E.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1098E.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1098E.UseVisualStyleBackColor = True
        Me.IrsFormData1098E.Name = "IrsFormData1098E"
        Me.IrsFormData1098E.TabIndex = 18
        '
        'Panel64
        '
        Me.Panel64.Controls.Add(Me.Label56)
        Me.Panel64.Controls.Add(Me.IrsFormData1098F)
        Me.Panel64.Location = New System.Drawing.Point(331, 372)
        Me.Panel64.Size = New System.Drawing.Size(65, 39)
        Me.Panel64.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel64.Name = "Panel64"
        '
        'Label56
        '
        Me.Label56.AutoSize = False
        Me.Label56.Location = New System.Drawing.Point(0, 1)
        Me.Label56.Size = New System.Drawing.Size(63, 16)
        Me.Label56.Text = "1098-F 03"
        Me.Label56.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label56.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label56.Name = "Label56"
        '
        'IrsFormData1098F
        '
        Me.IrsFormData1098F.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1098F.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1098F.UseVisualStyleBackColor = True
        Me.IrsFormData1098F.Name = "IrsFormData1098F"
        Me.IrsFormData1098F.TabIndex = 19
        '
        'Panel44
        '
        Me.Panel44.Controls.Add(Me.Label36)
        Me.Panel44.Controls.Add(Me.IrsFormData1098Q)
        Me.Panel44.Location = New System.Drawing.Point(397, 372)
        Me.Panel44.Size = New System.Drawing.Size(65, 39)
        Me.Panel44.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel44.Name = "Panel44"
        '
        'Label36
        '
        Me.Label36.AutoSize = False
        Me.Label36.Location = New System.Drawing.Point(0, 1)
        Me.Label36.Size = New System.Drawing.Size(63, 16)
        Me.Label36.Text = "1098-Q 74"
        Me.Label36.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label36.Name = "Label36"
        '
        'IrsFormData1098Q
        '
        Me.IrsFormData1098Q.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1098Q.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1098Q.UseVisualStyleBackColor = True
        Me.IrsFormData1098Q.Name = "IrsFormData1098Q"
        Me.IrsFormData1098Q.TabIndex = 20
        '
        'Panel51
        '
        Me.Panel51.Controls.Add(Me.Label43)
        Me.Panel51.Controls.Add(Me.IrsFormData1098t)
        Me.Panel51.Location = New System.Drawing.Point(463, 372)
        Me.Panel51.Size = New System.Drawing.Size(65, 39)
        Me.Panel51.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel51.Name = "Panel51"
        '
        'Label43
        '
        Me.Label43.AutoSize = False
        Me.Label43.Location = New System.Drawing.Point(0, 1)
        Me.Label43.Size = New System.Drawing.Size(63, 16)
        Me.Label43.Text = "1098-T 83"
        Me.Label43.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label43.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label43.Name = "Label43"
        '
        'IrsFormData1098t
        '
        Me.IrsFormData1098t.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1098t.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1098t.UseVisualStyleBackColor = True
        Me.IrsFormData1098t.Name = "IrsFormData1098t"
        Me.IrsFormData1098t.TabIndex = 21
        '
        'Panel35
        '
        Me.Panel35.Controls.Add(Me.Label27)
        Me.Panel35.Controls.Add(Me.IrsFormData1099A)
        Me.Panel35.Location = New System.Drawing.Point(529, 372)
        Me.Panel35.Size = New System.Drawing.Size(65, 39)
        Me.Panel35.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel35.Name = "Panel35"
        '
        'Label27
        '
        Me.Label27.AutoSize = False
        Me.Label27.Location = New System.Drawing.Point(0, 1)
        Me.Label27.Size = New System.Drawing.Size(63, 16)
        Me.Label27.Text = "1099-A 80"
        Me.Label27.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label27.Name = "Label27"
        '
        'IrsFormData1099A
        '
        Me.IrsFormData1099A.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1099A.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1099A.UseVisualStyleBackColor = True
        Me.IrsFormData1099A.Name = "IrsFormData1099A"
        Me.IrsFormData1099A.TabIndex = 22
        '
        'Panel48
        '
        Me.Panel48.Controls.Add(Me.Label40)
        Me.Panel48.Controls.Add(Me.IrsFormData1099b)
        Me.Panel48.Location = New System.Drawing.Point(595, 372)
        Me.Panel48.Size = New System.Drawing.Size(65, 39)
        Me.Panel48.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel48.Name = "Panel48"
        '
        'Label40
        '
        Me.Label40.AutoSize = False
        Me.Label40.Location = New System.Drawing.Point(0, 1)
        Me.Label40.Size = New System.Drawing.Size(63, 16)
        Me.Label40.Text = "1099-B 79"
        Me.Label40.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label40.Name = "Label40"
        '
        'IrsFormData1099b
        '
        Me.IrsFormData1099b.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1099b.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1099b.UseVisualStyleBackColor = True
        Me.IrsFormData1099b.Name = "IrsFormData1099b"
        Me.IrsFormData1099b.TabIndex = 23
        '
        'Panel49
        '
        Me.Panel49.Controls.Add(Me.Label41)
        Me.Panel49.Controls.Add(Me.IrsFormData1099c)
        Me.Panel49.Location = New System.Drawing.Point(661, 372)
        Me.Panel49.Size = New System.Drawing.Size(65, 39)
        Me.Panel49.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel49.Name = "Panel49"
        '
        'Label41
        '
        Me.Label41.AutoSize = False
        Me.Label41.Location = New System.Drawing.Point(0, 1)
        Me.Label41.Size = New System.Drawing.Size(63, 16)
        Me.Label41.Text = "1099-C 85"
        Me.Label41.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label41.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label41.Name = "Label41"
        '
        'IrsFormData1099c
        '
        Me.IrsFormData1099c.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1099c.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1099c.UseVisualStyleBackColor = True
        Me.IrsFormData1099c.Name = "IrsFormData1099c"
        Me.IrsFormData1099c.TabIndex = 24
        '
        'Panel50
        '
        Me.Panel50.Controls.Add(Me.Label42)
        Me.Panel50.Controls.Add(Me.IrsFormData1099Cap)
        Me.Panel50.Location = New System.Drawing.Point(727, 372)
        Me.Panel50.Size = New System.Drawing.Size(65, 39)
        Me.Panel50.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel50.Name = "Panel50"
        '
        'Label42
        '
        Me.Label42.AutoSize = False
        Me.Label42.Location = New System.Drawing.Point(0, 1)
        Me.Label42.Size = New System.Drawing.Size(63, 16)
        Me.Label42.Text = "1099-CAP 73"
        Me.Label42.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label42.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label42.Name = "Label42"
        '
        'IrsFormData1099Cap
        '
        Me.IrsFormData1099Cap.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1099Cap.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1099Cap.UseVisualStyleBackColor = True
        Me.IrsFormData1099Cap.Name = "IrsFormData1099Cap"
        Me.IrsFormData1099Cap.TabIndex = 25
        '
        'Panel40
        '
        Me.Panel40.Controls.Add(Me.Label32)
        Me.Panel40.Controls.Add(Me.IrsFormData1099Div)
        Me.Panel40.Location = New System.Drawing.Point(1, 412)
        Me.Panel40.Size = New System.Drawing.Size(65, 39)
        Me.Panel40.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel40.Name = "Panel40"
        '
        'Label32
        '
        Me.Label32.AutoSize = False
        Me.Label32.Location = New System.Drawing.Point(0, 1)
        Me.Label32.Size = New System.Drawing.Size(63, 16)
        Me.Label32.Text = "1099-DIV 91"
        Me.Label32.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label32.Name = "Label32"
        '
        'IrsFormData1099Div
        '
        Me.IrsFormData1099Div.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1099Div.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1099Div.UseVisualStyleBackColor = True
        Me.IrsFormData1099Div.Name = "IrsFormData1099Div"
        Me.IrsFormData1099Div.TabIndex = 26
        '
        'Panel41
        '
        Me.Panel41.Controls.Add(Me.Label33)
        Me.Panel41.Controls.Add(Me.IrsFormData1099G)
        Me.Panel41.Location = New System.Drawing.Point(67, 412)
        Me.Panel41.Size = New System.Drawing.Size(65, 39)
        Me.Panel41.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel41.Name = "Panel41"
        '
        'Label33
        '
        Me.Label33.AutoSize = False
        Me.Label33.Location = New System.Drawing.Point(0, 1)
        Me.Label33.Size = New System.Drawing.Size(63, 16)
        Me.Label33.Text = "1099-G 86"
        Me.Label33.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label33.Name = "Label33"
        '
        'IrsFormData1099G
        '
        Me.IrsFormData1099G.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1099G.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1099G.UseVisualStyleBackColor = True
        Me.IrsFormData1099G.Name = "IrsFormData1099G"
        Me.IrsFormData1099G.TabIndex = 27
        '
        'Panel42
        '
        Me.Panel42.Controls.Add(Me.Label34)
        Me.Panel42.Controls.Add(Me.IrsFormData1099Int)
        Me.Panel42.Location = New System.Drawing.Point(133, 412)
        Me.Panel42.Size = New System.Drawing.Size(65, 39)
        Me.Panel42.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel42.Name = "Panel42"
        '
        'Label34
        '
        Me.Label34.AutoSize = False
        Me.Label34.Location = New System.Drawing.Point(0, 1)
        Me.Label34.Size = New System.Drawing.Size(63, 16)
        Me.Label34.Text = "1099-INT 92"
        Me.Label34.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label34.Name = "Label34"
        '
        'IrsFormData1099Int
        '
        Me.IrsFormData1099Int.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1099Int.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1099Int.UseVisualStyleBackColor = True
        Me.IrsFormData1099Int.Name = "IrsFormData1099Int"
        Me.IrsFormData1099Int.TabIndex = 28
        '
        'Panel43
        '
        Me.Panel43.Controls.Add(Me.Label35)
        Me.Panel43.Controls.Add(Me.IrsFormData1099K)
        Me.Panel43.Location = New System.Drawing.Point(199, 412)
        Me.Panel43.Size = New System.Drawing.Size(65, 39)
        Me.Panel43.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel43.Name = "Panel43"
        '
        'Label35
        '
        Me.Label35.AutoSize = False
        Me.Label35.Location = New System.Drawing.Point(0, 1)
        Me.Label35.Size = New System.Drawing.Size(63, 16)
        Me.Label35.Text = "1099-K 10"
        Me.Label35.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label35.Name = "Label35"
        '
        'IrsFormData1099K
        '
        Me.IrsFormData1099K.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1099K.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1099K.UseVisualStyleBackColor = True
        Me.IrsFormData1099K.Name = "IrsFormData1099K"
        Me.IrsFormData1099K.TabIndex = 29
        '
        'Panel62
        '
        Me.Panel62.Controls.Add(Me.Label54)
        Me.Panel62.Controls.Add(Me.IrsFormData1099LS)
        Me.Panel62.Location = New System.Drawing.Point(265, 412)
        Me.Panel62.Size = New System.Drawing.Size(65, 39)
        Me.Panel62.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel62.Name = "Panel62"
        '
        'Label54
        '
        Me.Label54.AutoSize = False
        Me.Label54.Location = New System.Drawing.Point(0, 1)
        Me.Label54.Size = New System.Drawing.Size(63, 16)
        Me.Label54.Text = "1099-LS 16"
        Me.Label54.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label54.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label54.Name = "Label54"
        '
        'IrsFormData1099LS
        '
        Me.IrsFormData1099LS.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1099LS.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1099LS.UseVisualStyleBackColor = True
        Me.IrsFormData1099LS.Name = "IrsFormData1099LS"
        Me.IrsFormData1099LS.TabIndex = 30
        '
        'Panel60
        '
        Me.Panel60.Controls.Add(Me.Label52)
        Me.Panel60.Controls.Add(Me.IrsFormData1099Ltc)
        Me.Panel60.Location = New System.Drawing.Point(331, 412)
        Me.Panel60.Size = New System.Drawing.Size(65, 39)
        Me.Panel60.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel60.Name = "Panel60"
        '
        'Label52
        '
        Me.Label52.AutoSize = False
        Me.Label52.Location = New System.Drawing.Point(0, 1)
        Me.Label52.Size = New System.Drawing.Size(63, 16)
        Me.Label52.Text = "1099-LTC 93"
        Me.Label52.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label52.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label52.Name = "Label52"
        '
        'IrsFormData1099Ltc
        '
        Me.IrsFormData1099Ltc.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1099Ltc.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1099Ltc.UseVisualStyleBackColor = True
        Me.IrsFormData1099Ltc.Name = "IrsFormData1099Ltc"
        Me.IrsFormData1099Ltc.TabIndex = 31
        '
        'Panel59
        '
        Me.Panel59.Controls.Add(Me.Label51)
        Me.Panel59.Controls.Add(Me.IrsFormData1099Misc)
        Me.Panel59.Location = New System.Drawing.Point(397, 412)
        Me.Panel59.Size = New System.Drawing.Size(65, 39)
        Me.Panel59.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel59.Name = "Panel59"
        '
        'Label51
        '
        Me.Label51.AutoSize = False
        Me.Label51.Location = New System.Drawing.Point(0, 1)
        Me.Label51.Size = New System.Drawing.Size(63, 16)
        Me.Label51.Text = "1099-MISC 95"
        Me.Label51.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label51.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label51.Name = "Label51"
        '
        'IrsFormData1099Misc
        '
        Me.IrsFormData1099Misc.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1099Misc.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1099Misc.UseVisualStyleBackColor = True
        Me.IrsFormData1099Misc.Name = "IrsFormData1099Misc"
        Me.IrsFormData1099Misc.TabIndex = 32
        '
        'Panel58
        '
        Me.Panel58.Controls.Add(Me.Label55)
        Me.Panel58.Controls.Add(Me.IrsFormData1099Nec)
        Me.Panel58.Location = New System.Drawing.Point(463, 412)
        Me.Panel58.Size = New System.Drawing.Size(65, 39)
        Me.Panel58.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel58.Name = "Panel58"
        '
        'Label55
        '
        Me.Label55.AutoSize = False
        Me.Label55.Location = New System.Drawing.Point(0, 1)
        Me.Label55.Size = New System.Drawing.Size(63, 16)
        Me.Label55.Text = "1099-NEC 71"
        Me.Label55.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label55.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label55.Name = "Label55"
        '
        'IrsFormData1099Nec
        '
        Me.IrsFormData1099Nec.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1099Nec.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1099Nec.UseVisualStyleBackColor = True
        Me.IrsFormData1099Nec.Name = "IrsFormData1099Nec"
        Me.IrsFormData1099Nec.TabIndex = 33
        '
        'Panel57
        '
        Me.Panel57.Controls.Add(Me.Label50)
        Me.Panel57.Controls.Add(Me.IrsFormData1099Oid)
        Me.Panel57.Location = New System.Drawing.Point(529, 412)
        Me.Panel57.Size = New System.Drawing.Size(65, 39)
        Me.Panel57.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel57.Name = "Panel57"
        '
        'Label50
        '
        Me.Label50.AutoSize = False
        Me.Label50.Location = New System.Drawing.Point(0, 1)
        Me.Label50.Size = New System.Drawing.Size(63, 16)
        Me.Label50.Text = "1099-OID 96"
        Me.Label50.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label50.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label50.Name = "Label50"
        '
        'IrsFormData1099Oid
        '
        Me.IrsFormData1099Oid.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1099Oid.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1099Oid.UseVisualStyleBackColor = True
        Me.IrsFormData1099Oid.Name = "IrsFormData1099Oid"
        Me.IrsFormData1099Oid.TabIndex = 34
        '
        'Panel56
        '
        Me.Panel56.Controls.Add(Me.Label49)
        Me.Panel56.Controls.Add(Me.IrsFormData1099Patr)
        Me.Panel56.Location = New System.Drawing.Point(595, 412)
        Me.Panel56.Size = New System.Drawing.Size(65, 39)
        Me.Panel56.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel56.Name = "Panel56"
        '
        'Label49
        '
        Me.Label49.AutoSize = False
        Me.Label49.Location = New System.Drawing.Point(0, 1)
        Me.Label49.Size = New System.Drawing.Size(63, 16)
        Me.Label49.Text = "1099-PATR 97"
        Me.Label49.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label49.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label49.Name = "Label49"
        '
        'IrsFormData1099Patr
        '
        Me.IrsFormData1099Patr.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1099Patr.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1099Patr.UseVisualStyleBackColor = True
        Me.IrsFormData1099Patr.Name = "IrsFormData1099Patr"
        Me.IrsFormData1099Patr.TabIndex = 35
        '
        'Panel55
        '
        Me.Panel55.Controls.Add(Me.Label29)
        Me.Panel55.Controls.Add(Me.IrsFormData1099Q)
        Me.Panel55.Location = New System.Drawing.Point(661, 412)
        Me.Panel55.Size = New System.Drawing.Size(65, 39)
        Me.Panel55.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel55.Name = "Panel55"
        '
        'Label29
        '
        Me.Label29.AutoSize = False
        Me.Label29.Location = New System.Drawing.Point(0, 1)
        Me.Label29.Size = New System.Drawing.Size(63, 16)
        Me.Label29.Text = "1099-Q 31"
        Me.Label29.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label29.Name = "Label29"
        '
        'IrsFormData1099Q
        '
        Me.IrsFormData1099Q.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1099Q.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1099Q.UseVisualStyleBackColor = True
        Me.IrsFormData1099Q.Name = "IrsFormData1099Q"
        Me.IrsFormData1099Q.TabIndex = 36
        '
        'Panel54
        '
        Me.Panel54.Controls.Add(Me.Label38)
        Me.Panel54.Controls.Add(Me.IrsFormData1099QA)
        Me.Panel54.Location = New System.Drawing.Point(727, 412)
        Me.Panel54.Size = New System.Drawing.Size(65, 39)
        Me.Panel54.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel54.Name = "Panel54"
        '
        'Label38
        '
        Me.Label38.AutoSize = False
        Me.Label38.Location = New System.Drawing.Point(0, 1)
        Me.Label38.Size = New System.Drawing.Size(63, 16)
        Me.Label38.Text = "1099-QA 1A"
        Me.Label38.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label38.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label38.Name = "Label38"
        '
        'IrsFormData1099QA
        '
        Me.IrsFormData1099QA.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1099QA.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1099QA.UseVisualStyleBackColor = True
        Me.IrsFormData1099QA.Name = "IrsFormData1099QA"
        Me.IrsFormData1099QA.TabIndex = 37
        '
        'Panel53
        '
        Me.Panel53.Controls.Add(Me.Label31)
        Me.Panel53.Controls.Add(Me.IrsFormData1099R)
        Me.Panel53.Location = New System.Drawing.Point(1, 452)
        Me.Panel53.Size = New System.Drawing.Size(65, 39)
        Me.Panel53.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel53.Name = "Panel53"
        '
        'Label31
        '
        Me.Label31.AutoSize = False
        Me.Label31.Location = New System.Drawing.Point(0, 1)
        Me.Label31.Size = New System.Drawing.Size(63, 16)
        Me.Label31.Text = "1099-R 98"
        Me.Label31.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label31.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label31.Name = "Label31"
        '
        'IrsFormData1099R
        '
        Me.IrsFormData1099R.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1099R.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1099R.UseVisualStyleBackColor = True
        Me.IrsFormData1099R.Name = "IrsFormData1099R"
        Me.IrsFormData1099R.TabIndex = 38
        '
        'Panel52
        '
        Me.Panel52.Controls.Add(Me.Label28)
        Me.Panel52.Controls.Add(Me.IrsFormData1099S)
        Me.Panel52.Location = New System.Drawing.Point(67, 452)
        Me.Panel52.Size = New System.Drawing.Size(65, 39)
        Me.Panel52.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel52.Name = "Panel52"
        '
        'Label28
        '
        Me.Label28.AutoSize = False
        Me.Label28.Location = New System.Drawing.Point(0, 1)
        Me.Label28.Size = New System.Drawing.Size(63, 16)
        Me.Label28.Text = "1099-S 75"
        Me.Label28.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label28.Name = "Label28"
        '
        'IrsFormData1099S
        '
        Me.IrsFormData1099S.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1099S.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1099S.UseVisualStyleBackColor = True
        Me.IrsFormData1099S.Name = "IrsFormData1099S"
        Me.IrsFormData1099S.TabIndex = 39
        '
        'Panel47
        '
        Me.Panel47.Controls.Add(Me.Label47)
        Me.Panel47.Controls.Add(Me.IrsFormData1099Sa)
        Me.Panel47.Location = New System.Drawing.Point(133, 452)
        Me.Panel47.Size = New System.Drawing.Size(65, 39)
        Me.Panel47.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel47.Name = "Panel47"
        '
        'Label47
        '
        Me.Label47.AutoSize = False
        Me.Label47.Location = New System.Drawing.Point(0, 1)
        Me.Label47.Size = New System.Drawing.Size(63, 16)
        Me.Label47.Text = "1099-SA 94"
        Me.Label47.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label47.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label47.Name = "Label47"
        '
        'IrsFormData1099Sa
        '
        Me.IrsFormData1099Sa.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1099Sa.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1099Sa.UseVisualStyleBackColor = True
        Me.IrsFormData1099Sa.Name = "IrsFormData1099Sa"
        Me.IrsFormData1099Sa.TabIndex = 40
        '
        'Panel46
        '
        Me.Panel46.Controls.Add(Me.Label7)
        Me.Panel46.Controls.Add(Me.IrsFormData1099SB)
        Me.Panel46.Location = New System.Drawing.Point(199, 452)
        Me.Panel46.Size = New System.Drawing.Size(65, 39)
        Me.Panel46.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel46.Name = "Panel46"
        '
        'Label7
        '
        Me.Label7.AutoSize = False
        Me.Label7.Location = New System.Drawing.Point(0, 1)
        Me.Label7.Size = New System.Drawing.Size(63, 16)
        Me.Label7.Text = "1099-SB 43"
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label7.Name = "Label7"
        '
        'IrsFormData1099SB
        '
        Me.IrsFormData1099SB.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData1099SB.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData1099SB.UseVisualStyleBackColor = True
        Me.IrsFormData1099SB.Name = "IrsFormData1099SB"
        Me.IrsFormData1099SB.TabIndex = 41
        '
        'Panel39
        '
        Me.Panel39.Controls.Add(Me.Label44)
        Me.Panel39.Controls.Add(Me.IrsFormData3921)
        Me.Panel39.Location = New System.Drawing.Point(265, 452)
        Me.Panel39.Size = New System.Drawing.Size(65, 39)
        Me.Panel39.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel39.Name = "Panel39"
        '
        'Label44
        '
        Me.Label44.AutoSize = False
        Me.Label44.Location = New System.Drawing.Point(0, 1)
        Me.Label44.Size = New System.Drawing.Size(63, 16)
        Me.Label44.Text = "3921 25"
        Me.Label44.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label44.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label44.Name = "Label44"
        '
        'IrsFormData3921
        '
        Me.IrsFormData3921.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData3921.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData3921.UseVisualStyleBackColor = True
        Me.IrsFormData3921.Name = "IrsFormData3921"
        Me.IrsFormData3921.TabIndex = 42
        '
        'Panel38
        '
        Me.Panel38.Controls.Add(Me.Label39)
        Me.Panel38.Controls.Add(Me.IrsFormData3922)
        Me.Panel38.Location = New System.Drawing.Point(331, 452)
        Me.Panel38.Size = New System.Drawing.Size(65, 39)
        Me.Panel38.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel38.Name = "Panel38"
        '
        'Label39
        '
        Me.Label39.AutoSize = False
        Me.Label39.Location = New System.Drawing.Point(0, 1)
        Me.Label39.Size = New System.Drawing.Size(63, 16)
        Me.Label39.Text = "3922 26"
        Me.Label39.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label39.Name = "Label39"
        '
        'IrsFormData3922
        '
        Me.IrsFormData3922.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData3922.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData3922.UseVisualStyleBackColor = True
        Me.IrsFormData3922.Name = "IrsFormData3922"
        Me.IrsFormData3922.TabIndex = 43
        '
        'Panel37
        '
        Me.Panel37.Controls.Add(Me.Label30)
        Me.Panel37.Controls.Add(Me.IrsFormData5498)
        Me.Panel37.Location = New System.Drawing.Point(397, 452)
        Me.Panel37.Size = New System.Drawing.Size(65, 39)
        Me.Panel37.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel37.Name = "Panel37"
        '
        'Label30
        '
        Me.Label30.AutoSize = False
        Me.Label30.Location = New System.Drawing.Point(0, 1)
        Me.Label30.Size = New System.Drawing.Size(63, 16)
        Me.Label30.Text = "5498 28"
        Me.Label30.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label30.Name = "Label30"
        '
        'IrsFormData5498
        '
        Me.IrsFormData5498.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData5498.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData5498.UseVisualStyleBackColor = True
        Me.IrsFormData5498.Name = "IrsFormData5498"
        Me.IrsFormData5498.TabIndex = 44
        '
        'Panel36
        '
        Me.Panel36.Controls.Add(Me.Label45)
        Me.Panel36.Controls.Add(Me.IrsFormData5498Esa)
        Me.Panel36.Location = New System.Drawing.Point(463, 452)
        Me.Panel36.Size = New System.Drawing.Size(65, 39)
        Me.Panel36.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel36.Name = "Panel36"
        '
        'Label45
        '
        Me.Label45.AutoSize = False
        Me.Label45.Location = New System.Drawing.Point(0, 1)
        Me.Label45.Size = New System.Drawing.Size(63, 16)
        Me.Label45.Text = "5498-ESA 72"
        Me.Label45.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label45.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label45.Name = "Label45"
        '
        'IrsFormData5498Esa
        '
        Me.IrsFormData5498Esa.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData5498Esa.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData5498Esa.UseVisualStyleBackColor = True
        Me.IrsFormData5498Esa.Name = "IrsFormData5498Esa"
        Me.IrsFormData5498Esa.TabIndex = 45
        '
        'Panel63
        '
        Me.Panel63.Controls.Add(Me.Label48)
        Me.Panel63.Controls.Add(Me.IrsFormData5498QA)
        Me.Panel63.Location = New System.Drawing.Point(529, 452)
        Me.Panel63.Size = New System.Drawing.Size(65, 39)
        Me.Panel63.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel63.Name = "Panel63"
        '
        'Label48
        '
        Me.Label48.AutoSize = False
        Me.Label48.Location = New System.Drawing.Point(0, 1)
        Me.Label48.Size = New System.Drawing.Size(63, 16)
        Me.Label48.Text = "5498-QA 2A"
        Me.Label48.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label48.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label48.Name = "Label48"
        '
        'IrsFormData5498QA
        '
        Me.IrsFormData5498QA.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData5498QA.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData5498QA.UseVisualStyleBackColor = True
        Me.IrsFormData5498QA.Name = "IrsFormData5498QA"
        Me.IrsFormData5498QA.TabIndex = 46
        '
        'Panel61
        '
        Me.Panel61.Controls.Add(Me.Label46)
        Me.Panel61.Controls.Add(Me.IrsFormData5498Sa)
        Me.Panel61.Location = New System.Drawing.Point(595, 452)
        Me.Panel61.Size = New System.Drawing.Size(65, 39)
        Me.Panel61.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel61.Name = "Panel61"
        '
        'Label46
        '
        Me.Label46.AutoSize = False
        Me.Label46.Location = New System.Drawing.Point(0, 1)
        Me.Label46.Size = New System.Drawing.Size(63, 16)
        Me.Label46.Text = "5498-SA 27"
        Me.Label46.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label46.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label46.Name = "Label46"
        '
        'IrsFormData5498Sa
        '
        Me.IrsFormData5498Sa.Location = New System.Drawing.Point(23, 18)
        Me.IrsFormData5498Sa.Size = New System.Drawing.Size(18, 18)
        Me.IrsFormData5498Sa.UseVisualStyleBackColor = True
        Me.IrsFormData5498Sa.Name = "IrsFormData5498Sa"
        Me.IrsFormData5498Sa.TabIndex = 47
        '
        'Label57
        '
        Me.Label57.AutoSize = False
        Me.Label57.Location = New System.Drawing.Point(664, 494)
        Me.Label57.Size = New System.Drawing.Size(136, 16)
        Me.Label57.Text = "Form 1096 (2021)"
        Me.Label57.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label57.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label57.Name = "Label57"
        '
        'Panel13
        '
        Me.Panel13.Controls.Add(Me.Label20)
        Me.Panel13.Controls.Add(Me.Label10)
        Me.Panel13.Controls.Add(Me.Panel23)
        Me.Panel13.Controls.Add(Me.Label11)
        Me.Panel13.Controls.Add(Me.Panel24)
        Me.Panel13.Controls.Add(Me.Label12)
        Me.Panel13.Controls.Add(Me.Panel25)
        Me.Panel13.Location = New System.Drawing.Point(0, 514)
        Me.Panel13.Size = New System.Drawing.Size(800, 62)
        Me.Panel13.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel13.Name = "Panel13"
        '
        'Label20
        '
        Me.Label20.AutoSize = False
        Me.Label20.Location = New System.Drawing.Point(4, 2)
        Me.Label20.Size = New System.Drawing.Size(790, 26)
        Me.Label20.Text = "Under penalties of perjury, I declare that I have examined this return and accompanying documents and, to the best of my knowledge and belief, they are true, correct, and complete."
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label20.Name = "Label20"
        '
        'Label10
        '
        Me.Label10.AutoSize = False
        Me.Label10.Location = New System.Drawing.Point(4, 36)
        Me.Label10.Size = New System.Drawing.Size(90, 14)
        Me.Label10.Text = "Signature"
        Me.Label10.Name = "Label10"
        '
        'Panel23
        '
        Me.Panel23.Location = New System.Drawing.Point(96, 48)
        Me.Panel23.Size = New System.Drawing.Size(290, 1)
        Me.Panel23.BackColor = System.Drawing.Color.Black
        Me.Panel23.Name = "Panel23"
        '
        'Label11
        '
        Me.Label11.AutoSize = False
        Me.Label11.Location = New System.Drawing.Point(394, 36)
        Me.Label11.Size = New System.Drawing.Size(40, 14)
        Me.Label11.Text = "Title"
        Me.Label11.Name = "Label11"
        '
        'Panel24
        '
        Me.Panel24.Location = New System.Drawing.Point(436, 48)
        Me.Panel24.Size = New System.Drawing.Size(200, 1)
        Me.Panel24.BackColor = System.Drawing.Color.Black
        Me.Panel24.Name = "Panel24"
        '
        'Label12
        '
        Me.Label12.AutoSize = False
        Me.Label12.Location = New System.Drawing.Point(644, 36)
        Me.Label12.Size = New System.Drawing.Size(40, 14)
        Me.Label12.Text = "Date"
        Me.Label12.Name = "Label12"
        '
        'Panel25
        '
        Me.Panel25.Location = New System.Drawing.Point(686, 48)
        Me.Panel25.Size = New System.Drawing.Size(106, 1)
        Me.Panel25.BackColor = System.Drawing.Color.Black
        Me.Panel25.Name = "Panel25"
        '
        'Label18
        '
        Me.Label18.AutoSize = False
        Me.Label18.Location = New System.Drawing.Point(0, 580)
        Me.Label18.Size = New System.Drawing.Size(560, 14)
        Me.Label18.Text = "Return this entire page to the Internal Revenue Service. Photocopies are not acceptable."
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label18.Name = "Label18"
        '
        'Label53
        '
        Me.Label53.AutoSize = False
        Me.Label53.Location = New System.Drawing.Point(560, 580)
        Me.Label53.Size = New System.Drawing.Size(120, 14)
        Me.Label53.Text = "Cat. No. 14400O"
        Me.Label53.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label53.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label53.Name = "Label53"
        '
        'Panel26
        '
        Me.Panel26.Location = New System.Drawing.Point(0, 46)
        Me.Panel26.Size = New System.Drawing.Size(800, 1)
        Me.Panel26.BackColor = System.Drawing.Color.Gray
        Me.Panel26.Name = "Panel26"
        '
        'Panel27
        '
        Me.Panel27.Location = New System.Drawing.Point(0, 298)
        Me.Panel27.Size = New System.Drawing.Size(800, 1)
        Me.Panel27.BackColor = System.Drawing.Color.Gray
        Me.Panel27.Name = "Panel27"
        '
        'Panel28
        '
        Me.Panel28.Location = New System.Drawing.Point(0, 352)
        Me.Panel28.Size = New System.Drawing.Size(800, 1)
        Me.Panel28.BackColor = System.Drawing.Color.Gray
        Me.Panel28.Name = "Panel28"
        '
        'Panel29
        '
        Me.Panel29.Location = New System.Drawing.Point(0, 370)
        Me.Panel29.Size = New System.Drawing.Size(800, 1)
        Me.Panel29.BackColor = System.Drawing.Color.Gray
        Me.Panel29.Name = "Panel29"
        '
        'Panel30
        '
        Me.Panel30.Location = New System.Drawing.Point(0, 512)
        Me.Panel30.Size = New System.Drawing.Size(800, 1)
        Me.Panel30.BackColor = System.Drawing.Color.Gray
        Me.Panel30.Name = "Panel30"
        '
        'Panel5
        '
        Me.Panel5.Location = New System.Drawing.Point(492, 48)
        Me.Panel5.Size = New System.Drawing.Size(1, 250)
        Me.Panel5.BackColor = System.Drawing.Color.Gray
        Me.Panel5.Name = "Panel5"
        '
        'IrsForm1096Uc
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Panel6)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.Panel31)
        Me.Controls.Add(Me.Panel32)
        Me.Controls.Add(Me.Panel33)
        Me.Controls.Add(Me.Panel34)
        Me.Controls.Add(Me.Panel45)
        Me.Controls.Add(Me.Panel64)
        Me.Controls.Add(Me.Panel44)
        Me.Controls.Add(Me.Panel51)
        Me.Controls.Add(Me.Panel35)
        Me.Controls.Add(Me.Panel48)
        Me.Controls.Add(Me.Panel49)
        Me.Controls.Add(Me.Panel50)
        Me.Controls.Add(Me.Panel40)
        Me.Controls.Add(Me.Panel41)
        Me.Controls.Add(Me.Panel42)
        Me.Controls.Add(Me.Panel43)
        Me.Controls.Add(Me.Panel62)
        Me.Controls.Add(Me.Panel60)
        Me.Controls.Add(Me.Panel59)
        Me.Controls.Add(Me.Panel58)
        Me.Controls.Add(Me.Panel57)
        Me.Controls.Add(Me.Panel56)
        Me.Controls.Add(Me.Panel55)
        Me.Controls.Add(Me.Panel54)
        Me.Controls.Add(Me.Panel53)
        Me.Controls.Add(Me.Panel52)
        Me.Controls.Add(Me.Panel47)
        Me.Controls.Add(Me.Panel46)
        Me.Controls.Add(Me.Panel39)
        Me.Controls.Add(Me.Panel38)
        Me.Controls.Add(Me.Panel37)
        Me.Controls.Add(Me.Panel36)
        Me.Controls.Add(Me.Panel63)
        Me.Controls.Add(Me.Panel61)
        Me.Controls.Add(Me.Label57)
        Me.Controls.Add(Me.Panel13)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.Label53)
        Me.Controls.Add(Me.Panel26)
        Me.Controls.Add(Me.Panel27)
        Me.Controls.Add(Me.Panel28)
        Me.Controls.Add(Me.Panel29)
        Me.Controls.Add(Me.Panel30)
        Me.Controls.Add(Me.Panel5)
        Me.Name = "IrsForm1096Uc"
        Me.Size = New System.Drawing.Size(802, 598)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.Panel8.ResumeLayout(False)
        Me.Panel8.PerformLayout()
        Me.Panel9.ResumeLayout(False)
        Me.Panel9.PerformLayout()
        Me.Panel10.ResumeLayout(False)
        Me.Panel10.PerformLayout()
        Me.Panel11.ResumeLayout(False)
        Me.Panel11.PerformLayout()
        Me.Panel12.ResumeLayout(False)
        Me.Panel12.PerformLayout()
        Me.Panel31.ResumeLayout(False)
        Me.Panel31.PerformLayout()
        Me.Panel32.ResumeLayout(False)
        Me.Panel32.PerformLayout()
        Me.Panel33.ResumeLayout(False)
        Me.Panel33.PerformLayout()
        Me.Panel34.ResumeLayout(False)
        Me.Panel34.PerformLayout()
        Me.Panel45.ResumeLayout(False)
        Me.Panel45.PerformLayout()
        Me.Panel64.ResumeLayout(False)
        Me.Panel64.PerformLayout()
        Me.Panel44.ResumeLayout(False)
        Me.Panel44.PerformLayout()
        Me.Panel51.ResumeLayout(False)
        Me.Panel51.PerformLayout()
        Me.Panel35.ResumeLayout(False)
        Me.Panel35.PerformLayout()
        Me.Panel48.ResumeLayout(False)
        Me.Panel48.PerformLayout()
        Me.Panel49.ResumeLayout(False)
        Me.Panel49.PerformLayout()
        Me.Panel50.ResumeLayout(False)
        Me.Panel50.PerformLayout()
        Me.Panel40.ResumeLayout(False)
        Me.Panel40.PerformLayout()
        Me.Panel41.ResumeLayout(False)
        Me.Panel41.PerformLayout()
        Me.Panel42.ResumeLayout(False)
        Me.Panel42.PerformLayout()
        Me.Panel43.ResumeLayout(False)
        Me.Panel43.PerformLayout()
        Me.Panel62.ResumeLayout(False)
        Me.Panel62.PerformLayout()
        Me.Panel60.ResumeLayout(False)
        Me.Panel60.PerformLayout()
        Me.Panel59.ResumeLayout(False)
        Me.Panel59.PerformLayout()
        Me.Panel58.ResumeLayout(False)
        Me.Panel58.PerformLayout()
        Me.Panel57.ResumeLayout(False)
        Me.Panel57.PerformLayout()
        Me.Panel56.ResumeLayout(False)
        Me.Panel56.PerformLayout()
        Me.Panel55.ResumeLayout(False)
        Me.Panel55.PerformLayout()
        Me.Panel54.ResumeLayout(False)
        Me.Panel54.PerformLayout()
        Me.Panel53.ResumeLayout(False)
        Me.Panel53.PerformLayout()
        Me.Panel52.ResumeLayout(False)
        Me.Panel52.PerformLayout()
        Me.Panel47.ResumeLayout(False)
        Me.Panel47.PerformLayout()
        Me.Panel46.ResumeLayout(False)
        Me.Panel46.PerformLayout()
        Me.Panel39.ResumeLayout(False)
        Me.Panel39.PerformLayout()
        Me.Panel38.ResumeLayout(False)
        Me.Panel38.PerformLayout()
        Me.Panel37.ResumeLayout(False)
        Me.Panel37.PerformLayout()
        Me.Panel36.ResumeLayout(False)
        Me.Panel36.PerformLayout()
        Me.Panel63.ResumeLayout(False)
        Me.Panel63.PerformLayout()
        Me.Panel61.ResumeLayout(False)
        Me.Panel61.PerformLayout()
        Me.Panel13.ResumeLayout(False)
        Me.Panel13.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
