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
        If New cClerk().FindClerkBySignOnCode(MANAGER) IsNot Nothing Then Return
        Dim objSecurity As New cClerkSecurity
        For Each arrRow As Long() In {New Long() {MANAGER, 2 + 8}, New Long() {STAFF, 0}}
            objSecurity.AddNew()
            objSecurity.Fields("SecurityLevel") = arrRow(0)
            objSecurity.Fields("Flags1") = arrRow(1)
            objSecurity.Update()
        Next
        objSecurity.Cache()
        objSecurity.Close()
        Dim objClerks As New cClerk
        For Each lClerk As Long In {MANAGER, STAFF}
            objClerks.AddNew()
            objClerks.Fields("ClerkID") = lClerk
            objClerks.Fields("Description") = "Clerk " & lClerk
            objClerks.Fields("SecurityLevel") = lClerk
            objClerks.Fields("SignOnCode") = lClerk
            objClerks.Update()
        Next
        objClerks.Cache()
        objClerks.Close()
    End Sub

    ''' <summary>Presses the main menu options key; False while a dialog it opened waits.</summary>
    Private Function Choose(ByVal eOption As cMainMenuProgOptions.eOptions) As Boolean
        Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.MainMenuOptions, .KeyOffset = eOption}
        Return m_objTill.Press(m_objTill.Ctl("MainKeyboard"), objKey, 3000)
    End Function

    ''' <summary>Presses the keys of the dialog's keypad named by their texts, and waits for the dialog to close.</summary>
    Private Sub Keys(ByVal objDialog As Form, ByVal ParamArray arrTexts() As String)
        Dim objPad As Keypad = CType(objDialog.Controls.Find("KeyPadControl1", True)(0), Keypad)
        For Each szText As String In arrTexts
            Dim objKey As Keypadkey = objPad.GetKeys().Values.Cast(Of Keypadkey)().First(Function(k) k.Text = szText)
            m_objTill.Press(objPad, objKey, 3000)
        Next
        m_objTill.Closed(objDialog)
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
