''' <summary>
''' Time and attendance through the Quinyx web service: a clerk's current clock status, and
''' clocking on or off. Requests go through cQuinyxSoapRequests.
''' </summary>
Public Class cQuinyxService
    Inherits cSoapServiceBase
    Implements IDisposable

#Region "Enums"
    Public Enum ePunchAction
        eNone
        eClockOn
        eClockOff
        eError
    End Enum
#End Region

#Region "Records"
    ''' <summary>
    ''' A clerk's status: clocked on (from m_dtTimeOn) or off. eError carries the service's
    ''' message in m_szError. m_bWasNotClockedOFF marks a clerk who did not sign off before.
    ''' </summary>
    Public Class cTAStatusResult
        Public m_eCurrentStatus As ePunchAction = ePunchAction.eNone
        Public m_dtTimeOn As Date
        Public m_bWasNotClockedOFF As Boolean
        Public m_szError As String = String.Empty
    End Class

    ''' <summary>
    ''' Result of a punch: the status it left, with its times; eError carries the service's
    ''' message in m_szError.
    ''' </summary>
    Public Class cClockOnResult
        Public m_eCurrentStatus As ePunchAction = ePunchAction.eNone
        Public m_dtTimeOn As Date
        Public m_dtTimeOff As Date
        Public m_szError As String = String.Empty
    End Class
#End Region

#Region "Member Variables"
    Private m_objService As cQuinyxSoapRequests = Nothing
    Private m_objThisEcr As EposDatabase.cECRRec = Nothing
    Private m_szAPIKey As String = String.Empty
#End Region

    Public Sub New(ByVal objThisEcr As EposDatabase.cECRRec,
                   ByVal szAppPath As String,
                   ByVal szURL As String,
                   ByVal iTimeOutSeconds As Integer,
                   ByVal szAPIKey As String,
                   ByVal objProxy As cProxy.cGetProxyResult)
        MyBase.New()

        m_objThisEcr = objThisEcr
        AppPath = szAppPath
        URL = szURL
        WebServiceTimeout = iTimeOutSeconds
        m_szAPIKey = szAPIKey
        Proxy = objProxy

        ' Proxy settings take precedence over the global flags for keep-alive and chunked
        ' sending.
        If objProxy IsNot Nothing Then
            DisableKeepAliveOnWebServices = objProxy.m_bDisableKeepAliveOnWebServices
            SendChunked = objProxy.m_bSendDataInChunksOnWebServices
        Else
            DisableKeepAliveOnWebServices = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.DisCommsKeepAlive)
            SendChunked = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.WebServSendInChunks)
        End If

        If objThisEcr IsNot Nothing Then
            TerminalNo = objThisEcr.EcrNo
        End If
    End Sub

#Region "IDisposable Support"
    Private m_bdisposedValue As Boolean = False

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not m_bdisposedValue Then
            If m_objService IsNot Nothing Then
                m_objService.Dispose()
                m_objService = Nothing
            End If
        End If
        m_bdisposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
