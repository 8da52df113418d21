' Wraps a generated SOAP client for the table reservation web service so callers can tune the HTTP
' connection, add extra SOAP headers and read back the XML of the last exchange. The nested
' service subclass hooks the framework's per-call steps. GetWebRequest applies keep-alive,
' chunking, basic authorization and the connection limit. GetWriterForMessage wraps the outgoing
' writer and hands it the stored headers, and GetReaderForMessage keeps an indented copy of the
' reply and strips the SOAP header before the proxy parses it. The outer class owns one service
' instance, forwards settings to it and passes each web method call through unchanged; request and
' response XML are overwritten by every call.
Option Strict On
Option Explicit On 

Imports System.Net
Imports System.IO
Imports System.Xml
Imports PosLink.PosLinkTableResWebService

''' <summary>
''' Owns one cPosLinkTableResService for its lifetime. After Dispose the properties fall back to
''' empty or default values, while the web method calls still need the instance to exist.
''' </summary>
Public Class cPosLinkTableResSoapRequests

#Region "Class Instances Declarations"
        ''' <summary>
        ''' Set by the constructor and cleared only by Dispose; every property below checks it for
        ''' Nothing before use.
        ''' </summary>
        Private m_objService As cPosLinkTableResService = Nothing
#End Region

    Public Sub New()
        m_objService = New cPosLinkTableResService()
    End Sub

    ''' <summary>
    ''' Subclass of the generated proxy that overrides how requests are created and how messages are
    ''' written and read. Its settings are read each time a request is built, so a change applies
    ''' from the next call on.
    ''' </summary>
    Public Class cPosLinkTableResService
        Inherits PosLink.PosLinkTableResWebService.PosLinkTableResService

#Region "Instance Declarations"
        Private m_bKeepAlive As Boolean
        ''' <summary>
        ''' The default of 6 is pushed to the host's service point on each request; zero or less
        ''' leaves the service point's own limit untouched.
        ''' </summary>
        Private m_iConnectionLimit As Integer = 6
        Private m_bSendChunked As Boolean
        ''' <summary>
        ''' Appended after "Basic " without any encoding, so it must already hold the encoded
        ''' credential; empty or Nothing means no Authorization header is sent.
        ''' </summary>
        Private m_szAuthHeader As String = String.Empty
        ''' <summary>
        ''' Captured from the last request so KillConnections can reach it; stays Nothing until a
        ''' request has been built.
        ''' </summary>
        Private m_objSerivePoint As ServicePoint
        ''' <summary>
        ''' Replaced on every outgoing message, so GetRequestXml shows only the latest request.
        ''' </summary>
        Private m_objXmlWriter As XmlWriterSpy
        ''' <summary>
        ''' Indented copy of the last full response, with its SOAP header still included.
        ''' </summary>
        Private m_sResponse As String = String.Empty
        ''' <summary>
        ''' Header strings kept across calls until ClearHeaders; each one is handed to every later
        ''' request's writer, in insertion order.
        ''' </summary>
        Private m_arrHeaders As New ArrayList
#End Region

#Region "Add Custom Soap Headers"
        Public Sub ClearHeaders()
            m_arrHeaders.Clear()
        End Sub
        ''' <summary>
        ''' Duplicates are kept, so adding the same string twice passes it to the writer twice.
        ''' </summary>
        Public Sub AddHeader(ByVal szHeader As String)
            m_arrHeaders.Add(szHeader)
        End Sub
#End Region

#Region "WebService Overrides"

