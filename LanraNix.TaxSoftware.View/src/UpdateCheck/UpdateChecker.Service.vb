Imports System.Net

Namespace Global.LanraNix.TaxSoftware.UpdateCheck

    ' The update check against the vendor's update service (address: the UpdateServiceAddress
    ' setting). The service names the newest version of a product as <Name>_<version>_<md5>.msi.
    Partial Public Class UpdateChecker

        Private Shared ReadOnly Property ServiceAddress As String
            Get
                Return Global.LanraNix.TaxSoftware.View.My.Settings.UpdateServiceAddress.TrimEnd("/"c) & "/"
            End Get
        End Property

        ''' <summary>Where the service serves NewVersionFile.</summary>
        Public ReadOnly Property NewVersionAddress As String
            Get
                Return ServiceAddress & "download/" & Uri.EscapeDataString(NewVersionFile)
            End Get
        End Property

        ''' <summary>
        ''' Asks the service for the product's newest version. NewVersionFile becomes its file name
        ''' when that version is newer than CurrentVersion; it stays empty when the running version
        ''' is the newest or the service can't be reached.
        ''' </summary>
        Public Sub CheckNewVersion()
            NewVersionFile = String.Empty
            Dim latest As String
            Try
                Using client As New WebClient()
                    latest = client.DownloadString(ServiceAddress & "latest?productId=" & ProductId).Trim()
                End Using
            Catch ex As WebException
                Return
            End Try
            Dim parts As String() = IO.Path.GetFileNameWithoutExtension(latest).Split("_"c)
            If parts.Length < 3 Then Return
            Dim newest As Version = ParseVersion(parts(1))
            Dim running As Version = ParseVersion(CurrentVersion)
            If newest IsNot Nothing AndAlso running IsNot Nothing AndAlso newest > running Then
                NewVersionFile = latest
            End If
        End Sub

        ''' <summary>A version such as 21.1.2.0; what follows a "+" or "-" (a build tag) is left out.</summary>
        Private Shared Function ParseVersion(text As String) As Version
            Dim result As Version = Nothing
            Version.TryParse(If(text, "").Split("+"c, "-"c)(0).Trim(), result)
            Return result
        End Function
    End Class
End Namespace
