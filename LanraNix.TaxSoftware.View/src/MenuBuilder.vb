''' <summary>
''' Sets the main window's menus for the edition: LaserLink (MenuLsl) carries every form,
''' TaxRight (MenuTfp) the tax forms of its edition, ACA (MenuAca) the ACA forms alone.
''' </summary>
Friend Class MenuBuilder

    Private ReadOnly _host As MdiHost

    ''' <summary>host: the main window; Nothing for the program's main window.</summary>
    Public Sub New(host As MdiHost)
        _host = If(host, Application.OpenForms.OfType(Of MdiHost)().FirstOrDefault())
        If _host Is Nothing Then _host = My.Forms.MdiHost
    End Sub

    ''' <summary>The form groups of the LaserLink and TaxRight editions, in the Tax Forms menu and the pop-up menu.</summary>
    Public Sub LslMenuList(visible As Boolean)
        With _host
            SetVisible(visible, .mnuEmpForms, .mnuSepTax6, .mnuNonEmpForm, .mnuSepTax7, .mnuACA,
                       .ToolStripMenuItemEmp, .ToolStripMenuItemNonEmp, .ToolStripMenuItemACA)
        End With
    End Sub

    ''' <summary>The ACA edition's forms, straight in the Tax Forms menu.</summary>
    Public Sub AcaMenuList(visible As Boolean)
        With _host
            SetVisible(visible, .acaMnu1095B, .acaMnu1095C, .acaMnu1094B, .acaMnu1094C)
        End With
    End Sub

    Public Sub MenuLsl()
        With _host
            .mnuTaxPrinter.Text = "Printer Setup for LaserLink Program"
            SetVisible(True, .mnuDivider5, .mnuUpgradeToXL)
        End With
    End Sub

    ''' <summary>TaxRight: no ACA forms, none of the forms that LaserLink alone carries, no XL upgrade.</summary>
    Public Sub MenuTfp()
        With _host
            .mnuTaxPrinter.Text = "Printer Setup for TaxRight Program"
            SetVisible(False, .mnuSepTax7, .mnuACA, .ToolStripMenuItemACA, .mnuDivider5, .mnuUpgradeToXL,
                       .mnu1098E, .mnu1099A, .mnu1099Cap, .mnu1099G, .mnu1099Ltc, .mnu1099Oid, .mnu1099Patr,
                       .mnu1099Q, .mnu1099Sa, .mnuSepTax2, .mnuW2g, .mnuSepTax3, .mnu3921, .mnu3922,
                       .mnuSepTax4, .mnu5498, .mnu5498Esa, .mnu5498sa,
                       .popup1098E, .popup1099A, .popup1099Cap, .popup1099G, .popup1099Ltc, .popup1099Oid,
                       .popup1099Patr, .popup1099Q, .popup1099Sa, .ToolStripSeparator2, .popupW2g,
                       .ToolStripSeparator3, .popup3921, .popup3922, .ToolStripSeparator4, .popup5498,
                       .popup5498Esa, .popup5498Sa)
        End With
    End Sub

    ''' <summary>ACA: the ACA forms in the pop-up menu too; companies and employees; no XL upgrade.</summary>
    Public Sub MenuAca()
        With _host
            .mnuData.Text = .CurrMdiHostVm.AcaMenuDataText
            .mnuTaxPrinter.Text = "Printer Setup for ACA Program"
            SetVisible(True, .ToolStripMenuItemACA)
            SetVisible(False, .mnuDivider5, .mnuUpgradeToXL)
        End With
    End Sub

    Private Shared Sub SetVisible(visible As Boolean, ParamArray items As ToolStripItem())
        For Each item As ToolStripItem In items
            item.Visible = visible
        Next
    End Sub
End Class
