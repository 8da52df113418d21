Public Class cTCPServer2

    Public Enum IRCJobTypes
        eKVSDevice
        eSetTableDisabled
        MasterSearch
        ProfileUpdated
        RequestIsNewMaster
        SendBackupTracks
    End Enum

    Public Enum IRCKV2JobTypes
        eInsertOrAddLines2
        eIRCGetKVLink2
        eIRCGetKVS2
        eIRCUpdateDetail2
        eUpdateKitchenVideos2
    End Enum

    Public Class KioskOrderUpdatedEventArgs
        Inherits EventArgs
    End Class

    Public Class TrackUpdatedEventArgs
        Inherits EventArgs
    End Class

End Class
