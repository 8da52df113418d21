''' <summary>Job 5, tables: a table is opened by number, its items stored, then recalled and paid.</summary>
<Collection("Till")>
Public Class TableTests
    Private ReadOnly m_objTill As TillFixture

    Public Sub New(ByVal objTill As TillFixture)
        m_objTill = objTill
        Day.SignedOn(objTill)
    End Sub

    <Fact>
    Public Sub TableIsOpenedStoredRecalledAndPaid()
        Day.Keypad(m_objTill, "5")
        Day.Press(m_objTill, "FunctionBar", "Open Table")
        Assert.Equal(cTransaction.eTrackType.ekTable, gblOptions.objCurrentTransaction.TrackType)
        Day.Press(m_objTill, "MainKeyboard", "Coffee")
        Day.Press(m_objTill, "MainKeyboard", "Tea")
        Day.Press(m_objTill, "FunctionBar", "Store")
        Assert.EndsWith(" = 0.00", Day.Journal(m_objTill))
        Assert.Equal(4.3, TableTotal())

        Day.Keypad(m_objTill, "5")
        Day.Press(m_objTill, "FunctionBar", "Open Table")
        Assert.StartsWith("Coffee 2.50; Tea 1.80; Stored By Alice", Day.Journal(m_objTill))
        Day.PayCash(m_objTill, "1000")
        Assert.EndsWith("CHANGE 5.70 = 5.70", Day.Journal(m_objTill))
        Assert.Equal(0.0, TableTotal())
    End Sub

    ''' <summary>The total stored on table 5's track (0 when it has none).</summary>
    Private Shared Function TableTotal() As Double
        Dim objTracks As New cTrackingMaster
        objTracks.Open("SELECT * FROM TrackingMaster WHERE Offset=@p0 AND TrackType=@p1", True, 5, CInt(cTransaction.eTrackType.ekTable))
        TableTotal = If(objTracks.EOF, 0.0, objTracks.DoubleValue("SubTotal"))
        objTracks.Close()
    End Function
End Class
