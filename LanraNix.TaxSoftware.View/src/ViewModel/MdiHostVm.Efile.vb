Imports System.Collections.Specialized
Imports System.Data.SQLite
Imports System.IO
Imports System.Net
Imports System.Text
Imports FireFormInterfaces

Namespace Global.LanraNix.TaxSoftware.ViewModel

    ''' <summary>The preparer's e-file account as the account window fills it in.</summary>
    Public Class EfileAccountVm
        Public Property UserId As String = ""
        Public Property FirstName As String = ""
        Public Property LastName As String = ""
        Public Property Company As String = ""
        Public Property Address1 As String = ""
        Public Property Address2 As String = ""
        Public Property City As String = ""
        Public Property State As String = ""
        Public Property ZipCode As String = ""
        Public Property Phone As String = ""
        Public Property Email As String = ""

        ''' <summary>The reasons the account can't be created; empty when it can.</summary>
        Public Function Validate(password As String, confirmPassword As String) As List(Of String)
            Dim errors As New List(Of String)
            If UserId.Trim() = "" Then errors.Add("User ID is required.")
            If FirstName.Trim() = "" OrElse LastName.Trim() = "" Then errors.Add("First and last name are required.")
            If Not Email Like "?*@?*.?*" Then errors.Add("A valid e-mail address is required.")
            If If(password, "").Length < 6 Then errors.Add("The password must have at least 6 characters.")
            If password <> confirmPassword Then errors.Add("The passwords do not match.")
            Return errors
        End Function
    End Class

    ''' <summary>A ready-to-file form of a payer's recipient, as the e-file window lists it.</summary>
    Public Class EfileFormVm
        Public Property FormType As String
        Public Property RecordId As String
        Public Property Payer As FilerVm
        Public Property Recipient As RecipientVm
        Public Property Form As Object
    End Class

    ''' <summary>A form submitted to the e-file service and its status there.</summary>
    Public Class EfileStatusVm
        Public Property SubmissionId As String
        Public Property FormType As String
        Public Property RecordId As String
        Public Property PayerName As String
        Public Property RecipientName As String
        Public Property Status As String
        Public Property Reason As String
        Public Property Submitted As String
    End Class

    ''' <summary>Raised when the e-file service refuses a request; Message is the service's reason.</summary>
    Public Class EfileException
        Inherits Exception
        Public ReadOnly Property StatusCode As Integer
        Public Sub New(statusCode As Integer, message As String)
            MyBase.New(message)
            Me.StatusCode = statusCode
        End Sub
    End Class

    ''' <summary>
    ''' E-file: the account, sign-in, submitting the ready-to-file forms and their status, the
    ''' service's pages and the export of payers and recipients, through the e-file service at the
    ''' EfileServiceAddress setting.
    ''' </summary>
    Partial Public Class MdiHostVm

        Private Shared _efileServiceAddress As String

        ''' <summary>The e-file service (the EfileServiceAddress setting); tests may set it.</summary>
        Public Shared Property EfileServiceAddress As String
            Get
                If _efileServiceAddress Is Nothing Then _efileServiceAddress = Global.LanraNix.TaxSoftware.View.My.Settings.EfileServiceAddress
                Return _efileServiceAddress
            End Get
            Set(value As String)
                _efileServiceAddress = value
            End Set
        End Property

        ''' <summary>The sign-in of this session with the e-file service; empty until signed in.</summary>
        Public Property EfileToken As String = ""
        Public Property EfileUserId As String = ""

        ''' <summary>The payers and recipients that Export Payers &amp; Recipients sends, one row a recipient.</summary>
        Public Property ExportPayerTable As DataTable

        ''' <summary>The account info file, beside the program's database.</summary>
        Public ReadOnly Property EfileInfoPath As String
            Get
                Return Path.Combine(Path.GetDirectoryName(Path.GetFullPath(DatabaseFile)), "EfileAccount.info")
            End Get
        End Property

        Public ReadOnly Property LoginToExport As String = "Sign in to your e-file account to export your payers and recipients."

        Public Function InternetConnection() As String
            Return "Unable to connect to the Internet." & vbCrLf & "Please check your Internet connection and try again."
        End Function

