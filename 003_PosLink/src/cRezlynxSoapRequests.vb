' Wraps a Rezlynx SOAP client so the rest of the program can call it with its own copies of the
' service's data types. Each public call passes its arguments to the inner cRezlynxService and
' turns the service's response object into a local cResponse. Output objects are copied into the
' matching local classes by a JSON round trip in CopyClass, and some input objects are copied the
' other way. The inner service class applies HTTP settings (keep-alive, chunking, Basic
' authorization, connection limit) to each web request, records the latest request and response
' XML, and removes the s:Header element from each response before the proxy parses it. One service
' instance is created in New and lives until Dispose; the wrapper properties pass through to it
' and fall back to defaults once it is gone.
Imports System.Xml

Public Class cRezlynxSoapRequests

    ''' <summary>
    ''' These enums reach the service by number, through CType in the posting and retrieval calls
    ''' and as JSON integers inside CopyClass. Each member's number is its position in the list.
    ''' Inserting or reordering a member shifts every later number and changes what is sent or read
    ''' back without any error.
    ''' </summary>
    Public Enum FolioType
        Guest           ' 0
        PMSLedger       ' 1
        CIMLedger       ' 2
    End Enum

    Public Enum ParentRefType
        Guest           ' 0
        Company         ' 1
        Reservation     ' 2
    End Enum

    Public Enum BookingSearchShiftAllowances
        All             ' 0
        CurrentDay      ' 1
    End Enum

    Public Enum BookingSearchPostingAllowedMode
        All             ' 0
        None            ' 1
        CallsOnly       ' 2
    End Enum

    Public Enum BookingSearchBookingType
        Bedroom         ' 0
        [Function]      ' 1
        Nra             ' 2
        Master          ' 3
        FutureBooking   ' 4
    End Enum

    Public Enum BookingSearchBookingStatus
        PreArrival      ' 0
        Resident        ' 1
        Cancelled       ' 2
        CheckedOut      ' 3
        NoShow          ' 4
        ' The names the booking searches use: a confirmed booking is still to arrive, a checked-in
        ' one is resident.
        Confirmed = PreArrival
        CHECKED_IN = Resident
    End Enum

    Public Enum BookingSearchSystemSource
        Unknown             ' 0
        Rezlynx             ' 1
        PublicPortal        ' 2
        AgentPortal         ' 3
        CorporatePortal     ' 4
        Roomlynx            ' 5
        CRS                 ' 6
        BWCRS               ' 7
        WebService          ' 8
        CentralInvoicing    ' 9
        SalesAndCatering    ' 10
    End Enum

    Public Enum ProfileTypeOfPerson
        Adult           ' 0
        Child           ' 1
        Infant          ' 2
    End Enum

    Public Enum ProfileGenderType
        Male            ' 0
        Female          ' 1
    End Enum


    ''' <summary>
    ''' Holds only the code and description copied from the service's response. Every wrapper method
    ''' returns Nothing instead of a cResponse when the service call returns no response object, so
    ''' callers must check for Nothing before reading these fields.
    ''' </summary>
    Public Class cResponse
        Public ExceptionCode As Integer
        Public ExceptionDescription As String
    End Class

    ''' <summary>
    ''' pmsped_PostZRead copies this type into the service's own payment type field by field, not
    ''' through CopyClass. A field added here is sent only if it is also added to that copy loop.
    ''' </summary>
    Public Class ZReadPayment
        Public PayTypeCode As String
        Public Amount As Decimal
        Public Description As String
        Public UserTag1 As String
        Public UserTag2 As String
    End Class
    Public Class ZReadPayments
        Public Payments() As ZReadPayment
    End Class
    Public Class ZReadSales
        Public Sales() As ZReadSale
    End Class
    ''' <summary>
    ''' As with ZReadPayment, pmsped_PostZRead copies each field into the service type by hand. A
    ''' new field needs a matching line in the sales loop there.
    ''' </summary>
    Public Class ZReadSale
        Public AnalysisCode As String
        Public Amount As Decimal
        Public Description As String
        Public UserTag1 As String
        Public UserTag2 As String
    End Class

#Region "Rezlynx Object Clases"
    ''' <summary>
    ''' Filled by CopyClass from the service's folio item, which matches members by name. A field
    ''' renamed here no longer matches, and it stays at its default after the copy without any
    ''' error.
    ''' </summary>
    Public Class cpmsbkg_RoomFolioItemsAndBalance_Item
        Public iTransID As Integer
        Public strSourceSiteID As String
        Public dtTimestamp As DateTime
        Public dtForDate As DateTime
        Public iForStayResourceBlock As Integer
        Public strSystemArea As String
        Public strOperatorCode As String
        Public strAnalCode As String
        Public strBookRef As String
        Public strProfileRef As String
        Public iRoomPickID As Integer
        Public iFolioID As Integer
        Public iSourceTransID As Long
        Public iFolioSplitID As Integer
        Public strRoomID As String
        Public strCompanyRef As String
        Public strInvoiceID As String
        Public strDescription As String
        Public strPaymentCode As String
        Public iCurrencyConvID As Integer
        Public strTaxRule As String
        Public cNettPerUnit As Decimal
        Public cGrossPerUnit As Decimal
        Public dQuantity As Double
        Public cNettTotal As Decimal
        Public cTaxTotal As Decimal
        Public cGrossTotal As Decimal
        Public strPackageCode As String
        Public iPackageTag As Integer
        Public iParam1 As Integer
        Public strParam2 As String
        Public iEntryType As Integer
        Public iItemType As Integer
        Public iStatus As Integer
    End Class
    ''' <summary>
    ''' folioType and parentRefType arrive as JSON numbers during the copy. They land on whichever
    ''' local enum member has that number, so FolioType and ParentRefType must keep their order.
    ''' </summary>
    Public Class BillingAddressReference
        Public folioType As FolioType                            'In Values
        Public folioId As Integer                            'In Values
        Public folioSplitId As Integer                            'In Values
        Public billingAddressId As Integer                            'In Values
        Public parentRef As String                            'In Values
        Public parentRefType As ParentRefType                            'In Values
    End Class
    ''' <summary>
    ''' One object carries the folio lines, the balance and the billing address references. All of
    ''' it is copied in a single CopyClass call, nested arrays included.
    ''' </summary>
    Public Class cpmsbkg_RoomFolioItemsAndBalance
        Public Items() As cpmsbkg_RoomFolioItemsAndBalance_Item
        Public Balance As Decimal
        Public BillingAddressReferences As BillingAddressReference()
    End Class

