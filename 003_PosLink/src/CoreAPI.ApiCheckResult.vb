Partial Public Class CoreAPI

    Partial Public Class ApiCheckResult
        ''' <summary>
        ''' Where the till sends its telemetry; empty when the service names none.
        ''' </summary>
        Public Property ApplicationInsightsConnectionString As String
    End Class

End Class
