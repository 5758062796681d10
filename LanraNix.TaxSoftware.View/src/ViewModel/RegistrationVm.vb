Imports System.Collections.Specialized
Imports System.Data.SQLite
Imports System.Net
Imports System.Text

Namespace Global.LanraNix.TaxSoftware.ViewModel

    ''' <summary>
    ''' Registration: the vendor's licence server (address: the LicenceServerAddress setting)
    ''' confirms a product key for this installation; only its confirmation registers the program.
    ''' </summary>
    Public Class RegistrationVm
        Inherits BaseVm

        Public Property Message As String = String.Empty

        ''' <summary>
        ''' Sends the key to the licence server. True when the server confirmed it (the preparer
        ''' record is then registered); otherwise False, with the reason in Message.
        ''' </summary>
        Public Function Register(productKey As String, name As String, email As String) As Boolean
            productKey = If(productKey, "").Trim()
            If productKey.Length = 0 Then
                Message = "Please enter your product key."
                Return False
            End If
            Dim preparer As DataRow = GetPreparerRow()
            Dim answer As String
            Dim confirmed As Boolean
            Try
                Using client As New WebClient()
                    Dim values As New NameValueCollection From {
                        {"ProductKey", productKey},
                        {"InstallGuid", If(preparer Is Nothing, "", preparer("InstallGuid").ToString())},
                        {"SoftwareTitle", SoftwareTitle},
                        {"Name", name},
                        {"Email", email}}
                    answer = Encoding.UTF8.GetString(client.UploadValues(Global.LanraNix.TaxSoftware.View.My.Settings.LicenceServerAddress, values))
                    confirmed = answer.StartsWith("CONFIRMED", StringComparison.Ordinal)
                End Using
            Catch ex As WebException When TypeOf ex.Response Is HttpWebResponse
                Using reader As New IO.StreamReader(ex.Response.GetResponseStream())
                    answer = reader.ReadToEnd()
                End Using
            Catch ex As WebException
                Message = "The licence server could not be reached. Please check your Internet connection and try again." & vbCrLf & ex.Message
                Return False
            End Try
            If Not confirmed Then
                Message = "Your registration was not confirmed by the licence server." & vbCrLf & answer.Trim()
                Return False
            End If
            Execute("UPDATE Preparer SET ProductKey = @key, IsRegistered = 1", New SQLiteParameter("@key", productKey))
            Message = "Thank you. Your software is registered."
            Return True
        End Function
    End Class
End Namespace
