Imports EposWebComms

''' <summary>
''' OAuth access tokens for the services the till calls: SetCredentials names the service and its
''' keys, GetAccessToken fetches a token from the service's token address (kept until it expires),
''' and the Make...Request calls send requests under it, relative to the service's address.
''' </summary>
Public Class cOAuth

    Public Class cAccessTokenDetails
        Public m_bError As Boolean
        Public m_bTimeOut As Boolean
        Public m_szError As String = String.Empty
    End Class

    Private ReadOnly m_objWebRequest As cWebRequest
    Private m_szScope As String = String.Empty
    Private m_szClientID As String = String.Empty
    Private m_szSecret As String = String.Empty
    Private m_szBaseURL As String = String.Empty
    Private m_szSecondSecret As String = String.Empty
    Private m_szTokenPath As String = String.Empty
    Private m_szToken As String = String.Empty
    Private m_dtTokenExpires As Date = Date.MinValue

    ''' <summary>Seconds each request may take.</summary>
    Public Property TimeOut As Integer
        Get
            Return m_objWebRequest.TimeOutSeconds
        End Get
        Set(value As Integer)
            If value > 0 Then m_objWebRequest.TimeOutSeconds = value
        End Set
    End Property

    Public Sub New(ByVal szAppPath As String, ByVal szVersionString As String)
        m_objWebRequest = New cWebRequest(szAppPath, szVersionString)
    End Sub

    ''' <summary>
    ''' The service (its address) and the keys its token is asked for with; a change drops the
    ''' token held.
    ''' </summary>
    Public Sub SetCredentials(ByVal szScope As String, ByVal szClientID As String, ByVal szSecret As String, ByVal szBaseURL As String, ByVal szSecondSecret As String, ByVal szTokenPath As String)
        Dim szBase As String = EposDatabase.cUtilities.StringtoString(szBaseURL).TrimEnd("/"c) & "/"
        If szScope <> m_szScope OrElse szClientID <> m_szClientID OrElse szSecret <> m_szSecret OrElse szBase <> m_szBaseURL OrElse szSecondSecret <> m_szSecondSecret OrElse szTokenPath <> m_szTokenPath Then
            m_szToken = String.Empty
            m_dtTokenExpires = Date.MinValue
        End If
        m_szScope = EposDatabase.cUtilities.StringtoString(szScope)
        m_szClientID = EposDatabase.cUtilities.StringtoString(szClientID)
        m_szSecret = EposDatabase.cUtilities.StringtoString(szSecret)
        m_szBaseURL = szBase
        m_szSecondSecret = EposDatabase.cUtilities.StringtoString(szSecondSecret)
        m_szTokenPath = EposDatabase.cUtilities.StringtoString(szTokenPath).TrimStart("/"c)
    End Sub

    ''' <summary>
    ''' The token held while it lasts, else a new one: the scope and keys are posted as a form to
    ''' the token address and the reply's access_token (and expires_in, seconds) kept.
    ''' </summary>
    Public Function GetAccessToken() As cAccessTokenDetails
        Dim objResult As New cAccessTokenDetails
        If m_szToken.Length > 0 AndAlso Now < m_dtTokenExpires Then Return objResult
        Dim szBody As String = m_szScope & "&grant_type=client_credentials&client_id=" & Uri.EscapeDataString(m_szClientID) & "&client_secret=" & Uri.EscapeDataString(m_szSecret) & "&secret=" & Uri.EscapeDataString(m_szSecondSecret)
        Dim objReply As cWebRequest.cWebRequestResult = m_objWebRequest.DoPostRequest(m_szBaseURL & m_szTokenPath, New cWebRequest.cHeaderInfo, szBody, "application/x-www-form-urlencoded", "application/json")
        If objReply.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objResult.m_bError = True
            objResult.m_bTimeOut = objReply.m_bTimeOut
            objResult.m_szError = objReply.m_szError
            Return objResult
        End If
        Dim objJSON As New EposDatabase.cSimpleJSONRead(objReply.m_szData)
        m_szToken = objJSON.GetString("access_token")
        If m_szToken.Length = 0 Then
            objResult.m_bError = True
            objResult.m_szError = "No Access Token"
            Return objResult
        End If
        Dim iSeconds As Integer = objJSON.GetInteger("expires_in")
        ' A minute is kept in hand so a token is not used as it runs out.
        m_dtTokenExpires = Now.AddSeconds(If(iSeconds > 60, iSeconds - 60, 300))
        Return objResult
    End Function

    ''' <summary>The headers of a request: the token, fetched first when none is held.</summary>
    Private Function Headers(ByRef objFailed As cWebRequest.cWebRequestResult) As cWebRequest.cHeaderInfo
        Dim objToken As cAccessTokenDetails = GetAccessToken()
        If objToken.m_bError Then
            objFailed = New cWebRequest.cWebRequestResult With {.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError, .m_szError = objToken.m_szError, .m_bTimeOut = objToken.m_bTimeOut}
            Return Nothing
        End If
        Dim objHeaders As New cWebRequest.cHeaderInfo
        objHeaders.AddHeader("Authorization", "Bearer " & m_szToken)
        Return objHeaders
    End Function

    Private Sub LogReply(ByVal szAppPath As String, ByVal eLogType As EposDatabase.cLog.eLogType, ByVal szMethod As String, ByVal szPath As String, ByVal objReply As cWebRequest.cWebRequestResult)
        EposDatabase.cLog.Log(szAppPath, eLogType, "OAuth " & szMethod & " " & szPath & If(objReply.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError, " Error: " & objReply.m_szError, " OK"))
    End Sub

    ''' <summary>GETs szPath (from the service's address); szAccept the content wanted ("" any).</summary>
    Public Function MakeGetRequest(ByVal szAppPath As String, ByVal szPath As String, ByVal szAccept As String, ByVal eLogType As EposDatabase.cLog.eLogType) As cWebRequest.cWebRequestResult
        Dim objReply As cWebRequest.cWebRequestResult = Nothing
        Dim objHeaders As cWebRequest.cHeaderInfo = Headers(objReply)
        If objHeaders IsNot Nothing Then objReply = m_objWebRequest.DoGETRequest(m_szBaseURL & szPath, objHeaders, String.Empty, szAccept)
        LogReply(szAppPath, eLogType, "GET", szPath, objReply)
        Return objReply
    End Function

    Public Function MakePOSTRequest(ByVal szAppPath As String, ByVal szPath As String, ByVal szData As String, ByVal szContentType As String, ByVal eLogType As EposDatabase.cLog.eLogType) As cWebRequest.cWebRequestResult
        Dim objReply As cWebRequest.cWebRequestResult = Nothing
        Dim objHeaders As cWebRequest.cHeaderInfo = Headers(objReply)
        If objHeaders IsNot Nothing Then objReply = m_objWebRequest.DoPostRequest(m_szBaseURL & szPath, objHeaders, szData, szContentType)
        LogReply(szAppPath, eLogType, "POST", szPath, objReply)
        Return objReply
    End Function

    ''' <summary>PUTs objData (a value, an enum as its number) as JSON to szPath.</summary>
    Public Function MakePUTRequest(ByVal szAppPath As String, ByVal szPath As String, ByVal objData As Object, ByVal eLogType As EposDatabase.cLog.eLogType) As cWebRequest.cWebRequestResult
        Dim szData As String = If(objData Is Nothing, String.Empty, If(TypeOf objData Is [Enum], CInt(objData).ToString, CStr(objData)))
        Dim objReply As cWebRequest.cWebRequestResult = Nothing
        Dim objHeaders As cWebRequest.cHeaderInfo = Headers(objReply)
        If objHeaders IsNot Nothing Then objReply = m_objWebRequest.DoPUTRequest(m_szBaseURL & szPath, objHeaders, szData, "application/json; charset=utf-8", "application/json")
        LogReply(szAppPath, eLogType, "PUT", szPath, objReply)
        Return objReply
    End Function

End Class
