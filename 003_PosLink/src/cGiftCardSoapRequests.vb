' Wraps a generated SOAP client for the gift card service so callers can run card, token and
' partner operations while controlling HTTP connection settings and reading back the XML of each
' exchange. The nested class hooks each call: the web request gets keep-alive, chunking, an
' optional Basic Authorization header and a per-host connection limit. The message writer is
' wrapped in XmlWriterSpy with queued headers added. The response is saved as indented text, then
' the SOAP header is removed before the generated code parses it. The outer class holds one
' instance, guards each setting against a disposed service and forwards service calls unchanged.
Imports System.IO
Imports System.Xml
Imports System.Web.Services.Protocols
Imports System.Net

''' <summary>
''' All members work through m_objService, which is created in the constructor and cleared only by
''' Dispose.
''' </summary>
Public Class cGiftCardSoapRequests
    ''' <summary>
    ''' The base protocol creates the web request before writing the message and gets the response
    ''' before reading it, so these overrides run in that order for each call.
    ''' </summary>
    Public Class cGiftCardService
        Inherits GiftCardWebService.GiftCardWebService

        ''' <summary>
        ''' Applied to each HttpWebRequest; the default True keeps connections open between calls.
        ''' </summary>
        Private m_bKeepAlive As Boolean = True

        ''' <summary>
        ''' Defaults to 6; zero or negative values leave the service point's limit unchanged.
        ''' </summary>
        Private m_iConnectionLimit As Integer = 6

        Private m_bSendChunked As Boolean

        ''' <summary>
        ''' When this is Nothing or empty, no Authorization header is sent.
        ''' </summary>
        Private m_szAuthHeader As String = String.Empty

        ''' <summary>
        ''' Set from the latest HTTP request and Nothing before any call, in which case
        ''' KillConnections has no effect.
        ''' </summary>
        Private m_objSerivePoint As System.Net.ServicePoint

        ''' <summary>
        ''' A new spy is made for each outgoing message, so only the latest request can be read
        ''' back.
        ''' </summary>
        Private m_objXmlWriter As XmlWriterSpy

        ''' <summary>
        ''' Latest response as indented text, with its SOAP header still present.
        ''' </summary>
        Private m_sResponse As String = String.Empty

        ''' <summary>
        ''' Survives between calls until ClearHeaders; each queued header goes into every new
        ''' writer.
        ''' </summary>
        Private m_arrHeaders As New System.Collections.ArrayList

        Public Sub ClearHeaders()
            m_arrHeaders.Clear()
        End Sub

        Public Sub AddHeader(ByVal szHeader As String)
            m_arrHeaders.Add(szHeader)
        End Sub

        Protected Overrides Function GetWriterForMessage(ByVal message As System.Web.Services.Protocols.SoapClientMessage, ByVal bufferSize As Integer) As System.Xml.XmlWriter
            ' The serializer writes through the spy, which passes the output to the base writer.
            m_objXmlWriter = New XmlWriterSpy(MyBase.GetWriterForMessage(message, bufferSize))

            ' Queued headers are added in insertion order; duplicates are added as many times as
            ' they were queued.
            For Each szHeader As String In m_arrHeaders
                m_objXmlWriter.AddHeader(szHeader)
            Next

            GetWriterForMessage = m_objXmlWriter
        End Function

        Protected Overrides Function GetReaderForMessage(ByVal message As System.Web.Services.Protocols.SoapClientMessage, ByVal bufferSize As Integer) As System.Xml.XmlReader
            ' Loading the document uses up this reader, so a fresh reader is built for the
            ' generated code at the end.
            Dim objXmlReader As System.Xml.XmlReader = MyBase.GetReaderForMessage(message, bufferSize)

            Dim objXmlDocument As New System.Xml.XmlDocument

            ' A load failure is passed on to the caller with its original cause.
            Try
                objXmlDocument.Load(objXmlReader)
            Catch ex As Exception
                Throw
            End Try

            ' The indented copy is taken before the header is cut, so GetResponseXml keeps the
            ' header.
            Dim objStringWriter As New StringWriter

            Dim objXmlTextWriter As New System.Xml.XmlTextWriter(objStringWriter)

            objXmlTextWriter.Formatting = Formatting.Indented

            objXmlDocument.WriteTo(objXmlTextWriter)

            m_sResponse = objStringWriter.ToString()

            objStringWriter.Close()

            objStringWriter.Dispose()

            objXmlTextWriter.Close()

            ' Parsing uses this unindented markup, not the indented copy above.
            Dim szXMLResponse As String = objXmlDocument.InnerXml.ToString

            If (Not szXMLResponse Is Nothing) AndAlso (szXMLResponse.Length > 0) Then
                Dim szHeaderEndTag As String = "</s:Header>"

                ' Example: in "<s:Envelope><s:Header>abc</s:Header><s:Body>" the start is 12 and
                ' the end tag is at 25; the length of 13 plus the tag length of 11 gives 24, and
                ' Remove(12, 24) leaves "<s:Envelope><s:Body>".
                Dim iStartHeaderIndex As Integer = szXMLResponse.IndexOf("<s:Header>")
                Dim iEndHeaderIndex As Integer = szXMLResponse.IndexOf(szHeaderEndTag)
                Dim iHeaderLength As Integer = iEndHeaderIndex - iStartHeaderIndex

                ' Only the first header with the exact "s:" prefix is removed; headers with other
                ' prefixes stay.
                If (iStartHeaderIndex > -1) AndAlso (iEndHeaderIndex > -1) Then
                    iHeaderLength += szHeaderEndTag.Length
                    szXMLResponse = szXMLResponse.Remove(iStartHeaderIndex, iHeaderLength)
                End If
            End If

            ' The generated code deserializes this header-free text.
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
                    ' Escaped &gt; and &lt; become angle brackets throughout the text, values
                    ' included.
                    Return m_objXmlWriter.Xml.Replace("&gt;", ">").Replace("&lt;", "<")
                End If
            End Get
        End Property

        Protected Overrides Function GetWebRequest(ByVal uri As System.Uri) As System.Net.WebRequest
            GetWebRequest = MyBase.GetWebRequest(uri)

            ' Non-HTTP requests are passed back without these settings.
            If (Not GetWebRequest Is Nothing) AndAlso (TypeOf GetWebRequest Is System.Net.HttpWebRequest) Then
                DirectCast(GetWebRequest, HttpWebRequest).KeepAlive = m_bKeepAlive
                DirectCast(GetWebRequest, HttpWebRequest).SendChunked = m_bSendChunked

                If Not String.IsNullOrEmpty(m_szAuthHeader) Then
                    Try
                        ' The stored value follows "Basic " unchanged, so it must already be
                        ' encoded as the Basic scheme requires.
                        DirectCast(GetWebRequest, HttpWebRequest).Headers.Add("Authorization", "Basic " + m_szAuthHeader)
                    Catch ex As Exception
                        Throw
                    End Try
                End If

                ' get service point
                m_objSerivePoint = DirectCast(GetWebRequest, HttpWebRequest).ServicePoint

                ' set connection limit
                If (ConnectionLimit > 0) AndAlso (Not m_objSerivePoint Is Nothing) Then
                    ' Service points are shared per host within the process, so this limit reaches
                    ' other clients of the same host.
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
                ' The value is in milliseconds; open connections are not closed immediately but
                ' are released after 100 ms idle.
                m_objSerivePoint.MaxIdleTime = 100
            End If
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' GetWebRequest reads this, so a change only affects later calls.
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
        ''' The outer class offers no way to set this, so 6 is used unless the nested instance is
        ''' used directly.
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

    Private m_objService As cGiftCardService = Nothing

    Public Sub New()
        m_objService = New cGiftCardService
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
            ' Ignored after Dispose, when the getter returns an empty string.
            If Not m_objService Is Nothing Then
                m_objService.Url = value
            End If
        End Set
    End Property

    Public Sub Abort()
        If Not m_objService Is Nothing Then
            ' Failures while aborting are swallowed, so callers never see an exception.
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
                ' A value the base class rejects is dropped without error and the earlier user
                ' agent remains.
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
                    ' Takes effect on the next request; assignment errors are discarded.
                    m_objService.AuthHeader = value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    Public Property Timeout() As Integer
        Get
            If m_objService Is Nothing Then
                ' For an Integer, Nothing becomes 0, so after Dispose the timeout reads as 0.
                Return Nothing
            Else
                Return m_objService.Timeout
            End If
        End Get
        Set(ByVal value As Integer)
            If Not m_objService Is Nothing Then
                Try
                    ' If the base property throws, the exception is swallowed and the old timeout
                    ' stays.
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
                    ' A proxy that cannot be assigned is ignored and the previous proxy keeps
                    ' being used.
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
                ' Empty until a first request has been written.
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
            ' Clearing the field makes a repeated Dispose do nothing and makes the properties
            ' return their defaults.
            m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub

    Public Function ServiceTest(ByVal szKey As String, ByVal szData As String, ByVal iEcm As Integer) As SoapApis.GiftCardReference.cServiceTestResult
        ' The service calls do not guard m_objService, so they must run before Dispose.
        Return m_objService.ServiceTest(szKey, szData, iEcm)
    End Function

    Public Function CheckCompanyCode(ByVal sCompanyCode As String) As Boolean
        ' Passes the code through and returns the service's Boolean answer as it is.
        Return m_objService.CheckCompanyCode(sCompanyCode)
    End Function

    Public Function GiftCardProc(ByVal eGiftCardProcType As GiftCardWebService.eNumGiftCardProcType, ByVal szKey As String, ByVal szData As String, ByVal iEcm As Integer) As GiftCardWebService.cWebServiceResult
        ' The operation kind travels as the enum value; key, data and the integer value pass
        ' through unchanged.
        Return m_objService.GiftCardProc(eGiftCardProcType, szKey, szData, iEcm)
    End Function

    Public Function RequestToken(ByVal szData As String, ByVal iEcm As Integer) As SoapApis.GiftCardReference.cRequestTokenResult

        ' Unlike the other card calls, this one takes no key argument.
        Return m_objService.RequestToken(szData, iEcm)
    End Function

    Public Function PartnerCheckBalance(ByVal szKey As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal ePartnerType As SoapApis.GiftCardReference.eNumPartnerType, ByVal szCardNo As String, ByVal szCardPin As String, ByVal lClerkID As Long) As SoapApis.GiftCardReference.cPartnerCheckBalanceResult
        Return m_objService.PartnerCheckBalance(szKey, szLocation, iTerminalNo, ePartnerType, szCardNo, szCardPin, lClerkID)
    End Function

    Public Function PartnerTransaction(ByVal szKey As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal ePartnerType As SoapApis.GiftCardReference.eNumPartnerType, ByVal eTransLineType As SoapApis.GiftCardReference.eGiftLineType, ByVal szCardNo As String, ByVal dValue As Double, ByVal szCardPin As String, ByVal lClerkID As Long, ByVal szBaseCurrency As String, ByVal szUPC As String) As SoapApis.GiftCardReference.cPartnerTransactionResult
        ' Each call overwrites the request and response XML kept by the service, so read them
        ' before the next call.
        Return m_objService.PartnerTransaction(szKey, szLocation, iTerminalNo, ePartnerType, eTransLineType, szCardNo, dValue, szCardPin, lClerkID, szBaseCurrency, szUPC)
    End Function

    Public Function PartnerReverseTransaction(ByVal szKey As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal ePartnerType As SoapApis.GiftCardReference.eNumPartnerType, ByVal szCardNo As String, ByVal dValue As Double, ByVal szCardPin As String, ByVal szTransRef1 As String, ByVal szTransRef2 As String, ByVal lClerkID As Long, ByVal szBaseCurrency As String) As SoapApis.GiftCardReference.cPartnerReverseTransactionResult
        ' Both transaction references are forwarded as given, with no checks made here.
        Return m_objService.PartnerReverseTransaction(szKey, szLocation, iTerminalNo, ePartnerType, szCardNo, dValue, szCardPin, szTransRef1, szTransRef2, lClerkID, szBaseCurrency)
    End Function

End Class
