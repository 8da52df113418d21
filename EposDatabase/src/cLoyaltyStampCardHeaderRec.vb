''' <summary>A stamp card: its stamps, the spend and dates a reward needs and how stamps are earned.</summary>
Public Class cLoyaltyStampCardHeaderRec

    Public m_lOffset As Long
    Public m_iTotalStamps As Integer
    Public m_dMinSpend As Double
    Public m_dtRewardActiveFrom As Date
    Public m_dtRewardActiveTo As Date
    Public m_iRewardVaildDays As Integer
    ''' <summary>0 a stamp per qualifying item, 1 a stamp per visit (cLoyaltyStampCardHeader.initQualifyMethodCombo).</summary>
    Public m_iQualifyMethod As Integer
    Public m_iMaxRewardsPerQty As Integer
    Public m_iMaxRewardPerVisit As Integer
    ''' <summary>The period the reward limits run for (cLoyaltyStampCardHeader.initMaxRewardsPeriod).</summary>
    Public m_iMaxRewardMethod As Integer
    Public Property Description As String = String.Empty
    ''' <summary>What a stamp is called ("Coffee", "Stamp" ...).</summary>
    Public Property StampDescription As String = String.Empty

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lOffset = objRs.LongValue("Offset")
        Description = objRs.StringValue("Description")
        StampDescription = objRs.StringValue("StampDescription")
        m_iTotalStamps = objRs.IntValue("TotalStamps")
        m_dMinSpend = objRs.DoubleValue("MinSpend")
        m_dtRewardActiveFrom = objRs.DateValue("RewardActiveFrom")
        m_dtRewardActiveTo = objRs.DateValue("RewardActiveTo")
        m_iRewardVaildDays = objRs.IntValue("RewardVaildDays")
        m_iQualifyMethod = objRs.IntValue("QualifyMethod")
        m_iMaxRewardsPerQty = objRs.IntValue("MaxRewardsPerQty")
        m_iMaxRewardPerVisit = objRs.IntValue("MaxRewardPerVisit")
        m_iMaxRewardMethod = objRs.IntValue("MaxRewardMethod")
    End Sub

End Class