#End Region

#Region "cpmsbkg_RoomFolioInfoV2"

    ''' <summary>
    ''' pmsbkg_GetRoomFolioInfoV2 fills this through CopyClass, so the nested RoomFolioItems and
    ''' RoomShiftAllowanceItems arrays are rebuilt from JSON as well. Their members are matched by
    ''' name in the same way as the top-level fields.
    ''' </summary>
    Public Class cpmsbkg_RoomFolioInfoV2Item
        Public InterfaceID As Integer
        Public CurrentRoomID As String
        Public BookRefRoomRef As String
        Public RoomBookRef As String
        Public RoomPickID As Integer
        Public RoomTypeCode As String
        Public PackageCode As String
        Public Arrival As Date
        Public Departure As Date
        Public RoomFolioItems() As cpmsbkg_RoomFolioInfoV2FolioItem
        Public RoomShiftAllowanceItems() As cpmsbkg_RoomFolioInfoV2ShiftAllowItem
        Public AlarmCall As Date
        Public MovieAccess As String
    End Class

    Public Class cpmsbkg_RoomFolioInfoV2ShiftAllowItem
        Public Remain As Decimal
        Public Initial As Double
        Public InUse As Integer
        Public Number As Integer
    End Class

    Public Class cpmsbkg_RoomFolioInfoV2FolioItem
        Public surname As String
        Public forename As String
        Public salutation As String
        Public typeOfPerson As Integer
        Public postsAllowed As Integer
        Public number As Integer
        Public profileRef As String
    End Class

#End Region

#Region "pmsbkg_BookingSearch"

    ''' <summary>
    ''' pmsbkg_BookingSearch copies this object into the service's filter type by name before the
    ''' request. Nullable filters left as Nothing go through the copy as JSON null.
    ''' includeMasterBookings is the only non-nullable value field, so it always carries a value,
    ''' False when unset.
    ''' </summary>
    Public Class ReservationBookingSearchFilters
        Public bookRef As String         'In Values
        Public roomPickID As Integer?           'In Values
        Public forename As String         'In Values
        Public surname As String         'In Values
        Public forenameOrSurname As String         'In Values
        Public profileRef As String         'In Values
        Public loyaltyID As String         'In Values
        ''' <summary>
        ''' Each status is written as its number. Because Confirmed and CHECKED_IN share numbers
        ''' with PreArrival and Resident, either name sends the same value.
        ''' </summary>
        Public bookingStatus() As BookingSearchBookingStatus                            'In Values
        Public groupAllotmentRef As String         'In Values
        Public multiRoomReference As String         'In Values
        Public roomID As String         'In Values
        Public arrivalDate As DateTime?         'In Values
        Public departureDate As DateTime?         'In Values
        Public creationDate As DateTime?         'In Values
        Public bookingType As BookingSearchBookingType?                            'In Values
        Public shiftAllowances As BookingSearchShiftAllowances?                            'In Values
        Public limit As Integer?           'In Values
        Public cRSRef As String         'In Values
        Public returnAllGuestsInNameSearches As Boolean?           'In Values
        Public lastEditFrom As DateTime?         'In Values
        Public lastEditTo As DateTime?         'In Values
        Public createdFrom As DateTime?         'In Values
        Public createdTo As DateTime?         'In Values
        Public systemSource As BookingSearchSystemSource?                            'In Values
        Public distributionChannelID As Integer?           'In Values
        Public preCheckIn As Boolean?            'In Values
        Public rezlynxCRS As String         'In Values
        Public includeMasterBookings As Boolean          'In Values
    End Class

    ''' <summary>
    ''' The whole result, every reservation with its contact, guests, companies and shift
    ''' allowances, is rebuilt in one CopyClass call.
    ''' </summary>
    Public Class ReservationBookingSearchResults
        Public Reservations() As ReservationBookingSearchItem
    End Class

    ''' <summary>
    ''' Each of these fields is filled by name from the service's search item during the copy.
    ''' BookingType, BookingStatus, PostsAllowed and SystemSource take the numbers the service
    ''' returns, mapped onto the local enum members.
    ''' </summary>
    Public Class ReservationBookingSearchItem
        Public RoomId As String
        Public BookRef As String
        Public RoomPickId As Integer?
        Public BookingType As BookingSearchBookingType
        Public BookingStatus As BookingSearchBookingStatus
        Public RoomTypeCode As String
        Public PackageCode As String
        Public Arrival As DateTime?
        Public Departure As DateTime?
        Public Creation As DateTime?
        Public GroupAllotmentRef As String
        Public MultiRoomReference As String
        Public Contact As ReservationBookingSearchProfile
        ''' <summary>
        ''' Declared with the guest type, so each guest is rebuilt with FolioID as well as the base
        ''' profile fields.
        ''' </summary>
        Public Guests() As ReservationBookingSearchGuestProfile
        Public Company As ReservationBookingSearchCompany
        Public Agent As ReservationBookingSearchCompany
        Public Source As ReservationBookingSearchCompany
        Public Ledger As ReservationBookingSearchCompany
        Public PostsAllowed As BookingSearchPostingAllowedMode

        Public ShiftAllowances() As ShiftAllowance
        Public AlarmCall As String
        Public movieAccess As String
        Public FunctionBookingDescription As String
        Public BookRefRoomPickID As String
        Public AllowRoomMoves As Boolean
        Public EventName As String
        Public MarketSegment As String
        Public TotalCostNett As Decimal
        Public TotalCostGross As Decimal
        Public LastEdited As Date

        Public GDSRef As String                                           'Out Values
        Public CRSRef1 As String                                           'Out Values      OLD: CRS_ResNo
        Public CRSRes2 As String                                           'Out Values      OLD: CRS_ResNo_Part2
        Public CRSRef2 As String
        Public SystemSource As BookingSearchSystemSource                  'Out Values      OLD: SystemSource
        Public DistributionChannelId As Integer                           'Out Values
        Public PreCheckIn As Boolean                                      'Out Values
        Public RezlynxCRS As String                                       'Out Values
    End Class

    Public Class ReservationBookingSearchProfile
        Public Name As String
        Public Salutation As String
        Public Forename As String
        Public Surname As String
        Public TypeOfPerson As ProfileTypeOfPerson?
        Public Gender As ProfileGenderType?
        Public ProfileRef As String
        Public LoyaltyID As String
    End Class

    ''' <summary>
    ''' Adds FolioID to the base profile. The JSON copy writes and reads the inherited fields
    ''' together with this one.
    ''' </summary>
    Public Class ReservationBookingSearchGuestProfile
        Inherits ReservationBookingSearchProfile
        Public FolioID As Integer?
    End Class

    Public Class ReservationBookingSearchCompany
        Public Reference As String
        Public Name As String
    End Class

    Public Class ShiftAllowance
        Public ShiftNumber As Integer
        Public ForDate As Date
        Public Initial As Decimal
        Public Remaining As Decimal
    End Class


