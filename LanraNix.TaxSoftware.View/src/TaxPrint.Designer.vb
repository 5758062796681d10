<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaxPrint
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblPayer = New System.Windows.Forms.Label()
        Me.cbPayer = New System.Windows.Forms.ComboBox()
        Me.lblFormType = New System.Windows.Forms.Label()
        Me.cbFormType = New System.Windows.Forms.ComboBox()
        Me.lblCopy = New System.Windows.Forms.Label()
        Me.cbCopy = New System.Windows.Forms.ComboBox()
        Me.gbxForms = New System.Windows.Forms.GroupBox()
        Me.clbForms = New System.Windows.Forms.CheckedListBox()
        Me.btnSelectAll = New System.Windows.Forms.Button()
        Me.btnClearAll = New System.Windows.Forms.Button()
        Me.gbxOptions = New System.Windows.Forms.GroupBox()
        Me.chkDraft = New System.Windows.Forms.CheckBox()
        Me.rbSharePage = New System.Windows.Forms.RadioButton()
        Me.rbRecipientPerPage = New System.Windows.Forms.RadioButton()
        Me.chkFlatten = New System.Windows.Forms.CheckBox()
        Me.lblOffset = New System.Windows.Forms.Label()
        Me.lblOffsetX = New System.Windows.Forms.Label()
        Me.nudOffsetX = New System.Windows.Forms.NumericUpDown()
        Me.lblOffsetY = New System.Windows.Forms.Label()
        Me.nudOffsetY = New System.Windows.Forms.NumericUpDown()
        Me.lblSizeOffset = New System.Windows.Forms.Label()
        Me.lblSizeWidth = New System.Windows.Forms.Label()
        Me.nudSizeWidth = New System.Windows.Forms.NumericUpDown()
        Me.lblSizeHeight = New System.Windows.Forms.Label()
        Me.nudSizeHeight = New System.Windows.Forms.NumericUpDown()
        Me.lblPrinter = New System.Windows.Forms.Label()
        Me.btnView = New System.Windows.Forms.Button()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.gbxForms.SuspendLayout()
        Me.gbxOptions.SuspendLayout()
        CType(Me.nudOffsetX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudOffsetY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudSizeWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudSizeHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblPayer
        '
        Me.lblPayer.AutoSize = True
        Me.lblPayer.Location = New System.Drawing.Point(10, 12)
        Me.lblPayer.Name = "lblPayer"
        Me.lblPayer.Text = "Payer:"
        '
        'cbPayer
        '
        Me.cbPayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbPayer.Location = New System.Drawing.Point(90, 8)
        Me.cbPayer.Name = "cbPayer"
        Me.cbPayer.Size = New System.Drawing.Size(300, 21)
        Me.cbPayer.TabIndex = 0
        '
        'lblFormType
        '
        Me.lblFormType.AutoSize = True
        Me.lblFormType.Location = New System.Drawing.Point(10, 42)
        Me.lblFormType.Name = "lblFormType"
        Me.lblFormType.Text = "Form type:"
        '
        'cbFormType
        '
        Me.cbFormType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbFormType.Location = New System.Drawing.Point(90, 38)
        Me.cbFormType.Name = "cbFormType"
        Me.cbFormType.Size = New System.Drawing.Size(150, 21)
        Me.cbFormType.TabIndex = 1
        '
        'lblCopy
        '
        Me.lblCopy.AutoSize = True
        Me.lblCopy.Location = New System.Drawing.Point(10, 72)
        Me.lblCopy.Name = "lblCopy"
        Me.lblCopy.Text = "Copy:"
        '
        'cbCopy
        '
        Me.cbCopy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbCopy.Location = New System.Drawing.Point(90, 68)
        Me.cbCopy.Name = "cbCopy"
        Me.cbCopy.Size = New System.Drawing.Size(300, 21)
        Me.cbCopy.TabIndex = 2
        '
        'gbxForms
        '
        Me.gbxForms.Controls.Add(Me.clbForms)
        Me.gbxForms.Controls.Add(Me.btnSelectAll)
        Me.gbxForms.Controls.Add(Me.btnClearAll)
        Me.gbxForms.Location = New System.Drawing.Point(10, 100)
        Me.gbxForms.Name = "gbxForms"
        Me.gbxForms.Size = New System.Drawing.Size(380, 330)
        Me.gbxForms.TabIndex = 3
        Me.gbxForms.Text = "Recipients' stored forms (those ready to file are ticked)"
        '
        'clbForms
        '
        Me.clbForms.CheckOnClick = True
        Me.clbForms.IntegralHeight = False
        Me.clbForms.Location = New System.Drawing.Point(8, 20)
        Me.clbForms.Name = "clbForms"
        Me.clbForms.Size = New System.Drawing.Size(364, 268)
        Me.clbForms.TabIndex = 0
        '
        'btnSelectAll
        '
        Me.btnSelectAll.Location = New System.Drawing.Point(8, 294)
        Me.btnSelectAll.Name = "btnSelectAll"
        Me.btnSelectAll.Size = New System.Drawing.Size(100, 28)
        Me.btnSelectAll.TabIndex = 1
        Me.btnSelectAll.Text = "Select all"
        '
        'btnClearAll
        '
        Me.btnClearAll.Location = New System.Drawing.Point(114, 294)
        Me.btnClearAll.Name = "btnClearAll"
        Me.btnClearAll.Size = New System.Drawing.Size(100, 28)
        Me.btnClearAll.TabIndex = 2
        Me.btnClearAll.Text = "Clear all"
        '
        'gbxOptions
        '
        Me.gbxOptions.Controls.Add(Me.chkDraft)
        Me.gbxOptions.Controls.Add(Me.rbSharePage)
        Me.gbxOptions.Controls.Add(Me.rbRecipientPerPage)
        Me.gbxOptions.Controls.Add(Me.chkFlatten)
        Me.gbxOptions.Controls.Add(Me.lblOffset)
        Me.gbxOptions.Controls.Add(Me.lblOffsetX)
        Me.gbxOptions.Controls.Add(Me.nudOffsetX)
        Me.gbxOptions.Controls.Add(Me.lblOffsetY)
        Me.gbxOptions.Controls.Add(Me.nudOffsetY)
        Me.gbxOptions.Controls.Add(Me.lblSizeOffset)
        Me.gbxOptions.Controls.Add(Me.lblSizeWidth)
        Me.gbxOptions.Controls.Add(Me.nudSizeWidth)
        Me.gbxOptions.Controls.Add(Me.lblSizeHeight)
        Me.gbxOptions.Controls.Add(Me.nudSizeHeight)
        Me.gbxOptions.Location = New System.Drawing.Point(400, 8)
        Me.gbxOptions.Name = "gbxOptions"
        Me.gbxOptions.Size = New System.Drawing.Size(250, 250)
        Me.gbxOptions.TabIndex = 4
        Me.gbxOptions.Text = "Options"
        '
        'chkDraft
        '
        Me.chkDraft.AutoSize = True
        Me.chkDraft.Location = New System.Drawing.Point(10, 22)
        Me.chkDraft.Name = "chkDraft"
        Me.chkDraft.TabIndex = 0
        Me.chkDraft.Text = "Draft"
        '
        'rbSharePage
        '
        Me.rbSharePage.AutoSize = True
        Me.rbSharePage.Checked = True
        Me.rbSharePage.Location = New System.Drawing.Point(10, 48)
        Me.rbSharePage.Name = "rbSharePage"
        Me.rbSharePage.TabIndex = 1
        Me.rbSharePage.TabStop = True
        Me.rbSharePage.Text = "Several recipients per page"
        '
        'rbRecipientPerPage
        '
        Me.rbRecipientPerPage.AutoSize = True
        Me.rbRecipientPerPage.Location = New System.Drawing.Point(10, 72)
        Me.rbRecipientPerPage.Name = "rbRecipientPerPage"
        Me.rbRecipientPerPage.TabIndex = 2
        Me.rbRecipientPerPage.Text = "One recipient per page"
        '
        'chkFlatten
        '
        Me.chkFlatten.AutoSize = True
        Me.chkFlatten.Checked = True
        Me.chkFlatten.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFlatten.Location = New System.Drawing.Point(10, 96)
        Me.chkFlatten.Name = "chkFlatten"
        Me.chkFlatten.TabIndex = 3
        Me.chkFlatten.Text = "Flatten (no editable fields)"
        '
        'lblOffset
        '
        Me.lblOffset.AutoSize = True
        Me.lblOffset.Location = New System.Drawing.Point(10, 128)
        Me.lblOffset.Name = "lblOffset"
        Me.lblOffset.Text = "Pre-printed offset (1/100 inch):"
        '
        'lblOffsetX
        '
        Me.lblOffsetX.AutoSize = True
        Me.lblOffsetX.Location = New System.Drawing.Point(10, 152)
        Me.lblOffsetX.Name = "lblOffsetX"
        Me.lblOffsetX.Text = "Right"
        '
        'nudOffsetX
        '
        Me.nudOffsetX.Location = New System.Drawing.Point(60, 148)
        Me.nudOffsetX.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.nudOffsetX.Minimum = New Decimal(New Integer() {200, 0, 0, -2147483648})
        Me.nudOffsetX.Name = "nudOffsetX"
        Me.nudOffsetX.Size = New System.Drawing.Size(55, 20)
        Me.nudOffsetX.TabIndex = 4
        '
        'lblOffsetY
        '
        Me.lblOffsetY.AutoSize = True
        Me.lblOffsetY.Location = New System.Drawing.Point(125, 152)
        Me.lblOffsetY.Name = "lblOffsetY"
        Me.lblOffsetY.Text = "Down"
        '
        'nudOffsetY
        '
        Me.nudOffsetY.Location = New System.Drawing.Point(175, 148)
        Me.nudOffsetY.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.nudOffsetY.Minimum = New Decimal(New Integer() {200, 0, 0, -2147483648})
        Me.nudOffsetY.Name = "nudOffsetY"
        Me.nudOffsetY.Size = New System.Drawing.Size(55, 20)
        Me.nudOffsetY.TabIndex = 5
        '
        'lblSizeOffset
        '
        Me.lblSizeOffset.AutoSize = True
        Me.lblSizeOffset.Location = New System.Drawing.Point(10, 184)
        Me.lblSizeOffset.Name = "lblSizeOffset"
        Me.lblSizeOffset.Text = "Size offset (1/100 inch):"
        '
        'lblSizeWidth
        '
        Me.lblSizeWidth.AutoSize = True
        Me.lblSizeWidth.Location = New System.Drawing.Point(10, 208)
        Me.lblSizeWidth.Name = "lblSizeWidth"
        Me.lblSizeWidth.Text = "Width"
        '
        'nudSizeWidth
        '
        Me.nudSizeWidth.Location = New System.Drawing.Point(60, 204)
        Me.nudSizeWidth.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.nudSizeWidth.Minimum = New Decimal(New Integer() {200, 0, 0, -2147483648})
        Me.nudSizeWidth.Name = "nudSizeWidth"
        Me.nudSizeWidth.Size = New System.Drawing.Size(55, 20)
        Me.nudSizeWidth.TabIndex = 6
        '
        'lblSizeHeight
        '
        Me.lblSizeHeight.AutoSize = True
        Me.lblSizeHeight.Location = New System.Drawing.Point(125, 208)
        Me.lblSizeHeight.Name = "lblSizeHeight"
        Me.lblSizeHeight.Text = "Height"
        '
        'nudSizeHeight
        '
        Me.nudSizeHeight.Location = New System.Drawing.Point(175, 204)
        Me.nudSizeHeight.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.nudSizeHeight.Minimum = New Decimal(New Integer() {200, 0, 0, -2147483648})
        Me.nudSizeHeight.Name = "nudSizeHeight"
        Me.nudSizeHeight.Size = New System.Drawing.Size(55, 20)
        Me.nudSizeHeight.TabIndex = 7
        '
        'lblPrinter
        '
        Me.lblPrinter.Location = New System.Drawing.Point(400, 270)
        Me.lblPrinter.Name = "lblPrinter"
        Me.lblPrinter.Size = New System.Drawing.Size(250, 40)
        Me.lblPrinter.Text = "Printer:"
        '
        'btnView
        '
        Me.btnView.Location = New System.Drawing.Point(400, 320)
        Me.btnView.Name = "btnView"
        Me.btnView.Size = New System.Drawing.Size(120, 30)
        Me.btnView.TabIndex = 5
        Me.btnView.Text = "View"
        '
        'btnPrint
        '
        Me.btnPrint.Location = New System.Drawing.Point(530, 320)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(120, 30)
        Me.btnPrint.TabIndex = 6
        Me.btnPrint.Text = "Print"
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(530, 400)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(120, 30)
        Me.btnClose.TabIndex = 7
        Me.btnClose.Text = "Close"
        '
        'TaxPrint
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(660, 440)
        Me.Controls.Add(Me.lblPayer)
        Me.Controls.Add(Me.cbPayer)
        Me.Controls.Add(Me.lblFormType)
        Me.Controls.Add(Me.cbFormType)
        Me.Controls.Add(Me.lblCopy)
        Me.Controls.Add(Me.cbCopy)
        Me.Controls.Add(Me.gbxForms)
        Me.Controls.Add(Me.gbxOptions)
        Me.Controls.Add(Me.lblPrinter)
        Me.Controls.Add(Me.btnView)
        Me.Controls.Add(Me.btnPrint)
        Me.Controls.Add(Me.btnClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "TaxPrint"
        Me.Text = "Print Tax Forms"
        Me.gbxForms.ResumeLayout(False)
        Me.gbxOptions.ResumeLayout(False)
        Me.gbxOptions.PerformLayout()
        CType(Me.nudOffsetX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudOffsetY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudSizeWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudSizeHeight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblPayer As System.Windows.Forms.Label
    Friend WithEvents cbPayer As System.Windows.Forms.ComboBox
    Friend WithEvents lblFormType As System.Windows.Forms.Label
    Friend WithEvents cbFormType As System.Windows.Forms.ComboBox
    Friend WithEvents lblCopy As System.Windows.Forms.Label
    Friend WithEvents cbCopy As System.Windows.Forms.ComboBox
    Friend WithEvents gbxForms As System.Windows.Forms.GroupBox
    Friend WithEvents clbForms As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnSelectAll As System.Windows.Forms.Button
    Friend WithEvents btnClearAll As System.Windows.Forms.Button
    Friend WithEvents gbxOptions As System.Windows.Forms.GroupBox
    Friend WithEvents chkDraft As System.Windows.Forms.CheckBox
    Friend WithEvents rbSharePage As System.Windows.Forms.RadioButton
    Friend WithEvents rbRecipientPerPage As System.Windows.Forms.RadioButton
    Friend WithEvents chkFlatten As System.Windows.Forms.CheckBox
    Friend WithEvents lblOffset As System.Windows.Forms.Label
    Friend WithEvents lblOffsetX As System.Windows.Forms.Label
    Friend WithEvents nudOffsetX As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblOffsetY As System.Windows.Forms.Label
    Friend WithEvents nudOffsetY As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblSizeOffset As System.Windows.Forms.Label
    Friend WithEvents lblSizeWidth As System.Windows.Forms.Label
    Friend WithEvents nudSizeWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblSizeHeight As System.Windows.Forms.Label
    Friend WithEvents nudSizeHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblPrinter As System.Windows.Forms.Label
    Friend WithEvents btnView As System.Windows.Forms.Button
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class
