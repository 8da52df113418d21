' Wraps a generated SOAP client for the voucher web service, adding control over the HTTP
' connection, extra SOAP headers and read-back of the last exchange's XML. The nested service
' subclass overrides request creation to apply keep-alive, chunking, basic authorization and a
' connection limit. It also intercepts the outgoing writer to inject stored headers and the
' incoming reader to save an indented reply and remove the SOAP header before deserialisation. The
' outer class creates one service, forwards property settings to it and passes voucher calls
' through unchanged. Each call replaces the stored request and response text.
Option Strict On
Option Explicit On 

Imports System.Net
Imports System.IO
Imports System.Xml
Imports PosLink.PosLinkVoucherWebService

''' <summary>
''' Holds a single cPosLinkVoucherService. The properties tolerate a disposed service by returning
''' defaults, but the voucher calls below use it directly.
''' </summary>
Public Class cPosLinkVoucherSoapRequests

#Region "Class Instances Declarations"
    ''' <summary>
    ''' Created in the constructor and set to Nothing by Dispose; the property guards rely on that
    ''' Nothing value.
    ''' </summary>
    Private m_objService As cPosLinkVoucherService = Nothing
#End Region

    Public Sub New()
        m_objService = New cPosLinkVoucherService()
    End Sub

    ''' <summary>
    ''' Derived from the generated voucher proxy. Settings held here are consulted each time the
    ''' framework builds a request, so changing them between calls is enough to affect the next one.
    ''' </summary>
    Public Class cPosLinkVoucherService
        Inherits PosLink.PosLinkVoucherWebService.PosLinkVoucherWebService

#Region "Instance Declarations"
        Private m_bKeepAlive As Boolean
        ''' <summary>
        ''' Applied to the shared service point on each request only when greater than zero; the
        ''' initial value is 6.
        ''' </summary>
        Private m_iConnectionLimit As Integer = 6
        Private m_bSendChunked As Boolean
        ''' <summary>
        ''' Sent after "Basic " exactly as given, so it must already hold the encoded credential.
        ''' Empty or Nothing means no Authorization header is sent.
        ''' </summary>
        Private m_szAuthHeader As String = String.Empty
        ''' <summary>
        ''' Remembered from the most recent request so KillConnections can act on it; Nothing until
        ''' the first request.
        ''' </summary>
        Private m_objSerivePoint As ServicePoint
        ''' <summary>
        ''' A new wrapper is made for every outgoing message, so only the last request can be read
        ''' back.
        ''' </summary>
        Private m_objXmlWriter As XmlWriterSpy
        ''' <summary>
        ''' Indented text of the last response as received, header included.
        ''' </summary>
        Private m_sResponse As String = String.Empty
        ''' <summary>
        ''' Persist across calls until ClearHeaders is called, and are replayed into every later
        ''' request in the order they were added.
        ''' </summary>
        Private m_arrHeaders As New ArrayList
#End Region

#Region "Add Custom Soap Headers"
        Public Sub ClearHeaders()
            m_arrHeaders.Clear()
        End Sub
        ''' <summary>
        ''' No checks are made, so the same header can be added more than once.
        ''' </summary>
        Public Sub AddHeader(ByVal szHeader As String)
            m_arrHeaders.Add(szHeader)
        End Sub
#End Region

#Region "WebService Overrides"

#Region "Get Soap Request/Response"
        ''' <summary>
        ''' Framework hook for writing a request. It wraps the base writer, passes each stored
        ''' header to the wrapper and keeps the wrapper so GetRequestXml can read it after the call.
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
        ''' Framework hook for reading a reply. The full reply is loaded, copied in indented form to
        ''' m_sResponse, then re-read from a string with the SOAP header cut out, so the proxy never
        ''' sees header elements.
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

            ' This indented copy serves GetResponseXml only; the returned reader uses InnerXml.
            Dim writer As New StringWriter()
            Dim xmlWriter As New XmlTextWriter(writer)

            xmlWriter.Formatting = Formatting.Indented
            ObjXmlDoc.WriteTo(xmlWriter)
            Me.m_sResponse = writer.ToString()
            writer.Close()
            writer.Dispose()
            xmlWriter.Close()

            ' Worked case: with "<s:Header>" at 25 and "</s:Header>" at 60, res is 35 plus 11 for
            ' the closing tag, giving 46 characters removed from index 25. Only the first block
            ' using the "s" prefix is affected.
            Dim szXml As String = ObjXmlDoc.InnerXml.ToString
            If Not szXml Is Nothing AndAlso szXml.Length > 0 Then
                Dim pattern As String = "</s:Header>"
                Dim start As Integer = szXml.IndexOf("<s:Header>")
                Dim EndTag As Integer = szXml.IndexOf(pattern)
                Dim res As Integer = EndTag - start
                ' If either tag is absent, for example when the reply has no header or uses
                ' another prefix, the text is returned as loaded.
                If start > -1 AndAlso EndTag > -1 Then
                    res += pattern.Length
                    szXml = szXml.Remove(start, res)
                End If
            End If

            Return XmlReader.Create(New StringReader(szXml))
        End Function
        ''' <summary>
        ''' Empty until a reply has been read; afterwards it holds the last indented reply.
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
        ''' Converts "&amp;gt;" and "&amp;lt;" in the wrapper's Xml text back to "&gt;" and "&lt;"
        ''' so escaped content displays as markup; empty until the first request is written.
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
        ''' Called once per call before sending. For HTTP requests it sets keep-alive and chunking,
        ''' adds the Basic Authorization header when one is set, and aligns the host's service point
        ''' with ConnectionLimit.
        ''' </summary>
        Protected Overrides Function GetWebRequest(ByVal uri As System.Uri) As System.Net.WebRequest
            Dim objWebRequest As System.Net.WebRequest = MyBase.GetWebRequest(uri)

            If Not objWebRequest Is Nothing AndAlso TypeOf (objWebRequest) Is System.Net.HttpWebRequest Then
                CType(objWebRequest, System.Net.HttpWebRequest).KeepAlive = Me.m_bKeepAlive
                CType(objWebRequest, System.Net.HttpWebRequest).SendChunked = Me.m_bSendChunked

                If Not String.IsNullOrEmpty(m_szAuthHeader) Then
                    ' If the header cannot be added, the error is passed on to the caller.
                    Try
                        CType(objWebRequest, System.Net.HttpWebRequest).Headers.Add("Authorization", "Basic " + m_szAuthHeader)
                    Catch ex As Exception
                        Throw
                    End Try
                End If
                ' The service point is per host and shared, so a limit set here also applies to
                ' any other client using the same host.
                Me.m_objSerivePoint = CType(objWebRequest, System.Net.HttpWebRequest).ServicePoint

                If Me.ConnectionLimit > 0 AndAlso Not Me.m_objSerivePoint Is Nothing Then
                    If Me.m_objSerivePoint.ConnectionLimit <> Me.ConnectionLimit Then
                        Me.m_objSerivePoint.ConnectionLimit = Me.ConnectionLimit
                    End If

                    ' When open connections equal the limit, the thread yields its remaining time
                    ' slice before returning the request.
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
        ''' Shortens the idle time of the last used service point to 100 ms so open connections are
        ''' closed soon after they go idle. No effect before the first request or when nothing is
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
        ''' Keep-alive defaults to on here; chunking defaults to off and the connection limit to 6.
        ''' </summary>
        Public Sub New()
            Me.m_bKeepAlive = True
        End Sub

    End Class