#End Region

    ''' <summary>
    ''' pmsbkg_GetRoomFolioInfoV2 converts this with CType, so only the numbers 0, 1 and 2 matter to
    ''' the service. The RoomNumber alias also sends 0.
    ''' </summary>
    Public Enum epmsbkg_RoomFolioInfoReq_RetrievalMethod
        RetrievalMethod_RoomID
        RetrievalMethod_Booking_RoomRef
        RetrievalMethod_TelExtNo
        ''' <summary>By the room's number: the room ID.</summary>
        RoomNumber = RetrievalMethod_RoomID
    End Enum

    ''' <summary>
    ''' pmschg_RoomFreePosting and pmschg_PostToRoom convert this with CType by number, from 0 for
    ''' PostingMethod_RoomID to 4 for EMPOSTM_WITH_AUTHORISATION. Changing the order changes the
    ''' method the service receives.
    ''' </summary>
    Public Enum epmsbkg_RoomFreePostingMethod
        PostingMethod_RoomID
        PostingMethod_Booking_RoomRef
        PostingMethod_TelExtNo
        rfpmCurrentVariableDate
        EMPOSTM_WITH_AUTHORISATION
    End Enum

#Region "pmscfg_AnalList"
    ''' <summary>
    ''' Usage is filled from the service's number during the AnalList copy, so the members must keep
    ''' their positions.
    ''' </summary>
    Public Enum enm_AnalCodeRestrictions
        acr_NoRestrictions
        acr_InternalPostingsOnly
        acr_ExternalPostingsOnly
        eForSalesOnly
    End Enum

    Public Class cpmscfg_AnalList_AnalItem
        Public AnalCode As String
        Public Description As String
        Public GroupCode As String
        Public TaxRule As String
        Public Usage As enm_AnalCodeRestrictions  'IN Values
    End Class

    Public Class cpmscfg_AnalList
        Public AnalCodes() As cpmscfg_AnalList_AnalItem
    End Class
#End Region

#Region "PayTypeList"
    Public Class cpmscfg_PayTypeList_PayTypeItem
        Public PayCode As String
        Public Description As String
        Public LedgerCode As String
        Public CreditCardType As String
    End Class

    Public Class cpmscfg_PayTypeList
        Public PayCodes() As cpmscfg_PayTypeList_PayTypeItem
    End Class
#End Region

#Region "pmschg_PostToRoom classes"
    ''' <summary>
    ''' pmschg_PostToRoom copies this header into the service's header type with CopyClass before
    ''' the request.
    ''' </summary>
    Public Class FinancialTransactionHeader
        Public AnalysisCode As String           'In Values
        Public Description As String           'In Values
        Public Quantity As Integer           'In Values
        Public ExternalInvoiceNo As String           'Out Values
    End Class

    Public Class FinancialTransaction
        Public AnalysisCode As String
        Public Description As String
        Public Quantity As Integer
        Public GrossTotal As Decimal
        Public ShiftNo As Integer
    End Class
