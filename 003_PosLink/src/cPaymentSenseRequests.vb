' Runs card transactions and reports on remote payment terminals through an HTTP JSON API. Each
' call builds a small JSON body, sends it with the headers from MakeRequestHeaders to a URL from
' MakeURL, and decodes the reply or turns it into a message through DecodeError. DoTransaction,
' DuplicateTransaction and DoReport post a request and keep the returned record in a shared field.
' They then start a polling thread and block the caller on an AutoResetEvent until that thread
' reads a finish notification or gives up. The poll threads GET the record's location repeatedly,
' fold each reply into the record and raise an event for each new notification; signature and
' user-message notifications pause the thread until ConfirmSignature or UserMessageOK releases it.
' CancelTransaction, ConfirmSignature and DuplicateTransaction act on the terminal and request id
' of the last posted transaction, and terminal lookups are cached in a table shared by every
' instance.
Imports EposComms
Imports EposWebComms
Imports EposDatabase
Imports System.Threading

''' <summary>
''' Keeps two cWebRequest objects: foreground calls use one and only the polling threads use the
''' other. Because of this, the shorter timeout that DoTransaction sets while retrying never applies
''' to poll GETs.
''' </summary>
Public Class cPaymentSenseRequests
    Implements IDisposable

    Private m_objThisEcr As EposDatabase.cECRRec
    Private m_szAppPath As String
    Private m_szBaseURL As String
    ''' <summary>
    ''' Request timeout in seconds, given to both web request objects; DoTransaction puts the
    ''' foreground object back to this value after its retry loop.
    ''' </summary>
    Private m_iTimeOut As Integer
    Private m_szLocation As String
    Private m_szVersionString As String
    ''' <summary>
    ''' Combined with a fixed prefix into the Basic Authorization header on every request.
    ''' </summary>
    Private m_szAPIKey As String
    Private m_szCompanyCode As String
    Private m_objWebRequests As cWebRequest = Nothing
    Private m_objPollWebRequests As cWebRequest = Nothing
    ''' <summary>
    ''' Log category passed to every cLog.Log call in this class.
    ''' </summary>
    Private m_eLogType As cLog.eLogType = 93

    Private disposedValue As Boolean = False        ' To detect redundant calls
    ''' <summary>
    ''' Not Nothing while a poll run is in progress; each starter launches a thread only when this
    ''' is Nothing and clears it again after its wait ends.
    ''' </summary>
    Private m_objPollingThread As Threading.Thread = Nothing
    ''' <summary>
    ''' Loop condition of TransactionPoll; cleared by TRANSACTION_FINISHED, by four consecutive poll
    ''' failures, or by Dispose.
    ''' </summary>
    Private m_bTransactionPollRunning As Boolean
    ''' <summary>
    ''' Loop condition of ReportPoll; cleared by REPORT_FINISHED, by four consecutive poll failures,
    ''' or by Dispose.
    ''' </summary>
    Private m_bReportPollRunning As Boolean
    ''' <summary>
    ''' Created just before a poll thread starts and set by that thread when its loop ends, which
    ''' releases the caller blocked in DoTransaction, DuplicateTransaction or DoReport.
    ''' </summary>
    Private m_objWaitHandle As System.Threading.AutoResetEvent
    ''' <summary>
    ''' Exists only while TransactionPoll is paused on a signature or user message; ConfirmSignature
    ''' and UserMessageOK set it to let the thread continue.
    ''' </summary>
    Private m_objUserMessageWaitHandle As System.Threading.AutoResetEvent
    ''' <summary>
    ''' The transaction record being polled, shared by the calling thread and TransactionPoll; its
    ''' TID and request id also address the cancel, signature and duplicate calls.
    ''' </summary>
    Private m_objDoTransactionResult As cDoTransactionResult
    ''' <summary>
    ''' The report record that ReportPoll fills in and DoReport finally returns.
    ''' </summary>
    Private m_objDoReportResult As cDoReportResult
    Private m_szInstallerId As String = ""
    Private m_szSoftwareHouseId As String = ""
    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Clearing both flags makes a running poll loop end after its current pass, and the loop
        ' then sets m_objWaitHandle so a blocked caller returns.
        m_bTransactionPollRunning = False
        m_bReportPollRunning = False
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Turns an error reply into one message by trying sources in a fixed order and keeping the
    ''' first non-empty one. If none match, the raw reply text itself is returned, so an empty
    ''' result comes only from an empty reply.
    ''' </summary>
    Private Function DecodeError(szJSON As String) As String
        Dim objDecoder As cSimpleJSONRead = New cSimpleJSONRead(szJSON)
        Dim szError As String = String.Empty
        Dim szMessage As String = String.Empty
        Dim objFieldRec As cSimpleJSONRead.cFieldRec

        ' First choice is a structured JSON error message.
        objFieldRec = objDecoder.GetValue("errors.message")
        If objFieldRec Is Nothing = False Then szError = objFieldRec.StringValue
        If szError.Length = 0 Then
            ' Next come the first entries of the messages.error and messages.unavailableTerminal
            ' arrays, each used only when the array has at least one item.
            objFieldRec = objDecoder.GetValue("messages.error")
            If objFieldRec Is Nothing = False AndAlso objFieldRec.m_arrArrayVals IsNot Nothing AndAlso objFieldRec.m_arrArrayVals.Count >= 1 Then szError = objFieldRec.m_arrArrayVals(0)
        End If
        If szError.Length = 0 Then
            objFieldRec = objDecoder.GetValue("messages.unavailableTerminal")
            If objFieldRec Is Nothing = False AndAlso objFieldRec.m_arrArrayVals IsNot Nothing AndAlso objFieldRec.m_arrArrayVals.Count >= 1 Then szError = objFieldRec.m_arrArrayVals(0)
        End If
        If szError.Length = 0 Then
            ' Replies that are HTML error pages are read with the XML helper; the
            ' exception-message heading is tried before any plain h1, so its specific text wins.
            Dim szMsg As String = cUtilities.GetXMLValue(szJSON, "h1 class=""break-long-words exception-message""")
            If szMsg.Length > 0 Then
                szError = szMsg
            End If
        End If
        If szError.Length = 0 Then
            Dim szMsg As String = cUtilities.GetXMLValue(szJSON, "h1")
            If szMsg.Length > 0 Then
                szError = szMsg
                ' For example, a page whose only heading reads 503 Service Unavailable is reported
                ' as a likely wrong base URL instead of the bare status line.
                If szError = "503 Service Unavailable" Then
                    szError = "The URL (or hostname) is incorrect, please check the configuration"
                End If
            End If
        End If
        If szError.Length = 0 Then
            ' Last JSON fallbacks are a top-level error field and then usermessage.
            objFieldRec = objDecoder.GetValue("error")
            If objFieldRec Is Nothing = False Then szError = objFieldRec.StringValue
        End If
        If szError.Length = 0 Then
            objFieldRec = objDecoder.GetValue("usermessage")
            If objFieldRec Is Nothing = False Then szError = objFieldRec.StringValue
        End If
        If szError.Length = 0 Then
            ' Nothing recognised, so the caller gets the whole reply body.
            szError = szJSON
        End If
        Return szError
    End Function
    ''' <summary>
    ''' Shared by all instances for the life of the process and keyed by terminal id; GetTerminals
    ''' reads and fills it, and entries are never removed.
    ''' </summary>
    Private Shared m_arrTerminalsCache As New Hashtable

    ''' <summary>
    ''' PUTs {"accepted": true or false} to the signature endpoint of the transaction in
    ''' m_objDoTransactionResult, so a transaction must have been posted first.
    ''' </summary>
    Public Function ConfirmSignature(baccepted As Boolean) As cConfirmSignatureResult
        Dim objOut As New cConfirmSignatureResult
        Dim szJSON As String = String.Empty
        Dim objResult As cWebRequest.cWebRequestResult
        Dim objHeaderInfo As cWebRequest.cHeaderInfo

        szJSON += "{"
        szJSON += cUtilities.AddJSONField("accepted", baccepted, False, False)
        szJSON += "}"

        objHeaderInfo = MakeRequestHeaders()
        ' The path is built from the TID and request id saved by DoTransaction or
        ' DuplicateTransaction.
        objResult = m_objWebRequests.DoPUTRequest(MakeURL("pac/terminals/" + m_objDoTransactionResult.m_szTID + "/transactions/" + m_objDoTransactionResult.m_szRequestID + "/signature", String.Empty), objHeaderInfo, szJSON, "application/json", AcceptString)
        If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objOut.m_bError = True
            objOut.m_szError = DecodeError(objResult.m_szError)
            cLog.Log(m_szAppPath, m_eLogType, "Confirm signature Error: " & objResult.m_szError & " Resp: " & objResult.m_iStatusCode)
        Else
            cLog.Log(m_szAppPath, m_eLogType, "Confirm signature OK: " & objResult.m_szData & " Resp: " & objResult.m_iStatusCode)
        End If
        ' The paused poll thread is released even when the PUT failed, so TransactionPoll carries
        ' on polling instead of staying blocked on the signature step.
        If m_objUserMessageWaitHandle Is Nothing = False Then
            Try
                'Trigger waiting thread
                m_objUserMessageWaitHandle.Set()
            Catch ex As Exception

            End Try
        End If
        Return objOut
    End Function
    ''' <summary>
    ''' Sent as the Accept value on every request and poll in this class.
    ''' </summary>
    Private ReadOnly Property AcceptString As String
        Get
            AcceptString = "application/connect.v2+json"
        End Get
    End Property
    ''' <summary>
    ''' m_arrRecs stays Nothing when no terminal with a tid was decoded.
    ''' </summary>
    Public Class cGetTerminalsResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_arrRecs() As cTerminalRec
    End Class
    ''' <summary>
    ''' Working state of one transaction. TransactionPoll overwrites its fields from every poll
    ''' reply, and the same instance is passed in each event and returned to the caller.
    ''' </summary>
    Public Class cDoTransactionResult
        ''' <summary>
        ''' When True, TransactionPoll raises no OnTransactionResult events for this record;
        ''' DuplicateTransaction sets it.
        ''' </summary>
        Public m_bDisableEvents As Boolean
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_szRequestID As String
        Public m_szLocation As String
        Public m_szTID As String
        Private m_bHasPresentCard As Boolean
        ''' <summary>
        ''' Number of notifications already consumed from the server's list; DecodeJSON uses it to
        ''' queue only entries it has not seen.
        ''' </summary>
        Public m_iReadNotificationNo As Integer
        ' Response data
        Public m_dAmountBase As Double
        Public m_damountCashback As Double
        Public m_damountGratuity As Double
        Public m_damountTotal As Double
        Public m_szapplicationId As String
        Public m_szapplicationLabel As String
        Public m_szauthCode As String
        Private m_szcardSchemeName As String
        Public m_szcardHolderVerificationMethod As String
        Public m_szcurrency As String
        Public m_szdateOfExpiry As String
        Public m_szdateOfStart As String
        Public m_arrnotifications As New ArrayList
        Public m_szpaymentMethod As String
        Public m_szprimaryAccountNumber As String
        Public m_szprimaryAccountNumberSequence As String

        Public m_arrMerchantReceiptLines As cReceiptLine()
        Public m_arrCustomerReceiptLines As cReceiptLine()

        Public m_szTransactionId As String
        Public m_szTransactionNumber As String
        Public m_szTransactionResult As String
        Public m_szTransactionTime As String
        Public m_szTransactionType As String
        Private m_szuserMessage As String = ""

        Public Property UserMessage() As String
            Get
                ' Never returns Nothing, so callers can test Length directly.
                If m_szuserMessage Is Nothing Then Return String.Empty Else Return m_szuserMessage
            End Get
            Set(value As String)
                m_szuserMessage = value
            End Set
        End Property
        Public Property HasPresentCard As Boolean
            Get
                Return m_bHasPresentCard
            End Get
            Set(value As Boolean)
                m_bHasPresentCard = value
            End Set
        End Property

        Public Property CardSchemeName As String
            Get
                ' Trimmed on read, and empty when unset.
                If m_szcardSchemeName Is Nothing = False Then Return m_szcardSchemeName.Trim
                Return String.Empty
            End Get
            Set(value As String)
                m_szcardSchemeName = value
            End Set
        End Property

        ''' <summary>
        ''' Rebuilds this record from one poll reply. Amounts arrive in minor units and are divided
        ''' by 100, so amountTotal 1250 becomes 12.5.
        ''' </summary>
        Public Sub DecodeJSON(objDecoder As cSimpleJSONRead)
            Dim objReceiptLine As cReceiptLine
            Dim x As Integer
            Dim objFieldRec As cSimpleJSONRead.cFieldRec

            ' Cleared on every call, so after a call the list holds only the notifications that
            ' are new in this reply.
            m_arrnotifications.Clear()

            m_dAmountBase = objDecoder.GetDouble("amountBase") / 100
            m_damountCashback = objDecoder.GetDouble("amountCashback") / 100
            m_damountGratuity = objDecoder.GetDouble("amountGratuity") / 100
            m_damountTotal = objDecoder.GetDouble("amountTotal") / 100
            m_szapplicationId = objDecoder.GetString("applicationId")
            m_szapplicationLabel = objDecoder.GetString("applicationLabel")
            m_szauthCode = objDecoder.GetString("authCode")
            m_szLocation = objDecoder.GetString("location")
            ' Set through the property, but the property trims only when read.
            Me.CardSchemeName = objDecoder.GetString("cardSchemeName")
            m_szcardHolderVerificationMethod = objDecoder.GetString("cardHolderVerificationMethod")
            m_szcurrency = objDecoder.GetString("currency")
            m_szdateOfExpiry = objDecoder.GetString("dateOfExpiry")
            m_szdateOfStart = objDecoder.GetString("dateOfStart")
            m_szpaymentMethod = objDecoder.GetString("paymentMethod")
            m_szprimaryAccountNumber = objDecoder.GetString("primaryAccountNumber")
            m_szprimaryAccountNumberSequence = objDecoder.GetString("primaryAccountNumberSequence")

            m_szTransactionId = objDecoder.GetString("TransactionId")
            m_szTransactionNumber = objDecoder.GetString("TransactionNumber")
            m_szTransactionResult = objDecoder.GetString("TransactionResult")
            m_szTransactionTime = objDecoder.GetString("TransactionTime")
            m_szTransactionType = objDecoder.GetString("TransactionType")
            m_szuserMessage = objDecoder.GetString("userMessage")

            'Merchant receipt lines
            objFieldRec = objDecoder.GetValue("receiptLines.merchant")
            ' The loop treats m_iMaxArray as the last index, -1 meaning no elements; a missing or
            ' empty array leaves the receipt lines from an earlier reply in place.
            If objFieldRec Is Nothing = False AndAlso objFieldRec.m_iMaxArray > -1 Then
                m_arrMerchantReceiptLines = Nothing
                For x = 0 To objFieldRec.m_iMaxArray
                    objReceiptLine = New cReceiptLine
                    objReceiptLine.DecodeJSON(objDecoder, "receiptLines.merchant", x)

                    Dim iNum As Integer
                    If m_arrMerchantReceiptLines Is Nothing Then iNum = 0 Else iNum = m_arrMerchantReceiptLines.Length
                    ' The array grows by one slot per line, so it ends with exactly m_iMaxArray +
                    ' 1 entries.
                    ReDim Preserve m_arrMerchantReceiptLines(iNum)
                    m_arrMerchantReceiptLines(iNum) = objReceiptLine
                Next
            End If

            'Customer receipt lines
            objFieldRec = objDecoder.GetValue("receiptLines.customer")
            If objFieldRec Is Nothing = False AndAlso objFieldRec.m_iMaxArray > -1 Then
                ' Same rebuild rule as the merchant lines.
                m_arrCustomerReceiptLines = Nothing
                For x = 0 To objFieldRec.m_iMaxArray
                    objReceiptLine = New cReceiptLine
                    objReceiptLine.DecodeJSON(objDecoder, "receiptLines.customer", x)

                    Dim iNum As Integer
                    If m_arrCustomerReceiptLines Is Nothing Then iNum = 0 Else iNum = m_arrCustomerReceiptLines.Length
                    ReDim Preserve m_arrCustomerReceiptLines(iNum)
                    m_arrCustomerReceiptLines(iNum) = objReceiptLine
                Next
            End If

            'Get the notifications
            objFieldRec = objDecoder.GetValue("notifications")
            If objFieldRec Is Nothing = False AndAlso objFieldRec.m_arrArrayVals IsNot Nothing Then
                Dim arrTemp As ArrayList = New ArrayList
                ' The server list is read whole each time; len is how many entries it has beyond
                ' those already counted.
                Dim len As Integer = objFieldRec.m_arrArrayVals.Count - m_iReadNotificationNo
                If len > 0 Then
                    ' lets grab all the notifications not yet processed from the array
                    For Each item As String In objFieldRec.m_arrArrayVals
                        ' Takes the first len entries of the array. Example: with 2 already read
                        ' and 5 in the array, entries 0, 1 and 2 are taken.
                        If arrTemp.Count >= len Then
                            ' Don't look any further
                            Exit For
                        Else
                            ' lets add this to the array temp
                            arrTemp.Add(item)
                        End If
                    Next

                    ' now add these to the list
                    If arrTemp.Count > 0 Then
                        ' The taken entries are queued in reverse, so the example queues entries
                        ' 2, 1, 0 in that order.
                        For x = arrTemp.Count - 1 To 0 Step -1
                            m_arrnotifications.Add(arrTemp(x))
                        Next
                    End If
                End If
                ' The read count follows the current array size even when no entries were taken,
                ' so a shorter list resets it downward.
                m_iReadNotificationNo = objFieldRec.m_arrArrayVals.Count
            End If

            For Each szValue As String In objDecoder.UnReadFieldNames(String.Empty)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' One terminal from a terminals listing or a single-terminal reply.
    ''' </summary>
    Public Class cTerminalRec
        Public m_sztid As String
        Public m_szStatus As String
        Public m_szCurrency As String
        Public m_szLocation As String

        ''' <summary>
        ''' With x of 0 or more, reads the fields of element x of the array named szObjectID; with
        ''' -1, reads them from the top level of the reply.
        ''' </summary>
        Public Sub DecodeJSON(objDecoder As cSimpleJSONRead, szObjectID As String, x As Integer)
            If x > -1 Then
                m_sztid = objDecoder.GetString(szObjectID, x, "tid")
                m_szCurrency = objDecoder.GetString(szObjectID, x, "currency")
                m_szStatus = objDecoder.GetString(szObjectID, x, "status")
                m_szLocation = objDecoder.GetString(szObjectID, x, "location")
            Else
                m_sztid = objDecoder.GetString("tid")
                m_szCurrency = objDecoder.GetString("currency")
                m_szStatus = objDecoder.GetString("status")
                m_szLocation = objDecoder.GetString("location")
            End If
        End Sub

    End Class
    Public Class cConfirmSignatureResult
        Public m_bError As Boolean
        Public m_szError As String
    End Class
    ''' <summary>
    ''' m_szError starts empty and is filled only when the DELETE fails.
    ''' </summary>
    Public Class cCancelTransactionResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class
    ''' <summary>
    ''' Working state of one report run, filled by ReportPoll in the same way cDoTransactionResult
    ''' is filled by TransactionPoll.
    ''' </summary>
    Public Class cDoReportResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_szRequestID As String
        Public m_szLocation As String
        Public m_szTID As String
        Public m_arrnotifications As New ArrayList
        Public m_arrReportLines As cReceiptLine()
        ''' <summary>
        ''' Count of report notifications already consumed, used exactly as in cDoTransactionResult.
        ''' </summary>
        Private m_iReadNotificationNo As Integer

        Public m_szreportResult As String
        Public m_szReportType As String = String.Empty

        ''' <summary>
        ''' szPrefix is put in front of every field name, which lets the same fields be read from
        ''' inside an enclosing object; ReportPoll passes an empty prefix.
        ''' </summary>
        Public Sub DecodeJSON(szPrefix As String, objDecoder As cSimpleJSONRead)
            Dim objReceiptLine As cReceiptLine
            Dim x As Integer
            Dim objFieldRec As cSimpleJSONRead.cFieldRec

            m_arrnotifications.Clear()

            m_szreportResult = objDecoder.GetString(szPrefix + "reportResult")
            m_szReportType = objDecoder.GetString(szPrefix + "reportType")

            'Report receipt lines
            objFieldRec = objDecoder.GetValue(szPrefix + "reportLines")
            ' An empty or missing reportLines array keeps the lines from an earlier reply.
            If objFieldRec Is Nothing = False AndAlso objFieldRec.m_iMaxArray > -1 Then
                m_arrReportLines = Nothing
                For x = 0 To objFieldRec.m_iMaxArray
                    objReceiptLine = New cReceiptLine
                    objReceiptLine.DecodeJSON(objDecoder, szPrefix + "reportLines", x)

                    Dim iNum As Integer
                    If m_arrReportLines Is Nothing Then iNum = 0 Else iNum = m_arrReportLines.Length
                    ReDim Preserve m_arrReportLines(iNum)
                    m_arrReportLines(iNum) = objReceiptLine
                Next
            End If

            'Get the notifications
            objFieldRec = objDecoder.GetValue(szPrefix + "notifications")
            If objFieldRec Is Nothing = False AndAlso objFieldRec.m_arrArrayVals IsNot Nothing Then
                Dim arrTemp As ArrayList = New ArrayList
                ' Same new-entry selection as the transaction record: the first count minus
                ' already-read entries, queued in reverse order.
                Dim len As Integer = objFieldRec.m_arrArrayVals.Count - m_iReadNotificationNo
                If len > 0 Then
                    ' lets grab all the notifications not yet processed from the array
                    For Each item As String In objFieldRec.m_arrArrayVals
                        If arrTemp.Count >= len Then
                            ' Don't look any further
                            Exit For
                        Else
                            ' lets add this to the array temp
                            arrTemp.Add(item)
                        End If
                    Next

                    ' now add these to the list
                    If arrTemp.Count > 0 Then
                        For x = arrTemp.Count - 1 To 0 Step -1
                            m_arrnotifications.Add(arrTemp(x))
                        Next
                    End If
                End If
                m_iReadNotificationNo = objFieldRec.m_arrArrayVals.Count
            End If
        End Sub
    End Class
    ''' <summary>
    ''' One printable receipt or report line with its text and formatting flags.
    ''' </summary>
    Public Class cReceiptLine
        Public m_arrFormat As ArrayList
        Public m_szType As String
        Public m_szValue As String
        Public m_bBold As Boolean
        Public m_bdblWidth As Boolean
        Public m_bdbldblHeight As Boolean

        ''' <summary>
        ''' Reads element x of the array named szObjectID; with x of -1 nothing is read and all
        ''' fields keep their defaults.
        ''' </summary>
        Public Sub DecodeJSON(objDecoder As cSimpleJSONRead, szObjectID As String, x As Integer)
            If x > -1 Then
                m_arrFormat = objDecoder.GetArray(szObjectID, x, "format")
                m_szType = objDecoder.GetString(szObjectID, x, "type")
                m_szValue = objDecoder.GetString(szObjectID, x, "value")
                ' Each recognised format tag switches on its flag, other tags are ignored, and a
                ' line with no format array stays plain.
                If m_arrFormat IsNot Nothing AndAlso m_arrFormat.Count > 0 Then
                    For Each szValue As String In m_arrFormat
                        Select Case szValue
                            Case "BOLD" : m_bBold = True
                            Case "DOUBLE_WIDTH" : m_bdblWidth = True
                            Case "DOUBLE_HEIGHT" : m_bdbldblHeight = True

                        End Select
                    Next
                End If
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Carries the live transaction record rather than a copy, so its fields keep changing as
    ''' polling goes on, plus the notification that triggered the event.
    ''' </summary>
    Public Class TransEventArgs
        Inherits EventArgs
        Public m_objTransRes As cDoTransactionResult
        Public m_szNotification As String
        Public Sub New(ByVal objRes As cDoTransactionResult, ByVal szNotification As String)
            MyBase.New()
            m_objTransRes = objRes
            m_szNotification = szNotification
        End Sub
    End Class
    ''' <summary>
    ''' Carries the live report record; each event gets the whole record, not only the new
    ''' notification.
    ''' </summary>
    Public Class ReportEventArgs
        Inherits EventArgs
        Public m_objTransRes As cDoReportResult
        Public Sub New(ByVal objRes As cDoReportResult)
            MyBase.New()
            m_objTransRes = objRes
        End Sub
    End Class
    ''' <summary>
    ''' Title and text for status, user-message and signature prompts.
    ''' </summary>
    Public Class StatusEventArgs
        Inherits EventArgs
        Public m_szMessage As String = String.Empty
        Public m_szTitle As String = String.Empty
        Public Sub New(ByVal szTitle As String, ByVal szMessage As String)
            MyBase.New()
            m_szTitle = szTitle
            m_szMessage = szMessage
        End Sub
    End Class

    ''' <summary>
    ''' UnKnown is an alias of eNONE; both map to an empty transactionType in SaleTypeString.
    ''' </summary>
    Public Enum eTransType As Integer
        eNONE = 0
        eSale = 1
        ePreAuth = 2
        eCompletion = 3
        eAccountVerification = 4
        eRefund = 5
        UnKnown = eNONE
    End Enum
    ''' <summary>
    ''' Sends DELETE for the transaction in m_objDoTransactionResult. It leaves the poll flags
    ''' unchanged, so the poll thread ends only when a later reply carries TRANSACTION_FINISHED or
    ''' polling fails.
    ''' </summary>
    Public Function CancelTransaction() As cCancelTransactionResult
        Dim objResult As cWebRequest.cWebRequestResult
        Dim objHeaderInfo As cWebRequest.cHeaderInfo
        Dim objOut As New cCancelTransactionResult

        objHeaderInfo = MakeRequestHeaders()
        objResult = m_objWebRequests.DoDELETERequest(MakeURL("pac/terminals/" + m_objDoTransactionResult.m_szTID + "/transactions/" + m_objDoTransactionResult.m_szRequestID, String.Empty), objHeaderInfo, "application/json", AcceptString)
        If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objOut.m_bError = True
            objOut.m_szError = DecodeError(objResult.m_szError)
            cLog.Log(m_szAppPath, m_eLogType, "CancelTransaction Error: " & objResult.m_szError & " Resp: " & objResult.m_iStatusCode)
        Else
            cLog.Log(m_szAppPath, m_eLogType, "CancelTransaction OK: " & objResult.m_szData & " Resp: " & objResult.m_iStatusCode)
        End If
        Return objOut
    End Function

    ''' <summary>
    ''' POSTs {"reportType": szType} to the terminal's reports endpoint and keeps the returned
    ''' requestId and location for ReportPoll.
    ''' </summary>
    Public Function DoReport(szTID As String, szType As String) As cDoReportResult
        Dim objOut As New cDoReportResult
        Dim szJSON As String = String.Empty
        Dim objResult As cWebRequest.cWebRequestResult
        Dim objHeaderInfo As cWebRequest.cHeaderInfo

        szJSON += "{"
        szJSON += cUtilities.AddJSONField("reportType", szType, True, False)
        szJSON += "}"

        objHeaderInfo = MakeRequestHeaders()
        objResult = m_objWebRequests.DoPostRequest(MakeURL("pac/terminals/" + szTID + "/reports", String.Empty), objHeaderInfo, szJSON, "application/json", AcceptString)
        If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objOut.m_bError = True
            objOut.m_szError = DecodeError(objResult.m_szError)
            cLog.Log(m_szAppPath, m_eLogType, "In DoReport Error: " & objResult.m_szError)
        Else
            Dim objJSON As New cSimpleJSONRead(objResult.m_szData)
            objOut.m_szRequestID = objJSON.GetString("requestId")
            objOut.m_szLocation = objJSON.GetString("location")
            objOut.m_szTID = szTID
            'save results for retry use
            m_objDoReportResult = objOut

            ' Only one poll thread may run per instance; if one is already running, the call
            ' returns at once with just the request details.
            If m_objPollingThread Is Nothing Then
                m_objWaitHandle = New Threading.AutoResetEvent(False)
                m_bReportPollRunning = True
                m_objPollingThread = New Threading.Thread(AddressOf ReportPoll)
                m_objPollingThread.Start()
                Try
                    ' Blocks the calling thread until ReportPoll sets the handle as its loop ends.
                    m_objWaitHandle.WaitOne()
                Catch ex As Exception
                    objOut.m_bError = True
                    objOut.m_szError = "WaitOne Error: " + ex.Message
                End Try
                If Not m_objWaitHandle Is Nothing Then
                    Try
                        m_objWaitHandle.Close()
                    Catch ex As Exception
                        objOut.m_bError = True
                        objOut.m_szError = "CloseHandle Error: " + ex.Message
                    End Try
                End If
                If Not m_objPollingThread Is Nothing Then
                    m_objPollingThread = Nothing
                End If
                If Not m_objWaitHandle Is Nothing Then
                    m_objWaitHandle = Nothing
                End If
                ' Returns the record ReportPoll completed, holding the report lines, result and
                ' any error.
                objOut = m_objDoReportResult
            End If
        End If
        Return objOut
    End Function
    ''' <summary>
    ''' Asks the last transaction's terminal for a DUPLICATE transaction and polls it to the end
    ''' without raising transaction events; the caller gets the outcome only as the return value.
    ''' </summary>
    Public Function DuplicateTransaction() As cDoTransactionResult
        Dim objOut As New cDoTransactionResult
        Dim szJSON As String = String.Empty
        Dim objResult As cWebRequest.cWebRequestResult
        Dim objHeaderInfo As cWebRequest.cHeaderInfo

        szJSON += "{"
        szJSON += cUtilities.AddJSONField("transactionType", "DUPLICATE", True, False)
        szJSON += "}"

        objHeaderInfo = MakeRequestHeaders()
        objResult = m_objWebRequests.DoPostRequest(MakeURL("pac/terminals/" + m_objDoTransactionResult.m_szTID + "/transactions ", String.Empty), objHeaderInfo, szJSON, "application/json", AcceptString)
        If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objOut.m_bError = True
            objOut.m_szError = DecodeError(objResult.m_szError)
            cLog.Log(m_szAppPath, m_eLogType, "In DuplicateTransaction Error: " & objResult.m_szError)
        Else
            Dim objJSON As New cSimpleJSONRead(objResult.m_szData)
            objOut.m_szRequestID = objJSON.GetString("requestId")
            objOut.m_szLocation = objJSON.GetString("location")
            objOut.m_szTID = m_objDoTransactionResult.m_szTID
            'save results for retry use
            m_objDoTransactionResult = objOut
            ' Don't dispatch any results to callback
            m_objDoTransactionResult.m_bDisableEvents = True

            If Me.m_objPollingThread Is Nothing Then
                m_objWaitHandle = New Threading.AutoResetEvent(False)
                m_bTransactionPollRunning = True
                m_objPollingThread = New Threading.Thread(AddressOf TransactionPoll)
                m_objPollingThread.Start()
                Try
                    m_objWaitHandle.WaitOne()
                Catch ex As Exception
                    objOut.m_bError = True
                    objOut.m_szError = "WaitOne Error: " + ex.Message
                End Try
                If Not m_objWaitHandle Is Nothing Then
                    Try
                        m_objWaitHandle.Close()
                    Catch ex As Exception
                        objOut.m_bError = True
                        objOut.m_szError = "CloseHandle Error: " + ex.Message
                    End Try
                End If
                If Not m_objPollingThread Is Nothing Then
                    m_objPollingThread = Nothing
                End If
                If Not m_objWaitHandle Is Nothing Then
                    m_objWaitHandle = Nothing
                End If
                objOut = m_objDoTransactionResult
            End If
        End If
        Return objOut
    End Function

    ''' <summary>
    ''' Maps the enum to the API's transactionType text; eNONE and any unlisted value give an empty
    ''' string.
    ''' </summary>
    Private Function SaleTypeString(ByVal eType As eTransType) As String
        Select Case eType
            Case eTransType.eSale
                SaleTypeString = "SALE"
            Case eTransType.ePreAuth
                SaleTypeString = "PRE_AUTH"
            Case eTransType.eCompletion
                SaleTypeString = "COMPLETION"
            Case eTransType.eAccountVerification
                SaleTypeString = "ACCOUNT_VERIFICATION"
            Case eTransType.eRefund
                SaleTypeString = "REFUND"
            Case Else
                SaleTypeString = ""
        End Select
    End Function

    ''' <summary>
    ''' Posts a transaction and blocks until TransactionPoll reaches TRANSACTION_FINISHED or gives
    ''' up, then returns the completed record. Amounts are sent in minor units: a refund of 12.5
    ''' becomes -1250.
    ''' </summary>
    Public Function DoTransaction(szTID As String, dValue As Double, damountCashback As Double, eType As eTransType, szCurrency As String, bcardholderNotPresent As Boolean, Optional szAuthCode As String = "", Optional damountPreAuthorisedTotal As Double = 0) As cDoTransactionResult
        Dim objOut As New cDoTransactionResult
        Dim szJSON As String = String.Empty
        Dim objResult As cWebRequest.cWebRequestResult
        Dim objHeaderInfo As cWebRequest.cHeaderInfo
        Dim iMaxRetries As Integer
        Dim iTimeOut As Integer
        Dim iRetryCount As Integer
        Dim szURL As String

        ' Refunds are sent as negative amounts
        If eType = eTransType.eRefund Then dValue = dValue * -1

        ' In every body the third AddJSONField argument is True for string values and False for
        ' numbers and booleans, and the fourth is False only on the last field written.
        szJSON += "{"
        Select Case eType
            ' A completion carries the auth code and the pre-authorised total from the earlier
            ' pre-auth.
            Case eTransType.eCompletion
                szJSON += cUtilities.AddJSONField("transactionType", SaleTypeString(eType), True, True)
                szJSON += cUtilities.AddJSONField("amount", dValue * 100, False, True)
                szJSON += cUtilities.AddJSONField("currency", szCurrency, True, True)
                szJSON += cUtilities.AddJSONField("authCode", szAuthCode, True, True)
                szJSON += cUtilities.AddJSONField("amountPreAuthorisedTotal", damountPreAuthorisedTotal * 100, False, False)
            ' Account verification sends only the transaction type, with no amount or currency.
            Case eTransType.eAccountVerification
                szJSON += cUtilities.AddJSONField("transactionType", SaleTypeString(eType), True, False)
            ' Sale, pre-auth, refund and eNONE share this body; cashback is left out when it is
            ' zero and cardholderNotPresent is added only when True.
            Case Else
                szJSON += cUtilities.AddJSONField("transactionType", SaleTypeString(eType), True, True)
                szJSON += cUtilities.AddJSONField("amount", dValue * 100, False, True)
                If damountCashback <> 0 Then
                    szJSON += cUtilities.AddJSONField("amountCashback", damountCashback * 100, False, True)
                End If
                If bcardholderNotPresent Then
                    szJSON += cUtilities.AddJSONField("currency", szCurrency, True, True)
                    szJSON += cUtilities.AddJSONField("cardholderNotPresent", bcardholderNotPresent, False, False)
                Else
                    szJSON += cUtilities.AddJSONField("currency", szCurrency, True, False)
                End If
        End Select
        szJSON += "}"

        cLog.Log(m_szAppPath, m_eLogType, "In DoTransaction TimeOut:" & m_iTimeOut & " JSON: " & szJSON)

        objHeaderInfo = MakeRequestHeaders()
        objResult = Nothing
        iMaxRetries = 3
        iTimeOut = m_iTimeOut
        iRetryCount = 0
        szURL = MakeURL("pac/terminals/" + szTID + "/transactions", String.Empty)
        ' Up to three POSTs are made. Only a dropped connection causes a retry, with a 10 second
        ' timeout from then on; success or any other error ends the loop at once.
        For iAttempt As Integer = 1 To iMaxRetries
            cLog.Log(m_szAppPath, m_eLogType, "Making POST Request to API: " & szURL & " Timeout: " & iTimeOut & " Data: " & szJSON)
            m_objWebRequests.TimeOutSeconds = iTimeOut
            objResult = m_objWebRequests.DoPostRequest(szURL, objHeaderInfo, szJSON, "application/json", AcceptString)
            If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                If objResult.m_bServerBreakConnection Then
                    ' Server dropped the connection so try again with a shorter timeout
                    RaiseEvent OnUpdateStatus(Me, New StatusEventArgs("Paymentsense Cloud", "Retrying Attempt " & iAttempt & " of " & iMaxRetries))
                    cLog.Log(m_szAppPath, m_eLogType, "Got ERROR Response From POST API Retrying: Status: " & objResult.m_iStatusCode & " " & objResult.m_szError)
                    iTimeOut = 10
                    iRetryCount = iRetryCount + 1
                    Continue For
                End If
                cLog.Log(m_szAppPath, m_eLogType, "Got ERROR Response From POST API: Status: " & objResult.m_iStatusCode & " " & objResult.m_szError)
                Exit For
            End If
            cLog.Log(m_szAppPath, m_eLogType, "Got OK Response From POST API: " & objResult.m_szData)
            Exit For
        Next
        ' Restores the configured timeout so later foreground calls do not keep the 10 second
        ' retry value.
        m_objWebRequests.TimeOutSeconds = m_iTimeOut

        If objResult Is Nothing = False Then
            ' After three dropped connections the last result is still an error, so it is reported
            ' here through DecodeError.
            If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                objOut.m_bError = True
                objOut.m_szError = DecodeError(objResult.m_szError)
                cLog.Log(m_szAppPath, m_eLogType, "In DoTransaction Error: " & objResult.m_szError)
            Else
                Dim objJSON As cSimpleJSONRead
                ' Replaces the retry message on screen once a retried POST has succeeded.
                If iRetryCount > 0 Then
                    RaiseEvent OnUpdateStatus(Me, New StatusEventArgs("Paymentsense Cloud", "Processing"))
                End If
                objJSON = New cSimpleJSONRead(objResult.m_szData)
                objOut.m_szRequestID = objJSON.GetString("requestId")
                objOut.m_szLocation = objJSON.GetString("location")
                objOut.m_szTID = szTID
                'save results for retry use
                m_objDoTransactionResult = objOut

                ' Only one poll thread may run per instance; if one is already running, the record
                ' is returned without waiting for the outcome.
                If m_objPollingThread Is Nothing Then
                    m_objWaitHandle = New Threading.AutoResetEvent(False)
                    m_bTransactionPollRunning = True
                    m_objPollingThread = New Threading.Thread(AddressOf TransactionPoll)
                    m_objPollingThread.Start()
                    Try
                        ' Blocks the calling thread until TransactionPoll sets the handle as its
                        ' loop ends.
                        m_objWaitHandle.WaitOne()
                    Catch ex As Exception
                        objOut.m_bError = True
                        objOut.m_szError = "WaitOne Error: " + ex.Message
                    End Try
                    If Not m_objWaitHandle Is Nothing Then
                        Try
                            m_objWaitHandle.Close()
                        Catch ex As Exception
                            objOut.m_bError = True
                            objOut.m_szError = "CloseHandle Error: " + ex.Message
                        End Try
                    End If
                    If Not m_objPollingThread Is Nothing Then
                        m_objPollingThread = Nothing
                    End If
                    If Not m_objWaitHandle Is Nothing Then
                        m_objWaitHandle = Nothing
                    End If
                    ' The record that TransactionPoll filled in, holding the final result,
                    ' receipts and any poll error.
                    objOut = m_objDoTransactionResult
                End If
            End If
        Else
            objOut.m_bError = True
            objOut.m_szError = "No Response"
        End If
        Return objOut
    End Function

    ''' <summary>
    ''' OnTransactionResult, OnReportResult, OnUserMessage and OnSignature are raised on the polling
    ''' thread; OnUpdateStatus is raised on the thread that called DoTransaction.
    ''' </summary>
    Public Event OnTransactionResult(ByVal sender As Object, ByVal e As TransEventArgs)
    Public Event OnReportResult(ByVal sender As Object, ByVal e As ReportEventArgs)
    Public Event OnUpdateStatus(ByVal sender As Object, ByVal e As StatusEventArgs)
    Public Event OnUserMessage(ByVal sender As Object, ByVal e As StatusEventArgs)
    Public Event OnSignature(ByVal sender As Object, ByVal e As StatusEventArgs)

    ''' <summary>
    ''' Polls the report location until REPORT_FINISHED arrives or four GETs in a row fail, then
    ''' releases the thread waiting in DoReport.
    ''' </summary>
    Private Sub ReportPoll()
        Dim objHeaderInfo As cWebRequest.cHeaderInfo
        Dim objResult As cWebRequest.cWebRequestResult
        Dim iRetries As Integer = 0
        Dim iSleep As Integer = 0

        objHeaderInfo = MakeRequestHeaders()
        While m_bReportPollRunning
            ' The location comes from the POST reply and is used as the full URL, not passed
            ' through MakeURL.
            objResult = m_objPollWebRequests.DoGETRequest(m_objDoReportResult.m_szLocation, objHeaderInfo, "application/json", AcceptString)
            If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                'Poll error
                iRetries = iRetries + 1
                ' The fourth consecutive failure marks the report TIMED_OUT; any successful reply
                ' resets the count to zero.
                If iRetries > 3 Then
                    m_objDoReportResult.m_szreportResult = "TIMED_OUT"
                    m_objDoReportResult.m_bError = True
                    m_objDoReportResult.m_szError = DecodeError(objResult.m_szError)
                    m_bReportPollRunning = False
                    cLog.Log(m_szAppPath, m_eLogType, "In ReportPoll Error: " & objResult.m_szError)
                End If
            Else
                iRetries = 0
                Dim objJSON As New cSimpleJSONRead(objResult.m_szData)
                m_objDoReportResult.DecodeJSON(String.Empty, objJSON)

                For Each szNotify As String In m_objDoReportResult.m_arrnotifications
                    ' Once REPORT_FINISHED stops the loop, the remaining notifications from the
                    ' same reply raise no more events.
                    If m_bReportPollRunning = True Then
                        If szNotify.Length > 0 Then
                            iSleep = 0
                            ' One event per new non-empty notification, each carrying the whole
                            ' report record.
                            RaiseEvent OnReportResult(Me, New ReportEventArgs(m_objDoReportResult))
                            If szNotify = "REPORT_FINISHED" Then
                                ' Finished then report result out
                                m_bReportPollRunning = False
                            Else
                                Threading.Thread.Sleep(iSleep)
                            End If
                        Else
                            iSleep = 500
                        End If
                    End If
                Next
            End If
        End While
        ' Setting the handle is what lets DoReport return; it is done on every exit path of the
        ' loop.
        If m_objWaitHandle Is Nothing = False Then
            Try
                m_objWaitHandle.Set()
            Catch ex As Exception

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Lets the host acknowledge a message raised by OnUserMessage or OnSignature, which resumes a
    ''' paused TransactionPoll; it does nothing when no prompt is pending.
    ''' </summary>
    Public Sub UserMessageOK()
        If m_objUserMessageWaitHandle Is Nothing = False Then
            Try
                'Trigger waiting thread
                m_objUserMessageWaitHandle.Set()
            Catch ex As Exception

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Polls the transaction location about every 700 ms, handles each new notification in turn,
    ''' and releases the thread waiting in DoTransaction or DuplicateTransaction when the loop ends.
    ''' </summary>
    Private Sub TransactionPoll()
        Dim objHeaderInfo As cWebRequest.cHeaderInfo
        Dim objResult As cWebRequest.cWebRequestResult
        Dim iRetries As Integer = 0

        objHeaderInfo = MakeRequestHeaders()
        While m_bTransactionPollRunning
            objResult = m_objPollWebRequests.DoGETRequest(m_objDoTransactionResult.m_szLocation, objHeaderInfo, "application/json", AcceptString)
            If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                'Poll error
                iRetries = iRetries + 1
                ' The fourth consecutive failed GET marks the transaction TIMED_OUT with the
                ' decoded error and stops polling; earlier failures wait 700 ms and try again.
                If iRetries > 3 Then
                    m_objDoTransactionResult.m_szTransactionResult = "TIMED_OUT"
                    m_objDoTransactionResult.m_bError = True
                    m_objDoTransactionResult.m_szError = DecodeError(objResult.m_szError)
                    m_bTransactionPollRunning = False
                    cLog.Log(m_szAppPath, m_eLogType, "In TransactionPoll Error: " & objResult.m_szError)
                Else
                    ' Wait the normal poll interval before retrying
                    Threading.Thread.Sleep(700)
                End If
            Else
                iRetries = 0
                cLog.Log(m_szAppPath, m_eLogType, "In Transaction Poll Data: " & objResult.m_szData)
                Dim objJSON As New cSimpleJSONRead(objResult.m_szData)
                ' Overwrites amounts, receipts and result from this reply and leaves only its new
                ' notifications in the list.
                m_objDoTransactionResult.DecodeJSON(objJSON)

                For Each szNotify As String In m_objDoTransactionResult.m_arrnotifications
                    If m_bTransactionPollRunning = True Then
                        If szNotify.Length > 0 Then
                            ' Recorded on the transaction record, so the host can tell from it
                            ' whether the card prompt was ever reached.
                            If szNotify = "PRESENT_CARD" Then
                                cLog.Log(m_szAppPath, m_eLogType, "In Message " & szNotify)
                                m_objDoTransactionResult.HasPresentCard = True
                            End If
                            If szNotify = "SIGNATURE_VERIFICATION" Then
                                cLog.Log(m_szAppPath, m_eLogType, "In Message " & szNotify)
                                ' Create a waiting object
                                m_objUserMessageWaitHandle = New Threading.AutoResetEvent(False)
                                RaiseEvent OnSignature(Me, New StatusEventArgs("Message", ""))

                                ' Wait for userinput to be OK
                                Try
                                    ' The poll thread stops here, with no timeout, until
                                    ' ConfirmSignature or UserMessageOK sets the handle.
                                    m_objUserMessageWaitHandle.WaitOne()
                                Catch ex As Exception

                                End Try
                                Try
                                    ' Close it and remove it
                                    m_objUserMessageWaitHandle.Close()
                                Catch ex As Exception

                                End Try
                                ' Cleared so that a later ConfirmSignature or UserMessageOK call
                                ' with no prompt pending does nothing.
                                m_objUserMessageWaitHandle = Nothing
                            End If

                            If szNotify = "TRANSACTION_FINISHED" Then
                                ' Stops the loop, but this notification is still fully handled:
                                ' the user message is shown and acknowledged before the final
                                ' event is raised.
                                m_bTransactionPollRunning = False
                                cLog.Log(m_szAppPath, m_eLogType, "In Transaction TRANSACTION_FINISHED")
                                ' The poll thread waits for UserMessageOK only when the final
                                ' reply carries a user message.
                                If m_objDoTransactionResult.UserMessage.Length > 0 Then
                                    ' Create a waiting object
                                    m_objUserMessageWaitHandle = New Threading.AutoResetEvent(False)
                                    RaiseEvent OnUserMessage(Me, New StatusEventArgs("Message", m_objDoTransactionResult.UserMessage))

                                    ' Wait for userinput to be OK
                                    Try
                                        m_objUserMessageWaitHandle.WaitOne()
                                    Catch ex As Exception

                                    End Try
                                    Try
                                        ' Close it and remove it
                                        m_objUserMessageWaitHandle.Close()
                                    Catch ex As Exception

                                    End Try
                                    m_objUserMessageWaitHandle = Nothing

                                End If

                            End If

                            If m_objDoTransactionResult.m_bDisableEvents = False Then
                                ' The handler gets the notification name and the live record; for
                                ' TRANSACTION_FINISHED this comes after any user message has been
                                ' acknowledged.
                                RaiseEvent OnTransactionResult(Me, New TransEventArgs(m_objDoTransactionResult, szNotify))
                            End If
                        End If
                    End If
                Next
                'Small sleep to allow responsiveness
                Threading.Thread.Sleep(700)
            End If
        End While
        ' Setting the handle is what lets the waiting caller return; it is done however the loop
        ' ended.
        If m_objWaitHandle Is Nothing = False Then
            Try
                m_objWaitHandle.Set()
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Lists all terminals when sztid is empty, otherwise fetches the one with that id. A non-empty
    ''' id already in the shared cache is answered from the cache as a one-entry array, with no
    ''' request sent.
    ''' </summary>
    Public Function GetTerminals(sztid As String) As cGetTerminalsResult
        Dim objOut As New cGetTerminalsResult
        Dim objResult As cWebRequest.cWebRequestResult
        Dim objHeaderInfo As cWebRequest.cHeaderInfo

        ' Has the terminal been cached already? If so no need to resend
        If sztid.Length > 0 AndAlso m_arrTerminalsCache.ContainsKey(sztid) Then
            Dim objTrans As cTerminalRec = CType(m_arrTerminalsCache.Item(sztid), cTerminalRec)
            ReDim objOut.m_arrRecs(0)
            objOut.m_arrRecs(0) = objTrans
            Return objOut
        End If

        cLog.Log(m_szAppPath, m_eLogType, "In GetTerminals tid: " & sztid)

        objHeaderInfo = MakeRequestHeaders()
        ' The id is added as a path segment, giving pac/terminals/T1 for id T1, or just
        ' pac/terminals for an empty id.
        objResult = m_objWebRequests.DoGETRequest(MakeURL("pac/terminals", sztid), objHeaderInfo, "application/json", AcceptString)
        If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objOut.m_bError = True
            objOut.m_szError = DecodeError(objResult.m_szError)
            cLog.Log(m_szAppPath, m_eLogType, "In GetTerminals Error: " & objResult.m_szError)
        Else
            Dim objJSON As New cSimpleJSONRead(objResult.m_szData)
            Dim szFieldName As String = "terminals"

            ' Read the terminals array
            Dim objFieldRec As cSimpleJSONRead.cFieldRec = objJSON.GetValue(szFieldName)
            ' A listing reply has a terminals array; without one, the reply is read as a single
            ' terminal object.
            If objFieldRec Is Nothing = False Then
                Dim x As Integer
                If objFieldRec.m_iMaxArray > -1 Then
                    For x = 0 To objFieldRec.m_iMaxArray
                        Dim objTrans As cTerminalRec = New cTerminalRec
                        objTrans.DecodeJSON(objJSON, szFieldName, x)

                        ' Ignore invalid terminals - these could have passed 
                        ' the tid field entered
                        If objTrans.m_sztid Is Nothing = False AndAlso objTrans.m_sztid.Length > 0 Then
                            ' only valid terminals
                            Dim iNum As Integer
                            If objOut.m_arrRecs Is Nothing Then iNum = 0 Else iNum = objOut.m_arrRecs.Length
                            ReDim Preserve objOut.m_arrRecs(iNum)
                            objOut.m_arrRecs(iNum) = objTrans
                        End If
                    Next
                End If
            Else
                Dim objTrans As cTerminalRec = New cTerminalRec
                objTrans.DecodeJSON(objJSON, String.Empty, -1)

                ' Ignore invalid terminals - these could have passed 
                ' the tid field entered
                If objTrans.m_sztid.Length > 0 Then

                    Dim iNum As Integer
                    ReDim Preserve objOut.m_arrRecs(0)
                    objOut.m_arrRecs(iNum) = objTrans
                End If
            End If

        End If
        cLog.Log(m_szAppPath, m_eLogType, "Out GetTerminals")

        ' Every returned terminal is cached by tid; the first record stored for an id is kept, so
        ' later listings do not refresh its cached status or location.
        If objOut.m_arrRecs Is Nothing = False Then
            ' Lets cache terminals so we can use them again
            For Each objTrans As cTerminalRec In objOut.m_arrRecs
                If m_arrTerminalsCache.ContainsKey(objTrans.m_sztid) = False Then m_arrTerminalsCache.Add(objTrans.m_sztid, objTrans)
            Next
        End If

        Return objOut
    End Function

    ''' <summary>
    ''' Trimmed value, or empty when unset; it is sent in every request header and used as the
    ''' installer id fallback.
    ''' </summary>
    Private ReadOnly Property SoftwareHouseId() As String
        Get
            Dim szID As String
            If m_szSoftwareHouseId Is Nothing Then
                szID = String.Empty
            Else
                szID = Trim(m_szSoftwareHouseId)
            End If
            Return szID
        End Get
    End Property

    ''' <summary>
    ''' Trimmed installer id, or empty when unset.
    ''' </summary>
    Private ReadOnly Property InstallerId() As String
        Get
            If m_szInstallerId Is Nothing Then
                Return String.Empty
            End If
            Return Trim(m_szInstallerId)
        End Get
    End Property
    ''' <summary>
    ''' Builds the headers anew on each call. Basic authentication is the UTF-8 text of the fixed
    ''' prefix, a colon and the API key, encoded in Base64, followed by the software house and
    ''' installer ids.
    ''' </summary>
    Private Function MakeRequestHeaders() As cWebRequest.cHeaderInfo
        Dim szAuth As String

        szAuth = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes("DraroVia:" & m_szAPIKey))
        Dim objHeaderInfo As New cWebRequest.cHeaderInfo()
        objHeaderInfo.AddHeader("Authorization", "Basic " & szAuth)
        objHeaderInfo.AddHeader("Software-House-Id", SoftwareHouseId)
        objHeaderInfo.AddHeader("Installer-Id", InstallerId)

        Return objHeaderInfo
    End Function

    ''' <summary>
    ''' Joins the base URL and the endpoint with exactly one slash and adds a non-empty szQuery as
    ''' another path segment, so base b, endpoint pac/terminals and query T1 give
    ''' b/pac/terminals/T1.
    ''' </summary>
    Private Function MakeURL(szEndPoint As String, szQuery As String) As String
        Dim szURL As String
        szURL = m_szBaseURL
        If szURL.EndsWith("/") = False Then szURL += "/"
        szURL += szEndPoint
        If szQuery.Length > 0 Then
            szURL += "/" + szQuery
        End If
        Return szURL
    End Function
    ''' <summary>
    ''' Stores the settings and sets up both web request objects the same way, with location, ECR
    ''' number as terminal, company code and timeout.
    ''' </summary>
    Public Sub New(objThisEcr As EposDatabase.cECRRec,
                   szAppPath As String,
                   szURL As String,
                   iTimeout As Integer,
                   szAPIKey As String,
                   szLocation As String,
                   szCompanyCode As String,
                   szVersionString As String,
                   szInstallerId As String)

        m_objThisEcr = objThisEcr
        m_szAppPath = szAppPath
        m_szBaseURL = Trim(szURL)
        m_iTimeOut = iTimeout
        m_szLocation = Trim(szLocation)
        m_szCompanyCode = szCompanyCode
        m_szAPIKey = szAPIKey
        m_szVersionString = szVersionString
        ' The software house id is fixed here, not taken from a parameter.
        m_szSoftwareHouseId = "YOUR_SOFTWARE_HOUSE_ID"
        ' An installer id that is blank after trimming is replaced by the software house id, so
        ' the Installer-Id header always carries a value.
        m_szInstallerId = Trim(szInstallerId)
        ' Replace if empty with the software house id
        If m_szInstallerId.Length = 0 Then m_szInstallerId = SoftwareHouseId

        ' Create Web requests for later use
        m_objWebRequests = New EposWebComms.cWebRequest(m_szAppPath, m_szVersionString)
        m_objWebRequests.Location = m_szLocation
        m_objWebRequests.Terminal = m_objThisEcr.EcrNo
        m_objWebRequests.CompanyCode = m_szCompanyCode
        m_objWebRequests.TimeOutSeconds = m_iTimeOut
        m_objWebRequests.CompanyCode = m_szCompanyCode
        ' Separate object for the poll threads, configured the same way as the foreground one.
        m_objPollWebRequests = New EposWebComms.cWebRequest(m_szAppPath, m_szVersionString)
        m_objPollWebRequests.Location = m_szLocation
        m_objPollWebRequests.Terminal = m_objThisEcr.EcrNo
        m_objPollWebRequests.CompanyCode = m_szCompanyCode
        m_objPollWebRequests.TimeOutSeconds = m_iTimeOut

        m_objPollWebRequests.CompanyCode = m_szCompanyCode
        cLog.Log(m_szAppPath, m_eLogType, "SoftwareHouseId: " & SoftwareHouseId & " InstallerId " & InstallerId)
    End Sub


End Class
