Option Explicit On
Imports System.Threading
Imports System.Runtime.InteropServices
Imports EposDatabase
Imports CustomControl

Partial Public Class frmBase
    Inherits System.Windows.Forms.Form
    Implements SingleInstancing.SingleInstancing.ISingleInstanceEnforcer

    ''' <summary>
    ''' Mirrors the Win32 COPYDATASTRUCT that WM_COPYDATA carries: dwData, cbData, lpData. Keep the
    ''' field order and types as they are, or PtrToStructure reads the wrong bytes.
    ''' </summary>
    Private Structure COPYDATASTRUCT
        Public dwData As IntPtr
        Public cbData As Int32
        Public lpData As IntPtr
    End Structure

    Public Sub New()
        ' Set before InitializeComponent so the language is already in effect while the designer
        ' code runs.
        cUsrTxt.AutoTransLateLang = cUsrTxt.eCountrys.eUK

        ' A failure here is swallowed, and the form carries on with whatever controls were created
        ' before the exception.
        Try
            InitializeComponent()
        Catch ex As Exception
        End Try

        ' At start-up only status bars are left visible. If any control throws, Return ends the
        ' constructor and the remaining controls keep their designer visibility.
        For Each objControl As Control In Me.Controls
            Try
                If objControl.IsDisposed = False Then
                    If Not TypeOf objControl Is CustomControl.StatusBarControl Then
                        objControl.Visible = False
                    Else
                        objControl.Visible = True
                    End If
                End If
            Catch ex As Exception
                ' This leaves the constructor itself, not just the loop.
                Return
            End Try
        Next
    End Sub

    Private Sub HandleCopyDataMsg(ByRef m As Message)
        Dim data As New COPYDATASTRUCT
        Dim data2 As New COPYDATASTRUCT

        ' LParam points at a COPYDATASTRUCT in the sender's memory that is only valid while this
        ' message is being handled, so the payload is copied into a local byte array before any
        ' command runs.
        data2 = CType(Marshal.PtrToStructure(m.LParam, data.GetType), COPYDATASTRUCT)

        data = data2

        If data.cbData > 0 Then
            Dim byteRecieved(data.cbData - 1) As Byte
            Marshal.Copy(data.lpData, byteRecieved, 0, data.cbData)

            ' The payload is decoded as ASCII and split on commas. The first field is the command
            ' and is matched without regard to case. For example, "RECACHE,ITEMS,CLERKS" recaches
            ' the tables named ITEMS and CLERKS.
            Dim returnString As String = (New System.Text.ASCIIEncoding).GetString(byteRecieved)
            If returnString IsNot Nothing Then
                Dim arrParams As String() = Split(returnString, ",")
                Dim szType As String = arrParams(0).ToUpper
                Try
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.Multimedia, "In HandleCopyDataMsg szType: " & szType & " Data: " & returnString)
                Catch
                End Try

                Select Case szType
                    Case "ONSETSESSIONNO"
                        Try
                            If m_ProcessKeys IsNot Nothing Then
                                m_ProcessKeys.OnSetSessionNo()
                            End If
                        Catch
                        End Try
                    Case "REFRESHCONFIG"
                        Try
                            Dim objTerm As New cTerminalConfig
                            If objTerm.Find("", False) Then
                                objTerm.LoadEcrRec(gblOptions.szAppPath, gblOptions.cThisECR)
                            End If
                            objTerm.Close()
                        Catch
                        End Try
                    ' These two commands have no Try of their own. An exception here leaves this
                    ' handler before the result is set and is swallowed by the Try around
                    ' HandleCopyDataMsg in WndProc.
                    Case "READBIOTEMPLATES"
                        cEposEngine.ReadBioTemplates()
                    Case "READBACKGROUNDIMAGES"
                        ReadBackGroundImage()
                    Case "RECACHE"
                        If gblOptions.arrDataBaseTypes Is Nothing = False Then
                            Dim bRecacheAll As Boolean = False

                            ' "RECACHE," splits into {"RECACHE", ""}, so every type is recached. A
                            ' bare "RECACHE" splits into one field only, and because the loop
                            ' below skips index 0 it caches nothing.
                            If arrParams.Length = 2 AndAlso arrParams(1) = String.Empty Then
                                bRecacheAll = True
                            End If

                            If bRecacheAll Then
                                For Each objType As Type In gblOptions.arrDataBaseTypes
                                    Dim objRs As cRecordset

                                    Try
                                        ' A type that cannot be created, or whose instance is not
                                        ' a cRecordset, throws inside the Try and is skipped. The
                                        ' rest of the list is still processed.
                                        objRs = Activator.CreateInstance(objType.UnderlyingSystemType)
                                    Catch ex As Exception
                                        objRs = Nothing
                                    End Try

                                    If objRs Is Nothing = False Then
                                        objRs.Cache()
                                        If m_ProcessKeys IsNot Nothing Then
                                            m_ProcessKeys.CheckForReinits(objRs, Nothing, Nothing)
                                        End If
                                    End If
                                Next
                            Else

                                For Each objType As Type In gblOptions.arrDataBaseTypes
                                    Dim objRs As cRecordset

                                    Try
                                        objRs = Activator.CreateInstance(objType.UnderlyingSystemType)
                                    Catch ex As Exception
                                        objRs = Nothing
                                    End Try

                                    If objRs Is Nothing = False Then
                                        ' Index 0 holds the command name, so only the later fields
                                        ' are compared with TableName. Exit For stops at the first
                                        ' match, so a table listed twice is cached once.
                                        For i As Integer = 0 To arrParams.Length - 1
                                            If i > 0 Then
                                                If arrParams(i).ToUpper = objRs.TableName.ToUpper Then
                                                    objRs.Cache()
                                                    If m_ProcessKeys IsNot Nothing Then
                                                        m_ProcessKeys.CheckForReinits(objRs, Nothing, Nothing)
                                                    End If
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        End If
                    Case "QUIT_APP"
                        ExitApp(True, eExitType.eUnknown, False)
                End Select
                Try
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.Multimedia, "Out HandleCopyDataMsg szType: " & szType)
                Catch
                End Try
            End If

            ' Any non-empty payload gets 1 back, including unknown commands and RECACHE when
            ' arrDataBaseTypes is Nothing. Only an empty payload gets 0.
            m.Result = New IntPtr(1) ' True
        Else
            m.Result = New IntPtr(0)
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        Dim bIgnore As Boolean = False

        ' Listen for operating system messages
        If m_ProcessKeys IsNot Nothing Then
            ' The engine sees every message first. True means the engine consumed it, and then
            ' neither the cases below nor MyBase.WndProc run.
            bIgnore = m_ProcessKeys.WndProc(m)
        End If

        If bIgnore = False Then
            Select Case m.Msg
                Case NativeMethods.WM_POWERBROADCAST
                    Try
                        If m_ProcessKeys IsNot Nothing Then
                            bIgnore = m_ProcessKeys.ShowBatteryIcon
                        End If

                        ' Power notices are handled here and kept from the base form only when
                        ' ShowBatteryIcon is True. Otherwise bIgnore stays False and the base form
                        ' processes them.
                        If bIgnore = True Then
                            HandlePowerMsg(m)
                        End If
                    Catch
                    End Try
                ' bIgnore is left False for this case, so after the handler the message still goes
                ' on to MyBase.WndProc.
                Case NativeMethods.WM_COPYDATA
                    Try
                        HandleCopyDataMsg(m)
                    Catch
                    End Try
                Case &H16 ' WM_ENDSESSION
                    Try
                        If m_ProcessKeys IsNot Nothing Then
                            ' While biometrics are installing, this thread blocks for half a
                            ' second, wParam is zeroed and the base form never sees the message.
                            ' Otherwise the app exits with ePower before 1 is returned. When
                            ' m_ProcessKeys is Nothing, neither happens and the base form handles
                            ' it.
                            If m_ProcessKeys.InstallingBioMetrics = True Then
                                'ignore shutdown or hibernate messages
                                'delay briefly, then tell system to allow hibernate
                                Thread.Sleep(500)
                                m.WParam = New IntPtr(0)
                                bIgnore = True
                            Else
                                Try
                                    ExitApp(False, eExitType.ePower, False)
                                Catch
                                End Try
                                m.Result = New IntPtr(1)
                                bIgnore = True
                            End If
                        End If
                    Catch
                    End Try
                 Case NativeMethods.WM_QUERYENDSESSION
                    ' Windows can send this query more than once, for example when a shutdown is
                    ' cancelled and retried. The flag makes StoreTrackOnExit run at most once per
                    ' process, and only when a transaction is open.
                    If m_bQueryEndSessionDone = False Then
                        m_bQueryEndSessionDone = True
                        If m_ProcessKeys IsNot Nothing AndAlso gblOptions.objCurrentTransaction Is Nothing = False Then
                            Try
                                'store the track on exit not in callback thread
                                m_ProcessKeys.StoreTrackOnExit()
                            Catch ex As Exception
                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.Exceptions, "StoreTrackOnExit Ex: " & ex.Message, 4)
                            End Try
                        End If
                    End If


                    ' Allow form to close
                    m.Result = New IntPtr(1)
                    bIgnore = True
                Case Else

            End Select
        End If

        ' Exceptions thrown by the base window procedure are swallowed, so one bad message cannot
        ' end the message loop.
        If bIgnore = False Then
            Try
                MyBase.WndProc(m)
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Guards the one-time work done on WM_QUERYENDSESSION.
    ''' </summary>
    Private m_bQueryEndSessionDone As Boolean = False

    Private m_lNoActivity As Integer = 0

    Private m_iLicenceHours As Integer = 0

    Private InvokeShowScreenSaver As DelegateShowScreenSaver = New DelegateShowScreenSaver(AddressOf ShowScreenSaver)
    Private InvokeOnKioskSaleComplete As DelegateOnKioskSaleComplete = New DelegateOnKioskSaleComplete(AddressOf OnKioskSaleComplete)
    Private Delegate Sub DelegateOnKioskSaleComplete(e As kioskModeSaleCompleteEventArgs)

    Private m_bRunning As Boolean = True
    Private m_bBackImageVisible As Boolean = True
    Private m_bCursorVisible As Boolean = True

    Private m_objMyComputer As New Microsoft.VisualBasic.Devices.Computer
    Private m_dtNextLicenceCheck As Date = Date.Now
    Private m_dtNextHourCheck As Date = Date.Now
    Private m_objLowThreadPriority As ThreadPriority = ThreadPriority.Lowest
    Private m_eCusrorState As eCursorState = eCursorState.eNormal
    Private m_iLastHourScreenSaverTriggered As Integer = -1


#Region " Safe Show Of Select File"

    Private Class SafeShowSelectFileResult
        Public m_bCancel As Boolean
        Public m_lCodeEntered As Long
        Public m_bNewLicenceEntered As Boolean
        Public m_bFromFile As Boolean
    End Class


#End Region

#Region " Safe Show Of Msg Boxes And Form Create Threads"

    Private Delegate Function DelegateShowMsgBox(szTitle As String, szMessage As String, iTimeOut As Integer, iButtons As Integer) As frmPopupBase.eButtonSelected
    Private Delegate Function DelegateShowMsgBox2(szTitle As String, szMessage As String, iTimeOut As Integer, szButton1Txt As String, szButton2Txt As String, szButton3Txt As String, szButton4Txt As String, eDefaultButton As frmPopupBase.eButtonSelected) As frmPopupBase.eButtonSelected

#End Region

#Region "Safe Dispose Custom Journal And Dispose Touch Bars"


#End Region


#Region " Safe Do Splash Screen Control"


    Private Delegate Sub DelegateClosePrinterForm()
#End Region

#Region " Safe Splash Screen Creation and Closure"


    Private Delegate Sub DelegateSetBackGroundImage(value As Drawing.Image)

#End Region

#Region " Safe Do BringToFront and Invalidate"

#End Region

#Region " Safe Do Main Screen Updates "


#End Region



#Region " Safe Show Screen Saver"

    Private Delegate Sub DelegateShowScreenSaver()


#End Region

#Region " Safe Hide Screen Saver"

    Private Delegate Sub DelegateHideScreenSaver()


#End Region

    ' Operation region from main screen
    Private Sub HandleMenuSelection(ByVal eMenuOption As eNumMainMenuOptions, ByRef objTrans As cTransaction)
        Dim Button As KeyboardControl.cButton = Nothing
        Dim objFunctions As cFunctionsRec = Nothing


        Select Case eMenuOption
            Case eNumMainMenuOptions.eAccessTeamviewer

                m_ProcessKeys.AccessTeamviewer_Function()
            Case eNumMainMenuOptions.eLockTerminal
                objFunctions = New cFunctions().FindFunctionByType(cFunctions.FunctionKey.eLockTerm)

                If objFunctions Is Nothing = False Then
                    ' Each function-key option below builds a throw-away button whose KeyOffset is
                    ' the configured function number, and passes it to HandleKey as if that key
                    ' had been pressed. When no function of that type is configured, the option
                    ' does nothing.
                    Button = New KeyboardControl.cButton(Color.AliceBlue, 1, 1, 1, 1, KeyboardControl.cButton.eKeyBoardType.KeyAction)
                    Button.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.Functions
                    Button.KeyOffset = objFunctions.m_lFunctionNo

                    ' Keyboards and menu mouse input are turned off while the function runs. They
                    ' are turned back on here only when HandleKey reports that no lock happened,
                    ' so after a lock they stay off.
                    m_ProcessKeys.DisableKeyboards()
                    MenuPad.MouseEventsDisabled = True
                    MenuGrid1.MouseEventsDisabled = True

                    Dim objResult As KEYRETURN_STRUCT

                    ' Unlike the other function keys, locking passes String.Empty instead of the
                    ' numeric keyboard's quantity text.
                    objResult = m_ProcessKeys.HandleKey(CustomJournal1, objTrans, Button, False, Nothing, False, String.Empty, String.Empty, cKeyboardWedge.ReaderTypes.Unknown, False, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, gblOptions.objCurrentClerk, gblOptions.cThisECR)
                    If objResult.bLockTerminalOccured = False Then
                        m_ProcessKeys.EnableKeyboards()
                        MenuPad.MouseEventsDisabled = False
                        MenuGrid1.MouseEventsDisabled = False
                    End If


                End If

            Case eNumMainMenuOptions.eClockOn

                objFunctions = New cFunctions().FindFunctionByType(cFunctions.FunctionKey.eEmployeeClocking)
                If objFunctions Is Nothing = False Then
                    Button = New KeyboardControl.cButton(Color.AliceBlue, 1, 1, 1, 1, KeyboardControl.cButton.eKeyBoardType.KeyAction)

                    Button.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.Functions
                    Button.KeyOffset = objFunctions.m_lFunctionNo

                    m_ProcessKeys.DisableKeyboards()
                    MenuPad.MouseEventsDisabled = True
                    MenuGrid1.MouseEventsDisabled = True

                    Dim objResult As KEYRETURN_STRUCT

                    objResult = m_ProcessKeys.HandleKey(CustomJournal1, objTrans, Button, False, Nothing, False, NumericKeyboard.QtyText, String.Empty, cKeyboardWedge.ReaderTypes.Unknown, False, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, gblOptions.objCurrentClerk, gblOptions.cThisECR)
                    If objResult.bLockTerminalOccured = False Then
                        m_ProcessKeys.EnableKeyboards()
                        MenuPad.MouseEventsDisabled = False
                        MenuGrid1.MouseEventsDisabled = False
                    End If
                End If

            Case eNumMainMenuOptions.eSalesMode
                Dim bShowTablePlan As Boolean = False
                Dim iLevel As Integer

                iLevel = gblOptions.cThisECR.DefaultFloorPlanLevel

                If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.eKioskMode Then
                    Dim lClerkNo As Long = -1

                    If gblOptions.objCurrentClerk Is Nothing = False Then
                        lClerkNo = gblOptions.objCurrentClerk.ClerkID
                    End If

                    ' In kiosk mode the kiosk clerk 999999998 is logged on unless it already is.
                    ' With no clerk at all, lClerkNo stays -1 and the logon is tried.
                    If lClerkNo <> 999999998 Then
                        'its Kiosk logon 
                        If m_ProcessKeys.LogonLogoffCommand(CustomJournal1, 999999998, cClerkrec.eLogonType.eKiosk, False, False, True, True, True, False, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, gblOptions.objCurrentClerk, objTrans, "HandleMenuSelection", gblOptions.cThisECR, False) = True Then
                            SafeShowMsgBox("Kiosk", "Switched To Kiosk Clerk", 10, 1)
                        Else

                            SafeShowMsgBox("Kiosk Error", "Failed To Switch To Kiosk Clerk", 10, 1)
                        End If
                    End If
                Else

                    ' Precedence for showing the table plan: first the terminal flag with a
                    ' positive default level. Then, unless DisableClerkLogonLoadsTablePlan is set,
                    ' the clerk's floor plan replaces the level. If the plan is still not chosen,
                    ' the terminal's ClerkLogonLoadsTablePlan setting decides, falling back to the
                    ' clerk's own setting. For example, default level 0, clerk floor plan 3 and
                    ' eClerkLogonLoadsTablePlan show level 3.
                    If gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.ClerkLogonLoadsTablePlan) = True AndAlso gblOptions.cThisECR.DefaultFloorPlanLevel > 0 Then
                        iLevel = gblOptions.cThisECR.DefaultFloorPlanLevel
                        bShowTablePlan = True
                    End If


                    If gblOptions.objClerkSecurity Is Nothing = False Then
                        If gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.DisableClerkLogonLoadsTablePlan) = False Then
                            If gblOptions.objClerkSecurity.m_lFloorPlan > 0 Then
                                iLevel = gblOptions.objClerkSecurity.m_lFloorPlan
                            End If

                            If bShowTablePlan = False Then

                                Select Case gblOptions.cThisECR.ClerkLogonLoadsTablePlan
                                    Case cECRRec.eClerkLogonLoadsTablePlan.eClerkLogonLoadsTablePlan
                                        bShowTablePlan = True
                                    Case cECRRec.eClerkLogonLoadsTablePlan.eClerkLogonLoadsMenu
                                        bShowTablePlan = False
                                    Case Else
                                        bShowTablePlan = gblOptions.objClerkSecurity.m_bClerkLogonLoadsTablePlan
                                End Select

                            End If
                        End If
                    End If

                    If bShowTablePlan = True Then
                        ' With no usable level, the lowest LevelNo among the table plan heads is
                        ' taken and written back to DefaultFloorPlanLevel, so later entries start
                        ' from it. If that is still below 1, the sales screen is shown instead.
                        If iLevel < 1 Then
                            iLevel = CInt((New cTablePlanHead).MinNo("LevelNo", ""))

                            gblOptions.cThisECR.DefaultFloorPlanLevel = iLevel


                            If iLevel < 1 Then
                                bShowTablePlan = False
                            End If
                        End If
                    End If
                End If

                m_ProcessKeys.RearMessageSignOn(gblOptions.objCurrentClerk, objTrans, gblOptions.objRearDisplay)

                m_ProcessKeys.OnAfterMainMenuMode(eMode.eSalesMode, objTrans)

                ' Both branches lay out with eMenu. Only CurrentMode differs, and the table plan
                ' level must be set before it.
                If bShowTablePlan Then
                    TablePlan1.CurrentLevel = iLevel
                    m_ProcessKeys.CurrentMode = eMode.eTablePlan
                    m_ProcessKeys.SafeDoLayout(eMode.eMenu, objTrans)
                Else
                    m_ProcessKeys.CurrentMode = eMode.eSalesMode
                    m_ProcessKeys.SafeDoLayout(eMode.eMenu, objTrans)
                End If
            Case eNumMainMenuOptions.eReports
                m_ProcessKeys.ShowLoggedOffMessage(gblOptions.objRearDisplay)
                m_ProcessKeys.CurrentMode = eMode.eReportMode

                m_ProcessKeys.SafeDoLayout(eMode.eMenu, objTrans)
            Case eNumMainMenuOptions.eProgramming
                If m_ProcessKeys.MenuSecurityCheck(gblOptions.objCurrentClerk, eMenuOption, False, Nothing) Then
                    m_ProcessKeys.ShowLoggedOffMessage(gblOptions.objRearDisplay)
                    m_ProcessKeys.CurrentMode = eMode.eProgramMode
                    m_ProcessKeys.SafeDoLayout(eMode.eMenu, objTrans)
                End If
            Case eNumMainMenuOptions.eExit
                If m_ProcessKeys.MenuSecurityCheck(gblOptions.objCurrentClerk, eMenuOption, False, Nothing) Then
                    ' The exit runs only when eButton1 is chosen. Any other result leaves the app
                    ' running.
                    If SafeShowMsgBox("Exit PosLink", "Are You Sure You Want To Exit PosLink ?", 30, 2) = frmPopupBase.eButtonSelected.eButton1 Then
                        ExitApp(True, eExitType.eUser, False)
                    End If
                End If
            Case eNumMainMenuOptions.eRemoteSupport
                objFunctions = New cFunctions().FindFunctionByType(cFunctions.FunctionKey.eRemoteSupport)

                If objFunctions Is Nothing = False Then
                    Button = New KeyboardControl.cButton(Color.AliceBlue, 1, 1, 1, 1, KeyboardControl.cButton.eKeyBoardType.KeyAction)
                    Button.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.Functions
                    Button.KeyOffset = objFunctions.m_lFunctionNo

                    m_ProcessKeys.DisableKeyboards()
                    MenuPad.MouseEventsDisabled = True
                    MenuGrid1.MouseEventsDisabled = True

                    Dim objResult As KEYRETURN_STRUCT

                    objResult = m_ProcessKeys.HandleKey(CustomJournal1, objTrans, Button, False, Nothing, False, NumericKeyboard.QtyText, String.Empty, cKeyboardWedge.ReaderTypes.Unknown, False, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, gblOptions.objCurrentClerk, gblOptions.cThisECR)
                    If objResult.bLockTerminalOccured = False Then
                        m_ProcessKeys.EnableKeyboards()
                        MenuPad.MouseEventsDisabled = False
                        MenuGrid1.MouseEventsDisabled = False
                    End If
                End If

            Case eNumMainMenuOptions.eBreakInOut
                objFunctions = New cFunctions().FindFunctionByType(cFunctions.FunctionKey.eBreakInOut)

                If objFunctions Is Nothing = False Then
                    Button = New KeyboardControl.cButton(Color.AliceBlue, 1, 1, 1, 1, KeyboardControl.cButton.eKeyBoardType.KeyAction)

                    Button.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.Functions
                    Button.KeyOffset = objFunctions.m_lFunctionNo

                    m_ProcessKeys.DisableKeyboards()
                    MenuPad.MouseEventsDisabled = True
                    MenuGrid1.MouseEventsDisabled = True

                    Dim objResult As KEYRETURN_STRUCT

                    objResult = m_ProcessKeys.HandleKey(CustomJournal1, objTrans, Button, False, Nothing, False, NumericKeyboard.QtyText, String.Empty, cKeyboardWedge.ReaderTypes.Unknown, False, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, gblOptions.objCurrentClerk, gblOptions.cThisECR)
                    If objResult.bLockTerminalOccured = False Then
                        m_ProcessKeys.EnableKeyboards()
                        MenuPad.MouseEventsDisabled = False
                        MenuGrid1.MouseEventsDisabled = False
                    End If
                End If
            Case eNumMainMenuOptions.eShutdown
                m_ProcessKeys.ShutDownPC(CustomJournal1, objTrans, True, New PosLinkKeyEventArgs, Nothing, gblOptions.objCurrentClerk, False, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, gblOptions.cThisECR)
            Case eNumMainMenuOptions.eSupportBox
                Dim arrItemList As New ArrayList
                Dim frmNotes As frmPluNotes = New frmPluNotes(False, Nothing, True)

                frmNotes.LoadSupportDialog(Me)
                ' The notes form is disposed as soon as LoadSupportDialog returns.
                frmNotes.Dispose()
        End Select
        Return

    End Sub
    ' Operation region from Touch Pad
    Private Sub MenuPad_OnButton(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles MenuPad.OnButton

        Dim eButtonSelected As eNumMainMenuOptions = eNumMainMenuOptions.eNONE

        Try
            ' ItemData that cannot be converted becomes eNONE, which matches no case in
            ' HandleMenuSelection, so nothing runs.
            eButtonSelected = CType(e.ItemData, eNumMainMenuOptions)

        Catch ex As Exception
            eButtonSelected = eNumMainMenuOptions.eNONE
        End Try

        ResetActivity()

        ' Events from the pad are off while the option runs, so presses made during a long action
        ' cannot start a second one. They are turned back on only after HandleMenuSelection
        ' returns.
        CType(sender, CustomControl.Keypad).EnableRaisingEvents = False

        HandleMenuSelection(eButtonSelected, gblOptions.objCurrentTransaction)

        CType(sender, CustomControl.Keypad).EnableRaisingEvents = True
    End Sub


    ' Handle the double click on the app
    Private Sub ModeDoubleClick(ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' ShowCursor(1) raises the Win32 display count by one. The cursor appears only once
            ' that count is 0 or more, so it may take several right double-clicks to show it.
            NativeMethods.ShowCursor(1)
        End If
    End Sub
    Private Sub frmBase_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDoubleClick
        ModeDoubleClick(e)
    End Sub

    Private Sub frmBase_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Resize can fire while the form is still being built, before the engine exists.
        If m_ProcessKeys Is Nothing = False Then
            m_ProcessKeys.SafeSizeControls()
        End If
    End Sub

    ' Handle the screen saver mouse down event
    Private Sub ScreenSaver1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ScreenSaver1.MouseDown
        HideScreenSaver()
    End Sub

    ' Handle the screen saver time out event anyways hide the screen saver
    Private Sub ScreenSaver1_OnTimeOut() Handles ScreenSaver1.OnTimeOut
        HideScreenSaver()
    End Sub
    Private Sub ScreenSaver1_OnTimeOut(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub
    Private Sub m_ProcessKeys_OnkioskModeSaleComplete(ByVal sender As Object, ByVal e As kioskModeSaleCompleteEventArgs) Handles m_ProcessKeys.OnkioskModeSaleComplete
        OnKioskSaleComplete(e)
    End Sub

    Private Sub frmBase_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ResetActivity()
    End Sub

    Private Sub m_objSrv_ServiceStateChanged(ByVal sender As Object, szState As String) Handles m_objSrv.ServiceStateChanged

        ' The service's state text is passed straight to the splash screen.
        UpdateSplashText(szState, False)

    End Sub
End Class
