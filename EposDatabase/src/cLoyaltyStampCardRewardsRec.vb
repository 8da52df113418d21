Public Class cLoyaltyStampCardRewardsRec

    Public m_iStampPos As Integer
    Public m_lAdjustmentNo As Long
    Public m_lOffset As Long

End Class
