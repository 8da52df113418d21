' Describes one keyboard button: its grid row and column, label, action and action id, and
' background and text colours.
Namespace Classes.OrderGenie
Public Class KeyboardItemRec
    Public Property action As String
    Public Property row As Integer
    Public Property column As Integer
    Public Property text As String
    Public Property actionId As Long
    Public Property colourHex As String
    Public Property textColourHex As String
End Class
End Namespace
