' Defines the media types as an enumeration with no explicit values, so each member takes the next
' integer from 0 in the order written, and inserting or reordering a member shifts the value of
' every member after it.
Partial Public Class cSalesBroadcast

    Public Enum eNumMediaTypes
        eAccountSale
        eCard
        eCardAccount
        eCash
        eDirectPayment
        eExact
        eFaultsModern
        eFoReList
        eGems
        eGiftVoucher
        eLexEGiftVoucher
        eLoggedPayment
        eLoyalty_Points_Redeem
        eMagCard
        eMultiOrder
        eNhsVoucher
        eNonVatableSale
        eOpenAccount
        eOtherCurrency
        ePaintCard
        ePaymentOnAccount
        ePettyCash
        ePicknPay
        ePlayLinkVoucher
        ePoints
        ePoundBreakdown
        eProvidore
        eSmallCoinOut
        eWebOrders
        eWriteOff
        Loke
        MobilePayment
        Pepper
        PepperManualCheckinID
        PepperQRCode
    End Enum

End Class
