Imports System.IO
Imports LanraNix.TaxSoftware.Enums
Imports LanraNix.TaxSoftware.UpdateCheck
Imports LanraNix.TaxSoftware.ViewModel
Partial Class MdiHost
    Inherits Form

    Private ReadOnly _interval As Object

    ''' <summary>
    ''' StartUpdating enables this timer and sets its interval from _interval. Each tick runs
    ''' Timer_Tick, which repeats the update check while the application is open.
    ''' </summary>
    Friend WithEvents Timer As System.Windows.Forms.Timer
    ''' <summary>
    ''' mnuEfileAccount_Click switches these five e-file items together after a login: the account
    ''' item is disabled and the other four are enabled.
    ''' </summary>
    Public WithEvents mnuEfileAccount As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuElectronicFiling As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuEfileProgress As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuEfileSite As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuEfileSettings As System.Windows.Forms.ToolStripMenuItem

    Private Sub mnuUserGuide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CloseForms()
        ' The help file opens only when, after CloseForms, no MDI child whose name contains
        ' "datalist" (case-insensitive) is still open. Most menu actions below use the same guard.
        If MdiChildren.Where(Function(child) child.Name.ToLower().Contains("datalist")).Select(Function(child) 1).Count <= 0 Then

            Dim helpFileName As String
            ' The help file depends on the edition: ACA uses HelpFileAca, LaserLink uses Helpfile,
            ' and any other edition falls through to HelpfileTR.
            If CurrMdiHostVm.SoftwareVersion = ApplicationPermissionEnum.ACA Then
                helpFileName = CurrMdiHostVm.HelpFileAca
            Else
                If CurrMdiHostVm.SoftwareVersion = ApplicationPermissionEnum.LaserLink Then
                    helpFileName = CurrMdiHostVm.Helpfile
                Else
                    helpFileName = CurrMdiHostVm.HelpfileTR
                End If

            End If

            ' The help file name is resolved against the application's install folder, and the
            ' viewer opens at its table of contents.
            Help.ShowHelp(Me, My.Application.Info.DirectoryPath & "\" & helpFileName, HelpNavigator.TableOfContents, Nothing)
            Cursor = Cursors.Default
        End If
    End Sub


    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' When the local updater is not up to date, a new download starts only if the server
        ' offers a file whose 32-character hash, read from its name, differs from the hash in the
        ' local updater's name. If the hashes match, the tick does nothing.
        If CheckUpdater() <> UpdaterStatus.UpToDate Then
            Dim updateFile As FileInfo = GetUpdater()
            Dim updateMd5Hash As Object = GetMd5FromFileName(updateFile.Name)
            Dim checker As New UpdateChecker(GetCurrentVersion, GetProductId())
            checker.CheckNewVersion()
            If (Not String.IsNullOrEmpty(checker.NewVersionFile)) AndAlso (Not updateMd5Hash = GetMd5FromFileName(checker.NewVersionFile)) Then
                CheckNewVersion(GetCurrentVersion)
                Return
            End If
        Else
            CheckNewVersion(GetCurrentVersion)
        End If
    End Sub

#Region "Menu actions"
    ''' <summary>
    ''' Disposing each MDI child closes it, so a menu action that calls this first starts with an
    ''' empty workspace.
    ''' </summary>
    Public Sub CloseForms()
        For Each ChildForm As Form In Me.MdiChildren()
            ChildForm.Dispose()
        Next
    End Sub

    Private Sub mnuRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CloseForms()
        Dim frmReg As New FrmRegistration
        frmReg.ShowDialog()
    End Sub

    Private Sub mnuBakRes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CloseForms()
        If MdiChildren.Where(Function(child) child.Name.ToLower().Contains("datalist")).Select(Function(child) 1).Count <= 0 Then
            Dim backupForm As New BackupRestore
            backupForm.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Only one RollOverMsg window may exist at a time. A second click while one is open does
    ''' nothing beyond closing the MDI children.
    ''' </summary>
    Private Sub mnuBenefit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CloseForms()
        If Application.OpenForms.OfType(Of RollOverMsg)().Count() = 0 Then

            Dim benefits As New RollOverMsg


            benefits.Text = CurrMdiHostVm.BenefitPopup
            ' ACA shows the message panel. Other editions show the picture instead and move the OK
            ' button to 190. Both cases use a 490 by 270 window.
            If CurrMdiHostVm.SoftwareVersion = ApplicationPermissionEnum.ACA Then
                benefits.pnlEfileACAmsg.Visible = True
                benefits.picEfileMsg.Visible = False
                benefits.picTestPrint.Visible = False
                benefits.Size = New Size(490, 270)
            Else
                benefits.picEfileMsg.Visible = True
                benefits.pnlEfileACAmsg.Visible = False
                benefits.picTestPrint.Visible = False
                benefits.cmdOK.Top = 190
                benefits.Size = New Size(490, 270)
            End If


            benefits.picTestPrint.Visible = False
            benefits.picEfileMsg.Left = 2
            benefits.pnlEfileACAmsg.Left = 2

            benefits.cmdOK.Visible = True
            benefits.Show()
            ' The position is set after Show, centring the window horizontally on the host. For
            ' example, a host 1200 wide and a window 490 wide give Left = 355, with Top fixed at
            ' 150.
            benefits.Left = (Me.Width - benefits.Width) / 2
            benefits.Top = 150
        End If
    End Sub

    ''' <summary>
    ''' StartUpdating runs three quiet uninstalls, starts the periodic timer, and then checks for an
    ''' already downloaded updater. Any exception is shown in a message box titled with the window
    ''' caption.
    ''' </summary>
    Private Sub StartUpdating()

        Try

            UninstallOldLSL()
            UninstallOldTR()
            UninstallOldACA()
            Timer.Enabled = True
            Timer.Interval = _interval
            Dim updateFileInfo As FileInfo = CheckUpdaterOnStart()
            If updateFileInfo IsNot Nothing Then
                ' BUpdate records that an update is pending. CheckForUpdate uses it to suppress
                ' the "latest version" message.
                MdiHostVm.BUpdate = True
                If MsgBox(GetProductName() & " has new update ready to install. Click " & Chr(34) & "OK" & Chr(34) & " to close the application and install the update. ", MsgBoxStyle.OkCancel, "New version found") = MsgBoxResult.Ok Then

                    RunUpdater(updateFileInfo)

                End If

            Else
                ' When no local updater is found, a version check starts. The thread then pauses
                ' for three seconds before pending UI messages are processed.
                CheckNewVersion(GetCurrentVersion)
                Threading.Thread.Sleep(3000)
                Application.DoEvents()
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, Text)
        End Try

    End Sub

    ''' <summary>
    ''' If the view model asks for a connectivity test and it fails, the NoConnection dialog
    ''' replaces the download. Otherwise a Downloading form is built for this version and product
    ''' id.
    ''' </summary>
    Private Sub CheckNewVersion(ByRef version As String)

        If CurrMdiHostVm.WillCheckInternetConnection AndAlso Not CurrMdiHostVm.IsInternetConnected() Then
            Dim frm As New NoConnection
            With frm
                .lbCheckInternet.Left = 10
                .lbRegister.Visible = False
                .cmdClose.Text = CurrMdiHostVm.NoInternetButton
                .ShowDialog()
            End With
        Else
            Dim downloadForm As New Downloading(version, GetProductId())
            ' The form's FormClosed event is routed to DownLoadingForm_Closed, which offers to
            ' install once the status is Downloaded.
            AddHandler downloadForm.FormClosed, AddressOf DownLoadingForm_Closed
        End If

    End Sub

    Private Sub DownLoadingForm_Closed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        If CheckUpdater() = UpdaterStatus.Downloaded Then
            Dim updateFile As FileInfo = GetUpdater()
            ' sender is read late-bound, so ByUser must exist on the closing form at run time. The
            ' install prompt appears only when ByUser is False.
            If sender.ByUser = False Then
                If MsgBox(GetProductName() & " has new update ready to install. Click " & Chr(34) & "OK" & Chr(34) & " to close the application and install the update. " & vbNewLine & "", MsgBoxStyle.OkCancel, "New version found") = MsgBoxResult.Ok Then
                    RunUpdater(updateFile)
                End If
            End If
        End If
    End Sub


    Private Function GetCurrentVersion() As String
        Dim ver = "0.0.0.0"
        Try
            ver = Application.ProductVersion
        Catch ex As Exception
        End Try
        Return ver
    End Function

    Private Sub UninstallOldLSL()
        Using prc As New Process()
            prc.StartInfo.FileName = "msiexec"
            ' msiexec /x removes the package with this product code, and /q suppresses its UI.
            ' Start returns without waiting for the uninstall to finish, and the Using block only
            ' disposes the Process object.
            prc.StartInfo.Arguments = " /x {15F5257E-DF47-4D4A-A48B-8F021312CA0E} /q"
            prc.Start()
        End Using
    End Sub

    Private Sub UninstallOldTR()
        Using prc As New Process()
            prc.StartInfo.FileName = "msiexec"
            prc.StartInfo.Arguments = " /x {7B320C04-A4CA-4B1A-B90A-C71CDEBBE478} /q"
            prc.Start()
        End Using
    End Sub
    Private Sub UninstallOldACA()
        Using prc As New Process()
            prc.StartInfo.FileName = "msiexec"
            prc.StartInfo.Arguments = " /x {ED915E29-8410-4093-9F29-E0DE988A3B27} /q"
            prc.Start()
        End Using
    End Sub

    ''' <summary>
    ''' The video file or link is handed to the shell, which opens it with its associated program.
    ''' ACA uses its own entry.
    ''' </summary>
    Private Sub mnuVideo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If CurrMdiHostVm.SoftwareVersion = ApplicationPermissionEnum.ACA Then
            Process.Start(CurrMdiHostVm.VideoFileAca)
        Else
            Process.Start(CurrMdiHostVm.VideoFile)
        End If

    End Sub

    Private Sub mnuUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' BUpdate is reset before StartUpdating so that it is True only if this run finds a
        ' pending updater. CheckForUpdate then knows whether to report "latest version".
        MdiHostVm.BUpdate = False
        StartUpdating()
        CheckForUpdate()
    End Sub

    Private Sub mnuRequest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Process.Start(CurrMdiHostVm.ExtensionRequest)
    End Sub

    Private Sub CheckForUpdate()
        Dim appUpdate = CheckUpdater()
        ' The message appears only when the status is UpToDate, no Downloading window is open, and
        ' no pending updater was found.
        If Not MdiHostVm.BUpdate AndAlso Not Application.OpenForms.OfType(Of Downloading)().Any() AndAlso appUpdate <> UpdaterStatus.Downloaded AndAlso appUpdate <> UpdaterStatus.Downloading AndAlso appUpdate = UpdaterStatus.UpToDate Then
            MsgBox("This is the latest version:  " + Application.ProductVersion + ".", MsgBoxStyle.Information, Text)


        End If
    End Sub

    ''' <summary>
    ''' GetProductName returns an empty string when the settings string is empty. Otherwise
    ''' LaserLink and TaxRight get their own names, and any other edition gets the ACA name.
    ''' </summary>
    Function GetProductName()
        Dim output As String = String.Empty
        Dim settingsString As String = CurrMdiHostVm.GetApplicationSettings()
        If settingsString <> String.Empty Then
            If CurrMdiHostVm.SoftwareVersion = ApplicationPermissionEnum.LaserLink Then
                output = "LaserLink for 2021"

            Else
                If CurrMdiHostVm.SoftwareVersion = ApplicationPermissionEnum.TaxRight Then
                    output = "TaxRight for 2021"
                Else
                    output = "ACA for 2021"
                End If

            End If
        End If
        Return output
    End Function
    ''' <summary>
    ''' GetProductId follows the same edition rules as GetProductName and returns 0 when the
    ''' settings string is empty.
    ''' </summary>
    Private Function GetProductId()
        Dim id As Integer
        Dim settingsString As String = CurrMdiHostVm.GetApplicationSettings
        If settingsString <> String.Empty Then
            If CurrMdiHostVm.SoftwareVersion = ApplicationPermissionEnum.LaserLink Then
                id = CurrMdiHostVm.ProductIdLaserlink
            Else
                If CurrMdiHostVm.SoftwareVersion = ApplicationPermissionEnum.TaxRight Then
                    id = CurrMdiHostVm.ProductIdTR
                Else
                    id = CurrMdiHostVm.ProductIdAca
                End If

            End If
        End If
        Return id
    End Function

    Private Sub mnuSummary_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSummary.Click
        CloseForms()
        If MdiChildren.Where(Function(child) child.Name.ToLower().Contains("datalist")).Select(Function(child) 1).Count <= 0 Then
            Try
                ' GetData runs before the Reports form is built, so the form reads current data.
                ' Any failure is shown with the "Reports List" title instead of opening the
                ' dialog.
                CurrMdiHostVm.GetData()

                Dim reportsForm = New Reports(CurrMdiHostVm)
                reportsForm.cboReports.Text = CurrMdiHostVm.ReportSummary
                ' The selection handler is called directly so the form applies the chosen report
                ' before the dialog opens.
                reportsForm.cboReports_SelectedValueChanged(sender, e)
                reportsForm.ShowDialog()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Information, "Reports List")
            End Try
        End If
    End Sub

    Private Sub mnuMaster_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMaster.Click

        CloseForms()
        If MdiChildren.Where(Function(child) child.Name.ToLower().Contains("datalist")).Select(Function(child) 1).Count <= 0 Then
            Try
                CurrMdiHostVm.GetData()
                Dim reportsForm = New Reports(CurrMdiHostVm)
                ' Unlike the other report menus, the master report skips the selection handler. It
                ' disables the payer, recipient and tax-form choices and empties the tax-form
                ' list.
                reportsForm.cboReports.Text = CurrMdiHostVm.ReportMaster
                reportsForm.pnlPayer.Enabled = False
                reportsForm.pnlRecipient.Enabled = False
                reportsForm.cboTaxForms.Items.Clear()
                reportsForm.cboTaxForms.Enabled = False
                reportsForm.pnlTaxForm.Enabled = False

                reportsForm.ShowDialog()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Information, "Reports List")
            End Try
        End If
    End Sub

    Private Sub mnuPayerRecipients_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPayerRecipients.Click
        CloseForms()
        If MdiChildren.Where(Function(child) child.Name.ToLower().Contains("datalist")).Select(Function(child) 1).Count <= 0 Then
            Try
                CurrMdiHostVm.GetData()
                Dim reportsForm As New Reports(CurrMdiHostVm)
                ' ACA uses its own window title and the company list report. Other editions use
                ' the payer list. In both cases the recipient choice is disabled.
                If CurrMdiHostVm.SoftwareVersion = ApplicationPermissionEnum.ACA Then
                    reportsForm.Text = CurrMdiHostVm.AcaReportTitle
                    reportsForm.cboReports.Text = CurrMdiHostVm.AcaReportCompanyList
                Else
                    reportsForm.cboReports.Text = CurrMdiHostVm.ReportPayerList

                End If


                reportsForm.cboReports_SelectedValueChanged(sender, e)
                reportsForm.cboSort.Enabled = True
                reportsForm.cmdPreview.Enabled = True
                reportsForm.cboRecipient.Enabled = False
                reportsForm.pnlRecipient.Enabled = False
                reportsForm.ShowDialog()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Information, "Reports List")
            End Try

        End If

    End Sub

    Private Sub mnuTotals_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTotals.Click
        CloseForms()
        If MdiChildren.Where(Function(child) child.Name.ToLower().Contains("datalist")).Select(Function(child) 1).Count <= 0 Then
            Try
                CurrMdiHostVm.GetData()
                Dim reportsForm = New Reports(CurrMdiHostVm)
                reportsForm.cboReports.Text = CurrMdiHostVm.ReportTotals
                reportsForm.cboReports_SelectedValueChanged(sender, e)
                reportsForm.ShowDialog()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Information, "Reports List")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' CleanUpTempFolder empties the Temp folder under the install directory, deleting subfolders
    ''' recursively. Any error, including a missing folder, is swallowed and stops the cleanup at
    ''' that point.
    ''' </summary>
    Private Sub CleanUpTempFolder()
        Try
            Dim tempFolder As String = My.Application.Info.DirectoryPath & "\Temp"
            Dim di As DirectoryInfo = New DirectoryInfo(tempFolder)
            For Each file As FileInfo In di.GetFiles
                file.Delete()
            Next
            For Each subDirectory As DirectoryInfo In di.GetDirectories
                subDirectory.Delete(True)
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' MoveUpdaterToTemp clears Temp the same way but without a Try, so its errors reach the
    ''' caller. It then moves the file there under the same name. MoveTo also updates the passed
    ''' FileInfo to the new location.
    ''' </summary>
    Private Sub MoveUpdaterToTemp(ByRef updateFile As FileInfo)
        Dim tempFolder As String = "Temp"
        Dim destinationPath As String = My.Application.Info.DirectoryPath & "\" & tempFolder
        Dim di As DirectoryInfo = New DirectoryInfo(destinationPath)
        For Each file As FileInfo In di.GetFiles
            file.Delete()
        Next
        For Each subDirectory As DirectoryInfo In di.GetDirectories
            subDirectory.Delete(True)
        Next

        updateFile.MoveTo(destinationPath & "\" & updateFile.Name)
    End Sub

    ''' <summary>
    ''' GetMd5FromFileName reads the hash from a name shaped like "a_b_&lt;32 chars&gt;.msi": ".msi"
    ''' is removed, the rest is split on "_", and the third part is returned if it is 32 characters
    ''' long. Any other shape, or any exception, yields an empty string.
    ''' </summary>
    Private Function GetMd5FromFileName(ByRef fileName As String)
        Dim result As String = String.Empty
        Try
            Dim nameWithoutExt = fileName.Replace(".msi", "")
            If nameWithoutExt.Split("_").Count > 1 AndAlso nameWithoutExt.Split("_")(2).Length = 32 Then
                result = nameWithoutExt.Split("_")(2)
            End If
        Catch ex As Exception

        End Try

        Return result
    End Function

    Private Sub mnuEfileAccount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' E-file availability is checked first, then connectivity. CloseForms runs only after both
        ' checks pass.
        If Not CurrMdiHostVm.IsEfileAvailable Then
            MsgBox(CurrMdiHostVm.EfileAvailable, MsgBoxStyle.Information, BaseVm.SoftwareTitle)
        Else
            If Not CurrMdiHostVm.IsInternetConnected() Then
                MsgBox("Unable to connect to the Internet." & vbCrLf & "Please check your Internet connection and try again.", MsgBoxStyle.Information, "E-file")
            Else
                CloseForms()
                Dim accountForm As New CreateAcount(CurrMdiHostVm)

                accountForm.StartPosition = FormStartPosition.CenterParent
                accountForm.ShowDialog()

                ' Both "getLoginin" and "getchange" lead to the same menu state. Any other value,
                ' such as a cancelled dialog, leaves the menus unchanged.
                If accountForm.GetLoginin = "getLoginin" Then
                    mnuEfileAccount.Enabled = False
                    mnuElectronicFiling.Enabled = True
                    mnuEfileProgress.Enabled = True
                    mnuEfileSite.Enabled = True
                    mnuEfileSettings.Enabled = True

                ElseIf accountForm.GetLoginin = "getchange" Then

                    mnuEfileAccount.Enabled = False
                    mnuElectronicFiling.Enabled = True
                    mnuEfileProgress.Enabled = True
                    mnuEfileSite.Enabled = True
                    mnuEfileSettings.Enabled = True
                End If
            End If
        End If
    End Sub

    Private Sub mnuElectronicFiling_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CloseForms()
        ' CloseForms has already run here, even if e-filing turns out to be unavailable.
        If Not CurrMdiHostVm.IsEfileAvailable Then
            MsgBox(CurrMdiHostVm.EfileAvailable, MsgBoxStyle.Information, BaseVm.SoftwareTitle)
        Else
            ' A downloaded update must be installed before e-filing. Choosing Cancel ends the
            ' action without opening the login form.
            If CheckUpdater() = UpdaterStatus.Downloaded Then
                If MsgBox(GetProductName() & " has new update ready to install. Click " & Chr(34) & "OK" & Chr(34) & " to close the application and install the update. " & vbNewLine & "Note: The application needs to be updated to e-file the forms.", MsgBoxStyle.OkCancel, "New version found") = MsgBoxResult.Ok Then
                    RunUpdater(GetUpdater())
                End If
            Else

                If Not CurrMdiHostVm.IsInternetConnected() Then
                    MsgBox(CurrMdiHostVm.InternetConnection(), MsgBoxStyle.Information, "E-file")
                Else
                    ' The login form is given this host and the "ElectronicFiling" tag.
                    Dim loginForm = New LoginIn(CurrMdiHostVm, Me, "ElectronicFiling")
                    loginForm.StartPosition = FormStartPosition.CenterScreen
                    loginForm.ShowDialog()

                End If
            End If

        End If
    End Sub
    Private Sub mnuEfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The message is only informational: CheckEfileAvailable runs whether or not e-filing is
        ' available.
        If Not CurrMdiHostVm.IsEfileAvailable Then
            MsgBox(CurrMdiHostVm.EfileAvailable, MsgBoxStyle.Information, "E-File")
        End If
        CheckEfileAvailable()
    End Sub
    Private Sub FTECalculator_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CloseForms()
        ' The FTE calculator opens as a modal dialog, subject to the same "datalist" guard as the
        ' other menu actions.
        If MdiChildren.Where(Function(child) child.Name.ToLower().Contains("datalist")).Select(Function(child) 1).Count <= 0 Then
            Dim fteCalculator = New FteCalculator()
            fteCalculator.ShowDialog()
        End If
    End Sub
#End Region

End Class
