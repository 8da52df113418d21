''' <summary>
''' Lets callers reach the web-orders service through one object that creates a single nested
''' cWebOrdersAPIService and forwards each operation's arguments to it unchanged, in the same order.
''' The wrapper's properties pass connection settings through to that service. They fall back to
''' type defaults once Dispose has released it, and some setters discard exceptions. The nested
''' class hooks the framework's per-call steps. GetWebRequest sets keep-alive, chunking, a Basic
''' Authorization header and the host connection limit. GetWriterForMessage wraps the outgoing XML
''' writer so the request text can be read back. GetReaderForMessage saves an indented copy of the
''' response and removes its first s:Header element before deserialization.
''' </summary>
Public Class cWebOrdersAPISoapRequests

    ''' <summary>
    ''' Created in the constructor and set to Nothing only by Dispose. The property guards depend on
    ''' that, but the operation methods at the end do not check it.
    ''' </summary>
    Private m_objService As cWebOrdersAPIService = Nothing

    Public Sub New()
        m_objService = New cWebOrdersAPIService()
    End Sub

    Public Property Url() As String
        Get
            If m_objService IsNot Nothing Then Return m_objService.Url
            Return String.Empty
        End Get
        Set(ByVal Value As String)
            ' The Url set while the service exists is used by GetWebRequest on the next call.
            ' After Dispose the value is dropped silently.
            If m_objService IsNot Nothing Then m_objService.Url = Value
        End Set
    End Property


    Public Sub Abort()
        If m_objService IsNot Nothing Then
            Try
                ' Any exception from the service's Abort is ignored, so a failed cancel looks the
                ' same as a successful one.
                m_objService.Abort()
            Catch ex As Exception

            End Try

        End If
    End Sub

    ''' <summary>
    ''' Close any open connections
    ''' </summary>
    Public Sub KillConnections()
        ' Before the first request the nested service has no recorded service point, so this call
        ' changes nothing.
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
            ' When the service exists, a failure in its setter is discarded, so a rejected user
            ' agent raises no error here.
            If m_objService IsNot Nothing Then
                Try
                    m_objService.UserAgent = Value
                Catch ex As Exception

                End Try
            End If
        End Set
    End Property
    Public Property AuthHeader() As String
        Get
            If m_objService IsNot Nothing Then Return m_objService.AuthHeader
            Return String.Empty
        End Get
        Set(ByVal Value As String)
            ' The string becomes the credential after "Basic " in the Authorization header exactly
            ' as given. An empty string or Nothing sends no header at all.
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
            ' Return Nothing from an Int32 property yields 0, not an error, once the service is
            ' gone.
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
            ' Return Nothing from a Boolean property yields False for a disposed wrapper.
            Return Nothing
        End Get
        Set(ByVal Value As Boolean)
            If m_objService IsNot Nothing Then m_objService.SendChunked = Value
        End Set
    End Property
    Public Property KeepAliveService() As Boolean
        Get
            If m_objService IsNot Nothing Then Return m_objService.KeepAliveService
            ' False here can mean either that keep-alive was turned off or that the wrapper was
            ' disposed, because the service starts with keep-alive True.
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
            ' An exception from the service's Proxy setter is discarded; after Dispose the proxy
            ' cannot be set at all.
            If m_objService IsNot Nothing Then
                Try
                    m_objService.Proxy = Value
                Catch ex As Exception

                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reflects only the latest request written; an empty string means no request has been
    ''' serialized yet or the wrapper was disposed.
    ''' </summary>
    Public ReadOnly Property GetRequestXml() As String
        Get
            If m_objService IsNot Nothing Then Return m_objService.GetRequestXml
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Holds the full response as received, header included, laid out with indentation, so it
    ''' differs in layout from the text actually deserialized.
    ''' </summary>
    Public ReadOnly Property GetResponseXml() As String
        Get
            If m_objService IsNot Nothing Then Return m_objService.GetResponseXml
            Return String.Empty
        End Get
    End Property


    ''' <summary>
    ''' Clearing the reference makes a repeated Dispose harmless and turns every property into its
    ''' fallback value.
    ''' </summary>
    Public Sub Dispose()
        If m_objService IsNot Nothing Then
            m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Subclass of the generated WebOrdersAPI proxy. The framework calls GetWebRequest, then
    ''' GetWriterForMessage to write the request, then GetWebResponse and GetReaderForMessage to
    ''' read the reply, so each call overwrites the captured writer, response text and service
    ''' point.
    ''' </summary>
    Public Class cWebOrdersAPIService : Inherits WebOrdersAPI.WebOrdersAPI

        Dim m_bKeepAlive As Boolean
        ''' <summary>
        ''' Applied to the shared service point on each request when above 0. Nothing in the outer
        ''' wrapper changes it from 6.
        ''' </summary>
        Dim m_iConnectionLimit As Int32 = 6
        Dim m_bSendChunked As Boolean
        Dim m_szAuthHeader As String = String.Empty

        ''' <summary>
        ''' ServicePointManager shares service points per host, so the limit and idle time set
        ''' through this field also apply to other clients talking to the same host.
        ''' </summary>
        Dim m_objSerivePoint As System.Net.ServicePoint


        ''' <summary>
        ''' Each call replaces this writer and the saved response, so read GetRequestXml and
        ''' GetResponseXml after a call and before the next one.
        ''' </summary>
        Private m_objXmlWriter As XmlWriterSpy
        Private m_sResponse As String = String.Empty

        ''' <summary>
        ''' Header strings handed to each new XmlWriterSpy. The outer wrapper offers no way to add
        ''' or clear them.
        ''' </summary>
        Dim m_arrHeaders As New ArrayList

        Public Sub ClearHeaders()
            m_arrHeaders.Clear()
        End Sub
        Public Sub AddHeader(ByVal szHeader As String)
            m_arrHeaders.Add(szHeader)
        End Sub

        Protected Overrides Function GetWriterForMessage(ByVal message As System.Web.Services.Protocols.SoapClientMessage, ByVal bufferSize As Integer) As System.Xml.XmlWriter
            ' Headers are added on every message, because the list persists until ClearHeaders is
            ' called.
            m_objXmlWriter = New XmlWriterSpy(MyBase.GetWriterForMessage(message, bufferSize))

            For Each szHeader As String In m_arrHeaders
                m_objXmlWriter.AddHeader(szHeader)
            Next

            Return m_objXmlWriter

        End Function

        Protected Overrides Function GetReaderForMessage(ByVal message As System.Web.Services.Protocols.SoapClientMessage, ByVal bufferSize As Integer) As System.Xml.XmlReader

            ' The whole response is loaded into a document so it can be both kept as text and
            ' edited. A load failure is passed on to the caller with its original cause.
            Dim reader As System.Xml.XmlReader = MyBase.GetReaderForMessage(message, bufferSize)

            Dim xdoc As New System.Xml.XmlDocument()
            Try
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

            ' Works on the unindented InnerXml text rather than the indented copy above, so tags
            ' are matched exactly as written in the document.
            Dim szXML As String = xdoc.InnerXml.ToString

            If szXML IsNot Nothing AndAlso szXML.Length > 0 Then

                Dim szEndOfHeader As String = "</s:Header>"
                ' Matching is literal text. Example:
                ' "<s:Envelope><s:Header><h/></s:Header><s:Body/></s:Envelope>" gives begin 12 and
                ' end 26. Then 26 − 12 + 11 = 25 characters are removed, leaving
                ' "<s:Envelope><s:Body/></s:Envelope>". A header written with another prefix is
                ' not found.
                Dim iBeginHeaderPos As Integer = szXML.IndexOf("<s:Header>")
                Dim iEndHeaderPos As Integer = szXML.IndexOf(szEndOfHeader)
                Dim iLenToRemove As Integer = iEndHeaderPos - iBeginHeaderPos
                ' Only when both the opening and closing tags exist is anything removed. A
                ' response without a header, or with an empty "<s:Header/>", passes through
                ' unchanged.
                If iBeginHeaderPos > -1 AndAlso iEndHeaderPos > -1 Then
                    iLenToRemove = iLenToRemove + szEndOfHeader.Length
                    szXML = szXML.Remove(iBeginHeaderPos, iLenToRemove)
                End If

            End If


            ' Deserialization reads this rebuilt string, so only the body content reaches the
            ' generated result types.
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

                ' Escaped angle brackets in the captured text are turned back into raw brackets
                ' for display. Other entities are left as they were, and the result need not parse
                ' as XML.
                Return m_objXmlWriter.Xml.Replace("&gt;", ">").Replace("&lt;", "<")

            End Get
        End Property


        Protected Overrides Function GetWebRequest(ByVal uri As System.Uri) As System.Net.WebRequest
            Dim objWR As System.Net.WebRequest = MyBase.GetWebRequest(uri)
            ' A request that is not HTTP gets none of the keep-alive, chunking, authorization or
            ' connection-limit settings.
            If objWR IsNot Nothing AndAlso TypeOf objWR Is System.Net.HttpWebRequest Then
                DirectCast(objWR, System.Net.HttpWebRequest).KeepAlive = m_bKeepAlive
                DirectCast(objWR, System.Net.HttpWebRequest).SendChunked = m_bSendChunked

                ' An empty AuthHeader sends no Authorization header. If Add fails, the error
                ' is passed on to the caller.
                If Not String.IsNullOrEmpty(m_szAuthHeader) Then
                    Try
                        DirectCast(objWR, System.Net.HttpWebRequest).Headers.Add("Authorization", "Basic " & m_szAuthHeader)
                    Catch ex As Exception
                        Throw
                    End Try
                End If


                ' Saved so KillConnections can shorten the idle time on this same service point
                ' later.
                m_objSerivePoint = DirectCast(objWR, System.Net.HttpWebRequest).ServicePoint
                If ConnectionLimit > 0 AndAlso m_objSerivePoint IsNot Nothing Then

                    If m_objSerivePoint.ConnectionLimit <> ConnectionLimit Then m_objSerivePoint.ConnectionLimit = ConnectionLimit
                    ' When the connection count already equals the limit, Sleep(0) only yields the
                    ' current time slice once; the request then continues regardless.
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
            ' Only acts when a request has been made and the service point still has connections.
            ' The 100 ms idle limit then persists for every later request to that host.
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
            ' Keep-alive is on by default; chunked sending is off and no credential is set until
            ' the wrapper's properties change them.
            m_bKeepAlive = True
        End Sub


    End Class

    ''' <summary>
    ''' Forwards token, location and terminal number unchanged. Like all the operations below, it
    ''' uses m_objService without a Nothing check, so a call after Dispose raises
    ''' NullReferenceException.
    ''' </summary>
    Public Function ServiceTest(ByVal szToken As String, ByVal szLocation As String, ByVal iTerminalNo As Integer) As SoapApis.WebOrdersReference.cServiceTestResult
        Return m_objService.ServiceTest(szToken, szLocation, iTerminalNo)

    End Function
    ''' <summary>
    ''' The item array and enum status are passed through as they are; this wrapper neither copies
    ''' nor validates them.
    ''' </summary>
    Public Function UpdateAtStoreStatus(ByVal szToken As String, ByVal sLocation As String, ByVal iTerminalNo As Integer, ByVal lOrderNo As Long, ByVal arrItems As WebOrdersAPI.cWebTransItem(), ByVal eStatus As SoapApis.WebOrdersReference.eAtStoreStatus, ByVal dPayTotal As Double) As SoapApis.WebOrdersReference.cUpdateAtStoreStatusResult
        Return m_objService.UpdateAtStoreStatus(szToken, sLocation, iTerminalNo, lOrderNo, arrItems, eStatus, dPayTotal)

    End Function

    Public Function UpdatePluStockLevel(ByVal szToken As String, ByVal sLocation As String, ByVal iTerminalNo As Integer, ByVal lPluNo As Long, ByVal eNumInuse As SoapApis.WebOrdersReference.eInuse) As SoapApis.WebOrdersReference.cUpdateTotalsResult
        Return m_objService.UpdatePluStockLevel(szToken, sLocation, iTerminalNo, lPluNo, eNumInuse)

    End Function
    ''' <summary>
    ''' The date and time arrive as six separate integers and are forwarded unvalidated, in the same
    ''' order, together with the offline flag.
    ''' </summary>
    Public Function UpdateWebOrdersStatus(ByVal szToken As String, ByVal sLocation As String, ByVal iTerminalNo As Integer, ByVal lOrderNo As Long, ByVal eNewOrderStatus As SoapApis.WebOrdersReference.eOrderStatus, ByVal iday As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal iSec As Integer, ByVal bOffline As Boolean) As SoapApis.WebOrdersReference.cUpdateTotalsResult
        Return m_objService.UpdateWebOrdersStatus(szToken, sLocation, iTerminalNo, lOrderNo, eNewOrderStatus, iday, iMonth, iYear, iHour, iMin, iSec, bOffline)


    End Function

    ''' <summary>
    ''' The PLU list is one string handed over as it is; any splitting or parsing happens on the
    ''' service side.
    ''' </summary>
    Public Function UpdateMultiPluStockLevel(ByVal szToken As String, ByVal sLocation As String, ByVal iTerminalNo As Integer, ByVal szPLUS As String, ByVal eNumInuse As SoapApis.WebOrdersReference.eInuse, ByVal bFromEOD As Boolean) As SoapApis.WebOrdersReference.cUpdateTotalsResult
        Return m_objService.UpdateMultiPluStockLevel(szToken, sLocation, iTerminalNo, szPLUS, eNumInuse, bFromEOD)
    End Function


    ''' <summary>
    ''' All thirteen arguments, including both the new and old PLU numbers, are forwarded in their
    ''' declared order.
    ''' </summary>
    Public Function UpdatePluKeyboardAllocation(ByVal szToken As String, ByVal sLocation As String, ByVal iTerminalNo As Integer, ByVal lKeyboardNo As Long, ByVal iPageNo As Integer, ByVal iRow As Integer, ByVal iCol As Integer, ByVal szKeyText As String, ByVal lPluNo As Long, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal lOldPLU As Long) As SoapApis.WebOrdersReference.cUpdateTotalsResult
        Return m_objService.UpdatePluKeyboardAllocation(szToken, sLocation, iTerminalNo, lKeyboardNo, iPageNo, iRow, iCol, szKeyText, lPluNo, iDay, iMonth, iYear, lOldPLU)
    End Function


    Public Function UpdateReceiptPrintedStatus(ByVal szToken As String, ByVal sLocation As String, ByVal iTerminalNo As Integer, ByVal lOrderNo As Long, ByVal eNewPrintedStatus As SoapApis.WebOrdersReference.ePrintOrderStatus) As SoapApis.WebOrdersReference.cUpdateTotalsResult
        Return m_objService.UpdateReceiptPrintedStatus(szToken, sLocation, iTerminalNo, lOrderNo, eNewPrintedStatus)


    End Function


    ''' <summary>
    ''' The start date is given as day, month and year plus a day span; the wrapper does no date
    ''' arithmetic itself.
    ''' </summary>
    Public Function GetWebOrders(ByVal szToken As String, ByVal sLocation As String, ByVal iTerminalNo As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iDaysSpan As Integer, ByVal eNumOrderType As SoapApis.WebOrdersReference.eOrderType, ByVal eNumOrderStatus As SoapApis.WebOrdersReference.eOrderStatus, ByVal lOrderNo As Long, ByVal bIgnoreOrderStatus As Boolean) As SoapApis.WebOrdersReference.cGetWebOrdersResult
        Return m_objService.GetWebOrders(szToken, sLocation, iTerminalNo, iDay, iMonth, iYear, iDaysSpan, eNumOrderType, eNumOrderStatus, lOrderNo, bIgnoreOrderStatus)


    End Function


    ''' <summary>
    ''' Returns the proxy's own WebOrdersAPI result type, while most other operations here return
    ''' SoapApis.WebOrdersReference types.
    ''' </summary>
    Public Function SetPollMode(ByVal szToken As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal bStart As Boolean) As WebOrdersAPI.cPollResult
        Return m_objService.SetPollMode(szToken, szLocation, iTerminalNo, bStart)

    End Function
    Public Function AddPayment(ByVal szToken As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal lCustomerNo As Long, ByVal lOrderNo As Long, ByVal lMediaNo As Long, ByVal dValue As Double) As SoapApis.WebOrdersReference.cAddPaymentResult
        Return m_objService.AddPayment(szToken, szLocation, iTerminalNo, lCustomerNo, lOrderNo, lMediaNo, dValue)

    End Function

    ''' <summary>
    ''' iWaitSeconds is forwarded as it is. Any waiting happens inside the remote call, so the
    ''' Timeout property must allow for it.
    ''' </summary>
    Public Function PollWebOrders(ByVal szToken As String, ByVal sLocation As String, ByVal iTerminalNo As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iDaysSpan As Integer, ByVal eNumOrderType As SoapApis.WebOrdersReference.eOrderType, ByVal eNumOrderStatus As SoapApis.WebOrdersReference.eOrderStatus, ByVal iWaitSeconds As Integer, ByVal szLastPosError As String, ByVal szPosGUID As String) As SoapApis.WebOrdersReference.cPollWebOrdersResult
        Return m_objService.PollWebOrders(szToken, sLocation, iTerminalNo, iDay, iMonth, iYear, iDaysSpan, eNumOrderType, eNumOrderStatus, iWaitSeconds, szLastPosError, szPosGUID)


    End Function


    ''' <summary>
    ''' The ID numbers go as a single string, and the result type comes from the WebOrdersAPI proxy
    ''' namespace.
    ''' </summary>
    Public Function SetOrdersPolled(ByVal szToken As String, ByVal sLocation As String, ByVal iTerminalNo As Integer, ByVal szIDNos As String) As WebOrdersAPI.cSetOrdersPolledResult
        Return m_objService.SetOrdersPolled(szToken, sLocation, iTerminalNo, szIDNos)


    End Function


End Class
