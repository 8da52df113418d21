' Builds JSON requests to the Mews connector API and turns the replies into plain record and
' result objects. The constructor sets up one shared web request helper with the location,
' terminal and timeout. Every public call goes through CallApi, which adds the tokens and client
' name, posts the body to the connector path, and returns the parsed reply, or Nothing with an
' error text. The three list calls share IdNames to read Id and Name pairs from a named array,
' while getRoomGuests joins reservations to their rooms and customers. PostToRoom and
' AddOutLetBill both build each bill line through ItemJson, and each result's m_bError is set when
' CallApi returned Nothing.
Imports Newtonsoft.Json.Linq

''' <summary>
''' Requests to the Mews rooms system: guests in a room, posting a bill to a room or an outlet,
''' and the services, outlets and charge codes that the room site setup offers. Each request posts
''' JSON to the connector API under the room site's URL, with the site's user name and password as
''' its client and access tokens.
''' </summary>
Public Class cMewsRequests
    Implements IDisposable

#Region "Records"
    ''' <summary>A Mews service, offered as the room site's area ID.</summary>
    Public Class cServiceRecord
        Public m_szId As String = String.Empty
        Public m_szName As String = String.Empty
    End Class

    ''' <summary>
    ''' m_arrRecords stays Nothing when m_bError is set, because it is only filled from a reply; a
    ''' reply without a Services list gives an empty array instead.
    ''' </summary>
    Public Class cGetServicesResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_arrRecords As cServiceRecord()
    End Class

    ''' <summary>A Mews outlet, offered as the room site's site ID.</summary>
    Public Class cOutLetRecord
        Public m_szId As String = String.Empty
        Public m_szName As String = String.Empty
    End Class

    Public Class cGetOutLetsResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_arrRecords As cOutLetRecord()
    End Class

    ''' <summary>
    ''' Holds one accounting category, filled by GetRoomChargeCodes with the Id and Name the service
    ''' gave.
    ''' </summary>
    Public Class cChargeCodeRec
        Public m_szId As String = String.Empty
        Public m_szName As String = String.Empty
    End Class

    Public Class cGetChargeCodesResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_arrChargeCodes As cChargeCodeRec()
    End Class

    ''' <summary>
    ''' One line of a bill. m_szType is "Revenue" or "Payment" on an outlet bill; m_dTaxRate is a
    ''' fraction (0.2 for 20%).
    ''' </summary>
    Public Class cMewsItem
        ''' <summary>
        ''' Left empty on room orders; ItemJson then sends no Type key at all.
        ''' </summary>
        Public m_szType As String = String.Empty
        Public m_szName As String = String.Empty
        ''' <summary>
        ''' Zero is allowed, and ItemJson then sends the whole amount as the unit cost rather than
        ''' dividing by zero.
        ''' </summary>
        Public m_iUnitCount As Integer
        ''' <summary>
        ''' This is the line total, not the unit price; ItemJson divides it by m_iUnitCount.
        ''' </summary>
        Public m_dAmount As Double
        Public m_dTaxRate As Double
        ''' <summary>
        ''' Date.MinValue, the default, means no ConsumedUtc is sent for the line.
        ''' </summary>
        Public m_dtConsumedUtc As Date
        Public m_szAccountingCategoryId As String = String.Empty
    End Class

    ''' <summary>
    ''' Both PostToRoom and AddOutLetBill return this type, and it only reports success or failure.
    ''' </summary>
    Public Class cPostToRoomResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    ''' <summary>The reservation a guest stays under.</summary>
    Public Class cReservationRec
        Public m_szId As String = String.Empty
        ''' <summary>
        ''' Holds the reservation's CustomerId, which is the ID that PostToRoom takes as
        ''' szCustomerID.
        ''' </summary>
        Public m_szCustomerID As String = String.Empty
    End Class

    Public Class cCustomersRec
        ''' <summary>
        ''' Holds the Name of the resource assigned to the reservation, or an empty string when no
        ''' resource in the reply matched.
        ''' </summary>
        Public m_szRoomNumber As String = String.Empty
        Public m_szTitle As String = String.Empty
        Public m_szFirstName As String = String.Empty
        Public m_szLastName As String = String.Empty
        Public m_objReservation As cReservationRec

        Public ReadOnly Property GuestName As String
            Get
                Return EposDatabase.cUtilities.FormatName(m_szTitle, m_szFirstName, m_szLastName)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' m_arrRecords is Nothing after a failed call; after a successful one it is an array, which
    ''' may be empty.
    ''' </summary>
    Public Class cGetRoomGuestsResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_arrRecords As cCustomersRec()
    End Class
#End Region

#Region "Member Variables"
    ''' <summary>
    ''' May be Nothing, in which case the web helper gets no terminal number.
    ''' </summary>
    Private m_objThisEcr As EposDatabase.cECRRec = Nothing
    Private m_szAppPath As String = String.Empty
    Private m_szURL As String = String.Empty
    Private m_iTimeOut As Integer
    Private m_bDisableKeepAliveOnWebServices As Boolean
    Private m_bSendDataInChunksOnWebServices As Boolean
    ''' <summary>
    ''' The user name and password are sent as ClientToken and AccessToken in the body of every
    ''' request, not as headers.
    ''' </summary>
    Private m_szUserName As String = String.Empty
    Private m_szPassword As String = String.Empty
    Private m_szLocation As String = String.Empty
    ''' <summary>
    ''' Used both by the web helper and in the Client field of each body.
    ''' </summary>
    Private m_szVersionString As String = String.Empty
    Private m_objWebRequests As EposWebComms.cWebRequest = Nothing
#End Region

    ''' <summary>
    ''' Only stores the settings and builds the single web helper that all calls share; no request
    ''' is made here.
    ''' </summary>
    Public Sub New(ByVal objThisEcr As EposDatabase.cECRRec,
                   ByVal szAppPath As String,
                   ByVal szURL As String,
                   ByVal iTimeout As Integer,
                   ByVal bDisableKeepAliveOnWebServices As Boolean,
                   ByVal bSendDataInChunksOnWebServices As Boolean,
                   ByVal szUserName As String,
                   ByVal szPassword As String,
                   ByVal szLocation As String,
                   ByVal szVersionString As String)

        m_objThisEcr = objThisEcr
        m_szAppPath = szAppPath
        m_szURL = szURL
        m_iTimeOut = iTimeout
        m_bDisableKeepAliveOnWebServices = bDisableKeepAliveOnWebServices
        m_bSendDataInChunksOnWebServices = bSendDataInChunksOnWebServices
        m_szUserName = szUserName
        m_szPassword = szPassword
        m_szLocation = szLocation
        m_szVersionString = szVersionString

        m_objWebRequests = New EposWebComms.cWebRequest(m_szAppPath, m_szVersionString)
        m_objWebRequests.Location = m_szLocation
        If m_objThisEcr IsNot Nothing Then
            m_objWebRequests.Terminal = m_objThisEcr.EcrNo
        End If
        m_objWebRequests.TimeOutSeconds = m_iTimeOut
    End Sub

    ''' <summary>
    ''' Posts objBody, with the tokens, to the API's szPath; the answer, or Nothing with szError
    ''' (the service's message where it gave one).
    ''' </summary>
    Private Function CallApi(ByVal szPath As String, ByVal objBody As JObject, ByRef szError As String) As JObject
        ' The caller's body is changed in place, and these keys overwrite any the caller already
        ' set.
        objBody("ClientToken") = m_szUserName
        objBody("AccessToken") = m_szPassword
        objBody("Client") = "PosLink " & m_szVersionString
        ' A trailing slash on the site URL is trimmed so that the connector path joins with
        ' exactly one slash. No extra headers are passed.
        Dim objWebResult As cWebRequest.cWebRequestResult = m_objWebRequests.DoPostRequest(m_szURL.TrimEnd("/"c) & "/api/connector/v1/" & szPath, Nothing, objBody.ToString(Newtonsoft.Json.Formatting.None), "application/json", "application/json")
        Dim objReply As JObject = Nothing
        Try
            ' Only a body that starts with a brace is parsed, so an empty body or an HTML page
            ' leaves objReply Nothing without throwing; a brace-led body that still fails to parse
            ' is caught below.
            If objWebResult.m_szData.TrimStart.StartsWith("{") Then objReply = JObject.Parse(objWebResult.m_szData)
        Catch ex As Exception
            objReply = Nothing
        End Try
        ' Success needs both a transport result with no error and a reply that is a JSON object.
        If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError AndAlso objReply IsNot Nothing Then Return objReply
        ' The error text starts as the transport error, is replaced by the service's Message when
        ' the reply has one, and falls back to a translated text when it is still empty.
        szError = objWebResult.m_szError
        If objReply IsNot Nothing AndAlso objReply("Message") IsNot Nothing Then szError = CStr(objReply("Message"))
        If szError.Length = 0 Then szError = cUsrTxt.Txt("Invalid Reply")
        ' Each failure is logged with its API path, so the log shows which call failed.
        cLog.Log(m_szAppPath, cLog.eLogType.eMewsError, szPath & ": " & szError)
        Return Nothing
    End Function

    ''' <summary>The Id and Name of each entry of the answer's list szList.</summary>
    Private Shared Function IdNames(ByVal objReply As JObject, ByVal szList As String) As List(Of String())
        Dim arrResult As New List(Of String())
        ' A reply that lacks the list gives an empty list, so the caller ends up with an empty
        ' array rather than Nothing.
        If objReply(szList) IsNot Nothing Then
            For Each objEntry As JToken In objReply(szList)
                arrResult.Add(New String() {CStr(objEntry("Id")), CStr(objEntry("Name"))})
            Next
        End If
        Return arrResult
    End Function

    Public Function GetServices() As cGetServicesResult
        Dim objResult As New cGetServicesResult
        ' Apart from the tokens added by CallApi, the body is empty.
        Dim objReply As JObject = CallApi("services/getAll", New JObject, objResult.m_szError)
        objResult.m_bError = objReply Is Nothing
        If objReply IsNot Nothing Then objResult.m_arrRecords = IdNames(objReply, "Services").Select(Function(a) New cServiceRecord With {.m_szId = a(0), .m_szName = a(1)}).ToArray
        Return objResult
    End Function

    Public Function GetOutLets() As cGetOutLetsResult
        Dim objResult As New cGetOutLetsResult
        Dim objReply As JObject = CallApi("outlets/getAll", New JObject, objResult.m_szError)
        objResult.m_bError = objReply Is Nothing
        If objReply IsNot Nothing Then objResult.m_arrRecords = IdNames(objReply, "Outlets").Select(Function(a) New cOutLetRecord With {.m_szId = a(0), .m_szName = a(1)}).ToArray
        Return objResult
    End Function

    ''' <summary>The accounting categories, which the room site maps its charge codes to.</summary>
    Public Function GetRoomChargeCodes() As cGetChargeCodesResult
        Dim objResult As New cGetChargeCodesResult
        Dim objReply As JObject = CallApi("accountingCategories/getAll", New JObject, objResult.m_szError)
        objResult.m_bError = objReply Is Nothing
        ' Only the Id and Name of each accounting category are kept.
        If objReply IsNot Nothing Then objResult.m_arrChargeCodes = IdNames(objReply, "AccountingCategories").Select(Function(a) New cChargeCodeRec With {.m_szId = a(0), .m_szName = a(1)}).ToArray
        Return objResult
    End Function

    ''' <summary>
    ''' The guests of the reservations checked in now (of service szServiceID where one is given),
    ''' each with its room and reservation; only room szRoomNo's where one is given.
    ''' </summary>
    Public Function getRoomGuests(ByVal szServiceID As String, ByVal szRoomNo As String) As cGetRoomGuestsResult
        Dim objResult As New cGetRoomGuestsResult
        ' Asks only for reservations in the Started state, and has the customer and resource lists
        ' included in the same reply so they can be joined here.
        Dim objBody As New JObject From {{"States", New JArray("Started")}, {"Extent", New JObject From {{"Reservations", True}, {"Customers", True}, {"Resources", True}}}}
        ' An empty service ID sends no service filter. szServiceID must not be Nothing, because
        ' its Length is read.
        If szServiceID.Length > 0 Then objBody("ServiceIds") = New JArray(szServiceID)
        Dim objReply As JObject = CallApi("reservations/getAll", objBody, objResult.m_szError)
        objResult.m_bError = objReply Is Nothing
        ' After a failed call m_arrRecords is left Nothing.
        If objReply Is Nothing Then Return objResult
        Dim arrGuests As New List(Of cCustomersRec)
        ' A missing list is treated as empty, so a reply without Reservations gives an empty guest
        ' array.
        For Each objReservation As JToken In If(objReply("Reservations"), New JArray)
            ' The room is the first resource whose Id equals the reservation's AssignedResourceId;
            ' each reservation scans the whole resource and customer lists.
            Dim objRoom As JToken = If(objReply("Resources"), New JArray).FirstOrDefault(Function(r) CStr(r("Id")) = CStr(objReservation("AssignedResourceId")))
            Dim objCustomer As JToken = If(objReply("Customers"), New JArray).FirstOrDefault(Function(c) CStr(c("Id")) = CStr(objReservation("CustomerId")))
            Dim szRoom As String = If(objRoom Is Nothing, String.Empty, CStr(objRoom("Name")))
            ' Reservations whose customer is missing from the reply are skipped. With szRoomNo
            ' given, names must match exactly, so a reservation with no room is dropped.
            If objCustomer IsNot Nothing AndAlso (szRoomNo.Length = 0 OrElse szRoom = szRoomNo) Then
                ' A missing title or name becomes an empty string, so GuestName receives no
                ' Nothing.
                arrGuests.Add(New cCustomersRec With {.m_szRoomNumber = szRoom, .m_szTitle = If(CStr(objCustomer("Title")), String.Empty),
                                                      .m_szFirstName = If(CStr(objCustomer("FirstName")), String.Empty), .m_szLastName = If(CStr(objCustomer("LastName")), String.Empty),
                                                      .m_objReservation = New cReservationRec With {.m_szId = CStr(objReservation("Id")), .m_szCustomerID = CStr(objReservation("CustomerId"))}})
            End If
        Next
        objResult.m_arrRecords = arrGuests.ToArray
        Return objResult
    End Function

    ''' <summary>An item as the API takes it: its unit cost is its amount shared over its units.</summary>
    Private Shared Function ItemJson(ByVal objItem As cMewsItem, ByVal szCurrency As String) As JObject
        ' For example, an amount of 10.00 over 4 units gives a unit cost of 2.5, while 0 units
        ' sends the full 10.00.
        Dim dUnitCost As Double = If(objItem.m_iUnitCount <> 0, objItem.m_dAmount / objItem.m_iUnitCount, objItem.m_dAmount)
        ' Tax is sent as the fraction given, for example 0.2 and not 20.
        Dim objJson As New JObject From {{"Name", objItem.m_szName}, {"UnitCount", objItem.m_iUnitCount},
                                         {"UnitCost", New JObject From {{"Amount", dUnitCost}, {"Currency", szCurrency}, {"Tax", objItem.m_dTaxRate}}},
                                         {"AccountingCategoryId", objItem.m_szAccountingCategoryId}}
        ' Type is only sent when set, which is how outlet bill lines differ from room order lines.
        If objItem.m_szType.Length > 0 Then objJson("Type") = objItem.m_szType
        ' Dates other than MinValue are converted to UTC and written in round-trip ("o") format;
        ' an Unspecified date is treated as local time.
        If objItem.m_dtConsumedUtc <> Date.MinValue Then objJson("ConsumedUtc") = objItem.m_dtConsumedUtc.ToUniversalTime.ToString("o")
        Return objJson
    End Function

    ''' <summary>Charges the items to the guest (customer szCustomerID) under service szServiceID.</summary>
    Public Function PostToRoom(ByVal szServiceID As String, ByVal szCustomerID As String, ByVal dtWhen As Date, ByVal arrItems() As cMewsItem, ByVal szCurrency As String) As cPostToRoomResult
        Dim objResult As New cPostToRoomResult
        ' dtWhen is converted to UTC the same way. arrItems must not be Nothing, because Select is
        ' called on it.
        Dim objBody As New JObject From {{"ServiceId", szServiceID}, {"CustomerId", szCustomerID}, {"ConsumptionUtc", dtWhen.ToUniversalTime.ToString("o")},
                                         {"Items", New JArray(arrItems.Select(Function(i) ItemJson(i, szCurrency)))}}
        ' Only success or failure is kept, and the content of the reply is not read.
        objResult.m_bError = CallApi("orders/add", objBody, objResult.m_szError) Is Nothing
        Return objResult
    End Function

    ''' <summary>Adds a closed bill (its revenue and payment lines) to outlet szOutletID as bill number lBillNo.</summary>
    Public Function AddOutLetBill(ByVal szOutletID As String, ByVal lBillNo As Long, ByVal dtClosed As Date, ByVal arrItems() As cMewsItem, ByVal szCurrency As String) As cPostToRoomResult
        Dim objResult As New cPostToRoomResult
        ' The bill number is sent as text, so 1234 becomes "1234".
        Dim objBill As New JObject From {{"OutletId", szOutletID}, {"Number", CStr(lBillNo)}, {"ClosedUtc", dtClosed.ToUniversalTime.ToString("o")},
                                         {"Items", New JArray(arrItems.Select(Function(i) ItemJson(i, szCurrency)))}}
        ' The single bill is wrapped in a one-element Bills array.
        objResult.m_bError = CallApi("outletBills/add", New JObject From {{"Bills", New JArray(objBill)}}, objResult.m_szError) Is Nothing
        Return objResult
    End Function

#Region "IDisposable Support"
    Private m_bdisposedValue As Boolean = False

    ''' <summary>
    ''' Only drops the reference to the web helper; a second call just sets the flag again.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not m_bdisposedValue Then
            m_objWebRequests = Nothing
        End If
        m_bdisposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
