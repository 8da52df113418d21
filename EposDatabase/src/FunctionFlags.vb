' Holds setting records for many functions, one plain class per function, with public fields for
' numeric or text parameters and nested enums for options. Classes that inherit cBaseFunctionFlags
' gain its two drawer enums, and cInstantKPMessage also calls the base's GetFlag. Every enum
' marked <Flags> gives each member its own power-of-two bit, so options combine with Or and are
' tested with And. The other enums are plain choice lists numbered from 0 in declaration order
' unless a value is given, so reordering members changes the numbers they stand for. No field has
' an initialiser and no class declares a constructor, so a new instance holds 0 in numeric fields
' and Nothing in String fields until they are assigned.
Namespace FunctionFlags

    ''' <summary>
    ''' Carries an Integer sales group and one option bit. cPluSearch declares a field and a bit
    ''' with the same names and values, but its nested Flags is a separate type that only shares the
    ''' number 1.
    ''' </summary>
    Public Class cAddBarcode
        Inherits cBaseFunctionFlags

        Public m_iSalesGroup As Integer

        <Flags> Public Enum Flags
            eNumberSearchOnly = 1
        End Enum

    End Class

    Public Class cAddBill
        Inherits cBaseFunctionFlags

        <Flags> Public Enum Flags
            enterTrackName = 1
        End Enum

    End Class

    Public Class cAddCustomer
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' Each member owns one bit, so every subset is a distinct number from 0 to 7. For example,
        ''' DietReqData Or EnterName = 1 + 4 = 5, and EnterDOB alone is 2.
        ''' </summary>
        <Flags> Public Enum Flags
            DietReqData = 1
            EnterDOB = 2
            EnterName = 4
        End Enum

    End Class

    ''' <summary>
    ''' Inherits nothing, so no base enums come with it; its only setting is a Double, which reads
    ''' 0.0 until assigned.
    ''' </summary>
    Public Class cAddGiftCard

        Public m_dValue As Double

    End Class

    ''' <summary>
    ''' Declares no members and inherits nothing, so an instance carries no settings beyond its
    ''' type.
    ''' </summary>
    Public Class cAddLoyaltyPoints
    End Class

    Public Class cAddMember
    End Class

    Public Class cAllocateBioMetricDevice
        Inherits cBaseFunctionFlags

        Public m_iFingers As Integer

        <Flags> Public Enum Flags
            IgnoreLocks = 1
        End Enum

    End Class

    Public Class cAllocateClerkDevice
        Inherits cBaseFunctionFlags

        <Flags> Public Enum Flags
            ePassword = 1
        End Enum

    End Class

    ''' <summary>
    ''' The three bits are independent: OnlyAllowedOnEcr Or SelectEvenIfSignedOn = 5. m_iMinDigits
    ''' is a separate Integer that nothing in this class ties to the flags.
    ''' </summary>
    Public Class cAllocateClerkPin
        Inherits cBaseFunctionFlags

        Public m_iMinDigits As Integer

        <Flags> Public Enum Flags
            OnlyAllowedOnEcr = 1
            PaymentOnlyOnECR = 2
            SelectEvenIfSignedOn = 4
        End Enum

    End Class

    Public Class cAllocateClerkSettings
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' The same field name also appears in cCashDec, cCashLift, cEnterFloat and cNOSale; each
        ''' is its own field on its own class, so setting one affects no other.
        ''' </summary>
        Public m_iOpensDrawer As Integer

        <Flags> Public Enum Flags
            eAllClerks = 1
        End Enum

    End Class

    ''' <summary>
    ''' Despite its name, it does not inherit cBaseFunctionFlags and declares no enum; its one
    ''' setting is a Long.
    ''' </summary>
    Public Class cAllocatePLUToKeyboardFlags

        Public m_lAdjustmentGroup As Long

    End Class

    Public Class cAutoSetPrinterGroup

        Public m_lPrinterGroup As Long

    End Class

    ''' <summary>
    ''' Base type for the classes here that carry option bits. It declares two nested drawer enums,
    ''' and every class that inherits it inherits both as nested types.
    ''' </summary>
    Public Class cBaseFunctionFlags

        <Flags> Public Enum ClerkDrawerFlags
            ''' <summary>
            ''' None here is bit 1, not 0, so it is a real option that can be combined with Clerk or
            ''' enNone. An empty set is 0, which no member names, and all three members together
            ''' give 7.
            ''' </summary>
            None = 1
            Clerk = 2
            enNone = 4
        End Enum

        ''' <summary>
        ''' Eight single-bit members from 1 to 128, so any combination fits in 0 to 255. For
        ''' example, eDrawer1 Or eDrawer3 = 2 + 8 = 10.
        ''' </summary>
        <Flags> Public Enum DrawerFlags
            CashOrTill = 1
            eDrawer1 = 2
            eDrawer2 = 4
            eDrawer3 = 8
            eDrawerSecuritySystem = 16
            Float = 32
            NonCash = 64
            ''' <summary>
            ''' NONE_DRAWER is a bit like the others, so it can be set alongside drawer bits; it is
            ''' not the empty value 0.
            ''' </summary>
            NONE_DRAWER = 128
        End Enum

    End Class

    Public Class cBrightNess

        Public m_iLevel As Integer

    End Class

    Public Class cBuzzPager

        Public m_lPager As Long

    End Class

    Public Class cCaptureCreditCardDetails
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' These two Double amounts sit beside the flag bits. PreAuth (2) and NoInitialValue (1)
        ''' are separate bits, so a value of 3, 2, 1 or 0 holds both, one or neither.
        ''' </summary>
        Public m_dPreAuthIncrement As Double
        Public m_dPreAuthValue As Double

        <Flags> Public Enum Flags
            NoInitialValue = 1
            PreAuth = 2
        End Enum

    End Class

    Public Class cCashDec
        Inherits cBaseFunctionFlags

        Public m_iOpensDrawer As Integer

        ''' <summary>
        ''' AllowToEndFloat Or ReportWeighments = 3; the drawer setting above is a plain Integer,
        ''' not part of this enum.
        ''' </summary>
        <Flags> Public Enum Flags
            AllowToEndFloat = 1
            ReportWeighments = 2
        End Enum

    End Class

    Public Class cCashLift
        Inherits cBaseFunctionFlags

        Public m_iOpensDrawer As Integer

        ''' <summary>
        ''' The two bits are independent, so TWO_CONFIRMATIONS can be set with or without
        ''' ALLOW_CLERK_SELECT (2 or 3).
        ''' </summary>
        <Flags> Public Enum Flags
            ALLOW_CLERK_SELECT = 1
            TWO_CONFIRMATIONS = 2
        End Enum

    End Class

    Public Class cChangeDefaultKeyboard
        Inherits cBaseFunctionFlags

        Public m_lKeyboard As Long

        <Flags> Public Enum Flags
            Perm = 1
        End Enum

    End Class

    Public Class cChangeLanguage
    End Class

    ''' <summary>
    ''' Inherits the base but adds no Flags enum, so only the base's drawer enums come with it. Its
    ''' one setting is a Long print group.
    ''' </summary>
    Public Class cChangePrintGroup
        Inherits cBaseFunctionFlags

        Public m_lPrintGroup As Long

    End Class

    Public Class cChangeQuickServiceKeyboards
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' The two keyboard numbers are independent Longs. The Permanent bit below applies to the
        ''' record as a whole, not to either field alone.
        ''' </summary>
        Public m_lBottomKeyboard As Long
        Public m_lTopKeyboard As Long

        <Flags> Public Enum Flags
            Permanent = 1
        End Enum

    End Class

    Public Class cChangeTrackOwner
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' mChangeOnAnyTerminal (1) and mChangeOnThisTerminal (2) are separate bits, so 3 holds
        ''' both and 0 holds neither; nothing in this class chooses between them.
        ''' </summary>
        <Flags> Public Enum Flags
            mChangeOnAnyTerminal = 1
            mChangeOnThisTerminal = 2
            mCheckNoItemPunched = 4
        End Enum

    End Class

    Public Class cCharityDonation
    End Class

    Public Class cCheckCashLessBalance
    End Class

    Public Class cCheckGiftCardBalance

        ''' <summary>
        ''' A plain list, not bit flags: members are numbered 0 to 18 in declaration order. The
        ''' first member is also the value of an unset field, and inserting a member shifts every
        ''' later number.
        ''' </summary>
        Public Enum eGiftCardSystem
            eApollo5Interface
            eAsdaEGiftCard
            eCamelot
            eGiftCardLink
            eGiftCodeGiftCardDef
            eGiftColloLink
            eGiftGamma
            eGiftGivex
            eGiftGuestVoucher
            eGiftM10
            eGiftsAsLoyalty
            eGiftSoda
            eGiftToggle
            eGiftViva
            eGivex
            eLunaGift
            ePlaytechNeon
            ePurplePromo
            eQualitySolutions
        End Enum

    End Class

    Public Class cCheckLoyaltyBalance
        Inherits cBaseFunctionFlags

        <Flags> Public Enum Flags
            eShowFullPoints = 1
        End Enum

    End Class

    Public Class cCheckRoomBalance
        Inherits cBaseFunctionFlags

        <Flags> Public Enum Flags
            eShowTran = 1
        End Enum

    End Class

    Public Class cCheckStockBalance
        Inherits cBaseFunctionFlags

        Public m_iSalesGroup As Integer

        <Flags> Public Enum Flags
            eCheckShowSearchByPlu = 1
        End Enum

    End Class

    Public Class cComplimentary
        Inherits cBaseFunctionFlags

        Public m_iCompReason As Integer

        ''' <summary>
        ''' The single member has value 0, which is also what an unassigned variable of this type
        ''' holds.
        ''' </summary>
        Public Enum eCompValueType
            ePercentage
        End Enum

        ''' <summary>
        ''' Four bits give values from 0 to 15; for example, eAllItems Or ePromptForReason = 1 + 8 =
        ''' 9. m_iCompReason is a separate Integer.
        ''' </summary>
        <Flags> Public Enum Flags
            eAllItems = 1
            eChangeValue = 2
            ePrintEodReceipt = 4
            ePromptForReason = 8
        End Enum

    End Class

    Public Class cCustomerAllergens
        Inherits cBaseFunctionFlags

        <Flags> Public Enum Flags
            ShowAllergenWarnings = 1
        End Enum

    End Class

    Public Class cCustomerValidation
        Inherits cBaseFunctionFlags

        <Flags> Public Enum Flags
            Logoff = 1
        End Enum

    End Class

    Public Class cDeductEmployeeBalance

        Public m_lMediaNo As Long

    End Class

    Public Class cDepositTaken
        Inherits cBaseFunctionFlags

        Public m_dPresetValue As Double

        <Flags> Public Enum Flags
            PrintExtraFinancialReceipt = 1
        End Enum

    End Class

    ''' <summary>
    ''' Shares m_lMediaRestriction with cPaidOut but inherits nothing, and it holds a Double value
    ''' where cPaidOut holds a maximum.
    ''' </summary>
    Public Class cDRSPaidOut

        Public m_dValue As Double
        Public m_lMediaRestriction As Long

    End Class

    Public Class cDutchPrint
        Inherits cBaseFunctionFlags

        <Flags> Public Enum Flags
            LogoffBack = 1
        End Enum

    End Class

    Public Class cEditPluFlags
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' Seven bits from 1 to 64, so setting all of them gives 127. Prices Or PLUStock = 96.
        ''' </summary>
        <Flags> Public Enum Flags
            Condiments = 1
            DisableDescription = 2
            DisableKeyboardDesc = 4
            DisableKitchenPrinter = 8
            EditPlu_btn_AllowPluNoEdit = 16
            PLUStock = 32
            Prices = 64
        End Enum

    End Class

    Public Class cEditTerminalConfig
    End Class

    Public Class cEFTBillLodging
        Inherits cBaseFunctionFlags

        Public m_lMediaNo As Long
        ''' <summary>
        ''' Held as plain text, and Nothing until assigned.
        ''' </summary>
        Public m_szServerIP As String

        ''' <summary>
        ''' CopySlipToReceiptPrinter (1) and PrintSlip (2) are independent bits.
        ''' </summary>
        <Flags> Public Enum Flags
            CopySlipToReceiptPrinter = 1
            PrintSlip = 2
        End Enum

    End Class

    Public Class cEMailReport

        Public m_lBatchReportNo As Long
        Public m_szEmailToAddress As String

    End Class

    Public Class cEmployeeRewards

        ''' <summary>
        ''' eEmployee_Barcode is 0, so an unset field of this type reads as that member.
        ''' eEmployee_Name is 1 and eNoUpdate is 2.
        ''' </summary>
        Public Enum eEmployeeSearchType
            eEmployee_Barcode
            eEmployee_Name
            eNoUpdate
        End Enum

    End Class

    Public Class cEnableDisableTimedEvent

        Public m_iType As Integer
        Public m_lEventNo As Long

    End Class

    Public Class cEnterFloat

        Public m_iOpensDrawer As Integer

    End Class

    Public Class cErrorCorrect
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' Three bits, so the full set is 7; eMixTax Or ePrintAbortReceipt = 6.
        ''' </summary>
        <Flags> Public Enum Flags
            eAdminMessage = 1
            eMixTax = 2
            ePrintAbortReceipt = 4
        End Enum

    End Class

    Public Class ceServiceEFTReport
    End Class

    Public Class cExternalAPIFunction

        ''' <summary>
        ''' None comes first and so takes 0, the default; the other two members are 1 and 2.
        ''' </summary>
        Public Enum eAPIMethod
            None
            PepperBusyLevel
            PepperOrderStatus
        End Enum

    End Class

    Public Class cExtraCharge
        Inherits cBaseFunctionFlags

        Public m_dValue As Double

        <Flags> Public Enum Flags
            AutoApply = 1
        End Enum

    End Class

    Public Class cHoldResume

        Public m_iPrinterGroup As Integer
        Public m_iType As Integer

        ''' <summary>
        ''' eHold is 0, eHoldResume 1 and eResume 2. The two fields above are plain Integers with no
        ''' declared link to this enum.
        ''' </summary>
        Public Enum eHoldType
            eHold
            eHoldResume
            eResume
        End Enum

    End Class

    ''' <summary>
    ''' The only class here with a method of its own; it turns a single printer number into the bit
    ''' mask the base's GetFlag receives.
    ''' </summary>
    Public Class cInstantKPMessage
        Inherits cBaseFunctionFlags

        Public m_iKPMessageNo As Integer
        Public m_iOverridePrinterEnablement As Integer

        ''' <summary>The kitchen printers the message prints on, by number: printer i is flag bit i.</summary>
        Public Enum Flags
            ''' <summary>
            ''' Values rise by 1, not by powers of two, so Or of members gives another printer's
            ''' number: KP1 Or KP2 = 3 = KP3. Pass one member at a time to GetFlag instead.
            ''' </summary>
            KP1 = 1
            KP2 = 2
            KP3 = 3
            KP4 = 4
            KP5 = 5
            KP6 = 6
            KP7 = 7
            KP8 = 8
            KP9 = 9
            KP10 = 10
            KP11 = 11
            KP12 = 12
            KP13 = 13
            KP14 = 14
            KP15 = 15
            KP16 = 16
        End Enum

        ''' <summary>Whether the message prints on kitchen printer ePrinter (flag bit ePrinter, 1 the lowest).</summary>
        Public Overloads Function GetFlag(ByVal ePrinter As Flags) As Boolean
            ' The number is shifted into a Long mask: KP3 gives 1L << 2 = 4, and KP16 gives 1L <<
            ' 15 = 32768. Overloads keeps the base's GetFlag callable, and the argument type Flags
            ' picks this version.
            Return MyBase.GetFlag(1L << (ePrinter - 1))
        End Function

    End Class

    Public Class cIntelligentMedia

        Public m_lMediaNo As Long

    End Class

    Public Class cKPRedirect
        Inherits cBaseFunctionFlags

        ' 003 names no member of this enum: it holds only the zero value.
        <Flags> Public Enum Flags
            ''' <summary>
            ''' None is bit 1, not 0, so an empty flag set (0) matches no member of this enum.
            ''' </summary>
            None = 1
        End Enum

    End Class

    Public Class cKVCourseAway
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' Same field name as in cChangePrintGroup but a separate field; ebitLogoffClerk is bit 1.
        ''' </summary>
        Public m_lPrintGroup As Long

        <Flags> Public Enum Flags
            ebitLogoffClerk = 1
        End Enum

    End Class

    Public Class cKVRedirect
        Inherits cBaseFunctionFlags

        ' 003 names no member of this enum: it holds only the zero value.
        <Flags> Public Enum Flags
            ''' <summary>
            ''' As in cKPRedirect, None has value 1, so 0 is the only empty value and has no name.
            ''' </summary>
            None = 1
        End Enum

    End Class

    Public Class cLaunchApp
        Inherits cBaseFunctionFlags

        Public m_iMethod As Integer
        Public m_szAppPath As String
        Public m_szArgs As String

        ''' <summary>
        ''' Numbered 0 to 2 in order. This type is distinct from cWebBrowser.eOSKType despite the
        ''' shared name: here 0 is eBBOSK, while there 0 is None.
        ''' </summary>
        Public Enum eOSKType
            eBBOSK
            eOSKTypeFirst
            eOSKTypeSecond
        End Enum

        ''' <summary>
        ''' Hide, RunInWindow and ShowMax are separate bits, so any mix is representable; for
        ''' example, Hide Or ShowMax = 5.
        ''' </summary>
        <Flags> Public Enum Flags
            Hide = 1
            RunInWindow = 2
            ShowMax = 4
        End Enum

    End Class

    Public Class cLedgerSettlement
        Inherits cBaseFunctionFlags

        <Flags> Public Enum Flags
            PrintExtraFinancialReceipt = 1
        End Enum

    End Class

    Public Class cLinkCheckedInCustomer
    End Class

    Public Class cLockTerminal
    End Class

    Public Class cLoyalty
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' Numbered 0 to 15 in order. This is a different type from cLoyaltyRewards.eLoyaltyType,
        ''' and equal names in the two enums need not share numbers.
        ''' </summary>
        Public Enum eLoyaltyType
            eAtreemoCustomer
            eAtreemoLoyalty
            eComoLoyalty
            eEagleEyeRewardCard
            eEagleEyeRewards
            eEagleEyeStampCard
            eEagleEyeStamps
            eExternalLoyalty
            eGivexLoyalty
            eManagerRewards
            ePepperLoyalty
            ePepperManualCheckinLoyalty
            ePepperQRLoyalty
            ePlaytechNeon
            eStockLink5Loyalty
            eStockLinkLoyalty
        End Enum

        ''' <summary>
        ''' Two bits, so eLoyAlphaEntry Or eLoyCheckDigit = 3.
        ''' </summary>
        <Flags> Public Enum Flags
            eLoyAlphaEntry = 1
            eLoyCheckDigit = 2
        End Enum

    End Class

    Public Class cLoyaltyCustomerSearch
        Inherits cBaseFunctionFlags

        <Flags> Public Enum Flags
            eOverridePluFunction = 1
        End Enum

    End Class

    Public Class cLoyaltyRewards

        ''' <summary>
        ''' The first eight members take 0 to 7, and then explicit values break the sequence.
        ''' </summary>
        Public Enum eLoyaltyType
            e5Loyalty
            eBenefactor
            eComoCodes
            eEagleEye
            eManagerRewards
            enumAllLoyaltyTypes
            enumHolePunch
            enumLoyaltyCard
            ''' <summary>
            ''' The explicit 10 skips 8, which no member names.
            ''' </summary>
            enumPepper = 10
            ''' <summary>
            ''' Set back to 9, so numbering resumes from here: the next member is 10, and the last
            ''' two are 11 and 12.
            ''' </summary>
            enumWebVouchers = 9
            ''' <summary>
            ''' This member takes 10, the same value as the member two lines up. The two can't be
            ''' told apart by value, and turning 10 back into a name yields only one of them.
            ''' </summary>
            ePepper
            eSpring
            eStockLink
        End Enum

    End Class

    Public Class cMakeBackupAMaster

        Public m_szEmailTo As String

    End Class

    Public Class cMobileNumber
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' The same Long field also appears in cPagerNumber and cViewKitchenOrders, each a separate
        ''' field.
        ''' </summary>
        Public m_lSeatingArea As Long

        <Flags> Public Enum Flags
            ebitAutoCompleteOrderEntry = 1
            ebitAutoPrintComandeOrTill = 2
            ebitWorkInProgress = 4
        End Enum

    End Class

    Public Class cNextSeat
        Inherits cBaseFunctionFlags

        Public m_lSeatNo As Long

        ''' <summary>
        ''' Loop (1) and reverse (2) are separate bits; 3 sets both.
        ''' </summary>
        <Flags> Public Enum Flags
            eSeatNoLoopSeatMovement = 1
            eSeatNoReverseSeatMovement = 2
        End Enum

    End Class

    Public Class cNOSale
        Inherits cBaseFunctionFlags

        Public m_iOpensDrawer As Integer

        <Flags> Public Enum Flags
            EnterReasonCode = 1
            PrintReceiptLine = 2
        End Enum

    End Class

    Public Class cNutritionInfo
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' Seven bits, so the full set is 127; GetProductNutrition Or IncludeIngredients = 3.
        ''' </summary>
        <Flags> Public Enum Flags
            GetProductNutrition = 1
            IncludeIngredients = 2
            IncludeNutritionals = 4
            PluAllergens = 8
            PluDietarySuitability = 16
            PrintHeaderFooter = 32
            ShowAllergenAndDietry = 64
        End Enum

    End Class

    Public Class cOciusOffLine

        Public m_iOffLineMinutes As Integer

    End Class

    Public Class cOciusReport

        ''' <summary>
        ''' None is first, so it is 0 and the value of an unset field. The rest count up in
        ''' declaration order, so inserting one renumbers all that follow.
        ''' </summary>
        Public Enum eOciusReports
            None
            eCUST_RECEIPT_REPRINT
            eCustomerEFTReceiptCopy
            eCustomerSummary
            eEndOfShiftSelectReport
            EIS
            eLAST_PRINTED_REPORT
            eLIVE_STORE_REPORT
            eLocalGetTotalsReportPartB
            eMerchantEFTReceiptCopy
            eOciusReportNone
            eOFFLINE_TRANS
            eOpDetail
            ePrintNone
            ePRODUCT_LIST
            eQREPORT
            eSAGEPAY_REPORT_BACKOFFICE
            eSAGEPAY_REPORT_PERIOD
            eSAGEPAY_REPORT_UNSETTLED
            eSAGEPAY_TASK_BACKOFFICEUPLOAD
            eSAGEPAY_TASK_CLOSEBATCH
            eSAGEPAY_TASK_TIMSCALL
            eSESSION_REPORT
            eStartOfShiftSelectReport
            eSYSTEM_INFO
            eTotalReport
            eTRANSREPORT
            eXReport
            eXTransaction
            eZReport
            eZTransaction
        End Enum

    End Class

    Public Class cOnAccount
        Inherits cBaseFunctionFlags

        <Flags> Public Enum Flags
            PrintExtraFinancialReceipt = 1
        End Enum

    End Class

    Public Class cOpenTable
        Inherits cBaseFunctionFlags

        <Flags> Public Enum Flags
            UseDefaultSeat = 1
        End Enum

    End Class

    Public Class cOpenTrackWithPasscode
    End Class

    Public Class cPagerNumber

        Public m_lSeatingArea As Long

    End Class

    Public Class cPaidIn
        Inherits cBaseFunctionFlags

        Public m_dMaxValue As Double

        ''' <summary>
        ''' Same two bits as cPaidOut.Flags (1 and 2), but a separate type; cPaidIn has no media
        ''' restriction field.
        ''' </summary>
        <Flags> Public Enum Flags
            PrintExtraFinancialReceipt = 1
            PromptForDetails = 2
        End Enum

    End Class

    Public Class cPaidOut
        Inherits cBaseFunctionFlags

        Public m_dMaxValue As Double
        Public m_lMediaRestriction As Long

        <Flags> Public Enum Flags
            PrintExtraFinancialReceipt = 1
            PromptForDetails = 2
        End Enum

    End Class

    Public Class cPaySenseReport
    End Class

    Public Class cPLUInfo
        Inherits cBaseFunctionFlags

        <Flags> Public Enum Flags
            PluNotes_btn_AllowPluImagesToBeShown = 1
            PluNotes_btn_AllowPluQrCodeToBeShown = 2
        End Enum

    End Class

    Public Class cPluSearch
        Inherits cBaseFunctionFlags

        Public m_iSalesGroup As Integer

        <Flags> Public Enum Flags
            eNumberSearchOnly = 1
        End Enum

    End Class

    Public Class cPluShift
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' A Long, so it can be negative or zero; nothing here limits its range.
        ''' </summary>
        Public m_lShiftBy As Long

        <Flags> Public Enum Flags
            StaysAfterItem = 1
        End Enum

    End Class

    Public Class cPluStockQtyReport
        Inherits cBaseFunctionFlags

        <Flags> Public Enum Flags
            eAutoPrint = 1
        End Enum

    End Class

    Public Class cPreBookedTransaction
        Inherits cBaseFunctionFlags

        Public m_lDatesRange As Long

        <Flags> Public Enum Flags
            SearchByBookingRef = 1
        End Enum

    End Class

    Public Class cPreFixPLU
    End Class

    ''' <summary>
    ''' Three independent settings: a Double amount and two Longs, all 0 until set.
    ''' </summary>
    Public Class cPresetTender

        Public m_dPresetAmount As Double
        Public m_lCIDNo As Long
        Public m_lMediaNo As Long

    End Class

    Public Class cPresetTrackPickup

        Public m_lPresetNo As Long

    End Class

    Public Class cPriceCheck
        Inherits cBaseFunctionFlags

        <Flags> Public Enum Flags
            PriceCheck_btn_DisabledItems = 1
            PriceCheck_btn_KeepActive = 2
        End Enum

    End Class

    Public Class cPriceLevels
    End Class

    Public Class cPrintBill
        Inherits cBaseFunctionFlags

        Public m_lPrinter As Long

        <Flags> Public Enum Flags
            ExitMode = 1
            standaloneDraft = 2
        End Enum

    End Class

    Public Class cPrintLabels
        Inherits cBaseFunctionFlags

        Public m_lPriceLevel As Long
        Public m_lPrinterNo As Long
        ''' <summary>
        ''' Nothing until assigned, like every String field here.
        ''' </summary>
        Public m_szLabelHeaderText As String

        ''' <summary>
        ''' Seven bits from 1 to 64. BarcodeNumber Or Description Or Price = 1 + 2 + 64 = 67.
        ''' HeaderInReverse (16) and InReverse (32) are separate bits.
        ''' </summary>
        <Flags> Public Enum Flags
            BarcodeNumber = 1
            Description = 2
            EatWithin = 4
            Flag2 = 8
            HeaderInReverse = 16
            InReverse = 32
            Price = 64
        End Enum

    End Class

    Public Class cPrintReceipt
        Inherits cBaseFunctionFlags

        Public m_lPrinter As Long

        <Flags> Public Enum Flags
            eHidePrices = 1
        End Enum

    End Class

    Public Class cPrintReceiptWithTemplate

        Public m_lPrinter As Long
        Public m_lTemplate As Long

    End Class

    Public Class cPrintReport

        ''' <summary>
        ''' An Integer copy count that holds 0 on a new instance.
        ''' </summary>
        Public m_iNoOfCopies As Integer
        Public m_lBatchReportNo As Long

    End Class

    Public Class cPrintStockCount

        Public m_lCategory As Long
        Public m_lLevelNum As Long

    End Class

    Public Class cPrintVoucher

        Public m_lVoucherNo As Long

    End Class

    Public Class cRedeemWebVoucher

        ''' <summary>
        ''' eNone is 0 and comes first, so an unset field reads as eNone.
        ''' </summary>
        Public Enum enumVoucherSystem
            eNone
            ''' <summary>
            ''' An alias: None has the same value as eNone (0), and both names convert to the same
            ''' number.
            ''' </summary>
            None = eNone
            ''' <summary>
            ''' Explicit 2 leaves 1 unnamed; each following member counts up by one, from 3 for the
            ''' next through 46 for the member just before the alias further down.
            ''' </summary>
            AirMiles = 2
            Atreemo
            Como
            CustomerFavouritesApp
            DCWEB
            EagleEye
            ebrdCouponPromotion
            eChubbs
            eEagleEye
            eEventBrite
            eFishBowl
            eGiftCard
            eGuestVoucher
            eHighroadsTP
            eiCoupon
            eiCouponVoucher
            eIWebVoucher
            ePassbook
            ePepperVoucher
            ePosLinkWebVouchers
            eRPSVoucher
            eStockLink
            eTopUpVoucher1
            eVoucheriCoupon
            eVoucherSystemAtreemo
            eVoucherSystemEagleEye
            eVoucherSystemFishBowl
            eVoucherSystemFlyPay
            eVoucherSystemHuggg
            eVoucherSystemNotApplicable
            eVoucherSystemOld
            eVoucherSystemOldGrandLoyalty
            eVoucherSystemRippleEffect
            eVoucherSystemSalesiQ
            eWebVoucher
            eWebVoucher2
            eWebVoucher_iCoupon
            FiveLoyalty
            FlyPAY
            FunctionFlagsComics
            GamesHouse
            HolePunch
            Huggg
            Huuggg
            Loyalty
            ''' <summary>
            ''' Aliases the member it names, so it takes that member's value (19) without advancing
            ''' the count.
            ''' </summary>
            PassBooks = ePassbook
            ''' <summary>
            ''' Explicit 48 leaves 47 unnamed; the members after it take 49 to 54.
            ''' </summary>
            PepperLink = 48
            PlayTechNeon
            PosLink
            RippleEffect
            Stocknet
            ThankQ
            WebLookup
        End Enum

    End Class

    Public Class cRefund
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' eExtraReceipt (1) and eWantReasonCode (2) are independent bits.
        ''' </summary>
        <Flags> Public Enum Flags
            eExtraReceipt = 1
            eWantReasonCode = 2
        End Enum

    End Class

    Public Class cRefundTransaction
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' Two bits; eLookupRefTran Or eOutOfDateLimit = 3.
        ''' </summary>
        <Flags> Public Enum Flags
            eLookupRefTran = 1
            eOutOfDateLimit = 2
        End Enum

    End Class

    Public Class cRemoteAssistance

        Public m_szEmailToAddress As String

    End Class

    Public Class cReOrder
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' Two independent Integer group numbers, both 0 until set.
        ''' </summary>
        Public m_iMajorGroup As Integer
        Public m_iPrimaryGroup As Integer

        ''' <summary>
        ''' Four bits, so values range from 0 to 15; MoveAlso Or SetServiceTime = 12.
        ''' </summary>
        <Flags> Public Enum Flags
            FoodPrintAlthoughCourseBye = 1
            FoodPrintAlthoughOffPrinter = 2
            MoveAlso = 4
            SetServiceTime = 8
        End Enum

    End Class

    Public Class cReprintEFTReceipt
    End Class

    Public Class cSagePayReport
    End Class

    Public Class cSeatingAreaDefaultKeyboard

        Public m_iDefaultKeyboardPos As Integer

    End Class

    Public Class cSeatingAreas
        Inherits cBaseFunctionFlags

        <Flags> Public Enum Flags
            Default_Quick_Service_Keyboard = 1
        End Enum

    End Class

    Public Class cSeatView
        Inherits cBaseFunctionFlags

        <Flags> Public Enum Flags
            DefaultFirstSeat = 1
        End Enum

    End Class

    Public Class cSendToKPS
        Inherits cBaseFunctionFlags

        <Flags> Public Enum Flags
            ePreview = 1
        End Enum

    End Class

    Public Class cSetPLUStockQty
        Inherits cBaseFunctionFlags

        <Flags> Public Enum Flags
            SetPLUStock_btn_AllowStockBelowZero = 1
            SetPLUStock_btn_EnableCountDown = 2
        End Enum

    End Class

    ''' <summary>
    ''' Inherits the base but declares nothing of its own, and the same holds for the next class.
    ''' </summary>
    Public Class cSetTerminalKPEnabled
        Inherits cBaseFunctionFlags
    End Class

    Public Class cSetTerminalKVEnabled
        Inherits cBaseFunctionFlags
    End Class

    Public Class cShowAdjustments
        Inherits cBaseFunctionFlags

        <Flags> Public Enum Flags
            bitUseManual = 1
        End Enum

    End Class

    Public Class cShowTableInfo

        ''' <summary>
        ''' eBookingTime is first, so an unset field reads as eBookingTime (0), not as Off (9) or
        ''' eNoChange (3).
        ''' </summary>
        Public Enum eMode
            eBookingTime
            eHide
            eName
            eNoChange
            eOrderNumber
            eRoomNumber
            eTableAmount
            eTableGuests
            eTableTime
            Off
        End Enum

    End Class

    Public Class cShowWebOrders
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' The number in each name is the bit's index, so member n has value 2^n; for example,
        ''' eFlagBit0 Or eFlagBit2 = 5.
        ''' </summary>
        <Flags> Public Enum Flags
            eFlagBit0 = 1
            eFlagBit1 = 2
            eFlagBit2 = 4
            eFlagBit3 = 8
        End Enum

    End Class

    Public Class cSplitBill
        Inherits cBaseFunctionFlags

        Public m_iMaxBills As Integer

        <Flags> Public Enum Flags
            TransferSplitInternet = 1
        End Enum

    End Class

    Public Class cStockNetEOD
        Inherits cBaseFunctionFlags

        Public m_iHoursTolarence As Integer
        Public m_lBatchReportNo As Long

        ''' <summary>
        ''' eDontAllowIfOpenTracks (2) and eWarnIfOpenTracks (8) are separate bits, so a value may
        ''' hold both; nothing in this class decides between them.
        ''' </summary>
        <Flags> Public Enum Flags
            eCheckTermCashDec = 1
            eDontAllowIfOpenTracks = 2
            eWarnIfClerksClockedOn = 4
            eWarnIfOpenTracks = 8
        End Enum

    End Class

    Public Class cStockNetEOS
        Inherits cBaseFunctionFlags

        Public m_lBatchReportNo As Long

        ''' <summary>
        ''' ePreventWhenOpenTables (2) and eWarnWhenOpenTables (8) are separate bits, as in
        ''' cStockNetEOD; five bits give values up to 31.
        ''' </summary>
        <Flags> Public Enum Flags
            eCashDec = 1
            ePreventWhenOpenTables = 2
            eTACheck = 4
            eWarnWhenOpenTables = 8
            eWastage = 16
        End Enum

    End Class

    Public Class cStockTaking

        ''' <summary>
        ''' Numbered 0 to 2, so eRetail_Stock_Unit is the default value.
        ''' </summary>
        Public Enum eEntryMethod
            eRetail_Stock_Unit
            eRetailUnit
            eStockUnit
        End Enum

    End Class

    Public Class cStoreTable
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' Eight bits from 1 to 128, so the full set is 255; ePrintBill Or ePrintKitchenStub = 80.
        ''' </summary>
        <Flags> Public Enum Flags
            eAlwaysKPPreview = 1
            eAutoCash = 2
            eDontDoFreeModifiers = 4
            eDoSplitLine = 8
            ePrintBill = 16
            ePrintKitchenIrrespective = 32
            ePrintKitchenStub = 64
            ePrintOnlyNotCashedOfItems = 128
        End Enum

    End Class

    Public Class cStoreToFixedTableTab
    End Class

    Public Class cStoreToNextTableOrTab
        Inherits cBaseFunctionFlags

        <Flags> Public Enum Flags
            ''' <summary>
            ''' eUnKnown is bit 1, not the empty value; an empty set is 0.
            ''' </summary>
            eUnKnown = 1
            eBillAndSend = 2
            eCaptureTrackName = 4
            eKPS = 8
            eKPSOnlyForBill = 16
            eOverrideTerminalToForceKitchenPrint = 32
            ePrintBillAfterStore = 64
            ePrintStubWhenStored = 128
            ''' <summary>
            ''' This is the ninth bit (256), so combinations of this enum can reach 511 and no
            ''' longer fit in a byte.
            ''' </summary>
            eReprintBill = 256
        End Enum

    End Class

    Public Class cSuffixPLU
    End Class

    Public Class cTablePlanLevel

        Public m_lTablePlanLevel As Long

    End Class

    Public Class cTableReservationFunction
    End Class

    Public Class cTALogonLogoff

        Public m_iType As Integer

    End Class

    Public Class cTaxShift
        Inherits cBaseFunctionFlags

        Public m_iTaxShiftNo As Integer

        ''' <summary>
        ''' eInclude (1) and eRequestTaxID (2) are independent; m_iTaxShiftNo is a separate Integer.
        ''' </summary>
        <Flags> Public Enum Flags
            eInclude = 1
            eRequestTaxID = 2
        End Enum

    End Class

    Public Class cTrackSpendLimit

        Public m_lPercentWarning As Long

    End Class

    Public Class cTransactionName

        Public m_szTransactionName As String

    End Class

    Public Class cUpdateTableStatus
    End Class

    Public Class cVerifonePointReport

        ' 003 names no member of this enum: it holds only the zero value.
        Public Enum eReport
            None
        End Enum

    End Class

    Public Class cViewKitchenOrders

        Public m_lSeatingArea As Long

        ''' <summary>
        ''' Numbered 0 to 2 in order, so eInPrepOrders is the default.
        ''' </summary>
        Public Enum enumShowOrders
            eInPrepOrders
            eNewOrders
            eReadyOrders
        End Enum

    End Class

    Public Class cViewReceipts

        Public m_lClerk As Long

    End Class

    Public Class cViewTimeAttendance
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' Two independent bits; both together give 3.
        ''' </summary>
        <Flags> Public Enum Flags
            eTreat2ndFingerAsAlarm = 1
            eUseioCaptureProxy = 2
        End Enum

    End Class

    Public Class cViewTracks
        Inherits cBaseFunctionFlags

        <Flags> Public Enum Flags
            CanOpenTrack = 1
            ShowTrackDetails = 2
        End Enum

    End Class

    Public Class cVoidTransaction
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' eCorrectionReason (1) and ePrintTransaction (2) are independent bits.
        ''' </summary>
        <Flags> Public Enum Flags
            eCorrectionReason = 1
            ePrintTransaction = 2
        End Enum

    End Class

    Public Class cWaitingList
    End Class

    Public Class cWastage
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' The single member has value 0, the default for this type.
        ''' </summary>
        Public Enum eWastageMethod
            eIndividual
        End Enum

        ''' <summary>
        ''' Four bits, so values range from 0 to 15; eExtraReceipt Or eSelectReason = 10.
        ''' </summary>
        <Flags> Public Enum Flags
            eDontShowPricesOnReceipt = 1
            eExtraReceipt = 2
            ePromptForComments = 4
            eSelectReason = 8
        End Enum

    End Class

    Public Class cWebBrowser
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' The address is held as text and is Nothing until assigned.
        ''' </summary>
        Public m_szURL As String

        ''' <summary>
        ''' None is 0, so an unset field reads as None; Embedded is 1 and Windows is 2.
        ''' </summary>
        Public Enum eOSKType
            None
            Embedded
            Windows
        End Enum

        <Flags> Public Enum Flags
            SHOW_SOFTKEYBOARD = 1
        End Enum

    End Class

    Public Class cWorldPayReport
    End Class

End Namespace
