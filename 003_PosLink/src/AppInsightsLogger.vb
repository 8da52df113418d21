Imports System.Collections.Generic

''' <summary>
''' Implementation of ILogger that uses Application Insights.
''' </summary>
Public Class AppInsightsLogger
    Implements IAppInsightsLogger

    ''' <summary>
    ''' Every call is forwarded unchanged to this client; this class adds no buffering, filtering or
    ''' error handling.
    ''' </summary>
    Private ReadOnly _telemetryClient As Microsoft.ApplicationInsights.TelemetryClient

    ''' <summary>
    ''' Do not use this Constructor directly. This is for IOC only. Use IAppInsightsLogger instead
    ''' </summary>
    Public Sub New(ByVal telemetryClient As Microsoft.ApplicationInsights.TelemetryClient)

        ' Fails at construction if the container supplies no client, rather than on the first
        ' Track call.
        If telemetryClient Is Nothing Then Throw New ArgumentNullException(NameOf(telemetryClient))

        _telemetryClient = telemetryClient
    End Sub
    ''' <summary>
    ''' Send a trace message.
    ''' </summary>
    <Reflection.Obfuscation(Exclude:=True)>
    Public Sub TrackTrace(ByVal message As String, ByVal severityLevel As Microsoft.ApplicationInsights.DataContracts.SeverityLevel) Implements IAppInsightsLogger.TrackTrace
        _telemetryClient.TrackTrace(message, severityLevel)
    End Sub

    ''' <summary>
    ''' Send a trace message with a dictionary of properties.
    ''' </summary>
    <Reflection.Obfuscation(Exclude:=True)>
    Public Sub TrackTrace(ByVal message As String, ByVal severityLevel As Microsoft.ApplicationInsights.DataContracts.SeverityLevel, ByVal properties As IDictionary(Of String, String)) Implements IAppInsightsLogger.TrackTrace
        ' Each key and value pair is attached to the trace as a custom property.
        _telemetryClient.TrackTrace(message, severityLevel, properties)
    End Sub

    ''' <summary>
    ''' Send an exception.
    ''' </summary>
    <Reflection.Obfuscation(Exclude:=True)>
    Public Sub TrackException(ByVal exception As Exception) Implements IAppInsightsLogger.TrackException
        _telemetryClient.TrackException(exception)
    End Sub

    ''' <summary>
    ''' Send an exception along with a dictionary of properties.
    ''' </summary>
    <Reflection.Obfuscation(Exclude:=True)>
    Public Sub TrackException(ByVal exception As Exception, ByVal properties As IDictionary(Of String, String)) Implements IAppInsightsLogger.TrackException
        _telemetryClient.TrackException(exception, properties)
    End Sub

    ''' <summary>
    ''' Send all remaining telemetry information.
    ''' </summary>
    <Reflection.Obfuscation(Exclude:=True)>
    Public Sub Flush() Implements IAppInsightsLogger.Flush
        ' Sends buffered items; call this before exit so pending records are not lost.
        _telemetryClient.Flush()
    End Sub
End Class
