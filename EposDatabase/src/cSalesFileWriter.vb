Public Class cSalesFileWriter

    Public Enum eNumType
        CS_IP
        EAGLEEYE
        eChkINOUT
        eClerkMessageResponse
        eCustomerFilesPending
        eICSaleFile
        eLedgerTransaction
        eLoyaltyFile
        eOrderExportFile
        ePlayLink
        ePlayLinkBookings
        ePlaytechNeonTransData
        ePresetCollectionTimes
        eWebOrderStatusChange
        FailedVouchers
        NewCustomers
        PLAYTECH_NEON
        PLAYTECH_VOUCHER
        PLink_UPD
        PosLink
        SpecialRecordType
        STOCKNET
        THANKQ
    End Enum

End Class
