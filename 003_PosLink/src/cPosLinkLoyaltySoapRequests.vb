' Wraps a generated SOAP client for a loyalty web service so callers can set connection options
' and read back the raw request and response XML. The outer class creates one nested proxy in its
' constructor and passes every property and service call through to it. The nested proxy overrides
' the SOAP client's hooks. For each call it applies keep-alive, chunking, a Basic Authorization
' header and a connection limit to the HTTP request, and wraps the outgoing XML writer so the
' request text can be read later. It also loads the response into a document, keeps an indented
' copy, and removes the SOAP header before deserialization. Options must be set before a call. The
' two XML properties reflect only the most recent call.
Imports PosLink.PosLinkLoyaltyWebService
Imports System.Net
Imports System.Xml
Imports System
Imports System.Web.Services.Protocols
Imports System.Net.Security
Imports System.IO

Public Class cPosLinkLoyaltySoapRequests

    ''' <summary>
    ''' The single proxy that all calls go through. It becomes Nothing only after Dispose, which is
    ''' why every property checks it and falls back to a default value instead of failing.
    ''' </summary>
    Private m_objService As cPosLinkLoyaltyService = Nothing

    Public Sub New()
        MyBase.New()
        ' Created here rather than on first use, so properties can be set straight after
        ' construction.
        m_objService = New cPosLinkLoyaltyService
    End Sub

    ''' <summary>
    ''' Passes the endpoint address through to the proxy. After Dispose the getter returns an empty
    ''' string and the setter does nothing.
    ''' </summary>
    Public Property Url() As String
        Get
            If m_objService IsNot Nothing Then
                Return m_objService.Url()
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal Value As String)
            If m_objService IsNot Nothing Then
                m_objService.Url = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Any exception raised by the proxy's Abort is discarded, so calling this gives the caller no
    ''' signal either way.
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
    ''' Shortens the idle time of the pooled connections used by the last request. Does nothing once
    ''' disposed.
    ''' </summary>
    Public Sub KillConnections()
        If Me.m_objService IsNot Nothing Then
            Me.m_objService.KillConnections()
        End If
    End Sub

    ''' <summary>
    ''' The setter discards any exception from the proxy, so a rejected value leaves the previous
    ''' user agent in place with no error.
    ''' </summary>
    Public Property UserAgent() As String
        Get
            If m_objService IsNot Nothing Then
                Return m_objService.UserAgent()
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal Value As String)
            If m_objService IsNot Nothing Then
                Try
                    m_objService.UserAgent = Value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Must hold the already encoded credential part of a Basic header. GetWebRequest only prefixes
    ''' it with "Basic ". An empty value means no Authorization header is sent.
    ''' </summary>
    Public Property AuthHeader() As String
        Get
            If m_objService IsNot Nothing Then
                Return m_objService.AuthHeader
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal Value As String)
            If m_objService IsNot Nothing Then
                Try
                    m_objService.AuthHeader = Value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Passed straight to the proxy's request timeout, which the SOAP client measures in
    ''' milliseconds. Returns 0 once disposed, and a value the proxy rejects is silently dropped.
    ''' </summary>
    Public Property Timeout() As Integer
        Get
            If m_objService IsNot Nothing Then
                Return m_objService.Timeout()
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Integer)
            If m_objService IsNot Nothing Then
                Try
                    m_objService.Timeout() = Value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Maps to the nested class's own flag, not a base class setting. It takes effect when
    ''' GetWebRequest builds the next request.
    ''' </summary>
    Public Property SendChunked() As Boolean
        Get
            If m_objService IsNot Nothing Then
                Return m_objService.SendChunked
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If m_objService IsNot Nothing Then
                m_objService.SendChunked() = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True, set by the nested constructor, and is applied to each HTTP request in
    ''' GetWebRequest.
    ''' </summary>
    Public Property KeepAliveService() As Boolean
        Get
            If m_objService IsNot Nothing Then
                Return m_objService.KeepAliveService
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If m_objService IsNot Nothing Then
                m_objService.KeepAliveService() = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter discards exceptions, like UserAgent and Timeout, so a failed assignment keeps the
    ''' earlier proxy setting.
    ''' </summary>
    Public Property Proxy() As IWebProxy
        Get
            If m_objService IsNot Nothing Then
                Return m_objService.Proxy
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As IWebProxy)
            If m_objService IsNot Nothing Then
                Try
                    m_objService.Proxy = Value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' The serialized body of the last outgoing message, with &amp;gt; and &amp;lt; turned back
    ''' into angle brackets. Empty before the first call and after Dispose.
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

    ''' <summary>
    ''' An indented copy of the last response, taken before the SOAP header is removed, so it still
    ''' contains the header.
    ''' </summary>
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
    ''' Clearing the field makes a second Dispose a no-op. Properties then return defaults, but
    ''' service methods must not be called, because they use the field without checking it.
    ''' </summary>
    Public Sub Dispose()
        If m_objService IsNot Nothing Then
            m_objService.Dispose()
            m_objService = Nothing
        End If

    End Sub

    ''' <summary>
    ''' The generated proxy subclass. It stores the connection options and hooks request creation,
    ''' message writing and message reading, so that every service call records its XML and receives
    ''' the same HTTP settings.
    ''' </summary>
    Public Class cPosLinkLoyaltyService
        Inherits PosLinkLoyaltyService

        ''' <summary>
        ''' Copied onto each HttpWebRequest in GetWebRequest. The constructor sets it to True.
        ''' </summary>
        Private m_bKeepAlive As Boolean
        ''' <summary>
        ''' Applied to the request's ServicePoint when greater than 0. The outer class exposes no
        ''' way to change it, so calls made through the outer class use 6.
        ''' </summary>
        Private m_iConnectionLimit As Integer = 6
        Private m_bSendChunked As Boolean
        Private m_szAuthHeader As String = String.Empty
        ''' <summary>
        ''' The ServicePoint of the most recent request. KillConnections uses it and does nothing
        ''' until a request has been created.
        ''' </summary>
        Private m_objSerivePoint As ServicePoint
        ''' <summary>
        ''' Replaced on every outgoing message, so GetRequestXml only ever shows the latest request.
        ''' </summary>
        Private m_objXmlWriter As XmlWriterSpy
        Private m_sResponse As String = String.Empty
        ''' <summary>
        ''' Raw header strings given to each new writer. They stay for every later call until
        ''' ClearHeaders is called.
        ''' </summary>
        Private m_arrHeaders As New ArrayList

        Public Sub ClearHeaders()
            Me.m_arrHeaders.Clear()
        End Sub

        Public Sub AddHeader(ByVal szHeader As String)
            Me.m_arrHeaders.Add(szHeader)
        End Sub

        ''' <summary>
        ''' Called by the SOAP client once per outgoing message. It wraps the base writer in an
        ''' XmlWriterSpy, hands it every stored header string in insertion order, and returns the
        ''' spy so serialization writes through it.
        ''' </summary>
        Protected Overrides Function GetWriterForMessage(ByVal message As SoapClientMessage, ByVal bufferSize As Integer) As XmlWriter
            Me.m_objXmlWriter = New XmlWriterSpy(MyBase.GetWriterForMessage(message, bufferSize))
            For Each szHeader As String In Me.m_arrHeaders
                Me.m_objXmlWriter.AddHeader(szHeader)
            Next
            Return Me.m_objXmlWriter
        End Function

        ''' <summary>
        ''' Reads the whole response into memory before deserializing, records an indented copy, and
        ''' then gives the serializer a new reader over the response text with its SOAP header
        ''' removed.
        ''' </summary>
        Protected Overrides Function GetReaderForMessage(ByVal message As SoapClientMessage, ByVal bufferSize As Integer) As XmlReader
            Dim objXmlReader As XmlReader = MyBase.GetReaderForMessage(message, bufferSize)
            Dim objDoc As New Xml.XmlDocument
            ' A load failure is passed on to the caller with its original cause.
            Try
                ' Load consumes the base reader completely. That is why a new reader is built from
                ' text further down instead of reusing this one.
                objDoc.Load(objXmlReader)
            Catch ex As Exception
                Throw
            End Try

            ' The indented copy is written before the header is removed, so GetResponseXml shows
            ' the full envelope.
            Dim objWriter As New StringWriter
            Dim objXmlWriter As New XmlTextWriter(objWriter)
            objXmlWriter.Formatting = Formatting.Indented
            objDoc.WriteTo(objXmlWriter)
            Me.m_sResponse = objWriter.ToString()
            objWriter.Close()
            objWriter.Dispose()
            objXmlWriter.Close()

            ' InnerXml is the unindented form of the document, so the index search below works on
            ' the compact text.
            Dim szResponse As String = objDoc.InnerXml.ToString
            If szResponse IsNot Nothing AndAlso szResponse.Length > 0 Then
                ' Only the literal "s:" prefix and a paired open and close tag are matched. A
                ' header written with another prefix, or as a self-closing element, is left in
                ' place.
                Dim szEndNode As String = "</s:Header>"
                Dim iHeaderIdx As Integer = szResponse.IndexOf("<s:Header>")
                Dim iFooterIdx As Integer = szResponse.IndexOf(szEndNode)
                ' Example: "<s:Header>" at index 40 and "</s:Header>" at index 120 give 80, plus
                ' 11 for the closing tag, so 91 characters from index 40 through 130 are removed.
                ' Only the first occurrence of each tag is used.
                Dim iLen As Integer = iFooterIdx - iHeaderIdx
                If iHeaderIdx > -1 AndAlso iFooterIdx > -1 Then
                    iLen += szEndNode.Length
                    szResponse = szResponse.Remove(iHeaderIdx, iLen)
                End If
            End If

            ' The serializer reads from this text-based reader, so it never sees the removed
            ' header.
            objXmlReader = XmlReader.Create(New StringReader(szResponse))
            Return objXmlReader
        End Function

        Public ReadOnly Property GetResponseXml() As String
            Get
                ' m_sResponse starts as an empty string, so this getter returns empty until a
                ' response has been read.
                If Me.m_sResponse Is Nothing Then
                    Return String.Empty
                Else
                    Return Me.m_sResponse
                End If
            End Get
        End Property

        Public ReadOnly Property GetRequestXml() As String
            Get
                If Me.m_objXmlWriter Is Nothing Then
                    Return String.Empty
                Else
                    ' Unescaping the angle brackets turns escaped markup inside text content back
                    ' into raw tags. The result reads as markup but may no longer parse as XML.
                    Return Me.m_objXmlWriter.Xml.Replace("&gt;", ">").Replace("&lt;", "<")
                End If
            End Get
        End Property

        ''' <summary>
        ''' Called by the SOAP client each time it builds the HTTP request for a call. Request types
        ''' other than HttpWebRequest are returned unchanged, with none of the options below
        ''' applied.
        ''' </summary>
        Protected Overrides Function GetWebRequest(ByVal uri As System.Uri) As System.Net.WebRequest
            Dim objRequest As WebRequest = MyBase.GetWebRequest(uri)
            If objRequest IsNot Nothing AndAlso TypeOf objRequest Is HttpWebRequest Then
                DirectCast(objRequest, HttpWebRequest).KeepAlive = Me.m_bKeepAlive
                DirectCast(objRequest, HttpWebRequest).SendChunked = m_bSendChunked
                ' AuthHeader must already hold the encoded Basic credentials, because only the
                ' "Basic " prefix is added here. An empty value sends no Authorization header, and
                ' a failure adding it is passed on to the caller.
                If Not String.IsNullOrEmpty(Me.m_szAuthHeader) Then
                    Try
                        DirectCast(objRequest, HttpWebRequest).Headers.Add("Authorization", "Basic " & Me.m_szAuthHeader)
                    Catch ex As Exception
                        Throw
                    End Try
                End If

                ' A ServicePoint is shared by requests to the same endpoint. The limit set here
                ' therefore also applies to other requests made to that host.
                Me.m_objSerivePoint = DirectCast(objRequest, HttpWebRequest).ServicePoint
                ' A limit of 0 or less leaves the ServicePoint's existing limit untouched. The
                ' assignment runs only when the value actually differs.
                If Me.ConnectionLimit > 0 AndAlso Me.m_objSerivePoint IsNot Nothing Then
                    If Me.m_objSerivePoint.ConnectionLimit <> Me.ConnectionLimit Then
                        Me.m_objSerivePoint.ConnectionLimit = Me.ConnectionLimit
                    End If

                    ' Sleep(0) only gives up the rest of the current time slice when every allowed
                    ' connection is in use. It does not wait for a connection to free up.
                    If Me.m_objSerivePoint.CurrentConnections = Me.ConnectionLimit Then
                        Threading.Thread.Sleep(0)
                    End If
                End If
            End If
            Return objRequest
        End Function

        ''' <summary>
        ''' Passes straight through, so exceptions from the HTTP exchange reach the caller
        ''' unchanged.
        ''' </summary>
        Protected Overrides Function GetWebResponse(ByVal request As System.Net.WebRequest) As System.Net.WebResponse
            Return MyBase.GetWebResponse(request)
        End Function

        ''' <summary>
        ''' Setting MaxIdleTime to 100 milliseconds makes pooled connections close soon after they
        ''' go idle. It applies only if the last request's ServicePoint currently has connections
        ''' open.
        ''' </summary>
        Public Sub KillConnections()
            If Me.m_objSerivePoint IsNot Nothing AndAlso Me.m_objSerivePoint.CurrentConnections > 0 Then
                Me.m_objSerivePoint.MaxIdleTime = 100
            End If
        End Sub


        ''' <summary>
        ''' Adds nothing to the base disposal. The outer class's Dispose is what clears its
        ''' reference to this proxy.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Stored only here and read by GetWebRequest when each request is built, so a change
        ''' affects the next call, not one already in flight.
        ''' </summary>
        Public Overloads Property KeepAliveService() As Boolean
            Get
                Return Me.m_bKeepAlive
            End Get
            Set(ByVal bKeepAlive As Boolean)
                Me.m_bKeepAlive = bKeepAlive
            End Set
        End Property

        ''' <summary>
        ''' Read by GetWebRequest on every request, so a new value applies from the next call
        ''' onward.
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

        ''' <summary>
        ''' Stored as given, with no encoding or trimming. Any non-empty value is sent as the
        ''' credential part of a Basic Authorization header.
        ''' </summary>
        Public Property AuthHeader() As String
            Get
                Return Me.m_szAuthHeader
            End Get
            Set(ByVal value As String)
                Me.m_szAuthHeader = value
            End Set
        End Property

        ''' <summary>
        ''' Keep-alive defaults to on. The connection limit of 6 and the empty auth header come from
        ''' the field initializers.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.m_bKeepAlive = True
        End Sub

    End Class

    ''' <summary>
    ''' Each service method passes its arguments to the proxy unchanged and returns the proxy's
    ''' result. Every call runs through the overridden hooks, so GetRequestXml and GetResponseXml
    ''' afterwards describe that call.
    ''' </summary>
    Public Function CheckCompanyCode(ByVal szKey As String) As Global.SoapApis.Loyalty.ServiceCallResult
        Return Me.m_objService.CheckCompanyCode(szKey)
    End Function

    ''' <summary>
    ''' The customer search type and update mode enums come from the
    ''' SoapApis.PosLinkLoyaltyWebService namespace and are passed through without mapping.
    ''' </summary>
    Public Function PosLinkUpdateCustomerDetails(ByVal szKey As String, ByVal objCustomer As Global.SoapApis.Loyalty.CustomerSearchRec, ByVal eCustomerType As SoapApis.PosLinkLoyaltyWebService.eCustomerSearchType, ByVal lClerkID As Long, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer, ByVal bCheckEmailAddress As Boolean, ByVal eNumUpdateMode As SoapApis.PosLinkLoyaltyWebService.eUpdateMode) As Global.SoapApis.Loyalty.AddCustomerResult
        Return Me.m_objService.PosLinkUpdateCustomerDetails(szKey, objCustomer, eCustomerType, lClerkID, iBusDay, iBusMonth, iBusYear, bCheckEmailAddress, eNumUpdateMode)
    End Function

    Public Function GetBopzyAdjustmentCode(ByVal szKey As String, ByVal szCode As String, ByVal szDesc As String) As Global.SoapApis.PosLinkLoyaltyWebService.cGetBopzyAdjustmentCodeResult
        Return Me.m_objService.GetBopzyAdjustmentCode(szKey, szCode, szDesc)
    End Function

    ''' <summary>
    ''' bNoReply is ByRef, so whatever value the proxy call leaves in it is written back to the
    ''' caller's variable.
    ''' </summary>
    Public Function GivexProc(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal szSendData As String, ByRef bNoReply As Boolean, ByVal szUserID As String, ByVal szPassword As String, ByVal szURL1 As String, ByVal szURL2 As String, ByVal iPort1 As Integer, ByVal iPort2 As Integer, ByVal iTimeOut As Integer) As SoapApis.PosLinkLoyaltyWebService.cGivexProcResult
        Return Me.m_objService.GivexProc(szCompanyCode, szLocation, iTerminalNo, szSendData, bNoReply, szUserID, szPassword, szURL1, szURL2, iPort1, iPort2, iTimeOut)
    End Function

    Public Function GetAdjustmentCode(ByVal szKey As String, ByVal szDescription As String) As Global.SoapApis.PosLinkLoyaltyWebService.cGetBopzyAdjustmentCodeResult
        Return Me.m_objService.GetAdjustmentCode(szKey, szDescription)
    End Function

    Public Function GetCustomerTransactions(ByVal szKey As String, ByVal lCustomerNo As Long, ByVal szLocation As String) As Global.SoapApis.Loyalty.GetCustomerTransactionsResult
        Return Me.m_objService.GetCustomerTransactions(szKey, lCustomerNo, szLocation)
    End Function

    ''' <summary>
    ''' The date range is passed as separate day, month and year integers, and the line-type filter
    ''' is sent together with the flag bFilterByLineType.
    ''' </summary>
    Public Function GetCustomerTransactionItems(ByVal szKey As String, ByVal lCustomerNo As Long, ByVal szLocation As String, ByVal lOffsetFilter As Long, ByVal eLineTypeFilter As SoapApis.PosLinkLoyaltyWebService.eNumTransLineTypes, ByVal bFilterByLineType As Boolean, ByVal iDayFrom As Integer, ByVal iMonthFrom As Integer, ByVal iYearFrom As Integer, ByVal iDayTo As Integer, ByVal iMonthTo As Integer, ByVal iYearTo As Integer) As Global.SoapApis.Loyalty.GetCustomerTransactionItemsResult
        Return Me.m_objService.GetCustomerTransactionItems(szKey, lCustomerNo, szLocation, lOffsetFilter, eLineTypeFilter, bFilterByLineType, iDayFrom, iMonthFrom, iYearFrom, iDayTo, iMonthTo, iYearTo)
    End Function

    Public Function GetCustomerTransactionsDetail(ByVal szKey As String, ByVal lHeadID As Long) As Global.SoapApis.Loyalty.GetCustomerTransactionsDetailResult
        Return Me.m_objService.GetCustomerTransactionsDetail(szKey, lHeadID)
    End Function

    Public Function GetMandatoryFields(ByVal szKey As String, ByVal eType As SoapApis.PosLinkLoyaltyWebService.eNumMandatoryType) As Global.SoapApis.Loyalty.GetMandatoryFieldsResult
        Return Me.m_objService.GetMandatoryFields(szKey, eType)
    End Function

    Public Function GetGivexPromoCodes(ByVal szKey As String, ByVal szCardNo As String) As Global.SoapApis.Loyalty.GetGivexPromoCodesResult
        Return Me.m_objService.GetGivexPromoCodes(szKey, szCardNo)
    End Function

    Public Function PosLinkGetCardDetailsSimple(ByVal szKey As String, ByVal sCardNo As String) As Global.SoapApis.Loyalty.CardRec
        Return Me.m_objService.PosLinkGetCardDetailsSimple(szKey, sCardNo)
    End Function

    ''' <summary>
    ''' arrFields is passed as the same array reference. Nothing here checks for Nothing or an empty
    ''' array; the proxy handles that.
    ''' </summary>
    Public Function EmployeeSearch(ByVal szKey As String, ByVal arrFields() As Global.SoapApis.Loyalty.EmployeeSearchField, ByVal lClerkID As Long, ByVal iMaxRecords As Integer) As Global.SoapApis.Loyalty.EmployeeSearchResult
        Return Me.m_objService.EmployeeSearch(szKey, arrFields, lClerkID, iMaxRecords)
    End Function

    Public Function AddEmployeeTransaction(ByVal szKey As String, ByVal szTransGUID As String, ByVal szEmployeeID As String, ByVal szLocation As String, ByVal iTillNo As Integer, ByVal lClerkID As Long, ByVal iSchemeNo As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal iSec As Integer, ByVal eTransType As SoapApis.PosLinkLoyaltyWebService.eNumTransType, ByVal dTransValue As Double, ByVal eValueType As SoapApis.PosLinkLoyaltyWebService.eNumValueType, ByVal iQty As Integer, ByVal szRuleGUID As String) As Global.SoapApis.Loyalty.AddEmployeeTransactionResult
        Return Me.m_objService.AddEmployeeTransaction(szKey, szTransGUID, szEmployeeID, szLocation, iTillNo, lClerkID, iSchemeNo, iDay, iMonth, iYear, iHour, iMin, iSec, eTransType, dTransValue, eValueType, iQty, szRuleGUID)
    End Function

    Public Function GetCodes(ByVal szKey As String, ByVal szCodeGroup As String) As Global.SoapApis.Loyalty.GetCodesResult
        Return Me.m_objService.GetCodes(szKey, szCodeGroup)
    End Function

    ''' <summary>
    ''' Returns the proxy's RedeemStruct, the same result type that PosLinkUsePoints,
    ''' PosLinkGainPointsV2 and the card top-up methods return.
    ''' </summary>
    Public Function PosLinkUsePointsReward(ByVal szKey As String, ByVal szCardNo As String, ByVal lCustomerNo As Long, ByVal lPointsUse As Long, ByVal lRewardNo As Long, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer, ByVal bWasOffLine As Boolean, ByVal bFromFile As Boolean, ByVal lReverseID As Long) As Global.SoapApis.Loyalty.RedeemStruct
        Return Me.m_objService.PosLinkUsePointsReward(szKey, szCardNo, lCustomerNo, lPointsUse, lRewardNo, iBusDay, iBusMonth, iBusYear, bWasOffLine, bFromFile, lReverseID)
    End Function

    Public Function UseStamp(ByVal szKey As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal lDatabaseID As Long, ByVal lStampsUsed As Long) As Global.SoapApis.Loyalty.UseStampResult
        Return Me.m_objService.UseStamp(szKey, iDay, iMonth, iYear, lDatabaseID, lStampsUsed)
    End Function

    Public Function CustomerSearch(ByVal szKey As String, ByVal arrSearchCriteria() As Global.SoapApis.Loyalty.SearchOptions, ByVal eSearchType As SoapApis.PosLinkLoyaltyWebService.eCustomerSearchType, ByVal lFromCustomerNo As Long, ByVal iMaxRecs As Integer, ByVal bFilterByLocation As Boolean, ByVal bExactMatch As Boolean) As Global.SoapApis.Loyalty.CustomerSearchResult
        Return Me.m_objService.CustomerSearch(szKey, arrSearchCriteria, eSearchType, lFromCustomerNo, iMaxRecs, bFilterByLocation, bExactMatch)
    End Function

    Public Function ReverseRenewLoyaltyCard(ByVal szKey As String, ByVal lClerkID As Long, ByVal dPLUValue As Double, ByVal szCardNo As String, ByVal iDateIssued_Day As Integer, ByVal iDateIssued_Month As Integer, ByVal iDateIssued_Year As Integer, ByVal bEnabled As Boolean, ByVal iDateExpired_Day As Integer, ByVal iDateExpired_Month As Integer, ByVal iDateExpired_Year As Integer, ByVal lSchemeNo As Long) As Global.SoapApis.Loyalty.ReverseRenewLoyaltyCardResult
        Return Me.m_objService.ReverseRenewLoyaltyCard(szKey, lClerkID, dPLUValue, szCardNo, iDateIssued_Day, iDateIssued_Month, iDateIssued_Year, bEnabled, iDateExpired_Day, iDateExpired_Month, iDateExpired_Year, lSchemeNo)
    End Function

    Public Function RenewLoyaltyCard(ByVal szKey As String, ByVal lClerkID As Long, ByVal dPLUValue As Double, ByVal szCardNo As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal bCheckOnly As Boolean, ByVal bAllowNonExpiredCard As Boolean, ByVal bAddRemainingDays As Boolean) As Global.SoapApis.Loyalty.RenewLoyaltyCardResult
        Return Me.m_objService.RenewLoyaltyCard(szKey, lClerkID, dPLUValue, szCardNo, iDay, iMonth, iYear, bCheckOnly, bAllowNonExpiredCard, bAddRemainingDays)
    End Function

    ''' <summary>
    ''' The byte buffer and its declared length lDataLength are passed separately and unchanged.
    ''' Nothing here checks that the length matches the array.
    ''' </summary>
    Public Function PosLinkAddTransactionDetailsV2(ByVal szKey As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal sFileName As String, <Xml.Serialization.XmlElement(DataType:="base64Binary")> ByVal arrBuff() As Byte, ByVal lDataLength As Long, ByVal bDeleteFirst As Boolean, ByVal lSessionNo As Long, ByVal iCompresseType As Integer) As Global.SoapApis.Loyalty.ServiceCallResult
        Return Me.m_objService.PosLinkAddTransactionDetailsV2(szKey, iDay, iMonth, iYear, sFileName, arrBuff, lDataLength, bDeleteFirst, lSessionNo, iCompresseType)
    End Function

    Public Function PosLinkAddWorldPointsDetails(ByVal szKey As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal sFileName As String, <Xml.Serialization.XmlElement(DataType:="base64Binary")> ByVal arrBuff() As Byte, ByVal lDataLength As Long, ByVal iCompresseType As Integer) As Global.SoapApis.Loyalty.ServiceCallResult
        Return Me.m_objService.PosLinkAddWorldPointsDetails(szKey, iDay, iMonth, iYear, sFileName, arrBuff, lDataLength, iCompresseType)
    End Function

    ''' <summary>
    ''' bAllowAddCardIfNotFound is passed through as given, and PosLinkGetCardDetailsByEmail takes
    ''' the same flag.
    ''' </summary>
    Public Function PosLinkGetCardDetails(ByVal szKey As String, ByVal sCardNo As String, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer, ByVal bAllowAddCardIfNotFound As Boolean, ByVal lClerkID As Long) As Global.SoapApis.Loyalty.CardRec
        Return Me.m_objService.PosLinkGetCardDetails(szKey, sCardNo, iBusDay, iBusMonth, iBusYear, bAllowAddCardIfNotFound, lClerkID)
    End Function

    Public Function PosLinkGetCustomerCards(ByVal szKey As String, ByVal lCustomer As Long, ByVal bActiveOnly As Boolean, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer, ByVal eSchemeType As SoapApis.PosLinkLoyaltyWebService.eNumSchemeType) As SoapApis.PosLinkLoyaltyWebService.cPosLinkGetCustomerCardsResult
        Return Me.m_objService.PosLinkGetCustomerCards(szKey, lCustomer, bActiveOnly, iBusDay, iBusMonth, iBusYear, eSchemeType)
    End Function

    Public Function PosLinkGetCardDetailsByEmail(ByVal szKey As String, ByVal sEmailAddress As String, ByVal szFirstName As String, ByVal szLastName As String, ByVal szPhone As String, ByVal iDOBDay As Integer, ByVal iDOBMonth As Integer, ByVal iDOBYear As Integer, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer, ByVal bAllowAddCardIfNotFound As Boolean, ByVal lClerkID As Long) As Global.SoapApis.Loyalty.CardRec
        Return Me.m_objService.PosLinkGetCardDetailsByEmail(szKey, sEmailAddress, szFirstName, szLastName, szPhone, iDOBDay, iDOBMonth, iDOBYear, iBusDay, iBusMonth, iBusYear, bAllowAddCardIfNotFound, lClerkID)
    End Function

    ''' <summary>
    ''' The card-based top-ups return a RedeemStruct, while TopUpCash, which takes a customer
    ''' number, returns a ServiceCallResult.
    ''' </summary>
    Public Function TopUpPointsByCard(ByVal szKey As String, ByVal szCardNo As String, ByVal iPointsToAdd As Integer) As Global.SoapApis.Loyalty.RedeemStruct
        Return Me.m_objService.TopUpPointsByCard(szKey, szCardNo, iPointsToAdd)
    End Function

    Public Function TopUpCashByCard(ByVal szKey As String, ByVal szCardNo As String, ByVal dCashVal As Double) As Global.SoapApis.Loyalty.RedeemStruct
        Return Me.m_objService.TopUpCashByCard(szKey, szCardNo, dCashVal)
    End Function

    Public Function TopUpCash(ByVal szKey As String, ByVal lCustomer As Long, ByVal dCashVal As Double) As Global.SoapApis.Loyalty.ServiceCallResult
        Return Me.m_objService.TopUpCash(szKey, lCustomer, dCashVal)
    End Function

    Public Function AddNewCard(ByVal szKey As String, ByVal lClerkID As Long, ByVal lCustomer As Long, ByVal szCardNo As String, ByVal dPLUValue As Double, ByVal lUsedSchemeNo As Long, ByVal szSignUpCode As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer) As Global.SoapApis.Loyalty.CardRec
        Return Me.m_objService.AddNewCard(szKey, lClerkID, lCustomer, szCardNo, dPLUValue, lUsedSchemeNo, szSignUpCode, iDay, iMonth, iYear)
    End Function

    Public Function GetSearchFields(ByVal szKey As String, ByVal eSearchType As SoapApis.PosLinkLoyaltyWebService.eCustomerSearchType) As Global.SoapApis.Loyalty.SearchOptions()
        Return Me.m_objService.GetSearchFields(szKey, eSearchType)
    End Function

    ''' <summary>
    ''' This is the only forwarded call here that takes no szKey argument.
    ''' </summary>
    Public Function GetAddressFromPostCode(ByVal szPostCode As String, ByVal bLngLatOnly As Boolean) As Global.SoapApis.Loyalty.AddressResult
        Return Me.m_objService.GetAddressFromPostCode(szPostCode, bLngLatOnly)
    End Function

    Public Function ServiceTest(ByVal szKey As String) As Global.SoapApis.Loyalty.ServiceTestResult
        Return Me.m_objService.ServiceTest(szKey)
    End Function

    Public Function AddStamps(ByVal szKey As String, ByVal szType As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal szCardNo As String, ByVal lCustomerNo As Long, ByVal lStampOffset As Long, ByVal lStampCount As Long, ByVal lTransNo As Long) As Global.SoapApis.Loyalty.AddStampsResult
        Return Me.m_objService.AddStamps(szKey, szType, iDay, iMonth, iYear, szCardNo, lCustomerNo, lStampOffset, lStampCount, lTransNo)
    End Function

    ''' <summary>
    ''' The bonus items array is passed as the same reference, together with the scheme, customer
    ''' and line key values.
    ''' </summary>
    Public Function PosLinkGainPointsV2(ByVal szKey As String, ByVal szCardNo As String, ByVal dCashTotalSpent As Double, ByVal lBonusPoints As Long, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer, ByVal lSchemeNo As Long, ByVal bOffLineLoyaltyScheme As Boolean, ByVal lCustomerNo As Long, ByVal bFromFile As Boolean, ByVal lLineKey As Long, ByVal arrBonusItems() As Global.SoapApis.Loyalty.LoyaltyBonusRewardRec) As Global.SoapApis.Loyalty.RedeemStruct
        Return Me.m_objService.PosLinkGainPointsV2(szKey, szCardNo, dCashTotalSpent, lBonusPoints, iBusDay, iBusMonth, iBusYear, lSchemeNo, bOffLineLoyaltyScheme, lCustomerNo, bFromFile, lLineKey, arrBonusItems)
    End Function

    ''' <summary>
    ''' This call uses m_objService without the Me qualifier. It refers to the same field as the
    ''' others.
    ''' </summary>
    Public Function PosLinkUsePoints(ByVal szKey As String, ByVal szCardNo As String, ByVal lCustomerNo As Long, ByVal lSchemeNo As Long, ByVal dCashTotalRedeemed As Double, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer, ByVal bWasOffLine As Boolean, ByVal bFromFile As Boolean, ByVal lLineKey As Long, ByVal iHour As Integer, ByVal iMin As Integer, ByVal bIgnoreDailyCreditValue As Boolean) As Global.SoapApis.Loyalty.RedeemStruct
        Return m_objService.PosLinkUsePoints(szKey, szCardNo, lCustomerNo, lSchemeNo, dCashTotalRedeemed, iBusDay, iBusMonth, iBusYear, bWasOffLine, bFromFile, lLineKey, iHour, iMin, bIgnoreDailyCreditValue)
    End Function

    ''' <summary>
    ''' Like every forwarded call, any exception from the proxy reaches the caller unhandled,
    ''' including the ones rethrown from GetReaderForMessage and GetWebRequest.
    ''' </summary>
    Public Function GetEmployeeDetails(ByVal szKey As String, ByVal szEmployeeID As String, ByVal lClerkID As Long, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer) As Global.SoapApis.Loyalty.GetEmployeeDetailsResult
        Return Me.m_objService.GetEmployeeDetails(szKey, szEmployeeID, lClerkID, iDay, iMonth, iYear)
    End Function

End Class
