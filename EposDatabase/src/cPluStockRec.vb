Public Class cPluStockRec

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
