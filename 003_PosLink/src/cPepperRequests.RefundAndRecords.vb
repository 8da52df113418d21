' Issues a refund against a remote transaction and defines the record and result types that
' cPepperRequests fills from JSON responses and from POS Link orders. IssuePepperRefund builds a
' one-field JSON body, sends it through DoPepperPUTRequest, and copies the returned transaction
' fields into a cMakePepperPaymentResult. New and SetCredentials store the connection settings and
' configure the m_objWebRequests instance. The nested cPosLinkOrder holds an order's lines,
' vouchers and receipt texts in arrays that grow by one slot per add, and provides lookups that
' match refund lines and adjustment keys.
Imports EposDatabase
Imports EposWebComms
Imports System.Net
Imports SoapApis.EposDataImport

Partial Public Class cPepperRequests
  Implements IDisposable

#Region "Introductions"

  Private disposedValue As Boolean = False        ' To detect redundant calls
  Private m_arrPhotoCache As New Hashtable

#End Region

#Region "IssuePepperRefund"
  ''' <summary>
  ''' Refunds dTotalToPay against transaction szTxnNo by sending a PUT with a negated refundAmount,
  ''' then reads the transaction JSON that comes back into a fresh result object. Every response
  ''' field is optional: a missing key leaves that result member at its default. On a failed request
  ''' only m_bError and m_szError are set, and OrderID stays unset, so callers must check m_bError
  ''' before using any other member.
  ''' </summary>
  Public Function IssuePepperRefund(dTotalToPay As Double, szTxnNo As String, szUserID As String) As cMakePepperPaymentResult
    Dim objResult As New cMakePepperPaymentResult

    If Not objResult.m_bError AndAlso Not objResult.m_bError Then
      FixUserId(szUserID)

      Dim objResp As cWebRequest.cWebRequestResult
      Dim szData As String = String.Empty
      ' The amount is sent as a negative number, so a dTotalToPay of 12.5 becomes -12.5.
      Dim dRefund As Double = dTotalToPay * -1

      szData &= "{"
      ' InvariantCulture always writes a dot as the decimal separator, whatever the machine's
      ' regional settings, so -12.5 is sent as -12.5 and never as -12,5.
      szData &= AddJSONField("refundAmount", dRefund.ToString(System.Globalization.CultureInfo.InvariantCulture), False)
      szData &= "}"

      ' The transaction number is appended to the path as it stands, and the refund=true query
      ' marks this PUT as a refund.
      objResp = DoPepperPUTRequest("transactions/" & szTxnNo & "?refund=true", szData, cLog.eLogType.ePepper)
      ' Only eNoError counts as success; every other code takes the error branch below.
      If objResp.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
        ' Keys below are passed exactly as written, including the camel-cased loyaltyBurned and
        ' totalRefunded, so any change must match the keys the response actually carries.
        Dim objSR As New cSimpleJSONRead(objResp.m_szData)
        Dim objField As cSimpleJSONRead.cFieldRec = objSR.GetValue("tenantid")
        If Not objField Is Nothing Then objResult.m_szTenantId = objField.StringValue

        objField = objSR.GetValue("userid")
        If Not objField Is Nothing Then objResult.m_szUserId = objField.StringValue

        objField = objSR.GetValue("userfullname")
        If Not objField Is Nothing Then objResult.m_szFullName = objField.StringValue

        objField = objSR.GetValue("locationid")
        If Not objField Is Nothing Then objResult.m_szLocationId = objField.StringValue

        objField = objSR.GetValue("registerid")
        If Not objField Is Nothing Then objResult.m_szRegisterId = objField.StringValue

        objField = objSR.GetValue("totalprice")
        If Not objField Is Nothing Then objResult.m_dTotalPrice = objField.DoubleValue

        objField = objSR.GetValue("totaltax")
        If Not objField Is Nothing Then objResult.m_dTotalTax = objField.DoubleValue

        objField = objSR.GetValue("totalpayment")
        If Not objField Is Nothing Then objResult.m_dTotalPayment = objField.DoubleValue

        objField = objSR.GetValue("totaltopay")
        If Not objField Is Nothing Then objResult.m_dTotalToPay = objField.DoubleValue

        objField = objSR.GetValue("loyaltyearned")
        If Not objField Is Nothing Then objResult.m_loyaltyEarned = objField.LongValue

        objField = objSR.GetValue("date")
        If Not objField Is Nothing Then objResult.m_dtDate = objField.DateValue

        objField = objSR.GetValue("_id")
        If Not objField Is Nothing Then objResult.m_szID = objField.StringValue

        objField = objSR.GetValue("type")
        If Not objField Is Nothing Then objResult.m_szType = objField.StringValue

        objField = objSR.GetValue("state")
        If Not objField Is Nothing Then objResult.m_szState = objField.StringValue

        objField = objSR.GetValue("updated")
        If Not objField Is Nothing Then objResult.m_dtUpdated = objField.DateValue

        objField = objSR.GetValue("created")
        If Not objField Is Nothing Then objResult.m_dtCreated = objField.DateValue

        objField = objSR.GetValue("paymenttype")
        If Not objField Is Nothing Then objResult.m_szPaymentType = objField.StringValue

        objField = objSR.GetValue("shortcode")
        If Not objField Is Nothing Then objResult.m_szShortCode = objField.StringValue

        objField = objSR.GetValue("loyaltyBurned")
        If Not objField Is Nothing Then objResult.m_loyaltyBurned = objField.LongValue

        objField = objSR.GetValue("totalRefunded")
        ' The value of totalRefunded is never read: its presence alone replaces m_dTotalPayment,
        ' which may already hold totalpayment from above, with the positive amount the caller
        ' asked to refund.
        If Not objField Is Nothing Then objResult.m_dTotalPayment = dTotalToPay

        ' OrderID comes from the caller's transaction number, not from the response's _id, which
        ' goes to m_szID.
        objResult.OrderID = szTxnNo

        If objSR.UnReadFields > 0 Then
          System.Threading.Thread.Sleep(0)
        End If
      Else
        objResult.m_bError = True
        ' The raw error text is passed through GetJsonError before it is stored for the caller.
        objResult.m_szError = GetJsonError(objResp.m_szError)
      End If
    End If

    Return objResult
  End Function
#End Region

#Region "SetCredentials"
  ''' <summary>
  ''' Re-applies connection settings to an existing instance. Unlike New, it keeps the current
  ''' m_objWebRequests when one exists and only updates its location, terminal, company code and
  ''' timeout. It creates a new one only when m_objWebRequests is Nothing, so the app path and
  ''' version string passed here reach a cWebRequest only in that case.
  ''' </summary>
  Public Sub SetCredentials(iEcrNo As Integer, szTerminalDescription As String, szPepperTerminalCode As String, szAppPath As String, szURL As String, szApplicationID As String, szAPIToken As String, szLocationID As String, iTimeout As Integer, szLocation As String, szCompanyCode As String, szVersionString As String)
    m_iEcrNo = iEcrNo
    m_szTerminalDescription = szTerminalDescription
    m_szAppPath = szAppPath
    m_szVersionString = szVersionString
    ' URL, application id, API token, location id and location are trimmed of surrounding spaces;
    ' the description, terminal code, app path and company code are stored exactly as given.
    m_szBaseURL = Trim(szURL)
    m_szApplicationID = Trim(szApplicationID)
    m_szAPIToken = Trim(szAPIToken)
    m_szLocationID = Trim(szLocationID)
    m_iTimeOut = iTimeout
    m_szLocation = Trim(szLocation)
    m_szCompanyCode = szCompanyCode
    m_szTerminalID = szPepperTerminalCode

    If m_objWebRequests Is Nothing Then
      m_objWebRequests = New cWebRequest(m_szAppPath, m_szVersionString)
    End If
    ' The ECR number doubles as the request object's Terminal, and the timeout is passed on as
    ' TimeOutSeconds.
    m_objWebRequests.Location = m_szLocation
    m_objWebRequests.Terminal = iEcrNo
    m_objWebRequests.CompanyCode = m_szCompanyCode
    m_objWebRequests.TimeOutSeconds = m_iTimeOut
    m_objWebRequests.CompanyCode = m_szCompanyCode
  End Sub
#End Region

#Region "New"
  ''' <summary>
  ''' Stores the same settings as SetCredentials and trims the same five values, but always builds a
  ''' new cWebRequest from the app path and version string.
  ''' </summary>
  Public Sub New(iEcrNo As Integer, szTerminalDescription As String, szPepperTerminalCode As String, szAppPath As String, szURL As String, szApplicationID As String, szAPIToken As String, szLocationID As String, iTimeout As Integer, szLocation As String, szCompanyCode As String, szVersionString As String)
    m_iEcrNo = iEcrNo
    m_szTerminalDescription = szTerminalDescription
    m_szTerminalID = szPepperTerminalCode
    m_szAppPath = szAppPath
    m_szVersionString = szVersionString
    m_szBaseURL = Trim(szURL)
    m_szApplicationID = Trim(szApplicationID)
    m_szAPIToken = Trim(szAPIToken)
    m_szLocationID = Trim(szLocationID)
    m_iTimeOut = iTimeout
    m_szLocation = Trim(szLocation)
    m_szCompanyCode = szCompanyCode

    m_objWebRequests = New cWebRequest(m_szAppPath, m_szVersionString)
    m_objWebRequests.Location = m_szLocation
    m_objWebRequests.Terminal = iEcrNo
    m_objWebRequests.CompanyCode = m_szCompanyCode
    m_objWebRequests.TimeOutSeconds = m_iTimeOut
    m_objWebRequests.CompanyCode = m_szCompanyCode
  End Sub
#End Region

#Region "cGetPepperTabsResult"
  ''' <summary>
  ''' m_bError starts False and m_szError empty, so a caller can test m_bError before any other
  ''' member is set; m_arrCheckins stays Nothing until it is filled.
  ''' </summary>
  Public Class cGetPepperTabsResult
    Public m_iStatusCode As HttpStatusCode
    Public m_bError As Boolean = False
    Public m_szError As String = String.Empty
    Public m_szAuthHeader As String
    Public m_szURL As String
    Public m_szAppXID As String
    Public m_szPepperLocationID As String
    Public m_arrCheckins() As cPepperCheckinRec
    Public m_dCallTime As Double
  End Class
#End Region

#Region "cPepperCondiment"
  Public Class cPepperCondiment

    Public m_szTitle As String
    Public m_szOptions As String
  End Class
#End Region

#Region "cPepperRedeemBasket"
  Public Class cPepperRedeemBasket
    Public m_szAwardID As String
    Public m_szToken As String
    Public m_iQty As Integer
  End Class
#End Region

#Region "cPepperBasket"
  ''' <summary>
  ''' m_arrMods stays Nothing until it is assigned, so code that walks the modifiers must allow for
  ''' a line without any.
  ''' </summary>
  Public Class cPepperBasket
    Public m_szID As String
    Public m_szCat As String
    Public m_szTitle As String
    Public m_iQty As Integer
    Public m_dDiscount As Decimal
    Public m_eItemType As cTransItem.eLineTypes
    Public m_arrMods() As cPepperCondiment
  End Class
#End Region

#Region "cGetPepperRetailerLogoResult"
  Public Class cPepperLogoResult
    Public m_bError As Boolean = False
    Public m_szError As String = String.Empty
    Public m_arrPhotoBytes() As Byte
    Public m_szURL As String
  End Class
#End Region

  ''' <summary>The order type of a transaction's order JSON when no app order stands behind it.</summary>
  Public Enum eStockNetOrderType
    ''' <summary>
    ''' The single member takes its value from cStockNetConnection.enumOrderType.ePosTransaction, so
    ''' it converts to and compares equal with that order type.
    ''' </summary>
    eNewOrder = cStockNetConnection.enumOrderType.ePosTransaction
  End Enum

