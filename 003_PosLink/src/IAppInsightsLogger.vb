Imports System
Imports System.Collections.Generic
Imports Microsoft.ApplicationInsights
Imports Microsoft.ApplicationInsights.DataContracts

''' <summary>
''' Callers depend on this interface rather than on TelemetryClient, and AppInsightsLogger is what
''' the container supplies. Call Flush before shutdown so buffered records are sent.
''' </summary>
Public Interface IAppInsightsLogger
    ''' <summary>
    ''' Send a trace message.
    ''' </summary>
    Sub TrackTrace(ByVal message As String, ByVal severityLevel As SeverityLevel)

    ''' <summary>
    ''' Send a trace message with a dictionary of properties.
    ''' </summary>
    Sub TrackTrace(ByVal message As String, ByVal severityLevel As SeverityLevel, ByVal properties As IDictionary(Of String, String))

    ''' <summary>
    ''' Send an exception.
    ''' </summary>
    Sub TrackException(ByVal exception As Exception)

    ''' <summary>
    ''' Send an exception, along with a dictionary of properties.
    ''' </summary>
    Sub TrackException(ByVal exception As Exception, ByVal properties As IDictionary(Of String, String))

    ''' <summary>
    ''' Send all remaining telemetry information.
    ''' </summary>
    Sub Flush()
End Interface