#Region "Get Soap Request/Response"
        ''' <summary>
        ''' Called by the framework when a request is serialised. It wraps the base writer so the
        ''' request text can be read back later, and it gives the stored headers to the wrapper
        ''' before returning it.
        ''' </summary>
        Protected Overrides Function GetWriterForMessage(ByVal message As System.Web.Services.Protocols.SoapClientMessage, ByVal bufferSize As Integer) As System.Xml.XmlWriter
            m_objXmlWriter = New XmlWriterSpy(MyBase.GetWriterForMessage(message, bufferSize))

            Dim szHeader As String
            For Each szHeader In m_arrHeaders
                m_objXmlWriter.AddHeader(szHeader)
            Next

            Return m_objXmlWriter
        End Function

        ''' <summary>
        ''' Loads the whole reply into a document and saves an indented copy for GetResponseXml. It
        ''' then returns a fresh reader over the text with the SOAP header removed, so the generated
        ''' proxy deserialises an envelope with no header elements.
        ''' </summary>
        Protected Overrides Function GetReaderForMessage(ByVal message As System.Web.Services.Protocols.SoapClientMessage, ByVal bufferSize As Integer) As System.Xml.XmlReader
            Dim objXmlReader As XmlReader = MyBase.GetReaderForMessage(message, bufferSize)
            Dim ObjXmlDoc As New XmlDocument
            ' A load failure is passed on to the caller with its original cause.
            Try
                ObjXmlDoc.Load(objXmlReader)
            Catch ex As Exception
                Throw
            End Try

            ' The indented form is only kept for display; the reader handed back is built from
            ' InnerXml instead.
            Dim writer As New StringWriter()
            Dim xmlWriter As New XmlTextWriter(writer)

            xmlWriter.Formatting = Formatting.Indented
            ObjXmlDoc.WriteTo(xmlWriter)
            Me.m_sResponse = writer.ToString()
            writer.Close()
            writer.Dispose()
            xmlWriter.Close()

            ' Example: with "<s:Header>" at index 40 and "</s:Header>" at 90, res is 50 plus the
            ' 11 characters of the closing tag. That removes 61 characters from index 40, ending
            ' just after the closing tag. Only the first header block using the "s" prefix is
            ' matched.
            Dim szXml As String = ObjXmlDoc.InnerXml.ToString
            If Not szXml Is Nothing AndAlso szXml.Length > 0 Then
                Dim pattern As String = "</s:Header>"
                Dim start As Integer = szXml.IndexOf("<s:Header>")
                Dim EndTag As Integer = szXml.IndexOf(pattern)
                Dim res As Integer = EndTag - start
                ' Both tags must be found; a reply with no header, or with another prefix, is
                ' passed on exactly as loaded.
                If start > -1 AndAlso EndTag > -1 Then
                    res += pattern.Length
                    szXml = szXml.Remove(start, res)
                End If
            End If

            Return XmlReader.Create(New StringReader(szXml))
        End Function
        ''' <summary>
        ''' Returns the indented reply saved by GetReaderForMessage, or empty before any reply has
        ''' been read.
        ''' </summary>
        Public ReadOnly Property GetResponseXml() As String
            Get
                If Me.m_sResponse Is Nothing Then
                    Return String.Empty
                End If
                Return Me.m_sResponse
            End Get
        End Property
        ''' <summary>
        ''' Reads the wrapped writer's Xml text and turns "&amp;gt;" and "&amp;lt;" back into "&gt;"
        ''' and "&lt;", so escaped markup in the request shows as raw tags. Returns empty before any
        ''' request has been written.
        ''' </summary>
        Public ReadOnly Property GetRequestXml() As String
            Get
                If Me.m_objXmlWriter Is Nothing Then
                    Return String.Empty
                End If
                Return m_objXmlWriter.Xml.Replace("&gt;", ">").Replace("&lt;", "<")
            End Get
        End Property
#End Region

#Region "Set Webservice Url"
        ''' <summary>
        ''' Runs for each call before it is sent. It applies the keep-alive, chunking and
        ''' authorization settings, records the host's service point and sets that point's
        ''' connection limit to ConnectionLimit. Requests that are not HTTP are returned unchanged.
        ''' </summary>
        Protected Overrides Function GetWebRequest(ByVal uri As System.Uri) As System.Net.WebRequest
            Dim objWebRequest As System.Net.WebRequest = MyBase.GetWebRequest(uri)

            If Not objWebRequest Is Nothing AndAlso TypeOf (objWebRequest) Is System.Net.HttpWebRequest Then
                CType(objWebRequest, System.Net.HttpWebRequest).KeepAlive = Me.m_bKeepAlive
                CType(objWebRequest, System.Net.HttpWebRequest).SendChunked = Me.m_bSendChunked

                If Not String.IsNullOrEmpty(m_szAuthHeader) Then
                    ' A failure to add the header is passed on to the caller.
                    Try
                        CType(objWebRequest, System.Net.HttpWebRequest).Headers.Add("Authorization", "Basic " + m_szAuthHeader)
                    Catch ex As Exception
                        Throw
                    End Try
                End If
                ' A service point is shared by all requests to the same host, so the limit set
                ' here also governs other clients talking to that host.
                Me.m_objSerivePoint = CType(objWebRequest, System.Net.HttpWebRequest).ServicePoint

                If Me.ConnectionLimit > 0 AndAlso Not Me.m_objSerivePoint Is Nothing Then
                    If Me.m_objSerivePoint.ConnectionLimit <> Me.ConnectionLimit Then
                        Me.m_objSerivePoint.ConnectionLimit = Me.ConnectionLimit
                    End If

                    ' When the shared limit is already reached, the thread yields the rest of its
                    ' time slice before the request is returned.
                    If Me.m_objSerivePoint.CurrentConnections = Me.ConnectionLimit Then
                        Threading.Thread.Sleep(0)
                    End If
                End If
            End If

            Return objWebRequest
        End Function

        Protected Overrides Function GetWebResponse(ByVal request As System.Net.WebRequest) As System.Net.WebResponse
            Return MyBase.GetWebResponse(request)
        End Function

