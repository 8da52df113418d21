''' <summary>
''' One requirement of an adjustment (a line of AdjustmentWatches): what the basket (an adjustment
''' group) must hold, and the reward it then gives.
''' </summary>
Public Class cAdjustmentWatchesItem

    Public m_dChargeExtraOver As Double
    Public m_lAdjustMentNo As Long
    Public m_lLineNum As Long
    Public m_Description As String = String.Empty
    Public m_AdjustMentGroupNumber As Long
    Public m_RequireMentMethod As eNumReqMethod
    Public m_RequireMentValue As Double
    Public m_RequireMentMinValue As Double
    Public m_RequireMentMaxValue As Double
    Public m_RewardMethod As eNumRewardMethod
    Public m_RewardValue As Double
    Public m_RewardMinValue As Double
    Public m_RewardMaxValue As Double

    ''' <summary>
    ''' InitFromDatabase casts the stored RewardMethod integer straight to this enum, so the numbers
    ''' map by position: 0 is ePercentageOff and 3 is eFreeItems. cAdjustmentsItem uses the same
    ''' enum for its reward.
    ''' </summary>
    Public Enum eNumRewardMethod
        ePercentageOff
        eValueOff
        eFixedPrice
        eFreeItems
    End Enum

    ''' <summary>
    ''' Reads the recordset's current row. CType keeps any integer in the two method columns, even
    ''' one that no enum member names.
    ''' </summary>
    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lAdjustMentNo = objRs.LongValue("AdjustMentNo")
        m_lLineNum = objRs.LongValue("LineNum")
        m_Description = objRs.StringValue("Description")
        m_AdjustMentGroupNumber = objRs.LongValue("AdjustMentGroupNo")
        m_RequireMentMethod = CType(objRs.IntValue("RequireMentMethod"), eNumReqMethod)
        m_RequireMentValue = objRs.DoubleValue("RequireMentValue")
        m_RequireMentMinValue = objRs.DoubleValue("RequireMentMinValue")
        m_RequireMentMaxValue = objRs.DoubleValue("RequireMentMaxValue")
        m_RewardMethod = CType(objRs.IntValue("RewardMethod"), eNumRewardMethod)
        m_RewardValue = objRs.DoubleValue("RewardValue")
        m_RewardMinValue = objRs.DoubleValue("RewardMinValue")
        m_RewardMaxValue = objRs.DoubleValue("RewardMaxValue")
        m_dChargeExtraOver = objRs.DoubleValue("ChargeExtraOver")
    End Sub

    ''' <summary>
    ''' Both combos start with StartCombo's empty entry and then list the enum's members, so the
    ''' order in the combo follows the member order.
    ''' </summary>
    Public Shared Sub InitRequirementCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(eNumReqMethod))
    End Sub

    Public Shared Sub InitRewardMethodCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(eNumRewardMethod))
    End Sub

    ' "Total Quantity 2" or "Total Quantity 10.00 - 20.00".
    Public ReadOnly Property RequirementText As String
        Get
            ' The value is joined with &, so it uses Double's default text (2, not 2.00). With
            ' TotalQuantity, a value of 10, a min of 5 and a max of 20, the result is the method's
            ' EnumText, then " 10 (5.00 - 20.00)".
            Dim szText As String = EnumText(m_RequireMentMethod) & " " & m_RequireMentValue
            ' The range is added only when either bound is non-zero; both bounds at zero mean no
            ' range.
            If m_RequireMentMinValue <> 0 OrElse m_RequireMentMaxValue <> 0 Then szText &= " (" & m_RequireMentMinValue.ToString("0.00") & " - " & m_RequireMentMaxValue.ToString("0.00") & ")"
            Return szText
        End Get
    End Property

    Public ReadOnly Property RewardMethodText As String
        Get
            ' Unlike RequirementText, the reward's min and max values never appear here.
            Return EnumText(m_RewardMethod) & " " & m_RewardValue
        End Get
    End Property

    ''' <summary>
    ''' RequireMentMethod integers map by position, from 0 = CheapestUnitInBasket to 3 =
    ''' TotalQuantity.
    ''' </summary>
    Public Enum eNumReqMethod
        CheapestUnitInBasket
        NumberOfItemsInBasket
        NumberOfItemsInMenu
        TotalQuantity
    End Enum

End Class
