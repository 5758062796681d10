Imports System.ComponentModel

Namespace Global.LanraNix.TaxSoftware.Enums

    ''' <summary>
    ''' The form types of the program. Each member's Description is the caption of its item in the
    ''' Tax Forms menu (and the pop-up menu), which is how a clicked item finds its type; 0 is no form.
    ''' </summary>
    Public Enum IrsFormType
        <Description("")> None = 0
        <Description("1099-MISC")> Form1099_Misc = 1
        <Description("1099-NEC")> Form1099_NEC = 2
        <Description("1096")> Form1096 = 3
        <Description("1099-B")> Form1099_B = 4
        <Description("1099-PATR")> Form1099_PATR = 5
        <Description("1095-B")> Form1095B = 6
        <Description("1095-C")> Form1095C = 7
        <Description("1098")> Form1098 = 8
        <Description("1098-E")> Form1098_E = 9
        <Description("5498-SA")> Form5498_SA = 10
        <Description("W-2G")> FormW2G = 11
        <Description("1098-T")> Form1098_T = 12
        <Description("W-2")> FormW2 = 13
        <Description("W-3C")> FormW3C = 14
        <Description("1099-A")> Form1099_A = 15
        <Description("1099-C")> Form1099_C = 16
        <Description("1099-CAP")> Form1099_CAP = 17
        <Description("1099-G")> Form1099_G = 18
        <Description("1099-INT")> Form1099_INT = 19
        <Description("1099-LTC")> Form1099_LTC = 20
        <Description("1099-Q")> Form1099_Q = 21
        <Description("1099-S")> Form1099_S = 22
        <Description("1099-SA")> Form1099_SA = 23
        <Description("W-3")> FormW3 = 24
        <Description("1099-R")> Form1099_R = 25
        <Description("1099-DIV")> Form1099_DIV = 26
        <Description("3921")> Form3921 = 27
        <Description("5498-ESA")> Form5498_ESA = 28
        <Description("W-2C")> FormW2C = 29
        <Description("1099-OID")> Form1099_OID = 30
        <Description("5498")> Form5498 = 31
        <Description("1094-B")> Form1094B = 32
        <Description("1094-C")> Form1094C = 33
        <Description("3922")> Form3922 = 39
    End Enum
End Namespace
