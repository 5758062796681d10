' Declares the child controls of a designer-generated Windows Forms UserControl. The controls are
' generic numbered Label and Panel fields, labels named for filer details and totals, and one
' CheckBox per information-return form type, named IrsFormData followed by the form code. Every
' control is a Friend WithEvents field, so any code in this assembly can reach it, and
' Handles-bound handlers follow the field when it is reassigned. The class also holds view-model
' references, a public form-type string and a private change code as shared state for its screen
' logic.
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports LanraNix.TaxSoftware.ViewModel

''' <summary>
''' This is a form 1096 screen.
''' It contains the phone, name, fax number and email address of the person to contact.
''' </summary>
''' <remarks></remarks>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class IrsForm1096Uc
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The numbered Label and Panel fields carry no data role in their names. Because each is
    ''' WithEvents, assigning a new control to the field detaches Handles-bound handlers from the
    ''' old instance and attaches them to the new one.
    ''' </summary>
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    ''' <summary>
    ''' This is written as Panel rather than System.Windows.Forms.Panel. The Imports of
    ''' System.Windows.Forms makes both spellings the same type, so switching between them changes
    ''' nothing.
    ''' </summary>
    Friend WithEvents Panel3 As Panel
    Friend WithEvents Panel4 As Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label19 As Label
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    ''' <summary>
    ''' lbFilerName, lbAddress and lbCityStateZip are named for the filer's identity block. As
    ''' Labels, they only show text and take no user input, so the values must be pushed into their
    ''' Text from code.
    ''' </summary>
    Friend WithEvents lbFilerName As System.Windows.Forms.Label
    Friend WithEvents lbAddress As Label
    Friend WithEvents lbCityStateZip As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents Panel17 As Panel
    Friend WithEvents Panel15 As Panel
    Friend WithEvents Panel13 As Panel
    Friend WithEvents Panel10 As Panel
    Friend WithEvents Panel9 As Panel
    Friend WithEvents Panel8 As Panel
    Friend WithEvents Panel16 As Panel
    Friend WithEvents Panel14 As Panel
    Friend WithEvents Panel12 As Panel
    Friend WithEvents Panel11 As Panel
    Friend WithEvents Panel23 As Panel
    Friend WithEvents Panel24 As Panel
    Friend WithEvents Panel28 As Panel
    Friend WithEvents Panel27 As Panel
    Friend WithEvents Panel26 As Panel
    Friend WithEvents Panel25 As Panel
    ''' <summary>
    ''' lbEIN, lbFedTax, lbTotalForms, lbSSN and lbTotalAmount are Labels named for identifying
    ''' numbers and totals. Label.Text is a String, so a numeric total such as 1500.5 must be
    ''' formatted into text before it is shown.
    ''' </summary>
    Friend WithEvents lbEIN As Label
    Friend WithEvents lbFedTax As Label
    Friend WithEvents lbTotalForms As Label
    Friend WithEvents lbSSN As Label
    Friend WithEvents lbTotalAmount As Label
    Friend WithEvents Label53 As Label
    Friend WithEvents Label18 As Label
    Friend WithEvents Panel29 As Panel
    Friend WithEvents Label20 As Label
    Friend WithEvents Panel30 As Panel
    Friend WithEvents Panel31 As Panel
    Friend WithEvents Label22 As Label
    ''' <summary>
    ''' From here on, most form types get a CheckBox named IrsFormData plus its form code, declared
    ''' next to a Panel and a Label. The order of field declarations has no effect on on-screen
    ''' position or tab order.
    ''' </summary>
    Friend WithEvents IrsFormDataW2g As CheckBox
    Friend WithEvents Panel41 As Panel
    Friend WithEvents IrsFormData1099G As CheckBox
    Friend WithEvents Label33 As Label
    Friend WithEvents Panel42 As Panel
    Friend WithEvents IrsFormData1099Int As CheckBox
    Friend WithEvents Label34 As Label
    Friend WithEvents Panel43 As Panel
    Friend WithEvents IrsFormData1099K As CheckBox
    Friend WithEvents Label35 As Label
    Friend WithEvents Panel44 As Panel
    Friend WithEvents IrsFormData1098Q As CheckBox
    Friend WithEvents Label36 As Label
    Friend WithEvents Panel45 As Panel
    Friend WithEvents IrsFormData1098E As CheckBox
    Friend WithEvents Label37 As Label
    Friend WithEvents Panel40 As Panel
    Friend WithEvents IrsFormData1099Div As CheckBox
    Friend WithEvents Label32 As Label
    Friend WithEvents Panel34 As Panel
    Friend WithEvents IrsFormData1098C As CheckBox
    Friend WithEvents Label25 As Label
    Friend WithEvents Panel33 As Panel
    Friend WithEvents IrsFormData1098 As CheckBox
    Friend WithEvents Label24 As Label
    Friend WithEvents Panel32 As Panel
    Friend WithEvents IrsFormData1097BTC As CheckBox
    Friend WithEvents Label23 As Label
    Friend WithEvents Panel51 As Panel
    ''' <summary>
    ''' Visual Basic names are case-insensitive, so IrsFormData1098t and IrsFormData1098T are one
    ''' identifier. A new field that differs from an existing one only by letter case will not
    ''' compile.
    ''' </summary>
    Friend WithEvents IrsFormData1098t As CheckBox
    Friend WithEvents Label43 As Label
    Friend WithEvents Panel49 As Panel
    Friend WithEvents IrsFormData1099c As CheckBox
    Friend WithEvents Label41 As Label
    Friend WithEvents Panel50 As Panel
    Friend WithEvents IrsFormData1099Cap As CheckBox
    Friend WithEvents Label42 As Label
    Friend WithEvents Panel48 As Panel
    Friend WithEvents IrsFormData1099b As CheckBox
    Friend WithEvents Label40 As Label
    Friend WithEvents Panel36 As Panel
    Friend WithEvents Panel37 As Panel
    Friend WithEvents Panel38 As Panel
    Friend WithEvents Panel39 As Panel
    Friend WithEvents Panel46 As Panel
    Friend WithEvents Panel47 As Panel
    Friend WithEvents Panel52 As Panel
    Friend WithEvents Panel53 As Panel
    Friend WithEvents Panel54 As Panel
    Friend WithEvents Panel55 As Panel
    Friend WithEvents Panel56 As Panel
    Friend WithEvents Panel57 As Panel
    Friend WithEvents Panel58 As Panel
    Friend WithEvents Panel59 As Panel
    Friend WithEvents IrsFormData1099Misc As CheckBox
    Friend WithEvents Label51 As Label
    Friend WithEvents Panel60 As Panel
    Friend WithEvents IrsFormData1099Ltc As CheckBox
    Friend WithEvents Label52 As Label
    Friend WithEvents Panel35 As Panel
    Friend WithEvents IrsFormData1099A As CheckBox
    Friend WithEvents Label27 As Label
    ''' <summary>
    ''' lblInstruction is the only field with the lbl prefix, while the other data labels use lb.
    ''' Any reference must use this exact name.
    ''' </summary>
    Friend WithEvents lblInstruction As Label
    Friend WithEvents Panel63 As Panel
    Friend WithEvents Panel64 As Panel
    Friend WithEvents IrsFormData1098F As CheckBox
    Friend WithEvents Label56 As Label
    Friend WithEvents Panel61 As Panel
    Friend WithEvents Panel62 As Panel
    Friend WithEvents IrsFormData1099LS As CheckBox
    Friend WithEvents Label54 As Label
    Friend WithEvents Label57 As Label
    Friend WithEvents IrsFormData5498Sa As CheckBox
    Friend WithEvents Label46 As Label
    Friend WithEvents IrsFormData3922 As CheckBox
    Friend WithEvents Label39 As Label
    Friend WithEvents Label30 As Label
    ''' <summary>
    ''' IrsFormData5498 through IrsFormData1099Nec are declared as a block with no Label beside each
    ''' one. A CheckBox can show its own caption through its Text property.
    ''' </summary>
    Friend WithEvents IrsFormData5498 As CheckBox
    Friend WithEvents IrsFormData5498Esa As CheckBox
    Friend WithEvents IrsFormData5498QA As CheckBox
    Friend WithEvents IrsFormData1099Q As CheckBox
    Friend WithEvents IrsFormData1099Sa As CheckBox
    Friend WithEvents IrsFormData1099R As CheckBox
    Friend WithEvents IrsFormData1099S As CheckBox
    Friend WithEvents IrsFormData1099QA As CheckBox
    Friend WithEvents IrsFormData1099SB As CheckBox
    Friend WithEvents IrsFormData3921 As CheckBox
    Friend WithEvents IrsFormData1099Patr As CheckBox
    Friend WithEvents IrsFormData1099Oid As CheckBox
    Friend WithEvents IrsFormData1099Nec As CheckBox
    ''' <summary>
    ''' Panel21, Panel19, Panel22 and Panel18 are declared out of numeric order. The numbers in the
    ''' Panel names mean nothing at runtime, so renaming or reordering these fields only affects
    ''' code that refers to them by name.
    ''' </summary>
    Friend WithEvents Panel21 As Panel
    Friend WithEvents Panel19 As Panel
    Friend WithEvents Panel22 As Panel
    Friend WithEvents Panel18 As Panel

    ' The view model of the MdiHost screen
    Private _currMdiHostVm As MdiHostVm
    ' The current recipient object
    Private _currentRecipientVm As RecipientVm
    ' Boolean that tells whether there is a change anywhere in the form
    ' List of the tax code checkboxes to be checked or unchecked based on the data
    ' String values that tell whether a CheckBox (CheckedBoxName) or a textbox (CheckedFormType) needs to be updated
    Public CheckedFormType As String
    ' Code that defines what kind of change is necessary
    Private _changeCode As Integer

    ' This is a global object for the ViewModel for IRS Form

End Class