#Region "cPepperCheckinRec"
  ''' <summary>
  ''' Pepper checkin record class to hold account type trigger and record type user id and location id
  ''' </summary>
  Public Class cPepperCheckinRec
    Implements IComparer

    Public m_szTrigger As String
    Public m_szType As String
    Private m_szUserId As String
    Private m_szLocationID As String
    Public m_szTenantId As String
    Public m_szLocationTitle As String
    Private m_szUserFullName As String
    Public m_szid As String
    Public m_szState As String
    Public m_dtUpdated As Date
    Public m_dtCreated As Date
    ''' <summary>
    ''' PhotoBase64 encodes these bytes on every read, and the result is never stored.
    ''' </summary>
    Public m_arrPhotoBytes() As Byte
    Public m_szPhotoURL As String
    Public m_arrRewards() As cTransactionItems.cLoyaltyInfo.cCounterResult
    ''' <summary>
    ''' Only Compare reads this field, so it must be set on the instance passed as the comparer
    ''' before sorting.
    ''' </summary>
    Private m_eSortOrder As eSortOrder

    ''' <summary>
    ''' eNone, and any value not listed here, falls to the Case Else branch in Compare, which orders
    ''' by name descending.
    ''' </summary>
    Public Enum eSortOrder As Integer
      eNone = 0
      eCheckInDateAsc = 1
      eCheckInDateDesc = 2
      eNameAsc = 3
      eNameDesc = 4
    End Enum

    Public Property FullName As String
      Get
        ' The getter returns an empty string for an unset name.
        If m_szUserFullName Is Nothing Then
          Return String.Empty
        Else
          Return m_szUserFullName
        End If
      End Get
      Set(value As String)
        m_szUserFullName = value
      End Set
    End Property

    ''' <summary>
    ''' Returns an empty string when there are no bytes, and also when encoding throws, because the
    ''' exception is swallowed.
    ''' </summary>
    Public ReadOnly Property PhotoBase64 As String
      Get
        Dim szResult As String = String.Empty
        If m_arrPhotoBytes IsNot Nothing AndAlso m_arrPhotoBytes.Length > 0 Then
          Try
            szResult = Convert.ToBase64String(m_arrPhotoBytes)
          Catch ex As Exception
          End Try
        End If
        Return szResult
      End Get
    End Property

    ''' <summary>
    ''' Reads never return Nothing: an unset id comes back as an empty string, so callers can
    ''' compare it without a null check.
    ''' </summary>
    Public Property UserId As String
      Get
        If m_szUserId Is Nothing Then
          Return String.Empty
        Else
          Return m_szUserId
        End If
      End Get
      Set(value As String)
        m_szUserId = value
      End Set
    End Property

    ''' <summary>
    ''' Follows the same empty-string rule as UserId.
    ''' </summary>
    Public Property LocationID As String
      Get
        If m_szLocationID Is Nothing Then
          Return String.Empty
        Else
          Return m_szLocationID
        End If
      End Get
      Set(value As String)
        m_szLocationID = value
      End Set
    End Property

    Public Property SortOrder As eSortOrder
      Get
        Return m_eSortOrder
      End Get
      Set(value As eSortOrder)
        m_eSortOrder = value
      End Set
    End Property

    ''' <summary>
    ''' Implementing IComparer lets an instance with SortOrder set be passed to Array.Sort or
    ''' ArrayList.Sort. It returns a negative value, zero or a positive value as x sorts before,
    ''' with or after y.
    ''' </summary>
    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
      ' TypeOf is False for Nothing, so a Nothing entry in the collection being sorted throws
      ' ArgumentException here.
      If Not (TypeOf x Is cPepperCheckinRec And TypeOf y Is cPepperCheckinRec) Then
        Throw New ArgumentException("Objects to compare must be of type 'cPepperCheckinRec'")
      End If

      Dim iResult As Integer
      Dim objX As cPepperCheckinRec = CType(x, cPepperCheckinRec)
      Dim objY As cPepperCheckinRec = CType(y, cPepperCheckinRec)

      Select Case m_eSortOrder
        Case eSortOrder.eCheckInDateAsc
          ' The comparer's own SortOrder decides the order, not that of the records being sorted.
          ' Here x is compared against y, so the earliest created record sorts first. For example, a
          ' check-in created at 09:40 comes before one created at 10:05.
          iResult = objX.m_dtCreated.Ticks.CompareTo(objY.m_dtCreated.Ticks)
        Case eSortOrder.eCheckInDateDesc
          ' Here y is compared against x, so records created later sort first.
          iResult = objY.m_dtCreated.Ticks.CompareTo(objX.m_dtCreated.Ticks)
        Case eSortOrder.eNameAsc
          ' This reads FullName, so an unset name compares as an empty string.
          ' String.CompareTo is culture-sensitive.
          iResult = objX.FullName.CompareTo(objY.FullName)
        Case eSortOrder.eNameDesc
          iResult = objY.FullName.CompareTo(objX.FullName)
        ' eNone lands here and sorts exactly like eNameDesc.
        Case Else
          iResult = objY.FullName.CompareTo(objX.FullName)
      End Select

      Return iResult
    End Function
  End Class
