Imports System.Net

Namespace SoapApis

    ''' <summary>
    ''' The proxy server the till's web calls go through, as the proxy interface sets it up. InitProxy
    ''' builds it once at start-up; GetProxy hands it to each web-service client. The result is also
    ''' a web proxy itself, so it can be set straight onto a client's Proxy.
    ''' </summary>
    Public Class cProxy

        Private Shared m_objCurrent As New cGetProxyResult

        Public Class cGetProxyResult
            Implements IWebProxy

            Public m_bDisableKeepAliveOnWebServices As Boolean
            Public m_bOK As Boolean
            Public m_bSendDataInChunksOnWebServices As Boolean
            ''' <summary>
            ''' The proxy to use; Nothing goes direct.
            ''' </summary>
            Public m_objProxy As IWebProxy

            Public Property Credentials() As ICredentials Implements IWebProxy.Credentials
                Get
                    If m_objProxy Is Nothing Then Return Nothing
                    Return m_objProxy.Credentials
                End Get
                Set(ByVal value As ICredentials)
                    If m_objProxy IsNot Nothing Then m_objProxy.Credentials = value
                End Set
            End Property

            Public Function GetProxy(ByVal destination As Uri) As Uri Implements IWebProxy.GetProxy
                If m_objProxy Is Nothing Then Return destination
                Return m_objProxy.GetProxy(destination)
            End Function

            Public Function IsBypassed(ByVal host As Uri) As Boolean Implements IWebProxy.IsBypassed
                If m_objProxy Is Nothing Then Return True
                Return m_objProxy.IsBypassed(host)
            End Function
        End Class

        ''' <summary>
        ''' A custom proxy is built from the address, port and credentials (basic authorisation when
        ''' bUseBasicAuth); with bUseDefault the system's proxy and the signed-on user's credentials
        ''' are used; otherwise calls go direct. With bTCPTest the proxy address must answer a TCP
        ''' connect within 5 seconds, else m_bOK is False and calls go direct. The keep-alive and
        ''' chunking choices for web services are kept with it.
        ''' </summary>
        Public Shared Function InitProxy(ByVal bTCPTest As Boolean, ByVal szAddress As String, ByVal iPort As Integer, ByVal szUserName As String, ByVal szPassword As String, ByVal szDomain As String, ByVal bBypassLocal As Boolean, ByVal bUseCustom As Boolean, ByVal bUseDefault As Boolean, ByVal bUseBasicAuth As Boolean, ByVal bDisableKeepAlive As Boolean, ByVal bSendInChunks As Boolean) As cGetProxyResult
            Dim objResult As New cGetProxyResult
            objResult.m_bDisableKeepAliveOnWebServices = bDisableKeepAlive
            objResult.m_bSendDataInChunksOnWebServices = bSendInChunks

            Try
                If bUseCustom AndAlso Not String.IsNullOrEmpty(szAddress) Then
                    Dim objProxy As WebProxy
                    If szAddress.ToLower.StartsWith("http") Then
                        objProxy = New WebProxy(New Uri(If(iPort > 0, szAddress & ":" & iPort, szAddress)))
                    ElseIf iPort > 0 Then
                        objProxy = New WebProxy(szAddress, iPort)
                    Else
                        objProxy = New WebProxy(szAddress)
                    End If
                    If Not String.IsNullOrEmpty(szUserName) OrElse Not String.IsNullOrEmpty(szPassword) Then
                        Dim objCreds As New NetworkCredential(szUserName, szPassword, szDomain)
                        If bUseBasicAuth Then
                            Dim objCache As New CredentialCache
                            objCache.Add(objProxy.Address, "Basic", objCreds)
                            objProxy.Credentials = objCache
                        Else
                            objProxy.Credentials = objCreds
                        End If
                    Else
                        objProxy.UseDefaultCredentials = True
                    End If
                    objProxy.BypassProxyOnLocal = bBypassLocal
                    objResult.m_objProxy = objProxy
                    objResult.m_bOK = True

                    If bTCPTest Then objResult.m_bOK = ProxyAnswers(objProxy.Address.Host, objProxy.Address.Port)
                    If objResult.m_bOK = False Then objResult.m_objProxy = Nothing
                ElseIf bUseDefault Then
                    Dim objProxy As IWebProxy = WebRequest.GetSystemWebProxy()
                    objProxy.Credentials = CredentialCache.DefaultCredentials
                    objResult.m_objProxy = objProxy
                    objResult.m_bOK = True
                End If
            Catch ex As Exception
                objResult.m_objProxy = Nothing
                objResult.m_bOK = False
            End Try

            m_objCurrent = objResult
            Return objResult
        End Function

        ''' <summary>
        ''' The proxy set up by InitProxy (m_bOK False and no proxy before that).
        ''' </summary>
        Public Shared Function GetProxy(ByVal objThisEcr As EposDatabase.cECRRec) As cGetProxyResult
            Return m_objCurrent
        End Function

        Private Shared Function ProxyAnswers(ByVal szHost As String, ByVal iPort As Integer) As Boolean
            Using objClient As New Sockets.TcpClient
                Try
                    Dim objWait As IAsyncResult = objClient.BeginConnect(szHost, iPort, Nothing, Nothing)
                    If objWait.AsyncWaitHandle.WaitOne(TimeSpan.FromSeconds(5), False) Then
                        objClient.EndConnect(objWait)
                        Return objClient.Connected
                    End If
                Catch ex As Exception
                End Try
            End Using
            Return False
        End Function

    End Class

End Namespace
