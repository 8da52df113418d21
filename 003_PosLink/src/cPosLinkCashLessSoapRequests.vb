' Wraps the generated cash-less SOAP client so callers get transport settings plus the raw XML of
' each exchange, and exposes seven operations that pass their arguments straight through. A single
' inner service object does all the work; it is created in the constructor and released by
' Dispose, and the outer members only guard against it being Nothing. For each call the inner
' class shapes the HTTP request in GetWebRequest and wraps the request writer to capture its text
' and add the queued headers. On the reply it buffers the envelope, stores an indented copy and
' drops the s:Header element before the base class reads the body. Options are set first, then the
' call is made, then GetRequestXml and GetResponseXml are read.
Imports PosLink.PosLinkCashLessService
Imports System.Web.Services.Protocols
Imports System.Net
Imports System.Threading
Imports System.Xml
Imports System.IO


Public Class cPosLinkCashLessSoapRequests

    ''' <summary>
    ''' Because the inner service is created here, every member below can rely on it until Dispose
    ''' clears it.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_objService = New cPosLinkCashLessService
    End Sub

    Public Property Url() As String
        Get
            ' Once Dispose has cleared the service, the getters fall back to String.Empty, 0,
            ' False or Nothing rather than raising an error.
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
    ''' Owned by this wrapper alone. Dispose is the only place that sets it to Nothing.
    ''' </summary>
    Private m_objService As cPosLinkCashLessService = Nothing

    ''' <summary>
    ''' Extends the generated proxy. Settings kept in its fields are applied to each request in
    ''' GetWebRequest, and the XML of the latest exchange is kept for the outer class to read.
    ''' </summary>
    Public Class cPosLinkCashLessService
        Inherits PosLinkCashLessService.PosLinkCashLessService

        Private m_bKeepAlive As Boolean
        ''' <summary>
        ''' Defaults to 6. GetWebRequest copies it to the ServicePoint only when it is above 0.
        ''' </summary>
        Private m_iConnectionLimit As Integer = 6
        Private m_bSendChunked As Boolean
        ''' <summary>
        ''' Starts empty, which means no Authorization header is added.
        ''' </summary>
        Private m_szAuthHeader As String = String.Empty
        ''' <summary>
        ''' Reassigned on every request, so KillConnections works on the ServicePoint of the latest
        ''' request.
        ''' </summary>
        Private m_objSerivePoint As ServicePoint

        ''' <summary>
        ''' Replaced on every request, so it only holds the last message sent.
        ''' </summary>
        Dim m_objXmlWriter As XmlWriterSpy
        Dim m_sResponse As String = String.Empty

        ''' <summary>
        ''' Untyped list of header strings. Each entry is cast to String when handed to the writer,
        ''' and the list persists across calls until ClearHeaders.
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
        ''' The base class writes the request through the returned writer, so wrapping it here lets
        ''' GetRequestXml read the request text afterwards. Queued headers go to the wrapper in
        ''' insertion order before it is returned.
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
        ''' The network reply is loaded completely into memory, because the reader handed back must
        ''' be built from the edited text and not from the original stream.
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
            ' Read from the StringWriter before it is closed. This copy still contains the header,
            ' unlike the text passed to the base class.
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

                ' The length is computed before checking that both tags exist, but it is used only
                ' inside the check. With <s:Header> at index 30 and </s:Header> at 120, 90 plus 11
                ' gives 101 characters removed from index 30, ending just after the closing tag.
                ' Only the first occurrence is removed, and only for that exact prefix.
                iHeaderLength = iIndexOfEndHeaderTag - iIndexOfStartHeaderTag

                If (iIndexOfStartHeaderTag > -1) AndAlso (iIndexOfEndHeaderTag > -1) Then
                    iHeaderLength += szEndHeader.Length
                    ixml = ixml.Remove(iIndexOfStartHeaderTag, iHeaderLength)
                End If

            End If

            Dim objXmlReader As XmlReader
            Dim objstringreader As System.IO.StringReader

            objstringreader = New System.IO.StringReader(ixml)
            ' The base class parses the response body from this reader over the edited string.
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
                    ' Entity text is turned back into angle brackets for display, so the returned
                    ' string may differ from the text actually sent.
                    Return m_objXmlWriter.Xml.Replace("&gt;", ">").Replace("&lt;", "<")
                End If
            End Get
        End Property

