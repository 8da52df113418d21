' Talks to a remote promotions service for a point-of-sale terminal: it redeems coupon codes
' against the current bill, then commits, voids or updates the redemption, uploads menu data and
' reads service information. Each call builds its JSON body by hand from the nested result
' classes, sends it through one shared web request object with a Basic authorization header made
' from the store ID and password, and decodes the reply or its error text. Init must run first,
' because it sets the base URL, the credentials and the web request object that every call uses.
' Redeem can first fetch missing store credentials through an OAuth token and save them to the
' interface record.
Imports EposDatabase
Imports System.Threading
Imports System.Net

Public Class cFishBowlRequests
    Implements IDisposable

    Private m_objThisEcr As cECRRec
    Private m_szAppPath As String
    Private m_szBaseURL As String
    Private m_szStoreID As String
    Private m_szPassword As String
    ''' <summary>
    ''' Request timeout in seconds, passed to the web request object; Init turns a value of 0 into
    ''' 10.
    ''' </summary>
    Private m_iTimeOut As Integer
    Private m_szLocation As String
    Private m_szCompanyCode As String
    Private m_bKeepAliveService As Boolean
    Private m_bSendChunked As Boolean
    ''' <summary>
    ''' Version string handed to the web request object when Init creates it.
    ''' </summary>
    Private m_szVersionString As String = String.Empty
    Private m_objWebRequests As EposWebComms.cWebRequest = Nothing 'to get fresh req, req should be null, and dispose of the old req
    ''' <summary>
    ''' Cache of adjustment lookups keyed by the upper-cased code, so each code goes to the loyalty
    ''' service at most once per instance as long as its first lookup succeeds.
    ''' </summary>
    Private m_arrAdjustmentCodes As New Hashtable

#Region "Result Classes"

    ''' <summary>
    ''' One bill line as the service sees it, built from a transaction item for a redeem request or
    ''' decoded from the eligible items of a selectable promotion.
    ''' </summary>
    Public Class cBillLineItem
        ' Item Id from menu data passed during
        ' menu provisioning
        Public m_iItemId As Long
        ' Quantity of this item to be added
        Public m_dQuantity As Decimal
        ' dollar amount for this item added
        Public m_dAmount As Decimal
        ' Item name
        Public m_szItemName As String
        ' Modifiers can be selected or not
        Public m_bSelected As Boolean
        ' Is this a valid Modifier?
        Public m_bMatchedPOS As Boolean
        ' Is this a combo
        Public m_bISCombo As Boolean
        ' set to parent item id if this is modifier
        Public m_iParentItemId As Integer
        Public m_objTransItem As cTransItem
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Copies the item's offset, quantity, total value and description, and keeps the
        ''' transaction item itself so Redeem can later hand it back as an item that receives the
        ''' adjustment.
        ''' </summary>
        Public Sub InitFromItem(objTransItem As cTransItem)
            m_iItemId = objTransItem.Offset
            m_dQuantity = objTransItem.Quantity
            m_dAmount = objTransItem.TotalValue
            m_szItemName = objTransItem.Description
            m_objTransItem = objTransItem
        End Sub
        ''' <summary>
        ''' Renders one line as a JSON object with no trailing comma; cFishBowlBill.JSONString puts
        ''' the commas between lines. The amount is formatted to two decimals, so 4.5 is sent as
        ''' 4.50.
        ''' </summary>
        ReadOnly Property JSONString() As String
            Get
                Dim szSeperator As String = vbLf
                Dim szText As String = String.Empty
                szText &= "{" & szSeperator
                szText &= cUtilities.AddJSONField("itemId", m_iItemId, False, True) & szSeperator
                szText &= cUtilities.AddJSONField("quantity", m_dQuantity, False, True) & szSeperator
                szText &= cUtilities.AddJSONField("amount", cUtilities.FormatNumber(System.Convert.ToDouble(m_dAmount), 2), False, True) & szSeperator
                ' A parent item ID is written only when it is positive, so top-level items carry
                ' no parentItemId field.
                If m_iParentItemId > 0 Then
                    szText &= cUtilities.AddJSONField("parentItemId", m_iParentItemId, False, True) & szSeperator
                End If
                szText &= cUtilities.AddJSONField("itemName", m_szItemName, True, True) & szSeperator
                szText &= cUtilities.AddJSONField("selected", m_bSelected, False, True) & szSeperator
                szText &= cUtilities.AddJSONField("matchedPOS", m_bMatchedPOS, False, True) & szSeperator
                ' This is the last field in the object, and the only one given False as the final
                ' argument, before the closing brace.
                szText &= cUtilities.AddJSONField("isCombo", m_bISCombo, False, False) & szSeperator
                szText &= "}" & szSeperator
                Return szText
            End Get
        End Property

    End Class

    Public Class cOutCome

        ''' <summary>
        ''' Outcome codes returned in a redemption. Redeem treats 201, 202, 203 and 204 as no
        ''' failure, 102 as a plain failure, and every other value, 0 included, as a failure that a
        ''' manager override may clear.
        ''' </summary>
        Public Enum eOutComeID
            eUnknownFailure = 0
            eRestrictionDate = 1
            eRestrictionTime = 2
            eRestrictionStore = 3
            eRestrictionCount = 5
            eRestrictionPurchase = 7
            eRestrictionWeekday = 8
            eRestrictionExclusive = 14
            eRestrictionOnePerCheck = 15
            eInvalidCouponCode = 102
            eMinimumPurchaseAmount = 103
            eZeroDiscount = 104
            eOfferCancelled = 105
            eOfferDeleted = 106
            eOfferExpired = 107
            eOfferInactive = 108
            eNoStartDate = 109
            eNoSentDate = 110
            eMultiplePromotionsMaxCount = 111
            eRestrictionManagerOverride = 112
            eRedemptionAuthorizedExpired = 113
            eSuccess = 201
            eManagerOverride = 202
            eSuccessNonDiscount = 203
            eRedemptionAuthorized = 204
            eSelectablePromotion1 = 205
            eSelectablePromotion2 = 306
        End Enum

        Private m_szObjectID As String
        Public Property ObjectID As String
            Get
                If m_szObjectID Is Nothing Then Return String.Empty
                Return m_szObjectID
            End Get
            Set(value As String)
                m_szObjectID = value
            End Set
        End Property
        Public m_eID As eOutComeID
        Public m_szName As String
        Public m_szMessage As String
        ''' <summary>
        ''' Reads id, name and message under the path held in the object ID. If the id cannot be
        ''' read as an integer, the outcome becomes eUnknownFailure instead of raising an exception.
        ''' </summary>
        Public Sub Decode(objDecoder As cSimpleJSONRead)
            Try
                m_eID = objDecoder.GetInteger(m_szObjectID & ".id")
            Catch ex As Exception
                m_eID = eOutComeID.eUnknownFailure
            End Try
            m_szName = objDecoder.GetString(m_szObjectID & ".name")
            m_szMessage = objDecoder.GetString(m_szObjectID & ".message")
        End Sub
        ''' <summary>
        ''' Returns an empty string, and adds no comma, unless the object ID is set and the id is
        ''' above eUnknownFailure, so an undecoded or failed outcome is left out of the parent JSON.
        ''' </summary>
        Public Function JSONString(bWantComma As Boolean) As String
            Dim szSeperator As String = vbLf
            JSONString = String.Empty
            If (m_szObjectID IsNot Nothing) Then
                If m_szObjectID.Length > 0 AndAlso m_eID > eOutComeID.eUnknownFailure Then
                    JSONString &= """" & m_szObjectID & """: "
                    JSONString &= "{" & szSeperator
                    JSONString &= cUtilities.AddJSONField("id", m_eID, True, True) & szSeperator
                    JSONString &= cUtilities.AddJSONField("name", m_szName, True, True) & szSeperator
                    JSONString &= cUtilities.AddJSONField("message", m_szMessage, True, False) & szSeperator
                    JSONString &= "}" & szSeperator
                End If
            End If
            If JSONString.Length > 0 Then
                If bWantComma Then JSONString &= ","
            End If
        End Function
        Public Sub New(szObjectID As String)
            m_szObjectID = szObjectID
        End Sub
    End Class

    ''' <summary>
    ''' A promotion that offers a choice of items: the bill lines it may apply to, how many may be
    ''' picked, and a group name.
    ''' </summary>
    Public Class cSelectablePromotion
        Private m_szObjectID As String
        Public Property ObjectID As String
            Get
                If m_szObjectID Is Nothing Then Return String.Empty
                Return m_szObjectID
            End Get
            Set(value As String)
                m_szObjectID = value
            End Set
        End Property
        Public m_arrEligibleBillLineItems() As cBillLineItem
        Public m_iQuantity As Integer
        Public m_szGroup As String

        ''' <summary>
        ''' Reads the eligibleBillLineItems array under the object ID. m_iMaxArray is the last
        ''' index, so -1 means the array is empty.
        ''' </summary>
        Public Sub Decode(objDecoder As cSimpleJSONRead)
            Dim fldLineItems As cSimpleJSONRead.cFieldRec

            fldLineItems = objDecoder.GetValue(m_szObjectID & ".eligibleBillLineItems")
            If fldLineItems IsNot Nothing Then
                If fldLineItems.m_iMaxArray > -1 Then
                    Dim tmpCoupoun As cBillLineItem
                    For ii As Integer = 0 To fldLineItems.m_iMaxArray
                        tmpCoupoun = New cBillLineItem
                        tmpCoupoun.m_iItemId = objDecoder.GetInteger(m_szObjectID & ".eligibleBillLineItems", ii, "itemId")
                        tmpCoupoun.m_dQuantity = objDecoder.GetDouble(m_szObjectID & ".eligibleBillLineItems", ii, "quantity")
                        tmpCoupoun.m_dAmount = objDecoder.GetDouble(m_szObjectID & ".eligibleBillLineItems", ii, "amount")
                        tmpCoupoun.m_szItemName = objDecoder.GetString(m_szObjectID & ".eligibleBillLineItems", ii, "itemName")
                        tmpCoupoun.m_bSelected = objDecoder.GetBool(m_szObjectID & ".eligibleBillLineItems", ii, "selected")
                        tmpCoupoun.m_bMatchedPOS = objDecoder.GetBool(m_szObjectID & ".eligibleBillLineItems", ii, "matchedPOS")
                        tmpCoupoun.m_bISCombo = objDecoder.GetBool(m_szObjectID & ".eligibleBillLineItems", ii, "isCombo")
                        tmpCoupoun.m_iParentItemId = objDecoder.GetInteger(m_szObjectID & ".eligibleBillLineItems", ii, "parentItemId")
                        ' Only entries with a positive itemId are kept. With three entries whose
                        ' IDs are 5, 0 and 7, the array ends with two elements.
                        If tmpCoupoun.m_iItemId > 0 Then
                            Dim iPos As Integer
                            If m_arrEligibleBillLineItems Is Nothing Then
                                iPos = 0
                            Else
                                iPos = m_arrEligibleBillLineItems.Length
                            End If
                            ' The array grows by one slot per kept item, starting from Nothing. It
                            ' stays Nothing if no item qualifies, so callers must test for Nothing
                            ' before reading its length.
                            ReDim Preserve m_arrEligibleBillLineItems(iPos)
                            m_arrEligibleBillLineItems(iPos) = tmpCoupoun
                        End If
                    Next
                End If
            End If
            m_iQuantity = objDecoder.GetInteger(m_szObjectID & ".quantity")
            m_szGroup = objDecoder.GetString(m_szObjectID & ".group")
        End Sub
        Public Sub New(szObjectID As String)
            m_szObjectID = szObjectID
        End Sub
    End Class

    ''' <summary>
    ''' Holds only the numeric promotion ID, which Redeem uses as the adjustment code when the
    ''' redemption has no discount ID.
    ''' </summary>
    Public Class cPromotion
        Private m_szObjectID As String
        Public Property ObjectID As String
            Get
                If m_szObjectID Is Nothing Then Return String.Empty
                Return m_szObjectID
            End Get
            Set(value As String)
                m_szObjectID = value
            End Set
        End Property
        Public m_iID As Integer
        Public Sub Decode(objDecoder As cSimpleJSONRead)
            m_iID = objDecoder.GetInteger(m_szObjectID & ".id")
        End Sub
        Public Sub New(szObjectID As String)
            m_szObjectID = szObjectID
        End Sub
    End Class

    ''' <summary>
    ''' A redemption as returned by redeem and sent back to commit, void and update. The same object
    ''' is decoded from a reply and then serialized again.
    ''' </summary>
    Public Class cRedemption
        Private m_szObjectID As String
        Public Property ObjectID As String
            Get
                If m_szObjectID Is Nothing Then Return String.Empty
                Return m_szObjectID
            End Get
            Set(value As String)
                m_szObjectID = value
            End Set
        End Property
        Public m_szID As String
        Public m_dDiscountAmount As Decimal
        Public m_lDiscountId As Long
        Public m_szReceiptText As String
        ''' <summary>
        ''' The outcome starts under the key "outcome". Decode points it at the redemption's own
        ''' path while reading and then sets it back.
        ''' </summary>
        Public m_objOutCome As New cOutCome("outcome")
        Public Sub Decode(objDecoder As cSimpleJSONRead)
            If Me.ObjectID.Length > 0 Then
                m_objOutCome.ObjectID = m_szObjectID & ".outcome"
            Else
                m_objOutCome.ObjectID = "outcome"
            End If
            m_szID = objDecoder.GetString(m_szObjectID & ".id")
            ' The discount amount is read through GetDouble and stored as Decimal. A non-zero
            ' amount is what makes Redeem work out an adjustment number.
            m_dDiscountAmount = objDecoder.GetDouble(m_szObjectID & ".discountAmount")
            m_lDiscountId = objDecoder.GetLong(m_szObjectID & ".discountId")
            m_szReceiptText = objDecoder.GetString(m_szObjectID & ".receiptText")
            m_objOutCome.Decode(objDecoder)
            ' The outcome is written back under its own key inside the redemption object.
            m_objOutCome.ObjectID = "outcome"
        End Sub
        ReadOnly Property ReceiptText As String
            Get
                If m_szReceiptText Is Nothing Then Return String.Empty
                Return m_szReceiptText
            End Get
        End Property
        ''' <summary>
        ''' Nothing is emitted unless the object ID is set and an ID was decoded, so an empty
        ''' redemption adds nothing to the body, not even a comma.
        ''' </summary>
        Public Function JSONString(bWantComma As Boolean) As String
            Dim szSeperator As String = vbLf
            JSONString = String.Empty
            If (m_szObjectID IsNot Nothing) Then
                If m_szObjectID.Length > 0 AndAlso (m_szID IsNot Nothing) Then
                    JSONString &= """" & m_szObjectID & """: {" & szSeperator
                    JSONString &= cUtilities.AddJSONField("id", m_szID, True, True) & szSeperator
                    JSONString &= cUtilities.AddJSONField("discountAmount", m_dDiscountAmount, False, True) & szSeperator
                    ' discountId takes a trailing comma only when receiptText follows it, so the
                    ' object is well formed whether or not receipt text is present.
                    If ReceiptText.Length > 0 Then
                        JSONString &= cUtilities.AddJSONField("discountId", m_lDiscountId, False, True) & szSeperator
                        JSONString &= cUtilities.AddJSONField("receiptText", m_szReceiptText, True, False) & szSeperator
                    Else
                        JSONString &= cUtilities.AddJSONField("discountId", m_lDiscountId, False, False) & szSeperator
                    End If
                    Dim szOutCome As String = m_objOutCome.JSONString(False)
                    ' The outcome block is added with its own leading comma, and only when it
                    ' produced text, that is, when its id is above eUnknownFailure.
                    If szOutCome.Length > 0 Then JSONString &= ", " & szOutCome
                    JSONString &= "}" & szSeperator
                End If
            End If
            If JSONString.Length > 0 Then
                If bWantComma Then JSONString &= ","
            End If
        End Function
        Public Sub New(szObjectID As String)
            m_szObjectID = szObjectID
        End Sub
    End Class

    ''' <summary>
    ''' An override amount together with the redemption it applies to, sent inside the redeem
    ''' request.
    ''' </summary>
    Public Class cManagerOverride
        Private m_szObjectID As String
        Public Property ObjectID As String
            Get
                If m_szObjectID Is Nothing Then Return String.Empty
                Return m_szObjectID
            End Get
            Set(value As String)
                m_szObjectID = value
            End Set
        End Property
        Public m_dManagerOverrideValue As Decimal
        Public m_objredemption As New cRedemption("redemption")
        Public Function JSONString(bWantComma As Boolean) As String
            Dim szSeperator As String = vbLf
            JSONString = String.Empty
            If (m_szObjectID IsNot Nothing) Then
                ' Serialized only when the override value is non-zero. A zero value leaves the
                ' whole block and its comma out of the request.
                If (m_szObjectID.Length > 0 AndAlso m_dManagerOverrideValue <> 0) Then
                    JSONString &= """" & m_szObjectID & """: {" & szSeperator
                    JSONString &= cUtilities.AddJSONField("managerOverrideValue", m_dManagerOverrideValue, False, True) & szSeperator
                    ' The redemption follows the managerOverrideValue field, which already ends
                    ' with a comma. It is called without its own comma because it is the last
                    ' member of this object.
                    JSONString &= m_objredemption.JSONString(False)
                    JSONString &= "}" & szSeperator
                End If
            End If
            If JSONString.Length > 0 Then
                If bWantComma Then JSONString &= ","
            End If
        End Function
        Public Sub New(szObjectID As String)
            m_szObjectID = szObjectID
        End Sub
    End Class

    ''' <summary>
    ''' A staff member placed on the bill as server or manager. The object ID is the JSON key it is
    ''' written under.
    ''' </summary>
    Public Class cEmployee
        Public m_lClerkID As Long
        Public m_szDescription As String
        Private m_szObjectID As String
        Public Property ObjectID As String
            Get
                If m_szObjectID Is Nothing Then Return String.Empty
                Return m_szObjectID
            End Get
            Set(value As String)
                m_szObjectID = value
            End Set
        End Property
        Public Function JSONString(bWantComma As Boolean) As String
            Dim szSeperator As String = vbLf
            JSONString = String.Empty
            If (m_szObjectID IsNot Nothing) Then
                ' A clerk ID of 0 or less means there is no staff member, so nothing is written
                ' and the bill JSON skips the key.
                If m_szObjectID.Length > 0 AndAlso m_lClerkID > 0 Then
                    JSONString &= """" & m_szObjectID & """: {" & szSeperator
                    ' The clerk ID is converted to text before it is added.
                    JSONString &= cUtilities.AddJSONField("id", m_lClerkID.ToString, True, True) & szSeperator
                    JSONString &= cUtilities.AddJSONField("fullName", m_szDescription, True, False) & szSeperator
                    JSONString &= "}" & szSeperator
                End If
            End If
            If JSONString.Length > 0 Then
                If bWantComma Then JSONString &= ","
            End If
        End Function
        Public Sub New(szObjectID As String)
            m_szObjectID = szObjectID
        End Sub
    End Class

    ''' <summary>
    ''' The loyalty member on the request. It is written only when an ID has been set.
    ''' </summary>
    Public Class cMember
        Public m_szID As String
        Public m_szEmailAddress As String
        Public m_szDeviceID As String
        Private m_szObjectID As String
        Public Property ObjectID As String
            Get
                If m_szObjectID Is Nothing Then Return String.Empty
                Return m_szObjectID
            End Get
            Set(value As String)
                m_szObjectID = value
            End Set
        End Property
        Public Function JSONString(bWantComma As Boolean) As String
            Dim szSeperator As String = vbLf
            JSONString = String.Empty
            If (m_szObjectID IsNot Nothing) Then
                If m_szObjectID.Length > 0 AndAlso (m_szID IsNot Nothing) Then
                    JSONString &= """" & m_szObjectID & """: "
                    JSONString &= "{" & szSeperator
                    JSONString &= cUtilities.AddJSONField("id", m_szID, True, True) & szSeperator
                    JSONString &= cUtilities.AddJSONField("emailAddress", m_szEmailAddress, True, True) & szSeperator
                    JSONString &= cUtilities.AddJSONField("deviceId", m_szDeviceID, True, False) & szSeperator
                    JSONString &= "}" & szSeperator
                End If
            End If
            If JSONString.Length > 0 Then
                If bWantComma Then JSONString &= ","
            End If
        End Function
        Public Sub New(szObjectID As String)
            m_szObjectID = szObjectID
        End Sub
    End Class

    ''' <summary>
    ''' The bill sent with a redeem request. Init fills it from a transaction; the check number and
    ''' order type are set by the caller.
    ''' </summary>
    Public Class cFishBowlBill
        Public Enum eOrderTypeId
            eNONE = 0
            eDineIn = 1
            eCarryOut = 2
            eDelivery = 3
            eOnLineOrder = 4
        End Enum
        Public m_iCheckNumber As Integer
        Public m_objServer As New cEmployee("server")
        Public m_objManager As New cEmployee("manager")
        Public m_szTransactionDateTime As String
        Public m_szBusinessDate As String
        Public m_dTotal As Decimal
        Public m_eOrderTypeId As eOrderTypeId
        Public m_bStaffSelected As Boolean
        Public m_arrBillLineItems() As cBillLineItem
        ''' <summary>
        ''' Gathers the uncorrected normal lines, the current clerk as server, the sale total, and a
        ''' manager found from the override clerk ID. Passing a null transaction leaves the line
        ''' array and the total unset.
        ''' </summary>
        Public Sub Init(objTrans As cTransaction, ByRef objCurrentClerk As cClerkRec, lClerkOverride As Long)
            ' Both stamps are taken at call time: the transaction time from the clock, the
            ' business date from the terminal options.
            m_szTransactionDateTime = cUtilities.MakeJSONDateTime(Date.Now, True)
            m_szBusinessDate = cUtilities.MakeJSONDate(gblOptions.cThisECR.BusinessDate, True)

            Dim iPos As Integer
            Dim arrItems As ArrayList
            Dim objLineItem As cBillLineItem
            Dim objTransItem As cTransItem
            Dim objClerk As cClerkRec

            If objTrans IsNot Nothing Then
                ' Only normal, uncorrected lines are sent, and each one becomes a bill line that
                ' keeps a link to its transaction item.
                arrItems = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.eNormalItem)
                For Each objTransItem In arrItems
                    objLineItem = New cBillLineItem
                    objLineItem.InitFromItem(objTransItem)
                    If m_arrBillLineItems Is Nothing Then
                        iPos = 0
                    Else
                        iPos = m_arrBillLineItems.Length
                    End If
                    ReDim Preserve m_arrBillLineItems(iPos)
                    m_arrBillLineItems(iPos) = objLineItem
                Next
            End If
            If objCurrentClerk IsNot Nothing Then
                If objCurrentClerk.ClerkID > 0 Then
                    m_objServer.m_lClerkID = objCurrentClerk.ClerkID
                    m_objServer.m_szDescription = objCurrentClerk.Description
                End If
            End If

            If objTrans IsNot Nothing Then
                ' SaleTotal is called with both flags False. The total is then sent formatted to
                ' two decimals.
                m_dTotal = objTrans.SaleTotal(False, False)
            End If

            ' The manager is looked up in the clerk cache. If the override ID is not found, the
            ' manager stays empty and is left out of the JSON.
            If lClerkOverride > 0L Then
                objClerk = New cClerk().FindCache(lClerkOverride)
                If objClerk IsNot Nothing Then
                    m_objManager.m_lClerkID = objClerk.ClerkID
                    m_objManager.m_szDescription = objClerk.Description
                End If
            End If
        End Sub
        ''' <summary>
        ''' A bill object holding only the check number, used by update requests. The text is never
        ''' empty, so the comma flag alone decides whether a comma follows.
        ''' </summary>
        Public Function CheckNoJSONString(bWantComma As Boolean) As String
            Dim szSeperator As String = vbLf
            CheckNoJSONString = String.Empty
            CheckNoJSONString &= """bill"": {" & szSeperator
            CheckNoJSONString &= cUtilities.AddJSONField("checkNumber", m_iCheckNumber, False, False)
            CheckNoJSONString &= "}"
            If CheckNoJSONString.Length > 0 Then
                If bWantComma Then CheckNoJSONString &= ","
            End If
        End Function
        ''' <summary>
        ''' Writes the full bill object. Fields that may be missing (server, manager, order type)
        ''' carry their own trailing comma, and staffSelected is always the last scalar field.
        ''' </summary>
        Public Function JSONString(bWantComma As Boolean) As String
            JSONString = String.Empty
            JSONString &= """bill"": {"
            JSONString &= cUtilities.AddJSONField("checkNumber", m_iCheckNumber, False, True)
            ' Each employee adds its key and comma only when it has a clerk ID, so a bill without
            ' a manager simply has no manager key.
            JSONString &= m_objServer.JSONString(True)
            JSONString &= m_objManager.JSONString(True)
            JSONString &= cUtilities.AddJSONField("transactionDateTime", m_szTransactionDateTime, True, True)
            JSONString &= cUtilities.AddJSONField("businessDate", m_szBusinessDate, True, True)
            ' eNONE means no order type is sent.
            If m_eOrderTypeId <> eOrderTypeId.eNONE Then JSONString &= cUtilities.AddJSONField("orderTypeId", m_eOrderTypeId, False, True)
            JSONString &= cUtilities.AddJSONField("total", cUtilities.FormatNumber(Convert.ToDouble(m_dTotal), 2), False, True)
            JSONString &= cUtilities.AddJSONField("staffSelected", m_bStaffSelected, False, False)
            ' staffSelected has no trailing comma, so a separator is added before the array. With
            ' two lines the result is ", "billLineItems": [{...},{...}]", and with none the key is
            ' left out.
            If m_arrBillLineItems IsNot Nothing AndAlso m_arrBillLineItems.Length > 0 Then
                JSONString &= ", "
                JSONString &= """billLineItems"": ["
                For ii As Integer = 0 To m_arrBillLineItems.Length - 1
                    Dim objLineItem As cBillLineItem = m_arrBillLineItems(ii)
                    JSONString &= objLineItem.JSONString
                    If ii <> m_arrBillLineItems.Length - 1 Then JSONString &= ","
                Next
                JSONString &= "]"
            End If
            JSONString &= "}"
            If JSONString.Length > 0 Then
                If bWantComma Then JSONString &= ","
            End If
        End Function
        Public Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Result of the store credentials lookup. The store array stays Nothing when the service
    ''' returns no matching store.
    ''' </summary>
    Public Class cStoreCredentialsByBrandResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_arrStoreDetails() As cStoreCredentials
    End Class
    Public Class cStoreCredentials
        Public m_szPassword As String
        Public m_lStoreID As Long
        Public m_szStoreCode As String
        Public m_szStoreName As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The reply is a top-level array, so every path starts with "[n]."; for the third store,
        ''' the code is read from "[2].store.storecode".
        ''' </summary>
        Public Sub DecodeJSON(objDecoder As cSimpleJSONRead, iPos As Integer)
            Dim szPosn As String = "[" & iPos & "]."
            m_szPassword = objDecoder.GetString(szPosn & "password")
            m_szStoreCode = objDecoder.GetString(szPosn & "store.storecode")
            m_lStoreID = objDecoder.GetLong(szPosn & "store.storeid")
            m_szStoreName = objDecoder.GetString(szPosn & "store.storename")
        End Sub
    End Class

    ''' <summary>
    ''' One menu item for the menu upload, read from a database row.
    ''' </summary>
    Public Class cFishBowlMenu
        Public m_lMenuID As Long
        Public m_szItemName As String
        Public m_iMinorGroupId As Long
        Public m_iMajorGroupId As Integer
        Public Sub New()
        End Sub
        Public Sub InitFromDataBase(rst As cRecordset)
            m_lMenuID = rst.LongValue("PLUNo")
            m_szItemName = rst.StringValue("Description")
            m_iMinorGroupId = rst.LongValue("SalesGroupNo")
            ' The major group comes from the cached sales group record. When the sales group is
            ' not found it stays 0.
            Dim objSalesgroup As cSalesGroupRec = New cSalesGroups().FindCache(m_iMinorGroupId)
            If objSalesgroup IsNot Nothing Then
                m_iMajorGroupId = objSalesgroup.m_iMajorGroup
            End If
        End Sub
        ''' <summary>
        ''' Writes the item's name and minor and major group IDs. The caller asks for a comma on
        ''' every element except the last.
        ''' </summary>
        Public Function JSONString(bWantComma As Boolean) As String
            Dim szSeperator As String = vbLf
            JSONString = String.Empty
            JSONString &= "{" & szSeperator
            JSONString &= cUtilities.AddJSONField("itemName", m_szItemName, True, True) & szSeperator
            JSONString &= cUtilities.AddJSONField("minorGroupId", m_iMinorGroupId, False, True) & szSeperator
            JSONString &= cUtilities.AddJSONField("majorGroupId", m_iMajorGroupId, False, False) & szSeperator
            JSONString &= "}" & szSeperator
            If JSONString.Length > 0 Then
                If bWantComma Then JSONString &= ","
            End If
        End Function

    End Class

    ''' <summary>
    ''' A major group for the menu upload, read from a database row by its number and description.
    ''' </summary>
    Public Class cFishBowlMajorGroup
        Public m_lid As Long
        Public m_szName As String
        Public Sub New()
        End Sub
        Public Sub InitFromDataBase(rst As cRecordset)
            m_lid = rst.LongValue("MajorGroupNo")
            m_szName = rst.StringValue("Description")
        End Sub
        Public Function JSONString(bWantComma As Boolean) As String
            Dim szSeperator As String = vbLf
            JSONString = String.Empty
            JSONString &= "{" & szSeperator
            JSONString &= cUtilities.AddJSONField("majorGroupid", m_lid, False, True) & szSeperator
            JSONString &= cUtilities.AddJSONField("name", m_szName, True, False) & szSeperator
            JSONString &= "}" & szSeperator
            If JSONString.Length > 0 Then
                If bWantComma Then JSONString &= ","
            End If
        End Function
    End Class

    ''' <summary>
    ''' Result of a menu upload. Only the description and status code are filled, and only from an
    ''' error reply.
    ''' </summary>
    Public Class cSendMenuResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_szDescription As String
        Public m_iStatusCode As Integer
        Public Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' A minor group for the menu upload, taken from the sales group number and description.
    ''' </summary>
    Public Class cFishBowlMinorGroup
        Public m_lid As Long
        Public m_szName As String
        Public Sub New()
        End Sub
        Public Sub InitFromDataBase(rst As cRecordset)
            m_lid = rst.LongValue("SalesGroupNo")
            m_szName = rst.StringValue("Description")
        End Sub
        Public Function JSONString(bWantComma As Boolean) As String
            Dim szSeperator As String = vbLf
            JSONString = String.Empty
            JSONString &= "{" & szSeperator
            JSONString &= cUtilities.AddJSONField("minorGroupid", m_lid, False, True) & szSeperator
            JSONString &= cUtilities.AddJSONField("name", m_szName, True, False) & szSeperator
            JSONString &= "}" & szSeperator
            If JSONString.Length > 0 Then
                If bWantComma Then JSONString &= ","
            End If
        End Function
    End Class

    ''' <summary>
    ''' Sends one update request per redemption, either on the calling thread or on a new thread.
    ''' All replies are written into one shared result object.
    ''' </summary>
    Public Class cUpdateProc
        Private m_arrRedemptions As ArrayList
        Private m_objBill As cFishBowlBill
        Private m_dtTransDateTime As Date
        Private m_dtBusinessDate As Date

        Private m_objWebRequests As EposWebComms.cWebRequest
        Private m_szAuthString As String
        Private m_szURL As String
        ''' <summary>
        ''' The result returned by Start. Every reply or error overwrites its fields, so after
        ''' several redemptions it holds what came back last.
        ''' </summary>
        Private m_objRet As New cResult("result")

        Public Sub New(szURL As String, objWebRequests As EposWebComms.cWebRequest, szAuthString As String, arrRedemptions As ArrayList, objBill As cFishBowlBill, dtTransDateTime As Date, dtBusinessDate As Date)
            m_arrRedemptions = arrRedemptions
            m_objBill = objBill
            m_szURL = szURL
            m_dtTransDateTime = dtTransDateTime
            m_dtBusinessDate = dtBusinessDate
            m_objWebRequests = objWebRequests
            m_szAuthString = szAuthString
        End Sub
        ''' <summary>
        ''' On the threaded path, Start returns the result object straight away while the worker
        ''' thread is still filling it, so its fields may be unset when the caller reads them.
        ''' </summary>
        Public Function Start(bOnThread As Boolean) As cResult
            If bOnThread Then
                Dim objThread As New Thread(AddressOf DoWork)
                objThread.Start()
            Else
                DoWork()
            End If
            Return m_objRet
        End Function
        ''' <summary>
        ''' For each redemption it posts the redemption, the check number and both dates, then
        ''' decodes either the error body or the success body into the shared result.
        ''' </summary>
        Private Sub DoWork()
            Dim cRedeptions As cRedemption
            For Each cRedeptions In m_arrRedemptions
                Dim szRequest As String = String.Empty
                szRequest &= "{"
                ' The redemption and the check-number bill both add trailing commas, and
                ' businessDate, the last field, closes the object.
                szRequest &= cRedeptions.JSONString(True)
                szRequest &= m_objBill.CheckNoJSONString(True)
                szRequest &= cUtilities.AddJSONField("transactionDateTime", cUtilities.MakeJSONDateTime(m_dtTransDateTime, True), True, True)
                szRequest &= cUtilities.AddJSONField("businessDate", cUtilities.MakeJSONDateTime(m_dtBusinessDate, True), True, False)
                szRequest &= "}"
                Dim objHeaderInfo As New EposWebComms.cWebRequest.cHeaderInfo
                objHeaderInfo.AddHeader("Authorization", m_szAuthString)
                Dim objRequestResult As EposWebComms.cWebRequest.cWebRequestResult
                objRequestResult = m_objWebRequests.DoPostRequest(m_szURL, objHeaderInfo, szRequest, "application/json", "application/json")
                Dim Decoder As cSimpleJSONRead
                ' An error reply is decoded from the error text. Any other code is treated as
                ' success and decoded from the data.
                If objRequestResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                    Decoder = New cSimpleJSONRead(objRequestResult.m_szError)
                    DecodeError(Decoder, objRequestResult, m_objRet.m_szDescription, m_objRet.m_iStatusCode)
                Else
                    Decoder = New cSimpleJSONRead(objRequestResult.m_szData)
                    m_objRet.Decode(Decoder)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Error decoding for updates: the status comes from statusCode, or 9999 if it is missing;
        ''' the message is description, then error_msg, then the HTML title of the raw error, then
        ''' the raw error text.
        ''' </summary>
        Private Sub DecodeError(objDecoder As cSimpleJSONRead, ByRef objReqRes As EposWebComms.cWebRequest.cWebRequestResult, ByRef szErr As String, ByRef iErrCode As Integer)
            If objDecoder.GetString("statusCode").Length > 0 Then
                iErrCode = objDecoder.GetInteger("statusCode")
            Else
                iErrCode = 9999
            End If
            If objDecoder.GetString("description").Length > 0 Then
                szErr = objDecoder.GetString("description")
                Exit Sub
            End If
            If objDecoder.GetString("error_msg").Length > 0 Then
                szErr = objDecoder.GetString("error_msg")
                Exit Sub
            End If
            ' These fallbacks run only when the description passed in is still empty, so text left
            ' from an earlier reply is kept.
            If szErr.Length = 0 Then
                szErr = cUtilities.getHTTPElement("title", objReqRes.m_szError, False)
            End If
            If szErr.Length = 0 Then
                szErr = objReqRes.m_szError
            End If
        End Sub
    End Class

    ''' <summary>
    ''' The general status block of a reply. Decode reads it under the object ID, normally "result".
    ''' </summary>
    Public Class cResult
        Private m_szObjectID As String
        Public Property ObjectID As String
            Get
                If m_szObjectID Is Nothing Then Return String.Empty
                Return m_szObjectID
            End Get
            Set(value As String)
                m_szObjectID = value
            End Set
        End Property
        Public m_iStatusCode As Integer
        Public m_szDescription As String = String.Empty
        Public m_szExceptionTrackingMoniker As String
        ''' <summary>
        ''' Missing fields end up as whatever the decoder returns for an absent path; the status is
        ''' read as an integer.
        ''' </summary>
        Public Sub Decode(objDecoder As cSimpleJSONRead)
            m_iStatusCode = objDecoder.GetInteger(m_szObjectID & ".statusCode")
            m_szDescription = objDecoder.GetString(m_szObjectID & ".description")
            m_szExceptionTrackingMoniker = objDecoder.GetString(m_szObjectID & ".exceptionTrackingMoniker")
        End Sub
        Public Sub New(szObjectID As String)
            m_szObjectID = szObjectID
        End Sub
    End Class

#End Region

    ''' <summary>
    ''' Reply to the service information call: the API version plus the status block.
    ''' </summary>
    Public Class cGetInfoResult
        Public m_szApiVersion As String
        Public m_objResult As New cResult("result")
    End Class

    ''' <summary>
    ''' Everything Redeem returns: the decoded redemption, promotion, selectable promotion and
    ''' status, plus the items to adjust, the adjustment number and whether to ask for a manager
    ''' override.
    ''' </summary>
    Public Class cRedeemResult
        Public m_objRedeption As New cRedemption("redemption")
        Public m_objPromotion As New cPromotion("promotion")
        Public m_objSelectablePromotion As New cSelectablePromotion("selectablePromotion")
        Public m_objResult As New cResult("result")
        Public m_arrApplyItems As New ArrayList
        Public m_lAdjustMentNo As Long
        Public m_bPromptForOverride As Boolean
    End Class

#Region "Loyalty Request Codes"

    ''' <summary>
    ''' Sends a GET to posSupportAPI/getInfo. Without a base URL or credentials it makes no request
    ''' and returns status 9999 with a message instead.
    ''' </summary>
    Public Function GetInfo() As cGetInfoResult
        Dim objRet As New cGetInfoResult

        If m_szBaseURL.Length > 0 Then
            If AuthString.Length > 0 Then
                ' Create request and call send and wait for a return
                ' if we have a response then return it.

                Dim objHeader As New EposWebComms.cWebRequest.cHeaderInfo
                objHeader.AddHeader("Authorization", AuthString)

                Dim objreq As EposWebComms.cWebRequest.cWebRequestResult = _
                    m_objWebRequests.DoGETRequest(MakeURL("posSupportAPI/getInfo"), _
                    objHeader, _
                    "application/json", _
                    "application/json")

                Dim objJSON As cSimpleJSONRead
                If objreq.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                    objJSON = New cSimpleJSONRead(objreq.m_szError)
                    DecodeError(objJSON, objreq, objRet.m_objResult.m_szDescription, objRet.m_objResult.m_iStatusCode)
                Else
                    objJSON = New cSimpleJSONRead(objreq.m_szData)
                    objRet.m_szApiVersion = objJSON.GetString("apiVersion")
                    objRet.m_objResult.Decode(objJSON)
                End If
            Else
                objRet.m_objResult.m_iStatusCode = 9999
                objRet.m_objResult.m_szDescription = "No Credentials Setup In Interfaces"
            End If
        Else
            objRet.m_objResult.m_iStatusCode = 9999
            objRet.m_objResult.m_szDescription = "No URL Setup In Interfaces"
        End If
        Return objRet
    End Function

    ''' <summary>
    ''' Returns the adjustment record for a code, asking the loyalty service only on the first
    ''' successful lookup. It may return Nothing when the service gives no result.
    ''' </summary>
    Public Function GetAdjustmentNo(szCode As String, szDesc As String) As SoapApis.Loyalty.GetCylanixAdjustmentCodeResult
        ' Codes are upper-cased both when stored and when looked up, so "abc" and "ABC" share one
        ' cache entry.
        If m_arrAdjustmentCodes.ContainsKey(szCode.ToUpper) = False Then
            Dim objLoyaltyRequest As New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath,
                                cGlobalOptions.GetOption.CompanyCode,
                                cGlobalOptions.GetOption.LocationCode,
                                cGlobalOptions.GetOption.WebServiceUserName,
                                cGlobalOptions.GetOption.WebServicePassword,
                                gblOptions.objLicenceInfo,
                                gblOptions.szVersionString,
                                gblOptions.objProxyDetails)
            GetAdjustmentNo = objLoyaltyRequest.GetCylanixAdjustmentCode(szCode, szDesc)
            If GetAdjustmentNo IsNot Nothing Then
                If GetAdjustmentNo.m_bError = False Then
                    ' Only results without an error are cached, so a failed lookup is tried again
                    ' on the next call.
                    m_arrAdjustmentCodes.Add(szCode.ToUpper, GetAdjustmentNo)
                    ' ok make sure it exists here
                    Dim rstAdjustments As New cAdjustments
                    ' Makes sure a local Adjustments row exists for the number returned, adding
                    ' one with the returned description when the query finds no row.
                    If rstAdjustments.Open("Select * From Adjustments where AdjustmentNo=" & GetAdjustmentNo.m_lAdjustmentNo, False) Then
                        If rstAdjustments.EOF Then
                            rstAdjustments.AddNew()
                            rstAdjustments.SetFields("AdjustMentNo", GetAdjustmentNo.m_lAdjustmentNo)
                            rstAdjustments.SetFields("Description", GetAdjustmentNo.m_szDesc)
                            rstAdjustments.Update()
                        End If
                    End If
                    rstAdjustments.Close()
                End If
            End If
            objLoyaltyRequest.Dispose()
        Else
            ' A cache hit returns the same result object stored on the first lookup.
            GetAdjustmentNo = DirectCast(m_arrAdjustmentCodes(szCode.ToUpper), SoapApis.Loyalty.GetCylanixAdjustmentCodeResult)
        End If
    End Function

    ''' <summary>
    ''' Asks for an OAuth token with the password grant as a form-encoded POST. It returns the
    ''' token, its expiry and the raw reply, or an error message.
    ''' </summary>
    Public Function GetOauthAccessToken(szURL As String, szUserName As String, szPassword As String, szAppKey As String, szAppSecret As String) As EposWebComms.cWebRequest.cGetOauthAccessTokenResult
        Dim objRet As New EposWebComms.cWebRequest.cGetOauthAccessTokenResult
        objRet.m_szError = String.Empty
        objRet.m_szToken = String.Empty
        objRet.m_szData = String.Empty
        If (szURL.Length > 0) Then
            Dim objreq As EposWebComms.cWebRequest.cWebRequestResult
            Dim objHeader As EposWebComms.cWebRequest.cHeaderInfo = Nothing
            ' The Basic header from app key and secret is sent only when both are given; otherwise
            ' no headers are sent.
            If (szAppKey.Length > 0 AndAlso szAppSecret.Length > 0) Then
                objHeader = New EposWebComms.cWebRequest.cHeaderInfo
                objHeader.AddHeader("Authorization", "Basic " & cUtilities.BaseEncode(szAppKey & ":" & szAppSecret))
            End If
            ' The user name and password are URL-encoded before they go into the form body.
            Dim szPostParams As String = "grant_type=password&username=" & cUtilities.UrlEncode2(szUserName) & "&password=" & cUtilities.UrlEncode2(szPassword)
            ' The start time is taken before the request, so the expiry is measured from then:
            ' with expires_in 3600 and a start of 10:00:00, the token expires at 11:00:00.
            Dim dtStart As DateTime = DateTime.Now
            objreq = m_objWebRequests.DoPostRequest(szURL, objHeader, szPostParams, "application/x-www-form-urlencoded", String.Empty)
            objRet.m_szData = objreq.m_szData
            If objreq.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                ' we have some data
                If objreq.m_szData.Length > 0 Then
                    Dim objdata As New cSimpleJSONRead(objreq.m_szData)
                    Dim objField As cSimpleJSONRead.cFieldRec
                    objField = objdata.GetValue("access_token")
                    If objField IsNot Nothing Then
                        objRet.m_szToken = objField.StringValue
                    End If
                    objField = objdata.GetValue("expires_in")
                    If objField IsNot Nothing Then
                        Dim lValue As Long = objField.LongValue
                        If lValue > 0 Then
                            objRet.m_dtExpireDate = dtStart.AddSeconds(lValue)
                        End If
                    End If

                    ' A successful reply without access_token still counts as an error.
                    If objRet.m_szToken.Length = 0 Then
                        objRet.m_bError = True
                        objRet.m_szError = "No Token"
                    End If
                Else
                    objRet.m_bError = True
                    objRet.m_szError = "No Response"
                End If
            Else
                ' For a failed request, the error text is the "error" field of the reply body when
                ' there is one, and otherwise the raw error text.
                objRet.m_bError = True
                objRet.m_szError = objreq.m_szError
                Dim objEerr As New cSimpleJSONRead(objreq.m_szError)
                objRet.m_szError = objEerr.GetString("error")
                If objRet.m_szError.Length = 0 Then
                    objRet.m_szError = objreq.m_szError
                End If

            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = cUsrTxt.Txt("No URL Configured")
        End If
        Return objRet
    End Function

    ''' <summary>
    ''' Gets a token, then posts the brand ID and collects the stores returned, keeping only the
    ''' store whose code equals szLocation when a location is given.
    ''' </summary>
    Public Function GetStoreCredentialsByBrand(ibrandid As Integer, szUserName As String, szPassword As String, szAppKey As String, szAppSecret As String, szLocation As String) As cStoreCredentialsByBrandResult
        Dim objRet As New cStoreCredentialsByBrandResult
        Dim objResult As EposWebComms.cWebRequest.cGetOauthAccessTokenResult
        objResult = Me.GetOauthAccessToken("https://promotionsmanagerapi.fishbowl.com/oauth/access_token", _
                                           szUserName, _
                                           szPassword, _
                                           szAppKey, _
                                           szAppSecret)
        If objResult.m_bError = False Then

            Dim objheader As New EposWebComms.cWebRequest.cHeaderInfo
            objheader.AddHeader("Authorization", "Bearer " & objResult.m_szToken)
            ' Now lets call for the account id
            Dim objreq As EposWebComms.cWebRequest.cWebRequestResult

            Dim tmp1 As String = String.Empty
            Dim tmp2 As String = String.Empty
            ' tmp2 is empty, so the body is a single line such as {"brandid": 12}.
            tmp1 &= "{" & tmp2
            tmp1 &= cUtilities.AddJSONField("brandid", ibrandid, False, False)
            tmp1 &= "}" & tmp2

            cLog.Log(m_szAppPath, cLog.eLogType.eFishbowl, "POST: promotion/getstorecredentialsbybrand " & tmp1)
            objreq = m_objWebRequests.DoPostRequest("https://promotionsmanagerapi.fishbowl.com/promotion/getstorecredentialsbybrand", objheader, tmp1, "application/json", "application/json")

            Dim objJSON As cSimpleJSONRead
            If objreq.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                cLog.Log(m_szAppPath, cLog.eLogType.eFishbowl, "Error: " & objreq.m_szError)
                objJSON = New cSimpleJSONRead(objreq.m_szError)
                objRet.m_bError = True
                ' The status code parsed from the error goes into the request result, not into
                ' objRet. Only the message and the error flag reach the caller.
                DecodeError(objJSON, objreq, objRet.m_szError, objreq.m_iStatusCode)
            Else
                cLog.Log(m_szAppPath, cLog.eLogType.eFishbowl, "Return: " & Len(objreq.m_szData) & " bytes")
                objJSON = New cSimpleJSONRead(objreq.m_szData)
                ' lets decode if it is an array
                If (objJSON.m_arrValues IsNot Nothing) Then
                    Dim ipos As Integer = 0
                    Dim iCountData As Integer
                    While True
                        Dim szFri As String = "[" & ipos & "]"
                        Dim objdata As cSimpleJSONRead.cFieldRec = objJSON.GetValue(szFri & ".password")
                        If objdata Is Nothing Then Exit While
                        Dim objCredentials As New cStoreCredentials()
                        objCredentials.DecodeJSON(objJSON, ipos)
                        Dim bAdd As Boolean = False
                        ' With a location set, only stores whose code matches it exactly are kept;
                        ' with an empty location, every store is kept.
                        If szLocation.Length > 0 Then
                            If objCredentials.m_szStoreCode = szLocation Then
                                bAdd = True
                            End If
                        Else
                            bAdd = True
                        End If
                        If bAdd Then
                            If (objRet.m_arrStoreDetails Is Nothing) Then
                                iCountData = 0
                            Else
                                iCountData = objRet.m_arrStoreDetails.Length
                            End If
                            ReDim Preserve objRet.m_arrStoreDetails(iCountData)
                            objRet.m_arrStoreDetails(iCountData) = objCredentials
                        End If

                        ipos += 1
                    End While
                End If
            End If


        Else
            objRet.m_bError = True
            objRet.m_szError = objResult.m_szError
        End If
        Return objRet
    End Function

    ''' <summary>
    ''' Fills in a missing store ID or password from the brand's store list and saves the values to
    ''' the interface record. It needs a location, a brand ID and all four utility credentials.
    ''' </summary>
    Private Sub InitDetails(objFishbowlInterface As cInterfaces.cFishBowlInterface)
        Dim bupdateInterface As Boolean = False
        ' Credentials are looked up only when the store ID or the password is empty, so values
        ' already set are never replaced.
        If m_szStoreID.Length = 0 Then
            bupdateInterface = True
        End If
        If m_szPassword.Length = 0 Then
            bupdateInterface = True
        End If
        If m_szLocation.Length > 0 Then
            If bupdateInterface AndAlso _
                objFishbowlInterface.BrandID > 0 AndAlso _
                objFishbowlInterface.UtilityUserName.Length > 0 AndAlso _
                objFishbowlInterface.UtilityPassword.Length > 0 AndAlso _
                objFishbowlInterface.UtilityAppKey.Length > 0 AndAlso _
                objFishbowlInterface.UtilityAppSecret.Length > 0 Then
                Dim objStoreCredentials As cStoreCredentialsByBrandResult = GetStoreCredentialsByBrand(objFishbowlInterface.BrandID, _
                            objFishbowlInterface.UtilityUserName, _
                            objFishbowlInterface.UtilityPassword, _
                            objFishbowlInterface.UtilityAppKey, _
                            objFishbowlInterface.UtilityAppSecret, _
                            m_szLocation)
                If objStoreCredentials.m_bError = False AndAlso objStoreCredentials.m_arrStoreDetails IsNot Nothing Then
                    ' The result is used only when exactly one store matched. No match, or
                    ' several, leaves the credentials empty.
                    If objStoreCredentials.m_arrStoreDetails.Length = 1 Then
                        Dim objStoreDetails As cStoreCredentials = objStoreCredentials.m_arrStoreDetails(0)
                        If objStoreDetails IsNot Nothing Then
                            ' The store ID is kept as text in this class and as a number in the
                            ' interface record.
                            m_szStoreID = objStoreDetails.m_lStoreID
                            m_szPassword = objStoreDetails.m_szPassword
                            ' A default base URL is used, and saved to the interface, only when
                            ' none is configured.
                            If m_szBaseURL.Length = 0 Then
                                m_szBaseURL = "https://promotionsmanagerpossupport.fishbowl.com"
                                objFishbowlInterface.URL = m_szBaseURL
                            End If
                            objFishbowlInterface.StoreID = objStoreDetails.m_lStoreID
                            objFishbowlInterface.Password = objStoreDetails.m_szPassword
                            objFishbowlInterface.SaveRecord(Nothing)
                        End If
                    End If
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Redeems a coupon code against a bill. It builds the request, reads redemption, promotion,
    ''' selectable promotion and status from the reply, then decides on an override prompt and on
    ''' the adjustment to post.
    ''' </summary>
    Public Function Redeem(szCouponCode As String, objBill As cFishBowlBill, objManagerOverride As cManagerOverride, bisAuthorization As Boolean, bisOnline As Boolean, objMember As cMember, irevenueCenter As Integer, bmanagerSwipe As Boolean, objFishbowlInterface As cInterfaces.cFishBowlInterface) As cRedeemResult
        Dim objRet As New cRedeemResult
        Dim szSeperator As String = String.Empty
        ' Runs before the URL and credential checks, so a terminal with no store credentials can
        ' get them on its first redeem.
        InitDetails(objFishbowlInterface)
        If m_szBaseURL.Length > 0 Then
            If AuthString.Length > 0 Then

                ' Now lets call for the account id
                Dim objreq As EposWebComms.cWebRequest.cWebRequestResult

                Dim tmp1 As String = String.Empty
                tmp1 &= "{" & szSeperator
                tmp1 &= cUtilities.AddJSONField("couponCode", szCouponCode, True, True)
                ' The optional blocks (bill, override, member) each add their own trailing comma,
                ' or nothing when null or empty. managerSwipe is always the last field.
                If objBill IsNot Nothing Then
                    tmp1 &= objBill.JSONString(True)
                End If
                If objManagerOverride IsNot Nothing Then
                    tmp1 &= objManagerOverride.JSONString(True)
                End If
                tmp1 &= cUtilities.AddJSONField("isAuthorization", bisAuthorization, False, True)
                If objMember IsNot Nothing Then
                    tmp1 &= objMember.JSONString(True)
                End If
                tmp1 &= cUtilities.AddJSONField("revenueCenter", irevenueCenter, False, True)
                tmp1 &= cUtilities.AddJSONField("managerSwipe", bmanagerSwipe, False, False)
                tmp1 &= "}" & szSeperator

                Dim objHeader As New EposWebComms.cWebRequest.cHeaderInfo
                objHeader.AddHeader("Authorization", AuthString)

                cLog.Log(m_szAppPath, cLog.eLogType.eFishbowl, "POST: posSupportAPI/promotion/redeem " & tmp1)
                objreq = m_objWebRequests.DoPostRequest(MakeURL("posSupportAPI/promotion/redeem"), objHeader, tmp1, "application/json", "application/json")

                Dim objJSON As cSimpleJSONRead
                ' For an error reply the status and message come from DecodeError, and no
                ' redemption data is decoded.
                If objreq.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                    cLog.Log(m_szAppPath, cLog.eLogType.eFishbowl, "Error: " & objreq.m_szError)
                    objJSON = New cSimpleJSONRead(objreq.m_szError)
                    DecodeError(objJSON, objreq, objRet.m_objResult.m_szDescription, objRet.m_objResult.m_iStatusCode)
                Else
                    cLog.Log(m_szAppPath, cLog.eLogType.eFishbowl, "Return: " & objreq.m_szData)
                    objJSON = New cSimpleJSONRead(objreq.m_szData)
                    ' Each block reads its own path from the same decoded reply: "result",
                    ' "redemption", "promotion" and "selectablePromotion". The redemption's
                    ' outcome is read from "redemption.outcome".
                    objRet.m_objResult.Decode(objJSON) 'General
                    objRet.m_objRedeption.Decode(objJSON)
                    objRet.m_objPromotion.Decode(objJSON)
                    objRet.m_objSelectablePromotion.Decode(objJSON)
                    If objRet.m_objRedeption.m_objOutCome IsNot Nothing Then
                        ' The outcome decides the result. The success codes and 202 leave the
                        ' status as decoded, 102 reports the message without an override prompt,
                        ' and every other code reports the message and asks for an override.
                        Select Case objRet.m_objRedeption.m_objOutCome.m_eID
                            ' A Visual Basic Case with no statements does nothing and does not
                            ' fall into the next Case, so 202 leaves the result unchanged.
                            Case cOutCome.eOutComeID.eManagerOverride
                            Case cOutCome.eOutComeID.eInvalidCouponCode
                                objRet.m_bPromptForOverride = False
                                objRet.m_objResult.m_iStatusCode = objRet.m_objRedeption.m_objOutCome.m_eID
                                objRet.m_objResult.m_szDescription = objRet.m_objRedeption.m_objOutCome.m_szMessage
                            Case cOutCome.eOutComeID.eSuccess
                            Case cOutCome.eOutComeID.eSuccessNonDiscount
                            Case cOutCome.eOutComeID.eRedemptionAuthorized
                            ' This includes eUnknownFailure, which Decode sets when no outcome id
                            ' can be read, and all restriction codes.
                            Case Else
                                objRet.m_bPromptForOverride = True
                                objRet.m_objResult.m_iStatusCode = objRet.m_objRedeption.m_objOutCome.m_eID
                                objRet.m_objResult.m_szDescription = objRet.m_objRedeption.m_objOutCome.m_szMessage
                                ' When no override was sent and the outcome is 0, the status
                                ' becomes 9999 so callers still see a failure; with an override
                                ' present, 0 is kept.
                                If objManagerOverride Is Nothing Then
                                    Select Case objRet.m_objResult.m_iStatusCode
                                        Case 0
                                            objRet.m_objResult.m_iStatusCode = 9999
                                    End Select
                                End If
                        End Select
                        ' One more thing, do we need to post the adjustment
                        If objRet.m_objRedeption.m_dDiscountAmount <> 0 Then
                            ' we need to look up our discount code on cylanix
                            If objRet.m_objRedeption.m_lDiscountId = 0 Then
                                ' The promotion ID is converted to text as the code, and the
                                ' receipt text is used as the description for a new local
                                ' adjustment.
                                Dim objoffer As SoapApis.Loyalty.GetCylanixAdjustmentCodeResult = GetAdjustmentNo(objRet.m_objPromotion.m_iID, objRet.m_objRedeption.m_szReceiptText)
                                If objoffer IsNot Nothing Then
                                    objRet.m_lAdjustMentNo = objoffer.m_lAdjustmentNo
                                    ' If the lookup fails or gives a number of 0 or less, the
                                    ' fallback adjustment number 9999 is used.
                                    If objRet.m_lAdjustMentNo <= 0 Then
                                        objRet.m_lAdjustMentNo = 9999
                                    End If
                                Else
                                    objRet.m_lAdjustMentNo = 9999
                                End If
                            Else
                                ' A discount ID from the service is used as the adjustment number
                                ' directly, with no lookup.
                                objRet.m_lAdjustMentNo = objRet.m_objRedeption.m_lDiscountId
                            End If
                            ' Without a bill no items are returned. Every bill line's transaction
                            ' item is returned to receive the adjustment.
                            If objBill IsNot Nothing AndAlso objBill.m_arrBillLineItems IsNot Nothing Then
                                For Each ditem As cBillLineItem In objBill.m_arrBillLineItems
                                    objRet.m_arrApplyItems.Add(ditem.m_objTransItem)
                                Next
                            End If
                        End If

                    End If

                End If


            Else
                objRet.m_objResult.m_iStatusCode = 9999
                objRet.m_objResult.m_szDescription = "No Credentials Setup In Interfaces"
            End If
        Else
            objRet.m_objResult.m_iStatusCode = 9999
            objRet.m_objResult.m_szDescription = "No URL Setup In Interfaces"
        End If
        Return objRet
    End Function

    ''' <summary>
    ''' Uploads menu items and groups as one JSON object with up to three arrays. Empty or missing
    ''' arrays are left out, so with no data at all the body is {}.
    ''' </summary>
    Public Function SendMenu(ByVal arrMenuItems() As cFishBowlMenu, ByVal arrMajorGroups() As cFishBowlMajorGroup, ByVal arrSalesGroups() As cFishBowlMinorGroup) As cSendMenuResult
        ' this call is to setup the Mobile Ordering Module from POSLink to update the Cylanix system with Items and groups, so each time we open the day, the info should be added
        ' so that the mobile App shows what it could be offering to the end user.
        Dim objRet As New cSendMenuResult
        Dim szStringOut As String = String.Empty
        Dim szMenuItems As String = String.Empty
        ' Every element except the last is asked for a trailing comma, so two items give
        ' "[{...},{...} ]".
        If arrMenuItems IsNot Nothing Then
            If arrMenuItems.Length > 0 Then
                szMenuItems &= " ""menuItems"": ["
                For ii As Integer = 0 To arrMenuItems.Length - 1
                    Dim tmp = arrMenuItems(ii)
                    If ii = arrMenuItems.Length - 1 Then
                        szMenuItems &= tmp.JSONString(False)
                    Else
                        szMenuItems &= tmp.JSONString(True)
                    End If
                Next
                szMenuItems &= " ]"
            End If
        End If
        Dim szMenuMajorGroups As String = String.Empty
        If arrMajorGroups IsNot Nothing Then
            If arrMajorGroups.Length > 0 Then
                szMenuMajorGroups &= " ""menuMajorGroups"": ["
                For ii As Integer = 0 To arrMajorGroups.Length - 1
                    Dim tmp = arrMajorGroups(ii)
                    If ii = arrMajorGroups.Length - 1 Then
                        szMenuMajorGroups &= tmp.JSONString(False)
                    Else
                        szMenuMajorGroups &= tmp.JSONString(True)
                    End If
                Next
                szMenuMajorGroups &= " ]"
            End If
        End If

        Dim szSalesGroups As String = String.Empty
        If arrSalesGroups IsNot Nothing Then
            If arrSalesGroups.Length > 0 Then
                szSalesGroups &= " ""menuMinorGroups"": ["
                For ii As Integer = 0 To arrSalesGroups.Length - 1
                    Dim tmp = arrSalesGroups(ii)
                    If ii = arrSalesGroups.Length - 1 Then
                        szSalesGroups &= tmp.JSONString(False)
                    Else
                        szSalesGroups &= tmp.JSONString(True)
                    End If
                Next
                szSalesGroups &= " ]"
            End If
        End If

        ' The parts are joined with commas only between non-empty parts. With items and minor
        ' groups only, there is a single comma between them.
        If szMenuItems.Length > 0 Then
            If szStringOut.Length > 0 Then szStringOut &= ","
            szStringOut &= szMenuItems

        End If
        If szMenuMajorGroups.Length > 0 Then
            If szStringOut.Length > 0 Then szStringOut &= ","
            szStringOut &= szMenuMajorGroups
        End If
        If szSalesGroups.Length > 0 Then
            If szStringOut.Length > 0 Then szStringOut &= ","
            szStringOut &= szSalesGroups
        End If
        szStringOut = "{" & szStringOut & "}"
        Dim objHeader As New EposWebComms.cWebRequest.cHeaderInfo
        objHeader.AddHeader("Authorization", AuthString)

        Dim objreq As EposWebComms.cWebRequest.cWebRequestResult
        ' There is no URL or credential check here, unlike GetInfo and Redeem, so an empty base
        ' URL makes MakeURL return an empty string.
        objreq = m_objWebRequests.DoPostRequest(MakeURL("posSupportAPI/dataUpload/menu"), objHeader, szStringOut, "application/json", "application/json")

        Dim objJSON As cSimpleJSONRead
        ' A success reply is parsed but nothing is read from it, so the result fields stay at
        ' their defaults unless the request failed.
        If objreq.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objJSON = New cSimpleJSONRead(objreq.m_szError)
            DecodeError(objJSON, objreq, objRet.m_szDescription, objRet.m_iStatusCode)
        Else
            objJSON = New cSimpleJSONRead(objreq.m_szData)
        End If
        Return objRet
    End Function

    ''' <summary>
    ''' Voids a redemption by posting it with both dates. The redemption must have its ID, or its
    ''' JSON is empty and the body starts straight with the dates.
    ''' </summary>
    Public Function Void(objRedempton As cRedemption, dtTransDateTime As Date, dtBusinessDate As Date) As cResult
        Dim objRet As New cResult("result")
        Dim szStringOut As String = String.Empty
        szStringOut &= "{"
        ' businessDate is written with the date-time format here, not the date-only format used in
        ' the bill.
        szStringOut &= objRedempton.JSONString(True)
        szStringOut &= cUtilities.AddJSONField("transactionDateTime", cUtilities.MakeJSONDateTime(dtTransDateTime, True), True, True)
        szStringOut &= cUtilities.AddJSONField("businessDate", cUtilities.MakeJSONDateTime(dtBusinessDate, True), True, False)
        szStringOut &= "}"
        Dim objHeader As New EposWebComms.cWebRequest.cHeaderInfo
        objHeader.AddHeader("Authorization", AuthString)

        Dim objreq As EposWebComms.cWebRequest.cWebRequestResult
        objreq = m_objWebRequests.DoPostRequest(MakeURL("posSupportAPI/promotion/void"), objHeader, szStringOut, "application/json", "application/json")

        Dim objJSON As cSimpleJSONRead
        If objreq.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objJSON = New cSimpleJSONRead(objreq.m_szError)
            DecodeError(objJSON, objreq, objRet.m_szDescription, objRet.m_iStatusCode)
        Else
            objJSON = New cSimpleJSONRead(objreq.m_szData)
            objRet.Decode(objJSON)
        End If
        Return objRet
    End Function

    ''' <summary>
    ''' Commits a redemption. The body is the same as for Void; only the endpoint differs.
    ''' </summary>
    Public Function Commit(objRedempton As cRedemption, dtTransDateTime As Date, dtBusinessDate As Date) As cResult
        Dim objRet As New cResult("result")
        Dim szStringOut As String = String.Empty
        szStringOut &= "{"
        szStringOut &= objRedempton.JSONString(True)
        szStringOut &= cUtilities.AddJSONField("transactionDateTime", cUtilities.MakeJSONDateTime(dtTransDateTime, True), True, True)
        szStringOut &= cUtilities.AddJSONField("businessDate", cUtilities.MakeJSONDateTime(dtBusinessDate, True), True, False)
        szStringOut &= "}"
        Dim objHeader As New EposWebComms.cWebRequest.cHeaderInfo
        objHeader.AddHeader("Authorization", AuthString)

        Dim objreq As EposWebComms.cWebRequest.cWebRequestResult
        objreq = m_objWebRequests.DoPostRequest(MakeURL("posSupportAPI/promotion/commit"), objHeader, szStringOut, "application/json", "application/json")

        Dim objJSON As cSimpleJSONRead
        If objreq.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objJSON = New cSimpleJSONRead(objreq.m_szError)
            DecodeError(objJSON, objreq, objRet.m_szDescription, objRet.m_iStatusCode)
        Else
            objJSON = New cSimpleJSONRead(objreq.m_szData)
            objRet.Decode(objJSON)
        End If
        Return objRet
    End Function

    ''' <summary>
    ''' Takes the URL, the shared web request object and the authorization header now and hands them
    ''' to the update worker. The returned result may still be filling when bOnThrad is True.
    ''' </summary>
    Public Function Update(bOnThrad As Boolean, arrRedemptions As ArrayList, ByVal objBill As cFishBowlBill, ByVal dtTransDateTime As Date, ByVal dtBusinessDate As Date) As cResult
        Dim objUpdateProc As New cUpdateProc(MakeURL("posSupportAPI/promotion/update"), m_objWebRequests, AuthString, arrRedemptions, objBill, dtTransDateTime, dtBusinessDate)
        Return objUpdateProc.Start(bOnThrad)
    End Function

#End Region

#Region "Get Options"

    ''' <summary>
    ''' Turns a failed reply into a status and message. The status is statusCode, or 9999 if it is
    ''' missing; the message takes the first non-empty of description, error_msg, HTML title,
    ''' error_description, error and the raw error text.
    ''' </summary>
    Private Sub DecodeError(objDecoder As cSimpleJSONRead, ByRef objReqRes As EposWebComms.cWebRequest.cWebRequestResult, ByRef szErr As String, ByRef iErrCode As Integer)
        ' A null message is made empty first, because the fallback chain below tests its length.
        If szErr Is Nothing Then szErr = String.Empty
        If objDecoder.GetString("statusCode").Length > 0 Then
            iErrCode = objDecoder.GetInteger("statusCode")
        Else
            iErrCode = 9999
        End If
        If objDecoder.GetString("description").Length > 0 Then
            szErr = objDecoder.GetString("description")
        ElseIf objDecoder.GetString("error_msg").Length > 0 Then
            szErr = objDecoder.GetString("error_msg")
        Else
            ' When the description passed in already has text, none of the fallbacks replace it.
            If szErr.Length = 0 Then szErr = cUtilities.getHTTPElement("title", objReqRes.m_szError, False)
            If szErr.Length = 0 Then szErr = objDecoder.GetString("error_description")
            If szErr.Length = 0 Then szErr = objDecoder.GetString("error")
            If szErr.Length = 0 Then szErr = objReqRes.m_szError
        End If
    End Sub

    ''' <summary>
    ''' Base64 of the UTF-8 bytes. Null or empty input gives an empty string.
    ''' </summary>
    Private Function BaseEncode(ByVal szData As String) As String
        Dim szret As String = String.Empty
        If szData IsNot Nothing Then
            If szData.Length > 0 Then
                Dim objDataBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(szData)
                szret = Convert.ToBase64String(objDataBytes)
            End If
        End If
        Return szret
    End Function

    ''' <summary>
    ''' Basic authorization header built from "storeID:password". For store 12 and password "ab" it
    ''' is "Basic MTI6YWI=". If either part is empty it returns an empty string, which GetInfo and
    ''' Redeem treat as having no credentials.
    ''' </summary>
    Private ReadOnly Property AuthString() As String
        Get
            If m_szStoreID.Length > 0 AndAlso m_szPassword.Length > 0 Then
                Return "Basic " & BaseEncode(m_szStoreID & ":" & m_szPassword)
            End If
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Joins the base URL and a path with exactly one slash between them, so "x/api" and "x/api/"
    ''' with "getInfo" both give "x/api/getInfo". An empty base gives an empty string.
    ''' </summary>
    Private Function MakeURL(szPart As String) As String
        Dim szBaseURL As String = m_szBaseURL
        If szBaseURL.Length > 0 Then
            If szBaseURL.EndsWith("/") = False Then szBaseURL &= "/"
            szBaseURL &= szPart
        End If
        Return szBaseURL
    End Function

#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' Set by the first Dispose call so later calls can tell the instance was already disposed.
    ''' </summary>
    Private disposedValue As Boolean = False ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The block is empty, so disposing only sets the flag.
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Init"
    ''' <summary>
    ''' Sets the connection settings and configures the shared web request object. The terminal
    ''' record must not be null, because its ECR number is read here.
    ''' </summary>
    Public Sub Init(objThisEcr As cECRRec, _
                    szAppPath As String, _
                    szURL As String, _
                    szStoreID As String, _
                    szPassword As String, _
                    iTimeout As Integer, _
                    szLocation As String, _
                    szCompanyCode As String, _
                    szVersionString As String)
        m_objThisEcr = objThisEcr
        m_szAppPath = szAppPath
        ' The URL, store ID and password are trimmed, so values that are only spaces count as
        ' missing in AuthString and MakeURL.
        m_szBaseURL = Trim(szURL)
        m_szStoreID = Trim(szStoreID)
        m_szPassword = Trim(szPassword)
        ' A timeout of 0 means use the default of 10 seconds.
        If iTimeout = 0 Then
            m_iTimeOut = 10
        Else
            m_iTimeOut = iTimeout
        End If
        m_szVersionString = szVersionString
        m_szLocation = szLocation
        m_szCompanyCode = szCompanyCode

        ' Both connection flags are read from the global options on every Init call.
        m_bKeepAliveService = Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eOptionNoKeepAlives)
        m_bSendChunked = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eOptionSendChunked)

        m_szVersionString = szVersionString
        ' The web request object is created only once. A later Init reconfigures it but keeps the
        ' version string it was created with.
        If m_objWebRequests Is Nothing Then
            m_objWebRequests = New EposWebComms.cWebRequest(m_szAppPath, m_szVersionString)
        End If
        ' Location, terminal number, company code and timeout are copied to the web request object
        ' on every Init.
        m_objWebRequests.Location = m_szLocation
        m_objWebRequests.Terminal = m_objThisEcr.EcrNo
        m_objWebRequests.CompanyCode = m_szCompanyCode
        m_objWebRequests.TimeOutSeconds = m_iTimeOut
        m_objWebRequests.CompanyCode = m_szCompanyCode
    End Sub

    Public Sub New(objThisEcr As cECRRec, _
                    szAppPath As String, _
                    szURL As String, _
                    szStoreID As String, _
                    szPassword As String, _
                    iTimeout As Integer, _
                    szLocation As String, _
                    szCompanyCode As String)
        ' The constructor forwards to Init with the version string field as initialized, so the
        ' web request object is always created here.
        Init(objThisEcr, _
              szAppPath, _
              szURL, _
              szStoreID, _
              szPassword, _
              iTimeout, _
              szLocation, _
              szCompanyCode, _
              m_szVersionString)
    End Sub
#End Region
End Class
