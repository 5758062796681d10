' Owned by helper h8 (issue 8); being written.
Public Class CorrectionFormNotice
    Inherits System.Windows.Forms.Form
End Class
