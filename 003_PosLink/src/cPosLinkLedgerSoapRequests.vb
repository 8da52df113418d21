' Wraps a generated SOAP client for the ledger deposit web service so callers can tune HTTP
' behaviour and inspect the raw XML exchanged. The nested service class hooks the proxy's
' pipeline. GetWebRequest applies keep-alive, chunking, Basic authorization and a connection
' limit. GetWriterForMessage wraps the outgoing writer so the request text can be read back.
' GetReaderForMessage buffers the reply, records it and strips its SOAP header before
' deserialisation. The outer class creates one service instance in its constructor, forwards
' settings and web methods to it, and releases it in Dispose, after which its property wrappers
' return defaults.
Imports System.Xml
Imports System.IO

Public Class cPosLinkLedgerSoapRequests

    ''' <summary>
    ''' Subclass of the generated proxy whose overrides run on every web method call, so the
    ''' captured request writer and response text are replaced by each call made through this
    ''' instance.
    ''' </summary>
    Public Class cPosLinkLedgerService
        Inherits PosLinkLedgerDepositWebService.PosLinkLedgerDepositService

        Private m_bKeepAlive As Boolean
        Private m_iConnectionLimit As Integer
        Private m_bSendChunked As Boolean
        Private m_szAuthHeader As String

        ''' <summary>
        ''' Remembered from the last HTTP request built, so KillConnections can act on it; it stays
        ''' Nothing until the first call.
        ''' </summary>
        Private m_objSerivePoint As System.Net.ServicePoint

        ''' <summary>
        ''' Writer of the latest outgoing message, replaced each time GetWriterForMessage runs and
        ''' read by GetRequestXml.
        ''' </summary>
        Private m_objXmlWriter As XmlWriterSpy

        ''' <summary>
        ''' Indented copy of the latest reply, taken before the SOAP header is stripped, so it still
        ''' contains the header.
        ''' </summary>
        Private m_sResponse As String

        ''' <summary>
        ''' Header strings kept across calls until ClearHeaders is called; every one is handed to
        ''' the writer of each outgoing message.
        ''' </summary>
        Private m_arrHeaders As ArrayList

        ''' <summary>
        ''' Defaults are keep-alive on, a limit of six connections per service point, chunked
        ''' sending off (the Boolean default) and no authorization.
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
        ''' Called by the framework when it serialises a request; wrapping the base writer lets the
        ''' request text be captured while it is written, and the stored headers are added before
        ''' any of the message is written.
        ''' </summary>
        Protected Overrides Function GetWriterForMessage(ByVal message As System.Web.Services.Protocols.SoapClientMessage, ByVal bufferSize As Integer) As System.Xml.XmlWriter

            m_objXmlWriter = New XmlWriterSpy(MyBase.GetWriterForMessage(message, bufferSize))

            For Each szHeader As String In m_arrHeaders
                m_objXmlWriter.AddHeader(szHeader)
            Next

            Return m_objXmlWriter

        End Function

        ''' <summary>
        ''' Loads the whole reply into an XmlDocument first, because the stream from the base class
        ''' can be read only once, and the text is needed both for GetResponseXml and for the reader
        ''' handed back to the proxy.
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

            ' Pretty-prints the loaded document into m_sResponse; this copy is for display only,
            ' and the reader returned below is built from InnerXml instead.
            Dim sw As New StringWriter
            Dim xmlTW As XmlTextWriter = New XmlTextWriter(sw)
            xmlTW.Formatting = System.Xml.Formatting.Indented
            objXmlDocument.WriteTo(xmlTW)
            m_sResponse = sw.ToString
            sw.Close()
            sw.Dispose()
            xmlTW.Close()


            Dim sResult As String = objXmlDocument.InnerXml.ToString

            ' Removes the span from the first "<s:Header>" to the end of the first "</s:Header>"
            ' before the proxy deserialises. Example: in
            ' "<s:Envelope><s:Header>ab</s:Header><s:Body/></s:Envelope>" the start is 12 and the
            ' end is 24, giving 12 + 11 = 23 characters, exactly "<s:Header>ab</s:Header>". Only
            ' this exact prefix and a tag without attributes match; if either tag is absent, the
            ' text is left unchanged.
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

            ' Returns a fresh reader over the edited string, since the base reader has already
            ' been consumed by Load.
            Return XmlReader.Create(New StringReader(sResult))

        End Function

        ''' <summary>
        ''' Empty until a reply has been read; after that it holds the indented reply of the latest
        ''' call, header included.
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
                    ' Turns &gt; and &lt; back into angle brackets for display, leaving &amp; and
                    ' other entities as they are. Only the latest request is held.
                    Return m_objXmlWriter.Xml.Replace("&gt;", ">").Replace("&lt;", "<")
                End If
            End Get
        End Property

        ''' <summary>
        ''' Runs for each HTTP request the proxy sends, so changes to KeepAliveService, SendChunked,
        ''' AuthHeader or ConnectionLimit take effect from the next call. Requests that are not
        ''' HttpWebRequest are returned untouched.
        ''' </summary>
        Protected Overrides Function GetWebRequest(ByVal uri As System.Uri) As System.Net.WebRequest
            Dim objWR As System.Net.WebRequest

            objWR = MyBase.GetWebRequest(uri)
            If objWR IsNot Nothing AndAlso TypeOf (objWR) Is System.Net.HttpWebRequest Then

                CType(objWR, Net.HttpWebRequest).KeepAlive = m_bKeepAlive
                CType(objWR, Net.HttpWebRequest).SendChunked = m_bSendChunked

                ' An empty value sends no Authorization header. The text is put after "Basic "
                ' unchanged, so it has to be the already encoded credentials. If adding the header
                ' throws, the error is passed on to the caller.
                If Not String.IsNullOrEmpty(m_szAuthHeader) Then
                    Try
                        CType(objWR, Net.HttpWebRequest).Headers.Add("Authorization", "Basic " & m_szAuthHeader)
                    Catch ex As Exception
                        Throw
                    End Try
                End If

                ' A ServicePoint is shared by all requests in the process to the same endpoint, so
                ' the limit set here also governs other clients of that host. A ConnectionLimit of
                ' zero or less leaves the existing limit alone.
                m_objSerivePoint = CType(objWR, Net.HttpWebRequest).ServicePoint
                If ConnectionLimit > 0 AndAlso m_objSerivePoint IsNot Nothing Then

                    If m_objSerivePoint.ConnectionLimit <> ConnectionLimit Then m_objSerivePoint.ConnectionLimit = ConnectionLimit

                    ' When the count of open connections equals the limit, the thread yields the
                    ' rest of its time slice once and then carries on; the request is not held
                    ' back beyond that.
                    If m_objSerivePoint.CurrentConnections = ConnectionLimit Then
                        System.Threading.Thread.Sleep(0)
                    End If
                End If

            End If
            Return objWR
        End Function

        ''' <summary>
        ''' Passes straight through to the base class; no response handling is added here.
        ''' </summary>
        Protected Overrides Function GetWebResponse(ByVal request As System.Net.WebRequest) As System.Net.WebResponse
            Return MyBase.GetWebResponse(request)
        End Function

        ''' <summary>
        ''' When the remembered service point has open connections, sets its idle timeout to 100
        ''' milliseconds, so pooled connections left idle longer than that are closed by the
        ''' framework; busy connections are not cut. Nothing happens before the first request.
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

        ''' <summary>
        ''' Read by GetWebRequest and copied onto each HttpWebRequest.
        ''' </summary>
        Public Property KeepAliveService() As Boolean
            Get
                Return m_bKeepAlive
            End Get
            Set(ByVal Value As Boolean)
                m_bKeepAlive = Value
            End Set
        End Property

        ''' <summary>
        ''' Applied to the shared service point on the next request; a value of zero or less turns
        ''' the adjustment off.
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
    ''' Owned by this wrapper and set to Nothing by Dispose, which the property wrappers check
    ''' before use.
    ''' </summary>
    Private m_objService As cPosLinkLedgerService = Nothing

