' Talks to a guest voucher web service for the till: it checks a voucher, redeems it as money or
' as experiences, reverses a redemption and reads the site's configuration. Check, redeem and
' reverse each build a JSON body by hand, send it with headers from MakeRequestHeaders to an
' address from MakeURL, and read a requestId from a good reply. PollDetails then fetches that
' request again and again until it leaves pending. It fills the caller's result object, raises
' OnStatus for every answer and raises a completion event at the end, so handlers and the return
' value see the same object. GetSiteDetails sends one GET and does not poll. All calls share the
' cWebRequest set up in the constructor.
Imports EposDatabase
Imports EposComms
Imports EposWebComms

Imports Newtonsoft.Json
Imports System.Text
Imports System.Web
Imports Newtonsoft.Json.Linq

''' <summary>
''' Every call is synchronous and blocks until polling ends; an instance is tied to one terminal,
''' location and company through its cWebRequest.
''' </summary>
Public Class cGuestVoucherRequests
    Implements IDisposable
    ''' <summary>
    ''' Only its EcrNo is read, in the constructor, to set the web client's terminal.
    ''' </summary>
    Private m_objThisEcr As cECRRec
    ''' <summary>
    ''' Passed to every cLog.Log call and to the cWebRequest constructor.
    ''' </summary>
    Private m_szAppPath As String
    ''' <summary>
    ''' Trimmed base address; when it is empty, each public call fails with the configuration error
    ''' before any request is sent.
    ''' </summary>
    Private m_szBaseURL As String
    ''' <summary>
    ''' Only handed on to cWebRequest.TimeOutSeconds in the constructor.
    ''' </summary>
    Private m_iTimeout As Integer
    ''' <summary>
    ''' Sent as the ocp-apim-subscription-key header on every request.
    ''' </summary>
    Private m_szAPIKey As String
    ''' <summary>
    ''' Trimmed location, used as the first path segment of every endpoint and also given to
    ''' cWebRequest.
    ''' </summary>
    Private m_szLocation As String
    Private m_szCompanyCode As String
    ''' <summary>
    ''' One web client, created in the constructor and reused by every request this instance sends.
    ''' </summary>
    Private m_objWebRequests As cWebRequest = Nothing
    Private m_eLogType As cLog.eLogType = cLog.eLogType.ecrs
    ''' <summary>
    ''' Raised once when a check's polling ends, including when the reply had no request id; it is
    ''' not raised when the first POST fails.
    ''' </summary>
    Public Event OnTransactionComplete(ByVal sender As Object, ByRef e As CheckVoucherResult)
    ''' <summary>
    ''' Raised the same way for redemptions and reversals, since both go through the
    ''' RedeemMonetaryResult version of PollDetails.
    ''' </summary>
    Public Event OnRedeemMonetaryTransactionComplete(ByVal sender As Object, ByRef e As RedeemMonetaryResult)
    ''' <summary>
    ''' Raised with the raw status for each poll answer, and once with the error text when a poll
    ''' request fails.
    ''' </summary>
    Public Event OnStatus(ByVal sender As Object, ByRef e As StatusEventArgs)

    ''' <summary>
    ''' PollDetails gives the title GuestVoucher for status updates and GuestVoucher Error for
    ''' failed poll requests.
    ''' </summary>
    Public Class StatusEventArgs
        Inherits EventArgs
        Private m_szText As String = ""
        Private m_szTitle As String = ""
        Public ReadOnly Property Title() As String
            Get
                Return m_szTitle
            End Get
        End Property
        Public ReadOnly Property Message() As String
            Get
                Return m_szText
            End Get
        End Property
        Public Sub New(ByVal szTitle As String, ByVal szText As String)
            m_szTitle = szTitle
            m_szText = szText
        End Sub
    End Class

    ''' <summary>
    ''' Result of a redemption or a reversal; m_szUrl keeps the POST address so the poll can append
    ''' /requests/ and the request id to it.
    ''' </summary>
    Public Class RedeemMonetaryResult
        Public m_szId As String = ""
        Public m_szStatus As String = ""
        Public m_szStage As String = ""
        Public m_szError As String = ""
        Public m_szRequestId As String = ""
        Public m_bError As Boolean
        Public m_szUrl As String = ""
    End Class

    ''' <summary>
    ''' Result of a check; the poll fills name, status, balance and type, and it fills the
    ''' experience list only for experience vouchers.
    ''' </summary>
    Public Class CheckVoucherResult
        Public m_szRequestId As String = ""
        Public m_bError As Boolean
        Public m_szError As String = ""
        Public m_szId As String = ""
        Public m_szName As String = ""
        Public m_szStatus As String = ""
        Public m_dBalance As Double = 0
        Public m_szType As String = ""
        Public m_arrExperences As List(Of ExperenceRec) = New List(Of ExperenceRec)
    End Class

    ''' <summary>
    ''' One experience line; the check poll reads these from a reply and an experience redemption
    ''' sends them.
    ''' </summary>
    Public Class ExperenceRec
        Public m_lid As Long
        Public m_szname As String
        Public m_dprice As Double
        Public m_szmappingCode As String
    End Class

    ''' <summary>
    ''' Settings read from the config endpoint; filling it does not change this instance's own key
    ''' or URL.
    ''' </summary>
    Public Class SiteDetailsResult
        Public m_bError As Boolean
        Public m_szError As String = ""

        Public m_szApiKey As String = ""
        Public m_bEnabled As Boolean
        Public m_szProviderSiteId As String = ""
        Public m_szProvider As String = ""
    End Class

    ''' <summary>
    ''' Only the disposedValue flag is set; the disposing branch does no work.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Private disposedValue As Boolean = False
    ''' <summary>
    ''' Chooses the branch from szType without regard to case, so Monetary and MONETARY both take
    ''' the first one. Any other type, including an empty one, gives Voucher Type Not Supported and
    ''' sends no request; szType must not be Nothing because ToLower is called on it. After a good
    ''' POST the reply's requestId is stored and PollDetails waits for a final status, so the
    ''' returned object holds the final id, stage and status.
    ''' </summary>
    Public Function RedeemVoucher(ByVal szVoucherNumber As String, ByVal dAmount As Double, ByVal szType As String, ByVal arrExperences As List(Of ExperenceRec)) As RedeemMonetaryResult
        Dim objHeaders As cWebRequest.cHeaderInfo
        Dim objWebRet As cWebRequest.cWebRequestResult
        Dim objRet As RedeemMonetaryResult = New RedeemMonetaryResult

        cLog.Log(m_szAppPath, m_eLogType, "RedeemMonetary VoucherNumber: " & szVoucherNumber & " Type: " & szType)
        ' Headers are built before the type and URL checks, so even a rejected call logs whether
        ' the key is set.
        objHeaders = MakeRequestHeaders()
        Select Case szType.ToLower
            Case "monetary"
                Dim szPayLoad As String
                ' The amount comes first and voucherNumber last; AddJSONField decides how each
                ' value is written.
                szPayLoad = "{"
                szPayLoad = szPayLoad & cUtilities.AddJSONField("amount", dAmount, False, True)
                szPayLoad = szPayLoad & cUtilities.AddJSONField("voucherNumber", szVoucherNumber, True, False)
                szPayLoad = szPayLoad & "}"
                cLog.Log(m_szAppPath, m_eLogType, "RedeemMonetary JSON Payload: " & szPayLoad)
                ' Only the base URL is tested here; an empty location still passes.
                If m_szBaseURL.Length > 0 Then
                    ' The URL is stored on the result before the POST because PollDetails builds
                    ' the poll address from it.
                    objRet.m_szUrl = MakeURL(m_szLocation & "/vouchers/redeem/monetary")
                    objWebRet = m_objWebRequests.DoPostRequest(objRet.m_szUrl, objHeaders, szPayLoad, "application/json;charset=UTF-8", "application/json;charset=UTF-8")
                    If objWebRet.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                        Dim objResponse As cSimpleJSONRead
                        objResponse = New cSimpleJSONRead(objWebRet.m_szData)
                        ' Only the requestId read is inside Try; an exception there becomes the
                        ' error text and polling is skipped.
                        Try
                            objRet.m_szRequestId = objResponse.GetString("requestId")
                        Catch ex As Exception
                            objRet.m_bError = True
                            objRet.m_szError = ex.Message
                        End Try
                        If objRet.m_bError = False Then
                            ' Blocks until the request leaves pending, and raises
                            ' OnRedeemMonetaryTransactionComplete before this method returns.
                            PollDetails(objRet)
                        End If
                    Else
                        ' The error body is read as JSON and its message field is preferred; when
                        ' that comes back empty, the raw error text is kept. No completion event
                        ' is raised on this path.
                        objRet.m_bError = True
                        Dim objErrorResponse As cSimpleJSONRead
                        objErrorResponse = New cSimpleJSONRead(objWebRet.m_szError)
                        objRet.m_szError = objErrorResponse.GetString("message")
                        If objRet.m_szError.Length = 0 Then
                            objRet.m_szError = objWebRet.m_szError
                        End If
                    End If
                Else
                    objRet.m_bError = True
                    objRet.m_szError = "No Configuration In Interfaces GuestVoucher"
                End If
            Case "experience"
                Dim szPayLoad As String
                szPayLoad = "{"
                Dim arrRecs As StringBuilder = New StringBuilder("")
                ' Each record becomes an object with id, name, price and mappingCode, and the
                ' objects are joined by commas, so two items give two objects separated by one
                ' comma. arrExperences must not be Nothing, because For Each over Nothing throws.
                For Each objExp As ExperenceRec In arrExperences
                    If arrRecs.Length > 0 Then
                        arrRecs.Append(",")
                    End If
                    arrRecs.Append("{")
                    arrRecs.Append(cUtilities.AddJSONField("id", objExp.m_lid, False, True))
                    arrRecs.Append(cUtilities.AddJSONField("name", objExp.m_szname, , True))
                    arrRecs.Append(cUtilities.AddJSONField("price", objExp.m_dprice, False, True))
                    arrRecs.Append(cUtilities.AddJSONField("mappingCode", objExp.m_szmappingCode, True, False))
                    arrRecs.Append("}")
                Next
                ' An empty list leaves out the experiences key, so the body holds only
                ' voucherNumber; the comma added after the array separates it from that field.
                If arrRecs.Length > 0 Then
                    szPayLoad = szPayLoad & cUtilities.AddJSONArray("experiences", arrRecs.ToString)
                    szPayLoad = szPayLoad & ","
                End If
                szPayLoad = szPayLoad & cUtilities.AddJSONField("voucherNumber", szVoucherNumber, True, False)
                szPayLoad = szPayLoad & "}"
                cLog.Log(m_szAppPath, m_eLogType, "RedeemMonetary JSON Payload: " & szPayLoad)
                If m_szBaseURL.Length > 0 Then
                    ' Stored on the result for the same reason as the monetary URL: the poll
                    ' address is built from it.
                    objRet.m_szUrl = MakeURL(m_szLocation & "/vouchers/redeem/experience")
                    objWebRet = m_objWebRequests.DoPostRequest(objRet.m_szUrl, objHeaders, szPayLoad, "application/json;charset=UTF-8", "application/json;charset=UTF-8")
                    If objWebRet.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                        Dim objResponse As cSimpleJSONRead
                        objResponse = New cSimpleJSONRead(objWebRet.m_szData)
                        Try
                            objRet.m_szRequestId = objResponse.GetString("requestId")
                        Catch ex As Exception
                            objRet.m_bError = True
                            objRet.m_szError = ex.Message
                        End Try
                        If objRet.m_bError = False Then
                            PollDetails(objRet)
                        End If
                    Else
                        objRet.m_bError = True
                        Dim objErrorResponse As cSimpleJSONRead
                        objErrorResponse = New cSimpleJSONRead(objWebRet.m_szError)
                        objRet.m_szError = objErrorResponse.GetString("message")
                        If objRet.m_szError.Length = 0 Then
                            objRet.m_szError = objWebRet.m_szError
                        End If
                    End If
                Else
                    objRet.m_bError = True
                    objRet.m_szError = "No Configuration In Interfaces GuestVoucher"
                End If
            ' Reached for any type other than the two names, so no headers or URL are used beyond
            ' the header log.
            Case Else
                objRet.m_bError = True
                objRet.m_szError = "Voucher Type Not Supported"
        End Select
        ' m_bError may have been set by PollDetails from the final status, not only by the request
        ' itself.
        If objRet.m_bError Then
            cLog.Log(m_szAppPath, m_eLogType, "GuestVoucher RedeemMonetary End Error: " & objRet.m_szError)
        Else
            cLog.Log(m_szAppPath, m_eLogType, "GuestVoucher RedeemMonetary End OK")
        End If
        Return objRet
    End Function
    ''' <summary>
    ''' Posts only the voucher number. Unlike the redeem calls it stores no URL on the result, so
    ''' the check poll rebuilds the address with MakeURL. On success the result holds the voucher's
    ''' name, balance and type, and for experience vouchers an experience list of the same
    ''' ExperenceRec type that RedeemVoucher takes.
    ''' </summary>
    Public Function CheckVoucher(ByVal szVoucherNumber As String) As CheckVoucherResult
        Dim objHeaders As cWebRequest.cHeaderInfo
        Dim objWebRet As cWebRequest.cWebRequestResult
        Dim objRet As CheckVoucherResult = New CheckVoucherResult

        cLog.Log(m_szAppPath, m_eLogType, "CheckVoucher VoucherNumber: " & szVoucherNumber)
        Dim szPayLoad As String
        szPayLoad = "{"
        szPayLoad = szPayLoad & cUtilities.AddJSONField("voucherNumber", szVoucherNumber, True, False)
        szPayLoad = szPayLoad & "}"
        cLog.Log(m_szAppPath, m_eLogType, "CheckVoucher JSON Payload: " & szPayLoad)
        objHeaders = MakeRequestHeaders()
        If m_szBaseURL.Length > 0 Then
            ' The check endpoint is location/vouchers/check under the base path.
            objWebRet = m_objWebRequests.DoPostRequest(MakeURL(m_szLocation & "/vouchers/check"), objHeaders, szPayLoad, "application/json;charset=UTF-8", "application/json;charset=UTF-8")
            If objWebRet.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                Dim objResponse As cSimpleJSONRead
                objResponse = New cSimpleJSONRead(objWebRet.m_szData)
                Try
                    objRet.m_szRequestId = objResponse.GetString("requestId")
                Catch ex As Exception
                    objRet.m_bError = True
                    objRet.m_szError = ex.Message
                End Try
                If objRet.m_bError = False Then
                    PollDetails(objRet)
                End If
            Else
                ' Same error handling as the redeem calls: message first, then the raw text, and
                ' no completion event.
                objRet.m_bError = True
                Dim objErrorResponse As cSimpleJSONRead
                objErrorResponse = New cSimpleJSONRead(objWebRet.m_szError)
                objRet.m_szError = objErrorResponse.GetString("message")
                If objRet.m_szError.Length = 0 Then
                    objRet.m_szError = objWebRet.m_szError
                End If
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = "No Configuration In Interfaces GuestVoucher"
        End If
        ' The end-of-call log lines here read SendPayment rather than CheckVoucher.
        If objRet.m_bError Then
            cLog.Log(m_szAppPath, m_eLogType, "GuestVoucher SendPayment End Error: " & objRet.m_szError)
        Else
            cLog.Log(m_szAppPath, m_eLogType, "GuestVoucher SendPayment End OK")
        End If
        Return objRet
    End Function
    ''' <summary>
    ''' Reads the site's settings with one GET and no request id. An exception from any getter
    ''' becomes the result's error text.
    ''' </summary>
    Public Function GetSiteDetails() As SiteDetailsResult
        Dim objHeaders As cWebRequest.cHeaderInfo
        Dim objWebRet As cWebRequest.cWebRequestResult
        Dim objRet As SiteDetailsResult = New SiteDetailsResult

        cLog.Log(m_szAppPath, m_eLogType, "GetSiteDetails " & m_szLocation)
        objHeaders = MakeRequestHeaders()
        If m_szBaseURL.Length > 0 Then
            objWebRet = m_objWebRequests.DoGETRequest(MakeURL(m_szLocation & "/config"), objHeaders, "application/json;charset=UTF-8", "application/json;charset=UTF-8")
            If objWebRet.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                Dim objResponse As cSimpleJSONRead
                objResponse = New cSimpleJSONRead(objWebRet.m_szData)
                ' A getter that throws stops the later fields from being read; fields read before
                ' it keep their values while m_bError is set.
                Try
                    objRet.m_szApiKey = objResponse.GetString("apiKey")
                    objRet.m_bEnabled = objResponse.GetBool("enabled")
                    objRet.m_szProviderSiteId = objResponse.GetString("providerSiteId")
                    objRet.m_szProvider = objResponse.GetString("provider")
                Catch ex As Exception
                    objRet.m_bError = True
                    objRet.m_szError = ex.Message
                End Try
            Else
                objRet.m_bError = True
                Dim objErrorResponse As cSimpleJSONRead
                objErrorResponse = New cSimpleJSONRead(objWebRet.m_szError)
                objRet.m_szError = objErrorResponse.GetString("message")
                If objRet.m_szError.Length = 0 Then
                    objRet.m_szError = objWebRet.m_szError
                End If
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = "No Configuration In Interfaces GuestVoucher"
        End If
        If objRet.m_bError Then
            cLog.Log(m_szAppPath, m_eLogType, "GetSiteDetails End Error: " & objRet.m_szError)
        Else
            cLog.Log(m_szAppPath, m_eLogType, "GetSiteDetails End OK")
        End If
        Return objRet
    End Function
    ''' <summary>
    ''' Reverses an earlier redemption named by szRequestId, with the same type rules, URL check and
    ''' polling as RedeemVoucher. The result's m_szRequestId is replaced by the reversal's own
    ''' request id, so a caller that needs the original id must keep it.
    ''' </summary>
    Public Function VoidTransaction(ByVal dAmount As Double, ByVal szRequestId As String, ByVal szType As String) As RedeemMonetaryResult
        Dim objHeaders As cWebRequest.cHeaderInfo
        Dim objWebRet As cWebRequest.cWebRequestResult
        Dim objRet As RedeemMonetaryResult = New RedeemMonetaryResult
        cLog.Log(m_szAppPath, m_eLogType, "reverse szRequestId: " & szRequestId & " Type: " & szType)
        objHeaders = MakeRequestHeaders()
        Select Case szType.ToLower
            Case "monetary"
                Dim szPayLoad As String
                szPayLoad = "{"
                szPayLoad = szPayLoad & cUtilities.AddJSONField("amount", dAmount, False, True)
                ' The monetary reversal sends the amount as well as the original request id.
                szPayLoad = szPayLoad & cUtilities.AddJSONField("redemptionRequestId", szRequestId, True, False)
                szPayLoad = szPayLoad & "}"
                cLog.Log(m_szAppPath, m_eLogType, "reverse JSON Payload: " & szPayLoad)
                If m_szBaseURL.Length > 0 Then
                    objRet.m_szUrl = MakeURL(m_szLocation & "/vouchers/reverse/monetary")
                    objWebRet = m_objWebRequests.DoPostRequest(objRet.m_szUrl, objHeaders, szPayLoad, "application/json;charset=UTF-8", "application/json;charset=UTF-8")
                    If objWebRet.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                        Dim objResponse As cSimpleJSONRead
                        objResponse = New cSimpleJSONRead(objWebRet.m_szData)
                        Try
                            objRet.m_szRequestId = objResponse.GetString("requestId")
                        Catch ex As Exception
                            objRet.m_bError = True
                            objRet.m_szError = ex.Message
                        End Try
                        If objRet.m_bError = False Then
                            PollDetails(objRet)
                        End If
                    Else
                        objRet.m_bError = True
                        Dim objErrorResponse As cSimpleJSONRead
                        objErrorResponse = New cSimpleJSONRead(objWebRet.m_szError)
                        objRet.m_szError = objErrorResponse.GetString("message")
                        If objRet.m_szError.Length = 0 Then
                            objRet.m_szError = objWebRet.m_szError
                        End If
                    End If
                Else
                    objRet.m_bError = True
                    objRet.m_szError = "No Configuration In Interfaces GuestVoucher"
                End If
            Case "experience"
                Dim szPayLoad As String
                szPayLoad = "{"
                ' The experience reversal sends only the original request id; dAmount is not used
                ' in this branch.
                szPayLoad = szPayLoad & cUtilities.AddJSONField("redemptionRequestId", szRequestId, True, False)
                szPayLoad = szPayLoad & "}"
                cLog.Log(m_szAppPath, m_eLogType, "reverse JSON Payload: " & szPayLoad)
                If m_szBaseURL.Length > 0 Then
                    objRet.m_szUrl = MakeURL(m_szLocation & "/vouchers/reverse/experience")
                    objWebRet = m_objWebRequests.DoPostRequest(objRet.m_szUrl, objHeaders, szPayLoad, "application/json;charset=UTF-8", "application/json;charset=UTF-8")
                    If objWebRet.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                        Dim objResponse As cSimpleJSONRead
                        objResponse = New cSimpleJSONRead(objWebRet.m_szData)
                        Try
                            objRet.m_szRequestId = objResponse.GetString("requestId")
                        Catch ex As Exception
                            objRet.m_bError = True
                            objRet.m_szError = ex.Message
                        End Try
                        If objRet.m_bError = False Then
                            PollDetails(objRet)
                        End If
                    Else
                        objRet.m_bError = True
                        Dim objErrorResponse As cSimpleJSONRead
                        objErrorResponse = New cSimpleJSONRead(objWebRet.m_szError)
                        objRet.m_szError = objErrorResponse.GetString("message")
                        If objRet.m_szError.Length = 0 Then
                            objRet.m_szError = objWebRet.m_szError
                        End If
                    End If
                Else
                    objRet.m_bError = True
                    objRet.m_szError = "No Configuration In Interfaces GuestVoucher"
                End If
            Case Else
                objRet.m_bError = True
                objRet.m_szError = "Voucher Type Not Supported"
        End Select
        If objRet.m_bError Then
            cLog.Log(m_szAppPath, m_eLogType, "GuestVoucher reverse End Error: " & objRet.m_szError)
        Else
            cLog.Log(m_szAppPath, m_eLogType, "GuestVoucher reverse End OK")
        End If
        Return objRet
    End Function
    ''' <summary>
    ''' Polls a redemption or reversal at m_szUrl plus /requests/ plus the id. For example, a redeem
    ''' POST to location L1 with request id R7 is polled at the base path plus
    ''' L1/vouchers/redeem/monetary/requests/R7. One header set is built and reused for every poll.
    ''' </summary>
    Private Sub PollDetails(ByRef objRet As RedeemMonetaryResult)
        Dim objHeaders As cWebRequest.cHeaderInfo
        Dim objWebRet As cWebRequest.cWebRequestResult
        Dim bContinue As Boolean = True
        objHeaders = MakeRequestHeaders()
        ' A blank requestId from the reply skips polling, but the completion event is still raised
        ' with the error No Request Id.
        If String.IsNullOrEmpty(objRet.m_szRequestId) = False Then
            cLog.Log(m_szAppPath, m_eLogType, "GuestVoucher GetRedeemMonetaryDetails Start")
            ' The loop ends when a poll fails (an error answer, a timeout or a lost connection
            ' all give eError) or returns any status but pending; success alone is no error.
            ' Pending sends the next request straight away, with no wait between requests and
            ' no attempt limit.
            Do While bContinue = True
                objWebRet = m_objWebRequests.DoGETRequest(objRet.m_szUrl & "/requests/" & objRet.m_szRequestId, objHeaders, "application/json;charset=UTF-8", "application/json;charset=UTF-8")
                ' Only eError is treated as a failed poll; the first request instead tests for
                ' eNoError.
                If objWebRet.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                    cLog.Log(m_szAppPath, m_eLogType, "Response Error: " & objWebRet.m_szError & " Status: " & objWebRet.m_iStatusCode)
                    objRet.m_bError = True
                    Dim objErrorResponse As cSimpleJSONRead
                    objErrorResponse = New cSimpleJSONRead(objWebRet.m_szError)
                    ' Poll errors are read from errorDescription, not from the message field the
                    ' first request uses.
                    objRet.m_szError = objErrorResponse.GetString("errorDescription")
                    If objRet.m_szError.Length = 0 Then
                        objRet.m_szError = objWebRet.m_szError
                    End If
                    RaiseEvent OnStatus(Me, New StatusEventArgs("GuestVoucher Error", objRet.m_szError))
                    bContinue = False
                Else
                    cLog.Log(m_szAppPath, m_eLogType, "In GetRedeemMonetaryDetails Got: " & objWebRet.m_szData)
                    Dim objResponse As cSimpleJSONRead
                    objResponse = New cSimpleJSONRead(objWebRet.m_szData)
                    ' errorDescription is copied on every answer, so a later answer overwrites an
                    ' earlier one and a successful result may still carry text in m_szError.
                    objRet.m_szError = objResponse.GetString("errorDescription")
                    objRet.m_szId = objResponse.GetString("id")
                    objRet.m_szStage = objResponse.GetString("stage")
                    objRet.m_szStatus = objResponse.GetString("status")

                    ' The raw status is reported before it is interpreted, so the till also sees
                    ' pending, which does not end the loop.
                    RaiseEvent OnStatus(Me, New StatusEventArgs("GuestVoucher", objRet.m_szStatus))
                    Select Case objRet.m_szStatus.ToLower
                        ' Only success clears m_bError. Fail and error set it and leave m_szError
                        ' as whatever errorDescription held, which may be empty.
                        Case "success"
                            bContinue = False
                            objRet.m_bError = False
                        Case "fail"
                            bContinue = False
                            objRet.m_bError = True
                        Case "error"
                            bContinue = False
                            objRet.m_bError = True
                        Case "pending"
                            'Continue
                        Case Else
                            ' Any other status, for example expired with no errorDescription, ends
                            ' polling with the error Unknown Status: expired; when an
                            ' errorDescription was given, it is kept instead.
                            bContinue = False
                            objRet.m_bError = True
                            If objRet.m_szError.Length = 0 Then
                                objRet.m_szError = "Unknown Status: " & objRet.m_szStatus
                            End If
                    End Select
                End If
            Loop
        Else
            objRet.m_bError = True
            objRet.m_szError = "No Request Id"
        End If
        ' Raised after every outcome of this method, before the calling function writes its own
        ' end log line.
        RaiseEvent OnRedeemMonetaryTransactionComplete(Me, objRet)
        cLog.Log(m_szAppPath, m_eLogType, "GuestVoucher GetRedeemMonetaryDetails End")
    End Sub
    ''' <summary>
    ''' Same loop for a check. Because CheckVoucherResult stores no URL, the address is rebuilt from
    ''' the location each time: location L1 and id R7 poll L1/vouchers/check/requests/R7 under the
    ''' base path. This version also reads name, balance and type.
    ''' </summary>
    Private Sub PollDetails(ByRef objRet As CheckVoucherResult)
        Dim objHeaders As cWebRequest.cHeaderInfo
        Dim objWebRet As cWebRequest.cWebRequestResult
        Dim bContinue As Boolean = True
        objHeaders = MakeRequestHeaders()
        If String.IsNullOrEmpty(objRet.m_szRequestId) = False Then
            cLog.Log(m_szAppPath, m_eLogType, "GuestVoucher GetTransactionDetails Start")
            Do While bContinue = True
                objWebRet = m_objWebRequests.DoGETRequest(MakeURL(m_szLocation & "/vouchers/check/requests/" & objRet.m_szRequestId), objHeaders, "application/json;charset=UTF-8", "application/json;charset=UTF-8")
                If objWebRet.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                    cLog.Log(m_szAppPath, m_eLogType, "Response Error: " & objWebRet.m_szError & " Status: " & objWebRet.m_iStatusCode)
                    objRet.m_bError = True
                    Dim objErrorResponse As cSimpleJSONRead
                    objErrorResponse = New cSimpleJSONRead(objWebRet.m_szError)
                    objRet.m_szError = objErrorResponse.GetString("errorDescription")
                    If objRet.m_szError.Length = 0 Then
                        objRet.m_szError = objWebRet.m_szError
                    End If
                    RaiseEvent OnStatus(Me, New StatusEventArgs("GuestVoucher Error", objRet.m_szError))
                    bContinue = False
                Else
                    cLog.Log(m_szAppPath, m_eLogType, "In GetTransactionDetails Got: " & objWebRet.m_szData)
                    Dim objResponse As cSimpleJSONRead
                    objResponse = New cSimpleJSONRead(objWebRet.m_szData)
                    objRet.m_szError = objResponse.GetString("errorDescription")
                    objRet.m_szId = objResponse.GetString("id")
                    objRet.m_szName = objResponse.GetString("name")
                    objRet.m_szStatus = objResponse.GetString("status")
                    objRet.m_dBalance = objResponse.GetDouble("balance")
                    objRet.m_szType = objResponse.GetString("type")
                    ' Experiences are read only when the type is experience, compared without
                    ' regard to case; monetary vouchers leave the list empty. Each poll's list
                    ' replaces the last, so a pending poll adds none twice.
                    objRet.m_arrExperences.Clear()
                    If objRet.m_szType.ToLower = "experience" Then
                        Dim objExperences As cSimpleJSONRead.cFieldRec
                        objExperences = objResponse.GetValue("experiences")
                        ' The experiences value is checked for Nothing and for an empty array
                        ' before its keys are walked.
                        If objExperences IsNot Nothing AndAlso objExperences.ArrayFields.Count > 0 Then
                            For Each szKey As String In objExperences.ArrayFields
                                Dim objRec As ExperenceRec
                                objRec = New ExperenceRec
                                ' Each array key is used as a path prefix, so a key K gives reads
                                ' of K.id, K.name, K.mappingCode and K.price.
                                objRec.m_lid = objResponse.GetLong(szKey & ".id")
                                objRec.m_szname = objResponse.GetString(szKey & ".name")
                                objRec.m_szmappingCode = objResponse.GetString(szKey & ".mappingCode")
                                objRec.m_dprice = objResponse.GetDouble(szKey & ".price")
                                ' Entries whose id is zero or negative are not added to the list.
                                If objRec.m_lid > 0 Then
                                    objRet.m_arrExperences.Add(objRec)
                                End If
                            Next
                        End If
                    End If
                    ' The status is reported after the experience list is rebuilt, so a handler
                    ' reading the result sees this poll's list.
                    RaiseEvent OnStatus(Me, New StatusEventArgs("GuestVoucher", objRet.m_szStatus))
                    Select Case objRet.m_szStatus.ToLower
                        Case "success"
                            bContinue = False
                            objRet.m_bError = False
                        Case "fail"
                            bContinue = False
                            objRet.m_bError = True
                        Case "error"
                            bContinue = False
                            objRet.m_bError = True
                        Case "pending"
                            'Continue
                        Case Else
                            bContinue = False
                            objRet.m_bError = True
                            If objRet.m_szError.Length = 0 Then
                                objRet.m_szError = "Unknown Status: " & objRet.m_szStatus
                            End If
                    End Select
                End If
            Loop
        Else
            objRet.m_bError = True
            objRet.m_szError = "No Request Id"
        End If
        ' Raised on every path through this method: after the final poll, after a failed poll
        ' request, or for a missing request id.
        RaiseEvent OnTransactionComplete(Me, objRet)
        cLog.Log(m_szAppPath, m_eLogType, "GuestVoucher GetTransactionDetails End")
    End Sub
    ''' <summary>
    ''' Builds a new header set on each call, with cache-control no-cache, the subscription key and
    ''' a sourceSystem of PosLink. The log records only whether the key is set, never the key
    ''' itself.
    ''' </summary>
    Private Function MakeRequestHeaders() As cWebRequest.cHeaderInfo
        Dim objHeaders As cWebRequest.cHeaderInfo
        objHeaders = New cWebRequest.cHeaderInfo
        objHeaders.AddHeader("cache-control", "no-cache")
        objHeaders.AddHeader("ocp-apim-subscription-key", m_szAPIKey)
        objHeaders.AddHeader("sourceSystem", "PosLink")
        cLog.Log(m_szAppPath, m_eLogType, "GuestVoucher API Key Set: " & (String.IsNullOrEmpty(m_szAPIKey) = False))
        Return objHeaders
    End Function
    ''' <summary>
    ''' Adds the slash and the guestvoucherapi segment only when they are missing. A base ending in
    ''' /GuestVoucherApi gains only the slash, because the segment test is done on a lower-cased
    ''' copy; a bare host gains guestvoucherapi/ as well. With location L1, the check endpoint
    ''' becomes the base plus /guestvoucherapi/L1/vouchers/check.
    ''' </summary>
    Private Function MakeURL(ByVal szEndPoint As String) As String
        Dim szURL As String = m_szBaseURL
        If szURL.EndsWith("/") = False Then
            szURL = szURL & "/"
        End If
        If szURL.ToLower.EndsWith("/guestvoucherapi/") = False Then
            szURL = szURL & "guestvoucherapi/"
        End If
        szURL = szURL & szEndPoint
        cLog.Log(m_szAppPath, m_eLogType, "GuestVoucher URL: " & szURL)
        Return szURL
    End Function
    ''' <summary>
    ''' objThisEcr must not be Nothing, because its EcrNo is read. The URL and location are trimmed,
    ''' and the key and URL go through FixField, before the shared cWebRequest gets the location,
    ''' terminal, company code and timeout that every later request uses. szVersion goes only to the
    ''' cWebRequest constructor.
    ''' </summary>
    Public Sub New(ByVal objThisEcr As cECRRec, ByVal szAppPath As String, ByVal szURL As String, ByVal iTimeout As Integer, ByVal szAPIKey As String, ByVal szLocation As String, ByVal szCompanyCode As String, ByVal szVersion As String)
        m_objThisEcr = objThisEcr
        m_szAppPath = szAppPath
        m_szBaseURL = Trim(szURL)
        m_iTimeout = iTimeout
        m_szAPIKey = szAPIKey
        m_szLocation = Trim(szLocation)
        m_szCompanyCode = szCompanyCode

        cUtilities.FixField(m_szAPIKey)
        cUtilities.FixField(m_szBaseURL)
        m_objWebRequests = New cWebRequest(m_szAppPath, szVersion)
        m_objWebRequests.Location = m_szLocation
        m_objWebRequests.Terminal = m_objThisEcr.EcrNo
        m_objWebRequests.CompanyCode = m_szCompanyCode
        m_objWebRequests.TimeOutSeconds = m_iTimeout
        m_objWebRequests.CompanyCode = m_szCompanyCode
    End Sub
End Class