#Region "The service"
        Private Shared Function Send(page As String, values As NameValueCollection) As Dictionary(Of String, String)
            Return ParseValues(Request(page, values))
        End Function

        ''' <summary>Posts the values (or GETs the page when there are none) and returns the answer's text.</summary>
        Private Shared Function Request(page As String, values As NameValueCollection) As String
            Using client As New WebClient With {.Encoding = Encoding.UTF8}
                Try
                    Dim address = EfileServiceAddress.TrimEnd("/"c) & "/" & page
                    If values Is Nothing Then Return client.DownloadString(address)
                    Return Encoding.UTF8.GetString(client.UploadValues(address, "POST", values))
                Catch ex As WebException When TypeOf ex.Response Is HttpWebResponse
                    Dim response = CType(ex.Response, HttpWebResponse)
                    Using reader As New StreamReader(response.GetResponseStream(), Encoding.UTF8)
                        Throw New EfileException(CInt(response.StatusCode), reader.ReadToEnd())
                    End Using
                End Try
            End Using
        End Function

        Private Shared Function ParseValues(text As String) As Dictionary(Of String, String)
            Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each line In text.Replace(vbCr, "").Split(ChrW(10))
                Dim i = line.IndexOf("="c)
                If i > 0 Then values(line.Substring(0, i)) = line.Substring(i + 1)
            Next
            Return values
        End Function

        Private Function SignedInValues() As NameValueCollection
            If EfileToken = "" Then Throw New EfileException(401, "Sign in first.")
            Return New NameValueCollection From {{"token", EfileToken}}
        End Function
#End Region

#Region "Account"
        ''' <summary>
        ''' Creates the e-file account with the service, keeps the preparer's details in the Preparer
        ''' record (IsUsed, IsAccountCreated) and the account info file, and signs in.
        ''' </summary>
        Public Sub CreateEfileAccount(account As EfileAccountVm, password As String)
            Send("account/create", New NameValueCollection From {
                {"userId", account.UserId.Trim()}, {"password", password}, {"firstName", account.FirstName}, {"lastName", account.LastName},
                {"company", account.Company}, {"email", account.Email}, {"phone", account.Phone}})
            Execute("UPDATE Preparer SET PreparerFirstName = @first, PreparerLastName = @last, PreparerName2 = @company, " &
                    "PreparerAddress1 = @address1, PreparerAddress2 = @address2, PreparerCity = @city, PreparerState = @state, " &
                    "PreparerZipCode = @zip, PreparerPhone = @phone, PreparerEmail = @email " &
                    "WHERE Id = (SELECT min(Id) FROM Preparer)",
                    New SQLiteParameter("@first", account.FirstName), New SQLiteParameter("@last", account.LastName),
                    New SQLiteParameter("@company", account.Company), New SQLiteParameter("@address1", account.Address1),
                    New SQLiteParameter("@address2", account.Address2), New SQLiteParameter("@city", account.City),
                    New SQLiteParameter("@state", account.State), New SQLiteParameter("@zip", account.ZipCode),
                    New SQLiteParameter("@phone", account.Phone), New SQLiteParameter("@email", account.Email))
            If Not EfileLogin(account.UserId.Trim(), password) Then Throw New EfileException(401, "The new account could not sign in.")
        End Sub

        ''' <summary>The preparer's details that the program keeps, to start the account with.</summary>
        Public Function GetEfileAccountDetails() As EfileAccountVm
            Dim row As DataRow = GetPreparerRow()
            If row Is Nothing Then Return New EfileAccountVm()
            Dim text = Function(column As String) If(IsDBNull(row(column)), "", row(column).ToString())
            Return New EfileAccountVm With {
                .UserId = text("UserId"), .FirstName = text("PreparerFirstName"), .LastName = text("PreparerLastName"),
                .Company = text("PreparerName2"), .Address1 = text("PreparerAddress1"), .Address2 = text("PreparerAddress2"),
                .City = text("PreparerCity"), .State = text("PreparerState"), .ZipCode = text("PreparerZipCode"),
                .Phone = text("PreparerPhone"), .Email = text("PreparerEmail")}
        End Function

        ''' <summary>
        ''' Signs in to the e-file service. False when it refuses the user ID or password; on success
        ''' the program's Preparer record and account info file name the account.
        ''' </summary>
        Public Function EfileLogin(userId As String, password As String) As Boolean
            Dim answer As Dictionary(Of String, String)
            Try
                answer = Send("account/login", New NameValueCollection From {{"userId", userId.Trim()}, {"password", password}})
            Catch ex As EfileException When ex.StatusCode = 401
                Return False
            End Try
            EfileToken = answer("token")
            EfileUserId = answer("userId")
            Execute("UPDATE Preparer SET UserId = @userId, IsAccountCreated = @used, IsUsed = @used WHERE Id = (SELECT min(Id) FROM Preparer)",
                    New SQLiteParameter("@userId", EfileUserId), New SQLiteParameter("@used", True))
            File.WriteAllLines(EfileInfoPath, {"User ID=" & EfileUserId,
                                               "Name=" & (answer("firstName") & " " & answer("lastName")).Trim(),
                                               "Company=" & answer("company"), "E-mail=" & answer("email"),
                                               "Phone=" & answer("phone"), "Created=" & answer("created")})
            Return True
        End Function

        ''' <summary>The account as the info file keeps it, one "name: value" line each.</summary>
        Public Function RetrieveEfileAccount() As String
            If Not File.Exists(EfileInfoPath) Then Return "You have not created an E-file account yet."
            Return String.Join(vbCrLf, File.ReadAllLines(EfileInfoPath).Where(Function(l) l.Contains("=")).
                               Select(Function(l) l.Substring(0, l.IndexOf("="c)) & ": " & l.Substring(l.IndexOf("="c) + 1)))
        End Function

        ''' <summary>The address of one of the service's pages ("site", "settings") for this sign-in.</summary>
        Public Function EfilePageAddress(page As String) As String
            Return EfileServiceAddress.TrimEnd("/"c) & "/" & page & "?token=" & Uri.EscapeDataString(EfileToken)
        End Function
