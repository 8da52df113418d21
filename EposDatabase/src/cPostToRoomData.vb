' Holds the sale-level values of a room posting as public fields that callers fill in. The other
' part of the class sets the profit centre and time-out in Init and collects the posted items.
Partial Public Class cPostToRoomData

    Public m_bCreditLimitOverride As Boolean
    Public m_bNonRoomSale As Boolean
    Public m_bPostItemValuesAfterDiscount As Boolean
    Public m_dMediaTotal As Double
    Public m_dtBusinessDate As Date
    Public m_iEcrNo As Integer
    Public m_iGuestNumber As Integer
    Public m_iGuestsOnCheck As Integer
    Public m_iMaximumReturnedMatches As Integer
    Public m_iPosLocation As Integer
    Public m_iPosTimeout As Integer
    Public m_iProfileID As Integer
    ''' <summary>
    ''' Holds the interface's ProfitCentre after Init, and zero before.
    ''' </summary>
    Public m_iProfitCenter As Integer
    Public m_iRequestType As Integer
    Public m_iServingTime As Integer
    Public m_lCheckNo As Long
    Public m_lClerkID As Long
    Public m_lHotelID As Long
    Public m_lMediaNo As Long
    Public m_lReservationID As Long
    Public m_lRoomPostingSequence As Long
    Public m_lSeatingArea As Long
    Public m_lTransNo As Long
    Public m_szExpDate As String
    Public m_szFolioData As String
    Public m_szInquiryInformation As String
    Public m_szSurname As String

End Class
