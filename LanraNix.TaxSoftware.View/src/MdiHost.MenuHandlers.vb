' Handles the MDI host's menu commands, with every handler calling CloseForms first. Most handlers
' then open their window only when no MDI child whose name contains "datalist" is still open. The
' tax-form command matches the clicked item's caption against IrsFormType descriptions, picks a
' window width, and opens a DataList child bound to the shared CurrMdiHostVm. The other commands
' open instructions, tutorial, Excel import, payee error, rollover, reports and print windows,
' passing the same view model where one is needed. The print command checks update and printing
' availability before it opens or reuses the print window.
Imports System.IO
Imports LanraNix.TaxSoftware.Enums
Imports LanraNix.TaxSoftware.UpdateCheck
Imports LanraNix.TaxSoftware.ViewModel
Imports LanraNix.Utilities
Imports System.Threading

Partial Friend Class MdiHost
    Inherits Form

#Region "Menu Event Handlers"

    ''' <summary>
    ''' Opens the data-entry list for the tax form whose description equals the clicked menu item's
    ''' caption. The width defaults to 1080 and may be widened per form, while the height is always
    ''' 675.
    ''' </summary>
    Private Sub mnuIrsForm_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Forms with no width override in the Select, such as 1099-MISC, 1099-NEC, 1099-B, W-2,
        ' W-3, 3921 and 3922, open 1080 pixels wide.
        Dim iFormWidth As Integer = 1080
        Dim iFormHeight As Integer = 675

        CloseForms()
        ' The caption of the menu item drives the whole selection, so a sender that is not a
        ' ToolStripMenuItem gets a message and no window.
        Dim ctl As ToolStripMenuItem = TryCast(sender, ToolStripMenuItem)
        If ctl Is Nothing Then
            MsgBox("Message for the programmer: issue found in mnuIrsForm_Click event handler")
            Exit Sub
        End If
        ' Filers are reloaded when none are cached or BRollover is set. If the reload still
        ' returns zero, the handler stops with a critical message titled with the menu caption,
        ' because a form needs a payer.
        If (CurrMdiHostVm.Filers.Count = 0 OrElse BaseVm.BRollover = True) Then
            If CurrMdiHostVm.GetFilers() = 0 Then
                MsgBox("You must create at least one payer before you can create a tax form.", CType(MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, MsgBoxStyle), ctl.Text)
                Exit Sub
            End If
        End If
        Dim enIRSFormType As IrsFormType
        Dim datalist As DataList
        Dim sItem As String = ctl.Text
        ' Each Case compares the caption with an enum description, and the first match wins. A
        ' menu caption that differs from its description by even one character falls through to
        ' Case Else.
        Select Case sItem
            Case EnumUtil.GetEnumDescription(IrsFormType.Form1099_Misc)
                enIRSFormType = IrsFormType.Form1099_Misc
            Case EnumUtil.GetEnumDescription(IrsFormType.Form1099_NEC)
                enIRSFormType = IrsFormType.Form1099_NEC
            Case EnumUtil.GetEnumDescription(IrsFormType.Form1096)
                enIRSFormType = IrsFormType.Form1096
                iFormWidth = 1120
            Case EnumUtil.GetEnumDescription(IrsFormType.Form1099_B)
                enIRSFormType = IrsFormType.Form1099_B
            Case EnumUtil.GetEnumDescription(IrsFormType.Form1099_PATR)
                enIRSFormType = IrsFormType.Form1099_PATR
            Case EnumUtil.GetEnumDescription(IrsFormType.Form1099_OID)
                enIRSFormType = IrsFormType.Form1099_OID
                iFormWidth = 1100
            Case EnumUtil.GetEnumDescription(IrsFormType.Form5498)
                enIRSFormType = IrsFormType.Form5498
                iFormWidth = 1120
            ' The 1095-B, 1095-C, 1094-B and 1094-C cases depend on IsAcaAvail. When it is off,
            ' they show FormAvailable and Return, so no list window opens.
            Case EnumUtil.GetEnumDescription(IrsFormType.Form1095B)
                If CurrMdiHostVm.IsAcaAvail Then
                    enIRSFormType = IrsFormType.Form1095B
                    iFormWidth = 1230
                Else
                    MsgBox(CurrMdiHostVm.FormAvailable, MsgBoxStyle.Information, EnumUtil.GetEnumDescription(IrsFormType.Form1095B))
                    Return
                End If
            Case EnumUtil.GetEnumDescription(IrsFormType.Form1095C)
                If CurrMdiHostVm.IsAcaAvail Then
                    enIRSFormType = IrsFormType.Form1095C
                    iFormWidth = 1220
                Else
                    MsgBox(CurrMdiHostVm.FormAvailable, MsgBoxStyle.Information, EnumUtil.GetEnumDescription(IrsFormType.Form1095C))
                    Return
                End If
            Case EnumUtil.GetEnumDescription(IrsFormType.Form1098)
                enIRSFormType = IrsFormType.Form1098
                iFormWidth = 1120
            Case EnumUtil.GetEnumDescription(IrsFormType.Form1098_E)
                enIRSFormType = IrsFormType.Form1098_E
                iFormWidth = 1160
            Case EnumUtil.GetEnumDescription(IrsFormType.Form5498_SA)
                enIRSFormType = IrsFormType.Form5498_SA
                iFormWidth = 1110
            Case EnumUtil.GetEnumDescription(IrsFormType.FormW2G)
                enIRSFormType = IrsFormType.FormW2G
                iFormWidth = 1110
            Case EnumUtil.GetEnumDescription(IrsFormType.Form1098_T)
                enIRSFormType = IrsFormType.Form1098_T
                iFormWidth = 1120
            Case EnumUtil.GetEnumDescription(IrsFormType.FormW2)
                enIRSFormType = IrsFormType.FormW2
            Case EnumUtil.GetEnumDescription(IrsFormType.FormW3C)
                enIRSFormType = IrsFormType.FormW3C
                iFormWidth = 1180
            Case EnumUtil.GetEnumDescription(IrsFormType.Form1099_A)
                enIRSFormType = IrsFormType.Form1099_A
                iFormWidth = 1100
            Case EnumUtil.GetEnumDescription(IrsFormType.Form1099_C)
                enIRSFormType = IrsFormType.Form1099_C
                iFormWidth = 1180
            Case EnumUtil.GetEnumDescription(IrsFormType.Form1099_CAP)
                enIRSFormType = IrsFormType.Form1099_CAP
                iFormWidth = 1180
            Case EnumUtil.GetEnumDescription(IrsFormType.Form1099_G)
                enIRSFormType = IrsFormType.Form1099_G
                iFormWidth = 1110
            Case EnumUtil.GetEnumDescription(IrsFormType.Form1099_INT)
                enIRSFormType = IrsFormType.Form1099_INT
                iFormWidth = 1110
            Case EnumUtil.GetEnumDescription(IrsFormType.Form1099_LTC)
                enIRSFormType = IrsFormType.Form1099_LTC
                iFormWidth = 1110
            Case EnumUtil.GetEnumDescription(IrsFormType.Form1099_Q)
                enIRSFormType = IrsFormType.Form1099_Q
                iFormWidth = 1120
            Case EnumUtil.GetEnumDescription(IrsFormType.Form1099_S)
                enIRSFormType = IrsFormType.Form1099_S
                iFormWidth = 1120
            Case EnumUtil.GetEnumDescription(IrsFormType.Form1099_SA)
                enIRSFormType = IrsFormType.Form1099_SA
                iFormWidth = 1120
            Case EnumUtil.GetEnumDescription(IrsFormType.FormW3)
                enIRSFormType = IrsFormType.FormW3
            Case EnumUtil.GetEnumDescription(IrsFormType.Form1099_R)
                enIRSFormType = IrsFormType.Form1099_R
                iFormWidth = 1100
            Case EnumUtil.GetEnumDescription(IrsFormType.Form1099_DIV)
                enIRSFormType = IrsFormType.Form1099_DIV
                iFormWidth = 1160
            Case EnumUtil.GetEnumDescription(IrsFormType.Form3921)
                enIRSFormType = IrsFormType.Form3921
            Case EnumUtil.GetEnumDescription(IrsFormType.Form3922)
                enIRSFormType = IrsFormType.Form3922
            Case EnumUtil.GetEnumDescription(IrsFormType.Form5498_ESA)
                enIRSFormType = IrsFormType.Form5498_ESA
                iFormWidth = 1250
            Case EnumUtil.GetEnumDescription(IrsFormType.FormW2C)
                enIRSFormType = IrsFormType.FormW2C
                iFormWidth = 1160
            Case EnumUtil.GetEnumDescription(IrsFormType.Form1094B)
                If CurrMdiHostVm.IsAcaAvail Then
                    enIRSFormType = IrsFormType.Form1094B
                    iFormWidth = 1100
                Else
                    MsgBox(CurrMdiHostVm.FormAvailable, MsgBoxStyle.Information, EnumUtil.GetEnumDescription(IrsFormType.Form1094B))
                    Return
                End If
            Case EnumUtil.GetEnumDescription(IrsFormType.Form1094C)
                If CurrMdiHostVm.IsAcaAvail Then
                    enIRSFormType = IrsFormType.Form1094C
                    iFormWidth = 1160
                Else
                    MsgBox(CurrMdiHostVm.FormAvailable, MsgBoxStyle.Information, EnumUtil.GetEnumDescription(IrsFormType.Form1094C))
                    Return
                End If
            ' An unmatched caption shows the not-available message and leaves the type as None,
            ' which skips the window creation below.
            Case Else
                CurrMdiHostVm.FormNotAvailableMessage(String.Empty)
                enIRSFormType = IrsFormType.None
        End Select


        If enIRSFormType <> IrsFormType.None Then
            Dim tutorial As New TutorialOnScreenVm()
            ' When CheckTutorial is true, the tutorial opens on tab index 3 in both its tab
            ' controls, next to the form list.
            If tutorial.CheckTutorial() Then
                Dim Onscreen As New TutorialOnScreen
                Onscreen.Show()
                Onscreen.tabTutorial.SelectedIndex = 3
                Onscreen.TabACAguide.SelectedIndex = 3
            End If

            ' DtTax is cleared before the new DataList is constructed, so the list starts from an
            ' empty table rather than rows from a previously opened form.
            BaseIrsFormVm.DtTax.Clear()

            Thread.Sleep(100)

            datalist = New DataList(CurrMdiHostVm, enIRSFormType)
            datalist.MdiParent = Me
            ' The check reads the host window's title, not the form type. In ACA titles, payer and
            ' recipient wording becomes company and employee wording.
            If Me.Text.Contains("ACA") Then
                datalist.Text = "Company and Employee Selection"
                datalist.lblCompany.Text = "Company:"
                datalist.gbxRecipients.Text = "Employees"
                datalist.lblEmployees.Text = "Employees (forms not ready to file)"
                datalist.lbReadyToFile.Text = "Employees (forms ready to file)"
            End If
            ' The width comes from the Select above; for example, 1095-B gives a 1230 by 675
            ' window.
            datalist.Width = iFormWidth
            datalist.Height = iFormHeight
            datalist.Show()

            ' These checks run after the list is shown, on caption substrings. A 1096 caption gets
            ' a two-step reminder, and a W-2C caption opens a modal correction notice centered on
            ' its parent.
            If ctl.Text.Contains("1096") Then
                MsgBox("1.Select your Payer/Company from the list on the left." + vbCrLf & "2.Choose the Tax Form for which you want to view the 1096 Summary from the boxes below.", MsgBoxStyle.Information, "Reminder")
            ElseIf ctl.Text.Contains("W-2C") Then
                Dim correctionFormNotice As New CorrectionFormNotice(CurrMdiHostVm)
                correctionFormNotice.StartPosition = FormStartPosition.CenterParent
                correctionFormNotice.ShowDialog()
            End If
            MyMsg.FlushMemory()
        End If

    End Sub

    Private Sub mnuInstructions_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        CloseForms()
        ' Select(1).Count() counts children whose lower-cased Name contains "datalist", so the
        ' instructions open only when that count is zero after CloseForms.
        If MdiChildren.Where(Function(child) child.Name.ToLower().Contains("datalist")).Select(Function(child) 1).Count() <= 0 Then
            Dim instructions As New Instructions
            instructions.ShowDialog()
        End If
    End Sub

    Private Sub mnuTutorial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CloseForms()
        If MdiChildren.Where(Function(child) child.Name.ToLower().Contains("datalist")).Select(Function(child) 1).Count() <= 0 Then
            Dim tutorialOnscreen As TutorialOnScreen
            ' An existing tutorial child is shown again. Only a newly created one marks every
            ' Preparer row's hasTutorials as TRUE through UpdateDetails.
            tutorialOnscreen = CType(MdiChildren.FirstOrDefault(Function(f) TypeOf f Is TutorialOnScreen), TutorialOnScreen)
            If tutorialOnscreen IsNot Nothing Then
                tutorialOnscreen.Show()
            Else
                tutorialOnscreen = New TutorialOnScreen()
                tutorialOnscreen.Show()
                Dim sQuery As String = "UPDATE Preparer SET hasTutorials = '" + "TRUE" + "'"
                CurrMdiHostVm.UpdateDetails(sQuery)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Loads filers and then GetData before the modal Excel import. GetFilers runs a second time
    ''' only if Filers is still empty after GetData.
    ''' </summary>
    Private Sub mnuImportCurrentYear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CloseForms()
        If MdiChildren.Where(Function(child) child.Name.ToLower().Contains("datalist")).Select(Function(child) 1).Count() <= 0 Then
            CurrMdiHostVm.GetFilers()

            '' to update data relationships
            CurrMdiHostVm.GetData()

            If CurrMdiHostVm.Filers.Count = 0 Then
                CurrMdiHostVm.GetFilers()
            End If
            ' The import dialog receives the host view model and Nothing for its second argument.
            Dim importExcel As New ExcelImport(CurrMdiHostVm, Nothing)
            importExcel.ShowDialog()
        End If

    End Sub
    ''' <summary>
    ''' Shows the payee error dialog modally with the host view model, under the same no-datalist
    ''' condition as the other dialogs.
    ''' </summary>
    Private Sub mnuPayeeErr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CloseForms()
        If MdiChildren.Where(Function(child) child.Name.ToLower().Contains("datalist")).Select(Function(child) 1).Count() <= 0 Then
            Dim payeesErr As New PayeesErr(CurrMdiHostVm)
            payeesErr.ShowDialog()
        End If
    End Sub
    ''' <summary>
    ''' Unlike the neighbouring handlers, the rollover dialog opens without the open-datalist check.
    ''' </summary>
    Private Sub mnuImportLastYear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CloseForms()
        Dim rollOverData As New RollOverData()
        ' In the ACA edition, the option captions are replaced with texts supplied by the view
        ' model.
        If CurrMdiHostVm.SoftwareVersion = ApplicationPermissionEnum.ACA Then
            rollOverData.optAllCompanies.Text = CurrMdiHostVm.AcaRollDataAllCompanies
            rollOverData.optSingleCompany.Text = CurrMdiHostVm.AcaRollDataSingleCompany
        End If
        rollOverData.ShowDialog()
    End Sub

    ''' <summary>
    ''' Reloads data before building the reports dialog. Any exception from loading or from the
    ''' dialog is shown as an information message titled "Reports List" and is not rethrown.
    ''' </summary>
    Private Sub mnuPayerInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CloseForms()

        If MdiChildren.Where(Function(child) child.Name.ToLower().Contains("datalist")).Select(Function(child) 1).Count() <= 0 Then
            Try
                CurrMdiHostVm.GetData()
                Dim reportsForm As New Reports(CurrMdiHostVm)
                reportsForm.ShowDialog()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Information, "Reports List")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Printing is refused with the PrintAvailable text when IsPrintingAvailable is False. That
    ''' return comes before the cursor changes, so the cursor is left as it was.
    ''' </summary>
    Private Sub mnuTaxPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim tutorial As TutorialOnScreen
        Dim tutorialvm As TutorialOnScreenVm
        Dim printForm As TaxPrint
        If CurrMdiHostVm.IsPrintingAvailable = False Then
            MsgBox(CurrMdiHostVm.PrintAvailable, MsgBoxStyle.Information, "Tax Forms Printing")
            Return
        End If
        Cursor = Cursors.WaitCursor
        ' When no update has been downloaded, the optional connection check only warns and
        ' printing still continues. When an update is downloaded and the user picks OK, RunUpdater
        ' starts it; Cancel goes on to the print window.
        If Not CheckUpdater() = UpdaterStatus.Downloaded Then
            If CurrMdiHostVm.WillCheckInternetConnection Then
                If Not CurrMdiHostVm.IsInternetConnected() Then
                    MsgBox("You must have Internet Access to ensure that you have the latest updates." + vbCrLf + vbCrLf + "If you have further questions, please contact customer support.", MsgBoxStyle.Information, "Reminder")
                End If
            End If
        Else
            If MsgBox(GetProductName() & " has new update ready to install. Click " & Chr(34) & "OK" & Chr(34) & " to close the application and install the update. " & vbCrLf & vbCrLf & "Note: The application needs to be updated to print/view the forms.", MsgBoxStyle.OkCancel, "New version found") = MsgBoxResult.Ok Then
                RunUpdater(GetUpdater())
            End If
        End If

        CloseForms()
        ' The default cursor is restored only after CloseForms, so the wait cursor covers both the
        ' update check and the closing of windows.
        Cursor = Cursors.Default

        If MdiChildren.Where(Function(child) child.Name.ToLower().Contains("datalist")).Select(Function(child) 1).Count() <= 0 Then
            ' An existing TaxPrint child is shown again rather than duplicated; a new one gets the
            ' view model and two Nothing arguments.
            printForm = CType(MdiChildren.FirstOrDefault(Function(f) TypeOf f Is TaxPrint), TaxPrint)
            If printForm IsNot Nothing Then
                printForm.Show()
            Else
                printForm = New TaxPrint(CurrMdiHostVm, Nothing, Nothing)
                printForm.Show()
            End If

            tutorialvm = New TutorialOnScreenVm()
            ' The tutorial opens on tab index 4 in both tab controls, the page that follows the
            ' tax-form page used by the form list handler.
            If tutorialvm.CheckTutorial() Then
                tutorial = New TutorialOnScreen()
                tutorial.Show()
                tutorial.tabTutorial.SelectedIndex = 4
                tutorial.TabACAguide.SelectedIndex = 4
            End If
        End If

    End Sub

    ''' <summary>
    ''' The printer menu command only closes the open forms.
    ''' </summary>
    Private Sub mnuTaxPrinter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        CloseForms()
    End Sub
#End Region

End Class
