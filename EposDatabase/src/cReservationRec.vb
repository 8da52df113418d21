''' <summary>A table reservation held by this till: a row of Reservations.</summary>
Public Class cReservationRec

    Public m_lCovers As Long
    Public m_lDataBaseID As Long
    Public m_szCustomerName As String = String.Empty
    Public m_TableNo As Long
    Public m_Status As eStatus

    Public Enum eStatus
        eNone
        eBooked
        eConfirmed
        ' The table's status once its hold is removed or saved, which cTracking.UpdateReservations hands to the plan's
        ' TablePlanDetRec.TableStatus by number (NotOpen 0, eReserved 5): not reserved is no reservation, reserved the hold.
        eNotReserved = eNone
        eReserved = ReservationHold
        ReservationHold = 5
    End Enum

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lDataBaseID = objRs.LongValue("ID")
        m_TableNo = objRs.LongValue("TableNo")
        m_Status = CType(objRs.IntValue("Status"), eStatus)
        m_szCustomerName = objRs.StringValue("CustomerName")
        m_lCovers = objRs.LongValue("Covers")
    End Sub

End Class
