Partial Public Class cTransaction

#Region "Working out the taxes"
    ' The rates of a line: the tax group its seating area (else the default one) links to it (by PLU, the
    ' PLU's tax code, sales or major group), else its PLU's tax code, else the default rate; under a tax
    ' shift (1 to 4) each rate is its shifted one.
    Friend Shared Function RatesFor(ByVal objLine As cTransItem, ByVal lDefaultSeatArea As Long, ByVal iDefaultTaxRate As Integer, Optional ByVal iTaxShift As Integer = 0) As List(Of cTaxRatesRec)
        Dim lArea As Long = If(objLine.SeatingArea > 0, objLine.SeatingArea, lDefaultSeatArea)
        Dim objPlu As cPluRec = New cPlu().FindCache(objLine.Offset)
        Dim lTaxCode As Long = If(objPlu Is Nothing, 0, objPlu.m_lTaxCode)
        Dim lGroup As Long = New cTaxGroupLinks().GetTaxGroup(lArea, objLine.Offset, lTaxCode, objLine.SalesGroup, objLine.MajorGroup)
        Dim arrRates As List(Of cTaxRatesRec) = If(lGroup > 0, New cTaxGroupsDetail().GetTaxRates(lGroup), New List(Of cTaxRatesRec))
        If arrRates.Count = 0 Then
            Dim objRate As cTaxRatesRec = New cTaxRates().FindCache(If(lTaxCode > 0, lTaxCode, iDefaultTaxRate))
            If objRate IsNot Nothing Then arrRates.Add(objRate.Copy())
        End If
        If iTaxShift >= 1 AndAlso iTaxShift <= 4 Then arrRates.ForEach(Sub(o) o.TaxRate = o.ShiftTaxRate(iTaxShift))
        Return arrRates
    End Function

    ' The tax a value carries at the rates. Each taxable subtotal is taxed on the net and the taxes of
    ' the subtotals before it; included taxes are part of the value, add-on taxes come on top of it.
    Friend Shared Function TaxesOf(ByVal dValue As Double, ByVal arrRates As List(Of cTaxRatesRec)) As List(Of cTaxRatesRec)
        ' The taxes of a net of 1 first: every tax is in proportion to the net.
        Dim arrRet As New List(Of cTaxRatesRec)
        Dim arrUnit As New List(Of Double)
        Dim dBase As Double = 1
        For Each objSubTotal In arrRates.GroupBy(Function(o) o.m_iTaxOrder).OrderBy(Function(o) o.Key)
            Dim dSubTotalTax As Double = 0
            For Each objRate As cTaxRatesRec In objSubTotal
                Dim objTax As cTaxRatesRec = objRate.Copy()
                objTax.TotalTaxSub = dBase
                arrRet.Add(objTax)
                arrUnit.Add(dBase * objRate.TaxRate / 100)
                dSubTotalTax += arrUnit.Last
            Next
            dBase += dSubTotalTax
        Next
        Dim dNet As Double = dValue / (1 + Enumerable.Range(0, arrRet.Count).Where(Function(i) Not arrRet(i).m_bAddOn).Sum(Function(i) arrUnit(i)))
        For i As Integer = 0 To arrRet.Count - 1
            arrRet(i).TotalNet = dNet
            arrRet(i).TotalTaxSub *= dNet
            If arrRet(i).m_bAddOn Then arrRet(i).m_dTotalAddOnTax = arrUnit(i) * dNet Else arrRet(i).m_dTotalNonAddOnTax = arrUnit(i) * dNet
        Next
        Return arrRet
    End Function

    ' Each item's taxes are worked out again from its value after its adjustments (service charges too
    ' when asked), at the sale's tax shift; a given tax stays. Rounded per line when asked, by each rate's method.
    Public Sub CalcTaxes(ByVal objJournal As CustomControl.CustomJournal, ByVal bAdjustPrice As Boolean, ByVal lDefaultSeatArea As Long,
                         ByVal eTaxCalcSystem As cOptionsRec.eTaxCalcSystem, ByVal bRoundPerLine As Boolean, ByVal bAddTaxLines As Boolean, ByVal iDefaultTaxRate As Integer,
                         ByVal bTaxOnServiceCharge As Boolean, ByVal objThisEcr As cECRRec, ByVal szCurrencySymbol As String, ByVal objCurrentClerk As cClerkRec,
                         ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast,
                         ByVal objCCTVDevice As cCCTVDevice, ByVal szFrom As String)
        Dim objShift As cTransItem = AllLines().FirstOrDefault(Function(o) o.LineType = cTransItem.eLineTypes.TaxShift AndAlso Not o.ErrorCorrected)
        Dim iShift As Integer = If(objShift Is Nothing, 0, CInt(objShift.Offset))
        For Each objLine As cTransItem In AllLines().Where(Function(o) o.LineType = cTransItem.eLineTypes.eItem AndAlso Not o.ManualTax)
            objLine.TaxList.Clear()
            If objLine.ErrorCorrected Then Continue For
            Dim arrRates As List(Of cTaxRatesRec) = RatesFor(objLine, lDefaultSeatArea, iDefaultTaxRate, iShift)
            For Each objTax As cTaxRatesRec In TaxesOf(objLine.AdjustedValue(bTaxOnServiceCharge), arrRates)
                If bRoundPerLine Then
                    objTax.m_dTotalAddOnTax = objTax.RoundTax(objTax.m_dTotalAddOnTax)
                    objTax.m_dTotalNonAddOnTax = objTax.RoundTax(objTax.m_dTotalNonAddOnTax)
                End If
                objLine.TaxList.Add(objTax)
            Next
            objLine.TaxRateUsed = arrRates.Sum(Function(o) o.TaxRate)
        Next
    End Sub
#End Region

End Class
