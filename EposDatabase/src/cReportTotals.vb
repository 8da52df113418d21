Public Class cReportTotals

    Public Class cReports
    End Class

    Public Class cReportTotalsDatabaseRec
    End Class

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

End Class
