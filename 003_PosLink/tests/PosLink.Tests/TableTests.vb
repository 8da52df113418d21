''' <summary>Job 5, tables: a table is opened by number, its items stored, then recalled and paid; a seating area's key loads its keyboard.</summary>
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

    <Fact>
    Public Sub OpenTableWithNoNumberAsksForIt()
        Day.Press(m_objTill, "MainKeyboard", "Cake")
        Dim szSale As String = Day.Journal(m_objTill)
        Assert.False(Day.Press(m_objTill, "FunctionBar", "Open Table", 3000))
        Dim objEntry As frmTableEntry = m_objTill.Dialog(Of frmTableEntry)()
        Dim objCancel As Control = objEntry.Controls.Find("btnExit", True)(0)
        m_objTill.OnUi(Sub() objCancel.GetType().GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objCancel, {EventArgs.Empty}))
        Assert.True(m_objTill.Closed(objEntry))
        Assert.Equal(szSale, Day.Journal(m_objTill))
        Assert.NotEqual(cTransaction.eTrackType.ekTable, gblOptions.objCurrentTransaction.TrackType)
        Day.PayCash(m_objTill, String.Empty)

        Assert.False(Day.Press(m_objTill, "FunctionBar", "Open Table", 3000))
        objEntry = m_objTill.Dialog(Of frmTableEntry)()
        Day.Answer(m_objTill, "5", "Enter")
        Assert.True(m_objTill.Closed(objEntry))
        Assert.Equal(cTransaction.eTrackType.ekTable, gblOptions.objCurrentTransaction.TrackType)
        Assert.Equal(5L, gblOptions.objCurrentTransaction.Offset)
        Day.Press(m_objTill, "MainKeyboard", "Cake")
        Day.PayCash(m_objTill, String.Empty)
    End Sub

    <Fact>
    Public Sub SeatingAreaKeyLoadsTheAreasKeyboard()
        Dim iArea As Integer = gblOptions.objCurrentTransaction.SeatingArea
        gblOptions.objCurrentTransaction.SeatingArea = 1
        Try
            Day.Press(m_objTill, "FunctionBar", "Area Keyboard")
            Assert.Equal(2L, CType(m_objTill.Ctl("MainKeyboard"), KeyboardControl).KeyboardLevel)
        Finally
            gblOptions.objCurrentTransaction.SeatingArea = iArea
            m_objTill.OnUi(Sub() m_objTill.Engine.LoadHomekeyboard(gblOptions.objCurrentTransaction))
        End Try
    End Sub

    <Fact>
    Public Sub SplitBillIsPaidABillAtATime()
        Day.Keypad(m_objTill, "6")
        Day.Press(m_objTill, "FunctionBar", "Open Table")
        Day.Press(m_objTill, "MainKeyboard", "Coffee")
        Day.Press(m_objTill, "MainKeyboard", "Tea")
        Assert.False(Day.Press(m_objTill, "FunctionBar", "Split Bill", 3000))
        Day.Answer(m_objTill, "2", "Enter")
        ' The table's lines stay on their bill beside a new, empty one: Tea goes over to it (all chosen, Coffee taken off), which is paid first.
        Dim szFull As String = If(CType(WaitFor("Journal1"), CustomJournal).ItemCount > 0, "Journal1", "Journal0")
        Dim szNew As String = If(szFull = "Journal1", "Journal0", "Journal1")
        JournalKey(szFull, "Select All")
        Day.TouchLine(m_objTill, 0, szFull)
        Day.TouchLine(m_objTill, 9, szNew)
        JournalKey(szNew, "Finalise")
        Assert.StartsWith("Tea 1.80", Day.Journal(m_objTill))
        Day.Keypad(m_objTill, "200")
        Day.Press(m_objTill, "FunctionBar", "Cash")
        Assert.StartsWith("Coffee 2.50", Day.Journal(m_objTill))
        Assert.EndsWith("SUBTOTAL 2.50 = 2.50", Day.Journal(m_objTill))
        Day.Keypad(m_objTill, "300")
        Day.Press(m_objTill, "FunctionBar", "Cash")
        Assert.EndsWith("CHANGE 0.50 = 0.50", Day.Journal(m_objTill))
        Assert.NotEqual(cTransaction.eTrackType.ekTable, gblOptions.objCurrentTransaction.TrackType)
    End Sub

    ''' <summary>A control of the till once it shows (up to 30 seconds).</summary>
    Private Function WaitFor(ByVal szName As String) As Control
        For iTry As Integer = 1 To 150
            If m_objTill.Ctl(szName) IsNot Nothing Then Exit For
            Thread.Sleep(200)
        Next
        Return m_objTill.Ctl(szName)
    End Function

    ''' <summary>Presses a key under a journal (a split bill's Finalise, Select All ...) as a click on it does.</summary>
    Private Sub JournalKey(ByVal szJournal As String, ByVal szKey As String)
        Const NONPUBLIC As System.Reflection.BindingFlags = System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance
        Dim objJournal As CustomJournal = CType(m_objTill.Ctl(szJournal), CustomJournal)
        m_objTill.OnUi(Sub()
                           Dim objRect As Rectangle = CType(GetType(CustomJournal).GetMethod("FooterKeyRects", NONPUBLIC).Invoke(objJournal, Nothing), IEnumerable).Cast(Of KeyValuePair(Of Object, Rectangle)) _
                               .First(Function(p) Not TypeOf p.Key Is String AndAlso CStr(p.Key.m_szText) = szKey).Value
                           GetType(CustomJournal).GetMethod("OnMouseClick", NONPUBLIC).Invoke(objJournal, {New MouseEventArgs(MouseButtons.Left, 1, objRect.Left + 2, objRect.Top + 2, 0)})
                       End Sub)
    End Sub

    ''' <summary>The total stored on table 5's track (0 when it has none).</summary>
    Private Shared Function TableTotal() As Double
        Dim objTracks As New cTrackingMaster
        objTracks.Open("SELECT * FROM TrackingMaster WHERE Offset=@p0 AND TrackType=@p1", True, 5, CInt(cTransaction.eTrackType.ekTable))
        TableTotal = If(objTracks.EOF, 0.0, objTracks.DoubleValue("SubTotal"))
        objTracks.Close()
    End Function
End Class
