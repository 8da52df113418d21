Public Class cAdjustMentGroupsDetailCacheRec

    Public Class cBasketStatus
    End Class

End Class