#End Region

#Region "Forms"
        ''' <summary>
        ''' The payer's stored forms that are ready to file (valid, as the form list decides) and that
        ''' are not e-filed already (submitted and not rejected).
        ''' </summary>
        Public Function ReadyToFileForms(payer As FilerVm) As List(Of EfileFormVm)
            Dim filed = New HashSet(Of String)(GetEfileStatuses().Where(Function(s) s.Status <> "Rejected").
                                                   Select(Function(s) s.FormType & "|" & s.RecordId))
            Dim list As New List(Of EfileFormVm)
            Dim formTypes = GetTable("SELECT DISTINCT FormType FROM FormRecord WHERE FilerId = @filerId ORDER BY FormType",
                                     New SQLiteParameter("@filerId", payer.Id))
            For Each row As DataRow In formTypes.Rows
                Dim forms As New FormListVm(row("FormType").ToString())
                If forms.DataClass Is Nothing Then Continue For
                For Each entry In forms.RecipientForms(payer).Where(Function(r) r.IsReady)
                    Dim recordId = CType(entry.Form, IId).Id.ToString()
                    If filed.Contains(forms.FormType & "|" & recordId) Then Continue For
                    list.Add(New EfileFormVm With {.FormType = forms.FormType, .RecordId = recordId, .Payer = payer,
                                                   .Recipient = entry.Recipient, .Form = entry.Form})
                Next
            Next
            Return list
        End Function

        ''' <summary>Submits one form to the e-file service; returns the status it gives the form.</summary>
        Public Function SubmitForm(form As EfileFormVm) As EfileStatusVm
            Dim fields As New StringBuilder()
            Dim toFieldData = If(form.Form Is Nothing, Nothing, form.Form.GetType().GetMethod("ToFieldData", Type.EmptyTypes))
            If toFieldData IsNot Nothing Then
                For Each field In CType(toFieldData.Invoke(form.Form, Nothing), IEnumerable)
                    fields.Append(field.Name).Append("=").Append(Convert.ToString(field.ObjectValue)).Append(vbLf)
                Next
            End If
            Dim values = SignedInValues()
            values.Add("formType", form.FormType)
            values.Add("recordId", form.RecordId)
            values.Add("payerName", form.Payer.EntityName1)
            values.Add("payerTin", form.Payer.TaxId)
            values.Add("recipientName", form.Recipient.EntityName1)
            values.Add("recipientTin", form.Recipient.TaxId)
            values.Add("fields", fields.ToString())
            Dim answer = Send("forms/submit", values)
            Return New EfileStatusVm With {.SubmissionId = answer("id"), .FormType = form.FormType, .RecordId = form.RecordId,
                                           .PayerName = form.Payer.EntityName1, .RecipientName = form.Recipient.EntityName1,
                                           .Status = answer("status"), .Reason = answer("reason")}
        End Function

        ''' <summary>Every form this account submitted, with its status at the service.</summary>
        Public Function GetEfileStatuses() As List(Of EfileStatusVm)
            Dim text = Request("forms/status?token=" & Uri.EscapeDataString(EfileToken), Nothing)
            Return text.Replace(vbCr, "").Split(ChrW(10)).Where(Function(l) l.Trim() <> "").Select(Function(l) l.Split(ChrW(9))).
                Where(Function(c) c.Length >= 8).
                Select(Function(c) New EfileStatusVm With {.SubmissionId = c(0), .FormType = c(1), .RecordId = c(2), .PayerName = c(3),
                                                           .RecipientName = c(4), .Status = c(5), .Reason = c(6), .Submitted = c(7)}).ToList()
        End Function

        ''' <summary>The submitted forms that wait for their outcome (neither accepted nor rejected).</summary>
        Public Function GetEfileProgress() As List(Of EfileStatusVm)
            Return GetEfileStatuses().Where(Function(s) s.Status <> "Accepted" AndAlso s.Status <> "Rejected").ToList()
        End Function
#End Region

#Region "Export of payers and recipients"
        ''' <summary>Fills ExportPayerTable: every payer with each of its recipients (a payer without recipients once).</summary>
        Public Sub CreateExportPayerTable()
            Dim dt As New DataTable("ExportPayerList")
            For Each name In {"PayerName", "PayerName2", "PayerTin", "PayerAddress", "PayerCity", "PayerState", "PayerZip", "PayerPhone", "PayerEmail",
                              "RecipientName", "RecipientName2", "RecipientTin", "RecipientAccount", "RecipientAddress", "RecipientCity",
                              "RecipientState", "RecipientZip", "RecipientEmail"}
                dt.Columns.Add(name, GetType(String))
            Next
            For Each payer In FilerVm.LoadAll()
                Dim pa = If(payer.EntityAddress, New AddressInfo())
                Dim payerValues As Object() = {payer.EntityName1, payer.EntityName2, payer.TaxId, pa.AddressLine1, pa.City, pa.StateOrProvince,
                                               pa.PostalCode, payer.Phone?.Number, payer.Email}
                Dim recipients = payer.LoadRecipients()
                If recipients.Count = 0 Then dt.Rows.Add(payerValues.Concat(New Object(8) {}).ToArray())
                For Each r In recipients
                    Dim ra = If(r.EntityAddress, New AddressInfo())
                    dt.Rows.Add(payerValues.Concat({r.EntityName1, r.EntityName2, r.TaxId, r.AccountNumber, ra.AddressLine1, ra.City,
                                                    ra.StateOrProvince, ra.PostalCode, r.Email}).ToArray())
                Next
            Next
            ExportPayerTable = dt
        End Sub

        ''' <summary>Sends ExportPayerTable to the e-file service; returns what it took.</summary>
        Public Function ExportPayerList() As String
            If ExportPayerTable Is Nothing Then CreateExportPayerTable()
            Dim text As New StringBuilder(String.Join(vbTab, ExportPayerTable.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
            For Each row As DataRow In ExportPayerTable.Rows
                text.Append(vbLf).Append(String.Join(vbTab, row.ItemArray.Select(Function(v) Convert.ToString(v).Replace(vbTab, " ").Replace(vbLf, " ").Replace(vbCr, " "))))
            Next
            Dim values = SignedInValues()
            values.Add("data", text.ToString())
            Dim answer = Send("payers/export", values)
            Return answer("payers") & " payer(s) and " & answer("recipients") & " recipient(s) were exported to your e-file account."
        End Function
#End Region
    End Class
End Namespace
