' Keeps the bill's deposit return lines in step with its item lines, linking each to its item by
' key. It first removes lines that are out of date, then adds a line for each item that carries a
' charge but has no live line.
Partial Public Class cTransaction

#Region "Deposit return charges"
    ' Each item whose PLU carries a deposit return charge has a DRS line for its quantity; lines of
    ' items gone or changed are made again. True when the bill changed.
    Public Function CalcDRSCharges(ByVal objJournal As CustomControl.CustomJournal, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                   ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal objRearDisplay As cRearDisplay,
                                   ByVal objRearForm As CustomControl.frmRearScreen, ByVal szCurrencySymbol As String) As Boolean
        Dim bChanged As Boolean = False
        Dim objPlu As New cPlu
        ' Items are indexed by key for the first pass's lookups. ToDictionary throws if two item
        ' lines share a key.
        Dim colItems As Dictionary(Of String, cTransItem) = ItemLines(False).ToDictionary(Function(o) o.Key)
        ' ToList takes a snapshot, so RemoveItem can change Lines while the loop runs.
        For Each objDrs As cTransItem In Lines.Where(Function(o) o.LineType = cTransItem.eLineTypes.DRSItem AndAlso Not o.ErrorCorrected).ToList
            Dim objItem As cTransItem = Nothing
            ' A line survives only if its item is still present with the same quantity. A changed
            ' quantity drops the line here, and the second pass then rebuilds it.
            If colItems.TryGetValue(objDrs.LinkedItemKey, objItem) AndAlso objDrs.Quantity = objItem.Quantity Then Continue For
            RemoveItem(objJournal, objDrs, False, objRearForm)
            bChanged = True
        Next
        For Each objItem As cTransItem In colItems.Values
            ' Lines kept by the first pass make their items skip here.
            If Lines.Any(Function(o) o.LineType = cTransItem.eLineTypes.DRSItem AndAlso Not o.ErrorCorrected AndAlso o.LinkedItemKey = objItem.Key) Then Continue For
            Dim objPluRec As cPluRec = objPlu.FindCache(objItem.Offset)
            ' A PLU with no cached record, or with a zero DRS value, gets no line.
            If objPluRec Is Nothing OrElse objPluRec.m_dDRSValue = 0 Then Continue For
            ' For example, a refunded item of quantity 2 with a DRS value of 0.10 gives a value of
            ' -0.20.
            Dim objTotals As New cTotals With {.dQty = objItem.Quantity, .dValue = If(objItem.Refunded, -1, 1) * objItem.Quantity * CDbl(objPluRec.m_dDRSValue), .lOffset = objItem.Offset}
            Dim objDrs As cTransItem = AddDRSItem(objJournal, szCurrencySymbol, objCurrentClerk, objThisEcr, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objTotals)
            objDrs.LinkedItemKey = objItem.Key
            objDrs.SeatNo = objItem.SeatNo
            bChanged = True
        Next
        Return bChanged
    End Function
#End Region

End Class