#Region "Public Properties and Methods"

#Region "Webservice Overrides"

#Region "Url"
    ''' <summary>
    ''' Changes take effect on the next call; returns empty after Dispose.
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
    ''' Exceptions from the service's Abort are caught and dropped, so this never raises one.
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
    ''' Errors raised while setting the value are swallowed; the caller is not told if it was
    ''' rejected.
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
    ''' Forwards to the service field read by GetWebRequest; set failures are swallowed.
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
    ''' Gives 0 when no service exists; invalid values are ignored without an error.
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
    ''' No exception guard here, since the service setter only stores a field.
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
    ''' <summary>
    ''' Maps to the service's keep-alive flag, applied to each new HTTP request.
    ''' </summary>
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
    ''' Nothing when disposed; errors while setting are silently dropped.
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
    ''' Last request text from the service, or empty when there is none or the service is disposed.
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
    ''' Disposes and forgets the service; later getters give defaults, setters do nothing and
    ''' repeated calls are ignored.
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
    ''' Calls m_objService without checking it, so it is only valid before Dispose.
    ''' </summary>
    Public Function ServiceTest(ByVal szKey As String) As cServiceTestResult
        Return m_objService.ServiceTest(szKey)
    End Function
#End Region

#Region "SetLastUpdateDate"
    Public Function SetLastUpdateDate(ByVal szKey As String) As cSetUpdateDateResult
        Return m_objService.SetLastUpdateDate(szKey)
    End Function
#End Region

#Region "PollReceiptVouchers"
    ''' <summary>
    ''' The bGetALL flag is passed unchanged to the service; its effect is decided by the service.
    ''' </summary>
    Public Function PollReceiptVouchers(ByVal szKey As String, ByVal bGetALL As Boolean) As cPollReceiptVouchersResult
        Return m_objService.PollReceiptVouchers(szKey, bGetALL)
    End Function
#End Region

#Region "OnReverseVoucher"
    Public Function OnReverseVoucher(ByVal szKey As String, ByVal szRef As String) As cOnUseVoucherResult
        Return m_objService.OnReverseVoucher(szKey, szRef)
    End Function
#End Region

#Region "OnIssueMultiVoucher"
    ''' <summary>
    ''' Voucher numbers and print counts travel as strings, with date and time as separate numeric
    ''' parts, all passed through untouched.
    ''' </summary>
    Public Function OnIssueMultiVoucher(ByVal szKey As String, ByVal szVoucherNos As String, ByVal lCustomerNo As Long, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal szPrintCounts As String) As cOnIssueMultiVoucherResult
        Return m_objService.OnIssueMultiVoucher(szKey, szVoucherNos, lCustomerNo, iDay, iMonth, iYear, iHour, iMin, szPrintCounts)
    End Function
#End Region

#Region "OnUseVoucher"
    ''' <summary>
    ''' Forwards the voucher code, customer, date and time parts and both flags exactly as given.
    ''' </summary>
    Public Function OnUseVoucher(ByVal szKey As String, ByVal szVoucherCode As String, ByVal lCustomerNo As Long, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal bUse As Boolean, ByVal bFromBackupFile As Boolean) As cOnUseVoucherResult
        Return m_objService.OnUseVoucher(szKey, szVoucherCode, lCustomerNo, iDay, iMonth, iYear, iHour, iMin, bUse, bFromBackupFile)
    End Function
#End Region

#Region "OnIssueVoucher"
    ''' <summary>
    ''' Issue date and time are split into day, month, year, hour and minute numbers; none are
    ''' validated here.
    ''' </summary>
    Public Function OnIssueVoucher(ByVal szKey As String, ByVal lVoucherNo As Long, ByVal lCustomerNo As Long, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal iPrintCount As Integer) As cOnIssueVoucherResult
        Return m_objService.OnIssueVoucher(szKey, lVoucherNo, lCustomerNo, iDay, iMonth, iYear, iHour, iMin, iPrintCount)
    End Function
#End Region
#End Region

#End Region

End Class
