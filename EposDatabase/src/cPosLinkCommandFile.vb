Public Class cPosLinkCommandFile

    Public Enum eNumPosLinkCommands
        eEndOfSessionSend
        EFTInfo
        ePaymentSenseCloudInterface
        HostDataDump
        PoleStatus
        PosLink_Cmd_Exchange_Rates
    End Enum

End Class
