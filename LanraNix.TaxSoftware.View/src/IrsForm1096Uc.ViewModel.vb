' Code-behind for the 1096 summary user control, holding its labels and contact text boxes, the
' host view model, a change flag and its own IrsForm1096Vm. SetViewModel drives setup in a fixed
' order. The view model first loads payer data for the given filer id, then the screen is filled,
' the tax data is reset, and the form-type check boxes are collected into a list and reset. Only
' after all of that is the control enabled.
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

    ''' <summary>
    ''' Plain pass-through to the _currMdiHostVm backing field, with no validation or change
    ''' notification on set.
    ''' </summary>
    Public Property CurrentMdiHostVm() As MdiHostVm
        Get
            Return Me._currMdiHostVm
        End Get
        Set(value As MdiHostVm)
            Me._currMdiHostVm = value
        End Set
    End Property

    ''' <summary>
    ''' Dirty flag reported by Changes; it is public so other code can set or clear it.
    ''' </summary>
    Public BChange As Boolean = False
    ''' <summary>
    ''' Form-type check boxes gathered by LoadCheckBoxes so they can be handled as one group.
    ''' </summary>
    Private ReadOnly _formTypeBoxes As New List(Of CheckBox)
    Public CheckedBoxName As String = String.Empty
    Public Vm As New IrsForm1096Vm(_currentRecipientVm)

	''' <summary>
	''' BChange is cleared after InitializeComponent so a freshly built control reports no pending
	''' changes.
	''' </summary>
	Public Sub New()

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		BChange = False
	End Sub
	''' <summary>
	''' Returns True only when BChange is set, otherwise False.
	''' </summary>
	Public Function Changes() As Boolean
		If BChange Then
			Return True
		End If
		Return False
	End Function

	''' <summary>
	''' Payer data is retrieved before FillData runs, and Enabled is set last, so the control
	''' becomes usable only after data and check boxes are set up.
	''' </summary>
	Public Sub SetViewModel(ByRef filerId As Integer)
		Vm.RetrievePayerData(filerId)
		FillData()
		ResetTaxData()
		LoadCheckBoxes()
		ResetCheckbox(Nothing)
		Me.Enabled = True
	End Sub

	''' <summary>
	''' Appends the 34 form-type check boxes in a fixed order to whatever _formTypeBoxes already
	''' holds.
	''' </summary>
	Private Sub LoadCheckBoxes()
        _formTypeBoxes.Add(IrsFormDataW2g)
        _formTypeBoxes.Add(IrsFormData1097BTC)
        _formTypeBoxes.Add(IrsFormData1098)
        _formTypeBoxes.Add(IrsFormData1098C)
        _formTypeBoxes.Add(IrsFormData1098E)
        _formTypeBoxes.Add(IrsFormData1098F)
        _formTypeBoxes.Add(IrsFormData1098Q)
        _formTypeBoxes.Add(IrsFormData1098t)
        _formTypeBoxes.Add(IrsFormData1099A)
        _formTypeBoxes.Add(IrsFormData1099b)
        _formTypeBoxes.Add(IrsFormData1099c)
        _formTypeBoxes.Add(IrsFormData1099Cap)
        _formTypeBoxes.Add(IrsFormData1099Div)
        _formTypeBoxes.Add(IrsFormData1099G)
        _formTypeBoxes.Add(IrsFormData1099Int)
        _formTypeBoxes.Add(IrsFormData1099K)
        _formTypeBoxes.Add(IrsFormData1099LS)
        _formTypeBoxes.Add(IrsFormData1099Ltc)
        _formTypeBoxes.Add(IrsFormData1099Misc)
        _formTypeBoxes.Add(IrsFormData1099Nec)
        _formTypeBoxes.Add(IrsFormData1099Oid)
        _formTypeBoxes.Add(IrsFormData1099Patr)
        _formTypeBoxes.Add(IrsFormData1099Q)
        _formTypeBoxes.Add(IrsFormData1099QA)
        _formTypeBoxes.Add(IrsFormData1099R)
        _formTypeBoxes.Add(IrsFormData1099S)
        _formTypeBoxes.Add(IrsFormData1099Sa)
        _formTypeBoxes.Add(IrsFormData1099SB)
        _formTypeBoxes.Add(IrsFormData3921)
        _formTypeBoxes.Add(IrsFormData3922)
        _formTypeBoxes.Add(IrsFormData5498)
        _formTypeBoxes.Add(IrsFormData5498Esa)
        _formTypeBoxes.Add(IrsFormData5498QA)
        _formTypeBoxes.Add(IrsFormData5498Sa)
    End Sub
End Class
