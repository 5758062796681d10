Imports System.IO

''' <summary>
''' Opens a document (a help file, an instruction page) with the system's opener, as the Windows
''' shell does for Process.Start(document) and Help.ShowHelp. Under Mono on Linux neither reaches
''' the desktop: Help.ShowHelp does nothing and Process.Start(document) fails before it tries
''' xdg-open, so there this starts xdg-open itself. Paths joined with "\" are read as folders.
''' </summary>
Friend Module ShellOpen

    Friend Sub OpenDocument(target As String)
        If Environment.OSVersion.Platform <> PlatformID.Unix Then
            System.Diagnostics.Process.Start(target)
            Return
        End If
        If Not target.Contains("://") Then
            If Not File.Exists(target) Then target = target.Replace("\"c, "/"c)
            If Not File.Exists(target) Then Throw New FileNotFoundException("The file to open was not found: " & target, target)
        End If
        Dim opener As New ProcessStartInfo("xdg-open", """" & target.Replace("""", "\""") & """") With {.UseShellExecute = False}
        System.Diagnostics.Process.Start(opener).Dispose()
    End Sub
End Module
