Public Class cTrackingMaster
    Inherits cRecordset

    Public Class cDeleteTrackResult
    End Class

    Public Class cFindTrackResult
    End Class

    Public Class cMakeBackupTracksLiveResult
    End Class

    Public Enum eNumTrackingType
        eBackup
        eFloatEmpty
        ePosLinkTrack
    End Enum

    Public Enum eTrackType
        eTrackTable
    End Enum

End Class
