Imports System.Data.SQLite
Imports System.IO
Imports System.Net.NetworkInformation
Imports LanraNix.TaxSoftware.Enums
Imports LanraNix.Utilities

Namespace Global.LanraNix.TaxSoftware.ViewModel

    ''' <summary>
    ''' The main window's view model: startup (edition, database version, registration, feature
    ''' availability) and closing. The windows' own members are in the files beside this one.
    ''' </summary>
    Partial Public Class MdiHostVm
        Inherits BaseVm

        ''' <summary>XL product keys of the LaserLink edition begin with this code.</summary>
        Private Const XlProductCode As String = "9643 7562"

        Public Shared Property BUpdate As Boolean

        Public Property BInitial As Boolean
        Public Property BExit As Boolean
        Public Property BTutorial As Boolean
        Public Property TaxSoftware As String
        Public Property DefaultPrinter As String
        Public Property SoftwareVersion As ApplicationPermissionEnum

        Public ReadOnly Property AcaMenuDataText As String = "Companies && Employees"
        Public ReadOnly Property NoInternetButton As String = "Close"
        Public ReadOnly Property BenefitPopup As String = "Benefits of E-file"

        ''' <summary>The product ids that the update service knows the editions by.</summary>
        Public ReadOnly Property ProductIdAca As Integer = ApplicationPermissionEnum.ACA
        Public ReadOnly Property ProductIdLaserlink As Integer = ApplicationPermissionEnum.LaserLink
        Public ReadOnly Property ProductIdTR As Integer = ApplicationPermissionEnum.TaxRight

        Public ReadOnly Property WillCheckInternetConnection As Boolean
            Get
                Return Global.LanraNix.TaxSoftware.View.My.Settings.WillCheckInternetConnection
            End Get
        End Property

        ''' <summary>
        ''' Reads the edition from Setting: sets SoftwareTitle and SoftwareVersion and returns the
        ''' title, or an empty string when the program has no settings.
        ''' </summary>
        Public Function GetApplicationSettings() As String
            Dim dt As DataTable = GetTable("Select SoftwareId, SoftwareTitle from Setting order by Id;")
            If dt.Rows.Count = 0 OrElse IsDBNull(dt.Rows(0)("SoftwareId")) Then Return String.Empty
            SoftwareVersion = CType(CInt(dt.Rows(0)("SoftwareId")), ApplicationPermissionEnum)
            SoftwareTitle = dt.Rows(0)("SoftwareTitle").ToString()
            Return SoftwareTitle
        End Function

