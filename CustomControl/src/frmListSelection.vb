Public Class frmListSelection
    Inherits Form
    Public Property ShowHeaders As Boolean
    Public Property Title As String
End Class
