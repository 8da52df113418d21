' Wraps a generated SOAP client for the booking and check-in web service, adding control over HTTP
' settings and a way to read back the XML of the latest call. The nested service class overrides
' the proxy's hooks. Requests get keep-alive, chunking, Basic authorization and a connection limit
' as they are created, and outgoing messages are written through a capturing writer. Replies are
' buffered, stored as indented text and stripped of their SOAP header before the proxy reads them.
' The outer class owns a single service instance from construction until Dispose and forwards
' every setting and web method to it.
Imports System.Xml
Imports System.IO

Public Class cPosLinkPlayLinkSoapRequests
    ''' <summary>
    ''' Proxy subclass whose overrides fire on each web method call, so the stored request writer
    ''' and reply text always describe the latest call made through it.
    ''' </summary>
    Public Class cPosLinkPlayLinkService
        Inherits PosLinkPlayLinkWebService.PosLinkPlayLinkService

        Private m_bKeepAlive As Boolean
        Private m_iConnectionLimit As Integer
        Private m_bSendChunked As Boolean
        Private m_szAuthHeader As String

        ''' <summary>
        ''' Set by GetWebRequest on each HTTP request and used later by KillConnections; Nothing
        ''' before any call.
        ''' </summary>
        Private m_objSerivePoint As System.Net.ServicePoint

        ''' <summary>
        ''' Recreated for every outgoing message and read by GetRequestXml.
        ''' </summary>
        Private m_objXmlWriter As XmlWriterSpy

        ''' <summary>
        ''' Indented reply text recorded before the header is removed.
        ''' </summary>
        Private m_sResponse As String

        ''' <summary>
        ''' Persist across calls and are passed to the writer of every message until ClearHeaders
        ''' empties the list.
        ''' </summary>
        Private m_arrHeaders As ArrayList

        ''' <summary>
        ''' Starts with keep-alive on, a connection limit of six, chunking off and an empty
        ''' authorization value, meaning no header.
        ''' </summary>
        Sub New()
            MyBase.New()
            m_iConnectionLimit = 6
            m_szAuthHeader = String.Empty
            m_sResponse = String.Empty
            m_arrHeaders = New ArrayList
            m_bKeepAlive = True
        End Sub

        Public Sub ClearHeaders()
            m_arrHeaders.Clear()
        End Sub

        Public Sub AddHeader(ByVal szHeader As String)
            m_arrHeaders.Add(szHeader)
        End Sub

        ''' <summary>
        ''' The base writer is wrapped so the request can be read back afterwards, and each stored
        ''' header string is handed to it before serialisation begins.
        ''' </summary>
        Protected Overrides Function GetWriterForMessage(ByVal message As System.Web.Services.Protocols.SoapClientMessage, ByVal bufferSize As Integer) As System.Xml.XmlWriter

            m_objXmlWriter = New XmlWriterSpy(MyBase.GetWriterForMessage(message, bufferSize))

            For Each szHeader As String In m_arrHeaders
                m_objXmlWriter.AddHeader(szHeader)
            Next

            Return m_objXmlWriter

        End Function

        ''' <summary>
        ''' The reply stream can be read only once, so it is loaded fully into a document that then
        ''' feeds both the stored text and a new reader.
        ''' </summary>
        Protected Overrides Function GetReaderForMessage(ByVal message As System.Web.Services.Protocols.SoapClientMessage, ByVal bufferSize As Integer) As System.Xml.XmlReader

            Dim objXmlReader As XmlReader
            Dim objXmlDocument As XmlDocument

            objXmlReader = MyBase.GetReaderForMessage(message, bufferSize)

            objXmlDocument = New XmlDocument

            ' A load failure is passed on to the caller with its original cause.
            Try
                objXmlDocument.Load(objXmlReader)
            Catch ex As Exception
                Throw
            End Try

            ' Writes an indented copy for GetResponseXml; the reader handed to the proxy is built
            ' from InnerXml, not from this copy.
            Dim sw As New StringWriter
            Dim xmlTW As XmlTextWriter = New XmlTextWriter(sw)
            xmlTW.Formatting = System.Xml.Formatting.Indented
            objXmlDocument.WriteTo(xmlTW)
            m_sResponse = sw.ToString
            sw.Close()
            sw.Dispose()
            xmlTW.Close()


            Dim sResult As String = objXmlDocument.InnerXml.ToString

            ' Cuts from the first "<s:Header>" through the first "</s:Header>". Example: for
            ' "<s:Envelope><s:Header>x</s:Header><s:Body/></s:Envelope>" the start is 12, the end
            ' is 23, and 11 + 11 = 22 characters are removed, which is the whole header element.
            ' Other prefixes, or a header tag with attributes, are not matched, and if either tag
            ' is missing nothing is cut.
            If sResult IsNot Nothing AndAlso sResult.Length > 0 Then
                Dim sEndHeader As String = "</s:Header>"
                Dim iHeaderStartIndex = sResult.IndexOf("<s:Header>")
                Dim iHeaderEndIndex = sResult.IndexOf(sEndHeader)
                Dim iHeaderTextToRemove = iHeaderEndIndex - iHeaderStartIndex
                If iHeaderStartIndex > -1 AndAlso iHeaderEndIndex > -1 Then
                    iHeaderTextToRemove += sEndHeader.Length
                    sResult = sResult.Remove(iHeaderStartIndex, iHeaderTextToRemove)
                End If

            End If

            ' Load consumed the original reader, so a new one is created over the edited text.
            Return XmlReader.Create(New StringReader(sResult))

        End Function

        ''' <summary>
        ''' Returns an empty string before the first reply; afterwards, the latest reply with its
        ''' header still present.
        ''' </summary>
        ReadOnly Property GetResponseXml() As String
            Get
                If m_sResponse Is Nothing Then
                    Return String.Empty
                Else
                    Return m_sResponse
                End If
            End Get
        End Property

        ReadOnly Property GetRequestXml() As String
            Get
                If m_objXmlWriter Is Nothing Then
                    Return String.Empty
                Else
                    ' Only &gt; and &lt; are unescaped, for readability; other entities such as
                    ' &amp; stay as written. This holds the most recent request only, since each
                    ' message gets a new writer.
                    Return m_objXmlWriter.Xml.Replace("&gt;", ">").Replace("&lt;", "<")
                End If
            End Get
        End Property

        ''' <summary>
        ''' Called for every HTTP request, so the current values of the settings below apply from
        ''' the next call onward; requests that are not HttpWebRequest pass through unchanged.
        ''' </summary>
        Protected Overrides Function GetWebRequest(ByVal uri As System.Uri) As System.Net.WebRequest
            Dim objWR As System.Net.WebRequest

            objWR = MyBase.GetWebRequest(uri)
            If objWR IsNot Nothing AndAlso TypeOf (objWR) Is System.Net.HttpWebRequest Then

                CType(objWR, Net.HttpWebRequest).KeepAlive = m_bKeepAlive
                CType(objWR, Net.HttpWebRequest).SendChunked = m_bSendChunked

                ' An empty value means no Authorization header is sent. The value follows "Basic "
                ' as given, so it must already be the encoded credential string. If adding the
                ' header fails, the error is passed on to the caller.
                If Not String.IsNullOrEmpty(m_szAuthHeader) Then
                    Try
                        CType(objWR, Net.HttpWebRequest).Headers.Add("Authorization", "Basic " & m_szAuthHeader)
                    Catch ex As Exception
                        Throw
                    End Try
                End If

                ' The service point is shared per endpoint across the process, so changing its
                ' limit affects every request to that host. The limit is left alone when
                ' ConnectionLimit is zero or less.
                m_objSerivePoint = CType(objWR, Net.HttpWebRequest).ServicePoint
                If ConnectionLimit > 0 AndAlso m_objSerivePoint IsNot Nothing Then

                    If m_objSerivePoint.ConnectionLimit <> ConnectionLimit Then m_objSerivePoint.ConnectionLimit = ConnectionLimit

                    ' With all allowed connections in use, the thread yields its time slice once
                    ' and then continues without further waiting.
                    If m_objSerivePoint.CurrentConnections = ConnectionLimit Then
                        System.Threading.Thread.Sleep(0)
                    End If
                End If

            End If
            Return objWR
        End Function

        ''' <summary>
        ''' Adds nothing to the base behaviour.
        ''' </summary>
        Protected Overrides Function GetWebResponse(ByVal request As System.Net.WebRequest) As System.Net.WebResponse
            Return MyBase.GetWebResponse(request)
        End Function

        ''' <summary>
        ''' Shortens the idle timeout of the last used service point to 100 milliseconds while it
        ''' has connections, so idle pooled connections are closed by the framework soon after; it
        ''' has no effect before any request.
        ''' </summary>
        Public Sub KillConnections()

            If m_objSerivePoint IsNot Nothing Then
                If m_objSerivePoint.CurrentConnections > 0 Then
                    m_objSerivePoint.MaxIdleTime = 100
                End If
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
        ''' Read on each request; zero or a negative value disables the adjustment.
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

        Public Property AuthHeader() As String
            Get
                Return m_szAuthHeader
            End Get
            Set(ByVal Value As String)
                m_szAuthHeader = Value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Created in the constructor and released only by Dispose; the property wrappers fall back to
    ''' defaults once it is Nothing.
    ''' </summary>
    Private m_objService As cPosLinkPlayLinkService = Nothing

#Region " New() - Dispose() "
    Public Sub New()
        MyBase.New()
        m_objService = New cPosLinkPlayLinkService
    End Sub
#End Region

#Region " Service Property / Helper Methods "

#Region " Url "
    Public Property Url() As String
        Get
            If m_objService Is Nothing Then
                Return String.Empty
            Else
                Return m_objService.Url
            End If
        End Get
        Set(ByVal Value As String)
            If Not m_objService Is Nothing Then m_objService.Url = Value
        End Set
    End Property
#End Region

#Region " Abort() "
    ''' <summary>
    ''' Any error raised while aborting the current call is discarded.
    ''' </summary>
    Public Sub Abort()
        If Not m_objService Is Nothing Then
            Try
                m_objService.Abort()
            Catch ex As Exception
            End Try
        End If
    End Sub
