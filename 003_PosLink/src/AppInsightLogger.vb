Imports EposDatabase
Public Class AppInsightLogger
  Implements IAppInsightLogger

  Public Property CompanyCode As String Implements IAppInsightLogger.CompanyCode
  Public Property LocationCode As String Implements IAppInsightLogger.LocationCode
  Public Property TerminalNo As Integer Implements IAppInsightLogger.TerminalNo
  Public Property VersionNo As String Implements IAppInsightLogger.VersionNo
  Public Property AppName As String Implements IAppInsightLogger.AppName
  Public Property ConnectionString As String Implements IAppInsightLogger.ConnectionString

  ''' <summary>
  ''' Only AppName is set here; other properties stay Nothing or 0 until assigned.
  ''' </summary>
  Sub New(ByVal applicationName As String)
    Me.AppName = applicationName
  End Sub
  Public Sub InitializeAppInsights()
  End Sub

  ''' <summary>
  ''' Private, so callers reach it only through IAppInsightLogger; the empty body records nothing.
  ''' </summary>
  Private Sub LogAppInsight(szMessage As String, eLogFile As cLog.eLogType, level As cLog.SeverityLevel) Implements IAppInsightLogger.LogAppInsight
  End Sub

End Class
