''' <summary>Job 4, a sale: PLU keys ring their lines at their prices, a touched line is voided, a PLU that does not exist is refused.</summary>
<Collection("Till")>
Public Class SaleTests
    Private ReadOnly m_objTill As TillFixture

    Public Sub New(ByVal objTill As TillFixture)
        m_objTill = objTill
        Day.SignedOn(objTill)
    End Sub

    <Fact>
    Public Sub KeysRingAtTheirPricesALineIsVoidedAndAnUnknownPluIsRefused()
        For Each szKey As String In {"Coffee", "Tea", "Cake", "Cake"}
            Day.Press(m_objTill, "MainKeyboard", szKey)
        Next
        Assert.Equal("Coffee 2.50; Tea 1.80; Cake 3.20; Cake 3.20 = 10.70", Day.Journal(m_objTill))

        Day.TouchLine(m_objTill, 1)
        Day.Press(m_objTill, "FunctionBar", "Error Correct")
        Assert.Equal("Coffee 2.50; Tea 0.00 voided; Cake 3.20; Cake 3.20 = 8.90", Day.Journal(m_objTill))

        Assert.False(Day.Press(m_objTill, "FunctionBar", "PLU Entry", 3000))
        Day.Answer(m_objTill, "9", "9", "9", "Enter")
        Assert.Equal("PLU 999 Not Found", Day.Answer(m_objTill, "OK"))
        Assert.EndsWith("= 8.90", Day.Journal(m_objTill))
        Day.PayCash(m_objTill, "1000")
    End Sub
End Class
