Public Class cTransactionItems

    Public Class cLoyaltyInfo

        Public Class cCounterResult
        End Class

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
