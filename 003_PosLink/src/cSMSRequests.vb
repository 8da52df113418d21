' Sends SMS messages and checks their delivery status through one of three back ends, chosen at
' construction by m_eSystem: a query-string POST API (eTextLocal), a JSON API with bearer-token
' headers (eComAPI), or the cEPOSFileImportRequests web service (eEposManager). SendSMS cleans the
' phone number, dispatches to the matching Send routine, may then poll with GetMessageStatus, and
' finishes by raising one onStatus event with FinalMessage set. The private routines report
' through result objects passed ByRef, setting m_bError and m_szError. Both HTTP back ends share
' the single cWebRequest built in the constructor, which carries the terminal number and timeout.
Imports System.Text
Imports System.Net
Imports EposDatabase
Imports EposWebComms.cWebRequest
Imports EposDatabase.cUtilities

Public Class cSMSRequests
    Implements IDisposable

    ''' <summary>
    ''' Folder passed to the web request object and to every cLog.Log call.
    ''' </summary>
    Private m_szAppPath As String
    ''' <summary>
    ''' Root that MakeURL prefixes to every HTTP endpoint; trimmed in the constructor.
    ''' </summary>
    Private m_szBaseURL As String
    ''' <summary>
    ''' Selects the back end in SendSMS and GetMessageStatus; any value not matched there gives "No
    ''' Service Configured" on send and an immediate return on status.
    ''' </summary>
    Private m_eSystem As EposDatabase.cInterfaces.cSMSInterface.eTextService
    ''' <summary>
    ''' Per-request HTTP timeout handed to m_objWebRequests; separate from the polling window given
    ''' to GetMessageStatus.
    ''' </summary>
    Private m_iTimeout As Integer
    ''' <summary>
    ''' For eComAPI this is the bearer token; an empty value means no Authorization header on status
    ''' checks and a "No Password" error on send.
    ''' </summary>
    Private m_szPassword As String
    ''' <summary>
    ''' Sent as the apikey query parameter for eTextLocal and used as the path segment after
    ''' "apispaces/" for eComAPI.
    ''' </summary>
    Private m_szAPIKey As String
    ''' <summary>
    ''' Raised for progress and for the outcome; SendSMS ends every call with one event whose
    ''' FinalMessage is True.
    ''' </summary>
    Public Event onStatus(sender As Object, e As SMSEventArgs)
    ''' <summary>
    ''' Created once in the constructor and reused for every HTTP call, so the constructor must run
    ''' before any send or status request.
    ''' </summary>
    Private m_objWebRequests As EposWebComms.cWebRequest = Nothing
    ''' <summary>
    ''' Raw sender name; read through SenderName by the HTTP back ends but passed directly by
    ''' SendEposManager.
    ''' </summary>
    Private m_szSenderName As String = String.Empty
    Private m_szVersionString As String = String.Empty

    ''' <summary>
    ''' Event payload for onStatus: a title, a status text, whether this is the last event of a
    ''' send, and whether it reports a failure.
    ''' </summary>
    Public Class SMSEventArgs
        Inherits EventArgs

        Private m_szStatus As String
        Private m_szTitle As String
        Private m_bFinalMessage As Boolean
        Private m_bError As Boolean

        Public ReadOnly Property Status As String
            Get
                Return m_szStatus
            End Get
        End Property

        Public ReadOnly Property Title As String
            Get
                Return m_szTitle
            End Get
        End Property

        ''' <summary>
        ''' The only settable member, so a handler can change whether the event is treated as the
        ''' last one.
        ''' </summary>
        Public Property FinalMessage As Boolean
            Get
                Return m_bFinalMessage
            End Get
            Set(value As Boolean)
                m_bFinalMessage = value
            End Set
        End Property

        Public ReadOnly Property ErrorMessage As Boolean
            Get
                Return m_bError
            End Get
        End Property

        Public Sub New(szTitle As String,
                       szStatus As String,
                       bFinalMessage As Boolean,
                       bError As Boolean)

            m_szStatus = szStatus
            m_szTitle = szTitle
            m_bFinalMessage = bFinalMessage
            m_bError = bError
        End Sub

    End Class

    ''' <summary>
    ''' Filled by the GetSMSStatus_ routines; m_szMessageID is the input, and m_szMsgStatus is the
    ''' field GetMessageStatus checks for "delivered" or "D".
    ''' </summary>
    Public Class cGetSMSStatusResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_szMessageID As String
        Public m_szStatus As String
        Public m_szRecipient As String
        Public m_szType As String
        Public m_szMsgStatus As String
        Public m_dtDate As DateTime
        Public Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Carries the inputs of a send (phone number, message, test flag) into the back-end routines
    ''' and returns their outputs; which output fields get filled depends on the back end.
    ''' </summary>
    Public Class cSendSMSResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_iBalance As Integer
        Public m_szBatchID As String = String.Empty
        Public m_dCost As Double
        Public m_iNumMessages As Integer
        Public m_szStatus As String = String.Empty
        Public m_szPhoneNo As String = String.Empty
        Public m_szMessage As String = String.Empty
        Public m_szMessageID As String = String.Empty
        Public m_bTestMessage As Boolean
        Public m_szMsgStatus As String = String.Empty
        Public Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Sets the disposed flag whether or not disposing is True; no resources are released here.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

    Private disposedValue As Boolean

