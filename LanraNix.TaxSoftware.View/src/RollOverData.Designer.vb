<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class RollOverData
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
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.lblPath = New System.Windows.Forms.Label()
        Me.txtPath = New System.Windows.Forms.TextBox()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.optAllCompanies = New System.Windows.Forms.RadioButton()
        Me.optSingleCompany = New System.Windows.Forms.RadioButton()
        Me.cboCompany = New System.Windows.Forms.ComboBox()
        Me.btnImport = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.dlgOpen = New System.Windows.Forms.OpenFileDialog()
        Me.SuspendLayout()
        '
        'lblInfo
        '
        Me.lblInfo.Location = New System.Drawing.Point(12, 9)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(560, 40)
        Me.lblInfo.Text = "Copies payers and their recipients from last year's database of this program into this year's."
        '
        'lblPath
        '
        Me.lblPath.AutoSize = True
        Me.lblPath.Location = New System.Drawing.Point(12, 58)
        Me.lblPath.Name = "lblPath"
        Me.lblPath.Text = "Last year's database"
        '
        'txtPath
        '
        Me.txtPath.Location = New System.Drawing.Point(160, 55)
        Me.txtPath.Name = "txtPath"
        Me.txtPath.Size = New System.Drawing.Size(312, 22)
        Me.txtPath.TabIndex = 0
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(480, 52)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(92, 28)
        Me.btnBrowse.TabIndex = 1
        Me.btnBrowse.Text = "Browse..."
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'optAllCompanies
        '
        Me.optAllCompanies.AutoSize = True
        Me.optAllCompanies.Checked = True
        Me.optAllCompanies.Location = New System.Drawing.Point(15, 95)
        Me.optAllCompanies.Name = "optAllCompanies"
        Me.optAllCompanies.TabIndex = 2
        Me.optAllCompanies.TabStop = True
        Me.optAllCompanies.Text = "All payers and their recipients"
        Me.optAllCompanies.UseVisualStyleBackColor = True
        '
        'optSingleCompany
        '
        Me.optSingleCompany.AutoSize = True
        Me.optSingleCompany.Location = New System.Drawing.Point(15, 125)
        Me.optSingleCompany.Name = "optSingleCompany"
        Me.optSingleCompany.TabIndex = 3
        Me.optSingleCompany.Text = "One payer and its recipients"
        Me.optSingleCompany.UseVisualStyleBackColor = True
        '
        'cboCompany
        '
        Me.cboCompany.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCompany.Enabled = False
        Me.cboCompany.Location = New System.Drawing.Point(35, 155)
        Me.cboCompany.Name = "cboCompany"
        Me.cboCompany.Size = New System.Drawing.Size(437, 24)
        Me.cboCompany.TabIndex = 4
        '
        'btnImport
        '
        Me.btnImport.Location = New System.Drawing.Point(380, 200)
        Me.btnImport.Name = "btnImport"
        Me.btnImport.Size = New System.Drawing.Size(92, 28)
        Me.btnImport.TabIndex = 5
        Me.btnImport.Text = "Import"
        Me.btnImport.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(480, 200)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(92, 28)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'dlgOpen
        '
        Me.dlgOpen.Filter = "Database of this program (*.db)|*.db|All files (*.*)|*.*"
        Me.dlgOpen.Title = "Last year's database"
        '
        'RollOverData
        '
        Me.AcceptButton = Me.btnImport
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(585, 240)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.lblPath)
        Me.Controls.Add(Me.txtPath)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.optAllCompanies)
        Me.Controls.Add(Me.optSingleCompany)
        Me.Controls.Add(Me.cboCompany)
        Me.Controls.Add(Me.btnImport)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RollOverData"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Import Prior Year Payer & Recipient Data"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents lblPath As System.Windows.Forms.Label
    Friend WithEvents txtPath As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents optAllCompanies As System.Windows.Forms.RadioButton
    Friend WithEvents optSingleCompany As System.Windows.Forms.RadioButton
    Friend WithEvents cboCompany As System.Windows.Forms.ComboBox
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents dlgOpen As System.Windows.Forms.OpenFileDialog
End Class
