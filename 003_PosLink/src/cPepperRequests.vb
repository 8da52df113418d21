' Sends requests to a remote HTTP API for customer transactions, payments, user details, open
' orders, order updates and refunds, and maps each JSON reply into a result object that carries
' m_bError and an error text. Most calls build their URL from the configured base through
' PepperURL and their Authorization and x-application-id headers through MakePepperHeaders. Order
' updates and refunds instead take a notification URL and build their headers inline. Every
' request goes through the one shared cWebRequest and is logged with cLog, with the token masked.
' Order writes and refunds return a task whose href is handed to cPollPepperEndPoint to follow the
' outcome.
Imports EposDatabase
Imports EposDatabase.cSimpleJSONRead
Imports EposWebComms
Partial Public Class cPepperRequests
    Implements IDisposable
    ''' <summary>
    ''' Passed as the first argument to every cLog.Log call and to cPollPepperEndPoint, so logging
    ''' and polling here share one application path.
    ''' </summary>
    Private m_szAppPath As String
    ''' <summary>
    ''' Given to cPollPepperEndPoint both in its constructor and again in Start.
    ''' </summary>
    Private m_szVersionString As String
    Private m_szLastException As String
    ''' <summary>
    ''' Base of every URL built through PepperURL; when it is Nothing or empty, the POST and PUT
    ''' helpers and GetOpenOrders return a "No URL Set" error and send nothing.
    ''' </summary>
    Private m_szBaseURL As String
    Private m_szApplicationID As String
    ''' <summary>
    ''' Timeout handed to cPollPepperEndPoint.Start by UpdatePepperOrder and RefundPepperItems;
    ''' GetPepperUserDetail uses its own iTimeout argument instead.
    ''' </summary>
    Private m_iTimeOut As Integer
    Private m_szLocation As String
    ''' <summary>
    ''' Sent as "Token " plus this value in the Authorization header; log lines print **** in its
    ''' place, while the application ID is logged as is.
    ''' </summary>
    Private m_szAPIToken As String
    Private m_iEcrNo As Integer
    Private m_szTerminalDescription As String
    Private m_szTerminalID As String
    ''' <summary>
    ''' Compared with each decoded order's location in GetOpenOrders, and must be non-empty before
    ''' RefundPepperItems builds any request.
    ''' </summary>
    Private m_szLocationID As String
    Private m_szCompanyCode As String
    ''' <summary>
    ''' The single web request object through which every HTTP call in this class is made.
    ''' </summary>
    Private m_objWebRequests As cWebRequest

