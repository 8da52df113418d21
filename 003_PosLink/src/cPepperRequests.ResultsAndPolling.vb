' Holds the result, task and record types used by the cPepperRequests calls, plus a poller that
' waits on an asynchronous task until it finishes. Most result classes pair an m_bError flag with
' an error text. Many string properties turn a Nothing backing field into String.Empty, so callers
' can test Length without a null check. cPollPepperEndPoint.Start copies its arguments into fields
' and runs DoPoll either inline or on a new thread. DoPoll repeatedly GETs the task href through
' DoGetRequest, decodes each reply into a fresh cTaskItem and writes the outcome into the
' cUpdatePepperOrderResult the caller passed in. When a new order's task reports DONE,
' GetPepperOrder fetches the order so its pin code and pass phrase can be copied back.
Imports EposWebComms
Imports EposWebComms.cWebRequest
Imports EposDatabase
Imports System.Threading
Imports Newtonsoft.Json.JsonConvert

Partial Public Class cPepperRequests
    ''' <summary>
    ''' Carries only an error flag and text; the constructor sets the text to String.Empty so
    ''' callers can test its length straight away.
    ''' </summary>
    Public Class cDoPreAuthResult
        Public m_bError As Boolean
        Public m_szError As String
        Public Sub New()
            m_szError = String.Empty
        End Sub
    End Class

    Partial Public Class cPosLinkOrder
        Partial Public Class cPosLinkOrderItem
            ''' <summary>
            ''' Appends one adjustment by growing the array one slot and copying the old entries, so
            ''' each call copies the whole array. When the array is Nothing, the first call makes a
            ''' one-element array. With two entries already present, iThisIndex is 2 and ReDim
            ''' Preserve to upper bound 2 gives three slots, with the new total at index 2.
            ''' </summary>
            Public Sub AddAdjustMentTotal(ByVal objTotal As cPosLinkAdjustmentTotal)
                Dim iThisIndex As Integer
                If m_arrAdjTotals Is Nothing Then
                    iThisIndex = 0
                Else
                    iThisIndex = m_arrAdjTotals.Length
                End If
                ReDim Preserve m_arrAdjTotals(iThisIndex)
                m_arrAdjTotals(iThisIndex) = objTotal
            End Sub
            ''' <summary>
            ''' Sums Value over every stored adjustment; if nothing was ever added, the array is
            ''' Nothing and the total is 0.
            ''' </summary>
            Public ReadOnly Property TotalAdjustments As Decimal
                Get
                    Dim dTotal As Decimal
                    dTotal = 0
                    If m_arrAdjTotals Is Nothing = False Then
                        For Each objItem In m_arrAdjTotals
                            dTotal = dTotal + CDbl(objItem.Value)
                        Next
                    End If
                    Return dTotal
                End Get
            End Property

            ''' <summary>
            ''' This property and the similar ones after it share one pattern: the getter maps a
            ''' Nothing backing field to String.Empty, so reads never return Nothing, while the
            ''' setter stores whatever it is given, including Nothing.
            ''' </summary>
            Public Property UserId As String
                Get
                    If m_szUserID Is Nothing Then
                        Return String.Empty
                    Else
                        Return m_szUserID
                    End If
                End Get
                Set(value As String)
                    m_szUserID = value
                End Set
            End Property
            Public Property LocationId As String
                Get
                    If m_szLocationID Is Nothing Then
                        Return String.Empty
                    Else
                        Return m_szLocationID
                    End If
                End Get
                Set(value As String)
                    m_szLocationID = value
                End Set
            End Property
            Public Property PinCode As String
                Get
                    If m_szPinCode Is Nothing Then
                        Return String.Empty
                    Else
                        Return m_szPinCode
                    End If
                End Get
                Set(value As String)
                    m_szPinCode = value
                End Set
            End Property
            Public Property PassPhrase As String
                Get
                    If m_szPassPhrase Is Nothing Then
                        Return String.Empty
                    Else
                        Return m_szPassPhrase
                    End If
                End Get
                Set(value As String)
                    m_szPassPhrase = value
                End Set
            End Property
            Public Property OrderID As String
                Get
                    If m_szOrderID Is Nothing Then
                        Return String.Empty
                    Else
                        Return m_szOrderID
                    End If
                End Get
                Set(value As String)
                    m_szOrderID = value
                End Set
            End Property
            Public Property PhotoBase64 As String
                Get
                    If m_szPhotoBase64 Is Nothing Then
                        Return String.Empty
                    Else
                        Return m_szPhotoBase64
                    End If
                End Get
                Set(value As String)
                    m_szPhotoBase64 = value
                End Set
            End Property
            ''' <summary>
            ''' True only when the condiment array exists and holds at least one entry; an item that
            ''' was never given condiments reports False.
            ''' </summary>
            Public ReadOnly Property HasCondiements As Boolean
                Get
                    If m_arrCondiments Is Nothing = False AndAlso m_arrCondiments.Length > 0 Then
                        Return True
                    Else
                        Return False
                    End If
                End Get
            End Property
            ''' <summary>
            ''' Works like AddAdjustMentTotal: grows m_arrCondiments by one slot per call, keeps
            ''' existing entries in order and places the new modifier last.
            ''' </summary>
            Public Sub AddCondiments(objModifer As cPosLinkOrderItem)
                Dim iThisIndex As Integer
                If m_arrCondiments Is Nothing = True Then
                    iThisIndex = 0
                Else
                    iThisIndex = m_arrCondiments.Length
                End If
                ReDim Preserve m_arrCondiments(iThisIndex)
                m_arrCondiments(iThisIndex) = objModifer
            End Sub
        End Class
        ''' <summary>
        ''' The error text starts empty, so a result with no error set has a zero-length message
        ''' rather than Nothing.
        ''' </summary>
        Public Class cDecodePosLinkJSONResult
            Public m_bError As Boolean
            Public m_szError As String = String.Empty
        End Class
        ''' <summary>
        ''' eNotSet is member zero, so an unassigned field of this type holds it by default.
        ''' </summary>
        Public Enum eRemoveServiceChargeStatus
            eNotSet 'check for extras if not selected
            eRemove 'remove service charge
            eDontRemove 'keep service charge, even if extras
        End Enum
    End Class
    ''' <summary>
    ''' Field-only record with no behaviour of its own; instances are collected in
    ''' cGetPepperTransactionsResult.m_arrPepperTransactions.
    ''' </summary>
    Public Class cPepperTransaction
        Public m_szTransactionID As String
        Public m_dtDate As Date
        Public m_szName As String
        Public m_szCustomerID As String
        Public m_dTotalBalance As Double
        Public m_dSalValue As Double
        Public m_dRefundValue As Double
    End Class
    ''' <summary>
    ''' m_arrPepperTransactions stays Nothing until something fills it, so callers must test it
    ''' before iterating.
    ''' </summary>
    Public Class cGetPepperTransactionsResult
        Public m_bError As Boolean = False
        Public m_szError As String = String.Empty
        Public m_arrPepperTransactions() As cPepperTransaction
    End Class
    ''' <summary>
    ''' Only the order id is private, exposed through OrderID so reads never return Nothing; the
    ''' other public fields may remain Nothing or zero.
    ''' </summary>
    Public Class cMakePepperPaymentResult
        Public m_bError As Boolean = False
        Public m_szError As String = String.Empty

        Public m_szID As String
        Public m_szTenantId As String
        Public m_szUserId As String
        Private m_szOrderId As String
        Public m_szLocationId As String
        Public m_szRegisterId As String
        Public m_dTotalPrice As Double
        Public m_dTotalTax As Double
        Public m_dTotalPayment As Double
        Public m_dTotalToPay As Double
        Public m_loyaltyEarned As Long
        Public m_loyaltyBurned As Long
        Public m_szType As String
        Public m_szState As String
        Public m_szFullName As String
        Public m_szPaymentType As String
        Public m_szShortCode As String
        Public m_dtDate As Date
        Public m_dtUpdated As Date
        Public m_dtCreated As Date

        Public Property OrderID As String
            Get
                If m_szOrderId Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szOrderId
                End If
            End Get
            Set(value As String)
                m_szOrderId = value
            End Set
        End Property

    End Class
    ''' <summary>
    ''' eNONE is member zero and therefore the default for an unassigned field of this type.
    ''' </summary>
    Public Enum eNumPaymentType
        eNONE
        eAPP
        eCASH
        eCARD
    End Enum
    ''' <summary>
    ''' Shared outcome object for a polled update. cPollPepperEndPoint.Start receives it, and DoPoll
    ''' writes the error state, order id and codes into it. The caller keeps the same reference and
    ''' reads those values from it.
    ''' </summary>
    Public Class cUpdatePepperOrderResult
        Public m_bError As Boolean
        Public m_eErrorType As enumErrorType
        Private m_szError As String
        Private m_szOrderID As String
        Private m_szChecksum As String
        Public m_dTotalPayment As Decimal
        ''' <summary>
        ''' Set True by DoPoll after any successful GET of the task and never reset there, so it
        ''' stays True even if later polls fail.
        ''' </summary>
        Public m_bGotResponse As Boolean 'if not then perm hold
        ''' <summary>
        ''' Filled only when a new order's task reaches DONE and the fetched order decodes;
        ''' otherwise both keep these empty defaults.
        ''' </summary>
        Public m_szPinCode As String = String.Empty
        Public m_szPassPhrase As String = String.Empty
        ''' <summary>
        ''' Copied from Start's bOnThread, so the holder can tell whether DoPoll ran inline or on a
        ''' separate thread.
        ''' </summary>
        Public m_bThreaded As Boolean
        Public Property CheckSum As String
            Get
                If m_szChecksum Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szChecksum
                End If
            End Get
            Set(value As String)
                m_szChecksum = value
            End Set
        End Property
        Public Property ErrorMessage As String
            Get
                If m_szError Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szError
                End If
            End Get
            Set(value As String)
                m_szError = value
            End Set
        End Property
        Public Property OrderID As String
            Get
                If m_szOrderID Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szOrderID
                End If
            End Get
            Set(value As String)
                m_szOrderID = value
            End Set
        End Property

        ''' <summary>
        ''' eTimeOut comes from a transport timeout, and eCardAuthFailure from error codes
        ''' E-ORD-6003 and E-ORD-6004. Any other failure gives eUnknownError. eNoError is member
        ''' zero and so the default.
        ''' </summary>
        Enum enumErrorType
            eNoError
            eUnknownError
            eCardAuthFailure
            eTimeOut
        End Enum
    End Class
    ''' <summary>
    ''' When commit is called, we get back a TaskID, then need to poll that
    ''' </summary>
    Public Class cTaskItem
        ''' <summary>
        ''' Filled by DecodeJSON from one task reply. DoPoll uses m_szHRef as the URL to poll and
        ''' m_ietaMs to size its wait window. It uses m_szStatus to choose the next step and
        ''' m_szresultId as the order id once the status is DONE.
        ''' </summary>
        Public m_szTaskID As String
        Public m_szStatus As String = String.Empty
        Public m_ietaMs As Integer
        Public m_dtupdatedAt As Date
        Public m_dtcreatedAt As Date
        Public m_szresultHref As String
        Public m_szresultId As String
        ''' <summary>
        ''' Kept private and read through ErrorMessage, whose getter turns Nothing into
        ''' String.Empty.
        ''' </summary>
        Private m_szerrorMessage As String = String.Empty
        Public m_szerrorCode As String
        Public m_szHRef As String

        Public ReadOnly Property ErrorMessage As String
            Get
                If m_szerrorMessage Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szerrorMessage
                End If
            End Get
        End Property

        ''' <summary>
        ''' Overwrites every field from the decoder, one key per field, so a reused instance keeps
        ''' nothing from an earlier reply; DoPoll still builds a new instance for each reply.
        ''' </summary>
        Public Sub DecodeJSON(objDecoder As cSimpleJSONRead)
            m_szHRef = objDecoder.GetString("href")
            m_szTaskID = objDecoder.GetString("id")
            m_szStatus = objDecoder.GetString("status")
            m_ietaMs = objDecoder.GetInteger("etaMs")
            m_dtupdatedAt = objDecoder.GetDate("updatedAt")
            m_dtcreatedAt = objDecoder.GetDate("createdAt")
            m_szresultHref = objDecoder.GetString("resultHref")
            m_szresultId = objDecoder.GetString("resultId")
            m_szerrorMessage = objDecoder.GetString("errorMessage")
            m_szerrorCode = objDecoder.GetString("errorCode")
        End Sub
    End Class
    ''' <summary>
    ''' GetPepperOrder sets either m_bError with m_szError, or m_objOrder, never both.
    ''' </summary>
    Public Class cGetPepperOrderResult
        Public m_szError As String = String.Empty
        Public m_bError As Boolean = False
        Public m_objOrder As cPosLinkOrder
    End Class
    ''' <summary>
    ''' Pepper Requests Async, once an AddItem, Commit Is done, this will poll for the result
    ''' </summary>
    Public Class cPollPepperEndPoint
        ''' <summary>
        ''' The task from the original submit. Its href and etaMs drive the whole poll, while each
        ''' reply is decoded into a separate cTaskItem.
        ''' </summary>
        Private m_objTask As cTaskItem 'what we are waiting on
        Private m_objHeader As cHeaderInfo
        Private m_objWebRequests As cWebRequest
        Private m_szAppPath As String
        Private m_szVersionString As String
        Private m_bNewOrder As Boolean
        Private m_szNotificationURL As String
        Private m_objThisEcr As EposDatabase.cECRRec
        Private m_szAPIToken As String = ""
        Private m_szApplicationID As String = ""
        ''' <summary>
        ''' Same object the caller passed to Start, so every write DoPoll makes is visible through
        ''' the caller's reference.
        ''' </summary>
        Private m_objRet As cUpdatePepperOrderResult
        ''' <summary>
        ''' Optional transaction item. When present, DoPoll raises and lowers its PendingCallBack
        ''' count around the poll and copies the order id and codes into it on success.
        ''' </summary>
        Private m_objPepperCustomer As EposDatabase.cTransItem = Nothing
        ''' <summary>
        ''' Builds the web request object once from these arguments. Later calls to Start replace
        ''' m_szAppPath and m_szVersionString but do not rebuild it.
        ''' </summary>
        Public Sub New(szAppPath As String, szVersionString As String)
            m_szAppPath = szAppPath
            m_szVersionString = szVersionString
            m_objWebRequests = New EposWebComms.cWebRequest(szAppPath, szVersionString)
        End Sub
        ''' <summary>
        ''' Stores every argument in fields because DoPoll takes no parameters and reads them from
        ''' the instance, which also lets it serve as a thread start routine. With bOnThread False
        ''' the call blocks until polling ends. With True it returns at once while the new thread
        ''' writes into objRet, so objRet holds its final values only after that thread finishes.
        ''' </summary>
        Public Sub Start(objTask As cTaskItem, objHeader As cHeaderInfo, _
                         szAppPath As String, iTimeOutSeconds As Integer, _
                         bNewOrder As Boolean, _
                         ByRef objRet As cUpdatePepperOrderResult, _
                         szNotificationURL As String,
                         szApplicationID As String,
                         szAPIToken As String,
                         objPepperCustomer As EposDatabase.cTransItem,
                         bOnThread As Boolean,
                         ByVal objThisEcr As EposDatabase.cECRRec,
                         szVersionString As String)
            m_objTask = objTask
            m_objHeader = objHeader
            m_szAppPath = szAppPath
            m_szVersionString = szVersionString
            m_szNotificationURL = szNotificationURL
            m_objThisEcr = objThisEcr
            m_szAPIToken = szAPIToken
            ' Only the timeout of the existing web request changes here; it applies to each GET
            ' made by DoPoll and GetPepperOrder.
            m_objWebRequests.TimeOutSeconds = iTimeOutSeconds
            m_bNewOrder = bNewOrder
            m_objRet = objRet
            m_szApplicationID = szApplicationID
            m_objPepperCustomer = objPepperCustomer
            ' Set before the thread starts, so the flag is already in place when any poll result
            ' is written.
            m_objRet.m_bThreaded = bOnThread
            If bOnThread = True Then
                Dim objThread As New Thread(AddressOf DoPoll)
                objThread.Start()
            Else
                DoPoll()
            End If
        End Sub
        ''' <summary>
        ''' Logs the URL and sends the GET with JSON content type and accept values. It then hands
        ''' the reply to LogResult, which on failure replaces m_szError with the extracted JSON
        ''' message before the reply is returned.
        ''' </summary>
        Public Function DoGetRequest(szHTTPReq As String, objHeader As cWebRequest.cHeaderInfo, eLogType As cLog.eLogType) As EposWebComms.cWebRequest.cWebRequestResult
            cLog.Log(m_szAppPath, eLogType, "GET ->> " & szHTTPReq)
            Dim objRes As EposWebComms.cWebRequest.cWebRequestResult = m_objWebRequests.DoGETRequest(szHTTPReq, objHeader, "application/json", "application/json")
            LogResult(objRes, eLogType)
            Return objRes
        End Function
        ''' <summary>
        ''' Logs the body and status of every reply, adding the error text for failures or the
        ''' elapsed seconds for successes. On failure it rewrites objRes.m_szError in place with
        ''' GetJsonError, so callers receive the shorter message.
        ''' </summary>
        Private Sub LogResult(ByRef objRes As EposWebComms.cWebRequest.cWebRequestResult, eLogType As cLog.eLogType)
            If objRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                cLog.Log(m_szAppPath, eLogType, "Response ->> " & objRes.m_szData & " Stat: " & objRes.m_iStatusCode & " Err: " & objRes.m_szError)
                objRes.m_szError = GetJsonError(objRes.m_szError)
            Else
                cLog.Log(m_szAppPath, eLogType, "Response ->> " & objRes.m_szData & " Stat: " & objRes.m_iStatusCode & " Time: " & objRes.m_dSeconds)
            End If
        End Sub
        ''' <summary>
        ''' Pulls a readable message from an error body, trying in order: the message key through
        ''' the decoder, a raw text search for that key, a pre element, a title element, and finally
        ''' the whole input. Nothing input returns an empty string, and so does an empty input.
        ''' </summary>
        Private Function GetJsonError(szData As String) As String
            Dim szError As String = String.Empty 'get the JSON error out
            If szData Is Nothing = False AndAlso szData.Length > 0 Then
                Dim objDecoder As New cSimpleJSONRead(szData)
                szError = objDecoder.GetString("message")
                If szError.Length = 0 Then
                    ' Fallback for bodies the decoder cannot read. Mid is 1-based, so iPos + 1 +
                    ' szSrch.Length lands just past the opening quote of the value. For
                    ' xx"message":"Oops"} the match is at index 2 and the search text is 11
                    ' characters, so Mid starts at position 14, giving Oops"}; the Replace then
                    ' strips the "} to leave Oops.
                    Dim szSrch As String = """message"":"""
                    Dim iPos As Integer = szData.IndexOf(szSrch)
                    If iPos > -1 Then
                        szError = Mid(szData, iPos + 1 + szSrch.Length)
                        szError = szError.Replace("""}", "")
                    End If
                    If szError.Length = 0 Then
                        ' HTML error pages are tried next, first the pre element and then the
                        ' title.
                        szError = cUtilities.getHTTPElement("pre", szData, True)
                    End If
                    If szError.Length = 0 Then
                        szError = cUtilities.getHTTPElement("title", szData, True)
                    End If
                End If
            End If
            ' Last resort: return the raw input, so an error with any data never comes back empty.
            If szError.Length = 0 AndAlso szData Is Nothing = False Then
                szError = szData
            End If
            Return szError
        End Function
        ''' <summary>
        ''' Fetches one order by id with token and application headers and decodes it into a new
        ''' cPosLinkOrder. The URL is szNotificationURL followed directly by orders/ and the id,
        ''' with no separator added. The base must therefore already end in a slash; for example,
        ''' base/ with id 123 gives base/orders/123.
        ''' </summary>
        Public Function GetPepperOrder(szOrderID As String, _
                                       szNotificationURL As String,
                                       szAPIToken As String,
                                       szApplicationID As String,
                                       szHREF As String,
                                       objThisEcr As cECRRec) As cGetPepperOrderResult
            Dim objRet As New cGetPepperOrderResult
            Dim objHeader As New cWebRequest.cHeaderInfo
            objHeader.AddHeader("Authorization", "Token " & szAPIToken)
            objHeader.AddHeader("x-application-id", szApplicationID)
            Dim szHTTP As String = szNotificationURL & "orders/" & szOrderID
            Dim objRes As EposWebComms.cWebRequest.cWebRequestResult = DoGetRequest(szHTTP, objHeader, cLog.eLogType.eCLogTypePepper)
            ' The error text here is already the extracted message, because DoGetRequest ran the
            ' reply through LogResult.
            If objRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                objRet.m_szError = objRes.m_szError
                objRet.m_bError = True
                Return objRet
            Else
                objRet.m_objOrder = New cPosLinkOrder
                ' After a successful GET m_bError stays False, and the order is decoded with
                ' Nothing for the last two arguments.
                objRet.m_objOrder.DecodeOrderJSON(objRes.m_szData, Nothing, Nothing)
            End If
            Return objRet
        End Function
        ''' <summary>
        ''' Polls the task href until it reports DONE or ERROR, three GETs in a row fail, or the
        ''' deadline passes, and records the outcome in m_objRet.
        ''' </summary>
        Public Sub DoPoll()
            ' The window is the task's estimated time plus one second. For etaMs 2000, new GETs
            ' may start until three seconds from now, and each PENDING reply or failed GET pushes
            ' the deadline out by the same amount from that moment.
            Dim dtEndPoll As Date = Date.Now.AddMilliseconds(m_objTask.m_ietaMs + 1000)
            Dim objRes As EposWebComms.cWebRequest.cWebRequestResult = Nothing
            Dim iRetries As Integer = 0
            ' PendingCallBack is raised here and lowered after the loop, so it counts polls still
            ' running for this item; every Exit While and the natural end of the loop reach the
            ' decrement.
            If Not m_objPepperCustomer Is Nothing Then
                m_objPepperCustomer.PendingCallBack += 1
            End If

            While Date.Now < dtEndPoll
                'go fetch
                objRes = DoGetRequest(m_objTask.m_szHRef, m_objHeader, cLog.eLogType.eCLogTypePepper)
                ' A failed GET marks the result as an error and counts a retry. It also extends
                ' the deadline, so a run of failures ends through the retry limit rather than the
                ' clock.
                If objRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                    'time out ?
                    If objRes.m_bTimeOut = True Then
                        m_objRet.m_eErrorType = cUpdatePepperOrderResult.enumErrorType.eTimeOut
                    Else
                        m_objRet.m_eErrorType = cUpdatePepperOrderResult.enumErrorType.eUnknownError
                    End If
                    iRetries += 1
                    m_objRet.m_bError = True
                    m_objRet.ErrorMessage = GetJsonError(objRes.m_szError)
                    dtEndPoll = Date.Now.AddMilliseconds(m_objTask.m_ietaMs + 1000)
                Else
                    ' A successful GET clears any error left by an earlier failure and resets the
                    ' retry count, so only consecutive failures count toward the limit.
                    iRetries = 0
                    m_objRet.m_bError = False
                    m_objRet.m_eErrorType = cUpdatePepperOrderResult.enumErrorType.eNoError
                    m_objRet.ErrorMessage = String.Empty
                    m_objRet.m_bGotResponse = True
                    Dim objDecoder As New cSimpleJSONRead(objRes.m_szData)
                    Dim objTask As New cTaskItem
                    objTask.DecodeJSON(objDecoder)
                    ' Status strings are matched exactly and case-sensitively; anything other than
                    ' DONE, PENDING or ERROR falls to Case Else.
                    Select Case objTask.m_szStatus
                        Case "DONE"

                            ' The task's result id becomes the order id; for an existing order
                            ' nothing more is fetched.
                            m_objRet.OrderID = objTask.m_szresultId
                            If m_bNewOrder = True Then
                                ' Only new orders need this extra fetch, to read the pin code and
                                ' pass phrase. If the fetch fails, the codes stay empty but the
                                ' poll still ends with m_bError False, as set above.
                                Dim objOrderRet As cGetPepperOrderResult = GetPepperOrder(m_objRet.OrderID,
                                                                                               m_szNotificationURL,
                                                                                               m_szAPIToken,
                                                                                               m_szApplicationID,
                                                                                               objTask.m_szresultHref,
                                                                                               m_objThisEcr)
                                If Not objOrderRet.m_objOrder Is Nothing Then
                                    m_objRet.m_szPinCode = objOrderRet.m_objOrder.PinCode
                                    m_objRet.m_szPassPhrase = objOrderRet.m_objOrder.PassPhrase
                                End If
                                If Not m_objPepperCustomer Is Nothing Then
                                    'populate returned values
                                    m_objPepperCustomer.OrderID = m_objRet.OrderID
                                    m_objPepperCustomer.PassCode = m_objRet.m_szPinCode
                                    m_objPepperCustomer.PassPhrase = m_objRet.m_szPassPhrase
                                End If
                            End If
                            Exit While
                        Case "PENDING"
                            ' Still working: restart the window and wait 600 ms. Together with the
                            ' 200 ms sleep at the bottom of the loop, this spaces PENDING polls
                            ' roughly 800 ms apart.
                            dtEndPoll = Date.Now.AddMilliseconds(m_objTask.m_ietaMs + 1000)
                            System.Threading.Thread.Sleep(600)
                        Case "ERROR"
                            ' Starts from an unknown error and changes to a card failure only for
                            ' the two listed codes, compared in upper case.
                            m_objRet.m_eErrorType = cUpdatePepperOrderResult.enumErrorType.eUnknownError
                            Select Case objTask.m_szerrorCode.ToUpper
                                Case "E-ORD-6003" 'card declined
                                    m_objRet.m_eErrorType = cUpdatePepperOrderResult.enumErrorType.eCardAuthFailure
                                Case "E-ORD-6004" 'card expired
                                    m_objRet.m_eErrorType = cUpdatePepperOrderResult.enumErrorType.eCardAuthFailure
                            End Select
                            m_objRet.m_bError = True
                            m_objRet.ErrorMessage = objTask.ErrorMessage
                            ' When the task carries no message, the status is used instead, giving
                            ' STATUS: ERROR, so the error flag is never paired with an empty
                            ' message.
                            If m_objRet.ErrorMessage.Length = 0 Then
                                m_objRet.ErrorMessage = "STATUS: " & objTask.m_szStatus
                            End If
                            cLog.Log(m_szAppPath, cLog.eLogType.eCLogTypePepper, "** POLL ERROR: " & m_objRet.ErrorMessage)
                            Exit While
                        ' An unrecognised status flags an error but neither leaves the loop nor
                        ' extends the deadline. Polling continues until the window closes, and a
                        ' later successful GET clears the error again.
                        Case Else
                            'unknown status
                            m_objRet.m_bError = True
                            m_objRet.m_eErrorType = cUpdatePepperOrderResult.enumErrorType.eUnknownError
                            m_objRet.ErrorMessage = objTask.ErrorMessage
                            If m_objRet.ErrorMessage.Length = 0 Then
                                m_objRet.ErrorMessage = "STATUS: " & objTask.m_szStatus
                            End If
                            cLog.Log(m_szAppPath, cLog.eLogType.eCLogTypePepper, "** POLL UNKNOWN STATUS: " & m_objRet.ErrorMessage)
                    End Select
                End If
                ' Reached on the third consecutive failed GET; iRetries resets on every success,
                ' so alternating results never get here.
                If iRetries > 2 Then 'refuses to play ball
                    m_objRet.m_bError = True
                    If m_objRet.m_eErrorType = cUpdatePepperOrderResult.enumErrorType.eNoError Then
                        m_objRet.m_eErrorType = cUpdatePepperOrderResult.enumErrorType.eUnknownError
                    End If
                    If m_objRet.ErrorMessage.Length = 0 Then
                        m_objRet.ErrorMessage = "Failed To Get Notification Response"
                    End If
                    Exit While
                End If
                'wait a short time before trying again
                System.Threading.Thread.Sleep(200)
            End While

            ' Only true when no GET succeeded at all. If the window closed after a PENDING reply,
            ' m_bGotResponse is already True and the result keeps whatever that reply left.
            If m_objRet.m_bGotResponse = False Then
                m_objRet.m_bError = True
                If m_objRet.m_eErrorType = cUpdatePepperOrderResult.enumErrorType.eNoError Then
                    m_objRet.m_eErrorType = cUpdatePepperOrderResult.enumErrorType.eUnknownError
                End If
                If m_objRet.ErrorMessage.Length = 0 Then
                    m_objRet.ErrorMessage = "Timeout Waiting For Response"
                End If
            End If
            ' Balances the increment at the start of DoPoll.
            If Not m_objPepperCustomer Is Nothing Then
                m_objPepperCustomer.PendingCallBack -= 1
            End If
        End Sub
    End Class
    ''' <summary>
    ''' A cut down version of pepper order used for open orders for kiosk return
    ''' </summary>
    Public Class cPepperOrder
        Public m_szID As String
        Public m_szPrimaryUserID As String
        Public m_szLocationID As String
        ''' <summary>
        ''' Reads the id, primary user id and location id of element x of the items array in a list
        ''' reply; x is passed straight through to each GetString call.
        ''' </summary>
        Public Sub DeCode(objDecoder As cSimpleJSONRead, x As Integer)
            m_szID = objDecoder.GetString("items", x, "id")
            m_szPrimaryUserID = objDecoder.GetString("items", x, "primaryUserId")
            m_szLocationID = objDecoder.GetString("items", x, "locationId")
        End Sub
    End Class
    ''' <summary>
    ''' m_arrOrders holds one cPepperOrder per decoded entry and stays Nothing until filled.
    ''' </summary>
    Public Class cGetOpenOrdersResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_arrOrders() As cPepperOrder
    End Class

    Public Class cCompletePepperTransactionResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class
    Public Class cGetBusyLevelResult
        ''' <summary>
        ''' eNONE is member zero, so a new result reports no level until one is set.
        ''' </summary>
        Public Enum eBusyLevel
            eNONE
            eQuiet
            eStandard
            eBusy
        End Enum
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_eLevel As eBusyLevel
    End Class
    Public Class cGetOrderActiveStatusResult
        ''' <summary>
        ''' eNONE is member zero, so a new result reports no status until one is set.
        ''' </summary>
        Public Enum eActiveStatus
            eNONE
            eActive
            eDisabled
        End Enum
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_eStatus As eActiveStatus
    End Class
    ''' <summary>
    ''' Unlike most result classes here, m_szError has no initialiser and starts as Nothing, so test
    ''' for Nothing before reading its length; the same holds for the result classes below that lack
    ''' an initialiser.
    ''' </summary>
    Public Class cPepperAddPointsResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_szUserId As String
        Public m_lNumber As Long
        Public m_szState As String
        Public m_szID As String
        Public m_szTenantID As String
    End Class
    Public Class cManualCheckInResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_szlocationTitle As String
        Public m_szType As String
        Public m_szState As String
        Public m_szFullName As String
    End Class
    ''' <summary>
    ''' Id, name, state and photo URL are private behind properties that return String.Empty for
    ''' Nothing, while the photo flag and bytes are public and may be False or Nothing.
    ''' </summary>
    Public Class cPepperUserRec
        Private m_szID As String
        Private m_szFullName As String
        Private m_szState As String
        Public m_bhasProfilePhoto As Boolean
        Public m_arrPhotoBytes() As Byte
        Private m_szPhotoURL As String
        Public Property PhotoURL As String
            Get
                If m_szPhotoURL Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szPhotoURL
                End If
            End Get
            Set(value As String)
                m_szPhotoURL = value
            End Set
        End Property
        Public Property State As String
            Get
                If m_szState Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szState
                End If
            End Get
            Set(value As String)
                m_szState = value
            End Set
        End Property
        Public Property FullName As String
            Get
                If m_szFullName Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szFullName
                End If
            End Get
            Set(value As String)
                m_szFullName = value
            End Set
        End Property
        Public Property USERID As String
            Get
                If m_szID Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szID
                End If
            End Get
            Set(value As String)
                m_szID = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' m_arrUsers stays Nothing until filled, and m_szError may be Nothing as well.
    ''' </summary>
    Public Class cQueryUsersResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_arrUsers() As cPepperUserRec
    End Class
    Public Class cPepperRegister
        Public m_szTitle As String
        Public m_szID As String

    End Class
    ''' <summary>
    ''' m_arrRegisters and m_szError both start as Nothing.
    ''' </summary>
    Public Class cGetRegistersResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_arrRegisters() As cPepperRegister
    End Class
    ''' <summary>
    ''' m_arrLocations and m_szError both start as Nothing.
    ''' </summary>
    Public Class cGetLocationsResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_arrLocations() As cPepperLocation
    End Class

    ''' <summary>
    ''' eNone is member zero and the default for an unassigned field of this type.
    ''' </summary>
    Public Enum ePrintOption
        eNone
        ePrint
        ePrintTextOnly
    End Enum
End Class
