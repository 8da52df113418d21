Imports Newtonsoft.Json.Linq

''' <summary>
''' The Givex client: each request is posted as a JSON-RPC 2.0 call over HTTPS to the host's
''' addresses in turn (the next one when one can't be reached): method the request's transaction,
''' params the language, a transaction code, the user and password, the card and the amount or
''' points. The host's reply fills the request (its "result" object: ResultCode, TransactionReference,
''' CertificateBalance, PointsBalance, PointsAdded, AmountRedeemed, ExpiryDate, AuthCode), and the
''' request with its reply is kept as ReplyData, which DecodeClass reads back for reprints.
''' </summary>
Partial Public Class cGivexComms

    Private ReadOnly m_arrConnections As New List(Of cGivexAddress)
    Private ReadOnly m_eLanguage As eLanguage
    Private ReadOnly m_szVersion As String
    Private Shared m_lTransCode As Long = Date.Now.Ticks Mod 1000000000L

    Public Property UserID As String
    Public Property Password As String
    Public Property GivexGiftCardDescription As String
    Public Property LoyaltyCardDescription As String
    Public Property IgnoreSSLErrors As Boolean
    Public Property AppPath As String
    Public Property CompanyCode As String = String.Empty
    Public Property LocationCode As String = String.Empty
    Public Property CommsType As Integer
    ''' <summary>Card numbers may hold letters (else only their digits are sent).</summary>
    Public Property GivexAlphaNumeric As Boolean

    Private Shared ReadOnly m_objJsonTypes As New Newtonsoft.Json.JsonSerializerSettings With {.TypeNameHandling = Newtonsoft.Json.TypeNameHandling.Objects}

    ''' <summary>An instance that only reads back the replies kept on sale lines (DecodeClass): no account, no connection.</summary>
    Public Sub New()
        MyClass.New(String.Empty, String.Empty, eLanguage.English, String.Empty, String.Empty, False, String.Empty, String.Empty)
    End Sub

    Public Sub New(ByVal szUserID As String, ByVal szPassword As String, ByVal eLang As eLanguage, ByVal szGiftCardDescription As String, ByVal szLoyaltyDescription As String, ByVal bIgnoreSSLErrors As Boolean, ByVal szAppPath As String, ByVal szVersion As String)
        UserID = szUserID
        Password = szPassword
        m_eLanguage = eLang
        GivexGiftCardDescription = szGiftCardDescription
        LoyaltyCardDescription = szLoyaltyDescription
        IgnoreSSLErrors = bIgnoreSSLErrors
        AppPath = szAppPath
        m_szVersion = szVersion
    End Sub

    Partial Public Class cGivexAddress
        Public ReadOnly m_szURL As String
        Public ReadOnly m_iPort As Integer
        Public ReadOnly m_iConnectTimeout As Integer
        Public ReadOnly m_iReadTimeout As Integer

        Public Sub New(ByVal szURL As String, ByVal iPort As Integer, ByVal iConnectTimeout As Integer, ByVal iReadTimeout As Integer)
            m_szURL = szURL
            m_iPort = iPort
            m_iConnectTimeout = iConnectTimeout
            m_iReadTimeout = iReadTimeout
        End Sub

        Public ReadOnly Property Uri As String
            Get
                Dim szURL As String = If(m_szURL.Contains("://"), m_szURL, "https://" & m_szURL)
                If m_iPort <= 0 Then Return szURL
                Dim objBuilder As New UriBuilder(szURL) With {.Port = m_iPort}
                Return objBuilder.Uri.ToString()
            End Get
        End Property
    End Class

    Partial Public Class cMakeRequestResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    Public Sub AddConnection(ByVal objAddress As cGivexAddress)
        m_arrConnections.Add(objAddress)
    End Sub

    Public Sub ClearConnections()
        m_arrConnections.Clear()
    End Sub

    Public ReadOnly Property Connections As Integer
        Get
            Return m_arrConnections.Count
        End Get
    End Property

    ''' <summary>Sends the request to the host and fills it from the reply; m_bError with the reason when no host answered or the host refused it.</summary>
    Public Function MakeRequest(ByVal objRequest As cGivexBase) As cMakeRequestResult
        Dim objRet As New cMakeRequestResult
        If m_arrConnections.Count = 0 Then Return New cMakeRequestResult With {.m_bError = True, .m_szError = cUsrTxt.Txt("No Valid Connection Details")}
        Dim szCard As String = cUtilities.StringtoString(objRequest.CardNo)
        If Not GivexAlphaNumeric Then szCard = New String(szCard.Where(Function(c) Char.IsDigit(c)).ToArray())
        objRequest.TransCode = CStr(Threading.Interlocked.Increment(m_lTransCode))
        Dim objCall As New JObject From {{"jsonrpc", "2.0"}, {"id", objRequest.TransCode}, {"method", objRequest.TransType.ToString()},
            {"params", New JArray(m_eLanguage.ToString(), objRequest.TransCode, UserID, Password, szCard, objRequest.RequestValue, LocationCode, CompanyCode, m_szVersion)}}
        For Each objAddress As cGivexAddress In m_arrConnections
            Dim szReply As String = Post(objAddress, objCall.ToString(Newtonsoft.Json.Formatting.None), objRet)
            If szReply Is Nothing Then Continue For
            Try
                Dim objReply As JObject = JObject.Parse(szReply)
                If objReply("error") IsNot Nothing AndAlso objReply("error").Type <> JTokenType.Null Then
                    objRet.m_bError = True
                    objRet.m_szError = cJSONDecoderEx.TokenText(If(objReply("error")("message"), objReply("error")))
                Else
                    objRequest.TakeReply(TryCast(objReply("result"), JObject))
                    objRet.m_bError = objRequest.ResultCode <> "0"
                    objRet.m_szError = If(objRet.m_bError, cUsrTxt.Txt("Givex Result") & " " & objRequest.ResultCode, String.Empty)
                End If
            Catch ex As Newtonsoft.Json.JsonException
                objRet.m_bError = True
                objRet.m_szError = ex.Message
            End Try
            objRequest.ReplyData = Newtonsoft.Json.JsonConvert.SerializeObject(objRequest, m_objJsonTypes)
            cLog.Log(AppPath, cLog.eLogType.eCards, "Givex " & objCall("method").ToString() & " " & objAddress.Uri & If(objRet.m_bError, " Error: " & objRet.m_szError, " OK"))
            Return objRet
        Next
        Return objRet
    End Function

    ''' <summary>The host's reply, or Nothing (with the reason in objRet) when the address can't be reached.</summary>
    Private Function Post(ByVal objAddress As cGivexAddress, ByVal szBody As String, ByVal objRet As cMakeRequestResult) As String
        Try
            Dim objRequest As Net.HttpWebRequest = CType(Net.WebRequest.Create(objAddress.Uri), Net.HttpWebRequest)
            objRequest.Method = "POST"
            objRequest.ContentType = "application/json"
            objRequest.Timeout = Math.Max(1, objAddress.m_iConnectTimeout) * 1000
            objRequest.ReadWriteTimeout = Math.Max(1, objAddress.m_iReadTimeout) * 1000
            If IgnoreSSLErrors Then objRequest.ServerCertificateValidationCallback = Function(s, c, ch, e) True
            Dim arrBody() As Byte = System.Text.Encoding.UTF8.GetBytes(szBody)
            Using objStream As IO.Stream = objRequest.GetRequestStream()
                objStream.Write(arrBody, 0, arrBody.Length)
            End Using
            Using objResponse As Net.WebResponse = objRequest.GetResponse(), objReader As New IO.StreamReader(objResponse.GetResponseStream())
                Return objReader.ReadToEnd()
            End Using
        Catch ex As Exception
            objRet.m_bError = True
            objRet.m_szError = ex.Message
            cLog.Log(AppPath, cLog.eLogType.eCards, "Givex " & objAddress.Uri & " Failed: " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>The request (of its own kind) a ReplyData text holds, or Nothing.</summary>
    Public Function DecodeClass(ByVal szReplyData As String) As cGivexBase
        Try
            Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of cGivexBase)(szReplyData, m_objJsonTypes)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class
