''' <summary>
''' Holds one enum of sort-order values, several of which share a value under two names.
''' </summary>
Public Class clsCompareFileInfo

    Public Enum eSortOrder
        eNone
        None = eNone
        AgeOldestToNewest = 2
        Ascending
        DateAsc
        DcreationTime
        eAscending = Ascending
        ''' <summary>
        ''' eDate is set to 7 because eAscending takes Ascending's 3, so members after it run 8 to
        ''' 15.
        ''' </summary>
        eDate = 7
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
