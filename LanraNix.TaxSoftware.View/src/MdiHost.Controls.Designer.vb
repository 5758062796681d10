Partial Class MdiHost
    Inherits System.Windows.Forms.Form

    Friend WithEvents mnuMaster As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSummary As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPayerRecipients As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTotals As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDivider5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuUpgradeToXL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAboutEfileAcct As ToolStripMenuItem
    Friend WithEvents mnuExportPayerList As ToolStripMenuItem
    Friend WithEvents picQuickHelp As PictureBox
    Friend WithEvents ToolStripSeparator8 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator9 As ToolStripSeparator
    Public WithEvents mnuEmpForms As Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuW2 As Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuW2c As Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuW3 As Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuW3C As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu1095B As Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu1095C As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu1094B As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu1094C As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu1098 As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu1098E As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu1098T As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSepTax1 As Windows.Forms.ToolStripSeparator
    Public WithEvents mnu1099A As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu1099B As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu1099C As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu1099Cap As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu1099Div As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu1099G As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu1099Int As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu1099Ltc As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu1099misc As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu1099nec As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu1099Oid As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu1099Patr As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu1099Q As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu1099R As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu1099S As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu1099Sa As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSepTax2 As Windows.Forms.ToolStripSeparator
    Public WithEvents mnuW2g As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSepTax3 As Windows.Forms.ToolStripSeparator
    Public WithEvents mnu3921 As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu3922 As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSepTax4 As Windows.Forms.ToolStripSeparator
    Public WithEvents mnu5498 As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu5498Esa As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu5498sa As Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSepTax5 As Windows.Forms.ToolStripSeparator
    Public WithEvents mnu1096 As Windows.Forms.ToolStripMenuItem
    Public WithEvents acaMnu1095B As Windows.Forms.ToolStripMenuItem
    Public WithEvents acaMnu1095C As Windows.Forms.ToolStripMenuItem
    Public WithEvents acaMnu1094B As Windows.Forms.ToolStripMenuItem
    Public WithEvents acaMnu1094C As Windows.Forms.ToolStripMenuItem
    Friend WithEvents LSLmnuSepTax1 As Windows.Forms.ToolStripSeparator
    Friend WithEvents LSLmnuSepTaxACA As Windows.Forms.ToolStripSeparator
    Friend WithEvents popup1098 As Windows.Forms.ToolStripMenuItem
    Friend WithEvents popup1098E As Windows.Forms.ToolStripMenuItem
    Friend WithEvents popup1098T As Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As Windows.Forms.ToolStripSeparator
    Friend WithEvents popup1099A As Windows.Forms.ToolStripMenuItem
    Friend WithEvents popup1099B As Windows.Forms.ToolStripMenuItem
    Friend WithEvents popup1099C As Windows.Forms.ToolStripMenuItem
    Friend WithEvents MainCommonDialogSave As System.Windows.Forms.SaveFileDialog
    Friend WithEvents MainCommonDialogOpen As System.Windows.Forms.OpenFileDialog
    Friend WithEvents MainCommonDialogPreview As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents MainCommonDialogPrint As System.Drawing.Printing.PrintDocument
    Friend WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuManageFilersAndRecipients As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPayeeErr As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSepTax6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuNonEmpForm As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSepTax7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuACA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTaxPrint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuBenefit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPayerInfo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuBakRes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDivider1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuImportLastYear As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuImportCurrentYear As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDivider2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuTaxPrinter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDivider3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuUpdate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDivider4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuRegister As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTutorial As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVideo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuInstructions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeadlines As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRequest As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopup1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItemEmp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popupW2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popupW3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents popupW2c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popupW3c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemNonEmp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popup1099Cap As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popup1099Div As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popup1099G As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popup1099Int As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popup1099Ltc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popup1099Misc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popup1099Nec As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popup1099Oid As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popup1099Patr As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popup1099Q As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popup1099R As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popup1099S As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popup1099Sa As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents popupW2g As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents popup3921 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popup3922 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents popup5498 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popup5498Esa As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popup5498Sa As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents popup1096 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemACA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popup1095B As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popup1094B As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents popup1095C As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popup1094C As System.Windows.Forms.ToolStripMenuItem

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Form overrides dispose to clean up the component list.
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

End Class
