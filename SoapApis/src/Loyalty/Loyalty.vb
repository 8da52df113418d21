' Declares the loyalty service's records: customers, cards and schemes, employee reward schemes
' and spend limits, transaction history, redemptions, codes and stamps. Each class is a
' public-field holder without logic. Most result classes report failure through either a Boolean
' m_bError with m_szError text or an eNumErrorStatus code, so callers check whichever the class
' carries before reading its data. Nested records tie results to their parts; for example,
' GetEmployeeDetailsResult holds an EmployeeRec, an EmployeeSchemeRec with its rules and texts,
' and an array of SpendResult. Two fields take their enum types from the PosLinkLoyaltyWebService
' namespace.
Namespace Loyalty

    Public Class AddCustomerResult

        Public m_bError As Boolean
        Public m_lCustomerNo As Long
        Public m_szError As String
    End Class

    Public Class AddEmployeeTransactionResult

        Public m_bError As Boolean
        Public m_szError As String
        Public m_szGUID As String
    End Class

    Public Class AddStampsResult

        Public m_bError As Boolean
        Public m_szError As String
    End Class

    Public Class AddressResult

        Public m_arrAddress As String()
        Public m_dlat As Double
        Public m_dlng As Double
        Public m_szStatus As String
    End Class

    ''' <summary>
    ''' m_bFound and m_bError are independent flags, so both False is a valid state; the nested
    ''' customer and scheme records start as Nothing and need a null check before use.
    ''' </summary>
    Public Class CardRec

        Public m_arrSignUpMessage As String()
        Public m_bEnabled As Boolean
        Public m_bError As Boolean
        Public m_bFound As Boolean
        Public m_CustomerDetails As CustomerSearchRec
        ''' <summary>
        ''' Unset issue and expiry dates hold Date.MinValue, so any comparison against the current
        ''' date treats an unset expiry as already past.
        ''' </summary>
        Public m_dtDateExpired As Date
        Public m_dtDateIssued As Date
        Public m_SchemeDetails As SchemeRec
        Public m_szActivationCode As String
        Public m_szErrorText As String
    End Class

    Public Class CodesRec

        Public m_szCode As String
        Public m_szTranslation As String
    End Class

    ''' <summary>
    ''' m_lCustomer and m_lCustomerNo are separate Long fields; nothing here links one to the other.
    ''' </summary>
    Public Class CustomerSearchRec

        Public m_dtDateOfBirth As Date
        Public m_lCustomer As Long
        Public m_lCustomerNo As Long
        Public m_szAddress1 As String
        Public m_szAddress2 As String
        Public m_szAddress3 As String
        Public m_szAddress4 As String
        Public m_szBuildingName As String
        Public m_szCardNo As String
        Public m_szCompanyName As String
        Public m_szEmail As String
        Public m_szFax As String
        Public m_szForename As String
        Public m_szMobileNo As String
        Public m_szPostCode As String
        Public m_szSurname As String
        Public m_szTelephoneNo As String
        Public m_szTitle As String
    End Class

    Public Class CustomerSearchResult

        Public m_arrRecords As CustomerSearchRec()
        Public m_eErrorCode As eNumErrorStatus
    End Class

    ''' <summary>
    ''' The line's time is split into five Integer fields instead of one Date, and nothing checks
    ''' them. A new record holds 0 in every part, and passing year 0, month 0 and day 0 to New Date
    ''' raises ArgumentOutOfRangeException.
    ''' </summary>
    Public Class CustomerTransactionDetail

        Public m_dQty As Double
        Public m_dSalVal As Double
        Public m_iTranDay As Integer
        Public m_iTranHour As Integer
        Public m_iTranMin As Integer
        Public m_iTranMonth As Integer
        Public m_iTranYear As Integer
        Public m_szDescription As String
        Public m_szLocation As String
    End Class

    ''' <summary>
    ''' Uses the same split date layout as the detail record. m_lID is the header's only identifier,
    ''' and CustomerTransactionDetail carries no field that points back to it.
    ''' </summary>
    Public Class CustomerTransactionHeader

        Public m_dSalVal As Double
        Public m_iTranDay As Integer
        Public m_iTranHour As Integer
        Public m_iTranMin As Integer
        Public m_iTranMonth As Integer
        Public m_iTranYear As Integer
        Public m_lID As Long
        Public m_szLocationDesc As String
    End Class

    ''' <summary>
    ''' Pairs limits with usage: m_iMaxQty (Integer) against m_lCurrentQty (Long), and m_dMaxValue
    ''' against m_dCurrentValue. VB widens the Integer when the two are compared, so quantity checks
    ''' need no cast. Unset range dates hold Date.MinValue.
    ''' </summary>
    Public Class EmployeeAdjustmentRulesRec

        Public m_bInUse As Boolean
        Public m_dCurrentValue As Double
        Public m_dMaxValue As Double
        Public m_dtDateRangeFrom As Date
        Public m_dtDateRangeTo As Date
        Public m_ePeriodRestriction As ePeriodType
        Public m_iMaxQty As Integer
        Public m_lAdjustmentNo As Long
        Public m_lCurrentQty As Long
        Public m_szRuleGUID As String
    End Class

    Public Class EmployeeRec

        ''' <summary>
        ''' The end date is three Integer parts that are all 0 when unset, which New Date rejects;
        ''' check for zeros before building a Date from them.
        ''' </summary>
        Public m_iEndDate_Day As Integer
        Public m_iEndDate_Month As Integer
        Public m_iEndDate_Year As Integer
        Public m_szFirstName As String
        Public m_szLastName As String
        Public m_szTitle As String
    End Class

    Public Class EmployeeSchemeRec

        ''' <summary>
        ''' The arrays default to Nothing rather than empty, so loops over rules, texts or media
        ''' restrictions need a null check first.
        ''' </summary>
        Public m_arrAdjustmentRules As EmployeeAdjustmentRulesRec()
        Public m_arrCashText As TextItem()
        Public m_arrMediaRestrictions As MediaRestrictionRec()
        Public m_arrPointsText As TextItem()
        Public m_lPromptLeaveDays As Long
        Public m_lSchemeNo As Long
        Public m_szPointsDescription As String
        Public m_szValueDescription As String
    End Class

    Public Class SchemeRec

        Public m_lFlags1 As Long
        Public m_szDescription As String
    End Class

    Public Class EmployeeSearchField

        Public m_bString As Boolean
        Public m_szField As String
        Public m_szVal As String
    End Class

    Public Class EmployeeSearchResult

        Public m_arrEmployees As SmallEmployeeRec()
    End Class

    Public Class GetCodesResult

        Public m_arrCodes As CodesRec()
        Public m_eErrorCode As eNumErrorStatus
        Public m_szError As String
    End Class

    Public Class GetCustomerTransactionItemsResult

        Public m_arrTransactions As CustomerTransactionDetail()
        Public m_bError As Boolean
    End Class

    Public Class GetCustomerTransactionsDetailResult

        Public m_arrDetails As CustomerTransactionDetail()
        Public m_bError As Boolean
        Public m_szError As String
    End Class

    Public Class GetCustomerTransactionsResult

        Public m_arrTransactions As CustomerTransactionHeader()
        Public m_bError As Boolean
        Public m_szCustomerName As String
        Public m_szError As String
    End Class

    Public Class GetCylanixAdjustmentCodeResult

        Public m_bError As Boolean
        Public m_lAdjustmentNo As Long
        Public m_szDesc As String
    End Class

    Public Class GetEmployeeDetailsResult

        ''' <summary>
        ''' Cash (Double) and points (Long) are kept in parallel, each with a balance, a maximum
        ''' spend and an enforced flag. The flags start False. m_arrSpendLimits, m_objEmployeeRec
        ''' and m_objScheme start as Nothing, so read them only after checking m_bError and the
        ''' reference itself.
        ''' </summary>
        Public m_arrSpendLimits As SpendResult()
        Public m_bCashMaxSpendEnforced As Boolean
        Public m_bError As Boolean
        Public m_bPointsMaxSpendEnforced As Boolean
        Public m_dCashBalance As Double
        Public m_dCashMaxSpend As Double
        Public m_lPointsBalance As Long
        Public m_lPointsMaxSpend As Long
        Public m_objEmployeeRec As EmployeeRec
        Public m_objScheme As EmployeeSchemeRec
        Public m_szError As String
    End Class

    Public Class GetGivexPromoCodesResult

        Public m_arrCodes As GivexPromoCode()
        Public m_bError As Boolean
        Public m_szError As String
    End Class

    Public Class GetMandatoryFieldsResult

        Public m_arrRecs As MandatoryFieldsRec()
        Public m_bError As Boolean
    End Class

    Public Class GivexPromoCode

        Public m_dSinglePointValue As Double
        Public m_lCode As Long
        Public m_szDesc As String
    End Class

    ''' <summary>
    ''' Rewards come in two kinds, cash as Double and points as Long. m_eType and m_eFilterType use
    ''' enums whose only named member is eNone (0), so any other value the record holds prints as a
    ''' bare number.
    ''' </summary>
    Public Class LoyaltyBonusRewardRec

        Public m_dBaseCashValue As Double
        Public m_dCashValue As Double
        Public m_dRewardFactor As Double
        Public m_eFilterType As eBonusFilterType
        Public m_eType As eBonusRewardType
        Public m_lBasketCount As Long
        Public m_lBonusOffset As Long
        Public m_lBonusPoints As Long
        Public m_lTransItemQty As Long
        Public m_szDescription As String
    End Class

    Public Class MandatoryFieldsRec

        Public m_bMandatory As Boolean
        Public m_sControlID As String
    End Class

    Public Class MediaRestrictionRec

        Public m_lMediaNo As Long
    End Class

    Public Class RedeemStruct

        ''' <summary>
        ''' Points gained and used are Integer while m_lBonusOfferPoints is Long, so adding them
        ''' gives a Long; cash gained and used are Double.
        ''' </summary>
        Public m_arrAdvertText As String()
        Public m_arrBonusItems As LoyaltyBonusRewardRec()
        Public m_bError As Boolean
        Public m_dCashGained As Double
        Public m_dCashUsed As Double
        Public m_iPointsGained As Integer
        Public m_iPointsUsed As Integer
        Public m_lBonusOfferPoints As Long
        Public m_lRef As Long
        Public m_szError As String
    End Class

    Public Class RenewLoyaltyCardResult

        Public m_bError As Boolean
        Public m_iRenewDay As Integer
        Public m_iRenewMonth As Integer
        Public m_iRenewYear As Integer
        Public m_lSchemeNo As Long
        Public m_objCardRec As CardRec
        Public m_szError As String
    End Class

    Public Class ReverseRenewLoyaltyCardResult

        Public m_bError As Boolean
        Public m_szError As String
    End Class

    ''' <summary>
    ''' m_eFormat's only named value is eNone (0), which is also its default.
    ''' </summary>
    Public Class SearchOptions

        Public m_eFormat As eSearchFormat
        Public m_iDP As Integer
        Public m_szFieldName As String
        Public m_szSearchVal As String
    End Class

    Public Class ServiceCallResult

        Public m_eErrorCode As eNumErrorStatus
        Public m_szError As String
    End Class

    ''' <summary>
    ''' Company and location failures are reported separately, each as a code plus text, beside the
    ''' credentials flag.
    ''' </summary>
    Public Class ServiceTestResult

        Public m_bWebServiceCredentialsValid As Boolean
        Public m_eCompanyError As eNumErrorStatus
        Public m_eLocationError As eNumErrorStatus
        Public m_szCompanyError As String
        Public m_szLocationError As String
        Public m_szVersion As String
    End Class

    Public Class SmallEmployeeRec

        Public m_szEmployeeID As String
        Public m_szFirstName As String
        Public m_szLastName As String
        Public m_szLocationDesc As String
        Public m_szSchemeName As String
        Public m_szTitle As String
    End Class

    ''' <summary>
    ''' m_eValueType is typed by PosLinkLoyaltyWebService.eNumValueType, so it defaults to that
    ''' enum's first member, eCreditCash. The available, limit and value amounts are stored as
    ''' given, with nothing here keeping them consistent, and unset start and end dates hold
    ''' Date.MinValue.
    ''' </summary>
    Public Class SpendResult

        Public m_bResets As Boolean
        Public m_dAvailable As Double
        Public m_dLimit As Double
        Public m_dtEndDate As Date
        Public m_dtStartDate As Date
        Public m_dValue As Double
        Public m_eRuleType As eSpendRuleType
        Public m_eValueType As PosLinkLoyaltyWebService.eNumValueType
    End Class

    ''' <summary>
    ''' All three formatting flags default to False.
    ''' </summary>
    Public Class TextItem

        Public m_bBold As Boolean
        Public m_bDBLHeight As Boolean
        Public m_bDBLWidth As Boolean
        Public m_szText As String
    End Class

    ''' <summary>
    ''' m_eLineType comes from PosLinkLoyaltyWebService.eNumTransLineTypes, whose first member GOODS
    ''' is 0, so a new line defaults to GOODS.
    ''' </summary>
    Public Class TransDetails

        Public m_dDiscount As Double
        Public m_dQuantity As Double
        Public m_dSalValue As Double
        Public m_dStockQty As Double
        Public m_eLineType As PosLinkLoyaltyWebService.eNumTransLineTypes
        Public m_iModifier As Integer
        Public m_iPriceLevel As Integer
        Public m_iSeatingArea As Integer
        Public m_lMajorGroup As Long
        Public m_lOffset As Long
        Public m_lSalesGroup As Long
        Public m_szExInfo As String
    End Class

    ''' <summary>
    ''' Points gained and used are Integer while m_lPointsBalance is Long; a new header has
    ''' m_bOffLineTrans False.
    ''' </summary>
    Public Class TransHeader

        Public m_bOffLineTrans As Boolean
        Public m_dCashBalance As Double
        Public m_dCashGained As Double
        Public m_dCashUsed As Double
        Public m_dSalValue As Double
        Public m_iPointsGained As Integer
        Public m_iPointsUsed As Integer
        Public m_iTillNo As Integer
        Public m_lClerk As Long
        Public m_lCustomer As Long
        Public m_lPointsBalance As Long
        Public m_lSchemeNoUsed As Long
        Public m_szCardNo As String
        Public m_szLocation As String
    End Class

    Public Class UseStampResult

        Public m_bError As Boolean
        Public m_szError As String
    End Class

    ''' <summary>
    ''' Four names share 0, so a success test against any of them matches all four, and eError (1)
    ''' is the only failure value. This is a distinct type from LedgerReference.eNumErrorStatus,
    ''' whose failure values differ, so codes cannot be passed between the two without conversion.
    ''' </summary>
    Public Enum eNumErrorStatus
        eStatusOK = 0
        NoError = 0
        NumErrOK = 0
        Success = 0
        eError = 1
    End Enum

    ''' <summary>
    ''' Implicitly numbered 0 to 3 in declaration order, so eAfterLastOccurance is 0 and the default
    ''' of m_ePeriodRestriction.
    ''' </summary>
    Public Enum ePeriodType
        eAfterLastOccurance
        ePreAndPostPurchase
        ePrePurchase
        eSinceMidnight
    End Enum

    ''' <summary>
    ''' eNone (0) is the only named member here and in the three enums that follow, so it is every
    ''' such field's default, and any other value has no name.
    ''' </summary>
    Public Enum eBonusFilterType
        eNone = 0
    End Enum

    Public Enum eBonusRewardType
        eNone = 0
    End Enum

    Public Enum eSearchFormat
        eNone = 0
    End Enum

    Public Enum eSpendRuleType
        eNone = 0
    End Enum

End Namespace
