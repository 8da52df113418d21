' Wraps a SOAP client for a time-punch web service so that calling code can send a punch or fetch
' punches with one call each. The outer class owns one cQuinyxService and forwards its settings
' and both calls to it. Once Dispose has cleared that instance, its properties return empty, zero,
' False or Nothing. The nested class applies keep-alive, chunking, Basic authorization and the
' connection limit to each HTTP request. It also records the outgoing envelope and keeps an
' indented copy of each reply before removing its SOAP header for the base deserializer, so the
' XML properties show only the latest exchange.
Option Explicit On
Option Strict On
Imports System.Xml
Imports System.Net
Imports System.Web.Services
Imports System.IO
Imports PosLink.QuinyxWebService
Imports System.Security.Cryptography

Public Class cQuinyxSoapRequests

#Region "Member Variables"
    ''' <summary>
    ''' Sole service instance; the constructor builds it and only Dispose clears it, so each
    ''' property tests it before use.
    ''' </summary>
    Private m_objService As PosLink.cQuinyxSoapRequests.cQuinyxService = Nothing
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Constructor for the Web Service
    ''' </summary>
    ''' <remarks>This constructor initialises the web service class</remarks>
    Public Sub New()
        ' Create a new web service instance
        m_objService = New cQuinyxSoapRequests.cQuinyxService()

    End Sub
#End Region

#Region "Public Properties - Common"
    ''' <summary>
    ''' Gets or sets the base URL of the XML Web service that is called.
    ''' </summary>
    Public Property Url() As String
        Get
            ' Once disposed, this returns an empty string and setting a URL is ignored with no
            ' error.
            If Not (m_objService Is Nothing) Then
                Return m_objService.Url
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal Value As String)
            If Not (m_objService Is Nothing) Then
                m_objService.Url = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Errors from the base Abort are swallowed, so this never throws for a call that has already
    ''' finished or failed.
    ''' </summary>
    Public Sub Abort()
        If Not (m_objService Is Nothing) Then
            Try
                m_objService.Abort()
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Delegates to the nested KillConnections, which only changes idle time on the last service
    ''' point; exceptions are not caught here.
    ''' </summary>
    Public Sub KillConnections()
        If Not (m_objService Is Nothing) Then
            m_objService.KillConnections()
        End If
    End Sub

    Public Property UserAgent() As String
        Get
            If Not (m_objService Is Nothing) Then
                Return m_objService.UserAgent
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal Value As String)
            ' The UserAgent, AuthHeader, Timeout and Proxy setters discard exceptions, so an
            ' invalid value gives no feedback; the Url, SendChunked and KeepAliveService setters
            ' do not catch.
            If Not (m_objService Is Nothing) Then
                Try
                    m_objService.UserAgent = Value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' The value is sent exactly as given after "Basic ", so it must already be the Base64
    ''' user:password form that basic authentication expects. An empty string or Nothing sends
    ''' no Authorization header.
    ''' </summary>
    Public Property AuthHeader() As String
        Get
            If Not (m_objService Is Nothing) Then
                Return m_objService.AuthHeader
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal Value As String)
            ' Only stored here; GetWebRequest adds it to each HTTP request built afterwards.
            If Not (m_objService Is Nothing) Then
                Try
                    m_objService.AuthHeader = Value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property


    Public Property Timeout() As Integer
        Get
            ' Timeout is in milliseconds on the base protocol; the 0 returned after Dispose looks
            ' the same as a stored 0.
            If Not (m_objService Is Nothing) Then
                Return m_objService.Timeout
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Integer)
            If Not (m_objService Is Nothing) Then
                Try
                    m_objService.Timeout = Value
                Catch ex As Exception

                End Try
            End If
        End Set
    End Property

    Public Property SendChunked() As Boolean
        Get
            If Not (m_objService Is Nothing) Then
                Return m_objService.SendChunked
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            ' Applied per request in GetWebRequest, so a change never affects a call already sent.
            If Not (m_objService Is Nothing) Then
                m_objService.SendChunked = Value
            End If
        End Set
    End Property

    Public Property KeepAliveService() As Boolean
        Get
            If Not (m_objService Is Nothing) Then
                Return m_objService.KeepAliveService
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            ' True by default; False has each request ask the server to close the connection after
            ' replying.
            If Not (m_objService Is Nothing) Then
                m_objService.KeepAliveService = Value
            End If
        End Set
    End Property

    Public Property Proxy() As System.Net.IWebProxy
        Get
            If Not (m_objService Is Nothing) Then
                Return m_objService.Proxy
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As System.Net.IWebProxy)
            If Not (m_objService Is Nothing) Then
                Try
                    m_objService.Proxy = Value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    Public ReadOnly Property GetRequestXml() As String
        Get
            ' Reflects only the latest exchange, since each new call replaces the recorded request
            ' and response.
            If Not (m_objService Is Nothing) Then
                Return m_objService.GetRequestXml
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property GetResponseXml() As String
        Get
            If Not (m_objService Is Nothing) Then
                Return m_objService.GetResponseXml
            Else
                Return String.Empty
            End If
        End Get
    End Property
