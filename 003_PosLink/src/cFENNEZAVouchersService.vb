' Wraps a generated SOAP client for voucher redemption so callers can set transport options and
' read back the raw request and response XML. The outer class creates one inner service in its
' constructor and forwards its properties, Abort, KillConnections and RedeemVoucher to it. The
' inner class hooks three points of each call. GetWebRequest applies keep-alive, chunking, Basic
' authorization and the connection limit. GetWriterForMessage wraps the request writer and hands
' it the queued headers, and GetReaderForMessage buffers the reply, keeps an indented copy and
' removes the s:Header block before the base class parses it. Settings are made before a call and
' the XML properties are read after it.
Imports PosLink.fennezaVouchers
Imports System.Web.Services.Protocols
Imports System.Net
Imports System.Threading
Imports System.Xml
Imports System.IO

Public Class cFENNEZAVouchersSoapRequests

    ''' <summary>
    ''' The inner service is created here and stays set until Dispose runs, so the forwarding
    ''' members below find it present until then.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_objService = New cFENNEZAVouchersService
    End Sub

    Public Property Url() As String
        Get
            ' The service is Nothing only after Dispose. The getters then return String.Empty, 0,
            ' False or Nothing instead of throwing.
            If (Not (m_objService) Is Nothing) Then
                Return m_objService.Url
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal value As String)
            If (Not (m_objService) Is Nothing) Then
                m_objService.Url = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is the single proxy instance owned by this wrapper. Dispose releases it and sets it
    ''' back to Nothing.
    ''' </summary>
    Private m_objService As cFENNEZAVouchersService = Nothing

    ''' <summary>
    ''' Subclass of the generated proxy that overrides the request, writer and reader hooks. Its
    ''' fields hold the settings applied to each outgoing request and the XML captured from the
    ''' latest call.
    ''' </summary>
    Public Class cFENNEZAVouchersService
        Inherits fennezaVouchers.SOAPServiceService

        Private m_bKeepAlive As Boolean
        ''' <summary>
        ''' A value of 0 or less leaves the ServicePoint limit untouched in GetWebRequest.
        ''' </summary>
        Private m_iConnectionLimit As Integer = 6
        Private m_bSendChunked As Boolean
        Private m_szAuthHeader As String = String.Empty
        ''' <summary>
        ''' Captured from the latest request in GetWebRequest. It is Nothing until a first call is
        ''' made, so KillConnections does nothing before then.
        ''' </summary>
        Private m_objSerivePoint As ServicePoint

        ''' <summary>
        ''' Holds the writer of the most recent request. Each call replaces it, so GetRequestXml
        ''' reflects only the latest message.
        ''' </summary>
        Dim m_objXmlWriter As XmlWriterSpy
        ''' <summary>
        ''' Indented copy of the latest response envelope, header included, set by
        ''' GetReaderForMessage.
        ''' </summary>
        Dim m_sResponse As String = String.Empty

        ''' <summary>
        ''' Header strings queued for outgoing requests. They stay queued across calls until
        ''' ClearHeaders and are passed on in the order added.
        ''' </summary>
        Dim m_arrHeaders As New ArrayList

        Public Sub ClearHeaders()
            m_arrHeaders.Clear()
        End Sub

        Public Sub AddHeader(ByVal szHeader As String)
            m_arrHeaders.Add(szHeader)
        End Sub


#Region "Xml Writer/Reader Functions"
        ''' <summary>
        ''' The base class calls this when a request is serialized. The base writer is wrapped so
        ''' that GetRequestXml can read the request text later, and every queued header is passed to
        ''' the wrapper before it is returned.
        ''' </summary>
        Protected Overrides Function GetWriterForMessage(ByVal message As SoapClientMessage, ByVal bufferSize As Integer) As XmlWriter
            Dim objBaseXmlWriter As XmlWriter

            objBaseXmlWriter = MyBase.GetWriterForMessage(message, bufferSize)

            m_objXmlWriter = New XmlWriterSpy(objBaseXmlWriter)

            For Each sHeader As String In m_arrHeaders
                m_objXmlWriter.AddHeader(sHeader)
            Next

            Return m_objXmlWriter
        End Function

        ''' <summary>
        ''' Reads the whole reply into an XmlDocument first, because the reader returned to the base
        ''' class is built from an edited string rather than from the network stream.
        ''' </summary>
        Protected Overrides Function GetReaderForMessage(ByVal message As SoapClientMessage, ByVal bufferSize As Integer) As XmlReader
            Dim objBaseXmlReader As XmlReader = MyBase.GetReaderForMessage(message, bufferSize)

            Dim objDoc As New Xml.XmlDocument

            ' A load failure is passed on to the caller with its original cause.
            Try
                objDoc.Load(objBaseXmlReader)
            Catch ex As Exception
                Throw
            End Try

            Dim sw As New System.IO.StringWriter
            Dim xtw As New Xml.XmlTextWriter(sw)
            xtw.Formatting = Xml.Formatting.Indented
            objDoc.WriteTo(xtw)
            ' Taken before the streams are closed and before the header is removed, so
            ' GetResponseXml shows the envelope as received.
            m_sResponse = sw.ToString()
            sw.Close()
            sw.Dispose()
            xtw.Close()

            Dim ixml = objDoc.InnerXml.ToString
            If (Not (ixml) Is Nothing) AndAlso (ixml.Length > 0) Then
                Dim szEndHeader As String = "</s:Header>"
                Dim iIndexOfStartHeaderTag As Integer = ixml.IndexOf("<s:Header>")
                Dim iIndexOfEndHeaderTag As Integer = ixml.IndexOf(szEndHeader)
                Dim iHeaderLength As Integer

                ' Only the first header whose tags use the literal s: prefix is cut, from its
                ' start tag through its end tag. For example, a start tag at 10 and an end tag at
                ' 50 give 40, plus the 11 characters of </s:Header>, so 51 characters from index
                ' 10 are removed. If either tag is missing, the text is passed on unchanged.
                iHeaderLength = iIndexOfEndHeaderTag - iIndexOfStartHeaderTag

                If (iIndexOfStartHeaderTag > -1) AndAlso (iIndexOfEndHeaderTag > -1) Then
                    iHeaderLength += szEndHeader.Length
                    ixml = ixml.Remove(iIndexOfStartHeaderTag, iHeaderLength)
                End If

            End If

            Dim objXmlReader As XmlReader
            Dim objstringreader As System.IO.StringReader

            ' The base class deserializes from this new reader, so the message it sees no longer
            ' contains the removed header.
            objstringreader = New System.IO.StringReader(ixml)
            objXmlReader = Xml.XmlReader.Create(objstringreader)

            Return objXmlReader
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
                If (m_objXmlWriter Is Nothing) Then
                    Return String.Empty
                Else
                    ' The &gt; and &lt; entities in the captured text are turned back into > and
                    ' <, so angle brackets that were escaped in element content also appear
                    ' unescaped.
                    Return m_objXmlWriter.Xml.Replace("&gt;", ">").Replace("&lt;", "<")
                End If
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Runs for each outgoing call after the base class has built the request, so settings
        ''' changed between calls take effect on the next one.
        ''' </summary>
        Protected Overrides Function GetWebRequest(ByVal uri As System.Uri) As System.Net.WebRequest
            Dim objHWR As WebRequest

            objHWR = MyBase.GetWebRequest(uri)

            ' Only HTTP requests are adjusted. Any other request type is returned as the base
            ' class built it.
            If Not ((objHWR) Is Nothing) AndAlso TypeOf objHWR Is HttpWebRequest Then
                Dim objWebRequest As HttpWebRequest

                objWebRequest = CType(objHWR, HttpWebRequest)

                objWebRequest.KeepAlive = m_bKeepAlive
                objWebRequest.SendChunked = m_bSendChunked

                ' The value is sent as it stands after "Basic ", so it must already be the encoded
                ' credentials. An empty value sends no header. A failure to add the header is
                ' passed on to the caller.
                If (Not String.IsNullOrEmpty(m_szAuthHeader)) Then
                    Try
                        objWebRequest.Headers.Add("Authorization", "Basic " & m_szAuthHeader)
                    Catch ex As Exception
                        Throw
                    End Try
                End If

                ' A ServicePoint is shared by requests to the same host, so the limit set here
                ' also applies to other requests from this process to that endpoint.
                m_objSerivePoint = objWebRequest.ServicePoint

                If (Me.ConnectionLimit > 0) AndAlso (m_objSerivePoint) IsNot Nothing Then
                    If (m_objSerivePoint.ConnectionLimit <> Me.ConnectionLimit) Then
                        m_objSerivePoint.ConnectionLimit = Me.ConnectionLimit
                    End If

                    ' With the default limit of 6, if 6 connections are already open the thread
                    ' yields its time slice once and the request is then returned. It does not
                    ' wait for a connection to free up.
                    If (m_objSerivePoint.CurrentConnections = Me.ConnectionLimit) Then
                        Thread.Sleep(0)
                    End If
                End If

            End If

            Return objHWR
        End Function

        Protected Overrides Function GetWebResponse(ByVal request As WebRequest) As WebResponse
            Return MyBase.GetWebResponse(request)
        End Function

        ''' <summary>
        ''' Lowers the idle time of the captured ServicePoint to 100 milliseconds so that idle
        ''' connections close soon. It acts only when a request has been made and connections are
        ''' open.
        ''' </summary>
        Public Sub KillConnections()
            If (Not m_objSerivePoint Is Nothing) AndAlso (m_objSerivePoint.CurrentConnections > 0) Then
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
            Set(ByVal value As Boolean)
                m_bKeepAlive = value
            End Set
        End Property

        Public Property ConnectionLimit() As Integer
            Get
                Return m_iConnectionLimit
            End Get
            Set(ByVal value As Integer)
                m_iConnectionLimit = value
            End Set
        End Property

        Public Property SendChunked() As Boolean
            Get
                Return m_bSendChunked
            End Get
            Set(ByVal value As Boolean)
                m_bSendChunked = value
            End Set
        End Property

        Public Property AuthHeader() As String
            Get
                Return m_szAuthHeader
            End Get
            Set(ByVal value As String)
                m_szAuthHeader = value
            End Set
        End Property

        ''' <summary>
        ''' Keep-alive starts on. Chunked sending starts off, and no Authorization header is sent
        ''' until AuthHeader is set.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            m_bKeepAlive = True
        End Sub

    End Class

