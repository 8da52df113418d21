' Signs a clerk on or off the terminal and returns True only when the change went through,
' updating the caller's clerk record and transaction through ByRef parameters. A call from a
' non-UI thread re-runs itself on the base form's thread through Invoke and then copies the clerk
' and transaction back out of the argument array. On the UI thread, the work runs under
' m_objLogonLogoffLock. Sign-off checks compulsions, stores any open transaction as a track
' through cTracking, then resets the rear screen, status bars, clerk security and mode. Sign-on
' finds the clerk for the logon type, runs a chain of checks, stores the previous clerk's track,
' clones the new clerk into objCurrentClerk, handles clocking on, loads the new clerk's track with
' GetTrack and then picks the screen to show.
Imports CustomControl.CustomJournal.eReceiptPrintType
Imports CustomControl.KeyboardControl
Imports CustomControl.KeyboardControlGroups
Imports CustomControl.MenuPad
Imports CustomControl.NumPadWithText
Imports CustomControl.PadTextBox
Imports CustomControl.StatusBarControl
Imports EposDatabase
Imports EposDatabase.cECRRec
Imports EposDatabase.cFloorPlan
Imports EposDatabase.cGlobalFlags
Imports EposDatabase.cLog
Imports EposDatabase.cMiscFuncs
Imports EposDatabase.cSalesButtonGroup
Imports EposDatabase.cTransItem.eChangeType
Imports EposDatabase.cTransaction.eTrackType
Imports EposComms

