''' <summary>
''' Tells the user, before startup brings the database to the program's version, that this is
''' about to happen.
''' </summary>
Public Class DbUpdate
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblMessage As Label
    Friend WithEvents cmdOK As Button

    Public Sub New()
        ' The form only informs; it runs no update itself, and the code that shows it does the
        ' work after OK.
        lblMessage = New Label With {
            .Text = "This version of the program brings your data up to date." & vbCrLf & vbCrLf &
                    "Your database will now be updated. This takes a moment; please do not close the program.",
            .Location = New Point(16, 16), .Size = New Size(380, 80)}
        cmdOK = New Button With {.Text = "OK", .Location = New Point(316, 104), .Size = New Size(80, 28), .DialogResult = DialogResult.OK}
        Controls.AddRange(New Control() {lblMessage, cmdOK})
        ' Enter presses OK; there is no CancelButton, so Esc does not close the dialog.
        AcceptButton = cmdOK
        ClientSize = New Size(412, 144)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        Text = "Database Update"
    End Sub
End Class
