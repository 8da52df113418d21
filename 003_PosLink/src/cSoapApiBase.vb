' Holds the settings and error state shared by the web-service clients. The string properties turn
' a Nothing backing field into an empty string, so callers can read .Length safely. A request
' starts with ClearExceptions. HandleException then sets flags by matching text in the exception
' message and may reduce an HTML error page to its paragraph text. RestRequest chains a setup
' check, the token, a GET or POST and JSON decoding. Encrypt, MakeAuthHeader, DomainFromURL and
' CheckVars are helpers used by the derived clients.
Imports System.Text
Imports EposDatabase
Imports System.Net.WebRequestMethods

''' <summary>
''' Base of the web-service clients: credentials, options and exception flags; the REST token and
''' requests come from cWebServiceBase, whose credential fields the properties here read and set.
''' </summary>
Public Class cSoapServiceBase
    Inherits cWebServiceBase

    ''' <summary>
    ''' Backs both DisableKeepAliveOnWebServices and its inverse, KeepAliveService.
    ''' </summary>
    Private m_bDisableKeepAliveService As Boolean
    ''' <summary>
    ''' A value of zero or below makes WebServiceTimeout report 10.
    ''' </summary>
    Private m_iTimeOutSeconds As Integer
    Private m_bSendChunked As Boolean

    Private m_szComputerID As String
    Private m_szURL As String = String.Empty
    Private m_bExceptionOccured As Boolean = False
    Private m_bMethodNotFoundException As Boolean = False
    Private m_bConnectException As Boolean = False
    Private m_bResolveException As Boolean = False
    Private m_bDNSError As Boolean = False
    Private m_bTimeoutExcepton As Boolean = False
    Private m_bConnectionClosedExcepton As Boolean = False
    Private m_bSSLError As Boolean = False
    Private m_bTLSError As Boolean = False
    Private m_bKeepAliveException As Boolean = False
    Private m_iTerminalNo As Integer
    ''' <summary>
    ''' Returned and replaced by the Proxy property.
    ''' </summary>
    Protected m_objProxy As cProxy.cGetProxyResult = Nothing
    ''' <summary>The log a request class writes to.</summary>
    Protected m_eLogId As cLog.eLogType

    Public Sub New()
    End Sub

    ''' <summary>
    ''' DES-encrypts the UTF-8 text and returns Base64. Empty or Nothing text returns an empty
    ''' string without encrypting. Any failure, such as a key that does not give exactly 8 UTF-8
    ''' bytes, is caught and also yields an empty string.
    ''' </summary>
    Public Function Encrypt(ByVal strText As String, ByVal strEncrKey As String) As String

        Encrypt = String.Empty
        If strText IsNot Nothing AndAlso strText.Length > 0 Then
            Dim byKey() As Byte = New Byte(-1) {}
            Dim IV() As Byte = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}

            Dim des As System.Security.Cryptography.DESCryptoServiceProvider _
             = New System.Security.Cryptography.DESCryptoServiceProvider()
            Dim ms As System.IO.MemoryStream = Nothing
            Dim cs As System.Security.Cryptography.CryptoStream = Nothing

            Try
                ' The key is cut to IV.Length (8) characters. A shorter key, or one with
                ' multi-byte characters, makes CreateEncryptor throw.
                byKey = System.Text.Encoding.UTF8.GetBytes(Left(strEncrKey, IV.Length))
                Dim inputByteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(strText)
                ms = New System.IO.MemoryStream()
                cs = New System.Security.Cryptography.CryptoStream(ms, des.CreateEncryptor(byKey, IV), System.Security.Cryptography.CryptoStreamMode.Write)
                cs.Write(inputByteArray, 0, inputByteArray.Length)
                ' Writes the padded final block, so ms holds the complete ciphertext before
                ' ToArray.
                cs.FlushFinalBlock()
                Encrypt = Convert.ToBase64String(ms.ToArray())
            Catch ex As Exception
                Encrypt = String.Empty
            End Try
            ' Cleanup runs after both success and a caught failure.
            des.Clear()
            CloseCryptoStream(cs)
            CloseMemoryStream(ms)
        End If
    End Function

    ''' <summary>
    ''' ByRef so the caller's variable is set to Nothing. Close and Dispose errors are swallowed.
    ''' </summary>
    Public Shared Sub CloseMemoryStream(ByRef ms As System.IO.MemoryStream)
        If ms IsNot Nothing Then
            Try
                ms.Close()
            Catch ex As Exception
            End Try
            Try
                ms.Dispose()
            Catch ex As Exception
            End Try
            ms = Nothing
        End If
    End Sub

    Public Shared Sub CloseCryptoStream(ByRef cs As System.Security.Cryptography.CryptoStream)
        If cs IsNot Nothing Then
            Try
                cs.Close()
            Catch ex As Exception
            End Try
            Try
                cs.Dispose()
            Catch ex As Exception
            End Try
            cs = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Example: user "ab" and password "cd" give "ab:cd", whose UTF-8 Base64 is "YWI6Y2Q=". If
    ''' either is empty, the result is an empty string.
    ''' </summary>
    Public Function MakeAuthHeader() As String
        If UserName.Length > 0 AndAlso Password.Length > 0 Then
            Dim szCredentials As String = UserName & ":" & Password
            Dim szOut As String = String.Empty
            Try
                szOut = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(szCredentials))
            Catch ex As Exception
            End Try
            Return szOut
        Else
            Return String.Empty
        End If
    End Function

    Public Property URL() As String
        Get
            If m_szURL Is Nothing Then
                Return String.Empty
            Else
                Return m_szURL
            End If
        End Get
        Set(value As String)
            m_szURL = value
        End Set
    End Property

    ''' <summary>
    ''' The backing field lives in cWebServiceBase, which RestRequest's token handling reads.
    ''' </summary>
    Public Property UserName() As String
        Get
            If m_szUserName Is Nothing Then
                Return String.Empty
            Else
                Return m_szUserName
            End If
        End Get
        Set(value As String)
            m_szUserName = value
        End Set
    End Property

    Public Property Password() As String
        Get
            If m_szPassword Is Nothing Then
                Return String.Empty
            Else
                Return m_szPassword
            End If
        End Get
        Set(value As String)
            m_szPassword = value
        End Set
    End Property

    Public Property LocationCode() As String
        Get
            If m_szLocation Is Nothing Then
                Return String.Empty
            Else
                Return m_szLocation
            End If
        End Get
        Set(value As String)
            m_szLocation = value
        End Set
    End Property

    ''' <summary>
    ''' Only empty codes fail; Nothing codes pass. A code is only checked while LastException is
    ''' empty, so with both codes empty the result is False but the message stays "No Company Code
    ''' Setup".
    ''' </summary>
    Public Function CheckVars(szCompanyCode As String, szLocation As String) As Boolean
        CheckVars = True
        If szCompanyCode IsNot Nothing AndAlso LastException.Length = 0 Then
            If szCompanyCode.Length = 0 Then
                m_szLastException = "No Company Code Setup"
                CheckVars = False
            End If
        End If
        If szLocation IsNot Nothing AndAlso LastException.Length = 0 Then
            If szLocation.Length = 0 Then
                m_szLastException = "No Location Code Setup"
                CheckVars = False
            End If
        End If
    End Function

    Public Function DomainFromURL(szUrl As String) As String
        DomainFromURL = String.Empty
        If szUrl IsNot Nothing AndAlso szUrl.Length > 8 Then
            Dim iStart As Integer
            Dim szStart As String = String.Empty
            iStart = szUrl.IndexOf("//")
            If iStart <> -1 Then
                ' Mid is 1-based, so iStart + 3 starts just past the two slashes.
                szStart = Mid(szUrl, iStart + 3)
                iStart = szStart.IndexOf("/")
                If iStart <> -1 Then
                    DomainFromURL = Mid(szStart, 1, iStart)
                Else
                    DomainFromURL = szStart
                End If
            End If
        End If
    End Function

    Public Property CompanyCode() As String
        Get
            If m_szCompanyCode Is Nothing Then
                Return String.Empty
            Else
                Return m_szCompanyCode
            End If
        End Get
        Set(value As String)
            m_szCompanyCode = value
        End Set
    End Property

    Public Property AppPath() As String
        Get
            If m_szAppPath Is Nothing Then
                Return String.Empty
            Else
                Return m_szAppPath
            End If
        End Get
        Set(value As String)
            m_szAppPath = value
        End Set
    End Property

    Public Property ComputerID() As String
        Get
            If m_szComputerID Is Nothing Then
                Return String.Empty
            Else
                Return m_szComputerID
            End If
        End Get
        Set(value As String)
            m_szComputerID = value
        End Set
    End Property

    Public ReadOnly Property ResolveException() As Boolean
        Get
            Return m_bResolveException
        End Get
    End Property

    Public ReadOnly Property TLSError() As Boolean
        Get
            Return m_bTLSError
        End Get
    End Property

    Public ReadOnly Property SSLError() As Boolean
        Get
            Return m_bSSLError
        End Get
    End Property

    Public Property LastException() As String
        Get
            If m_szLastException Is Nothing Then
                Return String.Empty
            Else
                Return m_szLastException
            End If
        End Get
        Set(value As String)
            m_szLastException = value
        End Set
    End Property

    Public Property TimeOutException() As Boolean
        Get
            Return m_bTimeoutExcepton
        End Get
        Set(value As Boolean)
            m_bTimeoutExcepton = value
        End Set
    End Property

    ''' <summary>
    ''' Falls back to 10 seconds when no positive value was set.
    ''' </summary>
    Public Property WebServiceTimeout As Integer
        Get
            If m_iTimeOutSeconds > 0 Then
                Return m_iTimeOutSeconds
            Else
                Return 10
            End If
        End Get
        Set(value As Integer)
            m_iTimeOutSeconds = value
        End Set
    End Property

    Public Property TerminalNo As Integer
        Get
            Return m_iTerminalNo
        End Get
        Set(value As Integer)
            m_iTerminalNo = value
        End Set
    End Property

    Public Property ConnectionClosedException As Boolean
        Get
            Return m_bConnectionClosedExcepton
        End Get
        Set(value As Boolean)
            m_bConnectionClosedExcepton = value
        End Set
    End Property

    Public Property DNSError As Boolean
        Get
            Return m_bDNSError
        End Get
        Set(value As Boolean)
            m_bDNSError = value
        End Set
    End Property

    Public Property MethodNotFoundException As Boolean
        Get
            Return m_bMethodNotFoundException
        End Get
        Set(value As Boolean)
            m_bMethodNotFoundException = value
        End Set
    End Property

    Public Property ConnectException As Boolean
        Get
            Return m_bConnectException
        End Get
        Set(value As Boolean)
            m_bConnectException = value
        End Set
    End Property

    Public Property ExceptionOccured As Boolean
        Get
            Return m_bExceptionOccured
        End Get
        Set(value As Boolean)
            m_bExceptionOccured = value
        End Set
    End Property

    Public Property DisableKeepAliveOnWebServices As Boolean
        Get
            Return m_bDisableKeepAliveService
        End Get
        Set(value As Boolean)
            m_bDisableKeepAliveService = value
        End Set
    End Property

    ''' <summary>Keep the service's connection open between calls (the inverse of DisableKeepAliveOnWebServices).</summary>
    Public Property KeepAliveService As Boolean
        Get
            Return Not m_bDisableKeepAliveService
        End Get
        Set(value As Boolean)
            m_bDisableKeepAliveService = Not value
        End Set
    End Property

    ''' <summary>A call came back: the internet comms status reads OK again.</summary>
    Protected Sub InternetBackOnLine()
        ' Only resets the internet status. cPayPalRequests uses its own version that also resets
        ' loyalty.
        If gblOptions.objInternetCommsStatus IsNot Nothing AndAlso gblOptions.objInternetCommsStatus.CommsOK = False Then
            gblOptions.objInternetCommsStatus.CommsOK = True
        End If
    End Sub

    ''' <summary>
    ''' Sends one REST request to the service objSetup points at (POST when objData is given, as
    ''' JSON) with the service token, and reads the JSON answer into T; Nothing with LastException
    ''' set when the setup or the request fails.
    ''' </summary>
    Protected Function RestRequest(Of T As Class)(ByVal objSetup As cSetupServiceResult, ByVal szPath As String, ByVal bPost As Boolean, Optional ByVal objData As Object = Nothing) As T
        ' A failed setup sends nothing and passes its error text on.
        If Not objSetup.m_bResult Then
            LastException = objSetup.m_szError
            Return Nothing
        End If
        ' Refreshes m_objToken, which is sent with either request below.
        GetToken(objSetup)

        Dim objResult As EposWebComms.cWebRequest.cWebRequestResult
        If bPost Then
            Dim szData As String = String.Empty
            ' A POST without objData sends an empty body.
            If objData IsNot Nothing Then szData = cSimpleJSONRead.SerializeJsonObject(objData)
            objResult = MakePOSTRequest(objSetup.m_szBaseURL & szPath, szData, m_objToken, objSetup)
        Else
            objResult = MakeGetRequest(objSetup.m_szBaseURL & szPath, m_objToken, objSetup)
        End If

        ' Only a no-error result counts as online. A JSON decode failure still goes through
        ' HandleException and ends in Nothing.
        If objResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            InternetBackOnLine()
            Try
                Return cSimpleJSONRead.DeserializeJsonObject(Of T)(objResult.m_szData)
            Catch ex As Exception
                HandleException(ex, 21)
            End Try
        Else
            ' The path is logged with the error under this class's m_eLogId.
            LastException = objResult.m_szError
            cLog.Log(AppPath, m_eLogId, szPath & ": " & objResult.m_szError)
        End If
        Return Nothing
    End Function

    Public Property SendChunked As Boolean
        Get
            Return m_bSendChunked
        End Get
        Set(value As Boolean)
            m_bSendChunked = value
        End Set
    End Property


    Public Property KeepAliveException As Boolean
        Get
            Return m_bKeepAliveException
        End Get
        Set(value As Boolean)
            m_bKeepAliveException = value
        End Set
    End Property

    Public Property VersionString As String
        Get
            Return m_szVersionString
        End Get
        Set(value As String)
            m_szVersionString = value
        End Set
    End Property

    Public Property Proxy As cProxy.cGetProxyResult
        Get
            Return m_objProxy
        End Get
        Set(value As cProxy.cGetProxyResult)
            m_objProxy = value
        End Set
    End Property

    ''' <summary>
    ''' Resets every flag and the message so state from an earlier call cannot be mistaken for the
    ''' current one.
    ''' </summary>
    Public Sub ClearExceptions()
        m_bKeepAliveException = False
        m_bConnectException = False
        m_bResolveException = False
        m_bExceptionOccured = False
        m_szLastException = String.Empty
        m_bMethodNotFoundException = False
        m_bTimeoutExcepton = False
        m_bConnectionClosedExcepton = False
        m_bDNSError = False
        m_bSSLError = False
        m_bTLSError = False
    End Sub

    ''' <summary>
    ''' Classifies the failure from the lowercased message with line breaks removed. Several flags
    ''' can be set by one message; "the remote name could not be resolved" sets the DNS, resolve and
    ''' connect flags.
    ''' </summary>
    Public Sub HandleException(ex As Exception, iLineNo As Integer)
        If ex IsNot Nothing Then
            LastException = ex.Message
            m_bExceptionOccured = True
            Dim szException As String = ex.Message
            Try
                szException = szException.Replace(vbCrLf, "")
            Catch ex2 As Exception
            End Try

            ' Each check is independent, so later matches add flags rather than replace earlier
            ' ones.
            If szException.ToLower.IndexOf("unable to connect") <> -1 Then
                m_bConnectException = True
            End If

            If szException.ToLower.IndexOf("the remote name could not be resolved") <> -1 Then
                m_bDNSError = True
                m_bResolveException = True
                m_bConnectException = True
            End If

            If szException.ToLower.IndexOf("server did not recognize the value of") <> -1 Then
                m_bMethodNotFoundException = True
            End If

            If szException.ToLower.IndexOf("the operation has timed out") <> -1 Then
                m_bTimeoutExcepton = True
            End If

            If szException.ToLower.IndexOf("a connection that was expected to be kept alive was closed by the server") <> -1 Then
                m_bKeepAliveException = True
            End If
            ' This text also matches the broader "underlying connection was closed" check below,
            ' so it sets both the TLS and connection-closed flags.
            If szException.ToLower.IndexOf("the underlying connection was closed: an unexpected error occurred on a send") <> -1 Then
                m_bTLSError = True
            End If

            If szException.ToLower.IndexOf("the underlying connection was closed") <> -1 Then
                m_bConnectionClosedExcepton = True
            End If

            If szException.ToLower.IndexOf("establish trust relationship for the ssl/tls") <> -1 Then
                m_bSSLError = True
            End If

            ' Treated as a connection failure, which also marks the internet comms down below.
            If szException.ToLower.IndexOf("an error message cannot be displayed because an optional resource assembly") <> -1 Then
                m_bConnectException = True
            End If

            ' On a connection failure the internet status goes down. Otherwise, when the message
            ' holds an HTML error page, the text of its P element replaces LastException.
            If m_bConnectException Then
                If gblOptions.objInternetCommsStatus.CommsOK Then
                    gblOptions.objInternetCommsStatus.CommsOK = False
                End If
            Else
                Dim szHTTPElement As String = getHTTPElement("P", LastException, False)
                If szHTTPElement.Length > 0 Then
                    LastException = szHTTPElement
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Example: "&lt;html&gt;&lt;P&gt;Bad Request&lt;/P&gt;" gives "Bad Request". Without a start
    ''' tag, "&lt;b&gt;x&lt;/b&gt;Server Error&lt;/P&gt;" gives the text after the last "&gt;"
    ''' before the end tag ("Server Error"), but only when that text is longer than two characters.
    ''' </summary>
    Private Function getHTTPElement(szElement As String, szHTTP As String, bReturnDefaultIfNotFound As Boolean) As String
        getHTTPElement = String.Empty
        If szHTTP IsNot Nothing AndAlso szHTTP.Length > 0 Then
            Dim szStartTag As String = "<" & szElement & ">"
            Dim szEndTag As String = "</" & szElement & ">"
            Dim iIndex As Integer = szHTTP.IndexOf(szStartTag)
            If iIndex = -1 Then
                ' Tries the tag as given first, then in lower case.
                iIndex = szHTTP.IndexOf(szStartTag.ToLower)
            End If
            If iIndex > -1 Then
                ' Mid is 1-based, so + 1 begins right after the start tag.
                Dim szRest As String = Mid(szHTTP, iIndex + szStartTag.Length + 1)
                iIndex = szRest.IndexOf(szEndTag)
                If iIndex = -1 Then
                    iIndex = szRest.IndexOf(szEndTag.ToLower)
                End If
                If iIndex > -1 Then
                    getHTTPElement = Mid(szRest, 1, iIndex)
                End If
            Else
                iIndex = szHTTP.IndexOf(szEndTag)
                If iIndex > -1 Then
                    Dim szPart As String = Mid(szHTTP, 1, iIndex)
                    iIndex = -1
                    If szPart.Length > 0 Then
                        For i As Integer = szPart.Length - 1 To 0 Step -1
                            If szPart(i) = ">" Then
                                iIndex = i + 1
                                Exit For
                            End If
                        Next
                        If iIndex > -1 Then
                            If szPart.Length - iIndex > 2 Then
                                getHTTPElement = Mid(szPart, iIndex + 1)
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' HandleException passes False, so an unmatched message leaves LastException unchanged
        ' instead of being replaced by the whole text.
        If bReturnDefaultIfNotFound AndAlso getHTTPElement.Length = 0 Then
            getHTTPElement = szHTTP
        End If
    End Function

End Class
