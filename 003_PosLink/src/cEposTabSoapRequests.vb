' Wraps a generated SOAP client for the tab service so that callers can make tab calls, control
' how the HTTP connection behaves and read back the raw XML of each exchange. The nested class
' overrides the protocol hooks. Each outgoing call gets an HTTP request set up with keep-alive,
' chunking, an optional Basic Authorization header and a per-host connection limit. Its message
' writer is wrapped in XmlWriterSpy with any queued headers added. Its response is saved as
' indented text before the SOAP header block is cut from what the generated code parses. The outer
' class owns one instance, forwards settings to it behind null guards and passes each service call
' straight through.
Imports System.IO
Imports System.Xml
Imports System.Web.Services.Protocols
Imports System.Net

''' <summary>
''' Every member goes through m_objService, which the constructor creates and only Dispose sets back
''' to Nothing.
''' </summary>
Public Class cEposTabSoapRequests
    ''' <summary>
    ''' The SOAP base class builds the web request before it writes the message and fetches the
    ''' response before it reads it, so the overrides below run in that order on each call.
    ''' </summary>
    Public Class cEposTabService
        Inherits EposTabService.EposTabService

        ''' <summary>
        ''' Copied onto every HttpWebRequest; the default True keeps the connection open between
        ''' calls.
        ''' </summary>
        Private m_bKeepAlive As Boolean = True

        ''' <summary>
        ''' Defaults to 6; a value of 0 or below leaves the service point's own limit as it is.
        ''' </summary>
        Private m_iConnectionLimit As Integer = 6

        Private m_bSendChunked As Boolean

        ''' <summary>
        ''' Nothing or an empty string means no Authorization header is added.
        ''' </summary>
        Private m_szAuthHeader As String = String.Empty

        ''' <summary>
        ''' Holds the service point of the most recent HTTP request, so it stays Nothing until the
        ''' first call is made.
        ''' </summary>
        Private m_objSerivePoint As System.Net.ServicePoint

        ''' <summary>
        ''' Replaced for each outgoing message, so it only reflects the latest request.
        ''' </summary>
        Private m_objXmlWriter As XmlWriterSpy

        ''' <summary>
        ''' Indented copy of the latest response, including its SOAP header.
        ''' </summary>
        Private m_sResponse As String = String.Empty

        ''' <summary>
        ''' Kept across calls until ClearHeaders; every new writer receives all of them.
        ''' </summary>
        Private m_arrHeaders As New System.Collections.ArrayList

        Public Sub ClearHeaders()
            m_arrHeaders.Clear()
        End Sub

        Public Sub AddHeader(ByVal szHeader As String)
            m_arrHeaders.Add(szHeader)
        End Sub

        Protected Overrides Function GetWriterForMessage(ByVal message As System.Web.Services.Protocols.SoapClientMessage, ByVal bufferSize As Integer) As System.Xml.XmlWriter
            ' The generated serializer writes through the spy, which forwards to the base writer.
            m_objXmlWriter = New XmlWriterSpy(MyBase.GetWriterForMessage(message, bufferSize))

            ' Headers are added in the order they were queued, and a header queued twice is added
            ' twice.
            For Each szHeader As String In m_arrHeaders
                m_objXmlWriter.AddHeader(szHeader)
            Next

            GetWriterForMessage = m_objXmlWriter
        End Function

        Protected Overrides Function GetReaderForMessage(ByVal message As System.Web.Services.Protocols.SoapClientMessage, ByVal bufferSize As Integer) As System.Xml.XmlReader
            ' This reader is read to the end here, so the generated code parses the new reader
            ' returned below instead.
            Dim objXmlReader As System.Xml.XmlReader = MyBase.GetReaderForMessage(message, bufferSize)

            Dim objXmlDocument As New System.Xml.XmlDocument

            ' When parsing fails the parse error is passed on to the caller.
            Try
                objXmlDocument.Load(objXmlReader)
            Catch ex As Exception
                Throw
            End Try

            ' The indented copy is taken before the header is removed, so GetResponseXml still
            ' shows the header.
            Dim objStringWriter As New StringWriter

            Dim objXmlTextWriter As New System.Xml.XmlTextWriter(objStringWriter)

            objXmlTextWriter.Formatting = Formatting.Indented

            objXmlDocument.WriteTo(objXmlTextWriter)

            m_sResponse = objStringWriter.ToString()

            objStringWriter.Close()

            objStringWriter.Dispose()

            objXmlTextWriter.Close()

            ' The unindented markup is what gets parsed, so the indenting above does not affect
            ' the result.
            Dim szXMLResponse As String = objXmlDocument.InnerXml.ToString

            If (Not szXMLResponse Is Nothing) AndAlso (szXMLResponse.Length > 0) Then
                Dim szHeaderEndTag As String = "</s:Header>"

                ' Example: for "<s:Envelope><s:Header>abc</s:Header><s:Body>" the start is 12 and
                ' the end tag is at 25, so the length becomes 13 + 11 = 24 and Remove(12, 24)
                ' leaves "<s:Envelope><s:Body>".
                Dim iStartHeaderIndex As Integer = szXMLResponse.IndexOf("<s:Header>")
                Dim iEndHeaderIndex As Integer = szXMLResponse.IndexOf(szHeaderEndTag)
                Dim iHeaderLength As Integer = iEndHeaderIndex - iStartHeaderIndex

                ' Only the first header block is matched, and only with the literal "s:" prefix;
                ' any other prefix leaves the header in place.
                If (iStartHeaderIndex > -1) AndAlso (iEndHeaderIndex > -1) Then
                    iHeaderLength += szHeaderEndTag.Length
                    szXMLResponse = szXMLResponse.Remove(iStartHeaderIndex, iHeaderLength)
                End If
            End If

            ' The generated code deserializes from this string, which no longer contains the
            ' header.
            Return System.Xml.XmlReader.Create(New StringReader(szXMLResponse))
        End Function

        Public ReadOnly Property GetResponseXml() As String
            Get
                If m_sResponse Is Nothing Then
                    Return String.Empty
                Else
                    Return m_sResponse
                End If
            End Get
        End Property

        Public ReadOnly Property GetRequestXml() As String
            Get
                If m_objXmlWriter Is Nothing Then
                    Return String.Empty
                Else
                    ' Every escaped &gt; and &lt; in the spy's text becomes an angle bracket,
                    ' including any inside element values.
                    Return m_objXmlWriter.Xml.Replace("&gt;", ">").Replace("&lt;", "<")
                End If
            End Get
        End Property

        Protected Overrides Function GetWebRequest(ByVal uri As System.Uri) As System.Net.WebRequest
            GetWebRequest = MyBase.GetWebRequest(uri)

            ' Requests that are not HTTP are returned without any of the settings below.
            If (Not GetWebRequest Is Nothing) AndAlso (TypeOf GetWebRequest Is System.Net.HttpWebRequest) Then
                DirectCast(GetWebRequest, HttpWebRequest).KeepAlive = m_bKeepAlive
                DirectCast(GetWebRequest, HttpWebRequest).SendChunked = m_bSendChunked

                If Not String.IsNullOrEmpty(m_szAuthHeader) Then
                    Try
                        ' The stored text is sent verbatim after "Basic ", so it must already be
                        ' in the form the Basic scheme expects.
                        DirectCast(GetWebRequest, HttpWebRequest).Headers.Add("Authorization", "Basic " + m_szAuthHeader)
                    Catch ex As Exception
                        Throw
                    End Try
                End If

                ' get service point
                m_objSerivePoint = DirectCast(GetWebRequest, HttpWebRequest).ServicePoint

                ' set connection limit
                If (ConnectionLimit > 0) AndAlso (Not m_objSerivePoint Is Nothing) Then
                    ' A service point is shared by requests to the same host across the process,
                    ' so this limit also applies to other clients calling that host.
                    If m_objSerivePoint.ConnectionLimit <> ConnectionLimit Then
                        m_objSerivePoint.ConnectionLimit = ConnectionLimit
                    End If

                    ' are we at the connection limit?
                    If m_objSerivePoint.CurrentConnections = ConnectionLimit Then
                        ' we are at the connection limit so wait
                        System.Threading.Thread.Sleep(0)
                    End If
                End If

            End If
        End Function

        Protected Overrides Function GetWebResponse(ByVal request As System.Net.WebRequest) As System.Net.WebResponse
            GetWebResponse = MyBase.GetWebResponse(request)
        End Function

        Public Sub KillConnections()
            If (Not m_objSerivePoint Is Nothing) AndAlso (m_objSerivePoint.CurrentConnections > 0) Then
                ' MaxIdleTime is in milliseconds, so connections are not closed at once; each is
                ' dropped once it has been idle for 100 ms.
                m_objSerivePoint.MaxIdleTime = 100
            End If
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Read by GetWebRequest, so a change takes effect on the next call only.
        ''' </summary>
        Public Property KeepAliveService() As Boolean
            Get
                Return m_bKeepAlive
            End Get
            Set(ByVal value As Boolean)
                m_bKeepAlive = value
            End Set
        End Property

        ''' <summary>
        ''' Not exposed by the outer class, so its default of 6 applies unless the nested instance
        ''' is reached directly.
        ''' </summary>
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

    End Class

    Private m_objService As cEposTabService = Nothing

    Public Sub New()
        m_objService = New cEposTabService
    End Sub

    Public Property Url() As String
        Get
            If m_objService Is Nothing Then
                Return String.Empty
            Else
                Return m_objService.Url
            End If
        End Get
        Set(ByVal value As String)
            ' After Dispose the setter does nothing and the getter returns an empty string.
            If Not m_objService Is Nothing Then
                m_objService.Url = value
            End If
        End Set
    End Property

    Public Sub Abort()
        If Not m_objService Is Nothing Then
            ' Any exception from aborting is swallowed, so Abort never throws.
            Try
                m_objService.Abort()
            Catch ex As Exception
            End Try
        End If
    End Sub

    Public Sub KillConnections()
        If Not m_objService Is Nothing Then
            m_objService.KillConnections()
        End If
    End Sub

    Public Property UserAgent() As String
        Get
            If m_objService Is Nothing Then
                Return String.Empty
            Else
                Return m_objService.UserAgent
            End If
        End Get
        Set(ByVal value As String)
            If Not m_objService Is Nothing Then
                ' A rejected value raises an exception that is swallowed here, so the previous
                ' user agent stays in effect.
                Try
                    m_objService.UserAgent = value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    Public Property AuthHeader() As String
        Get
            If m_objService Is Nothing Then
                Return String.Empty
            Else
                Return m_objService.AuthHeader
            End If
        End Get
        Set(ByVal value As String)
            If Not m_objService Is Nothing Then
                Try
                    ' Stored for the next request; a failed assignment is ignored silently.
                    m_objService.AuthHeader = value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    Public Property Timeout() As Integer
        Get
            If m_objService Is Nothing Then
                ' Nothing converts to 0 for an Integer, so a disposed wrapper reports a timeout of
                ' 0.
                Return Nothing
            Else
                Return m_objService.Timeout
            End If
        End Get
        Set(ByVal value As Integer)
            If Not m_objService Is Nothing Then
                Try
                    ' Errors from the base property, such as a rejected value, are discarded and
                    ' the old timeout remains.
                    m_objService.Timeout = value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    Public Property SendChunked() As Boolean
        Get
            If m_objService Is Nothing Then
                Return False
            Else
                Return m_objService.SendChunked
            End If
        End Get
        Set(ByVal value As Boolean)
            If Not m_objService Is Nothing Then
                m_objService.SendChunked = value
            End If
        End Set
    End Property

    Public Property KeepAliveService() As Boolean
        Get
            If m_objService Is Nothing Then
                Return False
            Else
                Return m_objService.KeepAliveService
            End If
        End Get
        Set(ByVal value As Boolean)
            If Not m_objService Is Nothing Then
                m_objService.KeepAliveService = value
            End If
        End Set
    End Property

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
                    ' Exceptions are discarded, so a proxy that cannot be set leaves the earlier
                    ' one in use.
                    m_objService.Proxy = value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    Public ReadOnly Property GetRequestXml() As String
        Get
            If m_objService Is Nothing Then
                Return String.Empty
            Else
                ' Returns an empty string until a first request has been written.
                Return m_objService.GetRequestXml()
            End If
        End Get
    End Property

    Public ReadOnly Property GetResponseXml() As String
        Get
            If m_objService Is Nothing Then
                Return String.Empty
            Else
                Return m_objService.GetResponseXml()
            End If
        End Get
    End Property

    Public Sub Dispose()
        If Not m_objService Is Nothing Then
            ' Setting the field to Nothing turns a second Dispose into a no-op and makes every
            ' property return its default.
            m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub

    Public Function ServiceTest(ByVal szToken As String, ByVal szLocation As String, ByVal iTerminalNo As Integer) As PosLink.EposTabService.cServiceTestResult
        ' Unlike the properties, the service calls do not check m_objService, so they must only be
        ' made before Dispose.
        Return m_objService.ServiceTest(szToken, szLocation, iTerminalNo)
    End Function

    Public Function TabStored(ByVal szToken As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal lTabID As Long, ByVal iTransType As Integer, ByVal lTransOffset As Long, ByVal szTransGUID As String, ByVal dValue As Double, ByVal bFinalized As Boolean, ByVal lFinalMedia As Long, ByVal bUserPressedMedia As Boolean, ByVal lClerkID As Long, ByVal szClerkName As String, ByVal iTransSaleType As Integer) As PosLink.EposTabService.cLinkTabResult
        ' All values pass straight through; each call replaces the request and response XML held
        ' by the service.
        Return m_objService.TabStored(szToken, szLocation, iTerminalNo, lTabID, iTransType, lTransOffset, szTransGUID, dValue, bFinalized, lFinalMedia, bUserPressedMedia, lClerkID, szClerkName, iTransSaleType)
    End Function

    Public Function GetNewTabs(ByVal szToken As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal bAll As Boolean, ByVal szTabRef As String) As EposTabService.cGetNewTabsResult
        Return m_objService.GetNewTabs(szToken, szLocation, iTerminalNo, bAll, szTabRef)
    End Function

    Public Function CheckRequests(ByVal szToken As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal iWaitSeconds As Integer, ByVal szLastPosError As String, ByVal szPOSGuid As String) As PosLink.EposTabService.cCheckRequestsResult

        ' The wait value is passed to the service unchanged; the HTTP Timeout set on this wrapper
        ' still limits how long the call may run.
        Return m_objService.CheckRequests(szToken, szLocation, iTerminalNo, iWaitSeconds, szLastPosError, szPOSGuid)
    End Function

    Public Function PostRequestResponse(ByVal szToken As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal objTransaction As PosLink.EposTabService.cRequestTransactionResult, ByVal szRequestGUID As String) As PosLink.EposTabService.cPostRequestResponseResult
        Return m_objService.PostRequestResponse(szToken, szLocation, iTerminalNo, objTransaction, szRequestGUID)
    End Function

    Public Function LinkTab(ByVal szToken As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal lTabID As Long, ByVal iTransType As Integer, ByVal lTransOffset As Long, ByVal szTransGUID As String) As PosLink.EposTabService.cLinkTabResult
        Return m_objService.LinkTab(szToken, szLocation, iTerminalNo, lTabID, iTransType, lTransOffset, szTransGUID)
    End Function

    Public Function UnLinkTab(ByVal szToken As String, ByVal szLocation As String, ByVal iTillNo As Integer, ByVal lTabID As Long) As PosLink.EposTabService.cAddTabResult
        Return m_objService.UnLinkTab(szToken, szLocation, iTillNo, lTabID)
    End Function

End Class
