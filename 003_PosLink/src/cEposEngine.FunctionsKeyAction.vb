' Routes a pressed POS keyboard button to the handler for its function type and returns a
' KEYRETURN_STRUCT describing the outcome. Functions_KeyAction first rejects a missing key and
' keys not allowed while the transaction is in wastage mode. It also rejects function keys that
' need a signed-on clerk when SignOnCheck fails, functions barred in report or program mode, and
' functions that need a transaction when none exists. It then logs entry, clears journal-select
' and table multi-select state, dispatches through one large Select Case and logs the exit.
' Finally it updates kiosk start-screen state and resets the shared keypad, unless a digit or
' quantity key just filled it.
Option Explicit On

Imports PosLink
Imports PosLink.EngineEnums
Imports CustomControl.KeyboardControl
Imports PosLink.mainModule
Imports EposDatabase
Imports EposDatabase.FunctionFlags
Imports CustomControl
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Math
Imports System.Data.SqlClient
Imports System.Web.HttpUtility
Imports EposComms
Imports EposWebComms
Imports EposWebComms.cWebRequest
Imports CustomControl.cKeyBoardMove
Imports System.Linq
Imports SoapApis.cTemplatePrinter
Imports HoneywellDriver
Imports Newtonsoft.Json
Imports System.ServiceProcess
Imports System.Web.HttpServerUtility
Imports SoapApis.CoolBankApi.CoolBankApiRequests.StaffLoginApi
Imports SoapApis.KpayApi.KpayApiRequests.CardHolderGet
Imports SoapApis.KpayApi.KpayApiRequests.TokenGet
Imports SoapApis.KpayApi.KpayApiRequests.AccountGet
Imports SoapApis.KpayApi.KpayApiRequests.TransactionPost
Imports SoapApis.KpayApi.KpayApiRequests.CardHolderPost
Imports SoapApis.KpayApi.KpayApiRequests.AccountsGet
Imports CommideaApi.CommideaApiRequests.EndOfDayAutoAdjust
Imports CommideaApi.CommideaApiRequests.LogoutApi
Imports CommideaApi.CommideaApiRequests.ReportTesting
Imports CommideaApi.CommideaApiRequests.StayOffline
Imports xmlHelper
Imports BarcodeEncoding
Imports SagePayApi.SagePayApiRequests.Association
Imports fastJSON


Namespace Global.PosLink

    Partial Public Class cEposEngine
        Inherits cEngineBase


