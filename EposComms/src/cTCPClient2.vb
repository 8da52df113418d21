Public Class cTCPClient2

    Public Class TrackResult
    End Class

    Public Class cCashDecRequiredResult
    End Class

    Public Class cChangeTransactionGUIDResult
    End Class

    Public Class cGetAdvancedPLUOpeningBalances
    End Class

    Public Class cGetAdvancedPLUStockQtyResult
    End Class

    Public Class cGetInstoreTransactionResult
    End Class

    Public Class cGetKioskTransactionResult
    End Class

    Public Class cGetRandomCodesResult
    End Class

    Public Class cGetReceiptsListResult
    End Class

    Public Class cGetReportFileResult
    End Class

    Public Class cGetTrackForBillPrintResult
    End Class

    Public Class cInStoreOrdersTillRec
    End Class

    Public Class cInitTerminalResult
    End Class

    Public Class cKioskOrdersTillRec
    End Class

    Public Class cOpenPortResult
    End Class

    Public Class cPlayLinkCheckinRec
    End Class

    Public Class cPostToRoomResult
    End Class

    Public Class cRemoveWaitingListResult
    End Class

    Public Class cRoomInfoResult
    End Class

    Public Class cSetAdvancedPLUStockQtyData

        Public Class cAdvancePLUStockItem
        End Class

        Public Enum ePLUItemType
            Adjustment
            ePlu
            PLUAlternativePSI
            PriceLookupCode
            Wasted
        End Enum

    End Class

    Public Class cSetTrackOwnerResult
    End Class

    Public Class cSteltronicOrdersTillRec
    End Class

    Public Class cStoreTrackResult

        Public Enum eNumErrorCodes
            eErrorNone
            eFailed
            eOK
            eStoreLocalModifiedLocally
            eSucess
        End Enum

    End Class

    Public Class cUpdateInStoreOrderResult
    End Class

    Public Class cUpdateKioskOrderResult
    End Class

    Public Class cUpdatePlayLinkRecordResult
    End Class

    Public Class cWaitingListTillRec
    End Class

    Public Class cWasteageTillRec
    End Class

    Public Enum eComPortStatus
        eBusy
        eComOpen
        eComPortOpen
        eConnected
        eError
        eNoSuchPort
        eOk
        ePortFailedToOpen
        ePortNotFound
        ePortOpen
        ePortOpened
        ePrinterNotReady
        eTerminalNotfound
        NotInNetwork
        NotInstalled
        OK
        OpenFailure
        PrinterNotReady
    End Enum

    Public Enum eNumTrackResultReturnCodes
        eFound
        eResultAlreadyOpenOnOtherECR
        eResultCantReadFromTrackmasterFile
        eResultGoodResult
        eResultMultipleSuspendedSales
        eResultNoTrackFile
        FAIL
        kMultiEntries
        kTrackAlreadyOpenLocal
        kTrackFound
        kTrackLoginNotAllowed
        kTrackRecordNotFound
        OK
        SUCESS
        UNKNOWN
    End Enum

    Public Enum eTABreakType
        eBreakIn
        eBreakOut
        eNone
    End Enum

    Public Enum eTALogonType
        eAuto
        eClockOff
        eClockOn
        eLogOn
        eLogOnChecked
        eNone
    End Enum

End Class
