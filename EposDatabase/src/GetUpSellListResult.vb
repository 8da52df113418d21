''' <summary>
''' The up-sell rule matched for a PLU: the rule, its description, the PLUs it suggests
''' (cPluRec) and how the rear display shows them.
''' </summary>
Public Class GetUpSellListResult
    Public m_lRuleNo As Long
    Public m_lRulesFound As Long
    Public m_szRuleDesc As String
    Public m_arrPlus As ArrayList
    Public m_iTitleFontSize As Integer
    Public m_iItemFontSize As Integer
    Public m_iMaxToShow As Integer
    Public m_iSecondsToShow As Integer
End Class
