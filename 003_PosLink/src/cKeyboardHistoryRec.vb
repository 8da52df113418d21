''' <summary>
''' Holds a keyboard level and page number as one history entry.
''' </summary>
Public Class cKeyboardHistoryRec
    Public m_lLevel As Long
    Public m_iPage As Integer
End Class
