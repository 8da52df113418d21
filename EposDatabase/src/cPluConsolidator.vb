''' <summary>
''' Gathers kitchen and bill item lines into baskets (a main item and the condiments after it) and,
''' when asked, merges baskets that hold the same items into one line with the quantities added.
''' </summary>
Public Class cPluConsolidator

    ''' <summary>
    ''' A basket holds a main item and the condiments that followed it. Its totals start as the main
    ''' item's own and grow only when baskets merge. MainPlu is Nothing when the basket was opened
    ''' by a condiment.
    ''' </summary>
    Public Class cPluConsolidatedRec

        Public Property MainPlu As cPluRec
        ''' <summary>
        ''' Holds cPluRec entries in the order they arrived, except that a condiment merged into an
        ''' earlier matching one takes no new place.
        ''' </summary>
        Public Property CondimentPlus As New ArrayList
        Public Property Quantity As Double
        Public Property Value As Double
        Public Property PluWeight As Double
        Public Property CompValue As Double
        Public Property TotalValueExcludingComps As Double

        ' The items that decide whether two baskets are the same.
        Friend Function Signature(ByVal bWithSeat As Boolean, ByVal bWithCorrection As Boolean) As String
            Dim objText As New Text.StringBuilder
            ' A basket opened by a condiment has no main item, so its signature starts with the
            ' first "|".
            If MainPlu IsNot Nothing Then objText.Append(MainPlu.Signature(bWithSeat, bWithCorrection))
            ' Condiments count in order. The same condiments in a different order give different
            ' signatures, so those baskets never merge.
            For Each objCond As cPluRec In CondimentPlus
                objText.Append("|").Append(objCond.Signature(bWithSeat, bWithCorrection))
            Next
            Return objText.ToString
        End Function

    End Class

    Public Class cPluRec

        Public Property PluNo As Long
        Public Property Quantity As Double
        Public Property Description As String = String.Empty
        Public Property ModifierNo As Integer
        Public Property IsCondiment As Boolean
        Public Property HasCondiments As Boolean
        Public Property RefundType As cTransItem.eRefundType
        Public Property ErrorCorrected As Boolean
        Public Property CompedItem As Boolean
        Public Property PrinterGroup As Integer
        Public Property Value As Double
        Public Property DoubleHeight As Boolean
        Public Property DoubleWidth As Boolean
        Public Property Bold As Boolean
        Public Property Red As Boolean
        Public Property OnlyShowQtyGreater1 As Boolean
        Public Property OnlyShowCondQtyGreater1 As Boolean
        Public Property SoldOnEcr As Long
        Public Property SoldClerkName As String = String.Empty
        Public Property AddToStats As Boolean
        Public Property DateSold As String = String.Empty
        Public Property TimeSold As String = String.Empty
        Public Property PriceLevel As Long
        Public Property SoldClerkID As Long
        Public Property TransItemKey As String = String.Empty
        Public Property PluWeight As Double
        Public Property SeatNo As Integer
        Public Property AdHocCondiment As Boolean
        Public Property CompValue As Double
        Public Property TotalValueIgnoreComps As Double

        ''' <summary>
        ''' Both eNone and NoRefund mean not refunded. Every other refund type counts as refunded.
        ''' </summary>
        Public ReadOnly Property Refunded As Boolean
            Get
                Return RefundType <> cTransItem.eRefundType.eNone AndAlso RefundType <> cTransItem.eRefundType.NoRefund
            End Get
        End Property

        Friend Function Signature(ByVal bWithSeat As Boolean, ByVal bWithCorrection As Boolean) As String
            ' Quantity, value, weight, clerk and time are left out, so lines differing only in
            ' those still match. ChrW(1) between the fields keeps PluNo 5 with ModifierNo 12 apart
            ' from PluNo 51 with ModifierNo 2. When the seat or correction is not asked for, it is
            ' fixed at 0 or False, so it never splits lines.
            Return String.Join(ChrW(1), PluNo, ModifierNo, Description, IsCondiment, RefundType, PrinterGroup, PriceLevel,
                               If(bWithSeat, SeatNo, 0), If(bWithCorrection, ErrorCorrected, False))
        End Function

        ' Adds another line of the same item to this one.
        Friend Sub Add(ByVal objOther As cPluRec)
            ' Only the amounts add up. The description, flags and sale details stay those of this
            ' line.
            Quantity += objOther.Quantity
            Value += objOther.Value
            PluWeight += objOther.PluWeight
            CompValue += objOther.CompValue
            TotalValueIgnoreComps += objOther.TotalValueIgnoreComps
        End Sub

    End Class

    ''' <summary>
    ''' Set once by the constructor and read by AddRec and CompleteItemBasket.
    ''' </summary>
    Private m_bConsolidate As Boolean
    Private m_bSeatOrder As Boolean
    Private m_bPrintGroupOrder As Boolean
    Private m_bCondimentsAddQty As Boolean
    Private m_bConsolidateCondiments As Boolean
    Private m_bSeparateCorrections As Boolean
    ''' <summary>
    ''' Baskets in the order they were opened, until CompleteItemBasket replaces the list with the
    ''' merged and sorted one.
    ''' </summary>
    Private m_arrBaskets As New List(Of cPluConsolidatedRec)
    ''' <summary>
    ''' The basket that condiments join. It is Nothing before the first line and again after
    ''' CompleteItemBasket.
    ''' </summary>
    Private m_objBasket As cPluConsolidatedRec

    ''' <param name="bConsolidate">Baskets holding the same items become one.</param>
    ''' <param name="bSeatOrder">Baskets come out by seat number, and only the same seat's baskets merge.</param>
    ''' <param name="bPrintGroupOrder">Baskets come out by the main item's printer group.</param>
    ''' <param name="bCondimentsAddQty">Merging adds the condiments' quantities too.</param>
    ''' <param name="bConsolidateCondiments">The same condiment twice in a basket becomes one line.</param>
    ''' <param name="bSeparateCorrections">A corrected line never merges with an uncorrected one.</param>
    Public Sub New(ByVal bConsolidate As Boolean, ByVal bSeatOrder As Boolean, ByVal bPrintGroupOrder As Boolean,
                   ByVal bCondimentsAddQty As Boolean, ByVal bConsolidateCondiments As Boolean, ByVal bSeparateCorrections As Boolean)
        m_bConsolidate = bConsolidate
        m_bSeatOrder = bSeatOrder
        m_bPrintGroupOrder = bPrintGroupOrder
        m_bCondimentsAddQty = bCondimentsAddQty
        m_bConsolidateCondiments = bConsolidateCondiments
        m_bSeparateCorrections = bSeparateCorrections
    End Sub

    Public ReadOnly Property Items As ArrayList
        Get
            ' Returns a new list each time, so callers can't add or remove baskets. The basket
            ' objects in it are the same ones held here.
            Return New ArrayList(m_arrBaskets)
        End Get
    End Property

    ' A kitchen video line.
    Public Sub ProcessItem(ByVal lPluNo As Long, ByVal iQty As Integer, ByVal szDesc As String, ByVal lModifierNo As Long,
                           ByVal bSoldAsCondiment As Boolean, ByVal bHasCondiments As Boolean, ByVal eRefund As cTransItem.eRefundType,
                           ByVal bErrorCorrected As Boolean, ByVal bComped As Boolean, ByVal lPrintGroup As Long, ByVal dValue As Double,
                           ByVal bDblHeight As Boolean, ByVal bDblWidth As Boolean, ByVal bBold As Boolean, ByVal bRed As Boolean,
                           ByVal bOnlyShowQtyGreater1 As Boolean, ByVal bOnlyShowCondQtyGreater1 As Boolean, ByVal iTillNo As Integer,
                           ByVal szClerkName As String, ByVal bAddToStats As Boolean, ByVal szDateSold As String, ByVal szTimeSold As String,
                           ByVal lPriceLevel As Long, ByVal lClerkID As Long, ByVal szTransItemKey As String, ByVal dWeight As Double,
                           ByVal iSeatNo As Integer, ByVal bAdHocCondiment As Boolean, ByVal dCompValue As Double, ByVal dTotalValueExcludingComps As Double)
        ' Builds the line like the printer overload does, then adds the till, clerk, date, time,
        ' price level and line key that a video line carries.
        Dim objRec As cPluRec = MakeRec(lPluNo, iQty, szDesc, lModifierNo, bSoldAsCondiment, bHasCondiments, eRefund, bErrorCorrected, bComped,
                                        lPrintGroup, dValue, bDblHeight, bDblWidth, bBold, bRed, bOnlyShowQtyGreater1, bOnlyShowCondQtyGreater1,
                                        dWeight, iSeatNo, bAdHocCondiment, dCompValue, dTotalValueExcludingComps)
        objRec.SoldOnEcr = iTillNo
        objRec.SoldClerkName = szClerkName
        objRec.AddToStats = bAddToStats
        objRec.DateSold = szDateSold
        objRec.TimeSold = szTimeSold
        objRec.PriceLevel = lPriceLevel
        objRec.SoldClerkID = lClerkID
        objRec.TransItemKey = szTransItemKey
        AddRec(objRec)
    End Sub

    ' A kitchen printer line.
    Public Sub ProcessItem(ByVal lPluNo As Long, ByVal iQty As Integer, ByVal szDesc As String, ByVal lModifierNo As Long,
                           ByVal bSoldAsCondiment As Boolean, ByVal bHasCondiments As Boolean, ByVal eRefund As cTransItem.eRefundType,
                           ByVal bErrorCorrected As Boolean, ByVal bComped As Boolean, ByVal lPrintGroup As Long, ByVal dValue As Double,
                           ByVal bDblHeight As Boolean, ByVal bDblWidth As Boolean, ByVal bBold As Boolean, ByVal bRed As Boolean,
                           ByVal bOnlyShowQtyGreater1 As Boolean, ByVal bOnlyShowCondQtyGreater1 As Boolean, ByVal dWeight As Double,
                           ByVal iSeatNo As Integer, ByVal bAdHocCondiment As Boolean, ByVal dCompValue As Double, ByVal dTotalValueExcludingComps As Double)
        ' The sale details (till, clerk, dates, price level, line key) stay at their defaults of 0
        ' or empty.
        AddRec(MakeRec(lPluNo, iQty, szDesc, lModifierNo, bSoldAsCondiment, bHasCondiments, eRefund, bErrorCorrected, bComped,
                       lPrintGroup, dValue, bDblHeight, bDblWidth, bBold, bRed, bOnlyShowQtyGreater1, bOnlyShowCondQtyGreater1,
                       dWeight, iSeatNo, bAdHocCondiment, dCompValue, dTotalValueExcludingComps))
    End Sub

    ' A sale line of a transaction; lines that are not items are left out.
    Public Sub ProcessItem(ByVal objItem As cTransItem)
        ' Lines that aren't items are dropped before any basket is touched. A condiment after them
        ' therefore still joins the earlier main item.
        If objItem.LineType <> cTransItem.eLineTypes.eItem Then Exit Sub
        ' All the formatting flags are False because a sale line carries none. The line's
        ' TotalValue becomes the value.
        Dim objRec As cPluRec = MakeRec(objItem.Offset, objItem.Quantity, objItem.Description, objItem.ModifierNo, objItem.SoldAsCondiment,
                                        objItem.HasCondiments, objItem.RefundType, objItem.ErrorCorrected, objItem.CompedItem,
                                        objItem.PrinterGroup, objItem.TotalValue, False, False, False, False, False, False,
                                        objItem.PluWeight, objItem.SeatNo, objItem.AdHocCondiment, objItem.CompValue, objItem.TotalValueIgnoreComps)
        objRec.SoldOnEcr = objItem.EcrSoldItem
        objRec.DateSold = objItem.DateSold
        objRec.TimeSold = objItem.TimeSold
        objRec.PriceLevel = objItem.PriceLevel
        objRec.SoldClerkID = objItem.ClerkSoldItem
        objRec.TransItemKey = objItem.Key
        AddRec(objRec)
    End Sub

    Private Function MakeRec(ByVal lPluNo As Long, ByVal dQty As Double, ByVal szDesc As String, ByVal lModifierNo As Long,
                             ByVal bSoldAsCondiment As Boolean, ByVal bHasCondiments As Boolean, ByVal eRefund As cTransItem.eRefundType,
                             ByVal bErrorCorrected As Boolean, ByVal bComped As Boolean, ByVal lPrintGroup As Long, ByVal dValue As Double,
                             ByVal bDblHeight As Boolean, ByVal bDblWidth As Boolean, ByVal bBold As Boolean, ByVal bRed As Boolean,
                             ByVal bOnlyShowQtyGreater1 As Boolean, ByVal bOnlyShowCondQtyGreater1 As Boolean, ByVal dWeight As Double,
                             ByVal iSeatNo As Integer, ByVal bAdHocCondiment As Boolean, ByVal dCompValue As Double, ByVal dTotalValueExcludingComps As Double) As cPluRec
        ' ModifierNo and PrinterGroup are narrowed with CInt, which throws OverflowException for a
        ' value outside the Integer range.
        Return New cPluRec With {.PluNo = lPluNo, .Quantity = dQty, .Description = szDesc, .ModifierNo = CInt(lModifierNo),
            .IsCondiment = bSoldAsCondiment, .HasCondiments = bHasCondiments, .RefundType = eRefund, .ErrorCorrected = bErrorCorrected,
            .CompedItem = bComped, .PrinterGroup = CInt(lPrintGroup), .Value = dValue, .DoubleHeight = bDblHeight, .DoubleWidth = bDblWidth,
            .Bold = bBold, .Red = bRed, .OnlyShowQtyGreater1 = bOnlyShowQtyGreater1, .OnlyShowCondQtyGreater1 = bOnlyShowCondQtyGreater1,
            .PluWeight = dWeight, .SeatNo = iSeatNo, .AdHocCondiment = bAdHocCondiment, .CompValue = dCompValue,
            .TotalValueIgnoreComps = dTotalValueExcludingComps}
    End Function

    ' A main item opens a basket; a condiment joins the basket open at the time.
    Private Sub AddRec(ByVal objRec As cPluRec)
        ' A new basket opens for every main item. It also opens for a condiment when no basket is
        ' open, meaning the very first line or the first after CompleteItemBasket, and that basket
        ' has no MainPlu.
        If Not objRec.IsCondiment OrElse m_objBasket Is Nothing Then
            m_objBasket = New cPluConsolidatedRec
            m_arrBaskets.Add(m_objBasket)
            If Not objRec.IsCondiment Then
                m_objBasket.MainPlu = objRec
                ' The basket totals start as the main item's own amounts. Condiments joining later
                ' never add to them.
                m_objBasket.Quantity = objRec.Quantity
                m_objBasket.Value = objRec.Value
                m_objBasket.PluWeight = objRec.PluWeight
                m_objBasket.CompValue = objRec.CompValue
                m_objBasket.TotalValueExcludingComps = objRec.TotalValueIgnoreComps
                Exit Sub
            End If
        End If
        ' With condiment merging on, main A followed by condiments X and X gives one basket
        ' holding a single X of quantity 2. With it off, the basket holds X twice.
        If m_bConsolidateCondiments Then
            ' Built with the seat and correction options, so the same condiment on another seat,
            ' or a corrected one, stays a separate line when those options are on.
            Dim szSig As String = objRec.Signature(m_bSeatOrder, m_bSeparateCorrections)
            For Each objCond As cPluRec In m_objBasket.CondimentPlus
                If objCond.Signature(m_bSeatOrder, m_bSeparateCorrections) = szSig Then
                    objCond.Add(objRec)
                    Exit Sub
                End If
            Next
        End If
        ' Reached both for a condiment that matched nothing and for one that opened its own
        ' basket.
        m_objBasket.CondimentPlus.Add(objRec)
    End Sub

    ' Ends the last basket, merges the same baskets and puts them in the order asked for.
    Public Sub CompleteItemBasket()
        ' Drops the open basket, so a condiment processed afterwards opens a basket of its own
        ' instead of joining the last one.
        m_objBasket = Nothing
        If m_bConsolidate Then
            Dim arrMerged As New List(Of cPluConsolidatedRec)
            Dim arrBySig As New Dictionary(Of String, cPluConsolidatedRec)
            ' The first basket of each signature keeps its place in the list. Later baskets with
            ' the same signature fold into it and drop out.
            For Each objBasket As cPluConsolidatedRec In m_arrBaskets
                Dim szSig As String = objBasket.Signature(m_bSeatOrder, m_bSeparateCorrections)
                Dim objFirst As cPluConsolidatedRec = Nothing
                If Not arrBySig.TryGetValue(szSig, objFirst) Then
                    arrBySig.Add(szSig, objBasket)
                    arrMerged.Add(objBasket)
                    Continue For
                End If
                ' For example, two baskets of main A, each quantity 1 and value 3.50, become one
                ' basket of quantity 2 and value 7.00.
                objFirst.Quantity += objBasket.Quantity
                objFirst.Value += objBasket.Value
                objFirst.PluWeight += objBasket.PluWeight
                objFirst.CompValue += objBasket.CompValue
                objFirst.TotalValueExcludingComps += objBasket.TotalValueExcludingComps
                ' The main item's own amounts are added as well. A basket with no main item has
                ' nothing to add.
                If objFirst.MainPlu IsNot Nothing Then objFirst.MainPlu.Add(objBasket.MainPlu)
                ' Condiments are matched by position, because equal signatures mean the same
                ' condiments in the same order and so the same count. With this option off, the
                ' first basket's condiments keep their own amounts: two baskets of A with X give A
                ' quantity 2 but X quantity 1.
                If m_bCondimentsAddQty Then
                    For i As Integer = 0 To objFirst.CondimentPlus.Count - 1
                        CType(objFirst.CondimentPlus(i), cPluRec).Add(CType(objBasket.CondimentPlus(i), cPluRec))
                    Next
                End If
            Next
            ' From here on, the merged baskets are the only ones kept and sorted.
            m_arrBaskets = arrMerged
        End If
        ' A stable sort keeps the sale order within the same seat and printer group.
        m_arrBaskets = m_arrBaskets.OrderBy(Function(o) If(m_bSeatOrder AndAlso o.MainPlu IsNot Nothing, o.MainPlu.SeatNo, 0)) _
                                   .ThenBy(Function(o) If(m_bPrintGroupOrder AndAlso o.MainPlu IsNot Nothing, o.MainPlu.PrinterGroup, 0)).ToList
    End Sub

End Class
