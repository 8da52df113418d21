Public Class cKeyboardDetRec

    Public m_bIgnoreCondiments As Boolean
    Public m_bOverridePrice As Boolean
    Public m_dPrice As Double
    Public m_iModifier As Integer
    Public m_iPriceLevel As Integer
    Public m_iPromptGroup As Integer
    Public m_lPrintGroup As Long
    Public m_szImageFileName As String
    Public m_szItemData As String

End Class
