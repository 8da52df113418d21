Partial Public Class frmBase

    ''' <summary>
    ''' Whether the till is showing its wait cursor.
    ''' </summary>
    Public Enum eCursorState
        eNormal
        eWait
    End Enum

End Class