#Region " IDisposable Support "
    ''' <summary>
    ''' Standard IDisposable entry point: runs Dispose(True), then stops the finalizer from running
    ''' for this instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Runs one eTextLocal status query, filling objRet from the JSON reply. m_bError is only ever
    ''' set here, never cleared; GetMessageStatus stops at the first error, so an error never
    ''' carries into a later poll.
    ''' </summary>
    Private Sub GetSMSStatus_TextLocal(ByRef objRet As cGetSMSStatusResult,
                                       bShowStatus As Boolean)

        Dim oResult As EposWebComms.cWebRequest.cWebRequestResult = Nothing
        Dim szRequest As String = String.Empty

        ' Clears the previous poll's text so a stale "D" cannot end the polling loop.
        objRet.m_szError = String.Empty
        objRet.m_szMsgStatus = String.Empty

        ' A Nothing or empty message ID falls to the else branches and gives "No Message ID"
        ' without a request.
        If Not objRet.m_szMessageID Is Nothing Then
            If objRet.m_szMessageID.Length > 0 Then
                ' Builds "?apikey=KEY&message_id=ID", which is appended to "status_message/"; the
                ' request is a POST with an empty body and the parameters carried in the URL.
                szRequest &= "?apikey=" & Me.m_szAPIKey
                If objRet.m_szMessageID.Length > 0 Then
                    szRequest &= "&message_id=" & objRet.m_szMessageID
                End If

                ' Only the first poll shows this progress event; GetMessageStatus clears
                ' bShowStatus after the first call.
                If bShowStatus Then
                    RaiseEvent onStatus(Me, New SMSEventArgs("Status", "Getting Message Status", False, False))
                End If

                oResult = m_objWebRequests.DoPostRequest(Me.MakeURL("status_message/" & szRequest), Nothing, String.Empty, "application/json", "application/json")

                If oResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                    objRet.m_bError = True
                    ' On a transport failure, the error text is passed through getHTTPElement with
                    ' the tag H1.
                    objRet.m_szError = cUtilities.getHTTPElement("H1", oResult.m_szError, True)

                Else
                    Dim szReturn As String = oResult.m_szData

                    Dim oReader As New EposDatabase.cSimpleJSONRead(oResult.m_szData)
                    objRet.m_szRecipient = oReader.GetString("message.recipient")
                    objRet.m_szType = oReader.GetString("message.type")
                    objRet.m_szMsgStatus = oReader.GetString("message.status")
                    objRet.m_dtDate = oReader.GetDate("message.date")

                    Dim oItem As EposDatabase.cSimpleJSONRead.cFieldRec
                    ' Any entry in the "errors" array marks the result as failed; when there are
                    ' several, the last message read is the one kept.
                    Dim oArr As EposDatabase.cSimpleJSONRead.cFieldRec = oReader.GetValue("errors")
                    If Not oArr Is Nothing Then
                        If oArr.m_iMaxArray > -1 Then
                            For iPtr As Integer = 0 To oArr.m_iMaxArray
                                oItem = oReader.GetValue("errors", iPtr, "message")
                                If Not oItem Is Nothing Then
                                    objRet.m_bError = True
                                    objRet.m_szError = oItem.StringValue
                                End If
                            Next
                        End If
                    End If

                    ' The top-level status is stored apart from the delivery status read from
                    ' message.status.
                    objRet.m_szStatus = oReader.GetString("status")

                    ' The message status should be one of the following: 
                    ' F = The message wasn’t successfully delivered. 
                    ' P = The message is waiting to be delivered. 
                    ' D = The message was successfully delivered. 
                End If
            Else
                objRet.m_bError = True
                objRet.m_szError = "No Message ID"
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = "No Message ID"
        End If
    End Sub

    ''' <summary>
    ''' Runs one eComAPI status query as a GET on apispaces/KEY/messages/ID, adding a bearer token
    ''' when a password is configured.
    ''' </summary>
    Private Sub GetSMSStatus_ComAPI(ByRef objRet As cGetSMSStatusResult,
                                    bShowStatus As Boolean)

        Dim oResult As EposWebComms.cWebRequest.cWebRequestResult = Nothing
        Dim szRequest As String = String.Empty

        objRet.m_szError = String.Empty
        objRet.m_szMsgStatus = String.Empty


        If Not objRet.m_szMessageID Is Nothing Then
            If objRet.m_szMessageID.Length > 0 Then

                If bShowStatus Then
                    RaiseEvent onStatus(Me, New SMSEventArgs("Status", "Getting Message Status", False, False))
                End If


                ' oHead stays Nothing when there is no password, so the request goes without an
                ' Authorization header.
                Dim oHead As cHeaderInfo = Nothing
                If Me.m_szPassword.Length > 0 Then
                    oHead = New cHeaderInfo
                    oHead.AddHeader("Authorization", "Bearer " & m_szPassword)
                End If
                oResult = m_objWebRequests.DoGETRequest(Me.MakeURL("apispaces/" & Me.m_szAPIKey & "/messages/" & objRet.m_szMessageID), oHead, "application/json", "application/json")

                If oResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                    objRet.m_bError = True
                    objRet.m_szError = cUtilities.getHTTPElement("H1", oResult.m_szError, True)

                Else
                    Dim szReturn As String = oResult.m_szData

                    Dim oReader As New EposDatabase.cSimpleJSONRead(oResult.m_szData)

                    ' The delivery reason is put into m_szError without setting m_bError, so it is
                    ' informational and does not stop polling.
                    objRet.m_szError = oReader.GetString("statusDetails.channelStatus.sms.details.reason")
                    objRet.m_szType = oReader.GetString("message.type")
                    objRet.m_szMsgStatus = oReader.GetString("message.status")
                    objRet.m_dtDate = oReader.GetDate("message.date")

                    Dim oItem As EposDatabase.cSimpleJSONRead.cFieldRec
                    ' Entries in "errors" do set m_bError, and the last message read overwrites
                    ' the reason stored above.
                    Dim oArr As EposDatabase.cSimpleJSONRead.cFieldRec = oReader.GetValue("errors")
                    If Not oArr Is Nothing Then
                        If oArr.m_iMaxArray > -1 Then
                            For iPtr As Integer = 0 To oArr.m_iMaxArray
                                oItem = oReader.GetValue("errors", iPtr, "message")
                                If Not oItem Is Nothing Then
                                    objRet.m_bError = True
                                    objRet.m_szError = oItem.StringValue
                                End If
                            Next
                        End If
                    End If

                    ' m_szMsgStatus ends as the reply's top-level "status", replacing the value
                    ' read from message.status two lines above; this is the value GetMessageStatus
                    ' compares with "delivered".
                    objRet.m_szMsgStatus = oReader.GetString("status")

                    objRet.m_szStatus = oReader.GetString("status")

                    ' The message status should be one of the following: 
                    ' F = The message wasn’t successfully delivered. 
                    ' P = The message is waiting to be delivered. 
                    ' D = The message was successfully delivered. 
                End If
            Else
                objRet.m_bError = True
                objRet.m_szError = "No Message ID"
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = "No Message ID"
        End If
    End Sub

    ''' <summary>
    ''' Asks the cEPOSFileImportRequests service for a message status, built from the global
    ''' company, location, credential and terminal settings, and copies back the error flag, error
    ''' text and status.
    ''' </summary>
    Private Sub GetSMSStatus_EposManager(ByRef objRet As cGetSMSStatusResult, _
                                         bShowStatus As Boolean)
        objRet.m_szError = String.Empty
        objRet.m_szMsgStatus = String.Empty
        ' Unlike the HTTP back ends, this uses String.IsNullOrEmpty, but the outcome is the same
        ' "No Message ID" error.
        If Not String.IsNullOrEmpty(objRet.m_szMessageID) Then
            If bShowStatus Then
                RaiseEvent onStatus(Me, New SMSEventArgs("Status", "Getting Message Status", False, False))
            End If
            Dim oEposImport As New cEPOSFileImportRequests(cGlobalOptions.GetOption.CompanyCode,
                                                                 cGlobalOptions.GetOption.LocationCode,
                                                                 cGlobalOptions.GetOption.WebServiceUserName,
                                                                 cGlobalOptions.GetOption.WebServicePassword,
                                                                 gblOptions.cThisECR,
                                                                 gblOptions.szAppPath,
                                                                 gblOptions.szVersionString,
                                                                 gblOptions.objProxyDetails)
            Dim objRequest As New cEPOSFileImportRequests.SmsStatusRequest
            objRequest.CompanyCode = cGlobalOptions.GetOption.CompanyCode
            objRequest.Location = cGlobalOptions.GetOption.LocationCode
            objRequest.TerminalNo = gblOptions.cThisECR.EcrNo
            objRequest.MessageId = objRet.m_szMessageID
            Dim objResponse As cEPOSFileImportRequests.SmsResult = oEposImport.GetSmsStatus(objRequest)
            objRet.m_bError = objResponse.isError
            objRet.m_szError = objResponse.errorMessage
            objRet.m_szMsgStatus = objResponse.status
            ' The service object is created and disposed on every poll.
            oEposImport.Dispose()
        Else
            objRet.m_bError = True
            objRet.m_szError = "No Message ID"
        End If
    End Sub

    ''' <summary>
    ''' Limits the sender to its first 10 characters; for example, "ABCDEFGHIJKL" becomes
    ''' "ABCDEFGHIJ". A Nothing field gives an empty string, which makes both HTTP senders leave the
    ''' sender out.
    ''' </summary>
    Public ReadOnly Property SenderName As String
        Get
            If Not m_szSenderName Is Nothing Then
                If Me.m_szSenderName.Length > 10 Then
                    Return Mid$(m_szSenderName, 1, 10)
                Else
                    Return m_szSenderName
                End If
            Else
                Return String.Empty
            End If
        End Get
    End Property


    ''' <summary>
    ''' Sends through eTextLocal as a POST to "send/" with every parameter in the query string, then
    ''' reads balance, batch, cost, message count, status, message ID and errors from the JSON
    ''' reply.
    ''' </summary>
    Private Sub SendTextLocal(ByRef objRet As cSendSMSResult)
        Dim oResult As EposWebComms.cWebRequest.cWebRequestResult = Nothing
        Dim szRequest As String = String.Empty

        szRequest &= "?apikey=" & Me.m_szAPIKey
        ' Message and sender are URL-encoded; the number is appended as it is, since SendSMS has
        ' already reduced it to the characters isNumber accepts.
        If objRet.m_szPhoneNo.Length > 0 Then
            szRequest &= "&numbers=" & objRet.m_szPhoneNo
        End If
        If objRet.m_szMessage.Length > 0 Then
            szRequest &= "&message=" & UrlEncode(objRet.m_szMessage)
        End If
        If Me.SenderName.Length > 0 Then
            szRequest &= "&sender=" & UrlEncode(Me.SenderName)
        End If

        ' Progress event only; the final outcome event is raised later by SendSMS.
        RaiseEvent onStatus(Me, New SMSEventArgs("Status", "Sending Message", False, False))
        oResult = m_objWebRequests.DoPostRequest(Me.MakeURL("send/" & szRequest), Nothing, String.Empty, "application/json", "application/json")

        If oResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objRet.m_bError = True
            objRet.m_szError = cUtilities.getHTTPElement("H1", oResult.m_szError, True)

        Else
            Dim szReturn As String = oResult.m_szData

            Dim oReader As New EposDatabase.cSimpleJSONRead(oResult.m_szData)
            objRet.m_iBalance = oReader.GetInteger("balance")
            objRet.m_szBatchID = oReader.GetString("batch_id")
            objRet.m_dCost = oReader.GetDouble("cost")
            objRet.m_iNumMessages = oReader.GetInteger("num_messages")
            objRet.m_szStatus = oReader.GetString("status")

            Dim oItem As EposDatabase.cSimpleJSONRead.cFieldRec
            ' The message ID is later used for status polling; if "messages" has more than one
            ' entry, the last id read is kept.
            Dim oArr As EposDatabase.cSimpleJSONRead.cFieldRec = oReader.GetValue("messages")
            If Not oArr Is Nothing Then
                If oArr.m_iMaxArray > -1 Then
                    For iPtr As Integer = 0 To oArr.m_iMaxArray
                        oItem = oReader.GetValue("messages", iPtr, "id")
                        If Not oItem Is Nothing Then
                            objRet.m_szMessageID = oItem.StringValue
                        End If
                    Next
                End If
            End If

            ' Any entry in "errors" marks the send as failed even when the HTTP call succeeded.
            oArr = oReader.GetValue("errors")
            If Not oArr Is Nothing Then
                If oArr.m_iMaxArray > -1 Then
                    For iPtr As Integer = 0 To oArr.m_iMaxArray
                        oItem = oReader.GetValue("errors", iPtr, "message")
                        If Not oItem Is Nothing Then
                            objRet.m_bError = True
                            objRet.m_szError = oItem.StringValue
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sends through the cEPOSFileImportRequests service, then, if the send succeeded, makes one
    ''' immediate status request with the same company, location and terminal. m_szMsgStatus is
    ''' taken from the send reply and replaced only when that status request itself succeeds.
    ''' </summary>
    Private Sub SendEposManager(ByRef objRet As cSendSMSResult)
        Dim oEposImport As New cEPOSFileImportRequests(cGlobalOptions.GetOption.CompanyCode,
                                                       cGlobalOptions.GetOption.LocationCode,
                                                       cGlobalOptions.GetOption.WebServiceUserName,
                                                       cGlobalOptions.GetOption.WebServicePassword,
                                                       gblOptions.cThisECR,
                                                       gblOptions.szAppPath,
                                                       gblOptions.szVersionString,
                                                       gblOptions.objProxyDetails)
        Dim objRequest As New cEPOSFileImportRequests.SmsMessageRequest
        objRequest.companyCode = cGlobalOptions.GetOption.CompanyCode
        objRequest.location = cGlobalOptions.GetOption.LocationCode
        objRequest.terminalNo = gblOptions.cThisECR.EcrNo
        objRequest.toNumber = objRet.m_szPhoneNo
        objRequest.message = objRet.m_szMessage
        ' Uses the untrimmed field, so the 10-character limit of SenderName does not apply on this
        ' back end.
        objRequest.sender = m_szSenderName
        ' This is the only back end that reads m_bTestMessage.
        objRequest.testmessage = objRet.m_bTestMessage
        RaiseEvent onStatus(Me, New SMSEventArgs("Status", "Sending Message", False, False))
        Dim objResponse As cEPOSFileImportRequests.SmsResult = oEposImport.SendSms(objRequest)
        objRet.m_bError = objResponse.isError
        objRet.m_szError = objResponse.errorMessage
        objRet.m_szMessageID = objResponse.messageId
        objRet.m_szMsgStatus = objResponse.status
        If Not objRet.m_bError Then
            ' Once the SMS has successfully been sent, the application needs to request an SMS status.
            Dim objStatusRequest As New cEPOSFileImportRequests.SmsStatusRequest
            objStatusRequest.CompanyCode = objRequest.companyCode
            objStatusRequest.Location = objRequest.location
            objStatusRequest.TerminalNo = objRequest.terminalNo
            objStatusRequest.MessageId = objRet.m_szMessageID
            Dim objStatusResponse As cEPOSFileImportRequests.SmsResult = oEposImport.GetSmsStatus(objStatusRequest)
            If Not objStatusResponse.isError Then
                ' Updating objReturn isnt essential - but useful if eventualyl returning this info somewhere else
                objRet.m_szMsgStatus = objStatusResponse.status
            End If
        End If
        ' The service object is disposed after both the send and the status request.
        oEposImport.Dispose()
        oEposImport = Nothing
    End Sub

    ''' <summary>
    ''' Sends through eComAPI as a JSON POST to apispaces/KEY/messages. The API key and the bearer
    ''' password are both required; each missing value gives its own error before any request.
    ''' </summary>
    Private Sub SendComAPI(ByRef objRet As cSendSMSResult)
        RaiseEvent onStatus(Me, New SMSEventArgs("Status", "Sending Message", False, False))


        Dim oResult As EposWebComms.cWebRequest.cWebRequestResult = Nothing
        Dim szInput As String = String.Empty

        If Me.m_szAPIKey.Length > 0 Then
            Dim oHead As cHeaderInfo = Nothing
            If Me.m_szPassword.Length > 0 Then
                oHead = New cHeaderInfo
                oHead.AddHeader("Authorization", "Bearer " & m_szPassword)
                ' A leading 0 is replaced with 44, so "0123456" becomes "44123456". The rewritten
                ' number is stored back into objRet, so the caller sees it.
                If objRet.m_szPhoneNo.StartsWith("0") Then
                    objRet.m_szPhoneNo = "44" & Mid$(objRet.m_szPhoneNo, 2)
                End If
                ' Builds the body by hand in this shape: {"to":{"phoneNumber":"N"}, "body":"text",
                ' "rules":["sms"], "channelOptions":{"sms":{"from":"NAME","allowUnicode":
                ' false}}}. The channelOptions object is added only when a sender name exists.
                szInput &= "{"
                ' The third AddJSONField argument is False for values that are already JSON
                ' (object, array) and True for plain text; the fourth is True where another field
                ' follows and False for the last field.
                szInput &= AddJSONField("to", "{" & Chr(34) & "phoneNumber" & Chr(34) & ":" & Chr(34) & objRet.m_szPhoneNo & Chr(34) & "}", False, True)

                szInput &= AddJSONField("body", objRet.m_szMessage, True, True)

                If Me.SenderName.Length > 0 Then
                    szInput &= AddJSONField("rules", "[" & Chr(34) & "sms" & Chr(34) & "]", False, True)
                    szInput &= Chr(34) & "channelOptions" & Chr(34) & ": {"
                    szInput &= Chr(34) & "sms" & Chr(34) & ": {"
                    szInput &= Chr(34) & "from" & Chr(34) & ": " & Chr(34) & Me.SenderName & Chr(34) & ","
                    szInput &= Chr(34) & "allowUnicode" & Chr(34) & ": false"
                    szInput &= "}"
                    szInput &= "}"
                Else
                    ' With no sender, "rules" is the last field, so the call passes False as its
                    ' final argument.
                    szInput &= AddJSONField("rules", "[" & Chr(34) & "sms" & Chr(34) & "]", False, False)
                End If
                szInput &= "}"
                ' The request body and the reply are logged under the TextLocal log type whichever
                ' back end is in use.
                EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.TextLocal, "Sending: " & szInput)
                oResult = m_objWebRequests.DoPostRequest(Me.MakeURL("apispaces/" & Me.m_szAPIKey & "/messages"), oHead, szInput, "application/json", "application/json")


                If oResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                    objRet.m_bError = True

                    ' Failure replies are parsed as JSON first; the first validation failure
                    ' message is used when present, otherwise the text from getHTTPElement with
                    ' H1.
                    Dim oInError As New EposDatabase.cSimpleJSONRead(oResult.m_szError)
                    Dim szError As String = oInError.GetString("validationfailures[0].message")
                    If szError.Length > 0 Then
                        objRet.m_szError = szError
                    Else
                        objRet.m_szError = cUtilities.getHTTPElement("H1", oResult.m_szError, True)
                    End If
                    EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.TextLocal, "Error: " & oResult.m_szError)
                Else
                    EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.TextLocal, "Result: " & oResult.m_szData)
                    Dim szReturn As String = oResult.m_szData

                    Dim oReader As New EposDatabase.cSimpleJSONRead(oResult.m_szData)
                    objRet.m_szStatus = oReader.GetString("status")
                    ' This messageId is what SendSMS passes to GetMessageStatus when a status is
                    ' requested.
                    objRet.m_szMessageID = oReader.GetString("messageId")

                    Dim oItem As EposDatabase.cSimpleJSONRead.cFieldRec
                    Dim oArr As EposDatabase.cSimpleJSONRead.cFieldRec = oReader.GetValue("errors")
                    If Not oArr Is Nothing Then
                        If oArr.m_iMaxArray > -1 Then
                            For iPtr As Integer = 0 To oArr.m_iMaxArray
                                oItem = oReader.GetValue("errors", iPtr, "message")
                                If Not oItem Is Nothing Then
                                    objRet.m_bError = True
                                    objRet.m_szError = oItem.StringValue
                                End If
                            Next
                        End If
                    End If
                End If
            Else
                objRet.m_bError = True
                objRet.m_szError = "No Password (comapi token)"
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = "No Key (comapi API Space Details ID)"
        End If
    End Sub

    ''' <summary>
    ''' Polls the configured back end for delivery status until it is "delivered" or "D", an error
    ''' appears, or iTimeOutSeconds pass. Each pass sleeps one second before querying, so a
    ''' 20-second window allows about 20 queries. A window of zero or less skips the loop and
    ''' returns only the message ID, with no error set.
    ''' </summary>
    Public Function GetMessageStatus(szMessageID As String,
                                     iTimeOutSeconds As Integer) As cGetSMSStatusResult
        Dim objRet As New cGetSMSStatusResult With {.m_szMessageID = szMessageID}
        Dim bShowStatus As Boolean = True
        Dim dtStop As DateTime = DateTime.Now.AddSeconds(iTimeOutSeconds)

        ' The deadline is checked only between passes, so a slow request can run past it.
        While DateTime.Now < dtStop
            Threading.Thread.Sleep(1000)
            Select Case m_eSystem
                Case EposDatabase.cInterfaces.cSMSInterface.eTextService.eTextLocal
                    GetSMSStatus_TextLocal(objRet, bShowStatus)
                Case EposDatabase.cInterfaces.cSMSInterface.eTextService.eComAPI
                    GetSMSStatus_ComAPI(objRet, bShowStatus)
                Case EposDatabase.cInterfaces.cSMSInterface.eTextService.eEposManager
                    GetSMSStatus_EposManager(objRet, bShowStatus)
                Case Else
                    ' An unrecognised back end ends polling with no error set and no status.
                    Exit While
            End Select
            ' Only the first query raises "Getting Message Status"; later passes report only
            ' through the "Waiting" event below.
            bShowStatus = False
            ' An error from any back end, including "No Message ID", stops polling at once.
            If objRet.m_bError Then
                Exit While
            Else
                ' Both the word and single-letter delivered codes end the loop; any other value,
                ' including empty, is reported and polled again.
                Select Case objRet.m_szMsgStatus
                    Case "delivered", "D"
                        Exit While
                    Case Else
                        ' P                    
                        RaiseEvent onStatus(Me, New SMSEventArgs("Waiting", "Got Status: " & objRet.m_szMsgStatus, False, False))
                End Select
            End If
        End While
        Return objRet
    End Function

    ''' <summary>
    ''' Main entry point: cleans the number, sends through the configured back end and raises the
    ''' final onStatus event. For eTextLocal and eComAPI, bGetStatus also polls for up to 20
    ''' seconds; eEposManager gets its status inside SendEposManager instead.
    ''' </summary>
    Public Function SendSMS(szPhoneNo As String,
                            szMessage As String,
                            bGetStatus As Boolean,
                            bTest As Boolean) As cSendSMSResult
        Dim objRet As New cSendSMSResult
        objRet.m_szPhoneNo = szPhoneNo
        objRet.m_szMessage = szMessage
        objRet.m_bError = False
        objRet.m_szError = String.Empty
        objRet.m_szMessageID = String.Empty
        objRet.m_bTestMessage = bTest
        If Not String.IsNullOrEmpty(szPhoneNo) Then
            Dim szClean As String = String.Empty
            ' Keeps only the characters isNumber accepts; if none remain, the result is "No Phone
            ' Number", the same as for a null or empty input.
            For Each chNextChar As Char In szPhoneNo
                If isNumber(chNextChar) Then
                    szClean &= chNextChar
                End If
            Next
            If szClean.Length > 0 Then
                objRet.m_szPhoneNo = szClean
                Select Case m_eSystem
                    Case EposDatabase.cInterfaces.cSMSInterface.eTextService.eTextLocal
                        SendTextLocal(objRet)
                        If bGetStatus Then
                            ' Polling runs even if the send set m_bError; the empty message ID
                            ' then makes the first query fail, and the send error decides the
                            ' outcome below.
                            Dim oStatusResult As cGetSMSStatusResult = GetMessageStatus(objRet.m_szMessageID, 20)
                            objRet.m_szMsgStatus = oStatusResult.m_szMsgStatus
                        End If
                    Case EposDatabase.cInterfaces.cSMSInterface.eTextService.eComAPI
                        SendComAPI(objRet)
                        If bGetStatus Then
                            Dim oStatusResult As cGetSMSStatusResult = GetMessageStatus(objRet.m_szMessageID, 20)
                            objRet.m_szMsgStatus = oStatusResult.m_szMsgStatus
                        End If
                    Case EposDatabase.cInterfaces.cSMSInterface.eTextService.eEposManager
                        SendEposManager(objRet)
                    Case Else
                        objRet.m_bError = True
                        objRet.m_szError = "No Service Configured"
                End Select

            Else
                objRet.m_bError = True
                objRet.m_szError = "No Phone Number"
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = "No Phone Number"
        End If

        ' Exactly one final event is raised. Errors report the error text, and with bGetStatus, a
        ' status other than "delivered" or "D" is reported as not delivered with the error flag
        ' set while m_bError stays False.
        If objRet.m_bError Then
            RaiseEvent onStatus(Me, New SMSEventArgs("Message Send Failure", objRet.m_szError, True, True))
        Else
            If bGetStatus Then
                Select Case objRet.m_szMsgStatus
                    Case "delivered", "D"
                        RaiseEvent onStatus(Me, New SMSEventArgs("Status", "Message Sent Delivered OK", True, False))
                    Case Else
                        RaiseEvent onStatus(Me, New SMSEventArgs("Status", "Message Sent - Not Delivered", True, True))
                End Select
            Else
                RaiseEvent onStatus(Me, New SMSEventArgs("Status", "Message Sent OK", True, False))
            End If
        End If

        Return objRet
    End Function

    ''' <summary>
    ''' Sends the fixed text "test" as a test message without status polling; the result comes from
    ''' SendSMS, not from the local objRet.
    ''' </summary>
    Public Function ServiceTest(szPhoneNo As String) As cSendSMSResult
        Dim objRet As New cSendSMSResult

        objRet.m_bError = False
        objRet.m_szError = String.Empty
        Return SendSMS(szPhoneNo, "test", False, True)

    End Function

    ''' <summary>
    ''' Joins the base URL and the endpoint with exactly one slash when the base has no trailing
    ''' slash; a base "abc" with endpoint "send/" gives "abc/send/".
    ''' </summary>
    Private Function MakeURL(szEndPoint As String) As String
        Dim szRet As String = Me.m_szBaseURL
        If Not szRet.EndsWith("/") Then
            szRet &= "/"
        End If

        szRet &= szEndPoint

        Return szRet
    End Function

    ''' <summary>
    ''' Trims the URL, key, password and sender; Trim$ turns Nothing into an empty string, so the
    ''' later Length checks on these fields do not meet Nothing.
    ''' </summary>
    Public Sub New(iEcrNo As Integer,
                   szAppPath As String,
                   szURL As String,
                   szAPIKey As String,
                   szAPIPassword As String,
                   szSenderName As String,
                   iTimeout As Integer,
                   eTextSystem As EposDatabase.cInterfaces.cSMSInterface.eTextService,
                   szVersionString As String)

        m_szAppPath = szAppPath

        m_szBaseURL = Trim$(szURL)
        m_szPassword = Trim$(szAPIPassword)
        m_szAPIKey = Trim$(szAPIKey)
        m_iTimeout = iTimeout
        m_eSystem = eTextSystem
        m_szSenderName = Trim$(szSenderName)
        m_szVersionString = szVersionString

        ' The shared web request object gets the terminal number and per-request timeout here;
        ' both HTTP back ends rely on these settings.
        m_objWebRequests = New EposWebComms.cWebRequest(m_szAppPath, m_szVersionString)
        m_objWebRequests.Terminal = iEcrNo
        m_objWebRequests.TimeOutSeconds = m_iTimeout
    End Sub


End Class
