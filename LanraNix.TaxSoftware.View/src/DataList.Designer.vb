<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataList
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
        Me.lblCompany = New System.Windows.Forms.Label()
        Me.cbCompany = New System.Windows.Forms.ComboBox()
        Me.gbxRecipients = New System.Windows.Forms.GroupBox()
        Me.lblEmployees = New System.Windows.Forms.Label()
        Me.lstNotReady = New System.Windows.Forms.ListBox()
        Me.lbReadyToFile = New System.Windows.Forms.Label()
        Me.lstReady = New System.Windows.Forms.ListBox()
        Me.lblShow = New System.Windows.Forms.Label()
        Me.cbGetEfile = New System.Windows.Forms.ComboBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.pnlForm = New System.Windows.Forms.Panel()
        Me.pgForm = New System.Windows.Forms.PropertyGrid()
        Me.txtErrors = New System.Windows.Forms.TextBox()
        Me.gbxRecipients.SuspendLayout()
        Me.pnlForm.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblCompany
        '
        Me.lblCompany.AutoSize = True
        Me.lblCompany.Location = New System.Drawing.Point(10, 10)
        Me.lblCompany.Name = "lblCompany"
        Me.lblCompany.Text = "Payer:"
        '
        'cbCompany
        '
        Me.cbCompany.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbCompany.Location = New System.Drawing.Point(10, 28)
        Me.cbCompany.Name = "cbCompany"
        Me.cbCompany.Size = New System.Drawing.Size(250, 21)
        Me.cbCompany.TabIndex = 0
        '
        'gbxRecipients
        '
        Me.gbxRecipients.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        Me.gbxRecipients.Controls.Add(Me.lblEmployees)
        Me.gbxRecipients.Controls.Add(Me.lstNotReady)
        Me.gbxRecipients.Controls.Add(Me.lbReadyToFile)
        Me.gbxRecipients.Controls.Add(Me.lstReady)
        Me.gbxRecipients.Location = New System.Drawing.Point(10, 58)
        Me.gbxRecipients.Name = "gbxRecipients"
        Me.gbxRecipients.Size = New System.Drawing.Size(250, 460)
        Me.gbxRecipients.TabIndex = 1
        Me.gbxRecipients.Text = "Recipients"
        '
        'lblEmployees
        '
        Me.lblEmployees.AutoSize = True
        Me.lblEmployees.Location = New System.Drawing.Point(8, 20)
        Me.lblEmployees.Name = "lblEmployees"
        Me.lblEmployees.Text = "Recipients (forms not ready to file)"
        '
        'lstNotReady
        '
        Me.lstNotReady.IntegralHeight = False
        Me.lstNotReady.Location = New System.Drawing.Point(8, 38)
        Me.lstNotReady.Name = "lstNotReady"
        Me.lstNotReady.Size = New System.Drawing.Size(234, 190)
        Me.lstNotReady.TabIndex = 0
        '
        'lbReadyToFile
        '
        Me.lbReadyToFile.AutoSize = True
        Me.lbReadyToFile.Location = New System.Drawing.Point(8, 236)
        Me.lbReadyToFile.Name = "lbReadyToFile"
        Me.lbReadyToFile.Text = "Recipients (forms ready to file)"
        '
        'lstReady
        '
        Me.lstReady.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        Me.lstReady.IntegralHeight = False
        Me.lstReady.Location = New System.Drawing.Point(8, 254)
        Me.lstReady.Name = "lstReady"
        Me.lstReady.Size = New System.Drawing.Size(234, 196)
        Me.lstReady.TabIndex = 1
        '
        'lblShow
        '
        Me.lblShow.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        Me.lblShow.AutoSize = True
        Me.lblShow.Location = New System.Drawing.Point(10, 530)
        Me.lblShow.Name = "lblShow"
        Me.lblShow.Text = "Show:"
        '
        'cbGetEfile
        '
        Me.cbGetEfile.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        Me.cbGetEfile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbGetEfile.Items.AddRange(New Object() {"All", "Forms not ready to file", "Forms ready to file"})
        Me.cbGetEfile.Location = New System.Drawing.Point(60, 526)
        Me.cbGetEfile.Name = "cbGetEfile"
        Me.cbGetEfile.Size = New System.Drawing.Size(200, 21)
        Me.cbGetEfile.TabIndex = 2
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        Me.btnSave.Enabled = False
        Me.btnSave.Location = New System.Drawing.Point(10, 560)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(120, 30)
        Me.btnSave.TabIndex = 3
        Me.btnSave.Text = "Save"
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(140, 560)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(120, 30)
        Me.btnClose.TabIndex = 4
        Me.btnClose.Text = "Close"
        '
        'pnlForm
        '
        Me.pnlForm.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlForm.AutoScroll = True
        Me.pnlForm.Controls.Add(Me.pgForm)
        Me.pnlForm.Controls.Add(Me.txtErrors)
        Me.pnlForm.Location = New System.Drawing.Point(270, 10)
        Me.pnlForm.Name = "pnlForm"
        Me.pnlForm.Size = New System.Drawing.Size(790, 590)
        Me.pnlForm.TabIndex = 5
        '
        'pgForm
        '
        Me.pgForm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pgForm.Name = "pgForm"
        Me.pgForm.PropertySort = System.Windows.Forms.PropertySort.NoSort
        Me.pgForm.ToolbarVisible = False
        Me.pgForm.TabIndex = 0
        '
        'txtErrors
        '
        Me.txtErrors.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.txtErrors.ForeColor = System.Drawing.Color.DarkRed
        Me.txtErrors.Multiline = True
        Me.txtErrors.Name = "txtErrors"
        Me.txtErrors.ReadOnly = True
        Me.txtErrors.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtErrors.Size = New System.Drawing.Size(790, 110)
        Me.txtErrors.TabIndex = 1
        '
        'DataList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1070, 610)
        Me.Controls.Add(Me.lblCompany)
        Me.Controls.Add(Me.cbCompany)
        Me.Controls.Add(Me.gbxRecipients)
        Me.Controls.Add(Me.lblShow)
        Me.Controls.Add(Me.cbGetEfile)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.pnlForm)
        Me.Name = "DataList"
        Me.Text = "Payer and Recipient Selection"
        Me.gbxRecipients.ResumeLayout(False)
        Me.gbxRecipients.PerformLayout()
        Me.pnlForm.ResumeLayout(False)
        Me.pnlForm.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblCompany As System.Windows.Forms.Label
    Friend WithEvents cbCompany As System.Windows.Forms.ComboBox
    Friend WithEvents gbxRecipients As System.Windows.Forms.GroupBox
    Friend WithEvents lblEmployees As System.Windows.Forms.Label
    Friend WithEvents lstNotReady As System.Windows.Forms.ListBox
    Friend WithEvents lbReadyToFile As System.Windows.Forms.Label
    Friend WithEvents lstReady As System.Windows.Forms.ListBox
    Friend WithEvents lblShow As System.Windows.Forms.Label
    Friend WithEvents cbGetEfile As System.Windows.Forms.ComboBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents pnlForm As System.Windows.Forms.Panel
    Friend WithEvents pgForm As System.Windows.Forms.PropertyGrid
    Friend WithEvents txtErrors As System.Windows.Forms.TextBox
End Class
