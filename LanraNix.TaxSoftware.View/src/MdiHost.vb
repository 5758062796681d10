' Hosts the main MDI window of the tax application and drives its whole startup. On load it allows
' a single running copy through a named mutex, brands the window from the configured title, and
' upgrades the database when the assembly version differs. It then asks for registration or a
' last-year rollover and builds the menus for the permitted product. The view model's BInitial
' flag is True for the length of startup, and the closing and exit handlers refuse to act while it
' is set. Closing, exit and menu handlers first close child forms and stop if a child named with
' "datalist" stays open.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms.Application
Imports LanraNix.TaxSoftware.Enums
Imports LanraNix.TaxSoftware.UpdateCheck
Imports LanraNix.TaxSoftware.ViewModel
Imports LanraNix.Utilities
Imports LanraNix.Utilities.View.WinForms
Imports Microsoft.Reporting.WinForms

Partial Class MdiHost
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared state for every handler below; it is dereferenced at the first line of Load, so it
    ''' must be assigned before the form loads.
    ''' </summary>
    Public CurrMdiHostVm As MdiHostVm
    ''' <summary>
    ''' Kept in a field so the named mutex stays owned for the life of this window, and a second
    ''' launch finds it taken.
    ''' </summary>
    Private _objMutex As Mutex

    Public WithEvents MainMenuStrip1 As MenuStrip
    Public WithEvents mnuFile As ToolStripMenuItem
    Public WithEvents mnuData As ToolStripMenuItem
    Friend WithEvents FTECalculator As ToolStripMenuItem
    Public WithEvents mnuTaxForm As ToolStripMenuItem
    Public WithEvents mnuPrint As ToolStripMenuItem
    Public WithEvents mnuEfile As ToolStripMenuItem
    Public WithEvents mnuReports As ToolStripMenuItem
    Public WithEvents mnuMaintenance As ToolStripMenuItem
    Public WithEvents mnuHelp As ToolStripMenuItem
    Public WithEvents mnuUserGuide As ToolStripMenuItem
    Public WithEvents mnuAboutTaxSoftware As ToolStripMenuItem

    ''' <summary>
    ''' A new PrinterSettings instance reports the system default printer; on any error the message
    ''' is shown and an empty string is returned.
    ''' </summary>
    Public Function GetDefaultPrinterName() As String
        Dim strPrinterName As String
        Dim printerSettings As New System.Drawing.Printing.PrinterSettings
        strPrinterName = String.Empty
        Try
            strPrinterName = printerSettings.PrinterName
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Capturing Default Printer")
        End Try
        Return strPrinterName
    End Function


    Private Sub frmMain_Load(eventSender As Object, eventArgs As EventArgs)
        Try
            ' Set first so that a close attempt during the dialogs below is refused by
            ' FormClosing.
            CurrMdiHostVm.BInitial = True
            ' The mutex is named after the executable file name, so only copies launched from the
            ' same file name block each other; WaitOne(0) tries to take it without waiting and
            ' returns False if another copy holds it.
            Dim exeName As String = Path.GetFileName(Environment.GetCommandLineArgs()(0))
            _objMutex = New Mutex(False, exeName)
            If Not _objMutex.WaitOne(0, False) Then
                ' The handle is released before End ends the process.
                _objMutex.Close()
                _objMutex = Nothing
                MsgBox("A copy of application is already running!", MsgBoxStyle.OkOnly, CurrMdiHostVm.SoftwareTitle)
                End
            End If
            FTECalculator.Enabled = False
            FTECalculator.Visible = False
            ' The window title is replaced only when settings are present; otherwise the designer
            ' text stays and drives the branding below.
            If Not CurrMdiHostVm.GetApplicationSettings() = String.Empty Then
                Text = CurrMdiHostVm.SoftwareTitle
            End If
            CurrMdiHostVm.TaxSoftware = Text
            ' Exact title match for ACA branding; the Contains checks that follow can still
            ' override the icon and background.
            If CurrMdiHostVm.TaxSoftware = "2021 ACA Software by LanraNix" Then
                Icon = My.Resources.ACA_App
                BackgroundImage = My.Resources.ACA_Background
                mnuData.Text = CurrMdiHostVm.AcaMenuDataText
            End If
            If Text.Contains("LaserLink") Then
                Icon = My.Resources.LSL_App
                BackgroundImage = My.Resources.LSL_Background
            ElseIf Text.Contains("TaxRight") Then
                Icon = My.Resources.TR_App
                BackgroundImage = My.Resources.TR_background
            End If
            Cursor = Cursors.WaitCursor
            If Not (CurrMdiHostVm.IsExistedVersion()) Then
                CurrMdiHostVm.CreateTitleVersionInSetting()
            End If

            Dim strApVersion As String = "v" & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build & "." & My.Application.Info.Version.Revision

            ' On a mismatch the DbUpdate dialog runs modally before the database is updated, so
            ' startup waits for both steps.
            If CurrMdiHostVm.IsDifferentVersion(strApVersion) Then
                Dim objUpdateStorage As DbUpdate = New DbUpdate()
                objUpdateStorage.ShowDialog()
                CurrMdiHostVm.UpdateDatabaseBeforeLaunch(strApVersion)
            End If
            Cursor = Cursors.Default
            StartUpdating()
            ' Registration is reported as a string, and only the literal "False" counts as
            ' unregistered. BInitial is always True here, so each branch depends on strCheckReg
            ' alone.
            Dim strCheckReg As String = CurrMdiHostVm.CheckRegistration()
            If CurrMdiHostVm.BInitial AndAlso strCheckReg = "False" Then
                Dim frm As FrmRegistration = New FrmRegistration()
                frm.ShowDialog()
            End If

            Dim objRolloverData As RolloverDataVm = New RolloverDataVm()

            If CurrMdiHostVm.BInitial AndAlso Not strCheckReg = "False" Then

                ' "NoAction" means nothing to import; any other value is treated as a path and
                ' prefilled in the rollover dialog.
                Dim strLastYearPath = objRolloverData.CheckLastYearDataImport()
                If Not String.Equals(strLastYearPath, "NoAction") Then
                    Dim objRollover = New RollOverData()
                    objRollover.txtPath.Text = strLastYearPath
                    objRollover.ShowDialog()
                End If
            End If

            ' Handlers are attached only after the startup dialogs have closed.
            AddEventHandlers()

            Dim mnuBuild As MenuBuilder = New MenuBuilder(Nothing)
            mnuAboutTaxSoftware.Text = "About " & CurrMdiHostVm.SoftwareTitle
            If Not CurrMdiHostVm.GetApplicationSettings() = String.Empty Then
                ' Each of the three permission branches chooses which menu set to show and
                ' replaces MainMenuStrip1 with a new, empty strip.
                If CurrMdiHostVm.SoftwareVersion = ApplicationPermissionEnum.CorpTaxOnly Then
                    mnuBuild.MenuLsl()
                    mnuBuild.LslMenuList(True)
                    mnuBuild.AcaMenuList(False)
                    MainMenuStrip1 = New MenuStrip
                    ' XL installs hide the upgrade entry and its divider, and add a suffix to both
                    ' the window title and the About caption.
                    If CurrMdiHostVm.CheckXLversion() Then
                        mnuDivider5.Visible = False
                        mnuUpgradeToXL.Visible = False
                        mnuAboutTaxSoftware.Text = "About " & CurrMdiHostVm.SoftwareTitle & " - XL Version"
                        Text = CurrMdiHostVm.SoftwareTitle & " - XL Version"
                    End If
                ElseIf CurrMdiHostVm.SoftwareVersion = ApplicationPermissionEnum.TaxFormsOnly Then
                    mnuBuild.LslMenuList(True)
                    mnuBuild.AcaMenuList(False)
                    mnuBuild.MenuTfp()
                    MainMenuStrip1 = New MenuStrip
                Else
                    mnuBuild.AcaMenuList(True)
                    mnuBuild.LslMenuList(False)
                    mnuBuild.MenuAca()
                    MainMenuStrip1 = New MenuStrip
                    mnuTotals.Visible = False
                End If
            End If
            mnuUserGuide.Text = String.Format("{0} User Guide", CurrMdiHostVm.SoftwareTitle)
            Dim objTutorialOnScreenVm As TutorialOnScreenVm = New TutorialOnScreenVm()
            If objTutorialOnScreenVm.CheckTutorial() Then
                Dim objTutorialOnScreen As TutorialOnScreen = New TutorialOnScreen()
                objTutorialOnScreen.Show()
                CurrMdiHostVm.BTutorial = False
            End If
            CleanUpTempFolder()
            CheckEfileAvailable()
            CurrMdiHostVm.DefaultPrinter = GetDefaultPrinterName()
            ' The current version is recorded only after the rest of startup succeeded, so a
            ' failure earlier leaves the mismatch to be seen on the next launch.
            CurrMdiHostVm.UpdateTitleVersion(strApVersion)
            CurrMdiHostVm.UpdateDetails(QueryBuilder.RemoveDirectStateFiling())
            ' Cleared last, which unlocks closing and the Exit menu.
            CurrMdiHostVm.BInitial = False
        Catch ex As Exception
            ' Any startup failure clears BInitial so the window can still be closed, and disables
            ' every top-level menu so no work can start against the database.
            Cursor = Cursors.Default
            MsgBox("A database related issue is happening, please contact customer support or try to update the software." & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, CurrMdiHostVm.SoftwareTitle)
            CurrMdiHostVm.BInitial = False
            mnuFile.Enabled = False
            mnuData.Enabled = False
            FTECalculator.Enabled = False
            mnuTaxForm.Enabled = False
            mnuPrint.Enabled = False
            mnuEfile.Enabled = False
            mnuReports.Enabled = False
            mnuMaintenance.Enabled = False
            mnuHelp.Enabled = False
        End Try
    End Sub

    Private Sub frmMain_FormClosing(sender As Object, e As CancelEventArgs)
        Dim isCanceling = False
        ' Closing is cancelled while startup runs, whatever the close source.
        If CurrMdiHostVm.BInitial Then
            MsgBox("Initializing ...  Please wait.", MsgBoxStyle.Information, CurrMdiHostVm.SoftwareTitle)
            e.Cancel = True
            isCanceling = True
        End If
        If Not isCanceling Then
            For Each child As Form In MdiChildren
                child.Close()
            Next

            ' A datalist child can remain open after Close; in that case the save, cleanup and
            ' backup prompt below are skipped.
            If MdiChildren.Where(Function(child) child.Name.ToLower.Contains("datalist")).Select(Function(child) 1).Count > 0 Then
                'do not close application
            Else
                CurrMdiHostVm.SaveDataPathLocation()
                CurrMdiHostVm.CleanUpTempFolder()
                Try
                    CurrMdiHostVm.BExit = False
                    ' BExit is reset before the prompt, so it is True only while the user chose to
                    ' back up.
                    Dim msResult =
                            MsgBox(
                                "We recommend you back up data after every use." & vbCrLf &
                                "Would you like to back up your data now?", MsgBoxStyle.Information + MsgBoxStyle.YesNo,
                                "Data Backup")

                    ' Yes opens the backup dialog modally; only the No path compacts the database.
                    If msResult = MsgBoxResult.Yes Then
                        CurrMdiHostVm.BExit = True
                        Dim backupForm = New BackupRestore()
                        backupForm.ShowDialog()
                    ElseIf msResult = MsgBoxResult.No Then
                        Call CurrMdiHostVm.CompactDb()
                        e.Cancel = False

                    End If
                Catch ex As Exception
                    ' Errors here are shown but do not cancel closing.
                    MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Data Backup")

                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Forces a full repaint so the background image is redrawn at the new size.
    ''' </summary>
    Private Sub frmMain_SizeChanged(sender As Object, e As EventArgs)
        Refresh()
    End Sub
    ''' <summary>
    ''' CloseForms runs first, and the screen opens only if no datalist child remains afterwards.
    ''' </summary>
    Private Sub mnuManageFilersAndRecipients_Click(sender As Object, e As EventArgs)
        CloseForms()

        If MdiChildren.Where(Function(child) child.Name.ToLower.Contains("datalist")).Select(Function(child) 1).Count > 0 Then
            'do not allow user to use shot cut key to work on those screen
        Else
            Try
                ' An existing ManagePayersAndRecipients child is shown again instead of creating a
                ' second instance.
                Dim form =
                        MdiChildren.
                            FirstOrDefault(
                                Function(f) TypeOf f Is ManagePayersAndRecipients)
                If Not form Is Nothing Then
                    form.Show()
                Else
                    Dim frm As New ManagePayersAndRecipients(CurrMdiHostVm)
                    frm.Show()
                End If

                Dim objTutorialOnScreenVm As TutorialOnScreenVm = New TutorialOnScreenVm()
                If objTutorialOnScreenVm.CheckTutorial() Then
                    Dim objTutorialOnScreen As TutorialOnScreen = New TutorialOnScreen()
                    objTutorialOnScreen.Show()
                    ' Opens the tutorial at the second page of both tab controls, matching this
                    ' screen.
                    objTutorialOnScreen.tabTutorial.SelectedIndex = 1
                    objTutorialOnScreen.TabACAguide.SelectedIndex = 1
                End If
            Catch ex As Exception
                MsgBox(ex.Message(), MsgBoxStyle.Information, "Payer/Recipient")
            End Try
        End If
    End Sub

    Private Sub mnuAboutTaxSoftware_Click(sender As Object, e As EventArgs)
        CloseForms()

        ' Same datalist check as the other menu handlers; the About box is modal.
        If MdiChildren.Where(Function(child) child.Name.ToLower.Contains("datalist")).Select(Function(child) 1).Count > 0 Then
            'do not allow user to use shot cut key to work on those screen
        Else
            Dim aboutForm As New AboutSoftware
            aboutForm.ShowDialog()
        End If
    End Sub

    Private Sub mnuExit_Click(sender As Object, e As EventArgs)
        ' The Exit menu keeps the same startup lock as FormClosing and tells the user to wait.
        If Not CurrMdiHostVm.BInitial() Then
            For Each child As Form In MdiChildren
                child.Close()
            Next

            If MdiChildren.Where(Function(child) child.Name.ToLower.Contains("datalist")).Select(Function(child) 1).Count > 0 Then
                'do not allow user to use shot cut key to work on those screen
            Else
                ' Me.Close raises FormClosing, which closes the children again and then runs the
                ' save, cleanup and backup steps.
                Me.Close()
            End If
        Else
            MsgBox("Initializing ...  Please wait.", MsgBoxStyle.Information, CurrMdiHostVm.SoftwareTitle)
        End If
    End Sub

End Class