#End Region

        ''' <summary>
        ''' The base class calls this for every operation before sending. It adjusts only
        ''' HttpWebRequest instances and returns the same object it got from the base.
        ''' </summary>
        Protected Overrides Function GetWebRequest(ByVal uri As System.Uri) As System.Net.WebRequest
            Dim objHWR As WebRequest

            objHWR = MyBase.GetWebRequest(uri)

            If Not ((objHWR) Is Nothing) AndAlso TypeOf objHWR Is HttpWebRequest Then
                Dim objWebRequest As HttpWebRequest

                objWebRequest = CType(objHWR, HttpWebRequest)

                objWebRequest.KeepAlive = m_bKeepAlive
                objWebRequest.SendChunked = m_bSendChunked

                ' Sent unchanged after "Basic ", so the value must already be the encoded
                ' credentials. An empty value sends no Authorization header. If adding the header
                ' fails, the error is passed on to the caller.
                If (Not String.IsNullOrEmpty(m_szAuthHeader)) Then
                    Try
                        objWebRequest.Headers.Add("Authorization", "Basic " & m_szAuthHeader)
                    Catch ex As Exception
                        Throw
                    End Try
                End If

                m_objSerivePoint = objWebRequest.ServicePoint

                ' ServicePoint settings are shared with other requests to the same host, so
                ' changing the limit here affects them as well. A limit of 0 or less skips this
                ' block.
                If (Me.ConnectionLimit > 0) AndAlso (m_objSerivePoint) IsNot Nothing Then
                    If (m_objSerivePoint.ConnectionLimit <> Me.ConnectionLimit) Then
                        m_objSerivePoint.ConnectionLimit = Me.ConnectionLimit
                    End If

                    ' Only an exact match triggers the yield. With a limit of 6, six open
                    ' connections cause one Thread.Sleep(0), while five or seven do not, and in
                    ' every case the request is then returned.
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
        ''' Lowering MaxIdleTime to 100 milliseconds lets the ServicePoint close idle connections
        ''' soon after. Nothing happens if no request has been made yet or no connections are open.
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
        ''' KeepAlive is on by default. SendChunked stays False until it is set.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            m_bKeepAlive = True
        End Sub

    End Class

#Region "Methods"
    ''' <summary>
    ''' Errors from the inner Abort are swallowed here.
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
                ' Errors from setting UserAgent, AuthHeader, Timeout or Proxy are ignored. The
                ' Url, SendChunked and KeepAliveService setters let errors through.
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
    ''' Disposes the inner service and clears the reference. A repeated call does nothing because of
    ''' the Nothing check.
    ''' </summary>
    Public Sub Dispose()
        If (Not (m_objService) Is Nothing) Then
            m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub
