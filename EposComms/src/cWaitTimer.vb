''' <summary>
''' A timeout for polling loops. Timing starts when the timer is made and again each time
''' TimeOutSeconds is set; TimerNowDue turns True once that many seconds have passed.
''' </summary>
Public Class cWaitTimer

    Private m_iTimeOutSeconds As Integer
    Private m_objWatch As Stopwatch = Stopwatch.StartNew()

    Public Sub New(ByVal iTimeOutSeconds As Integer)
        TimeOutSeconds = iTimeOutSeconds
    End Sub

    Public Property TimeOutSeconds() As Integer
        Get
            Return m_iTimeOutSeconds
        End Get
        Set(ByVal value As Integer)
            m_iTimeOutSeconds = value
            m_objWatch.Reset()
            m_objWatch.Start()
        End Set
    End Property

    Public ReadOnly Property TimerNowDue() As Boolean
        Get
            Return m_objWatch.Elapsed.TotalSeconds >= m_iTimeOutSeconds
        End Get
    End Property

End Class
