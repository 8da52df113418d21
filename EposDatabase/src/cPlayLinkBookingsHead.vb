''' <summary>The PlayLink bookings and check-ins (PlayLinkBookingsHead table: a row a booking).</summary>
Public Class cPlayLinkBookingsHead
    Inherits cRecordset

    Public Sub New()
        MyBase.New("PlayLinkBookingsHead")
    End Sub

    ''' <summary>The next booking reference: one above the highest held.</summary>
    Public Shared Function NextBookingRef() As Long
        ' Works on a fresh instance, so the shared function needs no open recordset. It passes
        ' BookingRef as the column and an empty string as the second argument.
        Return New cPlayLinkBookingsHead().NextNo("BookingRef", String.Empty)
    End Function

    ''' <summary>A booking made on the availability screen: its header, area, time slot and lines.</summary>
    Public Class cPlayLinkBookingAvailabilityRec

        Public m_bPullTransaction As Boolean
        ''' <summary>
        ''' Created along with the record, so DepositToPay can read the deposits without a null
        ''' check.
        ''' </summary>
        Public m_objHeader As New cPlayLinkBookingsHeadRec
        Public m_objArea As cPlayLinkAreas.cPlayLinkAreasRec
        Public m_objSlot As cPlayLinkTimeSlots.cPlayLinkSlot
        Public m_arrDetails() As cPlayLinkBookingsDet.cPlayLinkBookingsDetRec

        ''' <summary>The deposit still to pay (due less paid), never below 0.</summary>
        Public ReadOnly Property DepositToPay As Double
            Get
                ' Due 20 and paid 5 gives 15. Due 20 and paid 25 gives -5, which is clamped to 0.
                Return Math.Max(0, m_objHeader.m_dDepositDue - m_objHeader.m_dDepositPaid)
            End Get
        End Property

    End Class

    Public Class cPlayLinkBookingsHeadRec

        Public m_dDepositDue As Double
        Public m_dDepositPaid As Double
        Public m_dtArriveTime As Date
        Public m_dtBookingMadeOn As Date
        Public m_dTotalCost As Double
        Public m_iBookingArea As Integer
        Public m_iPlayDurationMin As Integer
        Public m_iStartTimeBand As Integer
        Public m_iTotalUnits As Integer
        Public m_lBookingRef As Long
        Public m_lCustomerID As Long
        Public m_szFirstName As String
        Public m_szLastName As String
        Public m_szTitle As String
        Public m_szAddress1 As String
        Public m_szAddress2 As String
        Public m_szAddress3 As String
        Public m_szAddress4 As String
        Public m_szPostcode As String
        Public m_szTelephone As String
        Public m_szContact As String
        Public m_dtBusDate As Date
        Public m_dtDepartTime As Date
        Public m_lClerkID As Long
        Public m_eStatus As eStatus
        ''' <summary>The terminal the booking was found on.</summary>
        Public m_objOnEcr As cECRRec

        ''' <summary>
        ''' Only the columns named here are read. The deposits, total cost, booking time, depart
        ''' time, contact and terminal keep whatever values they held before.
        ''' </summary>
        Public Sub InitFromDataBase(ByVal objRs As cRecordset)
            m_lBookingRef = objRs.LongValue("BookingRef")
            m_lCustomerID = objRs.LongValue("CustomerID")
            m_szTitle = objRs.StringValue("Title")
            m_szFirstName = objRs.StringValue("Forename")
            m_szLastName = objRs.StringValue("Surname")
            m_szAddress1 = objRs.StringValue("Address1")
            m_szAddress2 = objRs.StringValue("Address2")
            m_szAddress3 = objRs.StringValue("Address3")
            m_szAddress4 = objRs.StringValue("Address4")
            m_szPostcode = objRs.StringValue("Postcode")
            m_szTelephone = objRs.StringValue("Phone")
            m_iBookingArea = objRs.IntValue("BookingArea")
            m_iTotalUnits = objRs.IntValue("TotalUnits")
            m_iPlayDurationMin = objRs.IntValue("Duration")
            m_iStartTimeBand = objRs.IntValue("StartTimeBand")
            m_dtArriveTime = objRs.DateValue("ArriveTime")
            m_dtBusDate = objRs.DateValue("BusDate")
            m_lClerkID = objRs.LongValue("ClerkID")
            ' Status is stored as the enum member's position, from 0 for Departed up to 5 for
            ' SeatedCheckedIn.
            m_eStatus = CType(objRs.IntValue("Status"), eStatus)
        End Sub

        Public ReadOnly Property GuestName As String
            Get
                ' Empty or missing parts are dropped, so no doubled spaces appear. An empty Title
                ' with Forename "F" and Surname "S" gives "F S".
                Return String.Join(" ", New String() {m_szTitle, m_szFirstName, m_szLastName}.Where(Function(sz) Not String.IsNullOrEmpty(sz)))
            End Get
        End Property

        ''' <summary>
        ''' The booking as a line of the PlayLink sales files and sale lines: its fields, each followed by Chr(3). The
        ''' writers add the hour, minute and second it left (or checked in), each followed by Chr(3).
        ''' </summary>
        Public ReadOnly Property SendString As String
            Get
                ' Fifteen fields in a fixed order, which DecodeSendString reads back by position.
                ' The two dates use yyyyMMddHHmmss and the money fields use the invariant culture,
                ' so the line is the same on any locale. Status goes out as its number.
                Dim arrFields() As Object = {m_lBookingRef, m_lCustomerID, m_szTitle, m_szFirstName, m_szLastName, m_iBookingArea, m_iTotalUnits,
                    m_iPlayDurationMin, m_iStartTimeBand, m_dtArriveTime.ToString("yyyyMMddHHmmss"), m_dtBookingMadeOn.ToString("yyyyMMddHHmmss"),
                    m_dDepositDue.ToString(Globalization.CultureInfo.InvariantCulture), m_dDepositPaid.ToString(Globalization.CultureInfo.InvariantCulture),
                    m_dTotalCost.ToString(Globalization.CultureInfo.InvariantCulture), CInt(m_eStatus)}
                Dim szLine As String = String.Empty
                For Each objField As Object In arrFields
                    ' Every field, the last included, ends with Chr(3). Splitting a line written
                    ' here therefore gives 16 parts, the last of them empty.
                    szLine &= Convert.ToString(objField) & Chr(3)
                Next
                Return szLine
            End Get
        End Property

        ''' <summary>Reads a SendString line back, with the time it left when the line has one; False when it is too short.</summary>
        Public Function DecodeSendString(ByVal szLine As String) As Boolean
            Dim arrFields() As String = szLine.Split(Chr(3))
            ' Fields 0 to 14 are all needed. A line without the trailing separator still passes
            ' with exactly 15 parts.
            If arrFields.Length < 15 Then Return False
            Dim objCulture As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            ' Val reads the leading number and gives 0 for text that isn't one. A garbled numeric
            ' field therefore becomes 0 instead of throwing.
            m_lBookingRef = CLng(Val(arrFields(0)))
            m_lCustomerID = CLng(Val(arrFields(1)))
            m_szTitle = arrFields(2)
            m_szFirstName = arrFields(3)
            m_szLastName = arrFields(4)
            m_iBookingArea = CInt(Val(arrFields(5)))
            m_iTotalUnits = CInt(Val(arrFields(6)))
            m_iPlayDurationMin = CInt(Val(arrFields(7)))
            m_iStartTimeBand = CInt(Val(arrFields(8)))
            ' When a date fails to parse, TryParseExact leaves the field at Date.MinValue and the
            ' line is still accepted.
            Date.TryParseExact(arrFields(9), "yyyyMMddHHmmss", objCulture, Globalization.DateTimeStyles.None, m_dtArriveTime)
            Date.TryParseExact(arrFields(10), "yyyyMMddHHmmss", objCulture, Globalization.DateTimeStyles.None, m_dtBookingMadeOn)
            m_dDepositDue = Val(arrFields(11))
            m_dDepositPaid = Val(arrFields(12))
            m_dTotalCost = Val(arrFields(13))
            m_eStatus = CType(CInt(Val(arrFields(14))), eStatus)
            ' Cleared first so that a line with no leave time doesn't keep the time from an
            ' earlier decode.
            m_dtDepartTime = Nothing
            ' The writers' hour, minute and second are parts 15 to 17 and are placed on the
            ' arrival's date. For example, an arrival at 14:05 with parts 16, 30 and 0 gives
            ' 16:30:00 on that same day.
            If arrFields.Length >= 18 AndAlso arrFields(15).Length > 0 Then
                m_dtDepartTime = m_dtArriveTime.Date.Add(New TimeSpan(CInt(Val(arrFields(15))), CInt(Val(arrFields(16))), CInt(Val(arrFields(17)))))
            End If
            Return True
        End Function

        ''' <summary>
        ''' Uses the 24-hour clock, so an arrival at 2:05 pm shows as 14:05.
        ''' </summary>
        Public ReadOnly Property FormatAriveTime As String
            Get
                Return m_dtArriveTime.ToString("HH:mm")
            End Get
        End Property

        ''' <summary>The time it left, "" when the line has none.</summary>
        Public ReadOnly Property FormatDepartTime As String
            Get
                ' Nothing for a Date is Date.MinValue, which is what DecodeSendString leaves when
                ' the line carries no leave time.
                If m_dtDepartTime = Nothing Then Return String.Empty
                Return m_dtDepartTime.ToString("HH:mm")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The members' positions, 0 to 5, are the numbers the Status column and SendString carry.
    ''' Reordering the members changes what stored values mean.
    ''' </summary>
    Public Enum eStatus
        Departed
        eAdvanceBooking
        eCheckIn
        eComplete
        ePulledTrans
        SeatedCheckedIn
    End Enum

End Class
