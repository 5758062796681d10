Imports System.Configuration
Imports System.Data.SQLite
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports FireFormInterfaces
Imports LanraNix.Utilities

Namespace Global.LanraNix.TaxSoftware.ViewModel
    ''' <summary>
    ''' The forms of one form type for the DataList window: the form's data class (found by its
    ''' [FormType] attribute in the forms library), its records in SQL Server through the class named
    ''' by [DataOperationClass], and in the program's SQLite database which record Id belongs to which
    ''' payer and recipient (table FormRecord).
    ''' </summary>
    Partial Public Class FormListVm
        Inherits BaseIrsFormVm

        ''' <summary>The assembly of the form data classes, loaded as the program's host loads it.</summary>
        Public Const FormsAssemblyName As String = "LanviLor.Forms2021"

        ''' <summary>SQL Server connection string (App.config "Forms2021Connection"); tests may set it.</summary>
        Public Shared Property SqlServerConnectionString As String = ConfigValue("Forms2021Connection")

        Public ReadOnly Property FormType As String
        Public ReadOnly Property DataClass As Type

        Public Sub New(formType As String)
            Me.FormType = formType
            DataClass = FindDataClass(formType)
        End Sub

        Private Shared Function ConfigValue(name As String) As String
            Dim cs = ConfigurationManager.ConnectionStrings(name)
            Return If(cs Is Nothing, Nothing, cs.ConnectionString)
        End Function

#Region "Data classes"
        ''' <summary>The constructor argument of an attribute the type carries, by the attribute's name.</summary>
        Private Shared Function AttributeValue(t As Type, attributeName As String) As Object
            For Each a In CustomAttributeData.GetCustomAttributes(t)
                If a.AttributeType.Name = attributeName AndAlso a.ConstructorArguments.Count > 0 Then
                    Return a.ConstructorArguments(0).Value
                End If
            Next
            Return Nothing
        End Function

        ' The forms library doesn't change while the program runs: its data classes are looked up once.
        Private Shared _dataClasses As Dictionary(Of String, Type)

        ''' <summary>
        ''' The data classes of the forms library by form type: the classes whose [FormType] names a
        ''' form type and that name their database operations class.
        ''' </summary>
        Public Shared Function DataClasses() As Dictionary(Of String, Type)
            If _dataClasses IsNot Nothing Then Return _dataClasses
            Dim types As Type()
            Try
                types = Assembly.Load(FormsAssemblyName).GetTypes()
            Catch ex As ReflectionTypeLoadException
                types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
            End Try
            Dim classes As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase)
            For Each t In types
                If Not t.IsClass OrElse t.IsAbstract OrElse AttributeValue(t, "DataOperationClassAttribute") Is Nothing Then Continue For
                Dim formType = TryCast(AttributeValue(t, "FormTypeAttribute"), String)
                If formType IsNot Nothing AndAlso Not classes.ContainsKey(formType) Then classes.Add(formType, t)
            Next
            _dataClasses = classes
            Return classes
        End Function

        ''' <summary>The data class of a form type ("1099-G"); Nothing when it has none.</summary>
        Public Shared Function FindDataClass(formType As String) As Type
            Dim t As Type = Nothing
            If String.IsNullOrEmpty(formType) Then Return Nothing
            DataClasses().TryGetValue(formType, t)
            Return t
        End Function

        ''' <summary>
        ''' The form type of a 1096 check box with a data class ("IrsFormData1099Cap" gives "1099-CAP");
        ''' empty when the box names none.
        ''' </summary>
        Public Shared Function FormTypeOfBox(boxName As String) As String
            If String.IsNullOrEmpty(boxName) Then Return String.Empty
            Dim code = boxName.Replace("IrsFormData", "")
            Return If(DataClasses().Keys.FirstOrDefault(Function(f) String.Equals(f.Replace("-", ""), code, StringComparison.OrdinalIgnoreCase)), String.Empty)
        End Function
#End Region

