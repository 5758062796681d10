Imports LanraNix.TaxSoftware.ViewModel
Partial Public Class IrsForm1096Uc
    Inherits System.Windows.Forms.UserControl

    Public WithEvents Label44 As Label
    Public WithEvents Label45 As Label
    Public WithEvents Label48 As Label
    Public WithEvents Label29 As Label
    Public WithEvents Label31 As Label
    Public WithEvents Label28 As Label
    Public WithEvents Label47 As Label
    Public WithEvents Label7 As Label
    Public WithEvents Label38 As Label
    Public WithEvents Label49 As Label
    Public WithEvents Label50 As Label
    Public WithEvents Label55 As Label
    Public WithEvents txtPhone As TextBox
    Public WithEvents lbPhone As Label
    Public WithEvents txtPersonName As TextBox
    Public WithEvents lbContactName As Label
    Public WithEvents txtFaxNum As TextBox
    Public WithEvents lbFax As Label
    Public WithEvents txtEmailAddress As TextBox
    Public WithEvents lbEmail As Label
    Public WithEvents Label10 As Label
    Public WithEvents Label12 As Label
    Public WithEvents Label11 As Label
    Public WithEvents Label5 As Label
    Public WithEvents Label4 As Label
    Public WithEvents Label1 As Label

    Public Property CurrentMdiHostVm() As MdiHostVm
        Get
            Return Me._currMdiHostVm
        End Get
        Set(value As MdiHostVm)
            Me._currMdiHostVm = value
        End Set
    End Property

    ''' <summary>
    ''' Starts false, and the constructor sets it false again after InitializeComponent, so a
    ''' freshly built control always reports no changes.
    ''' </summary>
    Public BChange As Boolean = False
    ''' <summary>
    ''' ReadOnly fixes only the list reference. Its contents still grow with every call to
    ''' LoadCheckBoxes.
    ''' </summary>
    Private ReadOnly _formType As New List(Of CheckBox)
    Public GetFormType As String = String.Empty
    ''' <summary>
    ''' Field initializers run before the constructor body, and _currentRecipientVm has no
    ''' initializer, so Nothing is what gets passed here.
    ''' </summary>
    Public Vm As New IrsForm1096Vm(_currentRecipientVm)

	Public Sub New()

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		BChange = False
	End Sub
	''' <summary>
	''' Reports the BChange flag. Because the flag is public, it is true whenever any caller has set
	''' it, not only code in this control.
	''' </summary>
	Public Function Changes() As Boolean
		If BChange Then
			Return True
		End If
		Return False
	End Function

	''' <summary>
	''' Loads the filer's payer data into Vm, then fills the screen and check boxes. The control is
	''' enabled only after every step has finished.
	''' </summary>
	Public Sub SetViewModel(ByRef filer As Integer)
		Vm.RetrievePayerData(filer)
		FillData()
		ResetTaxData()
		LoadCheckBoxes()
		ResetCheckbox(Nothing)
		Me.Enabled = True
	End Sub

	''' <summary>
	''' Builds the list of 34 check boxes, one per return type, with W-2G first and the rest in
	''' form-number order. Each call appends to the list without clearing it first.
	''' </summary>
	Private Sub LoadCheckBoxes()
        _formType.Add(IrsFormDataW2g)
        _formType.Add(IrsFormData1097BTC)
        _formType.Add(IrsFormData1098)
        _formType.Add(IrsFormData1098C)
        _formType.Add(IrsFormData1098E)
        _formType.Add(IrsFormData1098F)
        _formType.Add(IrsFormData1098Q)
        _formType.Add(IrsFormData1098t)
        _formType.Add(IrsFormData1099A)
        _formType.Add(IrsFormData1099b)
        _formType.Add(IrsFormData1099c)
        _formType.Add(IrsFormData1099Cap)
        _formType.Add(IrsFormData1099Div)
        _formType.Add(IrsFormData1099G)
        _formType.Add(IrsFormData1099Int)
        _formType.Add(IrsFormData1099K)
        _formType.Add(IrsFormData1099LS)
        _formType.Add(IrsFormData1099Ltc)
        _formType.Add(IrsFormData1099Misc)
        _formType.Add(IrsFormData1099Nec)
        _formType.Add(IrsFormData1099Oid)
        _formType.Add(IrsFormData1099Patr)
        _formType.Add(IrsFormData1099Q)
        _formType.Add(IrsFormData1099QA)
        _formType.Add(IrsFormData1099R)
        _formType.Add(IrsFormData1099S)
        _formType.Add(IrsFormData1099Sa)
        _formType.Add(IrsFormData1099SB)
        _formType.Add(IrsFormData3921)
        _formType.Add(IrsFormData3922)
        _formType.Add(IrsFormData5498)
        _formType.Add(IrsFormData5498Esa)
        _formType.Add(IrsFormData5498QA)
        _formType.Add(IrsFormData5498Sa)
    End Sub
End Class
