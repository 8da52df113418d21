''' <summary>
''' Requests to the Toggle gift card system: card details and balance, credit or debit of a card,
''' and the reversal of an earlier transaction.
''' </summary>
Public Class cToggleRequests
    Implements IDisposable

#Region "Enums"
    Public Enum eTransactionType
        eCredit
        eDebit
    End Enum

    Public Enum eErrorCodes
        eNoErrorSuccess = 0
    End Enum
#End Region

#Region "Records"
    ''' <summary>
    ''' Result of a credit, debit or reversal. m_iErrorCode 0 is success; otherwise m_szError
    ''' holds the service's text.
    ''' </summary>
    Public Class cGiftCardCreditDebitResult
        Public m_iErrorCode As Integer
        Public m_szError As String = String.Empty
        Public m_szMessage As String = String.Empty
        Public m_dBalance As Double
        Public m_dLast_Transaction_Value As Double
        Public m_szLastOriginator_txn_ref As String = String.Empty
    End Class

    Public Class cGetGiftCardDetailsResult
        Public m_iErrorCode As Integer
        Public m_szError As String = String.Empty
        Public m_dBalance As Double
    End Class
#End Region

#Region "Member Variables"
    Private m_objThisEcr As EposDatabase.cECRRec = Nothing
    Private m_szAppPath As String = String.Empty
    Private m_szURL As String = String.Empty
    Private m_szUserName As String = String.Empty
    Private m_szPassword As String = String.Empty
    Private m_szMerchantRef As String = String.Empty
    Private m_iTimeOut As Integer
    Private m_szLocation As String = String.Empty
    Private m_szCompanyCode As String = String.Empty
    Private m_szUnitID As String = String.Empty
    Private m_szVersionString As String = String.Empty
    Private m_objWebRequests As EposWebComms.cWebRequest = Nothing
#End Region

    Public Sub New(ByVal objThisEcr As EposDatabase.cECRRec,
                   ByVal szAppPath As String,
                   ByVal szURL As String,
                   ByVal szUserName As String,
                   ByVal szPassword As String,
                   ByVal szMerchantRef As String,
                   ByVal iTimeout As Integer,
                   ByVal szLocation As String,
                   ByVal szCompanyCode As String,
                   ByVal szUnitID As String,
                   ByVal szVersionString As String)

        m_objThisEcr = objThisEcr
        m_szAppPath = szAppPath
        m_szURL = szURL
        m_szUserName = szUserName
        m_szPassword = szPassword
        m_szMerchantRef = szMerchantRef
        m_iTimeOut = iTimeout
        m_szLocation = szLocation
        m_szCompanyCode = szCompanyCode
        m_szUnitID = szUnitID
        m_szVersionString = szVersionString

        m_objWebRequests = New EposWebComms.cWebRequest(m_szAppPath, m_szVersionString)
        m_objWebRequests.Location = m_szLocation
        If m_objThisEcr IsNot Nothing Then
            m_objWebRequests.Terminal = m_objThisEcr.EcrNo
        End If
        m_objWebRequests.CompanyCode = m_szCompanyCode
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
