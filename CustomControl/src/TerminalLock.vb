Public Class TerminalLock
    Inherits UserControl
    Public Property BackImageFile As String
    Public Property DecimalPlaces As Integer
    Public Property MainKeyboardVisible As Object
    Public Property MaxLength As Long
    Public Property Password As Boolean
    Public Property PromptFontSize As Integer
    Public Property TerminalLocked As Boolean
    Public Property Title As String
    Public Property Value As String
End Class
