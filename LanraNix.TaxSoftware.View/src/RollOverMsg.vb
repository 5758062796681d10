''' <summary>
''' Help › Benefits of E-file: what e-filing gives (picEfileMsg; for the ACA edition pnlEfileACAmsg).
''' MdiHost picks the message, the caption and the size; picTestPrint is the test-print note.
''' </summary>
Public Class RollOverMsg
    Inherits System.Windows.Forms.Form

    Friend WithEvents pnlEfileACAmsg As Panel
    Friend WithEvents picEfileMsg As PictureBox
    Friend WithEvents picTestPrint As PictureBox
    Friend WithEvents cmdOK As Button

    Public Sub New()
        ' The ACA panel and the two picture boxes share the location (2, 8) and nearly the same
        ' size, so they lie on top of one another. Which one shows depends on their Visible flags,
        ' and only picTestPrint starts hidden.
        pnlEfileACAmsg = New Panel With {.Location = New Point(2, 8), .Size = New Size(470, 170)}
        pnlEfileACAmsg.Controls.Add(MessageLabel(
            "Benefits of e-filing your ACA forms" & vbCrLf & vbCrLf &
            "• Forms 1095-B and 1095-C with their transmittals go to the IRS electronically: no paper to print and mail." & vbCrLf &
            "• The filing deadline for electronic filing is later than for paper." & vbCrLf &
            "• You see the status of every form you filed from the E-File menu." & vbCrLf &
            "• Forms with 250 or more returns must be filed electronically."))
        picEfileMsg = New PictureBox With {.Location = New Point(2, 8), .Size = New Size(470, 175)}
        picEfileMsg.Controls.Add(MessageLabel(
            "Benefits of e-filing" & vbCrLf & vbCrLf &
            "• Your forms go to the IRS electronically: no paper forms to print, sort and mail." & vbCrLf &
            "• The filing deadline for electronic filing is later than for paper." & vbCrLf &
            "• The forms are checked before they are sent, and you see the status of each one from the E-File menu." & vbCrLf &
            "• Create your e-file account from E-File › Create an E-file Account."))
        picTestPrint = New PictureBox With {.Location = New Point(2, 8), .Size = New Size(470, 175), .Visible = False}
        picTestPrint.Controls.Add(MessageLabel(
            "Print a test page on plain paper first and hold it against your pre-printed forms to check the alignment."))
        cmdOK = New Button With {.Text = "OK", .Location = New Point(195, 195), .Size = New Size(90, 28)}
        Controls.AddRange(New Control() {pnlEfileACAmsg, picEfileMsg, picTestPrint, cmdOK})
        ' Enter triggers OK, which closes the window. No CancelButton is set, so Esc is not tied
        ' to any button.
        AcceptButton = cmdOK
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        ' With a manual start position the window opens at its Location property rather than being
        ' centered, so a position set by the caller is kept.
        StartPosition = FormStartPosition.Manual
        Size = New Size(490, 270)
    End Sub

    ''' <summary>
    ''' Each message is a label that fills its container with 8 pixels of padding, so the long
    ''' bullet lines wrap inside the 470-pixel width.
    ''' </summary>
    Private Shared Function MessageLabel(text As String) As Label
        Return New Label With {.Text = text, .Dock = DockStyle.Fill, .Padding = New Padding(8)}
    End Function

    ''' <summary>
    ''' The button sets no DialogResult, so a modal caller gets Cancel when the window closes.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Close()
    End Sub
End Class
