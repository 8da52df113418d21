' Two wrapper classes, one for the room service and one for the connect service, each put a
' null-checked front over a SOAP client proxy and are built the same way. The outer class creates
' its nested service in the constructor, forwards connection settings to it through properties,
' and passes each operation call straight through. The nested class hooks into the SOAP client
' pipeline at three points. GetWebRequest applies keep-alive, chunking, a Basic Authorization
' header and a per-host connection limit to every HTTP request. GetWriterForMessage wraps the
' outgoing writer to add queued headers and keep the request text, and GetReaderForMessage keeps
' an indented copy of the response and strips its s:Header block. GetRequestXml and GetResponseXml
' read back the texts of the most recent exchange, so they are meaningful only after a call has
' run.
Imports System.Xml
''' <summary>
''' After Dispose the field is Nothing. From then on, every property returns an empty string, zero,
''' False or Nothing, and every setter quietly does nothing.
''' </summary>
Public Class cPosLinkRoomSoapRequests
    ''' <summary>
    ''' Created in the constructor and cleared only by Dispose. Every property and Abort tests it
    ''' for Nothing before use.
    ''' </summary>
    Private m_objService As cPosLinkRoomService = Nothing

    Public Sub New()
        m_objService = New cPosLinkRoomService
    End Sub

    Public Property Url As String
        Get
            If Not (m_objService Is Nothing) Then
                Return m_objService.Url
            Else
                Return String.Empty
            End If
        End Get
        Set(value As String)
            If Not (m_objService Is Nothing) Then
                m_objService.Url = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Any exception from the base Abort is swallowed, so calling this with no call in progress, or
    ''' more than once, does not throw.
    ''' </summary>
    Public Sub Abort()
        If Not (m_objService Is Nothing) Then
            Try
                Call m_objService.Abort()
            Catch ex As Exception

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Works only on the service point captured by the last request. Before the first request there
    ''' is none, and this does nothing.
    ''' </summary>
    Public Sub KillConnections()
        If Not (m_objService Is Nothing) Then
            Call m_objService.KillConnections()
        End If
    End Sub

    ''' <summary>
    ''' The setter swallows exceptions, so a value the base client rejects leaves the previous one
    ''' in place and the caller gets no error.
    ''' </summary>
    Public Property UserAgent As String
        Get
            If Not (m_objService Is Nothing) Then
                Return m_objService.UserAgent
            Else
                Return String.Empty
            End If
        End Get
        Set(value As String)
            If Not (m_objService Is Nothing) Then
                Try
                    m_objService.UserAgent = value
                Catch ex As Exception

                End Try
            End If
        End Set
    End Property
    ''' <summary>
    ''' The stored text is sent after "Basic " exactly as given, so it must already be the encoded
    ''' credentials. An empty value means no Authorization header is sent. Setter failures are
    ''' swallowed, as with UserAgent.
    ''' </summary>
    Public Property AuthHeader As String
        Get
            If Not (m_objService Is Nothing) Then
                Return m_objService.AuthHeader
            Else
                Return String.Empty
            End If
        End Get
        Set(value As String)
            If Not (m_objService Is Nothing) Then
                Try
                    m_objService.AuthHeader = value
                Catch ex As Exception

                End Try
            End If

        End Set
    End Property
    ''' <summary>
    ''' Forwarded to the base client's Timeout. The 0 returned after Dispose is a default, not a
    ''' configured value. Setter errors are swallowed.
    ''' </summary>
    Public Property Timeout As Integer
        Get
            If Not (m_objService Is Nothing) Then
                Return m_objService.Timeout
            Else
                Return 0
            End If
        End Get
        Set(value As Integer)
            If Not (m_objService Is Nothing) Then
                Try
                    m_objService.Timeout = value
                Catch ex As Exception

                End Try
            End If
        End Set
    End Property
    ''' <summary>
    ''' Read by GetWebRequest, so a change takes effect on the next request, not on one already in
    ''' flight. Unlike the UserAgent, AuthHeader and Timeout setters, this setter has no Try block.
    ''' </summary>
    Public Property SendChunked As Boolean
        Get
            If Not (m_objService Is Nothing) Then
                Return m_objService.SendChunked
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If Not (m_objService Is Nothing) Then
                m_objService.SendChunked = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' True unless changed, because the nested constructor turns it on. It is copied onto each
    ''' HttpWebRequest as KeepAlive.
    ''' </summary>
    Public Property KeepAliveService As Boolean
        Get
            If Not (m_objService Is Nothing) Then
                Return m_objService.KeepAliveService
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If Not (m_objService Is Nothing) Then
                m_objService.KeepAliveService = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' As with the other guarded setters, a proxy the base client rejects is ignored without an
    ''' error.
    ''' </summary>
    Public Property Proxy As Net.IWebProxy
        Get
            If Not (m_objService Is Nothing) Then
                Return m_objService.Proxy
            Else
                Return Nothing
            End If
        End Get
        Set(value As Net.IWebProxy)
            If Not (m_objService Is Nothing) Then
                Try
                    m_objService.Proxy = value
                Catch ex As Exception

                End Try
            End If
        End Set
    End Property
    ''' <summary>
    ''' Text of the most recent outgoing message. It is empty before any call and after Dispose.
    ''' </summary>
    Public ReadOnly Property GetRequestXml As String
        Get
            If Not (m_objService Is Nothing) Then
                Return m_objService.GetRequestXml
            End If
            Return String.Empty
        End Get
    End Property
    ''' <summary>
    ''' Indented text of the most recent response that loaded as XML. A response that failed to load
    ''' leaves the previous text in place.
    ''' </summary>
    Public ReadOnly Property GetResponseXml As String
        Get
            If Not (m_objService Is Nothing) Then
                Return m_objService.GetResponseXml
            End If
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' The service is not recreated afterwards, so the operation methods below, which do not test
    ''' the field for Nothing, throw once this has run.
    ''' </summary>
    Public Sub Dispose()
        If Not (m_objService Is Nothing) Then
            Call m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Each operation method passes its arguments unchanged to the proxy and returns the proxy's
    ''' result object, so each needs the wrapper undisposed. Dates and times travel as separate day,
    ''' month, year, hour and minute integers, with no checking here.
    ''' </summary>
    Public Function AddRoomSettleMent(ByVal szKey As String, ByVal iSiteID As Long, ByVal lRoomNo As Long, ByVal lBookingRef As Long, ByVal dTotalVal As Decimal, ByVal iClerkID As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal lMediaNo As Long, ByVal szMediaDesc As String) As SoapApis.RoomsReference.cAddRoomSettleMentResult
        Return m_objService.AddRoomSettleMent(szKey, iSiteID, lRoomNo, lBookingRef, dTotalVal, iClerkID, iDay, iMonth, iYear, iHour, iMin, lMediaNo, szMediaDesc)
    End Function
    Public Function CheckOutRoom(ByVal szKey As String, ByVal iSiteID As Long, ByVal lBookingRef As Long, ByVal iClerkID As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer) As SoapApis.RoomsReference.cCheckOutRoomResult
        Return m_objService.CheckOutRoom(szKey, iSiteID, lBookingRef, iClerkID, iDay, iMonth, iYear, iHour, iMin)
    End Function
    Public Function GetRoomInfo(ByVal szKey As String, ByVal iSiteID As Long, ByVal lRoomNo As Long) As SoapApis.RoomsReference.cGetRoomInfoResult
        Return m_objService.GetRoomInfo(szKey, iSiteID, lRoomNo)
    End Function
    Public Function AddRoomCharge(ByVal szKey As String, ByVal iSiteID As Long, ByVal lRoomNo As Long, ByVal lBookingRef As Long, ByVal iItemType As Integer, ByVal lOffset As Long, ByVal iQty As Integer, ByVal szDescription As String, ByVal dTotalVal As Decimal, ByVal iClerkID As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal iModifier As Integer, ByVal iPriceLevel As Integer) As SoapApis.RoomsReference.cAddRoomChargeResult
        Return m_objService.AddRoomCharge(szKey, iSiteID, lRoomNo, lBookingRef, iItemType, lOffset, iQty, szDescription, dTotalVal, iClerkID, iDay, iMonth, iYear, iHour, iMin, iModifier, iPriceLevel)
    End Function
    ''' <summary>
    ''' The item array is passed as is, including Nothing or an empty array. Unlike AddRoomCharge,
    ''' the clerk id here is a Long and no hour or minute is sent.
    ''' </summary>
    Public Function AddRoomChargeBulk(ByVal szKey As String, ByVal iSiteID As Long, ByVal lRoomNo As Long, ByVal lBookingRef As Long, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal lClerkID As Long, ByVal arrItems As SoapApis.RoomsReference.cRoomChargeItem()) As SoapApis.RoomsReference.cAddRoomChargeBulkResult
        Return m_objService.AddRoomChargeBulk(szKey, iSiteID, lRoomNo, lBookingRef, iDay, iMonth, iYear, lClerkID, arrItems)
    End Function
    Public Function GetCheckedInRooms(ByVal szKey As String, ByVal iSiteID As Long) As SoapApis.RoomsReference.cGetCheckedInRoomsResult
        Return m_objService.GetCheckedInRooms(szKey, iSiteID)
    End Function
    ''' <summary>
    ''' bItemLevel and lBookingRef reach the service untouched; any filtering they cause happens on
    ''' the far side.
    ''' </summary>
    Public Function GetRoomAccounts(ByVal szKey As String, ByVal iSiteID As Long, ByVal lRoomNo As Long, ByVal bItemLevel As Boolean, ByVal lBookingRef As Long) As SoapApis.RoomsReference.cGetRoomAccountsResult
        Return m_objService.GetRoomAccounts(szKey, iSiteID, lRoomNo, bItemLevel, lBookingRef)
    End Function
    Public Function ServiceTest(ByVal szKey As String) As SoapApis.RoomsReference.cServiceTestResult
        Return m_objService.ServiceTest(szKey)
    End Function


#Region "Classes"
    ''' <summary>
    ''' Settings live in fields here and are read only when GetWebRequest builds a request, so
    ''' changes apply from the next call onward.
    ''' </summary>
    Public Class cPosLinkRoomService
        Inherits PosLinkRoomWebService.PosLinkRoomService

        Private m_bKeepAlive As Boolean
        ''' <summary>
        ''' Six connections per service point by default. A value of 0 or less leaves the service
        ''' point's own limit untouched.
        ''' </summary>
        Private m_iConnectionLimit As Integer = 6
        Private m_bSendChunked As Boolean
        Private m_szAuthHeader As String = String.Empty
        ''' <summary>
        ''' Taken from the last HttpWebRequest and used by KillConnections. The framework shares
        ''' ServicePoint objects per host, so a limit set here also reaches other clients calling
        ''' the same host.
        ''' </summary>
        Private m_objSerivePoint As System.Net.ServicePoint
        ''' <summary>
        ''' Replaced for every outgoing message, so GetRequestXml always shows the latest one.
        ''' </summary>
        Private m_objXmlWriter As XmlWriterSpy
        ''' <summary>
        ''' Overwritten only after a response loads successfully into an XmlDocument.
        ''' </summary>
        Private m_sResponse As String = String.Empty
        ''' <summary>
        ''' Queued headers persist across calls. Every message gets all of them again until
        ''' ClearHeaders runs.
        ''' </summary>
        Private m_arrHeaders As New ArrayList()

        Public Sub ClearHeaders()
            m_arrHeaders.Clear()
        End Sub
        Public Sub AddHeader(ByVal szHeader As String)
            m_arrHeaders.Add(szHeader)
        End Sub

        ''' <summary>
        ''' A fresh wrapper is built around the base writer for each message and given every queued
        ''' header before the serializer writes to it. It is kept in a field so GetRequestXml can
        ''' read the text afterwards.
        ''' </summary>
        Protected Overloads Overrides Function GetWriterForMessage(ByVal message As System.Web.Services.Protocols.SoapClientMessage, ByVal bufferSize As Integer) As System.Xml.XmlWriter
            Me.m_objXmlWriter = New XmlWriterSpy(MyBase.GetWriterForMessage(message, bufferSize))

            For Each szHeader As String In m_arrHeaders
                m_objXmlWriter.AddHeader(szHeader)
            Next

            Return Me.m_objXmlWriter
        End Function
        ''' <summary>
        ''' The proxy deserializes from a new reader over a string rather than from the network
        ''' stream, so the whole response is held in memory first.
        ''' </summary>
        Protected Overloads Overrides Function GetReaderForMessage(ByVal message As System.Web.Services.Protocols.SoapClientMessage, ByVal bufferSize As Integer) As System.Xml.XmlReader

            Dim objReader As Xml.XmlReader = MyBase.GetReaderForMessage(message, bufferSize)

            ' A load failure is passed on to the caller with its original cause.
            Dim objDoc As XmlDocument = New XmlDocument
            Try
                objDoc.Load(objReader)
            Catch ex As Exception
                Throw
            End Try

            ' The indented copy is for GetResponseXml only. The proxy gets the compact InnerXml
            ' below, so formatting whitespace never reaches deserialization.
            Dim objSW As System.IO.StringWriter = New System.IO.StringWriter()
            Dim objTR As XmlTextWriter = New XmlTextWriter(objSW)
            objTR.Formatting = Formatting.Indented
            objDoc.WriteTo(objTR)
            Me.m_sResponse = objSW.ToString()
            objSW.Close()
            objSW.Dispose()
            objTR.Close()


            ' Only the literal prefix "s" and the first opening and closing tags are matched, so a
            ' response with another prefix or no header passes through unchanged. Example: for
            ' "<s:Envelope><s:Header><a/></s:Header><s:Body>", iStart is 12 and iEnd is 26. iLen
            ' is 14 plus 11, which makes 25, and removing 25 characters at index 12 leaves
            ' "<s:Envelope><s:Body>".
            Dim szXml As String = objDoc.InnerXml.ToString()
            If (Not (szXml Is Nothing)) AndAlso (szXml.Length > 0) Then
                Dim szSoapEnvelopeHeader As String = "</s:Header>"

                Dim iStart As Integer = szXml.IndexOf("<s:Header>")
                Dim iEnd As Integer = szXml.IndexOf(szSoapEnvelopeHeader)
                Dim iLen As Integer = iEnd - iStart
                ' Both tags must be found. If only one is present, iLen holds a meaningless
                ' difference but is never used.
                If (iStart > -1) AndAlso (iEnd > -1) Then
                    iLen += szSoapEnvelopeHeader.Length
                    szXml = szXml.Remove(iStart, iLen)
                End If
            End If

            ' The proxy reads from this new reader, built with default settings over the edited
            ' string.
            Return System.Xml.XmlReader.Create(New System.IO.StringReader(szXml))

        End Function
        Public ReadOnly Property GetResponseXml As String
            Get
                If m_sResponse Is Nothing Then
                    Return String.Empty
                Else
                    Return m_sResponse
                End If
            End Get
        End Property
        ''' <summary>
        ''' The spy's text with escaped angle brackets turned back into literal ones, so markup
        ''' escaped inside values shows as tags. The result is meant for display, not for resending.
        ''' </summary>
        Public ReadOnly Property GetRequestXml As String
            Get
                If Me.m_objXmlWriter Is Nothing Then
                    Return String.Empty
                Else
                    Return Me.m_objXmlWriter.Xml.Replace("&gt;", ">").Replace("&lt;", "<")
                End If
            End Get
        End Property

        ''' <summary>
        ''' Runs once per call before sending. The settings are applied only when the base returns
        ''' an HttpWebRequest; any other request type goes out as the base built it.
        ''' </summary>
        Protected Overrides Function GetWebRequest(ByVal uri As System.Uri) As System.Net.WebRequest
            Dim objRequest As System.Net.WebRequest = MyBase.GetWebRequest(uri)

            If Not (objRequest Is Nothing) Then
                If (TypeOf (objRequest) Is System.Net.HttpWebRequest) Then
                    CType(objRequest, System.Net.HttpWebRequest).KeepAlive = Me.m_bKeepAlive
                    CType(objRequest, System.Net.HttpWebRequest).SendChunked = Me.m_bSendChunked
                    ' The header value is "Basic " plus the stored string, and nothing is encoded
                    ' here. A duplicate-header error from Add reaches the caller.
                    If Not String.IsNullOrEmpty(Me.m_szAuthHeader) Then
                        Try
                            CType(objRequest, System.Net.HttpWebRequest).Headers.Add("Authorization", "Basic " & Me.m_szAuthHeader)
                        Catch ex As Exception
                            Throw
                        End Try
                    End If

                    m_objSerivePoint = CType(objRequest, System.Net.HttpWebRequest).ServicePoint
                    ' Example: with the default 6, a service point whose limit is 2 is raised to
                    ' 6. If 6 connections are already open, Sleep(0) gives up the rest of the
                    ' thread's time slice once and then carries on; it does not wait for a
                    ' connection to free up.
                    If Me.ConnectionLimit > 0 Then
                        If Not (m_objSerivePoint Is Nothing) Then
                            If m_objSerivePoint.ConnectionLimit <> Me.ConnectionLimit Then m_objSerivePoint.ConnectionLimit = Me.ConnectionLimit
                            If m_objSerivePoint.CurrentConnections = Me.ConnectionLimit Then System.Threading.Thread.Sleep(0)
                        End If

                    End If
                End If
            End If

            Return objRequest
        End Function
        ''' <summary>
        ''' Adds no behaviour over the base, so responses and web errors come back exactly as the
        ''' base returns them.
        ''' </summary>
        Protected Overloads Overrides Function GetWebResponse(ByVal request As System.Net.WebRequest) As System.Net.WebResponse
            Return MyBase.GetWebResponse(request)
        End Function

        ''' <summary>
        ''' Sets the idle time to 100 milliseconds, so connections on that service point close soon
        ''' after going idle. The setting stays on the shared service point for later requests too,
        ''' and it is only applied while at least one connection exists.
        ''' </summary>
        Public Sub KillConnections()
            If Not (m_objSerivePoint Is Nothing) Then
                If m_objSerivePoint.CurrentConnections > 0 Then m_objSerivePoint.MaxIdleTime = 100
            End If
        End Sub
        ''' <summary>
        ''' Only the base disposal runs. The captured service point, queued headers and stored texts
        ''' are left as they are.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub

        Public Property KeepAliveService As Boolean
            Get
                Return m_bKeepAlive
            End Get
            Set(value As Boolean)
                m_bKeepAlive = value
            End Set
        End Property
        ''' <summary>
        ''' The outer wrapper has no matching property, so calls made through it always use the
        ''' default of 6.
        ''' </summary>
        Public Property ConnectionLimit As Integer
            Get
                Return m_iConnectionLimit
            End Get
            Set(value As Integer)
                m_iConnectionLimit = value
            End Set
        End Property
        Public Property SendChunked As Boolean
            Get
                Return Me.m_bSendChunked
            End Get
            Set(value As Boolean)
                Me.m_bSendChunked = value
            End Set
        End Property
        Public Property AuthHeader As String
            Get
                Return Me.m_szAuthHeader
            End Get
            Set(value As String)
                Me.m_szAuthHeader = value
            End Set
        End Property

        ''' <summary>
        ''' Keep-alive starts on. Chunking starts off and the auth text starts empty, from the field
        ''' initialisers.
        ''' </summary>
        Public Sub New()
            Me.KeepAliveService = True
        End Sub

    End Class

#End Region

End Class
''' <summary>
''' Same design as the room wrapper, but over the connect proxy; only the operation methods differ.
''' Its properties, Abort, KillConnections and Dispose behave the same way.
''' </summary>
Public Class cPosLinkConnectSoapRequests
    ''' <summary>
    ''' Created in the constructor and cleared only by Dispose, which every property checks before
    ''' use.
    ''' </summary>
    Private m_objService As cPosLinkConnectService = Nothing

    Public Sub New()
        m_objService = New cPosLinkConnectService
    End Sub

    Public Property Url As String
        Get
            If Not (m_objService Is Nothing) Then
                Return m_objService.Url
            Else
                Return String.Empty
            End If
        End Get
        Set(value As String)
            If Not (m_objService Is Nothing) Then
                m_objService.Url = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Exceptions from the base Abort are swallowed here too.
    ''' </summary>
    Public Sub Abort()
        If Not (m_objService Is Nothing) Then
            Try
                Call m_objService.Abort()
            Catch ex As Exception

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Does nothing until a request has captured a service point.
    ''' </summary>
    Public Sub KillConnections()
        If Not (m_objService Is Nothing) Then
            Call m_objService.KillConnections()
        End If
    End Sub

    Public Property UserAgent As String
        Get
            If Not (m_objService Is Nothing) Then
                Return m_objService.UserAgent
            Else
                Return String.Empty
            End If
        End Get
        Set(value As String)
            If Not (m_objService Is Nothing) Then
                Try
                    m_objService.UserAgent = value
                Catch ex As Exception

                End Try
            End If
        End Set
    End Property
    ''' <summary>
    ''' Must already hold encoded credentials; it is prefixed with "Basic " when each request is
    ''' built. Empty means no Authorization header.
    ''' </summary>
    Public Property AuthHeader As String
        Get
            If Not (m_objService Is Nothing) Then
                Return m_objService.AuthHeader
            Else
                Return String.Empty
            End If
        End Get
        Set(value As String)
            If Not (m_objService Is Nothing) Then
                Try
                    m_objService.AuthHeader = value
                Catch ex As Exception

                End Try
            End If

        End Set
    End Property
    Public Property Timeout As Integer
        Get
            If Not (m_objService Is Nothing) Then
                Return m_objService.Timeout
            Else
                Return 0
            End If
        End Get
        Set(value As Integer)
            If Not (m_objService Is Nothing) Then
                Try
                    m_objService.Timeout = value
                Catch ex As Exception

                End Try
            End If
        End Set
    End Property
    Public Property SendChunked As Boolean
        Get
            If Not (m_objService Is Nothing) Then
                Return m_objService.SendChunked
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If Not (m_objService Is Nothing) Then
                m_objService.SendChunked = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' True unless changed, set by the nested constructor.
    ''' </summary>
    Public Property KeepAliveService As Boolean
        Get
            If Not (m_objService Is Nothing) Then
                Return m_objService.KeepAliveService
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If Not (m_objService Is Nothing) Then
                m_objService.KeepAliveService = value
            End If
        End Set
    End Property

    Public Property Proxy As Net.IWebProxy
        Get
            If Not (m_objService Is Nothing) Then
                Return m_objService.Proxy
            Else
                Return Nothing
            End If
        End Get
        Set(value As Net.IWebProxy)
            If Not (m_objService Is Nothing) Then
                Try
                    m_objService.Proxy = value
                Catch ex As Exception

                End Try
            End If
        End Set
    End Property
    ''' <summary>
    ''' Text of the last outgoing connect message, or empty before any call and after Dispose.
    ''' </summary>
    Public ReadOnly Property GetRequestXml As String
        Get
            If Not (m_objService Is Nothing) Then
                Return m_objService.GetRequestXml
            End If
            Return String.Empty
        End Get
    End Property
    ''' <summary>
    ''' Indented text of the last response that loaded; a failed load keeps the previous one.
    ''' </summary>
    Public ReadOnly Property GetResponseXml As String
        Get
            If Not (m_objService Is Nothing) Then
                Return m_objService.GetResponseXml
            End If
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Afterwards the operation methods below throw, because they do not test the field for
    ''' Nothing.
    ''' </summary>
    Public Sub Dispose()
        If Not (m_objService Is Nothing) Then
            Call m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Operation calls forward their arguments unchanged and return the proxy's result. Status and
    ''' Status2 share one result type; Status2 adds location, terminal and position arguments.
    ''' </summary>
    Public Function Status(szCompanyCode As String, szSessionKey As String) As SoapApis.PosLinkConnectReference.cStatusResult
        Return m_objService.Status(szCompanyCode, szSessionKey)
    End Function
    Public Function Status2(szCompanyCode As String, szSessionKey As String, szLocationCode As String, iTerminalNo As Integer, iPosLocation As Integer) As SoapApis.PosLinkConnectReference.cStatusResult
        Return m_objService.Status2(szCompanyCode, szSessionKey, szLocationCode, iTerminalNo, iPosLocation)
    End Function
    ''' <summary>
    ''' szExistingSession is passed through as given; whether an empty value starts a new session is
    ''' decided by the service.
    ''' </summary>
    Public Function Init(ByVal szCompanyCode As String, ByVal szExistingSession As String, ByVal szLocation As String, ByVal iTerminalNo As Integer) As SoapApis.PosLinkConnectReference.cInitResult
        Return m_objService.Init(szCompanyCode, szExistingSession, szLocation, iTerminalNo)
    End Function
    ''' <summary>
    ''' The user name and password travel as message arguments, separate from the AuthHeader sent in
    ''' the HTTP header. iTimeOutSeconds is passed to the service and does not change this client's
    ''' Timeout.
    ''' </summary>
    Public Function LongPollRequest(ByVal szCompanyCode As String, szLocationCode As String, iTerminalNo As Integer, iPosLocation As Integer, iTimeOutSeconds As Integer, szUserName As String, szPassword As String) As SoapApis.PosLinkConnectReference.cLongPollRequestResult
        Return m_objService.LongPollRequest(szCompanyCode, szLocationCode, iTerminalNo, iPosLocation, iTimeOutSeconds, szUserName, szPassword)
    End Function
    ''' <summary>
    ''' Takes a poll-info object and returns the same result type as LongPollRequest.
    ''' </summary>
    Public Function LongPollResponse(ByVal objPollInfo As SoapApis.PosLinkConnectReference.cPollInfo) As SoapApis.PosLinkConnectReference.cLongPollRequestResult
        Return m_objService.LongPollResponse(objPollInfo)
    End Function

