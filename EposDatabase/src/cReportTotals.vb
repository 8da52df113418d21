Public Class cReportTotals
    Inherits cRecordset

    Public Class cReports
    End Class

    Public Class cReportTotalsDatabaseRec
    End Class

    Public Class cReturnedTotalsResult

        Public m_dQty1 As Double
        Public m_dStockQty1 As Double
        Public m_dValue1 As Double
        Public m_dWeight1 As Double
        Public m_szError As String

    End Class

    Public Class cTimeBandArray

        ' 003 names no member of this enum: it holds only the zero value.
        Public Enum eBandIntervals
            None
        End Enum

    End Class

    Public Enum eFunctionCounts
        eCorrectionAfterStore
        eCorrections
        eCovers
        eEftCashBack
        eEftGratuity
        eFloat
        eNoSales
        eNoTraining
        eOnAccount
        ePaidOuts
        eRefundBackToStock
        eRefunds
        eRemoveServiceCharge
        eServiceCharges
        eTips
        eTransCounts
        eVoidTrans
    End Enum

    Public Enum eNumMainOffsetTypes
        ADJUSTMENTS
        AGEVERIFY_PASS_FAIL
        CID
        CLERK
        e_NumOffset_Adjustments
        e_NumOffset_Age
        e_NumOffset_CID
        e_NumOffset_Clerk
        e_NumOffset_DRS
        e_NumOffset_FunctionKeys
        e_NumOffset_GT
        e_NumOffset_Hour
        e_NumOffset_Interval
        e_NumOffset_MajorGroup
        e_NumOffset_ManagerOnly_SelectClerk
        e_NumOffset_Media
        e_NumOffset_Modifier
        e_NumOffset_PLU
        e_NumOffset_PLULevel
        e_NumOffset_PrimaryGroups
        e_NumOffset_Reason_Coupons
        e_NumOffset_Reason_Exception
        e_NumOffset_Reason_ForcedEmployeeLogout
        e_NumOffset_Reason_ManagerOverride
        e_NumOffset_Reason_NoSales
        e_NumOffset_Reason_PostVoids
        e_NumOffset_Reason_Rain
        e_NumOffset_Reason_Refund
        e_NumOffset_Reason_Transfer
        e_NumOffset_ResGuestType
        e_NumOffset_SalesGroup
        e_NumOffset_SeatingArea
        e_NumOffset_Tax
        e_NumOffset_TaxGroup
        e_NumOffset_TimeBands
        eNotUsed
        FUNCTIONCOUNTS
        GT
        HOUR
        HOURS
        MAJORGROUP
        MEDIA
        MODIFIER
        PLUS
        PRICELEVELSOLD
        SALESGROUP
        TAXRATES
        TIMEZONES
    End Enum

    Public Enum eNumReports
        BOOTS_WKANALYSIS
        BOOTSSTAFFDISCOUNT
        Cash
        CASH_LIFT
        CASH_LIFT_TTL
        DEP_WITH_DRAW
        DEP_WITH_DRAW_ALL
        DISCOUNTS
        DISCOUNTS_ALL
        DOWNLOADRECON
        DOWNLOADRECON_ALL
        eCashDec
        eCustomCashDec
        eEnterFloat
        eEnterFloatClerk
        eMediaSales
        EOD_2_SUM_PRN
        eOpenTracks
        FOOD_ANALYSIS
        FOOD_ANALYSIS_ALL
        MediaBalanceValueWithoutCashlessTips
        MediaCashIn
        MEMBER_DETAILS
        NOTES_S_TCDEP_WD_REPORT
        NOTES_S_TCDEP_WD_REPORT_ALL
        NOTES_SP1100_TCDEP_WD_REPORT
        NOTES_SP1100_TCDEP_WD_REPORT_ALL
        PAID_IN_OUT
        PAYMENT_TYPES
        PAYMENT_TYPES_ALL
        PENDING_SALES
        Plu
        Sales
        SHIFTCASH_WCARDS
        SHIFTCASH_WCARDS_ALL
        SHIFTCASH_WCARDS_NET_PRN
        SHIFTCASH_WCARDS_NET_PRN_ALL
        STAFFDISCOUNT_ONACCOUNT
        StockWeighReport
        SURCHARGES
        SURCHARGES_ALL
        TCDEP_WD_REPORT
        TCDEP_WD_REPORT_ALL
        TrackReport
        Weighing
    End Enum

    Public Enum eNumStockNetCommands
        CASHOFFTABLERECORD
        eBreakInOut
        eClockOff
        eClockOn
        eLogEOD
        enCmd63
        eTa
        LiveStoreFailureLogged
        UpdateClerk
    End Enum

End Class