#Region "A new form, filled from the payer and the recipient"
        ' The prefixes of the payer's and of the recipient's boxes in the data classes, in the order
        ' they are tried (1098-E calls its filer RECIPIENT and its recipient BORROWER). Every payer
        ' prefix that is not the recipient's is the payer's (1099-CAP's CREDITORS_telephone_number_),
        ' and W-2G names some boxes Payer_ and Recipient_ beside PAYERS_ and WINNERS_.
        Private Shared ReadOnly PayerPrefixes As String() = {"PAYERS", "TRUSTEES", "EMPLOYERS", "TRANSFERORS", "CORPORATIONS", "FILERS", "LENDERS", "CREDITORS", "ISSUERS", "RECIPIENTS"}
        Private Shared ReadOnly RecipientPrefixes As String() = {"BORROWERS", "PARTICIPANTS", "EMPLOYEES", "SHAREHOLDERS", "POLICYHOLDERS", "BENEFICIARYS", "WINNERS", "DEBTORS", "STUDENTS", "RECIPIENTS"}

        ''' <summary>A new form object of the data class, filled from the payer and the recipient.</summary>
        Public Function NewForm(payer As FilerVm, recipient As RecipientVm) As Object
            Dim form = Activator.CreateInstance(DataClass)
            Dim p = PartyValues(payer.EntityName1, payer.EntityName2, payer.TaxId, payer.EntityAddress, payer.Phone, payer.Email)
            Dim r = PartyValues(recipient.EntityName1, recipient.EntityName2, recipient.TaxId, recipient.EntityAddress, recipient.Phone, recipient.Email)
            Dim formPayer = TryCast(form, IFireFormPayer)
            If formPayer IsNot Nothing Then
                formPayer.Name = p("name1") : formPayer.TinNumber = p("tin") : formPayer.StreetAddress = p("address1")
                formPayer.StreetAddress2 = p("address2") : formPayer.City = p("city") : formPayer.State = p("state")
                formPayer.PostalCode = p("zip") : formPayer.Country = p("country") : formPayer.PhoneNumber = p("phone") : formPayer.Email = p("email")
            End If
            Dim formRecipient = TryCast(form, IFireFormRecipient)
            If formRecipient IsNot Nothing Then
                Dim lastSpace = r("name1").LastIndexOf(" "c)
                formRecipient.FirstName = If(lastSpace > 0, r("name1").Substring(0, lastSpace), "")
                formRecipient.LastName = r("name1").Substring(lastSpace + 1)
                formRecipient.TinNumber = r("tin") : formRecipient.StreetAddress1 = r("address1") : formRecipient.StreetAddress2 = r("address2")
                formRecipient.City = r("city") : formRecipient.State = r("state") : formRecipient.PostalCode = r("zip")
                formRecipient.Country = r("country") : formRecipient.PhoneNumber = r("phone") : formRecipient.Email = r("email")
            End If
            If formPayer Is Nothing AndAlso formRecipient Is Nothing Then
                Dim boxes = DataClass.GetProperties().Where(Function(pi) pi.CanWrite AndAlso pi.PropertyType Is GetType(String) AndAlso pi.Name.Contains("_")).ToList()
                Dim prefixes = boxes.Select(Function(pi) pi.Name.Substring(0, pi.Name.IndexOf("_"c)).ToUpperInvariant()).Distinct().ToList()
                Dim payerPrefix = PayerPrefixes.FirstOrDefault(Function(x) prefixes.Contains(x))
                Dim recipientPrefix = RecipientPrefixes.FirstOrDefault(Function(x) x <> payerPrefix AndAlso prefixes.Contains(x))
                For Each pi In boxes
                    Dim prefix = pi.Name.Substring(0, pi.Name.IndexOf("_"c)).ToUpperInvariant()
                    Dim values = If(prefix = recipientPrefix OrElse prefix = "RECIPIENT", r,
                                    If(prefix = "PAYER" OrElse PayerPrefixes.Contains(prefix), p, Nothing))
                    If values Is Nothing Then Continue For
                    Dim key = BoxKey(pi.Name.Substring(prefix.Length))
                    If values.ContainsKey(key) Then pi.SetValue(form, values(key))
                Next
            End If
            Return form
        End Function

        ' The kind of a payer's or recipient's box by the rest of its name ("_address_1_" is address1).
        Private Shared Function BoxKey(rest As String) As String
            Select Case rest.Replace("_", "").ToLowerInvariant()
                Case "name", "name1" : Return "name1"
                Case "name2" : Return "name2"
                Case "tin", "federaltin", "trusteestin", "fedein" : Return "tin"
                Case "address", "address1", "streetaddress", "streetaddress1" : Return "address1"
                Case "address2", "streetaddress2" : Return "address2"
                Case "city" : Return "city"
                Case "state" : Return "state"
                Case "country", "countrycode" : Return "country"
                Case "zip", "zipcode", "postalcode", "code" : Return "zip"
                Case "phone", "telephonenumber", "telephoneno" : Return "phone"
                Case "email" : Return "email"
                Case "citystatecountryzip" : Return "citystatecountryzip"
                Case Else : Return String.Empty
            End Select
        End Function

        Private Shared Function PartyValues(name1 As String, name2 As String, tin As String, address As AddressInfo,
                                            phone As PhoneNumberVm, email As String) As Dictionary(Of String, String)
            If address Is Nothing Then address = New AddressInfo()
            Dim v As New Dictionary(Of String, String) From {
                {"name1", name1}, {"name2", name2}, {"tin", tin}, {"address1", address.AddressLine1}, {"address2", address.AddressLine2},
                {"city", address.City}, {"state", address.StateOrProvince}, {"zip", address.PostalCode},
                {"country", If(String.IsNullOrEmpty(address.CountryCode), "US", address.CountryCode)},
                {"phone", If(phone Is Nothing, "", phone.Number)}, {"email", email}}
            For Each k In v.Keys.ToList()
                v(k) = If(v(k), "").Trim()
            Next
            v("citystatecountryzip") = (v("city") & ", " & v("state") & " " & If(v("country") = "US", "", v("country") & " ") & v("zip")).Trim()
            Return v
        End Function
#End Region

#Region "SQL Server"
        ''' <summary>The form type's database operations class, on the connection (which it opens).</summary>
        Private Function Operations(connection As FireFormCode.SqlDatabaseConnection) As IDatabaseOperations
            Dim opsType = CType(AttributeValue(DataClass, "DataOperationClassAttribute"), Type)
            Dim ops = CType(Activator.CreateInstance(opsType), IDatabaseOperations)
            ops.SetEncryptionMethods(AddressOf DataEncryption.Encrypt, AddressOf DataEncryption.Decrypt)
            connection.Connection.Open()
            ops.SetConnection(connection)
            Return ops
        End Function

        Private Shared Sub ThrowOnFailure(result As DatabaseOperationResult)
            If Not result.Success Then
                Throw New InvalidOperationException(If(result.Exception Is Nothing, "The database operation failed.", result.Exception.Message), result.Exception)
            End If
        End Sub

        ''' <summary>The stored forms of these Ids, read back from SQL Server.</summary>
        Private Function SelectForms(ids As IEnumerable(Of Long)) As List(Of Object)
            Dim forms As New List(Of Object)
            For Each id In ids
                Dim form = Activator.CreateInstance(DataClass)
                CType(form, IId).Id = id
                forms.Add(form)
            Next
            If forms.Count = 0 Then Return forms
            Using connection As New FireFormCode.SqlDatabaseConnection(SqlServerConnectionString)
                ThrowOnFailure(Operations(connection).Select(forms))
            End Using
            Return forms
        End Function
#End Region

        ''' <summary>The Ids of the stored forms of this type for a payer (and one of its recipients).</summary>
        Private Function RecordIds(filerId As String, Optional recipientId As String = Nothing) As List(Of Long)
            Dim sql = "SELECT Id FROM FormRecord WHERE FormType = @formType AND FilerId = @filerId" &
                      If(recipientId Is Nothing, "", " AND RecipientId = @recipientId") & " ORDER BY Id"
            Return GetTable(sql, New SQLiteParameter("@formType", FormType), New SQLiteParameter("@filerId", filerId),
                            New SQLiteParameter("@recipientId", If(recipientId, ""))).
                Rows.Cast(Of DataRow).Select(Function(r) CLng(r("Id"))).ToList()
        End Function

        ''' <summary>The stored form of a payer's recipient, or Nothing when there is none yet.</summary>
        Public Function LoadForm(filerId As String, recipientId As String) As Object
            If DataClass Is Nothing Then Return Nothing
            Dim ids = RecordIds(filerId, recipientId)
            If ids.Count = 0 Then Return Nothing
            Return SelectForms(ids.Take(1)).First()
        End Function

        ''' <summary>
        ''' Stores a recipient's form: the first time it gets a new record Id (kept in FormRecord with
        ''' the payer, recipient and form type) and is inserted, later it is updated.
        ''' </summary>
        Public Sub SaveForm(filerId As String, recipientId As String, form As Object)
            Dim record = CType(form, IId)
            Dim isNew = record.Id = 0
            If isNew Then
                record.Id = CLng(GetTable("INSERT INTO FormRecord (FormType, FilerId, RecipientId) VALUES (@formType, @filerId, @recipientId); SELECT last_insert_rowid();",
                                          New SQLiteParameter("@formType", FormType), New SQLiteParameter("@filerId", filerId),
                                          New SQLiteParameter("@recipientId", recipientId)).Rows(0)(0))
            End If
            Try
                Using connection As New FireFormCode.SqlDatabaseConnection(SqlServerConnectionString)
                    Dim items As New List(Of Object) From {form}
                    Dim ops = Operations(connection)
                    ThrowOnFailure(If(isNew, ops.Insert(items), ops.Update(items)))
                End Using
            Catch
                If isNew Then
                    Execute("DELETE FROM FormRecord WHERE Id = @id", New SQLiteParameter("@id", record.Id))
                    record.Id = 0
                End If
                Throw
            End Try
        End Sub

        ''' <summary>Checks a form with its own Validate(): ready to file when valid, else its errors.</summary>
        Public Shared Function CheckForm(form As Object, ByRef errors As List(Of String)) As Boolean
            Dim result = CType(form, IFormValidation).Validate()
            errors = ErrorMessages(result.Errors)
            Return result.IsValid
        End Function

        ''' <summary>
        ''' The messages of a Validate() result ({ "field":"message|message", ..., "form":"..." }),
        ''' one line a message with the boxes it names; "form" (the summary of them all) only when
        ''' no box is named.
        ''' </summary>
        Public Shared Function ErrorMessages(errors As String) As List(Of String)
            ' Each message once, with the boxes it concerns.
            Dim byMessage As New Dictionary(Of String, List(Of String))
            For Each m As Match In Regex.Matches(If(errors, ""), """([^""]*)"":""([^""]*)""")
                Dim field = m.Groups(1).Value
                If field = "form" OrElse field = "isPayerValid" OrElse field = "isRecipientValid" Then Continue For
                For Each message In m.Groups(2).Value.Split("|"c)
                    If Not byMessage.ContainsKey(message) Then byMessage.Add(message, New List(Of String))
                    If field <> "" Then byMessage(message).Add(field)
                Next
            Next
            Dim lines = byMessage.Select(Function(kv) If(kv.Value.Count = 0, kv.Key, kv.Key & " (" & String.Join(", ", kv.Value) & ")")).ToList()
            If lines.Count = 0 Then
                Dim summary = Regex.Match(If(errors, ""), """form"":""([^""]*)""")
                If summary.Success Then lines.AddRange(summary.Groups(1).Value.Split("|"c))
            End If
            Return lines
        End Function

        ''' <summary>
        ''' The 1096 totals of a payer's stored forms of this type: the number of forms, the federal
        ''' income tax withheld, and the total of the other amounts on them.
        ''' </summary>
        Public Function Totals(filerId As String, ByRef federal As Decimal, ByRef amount As Decimal) As Integer
            federal = 0D
            amount = 0D
            If DataClass Is Nothing Then Return 0
            Dim forms = SelectForms(RecordIds(filerId))
            Dim amounts = DataClass.GetProperties().Where(Function(p) p.CanRead AndAlso
                                                              (p.PropertyType Is GetType(Decimal) OrElse p.PropertyType Is GetType(Decimal?))).ToList()
            For Each form In forms
                For Each p In amounts
                    Dim value = p.GetValue(form)
                    If value Is Nothing Then Continue For
                    Dim name = p.Name.ToLowerInvariant()
                    If name.Contains("withheld") Then
                        If name.Contains("federal") Then federal += CDec(value)
                    Else
                        amount += CDec(value)
                    End If
                Next
            Next
            Return forms.Count
        End Function
    End Class
End Namespace
