' Handles a group of till key functions inside the engine's partial class. Each handler receives
' the live journal, transaction, function record, clerk and rear-display, broadcast and CCTV
' objects. It checks its preconditions, shows modal dialogs owned by m_ObjBaseForm when input is
' needed, and hands the real work to transaction or engine methods. Most handlers report back
' through a KEYRETURN_STRUCT whose iRetCode and szText tell the caller whether the key worked. The
' table-related keys behave differently in table plan mode, where the table comes from
' m_objTablePlan.SelectedTable instead of the keypad. Per-key options are read through
' FunctionFlags wrappers built from the cFunctionsRec.
Imports PosLink
Imports EposDatabase
Imports CustomControl
Imports SoapApis
Imports BouncyCastle
Imports SoapApis.PosLinkBakeryWebService
Imports PosLink.eposServer.UdpMessages
Imports PosRs232Connection.rs232connectionMessages
Imports System.Drawing
Imports System.Windows.Forms
Imports SoapApis.cJustEatDataContexts
Imports SoapApis.cDeliveryzoneDataContexts
Imports SoapApis.cLiveGouvApiContexts
Imports SoapApis.Loyalty
Imports SoapApis.JustEatApiErrors


Namespace Global.PosLink
Partial Public Class cEposEngine
    Inherits cEngineBase



