Public Class clsCompareFileInfo

    Public Enum eSortOrder
        eNone
        None
        AgeOldestToNewest
        Ascending
        DateAsc
        DcreationTime
        eAscending
        eDate
        eDateAscendingFirst
        eLastWriteAsc
        eNameAsc
        eNoOrder
        eOldestFirst
        eSortName_Asc
        eTickAsc
        FileCreationTime
    End Enum

End Class
