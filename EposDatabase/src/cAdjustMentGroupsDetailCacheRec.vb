''' <summary>The lines of one adjustment group, as cAdjustMentGroupsDetail caches them.</summary>
Public Class cAdjustMentGroupsDetailCacheRec

    Public Class cBasketStatus

        ''' <summary>The kind of line that holds the item (eNone when none does).</summary>
        Public m_eInGroup As cAdjustMentGroupsDetailRec.enumLinkType
        Public m_bExclude As Boolean

    End Class

    Public m_arrLines As New List(Of cAdjustMentGroupsDetailRec)

    ''' <summary>
    ''' The line that takes in the item: a PLU line before a sales group line before a major group line,
    ''' each only with modifier 0 or the item's.
    ''' </summary>
    Public Function BelongsToBasket(ByVal lPluNo As Long, ByVal lSalesGroup As Long, ByVal lMajorGroup As Long, ByVal iModifierNo As Integer) As cBasketStatus
        Dim objStatus As New cBasketStatus
        For Each eType As cAdjustMentGroupsDetailRec.enumLinkType In New cAdjustMentGroupsDetailRec.enumLinkType() {cAdjustMentGroupsDetailRec.enumLinkType.Plu, cAdjustMentGroupsDetailRec.enumLinkType.SalesGroup, cAdjustMentGroupsDetailRec.enumLinkType.MajorGroup}
            Dim lOffset As Long = If(eType = cAdjustMentGroupsDetailRec.enumLinkType.Plu, lPluNo, If(eType = cAdjustMentGroupsDetailRec.enumLinkType.SalesGroup, lSalesGroup, lMajorGroup))
            For Each objLine As cAdjustMentGroupsDetailRec In m_arrLines
                If objLine.m_eLinkType = eType AndAlso objLine.m_lLinkOffset = lOffset AndAlso (objLine.m_iModifierNo = 0 OrElse objLine.m_iModifierNo = iModifierNo) Then
                    objStatus.m_eInGroup = eType
                    objStatus.m_bExclude = objLine.m_bIsExclusion
                    Return objStatus
                End If
            Next
        Next
        Return objStatus
    End Function

End Class
