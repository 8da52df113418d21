' Runs card payments on a terminal through a REST payment service: it creates a payment intent,
' opens a terminal session for it, and polls that session on a background thread until a final
' status arrives, while the caller's thread waits. Nested record classes build the JSON request
' bodies by string concatenation and decode the replies through cSimpleJSONRead. DoTransaction is
' the entry point and creates m_objDoTransactionResult, which the polling thread fills in and
' which ChargePreAuth, ConfirmSignature and CancelTransaction also read, so those calls need a
' DoTransaction to have created it first. Status changes and signature prompts are raised as
' events from the polling thread, and a signature prompt holds that thread until ConfirmSignature
' or UserMessageOK releases it. Terminal lookups go through GetTerminals, backed by a process-wide
' cache keyed by tid.
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports EposDatabase
Imports EposWebComms
Imports Newtonsoft.Json
''' <summary>
''' An instance carries the state of one transaction at a time: each DoTransaction call replaces
''' m_objDoTransactionResult and reuses the same poll flag and wait-handle fields, so overlapping
''' transactions on one instance would share all of them.
''' </summary>
Public Class cDojoApiRequests
    Implements IDisposable

    ''' <summary>
    ''' Supplies EcrNo for the intent and refund descriptions and for the Terminal setting of both
    ''' request objects, so it must not be Nothing when the constructor runs.
    ''' </summary>
    Private m_objThisEcr As cECRRec
    ''' <summary>
    ''' Passed to every cLog.Log call and to both cWebRequest constructors.
    ''' </summary>
    Private m_szAppPath As String = ""
    ''' <summary>
    ''' Prefix for every URL built by MakeURL; the constructor stores it trimmed.
    ''' </summary>
    Private m_szBaseURL As String = ""
    ''' <summary>
    ''' Applied as TimeOutSeconds on both request objects, so the poll requests and the
    ''' caller-thread requests time out alike.
    ''' </summary>
    Private m_iTimeOut As Integer
    Private m_szLocation As String = ""
    Private m_szVersionString As String = ""
    ''' <summary>
    ''' Sent after "Basic " in the Authorization header by MakeRequestHeaders; when empty the header
    ''' is left out entirely.
    ''' </summary>
    Private m_szAPIKey As String = ""
    Private m_szCompanyCode As String = ""
    ''' <summary>
    ''' Request object for every call made from outside the poll loop: intent create, get and
    ''' delete, session creation, capture, signature, cancel and terminal lookups.
    ''' </summary>
    Private m_objWebRequests As cWebRequest = Nothing
    ''' <summary>
    ''' Used only by TransactionPoll, so poll GETs never share a request object with calls made
    ''' while the caller-side thread is active.
    ''' </summary>
    Private m_objPollWebRequests As cWebRequest = Nothing
    Private m_eLogType As cLog.eLogType = cLog.eLogType.DojoUK
    ''' <summary>
    ''' Set once Dispose(Boolean) has run; Dispose clears the polling flag every time it is called,
    ''' whatever this holds.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls   
    ''' <summary>
    ''' Created for each session in StartSessionPolling and cleared after the wait returns; the
    ''' thread is started but never joined.
    ''' </summary>
    Private m_objPollingThread As Thread = Nothing
    ''' <summary>
    ''' Loop flag shared by both threads: StartSessionPolling raises it, and SetTransPollingStatus,
    ''' the poll error limit, a missing session id and Dispose lower it. ProcessNotifications and
    ''' ProcessStatus also stop handling events once it is False.
    ''' </summary>
    Private m_bTransactionPollRunning As Boolean
    ''' <summary>
    ''' Handle the DoTransaction thread blocks on; TransactionPoll sets it as its last step, and
    ''' StartSessionPolling closes and clears it afterwards.
    ''' </summary>
    Private m_objWaitHandle As AutoResetEvent
    ''' <summary>
    ''' Exists only while a signature prompt is pending and is Nothing otherwise, so
    ''' ConfirmSignature and UserMessageOK only signal when the polling thread is actually waiting.
    ''' </summary>
    Private m_objUserMessageWaitHandle As AutoResetEvent
    ''' <summary>
    ''' The one result object for the current transaction, written by DoTransaction, ChargePreAuth
    ''' and the polling thread.
    ''' </summary>
    Private m_objDoTransactionResult As DoTransactionResult
    ''' <summary>
    ''' Read through the trimmed InstallerId property and sent as the reseller-id header.
    ''' </summary>
    Private m_szInstallerId As String = ""
    ''' <summary>
    ''' Read through the trimmed SoftwareHouseId property and sent as the Software-House-Id header.
    ''' </summary>
    Private m_szSoftwareHouseId As String = ""

    ''' <summary>
    ''' Shared by every instance in the process and keyed by terminal tid; see GetTerminals.
    ''' </summary>
    Shared m_arrTerminalsCache As New Hashtable