#End Region

        ''' <summary>
        ''' Sets a 100 ms idle time on the last used service point so its connections close soon
        ''' after going idle. Does nothing if no request has been built yet or no connections are
        ''' open.
        ''' </summary>
        Public Sub KillConnections()
            If Not m_objSerivePoint Is Nothing AndAlso Me.m_objSerivePoint.CurrentConnections > 0 Then
                Me.m_objSerivePoint.MaxIdleTime = 100
            End If
        End Sub

#Region "Dispose"
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub
#End Region

#End Region

#Region "Properties"
        Public Property KeepAliveService() As Boolean
            Get
                Return Me.m_bKeepAlive
            End Get
            Set(ByVal value As Boolean)
                Me.m_bKeepAlive = value
            End Set
        End Property

        Public Property ConnectionLimit() As Integer
            Get
                Return Me.m_iConnectionLimit
            End Get
            Set(ByVal value As Integer)
                Me.m_iConnectionLimit = value
            End Set
        End Property

        Public Property SendChunked() As Boolean
            Get
                Return Me.m_bSendChunked
            End Get
            Set(ByVal value As Boolean)
                Me.m_bSendChunked = value
            End Set
        End Property

        Public Property AuthHeader() As String
            Get
                Return Me.m_szAuthHeader
            End Get
            Set(ByVal value As String)
                Me.m_szAuthHeader = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Keep-alive starts on, while chunked sending starts off and the limit starts at 6 from
        ''' the field initialisers.
        ''' </summary>
        Public Sub New()
            Me.m_bKeepAlive = True
        End Sub

    End Class

#Region "Public Properties and Methods"

#Region "Webservice Overrides"

#Region "Url"
    ''' <summary>
    ''' A new Url only affects later calls; the getter returns empty once the service has been
    ''' disposed.
    ''' </summary>
    Public Property Url() As String
        Get
            If Not m_objService Is Nothing Then
                Return m_objService.Url
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal value As String)
            If Not m_objService Is Nothing Then
                m_objService.Url = value
            End If
        End Set
    End Property
#End Region

#Region "Abort"
    ''' <summary>
    ''' Any exception raised by the service's Abort is swallowed, so callers never see one from
    ''' here.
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

#Region "KillConnections"
    Public Sub KillConnections()
        If Not m_objService Is Nothing Then
            m_objService.KillConnections()
        End If
    End Sub
#End Region

#Region "UserAgent"
    ''' <summary>
    ''' The setter discards any exception from the service, so a rejected value leaves the previous
    ''' one in place without telling the caller.
    ''' </summary>
    Public Property UserAgent() As String
        Get
            If Not m_objService Is Nothing Then
                Return m_objService.UserAgent
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal value As String)
            If Not m_objService Is Nothing Then
                Try
                    m_objService.UserAgent = value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property
#End Region

#Region "AuthHeader"
    ''' <summary>
    ''' Stored on the service and read when the next request is built; a failed set is swallowed, as
    ''' for UserAgent.
    ''' </summary>
    Public Property AuthHeader() As String
        Get
            If Not m_objService Is Nothing Then
                Return m_objService.AuthHeader
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal value As String)
            If Not m_objService Is Nothing Then
                Try
                    m_objService.AuthHeader = value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property
#End Region

