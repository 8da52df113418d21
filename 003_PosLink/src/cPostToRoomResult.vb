' Carries the result of a room charge posting: the error, interface and connection flags, and the
' room, guest, site and area details. It also holds the opening balance, the reference and the
' total posted.
Imports EposDatabase

Public Class cPostToRoomResult
    Public m_bError As Boolean
    Public m_szError As String
    Public m_bInterfaceError As Boolean
    Public m_bConnectionError As Boolean
    Public m_szMsgBoxTitleText As String ' Optional Message Title
    Public m_dOpeningBalance As Double
    Public m_szRoomNo As String
    Public m_szGuestName As String
    Public m_szSiteID As String = String.Empty
    Public m_szAreaID As String = String.Empty
    Public m_iRoomsExtraPrinter As Integer ' Extra Printer
    Public m_objRoomSiteDetailsRec As cRoomSiteIdsDetailRec
    Public m_szRef As String
    Public m_dTotalPosted As Decimal
    Public m_lRoomsSiteIdOffset As Long 'blank if not rooms interfacxe
End Class
