' Sends a membership service JSON requests over HTTP, all through one web-request object that the
' constructor sets up with location, terminal and timeout. Every call builds the same headers and
' joins its path onto the base URL, then reads the reply with ReplyJson, where a "message" field
' in the reply becomes the error text. A member's sale takes two steps: CreateTransaction writes
' it as one JSON line to a sales file, and SendTransaction later posts that same text. When the
' service names unknown products, SendProductsFromTransaction posts the products taken from that
' text, and the result flags tell the caller what to do next.
Imports Newtonsoft.Json.Linq

''' <summary>
''' Requests to the ThankQ membership system: member details for a scanned card, and the sales
''' of members sent as transactions. The requests are JSON over HTTP to the interface's URL, with
''' its API key in an ApiKey header and its user name and password as basic authorisation (this
''' project's own format): GET members/{card}, POST transactions and POST products.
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
        ''' <summary>
        ''' Set only by SendTransaction and SendProductsFromTransaction, when the web layer reports
        ''' a connect failure or a timeout; CreateTransaction never sets it.
        ''' </summary>
        Public m_bConnectionError As Boolean
        ''' <summary>
        ''' Set only by SendTransaction, and only when the reply's unknownProducts array holds at
        ''' least one entry.
        ''' </summary>
        Public m_bProductError As Boolean
    End Class
    ''' <summary>The member holding a card: the card, their name and their serial and scheme.</summary>
    Public Class cGetMemberDetailsResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_szMembershipCardNumber As String = String.Empty
        Public m_szFirstName As String = String.Empty
        Public m_szLastName As String = String.Empty
        Public m_szSerialNumber As String = String.Empty
        Public m_szSchemeId As String = String.Empty

        Public ReadOnly Property DisplayName As String
            Get
                Return EposDatabase.cUtilities.FormatName(String.Empty, m_szFirstName, m_szLastName)
            End Get
        End Property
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
    ''' <summary>
    ''' Made once in the constructor and shared by every request; Dispose sets it to Nothing, so
    ''' requests belong before Dispose.
    ''' </summary>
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
        ' Terminal is set only when an ECR is given, but CreateTransaction reads m_objThisEcr's
        ' terminal and business date, so it needs one.
        If m_objThisEcr IsNot Nothing Then
            m_objWebRequests.Terminal = m_objThisEcr.EcrNo
        End If
        m_objWebRequests.TimeOutSeconds = m_iTimeOut
    End Sub

    Private Function Headers() As cWebRequest.cHeaderInfo
        Dim objHeaders As New cWebRequest.cHeaderInfo
        objHeaders.AddHeader("ApiKey", m_szAPIKey)
        ' The value is Base64 of the UTF-8 text "user:password"; for user "a" and password "b",
        ' "a:b" encodes as "YTpi". The headers are rebuilt on each call.
        objHeaders.AddHeader("Authorization", "Basic " & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(m_szUserName & ":" & m_szPassword)))
        Return objHeaders
    End Function

    Private Function ServiceURL(ByVal szPath As String) As String
        ' Trailing slashes are trimmed so that exactly one separates base and path: "base/" and
        ' "base//" both give "base/members".
        Return m_szURL.TrimEnd("/"c) & "/" & szPath
    End Function

    ''' <summary>The answer as JSON, or Nothing where it is none (szError then says why).</summary>
    Private Shared Function ReplyJson(ByVal objWebResult As cWebRequest.cWebRequestResult, ByRef szError As String) As JObject
        Dim objReply As JObject = Nothing
        Try
            ' Parsing is tried only when the body, after leading whitespace, starts with "{";
            ' arrays, plain text and malformed JSON all leave Nothing.
            If objWebResult.m_szData.TrimStart.StartsWith("{") Then objReply = JObject.Parse(objWebResult.m_szData)
        Catch ex As Exception
            objReply = Nothing
        End Try
        ' The web layer's error comes first, and a "message" field overrides it whenever present,
        ' even on a successful call.
        szError = objWebResult.m_szError
        If objReply IsNot Nothing AndAlso objReply("message") IsNot Nothing Then szError = CStr(objReply("message"))
        Return objReply
    End Function

    Public Function GetMemberDetails(ByVal szCardNo As String) As cGetMemberDetailsResult
        Dim objResult As New cGetMemberDetailsResult
        ' Escaping keeps spaces or slashes in the card from changing the path: card "12 34" is
        ' requested as "members/12%2034".
        Dim objWebResult As cWebRequest.cWebRequestResult = m_objWebRequests.DoGETRequest(ServiceURL("members/" & Uri.EscapeDataString(szCardNo)), Headers(), String.Empty, "application/json")
        Dim objReply As JObject = ReplyJson(objWebResult, objResult.m_szError)
        ' A failed call or a non-JSON body both count as an error; with no text from either, the
        ' error reads as member not found.
        If objWebResult.m_eErrorCode <> cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError OrElse objReply Is Nothing Then
            objResult.m_bError = True
            If objResult.m_szError.Length = 0 Then objResult.m_szError = cUsrTxt.Txt("Member Not Found")
            Return objResult
        End If
        ' CStr of a missing field gives Nothing, so the If fallback applies; the card number falls
        ' back to the one scanned.
        objResult.m_szMembershipCardNumber = If(CStr(objReply("membershipCardNumber")), szCardNo)
        objResult.m_szFirstName = If(CStr(objReply("firstName")), String.Empty)
        objResult.m_szLastName = If(CStr(objReply("lastName")), String.Empty)
        objResult.m_szSerialNumber = If(CStr(objReply("serialNumber")), String.Empty)
        objResult.m_szSchemeId = If(CStr(objReply("schemeId")), String.Empty)
        Return objResult
    End Function

    ''' <summary>
    ''' Writes the member's sale (its uncorrected items) to the ThankQ sales file, from which the
    ''' file sender sends it with SendTransaction.
    ''' </summary>
    Public Function CreateTransaction(ByVal objMemberLine As cTransItem, ByVal objTrans As cTransaction, ByVal lTransNo As Long) As cSendTransactionResult
        Dim objResult As New cSendTransactionResult
        Dim arrItems As New JArray
        For Each objItem As cTransItem In objTrans.TransItems.Items
            ' Only PLU lines that carry no correction are sent.
            If objItem.LineType = cTransItem.eLineTypes.ePlu AndAlso objItem.CorrectedStatus = cTransItem.eCorrectionType.None Then
                ' The product id is the item's Offset as text, and SendProductsFromTransaction
                ' later reuses that same id.
                arrItems.Add(New JObject From {{"productId", CStr(objItem.Offset)}, {"name", objItem.Description}, {"quantity", objItem.Quantity}, {"value", objItem.TotalValue}})
            End If
        Next
        ' The date is the terminal's business date, not the clock, formatted as yyyy-MM-dd, and
        ' the total is SaleTotal(False).
        Dim objData As New JObject From {{"transactionNo", lTransNo}, {"location", m_szLocationCode}, {"terminal", m_objThisEcr.EcrNo},
                                         {"date", m_objThisEcr.BusinessDate.ToString("yyyy-MM-dd")}, {"membershipCardNumber", objMemberLine.CardNoUsed},
                                         {"serialNumber", objMemberLine.Reference}, {"schemeId", objMemberLine.StringData1},
                                         {"total", objTrans.SaleTotal(False)}, {"items", arrItems}}
        Dim objFileWriter As New cSalesFileWriter(cSalesFileWriter.eNumType.THANKQ, m_szAppPath, m_objThisEcr.BusinessDate, m_objThisEcr.EcrNo, 0, "txt")
        ' AndAlso means WriteLine is tried only after OpenFile succeeds; either failure reports
        ' the writer's LastError.
        If Not (objFileWriter.OpenFile AndAlso objFileWriter.WriteLine(objData.ToString(Newtonsoft.Json.Formatting.None))) Then
            objResult.m_bError = True
            objResult.m_szError = objFileWriter.LastError
        End If
        ' The file is closed whether the write worked or not.
        objFileWriter.CloseFile()
        Return objResult
    End Function

    ''' <summary>
    ''' Sends a transaction CreateTransaction wrote. A refusal naming unknownProducts asks for the
    ''' products to be sent first; no answer at all is a connection error.
    ''' </summary>
    Public Function SendTransaction(ByVal szData As String) As cSendTransactionResult
        Dim objResult As New cSendTransactionResult
        Dim objWebResult As cWebRequest.cWebRequestResult = m_objWebRequests.DoPostRequest(ServiceURL("transactions"), Headers(), szData, "application/json", "application/json")
        Dim objReply As JObject = ReplyJson(objWebResult, objResult.m_szError)
        ' Flags are set only on a failed call, so any reply text that comes with a successful post
        ' is left as m_szError without m_bError.
        If objWebResult.m_eErrorCode <> cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            objResult.m_bError = True
            objResult.m_bConnectionError = objWebResult.m_bConnectError OrElse objWebResult.m_bTimeOut
            ' An empty unknownProducts array leaves m_bProductError False.
            objResult.m_bProductError = objReply IsNot Nothing AndAlso objReply("unknownProducts") IsNot Nothing AndAlso objReply("unknownProducts").HasValues
        End If
        Return objResult
    End Function

    ''' <summary>Sends the products of a transaction CreateTransaction wrote, so the service knows them.</summary>
    Public Function SendProductsFromTransaction(ByVal szData As String) As cSendTransactionResult
        Dim objResult As New cSendTransactionResult
        Dim arrProducts As New JArray
        Try
            ' The saved line is parsed again; bad JSON or a line with no "items" throws, and that
            ' is caught before any request is sent.
            For Each objItem As JToken In JObject.Parse(szData)("items")
                ' Only id and name are copied; quantities and values stay out of the products
                ' post.
                arrProducts.Add(New JObject From {{"productId", objItem("productId")}, {"name", objItem("name")}})
            Next
        Catch ex As Exception
            objResult.m_bError = True
            objResult.m_szError = ex.Message
            Return objResult
        End Try
        Dim objWebResult As cWebRequest.cWebRequestResult = m_objWebRequests.DoPostRequest(ServiceURL("products"), Headers(), New JObject From {{"products", arrProducts}}.ToString(Newtonsoft.Json.Formatting.None), "application/json", "application/json")
        ' The reply is read only to fill the error text.
        ReplyJson(objWebResult, objResult.m_szError)
        objResult.m_bError = objWebResult.m_eErrorCode <> cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError
        ' The connection flag is set from the web result whether or not the call failed.
        objResult.m_bConnectionError = objWebResult.m_bConnectError OrElse objWebResult.m_bTimeOut
        Return objResult
    End Function

#Region "IDisposable Support"
    Private m_bdisposedValue As Boolean = False

    ''' <summary>
    ''' Disposal only drops the shared web request, and m_bdisposedValue makes further calls do
    ''' nothing.
    ''' </summary>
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
