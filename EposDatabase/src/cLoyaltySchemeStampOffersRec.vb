''' <summary>A stamp card (LoyaltyStampOffset, a stamp card header's Offset) that a loyalty scheme offers.</summary>
Public Class cLoyaltySchemeStampOffersRec

    Public m_lLoyaltyStampOffset As Long
    Public m_lSchemeNo As Long

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lSchemeNo = objRs.LongValue("SchemeNo")
        m_lLoyaltyStampOffset = objRs.LongValue("LoyaltyStampOffset")
    End Sub

    ''' <summary>The stamp card's description ("" when there is no such card).</summary>
    Public ReadOnly Property StampDescription() As String
        Get
            Dim objCard As cLoyaltyStampCardHeaderRec = New cLoyaltyStampCardHeader().FindCache(m_lLoyaltyStampOffset)
            If objCard Is Nothing Then Return String.Empty
            Return objCard.Description
        End Get
    End Property

End Class
