' Wraps a generated SOAP payment client so a point-of-sale caller can send payment requests and
' inspect the exact XML exchanged. The outer class owns one instance of the nested service class,
' forwards connection settings to it through null-guarded properties, and passes each payment call
' straight through. The nested class hooks the SOAP pipeline in four places: it applies
' keep-alive, chunking, Basic authorization and a connection limit to each outgoing request; it
' wraps the message writer to capture the request and add extra headers; and it reads the whole
' response to keep an indented copy and to strip a SOAP header before deserialization. Settings
' must be assigned before a payment call, because they are applied when that call builds its web
' request. GetRequestXml and GetResponseXml describe only the most recent call. After Dispose,
' properties return defaults and the payment methods can no longer be used.
Imports System.IO
Imports System.Net
Imports System.Xml
Imports System.Web.Services.Protocols
Imports System.Threading

Public Class cSagePayAPISoapRequests

    ''' <summary>
    ''' Created in the constructor and set to Nothing only by Dispose. Every pass-through member
    ''' checks it for Nothing, so after Dispose the getters return empty or default values and the
    ''' setters do nothing.
    ''' </summary>
    Private m_objService As cSagePayAPIService = Nothing

    Public Sub New()
        MyBase.New()
        m_objService = New cSagePayAPIService()
    End Sub
#Region "Web Service"
    ' ***********************************************************************************************
    '
    '   Our pass through variables and methods.
    '
    ' ***********************************************************************************************

    Public Property Url() As String
        Get
            If (Not (Me.m_objService) Is Nothing) Then
                Return Me.m_objService.Url
            End If
            Return String.Empty
        End Get
        Set(ByVal value As String)
            If (Not (Me.m_objService) Is Nothing) Then
                Me.m_objService.Url = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Cancels a request that is in progress on the underlying client. Any exception raised while
    ''' aborting is discarded, so the caller never sees an error from this method.
    ''' </summary>
    Public Sub Abort()
        If (Not (Me.m_objService) Is Nothing) Then
            Try
                Me.m_objService.Abort()
            Catch ex As Exception

            End Try
        End If
    End Sub

    Public Sub KillConnections()
        If (Not (Me.m_objService) Is Nothing) Then
            ' Has no effect until at least one request has been made, because the nested class
            ' records its ServicePoint only inside GetWebRequest.
            Me.m_objService.KillConnections()
        End If
    End Sub

    Public Property UserAgent() As String
        Get
            If (Not (Me.m_objService) Is Nothing) Then
                Return Me.m_objService.UserAgent
            End If
            Return String.Empty
        End Get
        Set(ByVal value As String)
            If (Not (Me.m_objService) Is Nothing) Then
                Try
                    ' An exception from the service setter is discarded, so a rejected value
                    ' leaves the previous user agent in place and the caller is not told.
                    Me.m_objService.UserAgent = value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    Public Property AuthHeader() As String
        Get
            If (Not (Me.m_objService) Is Nothing) Then
                Return Me.m_objService.AuthHeader
            End If
            Return String.Empty
        End Get
        Set(ByVal value As String)
            If (Not (Me.m_objService) Is Nothing) Then
                Try
                    ' Only stored here; the nested class adds it as a Basic Authorization header
                    ' when the next web request is built.
                    Me.m_objService.AuthHeader = value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    Public Property Timeout() As Int32
        Get
            If (Not (Me.m_objService) Is Nothing) Then
                ' Passed to the client's Timeout property (milliseconds); 0 is returned once the
                ' service has been disposed.
                Return Me.m_objService.Timeout
            End If
            Return 0
        End Get
        Set(ByVal value As Int32)
            If (Not (Me.m_objService) Is Nothing) Then
                Try
                    Me.m_objService.Timeout = value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    Public Property SendChunked() As Boolean
        Get
            If (Not (Me.m_objService) Is Nothing) Then
                Return Me.m_objService.SendChunked
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            If (Not (Me.m_objService) Is Nothing) Then
                ' Stored in the nested class and copied onto each HttpWebRequest in GetWebRequest,
                ' so it affects only calls made after it is set.
                Me.m_objService.SendChunked = value
            End If
        End Set
    End Property

    Public Property KeepAliveService() As Boolean
        Get
            If (Not (Me.m_objService) Is Nothing) Then
                Return Me.m_objService.KeepAliveService
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            If (Not (Me.m_objService) Is Nothing) Then
                ' Defaults to True, set by the nested constructor, and is applied as
                ' HttpWebRequest.KeepAlive on each later request.
                Me.m_objService.KeepAliveService = value
            End If
        End Set
    End Property

    Public Property Proxy() As IWebProxy
        Get
            If (Not (Me.m_objService) Is Nothing) Then
                Return Me.m_objService.Proxy
            End If
            Return Nothing
        End Get
        Set(ByVal value As IWebProxy)
            If (Not (Me.m_objService) Is Nothing) Then
                Try
                    ' An exception from the underlying setter is discarded, so the previous proxy
                    ' stays in effect.
                    Me.m_objService.Proxy = value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    Public ReadOnly Property GetRequestXml() As String
        Get
            If (Not (Me.m_objService) Is Nothing) Then
                ' Reflects the request written by the most recent call, with &lt; and &gt; turned
                ' back into angle brackets by the nested property.
                Return Me.m_objService.GetRequestXml
            End If
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property GetResponseXml() As String
        Get
            If (Not (Me.m_objService) Is Nothing) Then
                ' Holds the indented response of the most recent call, including any SOAP header
                ' that was stripped before deserialization.
                Return Me.m_objService.GetResponseXml
            End If
            Return String.Empty
        End Get
    End Property

    Public Sub Dispose()
        ' Dispose of our web service
        If (Not (Me.m_objService) Is Nothing) Then
            ' Clearing the field after disposing makes a second Dispose a no-op and switches every
            ' guarded member to its default result.
            Me.m_objService.Dispose()
            Me.m_objService = Nothing
        End If
    End Sub
#End Region

    ' ********************************************************************************************
    '
    '   Web service layer.
    '
    ' ********************************************************************************************
    Public Function SplitPayment(ByVal prMerchantId As String, _
                                 ByVal prClientId As String, _
                                 ByVal prPassword As String, _
                                 ByVal transactionDate As String, _
                                 ByVal transactionTime As String, _
                                 ByVal tenderType As String, _
                                 ByVal transactionType As String, _
                                 ByVal currencyCode As String, _
                                 ByVal transactionValue As String, _
                                 ByVal operatorId As String, _
                                 ByVal departmentId As String, _
                                 ByVal deviceId As String, _
                                 ByVal receiptData As String, _
                                 ByVal paymentReference As String) As SagePayAPI.PaymentResponse
        ' Unlike the properties, this does not check for a disposed service, so it must not be
        ' called after Dispose. All values are passed on unchanged as strings and the typed
        ' response is returned as given.
        Return Me.m_objService.SplitPayment(prMerchantId, _
                                            prClientId, _
                                            prPassword, _
                                            transactionDate, _
                                            transactionTime, _
                                            tenderType, _
                                            transactionType, _
                                            currencyCode, _
                                            transactionValue, _
                                            operatorId, _
                                            departmentId, _
                                            deviceId, _
                                            receiptData, _
                                            paymentReference)
    End Function

    Public Function AddPayment(ByVal prMerchantId As String, _
                               ByVal prClientId As String, _
                               ByVal prPassword As String, _
                               ByVal transactionDate As String, _
                               ByVal transactionTime As String, _
                               ByVal tenderType As String, _
                               ByVal transactionType As String, _
                               ByVal currencyCode As String, _
                               ByVal transactionValue As String, _
                               ByVal posReference As String, _
                               ByVal operatorId As String, _
                               ByVal departmentId As String, _
                               ByVal deviceId As String, _
                               ByVal receiptData As String) As SagePayAPI.PaymentResponse
        ' The argument order differs from SplitPayment: posReference comes between
        ' transactionValue and operatorId, and there is no paymentReference. Keep this order if
        ' parameters are changed.
        Return Me.m_objService.AddPayment(prMerchantId, _
                                         prClientId, _
                                         prPassword, _
                                         transactionDate, _
                                         transactionTime, _
                                         tenderType, _
                                         transactionType, _
                                         currencyCode, _
                                         transactionValue, _
                                         posReference, _
                                         operatorId, _
                                         departmentId, _
                                         deviceId, _
                                         receiptData)
    End Function

    Public Function UpdatePayment(ByVal prMerchantId As String, _
                                  ByVal prClientId As String, _
                                  ByVal prPassword As String, _
                                  ByVal transactionDate As String, _
                                  ByVal transactionTime As String, _
                                  ByVal tenderType As String, _
                                  ByVal transactionType As String, _
                                  ByVal currencyCode As String, _
                                  ByVal transactionValue As String, _
                                  ByVal operatorId As String, _
                                  ByVal departmentId As String, _
                                  ByVal deviceId As String, _
                                  ByVal receiptData As String, _
                                  ByVal paymentReference As String) As SagePayAPI.PaymentResponse
        ' Takes the same fourteen arguments, in the same order, as SplitPayment and passes them on
        ' unchanged; it is likewise unusable after Dispose.
        Return Me.m_objService.UpdatePayment(prMerchantId, _
                                             prClientId, _
                                             prPassword, _
                                             transactionDate, _
                                             transactionTime, _
                                             tenderType, _
                                             transactionType, _
                                             currencyCode, _
                                             transactionValue, _
                                             operatorId, _
                                             departmentId, _
                                             deviceId, _
                                             receiptData, _
                                             paymentReference)
    End Function

    Public Function BulkCloudPaymentsStatus(ByVal prMerchantId As String, _
                                            ByVal prClientId As String, _
                                            ByVal prPassword As String, _
                                            ByVal ownerClientId As String, _
                                            ByVal startTime As String, _
                                            ByVal endTime As String, _
                                            ByVal paymentStatusBitmap As String, _
                                            ByVal reportFieldsBitmap As String) As SagePayAPI.BulkCloudPaymentsResponse
        ' Start and end times and both bitmaps are passed through as strings, so any formatting
        ' must be done by the caller.
        Return Me.m_objService.BulkCloudPaymentsStatus(prMerchantId, _
                                                        prClientId, _
                                                        prPassword, _
                                                        ownerClientId, _
                                                        startTime, _
                                                        endTime, _
                                                        paymentStatusBitmap, _
                                                        reportFieldsBitmap)

    End Function

    Public Function PaymentStatus(ByVal prMerchantId As String, _
                                  ByVal prClientId As String, _
                                  ByVal prPassword As String, _
                                  ByVal paymentReference As String) As SagePayAPI.CheckPaymentStatusResponse
        ' Looks up a single payment by reference using only the merchant, client and password
        ' credentials.
        Return Me.m_objService.PaymentStatus(prMerchantId, _
                                                        prClientId, _
                                                        prPassword, _
                                                        paymentReference)
    End Function


    Public Function DeletePayment(ByVal prMerchantId As String, _
                                  ByVal prClientId As String, _
                                  ByVal prPassword As String, _
                                  ByVal transactionDate As String, _
                                  ByVal transactionTime As String, _
                                  ByVal paymentReference As String) As SagePayAPI.PaymentResponse
        ' Needs the transaction date and time as well as the reference, and returns the same
        ' response type as the add and update calls.
        Return Me.m_objService.DeletePayment(prMerchantId, _
                                                        prClientId, _
                                                        prPassword, _
                                                        transactionDate, _
                                                        transactionTime, _
                                                        paymentReference)
    End Function

    ' ********************************************************************************************
    '
    '   Web service wrapper class to add in functionality that isn't readily available.
    '
    ' ********************************************************************************************
    Public Class cSagePayAPIService
        Inherits PosLink.SagePayAPI.Payment

        Private m_bKeepAlive As System.Boolean
        ''' <summary>
        ''' A value of 0 or less makes GetWebRequest leave the ServicePoint's connection limit
        ''' untouched.
        ''' </summary>
        Private m_iConnectionLimit As Int32 = 6
        Private m_bSendChunked As System.Boolean
        Private m_szAuthHeader As String = String.Empty
        ''' <summary>
        ''' Replaced on every request in GetWebRequest, so KillConnections acts on the ServicePoint
        ''' of the most recent call.
        ''' </summary>
        Private m_objSerivePoint As ServicePoint
        Private m_objXmlWriter As XmlWriterSpy
        Private m_sResponse As String = String.Empty

        ''' <summary>
        ''' Header strings given to the writer wrapper for every later message; they persist across
        ''' calls until ClearHeaders is called.
        ''' </summary>
        Private m_arrHeaders As New ArrayList

        Public Sub ClearHeaders()
            Me.m_arrHeaders.Clear()
        End Sub

        Public Sub AddHeader(ByVal szHeader As String)
            Me.m_arrHeaders.Add(szHeader)
        End Sub

        ''' <summary>
        ''' A new wrapper is created for each outgoing message and kept in m_objXmlWriter, so
        ''' GetRequestXml always describes the latest request.
        ''' </summary>
        Protected Overrides Function GetWriterForMessage(ByVal message As SoapClientMessage, ByVal bufferSize As Integer) As System.Xml.XmlWriter
            ' Retrieve the XmlWriter that was to post the message.
            Me.m_objXmlWriter = New XmlWriterSpy(MyBase.GetWriterForMessage(message, bufferSize))

            For Each szHeader As String In Me.m_arrHeaders
                Me.m_objXmlWriter.AddHeader(szHeader)
            Next

            Return Me.m_objXmlWriter
        End Function

        ''' <summary>
        ''' The base reader is consumed here to build a document, so the reader returned to the
        ''' deserializer is a new one over the edited string and not the network stream.
        ''' </summary>
        Protected Overrides Function GetReaderForMessage(ByVal message As System.Web.Services.Protocols.SoapClientMessage, ByVal bufferSize As Integer) As System.Xml.XmlReader
            ' Catch Server Response
            Dim reader As XmlReader = MyBase.GetReaderForMessage(message, bufferSize)

            ' Load XML
            Dim doc As New XmlDocument()
            ' A load failure is passed on to the caller with its original cause.
            Try
                ' If the response is not well-formed XML, the exception reaches the caller of the
                ' payment method, and m_sResponse keeps the previous call's text.
                doc.Load(reader)
            Catch exp As Exception
                Throw
            End Try

            ' Write the doc to a string
            Dim sw As New StringWriter()
            ' The captured copy is indented for readability only; the reader returned below is
            ' built from the unformatted InnerXml.
            Dim xw As New XmlTextWriter(sw)
            xw.Formatting = Formatting.Indented
            doc.WriteTo(xw)

            ' Assign to string for us to read 
            Me.m_sResponse = sw.ToString()

            sw.Close()
            sw.Dispose()
            ' The document has already been written out in full, so closing both writers here
            ' loses nothing from m_sResponse.
            xw.Close()

            '' Currently SagePay doesn't support the SOAP header
            '' So we remove it from the response.
            Dim szXml As String = doc.InnerXml.ToString()
            ' Only the first "<s:Header>" and the first "</s:Header>" are matched, and only with
            ' the exact "s" prefix; a header with another prefix passes through unchanged.
            If (Not (szXml) Is Nothing) AndAlso (szXml.Length > 0) Then
                Dim header_tag_close As String = "</s:Header>"
                Dim header_index As Int32 = szXml.IndexOf("<s:Header>")
                Dim header_close_index As Int32 = szXml.IndexOf(header_tag_close)
                ' For example, with "<s:Header>" at 38 and "</s:Header>" at 70, the length is 32.
                ' Adding the 11 characters of the closing tag gives 43, so characters 38 to 80 are
                ' removed, covering the header and both of its tags.
                Dim siginificant_xml_length As Int32 = header_close_index - header_index

                ' When either tag is missing, the XML is left as it is.
                If (header_index > -1) AndAlso (header_close_index > -1) Then
                    siginificant_xml_length = siginificant_xml_length + header_tag_close.Length
                    szXml = szXml.Remove(header_index, siginificant_xml_length)
                End If

            End If

            ' The deserializer reads the string with the header removed, while GetResponseXml
            ' still shows the original response.
            Return XmlReader.Create(New StringReader(szXml))
        End Function


        Public ReadOnly Property GetResponseXml() As String
            Get
                ' m_sResponse starts as String.Empty and is set only after a successful load, so
                ' this check applies only if it has been set to Nothing.
                If (Me.m_sResponse Is Nothing) Then
                    Return String.Empty
                End If
                Return Me.m_sResponse
            End Get
        End Property

        Public ReadOnly Property GetRequestXml() As String
            Get
                If (Me.m_objXmlWriter Is Nothing) Then
                    Return String.Empty
                End If
                ' The writer wrapper's captured text has < and > escaped; they are restored so the
                ' result reads as XML. For example, "&lt;Body&gt;" becomes "<Body>".
                Return Me.m_objXmlWriter.Xml.Replace("&gt;", ">").Replace("&lt;", "<")
            End Get
        End Property

        Protected Overrides Function GetWebRequest(ByVal uri As System.Uri) As System.Net.WebRequest
            ' Retrieve our webrequest.
            Dim w As WebRequest = MyBase.GetWebRequest(uri)

            ' Set our KeepAlive.
            If (Not (w) Is Nothing) AndAlso (TypeOf (w) Is HttpWebRequest) Then
                ' KeepAlive defaults to True from the constructor, and SendChunked defaults to
                ' False until it is set.
                CType(w, HttpWebRequest).KeepAlive = Me.m_bKeepAlive
                CType(w, HttpWebRequest).SendChunked = Me.m_bSendChunked

                ' The stored value is sent after "Basic " exactly as given, so it must already be
                ' in the encoded user:password form. If adding the header fails, the error is
                ' passed on to the caller.
                If (Not String.IsNullOrEmpty(Me.m_szAuthHeader)) Then
                    Try
                        CType(w, HttpWebRequest).Headers.Add("Authorization", "Basic " & Me.m_szAuthHeader)
                    Catch exAddAuth As Exception
                        Throw
                    End Try
                End If

                ' Requests to the same host share one ServicePoint, so the limit and idle-time
                ' changes made through it affect other requests to that host as well.
                Me.m_objSerivePoint = CType(w, HttpWebRequest).ServicePoint

                ' With the default of 6, the shared ServicePoint is set to 6 connections the first
                ' time and not reassigned later while it already matches.
                If (Me.ConnectionLimit > 0) Then
                    If (Not (Me.m_objSerivePoint) Is Nothing) Then
                        If (Me.m_objSerivePoint.ConnectionLimit <> Me.ConnectionLimit) Then
                            Me.m_objSerivePoint.ConnectionLimit = Me.ConnectionLimit
                        End If
                        If (Me.m_objSerivePoint.CurrentConnections = Me.ConnectionLimit) Then
                            ' When the limit has been reached, Sleep(0) only gives up the rest of
                            ' the thread's time slice; the request is still returned straight
                            ' away.
                            Thread.Sleep(0)
                        End If
                    End If
                End If
            End If

            Return w
        End Function

        Protected Overrides Function GetWebResponse(ByVal request As System.Net.WebRequest) As System.Net.WebResponse
            ' Adds no behavior of its own; the response is returned exactly as the base client
            ' produces it.
            Return MyBase.GetWebResponse(request)
        End Function

        Public Sub KillConnections()
            If (Not (Me.m_objSerivePoint) Is Nothing) Then
                If (Me.m_objSerivePoint.CurrentConnections > 0) Then
                    ' MaxIdleTime is in milliseconds, so connections that have been idle for 100
                    ' ms are closed. This is only set while at least one connection exists.
                    Me.m_objSerivePoint.MaxIdleTime = 100
                End If
            End If
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Only passes through to the base; the captured request and response text stays in the
            ' fields.
            MyBase.Dispose(disposing)
        End Sub

        Public Property KeepAliveService() As Boolean
            Get
                Return Me.m_bKeepAlive
            End Get
            Set(ByVal value As Boolean)
                Me.m_bKeepAlive = value
            End Set
        End Property

        Public Property ConnectionLimit() As Int32
            Get
                Return Me.m_iConnectionLimit
            End Get
            Set(ByVal value As Int32)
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


        Public Sub New()
            MyBase.New()
            ' Keep-alive is on by default; SendChunked and AuthHeader keep their field defaults of
            ' False and an empty string.
            Me.m_bKeepAlive = True
        End Sub

    End Class

End Class