#Region "IDisposable Support"

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs the shared cleanup, which stops any running poll loop, then skips finalisation for
        ' this instance.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Clearing the flag stops the polling loop at its next check, after which TransactionPoll
    ''' releases the waiting DoTransaction.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        m_bTransactionPollRunning = False
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

#End Region

#Region "Public Classes"

    ''' <summary>
    ''' Tries the known error shapes in a fixed order and takes the first non-empty one. HTML pages
    ''' are handled by their h1 text, and if nothing matches, the raw response text is returned. The
    ''' result is empty only when szJSON is empty.
    ''' </summary>
    Private Function DecodeError(ByVal szJSON As String) As String
        ' Each lookup below runs only while szErrorResult is still empty, so the order of these
        ' blocks is the priority order: a body that carries both detail and title yields the
        ' detail text.
        Dim objDecoder As New cSimpleJSONRead(szJSON)
        Dim szErrorResult As String = String.Empty
        Dim szMessage As String = String.Empty
        Dim objField As cSimpleJSONRead.cFieldRec

        ' First shape tried: a message nested under errors.
        objField = objDecoder.GetValue("errors.message")
        If objField IsNot Nothing Then
            szErrorResult = objField.StringValue
        End If
        If szErrorResult.Length = 0 Then
            objField = objDecoder.GetValue("detail")
            If objField IsNot Nothing Then
                szErrorResult = objField.StringValue
            End If
        End If
        If szErrorResult.Length = 0 Then
            objField = objDecoder.GetValue("messages.error")
            ' Only the first array entry is used; when the field has no array values, or an empty
            ' list, the next shape is tried instead.
            If objField IsNot Nothing AndAlso objField.m_arrArrayVals IsNot Nothing Then
                If objField.m_arrArrayVals.Count >= 1 Then
                    szErrorResult = objField.m_arrArrayVals(0)
                End If
            End If
        End If
        If szErrorResult.Length = 0 Then
            ' Same first-entry rule for the unavailable-terminal message list.
            objField = objDecoder.GetValue("messages.unavailableTerminal")
            If objField IsNot Nothing AndAlso objField.m_arrArrayVals IsNot Nothing Then
                If objField.m_arrArrayVals.Count >= 1 Then
                    szErrorResult = objField.m_arrArrayVals(0)
                End If
            End If
        End If
        If szErrorResult.Length = 0 Then
            ' HTML error pages are matched first by their specific exception heading, then by any
            ' h1 in the block below.
            Dim szXML As String = cUtilities.GetXMLValue(szJSON, "h1 class=""break-long-words exception-message""")
            If szXML.Length > 0 Then
                szErrorResult = szXML
            End If
        End If
        If szErrorResult.Length = 0 Then
            ' Generic h1 fallback for HTML pages that lack the exception-message heading.
            Dim szXML As String = cUtilities.GetXMLValue(szJSON, "h1")
            If szXML.Length > 0 Then
                szErrorResult = szXML
                ' A bare 503 page is reworded into a configuration hint for the user.
                If szErrorResult = "503 Service Unavailable" Then
                    szErrorResult = "The URL (or hostname) is incorrect, please check the configuration"
                End If
            End If
        End If
        If szErrorResult.Length = 0 Then
            ' The flat error, usermessage and title fields are tried last among the JSON shapes,
            ' in that order.
            objField = objDecoder.GetValue("error")
            If objField IsNot Nothing Then
                szErrorResult = objField.StringValue
            End If
        End If
        If szErrorResult.Length = 0 Then
            objField = objDecoder.GetValue("usermessage")
            If objField IsNot Nothing Then
                szErrorResult = objField.StringValue
            End If
        End If
        If szErrorResult.Length = 0 Then
            objField = objDecoder.GetValue("title")
            If objField IsNot Nothing Then
                szErrorResult = objField.StringValue
            End If
        End If
        If szErrorResult.Length = 0 Then
            ' The raw body is used as a last resort, so an unrecognised format still shows some
            ' text to the user.
            szErrorResult = szJSON
        End If
        Return szErrorResult
    End Function


    ''' <summary>
    ''' Chooses both the endpoint and the body shape in ChargePreAuth: eCharge posts to the captures
    ''' path with a bare amount, eUpdate posts to the amount path with an amount object.
    ''' </summary>
    Public Enum enumPreAuthOp
        eCharge
        eUpdate
    End Enum

    ''' <summary>
    ''' Error fields are set only from the HTTP outcome; on success message and captureId are read
    ''' from the reply body, and captureId later becomes the transaction id in DoTransaction.
    ''' </summary>
    Public Class ChargePreAuthResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_szmessage As String
        Public m_szcaptureId As String

        Public Sub New()
            m_szError = ""
            m_szmessage = ""
            m_szcaptureId = ""
        End Sub

        ''' <summary>
        ''' An empty szObjectID reads message and captureId from the root of the response.
        ''' </summary>
        Public Sub DecodeJSON(objDecoder As cSimpleJSONRead, ByVal szObjectID As String)
            ' Adding the dot here lets callers pass a bare object name; for example "data" gives
            ' the paths data.message and data.captureId.
            If szObjectID.Length > 0 Then
                szObjectID &= "."
            End If
            m_szmessage = objDecoder.GetString(szObjectID & "message")
            m_szcaptureId = objDecoder.GetString(szObjectID & "captureId")
        End Sub


    End Class

    ''' <summary>
    ''' Makes one POST for an existing intent and returns the decoded reply; no terminal session is
    ''' created and no polling starts, so the caller gets its answer directly on the calling thread.
    ''' </summary>
    Public Function ChargePreAuth(ByVal paymentIntentId As String, ByVal dValue As Double, ByVal szCurrencyCode As String, ByVal eOperation As enumPreAuthOp) As ChargePreAuthResult
        ' Precondition: m_objDoTransactionResult must already exist, because its intent and
        ' session are replaced with empty records here. DoTransaction creates it before calling.
        m_objDoTransactionResult.m_objPaymentIntent = New CreatePaymentIntentsResult
        ' A fresh session record has status None and no id, so a Captured status set later by
        ' DoTransaction is the only status this result carries.
        m_objDoTransactionResult.m_objTerminalSession = New TerminalSessionRec
        Dim objResult As New ChargePreAuthResult
        Dim objHeader As cWebRequest.cHeaderInfo
        Dim objWebResult As cWebRequest.cWebRequestResult
        Dim szURL As String = ""
        Dim szSend As String = ""
        ' Converted to minor units; 12.50 becomes 1250. The Double-to-Integer conversion rounds,
        ' so a product such as 28.999999999999996 still becomes 29.
        Dim iValue As Integer = dValue * 100

        szSend = "" & "{"
        ' A capture sends a bare integer amount and ignores szCurrencyCode. An update sends an
        ' amount object that holds the value and the currency.
        If eOperation = enumPreAuthOp.eCharge Then
            ' With the comma argument False this single field closes the object cleanly before the
            ' closing brace is appended below; a capture of 12.50 sends an amount of 1250.
            szSend &= cUtilities.AddJSONField("amount", iValue, False, False)
        Else
            szSend &= cUtilities.AddJSONStartObject("amount")
            ' The value field ends with a comma because currencyCode always follows it inside the
            ' amount object.
            szSend &= cUtilities.AddJSONField("value", iValue, False, True)
            szSend &= cUtilities.AddJSONField("currencyCode", szCurrencyCode, True, False)
            ' No comma after the amount object because it is the only member of the body.
            szSend &= cUtilities.AddJSONEndObject(False)
        End If
        szSend &= "}"

        objHeader = MakeRequestHeaders()

        Select Case eOperation
            Case enumPreAuthOp.eCharge
                ' The caller's intent id forms the path; an id of pi_1 with eCharge posts to
                ' payment-intents/pi_1/captures.
                szURL = MakeURL("payment-intents/" & paymentIntentId & "/captures", "")
            Case enumPreAuthOp.eUpdate
                szURL = MakeURL("payment-intents/" & paymentIntentId & "/amount", "")
        End Select
        cLog.Log(m_szAppPath, m_eLogType, "ChargePreAuth URL: " & szURL & " Json: " & szSend)
        ' Uses the caller-thread request object, like every call made outside the poll loop.
        objWebResult = m_objWebRequests.DoPostRequest(szURL, objHeader, szSend, "application/json", AcceptString)
        ' Only eError counts as failure; DecodeError turns the error body into one user-facing
        ' line, while the raw body and the status code go to the log.
        If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objResult.m_bError = True
            objResult.m_szError = DecodeError(objWebResult.m_szError)
            cLog.Log(m_szAppPath, m_eLogType, "ChargePreAuth Error: " & objWebResult.m_szError & " Resp: " & objWebResult.m_iStatusCode)
        Else
            cLog.Log(m_szAppPath, m_eLogType, "GOT ->> " & objWebResult.m_szData)
            Dim objJSONdecoder As New cSimpleJSONRead(objWebResult.m_szData)
            ' Empty object id: message and captureId are read from the root of the reply.
            objResult.DecodeJSON(objJSONdecoder, "")
        End If
        Return objResult
    End Function
    Public Class ConfirmSignatureResult
        Public m_bError As Boolean
        Public m_szError As String

        Public Sub New()
            m_szError = ""
        End Sub

    End Class

    ''' <summary>
    ''' Sends the operator's accept or reject for a signature, then releases the polling thread
    ''' waiting in ProcessStatus or ProcessNotifications. Because DoTransaction blocks its own
    ''' thread, this must be called from another thread, usually an OnSignature handler.
    ''' </summary>
    Public Function ConfirmSignature(ByVal baccepted As Boolean) As ConfirmSignatureResult
        Dim objResult As New ConfirmSignatureResult
        Dim objHeader As cWebRequest.cHeaderInfo
        Dim objWebResult As cWebRequest.cWebRequestResult
        Dim szSend As String = String.Empty

        szSend &= "{"
        ' The third argument False writes accepted as a bare boolean rather than a quoted string,
        ' and False for the comma keeps the one-field object valid.
        szSend &= cUtilities.AddJSONField("accepted", baccepted, False, False)
        szSend &= "}"

        objHeader = MakeRequestHeaders()
        ' Uses the id of the current terminal session, so this is only meaningful while
        ' DoTransaction is polling.
        objWebResult = m_objWebRequests.DoPUTRequest(MakeURL("terminal-sessions/" & m_objDoTransactionResult.m_objTerminalSession.m_szId & "/signature", String.Empty), objHeader, szSend, "application/json", AcceptString)
        ' A failed PUT is reported in the result, but the wait below is still released, so polling
        ' continues and the session status decides the outcome.
        If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objResult.m_bError = True
            objResult.m_szError = DecodeError(objWebResult.m_szError)
            cLog.Log(m_szAppPath, m_eLogType, "Confirm signature Error: " & objWebResult.m_szError & " Resp: " & objWebResult.m_iStatusCode)
        Else
            cLog.Log(m_szAppPath, m_eLogType, "GOT ->> " & objWebResult.m_szData)
            cLog.Log(m_szAppPath, m_eLogType, "Confirm signature OK: " & objWebResult.m_szData & " Resp: " & objWebResult.m_iStatusCode)
        End If
        ' The polling thread is released whether or not the PUT succeeded.
        If Not m_objUserMessageWaitHandle Is Nothing Then
            Try
                m_objUserMessageWaitHandle.Set()
            Catch Excep As Exception
            End Try
        End If
        Return objResult
    End Function
    ''' <summary>
    ''' Accept value given to every request; the content type passed beside it is the same literal.
    ''' </summary>
    Private ReadOnly Property AcceptString As String
        Get
            Return "application/json"
        End Get
    End Property
    ''' <summary>
    ''' m_szError starts empty so callers can show it without a Nothing check.
    ''' </summary>
    Public Class CancelTransactionResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class
    ''' <summary>
    ''' Sends an empty-body PUT to the cancel endpoint of the current session. It reads the session
    ''' id from the shared result, so it only works while DoTransaction is polling, and it must come
    ''' from a thread other than the one blocked in DoTransaction.
    ''' </summary>
    Public Function CancelTransaction() As CancelTransactionResult
        Dim objHeader As cWebRequest.cHeaderInfo = MakeRequestHeaders()
        Dim objWebResult As cWebRequest.cWebRequestResult
        Dim objResult As New CancelTransactionResult

        ' Only requests cancellation. Polling continues until the service reports a final status
        ' such as Canceled.
        objWebResult = m_objWebRequests.DoPUTRequest(MakeURL("terminal-sessions/" & m_objDoTransactionResult.m_objTerminalSession.m_szId & "/cancel", String.Empty), objHeader, "", "application/json", AcceptString)
        ' A failed cancel request is only reported; polling goes on regardless, so the transaction
        ' may still complete.
        If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objResult.m_bError = True
            objResult.m_szError = DecodeError(objWebResult.m_szError)
            cLog.Log(m_szAppPath, m_eLogType, "CancelTransaction Error: " & objWebResult.m_szError & " Resp: " & objWebResult.m_iStatusCode)
        Else
            cLog.Log(m_szAppPath, m_eLogType, "GOT ->> " & objWebResult.m_szData)
            cLog.Log(m_szAppPath, m_eLogType, "CancelTransaction OK: " & objWebResult.m_szData & " Resp: " & objWebResult.m_iStatusCode)
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Inserts a space before each upper-case letter except a leading one. For example,
    ''' "PresentCard" becomes "Present Card"; digits and lower-case letters are left alone, and ""
    ''' returns "".
    ''' </summary>
    Public Shared Function FormatMessage(ByVal szMessage As String) As String
        Dim szResult As String = ""

        For Each sChar As Char In szMessage
            ' Comparing each character with its lower-case form detects capitals; characters with
            ' no case compare equal and never get a space before them.
            If sChar.ToString.ToLower <> sChar.ToString AndAlso szResult.Length > 0 Then
                szResult &= " "
            End If
            szResult &= sChar
        Next
        Return szResult
    End Function

    ''' <summary>
    ''' Deletes the intent on the service and decodes any reply body. DoTransaction ignores the
    ''' returned record, so a failed delete is visible only in the log.
    ''' </summary>
    Private Function DeletePaymentIntent(ByVal objPaymentIntent As CreatePaymentIntentsResult) As CreatePaymentIntentsResult
        Dim objResult As New CreatePaymentIntentsResult

        ' A Nothing or id-less intent makes no request and returns an empty result without an
        ' error. This is the path taken for refunds.
        If Not (objPaymentIntent Is Nothing OrElse objPaymentIntent.m_szId.Length = 0) Then
            cLog.Log(m_szAppPath, m_eLogType, "In DeletePaymentIntent TimeOut:" & m_objWebRequests.TimeOutSeconds)
            Dim objHeader As cWebRequest.cHeaderInfo = MakeRequestHeaders()

            ' DELETE carries no body, so only the content type and accept values are passed.
            Dim objWebResult As cWebRequest.cWebRequestResult = m_objWebRequests.DoDELETERequest(MakeURL("payment-intents/" & objPaymentIntent.m_szId, String.Empty), objHeader, "application/json", AcceptString)
            If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                ' The reply is decoded into a new record, not into the caller's intent, so the
                ' caller's copy keeps its id and amounts.
                objResult.DecodeResponse(objWebResult.m_szData)
            Else
                objResult.m_bError = True
                objResult.m_szError = DecodeError(objWebResult.m_szError)
                cLog.Log(m_szAppPath, m_eLogType, "In DeletePaymentIntent Error: " & objWebResult.m_szError)
            End If
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Decodes into the object passed in rather than into a copy, so the caller's record is updated
    ''' in place. Decoding the same object again appends to its payment and session lists.
    ''' </summary>
    Public Function GetPaymentIntent(ByVal objPaymentIntent As CreatePaymentIntentsResult) As CreatePaymentIntentsResult
        Dim objResult As CreatePaymentIntentsResult = objPaymentIntent

        ' A Nothing or id-less intent is returned unchanged, with no request and no error flag.
        If Not (objPaymentIntent Is Nothing OrElse objPaymentIntent.m_szId.Length = 0) Then
            Dim szURL As String = MakeURL("payment-intents/" & objPaymentIntent.m_szId, "")
            cLog.Log(m_szAppPath, m_eLogType, "In GetPaymentIntent URL: " & szURL)
            Dim objHeader As cWebRequest.cHeaderInfo = MakeRequestHeaders()
            Dim objWebResult As cWebRequest.cWebRequestResult = m_objWebRequests.DoGETRequest(szURL, objHeader, "application/json", AcceptString)
            ' On success the passed-in record is decoded again in place, so its amounts, status
            ' and payment details now reflect the service.
            If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                cLog.Log(m_szAppPath, m_eLogType, "GOT ->> & " & objWebResult.m_szData)
                objResult.DecodeResponse(objWebResult.m_szData)
            Else
                ' Because objResult is the passed-in record, this error flag also marks the
                ' caller's intent; TransactionPoll reacts by flagging the whole transaction.
                objResult.m_bError = True
                objResult.m_szError = DecodeError(objWebResult.m_szError)
                cLog.Log(m_szAppPath, m_eLogType, "In UpdatePaymentIntent Error: " & objWebResult.m_szError)
            End If
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Cash back and tips of zero are left out of the body. The reference and description are
    ''' always sent.
    ''' </summary>
    Private Function CreatePaymentIntent(ByVal dValue As Double, ByVal szCurrencyCode As String, ByVal dCashBackValue As Decimal, ByVal dTips As Decimal, ByVal eCaptureMpde As CreatePaymentIntentsResult.eNumCaptureMode, ByVal bCnp As Boolean, szRef As String, szDesc As String) As CreatePaymentIntentsResult
        ' The request and the decoded reply share one record: the fields set here build the body,
        ' and on success DecodeResponse overwrites them with the service's values. On failure the
        ' record keeps the request values plus the error.
        Dim objResult As New CreatePaymentIntentsResult

        ' A Manual capture mode makes Json add the auto-expire fields to the body.
        objResult.m_eCaptureMode = eCaptureMpde
        ' All three amounts carry the same currency code; tips and cash back of zero are left out
        ' of the body by AmountRec.Json.
        objResult.m_objTipsAmount.m_dAmount = dTips
        objResult.m_objTipsAmount.m_szCurrentCode = szCurrencyCode
        objResult.m_objCashBackAmount.m_dAmount = dCashBackValue
        objResult.m_objCashBackAmount.m_szCurrentCode = szCurrencyCode
        ' dValue arrives as a Double and is stored as Decimal, so 12.5 is held as 12.5 and later
        ' sent as 1250 minor units.
        objResult.m_objAmount.m_dAmount = dValue
        objResult.m_objAmount.m_szCurrentCode = szCurrencyCode
        objResult.m_szreference = szRef
        objResult.m_szdescription = szDesc
        objResult.m_bcardHolderNotPresent = bCnp
        ' Json is called once and the string reused for both the log and the request, because each
        ' call to Json resets the expiry fields to the current time.
        Dim szJSON As String = objResult.Json
        cLog.Log(m_szAppPath, m_eLogType, "In CreatePaymentIntents TimeOut:" & m_objWebRequests.TimeOutSeconds & " JSON: " & szJSON)
        Dim objHeader As cWebRequest.cHeaderInfo = MakeRequestHeaders()
        Dim objWebResult As cWebRequest.cWebRequestResult = Nothing
        objWebResult = m_objWebRequests.DoPostRequest(MakeURL("payment-intents", String.Empty), objHeader, szJSON, "application/json", AcceptString)
        If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            cLog.Log(m_szAppPath, m_eLogType, "GOT ->> " & objWebResult.m_szData)
            ' The reply supplies the intent id that CreateTerminalSession links the session to.
            objResult.DecodeResponse(objWebResult.m_szData)
        Else
            objResult.m_bError = True
            objResult.m_szError = DecodeError(objWebResult.m_szError)
            cLog.Log(m_szAppPath, m_eLogType, "In CreatePaymentIntents Error: " & objWebResult.m_szError)
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' NONE is rejected without a request. objPaymentIntent must not be Nothing, and an empty
    ''' intent id leaves the sale block out of the request body.
    ''' </summary>
    Public Function CreateTerminalSession(ByVal szTerminalId As String, ByVal eType As TerminalSessionRec.eSessionType, ByVal objPaymentIntent As CreatePaymentIntentsResult) As TerminalSessionRec
        Dim objResult As New TerminalSessionRec

        If Not eType = TerminalSessionRec.eSessionType.NONE Then
            ' The terminal id here is TerminalRec.m_szid from the caller, not the tid used as the
            ' cache key in GetTerminals.
            objResult.m_szTerminalId = szTerminalId
            objResult.m_objDetials.m_eSessiontype = eType
            ' For a MatchedRefund nothing fills m_objMatchedRefund, so its block is left out along
            ' with the empty sale block, and the body carries only terminalId and sessionType.
            objResult.m_objDetials.m_objSale.m_szpaymentintentid = objPaymentIntent.m_szId
            ' The unlinked refund amount comes from the intent, so a zero amount drops the
            ' unlinkedRefund block from the body.
            If eType = TerminalSessionRec.eSessionType.UnlinkedRefund Then
                objResult.m_objDetials.m_objUnlinkedRefund.m_dAmount = objPaymentIntent.m_objAmount.m_dAmount
                objResult.m_objDetials.m_objUnlinkedRefund.m_szCurrentCode = objPaymentIntent.m_objAmount.m_szCurrentCode
            End If
            ' The body holds terminalId followed by the details object built by DetailsRec.Json.
            Dim syJSON As String = objResult.Json

            cLog.Log(m_szAppPath, m_eLogType, "In CreateTerminalSession TimeOut:" & m_objWebRequests.TimeOutSeconds & " JSON: " & syJSON)
            Dim objHeader As cWebRequest.cHeaderInfo = MakeRequestHeaders()

            Dim objWebResult As cWebRequest.cWebRequestResult = m_objWebRequests.DoPostRequest(MakeURL("terminal-sessions", String.Empty), objHeader, syJSON, "application/json", AcceptString)
            If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                cLog.Log(m_szAppPath, m_eLogType, "GOT ->> " & objWebResult.m_szData)
                Dim objJSON As New cSimpleJSONRead(objWebResult.m_szData)
                ' Decoding into objResult starts its read counters, so the first poll reports only
                ' events newer than this reply.
                objResult.DecodeResponse("", objJSON)
            Else
                objResult.m_bError = True
                objResult.m_szError = DecodeError(objWebResult.m_szError)
                cLog.Log(m_szAppPath, m_eLogType, "In CreateTerminalSession Error: " & objWebResult.m_szError)
            End If
        Else
            ' NONE, also reachable as NotSet, stops here before any request.
            objResult.m_bError = True
            objResult.m_szError = "Sale Type Not Supported"
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Blocks the calling thread until TransactionPoll sets m_objWaitHandle, which it does on every
    ''' exit path. Events are therefore raised on the polling thread, not the caller's, and any
    ''' reply such as ConfirmSignature or UserMessageOK must come from a thread other than the one
    ''' blocked here.
    ''' </summary>
    Private Sub StartSessionPolling()
        ' A new handle for each session, created before the thread starts so TransactionPoll
        ' always finds one to set when it ends.
        m_objWaitHandle = New AutoResetEvent(False)
        ' The flag is raised before Start; otherwise the new thread could see False and leave its
        ' loop straight away.
        m_bTransactionPollRunning = True
        m_objPollingThread = New Thread(AddressOf TransactionPoll)
        m_objPollingThread.Start()
        Try
            ' Any failure while waiting is recorded on the shared result, so DoTransaction treats
            ' it like a polling error and deletes the payment intent.
            m_objWaitHandle.WaitOne()
        Catch Excep As Exception
            m_objDoTransactionResult.m_bError = True
            m_objDoTransactionResult.m_szError = "WaitOne Error: " & Excep.Message
        End Try
        ' By the time WaitOne returns, TransactionPoll has already set the handle as its final
        ' step, so closing it here cannot race with that Set.
        If Not m_objWaitHandle Is Nothing Then
            Try
                m_objWaitHandle.Close()
            Catch Excep As Exception
                m_objDoTransactionResult.m_bError = True
                m_objDoTransactionResult.m_szError = "CloseHandle Error: " & Excep.Message
            End Try
        End If
        ' Clearing both references lets the next DoTransaction create fresh ones.
        If m_objPollingThread IsNot Nothing Then
            m_objPollingThread = Nothing
        End If
        If Not m_objWaitHandle Is Nothing Then
            m_objWaitHandle = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Shared between DoTransaction and the polling thread, which fills it in while the caller is
    ''' blocked.
    ''' </summary>
    Public Class DoTransactionResult
        Public m_objPaymentIntent As CreatePaymentIntentsResult
        Public m_objTerminalSession As TerminalSessionRec
        ''' <summary>
        ''' Suppresses only OnUpdateStatus in ProcessNotifications; this class never sets it itself.
        ''' </summary>
        Public m_bDisableEvents As Boolean
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        ''' <summary>
        ''' Set when a PresentCard notification arrives; a new result is made for each
        ''' DoTransaction, so it never carries over.
        ''' </summary>
        Public m_bHasPresentCard As Boolean
    End Class

    ''' <summary>
    ''' Zero values are rejected. A non-empty szPaymentIntentid means an existing pre-authorisation
    ''' is updated or captured without the terminal. Otherwise an intent (sales only) and a terminal
    ''' session are created and then polled until they finish. The returned object is the same
    ''' instance that the polling thread fills in.
    ''' </summary>
    Public Function DoTransaction(ByVal objTerminalRec As TerminalRec, ByVal dValue As Double, ByVal damountCashback As Double, ByVal eType As TerminalSessionRec.eSessionType, ByVal szCurrency As String, ByVal bcardholderNotPresent As Boolean, ByVal szPaymentIntentid As String, ByVal damountPreAuthorisedTotal As Double, ByVal dTipsValue As Double, ByVal eCaptureMpde As CreatePaymentIntentsResult.eNumCaptureMode, szRef As String, ByVal eEftMode As cChipAndPin.enumChipPinMode) As DoTransactionResult
        ' A new result on every call, so nothing from a previous transaction carries over;
        ' ChargePreAuth and the polling thread both write into this instance.
        m_objDoTransactionResult = New DoTransactionResult
        ' Sales keep this description; both refund cases below replace it.
        Dim szDesc As String = "Sale From Terminal " & m_objThisEcr.EcrNo

        ' Zero is rejected before any request is made. Refund values reach the Select below and
        ' are negated there.
        If dValue <> 0 Then
            ' A known intent id takes the pre-authorisation path, which never touches the terminal
            ' and ignores eType, cash back and tips.
            If szPaymentIntentid.Length > 0 Then
                ' Only eIncrementPreAuth changes the amount; every other mode captures. In both
                ' cases the result is marked Captured locally from the service reply, with no
                ' terminal session or polling.
                If eEftMode = cChipAndPin.enumChipPinMode.eIncrementPreAuth Then
                    ' An increment of 20.00 sends an amount object with value 2000 and szCurrency
                    ' to the amount endpoint.
                    Dim objPreAuthResp As ChargePreAuthResult = ChargePreAuth(szPaymentIntentid, dValue, szCurrency, enumPreAuthOp.eUpdate)
                    m_objDoTransactionResult.m_bError = objPreAuthResp.m_bError
                    m_objDoTransactionResult.m_szError = objPreAuthResp.m_szError
                    If Not (objPreAuthResp.m_bError) Then
                        ' Amount, total and currency are copied from the inputs rather than read
                        ' back, and the reply's captureId becomes the transaction id.
                        m_objDoTransactionResult.m_objPaymentIntent.m_szId = szPaymentIntentid
                        m_objDoTransactionResult.m_objTerminalSession.m_eStatus = StatusRec.enumStatus.Captured
                        m_objDoTransactionResult.m_objPaymentIntent.m_objPaymentDetailds.m_szMessage = "SUCCESSFUL"
                        m_objDoTransactionResult.m_objPaymentIntent.m_objAmount.m_dAmount = dValue
                        m_objDoTransactionResult.m_objPaymentIntent.m_objTotalAmount.m_dAmount = dValue
                        m_objDoTransactionResult.m_objPaymentIntent.m_objAmount.m_szCurrentCode = szCurrency
                        m_objDoTransactionResult.m_objPaymentIntent.m_objPaymentDetailds.m_szTransactionId = objPreAuthResp.m_szcaptureId
                    End If
                Else
                    ' The capture body holds only the bare amount, so szCurrency affects only the
                    ' local result fields below.
                    Dim objPreAuthResp As ChargePreAuthResult = ChargePreAuth(szPaymentIntentid, dValue, szCurrency, enumPreAuthOp.eCharge)
                    m_objDoTransactionResult.m_bError = objPreAuthResp.m_bError
                    m_objDoTransactionResult.m_szError = objPreAuthResp.m_szError
                    If Not (objPreAuthResp.m_bError) Then
                        m_objDoTransactionResult.m_objPaymentIntent.m_szId = szPaymentIntentid
                        m_objDoTransactionResult.m_objTerminalSession.m_eStatus = StatusRec.enumStatus.Captured
                        m_objDoTransactionResult.m_objPaymentIntent.m_objPaymentDetailds.m_szMessage = "SUCCESSFUL"
                        m_objDoTransactionResult.m_objPaymentIntent.m_objAmount.m_dAmount = dValue
                        m_objDoTransactionResult.m_objPaymentIntent.m_objTotalAmount.m_dAmount = dValue
                        m_objDoTransactionResult.m_objPaymentIntent.m_objAmount.m_szCurrentCode = szCurrency
                        m_objDoTransactionResult.m_objPaymentIntent.m_objPaymentDetailds.m_szTransactionId = objPreAuthResp.m_szcaptureId
                    End If
                End If

            Else
                ' Only the two refund types are singled out; Sale and any other value go to Case
                ' Else and create an intent on the service.
                Select Case eType
                    Case TerminalSessionRec.eSessionType.MatchedRefund
                        szDesc = "Refund From Terminal " & m_objThisEcr.EcrNo
                        m_objDoTransactionResult.m_objPaymentIntent = New CreatePaymentIntentsResult
                        ' Refunds create no intent on the service. This local one only carries the
                        ' amount into CreateTerminalSession, and the sign flip turns a value of
                        ' -12.50 into 12.50. Its id stays empty, so DeletePaymentIntent later
                        ' makes no request for it.
                        m_objDoTransactionResult.m_objPaymentIntent.m_objAmount.m_dAmount = dValue * -1
                        m_objDoTransactionResult.m_objPaymentIntent.m_objAmount.m_szCurrentCode = szCurrency
                    ' Same as MatchedRefund; here CreateTerminalSession copies this positive
                    ' amount into the unlinkedRefund block of the session body.
                    Case TerminalSessionRec.eSessionType.UnlinkedRefund
                        szDesc = "Refund From Terminal " & m_objThisEcr.EcrNo
                        m_objDoTransactionResult.m_objPaymentIntent = New CreatePaymentIntentsResult
                        m_objDoTransactionResult.m_objPaymentIntent.m_objAmount.m_dAmount = dValue * -1
                        m_objDoTransactionResult.m_objPaymentIntent.m_objAmount.m_szCurrentCode = szCurrency
                    Case Else
                        ' Cash back and tips arrive as Double and are converted to Decimal for the
                        ' call; the returned intent's id is what the terminal session links to.
                        m_objDoTransactionResult.m_objPaymentIntent = CreatePaymentIntent(dValue, szCurrency, damountCashback, dTipsValue, eCaptureMpde, bcardholderNotPresent, szRef, szDesc)
                End Select
                ' The local refund intents never have m_bError set, so refunds always reach
                ' session creation.
                If Not m_objDoTransactionResult.m_objPaymentIntent.m_bError Then
                    m_objDoTransactionResult.m_objTerminalSession = CreateTerminalSession(objTerminalRec.m_szid, eType, m_objDoTransactionResult.m_objPaymentIntent)
                    If Not m_objDoTransactionResult.m_objTerminalSession.m_bError Then
                        ' Blocks here until the polling thread finishes; the shared result is
                        ' complete only after this returns.
                        StartSessionPolling()
                        ' Any error recorded during polling, including a failed final
                        ' GetPaymentIntent, removes the intent.
                        If m_objDoTransactionResult.m_bError Then
                            DeletePaymentIntent(m_objDoTransactionResult.m_objPaymentIntent)
                        End If
                    Else
                        ' The session failed to start, so the intent just created is deleted and
                        ' the session's error becomes the transaction's error.
                        DeletePaymentIntent(m_objDoTransactionResult.m_objPaymentIntent)
                        m_objDoTransactionResult.m_bError = m_objDoTransactionResult.m_objTerminalSession.m_bError
                        m_objDoTransactionResult.m_szError = m_objDoTransactionResult.m_objTerminalSession.m_szError
                    End If
                Else
                    ' The intent could not be created, so no session is attempted and nothing
                    ' needs deleting.
                    m_objDoTransactionResult.m_bError = m_objDoTransactionResult.m_objPaymentIntent.m_bError
                    m_objDoTransactionResult.m_szError = m_objDoTransactionResult.m_objPaymentIntent.m_szError
                End If
            End If

        Else
            ' A zero value makes no request at all.
            m_objDoTransactionResult.m_bError = True
            m_objDoTransactionResult.m_szError = "Value Cannot Be Zero"
        End If
        Return m_objDoTransactionResult
    End Function

    ''' <summary>
    ''' Raised on the polling thread, so UI handlers must marshal to their own thread.
    ''' </summary>
    Public Event OnUpdateStatus As OnUpdateStatusEventHandler

    ''' <summary>
    ''' Raised on the polling thread, which then blocks until ConfirmSignature or UserMessageOK is
    ''' called.
    ''' </summary>
    Public Event OnSignature As OnSignatureEventHandler

    Public Class TransEventArgs
        Inherits EventArgs

        Public m_objTransRes As DoTransactionResult
        Public m_szNotification As String
        Public Sub New(ByVal objRes As DoTransactionResult, ByVal szNotification As String)
            m_objTransRes = objRes
            m_szNotification = szNotification
        End Sub

    End Class

    ''' <summary>
    ''' Status updates pass the raw notification type as the message, for example PresentCard, which
    ''' FormatMessage can turn into "Present Card" for display.
    ''' </summary>
    Public Class StatusEventArgs
        Inherits EventArgs

        Public m_szMessage As String = String.Empty
        Public m_szTitle As String = String.Empty
        Public Sub New(ByVal szTitle As String, ByVal szMessage As String)
            m_szTitle = szTitle
            m_szMessage = szMessage
        End Sub

    End Class

    ''' <summary>
    ''' Releases a polling thread that is waiting on a signature prompt without sending any reply to
    ''' the service.
    ''' </summary>
    Public Sub UserMessageOK()
        If Not m_objUserMessageWaitHandle Is Nothing Then
            Try
                m_objUserMessageWaitHandle.Set()
            Catch Excep As Exception

            End Try
        End If
    End Sub

