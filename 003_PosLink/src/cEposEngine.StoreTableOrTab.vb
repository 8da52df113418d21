' Adds three key-function handlers and one print helper to the POS engine. Each handler takes the
' journal, the current transaction, the function record and the clerk and device context, and
' returns a KEYRETURN_STRUCT whose iRetCode, szText and bResetFunctionBarPage tell the caller
' whether the key succeeded and what to show. Storing a table or tab runs a chain of checks, then
' an optional kitchen preview, bill printing and the drawer, then stores the track, and finally
' either logs the clerk off or opens a fresh customer track. Verifying a customer picks one
' customer line, asks the operator, and can push a changed result to the loyalty service. Printing
' a transaction code takes the first customer or redeem line that has an order ID and passes it to
' the print helper.
Imports System.Threading
Imports EposDatabase

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Store Table or Tab"

    ''' <summary>
    ''' Stores the open table or tab. Each check writes its result into kr, and each later step runs
    ''' only while kr.iRetCode is still ResultOK, so the first failing check decides what the caller
    ''' sees. The order is: seating-area compulsions, general compulsions, optional KP preview, bill
    ''' printing, the cash drawer, StoreTrack, and then logoff or a new customer track. objTrans is
    ''' ByRef, so a transaction returned by GetTrack replaces the caller's reference. szCallingFunc
    ''' is used only in the debug log.
    ''' </summary>
    Private Function StoreTableOrTab_Function(ByRef objJournal As CustomControl.CustomJournal, _
                            ByRef objTrans As EposDatabase.cTransaction, _
                            objRec As EposDatabase.cFunctionsRec, _
                            ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                            ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                            ByRef objRearForm As CustomControl.frmRearScreen, _
                            ByVal bUnattended As Boolean, _
                            ByRef objRearDisplay As EposDatabase.cRearDisplay, _
                            ByRef objCCTVDevice As EposDatabase.cCCTVDevice, _
                            ByVal objSalesBroadcast As EposDatabase.cSalesBroadcast, _
                            ByVal bAlwaysLogoff As Boolean, _
                            ByVal szCallingFunc As String, _
                            ByVal objThisEcr As EposDatabase.cECRRec) As KEYRETURN_STRUCT

        ' A fresh result with empty text strings; the error branches below fill in iRetCode,
        ' szText and bResetFunctionBarPage.
        Dim kr As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        kr.szJournalText = String.Empty
        kr.szText = String.Empty

        ' MoveFromTable is cleared before the null check, so it is reset on every call, including
        ' calls that fail straight away.
        Me.MoveFromTable = Nothing
        If Not objTrans Is Nothing Then
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eDebug, "- Start - " & gblOptions.szVersionString & " V1")
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eDebug, "In StoreTableOrTab_Function : " & objTrans.TrackDescription & " From: " & szCallingFunc & " Val: " & objTrans.TotalToPay())

            ' Wraps the function record so that each behaviour switch below is read through
            ' GetFlag.
            Dim objFlags As New EposDatabase.FunctionFlags.cStoreTable(objRec)
            Dim objTransactionItem As EposDatabase.cTransactionItems
            Dim objTransItem As EposDatabase.cTransItem
            ' Captures the current sub-transaction position because the bill loop below moves
            ' TransactionPos; the value is restored once that loop ends.
            Dim iSaveTransPos As Integer = objTrans.TransactionPos

            ' Defaults to no stub. The ePrintKitchenStub flag switches it to ePrintStub, and that
            ' value is passed to every PrintBill call below.
            Dim eSavePrint As cPrinting.eStubPrintOptions = cPrinting.eStubPrintOptions.eNone
            ' bStoreOf is True unless ePrintKitchenIrrespective is set. It gates the KP preview
            ' and is also passed as both kitchen-send arguments to StoreTrack.
            Dim bStoreOf As Boolean = Not objFlags.GetFlag(EposDatabase.FunctionFlags.cStoreTable.Flags.ePrintKitchenIrrespective)

            If (objFlags.GetFlag(EposDatabase.FunctionFlags.cStoreTable.Flags.ePrintKitchenStub)) Then
                eSavePrint = cPrinting.eStubPrintOptions.ePrintStub
            End If

            ' Only table or tab tracks can be stored; any other track type goes to the "No Table
            ' Open" error at the end of this block.
            If objTrans.TrackType = EposDatabase.cTransaction.eTrackType.eTable Or objTrans.TrackType = EposDatabase.cTransaction.eTrackType.eTab Then

                ' Seating-area compulsions run first, and their result replaces kr. A non-OK
                ' result skips everything else, including StoreTrack, so nothing is stored.
                kr = CheckSeatingAreaCompulsons(objJournal, _
                                                    objTrans, _
                                                    objCurrentClerk, _
                                                    objKeyEventArgs, _
                                                    objRearForm, _
                                                    False, _
                                                    m_ObjBaseForm, _
                                                    objRearDisplay, _
                                                    objCCTVDevice, _
                                                    objSalesBroadcast)

                If kr.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

                    ' General compulsions run only after the seating-area check passes, and their
                    ' result overwrites kr again.
                    kr = CheckCompulsons(objJournal, objTrans, False, Nothing, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, objThisEcr)

                    If kr.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

                        ' The preview is offered only when kitchen sending is active and an
                        ' operator is present; unattended stores never show it.
                        If bStoreOf AndAlso Not bUnattended Then

                            ' The preview is shown when the function's eAlwaysKPPreview flag is
                            ' set; otherwise the global eDataDumpFalsePOS option decides.
                            Dim bDoKPPrev As Boolean = objFlags.GetFlag(EposDatabase.FunctionFlags.cStoreTable.Flags.eAlwaysKPPreview)

                            If Not bDoKPPrev Then
                                bDoKPPrev = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.eDataDumpFalsePOS)
                            End If

                            If bDoKPPrev Then
                                ' The preview's result replaces kr. If it is not ResultOK, the
                                ' bill, drawer and store steps below are all skipped.
                                kr = ShowKPPreview(objTrans, objCurrentClerk)
                            End If
                        End If
                        ' When no preview was shown, kr still holds the ResultOK from
                        ' CheckCompulsons, so execution continues.
                        If kr.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

                            ' Bill printing is optional and controlled by the ePrintBill flag; the
                            ' drawer and store steps run whether or not a bill is printed.
                            If objFlags.GetFlag(EposDatabase.FunctionFlags.cStoreTable.Flags.ePrintBill) Then

                                Dim bDoPrintBill As Boolean = False

                                ' With ePrintOnlyNotCashedOfItems set, a bill is printed only if
                                ' some sub-transaction that is not cashed off holds an item
                                ' flagged for a KP send. Example: if sub-transaction 1 is cashed
                                ' off and has KP items, and sub-transaction 2 is open with no KP
                                ' items, bDoPrintBill stays False and no bill is printed.
                                If objFlags.GetFlag(EposDatabase.FunctionFlags.cStoreTable.Flags.ePrintOnlyNotCashedOfItems) Then

                                    For Each objTransactionItem In objTrans.Transactions.Items
                                        If Not objTransactionItem.CashedOff Then
                                            For Each objTransItem In objTransactionItem.Items.Items
                                                ' Checks WantKPSend for indexes 1 through 16. The
                                                ' first True ends this index loop, and the check
                                                ' just below then ends the item loop for this
                                                ' sub-transaction.
                                                For i = 1 To 16
                                                    If objTransItem.WantKPSend(i) Then
                                                        bDoPrintBill = True
                                                        Exit For
                                                    End If
                                                Next
                                                If bDoPrintBill Then
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    Next

                                Else
                                    ' Without the only-not-cashed-off flag, a bill is always
                                    ' printed when ePrintBill is set.
                                    bDoPrintBill = True
                                End If


                                If bDoPrintBill Then

                                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.eDebug, "In StoreTableOrTab_Function bDoPrintBill =  " & bDoPrintBill)

                                    ' Prints one bill for each sub-transaction that is not cashed
                                    ' off. TransactionPos is pointed at that sub-transaction
                                    ' before its PrintBill call, and every call goes to this ECR's
                                    ' receipt printer.
                                    For Each objTransactionItem In objTrans.Transactions.Items
                                        If Not objTransactionItem.CashedOff Then
                                            objTrans.TransactionPos = objTransactionItem.TransPos
                                            cPrinting.PrintBill(objJournal, _
                                                    objTrans, _
                                                    1, _
                                                    objFlags.GetFlag(EposDatabase.FunctionFlags.cStoreTable.Flags.eAutoCash), _
                                                    objCurrentClerk, _
                                                    False, _
                                                    eSavePrint, _
                                                    True, _
                                                    gblOptions.cThisECR.ReceiptPrinter, _
                                                    objKeyEventArgs.SecurityClerkOverride, _
                                                    objRearForm, _
                                                    False, _
                                                    False, _
                                                    gblOptions.cThisECR, _
                                                    cPrinting.eNumSendType.ePrinter, _
                                                    InterNetOK, _
                                                    objRearDisplay, _
                                                    objCCTVDevice, _
                                                    objSalesBroadcast, _
                                                    True, _
                                                    False)
                                        End If
                                    Next

                                    ' Restores the position that was captured before the loop, so
                                    ' later steps see the same sub-transaction the key started
                                    ' with.
                                    objTrans.TransactionPos = iSaveTransPos

                                End If
                            End If

                            ' The log text says FireDrawerOnPayment, but the call made is
                            ' FireDrawerOnStore, which is given the global eOpenDrawerOnPayment
                            ' cash-drawer flag.
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eDebug, "In StoreTableOrTab_Function FireDrawerOnPayment")
                            Dim rstCashDrawers As EposDatabase.cGlobalSettings.cCashDrawerSettings = m_rstGlobalSettings.GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.eCashDrawer)
                            ' The drawer step runs before StoreTrack, so it has already happened
                            ' by the time the store result is known, even if the store then fails.
                            Dim bFired As Boolean = FireDrawerOnStore(objTrans, objCurrentClerk, objKeyEventArgs, rstCashDrawers.CashDrawerFlags(EposDatabase.cGlobalSettings.cCashDrawerSettings.eCashDrawerFlags.eOpenDrawerOnPayment), objRearDisplay, objThisEcr)
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eDebug, "In StoreTableOrTab_Function FireDrawerOnPayment bFired = " & bFired)

                            ' Records the amount to pay before the store. The OK branch compares
                            ' it with the total afterwards and only logs a warning when they
                            ' differ; it does not stop the store.
                            Dim iStartVal As Decimal = objTrans.TotalToPay
                            Dim objStore As New cTracking
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eDebug, "In StoreTableOrTab_Function StoreTrack OK Start Value: " & iStartVal)

                            ' bReleaseClerkLockOnLogoffForTabs is passed as False while bUnattended
                            ' carries the real value. bSendToKPsIfTable and bSendToKPsIfTab both
                            ' follow bStoreOf, so setting ePrintKitchenIrrespective turns both off.
                            ' bShowCantConnectError is always True here.
                            Dim objResult As cTracking.cStoreTrackResult = StoreTrack(objStore,
                            objJournal,
                            objTrans,
                            -1,
                            bStoreOf,
                            bStoreOf,
                            True,
                            False,
                            False,
                            False,
                            True,
                            objFlags.GetFlag(EposDatabase.FunctionFlags.cStoreTable.Flags.eDontDoFreeModifiers),
                            False,
                            m_objResInterface,
                            m_ObjBaseForm,
                            objFlags.GetFlag(EposDatabase.FunctionFlags.cStoreTable.Flags.eDoSplitLine),
                            objCurrentClerk,
                            objRearForm,
                            False,
                            False,
                            m_objBillLodege,
                            gblOptions.cThisECR,
                            m_objPosError,
                        "StoreTableOrTab_Function3",
                            bUnattended,
                            m_objTabNotifications,
                            gblOptions.szAppPath,
                            objRearDisplay,
                            objCCTVDevice,
                            objSalesBroadcast,
                            GetCurrentSession)

                                ' Only eOK continues to release the transaction and handle logoff.
                                ' Every other status becomes a ResultError carrying the tracking
                                ' object's error text.
                                Select Case objResult.m_eStatus

                                    Case cTracking.cStoreTrackResult.eStoreTrackStatus.eOK

                                        Dim iEnd As Decimal = objTrans.TotalToPay

                                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eDebug, "In StoreTableOrTab_Function StoreTrack OK End Value: " & iEnd)

                                        ' Example: a start value of 25.50 and an end value of
                                        ' 24.00 write a WARNING line to the debug log, and
                                        ' processing then continues normally.
                                        If iStartVal <> iEnd Then
                                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eDebug, "In StoreTableOrTab_Function WARNING VALUES DONT MATCH " & iStartVal & " <> " & iEnd)
                                        End If

                                        ' Once the track is stored, the engine releases its hold
                                        ' on the transaction before deciding whether to log off or
                                        ' open a new track.
                                        SetTransToNULL(gblOptions.szAppPath, objTrans, "StoreTableOrTab_Function")

                                        ' In table-plan mode, the mode's exit event is raised for
                                        ' the stored transaction.
                                        If TablePlanMode Then
                                            DoExitModeEvent(objTrans)
                                        End If

                                        ' Logoff is the default. Without bAlwaysLogoff, the ECR
                                        ' flag eLeaveOpColOnStore is checked first; only if it is
                                        ' clear does the clerk-security setting get a say. A
                                        ' forced bAlwaysLogoff always logs off, whatever either
                                        ' setting says.
                                        Dim bLogoff As Boolean = True

                                        If Not bAlwaysLogoff Then


                                            If gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.eLeaveOpColOnStore) Then
                                                bLogoff = False
                                            ElseIf Not gblOptions.objClerkSecurity Is Nothing Then
                                                If gblOptions.objClerkSecurity.m_bStoreSendDoesNotLogoffClerk Then
                                                    bLogoff = False
                                                End If
                                            End If

                                        Else
                                            bLogoff = True
                                        End If

                                        ' When the clerk stays logged on, a new customer-type
                                        ' track is requested for the same clerk so they can carry
                                        ' on without signing in again.
                                        If Not bLogoff Then

                                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eDebug, "In StoreTableOrTab_Function GetTrack")

                                            ' GetTrack receives the clerk's training and engineer
                                            ' status and the current mode and session. The
                                            ' result's m_objTrans becomes the new current
                                            ' transaction.
                                            With objStore.GetTrack(objJournal, _
                                                        True, _
                                                        EposDatabase.cTransaction.eTrackType.eCustomer, _
                                                        objCurrentClerk.ClerkID, _
                                                        True, _
                                                        False, _
                                                        objCurrentClerk.TrainingClerk, _
                                                        m_objStatusBarTop, _
                                                        m_objStatusBarBottom, _
                                                        -1, _
                                                        m_ObjBaseForm, _
                                                        String.Empty, _
                                                        String.Empty, _
                                                        False, _
                                                        False, _
                                                        objCurrentClerk.EngineerClerk, _
                                                        Nothing, _
                                                        objRearForm, _
                                                        m_objBillLodege, _
                                                        CurrentMode, _
                                                        objCurrentClerk, _
                                                        objTrans, _
                                                        gblOptions.cThisECR, _
                                                        bUnattended, _
                                                        Nothing, _
                                                        objRearDisplay, _
                                                        objCCTVDevice, _
                                                        objSalesBroadcast, _
                                                        "StoreTableOrTab_Function", _
                                                        GetCurrentSession, _
                                                        gblOptions.szAppPath)

                                                ' objTrans is ByRef, so this assignment hands the
                                                ' caller either the new transaction or Nothing.
                                                objTrans = .m_objTrans

                                                If Not objTrans Is Nothing Then
                                                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.eDebug, "In StoreTableOrTab_Function GetTrack OK")
                                                    ' The journal is marked to refresh on the next key
                                                    ' so that it shows the new empty transaction, and
                                                    ' the rear display is given the sign-on message.
                                                    objTrans.RefreshJournalOnNextKey = True
                                                    RearMessageSignOn(objCurrentClerk, objTrans, objRearDisplay)
                                                Else
                                                    ' If no new track could be obtained, the code falls
                                                    ' back to the same logoff call used when logoff was
                                                    ' chosen, so the clerk is not left signed on without
                                                    ' a transaction.
                                                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.eDebug, "In StoreTableOrTab_Function GetTrack Fail")
                                                    LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.eNoLogon, False, False, True, False, False, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "StoreTableOrTab_Function", objThisEcr, False)
                                                End If

                                            End With
                                        Else
                                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eDebug, "In StoreTableOrTab_Function LogonLogoff")
                                            LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.eNoLogon, False, False, True, False, False, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "StoreTableOrTab_Function2", objThisEcr, False)
                                        End If

                                    Case Else

                                        ' A failed store leaves the function bar page where it is
                                        ' and puts the tracking object's error text into szText
                                        ' for the caller to show.
                                        kr.iRetCode = EngineEnums.eNumRetCode.ResultError
                                        kr.szText = objResult.m_szError
                                        kr.bResetFunctionBarPage = False

                                End Select

                                ' Runs after every StoreTrack status, OK or not, so the tracking
                                ' object is always disconnected once a store has been attempted.
                                objStore.Disconnect()

                        End If

                    End If

                End If

            Else
                ' The transaction exists but is not a table or tab, so nothing has been checked,
                ' printed or stored.
                kr.iRetCode = EngineEnums.eNumRetCode.ResultError
                kr.szText = cUsrTxt.Txt("No Table Open")
                kr.bResetFunctionBarPage = False
            End If

            ' Logged for every non-null transaction, whichever branch set kr.
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eDebug, "Out StoreTableOrTab_Function Result: " & kr.iRetCode & " Error: " & kr.szText)

        Else
            ' With no transaction at all, the function returns straight away with the shared
            ' no-transaction message and leaves the function bar page unchanged.
            kr.bResetFunctionBarPage = False
            kr.iRetCode = EngineEnums.eNumRetCode.ResultError
            kr.szText = cUsrTxt.NoTransaction
        End If

        Return kr

    End Function

