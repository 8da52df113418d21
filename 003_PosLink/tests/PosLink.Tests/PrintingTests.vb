''' <summary>Job 7, printing: the receipt of a paid sale reaches the receipt printer on a loopback TCP port.</summary>
<Collection("Till")>
Public Class PrintingTests
    Private ReadOnly m_objTill As TillFixture

    Public Sub New(ByVal objTill As TillFixture)
        m_objTill = objTill
        Day.SignedOn(objTill)
    End Sub

    <Fact>
    Public Sub ReceiptReachesThePrinterWithItsLinesTotalTaxAndChange()
        Dim objPrinter As LoopbackPrinter = Day.Printer()
        If Not m_objTill.Engine.RecieptOn Then Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "MainKeyboard", "Cake")
            Day.Press(m_objTill, "MainKeyboard", "Cake")
            Day.PayCash(m_objTill, "2000")
            Dim szReceipt As String = objPrinter.Received("CHANGE")
            ' Item lines (quantity, description, value), the included VAT (8.90 / 6), total, tender and change.
            For Each szLine As String In {"1   Coffee", "2.50", "2   Cake", "6.40", "VAT", "1.48", "TOTAL", "8.90", "Cash", "20.00", "CHANGE", "11.10"}
                Assert.Contains(szLine, szReceipt)
            Next
        Finally
            Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
        End Try
    End Sub
End Class
