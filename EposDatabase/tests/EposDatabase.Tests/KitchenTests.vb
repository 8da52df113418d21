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

End Class
