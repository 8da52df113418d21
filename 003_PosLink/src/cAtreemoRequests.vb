' Sends loyalty, voucher and customer requests to a remote web API with bearer-token HTTP, and
' turns till transactions into order JSON. Callers construct cAtreemoRequests with a base URL,
' credentials and location. Each lookup builds its path through MakeURL and goes through
' MakeGetRequest or MakePostRequest, which fetch or reuse a token from GetAccessToken and retry
' through a proxy on TLS errors. AddTransaction uses InitItems to flatten transaction lines into
' cAtreeMoOrderItem and cAtreeMoPaymentItem objects, totals them, builds v1 or v2 order JSON and
' writes it to an export file; SendTransaction posts such JSON. The token cache and an old-API
' switch are Shared across every instance.
Imports EposDatabase
Imports EposWebComms

''' <summary>
''' Each instance owns one cWebRequest, configured in the constructor. The token cache and the
''' old-API switch are Shared, so one instance's calls change whether another instance reuses a
''' token or uses the older customer endpoints.
''' </summary>
Public Class cAtreemoRequests
    Implements IDisposable
    ''' <summary>
    ''' Direction of a balance change in BurnEarnPointsByAmount. On a refund the method is swapped
    ''' before the endpoint is chosen, so the caller's eEarn ends up posted to the burn endpoint and
    ''' eBurn to the refund endpoint.
    ''' </summary>
    Public Enum eMethod
        eBurn = 1
        eEarn = 2
    End Enum

    ''' <summary>
    ''' Sent as SaleTypeID through CInt, so the server receives the numbers, not the names.
    ''' AddTransaction only ever picks Sale, Void or NoSale.
    ''' </summary>
    Public Enum eSaleType
        Sale = 1
        Refund = 2
        NoSale = 3
        CancelledSale = 4
        ZeroValueSale = 5
        OtherActions = 6
        Void = 7
        Online = 8
        DiscountedSale = 9
    End Enum

    ''' <summary>
    ''' Sent as OrderTypeID. AddTransaction maps the transaction's web order type onto InStore,
    ''' Collection, Delivery, PayAtTable or Kiosk, so Shop, PreOrder and Deposit are never produced
    ''' by this class.
    ''' </summary>
    Public Enum eOrderType
        InStore = 1
        Collection = 2
        Delivery = 3
        Shop = 7
        PayAtTable = 8
        PreOrder = 9
        Deposit = 10
        Kiosk = 11
    End Enum
    ''' <summary>
    ''' Sent as OrderChannelID. AddTransaction leaves InStore as the default and switches to
    ''' OnlineWeb only for collection and delivery web orders.
    ''' </summary>
    Public Enum eOrderChannel
        InStore = 1
        OnlineWeb = 5
        OnlineApp = 6
    End Enum
    ''' <summary>
    ''' Sent as OrderStatusID. AddTransaction uses Paid by default and Refunded when the
    ''' transaction's refund flags say it is a refund.
    ''' </summary>
    Public Enum eOrderStatusID
        Paid = 1
        Cancelled = 2
        Invoiced = 3
        Incomplete = 4
        Refunded = 5
        PartiallyPaid = 6
    End Enum
    ''' <summary>
    ''' Set by cAtreeMoPaymentItem.InitFromTransItem from the tender's media type and sent as
    ''' PaymentMethodID.
    ''' </summary>
    Public Enum eNumPaymentMethodID
        Card = 1
        Cash = 2
        Point = 3
        Mobile = 4
        PurchaseOrder = 5
        Credit = 6
        Voucher = 7
        Other = 8
        Internet = 9
    End Enum
    ''' <summary>
    ''' Filled by UseVoucher. m_lAdjustmentNo comes from the response's ProductKey and is only set
    ''' when the response flag is true.
    ''' </summary>
    Public Class cUseVoucherResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_bResponse As Boolean
        Public m_lAdjustmentNo As Long
    End Class
    ''' <summary>
    ''' Filled by ReverseVoucher. m_bResponse mirrors the server's response flag, and m_bError is
    ''' its inverse unless the request or the token fetch failed.
    ''' </summary>
    Public Class cReverseVoucherResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_bResponse As Boolean

    End Class

    ''' <summary>
    ''' CheckVoucher fills only the error fields, m_bResponse, m_szRedemptionID, m_lAdjustmentNo and
    ''' m_lCustomerID. The dates, flags, conditions and the two lists keep their defaults in the
    ''' code shown here.
    ''' </summary>
    Public Class cCheckVoucherResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_bResponse As Boolean
        Public m_lVoucherID As Long
        Public m_szRedemptionID As String
        Public m_lOfferID As Long
        Public m_dtStartDate As Date
        Public m_dtExpiryDate As Date
        Public m_dtRedemptionDate As Date
        Public m_szConditions As String
        Public m_lAdjustmentNo As Long
        Public m_lCustomerID As Long
        Public m_bRedeemed As Boolean
        Public m_bDisabled As Boolean
        ''' <summary>
        ''' Created with each instance, so callers can iterate it without a null check.
        ''' </summary>
        Public m_arrWeekDays As New ArrayList
        Public m_arrDayHours As New ArrayList
    End Class

    ''' <summary>
    ''' Holds the token together with the URL and credentials it was issued for. That lets the
    ''' Shared cache be checked against the caller's current settings before it is reused.
    ''' </summary>
    Public Class cGetAccessTokenResult
        Public m_bError As Boolean
        Public m_szError As String = ""
        Public m_szToken As String = ""
        Public m_dtExpireDate As Date
        Public m_szData As String = ""
        Public m_szURL As String = ""
        Public m_szUserName As String = ""
        Public m_szPassword As String = ""
        ''' <summary>
        ''' Rejects the cached token if the URL, user or password differs, if it has expired, if the
        ''' fetch failed, or if no token text arrived. Example: a token fetched at 10:00 with
        ''' expires_in 3600 gets m_dtExpireDate 11:00 and is rejected from 11:00:00 on. If
        ''' expires_in was missing or not positive, m_dtExpireDate keeps the default Date value, so
        ''' the expiry test always fails and every call fetches a new token.
        ''' </summary>
        Public Function TokenValid(ByVal szUrl As String, ByVal szUser As String, ByVal szPassword As String) As Boolean
            If m_szURL <> szUrl Then
                Return False
            End If
            If m_szUserName <> szUser Then
                Return False
            End If
            If m_szPassword <> szPassword Then
                Return False
            End If
            If Date.Now >= m_dtExpireDate Then
                Return False
            End If
            If m_bError Then
                Return False
            End If
            If m_szToken.Length = 0 Then
                Return False
            End If
            Return True
        End Function
    End Class


    ''' <summary>
    ''' Filled by GetCustomerId or GetCustomerId_old. m_szMd5 is only set by the newer endpoint, and
    ''' m_lCtcID stays 0 whenever no single match was found.
    ''' </summary>
    Public Class cGetCustomerIdResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_bResponse As Boolean
        Public m_lCtcID As Long
        Public m_szMd5 As String
    End Class

    ''' <summary>
    ''' Filled by GetCustomer or GetCustomer_old. The two paths read the same data from differently
    ''' shaped JSON: flat fields in the old one, and an array entry with a nested PersonalDetails
    ''' object in the new one.
    ''' </summary>
    Public Class cGetCustomerResult
        Public m_bError As Boolean
        Public m_szError As String = ""
        ''' <summary>
        ''' GetCustomer sets this to -1 and then to errors[0].errorcode from the response.
        ''' GetCustomer_old sets 0 only once the balance lookup has succeeded.
        ''' </summary>
        Public m_iResponseCode As Integer = 0
        Public m_bResponse As Boolean
        Public m_lCtcID As Long
        Public m_szLastName As String = ""
        Public m_lCpyID As Long
        Public m_szPositionFreeText As String = ""
        Public m_szCreateDate As String = ""
        Public m_szModifDate As String = ""
        Public m_szModifiedBy As String = ""
        Public m_szSourceID As String = ""
        Public m_szOriginID As String = ""
        Public m_bDoNotExport As Boolean
        Public m_szParentEmailAddress As String = ""
        Public m_szSupInfo As String = ""
        Public m_szCompany As String = ""
        Public m_szCtcNotes As String = ""
        Public m_szGender As String = ""
        Public m_szPredefinedGender As String = ""
        Public m_szProcessMydata As String = ""
        Public m_szDeleteMyData As String = ""
        Public m_lHomeSiteID As Long
        Public m_lBrandID As Long
        Public m_szMemberNumbersList As String = ""
        Public m_szCurrentMemberNumber As String = ""
        Public m_szCardTokensList As String = ""
        Public m_szCardToken As String = ""
        Public m_szCurrentReferrerCode As String = ""
        Public m_szReferrerCodeList As String = ""
        Public m_szReferredByCode As String = ""
        Public m_szReferrerCode As String = ""
        Public m_szTitle As String = ""
        Public m_szFirstName As String = ""
        Public m_szPhone As String = ""
        Public m_szMobilPhone As String = ""
        Public m_szEmail As String = ""
        Public m_szBirthDate As String = ""

        ''' <summary>
        ''' Both balances come from a separate GetBalance call made after the contact is found. If
        ''' that call fails they stay 0 and m_bError is set.
        ''' </summary>
        Public m_lPointBalance As Long
        Public m_dCashBalance As Double
        ''' <summary>
        ''' Built by cUtilities.MakeName from title, first name and last name, with the leading 0
        ''' passed as it stands.
        ''' </summary>
        Public ReadOnly Property DisplayName() As String
            Get
                Return cUtilities.MakeName(0, m_szTitle, m_szFirstName, m_szLastName)
            End Get
        End Property
        ''' <summary>
        ''' Holds the card number exactly as searched, after trimming, not the number the server
        ''' returns.
        ''' </summary>
        Public m_szCardNo As String = String.Empty
        Public m_lLocationID As Long
        Public m_szExternalID As String = ""
        Public m_szExternalSource As String = ""
    End Class

    ''' <summary>
    ''' One modifier line attached to a basket item. It stores the constructor values unchanged.
    ''' </summary>
    Public Class cModifiersItems
        Public m_iItemID As Integer
        Public m_szName As String
        Public m_szProductCode As String
        Public m_iQuantity As Integer
        Public m_dUnitPrice As Decimal
        Public m_dTotalAmount As Decimal
        Public m_llLineKey As Long
        Sub New(ByVal iItemID As Integer, ByVal szName As String, ByVal szProductCode As String, ByVal iQty As Integer, ByVal dUnitPrice As Decimal, ByVal dTotalAmount As Decimal, ByVal lLineKey As Long)
            m_iItemID = iItemID
            m_szName = szName
            m_szProductCode = szProductCode
            m_iQuantity = iQty
            m_dUnitPrice = dUnitPrice
            m_dTotalAmount = dTotalAmount
            m_llLineKey = lLineKey
        End Sub
    End Class
    ''' <summary>
    ''' A basket line with an optional array of modifier lines. The array stays Nothing until the
    ''' first AddLinkedItem call.
    ''' </summary>
    Public Class cBasketItem
        Public m_iItemID As Long
        Public m_szName As String
        Public m_szProductCode As String
        Public m_iQuantity As Integer
        Public m_dUnitPrice As Decimal
        Public m_dTotalAmount As Decimal
        Public m_lLineKey As Long
        Public m_arrModifierItems() As cModifiersItems
        ''' <summary>
        ''' Grows the modifier array by exactly one slot per call and puts the new item last.
        ''' Example: when the array is Nothing, iActualSize is 0 and ReDim gives one element at
        ''' index 0; with three items, iActualSize is 3 and ReDim Preserve gives four, the new one
        ''' at index 3.
        ''' </summary>
        Public Sub AddLinkedItem(ByVal iItemID As Integer, ByVal szName As String, ByVal szProductCode As String, ByVal iQty As Integer, ByVal dUnitPrice As Decimal, ByVal dTotalAmount As Decimal, ByVal lLineKey As Long)
            Dim iActualSize As Integer = 0
            If m_arrModifierItems Is Nothing Then
                iActualSize = 0
            Else
                iActualSize = m_arrModifierItems.Length
            End If
            ' ReDim takes the upper bound, not the length, so using the old length as the bound
            ' adds one element. Preserve keeps the earlier entries, at the cost of copying the
            ' array on every add.
            ReDim Preserve m_arrModifierItems(iActualSize)
            m_arrModifierItems(iActualSize) = New cModifiersItems(iItemID, szName, szProductCode, iQty, dUnitPrice, dTotalAmount, lLineKey)
        End Sub
        Public Sub New(ByVal iItemID As Long, ByVal szName As String, ByVal szProductCode As String, ByVal iQty As Integer, ByVal dUnitPrice As Decimal, ByVal dTotalAmount As Decimal, ByVal lLineKey As Long)
            m_iItemID = iItemID
            m_szName = szName
            m_szProductCode = szProductCode
            m_iQuantity = iQty
            m_dUnitPrice = dUnitPrice
            m_dTotalAmount = dTotalAmount
            m_lLineKey = lLineKey
        End Sub
    End Class
    ''' <summary>
    ''' The Initial fields hold the balance read before the points call, and m_lPointBalance and
    ''' m_dCashBalance hold the balance the server returns after it. The derived properties are
    ''' differences of these pairs.
    ''' </summary>
    Public Class cUsePointsResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_lPointBalance As Long
        Public m_dCashBalance As Decimal
        Public m_lInitialPointBalance As Long
        Public m_dInitialCashBalance As Decimal
        Public m_szTransRef As String = String.Empty
        Public m_lCustomerID As Long = 0
        ''' <summary>
        ''' Example: an initial balance of 500 and 350 after a burn gives 150 points used. After an
        ''' earn the result is negative.
        ''' </summary>
        Public ReadOnly Property PointsUsed() As Long
            Get
                Return m_lInitialPointBalance - m_lPointBalance
            End Get
        End Property
        Public ReadOnly Property CashUsed() As Decimal
            Get
                Return m_dInitialCashBalance - m_dCashBalance
            End Get
        End Property
        ''' <summary>
        ''' The mirror of CashUsed. An initial 10.00 and 12.50 after gives 2.50 gained and -2.50
        ''' used.
        ''' </summary>
        Public ReadOnly Property CashGained() As Decimal
            Get
                Return m_dCashBalance - m_dInitialCashBalance
            End Get
        End Property
    End Class
    Public Class cCancelReservedPoints
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class
    ''' <summary>
    ''' m_bConnectionError is copied from the web result even when the request itself succeeded, so
    ''' callers can tell a network failure from a server rejection.
    ''' </summary>
    Public Class cAddTransactionResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_bConnectionError As Boolean
    End Class
    ''' <summary>
    ''' InitItems keeps one entry per tender Offset in a SortedList. Several tender lines with the
    ''' same Offset add into the same object, and room-charge lines are subtracted from it.
    ''' </summary>
    Public Class cAtreeMoPaymentItem
        Public m_dAmountPaid As Decimal
        Public m_szCardNumber As String = String.Empty
        Public m_dtPaymentDate As Date
        Public m_szPaymentDesc As String = String.Empty
        Public m_ePaymentMethodID As eNumPaymentMethodID
        Public m_iPointsReservationCode As Integer
        ''' <summary>
        ''' Only TotalTender and ChargeToRoom lines change this object. Any other line type leaves
        ''' it untouched.
        ''' </summary>
        Public Sub InitFromTransItem(ByVal objItem As cTransItem, ByVal objTrans As cTransaction, bReverse As Boolean)
            Dim dItemPrice As Decimal = objItem.TotalValue
            Select Case objItem.LineType
                Case cTransItem.eLineTypes.TotalTender
                    If bReverse Then
                        ' Tender lines add their TotalValue to the running amount in both modes.
                        ' That running amount is what AddTransaction sums into PaidAmount.
                        m_dAmountPaid += dItemPrice
                    Else
                        m_dAmountPaid += dItemPrice
                    End If
                    ' Card number, date, description and method are overwritten on each call, so
                    ' with several tenders on one Offset the last line's details win while the
                    ' amounts add up.
                    m_szCardNumber = objItem.CardNoUsed
                    m_dtPaymentDate = objItem.DateTimeSold
                    m_szPaymentDesc = objItem.Description
                    ' Each media type listed here maps to Cash, Card, Point or Voucher. Any
                    ' unlisted media type becomes Other.
                    Select Case objItem.SalesGroup
                        Case cMediaRec.eNumMediaTypes.Cash
                            m_ePaymentMethodID = eNumPaymentMethodID.Cash
                        Case cMediaRec.eNumMediaTypes.Card1
                            m_ePaymentMethodID = eNumPaymentMethodID.Card
                        Case cMediaRec.eNumMediaTypes.ChargeToRoom
                            m_ePaymentMethodID = eNumPaymentMethodID.Card
                        Case cMediaRec.eNumMediaTypes.CBS_Points
                            m_ePaymentMethodID = eNumPaymentMethodID.Point
                        Case cMediaRec.eNumMediaTypes.Pepper
                            m_ePaymentMethodID = eNumPaymentMethodID.Point
                        Case cMediaRec.eNumMediaTypes.Blit2Voucher
                            m_ePaymentMethodID = eNumPaymentMethodID.Voucher
                        Case cMediaRec.eNumMediaTypes.PostOffice
                            m_ePaymentMethodID = eNumPaymentMethodID.Voucher
                        Case cMediaRec.eNumMediaTypes.Gift
                            m_ePaymentMethodID = eNumPaymentMethodID.Voucher
                        Case cMediaRec.eNumMediaTypes.BacsServe
                            m_ePaymentMethodID = eNumPaymentMethodID.Voucher
                        Case cMediaRec.eNumMediaTypes.BacsWebPay
                            m_ePaymentMethodID = eNumPaymentMethodID.Voucher
                        Case cMediaRec.eNumMediaTypes.GlassDoor
                            m_ePaymentMethodID = eNumPaymentMethodID.Voucher
                        Case cMediaRec.eNumMediaTypes.FriendlyTokens
                            m_ePaymentMethodID = eNumPaymentMethodID.Voucher
                        Case cMediaRec.eNumMediaTypes.GooglePlay
                            m_ePaymentMethodID = eNumPaymentMethodID.Voucher
                        Case cMediaRec.eNumMediaTypes.PayPal
                            m_ePaymentMethodID = eNumPaymentMethodID.Voucher
                        Case cMediaRec.eNumMediaTypes.E_Voucher
                            m_ePaymentMethodID = eNumPaymentMethodID.Voucher
                        Case cMediaRec.eNumMediaTypes.SagePay
                            m_ePaymentMethodID = eNumPaymentMethodID.Card
                        Case Else
                            m_ePaymentMethodID = eNumPaymentMethodID.Other
                    End Select

                ' Room-charge lines reduce the amount of the payment they are attached to.
                ' InitItems chooses that payment by matching Offset, or else the first one in the
                ' list.
                Case cTransItem.eLineTypes.ChargeToRoom
                    If bReverse Then
                        m_dAmountPaid -= dItemPrice
                    Else
                        m_dAmountPaid -= dItemPrice
                    End If

            End Select
        End Sub
        ''' <summary>
        ''' Always builds an object, even for a zero amount. The last field passes False as its
        ''' final argument and every earlier one passes True, the same pattern used by every object
        ''' in this class, so keep PointsReservationCode last or move the False with it.
        ''' </summary>
        Public ReadOnly Property Json As String
            Get
                Dim szJ As String = ""
                szJ += "{"
                szJ += cUtilities.AddJSONField("AmountPaid", m_dAmountPaid, False, True)
                szJ += cUtilities.AddJSONField("CardNumber", m_szCardNumber, True, True)
                ' Dates use the three-argument overload, which takes no final argument in this
                ' call.
                szJ += cUtilities.AddJSONField("PaymentDate", m_dtPaymentDate, True)
                szJ += cUtilities.AddJSONField("PaymentDesc", m_szPaymentDesc, True, True)
                szJ += cUtilities.AddJSONField("PaymentMethodID", CInt(m_ePaymentMethodID), False, True)
                szJ += cUtilities.AddJSONField("PointsReservationCode", m_iPointsReservationCode, False, False)
                szJ += "}"
                Return szJ
            End Get
        End Property
    End Class
    ''' <summary>
    ''' InitItems keeps one entry per original line number. InitFromTransItem adds into the numeric
    ''' fields instead of overwriting them, so one object can take the original line and then the
    ''' matching refund line.
    ''' </summary>
    Public Class cAtreeMoOrderItem
        Public m_lLineNum As Long
        Public m_szItemID As String
        Public m_szItemName As String
        Public m_szItemGroupName As String
        Public m_szItemSubGroupName As String
        Public m_lPriceLevel As Long
        Public m_szSalesGroupID As String
        Public m_szItemDesc As String
        Public m_dItemPrice As Decimal
        Public m_dQuantity As Decimal
        Public m_dTotalPrice As Decimal
        Public m_dTax As Decimal
        Public m_dGross As Decimal
        Public m_bRefunded As Boolean
        Public m_dAtreemoDiscountAmount As Decimal
        Public m_dAllDiscountsAmount As Decimal
        Public m_dAdjustmentAmount As Decimal
        Public m_dServiceChargeAmount As Decimal
        Public m_szProductCode As String
        Private m_szVoucherCode As String
        ''' <summary>
        ''' Set by every branch of InitFromTransItem except a ttVoucher line that is not a service
        ''' charge. While it is False, Json returns an empty string and AddTransaction leaves the
        ''' item out of OrderItems.
        ''' </summary>
        Public m_bActioned As Boolean
        Public m_eLineType As cTransItem.eLineTypes
        Public m_bAddsToSubTotal As Boolean
        Public m_bIsServiceCharge As Boolean

        ''' <summary>
        ''' Never returns Nothing, so callers can test Length without a null check. An item that
        ''' never saw a voucher returns an empty string.
        ''' </summary>
        Public ReadOnly Property VoucherCode() As String
            Get
                If m_szVoucherCode Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szVoucherCode
                End If

            End Get
        End Property
        ''' <summary>
        ''' True only when a reversal has been applied and both net gross and net quantity are
        ''' exactly zero. Example: if the original line had quantity 2 and gross 10.00 and the
        ''' refund line brings quantity -2 and gross -10.00, both nets are 0 and the item counts as
        ''' fully refunded.
        ''' </summary>
        Public ReadOnly Property IsTotalRefuned() As Boolean
            Get
                If m_bRefunded Then
                    If m_dGross = 0 Then
                        If m_dQuantity = 0 Then
                            Return True
                        End If
                    End If
                End If
                Return False

            End Get
        End Property

        ''' <summary>
        ''' Reads every value from the transaction line before the Select, then adds those values
        ''' into this object's totals according to the line type. Reversal lines are added with
        ''' their own signs, so a full refund nets the totals towards zero.
        ''' </summary>
        Public Sub InitFromTransItem(ByVal objItem As cTransItem, ByVal objTrans As cTransaction, bReverse As Boolean)
            Dim dItemPrice As Decimal = objItem.TotalValue
            ' The discount is negated so that it is stored as a positive amount. Example: if
            ' Discount(False) returns -1.50, dAllDiscounts is 1.50.
            Dim dAllDiscounts As Decimal = -objItem.Discount(False)
            Dim dWaiterCharge As Decimal = objItem.ServiceCharge
            Dim dQuantity As Double = objItem.StockQuantity
            Dim dTaxAmount As Double = objItem.TotalTax
            Dim dItemPriceEach As Decimal = objItem.ItemPrice
            Dim iSalesGroup As Integer = objItem.SalesGroup
            Dim dAtreemoDiuscount As Decimal = -objItem.Discount(FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.Atreemo)
            ' The part of all discounts that did not come from this voucher system. Example: 1.50
            ' of all discounts minus 1.00 from the voucher system gives 0.50 adjustment.
            Dim dAdjustmentAmount As Decimal = dAllDiscounts - dAtreemoDiuscount
            ' Only marks the item as refunded. The amounts are not negated here.
            If bReverse Then
                m_bRefunded = True
            End If
            m_lLineNum = objItem.OriginalLineNum
            m_eLineType = objItem.LineType
            m_bAddsToSubTotal = objItem.AddToSubTotal
            m_bIsServiceCharge = objItem.IsServiceCharge
            Select Case objItem.LineType
                Case cTransItem.eLineTypes.NoSale
                    m_bActioned = True
                    m_dGross += 0
                    m_szItemDesc = objItem.Description
                    m_szItemID = "NOSALE"
                    m_szItemName = objItem.Description
                    m_dItemPrice = 0
                    m_szProductCode = m_szItemID
                    m_szSalesGroupID = ""
                    If bReverse Then
                        m_dQuantity -= 1
                    Else
                        m_dQuantity += 1
                    End If
                    m_dTax += 0
                    m_dTotalPrice += 0
                    m_szVoucherCode = ""
                ' Real sale items are the only type that carries discounts, service charge and a
                ' group lookup. AddTransaction also reads only these items for its discount,
                ' service and tax totals.
                Case cTransItem.eLineTypes.Item
                    m_bActioned = True
                    m_dAllDiscountsAmount += dAllDiscounts
                    m_dAtreemoDiscountAmount += dAtreemoDiuscount
                    m_dAdjustmentAmount += dAdjustmentAmount
                    m_dServiceChargeAmount += dWaiterCharge
                    m_dGross += dItemPrice
                    m_szItemDesc = objItem.Description
                    m_lPriceLevel = objItem.PriceLevel
                    ' Group names come from the cached sales group record and then its major
                    ' group. Either name stays Nothing when its record is not found.
                    Dim objMg As cSalesGroupRec = New cSalesGroups().FindCache(objItem.SalesGroup)
                    If objMg IsNot Nothing Then
                        m_szItemGroupName = objMg.Description
                        Dim objMjr As cMajorGroupRec = New cMajorGroups().FindCache(objMg.m_iMajorGroup)
                        If objMjr IsNot Nothing Then
                            m_szItemSubGroupName = objMjr.Description
                        End If
                    End If
                    ' The line's Offset is sent as both ItemID and ProductCode. The sales group
                    ' number is converted implicitly to text for SalesGroupID.
                    m_szItemID = objItem.Offset
                    m_szItemName = objItem.Description
                    m_szSalesGroupID = iSalesGroup
                    m_dItemPrice = dItemPriceEach
                    m_szProductCode = m_szItemID
                    m_dQuantity += dQuantity
                    m_dTax += dTaxAmount
                    m_dTotalPrice += dItemPrice
                    ' Takes the first non-empty code among this line's vouchers from the loyalty
                    ' voucher system. An item with no such voucher keeps whatever code it had
                    ' before.
                    Dim arr As ArrayList = objItem.GetVouchersUsed(objTrans, FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.Atreemo)
                    If arr IsNot Nothing Then
                        If arr.Count >= 1 Then
                            For Each objI As cTransItem In arr
                                If objI.VoucherCodeUsed.Length > 0 Then
                                    m_szVoucherCode = objI.VoucherCodeUsed
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                ' From here on, each non-item line type has the same shape: a fixed ItemID reused
                ' as ProductCode, an empty SalesGroupID, zero tax, and the line's own price,
                ' quantity and total. Only the ItemID text differs between branches.
                Case cTransItem.eLineTypes.EftGratuity
                    m_bActioned = True
                    m_dGross += dItemPrice
                    m_szItemDesc = objItem.Description
                    m_szItemID = "EFTGRATUITY"
                    m_szItemName = objItem.Description
                    m_dItemPrice = dItemPriceEach
                    m_szSalesGroupID = ""
                    m_szProductCode = m_szItemID
                    m_dQuantity += dQuantity
                    m_dTax += 0
                    m_dTotalPrice += dItemPrice
                    m_szVoucherCode = ""
                Case cTransItem.eLineTypes.Charity
                    m_bActioned = True
                    m_dGross += dItemPrice
                    m_szItemDesc = objItem.Description
                    m_szItemID = "EFTCHARITYDONATION"
                    m_szItemName = objItem.Description
                    m_dItemPrice = dItemPriceEach
                    m_szProductCode = m_szItemID
                    m_szSalesGroupID = ""
                    m_dQuantity += dQuantity
                    m_dTax += 0
                    m_dTotalPrice += dItemPrice
                    m_szVoucherCode = ""
                Case cTransItem.eLineTypes.PayAtTableCharge
                    m_bActioned = True
                    m_dGross += dItemPrice
                    m_szItemDesc = objItem.Description
                    m_szItemID = "EXTRACHARGE"
                    m_szItemName = objItem.Description
                    m_dItemPrice = dItemPriceEach
                    m_szProductCode = m_szItemID
                    m_szSalesGroupID = ""
                    m_dQuantity += dQuantity
                    m_dTax += 0
                    m_dTotalPrice += dItemPrice
                    m_szVoucherCode = ""
                Case cTransItem.eLineTypes.PaidOut
                    m_bActioned = True
                    m_dGross += dItemPrice
                    m_szItemDesc = objItem.Description
                    m_szItemID = "PAIDOUT"
                    m_szItemName = objItem.Description
                    m_dItemPrice = dItemPriceEach
                    m_szProductCode = m_szItemID
                    m_szSalesGroupID = ""
                    m_dQuantity += dQuantity
                    m_dTax += 0
                    m_dTotalPrice += dItemPrice
                    m_szVoucherCode = ""
                Case cTransItem.eLineTypes.AddLedgerSettlement
                    m_bActioned = True
                    m_dGross += dItemPrice
                    m_szItemDesc = objItem.Description
                    m_szItemID = "LEDGERSETTLEMENT"
                    m_szItemName = objItem.Description
                    m_dItemPrice = dItemPriceEach
                    m_szProductCode = m_szItemID
                    m_szSalesGroupID = ""
                    m_dQuantity += dQuantity
                    m_dTax += 0
                    m_dTotalPrice += dItemPrice
                    m_szVoucherCode = ""
                Case cTransItem.eLineTypes.AddToDeposit
                    m_bActioned = True
                    m_dGross += dItemPrice
                    m_szItemDesc = objItem.Description
                    m_szItemID = "DEPOSITRECIEVED"
                    m_szItemName = objItem.Description
                    m_dItemPrice = dItemPriceEach
                    m_szProductCode = m_szItemID
                    m_szSalesGroupID = ""
                    m_dQuantity += dQuantity
                    m_dTax += 0
                    m_dTotalPrice += dItemPrice
                    m_szVoucherCode = ""
                Case cTransItem.eLineTypes.GiftCardSale
                    m_bActioned = True
                    m_dGross += dItemPrice
                    m_szItemDesc = objItem.Description
                    m_szItemID = "GIFTCARD"
                    m_szItemName = objItem.Description
                    m_dItemPrice = dItemPriceEach
                    m_szProductCode = m_szItemID
                    m_szSalesGroupID = ""
                    m_dQuantity += dQuantity
                    m_dTax += 0
                    m_dTotalPrice += dItemPrice
                    m_szVoucherCode = ""
                Case cTransItem.eLineTypes.Floatr
                    m_bActioned = True
                    m_dGross += dItemPrice
                    m_szItemDesc = objItem.Description
                    m_szItemID = "PAIDIN"
                    m_szItemName = objItem.Description
                    m_dItemPrice = dItemPriceEach
                    m_szProductCode = m_szItemID
                    m_szSalesGroupID = ""
                    m_dQuantity += dQuantity
                    m_dTax += 0
                    m_dTotalPrice += dItemPrice
                    m_szVoucherCode = ""
                Case cTransItem.eLineTypes.RoomCharge
                    m_bActioned = True
                    m_dGross += dItemPrice
                    m_szItemDesc = objItem.Description
                    m_szItemID = "ROOMCHARGE"
                    m_szItemName = objItem.Description
                    m_dItemPrice = dItemPriceEach
                    m_szProductCode = m_szItemID
                    m_szSalesGroupID = ""
                    m_dQuantity += dQuantity
                    m_dTax += 0
                    m_dTotalPrice += dItemPrice
                    m_szVoucherCode = ""
                Case cTransItem.eLineTypes.OnAccount
                    m_bActioned = True
                    m_dGross += dItemPrice
                    m_szItemDesc = objItem.Description
                    m_szItemID = "ONACCOUNT"
                    m_szItemName = objItem.Description
                    m_dItemPrice = dItemPriceEach
                    m_szProductCode = m_szItemID
                    m_szSalesGroupID = ""
                    m_dQuantity += dQuantity
                    m_dTax += 0
                    m_dTotalPrice += dItemPrice
                    m_szVoucherCode = ""
                Case cTransItem.eLineTypes.Tip
                    m_bActioned = True
                    m_dGross += dItemPrice
                    m_szItemDesc = objItem.Description
                    m_szItemID = "TIP"
                    m_szItemName = objItem.Description
                    m_dItemPrice = dItemPriceEach
                    m_szProductCode = m_szItemID
                    m_szSalesGroupID = ""
                    m_dQuantity += dQuantity
                    m_dTax += 0
                    m_dTotalPrice += dItemPrice
                    m_szVoucherCode = ""
                ' A voucher line becomes an order item only when it is a service charge. Unlike
                ' the other fixed-code branches, it keeps the line's tax.
                Case cTransItem.eLineTypes.ttVoucher
                    If objItem.IsServiceCharge Then
                        m_bActioned = True
                        m_dGross += dItemPrice
                        m_szItemDesc = objItem.Description
                        m_szItemID = "SERVICECHARGE"
                        m_szItemName = objItem.Description
                        m_dItemPrice = dItemPriceEach
                        m_szProductCode = m_szItemID
                        m_szSalesGroupID = ""
                        m_dQuantity += dQuantity
                        m_dTax += dTaxAmount
                        m_dTotalPrice += dItemPrice
                        m_szVoucherCode = ""
                    End If
                ' Any line type not listed above is sent as OTHER with no tax, so new line types
                ' still reach the order without a code change.
                Case Else
                    m_bActioned = True
                    m_dGross += dItemPrice
                    m_szItemDesc = objItem.Description
                    m_szItemID = "OTHER"
                    m_szItemName = objItem.Description
                    m_dItemPrice = dItemPriceEach
                    m_szProductCode = m_szItemID
                    m_szSalesGroupID = ""
                    m_dQuantity += dQuantity
                    m_dTax += 0
                    m_dTotalPrice += dItemPrice
                    m_szVoucherCode = ""
            End Select

        End Sub

        ''' <summary>
        ''' TotalPrice is sent net of all discounts and rounded to two places. Example: a total of
        ''' 10.00 with 1.50 of discounts sends 8.50, while Gross still sends the undiscounted value.
        ''' </summary>
        Public ReadOnly Property Json As String
            Get
                Dim szJ As String = ""
                If m_bActioned Then
                    Dim dNet As Decimal = Math.Round(m_dTotalPrice - m_dAllDiscountsAmount, 2)

                    szJ += "{"
                    ' DiscountAmount carries only the voucher-system share, and AdjustmentAmount
                    ' carries the rest. Together they add up to the full discount that was taken
                    ' off TotalPrice.
                    szJ += cUtilities.AddJSONField("DiscountAmount", m_dAtreemoDiscountAmount, False, True)
                    szJ += cUtilities.AddJSONField("AdjustmentAmount", m_dAdjustmentAmount, False, True)
                    szJ += cUtilities.AddJSONField("Gross", m_dGross, False, True)
                    szJ += cUtilities.AddJSONField("ItemDesc", m_szItemDesc, True, True)
                    szJ += cUtilities.AddJSONField("ItemGroupName", m_szItemGroupName, True, True)
                    szJ += cUtilities.AddJSONField("ItemID", m_szItemID, True, True)
                    szJ += cUtilities.AddJSONField("SalesGroupID", m_szSalesGroupID, True, True)
                    szJ += cUtilities.AddJSONField("ItemName", m_szItemName, True, True)
                    szJ += cUtilities.AddJSONField("ItemPrice", m_dItemPrice, False, True)
                    szJ += cUtilities.AddJSONField("ItemSubGroupName", m_szItemSubGroupName, True, True)
                    szJ += cUtilities.AddJSONField("PriceLevel", m_lPriceLevel, False, True)
                    szJ += cUtilities.AddJSONField("ProductCode", m_szProductCode, True, True)
                    szJ += cUtilities.AddJSONField("Quantity", m_dQuantity, False, True)
                    szJ += cUtilities.AddJSONField("Tax", m_dTax, False, True)
                    szJ += cUtilities.AddJSONField("TotalPrice", dNet, False, True)
                    szJ += cUtilities.AddJSONField("VoucherCode", m_szVoucherCode, True, False)
                    szJ += "}"
                End If
                Return szJ
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The Location object in v2 orders, holding the numeric site ID and the configured location
    ''' text.
    ''' </summary>
    Private Class AtreemoLocation
        Public ActeolSiteID As Long
        Public ExternalLocationID As String = ""
        ''' <summary>
        ''' Always closes with a trailing comma, because CreateOrderV2 writes more fields after it.
        ''' </summary>
        ReadOnly Property Json As String
            Get
                Dim szJ As String = ""
                szJ += cUtilities.AddJSONStartObject("Location")
                szJ += cUtilities.AddJSONField("ActeolSiteID", ActeolSiteID, False, True)
                szJ += cUtilities.AddJSONField("ExternalLocationID", ExternalLocationID, True, False)
                szJ += cUtilities.AddJSONEndObject(True)
                Return szJ
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Delivery address nested inside OrderDelivery. CreateOrderV2 fills only the two address
    ''' lines, city, country and zip.
    ''' </summary>
    Private Class AtreemoShpipping_Address
        Public Address1 As String = ""
        Public Address2 As String = ""
        Public City As String = ""
        Public Company As String = ""
        Public Country As String = ""
        Public First_name As String = ""
        Public Last_name As String = ""
        Public Latitude As Double
        Public Longitude As Double
        Public Phone As String = ""
        Public Province As String = ""
        Public Zip As String = ""
        Public Name As String = ""
        Public Country_code As String = ""
        Public Province_code As String = ""
        ''' <summary>
        ''' bAddComma decides whether a comma follows the closing brace. OrderDelivery passes False
        ''' because the address is its last member.
        ''' </summary>
        Public Function Json(ByVal bAddComma As Boolean) As String
            Dim szJ As String = ""
            szJ += cUtilities.AddJSONStartObject("Shpipping_Address")
            szJ += cUtilities.AddJSONField("address1", Address1, True, True)
            szJ += cUtilities.AddJSONField("address2", Address2, True, True)
            szJ += cUtilities.AddJSONField("city", City, True, True)
            szJ += cUtilities.AddJSONField("company", Company, True, True)
            szJ += cUtilities.AddJSONField("country", Country, True, True)
            szJ += cUtilities.AddJSONField("first_name", First_name, True, True)
            szJ += cUtilities.AddJSONField("last_name", Last_name, True, True)
            szJ += cUtilities.AddJSONField("latitude", Latitude, True, True)
            szJ += cUtilities.AddJSONField("longitude", Longitude, True, True)
            szJ += cUtilities.AddJSONField("phone", Phone, True, True)
            szJ += cUtilities.AddJSONField("province", Province, True, True)
            szJ += cUtilities.AddJSONField("zip", Zip, True, True)
            szJ += cUtilities.AddJSONField("name", Name, True, True)
            szJ += cUtilities.AddJSONField("country_code", Country_code, True, True)
            szJ += cUtilities.AddJSONField("province_code", Province_code, True, False)
            szJ += cUtilities.AddJSONEndObject(bAddComma)
            Return szJ
        End Function
    End Class
    ''' <summary>
    ''' Nested inside CustomerDetails and always written as that object's last member.
    ''' </summary>
    Private Class AtreemoExternalIdentifier
        Public ExternalID As String = ""
        Public ExternalSource As String = ""
        Public Function Json(ByVal bAddComma As Boolean) As String
            Dim szJ As String = ""
            szJ += cUtilities.AddJSONStartObject("ExternalIdentifier")
            szJ += cUtilities.AddJSONField("ExternalID", ExternalID, True, True)
            szJ += cUtilities.AddJSONField("ExternalSource", ExternalSource, True, False)
            szJ += cUtilities.AddJSONEndObject(bAddComma)
            Return szJ
        End Function
    End Class
    ''' <summary>
    ''' CustomerDetails in a v2 sub-transaction. CardToken is the last field unless an external
    ''' identifier follows it.
    ''' </summary>
    Private Class AtreemoCustomerDetails
        Public CtcID As Long
        Public MemberNumber As String = ""
        Public CardToken As String = ""
        Public ExternalIdentifier As AtreemoExternalIdentifier
        Public Function Json(ByVal bAddComma As Boolean) As String
            Dim szJ As String = ""
            szJ += cUtilities.AddJSONStartObject("CustomerDetails")
            szJ += cUtilities.AddJSONField("CtcID", CtcID, False, True)
            szJ += cUtilities.AddJSONField("MemberNumber", MemberNumber, True, True)
            ' The comma after CardToken depends on whether ExternalIdentifier is written next.
            ' Without that check the object would end in a trailing comma or run two members
            ' together.
            If ExternalIdentifier IsNot Nothing Then
                szJ += cUtilities.AddJSONField("CardToken", CardToken, True, True)
                szJ += ExternalIdentifier.Json(False)
            Else
                szJ += cUtilities.AddJSONField("CardToken", CardToken, True, False)
            End If
            szJ += cUtilities.AddJSONEndObject(bAddComma)
            Return szJ
        End Function
    End Class
    ''' <summary>
    ''' OrderDelivery is built only for web-order transactions. Unset dates are left out of the JSON
    ''' entirely.
    ''' </summary>
    Private Class AtreemoOrderDelivery
        Public DeliveryId As String = ""
        Public Enabled As Boolean
        Public DeliveryMode As String = ""
        Public DeliveryState As String = ""
        Public CollectionCode As String = ""
        Public DeliveryInfo As String = ""
        Public DeliveryDueTime As Date
        Public DeliveryTime As Date
        Public DeliveredTime As Date
        Public ProductionDueTime As Date
        Public Prepaid As Boolean
        Public DeliveryOrigin As String = ""
        Public DeviceName As String = ""
        Public Shpipping_Address As AtreemoShpipping_Address
        Public Function Json(ByVal bAddComma As Boolean) As String
            Dim szJ As String = ""
            szJ += cUtilities.AddJSONStartObject("OrderDelivery")
            szJ += cUtilities.AddJSONField("deliveryId", DeliveryId, True, True)
            szJ += cUtilities.AddJSONField("enabled", Enabled, False, True)
            szJ += cUtilities.AddJSONField("deliveryMode", DeliveryMode, True, True)
            szJ += cUtilities.AddJSONField("deliveryState", DeliveryState, True, True)
            szJ += cUtilities.AddJSONField("collectionCode", CollectionCode, True, True)
            szJ += cUtilities.AddJSONField("deliveryInfo", DeliveryInfo, True, True)
            ' Dates with a year of 1900 or earlier, including the default Date value with year 1,
            ' are treated as unset and omitted. CreateOrderV2 sets only DeliveryTime, so the other
            ' three are always omitted.
            If DeliveryDueTime.Year > 1900 Then
                szJ += cUtilities.AddJSONField("deliveryDueTime", DeliveryDueTime, True)
            End If
            If DeliveryTime.Year > 1900 Then
                szJ += cUtilities.AddJSONField("deliveryTime", DeliveryTime, True)
            End If
            If DeliveredTime.Year > 1900 Then
                szJ += cUtilities.AddJSONField("deliveredTime", DeliveredTime, True)
            End If
            If ProductionDueTime.Year > 1900 Then
                szJ += cUtilities.AddJSONField("productionDueTime", ProductionDueTime, True)
            End If
            szJ += cUtilities.AddJSONField("prepaid", Prepaid, False, True)
            szJ += cUtilities.AddJSONField("deliveryOrigin", DeliveryOrigin, True, True)
            ' The comma after deviceName depends on whether the address object follows, which
            ' keeps deviceName as the last field when there is no address.
            If Shpipping_Address IsNot Nothing Then
                szJ += cUtilities.AddJSONField("deviceName", DeviceName, True, True)
                szJ += Shpipping_Address.Json(False)
            Else
                szJ += cUtilities.AddJSONField("deviceName", DeviceName, True, False)
            End If
            szJ += cUtilities.AddJSONEndObject(bAddComma)
            Return szJ
        End Function
    End Class

    ''' <summary>
    ''' CreateOrderV2 sets only ReservationReference and SupplierCode, so BookingSector is sent as
    ''' 0.
    ''' </summary>
    Public Class AtreemoBookingReference
        Public ReservationReference As String
        Public SupplierCode As Long
        Public BookingSector As Long
        Public Function Json(ByVal bAddComma As Boolean) As String
            Dim szJ As String = ""
            szJ += cUtilities.AddJSONStartObject("BookingReference")
            szJ += cUtilities.AddJSONField("ReservationReference", ReservationReference, True, True)
            szJ += cUtilities.AddJSONField("SupplierCode", SupplierCode, False, True)
            szJ += cUtilities.AddJSONField("BookingSector", BookingSector, False, False)
            szJ += cUtilities.AddJSONEndObject(bAddComma)
            Return szJ
        End Function
    End Class
    Public Class cBrandRec
        Public BrandID As Long
        Public BrandName As String
        Public IsMasterBrand As Boolean
    End Class

    Public Class cGetBrandsResult
        Public m_bError As Boolean
        Public m_szError As String = ""
        Public m_arrBrands As List(Of cBrandRec)
    End Class

    ''' <summary>
    ''' One weekday choice. m_lID 1 to 7 stands for Monday to Sunday, and 8 matches any day.
    ''' </summary>
    Public Class cWeekDayRec
        Public m_lID As Long
        Public m_szName As String
        Public m_bIsSelected As Boolean
        Public m_szTags As String
        ''' <summary>
        ''' Returns the selection flag only when the date falls on this record's day, and False
        ''' otherwise. Example: ID 3 with m_bIsSelected True gives True for any Wednesday and False
        ''' for a Thursday; ID 8 returns m_bIsSelected for every date.
        ''' </summary>
        Public Function InDatePeriod(ByVal dtDate As Date) As Boolean
            Select Case m_lID
                Case 1
                    If dtDate.DayOfWeek = DayOfWeek.Monday Then
                        Return m_bIsSelected
                    End If
                Case 2
                    If dtDate.DayOfWeek = DayOfWeek.Tuesday Then
                        Return m_bIsSelected
                    End If
                Case 3
                    If dtDate.DayOfWeek = DayOfWeek.Wednesday Then
                        Return m_bIsSelected
                    End If
                Case 4
                    If dtDate.DayOfWeek = DayOfWeek.Thursday Then
                        Return m_bIsSelected
                    End If
                Case 5
                    If dtDate.DayOfWeek = DayOfWeek.Friday Then
                        Return m_bIsSelected
                    End If
                Case 6
                    If dtDate.DayOfWeek = DayOfWeek.Saturday Then
                        Return m_bIsSelected
                    End If
                Case 7
                    If dtDate.DayOfWeek = DayOfWeek.Sunday Then
                        Return m_bIsSelected
                    End If
                Case 8
                    Return m_bIsSelected
            End Select
            Return False

        End Function
    End Class
    Public Class cDayHoursRec
        Public m_lID As Long
        Public m_szName As String
        Public m_bIsSelected As Boolean
        Public m_szTags As String
        ''' <summary>
        ''' An ID of -1 matches any time. Otherwise the ID is a start hour and both that hour and
        ''' the next pass the test. Example: ID 14 gives iTo 15, so times from 14:00 to 15:59 return
        ''' m_bIsSelected.
        ''' </summary>
        Public Function InTimePeriod(ByVal dtDate As Date) As Boolean
            Select Case m_lID
                Case -1
                    Return m_bIsSelected
                Case Else
                    Dim iTo As Integer = m_lID + 1
                    If (dtDate.Hour >= m_lID AndAlso dtDate.Hour <= iTo) Then
                        Return m_bIsSelected
                    End If
            End Select
            Return False
        End Function
    End Class

    Public Class cLocationRec
        Public m_szLocationID As String
        Public m_szLocationName As String
        Public m_bSuspended As Boolean
    End Class
    ''' <summary>
    ''' m_arrLocations holds only locations that are not suspended, and it stays Nothing when the
    ''' request fails.
    ''' </summary>
    Public Class cGetLocationsResult
        Public m_bError As Boolean
        Public m_bResponse As Boolean
        Public m_szError As String
        Public m_arrLocations As List(Of cLocationRec)
    End Class

    Private m_objThisEcr As cECRRec
    Private m_szAppPath As String
    ''' <summary>
    ''' Every request and response from this class is logged under this log type.
    ''' </summary>
    Private m_eLogId As cLog.eLogType = cLog.eLogType.Web_Services
    Private m_szBaseURL As String
    Private m_iTimeOut As Integer
    Private m_szLocation As String
    Private m_szLocationID As String
    Private m_szCompanyCode As String
    ''' <summary>
    ''' Set True after a request has been replayed through the proxy without error.
    ''' </summary>
    Private m_bProxyFallBackOn As Boolean
    Private m_objWebRequests As cWebRequest = Nothing
    Private m_szUserName As String
    Private m_szPassword As String
    Private m_bKeepAliveService As Boolean
    Private m_bSendChunked As Boolean
    Private m_szVersionString As String = String.Empty
    ''' <summary>
    ''' Shared by every instance. It is set True when a new-API customer lookup gets HTTP 403
    ''' Forbidden, after which GetCustomer and GetCustomerId go straight to their _old versions.
    ''' GetAccessToken clears it whenever it has to fetch a new token.
    ''' </summary>
    Private Shared m_objOldApiFallBack As Boolean = False
    ''' <summary>
    ''' Shared token cache. It starts empty and is replaced only by a successful fetch, so a failed
    ''' fetch leaves the last good token in place.
    ''' </summary>
    Private Shared m_objToken As cGetAccessTokenResult = New cGetAccessTokenResult

    ''' <summary>
    ''' Replays a request through a proxy only when the direct attempt failed with a TLS error. The
    ''' proxy's result replaces the caller's result through ByRef, so callers check the outcome of
    ''' the replay, not of the first attempt.
    ''' </summary>
    Private Sub FallBackToProxy(ByRef objRes As cWebRequest.cWebRequestResult)
        If objRes Is Nothing Then
            Return
        End If
        If objRes.m_bTLSError Then
            cLog.Log(m_szAppPath, m_eLogId, "Falling Back To Proxy")
            ' The proxy request uses the global web service credentials and global proxy details,
            ' not this instance's user name and password.
            Dim objFileReq As cEPOSFileImportRequests = New cEPOSFileImportRequests(m_szCompanyCode, m_szLocation, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, m_objThisEcr, m_szAppPath, m_szVersionString, gblOptions.objProxyDetails)
            ' The method, URL, headers, body, content type and accept type recorded by the failed
            ' attempt are sent again unchanged, so the proxy repeats the exact request.
            objRes = objFileReq.ProxyRequest(objRes.m_szMethodUsed, objRes.m_szURLUsed, objRes.m_objHeaders, objRes.m_szDataToPostUsed, objRes.m_szContentTypeUsed, objRes.m_szAccecptUsed)
            objFileReq.Dispose()
            objFileReq = Nothing
            If objRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                m_bProxyFallBackOn = True
                cLog.Log(m_szAppPath, m_eLogId, "Falling Back OK")
            Else
                cLog.Log(m_szAppPath, m_eLogId, "Falling Back Error " & objRes.m_szError)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the Shared token when it is still valid for this instance's URL and credentials.
    ''' Otherwise it posts a password grant to the token path and caches the result only if token
    ''' text came back. MakeGetRequest, MakePostRequest and several public methods call this first.
    ''' </summary>
    Public Function GetAccessToken() As cGetAccessTokenResult


        Dim objRes As New cGetAccessTokenResult
        Dim objWebRes As cWebRequest.cWebRequestResult
        Dim szURL As String = MakeURL("token")
        objRes.m_szError = String.Empty
        objRes.m_szToken = String.Empty
        objRes.m_szData = String.Empty
        objRes.m_szURL = szURL
        objRes.m_szUserName = m_szUserName
        objRes.m_szPassword = m_szPassword
        ' The cached object itself is returned, not a copy, so callers share it with every other
        ' instance.
        If m_objToken.TokenValid(objRes.m_szURL, objRes.m_szUserName, objRes.m_szPassword) Then
            Return m_objToken
        End If
        ' A new token fetch re-enables the newer customer endpoints until the next 403 switches
        ' them off again.
        m_objOldApiFallBack = False
        If szURL.Length > 0 Then
            ' Form-encoded body for a password grant. User name and password are URL-encoded so
            ' characters such as & or = do not break the form.
            Dim szData As String = "grant_type=password&username=" & cUtilities.UrlEncode2(m_szUserName) & "&password=" & cUtilities.UrlEncode2(m_szPassword)
            ' The time is taken before the request, so the computed expiry is slightly earlier
            ' than the server's and the cache never outlives the real token.
            Dim dtNow As Date = Date.Now
            'Write Request

            objWebRes = m_objWebRequests.DoPostRequest(szURL, Nothing, szData, "application/x-www-form-urlencoded", String.Empty)
            ' Runs before the error check, so a TLS failure recovered through the proxy is handled
            ' as a success.
            FallBackToProxy(objWebRes)
            If objWebRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                objRes.m_szData = objWebRes.m_szData
                If objWebRes.m_szData.Length > 0 Then
                    Dim objJSON As New cSimpleJSONRead(objWebRes.m_szData)
                    Dim objT As cSimpleJSONRead.cFieldRec = objJSON.GetValue("access_token")
                    If objT IsNot Nothing Then
                        objRes.m_szToken = objT.StringValue
                    End If
                    objT = objJSON.GetValue("expires_in")
                    If objT IsNot Nothing Then
                        Dim lExpiresIn As Long = objT.LongValue
                        If lExpiresIn > 0 Then
                            ' Example: expires_in 3600 with dtNow 09:00 gives an expiry of 10:00.
                            ' A missing or zero value leaves the default date, so the token is
                            ' never reused.
                            objRes.m_dtExpireDate = dtNow.AddSeconds(lExpiresIn)
                        End If
                    End If
                    If objRes.m_szToken.Length = 0 Then
                        objRes.m_bError = True
                        objRes.m_szError = cUsrTxt.Txt("No Token")
                    Else
                        ' Only a result with token text replaces the Shared cache, so a failed
                        ' fetch never evicts a working token.
                        m_objToken = objRes
                    End If
                Else
                    objRes.m_bError = True
                    objRes.m_szError = cUsrTxt.Txt("No Response")
                End If
            Else
                ' HTTP 400 from the token path is reported as bad credentials. Other failures pass
                ' the web layer's error text through.
                If objWebRes.m_iStatusCode = Net.HttpStatusCode.BadRequest Then
                    objRes.m_bError = True
                    objRes.m_szError = "Invalid Credentials"
                Else
                    objRes.m_bError = True
                    objRes.m_szError = objWebRes.m_szError
                End If
            End If
        Else
            objRes.m_bError = True
            objRes.m_szError = cUsrTxt.Txt("No URL Configured")
        End If
        Return objRes
    End Function

    ''' <summary>
    ''' Joins the base URL and a path with exactly one slash. Example: base "svc" and part "token"
    ''' give "svc/token", and base "svc/" gives the same. An empty base returns an empty string,
    ''' which GetAccessToken reports as no URL configured.
    ''' </summary>
    Public Function MakeURL(ByVal szPart As String) As String
        Dim szAPI_URL As String = m_szBaseURL
        If szAPI_URL.Length > 0 Then
            If Not szAPI_URL.EndsWith("/") Then
                szAPI_URL &= "/"
            End If

            szAPI_URL &= szPart
        End If
        Return szAPI_URL
    End Function

    ''' <summary>
    ''' objToken is ByRef so that the first call fetches a token and hands it back. Callers making
    ''' several requests, such as GetCustomer, pass the same variable and reuse one token. A token
    ''' error is turned into a failed web result, so callers only ever check one result.
    ''' </summary>
    Private Function MakeGetRequest(ByVal szURLPart As String, ByRef objToken As cGetAccessTokenResult) As cWebRequest.cWebRequestResult
        If objToken Is Nothing Then
            objToken = GetAccessToken()
        End If
        Dim objWebRes As cWebRequest.cWebRequestResult
        If Not objToken.m_bError Then
            Dim objHeader As New cWebRequest.cHeaderInfo
            ' The bearer token goes in every request header. The URL part may already contain a
            ' query string, which MakeURL appends as it is.
            objHeader.AddHeader("Authorization", "Bearer " & objToken.m_szToken)
            Dim szURL As String = MakeURL(szURLPart)
            cLog.Log(m_szAppPath, m_eLogId, "GET Sending: To: " & szURL)
            objWebRes = m_objWebRequests.DoGETRequest(szURL, objHeader, "application/json", "application/json")
            If objWebRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                cLog.Log(m_szAppPath, m_eLogId, "GET Response: " & objWebRes.m_szData)
            Else
                cLog.Log(m_szAppPath, m_eLogId, "GET Error: " & CInt(objWebRes.m_iStatusCode))
            End If
            ' The proxy fallback runs after logging, so the log shows the direct attempt while the
            ' returned result may come from the proxy.
            FallBackToProxy(objWebRes)
        Else
            ' When the token fetch failed, a failed result is built locally and no request is
            ' sent.
            objWebRes = New cWebRequest.cWebRequestResult
            objWebRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError
            objWebRes.m_szError = DecodeError(objToken.m_szError)
        End If
        Return objWebRes
    End Function

    ''' <summary>
    ''' Same token handling and fallback as MakeGetRequest, but posts a JSON body, which is logged
    ''' before sending.
    ''' </summary>
    Private Function MakePostRequest(ByVal szURLPart As String, ByRef objToken As cGetAccessTokenResult, ByVal szData As String) As cWebRequest.cWebRequestResult
        If objToken Is Nothing Then
            objToken = GetAccessToken()
        End If
        Dim objWebRes As cWebRequest.cWebRequestResult
        If Not objToken.m_bError Then
            Dim objHeader As New cWebRequest.cHeaderInfo
            objHeader.AddHeader("Authorization", "Bearer " & objToken.m_szToken)
            Dim szURL As String = MakeURL(szURLPart)
            cLog.Log(m_szAppPath, m_eLogId, "POST Sending: To: " & szURL)
            cLog.Log(m_szAppPath, m_eLogId, "POST Data: " & szData)
            objWebRes = m_objWebRequests.DoPostRequest(szURL, objHeader, szData, "application/json", "application/json")
            If objWebRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                cLog.Log(m_szAppPath, m_eLogId, "POST Response: " & objWebRes.m_szData)
            Else
                cLog.Log(m_szAppPath, m_eLogId, "POST Error: " & CInt(objWebRes.m_iStatusCode))
            End If
            FallBackToProxy(objWebRes)
        Else
            objWebRes = New cWebRequest.cWebRequestResult
            objWebRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError
            objWebRes.m_szError = DecodeError(objToken.m_szError)
        End If
        Return objWebRes
    End Function

    ''' <summary>
    ''' Posts prebuilt order JSON to one of two transaction endpoints. bNewEndpoint selects the
    ''' order endpoint that matches the v2 JSON shape.
    ''' </summary>
    Public Function SendTransaction(ByVal szJson As String, ByVal bNewEndpoint As Boolean) As cAddTransactionResult
        Dim objToken As cGetAccessTokenResult = Nothing
        Dim objRes As New cAddTransactionResult

        Dim szAddPart As String = ""
        If bNewEndpoint Then
            szAddPart = "api/Transaction/PostOrder"
        Else
            szAddPart = "api/Transaction/Post"
        End If
        Dim objWebRes As cWebRequest.cWebRequestResult = MakePostRequest(szAddPart, objToken, szJson)
        If objWebRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            Dim objJSON As New cSimpleJSONRead(objWebRes.m_szData)
            Dim bGoodResponse As Boolean
            ' The two endpoints answer in different shapes. A top-level response field means the
            ' older shape with an error field; otherwise ResponseStatus and the first error
            ' description are read.
            If objJSON.HasField("response") Then
                bGoodResponse = objJSON.GetBool("response")
                objRes.m_szError = objJSON.GetString("error")
            Else
                bGoodResponse = objJSON.GetBool("ResponseStatus")
                objRes.m_szError = objJSON.GetString("errors[0].errordescription")
            End If
            objRes.m_bError = Not bGoodResponse

        Else
            objRes.m_bError = True
            objRes.m_szError = DecodeError(objWebRes.m_szError)
        End If
        ' Copied in every case, so a caller can tell a network failure, and perhaps retry later,
        ' from a server rejection.
        objRes.m_bConnectionError = objWebRes.m_bConnectError
        Return objRes
    End Function

    ''' <summary>
    ''' Credits or reverses loyalty for a transaction's qualifying amount against the customer on
    ''' the transaction. If there is no customer, no customer number, or the amount is zero, it
    ''' returns an empty result with no error and makes no request.
    ''' </summary>
    Public Function EarnLoyalty(ByVal objTrans As cTransaction, ByVal szReceiptNo As String, ByVal iTransPos As Integer, ByVal szCurrentTransGUID As String, ByVal objGetTransResult As frmRefundTransaction.cGetTransactionResult) As cUsePointsResult
        Dim objResult As New cAtreemoRequests.cUsePointsResult
        Dim objCustomerLine As cTransItem = Nothing
        ' The last customer line recorded at this TransPos is used, so a customer changed mid-sale
        ' ends up as the later one.
        Dim arrCustomerItems As ArrayList = objTrans.GetLineItemsNotCorrectedWithTransPOS(cTransItem.eLineTypes.ttCustomer, iTransPos)
        If arrCustomerItems.Count > 0 Then
            objCustomerLine = arrCustomerItems.Item(arrCustomerItems.Count - 1)
        End If
        If objGetTransResult IsNot Nothing Then
            If objGetTransResult.m_objTrans IsNot Nothing Then
                If objCustomerLine Is Nothing Then
                    If objGetTransResult.m_objTrans.m_arrCustomers IsNot Nothing Then
                        ' For a refund with no customer line of its own, the customer is taken
                        ' from the original transaction's records. The loop keeps the last
                        ' ttCustomer entry it finds.
                        For Each objCust As frmRefundTransaction.cRefundItemRec In objGetTransResult.m_objTrans.m_arrCustomers
                            If objCust.m_eLineType = cTransItem.eLineTypes.ttCustomer Then
                                objCustomerLine = New cTransItem
                                objCustomerLine.LineType = objCust.m_eLineType
                                objCustomerLine.CustomerNo = objCust.m_lCustomerNo
                                objCustomerLine.CardNoUsed = objCust.m_szCardNoUsed
                            End If
                        Next
                    End If
                End If
                Dim iNewTransPos As Integer = objGetTransResult.m_objTrans.m_objTransaction.m_iTransPos
                szCurrentTransGUID = objGetTransResult.m_objTrans.m_objTransaction.m_szTransactionGUID
            End If
        End If

        ' The amount comes from the transaction's loyalty-qualifying balance, not its payment
        ' total.
        Dim objLoyaltyResult As cLoyaltyPointsResult = objTrans.LoyaltyQualifyBalance(False)
        If objCustomerLine IsNot Nothing Then
            If objCustomerLine.CustomerNo > 0 Then
                Dim dTotalValue As Decimal = objLoyaltyResult.m_dQualBalance
                ' On a refund the value is negated here and again inside BurnEarnPointsByAmount,
                ' which also swaps eEarn for eBurn. Example: if the qualifying balance were
                ' -12.50, it becomes 12.50 here and -12.50 in the burn request.
                If objTrans.RefundFlags.IsRefund Then
                    dTotalValue = dTotalValue * -1
                End If
                If dTotalValue <> 0 Then
                    objResult = BurnEarnPointsByAmount(cAtreemoRequests.eMethod.eEarn, dTotalValue, objCustomerLine.CustomerNo, objTrans.RefundFlags.IsRefund, False, objCustomerLine.PepperLocationID)
                End If
            End If
        End If
        Return objResult
    End Function
    ''' <summary>
    ''' Fills order items and payments from one transaction. Lines that add to the subtotal become
    ''' order items keyed by original line number; tenders and room charges become payments keyed by
    ''' Offset. With bReverse, subtotal lines are folded into items that already exist instead of
    ''' creating new ones.
    ''' </summary>
    Private Sub InitItems(ByVal objTrans As cTransaction, ByRef arrAtreemoItems As ArrayList, ByRef arrPaymentItems As SortedList, ByVal iTransPos As Integer, ByVal bReverse As Boolean)

        Dim arrThisTrans As ArrayList = objTrans.GetLineItemsNotCorrectedWithTransPOS(cTransItem.eLineTypes.ttCardName, iTransPos)
        Dim objPaymentItem As cAtreeMoPaymentItem = Nothing
        For Each objitemT As cTransItem In arrThisTrans
            If objitemT.AddToSubTotal Then
                If bReverse Then
                    ' A reversal line updates every existing item with the same original line
                    ' number. A line with no match is dropped, so the original must have been
                    ' loaded into arrAtreemoItems first.
                    For Each objitemA As cAtreeMoOrderItem In arrAtreemoItems
                        If objitemA.m_lLineNum = objitemT.OriginalLineNum Then
                            objitemA.InitFromTransItem(objitemT, objTrans, bReverse)
                        End If
                    Next
                Else
                    Dim objAtreemo As New cAtreeMoOrderItem
                    objAtreemo.InitFromTransItem(objitemT, objTrans, bReverse)
                    arrAtreemoItems.Add(objAtreemo)
                End If
            Else
                Select Case objitemT.LineType
                    Case cTransItem.eLineTypes.TotalTender
                        ' Zero-value tenders are skipped, so they create no payment entry.
                        If objitemT.TotalValue <> 0 Then
                            ' Tenders sharing an Offset are merged into one payment. The
                            ' SortedList later yields payments in key order.
                            If Not arrPaymentItems.ContainsKey(objitemT.Offset) Then
                                objPaymentItem = New cAtreeMoPaymentItem
                                arrPaymentItems.Add(objitemT.Offset, objPaymentItem)
                            Else
                                objPaymentItem = arrPaymentItems.Item(objitemT.Offset)
                            End If
                            objPaymentItem.InitFromTransItem(objitemT, objTrans, bReverse)
                        End If
                    ' No-sale lines do not add to the subtotal but are still sent as an order
                    ' item. With bReverse a new item is added, and its quantity is -1.
                    Case cTransItem.eLineTypes.NoSale
                        Dim objAtreemo As New cAtreeMoOrderItem
                        objAtreemo.InitFromTransItem(objitemT, objTrans, bReverse)
                        arrAtreemoItems.Add(objAtreemo)

                    Case cTransItem.eLineTypes.ChargeToRoom
                        If objitemT.TotalValue <> 0 Then
                            ' A room charge with no tender of the same Offset attaches to the
                            ' first payment in key order. If no payment exists yet, it is ignored.
                            If Not arrPaymentItems.ContainsKey(objitemT.Offset) Then
                                For Each objKey As DictionaryEntry In arrPaymentItems
                                    objPaymentItem = arrPaymentItems.Item(objKey.Key)
                                    Exit For
                                Next
                            Else
                                objPaymentItem = arrPaymentItems.Item(objitemT.Offset)
                            End If
                            If objPaymentItem IsNot Nothing Then
                                objPaymentItem.InitFromTransItem(objitemT, objTrans, bReverse)
                            End If
                        End If

                End Select
            End If
        Next

    End Sub

    ''' <summary>
    ''' Builds the order JSON for one transaction position and writes it to the order export file;
    ''' it does not post anything. For a refund of a known sale, the original is loaded first and
    ''' the refund lines are then folded in as reversals, so the order carries net values.
    ''' </summary>
    Public Function AddTransaction(ByVal objTrans As cTransaction, ByVal szReceiptNo As String, ByVal iTransPos As Integer, ByVal szCurrentTransGUID As String, ByVal objGetTransResult As frmRefundTransaction.cGetTransactionResult, objOriginalTransaction As cTransaction, ByVal bEarnPoints As Boolean, ByVal lReservationSupplierCode As Long, ByVal bUseNewPostMethod As Boolean) As cAddTransactionResult
        Dim objResult As New cAddTransactionResult
        ' Ad-hoc refunds produce nothing and return a result with no error.
        If objTrans.RefundFlags.IsAdHocRefund Then
            Return objResult
        End If
        Dim szOrderID As String = String.Empty
        Dim szPointsRedemptionID As String = String.Empty
        Dim iNewTransPos As Integer = iTransPos
        Dim objCustomerLine As cTransItem = Nothing
        Dim eSaleType As eSaleType = cAtreemoRequests.eSaleType.Sale
        Dim objBookingRef As cTransItem = Nothing
        Dim szBookingReference As String = ""
        Dim arrLineItems As ArrayList = objTrans.GetLineItemsNotCorrectedWithTransPOS(cTransItem.eLineTypes.ttCardName, iTransPos)

        ' The last booking-reference line at this TransPos wins, together with the interface
        ' description that is passed on with it.
        For Each objLine As cTransItem In arrLineItems
            Dim iLineType As cTransItem.eLineTypes = objLine.LineType
            Select Case iLineType
                Case cTransItem.eLineTypes.ResBookingRef
                    objBookingRef = objLine
                    szBookingReference = cInterfaces.GetInterfaceDesc(cInterfaces.eInterfaceType.CageUp)
            End Select
        Next

        ' Same customer selection as EarnLoyalty: the last customer line here, or else the last
        ' customer record from the original transaction.
        Dim arrCustomerItems As ArrayList = objTrans.GetLineItemsNotCorrectedWithTransPOS(cTransItem.eLineTypes.ttCustomer, iTransPos)
        If arrCustomerItems.Count > 0 Then
            objCustomerLine = arrCustomerItems.Item(arrCustomerItems.Count - 1)
        End If
        If objGetTransResult IsNot Nothing Then
            If objGetTransResult.m_objTrans IsNot Nothing Then
                If objCustomerLine Is Nothing Then
                    If objGetTransResult.m_objTrans.m_arrCustomers IsNot Nothing Then
                        For Each objCust As frmRefundTransaction.cRefundItemRec In objGetTransResult.m_objTrans.m_arrCustomers
                            If objCust.m_eLineType = cTransItem.eLineTypes.ttCustomer Then
                                objCustomerLine = New cTransItem
                                objCustomerLine.LineType = objCust.m_eLineType
                                objCustomerLine.CustomerNo = objCust.m_lCustomerNo
                                objCustomerLine.CardNoUsed = objCust.m_szCardNoUsed
                            End If
                        Next
                    End If
                End If
                ' For refunds the order reference is built from the original transaction's GUID
                ' and position, so the refund is recorded against the original order.
                iNewTransPos = objGetTransResult.m_objTrans.m_objTransaction.m_iTransPos
                szCurrentTransGUID = objGetTransResult.m_objTrans.m_objTransaction.m_szTransactionGUID
            End If
        End If

        Dim arrItems As New System.Text.StringBuilder
        Dim szPaymentJson As New System.Text.StringBuilder
        Dim arrPayments As New SortedList
        Dim arrAtreemoItems As New ArrayList
        ' The original must be loaded before the refund, because the reverse pass only updates
        ' items it can match by line number.
        If objOriginalTransaction IsNot Nothing Then
            InitItems(objOriginalTransaction, arrAtreemoItems, arrPayments, iNewTransPos, False)
            InitItems(objTrans, arrAtreemoItems, arrPayments, iTransPos, True)
        Else
            InitItems(objTrans, arrAtreemoItems, arrPayments, iTransPos, False)
        End If
        Dim dAllDiscountsTotal As Decimal = 0
        Dim dAdjustmentDiscountTotal As Decimal = 0
        Dim dSaleTotal As Decimal = 0
        Dim dPaymentsTotal As Decimal = 0
        Dim dTaxTotal As Decimal = 0
        Dim dServiceChargeAmountTotal As Decimal = 0
        Dim szVoucherCode As String = ""
        ' Items whose Json is empty, because they were never actioned, are left out of the array
        ' but are still counted in the totals below.
        For Each objItem As cAtreeMoOrderItem In arrAtreemoItems
            Dim szJson As String = objItem.Json
            If szJson.Length > 0 Then
                If arrItems.Length > 0 Then
                    arrItems.Append(",")
                End If
                arrItems.Append(szJson)
            End If
            ' Discount, adjustment, service charge and tax totals come only from sale item lines.
            ' If several items carry a voucher code, the last one wins.
            Select Case objItem.m_eLineType
                Case cTransItem.eLineTypes.Item
                    dAllDiscountsTotal += objItem.m_dAllDiscountsAmount
                    dAdjustmentDiscountTotal += objItem.m_dAdjustmentAmount
                    dServiceChargeAmountTotal += objItem.m_dServiceChargeAmount
                    dTaxTotal += objItem.m_dTax
                    If objItem.VoucherCode.Length > 0 Then
                        szVoucherCode = objItem.VoucherCode
                    End If
            End Select
            ' The sale total is the sum of net gross across every line that adds to the subtotal,
            ' including fixed-code lines such as charity or deposits.
            If objItem.m_bAddsToSubTotal Then
                dSaleTotal += objItem.m_dGross
            End If
        Next
        Dim objPayment As cAtreeMoPaymentItem
        ' Payments are written in Offset key order, and PaidAmount is the sum of their amounts.
        For Each n As DictionaryEntry In arrPayments
            objPayment = arrPayments.Item(n.Key)
            Dim szJson As String = objPayment.Json
            If szJson.Length > 0 Then
                If szPaymentJson.Length > 0 Then
                    szPaymentJson.Append(",")
                End If
                szPaymentJson.Append(szJson)
            End If
            dPaymentsTotal += objPayment.m_dAmountPaid
        Next
        ' Example: GUID "abc" and position 3 give the order reference "abc-3".
        Dim szOrderRef As String = szCurrentTransGUID & "-" & iNewTransPos

        Dim eNumOrderStatus As eOrderStatusID = eOrderStatusID.Paid
        Dim eNumOrderType As eOrderType = eOrderType.InStore
        Dim eNumOrderChannell As eOrderChannel = eOrderChannel.InStore
        Dim arrRef76 As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.RefCode76)
        ' Only collection and delivery web orders change the channel. Pay-at-table and kiosk
        ' orders change the order type but stay in store.
        Select Case objTrans.WebOrderType
            Case cTransaction.eNumWebOrderType.CollectionOrder
                eNumOrderType = eOrderType.Collection
                eNumOrderChannell = eOrderChannel.OnlineWeb
            Case cTransaction.eNumWebOrderType.DeliveryOrder
                eNumOrderType = eOrderType.Delivery
                eNumOrderChannell = eOrderChannel.OnlineWeb
            Case cTransaction.eNumWebOrderType.PAT
                eNumOrderType = eOrderType.PayAtTable
            Case cTransaction.eNumWebOrderType.QSO
                eNumOrderType = eOrderType.Kiosk
            Case Else
                eNumOrderType = eOrderType.InStore
        End Select
        ' A refund is reported as Refunded. It becomes a Void only when both the net sale total
        ' and the net payment total are zero, for example when every line was reversed.
        If objTrans.RefundFlags.IsRefund Then
            eNumOrderStatus = eOrderStatusID.Refunded
            eSaleType = cAtreemoRequests.eSaleType.Sale
            If dSaleTotal = 0 Then
                If dPaymentsTotal = 0 Then
                    eSaleType = cAtreemoRequests.eSaleType.Void
                End If
            End If
        Else
            eSaleType = cAtreemoRequests.eSaleType.Sale
        End If
        ' A no-sale transaction is reported as NoSale even when it is also a refund.
        If objTrans.IsNoSale Then
            eSaleType = cAtreemoRequests.eSaleType.NoSale
        End If
        Dim szVersionID As String
        ' The version label is written with the file so the reader can tell the two JSON shapes
        ' apart. Only the v2 builder takes the adjustment total and the booking-reference
        ' arguments.
        If bUseNewPostMethod Then
            szVersionID = "v2"
            szOrderID = CreateOrderV2(arrItems, szPaymentJson, szOrderRef, bEarnPoints, szVoucherCode, objCustomerLine, iTransPos, szReceiptNo, dTaxTotal,
                           dServiceChargeAmountTotal, dAllDiscountsTotal, eNumOrderChannell, eSaleType, eNumOrderType, eNumOrderStatus, dPaymentsTotal, dSaleTotal,
                           lReservationSupplierCode, objTrans, arrRef76, dAdjustmentDiscountTotal, objBookingRef, szBookingReference)
        Else
            szVersionID = "v1"
            szOrderID = CreateOrderV1(arrItems, szPaymentJson, szOrderRef, bEarnPoints, szVoucherCode, objCustomerLine, iTransPos, szReceiptNo, dTaxTotal,
                           dServiceChargeAmountTotal, dAllDiscountsTotal, eNumOrderChannell, eSaleType, eNumOrderType, eNumOrderStatus, dPaymentsTotal, dSaleTotal,
                           lReservationSupplierCode, objTrans, arrRef76)
        End If

        ' Nothing is written when no actioned item exists. The result then carries no error.
        If arrItems.Length > 0 Then
            ' Export files are keyed by business date and till number from the global options, not
            ' from this instance's ECR record.
            Dim objFW As cSalesFileWriter = New cSalesFileWriter(cSalesFileWriter.eNumType.eOrderExportFile, gblOptions.szAppPath, gblOptions.cThisECR.BusinessDate, gblOptions.cThisECR.EcrNo, 0, szVersionID)
            If objFW.OpenFile Then
                If Not objFW.WriteLine(szOrderID) Then
                    objResult.m_bError = True
                    objResult.m_szError = objFW.LastError
                End If
            Else
                objResult.m_bError = True
                objResult.m_szError = objFW.LastError
            End If
            ' Closed whether the open or the write succeeded, so a failed write does not leave the
            ' file open.
            objFW.CloseFile()
        Else
            objResult.m_bError = False
            objResult.m_szError = ""
        End If
        Return objResult

    End Function
    ''' <summary>
    ''' Builds the flat v1 order: all header, customer and total fields at the top level, followed
    ''' by optional OrderItems, PaymentItems and BookingReference. arrPepperCustomers receives the
    ''' transaction's RefCode76 lines.
    ''' </summary>
    Private Function CreateOrderV1(ByVal szItemJson As System.Text.StringBuilder,
                                   ByVal szPaymentJson As System.Text.StringBuilder,
                                   ByVal szorderID As String,
                                   ByVal bEarnPoints As Boolean,
                                   ByVal szItemVoucherCode As String,
                                   ByVal objCustomerLine As cTransItem,
                                   ByVal iTransPos As Integer,
                                   ByVal szReceiptNo As String,
                                   ByVal dTaxTotal As Decimal,
                                   ByVal dServiceChargeAmountTotal As Decimal,
                                   ByVal dDiscountTotal As Decimal,
                                   ByVal eNumOrderChannell As eOrderChannel,
                                   ByVal eNumSaleType As eSaleType,
                                   ByVal eNumOrderType As eOrderType,
                                   ByVal eNumOrderStatus As eOrderStatusID,
                                   ByVal dTotalTakings As Decimal,
                                   ByVal dSaleTotal As Decimal,
                                   ByVal lReservationSupplierCode As Long,
                                   ByVal objTrans As cTransaction,
                                   ByVal arrPepperCustomers As ArrayList) As String
        Dim szJ As String = ""
        Dim szBookingReference As New System.Text.StringBuilder
        Dim szEposReceiptCode As String
        ' The customer feedback ID, when present, replaces the receipt number as ReceiptCode.
        If objTrans.CustomerFeedBackID.Length > 0 Then
            szEposReceiptCode = objTrans.CustomerFeedBackID
        Else
            szEposReceiptCode = szReceiptNo
        End If
        szJ += "{"
        szJ += cUtilities.AddJSONField("OrderID", szorderID, True, True)
        szJ += cUtilities.AddJSONField("LocationID", LocationID, False, True)
        Dim dtTransDate As Date
        Dim objClerkInfo As cClerkUsageResut
        Dim lCustomerID As Long
        Dim szVoucherCode As String
        ' Only the first of these lines is used. Its UserID becomes ExternalCustomerID, with a
        ' fixed external source string.
        If arrPepperCustomers.Count > 0 Then
            For Each obj As cTransItem In arrPepperCustomers
                szJ += cUtilities.AddJSONField("ExternalCustomerID", obj.UserID, True, True)
                szJ += cUtilities.AddJSONField("ExternalCustomerSource", "Pepper", True, True)
                Exit For
            Next
        End If


        ' A booking reference is sent only when both a reference and a positive supplier code
        ' exist. Otherwise the element is left out.
        If objTrans.ResBookingRef.Length > 0 Then
            If lReservationSupplierCode > 0 Then
                szBookingReference.Append(cUtilities.AddJSONField("ReservationReference", objTrans.ResBookingRef, True, True))
                szBookingReference.Append(cUtilities.AddJSONField("SupplierCode", lReservationSupplierCode, False, False))
            End If
        End If
        ' Only table-tracked transactions send a TableNumber, taken from the transaction's Offset.
        If objTrans.TrackType = cTransaction.eTrackType.eTables Then
            szJ += cUtilities.AddJSONField("TableNumber", objTrans.Offset, True, True)
        End If

        ' A cash-off date before 2000 is treated as unset and replaced with the current time, so
        ' CloseDateTime is never a default date.
        dtTransDate = objTrans.DateCashedOffSale
        If dtTransDate.Year < 2000 Then
            dtTransDate = Date.Now
        End If
        ' ClerkID is the last clerk recorded for this TransPos.
        objClerkInfo = objTrans.GetClerkUsagebyTransPos(iTransPos)
        szJ += cUtilities.AddJSONField("TotalAmount", dSaleTotal, False, True)
        szJ += cUtilities.AddJSONField("PaidAmount", dTotalTakings, False, True)
        szJ += cUtilities.AddJSONField("OrderStatusID", CInt(eNumOrderStatus), False, True)
        szJ += cUtilities.AddJSONField("OrderTypeID", CInt(eNumOrderType), False, True)
        szJ += cUtilities.AddJSONField("SaleTypeID", CInt(eNumSaleType), False, True)
        szJ += cUtilities.AddJSONField("OrderChannelID", CInt(eNumOrderChannell), False, True)
        szJ += cUtilities.AddJSONField("TotalDiscountAmount", dDiscountTotal, False, True)
        szJ += cUtilities.AddJSONField("ServiceChargeAmount", dServiceChargeAmountTotal, False, True)
        szJ += cUtilities.AddJSONField("OpenDateTime", cUtilities.MakeJSONDateTime(objTrans.TimeCreated, False), True, True)
        szJ += cUtilities.AddJSONField("CloseDateTime", cUtilities.MakeJSONDateTime(dtTransDate, False), True, True)
        szJ += cUtilities.AddJSONField("CustomerCount", objTrans.Covers(False), False, True)
        szJ += cUtilities.AddJSONField("TillID", m_objThisEcr.EcrNo, True, True)
        szJ += cUtilities.AddJSONField("ClerkID", objClerkInfo.m_lLastClerkID, True, True)
        szJ += cUtilities.AddJSONField("Tax", dTaxTotal, False, True)
        szJ += cUtilities.AddJSONField("Gross", dSaleTotal, False, True)
        szJ += cUtilities.AddJSONField("Source", "PosLink", True, True)
        szJ += cUtilities.AddJSONField("ApplyRedeeemVoucher", False, False, True)
        szJ += cUtilities.AddJSONField("ReceiptCode", szEposReceiptCode, True, True)
        ' The customer ID comes from the customer line. Without one, it comes from the first
        ' voucher line of the loyalty voucher system that has a customer, and that line's voucher
        ' code is kept as well.
        lCustomerID = 0
        szVoucherCode = String.Empty
        If objCustomerLine IsNot Nothing Then
            lCustomerID = objCustomerLine.CustomerNo
        End If
        If lCustomerID = 0 Then
            Dim arr As ArrayList = objTrans.GetLineItemsNotCorrectedWithTransPOS(cTransItem.eLineTypes.ttVoucher, iTransPos)
            If arr.Count > 0 Then
                For Each objL As cTransItem In arr
                    If objL.VoucherSystem = FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.Atreemo Then
                        If objL.CustomerNo > 0 Then
                            lCustomerID = objL.CustomerNo
                            szVoucherCode = objL.VoucherCodeUsed
                            Exit For
                        End If
                    End If
                Next
            End If
        End If
        If lCustomerID > 0 Then
            szJ += cUtilities.AddJSONField("CtcID", lCustomerID, False, True)
        End If
        ' A voucher code from the customer-bearing voucher line takes priority over the code
        ' collected from the items.
        If szVoucherCode.Length > 0 Then
            szJ += cUtilities.AddJSONField("VoucherCode", szVoucherCode, True, True)
        Else
            If szItemVoucherCode.Length > 0 Then
                szJ += cUtilities.AddJSONField("VoucherCode", szItemVoucherCode, True, True)
            End If
        End If
        ' EarnPoints and MemberNumber are sent only when a customer line exists, not when the
        ' customer came from a voucher line.
        If objCustomerLine IsNot Nothing Then
            szJ += cUtilities.AddJSONField("EarnPoints", bEarnPoints, False, True)
            szJ += cUtilities.AddJSONField("MemberNumber", objCustomerLine.CardNoUsed, True, True)
        End If
        ' CustomField3 passes False as its final argument and closes the top-level field list.
        ' Each optional array below adds its own leading comma, so removing an optional block
        ' never leaves a dangling comma.
        szJ += cUtilities.AddJSONField("CustomField1", "", True, True)
        szJ += cUtilities.AddJSONField("CustomField2", "", True, True)
        szJ += cUtilities.AddJSONField("CustomField3", "", True, False)
        If szItemJson.Length > 0 Then
            szJ += ","
            szJ += cUtilities.AddJSONArray("OrderItems", szItemJson.ToString)
        End If
        If szPaymentJson.Length > 0 Then
            szJ += ","
            szJ += cUtilities.AddJSONArray("PaymentItems", szPaymentJson.ToString)
        End If
        If szBookingReference.Length > 0 Then
            szJ += ","
            szJ += cUtilities.AddJSONElement("BookingReference", szBookingReference.ToString)
        End If

        szJ += "}"
        Return szJ
    End Function
    ''' <summary>
    ''' Builds the nested v2 order: header fields, a Location object, optional OrderDelivery and
    ''' BookingReference, then a SubTransactions array with one element. That element holds customer
    ''' details, the voucher code, the totals, the items and the payments.
    ''' </summary>
    Private Function CreateOrderV2(ByVal szItemJson As System.Text.StringBuilder,
                                    ByVal szPaymentJson As System.Text.StringBuilder,
                                    ByVal szorderID As String,
                                    ByVal bEarnPoints As Boolean,
                                    ByVal szItemVoucherCode As String,
                                    ByVal objCustomerLine As cTransItem,
                                    ByVal iTransPos As Integer,
                                    ByVal szReceiptNo As String,
                                    ByVal dTaxTotal As Decimal,
                                    ByVal dServiceChargeAmountTotal As Decimal,
                                    ByVal dDiscountTotal As Decimal,
                                    ByVal eNumOrderChannell As eOrderChannel,
                                    ByVal eNumSaleType As eSaleType,
                                    ByVal eNumOrderType As eOrderType,
                                    ByVal eNumOrderStatus As eOrderStatusID,
                                    ByVal dTotalTakings As Decimal,
                                    ByVal dSaleTotal As Decimal,
                                    ByVal lReservationSupplierCode As Long,
                                    ByVal objTrans As cTransaction,
                                    ByVal arrPepperCustomers As ArrayList,
                                    ByVal dTotalAdjustmentAmount As Decimal,
                                    ByVal objExternalCustomer As cTransItem,
                                    ByVal szExternalSource As String) As String
        Dim szJ As String = ""
        Dim objLocation As New AtreemoLocation
        Dim objDelivery As AtreemoOrderDelivery = Nothing
        Dim objBookingRef As AtreemoBookingReference = Nothing
        Dim objCustomerInfo As AtreemoCustomerDetails = Nothing

        Dim lCustomerID As Long = 0
        Dim szVoucherCode As String = String.Empty
        Dim szEposReceiptCode As String

        If objTrans.CustomerFeedBackID.Length > 0 Then
            szEposReceiptCode = objTrans.CustomerFeedBackID
        Else
            szEposReceiptCode = szReceiptNo
        End If
        If objCustomerLine IsNot Nothing Then
            lCustomerID = objCustomerLine.CustomerNo
        End If
        Dim objClerkInfo As cClerkUsageResut = objTrans.GetClerkUsagebyTransPos(iTransPos)
        Dim dtTransDate As Date = objTrans.DateCashedOffSale
        If dtTransDate.Year < 2000 Then
            dtTransDate = Date.Now
        End If

        If objTrans.ResBookingRef.Length > 0 Then
            If lReservationSupplierCode > 0 Then
                objBookingRef = New AtreemoBookingReference
                objBookingRef.ReservationReference = objTrans.ResBookingRef
                objBookingRef.SupplierCode = lReservationSupplierCode
            End If
        End If
        ' Only web orders get a delivery object. It is marked enabled and prepaid, and its address
        ' is copied from the web order's address lines.
        If objTrans.TransactionSource = cTransaction.eNumTransactionSource.eWebOrder Then
            objDelivery = New AtreemoOrderDelivery
            objDelivery.DeliveryId = objTrans.WebOrderNo
            objDelivery.DeliveryOrigin = "Web API"
            objDelivery.Enabled = True
            objDelivery.Prepaid = True
            ' Only DeliveryTime is set, so the other delivery dates stay at their defaults and are
            ' omitted by the year test in Json.
            objDelivery.DeliveryTime = objTrans.WebOrderCollectionTimeFrom
            objDelivery.DeviceName = "PosLink"
            objDelivery.Shpipping_Address = New AtreemoShpipping_Address
            objDelivery.Shpipping_Address.Address1 = objTrans.WebOrderAddress1
            objDelivery.Shpipping_Address.Address2 = objTrans.WebOrderAddress2
            objDelivery.Shpipping_Address.City = objTrans.WebOrderAddress3
            objDelivery.Shpipping_Address.Country = objTrans.WebOrderAddress4
            objDelivery.Shpipping_Address.Zip = objTrans.WebOrderPostCode
        End If


        ' First match wins: once lCustomerID is set, later voucher lines are ignored even though
        ' the loop continues.
        If lCustomerID = 0 Then
            Dim arr As ArrayList = objTrans.GetLineItemsNotCorrectedWithTransPOS(cTransItem.eLineTypes.ttVoucher, iTransPos)
            If arr.Count > 0 Then
                For Each objL As cTransItem In arr
                    If objL.VoucherSystem = FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.Atreemo Then
                        If objL.CustomerNo > 0 AndAlso lCustomerID = 0 Then
                            lCustomerID = objL.CustomerNo
                            szVoucherCode = objL.VoucherCodeUsed
                        End If
                    End If
                Next
            End If
        End If
        ' With a customer ID, member number and card token come from the customer line, plus an
        ' external identifier when the line has a UserID. Without a customer line, only the
        ' external identifier can come from the external line.
        If lCustomerID > 0 Then
            objCustomerInfo = New AtreemoCustomerDetails
            objCustomerInfo.CtcID = lCustomerID
            If objCustomerLine IsNot Nothing Then
                objCustomerInfo.MemberNumber = objCustomerLine.CardNoUsed
                objCustomerInfo.CardToken = objCustomerLine.CardNoHash
                If objCustomerLine.UserID.Length > 0 Then
                    objCustomerInfo.ExternalIdentifier = New AtreemoExternalIdentifier
                    objCustomerInfo.ExternalIdentifier.ExternalID = objCustomerLine.UserID
                    objCustomerInfo.ExternalIdentifier.ExternalSource = objCustomerLine.Reference
                End If
            ElseIf objExternalCustomer IsNot Nothing Then
                If objExternalCustomer.UserID.Length > 0 Then
                    objCustomerInfo.ExternalIdentifier = New AtreemoExternalIdentifier
                    objCustomerInfo.ExternalIdentifier.ExternalID = objExternalCustomer.CardNoHash
                    objCustomerInfo.ExternalIdentifier.ExternalSource = szExternalSource
                End If
            End If
        Else
            ' With no customer ID, CustomerDetails is still sent when an external line exists, and
            ' CtcID is 0.
            If objExternalCustomer IsNot Nothing Then
                objCustomerInfo = New AtreemoCustomerDetails
                objCustomerInfo.CtcID = lCustomerID
                If objExternalCustomer.UserID.Length > 0 Then
                    objCustomerInfo.ExternalIdentifier = New AtreemoExternalIdentifier
                    objCustomerInfo.ExternalIdentifier.ExternalID = objExternalCustomer.CardNoHash
                    objCustomerInfo.ExternalIdentifier.ExternalSource = szExternalSource
                End If
            End If
        End If

        ' Uses the numeric LocationID together with the raw location text.
        objLocation.ActeolSiteID = LocationID
        objLocation.ExternalLocationID = m_szLocation
        szJ += "{"
        szJ += cUtilities.AddJSONField("OrderID", szorderID, True, True)
        szJ += cUtilities.AddJSONField("OrderStatusID", CInt(eNumOrderStatus), False, True)
        szJ += cUtilities.AddJSONField("OrderTypeID", CInt(eNumOrderType), False, True)
        szJ += cUtilities.AddJSONField("OrderChannelID", CInt(eNumOrderChannell), False, True)
        ' Location and the optional objects below write their own trailing commas, because more
        ' header fields or the SubTransactions array always follow them.
        szJ += objLocation.Json
        If objTrans.TrackType = cTransaction.eTrackType.eTables Then
            szJ += cUtilities.AddJSONField("TableNumber", objTrans.Offset, True, True)
        End If
        szJ += cUtilities.AddJSONField("OpenDateTime", cUtilities.MakeJSONDateTime(objTrans.TimeCreated, False), True, True)
        szJ += cUtilities.AddJSONField("CloseDateTime", cUtilities.MakeJSONDateTime(dtTransDate, False), True, True)
        szJ += cUtilities.AddJSONField("CustomerCount", objTrans.Covers(False), False, True)
        szJ += cUtilities.AddJSONField("TillID", m_objThisEcr.EcrNo, True, True)
        szJ += cUtilities.AddJSONField("ClerkID", objClerkInfo.m_lLastClerkID, True, True)
        szJ += cUtilities.AddJSONField("Tax", dTaxTotal, False, True)
        szJ += cUtilities.AddJSONField("Source", "PosLink", True, True)
        szJ += cUtilities.AddJSONField("ApplyRedeeemVoucher", False, False, True)
        szJ += cUtilities.AddJSONField("ReceiptCode", szEposReceiptCode, True, True)
        szJ += cUtilities.AddJSONField("CustomField1", "", True, True)
        szJ += cUtilities.AddJSONField("CustomField2", "", True, True)
        szJ += cUtilities.AddJSONField("CustomField3", "", True, True)
        szJ += cUtilities.AddJSONField("CustomField4", "", True, True)
        szJ += cUtilities.AddJSONField("CustomField5", "", True, True)
        szJ += cUtilities.AddJSONField("CustomField6", "", True, True)
        szJ += cUtilities.AddJSONField("CustomField7", "", True, True)
        If objDelivery IsNot Nothing Then
            szJ += objDelivery.Json(True)
        End If
        If objBookingRef IsNot Nothing Then
            szJ += objBookingRef.Json(True)
        End If

        ' SubTransactions always holds exactly one object. The customer details object comes first
        ' inside it so that its trailing comma is followed by more fields.
        szJ += cUtilities.AddJSONStartArray("SubTransactions")
        szJ += "{"
        If objCustomerInfo IsNot Nothing Then
            szJ += objCustomerInfo.Json(True)
        End If
        If szVoucherCode.Length > 0 Then
            szJ += cUtilities.AddJSONField("VoucherCode", szVoucherCode, True, True)
        Else
            If szItemVoucherCode.Length > 0 Then
                szJ += cUtilities.AddJSONField("VoucherCode", szItemVoucherCode, True, True)
            End If
        End If

        szJ += cUtilities.AddJSONField("TotalAmount", dSaleTotal, False, True)
        szJ += cUtilities.AddJSONField("ServiceChargeAmount", dServiceChargeAmountTotal, False, True)
        szJ += cUtilities.AddJSONField("PaidAmount", dTotalTakings, False, True)
        szJ += cUtilities.AddJSONField("TotalDiscountAmount", dDiscountTotal, False, True)
        szJ += cUtilities.AddJSONField("TotalAdjustmentAmount", dTotalAdjustmentAmount, False, True)
        szJ += cUtilities.AddJSONField("OrderStatusID", CInt(eNumOrderStatus), False, True)
        szJ += cUtilities.AddJSONField("OrderTypeID", CInt(eNumOrderType), False, True)
        ' OrderChannelID passes False as its final argument and closes the field list. The
        ' optional arrays add their own leading commas.
        szJ += cUtilities.AddJSONField("OrderChannelID", CInt(eNumOrderChannell), False, False)
        If szItemJson.Length > 0 Then
            szJ += ","
            szJ += cUtilities.AddJSONArray("OrderItems", szItemJson.ToString)
        End If
        If szPaymentJson.Length > 0 Then
            szJ += ","
            szJ += cUtilities.AddJSONArray("PaymentItems", szPaymentJson.ToString)
        End If
        szJ += "}"
        szJ += cUtilities.AddJSONEndArray(False)
        szJ += "}"

        Return szJ
    End Function
    ''' <summary>
    ''' Lists the brands the API user may access. An empty list is reported as an error rather than
    ''' as success with no brands.
    ''' </summary>
    Public Function GetBrands() As cGetBrandsResult
        Dim objRes As New cAtreemoRequests.cGetBrandsResult
        Dim objWebRes As cWebRequest.cWebRequestResult = Nothing

        Dim objToken As cGetAccessTokenResult = Nothing
        objWebRes = Me.MakeGetRequest("api/User/GetAllowedBrands", objToken)
        If objWebRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            Dim objJSON As New cSimpleJSONRead(objWebRes.m_szData)
            Dim bGoodResponse As Boolean = objJSON.GetBool("ResponseStatus")
            If bGoodResponse Then
                Dim objData As cSimpleJSONRead.cFieldRec = objJSON.GetValue("responsedata")
                If objData IsNot Nothing Then
                    ' Each array entry name is used as a prefix to read BrandId, BrandName and
                    ' IsMasterBrand for that entry.
                    If objData.ArrayFields.Count > 0 Then
                        objRes.m_arrBrands = New List(Of cBrandRec)
                        For Each objI In objData.ArrayFields
                            Dim szFieldBase As String = objI
                            Dim objNew As New cBrandRec()
                            objNew.BrandID = objJSON.GetLong(szFieldBase & ".BrandId")
                            objNew.BrandName = objJSON.GetString(szFieldBase & ".BrandName")
                            objNew.IsMasterBrand = objJSON.GetBool(szFieldBase & ".IsMasterBrand")
                            objRes.m_arrBrands.Add(objNew)
                        Next
                    Else
                        objRes.m_bError = True
                        objRes.m_szError = "No Brands"
                    End If
                Else
                    objRes.m_bError = True
                    objRes.m_szError = "No Data"
                End If
            Else
                objRes.m_bError = True
                objRes.m_szError = DecodeError(objWebRes.m_szData)
            End If
        Else
            objRes.m_bError = True
            objRes.m_szError = DecodeError(objWebRes.m_szError)
        End If


        Return objRes
    End Function
    ''' <summary>
    ''' Reads the current balance, then posts an amount to the burn or refund endpoint and returns
    ''' the balances before and after. A failed balance read stops the method before anything is
    ''' posted.
    ''' </summary>
    Public Function BurnEarnPointsByAmount(ByVal eMethodToUse As eMethod, ByVal dValue As Decimal, ByVal lCustomerID As Long, ByVal bIsRefund As Boolean, ByVal bErrorCorrect As Boolean, szLocationID As String) As cUsePointsResult
        Dim objRes As New cAtreemoRequests.cUsePointsResult
        Dim objWebRes As cWebRequest.cWebRequestResult = Nothing
        Dim objJSON As cSimpleJSONRead
        Dim objToken As cGetAccessTokenResult = Nothing
        Dim lLocationID As Long = cUtilities.StringToLong(szLocationID)

        ' The token fetched here is reused for the post, so both requests share one token.
        objWebRes = MakeGetRequest("api/Loyalty/GetBalance?customerid=" & lCustomerID, objToken)
        If objWebRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            objJSON = New cSimpleJSONRead(objWebRes.m_szData)
            objRes.m_lInitialPointBalance = objJSON.GetLong("PointBalance")
            objRes.m_dInitialCashBalance = CDec(objJSON.GetDouble("CashBalance"))
        Else
            objRes.m_bError = True
            objRes.m_szError = DecodeError(objWebRes.m_szError)
        End If
        If Not objRes.m_bError Then
            Dim szData As String = String.Empty
            Dim szDesc As String = "Epos"
            Dim objControl As New cControl
            ' The reference joins location text, till number and the next control number. Example:
            ' "12", till 3 and number 45 give "12-3-45". A number is taken even if the post later
            ' fails.
            Dim szTransRef As String = m_szLocation & "-" & m_objThisEcr.EcrNo & "-" & objControl.NextNumber(cControl.ControlTypes.EFT_Refund7)
            ' A refund negates the amount and swaps the method. A refunded earn therefore becomes
            ' a burn of the negated amount, and a refunded burn becomes a credit.
            If Not bIsRefund Then
                szDesc &= " Sale"
            Else
                dValue = dValue * -1
                szDesc &= " Refund"
                If eMethodToUse = eMethod.eEarn Then
                    eMethodToUse = eMethod.eBurn
                Else
                    eMethodToUse = eMethod.eEarn
                End If
            End If
            ' The description is built in steps. Example: a sale burn gives "Epos Sale
            ' Redemption", a refunded earn gives "Epos Refund Redemption", and any error
            ' correction ends in "Reversal" instead.
            Select Case eMethodToUse
                Case eMethod.eBurn
                    If bErrorCorrect Then
                        szDesc &= " Reversal"
                    Else
                        szDesc &= " Redemption"
                    End If
                Case eMethod.eEarn
                    If bErrorCorrect Then
                        szDesc &= " Reversal"
                    Else
                        szDesc &= " Credit"
                    End If
            End Select
            szData &= "{"
            szData &= cUtilities.AddJSONField("Amount", dValue, False, True)
            szData &= cUtilities.AddJSONField("TranscationDescription", szDesc, True, True)
            szData &= cUtilities.AddJSONField("CustomerID", lCustomerID, False, True)
            szData &= cUtilities.AddJSONField("LocationID", lLocationID, False, True)
            szData &= cUtilities.AddJSONField("ExternalTransactionID", szTransRef, True, True)
            szData &= cUtilities.AddJSONField("ActionDate", cUtilities.MakeJSONDateTime(Date.Now, False), True, False)
            szData &= "}"
            Select Case eMethodToUse
                Case eMethod.eBurn
                    objWebRes = MakePostRequest("api/Loyalty/BurnPointsByAmount", objToken, szData)
                Case eMethod.eEarn
                    objWebRes = MakePostRequest("api/Loyalty/RefundByAmount", objToken, szData)
            End Select
            If objWebRes IsNot Nothing Then
                If objWebRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                    objJSON = New cSimpleJSONRead(objWebRes.m_szData)
                    ' These are the balances after the change. The cUsePointsResult properties
                    ' compare them with the initial ones read before the post.
                    objRes.m_lPointBalance = objJSON.GetLong("PointBalance")
                    objRes.m_dCashBalance = CDec(objJSON.GetDouble("CashBalance"))
                    objRes.m_lCustomerID = objJSON.GetLong("CustomerID")
                    objRes.m_szTransRef = szTransRef
                    ' A non-empty Error field marks the call as failed even when HTTP succeeded.
                    objRes.m_szError = objJSON.GetString("Error")
                    If objRes.m_szError.Length > 0 Then
                        objRes.m_bError = True
                    End If
                Else
                    objRes.m_bError = True
                    objRes.m_szError = DecodeError(objWebRes.m_szError)

                End If
            Else
                objRes.m_bError = True
                objRes.m_szError = "Invalid Type"
            End If
        End If
        Return objRes
    End Function

    ''' <summary>
    ''' Older lookup in three steps on one token: member number to contact ID, contact details, then
    ''' balance. A failure at any step stops the later ones.
    ''' </summary>
    Public Function GetCustomer_old(ByVal szCardNo As String, ByVal lBrandId As Long) As cGetCustomerResult
        Dim objRes As New cAtreemoRequests.cGetCustomerResult
        Dim objWebRes As cWebRequest.cWebRequestResult
        Dim objJSON As cSimpleJSONRead

        objRes.m_szError = String.Empty
        objRes.m_bError = False
        ' Brand stays -1 unless the contact details were read. The response code becomes 0 only
        ' when the balance was read too.
        objRes.m_lBrandID = -1
        objRes.m_iResponseCode = -1
        szCardNo = Trim(szCardNo)
        Dim objToken As cGetAccessTokenResult = Nothing
        objWebRes = MakeGetRequest("api/contact/findcontactbymembernumber?MemberNumber=" & szCardNo, objToken)


        If objWebRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            objJSON = New cSimpleJSONRead(objWebRes.m_szData)
            ' A false response flag means no contact matched, and the error field is passed
            ' straight through.
            objRes.m_bResponse = objJSON.GetBool("response")
            If objRes.m_bResponse Then
                objRes.m_lCtcID = objJSON.GetLong("CtcID")
                objWebRes = MakeGetRequest("api/Contact/Get/" & objRes.m_lCtcID, objToken)
                If objWebRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                    objJSON = New cSimpleJSONRead(objWebRes.m_szData)
                    objRes.m_szLastName = objJSON.GetString("LastName")
                    objRes.m_lCpyID = objJSON.GetLong("CpyID")
                    objRes.m_szPositionFreeText = objJSON.GetString("PositionFreeText")
                    objRes.m_szCreateDate = objJSON.GetString("CreateDate")
                    objRes.m_szModifDate = objJSON.GetString("ModifDate")
                    objRes.m_szModifiedBy = objJSON.GetString("ModifiedBy")
                    objRes.m_szSourceID = objJSON.GetString("SourceID")
                    objRes.m_szOriginID = objJSON.GetString("OriginID")
                    objRes.m_bDoNotExport = objJSON.GetBool("DoNotExport")
                    objRes.m_szParentEmailAddress = objJSON.GetString("ParentEmailAddress")
                    objRes.m_szSupInfo = objJSON.GetString("SupInfo")
                    objRes.m_szCompany = objJSON.GetString("Company")
                    objRes.m_szCtcNotes = objJSON.GetString("CtcNotes")
                    objRes.m_szGender = objJSON.GetString("Gender")
                    objRes.m_szPredefinedGender = objJSON.GetString("PredefinedGender")
                    objRes.m_szProcessMydata = objJSON.GetString("ProcessMydata")
                    objRes.m_szDeleteMyData = objJSON.GetString("DeleteMyData")
                    objRes.m_lHomeSiteID = objJSON.GetLong("HomeSiteID")
                    objRes.m_lBrandID = lBrandId
                    objRes.m_szMemberNumbersList = objJSON.GetString("MemberNumbersList")
                    objRes.m_szCurrentMemberNumber = objJSON.GetString("CurrentMemberNumber")
                    objRes.m_szCardTokensList = objJSON.GetString("CardTokensList")
                    objRes.m_szCardToken = objJSON.GetString("CardToken")
                    objRes.m_szCurrentReferrerCode = objJSON.GetString("CurrentReferrerCode")
                    objRes.m_szReferrerCodeList = objJSON.GetString("ReferrerCodeList")
                    objRes.m_szReferredByCode = objJSON.GetString("ReferredByCode")
                    objRes.m_szReferrerCode = objJSON.GetString("ReferrerCode")
                    objRes.m_szTitle = objJSON.GetString("_Title")
                    objRes.m_szFirstName = objJSON.GetString("FirstName")
                    objRes.m_szPhone = objJSON.GetString("Phone")
                    objRes.m_szMobilPhone = objJSON.GetString("MobilPhone")
                    objRes.m_szEmail = objJSON.GetString("Email")
                    objRes.m_szBirthDate = objJSON.GetString("BirthDate")
                    objRes.m_szCardNo = szCardNo
                    objRes.m_lLocationID = LocationID
                    ' The balance read uses the contact ID found in the first step and the token
                    ' from that step.
                    objWebRes = MakeGetRequest("api/Loyalty/GetBalance?customerid=" & objRes.m_lCtcID, objToken)
                    If objWebRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                        objRes.m_iResponseCode = 0
                        objJSON = New cSimpleJSONRead(objWebRes.m_szData)
                        objRes.m_lPointBalance = objJSON.GetLong("PointBalance")
                        objRes.m_dCashBalance = objJSON.GetDouble("CashBalance")
                    Else
                        objRes.m_bError = True
                        objRes.m_szError = DecodeError(objWebRes.m_szError)
                    End If
                Else
                    objRes.m_bError = True
                    objRes.m_szError = DecodeError(objWebRes.m_szError)
                End If
            Else
                objRes.m_bError = True
                objRes.m_szError = objJSON.GetString("error")
            End If
        Else
            objRes.m_bError = True
            objRes.m_szError = DecodeError(objWebRes.m_szError)
        End If

        Return objRes
    End Function

    ''' <summary>
    ''' Newer lookup: searches by member number within the brand, requires exactly one match, then
    ''' reads the balance. After an HTTP 403 it switches the Shared flag on and answers through
    ''' GetCustomer_old, which later calls use directly.
    ''' </summary>
    Public Function GetCustomer(ByVal szCardNo As String, ByVal lBrandId As Long) As cGetCustomerResult
        Dim objRes As New cAtreemoRequests.cGetCustomerResult
        Dim objWebRes As cWebRequest.cWebRequestResult
        objRes.m_szError = String.Empty
        objRes.m_bError = False
        objRes.m_lBrandID = lBrandId
        objRes.m_iResponseCode = -1
        szCardNo = Trim(szCardNo)
        If m_objOldApiFallBack Then
            Return GetCustomer_old(szCardNo, lBrandId)
        End If
        Dim objToken As cGetAccessTokenResult = Nothing
        ' The search body holds a MemberNumber filter and, when lBrandId is positive, a BrandID.
        Dim szNewJson As String = GetSearchJson(lBrandId, "MemberNumber", szCardNo)
        objWebRes = MakePostRequest("api/Customer/FindCustomerDetails", objToken, szNewJson)
        If objWebRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            Dim objJSON As New cSimpleJSONRead(objWebRes.m_szData)
            objRes.m_bResponse = objJSON.GetBool("ResponseStatus")
            ' Read before the status test, so a failed search still reports the server's first
            ' error code.
            objRes.m_iResponseCode = objJSON.GetInteger("errors[0].errorcode")
            If objRes.m_bResponse Then
                Dim objFieldT As cSimpleJSONRead.cFieldRec = objJSON.GetValue("ResponseData")
                ' Zero matches and several matches are both treated as errors, so a member number
                ' shared across contacts never picks one at random.
                If objFieldT.ArrayFields.Count > 0 Then
                    If objFieldT.ArrayFields.Count = 1 Then
                        Dim szFieldName As String = objFieldT.ArrayFields(0)
                        objRes.m_lCtcID = objJSON.GetLong(szFieldName & ".CtcID")
                        objRes.m_lCpyID = objJSON.GetLong(szFieldName & ".CpyID")
                        objRes.m_szPositionFreeText = objJSON.GetString(szFieldName & ".PositionFreeText")
                        objRes.m_szCreateDate = objJSON.GetString(szFieldName & ".CreateDate")
                        objRes.m_szModifDate = objJSON.GetString(szFieldName & ".ModifDate")
                        objRes.m_szModifiedBy = objJSON.GetString(szFieldName & ".ModifiedBy")
                        objRes.m_szSourceID = objJSON.GetString(szFieldName & ".SourceID")
                        objRes.m_szOriginID = objJSON.GetString(szFieldName & ".OriginID")
                        objRes.m_bDoNotExport = objJSON.GetBool(szFieldName & ".DoNotExport")
                        objRes.m_szParentEmailAddress = objJSON.GetString(szFieldName & ".ParentEmailAddress")
                        objRes.m_szSupInfo = objJSON.GetString(szFieldName & ".SupInfo")
                        objRes.m_szCompany = objJSON.GetString(szFieldName & ".Company")
                        objRes.m_szCtcNotes = objJSON.GetString(szFieldName & ".CtcNotes")
                        objRes.m_szPredefinedGender = objJSON.GetString(szFieldName & ".PredefinedGender")
                        objRes.m_szProcessMydata = objJSON.GetString(szFieldName & ".ProcessMydata")
                        objRes.m_szDeleteMyData = objJSON.GetString(szFieldName & ".DeleteMyData")
                        objRes.m_lHomeSiteID = objJSON.GetLong(szFieldName & ".HomeSiteID")
                        objRes.m_lBrandID = lBrandId
                        objRes.m_szMemberNumbersList = objJSON.GetString(szFieldName & ".MemberNumbersList")
                        objRes.m_szCurrentMemberNumber = objJSON.GetString(szFieldName & ".CurrentMemberNumber")
                        objRes.m_szCardTokensList = objJSON.GetString(szFieldName & ".CardTokensList")
                        objRes.m_szCardToken = objJSON.GetString(szFieldName & ".CardToken")
                        objRes.m_szCurrentReferrerCode = objJSON.GetString(szFieldName & ".CurrentReferrerCode")
                        objRes.m_szReferrerCodeList = objJSON.GetString(szFieldName & ".ReferrerCodeList")
                        objRes.m_szReferredByCode = objJSON.GetString(szFieldName & ".ReferredByCode")
                        objRes.m_szReferrerCode = objJSON.GetString(szFieldName & ".ReferrerCode")
                        ' Personal fields are read from the nested PersonalDetails object. The old
                        ' endpoint returns them flat.
                        objRes.m_szTitle = objJSON.GetString(szFieldName & ".PersonalDetails.Title")
                        objRes.m_szFirstName = objJSON.GetString(szFieldName & ".PersonalDetails.FirstName")
                        objRes.m_szLastName = objJSON.GetString(szFieldName & ".PersonalDetails.LastName")
                        objRes.m_szPhone = objJSON.GetString(szFieldName & ".PersonalDetails.Phone")
                        objRes.m_szMobilPhone = objJSON.GetString(szFieldName & ".PersonalDetails.MobilePhone")
                        objRes.m_szEmail = objJSON.GetString(szFieldName & ".PersonalDetails.Email")
                        objRes.m_szBirthDate = objJSON.GetString(szFieldName & ".PersonalDetails.BirthDate")
                        objRes.m_szGender = objJSON.GetString(szFieldName & ".PersonalDetails.Gender")
                        objRes.m_szCardNo = szCardNo
                        objRes.m_lLocationID = LocationID
                        objRes.m_szExternalID = objJSON.GetString(szFieldName & ".ExternalIdentifier.ExternalID")
                        objRes.m_szExternalSource = objJSON.GetString(szFieldName & ".ExternalIdentifier.ExternalSource")
                        objWebRes = MakeGetRequest("api/Loyalty/GetBalance?customerid=" & objRes.m_lCtcID, objToken)
                        If objWebRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                            objJSON = New cSimpleJSONRead(objWebRes.m_szData)
                            objRes.m_lPointBalance = objJSON.GetLong("PointBalance")
                            objRes.m_dCashBalance = objJSON.GetDouble("CashBalance")
                        Else
                            objRes.m_bError = True
                            objRes.m_szError = DecodeError(objWebRes.m_szError)
                        End If
                    Else
                        objRes.m_bError = True
                        objRes.m_szError = "Multiple Details Returned"
                    End If
                Else
                    objRes.m_bError = True
                    objRes.m_szError = "No Details"
                End If
            Else
                objRes.m_bError = True
                objRes.m_szError = DecodeError(objWebRes.m_szData)
            End If
        Else
            ' HTTP 403 is taken to mean the newer endpoint is not available to this user, so the
            ' old one is tried. Any other failure is reported as it is.
            If objWebRes.m_iStatusCode = Net.HttpStatusCode.Forbidden Then
                m_objOldApiFallBack = True
                objRes = GetCustomer_old(szCardNo, lBrandId)
            Else
                objRes.m_bError = True
                objRes.m_szError = DecodeError(objWebRes.m_szError)
            End If
        End If

        Return objRes

    End Function
    ''' <summary>
    ''' Older ID lookup. Only the voucher code search field is supported, in any letter case;
    ''' lBrandId is accepted for signature parity only.
    ''' </summary>
    Public Function GetCustomerId_old(ByVal szSearchField As String, ByVal szSearchText As String, ByVal lBrandId As Long) As cGetCustomerIdResult

        Dim objRes As New cAtreemoRequests.cGetCustomerIdResult
        objRes.m_szError = String.Empty
        objRes.m_bError = False
        Dim objWebRes As cWebRequest.cWebRequestResult = Nothing
        Dim objJSON As cSimpleJSONRead
        Dim objToken As cGetAccessTokenResult = Nothing
        szSearchText = Trim(szSearchText)
        Select Case szSearchField.ToLower
            Case "vouchercode"
                objWebRes = MakeGetRequest("api/Contact/FindByVoucherCode?VoucherCode=" & szSearchText, objToken)
                If objWebRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                    objJSON = New cSimpleJSONRead(objWebRes.m_szData)
                    objRes.m_bResponse = objJSON.GetBool("response")
                    If objRes.m_bResponse Then
                        objRes.m_lCtcID = objJSON.GetLong("CtcID")
                    Else
                        objRes.m_bError = True
                        objRes.m_szError = DecodeError(objWebRes.m_szData)
                    End If
                Else
                    objRes.m_bError = True
                    objRes.m_szError = DecodeError(objWebRes.m_szError)
                End If
            ' Other search fields fail with an empty error text and send no request.
            Case Else
                objRes.m_bError = True
        End Select
        Return objRes
    End Function
    ''' <summary>
    ''' Finds a contact ID by any search field within a brand. It requires exactly one match and
    ''' falls back to the old endpoint after HTTP 403, in the same way as GetCustomer.
    ''' </summary>
    Public Function GetCustomerId(ByVal szSearchField As String, ByVal szSearchText As String, ByVal lBrandId As Long) As cGetCustomerIdResult
        Dim objRes As New cAtreemoRequests.cGetCustomerIdResult
        objRes.m_szError = String.Empty
        objRes.m_bError = False
        Dim objWebRes As cWebRequest.cWebRequestResult = Nothing
        Dim objJSON As cSimpleJSONRead
        szSearchText = Trim(szSearchText)
        If m_objOldApiFallBack Then
            Return GetCustomerId_old(szSearchField, szSearchText, lBrandId)
        End If
        Dim objToken As cGetAccessTokenResult = Nothing
        Dim szNewJson As String = GetSearchJson(lBrandId, szSearchField, szSearchText)
        objWebRes = MakePostRequest("api/Customer/FindCtcID", objToken, szNewJson)
        If objWebRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            objJSON = New cSimpleJSONRead(objWebRes.m_szData)
            objRes.m_bResponse = objJSON.GetBool("ResponseStatus")
            If objRes.m_bResponse Then
                Dim objFieldT As cSimpleJSONRead.cFieldRec = objJSON.GetValue("ResponseData")
                If objFieldT.ArrayFields.Count > 0 Then
                    If objFieldT.ArrayFields.Count = 1 Then
                        Dim szFieldName As String = objFieldT.ArrayFields(0)
                        objRes.m_lCtcID = objJSON.GetLong(szFieldName & ".CtcID")
                        objRes.m_szMd5 = objJSON.GetString(szFieldName & ".MD5")
                    Else
                        objRes.m_bError = True
                        objRes.m_szError = "Multiple Details Returned"
                    End If
                Else
                    objRes.m_bError = True
                    objRes.m_szError = "No Details"
                End If
            Else
                objRes.m_bError = True
                objRes.m_szError = DecodeError(objWebRes.m_szData)
            End If
        Else
            If objWebRes.m_iStatusCode = Net.HttpStatusCode.Forbidden Then
                m_objOldApiFallBack = True
                objRes = GetCustomerId_old(szSearchField, szSearchText, lBrandId)
            Else
                objRes.m_bError = True
                objRes.m_szError = DecodeError(objWebRes.m_szError)
            End If
        End If
        Return objRes

    End Function
    ''' <summary>
    ''' Builds a SearchFilters object holding one field named by szSearchField, followed by BrandID
    ''' only when lBrandId is positive. Example: brand 0 sends the filter alone.
    ''' </summary>
    Private Function GetSearchJson(ByVal lBrandId As Long, ByVal szSearchField As String, ByVal szSearchText As String) As String
        Dim szJ As String = ""
        szJ += "{"
        szJ += cUtilities.AddJSONStartObject("SearchFilters")
        szJ += cUtilities.AddJSONField(szSearchField, szSearchText, True, False)
        szJ += "}"
        If lBrandId > 0 Then
            szJ += ","
            szJ += cUtilities.AddJSONField("BrandID", lBrandId, False, False)
        End If
        szJ += "}"
        Return szJ
    End Function

    ''' <summary>
    ''' Confirms a voucher redemption by the redemption ID that CheckVoucher returned. The token is
    ''' fetched here and passed ByRef, so MakePostRequest does not fetch it again.
    ''' </summary>
    Public Function UseVoucher(ByVal szRedemptionID As String) As cUseVoucherResult
        Dim objRes As New cAtreemoRequests.cUseVoucherResult
        objRes.m_szError = String.Empty
        objRes.m_bError = False
        Dim objWebRes As cWebRequest.cWebRequestResult
        Dim objJSON As cSimpleJSONRead
        Dim objToken As cAtreemoRequests.cGetAccessTokenResult = GetAccessToken()
        If Not objToken.m_bError Then
            Dim szData As String = String.Empty
            szData &= "{"
            szData &= cUtilities.AddJSONField("RedemptionID", szRedemptionID, True, False)
            szData &= "}"
            objWebRes = MakePostRequest("api/Voucher/ConfirmRedeemvoucher", objToken, szData)
            If objWebRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                objJSON = New cSimpleJSONRead(objWebRes.m_szData)
                objRes.m_bResponse = objJSON.GetBool("response")
                If objRes.m_bResponse Then
                    objRes.m_lAdjustmentNo = objJSON.GetLong("ProductKey")
                Else
                    objRes.m_bError = True
                    objRes.m_szError = DecodeError(objWebRes.m_szData)
                End If
            Else
                objRes.m_bError = True
                objRes.m_szError = DecodeError(objWebRes.m_szError)
            End If
        Else
            objRes.m_bError = True
            objRes.m_szError = DecodeError(objToken.m_szError)
        End If

        Return objRes
    End Function
    ''' <summary>
    ''' Reactivates a used voucher, with a fixed comment describing the correction. Success is taken
    ''' solely from the response flag.
    ''' </summary>
    Public Function ReverseVoucher(ByVal szVoucherCode As String) As cReverseVoucherResult
        Dim objRes As New cReverseVoucherResult
        objRes.m_szError = String.Empty
        objRes.m_bError = False
        Dim objWebRes As cWebRequest.cWebRequestResult
        Dim objJSON As cSimpleJSONRead
        Dim objToken As cAtreemoRequests.cGetAccessTokenResult = GetAccessToken()
        If Not objToken.m_bError Then
            Dim szData As String = String.Empty
            szData &= "{"
            szData &= cUtilities.AddJSONField("vouchercode", szVoucherCode, True, True)
            szData &= cUtilities.AddJSONField("Comments", "Correction From POS", True, False)
            szData &= "}"
            objWebRes = MakePostRequest("api/Voucher/Reactivate", objToken, szData)
            If objWebRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                objJSON = New cSimpleJSONRead(objWebRes.m_szData)
                objRes.m_bResponse = objJSON.GetBool("response")
                If objRes.m_bResponse Then
                    objRes.m_bError = False
                Else
                    objRes.m_bError = True
                    objRes.m_szError = DecodeError(objWebRes.m_szData)
                End If
            Else
                objRes.m_bError = True
                objRes.m_szError = DecodeError(objWebRes.m_szError)
            End If
        Else
            objRes.m_bError = True
            objRes.m_szError = DecodeError(objToken.m_szError)
        End If

        Return objRes
    End Function

    ''' <summary>
    ''' Validates a voucher for this location and returns its redemption ID and numeric product key.
    ''' When the key is positive, the customer is looked up by voucher code; a failed lookup leaves
    ''' the customer ID at 0 without marking the check as failed.
    ''' </summary>
    Public Function CheckVoucher(ByVal szVoucherCode As String, ByVal lBrandId As Long) As cCheckVoucherResult
        Dim objRes As New cAtreemoRequests.cCheckVoucherResult
        objRes.m_szError = String.Empty
        objRes.m_bError = False
        Dim objWebRes As cWebRequest.cWebRequestResult
        Dim objJSON As cSimpleJSONRead
        Dim objToken As cAtreemoRequests.cGetAccessTokenResult = GetAccessToken()
        If Not objToken.m_bError Then
            Dim szData As String = String.Empty
            szData &= "{"
            szData &= cUtilities.AddJSONField("vouchercode", szVoucherCode, True, True)
            szData &= cUtilities.AddJSONField("LocationID", LocationID, False, False)
            szData &= "}"
            objWebRes = MakePostRequest("api/voucher/validatevoucher", objToken, szData)
            If objWebRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                objJSON = New cSimpleJSONRead(objWebRes.m_szData)
                objRes.m_bResponse = objJSON.GetBool("response")
                If objRes.m_bResponse Then
                    objRes.m_szRedemptionID = objJSON.GetString("RedemptionID")
                    ' Only the digits of the product key are kept. Example: a key with text around
                    ' the digits 123 yields 123, and a key with no digits gives no customer
                    ' lookup.
                    objRes.m_lAdjustmentNo = cUtilities.GetNumbers(objJSON.GetString("productkey"))
                    If objRes.m_lAdjustmentNo > 0 Then
                        Dim objIDRes As cGetCustomerIdResult = GetCustomerId("VoucherCode", szVoucherCode, lBrandId)
                        If Not objIDRes.m_bError Then
                            objRes.m_lCustomerID = objIDRes.m_lCtcID
                        End If
                    End If
                Else
                    objRes.m_bError = True
                    objRes.m_szError = DecodeError(objWebRes.m_szData)
                End If
            Else
                objRes.m_bError = True
                objRes.m_szError = DecodeError(objWebRes.m_szError)
            End If
        Else
            objRes.m_bError = True
            objRes.m_szError = DecodeError(objToken.m_szError)
        End If

        Return objRes
    End Function