#Region " New() - Dispose() "
    Public Sub New()
        MyBase.New()
        m_objService = New cPosLinkLedgerService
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
    ''' Cancels a call in progress on the proxy; any exception from Abort is swallowed, so a failed
    ''' abort gives no sign.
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
            ' Unlike Url, SendChunked and KeepAliveService, the setters of UserAgent, AuthHeader,
            ' Timeout and Proxy swallow exceptions, so a rejected value silently leaves the
            ' previous one in place.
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
    ''' The proxy's request timeout in milliseconds; the getter returns 0 once the wrapper has been
    ''' disposed.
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
    ''' Disposes the proxy once, and later calls do nothing. The web methods below use m_objService
    ''' without a check, so they must not be called after this.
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
    ''' Each web method forwards its arguments unchanged to the proxy and returns its result. szKey
    ''' comes first in every call, and dates travel as separate day, month and year integers, plus
    ''' hour and minute where given.
    ''' </summary>
    Public Function GetLedgerDepositList(ByVal szKey As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal eLedgerListMode As SoapApis.LedgerReference.enumLedgerDepositListMode, ByVal eEnabledOnPos As SoapApis.LedgerReference.eNumEnabledOnPosSelection, ByVal eShowComplete As SoapApis.LedgerReference.eNumShowCompleteSelection) As SoapApis.LedgerReference.cGetLedgerDepositListResult
        Return m_objService.GetLedgerDepositList(szKey, iDay, iMonth, iYear, iHour, iMin, eLedgerListMode, eEnabledOnPos, eShowComplete)
    End Function

    Public Function GetLedgerDepositListByCustomer(ByVal szKey As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal lCustomerNo As Long, ByVal eLedgerListMode As SoapApis.LedgerReference.enumLedgerDepositListMode, ByVal eEnabledOnPos As SoapApis.LedgerReference.eNumEnabledOnPosSelection, ByVal eShowComplete As SoapApis.LedgerReference.eNumShowCompleteSelection) As SoapApis.LedgerReference.cGetLedgerDepositListResult
        Return m_objService.GetLedgerDepositListByCustomer(szKey, iDay, iMonth, iYear, iHour, iMin, lCustomerNo, eLedgerListMode, eEnabledOnPos, eShowComplete)
    End Function

    ''' <summary>The deposits whose description matches szDescription, as of the given day.</summary>
    Public Function GetLedgerDepositListByDescription(ByVal szKey As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal eLedgerListMode As SoapApis.LedgerReference.enumLedgerDepositListMode, ByVal eEnabledOnPos As SoapApis.LedgerReference.eNumEnabledOnPosSelection, ByVal szDescription As String) As SoapApis.LedgerReference.cGetLedgerDepositListResult
        Return m_objService.GetLedgerDepositListByDescription(szKey, iDay, iMonth, iYear, eLedgerListMode, eEnabledOnPos, szDescription)
    End Function

    ''' <summary>
    ''' Takes the date as year, month, day, the reverse of the other methods here, so argument order
    ''' matters.
    ''' </summary>
    Public Function CreateLedgerForCustomer(ByVal szKey As String, ByVal lCustomerNo As Long, ByVal iYear As Integer, ByVal iMonth As Integer, ByVal iDay As Integer) As SoapApis.LedgerReference.cCreateLedgerForCustomerResult
        Return m_objService.CreateLedgerForCustomer(szKey, lCustomerNo, iYear, iMonth, iDay)
    End Function

    Public Function ServiceTest(ByVal szKey As String) As SoapApis.LedgerReference.cServiceTestResult
        Return m_objService.ServiceTest(szKey)
    End Function

    ''' <summary>
    ''' arrBuff and lDataLength are passed on together as given; nothing here compares the length
    ''' with the array size.
    ''' </summary>
    Public Function PosLinkAddTransactionDetails(ByVal szKey As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal sFileName As String, ByVal arrBuff() As Byte, ByVal lDataLength As Long) As SoapApis.LedgerReference.cServiceCallResult
        Return m_objService.PosLinkAddTransactionDetails(szKey, iDay, iMonth, iYear, sFileName, arrBuff, lDataLength)
    End Function

    Public Function AddNewLedgerDeposit(ByVal szKey As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal lClerkID As Long, ByVal szClerkDesc As String, ByVal dValue As Double, ByVal objRec As SoapApis.LedgerReference.cLedgerDepositListRec, ByVal eUseType As SoapApis.LedgerReference.eLedgerDepositTakeUseType, ByVal iMediaNo As Integer, ByVal bFromPos As Boolean, ByVal bRefund As Boolean, ByVal szCurrency As String) As SoapApis.LedgerReference.cLedgerDepositResult
        Return m_objService.AddNewLedgerDeposit(szKey, iDay, iMonth, iYear, iHour, iMin, lClerkID, szClerkDesc, dValue, objRec, eUseType, iMediaNo, bFromPos, bRefund, szCurrency)
    End Function

    Public Function RemoveLedgerDeposit(ByVal szKey As String, ByVal lDetID As Long, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal szCurrency As String) As SoapApis.LedgerReference.cLedgerDepositResult
        Return m_objService.RemoveLedgerDeposit(szKey, lDetID, iDay, iMonth, iYear, iHour, iMin, szCurrency)
    End Function


#End Region

End Class
