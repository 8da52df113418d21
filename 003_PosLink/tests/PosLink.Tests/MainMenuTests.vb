Imports CustomControl.Keypad

''' <summary>
''' The main menu: each option, pressed as a main menu options key of a keyboard, reaches its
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

    ''' <summary>
    ''' Clock On/Off for a clerk keyed in: with no time attendance interface the till answers "No Interface Configured" and the
    ''' clerk is not counted as clocked on; with the web server system (a service on 127.0.0.1) the clerk confirms the clock on, and
    ''' then the clock off, and each prints its slip with the clerk's state, the job and the times.
    ''' </summary>
    <Fact>
    Public Sub ClockOnThenOffPrintsTheSlips()
        Day.Seed(m_objTill)
        Dim objPrinter As LoopbackPrinter = Day.Printer()
        m_objTill.AddFunction(cFunctions.FunctionKey.eEmployeeClocking)
        Assert.Equal("No Interface Configured", ClockOnOff(1))
        Assert.False(EposComms.cTAClerkStatus.GetClerkStatus(1).CheckLogon)

        Dim objServer As Net.HttpListener = TimeAttendanceService()
        Try
            WebTimeAttendance(objServer.Prefixes.First())
            Assert.StartsWith("Clock On As Alice" & vbNewLine & "Job Barista", ClockOnOff(1, "OK"))
            Dim szSlip As String = objPrinter.Received("Time On")
            Assert.Contains("Alice Clocked On", szSlip)
            Assert.Contains("Job: Barista", szSlip)
            Assert.Contains("Time On: 01/02/2030 09:15", szSlip)
            Assert.True(EposComms.cTAClerkStatus.GetClerkStatus(1).CheckLogon)

            Assert.Equal("Did You Take A Break During Your Shift ?", ClockOnOff(1, "No"))
            Dim objSummary As frmMsgBox = m_objTill.Dialog(Of frmMsgBox)()
            Assert.Contains("Clock On Time 01/02/2030 09:15", objSummary.Prompt)
            Keys(objSummary, "OK")
            szSlip = objPrinter.Received("Time Off")
            Assert.Contains("Alice Clocked Off", szSlip)
            Assert.Contains("Time  On: 01/02/2030 09:15", szSlip)
            Assert.False(EposComms.cTAClerkStatus.GetClerkStatus(1).CheckLogon)
        Finally
            WebTimeAttendance(String.Empty)
            objServer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A time attendance service that does not answer is a failure: a clerk whose job has a rate is offered the offline clock
    ''' on, and cancelling it shows the error; the clerk is not counted as clocked on.
    ''' </summary>
    <Fact>
    Public Sub ClockOnWithTheServiceDownShowsTheFailure()
        m_objTill.AddFunction(cFunctions.FunctionKey.eEmployeeClocking)
        Dim objClerks As New cClerk
        Assert.True(objClerks.Open("SELECT * FROM Clerks WHERE ClerkID=@p0", False, STAFF))
        objClerks.SetFields("TAJobCodes", "01")
        objClerks.SetFields("JobRate01", 9.5)
        Assert.True(objClerks.Update())
        objClerks.RemoveCacheRec(STAFF)
        objClerks.Close()
        Dim objFree As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        objFree.Start()
        Dim iPort As Integer = CType(objFree.LocalEndpoint, Net.IPEndPoint).Port
        objFree.Stop()
        Try
            WebTimeAttendance("http://127.0.0.1:" & iPort & "/ta/")
            Assert.StartsWith("Failed To Communicate With WebServer", ClockOnOff(STAFF, "Cancel"))
            Dim objError As frmMsgBox = m_objTill.Dialog(Of frmMsgBox)()
            Assert.NotEmpty(objError.Prompt)
            Keys(objError, "OK")
            Assert.False(EposComms.cTAClerkStatus.GetClerkStatus(STAFF).CheckLogon)
        Finally
            WebTimeAttendance(String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' The master till's time attendance system (PosLink): the master answers the clerk's status, then is gone when the clerk
    ''' confirms the clock on; the till says it cannot reach the master and the clerk is not counted as clocked on.
    ''' </summary>
    <Fact>
    Public Sub ClockOnWithTheMasterGoneShowsTheCommsError()
        m_objTill.AddFunction(cFunctions.FunctionKey.eEmployeeClocking)
        Dim objMaster As Net.Sockets.TcpListener = Day.StartService(m_objTill, 99, True)
        cTracking.m_objMasterTerminal = Nothing
        Try
            WebTimeAttendance(String.Empty)
            Assert.True(New cRecordset().Open("UPDATE Interfaces SET Combo1=@p0 WHERE InterfaceType=@p1", False,
                                              CInt(cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem.ePosLink), CInt(cInterfaces.eInterfaceType.eTimeAttendance)))
            Assert.False(Choose(cMainMenuProgOptions.eOptions.ClockOn))
            Keys(m_objTill.Dialog(Of frmClerkEntry)(), "2", "5", "0", "2", "Enter")
            Dim objConfirm As frmMsgBox = m_objTill.Dialog(Of frmMsgBox)()
            Assert.StartsWith("Clock On As", objConfirm.Prompt)
            objMaster.Stop()
            Keys(objConfirm, "OK")
            Dim objError As frmMsgBox = m_objTill.Dialog(Of frmMsgBox)()
            Assert.StartsWith("Comms Error Connecting To", objError.Prompt)
            Keys(objError, "OK")
            Assert.False(EposComms.cTAClerkStatus.GetClerkStatus(STAFF).CheckLogon)
        Finally
            Day.StopService(objMaster, 99)
            cTracking.m_objMasterTerminal = Nothing
            WebTimeAttendance(String.Empty)
        End Try
    End Sub

    ''' <summary>Clock On/Off from the main menu for the clerk numbered lClerk; the prompt of the message box that follows, answered with szKey.</summary>
    Private Function ClockOnOff(ByVal lClerk As Long, Optional ByVal szKey As String = "OK") As String
        Assert.False(Choose(cMainMenuProgOptions.eOptions.ClockOn))
        Dim arrKeys As New List(Of String)
        For Each chDigit As Char In CStr(lClerk)
            arrKeys.Add(chDigit)
        Next
        arrKeys.Add("Enter")
        Keys(m_objTill.Dialog(Of frmClerkEntry)(), arrKeys.ToArray())
        Dim objAnswer As frmMsgBox = m_objTill.Dialog(Of frmMsgBox)()
        Dim szPrompt As String = objAnswer.Prompt
        Keys(objAnswer, szKey)
        Return szPrompt
    End Function

    ''' <summary>
    ''' The web server time attendance system at szURL, slips printed (company and location codes set); with an empty szURL
    ''' no system, as a new till has.
    ''' </summary>
    Private Sub WebTimeAttendance(ByVal szURL As String)
        Dim objOptions As cOptionsRec = cGlobalOptions.GetOption
        objOptions.CompanyCode = If(szURL.Length > 0, "C36", String.Empty)
        objOptions.TALocationCode = objOptions.CompanyCode
        objOptions.SalesPostingServiceURL = szURL
        objOptions.EposDataImportTimeout = If(szURL.Length > 0, 10, 0)
        Dim objRs As New cRecordset
        If objRs.Open("SELECT * FROM Interfaces WHERE InterfaceType=@p0", False, CInt(cInterfaces.eInterfaceType.eTimeAttendance)) AndAlso Not objRs.EOF Then
            objRs.Edit()
        Else
            objRs.AddNew()
            objRs.SetFields("InterfaceType", CInt(cInterfaces.eInterfaceType.eTimeAttendance))
        End If
        objRs.SetFields("Combo1", If(szURL.Length > 0, CInt(cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem.eWebserver), 0))
        objRs.SetFields("Flags1", CInt(cInterfaces.cTimeAttendanceInterface.eTAFlags.ePromptForBillPrint))
        Assert.True(objRs.Update())
        objRs.Close()
    End Sub

    ''' <summary>
    ''' A time attendance web service on 127.0.0.1 (TaLogOnLogOffV2): it keeps whether the clerk is on, offers job 1 Barista, and
    ''' answers a status, a clock on or a clock off with the clerk's state, clocked on at 09:15 on 1 February 2030.
    ''' </summary>
    Private Function TimeAttendanceService() As Net.HttpListener
        Dim bOn As Boolean = False
        Return Day.LoopbackService("ta",
            Function(c, szBody)
                Dim szMode As String = System.Text.RegularExpressions.Regex.Match(szBody, "<eMode>(\w+)</eMode>").Groups(1).Value
                If szMode <> "eStatus" Then bOn = (szMode = "eClockOn")
                Return Day.SoapResponse("TaLogOnLogOffV2", "http://eposdataimport.example/",
                    "<m_eCurrentType>" & If(bOn, "eLogon", "eLogOff") & "</m_eCurrentType><m_dtTimeOn>2030-02-01T09:15:00</m_dtTimeOn>" &
                    "<m_dtTimeOff>2030-02-01T17:30:00</m_dtTimeOff><m_arrJobCodes><cReasonCodesRec><m_lCodeNo>1</m_lCodeNo><m_szDescription>Barista</m_szDescription>" &
                    "</cReasonCodesRec></m_arrJobCodes><m_lClerkID>1</m_lClerkID><m_lJobCode>1</m_lJobCode><m_szJobDescription>Barista</m_szJobDescription>")
            End Function)
    End Function

    <Fact>
    Public Sub ExitAsksBeforeLeaving()
        Assert.False(Choose(cMainMenuProgOptions.eOptions.Exit))
        Keys(m_objTill.Dialog(Of frmClerkOverideEntry)(), "2", "5", "0", "1", "Enter")
        Keys(m_objTill.Dialog(Of frmMsgBox)(), "No")
        m_objTill.OnUi(Sub() Assert.Empty(Application.OpenForms.OfType(Of frmMsgBox)()))
        Assert.False(m_objTill.Form.IsDisposed)
        Assert.Equal(eMode.eSalesMode, m_objTill.Engine.CurrentMode)
    End Sub

    ''' <summary>On a small device with no main menu keyboard, the menu is laid out below the PIN pad, as wide as it.</summary>
    <Fact>
    Public Sub OnASmallDeviceTheMenuSitsBelowThePinPad()
        Dim eOldDevice As mainModule.enumDeviceMode = gblOptions.eDeviceMode
        Dim lOldKeyboard As Long = gblOptions.cThisECR.MainMenuKeyboard
        Dim objPad As Control = m_objTill.Ctl("NumericKeyboard")
        Dim objMenu As Control = m_objTill.Ctl("MenuGrid1")
        Try
            gblOptions.eDeviceMode = mainModule.enumDeviceMode.eSmallDevice
            gblOptions.cThisECR.MainMenuKeyboard = 0
            m_objTill.OnUi(Sub()
                               m_objTill.Engine.CurrentMode = eMode.eMenu
                               m_objTill.Engine.SafeSizeControls()
                           End Sub)
            Assert.Equal(objPad.Width, objMenu.Width)
            Assert.True(objMenu.Top > objPad.Bottom)
        Finally
            gblOptions.eDeviceMode = eOldDevice
            gblOptions.cThisECR.MainMenuKeyboard = lOldKeyboard
            Day.SalesScreen(m_objTill)
        End Try
    End Sub
End Class
