Public Class cPluStockRec

    Public m_bEnablePluCountdown As Boolean
    Public m_bPhohibitSaleBelowZero As Boolean
    Public m_dPluCountDownQty As Double
    Public m_dtExpire As Date
    Public m_lOffset As Long

    Public Enum eNumCountDownType
        CountDown
        CountDownGroup
        eAdjustment
        eCDGROUP
        eGroup
        eGroupCountDown
        eGroupNo
        ePLu
        ePluCountDown
        ePLUCountDownGroup
        ePLUOnly
        eStandard
        Group
        Group_1
        Plu
        Plu_0
        StockPurchasedCountDown
    End Enum

End Class
