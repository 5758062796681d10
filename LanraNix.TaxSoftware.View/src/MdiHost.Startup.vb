Imports System.IO
Imports LanraNix.TaxSoftware.ViewModel

Partial Class MdiHost
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The form's own handlers are attached here, right after InitializeComponent creates the
    ''' controls and the timer. The menu handlers wait for AddEventHandlers, so menu clicks do
    ''' nothing until Load has got that far.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        CurrMdiHostVm = New MdiHostVm()
        ' The update-check interval is read from the user settings once, at construction.
        _interval = My.Settings.UpdateCheckInterval
        AddHandler Load, AddressOf frmMain_Load
        AddHandler FormClosing, AddressOf frmMain_FormClosing
        AddHandler SizeChanged, AddressOf frmMain_SizeChanged
        AddHandler Timer.Tick, AddressOf Timer_Tick
    End Sub

    ''' <summary>
    ''' Joins the menu handlers to their items; startup calls it once the program is ready.
    ''' </summary>
    Private Sub AddEventHandlers()
        ' Each call adds another copy of every handler, so a second call would make every click
        ' run its handler twice.
        AddHandler mnuExit.Click, AddressOf mnuExit_Click
        AddHandler mnuManageFilersAndRecipients.Click, AddressOf mnuManageFilersAndRecipients_Click
        AddHandler mnuPayeeErr.Click, AddressOf mnuPayeeErr_Click
        AddHandler FTECalculator.Click, AddressOf FTECalculator_Click
        AddHandler mnuTaxForm.Click, AddressOf mnuTaxForm_Click
        ' Every leaf item in both menus shares mnuIrsForm_Click, so that handler can tell the
        ' items apart only through sender.
        For Each item As ToolStripMenuItem In FormTypeMenuItems()
            AddHandler item.Click, AddressOf mnuIrsForm_Click
        Next
        AddHandler mnuPrint.Click, AddressOf mnuPrint_Click
        AddHandler mnuTaxPrint.Click, AddressOf mnuTaxPrint_Click
        AddHandler mnuEfile.Click, AddressOf mnuEfile_Click
        AddHandler mnuEfileAccount.Click, AddressOf mnuEfileAccount_Click
        AddHandler mnuElectronicFiling.Click, AddressOf mnuElectronicFiling_Click
        AddHandler mnuEfileProgress.Click, AddressOf mnuEfileProgress_Click
        AddHandler mnuEfiledStatus.Click, AddressOf mnuEfiledStatus_Click
        AddHandler mnuEfileSite.Click, AddressOf mnuEfileSite_Click
        AddHandler mnuEfileSettings.Click, AddressOf mnuEfileSettings_Click
        AddHandler mnuBenefit.Click, AddressOf mnuBenefit_Click
        AddHandler mnuPayerInfo.Click, AddressOf mnuPayerInfo_Click
        AddHandler mnuBakRes.Click, AddressOf mnuBakRes_Click
        AddHandler mnuImportLastYear.Click, AddressOf mnuImportLastYear_Click
        AddHandler mnuImportCurrentYear.Click, AddressOf mnuImportCurrentYear_Click
        AddHandler mnuTaxPrinter.Click, AddressOf mnuTaxPrinter_Click
        AddHandler mnuUpdate.Click, AddressOf mnuUpdate_Click
        AddHandler mnuRegister.Click, AddressOf mnuRegister_Click
        AddHandler mnuHelp.Click, AddressOf mnuHelp_Click
        AddHandler mnuUserGuide.Click, AddressOf mnuUserGuide_Click
        AddHandler mnuTutorial.Click, AddressOf mnuTutorial_Click
        AddHandler mnuVideo.Click, AddressOf mnuVideo_Click
        AddHandler mnuInstructions.Click, AddressOf mnuInstructions_Click
        AddHandler mnuDeadlines.Click, AddressOf mnuDeadlines_Click
        AddHandler mnuRequest.Click, AddressOf mnuRequest_Click
        AddHandler mnuAboutTaxSoftware.Click, AddressOf mnuAboutTaxSoftware_Click
    End Sub

    ''' <summary>
    ''' The form-type items: every item without a submenu in the Tax Forms menu and the pop-up menu.
    ''' </summary>
    Friend Function FormTypeMenuItems() As List(Of ToolStripMenuItem)
        ' The Tax Forms items are listed first and the pop-up items follow, each in menu order.
        Dim items As New List(Of ToolStripMenuItem)
        AddLeafItems(mnuTaxForm.DropDownItems, items)
        AddLeafItems(mnuPopup1.Items, items)
        Return items
    End Function

    ''' <summary>
    ''' The method walks the menu depth first. For example, a submenu A holding B and C adds B and C
    ''' but never A.
    ''' </summary>
    Private Shared Sub AddLeafItems(source As ToolStripItemCollection, items As List(Of ToolStripMenuItem))
        For Each item As ToolStripItem In source
            Dim menuItem As ToolStripMenuItem = TryCast(item, ToolStripMenuItem)
            ' Separators and other items that are not menu items are skipped.
            If menuItem Is Nothing Then Continue For
            If menuItem.HasDropDownItems Then
                AddLeafItems(menuItem.DropDownItems, items)
            Else
                items.Add(menuItem)
            End If
        Next
    End Sub

