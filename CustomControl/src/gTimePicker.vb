Public Class gTimePicker
    Inherits UserControl
    Public Enum eTimeAMPM
        AM
    End Enum

    Public Property ButtonForeColor As Color
    Public Property Hr24 As Boolean
    Public Property TextAlign As HorizontalAlignment
    Public Property TextBackColor As Color
    Public Property TextFont As Font
    Public Property TextForeColor As Color
    Public Property Time As String
    Public Property TimeAMPM As eTimeAMPM
    Public Property TimeColors As Object
    Public Property TrueHour As Boolean
End Class
