''' <summary>
''' Outcome of a prompt group display: modifier number, error, PLU price, upsell PLU, the chosen
''' entry and whether to ignore the PLU.
''' </summary>
Public Class cDisplayPromptGroupsResult
    Public m_iModifierNo As Integer
    Public m_szError As String
    Public m_dPluPrice As Double
    Public m_objUpselPluRec As EposDatabase.cPluRec
    Public m_objSelItem As EposDatabase.cPrompGroupsDetail.cPrompGroupsDetailRec = Nothing
    Public m_bIgnorePLU As Boolean
End Class
