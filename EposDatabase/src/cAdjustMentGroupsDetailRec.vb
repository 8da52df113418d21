''' <summary>
''' One adjustment group line, filled from a cRecordset's current row; cAdjustMentGroupsDetail
''' caches these per group for BelongsToBasket to scan.
''' </summary>
Public Class cAdjustMentGroupsDetailRec

    Public Enum enumLinkType
        eNone
        eLinkMajor
        eLinkPlu
        eLinkSales
        ''' <summary>
        ''' Aliases of the eLink values, so either name compares equal.
        ''' </summary>
        MajorGroup = eLinkMajor
        Plu = eLinkPlu
        SalesGroup = eLinkSales
    End Enum

    Public m_lAdjustMentNo As Long
    Public m_eLinkType As enumLinkType
    Public m_lLinkOffset As Long
    ''' <summary>
    ''' 0 matches any modifier.
    ''' </summary>
    Public m_iModifierNo As Integer
    Public m_bIsExclusion As Boolean

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lAdjustMentNo = objRs.LongValue("AdjustMentNo")
        m_eLinkType = CType(objRs.IntValue("LinkType"), enumLinkType)
        m_lLinkOffset = objRs.LongValue("LinkOffset")
        m_iModifierNo = objRs.IntValue("ModifierNo")
        m_bIsExclusion = objRs.BoolValue("IsExclusion")
    End Sub

End Class
