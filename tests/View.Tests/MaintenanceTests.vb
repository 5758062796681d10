Imports System.Data.SQLite
Imports System.IO
Imports System.Net
Imports System.Threading.Tasks
Imports LanraNix.TaxSoftware.UpdateCheck
Imports LanraNix.TaxSoftware.View
Imports LanraNix.TaxSoftware.ViewModel
Imports LanraNix.Utilities
Imports Xunit

' Utilities: backup and restore, the FTE calculator, the update check.
Public Class MaintenanceTests

    <Fact>
    Public Sub RestoreBringsBackTheBackedUpDataAndRefusesOtherFiles()
        ' Putting a new GUID in "N" form (32 hex digits, no dashes) into the folder name gives
        ' every run its own folder and database.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "h7-backup-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        ' Must come before EnsureDatabase: the database file follows this AppDomain value, as the
        ' first-start test checks by finding the file in its folder.
        AppDomain.CurrentDomain.SetData("DataDirectory", folder)
        BaseVm.EnsureDatabase()
        ' The value written before the backup is the one a restore must bring back. The backup
        ' file sits in the same temp folder as the database.
        DbUtils.ExecuteSqLiteNonQuery(BaseVm.ConnectionString, "INSERT INTO Filer (EntityName1) VALUES ('Before')")
        Dim window As New BackupRestore()
        Dim backupFile As String = Path.Combine(folder, "data.bak")
        window.Backup(backupFile)
        ' Changing the row after the backup makes the restore visible, because reading 'Before'
        ' again can only come from the backup file.
        DbUtils.ExecuteSqLiteNonQuery(BaseVm.ConnectionString, "UPDATE Filer SET EntityName1 = 'After'")

        window.Restore(backupFile)

        ' Rows(0)(0) reads the single Filer row, since only one row was inserted.
        Assert.Equal("Before", DbUtils.ExecuteSqLiteDataset(BaseVm.ConnectionString, "SELECT EntityName1 FROM Filer").Tables(0).Rows(0)(0))
        Dim notABackup As String = Path.Combine(folder, "notes.bak")
        ' The name keeps the .bak extension, so the refusal has to come from the file's content
        ' and not from its name.
        File.WriteAllText(notABackup, "not a database")
        Assert.Throws(Of InvalidDataException)(Sub() window.Restore(notABackup))
        ' Reading 'Before' again shows that a refused restore leaves the current database as it
        ' was.
        Assert.Equal("Before", DbUtils.ExecuteSqLiteDataset(BaseVm.ConnectionString, "SELECT EntityName1 FROM Filer").Tables(0).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub FteCountsFullTimeAndCappedPartTimeHoursRoundedDown()
        Dim calculator As New FteCalculator()
        ' Builds one grid row as an Object array: the name, then the same hour count repeated
        ' twelve times, 13 cells in all.
        Dim hours = Function(name As String, h As Integer) New Object() {name}.Concat(Enumerable.Repeat(CObj(h), 12)).ToArray()
        ' Going by the expected result, 130 hours counts as one full-time person.
        calculator.dgvHours.Rows.Add(hours("Full-time", 130))
        ' 125 hours does not count as full time. It enters the part-time sum capped at 120.
        calculator.dgvHours.Rows.Add(hours("Over 120", 125))
        ' 60 hours adds half of the 120-hour divisor.
        calculator.dgvHours.Rows.Add(hours("Half", 60))

        ' 1 full-time + (120 + 60) / 120 = 2.5 a month: rounded down to 2.
        Assert.Equal(2, calculator.Calculate())
    End Sub

    ''' <summary>
    ''' Drives UpdateChecker against a local HTTP server whose answer the test sets, then runs the
    ''' host's update timer once.
    ''' </summary>
    <Fact>
    Public Sub UpdateCheckOffersOnlyANewerVersion()
        ' The update service of this test answers on a free port, named by the program's setting.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        ' Binding to port 0 lets the OS pick a free port, which is read back and then released for
        ' HttpListener. HttpListener prefixes must end in '/'.
        Dim address As String = "http://127.0.0.1:" & CType(probe.LocalEndpoint, IPEndPoint).Port & "/"
        probe.Stop()
        Dim settings = LanraNix.TaxSoftware.View.My.MySettings.Default
        ' Kept so the program's update-service setting can be put back at the end.
        Dim priorAddress As Object = settings("UpdateServiceAddress")
        settings("UpdateServiceAddress") = address
        ' The serving lambda captures this variable and reads it on every request, so changing it
        ' between checks changes the next answer.
        Dim served As String = Nothing
        Using listener As New HttpListener()
            listener.Prefixes.Add(address)
            listener.Start()
            Dim serve = Task.Run(
                Sub()
                    ' GetContext blocks until a request arrives. Each request is answered with the
                    ' current served text as UTF-8 bytes.
                    While listener.IsListening
                        Dim context As HttpListenerContext
                        Try
                            context = listener.GetContext()
                        Catch ex As HttpListenerException
                            ' Stopping the listener makes the blocked GetContext throw
                            ' HttpListenerException, which ends the loop and the task.
                            Return
                        End Try
                        Dim body As Byte() = System.Text.Encoding.UTF8.GetBytes(served)
                        context.Response.OutputStream.Write(body, 0, body.Length)
                        context.Response.Close()
                    End While
                End Sub)
            Dim checker As New UpdateChecker("21.1.9.0", 2)

            served = "LaserLink_21.1.10.0_0123456789abcdef0123456789abcdef.msi"
            checker.CheckNewVersion()
            Assert.Equal(served, checker.NewVersionFile)

            ' The same version as the installed one is not offered, and NewVersionFile is reset to
            ' empty.
            served = "LaserLink_21.1.9.0_0123456789abcdef0123456789abcdef.msi"
            checker.CheckNewVersion()
            Assert.Equal(String.Empty, checker.NewVersionFile)

            ' The update timer while an update is still being downloaded (only its .part file is there).
            Dim part As String = Path.Combine(MdiHost.UpdateFolder, "LaserLink_21.1.10.0_0123456789abcdef0123456789abcdef.msi.part")
            ' An empty .part file under the name that was offered above stands for a download
            ' still in progress.
            Directory.CreateDirectory(MdiHost.UpdateFolder)
            File.WriteAllText(part, "")
            ' Points DataDirectory at another fresh temp folder before the host below is built.
            AppDomain.CurrentDomain.SetData("DataDirectory", Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "Updates_" & Guid.NewGuid().ToString("N"))).FullName)
            Using host As New MdiHost()
                ' Timer_Tick is non-public, so it is reached by reflection with sender and
                ' EventArgs arguments. Any exception inside it comes out as
                ' TargetInvocationException and fails the test.
                GetType(MdiHost).GetMethod("Timer_Tick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(host, {host, EventArgs.Empty})
            End Using
            File.Delete(part)
            ' Ends the serving task through the exception caught above.
            listener.Stop()
        End Using
        ' Restores the setting value read before the test changed it.
        settings("UpdateServiceAddress") = priorAddress
    End Sub
End Class
