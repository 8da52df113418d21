' Defines the delegate types that fix the signatures of the engine's events and of many engine
' methods, plus three small nested helper classes. SetMasterSalesItemEnabled stores its arguments
' when built, and Start passes them to a cTracking call on a new thread. It does this only when
' the terminal is not the master. TotalForType and DifferenceResult are plain field holders, and
' their numeric values start at zero.
Option Explicit On

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' The public handler types follow the usual (sender, e) event pattern. Only the main menu
    ''' selection and kiosk sale complete handlers carry their own argument types, and the rest take
    ''' a plain System.EventArgs.
    ''' </summary>
    Public Delegate Sub OnMainMenuSelectionEventHandler(ByVal sender As Object, ByVal e As MainMenuSelectionEventArgs)
    Public Delegate Sub InitEftDevicesEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub TerminalConfigChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub ReadBackGroundImagesEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub OnkioskModeSaleCompleteEventHandler(ByVal sender As Object, ByVal e As kioskModeSaleCompleteEventArgs)
    Public Delegate Sub OnExitAppEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Several parameters are ByRef, so a method called through this delegate can replace the
    ''' journal, rear form, clerk or transaction object held by the caller. The result comes back as
    ''' a KEYRETURN_STRUCT, like the key functions in the diner payments code.
    ''' </summary>
    Private Delegate Function DelegateUpdateSoftware(ByRef objJournal As CustomControl.CustomJournal, ByVal eUpdateMethod As frmUpdatePos.eNumUpdateMethod, ByVal bCheckForOpenTracks As Boolean, ByVal szUpdateToVersion As String, ByRef objRearform As CustomControl.frmRearScreen, ByVal bUnattended As Boolean, ByVal bRepatch As Boolean, ByRef objRearDisplay As EposDatabase.cRearDisplay, ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, ByRef objCCTVDevice As EposDatabase.cCCTVDevice, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objTrans As EposDatabase.cTransaction, ByVal bBeta As Boolean, ByVal eFrameWork As EposDatabase.cECRRec.SoftwareFrameWorkTypes) As KEYRETURN_STRUCT
    ''' <summary>
    ''' The clerk is passed ByVal but the transaction ByRef, so only the transaction reference can
    ''' be swapped by the target method.
    ''' </summary>
    Private Delegate Function DelegateClerkSecurityOverride(ByVal objCurrentClerk As EposDatabase.cClerkRec, ByVal szDialogPrompt As String, ByVal bUnattended As Boolean, ByRef objTrans As EposDatabase.cTransaction, ByVal bShowPreWarningDialog As Boolean) As cClerkSecurityOverrideResult
    Private Delegate Sub DelegateDoLayout(ByVal eLastMode As EngineEnums.eMode, ByRef objTrans As EposDatabase.cTransaction)
    Private Delegate Sub DelegateGetNetworkInfo()
    Private Delegate Sub DelegateShowSuspended()
    Private Delegate Sub DelegateInitStatusBars(ByVal bSetSignOn As Boolean, ByVal bInvalidate As Boolean)
    Private Delegate Sub DelegateInitStockNetConnection()
    Private Delegate Sub DelegateInitCCTVDevice(ByRef objBaseForm As Windows.Forms.Form)
    Private Delegate Sub DelegateInitNewMenuPad()
    Private Delegate Sub DelegateInitMenuPad()
    Private Delegate Sub DelegateInitMainMenuKeyboard(ByVal bForceRefresh As Boolean)
    Private Delegate Sub DelegateInitRearDisplay(ByRef objLabel As Windows.Forms.Label, ByRef objBaseForm As System.Windows.Forms.Form, ByVal bFromBoot As Boolean)
    ''' <summary>
    ''' Collection here is the Visual Basic Collection type, which is indexed from 1, as the
    ''' reservation code relies on for its own collections.
    ''' </summary>
    Private Delegate Sub DelegateInitTableStatusControl(ByVal objCollTracks As Collection, ByVal objResult As cTracking.cTrackMasterResult)
    Private Delegate Sub DelegateInitTablePlan(ByRef objLabel As Windows.Forms.Label)
    Private Delegate Sub DelegateSelectDefaultSeatingArea()
    Private Delegate Sub DelegateRestoreProgram(ByVal szFileName As String, ByRef objTrans As EposDatabase.cTransaction, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs)
    Private Delegate Sub DelegateProgramReport()
    Private Delegate Sub DelegateShowWaitDrawerClosed(ByVal szAppPath As String, ByVal objRearDisplay As EposDatabase.cRearDisplay, ByVal szChangeSymbol As String, ByVal dActualChange As Double, ByVal objThisECR As EposDatabase.cECRRec, ByVal objCurrentClerk As EposDatabase.cClerkRec, ByVal iSessionNo As Integer)
    Private Delegate Sub DelegateCheckPullProgram()
    ''' <summary>
    ''' The four status bar delegates all take a pane from StatusBarControl.eStatusTypes. The
    ''' network variant passes an eNetStatus value instead of message text.
    ''' </summary>
    Private Delegate Sub DelegateStatusBarTopText(ByVal iPane As CustomControl.StatusBarControl.eStatusTypes, ByVal szMessage As String)
    Private Delegate Sub DelegateStatusBarBottomText(ByVal iPane As CustomControl.StatusBarControl.eStatusTypes, ByVal szMessage As String)
    Private Delegate Sub DelegateStatusBarNetworkComms(ByVal iPane As CustomControl.StatusBarControl.eStatusTypes, ByVal eStat As EngineEnums.eNetStatus)
    Private Delegate Sub DelegateStatusBarAltBottomText(ByVal iPane As CustomControl.StatusBarControl.eStatusTypes, ByVal szMessage As String)
    ''' <summary>
    ''' DelegateOpenBioMetrics and DelegateRestartBioMetrics have identical signatures but are
    ''' distinct types, so an instance of one cannot be assigned to a variable of the other without
    ''' a conversion.
    ''' </summary>
    Private Delegate Function DelegateOpenBioMetrics(ByVal bCheckForOldFiles As Boolean, ByRef objLabel As System.Windows.Forms.Label) As cBioMetric.cBioMetricResult
    Private Delegate Function DelegateRestartBioMetrics(ByVal bCheckForOldFiles As Boolean, ByRef objLabel As System.Windows.Forms.Label) As cBioMetric.cBioMetricResult
    Private Delegate Sub DelegateShowWebOrdersAtTable()
    Private Delegate Sub DelegateSafeEnableKeyboards()
    Private Delegate Sub DelegateSafeDisableKeyboards()
    ''' <summary>
    ''' Popup delegates return the eButtonSelected value, which tells the caller which button was
    ''' pressed.
    ''' </summary>
    Private Delegate Function DelegateShowNewOrdersArrive(ByVal szTitle As String, ByVal szMessage As String) As frmPopupBase.eButtonSelected
    Private Delegate Sub DelegateSizeControls()
    Private Delegate Sub DelegateSetBackgroundImage(ByVal value As System.Drawing.Image)
    Private Delegate Sub DelegateSetFocus()
    ''' <summary>
    ''' The status bar control is passed ByRef along with the pane, bitmap and flash flag, so the
    ''' target method may replace the caller's reference.
    ''' </summary>
    Private Delegate Sub DelegateUpDateStatusBitmap(ByVal ePane As CustomControl.StatusBarControl.eStatusTypes, ByVal objBitMap As System.Drawing.Bitmap, ByVal bFlashImage As Boolean, ByRef objStatusBar As CustomControl.StatusBarControl)
    Private Delegate Function DelegateSafeShowDataBaseError(ByVal szError As String) As frmPopupBase.eButtonSelected
    Private Delegate Function DelegateDisplayReservationError(ByVal objRes As cResTableInterface.cResult, ByVal bPrevCheck As Boolean, ByVal bUnattended As Boolean) As frmPopupBase.eButtonSelected
    ''' <summary>
    ''' lLevel is a Visual Basic Long, which is 64 bits, while iPageNo is a 32-bit Integer.
    ''' </summary>
    Private Delegate Sub DelegateInitKeyboard(ByVal lLevel As Long, ByVal bForceRefresh As Boolean, ByVal bAddToHistoryList As Boolean, ByVal bSpeak As Boolean, ByRef objTrans As EposDatabase.cTransaction, ByVal iPageNo As Integer)
    Private Delegate Sub DelegateInitReportsKeyboard(ByVal bForceRefresh As Boolean)
    Private Delegate Sub DelegateInitProgramKeyboard(ByVal bForceRefresh As Boolean)
    Private Delegate Sub DelegateInitKeyboardGroupsKeyboard(ByVal lKeyboardGroup As Long, ByVal bForceRefresh As Boolean, ByVal bAddToHistoryList As Boolean, ByVal bSpeak As Boolean, ByRef objTrans As EposDatabase.cTransaction)
    Private Delegate Sub DelegateInitMasterTerminal(ByVal bWantNoMasterMessage As Boolean)
    ''' <summary>
    ''' The packet buffer is ByRef, so the target method can replace the caller's buffer object.
    ''' </summary>
    Private Delegate Sub DelegateHandleSimTrans(ByRef objPacket As EposComms.cUDPDataBuffer2)

    ''' <summary>
    ''' Unlike DelegateInitFunctionBar, the push-key variant below also takes a key type and a
    ''' 64-bit key offset.
    ''' </summary>
    Private Delegate Sub DelegateInitFunctionBar(ByVal eBarType As EposDatabase.cFunctionBarDet.eFunctionBarTypes,
                                                 ByVal bForceRefresh As Boolean, ByRef objTrans As EposDatabase.cTransaction, ByVal bNeedExitMode As Boolean)

    Private Delegate Sub DelegateInitFunctionBarWithPushKey(ByVal eBarType As EposDatabase.cFunctionBarDet.eFunctionBarTypes, ByVal bForceRefresh As Boolean,
                                                            ByVal ePushKeyType As CustomControl.KeyboardControl.cButton.enumKeyTypes, ByVal lPushKeyOffset As Long,
                                                            ByRef objTrans As EposDatabase.cTransaction, ByVal bNeedExitMode As Boolean)

    ''' <summary>
    ''' The adjustment rewards, employee rewards and payment keyboard delegates share one parameter
    ''' list, but as separate types they are not interchangeable.
    ''' </summary>
    Private Delegate Sub DelegateInitAdjustmentRewardsKeyboard(ByRef objJournal As CustomControl.CustomJournal, ByVal bForceRefresh As Boolean, ByVal bUseConfigPage As Boolean, ByRef objTrans As EposDatabase.cTransaction)
    Private Delegate Sub DelegateInitEmployeeRewardsKeyboard(ByRef objJournal As CustomControl.CustomJournal, ByVal bForceRefresh As Boolean, ByVal bUseConfigPage As Boolean, ByRef objTrans As EposDatabase.cTransaction)
    Private Delegate Sub DelegateInitPaymentKeyboard(ByRef objJournal As CustomControl.CustomJournal, ByVal bForceRefresh As Boolean, ByVal bUseConfigPage As Boolean, ByRef objTrans As EposDatabase.cTransaction)
    Private Delegate Function DelegateLogonLogoff(ByRef objJournal As CustomControl.CustomJournal, ByVal szText As String, ByVal eType As EposDatabase.cClerkRec.eLogonType, ByVal bCheckCompulsions As Boolean, ByVal bFromSignOnCheck As Boolean, ByVal bShowCantConnectError As Boolean, ByVal bIgnoreRevertBacktoMenuCheck As Boolean, ByVal bIgnoreClerkRestrictions As Boolean, ByRef objRearForm As CustomControl.frmRearScreen, ByVal bUnattended As Boolean, ByRef objRearDisplay As EposDatabase.cRearDisplay, ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, ByRef objCCTVDevice As EposDatabase.cCCTVDevice, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objCurrentTrans As EposDatabase.cTransaction, ByVal szFromFunc As String, ByVal objThisEcr As EposDatabase.cECRRec, ByVal bFromInactiveTimer As Boolean) As Boolean
    ''' <summary>
    ''' This matches DelegateLogonLogoff except that it has no rear form parameter and names the
    ''' transaction objTrans, so methods bound to the two differ in argument count.
    ''' </summary>
    Private Delegate Function DelegateLogonLogoffCommand(ByRef objJournal As CustomControl.CustomJournal, ByVal szText As String, ByVal eType As EposDatabase.cClerkRec.eLogonType, ByVal bCheckCompulsions As Boolean, ByVal bFromSignOnCheck As Boolean, ByVal bShowCantConnectError As Boolean, ByVal bIgnoreRevertBacktoMenuCheck As Boolean, ByVal bIgnoreClerkRestrictions As Boolean, ByVal bUnattended As Boolean, ByRef objRearDisplay As EposDatabase.cRearDisplay, ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, ByRef objCCTVDevice As EposDatabase.cCCTVDevice, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objTrans As EposDatabase.cTransaction, ByVal szFromFunc As String, ByVal objThisEcr As EposDatabase.cECRRec, ByVal bFromInactiveTimer As Boolean) As Boolean
    Private Delegate Sub DelegateInitQuickServiceKeyboard()
    Private Delegate Sub DelegateSafeInitMenuPadLayoutFonts()
    Private Delegate Sub DelegateSafeInitNewMenuPadLayoutFonts()
    Private Delegate Sub DelegateSafeInitStatusBarBottomLayoutFonts()
    Private Delegate Sub DelegateSafeInitStatusBarTopLayoutFonts()
    Private Delegate Sub DelegateSafeInitKeypadLayoutFonts()
    Private Delegate Sub DelegateSafeInitTablePlanLayoutFonts()
    Private Delegate Sub DelegateSafeShowMenuPadButtons()
    Private Delegate Sub DelegateSafeShowNewMenuPadButtons()
    Private Delegate Sub DelegateInitRearScreen(ByRef objLabel As System.Windows.Forms.Label)
    Private Delegate Function DelegateShowBarCodeNotFound(ByVal szMessage As String) As frmPopupBase.eButtonSelected
    Private Delegate Sub DelegateSafeInitBaseFormLayoutFonts()
    Private Delegate Sub DelegateSafeCloseKeyboardDevice()

    ''' <summary>
    ''' Opening returns a cOpenPortsResult for the caller to inspect, while the close delegate above
    ''' returns nothing.
    ''' </summary>
    Private Delegate Function DelegateSafeOpenKeyboardDevice() As cKeyboardInput.cOpenPortsResult
    Private Delegate Function DelegateInstallDemoProgram(ByVal objBase As frmBase) As Boolean
    ''' <summary>
    ''' eLog selects the cLog.eLogType used for this call, and the outcome comes back as a
    ''' cInitNetworkCardResult.
    ''' </summary>
    Private Delegate Function DelegateInitNetworkCard(ByVal bFromBoot As Boolean, ByVal bShowMsg As Boolean, ByVal eLog As EposDatabase.cLog.eLogType) As cInitNetworkCardResult
    Private Delegate Function DelegateClearStockCountDowns(ByVal bEOD As Boolean) As KEYRETURN_STRUCT

    ''' <summary>
    ''' Returns the standard WinForms DialogResult, so the caller can compare it with
    ''' DialogResult.OK as HoldTable_Function does with its own dialog.
    ''' </summary>
    Private Delegate Function DelegateShowConfigScreen(ByVal bNewInstall As Boolean) As System.Windows.Forms.DialogResult
    Private Delegate Sub DelegateRunEODBatchReport(ByRef objReportViewer As CustomControl.ReportView, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objRearDisplay As EposDatabase.cRearDisplay, ByVal objThisECR As EposDatabase.cECRRec)
    ''' <summary>
    ''' lMode is a 32-bit Integer despite its prefix, while lExpireDays is a 64-bit Long.
    ''' </summary>
    Private Delegate Function DelegateShowLicencePopup(ByVal lMode As Integer, ByVal lExpireDays As Long) As Boolean
    Private Delegate Sub DelegateSafeRefreshContol(ByVal objControl As Windows.Forms.Control)

    ''' <summary>
    ''' ThreadStart takes no arguments, so the values needed by the background call are captured in
    ''' fields when the object is built and read later by DoWork.
    ''' </summary>
    Private Class SetMasterSalesItemEnabled

        ''' <summary>
        ''' These fields are assigned only in the constructor and read only by DoWork.
        ''' </summary>
        Private _eType As EposDatabase.cPluStockRec.eNumCountDownType
        Private _lOffset As Long
        Private _eMode As EngineEnums.EnumPluSelectMode
        Private _objThisEcr As EposDatabase.cECRRec
        Private _szAppPath As String

        Public Sub New(ByVal eType As EposDatabase.cPluStockRec.eNumCountDownType, ByVal lOffset As Long, ByVal eMode As EngineEnums.EnumPluSelectMode, ByVal objThisEcr As EposDatabase.cECRRec, ByVal szAppPath As String)
            _eType = eType
            _lOffset = lOffset
            _eMode = eMode
            _objThisEcr = objThisEcr
            _szAppPath = szAppPath
        End Sub

        ''' <summary>
        ''' _objThisEcr must not be Nothing, since IsMaster is read before anything else. On the
        ''' master terminal Start does nothing at all.
        ''' </summary>
        Public Sub Start()
            If _objThisEcr.IsMaster = False Then
                ' A new Thread is a foreground thread by default, so the process keeps running
                ' until DoWork returns. Start does not wait for it, and no result or error comes
                ' back to the caller.
                Dim objThread As New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf Me.DoWork))
                objThread.Start()
            End If

        End Sub

        ''' <summary>
        ''' Each run creates its own cTracking object, so no tracking state is shared with the
        ''' engine's thread or with other runs.
        ''' </summary>
        Private Sub DoWork()
            Dim objT As New cTracking
            objT.SetMasterSalesItemEnabled(_eType, _lOffset, _eMode, _objThisEcr, _szAppPath)
            ' Disconnect runs after the single SetMasterSalesItemEnabled call returns, and the
            ' object is then discarded.
            objT.Disconnect()
        End Sub

    End Class

    ''' <summary>
    ''' TotalForType holds a running total, a ratio and the related room items. Both Decimal fields
    ''' start at 0.
    ''' </summary>
    Private Class TotalForType
        Public TotalValForType As Decimal
        Public RatioValue As Decimal
        ''' <summary>
        ''' Each instance gets its own empty ArrayList, so callers can Add items straight away
        ''' without creating one.
        ''' </summary>
        Public RoomItems As New ArrayList
    End Class

    ''' <summary>
    ''' DifferenceResult carries a discount difference and a service difference as Decimals, and
    ''' both read 0 until they are set.
    ''' </summary>
    Private Class DifferenceResult
        Public DiscDiff As Decimal
        Public ServiceDiff As Decimal
    End Class
End Class
