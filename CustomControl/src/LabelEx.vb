Public Class LabelEx
    Inherits Label
    Public Enum eContentAlignment
        MiddleCenter
        MiddleLeft
        MiddleRight
        TopCenter
        vMid_Right
    End Enum
End Class
