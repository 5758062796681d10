Namespace Global.LanraNix.TaxSoftware.ViewModel

    ''' <summary>
    ''' On-screen instructions: while Preparer.hasTutorials is on, each window opens the
    ''' instructions at its own tab.
    ''' </summary>
    Partial Public Class TutorialOnScreenVm
        Inherits BaseVm

        Public Function CheckTutorial() As Boolean
            Dim row As DataRow = GetPreparerRow()
            Return row IsNot Nothing AndAlso IsTrue(row("hasTutorials"))
        End Function

        Public Sub SetTutorial(isOn As Boolean)
            Execute("UPDATE Preparer SET hasTutorials = @on", New System.Data.SQLite.SQLiteParameter("@on", If(isOn, "TRUE", "FALSE")))
        End Sub
    End Class
End Namespace