#End Region

#Region "cPepperAwardRec"
  ''' <summary>
  ''' DecodeJSON fills this record: the progress values go to m_iLimit, m_iAvailable, m_iCurrent and
  ''' m_iRemainder, and the redemption values go to the type, cost, multi and token members.
  ''' </summary>
  Public Class cPepperAwardRec
    Public m_szID As String
    Public m_szTenantID As String
    Public m_szUserID As String
    Public m_szPerkID As String
    Public m_szType As String
    Public m_szTitle As String
    Public m_iAvailable As Integer
    Public m_iCurrent As Integer
    Public m_iLimit As Integer
    Public m_iRemainder As Integer
    Public m_szRedemptionType As String
    Public m_szRedemptionToken As String
    Public m_szState As String
    Public m_iPriority As Integer
    Public m_iCost As Integer
    Public m_bMulti As Boolean
    Public m_bAutoApply As Boolean
  End Class
#End Region

#Region "cPepperLocation"
  Public Class cPepperLocation

    Public m_szLocation As String
    Public m_szDescription As String

  End Class
#End Region

#Region "cGetPepperUserDetailResult"
  ''' <summary>
  ''' Only the error members have initial values; the rest keep language defaults (Nothing, 0,
  ''' False, Date.MinValue) until they are filled.
  ''' </summary>
  Public Class cGetPepperUserDetailResult
    Public m_bError As Boolean = False
    Public m_szError As String = String.Empty
    Public m_szID As String
    Public m_szFirstName As String
    Public m_szLastName As String
    Public m_szFullName As String
    Public m_szState As String
    Public m_szTenantID As String
    Public m_arrFavoriteLocations() As cPepperLocation
    Public m_dBalance As Double
    Public m_lPoints As Long
    Public m_bSubScribed As Boolean
    Public m_bBalance As Double
    Public m_bIsRegisteredForPushNotifications As Boolean
    Public m_bReviewCandidate As Boolean
    Public m_bHasPhoto As Boolean
    Public m_dtCreated As Date
    Public m_bHasPaymentCard As Boolean
    Public m_bDemo As Boolean
    Public m_szTokensActivation As String
    Public m_arrAwards() As cPepperAwardRec

  End Class
#End Region

#Region "cGetPepperUserRewardsResult"
  ''' <summary>
  ''' m_arrAwards is Nothing until DecodeJSON has decoded at least one award.
  ''' </summary>
  Public Class cGetPepperUserRewardsResult
    Public m_bError As Boolean = False
    Public m_szError As String = String.Empty
    Public m_arrAwards() As cPepperAwardRec

    ''' <summary>
    ''' Parses szData and rebuilds m_arrAwards with one entry per element of the awards array, in
    ''' array order. When awards is missing or empty, the array is left exactly as it was. A later
    ''' call that finds awards replaces the entries and resizes the array to the new count.
    ''' </summary>
    Public Sub DecodeJSON(szData As String)
      Dim objSR As New cSimpleJSONRead(szData)
      Dim objField As cSimpleJSONRead.cFieldRec
      Dim x As Integer

      objField = objSR.GetValue("awards")
      If Not objField Is Nothing Then
        ' m_iMaxArray is the highest index, so -1 means an empty array; three awards give 2, and
        ' the loop runs for x = 0, 1 and 2.
        If objField.m_iMaxArray > -1 Then
          ' VB evaluates the For limit once on entry, so reusing objField for each element lookup
          ' below does not change how many times the loop runs.
          For x = 0 To objField.m_iMaxArray
            ' The array grows one slot per award and keeps earlier entries, so after the loop its
            ' length is m_iMaxArray + 1.
            ReDim Preserve m_arrAwards(x)
            m_arrAwards(x) = New cPepperAwardRec

            ' Each lookup takes the array name, the element index and a key, with dotted keys such
            ' as progress.limit passed as written; a missing key leaves that member of the award
            ' at its default.
            objField = objSR.GetValue("awards", x, "_id")
            If Not objField Is Nothing Then m_arrAwards(x).m_szID = objField.StringValue

            objField = objSR.GetValue("awards", x, "userid")
            If Not objField Is Nothing Then m_arrAwards(x).m_szUserID = objField.StringValue

            ' tenantId is the only camel-cased key in this list.
            objField = objSR.GetValue("awards", x, "tenantId")
            If Not objField Is Nothing Then m_arrAwards(x).m_szTenantID = objField.StringValue

            objField = objSR.GetValue("awards", x, "perkid")
            If Not objField Is Nothing Then m_arrAwards(x).m_szPerkID = objField.StringValue

            objField = objSR.GetValue("awards", x, "type")
            If Not objField Is Nothing Then m_arrAwards(x).m_szType = objField.StringValue

            objField = objSR.GetValue("awards", x, "title")
            If Not objField Is Nothing Then m_arrAwards(x).m_szTitle = objField.StringValue

            objField = objSR.GetValue("awards", x, "progress.limit")
            If Not objField Is Nothing Then m_arrAwards(x).m_iLimit = objField.IntValue

            objField = objSR.GetValue("awards", x, "progress.available")
            If Not objField Is Nothing Then m_arrAwards(x).m_iAvailable = objField.IntValue

            objField = objSR.GetValue("awards", x, "progress.current")
            If Not objField Is Nothing Then m_arrAwards(x).m_iCurrent = objField.IntValue

            objField = objSR.GetValue("awards", x, "progress.remainder")
            If Not objField Is Nothing Then m_arrAwards(x).m_iRemainder = objField.IntValue

            objField = objSR.GetValue("awards", x, "priority")
            If Not objField Is Nothing Then m_arrAwards(x).m_iPriority = objField.IntValue

            objField = objSR.GetValue("awards", x, "state")
            If Not objField Is Nothing Then m_arrAwards(x).m_szState = objField.StringValue

            objField = objSR.GetValue("awards", x, "redemption.type")
            If Not objField Is Nothing Then m_arrAwards(x).m_szRedemptionType = objField.StringValue

            objField = objSR.GetValue("awards", x, "redemption.cost")
            If Not objField Is Nothing Then m_arrAwards(x).m_iCost = objField.IntValue

            objField = objSR.GetValue("awards", x, "redemption.multi")
            If Not objField Is Nothing Then m_arrAwards(x).m_bMulti = objField.BoolValue

            objField = objSR.GetValue("awards", x, "redemption.token")
            If Not objField Is Nothing Then m_arrAwards(x).m_szRedemptionToken = objField.StringValue

            objField = objSR.GetValue("awards", x, "auto")
            If Not objField Is Nothing Then m_arrAwards(x).m_bAutoApply = objField.BoolValue

          Next
        End If
      End If


    End Sub

  End Class
#End Region

#Region "cMakePepperTransPostDataResult"
  ''' <summary>
  ''' m_bError defaults to False and m_szData to an empty string, so a result whose build failed
  ''' still carries a non-Nothing string.
  ''' </summary>
  Private Class cMakePepperTransPostDataResult
    Public m_bError As Boolean
    Public m_szError As String = String.Empty

    Public m_szData As String = String.Empty
  End Class
#End Region

#Region "cPepperEndTransactionDetailsResult"
  Public Class cPepperEndTransactionDetailsResult
    Public m_bError As Boolean = False
    Public m_szError As String = String.Empty
  End Class
#End Region

#Region "New cPepperRequests Class for Processing Orders from POS Link"
  Partial Public Class cPosLinkOrder

#Region "Declarations"
    Private m_szOrderID As String  'This will be filled with order token data when sending an order to the web for the first time when web sends the ToString of its track index as booking id .ie t_2_62. When web receive an order from pepper its actually used to store a pepper order id from Pepper
    Private m_szTableBookingid As String
    Private m_szTableRef As String
    Private m_szDeviceID As String
    Private m_szibsOrderID As String
    Private m_szPinCode As String
    Private m_ePrintOption As ePrintOption
    Private m_iPrinterNo As Integer
    Private m_szPrintText As String = String.Empty
    Private m_szPassPhrase As String
    Private m_szUserID As String
    Private m_szUserName As String
    ''' <summary>
    ''' These two fields start as empty strings rather than Nothing.
    ''' </summary>
    Private m_szLocationID As String = String.Empty
    Private m_szIntegratorID As String = String.Empty
    Private m_iTerminalNo As Integer = 0
    Private m_lClerkId As Long
    Private m_bisOpen As Boolean
    Private m_bIsTraining As Boolean
    Private m_bServiceChargeRemoved As Boolean
    Private m_bForceSubTotal As Boolean
    Private m_bAddWalkInBooking As Boolean
    Private m_eRemoveServiceChargeStatus As eRemoveServiceChargeStatus
    Private m_bIsRefund As Boolean
    Private m_eOrderType As cStockNetConnection.enumOrderType
    Public m_arrItems() As cPosLinkOrderItem
    Public m_arrVoucherItems() As cPosLinkVoucherItem
    Public m_arrReceiptTextItems() As cPosLinkReceiptTextItem
    Public m_arrKPTextItems() As cPosLinkReceiptTextItem
    Private m_iTransPos As Integer
    Private m_bCalcSubTotalAdjustments As Boolean
    Private m_bCalcSubTotalAdjustmentsFieldSpecified As Boolean
    Private m_eOrderStatus As cKioskOrders.cKioskOrdersRec.eStatusCode
    Private m_szWebOrderDisplayNo As String
    Private m_szWebOrderPhone As String
    Private m_dtWebOrderCollectionTimeFrom As Date
    Private m_dtWebOrderCollectionTimeTo As Date
    Private m_szWebOrderName As String
    Private m_eWebOrderType As cTransaction.eNumWebOrderType
    Private m_bHasWebOrderType As Boolean
    Private m_bTrackInfoInJSON As Boolean = False
    Private m_iPosLocation As Integer
    Private m_szDeliveryLocation As String
    Private m_dMinCookingTimeMins As Double
    Private m_bConfirmOnPos As Boolean
    Private m_iCovers As Integer
    Private m_lTrackOffset As Long
    Private m_iSeatingArea As Integer
    Private m_eTrackType As cTransaction.eTrackType
#End Region

#Region "HasPepperCustomer"
    ''' <summary>
    ''' Is there a pepper customer on the transaction?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property HasPepperCustomer As Boolean
      Get
        ' Only top-level lines are scanned, not condiments. The first ePepperCustomer line ends
        ' the search with True, and an order with no items gives False.
        If m_arrItems IsNot Nothing Then
          For Each objItem As cPosLinkOrderItem In m_arrItems
            If objItem.m_eLineType = cTransItem.eLineTypes.ePepperCustomer Then
              Return True
            End If
          Next
        End If
        Return False
      End Get
    End Property
#End Region

#Region "ClerkId"
    Public Property ClerkId As Long
      Get
        Return m_lClerkId
      End Get
      Set(value As Long)
        m_lClerkId = value
      End Set
    End Property
#End Region

#Region "Find Item within an order"
    ''' <summary>
    ''' Find an item within an order
    ''' </summary>
    ''' <param name="eLineType"></param>
    ''' <param name="lOffset"></param>
    ''' <param name="iQty"></param>
    ''' <param name="dValue"></param>
    ''' <param name="arrIgnoreKeys"></param>
    ''' <param name="bIsCondiment"></param>
    ''' <param name="arrPLUDiscRec"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindItem(eLineType As cTransItem.eLineTypes, lOffset As Long, iQty As Integer, dValue As Double, arrIgnoreKeys As Hashtable, bIsCondiment As Boolean, arrPLUDiscRec() As cReportingPlusDiscRec) As cPosLinkOrderItem
      ' Returns the first undeleted, refundable line that matches the given line type, offset,
      ' quantity and value, skipping any line whose m_lPepperLineID is a key in arrIgnoreKeys, and
      ' returns Nothing when none match. Adding a returned line's id to arrIgnoreKeys makes a
      ' later call with the same arguments return the next identical line.
      If m_arrItems IsNot Nothing Then
        For Each objItem As cPosLinkOrderItem In m_arrItems
          ' A parent line must pass the deleted and refundable checks before either its condiments
          ' or the parent itself is considered.
          If objItem IsNot Nothing AndAlso Not objItem.m_bDeleted AndAlso objItem.ItemCanBeRefunded Then
            Dim bIgnore As Boolean

            ' With bIsCondiment set, a parent's condiments are tried before the parent itself, so
            ' a matching condiment wins over a matching parent of the same shape. The parent is
            ' still tested afterwards if no condiment matches.
            If bIsCondiment AndAlso objItem.m_arrCondiments IsNot Nothing Then
              For Each objCondiment As cPosLinkOrderItem In objItem.m_arrCondiments
                If arrIgnoreKeys IsNot Nothing Then
                  If arrIgnoreKeys.ContainsKey(objCondiment.m_lPepperLineID) Then
                    bIgnore = True
                  Else
                    bIgnore = False
                  End If
                Else
                  bIgnore = False
                End If

                ' Both values are rounded to two places before comparing, so 2.499 and 2.5 both
                ' give 2.5 and match. Condiments are matched on offset, line type, quantity and
                ' value only.
                If Not bIgnore AndAlso objCondiment.m_lOffset = lOffset AndAlso objCondiment.m_eLineType = eLineType AndAlso objCondiment.m_iQuantity = iQty AndAlso Math.Round(objCondiment.m_dTotalValue, 2) = Math.Round(dValue, 2) Then
                  Return objCondiment
                End If
              Next
            End If

            If arrIgnoreKeys IsNot Nothing Then
              If arrIgnoreKeys.ContainsKey(objItem.m_lPepperLineID) Then
                bIgnore = True
              Else
                bIgnore = False
              End If
            Else
              bIgnore = False
            End If

            If Not bIgnore Then
              Select Case eLineType
                ' A service charge matches on line type and rounded value alone; offset, quantity
                ' and the discount records are not checked.
                Case cTransItem.eLineTypes.eServiceCharge
                  If objItem.m_eLineType = eLineType AndAlso Math.Round(objItem.m_dTotalValue, 2) = Math.Round(dValue, 2) Then
                    Return objItem
                  End If
                Case Else
                  If objItem.m_lOffset = lOffset AndAlso objItem.m_eLineType = eLineType AndAlso objItem.m_iQuantity = iQty AndAlso Math.Round(objItem.m_dTotalValue, 2) = Math.Round(dValue, 2) Then
                    Dim bNoMatch As Boolean = False
                    ' When discount records are supplied, FindAdjustment must find every record on
                    ' the line by adjustment number and value, and a line without adjustment
                    ' totals never matches. A Nothing arrPLUDiscRec skips this check, while an
                    ' empty array passes it.
                    If arrPLUDiscRec IsNot Nothing Then
                      If objItem.m_arrAdjTotals Is Nothing Then
                        bNoMatch = True
                      Else
                        For Each objDisc As cReportingPlusDiscRec In arrPLUDiscRec
                          If objItem.FindAdjustment(objDisc.m_lAdjustmentNo, objDisc.m_dTotalValue) Is Nothing Then
                            bNoMatch = True
                          End If
                        Next
                      End If
                    End If

                    If Not bNoMatch Then
                      Return objItem
                    End If
                  End If
              End Select
            End If
          End If
        Next
      End If

      Return Nothing
    End Function
#End Region

#Region "Properties"
    Public Property OrderType As cStockNetConnection.enumOrderType
      Get
        Return m_eOrderType
      End Get
      Set(value As cStockNetConnection.enumOrderType)
        m_eOrderType = value
      End Set
    End Property

    Public Property IsOpen As Boolean
      Get
        Return m_bisOpen
      End Get
      Set(value As Boolean)
        m_bisOpen = value
      End Set
    End Property

    Public Property IsTraining As Boolean
      Get
        Return m_bIsTraining
      End Get
      Set(value As Boolean)
        m_bIsTraining = value
      End Set
    End Property

    ''' <summary>
    ''' A Nothing assigned here reads back as an empty string.
    ''' </summary>
    Public Property IntegratorId As String
      Get
        If m_szIntegratorID Is Nothing Then
          Return String.Empty
        Else
          Return m_szIntegratorID
        End If
      End Get
      Set(value As String)
        m_szIntegratorID = value
      End Set
    End Property

    Public Property ServiceChargeRemoved As Boolean
      Get
        Return m_bServiceChargeRemoved
      End Get
      Set(value As Boolean)
        m_bServiceChargeRemoved = value
      End Set
    End Property

    Public Property ForceSubTotal As Boolean
      Get
        Return m_bForceSubTotal
      End Get
      Set(value As Boolean)
        m_bForceSubTotal = value
      End Set
    End Property

    Public Property AddWalkInBooking As Boolean
      Get
        Return m_bAddWalkInBooking
      End Get
      Set(value As Boolean)
        m_bAddWalkInBooking = value
      End Set
    End Property

    Public Property ServiceChargeRemovedStatus As eRemoveServiceChargeStatus
      Get
        Return m_eRemoveServiceChargeStatus
      End Get
      Set(value As eRemoveServiceChargeStatus)
        m_eRemoveServiceChargeStatus = value
      End Set
    End Property

    Public Property IsRefund As Boolean
      Get
        Return m_bIsRefund
      End Get
      Set(value As Boolean)
        m_bIsRefund = value
      End Set
    End Property
#End Region

#Region "GetAdjustmentKeys"
    ''' <summary>
    ''' Collects the line keys of PLU lines, and of PLU condiments under them, that carry an
    ''' adjustment total whose Key equals szAdjLineKey. A parent and each of its condiments are
    ''' tested independently, so a condiment's key can be returned without its parent's, and
    ''' condiments under non-PLU lines are never examined. Keys come back parent first, then its
    ''' condiments, in array order; an order without items gives an empty list.
    ''' </summary>
    Public Function GetAdjustmentKeys(szAdjLineKey As String) As ArrayList
      Dim arrKeys As New ArrayList

      If m_arrItems Is Nothing Then Return arrKeys

      For Each objItem As cPosLinkOrderItem In m_arrItems
        If objItem.m_eLineType = cTransItem.eLineTypes.ePLU Then
          Dim bFound As Boolean = False
          If objItem.m_arrAdjTotals IsNot Nothing Then
            For Each objAdj As cPosLinkAdjustmentTotal In objItem.m_arrAdjTotals
              If objAdj.Key = szAdjLineKey Then
                bFound = True
                ' Exit For stops at the first matching total, so a line holding several totals
                ' with the same key is still listed once.
                Exit For
              End If
            Next
          End If

          If bFound Then
            arrKeys.Add(objItem.m_szLineKey)
          End If

          If objItem.m_arrCondiments IsNot Nothing AndAlso objItem.m_arrCondiments.Length > 0 Then
            For Each objCondiment As cPosLinkOrderItem In objItem.m_arrCondiments
              If objCondiment.m_eLineType = cTransItem.eLineTypes.ePLU Then
                bFound = False
                If objCondiment.m_arrAdjTotals IsNot Nothing Then
                  For Each objAdj As cPosLinkAdjustmentTotal In objCondiment.m_arrAdjTotals
                    If objAdj.Key = szAdjLineKey Then
                      bFound = True
                      Exit For
                    End If
                  Next
                End If

                If bFound Then
                  arrKeys.Add(objCondiment.m_szLineKey)
                End If
              End If
            Next
          End If
        End If
      Next

      Return arrKeys
    End Function
#End Region

#Region "Add Items"
    ''' <summary>
    ''' Appends at the end by growing the array one slot with ReDim Preserve, which copies all
    ''' existing entries on each call; the item is stored as given, including Nothing.
    ''' </summary>
    Public Sub AddItem(objItem As cPosLinkOrderItem)
      Dim iPos As Integer
      If m_arrItems Is Nothing Then
        iPos = 0
      Else
        iPos = m_arrItems.Length
      End If
      ReDim Preserve m_arrItems(iPos)
      m_arrItems(iPos) = objItem
    End Sub

    ''' <summary>
    ''' Uses the same one-slot growth as AddItem, for voucher lines.
    ''' </summary>
    Public Sub AddVoucherItem(objItem As cPosLinkVoucherItem)
      Dim iPos As Integer
      If m_arrVoucherItems Is Nothing Then
        iPos = 0
      Else
        iPos = m_arrVoucherItems.Length
      End If
      ReDim Preserve m_arrVoucherItems(iPos)
      m_arrVoucherItems(iPos) = objItem
    End Sub

    ''' <summary>
    ''' Uses the same one-slot growth as AddItem, for receipt text lines.
    ''' </summary>
    Public Sub AddReceiptText(objItem As cPosLinkReceiptTextItem)
      Dim iPos As Integer
      If m_arrReceiptTextItems Is Nothing Then
        iPos = 0
      Else
        iPos = m_arrReceiptTextItems.Length
      End If
      ReDim Preserve m_arrReceiptTextItems(iPos)
      m_arrReceiptTextItems(iPos) = objItem
    End Sub
#End Region

  End Class
#End Region

End Class