#Region "Location"
    ''' <summary>
    ''' Lists the locations visible to the API user and drops suspended ones. If every location is
    ''' suspended, the list is empty and no error is reported.
    ''' </summary>
    Public Function GetLocations() As cGetLocationsResult
        Dim objRes As New cGetLocationsResult
        objRes.m_szError = String.Empty
        objRes.m_bError = False
        Dim objWebRes As cWebRequest.cWebRequestResult
        Dim objJSON As cSimpleJSONRead
        Dim objToken As cGetAccessTokenResult = GetAccessToken()
        If Not objToken.m_bError Then
            objWebRes = MakeGetRequest("api/Location/GetByUserID?Generic=Generic-value", objToken)
            If objWebRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                objJSON = New cSimpleJSONRead(objWebRes.m_szData)
                objRes.m_bResponse = objJSON.GetBool("Response")
                If objRes.m_bResponse Then
                    Dim objData As cSimpleJSONRead.cFieldRec = objJSON.GetValue("Locations")
                    If objData IsNot Nothing Then
                        If objData.ArrayFields.Count > 0 Then
                            objRes.m_arrLocations = New List(Of cLocationRec)
                            For Each objI In objData.ArrayFields
                                Dim szFieldBase As String = objI
                                Dim objNew As New cLocationRec()
                                objNew.m_szLocationID = objJSON.GetString(szFieldBase & ".LocationID")
                                objNew.m_szLocationName = objJSON.GetString(szFieldBase & ".LocationName")
                                objNew.m_bSuspended = objJSON.GetBool(szFieldBase & ".Suspended")
                                If Not objNew.m_bSuspended Then
                                    objRes.m_arrLocations.Add(objNew)
                                End If
                            Next
                        Else
                            objRes.m_bError = True
                            objRes.m_szError = "No Locations"
                        End If
                    Else
                        objRes.m_bError = True
                        objRes.m_szError = "No Data"
                    End If
                Else
                    objRes.m_bError = True
                    objRes.m_szError = DecodeError(objWebRes.m_szData)
                End If
            Else
                objRes.m_bError = True
                objRes.m_szError = DecodeError(objWebRes.m_szError)
            End If
        Else
            objRes.m_bError = True
            objRes.m_szError = DecodeError(objToken.m_szError)
        End If
        Return objRes
    End Function
