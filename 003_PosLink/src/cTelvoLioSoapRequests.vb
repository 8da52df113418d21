' Wraps a generated SOAP client for room account lookups, settlements and room postings. It adds
' control over the HTTP connection and keeps the raw request and response XML. The outer class
' owns one nested service instance, created in its constructor, and forwards its properties and
' calls to it. Keep-alive, chunking, the auth value and the connection limit are only stored on
' the nested service. They are copied onto each HTTP request as the client builds it, so a change
' takes effect on the next call. During a call the nested class wraps the message writer and
' re-reads the response, and GetRequestXml and GetResponseXml return what that captured.
Option Strict Off
Option Explicit On
Imports System
Imports System.IO
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml
Imports System.Threading
Imports System.Net
Imports Microsoft.VisualBasic
Public Class cTelvoLioSoapRequests
    ''' <summary>
    ''' The constructor sets this field and Dispose clears it. That is why the properties check it
    ''' for Nothing and fall back to empty or default values.
    ''' </summary>
    Private m_objService As cTelvoLioService = Nothing

    Public Sub New()
        m_objService = New cTelvoLioService()
    End Sub

    Public Property Url() As String
        Get
            If m_objService IsNot Nothing Then
                Return m_objService.Url
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal value As String)
            If m_objService IsNot Nothing Then
                m_objService.Url = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Any exception raised while aborting is swallowed and not reported to the caller.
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
    ''' This only shortens the idle time on the service point that the last request used. The nested
    ''' KillConnections shows the condition it checks.
    ''' </summary>
    Public Sub KillConnections()
        If m_objService IsNot Nothing Then
            m_objService.KillConnections()
        End If
    End Sub

    Public Property UserAgent() As String
        Get
            If m_objService IsNot Nothing Then
                Return m_objService.UserAgent
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal value As String)
            If m_objService IsNot Nothing Then
                Try
                    m_objService.UserAgent = value
                Catch ex As Exception

                End Try

            End If
        End Set
    End Property

    Public Property AuthHeader() As String
        Get
            If m_objService IsNot Nothing Then
                Return m_objService.AuthHeader
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal value As String)
            If m_objService IsNot Nothing Then
                Try
                    m_objService.AuthHeader = value
                Catch ex As Exception

                End Try

            End If
        End Set
    End Property

    Public Property Timeout() As Integer
        Get
            If m_objService IsNot Nothing Then
                Return m_objService.Timeout
            Else
                ' With no service, Return Nothing yields 0 for an Integer, which is the same value
                ' as an explicit zero timeout.
                Return Nothing
            End If
        End Get
        Set(ByVal value As Integer)
            If m_objService IsNot Nothing Then
                Try
                    m_objService.Timeout = value
                Catch ex As Exception

                End Try

            End If
        End Set
    End Property

    Public Property SendChunked() As Boolean
        Get
            If m_objService IsNot Nothing Then
                Return m_objService.SendChunked
            Else
                ' Nothing converts to False for a Boolean.
                Return Nothing
            End If
        End Get
        Set(ByVal value As Boolean)
            If m_objService IsNot Nothing Then
                m_objService.SendChunked = value
            End If
        End Set
    End Property

    Public Property KeepAliveService() As Boolean
        Get
            If m_objService IsNot Nothing Then
                Return m_objService.KeepAliveService
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Boolean)
            If m_objService IsNot Nothing Then
                m_objService.KeepAliveService = value
            End If
        End Set
    End Property

    Public Property Proxy() As System.Net.IWebProxy
        Get
            If m_objService IsNot Nothing Then
                Return m_objService.Proxy
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As System.Net.IWebProxy)
            If m_objService IsNot Nothing Then
                Try
                    m_objService.Proxy = value
                Catch ex As Exception

                End Try

            End If
        End Set
    End Property

    ''' <summary>
    ''' This is empty until the first call has built a message writer, and after that it always
    ''' reflects the latest request.
    ''' </summary>
    Public ReadOnly Property GetRequestXml() As String
        Get
            If m_objService IsNot Nothing Then
                Return m_objService.GetRequestXml
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property GetResponseXml() As String
        Get
            If m_objService IsNot Nothing Then
                Return m_objService.GetResponseXml
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' After this the properties return defaults. The service calls below use the field without
    ''' checking, so they must not be used after Dispose.
    ''' </summary>
    Public Sub Dispose()
        If m_objService IsNot Nothing Then
            m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub
#Region "Service Calls"

    ''' <summary>
    ''' Each call forwards directly to the nested service, and any SOAP or network exception reaches
    ''' the caller unchanged.
    ''' </summary>
    Public Function GetRoomAccounts(roomNumber As Integer, siteId As Integer) As SoapApis.TelvoLio.RoomAccount
        Return m_objService.GetRoomAccounts(roomNumber, siteId)
    End Function
    Public Function RoomSettlement(roomNumber As Integer, siteId As Integer, value As Decimal, mediaNumber As Long) As SoapApis.TelvoLio.RoomInfo
        Return m_objService.RoomSettlement(roomNumber, siteId, value, mediaNumber)
    End Function

    Public Function GetRoomInfo(roomNumber As Integer, siteId As Integer) As SoapApis.TelvoLio.RoomInfo
        Return m_objService.GetRoomInfo(roomNumber, siteId)
    End Function

    Public Function PostToRoom(roomNumber As Integer, siteId As Integer, description As String, value As Decimal) As SoapApis.TelvoLio.RoomInfo
        Return m_objService.PostToRoom(roomNumber, siteId, description, value)
    End Function


#End Region

#Region "Helper Classes"
    ''' <summary>
    ''' Subclass of the generated client that overrides the writer, reader and web request hooks to
    ''' record traffic and apply connection settings.
    ''' </summary>
    Public Class cTelvoLioService
        Inherits telvolioRoomsPostingService.PMS_WS
        Private m_bKeepAlive As Boolean
        ''' <summary>
        ''' The default of 6 is pushed onto the service point in GetWebRequest. Zero or less leaves
        ''' the service point's own limit untouched.
        ''' </summary>
        Private m_iConnectionLimit As Integer = 6

        Private m_bSendChunked As Boolean
        Private m_szAuthHeader As String = String.Empty
        ''' <summary>
        ''' Holds the service point of the last request built, so that KillConnections can act on
        ''' it.
        ''' </summary>
        Private m_objSerivePoint As ServicePoint
        Private m_objXmlWriter As XmlWriterSpy
        Private m_sResponse As String = String.Empty
        ''' <summary>
        ''' Header strings are kept between calls. Each new message writer receives all of them, in
        ''' insertion order, until ClearHeaders empties the list.
        ''' </summary>
        Private m_arrHeaders As New System.Collections.ArrayList()
        Public Sub ClearHeaders()
            m_arrHeaders.Clear()
        End Sub
        Public Sub AddHeader(ByVal szHeader As String)
            m_arrHeaders.Add(szHeader)
        End Sub
        Protected Overrides Function GetWriterForMessage(ByVal message As SoapClientMessage, ByVal bufferSize As Integer) As System.Xml.XmlWriter
            ' A new spy writer is made for every message and replaces the previous one, so
            ' GetRequestXml reflects only the latest request.
            m_objXmlWriter = New XmlWriterSpy(MyBase.GetWriterForMessage(message, bufferSize))
            For Each obj As String In m_arrHeaders
                m_objXmlWriter.AddHeader(obj)
            Next
            Return m_objXmlWriter
        End Function
        ''' <summary>
        ''' Reads the whole response into a document, keeps an indented copy for GetResponseXml,
        ''' then removes the SOAP header before deserialization. If the load throws, the error is
        ''' passed on to the caller.
        ''' </summary>
        Protected Overrides Function GetReaderForMessage(ByVal message As SoapClientMessage, ByVal bufferSize As Integer) As System.Xml.XmlReader
            Dim baseReader As XmlReader = MyBase.GetReaderForMessage(message, bufferSize)
            Dim doc As New XmlDocument()
            Try
                ' The rethrow keeps the original stack. A malformed response stops here before
                ' m_sResponse is updated, so the previous response text stays in place.
                doc.Load(baseReader)
            Catch ex As Exception
                Throw
            End Try
            ' The indented copy is taken before the header is removed, so GetResponseXml shows the
            ' header that the deserializer never sees.
            Dim sw As New StringWriter()
            Dim xwt As New XmlTextWriter(sw)
            xwt.Formatting = Formatting.Indented
            doc.WriteTo(xwt)
            Me.m_sResponse = sw.ToString
            sw.Close()
            sw.Dispose()
            xwt.Close()
            ' The stream handed to the deserializer is rebuilt from InnerXml, which has no
            ' indentation.
            Dim retVal As String = doc.InnerXml.ToString()
            'lets remove the header element
            If retVal IsNot Nothing Then
                If retVal.Length > 0 Then
                    Dim szEndElement As String = "</s:Header>"
                    ' Only the exact text <s:Header>, with that prefix and no attributes, is
                    ' matched. Example: for
                    ' <s:Envelope><s:Header>abc</s:Header><s:Body/></s:Envelope>, iStart is 12 and
                    ' iEnd is 25. iLength becomes 13, plus 11 gives 24, and Remove(12, 24) leaves
                    ' <s:Envelope><s:Body/></s:Envelope>.
                    Dim iStart As Integer = retVal.IndexOf("<s:Header>")
                    Dim iEnd As Integer = retVal.IndexOf(szEndElement)
                    Dim iLength As Integer = iEnd - iStart
                    ' If either tag is missing, nothing is removed and the response passes through
                    ' unchanged.
                    If (iStart > -1 AndAlso iEnd > -1) Then
                        iLength += szEndElement.Length
                        retVal = retVal.Remove(iStart, iLength)
                    End If
                End If
            End If

            Return XmlReader.Create(New StringReader(retVal))
        End Function

        Public ReadOnly Property GetResponseXml() As String
            Get
                If Me.m_sResponse Is Nothing Then
                    Return String.Empty
                Else
                    Return Me.m_sResponse
                End If
            End Get
        End Property

        Public ReadOnly Property GetRequestXml() As String
            Get
                If m_objXmlWriter Is Nothing Then
                    Return String.Empty
                Else
                    ' The entity references for > and < are turned back into the characters, so
                    ' escaped text inside elements shows as raw markup. The result is meant for
                    ' display and is not guaranteed to be well-formed XML.
                    Return m_objXmlWriter.Xml.Replace("&gt;", ">").Replace("&lt;", "<")
                End If
            End Get
        End Property


        Protected Overrides Function GetWebRequest(ByVal uri As System.Uri) As WebRequest
            Dim objWebRequest As WebRequest = MyBase.GetWebRequest(uri)
            ' The settings are applied only when the request is an HttpWebRequest. Other request
            ' types are returned unchanged.
            If objWebRequest IsNot Nothing AndAlso TypeOf objWebRequest Is HttpWebRequest Then
                DirectCast(objWebRequest, HttpWebRequest).KeepAlive = m_bKeepAlive
                DirectCast(objWebRequest, HttpWebRequest).SendChunked = m_bSendChunked
                If (Not String.IsNullOrEmpty(m_szAuthHeader)) Then
                    Try
                        ' The stored value is appended after Basic as-is, with no encoding, so it
                        ' must already be the encoded credential string. Any failure to add the
                        ' header is passed up to the caller.
                        DirectCast(objWebRequest, HttpWebRequest).Headers.Add("Authorization", "Basic " & m_szAuthHeader)
                    Catch ex As Exception
                        Throw
                    End Try

                End If
                ' ServicePointManager shares service points per host, so setting the limit here
                ' also affects other requests to the same endpoint in the process.
                m_objSerivePoint = DirectCast(objWebRequest, HttpWebRequest).ServicePoint
                If (Me.ConnectionLimit > 0 AndAlso m_objSerivePoint IsNot Nothing) Then
                    If m_objSerivePoint.ConnectionLimit <> ConnectionLimit Then
                        m_objSerivePoint.ConnectionLimit = ConnectionLimit
                    End If
                    ' When every allowed connection is in use, the thread yields its time slice
                    ' once. It does not wait for a connection to become free.
                    If (m_objSerivePoint.CurrentConnections = ConnectionLimit) Then
                        Thread.Sleep(0)
                    End If
                End If
            End If
            Return objWebRequest
        End Function
        Protected Overrides Function GetWebResponse(ByVal request As System.Net.WebRequest) As System.Net.WebResponse
            Return MyBase.GetWebResponse(request)
        End Function

        Public Sub KillConnections()
            If Me.m_objSerivePoint IsNot Nothing AndAlso m_objSerivePoint.CurrentConnections > 0 Then
                ' MaxIdleTime is in milliseconds. Setting it to 100 makes the service point close
                ' connections idle longer than that, rather than closing them at once. Nothing
                ' happens if no request has been built yet.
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

        Public Sub New()
            ' Keep-alive starts on, which matches the HttpWebRequest default. SendChunked starts
            ' False and the connection limit starts at 6.
            m_bKeepAlive = True
        End Sub
    End Class
#End Region
End Class