#Region "Database version"
        Public Function IsExistedVersion() As Boolean
            Return QueryRuns(QueryBuilder.IsExistedVersion())
        End Function

        Public Sub CreateTitleVersionInSetting()
            Execute(QueryBuilder.CreateTitleVersionInSetting())
        End Sub

        ''' <summary>
        ''' True when the version the database was last brought to differs from the program's
        ''' ("v" followed by the assembly version).
        ''' </summary>
        Public Function IsDifferentVersion(appVersion As String) As Boolean
            Dim dt As DataTable = GetTable(QueryBuilder.GetTitleVersion())
            If dt.Rows.Count = 0 Then Return True
            Return Not String.Equals(dt.Rows(0)("TitleVersion").ToString(), appVersion.TrimStart("v"c))
        End Function

        ''' <summary>
        ''' Brings the database to the program's version with the QueryBuilder scripts; each runs
        ''' only where its change is missing, or is written to run again.
        ''' </summary>
        Public Sub UpdateDatabaseBeforeLaunch(appVersion As String)
            If Not QueryRuns("Select IsAvailableQA from SoftwareProductKey;") Then
                Execute(QueryBuilder.AddQaColumn())
            End If
            Execute(QueryBuilder.InsertNewProductKeys())
            Execute(QueryBuilder.UpdatePartnerSite())
            Execute(QueryBuilder.UpdateEfile4Biz())
            If Not QueryRuns(QueryBuilder.IsExistedOptionToEfile()) Then
                Execute(QueryBuilder.CreateOptionToEfilePreparer())
            End If
            If QueryRuns(QueryBuilder.CheckDeadlineTable()) Then
                Execute(QueryBuilder.FillUpDeadLines())
            End If
            If Not QueryRuns(QueryBuilder.ChecktopDomainTable()) Then
                Execute(QueryBuilder.CreateTopDomainListTable())
            End If
        End Sub

        Public Sub UpdateTitleVersion(appVersion As String)
            Execute("UPDATE Setting SET TitleVersion = @version", New SQLiteParameter("@version", appVersion.TrimStart("v"c)))
        End Sub

        Public Sub UpdateDetails(query As String)
            Execute(query)
        End Sub

        ''' <summary>VACUUM: gives the space of deleted rows back to the file system.</summary>
        Public Sub CompactDb()
            Execute("VACUUM;")
        End Sub
#End Region

#Region "Registration and editions"
        ''' <summary>
        ''' "True" when the program's preparer record says the licence server confirmed its
        ''' registration, otherwise "False".
        ''' </summary>
        Public Function CheckRegistration() As String
            Dim row As DataRow = GetPreparerRow()
            Return If(row IsNot Nothing AndAlso IsTrue(row("IsRegistered")), "True", "False")
        End Function

        ''' <summary>The XL version: a registered LaserLink product key of the XL code.</summary>
        Public Function CheckXLversion() As Boolean
            Dim row As DataRow = GetPreparerRow()
            Return row IsNot Nothing AndAlso IsTrue(row("IsRegistered")) AndAlso
                row("ProductKey").ToString().StartsWith(XlProductCode, StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>The ACA forms come with the ACA and the LaserLink editions.</summary>
        Public ReadOnly Property IsAcaAvail As Boolean
            Get
                Return GetApplicationSettings() <> String.Empty AndAlso SoftwareVersion <> ApplicationPermissionEnum.TaxRight
            End Get
        End Property

        Public ReadOnly Property FormAvailable As String
            Get
                Return "This form is not available in " & SoftwareTitle & "."
            End Get
        End Property

        ''' <summary>Printing and e-filing are open while the 2021 filing season is (Setting.Status 'Active').</summary>
        Public ReadOnly Property IsPrintingAvailable As Boolean
            Get
                Return IsSeasonActive()
            End Get
        End Property

        Public ReadOnly Property PrintAvailable As String
            Get
                Return "Printing of " & SoftwareTaxYear & " tax forms is closed in " & SoftwareTitle & "."
            End Get
        End Property

        Public ReadOnly Property IsEfileAvailable As Boolean
            Get
                Return IsSeasonActive()
            End Get
        End Property

        Public ReadOnly Property EfileAvailable As String
            Get
                Return "E-filing of " & SoftwareTaxYear & " tax forms is closed in " & SoftwareTitle & "."
            End Get
        End Property

        Private Function IsSeasonActive() As Boolean
            Dim dt As DataTable = GetTable("Select Status from Setting order by Id;")
            Return dt.Rows.Count > 0 AndAlso String.Equals(dt.Rows(0)("Status").ToString(), "Active", StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>Shown for a menu caption that matches no form type of the program.</summary>
        Public Sub FormNotAvailableMessage(message As String)
            If String.IsNullOrEmpty(message) Then message = "This form type is not available in " & SoftwareTitle & "."
            MsgBox(message, MsgBoxStyle.Information, SoftwareTitle)
        End Sub
#End Region

#Region "Internet"
        ''' <summary>
        ''' Whether the address of the InternetCheckAddress setting answers a ping.
        ''' </summary>
        Public Function IsInternetConnected() As Boolean
            Try
                Using ping As New Ping()
                    Return ping.Send(Global.LanraNix.TaxSoftware.View.My.Settings.InternetCheckAddress, 3000).Status = IPStatus.Success
                End Using
            Catch ex As Exception
                Return False
            End Try
        End Function
#End Region

#Region "Closing"
        ''' <summary>Remembers the database's folder in the user's settings.</summary>
        Public Sub SaveDataPathLocation()
            Global.LanraNix.TaxSoftware.View.My.Settings.DataPathLocation = Path.GetDirectoryName(Path.GetFullPath(DatabaseFile))
            Global.LanraNix.TaxSoftware.View.My.Settings.Save()
        End Sub

        ''' <summary>Empties the program's Temp folder.</summary>
        Public Sub CleanUpTempFolder()
            Dim folder As New DirectoryInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Temp"))
            If Not folder.Exists Then Return
            For Each file As FileInfo In folder.GetFiles()
                file.Delete()
            Next
            For Each subFolder As DirectoryInfo In folder.GetDirectories()
                subFolder.Delete(True)
            Next
        End Sub
#End Region
    End Class
End Namespace
