Imports CustomControl.Keypad

''' <summary>
''' Job 2, the main menu: each option, pressed as a main menu options key of a keyboard, reaches its
''' mode or action (the engine raises OnMainMenuSelection, the form runs HandleMenuSelection).
''' </summary>
<Collection("Till")>
Public Class MainMenuTests
    Private Const MANAGER As Long = 2501, STAFF As Long = 2502
    Private ReadOnly m_objTill As TillFixture

    ''' <summary>Two clerks: the manager's level may program and exit (Flags1 bits 2 and 4), the staff's may not.</summary>
    Public Sub New(ByVal objTill As TillFixture)
        m_objTill = objTill
        m_objTill.AddClerk(MANAGER, 2 + 8)
        m_objTill.AddClerk(STAFF, 0)
    End Sub

    ''' <summary>Presses the main menu options key; False while a dialog it opened waits.</summary>
    Private Function Choose(ByVal eOption As cMainMenuProgOptions.eOptions) As Boolean
        Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.MainMenuOptions, .KeyOffset = eOption}
        Return m_objTill.Press(m_objTill.Ctl("MainKeyboard"), objKey, 3000)
    End Function

    ''' <summary>Presses the keys named by their texts on the keypad of objParent; a dialog is then waited for to close.</summary>
    Private Sub Keys(ByVal objParent As Control, ByVal ParamArray arrTexts() As String)
        Dim objPad As Keypad = objParent.Controls.OfType(Of Keypad)().First()
        For Each szText As String In arrTexts
            m_objTill.Press(objPad, objPad.GetKeys().Values.Cast(Of Keypadkey)().First(Function(k) k.Text = szText), 3000)
        Next
        If TypeOf objParent Is Form Then m_objTill.Closed(CType(objParent, Form))
    End Sub

    <Fact>
    Public Sub SalesAndReportsReachTheirModes()
        Assert.True(Choose(cMainMenuProgOptions.eOptions.ReportsMode))
        Assert.Equal(eMode.eReportMode, m_objTill.Engine.CurrentMode)
        Assert.True(Choose(cMainMenuProgOptions.eOptions.SalesMode))
        Assert.Equal(eMode.eSalesMode, m_objTill.Engine.CurrentMode)
    End Sub

    <Fact>
    Public Sub ProgrammingTakesAClerkAllowedToProgram()
        Assert.False(Choose(cMainMenuProgOptions.eOptions.Programming))
        Keys(m_objTill.Dialog(Of frmClerkOverideEntry)(), "2", "5", "0", "2", "Enter")
        Assert.Equal(eMode.eSalesMode, m_objTill.Engine.CurrentMode)
        Assert.False(Choose(cMainMenuProgOptions.eOptions.Programming))
        Keys(m_objTill.Dialog(Of frmClerkOverideEntry)(), "2", "5", "0", "1", "Enter")
        Assert.Equal(eMode.eProgramMode, m_objTill.Engine.CurrentMode)
        Choose(cMainMenuProgOptions.eOptions.SalesMode)
    End Sub

    ' Signed off, the clerk (ClerkID -1) keeps no rights: Program Mode asks for a clerk, the staff's is refused, the manager's enters.
    <Fact>
    Public Sub AfterSignOffProgrammingAsksForAClerk()
        Day.SignedOn(m_objTill)
        ' The sale kept at sign-off holds a tea, so the next sign-on (Day.SignedOn) pays it off.
        Day.Press(m_objTill, "MainKeyboard", "Tea")
        Day.Press(m_objTill, "FunctionBar", "Clerk Logon")
        Assert.Equal(-1L, gblOptions.objCurrentClerk.ClerkID)
        Assert.False(Choose(cMainMenuProgOptions.eOptions.Programming))
        Keys(m_objTill.Dialog(Of frmClerkOverideEntry)(), "2", "5", "0", "2", "Enter")
        Assert.NotEqual(eMode.eProgramMode, m_objTill.Engine.CurrentMode)
        Assert.False(Choose(cMainMenuProgOptions.eOptions.Programming))
        Keys(m_objTill.Dialog(Of frmClerkOverideEntry)(), "2", "5", "0", "1", "Enter")
        Assert.Equal(eMode.eProgramMode, m_objTill.Engine.CurrentMode)
        Choose(cMainMenuProgOptions.eOptions.SalesMode)
    End Sub

    <Fact>
    Public Sub LockHoldsTheTillUntilItsCodeIsKeyed()
        m_objTill.AddFunction(cFunctions.FunctionKey.eLockTerm, "2525")
        Assert.True(Choose(cMainMenuProgOptions.eOptions.Lock))
        Dim objLock As TerminalLock = CType(m_objTill.Ctl("TerminalLock1"), TerminalLock)
        Assert.True(objLock.TerminalLocked AndAlso objLock.Visible)
        Keys(objLock, "2", "5", "2", "5", "Enter")
        Assert.False(objLock.TerminalLocked)
    End Sub

    <Fact>
    Public Sub ClockOnOffTakesTheClerkAndAnswers()
        m_objTill.AddFunction(cFunctions.FunctionKey.eEmployeeClocking)
        Assert.False(Choose(cMainMenuProgOptions.eOptions.ClockOn))
        Keys(m_objTill.Dialog(Of frmClerkEntry)(), "2", "5", "0", "2", "Enter")
        ' A new till has no time attendance system to clock on with.
        Dim objAnswer As frmMsgBox = m_objTill.Dialog(Of frmMsgBox)()
        Assert.Equal("No Interface Configured", objAnswer.Prompt)
        Keys(objAnswer, "OK")
    End Sub

    <Fact>
    Public Sub ExitAsksBeforeLeaving()
        Assert.False(Choose(cMainMenuProgOptions.eOptions.Exit))
        Keys(m_objTill.Dialog(Of frmClerkOverideEntry)(), "2", "5", "0", "1", "Enter")
        Keys(m_objTill.Dialog(Of frmMsgBox)(), "No")
        Assert.Empty(Application.OpenForms.OfType(Of frmMsgBox)())
        Assert.False(m_objTill.Form.IsDisposed)
        Assert.Equal(eMode.eSalesMode, m_objTill.Engine.CurrentMode)
    End Sub
End Class
