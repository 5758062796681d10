Imports System.Collections.Specialized
Imports System.Net
Imports System.Text
Imports LanraNix.TaxSoftware.ViewModel

''' <summary>
''' Utilities › Upgrade to XL Version: the upgrade is bought from the vendor's store (address:
''' the StoreAddress setting). The program becomes the XL version only through a registered XL
''' product key (MdiHostVm.CheckXLversion); until then it stays as it is.
''' </summary>
Public Class UpgradeVersion
    Inherits System.Windows.Forms.Form

    Private ReadOnly _vm As MdiHostVm
    Private ReadOnly _host As MdiHost

    Friend WithEvents lblInfo As Label
    Friend WithEvents cmdPurchase As Button
    Friend WithEvents cmdCancel As Button

    Friend Sub New(vm As MdiHostVm, host As MdiHost)
        _vm = vm
        _host = host
        lblInfo = New Label With {
            .Text = "Upgrade " & BaseVm.SoftwareTitle & " to the XL Version." & vbCrLf & vbCrLf &
                    "The upgrade is a purchase from the LanraNix store. Once it is paid, register the XL product key " &
                    "you receive (Utilities › Register Your Software) to turn the XL Version on.",
            .Location = New Point(16, 12), .Size = New Size(400, 90)}
        cmdPurchase = New Button With {.Text = "Purchase", .Location = New Point(208, 110), .Size = New Size(100, 28)}
        cmdCancel = New Button With {.Text = "Cancel", .Location = New Point(316, 110), .Size = New Size(100, 28), .DialogResult = DialogResult.Cancel}
        Controls.AddRange(New Control() {lblInfo, cmdPurchase, cmdCancel})
        AcceptButton = cmdPurchase
        CancelButton = cmdCancel
        ClientSize = New Size(432, 152)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        Text = "Upgrade to XL Version"
    End Sub

    Private Sub cmdPurchase_Click(sender As Object, e As EventArgs) Handles cmdPurchase.Click
        Dim answer As String
        Cursor = Cursors.WaitCursor
        Try
            Using client As New WebClient()
                Dim order As New NameValueCollection From {{"productId", _vm.ProductIdLaserlink.ToString()}, {"upgrade", "XL"}}
                answer = Encoding.UTF8.GetString(client.UploadValues(Global.LanraNix.TaxSoftware.View.My.Settings.StoreAddress, order)).Trim()
            End Using
        Catch ex As WebException
            Cursor = Cursors.Default
            MsgBox("Unable to connect to the LanraNix store." & vbCrLf & "Please check your Internet connection and try again.", MsgBoxStyle.Exclamation, Text)
            Return
        End Try
        Cursor = Cursors.Default
        If answer.StartsWith("unpaid", StringComparison.OrdinalIgnoreCase) Then
            MsgBox("The store received no payment for the upgrade, so " & BaseVm.SoftwareTitle & " stays as it is.", MsgBoxStyle.Information, Text)
        Else
            MsgBox("The store's answer could not be read; the upgrade was not made.", MsgBoxStyle.Exclamation, Text)
        End If
        If _vm.CheckXLversion() Then
            _host.mnuUpgradeToXL.Visible = False
            _host.mnuDivider5.Visible = False
            _host.Text = BaseVm.SoftwareTitle & " - XL Version"
        End If
        Close()
    End Sub
End Class
