' Handles the Quick Help icon, the e-file and export menu items, and which e-file menu items are
' enabled on the MDI host form. Most e-file handlers first check CurrMdiHostVm.IsEfileAvailable
' and, when it is false, show its EfileAvailable text and stop. Otherwise they call CloseForms and
' then open a modal LoginIn dialog, passing this form and a string key. CheckEfileAvailable and
' the payer-list export read the IsUsed column of the first row returned by
' QueryBuilder.GetPreparer on the TaxSoftwareConnection SQLite connection. When that value is
' "True" the user is sent to login; otherwise they are sent to account creation.
Imports System.IO
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports Microsoft.Reporting.WinForms
Imports System.Drawing.Printing
Imports LanraNix.TaxSoftware.ViewModel
Imports LanraNix.TaxSoftware.Enums
Imports LanraNix.Utilities
Imports LanraNix.Utilities.Crypto
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Configuration
Imports LanraNix.Utilities.View.WinForms.UserControls.Base
Imports LanraNix.Utilities.View.WinForms.Utilities

Partial Friend Class MdiHost
    Inherits Form

    ''' <summary>
    ''' Compared against the result of CheckUpdater; only Downloaded is tested in this file.
    ''' </summary>
    Public Enum UpdaterStatus
        None
        Downloading
        Downloaded
        UpToDate
    End Enum


    ''' <summary>
    ''' The help path is the application folder joined with QuickHelp, and Process.Start opens it
    ''' through the shell's file association. The cursor is reset because the hover handler switched
    ''' it to a hand.
    ''' </summary>
    Private Sub picQuickHelp_Click(sender As Object, e As EventArgs) Handles picQuickHelp.Click
        Process.Start(My.Application.Info.DirectoryPath & "\" & CurrMdiHostVm.QuickHelp)
        Cursor = Cursors.Default
    End Sub

    Private Sub picQuickHelp_MouseHover(sender As Object, e As EventArgs) Handles picQuickHelp.MouseHover
        Cursor = Cursors.Hand
    End Sub

    Private Sub picQuickHelp_MouseLeave(sender As Object, e As EventArgs) Handles picQuickHelp.MouseLeave
        Cursor = Cursors.Default
    End Sub

#Region "For E-file, e-file"

    ''' <summary>
    ''' CheckEfileAvailable toggles Enabled on this item together with the other e-file menu items.
    ''' </summary>
    Public WithEvents mnuEfiledStatus As ToolStripMenuItem

    ''' <summary>
    ''' The availability guard runs before CloseForms, so when e-file is unavailable the open forms
    ''' stay open. The key "EfileProgress" is handed to LoginIn.
    ''' </summary>
    Private Sub mnuEfileProgress_Click(sender As Object, e As EventArgs)
        If Not CurrMdiHostVm.IsEfileAvailable Then
            MsgBox(CurrMdiHostVm.EfileAvailable, MsgBoxStyle.Information, BaseVm.SoftwareTitle)
            Return
        End If
        CloseForms()
        Dim f As New LoginIn(CurrMdiHostVm, Me, "EfileProgress") With {
            .StartPosition = FormStartPosition.CenterScreen
            }
        f.ShowDialog()
    End Sub

    ''' <summary>
    ''' This handler follows the same guard, close and LoginIn sequence, using the key "EfileSite".
    ''' </summary>
    Private Sub mnuEfileSite_Click(sender As Object, e As EventArgs)
        If Not CurrMdiHostVm.IsEfileAvailable Then
            MsgBox(CurrMdiHostVm.EfileAvailable, MsgBoxStyle.Information, BaseVm.SoftwareTitle)
            Return
        End If

        CloseForms()
        Dim f As New LoginIn(CurrMdiHostVm, Me, "EfileSite") With {
            .StartPosition = FormStartPosition.CenterScreen
            }
        f.ShowDialog()
    End Sub

    ''' <summary>
    ''' This handler follows the same guard, close and LoginIn sequence, using the key
    ''' "EfileSettings".
    ''' </summary>
    Private Sub mnuEfileSettings_Click(sender As Object, e As EventArgs)
        If Not CurrMdiHostVm.IsEfileAvailable Then
            MsgBox(CurrMdiHostVm.EfileAvailable, MsgBoxStyle.Information, BaseVm.SoftwareTitle)
            Return
        End If
        CloseForms()
        Dim f As New LoginIn(CurrMdiHostVm, Me, "EfileSettings") With {
            .StartPosition = FormStartPosition.CenterScreen
            }
        f.ShowDialog()
    End Sub

    ''' <summary>
    ''' No availability check is made here, so the upgrade dialog opens even when e-file is
    ''' unavailable.
    ''' </summary>
    Private Sub mnuUpgradeToXL_Click(sender As Object, e As EventArgs) Handles mnuUpgradeToXL.Click
        CloseForms()
        Dim f As New UpgradeVersion(CurrMdiHostVm, Me)
        f.ShowDialog()
    End Sub

    ''' <summary>
    ''' The account text is only fetched when the file at EfileInfoPath exists. A missing file gives
    ''' an exclamation message and RetrieveEfileAccount is never called.
    ''' </summary>
    Private Sub mnuAboutEfileAcct_Click(sender As Object, e As EventArgs) Handles mnuAboutEfileAcct.Click
        If Not CurrMdiHostVm.IsEfileAvailable Then
            MsgBox(CurrMdiHostVm.EfileAvailable, MsgBoxStyle.Information, "E-File")
            Return
        End If
        Dim efileInfoPath As String = CurrMdiHostVm.EfileInfoPath
        If Not File.Exists(efileInfoPath) Then
            MsgBox("You have not created an E-file account yet.", MsgBoxStyle.Exclamation, "E-file Account Information")
            Return
        End If
        MsgBox(CurrMdiHostVm.RetrieveEfileAccount(), MsgBoxStyle.Information, "E-file Account Information")
    End Sub

#End Region

    ' Export Payer List in lanranix
    Private Sub mnuExportPayerList_Click(sender As Object, e As EventArgs) Handles mnuExportPayerList.Click
        ' This call runs before the update check, so it happens even when the user is then sent to
        ' the updater.
        CurrMdiHostVm.CreateExportPayerTable()
        CloseForms()
        ' With a downloaded update, OK hands over to RunUpdater, while Cancel ends the handler
        ' without exporting. Any other status goes on to the connection and account checks.
        If CheckUpdater() = UpdaterStatus.Downloaded Then
            If MsgBox(GetProductName() & " has new update ready to install. Click ""OK"" to close the application and install the update. " & vbCrLf & "Note: The application needs to be updated to e-file the forms.", MsgBoxStyle.OkCancel, "New version found") = MsgBoxResult.Ok Then
                RunUpdater(GetUpdater())
            End If
        Else
            ' The connectivity test is made only when WillCheckInternetConnection is set. A failed
            ' test stops the export.
            If CurrMdiHostVm.WillCheckInternetConnection Then
                If Not CurrMdiHostVm.IsInternetConnected() Then
                    MsgBox("Unable to connect to the Internet." & vbCrLf & "Please check your Internet connection and try again.", MsgBoxStyle.Information, "Reminder")
                    Return
                End If
            End If
            Dim connectionString As String = ConfigurationManager.ConnectionStrings("TaxSoftwareConnection").ToString()
            Dim _ds As DataSet = DbUtils.ExecuteSqLiteDataset(connectionString, QueryBuilder.GetPreparer)
            CurrMdiHostVm.CreateExportPayerTable()
            ' This reads table 0, row 0, so a query returning no rows makes Rows(0) throw. The
            ' text must equal exactly "True"; any other value, such as "False", goes to account
            ' creation.
            If _ds.Tables(0).Rows(0)("IsUsed").ToString() = "True" Then
                If Not String.IsNullOrEmpty(_ds.Tables(0).Rows(0)("IsUsed").ToString()) Then
                    Dim f As New LoginIn(CurrMdiHostVm, Me, "ExportPayerList") With {
                    .StartPosition = FormStartPosition.CenterScreen
                    }
                    ' The label text is replaced with LoginToExport before the dialog is shown,
                    ' and "ExportPayerList" is the key passed to LoginIn.
                    f.lblLogin.Text = CurrMdiHostVm.LoginToExport
                    f.ShowDialog()
                Else
                    Dim frm As New CreateAcount(CurrMdiHostVm) With {
                    .GetLoginin = "getexport",
                    .StartPosition = FormStartPosition.CenterParent
                    }
                    frm.ShowDialog()
                End If
            Else
                ' GetLoginin is set to "getexport" so that CreateAcount receives the export
                ' context.
                Dim frm As New CreateAcount(CurrMdiHostVm) With {
                  .GetLoginin = "getexport",
                  .StartPosition = FormStartPosition.CenterParent
                  }
                frm.ShowDialog()
            End If
        End If
    End Sub


    ''' <summary>
    ''' The deadlines dialog opens without any e-file availability check.
    ''' </summary>
    Private Sub mnuDeadlines_Click(sender As Object, e As EventArgs)
        CloseForms()
        Dim f As New DeadLines(CurrMdiHostVm)
        f.ShowDialog()
    End Sub

    Private Sub mnuHelp_Click(sender As Object, e As EventArgs)
    End Sub


    Private Sub mnuPrint_Click(sender As Object, e As EventArgs)
    End Sub

#Region "W2"
    Private Sub mnuW2_Click(sender As Object, e As EventArgs) Handles mnuW2.Click


    End Sub

#End Region
    Private Sub mnuTaxForm_Click(sender As Object, e As EventArgs)


    End Sub


    Private Sub acaMnu1095B_Click(sender As Object, e As EventArgs) Handles acaMnu1095B.Click

    End Sub

    ''' <summary>
    ''' This handler follows the same guard, close and LoginIn sequence as the other e-file items,
    ''' using the key "EfiledStatus".
    ''' </summary>
    Private Sub mnuEfiledStatus_Click(sender As Object, e As EventArgs)
        If Not CurrMdiHostVm.IsEfileAvailable Then
            MsgBox(CurrMdiHostVm.EfileAvailable, MsgBoxStyle.Information, BaseVm.SoftwareTitle)
            Return
        End If
        CloseForms()
        Dim f As New LoginIn(CurrMdiHostVm, Me, "EfiledStatus") With {
            .StartPosition = FormStartPosition.CenterScreen
            }
        f.ShowDialog()
    End Sub

    ''' <summary>
    ''' Produces one of three menu states. If e-file is unavailable, all seven items are disabled.
    ''' If it is available and IsUsed is "True", account creation is disabled and the filing items
    ''' are enabled. Otherwise only account creation and About are enabled.
    ''' </summary>
    Private Sub CheckEfileAvailable()
        If Not CurrMdiHostVm.IsEfileAvailable Then
            mnuEfileAccount.Enabled = False
            mnuElectronicFiling.Enabled = False
            mnuEfileProgress.Enabled = False
            mnuEfiledStatus.Enabled = False
            mnuEfileSite.Enabled = False
            mnuEfileSettings.Enabled = False
            mnuAboutEfileAcct.Enabled = False
        Else

            Dim connectionString As String = ConfigurationManager.ConnectionStrings("TaxSoftwareConnection").ToString()
            Dim _ds As DataSet = DbUtils.ExecuteSqLiteDataset(connectionString, QueryBuilder.GetPreparer)
            Dim _dt As DataTable = _ds.Tables(0)
            ' The match is an exact, case-sensitive string comparison, so "true" or an empty value
            ' counts as no account.
            If _dt.Rows(0)("IsUsed").ToString() = "True" Then
                mnuEfileAccount.Enabled = False
                mnuElectronicFiling.Enabled = True
                mnuEfileProgress.Enabled = True
                mnuEfiledStatus.Enabled = True
                mnuEfileSite.Enabled = True
                mnuEfileSettings.Enabled = True
            Else
                mnuEfileAccount.Enabled = True
                mnuElectronicFiling.Enabled = False
                mnuEfileProgress.Enabled = False
                mnuEfiledStatus.Enabled = False
                mnuEfileSite.Enabled = False
                mnuEfileSettings.Enabled = False
            End If

            ' About is enabled whenever e-file is available, whether or not an account exists. Its
            ' handler then checks for the account file itself.
            mnuAboutEfileAcct.Enabled = True
        End If
    End Sub

    Private Sub mnu1099A_Click(sender As Object, e As EventArgs) Handles mnu1099A.Click

    End Sub
End Class
