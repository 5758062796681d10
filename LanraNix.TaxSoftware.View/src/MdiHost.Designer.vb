Partial Class MdiHost
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MdiHost))
        Me.MainCommonDialogSave = New System.Windows.Forms.SaveFileDialog()
        Me.MainCommonDialogOpen = New System.Windows.Forms.OpenFileDialog()
        Me.MainCommonDialogPreview = New System.Windows.Forms.PrintPreviewDialog()
        Me.MainCommonDialogPrint = New System.Drawing.Printing.PrintDocument()
        Me.MainMenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuData = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuManageFilersAndRecipients = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPayeeErr = New System.Windows.Forms.ToolStripMenuItem()
        Me.FTECalculator = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTaxForm = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEmpForms = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuW2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuW3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.LSLmnuSepTax1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuW2c = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuW3C = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSepTax6 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuNonEmpForm = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1098 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1098E = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1098T = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSepTax1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu1099A = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1099B = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1099C = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1099Cap = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1099Div = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1099G = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1099Int = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1099Ltc = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1099misc = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1099nec = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1099Oid = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1099Patr = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1099Q = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1099R = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1099S = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1099Sa = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSepTax2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuW2g = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSepTax3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu3921 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu3922 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSepTax4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu5498 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu5498Esa = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu5498sa = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSepTax5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu1096 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSepTax7 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuACA = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1095B = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1094B = New System.Windows.Forms.ToolStripMenuItem()
        Me.LSLmnuSepTaxACA = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu1095C = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1094C = New System.Windows.Forms.ToolStripMenuItem()
        Me.acaMnu1095B = New System.Windows.Forms.ToolStripMenuItem()
        Me.acaMnu1095C = New System.Windows.Forms.ToolStripMenuItem()
        Me.acaMnu1094B = New System.Windows.Forms.ToolStripMenuItem()
        Me.acaMnu1094C = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrint = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTaxPrint = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEfile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEfileAccount = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuElectronicFiling = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEfileProgress = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEfiledStatus = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEfileSite = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEfileSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBenefit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuReports = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPayerInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMaster = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPayerRecipients = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSummary = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTotals = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMaintenance = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBakRes = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDivider1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuImportLastYear = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuImportCurrentYear = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDivider2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTaxPrinter = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExportPayerList = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDivider3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuUpdate = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDivider4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuRegister = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDivider5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuUpgradeToXL = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUserGuide = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTutorial = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVideo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuInstructions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeadlines = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRequest = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAboutEfileAcct = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAboutTaxSoftware = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopup1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItemEmp = New System.Windows.Forms.ToolStripMenuItem()
        Me.popupW2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.popupW3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.popupW2c = New System.Windows.Forms.ToolStripMenuItem()
        Me.popupW3c = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemNonEmp = New System.Windows.Forms.ToolStripMenuItem()
        Me.popup1098 = New System.Windows.Forms.ToolStripMenuItem()
        Me.popup1098E = New System.Windows.Forms.ToolStripMenuItem()
        Me.popup1098T = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.popup1099A = New System.Windows.Forms.ToolStripMenuItem()
        Me.popup1099B = New System.Windows.Forms.ToolStripMenuItem()
        Me.popup1099C = New System.Windows.Forms.ToolStripMenuItem()
        Me.popup1099Cap = New System.Windows.Forms.ToolStripMenuItem()
        Me.popup1099Div = New System.Windows.Forms.ToolStripMenuItem()
        Me.popup1099G = New System.Windows.Forms.ToolStripMenuItem()
        Me.popup1099Int = New System.Windows.Forms.ToolStripMenuItem()
        Me.popup1099Ltc = New System.Windows.Forms.ToolStripMenuItem()
        Me.popup1099Misc = New System.Windows.Forms.ToolStripMenuItem()
        Me.popup1099Nec = New System.Windows.Forms.ToolStripMenuItem()
        Me.popup1099Oid = New System.Windows.Forms.ToolStripMenuItem()
        Me.popup1099Patr = New System.Windows.Forms.ToolStripMenuItem()
        Me.popup1099Q = New System.Windows.Forms.ToolStripMenuItem()
        Me.popup1099R = New System.Windows.Forms.ToolStripMenuItem()
        Me.popup1099S = New System.Windows.Forms.ToolStripMenuItem()
        Me.popup1099Sa = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.popupW2g = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.popup3921 = New System.Windows.Forms.ToolStripMenuItem()
        Me.popup3922 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.popup5498 = New System.Windows.Forms.ToolStripMenuItem()
        Me.popup5498Esa = New System.Windows.Forms.ToolStripMenuItem()
        Me.popup5498Sa = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.popup1096 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemACA = New System.Windows.Forms.ToolStripMenuItem()
        Me.popup1095B = New System.Windows.Forms.ToolStripMenuItem()
        Me.popup1094B = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.popup1095C = New System.Windows.Forms.ToolStripMenuItem()
        Me.popup1094C = New System.Windows.Forms.ToolStripMenuItem()
        Me.Timer = New System.Windows.Forms.Timer(Me.components)
        Me.picQuickHelp = New System.Windows.Forms.PictureBox()
        Me.MainMenuStrip1.SuspendLayout()
        Me.mnuPopup1.SuspendLayout()
        CType(Me.picQuickHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainCommonDialogOpen
        '
        Me.MainCommonDialogOpen.FileName = "OpenFileDialog1"
        '
        'MainCommonDialogPreview
        '
        Me.MainCommonDialogPreview.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.MainCommonDialogPreview.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.MainCommonDialogPreview.ClientSize = New System.Drawing.Size(400, 300)
        Me.MainCommonDialogPreview.Enabled = True
        Me.MainCommonDialogPreview.Icon = CType(resources.GetObject("MainCommonDialogPreview.Icon"), System.Drawing.Icon)
        Me.MainCommonDialogPreview.Name = "MainCommonDialogPreview"
        Me.MainCommonDialogPreview.Visible = False
        '
        'MainMenuStrip1
        '
        Me.MainMenuStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.MainMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuData, Me.FTECalculator, Me.mnuTaxForm, Me.mnuPrint, Me.mnuEfile, Me.mnuReports, Me.mnuMaintenance, Me.mnuHelp})
        Me.MainMenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MainMenuStrip1.Name = "MainMenuStrip1"
        Me.MainMenuStrip1.Padding = New System.Windows.Forms.Padding(7, 2, 0, 2)
        Me.MainMenuStrip1.Size = New System.Drawing.Size(1060, 28)
        Me.MainMenuStrip1.TabIndex = 8
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuExit})
        Me.mnuFile.MergeAction = System.Windows.Forms.MergeAction.Remove
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.ShowShortcutKeys = False
        Me.mnuFile.Size = New System.Drawing.Size(44, 24)
        Me.mnuFile.Text = "File"
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Size = New System.Drawing.Size(108, 26)
        Me.mnuExit.Text = "Exit"
        '
        'mnuData
        '
        Me.mnuData.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuManageFilersAndRecipients, Me.mnuPayeeErr})
        Me.mnuData.MergeAction = System.Windows.Forms.MergeAction.Remove
        Me.mnuData.Name = "mnuData"
        Me.mnuData.Size = New System.Drawing.Size(150, 24)
        Me.mnuData.Text = "Payers && Recipients"
        '
        'mnuManageFilersAndRecipients
        '
        Me.mnuManageFilersAndRecipients.Name = "mnuManageFilersAndRecipients"
        Me.mnuManageFilersAndRecipients.Size = New System.Drawing.Size(271, 26)
        Me.mnuManageFilersAndRecipients.Text = "Manage Payers && Recipients"
        '
        'mnuPayeeErr
        '
        Me.mnuPayeeErr.Name = "mnuPayeeErr"
        Me.mnuPayeeErr.Size = New System.Drawing.Size(271, 26)
        Me.mnuPayeeErr.Text = "View Import Error List"
        '
        'FTECalculator
        '
        Me.FTECalculator.Name = "FTECalculator"
        Me.FTECalculator.Size = New System.Drawing.Size(115, 24)
        Me.FTECalculator.Text = "FTE Calculator"
        '
        'mnuTaxForm
        '
        Me.mnuTaxForm.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuEmpForms, Me.mnuSepTax6, Me.mnuNonEmpForm, Me.mnuSepTax7, Me.mnuACA, Me.acaMnu1095B, Me.acaMnu1095C, Me.acaMnu1094B, Me.acaMnu1094C})
        Me.mnuTaxForm.MergeAction = System.Windows.Forms.MergeAction.Remove
        Me.mnuTaxForm.Name = "mnuTaxForm"
        Me.mnuTaxForm.Size = New System.Drawing.Size(86, 24)
        Me.mnuTaxForm.Text = "Tax Forms"
        '
        'mnuEmpForms
        '
        Me.mnuEmpForms.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuW2, Me.mnuW3, Me.LSLmnuSepTax1, Me.mnuW2c, Me.mnuW3C})
        Me.mnuEmpForms.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnuEmpForms.Name = "mnuEmpForms"
        Me.mnuEmpForms.Size = New System.Drawing.Size(303, 26)
        Me.mnuEmpForms.Text = "Employee Forms"
        '
        'mnuW2
        '
        Me.mnuW2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuW2.Name = "mnuW2"
        Me.mnuW2.Size = New System.Drawing.Size(121, 26)
        Me.mnuW2.Text = "W-2"
        Me.mnuW2.ToolTipText = resources.GetString("mnuW2.ToolTipText")
        '
        'mnuW3
        '
        Me.mnuW3.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnuW3.Name = "mnuW3"
        Me.mnuW3.Size = New System.Drawing.Size(121, 26)
        Me.mnuW3.Text = "W-3"
        Me.mnuW3.ToolTipText = "Anyone required to file Form W-2 must file Form W-3 to transmit Copy A of Forms " &
    "W-2. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Make a copy of Form W-3; keep it and Copy D (For Employer) " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "of Forms W-2 with your records f" &
    "or 4 years." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'LSLmnuSepTax1
        '
        Me.LSLmnuSepTax1.Name = "LSLmnuSepTax1"
        Me.LSLmnuSepTax1.Size = New System.Drawing.Size(118, 6)
        '
        'mnuW2c
        '
        Me.mnuW2c.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnuW2c.Name = "mnuW2c"
        Me.mnuW2c.Size = New System.Drawing.Size(121, 26)
        Me.mnuW2c.Text = "W-2C"
        Me.mnuW2c.ToolTipText = "This is a corrected Form W-2, Wage and Tax Statement," & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(or Form W-2AS, W-2CM, W-2GU, W-2VI or W-2c) for the tax" &
    " year shown in box c.  " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This form can't be e-f" &
    "iled through the software." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'mnuW3C
        '
        Me.mnuW3C.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnuW3C.Name = "mnuW3C"
        Me.mnuW3C.Size = New System.Drawing.Size(121, 26)
        Me.mnuW3C.Text = "W-3C"
        Me.mnuW3C.ToolTipText = resources.GetString("mnuW3C.ToolTipText")
        '
        'mnuSepTax6
        '
        Me.mnuSepTax6.Name = "mnuSepTax6"
        Me.mnuSepTax6.Size = New System.Drawing.Size(300, 6)
        '
        'mnuNonEmpForm
        '
        Me.mnuNonEmpForm.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu1098, Me.mnu1098E, Me.mnu1098T, Me.mnuSepTax1, Me.mnu1099A, Me.mnu1099B, Me.mnu1099C, Me.mnu1099Cap, Me.mnu1099Div, Me.mnu1099G, Me.mnu1099Int, Me.mnu1099Ltc, Me.mnu1099misc, Me.mnu1099nec, Me.mnu1099Oid, Me.mnu1099Patr, Me.mnu1099Q, Me.mnu1099R, Me.mnu1099S, Me.mnu1099Sa, Me.mnuSepTax2, Me.mnuW2g, Me.mnuSepTax3, Me.mnu3921, Me.mnu3922, Me.mnuSepTax4, Me.mnu5498, Me.mnu5498Esa, Me.mnu5498sa, Me.mnuSepTax5, Me.mnu1096})
        Me.mnuNonEmpForm.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnuNonEmpForm.Name = "mnuNonEmpForm"
        Me.mnuNonEmpForm.Size = New System.Drawing.Size(303, 26)
        Me.mnuNonEmpForm.Text = "Nonemployee Forms"
        '
        'mnu1098
        '
        Me.mnu1098.AutoToolTip = True
        Me.mnu1098.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu1098.Name = "mnu1098"
        Me.mnu1098.Size = New System.Drawing.Size(156, 26)
        Me.mnu1098.Text = "1098"
        Me.mnu1098.ToolTipText = resources.GetString("mnu1098.ToolTipText")
        '
        'mnu1098E
        '
        Me.mnu1098E.AutoToolTip = True
        Me.mnu1098E.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu1098E.Name = "mnu1098E"
        Me.mnu1098E.Size = New System.Drawing.Size(156, 26)
        Me.mnu1098E.Text = "1098-E"
        Me.mnu1098E.ToolTipText = resources.GetString("mnu1098E.ToolTipText")
        '
        'mnu1098T
        '
        Me.mnu1098T.AutoToolTip = True
        Me.mnu1098T.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu1098T.Name = "mnu1098T"
        Me.mnu1098T.Size = New System.Drawing.Size(156, 26)
        Me.mnu1098T.Text = "1098-T"
        Me.mnu1098T.ToolTipText = resources.GetString("mnu1098T.ToolTipText")
        '
        'mnuSepTax1
        '
        Me.mnuSepTax1.Name = "mnuSepTax1"
        Me.mnuSepTax1.Size = New System.Drawing.Size(153, 6)
        '
        'mnu1099A
        '
        Me.mnu1099A.AutoToolTip = True
        Me.mnu1099A.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu1099A.Name = "mnu1099A"
        Me.mnu1099A.Size = New System.Drawing.Size(156, 26)
        Me.mnu1099A.Text = "1099-A"
        Me.mnu1099A.ToolTipText = resources.GetString("mnu1099A.ToolTipText")
        '
        'mnu1099B
        '
        Me.mnu1099B.AutoToolTip = True
        Me.mnu1099B.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu1099B.Name = "mnu1099B"
        Me.mnu1099B.Size = New System.Drawing.Size(156, 26)
        Me.mnu1099B.Text = "1099-B"
        Me.mnu1099B.ToolTipText = resources.GetString("mnu1099B.ToolTipText")
        '
        'mnu1099C
        '
        Me.mnu1099C.AutoToolTip = True
        Me.mnu1099C.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu1099C.Name = "mnu1099C"
        Me.mnu1099C.Size = New System.Drawing.Size(156, 26)
        Me.mnu1099C.Text = "1099-C"
        Me.mnu1099C.ToolTipText = resources.GetString("mnu1099C.ToolTipText")
        '
        'mnu1099Cap
        '
        Me.mnu1099Cap.AutoToolTip = True
        Me.mnu1099Cap.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu1099Cap.Name = "mnu1099Cap"
        Me.mnu1099Cap.Size = New System.Drawing.Size(156, 26)
        Me.mnu1099Cap.Text = "1099-CAP"
        Me.mnu1099Cap.ToolTipText = resources.GetString("mnu1099Cap.ToolTipText")
        '
        'mnu1099Div
        '
        Me.mnu1099Div.AutoToolTip = True
        Me.mnu1099Div.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu1099Div.Name = "mnu1099Div"
        Me.mnu1099Div.Size = New System.Drawing.Size(156, 26)
        Me.mnu1099Div.Text = "1099-DIV"
        Me.mnu1099Div.ToolTipText = resources.GetString("mnu1099Div.ToolTipText")
        '
        'mnu1099G
        '
        Me.mnu1099G.AutoToolTip = True
        Me.mnu1099G.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu1099G.Name = "mnu1099G"
        Me.mnu1099G.Size = New System.Drawing.Size(156, 26)
        Me.mnu1099G.Text = "1099-G"
        Me.mnu1099G.ToolTipText = resources.GetString("mnu1099G.ToolTipText")
        '
        'mnu1099Int
        '
        Me.mnu1099Int.AutoToolTip = True
        Me.mnu1099Int.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu1099Int.Name = "mnu1099Int"
        Me.mnu1099Int.Size = New System.Drawing.Size(156, 26)
        Me.mnu1099Int.Text = "1099-INT"
        Me.mnu1099Int.ToolTipText = "Use Form 1099-INT, Interest Income, " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "to report interest paid to each person to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "whom you have paid at le" &
    "ast $10 of interest " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "during the year. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This form can be e-file" &
    "d through the software." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'mnu1099Ltc
        '
        Me.mnu1099Ltc.AutoToolTip = True
        Me.mnu1099Ltc.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu1099Ltc.Name = "mnu1099Ltc"
        Me.mnu1099Ltc.Size = New System.Drawing.Size(156, 26)
        Me.mnu1099Ltc.Text = "1099-LTC"
        Me.mnu1099Ltc.ToolTipText = "Use Form 1099-LTC, Long-Term Care and Accelerated Death Benefits," & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & " if you pay any long-term care bene" &
    "fits." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & " " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This form can't be e-filed throu" &
    "gh the software." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'mnu1099misc
        '
        Me.mnu1099misc.AutoToolTip = True
        Me.mnu1099misc.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu1099misc.Name = "mnu1099misc"
        Me.mnu1099misc.Size = New System.Drawing.Size(156, 26)
        Me.mnu1099misc.Text = "1099-MISC"
        Me.mnu1099misc.ToolTipText = resources.GetString("mnu1099misc.ToolTipText")
        '
        'mnu1099nec
        '
        Me.mnu1099nec.AutoToolTip = True
        Me.mnu1099nec.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu1099nec.Name = "mnu1099nec"
        Me.mnu1099nec.Size = New System.Drawing.Size(156, 26)
        Me.mnu1099nec.Text = "1099-NEC"
        Me.mnu1099nec.ToolTipText = "Use form 1099-NEC to report nonemployee compensation " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "that a person, or company receives in 2021. " &
    Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This form can be e-filed through the soft" &
    "ware." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'mnu1099Oid
        '
        Me.mnu1099Oid.AutoToolTip = True
        Me.mnu1099Oid.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu1099Oid.Name = "mnu1099Oid"
        Me.mnu1099Oid.Size = New System.Drawing.Size(156, 26)
        Me.mnu1099Oid.Text = "1099-OID"
        Me.mnu1099Oid.ToolTipText = resources.GetString("mnu1099Oid.ToolTipText")
        '
        'mnu1099Patr
        '
        Me.mnu1099Patr.AutoToolTip = True
        Me.mnu1099Patr.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu1099Patr.Name = "mnu1099Patr"
        Me.mnu1099Patr.Size = New System.Drawing.Size(156, 26)
        Me.mnu1099Patr.Text = "1099-PATR"
        Me.mnu1099Patr.ToolTipText = resources.GetString("mnu1099Patr.ToolTipText")
        '
        'mnu1099Q
        '
        Me.mnu1099Q.AutoToolTip = True
        Me.mnu1099Q.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu1099Q.Name = "mnu1099Q"
        Me.mnu1099Q.Size = New System.Drawing.Size(156, 26)
        Me.mnu1099Q.Text = "1099-Q"
        Me.mnu1099Q.ToolTipText = resources.GetString("mnu1099Q.ToolTipText")
        '
        'mnu1099R
        '
        Me.mnu1099R.AutoToolTip = True
        Me.mnu1099R.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu1099R.Name = "mnu1099R"
        Me.mnu1099R.Size = New System.Drawing.Size(156, 26)
        Me.mnu1099R.Text = "1099-R"
        Me.mnu1099R.ToolTipText = resources.GetString("mnu1099R.ToolTipText")
        '
        'mnu1099S
        '
        Me.mnu1099S.AutoToolTip = True
        Me.mnu1099S.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu1099S.Name = "mnu1099S"
        Me.mnu1099S.Size = New System.Drawing.Size(156, 26)
        Me.mnu1099S.Text = "1099-S"
        Me.mnu1099S.ToolTipText = resources.GetString("mnu1099S.ToolTipText")
        '
        'mnu1099Sa
        '
        Me.mnu1099Sa.AutoToolTip = True
        Me.mnu1099Sa.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu1099Sa.Name = "mnu1099Sa"
        Me.mnu1099Sa.Size = New System.Drawing.Size(156, 26)
        Me.mnu1099Sa.Text = "1099-SA"
        Me.mnu1099Sa.ToolTipText = resources.GetString("mnu1099Sa.ToolTipText")
        '
        'mnuSepTax2
        '
        Me.mnuSepTax2.Name = "mnuSepTax2"
        Me.mnuSepTax2.Size = New System.Drawing.Size(153, 6)
        '
        'mnuW2g
        '
        Me.mnuW2g.AutoToolTip = True
        Me.mnuW2g.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnuW2g.Name = "mnuW2g"
        Me.mnuW2g.Size = New System.Drawing.Size(156, 26)
        Me.mnuW2g.Text = "W-2G"
        Me.mnuW2g.ToolTipText = resources.GetString("mnuW2g.ToolTipText")
        '
        'mnuSepTax3
        '
        Me.mnuSepTax3.Name = "mnuSepTax3"
        Me.mnuSepTax3.Size = New System.Drawing.Size(153, 6)
        '
        'mnu3921
        '
        Me.mnu3921.AutoToolTip = True
        Me.mnu3921.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu3921.Name = "mnu3921"
        Me.mnu3921.Size = New System.Drawing.Size(156, 26)
        Me.mnu3921.Text = "3921"
        Me.mnu3921.ToolTipText = resources.GetString("mnu3921.ToolTipText")
        '
        'mnu3922
        '
        Me.mnu3922.AutoToolTip = True
        Me.mnu3922.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu3922.Name = "mnu3922"
        Me.mnu3922.Size = New System.Drawing.Size(156, 26)
        Me.mnu3922.Text = "3922"
        Me.mnu3922.ToolTipText = resources.GetString("mnu3922.ToolTipText")
        '
        'mnuSepTax4
        '
        Me.mnuSepTax4.Name = "mnuSepTax4"
        Me.mnuSepTax4.Size = New System.Drawing.Size(153, 6)
        '
        'mnu5498
        '
        Me.mnu5498.AutoToolTip = True
        Me.mnu5498.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu5498.Name = "mnu5498"
        Me.mnu5498.Size = New System.Drawing.Size(156, 26)
        Me.mnu5498.Text = "5498"
        Me.mnu5498.ToolTipText = resources.GetString("mnu5498.ToolTipText")
        '
        'mnu5498Esa
        '
        Me.mnu5498Esa.AutoToolTip = True
        Me.mnu5498Esa.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu5498Esa.Name = "mnu5498Esa"
        Me.mnu5498Esa.Size = New System.Drawing.Size(156, 26)
        Me.mnu5498Esa.Text = "5498-ESA"
        Me.mnu5498Esa.ToolTipText = resources.GetString("mnu5498Esa.ToolTipText")
        '
        'mnu5498sa
        '
        Me.mnu5498sa.AutoToolTip = True
        Me.mnu5498sa.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu5498sa.Name = "mnu5498sa"
        Me.mnu5498sa.Size = New System.Drawing.Size(156, 26)
        Me.mnu5498sa.Text = "5498-SA"
        Me.mnu5498sa.ToolTipText = resources.GetString("mnu5498sa.ToolTipText")
        '
        'mnuSepTax5
        '
        Me.mnuSepTax5.Name = "mnuSepTax5"
        Me.mnuSepTax5.Size = New System.Drawing.Size(153, 6)
        '
        'mnu1096
        '
        Me.mnu1096.AutoToolTip = True
        Me.mnu1096.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu1096.Name = "mnu1096"
        Me.mnu1096.Size = New System.Drawing.Size(156, 26)
        Me.mnu1096.Text = "1096"
        Me.mnu1096.ToolTipText = "Use this form to transmit paper Forms 1097, 1098, " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "1099, 3921, 3922, 5498, and W-2G to the IRS." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'mnuSepTax7
        '
        Me.mnuSepTax7.Name = "mnuSepTax7"
        Me.mnuSepTax7.Size = New System.Drawing.Size(300, 6)
        '
        'mnuACA
        '
        Me.mnuACA.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu1095B, Me.mnu1094B, Me.LSLmnuSepTaxACA, Me.mnu1095C, Me.mnu1094C})
        Me.mnuACA.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnuACA.Name = "mnuACA"
        Me.mnuACA.Size = New System.Drawing.Size(303, 26)
        Me.mnuACA.Text = "Affordable Care Act (ACA) Forms"
        '
        'mnu1095B
        '
        Me.mnu1095B.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu1095B.Name = "mnu1095B"
        Me.mnu1095B.Size = New System.Drawing.Size(131, 26)
        Me.mnu1095B.Text = "1095-B"
        Me.mnu1095B.ToolTipText = resources.GetString("mnu1095B.ToolTipText")
        '
        'mnu1094B
        '
        Me.mnu1094B.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu1094B.Name = "mnu1094B"
        Me.mnu1094B.Size = New System.Drawing.Size(131, 26)
        Me.mnu1094B.Text = "1094-B"
        Me.mnu1094B.ToolTipText = "Use this form to transmit paper Form 1095-B to the IRS."
        '
        'LSLmnuSepTaxACA
        '
        Me.LSLmnuSepTaxACA.Name = "LSLmnuSepTaxACA"
        Me.LSLmnuSepTaxACA.Size = New System.Drawing.Size(128, 6)
        '
        'mnu1095C
        '
        Me.mnu1095C.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu1095C.Name = "mnu1095C"
        Me.mnu1095C.Size = New System.Drawing.Size(131, 26)
        Me.mnu1095C.Text = "1095-C"
        Me.mnu1095C.ToolTipText = resources.GetString("mnu1095C.ToolTipText")
        '
        'mnu1094C
        '
        Me.mnu1094C.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnu1094C.Name = "mnu1094C"
        Me.mnu1094C.Size = New System.Drawing.Size(131, 26)
        Me.mnu1094C.Text = "1094-C"
        Me.mnu1094C.ToolTipText = "Use this form to transmit paper Form 1095-C to the IRS."
        '
        'acaMnu1095B
        '
        Me.acaMnu1095B.AutoToolTip = True
        Me.acaMnu1095B.Name = "acaMnu1095B"
        Me.acaMnu1095B.Size = New System.Drawing.Size(303, 26)
        Me.acaMnu1095B.Text = "1095-B"
        Me.acaMnu1095B.ToolTipText = resources.GetString("acaMnu1095B.ToolTipText")
        '
        'acaMnu1095C
        '
        Me.acaMnu1095C.AutoToolTip = True
        Me.acaMnu1095C.Name = "acaMnu1095C"
        Me.acaMnu1095C.Size = New System.Drawing.Size(303, 26)
        Me.acaMnu1095C.Text = "1095-C"
        Me.acaMnu1095C.ToolTipText = resources.GetString("acaMnu1095C.ToolTipText")
        '
        'acaMnu1094B
        '
        Me.acaMnu1094B.AutoToolTip = True
        Me.acaMnu1094B.Name = "acaMnu1094B"
        Me.acaMnu1094B.Size = New System.Drawing.Size(303, 26)
        Me.acaMnu1094B.Text = "1094-B"
        Me.acaMnu1094B.ToolTipText = "Use this form to transmit paper Form 1095-B to the IRS."
        '
        'acaMnu1094C
        '
        Me.acaMnu1094C.AutoToolTip = True
        Me.acaMnu1094C.Name = "acaMnu1094C"
        Me.acaMnu1094C.Size = New System.Drawing.Size(303, 26)
        Me.acaMnu1094C.Text = "1094-C"
        Me.acaMnu1094C.ToolTipText = "Use this form to transmit paper Form 1095-C to the IRS."
        '
        'mnuPrint
        '
        Me.mnuPrint.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTaxPrint})
        Me.mnuPrint.MergeAction = System.Windows.Forms.MergeAction.Remove
        Me.mnuPrint.Name = "mnuPrint"
        Me.mnuPrint.Size = New System.Drawing.Size(95, 24)
        Me.mnuPrint.Text = "Print Forms"
        '
        'mnuTaxPrint
        '
        Me.mnuTaxPrint.Name = "mnuTaxPrint"
        Me.mnuTaxPrint.Size = New System.Drawing.Size(183, 26)
        Me.mnuTaxPrint.Text = "Print Tax Forms"
        '
        'mnuEfile
        '
        Me.mnuEfile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuEfileAccount, Me.mnuElectronicFiling, Me.mnuEfileProgress, Me.mnuEfiledStatus, Me.mnuEfileSite, Me.mnuEfileSettings, Me.mnuBenefit})
        Me.mnuEfile.MergeAction = System.Windows.Forms.MergeAction.Remove
        Me.mnuEfile.Name = "mnuEfile"
        Me.mnuEfile.Size = New System.Drawing.Size(58, 24)
        Me.mnuEfile.Text = "E-File"
        '
        'mnuEfileAccount
        '
        Me.mnuEfileAccount.Name = "mnuEfileAccount"
        Me.mnuEfileAccount.Size = New System.Drawing.Size(277, 26)
        Me.mnuEfileAccount.Text = "Create an E-file Account"
        '
        'mnuElectronicFiling
        '
        Me.mnuElectronicFiling.Name = "mnuElectronicFiling"
        Me.mnuElectronicFiling.Size = New System.Drawing.Size(277, 26)
        Me.mnuElectronicFiling.Text = "E-file My Forms"
        '
        'mnuEfileProgress
        '
        Me.mnuEfileProgress.Name = "mnuEfileProgress"
        Me.mnuEfileProgress.Size = New System.Drawing.Size(277, 26)
        Me.mnuEfileProgress.Text = "Submit Forms In Progress"
        '
        'mnuEfiledStatus
        '
        Me.mnuEfiledStatus.Name = "mnuEfiledStatus"
        Me.mnuEfiledStatus.Size = New System.Drawing.Size(277, 26)
        Me.mnuEfiledStatus.Text = "Check Status of E-filed Forms"
        '
        'mnuEfileSite
        '
        Me.mnuEfileSite.Name = "mnuEfileSite"
        Me.mnuEfileSite.Size = New System.Drawing.Size(277, 26)
        Me.mnuEfileSite.Text = "Dashboard (Main Page)"
        '
        'mnuEfileSettings
        '
        Me.mnuEfileSettings.Name = "mnuEfileSettings"
        Me.mnuEfileSettings.Size = New System.Drawing.Size(277, 26)
        Me.mnuEfileSettings.Text = "E-file Account Settings"
        '
        'mnuBenefit
        '
        Me.mnuBenefit.Name = "mnuBenefit"
        Me.mnuBenefit.Size = New System.Drawing.Size(277, 26)
        Me.mnuBenefit.Text = "Benefits of E-file"
        '
        'mnuReports
        '
        Me.mnuReports.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPayerInfo, Me.mnuMaster, Me.mnuPayerRecipients, Me.mnuSummary, Me.mnuTotals})
        Me.mnuReports.MergeAction = System.Windows.Forms.MergeAction.Remove
        Me.mnuReports.Name = "mnuReports"
        Me.mnuReports.Size = New System.Drawing.Size(72, 24)
        Me.mnuReports.Text = "Reports"
        '
        'mnuPayerInfo
        '
        Me.mnuPayerInfo.Enabled = False
        Me.mnuPayerInfo.Name = "mnuPayerInfo"
        Me.mnuPayerInfo.Size = New System.Drawing.Size(297, 26)
        Me.mnuPayerInfo.Text = "Run Payers && Recipients Reports"
        Me.mnuPayerInfo.Visible = False
        '
        'mnuMaster
        '
        Me.mnuMaster.Name = "mnuMaster"
        Me.mnuMaster.Size = New System.Drawing.Size(297, 26)
        Me.mnuMaster.Text = "Master Database Report"
        '
        'mnuPayerRecipients
        '
        Me.mnuPayerRecipients.Name = "mnuPayerRecipients"
        Me.mnuPayerRecipients.Size = New System.Drawing.Size(297, 26)
        Me.mnuPayerRecipients.Text = "Payer/Recipient Report"
        '
        'mnuSummary
        '
        Me.mnuSummary.Name = "mnuSummary"
        Me.mnuSummary.Size = New System.Drawing.Size(297, 26)
        Me.mnuSummary.Text = "Summary Report"
        '
        'mnuTotals
        '
        Me.mnuTotals.Name = "mnuTotals"
        Me.mnuTotals.Size = New System.Drawing.Size(297, 26)
        Me.mnuTotals.Text = "Totals Report"
        '
        'mnuMaintenance
        '
        Me.mnuMaintenance.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuBakRes, Me.mnuDivider1, Me.mnuImportLastYear, Me.mnuImportCurrentYear, Me.mnuDivider2, Me.mnuTaxPrinter, Me.mnuExportPayerList, Me.mnuDivider3, Me.mnuUpdate, Me.mnuDivider4, Me.mnuRegister, Me.mnuDivider5, Me.mnuUpgradeToXL})
        Me.mnuMaintenance.MergeAction = System.Windows.Forms.MergeAction.Remove
        Me.mnuMaintenance.Name = "mnuMaintenance"
        Me.mnuMaintenance.Size = New System.Drawing.Size(71, 24)
        Me.mnuMaintenance.Text = "&Utilities"
        '
        'mnuBakRes
        '
        Me.mnuBakRes.Name = "mnuBakRes"
        Me.mnuBakRes.Size = New System.Drawing.Size(353, 26)
        Me.mnuBakRes.Text = "Backup/Restore Database"
        '
        'mnuDivider1
        '
        Me.mnuDivider1.Name = "mnuDivider1"
        Me.mnuDivider1.Size = New System.Drawing.Size(350, 6)
        '
        'mnuImportLastYear
        '
        Me.mnuImportLastYear.Name = "mnuImportLastYear"
        Me.mnuImportLastYear.Size = New System.Drawing.Size(353, 26)
        Me.mnuImportLastYear.Text = "Import Prior Year Payer && Recipient Data"
        '
        'mnuImportCurrentYear
        '
        Me.mnuImportCurrentYear.Name = "mnuImportCurrentYear"
        Me.mnuImportCurrentYear.Size = New System.Drawing.Size(353, 26)
        Me.mnuImportCurrentYear.Text = "Import Current Year Tax Forms"
        '
        'mnuDivider2
        '
        Me.mnuDivider2.Name = "mnuDivider2"
        Me.mnuDivider2.Size = New System.Drawing.Size(350, 6)
        Me.mnuDivider2.Visible = False
        '
        'mnuTaxPrinter
        '
        Me.mnuTaxPrinter.Enabled = False
        Me.mnuTaxPrinter.Name = "mnuTaxPrinter"
        Me.mnuTaxPrinter.Size = New System.Drawing.Size(353, 26)
        Me.mnuTaxPrinter.Text = "Printer Setup for LaserLink Program"
        Me.mnuTaxPrinter.Visible = False
        '
        'mnuExportPayerList
        '
        Me.mnuExportPayerList.Enabled = False
        Me.mnuExportPayerList.Name = "mnuExportPayerList"
        Me.mnuExportPayerList.Size = New System.Drawing.Size(353, 26)
        Me.mnuExportPayerList.Text = "Export Payers && Recipients to E-file Site"
        Me.mnuExportPayerList.Visible = False
        '
        'mnuDivider3
        '
        Me.mnuDivider3.Name = "mnuDivider3"
        Me.mnuDivider3.Size = New System.Drawing.Size(350, 6)
        '
        'mnuUpdate
        '
        Me.mnuUpdate.Name = "mnuUpdate"
        Me.mnuUpdate.Size = New System.Drawing.Size(353, 26)
        Me.mnuUpdate.Text = "Check For Updates"
        '
        'mnuDivider4
        '
        Me.mnuDivider4.Name = "mnuDivider4"
        Me.mnuDivider4.Size = New System.Drawing.Size(350, 6)
        '
        'mnuRegister
        '
        Me.mnuRegister.Name = "mnuRegister"
        Me.mnuRegister.Size = New System.Drawing.Size(353, 26)
        Me.mnuRegister.Text = "Register Your Software"
        '
        'mnuDivider5
        '
        Me.mnuDivider5.Name = "mnuDivider5"
        Me.mnuDivider5.Size = New System.Drawing.Size(350, 6)
        '
        'mnuUpgradeToXL
        '
        Me.mnuUpgradeToXL.Name = "mnuUpgradeToXL"
        Me.mnuUpgradeToXL.Size = New System.Drawing.Size(353, 26)
        Me.mnuUpgradeToXL.Text = "Upgrade to XL Version"
        Me.mnuUpgradeToXL.ToolTipText = "LaserLink XL users receive unlimited free e-file."
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuUserGuide, Me.mnuTutorial, Me.mnuVideo, Me.ToolStripSeparator8, Me.mnuInstructions, Me.mnuDeadlines, Me.mnuRequest, Me.ToolStripSeparator9, Me.mnuAboutEfileAcct, Me.mnuAboutTaxSoftware})
        Me.mnuHelp.MergeAction = System.Windows.Forms.MergeAction.Remove
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(53, 24)
        Me.mnuHelp.Text = "Help"
        '
        'mnuUserGuide
        '
        Me.mnuUserGuide.Name = "mnuUserGuide"
        Me.mnuUserGuide.Size = New System.Drawing.Size(260, 26)
        Me.mnuUserGuide.Text = "LaserLink User Guide"
        '
        'mnuTutorial
        '
        Me.mnuTutorial.Name = "mnuTutorial"
        Me.mnuTutorial.Size = New System.Drawing.Size(260, 26)
        Me.mnuTutorial.Text = "On-Screen Instructions"
        '
        'mnuVideo
        '
        Me.mnuVideo.Name = "mnuVideo"
        Me.mnuVideo.Size = New System.Drawing.Size(260, 26)
        Me.mnuVideo.Text = "How-To Video"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(257, 6)
        '
        'mnuInstructions
        '
        Me.mnuInstructions.Name = "mnuInstructions"
        Me.mnuInstructions.Size = New System.Drawing.Size(260, 26)
        Me.mnuInstructions.Text = "Tax Form Instructions"
        '
        'mnuDeadlines
        '
        Me.mnuDeadlines.Name = "mnuDeadlines"
        Me.mnuDeadlines.Size = New System.Drawing.Size(260, 26)
        Me.mnuDeadlines.Text = "Important Filing Deadlines"
        '
        'mnuRequest
        '
        Me.mnuRequest.Name = "mnuRequest"
        Me.mnuRequest.Size = New System.Drawing.Size(260, 26)
        Me.mnuRequest.Text = "Request for Extension"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(257, 6)
        '
        'mnuAboutEfileAcct
        '
        Me.mnuAboutEfileAcct.Name = "mnuAboutEfileAcct"
        Me.mnuAboutEfileAcct.Size = New System.Drawing.Size(260, 26)
        Me.mnuAboutEfileAcct.Text = "Your E-file Account"
        '
        'mnuAboutTaxSoftware
        '
        Me.mnuAboutTaxSoftware.Name = "mnuAboutTaxSoftware"
        Me.mnuAboutTaxSoftware.Size = New System.Drawing.Size(260, 26)
        Me.mnuAboutTaxSoftware.Text = "About This Program"
        '
        'mnuPopup1
        '
        Me.mnuPopup1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.mnuPopup1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemEmp, Me.ToolStripMenuItemNonEmp, Me.ToolStripMenuItemACA})
        Me.mnuPopup1.Name = "mnuPopup1"
        Me.mnuPopup1.Size = New System.Drawing.Size(313, 76)
        '
        'ToolStripMenuItemEmp
        '
        Me.ToolStripMenuItemEmp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.popupW2, Me.popupW3, Me.ToolStripSeparator6, Me.popupW2c, Me.popupW3c})
        Me.ToolStripMenuItemEmp.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripMenuItemEmp.Name = "ToolStripMenuItemEmp"
        Me.ToolStripMenuItemEmp.Size = New System.Drawing.Size(312, 24)
        Me.ToolStripMenuItemEmp.Text = "Employee Forms"
        '
        'popupW2
        '
        Me.popupW2.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popupW2.Name = "popupW2"
        Me.popupW2.Size = New System.Drawing.Size(121, 26)
        Me.popupW2.Text = "W-2"
        Me.popupW2.ToolTipText = resources.GetString("popupW2.ToolTipText")
        '
        'popupW3
        '
        Me.popupW3.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popupW3.Name = "popupW3"
        Me.popupW3.Size = New System.Drawing.Size(121, 26)
        Me.popupW3.Text = "W-3"
        Me.popupW3.ToolTipText = "Anyone required to file Form W-2 must file Form W-3 to transmit Copy A of Forms " &
    "W-2. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Make a copy of Form W-3; keep it and Copy D (For Employer) " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "of Forms W-2 with your records f" &
    "or 4 years."
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(118, 6)
        '
        'popupW2c
        '
        Me.popupW2c.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popupW2c.Name = "popupW2c"
        Me.popupW2c.Size = New System.Drawing.Size(121, 26)
        Me.popupW2c.Text = "W-2C"
        Me.popupW2c.ToolTipText = "This is a corrected Form W-2, Wage and Tax Statement," & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(or Form W-2AS, W-2CM, W-2GU, W-2VI or W-2" &
    "c) for the tax year shown in box c.  " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This form can't be e-f" &
    "iled through the software."
        '
        'popupW3c
        '
        Me.popupW3c.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popupW3c.Name = "popupW3c"
        Me.popupW3c.Size = New System.Drawing.Size(121, 26)
        Me.popupW3c.Text = "W-3C"
        Me.popupW3c.ToolTipText = resources.GetString("popupW3c.ToolTipText")
        '
        'ToolStripMenuItemNonEmp
        '
        Me.ToolStripMenuItemNonEmp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.popup1098, Me.popup1098E, Me.popup1098T, Me.ToolStripSeparator1, Me.popup1099A, Me.popup1099B, Me.popup1099C, Me.popup1099Cap, Me.popup1099Div, Me.popup1099G, Me.popup1099Int, Me.popup1099Ltc, Me.popup1099Misc, Me.popup1099Nec, Me.popup1099Oid, Me.popup1099Patr, Me.popup1099Q, Me.popup1099R, Me.popup1099S, Me.popup1099Sa, Me.ToolStripSeparator2, Me.popupW2g, Me.ToolStripSeparator3, Me.popup3921, Me.popup3922, Me.ToolStripSeparator4, Me.popup5498, Me.popup5498Esa, Me.popup5498Sa, Me.ToolStripSeparator5, Me.popup1096})
        Me.ToolStripMenuItemNonEmp.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripMenuItemNonEmp.Name = "ToolStripMenuItemNonEmp"
        Me.ToolStripMenuItemNonEmp.Size = New System.Drawing.Size(312, 24)
        Me.ToolStripMenuItemNonEmp.Text = "Nonemployee Forms"
        '
        'popup1098
        '
        Me.popup1098.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup1098.Name = "popup1098"
        Me.popup1098.Size = New System.Drawing.Size(156, 26)
        Me.popup1098.Text = "1098"
        Me.popup1098.ToolTipText = resources.GetString("popup1098.ToolTipText")
        '
        'popup1098E
        '
        Me.popup1098E.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup1098E.Name = "popup1098E"
        Me.popup1098E.Size = New System.Drawing.Size(156, 26)
        Me.popup1098E.Text = "1098-E"
        Me.popup1098E.ToolTipText = resources.GetString("popup1098E.ToolTipText")
        '
        'popup1098T
        '
        Me.popup1098T.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup1098T.Name = "popup1098T"
        Me.popup1098T.Size = New System.Drawing.Size(156, 26)
        Me.popup1098T.Text = "1098-T"
        Me.popup1098T.ToolTipText = resources.GetString("popup1098T.ToolTipText")
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(153, 6)
        '
        'popup1099A
        '
        Me.popup1099A.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup1099A.Name = "popup1099A"
        Me.popup1099A.Size = New System.Drawing.Size(156, 26)
        Me.popup1099A.Text = "1099-A"
        Me.popup1099A.ToolTipText = resources.GetString("popup1099A.ToolTipText")
        '
        'popup1099B
        '
        Me.popup1099B.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup1099B.Name = "popup1099B"
        Me.popup1099B.Size = New System.Drawing.Size(156, 26)
        Me.popup1099B.Text = "1099-B"
        Me.popup1099B.ToolTipText = resources.GetString("popup1099B.ToolTipText")
        '
        'popup1099C
        '
        Me.popup1099C.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup1099C.Name = "popup1099C"
        Me.popup1099C.Size = New System.Drawing.Size(156, 26)
        Me.popup1099C.Text = "1099-C"
        Me.popup1099C.ToolTipText = resources.GetString("popup1099C.ToolTipText")
        '
        'popup1099Cap
        '
        Me.popup1099Cap.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup1099Cap.Name = "popup1099Cap"
        Me.popup1099Cap.Size = New System.Drawing.Size(156, 26)
        Me.popup1099Cap.Text = "1099-CAP"
        Me.popup1099Cap.ToolTipText = resources.GetString("popup1099Cap.ToolTipText")
        '
        'popup1099Div
        '
        Me.popup1099Div.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup1099Div.Name = "popup1099Div"
        Me.popup1099Div.Size = New System.Drawing.Size(156, 26)
        Me.popup1099Div.Text = "1099-DIV"
        Me.popup1099Div.ToolTipText = resources.GetString("popup1099Div.ToolTipText")
        '
        'popup1099G
        '
        Me.popup1099G.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup1099G.Name = "popup1099G"
        Me.popup1099G.Size = New System.Drawing.Size(156, 26)
        Me.popup1099G.Text = "1099-G"
        Me.popup1099G.ToolTipText = resources.GetString("popup1099G.ToolTipText")
        '
        'popup1099Int
        '
        Me.popup1099Int.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup1099Int.Name = "popup1099Int"
        Me.popup1099Int.Size = New System.Drawing.Size(156, 26)
        Me.popup1099Int.Text = "1099-INT"
        Me.popup1099Int.ToolTipText = "Use Form 1099-INT, Interest Income, " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "to report interest paid to each person to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "whom you have paid at le" &
    "ast $10 of interest " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "during the year. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This form can be e-file" &
    "d through the software." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'popup1099Ltc
        '
        Me.popup1099Ltc.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup1099Ltc.Name = "popup1099Ltc"
        Me.popup1099Ltc.Size = New System.Drawing.Size(156, 26)
        Me.popup1099Ltc.Text = "1099-LTC"
        Me.popup1099Ltc.ToolTipText = "Use Form 1099-LTC, Long-Term Care and Accelerated Death Benefits," & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "if you pay any long-term care bene" &
    "fits." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & " " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This form can't be e-filed throu" &
    "gh the software." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'popup1099Misc
        '
        Me.popup1099Misc.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup1099Misc.Name = "popup1099Misc"
        Me.popup1099Misc.Size = New System.Drawing.Size(156, 26)
        Me.popup1099Misc.Text = "1099-MISC"
        Me.popup1099Misc.ToolTipText = resources.GetString("popup1099Misc.ToolTipText")
        '
        'popup1099Nec
        '
        Me.popup1099Nec.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup1099Nec.Name = "popup1099Nec"
        Me.popup1099Nec.Size = New System.Drawing.Size(156, 26)
        Me.popup1099Nec.Text = "1099-NEC"
        Me.popup1099Nec.ToolTipText = "Use form 1099-NEC to report nonemployee compensation " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "that a person, or company receives in 2021. " &
    Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This form can be e-filed through the soft" &
    "ware." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'popup1099Oid
        '
        Me.popup1099Oid.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup1099Oid.Name = "popup1099Oid"
        Me.popup1099Oid.Size = New System.Drawing.Size(156, 26)
        Me.popup1099Oid.Text = "1099-OID"
        Me.popup1099Oid.ToolTipText = resources.GetString("popup1099Oid.ToolTipText")
        '
        'popup1099Patr
        '
        Me.popup1099Patr.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup1099Patr.Name = "popup1099Patr"
        Me.popup1099Patr.Size = New System.Drawing.Size(156, 26)
        Me.popup1099Patr.Text = "1099-PATR"
        Me.popup1099Patr.ToolTipText = resources.GetString("popup1099Patr.ToolTipText")
        '
        'popup1099Q
        '
        Me.popup1099Q.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup1099Q.Name = "popup1099Q"
        Me.popup1099Q.Size = New System.Drawing.Size(156, 26)
        Me.popup1099Q.Text = "1099-Q"
        Me.popup1099Q.ToolTipText = resources.GetString("popup1099Q.ToolTipText")
        '
        'popup1099R
        '
        Me.popup1099R.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup1099R.Name = "popup1099R"
        Me.popup1099R.Size = New System.Drawing.Size(156, 26)
        Me.popup1099R.Text = "1099-R"
        Me.popup1099R.ToolTipText = resources.GetString("popup1099R.ToolTipText")
        '
        'popup1099S
        '
        Me.popup1099S.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup1099S.Name = "popup1099S"
        Me.popup1099S.Size = New System.Drawing.Size(156, 26)
        Me.popup1099S.Text = "1099-S"
        Me.popup1099S.ToolTipText = resources.GetString("popup1099S.ToolTipText")
        '
        'popup1099Sa
        '
        Me.popup1099Sa.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup1099Sa.Name = "popup1099Sa"
        Me.popup1099Sa.Size = New System.Drawing.Size(156, 26)
        Me.popup1099Sa.Text = "1099-SA"
        Me.popup1099Sa.ToolTipText = resources.GetString("popup1099Sa.ToolTipText")
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(153, 6)
        '
        'popupW2g
        '
        Me.popupW2g.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popupW2g.Name = "popupW2g"
        Me.popupW2g.Size = New System.Drawing.Size(156, 26)
        Me.popupW2g.Text = "W-2G"
        Me.popupW2g.ToolTipText = resources.GetString("popupW2g.ToolTipText")
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(153, 6)
        '
        'popup3921
        '
        Me.popup3921.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup3921.Name = "popup3921"
        Me.popup3921.Size = New System.Drawing.Size(156, 26)
        Me.popup3921.Text = "3921"
        Me.popup3921.ToolTipText = resources.GetString("popup3921.ToolTipText")
        '
        'popup3922
        '
        Me.popup3922.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup3922.Name = "popup3922"
        Me.popup3922.Size = New System.Drawing.Size(156, 26)
        Me.popup3922.Text = "3922"
        Me.popup3922.ToolTipText = resources.GetString("popup3922.ToolTipText")
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(153, 6)
        '
        'popup5498
        '
        Me.popup5498.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup5498.Name = "popup5498"
        Me.popup5498.Size = New System.Drawing.Size(156, 26)
        Me.popup5498.Text = "5498"
        Me.popup5498.ToolTipText = resources.GetString("popup5498.ToolTipText")
        '
        'popup5498Esa
        '
        Me.popup5498Esa.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup5498Esa.Name = "popup5498Esa"
        Me.popup5498Esa.ShowShortcutKeys = False
        Me.popup5498Esa.Size = New System.Drawing.Size(156, 26)
        Me.popup5498Esa.Text = "5498-ESA"
        Me.popup5498Esa.ToolTipText = resources.GetString("popup5498Esa.ToolTipText")
        '
        'popup5498Sa
        '
        Me.popup5498Sa.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup5498Sa.Name = "popup5498Sa"
        Me.popup5498Sa.Size = New System.Drawing.Size(156, 26)
        Me.popup5498Sa.Text = "5498-SA"
        Me.popup5498Sa.ToolTipText = resources.GetString("popup5498Sa.ToolTipText")
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(153, 6)
        '
        'popup1096
        '
        Me.popup1096.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup1096.Name = "popup1096"
        Me.popup1096.Size = New System.Drawing.Size(156, 26)
        Me.popup1096.Text = "1096"
        Me.popup1096.ToolTipText = "Use this form to transmit paper Forms 1097, 1098, " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "1099, 3921, 3922, 5498, and W-2G to the IRS." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'ToolStripMenuItemACA
        '
        Me.ToolStripMenuItemACA.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.popup1095B, Me.popup1094B, Me.ToolStripSeparator7, Me.popup1095C, Me.popup1094C})
        Me.ToolStripMenuItemACA.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripMenuItemACA.Name = "ToolStripMenuItemACA"
        Me.ToolStripMenuItemACA.Size = New System.Drawing.Size(312, 24)
        Me.ToolStripMenuItemACA.Text = "Affordable Care Act (ACA) Forms"
        '
        'popup1095B
        '
        Me.popup1095B.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup1095B.Name = "popup1095B"
        Me.popup1095B.Size = New System.Drawing.Size(131, 26)
        Me.popup1095B.Text = "1095-B"
        Me.popup1095B.ToolTipText = resources.GetString("popup1095B.ToolTipText")
        '
        'popup1094B
        '
        Me.popup1094B.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup1094B.Name = "popup1094B"
        Me.popup1094B.Size = New System.Drawing.Size(131, 26)
        Me.popup1094B.Text = "1094-B"
        Me.popup1094B.ToolTipText = "Use this form to transmit paper form 1095-B to the IRS."
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(128, 6)
        '
        'popup1095C
        '
        Me.popup1095C.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup1095C.Name = "popup1095C"
        Me.popup1095C.Size = New System.Drawing.Size(131, 26)
        Me.popup1095C.Text = "1095-C"
        Me.popup1095C.ToolTipText = resources.GetString("popup1095C.ToolTipText")
        '
        'popup1094C
        '
        Me.popup1094C.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.popup1094C.Name = "popup1094C"
        Me.popup1094C.Size = New System.Drawing.Size(131, 26)
        Me.popup1094C.Text = "1094-C"
        Me.popup1094C.ToolTipText = "Use this form to transmit paper form 1095-C to the IRS."
        '
        'picQuickHelp
        '
        Me.picQuickHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.picQuickHelp.BackColor = System.Drawing.Color.Transparent
        Me.picQuickHelp.Image = My.Resources.Resources.QuickHelpButton
        Me.picQuickHelp.Location = New System.Drawing.Point(6, 520)
        Me.picQuickHelp.Name = "picQuickHelp"
        Me.picQuickHelp.Size = New System.Drawing.Size(120, 40)
        Me.picQuickHelp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picQuickHelp.TabIndex = 16
        Me.picQuickHelp.TabStop = False
        '
        'MdiHost
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(1060, 567)
        Me.ContextMenuStrip = Me.mnuPopup1
        Me.Controls.Add(Me.MainMenuStrip1)
        Me.Controls.Add(Me.picQuickHelp)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Name = "MdiHost"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TransparencyKey = System.Drawing.Color.White
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MainMenuStrip1.ResumeLayout(False)
        Me.MainMenuStrip1.PerformLayout()
        Me.mnuPopup1.ResumeLayout(False)
        CType(Me.picQuickHelp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