#End Region

#Region "Private Classes"

    ''' <summary>
    ''' The sale part of a session request: only the id of the linked payment intent.
    ''' </summary>
    Public Class SaleRec
        Public m_szpaymentintentid As String

        Public Sub New()
            m_szpaymentintentid = ""
        End Sub

        Public Sub DecodeResponse(ByVal szField As String, ByVal objDecoder As cSimpleJSONRead)
            If szField.Length > 0 Then
                szField &= "."
            End If
            ' Reads paymentIntentId under the given prefix, such as details.sale.paymentIntentId.
            m_szpaymentintentid = objDecoder.GetString(szField & "paymentIntentId")
        End Sub

        Public Function Json(ByVal szobjectName As String, ByVal bAddCommaAtEndobject As Boolean) As String
            Dim szJson As String = ""

            ' An empty id writes nothing, not even the trailing comma, which is how refunds leave
            ' the sale block out.
            If m_szpaymentintentid.Length > 0 Then
                szJson &= cUtilities.AddJSONStartObject(szobjectName)
                szJson &= cUtilities.AddJSONField("paymentIntentId", m_szpaymentintentid, True, False)
                szJson &= cUtilities.AddJSONEndObject(bAddCommaAtEndobject)
            End If
            Return szJson
        End Function
    End Class

    Public Class DetailsRec
        Public m_eSessiontype As TerminalSessionRec.eSessionType
        Public m_objSale As SaleRec
        Public m_objUnlinkedRefund As AmountRec
        Public m_objMatchedRefund As MatchedRefundObject

        Public Sub New()
            m_eSessiontype = TerminalSessionRec.eSessionType.NONE
            m_objSale = New SaleRec
            ' Starts at zero so Json leaves the unlinkedRefund block out unless a refund amount is
            ' set.
            m_objUnlinkedRefund = New AmountRec(0, "")
            m_objMatchedRefund = New MatchedRefundObject
        End Sub

        Public Property SessionTypeString As String
            Get
                ' NONE gives an empty string, which Json would still send as the sessionType
                ' value.
                Select Case m_eSessiontype
                    Case TerminalSessionRec.eSessionType.Sale
                        Return "Sale"
                    Case TerminalSessionRec.eSessionType.MatchedRefund
                        Return "MatchedRefund"
                    Case TerminalSessionRec.eSessionType.UnlinkedRefund
                        Return "UnlinkedRefund"
                    Case Else
                        Return ""
                End Select
            End Get
            Set(value As String)
                ' Matching here ignores case, unlike the status setters, which need the exact
                ' service spelling.
                Select Case value.ToLower
                    Case "sale"
                        m_eSessiontype = TerminalSessionRec.eSessionType.Sale
                    Case "matchedrefund"
                        m_eSessiontype = TerminalSessionRec.eSessionType.MatchedRefund
                    Case "unlinkedrefund"
                        m_eSessiontype = TerminalSessionRec.eSessionType.UnlinkedRefund
                    Case Else
                        m_eSessiontype = TerminalSessionRec.eSessionType.NONE
                End Select
            End Set
        End Property

        Public Sub DecodeResponse(ByVal objDecoder As cSimpleJSONRead, ByVal szField As String)
            If szField.Length > 0 Then
                szField &= "."
            End If
            ' The session type is read from the lower-case path and mapped case-insensitively by
            ' the setter.
            Me.SessionTypeString = objDecoder.GetString(szField & "sessiontype")
            m_objSale.DecodeResponse(szField & "sale", objDecoder)
            ' The refund amount sits one level deeper, under unlinkedrefund.amount.
            m_objUnlinkedRefund.DecodeResponse(szField & "unlinkedrefund.amount", objDecoder)
            m_objMatchedRefund.DecodeResponse(szField & "matchedrefund", objDecoder)
        End Sub

        ''' <summary>
        ''' The sale and matched-refund parts are left out when empty, and unlinkedRefund is written
        ''' only for a non-zero amount. sessionType always comes last without a comma, so each
        ''' optional part must end with one.
        ''' </summary>
        Public Function Json(ByVal bEndCommaAfterObject As Boolean) As String
            Dim szJson As String = ""

            szJson &= cUtilities.AddJSONStartObject("details")
            szJson &= m_objSale.Json("sale", True)
            If m_objUnlinkedRefund.m_dAmount <> 0 Then
                szJson &= cUtilities.AddJSONStartObject("unlinkedRefund")
                szJson &= m_objUnlinkedRefund.Json("amount", False)
                szJson &= cUtilities.AddJSONEndObject(True)
            End If
            szJson &= m_objMatchedRefund.Json("matchedRefund", True)
            szJson &= cUtilities.AddJSONField("sessionType", SessionTypeString, True, False)
            szJson &= cUtilities.AddJSONEndObject(bEndCommaAfterObject)
            Return szJson
        End Function

    End Class

    ''' <summary>
    ''' Shared status vocabulary, also used by TerminalSessionRec.m_eStatus.
    ''' </summary>
    Public Class StatusRec
        Public Enum enumStatus
            None
            InitiateRequested
            Initiated
            Authorized
            Captured
            CancelRequested
            Canceled
            SignatureVerificationAccepted
            SignatureVerificationRejected
            SignatureVerificationRequired
            Expired
            Declined
        End Enum
        ''' <summary>
        ''' One entry of the statusEvents list, or the shared enum for a session's overall status.
        ''' </summary>
        Public m_eStatus As enumStatus
        Public m_dtcreatedAt As Date
        Public m_szdebugMessage As String = ""

        Public Sub New()
            m_eStatus = enumStatus.None
        End Sub

        Public Property Status As String
            Get
                Select Case m_eStatus
                    Case enumStatus.InitiateRequested
                        Return "InitiateRequested"
                    Case enumStatus.Initiated
                        Return "Initiated"
                    Case enumStatus.Authorized
                        Return "Authorized"
                    Case enumStatus.Captured
                        Return "Captured"
                    Case enumStatus.CancelRequested
                        Return "CancelRequested"
                    Case enumStatus.Canceled
                        Return "Canceled"
                    Case enumStatus.SignatureVerificationAccepted
                        Return "SignatureVerificationAccepted"
                    Case enumStatus.SignatureVerificationRejected
                        Return "SignatureVerificationRejected"
                    Case enumStatus.SignatureVerificationRequired
                        Return "SignatureVerificationRequired"
                    Case enumStatus.Expired
                        Return "Expired"
                    Case enumStatus.Declined
                        Return "Declined"
                    Case Else
                        Return ""
                End Select
            End Get
            Set(value As String)
                ' Matching is case-sensitive; any unknown or empty string becomes None.
                If value.Length > 0 Then
                    Select Case value
                        Case "InitiateRequested"
                            m_eStatus = enumStatus.InitiateRequested
                        Case "Initiated"
                            m_eStatus = enumStatus.Initiated
                        Case "Authorized"
                            m_eStatus = enumStatus.Authorized
                        Case "Captured"
                            m_eStatus = enumStatus.Captured
                        Case "CancelRequested"
                            m_eStatus = enumStatus.CancelRequested
                        Case "Canceled"
                            m_eStatus = enumStatus.Canceled
                        Case "SignatureVerificationAccepted"
                            m_eStatus = enumStatus.SignatureVerificationAccepted
                        Case "SignatureVerificationRejected"
                            m_eStatus = enumStatus.SignatureVerificationRejected
                        Case "SignatureVerificationRequired"
                            m_eStatus = enumStatus.SignatureVerificationRequired
                        Case "Expired"
                            m_eStatus = enumStatus.Expired
                        Case "Declined"
                            m_eStatus = enumStatus.Declined
                        Case Else
                            m_eStatus = enumStatus.None
                    End Select
                Else
                    m_eStatus = enumStatus.None
                End If
            End Set
        End Property

        Public Sub DecodeResponse(ByVal objDecoder As cSimpleJSONRead, ByVal szField As String)
            If szField.Length > 0 Then
                szField &= "."
            End If
            ' Feeds the case-sensitive Status setter, so the service's exact spelling decides
            ' which enum value results.
            Status = objDecoder.GetString(szField & "Status")
            m_dtcreatedAt = objDecoder.GetDate(szField & "createdAt")
            m_szdebugMessage = objDecoder.GetString(szField & "debugMessage")
        End Sub
    End Class

    Public Class NotificationRec
        Public Enum enumNotifications
            None
            Approved
            Declined
            InsertCard
            EnterPin
            PleaseWait
            PresentCard
            PresentOnlyOneCard
            RemoveCard
            CardUnsupported
        End Enum
        ''' <summary>
        ''' Kept as the raw string; ProcessNotifications matches it case-insensitively.
        ''' </summary>
        Public m_sznotificationType As String = ""
        Public m_dtcreatedAt As Date

        Public Sub DecodeResponse(ByVal objDecoder As cSimpleJSONRead, ByVal szField As String)
            If szField.Length > 0 Then
                szField &= "."
            End If
            ' Read under the array entry prefix supplied by ReadNotificationArray.
            m_sznotificationType = objDecoder.GetString(szField & "notificationType")
            m_dtcreatedAt = objDecoder.GetDate(szField & "createdAt")
        End Sub


    End Class

    ''' <summary>
    ''' Card fields are read as plain strings; missing fields stay empty.
    ''' </summary>
    Public Class CardObject
        Public m_szcardfundingtype As String
        Public m_szcardnumber As String
        Public m_szentrymode As String
        Public m_szexpirydate As String
        Public m_szcardtype As String
        Public m_szverificationMethod As String
        Public m_szlast4pan As String

        Public Sub New()
            m_szcardfundingtype = ""
            m_szcardnumber = ""
            m_szentrymode = ""
            m_szexpirydate = ""
            m_szcardtype = ""
            m_szverificationMethod = ""
            m_szlast4pan = ""
        End Sub

        Public Sub DecodeResponse(ByVal szMainField As String, ByVal objDecoder As cSimpleJSONRead)
            If szMainField.Length > 0 Then
                szMainField &= "."
            End If
            m_szcardfundingtype = objDecoder.GetString(szMainField & "cardfundingtype")
            m_szcardnumber = objDecoder.GetString(szMainField & "cardnumber")
            m_szentrymode = objDecoder.GetString(szMainField & "entrymode")
            m_szexpirydate = objDecoder.GetString(szMainField & "expirydate")
            m_szcardtype = objDecoder.GetString(szMainField & "cardtype")
            m_szverificationMethod = objDecoder.GetString(szMainField & "verificationMethod")
            m_szlast4pan = objDecoder.GetString(szMainField & "last4pan")
        End Sub


    End Class

    ''' <summary>
    ''' Decoded from paymentDetails on an intent or session, and from each history entry's payment
    ''' object.
    ''' </summary>
    Public Class PaymentDetailsObject
        Public m_dtTransactionDateTime As Date
        Public m_szAuthGatewayTransactionId As String = ""
        Public m_szCardHolderName As String = ""
        Public m_szAuthCode As String = ""
        Public m_szMessage As String = ""
        Public m_szTransactionId As String = ""
        Public Sub New()

        End Sub
        Public m_objCard As New CardObject
        Public m_szentrymode As String = ""
        Public m_szcardtype As String = ""
        Public m_szverificationMode As String = ""
        Public m_szcardfundingtype As String = ""
        Public m_szcardnumber As String = ""
        Public m_szexpirydate As String = ""


        Public Sub DecodeResponse(ByVal szMainField As String, ByVal szSubField As String, ByVal objDecoder As cSimpleJSONRead)
            If szMainField.Length > 0 Then
                szMainField &= "."
            End If
            If szSubField.Length > 0 Then
                szSubField &= "."
            End If
            ' Main and sub prefixes join with dots: a main field of terminalSessionHistory[0] with
            ' sub field payment reads terminalSessionHistory[0].payment.authCode and so on.
            Dim szPrefix As String = szMainField & szSubField
            m_szAuthCode = objDecoder.GetString(szPrefix & "authCode")
            m_szMessage = objDecoder.GetString(szPrefix & "message")
            m_szTransactionId = objDecoder.GetString(szPrefix & "transactionId")
            ' The transaction date is what CreatePaymentIntentsResult checks to decide whether a
            ' history entry holds a payment.
            m_dtTransactionDateTime = objDecoder.GetDate(szPrefix & "transactionDateTime")
            m_szAuthGatewayTransactionId = objDecoder.GetString(szPrefix & "authGatewayTransactionId")
            m_szCardHolderName = objDecoder.GetString(szPrefix & "cardHolderName")
            m_szcardfundingtype = objDecoder.GetString(szPrefix & "cardfundingtype")
            m_szcardnumber = objDecoder.GetString(szPrefix & "cardnumber")
            m_szexpirydate = objDecoder.GetString(szPrefix & "expirydate")
            m_szentrymode = objDecoder.GetString(szPrefix & "entrymode")
            m_szcardtype = objDecoder.GetString(szPrefix & "cardtype")
            m_szverificationMode = objDecoder.GetString(szPrefix & "verificationMode")
            ' The nested card object is read under the same prefix plus card.
            m_objCard.DecodeResponse(szPrefix & "card", objDecoder)

            For Each szFieldName As String In objDecoder.UnReadFieldNames(szPrefix)
            Next
        End Sub


    End Class

    ''' <summary>
    ''' Serves both as the request body built by Json and as the decoded intent returned by the
    ''' service.
    ''' </summary>
    Public Class CreatePaymentIntentsResult
        Public m_bError As Boolean
        Public m_szError As String = ""
        Public m_szId As String = ""
        'Present or Manual
        Public m_eCaptureMode As eNumCaptureMode
        Public Enum eAutoExpireAction
            None
            Release
            Capture
        End Enum
        Public m_eAutoExpireAction As eAutoExpireAction
        Public Enum eNumCaptureMode
            NONE
            Auto
            Manual
        End Enum

        Public m_szClientSessionSecret As String = ""
        Public m_dtClientSessionSecretExpirationDate As Date
        Public m_szStatus As String = ""
        Public m_objAmount As New AmountRec(0, "")
        Public m_objTotalAmount As New AmountRec(0, "")
        Public m_objTipsAmount As New AmountRec(0, "")
        Public m_objCashBackAmount As New AmountRec(0, "")
        Public m_objServiceChargeAmount As New AmountRec(0, "")
        ''' <summary>
        ''' Read as a plain Decimal, without the division by 100 that AmountRec applies to its
        ''' values.
        ''' </summary>
        Public m_dRefundedAmount As Decimal
        ''' <summary>
        ''' Holds PaymentDetailsObject items from the history; each DecodeResponse adds to it
        ''' without clearing.
        ''' </summary>
        Public m_arrPayments As New ArrayList
        ''' <summary>
        ''' Holds TerminalSessionRec items from the history, with the same append-only rule.
        ''' </summary>
        Public m_arrTerminalSessions As New ArrayList
        Public m_objPaymentDetailds As New PaymentDetailsObject
        Public m_szreference As String = ""
        Public m_bcardHolderNotPresent As Boolean
        Public m_szconfig_tradingname As String = ""
        Public m_dtCreatedat As Date
        Public m_dtExpireat As Date
        Public m_szdescription As String = ""
        Public m_dtUpdatedat As Date
        Public m_szpaymentsource As String = ""
        Public m_szpaymentlink As String = ""
        Public m_szpaymentchannel As String = ""
        Public m_szmetadata_locationid As String = ""
        Public Sub New()

        End Sub
        Public m_szautoExpireIn As String = ""

        Public Property CaptureMode As String
            Get
                Select Case m_eCaptureMode
                    Case eNumCaptureMode.Auto
                        Return "Auto"
                    Case eNumCaptureMode.Manual
                        Return "Manual"
                    Case Else
                        Return ""
                End Select
            End Get
            Set(value As String)
                If value.Length > 0 Then
                    ' The setter ignores case, so "auto" and "Auto" both map to Auto, while the
                    ' getter returns the capitalised form sent in requests.
                    Select Case value.ToLower
                        Case "auto"
                            m_eCaptureMode = eNumCaptureMode.Auto
                        Case "manual"
                            m_eCaptureMode = eNumCaptureMode.Manual
                        Case Else
                            m_eCaptureMode = eNumCaptureMode.NONE
                    End Select
                Else
                    m_eCaptureMode = eNumCaptureMode.NONE
                End If
            End Set
        End Property
        ''' <summary>
        ''' When unset, this defaults to one day plus the current time of day, written as
        ''' "01.HH:mm:ss". At 14:05:09 it gives "01.14:05:09", and the value is then kept for later
        ''' reads.
        ''' </summary>
        Public Property AutoExpireIn As String
            Get
                If m_szautoExpireIn.Length = 0 Then
                    Dim dtExpire As Date = Now.AddDays(1)
                    m_szautoExpireIn = "01." & dtExpire.Hour.ToString.PadLeft(2, "0"c) & ":" & dtExpire.Minute.ToString.PadLeft(2, "0"c) & ":" & dtExpire.Second.ToString.PadLeft(2, "0"c)
                End If
                Return m_szautoExpireIn
            End Get
            Set(value As String)
                m_szautoExpireIn = value
            End Set
        End Property
        Public Property AutoExpireAction As String
            Get
                Select Case m_eAutoExpireAction
                    Case eAutoExpireAction.Release
                        Return "Release"
                    Case eAutoExpireAction.Capture
                        Return "Capture"
                    Case Else
                        Return ""
                End Select
            End Get
            Set(value As String)
                If value.Length > 0 Then
                    ' Case-insensitive like CaptureMode; anything else, including an empty string,
                    ' becomes None.
                    Select Case value.ToLower
                        Case "capture"
                            m_eAutoExpireAction = eAutoExpireAction.Capture
                        Case "release"
                            m_eAutoExpireAction = eAutoExpireAction.Release
                        Case Else
                            m_eAutoExpireAction = eAutoExpireAction.None
                    End Select
                Else
                    m_eAutoExpireAction = eAutoExpireAction.None
                End If
            End Set
        End Property

        Public Function Json() As String
            Dim szJSON As String = ""

            szJSON &= "{"
            ' Each amount ends with a comma because the capturemode field always follows; a cash
            ' back of zero is skipped along with its comma.
            szJSON &= m_objAmount.Json("amount", True)
            szJSON &= m_objCashBackAmount.Json("cashBackAmount", True)
            szJSON &= m_objTipsAmount.Json("tipsAmount", True)

            ' Manual capture also sets the expiry a day ahead with a Release action. Calling Json
            ' therefore overwrites m_dtExpireat and m_eAutoExpireAction.
            If m_eCaptureMode = eNumCaptureMode.Manual Then
                ' The expiry is a day from now at the moment Json runs, so calling Json twice
                ' gives two different expiry times.
                m_dtExpireat = Now.AddDays(1)
                m_eAutoExpireAction = eAutoExpireAction.Release
                szJSON &= cUtilities.AddJSONField("autoExpireAction", AutoExpireAction, True, True)
                szJSON &= cUtilities.AddJSONField("autoExpireIn", AutoExpireIn, True, True)
                szJSON &= cUtilities.AddJSONField("expireAt", m_dtExpireat, True)
            End If

            ' Always written, so the optional fields before it may each end with a comma.
            szJSON &= cUtilities.AddJSONField("capturemode", CaptureMode, True, True)
            szJSON &= cUtilities.AddJSONField("reference", m_szreference, True, True)
            szJSON &= cUtilities.AddJSONField("cardHolderNotPresent", m_bcardHolderNotPresent, False, True)
            ' The last field carries no comma, which closes the object validly.
            szJSON &= cUtilities.AddJSONField("description", m_szdescription, True, False)
            szJSON &= "}"
            Return szJSON
        End Function

        Public Sub DecodeResponse(ByVal szJson As String)
            Dim objView As New cSimpleJSONRead(szJson)
            Dim objField As cSimpleJSONRead.cFieldRec
            Dim objPaymentDetails As PaymentDetailsObject
            Dim objtermimalRes As TerminalSessionRec

            ' Fills the id that later requests use, and overwrites every request field with the
            ' service's values.
            m_szId = objView.GetString("id")
            Me.CaptureMode = objView.GetString("CaptureMode")
            m_szClientSessionSecret = objView.GetString("ClientSessionSecret")
            m_dtClientSessionSecretExpirationDate = objView.GetDate("ClientSessionSecretExpirationDate")
            m_szStatus = objView.GetString("Status")
            m_objAmount.DecodeResponse("amount", objView)
            m_objTotalAmount.DecodeResponse("totalamount", objView)
            m_objCashBackAmount.DecodeResponse("cashbackAmount", objView)
            m_objServiceChargeAmount.DecodeResponse("serviceChargeAmount", objView)
            m_objTipsAmount.DecodeResponse("tipsAmount", objView)
            m_dRefundedAmount = objView.GetDecimal("refundedAmount")
            m_szreference = objView.GetString("reference")
            m_bcardHolderNotPresent = objView.GetBool("cardHolderNotPresent")
            m_szconfig_tradingname = objView.GetString("config.tradingname")
            m_dtCreatedat = objView.GetDate("Createdat")
            m_dtExpireat = objView.GetDate("Expireat")
            m_szdescription = objView.GetString("description")
            m_dtUpdatedat = objView.GetDate("Updatedat")
            m_szpaymentsource = objView.GetString("paymentsource")
            m_szpaymentlink = objView.GetString("paymentlink")
            m_szmetadata_locationid = objView.GetString("metadata.location-id")
            m_szpaymentchannel = objView.GetString("paymentchannel")
            ' The field is written directly, bypassing the AutoExpireIn default; if the decoded
            ' text is empty, the next AutoExpireIn read fills in the default again.
            m_szautoExpireIn = objView.GetString("autoExpireIn")
            Me.AutoExpireAction = objView.GetString("autoExpireAction")
            ' Payment details are read from the root paymentDetails object, with no sub field.
            m_objPaymentDetailds.DecodeResponse("paymentDetails", "", objView)

            objField = objView.GetValue("terminalSessionHistory")
            ' Each history entry yields at most one session and one payment record, and either may
            ' be skipped by the checks below.
            If objField IsNot Nothing AndAlso objField.ArrayFields.Count > 0 Then
                For Each objSubField As String In objField.ArrayFields
                    objtermimalRes = New TerminalSessionRec
                    ' Each entry's session lies under its array path plus terminalSession.
                    objtermimalRes.DecodeResponse(objSubField & ".terminalSession", objView)
                    ' History items without a terminal session id are not added.
                    If objtermimalRes.m_szId.Length > 0 Then
                        m_arrTerminalSessions.Add(objtermimalRes)
                    End If
                    objPaymentDetails = New PaymentDetailsObject
                    objPaymentDetails.DecodeResponse(objSubField, "payment", objView)
                    ' Entries with no parsed transaction date keep the default year 1, so this
                    ' drops history items that carry no payment.
                    If objPaymentDetails.m_dtTransactionDateTime.Year > 2000 Then
                        m_arrPayments.Add(objPaymentDetails)
                    End If
                Next
            End If


            For Each szFieldName As String In objView.UnReadFieldNames("")
            Next
        End Sub
    End Class



    ''' <summary>
    ''' Amounts are held in major units here and sent and received as integer minor units.
    ''' </summary>
    Public Class AmountRec
        Public m_dAmount As Decimal
        Public m_szCurrentCode As String = ""

        ''' <summary>
        ''' Writes an object named szobjectName with integer value and currency code;
        ''' bAddCommaAtEndobject decides whether a comma follows it.
        ''' </summary>
        Public Function Json(ByVal szobjectName As String, ByVal bAddCommaAtEndobject As Boolean) As String
            Dim szJson As String = ""

            ' A zero amount emits nothing, including its trailing comma, so callers may chain
            ' optional amounts safely as long as a later field always follows.
            If m_dAmount <> 0 Then
                ' Minor units: 12.50 becomes 1250. The Decimal-to-Integer conversion rounds half
                ' to even, so 12.345 becomes 1234, and amounts above 21474836.47 overflow Integer.
                Dim iValue As Integer = m_dAmount * 100
                szJson &= cUtilities.AddJSONStartObject(szobjectName)
                ' value ends with a comma because currencyCode always follows inside the amount
                ' object.
                szJson &= cUtilities.AddJSONField("value", iValue, False, True)
                szJson &= cUtilities.AddJSONField("currencyCode", m_szCurrentCode, True, False)
                szJson &= cUtilities.AddJSONEndObject(bAddCommaAtEndobject)
            End If
            Return szJson
        End Function

        ''' <summary>
        ''' Both arguments are stored as given; record classes build it with zero and an empty code
        ''' so the amount stays out of JSON until set.
        ''' </summary>
        Public Sub New(dAmount As Decimal, szCurrencyCode As String)
            m_dAmount = dAmount
            m_szCurrentCode = szCurrencyCode
        End Sub
        Public Sub DecodeResponse(ByVal szMainField As String, ByVal objDecoder As cSimpleJSONRead)
            If szMainField.Length > 0 Then
                szMainField &= "."
            End If
            ' The service sends minor units, so 1250 decodes back to 12.5. A missing value decodes
            ' to zero.
            m_dAmount = objDecoder.GetInteger(szMainField & "value") / 100
            ' The currency code is read beside the value under the same prefix.
            m_szCurrentCode = objDecoder.GetString(szMainField & "currencyCode")
        End Sub
    End Class

    Public Class TerminalRec
        ''' <summary>
        ''' The service's terminal id, used as terminalId when a session is created.
        ''' </summary>
        Public m_szid As String = ""
        ''' <summary>
        ''' Terminal tid from properties.tid, the key of the shared terminals cache.
        ''' </summary>
        Public m_sztid As String = ""
        Public m_szStatus As String = ""
        Public m_dtupdatedAt As Date

        ''' <summary>
        ''' x of -1 or lower reads a single terminal object at the root; otherwise it reads element
        ''' x of the root array.
        ''' </summary>
        Public Sub DecodeJSON(ByVal objDecoder As cSimpleJSONRead, ByVal x As Integer)
            ' Index 0 upward reads element x of the root array; GetTerminals always passes an
            ' index.
            If x > -1 Then
                m_szid = objDecoder.GetString("", x, "id")
                m_sztid = objDecoder.GetString("", x, "properties.tid")
                m_szStatus = objDecoder.GetString("", x, "status")
                m_dtupdatedAt = objDecoder.GetDate("", x, "updatedAt")
            Else
                m_szid = objDecoder.GetString("id")
                m_sztid = objDecoder.GetString("properties.tid")
                m_szStatus = objDecoder.GetString("status")
                m_dtupdatedAt = objDecoder.GetDate("updatedAt")
            End If

            For Each szFieldName As String In objDecoder.UnReadFieldNames("")
            Next
        End Sub

    End Class

    Public Class MatchedRefundObject
        ''' <summary>
        ''' Together with the amount this forms the matchedRefund block of a session request.
        ''' </summary>
        Public m_szpaymentIntentId As String = ""
        Public m_objAmount As New AmountRec(0, "")

        Public Sub DecodeResponse(ByVal szMainField As String, ByVal objDecoder As cSimpleJSONRead)
            If szMainField.Length > 0 Then
                szMainField &= "."
            End If

            m_objAmount.DecodeResponse(szMainField & "amount", objDecoder)
            m_szpaymentIntentId = objDecoder.GetString(szMainField & "paymentIntentId")
        End Sub

        Public Function Json(ByVal szobjectName As String, ByVal bAddCommaAtEndobject As Boolean) As String
            Dim szJson As String = ""

            ' A zero amount leaves the block out even when an intent id is set.
            If m_objAmount.m_dAmount <> 0 Then
                szJson &= cUtilities.AddJSONStartObject(szobjectName)
                ' The intent id ends with a comma because the amount object is certain to follow,
                ' since the check above guarantees a non-zero amount.
                szJson &= cUtilities.AddJSONField("paymentIntentId", m_szpaymentIntentId, True, True)
                szJson &= m_objAmount.Json("amount", False)
                szJson &= cUtilities.AddJSONEndObject(bAddCommaAtEndobject)
            End If
            Return szJson
        End Function

    End Class

    Public Class ImageLogoObject
        Public m_szValue As String
        Public m_eAlign As cPrintDocLine.enumJustify
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Maps the print justification to the receipt alignment strings; eNone and anything
        ''' unlisted give an empty string.
        ''' </summary>
        Public Property Alignment As String
            Get
                Select Case m_eAlign
                    Case cPrintDocLine.enumJustify.eLeft
                        Return "AlignLeft"
                    Case cPrintDocLine.enumJustify.eRight
                        Return "AlignRight"
                    Case cPrintDocLine.enumJustify.eCentre
                        Return "AlignCenter"
                    Case cPrintDocLine.enumJustify.eNone
                        Return ""
                    Case Else
                        Return ""
                End Select
            End Get
            Set(value As String)
                If value.Length > 0 Then
                    ' Matching is exact and case-sensitive; unknown or empty text becomes eNone.
                    Select Case value
                        Case "AlignLeft"
                            m_eAlign = cPrintDocLine.enumJustify.eLeft
                        Case "AlignRight"
                            m_eAlign = cPrintDocLine.enumJustify.eRight
                        Case "AlignCenter"
                            m_eAlign = cPrintDocLine.enumJustify.eCentre
                        Case Else
                            m_eAlign = cPrintDocLine.enumJustify.eNone
                    End Select
                Else
                    m_eAlign = cPrintDocLine.enumJustify.eNone
                End If
            End Set
        End Property

        Public Sub DecodeJSON(ByVal objDecoder As cSimpleJSONRead, ByVal szObjectID As String)
            ' Reads align and value inside the object named by szObjectID, such as
            ' receipt.lines[0].imageLogo.
            Me.Alignment = objDecoder.GetString(szObjectID, "align")
            m_szValue = objDecoder.GetString(szObjectID, "value")
        End Sub

    End Class


    Public Class TextObject
        Public Enum eNumSize
            None
            SizeHeader1
            SizeHeader2
            SizeBody
        End Enum
        Public m_bBold As Boolean
        Public m_szValue As String = ""
        Public m_eSize As eNumSize
        Public m_eAlign As cPrintDocLine.enumJustify

        Public Property Alignment As String
            Get
                Select Case m_eAlign
                    Case cPrintDocLine.enumJustify.eLeft
                        Return "AlignLeft"
                    Case cPrintDocLine.enumJustify.eRight
                        Return "AlignRight"
                    Case cPrintDocLine.enumJustify.eCentre
                        Return "AlignCenter"
                    Case cPrintDocLine.enumJustify.eNone
                        Return ""
                    Case Else
                        Return ""
                End Select
            End Get
            Set(value As String)
                If value.Length > 0 Then
                    Select Case value
                        Case "AlignLeft"
                            m_eAlign = cPrintDocLine.enumJustify.eLeft
                        Case "AlignRight"
                            m_eAlign = cPrintDocLine.enumJustify.eRight
                        Case "AlignCenter"
                            m_eAlign = cPrintDocLine.enumJustify.eCentre
                        Case Else
                            m_eAlign = cPrintDocLine.enumJustify.eNone
                    End Select
                Else
                    m_eAlign = cPrintDocLine.enumJustify.eNone
                End If
            End Set
        End Property


        Public Property LineSize As String
            Get
                Select Case m_eSize
                    Case eNumSize.SizeBody
                        Return "SizeBody"
                    Case eNumSize.SizeHeader1
                        Return "SizeHeader1"
                    Case eNumSize.SizeHeader2
                        Return "SizeHeader2"
                    Case eNumSize.None
                        Return ""
                    Case Else
                        Return ""
                End Select
            End Get
            Set(value As String)
                If value.Length > 0 Then
                    ' Exact-case match like Alignment; unknown sizes become None.
                    Select Case value
                        Case "SizeBody"
                            m_eSize = eNumSize.SizeBody
                        Case "SizeHeader1"
                            m_eSize = eNumSize.SizeHeader1
                        Case "SizeHeader2"
                            m_eSize = eNumSize.SizeHeader2
                        Case Else
                            m_eSize = eNumSize.None
                    End Select
                Else
                    m_eSize = eNumSize.None
                End If
            End Set
        End Property

        Public Sub DecodeJSON(ByVal objDecoder As cSimpleJSONRead, ByVal szObjectID As String)
            ' All four fields are read inside the text object of one receipt line.
            m_bBold = objDecoder.GetBool(szObjectID, "emphasisBold")
            Me.Alignment = objDecoder.GetString(szObjectID, "align")
            Me.LineSize = objDecoder.GetString(szObjectID, "size")
            m_szValue = objDecoder.GetString(szObjectID, "value")
        End Sub

    End Class

    ''' <summary>
    ''' One printed receipt line; only the part matching m_eLineType is meaningful, but both text
    ''' and logo are decoded for every line.
    ''' </summary>
    Public Class ReceiptLine
        Public Enum eNumLineType
            None
            Text
            LogoImage
            NewLine
            SingleLineSeperator
            DoubleLineSeperator
        End Enum

        Public m_eLineType As eNumLineType
        Public m_objText As New TextObject
        Public m_objLogo As New ImageLogoObject

        Public Property LineType As String
            Get
                Select Case m_eLineType
                    Case eNumLineType.NewLine
                        Return "NewLine"
                    Case eNumLineType.Text
                        Return "Text"
                    Case eNumLineType.SingleLineSeperator
                        Return "SingleLineSeperator"
                    Case eNumLineType.LogoImage
                        Return "LogoImage"
                    Case eNumLineType.DoubleLineSeperator
                        Return "DoubleLineSeperator"
                    Case eNumLineType.None
                        Return ""
                    Case Else
                        Return ""
                End Select
            End Get
            Set(value As String)
                ' Exact-case match with no empty-string check; an empty or unknown type simply
                ' falls to None.
                Select Case value
                    Case "NewLine"
                        m_eLineType = eNumLineType.NewLine
                    Case "SingleLineSeperator"
                        m_eLineType = eNumLineType.SingleLineSeperator
                    Case "DoubleLineSeperator"
                        m_eLineType = eNumLineType.DoubleLineSeperator
                    Case "LogoImage"
                        m_eLineType = eNumLineType.LogoImage
                    Case "Text"
                        m_eLineType = eNumLineType.Text
                    Case Else
                        m_eLineType = eNumLineType.None
                End Select
            End Set
        End Property

        ''' <summary>
        ''' A negative x leaves the line at its defaults.
        ''' </summary>
        Public Sub DecodeJSON(ByVal objDecoder As cSimpleJSONRead, ByVal szObjectID As String, ByVal x As Integer)
            If x > -1 Then
                m_objText.DecodeJSON(objDecoder, szObjectID & "[" & x.ToString & "].text")
                m_objLogo.DecodeJSON(objDecoder, szObjectID & "[" & x.ToString & "].imageLogo")
                ' lineType is read through the overload that takes the array name and index
                ' separately.
                Me.LineType = objDecoder.GetString(szObjectID, x, "lineType")
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Holds the session request and the decoded session. The read counters carry over between
    ''' polls, so reuse one instance for the life of a session.
    ''' </summary>
    Public Class TerminalSessionRec

        Public Enum eSessionType
            NONE
            Sale
            MatchedRefund
            UnlinkedRefund
            NotSet = NONE
        End Enum
        Public m_bError As Boolean
        Public m_szError As String = ""
        ''' <summary>
        ''' After each decode this holds only the notifications that were new in that response, not
        ''' the full history.
        ''' </summary>
        Public m_arrNotifications As New ArrayList
        Public m_szTerminalId As String = ""
        Public m_szId As String = ""
        Public m_eStatus As StatusRec.enumStatus
        ''' <summary>
        ''' Count of notifications already seen; notifications at lower indexes are skipped on the
        ''' next decode.
        ''' </summary>
        Public m_iReadNotificationNo As Integer
        Public m_arrStatus As New ArrayList
        Public m_iReadStatusNo As Integer
        ''' <summary>
        ''' Cleared and refilled on each decode, so it always reflects the latest response's
        ''' receipt.
        ''' </summary>
        Public m_arrReceiptLines As New ArrayList
        Public m_dtCreatedat As Date
        Public m_dtExpireat As Date
        Public m_dtUpdatedat As Date
        Public m_objDetials As New DetailsRec
        Public m_objPaymentDetails As New PaymentDetailsObject

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Returns one NotificationRec for every array entry each time; the filtering of
        ''' already-seen entries happens in DecodeResponse.
        ''' </summary>
        Private Function ReadNotificationArray(ByVal objDecoder As cSimpleJSONRead, ByVal szMainElement As String) As ArrayList
            Dim objField As cSimpleJSONRead.cFieldRec = objDecoder.GetValue(szMainElement)
            Dim arrRes As New ArrayList

            If objField IsNot Nothing Then

                ' The check for Nothing above means an absent array yields an empty list.
                For Each szArrayField As String In objField.ArrayFields
                    Dim objEvent As New NotificationRec
                    objEvent.DecodeResponse(objDecoder, szArrayField)
                    arrRes.Add(objEvent)
                Next
            End If
            Return arrRes
        End Function

        ''' <summary>
        ''' Same pattern as ReadNotificationArray, producing StatusRec items.
        ''' </summary>
        Private Function ReadStatusArray(ByVal objDecoder As cSimpleJSONRead, ByVal szMainElement As String) As ArrayList
            Dim objField As cSimpleJSONRead.cFieldRec = objDecoder.GetValue(szMainElement)
            Dim arrRes As New ArrayList

            If objField IsNot Nothing Then

                For Each szArrayField As String In objField.ArrayFields
                    Dim objEvent As New StatusRec
                    objEvent.DecodeResponse(objDecoder, szArrayField)
                    arrRes.Add(objEvent)
                Next
            End If
            Return arrRes
        End Function

        Public Function Json() As String
            Dim szJson As String = ""
            szJson &= "" & "{"
            ' terminalId ends with a comma because the details object always follows it.
            szJson &= cUtilities.AddJSONField("terminalId", m_szTerminalId, True, True)
            ' False for the comma: details is the last member of the session body.
            szJson &= m_objDetials.Json(False)
            szJson &= "}"
            Return szJson
        End Function

        Public Property Status As String
            Get
                Select Case m_eStatus
                    Case StatusRec.enumStatus.InitiateRequested
                        Return "InitiateRequested"
                    Case StatusRec.enumStatus.Initiated
                        Return "Initiated"
                    Case StatusRec.enumStatus.Authorized
                        Return "Authorized"
                    Case StatusRec.enumStatus.Captured
                        Return "Captured"
                    Case StatusRec.enumStatus.CancelRequested
                        Return "CancelRequested"
                    Case StatusRec.enumStatus.Canceled
                        Return "Canceled"
                    Case StatusRec.enumStatus.SignatureVerificationAccepted
                        Return "SignatureVerificationAccepted"
                    Case StatusRec.enumStatus.SignatureVerificationRejected
                        Return "SignatureVerificationRejected"
                    Case StatusRec.enumStatus.SignatureVerificationRequired
                        Return "SignatureVerificationRequired"
                    Case StatusRec.enumStatus.Expired
                        Return "Expired"
                    Case StatusRec.enumStatus.Declined
                        Return "Declined"
                    Case Else
                        Return ""
                End Select
            End Get
            Set(value As String)
                ' Same case-sensitive mapping as StatusRec.Status; an empty or unknown string
                ' gives None.
                If value.Length > 0 Then
                    Select Case value
                        Case "InitiateRequested"
                            m_eStatus = StatusRec.enumStatus.InitiateRequested
                        Case "Initiated"
                            m_eStatus = StatusRec.enumStatus.Initiated
                        Case "Authorized"
                            m_eStatus = StatusRec.enumStatus.Authorized
                        Case "Captured"
                            m_eStatus = StatusRec.enumStatus.Captured
                        Case "CancelRequested"
                            m_eStatus = StatusRec.enumStatus.CancelRequested
                        Case "Canceled"
                            m_eStatus = StatusRec.enumStatus.Canceled
                        Case "SignatureVerificationAccepted"
                            m_eStatus = StatusRec.enumStatus.SignatureVerificationAccepted
                        Case "SignatureVerificationRejected"
                            m_eStatus = StatusRec.enumStatus.SignatureVerificationRejected
                        Case "SignatureVerificationRequired"
                            m_eStatus = StatusRec.enumStatus.SignatureVerificationRequired
                        Case "Expired"
                            m_eStatus = StatusRec.enumStatus.Expired
                        Case "Declined"
                            m_eStatus = StatusRec.enumStatus.Declined
                        Case Else
                            m_eStatus = StatusRec.enumStatus.None
                    End Select
                Else
                    m_eStatus = StatusRec.enumStatus.None
                End If
            End Set
        End Property

        Public Sub DecodeResponse(ByVal szMainField As String, ByVal objDecoder As cSimpleJSONRead)
            If szMainField.Length > 0 Then
                szMainField &= "."
            End If

            m_szTerminalId = objDecoder.GetString(szMainField & "terminalId")
            ' The session id read here is what polling, signature and cancel requests put into
            ' their paths.
            m_szId = objDecoder.GetString(szMainField & "Id")
            ' Sets m_eStatus, which ProcessStatus checks after the events to decide whether
            ' polling ends.
            Me.Status = objDecoder.GetString(szMainField & "status")
            m_dtCreatedat = objDecoder.GetDate(szMainField & "Createdat")
            m_dtExpireat = objDecoder.GetDate(szMainField & "Expireat")
            m_dtUpdatedat = objDecoder.GetDate(szMainField & "updatedat")

            ' details is read under the session's own prefix.
            m_objDetials.DecodeResponse(objDecoder, szMainField & "details")
            m_objPaymentDetails.DecodeResponse("paymentDetails", "", objDecoder)

            ' The receipt is rebuilt from each response rather than appended to.
            m_arrReceiptLines.Clear()
            Dim objField As cSimpleJSONRead.cFieldRec = objDecoder.GetValue(szMainField & "receipt.lines")
            ' An m_iMaxArray of -1 means no receipt lines, and the list stays empty.
            If objField IsNot Nothing AndAlso objField.m_iMaxArray > -1 Then
                For x As Integer = 0 To objField.m_iMaxArray
                    Dim objItem As New ReceiptLine
                    objItem.DecodeJSON(objDecoder, szMainField & "receipt.lines", x)
                    m_arrReceiptLines.Add(objItem)
                Next

            End If
            m_arrNotifications.Clear()
            Dim arrAllEventsTemp As ArrayList = ReadNotificationArray(objDecoder, szMainField & "notificationEvents")
            Dim arrTemp As New ArrayList
            ' The first response with 2 events sets the count to 2; a later response with 5 events
            ' puts only entries 2, 3 and 4 into m_arrNotifications and sets the count to 5.
            For x As Integer = 0 To arrAllEventsTemp.Count - 1
                If x >= m_iReadNotificationNo Then
                    m_arrNotifications.Add(arrAllEventsTemp(x))
                End If
            Next
            m_iReadNotificationNo = arrAllEventsTemp.Count

            m_arrStatus.Clear()
            Dim arrAllStauses As ArrayList = ReadStatusArray(objDecoder, szMainField & "statusEvents")
            arrTemp.Clear()
            ' Same incremental rule as notifications: m_arrStatus holds only status events not
            ' seen in an earlier response, and m_iReadStatusNo becomes the full count.
            For x As Integer = 0 To arrAllStauses.Count - 1
                If x >= m_iReadStatusNo Then
                    m_arrStatus.Add(arrAllStauses(x))
                End If
            Next
            m_iReadStatusNo = arrAllStauses.Count

            For Each szFieldName As String In objDecoder.UnReadFieldNames(szMainField)
            Next
        End Sub
    End Class


    ''' <summary>
    ''' Signature of OnUpdateStatus handlers, raised on the polling thread.
    ''' </summary>
    Public Delegate Sub OnUpdateStatusEventHandler(ByVal sender As Object, ByVal e As StatusEventArgs)
    ''' <summary>
    ''' Signature of OnSignature handlers; the polling thread stays blocked after raising it until a
    ''' reply releases it.
    ''' </summary>
    Public Delegate Sub OnSignatureEventHandler(ByVal sender As Object, ByVal e As StatusEventArgs)

#End Region

    Public Class GetTerminalsResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        ''' <summary>
        ''' Nothing when the service returns no terminal with an id; a cache hit gives an array of
        ''' one.
        ''' </summary>
        Public m_arrRecs() As TerminalRec
    End Class

#Region "Private Methods"

    ''' <summary>
    ''' A Nothing value becomes empty, and the value is trimmed before use in headers.
    ''' </summary>
    Private ReadOnly Property SoftwareHouseId As String
        Get
            If m_szSoftwareHouseId Is Nothing Then
                Return String.Empty
            End If
            Return Trim(m_szSoftwareHouseId)
        End Get
    End Property
    Private ReadOnly Property InstallerId As String
        Get
            If m_szInstallerId Is Nothing Then
                Return String.Empty
            End If
            Return Trim(m_szInstallerId)
        End Get
    End Property

    ''' <summary>
    ''' The Authorization header is omitted when no key is set, and the key is sent exactly as
    ''' stored after "Basic ". The id headers are always sent, even when empty.
    ''' </summary>
    Private Function MakeRequestHeaders() As cWebRequest.cHeaderInfo
        Dim objHeaders As New cWebRequest.cHeaderInfo

        If Me.m_szAPIKey.Length > 0 Then
            ' No encoding is applied, so m_szAPIKey must already hold the credential in the form
            ' the service expects.
            objHeaders.AddHeader("Authorization", "Basic " & m_szAPIKey)
        End If
        objHeaders.AddHeader("Software-House-Id", SoftwareHouseId)

        objHeaders.AddHeader("reseller-id", InstallerId)
        ' A fixed API version header is sent on every request.
        objHeaders.AddHeader("Version", "2024-02-05")

        Return objHeaders
    End Function

    ''' <summary>
    ''' Ensures exactly one slash after the base URL. szQuery is appended as a further path segment,
    ''' not as a query string: "terminal-sessions" with query "abc" gives
    ''' base/terminal-sessions/abc.
    ''' </summary>
    Private Function MakeURL(ByVal szEndPoint As String, ByVal szQuery As String) As String
        Dim szURL As String = m_szBaseURL

        ' A base address already ending in a slash is used as is, so the join never yields a
        ' double slash.
        If Not szURL.EndsWith("/") Then
            szURL &= "/"
        End If
        szURL &= szEndPoint
        If szQuery.Length > 0 Then
            szURL &= "/" & szQuery
        End If
        Return szURL
    End Function

    Public Sub New(ByVal objThisEcr As cECRRec, ByVal szAppPath As String, ByVal szURL As String, ByVal iTimeout As Integer, ByVal szAPIKey As String, ByVal szLocation As String, ByVal szCompanyCode As String, ByVal szVersionString As String, ByVal szInstallerId As String)
        ' The szURL argument is replaced here, so every instance talks to the same fixed base
        ' address.
        szURL = "https://api.dojo.tech"

        m_objThisEcr = objThisEcr
        m_szAppPath = szAppPath
        m_szBaseURL = Trim(szURL)
        m_iTimeOut = iTimeout
        m_szLocation = Trim(szLocation)
        m_szCompanyCode = szCompanyCode
        m_szAPIKey = szAPIKey
        m_szVersionString = szVersionString
        ' The software house id is fixed here rather than taken from a parameter, and feeds both
        ' the header and the installer fallback below.
        m_szSoftwareHouseId = "YOUR_SOFTWARE_HOUSE_ID"
        m_szInstallerId = Trim(szInstallerId)
        ' A blank installer id falls back to the software house id, so the reseller header is
        ' never blank unless both are blank.
        If m_szInstallerId.Length = 0 Then
            m_szInstallerId = SoftwareHouseId
        End If
        ' Two request objects with identical settings: this one serves the calling thread, and the
        ' polling one serves TransactionPoll.
        m_objWebRequests = New cWebRequest(m_szAppPath, m_szVersionString) With {.Location = m_szLocation, .Terminal = m_objThisEcr.EcrNo, .CompanyCode = m_szCompanyCode, .TimeOutSeconds = m_iTimeOut}
        m_objWebRequests.CompanyCode = m_szCompanyCode
        m_objPollWebRequests = New cWebRequest(m_szAppPath, m_szVersionString) With {.Location = m_szLocation, .Terminal = m_objThisEcr.EcrNo, .CompanyCode = m_szCompanyCode, .TimeOutSeconds = m_iTimeOut}
        m_objPollWebRequests.CompanyCode = m_szCompanyCode
        ' Logs the two id values that every request will carry.
        cLog.Log(m_szAppPath, m_eLogType, "SoftwareHouseId: " & SoftwareHouseId & " InstallerId " & InstallerId)
    End Sub

    ''' <summary>
    ''' Handles only the notifications that were new in the latest decode, since m_arrNotifications
    ''' holds just those.
    ''' </summary>
    Private Sub ProcessNotifications()
        If Not m_objDoTransactionResult.m_objTerminalSession Is Nothing Then
            For Each objNotification As NotificationRec In m_objDoTransactionResult.m_objTerminalSession.m_arrNotifications
                ' Once polling has been stopped, the remaining notifications in this batch are
                ' ignored.
                If m_bTransactionPollRunning Then
                    ' Notifications without a type are skipped with no log line and no event.
                    If objNotification.m_sznotificationType.Length > 0 Then
                        cLog.Log(m_szAppPath, m_eLogType, "In Message " & objNotification.m_sznotificationType)
                        Select Case objNotification.m_sznotificationType.ToLower
                            Case "presentcard"
                                ' Stays True for the rest of the transaction; it is never reset
                                ' within one result.
                                m_objDoTransactionResult.m_bHasPresentCard = True
                            ' These types need no action beyond the status event raised below.
                            Case "pleasewait", "enterpin", "removecard"
                            Case "signatureverification"
                                ' Same blocking wait as for SignatureVerificationRequired,
                                ' triggered here by the notification rather than the status event.
                                m_objUserMessageWaitHandle = New AutoResetEvent(False)
                                RaiseEvent OnSignature(Me, New StatusEventArgs("Message", ""))
                                Try
                                    m_objUserMessageWaitHandle.WaitOne()
                                Catch Excep As Exception

                                End Try
                                Try
                                    m_objUserMessageWaitHandle.Close()
                                Catch Excep As Exception

                                End Try
                                m_objUserMessageWaitHandle = Nothing
                            Case Else
                                ' Unlisted types only yield the thread and still reach the status
                                ' event below.
                                Thread.Sleep(0)
                        End Select
                        ' m_bDisableEvents suppresses only the status update; the signature event
                        ' above is still raised.
                        If Not m_objDoTransactionResult.m_bDisableEvents Then
                            ' Each handled notification is reported with its raw type as the
                            ' message, still on the polling thread.
                            RaiseEvent OnUpdateStatus(Me, New StatusEventArgs("Dojo", objNotification.m_sznotificationType))
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Handles the status events that were new in the latest decode, then the session's overall
    ''' status.
    ''' </summary>
    Private Sub ProcessStatus()
        If Not m_objDoTransactionResult.m_objTerminalSession Is Nothing Then
            For Each objStauts As StatusRec In m_objDoTransactionResult.m_objTerminalSession.m_arrStatus
                If m_bTransactionPollRunning Then
                    ' Unrecognised status strings decode to None and are skipped here, so they
                    ' neither stop polling nor raise anything.
                    If objStauts.m_eStatus <> StatusRec.enumStatus.None Then
                        cLog.Log(m_szAppPath, m_eLogType, "In Message " & objStauts.Status)
                        Select Case objStauts.m_eStatus
                            Case StatusRec.enumStatus.SignatureVerificationRequired
                                ' Blocks the polling thread until ConfirmSignature or
                                ' UserMessageOK sets this handle. No further status, notification
                                ' or poll is handled until then.
                                m_objUserMessageWaitHandle = New AutoResetEvent(False)
                                RaiseEvent OnSignature(Me, New StatusEventArgs("Message", ""))
                                Try
                                    m_objUserMessageWaitHandle.WaitOne()
                                Catch Excep As Exception

                                End Try
                                Try
                                    m_objUserMessageWaitHandle.Close()
                                Catch Excep As Exception

                                End Try
                                m_objUserMessageWaitHandle = Nothing

                            Case Else
                        End Select
                        ' Every known status is passed on, so a final status among the events
                        ' stops polling even if later events in the batch are then skipped.
                        SetTransPollingStatus(objStauts.m_eStatus)
                    End If
                End If
            Next

            ' The session's own top-level status is checked after the events as well, so a final
            ' status ends polling even when no new status event arrived.
            SetTransPollingStatus(m_objDoTransactionResult.m_objTerminalSession.m_eStatus)
        End If
    End Sub

    ''' <summary>
    ''' Expired, Canceled, Declined, Captured and Authorized are treated as final and stop polling.
    ''' Authorized is included, so a session that stops at authorisation, as a manual-capture intent
    ''' does, still ends the loop.
    ''' </summary>
    Private Sub SetTransPollingStatus(ByVal eStatus As StatusRec.enumStatus)
        Select Case eStatus
            Case StatusRec.enumStatus.Expired
                m_bTransactionPollRunning = False
            Case StatusRec.enumStatus.Canceled
                m_bTransactionPollRunning = False
            Case StatusRec.enumStatus.Declined
                m_bTransactionPollRunning = False
            Case StatusRec.enumStatus.Captured
                m_bTransactionPollRunning = False
            Case StatusRec.enumStatus.Authorized
                m_bTransactionPollRunning = False
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Runs on its own thread. It polls the terminal session about every 500 ms until
    ''' SetTransPollingStatus, the error limit, Dispose or a missing session id clears
    ''' m_bTransactionPollRunning.
    ''' </summary>
    Private Sub TransactionPoll()
        ' The headers are built once and reused for every poll request.
        Dim objHeader As cWebRequest.cHeaderInfo = MakeRequestHeaders()
        Dim objWebResult As cWebRequest.cWebRequestResult
        ' Counts consecutive failed polls; reset to zero on any successful response.
        Dim iErrCounter As Integer = 0

        ' Handles any notifications and statuses that arrived in the CreateTerminalSession
        ' response before the first poll.
        ProcessNotifications()
        ProcessStatus()
        ' Without a session id there is nothing to poll, so the transaction fails at once.
        If m_objDoTransactionResult.m_objTerminalSession.m_szId.Length > 0 Then
            While m_bTransactionPollRunning
                ' Polling uses its own request object, apart from m_objWebRequests, which
                ' ConfirmSignature and CancelTransaction use while a session is running.
                objWebResult = m_objPollWebRequests.DoGETRequest(MakeURL("terminal-sessions/" & m_objDoTransactionResult.m_objTerminalSession.m_szId, ""), objHeader, "application/json", AcceptString)
                If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                    iErrCounter += 1
                    ' Up to three HTTP errors in a row are tolerated, and the fourth ends the
                    ' session with an error. Errors retry at once without the 500 ms pause, and
                    ' any successful response resets the count.
                    If iErrCounter > 3 Then
                        m_objDoTransactionResult.m_bError = True
                        m_objDoTransactionResult.m_szError = DecodeError(objWebResult.m_szError)
                        m_bTransactionPollRunning = False
                        cLog.Log(m_szAppPath, m_eLogType, "In TransactionPoll Error: " & objWebResult.m_szError)
                    End If
                Else
                    iErrCounter = 0
                    cLog.Log(m_szAppPath, m_eLogType, "In Transaction Poll Data: " & objWebResult.m_szData)
                    Dim objJsonDecoder As New cSimpleJSONRead(objWebResult.m_szData)
                    ' Decoding into the same session record keeps its read counters, so each poll
                    ' surfaces only events that are new since the previous poll.
                    m_objDoTransactionResult.m_objTerminalSession.DecodeResponse("", objJsonDecoder)
                    ProcessNotifications()
                    ProcessStatus()
                    If m_bTransactionPollRunning Then
                        ' A half-second pause between successful polls; after an error the loop
                        ' retries straight away.
                        Thread.Sleep(500)
                    Else
                        ' Once polling stops, an intent that has an id is fetched again so the
                        ' caller receives the final payment details. If that fetch fails, the
                        ' transaction is marked as an error.
                        If m_objDoTransactionResult.m_objPaymentIntent.m_szId.Length > 0 Then
                            ' GetPaymentIntent decodes into the existing intent record, so the
                            ' payment and session history lists grow on this fetch.
                            Dim objResp As CreatePaymentIntentsResult = GetPaymentIntent(m_objDoTransactionResult.m_objPaymentIntent)
                            If Not objResp.m_bError Then
                                ' objResp is the same object as the current intent, so this
                                ' assignment keeps the record and its refreshed details.
                                m_objDoTransactionResult.m_objPaymentIntent = objResp
                            Else
                                m_objDoTransactionResult.m_bError = True
                                m_objDoTransactionResult.m_szError = objResp.m_szError
                            End If
                        Else
                            ' Refund sessions have no intent id, so the outcome is built from the
                            ' session alone. Captured counts as success, and the total is taken
                            ' from the unlinked-refund amount that the session reported.
                            If m_objDoTransactionResult.m_objTerminalSession.m_eStatus = StatusRec.enumStatus.Captured Then
                                m_objDoTransactionResult.m_objPaymentIntent.m_objPaymentDetailds.m_szMessage = "SUCCESSFUL"
                                ' An unlinked refund of 12.50 that reaches Captured reports a
                                ' total of 12.5 with the message SUCCESSFUL.
                                m_objDoTransactionResult.m_objPaymentIntent.m_objTotalAmount.m_dAmount = m_objDoTransactionResult.m_objTerminalSession.m_objDetials.m_objUnlinkedRefund.m_dAmount
                            Else
                                ' Any other final status becomes the message, such as Declined,
                                ' Canceled or Expired.
                                m_objDoTransactionResult.m_objPaymentIntent.m_objPaymentDetailds.m_szMessage = m_objDoTransactionResult.m_objTerminalSession.Status
                            End If
                        End If
                    End If
                End If

            End While
        Else
            m_objDoTransactionResult.m_bError = True
            m_objDoTransactionResult.m_szError = "No Session Id"
            m_bTransactionPollRunning = False
            cLog.Log(m_szAppPath, m_eLogType, "In TransactionPoll Error: " & m_objDoTransactionResult.m_szError)
        End If
        ' Releases StartSessionPolling. This must run on every path, or DoTransaction never
        ' returns.
        If Not m_objWaitHandle Is Nothing Then
            Try
                m_objWaitHandle.Set()
            Catch Excep As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' An empty tid asks the service for all terminals and always makes a request; a non-empty tid
    ''' is answered from the cache when it is already known.
    ''' </summary>
    Public Function GetTerminals(ByVal sztid As String) As GetTerminalsResult
        Dim szJSON As String
        Dim objResult As New GetTerminalsResult
        Dim objResp As cWebRequest.cWebRequestResult
        Dim objHeader As cWebRequest.cHeaderInfo


        ' The cache is Shared across all instances and keyed by tid, not by terminal id. Entries
        ' are only added and never refreshed, so a cached status and update time stay as first
        ' fetched.
        If sztid.Length > 0 AndAlso m_arrTerminalsCache.ContainsKey(sztid) Then
            Dim objRec As TerminalRec = m_arrTerminalsCache(sztid)
            ' A cache hit returns a one-element array without logging or any request.
            ReDim objResult.m_arrRecs(0)
            objResult.m_arrRecs(0) = objRec
            Return objResult
        End If

        cLog.Log(m_szAppPath, m_eLogType, "In GetTerminals tid: " & sztid)
        ' Headers are built only once the cache misses, so cached answers need no API key.
        objHeader = MakeRequestHeaders()
        Dim szCode As String = "terminals"
        If sztid.Length > 0 Then
            szCode &= "\" & sztid
        End If
        objResp = m_objWebRequests.DoGETRequest(MakeURL(szCode, ""), objHeader, "application/json", AcceptString)
        If objResp.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objResult.m_bError = True
            objResult.m_szError = DecodeError(objResp.m_szError)
            cLog.Log(m_szAppPath, m_eLogType, "In GetTerminals Error: " & objResp.m_szError)
        Else
            cLog.Log(m_szAppPath, m_eLogType, "GOT ->> & " & objResp.m_szData)
            Dim objView As New cSimpleJSONRead(objResp.m_szData)
            Dim objRec As TerminalRec
            Dim x As Integer
            Dim bDone As Boolean = False
            Dim iIndex As Integer = 0

            ' Reads array elements until one has no id; an empty list leaves m_arrRecs as Nothing.
            While Not bDone
                objRec = New TerminalRec
                ' Each pass reads the next root array element by index, starting from 0.
                objRec.DecodeJSON(objView, iIndex)

                ' The first element without an id ends the loop; it is not added.
                If objRec.m_szid.Length = 0 Then
                    bDone = True
                Else
                    If objResult.m_arrRecs Is Nothing Then
                        x = 0
                    Else
                        x = objResult.m_arrRecs.Length
                    End If
                    ' The array grows by one per record; the third record finds a length of 2 and
                    ' is stored at index 2.
                    ReDim Preserve objResult.m_arrRecs(x)
                    objResult.m_arrRecs(x) = objRec
                End If
                iIndex += 1
            End While
        End If
        cLog.Log(m_szAppPath, m_eLogType, "Out GetTerminals")
        If Not objResult.m_arrRecs Is Nothing Then
            ' Records from every successful lookup are cached, including those from a full list
            ' request, so later single lookups by tid can be answered without a request.
            For Each objCachedRec As TerminalRec In objResult.m_arrRecs
                ' Only the first record seen for each tid is stored, and later duplicates are
                ' ignored.
                If Not m_arrTerminalsCache.ContainsKey(objCachedRec.m_sztid) Then
                    m_arrTerminalsCache.Add(objCachedRec.m_sztid, objCachedRec)
                End If
            Next
        End If
        Return objResult
    End Function

#End Region

End Class
