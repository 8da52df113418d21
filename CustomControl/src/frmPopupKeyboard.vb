Public Class frmPopupKeyboard
    Inherits Form
    Public Property MessagesText As String
    Public Property Title As String
End Class
