''' <summary>
''' One bill open on a table, as the tracking master reports it: its file, number, value, times,
''' terminal, covers, seats and clerk, and the status the plan shows for it.
''' </summary>
Public Class cTablePlanStatusInfo
    Public m_szTrackDesc As String = String.Empty
    Public m_lBillNo As Long
    Public m_bIsLocal As Boolean
    Public m_dSubTotal As Double
    Public m_dtTimeBillPrinted As Date
    Public m_dtTimeLastStored As Date
    Public m_dtTimeOpened As Date
    Public m_iOnEcr As Integer
    Public m_lCovers As Long
    Public m_lClerkLastUsed As Long
    Public m_iPluCount As Integer
    Public m_szSeatsAssigned As String = String.Empty
    Public m_bEngineer As Boolean
    Public m_bTraining As Boolean
    Public m_iCourseStatus As Integer
    Public m_lCourseColour As Long
    Public m_szClerkName As String = String.Empty
    Public m_szCourseName As String = String.Empty
    Public m_szCurrencySymbol As String = String.Empty
    Public m_eBillStatus As TablePlanDetRec.TableStatus
    ''' <summary>Set by CheckTimes when the bill has not been touched for longer than the inactivity time.</summary>
    Public m_bInactive As Boolean
    Public Property FileName As String = String.Empty
    Public Property ResCheckID As String = String.Empty
    Public Property ResBookingRef As String = String.Empty
    Public Property BillStatusDesc As String = String.Empty

    ''' <summary>True when the bill was opened for some of the table's seats only.</summary>
    Public ReadOnly Property LinkedToSeats As Boolean
        Get
            Return m_szSeatsAssigned.Trim().Length > 0
        End Get
    End Property

    ''' <summary>True when seat iSeatNo is one of the bill's seats (a list separated by commas).</summary>
    Public Function UsesSeat(ByVal iSeatNo As Integer) As Boolean
        For Each szSeat As String In m_szSeatsAssigned.Split(","c)
            If szSeat.Trim() = CStr(iSeatNo) Then Return True
        Next
        Return False
    End Function
End Class
