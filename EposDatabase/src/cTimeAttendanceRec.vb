''' <summary>
''' A clerk's clocking: when the clerk clocked on and off, on which till, with which job and session,
''' the breaks taken between, and the clerk's state as the master reports it (m_eCurrentType).
''' </summary>
Public Class cTimeAttendanceRec

    Public m_bCommsError As Boolean
    Public m_bUpdated As Boolean
    Public m_bWasNotClockedOFF As Boolean
    Public m_dtTimeOff As Date
    Public m_dtTimeOn As Date
    Public m_eCurrentType As eLogonLogOffType
    Public m_iOnEcr As Integer
    Public m_lClerkID As Long
    Public m_lDataBaseID As Long
    Public m_lJobCode As Long
    Public m_lSession As Long
    Public m_szEmployeeCode As String
    Public m_szEmployeeName As String
    Private ReadOnly m_arrBreaks As New List(Of KeyValuePair(Of Date, Date))

    Public Enum eLogonLogOffType
        eClockedOff = 0
        eClockedOn = 1
        eError = 2
        eLogOff = 0
        eLogon = 1
    End Enum

    ''' <summary>Adds a break: when it began (break in) and when it ended (break out).</summary>
    Public Sub AddBreak(ByVal iInDay As Integer, ByVal iInMonth As Integer, ByVal iInYear As Integer, ByVal iInHour As Integer, ByVal iInMin As Integer, ByVal iInSec As Integer,
                        ByVal iOutDay As Integer, ByVal iOutMonth As Integer, ByVal iOutYear As Integer, ByVal iOutHour As Integer, ByVal iOutMin As Integer, ByVal iOutSec As Integer)
        m_arrBreaks.Add(New KeyValuePair(Of Date, Date)(cUtilities.MakeDate(iInDay, iInMonth, iInYear, iInHour, iInMin, iInSec),
                                                        cUtilities.MakeDate(iOutDay, iOutMonth, iOutYear, iOutHour, iOutMin, iOutSec)))
    End Sub

    ''' <summary>Whole minutes worked from clocking on to clocking off, less the breaks that ended; 0 without both times.</summary>
    Public ReadOnly Property TotalMins As Long
        Get
            If m_dtTimeOn = Date.MinValue OrElse m_dtTimeOff <= m_dtTimeOn Then Return 0
            Dim objWorked As TimeSpan = m_dtTimeOff - m_dtTimeOn
            For Each objBreak As KeyValuePair(Of Date, Date) In m_arrBreaks
                If objBreak.Key > Date.MinValue AndAlso objBreak.Value > objBreak.Key Then objWorked -= objBreak.Value - objBreak.Key
            Next
            Return Math.Max(0, CLng(Math.Floor(objWorked.TotalMinutes)))
        End Get
    End Property

    ''' <summary>The clock-on time as slips and lists show it ("dd/MM/yyyy HH:mm").</summary>
    Public ReadOnly Property FormattedClockOn As String
        Get
            Return cUtilities.FormatDateTime(m_dtTimeOn)
        End Get
    End Property

    ''' <summary>The clock-off time as slips and lists show it ("dd/MM/yyyy HH:mm").</summary>
    Public ReadOnly Property FormattedClockOff As String
        Get
            Return cUtilities.FormatDateTime(m_dtTimeOff)
        End Get
    End Property

    ''' <summary>The time worked (TotalMins) as "H:mm".</summary>
    Public ReadOnly Property FormattedHoursMinsWorked As String
        Get
            Return (TotalMins \ 60) & ":" & (TotalMins Mod 60).ToString("00")
        End Get
    End Property

End Class
