Partial Public Class cTransaction

#Region "The lines as printed"
    ' The bill's lines as a bill or journal prints them, in order: items of the same PLU, modifier,
    ' price level and price (with nothing sold under them or taken off them) make one line unless
    ' items are printed as added. With a time, only the lines sold after it (a stub); bReceipt
    ' leaves out the lines hidden on receipts; bSortByType puts items first, by sales group.
    Public Function ConsolidatedItems(ByVal bAppendItems As Boolean, Optional ByVal dtSince As Date = Nothing, Optional ByVal bReceipt As Boolean = False,
                                      Optional ByVal bSortByType As Boolean = False) As SortedList(Of Integer, cTransItem)
        Return Consolidate(Lines, bAppendItems, dtSince, bReceipt, bSortByType)
    End Function

    ' The same for one seat's lines, with the seat's total and what was paid on it.
    Public Function ConsolidatedItemsForSeat(ByVal bAppendItems As Boolean, ByVal dtSince As Date, ByVal bReceipt As Boolean, ByVal bSortByType As Boolean,
                                             ByVal iSeatNo As Integer, ByRef dGrandTotal As Double, ByRef dTotalTakings As Double) As SortedList(Of Integer, cTransItem)
        Dim arrSeat As List(Of cTransItem) = Lines.Where(Function(o) o.SeatNo = iSeatNo).ToList
        dGrandTotal = SaleValue(arrSeat)
        dTotalTakings = TenderValue(arrSeat)
        Return Consolidate(arrSeat, bAppendItems, dtSince, bReceipt, bSortByType)
    End Function

    Private Shared Function Consolidate(ByVal arrLines As IEnumerable(Of cTransItem), ByVal bAppendItems As Boolean, ByVal dtSince As Date, ByVal bReceipt As Boolean,
                                        ByVal bSortByType As Boolean) As SortedList(Of Integer, cTransItem)
        Dim arrOut As New List(Of cTransItem)
        For Each objLine As cTransItem In arrLines
            If dtSince > Date.MinValue AndAlso objLine.DateTimeSold <= dtSince Then Continue For
            If bReceipt AndAlso objLine.HiddenOnReceipt Then Continue For
            Dim objSame As cTransItem = If(bAppendItems OrElse Not Mergeable(objLine), Nothing,
                                           arrOut.FirstOrDefault(Function(o) Mergeable(o) AndAlso o.Offset = objLine.Offset AndAlso o.ModifierNo = objLine.ModifierNo _
                                                                    AndAlso o.PriceLevel = objLine.PriceLevel AndAlso o.ItemPrice = objLine.ItemPrice AndAlso o.Refunded = objLine.Refunded _
                                                                    AndAlso o.Description = objLine.Description))
            If objSame Is Nothing Then
                ' A copy, so that merging never changes the sale's own line.
                arrOut.Add(If(Mergeable(objLine), objLine.Clone, objLine))
            Else
                objSame.Quantity += objLine.Quantity
                objSame.TotalValue = objSame.TotalValueIgnoreComps + objLine.TotalValueIgnoreComps
                objSame.CompValue += objLine.CompValue
            End If
        Next
        If bSortByType Then arrOut = arrOut.OrderBy(Function(o) If(o.LineType = cTransItem.eLineTypes.eItem, 0, 1)).ThenBy(Function(o) o.SalesGroup).ToList
        Dim colRet As New SortedList(Of Integer, cTransItem)
        For i As Integer = 0 To arrOut.Count - 1
            colRet.Add(i, arrOut(i))
        Next
        Return colRet
    End Function

    ' An item that may share a printed line with others like it.
    Private Shared Function Mergeable(ByVal objLine As cTransItem) As Boolean
        Return objLine.LineType = cTransItem.eLineTypes.eItem AndAlso Not objLine.ErrorCorrected AndAlso Not objLine.SoldAsCondiment _
               AndAlso Not objLine.HasCondiments AndAlso Not objLine.ItemHasBeenAdjusted AndAlso Not objLine.ManualMessage
    End Function
#End Region

End Class
