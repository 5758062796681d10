Namespace Global.LanraNix.TaxSoftware.Enums

    ''' <summary>
    ''' The edition of the program (Setting.SoftwareId). The LaserLink edition carries the
    ''' corporate tax forms, TaxRight the tax forms only.
    ''' </summary>
    Public Enum ApplicationPermissionEnum
        ACA = 1
        LaserLink = 2
        CorpTaxOnly = 2
        TaxRight = 3
        TaxFormsOnly = 3
    End Enum
End Namespace
