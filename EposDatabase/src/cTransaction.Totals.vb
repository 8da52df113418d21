Partial Public Class cTransaction

    ' Lines that add to the sale's total: items, adjustments, charges and the money lines that are
    ' not a tender, with the taxes added on to them; a line corrected out adds nothing, a refunded one
    ' takes its value and taxes off.
    Private Shared Function SaleValue(ByVal arrLines As IEnumerable(Of cTransItem)) As Double
        Dim dTotal As Double = 0
        For Each objLine As cTransItem In arrLines
            If Not objLine.AddToSubTotal OrElse objLine.ErrorCorrected Then Continue For
            dTotal += objLine.SaleValue
            For Each objTax As cTaxRatesRec In objLine.TaxList
                dTotal += objLine.SaleSign * objTax.m_dTotalAddOnTax
            Next
        Next
        Return Math.Round(dTotal, 2)
    End Function

    ' The media taken (in the base currency) less the change given back.
    Private Shared Function TenderValue(ByVal arrLines As IEnumerable(Of cTransItem)) As Double
        Dim dTotal As Double = 0
        For Each objLine As cTransItem In arrLines
            If objLine.ErrorCorrected Then Continue For
            If objLine.LineType = cTransItem.eLineTypes.eMedia Then dTotal += objLine.MediaBaseValue
            If objLine.LineType = cTransItem.eLineTypes.eChange Then dTotal -= objLine.TotalValue
        Next
        Return Math.Round(dTotal, 2)
    End Function

    ' The sale's total, of the bill being worked on or of every bill; bLessTenders takes the media off.
    Public Function SaleTotal(ByVal bAllBills As Boolean, Optional ByVal bLessTenders As Boolean = False) As Decimal
        Dim arrLines As IEnumerable(Of cTransItem) = If(bAllBills, AllLines, Lines)
        Return CDec(SaleValue(arrLines) - If(bLessTenders, TenderValue(arrLines), 0))
    End Function

    ' What is left to pay on the bill being worked on, or on every bill.
    Public Function TotalToPay(Optional ByVal bAllBills As Boolean = False) As Decimal
        Return SaleTotal(bAllBills, True)
    End Function

    ' What is left to pay, the prepaid media (deposits) not counted as paid.
    Public ReadOnly Property TotalToPayWithoutPrePay As Decimal
        Get
            Return CDec(SaleValue(Lines) - TenderValue(Lines.Where(Function(o) o.LineType <> cTransItem.eLineTypes.eMedia OrElse o.AddSource <> cTransItem.eAddSource.eVoucher)))
        End Get
    End Property

    ' The media taken (less change) on the bill, or on every bill; bLessChange False counts the change in.
    Public Function TotalTendered(ByVal bAllBills As Boolean, ByVal bWithoutChange As Boolean) As Double
        Dim arrLines As IEnumerable(Of cTransItem) = If(bAllBills, AllLines, Lines)
        If bWithoutChange Then Return Math.Round(arrLines.Where(Function(o) o.LineType = cTransItem.eLineTypes.eMedia AndAlso Not o.ErrorCorrected).Sum(Function(o) o.TotalValue), 2)
        Return TenderValue(arrLines)
    End Function

    Public Function TotalTenderedToMedia(ByVal lMediaNo As Long) As Decimal
        Return CDec(Lines.Where(Function(o) o.LineType = cTransItem.eLineTypes.eMedia AndAlso Not o.ErrorCorrected AndAlso o.Offset = lMediaNo).Sum(Function(o) o.TotalValue))
    End Function

    ' What was taken on a media (by its number, or its type: media lines keep the type in SalesGroup;
    ' 0 is every media), on the card when one is named.
    Public Function TenderedAmount(ByVal lMedia As Long, Optional ByVal szCardNo As String = "") As Decimal
        Return CDec(Lines.Where(Function(o) o.LineType = cTransItem.eLineTypes.eMedia AndAlso Not o.ErrorCorrected _
                                    AndAlso (lMedia = 0 OrElse o.Offset = lMedia OrElse o.SalesGroup = lMedia) _
                                    AndAlso (szCardNo.Length = 0 OrElse o.CardNoUsed = szCardNo)).Sum(Function(o) o.TotalValue))
    End Function

    ' The media lines of one media type, on the bill or every bill, corrected ones left out when asked.
    Public Function getMediaTotal(ByVal eMediaType As cMediaRec.eNumMediaTypes, ByVal bAllBills As Boolean, ByVal bNotCorrected As Boolean) As cTotals
        Dim objRet As New cTotals With {.eMediaType = eMediaType}
        For Each objLine As cTransItem In If(bAllBills, AllLines, Lines)
            If objLine.LineType = cTransItem.eLineTypes.eMedia AndAlso objLine.SalesGroup = eMediaType AndAlso Not (bNotCorrected AndAlso objLine.ErrorCorrected) Then
                objRet.dValue += objLine.TotalValue
                objRet.dQty += objLine.Quantity
                objRet.lOffset = objLine.Offset
            End If
        Next
        Return objRet
    End Function

    Public ReadOnly Property CashBackTotal As Double
        Get
            Return Lines.Where(Function(o) o.LineType = cTransItem.eLineTypes.Cashback AndAlso Not o.ErrorCorrected).Sum(Function(o) o.TotalValue)
        End Get
    End Property

    ' The media that took the most.
    Public ReadOnly Property MainMediaNo As Long
        Get
            Dim objMain As cTransItem = Lines.Where(Function(o) o.LineType = cTransItem.eLineTypes.eMedia AndAlso Not o.ErrorCorrected).OrderByDescending(Function(o) Math.Abs(o.TotalValue)).FirstOrDefault
            Return If(objMain Is Nothing, 0, objMain.Offset)
        End Get
    End Property

    Public Function GetTotals(Optional ByVal bAllBills As Boolean = False) As cGetTotalsResult
        Return Totals(If(bAllBills, AllLines, Lines).ToList)
    End Function

    Public Function GetTotalsByTransPOS(ByVal iTransPos As Integer) As cGetTotalsResult
        Return Totals(LinesOf(iTransPos))
    End Function

    Public Function GetTotalsForTransPos(ByVal iTransPos As Integer) As cGetTotalsResult
        Return GetTotalsByTransPOS(iTransPos)
    End Function

    Private Function Totals(ByVal arrLines As List(Of cTransItem)) As cGetTotalsResult
        Dim objRet As New cGetTotalsResult
        Dim dMainMedia As Double = 0
        For Each objLine As cTransItem In arrLines
            If objLine.ErrorCorrected Then Continue For
            Select Case objLine.LineType
                Case cTransItem.eLineTypes.eItem
                    If Not objLine.SoldAsCondiment Then objRet.m_lPluCount += objLine.Quantity
                    objRet.m_dTotalToPayNoAdjustments += objLine.SaleValue
                Case cTransItem.eLineTypes.eAdjustment, cTransItem.eLineTypes.eServiceCharge
                    objRet.m_dAdjustmentTotal += objLine.SaleValue
                    If objLine.IsServiceCharge OrElse objLine.LineType = cTransItem.eLineTypes.eServiceCharge Then
                        objRet.m_dTotalServiceCharge += objLine.SaleValue
                    Else
                        objRet.m_dTotalDiscountsExServiceCharge += objLine.SaleValue
                    End If
                Case cTransItem.eLineTypes.eMedia
                    objRet.m_dTotalTakings += objLine.MediaBaseValue
                    If Math.Abs(objLine.TotalValue) > dMainMedia Then
                        dMainMedia = Math.Abs(objLine.TotalValue)
                        objRet.m_lMainMedia = objLine.Offset
                    End If
                Case cTransItem.eLineTypes.eChange
                    objRet.m_dChange += objLine.TotalValue
                    objRet.m_lChangeMedia = objLine.Offset
                Case cTransItem.eLineTypes.Cashback
                    objRet.m_dTotalCashBack += objLine.TotalValue
                Case cTransItem.eLineTypes.ePaidOut
                    objRet.m_bHasPaidOut = True
                Case cTransItem.eLineTypes.eDRSPaidOut
                    objRet.m_bHasDRSPaidOut = True
                    objRet.m_dDrsPaidOut += objLine.TotalValue
                Case cTransItem.eLineTypes.eDeposit
                    objRet.m_bHasDepositRecieved = True
                    objRet.m_dDepositRecievedValue += objLine.TotalValue
                Case cTransItem.eLineTypes.eDepositTakenLine
                    objRet.m_dDepositPostedValue += objLine.TotalValue
                Case cTransItem.eLineTypes.AddLedgerSettlement
                    objRet.m_bHasLedgerSettlement = True
            End Select
            If objLine.AddToSubTotal Then objRet.m_lSubTotalItemsCount += 1
            If objLine.LineType = cTransItem.eLineTypes.eItem Then objRet.m_dPlusTax += objLine.SaleSign * objLine.TotalTax
            For Each objTax As cTaxRatesRec In objLine.TaxList
                objRet.m_dTotalAddOnTax += objLine.SaleSign * objTax.m_dTotalAddOnTax
                objRet.m_dTotalNonAddOnTax += objLine.SaleSign * objTax.m_dTotalNonAddOnTax
            Next
        Next
        objRet.m_dSaleTotal = SaleValue(arrLines)
        objRet.m_dTotalTakings = Math.Round(objRet.m_dTotalTakings, 2)
        objRet.m_dTotalToPay = Math.Round(objRet.m_dSaleTotal - TenderValue(arrLines), 2)
        objRet.m_lCovers = Covers(False)
        objRet.m_iEcrOpened = EcrCreatedSale
        objRet.m_lClerkIDOpened = ClerkCreatedSale
        objRet.m_lClerkIDClosed = LastStoredClerk
        Return objRet
    End Function

    ' The items (and their discounts) of an adjustment basket, or every item when the basket is 0.
    Public Function BasketTotal(ByVal lBasketNo As Long, ByVal bNotCorrected As Boolean, ByVal bWithDiscounts As Boolean) As cBasketTotalResult
        Dim objRet As New cBasketTotalResult
        For Each objLine As cTransItem In Lines
            If objLine.LineType <> cTransItem.eLineTypes.eItem OrElse (bNotCorrected AndAlso objLine.ErrorCorrected) Then Continue For
            If lBasketNo <> 0 AndAlso (objLine.AssignedBaskets Is Nothing OrElse Not objLine.AssignedBaskets.Contains(CInt(lBasketNo))) Then Continue For
            Dim dValue As Double = If(bWithDiscounts, objLine.AdjustedValue(False), objLine.TotalValue)
            objRet.m_dTotal += dValue
            objRet.m_lNoItemsSold += objLine.Quantity
            objRet.TotalIncDrs += dValue + DrsCharge(objLine)
            objRet.m_arrItems.Add(New cBasketTotalResult.cItem With {.m_objItem = objLine, .TotalIncDrs = dValue + DrsCharge(objLine)})
        Next
        objRet.m_dTotal = Math.Round(objRet.m_dTotal, 2)
        Return objRet
    End Function

    ' The item's share of the deposit return charges (DRS) the sale holds for it.
    Private Function DrsCharge(ByVal objItem As cTransItem) As Double
        Return Lines.Where(Function(o) o.LineType = cTransItem.eLineTypes.DRSItem AndAlso Not o.ErrorCorrected AndAlso o.LinkedItemKey = objItem.Key).Sum(Function(o) o.TotalValue)
    End Function

    ' The items and their value on one seat (0: the whole bill).
    Public Function SeatItemQty(ByVal iSeatNo As Integer) As Integer
        Return ItemLines(False).Where(Function(o) iSeatNo = 0 OrElse o.SeatNo = iSeatNo).Sum(Function(o) o.Quantity)
    End Function

    Public Function SeatItemValue(ByVal iSeatNo As Integer) As Double
        Return Math.Round(Lines.Where(Function(o) o.AddToSubTotal AndAlso Not o.ErrorCorrected AndAlso (iSeatNo = 0 OrElse o.SeatNo = iSeatNo)).Sum(Function(o) o.SaleValue), 2)
    End Function

