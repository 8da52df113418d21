''' <summary>
''' Holds a PlayLink booking's detail lines as plain public fields in cPlayLinkBookingsDetRec, with
''' no reading or writing of its own; the availability record keeps an array of them.
''' </summary>
Public Class cPlayLinkBookingsDet

    Public Class cPlayLinkBookingsDetRec

        Public m_bCommited As Boolean
        Public m_dtBusDate As Date
        Public m_dValue As Double
        Public m_iQty As Integer
        Public m_iUnits As Integer
        Public m_lClerkID As Long
        Public m_lID As Long
        Public m_lLineKey As Long
        Public m_lOffset As Long
        Public m_szDescription As String
        Public m_lBookingRef As Long
        ''' <summary>The kind of sale line the detail came from.</summary>
        Public m_eItemType As cTransItem.eLineTypes

    End Class

End Class
