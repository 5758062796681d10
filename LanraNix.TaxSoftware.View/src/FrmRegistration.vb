Imports LanraNix.TaxSoftware.ViewModel

''' <summary>
''' Registration of the program: the product key is confirmed by the vendor's licence server.
''' "Not Now" goes on unregistered.
''' </summary>
Public Class FrmRegistration
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Performs the registration and holds the Message shown after each attempt.
    ''' </summary>
    Private ReadOnly _vm As New RegistrationVm()

    Friend WithEvents lblInfo As Label
    Friend WithEvents lblName As Label
    Friend WithEvents txtName As TextBox
    Friend WithEvents lblEmail As Label
    Friend WithEvents txtEmail As TextBox
    Friend WithEvents lblProductKey As Label
    Friend WithEvents txtProductKey As TextBox
    Friend WithEvents cmdRegister As Button
    Friend WithEvents cmdNotNow As Button

    ''' <summary>
    ''' The controls are created and laid out here in code; the fixed border and the missing
    ''' maximize box keep these absolute positions valid.
    ''' </summary>
    Public Sub New()
        lblInfo = New Label With {
            .Text = "This copy of " & BaseVm.SoftwareTitle & " is not registered." & vbCrLf &
                    "Enter the product key from your purchase to register it.",
            .Location = New Point(16, 12), .Size = New Size(400, 40)}
        lblName = New Label With {.Text = "Name:", .Location = New Point(16, 62), .Size = New Size(100, 20)}
        txtName = New TextBox With {.Location = New Point(120, 60), .Size = New Size(296, 22)}
        lblEmail = New Label With {.Text = "E-mail:", .Location = New Point(16, 92), .Size = New Size(100, 20)}
        txtEmail = New TextBox With {.Location = New Point(120, 90), .Size = New Size(296, 22)}
        lblProductKey = New Label With {.Text = "Product key:", .Location = New Point(16, 122), .Size = New Size(100, 20)}
        ' Input stops at 14 characters, so a longer key can't be typed or pasted.
        txtProductKey = New TextBox With {.Location = New Point(120, 120), .Size = New Size(296, 22), .MaxLength = 14}
        cmdRegister = New Button With {.Text = "Register", .Location = New Point(236, 160), .Size = New Size(86, 28)}
        ' With DialogResult set to Cancel, this button closes a modal dialog without needing a
        ' Click handler, and the dialog returns Cancel.
        cmdNotNow = New Button With {.Text = "Not Now", .Location = New Point(330, 160), .Size = New Size(86, 28), .DialogResult = DialogResult.Cancel}
        Controls.AddRange(New Control() {lblInfo, lblName, txtName, lblEmail, txtEmail, lblProductKey, txtProductKey, cmdRegister, cmdNotNow})
        ' Enter presses Register and Esc presses Not Now.
        AcceptButton = cmdRegister
        CancelButton = cmdNotNow
        ClientSize = New Size(432, 202)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        Text = "Register Your Software"
    End Sub

    Private Sub cmdRegister_Click(sender As Object, e As EventArgs) Handles cmdRegister.Click
        Cursor = Cursors.WaitCursor
        ' Register runs on the UI thread until it returns, which is why the wait cursor is set
        ' around it.
        Dim registered As Boolean = _vm.Register(txtProductKey.Text, txtName.Text, txtEmail.Text)
        Cursor = Cursors.Default
        ' The message comes from the view model in both cases; only the icon depends on the
        ' outcome.
        MsgBox(_vm.Message, If(registered, MsgBoxStyle.Information, MsgBoxStyle.Exclamation), Text)
        If registered Then
            ' Setting DialogResult closes a modal dialog with OK. After a failed attempt the form
            ' stays open so the key can be corrected.
            DialogResult = DialogResult.OK
        End If
    End Sub
End Class
