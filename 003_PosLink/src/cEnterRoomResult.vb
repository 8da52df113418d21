''' <summary>
''' Carries the outcome of a room entry or lookup: error and cancel state, room, site, area, folio
''' and booking identifiers, guest details, balances, credit limit and request settings. RoomNo,
''' SiteID and AreaID wrap private fields, so reading them never gives Nothing. The other strings
''' are plain fields, and m_szSurname starts as Nothing.
''' </summary>
Public Class cEnterRoomResult
    ''' <summary>The kind of room request m_iRequestType holds.</summary>
    Public Enum eRequestType
        eNone
        ePostToRoom
    End Enum

    Public m_bError As Boolean
    Public m_szError As String = String.Empty
    Public m_szMsgBoxTitleText As String = String.Empty
    Private m_szRoomNo As String = String.Empty
    ''' <summary>
    ''' Returns an empty string when the stored value is Nothing, for example after RoomNo =
    ''' Nothing.
    ''' </summary>
    Public Property RoomNo As String
        Get
            If m_szRoomNo Is Nothing Then Return String.Empty
            Return m_szRoomNo
        End Get
        Set(value As String)
            m_szRoomNo = value
        End Set
    End Property
    Public m_szFolioID As String = String.Empty
    Private m_szSiteID As String = String.Empty
    Public Property SiteID As String
        Get
            If m_szSiteID Is Nothing Then Return String.Empty
            Return m_szSiteID
        End Get
        Set(value As String)
            m_szSiteID = value
        End Set
    End Property
    Public m_iPersonID As Integer
    Public m_iEventModuleID As Integer
    Private m_szAreaID As String = String.Empty
    Public Property AreaID As String
        Get
            If m_szAreaID Is Nothing Then Return String.Empty
            Return m_szAreaID
        End Get
        Set(value As String)
            m_szAreaID = value
        End Set
    End Property
    Public m_szGuestName As String = String.Empty
    Public m_szSurname As String
    Public m_szBookingRef As String = String.Empty
    Public m_dOpeningBalance As Double
    Public m_iRoomsExtraPrinter As Integer
    Public m_bResetFunctionBarPage As Boolean
    Public m_bUserCanceled As Boolean
    Public m_bSupported As Boolean
    Public m_dBalance As Double
    Public m_dCreditLimit As Double
    Public m_lReservationID As Long
    Public m_lHotelID As Long
    Public m_iProfileID As Integer
    ''' <summary>
    ''' Holds an eRequestType value as an Integer: eNone is 0 and ePostToRoom is 1.
    ''' </summary>
    Public m_iRequestType As Integer
    Public m_iMaximumReturnedMatches As Integer
    Public m_szInquiryInformation As String = String.Empty
    Public m_bCreditLimitOverride As Boolean
    Public m_bNoPostingAlllowed As Boolean
    Public m_lRoomsSiteIdOffset As Long
    ''' <summary>
    ''' Site details record, Nothing until assigned.
    ''' </summary>
    Public m_objRoomSiteDetailsRec As EposDatabase.cRoomSiteIdsDetailRec
End Class
