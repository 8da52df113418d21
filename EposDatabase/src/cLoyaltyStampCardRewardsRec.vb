''' <summary>A reward of a stamp card (Offset): the adjustment given when the card reaches stamp StampPos.</summary>
Public Class cLoyaltyStampCardRewardsRec

    Public m_iStampPos As Integer
    Public m_lAdjustmentNo As Long
    Public m_lOffset As Long

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lOffset = objRs.LongValue("Offset")
        m_iStampPos = objRs.IntValue("StampPos")
        m_lAdjustmentNo = objRs.LongValue("Adjustment")
    End Sub

    ''' <summary>The adjustment's description ("" when there is none).</summary>
    Public Function GetItemDesc() As String
        Dim objAdjustment As cAdjustmentsItem = New cAdjustments().FindCache(m_lAdjustmentNo)
        If objAdjustment Is Nothing Then Return String.Empty
        Return objAdjustment.Description
    End Function

End Class
