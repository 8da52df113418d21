Public Class cTimedEventRec

    Public Enum eEventTypes
        AgeEvery
        AgeOverride
        eKPKvConsolidation
        ePLU
        eSchCashFloat
        eSchDayEnd
        eTimedDisablePLU
        GlobalPriceLevel
        RefusalCounter
        SelectPriceLevel
        SetPriceByDefault
    End Enum

End Class
