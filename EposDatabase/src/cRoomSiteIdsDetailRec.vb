''' <summary>How a rooms site is reached and posted to: a row of RoomSiteIdDetail.</summary>
Public Class cRoomSiteIdsDetailRec

    ''' <summary>
    ''' This is the key the shared cache in cRoomSiteIdsDetail files the record under.
    ''' </summary>
    Public m_lSiteID As Long
    Public m_lFlags1 As Long

    ''' <summary>
    ''' Read by casting the GuestLineHeaderFormat column: 0 is eAdds_Pos_Number and 1 is
    ''' eKeeps_Whole_Text.
    ''' </summary>
    Public Enum eGuestlineHeaderFormat
        eAdds_Pos_Number
        eKeeps_Whole_Text
    End Enum

    ' Bits of the Flags1 column.
    <Flags> Public Enum eNumFlags1
        ''' <summary>
        ''' Each value is a single bit, so they combine; a Flags1 of 5 sets ePostNonZeroOnly and
        ''' ePrintSigRec.
        ''' </summary>
        ePostNonZeroOnly = 1
        ePostToGuestLineHotel = 2
        ePrintSigRec = 4
        eStoredValuePostNettOnly = 8
        PostItemValuesToRoomAfterDiscount = 16
    End Enum

    Public Property RoomsSystem As cRoomSiteIdsDetail.enumRoomsSystem
    Public Property CommsMode As cRoomSiteIdsDetail.enumCommsMode
    Public Property PostingItemMethod As cRoomSiteIdsDetail.eRoomsItemSummary
    Public Property GuestlineHeaderFormat As eGuestlineHeaderFormat
    Public Property TipsPostingCode As Long
    Public Property PaidOutPostingCode As Long
    Public Property ServiceChargePostingCode As Long
    Public Property RoomsPrinter As Long
    Public Property ConnectedToEcr As Long
    Public Property ProfitCentre As Integer
    Public Property DefaultGuestNo As Integer
    Public Property DefaultShiftNo As Integer
    Public Property TimeOut As Integer
    Public Property IPPort As Integer
    Public Property URL As String = String.Empty
    Public Property UserName As String = String.Empty
    Public Property Password As String = String.Empty
    Public Property RoomNoMask As String = String.Empty

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lSiteID = objRs.LongValue("SiteId")
        ' Several column names differ from the property names: Interface feeds RoomsSystem,
        ' PostingMethod feeds PostingItemMethod, DefaultRevenueCentre feeds ProfitCentre, and
        ' RoomNumberMask feeds RoomNoMask.
        RoomsSystem = CType(objRs.IntValue("Interface"), cRoomSiteIdsDetail.enumRoomsSystem)
        CommsMode = CType(objRs.IntValue("CommsMode"), cRoomSiteIdsDetail.enumCommsMode)
        PostingItemMethod = CType(objRs.IntValue("PostingMethod"), cRoomSiteIdsDetail.eRoomsItemSummary)
        GuestlineHeaderFormat = CType(objRs.IntValue("GuestLineHeaderFormat"), eGuestlineHeaderFormat)
        TipsPostingCode = objRs.LongValue("TipsPostingCode")
        PaidOutPostingCode = objRs.LongValue("PaidOutPostingCode")
        ServiceChargePostingCode = objRs.LongValue("ServiceChargePostingCode")
        RoomsPrinter = objRs.LongValue("RoomsPrinter")
        ConnectedToEcr = objRs.LongValue("ConnectedToEcr")
        ProfitCentre = objRs.IntValue("DefaultRevenueCentre")
        DefaultGuestNo = objRs.IntValue("DefaultGuestNo")
        DefaultShiftNo = objRs.IntValue("DefaultShiftNo")
        TimeOut = objRs.IntValue("TimeOut")
        IPPort = objRs.IntValue("IPPort")
        URL = objRs.StringValue("URL")
        UserName = objRs.StringValue("UserName")
        Password = objRs.StringValue("Password")
        RoomNoMask = objRs.StringValue("RoomNumberMask")
        m_lFlags1 = objRs.LongValue("Flags1")
    End Sub

    Public Function GetFlag1(ByVal eFlag As eNumFlags1) As Boolean
        ' With m_lFlags1 = 10 (8 + 2), ePostToGuestLineHotel gives 10 And 2 = 2, so True, while
        ' ePrintSigRec gives 10 And 4 = 0, so False. A combined argument is True when any one of
        ' its bits is set.
        Return (m_lFlags1 And eFlag) <> 0
    End Function

End Class
