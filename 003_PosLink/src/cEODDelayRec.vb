''' <summary>
''' Tracks a timed end-of-day delay.
''' </summary>
Public Class cEODDelayRec
    Public m_bInDelay As Boolean
    Public m_dtDelayExpire As DateTime
    Public m_dtDelayDate As DateTime

    ''' <summary>
    ''' Expiry is set iHours from now, so 2 hours at 22:00 expires at midnight. The last business
    ''' date is stored as well.
    ''' </summary>
    Public Sub SetDelay(ByVal iHours As Integer, ByVal dtLastBusDate As DateTime)
        m_dtDelayExpire = DateTime.Now.AddHours(iHours)
        m_bInDelay = True
        m_dtDelayDate = dtLastBusDate
    End Sub

    ''' <summary>
    ''' Clears the flag and sets expiry to now, but leaves m_dtDelayDate as it was.
    ''' </summary>
    Public Sub ResetDelay()
        m_dtDelayExpire = DateTime.Now
        m_bInDelay = False
    End Sub


End Class
