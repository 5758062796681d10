' Inside MdiHost, Help.ShowHelp and Process.Start(document) open the file through ShellOpen,
' which reaches the system's opener where Mono's own versions of the two don't (see ShellOpen).
Partial Class MdiHost

    Private NotInheritable Class Help
        Public Shared Sub ShowHelp(parent As Control, url As String, navigator As HelpNavigator, param As Object)
            ShellOpen.OpenDocument(url)
        End Sub
    End Class

    Private Class Process
        Inherits System.Diagnostics.Process

        Public Overloads Shared Function Start(fileName As String) As System.Diagnostics.Process
            ShellOpen.OpenDocument(fileName)
            Return Nothing
        End Function
    End Class
End Class
