Public Class cRoomSiteIdsDetail
    Inherits cRecordset

    Public Enum enumCommsMode
        CM_COMPORT
        CM_HTTP
        CM_TCPIP
        DriverPassThrough
        enSiteSetupSerialEPos
        enSiteSetupSerialEthernet
        enWebService
        eWebServices1
        SoapHttp
    End Enum

    Public Enum enumRoomsSystem
        eNone
        AccuRate
        AurenaRooms
        CafeX
        eC3
        eExternalDeviceUniversal
        eFidelio
        eGuestLine_Interface
        eGuestWare
        eHighLevelSoftware
        eKinetics
        eLochsGlens
        eManual
        eMews
        eMews_WebService
        enExternalDevice
        enNone
        eOpera
        eOracleHotel
        ePros_UK_Ltd
        eRezlynx
        eRezlynx_Web_Service_Hotels
        eRezLynxCanada
        eRoomsByRef
        eRoomsSystemHighLevelSoftware
        eRoomsSystemiCare
        eRoomsSystemMews
        eRoomsSystemnWay
        eRoomsSystemPrimaRoommate
        eRoomsSystemRezlynx
        eRoomsSystemWelcomeSystems
        eShiji
        eSHL
        eTelvoLio
        eTelvoLioRooms
        eWelcome
        eWelcomeSystems_Rooms
        eWelcomeSystemsHotel
        Fias
        Hrs
        Innkeeper
        IntershopUSA
        NRS_KIRSOFT
        NRS_OXIWEBDIRECT
        NRS_TOASTFXC
        o2Bomba_Rcl
        o2Bomba_RclV2
        RezLynx
        RoomsCalypso
        RS_FREEDOM
        RS_HLS
        RS_NEWMEWS
        RS_PROTEL_SOCKET
        RS_REZLYNX
        RS_VERTICAL
        TelvoLio
        Welcome
    End Enum

    Public Enum eRoomsItemSummary
        ePostToMajorGroup
        ePostToMediaGroup
        ePostToOffset
        ePostToPrimaryGroup
        ePostToSalesGroup
        eROSDetail
    End Enum

End Class