#Region "What kind of sale it is"
    Private Function HasLine(ByVal eType As cTransItem.eLineTypes) As Boolean
        Return Lines.Any(Function(o) o.LineType = eType AndAlso Not o.ErrorCorrected)
    End Function

    Public ReadOnly Property AnyRefundsDone As Boolean
        Get
            Return Lines.Any(Function(o) o.Refunded AndAlso Not o.ErrorCorrected)
        End Get
    End Property

    Public ReadOnly Property HasSubTotalAdjustments As Boolean
        Get
            Return Lines.Any(Function(o) o.SubTotalAppliedAdjustment AndAlso Not o.ErrorCorrected)
        End Get
    End Property

    Public ReadOnly Property IsPaidIn As Boolean
        Get
            Return HasLine(cTransItem.eLineTypes.ePaidIn)
        End Get
    End Property

    Public ReadOnly Property IsPaidOut As Boolean
        Get
            Return HasLine(cTransItem.eLineTypes.ePaidOut) OrElse HasLine(cTransItem.eLineTypes.eDRSPaidOut)
        End Get
    End Property

    Public ReadOnly Property IsNoSale As Boolean
        Get
            Return HasLine(cTransItem.eLineTypes.ltNoSale)
        End Get
    End Property

    Public ReadOnly Property IsDepositTaken As Boolean
        Get
            Return HasLine(cTransItem.eLineTypes.eDeposit)
        End Get
    End Property

    Public ReadOnly Property IsLedgerSettlement As Boolean
        Get
            Return HasLine(cTransItem.eLineTypes.AddLedgerSettlement)
        End Get
    End Property

    ' A sale with no items (paid in or out, no sale, deposit, settlement), not an engineer's.
    Public ReadOnly Property IsNoneSaleTypeExEngineer As Boolean
        Get
            Return Not EngineerTrack AndAlso (IsPaidIn OrElse IsPaidOut OrElse IsNoSale OrElse IsDepositTaken OrElse IsLedgerSettlement)
        End Get
    End Property

    ' A refund, or a sale whose total is below nothing.
    Public Function NegativeTypeSale() As Boolean
        Return RefundFlags.IsRefund OrElse SaleTotal(False) < 0
    End Function

    ' A track a payment terminal may take: something to pay, not training, and (when asked) not
    ' locked by another till's terminal.
    Public Function ValidEFTTrack(ByVal bNotLocked As Boolean) As Boolean
        If TrainingTrack OrElse EngineerTrack OrElse TotalToPay(True) = 0 Then Return False
        Return Not (bNotLocked AndAlso EFTLockECR <> 0)
    End Function