#End Region

    ''' <summary>
    ''' Subclass of the generated SOAP proxy that hooks three points of each call. GetWebRequest
    ''' applies the HTTP settings, GetWriterForMessage records the outgoing XML, and
    ''' GetReaderForMessage records the incoming XML and strips its header before the base proxy
    ''' reads the body.
    ''' </summary>
    Public Class cRezlynxService
        Inherits Rezlynx.RezLynxWebServiceRouter

        Private m_bKeepAlive As Boolean
        ''' <summary>
        ''' Used only when greater than zero; zero or a negative value leaves the service point's
        ''' own limit in place.
        ''' </summary>
        Private m_iConnectionLimit As Integer = 6
        Private m_bSendChunked As Boolean
        Private m_szAuthHeader As String = String.Empty
        ''' <summary>
        ''' Set from each HTTP request in GetWebRequest, so it refers to the service point of the
        ''' latest request. It is Nothing until the first request, and KillConnections then does
        ''' nothing.
        ''' </summary>
        Private m_objSerivePoint As System.Net.ServicePoint
        ''' <summary>
        ''' Replaced for every outgoing message, so GetRequestXml shows only the most recent
        ''' request.
        ''' </summary>
        Private m_objXmlWriter As XmlWriterSpy
        ''' <summary>
        ''' Holds the indented text of the latest response, header included, as read before
        ''' stripping.
        ''' </summary>
        Private m_sResponse As String = String.Empty

        ''' <summary>
        ''' Headers stay queued across calls and are added to every later message until ClearHeaders
        ''' runs.
        ''' </summary>
        Private m_arrHeaders As ArrayList = New ArrayList

        Public Sub ClearHeaders()
            m_arrHeaders.Clear()
        End Sub
        Public Sub AddHeader(ByVal szHeader As String)
            m_arrHeaders.Add(szHeader)
        End Sub

        ''' <summary>
        ''' Wraps the base writer in XmlWriterSpy and gives it each queued header, so the spy is the
        ''' writer the proxy serialises the request through. GetRequestXml later reads its text.
        ''' </summary>
        Protected Overrides Function GetWriterForMessage(ByVal message As System.Web.Services.Protocols.SoapClientMessage, ByVal bufferSize As Integer) As System.Xml.XmlWriter

            ' sample code for settting extra headers
            m_objXmlWriter = New XmlWriterSpy(MyBase.GetWriterForMessage(message, bufferSize))

            Dim strHeader As String
            ' Headers are handed over in the order AddHeader received them.
            For Each strHeader In m_arrHeaders
                m_objXmlWriter.AddHeader(strHeader)
            Next
            Return m_objXmlWriter
        End Function

        ''' <summary>
        ''' Reads the whole response into an XmlDocument, keeps an indented copy in m_sResponse,
        ''' then gives the base proxy a fresh reader over the document text with the s:Header
        ''' element cut out.
        ''' </summary>
        Protected Overrides Function GetReaderForMessage(ByVal message As System.Web.Services.Protocols.SoapClientMessage, ByVal bufferSize As Integer) As System.Xml.XmlReader

            ' Copy response stream 
            Dim objXmlReader As System.Xml.XmlReader

            objXmlReader = MyBase.GetReaderForMessage(message, bufferSize)
            Dim docX As New XmlDocument()
            ' A load failure is passed on to the caller with its original cause.
            Try
                ' Loading consumes the base reader completely, which is why a new reader over the
                ' saved text is returned instead of objXmlReader.
                docX.Load(objXmlReader)
            Catch EX As Exception
                Throw
            End Try
            Dim sw As New System.IO.StringWriter()
            Dim xw As New Xml.XmlTextWriter(sw)
            xw.Formatting = System.Xml.Formatting.Indented
            docX.WriteTo(xw)

            ' Saved before the header is removed, so GetResponseXml still shows the header that
            ' the proxy never sees.
            m_sResponse = sw.ToString()
            sw.Close()
            sw.Dispose()
            xw.Close()

            ' The header is removed from the serialised text, not from the document object.
            Dim szInnerXml As String = docX.InnerXml.ToString()
            If (szInnerXml IsNot Nothing AndAlso szInnerXml.Length > 0) Then
                Dim szTextFindEndHeader As String = "</s:Header>"
                Dim iPosStartHeader As Integer = szInnerXml.IndexOf("<s:Header>")
                Dim iPosEndHeader As Integer = szInnerXml.IndexOf(szTextFindEndHeader)
                ' Example: with "<s:Header>" at index 38 and "</s:Header>" at index 120, the
                ' length is 82. Adding the 11 characters of the end tag gives 93, so characters 38
                ' to 130 are removed, both tags included.
                Dim iHeaderLength As Integer = iPosEndHeader - iPosStartHeader
                ' Only the first start tag and the first end tag are used, and both must be found;
                ' otherwise the text is passed on unchanged. A header written with any prefix
                ' other than "s:" is not matched.
                If (iPosStartHeader > -1 AndAlso iPosEndHeader > -1) Then
                    iHeaderLength = iHeaderLength + szTextFindEndHeader.Length
                    szInnerXml = szInnerXml.Remove(iPosStartHeader, iHeaderLength)
                End If
            End If
            ' The base proxy parses this string, so the body it deserialises comes from the edited
            ' text.
            Return System.Xml.XmlReader.Create(New System.IO.StringReader(szInnerXml))
        End Function

        Public ReadOnly Property GetResponseXml() As String
            Get
                If (m_sResponse Is Nothing) Then
                    Return String.Empty
                End If

                Return m_sResponse
            End Get
        End Property

        Public ReadOnly Property GetRequestXml() As String
            Get
                If (m_objXmlWriter Is Nothing) Then
                    Return String.Empty
                End If
                ' Only &gt; and &lt; are turned back into characters; other entities stay escaped.
                ' The text is for reading and may not parse as XML.
                Return m_objXmlWriter.Xml.Replace("&gt;", ">").Replace("&lt;", "<")
            End Get
        End Property

        ''' <summary>
        ''' Applies the stored settings to every outgoing HTTP request, so property changes take
        ''' effect on the next call. Requests that are not HttpWebRequest are returned as the base
        ''' created them.
        ''' </summary>
        Protected Overrides Function GetWebRequest(ByVal uri As System.Uri) As System.Net.WebRequest
            Dim objRequest As System.Net.WebRequest = MyBase.GetWebRequest(uri)

            If (Not objRequest Is Nothing) AndAlso (TypeOf objRequest Is System.Net.HttpWebRequest) Then
                CType(objRequest, System.Net.HttpWebRequest).KeepAlive = m_bKeepAlive
                CType(objRequest, System.Net.HttpWebRequest).SendChunked = m_bSendChunked
                ' The value follows "Basic " unchanged, so AuthHeader must already hold the
                ' encoded credentials. An empty string or Nothing sends no Authorization header.
                If (Not String.IsNullOrEmpty(m_szAuthHeader)) Then
                    Try
                        CType(objRequest, System.Net.HttpWebRequest).Headers.Add("Authorization", "Basic " & m_szAuthHeader)
                    Catch ex As Exception
                        Throw
                    End Try
                End If

                ' ServicePoint objects are shared for each host within the process, so the limit
                ' set here also applies to other requests to the same host.
                m_objSerivePoint = CType(objRequest, System.Net.HttpWebRequest).ServicePoint
                If (ConnectionLimit > 0) Then
                    If (Not m_objSerivePoint Is Nothing) Then
                        If (m_objSerivePoint.ConnectionLimit <> ConnectionLimit) Then
                            m_objSerivePoint.ConnectionLimit = ConnectionLimit
                        End If
                        ' Sleep(0) gives up only the rest of the current time slice, once. The
                        ' request then goes ahead, and the service point queues it if every
                        ' connection is busy.
                        If (m_objSerivePoint.CurrentConnections = ConnectionLimit) Then
                            System.Threading.Thread.Sleep(0)
                        End If
                    End If
                End If
            End If
            Return objRequest
        End Function

        Protected Overrides Function GetWebResponse(ByVal request As System.Net.WebRequest) As System.Net.WebResponse
            Return MyBase.GetWebResponse(request)
        End Function

        ''' <summary>
        ''' MaxIdleTime is in milliseconds, so idle connections of the latest service point are
        ''' closed once they have been idle for 100 ms. Busy connections are not interrupted. The
        ''' new value stays on that shared service point for later requests to the host.
        ''' </summary>
        Public Sub KillConnections()
            If (Not m_objSerivePoint Is Nothing) Then
                If (m_objSerivePoint.CurrentConnections > 0) Then
                    m_objSerivePoint.MaxIdleTime = 100
                End If
            End If
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Read in GetWebRequest, so a change applies from the next request. The constructor sets
        ''' it to True.
        ''' </summary>
        Public Property KeepAliveService As Boolean
            Get
                Return m_bKeepAlive
            End Get
            Set(Value As Boolean)
                m_bKeepAlive = Value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to 6. GetWebRequest compares it with the service point's limit and writes it
        ''' only when they differ.
        ''' </summary>
        Public Property ConnectionLimit As Integer
            Get
                Return m_iConnectionLimit
            End Get
            Set(Value As Integer)
                m_iConnectionLimit = Value
            End Set
        End Property

        Public Property SendChunked As Boolean
            Get
                Return m_bSendChunked
            End Get
            Set(Value As Boolean)
                m_bSendChunked = Value
            End Set
        End Property

        ''' <summary>
        ''' Holds the text placed after "Basic " in the Authorization header of each request.
        ''' </summary>
        Public Property AuthHeader As String
            Get
                Return m_szAuthHeader
            End Get
            Set(Value As String)
                m_szAuthHeader = Value
            End Set
        End Property

        ''' <summary>
        ''' KeepAlive starts True, while SendChunked starts False and AuthHeader empty, so by
        ''' default no Authorization header is sent.
        ''' </summary>
        Public Sub New()

            MyBase.New()
            m_bKeepAlive = True
        End Sub

    End Class

    ''' <summary>
    ''' Created in New and set to Nothing only by Dispose. The properties below check it, but the
    ''' SOAP methods use it without a check, so they must not be called after Dispose.
    ''' </summary>
    Private m_objService As cRezlynxService = Nothing

    Public Sub New()
        m_objService = New cRezlynxService
    End Sub

    ''' <summary>
    ''' The endpoint the inner proxy posts to. Reading it after Dispose gives an empty string, and
    ''' setting it then has no effect.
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

    ''' <summary>
    ''' Any exception from aborting is discarded, so Abort can be called whether or not a request is
    ''' running.
    ''' </summary>
    Public Sub Abort()
        If Not m_objService Is Nothing Then
            Try
                m_objService.Abort()
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Has no effect before the first request has created a service point.
    ''' </summary>
    Public Sub KillConnections()
        If Not m_objService Is Nothing Then
            m_objService.KillConnections()
        End If
    End Sub

    ''' <summary>
    ''' A failing set is ignored, and the previous user agent stays in place.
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

    ''' <summary>
    ''' Stored on the inner service and added to the next request. Set errors are swallowed, and
    ''' after Dispose the getter returns an empty string.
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

    ''' <summary>
    ''' Returns 0 after Dispose. A value the proxy rejects is dropped silently, and the old timeout
    ''' stays.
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

    ''' <summary>
    ''' Not wrapped in Try, unlike the settings above, so a failure here reaches the caller. The
    ''' value is applied in GetWebRequest.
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

    ''' <summary>
    ''' Errors while setting the proxy are swallowed, leaving the previous proxy in use.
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

    ''' <summary>
    ''' Text of the most recent request only; it is empty before the first call and after Dispose.
    ''' </summary>
    Public ReadOnly Property GetRequestXml() As String
        Get
            If Not m_objService Is Nothing Then
                Return m_objService.GetRequestXml

            End If
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Shows the most recent response, including the s:Header element that GetReaderForMessage
    ''' removed before parsing.
    ''' </summary>
    Public ReadOnly Property GetResponseXml() As String
        Get
            If Not m_objService Is Nothing Then
                Return m_objService.GetResponseXml

            End If
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' After this, the properties return defaults and their setters do nothing. The SOAP methods
    ''' then fail on the Nothing service, and a second Dispose does nothing.
    ''' </summary>
    Public Sub Dispose()
        If Not m_objService Is Nothing Then
            m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Passes the values straight through. Exceptions from the SOAP call, network failures
    ''' included, are not caught and reach the caller.
    ''' </summary>
    Public Function pmsped_SalesZPostingV2(ByVal SessionID As String, ByVal AnalCode As String, ByVal Amount As Decimal, ByVal Description As String, ByVal UserTag1 As String, ByVal UserTag2 As String) As cResponse
        Dim RezlynxResponse As Rezlynx.cResponse

        Dim response As cResponse
        response = Nothing
        RezlynxResponse = m_objService.pmsped_SalesZPostingV2(SessionID, AnalCode, Amount, Description, UserTag1, UserTag2)
        If Not RezlynxResponse Is Nothing Then
            response = New cResponse
            response.ExceptionCode = RezlynxResponse.ExceptionCode
            response.ExceptionDescription = RezlynxResponse.ExceptionDescription

        End If
        Return response

    End Function

    ''' <summary>
    ''' Rebuilds both lists in the service's own types by hand, then posts them in one call. A
    ''' Nothing list is sent as Nothing, and a list whose array is Nothing is sent as an empty
    ''' wrapper.
    ''' </summary>
    Public Function pmsped_PostZRead(ByVal SessionID As String, ByVal PaymentsList As ZReadPayments, ByVal SalesList As ZReadSales) As cResponse
        Dim RezlynxResponse As Rezlynx.cResponse

        Dim response As cResponse
        response = Nothing

        Dim r_PaymentsList As Rezlynx.ZReadPayments = Nothing
        Dim r_SalesList As Rezlynx.ZReadSales = Nothing

        Dim i As Integer = 0
        If Not PaymentsList Is Nothing Then
            r_PaymentsList = New Rezlynx.ZReadPayments
            If Not PaymentsList.Payments Is Nothing Then
                ' Every element must be set, because its fields are read directly.
                For Each r_p As ZReadPayment In PaymentsList.Payments
                    ' The array grows by one slot per element; three payments resize it to one,
                    ' two and then three slots, indices 0 to 2.
                    ReDim Preserve r_PaymentsList.Payments(i)
                    r_PaymentsList.Payments(i) = New Rezlynx.ZReadPayment
                    r_PaymentsList.Payments(i).PayTypeCode = r_p.PayTypeCode
                    r_PaymentsList.Payments(i).Amount = r_p.Amount
                    r_PaymentsList.Payments(i).Description = r_p.Description
                    r_PaymentsList.Payments(i).UserTag1 = r_p.UserTag1
                    r_PaymentsList.Payments(i).UserTag2 = r_p.UserTag2
                    i = i + 1
                Next
            End If
        End If

        ' Resetting i makes the sales array start at index 0. Without it, two payments would make
        ' the first sale ReDim Sales(2), leaving slots 0 and 1 as Nothing.
        i = 0
        If Not SalesList Is Nothing Then
            r_SalesList = New Rezlynx.ZReadSales
            If Not SalesList.Sales Is Nothing Then
                For Each r_s As ZReadSale In SalesList.Sales
                    ReDim Preserve r_SalesList.Sales(i)
                    r_SalesList.Sales(i) = New Rezlynx.ZReadSale
                    r_SalesList.Sales(i).AnalysisCode = r_s.AnalysisCode
                    r_SalesList.Sales(i).Amount = r_s.Amount
                    r_SalesList.Sales(i).Description = r_s.Description
                    r_SalesList.Sales(i).UserTag1 = r_s.UserTag1
                    r_SalesList.Sales(i).UserTag2 = r_s.UserTag2
                    i = i + 1
                Next
            End If
        End If


        RezlynxResponse = m_objService.pmsped_PostZRead(SessionID, r_PaymentsList, r_SalesList)
        If Not RezlynxResponse Is Nothing Then
            response = New cResponse
            response.ExceptionCode = RezlynxResponse.ExceptionCode
            response.ExceptionDescription = RezlynxResponse.ExceptionDescription

        End If
        Return response

    End Function

    ''' <summary>
    ''' Same flow as pmsped_SalesZPostingV2, with a pay type code in place of an analysis code.
    ''' </summary>
    Public Function pmsped_PaymentZPostingV2(ByVal SessionID As String, ByVal PayTypeCode As String, ByVal Amount As Decimal, ByVal Description As String, ByVal UserTag1 As String, ByVal UserTag2 As String) As cResponse
        Dim RezlynxResponse As Rezlynx.cResponse

        Dim response As cResponse
        response = Nothing
        RezlynxResponse = m_objService.pmsped_PaymentZPostingV2(SessionID, PayTypeCode, Amount, Description, UserTag1, UserTag2)
        If Not RezlynxResponse Is Nothing Then
            response = New cResponse
            response.ExceptionCode = RezlynxResponse.ExceptionCode
            response.ExceptionDescription = RezlynxResponse.ExceptionDescription

        End If
        Return response

    End Function

    ''' <summary>
    ''' Copies an object between two classes with matching member names by serialising it to JSON
    ''' and reading it back as T. Newtonsoft writes public fields, writes enums as numbers, matches
    ''' names without regard to case, and by default skips JSON members the target lacks. A Nothing
    ''' input becomes the JSON text null and comes back as Nothing.
    ''' </summary>
    Private Function CopyClass(Of T)(ByVal inClassValue As Object) As T
        Dim json As String
        Dim outValue As T
        ' Add to json string then covert back.
        json = Newtonsoft.Json.JsonConvert.SerializeObject(inClassValue)
        outValue = Newtonsoft.Json.JsonConvert.DeserializeObject(Of T)(json)
        Return outValue
    End Function

    ''' <summary>
    ''' The ByRef result is assigned only when the service returns both a response and a folio.
    ''' Otherwise the caller's variable keeps whatever it held before, so a reused variable should
    ''' be cleared first.
    ''' </summary>
    Public Function pmsbkg_RoomFolioItemsAndBalance(ByVal SessionID As String, ByVal RoomID As String, ByVal FolioID As Integer, ByVal ItemFormat As Integer, ByRef RoomFolioItemsAndBalance As cpmsbkg_RoomFolioItemsAndBalance, ByVal BookRefRoomPick As String) As cResponse
        Dim RezlynxResponse As Rezlynx.cResponse
        Dim response As cResponse
        response = Nothing
        Dim r_roomfolio As Rezlynx.cpmsbkg_RoomFolioItemsAndBalance = Nothing
        ' r_roomfolio is passed by reference, so the service's own folio object comes back in it.
        RezlynxResponse = m_objService.pmsbkg_RoomFolioItemsAndBalance(SessionID, RoomID, FolioID, ItemFormat, r_roomfolio, BookRefRoomPick)
        If Not RezlynxResponse Is Nothing Then
            response = New cResponse
            response.ExceptionCode = RezlynxResponse.ExceptionCode
            response.ExceptionDescription = RezlynxResponse.ExceptionDescription
            If Not r_roomfolio Is Nothing Then
                RoomFolioItemsAndBalance = CopyClass(Of cpmsbkg_RoomFolioItemsAndBalance)(r_roomfolio)
            End If
        End If
        Return response
    End Function


    ''' <summary>
    ''' The local retrieval method is cast to the service enum by number. The result is copied into
    ''' RoomFolioInfoItem only when both the response and the item are returned.
    ''' </summary>
    Public Function pmsbkg_GetRoomFolioInfoV2(ByVal SessionID As String, ByVal RetrievalMethod As epmsbkg_RoomFolioInfoReq_RetrievalMethod, ByVal RetrievalParameter As String, ByRef RoomFolioInfoItem As cpmsbkg_RoomFolioInfoV2Item) As cResponse

        Dim RezlynxResponse As Rezlynx.cResponse
        Dim response As cResponse
        response = Nothing
        Dim r_RoomFolioInfoItem As Rezlynx.cpmsbkg_RoomFolioInfoV2Item = Nothing

        RezlynxResponse = m_objService.pmsbkg_GetRoomFolioInfoV2(SessionID, CType(RetrievalMethod, Rezlynx.epmsbkg_RoomFolioInfoReq_RetrievalMethod), RetrievalParameter, r_RoomFolioInfoItem)
        If Not RezlynxResponse Is Nothing Then
            response = New cResponse
            response.ExceptionCode = RezlynxResponse.ExceptionCode
            response.ExceptionDescription = RezlynxResponse.ExceptionDescription
            If Not r_RoomFolioInfoItem Is Nothing Then
                RoomFolioInfoItem = CopyClass(Of cpmsbkg_RoomFolioInfoV2Item)(r_RoomFolioInfoItem)
            End If

        End If
        Return response
    End Function

    ''' <summary>
    ''' Copies the filters to the service type before the request and copies the results back
    ''' afterwards. SearchResults keeps its old value when no results object comes back.
    ''' </summary>
    Public Function pmsbkg_BookingSearch(ByVal SessionID As String, ByVal Filters As ReservationBookingSearchFilters, ByRef SearchResults As ReservationBookingSearchResults) As cResponse

        Dim RezlynxResponse As Rezlynx.cResponse

        Dim response As cResponse
        response = Nothing
        ' The copy runs before any request, so a filter that fails to convert throws before
        ' anything is sent.
        Dim r_FIlters As Rezlynx.ReservationBookingSearchFilters = CopyClass(Of Rezlynx.ReservationBookingSearchFilters)(Filters)
        Dim r_SearchResults As Rezlynx.ReservationBookingSearchResults = Nothing
        RezlynxResponse = m_objService.pmsbkg_BookingSearch(SessionID, r_FIlters, r_SearchResults)
        If Not RezlynxResponse Is Nothing Then
            response = New cResponse
            response.ExceptionCode = RezlynxResponse.ExceptionCode
            response.ExceptionDescription = RezlynxResponse.ExceptionDescription
            If Not r_SearchResults Is Nothing Then
                SearchResults = CopyClass(Of ReservationBookingSearchResults)(r_SearchResults)
            End If
        End If
        Return response
    End Function

    ''' <summary>
    ''' Straight pass-through; only the exception code and description come back.
    ''' </summary>
    Public Function pmschg_PostPaymentToRoom(ByVal SessionID As String, ByVal BookRef As String, ByVal PaymentCode As String, ByVal Value As Decimal, ByVal Description As String, ByVal FolioID As Integer, ByVal BillSplitID As Integer) As cResponse
        Dim RezlynxResponse As Rezlynx.cResponse
        Dim response As cResponse
        response = Nothing
        RezlynxResponse = m_objService.pmschg_PostPaymentToRoom(SessionID, BookRef, PaymentCode, Value, Description, FolioID, BillSplitID)
        If Not RezlynxResponse Is Nothing Then
            response = New cResponse
            response.ExceptionCode = RezlynxResponse.ExceptionCode
            response.ExceptionDescription = RezlynxResponse.ExceptionDescription
        End If
        Return response

    End Function

    ''' <summary>
    ''' Copies the analysis code list into the local type when one is returned; AnalysisCodeList is
    ''' left unchanged otherwise.
    ''' </summary>
    Public Function pmscfg_AnalList(ByVal SessionID As String, ByRef AnalysisCodeList As cpmscfg_AnalList) As cResponse

        Dim RezlynxResponse As Rezlynx.cResponse
        Dim response As cResponse
        response = Nothing
        Dim r_analysclist As Rezlynx.cpmscfg_AnalList = Nothing
        RezlynxResponse = m_objService.pmscfg_AnalList(SessionID, r_analysclist)
        If Not RezlynxResponse Is Nothing Then
            response = New cResponse
            response.ExceptionCode = RezlynxResponse.ExceptionCode
            response.ExceptionDescription = RezlynxResponse.ExceptionDescription
            If Not r_analysclist Is Nothing Then
                AnalysisCodeList = CopyClass(Of cpmscfg_AnalList)(r_analysclist)
            End If
        End If
        Return response

    End Function

    ''' <summary>
    ''' Same pattern as pmscfg_AnalList, for payment types.
    ''' </summary>
    Public Function pmscfg_PayTypeList(ByVal SessionID As String, ByRef PayTypeList As cpmscfg_PayTypeList) As cResponse
        Dim RezlynxResponse As Rezlynx.cResponse
        Dim response As cResponse
        response = Nothing
        Dim r_paylist As Rezlynx.cpmscfg_PayTypeList = Nothing
        RezlynxResponse = m_objService.pmscfg_PayTypeList(SessionID, r_paylist)
        If Not RezlynxResponse Is Nothing Then
            response = New cResponse
            response.ExceptionCode = RezlynxResponse.ExceptionCode
            response.ExceptionDescription = RezlynxResponse.ExceptionDescription
            If Not r_paylist Is Nothing Then
                PayTypeList = CopyClass(Of cpmscfg_PayTypeList)(r_paylist)
            End If
        End If
        Return response

    End Function

    ''' <summary>
    ''' SessionID is passed by reference to the service call, so whatever that call leaves in it
    ''' reaches the caller's variable, even when no response object is returned.
    ''' </summary>
    Public Function LogIn(ByVal SiteID As String, ByVal InterfaceID As Integer, ByVal OperatorCode As String, ByVal Password As String, ByRef SessionID As String) As cResponse
        Dim RezlynxResponse As Rezlynx.cResponse
        Dim response As cResponse
        response = Nothing
        RezlynxResponse = m_objService.LogIn(SiteID, InterfaceID, OperatorCode, Password, SessionID)
        If Not RezlynxResponse Is Nothing Then
            response = New cResponse
            response.ExceptionCode = RezlynxResponse.ExceptionCode
            response.ExceptionDescription = RezlynxResponse.ExceptionDescription
        End If
        Return response

    End Function

    ''' <summary>
    ''' Straight pass-through of the session value.
    ''' </summary>
    Public Function LogOut(ByVal SessionID As String) As cResponse
        Dim RezlynxResponse As Rezlynx.cResponse
        Dim response As cResponse
        response = Nothing
        RezlynxResponse = m_objService.LogOut(SessionID)
        If Not RezlynxResponse Is Nothing Then
            response = New cResponse
            response.ExceptionCode = RezlynxResponse.ExceptionCode
            response.ExceptionDescription = RezlynxResponse.ExceptionDescription
        End If
        Return response
    End Function

    ''' <summary>
    ''' The posting method is cast to the service enum by number. All other values go through
    ''' unchanged.
    ''' </summary>
    Public Function pmschg_RoomFreePosting(ByVal SessionID As String, ByVal PostingMethod As epmsbkg_RoomFreePostingMethod, ByVal PostingParameter As String, ByVal FolioID As Integer, ByVal AnalCode As String, ByVal Description As String, ByVal Quantity As Integer, ByVal GrossTotal As Decimal, ByVal ShiftNo As Integer) As cResponse

        Dim RezlynxResponse As Rezlynx.cResponse
        Dim response As cResponse
        response = Nothing
        RezlynxResponse = m_objService.pmschg_RoomFreePosting(SessionID, CType(PostingMethod, Rezlynx.epmsbkg_RoomFreePostingMethod), PostingParameter, FolioID, AnalCode, Description, Quantity, GrossTotal, ShiftNo)
        If Not RezlynxResponse Is Nothing Then
            response = New cResponse
            response.ExceptionCode = RezlynxResponse.ExceptionCode
            response.ExceptionDescription = RezlynxResponse.ExceptionDescription
        End If
        Return response

    End Function

    ''' <summary>
    ''' Both the header and the transaction array are converted with CopyClass before the request.
    ''' </summary>
    Public Function pmschg_PostToRoom(ByVal SessionID As String, ByVal PostingMethod As epmsbkg_RoomFreePostingMethod, ByVal PostingParameter As String, ByVal FolioID As Integer, ByVal Header As FinancialTransactionHeader, ByVal Transactions() As FinancialTransaction) As cResponse
        Dim RezlynxResponse As Rezlynx.cResponse
        Dim response As cResponse
        response = Nothing
        Dim r_Header As Rezlynx.FinancialTransactionHeader = CopyClass(Of Rezlynx.FinancialTransactionHeader)(Header)
        ' The whole array is copied as one array type. Each element's fields are matched by name,
        ' and a Nothing array becomes Nothing.
        Dim r_Transactions() As Rezlynx.FinancialTransaction = CopyClass(Of Rezlynx.FinancialTransaction())(Transactions)
        RezlynxResponse = m_objService.pmschg_PostToRoom(SessionID, CType(PostingMethod, Rezlynx.epmsbkg_RoomFreePostingMethod), PostingParameter, FolioID, r_Header, r_Transactions)
        If Not RezlynxResponse Is Nothing Then
            response = New cResponse
            response.ExceptionCode = RezlynxResponse.ExceptionCode
            response.ExceptionDescription = RezlynxResponse.ExceptionDescription
        End If
        Return response
    End Function

End Class
