' Field-only request and result shapes for an EPOS data service, covering receipts, time and
' attendance, stock taking, orders, wastage, nutrition and pre-sales bookings. Results report
' failure in one of two ways: a Boolean m_bError with m_szError, or an enum m_eErrorCode. In
' eNumErrorStatus the success names sit at 0, so a result nobody filled in reads as success.
' Larger results nest arrays of records; for example, cGetReceiptResult holds seven record arrays,
' and cReportingPlusRec nests its own discount and tax rows. Dates appear either as Date fields or
' as separate Integer day, month and year parts.
Namespace EposDataImport

    ''' <summary>
    ''' A file-sending call's answer: its status. eNumReturnStatus, what the calls return, adds the
    ''' message; the end-of-day file send reads it under this name.
    ''' </summary>
    Public Class EOD_RESPONSE

        ''' <summary>
        ''' Unset, this is 0, which eNumErrorStatus names eNoError, eOK, ErrorNone, NoError and OK.
        ''' </summary>
        Public m_eErrorCode As eNumErrorStatus
    End Class

    Public Class cAddMediaVoucherResult

        Public m_bError As Boolean
        Public m_lID As Long
        Public m_szError As String
    End Class

    Public Class cAuthTillResult

        Public m_bAlreadyAuthed As Boolean
        Public m_bError As Boolean
        Public m_szError As String
    End Class

    Public Class cBreakDownRec

        Public m_dQuantity As Double
        Public m_dSize As Double
        Public m_sUnit As String
        Public m_szAltDescription As String
        Public m_szDescription As String
    End Class

    Public Class cBreakInBreakOutRec

        ''' <summary>
        ''' Each moment is split into six Integer parts, and unset parts are 0. New Date with a zero
        ''' year, month or day throws ArgumentOutOfRangeException, so check for zeros before
        ''' rebuilding a Date.
        ''' </summary>
        Public m_iBreakInDay As Integer
        Public m_iBreakInHour As Integer
        Public m_iBreakInMin As Integer
        Public m_iBreakInMonth As Integer
        Public m_iBreakInSec As Integer
        Public m_iBreakInYear As Integer
        Public m_iBreakOutDay As Integer
        Public m_iBreakOutHour As Integer
        Public m_iBreakOutMin As Integer
        Public m_iBreakOutMonth As Integer
        Public m_iBreakOutSec As Integer
        Public m_iBreakOutYear As Integer
    End Class

    Public Class cCheckCompanyResult

        ''' <summary>
        ''' Defaults to IsOK (0), so the status signals a problem only once it is set to
        ''' CompanyNotExistsInEpos or ErrorOccurred.
        ''' </summary>
        Public m_eStatus As eNumCompanyResult
        Public m_szErrorMessage As String
    End Class

    Public Class cClockOffByIDResult

        Public m_eErrorCode As eNumErrorStatus
        ''' <summary>
        ''' Carries a single time-attendance record, whereas cGetTARecordsResult carries an array of
        ''' the same type.
        ''' </summary>
        Public m_objRec As cTimeAttendanceRec
        Public m_szMessage As String
    End Class

    Public Class cFourthExportResult

        Public m_dPluTotalValue As Double
        Public m_dWastageTotalValue As Double
        ''' <summary>
        ''' eNumSalesErrorStatus names only eError, at 0, so a new cFourthExportResult already reads
        ''' eError. Any other status arrives as an unnamed number.
        ''' </summary>
        Public m_eErrorCode As eNumSalesErrorStatus
        Public m_szError As String
    End Class

    Public Class cGetClerkDetailsResult

        Public m_bError As Boolean
        Public m_lClerkID As Long
        Public m_szClerkDesc As String
        Public m_szEmployeeCode As String
        Public m_szEmployeeName As String
        Public m_szError As String
    End Class

    Public Class cGetCurrencyRatesResult
    End Class

    Public Class cGetCustomerFeedBackIDResult

        Public m_bError As Boolean
        Public m_lID As Long
        Public m_szError As String
    End Class

    Public Class cGetInstalledFontsResult
    End Class

    Public Class cGetNutritionResult

        ''' <summary>
        ''' Nutrition data comes in overlapping shapes. m_arrNutRecs and m_arrRecs sit here directly
        ''' and again inside each cProductNutritionRec as separate arrays, so a reader must know
        ''' which level the sender filled.
        ''' </summary>
        Public m_arrBreakDownRecs As cBreakDownRec()
        Public m_arrNutRecs As cProdNutRec()
        Public m_arrPLUNutritionRec As cPLUNutritionRec()
        Public m_arrProductNutritionRec As cProductNutritionRec()
        Public m_arrRecs As cNutritionInfoRec()
        Public m_bError As Boolean
        ''' <summary>
        ''' Defaults to cbUK, the enum's only member, at 0.
        ''' </summary>
        Public m_eSystem As enumNutSystem
        Public m_szError As String
        Public m_szPluDesc As String
    End Class

    Public Class cGetPluStockLevelsResult

        ''' <summary>
        ''' Stock levels nest three deep: this array of cPluStockResult, each holding
        ''' m_arrStockBreakDown rows of cPluStockLevelBreakDown. Each array field starts as Nothing.
        ''' </summary>
        Public m_arrRecs As cPluStockResult()
        Public m_eErrorCode As eNumErrorStatus
        Public m_szError As String
    End Class

    Public Class cGetPreSalesHeaderResult

        Public m_eErrorCode As eNumErrorStatus
        Public m_objHeader As cPreSalesHeader
        Public m_szError As String
    End Class

    Public Class cGetReceiptResult

        ''' <summary>
        ''' The seven arrays are independent of one another. Records refer to each other only
        ''' through numeric fields such as m_lLineNum, m_lAdjustmentLineNum and m_iLinkedLineNum,
        ''' which these types do not check.
        ''' </summary>
        Public m_arrAdjustments As cReportingAdjustmentsRec()
        Public m_arrCardTypes As cReportingCardTypeRec()
        Public m_arrCustomers As cReportingCustomerRec()
        Public m_arrFiscalInfo As cReportingFiscalRec()
        Public m_arrMedias As cReportingMediaRec()
        Public m_arrOthers As cReportingOthersRec()
        Public m_arrPlus As cReportingPlusRec()
        Public m_bError As Boolean
        Public m_szError As String
    End Class

    Public Class cGetReceiptsListResult

        Public m_arrTransactions As cReportingTransRec()
        Public m_bError As Boolean
        Public m_szError As String
    End Class

    Public Class cGetStockTakerDataResult
    End Class

    Public Class cGetTARecordsResult

        ''' <summary>
        ''' m_eErrorCode starts at 0, which equals eNumErrorStatus.OK, so New cGetTARecordsResult()
        ''' reads as a success while m_arrRecs is still Nothing.
        ''' </summary>
        Public m_arrRecs As cTimeAttendanceRec()
        Public m_eErrorCode As eNumErrorStatus
        Public m_szMessage As String
    End Class

    Public Class cNutritionInfoRec

        Public m_sDescription As String
        Public m_sIconURL As String
    End Class

    ''' <summary>
    ''' Dates here are Integer triples, one for the export date and one for the sell-by date, with
    ''' each part 0 until set. m_lLineNum is a Long but m_iSupLineNum is an Integer, so the latter
    ''' tops out at 2,147,483,647.
    ''' </summary>
    Public Class cOrderDetRec

        Public m_bDayFlag As Boolean
        Public m_bDiscountable As Boolean
        Public m_dDelSize As Double
        Public m_dDiscount As Double
        Public m_dDiscountPercent As Double
        Public m_dPrice As Double
        Public m_dQty As Double
        Public m_dQtyConfirmed As Double
        Public m_dQtyOS As Double
        Public m_dQtyRec As Double
        Public m_dTemperature As Double
        Public m_dVat As Double
        Public m_iExportDay As Integer
        Public m_iExportMonth As Integer
        Public m_iExportYear As Integer
        Public m_iReasonCode As Integer
        Public m_iSellByDate_Day As Integer
        Public m_iSellByDate_Month As Integer
        Public m_iSellByDate_Year As Integer
        Public m_iSupLineNum As Integer
        Public m_iTaxNo As Integer
        Public m_lAllocat As Long
        Public m_lCategory As Long
        Public m_lLineNum As Long
        Public m_lProdNum As Long
        Public m_szComments As String
        Public m_szDelUnit As String
        Public m_szEDIComment As String
        Public m_szManager As String
    End Class

    ''' <summary>
    ''' Holds three date triples, for the charge, expected and order dates, each part 0 until set,
    ''' alongside the Double totals m_dNett, m_dVat and m_dDiscount.
    ''' </summary>
    Public Class cOrderHeaderRec

        Public m_bAutoComplete As Boolean
        Public m_bAutoDelivery As Boolean
        Public m_bDontSendEDI As Boolean
        Public m_bLocked As Boolean
        Public m_bPosted As Boolean
        Public m_dDiscount As Double
        Public m_dNett As Double
        Public m_dVat As Double
        Public m_iChargeDateDay As Integer
        Public m_iChargeDateMonth As Integer
        Public m_iChargeDateYear As Integer
        Public m_iExpectedDateDay As Integer
        Public m_iExpectedDateMonth As Integer
        Public m_iExpectedDateYear As Integer
        Public m_iHttpStatusCode As Integer
        Public m_iOrderDateDay As Integer
        Public m_iOrderDateMonth As Integer
        Public m_iOrderDateYear As Integer
        Public m_lDeliveryNum As Long
        Public m_lEDIConfirmCode As Long
        Public m_szClerkName As String
        Public m_szComments As String
        Public m_szEDIComment As String
        Public m_szField1 As String
        Public m_szField2 As String
        Public m_szField3 As String
        Public m_szField4 As String
        Public m_szLocation As String
        Public m_szOrderNo As String
        Public m_szOrderType As String
        Public m_szPurNo As String
        Public m_szSupplier As String
        Public m_szToLocation As String
    End Class

    Public Class cPLUNutritionRec

        Public m_dAdultRDI As Double
        Public m_dPer100g As Double
        Public m_dQty As Double
        Public m_dReferenceIntakePerc As Double
        Public m_iNutItem As Integer
        Public m_szDescription As String
    End Class

    Public Class cPluStockLevelBreakDown

        Public m_dQty As Double
        Public m_dSKSize As Double
        Public m_szProdDesc As String
        Public m_szSKUnit As String
    End Class

    Public Class cPluStockResult

        Public m_arrStockBreakDown As cPluStockLevelBreakDown()
        Public m_szLocationDesc As String
        Public m_szPluDesc As String
    End Class

    Public Class cPosLinkWastageResult

        Public m_bAlreadyProcessing As Boolean
        Public m_bError As Boolean
        Public m_lWastageNo As Long
        Public m_szError As String
    End Class

    ''' <summary>
    ''' The quantity m_lQty is a whole Long, while m_dWeight and the value fields are Double, so
    ''' fractional amounts can be carried only by the Double fields.
    ''' </summary>
    Public Class cPosLinkWastageRow

        Public m_dModifierFactor As Double
        Public m_dRetailPrice As Double
        Public m_dTotalVal As Double
        Public m_dWeight As Double
        Public m_iModifierNo As Integer
        Public m_lCategory As Long
        Public m_lClerkNo As Long
        Public m_lOffset As Long
        Public m_lPriceLevel As Long
        Public m_lQty As Long
        Public m_lReasonCode As Long
        Public m_szComments As String
        Public m_szDesc As String
        Public m_szManager As String
        Public m_szType As String
    End Class

    Public Class cPreSalesBookingResult

        Public m_eErrorCode As eNumErrorStatus
        Public m_szError As String
    End Class

    Public Class cPreSalesDetail

        Public m_dTotalValue As Double
        Public m_dTotalValueUsed As Double
        Public m_dUpgradeValue As Double
        ''' <summary>
        ''' Defaults to eFunction, which is 0 because enumPreSalesItemType sets no values and
        ''' eFunction comes first.
        ''' </summary>
        Public m_eItemType As enumPreSalesItemType
        Public m_iQty As Integer
        Public m_lID As Long
        Public m_lOffset As Long
        Public m_lUpgradeOffset As Long
    End Class

    Public Class cPreSalesHeader

        Public m_bAllowPartialTrans As Boolean
        Public m_bHasUpgradeItems As Boolean
        Public m_bIsCompleted As Boolean
        ''' <summary>
        ''' The party and departure moments are Date fields, while m_iTimeFrom and m_iTimeTo are
        ''' plain Integers whose unit the type does not fix.
        ''' </summary>
        Public m_dtDepartDateTime As Date
        Public m_dtPartyDateTime As Date
        Public m_iNoInParty As Integer
        Public m_iTimeFrom As Integer
        Public m_iTimeTo As Integer
        Public m_lPriceLevel As Long
        Public m_lSeatingArea As Long
        Public m_szBookingRef As String
        Public m_szFirstName As String
        Public m_szLastName As String
    End Class

    Public Class cProdNutRec

        Public m_dQty As Double
        Public m_szDescription As String
    End Class

    Public Class cProductNutritionRec

        Public m_arrNutRecs As cProdNutRec()
        Public m_arrRecs As cNutritionInfoRec()
        Public m_szDescription As String
    End Class

    Public Class cProductUpdateRec

        ''' <summary>
        ''' eStockLineType numbers eBarCode as 0 and eItem as 1, so an unset m_eItemType reads
        ''' eBarCode.
        ''' </summary>
        Public m_eItemType As eStockLineType
        Public m_iLineNo As Integer
        Public m_iProdCat As Integer
        Public m_lProdNo As Long
        Public m_szBarCode As String
        Public m_szLocation As String
    End Class

    Public Class cReasonCodesRec

        ''' <summary>
        ''' Description and m_szDescription are two separate fields. Setting one leaves the other
        ''' Nothing, so a reader must know which one the sender filled.
        ''' </summary>
        Public Description As String
        Public m_lCodeNo As Long
        Public m_szDescription As String
        Public m_szItemData As String
    End Class

    Public Class cRemovePaidInPaidOutResult
    End Class

    Public Class cReportingAdjustmentsRec

        Public m_iVoucherSystem As Integer
        Public m_lLineNum As Long
        Public m_szDescription As String
        Public m_szVoucherCode As String
    End Class

    Public Class cReportingCardTypeRec

        Public m_iCardType As Integer
        Public m_lLineNum As Long
        Public m_szCardNo As String
        Public m_szCardNoHash As String
    End Class

    Public Class cReportingCustomerRec

        Public m_dTotalValue As Double
        Public m_iItemType As Integer
        Public m_lCustomerNo As Long
        Public m_lLineNum As Long
        Public m_lManagerOveride As Long
        Public m_szCardNoHash As String
        Public m_szCardNoUsed As String
        Public m_szDescription As String
    End Class

    Public Class cReportingFiscalRec

        Public m_iCorrectionType As Integer
        Public m_iDocumentType As Integer
        Public m_iItemType As Integer
        Public m_lDocumentBookDate As Long
        Public m_lLineNum As Long
        Public m_lPositionNumber As Long
        Public m_szDocumentGuid As String
        Public m_szDocumentId As String
        Public m_szDocumentNumber As String
        Public m_szFiscalDocumentNumber As String
        Public m_szStoreNumber As String
        Public m_szTerminalNumber As String
    End Class

    Public Class cReportingMediaRec

        Public m_bIsChange As Boolean
        Public m_dMediaBaseValue As Double
        Public m_dRefundMediaBaseValue As Double
        Public m_dRefundValue As Double
        Public m_dTotalValue As Double
        Public m_iMediaNo As Integer
        Public m_iQty As Integer
        Public m_iVoucherSystem As Integer
        Public m_lLineNum As Long
        Public m_szCardNoHash As String
        Public m_szDescription As String
        Public m_szReference As String
        Public m_szVoucherCode As String
    End Class

    Public Class cReportingOthersRec

        Public m_dRefundValue As Double
        Public m_dTotalValue As Double
        Public m_iItemType As Integer
        Public m_iQty As Integer
        Public m_iReasonCode As Integer
        Public m_iRefundQty As Integer
        Public m_lLineNum As Long
        Public m_lOffset As Long
        Public m_szDescription As String
    End Class

    Public Class cReportingPlusDiscRec

        Public m_bIsServiceCharge As Boolean
        Public m_dRefundValue As Double
        Public m_dTotalValue As Double
        Public m_lAdjustmentLineNum As Long
        Public m_lAdjustmentNo As Long
    End Class

    Public Class cReportingPlusTaxRec

        Public m_dAddOnValue As Double
        Public m_dNonAddValue As Double
        Public m_dRefund_AddOnValue As Double
        Public m_dRefund_NonAddOnValue As Double
        Public m_iTaxNo As Integer
    End Class

    Public Class cReportingPlusRec

        ''' <summary>
        ''' Per-line discount and tax rows nest here. Each cReportingPlusDiscRec names an adjustment
        ''' by m_lAdjustmentNo and m_lAdjustmentLineNum, and each cReportingPlusTaxRec carries an
        ''' m_iTaxNo.
        ''' </summary>
        Public m_arrPLUDisc As cReportingPlusDiscRec()
        Public m_arrPLUTax As cReportingPlusTaxRec()
        Public m_bIsCondiment As Boolean
        Public m_dAdjustmentsValue As Double
        Public m_dCompValue As Double
        Public m_dDRSValue As Double
        Public m_dRefundValue As Double
        Public m_dServiceChargeValue As Double
        Public m_dSetMenuAdjustments As Double
        Public m_dSetMenuDeduction As Double
        Public m_dStockQty As Double
        Public m_dTaxAddOnValue As Double
        Public m_dTaxNonAddValue As Double
        Public m_dTotalValue As Double
        Public m_dWeight As Double
        Public m_iDRSCat As Integer
        ''' <summary>
        ''' m_iLinkedLineNum is an Integer while m_lLineNum is a Long, so a linked line number above
        ''' 2,147,483,647 cannot be stored here.
        ''' </summary>
        Public m_iLinkedLineNum As Integer
        Public m_iManagerOveride As Integer
        Public m_iModifierNo As Integer
        Public m_iPriceLevel As Integer
        Public m_iQty As Integer
        Public m_iRefundQty As Integer
        Public m_iSeatingArea As Integer
        Public m_lLineNum As Long
        Public m_lPluNo As Long
        Public m_szDescription As String
    End Class

    Public Class cReportingTransRec

        Public m_dTotal As Double
        ''' <summary>
        ''' The sale time is kept as year, month, day, hour and minute Integers with no seconds
        ''' part, so two sales in the same minute have identical time fields.
        ''' </summary>
        Public m_iSalDateDay As Integer
        Public m_iSalDateHour As Integer
        Public m_iSalDateMin As Integer
        Public m_iSalDateMonth As Integer
        Public m_iSalDateYear As Integer
        Public m_iTrackType As Integer
        Public m_iTransPos As Integer
        Public m_lTrackOffset As Long
        Public m_lTransID As Long
        Public m_lTransNo As Long
        Public m_szOrderNo As String
        Public m_szTransactionGUID As String
    End Class

    Public Class cSendBillTransactionResult

        Public m_bError As Boolean
        Public m_szError As String
    End Class

    Public Class cServiceTestResult

        ''' <summary>
        ''' Company and location each get their own status and message. Both statuses default to 0,
        ''' which is eNumErrorStatus.OK, and both Booleans default to False.
        ''' </summary>
        Public m_bTillIsAuthed As Boolean
        Public m_bWebServiceCredentialsValid As Boolean
        Public m_eCompanyError As eNumErrorStatus
        Public m_eLocationError As eNumErrorStatus
        Public m_szCompanyError As String
        Public m_szLocationError As String
        Public m_szVersion As String
    End Class

    Public Class cStockCountRec

        ''' <summary>
        ''' A count holds its lines in m_arrItems. Each cStockLineRec carries RU and SK size, count
        ''' and unit fields plus its eStockLineType.
        ''' </summary>
        Public m_arrItems As cStockLineRec()
        Public m_lCategory As Long
        Public m_szLocation As String
    End Class

    Public Class cStockLineRec

        Public m_dRUCount As Double
        Public m_dRUSize As Double
        Public m_dSKCount As Double
        Public m_dSKSize As Double
        Public m_eLineType As eStockLineType
        Public m_iCat As Integer
        Public m_iLineNo As Integer
        Public m_iSubCat As Integer
        Public m_lProdNum As Long
        Public m_szRUUnit As String
        Public m_szSKUnit As String
    End Class

    Public Class cStockTakerLogonResult

        ''' <summary>
        ''' Defaults to eNone, the only named member of eNumStockTakerErrorCodes, at 0.
        ''' </summary>
        Public m_eErrorCode As eNumStockTakerErrorCodes
        Public m_szError As String
        Public m_szToken As String
    End Class

    Public Class cStockTakerNextNoResult
    End Class

    Public Class cStockTaker_GetOrderResult
    End Class

    Public Class cStockTaker_GetOrdersResult
    End Class

    Public Class cStockTaker_GetStockDataResult
    End Class

    Public Class cStockTaker_SendOrderResult

        Public m_bError As Boolean
        Public m_szError As String
    End Class

    Public Class cStockTaker_SendProductUpdatesResult

        Public m_bError As Boolean
        Public m_szError As String
    End Class

    Public Class cStockTaker_SendStockCountResult

        Public m_bError As Boolean
        Public m_szError As String
    End Class

    Public Class cTaBreakInOutResult

        Public m_bError As Boolean
        ''' <summary>
        ''' eBreakInBreakOutMode gives the values 1 and 2 two names each, so eBreakIn compares equal
        ''' to Break_In and either spelling can be used.
        ''' </summary>
        Public m_eMode As eBreakInBreakOutMode
        Public m_iBreakInDay As Integer
        Public m_iBreakInHour As Integer
        Public m_iBreakInMin As Integer
        Public m_iBreakInMonth As Integer
        Public m_iBreakInSec As Integer
        Public m_iBreakInYear As Integer
        Public m_iBreakOutDay As Integer
        Public m_iBreakOutHour As Integer
        Public m_iBreakOutMin As Integer
        Public m_iBreakOutMonth As Integer
        Public m_iBreakOutSec As Integer
        Public m_iBreakOutYear As Integer
        Public m_lJobCode As Long
        Public m_szEmployeeID As String
        Public m_szEmployeeName As String
        Public m_szError As String
    End Class

    Public Class cTimeAttendanceRec

        ''' <summary>
        ''' Breaks and job codes nest as arrays of cBreakInBreakOutRec and cReasonCodesRec, both
        ''' Nothing until assigned. m_dtTimeOn and m_dtTimeOff are Date values, so when unset they
        ''' hold Date.MinValue rather than Nothing.
        ''' </summary>
        Public m_arrBreaks As cBreakInBreakOutRec()
        Public m_arrJobCodes As cReasonCodesRec()
        Public m_bCommsError As Boolean
        Public m_bUpdated As Boolean
        Public m_bWasNotClockedOFF As Boolean
        Public m_dtTimeOff As Date
        Public m_dtTimeOn As Date
        ''' <summary>
        ''' Starts at 0, which eLogonLogOffType names both eError and [Error], so a record nobody
        ''' filled in reads as an error state.
        ''' </summary>
        Public m_eCurrentType As eLogonLogOffType
        Public m_ID As Long
        Public m_iOnEcr As Integer
        Public m_lClerkID As Long
        Public m_lDataBaseID As Long
        Public m_lJobCode As Long
        Public m_lSession As Long
        Public m_szEmployeeCode As String
        Public m_szEmployeeID As String
        Public m_szEmployeeName As String
        Public m_szErrorDesc As String
        Public m_szJobDescription As String
        Public m_szLocation As String
    End Class

    Public Enum eApplicationType
        PosLinkStockTaker
    End Enum

    Public Enum eBreakInBreakOutMode
        eNone = 0
        Break_In = 1
        Break_Out = 2
        eBreakIn = 1
        eBreakOut = 2
    End Enum

    Public Enum eLogonLogOffType
        eError = 0
        eLogOff = 1
        eLogon = 2
        ''' <summary>
        ''' [Error] is bracketed because Error is a Visual Basic keyword; it shares the value 0 with
        ''' eError.
        ''' </summary>
        [Error] = 0
    End Enum

    Public Enum eNumCompanyResult
        IsOK = 0
        CompanyNotExistsInEpos = 1
        ErrorOccurred = 2
    End Enum

    ''' <summary>
    ''' Five names share 0, while [Error] is 1 and HandledError is 2. Comparisons work with any
    ''' alias, but ToString on 0 may return any of the five names, so match on the value rather than
    ''' its text. Enum.Parse accepts every one of the names.
    ''' </summary>
    Public Enum eNumErrorStatus
        eNoError = 0
        eOK = 0
        ErrorNone = 0
        NoError = 0
        OK = 0
        [Error] = 1
        HandledError = 2
    End Enum

    Public Enum eNumPosLinkCommands
        ePaidInRecalled
        ePaidOutRecalled
    End Enum

    ''' <summary>
    ''' A class, not an enum, despite its prefix. Because it inherits EOD_RESPONSE, an instance can
    ''' be passed wherever EOD_RESPONSE is expected.
    ''' </summary>
    Public Class eNumReturnStatus
        Inherits EOD_RESPONSE

        Public m_szMessage As String
    End Class

    Public Enum eNumSalesErrorStatus
        eError
    End Enum

    ''' <summary>
    ''' Members with no value set are numbered from 0 in declaration order, so reordering them
    ''' changes each member's number.
    ''' </summary>
    Public Enum eResendDataType
        eJournal
        eSales
    End Enum

    Public Enum eStockLineType
        eBarCode
        eItem
    End Enum

    Public Enum eStockTakerFileType
        None = 0
    End Enum

    ''' <summary>
    ''' Every value is set explicitly, 0 to 3, so reordering these lines changes nothing.
    ''' </summary>
    Public Enum eTAMode
        eNone = 0
        eClockOff = 1
        eClockOn = 2
        eStatus = 3
    End Enum

    Public Enum eTransactionQuery
        eTransNo
        OrderNumber
        PepperOrderID
        TransactionNumber
    End Enum

    Public Enum enumClerkDataType
        eClerkID
        eEmployeeCode
        ID
    End Enum

    Public Enum enumNutSystem
        cbUK
    End Enum

    ''' <summary>
    ''' Eight members, numbered 0 to 7 in order, from eFunction at 0 through eTaxCode at 7.
    ''' </summary>
    Public Enum enumPreSalesItemType
        eFunction
        eMedia
        ePLU
        ePreSalesBookingItem
        ePreSalesHeader
        ePreSalesPayment
        eSvcCharge
        eTaxCode
    End Enum

    Public Enum eNumStockTakerErrorCodes
        eNone = 0
    End Enum

End Namespace