#Region "Methods"
    ''' <summary>
    ''' Any error raised while aborting is discarded and never reaches the caller.
    ''' </summary>
    Public Sub Abort()
        If (Not m_objService Is Nothing) Then
            Try
                m_objService.Abort()
            Catch ex As Exception
            End Try
        End If
    End Sub

    Public Sub KillConnections()
        If (Not m_objService Is Nothing) Then
            m_objService.KillConnections()
        End If
    End Sub

    Public Property UserAgent() As String
        Get
            If (Not (m_objService) Is Nothing) Then
                Return m_objService.UserAgent
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal value As String)
            If (Not (m_objService) Is Nothing) Then
                ' The UserAgent, AuthHeader, Timeout and Proxy setters discard any error from the
                ' inner service. The Url, SendChunked and KeepAliveService setters do not catch
                ' errors.
                Try
                    m_objService.UserAgent = value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    Public Property AuthHeader() As String
        Get
            If (Not (m_objService) Is Nothing) Then
                Return m_objService.AuthHeader
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal value As String)
            If (Not (m_objService) Is Nothing) Then
                Try
                    m_objService.AuthHeader = value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property


    Public Property Timeout() As Integer
        Get
            If (Not (m_objService) Is Nothing) Then
                Return m_objService.Timeout
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Integer)
            If (Not (m_objService) Is Nothing) Then
                Try
                    m_objService.Timeout = value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    Public Property SendChunked() As Boolean
        Get
            If (Not (m_objService) Is Nothing) Then
                Return m_objService.SendChunked
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If (Not (m_objService) Is Nothing) Then
                m_objService.SendChunked = value
            End If
        End Set
    End Property

    Public Property KeepAliveService() As Boolean
        Get
            If (Not (m_objService) Is Nothing) Then
                Return m_objService.KeepAliveService
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If (Not (m_objService) Is Nothing) Then
                m_objService.KeepAliveService = value
            End If
        End Set
    End Property

    Public Property Proxy() As System.Net.IWebProxy
        Get
            If (Not (m_objService) Is Nothing) Then
                Return m_objService.Proxy
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As System.Net.IWebProxy)
            If (Not (m_objService) Is Nothing) Then
                Try
                    m_objService.Proxy = value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Both XML properties return String.Empty after Dispose.
    ''' </summary>
    Public ReadOnly Property GetRequestXml() As String
        Get
            If (Not (m_objService) Is Nothing) Then
                Return m_objService.GetRequestXml
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property GetResponseXml() As String
        Get
            If (Not (m_objService) Is Nothing) Then
                Return m_objService.GetResponseXml
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' After this, the getters return neutral values and the setters do nothing. A second call has
    ''' no effect because of the Nothing check.
    ''' </summary>
    Public Sub Dispose()
        If (Not (m_objService) Is Nothing) Then
            m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Unlike the other members, this has no Nothing check, so it must not be called after Dispose.
    ''' The request and response XML of this call can be read afterwards.
    ''' </summary>
    Public Function RedeemVoucher(ByVal apiKey As String, ByVal code As String, ByVal doRedemption As Integer) As fennezaVouchers.SOAPServiceResponse

        Return m_objService.RedeemVoucher(apiKey, code, doRedemption)
    End Function

End Class
