' Owned by helper h7 (issue 12); being written.
Public Class BackupRestore
    Inherits System.Windows.Forms.Form
End Class
