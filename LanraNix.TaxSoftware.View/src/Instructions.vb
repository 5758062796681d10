Imports System.IO
Imports LanraNix.TaxSoftware.ViewModel

''' <summary>
''' Help › Tax Form Instructions: the instruction pages that ship in the program's
''' Help\Instructions folder; the chosen one opens in the system's viewer.
''' </summary>
Public Class Instructions
    Inherits System.Windows.Forms.Form

    Friend WithEvents lstInstructions As ListBox
    Friend WithEvents cmdOpen As Button
    Friend WithEvents cmdClose As Button

    ''' <summary>
    ''' Built once from the help folder. Both the list and Open search here.
    ''' </summary>
    Private ReadOnly _folder As String = Path.Combine(MdiHostVm.HelpFolder, "Instructions")

    Public Sub New()
        lstInstructions = New ListBox With {.Location = New Point(12, 12), .Size = New Size(400, 200)}
        ' When the folder is missing, the list stays empty and Open does nothing because no item
        ' is selected.
        If Directory.Exists(_folder) Then
            For Each file As String In Directory.GetFiles(_folder).OrderBy(Function(f) f)
                ' Only the name without its extension is shown. Open finds the file again by that
                ' name with any extension.
                lstInstructions.Items.Add(Path.GetFileNameWithoutExtension(file))
            Next
        End If
        ' Selecting the first item lets Enter open it straight away.
        If lstInstructions.Items.Count > 0 Then lstInstructions.SelectedIndex = 0
        cmdOpen = New Button With {.Text = "Open", .Location = New Point(204, 222), .Size = New Size(100, 28)}
        cmdClose = New Button With {.Text = "Close", .Location = New Point(312, 222), .Size = New Size(100, 28), .DialogResult = DialogResult.Cancel}
        Controls.AddRange(New Control() {lstInstructions, cmdOpen, cmdClose})
        AcceptButton = cmdOpen
        CancelButton = cmdClose
        ClientSize = New Size(424, 262)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        Text = "Tax Form Instructions"
    End Sub

    ''' <summary>
    ''' A double-click on the list runs the same handler as the button.
    ''' </summary>
    Private Sub cmdOpen_Click(sender As Object, e As EventArgs) Handles cmdOpen.Click, lstInstructions.DoubleClick
        If lstInstructions.SelectedItem Is Nothing Then Return
        ' When two files share a name, the first one returned by GetFiles is opened.
        Dim file As String = Directory.GetFiles(_folder, lstInstructions.SelectedItem.ToString() & ".*").FirstOrDefault()
        Try
            ShellOpen.OpenDocument(file)
        Catch ex As Exception
            MsgBox("The instructions could not be opened: " & ex.Message, MsgBoxStyle.Exclamation, Text)
        End Try
    End Sub
End Class
