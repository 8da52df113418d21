''' <summary>
''' Holds the details of a room charge: room number, guest name, booking reference and folio ID,
''' plus a numeric opening balance. The string properties store whatever they are given, including
''' Nothing. Their getters return String.Empty in place of Nothing, so callers can use string
''' members on them without a null check. The opening balance is a plain Double that starts at 0.
''' </summary>
Public Class cRoomTotals
    Private m_szRoomNo As String
    Private m_szGuestName As String
    Private m_szBookingRef As String
    Private m_szFolioID As String
    Private m_dOpeningBalance As Double

    Public Property OpeningBalance() As Double
        Get
            Return m_dOpeningBalance
        End Get
        Set(ByVal value As Double)
            m_dOpeningBalance = value
        End Set
    End Property

    Public Property BookingRef() As String
        Get
            If m_szBookingRef Is Nothing Then
                Return String.Empty
            Else
                Return m_szBookingRef
            End If
        End Get
        Set(ByVal value As String)
            m_szBookingRef = value
        End Set
    End Property

    Public Property FolioID() As String
        Get
            If m_szFolioID Is Nothing Then
                Return String.Empty
            Else
                Return m_szFolioID
            End If
        End Get
        Set(ByVal value As String)
            m_szFolioID = value
        End Set
    End Property

    Public Property GuestName() As String
        Get
            If m_szGuestName Is Nothing Then
                Return String.Empty
            Else
                Return m_szGuestName
            End If
        End Get
        Set(ByVal value As String)
            m_szGuestName = value
        End Set
    End Property

    Public Property RoomNo() As String
        Get
            If m_szRoomNo Is Nothing Then
                Return String.Empty
            Else
                Return m_szRoomNo
            End If
        End Get
        Set(ByVal value As String)
            m_szRoomNo = value
        End Set
    End Property

End Class
