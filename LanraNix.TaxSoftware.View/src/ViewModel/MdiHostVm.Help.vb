Imports System.Data.SQLite
Imports System.IO
Imports LanraNix.TaxSoftware.Enums

Namespace Global.LanraNix.TaxSoftware.ViewModel

    ''' <summary>
    ''' The Help menu's files, which ship in the program's Help folder, and the filing deadlines.
    ''' Helpfile and QuickHelp are relative to the program's folder (MdiHost joins them to it);
    ''' the pages that MdiHost starts directly are full paths.
    ''' </summary>
    Partial Public Class MdiHostVm

        Public Shared ReadOnly Property HelpFolder As String
            Get
                Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Help")
            End Get
        End Property

        Public ReadOnly Property Helpfile As String = Path.Combine("Help", "LaserLinkUserGuide.html")
        Public ReadOnly Property HelpfileTR As String = Path.Combine("Help", "TaxRightUserGuide.html")
        Public ReadOnly Property HelpFileAca As String = Path.Combine("Help", "AcaUserGuide.html")
        Public ReadOnly Property QuickHelp As String = Path.Combine("Help", "QuickHelp.html")

        Public ReadOnly Property VideoFile As String
            Get
                Return Path.Combine(HelpFolder, "HowToVideo.html")
            End Get
        End Property

        Public ReadOnly Property VideoFileAca As String
            Get
                Return Path.Combine(HelpFolder, "HowToVideoAca.html")
            End Get
        End Property

        Public ReadOnly Property ExtensionRequest As String
            Get
                Return Path.Combine(HelpFolder, "ExtensionRequest.html")
            End Get
        End Property

        ''' <summary>
        ''' The filing deadlines of the edition. FilingDeadlines.SoftwareVersion lists the editions
        ''' a row belongs to, one digit each: 1 LaserLink, 2 TaxRight, 3 ACA.
        ''' </summary>
        Public Function GetFilingDeadlines() As DataTable
            GetApplicationSettings()
            Dim code As String
            Select Case SoftwareVersion
                Case ApplicationPermissionEnum.ACA
                    code = "3"
                Case ApplicationPermissionEnum.TaxRight
                    code = "2"
                Case Else
                    code = "1"
            End Select
            Return GetTable("Select FormType, RecipientCopy, PaperFiling, ElectronicFiling from FilingDeadlines " &
                            "where instr(SoftwareVersion, @code) > 0 order by Id;", New SQLiteParameter("@code", code))
        End Function
    End Class
End Namespace
