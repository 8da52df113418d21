''' <summary>Adjustments: their requirement lines and how a discount is shared over the items.</summary>
Public Class AdjustmentTests
    Inherits TestDatabase

    Private ReadOnly m_objEcr As New cECRRec With {.EcrNo = 1}

    Private Function Trigger(ByVal objTrans As cTransaction, ByVal lAdjustMentNo As Long) As cTransaction.cAdjustmentResult
        Return objTrans.TriggerAdjustment(Folder, cLog.eLogType.ePosLink, Nothing, "", Nothing, m_objEcr, lAdjustMentNo, Nothing, Nothing, Nothing, False, False, False,
                                          Nothing, "", 0, Nothing, "", 0, 0, False, False, Nothing, 0, 0, 0)
    End Function

    ' Half price on a pair of PLU 205: its requirement line (saved as the adjustments screen saves it)
    ' asks for 2 of group 9, which holds PLU 205 alone. One 205 with a 206 is not enough; a second
    ' 205 is, and only the 205s take the discount.
    <Fact>
    Public Sub RequirementAdjustmentGivenWhenItsBasketHoldsEnough()
        Row(New cPlu, "PLUNo", 205, "Description", "Pasty")
        Row(New cPlu, "PLUNo", 206, "Description", "Juice")
        Row(New cAdjustments, "AdjustMentNo", 6, "Description", "Pair half price", "DiscountUsing", CInt(cAdjustmentsItem.eDiscountUsingType.DISCOUNTUSING_REQUIREMENT),
            "RewardMethod", CInt(cAdjustmentWatchesItem.eNumRewardMethod.ePercentageOff), "RewardValue", 50)
        Row(New cAdjustMentGroupsDetail, "AdjustMentNo", 9, "LineNum", 1, "LinkType", CInt(cAdjustMentGroupsDetailRec.enumLinkType.Plu), "LinkOffset", 205)
        Row(New cAdjustmentWatches, "AdjustMentNo", 6, "LineNum", 1, "AdjustMentGroupNo", 9,
            "RequireMentMethod", CInt(cAdjustmentWatchesItem.eNumReqMethod.TotalQuantity), "RequireMentValue", 2)
        Dim objTrans As New cTransaction
        Dim objPasty As cTransItem = Sell(objTrans, m_objEcr, 205, 4)
        Dim objJuice As cTransItem = Sell(objTrans, m_objEcr, 206, 3)

        Assert.Equal(cTransaction.enumErrorStatus.NotAdded, Trigger(objTrans, 6).ReturnCode)

        Sell(objTrans, m_objEcr, 205, 4)
        Assert.Equal(-4.0, Trigger(objTrans, 6).AdjustmentGiven)
        Assert.Equal(2.0, objPasty.AdjustedValue(False))
        Assert.Equal(3.0, objJuice.AdjustedValue(False))
        Assert.Equal(7D, objTrans.TotalToPay)
    End Sub

    ' A discount is shared over the items by their value; the last takes what rounding leaves.
    <Fact>
    Public Sub DiscountSharedByValueTheLastTakingTheRounding()
        Row(New cPlu, "PLUNo", 207, "Description", "Bun")
        Dim objTrans As New cTransaction
        Dim arrItems As New ArrayList From {Sell(objTrans, m_objEcr, 207, 1), Sell(objTrans, m_objEcr, 207, 1), Sell(objTrans, m_objEcr, 207, 1), Sell(objTrans, m_objEcr, 207, 1, 3)}

        Dim arrShares = objTrans.PortionDiscount(-1, arrItems).Cast(Of cTransItem.cAddAdjustmentTotal).Select(Function(o) o.m_dValue)

        Assert.Equal({-0.17, -0.17, -0.17, -0.49}, arrShares.ToArray)
    End Sub

    ' A discount with each item's share given (as a refund by transaction gives the sale's) keeps the shares as given:
    ' 10% Off -0.20 shared -0.25 on Coffee 2.50 and +0.05 on a Cup Return priced -0.50.
    <Fact>
    Public Sub DiscountSharesGivenStayAsGiven()
        Row(New cPlu, "PLUNo", 208, "Description", "Coffee")
        Row(New cPlu, "PLUNo", 209, "Description", "Cup Return")
        Dim objTrans As New cTransaction
        Dim objCoffee As cTransItem = Sell(objTrans, m_objEcr, 208, 2.5)
        Dim objCup As cTransItem = Sell(objTrans, m_objEcr, 209, -0.5)
        Dim arrApply() As cTransaction.cApplyDiscItem = {New cTransaction.cApplyDiscItem With {.m_lLineKey = objCoffee.LineKey, .m_dItemDisc = -0.25},
                                                          New cTransaction.cApplyDiscItem With {.m_lLineKey = objCup.LineKey, .m_dItemDisc = 0.05}}

        objTrans.AddDiscount2(Nothing, Nothing, 0, "10% Off", -0.2, m_objEcr, Nothing, Nothing, Nothing, Nothing, arrApply, 0)

        Assert.Equal(2.25, objCoffee.AdjustedValue(False))
        Assert.Equal(-0.45, objCup.AdjustedValue(False))
        Assert.Equal(1.8D, objTrans.TotalToPay)
    End Sub

End Class
