Namespace EposDataImport

    Public Class EOD_RESPONSE
    End Class

    Public Class cAddMediaVoucherResult
    End Class

    Public Class cAuthTillResult
    End Class

    Public Class cBreakDownRec
    End Class

    Public Class cBreakInBreakOutRec
    End Class

    Public Class cCheckCompanyResult
    End Class

    Public Class cClockOffByIDResult
    End Class

    Public Class cFourthExportResult
    End Class

    Public Class cGetClerkDetailsResult
    End Class

    Public Class cGetCurrencyRatesResult
    End Class

    Public Class cGetCustomerFeedBackIDResult
    End Class

    Public Class cGetInstalledFontsResult
    End Class

    Public Class cGetNutritionResult
    End Class

    Public Class cGetPluStockLevelsResult
    End Class

    Public Class cGetPreSalesHeaderResult
    End Class

    Public Class cGetReceiptResult
    End Class

    Public Class cGetReceiptsListResult
    End Class

    Public Class cGetStockTakerDataResult
    End Class

    Public Class cGetTARecordsResult
    End Class

    Public Class cNutritionInfoRec
    End Class

    Public Class cOrderDetRec
    End Class

    Public Class cOrderHeaderRec
    End Class

    Public Class cPLUNutritionRec
    End Class

    Public Class cPluStockLevelBreakDown
    End Class

    Public Class cPluStockResult
    End Class

    Public Class cPosLinkWastageResult
    End Class

    Public Class cPosLinkWastageRow
    End Class

    Public Class cPreSalesBookingResult
    End Class

    Public Class cPreSalesDetail
    End Class

    Public Class cPreSalesHeader
    End Class

    Public Class cProdNutRec
    End Class

    Public Class cProductNutritionRec
    End Class

    Public Class cProductUpdateRec
    End Class

    Public Class cReasonCodesRec
    End Class

    Public Class cRemovePaidInPaidOutResult
    End Class

    Public Class cReportingAdjustmentsRec
    End Class

    Public Class cReportingFiscalRec
    End Class

    Public Class cReportingPlusDiscRec
    End Class

    Public Class cReportingPlusTaxRec
    End Class

    Public Class cReportingTransRec
    End Class

    Public Class cSendBillTransactionResult
    End Class

    Public Class cServiceTestResult
    End Class

    Public Class cStockCountRec
    End Class

    Public Class cStockLineRec
    End Class

    Public Class cStockTakerLogonResult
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
    End Class

    Public Class cStockTaker_SendProductUpdatesResult
    End Class

    Public Class cStockTaker_SendStockCountResult
    End Class

    Public Class cTaBreakInOutResult
    End Class

    Public Class cTimeAttendanceRec
    End Class

    Public Enum eApplicationType
        PosLinkStockTaker
    End Enum

    Public Enum eBreakInBreakOutMode
        Break_In
        Break_Out
        eBreakIn
        eBreakOut
        eNone
    End Enum

    Public Enum eLogonLogOffType
        eError
        eLogOff
        eLogon
        [Error]
    End Enum

    Public Enum eNumCompanyResult
        CompanyNotExistsInEpos
        ErrorOccurred
        IsOK
    End Enum

    Public Enum eNumErrorStatus
        eNoError
        eOK
        [Error]
        ErrorNone
        HandledError
        NoError
        OK
    End Enum

    Public Enum eNumPosLinkCommands
        ePaidInRecalled
        ePaidOutRecalled
    End Enum

    Public Class eNumReturnStatus
    End Class

    Public Enum eNumSalesErrorStatus
        eError
    End Enum

    Public Enum eResendDataType
        eJournal
        eSales
    End Enum

    Public Enum eStockLineType
        eBarCode
        eItem
    End Enum

    Public Enum eStockTakerFileType
        None
    End Enum

    Public Enum eTAMode
        eClockOff
        eClockOn
        eNone
        eStatus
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

End Namespace