#Region "IDisposable Support"
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        ' Both branches are empty, so disposing only records the disposed flag; nothing held by
        ' the instance, m_objWebRequests included, is released here.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Finalization is suppressed because Dispose(True) has already run for this instance.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Like the other string properties below, this turns an unset field into an empty string, so
    ''' callers can test Length or concatenate without a null check.
    ''' </summary>
    Public ReadOnly Property LastException As String
        Get
            If m_szLastException Is Nothing Then
                Return String.Empty
            Else
                Return m_szLastException
            End If
        End Get
    End Property


    ''' <summary>
    ''' Private because it is only read inside this class, by the order filter and the refund
    ''' precondition.
    ''' </summary>
    Private ReadOnly Property LocationID As String
        Get
            If m_szLocationID Is Nothing Then
                Return String.Empty
            Else
                Return m_szLocationID
            End If
        End Get
    End Property


    Public ReadOnly Property TerminalID As String
        Get
            If m_szTerminalID Is Nothing Then
                Return String.Empty
            Else
                Return m_szTerminalID
            End If
        End Get
    End Property

    ''' <summary>
    ''' Guarantees a trailing slash so endpoints such as "users/..." can be appended directly: a
    ''' base ending in "v1" yields "v1/", and a base that already ends in "/" is returned unchanged.
    ''' An unset base yields an empty string, which every caller treats as no URL being configured.
    ''' </summary>
    Private ReadOnly Property PepperURL As String
        Get
            If m_szBaseURL Is Nothing Then
                Return String.Empty
            Else
                Dim szReturn As String
                szReturn = Me.m_szBaseURL
                If Not szReturn.EndsWith("/") Then
                    szReturn &= "/"
                End If
                Return szReturn
            End If
        End Get
    End Property

    ''' <summary>
    ''' Read by MakePepperHeaders, so an unset token is sent as "Token " with nothing after it
    ''' rather than raising an error.
    ''' </summary>
    Private ReadOnly Property APIToken As String
        Get
            If m_szAPIToken Is Nothing Then
                Return String.Empty
            Else
                Return m_szAPIToken
            End If
        End Get
    End Property

    Private ReadOnly Property ApplicationID As String
        Get
            If m_szApplicationID Is Nothing Then
                Return String.Empty
            Else
                Return m_szApplicationID
            End If
        End Get
    End Property

    ''' <summary>
    ''' Posts JSON to a full URL with headers supplied by the caller. UpdatePepperOrder and
    ''' RefundPepperItems use it because their endpoints come from a notification URL rather than
    ''' from PepperURL.
    ''' </summary>
    Public Function DoPOSTRequest(ByVal szHTTPReq As String, ByVal objHeader As cWebRequest.cHeaderInfo, ByVal szData As String, ByVal eLogType As cLog.eLogType) As cWebRequest.cWebRequestResult
        cLog.Log(m_szAppPath, eLogType, "POST ->> " & szHTTPReq & " TOKEN ****" & " APPID " & ApplicationID)
        cLog.Log(m_szAppPath, eLogType, "Data ->> " & szData)
        Dim objRes As cWebRequest.cWebRequestResult = m_objWebRequests.DoPostRequest(szHTTPReq, objHeader, szData, "application/json", "application/json")
        ' A TLS or SSL failure is retried exactly once with identical arguments, and the second
        ' result is kept whatever it holds; the PUT helpers get no such retry.
        If objRes.m_bTLSError Or objRes.m_bSSLError Then
            objRes = m_objWebRequests.DoPostRequest(szHTTPReq, objHeader, szData, "application/json", "application/json")
        End If
        ' On failure LogResult rewrites m_szError on this same result object, so the caller
        ' receives the converted error text.
        LogResult(objRes, eLogType)
        Return objRes
    End Function

    ''' <summary>
    ''' Logs the same way as DoPOSTRequest, but returns the outcome of a single attempt.
    ''' </summary>
    Public Function DoPUTRequest(ByVal szHTTPReq As String, ByVal objHeader As cWebRequest.cHeaderInfo, ByVal szData As String, ByVal eLogType As cLog.eLogType) As cWebRequest.cWebRequestResult
        cLog.Log(m_szAppPath, eLogType, "PUT  ->> " & szHTTPReq & " TOKEN ****" & " APPID " & ApplicationID)
        cLog.Log(m_szAppPath, eLogType, "Data ->> " & szData)
        Dim objRes As cWebRequest.cWebRequestResult = m_objWebRequests.DoPUTRequest(szHTTPReq, objHeader, szData, "application/json", "application/json")
        LogResult(objRes, eLogType)
        Return objRes
    End Function

    ''' <summary>
    ''' Retries and logs exactly as DoPOSTRequest does, but the URL is PepperURL plus szEndPoint and
    ''' the auth headers come from MakePepperHeaders; eLogType defaults to the general log type when
    ''' omitted.
    ''' </summary>
    Private Function DoPepperPOSTRequest(ByVal szEndPoint As String, ByVal szData As String, Optional ByVal eLogType As cLog.eLogType = cLog.eLogType.ePepperLog) As cWebRequest.cWebRequestResult
        Dim objRes As cWebRequest.cWebRequestResult
        If Me.PepperURL.Length > 0 Then
            Dim szURL As String = Me.PepperURL & szEndPoint
            Dim arrHEaders As cWebRequest.cHeaderInfo = Nothing

            Me.MakePepperHeaders(arrHEaders)
            cLog.Log(m_szAppPath, eLogType, "POST ->> " & szURL & " TOKEN ****" & " APPID " & ApplicationID)
            cLog.Log(m_szAppPath, eLogType, "Data ->> " & szData)
            objRes = m_objWebRequests.DoPostRequest(szURL, arrHEaders, szData, "application/json", "application/json")
            If objRes.m_bTLSError Or objRes.m_bSSLError Then
                objRes = m_objWebRequests.DoPostRequest(szURL, arrHEaders, szData, "application/json", "application/json")
            End If
            LogResult(objRes, eLogType)
        Else
            ' With no base URL nothing is sent; a built error result is returned instead, so
            ' callers handle it like any other failed request.
            objRes = New cWebRequest.cWebRequestResult
            objRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError
            objRes.m_szError = "No URL Set"
        End If
        Return objRes
    End Function

    ''' <summary>
    ''' On error this logs every response header, then the body, status and error text, and replaces
    ''' m_szError with the output of GetJsonError. On success it logs the body, status and elapsed
    ''' seconds. The replacement is made on the result object the request helper goes on to return,
    ''' so the helper's caller sees it.
    ''' </summary>
    Private Sub LogResult(ByRef objRes As cWebRequest.cWebRequestResult, ByVal eLogType As cLog.eLogType)
        If objRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            If Not objRes.m_objHeaders Is Nothing Then
                For Each objRec As cWebRequest.cHeaderInfo.cHeaderInfoRec In objRes.m_objHeaders.m_arrHeaders
                    cLog.Log(m_szAppPath, eLogType, objRec.HeaderName & " : " & objRec.HeaderValue)
                Next objRec
            End If
            cLog.Log(m_szAppPath, eLogType, "Response ->> " & objRes.m_szData & " Stat: " & CInt(objRes.m_iStatusCode) & " Err: " & objRes.m_szError)
            objRes.m_szError = Me.GetJsonError(objRes.m_szError)
        Else
            cLog.Log(m_szAppPath, eLogType, "Response ->> " & objRes.m_szData & " Stat: " & CInt(objRes.m_iStatusCode) & " Time: " & objRes.m_dSeconds)
        End If
    End Sub


    ''' <summary>
    ''' Creates the header object when passed Nothing, which is why callers start with a Nothing
    ''' variable passed ByRef; the Authorization value has the form "Token " followed by the API
    ''' token.
    ''' </summary>
    Private Sub MakePepperHeaders(ByRef objHeader As cWebRequest.cHeaderInfo)
        If objHeader Is Nothing Then
            objHeader = New cWebRequest.cHeaderInfo
        End If
        objHeader.AddHeader("Authorization", "Token " & APIToken)
        objHeader.AddHeader("x-application-id", ApplicationID)
    End Sub

    ''' <summary>
    ''' PUT counterpart of DoPepperPOSTRequest, with the same "No URL Set" handling but without the
    ''' TLS or SSL retry.
    ''' </summary>
    Private Function DoPepperPUTRequest(ByVal szEndPoint As String, ByVal szData As String, ByVal eLogType As cLog.eLogType) As cWebRequest.cWebRequestResult
        Dim objRes As cWebRequest.cWebRequestResult
        If Me.PepperURL.Length > 0 Then
            Dim szURL As String = Me.PepperURL & szEndPoint
            Dim arrHEaders As cWebRequest.cHeaderInfo = Nothing

            Me.MakePepperHeaders(arrHEaders)
            cLog.Log(m_szAppPath, eLogType, "PUT ->> " & szURL & " TOKEN ****" & " APPID " & ApplicationID)
            cLog.Log(m_szAppPath, eLogType, "Data ->> " & szData)
            objRes = m_objWebRequests.DoPUTRequest(szURL, arrHEaders, szData, "application/json", "application/json")
            LogResult(objRes, eLogType)
        Else
            objRes = New cWebRequest.cWebRequestResult
            objRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError
            objRes.m_szError = "No URL Set"
        End If
        Return objRes
    End Function

    ''' <summary>
    ''' Fetches the user's transactions through DoPepperGetRequest and copies five fields of each
    ''' array element into a new cPepperTransaction.
    ''' </summary>
    Public Function GetPepperTransactions(ByVal szUserID As String) As cGetPepperTransactionsResult
        Dim objRes As New cGetPepperTransactionsResult
        Me.FixUserId(szUserID)
        ' The path uses the ID after FixUserId, so "p377XYZ" goes out as users/XYZ/transactions.
        Dim objTranRes As cWebRequest.cWebRequestResult = Me.DoPepperGetRequest("users/" & szUserID & "/transactions", cLog.eLogType.ePepperAPI)
        If objTranRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            Dim objJSON As New cSimpleJSONRead(objTranRes.m_szData)
            Dim objField As cSimpleJSONRead.cFieldRec = objJSON.GetValue("transactions")
            ' A missing transactions array, or one whose m_iMaxArray is -1, leaves
            ' m_arrPepperTransactions as the result was created and m_bError false.
            If Not objField Is Nothing AndAlso objField.m_iMaxArray > -1 Then
                For iLp As Integer = 0 To objField.m_iMaxArray
                    ' The array grows by one slot per element, so m_iMaxArray = 2 ends with
                    ' indices 0 to 2; a field absent from an element keeps the cPepperTransaction
                    ' default.
                    ReDim Preserve objRes.m_arrPepperTransactions(iLp)
                    objRes.m_arrPepperTransactions(iLp) = New cPepperTransaction
                    objField = objJSON.GetValue("transactions", iLp, "_id")
                    If Not objField Is Nothing Then
                        objRes.m_arrPepperTransactions(iLp).m_szTransactionID = objField.StringValue
                    End If
                    objField = objJSON.GetValue("transactions", iLp, "userId")
                    If Not objField Is Nothing Then
                        objRes.m_arrPepperTransactions(iLp).m_szCustomerID = objField.StringValue
                    End If
                    objField = objJSON.GetValue("transactions", iLp, "totalPayment")
                    If Not objField Is Nothing Then
                        objRes.m_arrPepperTransactions(iLp).m_dSalValue = objField.DoubleValue
                    End If
                    objField = objJSON.GetValue("transactions", iLp, "userFullName")
                    If Not objField Is Nothing Then
                        objRes.m_arrPepperTransactions(iLp).m_szName = objField.StringValue
                    End If
                    objField = objJSON.GetValue("transactions", iLp, "date")
                    If Not objField Is Nothing Then
                        objRes.m_arrPepperTransactions(iLp).m_dtDate = objField.DateValue
                    End If
                Next
            End If
        Else
            objRes.m_bError = True
            ' The error text passes through GetJsonError before it is stored.
            objRes.m_szError = Me.GetJsonError(objTranRes.m_szError)
        End If
        Return objRes
    End Function

    ''' <summary>
    ''' Builds post data from dTotalToPay with MakePepperTransPostData, posts it to
    ''' users/&lt;id&gt;/transactions, and copies the reply fields into the result.
    ''' </summary>
    Public Function MakePepperPayment(ByVal dTotalToPay As Double, ByVal dGratuityAmount As Double, ByVal szCurrencyCode As String, ByVal szUserID As String, ByVal szCustomerName As String, ByVal dtBusDate As Date, ByVal lLoyaltyUsedPoints As Int64, ByVal lLoyaltyGainedPoints As Int64) As cMakePepperPaymentResult
        Dim objRes As New cMakePepperPaymentResult

        If Not objRes.m_bError Then
            Me.FixUserId(szUserID)
            If Not objRes.m_bError Then
                ' The first three arguments are passed as zero; if building the post data fails,
                ' its error is returned and no request is sent.
                Dim objPostRes As cMakePepperTransPostDataResult = Me.MakePepperTransPostData(0, 0, 0, dTotalToPay)
                If Not objPostRes.m_bError Then
                    Dim objRESPE As cWebRequest.cWebRequestResult = Me.DoPepperPOSTRequest("users/" & szUserID & "/" & "transactions", objPostRes.m_szData, cLog.eLogType.ePepperAPI)
                    If objRESPE.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then

                        Dim objJSON As New cSimpleJSONRead(objRESPE.m_szData)
                        ' Each key missing from the reply leaves its result field at the default,
                        ' so a partial reply still yields a result without m_bError.
                        Dim objField As cSimpleJSONRead.cFieldRec = objJSON.GetValue("tenantid")
                        If Not objField Is Nothing Then
                            objRes.m_szTenantId = objField.StringValue
                        End If
                        objField = objJSON.GetValue("userid")
                        If Not objField Is Nothing Then
                            objRes.m_szUserId = objField.StringValue
                        End If
                        objField = objJSON.GetValue("userfullname")
                        If Not objField Is Nothing Then
                            objRes.m_szFullName = objField.StringValue
                        End If
                        objField = objJSON.GetValue("locationid")
                        If Not objField Is Nothing Then
                            objRes.m_szLocationId = objField.StringValue
                        End If
                        objField = objJSON.GetValue("registerid")
                        If Not objField Is Nothing Then
                            objRes.m_szRegisterId = objField.StringValue
                        End If
                        objField = objJSON.GetValue("totalprice")
                        If Not objField Is Nothing Then
                            objRes.m_dTotalPrice = objField.DoubleValue
                        End If
                        objField = objJSON.GetValue("totaltax")
                        If Not objField Is Nothing Then
                            objRes.m_dTotalTax = objField.DoubleValue
                        End If
                        objField = objJSON.GetValue("totalpayment")
                        If Not objField Is Nothing Then
                            objRes.m_dTotalPayment = objField.DoubleValue
                        End If
                        objField = objJSON.GetValue("totaltopay")
                        If Not objField Is Nothing Then
                            objRes.m_dTotalToPay = objField.DoubleValue
                        End If
                        objField = objJSON.GetValue("loyaltyearned")
                        If Not objField Is Nothing Then
                            objRes.m_loyaltyEarned = objField.LongValue
                        End If
                        objField = objJSON.GetValue("date")
                        If Not objField Is Nothing Then
                            objRes.m_dtDate = objField.DateValue
                        End If
                        objField = objJSON.GetValue("_id")
                        If Not objField Is Nothing Then
                            objRes.m_szID = objField.StringValue
                        End If
                        objField = objJSON.GetValue("type")
                        If Not objField Is Nothing Then
                            objRes.m_szType = objField.StringValue
                        End If
                        objField = objJSON.GetValue("state")
                        If Not objField Is Nothing Then
                            objRes.m_szState = objField.StringValue
                        End If
                        objField = objJSON.GetValue("updated")
                        If Not objField Is Nothing Then
                            objRes.m_dtUpdated = objField.DateValue
                        End If
                        objField = objJSON.GetValue("created")
                        If Not objField Is Nothing Then
                            objRes.m_dtCreated = objField.DateValue
                        End If
                        objField = objJSON.GetValue("paymenttype")
                        If Not objField Is Nothing Then
                            objRes.m_szPaymentType = objField.StringValue
                        End If
                        objField = objJSON.GetValue("shortcode")
                        If Not objField Is Nothing Then
                            objRes.m_szShortCode = objField.StringValue
                        End If
                        objField = objJSON.GetValue("loyaltyBurned")
                        If Not objField Is Nothing Then
                            objRes.m_loyaltyBurned = objField.LongValue
                        End If
                        If objJSON.UnReadFields > 0 Then
                            Threading.Thread.Sleep(0)
                        End If
                    Else
                        objRes.m_bError = True
                        ' The error text passes through GetJsonError here, after LogResult has
                        ' already applied it inside DoPepperPOSTRequest.
                        objRes.m_szError = Me.GetJsonError(objRESPE.m_szError)
                    End If
                Else
                    objRes.m_bError = True
                    objRes.m_szError = objPostRes.m_szError
                End If
            End If
        End If
        Return objRes
    End Function

    ''' <summary>
    ''' Requests the user record with awards_summary=true using the caller's timeout, then decodes
    ''' the same body twice: once for the profile fields and once through
    ''' cGetPepperUserRewardsResult for the awards.
    ''' </summary>
    Public Function GetPepperUserDetail(ByVal szUserID As String, ByVal iTimeout As Integer) As cGetPepperUserDetailResult
        Dim objRes As New cGetPepperUserDetailResult
        ' An empty ID returns "No User ID" without a request; this check runs before FixUserId
        ' strips any prefix.
        If szUserID.Length > 0 Then
            Me.FixUserId(szUserID)
            Dim objHeaders As cWebRequest.cHeaderInfo = Nothing
            Me.MakePepperHeaders(objHeaders)
            ' Built from PepperURL directly, so with no base URL configured the URL is only the
            ' relative path.
            Dim objWR As cWebRequest.cWebRequestResult = Me.DoGetRequestWithTimeout(Me.PepperURL & "users/" & szUserID & "?awards_summary=true", objHeaders, cLog.eLogType.ePepperAPI, iTimeout)
            ' A Nothing result is reported as "Failed To Get User", separately from a result that
            ' carries an error code.
            If Not objWR Is Nothing Then
                If objWR.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then

                    Dim objJSON As New cSimpleJSONRead(objWR.m_szData)
                    ' Each key missing from the reply leaves its result field at the default.
                    Dim objField As cSimpleJSONRead.cFieldRec = objJSON.GetValue("fullName")
                    If Not objField Is Nothing Then
                        objRes.m_szFullName = objField.StringValue
                    End If
                    objField = objJSON.GetValue("state")
                    If Not objField Is Nothing Then
                        objRes.m_szState = objField.StringValue
                    End If
                    objField = objJSON.GetValue("firstname")
                    If Not objField Is Nothing Then
                        objRes.m_szFirstName = objField.StringValue
                    End If
                    objField = objJSON.GetValue("lastname")
                    If Not objField Is Nothing Then
                        objRes.m_szLastName = objField.StringValue
                    End If
                    objField = objJSON.GetValue("tenantid")
                    If Not objField Is Nothing Then
                        objRes.m_szTenantID = objField.StringValue
                    End If
                    objField = objJSON.GetValue("_id")
                    If Not objField Is Nothing Then
                        objRes.m_szID = objField.StringValue
                    End If
                    objField = objJSON.GetValue("created")
                    If Not objField Is Nothing Then
                        objRes.m_dtCreated = objField.DateValue
                    End If
                    objField = objJSON.GetValue("isregisteredforpushnotifications")
                    If Not objField Is Nothing Then
                        objRes.m_bIsRegisteredForPushNotifications = objField.BoolValue
                    End If
                    objField = objJSON.GetValue("reviewcandidate")
                    If Not objField Is Nothing Then
                        objRes.m_bReviewCandidate = objField.BoolValue
                    End If
                    objField = objJSON.GetValue("hasprofilephoto")
                    If Not objField Is Nothing Then
                        objRes.m_bHasPhoto = objField.BoolValue
                    End If
                    objField = objJSON.GetValue("haspaymentcard")
                    If Not objField Is Nothing Then
                        objRes.m_bHasPaymentCard = objField.BoolValue
                    End If
                    objField = objJSON.GetValue("balance")
                    If Not objField Is Nothing Then
                        objRes.m_dBalance = objField.DoubleValue
                    End If
                    objField = objJSON.GetValue("points")
                    If Not objField Is Nothing Then
                        objRes.m_lPoints = objField.LongValue
                    End If
                    objField = objJSON.GetValue("subscribed")
                    If Not objField Is Nothing Then
                        objRes.m_bSubScribed = objField.BoolValue
                    End If
                    objField = objJSON.GetValue("tokens.activation")
                    If Not objField Is Nothing Then
                        objRes.m_szTokensActivation = objField.StringValue
                    End If
                    objField = objJSON.GetValue("demo")
                    If Not objField Is Nothing Then
                        objRes.m_bDemo = objField.BoolValue
                    End If
                    If objJSON.UnReadFields > 0 Then
                        Threading.Thread.Sleep(0)
                    End If
                    If Not objWR Is Nothing AndAlso objWR.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                        Dim objAwards As New cGetPepperUserRewardsResult
                        objAwards.DecodeJSON(objWR.m_szData)
                        ' Awards only replace m_arrAwards when decoding found some, so a reply
                        ' without awards leaves that field as the result was created.
                        If Not objAwards.m_arrAwards Is Nothing Then
                            objRes.m_arrAwards = objAwards.m_arrAwards
                        End If
                    End If
                Else
                    objRes.m_bError = True
                    objRes.m_szError = Me.GetJsonError(objWR.m_szError)
                End If
            Else
                objRes.m_bError = True
                objRes.m_szError = "Failed To Get User"
            End If
        Else
            objRes.m_bError = True
            objRes.m_szError = "No User ID"
        End If
        Return objRes
    End Function

    ''' <summary>
    ''' Fetches open orders from the order host and keeps only those at this instance's location
    ''' whose primary user equals szUserID.
    ''' </summary>
    Public Function GetOpenOrders(ByVal szNotificationURL As String, ByVal szUserID As String) As cGetOpenOrdersResult
        Dim objWR As cWebRequest.cWebRequestResult
        Dim objRes As New cGetOpenOrdersResult
        Dim szEndPoint As String = String.Empty
        If Me.PepperURL.Length > 0 Then
            Dim szURL As String = Me.PepperURL & "orders?isOpen=true"
            Dim arrHEaders As cWebRequest.cHeaderInfo = Nothing

            Me.MakePepperHeaders(arrHEaders)
            ' Every "-api" in the URL becomes "-order", so a base host containing "-api" is
            ' pointed at its "-order" counterpart while the path stays orders?isOpen=true.
            szURL = szURL.Replace("-api", "-order")
            cLog.Log(m_szAppPath, cLog.eLogType.ePepperAPI, "GET ->> " & szURL & " TOKEN ****" & " APPID " & ApplicationID)
            objWR = m_objWebRequests.DoGETRequest(szURL, arrHEaders, "application/json", "application/json")
            Me.LogResult(objWR, cLog.eLogType.ePepperAPI)
        Else
            objWR = New cWebRequest.cWebRequestResult
            objWR.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError
            objWR.m_szError = "No URL Set"
        End If

        ' Only an eError code counts as failure here, whereas the other methods require eNoError
        ' before they parse.
        If objWR.m_eErrorCode <> cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            Dim objJSON As New cSimpleJSONRead(objWR.m_szData)
            Dim objField As cSimpleJSONRead.cFieldRec = objJSON.GetValue("items")
            If Not objField Is Nothing AndAlso objField.m_iMaxArray > -1 Then
                For iLp As Integer = 0 To objField.m_iMaxArray
                    Dim objPepperOrder As New cPepperOrder
                    objPepperOrder.DeCode(objJSON, iLp)
                    ' szUserID is compared exactly as passed, because this method applies no
                    ' FixUserId stripping.
                    If objPepperOrder.m_szLocationID = Me.LocationID AndAlso objPepperOrder.m_szPrimaryUserID = szUserID Then
                        Dim iIDX As Integer
                        ' The array grows by one per match: the first match goes to index 0 and a
                        ' third to index 2. With no match, m_arrOrders stays Nothing and m_bError
                        ' stays false.
                        If objRes.m_arrOrders Is Nothing Then
                            iIDX = 0
                        Else
                            iIDX = objRes.m_arrOrders.Length
                        End If
                        ReDim Preserve objRes.m_arrOrders(iIDX)
                        objRes.m_arrOrders(iIDX) = objPepperOrder
                    End If
                Next
            End If
        Else
            objRes.m_szError = objWR.m_szError
            objRes.m_bError = True
        End If
        Return objRes
    End Function


    ''' <summary>
    ''' Creates or updates an order on the notification host using the token and application ID
    ''' given as arguments, not the instance fields, then follows the returned task through
    ''' cPollPepperEndPoint.
    ''' </summary>
    Public Function UpdatePepperOrder(ByVal szNotificationURL As String, ByVal szAPIToken As String, szApplicationID As String, ByVal szOrderOrderID As String, ByVal szOrderJSON As String, ByRef objPepperCustomer As cTransItem, ByVal objThisEcr As cECRRec) As cUpdatePepperOrderResult
        Dim objRes As cWebRequest.cWebRequestResult
        Dim szEndPoint As String = String.Empty
        Dim objHeaders As New cWebRequest.cHeaderInfo
        objHeaders.AddHeader("Authorization", "Token " & szAPIToken)
        objHeaders.AddHeader("x-application-id", szApplicationID)
        Dim objFinalRes As New cUpdatePepperOrderResult
        objFinalRes.m_bError = False
        objFinalRes.ErrorMessage = String.Empty
        objFinalRes.OrderID = szOrderOrderID
        ' The checksum is taken over the outgoing JSON before sending, and it is returned even
        ' when the request fails.
        objFinalRes.CheckSum = cUtilities.StringChecksum(szOrderJSON)
        Dim bNew As Boolean = False
        ' An empty order ID means a new order: it is POSTed to ibs/orders with bNew true;
        ' otherwise it is PUT to ibs/orders/<id>. Only the POST path gets the TLS or SSL retry.
        If szOrderOrderID.Length = 0 Then
            bNew = True
            szEndPoint = szNotificationURL & "ibs/orders"
            objRes = Me.DoPOSTRequest(szEndPoint, objHeaders, szOrderJSON, cLog.eLogType.ePepperAPI)
        Else
            szEndPoint = szNotificationURL & "ibs/orders/" & szOrderOrderID
            objRes = Me.DoPUTRequest(szEndPoint, objHeaders, szOrderJSON, cLog.eLogType.ePepperAPI)
        End If
        If objRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objFinalRes.ErrorMessage = objRes.m_szError
            objFinalRes.m_bError = True
        Else
            Dim objJSON As New cSimpleJSONRead(objRes.m_szData)
            Dim objTask As New cTaskItem
            objTask.DecodeJSON(objJSON)
            ' Both a task ID and an href are needed before polling; otherwise the result names
            ' which of the two is missing.
            If objTask.m_szTaskID.Length > 0 Then
                If objTask.m_szHRef.Length > 0 Then
                    Dim bRemovePayment As Boolean = False
                    Dim objPoll As New cPollPepperEndPoint(m_szAppPath, m_szVersionString)
                    ' objFinalRes, the object this method returns, is handed to Start along with
                    ' the customer item and ECR record; RefundPepperItems reads the error fields
                    ' of such an object back after the same call.
                    objPoll.Start(objTask, objHeaders, m_szAppPath, m_iTimeOut, bNew, objFinalRes, szNotificationURL, szApplicationID, szAPIToken, objPepperCustomer, bRemovePayment, objThisEcr, m_szVersionString)
                Else
                    objFinalRes.m_bError = True
                    objFinalRes.ErrorMessage = "No Href"
                End If
            Else
                objFinalRes.m_bError = True
                objFinalRes.ErrorMessage = "No Task ID"
            End If

        End If
        Return objFinalRes
    End Function

    ''' <summary>
    ''' Validates its inputs in a fixed order, builds a refund JSON body by hand, posts it to
    ''' orders/&lt;id&gt;/Refunds on the notification URL, and polls the returned task.
    ''' </summary>
    Public Function RefundPepperItems(ByVal szUserID As String, ByVal dTotalToPay As Double, ByVal szOrderID As String, ByVal arrItems() As cPepperBasket, ByVal szNotificationURL As String, ByVal objThisEcr As cECRRec) As cMakePepperPaymentResult
        Dim objRes As New cMakePepperPaymentResult
        Dim bTips As Boolean = False
        ' The checks run in this order: location, user ID, order ID, items not Nothing, items not
        ' empty. The first failing check sets the error, and no request is sent.
        If Me.LocationID.Length > 0 Then
            If szUserID.Length > 0 Then
                If szOrderID.Length > 0 Then
                    If Not arrItems Is Nothing Then
                        If arrItems.Length > 0 Then
                            ' refundTips is true if any line is a tip; tip lines never appear in
                            ' the items list built below.
                            For Each objITem As cPepperBasket In arrItems
                                If objITem.m_eItemType = cTransItem.eLineTypes.ePepperTip Then
                                    bTips = True
                                    Exit For
                                End If
                            Next
                            Dim szJSON As String = String.Empty
                            szJSON &= "{"
                            szJSON &= cUtilities.AddJSONField("userId", szUserID, True, True)
                            szJSON &= cUtilities.AddJSONField("refundTips", bTips, False, True)


                            szJSON &= cUtilities.AddJSONField("items", "[", False, False)
                            Dim szItemBlocks As String = String.Empty
                            ' Only menu-item lines with non-zero quantity are listed, separated by
                            ' commas. For lines [tip, menu qty 2, menu qty 0], the body carries
                            ' refundTips true and a single item with quantity 2. A basket of only
                            ' tips sends an empty items array.
                            For iitems As Integer = 0 To arrItems.Length - 1
                                If arrItems(iitems).m_iQty <> 0 AndAlso arrItems(iitems).m_eItemType = cTransItem.eLineTypes.ePepperMenuItem Then
                                    If szItemBlocks.Length > 0 Then
                                        szItemBlocks &= ","
                                    End If
                                    szItemBlocks &= "{"
                                    szItemBlocks &= cUtilities.AddJSONField("id", arrItems(iitems).m_szID, False, True)
                                    szItemBlocks &= cUtilities.AddJSONField("quantity", arrItems(iitems).m_iQty, False, False)
                                    szItemBlocks &= "}"
                                End If
                            Next
                            szJSON &= szItemBlocks
                            szJSON &= "]"

                            szJSON &= "}"
                            Dim objHeaders As New cWebRequest.cHeaderInfo
                            ' Reads the raw token and application ID fields rather than the
                            ' null-safe properties, and adds x-api-version 10, which no other
                            ' request here sends.
                            objHeaders.AddHeader("Authorization", "Token " & Me.m_szAPIToken)
                            objHeaders.AddHeader("x-application-id", Me.m_szApplicationID)
                            objHeaders.AddHeader("x-api-version", "10")
                            Dim szEndPoint As String = szNotificationURL & "orders/" & szOrderID & "/Refunds"
                            Dim objWR As cWebRequest.cWebRequestResult = Me.DoPOSTRequest(szEndPoint, objHeaders, szJSON, cLog.eLogType.ePepperAPI)
                            If objWR.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                                objRes.m_szError = objWR.m_szError
                                objRes.m_bError = True
                            Else
                                Dim objJSON As New cSimpleJSONRead(objWR.m_szData)
                                Dim objItemTask As New cTaskItem
                                objItemTask.DecodeJSON(objJSON)
                                If objItemTask.m_szTaskID.Length > 0 Then
                                    If objItemTask.m_szHRef.Length > 0 Then
                                        Dim objPoll As New cPollPepperEndPoint(m_szAppPath, m_szVersionString)
                                        Dim objFinalRes As New cUpdatePepperOrderResult
                                        ' Polled as not new, with no customer item and no payment
                                        ' removal; afterwards the poll's error message and flag
                                        ' are copied into the payment result.
                                        objPoll.Start(objItemTask, objHeaders, m_szAppPath, m_iTimeOut, False, objFinalRes, szNotificationURL, m_szApplicationID, m_szAPIToken, Nothing, False, objThisEcr, m_szVersionString)
                                        objRes.m_szError = objFinalRes.ErrorMessage
                                        objRes.m_bError = objFinalRes.m_bError
                                        If Not objRes.m_bError Then
                                            ' On success the reported total is dTotalToPay as
                                            ' passed in, not a value read from any reply.
                                            objRes.m_dTotalPayment = dTotalToPay
                                        End If
                                    Else
                                        objRes.m_bError = True
                                        objRes.m_szError = "No Href"
                                    End If
                                Else
                                    objRes.m_bError = True
                                    objRes.m_szError = "No Task ID"
                                End If
                            End If

                        Else
                            objRes.m_bError = True
                            objRes.m_szError = "No Items To Refund"
                        End If
                    Else
                        objRes.m_bError = True
                        objRes.m_szError = "No Items To Refund"
                    End If
                Else
                    objRes.m_bError = True
                    objRes.m_szError = "No OrderID"
                End If
            Else
                objRes.m_bError = True
                objRes.m_szError = "No UserID"
            End If
        Else
            objRes.m_bError = True
            objRes.m_szError = "No LocationID Set"
        End If
        Return objRes
    End Function

    ''' <summary>
    ''' Strips a leading "p377", matched case-insensitively, in place: "P377ABC" becomes "ABC"
    ''' because Mid starts at character 5. Nothing, empty and other IDs are left unchanged.
    ''' </summary>
    Private Sub FixUserId(ByRef szUserId As String)
        If Not szUserId Is Nothing AndAlso szUserId.Length > 0 AndAlso szUserId.ToLower.StartsWith("p377") Then
            szUserId = Mid(szUserId, 5)
        End If
    End Sub
End Class
