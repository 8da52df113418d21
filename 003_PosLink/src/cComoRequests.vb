''' <summary>
''' Builds JSON request bodies from a till transaction, posts them to a configured loyalty web
''' service, and turns the JSON replies into the nested result classes declared here. A sale usually
''' flows like this: MakePurchase converts the transaction into a cPurchaseBasket, and GetBenifits
''' sends that basket with the customer identifiers and any chosen assets. PortionDiscount then
''' removes and re-adds discount lines through ApplyBenifit, tagging each line with a "deals" or
''' "assets" key. CreatePurchaseJSON and SubmitPurchase read those tags back when reporting the
''' finished purchase, either posting it at once or writing it to a file. Every request goes through
''' DoPOSTRequest, which uses this instance's cWebRequest object and shared headers, and every
''' failure goes through DecodeError. Adjustment numbers are cached in a Shared hashtable that all
''' instances see.
''' </summary>
Public Class cComoRequests
    Implements IDisposable

    ''' <summary>
    ''' Base folder used for logging, thread downloads, RemoveComoItems and the "Como\Submit\" file
    ''' path. That path is built by plain concatenation, so the value must already end with a path
    ''' separator.
    ''' </summary>
    Private m_szAppPath As String
    Private m_szLastException As String
    ''' <summary>
    ''' Trimmed in the constructor. Read only through ComoURL, which adds the trailing slash that
    ''' endpoint paths such as "api/v4/payment" rely on.
    ''' </summary>
    Private m_szBaseURL As String
    ''' <summary>
    ''' Copied to cWebRequest.TimeOutSeconds, so it is in seconds. GetMemberDetails also passes it
    ''' to DoThreadWork for the image downloads.
    ''' </summary>
    Private m_iTimeOut As Integer
    ''' <summary>
    ''' Trimmed location code, sent as the X-Branch-Id header and also set as the web request
    ''' object's Location.
    ''' </summary>
    Private m_szLocation As String
    ''' <summary>
    ''' Trimmed key, sent as X-Api-Key. When it is empty, each public request method returns "No API
    ''' Key" without sending anything, except GetVerificationCode and the JSON overload of
    ''' SubmitPurchase, which do not check it.
    ''' </summary>
    Private m_szAPIKey As String
    ''' <summary>
    ''' Terminal number, sent as the X-Pos-Id header and assigned to cWebRequest.Terminal.
    ''' </summary>
    Private m_iEcrNo As Integer
    Private m_szTerminalDescription As String
    Private m_szTerminalID As String
    ''' <summary>
    ''' Sent as X-Source-Version. Also passed to the cWebRequest constructor and to DoThreadWork.
    ''' </summary>
    Private m_szPosLinkVersion As String
    ''' <summary>
    ''' Sent as X-Chain-Id and assigned to cWebRequest.CompanyCode.
    ''' </summary>
    Private m_szCompanyCode As String
    ''' <summary>
    ''' The constructor creates one per instance. Every POST, PUT and GET goes through it, and
    ''' GetMemberDetails uses its queue of threaded requests, so calls on the same instance share
    ''' that queue.
    ''' </summary>
    Private m_objWebRequests As EposWebComms.cWebRequest = Nothing
    ''' <summary>
    ''' A line feed despite its name. It is only inserted between JSON tokens as whitespace, so it
    ''' never changes the parsed content.
    ''' </summary>
    Private CR As String = Chr(10)


    ''' <summary>
    ''' Shared across every instance. It maps an upper-cased adjustment description to its
    ''' adjustment-code result. Entries are added and never removed, so a description resolved once
    ''' keeps its number for the life of the process, and lookups ignore case.
    ''' </summary>
    Private Shared m_arrAdjustmentCodes As Hashtable = New Hashtable

    ''' <summary>
    ''' One entry of a "memberNotes" reply array, filled by ReadMemberNotes with the note's content
    ''' and type strings.
    ''' </summary>
    Public Class cMemberNotesRec
        Public m_szcontent As String
        Public m_sztype As String
    End Class
    ''' <summary>
    ''' Balance values stored exactly as the reply sends them, as whole hundredths in Long fields.
    ''' CashBalance shows the conversion: 1250 becomes 12.5.
    ''' </summary>
    Public Class cBalanceRec
        Public m_busedByPayment As Boolean
        Public m_lmonetaryBalance As Long
        Public m_lnonMonetaryBalance As Long
    End Class
    ''' <summary>
    ''' Amounts here are in currency units. MakePurchaseData multiplies them by 100 when
    ''' serialising, and ReadPayments divides reply amounts by 100 when reading.
    ''' </summary>
    Public Class cPaymentItem
        Public m_szType As String
        Public m_dAmount As Double
    End Class
    ''' <summary>
    ''' One sold line of a basket. Gross and net amounts are per unit, not per line. m_szLineID is
    ''' the 1-based position in the basket; m_lPosLinkLineKey links back to the transaction line,
    ''' which GetLineKey needs when the reply refers to a lineId.
    ''' </summary>
    Public Class cBasketItem
        Public m_szLineID As String
        Public m_szCode As String
        Public m_szName As String
        Public m_szDepartmentCode As String
        Public m_szDepartmentName As String
        Public m_iQty As Integer
        Public m_dGrossAmount As Double
        Public m_dNetAmount As Double
        Public m_lPosLinkLineKey As Long
        Public m_szaction As String
    End Class
    ''' <summary>
    ''' One item-level part of a benefit, filled by PopulateBenifitsArray. Money fields are already
    ''' divided by 100. m_szItemLineID matches a cBasketItem.m_szLineID from the basket that was
    ''' sent.
    ''' </summary>
    Public Class cExtendedDataRec
        Public m_szItemCode As String
        Public m_szItemAction As String
        Public m_iItemQty As Integer
        Public m_dItemNetAmount As Double
        Public m_szItemLineID As String
        Public m_dDiscount As Double
        Public m_iDiscountedQuantity As Integer
        Public m_arrDiscountAllocation() As cDiscountAllocationRec
    End Class
    ''' <summary>
    ''' One allocation of a discount: how many units it covers and the per-unit discount in currency
    ''' units.
    ''' </summary>
    Public Class cDiscountAllocationRec
        Public m_iQuantity As Integer
        Public m_dUnitDiscount As Double
    End Class
    ''' <summary>
    ''' A single benefit of a deal or asset. m_dSum keeps the sign the reply gives, and the sample
    ''' replies show discounts as negative sums.
    ''' </summary>
    Public Class cBenifitsRec
        Public m_szType As String
        Public m_dSum As Double
        Public m_arrExDataRec() As cExtendedDataRec
    End Class
    ''' <summary>
    ''' A redeem asset returned by GetBenifits. Only entries with m_bRedeemable set are used by
    ''' PortionDiscount; the others keep the cause code and message.
    ''' </summary>
    Public Class cRedeemAssetsRec
        Public m_szkey As String
        Public m_szName As String
        Public m_bRedeemable As Boolean
        Public m_szNonRedeemableCause As String
        Public m_szNonRedeemableCode As String
        Public m_arrBenifits() As cBenifitsRec

        ''' <summary>
        ''' Adds up all benefit sums and rounds to two places; with no benefits it is 0. For
        ''' example, sums of -45.00 and -5.50 give -50.50. The result is passed to ApplyBenifit as
        ''' dValue, where a negative value makes each item discount negative.
        ''' </summary>
        Public ReadOnly Property AppliedAmount() As Double
            Get
                Dim dTotal As Double = 0.0
                If Not (m_arrBenifits Is Nothing) Then
                    For Each objB As cBenifitsRec In m_arrBenifits
                        dTotal += objB.m_dSum
                    Next

                End If
                Return System.Math.Round(dTotal, 2)
            End Get
        End Property
    End Class
    ''' <summary>
    ''' A deal returned by GetBenifits. PortionDiscount always applies it, looking up its adjustment
    ''' number by m_szName.
    ''' </summary>
    Public Class cDealsRec
        Public m_szKey As String
        Public m_szName As String
        Public m_arrBenifits() As cBenifitsRec

        ''' <summary>
        ''' Same summation and rounding as cRedeemAssetsRec.AppliedAmount: the sum of the benefit
        ''' sums, or 0 when there are none.
        ''' </summary>
        Public ReadOnly Property AppliedAmount() As Double
            Get
                Dim dTotal As Double = 0.0
                If Not (m_arrBenifits Is Nothing) Then
                    For Each objB As cBenifitsRec In m_arrBenifits
                        dTotal += objB.m_dSum
                    Next

                End If
                Return System.Math.Round(dTotal, 2)
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Built by MakePurchase and serialised by MakePurchaseData. m_dTotalAmount is the rounded sum
    ''' of the items' per-unit net amounts; payments do not affect it.
    ''' </summary>
    Public Class cPurchaseBasket
        Public m_dtOpenTime As DateTime
        Public m_szTransID As String
        Public m_szStatus As String
        Public m_dTotalAmount As Double
        Public m_szOrderType As String
        Public m_szEmployee As String
        Public m_arrItems() As cBasketItem
        Public m_arrPayments() As cPaymentItem

    End Class
    ''' <summary>
    ''' Membership data from getMemberDetails. m_dtCreatedOn holds the reader's date converted with
    ''' CStr, so it is text in the current culture's format, not a Date.
    ''' </summary>
    Public Class cMembershipRec
        Public m_szFirstName As String
        Public m_szLastName As String
        Public m_szPhoneNumber As String
        Public m_dtBirthday As Date
        Public m_bAllowSMS As Boolean
        Public m_bAllowEmail As Boolean
        Public m_szCommonExtId As String
        Public m_dtCreatedOn As String
        Public m_szstatus As String

        Public m_objPointsBalance As cBalanceRec
        Public m_objCreditBalance As cBalanceRec
        Public m_arrAssets() As cMemerAssetsRec

        ''' <summary>
        ''' Joins the first and last names that are present and not empty, with one space between. A
        ''' single part is returned alone, e.g. "Ann" with no last name gives "Ann". Both parts
        ''' missing gives an empty string.
        ''' </summary>
        Public ReadOnly Property Name() As String
            Get
                Dim szRet As String = String.Empty
                If Not (m_szFirstName Is Nothing) AndAlso m_szFirstName.Length > 0 Then
                    If szRet.Length > 0 Then
                        szRet &= " "
                    End If
                    szRet &= m_szFirstName
                End If
                If Not (m_szLastName Is Nothing) AndAlso m_szLastName.Length > 0 Then
                    If szRet.Length > 0 Then
                        szRet &= " "
                    End If
                    szRet &= m_szLastName
                End If
                Return szRet
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Filled in two ways. MakeAssets creates key-only entries with m_iType 1 or 2, which
    ''' GetBenifits sends. GetMemberDetails fills the descriptive fields and the downloaded image
    ''' bytes, and leaves m_iType at 0.
    ''' </summary>
    Public Class cMemerAssetsRec
        Public m_szkey As String
        Public m_szName As String
        Public m_szDescription As String
        Public m_szStatus As String
        Public m_szImage As String
        Public m_arrPhotoBytes() As Byte
        Public m_dtValidFrom As Date
        Public m_dtValidUntil As Date
        Public m_iType As Integer
    End Class
    ''' <summary>
    ''' Result of GetMemberDetails. The membership object stays Nothing when the request failed or
    ''' was never sent.
    ''' </summary>
    Public Class cGetMemberDetailsResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_lErrorCode As Long
        Public m_szStatus As String
        Public m_objMemberNotes() As cMemberNotesRec
        Public m_objMemmberShip As cMembershipRec

        ''' <summary>
        ''' Divides the credit balance's monetary hundredths by 100, e.g. 1250 becomes 12.5. When
        ''' the membership or the credit balance is Nothing, no Return runs and the property yields
        ''' 0.
        ''' </summary>
        Public ReadOnly Property CashBalance() As Double
            Get
                If Not (m_objMemmberShip Is Nothing) AndAlso Not (m_objMemmberShip.m_objCreditBalance Is Nothing) Then
                    Return m_objMemmberShip.m_objCreditBalance.m_lmonetaryBalance / 100
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Result of GetBenifits. The deals and redeem-asset arrays stay Nothing when the reply has
    ''' none. m_dTotalDiscountsSum is read with GetDouble exactly as sent.
    ''' </summary>
    Public Class cGetBenifitsResults
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_lErrorCode As Long
        Public m_szStatus As String
        Public m_arrDeals() As cDealsRec
        Public m_arrRedeemAssets() As cRedeemAssetsRec
        Public m_dTotalDiscountsSum As Double
    End Class
    ''' <summary>
    ''' Result of CancelPayment. m_dNewBalance is the reply's updated monetary balance divided by
    ''' 100.
    ''' </summary>
    Public Class cCancelPaymentResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_lErrorCode As Long
        Public m_szStatus As String
        Public m_szType As String
        Public m_dNewBalance As Double
    End Class
    ''' <summary>
    ''' Filled by both SubmitPurchase overloads. The JSON overload writes into an object the caller
    ''' supplies.
    ''' </summary>
    Public Class cSubmitPurchaseResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_lErrorCode As Long
        Public m_szStatus As String
        Public m_szConfirmation As String
        Public m_objMemberNotes() As cComoRequests.cMemberNotesRec
    End Class
    ''' <summary>
    ''' Result of GetGiftCardDetails: status, details, type and the updated monetary balance in
    ''' currency units.
    ''' </summary>
    Public Class cGetGiftCardDetailsResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_lErrorCode As Long
        Public m_szStatus As String
        Public m_dNewBalance As Double
        Public m_szDetails As String
        Public m_szType As String
    End Class
    ''' <summary>
    ''' Result of CreditGiftCard. m_dAuthAmount is the rounded sum of the returned payment amounts,
    ''' with the sign kept as sent.
    ''' </summary>
    Public Class cCreditGiftCardResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_lErrorCode As Long
        Public m_szStatus As String
        Public m_szConfirmation As String
        Public m_sztype As String
        Public m_dNewBalance As Double
        Public m_arrPayments() As cPaymentItem
        Public m_dAuthAmount As Double
    End Class

    ''' <summary>
    ''' Result of SubmitPayment. m_dAuthAmount is the rounded, negated sum of the returned payment
    ''' amounts.
    ''' </summary>
    Public Class cSubmitPaymentResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_lErrorCode As Long
        Public m_szStatus As String
        Public m_szConfirmation As String
        Public m_sztype As String
        Public m_dNewBalance As Double
        Public m_arrPayments() As cPaymentItem
        Public m_dAuthAmount As Double
    End Class

    ''' <summary>
    ''' Result of CancelPurchase. Only the error fields are set, since a successful reply is not
    ''' read.
    ''' </summary>
    Public Class cCancelPurchaseResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_lErrorCode As Long
    End Class


    ''' <summary>
    ''' Internal output of DecodeError: the message text and numeric code of a failed request.
    ''' </summary>
    Private Class cErrorResult
        Public m_szError As String
        Public m_lCode As Long
    End Class

    ''' <summary>
    ''' Result of GetVerificationCode, which carries only whether the request failed and why.
    ''' </summary>
    Public Class cGetVerificationCodeResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_lErrorCode As Long
    End Class

    ''' <summary>
    ''' Maps a Nothing backing field to an empty string, so callers can test Length without a null
    ''' check.
    ''' </summary>
    Public ReadOnly Property LastException() As String
        Get
            If (m_szLastException Is Nothing) Then
                Return String.Empty
            Else
                Return m_szLastException
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string when no base URL is set, which every request method treats as "not
    ''' configured". Otherwise it makes sure the URL ends in "/", so a base ending in "base" becomes
    ''' "base/" and "api/v4/..." can be appended directly.
    ''' </summary>
    Private ReadOnly Property ComoURL() As String
        Get
            If (m_szBaseURL Is Nothing) Then
                Return String.Empty
            Else
                Dim szURL As String = m_szBaseURL
                If Not szURL.EndsWith("/") Then
                    szURL &= "/"
                End If
                Return szURL
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string for a Nothing key. The public methods compare its Length with zero
    ''' before sending anything.
    ''' </summary>
    Private ReadOnly Property APIKey() As String
        Get
            If (m_szAPIKey Is Nothing) Then
                Return String.Empty
            Else
                Return m_szAPIKey
            End If
        End Get
    End Property

    ''' <summary>
    ''' The parameter is ByRef so callers can pass Nothing and get a new header object back. Request
    ''' helpers call this for every request, so the headers always reflect the current field values.
    ''' m_iEcrNo is converted implicitly to fit AddHeader.
    ''' </summary>
    Private Sub ConstructHeaders(ByRef objHeader As EposWebComms.cWebRequest.cHeaderInfo)
        If (objHeader Is Nothing) Then
            objHeader = New EposWebComms.cWebRequest.cHeaderInfo
        End If
        objHeader.AddHeader("X-Api-Key", APIKey)
        objHeader.AddHeader("X-Branch-Id", m_szLocation)
        objHeader.AddHeader("X-Pos-Id", m_iEcrNo)
        objHeader.AddHeader("X-Source-Type", "POS")
        objHeader.AddHeader("X-Source-Name", "PosLink")
        objHeader.AddHeader("X-Source-Version", m_szPosLinkVersion)
        objHeader.AddHeader("X-Chain-Id", m_szCompanyCode)
    End Sub

    ''' <summary>
    ''' Builds an error from the text of a failed request in three fallbacks. First it tries a JSON
    ''' "errors" array; each element overwrites the previous one, so with two errors the second
    ''' message and code win. If that gives no message, it uses the HTML title element, then the raw
    ''' text. The code stays 0 unless a JSON code was found.
    ''' </summary>
    Private Function DecodeError(ByVal szJSON As String) As cErrorResult
        Dim objRet As New cErrorResult
        Dim objReader As New EposDatabase.cSimpleJSONRead(szJSON)
        objRet.m_szError = String.Empty
        Dim szData As EposDatabase.cSimpleJSONRead.cFieldRec = objReader.GetValue("errors")
        ' m_iMaxArray is the highest array index, with -1 when there are no elements, so the loop
        ' visits 0 through m_iMaxArray inclusive.
        If Not (szData Is Nothing) AndAlso szData.m_iMaxArray > -1 Then
            For i As Integer = 0 To szData.m_iMaxArray Step 1
                szData = objReader.GetValue("errors", i, "message")
                If Not (szData Is Nothing) Then
                    objRet.m_szError = szData.StringValue
                End If
                szData = objReader.GetValue("errors", i, "code")
                If Not (szData Is Nothing) Then
                    objRet.m_lCode = szData.LongValue
                End If
            Next
        End If
        ' Reached when the body was not JSON with messages, for example an HTML error page, whose
        ' title element then becomes the message.
        If objRet.m_szError.Length = 0 Then
            Dim szTitle As String = EposDatabase.cUtilities.getHTTPElement("title", szJSON, True)
            If szTitle.Length > 0 Then
                objRet.m_szError = szTitle
            End If
        End If
        ' Last fallback: the whole response text, so the error is never empty unless the input was
        ' empty.
        If objRet.m_szError.Length = 0 Then
            objRet.m_szError = szJSON
        End If
        Return objRet
    End Function

    ''' <summary>
    ''' Converts currency units to whole hundredths. CType to Long rounds to the nearest value
    ''' rather than truncating, and exact halves go to the even neighbour: 45.0 becomes 4500, and
    ''' 0.125 becomes 12.5, then 12. Negative values keep their sign.
    ''' </summary>
    Private Function DoubleToLong(ByVal dVal As Double) As Long
        Return CType((dVal * 100), Long)
    End Function

    ''' <summary>
    ''' Parses a delimited string: records are split on Chr(28), and each record is split into
    ''' fields on Chr(27). A first field of "1" or "2" appends a key-only asset of that type, using
    ''' the second field as its key; other record types are ignored. Records of those two types must
    ''' carry a key field. arrAssets is ByRef and extended, so repeated calls add to earlier
    ''' results.
    ''' </summary>
    Public Sub MakeAssets(ByVal szData As String, ByRef arrAssets() As cMemerAssetsRec)
        Dim arrParts() As String = szData.Split(Chr(28))
        For Each szP As String In arrParts
            Dim arrLineParts() As String = szP.Split(Chr(27))
            Select Case arrLineParts(0)
                Case "1"
                    Dim iP As Integer
                    If (arrAssets Is Nothing) Then
                        iP = 0
                    Else
                        iP = arrAssets.Length
                    End If
                    ' Grows the array by one slot while keeping earlier entries; the new element
                    ' is created on the next line.
                    ReDim Preserve arrAssets(iP)
                    arrAssets(iP) = New cMemerAssetsRec
                    arrAssets(iP).m_szkey = arrLineParts(1)
                    arrAssets(iP).m_iType = 1
                Case "2"
                    Dim iP As Integer
                    If (arrAssets Is Nothing) Then
                        iP = 0
                    Else
                        iP = arrAssets.Length
                    End If
                    ReDim Preserve arrAssets(iP)
                    arrAssets(iP) = New cMemerAssetsRec
                    arrAssets(iP).m_szkey = arrLineParts(1)
                    arrAssets(iP).m_iType = 2
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Maps a media type to the payment-type string sent in meansOfPayment. Card gives
    ''' "credit_card", cheque gives "cheque", both member-credit kinds give "memberCredit", and any
    ''' other type falls back to "cash". Callers cast a media line's SalesGroup to the enum.
    ''' </summary>
    Private Function GetMeansOfPayment(ByVal eMediaType As EposDatabase.cMediaRec.eNumMediaTypes) As String
        Dim szRet As String = "cash"
        Select Case eMediaType
            Case EposDatabase.cMediaRec.eNumMediaTypes.Card
                Return "credit_card"
            Case EposDatabase.cMediaRec.eNumMediaTypes.Cheque
                Return "cheque"
            Case EposDatabase.cMediaRec.eNumMediaTypes.CustomerTypeCredit
                Return "memberCredit"
            Case EposDatabase.cMediaRec.eNumMediaTypes.NFCMemberCredit
                Return "memberCredit"
        End Select
        Return szRet
    End Function

    ''' <summary>
    ''' Returns Nothing for a Nothing transaction. Otherwise it builds a basket from the normal
    ''' lines with a non-zero quantity, turns media lines into payments with matching tips taken
    ''' off, and adds leftover tip lines as payments of their own. Order type is fixed to "dinein",
    ''' and the status is whatever the caller passes, such as "open".
    ''' </summary>
    Public Function MakePurchase(ByRef objTrans As EposDatabase.cTransaction, ByVal szstatus As String) As cPurchaseBasket
        Dim objPurchase As cPurchaseBasket = Nothing
        If Not (objTrans Is Nothing) Then
            Dim dLineTotal As Double = 0
            objPurchase = New cPurchaseBasket
            objPurchase.m_dtOpenTime = objTrans.TimeCreated
            objPurchase.m_szEmployee = CType(objTrans.ClerkCreatedSale, String)
            objPurchase.m_szOrderType = "dinein"
            objPurchase.m_szTransID = objTrans.TransactionGUID
            objPurchase.m_szStatus = szstatus
            Dim arrSaleItems As ArrayList = objTrans.GetLineItems(EposDatabase.cTransItem.eLineTypes.Normal)
            Dim objSGs As New EposDatabase.cSalesGroups
            Dim szAction As String
            szAction = "sale"
            ' The action applies to the whole transaction. A refund marks every item "refund", and
            ' the amounts are negated further down.
            If objTrans.RefundFlags.IsRefund() Then
                szAction = "refund"
            End If
            For Each oTI As EposDatabase.cTransItem In arrSaleItems
                ' Zero-quantity lines are skipped, which also keeps the per-unit divisions below
                ' from dividing by zero.
                If (oTI.Quantity <> 0) Then
                    Dim iPos As Integer
                    If (objPurchase.m_arrItems Is Nothing) Then
                        iPos = 0
                    Else
                        iPos = objPurchase.m_arrItems.Length
                    End If
                    ReDim Preserve objPurchase.m_arrItems(iPos)
                    objPurchase.m_arrItems(iPos) = New cBasketItem()
                    ' The lineId is the 1-based position among the emitted items, not the
                    ' transaction line key. Skipped zero-quantity lines therefore do not leave
                    ' gaps, and GetLineKey maps the ids back.
                    objPurchase.m_arrItems(iPos).m_szLineID = CType((iPos + 1), String)
                    objPurchase.m_arrItems(iPos).m_szName = oTI.Description
                    objPurchase.m_arrItems(iPos).m_szDepartmentCode = CType(oTI.SalesGroup, String)
                    objPurchase.m_arrItems(iPos).m_szCode = CType(oTI.Offset, String)
                    objPurchase.m_arrItems(iPos).m_iQty = oTI.Quantity
                    ' Per-unit values: a line with TotalValue 15.00 and quantity 3 gives gross
                    ' 5.00. Net uses AdjustedValue(True), the value after adjustments, divided the
                    ' same way.
                    objPurchase.m_arrItems(iPos).m_dGrossAmount = oTI.TotalValue / oTI.Quantity
                    objPurchase.m_arrItems(iPos).m_dNetAmount = (oTI.AdjustedValue(True) / oTI.Quantity)
                    objPurchase.m_arrItems(iPos).m_lPosLinkLineKey = oTI.LineKey
                    objPurchase.m_arrItems(iPos).m_szaction = szAction
                    ' For a refund both per-unit amounts change sign, e.g. 5.00 becomes -5.00, so
                    ' the total below also goes negative.
                    If objTrans.RefundFlags.IsRefund() Then
                        objPurchase.m_arrItems(iPos).m_dGrossAmount = objPurchase.m_arrItems(iPos).m_dGrossAmount * -1
                        objPurchase.m_arrItems(iPos).m_dNetAmount = objPurchase.m_arrItems(iPos).m_dNetAmount * -1
                    End If
                    ' Adds the per-unit net amount, not the amount multiplied by the quantity; the
                    ' total comes from this sum.
                    dLineTotal += objPurchase.m_arrItems(iPos).m_dNetAmount

                    ' Department name from the cached sales group record. When the group is
                    ' unknown it becomes "Group " plus the group number, so departmentName is
                    ' never empty.
                    Dim objSg As EposDatabase.cSalesGroupRec = objSGs.FindCache(oTI.SalesGroup)
                    If Not (objSg Is Nothing) Then
                        objPurchase.m_arrItems(iPos).m_szDepartmentName = objSg.Description
                    Else
                        objPurchase.m_arrItems(iPos).m_szDepartmentName = "Group " & oTI.SalesGroup
                    End If
                End If
            Next

            ' MoniesPaid lines are indexed by Offset and only the first line per Offset is kept.
            ' They are matched with media lines of the same Offset as tips.
            Dim arrAdjustments As ArrayList = objTrans.GetLineItems(EposDatabase.cTransItem.eLineTypes.MoniesPaid)
            Dim htAdjustments As New Hashtable
            For Each oTI As EposDatabase.cTransItem In arrAdjustments
                If Not (htAdjustments.ContainsKey(oTI.Offset)) Then
                    htAdjustments.Add(oTI.Offset, oTI)
                End If
            Next

            Dim arrMedia As ArrayList = objTrans.GetLineItems(EposDatabase.cTransItem.eLineTypes.Media)
            For Each oTI As EposDatabase.cTransItem In arrMedia
                'Check its not just a tip.
                Dim dTipvalue As Double = 0.0
                ' A matching adjustment is subtracted and then removed from the table, so each
                ' adjustment reduces at most one media line. For example, a 50.00 media line with
                ' a 5.00 match is reported as 45.00.
                If htAdjustments.ContainsKey(oTI.Offset) Then
                    Dim oAdjust As EposDatabase.cTransItem = CType(htAdjustments(oTI.Offset), EposDatabase.cTransItem)
                    dTipvalue = oAdjust.TotalValue
                    htAdjustments.Remove(oTI.Offset)
                End If
                Dim iPos As Integer
                If (objPurchase.m_arrPayments Is Nothing) Then
                    iPos = 0
                Else
                    iPos = objPurchase.m_arrPayments.Length
                End If
                ReDim Preserve objPurchase.m_arrPayments(iPos)
                objPurchase.m_arrPayments(iPos) = New cPaymentItem() With {
                    .m_szType = Me.GetMeansOfPayment(CType(oTI.SalesGroup, EposDatabase.cMediaRec.eNumMediaTypes)),
                    .m_dAmount = (oTI.TotalValue - dTipvalue)
                }
            Next

            ' Adjustments with no media line of the same Offset become payments at their full
            ' value. Hashtable enumeration order is unspecified, so these trailing payments have
            ' no fixed order.
            If htAdjustments.Count > 0 Then
                Dim objEN As IDictionaryEnumerator = htAdjustments.GetEnumerator()
                While objEN.MoveNext()
                    Dim objP As DictionaryEntry = objEN.Current
                    Dim oAdjust As EposDatabase.cTransItem = CType(objP.Value, EposDatabase.cTransItem)
                    Dim iPos As Integer
                    If (objPurchase.m_arrPayments Is Nothing) Then
                        iPos = 0
                    Else
                        iPos = objPurchase.m_arrPayments.Length
                    End If
                    ReDim Preserve objPurchase.m_arrPayments(iPos)
                    objPurchase.m_arrPayments(iPos) = New cPaymentItem() With {
                        .m_szType = Me.GetMeansOfPayment(CType(oAdjust.SalesGroup, EposDatabase.cMediaRec.eNumMediaTypes)),
                        .m_dAmount = (oAdjust.TotalValue)
                    }

                End While
            End If

            ' Rounded to two places because the per-unit divisions can leave long binary
            ' fractions.
            objPurchase.m_dTotalAmount = System.Math.Round(dLineTotal, 2)
        End If
        Return objPurchase
    End Function

    ''' <summary>
    ''' Reads the "benefits" array of element iArrPos of the "deals" or "redeemAssets" reply array.
    ''' Every amount arrives as an integer in hundredths and is divided by 100, so a sum of -4500
    ''' becomes -45.0. Dotted names such as "item.lineId" reach into the nested item object. The
    ''' result is empty when there are no benefits.
    ''' </summary>
    Private Function PopulateBenifitsArray(ByVal objReader As EposDatabase.cSimpleJSONRead,
                                           ByVal szCoreObject As String,
                                           ByVal iArrPos As Integer) As ArrayList
        Dim arrRet As New ArrayList
        Dim szData As EposDatabase.cSimpleJSONRead.cFieldRec = objReader.GetValue(szCoreObject, iArrPos, "benefits")
        If Not (szData Is Nothing) AndAlso szData.m_iMaxArray > -1 Then
            For i As Integer = 0 To szData.m_iMaxArray Step 1
                Dim objNewBenefits As New cBenifitsRec
                objNewBenefits.m_szType = objReader.GetString(szCoreObject, iArrPos, "benefits", i, "type")
                objNewBenefits.m_dSum = (CType(objReader.GetInteger(szCoreObject, iArrPos, "benefits", i, "sum"), Double) / 100)
                Dim szExData As EposDatabase.cSimpleJSONRead.cFieldRec = objReader.GetValue(szCoreObject, iArrPos, "benefits", i, "extendedData")
                If Not (szExData Is Nothing) AndAlso szExData.m_iMaxArray > -1 Then
                    For j As Integer = 0 To szExData.m_iMaxArray Step 1
                        ' Sized from the loop index, so the array ends up with exactly m_iMaxArray
                        ' + 1 entries in reply order.
                        ReDim Preserve objNewBenefits.m_arrExDataRec(j)
                        objNewBenefits.m_arrExDataRec(j) = New cExtendedDataRec
                        objNewBenefits.m_arrExDataRec(j).m_dDiscount = (CType(objReader.GetInteger(szCoreObject, iArrPos, "benefits", i, "extendedData", j, "discount"), Double) / 100)
                        objNewBenefits.m_arrExDataRec(j).m_iDiscountedQuantity = objReader.GetInteger(szCoreObject, iArrPos, "benefits", i, "extendedData", j, "discountedQuantity")
                        objNewBenefits.m_arrExDataRec(j).m_szItemLineID = objReader.GetString(szCoreObject, iArrPos, "benefits", i, "extendedData", j, "item.lineId")
                        objNewBenefits.m_arrExDataRec(j).m_szItemCode = objReader.GetString(szCoreObject, iArrPos, "benefits", i, "extendedData", j, "item.code")
                        objNewBenefits.m_arrExDataRec(j).m_szItemAction = objReader.GetString(szCoreObject, iArrPos, "benefits", i, "extendedData", j, "item.action")
                        objNewBenefits.m_arrExDataRec(j).m_iItemQty = objReader.GetInteger(szCoreObject, iArrPos, "benefits", i, "extendedData", j, "item.quantity")
                        objNewBenefits.m_arrExDataRec(j).m_dItemNetAmount = (CType(objReader.GetInteger(szCoreObject, iArrPos, "benefits", i, "extendedData", j, "item.netAmount"), Double) / 100)
                        Dim szDiscAlloe As EposDatabase.cSimpleJSONRead.cFieldRec = objReader.GetValue(szCoreObject, iArrPos, "benefits", i, "extendedData", j, "discountAllocation")
                        If Not (szDiscAlloe Is Nothing) AndAlso szDiscAlloe.m_iMaxArray > -1 Then
                            For k As Integer = 0 To szDiscAlloe.m_iMaxArray Step 1
                                ' The allocation array is built the same way, indexed by k within
                                ' each extended-data record.
                                ReDim Preserve objNewBenefits.m_arrExDataRec(j).m_arrDiscountAllocation(k)
                                objNewBenefits.m_arrExDataRec(j).m_arrDiscountAllocation(k) = New cDiscountAllocationRec
                                objNewBenefits.m_arrExDataRec(j).m_arrDiscountAllocation(k).m_iQuantity = objReader.GetInteger(szCoreObject, iArrPos, "benefits", i, "extendedData", j, "discountAllocation", k, "quantity")
                                objNewBenefits.m_arrExDataRec(j).m_arrDiscountAllocation(k).m_dUnitDiscount = (CType(objReader.GetInteger(szCoreObject, iArrPos, "benefits", i, "extendedData", j, "discountAllocation", k, "unitDiscount"), Double) / 100)
                            Next
                        End If

                    Next
                End If
                arrRet.Add(objNewBenefits)
            Next
        End If
        Return arrRet
    End Function

    ''' <summary>
    ''' Resolves an adjustment number for a description in three steps: the Shared cache (ignoring
    ''' case), then the local Adjustments table by exact description, then a remote loyalty lookup.
    ''' A remote success is cached and inserted into the table if that number is missing. The result
    ''' is Nothing when the remote call returns Nothing. An error result is returned but not cached,
    ''' so the next call tries again. szDesc must not be Nothing.
    ''' </summary>
    Public Function GetAdjustmentNo(ByVal szDesc As String) As SoapApis.Loyalty.GetCylanixAdjustmentCodeResult
        Dim objRet As SoapApis.Loyalty.GetCylanixAdjustmentCodeResult = Nothing
        If Not (m_arrAdjustmentCodes.ContainsKey(szDesc.ToUpper())) Then
            Dim objRecSet As New EposDatabase.cAdjustments
            ' Single quotes are doubled so the description fits inside the SQL string literal.
            If objRecSet.Open("Select * From Adjustments Where Description='" & szDesc.Replace("'", "''") & "'", False) Then
                If Not (objRecSet.EOF) Then
                    objRet = New SoapApis.Loyalty.GetCylanixAdjustmentCodeResult
                    objRet.m_lAdjustmentNo = objRecSet.LongValue("AdjustMentNo")
                    objRet.m_szDesc = szDesc
                    m_arrAdjustmentCodes.Add(szDesc.ToUpper(), objRet)
                End If
            End If
            ' Closed before the remote lookup because the same recordset object is reopened below
            ' for the insert.
            objRecSet.Close()
            If objRet Is Nothing Then
                ' A new loyalty client is built from global options on each miss of both the cache
                ' and the table, and disposed after the single lookup.
                Dim objLoyal As New cPosLinkLoyaltyRequests(gblOptions.cThisECR,
                                                            gblOptions.szAppPath,
                                                            EposDatabase.cGlobalOptions.GetOption.CompanyCode,
                                                            EposDatabase.cGlobalOptions.GetOption.LocationCode,
                                                            EposDatabase.cGlobalOptions.GetOption.WebServiceUserName,
                                                            EposDatabase.cGlobalOptions.GetOption.WebServicePassword,
                                                            gblOptions.objLicenceInfo,
                                                            gblOptions.szVersionString,
                                                            gblOptions.objProxyDetails)
                objRet = objLoyal.GetAdjustmentCode(szDesc)
                If Not (objRet Is Nothing) AndAlso Not (objRet.m_bError) Then
                    m_arrAdjustmentCodes.Add(szDesc.ToUpper(), objRet)
                    ' Inserts only when no row has this number. An existing row with a different
                    ' description stays unchanged, so later table lookups by this description
                    ' miss, and only the in-process cache still finds it.
                    If objRecSet.Open("Select * From Adjustments Where AdjustMentNo=" & objRet.m_lAdjustmentNo, False) Then
                        If objRecSet.EOF Then
                            objRecSet.AddNew()
                            objRecSet.SetFields("AdjustMentNo", objRet.m_lAdjustmentNo)
                            objRecSet.SetFields("Description", szDesc)
                            objRecSet.Update()
                        End If
                    End If
                    objRecSet.Close()
                End If
                objLoyal.Dispose()
            End If
        Else
            ' Cache hit: the stored result object itself is returned, so every caller shares the
            ' same instance.
            objRet = CType(m_arrAdjustmentCodes(szDesc.ToUpper()), SoapApis.Loyalty.GetCylanixAdjustmentCodeResult)
        End If
        Return objRet
    End Function

    ''' <summary>
    ''' Linear search for the basket item whose lineId matches. When nothing matches, or the basket
    ''' or its items are Nothing, the function ends without a Return and gives 0. ApplyBenifit
    ''' treats only keys above 0 as found.
    ''' </summary>
    Private Function GetLineKey(ByVal objPurchase As cPurchaseBasket, ByVal szLineID As String) As Long
        If Not (objPurchase Is Nothing) Then
            If Not (objPurchase.m_arrItems Is Nothing) Then
                For Each objI As cBasketItem In objPurchase.m_arrItems
                    If (objI.m_szLineID = szLineID) Then
                        Return objI.m_lPosLinkLineKey
                    End If
                Next
            End If
        End If
    End Function

    ''' <summary>
    ''' Collects the extended data of all the given benefits and turns each record whose lineId maps
    ''' to a basket line into a per-line discount. It then adds one discount line through
    ''' AddDiscount2 with the PosLinkCGP source. It returns the new line, or Nothing when nothing
    ''' matched. szData is stored on that line, and CreatePurchaseJSON later reads it back to report
    ''' the deal or asset key.
    ''' </summary>
    Private Function ApplyBenifit(ByRef objJournal As CustomControl.CustomJournal,
                                  ByRef objCurrentClerk As EposDatabase.cClerkRec,
                                  ByVal lAdjustmentNo As Long, ByVal arrBenifits As ArrayList,
                                  ByRef objTrans As EposDatabase.cTransaction,
                                  ByVal objPurchase As cPurchaseBasket,
                                  ByVal szDescription As String,
                                  ByVal dValue As Double,
                                  ByRef objRearForm As CustomControl.frmRearScreen,
                                  ByVal szCurrencySymbolFormatted As String,
                                  ByVal szData As String,
                                  ByRef objRearDisplay As EposDatabase.cRearDisplay,
                                  ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast,
                                  ByRef objCCTVDevice As EposDatabase.cCCTVDevice,
                                  ByVal szAppPath As String
                                  ) As EposDatabase.cTransItem
        Dim arrDiscItems As New ArrayList
        Dim oRet As EposDatabase.cTransItem = Nothing
        For Each oBenif As cBenifitsRec In arrBenifits
            If Not (oBenif.m_arrExDataRec Is Nothing) Then
                For Each oED As cExtendedDataRec In oBenif.m_arrExDataRec
                    arrDiscItems.Add(oED)
                Next
            End If
        Next
        If arrDiscItems.Count > 0 Then
            Dim arrApplyItems() As EposDatabase.cTransaction.cApplyDiscItem = Nothing
            For Each oED As cExtendedDataRec In arrDiscItems
                ' The lookup runs once as the filter and again to fill the key. Records for lines
                ' the basket does not contain are dropped.
                If Me.GetLineKey(objPurchase, oED.m_szItemLineID) > 0 Then
                    Dim iPos As Integer
                    If (arrApplyItems Is Nothing) Then
                        iPos = 0
                    Else
                        iPos = arrApplyItems.Length
                    End If
                    ReDim Preserve arrApplyItems(iPos)
                    arrApplyItems(iPos) = New EposDatabase.cTransaction.cApplyDiscItem
                    arrApplyItems(iPos).m_lLineKey = Me.GetLineKey(objPurchase, oED.m_szItemLineID)
                    ' The discount sign follows the total: with dValue -45.00 and a record
                    ' discount of 45.00, the line gets -45.00. With a non-negative total the
                    ' record value is used as sent.
                    arrApplyItems(iPos).m_dItemDisc = If(dValue < 0, -Math.Abs(oED.m_dDiscount), oED.m_dDiscount)
                End If
            Next
            If Not (arrApplyItems Is Nothing) Then
                oRet = objTrans.AddDiscount2(objJournal, objCurrentClerk, lAdjustmentNo, szDescription,
                                  dValue, gblOptions.cThisECR, objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast,
                                  arrApplyItems,
                                  gblOptions.cThisECR.EcrLocation,
                                  EposDatabase.cTransItem.eAddSource.PosLinkCGP, szCurrencySymbolFormatted, ,
                                  EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.Como, , , , szAppPath, "ApplyBenifit")
                If Not (oRet Is Nothing) Then
                    ' Tags the discount line with "deals" or "assets", Chr(5) and the key, which
                    ' CreatePurchaseJSON splits to rebuild the applied deals and assets.
                    oRet.GivexReplyData = szData
                End If
            End If
        End If
        Return oRet
    End Function

    ''' <summary>
    ''' Runs in two passes over a benefits result. First it collects the distinct keys of every deal
    ''' and every redeemable asset and calls RemoveComoItems for each key. Then it applies each deal
    ''' and redeemable asset through ApplyBenifit. Every removal finishes before any benefit is
    ''' added, so re-running with a new result passes each key through RemoveComoItems first.
    ''' Non-redeemable assets are ignored in both passes.
    ''' </summary>
    Public Sub PortionDiscount(ByRef objJournal As CustomControl.CustomJournal,
                               ByRef objTrans As EposDatabase.cTransaction,
                               ByVal objBenifitRes As cComoRequests.cGetBenifitsResults,
                               ByRef objRearForm As CustomControl.frmRearScreen,
                               ByRef objCurrentClerk As EposDatabase.cClerkRec,
                               ByVal szCurrencySymbolFormatted As String,
                               ByVal objPurchase As cPurchaseBasket,
                               ByVal objThisEcr As EposDatabase.cECRRec,
                               ByVal objSalesBroadCast As EposDatabase.cSalesBroadcast,
                               ByVal objRearDisplay As EposDatabase.cRearDisplay,
                               ByVal objCCTV As EposDatabase.cCCTVDevice,
                               ByVal lClerkManagerOverRide As Long)
        If Not (objBenifitRes Is Nothing) Then
            Dim objDealsAndAssets As New Hashtable
            If Not (objBenifitRes.m_arrDeals Is Nothing) AndAlso objBenifitRes.m_arrDeals.Length > 0 Then
                For Each objDeal As cDealsRec In objBenifitRes.m_arrDeals
                    ' Keys combine a prefix, Chr(5) and the service key. The same string is passed
                    ' to ApplyBenifit as szData, and that is how CreatePurchaseJSON tells deal
                    ' lines from asset lines.
                    If Not objDealsAndAssets.ContainsKey("deals" & Chr(5) & objDeal.m_szKey) Then
                        objDealsAndAssets.Add("deals" & Chr(5) & objDeal.m_szKey, objDeal)
                    End If
                Next
            End If

            If Not (objBenifitRes.m_arrRedeemAssets Is Nothing) AndAlso objBenifitRes.m_arrRedeemAssets.Length > 0 Then
                For Each objA As cRedeemAssetsRec In objBenifitRes.m_arrRedeemAssets
                    If (objA.m_bRedeemable) Then
                        If Not objDealsAndAssets.ContainsKey("assets" & Chr(5) & objA.m_szkey) Then
                            objDealsAndAssets.Add("assets" & Chr(5) & objA.m_szkey, objA)
                        End If
                    End If
                Next
            End If

            If objDealsAndAssets.Count > 0 Then
                Dim objEN As IDictionaryEnumerator = objDealsAndAssets.GetEnumerator()
                While objEN.MoveNext()
                    Dim objP As DictionaryEntry = objEN.Current
                    Dim sz As String = CType(objP.Key, String)

                    ' Called once per distinct key. Removal is keyed by the same prefixed string
                    ' that ApplyBenifit stores on new lines.
                    objTrans.RemoveComoItems(m_szAppPath, EposDatabase.cLog.eLogType.PosLink, objJournal, CStr(objP.Key), objCurrentClerk, objThisEcr, objSalesBroadCast, objCCTV, objRearForm, objRearDisplay, lClerkManagerOverRide)

                End While
            End If


            If Not (objBenifitRes.m_arrDeals Is Nothing) AndAlso objBenifitRes.m_arrDeals.Length > 0 Then
                For Each objDeal As cDealsRec In objBenifitRes.m_arrDeals
                    Dim lAdNo As Long

                    ' The deal name serves as the adjustment description. When the lookup returns
                    ' Nothing or an error, the fallback adjustment number 99999 is used.
                    Dim objAd As SoapApis.Loyalty.GetCylanixAdjustmentCodeResult = Me.GetAdjustmentNo(objDeal.m_szName)

                    If (objAd Is Nothing) Then
                        lAdNo = 99999
                    Else
                        If Not (objAd.m_bError) Then
                            lAdNo = objAd.m_lAdjustmentNo
                        Else
                            lAdNo = 99999
                        End If

                    End If
                    ' Copies the benefits array into an ArrayList, the type ApplyBenifit takes.
                    Dim arrBen As New ArrayList
                    For Each objB As cBenifitsRec In objDeal.m_arrBenifits
                        arrBen.Add(objB)
                    Next

                    ' The returned discount line is not used. dValue is the deal's rounded
                    ' AppliedAmount, and its sign decides the sign of each item discount.
                    Me.ApplyBenifit(objJournal, objCurrentClerk, lAdNo, arrBen, objTrans, objPurchase,
                                    objDeal.m_szName, objDeal.AppliedAmount, objRearForm, szCurrencySymbolFormatted,
                                    "deals" & Chr(5) & objDeal.m_szKey,
                                    objRearDisplay, objSalesBroadCast, objCCTV, gblOptions.szAppPath)

                Next
            End If
            If Not (objBenifitRes.m_arrRedeemAssets Is Nothing) AndAlso objBenifitRes.m_arrRedeemAssets.Length > 0 Then
                For Each objA As cRedeemAssetsRec In objBenifitRes.m_arrRedeemAssets
                    If (objA.m_bRedeemable) Then
                        Dim lAdNo As Long
                        ' Same lookup by asset name with the same 99999 fallback as for deals.
                        Dim objAd As SoapApis.Loyalty.GetCylanixAdjustmentCodeResult = Me.GetAdjustmentNo(objA.m_szName)
                        If Not (objAd Is Nothing) Then
                            If Not (objAd.m_bError) Then
                                lAdNo = objAd.m_lAdjustmentNo
                            Else
                                lAdNo = 99999
                            End If
                        Else
                            lAdNo = 99999
                        End If
                        Dim arrBen As New ArrayList
                        For Each objB As cBenifitsRec In objA.m_arrBenifits
                            arrBen.Add(objB)
                        Next
                        ' Applied with the "assets" prefix, so CreatePurchaseJSON reports this
                        ' line under redeemAssets rather than deals.
                        Me.ApplyBenifit(objJournal, objCurrentClerk, lAdNo, arrBen, objTrans, objPurchase,
                                        objA.m_szName, objA.AppliedAmount, objRearForm, szCurrencySymbolFormatted,
                                        "assets" & Chr(5) & objA.m_szkey,
                                        objRearDisplay, objSalesBroadCast, objCCTV, gblOptions.szAppPath)

                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends a "purchase" object and, when there are payments, a top-level "meansOfPayment" array
    ''' beside it. A comma is written first when szData already holds text, so this can follow a
    ''' customer block. Totals and item amounts go through DoubleToLong; payment amounts are the
    ''' Double times 100 converted straight to text, so 12.5 becomes "1250". A Nothing basket adds
    ''' nothing.
    ''' </summary>
    Private Sub MakePurchaseData(ByRef szData As String, ByVal objPurchase As cPurchaseBasket)
        If Not (objPurchase Is Nothing) Then
            '"purchase": {
            If szData.Length > 0 Then
                szData &= "," & CR
            End If
            szData &= """purchase"":" & CR
            szData &= "{" & CR
            szData &= Me.AddJSONField("openTime", EposDatabase.cUtilities.MakeJSONDateTime(objPurchase.m_dtOpenTime, True), True) & "," & CR
            szData &= Me.AddJSONField("transactionId", objPurchase.m_szTransID, True) & "," & CR
            szData &= Me.AddJSONField("totalAmount", CType(DoubleToLong(objPurchase.m_dTotalAmount), String), False) & "," & CR
            szData &= Me.AddJSONField("employee", objPurchase.m_szEmployee, True) & "," & CR
            szData &= Me.AddJSONField("status", objPurchase.m_szStatus, True) & CR
            If Not (objPurchase.m_arrItems Is Nothing) AndAlso objPurchase.m_arrItems.Length > 0 Then
                ' szData always holds the purchase header at this point, so a comma always
                ' separates "status" from "items".
                If szData.Length > 0 Then
                    szData &= "," & CR
                End If
                szData &= """items"":" & CR
                szData &= "[" & CR
                Dim szItems As String = String.Empty
                For Each objItem As cBasketItem In objPurchase.m_arrItems
                    ' Items are comma-joined, so the array has no trailing comma after the last
                    ' item.
                    If (szItems.Length > 0) Then
                        szItems &= ","
                    End If
                    szItems &= "{" & CR
                    szItems &= Me.AddJSONField("lineId", objItem.m_szLineID, True) & "," & CR
                    szItems &= Me.AddJSONField("code", objItem.m_szCode, True) & "," & CR
                    szItems &= Me.AddJSONField("action", objItem.m_szaction, True) & "," & CR
                    szItems &= Me.AddJSONField("name", objItem.m_szName, True) & "," & CR
                    szItems &= Me.AddJSONField("departmentCode", objItem.m_szDepartmentCode, True) & "," & CR
                    szItems &= Me.AddJSONField("departmentName", objItem.m_szDepartmentName, True) & "," & CR
                    szItems &= Me.AddJSONField("quantity", CType(objItem.m_iQty, String), False) & "," & CR
                    szItems &= Me.AddJSONField("grossAmount", CType(DoubleToLong(objItem.m_dGrossAmount), String), False) & "," & CR
                    szItems &= Me.AddJSONField("netAmount", CType(DoubleToLong(objItem.m_dNetAmount), String), False) & CR
                    szItems &= "}" & CR
                Next
                szData &= szItems
                szData &= "]" & CR
            End If
            ' Closes the purchase object before the payments, so meansOfPayment sits at the top
            ' level, not inside "purchase".
            szData &= "}" & CR

            If Not (objPurchase.m_arrPayments Is Nothing) AndAlso objPurchase.m_arrPayments.Length > 0 Then
                If szData.Length > 0 Then
                    szData &= "," & CR
                End If
                szData &= """meansOfPayment"":" & CR
                szData &= "[" & CR
                For i As Integer = 0 To objPurchase.m_arrPayments.Length - 1 Step 1
                    szData &= "{" & CR
                    szData &= Me.AddJSONField("type", objPurchase.m_arrPayments(i).m_szType, True) & "," & CR
                    szData &= Me.AddJSONField("amount", CType(objPurchase.m_arrPayments(i).m_dAmount * 100, String), False) & CR
                    szData &= "}" & CR
                    ' A comma is written after every payment except the last.
                    If i <> (objPurchase.m_arrPayments.Length - 1) Then
                        szData &= ","
                    End If

                Next
                szData &= "]" & CR
            End If
        End If
    End Sub


    ''' <summary>
    ''' Emits a "customers" array from discount-card lines that have a card number. When
    ''' bWantNewCustomers is False, lines flagged NewMember are left out. GetBenifits passes False
    ''' and CreatePurchaseJSON passes True. Nothing is written when no line qualifies, and no
    ''' trailing comma is added, since MakePurchaseData adds the separator.
    ''' </summary>
    Private Sub MakeCustomerData(ByRef szData As String, ByVal arrComoCards As ArrayList, ByVal bWantNewCustomers As Boolean)
        Dim arrMembers As New ArrayList
        Dim bLinesAllPartOfSale As Boolean
        If Not (arrComoCards Is Nothing) Then
            For Each oTI As EposDatabase.cTransItem In arrComoCards
                If oTI.CardNoUsed.Length > 0 Then
                    If bWantNewCustomers Then
                        bLinesAllPartOfSale = True
                    Else
                        If oTI.NewMember Then
                            bLinesAllPartOfSale = False
                        Else
                            bLinesAllPartOfSale = True
                        End If
                    End If
                    If bLinesAllPartOfSale Then
                        arrMembers.Add(oTI)
                    End If

                End If
            Next
        End If


        '"customers": [
        ' ... e.g., same as "customer" above
        ']}

        If Not (arrMembers Is Nothing) AndAlso arrMembers.Count > 0 Then
            szData &= """customers"":"
            szData &= "["
            For i As Integer = 0 To arrMembers.Count - 1 Step 1
                Dim objComo As EposDatabase.cTransItem
                objComo = CType(arrMembers(i), EposDatabase.cTransItem)
                szData &= "{"



                ' Each customer object takes one identifier field, chosen by the line's
                ' ComoSource. An identifier kind that AddDataSource does not handle leaves an
                ' empty object.
                Me.AddDataSource(szData, objComo.CardNoUsed, objComo.ComoSource)

                szData &= "}"
                If i <> (arrMembers.Count - 1) Then
                    szData &= ","
                End If
            Next

            szData &= "]"
        End If
    End Sub

    ''' <summary>
    ''' Builds a body of customers, purchase, meansOfPayment and redeemAssets and posts it to
    ''' getBenefits with discountByDiscount expansion. It then fills deals and redeem assets, each
    ''' with its parsed benefits. A missing URL or API key, or a failed request, sets m_bError with
    ''' a message and the decoded code instead.
    ''' </summary>
    Public Function GetBenifits(ByVal arrComoCards As ArrayList,
                                ByVal objPurchase As cPurchaseBasket,
                                ByVal arrAssets() As cMemerAssetsRec) As cGetBenifitsResults
        Dim objRet As New cGetBenifitsResults


        'GetBenefits Request

        'Call
        'POST < BASE_URL > api/v4/getBenefits?expand=discountByDiscount
        'Content - Type: application / json
        'Body
        '{
        '    "customer": {
        '        "giftCard": "<giftCardNumber>"
        '    },
        '    "purchase": {
        '        "openTime": "<ISO timestamp>",
        '        "transactionId": "<GUID of the como order>",
        '        "items": [{
        '            "lineId": "1",
        '            "code": "123",
        '            "action": "sale",
        '            "name": "some name",
        '            "departmentCode": "1",
        '            "departmentName": "dept1",
        '            "quantity": 5,
        '            "grossAmount": 5000,
        '            "netAmount": 4500
        '        }],
        '        "totalAmount": 22500
        '    },
        '    "redeemAssets": [
        '		{ "key": "<redeemAssetKey1>" },
        '		{ "key": "<redeemAssetKey2>" }
        '	]
        '}
        'Response

        '{
        '    "Status": "OK",
        '    "deals": [
        '        {
        '            "key": "dealKey1",
        '            "name": "Gift Card Deal",
        '            "benefits": [{
        '                "type": "discount",
        '                "sum": -4500,
        '                "extendedData": [{
        '                    "item": {
        '                        "lineId": "1",
        '                        "code": "123",
        '                        "action": "sale",
        '                        "quantity": 5,
        '                        "netAmount": 4500
        '                    },
        '                    "discount": 4500,
        '                    "discountedQuantity": 1,
        '                    "discountAllocation": [{
        '                        "quantity": 1,
        '                        "unitDiscount": 4500
        '                    }]
        '                }]
        '            }]
        '        }
        '    ],
        '	"totalDiscountsSum":-4500
        '}

        If (Me.ComoURL.Length > 0) Then
            If (Me.APIKey.Length > 0) Then
                Dim szData As String = String.Empty

                Me.MakeCustomerData(szData, arrComoCards, False)
                Me.MakePurchaseData(szData, objPurchase)

                ' Type-1 assets are sent with a "code" field and type-2 assets with a "key" field,
                ' matching the two record kinds MakeAssets creates.
                If Not (arrAssets Is Nothing) AndAlso arrAssets.Length > 0 Then
                    szData &= "," & CR
                    szData &= """redeemAssets"":" & CR
                    szData &= "[" & CR
                    Dim szAssets As String = String.Empty
                    For Each oArr As cMemerAssetsRec In arrAssets
                        If (szAssets.Length > 0) Then
                            szAssets &= ","
                        End If
                        Select Case oArr.m_iType
                            Case 1
                                szAssets &= "{" & CR
                                szAssets &= Me.AddJSONField("code", oArr.m_szkey, True) & CR
                                szAssets &= "}" & CR
                            Case 2
                                szAssets &= "{" & CR
                                szAssets &= Me.AddJSONField("key", oArr.m_szkey, True) & CR
                                szAssets &= "}" & CR
                        End Select
                    Next
                    szData &= szAssets
                    szData &= "]" & CR
                End If
                ' The parts above are written without outer braces, so the object is closed here.
                szData = "{" & szData & "}" & CR
                Dim objReqRes As EposWebComms.cWebRequest.cWebRequestResult = Me.DoPOSTRequest("api/v4/getBenefits?expand=discountByDiscount", szData, True)
                If (objReqRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError) Then
                    Dim objReader As New EposDatabase.cSimpleJSONRead(objReqRes.m_szData)
                    objRet.m_szStatus = objReader.GetString("Status")
                    objRet.m_dTotalDiscountsSum = objReader.GetDouble("totalDiscountsSum")
                    Dim objField As EposDatabase.cSimpleJSONRead.cFieldRec = objReader.GetValue("deals")
                    If Not (objField Is Nothing) AndAlso objField.m_iMaxArray > -1 Then
                        For i As Integer = 0 To objField.m_iMaxArray Step 1
                            ' The deals array is sized from the reply index, and each deal's
                            ' benefits are appended one by one below.
                            ReDim Preserve objRet.m_arrDeals(i)
                            objRet.m_arrDeals(i) = New cDealsRec
                            objRet.m_arrDeals(i).m_szKey = objReader.GetString("deals", i, "key")
                            objRet.m_arrDeals(i).m_szName = objReader.GetString("deals", i, "name")
                            Dim arrBens As ArrayList = Me.PopulateBenifitsArray(objReader, "deals", i)
                            If arrBens.Count > 0 Then
                                For Each objB As cBenifitsRec In arrBens
                                    Dim iB As Integer
                                    If (objRet.m_arrDeals(i).m_arrBenifits Is Nothing) Then
                                        iB = 0
                                    Else
                                        iB = objRet.m_arrDeals(i).m_arrBenifits.Length
                                    End If
                                    ReDim Preserve objRet.m_arrDeals(i).m_arrBenifits(iB)
                                    objRet.m_arrDeals(i).m_arrBenifits(iB) = objB

                                Next
                            End If

                        Next
                    End If

                    objField = objReader.GetValue("redeemAssets")
                    If Not (objField Is Nothing) AndAlso objField.m_iMaxArray > -1 Then
                        For i As Integer = 0 To objField.m_iMaxArray Step 1
                            ReDim Preserve objRet.m_arrRedeemAssets(i)
                            objRet.m_arrRedeemAssets(i) = New cRedeemAssetsRec
                            objRet.m_arrRedeemAssets(i).m_szkey = objReader.GetString("redeemAssets", i, "key")
                            objRet.m_arrRedeemAssets(i).m_szName = objReader.GetString("redeemAssets", i, "name")
                            objRet.m_arrRedeemAssets(i).m_bRedeemable = objReader.GetBool("redeemAssets", i, "redeemable")
                            objRet.m_arrRedeemAssets(i).m_szNonRedeemableCode = objReader.GetString("redeemAssets", i, "nonRedeemableCause.code")
                            objRet.m_arrRedeemAssets(i).m_szNonRedeemableCause = objReader.GetString("redeemAssets", i, "nonRedeemableCause.message")
                            ' An asset with no name takes its non-redeemable cause code as its
                            ' name, so PortionDiscount and the display still have a description.
                            If objRet.m_arrRedeemAssets(i).m_szName.Length = 0 Then
                                objRet.m_arrRedeemAssets(i).m_szName = objRet.m_arrRedeemAssets(i).m_szNonRedeemableCode
                            End If

                            Dim arrBens As ArrayList = Me.PopulateBenifitsArray(objReader, "redeemAssets", i)
                            If arrBens.Count > 0 Then
                                For Each objB As cBenifitsRec In arrBens
                                    Dim iB As Integer
                                    If (objRet.m_arrRedeemAssets(i).m_arrBenifits Is Nothing) Then
                                        iB = 0
                                    Else
                                        iB = objRet.m_arrRedeemAssets(i).m_arrBenifits.Length
                                    End If
                                    ReDim Preserve objRet.m_arrRedeemAssets(i).m_arrBenifits(iB)
                                    objRet.m_arrRedeemAssets(i).m_arrBenifits(iB) = objB
                                Next
                            End If
                        Next
                    End If

                Else
                    ' On failure the error text goes through DecodeError, and the message and code
                    ' are copied onto the result.
                    Dim objErr As cErrorResult = Me.DecodeError(objReqRes.m_szError)
                    objRet.m_bError = True
                    objRet.m_szError = objErr.m_szError
                    objRet.m_lErrorCode = objErr.m_lCode
                End If
            Else
                objRet.m_bError = True
                objRet.m_szError = "No API Key"
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = "No URL Configured"
        End If
        Return objRet
    End Function

    ''' <summary>
    ''' Posts the confirmation of an earlier payment to cancelPayment. On success it reads the
    ''' status, the type and the updated monetary balance, given in hundredths and divided by 100,
    ''' e.g. 2000 becomes 20.0.
    ''' </summary>
    Public Function CancelPayment(ByVal szConfirmation As String) As cCancelPaymentResult
        Dim objRet As New cCancelPaymentResult
        If (Me.ComoURL.Length > 0) Then
            If (Me.APIKey.Length > 0) Then
                Dim szData As String = String.Empty
                szData &= "{" & CR
                szData &= Me.AddJSONField("confirmation", szConfirmation, True)
                szData &= "}" & CR

                Dim objReqRes As EposWebComms.cWebRequest.cWebRequestResult = Me.DoPOSTRequest("api/v4/cancelPayment", szData, True)
                If (objReqRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError) Then
                    Dim objReader As New EposDatabase.cSimpleJSONRead(objReqRes.m_szData)
                    objRet.m_szStatus = objReader.GetString("Status")
                    objRet.m_szType = objReader.GetString("type")
                    objRet.m_dNewBalance = (CType(objReader.GetInteger("updatedBalance.monetary"), Double) / 100)
                Else
                    Dim objErr As cErrorResult = Me.DecodeError(objReqRes.m_szError)
                    objRet.m_bError = True
                    objRet.m_szError = objErr.m_szError
                    objRet.m_lErrorCode = objErr.m_lCode
                End If
            Else
                objRet.m_bError = True
                objRet.m_szError = "No API Key"
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = "No URL Configured"
        End If
        Return objRet
    End Function


    ''' <summary>
    ''' Builds a purchase header only, with items and payments cleared, then posts it with the card
    ''' as customer, no verification code and an amount of 0. MakePurchase returns Nothing for a
    ''' Nothing transaction, so objTrans must be set. Callers learn only whether the request failed.
    ''' </summary>
    Public Function GetVerificationCode(ByVal szCardNo As String, ByVal objTrans As EposDatabase.cTransaction, ByVal eComoIdentifier As EposDatabase.cTransItem.eComoIdentifier) As cGetVerificationCodeResult
        Dim objRet As New cGetVerificationCodeResult
        Dim objPurchase As cPurchaseBasket = Me.MakePurchase(objTrans, "open")
        objPurchase.m_arrItems = Nothing
        objPurchase.m_arrPayments = Nothing
        Dim szData As String
        szData = Me.MakePayMentData(szCardNo, objPurchase, 0, String.Empty, eComoIdentifier)

        Dim objReqRes As EposWebComms.cWebRequest.cWebRequestResult = Me.DoPOSTRequest("api/v4/payment", szData, True)
        If (objReqRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError) Then
            Dim objReader As New EposDatabase.cSimpleJSONRead(objReqRes.m_szData)

        Else
            Dim objErr As cErrorResult = Me.DecodeError(objReqRes.m_szError)
            objRet.m_bError = True
            objRet.m_szError = objErr.m_szError
            objRet.m_lErrorCode = objErr.m_lCode
        End If
        Return objRet
    End Function

    ''' <summary>
    ''' Queries a gift card without paying: no purchase, amount 0, and the gift card number sent in
    ''' the verificationCode field. szComoCardNo identifies the customer. The balance reply is in
    ''' hundredths and divided by 100.
    ''' </summary>
    Public Function GetGiftCardDetails(ByVal szGiftCardNo As String, ByVal szComoCardNo As String,
                                       ByVal eComoIdentifier As EposDatabase.cTransItem.eComoIdentifier) As cGetGiftCardDetailsResult
        Dim objRet As New cGetGiftCardDetailsResult
        If (Me.ComoURL.Length > 0) Then
            If (Me.APIKey.Length > 0) Then

                Dim szData As String
                szData = Me.MakePayMentData(szComoCardNo, Nothing, 0, szGiftCardNo, eComoIdentifier)
                Dim objReqRes As EposWebComms.cWebRequest.cWebRequestResult = Me.DoPOSTRequest("api/v4/payment?mode=query", szData, True)
                If (objReqRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError) Then
                    Dim objReader As New EposDatabase.cSimpleJSONRead(objReqRes.m_szData)
                    objRet.m_szStatus = objReader.GetString("Status")
                    objRet.m_dNewBalance = (CType(objReader.GetInteger("updatedBalance.monetary"), Double) / 100)
                    objRet.m_szDetails = objReader.GetString("details")
                    objRet.m_szType = objReader.GetString("type")

                Else
                    Dim objErr As cErrorResult = Me.DecodeError(objReqRes.m_szError)
                    objRet.m_bError = True
                    objRet.m_szError = objErr.m_szError
                    objRet.m_lErrorCode = objErr.m_lCode
                End If
            Else
                objRet.m_bError = True
                objRet.m_szError = "No API Key"
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = "No URL Configured"
        End If
        Return objRet
    End Function


    ''' <summary>
    ''' Credits a card by sending a payment in mode=pay with a negated amount. Items are cleared and
    ''' the payments are replaced by one memberCredit entry. For a credit of 10.00, both "amount"
    ''' and the payment amount are sent as -1000. The authorised amount is the rounded sum of the
    ''' returned payments, sign unchanged.
    ''' </summary>
    Public Function CreditGiftCard(ByVal szVerificationCode As String, ByVal dAmount As Double, ByVal objTrans As EposDatabase.cTransaction,
                                   ByVal szCardNo As String, ByVal eComoIdentifier As EposDatabase.cTransItem.eComoIdentifier) As cCreditGiftCardResult
        Dim objRet As New cCreditGiftCardResult
        If (Me.ComoURL.Length > 0) Then
            If (Me.APIKey.Length > 0) Then
                ' The sign changes before both the payment item and the "amount" field are built,
                ' so both carry the negative value.
                dAmount = dAmount * -1
                Dim objPurchase As cPurchaseBasket = Me.MakePurchase(objTrans, "open")
                objPurchase.m_arrItems = Nothing
                'memberCredit
                objPurchase.m_arrPayments = Nothing
                ReDim objPurchase.m_arrPayments(0)
                objPurchase.m_arrPayments(0) = New cPaymentItem
                objPurchase.m_arrPayments(0).m_dAmount = dAmount
                objPurchase.m_arrPayments(0).m_szType = "memberCredit"
                Dim szData As String
                szData = Me.MakePayMentData(szCardNo, objPurchase, dAmount, szVerificationCode, eComoIdentifier)
                Dim objReqRes As EposWebComms.cWebRequest.cWebRequestResult = Me.DoPOSTRequest("api/v4/payment?mode=pay", szData, True)
                If (objReqRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError) Then
                    Dim objReader As New EposDatabase.cSimpleJSONRead(objReqRes.m_szData)
                    objRet.m_szStatus = objReader.GetString("Status")
                    objRet.m_szConfirmation = objReader.GetString("confirmation")
                    objRet.m_sztype = objReader.GetString("type")
                    objRet.m_dNewBalance = (CType(objReader.GetInteger("updatedBalance.monetary"), Double) / 100)
                    ' ReadPayments fills the array from the reply, with amounts divided by 100.
                    ' Unlike SubmitPayment, they are summed without negation.
                    Me.ReadPayments(objReader, objRet.m_arrPayments)
                    If Not (objRet.m_arrPayments Is Nothing) Then
                        For Each objP As cPaymentItem In objRet.m_arrPayments
                            Dim dAu As Double = objP.m_dAmount
                            objRet.m_dAuthAmount += dAu
                        Next
                    End If
                    objRet.m_dAuthAmount = System.Math.Round(objRet.m_dAuthAmount, 2)

                Else
                    Dim objErr As cErrorResult = Me.DecodeError(objReqRes.m_szError)
                    objRet.m_bError = True
                    objRet.m_szError = objErr.m_szError
                    objRet.m_lErrorCode = objErr.m_lCode
                End If
            Else
                objRet.m_bError = True
                objRet.m_szError = "No API Key"
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = "No URL Configured"
        End If
        Return objRet
    End Function

    ''' <summary>
    ''' Builds the payment body: an optional customer block, an optional purchase block with its
    ''' meansOfPayment, an optional verificationCode, and an "amount" that is always present, in
    ''' hundredths through DoubleToLong. The customer block is written only for a non-empty
    ''' identifier whose source is not None or MemberSale. szverificationCode must not be Nothing,
    ''' since its Length is read; callers pass String.Empty for none.
    ''' </summary>
    Private Function MakePayMentData(ByVal szPhoneNo As String, ByVal objPurcahse As cPurchaseBasket, ByVal dAmount As Double,
                                     ByVal szverificationCode As String, ByVal eComoMemberSource As EposDatabase.cTransItem.eComoIdentifier) As String

        '{
        '  "customer": {"phoneNumber": "<PHONE_NO>"},
        '  "purchase": { ... as above ... },
        '  "verificationCode": "<VERIFICATION_CODE>",
        '  "amount": <amount>
        '}

        Dim szData As String = String.Empty
        Me.MakeCustomerData(szData, szPhoneNo, eComoMemberSource)

        If Not (objPurcahse Is Nothing) Then
            Me.MakePurchaseData(szData, objPurcahse)
        End If
        ' Separates the last block from the fields below. With no customer and no purchase, only
        ' "amount" remains and no comma is written.
        If szData.Length > 0 Then
            szData &= "," & CR
        End If
        If szverificationCode.Length > 0 Then
            szData &= Me.AddJSONField("verificationCode", szverificationCode, True) & "," & CR
        End If
        szData &= Me.AddJSONField("amount", CType(DoubleToLong(dAmount), String), False) & CR
        Return "{" & szData & "}"
    End Function

    ''' <summary>
    ''' Posts a payment in the mode the caller supplies. It reads the confirmation, type and updated
    ''' monetary balance, then sums the returned payment amounts negated and rounded. For example,
    ''' payments of -12.50 and -2.50 give an authorised amount of 15.00.
    ''' </summary>
    Public Function SubmitPayment(ByVal szPhoneNo As String, ByVal szVerificationCode As String, ByVal szMode As String, ByVal dAmount As Double, ByVal objPurcahse As cPurchaseBasket, ByVal eComoIdentifier As EposDatabase.cTransItem.eComoIdentifier) As cSubmitPaymentResult
        Dim objRet As New cSubmitPaymentResult
        If (Me.ComoURL.Length > 0) Then
            If (Me.APIKey.Length > 0) Then
                Dim szData As String
                szData = Me.MakePayMentData(szPhoneNo, objPurcahse, dAmount, szVerificationCode, eComoIdentifier)
                Dim objReqRes As EposWebComms.cWebRequest.cWebRequestResult = Me.DoPOSTRequest("api/v4/payment?mode=" & szMode, szData, True)
                If (objReqRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError) Then
                    Dim objReader As New EposDatabase.cSimpleJSONRead(objReqRes.m_szData)
                    objRet.m_szStatus = objReader.GetString("Status")
                    objRet.m_szConfirmation = objReader.GetString("confirmation")
                    objRet.m_sztype = objReader.GetString("type")
                    objRet.m_dNewBalance = (CType(objReader.GetInteger("updatedBalance.monetary"), Double) / 100)
                    Me.ReadPayments(objReader, objRet.m_arrPayments)
                    If Not (objRet.m_arrPayments Is Nothing) Then
                        For Each objP As cPaymentItem In objRet.m_arrPayments
                            Dim dAu As Double = objP.m_dAmount * -1
                            objRet.m_dAuthAmount += dAu
                        Next
                    End If
                    objRet.m_dAuthAmount = System.Math.Round(objRet.m_dAuthAmount, 2)

                Else
                    Dim objErr As cErrorResult = Me.DecodeError(objReqRes.m_szError)
                    objRet.m_bError = True
                    objRet.m_szError = objErr.m_szError
                    objRet.m_lErrorCode = objErr.m_lCode
                End If
            Else
                objRet.m_bError = True
                objRet.m_szError = "No API Key"
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = "No URL Configured"
        End If
        Return objRet
    End Function

    ''' <summary>
    ''' Builds the final purchase body: customers including new members, the purchase with its
    ''' payments, then the "deals" and "redeemAssets" arrays. Those arrays are rebuilt from discount
    ''' lines that are not corrected, were added with PosLinkCGP, and carry a "deals" or "assets"
    ''' tag from ApplyBenifit. Each entry's key is the text after Chr(5).
    ''' </summary>
    Public Function CreatePurchaseJSON(ByVal objTrans As EposDatabase.cTransaction, ByVal objPurchase As cPurchaseBasket) As String
        Dim szData As String = String.Empty
        Dim arrComoCards As ArrayList = objTrans.GetLineItemsNotCorrected(EposDatabase.cTransItem.eLineTypes.DiscountCard)
        Me.MakeCustomerData(szData, arrComoCards, True)
        Me.MakePurchaseData(szData, objPurchase)
        If Not (objTrans Is Nothing) Then
            Dim arrDeals As New ArrayList
            Dim arrAssets As New ArrayList

            Dim arrDiscItems As ArrayList = objTrans.GetLineItemsNotCorrected(EposDatabase.cTransItem.eLineTypes.Discount)
            For Each oTI As EposDatabase.cTransItem In arrDiscItems
                If oTI.AddSource = EposDatabase.cTransItem.eAddSource.PosLinkCGP Then
                    If oTI.GivexReplyData.Length > 0 Then
                        If oTI.GivexReplyData.StartsWith("deals") Then
                            arrDeals.Add(oTI)
                        End If
                        If oTI.GivexReplyData.StartsWith("assets") Then
                            arrAssets.Add(oTI)
                        End If
                    End If

                End If
            Next

            If arrDeals.Count > 0 Then
                szData &= "," & CR
                szData &= """deals"":[ " & CR
                For i As Integer = 0 To arrDeals.Count - 1 Step 1
                    Dim oTI As EposDatabase.cTransItem = CType(arrDeals(i), EposDatabase.cTransItem)
                    ' Tags written by ApplyBenifit always contain Chr(5), so index 1 is the
                    ' service key.
                    Dim arrDis() As String = oTI.GivexReplyData.Split(Chr(5))
                    Dim szDeal As String = arrDis(1)
                    szData &= "{"
                    szData &= Me.AddJSONField("key", szDeal, True) & "," & CR
                    ' appliedAmount is the line's TotalValue times 100 converted straight to text,
                    ' so a TotalValue of -4.5 is sent as -450.
                    szData &= Me.AddJSONField("appliedAmount", CType(oTI.TotalValue * 100, String), False) & CR
                    szData &= "}"
                    If i <> (arrDeals.Count - 1) Then
                        szData &= ","
                    End If
                Next
                szData &= "]" & CR
            End If

            If arrAssets.Count > 0 Then
                szData &= "," & CR
                szData &= """redeemAssets"":[ " & CR
                For i As Integer = 0 To arrAssets.Count - 1 Step 1
                    Dim oTI As EposDatabase.cTransItem = CType(arrAssets(i), EposDatabase.cTransItem)
                    Dim arrDis() As String = oTI.GivexReplyData.Split(Chr(5))
                    Dim szAssets As String = arrDis(1)
                    szData &= "{"
                    szData &= Me.AddJSONField("key", szAssets, True) & "," & CR
                    ' Same key and appliedAmount layout as for deals, read from lines tagged
                    ' "assets".
                    szData &= Me.AddJSONField("appliedAmount", CType(oTI.TotalValue * 100, String), False) & CR
                    szData &= "}"
                    If i <> (arrAssets.Count - 1) Then
                        szData &= ","
                    End If
                Next
                szData &= "]" & CR
            End If
        End If
        Return "{" & szData & "}"
    End Function


    ''' <summary>
    ''' Posts a prepared purchase body to submitPurchase and writes the outcome into the caller's
    ''' object, which must not be Nothing. It checks neither the URL nor the key itself; with no
    ''' URL, DoPOSTRequest returns a "No URL Set" error, which is then decoded.
    ''' </summary>
    Public Sub SubmitPurchase(ByVal szJson As String, ByRef objRet As cSubmitPurchaseResult)
        Dim objReqRes As EposWebComms.cWebRequest.cWebRequestResult = Me.DoPOSTRequest("api/v4/submitPurchase", szJson, True)
        If (objReqRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError) Then
            Dim objReader As New EposDatabase.cSimpleJSONRead(objReqRes.m_szData)
            objRet.m_szStatus = objReader.GetString("Status")
            objRet.m_szConfirmation = objReader.GetString("confirmation")
            Me.ReadMemberNotes(objReader, objRet.m_objMemberNotes)
        Else
            Dim objErr As cErrorResult = Me.DecodeError(objReqRes.m_szError)
            objRet.m_bError = True
            objRet.m_szError = objErr.m_szError
            objRet.m_lErrorCode = objErr.m_lCode
        End If
    End Sub

    ''' <summary>
    ''' Submits a purchase only when the basket has items. With no basket or no items it returns a
    ''' result with no error and sends nothing. With bAsFile set, the JSON is written to a .sub file
    ''' under Como\Submit named by the transaction GUID and position. If that file cannot be opened
    ''' it falls back to posting at once.
    ''' </summary>
    Public Function SubmitPurchase(ByVal objPurchase As cPurchaseBasket, ByVal objTrans As EposDatabase.cTransaction, ByVal bAsFile As Boolean) As cSubmitPurchaseResult
        Dim objRet As New cSubmitPurchaseResult
        If (Me.ComoURL.Length > 0) Then
            If (Me.APIKey.Length > 0) Then

                If Not (objPurchase Is Nothing) AndAlso Not (objPurchase.m_arrItems Is Nothing) Then
                    '{
                    '  "customer": {"phoneNumber": "<PHONE_NO>"},
                    '  "purchase": { ... as above ... },
                    '  "deals": [ ... see below ...],
                    '  "redeemAssets": [ ... see ....],
                    '  "totalDiscountsSum": <aggregated discounts value>
                    '}
                    Dim szData As String = Me.CreatePurchaseJSON(objTrans, objPurchase)
                    Dim bDone As Boolean = False
                    If (bAsFile) Then
                        Dim sz As String = m_szAppPath & "Como\Submit\" & objTrans.TransactionGUID & "-" & objTrans.TransactionPos & ".sub"
                        Dim objWriter As System.IO.StreamWriter = EposDatabase.cUtilities.OpenStreamWriter(sz, False, False)
                        If Not (objWriter Is Nothing) Then
                            EposDatabase.cUtilities.WriteLine(objWriter, szData)
                            bDone = True
                        End If
                        ' The writer is closed whether or not it opened, and bDone stays False
                        ' when it did not, which triggers the immediate post.
                        EposDatabase.cUtilities.CloseStreamWriter(objWriter)
                    End If
                    If Not bDone Then
                        Me.SubmitPurchase(szData, objRet)

                    End If
                End If

            Else
                objRet.m_bError = True
                objRet.m_szError = "No API Key"
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = "No URL Configured"
        End If
        Return objRet
    End Function

    ''' <summary>
    ''' Posts the confirmation to cancelPurchase. Only failures are reported; a successful reply
    ''' body is not read.
    ''' </summary>
    Public Function CancelPurchase(ByVal szConfirmation As String) As cCancelPurchaseResult
        Dim objRet As New cCancelPurchaseResult
        If (Me.ComoURL.Length > 0) Then
            If (Me.APIKey.Length > 0) Then
                Dim szData As String = String.Empty
                szData &= "{" & CR
                szData &= Me.AddJSONField("confirmation", szConfirmation, True) & CR
                szData &= "}" & CR
                Dim objReqRes As EposWebComms.cWebRequest.cWebRequestResult = Me.DoPOSTRequest("api/v4/cancelPurchase", szData, True)
                If (objReqRes.m_eErrorCode <> EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError) Then
                    Dim objErr As cErrorResult = Me.DecodeError(objReqRes.m_szError)
                    objRet.m_bError = True
                    objRet.m_szError = objErr.m_szError
                    objRet.m_lErrorCode = objErr.m_lCode
                End If
            Else
                objRet.m_bError = True
                objRet.m_szError = "No API Key"
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = "No URL Configured"
        End If
        Return objRet
    End Function

    ''' <summary>
    ''' Rebuilds arrPayments from index 0 with one entry per "payments" element: paymentMethod
    ''' becomes the type, and amount is divided by 100. An array passed in stays untouched when the
    ''' reply has no payments.
    ''' </summary>
    Private Sub ReadPayments(ByVal objReader As EposDatabase.cSimpleJSONRead, ByRef arrPayments() As cPaymentItem)
        Dim objP As EposDatabase.cSimpleJSONRead.cFieldRec = objReader.GetValue("payments")
        If Not (objP Is Nothing) AndAlso objP.m_iMaxArray > -1 Then
            For j As Integer = 0 To objP.m_iMaxArray Step 1
                ReDim Preserve arrPayments(j)
                arrPayments(j) = New cPaymentItem
                arrPayments(j).m_szType = objReader.GetString("payments", j, "paymentMethod")
                arrPayments(j).m_dAmount = (CType(objReader.GetInteger("payments", j, "amount"), Double) / 100)
            Next
        End If
    End Sub


    ''' <summary>
    ''' Fills the notes array from the reply's "memberNotes", growing it by index so it ends with
    ''' one entry per note in reply order.
    ''' </summary>
    Private Sub ReadMemberNotes(ByVal objReader As EposDatabase.cSimpleJSONRead, ByRef objMemberNotes() As cMemberNotesRec)
        Dim objMN As EposDatabase.cSimpleJSONRead.cFieldRec = objReader.GetValue("memberNotes")
        If Not (objMN Is Nothing) AndAlso objMN.m_iMaxArray > -1 Then
            For j As Integer = 0 To objMN.m_iMaxArray Step 1
                ReDim Preserve objMemberNotes(j)
                objMemberNotes(j) = New cMemberNotesRec
                objMemberNotes(j).m_szcontent = objReader.GetString("memberNotes", j, "content")
                objMemberNotes(j).m_sztype = objReader.GetString("memberNotes", j, "type")
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes a "customer" object holding one identifier field. Nothing is written for an empty
    ''' identifier or for the None and MemberSale sources. No comma follows; the next block adds it.
    ''' szID must not be Nothing.
    ''' </summary>
    Private Sub MakeCustomerData(ByRef szData As String, ByVal szID As String, ByVal eSource As EposDatabase.cTransItem.eComoIdentifier)
        If (szID.Length > 0) AndAlso (eSource <> EposDatabase.cTransItem.eComoIdentifier.None) AndAlso (eSource <> EposDatabase.cTransItem.eComoIdentifier.MemberSale) Then
            szData &= """customer"""
            szData &= ":"
            szData &= "{"
            Me.AddDataSource(szData, szID, eSource)

            szData &= "}" & CR
        End If
    End Sub

    ''' <summary>
    ''' Appends one identifier field named after the identifier kind. A kind not listed appends
    ''' nothing, which leaves the enclosing object empty.
    ''' </summary>
    Private Sub AddDataSource(ByRef szData As String, ByVal szID As String, ByVal eSource As EposDatabase.cTransItem.eComoIdentifier)
        Select Case eSource
            Case EposDatabase.cTransItem.eComoIdentifier.MobileNumber
                szData &= Me.AddJSONField("phoneNumber", szID, True)
            Case EposDatabase.cTransItem.eComoIdentifier.AppClientId
                szData &= Me.AddJSONField("appClientId", szID, True)
            Case EposDatabase.cTransItem.eComoIdentifier.CustomeIdentifier
                szData &= Me.AddJSONField("customIdentifier", szID, True)
            Case EposDatabase.cTransItem.eComoIdentifier.Email
                szData &= Me.AddJSONField("email", szID, True)
            Case EposDatabase.cTransItem.eComoIdentifier.MemberNumber
                szData &= Me.AddJSONField("memberId ", szID, True)
        End Select
    End Sub

    ''' <summary>
    ''' Posts the customer identifier to getMemberDetails, adding returnAssets to the query when it
    ''' is given, and fills the membership, its assets and both balances. Each asset's image URL is
    ''' queued as a threaded request keyed by the asset key. After the batch finishes, the
    ''' downloaded bytes are attached to the matching asset. Balances stay in whole hundredths, as
    ''' CashBalance expects.
    ''' </summary>
    Public Function GetMemberDetails(ByVal szPhoneNo As String, ByVal szreturnAssets As String, ByVal eComoMemberSource As EposDatabase.cTransItem.eComoIdentifier) As cGetMemberDetailsResult
        Dim objRet As New cGetMemberDetailsResult
        If (Me.ComoURL.Length > 0) Then
            If (Me.APIKey.Length > 0) Then
                ' Clears the shared request queue first, so downloads from an earlier call cannot
                ' be matched to these assets.
                Me.m_objWebRequests.ClearThradRequests()
                Dim szData As String = String.Empty
                Me.MakeCustomerData(szData, szPhoneNo, eComoMemberSource)
                szData = "{" & szData & "}"
                Dim objReqRes As EposWebComms.cWebRequest.cWebRequestResult
                If szreturnAssets.Length > 0 Then
                    objReqRes = Me.DoPOSTRequest("api/v4/getMemberDetails?returnAssets=" & szreturnAssets, szData, True)
                Else
                    objReqRes = Me.DoPOSTRequest("api/v4/getMemberDetails", szData, True)
                End If

                If (objReqRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError) Then
                    Dim objReader As New EposDatabase.cSimpleJSONRead(objReqRes.m_szData)
                    objRet.m_szStatus = objReader.GetString("Status")
                    Me.ReadMemberNotes(objReader, objRet.m_objMemberNotes)
                    objRet.m_objMemmberShip = New cMembershipRec
                    objRet.m_objMemmberShip.m_szFirstName = objReader.GetString("membership.firstName")
                    objRet.m_objMemmberShip.m_szLastName = objReader.GetString("membership.lastname")
                    objRet.m_objMemmberShip.m_szPhoneNumber = objReader.GetString("membership.phonenumber")
                    objRet.m_objMemmberShip.m_dtBirthday = objReader.GetDate("membership.birthday")
                    objRet.m_objMemmberShip.m_bAllowSMS = objReader.GetBool("membership.allowsms")
                    objRet.m_objMemmberShip.m_bAllowEmail = objReader.GetBool("membership.allowemail")
                    objRet.m_objMemmberShip.m_szCommonExtId = objReader.GetString("membership.commonExtId")
                    objRet.m_objMemmberShip.m_dtCreatedOn = CStr(objReader.GetDate("membership.createdOn"))
                    objRet.m_objMemmberShip.m_szstatus = objReader.GetString("membership.status")
                    Dim objAssets As EposDatabase.cSimpleJSONRead.cFieldRec = objReader.GetValue("membership.assets")
                    If Not (objAssets Is Nothing) AndAlso objAssets.m_iMaxArray > -1 Then
                        For j As Integer = 0 To objAssets.m_iMaxArray Step 1
                            ReDim Preserve objRet.m_objMemmberShip.m_arrAssets(j)
                            objRet.m_objMemmberShip.m_arrAssets(j) = New cMemerAssetsRec
                            objRet.m_objMemmberShip.m_arrAssets(j).m_szkey = objReader.GetString("membership.assets", j, "key")
                            objRet.m_objMemmberShip.m_arrAssets(j).m_szName = objReader.GetString("membership.assets", j, "name")
                            objRet.m_objMemmberShip.m_arrAssets(j).m_szDescription = objReader.GetString("membership.assets", j, "description")
                            objRet.m_objMemmberShip.m_arrAssets(j).m_szStatus = objReader.GetString("membership.assets", j, "status")
                            objRet.m_objMemmberShip.m_arrAssets(j).m_szImage = objReader.GetString("membership.assets", j, "image")
                            objRet.m_objMemmberShip.m_arrAssets(j).m_dtValidFrom = objReader.GetDate("membership.assets", j, "validfrom")
                            objRet.m_objMemmberShip.m_arrAssets(j).m_dtValidUntil = objReader.GetDate("membership.assets", j, "validUntil")
                            ' Queued by asset key. The results are looked up with the same key
                            ' after DoThreadWork.
                            Me.m_objWebRequests.AddThreadRequest(objRet.m_objMemmberShip.m_arrAssets(j).m_szImage, Nothing, "application/json", "application/json", objRet.m_objMemmberShip.m_arrAssets(j).m_szkey)
                        Next
                    End If
                    ' Runs every queued download and waits for the batch, using the instance
                    ' timeout.
                    Dim arrThreadRes As Hashtable = Me.m_objWebRequests.DoThreadWork(30, Me.m_iTimeOut, Me.m_szAppPath, Me.m_szPosLinkVersion)
                    Dim szRes As EposWebComms.cWebRequest.cMultiWebRequest
                    If Not (objRet.m_objMemmberShip.m_arrAssets Is Nothing) AndAlso Not (arrThreadRes Is Nothing) Then
                        For Each objA As cComoRequests.cMemerAssetsRec In objRet.m_objMemmberShip.m_arrAssets
                            ' Only assets that still have no image bytes are filled, from the
                            ' thread result stored under their key.
                            If (objA.m_arrPhotoBytes Is Nothing) Then
                                szRes = Me.m_objWebRequests.GetThreadResult(objA.m_szkey)
                                If Not (szRes Is Nothing) AndAlso Not (szRes.m_objResult Is Nothing) Then
                                    objA.m_arrPhotoBytes = szRes.m_objResult.m_arrBytes
                                End If
                            End If
                        Next
                    End If
                    objRet.m_objMemmberShip.m_objPointsBalance = New cBalanceRec
                    objRet.m_objMemmberShip.m_objPointsBalance.m_busedByPayment = objReader.GetBool("membership.pointsbalance.usedByPayment")

                    objRet.m_objMemmberShip.m_objPointsBalance.m_lmonetaryBalance = objReader.GetLong("membership.pointsbalance.balance.monetary")
                    objRet.m_objMemmberShip.m_objPointsBalance.m_lnonMonetaryBalance = objReader.GetLong("membership.pointsbalance.balance.nonMonetary")
                    objRet.m_objMemmberShip.m_objCreditBalance = New cBalanceRec
                    objRet.m_objMemmberShip.m_objCreditBalance.m_busedByPayment = objReader.GetBool("membership.creditBalance.usedByPayment")

                    objRet.m_objMemmberShip.m_objCreditBalance.m_lmonetaryBalance = objReader.GetLong("membership.creditBalance.balance.monetary")
                    objRet.m_objMemmberShip.m_objCreditBalance.m_lnonMonetaryBalance = objReader.GetLong("membership.creditBalance.balance.nonMonetary")
                Else
                    Dim objErr As cErrorResult = Me.DecodeError(objReqRes.m_szError)
                    objRet.m_bError = True
                    objRet.m_szError = objErr.m_szError
                    objRet.m_lErrorCode = objErr.m_lCode
                End If


            Else
                objRet.m_bError = True
                objRet.m_szError = "No API Key"
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = "No URL Configured"
        End If
        Return objRet
    End Function


    ''' <summary>
    ''' Appends the endpoint to ComoURL and builds fresh headers. It logs the URL, the body and the
    ''' response, with status and error, when bLog is set. It returns the web request result
    ''' unchanged. With no URL it returns a "No URL Set" error and sends nothing.
    ''' </summary>
    Private Function DoPOSTRequest(ByVal szEndPoint As String, ByVal szData As String, ByVal bLog As Boolean) As EposWebComms.cWebRequest.cWebRequestResult
        If (Me.ComoURL.Length > 0) Then
            Dim szWholeURL As String = Me.ComoURL & szEndPoint
            Dim objHeaders As EposWebComms.cWebRequest.cHeaderInfo = Nothing
            Me.ConstructHeaders(objHeaders)
            If bLog Then
                EposDatabase.cLog.Log(Me.m_szAppPath, EposDatabase.cLog.eLogType.PosLink, "POST ->> " & szWholeURL)
                EposDatabase.cLog.Log(Me.m_szAppPath, EposDatabase.cLog.eLogType.PosLink, "Data ->> " & szData)
            End If
            Dim objRet As EposWebComms.cWebRequest.cWebRequestResult = Me.m_objWebRequests.DoPostRequest(szWholeURL, objHeaders, szData, "application/json", "application/json")
            Select Case objRet.m_eErrorCode
                Case EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError
                Case EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError
                Case EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError
                Case EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError
                Case EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError
                Case EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError
                Case EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError
            End Select
            If bLog Then
                EposDatabase.cLog.Log(Me.m_szAppPath, EposDatabase.cLog.eLogType.PosLink, "Response ->> " & objRet.m_szData & " Stat: " & CType(objRet.m_iStatusCode, Integer) & " Err: " & objRet.m_szError)
            End If

            Return objRet
        Else
            Dim objRet As New EposWebComms.cWebRequest.cWebRequestResult
            objRet.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError
            objRet.m_szError = "No URL Set"
            Return objRet
        End If
    End Function

    ''' <summary>
    ''' Same flow as DoPOSTRequest but sent as PUT, including the same logging and the same "No URL
    ''' Set" result.
    ''' </summary>
    Private Function DoPUTRequest(ByVal szEndPoint As String, ByVal szData As String, ByVal bLog As Boolean) As EposWebComms.cWebRequest.cWebRequestResult
        If (Me.ComoURL.Length > 0) Then
            Dim szWholeURL As String = Me.ComoURL & szEndPoint
            Dim objHeaders As EposWebComms.cWebRequest.cHeaderInfo = Nothing
            Me.ConstructHeaders(objHeaders)
            If bLog Then
                EposDatabase.cLog.Log(Me.m_szAppPath, EposDatabase.cLog.eLogType.PosLink, "PUT ->> " & szWholeURL)
                EposDatabase.cLog.Log(Me.m_szAppPath, EposDatabase.cLog.eLogType.PosLink, "Data ->> " & szData)
            End If
            Dim objRet As EposWebComms.cWebRequest.cWebRequestResult = Me.m_objWebRequests.DoPUTRequest(szWholeURL, objHeaders, szData, "application/json", "application/json")
            Select Case objRet.m_eErrorCode
                Case EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError
                Case EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError
                Case EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError
                Case EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError
                Case EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError
                Case EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError
                Case EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError
            End Select
            If bLog Then
                EposDatabase.cLog.Log(Me.m_szAppPath, EposDatabase.cLog.eLogType.PosLink, "Response ->> " & objRet.m_szData & " Stat: " & CType(objRet.m_iStatusCode, Integer) & " Err: " & objRet.m_szError)
            End If
            Return objRet
        Else
            Dim objRet As New EposWebComms.cWebRequest.cWebRequestResult
            objRet.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError
            objRet.m_szError = "No URL Set"
            Return objRet
        End If
    End Function

    ''' <summary>
    ''' Formats one JSON member. In string mode a Nothing value becomes empty and double quotes are
    ''' removed, not escaped, so "5"" pizza" becomes "5 pizza". Otherwise the value is inserted raw
    ''' and must already be valid JSON number text. An empty field name returns only the value.
    ''' </summary>
    Private Function AddJSONField(ByVal szField As String, ByVal szVal As String, ByVal bString As Boolean) As String
        Dim szResp As String = String.Empty
        If (bString) Then
            If (szVal Is Nothing) Then
                szVal = String.Empty
            End If
            szVal = szVal.Replace("""", "")
            If (szField.Length > 0) Then
                szResp &= """" & szField & """"
                szResp &= ": "
            End If
            szResp &= """" & szVal & """"
        Else
            If (szField.Length > 0) Then
                szResp &= """" & szField & """"
                szResp &= ": "
            End If
            szResp &= szVal
        End If
        Return szResp
    End Function


    ''' <summary>
    ''' GETs the endpoint with the standard headers and always logs the URL and response under the
    ''' given log type. With no URL it returns "No URL Set".
    ''' </summary>
    Private Function DoGetRequest(ByVal szEndPoint As String, ByVal eLogType As EposDatabase.cLog.eLogType) As EposWebComms.cWebRequest.cWebRequestResult
        If (Me.ComoURL.Length > 0) Then
            Dim szWholeURL As String = Me.ComoURL & szEndPoint
            Dim objHeaders As EposWebComms.cWebRequest.cHeaderInfo = Nothing
            Me.ConstructHeaders(objHeaders)
            EposDatabase.cLog.Log(Me.m_szAppPath, eLogType, "GET ->> " & szWholeURL)
            Dim objRet As EposWebComms.cWebRequest.cWebRequestResult = Me.m_objWebRequests.DoGETRequest(szWholeURL, objHeaders, "application/json", "application/json")
            If (objRet.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError) Then
                EposDatabase.cLog.Log(Me.m_szAppPath, eLogType, "Response ->> " & objRet.m_szData & " Stat: " & CType(objRet.m_iStatusCode, Integer) & " Err: " & objRet.m_szError)
            Else
                EposDatabase.cLog.Log(Me.m_szAppPath, eLogType, "Response ->> " & objRet.m_szData & " Stat: " & CType(objRet.m_iStatusCode, Integer) & " Err: " & objRet.m_szError)
            End If

            Return objRet
        Else
            Dim objRet As New EposWebComms.cWebRequest.cWebRequestResult
            objRet.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError
            objRet.m_szError = "No URL Set"
            Return objRet
        End If
    End Function

    ''' <summary>
    ''' Returns the text after the first "message":" marker, with every "} pair removed, so
    ''' {"message":"Card blocked"} gives Card blocked. Without the marker, or for empty or Nothing
    ''' input, the input is returned as it is.
    ''' </summary>
    Private Function GetJsonError(ByVal szData As String) As String
        Dim szRet As String = szData
        If Not (szData Is Nothing) AndAlso (szData.Length > 0) Then
            Dim szCode As String = """message"":"""
            Dim iPos As Integer = szData.IndexOf(szCode)
            If (iPos > -1) Then
                ' Mid$ counts from 1 while IndexOf counts from 0, hence the +1, which lands on the
                ' first character after the marker.
                szRet = Mid$(szData, iPos + 1 + szCode.Length)
                szRet = szRet.Replace("""}", "")
            End If

        End If
        Return szRet
        '{"message":"Cannot complete the payment due to insufficient balance."}
        '{"message":"No case found with given stage and query id."}
    End Function

    ''' <summary>
    ''' Quotes both the name and the value. Unlike AddJSONField, it leaves any quotes inside the
    ''' value as they are.
    ''' </summary>
    Private Function AddJsonSting(ByVal szField As String, ByVal szVal As String) As String
        Dim szRet As String = String.Empty
        szRet &= """" & szField & """: "
        szRet &= """" & szVal & """"
        Return szRet
    End Function

    ''' <summary>
    ''' Neither part is quoted, so the caller must supply a field name that already includes its
    ''' quotes.
    ''' </summary>
    Private Function AddJsonVal(ByVal szField As String, ByVal szVal As String) As String
        Dim szRet As String = String.Empty
        szRet &= szField & ": "
        szRet &= szVal
        Return szRet
    End Function

    ''' <summary>
    ''' Stores the configuration, trimming the URL, API key and location. It creates the web request
    ''' object, which is always Nothing at this point, and copies location, terminal, company code
    ''' and timeout onto it, so every request uses these values.
    ''' </summary>
    Public Sub New(ByVal iEcrNo As Integer,
                   ByVal szTerminalDescription As String,
                   ByVal szLocationCode As String,
                   ByVal szAppPath As String,
                   ByVal szURL As String,
                   ByVal szAPIKey As String,
                   ByVal iTimeout As Integer,
                   ByVal szCompanyCode As String,
                   ByVal szPosVersion As String)
        m_iEcrNo = iEcrNo
        m_szPosLinkVersion = szPosVersion
        m_szTerminalDescription = szTerminalDescription
        m_szAppPath = szAppPath
        m_szBaseURL = Trim(szURL)
        m_szAPIKey = Trim(szAPIKey)
        m_iTimeOut = iTimeout
        m_szLocation = Trim$(szLocationCode)
        m_szCompanyCode = szCompanyCode
        If (Me.m_objWebRequests Is Nothing) Then
            Me.m_objWebRequests = New EposWebComms.cWebRequest(szAppPath, szPosVersion)
        End If
        Me.m_objWebRequests.Location = m_szLocation
        Me.m_objWebRequests.Terminal = m_iEcrNo
        Me.m_objWebRequests.CompanyCode = m_szCompanyCode
        Me.m_objWebRequests.TimeOutSeconds = m_iTimeOut
        Me.m_objWebRequests.CompanyCode = Me.m_szCompanyCode
    End Sub



#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only records that disposal happened; no resources are released here, and the web request
        ' object is left alone.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub


    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs the disposal logic and stops the finalizer from running for this object.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
