Public Class cAdjustMentGroupsDetailRec

    Public Enum enumLinkType
        eLinkMajor
        eLinkPlu
        eLinkSales
        MajorGroup
        Plu
        SalesGroup
    End Enum

End Class
