' Shares one bearer token across all instances and uses it to send JSON REST requests with
' retries. Callers fill the public credential fields, call GetToken with the service settings, and
' pass the returned token to MakePOSTRequest, MakeGetRequest or MakeDeleteRequest. GetToken posts
' the credentials to the token endpoint and writes the outcome into the Shared m_objToken. Each
' request method attaches the token as an Authorization header and fails at once if the token
' holds an error. On a 401 reply it calls GetToken again and resends with the refreshed header.
Imports EposComms, EposWebComms, EposDatabase

Public Class cWebServiceBase

  ''' <summary>
  ''' Must not be Nothing: GetToken reads the Length of the company code, user name and password,
  ''' and fetches a token only when all three are non-empty.
  ''' </summary>
  Public m_szCompanyCode As String = String.Empty
  Public m_szUserName As String = String.Empty
  Public m_szVersionString As String = String.Empty
  Public m_szPassword As String = String.Empty
  Public m_szLocation As String = String.Empty
  Public m_szAppPath As String = String.Empty
  ''' <summary>
  ''' Holds the raw error text of the most recent failed request or token call; GetToken clears it
  ''' at the start of each attempt, but the request methods do not.
  ''' </summary>
  Public m_szLastException As String = String.Empty

  ''' <summary>
  ''' Shared, so one token object serves every instance in the process, and GetToken and the request
  ''' methods all read and change that same object.
  ''' </summary>
  Public Shared m_objToken As cTokenResult = New cTokenResult

  Public Function GetToken(ByVal objServiceRes As cSetupServiceResult) As cTokenResult

    ' A token is requested only when all three credentials are present and NeedToken on the cached
    ' token returns True for them; otherwise the cached object is returned untouched.
    If m_szCompanyCode.Length > 0 AndAlso m_szUserName.Length > 0 AndAlso m_szPassword.Length > 0 AndAlso m_objToken.NeedToken(m_szCompanyCode, m_szUserName, m_szPassword) Then
      Dim objReq As cWebRequest = New cWebRequest(m_szAppPath, m_szVersionString)
      Dim szResult As String
      ' Up to three attempts, but only a reply whose error text is exactly the timeout message
      ' loops again; success or any other error ends the loop.
      For iRetryCount As Integer = 1 To 3
        m_szLastException = String.Empty
        Dim szURI As String = objServiceRes.m_szBaseURL & "token?companycode=" & Uri.EscapeDataString(m_szCompanyCode) & "&username=" & Uri.EscapeDataString(m_szUserName) & "&password=" & Uri.EscapeDataString(m_szPassword)
        ' Logs the same URL with the password replaced by ***, so the two strings must be kept in
        ' step when the URL changes.
        cLog.Log(m_szAppPath, cLog.eLogType.RestFulClientHTTP, "POST: " & objServiceRes.m_szBaseURL & "token?companycode=" & Uri.EscapeDataString(m_szCompanyCode) & "&username=" & Uri.EscapeDataString(m_szUserName) & "&password=***")

        ' The token call sends no header and an empty body; the credentials travel only in the
        ' query string, each escaped with Uri.EscapeDataString.
        Dim objResult As EposWebComms.cWebRequest.cWebRequestResult = objReq.DoPostRequest(szURI, Nothing, String.Empty, "application/json", "application/json")
        If objResult.m_bTLSError Then
          cHttpsCerts.HandleTLS()
        End If
        If objResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
          cLog.Log(m_szAppPath, cLog.eLogType.RestFulClientHTTP, "RESULT: ERROR " & objResult.m_szError & " STATUS: " & objResult.m_iStatusCode)
          m_szLastException = objResult.m_szError
          ' Clearing the token and setting m_bError makes every request method return a 401 result
          ' without network traffic until a later GetToken succeeds.
          m_objToken.m_szError = objResult.m_szError
          m_objToken.m_bError = True
          m_objToken.m_szToken = String.Empty

          Dim objJSON As cSimpleJSONRead = New cSimpleJSONRead(objResult.m_szError)
          ' If the error text is JSON with a non-empty title, that title replaces the raw text in
          ' m_objToken.m_szError, so {"title":"Invalid user"} gives Invalid user, while
          ' m_szLastException keeps the full text.
          Dim sTitle As String = objJSON.GetString("title")

          If sTitle.Length > 0 Then
            m_objToken.m_szError = sTitle
          End If

          If objResult.m_szError = "The operation has timed out" Then
            ' A timeout waits 200 ms and tries again, so three timeouts spend 600 ms asleep and
            ' leave the token in its error state.
            Threading.Thread.Sleep(200)
          Else
            ' A 401 and any other error both leave the loop at once; only a timeout is retried.
            If objResult.m_iStatusCode = Net.HttpStatusCode.Unauthorized Then
              Exit For
            Else
              Exit For
            End If
          End If
        Else
          cLog.Log(m_szAppPath, cLog.eLogType.RestFulClientHTTP, "RESULT: OK    (token received)")
          szResult = objResult.m_szData
          ' Removes one surrounding double quote at each end, so a JSON string reply "abc123" is
          ' stored as abc123; Mid is one-based, so Mid(s, 2) drops the first character.
          If szResult.StartsWith("""") Then
            szResult = Mid(szResult, 2)
          End If
          If szResult.EndsWith("""") Then
            szResult = Mid(szResult, 1, szResult.Length - 1)
          End If
          m_objToken.m_szCompanyCode = m_szCompanyCode
          m_objToken.m_szPassword = m_szPassword
          m_objToken.m_szUserName = m_szUserName
          m_objToken.m_szToken = szResult
          m_objToken.m_szError = String.Empty
          m_objToken.m_bError = False
          Exit For
        End If
      Next
    End If

    ' Returns the shared object even when nothing was fetched, so it may hold an earlier token, an
    ' error, or empty values.
    Return m_objToken
  End Function

  Public Function MakePOSTRequest(ByVal szURL As String, ByVal szDataToPost As String, ByVal objToken As cTokenResult, ByVal objServiceRes As cSetupServiceResult) As EposWebComms.cWebRequest.cWebRequestResult
    Dim objHeader As EposWebComms.cWebRequest.cHeaderInfo = MakeTokenHeader(objToken)
    Dim objReq As cWebRequest = New cWebRequest(m_szAppPath, m_szVersionString)
    Dim objResult As EposWebComms.cWebRequest.cWebRequestResult = Nothing
    Dim iTries As Integer = 0
    Dim bExit As Boolean = False

    ' Only a positive m_iTimeOutSeconds overrides cWebRequest's timeout; MakeGetRequest and
    ' MakeDeleteRequest do not apply it.
    If objServiceRes.m_iTimeOutSeconds > 0 Then
      objReq.TimeOutSeconds = objServiceRes.m_iTimeOutSeconds
    End If

    ' A token already in error short-circuits: the returned result copies its error text with
    ' status 401, and no request is sent.
    If objToken IsNot Nothing AndAlso objToken.m_bError Then
      objResult = New EposWebComms.cWebRequest.cWebRequestResult
      objResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError
      objResult.m_szError = objToken.m_szError
      objResult.m_iStatusCode = Net.HttpStatusCode.Unauthorized
      Return objResult
    End If

    ' iTries counts token refreshes after a 401 and repeats after a closed connection, at most
    ' two in all. The body runs at least once, so the returned result is never
    ' Nothing.
    While iTries < 2 AndAlso Not bExit
      cLog.Log(m_szAppPath, cLog.eLogType.RestFulClientHTTP, "POST: " & szURL & " DATA: " & szDataToPost)
      objResult = objReq.DoPostRequest(szURL, objHeader, szDataToPost, "application/json", "application/json")
      If objResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
        cLog.Log(m_szAppPath, cLog.eLogType.RestFulClientHTTP, "RESULT: ERROR " & objResult.m_szError & " STATUS: " & objResult.m_iStatusCode)
        m_szLastException = objResult.m_szError
        If objResult.m_iStatusCode = Net.HttpStatusCode.Unauthorized Then
          If objToken IsNot Nothing Then
            ' The refreshed header is built from the shared m_objToken, not from objToken, and
            ' iTries still rises when GetToken fetched nothing new because NeedToken returned
            ' False.
            GetToken(objServiceRes)
            If m_objToken.m_szToken.Length > 0 Then
              objHeader = New EposWebComms.cWebRequest.cHeaderInfo
              objHeader.AddHeader("Authorization", "Bearer " & m_objToken.m_szToken)
            Else
              bExit = True
            End If
            iTries += 1
          Else
            bExit = True
          End If
        Else
          ' Any error other than a 401 ends the loop unless its text contains the
          ' closed-connection message; for example, a closed connection (iTries 1) followed by a
          ' 401 (refresh, iTries 2) returns that 401 result without resending.
          If objResult.m_szError.IndexOf("The underlying connection was closed") <= -1 Then
            bExit = True
          Else
            iTries += 1
          End If
        End If
      Else
        cLog.Log(m_szAppPath, cLog.eLogType.RestFulClientHTTP, "RESULT: OK    " & objResult.m_szData)
        bExit = True
      End If
    End While
    Return objResult
  End Function

  Private Function MakeTokenHeader(ByVal objToken As cTokenResult) As EposWebComms.cWebRequest.cHeaderInfo
    Dim objHeader As EposWebComms.cWebRequest.cHeaderInfo = Nothing
    ' A token object whose m_szToken is empty yields Nothing rather than a header with an empty
    ' Bearer value.
    If objToken IsNot Nothing AndAlso objToken.m_szToken.Length > 0 Then
      objHeader = New EposWebComms.cWebRequest.cHeaderInfo
      objHeader.AddHeader("Authorization", "Bearer " & objToken.m_szToken)
    End If
    Return objHeader
  End Function

  Public Function MakeGetRequest(ByVal szURL As String, ByVal objToken As cTokenResult, ByVal objServiceRes As cSetupServiceResult) As EposWebComms.cWebRequest.cWebRequestResult
    Dim objHeader As EposWebComms.cWebRequest.cHeaderInfo = MakeTokenHeader(objToken)
    Dim objReq As cWebRequest = New cWebRequest(m_szAppPath, m_szVersionString)
    Dim objResult As EposWebComms.cWebRequest.cWebRequestResult = Nothing
    Dim iTries As Integer = 0
    Dim bExit As Boolean = False

    If objToken IsNot Nothing AndAlso objToken.m_bError Then
      objResult = New EposWebComms.cWebRequest.cWebRequestResult
      objResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError
      objResult.m_szError = objToken.m_szError
      objResult.m_iStatusCode = Net.HttpStatusCode.Unauthorized
      Return objResult
    End If

    While iTries < 2 AndAlso Not bExit
      cLog.Log(m_szAppPath, cLog.eLogType.RestFulClientHTTP, "GET: " & szURL)
      objResult = objReq.DoGETRequest(szURL, objHeader, "application/json", "application/json")
      If objResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
        cLog.Log(m_szAppPath, cLog.eLogType.RestFulClientHTTP, "RESULT: ERROR " & objResult.m_szError & " STATUS: " & objResult.m_iStatusCode)
        m_szLastException = objResult.m_szError
        If objResult.m_iStatusCode = Net.HttpStatusCode.Unauthorized Then
          If objToken IsNot Nothing Then
            GetToken(objServiceRes)
            If m_objToken.m_szToken.Length > 0 Then
              objHeader = New EposWebComms.cWebRequest.cHeaderInfo
              objHeader.AddHeader("Authorization", "Bearer " & m_objToken.m_szToken)
            Else
              bExit = True
            End If
            iTries += 1
          Else
            bExit = True
          End If
        Else
          If objResult.m_szError.IndexOf("The underlying connection was closed") <= -1 Then
            bExit = True
          Else
            iTries += 1
          End If
        End If
      Else
        cLog.Log(m_szAppPath, cLog.eLogType.RestFulClientHTTP, "RESULT: OK    " & objResult.m_szData)
        bExit = True
      End If
    End While
    Return objResult
  End Function

  Public Function MakeDeleteRequest(ByVal szURL As String, ByVal objToken As cTokenResult, ByVal objServiceRes As cSetupServiceResult) As EposWebComms.cWebRequest.cWebRequestResult
    Dim objHeader As EposWebComms.cWebRequest.cHeaderInfo = MakeTokenHeader(objToken)
    Dim objReq As cWebRequest = New cWebRequest(m_szAppPath, m_szVersionString)
    Dim objResult As EposWebComms.cWebRequest.cWebRequestResult = Nothing
    Dim iTries As Integer = 0
    Dim bExit As Boolean = False

    If objToken IsNot Nothing AndAlso objToken.m_bError Then
      objResult = New EposWebComms.cWebRequest.cWebRequestResult
      objResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError
      objResult.m_szError = objToken.m_szError
      objResult.m_iStatusCode = Net.HttpStatusCode.Unauthorized
      Return objResult
    End If

    While iTries < 2 AndAlso Not bExit
      cLog.Log(m_szAppPath, cLog.eLogType.RestFulClientHTTP, "DELETE: " & szURL)
      objResult = objReq.DoDELETERequest(szURL, objHeader, "application/json", "application/json")
      If objResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
        cLog.Log(m_szAppPath, cLog.eLogType.RestFulClientHTTP, "RESULT: ERROR " & objResult.m_szError & " STATUS: " & objResult.m_iStatusCode)
        m_szLastException = objResult.m_szError
        If objResult.m_iStatusCode = Net.HttpStatusCode.Unauthorized Then
          If objToken IsNot Nothing Then
            GetToken(objServiceRes)
            If m_objToken.m_szToken.Length > 0 Then
              objHeader = New EposWebComms.cWebRequest.cHeaderInfo
              objHeader.AddHeader("Authorization", "Bearer " & m_objToken.m_szToken)
            Else
              bExit = True
            End If
            iTries += 1
          Else
            bExit = True
          End If
        Else
          If objResult.m_szError.IndexOf("The underlying connection was closed") <= -1 Then
            bExit = True
          Else
            iTries += 1
          End If
        End If
      Else
        cLog.Log(m_szAppPath, cLog.eLogType.RestFulClientHTTP, "RESULT: OK    " & objResult.m_szData)
        bExit = True
      End If
    End While
    Return objResult
  End Function

End Class
