''' <summary>
''' Gives callers one client object for four remote operations, each forwarded unchanged to the
''' single nested cPaydiantService created in the constructor. The wrapper also exposes that
''' service's connection settings and its captured request and response text. The nested class
''' overrides the framework's per-call steps. GetWebRequest applies keep-alive, chunking, Basic
''' authorization and a connection limit to each HTTP request. GetWriterForMessage wraps the
''' outgoing XML writer, and GetReaderForMessage keeps an indented copy of the response and strips
''' the first s:Header element before the reply is deserialized. After Dispose, the properties fall
''' back to type defaults and ignore sets, while the four operation methods use m_objService without
''' any check.
''' </summary>
Public Class cPaydiantSoapRequests

    ''' <summary>
    ''' The only service instance. Dispose sets it to Nothing, and every property below tests for
    ''' that before touching it.
    ''' </summary>
    Private m_objService As cPaydiantService = Nothing

    Public Sub New()
        m_objService = New cPaydiantService()
    End Sub

    Public Property Url() As String
        Get
            If m_objService IsNot Nothing Then Return m_objService.Url
            Return String.Empty
        End Get
        Set(ByVal Value As String)
            If m_objService IsNot Nothing Then m_objService.Url = Value
        End Set
    End Property


    ''' <summary>
    ''' Any exception from the service's Abort is discarded, so the caller gets no sign of whether a
    ''' call in progress was actually cancelled.
    ''' </summary>
    Public Sub Abort()
        If m_objService IsNot Nothing Then
            Try
                m_objService.Abort()
            Catch ex As Exception

            End Try

        End If
    End Sub

    ''' <summary>
    ''' Close any open connections
    ''' </summary>
    Public Sub KillConnections()
        ' Only acts on the service point recorded by the most recent request, so before the first
        ' call this has no effect.
        If m_objService IsNot Nothing Then
            m_objService.KillConnections()
        End If
    End Sub

    Public Property UserAgent() As String
        Get
            If m_objService IsNot Nothing Then Return m_objService.UserAgent
            Return String.Empty
        End Get
        Set(ByVal Value As String)
            ' An exception from the service setter is discarded without notice, so the caller
            ' cannot tell whether the new value was taken.
            If m_objService IsNot Nothing Then
                Try
                    m_objService.UserAgent = Value
                Catch ex As Exception

                End Try
            End If
        End Set
    End Property
    ''' <summary>
    ''' The value is sent after "Basic " in the Authorization header exactly as given; nothing here
    ''' encodes it, so it must already be in the form that scheme expects.
    ''' </summary>
    Public Property AuthHeader() As String
        Get
            If m_objService IsNot Nothing Then Return m_objService.AuthHeader
            Return String.Empty
        End Get
        Set(ByVal Value As String)
            If m_objService IsNot Nothing Then
                Try
                    m_objService.AuthHeader = Value
                Catch ex As Exception

                End Try
            End If
        End Set
    End Property
    Public Property Timeout() As Int32
        Get
            If m_objService IsNot Nothing Then Return m_objService.Timeout
            ' Return Nothing from an Int32 property yields 0, so a disposed wrapper reports a
            ' timeout of 0.
            Return Nothing
        End Get
        Set(ByVal Value As Int32)
            If m_objService IsNot Nothing Then
                Try
                    m_objService.Timeout = Value
                Catch ex As Exception

                End Try
            End If
        End Set
    End Property
    Public Property SendChunked() As Boolean
        Get
            If m_objService IsNot Nothing Then Return m_objService.SendChunked
            ' Return Nothing from a Boolean property yields False.
            Return Nothing
        End Get
        Set(ByVal Value As Boolean)
            If m_objService IsNot Nothing Then m_objService.SendChunked = Value
        End Set
    End Property
    Public Property KeepAliveService() As Boolean
        Get
            ' The service itself defaults keep-alive to True, so False here can also mean the
            ' wrapper has been disposed.
            If m_objService IsNot Nothing Then Return m_objService.KeepAliveService
            Return Nothing
        End Get
        Set(ByVal Value As Boolean)
            If m_objService IsNot Nothing Then m_objService.KeepAliveService = Value
        End Set
    End Property
    Public Property Proxy() As System.Net.IWebProxy
        Get
            If m_objService IsNot Nothing Then Return m_objService.Proxy
            Return Nothing
        End Get
        Set(ByVal Value As System.Net.IWebProxy)
            If m_objService IsNot Nothing Then
                Try
                    m_objService.Proxy = Value
                Catch ex As Exception

                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the text of the latest serialized request only; each new call replaces it.
    ''' </summary>
    Public ReadOnly Property GetRequestXml() As String
        Get
            If m_objService IsNot Nothing Then Return m_objService.GetRequestXml
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' This copy is taken before the s:Header element is removed, so it still contains the header.
    ''' </summary>
    Public ReadOnly Property GetResponseXml() As String
        Get
            If m_objService IsNot Nothing Then Return m_objService.GetResponseXml
            Return String.Empty
        End Get
    End Property


    ''' <summary>
    ''' Clearing the reference makes a second Dispose call a no-op and switches the properties to
    ''' their fallback values.
    ''' </summary>
    Public Sub Dispose()
        If m_objService IsNot Nothing Then
            m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Subclass of the generated PosGatewayService proxy. For each call the framework runs
    ''' GetWebRequest, then GetWriterForMessage to serialize the request, then GetWebResponse and
    ''' GetReaderForMessage to read the reply. The fields below therefore always describe the latest
    ''' call.
    ''' </summary>
    Public Class cPaydiantService : Inherits PaydiantWebService.PosGatewayService

        Dim m_bKeepAlive As Boolean
        ''' <summary>
        ''' Default of 6 is pushed onto the service point. A value of 0 or less leaves the service
        ''' point's own limit untouched.
        ''' </summary>
        Dim m_iConnectionLimit As Int32 = 6
        Dim m_bSendChunked As Boolean
        Dim m_szAuthHeader As String = String.Empty

        ''' <summary>
        ''' Service point of the latest request. ServicePointManager shares service points per host,
        ''' so limits and idle times set through it also affect other clients of the same host.
        ''' </summary>
        Dim m_objSerivePoint As System.Net.ServicePoint


        Private m_objXmlWriter As XmlWriterSpy
        Private m_sResponse As String = String.Empty

        ''' <summary>
        ''' Raw header strings passed to each new writer. The outer wrapper exposes neither
        ''' AddHeader nor ClearHeaders.
        ''' </summary>
        Dim m_arrHeaders As New ArrayList

        Public Sub ClearHeaders()
            m_arrHeaders.Clear()
        End Sub
        Public Sub AddHeader(ByVal szHeader As String)
            m_arrHeaders.Add(szHeader)
        End Sub

        Protected Overrides Function GetWriterForMessage(ByVal message As System.Web.Services.Protocols.SoapClientMessage, ByVal bufferSize As Integer) As System.Xml.XmlWriter
            ' A fresh writer is built for each message. The list is not cleared after use, so the
            ' same headers are added to every later request until ClearHeaders runs.
            m_objXmlWriter = New XmlWriterSpy(MyBase.GetWriterForMessage(message, bufferSize))

            For Each szHeader As String In m_arrHeaders
                m_objXmlWriter.AddHeader(szHeader)
            Next

            Return m_objXmlWriter

        End Function

        Protected Overrides Function GetReaderForMessage(ByVal message As System.Web.Services.Protocols.SoapClientMessage, ByVal bufferSize As Integer) As System.Xml.XmlReader

            Dim reader As System.Xml.XmlReader = MyBase.GetReaderForMessage(message, bufferSize)

            Dim xdoc As New System.Xml.XmlDocument()
            Try
                ' A load failure is passed on to the caller with its original cause.
                xdoc.Load(reader)
            Catch ex As Exception
                Throw
            End Try


            'store response
            Dim sw As New System.IO.StringWriter
            Dim xtw As New System.Xml.XmlTextWriter(sw)
            xtw.Formatting = System.Xml.Formatting.Indented
            xdoc.WriteTo(xtw)
            m_sResponse = sw.ToString
            sw.Close()
            sw.Dispose()
            xtw.Close()

            ' InnerXml is the unindented text of the loaded document, so the tag search below sees
            ' each tag written contiguously.
            Dim szXML As String = xdoc.InnerXml.ToString

            If szXML IsNot Nothing AndAlso szXML.Length > 0 Then

                Dim szEndOfHeader As String = "</s:Header>"
                ' Only these literal "s:"-prefixed tags are matched. Example: in
                ' "<s:Envelope><s:Header><a/></s:Header><s:Body/></s:Envelope>", begin is 12 and
                ' end is 26, so 14 + 11 = 25 characters are removed, leaving
                ' "<s:Envelope><s:Body/></s:Envelope>".
                Dim iBeginHeaderPos As Integer = szXML.IndexOf("<s:Header>")
                Dim iEndHeaderPos As Integer = szXML.IndexOf(szEndOfHeader)
                Dim iLenToRemove As Integer = iEndHeaderPos - iBeginHeaderPos
                ' If either tag is missing, including a self-closing "<s:Header/>", the text is
                ' left as it was.
                If iBeginHeaderPos > -1 AndAlso iEndHeaderPos > -1 Then
                    iLenToRemove = iLenToRemove + szEndOfHeader.Length
                    szXML = szXML.Remove(iBeginHeaderPos, iLenToRemove)
                End If

            End If


            ' The framework deserializes from this new reader over the edited string, not from the
            ' original response stream.
            Return System.Xml.XmlReader.Create(New System.IO.StringReader(szXML))

        End Function

        Public ReadOnly Property GetResponseXml() As String
            Get
                If m_sResponse Is Nothing Then Return String.Empty
                Return m_sResponse

            End Get
        End Property

        Public ReadOnly Property GetRequestXml() As String
            Get
                If m_objXmlWriter Is Nothing Then Return String.Empty

                ' Turning &gt; and &lt; back into > and < makes escaped markup readable. The
                ' result may no longer be well-formed XML, and other entities such as &amp; stay
                ' escaped.
                Return m_objXmlWriter.Xml.Replace("&gt;", ">").Replace("&lt;", "<")

            End Get
        End Property


        Protected Overrides Function GetWebRequest(ByVal uri As System.Uri) As System.Net.WebRequest
            Dim objWR As System.Net.WebRequest = MyBase.GetWebRequest(uri)
            ' Requests that are not HTTP are returned without any of the settings below.
            If objWR IsNot Nothing AndAlso TypeOf objWR Is System.Net.HttpWebRequest Then
                DirectCast(objWR, System.Net.HttpWebRequest).KeepAlive = m_bKeepAlive
                DirectCast(objWR, System.Net.HttpWebRequest).SendChunked = m_bSendChunked

                ' An empty AuthHeader means no Authorization header. A failed Add is passed on
                ' to the caller.
                If Not String.IsNullOrEmpty(m_szAuthHeader) Then
                    Try
                        DirectCast(objWR, System.Net.HttpWebRequest).Headers.Add("Authorization", "Basic " & m_szAuthHeader)
                    Catch ex As Exception
                        Throw
                    End Try
                End If


                ' Recorded so KillConnections can later act on the same shared service point.
                m_objSerivePoint = DirectCast(objWR, System.Net.HttpWebRequest).ServicePoint
                If ConnectionLimit > 0 AndAlso m_objSerivePoint IsNot Nothing Then

                    If m_objSerivePoint.ConnectionLimit <> ConnectionLimit Then m_objSerivePoint.ConnectionLimit = ConnectionLimit
                    ' When the service point is already at its limit, the thread gives up the rest
                    ' of its time slice once with Sleep(0); it does not wait for a free
                    ' connection.
                    If m_objSerivePoint.CurrentConnections = ConnectionLimit Then
                        System.Threading.Thread.Sleep(0)
                    End If
                End If

            End If

            Return objWR

        End Function

        Protected Overrides Function GetWebResponse(ByVal request As System.Net.WebRequest) As System.Net.WebResponse
            Return MyBase.GetWebResponse(request)
        End Function

        Public Sub KillConnections()
            ' A 100 ms MaxIdleTime makes the shared service point close connections that sit idle
            ' longer than that. The setting stays in force for later requests to the same host.
            If m_objSerivePoint IsNot Nothing AndAlso m_objSerivePoint.CurrentConnections > 0 Then
                m_objSerivePoint.MaxIdleTime = 100
            End If
        End Sub

        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
        Public Property ConnectionLimit() As Int32
            Get
                Return m_iConnectionLimit
            End Get
            Set(ByVal Value As Int32)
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
        Public Property AuthHeader() As String
            Get
                Return m_szAuthHeader
            End Get
            Set(ByVal Value As String)
                m_szAuthHeader = Value
            End Set
        End Property

        Public Sub New()
            ' Keep-alive starts on, while chunked sending starts off and no Authorization header
            ' is sent.
            m_bKeepAlive = True
        End Sub


    End Class

    ''' <summary>
    ''' Like the other three operations, there is no Nothing check here, so calling after Dispose
    ''' raises NullReferenceException.
    ''' </summary>
    Public Function cancelTransaction(ByVal cancelTransactionRequest As SoapApis.PaydiantReference.cancelTransactionRequest) As SoapApis.PaydiantReference.cancelTransactionResponse
        Return m_objService.cancelTransaction(cancelTransactionRequest)
    End Function


    Public Function RetrieveTransactionMetadata(ByVal RetrieveTransactionMetadataRequest As SoapApis.PaydiantReference.RetrieveTransactionMetadataRequest) As SoapApis.PaydiantReference.RetrieveTransactionMetadataResponse
        Return m_objService.RetrieveTransactionMetadata(RetrieveTransactionMetadataRequest)
    End Function


    Public Function UpdateTransaction(ByVal UpdateTransactionRequest As SoapApis.PaydiantReference.UpdateTransactionRequest) As SoapApis.PaydiantReference.UpdateTransactionResponse
        Return m_objService.UpdateTransaction(UpdateTransactionRequest)
    End Function


    Public Function obtainCheckoutToken(ByVal obtainCheckoutTokenRequest As SoapApis.PaydiantReference.obtainCheckoutTokenRequest) As SoapApis.PaydiantReference.obtainCheckoutTokenResponse
        Return m_objService.obtainCheckoutToken(obtainCheckoutTokenRequest)

    End Function


End Class
