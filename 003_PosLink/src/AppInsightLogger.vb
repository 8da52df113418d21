Imports EposDatabase

''' <summary>
''' The till's Application Insights logger. InitializeAppInsights builds the telemetry client from
''' ConnectionString and sends through an AppInsightsLogger; before that, every call is dropped.
''' </summary>
Public Class AppInsightLogger
  Implements IAppInsightsLogger

  Public Property CompanyCode As String
  Public Property LocationCode As String
  Public Property TerminalNo As Integer
  Public Property VersionNo As String
  Public Property AppName As String
  Public Property ConnectionString As String

  Private m_objLogger As IAppInsightsLogger

  ''' <summary>
  ''' Only AppName is set here; other properties stay Nothing or 0 until assigned.
  ''' </summary>
  Sub New(ByVal applicationName As String)
    Me.AppName = applicationName
  End Sub

  ''' <summary>
  ''' Call once CompanyCode, LocationCode, TerminalNo, VersionNo and ConnectionString are set.
  ''' </summary>
  Public Sub InitializeAppInsights()
    Dim objConfig As New TelemetryConfiguration()
    objConfig.ConnectionString = ConnectionString
    objConfig.TelemetryInitializers.Add(New CloudRoleNameTelemetryInitializer())
    m_objLogger = New AppInsightsLogger(New TelemetryClient(objConfig))
  End Sub

  ''' <summary>
  ''' Sends one trace tagged with the log file, the till's own severity and this till's identity.
  ''' </summary>
  Public Sub LogAppInsight(szMessage As String, eLogFile As cLog.eLogType, level As cLog.SeverityLevel)
    Dim objProperties As New Dictionary(Of String, String)
    objProperties("LogType") = eLogFile.ToString()
    objProperties("Severity") = level.ToString()
    objProperties("AppName") = AppName
    objProperties("CompanyCode") = CompanyCode
    objProperties("LocationCode") = LocationCode
    objProperties("TerminalNo") = TerminalNo.ToString()
    objProperties("VersionNo") = VersionNo
    TrackTrace(szMessage, Microsoft.ApplicationInsights.DataContracts.SeverityLevel.Information, objProperties)
  End Sub

  Public Sub TrackTrace(ByVal message As String, ByVal severityLevel As Microsoft.ApplicationInsights.DataContracts.SeverityLevel) Implements IAppInsightsLogger.TrackTrace
    If m_objLogger IsNot Nothing Then m_objLogger.TrackTrace(message, severityLevel)
  End Sub

  Public Sub TrackTrace(ByVal message As String, ByVal severityLevel As Microsoft.ApplicationInsights.DataContracts.SeverityLevel, ByVal properties As IDictionary(Of String, String)) Implements IAppInsightsLogger.TrackTrace
    If m_objLogger IsNot Nothing Then m_objLogger.TrackTrace(message, severityLevel, properties)
  End Sub

  Public Sub TrackException(ByVal exception As Exception) Implements IAppInsightsLogger.TrackException
    If m_objLogger IsNot Nothing Then m_objLogger.TrackException(exception)
  End Sub

  Public Sub TrackException(ByVal exception As Exception, ByVal properties As IDictionary(Of String, String)) Implements IAppInsightsLogger.TrackException
    If m_objLogger IsNot Nothing Then m_objLogger.TrackException(exception, properties)
  End Sub

  Public Sub Flush() Implements IAppInsightsLogger.Flush
    If m_objLogger IsNot Nothing Then m_objLogger.Flush()
  End Sub

End Class
