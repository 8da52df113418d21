Public Class cTransactionItems

    Public Class cLoyaltyInfo

        Public Class cCounterResult
        End Class

        Public Class cPointsRewardRec
        End Class

        Public Class cStampRec
        End Class

        Public Enum eApplyTypes
            ePrompt
            eStart
        End Enum

        Public Enum eDateTypes
            Days
            eAfterLastOccurancePlus
            eDates
            eLastOccurance
            ePrePurchase
            eSinceMidnight
            Months
            Period
            Weeks
            Years
        End Enum

        Public Enum eNumSchemeType
            eNone
            Unknown
            eBarcodeReduction
            eCash
            eCashFreeSpend
            eDays
            eMultiStampSchemeType
            eNoLoyaltyScheme
            ePMS
            ePoints
            eRewardPoints
            eSchemeCentral
            eSpend_over_X
            eStamps
            eStreet_cred_Points
            Matrix
            SB360
            SpentToPoints
            TPS
        End Enum

    End Class

End Class
