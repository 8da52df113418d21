''' <summary>
''' Requests to the ThankQ membership system: member details for a scanned card, and the sales
''' of members sent as transactions.
''' </summary>
Public Class cThankQRequests
    Implements IDisposable

#Region "Records"
    ''' <summary>
    ''' Result of sending a transaction. m_bProductError asks for the transaction's products to be
    ''' sent before a resend; m_bConnectionError leaves the file to be sent again later.
    ''' </summary>
    Public Class cSendTransactionResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_bConnectionError As Boolean
        Public m_bProductError As Boolean
    End Class
#End Region

#Region "Member Variables"
    Private m_objThisEcr As EposDatabase.cECRRec = Nothing
    Private m_szAppPath As String = String.Empty
    Private m_szURL As String = String.Empty
    Private m_iTimeOut As Integer
    Private m_bDisableKeepAliveOnWebServices As Boolean
    Private m_bSendDataInChunksOnWebServices As Boolean
    Private m_szAPIKey As String = String.Empty
    Private m_szUserName As String = String.Empty
    Private m_szPassword As String = String.Empty
    Private m_szLocationCode As String = String.Empty
    Private m_objWebRequests As EposWebComms.cWebRequest = Nothing
#End Region

    Public Sub New(ByVal objThisEcr As EposDatabase.cECRRec,
                   ByVal szAppPath As String,
                   ByVal szURL As String,
                   ByVal iTimeout As Integer,
                   ByVal bDisableKeepAliveOnWebServices As Boolean,
                   ByVal bSendDataInChunksOnWebServices As Boolean,
                   ByVal szAPIKey As String,
                   ByVal szUserName As String,
                   ByVal szPassword As String,
                   ByVal szLocationCode As String)

        m_objThisEcr = objThisEcr
        m_szAppPath = szAppPath
        m_szURL = szURL
        m_iTimeOut = iTimeout
        m_bDisableKeepAliveOnWebServices = bDisableKeepAliveOnWebServices
        m_bSendDataInChunksOnWebServices = bSendDataInChunksOnWebServices
        m_szAPIKey = szAPIKey
        m_szUserName = szUserName
        m_szPassword = szPassword
        m_szLocationCode = szLocationCode

        m_objWebRequests = New EposWebComms.cWebRequest(m_szAppPath, gblOptions.szVersionString)
        m_objWebRequests.Location = m_szLocationCode
        If m_objThisEcr IsNot Nothing Then
            m_objWebRequests.Terminal = m_objThisEcr.EcrNo
        End If
        m_objWebRequests.TimeOutSeconds = m_iTimeOut
    End Sub

#Region "IDisposable Support"
    Private m_bdisposedValue As Boolean = False

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not m_bdisposedValue Then
            m_objWebRequests = Nothing
        End If
        m_bdisposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
