Imports System.Data.SQLite
Imports System.IO
Imports LanraNix.TaxSoftware.ViewModel
Imports LanraNix.Utilities

''' <summary>
''' Backs up the program's database to a file the user picks, and restores it from one. When the
''' program is closing (MdiHostVm.BExit) it offers the backup only and closes after it.
''' </summary>
Public Class BackupRestore
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' True only when an MdiHost window is open and its view model has BExit set; it hides Restore,
    ''' shortens the texts and makes a successful backup close this dialog.
    ''' </summary>
    Private ReadOnly _onExit As Boolean

    Friend WithEvents lblInfo As Label
    Friend WithEvents cmdBackup As Button
    Friend WithEvents cmdRestore As Button
    Friend WithEvents cmdClose As Button

    Public Sub New()
        ' With no MdiHost among the open forms, _onExit stays False and the full
        ' backup-and-restore dialog is shown.
        Dim host As MdiHost = Application.OpenForms.OfType(Of MdiHost)().FirstOrDefault()
        _onExit = host IsNot Nothing AndAlso host.CurrMdiHostVm.BExit
        lblInfo = New Label With {
            .Text = If(_onExit, "Back up your data to a file of your choice.",
                       "Back up your data to a file of your choice, or restore it from a backup." & vbCrLf &
                       "Restoring replaces all data now in the program with the backup's.") & vbCrLf & vbCrLf &
                    "Your data: " & BaseVm.DatabaseFile,
            .Location = New Point(16, 12), .Size = New Size(420, 90)}
        cmdBackup = New Button With {.Text = "Back Up...", .Location = New Point(16, 112), .Size = New Size(100, 28)}
        cmdRestore = New Button With {.Text = "Restore...", .Location = New Point(124, 112), .Size = New Size(100, 28), .Visible = Not _onExit}
        cmdClose = New Button With {.Text = "Close", .Location = New Point(336, 112), .Size = New Size(100, 28), .DialogResult = DialogResult.Cancel}
        Controls.AddRange(New Control() {lblInfo, cmdBackup, cmdRestore, cmdClose})
        CancelButton = cmdClose
        ClientSize = New Size(452, 156)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        Text = If(_onExit, "Data Backup", "Backup / Restore Data")
    End Sub

    Private Sub cmdBackup_Click(sender As Object, e As EventArgs) Handles cmdBackup.Click
        Using dlg As New SaveFileDialog With {
            .Title = "Back Up Data", .Filter = "Backup files (*.bak)|*.bak|All files (*.*)|*.*",
            .FileName = "TaxSoftware2021_" & Date.Today.ToString("yyyyMMdd") & ".bak"}
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
            Try
                Backup(dlg.FileName)
            Catch ex As Exception
                MsgBox("The backup failed: " & ex.Message, MsgBoxStyle.Exclamation, Text)
                ' A failed backup returns before the success message and before the close on exit,
                ' so the user can try again or close the dialog.
                Return
            End Try
            MsgBox("Your data was backed up to " & dlg.FileName & ".", MsgBoxStyle.Information, Text)
        End Using
        ' Only a completed backup reaches this line; while the program is closing, the dialog then
        ' closes itself.
        If _onExit Then Close()
    End Sub

    Private Sub cmdRestore_Click(sender As Object, e As EventArgs) Handles cmdRestore.Click
        Using dlg As New OpenFileDialog With {
            .Title = "Restore Data", .Filter = "Backup files (*.bak)|*.bak|All files (*.*)|*.*"}
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
            ' The confirmation comes after the file is chosen; any answer but Yes leaves the data
            ' unchanged.
            If MsgBox("All data now in the program will be replaced with the backup's. Continue?",
                      MsgBoxStyle.Question Or MsgBoxStyle.YesNo, Text) <> MsgBoxResult.Yes Then Return
            Try
                Restore(dlg.FileName)
            Catch ex As Exception
                MsgBox("The data could not be restored: " & ex.Message, MsgBoxStyle.Exclamation, Text)
                Return
            End Try
            MsgBox("Your data was restored from " & dlg.FileName & ".", MsgBoxStyle.Information, Text)
        End Using
    End Sub

    ''' <summary>Copies the program's database into backupFile (SQLite's online backup).</summary>
    Public Sub Backup(backupFile As String)
        BaseVm.EnsureDatabase()
        ' An old file at the chosen path is deleted first, so the target connection opens a new,
        ' empty database rather than the file that was there.
        If File.Exists(backupFile) Then File.Delete(backupFile)
        Using source As New SQLiteConnection(DbUtils.ResolveConnectionString(BaseVm.ConnectionString)),
              target As New SQLiteConnection(FileConnection(backupFile))
            source.Open()
            target.Open()
            ' A page count of -1 copies every page of "main" in one step; Nothing and 0 mean no
            ' progress callback and no retry wait.
            source.BackupDatabase(target, "main", "main", -1, Nothing, 0)
        End Using
    End Sub

    ''' <summary>
    ''' Replaces the program's database with the one in backupFile, which must be a database of
    ''' the program (it has the Setting table).
    ''' </summary>
    Public Sub Restore(backupFile As String)
        ' The existence check comes before any connection, because opening an SQLite connection to
        ' a missing path would create a new empty file there.
        If Not File.Exists(backupFile) Then Throw New FileNotFoundException("The backup file was not found.", backupFile)
        Using source As New SQLiteConnection(FileConnection(backupFile))
            source.Open()
            Try
                ' Counting the Setting rows is the test that the file is the program's database: a
                ' file without that table, or one that is not SQLite, raises SQLiteException. The
                ' program's database is not opened yet, so it stays as it was.
                Using check As New SQLiteCommand("Select count(*) from Setting;", source)
                    check.ExecuteScalar()
                End Using
            Catch ex As SQLiteException
                Throw New InvalidDataException(Path.GetFileName(backupFile) & " is not a backup of the program's data.", ex)
            End Try
            Using target As New SQLiteConnection(DbUtils.ResolveConnectionString(BaseVm.ConnectionString))
                target.Open()
                ' The copy now runs from the backup into the program's database, replacing every
                ' page of it.
                source.BackupDatabase(target, "main", "main", -1, Nothing, 0)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Builds a connection string with only the Data Source set to the path; both Backup and
    ''' Restore use it for the backup file.
    ''' </summary>
    Private Shared Function FileConnection(file As String) As String
        Return New SQLiteConnectionStringBuilder With {.DataSource = file}.ToString()
    End Function
End Class
