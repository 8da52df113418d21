Public Class frmListSelection
    Inherits Form
    Public Property AllowKeyboardEntry As Boolean
    Public Property AutoCloseTimeOut As Integer
    Public Property ButtonSelected As Object
    Public Property DecimalPlaces As Integer
    Public Property DisableDoubleClick As Boolean
    Public Property DontSelectFirstItem As Boolean
    Public Property MessagesText As String
    Public Property SalesGroup As Object
    Public Property SalesGroupOnly As Boolean
    Public Property SearchByPluNumber As Object
    Public Property SelectMode As Object
    Public Property ShowHeaders As Boolean
    Public Property ShowOkCancelKeys As Boolean
    Public Property Title As String
    Public Property UnattendedMode As Object
End Class
