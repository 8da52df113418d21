Public Class cUDPSender

    Public Event DataRecieved(ByVal sender As Object, ByVal e As UDPSenderEventArgs)
    Public Event RunJobComplete(ByVal sender As Object, ByVal e As RunJobEventArgs)

    Public Class RunJobEventArgs
        Inherits EventArgs
    End Class

    Public Class UDPSenderEventArgs
        Inherits EventArgs
    End Class

    Public Enum eIRCJobTypes
        BroadCast
        BroadcastIPAddress
        ClerkLogoff
        DisableEnableItem
        eGetStockLinkUpdatesNow
        eHelpCall
        eHelpCallAnswered
        eHelpCallCancel
        eMediaExchRate
        ePluDisabled
        eRunEOD
        eSetClerkSettings
        eSetCountDownStockQty
        eSetECRConfig
        eTableWaitTime
        eToggleTimedEvent
        ExternalStockURL
        IR_ScanForVLans
        OLIR
        PassClerkDevice
        PluStockUpdate
        SendKioskRedirect
        SetClerkPin
        SetDisabledResult
        SetPluStockQty
    End Enum

End Class