#Region "Classes"
    ''' <summary>
    ''' Nested service for the connect proxy, holding the same request settings and message hooks as
    ''' the room service.
    ''' </summary>
    Public Class cPosLinkConnectService
        Inherits PosLinkConnectService.PosLinkService

        Private m_bKeepAlive As Boolean
        ''' <summary>
        ''' Default of 6 per service point; 0 or less skips the limit in GetWebRequest.
        ''' </summary>
        Private m_iConnectionLimit As Integer = 6
        Private m_bSendChunked As Boolean
        Private m_szAuthHeader As String = String.Empty
        Private m_objSerivePoint As System.Net.ServicePoint
        Private m_objXmlWriter As XmlWriterSpy
        Private m_sResponse As String = String.Empty
        ''' <summary>
        ''' Persisted header list, re-sent with every message until ClearHeaders.
        ''' </summary>
        Private m_arrHeaders As New ArrayList()

        Public Sub ClearHeaders()
            m_arrHeaders.Clear()
        End Sub
        Public Sub AddHeader(ByVal szHeader As String)
            m_arrHeaders.Add(szHeader)
        End Sub

        ''' <summary>
        ''' A new spy wraps each message's writer and receives all queued headers; the last one is
        ''' kept for GetRequestXml.
        ''' </summary>
        Protected Overloads Overrides Function GetWriterForMessage(ByVal message As System.Web.Services.Protocols.SoapClientMessage, ByVal bufferSize As Integer) As System.Xml.XmlWriter
            Me.m_objXmlWriter = New XmlWriterSpy(MyBase.GetWriterForMessage(message, bufferSize))

            For Each szHeader As String In m_arrHeaders
                m_objXmlWriter.AddHeader(szHeader)
            Next

            Return Me.m_objXmlWriter
        End Function
        ''' <summary>
        ''' Works as in the room service: the response is buffered, an indented copy is kept, and
        ''' the first literal "&lt;s:Header&gt;…&lt;/s:Header&gt;" block is cut before the proxy
        ''' reads it. A failed load is passed on to the caller.
        ''' </summary>
        Protected Overloads Overrides Function GetReaderForMessage(ByVal message As System.Web.Services.Protocols.SoapClientMessage, ByVal bufferSize As Integer) As System.Xml.XmlReader

            ' The proxy later reads from a string-backed reader, not from this one.
            Dim objReader As Xml.XmlReader = MyBase.GetReaderForMessage(message, bufferSize)

            Dim objDoc As XmlDocument = New XmlDocument
            Try
                objDoc.Load(objReader)
            Catch ex As Exception
                Throw
            End Try

            Dim objSW As System.IO.StringWriter = New System.IO.StringWriter()
            Dim objTR As XmlTextWriter = New XmlTextWriter(objSW)
            objTR.Formatting = Formatting.Indented
            objDoc.WriteTo(objTR)
            Me.m_sResponse = objSW.ToString()
            objSW.Close()
            objSW.Dispose()
            objTR.Close()


            ' The same literal "s" prefix rule applies: with another prefix, or a missing tag, the
            ' text is returned unchanged.
            Dim szXml As String = objDoc.InnerXml.ToString()
            If (Not (szXml Is Nothing)) AndAlso (szXml.Length > 0) Then
                Dim szSoapEnvelopeHeader As String = "</s:Header>"

                Dim iStart As Integer = szXml.IndexOf("<s:Header>")
                Dim iEnd As Integer = szXml.IndexOf(szSoapEnvelopeHeader)
                Dim iLen As Integer = iEnd - iStart
                ' Both indices must be found before the computed length is used.
                If (iStart > -1) AndAlso (iEnd > -1) Then
                    iLen += szSoapEnvelopeHeader.Length
                    szXml = szXml.Remove(iStart, iLen)
                End If
            End If

            Return System.Xml.XmlReader.Create(New System.IO.StringReader(szXml))

        End Function
        Public ReadOnly Property GetResponseXml As String
            Get
                If m_sResponse Is Nothing Then
                    Return String.Empty
                Else
                    Return m_sResponse
                End If
            End Get
        End Property
        Public ReadOnly Property GetRequestXml As String
            Get
                If Me.m_objXmlWriter Is Nothing Then
                    Return String.Empty
                Else
                    ' Escaped brackets are turned back for readability only.
                    Return Me.m_objXmlWriter.Xml.Replace("&gt;", ">").Replace("&lt;", "<")
                End If
            End Get
        End Property

        ''' <summary>
        ''' Applies keep-alive, chunking, auth and the connection limit only to HttpWebRequest
        ''' instances, once per call.
        ''' </summary>
        Protected Overrides Function GetWebRequest(ByVal uri As System.Uri) As System.Net.WebRequest
            Dim objRequest As System.Net.WebRequest = MyBase.GetWebRequest(uri)

            If Not (objRequest Is Nothing) Then
                If (TypeOf (objRequest) Is System.Net.HttpWebRequest) Then
                    CType(objRequest, System.Net.HttpWebRequest).KeepAlive = Me.m_bKeepAlive
                    CType(objRequest, System.Net.HttpWebRequest).SendChunked = Me.m_bSendChunked
                    If Not String.IsNullOrEmpty(Me.m_szAuthHeader) Then
                        Try
                            CType(objRequest, System.Net.HttpWebRequest).Headers.Add("Authorization", "Basic " & Me.m_szAuthHeader)
                        Catch ex As Exception
                            Throw
                        End Try
                    End If

                    m_objSerivePoint = CType(objRequest, System.Net.HttpWebRequest).ServicePoint
                    ' With the limit above zero, the shared service point is set to it. When it is
                    ' exactly full, Sleep(0) yields once and the request still proceeds.
                    If Me.ConnectionLimit > 0 Then
                        If Not (m_objSerivePoint Is Nothing) Then
                            If m_objSerivePoint.ConnectionLimit <> Me.ConnectionLimit Then m_objSerivePoint.ConnectionLimit = Me.ConnectionLimit
                            If m_objSerivePoint.CurrentConnections = Me.ConnectionLimit Then System.Threading.Thread.Sleep(0)
                        End If

                    End If
                End If
            End If

            Return objRequest
        End Function
        Protected Overloads Overrides Function GetWebResponse(ByVal request As System.Net.WebRequest) As System.Net.WebResponse
            Return MyBase.GetWebResponse(request)
        End Function

        ''' <summary>
        ''' Shortens idle time to 100 milliseconds on the last captured service point, and only
        ''' while it has open connections.
        ''' </summary>
        Public Sub KillConnections()
            If Not (m_objSerivePoint Is Nothing) Then
                If m_objSerivePoint.CurrentConnections > 0 Then m_objSerivePoint.MaxIdleTime = 100
            End If
        End Sub
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub

        Public Property KeepAliveService As Boolean
            Get
                Return m_bKeepAlive
            End Get
            Set(value As Boolean)
                m_bKeepAlive = value
            End Set
        End Property
        Public Property ConnectionLimit As Integer
            Get
                Return m_iConnectionLimit
            End Get
            Set(value As Integer)
                m_iConnectionLimit = value
            End Set
        End Property
        Public Property SendChunked As Boolean
            Get
                Return Me.m_bSendChunked
            End Get
            Set(value As Boolean)
                Me.m_bSendChunked = value
            End Set
        End Property
        Public Property AuthHeader As String
            Get
                Return Me.m_szAuthHeader
            End Get
            Set(value As String)
                Me.m_szAuthHeader = value
            End Set
        End Property

        ''' <summary>
        ''' Keep-alive on by default. The other settings take their field defaults.
        ''' </summary>
        Public Sub New()
            Me.KeepAliveService = True
        End Sub

    End Class

#End Region

End Class