#End Region

#Region " KillConnections() "
    Public Sub KillConnections()
        If Not m_objService Is Nothing Then
            m_objService.KillConnections()
        End If
    End Sub
#End Region

#Region " User Agent "
    Public Property UserAgent() As String
        Get
            If m_objService Is Nothing Then
                Return String.Empty
            Else
                Return m_objService.UserAgent
            End If
        End Get
        Set(ByVal Value As String)
            If Not m_objService Is Nothing Then
                Try
                    m_objService.UserAgent = Value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property
#End Region

#Region " Auth Header "
    Public Property AuthHeader() As String
        Get
            If m_objService Is Nothing Then
                Return String.Empty
            Else
                Return m_objService.AuthHeader
            End If
        End Get
        Set(ByVal Value As String)
            ' As with UserAgent, Timeout and Proxy, a setter exception is swallowed and the old
            ' value kept, while Url, SendChunked and KeepAliveService let errors through.
            If Not m_objService Is Nothing Then
                Try
                    m_objService.AuthHeader = Value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property
#End Region

#Region " Timeout "
    ''' <summary>
    ''' Value is in milliseconds, and 0 is returned after Dispose.
    ''' </summary>
    Public Property Timeout() As Integer
        Get
            If m_objService Is Nothing Then
                Return 0
            Else
                Return m_objService.Timeout
            End If
        End Get
        Set(ByVal Value As Integer)
            If Not m_objService Is Nothing Then
                Try
                    m_objService.Timeout = Value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property
#End Region

#Region " Send Chunked "
    Public Property SendChunked() As Boolean
        Get
            If m_objService Is Nothing Then
                Return False
            Else
                Return m_objService.SendChunked
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Not m_objService Is Nothing Then m_objService.SendChunked = Value
        End Set
    End Property
#End Region

#Region " Keep Alive Service "
    Public Property KeepAliveService() As Boolean
        Get
            If m_objService Is Nothing Then
                Return False
            Else
                Return m_objService.KeepAliveService
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Not m_objService Is Nothing Then m_objService.KeepAliveService = Value
        End Set
    End Property
#End Region

#Region " Proxy "
    Public Property Proxy() As System.Net.IWebProxy
        Get
            If m_objService Is Nothing Then
                Return Nothing
            Else
                Return m_objService.Proxy
            End If
        End Get
        Set(ByVal value As System.Net.IWebProxy)
            If Not m_objService Is Nothing Then
                Try
                    m_objService.Proxy = value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property
#End Region

    Public ReadOnly Property GetRequestXml() As String
        Get
            If m_objService Is Nothing Then
                Return String.Empty
            Else
                Return m_objService.GetRequestXml
            End If
        End Get
    End Property

    Public ReadOnly Property GetResponseXml() As String
        Get
            If m_objService Is Nothing Then
                Return String.Empty
            Else
                Return m_objService.GetResponseXml
            End If
        End Get
    End Property

    ''' <summary>
    ''' Safe to call again, since the second call finds Nothing and does nothing; the web methods
    ''' below do not check for Nothing and must not be used afterwards.
    ''' </summary>
    Public Sub Dispose()
        If Not m_objService Is Nothing Then
            m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub

#End Region

#Region " Webmethods "

    ''' <summary>
    ''' Every web method passes its arguments straight to the proxy and returns its result; szKey is
    ''' always the first argument.
    ''' </summary>
    Public Function ServiceTest(ByVal szKey As String) As SoapApis.PlayLinkReference.cServiceTestResult
        Return m_objService.ServiceTest(szKey)
    End Function

    ''' <summary>
    ''' The day is given as separate day, month and year integers, with iBookingArea and eStatus
    ''' passed on as given.
    ''' </summary>
    Public Function GetPlayLinkBookings(ByVal szKey As String, ByVal iBookingArea As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal eStatus As SoapApis.PlayLinkReference.eBookingStatus) As SoapApis.PlayLinkReference.cGetPlayLinkBookingsResult
        Return m_objService.GetPlayLinkBookings(szKey, iBookingArea, iDay, iMonth, iYear, eStatus)
    End Function

    Public Function GetCheckInData(ByVal szKey As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer) As SoapApis.PlayLinkReference.cGetCheckInDataResult
        Return m_objService.GetCheckInData(szKey, iDay, iMonth, iYear)
    End Function

    Public Function GetPlayLinkBooking(ByVal szKey As String, ByVal lBookingRef As Long) As SoapApis.PlayLinkReference.cGetPlayLinkBookingResult
        Return m_objService.GetPlayLinkBooking(szKey, lBookingRef)
    End Function
    Public Function GetPlayLinkBookingsDetail(ByVal szKey As String, ByVal lHeadID As Long) As SoapApis.PlayLinkReference.cGetPlayLinkBookingsDetailResult
        Return m_objService.GetPlayLinkBookingsDetail(szKey, lHeadID)
    End Function

    ''' <summary>
    ''' The data buffer and its stated length go to the proxy together unchanged; eCheckMode reuses
    ''' the booking status enum to choose the operation.
    ''' </summary>
    Public Function HandlePlayLinkCheckInCheckOut(ByVal szKey As String, ByVal sFileName As String, ByVal arrBuff() As Byte, ByVal lDataLength As Long, ByVal eCheckMode As SoapApis.PlayLinkReference.eBookingStatus) As SoapApis.PlayLinkReference.cHandlePlayLinkCheckInCheckOutResult
        Return m_objService.HandlePlayLinkCheckInCheckOut(szKey, sFileName, arrBuff, lDataLength, eCheckMode)
    End Function

    Public Function UpdatePlayLinkBooking(ByVal szKey As String, ByVal sFileName As String, ByVal arrBuff() As Byte, ByVal lDataLength As Long) As SoapApis.PlayLinkReference.cUpdatePlayLinkBookingResult
        Return m_objService.UpdatePlayLinkBooking(szKey, sFileName, arrBuff, lDataLength)
    End Function

#End Region

End Class
