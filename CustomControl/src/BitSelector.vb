Public Class BitSelector
    Inherits UserControl
    Public Enum eViewType
        Check
        Spin
    End Enum

    Public Class BitSelectorEventArgs
        Inherits EventArgs
        Public Property Value As Long
    End Class

    Public Class cBox
        Public Enum eCheckState
            eEnabled
            eDisabled
        End Enum
    End Class

    Public Event OnValueChanged(ByVal sender As Object, ByVal e As BitSelectorEventArgs)

    Public Property TitleWidth As Integer
    Public Property Value As Integer
    Public Property ViewType As eViewType
End Class
