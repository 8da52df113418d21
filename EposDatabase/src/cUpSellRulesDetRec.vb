''' <summary>A PLU or sales group a rule applies to or suggests: a row of UpSellRulesDet.</summary>
Public Class cUpSellRulesDetRec

    Public m_lDatabaseID As Long
    Public m_lRuleNo As Long
    Public m_lRuleOffset As Long
    Public m_eRuleCat As eRuleCat
    Public m_eRuleType As eRuleType

    ''' <summary>Apply: a sale of it triggers the rule. Show: it is suggested.</summary>
    Public Enum eRuleCat
        Apply
        Show
    End Enum

    Public Enum eRuleType
        PluRule
        SalesGroupRule
    End Enum

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lDatabaseID = objRs.LongValue("ID")
        m_lRuleNo = objRs.LongValue("RuleNo")
        m_eRuleCat = CType(objRs.IntValue("RuleCat"), eRuleCat)
        m_eRuleType = CType(objRs.IntValue("RuleType"), eRuleType)
        m_lRuleOffset = objRs.LongValue("RuleOffset")
    End Sub

    ''' <summary>The line's key within a rule: what it is, of which kind, and its number.</summary>
    Public Function MakeKey() As String
        Return CInt(m_eRuleCat) & ":" & CInt(m_eRuleType) & ":" & m_lRuleOffset
    End Function

    ''' <summary>Whether the line names a PLU, itself or through its sales group.</summary>
    Public Function Matches(ByVal objPluRec As cPluRec) As Boolean
        If m_eRuleType = eRuleType.PluRule Then Return m_lRuleOffset = objPluRec.m_lPluNo
        Return m_lRuleOffset = objPluRec.m_iSalesGroup
    End Function

End Class
