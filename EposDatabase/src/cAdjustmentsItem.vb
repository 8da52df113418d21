''' <summary>
''' One adjustment (a discount or service charge) as the Adjustments table holds it: how it is
''' applied, its reward, its limits (covers, subtotal, dates, track kind) and its flags.
''' </summary>
Public Class cAdjustmentsItem
    Inherits cAdjustment

    ''' <summary>
    ''' These three booleans are derived once in InitFromDatabase from PrintFlag and Flags1.
    ''' Changing m_lFlags1 afterwards does not update m_bServiceCharge, whereas the flag properties
    ''' below read m_lFlags1 each time.
    ''' </summary>
    Public m_bPrintBold As Boolean
    Public m_bPrintDBLHeight As Boolean
    Public m_bServiceCharge As Boolean
    Public m_lAdjustMentNo As Long
    Public m_lPriority As Long
    Public m_lReasonCode As Long
    Public m_lRoomChargeCode As Long
    ''' <summary>
    ''' Stored AutoApplyMethod integers map by position onto eAutoApplyMethod, with 0 =
    ''' DontApplyClickOnAdjKeyOnly.
    ''' </summary>
    Public m_ApplyMethod As eAutoApplyMethod
    Public m_eDiscountUsing As eDiscountUsingType
    Public m_eRewardMethod As cAdjustmentWatchesItem.eNumRewardMethod
    Public m_dRewardValue As Double
    Public m_dRewardMinValue As Double
    Public m_dRewardMaxValue As Double
    Public m_dMinSubTotal As Double
    Public m_dMaxSubTotal As Double
    Public m_lMinCovers As Long
    Public m_lMaxCovers As Long
    Public m_iMaxAdjustmentQty As Integer
    Public m_lLinkedAdjustment As Long
    Public m_lLoyaltyScheme As Long
    Public m_eApplysToTrack As cTransaction.eTrackType
    ''' <summary>
    ''' Kept as an Integer. The round-method combo in cAdjustments fills from
    ''' cTaxRatesRec.eRoundMethod.
    ''' </summary>
    Public m_eRoundMethod As Integer
    Public m_bUseDates As Boolean
    ''' <summary>
    ''' Start and end dates are only consulted by InDate, and only when m_bUseDates is set.
    ''' </summary>
    Public m_dtStartDate As Date
    Public m_dtEndDate As Date
    Public m_lFlags1 As Long
    Public m_lFlags3 As Long
    Public Property Disabled As Boolean
    Public Property ValidationCode As String = String.Empty
    ''' <summary>
    ''' Private, so callers read the name through Description and change it through SetDescription.
    ''' </summary>
    Private m_szDescription As String = String.Empty
    Private m_szReceiptDescription As String = String.Empty

    ''' <summary>
    ''' The bit values line up with the FLAGS1 texts in cAdjustments.InitFlagDescriptions. Each flag
    ''' property below tests one of these bits against m_lFlags1.
    ''' </summary>
    <Flags> Public Enum eFlags1
        eServiceCharge = 1
        ePromptForReason = 2
        eReasonCodeCompulsory = 4
        eIgnoreInTaxCalculations = 8
        eDontRemoveSubTotalAdjustmentsInPayment = 16
    End Enum

    <Flags> Public Enum ePrintFlags
        eBold = 1
        eDoubleHeight = 2
    End Enum

    ''' <summary>
    ''' Reads the current row. The flag booleans are set last from the raw values; for example,
    ''' Flags1 = 9 (1 + 8) gives m_bServiceCharge and IgnoreInTaxCalculations True, and
    ''' PromptForReason False.
    ''' </summary>
    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lAdjustMentNo = objRs.LongValue("AdjustMentNo")
        m_szDescription = objRs.StringValue("Description")
        m_szReceiptDescription = objRs.StringValue("ReceiptDescription")
        Disabled = objRs.BoolValue("Disabled")
        ValidationCode = objRs.StringValue("ValidationCode")
        m_ApplyMethod = CType(objRs.IntValue("AutoApplyMethod"), eAutoApplyMethod)
        m_eDiscountUsing = CType(objRs.IntValue("DiscountUsing"), eDiscountUsingType)
        m_eRewardMethod = CType(objRs.IntValue("RewardMethod"), cAdjustmentWatchesItem.eNumRewardMethod)
        m_dRewardValue = objRs.DoubleValue("RewardValue")
        m_dRewardMinValue = objRs.DoubleValue("RewardMinValue")
        m_dRewardMaxValue = objRs.DoubleValue("RewardMaxValue")
        m_dMinSubTotal = objRs.DoubleValue("MinSubTotal")
        m_dMaxSubTotal = objRs.DoubleValue("MaxSubTotal")
        m_lMinCovers = objRs.LongValue("MinCovers")
        m_lMaxCovers = objRs.LongValue("MaxCovers")
        m_iMaxAdjustmentQty = objRs.IntValue("MaxAdjustmentQty")
        m_lPriority = objRs.LongValue("Priority")
        m_lLinkedAdjustment = objRs.LongValue("LinkedAdjustment")
        m_lLoyaltyScheme = objRs.LongValue("LoyaltyScheme")
        m_eApplysToTrack = CType(objRs.IntValue("ApplysToTrack"), cTransaction.eTrackType)
        m_eRoundMethod = objRs.IntValue("RoundMethod")
        m_lReasonCode = objRs.LongValue("ReasonCode")
        m_lRoomChargeCode = objRs.LongValue("RoomChargeCode")
        m_bUseDates = objRs.BoolValue("UseDates")
        m_dtStartDate = objRs.DateValue("StartDate")
        m_dtEndDate = objRs.DateValue("EndDate")
        m_lFlags1 = objRs.LongValue("Flags1")
        m_lFlags3 = objRs.LongValue("Flags3")
        ' PrintFlag itself is not kept, so only its two bits survive. A value of 3 sets both
        ' m_bPrintBold and m_bPrintDBLHeight.
        Dim lPrintFlag As Long = objRs.LongValue("PrintFlag")
        m_bServiceCharge = (m_lFlags1 And eFlags1.eServiceCharge) <> 0
        m_bPrintBold = (lPrintFlag And ePrintFlags.eBold) <> 0
        m_bPrintDBLHeight = (lPrintFlag And ePrintFlags.eDoubleHeight) <> 0
    End Sub

    ' The adjustment's name; on a receipt its receipt description when it has one.
    Public ReadOnly Property Description(Optional ByVal bForReceipt As Boolean = False) As String
        Get
            ' The receipt text is used only when it is asked for and is non-empty. With
            ' bForReceipt True and an empty ReceiptDescription, the plain name is returned.
            Return If(bForReceipt AndAlso m_szReceiptDescription.Length > 0, m_szReceiptDescription, m_szDescription)
        End Get
    End Property

    ''' <summary>
    ''' Also empties the receipt description, so receipts fall back to the new name.
    ''' </summary>
    Public Sub SetDescription(ByVal szDescription As String)
        m_szDescription = szDescription
        m_szReceiptDescription = String.Empty
    End Sub

    Public ReadOnly Property PromptForReason As Boolean
        Get
            Return (m_lFlags1 And eFlags1.ePromptForReason) <> 0
        End Get
    End Property

    Public ReadOnly Property ReasonCodeCompulsory As Boolean
        Get
            Return (m_lFlags1 And eFlags1.eReasonCodeCompulsory) <> 0
        End Get
    End Property

    Public ReadOnly Property IgnoreInTaxCalculations As Boolean
        Get
            Return (m_lFlags1 And eFlags1.eIgnoreInTaxCalculations) <> 0
        End Get
    End Property

    Public ReadOnly Property DontRemoveSubTotalAdjustmentsInPayment As Boolean
        Get
            Return (m_lFlags1 And eFlags1.eDontRemoveSubTotalAdjustmentsInPayment) <> 0
        End Get
    End Property

    ' Whether its dates (when it uses them) hold the day.
    Public Function InDate(ByVal dtDay As Date) As Boolean
        ' Only the date parts are compared and both ends are inclusive, so when start and end fall
        ' on the same day, any time on that day passes. With m_bUseDates off, every day passes
        ' whatever dates are stored.
        Return Not m_bUseDates OrElse (dtDay.Date >= m_dtStartDate.Date AndAlso dtDay.Date <= m_dtEndDate.Date)
    End Function

    Public Enum eAutoApplyMethod
        DontApplyClickOnAdjKeyOnly
        HideReverseOnScreen
        Manual_ClickOnAdjKeyOnly
    End Enum

    ''' <summary>
    ''' Stored DiscountUsing integers map by position, with 0 = DISCOUNTUSING_ADJUSTMENT and 2 =
    ''' Quantity.
    ''' </summary>
    Public Enum eDiscountUsingType
        DISCOUNTUSING_ADJUSTMENT
        DISCOUNTUSING_REQUIREMENT
        Quantity
    End Enum

End Class