#End Region

#Region "Public Methods - Entry points"

    ''' <summary>
    ''' Setting the field to Nothing makes repeat calls harmless and resets the properties to their
    ''' defaults. wsdlPunch and wsdlGetTimePunches do not check it, so they must be called before
    ''' this.
    ''' </summary>
    Public Sub Dispose()
        If Not (m_objService Is Nothing) Then
            m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Send a time punch to the Quinyx XML web service
    ''' </summary>
    Public Function wsdlPunch(ByVal apiKey As String, ByVal badgeNumber As String, ByVal cardNumber As String, ByVal action As Integer, ByVal externalCostCentre As String, ByVal timestamp As String) As PunchValidation
        ' Arguments, including the string timestamp and the integer action, are passed unchanged;
        ' the result object and any exception come straight from the service.
        Return m_objService.wsdlPunch(apiKey, badgeNumber, cardNumber, action, externalCostCentre, timestamp)
    End Function

    Public Function wsdlGetTimePunches(ByVal apiKey As String, ByVal getTimePunchesRequest As QuinyxWebService.getTimePunchesRequest) As QuinyxWebService.GetTimePunchesResponse
        ' The request object goes to the service unchanged, and apiKey travels beside it rather
        ' than inside it.
        Return m_objService.wsdlGetTimePunches(apiKey, getTimePunchesRequest)
    End Function
#End Region

#Region "Web Service Class - header and proxy options"
    ''' <summary>
    ''' Client subclass that hooks request building and message reading and writing; GetWebRequest
    ''' applies its stored settings on each call.
    ''' </summary>
    Public Class cQuinyxService
        Inherits QuinyxWebService.FlexForce

