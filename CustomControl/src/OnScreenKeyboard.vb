Public Class OnScreenKeyboard
    Inherits UserControl
    Public Enum KeyTypes
        Normal
    End Enum

    Public Enum eKeyTypes
        eESC
        eSelectAll
        ETBackSpace
        eUserDefined1
        eUserKey2
    End Enum

    Public Class OnButtonEventArgs
        Inherits EventArgs
        Public Property ButtonKey As sKeyDef
    End Class

    Public Class sKeyDef
        Public m_eKeyType As eKeyTypes
        Public m_szKeyText As String = String.Empty

        ''' <summary>True for the keys the screen defines itself (the user keys), not letters or editing keys.</summary>
        Public ReadOnly Property IsUserKey As Boolean
            Get
                Return m_eKeyType.ToString().StartsWith("eUser", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property
    End Class

    Public Event AfterOnButton(ByVal sender As Object, ByVal e As OnButtonEventArgs)
    Public Event OnButton(ByVal sender As Object, ByVal e As OnButtonEventArgs)
    Public Event OnButtonEnter(ByVal sender As Object, ByVal e As OnButtonEventArgs)

    Public Property ArrowKeys As Boolean
    Public Property BeepDisabled As Boolean
    Public Property ButtonColour As Color
    Public Property ButtonTheme As fsButton.Themes
    Public Property CapsLock As Boolean
    Public Property DontShiftNumbers As Boolean
    Public Property FocusControl As Object
    Public Property FocusHandle As Object
    Public Property KeyPadding As Integer
    Public Property MainWindowHandle As Long
    Public Property MaxChars As Long
    Public Property MultiLine As Boolean
    Public Property ShowCaps As Boolean
    Public Property SuspendPaint As Boolean
    Public Property UserKey1 As String
    Public Property UserKey2 As String
End Class
