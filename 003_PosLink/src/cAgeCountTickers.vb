''' <summary>
''' Keeps a transaction count together with the day of month it belongs to. Reset zeroes the count
''' and takes today's day.
''' </summary>
Public Class cAgeCountTickers
    Private m_lTransCount As Long
    ''' <summary>
    ''' Only the day of month is kept, so the 5th of two different months compares equal.
    ''' </summary>
    Private m_iLastDay As Integer = Date.Now.Day

    Public Sub Reset()
        m_iLastDay = Date.Now.Day
        m_lTransCount = 0
    End Sub

    Public Property TransCount As Long
        Get
            Return m_lTransCount
        End Get
        Set(value As Long)
            m_lTransCount = value
        End Set
    End Property

    Public Property LastDay As Integer
        Get
            Return m_iLastDay
        End Get
        Set(value As Integer)
            m_iLastDay = value
        End Set
    End Property
End Class
