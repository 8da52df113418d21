''' <summary>
''' Drives a Paydiant checkout through a cached SOAP client: obtaining a checkout token, updating
''' the transaction with an amount and flow rules, retrieving metadata, and cancelling. Each request
''' method calls SetupService with its own timeout in seconds. SetupService creates the client on
''' first use and reapplies URL, timeout, proxy and connection settings. The request is then filled
''' with the constructor's merchant credentials and the till's ECR number as terminal ID.
''' AddTransactionFlowRule and AddDataElement grow the arrays that UpdateTransaction and
''' RetrieveTransactionMetaData send. When setup fails or the call throws, the reply stays Nothing
''' and the exception goes to HandleException.
''' </summary>
Public Class cPaydiantRequests
    Inherits cSoapServiceBase
    Implements IDisposable

    Public Enum eScanType
        eCodeOnPOS = 0
        eCodeOnPhone = 1
    End Enum

    Public Class cPaidentResult
        Public m_bError As Boolean
        Public m_dAuthValue As Double
        Public m_szTransID As String
        Public m_dDiscountAuthorised As Double
        Public m_arrItems() As System.Collections.ArrayList
    End Class

    Private m_objService As cPaydiantSoapRequests = Nothing
    Private m_objThisEcr As EposDatabase.cECRRec = Nothing
    ''' <summary>
    ''' Merchant ID, store location and key are set once by the constructor and copied into every
    ''' request.
    ''' </summary>
    Private m_szMerchantID As String
    Private m_szStoreLocationID As String
    Private m_szMerchantKey As String

    ''' <summary>
    ''' Uses the same setup steps as the PassBook wrapper, but with a per-call timeout in seconds.
    ''' Each request method passes its own value.
    ''' </summary>
    Private Function SetupService(ByVal iTimeOutSconds As Integer) As PosLink.cSetupServiceResult
        Dim objReply As New PosLink.cSetupServiceResult

        objReply.m_bResult = True
        objReply.m_szError = String.Empty

        ClearExceptions()

        If m_objService Is Nothing Then

            Try
                m_objService = New cPaydiantSoapRequests
            Catch ex As Exception
                'Fatal - could not create Ecr object
                LastException = ex.Message
                objReply.m_bResult = False
            End Try

        End If

        If m_objService Is Nothing = False Then

            'SUCCEED NO WEB SERVICE
            If URL.Length > 5 Then

                'COMPLETE AND SET WEB SERVICE
                Try
                    m_objService.Url = URL
                Catch ex As Exception
                    LastException = ex.Message
                    objReply.m_bResult = False
                End Try

                If objReply.m_bResult Then
                    ' A positive argument wins. Otherwise a positive WebServiceTimeout is used,
                    ' and failing both the client's timeout is left as it was, which on a reused
                    ' client is whatever the previous call set. SetupService(20) gives 20000 ms,
                    ' while SetupService(0) with WebServiceTimeout 45 gives 45000 ms.
                    If iTimeOutSconds > 0 Then
                        m_objService.Timeout = iTimeOutSconds * 1000
                    ElseIf WebServiceTimeout > 0 Then
                        'MIGHT WANT TO USES GLOBAL TIMEOUTS
                        m_objService.Timeout = WebServiceTimeout * 1000
                    End If
                    m_objService.Proxy = m_objProxy
                    m_objService.KeepAliveService = KeepAliveService
                    m_objService.SendChunked = SendChunked
                End If
            Else
                'FAIL NO WEB SERVICE
                LastException = "Invalid WebService URL Setup"
                objReply.m_bResult = False
            End If
        End If

        'If we get past this stage the webservice is setup and ready to go 
        If objReply.m_bResult = False Then objReply.m_szError = EposDatabase.cUsrTxt.Txt("Web Service Error") & vbNewLine & LastException

        Return objReply
    End Function

    ''' <summary>
    ''' Appends one rule to the caller's array, which is ByRef so the grown array replaces the
    ''' caller's variable. Nothing becomes a one-element array. An array of length 2 is ReDim'd to
    ''' upper bound 2, giving three slots with the new rule at index 2. Each call copies the array,
    ''' so building a list costs one copy per rule.
    ''' </summary>
    Public Sub AddTransactionFlowRule(ByRef objTransFlowRule() As SoapApis.PaydiantReference.TransactionFlowRule, ByVal eTransFlowRule As SoapApis.PaydiantReference.TransactionFlowRule)
        Dim iSize As Integer

        If objTransFlowRule Is Nothing Then
            iSize = 0
        Else
            iSize = objTransFlowRule.Length
        End If

        'INCREMENT BY 1
        ReDim Preserve objTransFlowRule(iSize)
        'CLEAR IT
        objTransFlowRule(iSize) = New SoapApis.PaydiantReference.TransactionFlowRule
        'ADD IT
        objTransFlowRule(iSize) = eTransFlowRule
    End Sub

    ''' <summary>
    ''' Uses the same growth pattern as AddTransactionFlowRule, for the data element types passed to
    ''' RetrieveTransactionMetaData.
    ''' </summary>
    Public Sub AddDataElement(ByRef objDataElementType() As SoapApis.PaydiantReference.DataElementType, ByVal eDataType As SoapApis.PaydiantReference.DataElementType)
        Dim iSize As Integer

        If objDataElementType Is Nothing Then
            iSize = 0
        Else
            iSize = objDataElementType.Length
        End If

        'INCREMENT BY 1
        ReDim Preserve objDataElementType(iSize)
        'CLEAR IT
        objDataElementType(iSize) = New SoapApis.PaydiantReference.DataElementType
        'ADD IT
        objDataElementType(iSize) = eDataType
    End Sub

    ''' <summary>
    ''' Aborts and kills the client's connections without disposing or clearing it, so the next
    ''' request reuses the same client object. Any exception here is swallowed, so this method never
    ''' raises one.
    ''' </summary>
    Public Sub AbortConnections() 'abort all current connections

        'KILLS THE NORMAL HTTP CONENCTION
        Try
            If m_objService Is Nothing = False Then
                m_objService.Abort()
                m_objService.KillConnections()
            End If
        Catch ex As Exception
            'DO NOTHING
        End Try
    End Sub

    ''' <summary>
    ''' Sends a cancel for a checkout token and Paydiant reference with a 20 second timeout. If
    ''' setup fails, the reply stays Nothing and the reason is in LastException from SetupService.
    ''' </summary>
    Public Function CancelTransaction(ByVal szCheckOutToken As String, ByVal szPaydientRef As String, ByVal eType As eScanType) As SoapApis.PaydiantReference.cancelTransactionResponse
        Dim objReply As SoapApis.PaydiantReference.cancelTransactionResponse = Nothing
        Dim objResult As cSetupServiceResult = SetupService(20)

        If objResult.m_bResult Then
            Dim objRequest As New SoapApis.PaydiantReference.cancelTransactionRequest

            objRequest.merchantId = m_szMerchantID
            objRequest.merchantKey = m_szMerchantKey
            objRequest.storeLocationId = m_szStoreLocationID
            objRequest.checkoutToken = szCheckOutToken
            objRequest.paydiantTransactionRefId = szPaydientRef
            ' The till's ECR number is sent as terminal ID on every request.
            objRequest.terminalId = m_objThisEcr.EcrNo

            Try
                objReply = m_objService.cancelTransaction(objRequest)
            Catch ex As Exception
                HandleException(ex, 6148)
            End Try
        End If

        Return objReply
    End Function

    ''' <summary>
    ''' Fetches the data elements named in objDataElementType, as built by AddDataElement, for a
    ''' token and reference, allowing 90 seconds.
    ''' </summary>
    Public Function RetrieveTransactionMetaData(ByVal szCheckOutToken As String, ByVal szPaydiantTransactionRefId As String, ByVal objDataElementType() As SoapApis.PaydiantReference.DataElementType, ByVal eType As eScanType) As SoapApis.PaydiantReference.RetrieveTransactionMetadataResponse
        Dim objReply As SoapApis.PaydiantReference.RetrieveTransactionMetadataResponse = Nothing
        Dim objResult As cSetupServiceResult = SetupService(90)

        If objResult.m_bResult Then
            Dim objRequest As New SoapApis.PaydiantReference.RetrieveTransactionMetadataRequest

            objRequest.merchantId = m_szMerchantID
            objRequest.merchantKey = m_szMerchantKey
            objRequest.storeLocationId = m_szStoreLocationID
            objRequest.checkoutToken = szCheckOutToken
            objRequest.dataElementTypes = objDataElementType
            objRequest.paydiantTransactionRefId = szPaydiantTransactionRefId
            objRequest.terminalId = m_objThisEcr.EcrNo

            Try
                objReply = m_objService.RetrieveTransactionMetadata(objRequest)
            Catch ex As Exception
                HandleException(ex, 6148)
            End Try
        End If

        Return objReply
    End Function

    Public Function ObtainCheckoutToken(ByVal eType As eScanType) As SoapApis.PaydiantReference.obtainCheckoutTokenResponse
        Dim objReply As SoapApis.PaydiantReference.obtainCheckoutTokenResponse = Nothing
        ' Uses the longest timeout of the request methods, 120 seconds.
        Dim objResult As cSetupServiceResult = SetupService(120)

        If objResult.m_bResult Then
            Dim objRequest As New SoapApis.PaydiantReference.obtainCheckoutTokenRequest

            objRequest.merchantId = m_szMerchantID
            objRequest.merchantKey = m_szMerchantKey
            objRequest.storeLocationId = m_szStoreLocationID
            objRequest.terminalId = m_objThisEcr.EcrNo
            objRequest.tokenUsageType = SoapApis.PaydiantReference.TokenUsageType.CheckoutToken 'MUST BE THIS VALUE BASED ON EXAMPLE XML
            ' The generated SOAP proxy serialises the optional tokenUsageType element only when
            ' its Specified companion is True. Leaving it False would send the request without a
            ' usage type.
            objRequest.tokenUsageTypeSpecified = True

            Try
                objReply = m_objService.obtainCheckoutToken(objRequest)
            Catch ex As Exception
                HandleException(ex, 6148)
            End Try

            If objReply Is Nothing = False Then
                With objReply
                    ' Runs only when a reply arrived, since a failed setup or a throwing call
                    ' leaves objReply Nothing.
                    EposDatabase.cUtilities.FixField(.statusDetails)
                End With
            End If
        End If

        Return objReply
    End Function

    ''' <summary>
    ''' Sends the merchant's own transaction reference, the Paydiant reference, the flow rules and a
    ''' purchase ticket for dValue, with a 90 second timeout.
    ''' </summary>
    Public Function UpdateTransaction(ByVal szCheckOutToken As String, ByVal szTransRef As String, ByVal szPaydientRef As String, ByVal objTransFlowRule() As SoapApis.PaydiantReference.TransactionFlowRule, ByVal dValue As Double, ByVal eType As eScanType) As SoapApis.PaydiantReference.UpdateTransactionResponse
        Dim objReply As SoapApis.PaydiantReference.UpdateTransactionResponse = Nothing
        Dim objResult As cSetupServiceResult = SetupService(90)

        If objResult.m_bResult Then
            Dim objRequest As New SoapApis.PaydiantReference.UpdateTransactionRequest

            objRequest.merchantId = m_szMerchantID
            objRequest.merchantKey = m_szMerchantKey
            objRequest.storeLocationId = m_szStoreLocationID
            objRequest.checkoutToken = szCheckOutToken
            objRequest.merchantTransactionRefId = szTransRef
            objRequest.paydiantTransactionRefId = szPaydientRef
            objRequest.terminalId = m_objThisEcr.EcrNo
            objRequest.transactionFlowRules = objTransFlowRule
            ' The ticket carries dValue as both amount and subtotal with zero discount and tax. A
            ' value of 12.50 is therefore sent as amount 12.50 and subTotal 12.50.
            Dim objPurchaseTicket As New SoapApis.PaydiantReference.PurchaseTicket
            objPurchaseTicket.discountAmount = 0
            objPurchaseTicket.taxAmount = 0
            objPurchaseTicket.amount = dValue
            objPurchaseTicket.subTotal = dValue
            objPurchaseTicket.terminalId = m_objThisEcr.EcrNo
            objRequest.purchaseTicket = objPurchaseTicket

            Try
                objReply = m_objService.UpdateTransaction(objRequest)
            Catch ex As Exception
                HandleException(ex, 6148)
            End Try
        End If

        Return objReply
    End Function

    Private Sub CloseService()
        If m_objService Is Nothing = False Then
            ' The client is disposed and set to Nothing, so a later SetupService would create a
            ' fresh one.
            m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub

#Region "IDisposable Support"
    Private m_bdisposedValue As Boolean = False        ' To detect redundant calls

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.m_bdisposedValue Then
            ' Releases the client on the first Dispose only; repeat calls just set the flag again.
            CloseService()
        End If
        Me.m_bdisposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Only stores settings and makes no connection, so a URL of five characters or fewer surfaces
    ''' as a setup failure on the first request.
    ''' </summary>
    Public Sub New(ByVal objThisEcr As EposDatabase.cECRRec, ByVal szAppPath As String, ByVal szURL As String, ByVal iTimeOut As Integer, ByVal szMerchantID As String, ByVal szMerchantKey As String, ByVal szStoreLocationID As String, ByVal objProxy As SoapApis.SoapApis.cProxy.cGetProxyResult)
        URL = szURL
        WebServiceTimeout = iTimeOut
        m_objThisEcr = objThisEcr
        AppPath = szAppPath
        m_szMerchantID = szMerchantID
        m_szMerchantKey = szMerchantKey
        m_objProxy = objProxy
        m_szStoreLocationID = szStoreLocationID
        If objProxy Is Nothing = False Then
            ' Keep-alive is the inverse of the proxy's disable flag. Without a proxy result, both
            ' settings come from the global options.
            KeepAliveService = Not objProxy.m_bDisableKeepAliveOnWebServices
            SendChunked = objProxy.m_bSendDataInChunksOnWebServices
        Else
            KeepAliveService = Not EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.DisableKeepAliveForWebService)
            SendChunked = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.SendWebServeceDataInChunks)
        End If
    End Sub
End Class