#End Region

    ' A sale that books no sales: an engineer's, or wastage.
    Public ReadOnly Property IsEngineerOrWastage As Boolean
        Get
            Return EngineerTrack OrElse WastageFlags.IsWastage
        End Get
    End Property

#Region "Taxes"
    ' The taxes worked out go (a given tax stays).
    Public Sub ClearTaxes()
        For Each objLine As cTransItem In AllLines().Where(Function(o) Not o.ManualTax)
            objLine.TaxList.Clear()
        Next
    End Sub

    ' The taxes by rate of the bill being worked on: what its lines (not corrected) carry at each, a refunded line's taken off.
    <Newtonsoft.Json.JsonIgnore> Public ReadOnly Property GetTaxTotals As cCollection
        Get
            Return cTransaction.ToCollection(TaxTotals(Lines).Values, Function(o) CStr(o.m_lTaxNo))
        End Get
    End Property

    ' Every rate's tax in one (of the bill being worked on, or of every bill).
    Public Function TaxTotal(ByVal bAllBills As Boolean) As cTaxRatesRec
        Dim objRet As New cTaxRatesRec With {.Description = cUsrTxt.Txt("Tax")}
        For Each objTax As cTaxRatesRec In TaxTotals(If(bAllBills, AllLines, Lines)).Values
            objRet.m_dTotalAddOnTax += objTax.m_dTotalAddOnTax
            objRet.m_dTotalNonAddOnTax += objTax.m_dTotalNonAddOnTax
            objRet.TotalNet += objTax.TotalNet
            objRet.TotalTaxSub += objTax.TotalTaxSub
        Next
        Return objRet
    End Function

    Private Shared Function TaxTotals(ByVal arrLines As IEnumerable(Of cTransItem)) As SortedList(Of Long, cTaxRatesRec)
        Dim colRet As New SortedList(Of Long, cTaxRatesRec)
        For Each objLine As cTransItem In arrLines.Where(Function(o) Not o.ErrorCorrected)
            For Each objTax As cTaxRatesRec In objLine.TaxList
                Dim objTotal As cTaxRatesRec = Nothing
                If Not colRet.TryGetValue(objTax.m_lTaxNo, objTotal) Then
                    objTotal = New cTaxRatesRec With {.m_lTaxNo = objTax.m_lTaxNo, .Description = objTax.Description, .TaxRate = objTax.TaxRate,
                                                      .m_bAddOn = objTax.m_bAddOn, .ShowOnReceipt = objTax.ShowOnReceipt}
                    colRet.Add(objTax.m_lTaxNo, objTotal)
                End If
                objTotal.m_dTotalAddOnTax += objLine.SaleSign * objTax.m_dTotalAddOnTax
                objTotal.m_dTotalNonAddOnTax += objLine.SaleSign * objTax.m_dTotalNonAddOnTax
                objTotal.TotalNet += objLine.SaleSign * objTax.TotalNet
                objTotal.TotalTaxSub += objLine.SaleSign * objTax.TotalTaxSub
            Next
        Next
        Return colRet
    End Function
#End Region

End Class
