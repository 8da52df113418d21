''' <summary>Job 9, programming: a PLU's description and price changed and saved on its screen are what the next sale rings.</summary>
<Collection("Till")>
Public Class ProgrammingTests
    Private ReadOnly m_objTill As TillFixture

    Public Sub New(ByVal objTill As TillFixture)
        m_objTill = objTill
        Day.SignedOn(objTill)
    End Sub

    <Fact>
    Public Sub PluChangedOnItsScreenIsWhatTheNextSaleRings()
        Try
            SavePlu("Latte", "2.80")
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Assert.Equal("Latte 2.80 = 2.80", Day.Journal(m_objTill))
            Day.PayCash(m_objTill, "300")
        Finally
            SavePlu("Coffee", "2.50")
        End Try
    End Sub

    ''' <summary>PLU 101 on its screen (frmPlus) with the description and modifier 1 price given, then OK as its OK key does.</summary>
    Private Sub SavePlu(ByVal szDescription As String, ByVal szPrice As String)
        Dim bClosed As Boolean = m_objTill.OnUi(
            Sub()
                Using objScreen As New frmPlus
                    objScreen.LoadRecord(101, String.Empty)
                    objScreen.Controls.Find("txtDescription", True).First().Text = szDescription
                    objScreen.Controls.Find("txtModPrice1", True).First().Text = szPrice
                    objScreen.CloseDialog()
                End Using
            End Sub, 10000)
        Assert.True(bClosed)
    End Sub
End Class
