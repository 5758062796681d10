Imports LanraNix.TaxSoftware.Enums
Imports LanraNix.TaxSoftware.ViewModel

''' <summary>Help › About: the program's name, edition and version.</summary>
Public Class AboutSoftware
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblName As Label
    Friend WithEvents lblEdition As Label
    Friend WithEvents lblVersion As Label
    Friend WithEvents lblCopyright As Label
    Friend WithEvents cmdOK As Button

    Public Sub New()
        ' A fresh MdiHostVm loads the settings here, so the edition comes from what
        ' GetApplicationSettings reads, not from any window already open.
        Dim vm As New MdiHostVm()
        vm.GetApplicationSettings()
        Dim edition As String
        ' ACA and TaxRight are named directly; every other value, including the LaserLink value 2
        ' that CorpTaxOnly shares, falls to Case Else and reads "LaserLink", with " XL" added when
        ' CheckXLversion returns True.
        Select Case vm.SoftwareVersion
            Case ApplicationPermissionEnum.ACA
                edition = "ACA"
            Case ApplicationPermissionEnum.TaxRight
                edition = "TaxRight"
            Case Else
                edition = If(vm.CheckXLversion(), "LaserLink XL", "LaserLink")
        End Select
        lblName = New Label With {.Text = BaseVm.SoftwareTitle, .Font = New Font(Font, FontStyle.Bold), .Location = New Point(16, 16), .Size = New Size(360, 22)}
        lblEdition = New Label With {.Text = "Edition: " & edition, .Location = New Point(16, 44), .Size = New Size(360, 20)}
        ' The version is the running assembly's ProductVersion, not a value from the settings.
        lblVersion = New Label With {.Text = "Version " & Application.ProductVersion, .Location = New Point(16, 66), .Size = New Size(360, 20)}
        lblCopyright = New Label With {.Text = "For tax year " & BaseVm.SoftwareTaxYear & " information returns.", .Location = New Point(16, 88), .Size = New Size(360, 20)}
        cmdOK = New Button With {.Text = "OK", .Location = New Point(276, 116), .Size = New Size(100, 28), .DialogResult = DialogResult.OK}
        Controls.AddRange(New Control() {lblName, lblEdition, lblVersion, lblCopyright, cmdOK})
        ' cmdOK is both AcceptButton and CancelButton, so Enter, Esc and the button all close the
        ' dialog with DialogResult.OK.
        AcceptButton = cmdOK
        CancelButton = cmdOK
        ClientSize = New Size(392, 156)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        Text = "About " & BaseVm.SoftwareTitle
    End Sub
End Class
