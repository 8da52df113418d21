''' <summary>
''' Business date, terminal, session and non-sales flag taken from a file.
''' </summary>
Public Class cDateFromFileResult
    Public m_dtBusDate As Date
    Public m_iTerminalNo As Integer
    Public m_bNonSalesFile As Boolean
    Public m_iSessionNo As Integer
    ''' <summary>
    ''' Day, Month and Year all read m_dtBusDate. If it was never set they give 1, 1 and 1.
    ''' </summary>
    Public ReadOnly Property Day As Integer
        Get
            Return m_dtBusDate.Day
        End Get
    End Property
    Public ReadOnly Property Month As Integer
        Get
            Return m_dtBusDate.Month
        End Get
    End Property
    Public ReadOnly Property Year As Integer
        Get
            Return m_dtBusDate.Year
        End Get
    End Property
End Class
