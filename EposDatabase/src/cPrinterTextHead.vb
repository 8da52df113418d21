Public Class cPrinterTextHead
    Inherits cRecordset

    Public Enum eNumTextType
        eNone
        AgeRestriction
        cf_ReportText_BodyText
        DepositStatementLines
        eAddVatNo
        eCCTerms
        eClockedOn
        eClockedOnKP
        eClockOffFooter
        eDeliveryHeader
        eEFTReceiptFooter
        eEFTReceiptHeader
        eEFTReceiptRegistered
        eFooter
        eFooterText
        eFromTo
        eHeading
        eHeadingOfflineBill
        eKPClockOff
        eKPDeliveryHeader
        eKPFooter
        eKPHeading
        eKPOrderListHeader
        eKPSubHead
        eKPTailor
        eKVHeading
        ePreCheckHeader
        ePrintTotals
        ePromoText
        eReceiptFooter
        eReceiptHeader
        eReceiptRegistered
        eReportHead
        eSubHead
        eTailor
        FeedBack
        GratuityMerchant
        Loyalty
        ManagerOverride
        PLUNutritionFoot
        PLUNutritionHead
        Refund
        SignatureBill
        Tax
        TransCode
    End Enum

End Class
