' Result types of the hotel link. cOpenPortResult reports OpenPort's outcome. cPostToRoomResult
' holds a posting's outcome, reference and offered folios, and cRoomResult an enquiry's outcome
' and guests. GetGuestInfo and PostToRoom fill these fields: m_bInterfaceError marks only a
' missing reply, while m_bError marks any failure.
Partial Public Class cExternalDeviceRoomComms

    Public Class cOpenPortResult

        Public m_bOpen As Boolean
        Public m_szError As String

    End Class

    Partial Public Class cPostToRoomResult

        Public m_bError As Boolean
        Public m_bInterfaceError As Boolean
        Public m_szErrorDesc As String
        Public m_szReference As String

        Public Class cFolioResult

            Public m_iGuestNo As Integer
            Public m_szDesc As String
            Public m_szItemData As String

        End Class

    End Class

    Partial Public Class cRoomResult

        Public m_bError As Boolean
        Public m_szErrorDesc As String
        Public m_szRoomNo As String

        Partial Public Class cRoomGuest

            Public m_bNoPost As Boolean
            Public m_dCreditLimit As Double
            Public m_iGuestNo As Integer
            Public m_iProfileID As Integer
            Public m_lHotelID As Long
            Public m_lReservationID As Long
            Public m_szSurname As String

        End Class

    End Class

End Class
