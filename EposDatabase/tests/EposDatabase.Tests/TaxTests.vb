''' <summary>A sale's taxes: worked out as its lines change, included or added on, by the seating area's tax group, rounded per line.</summary>
Public Class TaxTests
    Inherits TestDatabase

    Private ReadOnly m_objEcr As New cECRRec With {.EcrNo = 1}

    ' 2 x 6.00 and 1 x 2.40 at 20 % included carry 2.40; after a 10 % discount, the tax of what is left
    ' to pay (2.16); the discount corrected, 2.40 again. Every reader of the sale's tax sees it.
    <Fact>
    Public Sub IncludedTaxFollowsTheSaleAsItsLinesChange()
        Row(New cTaxRates, "TaxNo", 1, "Description", "VAT", "TaxRate", 20)
        Row(New cPlu, "PLUNo", 201, "Description", "Burger", "TaxCode", 1)
        Row(New cPlu, "PLUNo", 202, "Description", "Soda", "TaxCode", 1)
        Dim objTrans As New cTransaction
        Dim objBurger As cTransItem = Sell(objTrans, m_objEcr, 201, 6, 2)
        Sell(objTrans, m_objEcr, 202, 2.4)

        Assert.Equal(2.4, Math.Round(objTrans.TaxTotal(False).TotalTax, 2))
        Assert.Equal(2.4, Math.Round(objTrans.GetTotals.m_dTotalNonAddOnTax, 2))
        Assert.Equal(2.4, Math.Round(objTrans.GetTaxTotals.Items.Cast(Of cTaxRatesRec).Single.m_dTotalNonAddOnTax, 2))
        Assert.Equal(2.0, objBurger.TotalTax)

        Dim objDiscount As cTransItem = objTrans.AddDiscount(Nothing, Nothing, 1, "10 %", 1.44, m_objEcr).m_objDiscitem
        Assert.Equal(2.16, Math.Round(objTrans.TaxTotal(False).TotalTax, 2))

        objTrans.ErrorCorrect(Folder, cLog.eLogType.ePosLink, Nothing, "", objDiscount, Nothing, m_objEcr, Nothing, cTransItem.eCorrectionType.ctCorrect,
                              Nothing, Nothing, Nothing, False, 0, False, False, 0, False, False)
        Assert.Equal(2.4, Math.Round(objTrans.GetTotals.m_dPlusTax, 2))
    End Sub

    ' The terminal's seating area links the PLU to a tax group of two added-on rates, the second taxed on
    ' the first's tax too; the PLU's own (included) tax code is passed over. The taxes added on are charged.
    <Fact>
    Public Sub AddedOnTaxOfTheSeatingAreasGroup()
        Row(New cTaxRates, "TaxNo", 2, "Description", "Duty", "TaxRate", 10)
        Row(New cTaxRates, "TaxNo", 3, "Description", "Levy", "TaxRate", 5)
        Row(New cTaxRates, "TaxNo", 9, "Description", "Own", "TaxRate", 20)
        Row(New cTaxGroupsDetail, "TaxGroupNo", 7, "TaxNo", 2, "TaxOrder", 1, "AddOn", True)
        Row(New cTaxGroupsDetail, "TaxGroupNo", 7, "TaxNo", 3, "TaxOrder", 2, "AddOn", True)
        Row(New cTaxGroupLinks, "LinkType", CInt(cTaxGroupLinks.eLinkType.Plu), "LinkTypeOffset", 203, "SeatingArea", 3, "TaxGroup", 7)
        Call New cTaxGroupLinks().ClearCache()
        Row(New cPlu, "PLUNo", 203, "Description", "Wine", "TaxCode", 9)
        Dim objTrans As New cTransaction

        Sell(objTrans, New cECRRec With {.EcrNo = 1, .DefaultSeatArea = 3}, 203, 10)

        Dim objTotals As cGetTotalsResult = objTrans.GetTotals
        Assert.Equal(1.55, Math.Round(objTotals.m_dTotalAddOnTax, 2))
        Assert.Equal(0.0, objTotals.m_dTotalNonAddOnTax)
        Assert.Equal(11.55, objTotals.m_dTotalToPay)
        Assert.Equal(11.55D, objTrans.SaleTotal(False))
        Assert.Equal({1.0, 0.55}, objTrans.GetTaxTotals.Items.Cast(Of cTaxRatesRec).Select(Function(o) Math.Round(o.m_dTotalAddOnTax, 2)).ToArray)
    End Sub

    ' Rounded per line, a line's tax takes its rate's method: 1.10 at 20 % included carries 0.1833, up to 0.19.
    <Fact>
    Public Sub TaxRoundedPerLineByTheRatesMethod()
        Row(New cTaxRates, "TaxNo", 4, "Description", "Up", "TaxRate", 20, "RoundMethod", CInt(cTaxRatesRec.eRoundMethod.Roundup))
        Row(New cPlu, "PLUNo", 204, "Description", "Mint", "TaxCode", 4)
        Dim objTrans As New cTransaction
        Dim objLine As cTransItem = Sell(objTrans, m_objEcr, 204, 1.1)

        objTrans.CalcTaxes(Nothing, False, 0, Nothing, True, False, 0, False, m_objEcr, "", Nothing, Nothing, Nothing, Nothing, Nothing, "")

        Assert.Equal(0.19, objLine.TotalTax)
    End Sub

End Class
