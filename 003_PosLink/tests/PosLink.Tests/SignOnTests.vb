''' <summary>Clerk sign-on: a clerk number keyed on the numeric pad and the Clerk Logon key; a wrong number is refused; a card allocated to a clerk signs the clerk on.</summary>
<Collection("Till")>
Public Class SignOnTests
    Private ReadOnly m_objTill As TillFixture

    Public Sub New(ByVal objTill As TillFixture)
        m_objTill = objTill
        Day.Seed(objTill)
    End Sub

    <Fact>
    Public Sub ClerkSignsOnByNumberAndAWrongNumberIsRefused()
        m_objTill.OnUi(Sub() m_objTill.Engine.LogonLogoffCommand(CType(m_objTill.Ctl("CustomJournal1"), CustomJournal), String.Empty, cClerkRec.eLogonType.eLogoff, False, False, False, True, True, True,
                                                                 Nothing, Nothing, Nothing, gblOptions.objCurrentClerk, gblOptions.objCurrentTransaction, "SignOnTests", gblOptions.cThisECR, False))
        Day.Keypad(m_objTill, "7")
        Assert.False(Day.Press(m_objTill, "FunctionBar", "Clerk Logon", 3000))
        Assert.Equal("Clerk Code Does Not Exist", Day.Answer(m_objTill, "OK"))
        Assert.True(gblOptions.objCurrentClerk Is Nothing OrElse gblOptions.objCurrentClerk.ClerkID < 1)

        Day.Keypad(m_objTill, "1")
        Assert.True(Day.Press(m_objTill, "FunctionBar", "Clerk Logon"))
        Assert.Equal(1L, gblOptions.objCurrentClerk.ClerkID)
        Assert.Equal(eMode.eSalesMode, m_objTill.Engine.CurrentMode)
        ' The top status bar's sign-on pane, laid out at the start, names the clerk.
        Assert.Equal("Alice", CType(m_objTill.Ctl("StatusBar1"), StatusBarControl).Item(StatusBarControl.eStatusTypes.eSignOn).Text)
        ' The sales screen after sign-on: the journal, both keyboards and the function bar.
        For Each szControl As String In {"CustomJournal1", "MainKeyboard", "NumericKeyboard", "FunctionBar"}
            Assert.True(m_objTill.Ctl(szControl).Visible, szControl)
        Next
    End Sub

    ' Clerk 2505, whose level only clocks on and off (Flags2 ClockOnClockOffOnly), keyed in while Alice is on: the clock on
    ' fails with no time attendance interface, the sign-on is refused and Alice stays on as herself.
    <Fact>
    Public Sub AClockOnlyClerkKeyedInLeavesTheClerkOnAsSheWas()
        Day.SignedOn(m_objTill)
        m_objTill.AddClerk(2505, 0)
        Assert.True(New cRecordset().Execute("UPDATE ClerkSecurity SET Flags2 = 262144 WHERE SecurityLevel = 2505"))
        Call New cClerkSecurity().RemoveCacheRec(Nothing)
        Try
            Day.Keypad(m_objTill, "2505")
            Assert.False(Day.Press(m_objTill, "FunctionBar", "Clerk Logon", 3000))
            Dim objMessage As frmMsgBox = m_objTill.Dialog(Of frmMsgBox)()
            Assert.Equal("No Interface Configured", Day.Answer(m_objTill, "OK"))
            Assert.True(m_objTill.Closed(objMessage))
            Assert.Equal(1L, gblOptions.objCurrentClerk.ClerkID)
            Assert.Equal("Alice", gblOptions.objCurrentClerk.Description)
        Finally
            Assert.True(New cRecordset().Execute("UPDATE ClerkSecurity SET Flags2 = NULL WHERE SecurityLevel = 2505"))
            Call New cClerkSecurity().RemoveCacheRec(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub TheSaleLeftAtSignOffComesBackAtSignOn()
        Day.SignedOn(m_objTill)
        Day.Press(m_objTill, "MainKeyboard", "Tea")
        Day.Press(m_objTill, "FunctionBar", "Clerk Logon")
        Day.Menu(m_objTill, eNumMainMenuOptions.eSalesMode)
        Day.Keypad(m_objTill, "1")
        Day.Press(m_objTill, "FunctionBar", "Clerk Logon")
        Assert.Contains("Tea 1.80; Stored By Alice", Day.Journal(m_objTill))
        Day.PayCash(m_objTill, "200")
    End Sub

    ''' <summary>
    ''' The terminal's Clerk TimeOut at 10 s: a clerk left on with a sale is signed off about 10 s after the last touch (a
    ''' touch in between starts the 10 s again), though the screen saver, at 5 s with no pictures to show, comes and goes
    ''' in between; the sale stored under the clerk comes back at sign-on.
    ''' </summary>
    <Fact>
    Public Sub AnIdleClerkIsSignedOffAfterTheClerkTimeOutKeepingTheSale()
        Day.SignedOn(m_objTill)
        Dim iTimeOut As Integer = gblOptions.cThisECR.ClerkTimeOut
        Dim iSaverTimeOut As Integer = gblOptions.cThisECR.ScreenSaverTimeout
        gblOptions.cThisECR.ClerkTimeOut = 10
        gblOptions.cThisECR.ScreenSaverTimeout = 5
        Try
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            Thread.Sleep(6000)
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            Thread.Sleep(6000)
            Assert.Equal(1L, gblOptions.objCurrentClerk.ClerkID)
            For iWait As Integer = 1 To 100
                If gblOptions.objCurrentClerk.ClerkID < 1 Then Exit For
                Thread.Sleep(100)
            Next
            Assert.True(gblOptions.objCurrentClerk.ClerkID < 1)
        Finally
            gblOptions.cThisECR.ClerkTimeOut = iTimeOut
            gblOptions.cThisECR.ScreenSaverTimeout = iSaverTimeOut
        End Try
        Day.Menu(m_objTill, eNumMainMenuOptions.eSalesMode)
        Day.Keypad(m_objTill, "1")
        Day.Press(m_objTill, "FunctionBar", "Clerk Logon")
        Assert.Contains("Tea 1.80; Tea 1.80; Stored By Alice", Day.Journal(m_objTill))
        Day.PayCash(m_objTill, "400")
    End Sub

    ''' <summary>Allocate Clerk Pin for the clerk on: 5678 keyed and the pad's Enter store it as the clerk's sign-on code, as OK does.</summary>
    <Fact>
    Public Sub APinKeyedAndEnteredOnThePadIsTheClerksSignOnCode()
        Day.SignedOn(m_objTill)
        Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eAllocateClerkPin)}
        Try
            Assert.False(m_objTill.Press(m_objTill.Ctl("FunctionBar"), objKey, 3000))
            Dim objPin As frmAllocateClerkPin = m_objTill.Dialog(Of frmAllocateClerkPin)()
            Day.Answer(m_objTill, "5", "6", "7", "8", "Enter")
            Assert.True(m_objTill.Closed(objPin))
            Dim objClerks As New cClerk
            Assert.True(objClerks.Open("SELECT * FROM Clerks WHERE ClerkID=@p0", True, 1))
            Assert.Equal(5678L, objClerks.LongValue("SignOnCode"))
            objClerks.Close()
            Assert.Equal(5678L, gblOptions.objCurrentClerk.SignOnCode)
        Finally
            Assert.True(New cRecordset().Open("UPDATE Clerks SET SignOnCode=1 WHERE ClerkID=1", False))
            Call New cClerk().RemoveCacheRec(Nothing)
            gblOptions.objCurrentClerk.SignOnCode = 1
        End Try
    End Sub

    ' A clerk card (rule 44: track 1 starting 44, its number the whole track). Allocate Mag/Dallas Key for clerk 1 (the clerk
    ' on): the card swiped on the keyboard-wedge reader ('%4455667788?') and OK keep its number as clerk 1's swipe code;
    ' signed off, the same swipe on the clerk entry that Clerk Logon opens signs clerk 1 on.
    <Fact>
    Public Sub ACardAllocatedToAClerkSignsTheClerkOn()
        Day.SignedOn(m_objTill)
        Assert.True(New cRecordset().Open("INSERT INTO MagCardConfig (RuleNo, Description, RuleType, TrackNo, ContainsString, StartCheck, EndCheck, TrackForOffset) VALUES (44, 'Clerk Card', @p0, 1, '44', 1, 2, 1)",
                                          False, CInt(cMagCardConfig.eNumCardTypes.Clerk)))
        Call New cMagCardConfig().RemoveCacheRec(Nothing)
        Try
            Assert.False(m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eMag_Dallas_Key)}, 3000))
            Dim objDevice As frmAllocateClerkDevice = m_objTill.Dialog(Of frmAllocateClerkDevice)()
            Swipe(objDevice, "%4455667788?")
            Dim objCode As Control = objDevice.Controls.Find("lblDisplay", True)(0)
            For iWait As Integer = 1 To 50
                If objCode.Text = "4455667788" Then Exit For
                Thread.Sleep(100)
            Next
            m_objTill.OnUi(Sub() CType(objDevice.Controls.Find("btnOK", True)(0), Button).PerformClick())
            Assert.True(m_objTill.Closed(objDevice))
            Dim objClerk As New cClerk
            Assert.True(objClerk.Open("SELECT * FROM Clerks WHERE ClerkID=@p0", False, 1))
            Assert.Equal("4455667788", objClerk.StringValue("SwipeCardCode"))
            objClerk.Close()

            m_objTill.OnUi(Sub() m_objTill.Engine.LogonLogoffCommand(CType(m_objTill.Ctl("CustomJournal1"), CustomJournal), String.Empty, cClerkRec.eLogonType.eLogoff, False, False, False, True, True, True,
                                                                     Nothing, Nothing, Nothing, gblOptions.objCurrentClerk, gblOptions.objCurrentTransaction, "SignOnTests", gblOptions.cThisECR, False))
            Assert.True(gblOptions.objCurrentClerk Is Nothing OrElse gblOptions.objCurrentClerk.ClerkID < 1)
            Assert.False(Day.Press(m_objTill, "FunctionBar", "Clerk Logon", 3000))
            Dim objEntry As frmClerkEntry = m_objTill.Dialog(Of frmClerkEntry)()
            Swipe(objEntry, "%4455667788?")
            Assert.True(m_objTill.Closed(objEntry))
            Assert.Equal(1L, gblOptions.objCurrentClerk.ClerkID)
        Finally
            Assert.True(New cRecordset().Execute("UPDATE Clerks SET SwipeCardCode = '' WHERE ClerkID = 1; DELETE FROM MagCardConfig WHERE RuleNo = 44"))
            Call New cClerk().RemoveCacheRec(Nothing)
            Call New cMagCardConfig().RemoveCacheRec(Nothing)
        End Try
    End Sub

    ' Clerk settings for all clerks (eSetClerkSettings, Flag1 eAllClerks) with Alice (level 9) on: the clerks' list leaves out
    ' clerk 8 (level 8), and still does once it is filtered by Security Level 8.
    <Fact>
    Public Sub TheClerkListFilteredStillLeavesOutClerksBelowTheClerksLevel()
        Day.SignedOn(m_objTill)
        m_objTill.AddClerk(8, 0)
        Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eSetClerkSettings)}
        Assert.True(New cRecordset().Execute("UPDATE Functions SET Flag1 = 1 WHERE FunctionNo = @p0", False, objKey.KeyOffset))
        Call New cFunctions().RemoveCacheRec(Nothing)
        Dim objSelect As frmSelectProgram = Nothing
        Try
            Assert.False(m_objTill.Press(m_objTill.Ctl("FunctionBar"), objKey, 3000))
            objSelect = m_objTill.Dialog(Of frmSelectProgram)()
            Dim objList As RoundedListview = CType(objSelect.Controls.Find("RoundedListview1", True)(0), RoundedListview)
            Assert.True(objList.HasItemData(1L))
            Assert.False(objList.HasItemData(8L))
            m_objTill.OnUi(Sub()
                               CType(objSelect.Controls.Find("comFilterField", True)(0), ComboBoxEx).SelectedIndex = 1
                               CType(objSelect.Controls.Find("comFilterValue", True)(0), ComboBoxEx).SelectedItemData = 8
                               Dim objFilter As Control = objSelect.Controls.Find("btnFilter", True)(0)
                               objFilter.GetType().GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objFilter, {EventArgs.Empty})
                           End Sub)
            Assert.False(objList.HasItemData(8L))
        Finally
            If objSelect IsNot Nothing Then m_objTill.OnUi(Sub() objSelect.CloseForm(DialogResult.Cancel))
            If objSelect IsNot Nothing Then Assert.True(m_objTill.Closed(objSelect))
            Assert.True(New cRecordset().Execute("DELETE FROM Functions WHERE FunctionNo = @p0", False, objKey.KeyOffset))
            Assert.True(New cRecordset().Execute("DELETE FROM Clerks WHERE ClerkID = 8; DELETE FROM ClerkSecurity WHERE SecurityLevel = 8"))
            Call New cFunctions().RemoveCacheRec(Nothing)
            Call New cClerk().RemoveCacheRec(Nothing)
            Call New cClerkSecurity().RemoveCacheRec(Nothing)
        End Try
    End Sub

    ''' <summary>A card's tracks typed into the form by the keyboard-wedge reader, as its key presses reach the form.</summary>
    Private Sub Swipe(ByVal objForm As Form, ByVal szTracks As String)
        m_objTill.OnUi(Sub()
                           For Each chKey As Char In szTracks & vbCr
                               GetType(Form).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objForm, {New KeyPressEventArgs(chKey)})
                           Next
                       End Sub, 3000)
    End Sub
End Class
