Imports LanraNix.TaxSoftware.ViewModel

''' <summary>
''' On-screen instructions: one tab for each job of the program, in the order of the work
''' (tabTutorial; TabACAguide for the ACA edition). The windows open it at their own tab while
''' the instructions are on.
''' </summary>
Public Class TutorialOnScreen
    Inherits System.Windows.Forms.Form

    Private ReadOnly _vm As New TutorialOnScreenVm()

    Friend WithEvents tabTutorial As TabControl
    Friend WithEvents TabACAguide As TabControl
    Friend WithEvents chkShow As CheckBox
    Friend WithEvents cmdClose As Button

    ''' <summary>
    ''' Each row becomes one tab: column 0 is the tab title and column 1 its text, in the order of
    ''' the work. NewTabs builds both guides from this one table.
    ''' </summary>
    Private Shared ReadOnly TaxFormSteps As String(,) = {
        {"Welcome", "Welcome. These instructions walk you through the year's work:" & vbCrLf & vbCrLf &
            "1. Enter your payers and their recipients." & vbCrLf & "2. Or import them from last year or from Excel." & vbCrLf &
            "3. Fill the tax forms." & vbCrLf & "4. Print them, or e-file them." & vbCrLf & vbCrLf &
            "Each window opens these instructions at its own step."},
        {"Payers && Recipients", "Payers & Recipients > Manage Payers & Recipients: add each payer (name, TIN, address," & vbCrLf &
            "contact) and, for each payer, the recipients of its forms. A payer is needed before any form."},
        {"Import", "Utilities > Import Prior Year Payer & Recipient Data copies last year's payers and recipients." & vbCrLf &
            "Utilities > Import Current Year Tax Forms reads them from an Excel file;" & vbCrLf &
            "rows that could not be imported are listed under Payers & Recipients > View Import Error List."},
        {"Tax Forms", "Tax Forms: choose the form type, then the payer. Fill each recipient's form and save." & vbCrLf &
            "Forms without errors move to the list of forms ready to file."},
        {"Printing", "Print Forms > Print Tax Forms: choose the payer, the form type, the copy and the recipients," & vbCrLf &
            "then View to see the forms or Print to print them."},
        {"E-file", "E-File: create your e-file account once, then E-file My Forms sends the forms ready to file;" & vbCrLf &
            "Check Status of E-filed Forms shows what the IRS has accepted."}}

    Public Sub New()
        ' Both guides are built at the same spot, and only the one for the running edition is made
        ' visible.
        tabTutorial = NewTabs("Payers && Recipients", "Tax Forms", False)
        TabACAguide = NewTabs("Companies && Employees", "ACA Forms", True)
        ' The edition is read from the software title, and Contains is case-sensitive, so only a
        ' title containing "ACA" in capitals shows the ACA guide.
        Dim isAca As Boolean = BaseVm.SoftwareTitle.Contains("ACA")
        tabTutorial.Visible = Not isAca
        TabACAguide.Visible = isAca
        chkShow = New CheckBox With {.Text = "Show these instructions as I work", .Location = New Point(12, 218), .Size = New Size(300, 24)}
        cmdClose = New Button With {.Text = "Close", .Location = New Point(452, 216), .Size = New Size(80, 28)}
        Controls.AddRange(New Control() {tabTutorial, TabACAguide, chkShow, cmdClose})
        ClientSize = New Size(544, 254)
        ' A fixed tool window has a small caption and cannot be resized. It is placed at (20, 40)
        ' rather than centered.
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        StartPosition = FormStartPosition.Manual
        Location = New Point(20, 40)
        Text = "On-Screen Instructions"
        ' The instructions belong to the main window, as one of its child windows.
        MdiParent = Application.OpenForms.OfType(Of Form)().FirstOrDefault(Function(f) f.IsMdiContainer)
        ' Setting Checked in code does not raise Click, so loading the saved preference does not
        ' write it back through chkShow_Click.
        chkShow.Checked = _vm.CheckTutorial()
    End Sub

    ''' <summary>The ACA guide says companies and employees where the other says payers and recipients.</summary>
    Private Shared Function NewTabs(payersTab As String, formsTab As String, isAca As Boolean) As TabControl
        Dim tabs As New TabControl With {.Location = New Point(8, 8), .Size = New Size(528, 200)}
        ' GetLength(0) is the number of rows, six, so each step becomes one tab in table order.
        For i As Integer = 0 To TaxFormSteps.GetLength(0) - 1
            Dim title As String = TaxFormSteps(i, 0)
            ' Rows 1 and 3 take the titles passed in, so the ACA guide's tabs read Companies &
            ' Employees and ACA Forms while the text still comes from the shared table.
            If i = 1 Then title = payersTab
            If i = 3 Then title = formsTab
            Dim page As New TabPage(title)
            Dim text As String = TaxFormSteps(i, 1)
            If isAca Then
                ' The capitalised menu name is replaced first because Replace is case-sensitive
                ' and the lowercase words would not match it. Plurals come before singulars, so
                ' "payers" becomes "companies" rather than "companys".
                text = text.Replace("Payers & Recipients", "Companies & Employees").Replace("payers", "companies").
                    Replace("payer", "company").Replace("recipients", "employees").Replace("recipient", "employee")
            End If
            page.Controls.Add(New Label With {.Text = text, .Dock = DockStyle.Fill, .Padding = New Padding(8)})
            tabs.TabPages.Add(page)
        Next
        Return tabs
    End Function

    ''' <summary>
    ''' Click fires only on user action, so the preference is saved only when the user changes the
    ''' box.
    ''' </summary>
    Private Sub chkShow_Click(sender As Object, e As EventArgs) Handles chkShow.Click
        _vm.SetTutorial(chkShow.Checked)
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Close()
    End Sub
End Class