#Region "Timeout"
    ''' <summary>
    ''' Returns 0 once disposed; the setter discards any error raised for the value.
    ''' </summary>
    Public Property Timeout() As Integer
        Get
            If Not m_objService Is Nothing Then
                Return m_objService.Timeout
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Integer)
            If Not m_objService Is Nothing Then
                Try
                    m_objService.Timeout = value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property
#End Region

#Region "SendChunked"
    ''' <summary>
    ''' This setter has no exception guard, because it only stores a field on the service.
    ''' </summary>
    Public Property SendChunked() As Boolean
        Get
            If Not m_objService Is Nothing Then
                Return m_objService.SendChunked
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If Not m_objService Is Nothing Then
                m_objService.SendChunked = value
            End If
        End Set
    End Property
#End Region

#Region "KeepAliveService"
    Public Property KeepAliveService() As Boolean
        Get
            If Not m_objService Is Nothing Then
                Return m_objService.KeepAliveService
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If Not m_objService Is Nothing Then
                m_objService.KeepAliveService = value
            End If
        End Set
    End Property
#End Region

#Region "Proxy"
    ''' <summary>
    ''' Returns Nothing after Dispose; a failed set is ignored silently.
    ''' </summary>
    Public Property Proxy() As System.Net.IWebProxy
        Get
            If Not m_objService Is Nothing Then
                Return m_objService.Proxy
            Else
                Return Nothing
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

#Region "GetRequestXml"
    ''' <summary>
    ''' Text of the latest request, or empty if none was written or the service has been disposed.
    ''' </summary>
    Public ReadOnly Property GetRequestXml() As String
        Get
            If Not m_objService Is Nothing Then
                Return m_objService.GetRequestXml
            Else
                Return String.Empty
            End If
        End Get
    End Property
#End Region

#Region "GetResponseXml"
    Public ReadOnly Property GetResponseXml() As String
        Get
            If Not m_objService Is Nothing Then
                Return m_objService.GetResponseXml
            Else
                Return String.Empty
            End If
        End Get
    End Property

#End Region

#Region "Dispose"
    ''' <summary>
    ''' Releases the service and drops the reference. Afterwards getters return empty or default
    ''' values and setters do nothing, and a second call has no effect.
    ''' </summary>
    Public Sub Dispose()
        If Not m_objService Is Nothing Then
            m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub

#End Region

#End Region

#Region "Calling Web Service Methods"


#Region "ServiceTest"
    ''' <summary>
    ''' Uses m_objService without a Nothing check, so it must be called before Dispose; the proxy's
    ''' result is returned as is.
    ''' </summary>
    Public Function ServiceTest(ByVal szKey As String) As cServiceTestResult
        Return m_objService.ServiceTest(szKey)
    End Function
#End Region

#Region "SetCheckInStatus"
    ''' <summary>
    ''' The business date and time are passed unchanged as separate day, month, year, hour and
    ''' minute numbers, together with the status value and table identifiers.
    ''' </summary>
    Public Function SetCheckInStatus(ByVal szKey As String, ByVal szBookingRef As String, ByVal lTableNo As Long, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal eStatus As eCheckInStatus, ByVal lCashedOffTablesID As Long) As cSetCheckInStatusResult
        Return m_objService.SetCheckInStatus(szKey, szBookingRef, lTableNo, iBusDay, iBusMonth, iBusYear, iHour, iMin, eStatus, lCashedOffTablesID)
    End Function
#End Region

#Region "GetCashedOffTables"
    ''' <summary>
    ''' Same precondition as the other calls: the service must not have been disposed.
    ''' </summary>
    Public Function GetCashedOffTables(ByVal szKey As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal eType As eNumCashedOffTablesType) As cGetCashedOffTablesResult
        Return m_objService.GetCashedOffTables(szKey, iDay, iMonth, iYear, eType)
    End Function
#End Region

#Region "GetBookingInfo"
    Public Function GetBookingInfo(ByVal szKey As String, ByVal szBookingRef As String) As cGetBookingInfoResult
        Return m_objService.GetBookingInfo(szKey, szBookingRef)
    End Function
#End Region

#Region "GetLiveResBookings"
    ''' <summary>
    ''' Passes the business day, month and year straight through; no date validation happens here.
    ''' </summary>
    Public Function GetLiveResBookings(ByVal szKey As String, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer) As cGetBookingsResult
        Return m_objService.GetLiveResBookings(szKey, iBusDay, iBusMonth, iBusYear)
    End Function
#End Region
#End Region

#End Region

End Class