#Region "Functions_KeyAction"

        ''' ----------------------------------------------------------------------------
        ''' <summary>
        ''' Deals with functionality when a keyboard function key is pressed.
        ''' </summary>
        ''' <param name="objJournal"></param>
        ''' <param name="objTrans"></param>
        ''' <param name="objKey"></param>
        ''' <param name="objFromKeyboard"></param>
        ''' <param name="bFromSignOnCheck"></param>
        ''' <param name="bFromMacro"></param>
        ''' <param name="exItemData"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' ----------------------------------------------------------------------------
        Private Function Functions_KeyAction(ByRef objJournal As CustomControl.CustomJournal, _
                                    ByRef objTrans As cTransaction, _
                                    ByRef objKey As KeyboardControl.cButton, _
                                    ByRef objFromKeyboard As CustomControl.KeyboardControl, _
                                    ByVal bFromSignOnCheck As Boolean, _
                                    ByVal bFromMacro As Boolean, _
                                    ByVal exItemData As String, _
                                    ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                    ByRef objRearForm As CustomControl.frmRearScreen, _
                                    ByVal bUnattended As Boolean, _
                                    ByVal objRearDisplay As cRearDisplay, _
                                    ByRef objSalesBroadcast As cSalesBroadcast, _
                                    ByRef objCCTVDevice As cCCTVDevice, _
                                    ByVal szKeypadValue As String, _
                                    ByRef objCurrentClerk As cClerkRec, thisEcr As cECRRec) As KEYRETURN_STRUCT

            ' ret is the one result object returned on every path, and it starts as success with
            ' empty text. A case that calls a handler replaces it whole. A case that only touches
            ' keypad or screen state keeps these defaults and changes just the fields it sets.
            Dim ret As New KEYRETURN_STRUCT
            ret.szText = String.Empty
            ret.iRetCode = EngineEnums.eNumRetCode.ResultOK

            'No key passed in
            If objKey Is Nothing Then
                ' A missing key is rejected before any cache lookup, logging, keypad reset or
                ' kiosk update. bResetFunctionBarPage is cleared so the caller keeps the current
                ' function bar page in place.
                ret.iRetCode = EngineEnums.eNumRetCode.ResultError
                ret.bResetFunctionBarPage = False
                ret.szText = cUsrTxt.Txt("Invalid Key")
                Functions_KeyAction = ret
                Exit Function
            End If

            ' Stays Nothing when the cache has no record for a function key's offset. In that case
            ' the whole logging and dispatch block below is skipped, and only the tracking, kiosk
            ' and keypad cleanup runs, returning the default success result.
            Dim objThisFunctionRec As cFunctionsRec = Nothing
            ' Lives for the whole call and is disconnected and released only after dispatch, so
            ' its lifetime brackets whichever handler runs below.
            Dim objTracking As cTracking = New cTracking
            ' One cFunctions instance answers the wastage, sign-on, record lookup and key-type
            ' questions below. It is released once the mode checks are done, before any handler
            ' runs.
            Dim objFunctionsCache As cFunctions = New cFunctions

            ' -1 marks no clerk. The sign-on test treats any ID below 1 as signed off, so a clerk
            ' object whose ClerkID is 0 is handled exactly like no clerk at all.
            Dim lLogonID As Long = -1
            ' Holds per-type metadata read below: the report and program mode permissions, the
            ' transaction requirement and the description. It stays Nothing when no record was
            ' resolved or GetFunction finds no match, which turns off both the mode check and the
            ' transaction check.
            Dim objFuncKeyType As cFunctions.cFunctionKeyTypes = Nothing

            ' Past the null-key guard the default becomes success with the function bar page
            ' reset. A case that does not replace ret keeps this.
            ret.iRetCode = EngineEnums.eNumRetCode.ResultOK
            ret.bResetFunctionBarPage = True

            If Not objCurrentClerk Is Nothing Then lLogonID = objCurrentClerk.ClerkID

            ' The wastage gate runs before the sign-on and mode checks, so a key barred in wastage
            ' mode fails with the wastage message even if a later check would also refuse it. When
            ' objTrans is Nothing the gate is skipped entirely.
            If Not objTrans Is Nothing AndAlso objTrans.WastageFlags.IsWastage Then
                If Not objFunctionsCache.AllowedInWastageMode(objKey) Then
                    ret.bResetFunctionBarPage = False
                    ret.iRetCode = EngineEnums.eNumRetCode.ResultError
                    ret.szText = cUsrTxt.Txt("Function Not Allowed In Wastage Mode")

                    Functions_KeyAction = ret
                    Exit Function
                End If
            End If

            ' Set True only for keys that are not function keys. Its only use below is as an
            ' argument to RedeemWebVoucher_Function.
            Dim bFoodOrderingLineChangeFunction As Boolean = False
            ' Function keys are looked up by KeyOffset in the functions cache. Any other key type
            ' carries the function type directly in KeyOffset, so a bare record is built from it
            ' instead.
            If objKey.KeyType = cButton.enumKeyTypes.eFunctionKey Then
                ' The sign-on requirement is checked only for function keys, never for keys in the
                ' Else branch. Because And does not short-circuit, MustBeSignedOn is evaluated
                ' even when a clerk is signed on. Example: with no clerk (lLogonID = -1) and
                ' MustBeSignedOn True, SignOnCheck runs.
                If lLogonID < 1 And objFunctionsCache.MustBeSignedOn(objKey.KeyOffset) Then
                    'Check to see if they are allowed to log-on (set here so transactions can be added back into the till)
                    ret = SignOnCheck(objJournal, objTrans, objFromKeyboard, bFromMacro, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, thisEcr)
                    ' Any non-OK sign-on result is returned unchanged, so the caller sees
                    ' SignOnCheck's own text and flags rather than a message from this method.
                    If ret.iRetCode <> cFunctions.FunctionErrorTypes.ResultOK Then
                        Functions_KeyAction = ret
                        Exit Function
                    End If
                End If
                objThisFunctionRec = objFunctionsCache.FindCache(objKey.KeyOffset)

            Else
                ' Only m_eFunctionType is set on this record; every other field keeps what a new
                ' cFunctionsRec holds. That includes m_lFunctionNo, which the keypad log lines
                ' below print, and any setting a handler reads from the record.
                objThisFunctionRec = New EposDatabase.cFunctionsRec
                objThisFunctionRec.m_eFunctionType = CType(objKey.KeyOffset, EposDatabase.cFunctions.FunctionKey)
                bFoodOrderingLineChangeFunction = True
            End If

            ' Mode counts as valid unless key-type metadata exists and forbids it. A function type
            ' that GetFunction does not know is therefore allowed in every mode.
            Dim bValidMode As Boolean = True
            Dim bNeedsCurrentTransaction As Boolean = False
            If Not objThisFunctionRec Is Nothing Then
                objFuncKeyType = objFunctionsCache.GetFunction(objThisFunctionRec.m_eFunctionType)
            End If

            'Check if function is valid in the current mode
            If Not objFuncKeyType Is Nothing Then
                bNeedsCurrentTransaction = objFuncKeyType.m_bNeedsCurrentTransaction
                ' Only report mode and program mode restrict functions; in any other mode every
                ' resolved function passes. Example: in report mode, a key type whose
                ' m_bReportsScreen is False sets bValidMode False, and the key is refused just
                ' below.
                Select Case CurrentMode
                    Case EngineEnums.eMode.eReportMode
                        If Not objFuncKeyType.m_bReportsScreen Then bValidMode = False
                        '
                    Case EngineEnums.eMode.eProgramMode
                        If Not objFuncKeyType.m_bProgramming Then bValidMode = False
                        '
                End Select
            End If


            'Remove from memory
            objFunctionsCache = Nothing

            ' A refused mode returns an error without resetting the function bar page. The message
            ' names the function through its description when metadata exists and is generic
            ' otherwise.
            If bValidMode = False Then
                ret.bResetFunctionBarPage = False
                ret.iRetCode = EngineEnums.eNumRetCode.ResultError
                If Not objFuncKeyType Is Nothing Then
                    ret.szText = cUsrTxt.Txt("Function #1 Not Valid In This Mode", objFuncKeyType.m_szDescription)
                Else
                    ret.szText = cUsrTxt.Txt("Function Not Valid In This Mode")
                End If
                Functions_KeyAction = ret
                Exit Function
            End If

            ' Only functions flagged as needing a current transaction are refused here when
            ' objTrans is Nothing. Every other handler below can be reached with a Nothing
            ' transaction.
            If bNeedsCurrentTransaction = True AndAlso objTrans Is Nothing Then
                ret.bResetFunctionBarPage = False
                ret.iRetCode = EngineEnums.eNumRetCode.ResultError
                ret.szText = cUsrTxt.NoTransaction
                Functions_KeyAction = ret
                Exit Function
            End If

            'Keypad logging
            Dim bKeyPadUpdated As Boolean = False

            ' Entry logging, the clearing of journal and table-plan state, the dispatch and exit
            ' logging all depend on a resolved function record.
            If Not objThisFunctionRec Is Nothing Then

                ' The key caption is appended in brackets. For function type value 42, function
                ' number 7 and caption Pay, the line reads "In Func: 42 No: 7 Trans: <track
                ' description> (Pay)".
                Dim szFunctionKeyString As String = ""
                If Not objKey Is Nothing Then szFunctionKeyString = "(" & objKey.KeyText & ")"

                If Not objTrans Is Nothing Then
                    ' The function type is logged as its integer value, so a reader of the keypad
                    ' log maps numbers back to FunctionKey members. The transaction form adds
                    ' TrackDescription, and the other branch writes NoTrans in its place.
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.KeypadHits, _
                        "In Func: " & CInt(objThisFunctionRec.m_eFunctionType) & _
                        " No: " & CStr(objThisFunctionRec.m_lFunctionNo) & _
                        " Trans: " & objTrans.TrackDescription & _
                        " " & szFunctionKeyString)
                Else
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.KeypadHits, _
                        "In Func: " & CInt(objThisFunctionRec.m_eFunctionType) & _
                        " No: " & CStr(objThisFunctionRec.m_lFunctionNo) & _
                        " NoTrans " & szFunctionKeyString)
                End If

                ' Every function except hold/resume ends an active journal select mode before its
                ' handler runs, so those handlers start with the journal in normal mode.
                ' HoldResume_Function is the only case that starts with the select mode still in
                ' effect.
                If Not objThisFunctionRec.m_eFunctionType = cFunctions.FunctionKey.eHoldResume Then
                    If m_objJournalSelectMode.m_eMode <> EngineEnums.EnumJournalSelectMode.None Then
                        HandleJournalSelectModeChange(objJournal, EngineEnums.EnumJournalSelectMode.None, objTrans)
                    End If
                End If

                'Changes multi-select mode from table plan if moving to another function button
                If Not objThisFunctionRec.m_eFunctionType = cFunctions.FunctionKey.eJoinTables Then

                    ' Pressing any function other than join tables turns table-plan multi-select
                    ' off, so a multi-selection survives only across join-tables presses. The
                    ' guard allows for a table plan that has not been created.
                    If Not m_objTablePlan Is Nothing Then
                        m_objTablePlan.MultiSelectMode = False
                    End If
                End If


                ' One branch runs per press. A handler call replaces ret entirely, including the
                ' bResetFunctionBarPage default set above. A function type with no matching Case
                ' leaves ret as it was: success, unless SignOnCheck supplied different fields.
                Select Case objThisFunctionRec.m_eFunctionType

                    ' Handlers on m_objFunctionEngine are called only when that engine exists.
                    ' Otherwise ret keeps its success default and the key has no visible effect.
                    Case cFunctions.FunctionKey.eSeatingAreaDefaultKeyboard
                        If Not m_objFunctionEngine Is Nothing Then
                            ret = m_objFunctionEngine.SeatingAreaDefaultKeyboard_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objFromKeyboard, thisEcr)
                        End If

                    Case cFunctions.FunctionKey.eResetStockCountDown
                        If Not m_objFunctionEngine Is Nothing Then
                            ' Same engine guard. Unlike the other engine calls, this one also
                            ' receives the unattended flag.
                            ret = m_objFunctionEngine.ResetStockCountDown_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objFromKeyboard, thisEcr, bUnattended)
                        End If

                    Case cFunctions.FunctionKey.eNutritionInfo
                        ' Receives the source keyboard as well as the journal and the current
                        ' transaction.
                        ret = NutritionInfo_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objFromKeyboard)

                    Case cFunctions.FunctionKey.ePrintVoucher
                        If Not m_objFunctionEngine Is Nothing Then
                            ' Same engine guard. This handler receives the current clerk and the
                            ' terminal record but not the keyboard.
                            ret = m_objFunctionEngine.PrintVoucher_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk, thisEcr)
                        End If

                    Case cFunctions.FunctionKey.eCustomerValidation
                        If Not m_objFunctionEngine Is Nothing Then
                            ' Same engine guard. This handler receives the full set of rear form,
                            ' rear display, sales broadcast and CCTV objects plus the unattended
                            ' flag.
                            ret = m_objFunctionEngine.CustomerValidation_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, objCurrentClerk, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, thisEcr)
                        End If

                    Case cFunctions.FunctionKey.ePrintStockCount
                        ' Receives only the record and the event args, with no transaction or
                        ' clerk, so it does not depend on a sale being open.
                        ret = PrintStockCount_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eAddGiftCard
                        ' Receives the display, broadcast and CCTV objects but neither the
                        ' unattended flag nor the terminal record.
                        ret = AddGiftCard_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice)

                    Case cFunctions.FunctionKey.eEcrStatusView
                        ' Like the table info, enable/disable table and several later handlers,
                        ' this one takes only the record and the event args.
                        ret = EcrStatusView_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.ePrintLabels
                        ' Forwards bFromMacro, so a press replayed by a macro reaches the handler
                        ' marked as such; the terminal record is passed last.
                        ret = PrintLabels_Function(objJournal, objTrans, objThisFunctionRec, bFromMacro, objKeyEventArgs, objRearForm, objCurrentClerk, thisEcr)

                    Case cFunctions.FunctionKey.eTableInfo
                        ret = TableInfo_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eEnableDisableTable
                        ret = EnableDisableTable_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eViewWastageRecord
                        ' The wastage-record, waiting-list, kiosk-order and in-store-order viewers
                        ' share one argument list: journal, transaction, record, macro flag, event
                        ' args, rear form and current clerk.
                        ret = ViewWastageRecord_Function(objJournal, objTrans, objThisFunctionRec, bFromMacro, objKeyEventArgs, objRearForm, objCurrentClerk)

                    Case cFunctions.FunctionKey.eViewWaitingList
                        ret = ViewWaitingList_Function(objJournal, objTrans, objThisFunctionRec, bFromMacro, objKeyEventArgs, objRearForm, objCurrentClerk)

                    Case cFunctions.FunctionKey.eViewKioskOrders
                        ret = ViewKioskOrders_Function(objJournal, objTrans, objThisFunctionRec, bFromMacro, objKeyEventArgs, objRearForm, objCurrentClerk)

                    Case cFunctions.FunctionKey.eViewInStoreOrders
                        ret = ViewInStoreOrders_Function(objJournal, objTrans, objThisFunctionRec, bFromMacro, objKeyEventArgs, objRearForm, objCurrentClerk)
                    Case cFunctions.FunctionKey.eStockTaking
                        ' The trailing False is a fixed value at this call site; the handler also
                        ' gets the transaction and the current clerk.
                        ret = StockTaking_Function(objThisFunctionRec, objTrans, objCurrentClerk, False)

                        '------------------------------------------------------------------------------
                    Case cFunctions.FunctionKey.eHotelCheckRoomBalance
                        ' The two hotel room functions use identical argument lists, ending with
                        ' the rear display, CCTV device, sales broadcast and terminal record.
                        ret = CheckRoomBalance_Function(objJournal, objTrans, objThisFunctionRec, bFromMacro, objKeyEventArgs, objRearForm, objCurrentClerk, objRearDisplay, objCCTVDevice, objSalesBroadcast, thisEcr)

                        '------------------------------------------------------------------------------
                    Case cFunctions.FunctionKey.eHotelEnterRoomNo
                        ret = EnterRoomNo_Function(objJournal, objTrans, objThisFunctionRec, bFromMacro, objKeyEventArgs, objRearForm, objCurrentClerk, objRearDisplay, objCCTVDevice, objSalesBroadcast, thisEcr)

                        '-----------------------------------------------------------------------------------------------------
                    Case cFunctions.FunctionKey.ePriorityOrder
                        ' Receives the journal and transaction but no clerk, unlike most handlers
                        ' that change a sale.
                        ret = PriorityOrder_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs)

                        '------------------------------------------------------------------------------
                    Case cFunctions.FunctionKey.eDisableTimedEvents
                        ret = DisableTimedEvents_Function(objThisFunctionRec, objKeyEventArgs)
                        '------------------------------------------------------------------------------

                    Case cFunctions.FunctionKey.eUpdateRearImages
                        ret = UpdateRearImages_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eShowWebOrders
                        ' Web orders and kitchen orders both receive the transaction last, after
                        ' the record and the event args.
                        ret = ShowWebOrders_Function(objThisFunctionRec, objKeyEventArgs, objTrans)

                    Case cFunctions.FunctionKey.eViewKitchenOrders
                        ret = ViewKitchenOrders_Function(objThisFunctionRec, objKeyEventArgs, objTrans)

                    Case cFunctions.FunctionKey.eEmployeeInfo
                        ' Receives the widest set of context passed to any viewer: transaction,
                        ' journal, clerk, rear form, unattended flag and every rear-display, CCTV
                        ' and broadcast object.
                        ret = EmployeeInfo_Function(objThisFunctionRec, objKeyEventArgs, objTrans, objJournal, objCurrentClerk, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                    Case cFunctions.FunctionKey.eCheckStockBalance
                        ret = CheckStockBalance_Function(objTrans, objThisFunctionRec, objKeyEventArgs)
                        '------------------------------------------------------------------------------

                    Case cFunctions.FunctionKey.eClerkMessages
                        ' Passes a fixed False as its third argument, after the current clerk.
                        ret = ClerkMessages_Function(objThisFunctionRec, objCurrentClerk, False, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eViewDeposits
                        ret = ViewDeposits_Function(objThisFunctionRec, objKeyEventArgs, objTrans)

                    Case cFunctions.FunctionKey.eViewLedgers
                        ret = ViewLedgers_Function(objThisFunctionRec, objKeyEventArgs, objTrans)
                    Case cFunctions.FunctionKey.eBrightness
                        ret = Brightness_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eChangeTrackOwner
                        ' Receives the transaction before the journal, the reverse of the usual
                        ' order in this dispatch.
                        ret = ChangeTrackOwner_Function(objTrans, objJournal, objThisFunctionRec, objCurrentClerk, objKeyEventArgs)


                    Case cFunctions.FunctionKey.eViewCurrentPlayLinkGuests
                        ret = ViewCurrentPlayLinkGuests_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.ePlayLinkTimeBookings
                        ' Receives the source keyboard as well as the clerk, the unattended flag
                        ' and the display objects.
                        ret = PlayLinkBookings_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, bUnattended, objCurrentClerk, objFromKeyboard, objSalesBroadcast, objRearDisplay, objCCTVDevice)

                    Case cFunctions.FunctionKey.eEnterFloatAmount
                        ' Receives the terminal record and the unattended flag after the rear
                        ' display.
                        ret = EnterFloatAmount_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearDisplay, thisEcr, bUnattended)

                    Case cFunctions.FunctionKey.eKPRedirect
                        ' KP redirect gets the transaction and KV redirect below does not; both
                        ' get the record and the event args.
                        ret = KPRedirect_Function(objTrans, objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eKVRedirect
                        ret = KVRedirect_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eGetStockNetTillUpdates
                        ' Receives the transaction, the clerk and the unattended flag.
                        ret = GetStockNetTillUpdates_Function(objThisFunctionRec, objTrans, objCurrentClerk, objKeyEventArgs, bUnattended)

                    Case cFunctions.FunctionKey.eReceiptHistory
                        ret = ReceiptHistory_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eCaptureCreditCardDetails
                        ret = CaptureCreditCardDetails_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice)

                    Case cFunctions.FunctionKey.eTrackSpendLimit
                        ' The argument list is split across lines but follows the common order:
                        ' journal, transaction, record, clerk, event args and then the display
                        ' objects.
                        ret = TrackSpendLimit_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk,
                                                      objKeyEventArgs, objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast)

                    Case cFunctions.FunctionKey.ePrintSpooler
                        ret = PrintSpooler_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eBillPayments
                        'Popup the bill screen option. If they select bill payment it will add it to the transaxtion.
                        'It will remain on the screen until they select to pay the bill.
                        ret = EFTBillLodging_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, objCurrentClerk, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, gblOptions.szAppPath, thisEcr)

                    Case cFunctions.FunctionKey.eChangeQuickServiceLayout
                        ' Receives the terminal record last, after the display, broadcast and CCTV
                        ' objects.
                        ret = ChangeQuickServicelayout_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, thisEcr)

                    Case cFunctions.FunctionKey.eChangeDefaultKeyboard
                        ' Receives the transaction first, then the record and the event args.
                        ret = ChangeDefaultKeyboard_Function(objTrans, objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.ePrintProgram
                        ret = PrintProgram_Function(objThisFunctionRec, objKeyEventArgs, objCurrentClerk)

                    Case cFunctions.FunctionKey.eTableFoodWaitingTime
                        ret = TableFoodWaitingTime_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eTrackInfo
                        ' Receives the journal, transaction, clerk and unattended flag but none of
                        ' the display objects.
                        ret = TrackInfo_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk, bUnattended)

                    Case cFunctions.FunctionKey.eKVTicketInfo
                        ret = KVTicketInfo_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eNextSeat
                        ' Receives the rear form, unlike the neighbouring journal-info handlers.
                        ret = NextSeat_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm)

                    Case cFunctions.FunctionKey.eTerminalRestrictions
                        ret = ViewTerminalRestrictions_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eStockLinkEndOfDay
                        ret = StockLinkEndOfDay_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eJournalItemInfo
                        ret = JournalItemInfo_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eStockLinkEndOfSession
                        ret = StockLinkEndOfSession_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eEndOfDay
                        ' Takes the unattended flag before the rear display and the terminal
                        ' record.
                        ret = EndOfDay_Function(objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk, bUnattended, objRearDisplay, thisEcr)
                        ' Only on success are journal text and an offset filled in for the caller.
                        ' lJournalOffset holds the function type's integer value; on failure both
                        ' fields stay as the handler returned them.
                        If ret.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                            ret.szJournalText = cUsrTxt.Txt("End Of Day")
                            ret.lJournalOffset = CInt(objThisFunctionRec.m_eFunctionType)
                        End If

                    Case cFunctions.FunctionKey.eEndOfSession
                        ' The argument order differs from EndOfDay_Function: here the clerk comes
                        ' before the event args and the unattended flag comes last.
                        ret = EndOfSession_Function(objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearDisplay, thisEcr, bUnattended)
                        ' Same success-only pattern as end of day, but with End Of Session as the
                        ' journal text.
                        If ret.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                            ret.szJournalText = cUsrTxt.Txt("End Of Session")
                            ret.lJournalOffset = CInt(objThisFunctionRec.m_eFunctionType)
                        End If

                    Case cFunctions.FunctionKey.eManualBarCodeEntry
                        ' Passes a fixed False as the eighth argument and forwards szKeypadValue,
                        ' the keypad value supplied by the caller.
                        ret = ManualBarCodeEntry_Function(objJournal, objTrans, objThisFunctionRec, objFromKeyboard, bFromMacro, objKeyEventArgs, objRearForm, False, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, szKeypadValue)

                    Case cFunctions.FunctionKey.eManualPluEntry
                        ' The argument order differs from ManualBarCodeEntry_Function: the clerk
                        ' comes before the event args, and the fixed False follows the rear form.
                        ret = ManualPluEntry_Function(objJournal, objTrans, objThisFunctionRec, objFromKeyboard, bFromMacro, objCurrentClerk, objKeyEventArgs, objRearForm, False, objRearDisplay, objSalesBroadcast, objCCTVDevice, szKeypadValue)

                    Case cFunctions.FunctionKey.eSendProgramToStockNet
                        ' The two StockNet program transfers take only the event args; no function
                        ' record is passed.
                        ret = SendProgramToStocknet_Function(objKeyEventArgs)

                    Case cFunctions.FunctionKey.eGetProgramFromStockNet
                        ret = GetProgramFromStocknet_Function(objKeyEventArgs)

                    Case cFunctions.FunctionKey.ePaperFeed
                        ret = PaperFeed_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eResendFourthExport
                        ret = ResendFourthExport_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.ePLUDisabled
                        ' The PLU disabled and PLU stock quantity reports both receive the current
                        ' clerk after the event args.
                        ret = PluDisabledReport_Function(objThisFunctionRec, objKeyEventArgs, objCurrentClerk)

                    Case cFunctions.FunctionKey.ePLUStockQty
                        ret = PluStockQtyReport_Function(objThisFunctionRec, objKeyEventArgs, objCurrentClerk)

                        '------------------------------------------------------------------------------
                        ' Reports
                        '------------------------------------------------------------------------------
                    Case cFunctions.FunctionKey.eServiceEFTReport
                        ' The EFT provider reports from here to VerifonePointReport_Function all
                        ' take the same four arguments: record, event args, clerk and unattended
                        ' flag.
                        ret = eServiceEFTReport_Function(objThisFunctionRec, objKeyEventArgs, objCurrentClerk, bUnattended)

                    Case cFunctions.FunctionKey.ePAXReport
                        ret = PAXReport_Function(objThisFunctionRec, objKeyEventArgs, objCurrentClerk, bUnattended)

                    Case cFunctions.FunctionKey.eWorldPayReport
                        ret = WorldPayReport_Function(objThisFunctionRec, objKeyEventArgs, objCurrentClerk, bUnattended)

                    Case cFunctions.FunctionKey.eSagePayReport
                        ret = SagePayReport_Function(objThisFunctionRec, objKeyEventArgs, objCurrentClerk, bUnattended)
                    Case cFunctions.FunctionKey.eVerifonePointReport
                        ret = VerifonePointReport_Function(objThisFunctionRec, objKeyEventArgs, objCurrentClerk, bUnattended)

                    Case cFunctions.FunctionKey.eWorldPayConfig
                        ' Configuration takes only the record and the event args, unlike the
                        ' provider reports around it.
                        ret = WorldPayConfig_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eSendOffLineTransactions
                        ' GetDeviceDetails chooses the EFT device for this terminal. When no
                        ' device comes back, ret is only partly updated: the error code is set,
                        ' and the message is set only when m_bCancel is False. A cancel therefore
                        ' returns an error with whatever text ret already held.
                        Dim objResult = GetDeviceDetails(thisEcr, False, Nothing)
                        If Not objResult.m_objSelectedDevice Is Nothing Then
                            ' ret is replaced by the send result only when a device was selected;
                            ' the fixed flags and Nothing are the same on every press.
                            ret = SendOffLineTransactions(False, Nothing, True, objResult.m_objSelectedDevice, objCurrentClerk, objKeyEventArgs, False)
                        Else
                            ret.iRetCode = EngineEnums.eNumRetCode.ResultError
                            If objResult.m_bCancel = False Then
                                ret.szText = cUsrTxt.Txt("No EFT Devices Configured")
                            End If
                        End If

                    Case cFunctions.FunctionKey.eCommideaUpdateApp
                        ' The three Commidea and PaySense calls here follow the report pattern,
                        ' and only the two reports also receive the unattended flag.
                        ret = CommideaUpdateApp_Function(objThisFunctionRec, objKeyEventArgs, objCurrentClerk)
                    Case cFunctions.FunctionKey.eCommideaReport
                        ret = CommideaReport_Function(objThisFunctionRec, objKeyEventArgs, objCurrentClerk, bUnattended)
                    Case cFunctions.FunctionKey.ePaySenseReport
                        ret = PaySenseReport_Function(objThisFunctionRec, objKeyEventArgs, objCurrentClerk, bUnattended)
                    Case cFunctions.FunctionKey.eEmployeeRewards
                        ' Passes String.Empty as the third argument, before the clerk and the
                        ' transaction.
                        ret = EmployeeRewards_Function(objThisFunctionRec, objKeyEventArgs, String.Empty, objCurrentClerk, objTrans, objRearForm, objJournal, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                    Case cFunctions.FunctionKey.eViewTableBookings
                        ret = ViewTableBookings_Function(objTrans, objCurrentClerk, objJournal, objRearForm, objThisFunctionRec, objKeyEventArgs, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice)

                    Case cFunctions.FunctionKey.eReservationWalkIn
                        ' Passes a fixed False as the third argument, after the transaction and
                        ' the record.
                        ret = ReservationWalkIn_Function(objTrans, objThisFunctionRec, False, objKeyEventArgs, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk)

                    Case cFunctions.FunctionKey.eHelpCall
                        ret = HelpCall_Function(objThisFunctionRec, objKeyEventArgs)
                        ' The flag is set after the call, so it overrides whatever
                        ' HelpCall_Function returned.
                        ret.bIgnoreEventsDispatch = True ' Causes problems with the back button. It keeps on resetting to first

                    Case cFunctions.FunctionKey.eChangeLanguage
                        ret = ChangeLanguage_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                    Case cFunctions.FunctionKey.eEFTInfo

                        ' Uses the same device selection and cancel handling as sending offline
                        ' transactions above.
                        Dim objResult = GetDeviceDetails(thisEcr, False, Nothing)
                        If Not objResult.m_objSelectedDevice Is Nothing Then
                            ' Only report mode passes the report viewer m_objReportViewer. Program
                            ' mode and every other mode pass Nothing, so those two branches behave
                            ' identically.
                            Select Case CurrentMode
                                Case EngineEnums.eMode.eReportMode
                                    ret = EFTInfo_Function(objThisFunctionRec, m_objReportViewer, objResult.m_objSelectedDevice, objKeyEventArgs, objCurrentClerk, False)
                                Case EngineEnums.eMode.eProgramMode
                                    ret = EFTInfo_Function(objThisFunctionRec, Nothing, objResult.m_objSelectedDevice, objKeyEventArgs, objCurrentClerk, False)
                                Case Else
                                    ret = EFTInfo_Function(objThisFunctionRec, Nothing, objResult.m_objSelectedDevice, objKeyEventArgs, objCurrentClerk, False)
                            End Select
                        Else
                            ' As above, a cancelled device choice leaves the text untouched while
                            ' still flagging an error.
                            ret.iRetCode = EngineEnums.eNumRetCode.ResultError
                            If objResult.m_bCancel = False Then
                                ret.szText = cUsrTxt.Txt("No EFT Devices Configured")
                            End If
                        End If

                    Case cFunctions.FunctionKey.eCommideaLogOut
                        ' Log-out and stay-offline both take only the record, the event args and
                        ' the clerk.
                        ret = CommideaLogout_Function(objThisFunctionRec, objKeyEventArgs, objCurrentClerk)

                    Case cFunctions.FunctionKey.eCommideaStayOffline
                        ret = CommideaStayOffLine_Function(objThisFunctionRec, objKeyEventArgs, objCurrentClerk)


                    Case cFunctions.FunctionKey.eIntervalDrinks
                        ' Receives the unattended flag last, after the CCTV and broadcast objects.
                        ret = IntervalDrinks_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, objCurrentClerk, objRearDisplay, objCCTVDevice, objSalesBroadcast, bUnattended)

                    Case cFunctions.FunctionKey.eTransferClerkLock
                        ret = TransferClerkLock_Function(objThisFunctionRec, objKeyEventArgs, objTrans)

                    Case cFunctions.FunctionKey.eTransferPOSSales
                        ' Also receives the engine field m_objPosError, which no other case here
                        ' passes.
                        ret = MoveClerkTrackToClerk_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, objCurrentClerk, m_objPosError, thisEcr, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                        'Keeping for legacy purposes
                    Case cFunctions.FunctionKey.eSendTransferSales
                        ' Takes only the record and the event args.
                        ret = SendAllSalesToStockNet_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eLoadBusinessSheet
                        ret = LoadBusinessSheet_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eSellOneOfEachPLU
                        ' The return value is discarded, so ret stays at its pre-dispatch value. A
                        ' fixed 0 is passed as the tenth argument.
                        SellOneOfEachPLU(objJournal, objFromKeyboard, objTrans, objKeyEventArgs, objRearForm, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, 0, bUnattended)

                    Case cFunctions.FunctionKey.eAllocateBiometricDevice
                        ret = AllocateBioMetricDevice_Function(objThisFunctionRec, objKeyEventArgs, objCurrentClerk)

                    Case cFunctions.FunctionKey.eRedeemWebVoucher
                        ' Receives exItemData together with bFoodOrderingLineChangeFunction, which
                        ' is True here only when the pressed key was not a function key.
                        ret = RedeemWebVoucher_Function(objJournal, objFromKeyboard, objTrans, objThisFunctionRec, bFromMacro, exItemData, bFoodOrderingLineChangeFunction, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, thisEcr)

                    Case cFunctions.FunctionKey.eRedeemReceiptVoucher
                        ' Takes the terminal record as its first argument, unlike the web voucher
                        ' call above.
                        ret = RedeemReceiptVoucher(thisEcr, objJournal, objFromKeyboard, objTrans, objThisFunctionRec, bFromMacro, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice)

                    Case cFunctions.FunctionKey.ePrintReceiptWithTemplate
                        ret = PrintReceiptWithTemplate_Function(objThisFunctionRec, objKeyEventArgs, bUnattended)

                    Case cFunctions.FunctionKey.eShutDownPC
                        ' ShutDownPC takes no function record and passes False where
                        ' RestartPC_Function, in the next case, passes True.
                        ret = ShutDownPC(objJournal, objTrans, False, objKeyEventArgs, objRearForm, objCurrentClerk, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, thisEcr)

                    Case cFunctions.FunctionKey.ePCReboot
                        'FYI - this function key was accidentally programmed incorrect number so repurposed it here.
                        ret = RestartPC_Function(objJournal, objTrans, objThisFunctionRec, True, objKeyEventArgs, objRearForm, objCurrentClerk, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, thisEcr)

                    Case cFunctions.FunctionKey.eSendLogo
                        ret = SendGraphicLogo_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eOnAccount
                        ret = OnAccount_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice)

                    Case cFunctions.FunctionKey.ePaidOut
                        ret = PaidOut_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice)

                    Case cFunctions.FunctionKey.eDRSPaidOut
                        ' The only paid-in or paid-out call that receives the terminal record and
                        ' szKeypadValue.
                        ret = DRSPaidOut_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, thisEcr, szKeypadValue)

                    Case cFunctions.FunctionKey.ePaidIn
                        ret = PaidIn_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice)

                    Case cFunctions.FunctionKey.eViewReceipts
                        ret = ViewReceipts_Function(objThisFunctionRec, objKeyEventArgs, objCurrentClerk)

                    Case cFunctions.FunctionKey.eCashDeclaration
                        ' The return value is discarded, so ret keeps its pre-dispatch value; the
                        ' three leading False flags are fixed at this call site.
                        ShowCashDec_Function(False, False, False, objThisFunctionRec, objKeyEventArgs, objCurrentClerk, objRearDisplay, thisEcr, bUnattended)

                    Case cFunctions.FunctionKey.eEnterCashLift
                        ' Receives the rear display, terminal record and unattended flag, the same
                        ' context as the cash declaration above.
                        ret = EnterCashLift_Function(objThisFunctionRec, objKeyEventArgs, objCurrentClerk, objRearDisplay, thisEcr, bUnattended)

                    Case cFunctions.FunctionKey.eTALogonLogoff
                        ret = TALogonLogoff_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, thisEcr)

                    Case cFunctions.FunctionKey.eTABreakInBreakOut
                        ret = TABreakInBreakOut_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, objCurrentClerk, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, thisEcr)

                    Case cFunctions.FunctionKey.eSetTerminalKPKVEnabled
                        ' KP/KV and KDS enable keys run the same call. The function type passed
                        ' last is the only input that differs between the two keys.
                        ret = SetTerminalKPKVEnabled_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, objCurrentClerk, objThisFunctionRec.m_eFunctionType)

                    Case cFunctions.FunctionKey.eSetTerminalKDSEnabled
                        ret = SetTerminalKPKVEnabled_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, objCurrentClerk, objThisFunctionRec.m_eFunctionType)

                    Case cFunctions.FunctionKey.ePLUInfo
                        ' Receives the journal but no transaction, like several PLU maintenance
                        ' handlers that follow.
                        ret = PLUInfo_Function(objJournal, objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eSetExchangeRates
                        ret = SetExchangeRates_Function(objThisFunctionRec, objKeyEventArgs, thisEcr)

                    Case cFunctions.FunctionKey.eKBBack
                        ret = KeyboardBack_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eSetPluStockQty
                        ret = SetPluStockQty_Function(objJournal, objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.ePriceOverride
                        ret = PriceOverride_Function(objJournal, objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.ePriceLevelChange
                        ' Receives the transaction but not the journal.
                        ret = PriceLevelChange_Function(objTrans, objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eDisplayItem
                        ret = DisableItem_Function(objJournal, objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eHideItem
                        ret = EnableItem_Function(objJournal, objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eChangePrintGroup
                        ret = ChangePrintGroup_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eAutoSetPrinterGroup
                        ' Also receives the current clerk, unlike ChangePrintGroup_Function just
                        ' above.
                        ret = AutoSetPrinterGroup_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eEditPLU
                        ret = EditPlu_Function(objJournal, objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eAllocatePLUToKeyboard
                        ret = AllocatePLUToKeyboard_Function(objJournal, objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.ePLUOptions
                        ret = PluOptions_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eSuspendSale
                        ' Suspend receives the terminal record and resume does not; the argument
                        ' order of the display objects also differs between the two.
                        ret = SuspendSale_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, objCurrentClerk, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, thisEcr)

                    Case cFunctions.FunctionKey.eResumeSale
                        ret = ResumeSale_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, objCurrentClerk, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast)

                    Case cFunctions.FunctionKey.eReceiptOnOff
                        ' Receives only the function record.
                        ret = ReceiptOnOff_Function(objThisFunctionRec)

                    Case cFunctions.FunctionKey.eKioskAdmin
                        'set the loaded reservation glag to false
                        m_lLoadedReservationKeyboard = 0
                        ' On every kiosk admin press the loaded reservation keyboard is cleared
                        ' before any kiosk checks, and events dispatch is suppressed. No handler
                        ' replaces ret in this case.
                        ret.bIgnoreEventsDispatch = True

                        ' bKiosk needs the terminal in KIOSK mode and the key's Key value to be
                        ' exactly "1000,1000". Any other terminal or key position just reloads the
                        ' home keyboard.
                        Dim bKiosk As Boolean = False
                        'Check - must be a kiosk and on kiosk admin button
                        If thisEcr.PosMode = cECRRec.eNumPosMode.KIOSK AndAlso Not objKey Is Nothing AndAlso objKey.Key = "1000,1000" Then
                            bKiosk = True
                        End If

                        'Are we in kiosk mode and are we on the kiosk admin button
                        If bKiosk = True Then
                            Dim bKioskAdmin As Boolean = False
                            ' A KioskAdminKeyboard option of 0 or less means the admin keyboard is
                            ' never treated as showing. Example: with the option at 5 and
                            ' MainKeyboard.KeyboardLevel at 5, bKioskAdmin is set and the press
                            ' leaves admin. At level 3 the press takes the manager-logon path
                            ' instead.
                            If cGlobalOptions.GetOption.KioskAdminKeyboard > 0 Then
                                If MainKeyboard.KeyboardLevel = cGlobalOptions.GetOption.KioskAdminKeyboard Then
                                    bKioskAdmin = True
                                End If
                            End If

                            ' When the admin keyboard is showing, the press leads back to the home
                            ' keyboard. The logon command runs first, unless the current clerk ID
                            ' already equals 999999998.
                            If bKioskAdmin = True Then
                                'Log off the current clerk if not logged off already
                                If objCurrentClerk.ClerkID <> 999999998 Then
                                    ' objCurrentClerk is read here without a Nothing check, so
                                    ' this path needs a current clerk object.
                                    LogonLogoffCommand(objJournal, 999999998, 5, False, False, False, True, False, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "Functions_Keyaction", thisEcr, False)
                                End If

                                LoadHomekeyboard(objTrans)

                            Else
                                Dim bManager As Boolean = False
                                Dim lManagerClerkID As Long
                                Dim objResults As cClerkSecurityOverrideResult
                                ' A store logon must be entered. Access depends only on the
                                ' returned clerk security allowing kiosk management; a Nothing
                                ' security result leaves bManager False, so nothing loads.
                                objResults = ClerkSecurityOverride(objCurrentClerk, cUsrTxt.Txt("Enter Store Logon"), bUnattended, objTrans, False)

                                If Not objResults.m_objClerkSecurity Is Nothing Then
                                    bManager = objResults.m_objClerkSecurity.m_bAllowKioskManagement
                                    If bManager = True Then
                                        lManagerClerkID = objResults.m_lClerkUsed
                                        ' The approving clerk is stored on the event args, and
                                        ' LoadKioskAdmin reads it back from there.
                                        objKeyEventArgs.SecurityClerkOverride = lManagerClerkID
                                    End If
                                End If

                                If bManager = True Then
                                    LoadKioskAdmin(objJournal, objKeyEventArgs.SecurityClerkOverride, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, thisEcr)
                                End If


                            End If


                        Else
                            ' On a non-kiosk terminal or another key position, only the home
                            ' keyboard is reloaded.
                            LoadHomekeyboard(objTrans)
                        End If

                    Case cFunctions.FunctionKey.eMag_Dallas_Key
                        ret = SetMagCardDallasKey_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk)

                    Case cFunctions.FunctionKey.eAllocateClerkPin
                        ret = AllocateClerkPin_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk)

                    Case cFunctions.FunctionKey.eReOrder
                        ' Forwards bFromMacro along with the clerk.
                        ret = ReOrderItems_Function(objJournal, objTrans, objThisFunctionRec, bFromMacro, objCurrentClerk, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eSplitBill
                        ret = SplitBill_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk,
                                                 objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast)

                    Case cFunctions.FunctionKey.eLocksCreen
                        ret = LockTerminal_Function(objJournal, objThisFunctionRec, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, thisEcr)

                    Case cFunctions.FunctionKey.eTransactionName
                        ret = TransactionName_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk,
                                                   objKeyEventArgs, objRearForm, objRearDisplay, objSalesBroadcast,
                                                   objCCTVDevice, bUnattended)

                    Case cFunctions.FunctionKey.eMobileNumber
                        ret = MobileNumber_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, objCurrentClerk, szKeypadValue, objRearDisplay, objSalesBroadcast, objCCTVDevice, bUnattended)

                    Case cFunctions.FunctionKey.ePagerNumber
                        ret = PagerNumber_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, objCurrentClerk, szKeypadValue, objRearDisplay, objSalesBroadcast, objCCTVDevice)
                        '
                    Case cFunctions.FunctionKey.eKVCourseAway
                        ' Receives the unattended flag before the clerk, and the terminal record
                        ' last.
                        ret = KVCourseAway_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, bUnattended, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, thisEcr)

                    Case cFunctions.FunctionKey.eTrackNumber
                        ' Receives szKeypadValue, as the mobile and pager number handlers above
                        ' do.
                        ret = TrackNumber_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk, objRearForm, bUnattended, szKeypadValue, objRearDisplay, objSalesBroadcast, objCCTVDevice)

                    Case cFunctions.FunctionKey.eSeatingArea
                        ret = SeatingArea_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk,
                                                   objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast,
                                                   objCCTVDevice)

                    Case cFunctions.FunctionKey.eSeatView
                        ' Receives szKeypadValue but no clerk.
                        ret = SeatView_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, szKeypadValue)


                    ' Only the reset flag is cleared, so the function bar page stays where it is;
                    ' nothing else changes.
                    Case cFunctions.FunctionKey.eNoFunction
                        'if its no function just do nothing
                        ret.bResetFunctionBarPage = False

                    Case cFunctions.FunctionKey.eNoSale
                        ' Receives the source keyboard and the macro flag in addition to the usual
                        ' display objects.
                        ret = NoSale_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, objCurrentClerk, objFromKeyboard, bFromMacro, objRearDisplay, objSalesBroadcast, objCCTVDevice, bUnattended)

                    Case cFunctions.FunctionKey.eJoinTables
                        ' The only table handler given the pressed key itself. Multi-select was
                        ' not cleared above for this function type.
                        ret = JoinTables_Function(objThisFunctionRec, objFromKeyboard, objKey, objKeyEventArgs, objTrans, bUnattended)

                    Case cFunctions.FunctionKey.eMoveTable
                        ret = MoveTable_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eTransferTable
                        ret = TransferTable_Function(objThisFunctionRec, objJournal, objTrans, objCurrentClerk, objKeyEventArgs, bUnattended, objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast)

                    Case cFunctions.FunctionKey.eHoldTable
                        ret = HoldTable_Function(objThisFunctionRec, objKeyEventArgs, objCurrentClerk, objTrans, bUnattended)

                    Case cFunctions.FunctionKey.ePrintBill
                        ret = PrintBill_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, objCurrentClerk, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, thisEcr)

                    Case cFunctions.FunctionKey.eBillNumber
                        ret = BillNumber_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice)

                    Case cFunctions.FunctionKey.eClerkLogon
                        ' Passes a fixed 0& and False after the key, and forwards bFromSignOnCheck
                        ' from the caller.
                        ret = ClerkLogon_Function(objJournal, bFromSignOnCheck, objKey, 0&, False, objKeyEventArgs, objRearForm, bUnattended, szKeypadValue, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, thisEcr)
                        ' The flag is set after the call, so it overrides the logon handler's own
                        ' value.
                        ret.bIgnoreEventsDispatch = True

                    Case cFunctions.FunctionKey.eTablePlan
                        ret = TablePlan_Function(objThisFunctionRec, objKeyEventArgs, objTrans)

                    ' Digit keys append to the shared keypad text instead of calling a handler,
                    ' and keep the function bar page and events dispatch untouched. bKeyPadUpdated
                    ' stops the end-of-call reset, so digits accumulate across presses. Example:
                    ' 1, then 2, then 00 gives "1200".
                    Case cFunctions.FunctionKey.eNumber0
                        m_ObjKeyPad.QtyText = m_ObjKeyPad.QtyText + "0"
                        ret.bResetFunctionBarPage = False
                        ret.bIgnoreEventsDispatch = True
                        bKeyPadUpdated = True

                    Case cFunctions.FunctionKey.eNumber1
                        m_ObjKeyPad.QtyText = m_ObjKeyPad.QtyText + "1"
                        ret.bResetFunctionBarPage = False
                        ret.bIgnoreEventsDispatch = True
                        bKeyPadUpdated = True

                    Case cFunctions.FunctionKey.eNumber2
                        m_ObjKeyPad.QtyText = m_ObjKeyPad.QtyText + "2"
                        ret.bResetFunctionBarPage = False
                        ret.bIgnoreEventsDispatch = True
                        bKeyPadUpdated = True

                    Case cFunctions.FunctionKey.eNumber3
                        m_ObjKeyPad.QtyText = m_ObjKeyPad.QtyText + "3"
                        ret.bResetFunctionBarPage = False
                        ret.bIgnoreEventsDispatch = True
                        bKeyPadUpdated = True

                    Case cFunctions.FunctionKey.eNumber4
                        m_ObjKeyPad.QtyText = m_ObjKeyPad.QtyText + "4"
                        ret.bResetFunctionBarPage = False
                        ret.bIgnoreEventsDispatch = True
                        bKeyPadUpdated = True

                    Case cFunctions.FunctionKey.eNumber5
                        m_ObjKeyPad.QtyText = m_ObjKeyPad.QtyText + "5"
                        ret.bResetFunctionBarPage = False
                        ret.bIgnoreEventsDispatch = True
                        bKeyPadUpdated = True

                    Case cFunctions.FunctionKey.eNumber6
                        m_ObjKeyPad.QtyText = m_ObjKeyPad.QtyText + "6"
                        ret.bResetFunctionBarPage = False
                        ret.bIgnoreEventsDispatch = True
                        bKeyPadUpdated = True

                    Case cFunctions.FunctionKey.eNumber7
                        m_ObjKeyPad.QtyText = m_ObjKeyPad.QtyText + "7"
                        ret.bResetFunctionBarPage = False
                        ret.bIgnoreEventsDispatch = True
                        bKeyPadUpdated = True

                    Case cFunctions.FunctionKey.eNumber8
                        m_ObjKeyPad.QtyText = m_ObjKeyPad.QtyText + "8"
                        ret.bResetFunctionBarPage = False
                        ret.bIgnoreEventsDispatch = True
                        bKeyPadUpdated = True

                    Case cFunctions.FunctionKey.eNumber9
                        m_ObjKeyPad.QtyText = m_ObjKeyPad.QtyText + "9"
                        ret.bResetFunctionBarPage = False
                        ret.bIgnoreEventsDispatch = True
                        bKeyPadUpdated = True

                    ' Appends two zeros in one press, so "12" becomes "1200".
                    Case cFunctions.FunctionKey.eNumber00
                        m_ObjKeyPad.QtyText = m_ObjKeyPad.QtyText + "00"
                        ret.bResetFunctionBarPage = False
                        ret.bIgnoreEventsDispatch = True
                        bKeyPadUpdated = True

                    Case cFunctions.FunctionKey.eEnterQty
                        ' bKeyPadUpdated is set whatever the handler returns, so the keypad is
                        ' never reset after a quantity entry.
                        ret = EnterQty_Function(objThisFunctionRec, objKeyEventArgs, bUnattended)
                        bKeyPadUpdated = True

                    Case cFunctions.FunctionKey.eAddCustomer
                        ' The result is converted into ret rather than replacing it. The error
                        ' flag sets the return code, and m_szError is copied as the text on
                        ' success as well as on failure. Other ret fields keep their earlier
                        ' values.
                        Dim objRes As cAddCustomerResult = AddCustomer_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearForm, False, True, objRearDisplay, objSalesBroadcast, objCCTVDevice)
                        If objRes.m_bError Then
                            ret.iRetCode = eNumRetCode.ResultError
                        Else
                            ret.iRetCode = eNumRetCode.ResultOK
                        End If
                        ret.szText = objRes.m_szError

                        '----------------------------------------------------------------------
                    Case cFunctions.FunctionKey.eBackspace
                        ' Memory is flushed only when the keypad text is already empty and the
                        ' press is not from a macro, the system is not shutting down and the
                        ' engine is not loading. bKeyPadUpdated stays False, so ResetKeyPad still
                        ' runs at the end of this call.
                        If (m_ObjKeyPad.QtyText.Length = 0 And Not bFromMacro AndAlso Not mainModule.CurrentServer.SystemShuttingDown AndAlso Not m_bLoading) Then
                            'this flushes any saved memory which may have been lost by not collecting the objects correctly
                            MemoryManagement.FlushAllMemory()
                        End If
                        ret.bResetFunctionBarPage = False
                        ret.bIgnoreEventsDispatch = True

                    Case cFunctions.FunctionKey.eExit
                        ' ExitCurrentMode's result is used, but the dispatch flag is forced True
                        ' afterwards.
                        ret = ExitCurrentMode(objTrans)
                        ret.bIgnoreEventsDispatch = True

                    Case cFunctions.FunctionKey.ePaymentScreen
                        ' The fixed False is the sixth argument, between the rear form and the
                        ' rear display.
                        ret = PaymentScreen(objJournal, objTrans, objCurrentClerk, objKeyEventArgs, objRearForm, False, objRearDisplay, objCCTVDevice, objSalesBroadcast, thisEcr)

                    Case cFunctions.FunctionKey.eDutchBill
                        ret = DutchPrintBill_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, thisEcr)

                    Case cFunctions.FunctionKey.eOpenTable
                        ret = OpenTable_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, szKeypadValue, objRearDisplay, objSalesBroadcast, objCCTVDevice)

                    Case cFunctions.FunctionKey.eOpenTab
                        ret = OpenTab_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, szKeypadValue, objRearDisplay, objSalesBroadcast, objCCTVDevice)

                    Case cFunctions.FunctionKey.eStoreControlledTable
                        ret = StoreToFixedTableOrTab_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, thisEcr)

                    Case cFunctions.FunctionKey.eStoreTransactionCode
                        ret = PrintTransactionCode_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, thisEcr)

                    Case cFunctions.FunctionKey.eVerifyCustomer
                        ret = VerifyCustomer_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, thisEcr)

                    Case cFunctions.FunctionKey.eNextTable
                        ' The next-table, store-table and fixed-table handlers share the same
                        ' context ending with the terminal record.
                        ret = StoreToNextTableOrTab_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk,
                                                            objKeyEventArgs, objRearForm, bUnattended, objRearDisplay,
                                                          objCCTVDevice, objSalesBroadcast, thisEcr)
                        'eStoreTableorTab
                    Case cFunctions.FunctionKey.eStoreTableorTab
                        ' Passes False and the literal "FunctionKey.StoreTableorTab" as extra
                        ' fixed arguments.
                        ret = StoreTableOrTab_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk,
                                                       objKeyEventArgs, objRearForm, bUnattended, objRearDisplay,
                                                       objCCTVDevice, objSalesBroadcast, False, "FunctionKey.StoreTableorTab", thisEcr)
                    Case cFunctions.FunctionKey.eVoidTran
                        ' Passes a fixed True after the event args and forwards the macro flag.
                        ret = VoidTransaction_Function(objJournal, objTrans, objThisFunctionRec, objFromKeyboard,
                                                       objCurrentClerk, objKeyEventArgs, True, objRearForm, bFromMacro,
                                                       bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, thisEcr)

                    Case cFunctions.FunctionKey.eErrorCorrect
                        ret = ErrorCorrect_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk,
                                                    objKeyEventArgs, objRearForm, bUnattended, objFromKeyboard, objRearDisplay,
                                                    objSalesBroadcast, objCCTVDevice)

                    Case cFunctions.FunctionKey.eEnterWastage
                        ret = EnterWastage_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eRefund
                        ' Refund receives the clerk and the unattended flag; the
                        ' refund-transaction call below adds the terminal record and the display
                        ' objects.
                        ret = Refund_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk, bUnattended)

                    Case cFunctions.FunctionKey.eRefundTransaction
                        ret = RefundTransaction_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk,
                                                         bUnattended, thisEcr, objRearDisplay, objSalesBroadcast, objCCTVDevice, objRearForm)

                        '-------------------------------------------------------------------------------------------
                    Case cFunctions.FunctionKey.eLoyalty
                        ' Loyalty and add member both receive the pressed key and szKeypadValue.
                        ret = Loyalty_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearForm, objKey, bUnattended, szKeypadValue, objRearDisplay, objCCTVDevice, objSalesBroadcast, thisEcr)

                    Case cFunctions.FunctionKey.eAddMember
                        ret = AddMember_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearForm, objKey, bUnattended, szKeypadValue, objRearDisplay, objCCTVDevice, objSalesBroadcast, thisEcr)


                    Case cFunctions.FunctionKey.eSetLogicGroupLoyaltyID
                        ret = EnterLogicGroupLoyaltyID_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearForm, szKeypadValue, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast)

                    Case cFunctions.FunctionKey.eRedeemLogicGroupVoucher
                        ' Forwards exItemData and a fixed True.
                        ret = RedeemLogicGroupVoucher_Function(objJournal, objTrans, objThisFunctionRec, exItemData, True, objKeyEventArgs, objRearForm, objCurrentClerk, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast)


                    Case cFunctions.FunctionKey.eLoyaltyCustomerSearch
                        ret = LoyaltyCustomerSearch_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, objCurrentClerk, objRearDisplay, objCCTVDevice, objSalesBroadcast)


                        '------------------------------------------------------------------------------
                    Case cFunctions.FunctionKey.eCondListNext
                        ' Next and previous both take the clerk and the terminal record but no
                        ' display objects.
                        ret = CondListNext_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, thisEcr)

                    Case cFunctions.FunctionKey.eCondListPrev
                        ret = CondListPrev_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, thisEcr)

                    Case cFunctions.FunctionKey.eQuickKPSend
                        ret = QuickKPSend_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk)

                    Case cFunctions.FunctionKey.eQuickTicketPrint
                        ret = QuickTicketPrint_Function(objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk, bUnattended)

                    Case cFunctions.FunctionKey.eComp
                        ' Receives the source keyboard second, before the transaction.
                        ret = Comp_Function_NEW(objJournal, objFromKeyboard, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, thisEcr)


                    Case cFunctions.FunctionKey.eBuzzPager
                        ' Receives only the function record.
                        ret = BuzzPager_Function(objThisFunctionRec)

                    Case cFunctions.FunctionKey.eEditTablePlan
                        ret = EditTablePlan_Function(objThisFunctionRec, objKeyEventArgs, objTrans)

                    Case cFunctions.FunctionKey.eEditSeatingAreaPrinterRedirect
                        ret = EditSeatingAreaPrinterRedirect_Function(objThisFunctionRec, objKeyEventArgs, objTrans)

                    Case cFunctions.FunctionKey.eWebBrowser
                        ret = WebBrowser_Function(objThisFunctionRec, objKeyEventArgs, objCurrentClerk, objTrans)

                    Case cFunctions.FunctionKey.eTaxShift
                        'Used on food ordering to change the selected item to a take out version
                        ret = TaxShift_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, bUnattended, objCurrentClerk, objRearDisplay, objCCTVDevice, objSalesBroadcast)

                    Case cFunctions.FunctionKey.eCondListOK
                        ' Receives the source keyboard and the terminal record as well as the
                        ' unattended flag.
                        ret = CondListOK_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objFromKeyboard, thisEcr)

                    Case cFunctions.FunctionKey.eTablePlanLevel
                        ret = TablePlanLevel_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eTablePlanNextLevel
                        ret = TablePlanNextLevel_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eTablePlanPrevLevel
                        ret = TablePlanPrevLevel_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eEnterCovers
                        ' The only handler here that takes no function record, even though it
                        ' receives the journal and transaction.
                        ret = EnterCovers_Function(objJournal, objTrans, objKeyEventArgs, objRearForm, objCurrentClerk, bUnattended, szKeypadValue, objRearDisplay, objCCTVDevice, objSalesBroadcast, thisEcr)

                    Case cFunctions.FunctionKey.ePresetTender
                        ' Passes a fixed False after the rear form and forwards exItemData and the
                        ' terminal record.
                        ret = PresetTender_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, False, objCurrentClerk, objFromKeyboard, bFromMacro, objRearDisplay, objSalesBroadcast, objCCTVDevice, exItemData, thisEcr)

                    Case cFunctions.FunctionKey.eIntelligentMedia
                        ret = IntelligentMedia_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearForm, objFromKeyboard, bFromMacro, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, exItemData)

                    Case cFunctions.FunctionKey.ePLUShift
                        ' Receives the pressed key and the source keyboard.
                        ret = PluShift_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objFromKeyboard, objKey)

                    Case cFunctions.FunctionKey.eLaunchApplication
                        ret = LaunchApplication_Function(objThisFunctionRec, objKeyEventArgs, objCurrentClerk, objTrans)

                    Case cFunctions.FunctionKey.ePriceCheck
                        ret = PriceCheck_Function(objJournal, objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eTips
                        ' Passes the application path from gblOptions as its last argument.
                        ret = Tips_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs,
                                            objRearForm, objCurrentClerk, objRearDisplay, objSalesBroadcast,
                                            objCCTVDevice, bUnattended, thisEcr, gblOptions.szAppPath)

                    Case cFunctions.FunctionKey.eAddBarCode
                        ret = AddBarCode_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eNoServiceChange
                        ret = NoServiceChange_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, bUnattended, thisEcr, gblOptions.szAppPath)

                    Case cFunctions.FunctionKey.ePluSearch
                        ' Receives szKeypadValue last, as the manual entry handlers do.
                        ret = PluSearch_Function(objJournal, objTrans, objThisFunctionRec, objFromKeyboard, bFromMacro, objKeyEventArgs, objRearForm, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, szKeypadValue)

                    Case cFunctions.FunctionKey.ePrintReport
                        ret = PrintReport_Function(objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk, objRearDisplay, thisEcr)

                    Case cFunctions.FunctionKey.eEmailReport
                        ret = EmailReport_Function(objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk, objRearDisplay, thisEcr)

                    Case cFunctions.FunctionKey.eRemoteAssistance
                        ret = RemoteAssistance_Function(objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk)


                    Case cFunctions.FunctionKey.eAllocateTrackPickupCard
                        ' Passes String.Empty as the second argument and takes no function record.
                        ret = AllocateTrackPickupCard_Function(objTrans, String.Empty, objKeyEventArgs, objCurrentClerk, objJournal, objRearDisplay, objCCTVDevice, objSalesBroadcast, bUnattended)

                    Case cFunctions.FunctionKey.eCheckLoyaltyPoints
                        ret = CheckLoyaltyPoints_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearForm, szKeypadValue, objRearDisplay, objCCTVDevice, objSalesBroadcast, bUnattended, thisEcr)

                    Case cFunctions.FunctionKey.eCheckGiftCardBalance
                        ' Receives szKeypadValue, the unattended flag and the terminal record.
                        ret = CheckGiftCardBalance_Function(objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk, szKeypadValue, bUnattended, thisEcr)

                    Case cFunctions.FunctionKey.eCheckCashLessBalance
                        ret = CheckCashLessBalance_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, szKeypadValue, bUnattended)

                    Case cFunctions.FunctionKey.eEnterPaymentCode
                        ' Called with no arguments.
                        ret = EnterPaymentCode()

                    Case cFunctions.FunctionKey.eClearAllSalesData
                        ' Uses mainModule.gblOptions.cThisECR instead of the thisEcr parameter
                        ' passed into this method.
                        ret = ClearAllSalesData_Function(objThisFunctionRec, objKeyEventArgs, objCurrentClerk, mainModule.gblOptions.cThisECR)

                    Case cFunctions.FunctionKey.eClearAllTracks
                        ' The return value is discarded, so ret keeps its pre-dispatch value.
                        ClearAllTracks(objJournal, objTrans, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, thisEcr)

                    Case cFunctions.FunctionKey.eDeleteAllPlus
                        ret = DeleteAllPlus(objKeyEventArgs)

                    Case cFunctions.FunctionKey.eBackupProgram
                        ' The folder comes from a cBackupProgram built from the function record
                        ' and is passed with a fixed False and an empty string.
                        Dim objFunction As New cBackupProgram(objThisFunctionRec)
                        ret = BackUpProgram(False, objFunction.m_szFolder, String.Empty, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eBackupSQLDatabase
                        ' Same pattern as the program backup, with the folder taken from
                        ' cBackupSQLDatabase.
                        Dim objFunction As New cBackupSQLDatabase(objThisFunctionRec)
                        ret = BackUpSQLDatabase(False, objFunction.m_szFolder, String.Empty, objKeyEventArgs)

                        'eSetDateAndTime
                    Case cFunctions.FunctionKey.eSetDateAndTime
                        ret = SetDateAndTime_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eMinimizeApp
                        ret = MinimizeApp_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eRestoreProgram
                        ' The return value is discarded, and an empty string is passed as the
                        ' first argument.
                        RestoreProgram(String.Empty, objTrans, objCurrentClerk, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eMakeBackupAMaster
                        ret = MakeBackupAMaster_Function(objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk)

                    Case cFunctions.FunctionKey.eInitRemoteConnection
                        ' The return value is discarded; the four leading flags are fixed at this
                        ' call site.
                        InitIRC(True, False, True, True, objCurrentClerk, objKeyEventArgs)

                    ' This type matches but runs nothing, so ret stays at its pre-dispatch value.
                    Case cFunctions.FunctionKey.eDoNotAllowPast12am
                        ' No longer required
                    Case cFunctions.FunctionKey.eUpdateSoftware
                        ' Receives the terminal record last.
                        ret = UpdateSoftware_Function(objJournal, objThisFunctionRec, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, thisEcr)

                    Case cFunctions.FunctionKey.eResetTrackLocks
                        ' Receives the transaction, clerk and unattended flag.
                        ret = ResetTrackLocks_Function(objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk, bUnattended)

                    Case cFunctions.FunctionKey.eRecallTransaction
                        ' Receives the source keyboard, the macro flag and the unattended flag
                        ' after the terminal record.
                        ret = RecallTransaction_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, objCurrentClerk, objRearDisplay, objCCTVDevice, objSalesBroadcast, thisEcr, objFromKeyboard, bFromMacro, bUnattended)

                    Case cFunctions.FunctionKey.eViewTracks
                        ret = ViewTracks_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, thisEcr)

                    Case cFunctions.FunctionKey.eOpenTrackWithCode
                        ret = OpenTrackWithPinCode_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, thisEcr)

                    Case cFunctions.FunctionKey.eExternalOrder
                        ret = OpenSteltronicOrder_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice)

                    Case cFunctions.FunctionKey.eExternalAllergens
                        ret = CustomerAllergens_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice)

                    Case cFunctions.FunctionKey.eTableReservationKeyboard
                        ret = TableReservationKeyboard_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice)

                    Case cFunctions.FunctionKey.eResBookingInfo
                        ret = ResBookingInfo_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended)

                    Case cFunctions.FunctionKey.eLinkCheckedCustomer
                        ret = LinkCheckedInCustomer_Function(objJournal, objTrans, objThisFunctionRec, objCurrentClerk, objKeyEventArgs, objRearForm, False, objRearDisplay, objCCTVDevice, objSalesBroadcast)

                    Case cFunctions.FunctionKey.eTimeAttendance
                        ret = ViewTimeAttendance_Function(objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eEditTerminalConfig
                        ret = EditTerminalConfig_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, objCurrentClerk, objRearDisplay, objCCTVDevice, objSalesBroadcast)

                    Case cFunctions.FunctionKey.ePrintReceipt
                        ret = PrintReceipt_Function(objThisFunctionRec, objKeyEventArgs, bUnattended)

                    Case cFunctions.FunctionKey.eSetClerkSettings
                        ret = AllocateClerkSettings_Function(objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk, objRearDisplay, thisEcr, bUnattended)

                    Case cFunctions.FunctionKey.ePreBookedTransaction
                        ' Passes Nothing as the fourth argument, after the record.
                        ret = PreBookedTransaction_Function(objJournal, objTrans, objThisFunctionRec, Nothing, objKeyEventArgs, objRearForm, bUnattended, objCurrentClerk, objFromKeyboard,
                                                            bFromMacro,
                                                            objRearDisplay, objSalesBroadcast, objCCTVDevice)

                    Case cFunctions.FunctionKey.eHoldResume
                        ' This handler alone runs with any journal select mode still active,
                        ' because the clearing step above skips this function type.
                        ret = HoldResume_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm)

                    Case cFunctions.FunctionKey.ePrefixPLU
                        ret = PrefixPLU_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eCustomerTransactions
                        ret = CustomerTransactions_Function(objTrans, objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eShowRewards
                        ret = ShowLoyaltyRewards_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk, objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast, bUnattended)

                    Case cFunctions.FunctionKey.eShowAdjustments
                        ret = ShowAdjustments_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk, objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast)

                    Case cFunctions.FunctionKey.eShowEmployeeRewards
                        ret = ShowEmployeeRewards_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk, objRearForm)

                    Case cFunctions.FunctionKey.eCharityDonation
                        ret = CharityDonation_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast)

                    Case cFunctions.FunctionKey.eExtraCharge
                        ret = ExtraCharge_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast)

                    Case cFunctions.FunctionKey.eCashback
                        ret = Cashback_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk, objRearForm, szKeypadValue, objRearDisplay, objCCTVDevice, objSalesBroadcast, bUnattended)

                    Case cFunctions.FunctionKey.eListPlayLinkCheckins
                        ret = ListPlayLinkCheckins_Function(objTrans, objThisFunctionRec, objKeyEventArgs)

                        'Deposit Taken
                    Case cFunctions.FunctionKey.eDepositTaken
                        ' Receives the unattended flag last.
                        ret = DepositTaken_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, bUnattended)

                    Case cFunctions.FunctionKey.eLedgerSettlement
                        ' The argument order differs from DepositTaken_Function: the unattended
                        ' flag and clerk come straight after the rear form.
                        ret = LedgerSettlement_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objRearForm, bUnattended, objCurrentClerk, objSalesBroadcast, objRearDisplay, objCCTVDevice)

                    Case cFunctions.FunctionKey.eInstantKPMessage
                        ret = InstantKPMessage_Function(objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk, thisEcr, bUnattended)

                    Case cFunctions.FunctionKey.eAddLoyaltyPoints
                        ret = AddLoyaltyPoints_Function(objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk, bUnattended, objJournal, objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast)

                    Case cFunctions.FunctionKey.ePresetTrackPickup
                        ret = PresetTrackPickup_Function(objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk, bUnattended, objJournal, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice)
                    Case cFunctions.FunctionKey.eUpdateTableStatus
                        ret = UpdateTableStatus_Function(objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk, bUnattended, objJournal, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice)

                    Case cFunctions.FunctionKey.eDeductEmployeeBalance
                        ret = DeductEmployeeBalance_Function(objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk, bUnattended, objJournal, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, thisEcr, objFromKeyboard, bFromMacro)

                    Case cFunctions.FunctionKey.eAccessTeamviewer
                        ' Called with no arguments.
                        ret = AccessTeamviewer_Function()
                    Case cFunctions.FunctionKey.eExternalAPIFunction
                        ' Receives the source keyboard and the macro flag after the terminal
                        ' record.
                        ret = ExternalAPIFunction_Function(objTrans, objThisFunctionRec, objKeyEventArgs, objCurrentClerk, bUnattended, objJournal, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, thisEcr, objFromKeyboard, bFromMacro)
                    Case cFunctions.FunctionKey.eSuffixPLU
                        ret = SuffixPLU_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs)

                    Case cFunctions.FunctionKey.eReprintEFTReceipt
                        ' Passes the application path first.
                        ret = ReprintEFTReceipt_Function(gblOptions.szAppPath, objThisFunctionRec, objKeyEventArgs, objCurrentClerk, thisEcr)
                    Case cFunctions.FunctionKey.eShowVariants
                        ' Receives the source keyboard.
                        ret = ShowVariants_Function(objJournal, objTrans, objThisFunctionRec, objKeyEventArgs, objFromKeyboard)
                End Select


                ' The exit line adds the numeric return code and ret.szText, so each logged entry
                ' can be paired with its outcome. Cases that never replace ret log the
                ' pre-dispatch values.
                If Not objTrans Is Nothing Then
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.KeypadHits, _
                        "Out Func: " & CInt(objThisFunctionRec.m_eFunctionType) & _
                        " No: " & CStr(objThisFunctionRec.m_lFunctionNo) & _
                        " Trans: " & objTrans.TrackDescription & _
                        " Ret: " & CStr(ret.iRetCode) & _
                        " " & ret.szText)
                Else
                    ' Same format as the transaction branch, but with NoTrans in place of the
                    ' track description.
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.KeypadHits, _
                        "Out Func: " & CInt(objThisFunctionRec.m_eFunctionType) & _
                        " No: " & CStr(objThisFunctionRec.m_lFunctionNo) & _
                        " NoTrans" & _
                        " Ret: " & CStr(ret.iRetCode) & _
                        " " & ret.szText)
                End If



            End If

            ' Runs for every path that reaches this point, whether or not a function record was
            ' found. The early validation returns above skip this cleanup, the kiosk update and
            ' the keypad reset.
            objTracking.Disconnect()
            objTracking = Nothing


            ' Receives the final ret, so the kiosk start-screen handling sees the outcome of
            ' whichever case ran.
            SetPastKioskStartScreen(ret, objTrans)

            ' Resets the keypad unless a digit key or EnterQty set the flag. The reset comes after
            ' dispatch, so the handler that ran in this call could still read any digits typed
            ' before it.
            If Not bKeyPadUpdated Then
                ResetKeyPad(bUnattended)
            End If

            ' Every path that reaches here returns the same ret that was logged and passed to
            ' SetPastKioskStartScreen.
            Functions_KeyAction = ret

        End Function

#End Region


    End Class

End Namespace