#Region "Member Variables"
        Private m_bKeepAlive As Boolean
        Private m_iConnectionLimit As Integer
        Private m_bSendChunked As Boolean
        Private m_szAuthHeader As String
        ''' <summary>
        ''' Stays Nothing until the first request, hence the check in KillConnections.
        ''' </summary>
        Private m_objSerivePoint As System.Net.ServicePoint
        ''' <summary>
        ''' Replaced by each request, so only the latest outgoing message can be read.
        ''' </summary>
        Private m_objXmlWriter As XmlWriterSpy
        Private m_sResponse As String
        ''' <summary>
        ''' Queued header strings survive across calls until ClearHeaders empties them.
        ''' </summary>
        Private m_arrHeaders As ArrayList
#End Region

        Public Sub ClearHeaders()
            m_arrHeaders.Clear()
        End Sub

        Public Sub AddHeader(ByVal szHeader As String)
            m_arrHeaders.Add(szHeader)
        End Sub

        ''' <summary>
        ''' Keeps the wrapping writer in a field for GetRequestXml and hands it every queued header
        ''' before returning it for the message to be written.
        ''' </summary>
        Protected Overrides Function GetWriterForMessage(ByVal message As System.Web.Services.Protocols.SoapClientMessage, ByVal bufferSize As Integer) As System.Xml.XmlWriter
            m_objXmlWriter = New XmlWriterSpy(MyBase.GetWriterForMessage(message, bufferSize))
            For Each szHeader As String In m_arrHeaders
                m_objXmlWriter.AddHeader(szHeader)
            Next
            Return m_objXmlWriter
        End Function

        ''' <summary>
        ''' Buffers the entire reply in an XmlDocument so that its text can be both saved and edited
        ''' before the base class deserializes it.
        ''' </summary>
        Protected Overrides Function GetReaderForMessage(ByVal message As System.Web.Services.Protocols.SoapClientMessage, ByVal bufferSize As Integer) As System.Xml.XmlReader
            Dim objXmlReader As XmlReader = MyBase.GetReaderForMessage(message, bufferSize)
            Dim objXmlDoc As XmlDocument = New XmlDocument()
            Try
                ' A load failure is passed on to the caller with its original cause.
                objXmlDoc.Load(objXmlReader)
            Catch ex As Exception
                Throw
            End Try
            ' Reached only when Load succeeded; a failed load leaves the previous reply in
            ' m_sResponse.
            Dim objStringWriter As New StringWriter()
            Dim objFormatedXMLWriter As New XmlTextWriter(objStringWriter)
            objFormatedXMLWriter.Formatting = Formatting.Indented
            objXmlDoc.WriteTo(objFormatedXMLWriter)
            m_sResponse = objStringWriter.ToString()
            objStringWriter.Close()
            objStringWriter.Dispose()
            objFormatedXMLWriter.Close()


            ' Uses text search, not XML parsing, so only the literal <s:Header> and </s:Header>
            ' match. Another prefix, attributes on the start tag or a self-closed header leave the
            ' header in place, and only the first span is removed.
            Dim szXml As String = objXmlDoc.InnerXml.ToString
            If szXml IsNot Nothing AndAlso szXml.Length > 0 Then
                Dim szClosingHeader As String = "</s:Header>"
                Dim iHeaderStartPos As Integer = szXml.IndexOf("<s:Header>")
                Dim iHeaderEndPos As Integer = szXml.IndexOf(szClosingHeader)

                ' For <s:Envelope><s:Header>X</s:Header><s:Body/></s:Envelope>, the start is 12
                ' and the end is 23. 11 plus the 11-character closing tag gives 22, and Remove(12,
                ' 22) leaves <s:Envelope><s:Body/></s:Envelope>.
                Dim iHeaderLen = iHeaderEndPos - iHeaderStartPos
                If iHeaderStartPos > -1 AndAlso iHeaderEndPos > -1 Then
                    iHeaderLen = iHeaderLen + szClosingHeader.Length
                    szXml = szXml.Remove(iHeaderStartPos, iHeaderLen)
                End If
            End If
            ' The base deserializer reads the stripped text and never sees the header, while
            ' GetResponseXml still shows it.
            Return XmlTextReader.Create(New StringReader(szXml))
        End Function

        Public ReadOnly Property GetResponseXml() As String
            Get
                If (m_sResponse Is Nothing) Then
                    Return String.Empty
                Else
                    Return m_sResponse
                End If
            End Get
        End Property

        Public ReadOnly Property GetRequestXml() As String
            Get
                ' Empty before any request has been written.
                If (m_objXmlWriter Is Nothing) Then
                    Return String.Empty
                Else
                    ' Unescapes &gt; and &lt; so that XML carried inside string elements reads
                    ' as markup. The result is for display and no longer matches the exact
                    ' text sent.
                    Return m_objXmlWriter.Xml.Replace("&gt;", ">").Replace("&lt;", "<")
                End If
            End Get
        End Property

        Protected Overrides Function GetWebRequest(ByVal uri As Uri) As WebRequest
            Dim objWebReq As WebRequest = MyBase.GetWebRequest(uri)

            ' Non-HTTP requests are returned without any of these settings.
            If (Not (objWebReq Is Nothing) AndAlso TypeOf objWebReq Is HttpWebRequest) Then
                CType(objWebReq, HttpWebRequest).KeepAlive = m_bKeepAlive
                CType(objWebReq, HttpWebRequest).SendChunked = m_bSendChunked
                ' If adding the header fails, the failure is passed on to the caller.
                If (Not String.IsNullOrEmpty(m_szAuthHeader)) Then
                    Try
                        CType(objWebReq, HttpWebRequest).Headers.Add("Authorization", "Basic " & m_szAuthHeader)
                    Catch ex As Exception
                        Throw
                    End Try
                End If

                ' Service points are shared per scheme, host and port, so changing the limit also
                ' affects other requests to that host in the process.
                m_objSerivePoint = CType(objWebReq, HttpWebRequest).ServicePoint
                ' A ConnectionLimit of 0 or below leaves the limit alone; at the default of 6, a
                ' point set to 10 is lowered to 6.
                If (ConnectionLimit > 0 AndAlso Not (m_objSerivePoint Is Nothing)) Then
                    If (m_objSerivePoint.ConnectionLimit <> ConnectionLimit) Then
                        m_objSerivePoint.ConnectionLimit = ConnectionLimit
                    End If

                    ' Sleep(0) only yields the remaining time slice. It does not wait, and
                    ' requests beyond the limit are queued by the service point.
                    If (m_objSerivePoint.CurrentConnections = ConnectionLimit) Then
                        Threading.Thread.Sleep(0)
                    End If
                End If

            End If
            Return objWebReq

        End Function

        Protected Overrides Function GetWebResponse(ByVal request As System.Net.WebRequest) As System.Net.WebResponse
            Return MyBase.GetWebResponse(request)
        End Function

        Public Sub KillConnections()
            ' Does nothing before the first request or when no connections are open. MaxIdleTime
            ' is in milliseconds, so idle connections close after about 100 ms, and the value
            ' stays on the shared point.
            If Not (m_objSerivePoint Is Nothing) AndAlso (m_objSerivePoint.CurrentConnections > 0) Then
                m_objSerivePoint.MaxIdleTime = 100
            End If
        End Sub


        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub

        Public Property KeepAliveService() As Boolean
            Get
                Return m_bKeepAlive
            End Get
            Set(ByVal Value As Boolean)
                m_bKeepAlive = Value
            End Set
        End Property

        ''' <summary>
        ''' cQuinyxSoapRequests does not expose this, so its calls keep the constructor's 6.
        ''' </summary>
        Public Property ConnectionLimit() As Integer
            Get
                Return m_iConnectionLimit
            End Get
            Set(ByVal Value As Integer)
                m_iConnectionLimit = Value
            End Set
        End Property

        Public Property SendChunked() As Boolean
            Get
                Return m_bSendChunked
            End Get
            Set(ByVal Value As Boolean)
                m_bSendChunked = Value
            End Set
        End Property

        ''' <summary>
        ''' Empty or Nothing means GetWebRequest adds no Authorization header.
        ''' </summary>
        Public Property AuthHeader() As String
            Get
                Return m_szAuthHeader
            End Get
            Set(ByVal Value As String)
                m_szAuthHeader = Value
            End Set
        End Property

        ''' <summary>
        ''' Defaults are up to 6 connections, keep-alive on, chunking off and no Authorization
        ''' header.
        ''' </summary>
        Public Sub New()
            ' m_bSendChunked keeps its Boolean default of False because it is never assigned here.
            MyBase.New()
            m_iConnectionLimit = 6
            m_szAuthHeader = String.Empty
            m_sResponse = String.Empty
            m_arrHeaders = New ArrayList()
            m_bKeepAlive = True
        End Sub

    End Class

#End Region

End Class