#Region "Main Functions Not All Databased"

    ''' <summary>
    ''' In table plan mode this opens the table selected on the plan, otherwise the table number
    ''' typed on the keypad. KeyReturn only gets an error code when plan mode has no selected table.
    ''' The Boolean returned by OpenTable is not used on the keypad path, so the caller sees the
    ''' struct with its empty texts whatever the open did.
    ''' </summary>
    Private Function OpenTable_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal bUnattended As Boolean, ByVal szKeypadValue As String, ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice) As KEYRETURN_STRUCT

        Dim KeyReturn As New KEYRETURN_STRUCT
        KeyReturn.szJournalText = String.Empty
        KeyReturn.szText = String.Empty

        ' Shared engine state, cleared at the start of every call whichever branch runs
        ' afterwards.
        MoveFromTable = Nothing

        If TablePlanMode = True Then
            Dim objPlan As TablePlanDetRec = m_objTablePlan.SelectedTable

            If objPlan Is Nothing = False Then

                ' A plan entry with table number 0 or below is passed over without setting any
                ' error, so the returned struct carries no message.
                If objPlan.m_lTableNo > 0 Then
                    ' Unlike the keypad path, this call passes the plan record and its
                    ' ResTableRef. It also passes False for the argument that the keypad path
                    ' fills from the UseDefaultSeat flag.
                    If OpenTable(objJournal, objTrans, cTransaction.eTrackType._TableNo, True, objPlan.m_lTableNo, False, True, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, False, String.Empty, objPlan.ResTableRef, objPlan, objRearDisplay, objSalesBroadcast, objCCTVDevice) = True Then
                        ' TablePlanMode is read again after OpenTable returns, so the exit-mode
                        ' event fires only if plan mode is still on at that point.
                        If TablePlanMode = True Then
                            Call DoExitModeEvent(objTrans)
                        End If
                    End If
                End If
            Else
                KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                KeyReturn.szText = cUsrTxt.Txt("No Table Selected")
            End If
        Else
            ' Option bits for this key come from the function record; only UseDefaultSeat is read
            ' here.
            Dim objOpenTable As New FunctionFlags.cOpenTable(objRec)
            Dim bDefault As Boolean = False

            If objOpenTable Is Nothing = False Then
                bDefault = objOpenTable.GetFlag(FunctionFlags.cOpenTable.Flags.UseDefaultSeat)
            End If

            ' The keypad text becomes the table number handed to OpenTable.
            Dim lTable As Long = cUtilities.StringToLong(szKeypadValue)

            OpenTable(objJournal, objTrans, cTransaction.eTrackType._TableNo, True, lTable, bDefault, True, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, False, String.Empty, String.Empty, Nothing, objRearDisplay, objSalesBroadcast, objCCTVDevice)
        End If
        Return KeyReturn
    End Function

    ''' <summary>
    ''' Copies the chosen customer into a central-scheme cLoyaltyInfo, then branches on whether the
    ''' customer has a card number. With no card, the customer is added directly through
    ''' AddStockLinkLoyaltyCustomer and a tracking name may be set; kr.iRetCode is left unset on
    ''' that path. With a card, EnterStockLinkLoyaltyDetails does the work and its result decides
    ''' kr. AddCustomer_Function only treats ResultError as a failure.
    ''' </summary>
    Private Function AddCustomerToTrans(ByVal objRec As cFunctionsRec, ByRef objTrans As cTransaction, ByRef objCustomerRec As cCustomerInfo, _
                                        ByVal objJournal As CustomJournal, ByRef objCurrentClerk As cClerkRec, ByVal objRearForm As frmRearScreen, ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                        ByVal bUnattended As Boolean, ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, _
                                        ByVal objCCTVDevice As cCCTVDevice) As KEYRETURN_STRUCT

        Dim kr As New KEYRETURN_STRUCT

        Dim objAddNewFlags As New FunctionFlags.cAddCustomer(objRec)

        Dim objLoyaltyData As New cTransactionItems.cLoyaltyInfo
        objLoyaltyData.CardNo = String.Empty
        objLoyaltyData.m_lCustomerNo = objCustomerRec.m_lCustomerNo
        objLoyaltyData.m_eLoyaltySchemeType = cTransactionItems.cLoyaltyInfo.eNumSchemeType.eSchemeCentral
        objLoyaltyData.Title = objCustomerRec.m_szTitle
        objLoyaltyData.FirstName = objCustomerRec.m_szFirstName
        objLoyaltyData.LastName = objCustomerRec.m_szLastName
        objLoyaltyData.DietReqData = objCustomerRec.DietReqData
        objLoyaltyData.CardNo = objCustomerRec.CardNo

        If objLoyaltyData.CardNo.Length = 0 Then
            ' No-card path. The OverwriteLoyaltyID and GetCustomerAddToTransToFirstCard global
            ' options are passed through, along with this key's DietReqData and EnterDOB flags,
            ' the full customer record and its email. The SecurityClerkOverride from the key event
            ' is also forwarded.
            objTrans.AddStockLinkLoyaltyCustomer(objJournal, CurrencySymbolFormatted, objLoyaltyData, _
                                                 gblOptions.cThisECR, objCurrentClerk, objRearForm, objRearDisplay, _
                                                 cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.OverwriteLoyaltyID), False, _
                                                 objSalesBroadcast, objCCTVDevice, True, String.Empty, objAddNewFlags.GetFlag(FunctionFlags.cAddCustomer.Flags.DietReqData), _
                                                 objCustomerRec, objAddNewFlags.GetFlag(FunctionFlags.cAddCustomer.Flags.EnterDOB), True, objKeyEventArgs.SecurityClerkOverride, _
                                                 cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.GetCustomerAddToTransToFirstCard), objCustomerRec.m_szEmail)

            If objAddNewFlags Is Nothing = False Then

                ' The EnterName flag additionally writes a readable name onto the transaction
                ' through EnterTrackName.
                If objAddNewFlags.GetFlag(FunctionFlags.cAddCustomer.Flags.EnterName) = True Then

                    ' The first name is preferred and the last name is the fallback; the phone is
                    ' appended only when some name exists. For example, first "Ann" and phone
                    ' "555" give "Ann 555", while an empty first name, last "Lee" and an empty
                    ' phone give "Lee".
                    Dim szName As String = objCustomerRec.m_szFirstName
                    If szName.Length = 0 Then
                        szName = objCustomerRec.m_szLastName
                    End If
                    If szName.Length > 0 AndAlso objCustomerRec.m_szPhone.Length > 0 Then
                        szName = szName + " " + objCustomerRec.m_szPhone
                    End If

                    EnterTrackName(objJournal, szName, objTrans, objCurrentClerk, objKeyEventArgs, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice)

                End If

            End If

        Else

            ' Card path. The card number drives the loyalty details entry, with the same
            ' DietReqData and EnterDOB flags and the eDefault confirm option.
            Dim objResults As cEnterLoyaltyDetailsResult = EnterStockLinkLoyaltyDetails(objJournal, objTrans, objLoyaltyData.CardNo, -1, objAddNewFlags.GetFlag(FunctionFlags.cAddCustomer.Flags.DietReqData), _
                objAddNewFlags.GetFlag(FunctionFlags.cAddCustomer.Flags.EnterDOB), objCurrentClerk, True, _
                objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, EngineEnums.eLoyaltyConfimOption.eDefault)

            ' m_bError maps to ResultError or ResultOK, and the result text is passed back on both
            ' outcomes.
            If objResults.m_bError = True Then
                kr.iRetCode = EngineEnums.eNumRetCode.ResultError
            Else
                kr.iRetCode = EngineEnums.eNumRetCode.ResultOK
            End If
            kr.szText = objResults.m_szText

        End If

        Return kr

    End Function

    ''' <summary>
    ''' Lets the clerk find, create or edit a loyalty customer and returns the outcome in a
    ''' cAddCustomerResult rather than a KEYRETURN_STRUCT. It is refused when the transaction
    ''' already has a loyalty customer. Otherwise it runs the phone search dialog and acts on its
    ''' edit mode; if that dialog fails Init, it falls back to the add/edit form on its own. When a
    ''' customer results without error, m_bNeedAdd is set, and only if bAddCustmoerToTrans is True
    ''' is the customer attached now through AddCustomerToTrans.
    ''' </summary>
    Private Function AddCustomer_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal bUnattended As Boolean, ByVal bAddCustmoerToTrans As Boolean, ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice) As cAddCustomerResult

        Dim objReturn As New cAddCustomerResult
        ' m_szError starts empty so callers can read it on every path. m_szJournalText is only
        ' assigned in the already-assigned branch.
        objReturn.m_szError = String.Empty

        If objTrans.HasLoyaltyCustomer = True Then
            objReturn.m_szJournalText = String.Empty
            objReturn.m_szError = cUsrTxt.Txt("Customer Already Assigned To Transaction")
            objReturn.m_bError = True
        Else

            ' The search starts with an empty phone/card value, so the dialog opens without a
            ' prefilled search.
            Dim szPhoneOrCardNo As String = String.Empty
            Dim objCustomerCache As cCustomerInfo = Nothing

            Dim objSearchDialog As New frmLoyaltyCustomerSearch(SoapApis.PosLinkLoyaltyWebService.eCustomerSearchType.SearchByPhoneNo, True, True, True)
            ' When Init returns False the search dialog is never shown, and the plain add/edit
            ' form further down is used instead.
            If objSearchDialog.Init(m_ObjBaseForm, szPhoneOrCardNo) = True Then
                objSearchDialog.ShowDialog(m_ObjBaseForm)

                ' Cancelling the search itself counts as an error, so nothing is added.
                If objSearchDialog.DialogResult = System.Windows.Forms.DialogResult.OK Then
                    Select Case objSearchDialog.EditMode
                        ' Add-new opens the customer form in insert mode, seeded with what was
                        ' typed into the search. Cancelling that form leaves m_objCustomer Nothing
                        ' without flagging an error, so the caller gets neither a customer nor an
                        ' error.
                        Case frmLoyaltyCustomerSearch.eEditMode.eAddNew

                            Dim szSearchInfo As SoapApis.Loyalty.SearchOptions = objSearchDialog.SearchInfo
                            Dim objAddEdit As New frmCustomerAddEdit(Nothing, cGlobalOptions.GetOption.LocationCode, gblOptions.szAppPath, SoapApis.PosLinkLoyaltyWebService.eCustomerSearchType.SearchByPhoneNo, _
                                                                     cGlobalOptions.GetOption.CompanyCode, gblOptions.cThisECR, True, True, szSearchInfo, False, SoapApis.PosLinkLoyaltyWebService.eUpdateMode.eInsert)

                            objAddEdit.ShowDialog(m_ObjBaseForm)

                            If objAddEdit.DialogResult = System.Windows.Forms.DialogResult.OK Then
                                objReturn.m_objCustomer = objAddEdit.SelectedCustomer
                            Else
                                objReturn.m_objCustomer = Nothing
                            End If
                            objAddEdit.Dispose()
                            objAddEdit = Nothing

                        ' Edit requires a selected row whose ItemData is a cCustomerInfo, opened
                        ' in update mode. Cancelling the edit is an error here, unlike cancelling
                        ' an add-new.
                        Case frmLoyaltyCustomerSearch.eEditMode.eEdit

                            Dim objSelection As RoundedListview.RoundedListViewItem = objSearchDialog.SelectedItem

                            If objSelection Is Nothing = False Then
                                ' CType throws an InvalidCastException if ItemData holds some
                                ' other type; a Nothing ItemData simply gives Nothing.
                                objCustomerCache = CType(objSelection.ItemData, cCustomerInfo)

                                If objCustomerCache Is Nothing = False Then
                                    ' The cached customer is assigned first and is replaced by the
                                    ' form's SelectedCustomer only on OK.
                                    objReturn.m_objCustomer = objCustomerCache
                                    Dim objAddEdit As New frmCustomerAddEdit(objReturn.m_objCustomer, cGlobalOptions.GetOption.LocationCode, gblOptions.szAppPath, SoapApis.PosLinkLoyaltyWebService.eCustomerSearchType.SearchByPhoneNo, _
cGlobalOptions.GetOption.CompanyCode, gblOptions.cThisECR, True, True, Nothing, False, SoapApis.PosLinkLoyaltyWebService.eUpdateMode.eUpdate)

                                    objAddEdit.ShowDialog(m_ObjBaseForm)

                                    If objAddEdit.DialogResult = System.Windows.Forms.DialogResult.OK Then
                                        objReturn.m_objCustomer = objAddEdit.SelectedCustomer
                                    Else
                                        objReturn.m_objCustomer = Nothing
                                        objReturn.m_bError = True
                                    End If
                                    objAddEdit.Dispose()
                                    objAddEdit = Nothing
                                Else
                                    objReturn.m_bError = True
                                End If
                            Else
                                objReturn.m_bError = True
                            End If

                        ' No edit mode: the selected customer is taken as it is, with no form.
                        ' With no selection, m_objCustomer stays Nothing and no error is set.
                        Case frmLoyaltyCustomerSearch.eEditMode.eNone

                            Dim objSelection As RoundedListview.RoundedListViewItem = objSearchDialog.SelectedItem

                            If objSelection Is Nothing = False Then
                                objCustomerCache = CType(objSelection.ItemData, cCustomerInfo)

                                If objCustomerCache Is Nothing = False Then
                                    objReturn.m_objCustomer = objCustomerCache
                                End If
                            End If

                    End Select
                Else
                    objReturn.m_bError = True
                End If
            Else

                ' Fallback when search Init fails. The same form is opened with no customer, no
                ' search info and the eNone update mode, and only an OK result yields a customer.
                Dim objAddEdit As New frmCustomerAddEdit(Nothing, cGlobalOptions.GetOption.LocationCode, gblOptions.szAppPath, SoapApis.PosLinkLoyaltyWebService.eCustomerSearchType.SearchByPhoneNo, _
cGlobalOptions.GetOption.CompanyCode, gblOptions.cThisECR, False, True, Nothing, True, SoapApis.PosLinkLoyaltyWebService.eUpdateMode.eNone)

                objAddEdit.ShowDialog(m_ObjBaseForm)

                If objAddEdit.DialogResult = System.Windows.Forms.DialogResult.OK Then
                    objReturn.m_objCustomer = objAddEdit.SelectedCustomer
                End If
                objAddEdit.Dispose()
                objAddEdit = Nothing

            End If

            ' The search dialog is disposed after every branch, including the one where Init
            ' failed and it was never shown.
            objSearchDialog.Dispose()
            objSearchDialog = Nothing
            If objReturn.m_bError = False Then
                If objReturn.m_objCustomer Is Nothing = False Then
                    ' m_bNeedAdd is set for any chosen customer even when bAddCustmoerToTrans is
                    ' False, leaving the caller to add it later.
                    objReturn.m_bNeedAdd = True
                    If bAddCustmoerToTrans = True Then
                        Dim objResult As KEYRETURN_STRUCT = AddCustomerToTrans(objRec, objTrans, objReturn.m_objCustomer, objJournal, objCurrentClerk, objRearForm, objKeyEventArgs, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice)
                        ' Only ResultError from AddCustomerToTrans is turned into an error here;
                        ' its text becomes m_szError.
                        If objResult.iRetCode = EngineEnums.eNumRetCode.ResultError Then
                            objReturn.m_bError = True
                            objReturn.m_szError = objResult.szText
                        End If
                    End If
                End If

            End If
        End If
        Return objReturn
    End Function


    ''' <summary>
    ''' Prompts for a quantity and stores it as the keypad's pending QtyText for the next item.
    ''' Every path returns with bResetFunctionBarPage False and bIgnoreEventsDispatch True. In
    ''' unattended mode no dialog is shown and the keypad is left untouched.
    ''' </summary>
    Private Function EnterQty_Function(ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT

        Dim KeyReturn As New KEYRETURN_STRUCT
        KeyReturn.szJournalText = String.Empty
        KeyReturn.szText = String.Empty

        'Option "Enter Qty(1..999)"
        If bUnattended = False Then
            Dim objEntry As frmEntry = New frmEntry("Qty", cMagCardConfig.eNumCardTypes.eNone, 3, False, False, String.Empty)
            objEntry.ShowDialog(m_ObjBaseForm)
            If objEntry.DialogResult = System.Windows.Forms.DialogResult.OK Then
                ' A positive entry such as 12 becomes QtyText "12". Zero or a negative value
                ' resets the keypad instead of setting a quantity.
                If objEntry.ReturnLong > 0 Then
                    m_ObjKeyPad.QtyText = CStr(objEntry.ReturnLong)
                Else
                    ResetKeyPad(bUnattended)
                End If
                KeyReturn.bResetFunctionBarPage = False
                KeyReturn.bIgnoreEventsDispatch = True
            Else
                KeyReturn.bResetFunctionBarPage = False
                KeyReturn.bIgnoreEventsDispatch = True
            End If
            ' The entry form is disposed whether it was confirmed or cancelled.
            objEntry.Dispose()
            objEntry = Nothing
        Else
            KeyReturn.bResetFunctionBarPage = False
            KeyReturn.bIgnoreEventsDispatch = True
        End If
        Return KeyReturn

    End Function

    ''' <summary>
    ''' Prints a Dutch (split) bill. In table plan mode it acts on the table chosen on the plan: it
    ''' reuses the open transaction if that already tracks the table, otherwise it loads the table
    ''' through cTracking. After printing, a table loaded here is stored back. Outside plan mode it
    ''' prints the current transaction and lets DutchPrintBill handle the LogoffBack option itself.
    ''' </summary>
    Private Function DutchPrintBill_Function(ByRef objJournal As CustomJournal, _
                                             ByRef objTrans As cTransaction, _
                                             ByVal objRec As cFunctionsRec, _
                                             ByRef objCurrentClerk As cClerkRec, _
                                             ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                             ByRef objRearForm As frmRearScreen, _
                                             ByVal bUnattended As Boolean, _
                                             ByRef objRearDisplay As cRearDisplay, _
                                             ByRef objSalesBroadcast As cSalesBroadcast, _
                                             ByRef objCCTVDevice As cCCTVDevice,
                                             ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT


        Dim KeyReturn As New KEYRETURN_STRUCT
        KeyReturn.szJournalText = String.Empty
        KeyReturn.szText = String.Empty

        Dim objDutchPrint As New FunctionFlags.cDutchPrint(objRec)

        ' Shared engine state, cleared before either mode runs.
        MoveFromTable = Nothing

        ' bLogoffBack stays False when no flags object exists.
        Dim bLogoffBack As Boolean
        If (objDutchPrint Is Nothing = False) Then
            bLogoffBack = objDutchPrint.GetFlag(FunctionFlags.cDutchPrint.Flags.LogoffBack)
        End If

        If TablePlanMode = True Then

            Dim objPlan As TablePlanDetRec = m_objTablePlan.SelectedTable
            Dim objCurrentTrans As cTransaction = Nothing
            Dim bWasTable As Boolean = False
            If (objPlan Is Nothing = False) Then
                If objPlan.m_lTableNo > 0 Then
                    Dim objTracking As New cTracking


                    If (objTrans Is Nothing = False) Then
                        ' Reusing the transaction already on screen avoids loading the same table
                        ' twice. bWasTable records this, and StoreTrack below runs only when
                        ' bWasTable is False, meaning the table was loaded here.
                        If (objTrans.IsTrack(cTransaction.eTrackType._TableNo, objPlan.m_lTableNo) = True) Then
                            objCurrentTrans = objTrans
                            bWasTable = True
                        End If
                    End If

                    If (objCurrentTrans Is Nothing) Then
                        Dim objTrackResult As cTracking.cGetTrackResult
                        ' Loads the selected table's transaction. A Nothing m_objTrans in the
                        ' result leads to the "Cannot Open Table" error with the table number.
                        objTrackResult = objTracking.GetTrack(Nothing, False, cTransaction.eTrackType._TableNo, objPlan.m_lTableNo, False, False, _
                                            objCurrentClerk.TrainingClerk, m_objStatusBarTop, _
                                            m_objStatusBarBottom, -1, m_ObjBaseForm, String.Empty, _
                                            String.Empty, False, False, objCurrentClerk.EngineerClerk, _
                                            Nothing, Nothing, m_objBillLodege, _
                                            CurrentMode, objCurrentClerk, objTrans, gblOptions.cThisECR, _
                                            bUnattended, Nothing, objRearDisplay, objCCTVDevice, objSalesBroadcast, "DutchPrint_Function", GetCurrentSession, gblOptions.szAppPath)
                        objCurrentTrans = objTrackResult.m_objTrans
                    End If

                    If objCurrentTrans Is Nothing = False Then
                        ' A transaction whose PluCount is zero gets an error instead of a print.
                        If objCurrentTrans.PluCount(False, True) <> 0 Then
                            ' In plan mode False is passed for the logoff argument; logging off is
                            ' done below instead, after the table has been stored.
                            KeyReturn = DutchPrintBill(objJournal, objCurrentTrans, objCurrentClerk, objKeyEventArgs, objRearForm, False, False, objRearDisplay, objSalesBroadcast, objCCTVDevice, objThisEcr)
                        Else
                            KeyReturn.bResetFunctionBarPage = False
                            KeyReturn.szText = cUsrTxt.Txt("No Items For Dutch Bill Print")
                            KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        End If


                        If bWasTable = False Then

                            ' When this option is on, the preview's result replaces KeyReturn,
                            ' including any earlier print or no-items result. It then decides
                            ' alone whether StoreTrack and the logoff below run.
                            If CBool(cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.AutoPreviewKitchenReportOnLogOff)) = True Then
                                KeyReturn = ShowKPPreview(objCurrentTrans, objCurrentClerk)
                            End If

                            If KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                                ' Writes the table loaded by GetTrack back through the same
                                ' cTracking object, and only when KeyReturn is still OK.
                                StoreTrack(objTracking, objJournal, objCurrentTrans, -1, _
                                       True, True, False, False, False, False, _
                                       True, False, False, m_objResInterface, m_ObjBaseForm, _
                                       False, objCurrentClerk, objRearForm, False, False, m_objBillLodege, gblOptions.cThisECR, m_objPosError, "DutchPrintBill_Function", bUnattended, m_objTabNotifications, gblOptions.szAppPath, objRearDisplay, objCCTVDevice, objSalesBroadcast, GetCurrentSession)

                            End If
                        End If

                        ' Logoff happens only after a successful result. DoExitModeEvent runs
                        ' first, with the caller's objTrans rather than the table's transaction.
                        If KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                            If bLogoffBack = True Then
                                Call DoExitModeEvent(objTrans)
                                LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.Logoff, False, False, _
                                            True, False, False, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, _
                                            objCurrentClerk, objTrans, "DutchPrintBill_Function", objThisEcr, False)
                            End If


                        End If

                    Else
                        KeyReturn.bResetFunctionBarPage = False
                        KeyReturn.szText = cUsrTxt.Txt("Cannot Open Table") + " " + CStr(objPlan.m_lTableNo)
                        KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError

                    End If

                    ' The tracking object is disconnected on every path where it was created,
                    ' after any store.
                    objTracking.Disconnect()

                Else
                    ' A table number of 0 or below and a missing plan selection both report "No
                    ' Table Selected".
                    KeyReturn.bResetFunctionBarPage = False
                    KeyReturn.szText = cUsrTxt.Txt("No Table Selected")
                    KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError

                End If

            Else
                KeyReturn.bResetFunctionBarPage = False
                KeyReturn.szText = cUsrTxt.Txt("No Table Selected")
                KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError

            End If

        Else
            If (objTrans Is Nothing = False) Then
                If objTrans.PluCount(False, True) <> 0 Then

                    ' Outside plan mode the LogoffBack flag goes straight to DutchPrintBill.
                    KeyReturn = DutchPrintBill(objJournal, objTrans, objCurrentClerk, objKeyEventArgs, objRearForm, False, bLogoffBack, objRearDisplay, objSalesBroadcast, objCCTVDevice, objThisEcr)

                Else
                    KeyReturn.bResetFunctionBarPage = False
                    KeyReturn.szText = cUsrTxt.Txt("No Items For Dutch Bill Print")
                    KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                End If

            Else
                KeyReturn.bResetFunctionBarPage = False
                KeyReturn.szText = cUsrTxt.NoTransaction
                KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            End If


        End If
        Return KeyReturn

    End Function

    ''' <summary>
    ''' Records a no-sale. The checks run in order: no-sale disabled on this terminal, then items
    ''' already sold, then the transaction's track type must be _NoSale; any other type gets an
    ''' error naming that type. On success it may ask for a reason code, adds the no-sale line and
    ''' then runs ProcessMediaFunction.
    ''' </summary>
    Private Function NoSale_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, _
                                        ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                        ByRef objRearForm As frmRearScreen, ByRef objCurrentClerk As cClerkRec, _
                                        ByRef objFromKeyboard As CustomControl.KeyboardControl, ByVal bFromMacro As Boolean, _
                                        ByVal objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, _
                                        ByRef objCCTVDevice As cCCTVDevice, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT

        Dim KeyReturn As New KEYRETURN_STRUCT
        KeyReturn.szJournalText = String.Empty
        KeyReturn.szText = String.Empty
        ' Starts as ResultOK so the check further down can tell whether a cancelled reason
        ' selection has turned it into an error.
        KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK

        If objTrans Is Nothing = False Then
            If gblOptions.cThisECR.GetFlag3(cECRRec.eFlags3.DisableNoSale) = True Then
                KeyReturn.bResetFunctionBarPage = False
                KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                KeyReturn.szText = cUsrTxt.Txt("No Sale Disabled On This Terminal")


            ElseIf objTrans.SubTotalItemCount(True, True) <> 0 Then
                KeyReturn.bResetFunctionBarPage = False
                KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                KeyReturn.szText = cUsrTxt.Txt("No Sale Not Allowed When Items Have Been Sold")

            ElseIf objTrans.TrackType = cTransaction.eTrackType._NoSale Then

                ' The receipt-line, reason-code and drawer options all come from this key's NOSale
                ' flags.
                Dim objNOSale As New FunctionFlags.cNOSale(objRec)

                'should we print NO SALE receipt line
                If (objNOSale.GetFlag(FunctionFlags.cNOSale.Flags.PrintReceiptLine) = True) Then

                    ' This only sets PrintNOSaleReceipt; PrintReceipt is set to False separately
                    ' just before the no-sale is added.
                    objTrans.PrintNOSaleReceipt = True


                Else
                    objTrans.PrintNOSaleReceipt = False
                End If

                Dim bEnterReason As Boolean = objNOSale.GetFlag(FunctionFlags.cNOSale.Flags.EnterReasonCode)
                If bEnterReason = True Then
                    'check there is something to select
                    Dim objReasonCodes As cRecordset = New cReasonCodes
                    Dim iMaxReasonNo As Integer
                    ' Takes the highest ReasonNo among NOSALE reason codes. A maximum below 1 is
                    ' taken as having nothing to choose, so the prompt is skipped and reason code
                    ' 0 is recorded.
                    iMaxReasonNo = CInt(objReasonCodes.MaxNo("ReasonNo", "ReasonType=" & CStr(CInt(cReasonCodes.eReasonCodes.NOSALE))))
                    If iMaxReasonNo < 1 Then
                        bEnterReason = False
                    End If

                End If

                Dim lReasonCode As Long = 0
                If bEnterReason = True Then
                    Dim objFrm As New frmSelectReasonCode()
                    objFrm.InitList(cReasonCodes.eReasonCodes.NOSALE, Nothing)
                    objFrm.ShowDialog(m_ObjBaseForm)

                    If objFrm.DialogResult = System.Windows.Forms.DialogResult.OK Then
                        lReasonCode = objFrm.SelectedReason
                    End If
                    objFrm.Dispose()
                    objFrm = Nothing

                    ' Cancelling, or confirming with reason 0, sets ResultError with no text, and
                    ' no no-sale is added.
                    If lReasonCode = 0 Then
                        KeyReturn.bResetFunctionBarPage = False
                        KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                    End If

                End If

                If KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                    objTrans.PrintReceipt = False
                    ' m_iOpensDrawer is passed as an Integer for the drawer, and lReasonCode is 0
                    ' when no reason was asked for.
                    objTrans.AddNoSale(objJournal, CurrencySymbolFormatted, objCurrentClerk, gblOptions.cThisECR, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, CInt(objNOSale.m_iOpensDrawer), objKeyEventArgs.SecurityClerkOverride, lReasonCode)
                    'just in case card was pressed yet clear tax
                    objTrans.ClearTaxes()

                    ' Runs media processing with m_eLastMediaMethod and keyboard as the add
                    ' source; its returned struct and KeyReturn are combined through CopyIn.
                    ProcessMediaFunction(objJournal, gblOptions.szAppPath, gblOptions.cThisECR, Nothing, 0, False, String.Empty, cKeyboardWedge.ReaderTypes._NotDefined, -1, False, objTrans, gblOptions.objClerkSecurity, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, 1, m_eLastMediaMethod, m_ObjBaseForm, False, gblOptions.cThisECR.EcrLocation, objFromKeyboard, bFromMacro, objRearDisplay, objSalesBroadcast, objCCTVDevice, False, False, cTransItem.eAddSource.eKeyboard, FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.None, String.Empty).CopyIn(KeyReturn)


                End If


            Else
                KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                ' The error names the current track type, for example the description of _TableNo
                ' when a table is open.
                KeyReturn.szText = cUsrTxt.Txt("No Sale Not Allowed On #1", New String() {objTrans.TrackTypeDescription(objTrans.TrackType)})
            End If


        Else
            KeyReturn.bResetFunctionBarPage = False
            KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            KeyReturn.szText = cUsrTxt.NoTransaction
        End If
        Return KeyReturn

    End Function

    ''' <summary>
    ''' Sets the current seat on a table transaction and then redraws the journal. Any other track
    ''' type, or no transaction, gets an error.
    ''' </summary>
    Private Function SeatView_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal szKeyPadValue As String) As KEYRETURN_STRUCT

        Dim KeyReturn As New KEYRETURN_STRUCT
        KeyReturn.szJournalText = String.Empty
        KeyReturn.szText = String.Empty

        Dim objSeat As New FunctionFlags.cSeatView(objRec)

        If objTrans Is Nothing = False Then
            If objTrans.TrackType = cTransaction.eTrackType._TableNo Then
                Dim iSeatNo As Integer = 0

                ' A keypad entry such as "3" picks seat 3 directly and skips the dialog.
                iSeatNo = cUtilities.StringToInt(szKeyPadValue)


                ' A keypad value of 0, including an empty keypad if StringToInt gives 0 for it,
                ' opens the seat dialog. The dialog starts from the transaction's Offset and the
                ' DefaultFirstSeat flag.
                If iSeatNo = 0 Then
                    Dim objSeatEntry As New frmSeatEntry(objTrans.Offset, objTrans, objSeat.GetFlag(FunctionFlags.cSeatView.Flags.DefaultFirstSeat))
                    objSeatEntry.ShowDialog(m_ObjBaseForm)
                    If objSeatEntry.DialogResult = System.Windows.Forms.DialogResult.OK Then
                        iSeatNo = objSeatEntry.SeatNo
                    Else
                        KeyReturn.bResetFunctionBarPage = False
                        ' -1 marks a cancelled dialog, so the seat and the journal stay unchanged.
                        iSeatNo = -1
                    End If

                    objSeatEntry.Dispose()
                    objSeatEntry = Nothing
                End If

                If iSeatNo > -1 Then
                    If iSeatNo = 0 Then
                        objTrans.CurrentSeatNo = 0
                    Else
                        objTrans.CurrentSeatNo = iSeatNo
                    End If

                    'need to resend journal in order to show seat change
                    objTrans.FillJournal(objJournal, True, gblOptions.cThisECR, False, cTransaction.eJournalAddTypes.KeepSameList, objRearForm)
                End If


            Else

                KeyReturn.bResetFunctionBarPage = False
                KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                KeyReturn.szText = cUsrTxt.Txt("Only Allowed For Tables")
            End If
        Else
            KeyReturn.bResetFunctionBarPage = False
            KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            KeyReturn.szText = cUsrTxt.NoTransaction
        End If

        Return KeyReturn

    End Function


    ''' <summary>
    ''' Switches the transaction to the seating area configured on this key, or refreshes the
    ''' current one. objTrans is read directly, so a transaction is expected to exist. Area entry is
    ''' needed when the key's area differs from the transaction's or either is below 1. Otherwise a
    ''' pending revert-back area is entered once. Failing that, the area's keyboard and price level
    ''' are re-applied.
    ''' </summary>
    Private Function SeatingArea_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal bUnattended As Boolean, ByVal objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByVal objCCTV As cCCTVDevice) As KEYRETURN_STRUCT

        Dim KeyReturn As New KEYRETURN_STRUCT
        KeyReturn.szJournalText = String.Empty
        KeyReturn.szText = String.Empty

        Dim objSeatArea As New FunctionFlags.cSeatingAreas(objRec)
        Dim iSeatingArea As Integer = 0
        Dim bDefaultKb As Boolean = False
        If (objSeatArea Is Nothing = False) Then
            ' m_lSeatingArea and the default quick-service keyboard flag stay 0 and False when no
            ' flags object exists.
            iSeatingArea = objSeatArea.m_lSeatingArea
            bDefaultKb = objSeatArea.GetFlag(FunctionFlags.cSeatingAreas.Flags.Default_Quick_Service_Keyboard)
        End If

        Dim bNeedToEnterArea As Boolean = False

        ' For example, key area 2 with transaction area 2 needs no entry, while key area 0 or
        ' transaction area 0 always does. In that case EnterSeatingArea receives the key's value,
        ' which may be 0.
        If iSeatingArea <> objTrans.SeatingArea Then
            bNeedToEnterArea = True
        End If


        If iSeatingArea < 1 Then
            bNeedToEnterArea = True
        End If

        If objTrans.SeatingArea < 1 Then
            bNeedToEnterArea = True
        End If


        If bNeedToEnterArea = True Then

            KeyReturn = EnterSeatingArea(objJournal, objTrans, iSeatingArea, bDefaultKb, objCurrentClerk, objSalesBroadcast, objKeyEventArgs, objRearForm, m_ObjBaseForm, bUnattended, objRearDisplay, objCCTV)

        Else

            ' A positive BackToOffset whose TimesTriggerd is still 0 sends the transaction back to
            ' that area. Once it has triggered, the key does nothing on this branch.
            If objTrans.RevertBackSeatingArea.BackToOffset > 0 Then
                If objTrans.RevertBackSeatingArea.TimesTriggerd = 0 Then
                    KeyReturn = EnterSeatingArea(objJournal, objTrans, objTrans.RevertBackSeatingArea.BackToOffset, bDefaultKb, objCurrentClerk, objSalesBroadcast, objKeyEventArgs, objRearForm, m_ObjBaseForm, bUnattended, objRearDisplay, objCCTV)

                End If
            Else

                If objTrans.SeatingArea > 0 Then
                    If iSeatingArea = objTrans.SeatingArea Then
                        'need to refresh price level

                        Dim objArea As cSeatingAreasRec = (New cSeatingAreas).FindCache(objTrans.SeatingArea)
                        If objArea Is Nothing = False Then
                            ' Quick-service terminals reload the area's QuickServiceKeyboardNo and
                            ' restaurant terminals its MainKeyboardNo. A number of 0, or any other
                            ' POS mode, keeps the current keyboard.
                            Select Case gblOptions.cThisECR.PosMode
                                Case cECRRec.eNumPosMode.ModeQuickService
                                    If objArea.QuickServiceKeyboardNo > 0 Then
                                        SafeInitMainKeyboard(objArea.QuickServiceKeyboardNo, True, False, False, objTrans, 1)
                                    End If

                                Case cECRRec.eNumPosMode.ModeRestaurant
                                    If objArea.MainKeyboardNo > 0 Then
                                        Call SafeInitMainKeyboard(objArea.MainKeyboardNo, True, False, False, objTrans, 1)

                                    End If
                            End Select

                            ' A new empty list is handed to SetPriceLevelFromSeatingArea for order
                            ' items and is not read here afterwards.
                            Dim objOrderItems As New ArrayList
                            SetPriceLevelFromSeatingArea(objJournal, objTrans, objArea, bDefaultKb, objCurrentClerk, objKeyEventArgs, objRearForm, objOrderItems, objSalesBroadcast, objRearDisplay, objCCTV)

                        End If
                    End If
                End If
            End If

        End If

        Return KeyReturn

    End Function


    ''' <summary>
    ''' Converts text to a Long, returning 0 for Nothing or empty input. On a CLng failure, such as
    ''' "abc" or a value beyond the Long range, it calls DoAssert and also returns 0, so a failed
    ''' conversion looks the same as "0". CLng rounds fractional text to even: "12.6" gives 13 and
    ''' "12.5" gives 12.
    ''' </summary>
    Private Function StringToLong(ByVal szTemp As String) As Long

        Dim lTemp As Long = 0

        If szTemp Is Nothing = False Then
            If szTemp.Length > 0 Then
                Try
                    'Option 10
                    lTemp = CLng(szTemp)
                Catch ex As Exception
                    DoAssert(ex)
                    lTemp = 0 ' no default
                End Try
            End If
        End If


        Return lTemp
    End Function


#End Region


End Class
End Namespace
