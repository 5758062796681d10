' Owned by helper h8 (issue 8); being written.
Public Class DataList
    Inherits System.Windows.Forms.Form
End Class
