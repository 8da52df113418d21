Public Class cTrackingMaster
    Inherits cRecordset

    Public Class cDeleteTrackResult

        Public m_bOK As Boolean
        Public m_szError As String

    End Class

    Public Class cFindTrackResult

        Public m_bError As Boolean
        Public m_bFound As Boolean
        Public m_szError As String

    End Class

    Public Class cMakeBackupTracksLiveResult

        Public m_bError As Boolean
        Public m_szError As String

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
