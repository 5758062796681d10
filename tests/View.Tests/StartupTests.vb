Imports System.IO
Imports LanraNix.TaxSoftware.Enums
Imports LanraNix.TaxSoftware.View
Imports LanraNix.TaxSoftware.ViewModel
Imports LanraNix.Utilities

' The program's start (MdiHost.frmMain_Load) through its own classes, each test on a database of
' its own in a new folder.
Public Class StartupTests

    ''' <summary>
    ''' Every BaseVm call after this one works on a database in the new folder.
    ''' </summary>
    Private Shared Function NewDataFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "ViewTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        AppDomain.CurrentDomain.SetData("DataDirectory", folder)
        Return folder
    End Function

    ''' <summary>
    ''' Returns the first cell of the first row as text.
    ''' </summary>
    Private Shared Function Scalar(query As String) As String
        Return DbUtils.ExecuteSqLiteDataset(BaseVm.ConnectionString, query).Tables(0).Rows(0)(0).ToString()
    End Function

    <Fact>
    Public Sub FirstStartCreatesTheDatabaseAndBringsItToTheProgramsVersion()
        Dim folder As String = NewDataFolder()
        Dim vm As New MdiHostVm()
        ' The version handed to the version checks is the View assembly's version with a "v" in
        ' front.
        Dim appVersion As String = "v" & GetType(MdiHost).Assembly.GetName().Version.ToString()

        ' The steps of frmMain_Load, in its order.
        Assert.Equal("2021 LaserLink Software by LanraNix", vm.GetApplicationSettings())
        ' The database file exists right after the first settings read, named TaxSoftware2021.db.
        Assert.True(File.Exists(Path.Combine(folder, "TaxSoftware2021.db")))
        ' A new database has no stored version. CreateTitleVersionInSetting adds one that still
        ' differs from appVersion until UpdateTitleVersion runs.
        Assert.False(vm.IsExistedVersion())
        vm.CreateTitleVersionInSetting()
        Assert.True(vm.IsDifferentVersion(appVersion))
        ' Seeds old partner values so the upgrade's handling of them can be checked below.
        DbUtils.ExecuteSqLiteDataset(BaseVm.ConnectionString, "UPDATE Preparer SET PartnerWebsite = 'site12.example', ErrorLink = 'https://site12.example/help'")
        ' The upgrade steps run while the stored version is still the old one. Only then does
        ' UpdateTitleVersion store appVersion.
        vm.UpdateDatabaseBeforeLaunch(appVersion)
        vm.UpdateTitleVersion(appVersion)
        ' One W-2 row with both state slots set to file.
        DbUtils.ExecuteSqLiteDataset(BaseVm.ConnectionString, "INSERT INTO IrsFormDataW2 (StateCode1, IsStateFiling1, StateCode2, IsStateFiling2) VALUES ('NY', 1, 'DE', 1)")
        ' UpdateDetails runs the query that QueryBuilder builds for removing direct state filing.
        vm.UpdateDetails(QueryBuilder.RemoveDirectStateFiling())

        Assert.False(vm.IsDifferentVersion(appVersion))
        ' Row counts that the upgrade leaves in the reference tables.
        Assert.Equal("35", Scalar("Select count(*) from SoftwareProductKey where IsAvailableQA = 'Yes'"))
        Assert.Equal("NotNow", Scalar("Select OptionToEfile from Preparer"))
        ' A preparer of the old partner site moves to the new one, without the old site's error link.
        Assert.Equal("site05.example|", Scalar("Select PartnerWebsite || '|' || ErrorLink from Preparer"))
        Assert.Equal("33", Scalar("Select count(*) from FilingDeadlines"))
        Assert.Equal("0", Scalar("Select count(*) from TopDomainList"))
        ' CheckRegistration returns the text "False", not a Boolean.
        Assert.Equal("False", vm.CheckRegistration())
        ' The W-2's Delaware filing is switched off in its own slot only.
        Assert.Equal("1|0", Scalar("Select IsStateFiling1 || '|' || IsStateFiling2 from IrsFormDataW2"))
        ' "This is the latest version" and About show the version without the build's commit.
        Assert.Equal("21.1.1.0", GetType(MdiHost).Assembly.GetCustomAttributes(False).OfType(Of Reflection.AssemblyInformationalVersionAttribute)().Single().InformationalVersion)
    End Sub

    <Fact>
    Public Sub EveryFormTypeMenuCaptionFindsItsFormType()
        NewDataFolder()
        Using host As New MdiHost()
            ' The captions of the form-type menu items, as mnuIrsForm_Click receives them.
            Dim captions As List(Of String) = host.FormTypeMenuItems().Select(Function(item) item.Text).ToList()
            Dim formTypes = [Enum].GetValues(GetType(IrsFormType)).Cast(Of IrsFormType)().Where(Function(t) t <> IrsFormType.None)

            ' mnuIrsForm_Click matches the caption against each form type's description.
            Assert.Equal(34, captions.Distinct().Count())
            For Each caption As String In captions
                Assert.Single(formTypes, Function(t) EnumUtil.GetEnumDescription(t) = caption)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub TaxRightEditionOffersNoAcaForms()
        NewDataFolder()
        Using host As New MdiHost()
            ' Menus are built in this order: the first list with True, the ACA list with False,
            ' then MenuTfp. The window is never shown, so Available, which reflects each item's
            ' own setting, is checked rather than Visible.
            Dim menus As New MenuBuilder(host)
            menus.LslMenuList(True)
            menus.AcaMenuList(False)
            menus.MenuTfp()

            Assert.False(host.mnuACA.Available)
            Assert.False(host.acaMnu1095B.Available)
            Assert.False(host.mnu1099G.Available)
            Assert.True(host.mnu1099misc.Available)
        End Using
    End Sub

    <Fact>
    Public Sub RegistrationNotConfirmedByTheLicenceServerLeavesTheProgramUnregistered()
        NewDataFolder()
        Dim registration As New RegistrationVm()

        ' The registration is not confirmed, so Register returns False. Both the stored
        ' registration and CheckXLversion stay false afterwards.
        Assert.False(registration.Register("4982 3571 TEST", "Pat Example", "pat@example.com"))
        Assert.Equal("False", New MdiHostVm().CheckRegistration())
        Assert.False(New MdiHostVm().CheckXLversion())
    End Sub
End Class
