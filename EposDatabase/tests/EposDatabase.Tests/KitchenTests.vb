''' <summary>What the kitchen ticket names a sold item by: the PLU's kitchen description, else its description.</summary>
Public Class KitchenTests
    Inherits TestDatabase

    <Fact>
    Public Sub SoldLineTakesThePlusKitchenDescriptionOrItsDescription()
        Row(New cPlu, "PLUNo", 2801, "Description", "Coffee", "AltKPDescription", "BLACK COFFEE")
        Row(New cPlu, "PLUNo", 2802, "Description", "Tea")
        Dim objTrans As New cTransaction
        Dim objEcr As New cECRRec With {.EcrNo = 1}

        Assert.Equal("BLACK COFFEE", Sell(objTrans, objEcr, 2801, 2.5).KPDescription)
        Assert.Equal("Tea", Sell(objTrans, objEcr, 2802, 1.8).KPDescription)
    End Sub

    ' Table 7's soup went to kitchen printer 2 (the send records what the printer got): read back from its track file,
    ' the printer wants it no more, and wants the bread sold after it.
    <Fact>
    Public Sub LineTheKitchenPrinterGotIsNotWantedAgainOnceTheTrackIsReadBack()
        Row(New cPlu, "PLUNo", 2803, "Description", "Soup", "KPFlag", 2)
        Row(New cPlu, "PLUNo", 2804, "Description", "Bread", "KPFlag", 2)
        Dim objTrans As New cTransaction(cTransaction.eTrackType.Table, 7, 1, 1, False, 0, False, 0)
        Dim objEcr As New cECRRec With {.EcrNo = 1}
        Dim objSoup As cTransItem = Sell(objTrans, objEcr, 2803, 4.5)
        Assert.True(objSoup.WantKPSend(2))
        objSoup.SetLastSentKPQty(2, objSoup.KPSendQty)
        Dim szFile As String = objTrans.TrackFileName(Folder)
        Assert.True(objTrans.Serialize(szFile) > 0)

        Dim objRead As cTransaction = cTransaction.Deserialize(szFile)
        Dim objBread As cTransItem = Sell(objRead, objEcr, 2804, 1.5)

        Assert.False(objRead.FindItem(objSoup.Key).WantKPSend(2))
        Assert.True(objBread.WantKPSend(2))
    End Sub

End Class