#End Region

    ''' <summary>
    ''' This operation and the ones below call the inner service directly, with no Nothing check, so
    ''' they must run before Dispose. A completed call replaces the captured request and response
    ''' XML.
    ''' </summary>
    Public Function ServiceTest(ByVal szToken As String, ByVal szUserName As String, ByVal szPassword As String) As SoapApis.CashLessReference.cServiceTestResult

        Return m_objService.ServiceTest(szToken, szUserName, szPassword)
    End Function

    Public Function RequestToken(ByVal szData As String) As SoapApis.CashLessReference.cRequestCashLessTokenResult

        Return m_objService.RequestToken(szData)
    End Function

    ''' <summary>
    ''' The business date is passed unchanged as separate day, month and year integers.
    ''' </summary>
    Public Function GetCardDetails(ByVal szToken As String, ByVal szCardNo As String, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer) As SoapApis.CashLessReference.cGetCardDetailsResult

        Return m_objService.GetCardDetails(szToken, szCardNo, iBusDay, iBusMonth, iBusYear)
    End Function

    ''' <summary>
    ''' Arguments are forwarded in the same order. The date and time go as separate integers, and
    ''' the customer is identified by customer and sub-customer numbers.
    ''' </summary>
    Public Function CreditDebitFund(ByVal szToken As String, ByVal szTransGUID As String, ByVal iSubTransNo As Integer, ByVal iFundNo As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal lCustomerNo As Long, ByVal lSubCustomerNo As Long, ByVal eTransType As SoapApis.CashLessReference.enumTransType, ByVal eTransSource As SoapApis.CashLessReference.enumTransSource, ByVal iReasonCode As Integer, ByVal dValue As Double, ByVal lMediaNo As Long, ByVal szLinkedTransGUID As String) As SoapApis.CashLessReference.cCreditDebitFundResult

        Return m_objService.CreditDebitFund(szToken, szTransGUID, iSubTransNo, iFundNo, iDay, iMonth, iYear, iHour, iMin, lCustomerNo, lSubCustomerNo, eTransType, eTransSource, iReasonCode, dValue, lMediaNo, szLinkedTransGUID)
    End Function

    ''' <summary>
    ''' The byte buffer and lDataLength are passed as given, and this wrapper does not compare them.
    ''' </summary>
    Public Function AddTransactionDetails(ByVal szToken As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal sFileName As String, ByVal arrBuff() As Byte, ByVal lDataLength As Long) As SoapApis.CashLessReference.cAddTransactionDetailsResult

        Return m_objService.AddTransactionDetails(szToken, iDay, iMonth, iYear, sFileName, arrBuff, lDataLength)
    End Function

    ''' <summary>
    ''' Takes an array of fund records in place of the single fund number and has no media number.
    ''' The other arguments follow the same order as in CreditDebitFund.
    ''' </summary>
    Public Function CreditDebitMultiFund(ByVal szToken As String, ByVal szTransGUID As String, ByVal iSubTransNo As Integer, ByVal arrFunds() As SoapApis.CashLessReference.cUseFundRec, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal lCustomerNo As Long, ByVal lSubCustomerNo As Long, ByVal eTransType As SoapApis.CashLessReference.enumTransType, ByVal eTransSource As SoapApis.CashLessReference.enumTransSource, ByVal iReasonCode As Integer, ByVal dValue As Double, ByVal szLinkedTransGUID As String) As SoapApis.CashLessReference.cCreditDebitMultiFundResult

        Return m_objService.CreditDebitMultiFund(szToken, szTransGUID, iSubTransNo, arrFunds, iDay, iMonth, iYear, iHour, iMin, lCustomerNo, lSubCustomerNo, eTransType, eTransSource, iReasonCode, dValue, szLinkedTransGUID)
    End Function

    ''' <summary>
    ''' Identifies the account by card number instead of customer numbers, and returns the same
    ''' result type as CreditDebitFund.
    ''' </summary>
    Public Function CreditDebitFundByCard(ByVal szToken As String, ByVal szTransGUID As String, ByVal iSubTransID As Integer, ByVal iFundNo As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal szCardno As String, ByVal eTransType As SoapApis.CashLessReference.enumTransType, ByVal eTransSource As SoapApis.CashLessReference.enumTransSource, ByVal iReasonCode As Integer, ByVal dValue As Double, ByVal lMediaNo As Long, ByVal szLinkedTransGUID As String) As SoapApis.CashLessReference.cCreditDebitFundResult

        Return m_objService.CreditDebitFundByCard(szToken, szTransGUID, iSubTransID, iFundNo, iDay, iMonth, iYear, iHour, iMin, szCardno, eTransType, eTransSource, iReasonCode, dValue, lMediaNo, szLinkedTransGUID)
    End Function

End Class
