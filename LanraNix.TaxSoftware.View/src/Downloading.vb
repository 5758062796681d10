Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports LanraNix.TaxSoftware.UpdateCheck

''' <summary>
''' Downloads a newer version of the program, when the update service has one, into the update
''' folder (MdiHost.UpdateFolder); the window is open while the download runs. The file is a .part
''' file until it is complete and its MD5 matches the one in its name; then it becomes the .msi
''' that MdiHost offers to install. ByUser is True when the user cancelled.
''' </summary>
Public Class Downloading
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set in FormClosing whenever the window closes before the completion handler has run, which
    ''' means the user cancelled or closed it.
    ''' </summary>
    Public ByUser As Boolean

    Friend WithEvents lblStatus As Label
    Friend WithEvents pbProgress As ProgressBar
    Friend WithEvents cmdCancel As Button

    ''' <summary>
    ''' Declared WithEvents so the two handlers below receive its events; it stays Nothing when no
    ''' download starts.
    ''' </summary>
    Private WithEvents _client As WebClient
    Private _targetFile As String
    Private _partFile As String
    ''' <summary>
    ''' The completion handler sets this first, so the Close it calls is not taken for a user cancel
    ''' in FormClosing.
    ''' </summary>
    Private _finished As Boolean

    Public Sub New(version As String, productId As Integer)
        lblStatus = New Label With {.Location = New Point(16, 12), .Size = New Size(400, 36)}
        pbProgress = New ProgressBar With {.Location = New Point(16, 52), .Size = New Size(400, 20)}
        cmdCancel = New Button With {.Text = "Cancel", .Location = New Point(316, 84), .Size = New Size(100, 28)}
        Controls.AddRange(New Control() {lblStatus, pbProgress, cmdCancel})
        CancelButton = cmdCancel
        ClientSize = New Size(432, 124)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        Text = "Downloading Update"

        ' The check runs synchronously in the constructor. With no new file name it returns early,
        ' and the window is never shown.
        Dim checker As New UpdateChecker(version, productId)
        checker.CheckNewVersion()
        If String.IsNullOrEmpty(checker.NewVersionFile) Then Return
        Directory.CreateDirectory(MdiHost.UpdateFolder)
        _targetFile = Path.Combine(MdiHost.UpdateFolder, checker.NewVersionFile)
        ' A finished .msi from an earlier run means nothing is downloaded and the window is not
        ' shown.
        If File.Exists(_targetFile) Then Return
        ' Downloading under the .part name keeps the final name for complete, verified files only,
        ' which is what the existence check above relies on.
        _partFile = _targetFile & ".part"
        lblStatus.Text = "A new version is available. Downloading " & checker.NewVersionFile & " ..."
        _client = New WebClient()
        _client.DownloadFileAsync(New Uri(checker.NewVersionAddress), _partFile)
        ' The window is shown modelessly and only after the download has started; the constructor
        ' returns while the download runs.
        Show()
    End Sub

    Private Sub _client_DownloadProgressChanged(sender As Object, e As DownloadProgressChangedEventArgs) Handles _client.DownloadProgressChanged
        ' The percentage is clamped to the bar's 0–100 range, so setting Value can't throw on an
        ' out-of-range figure.
        pbProgress.Value = Math.Max(0, Math.Min(100, e.ProgressPercentage))
    End Sub

    Private Sub _client_DownloadFileCompleted(sender As Object, e As AsyncCompletedEventArgs) Handles _client.DownloadFileCompleted
        _finished = True
        _client.Dispose()
        Dim failure As String = Nothing
        ' failure stays Nothing on success. It is an empty string on cancel, so the .part file is
        ' deleted with no message, and holds the reason otherwise.
        If e.Cancelled Then
            failure = String.Empty
        ElseIf e.Error IsNot Nothing Then
            failure = e.Error.Message
        ElseIf Not String.Equals(Md5Of(_partFile), Md5InName(_targetFile), StringComparison.OrdinalIgnoreCase) Then
            failure = "the downloaded file is damaged."
        End If
        If failure Is Nothing Then
            ' Any file already at the target is deleted first, because File.Move fails when the
            ' destination exists.
            If File.Exists(_targetFile) Then File.Delete(_targetFile)
            File.Move(_partFile, _targetFile)
        Else
            If File.Exists(_partFile) Then File.Delete(_partFile)
            If failure.Length > 0 Then MsgBox("The update could not be downloaded: " & failure, MsgBoxStyle.Exclamation, Text)
        End If
        ' When the user has already closed the window, the cancelled download completes
        ' afterwards; this check skips Close on a disposed form.
        If Not IsDisposed Then Close()
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Close()
    End Sub

    Private Sub Downloading_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' An early close requests CancelAsync; the completion handler then runs with Cancelled set
        ' and deletes the .part file. The ?. covers the case where no client was created.
        If Not _finished Then
            ByUser = True
            _client?.CancelAsync()
        End If
    End Sub

    Private Shared Function Md5Of(file As String) As String
        Using md5 As MD5 = MD5.Create(), stream As FileStream = IO.File.OpenRead(file)
            ' ComputeHash gives 16 bytes. BitConverter writes them as dash-separated upper-case
            ' hex, and removing the dashes leaves 32 characters.
            Return BitConverter.ToString(md5.ComputeHash(stream)).Replace("-", "")
        End Using
    End Function

    ''' <summary>The MD5 in a name such as LaserLink_21.1.2.0_0123456789abcdef0123456789abcdef.msi.</summary>
    Private Shared Function Md5InName(file As String) As String
        ' In the example, the third underscore piece is the hash. A name with fewer than three
        ' pieces returns an empty string, which never equals a computed hash, so the download
        ' counts as damaged.
        Dim parts As String() = Path.GetFileNameWithoutExtension(file).Split("_"c)
        Return If(parts.Length > 2, parts(2), String.Empty)
    End Function
End Class
