''' <summary>The rooms sites' connection and posting details (RoomSiteIdDetail table: a row a site) and their cache.</summary>
Public Class cRoomSiteIdsDetail
    Inherits cRecordset

    ''' <summary>
    ''' One cache is shared by every instance and keyed by site ID. It fills records by opening a
    ''' new cRoomSiteIdsDetail and passing each row to InitFromDatabase. Cache, RemoveCacheRec,
    ''' FindCache and DeleteAllForSiteID all act on this single store.
    ''' </summary>
    Private Shared ReadOnly m_objCache As New cTableCache(Of cRoomSiteIdsDetailRec)(Function() New cRoomSiteIdsDetail, Function(objRec) objRec.m_lSiteID, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("RoomSiteIdDetail")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramRoomSiteIds, .Description = "Room Site ID Details", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "SiteId"
    End Sub

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    ''' <summary>
    ''' objKey is not used; the whole shared cache is cleared, not only that site's record.
    ''' </summary>
    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>
    ''' Reads only from the shared cache by site ID, with no query of the table here.
    ''' </summary>
    Public Function FindCache(ByVal lSiteID As Long) As cRoomSiteIdsDetailRec
        Return m_objCache.Find(lSiteID)
    End Function

    ''' <summary>Lists the rooms systems a site can post to.</summary>
    Public Shared Sub InitInterfaceCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        ' Each enum combo below is filled the same way: StartCombo with an empty text, then
        ' AddEnumItems over the enum type, so the choices follow the enum's members.
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(enumRoomsSystem))
    End Sub

    Public Shared Sub InitCommsModeCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(enumCommsMode))
    End Sub

    Public Shared Sub InitPostingMethodCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        ' These are the choices for the record's PostingItemMethod, which is read from the
        ' PostingMethod column.
        AddEnumItems(objCombo.Items, GetType(eRoomsItemSummary))
    End Sub

    Public Shared Sub InitGuestLineHeaderFormat(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(cRoomSiteIdsDetailRec.eGuestlineHeaderFormat))
    End Sub

    ''' <summary>Lists the terminals a site's serial link can hang off, after "None" (ItemData 0).</summary>
    Public Shared Sub InitEcrCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        ' Call is needed here because a Visual Basic statement cannot begin with New; the
        ' temporary cIRCFile only fills the combo.
        Call New cIRCFile().InitCombo(objCombo, cUsrTxt.Txt("<<NONE>>"), 0, Nothing)
    End Sub

    Public Shared Sub InitParityCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        ' The serial settings combos are filled by ComboBoxEx's own methods and not from this
        ' class's enums.
        objCombo.InitParity()
    End Sub

    Public Shared Sub InitStopBitsCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        objCombo.InitStopBits()
    End Sub

    Public Shared Sub InitDataBitsCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        objCombo.InitDataBits()
    End Sub

    Public Shared Sub InitHandshakeCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        objCombo.InitHandshake()
    End Sub

    ''' <summary>Names the bits of Flags1.</summary>
    Public Shared Sub InitFlagDescriptions(ByVal objFlags As CustomControl.FlagsControl, ByVal iFlagNo As Integer)
        ' The texts follow the order of cRoomSiteIdsDetailRec.eNumFlags1: the first matches
        ' ePostNonZeroOnly (1) and the fifth matches PostItemValuesToRoomAfterDiscount (16). Keep
        ' the two lists in step.
        SetFlagTexts(objFlags, New String() {"Post Non Zero Only", "Post To GuestLine Hotel", "Print Signature Receipt", "Stored Value Post Nett Only", "Post Item Values To Room After Discount"})
    End Sub
    ''' <summary>
    ''' Members take implicit values from 0 in declared order, and the record casts the CommsMode
    ''' column straight to this enum. Inserting or reordering members therefore changes what stored
    ''' numbers mean.
    ''' </summary>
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

    ''' <summary>
    ''' Values run from eNone = 0 in declared order and are read by casting the Interface column, so
    ''' a new system must be added at the end to keep stored values valid.
    ''' </summary>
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

    ''' <summary>
    ''' PostingMethod values depend on this order too: ePostToMajorGroup is 0 and eROSDetail is 5.
    ''' </summary>
    Public Enum eRoomsItemSummary
        ePostToMajorGroup
        ePostToMediaGroup
        ePostToOffset
        ePostToPrimaryGroup
        ePostToSalesGroup
        eROSDetail
    End Enum

    Public Function DeleteAllForSiteID(ByVal lSiteID As Long) As Boolean
        ' The shared cache is cleared before the delete, and even when the delete fails, so no
        ' cached record of the removed site is left behind.
        m_objCache.Clear()
        Return Query("DELETE FROM " & TableName & " WHERE SiteId=@p0", False, lSiteID)
    End Function

End Class