#End Region


#Region "Verify Customer"
   
    ''' <summary>
    ''' Lets the operator set a customer line's verify result by hand. If the result changed and the
    ''' loyalty interface is configured, the new result is also sent to the loyalty service, and it
    ''' is rolled back locally if that update reports an error.
    ''' </summary>
    Private Function VerifyCustomer_Function(ByRef objJournal As CustomControl.CustomJournal, _
                                   ByRef objTrans As EposDatabase.cTransaction, _
                                   objRec As EposDatabase.cFunctionsRec, _
                                   ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                   ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                   ByRef objRearForm As CustomControl.frmRearScreen, _
                                   ByVal bUnattended As Boolean, _
                                   ByRef objRearDisplay As EposDatabase.cRearDisplay, _
                                   ByRef objCCTVDevice As EposDatabase.cCCTVDevice, _
                                   ByVal objSalesBroadcast As EposDatabase.cSalesBroadcast, _
                                   ByVal objThisECR As EposDatabase.cECRRec) As KEYRETURN_STRUCT

        Dim kr As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        kr.szJournalText = String.Empty
        kr.szText = String.Empty

        Dim o As EposDatabase.cTransItem
        Dim al As Collections.ArrayList
        ' Holds only the customer lines that have a UserID; lines without one are never offered
        ' for verification.
        Dim alFiltered As New Collections.ArrayList

        If Not objTrans Is Nothing Then

            o = Nothing

            ' Only customer lines that have not been corrected are considered.
            al = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.eCustomer)

            If Not al Is Nothing AndAlso al.Count > 0 Then

                For Each o In al
                    If o.UserID.Length > 0 Then
                        alFiltered.Add(o)
                    End If
                Next

            End If

            ' With no customer line carrying a UserID, the key fails with "No Customers On
            ' Transaction".
            If alFiltered.Count > 0 Then

                ' A single candidate is taken without asking. Two or more open a selection list.
                If alFiltered.Count = 1 Then
                    o = alFiltered(0)
                Else
                    Dim ofrmList As New frmListSelection
                    Dim lItem As CustomControl.RoundedListview.RoundedListViewItem

                    ofrmList.Title = cUsrTxt.Txt("Select Customer")

                    ofrmList.AddCol(1, "XXXXXXXXXXXXXXXXXXXXXXXXXXX", "Customer")
                    ofrmList.AddCol(2, "Not Validated As StudentX", "Status")

                    ' Each list row carries its transaction item in ItemData and shows the
                    ' description plus the current verify status; any result other than student or
                    ' not-student shows as "Not Checked".
                    For Each o In alFiltered

                        lItem = New CustomControl.RoundedListview.RoundedListViewItem

                        lItem.ItemData = o
                        lItem.SetItem(1, 1, o.Description)

                        Select Case o.VerifyResult
                            Case cTransItem.eVerifyResult.eIsStudent
                                lItem.SetItem(2, 1, "Validated As Student")
                            Case cTransItem.eVerifyResult.eIsNotStudent
                                lItem.SetItem(2, 1, "Not Validated As Student")
                            Case Else
                                lItem.SetItem(2, 1, "Not Checked")
                        End Select


                        ofrmList.AddItem(lItem)

                    Next

                    ofrmList.ShowDialog(Me.m_ObjBaseForm)

                    ' Cancelling the list sets ResultError with no text, which stops the
                    ' verification below.
                    If ofrmList.DialogResult = Windows.Forms.DialogResult.OK Then
                        o = ofrmList.SelectedItem
                    Else
                        kr.bResetFunctionBarPage = False
                        kr.iRetCode = EngineEnums.eNumRetCode.ResultError
                    End If

                    ofrmList.Dispose()
                    ofrmList = Nothing

                End If

                ' Continues only when the selection succeeded and an item was actually picked.
                If kr.iRetCode = EngineEnums.eNumRetCode.ResultOK AndAlso Not o Is Nothing Then

                    If kr.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

                        Dim res As frmPopupBase.eButtonSelected
                        ' Keeps the original result so a change can be detected before calling the
                        ' loyalty service, and so it can be restored if that call fails.
                        Dim e As cTransItem.eVerifyResult = o.VerifyResult

                        Select Case o.LineType
                            Case cTransItem.eLineTypes.eCustomer

                                'Verify Associated To LC
                                If o.VerifyMethod = cTransItem.eVerifyMethod.eVerifyAssociatedLC Then
                                    ' A line verified through the associated loyalty check cannot
                                    ' be re-verified once any result is recorded. Example:
                                    ' VerifyResult eIsStudent gives ResultError with "Customer
                                    ' Already Validated As Student", and no prompt is shown.
                                    If Not o.VerifyResult = cTransItem.eVerifyResult.eVerifyNotCarriedOut Then
                                        kr.iRetCode = EngineEnums.eNumRetCode.ResultError
                                        Select Case o.VerifyResult
                                            Case cTransItem.eVerifyResult.eIsStudent
                                                kr.szText = "Customer Already Validated As Student"
                                            Case cTransItem.eVerifyResult.eIsNotStudent
                                                kr.szText = "Customer Already Validated As Not A Student"
                                        End Select
                                    End If
                                End If
                                If kr.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

                                    ' Yes marks the line as a student and No as not a student,
                                    ' both with the manual method; Cancel or any other answer
                                    ' gives ResultError.
                                    res = SafeShowMsgBox(cUsrTxt.Txt("Verify Student"), cUsrTxt.Txt("Is The Customer A Student"), 30, "Yes", "No", "Cancel", String.Empty, frmPopupBase.eButtonSelected.eButton3)

                                    Select Case res
                                        Case frmPopupBase.eButtonSelected.eButton1
                                            o.VerifyResult = cTransItem.eVerifyResult.eIsStudent
                                            o.VerifyMethod = cTransItem.eVerifyMethod.eVerifyManually
                                        Case frmPopupBase.eButtonSelected.eButton2
                                            o.VerifyResult = cTransItem.eVerifyResult.eIsNotStudent
                                            o.VerifyMethod = cTransItem.eVerifyMethod.eVerifyManually
                                        Case Else
                                            kr.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    End Select

                                    ' The loyalty service is contacted only when the answer
                                    ' differs from the saved result. Example: e = eIsNotStudent
                                    ' and the operator answers Yes, so the new eIsStudent is sent.
                                    ' Answering No leaves the result unchanged, and nothing is
                                    ' sent.
                                    If kr.iRetCode = EngineEnums.eNumRetCode.ResultOK AndAlso e <> o.VerifyResult Then

                                        ' The loyalty interface settings are read through a
                                        ' temporary cInterfaces object.
                                        Dim oLC As EposDatabase.cInterfaces.c5LoyaltyInterface
                                        With New EposDatabase.cInterfaces
                                            oLC = .GetInterFace(EposDatabase.cInterfaces.eInterfaceType.e5LoyaltyEngine, gblOptions.szAppPath)
                                        End With

                                        ' If the URL or user name is empty, no request is made and
                                        ' the manual result is kept only on the transaction line.
                                        If oLC.URL.Length > 0 AndAlso oLC.UserName.Length > 0 Then
                                            ' The client is built from the interface credentials
                                            ' and timeout together with this ECR's number and the
                                            ' location and company codes.
                                            Dim oLoyalty As New c5LoyaltyRequests(objThisECR.EcrNo, _
                                                                                  gblOptions.szAppPath, _
                                                                                  oLC.URL, _
                                                                                  oLC.UserName, _
                                                                                  oLC.Password, _
                                                                                  oLC.TimeOut, _
                                                                                  cGlobalOptions.GetOption.LocationCode, _
                                                                                  cGlobalOptions.GetOption.CompanyCode, _
                                                                                  gblOptions.szVersionString)

                                            ' Sends the new result for this customer's UserID.
                                            Dim oResult As c5LoyaltyRequests.cUpdateVerifyResult = oLoyalty.UpdateVerifyResult(o.VerifyResult, o.UserID)

                                            ' On error, the service status text is returned and
                                            ' the line goes back to its original result, so the
                                            ' transaction and the service do not disagree.
                                            If oResult.m_bError Then
                                                kr.bResetFunctionBarPage = False
                                                kr.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                kr.szText = oResult.m_szStatus
                                                o.VerifyResult = e
                                            End If

                                            oLoyalty.Dispose()

                                        End If
                                    End If
                                End If
                            ' Any other line type gets a generic "Customer ID Verified" prompt,
                            ' but Yes and No still map to the student and not-student results with
                            ' the manual method, and no loyalty update is made.
                            Case Else
                                res = SafeShowMsgBox(cUsrTxt.Txt("Verify Customer"), cUsrTxt.Txt("Customer ID Verified"), 30, "Yes", "No", "Cancel", String.Empty, frmPopupBase.eButtonSelected.eButton3)
                                Select Case res
                                    Case frmPopupBase.eButtonSelected.eButton1
                                        o.VerifyResult = cTransItem.eVerifyResult.eIsStudent
                                        o.VerifyMethod = cTransItem.eVerifyMethod.eVerifyManually
                                    Case frmPopupBase.eButtonSelected.eButton2
                                        o.VerifyResult = cTransItem.eVerifyResult.eIsNotStudent
                                        o.VerifyMethod = cTransItem.eVerifyMethod.eVerifyManually
                                    Case Else
                                        kr.iRetCode = EngineEnums.eNumRetCode.ResultError

                                End Select




                        End Select


                    End If
                End If
            Else
                ' This message covers both an empty customer list and customer lines that all lack
                ' a UserID.
                kr.bResetFunctionBarPage = False
                kr.iRetCode = EngineEnums.eNumRetCode.ResultError
                kr.szText = "No Customers On Transaction"
            End If

        Else
            kr.bResetFunctionBarPage = False
            kr.iRetCode = EngineEnums.eNumRetCode.ResultError
            kr.szText = cUsrTxt.NoTransaction
        End If

        Return kr

    End Function

#End Region

#Region "Print Accordion Code"

    ''' <summary>
    ''' Prints a transaction code for the current transaction. Customer lines and redeem lines that
    ''' have not been corrected are gathered, only those with a non-empty OrderID are kept, and the
    ''' first one is printed.
    ''' </summary>
    Private Function PrintTransactionCode_Function(ByRef objJournal As CustomControl.CustomJournal,
                                   ByRef objTrans As EposDatabase.cTransaction,
                                   objRec As EposDatabase.cFunctionsRec,
                                   ByRef objCurrentClerk As EposDatabase.cClerkRec,
                                   ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                   ByRef objRearForm As CustomControl.frmRearScreen,
                                   ByVal bUnattended As Boolean,
                                   ByRef objRearDisplay As EposDatabase.cRearDisplay,
                                   ByRef objCCTVDevice As EposDatabase.cCCTVDevice,
                                   ByVal objSalesBroadcast As EposDatabase.cSalesBroadcast,
                                   ByVal objThisECR As EposDatabase.cECRRec) As KEYRETURN_STRUCT

        Dim kr As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        kr.szJournalText = String.Empty
        kr.szText = String.Empty

        ' Stays Nothing when neither line type returns any items, which leads to the "No
        ' Transaction Codes To Print" branch below.
        Dim alFiltered As Collections.ArrayList = Nothing

        If Not objTrans Is Nothing Then

            Dim alTemp As Collections.ArrayList
            Dim oTransItem As cTransItem

            ' Customer lines are added first, so a customer line with an OrderID takes priority
            ' over a redeem line.
            alTemp = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.eCustomer)

            If Not alTemp Is Nothing AndAlso alTemp.Count > 0 Then
                If alFiltered Is Nothing Then
                    alFiltered = New Collections.ArrayList
                End If
                For Each oTransItem In alTemp
                    alFiltered.Add(oTransItem)
                Next
            End If

            ' Redeem lines are appended after the customer lines in the same list.
            alTemp = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.eRedeem)

            If Not alTemp Is Nothing AndAlso alTemp.Count > 0 Then
                If alFiltered Is Nothing Then
                    alFiltered = New Collections.ArrayList
                End If
                For Each oTransItem In alTemp
                    alFiltered.Add(oTransItem)
                Next
            End If

            If Not alFiltered Is Nothing Then

                If alFiltered.Count > 0 Then

                    ' Only lines with an OrderID can be printed; lines without one are dropped
                    ' here.
                    Dim alFinal As New ArrayList

                    For Each oTransItem In alFiltered
                        If oTransItem.OrderID.Length > 0 Then
                            alFinal.Add(oTransItem)
                        End If
                    Next

                    If alFinal.Count > 0 Then

                        ' Exit For ends the loop after the first qualifying line, so exactly one
                        ' code is printed per key press, and its OrderID and LineType are passed
                        ' to the helper. Example: if a customer line has OrderID A1 and a redeem
                        ' line has B2, only A1 is printed.
                        For Each oTransItem In alFinal
                            PrintTransactionCodeProc(0, objTrans, objCurrentClerk, objThisECR, oTransItem.OrderID, oTransItem.LineType)
                            Exit For
                        Next

                    Else
                        ' All three empty cases give the same message and leave the function bar
                        ' page unchanged.
                        kr.bResetFunctionBarPage = False
                        kr.iRetCode = EngineEnums.eNumRetCode.ResultError
                        kr.szText = cUsrTxt.Txt("No Transaction Codes To Print")
                    End If
                Else
                    kr.bResetFunctionBarPage = False
                    kr.iRetCode = EngineEnums.eNumRetCode.ResultError
                    kr.szText = cUsrTxt.Txt("No Transaction Codes To Print")
                End If
            Else
                kr.bResetFunctionBarPage = False
                kr.iRetCode = EngineEnums.eNumRetCode.ResultError
                kr.szText = cUsrTxt.Txt("No Transaction Codes To Print")
            End If

        Else
            kr.bResetFunctionBarPage = False
            kr.iRetCode = EngineEnums.eNumRetCode.ResultError
            kr.szText = cUsrTxt.NoTransaction
        End If

        Return kr

    End Function

    ''' <summary>
    ''' Resolves the receipt printer number and hands the code, the transaction, the clerk, the ECR
    ''' and this engine's location description to cPrinting.PrintTransactionCode.
    ''' </summary>
    Private Sub PrintTransactionCodeProc(iReceiptPrinterNo As Integer,
                                         objTrans As EposDatabase.cTransaction,
                                         objCurrentClerk As EposDatabase.cClerkRec,
                                         objThisECR As EposDatabase.cECRRec,
                                         szCode As String,
                                         eLineType As EposDatabase.cTransItem.eLineTypes)

        ' A printer number below 1 means "use this ECR's receipt printer". Example: the caller
        ' passes 0 and the ECR's ReceiptPrinter is 2, so printer 2 is used. With no ECR, the 0 is
        ' passed through unchanged.
        If iReceiptPrinterNo < 1 AndAlso Not objThisECR Is Nothing Then
            iReceiptPrinterNo = objThisECR.ReceiptPrinter
        End If

        ' Starts as Nothing and is passed to PrintTransactionCode; nothing in this method reads it
        ' afterwards.
        Dim objPrintDoc As cPrintDocument = Nothing

        cPrinting.PrintTransactionCode(objPrintDoc, _
                        iReceiptPrinterNo, _
                        objTrans, _
                        objCurrentClerk, _
                        objThisECR, _
                        szCode, _
                        Me.LocationDescription, _
                        eLineType)

    End Sub

#End Region

End Class
