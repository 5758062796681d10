Imports System.IO
Imports System.Reflection
Imports FireFormInterfaces
Imports LanviLor

Namespace Global.LanraNix.TaxSoftware.ViewModel

    ''' <summary>A copy that can be printed: one print class of the forms library.</summary>
    Public Class PrintCopyVm
        Public Property PrintClass As Type
        Public Property FormType As String
        ''' <summary>The template the class fills (its [Print] attribute).</summary>
        Public Property FileName As String
        Public Property FormsPerPage As Integer

        Public Overrides Function ToString() As String
            Return Path.GetFileNameWithoutExtension(FileName) & If(FormsPerPage > 1, " (" & FormsPerPage & " per page)", "")
        End Function
    End Class

    ''' <summary>
    ''' The Print Tax Forms window: the print classes of the forms library (found by their
    ''' [FormType], [FormYear] and [Print] attributes), a payer's stored forms of a form type, and
    ''' the options that PrintParameters carries. View gives the PDF, Print sends it to the default
    ''' printer.
    ''' </summary>
    Public Class TaxPrintVm
        Inherits BaseVm

        Public Const NoFormsSelected As String = "No forms are selected. Tick the recipients whose forms you want to print."

        Public Property IsDraft As Boolean
        ''' <summary>Each recipient's form fills every slot of a page of its own.</summary>
        Public Property RecipientPerPage As Boolean
        ''' <summary>The PDF keeps no editable fields.</summary>
        Public Property Flatten As Boolean = True
        ''' <summary>Shift of the printed page for pre-printed paper, in hundredths of an inch.</summary>
        Public Property PrePrintedOffset As Point
        ''' <summary>Growth of the printed page for pre-printed paper, in hundredths of an inch.</summary>
        Public Property PrePrintedSizeOffset As Size

        Private _copies As List(Of PrintCopyVm)

        ''' <summary>The print classes of the tax year in the forms library, by template name.</summary>
        Public ReadOnly Property PrintCopies As List(Of PrintCopyVm)
            Get
                If _copies Is Nothing Then _copies = FindPrintCopies(CShort(SoftwareTaxYear))
                Return _copies
            End Get
        End Property

        Private Shared Function FindPrintCopies(year As Short) As List(Of PrintCopyVm)
            Dim types As Type()
            Try
                types = Assembly.Load(FormListVm.FormsAssemblyName).GetTypes()
            Catch ex As ReflectionTypeLoadException
                types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
            End Try
            Dim copies As New List(Of PrintCopyVm)
            For Each t In types
                If Not t.IsClass OrElse t.IsAbstract OrElse Not GetType(IPrint).IsAssignableFrom(t) Then Continue For
                Dim print = t.GetCustomAttribute(Of PrintAttribute)()
                Dim formType = t.GetCustomAttribute(Of FormTypeAttribute)()
                Dim formYear = t.GetCustomAttribute(Of FormYearAttribute)()
                If print Is Nothing OrElse formType Is Nothing OrElse formYear Is Nothing OrElse formYear.Year <> year Then Continue For
                Dim perPage = t.GetField("FORMS_PER_PAGE")
                copies.Add(New PrintCopyVm With {.PrintClass = t, .FormType = formType.FormType, .FileName = print.FileName,
                                                 .FormsPerPage = If(perPage Is Nothing, 1, CInt(perPage.GetValue(Nothing)))})
            Next
            Return copies.OrderBy(Function(c) c.FileName, StringComparer.OrdinalIgnoreCase).ToList()
        End Function

        ''' <summary>The form types that have print classes.</summary>
        Public Function FormTypes() As List(Of String)
            Return PrintCopies.Select(Function(c) c.FormType).Distinct(StringComparer.OrdinalIgnoreCase).
                OrderBy(Function(f) f, StringComparer.OrdinalIgnoreCase).ToList()
        End Function

        ''' <summary>The copies (print classes) of a form type.</summary>
        Public Function Copies(formType As String) As List(Of PrintCopyVm)
            Return PrintCopies.Where(Function(c) String.Equals(c.FormType, formType, StringComparison.OrdinalIgnoreCase)).ToList()
        End Function

        ''' <summary>The payer's recipients that have a stored form of this type, each checked.</summary>
        Public Function StoredForms(payer As FilerVm, formType As String) As List(Of RecipientFormVm)
            Dim list = New FormListVm(formType)
            If payer Is Nothing OrElse list.DataClass Is Nothing Then Return New List(Of RecipientFormVm)
            Return list.RecipientForms(payer).Where(Function(r) r.Form IsNot Nothing).ToList()
        End Function

        Public Function Parameters() As PrintParameters
            Return New PrintParameters With {
                .IsDraft = IsDraft,
                .FormKind = If(RecipientPerPage, PrintParameters.FormKindEnum.RecipientPerPage, PrintParameters.FormKindEnum.RecipientsSharePage),
                .PrintType = If(Flatten, PrintParameters.PrintTypeEnum.Flatten, PrintParameters.PrintTypeEnum.Fillable),
                .PrePrintedOffset = PrePrintedOffset,
                .PrePrintedSizeOffset = PrePrintedSizeOffset}
        End Function

        Private Shared Function Printer(copy As PrintCopyVm, forms As List(Of Object)) As IPrint
            If copy Is Nothing Then Throw New InvalidOperationException("Choose the copy to print.")
            If forms Is Nothing OrElse forms.Count = 0 Then Throw New InvalidOperationException(NoFormsSelected)
            Return CType(Activator.CreateInstance(copy.PrintClass), IPrint)
        End Function

        ''' <summary>The chosen copy of the forms as a PDF.</summary>
        Public Function PrintToPdf(copy As PrintCopyVm, forms As List(Of Object)) As Stream
            Return Printer(copy, forms).PrintToPDF(forms, Parameters())
        End Function

        ''' <summary>Writes the chosen copy of the forms as a PDF file.</summary>
        Public Sub SavePdf(copy As PrintCopyVm, forms As List(Of Object), fileName As String)
            Using pdf = PrintToPdf(copy, forms), file = New FileStream(fileName, FileMode.Create, FileAccess.Write)
                pdf.CopyTo(file)
            End Using
        End Sub

        ''' <summary>Prints the chosen copy of the forms on the default printer.</summary>
        Public Sub Print(copy As PrintCopyVm, forms As List(Of Object))
            Printer(copy, forms).Print(forms, Parameters())
        End Sub
    End Class
End Namespace
