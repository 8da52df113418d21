''' <summary>
''' Holds only the eNumButtons enumeration, whose single value is eTwoButton.
''' </summary>
Public Class MethodToInvoke
    Public Enum eNumButtons
        eTwoButton
    End Enum
End Class
