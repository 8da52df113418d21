''' <summary>
''' Holds one payment media read from one database row, with the helpers that round an amount for
''' that media. InitFromDatabase copies the current row's columns into the public fields and
''' properties. It also unpacks ten yes/no options from the Flags2 number. HandleRounding applies
''' the media's own rounding step, and TenderAmountExact returns its result as a Double. The
''' TenderAmountNext10 to TenderAmountNext1000 functions each round up away from zero to a fixed
''' step through the private TenderAmountNext. ExchangeSendString builds a line from the
''' exchange-rate fields.
''' </summary>
Public Class cMediaRec

    Public m_bAllowZeroBalanceSale As Boolean
    Public m_bDontShowInCashDec As Boolean
    Public m_bEnforceAmountTendered As Boolean
    Public m_bEnforceCashDec As Boolean
    Public m_bInhibitOverTender As Boolean
    Public m_bInhibitPartialTender As Boolean
    Public m_bNoChangeGiven As Boolean
    Public m_bPrintOnBill As Boolean
    ''' <summary>
    ''' InitFromDatabase does not read this field, so it stays False unless a caller sets it.
    ''' </summary>
    Public m_bZeroBalanceOnly As Boolean
    Public m_dDrawerLiftValue As Double
    Public m_dExchRate As Double
    Public m_dtExchUpdateDate As Date
    ''' <summary>
    ''' InitFromDatabase does not load this field either, so it keeps the default Date value until
    ''' assigned.
    ''' </summary>
    Public m_dtLastCashLiftWaring As Date
    Public m_lMediaNo As Long
    Public m_lCIDTotal As Long
    Public m_lChangeMediaNo As Long
    Public m_lPromptGroup As Long
    Public m_lReceiptCopies As Long
    Public m_lLiveStoreMediaMapping As Long
    Public m_bAutoReceiptPrint As Boolean
    Public m_bPrintExtraWithSigStrip As Boolean
    ''' <summary>
    ''' Read from the OpensDrawerNo column and cast straight to DrawerFlags.
    ''' </summary>
    Public m_eOpensDrawer As FunctionFlags.cBaseFunctionFlags.DrawerFlags
    Public m_eOverTenderingType As cMedia.eOverTenderingType
    Public Property Description As String = String.Empty
    Public Property MediaType As eNumMediaTypes
    Public Property MediaRounding As eNumMediaRounding
    Public Property RefundUsage As enumRefundUsage
    Public Property CurrencySymbol As String = String.Empty
    Public Property OtherCurrency As Boolean
    Public Property OtherCurrencyType As String = String.Empty
    Public Property PrePayMedia As Boolean
    Public Property RoomChargeCode As Long
    ''' <summary>The track type the media asks to confirm (-1 any).</summary>
    Public Property PromptForConfirmTrackType As Integer
    Public Property MandatoryAdjustment As Long
    Public Property MinTenderValue As Decimal
    Public Property MaxTenderValue As Decimal
    Public Property MediaQtyFactor As Decimal
    ' The options of Flags2, bit 1 first (named by cMedia.InitFlagDescriptions).
    Public Property AutoPopulateCashDeclaration As Boolean
    Public Property DontShowInCashLift As Boolean
    Public Property ThirdPartyPayment As Boolean
    Public Property WebOrderMedia As Boolean
    Public Property NoMoveOnSplitBill As Boolean
    Public Property RemoveAllAdjustments As Boolean
    Public Property NotAllowedWithDepositReceived As Boolean
    Public Property NotAllowedWithLedgerSettlements As Boolean
    Public Property ProhibitCashDrawer As Boolean
    Public Property NoEftDeviceSelection As Boolean

    ''' <summary>Whether a media may be used in refund mode.</summary>
    Public Enum enumRefundUsage
        eNone
        AllowedOnlyInRefundMode
        NotAllowedInRefundMode
    End Enum

    ''' <summary>
    ''' Reads the row the recordset is positioned on, so the caller must move to it first. Several
    ''' column names differ from the member they fill: RefundType, InhibitOverTendering,
    ''' PrintOnBills, PromptTrackType and QtyFactor. Renaming a column means changing its string
    ''' here.
    ''' </summary>
    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lMediaNo = objRs.LongValue("MediaNo")
        Description = objRs.StringValue("Description")
        MediaType = CType(objRs.IntValue("MediaType"), eNumMediaTypes)
        MediaRounding = CType(objRs.IntValue("MediaRounding"), eNumMediaRounding)
        ' CType to an enum does not check the value, so a stored number outside 0 to 2 is kept as
        ' an undefined RefundUsage and raises no error.
        RefundUsage = CType(objRs.IntValue("RefundType"), enumRefundUsage)
        m_lPromptGroup = objRs.LongValue("PromptGroup")
        m_eOpensDrawer = CType(objRs.IntValue("OpensDrawerNo"), FunctionFlags.cBaseFunctionFlags.DrawerFlags)
        m_bEnforceAmountTendered = objRs.BoolValue("EnforceAmountTendered")
        m_bEnforceCashDec = objRs.BoolValue("EnforceCashDec")
        m_bInhibitPartialTender = objRs.BoolValue("InhibitPartialTender")
        m_bInhibitOverTender = objRs.BoolValue("InhibitOverTendering")
        m_lCIDTotal = objRs.LongValue("CIDTotal")
        m_bPrintExtraWithSigStrip = objRs.BoolValue("PrintExtraWithSigStrip")
        PrePayMedia = objRs.BoolValue("PrePayMedia")
        RoomChargeCode = objRs.LongValue("RoomChargeCode")
        PromptForConfirmTrackType = objRs.IntValue("PromptTrackType")
        m_eOverTenderingType = CType(objRs.IntValue("OverTenderingType"), cMedia.eOverTenderingType)
        MandatoryAdjustment = objRs.LongValue("MandatoryAdjustment")
        m_bAutoReceiptPrint = objRs.BoolValue("AutoReceiptPrint")
        OtherCurrency = objRs.BoolValue("OtherCurrency")
        m_dExchRate = objRs.DoubleValue("ExchRate")
        CurrencySymbol = objRs.StringValue("CurrencySymbol")
        OtherCurrencyType = objRs.StringValue("OtherCurrencyType")
        m_dtExchUpdateDate = objRs.DateValue("ExchUpdateDate")
        m_lChangeMediaNo = objRs.LongValue("ChangeMediaNo")
        m_bPrintOnBill = objRs.BoolValue("PrintOnBills")
        m_bDontShowInCashDec = objRs.BoolValue("DontShowInCashDec")
        m_bNoChangeGiven = objRs.BoolValue("NoChangeGiven")
        m_bAllowZeroBalanceSale = objRs.BoolValue("AllowZeroBalanceSale")
        m_dDrawerLiftValue = objRs.DoubleValue("DrawerLiftValue")
        m_lReceiptCopies = objRs.LongValue("ReceiptCopies")
        ' These columns come back as Double and go through CDec. A NaN value, or one beyond
        ' Decimal's range, raises an OverflowException and stops the load part way through.
        MinTenderValue = CDec(objRs.DoubleValue("MinTenderValue"))
        MaxTenderValue = CDec(objRs.DoubleValue("MaxTenderValue"))
        MediaQtyFactor = CDec(objRs.DoubleValue("QtyFactor"))
        m_lLiveStoreMediaMapping = objRs.LongValue("LiveStoreMediaMapping")
        ' Each option is one bit of this number, numbered 1 to 10 as BitSet counts them. Moving a
        ' property to another bit number changes how stored rows are read.
        Dim lFlags As Long = objRs.LongValue("Flags2")
        AutoPopulateCashDeclaration = BitSet(lFlags, 1)
        DontShowInCashLift = BitSet(lFlags, 2)
        ThirdPartyPayment = BitSet(lFlags, 3)
        WebOrderMedia = BitSet(lFlags, 4)
        NoMoveOnSplitBill = BitSet(lFlags, 5)
        RemoveAllAdjustments = BitSet(lFlags, 6)
        NotAllowedWithDepositReceived = BitSet(lFlags, 7)
        NotAllowedWithLedgerSettlements = BitSet(lFlags, 8)
        ProhibitCashDrawer = BitSet(lFlags, 9)
        NoEftDeviceSelection = BitSet(lFlags, 10)
    End Sub

    ''' <summary>
    ''' MemberwiseClone gives a shallow copy. Every field here is a value type, an enum, a Date or
    ''' an immutable String, so changing the copy leaves the original untouched.
    ''' </summary>
    Public Function Clone() As cMediaRec
        Return CType(MemberwiseClone(), cMediaRec)
    End Function

    ''' <summary>dPayment rounded up (away from zero) to the next multiple of dStep; a multiple stays as it is.</summary>
    Private Function TenderAmountNext(ByVal dPayment As Double, ByVal dStep As Decimal) As Double
        ' Works in Decimal because Double division can overshoot a whole step. In Double, 1.1 /
        ' 0.1 gives 11.000000000000002, and Ceiling would turn 1.10 into 1.20. In Decimal it gives
        ' exactly 11, so 1.10 stays. Stepping on the absolute value makes negatives round away
        ' from zero. A dStep of zero would raise a DivideByZeroException, but every caller passes
        ' a fixed positive step.
        Dim dValue As Decimal = CDec(dPayment)
        Dim dUp As Decimal = Math.Ceiling(Math.Abs(dValue) / dStep) * dStep
        ' Puts the sign back after rounding the size. For example, -12.34 with step 5 gives 12.34
        ' / 5 = 2.468, ceiling 3, so 15 becomes -15 rather than -10.
        Return CDbl(If(dValue < 0, -dUp, dUp))
    End Function

    ''' <summary>The exact amount to pay in this media, rounded as its MediaRounding says; dRemainder gets what the rounding added.</summary>
    Public Function TenderAmountExact(ByVal dPayment As Double, ByRef dRemainder As Double, ByVal bNegative As Boolean) As Double
        ' Converts to Decimal and back so the result and the remainder follow HandleRounding's
        ' Decimal arithmetic.
        Return CDbl(HandleRounding(CDec(dPayment), dRemainder, bNegative))
    End Function

    ''' <summary>The amount to pay rounded up to the next 10 (in hundredths of the currency: 0.10).</summary>
    Public Function TenderAmountNext10(ByVal dPayment As Double, ByVal bNegative As Boolean) As Double
        ' Example: 3.41 / 0.1 = 34.1, ceiling 35, so 3.50. An exact 3.40 gives 34 and stays 3.40.
        Return TenderAmountNext(dPayment, 0.1D)
    End Function

    ''' <summary>The amount to pay rounded up to the next 100 hundredths (1.00).</summary>
    Public Function TenderAmountNext100(ByVal dPayment As Double, ByVal bNegative As Boolean) As Double
        ' Example: 12.01 becomes 13.00, and 12.00 stays 12.00.
        Return TenderAmountNext(dPayment, 1D)
    End Function

    ''' <summary>The amount to pay rounded up to the next 500 hundredths (5.00).</summary>
    Public Function TenderAmountNext500(ByVal dPayment As Double, ByVal bNegative As Boolean) As Double
        ' Example: 12.34 / 5 = 2.468, ceiling 3, so 15.00. An amount of 15.00 stays 15.00.
        Return TenderAmountNext(dPayment, 5D)
    End Function

    ''' <summary>The amount to pay rounded up to the next 1000 hundredths (10.00).</summary>
    Public Function TenderAmountNext1000(ByVal dPayment As Double, ByVal bNegative As Boolean) As Double
        ' Example: 0.01 becomes 10.00, and 0.00 stays 0.00 because the ceiling of 0 is 0.
        Return TenderAmountNext(dPayment, 10D)
    End Function

    ''' <summary>A media type in words.</summary>
    Public Shared Function TypeString(ByVal eType As eNumMediaTypes) As String
        Return EnumText(eType)
    End Function

    ''' <summary>
    ''' A value tendered in this media rounded as its MediaRounding says (to the nearest 0.05 or 0.10, halves
    ''' away from zero, a negative sale's value alike); dRoundingAmount gets what the rounding added.
    ''' </summary>
    Public Function HandleRounding(ByVal dValue As Decimal, Optional ByRef dRoundingAmount As Double = 0, Optional ByVal bNegative As Boolean = False) As Decimal
        ' The step is 0 for eNoRounding and for any other value. Then the value comes back
        ' unchanged and dRoundingAmount is 0.
        Dim dStep As Decimal = If(MediaRounding = eNumMediaRounding.eRoundNearest5, 0.05D, If(MediaRounding = eNumMediaRounding.eRoundNearest10, 0.1D, 0D))
        Dim dRounded As Decimal = dValue
        ' Example with eRoundNearest5: 12.37 / 0.05 = 247.4, rounded to 247, gives 12.35. A
        ' midpoint 12.375 gives 247.5, which rounds to 248, so 12.40. The value -12.375 likewise
        ' gives -12.40.
        If dStep > 0 Then dRounded = Math.Round(dValue / dStep, MidpointRounding.AwayFromZero) * dStep
        ' Rounded minus original, so it is negative when the value was rounded down, for example
        ' -0.02 for 12.37 going to 12.35.
        dRoundingAmount = CDbl(dRounded - dValue)
        Return dRounded
    End Function

    ''' <summary>The media's exchange rate as a command line for the other tills: media, currency, base currency, rate, date (Chr(31) after each).</summary>
    Public Function ExchangeSendString(ByVal szBaseCurrency As String) As String
        ' The rate and date use the invariant culture, so the rate always has a "." decimal point
        ' and the date a fixed pattern, whatever the till's regional settings. The last field is
        ' also followed by a Chr(31).
        Return m_lMediaNo & Chr(31) & OtherCurrencyType & Chr(31) & szBaseCurrency & Chr(31) & m_dExchRate.ToString(Globalization.CultureInfo.InvariantCulture) & Chr(31) &
            m_dtExchUpdateDate.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & Chr(31)
    End Function

    ''' <summary>
    ''' Stored as the integers 0, 1 and 2 in the MediaRounding column, so the order of members must
    ''' not change.
    ''' </summary>
    Public Enum eNumMediaRounding
        eNoRounding
        eRoundNearest5
        eRoundNearest10
    End Enum

    ''' <summary>
    ''' Members are stored by number in the MediaType column. Each member without "=" takes the
    ''' previous value plus one. So inserting or removing one shifts every later implicit value up
    ''' to the next explicit number, and changes what stored rows mean.
    ''' </summary>
    Public Enum eNumMediaTypes
        eNone
        account_credit
        AlcoholAge
        APIMedia
        APIOrderMedia
        AtreemoLoyaltyMedia
        AtreemoLoyaltyPoints
        BacsServe
        BacsWebPay
        BateBuck
        BirdiCardPayment
        Blit2Voucher
        Card
        Card1
        Cash
        CateringVoucherMedia
        CBS_Points
        ChangePoints
        ChargeToRoom
        Cheque
        ComoLoyaltyMedia
        ComoLoyaltyMedia_Type2
        CustomerTypeCredit
        DepositMedia
        didixGiftCardMedia
        Discount
        e5LoyaltyPoints
        E_Voucher
        eAccount
        eAccountSale
        EagleEyeMedia
        eAirMiles
        eAndroidPay
        eApplePay
        eApplePaySanta
        eAtreemoLoyalty
        eAutologPlatinum
        eBlackhawk
        eBonusEarned
        ''' <summary>
        ''' An alias shares Card's value, 12. The member after it would have continued from 12,
        ''' which is why eCardAccount gives its number explicitly.
        ''' </summary>
        eCard = Card
        ''' <summary>
        ''' Explicit numbers restart the count here: eCardGivex is 41 and eCardMedia is 42.
        ''' </summary>
        eCardAccount = 40
        eCardGivex
        eCardMedia
        eCash = Cash
        ''' <summary>
        ''' After the alias eCash = Cash, numbering resumes at 44, so eCashMedia is 45.
        ''' </summary>
        eCashlessAuthCode = 44
        eCashMedia
        eCateringCard
        eCheckPepper
        eCheque = Cheque
        eClosingWallet = 49
        eCollection
        eComo = ComoLoyaltyMedia
        eComoCoupon = 52
        eComoRedemption
        eCoupon
        eCredit
        eCreditCard
        eCreditNote
        eDebitCreditCard
        eDeposit = DepositMedia
        eDirectPayment = 60
        eEagleEye
        eEFT
        eEFTPOS
        eElZahlen
        eEmpCardId
        eEmployeeCash
        eEmployeeLoyalty
        eEpay
        eEposOrderVoucherItem
        eEpsonCostaRewards
        eESD
        eExact
        eFastPass
        eFaultsModern
        eFoReList
        eft_pos
        EFTMedia
        eFuelCard
        eGaltatiaClubcard
        eGammaGiftCard
        eGems
        eGenieMediaCard
        eGifCertificateHouse
        eGifCertificates
        eGiftCard
        eGiftCard1
        eGiftMediaCard
        eGiftMediaCard2
        eGiftVoucher
        eGiroTransfer
        eGivex
        eGroupOnAccount
        eGuestLinkHotel
        eGuestVoucher
        eiCouponMedia
        eItsAGift
        eLexEGiftVoucher
        eLinksera
        eLoanCheck
        eLoggedPayment
        eLoke
        eLokeCheckedIn
        eLoyalty
        eLoyalty_Points_Redeem
        eLoyaltyCard
        eLoyaltyPayment
        eLoyaltyPepper
        eLoyaltyPoints
        eLoyaltyRec
        eLoyaltySwipe
        eMagCard
        eMealVoucher
        eMedia2
        eMedia3
        eMedia7
        eMedia8
        eMedia9
        EmployeeCash
        EmployeeCashMedia
        EmployeePointsMedia
        eMposVoucher
        eMultiOrder
        eMultiPurposeVoucherRefund
        eMyBox
        eNcrCard
        eNeon
        eNeonLoyalty
        eNhsVoucher
        eNonVatableSale
        enRooms
        eNumber5LoyaltyPayment
        eNumLocation
        enumNone
        eOpenAccount
        eOtherCurrency
        eOtherTokens
        ePaidOut
        ePaintCard
        ePayBoxPay
        ePayCard
        ePayLinkDeposit
        ePayMedia
        ePaymentLink
        ePaymentOnAccount
        ePayPal
        ePayRunnerMedia
        ePayTotal
        ePemtLoyalty
        ePepper
        ePepperCheckedIn
        ePepperCheckinCriteria
        ePepperCheckinNumRequired
        ePepperCookPrinter
        ePepperGiftCard
        ePepperManualCheckin
        ePepperTicket
        ePettyCash
        ePicknPay
        ePlayLinkBooking
        ePlayLinkVoucher
        ePlaytechNeonCustomer
        ePoints
        ePoundBreakdown
        ePreAuthCard
        ePreSalesPepperTicket
        eProMobility
        eProvidore
        eQuickPay
        eRefunds
        eRegisteredOnCard
        eRFIDCard
        eSelfPayCard
        eSmallCoinOut
        eSodaLoyalty
        eSplitTender1
        eSplitTender2
        eSuspendDeposit
        eSuspendedOrders
        eSVS
        eTabCard
        eTillCredit
        eTotes
        eTouchGift
        eValue
        eValueLink
        eVoucher = E_Voucher
        eWastage = 187
        eWebGiftCard
        eWebOrders
        ''' <summary>
        ''' eWriteOff and WastageMedia share eWastage's value of 187. The next member,
        ''' External_Redeem, is pinned at 191.
        ''' </summary>
        eWriteOff = eWastage
        External_Redeem = 191
        FiveLoyaltyMedia
        FiveLoyaltyMedia2
        FriendlyTokens
        fx_other
        GaltatiaClubcardMedia
        GammaGiftMedia
        Gift
        GiftCard = eGiftCard
        GivexGiftCard2Media = 200
        GivexGiftCardMedia
        GlassDoor
        goods_returned
        GooglePlay
        GuestVoucherMedia
        iCouponMedia = eiCouponMedia
        iGiftCardMedia = 207
        import_myBox
        iVend
        LedgerSaleMedia
        Loke = eLoke
        LokeMedia = 212
        loyalty = eLoyalty
        LoyaltyCardCredit = 214
        LoyTekGiftCardMedia
        money_box_drop
        MyCheckMedia
        NeonCompsMedia
        NeonLoyaltyMedia
        NeonManagersCompsMedia
        NeonPlayTechCompRedemption
        NeonPlayTechCompRedemption2
        NeonPlayTechLoyaltyRedemption
        NFCMemberCredit
        paper_voucher
        PaydiantQRMedia
        PayPal = ePayPal
        Pepper = ePepper
        PepperCardPayment = 229
        PepperManualCheckIn = ePepperManualCheckin
        PepperManualCheckinID = 231
        PepperMedia
        PepperPayment
        PepperQRCode
        PepperQRPayment
        PlayLinkDepositMedia
        PlaytechNeonID
        PostOffice
        PrepayReservation
        product_loan_registered_out
        registered_paid_out
        RewardPoints
        RoomMedia
        SagePay
        smart_voucher
        SodaMedia
        StockLinkGiftCardMedia
        StockLinkLoyaltyMedia
        StockNetCashlessMedia
        ToggleGiftCardMedia
        VivaMedia
        VoucherCard
        VoucherMedia
        WastageMedia = eWastage
        westra = 255
        YourCoffeeCardMedia
        YOYOMedia
        ZapperQRMedia
    End Enum

End Class
