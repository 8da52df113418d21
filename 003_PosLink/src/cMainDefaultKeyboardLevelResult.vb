''' <summary>
''' Returns a default keyboard number and whether to hide the function bar.
''' </summary>
Public Class cMainDefaultKeyboardLevelResult
    Public m_lKeyboardNo As Long
    Public m_bHideFunctionBar As Boolean
End Class
