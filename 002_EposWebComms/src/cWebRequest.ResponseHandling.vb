' Turns the outcome of a sent HttpWebRequest into fields of cWebRequestResult. HandleResponse
' calls GetResponse. On failure it fills the status code and error text from the server's error
' reply or from the exception, and it always passes the result to SetErrorVars. SetErrorVars maps
' known exception texts to the connection, TLS, SSL, timeout and media-type flags, and triggers
' certificate or TLS handling. HandleResponseHeaders copies the response headers and picks out the
' charset.
Imports System.Net
Imports System.IO
Imports EposDatabase
Imports System.Windows.Forms

Partial Public Class cWebRequest

    ''' <summary>
    ''' With no request, or with an error already recorded by an earlier step, only classification
    ''' runs, so a failed build or upload is never followed by GetResponse. On success, resp holds
    ''' the open response, which the caller must close.
    ''' </summary>
    Private Sub HandleResponse(ByRef resp As HttpWebResponse, ByRef objRet As cWebRequestResult)

        If Me.m_objWebRequest Is Nothing = False Then
            If objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError Then

                ' Every call waits half a second before asking for the response.
                System.Threading.Thread.Sleep(500)

                Try
                    resp = Me.m_objWebRequest.GetResponse()
                Catch ex As System.Net.WebException
                    cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eServerExLog, "In HandleResponse Ex: " + ex.Message)

                    objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError

                    ' ex.Response is Nothing when no reply arrived, as with a refused connection.
                    ' When a reply did arrive, the Using block disposes it once its body has been
                    ' read.
                    Using objResponse As WebResponse = ex.Response

                        Dim obj As HttpWebResponse = Nothing
                        Try
                            ' This conversion fails for a response that is not an HttpWebResponse,
                            ' which leaves obj Nothing and sends control to the exception-message
                            ' branch.
                            obj = objResponse
                        Catch ex2 As Exception
                            obj = Nothing
                        End Try

                        If obj Is Nothing = False Then
                            objRet.m_iStatusCode = obj.StatusCode

                            Dim stream As System.IO.Stream

                            Try
                                stream = objResponse.GetResponseStream()
                            Catch ex3 As Exception
                                cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eServerExLog, "In HandleResponse Ex3: " + ex3.Message)
                                stream = Nothing
                            End Try

                            If stream Is Nothing = False Then
                                Dim objSRdr As StreamReader

                                Try
                                    objSRdr = New StreamReader(stream)
                                Catch ex1 As Exception
                                    objSRdr = Nothing
                                End Try

                                If objSRdr Is Nothing = False Then
                                    Try
                                        ' The server's error body, such as an HTML error page,
                                        ' becomes the error text. Callers such as GetFile and
                                        ' GetSoapData later cut it down to the page body.
                                        objRet.m_szError = objSRdr.ReadToEnd()
                                    Catch ex4 As Exception
                                        objRet.m_szError = String.Empty
                                    End Try
                                    cUtilities.CloseStreamReader(objSRdr)
                                End If

                                Try
                                    stream.Close()
                                    stream.Dispose()
                                Catch ex2 As Exception
                                    cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eServerExLog, "In HandleResponse Ex4: " + ex2.Message)
                                End Try
                                stream = Nothing

                            End If
                        Else
                            objRet.m_szError = ex.Message
                            If ex.InnerException Is Nothing = False Then
                                If ex.InnerException.Message Is Nothing = False Then
                                    objRet.m_szError = objRet.m_szError + " " + ex.InnerException.Message
                                End If
                            End If
                        End If

                    End Using

                    ' An empty or unreadable error body falls back to the exception message.
                    If objRet.m_szError Is Nothing Then
                        objRet.m_szError = ex.Message
                    Else
                        If objRet.m_szError.Length = 0 Then
                            objRet.m_szError = ex.Message
                        End If
                    End If

                Catch ex As Exception
                    cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eServerExLog, "In HandleResponse EX2: " + ex.Message)
                    objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                    objRet.m_szError = ex.Message
                End Try
            End If
        End If

        SetErrorVars(objRet)

    End Sub

    ''' <summary>
    ''' Runs only for results marked eError. Each check is a substring search of the framework's
    ''' English exception text. The searches are case-sensitive except the kept-alive check, which
    ''' lowercases first. One message can set several flags.
    ''' </summary>
    Private Sub SetErrorVars(ByRef objRet As cWebRequestResult)

        If objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError Then

            If objRet.m_szError.IndexOf("Unable to connect to the remote server") > -1 Then
                objRet.m_bConnectError = True
            End If

            ' The two longer send messages checked below begin with this text, so a match there
            ' also sets the flag here and HandleTLS runs twice.
            If objRet.m_szError.IndexOf("The underlying connection was closed: An unexpected error occurred on a send") > -1 Then
                objRet.m_bTLSError = True
                cHttpsCerts.HandleTLS()
            End If

            If objRet.m_szError.ToLower.IndexOf("a connection that was expected to be kept alive was closed by the server") > -1 Then
                objRet.m_bServerBreakConnection = True
            End If

            If objRet.m_szError.IndexOf("The underlying connection was closed: An unexpected error occurred on a send. Unable to read data from the transport connection: An existing connection was forcibly closed by the remote host") > -1 Then
                objRet.m_bTLSError = True
                cHttpsCerts.HandleTLS()
            End If

            If objRet.m_szError.IndexOf("The underlying connection was closed: An unexpected error occurred on a send. Authentication failed because the remote party has closed the transport stream") > -1 Then
                objRet.m_bTLSError = True
                cHttpsCerts.HandleTLS()
            End If

            If objRet.m_szError.IndexOf("The underlying connection was closed: An unexpected error occurred on a receive. The client and server cannot communicate, because they do not possess a common algorithm") > -1 Then
                objRet.m_bTLSError = True
                cHttpsCerts.HandleTLS()
            End If

            If objRet.m_szError.IndexOf("The operation has timed out") > -1 Then
                objRet.m_bTimeOut = True
            End If

            ' Only this certificate-trust failure calls HandleCert; the other TLS texts call
            ' HandleTLS.
            If objRet.m_szError.IndexOf("Could not establish trust relationship for the SSL/TLS secure channel") > -1 Then
                objRet.m_bSSLError = True
                cHttpsCerts.HandleCert()
            End If

            If objRet.m_szError.IndexOf("Unsupported Media Type") > -1 Then
                objRet.m_bUnsupportedContentType = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Resets m_szResponseContent, then copies every header into m_objResponseHeaders. That
    ''' collection is created on the first header and stays Nothing when the response has none. For
    ''' "Content-Type: text/xml; charset=utf-8", the parts "text/xml" and "charset=utf-8" are each
    ''' split on "=". Only the second has two pieces, so m_szResponseContent becomes "utf-8". The
    ''' header name and "charset" must match case exactly.
    ''' </summary>
    Private Sub HandleResponseHeaders(ByVal resp As HttpWebResponse, ByRef objRet As cWebRequestResult)

        objRet.m_szResponseContent = String.Empty

        If resp Is Nothing = False Then
            If resp.Headers Is Nothing = False Then

                For Each szH As String In resp.Headers.Keys
                    If objRet.m_objResponseHeaders Is Nothing Then
                        objRet.m_objResponseHeaders = New EposWebComms.cWebRequest.cHeaderInfo()
                    End If
                    Dim szVal As String = resp.Headers(szH)
                    objRet.m_objResponseHeaders.AddHeader(szH, szVal)

                    If szH = "Content-Type" Then

                        Dim arrCType As String() = szVal.Split(";")

                        If arrCType Is Nothing = False Then

                            For Each szVal2 As String In arrCType
                                Dim arrData As String() = Trim(szVal2).Split("=")
                                If arrData Is Nothing = False Then
                                    If arrData.Length = 2 Then
                                        Dim szData As String = arrData(0)
                                        Select Case szData
                                            Case "charset"
                                                objRet.m_szResponseContent = arrData(1)
                                        End Select
                                    End If
                                End If
                            Next

                        End If

                    End If
                Next
            End If
        End If
    End Sub


End Class