Partial Public Class cEposEngine
    Inherits cEngineBase


    ''' <summary>
    ''' szText carries whatever identified the clerk (sign-on code, swipe data, Dallas code or a
    ''' clerk number), and eType says how to read it. On success objCurrentClerk and objTrans hold
    ''' the new state. On most failures after the clone they are put back as they were. The Boolean
    ''' result tells the caller whether the logon or logoff happened.
    ''' </summary>
    Public Function LogonLogoff(
                                      ByRef objJournal As CustomControl.CustomJournal,
                                      ByVal szText As String,
                                      ByVal eType As cClerkRec.eLogonType,
                                      ByVal bCheckCompulsions As Boolean,
                                      ByVal bFromSignOnCheck As Boolean,
                                      ByVal bShowCantConnectError As Boolean,
                                      ByVal bIgnoreRevertBacktoMenuCheck As Boolean,
                                      ByVal bIgnoreClerkRestrictions As Boolean,
                                      ByRef objRearForm As CustomControl.frmRearScreen,
                                      ByVal bUnattended As Boolean,
                                      ByRef objRearDisplay As cRearDisplay,
                                      ByRef objSalesBroadcast As cSalesBroadcast,
                                      ByRef objCCTVDevice As cCCTVDevice,
                                      ByRef objCurrentClerk As cClerkRec,
                                      ByRef objTrans As cTransaction,
                                      ByVal szFromFunc As String,
                                      ByVal objThisEcr As cECRRec,
                                      ByVal bFromInactiveTimer As Boolean
                                      ) As Boolean

        ' bRes starts True, and almost every later check is guarded by "bRes AndAlso", so the
        ' first failure sets it False and each later check is skipped.
        Dim bRes As Boolean = True

        ' When called from a worker thread, the whole operation is marshalled to the base form's
        ' thread so that every UI call below runs there.
        If InvokeRequired Then
            Dim method As New DelegateLogonLogoff(AddressOf LogonLogoff)
            ' The order of this array must match the delegate's parameter list. Index 13 is
            ' objCurrentClerk and index 14 is objTrans, and those are read back below after the
            ' UI-thread run has assigned them.
            Dim args() As Object = {objJournal, szText, eType, bCheckCompulsions, bFromSignOnCheck, bShowCantConnectError, bIgnoreRevertBacktoMenuCheck, bIgnoreClerkRestrictions, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, szFromFunc, objThisEcr, bFromInactiveTimer}

            Try
                ' Invoke blocks until the UI-thread run finishes, and its Boolean result becomes
                ' this call's result.
                bRes = CBool(m_ObjBaseForm.Invoke(method, args))
            Catch ex As Exception
                DoAssert(ex)
            End Try

            ' The ByRef values changed on the UI thread reach the caller only through the args
            ' array, so they are copied back before returning.
            objCurrentClerk = DirectCast(args(13), cClerkRec)
            objTrans = DirectCast(args(14), cTransaction)
            If eType = cClerkRec.eLogonType.eSignoff Then
                If objTrans IsNot Nothing Then Return bRes
            End If
        Else


            ' The lock serialises sign-on and sign-off, so two requests (for example a key press
            ' and the inactivity timer) cannot interleave their track stores and clerk swaps.
            SyncLock m_objLogonLogoffLock

                ' szFromFunc names the caller and appears in this log line and in the
                ' SetTransToNULL tags, which lets a log reader see which path started the change.
                cLog.Log(gblOptions.szAppPath, eLogType.eDebug, "In LogonLogoff Type: " & eType & " Text: " & szText & " FromSignOnCheck: " & bFromSignOnCheck & " Unattended: " & bUnattended & " From: " & szFromFunc)

                Try

                    ' lCurrentClerk holds the outgoing clerk's ID, or -1 when nobody is signed on.
                    ' It is used for the already-logged-on test, as the owner of stored tracks,
                    ' and to restore the ID when sign-on fails.
                    Dim lCurrentClerk As Long
                    Dim objNextClerk As cClerkRec = Nothing
                    ' One cTracking instance is shared by the sign-off store, the previous-track
                    ' store and GetTrack, and each path ends with a Disconnect on it.
                    Dim objTracking As New cTracking

                    Dim objClerkSecurity As New cClerkSecurity

                    If objCurrentClerk IsNot Nothing Then
                        lCurrentClerk = objCurrentClerk.ClerkID
                    Else
                        lCurrentClerk = -1
                    End If

                    ' An empty code becomes "0". The numeric logon types then skip their lookup,
                    ' objNextClerk stays Nothing, and the "does not exist" message is shown.
                    If szText = String.Empty Then szText = "0"

                    Dim objClerk As New cClerk

                    Dim bRevertBackToSalesScreen As Boolean = False

                    ' A sign-on check from another routine leaves the PLU select mode alone. Any
                    ' other call clears it first, so a half-finished PLU selection does not carry
                    ' over to the next clerk.
                    If bFromSignOnCheck = False Then
                        If m_objPluSelectMode IsNot Nothing Then m_objPluSelectMode.Reset(objJournal)
                    End If

                    Select Case eType

                        Case cClerkRec.eLogonType.eClerkNumber

                            ' StringToLong turns the keyed code into a number. A zero result does
                            ' no lookup, which leaves objNextClerk as Nothing.
                            Dim lClerkCode As Long = StringToLong(szText)
                            If lClerkCode <> 0 Then
                                objNextClerk = objClerk.FindClerkBySignOnCode(lClerkCode)
                            Else
                                '' should not get here as clerk num fucntion checks
                            End If

                        Case cClerkRec.eLogonType.eSwipeCard

                            ' Swipe and Dallas lookups use the raw text, so the "0" substitution
                            ' above is what they receive when the text was empty.
                            objNextClerk = objClerk.FindClerkBySwipeCardCode(szText)

                        Case cClerkRec.eLogonType.eDallas
                            objNextClerk = objClerk.FindClerkByDallasCode(szText)

                        ' Sign-off never sets objNextClerk. After this Select it falls into the
                        ' "Is Nothing" branch, where the eSignoff test suppresses any error
                        ' message.
                        Case cClerkRec.eLogonType.eSignoff


                            If objTrans IsNot Nothing Then

                                If bCheckCompulsions Then

                                    Dim iRetCode As New KEYRETURN_STRUCT
                                    ' The result code starts as OK, so when compulsions are not
                                    ' checked (flag off, not in sales mode, or the
                                    ' backup-compulsion option set) the sign-off is not blocked
                                    ' here.
                                    iRetCode.iRetCode = eNumRetCode.ResultOK

                                    If CurrentMode = eMode.eSalesMode Then
                                        If Not GetOption(EposDatabase.cGlobalFlags.eFlagOptions.eBackupCompulsion) Then
                                            ' CheckCompulsons runs only in sales mode. Any
                                            ' non-zero return code vetoes the sign-off and leaves
                                            ' the transaction open.
                                            iRetCode = CheckCompulsons(objJournal, objTrans, False, Nothing, False, objCurrentClerk, New PosLinkKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, objThisEcr)

                                            If iRetCode.iRetCode <> 0 Then
                                                bRes = False
                                            End If
                                        End If

                                    End If

                                End If

                                If bRes = True Then

                                    'Remove footers if we are logging off during a payment screen operation
                                    If CurrentMode = eMode.ePaymentScreen Then
                                        ' In the payment screen the subtotal footer lines are
                                        ' taken off the transaction before it is stored, so the
                                        ' stored track does not keep them.
                                        objTrans.RemoveSubTotalLines(gblOptions.szAppPath, eLogType.eNone, objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, gblOptions.cThisECR, objSalesBroadcast, True, objRearForm, objRearDisplay, objCCTVDevice)
                                    End If

                                    ' The open transaction is saved as a track under the outgoing
                                    ' clerk's ID. bShowCantConnectError decides whether a
                                    ' connection failure is reported to the user, and
                                    ' "LogonLogoff" tags the store.
                                    Dim objTrackingRes = objTracking.StoreTrack(objJournal, objTrans, lCurrentClerk, GetOption(cGlobalFlags.eFlagOptions.eTrackChange), GetOption(cGlobalFlags.eFlagOptions.eSoundOnTrackChange), True, False, True, False, bShowCantConnectError, False, False, m_objResInterface, m_ObjBaseForm, False, objCurrentClerk, objRearForm, GetOption(cGlobalFlags.eFlagOptions.eUseBillLodge), GetOption(cGlobalFlags.eFlagOptions.eUseBillLodgeOff), m_objBillLodege, gblOptions.cThisECR, m_objPosError, "LogonLogoff", bUnattended, m_objTabNotifications, gblOptions.szAppPath,
                                                                           objRearDisplay, objCCTVDevice, objSalesBroadcast, GetCurrentSession)

                                    ' Only an eOK store lets the sign-off go ahead. Any other
                                    ' status sets bRes False, keeps objTrans set, and skips all of
                                    ' the UI reset below.
                                    If objTrackingRes.m_eStatus = cTracking.cStoreTrackResult.eStoreTrackStatus.eOK Then

                                        ' An active journal selection is cancelled before the
                                        ' transaction it points into is released.
                                        If m_objJournalSelectMode.m_eMode <> EnumJournalSelectMode.None Then HandleJournalSelectModeChange(objJournal, EnumJournalSelectMode.None, objTrans)


                                        ' An inactivity-timer sign-off always passes False as the
                                        ' second ResetOverrides argument, whatever bUnattended
                                        ' says. Other callers pass bUnattended through.
                                        If bFromInactiveTimer Then
                                            ResetOverrides(gblOptions.cThisECR, False)
                                        Else
                                            ResetOverrides(gblOptions.cThisECR, bUnattended)
                                        End If

                                        ' After a good store the caller's transaction reference is
                                        ' released, and the "LogonLogoff1:" tag records which path
                                        ' did it.
                                        SetTransToNULL(gblOptions.szAppPath, objTrans, "LogonLogoff1:" & szFromFunc)
                                        ClearKeyboardHistory()
                                    Else
                                        bRes = False
                                    End If

                                End If

                            Else

                                ' With no open transaction there is nothing to store, so the
                                ' clerk's status is simply recorded as off for this ECR.
                                objTracking.ClerkStatus(False, objCurrentClerk, gblOptions.cThisECR, bUnattended, gblOptions.szAppPath)

                            End If

                            ' The tracking connection is closed whether or not the store
                            ' succeeded, before the UI is touched.
                            objTracking.Disconnect()

                            If bRes Then

                                ' The rear screen is reset only once compulsions and the track
                                ' store have let the sign-off go ahead.
                                If objRearForm IsNot Nothing Then

                                    objRearForm.ClearUpSellRecs()
                                    objRearForm.NewTransaction()
                                    objRearForm.DisplayUpSelling(0, "", False, 0, 0, 0, 0)
                                    objRearForm.SetClerkOnOff(False)

                                End If

                                ' This debug line is written only for a sign-off that went ahead.
                                LogDebug(Nothing, objTrans, Nothing, "LogOFF From: " & szFromFunc)

                                StatusBarAltBottomText(eStatusTypes.eAll, String.Empty)

                                If objJournal IsNot Nothing Then objJournal.ClearAllHeaders()

                                ' The security record is global. Its MenuSignonLoadsSalesScreen
                                ' flag must be read before the record is cleared on the next
                                ' lines, because that flag picks the sales-mode exit route further
                                ' down. Passing bIgnoreRevertBacktoMenuCheck keeps
                                ' bRevertBackToSalesScreen False.
                                If gblOptions.objClerkSecurity IsNot Nothing Then
                                    If Not bIgnoreRevertBacktoMenuCheck Then
                                        bRevertBackToSalesScreen = gblOptions.objClerkSecurity.m_bMenuSignonLoadsSalesScreen
                                    End If
                                    gblOptions.objClerkSecurity = Nothing
                                End If

                                ShowLoggedOffMessage(objRearDisplay)

                                '' reset eposinterface for next logon

                                If objCurrentClerk IsNot Nothing Then
                                    ' ClerkID is set to -1 on the same record the caller holds, so
                                    ' the caller sees that nobody is signed on. A record whose ID
                                    ' is already 0 or less is left alone.
                                    If objCurrentClerk.ClerkID > 0 Then

                                        objCurrentClerk.ClerkID = -1

                                        ' In menu mode the menu pads and main menu keyboard are
                                        ' rebuilt so they reflect the signed-off state.
                                        If CurrentMode = eMode.eMenu Then
                                            SafeShowMenuPadButtons()
                                            SafeShowNewMenuPadButtons()
                                            SafeInitMainMenuKeyboard(True)
                                        End If

                                    End If
                                End If

                                ' The mode after sign-off depends on the current mode. Sales mode
                                ' leaves through DoExitModeEvent or returns to the home screen.
                                ' Report and program mode go to the menu. The payment screen drops
                                ' back to sales mode. Any other mode is left unchanged.
                                Select Case CurrentMode
                                    Case eMode.eSalesMode

                                        ' bRevertBackToSalesScreen is True only when the outgoing
                                        ' clerk's security had MenuSignonLoadsSalesScreen set and
                                        ' the caller did not ask to ignore it.
                                        If bRevertBackToSalesScreen Then
                                            'For the Default tab
                                            DoExitModeEvent(objTrans)
                                        Else
                                            'For the Default tab, if tables are defined
                                            ReturnToHomeScreen(objTrans)
                                        End If

                                    Case eMode.eReportMode

                                        DoExitModeEvent(objTrans)
                                        CurrentMode = eMode.eMenu

                                    Case eMode.ePaymentScreen

                                        DoExitModeEvent(objTrans)
                                        CurrentMode = eMode.eSalesMode

                                    Case eMode.eProgramMode

                                        DoExitModeEvent(objTrans)
                                        CurrentMode = eMode.eMenu
                                End Select
                                ' The function bar goes back to this ECR's default page and the
                                ' main keyboard to page 1, so the next clerk starts from a known
                                ' layout.
                                FunctionBar.CurrentPage = gblOptions.cThisECR.DefaultFunctionBarPage
                                MainKeyboard.CurrentPage = 1

                                StatusBarTopText(eStatusTypes.eAll, cUsrTxt.Txt("Not Signed On"))

                            End If


                        ' For a master user switch, szText is a clerk number looked up directly in
                        ' the cache. When that clerk has a sign-on code, a PIN is asked for
                        ' further down.
                        Case cClerkRec.eLogonType.eMasterSwitchUser
                            Dim lCache As Long = StringToLong(szText)

                            If lCache <> 0 Then
                                objNextClerk = objClerk.FindCache(lCache)
                            Else
                                'should not get here as clerk num fucntion checks
                            End If


                        ' Internet and internal virtual pay logons also treat szText as a clerk
                        ' number for FindCache, and zero skips the lookup.
                        Case cClerkRec.eLogonType.eInternet

                            Dim ICClerk As Long = StringToLong(szText)
                            If ICClerk <> 0 Then
                                objNextClerk = objClerk.FindCache(ICClerk)
                            End If


                        Case cClerkRec.eLogonType.eInternalvirtualpay

                            Dim lEcrNumber As Long = StringToLong(szText)
                            If lEcrNumber <> 0 Then
                                objNextClerk = objClerk.FindCache(lEcrNumber)
                            End If

                    End Select

                    objClerk = Nothing


                    ' No clerk was found. For every type except sign-off, a message explains why,
                    ' and the logon fails.
                    If objNextClerk Is Nothing Then
                        If eType <> cClerkRec.eLogonType.eSignoff Then
                            Dim szError As String = String.Empty

                            ' eMasterSwitchUser has no case here, so its message box shows the
                            ' title with an empty body text.
                            Select Case eType
                                Case cClerkRec.eLogonType.eClerkNumber
                                    szError = cUsrTxt.Txt("Clerk Code Does Not Exist")

                                Case cClerkRec.eLogonType.eSwipeCard
                                    szError = cUsrTxt.Txt("Swipe Card #1 Does Not Exist", szText)

                                Case cClerkRec.eLogonType.eDallas
                                    szError = cUsrTxt.Txt("Dallas Code #1 Does Not Exist", szText)

                                Case cClerkRec.eLogonType.eSignoff

                                Case cClerkRec.eLogonType.eInternet
                                    szError = cUsrTxt.Txt("Clerk Code Does Not Exist")

                                Case cClerkRec.eLogonType.eInternalvirtualpay
                                    szError = cUsrTxt.Txt("Clerk #1 Does Not Exist", szText)

                            End Select

                            SafeShowMsgBox(cUsrTxt.Txt("Clerk Open Error"), szError, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)

                            bRes = False
                        End If

                    Else


                        ' SignedOnUsing records how the clerk identified themselves, on the
                        ' looked-up record that is cloned into objCurrentClerk later.
                        If eType <> cClerkRec.eLogonType.eSignoff Then
                            If objNextClerk IsNot Nothing Then objNextClerk.SignedOnUsing = eType
                        End If

                        Dim bSignOffFirst As Boolean = False

                        ' Signing on the clerk who is already signed on is refused. lCurrentClerk
                        ' is -1 when nobody is on, so that case never matches here.
                        If lCurrentClerk = objNextClerk.ClerkID Then

                            Dim objClerk2 As New cClerk
                            ' If the clerk is missing from the cache, the message repeats the ID
                            ' in place of a description, for example "12 - Clerk: 12" instead of
                            ' "12 - Bar Staff".
                            Dim szErr As String = lCurrentClerk & " - Clerk: " & lCurrentClerk
                            Dim objThisClerk As cClerkRec = objClerk2.FindCache(lCurrentClerk)
                            If objThisClerk IsNot Nothing Then szErr = lCurrentClerk & " - " & objThisClerk.Description

                            SafeShowMsgBox(cUsrTxt.Txt("Clerk Open Error"), szErr & vbCrLf & cUsrTxt.Txt("Already Logged On"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)

                            bRes = False

                        Else

                            If bRes AndAlso objNextClerk.ClerkDisabled Then
                                SafeShowMsgBox(objNextClerk.ClerkNumberAndName, cUsrTxt.Txt("Clerk Is Disabled"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                bRes = False
                            End If

                            ' Any location-restriction record for this ECR's location, the sign-on
                            ' restriction type and this clerk bars the logon. Only the presence of
                            ' the record is tested.
                            If bRes AndAlso m_rstLocationRestrict.FindCache(gblOptions.cThisECR.EcrLocation, cLocationsRestrict.eRestrictType.eSignOn, objNextClerk.ClerkID) IsNot Nothing Then
                                SafeShowMsgBox(cUsrTxt.Txt("Clerk Open Error Clerk #1", objNextClerk.ClerkID), cUsrTxt.Txt("Location Prohibited"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                bRes = False
                            End If

                            ' A master user switch has to be confirmed by the target clerk's PIN,
                            ' unless that clerk has a sign-on code of 0.
                            If bRes AndAlso eType = cClerkRec.eLogonType.eMasterSwitchUser Then

                                Dim bAskForPin As Boolean = True


                                If objNextClerk.SignOnCode = 0 Then
                                    bAskForPin = False
                                End If

                                Dim lclerkNumber As Long
                                Dim eNewCType As cClerkRec.eLogonType
                                Dim objResNew As DialogResult

                                Dim objClerk3 As cClerkRec

                                If bAskForPin Then
                                    ' GetClerkID prompts for a PIN and returns the clerk it
                                    ' identifies, along with the dialog result and logon type
                                    ' through its ByRef arguments.
                                    objClerk3 = GetClerkID(lclerkNumber, eNewCType, objResNew, cUsrTxt.Txt("Enter Clerk Pin"))
                                Else
                                    objClerk3 = objNextClerk
                                    objResNew = DialogResult.OK
                                End If


                                ' A PIN that finds no clerk, or finds a different clerk, gives
                                ' "Invalid Pin". Cancelling the dialog fails the logon with no
                                ' message.
                                If objResNew = DialogResult.OK Then

                                    If objClerk3 IsNot Nothing Then
                                        If objClerk3.ClerkID <> objNextClerk.ClerkID Then
                                            SafeShowMsgBox(cUsrTxt.Txt("Clerk Error"), cUsrTxt.Txt("Invalid Pin"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                            bRes = False
                                        End If
                                    Else
                                        SafeShowMsgBox(cUsrTxt.Txt("Clerk Error"), cUsrTxt.Txt("Invalid Pin"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                        bRes = False
                                    End If

                                Else
                                    bRes = False
                                End If

                            End If

                            ' Engineer clerks skip the disk space test. Others are refused when 1
                            ' MB or less is free on the application drive. If the free-space query
                            ' itself reports an error, the logon is not blocked. Unattended logons
                            ' fail without a message.
                            If bRes AndAlso Not objNextClerk.EngineerClerk Then
                                ' check for disk space
                                Dim objRes = NativeMethods.FreeDiskSpaceMB(gblOptions.szAppPath)
                                If objRes.m_bError = False Then
                                    If objRes.m_dFreeMB <= 1 Then
                                        ' less than 1meg
                                        If Not bUnattended Then
                                            SafeShowMsgBox(cUsrTxt.Txt("System Error Cannot Logon"), cUsrTxt.Txt("Disk space is low, please contact support"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                        End If
                                        bRes = False
                                    End If
                                End If
                            End If

                            If bRes Then

                                ' The clerk's security level can differ per ECR, so it is resolved
                                ' for this terminal before the security record is looked up.
                                Dim rstClerkSecurity = objClerkSecurity.FindCache(objNextClerk.SecurityLevel(gblOptions.cThisECR))

                                If rstClerkSecurity Is Nothing Then

                                    Dim szSecurity As String = String.Empty
                                    ' A level above zero that has no record is reported as
                                    ' invalid. A level of zero or less is reported as not
                                    ' assigned.
                                    If objNextClerk.SecurityLevel(gblOptions.cThisECR) > 0 Then
                                        szSecurity = cUsrTxt.Txt("Invalid Clerk Security Level ") & objNextClerk.SecurityLevel(gblOptions.cThisECR)
                                    Else
                                        szSecurity = cUsrTxt.Txt("Clerk Security Level Not Assigned For Clerk #1", objNextClerk.ClerkID)
                                    End If

                                    SafeShowMsgBox(cUsrTxt.Txt("Clerk Open Error Clerk #1", objNextClerk.ClerkID), szSecurity, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                    bRes = False

                                Else

                                    ' Terminal and location limits are skipped when the caller
                                    ' asks for that, when the ECR runs in waiter-network mode, or
                                    ' when the clerk's security says to ignore terminal
                                    ' restrictions.
                                    If Not bIgnoreClerkRestrictions AndAlso gblOptions.cThisECR.PosMode <> eNumPosMode.eWaiterNetwork AndAlso Not rstClerkSecurity.m_bIgnoreTerminalRestriction Then


                                        ' With "clerk must use own terminal" set, OnlyAllowedOnEcr
                                        ' must equal this ECR number, and 0 means unallocated and
                                        ' is refused. For example, a clerk tied to ECR 3 trying
                                        ' ECR 5 is told "You Are Only Allowed To Use Terminal: 3".
                                        If gblOptions.cThisECR.GetFlag3(eFlags3.eClerkMustUseOwnTerminal) Then
                                            If objNextClerk.OnlyAllowedOnEcr = 0 Then
                                                SafeShowMsgBox(cUsrTxt.Txt("Clerk Open Error"), cUsrTxt.Txt("You Are Not Allocated To A Terminal"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                                bRes = False
                                            ElseIf objNextClerk.OnlyAllowedOnEcr <> gblOptions.cThisECR.EcrNo Then
                                                SafeShowMsgBox(cUsrTxt.Txt("Clerk Open Error Clerk #1", objNextClerk.ClerkID), cUsrTxt.Txt("You Are Only Allowed To Use Terminal") & ": " & objNextClerk.OnlyAllowedOnEcr, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                                bRes = False
                                            End If
                                        Else

                                            ' Without that flag, an OnlyAllowedOnEcr of 0 means
                                            ' any terminal, and only a positive value that differs
                                            ' from this ECR blocks the logon.
                                            If bRes AndAlso
                                        objNextClerk.OnlyAllowedOnEcr > 0 AndAlso objNextClerk.OnlyAllowedOnEcr <> gblOptions.cThisECR.EcrNo Then
                                                SafeShowMsgBox(cUsrTxt.Txt("Clerk Open Error Clerk #1", objNextClerk.ClerkID), cUsrTxt.Txt("You Are Only Allowed To Use Terminal") & ": " & objNextClerk.OnlyAllowedOnEcr, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                                bRes = False
                                            End If

                                            ' A positive OnlyAllowedOnPosLocation must equal this
                                            ' ECR's location. Zero places no location limit.
                                            If bRes AndAlso
                                        objNextClerk.OnlyAllowedOnPosLocation > 0 AndAlso objNextClerk.OnlyAllowedOnPosLocation <> gblOptions.cThisECR.EcrLocation Then
                                                SafeShowMsgBox(cUsrTxt.Txt("Clerk Open Error Clerk #1", objNextClerk.ClerkID), cUsrTxt.Txt("You Are Only Allowed To Use Terminal In Pos Location") & ": " & objNextClerk.OnlyAllowedOnPosLocation, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                                bRes = False
                                            End If
                                        End If

                                    End If

                                    If bRes Then

                                        ' A clock-on/off-only security level sets bSignOffFirst,
                                        ' which sends the clerk down the clocking branch below
                                        ' instead of a normal sign-on.
                                        If rstClerkSecurity.m_bClockOnClockOffOnly Then bSignOffFirst = True

                                        ' Disabling PIN entry blocks only eClerkNumber logons.
                                        ' Swipe, Dallas and the other types still pass this check.
                                        If eType = cClerkRec.eLogonType.eClerkNumber AndAlso rstClerkSecurity.m_bPinEntryLogonDisabled Then
                                            SafeShowMsgBox(cUsrTxt.Txt("Clerk Open Error Clerk #1", objNextClerk.ClerkID), cUsrTxt.Txt("Pin Entry Disabled For Security") & vbCrLf & rstClerkSecurity.m_szDescription, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                            bRes = False
                                        End If

                                    End If

                                End If

                            End If


                            If bRes Then

                                ' objTrans2 keeps the outgoing clerk's transaction. It is handed
                                ' to GetTrack and restored into objTrans on every failure path
                                ' after this point.
                                Dim objTrans2 As cTransaction = objTrans

                                ' see if we have an outstanding transaction
                                If objTrans2 IsNot Nothing Then

                                    m_ObjBaseForm.SafeShowWaitCursor(True)
                                    cLog.Log(gblOptions.szAppPath, eLogType.eDebug, "Existing Transaction Loaded: " & objTrans2.TrackDescription & " GUID: " & objTrans2.TransactionGUID & " Val: " & objTrans2.TotalToPay())

                                    ' Before switching clerks, any outstanding transaction is
                                    ' stored under the outgoing clerk's ID, tagged "LogonLogoff2".
                                    ' This store has the same arguments as the sign-off store.
                                    Dim objTrackingRes = objTracking.StoreTrack(objJournal, objTrans2, lCurrentClerk, GetOption(cGlobalFlags.eFlagOptions.eTrackChange), GetOption(cGlobalFlags.eFlagOptions.eSoundOnTrackChange), True, False, True, False, bShowCantConnectError, False, False, m_objResInterface, m_ObjBaseForm, False, objCurrentClerk, objRearForm, GetOption(cGlobalFlags.eFlagOptions.eUseBillLodge), GetOption(cGlobalFlags.eFlagOptions.eUseBillLodgeOff), m_objBillLodege, gblOptions.cThisECR, m_objPosError, "LogonLogoff2", bUnattended, m_objTabNotifications, gblOptions.szAppPath,
                                                                           objRearDisplay, objCCTVDevice, objSalesBroadcast, GetCurrentSession)

                                    With objTrackingRes

                                        ' On eOK the selection mode and overrides are reset and
                                        ' objTrans is released. Unlike sign-off, there is no
                                        ' inactivity-timer special case for ResetOverrides.
                                        If .m_eStatus = cTracking.cStoreTrackResult.eStoreTrackStatus.eOK Then

                                            If m_objJournalSelectMode.m_eMode <> EnumJournalSelectMode.None Then HandleJournalSelectModeChange(objJournal, EnumJournalSelectMode.None, objTrans)

                                            ResetOverrides(gblOptions.cThisECR, bUnattended)
                                            SetTransToNULL(gblOptions.szAppPath, objTrans, "LogonLogoff2:" & szFromFunc)

                                        End If

                                    End With

                                    m_ObjBaseForm.SafeShowWaitCursor(False)
                                    ' A transaction that is still set means the store did not
                                    ' release it. The logon then fails with the tracking error
                                    ' text, and the outgoing clerk keeps the transaction.
                                    If objTrans IsNot Nothing Then


                                        SafeShowMsgBox(cUsrTxt.Txt("Clerk Open Error Clerk #1", lCurrentClerk), cUsrTxt.Txt("Could Not Store Previous Track") & " " & objTrackingRes.m_szError, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)

                                        'It came back with a condition that means we need to cancel the transaction
                                        bRes = False
                                    End If

                                End If

                                If bRes Then

                                    ' From here on objCurrentClerk is a clone of the new clerk.
                                    ' Every later failure path restores the previous clerk record
                                    ' (or, when nobody was signed on, sets the clone's ClerkID to
                                    ' -1) and puts objTrans2 back.
                                    Dim objPrevClerk As cClerkRec = objCurrentClerk
                                    objCurrentClerk = objNextClerk.Clone


                                    '--------------------------------------
                                    'CLOCK ON CODE
                                    Dim bLogOff As Boolean = True

                                    'Stop clock on in the case of an engineer
                                    If objNextClerk.EngineerClerk = False Then

                                        ' Clock ON
                                        If Not gblOptions.cThisECR.GetFlag3(eFlags3.ePMSPaperless) Then

                                            ' For a clock-on-only clerk, bLogOff starts False. A
                                            ' successful clock-on therefore leaves bLogOff False,
                                            ' and the clerk is clocked on without being signed on.
                                            If bSignOffFirst Then

                                                bLogOff = False
                                                If objNextClerk.m_bClockOnDisabled = False Then

                                                    ' TaLogonLogoff sends an eLogOn request to the
                                                    ' master terminal. Its result carries cancel, return
                                                    ' code, biometric-only and continue-on-error
                                                    ' indications.
                                                    Dim objRes = cClockingOnOff.TaLogonLogoff(objNextClerk, EposComms.cTCPClient2.eTALogonType.eLogOn, cTracking.MasterTerminal, True, objTrans, m_ObjBaseForm, gblOptions.cThisECR, m_objPosError, GetCurrentSession)

                                                    If objRes.m_bCancel = False Then
                                                        If objRes.ReturnCode <> EposComms.eTARetCode.eOK Then

                                                            If objRes.BioMetricOnlyError Then
                                                                SafeShowMsgBox(cUsrTxt.Txt("Clerk Open Error"), cUsrTxt.Txt("You Must ClockOn Using BioMetric First"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                                            Else
                                                                ' When the time-and-attendance error allows
                                                                ' continuing, pressing Continue (button 2) sets
                                                                ' bLogOff True, so the clerk signs on despite the
                                                                ' clock-on error. OK leaves the logon refused.
                                                                If objRes.ContineOnError Then
                                                                    Dim objResB = SafeShowMsgBox(cUsrTxt.Txt("Clock On Error"), objRes.Text, 30, cUsrTxt.Txt("OK"), cUsrTxt.Txt("Continue"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                                                    If objResB = frmPopupBase.eButtonSelected.eButton2 Then
                                                                        bLogOff = True
                                                                    End If
                                                                Else
                                                                    SafeShowMsgBox(cUsrTxt.Txt("Clock On Error"), objRes.Text, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                                                End If
                                                            End If

                                                        End If
                                                    End If
                                                Else

                                                    bLogOff = False
                                                    SafeShowMsgBox(cUsrTxt.Txt("Clock On Error"), cUsrTxt.Txt("Clock On Is Disabled"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                                End If

                                            ElseIf DirectCast(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eTimeAttendanceInterface, gblOptions.szAppPath), cInterfaces.cTimeAttendanceInterface).Flag1(cInterfaces.cTimeAttendanceInterface.eTAFlags.ePaperlessClocking) Then

                                                ' clock ON using paperless and we are not already clock on
                                                If gblOptions.objInternetCommsStatus IsNot Nothing Then
                                                    ' With no internet status object, or no connection,
                                                    ' the clocking step is skipped and sign-on
                                                    ' continues.
                                                    If InterNetOK Then

                                                        'Wait here until we get a response
                                                        If EposComms.cTAClerkStatus.GetClerkStatus(objNextClerk.ClerkID).CheckLogon Then

                                                            ' We are already signed ON
                                                            If objNextClerk.m_bClockOnDisabled = False Then

                                                                m_ObjBaseForm.SafeShowWaitCursor(True)

                                                                ' The eLogOnChecked request goes out only when the
                                                                ' clerk status check returns True. OK continues, a
                                                                ' biometric-only error blocks, any other error still
                                                                ' lets the clerk on, and a cancel blocks.
                                                                Dim objRes = cClockingOnOff.TaLogonLogoff(objNextClerk, EposComms.cTCPClient2.eTALogonType.eLogOnChecked, cTracking.MasterTerminal, True, objTrans, m_ObjBaseForm, gblOptions.cThisECR, m_objPosError, GetCurrentSession)
                                                                If objRes.m_bCancel = False Then
                                                                    If objRes.ReturnCode = EposComms.eTARetCode.eOK Then
                                                                        bLogOff = True

                                                                    Else

                                                                        If objRes.BioMetricOnlyError Then
                                                                            SafeShowMsgBox(cUsrTxt.Txt("Clerk Open Error"), cUsrTxt.Txt("You Must ClockOn Using BioMetric First"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                                                            bLogOff = False
                                                                        Else

                                                                            bLogOff = True
                                                                        End If

                                                                    End If
                                                                Else
                                                                    bLogOff = False
                                                                End If
                                                                m_ObjBaseForm.SafeShowWaitCursor(False)
                                                            Else
                                                                bLogOff = True
                                                            End If
                                                        Else
                                                            bLogOff = True
                                                        End If

                                                    Else

                                                        bLogOff = True

                                                    End If
                                                Else
                                                    bLogOff = True
                                                End If

                                            Else
                                                bLogOff = True
                                            End If

                                        Else
                                            bLogOff = True
                                        End If

                                    End If

                                    '--------------------------------------

                                    If bLogOff Then

                                        Dim bMessWait As Boolean = False
                                        ' CheckForPrompt returns the number of waiting messages
                                        ' and sets bMessWait when the clerk should be prompted.
                                        ' The prompt appears only when both hold.
                                        Dim lMessWaitCount As Long = cClerkMessage.CheckForPrompt(objNextClerk.ClerkID, bMessWait)

                                        If lMessWaitCount > 0 And bMessWait Then

                                            ' Cancel (button 2) is the default button here, so the
                                            ' messages are opened only when the clerk chooses OK.
                                            If SafeShowMsgBox("Clerk Messages", "You Have " & lMessWaitCount & " Messages", 20, cUsrTxt.Txt("OK"), cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton1 Then
                                                ClerkMessages_Function(Nothing, objNextClerk, True, New PosLinkKeyEventArgs)
                                            End If

                                        End If

                                        m_ObjBaseForm.SafeShowWaitCursor(True)

                                        ' GetTrack fetches or starts the incoming clerk's
                                        ' transaction. It takes objTrans2 as the previous
                                        ' transaction and uses the cloned clerk's training and
                                        ' engineer flags. Its m_objTrans becomes the caller's
                                        ' transaction.
                                        Dim objRes = objTracking.GetTrack(objJournal, True, cTransaction.eTrackType.eNo, objNextClerk.ClerkID, True, False, objCurrentClerk.TrainingClerk, m_objStatusBarTop, m_objStatusBarBottom, -1, m_ObjBaseForm, String.Empty, String.Empty, False, False, objCurrentClerk.EngineerClerk, objTrans2, objRearForm, m_objBillLodege, CurrentMode, objCurrentClerk, objTrans, gblOptions.cThisECR, bUnattended, Nothing, objRearDisplay, objCCTVDevice, objSalesBroadcast, "LogonLogoff", GetCurrentSession, gblOptions.szAppPath)


                                        objTrans = objRes.m_objTrans

                                        m_ObjBaseForm.SafeShowWaitCursor(False)

                                        ' A Nothing transaction from GetTrack means the new clerk
                                        ' could not get a transaction, so the previous clerk and
                                        ' transaction are restored and the logon fails.
                                        If objTrans IsNot Nothing Then


                                            cLog.Log(gblOptions.szAppPath, eLogType.eDebug, "Got Track From GetTrack Clerk: " & objNextClerk.ClerkID & " Trans: " & objTrans.TrackDescription)

                                            RearMessageSignOn(objNextClerk, objTrans, objRearDisplay)

                                            If objRearForm IsNot Nothing Then
                                                objRearForm.SetClerkOnOff(True)
                                            End If

                                            ' The incoming clerk's security record is stored
                                            ' globally. The mode checks below read it, and the
                                            ' next sign-off reads its MenuSignonLoadsSalesScreen
                                            ' flag.
                                            gblOptions.objClerkSecurity = objClerkSecurity.FindCache(objCurrentClerk.SecurityLevel(gblOptions.cThisECR))

                                            ' should not be able to go into report mode if no rights allowed
                                            Dim bContinue As Boolean = True

                                            ' The loop keeps leaving the current mode while the
                                            ' clerk lacks rights for it. Each pass calls
                                            ' DoExitModeEvent and re-tests the new CurrentMode.
                                            ' Table plan and kiosk modes count as sales rights.
                                            ' With no security record, only reaching the menu ends
                                            ' the loop.
                                            While bContinue

                                                If gblOptions.objClerkSecurity IsNot Nothing Then

                                                    Select Case CurrentMode

                                                        Case eMode.eMenu
                                                            bContinue = False

                                                        Case eMode.eSalesMode
                                                            If gblOptions.objClerkSecurity.m_bAllowedSalesMode Then
                                                                bContinue = False
                                                            End If

                                                        Case eMode.eReportMode

                                                            If gblOptions.objClerkSecurity.m_bAllowedReportMode Then
                                                                bContinue = False
                                                            End If

                                                        Case eMode.eTablePlanMode

                                                            If gblOptions.objClerkSecurity.m_bAllowedSalesMode Then
                                                                bContinue = False
                                                            End If

                                                        Case eMode.eProgramMode

                                                            If gblOptions.objClerkSecurity.m_bAllowedProgramMode Then
                                                                bContinue = False
                                                            End If

                                                        Case eMode.eKioskMode

                                                            If gblOptions.objClerkSecurity.m_bAllowedSalesMode Then
                                                                bContinue = False
                                                            End If

                                                        Case Else
                                                            bContinue = False

                                                    End Select

                                                End If

                                                If CurrentMode = eMode.eMenu Then bContinue = False

                                                If bContinue Then
                                                    'Logoff clerk without changing the current mode - the outer function is doing logoff and signon!
                                                    DoExitModeEvent(objTrans)
                                                End If

                                            End While

                                            ' The screen controls are resized for every mode
                                            ' except the menu.
                                            If CurrentMode <> eMode.eMenu Then SafeSizeControls()

                                            ' The status bar now shows the cloned clerk's
                                            ' description, which replaces the "Not Signed On" text
                                            ' set at sign-off.
                                            StatusBarTopText(eStatusTypes.eAll, objCurrentClerk.Description)

                                            Select Case CurrentMode
                                                Case eMode.eMenu

                                                    Dim bGotoSales As Boolean = False

                                                    ' From the menu, a clerk goes straight to sales only
                                                    ' when the ECR is not in waiter-network mode and the
                                                    ' clerk's security both allows sales mode and asks
                                                    ' for the sales screen on menu sign-on. Otherwise
                                                    ' the menu pads are rebuilt.
                                                    If gblOptions.cThisECR.PosMode <> eNumPosMode.eWaiterNetwork AndAlso gblOptions.objClerkSecurity IsNot Nothing AndAlso gblOptions.objClerkSecurity.m_bAllowedSalesMode AndAlso gblOptions.objClerkSecurity.m_bMenuSignonLoadsSalesScreen Then
                                                        bGotoSales = True
                                                    End If

                                                    ' see if clerk can go to main sales menu
                                                    If bGotoSales = False Then
                                                        SafeShowMenuPadButtons()
                                                        SafeShowNewMenuPadButtons()
                                                        SafeInitMainMenuKeyboard(True)
                                                    Else

                                                        ' see if we display something after sign on
                                                        ' as were logging on from a signon check we dont do anything as this will generally be handled by the routine before
                                                        If bFromSignOnCheck = False Then

                                                            Dim lFloorPlanNo As Long = 0
                                                            Dim objRes2 As cMainDefaultKeyboardLevelResult

                                                            If gblOptions.objClerkSecurity IsNot Nothing Then
                                                                objRes2 = MainDefaultKeyboardLevel(True, objTrans)

                                                                If bFromSignOnCheck = False Then
                                                                    ' When the ECR-based default floor plan flag is set,
                                                                    ' a positive ECR default plan is chosen first. The
                                                                    ' clerk's own floor plan is then ignored below, and
                                                                    ' the table plan is shown even if loading is turned
                                                                    ' off. For example, with an ECR default of 4 and a
                                                                    ' clerk plan of 7, plan 4 is shown.
                                                                    If gblOptions.cThisECR.GetFlag1(eFlags1.eClerkHasEcrBasedDefaultFloorPlan) Then
                                                                        If gblOptions.cThisECR.DefaultFloorPlanLevel > 0 Then lFloorPlanNo = gblOptions.cThisECR.DefaultFloorPlanLevel
                                                                    End If

                                                                    If Not gblOptions.cThisECR.PosMode = eNumPosMode.eWaiterNetwork Then


                                                                        Dim bLoadFloorPlan As Boolean = False
                                                                        ' AlwaysAuto forces the table plan to load,
                                                                        ' AlwaysOff stops it, and any other setting uses the
                                                                        ' clerk security's own choice.
                                                                        Select Case gblOptions.cThisECR.ClerkLogonLoadsTablePlan
                                                                            Case eClerkLogonLoadsTablePlan.eAlwaysAuto
                                                                                bLoadFloorPlan = True
                                                                            Case eClerkLogonLoadsTablePlan.eAlwaysOff
                                                                                bLoadFloorPlan = False
                                                                            Case Else
                                                                                bLoadFloorPlan = gblOptions.objClerkSecurity.m_bClerkLogonLoadsTablePlan
                                                                        End Select

                                                                        If bLoadFloorPlan Then

                                                                            ' Without the ECR flag, a clerk plan of 7 gives plan
                                                                            ' 7. A clerk plan of 0 falls back to the ECR
                                                                            ' default, which may itself be 0, and then the sales
                                                                            ' screen is shown.
                                                                            If gblOptions.objClerkSecurity.m_lFloorPlan > 0 Then
                                                                                If Not gblOptions.cThisECR.GetFlag1(eFlags1.eClerkHasEcrBasedDefaultFloorPlan) Then lFloorPlanNo = gblOptions.objClerkSecurity.m_lFloorPlan
                                                                            Else
                                                                                lFloorPlanNo = gblOptions.cThisECR.DefaultFloorPlanLevel
                                                                            End If

                                                                        End If
                                                                    End If

                                                                End If

                                                            Else
                                                                objRes2 = MainDefaultKeyboardLevel(False, objTrans)
                                                            End If

                                                            ' The main keyboard is reloaded only when the
                                                            ' starting level differs from the one already loaded
                                                            ' and CurrentMode is non-zero, which avoids
                                                            ' rebuilding an identical keyboard.
                                                            If objRes2.m_lKeyboardNo <> m_objMainKeyboard.KeyboardLevel AndAlso CurrentMode <> 0 Then
                                                                SafeInitMainKeyboard(objRes2.m_lKeyboardNo, False, False, False, objTrans, 1)
                                                            End If

                                                            ' A positive floor plan number opens that table
                                                            ' plan. Otherwise the sales screen is shown.
                                                            If lFloorPlanNo > 0 Then
                                                                ShowTablePlan(CInt(lFloorPlanNo), False, objTrans)
                                                            Else
                                                                ShowSalesScreen(objTrans)
                                                            End If

                                                        End If

                                                    End If

                                                Case eMode.eSalesMode

                                                    If bFromSignOnCheck = False Then

                                                        ' see if we display something after sign on
                                                        ' as were logging on from a signon check we dont do anything as this will generally be handled by the routine before

                                                        Dim objMainKeyboardRes = GetStartKeyboardLevel(gblOptions.objClerkSecurity, objTrans)


                                                        Dim lFloorPlanNo As Long = 0

                                                        If gblOptions.objClerkSecurity IsNot Nothing Then
                                                            If bFromSignOnCheck = False Then
                                                                If gblOptions.cThisECR.GetFlag1(eFlags1.eClerkHasEcrBasedDefaultFloorPlan) Then
                                                                    If gblOptions.cThisECR.DefaultFloorPlanLevel > 0 Then lFloorPlanNo = gblOptions.cThisECR.DefaultFloorPlanLevel
                                                                End If

                                                                If Not gblOptions.cThisECR.PosMode = eNumPosMode.eWaiterNetwork Then

                                                                    Dim bLoadFloorPlan As Boolean = False
                                                                    Select Case gblOptions.cThisECR.ClerkLogonLoadsTablePlan
                                                                        Case eClerkLogonLoadsTablePlan.eAlwaysAuto
                                                                            bLoadFloorPlan = True
                                                                        Case eClerkLogonLoadsTablePlan.eAlwaysOff
                                                                            bLoadFloorPlan = False
                                                                        Case Else
                                                                            bLoadFloorPlan = gblOptions.objClerkSecurity.m_bClerkLogonLoadsTablePlan
                                                                    End Select

                                                                    If bLoadFloorPlan Then

                                                                        If gblOptions.objClerkSecurity.m_lFloorPlan > 0 Then
                                                                            If Not gblOptions.cThisECR.GetFlag1(eFlags1.eClerkHasEcrBasedDefaultFloorPlan) Then lFloorPlanNo = gblOptions.objClerkSecurity.m_lFloorPlan
                                                                        Else
                                                                            lFloorPlanNo = gblOptions.cThisECR.DefaultFloorPlanLevel
                                                                        End If

                                                                    End If
                                                                End If

                                                            End If

                                                        End If

                                                        If CurrentMode <> 0 Then

                                                            ' The restaurant-legacy POS mode loads the
                                                            ' keyboard-groups keyboard at level 0. Every other
                                                            ' POS mode reloads the main keyboard only when its
                                                            ' level changes.
                                                            Select Case gblOptions.cThisECR.PosMode
                                                                Case eNumPosMode.eRestaurantLegacy
                                                                    SafeInitKeyboardGroupsKeyboard(0, False, False, True, objTrans)

                                                                Case Else

                                                                    If objMainKeyboardRes.m_lKeyboardNo <> m_objMainKeyboard.KeyboardLevel Then
                                                                        SafeInitMainKeyboard(objMainKeyboardRes.m_lKeyboardNo, False, False, False, objTrans, 1)
                                                                    End If

                                                            End Select

                                                        End If

                                                        ' In sales mode the table plan opens only for a
                                                        ' positive floor plan number. Otherwise the clerk
                                                        ' stays on the current sales screen.
                                                        If lFloorPlanNo > 0 Then
                                                            ShowTablePlan(CInt(lFloorPlanNo), False, objTrans)
                                                        End If

                                                    End If

                                            End Select

                                        Else

                                            If objPrevClerk IsNot Nothing Then objCurrentClerk = objPrevClerk
                                            objCurrentClerk.ClerkID = lCurrentClerk
                                            objTrans = objTrans2

                                            ' The "#1" message marks a GetTrack failure, and the
                                            ' "#2" message below marks a clocking step that
                                            ' stopped the sign-on.
                                            cLog.Log(gblOptions.szAppPath, eLogType.eDebug, "Setting Existing Trans Back To Trans #1 Failed To Open")

                                            bRes = False
                                        End If

                                    Else

                                        ' This path is reached when clocking cleared bLogOff,
                                        ' including a successful clock-on for a clock-on-only
                                        ' clerk, so the outgoing clerk and transaction are put
                                        ' back.
                                        If objPrevClerk IsNot Nothing Then objCurrentClerk = objPrevClerk
                                        objCurrentClerk.ClerkID = lCurrentClerk
                                        objTrans = objTrans2
                                        cLog.Log(gblOptions.szAppPath, eLogType.eDebug, "Setting Existing Trans Back To Trans #2")

                                        bRes = False
                                    End If
                                End If

                            End If

                        End If

                        ' The tracking connection is closed on every sign-on path that found a
                        ' clerk, whether a check failed or the switch completed.
                        objTracking.Disconnect()

                    End If


                Catch ex As Exception
                    ' Any unexpected exception is logged as an error and shown unless unattended.
                    ' The lock is still released when the SyncLock block ends.
                    cLog.Log(gblOptions.szAppPath, eLogType.eDebug, "In LogonLogoff Ex: " & ex.Message, cLog.SeverityLevel.SEV_ERROR)
                    If Not bUnattended Then
                        SafeShowMsgBox("Critial Error", ex.Message, 30, "OK", "", "", "", frmPopupBase.eButtonSelected.eButton1)
                    End If
                    DoAssert(ex)

                End Try

                ' The exit log records the result and, when a transaction remains, its GUID, so
                ' each entry log line can be paired with its outcome.
                If objTrans Is Nothing Then

                    cLog.Log(gblOptions.szAppPath, eLogType.eDebug, "Out LogonLogoff Result: " & bRes & " No Trans")

                Else

                    cLog.Log(gblOptions.szAppPath, eLogType.eDebug, "Out LogonLogoff Result: " & bRes & " Return Trans: " & objTrans.TransactionGUID)
                End If

            End SyncLock

        End If

        ' The same bRes is returned from the direct path and from the Invoke path.
        Return bRes

    End Function


End Class
