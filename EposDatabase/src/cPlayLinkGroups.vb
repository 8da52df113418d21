Public Class cPlayLinkGroups
    Inherits cRecordset

    Public Class cPlayLinkGroupsRec

        Public Enum eDepositType
            eNone
            eAmount
            ePercentage
            ePercentageAmount
            eQty
        End Enum

    End Class

End Class
