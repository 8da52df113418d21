Public Class cTAClerkStatus

    Public Class cTAClerkStatusRec

        Public Enum eStatus
            eClkOn
            eClockedOff
            eClockedOn
            eUnknown
        End Enum

    End Class

End Class
