''' <summary>Shown when the program can't reach the Internet (the update check, registration).</summary>
Public Class NoConnection
    Inherits System.Windows.Forms.Form

    Friend WithEvents lbCheckInternet As Label
    Friend WithEvents lbRegister As Label
    Friend WithEvents cmdClose As Button

    Public Sub New()
        lbCheckInternet = New Label With {
            .Text = "Unable to connect to the Internet." & vbCrLf & "Please check your Internet connection and try again.",
            .Location = New Point(40, 16), .Size = New Size(360, 40)}
        lbRegister = New Label With {
            .Text = "You can register your software from Utilities › Register Your Software once you are connected.",
            .Location = New Point(40, 60), .Size = New Size(360, 36)}
        ' Setting DialogResult to Cancel makes this button end a modal ShowDialog call with
        ' Cancel, which is also what closing the window any other way returns.
        cmdClose = New Button With {.Text = "Close", .Location = New Point(300, 104), .Size = New Size(100, 28), .DialogResult = DialogResult.Cancel}
        Controls.AddRange(New Control() {lbCheckInternet, lbRegister, cmdClose})
        ' Enter and Esc are both tied to the one button, so either key dismisses the message.
        AcceptButton = cmdClose
        CancelButton = cmdClose
        ClientSize = New Size(416, 144)
        ' A fixed dialog with no maximize or minimize box keeps the hand-placed labels and button
        ' where they are set above, inside the 416 by 144 client area.
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        Text = "No Internet Connection"
    End Sub

    ''' <summary>
    ''' Closes the window when it is shown modelessly too, where the button's DialogResult alone
    ''' would not close it.
    ''' </summary>
    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Close()
    End Sub
End Class
