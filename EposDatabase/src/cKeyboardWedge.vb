''' <summary>
''' Declares four events (buffer cleared, key press, packet received, unhandled data), each with its
''' own event-argument type, plus track and reader-type enumerations. The event-argument classes add
''' nothing to EventArgs, so a handler learns only which event fired and its sender.
''' </summary>
Public Class cKeyboardWedge

    Public Event OnBufferCleared(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event OnKeyPress(ByVal sender As Object, ByVal e As cKeyboardWedge.WedgeKeyPressEventArgs)
    Public Event OnPacketRecieved(ByVal sender As Object, ByVal e As cKeyboardWedge.PacketRecievedEventArgs)
    Public Event OnUnHandledData(ByVal sender As Object, ByVal e As cKeyboardWedge.UnHandledDataEventArgs)

    Public Enum eTrackType
        Track1
        Track2
        Track3
    End Enum

    Public Class PacketRecievedEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' Some names share a number: eNone and none are 1, eUnknown and Unknown 2, BarCode and
    ''' eBarCode 6, and eMagSwipe, Mag1 and Mag2 all 29. A test against any one of them matches the
    ''' same stored value. Members without a value count on from the last set one, so
    ''' eBarCodeScanner = 14 makes eBarReaderType 15.
    ''' </summary>
    Public Enum ReaderTypes
        _NotDefined
        eNone
        eUnknown
        none = eNone
        NotSet = 4
        Unknown = eUnknown
        BarCode = 6
        BarCodeReader
        Biometric
        CardSwipe
        ClerkButton
        Dallas
        e_5LoyaltyQR
        eBarCode = BarCode
        eBarCodeScanner = 14
        eBarReaderType
        eBluetooth
        eCardReaderNFC
        eClear
        eDallasKey
        eDallasKeyOff
        eDallasKeyOn
        eFingerPrint
        eKeyboard
        eKeyboardEntry
        eMagCard
        eMagCardReader
        eMagReaderType
        eMagStripe
        eMagSwipe
        eManual
        eManualEntry
        eMsrMid
        eNoCardType
        eNoDeviceRead
        enotspecifed
        eProximity
        eProximityTag
        eRIFIDCard
        eScanner
        Fargo
        FingerPrint
        Mag1 = eMagSwipe
        Mag2 = eMagSwipe
        Magnetic = 44
        MagTek
        MANENTRY
        MSR
        NoReader
        SCANENTRY
        ScottishIntervetCard
        UnknownType
        Verifone
    End Enum

    Public Class UnHandledDataEventArgs
        Inherits EventArgs
    End Class

    Public Class WedgeKeyPressEventArgs
        Inherits EventArgs
    End Class

End Class
