' Groups transaction lines that share one posting code, reason code, sale time, shift and seating
' area so they can be charged to a room as one summary. AddItem wraps each line in a cPostingItem
' that holds its value, taxes, discount, service charge and adjusted value, plus a parallel set of
' ratio shares. The ratio setters fill those shares by rounding down to two places, with the last
' call taking the remainder, and then switch the item so every total reads the shares. The summary
' totals add items up by line type. SetAsPosted or SetAsPostedPLU stamp the room and amount onto
' each source line, record it, log it and add to the caller's total.
Option Strict On
Option Explicit On

Public Class cRoomSummaryItems

    ''' <summary>
    ''' Record of one line as it was posted to a room, built by SetAsPosted and SetAsPostedPLU and
    ''' kept in ItemsPosted; m_szPostingCode starts empty so it is not Nothing before those methods
    ''' set it.
    ''' </summary>
    Class cPostedItem
        Public m_eItemType As EposDatabase.cTransItem.eLineTypes
        Public m_lItemOffset As Long
        Public m_dValue As Double
        Public m_szRoomNo As String
        Public m_lReasonCode As Long
        Public m_szDesc As String
        Public m_iQty As Integer
        Public m_szPostingCode As String = ""
    End Class

    ''' <summary>
    ''' Wraps one transaction line with the amounts that make up its room charge. Each amount has a
    ''' base field set by the constructor and a ratio field set by SetRatioValue, SetRatioPLUBits or
    ''' SetAdjRatio. Once any of those runs, m_bAdjusted is True and the Total properties,
    ''' AdjustedVal and ValueWithDiscount read the ratio fields instead of the base ones.
    ''' </summary>
    Class cPostingItem

        ''' <summary>
        ''' The source line; when Nothing, the line type becomes eNone and both SetAsPosted methods
        ''' skip this item.
        ''' </summary>
        Public m_objItem As EposDatabase.cTransItem

        Private m_dItemVal As Decimal
        Private m_dAdjustedVal As Decimal
        Private m_dDiscountVal As Decimal
        Private m_dServiceChargeVal As Decimal
        Private m_dNonAddOnTax As Decimal
        Private m_dAddOnTax As Decimal
        ''' <summary>
        ''' Chooses ratio fields over base fields in every total; set by the ratio setters and
        ''' public, so a caller can clear it to return to the base values.
        ''' </summary>
        Public m_bAdjusted As Boolean
        Private m_iShiftNo As Integer
        Private m_szChargeCode As String
        ''' <summary>
        ''' Copied from the owning summary; when True, ItemVal folds the discount into the base
        ''' value.
        ''' </summary>
        Private m_bPostItemValuesAfterDiscount As Boolean

        ''' <summary>
        ''' Shares of the base amounts, rounded down to two places, or the caller's remainder for
        ''' the last share; read only while m_bAdjusted is True.
        ''' </summary>
        Private m_dRatioDiscount As Decimal
        Private m_dRatioService As Decimal
        Private m_dRatioValue As Decimal
        Private m_dRatioNonAddOnTax As Decimal
        Private m_dRatioAddOnTax As Decimal
        Private m_dRatioAdjustedVal As Decimal
        ''' <summary>
        ''' The constructor stores the absolute value, so a negative (voided) quantity is held as
        ''' positive.
        ''' </summary>
        Public m_iQty As Integer
        Private m_bIsMediaType As Boolean


        Public m_eLineType As EposDatabase.cTransItem.eLineTypes
        Public m_bIsServiceCharge As Boolean
        Public m_lLineKey As Long
        Public m_lModifierNo As Long
        Public m_lPriceLevel As Long
        Public m_lOffset As Long
        Private m_szDescription As String
        ''' <summary>
        ''' Tax rate reported by CalcTaxForValue for PLU lines; stays zero for every other line
        ''' type.
        ''' </summary>
        Public m_dTaxRateUsed As Decimal

        Public m_iSalesGroupNo As Integer

        Public ReadOnly Property ItemVal() As Decimal
            Get
                ' With the flag on, a base of 10.00 and a discount of -1.50 give 8.50; with it
                ' off, 10.00 is returned unchanged.
                If m_bPostItemValuesAfterDiscount = True Then
                    Return m_dItemVal + m_dDiscountVal
                Else
                    Return m_dItemVal
                End If
            End Get
        End Property

        Public Property ShiftNo() As Integer
            Get
                Return m_iShiftNo
            End Get
            Set(ByVal iVal As Integer)
                m_iShiftNo = iVal
            End Set
        End Property

        Public ReadOnly Property Description() As String
            Get
                If m_szDescription Is Nothing Then
                    Return String.Empty
                End If
                Return m_szDescription
            End Get
        End Property

        Public ReadOnly Property ChargeCode() As String
            Get
                If m_szChargeCode Is Nothing Then
                    Return String.Empty
                End If
                Return m_szChargeCode
            End Get
        End Property

        Public ReadOnly Property SalesGroupNo() As Integer
            Get
                Return m_iSalesGroupNo
            End Get
        End Property

        Public ReadOnly Property Offset() As Long
            Get
                Return m_lOffset
            End Get
        End Property

        Public ReadOnly Property Quantity() As Integer
            Get
                Return m_iQty
            End Get
        End Property

        Public ReadOnly Property IsMediaType() As Boolean
            Get
                Return m_bIsMediaType
            End Get
        End Property

        ''' <summary>
        ''' Each call moves 0.01 of the remainder onto the discount field that TotalDiscount
        ''' currently reads, and takes the same amount off the caller's dRemainDisc. For example, a
        ''' remainder of 0.03 with bLast and bAdd both False lowers the discount by 0.01 and leaves
        ''' 0.02.
        ''' </summary>
        Public Sub FixDisc(ByRef dRemainDisc As Decimal, ByVal bLast As Boolean, ByVal bAdd As Boolean)
            'This is used in the vat calculation.
            'it fixes a pali with ratio's near zero to avoid -0.01 tax when it just has a pence of discount spread
            'We have ratio's and have a pence of disc pali so lets fix the values so the -0.01 money is not counted
            'take the fraction value of disc from main value as the real value
            If dRemainDisc = 0 Then Return
            Dim dMins As Decimal = CDec(0.01)
            ' Without bAdd, the last call moves the whole remainder, leaving dRemainDisc at zero.
            If bLast = True Then
                dMins = dRemainDisc
            End If
            ' bAdd reverses the step, so the discount rises and a negative remainder moves toward
            ' zero: -0.02 becomes -0.01.
            If bAdd = True Then
                dMins = dMins * -1
            End If

            If m_bAdjusted = True Then
                m_dRatioDiscount -= dMins
            Else
                m_dDiscountVal -= dMins
            End If
            dRemainDisc -= dMins
        End Sub

        ''' <summary>
        ''' Same penny step as FixDisc, applied to the service charge share or base so TotalService
        ''' sees it. Example: a remainder of -0.02 with bAdd gives a step of -0.01, so the service
        ''' rises by 0.01 and the remainder becomes -0.01.
        ''' </summary>
        Public Sub FixServ(ByRef dRemainDisc As Decimal, ByVal bLast As Boolean, ByVal bAdd As Boolean)
            'This is used in the vat calculation.
            'it fixes a pali with ratio's near zero to avoid -0.01 tax when it just has a pence of discount spread
            'We have ratio's and have a pence of disc pali so lets fix the values so the -0.01 money is not counted
            'take the fraction value of disc from main value as the real value
            If dRemainDisc = 0 Then Return
            Dim dMins As Decimal = CDec(0.01)
            If bLast = True Then
                dMins = dRemainDisc
            End If
            If bAdd = True Then
                dMins = dMins * -1
            End If

            If m_bAdjusted = True Then
                m_dRatioService -= dMins
            Else
                m_dServiceChargeVal -= dMins
            End If
            dRemainDisc -= dMins
        End Sub
        ''' <summary>
        ''' The line's value before discount, service and add-on tax: the ratio share once adjusted,
        ''' otherwise ItemVal.
        ''' </summary>
        Public ReadOnly Property TotalValue() As Decimal
            Get
                If m_bAdjusted = True Then
                    Return m_dRatioValue
                Else
                    Return ItemVal
                End If
            End Get
        End Property

        ''' <summary>
        ''' Per-unit value: a total of 10.00 with quantity 4 gives 2.50, and a quantity of 0 or 1
        ''' returns the total unchanged, so there is no division by zero.
        ''' </summary>
        Public ReadOnly Property TotalValueOf1() As Decimal
            Get
                Dim vRet As Decimal = 0
                Dim dTot As Decimal = TotalValue
                If m_iQty > 1 Then
                    vRet = dTot / m_iQty
                Else
                    vRet = dTot
                End If
                Return vRet
            End Get
        End Property

        ''' <summary>
        ''' Full charge for the line: value plus discount, service charge and add-on tax, with
        ''' non-add-on tax not added. For example, 8.00 + (-1.00) + 0.80 + 0.00 = 7.80.
        ''' SetAsPostedPLU and TotalValueOfItems use this figure.
        ''' </summary>
        Public ReadOnly Property TotalValueOfItem() As Decimal
            Get
                Dim dTot As Decimal
                dTot = TotalValue
                dTot += TotalDiscount
                dTot += TotalService
                dTot += TotalAddOnTax
                Return dTot

            End Get
        End Property

        ''' <summary>
        ''' FixDisc changes whichever of the two fields is returned here.
        ''' </summary>
        Public ReadOnly Property TotalDiscount() As Decimal
            Get
                If m_bAdjusted = True Then
                    Return m_dRatioDiscount
                Else
                    Return m_dDiscountVal
                End If
            End Get
        End Property

        Public ReadOnly Property TotalService() As Decimal
            Get
                If m_bAdjusted = True Then
                    Return m_dRatioService
                Else
                    Return m_dServiceChargeVal
                End If
            End Get
        End Property

        Public ReadOnly Property TotalNonAddOnTax() As Decimal
            Get
                If m_bAdjusted = True Then
                    Return m_dRatioNonAddOnTax
                Else
                    Return m_dNonAddOnTax
                End If
            End Get
        End Property

        Public ReadOnly Property TotalAddOnTax() As Decimal
            Get
                If m_bAdjusted = True Then
                    Return m_dRatioAddOnTax
                Else
                    Return m_dAddOnTax
                End If
            End Get
        End Property

        Public ReadOnly Property AdjustedVal() As Decimal
            Get
                If m_bAdjusted = True Then
                    Return m_dRatioAdjustedVal
                Else
                    Return m_dAdjustedVal
                End If
            End Get
        End Property

        ''' <summary>
        ''' Adjusted value with the service charge taken back out, always pairing ratio with ratio
        ''' or base with base.
        ''' </summary>
        Public ReadOnly Property ValueWithDiscount() As Decimal
            Get
                If m_bAdjusted = True Then
                    Return m_dRatioAdjustedVal - m_dRatioService
                Else
                    Return m_dAdjustedVal - m_dServiceChargeVal
                End If
            End Get
        End Property

        ''' <summary>
        ''' Carries back what one setter just assigned; only the fields that setter handles are
        ''' filled, and the rest stay zero.
        ''' </summary>
        Public Class cSetRatioResult
            Public m_dRatioValue As Decimal
            Public m_dRatioNonAddOnTax As Decimal
            Public m_dRatioAddOnTax As Decimal
            Public m_dRatioAdjustedVal As Decimal
            Public m_dRatioDiscount As Decimal
            Public m_dRatioService As Decimal
        End Class

        ''' <summary>
        ''' Adds dVal to the item's value, which is the ratio share when adjusted and otherwise the
        ''' base, and reports the amount added. On the last call the caller's remainder is added
        ''' instead, so the pieces handed out sum to the caller's total.
        ''' </summary>
        Public Function AddValue(ByVal dVal As Double, ByVal dRemainValue As Decimal, ByVal bLast As Boolean) As cSetRatioResult

            Dim objRetSet As New cSetRatioResult

            If m_bAdjusted = True Then
                If bLast = False Then
                    ' Decimal plus Double is evaluated as Double, hence the conversion back to
                    ' Decimal.
                    m_dRatioValue = CType(m_dRatioValue + dVal, Decimal)
                    objRetSet.m_dRatioValue = CDec(dVal)
                Else
                    m_dRatioValue += dRemainValue
                    objRetSet.m_dRatioValue = dRemainValue
                End If
            Else
                If bLast = False Then
                    m_dItemVal = CType(m_dItemVal + dVal, Decimal)
                    objRetSet.m_dRatioValue = CDec(dVal)
                Else
                    m_dItemVal += dRemainValue
                    objRetSet.m_dRatioValue = dRemainValue
                End If
            End If
            Return objRetSet
        End Function

        ''' <summary>
        ''' Sets this item's share of its value as ItemVal times the ratio through RoundDown to two
        ''' places; for example, 10.00 × 0.3333 = 3.3330 becomes 3.33. The last item takes the
        ''' caller's remainder so the shares add up exactly. The share is computed from ItemVal, not
        ''' from a previous share, so repeated calls do not compound.
        ''' </summary>
        Public Function SetRatioValue(ByVal dRato As Double, ByVal dRemainValue As Decimal, ByVal bLast As Boolean) As cSetRatioResult
            Dim objRetSet As New cSetRatioResult

            If bLast = False Then
                ' A zero remainder gives a zero share, so rounding cannot hand out value already
                ' fully allocated.
                If dRemainValue = 0 Then
                    m_dRatioValue = 0
                Else
                    m_dRatioValue = CDec(EposDatabase.cUtilities.RoundDown(CDbl(ItemVal) * dRato, 2))
                End If
            Else
                m_dRatioValue = dRemainValue
            End If

            ' Switches every total to the ratio fields, including discount, tax and service
            ' shares, which stay zero until SetRatioPLUBits fills them.
            m_bAdjusted = True
            objRetSet.m_dRatioValue = m_dRatioValue
            Return objRetSet
        End Function

        ''' <summary>
        ''' Splits non-add-on tax, add-on tax, discount and service charge by one ratio, each
        ''' rounded down to two places and each zeroed when its own remainder is zero; the last item
        ''' takes all four remainders. It works from the base fields, so any earlier FixDisc or
        ''' FixServ change to the ratio fields is replaced.
        ''' </summary>
        Public Function SetRatioPLUBits(ByVal dRato As Double, ByVal dRemainTax As Decimal, ByVal dRemainAddOnTax As Decimal, ByVal dRemainDiscount As Decimal, ByVal dRemainService As Decimal, ByVal bLast As Boolean) As cSetRatioResult
            Dim objRetSet As New cSetRatioResult

            If bLast = False Then
                'no need for AH as we checked for zero pali at pli level
                'always round down
                'this is called also for discount amount
                If dRemainTax = 0 Then
                    m_dRatioNonAddOnTax = 0
                Else
                    m_dRatioNonAddOnTax = CDec(EposDatabase.cUtilities.RoundDown(m_dNonAddOnTax * dRato, 2))
                End If
                If dRemainAddOnTax = 0 Then
                    m_dRatioAddOnTax = 0
                Else
                    m_dRatioAddOnTax = CDec(EposDatabase.cUtilities.RoundDown(m_dAddOnTax * dRato, 2))
                End If
                If dRemainDiscount = 0 Then
                    m_dRatioDiscount = 0
                Else
                    m_dRatioDiscount = CDec(EposDatabase.cUtilities.RoundDown(m_dDiscountVal * dRato, 2))
                End If
                If dRemainService = 0 Then
                    m_dRatioService = 0
                Else
                    m_dRatioService = CDec(EposDatabase.cUtilities.RoundDown(m_dServiceChargeVal * dRato, 2))
                End If
            Else
                m_dRatioNonAddOnTax = dRemainTax
                m_dRatioAddOnTax = dRemainAddOnTax
                m_dRatioDiscount = dRemainDiscount
                m_dRatioService = dRemainService
            End If
            m_bAdjusted = True

            objRetSet.m_dRatioNonAddOnTax = m_dRatioNonAddOnTax
            objRetSet.m_dRatioAddOnTax = m_dRatioAddOnTax
            objRetSet.m_dRatioDiscount = m_dRatioDiscount
            objRetSet.m_dRatioService = m_dRatioService
            Return objRetSet
        End Function
        ''' <summary>
        ''' Same split for the adjusted value alone: the base adjusted value times the ratio,
        ''' rounded down, or the remainder on the last call; the result carries only
        ''' m_dRatioAdjustedVal.
        ''' </summary>
        Public Function SetAdjRatio(ByVal dRato As Double, ByVal dRemainAdjValue As Decimal, ByVal bLast As Boolean) As cSetRatioResult
            Dim objRetSet As New cSetRatioResult
            If bLast = False Then
                m_dRatioAdjustedVal = CDec(EposDatabase.cUtilities.RoundDown(m_dAdjustedVal * dRato, 2))
            Else
                m_dRatioAdjustedVal = dRemainAdjValue
            End If
            m_bAdjusted = True
            objRetSet.m_dRatioAdjustedVal = m_dRatioAdjustedVal
            Return objRetSet
        End Function

        ''' <summary>
        ''' Stores the base amounts as given and copies the identifying fields from the transaction
        ''' line when one is supplied. For PLU lines it asks the line to calculate tax on dValue
        ''' using the global tax options and keeps only the rate used; the tax totals themselves
        ''' come in as arguments.
        ''' </summary>
        Public Sub New(ByVal objItem As EposDatabase.cTransItem, ByVal iQty As Integer, ByVal dValue As Decimal, ByVal dNonAddOnTaxTotal As Decimal, ByVal dAdjustedVal As Decimal, ByVal dAddOnTaxTotal As Decimal, ByVal dDiscountVal As Decimal, ByVal dServiceChargeVal As Decimal, ByVal iShiftNo As Integer, ByVal szChargeCode As String, ByVal bPostItemValuesAfterDiscount As Boolean, ByVal bIsMediaType As Boolean)
            m_objItem = objItem
            m_dItemVal = dValue
            m_dNonAddOnTax = dNonAddOnTaxTotal
            m_iQty = iQty
            m_bIsMediaType = bIsMediaType

            m_dAdjustedVal = dAdjustedVal
            m_dAddOnTax = dAddOnTaxTotal
            m_dDiscountVal = dDiscountVal
            m_dServiceChargeVal = dServiceChargeVal
            m_iShiftNo = iShiftNo
            m_szChargeCode = szChargeCode
            m_bPostItemValuesAfterDiscount = bPostItemValuesAfterDiscount

            If objItem Is Nothing = False Then
                m_eLineType = objItem.LineType
                m_bIsServiceCharge = objItem.IsServiceCharge
                m_lLineKey = objItem.LineKey
                m_lModifierNo = objItem.ModifierNo
                m_lPriceLevel = objItem.PriceLevel
                m_lOffset = objItem.Offset
                m_szDescription = objItem.Description
                m_iSalesGroupNo = CInt(objItem.SalesGroup)

                If m_eLineType = EposDatabase.cTransItem.eLineTypes.PLU Then
                    Dim tret As EposDatabase.cTransItem.cCalcTaxValueResult
                    tret = objItem.CalcTaxForValue(CDbl(dValue), EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.OPT_VatApplyToDiscount),
                                                mainModule.gblOptions.cThisECR.DefaultSeatArea,
                                                EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.OPT_ApplyTaxByAppName),
                                                EposDatabase.cGlobalOptions.GetOption.m_iDefaultTaxRate,
                                                EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.OPT_LineVatPriceLevel),
                                                0,
                                                EposDatabase.cGlobalOptions.GetOption.m_eTaxCalcSystem)
                    m_dTaxRateUsed = CDec(tret.m_dTaxRateUsed)
                End If
            Else
                m_eLineType = EposDatabase.cTransItem.eLineTypes.eNone
            End If
            ' Flipping the sign keeps TotalValueOf1 dividing by a positive count.
            If m_iQty < 0 Then
                m_iQty = m_iQty * -1
            End If

        End Sub

    End Class

    Private m_szPostingCode As String = String.Empty
    Private m_szDescription As String = String.Empty
    Private m_szPostingDesc As String = String.Empty
    Private m_lReasonCode As Long = 0
    ''' <summary>
    ''' Holds cPostingItem entries; every loop below casts to that type, so anything else added
    ''' through the Items property fails at run time with an invalid cast.
    ''' </summary>
    Private m_arrItems As New ArrayList
    Private m_iQty As Integer = 0
    Private m_bPostItemValuesAfterDiscount As Boolean
    Private m_eLineType As EposDatabase.cTransItem.eLineTypes

    ''' <summary>
    ''' cPostedItem records appended by SetAsPosted and SetAsPostedPLU; nothing here clears them, so
    ''' posting twice records each line twice.
    ''' </summary>
    Private m_arrItemsPosted As New ArrayList
    Private m_dtSoldTime As Date
    Private m_iShiftNo As Integer
    Private m_lSeatingArea As Long
    Private m_szKey As String = ""

    Public ReadOnly Property SoldDateTime() As Date
        Get
            Return m_dtSoldTime
        End Get
    End Property
    Public ReadOnly Property ItemsPosted() As ArrayList
        Get
            Return m_arrItemsPosted
        End Get
    End Property
    Public ReadOnly Property Items() As ArrayList
        Get
            Return m_arrItems
        End Get
    End Property

    ''' <summary>
    ''' Wraps the line using this summary's PostItemValuesAfterDiscount, so every item in one
    ''' summary treats discount the same way. In detail mode the summary quantity is the sum of
    ''' absolute item quantities, so 2 and -1 give 3. In any other mode it is set to 1 on each call,
    ''' however many items are added.
    ''' </summary>
    Public Sub AddItem(ByVal objItem As EposDatabase.cTransItem, ByVal eSummaryType As EposDatabase.cRoomSiteIdsDetail.eRoomsItemSummary, ByVal iQty As Integer, ByVal dValue As Decimal, ByVal dNonAddOnTaxTotal As Decimal, ByVal dAdjustedVal As Decimal, ByVal dAddOnTaxTotal As Decimal, ByVal dDiscountVal As Decimal, ByVal dServiceChargeVal As Decimal, ByVal iShiftNo As Integer, ByVal szChargeCode As String, ByVal bIsMediaItem As Boolean)
        m_arrItems.Add(New cPostingItem(objItem, iQty, dValue, dNonAddOnTaxTotal, dAdjustedVal, dAddOnTaxTotal, dDiscountVal, dServiceChargeVal, iShiftNo, szChargeCode, PostItemValuesAfterDiscount, bIsMediaItem))
        If eSummaryType = EposDatabase.cRoomSiteIdsDetail.eRoomsItemSummary.eROSDetail Then
            'Update Summary Quantity with individual items Quantity
            If iQty < 0 Then iQty = iQty * -1          'Remove VOID Adjustment
            m_iQty += iQty
        Else    'This is a summary of the transaction and not each item therefore the qty should only be 1 (One Transaction = 1 Item)
            m_iQty = 1
        End If

    End Sub
    Public ReadOnly Property ShiftNo() As Integer
        Get
            Return m_iShiftNo
        End Get
    End Property

    Public ReadOnly Property SeatingArea() As Long
        Get
            Return m_lSeatingArea
        End Get
    End Property
    Public ReadOnly Property Key() As String
        Get
            Return m_szKey
        End Get
    End Property
    Public ReadOnly Property PostItemValuesAfterDiscount() As Boolean
        Get
            Return m_bPostItemValuesAfterDiscount
        End Get
    End Property
    ''' <summary>
    ''' Fixes the grouping attributes once; only the posting code can change later, through
    ''' SetPostingCode.
    ''' </summary>
    Public Sub New(ByVal szDescription As String,
                   ByVal szPostingCode As String,
                   ByVal szPostingDesc As String,
                   ByVal eLineType As EposDatabase.cTransItem.eLineTypes,
                   ByVal lReasonCode As Long,
                   ByVal dtSoldTime As Date,
                   ByVal iShiftNo As Integer,
                   ByVal lSeatingArea As Long,
                   ByVal szPostClassKey As String,
                   ByVal bPostItemValuesAfterDiscount As Boolean)


        m_szDescription = szDescription
        m_szPostingDesc = szPostingDesc
        m_szPostingCode = szPostingCode
        m_lReasonCode = lReasonCode
        m_eLineType = eLineType
        m_dtSoldTime = dtSoldTime
        m_iShiftNo = iShiftNo
        m_lSeatingArea = lSeatingArea
        m_szKey = szPostClassKey
        m_bPostItemValuesAfterDiscount = bPostItemValuesAfterDiscount
    End Sub

    ''' <summary>
    ''' Posts each item that has a transaction line. When bUseAdjustedValue is True it uses the
    ''' adjusted value and leaves out discount lines; otherwise it uses TotalValue for every line.
    ''' Each posted line gets the room number and a cPostedItem record with this summary's reason
    ''' and posting code, and a log entry is written.
    ''' </summary>
    Public Sub SetAsPosted(ByVal szRoomNo As String, ByVal bUseAdjustedValue As Boolean, ByRef objRetValue As cPostToRoomResult)

        Dim dVal As Double
        Dim dTotalPosted As Decimal = 0
        For Each objItem As cPostingItem In m_arrItems
            If objItem.m_objItem Is Nothing = False Then
                Dim bPostMe As Boolean = True
                If bUseAdjustedValue = True Then
                    If objItem.m_eLineType <> EposDatabase.cTransItem.eLineTypes.DiscountItem Then
                        bPostMe = True
                    Else
                        bPostMe = False
                    End If
                Else
                    bPostMe = True
                End If
                If bPostMe = True Then
                    If bUseAdjustedValue = True Then
                        dVal = CDbl(objItem.AdjustedVal)
                    Else
                        dVal = CDbl(objItem.TotalValue)
                    End If

                    objItem.m_objItem.PostedToRoom = szRoomNo
                    ' Added rather than assigned, so a line posted from more than one summary, or
                    ' posted twice, accumulates its amount.
                    objItem.m_objItem.RoomPostedValue += dVal

                    Dim objPosted As New cPostedItem
                    objPosted.m_dValue = dVal
                    objPosted.m_szRoomNo = szRoomNo
                    objPosted.m_eItemType = objItem.m_objItem.LineType
                    objPosted.m_lItemOffset = objItem.m_objItem.Offset
                    objPosted.m_lReasonCode = ReasonCode
                    objPosted.m_szDesc = objItem.m_objItem.Description
                    objPosted.m_iQty = objItem.m_objItem.Quantity
                    objPosted.m_szPostingCode = PostingCode
                    m_arrItemsPosted.Add(objPosted)
                    ' Accumulated as Double then converted, matching how dVal was taken from the
                    ' Decimal totals.
                    dTotalPosted = CDec(dTotalPosted + dVal)

                    EposDatabase.cLog.Log(mainModule.gblOptions.szAppPath,
                                     EposDatabase.cLog.eLogType.ePostingCmds,
                                     "Posted Item To Room: " & objPosted.m_szRoomNo & " OK " & CStr(objPosted.m_iQty) & " x " & objPosted.m_szPostingCode & " - " & objPosted.m_szDesc & " " & CStr(objPosted.m_dValue))
                End If
            End If
        Next
        ' Added to, not assigned, so several summaries can accumulate into one result object.
        objRetValue.m_dTotalPosted += dTotalPosted
    End Sub
    ''' <summary>
    ''' Posts only PLU and Media lines, each at TotalValueOfItem, so the posted amount already
    ''' includes discount, service and add-on tax. Recording, logging and totalling work the same
    ''' way as in SetAsPosted.
    ''' </summary>
    Public Sub SetAsPostedPLU(ByVal szRoomNo As String, ByRef objRetValue As cPostToRoomResult)

        Dim dVal As Double
        Dim dTotalPosted As Decimal = 0
        For Each objItem As cPostingItem In m_arrItems
            If objItem.m_objItem Is Nothing = False Then
                Dim bPostMe As Boolean = True
                Select Case objItem.m_eLineType
                    Case EposDatabase.cTransItem.eLineTypes.PLU : bPostMe = True
                    Case EposDatabase.cTransItem.eLineTypes.Media : bPostMe = True
                    Case Else : bPostMe = False
                End Select
                If bPostMe = True Then
                    dVal = CDbl(objItem.TotalValueOfItem)
                    objItem.m_objItem.PostedToRoom = szRoomNo
                    objItem.m_objItem.RoomPostedValue += dVal

                    Dim objPosted As New cPostedItem
                    objPosted.m_dValue = dVal
                    objPosted.m_szRoomNo = szRoomNo
                    objPosted.m_eItemType = objItem.m_objItem.LineType
                    objPosted.m_lItemOffset = objItem.m_objItem.Offset
                    objPosted.m_lReasonCode = ReasonCode
                    objPosted.m_szDesc = objItem.m_objItem.Description
                    objPosted.m_iQty = objItem.m_objItem.Quantity
                    objPosted.m_szPostingCode = PostingCode
                    m_arrItemsPosted.Add(objPosted)
                    dTotalPosted = CDec(dTotalPosted + dVal)

                    EposDatabase.cLog.Log(mainModule.gblOptions.szAppPath,
                                    EposDatabase.cLog.eLogType.ePostingCmds,
                                    "Posted Item To Room: " & objPosted.m_szRoomNo & " OK " & CStr(objPosted.m_iQty) & " x " & objPosted.m_szPostingCode & " - " & objPosted.m_szDesc & " " & CStr(objPosted.m_dValue))
                End If
            End If
        Next
        objRetValue.m_dTotalPosted += dTotalPosted
    End Sub

    ''' <summary>
    ''' Returns Nothing as an empty string, because SetPostingCode may store Nothing.
    ''' </summary>
    Public ReadOnly Property PostingCode() As String
        Get
            If m_szPostingCode Is Nothing = True Then Return String.Empty
            Return m_szPostingCode
        End Get
    End Property

    Public Sub SetPostingCode(ByVal szCode As String)
        m_szPostingCode = szCode
    End Sub
    Public ReadOnly Property Description() As String
        Get
            If m_szDescription Is Nothing = True Then Return String.Empty
            Return m_szDescription
        End Get
    End Property
    Public ReadOnly Property PostingCodeDescription() As String
        Get
            If m_szPostingDesc Is Nothing = True Then Return String.Empty
            Return m_szPostingDesc
        End Get
    End Property
    Public ReadOnly Property ReasonCode() As Long
        Get
            Return m_lReasonCode
        End Get
    End Property
    Public ReadOnly Property LineType() As EposDatabase.cTransItem.eLineTypes
        Get
            Return m_eLineType
        End Get
    End Property
    Public ReadOnly Property Quantity() As Integer
        Get
            Return m_iQty
        End Get
    End Property

    ''' <summary>
    ''' Adds TotalValueOfItem for PLU and Media lines only, the same lines and amounts
    ''' SetAsPostedPLU posts.
    ''' </summary>
    Public ReadOnly Property TotalValueOfItems() As Decimal
        Get
            Dim dTotal As Decimal = 0
            For Each objItem As cPostingItem In m_arrItems
                Select Case objItem.m_eLineType
                    Case EposDatabase.cTransItem.eLineTypes.PLU
                        dTotal += objItem.TotalValueOfItem
                    Case EposDatabase.cTransItem.eLineTypes.Media
                        dTotal += objItem.TotalValueOfItem
                End Select
            Next
            Return dTotal
        End Get
    End Property
    ''' <summary>
    ''' Only PLU lines contribute; discount on any other line type is ignored here.
    ''' </summary>
    Public ReadOnly Property TotalDiscount() As Decimal
        Get
            Dim dTotal As Decimal = 0
            For Each objItem As cPostingItem In m_arrItems
                Select Case objItem.m_eLineType
                    Case EposDatabase.cTransItem.eLineTypes.PLU
                        dTotal += objItem.TotalDiscount
                End Select
            Next
            Return dTotal
        End Get
    End Property

    ''' <summary>
    ''' Only PLU lines contribute service charge.
    ''' </summary>
    Public ReadOnly Property TotalServiceCharge() As Decimal
        Get
            Dim dTotal As Decimal = 0
            For Each objItem As cPostingItem In m_arrItems
                Select Case objItem.m_eLineType
                    Case EposDatabase.cTransItem.eLineTypes.PLU
                        dTotal += objItem.TotalService
                End Select
            Next
            Return dTotal
        End Get
    End Property

    ''' <summary>
    ''' Refund, ClubDiscount and VoucherSettlement values are subtracted and every other type is
    ''' added; for example, a PLU of 10.00 and a refund of 2.00 give 8.00.
    ''' </summary>
    Public ReadOnly Property TotalValue() As Decimal
        Get
            Dim dTotal As Decimal = 0
            For Each objItem As cPostingItem In m_arrItems
                Select Case objItem.m_eLineType
                    Case EposDatabase.cTransItem.eLineTypes.Refund, EposDatabase.cTransItem.eLineTypes.ClubDiscount
                        dTotal -= objItem.TotalValue
                    Case EposDatabase.cTransItem.eLineTypes.PLU
                        dTotal += objItem.TotalValue
                    Case EposDatabase.cTransItem.eLineTypes.VoucherSettlement
                        dTotal -= objItem.TotalValue
                    Case Else
                        dTotal += objItem.TotalValue
                End Select
            Next
            Return dTotal
        End Get
    End Property

    ''' <summary>
    ''' Same sign rules as TotalValue applied to AdjustedVal, so the two totals stay comparable.
    ''' </summary>
    Public ReadOnly Property TotalAdjustedValue() As Decimal
        Get
            Dim dTotal As Decimal = 0
            For Each objItem As cPostingItem In m_arrItems
                Select Case objItem.m_eLineType
                    Case EposDatabase.cTransItem.eLineTypes.Refund, EposDatabase.cTransItem.eLineTypes.ClubDiscount
                        dTotal -= objItem.AdjustedVal
                    Case EposDatabase.cTransItem.eLineTypes.PLU
                        dTotal += objItem.AdjustedVal
                    Case EposDatabase.cTransItem.eLineTypes.VoucherSettlement
                        dTotal -= objItem.AdjustedVal
                    Case Else
                        dTotal += objItem.AdjustedVal
                End Select
            Next
            Return dTotal
        End Get
    End Property

    ''' <summary>
    ''' Per-unit posting value from TotalValue and the summary quantity: 12.00 with quantity 3 gives
    ''' 4.00. A quantity of 0 or 1 returns the whole total, which is always the case in summary mode
    ''' where the quantity is 1.
    ''' </summary>
    Public ReadOnly Property PostingValueOf1() As Decimal
        Get
            Dim vRet As Decimal = 0
            Dim dTot As Decimal = TotalValue
            If m_iQty > 1 Then
                vRet = dTot / m_iQty
            Else
                vRet = dTot
            End If

            Return vRet
        End Get
    End Property
End Class