#End Region

    ''' <summary>
    ''' Pulls a readable message out of an error body, trying in order: JSON errors.message, the
    ''' first vouchers.error entry, several HTML headings and the title, the first error
    ''' description, and the first errors array entry. If none match, the raw input is returned, so
    ''' the result is never empty unless the input is.
    ''' </summary>
    Private Function DecodeError(ByVal szJSON As String) As String
        Dim objJ As New cSimpleJSONRead(szJSON)
        Dim szError As String = String.Empty
        Dim objE As cSimpleJSONRead.cFieldRec = objJ.GetValue("errors.message")
        If objE IsNot Nothing Then
            szError = objE.StringValue
        End If
        If szError.Length = 0 Then
            objE = objJ.GetValue("vouchers.error")
            If objE IsNot Nothing Then
                If objE.m_arrArrayVals IsNot Nothing Then
                    If objE.m_arrArrayVals.Count >= 1 Then
                        szError = objE.m_arrArrayVals(0)
                    End If
                End If
            End If
        End If
        If szError.Length = 0 Then
            ' Matched before the plainer headings, so a detailed exception message in an HTML
            ' error page is preferred over its generic heading.
            Dim szXML As String = cUtilities.GetXMLValue(szJSON, "h1 class=""break-long-words exception-message""")
            If szXML.Length > 0 Then
                szError = szXML
            End If
        End If
        If szError.Length = 0 Then
            Dim szXML As String = cUtilities.GetXMLValue(szJSON, "h3")
            If szXML.Length > 0 Then
                szError = szXML
            End If
        End If
        If szError.Length = 0 Then
            Dim szXML As String = cUtilities.GetXMLValue(szJSON, "h1")
            If szXML.Length > 0 Then
                szError = szXML
            End If
        End If
        If szError.Length = 0 Then
            Dim szXML As String = cUtilities.GetXMLValue(szJSON, "title")
            If szXML.Length > 0 Then
                szError = szXML
            End If
        End If
        If szError.Length = 0 Then
            szError = objJ.GetString("errors[0].errordescription")
        End If
        If szError.Length = 0 Then
            objE = objJ.GetValue("errors")
            If objE IsNot Nothing Then
                If objE.m_arrArrayVals IsNot Nothing Then
                    If objE.m_arrArrayVals.Count >= 1 Then
                        szError = objE.m_arrArrayVals(0)
                    End If
                End If
            End If
        End If
        If szError.Length = 0 Then
            szError = szJSON
        End If
        Return szError
    End Function

    ''' <summary>
    ''' Prefers the separate location ID setting and falls back to the location text. Example: an ID
    ''' of "12" gives 12, an empty ID with location "7" gives 7, and both empty give 0.
    ''' </summary>
    Private ReadOnly Property LocationID As Long
        Get
            If m_szLocationID.Length > 0 Then
                Return cUtilities.StringToLong(m_szLocationID)
            End If
            If m_szLocation.Length > 0 Then
                Return cUtilities.StringToLong(m_szLocation)
            End If
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Stores the settings and creates the one cWebRequest used by every request. Location and
    ''' location ID are trimmed, and Trim turns Nothing into an empty string, so the Length checks
    ''' in LocationID do not meet Nothing.
    ''' </summary>
    Public Sub New(ByVal objThisEcr As cECRRec, ByVal szAppPath As String, ByVal szURL As String, ByVal iTimeout As Integer, ByVal szLocation As String, ByVal szCompanyCode As String, ByVal szUserName As String, ByVal szPassword As String, ByVal szVersionString As String, ByVal szLocationID As String)
        m_objThisEcr = objThisEcr
        m_szAppPath = szAppPath
        m_szBaseURL = szURL
        m_iTimeOut = iTimeout
        m_szLocation = Trim(szLocation)
        m_szLocationID = Trim(szLocationID)
        m_szCompanyCode = szCompanyCode
        m_szUserName = szUserName
        m_szPassword = szPassword
        ' Keep-alive and chunked sending are read from global flags when the object is
        ' constructed.
        m_bKeepAliveService = Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.Web_Service_Disable_KeepAlive)
        m_bSendChunked = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.SendRequestStreamChunked)
        m_szVersionString = szVersionString
        ' The web request object is tagged with location, till and company so those values travel
        ' with each request it makes.
        m_objWebRequests = New cWebRequest(szAppPath, szVersionString)
        m_objWebRequests.Location = m_szLocation
        m_objWebRequests.Terminal = m_objThisEcr.EcrNo
        m_objWebRequests.CompanyCode = m_szCompanyCode
        m_objWebRequests.TimeOutSeconds = m_iTimeOut
        m_objWebRequests.CompanyCode = m_szCompanyCode
    End Sub
#Region "IDisposable Support"
    ''' <summary>
    ''' Records that Dispose has run once. Later calls then skip the guarded block.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' There is nothing to release inside the guard, so disposal only sets the flag.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' Standard dispose pattern: release through Dispose(True), then tell the garbage collector no
    ''' finalizer needs to run.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