#Region "Updates"
    ''' <summary>
    ''' The program's update folder. A finished download is an .msi file there; a download in
    ''' progress is written as a .part file first.
    ''' </summary>
    Friend Shared ReadOnly Property UpdateFolder As String
        Get
            ' The folder sits in the application's own directory, not in a per-user location.
            Return Path.Combine(My.Application.Info.DirectoryPath, "Updates")
        End Get
    End Property

    Friend Function CheckUpdater() As UpdaterStatus
        Dim folder As New DirectoryInfo(UpdateFolder)
        ' A missing folder means nothing was ever downloaded.
        If Not folder.Exists Then Return UpdaterStatus.UpToDate
        ' The .part check comes first, so a folder holding both a .part and an .msi file reports
        ' Downloading.
        If folder.GetFiles("*.part").Length > 0 Then Return UpdaterStatus.Downloading
        If folder.GetFiles("*.msi").Length > 0 Then Return UpdaterStatus.Downloaded
        Return UpdaterStatus.UpToDate
    End Function

    ''' <summary>
    ''' The update being downloaded (as the .msi its .part file becomes, whose name holds its MD5),
    ''' else the newest downloaded update, or Nothing.
    ''' </summary>
    Friend Function GetUpdater() As FileInfo
        Dim folder As New DirectoryInfo(UpdateFolder)
        If Not folder.Exists Then Return Nothing
        ' If there are several .part files, the one written most recently wins.
        Dim part = folder.GetFiles("*.part").OrderByDescending(Function(f) f.LastWriteTimeUtc).FirstOrDefault()
        ' ChangeExtension with Nothing drops the last extension, so "x.msi.part" becomes "x.msi".
        ' That file may not exist yet.
        If part IsNot Nothing Then Return New FileInfo(Path.ChangeExtension(part.FullName, Nothing))
        ' Among finished downloads, the one written most recently is returned.
        Return folder.GetFiles("*.msi").OrderByDescending(Function(f) f.LastWriteTimeUtc).FirstOrDefault()
    End Function

    Private Function CheckUpdaterOnStart() As FileInfo
        ' A download that is still in progress returns Nothing, so a half-written installer is
        ' never offered at startup.
        If CheckUpdater() = UpdaterStatus.Downloaded Then Return GetUpdater()
        Return Nothing
    End Function

    ''' <summary>
    ''' Moves the update to the Temp folder, starts its installer and ends the program, which the
    ''' installer replaces.
    ''' </summary>
    Private Sub RunUpdater(updateFile As FileInfo)
        If updateFile Is Nothing Then Return
        ' CreateDirectory does nothing if the Temp folder already exists, and it ensures the
        ' folder is there before the move.
        Directory.CreateDirectory(Path.Combine(My.Application.Info.DirectoryPath, "Temp"))
        MoveUpdaterToTemp(updateFile)
        ' The two-argument call resolves to the inherited System.Diagnostics.Process.Start, not to
        ' the one-argument shadow that goes through ShellOpen. End then stops this process at
        ' once, so the running program does not hold its files while the installer replaces them.
        Process.Start("msiexec", "/i """ & updateFile.FullName & """")
        End
    End Sub
#End Region

End Class
