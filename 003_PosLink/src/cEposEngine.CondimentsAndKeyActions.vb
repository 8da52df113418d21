' Handles several point-of-sale key actions for the engine: toggling a journal hold/unhold
' selection mode, checking a PLU sale against timed events and allergens, stepping a sold item
' through its condiment lists, broadcasting an exchange rate, and building keyboards for message
' PLUs and keyboard groups. Key actions return a KEYRETURN_STRUCT whose iRetCode and szText tell
' the caller whether to go on. State is shared through engine fields: m_objJournalSelectMode holds
' the current journal selection mode, objTrans.ActiveCondiment tracks the main item being
' condimented and the keyboard it was sold from, and m_objMainKeyboard is rebuilt when a keyboard
' is redrawn.
Imports System.Collections.Generic
Imports EposDatabase
Imports EposComms
Imports CustomControl
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Linq
Imports PosLink.EngineEnums
Imports Newtonsoft.Json
Imports EposWebComms.cGPayWeb
Imports EposWebComms

Partial Public Class cEposEngine
    Inherits cEngineBase
#Region "Module Level Declarations"
#End Region
#Region "Functions"
    ''' <summary>
    ''' Toggles journal selection: if a selection mode is already active it is turned off whatever
    ''' eOnMode is, otherwise eOnMode is switched on. On leaving hold/unhold mode each highlighted
    ''' PLU line becomes held in both the journal and the transaction. On entering it, the existing
    ''' held flags become highlights so the clerk starts from the current hold state.
    ''' </summary>
    Private Function HandleJournalSelectModeChange(ByRef objJournal As CustomJournal, ByVal eOnMode As EnumJournalSelectMode, ByRef objTrans As cTransaction) As KEYRETURN_STRUCT
        Dim Retn As New KEYRETURN_STRUCT

        ' These defaults are what the caller gets when the transaction, journal or item list is
        ' Nothing, and whenever the toggle succeeds; only an empty journal changes them.
        Retn.szJournalText = String.Empty
        Retn.szText = String.Empty
        Retn.iRetCode = eNumRetCode.ResultOK

        If objTrans IsNot Nothing AndAlso objJournal IsNot Nothing AndAlso objJournal.Items IsNot Nothing Then
            If objJournal.Items.Count > 0 Then
                ' Mode is tested before eOnMode, so a second press of the same key always ends the
                ' mode instead of re-entering it.
                If Not m_objJournalSelectMode.m_eMode = EnumJournalSelectMode.eNone Then
                    Select Case m_objJournalSelectMode.m_eMode 'We are in select more and were we on.
                        ' Only PLU lines take part; other journal line types keep their flags.
                        Case Is = EnumJournalSelectMode.eKPHoldUnhold  'Reset all hilights, because we want to go to a mode whereby no items are hilighted
                            For Each objJournalItem As customjournal.cjournalitem In objJournal.Items
                                If objJournalItem IsNot Nothing Then
                                    If CType(objJournalItem.LineType, customjournal.eLineTypes) = customjournal.eLineTypes.ePlu Then
                                        'update the items hilight from the old mode in the new object
                                        objJournalItem.ItemHeld = objJournalItem.HiLighted
                                        ' The transaction item is found by the journal line's
                                        ' VisibleKey, so the held flag is mirrored into the
                                        ' transaction that is later sent; a line with no matching
                                        ' item is only changed in the journal.
                                        Dim ObjTransItem As cTransItem = objTrans.Item(objJournalItem.VisibleKey)
                                        If ObjTransItem IsNot Nothing Then
                                            objTransItem.ItemHeld = objJournalItem.ItemHeld
                                        End If
                                    End If
                                End If
                            Next
                    End Select

                    ' Multi-select is cleared and the mode object reset after the loop, so the
                    ' loop above still sees the highlights from the mode being left.
                    objJournal.MultiSelectMode = False
                    m_objJournalSelectMode.Reset(objJournal)
                Else
                    'We are not on a select mode at the moment , but want to go into one 
                    Select Case eOnMode
                        ' Entering hold/unhold mode: each PLU line's highlight is set from its
                        ' held flag, and the line is counted as holdable only if it has not yet
                        ' gone to a kitchen printer or video and this terminal has one of those
                        ' devices enabled.
                        Case Is = EnumJournalSelectMode.eKPHoldUnhold

                            'We want to set the selected to the currently held items
                            Dim iItemsHoldable As Integer = 0
                            For Each objJournalItem As customjournal.cjournalitem In objJournal.Items
                                If objJournalItem IsNot Nothing Then
                                    If CType(objJournalItem.LineType, customjournal.eLineTypes) = customjournal.eLineTypes.ePlu Then
                                        'update the items hilight from the old mode in the new object
                                        objJournalItem.HiLighted = objJournalItem.ItemHeld


                                        ' The sent flag is copied from the transaction item so the
                                        ' journal line reflects what has already gone out.
                                        Dim ObjTransItem As cTransItem = objTrans.Item(objJournalItem.VisibleKey)
                                        If ObjTransItem IsNot Nothing Then
                                            objJournalItem.SentToKPKV = ObjTransItem.SentToKPKV
                                            If Not objJournalItem.SentToKPKV AndAlso CType(objJournalItem.LineType, customjournal.eLineTypes) = customjournal.eLineTypes.ePlu Then
                                                Dim bDeviceHasPrinters As Boolean = False
                                                ' Checks printer slots 1 to 16, trying the KP type
                                                ' before the KV type for each slot, and stops at the
                                                ' first enabled one. The answer does not depend on
                                                ' the item, so it is the same for every line.
                                                For iKPCount As Integer = 1 To 16
                                                    If cPrinting.DeviceEnabled(gblOptions.cThisECR, cKPKVOptions.ePrinterRecType.eKP, iKPCount) Then  'We can send to KPKV
                                                        bDeviceHasPrinters = True
                                                        Exit For
                                                    Else
                                                        If cPrinting.DeviceEnabled(gblOptions.cThisECR, cKPKVOptions.ePrinterRecType.eKV, iKPCount) Then  'We can send to KPKV
                                                            bDeviceHasPrinters = True
                                                            Exit For
                                                        End If
                                                    End If
                                                Next
                                                If bDeviceHasPrinters Then
                                                    ' The mode and multi-select are switched on only for
                                                    ' the first holdable line; later lines just add to
                                                    ' the count.
                                                    If iItemsHoldable = 0 Then 'Only Set the Mode, if items can be held
                                                        m_objJournalSelectMode.m_eMode = eOnMode
                                                        objJournal.MultiSelectMode = True
                                                    End If
                                                    iItemsHoldable += 1
                                                End If
                                            End If
                                        End If
                                        ' The held flag is cleared on every PLU line after its
                                        ' value has moved into the highlight, so on leaving the
                                        ' mode the held state is rebuilt from the highlights
                                        ' alone.
                                        objJournalItem.ItemHeld = False
                                    End If
                                End If
                            Next
                            ' When no line can be held the mode was never switched on, so the
                            ' journal stays out of multi-select and only the message box is shown.
                            If iItemsHoldable = 0 Then 'No Items Can be Held
                                SafeShowMsgBox("Error", "All Items Have Been Sent To The KP/KV", 20, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                            Else
                                SetJournalMessage(objJournal, cUsrTxt.Txt("Select Journal Items To Hold/Unhold"), False)
                            End If
                    End Select
                End If
            Else
                ' An empty journal gives an error result with a message, and the selection mode is
                ' left as it was.
                Retn.iRetCode = eNumRetCode.ResultError
                Retn.szText = cUsrTxt.Txt("No Items Sold")
            End If
        End If
        Return Retn
    End Function
    ''' <summary>
    ''' Sets objRetValue to an error when the PLU, with the given modifier, belongs to the target
    ''' group of any active timed disable-PLU event at this terminal's location. When no event
    ''' matches, objRetValue is left as passed in.
    ''' </summary>
    Private Sub CheckEvent(ByRef objRetValue As KEYRETURN_STRUCT, ByVal objPluRec As cPluRec, ByRef objTrans As cTransaction, ByVal iModifierNo As Integer)
        Dim cTimedEvent As New cTimedEvent
        ' Only events of the timed disable-PLU type for this location are returned; Nothing means
        ' there are none and the sale is not restricted.
        Dim aEvents As cTimedEventRec() = cTimedEvent.InEvents(cTimedEventRec.eEventTypes.eTimedDisablePLU, gblOptions.cThisECR.EcrLocation)
        If aEvents IsNot Nothing Then
            Dim objSalesGroupRec As New cSalesGroups
            objSalesGroupRec.FindCache(objPluRec.m_iSalesGroup)
            Dim ObjAdjustMentGroupsDetRec As New cAdjustMentGroupsDetail
            Dim szMatcode As String = String.Empty
            For Each TimedEvent As cTimedEventRec In aEvents    'Loop Through any time events that are active
                ' The event's Offset1 holds the adjustment group that the PLU is tested against.
                Dim iTargetGroup As Integer = CInt(TimedEvent.m_Offset1)
                'Check if Plu is in adjustmentgroups
                If ObjAdjustMentGroupsDetRec.BelongsToBasket(iTargetGroup, objPluRec, iModifierNo, szMatcode, False, gblOptions.szAppPath) Then
                    ' The first matching event stops the loop, so the message names only that
                    ' event's description.
                    objRetValue.szText = cUsrTxt.Txt("Plu Sale Restricted By Event") & " " & TimedEvent.m_Description
                    objRetValue.iRetCode = eNumRetCode.ResultError
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Shows the allergen warning dialog when the sale is attended, the transaction has allergens
    ''' recorded and warnings are switched on, and the PLU carries at least one of those allergens.
    ''' The only effect on objRetValue is an error code when the clerk cancels the dialog; in every
    ''' other case it is left untouched.
    ''' </summary>
    Public Sub DoAllergenPrompt(ByRef objTrans As cTransaction, ByVal objPLURec As cPluRec, ByVal bUnattended As Boolean, ByRef objRetValue As KEYRETURN_STRUCT)
        If bUnattended = False Then
            If objTrans IsNot Nothing Then
                If objPLURec IsNot Nothing Then
                    If objTrans.AllergenShowWarnings Then
                        ' The transaction's Allergens keys are the ids checked against the PLU, so
                        ' with none recorded no lookup is done.
                        If objTrans.Allergens.Count > 0 Then
                            Dim PLuAllergens As IPluDietReq
                            ' The global option picks the data source: the bits method reads the
                            ' PLU's dietary requirements, any other method reads its allergen
                            ' records. Both give an IPluDietReq, so the check below is shared.
                            If cGlobalOptions.GetOption.m_eAllergenAndDietarySuitabilityMethod = cOptionsRec.eAllergenAndDietarySuitabilityMethod.eBits Then
                                PLuAllergens = New cPLUDietReq().FindCache(objPLURec.m_lPluNo)
                            Else
                                PLuAllergens = New cPLUAllergens().FindCache(objPLURec.m_lPluNo)
                            End If
                            ' A PLU with no record in the chosen cache gets no prompt.
                            If PLuAllergens IsNot Nothing Then
                                Dim Warnings As New ArrayList
                                ' Each recorded allergen id the PLU has is turned into a record
                                ' for display; ids with no cached record are skipped.
                                For Each AllergenKey As Long In objTrans.Allergens.Keys()
                                    If PLuAllergens.HasAllergen(AllergenKey) Then
                                        'Record has allergen so add to list
                                        If cGlobalOptions.GetOption.m_eAllergenAndDietarySuitabilityMethod = cOptionsRec.eAllergenAndDietarySuitabilityMethod.eBits Then

                                            Dim objDietaryRec As cDietaryRequirementsRec = New cDietaryRequirements().FindCache(AllergenKey)
                                            If objDietaryRec IsNot Nothing Then
                                                Warnings.Add(objDietaryRec)
                                            End If
                                        Else
                                            ' Allergen records are converted into dietary
                                            ' requirement records so the warning list always holds
                                            ' one type for the dialog.
                                            Dim objAllergenRec As cAllergens.cAllergenRec = New cAllergens().FindCache(AllergenKey)
                                            If objAllergenRec IsNot Nothing Then
                                                Dim objDietaryReq As New cDietaryRequirementsRec
                                                objDietaryReq.InitFromAllergenRec(objAllergenRec)
                                                Warnings.Add(objDietaryReq)
                                            End If
                                        End If
                                    End If
                                Next
                                'Prompt and display warnings
                                If Not bUnattended Then
                                    If Warnings.Count > 0 Then

                                        ' The dialog closes itself after the configured dialog
                                        ' timeout.
                                        Dim frmShowAllergens As New frmShowAllergens(Warnings, objPLURec) With {.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds}
                                        frmShowAllergens.SetHeight()
                                        frmShowAllergens.ShowDialog(m_ObjBaseForm)
                                        ' Only Cancel blocks the sale; any other dialog result
                                        ' lets it go on.
                                        If frmShowAllergens.DialogResult = DialogResult.Cancel Then
                                            objRetValue.iRetCode = eNumRetCode.ResultError
                                        End If
                                        frmShowAllergens.Dispose()
                                    End If
                                End If

                            End If

                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Picks the stock count-down record for a PLU, with group membership taking precedence. For
    ''' example, a PLU in group 7 looks up the eGroup record with id 7, while a PLU in no group
    ''' (group number 0) looks up the ePLU record with its own PLU number.
    ''' </summary>
    Private Function GetStockRecForPLU(ByVal lPLuNo As Long) As cPluStockRec
        Dim lId As Long = 0
        Dim eType As cPluStockRec.eNumCountDownType
        Dim GroupNo As Long = cPLUCountDownGroupsDet.FindGroupForPLU(lPLuNo)
        Dim objPluStock As New cPluStock
        If GroupNo > 0 Then
            lId = GroupNo
            eType = cPluStockRec.eNumCountDownType.eGroup
        Else
            lId = lPLuNo
            eType = cPluStockRec.eNumCountDownType.ePLU
        End If

        Return objPluStock.FindCache(eType, lId)
    End Function

    ''' <summary>
    ''' Asks the clerk for a free-text kitchen message on the popup keyboard and returns it, or an
    ''' empty string when unattended or when the dialog does not end with OK.
    ''' </summary>
    Private Function GetKPMessage(ByVal objThisEcr As cECRRec, ByVal bUnattended As Boolean) As String
        Dim sMessageText As String = String.Empty
        If Not bUnattended Then

            Dim frmEditBarcode As New CustomControl.frmPopupKeyboard(Nothing, cGlobalOptions.GetOption.m_BackGround1, cGlobalOptions.GetOption.m_BackGround2, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_TextColour, objThisEcr.ButtonTheme, objThisEcr.GetFlag1(cECRRec.eFlags1.ShowFullQwertyKeyboard), 0, True, String.Empty, cGlobalOptions.GetOption.m_ButtonTextColour, gblOptions.eLookAndFeel)
            ' Reason codes of the KP message type are offered as preset messages; if there are
            ' none the keyboard opens without a message list.
            Dim objReasonCodes As SortedList = (New cReasonCodes).GetCacheArray(cReasonCodes.eReasonCodes.eKpMessages)
            If objReasonCodes IsNot Nothing AndAlso objReasonCodes.Count > 0 Then
                frmEditBarcode.MessagesText = "Message"
                ' The reason codes come as a SortedList, so presets are added in key order.
                For Each kvPair As DictionaryEntry In objReasonCodes
                    Dim objReason As cReasonCodesRec = kvPair.Value
                    frmEditBarcode.AddMessage(objReason.Description)
                Next
            End If
            frmEditBarcode.Showdialog(m_ObjBaseForm)
            ' The typed or chosen text is read only on OK; the form is then disposed whatever the
            ' result.
            If frmEditBarcode.DialogResult = DialogResult.OK Then
                sMessageText = frmEditBarcode.Text
            End If
            frmEditBarcode.Dispose()
            frmEditBarcode = Nothing

        End If
        Return sMessageText
    End Function

#Region "Condiment Functions"


    ''' <summary>
    ''' Shows a journal message after passing it through the user text translation; a Nothing
    ''' journal makes this a no-op.
    ''' </summary>
    Private Sub SetJournalMessage(ByRef objJournal As CustomJournal, ByVal szText As String, ByVal bFlash As Boolean)
        If objJournal IsNot Nothing Then
            objJournal.SetMessage(bFlash, cUsrTxt.Txt(szText))
        End If
    End Sub

    ''' <summary>
    ''' Redraws the condiment keyboard for the active condiment's main item, starting at page 1,
    ''' and, when list advance is requested, pushes the list advance key on the condiment function
    ''' bar at the item's current list position. Nothing happens when no main item is being
    ''' condimented.
    ''' </summary>
    Private Sub ShowCondimentLists(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal bResetEditKey As Boolean, Optional ByVal bForceRefresh As Boolean = False, Optional ByVal bIsListAdvance As Boolean = True, Optional ByRef objCurrentClerk As cClerkRec = Nothing, Optional ByVal objThisEcr As cECRRec = Nothing)
        ' An empty MainPluKey means condiment mode is not active for any item.
        If objTrans.ActiveCondiment.MainPluKey <> String.Empty Then
            If bResetEditKey Then
                objTrans.ActiveCondiment.EditLastJournalKey = String.Empty
                objTrans.ActiveCondiment.EditLastJournalKey = String.Empty
            End If

            ' The main item is looked up by its transaction key; if it is not found there is no
            ' current condiment and no keyboard is drawn.
            Dim objTransItem As cTransItem = objTrans.Item(objTrans.ActiveCondiment.MainPluKey)


            Dim objCondiment As cCondiment = Nothing
            Dim bListAdvanceFunctionButtons As Boolean = True
            If objTransItem IsNot Nothing Then
                objCondiment = objTransItem.NewCondiments.CurrentCondiment
            End If

            'If a waiter can no longer condiment dont init the list advance buttons(PSV 2) 


            If Not (objThisEcr.PosMode = cECRRec.eNumPosMode.WaiterMode) AndAlso (m_objFunctionBar.KeyboardLevel = 3) Then
                ' The list advance buttons on the function bar are skipped when the terminal is
                ' not in waiter mode and the function bar is at keyboard level 3; the condiment
                ' keyboard is still drawn.
                bListAdvanceFunctionButtons = False
            End If

            If objCondiment IsNot Nothing Then
                If bIsListAdvance Then
                    'Page through condiment lists
                    InitCondimentKeyboard(objJournal, objCondiment, 1, bForceRefresh, False, objCurrentClerk, objTrans)
                    ' The item's ListPos is passed with the pushed key so the function bar shows
                    ' the list the item is on.
                    If bListAdvanceFunctionButtons Then
                        SafeInitFunctionBarWithPushKey(EposDatabase.cFunctionBarDet.eFunctionBarTypes.ePluCondiment, True, CustomControl.KeyboardControl.cButton.enumKeyTypes.eListAdvance, objTransItem.NewCondiments.ListPos, objTrans, False)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves the main item to its next condiment list. When every list is done it either finishes
    ''' condiment mode and returns to the sales keyboard (bRet False) or sells another of the main
    ''' item and carries on condimenting it (bNextPluTriggered True). While lists remain, or a
    ''' dependent list is incomplete, the result keeps bRet True so the caller stays in condiment
    ''' mode.
    ''' </summary>
    Private Function NextCondimentList(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objMainTransItem As cTransItem, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal bUnattended As Boolean, ByRef objFromKeyboard As KeyboardControl, ByVal objThisEcr As cECRRec) As NextCondimentList_Result
        Dim NextListRes As New NextCondimentList_Result
        'If Not moving onto the next PLU, Get the next condiment list
        Dim objTransItem As cTransItem = Nothing
        ' bRet defaults to True so every path that does not finish condiment mode reports that it
        ' is still running.
        NextListRes.bRet = True ' set default value, same as old functionality

        If objTrans IsNot Nothing Then

            ' NextList returns False only when there is no further list, so a True result already
            ' means the next list is current and nothing more is done here.
            If Not objMainTransItem.NewCondiments.NextList Then  'If NextList = Flase then all list complete
                'Check if we have any dependent lists that arent complete
                Dim szFirstListNotComplete = objMainTransItem.NewCondiments.CheckForNonCompleteList()
                ' CheckForNonCompleteList gives Nothing when every dependent list is done;
                ' otherwise the method falls through with bRet True and no item count change.
                If szFirstListNotComplete Is Nothing Then  'If there are no dependent lists not complete carry on as normal

                    ' ItemsSold counts main items whose lists are all finished, and is raised
                    ' before Complete is checked.
                    objTrans.ActiveCondiment.ItemsSold += 1
                    'All lists are complete so finish

                    If objTrans.ActiveCondiment.Complete Then

                        ' With SetPriceFromCondiments the main item's value becomes the highest
                        ' condiment value. For example, a main item at 5.00 with condiments at
                        ' 4.50 and 6.00 gives 6.00; the difference of 1.00 is not zero, so the
                        ' item is re-priced.
                        If objTrans.ActiveCondiment.SetPriceFromCondiments Then
                            'Set the price of the main Item
                            'MainPrice + Highest Condiment Price. ( For now dont let the condimnet prices roll over into the main prices)
                            Dim dMainPluPrice As Double = objMainTransItem.TotalValueIgnoreSetMenu
                            ' Condiment values are compared against 0 as the starting highest, so
                            ' only positive values can raise it.
                            Dim dHighestCondimentValue As Double = 0
                            For Each objCondimentItem As cTransItem In objTrans.GetCondiments(objMainTransItem.Key)
                                If objCondimentItem.CondimentValue > dHighestCondimentValue Then
                                    dHighestCondimentValue = objCondimentItem.CondimentValue
                                End If
                            Next
                            ' Re-pricing is done as a system error-correct of the main item, a
                            ' change of TotalValue, then a resale through the same call, so the
                            ' sale, broadcast and CCTV records see a void followed by a new sale
                            ' instead of a silent change.
                            If dHighestCondimentValue - dMainPluPrice <> 0 Then
                                objTrans.SystemErrorCorrectItem(objCurrentClerk, objMainTransItem, True, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, objThisEcr, objJournal)
                                objMainTransItem.TotalValue = dHighestCondimentValue
                                objTrans.SystemErrorCorrectItem(objCurrentClerk, objMainTransItem, False, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, objThisEcr, objJournal)
                            End If
                        End If

                        'See if there are any exit actions to handle
                        DoExitModeEvent(objTrans)


                        'finished all lists " Go back to SalesMode"

                        Dim bSoldFromGroups As Boolean = objTrans.ActiveCondiment.SoldFrom_GroupsKeyboard
                        ' The groups keyboard number is stored offset by 50000, so 50000 is taken
                        ' off before the group lookup below.
                        Dim lSoldFromGroupNo As Long = objTrans.ActiveCondiment.SoldFrom_KeyboardNo - 50000
                        Dim lNextKeyboardno As Long = objTrans.ActiveCondiment.SoldFrom_NextKeyboardNo
                        Dim lKeyboardNo As Long = objTrans.ActiveCondiment.SoldFrom_KeyboardNo
                        Dim iPageNo As Integer = objTrans.ActiveCondiment.SoldFrom_KeyboardPageNo

                        ' The sold-from values are read into locals before EndCondimentMode runs,
                        ' so the return keyboard is chosen from the values as they stood while
                        ' condimenting.
                        EndCondimentMode(objTrans, objJournal, objCurrentClerk, objRearForm, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, objKeyEventArgs, bUnattended, objThisEcr.EcrLocation, Nothing)
                        ' Return keyboard priority: a loaded reservation keyboard, then the groups
                        ' keyboard the item was sold from, then the configured next keyboard at
                        ' page 1, and last the keyboard and page it was sold from.
                        If m_lLoadedReservationKeyboard > 0 Then
                            InitTableReservationKeyboard(True, objTrans, m_lLoadedReservationKeyboard)
                        Else
                            If bSoldFromGroups Then
                                Dim objGroupRec As cKeyboardGroupsRec = New cKeyboardGroups().FindCache(lSoldFromGroupNo)
                                If objGroupRec IsNot Nothing Then
                                    InitGroupsKeyboard(objGroupRec, False, objTrans)
                                End If
                            Else
                                If lNextKeyboardno > 0 Then
                                    SafeInitMainKeyboard(lNextKeyboardno, True, False, False, objTrans, 1)
                                Else
                                    SafeInitMainKeyboard(lKeyboardNo, True, False, False, objTrans, iPageNo)
                                End If
                            End If
                        End If


                        ' bRet False tells the caller condiment mode has ended and the engine is
                        ' back in sales mode.
                        CurrentMode = eMode.eSalesMode
                        NextListRes.bRet = False
                        Return NextListRes
                    Else 'No more lists PLU complete
                        ' More items are still to be sold, so the main item is sold again and its
                        ' lists start over for the new item.
                        objTransItem = ReSellPlu(objJournal, objTrans, objMainTransItem, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objFromKeyboard, gblOptions.objRearDisplay, gblOptions.objCCTVDevice, gblOptions.objSalesBroadcast, objThisEcr, True)
                        ' The active condiment now follows the newly sold item, so later list
                        ' steps apply to it rather than to the finished one.
                        objTrans.ActiveCondiment.MainPluKey = objTransItem.Key
                        NextListRes.bNextPluTriggered = True
                        Return NextListRes

                    End If
                End If
            End If
        End If

        ' Reached when lists remain or a dependent list is incomplete, and when objTrans is
        ' Nothing, with bRet True.
        Return NextListRes
    End Function

    ''' <summary>
    ''' Broadcasts a media's exchange rate and its update date to the other terminals as a UDP job;
    ''' a Nothing media record sends nothing.
    ''' </summary>
    Public Sub SendExchRateToOtherTerminals(ByVal objMediaRec As cMediaRec, ByVal objThisEcr As cECRRec)
        If objMediaRec IsNot Nothing Then
            ' The date is built as day, month and year separated by line feeds (Chr(10)), and the
            ' job payload joins media number, that date and the rate with line feeds too, so the
            ' fields have to be read back in that order.
            Dim szUpdateDate As String = New String(CType(objMediaRec.m_dtExchUpdateDate.Day & Chr(10) & objMediaRec.m_dtExchUpdateDate.Month & Chr(10) & objMediaRec.m_dtExchUpdateDate.Year, Char()))
            ' The remote terminal number comes from the global flag option, and the job is logged
            ' as information.
            RunUDPJob(gblOptions.szAppPath, cUDPSender.eIRCJobTypes.eMediaExchRate, objMediaRec.m_lMediaNo & Chr(10) & szUpdateDate & Chr(10) & objMediaRec.m_dExchRate, objThisEcr, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ePosGlobalsRemoteEcrNo), False, False, cLog.eLogType.eInformation)
        End If
    End Sub

#End Region


#Region "Keyboard Functions"

    ''' <summary>
    ''' Gives a generated key the default font, button colours and a single-cell size (one key down,
    ''' one key right); colours are stored as ARGB integers.
    ''' </summary>
    Private Sub SetDefaultKeyProps(ByRef objKey As cKeyboardDetRec)
        objKey.m_FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
        objKey.m_FontFamily = cGlobalOptions.GetOption.DefaultFontName
        objKey.m_FontSize = GetDefaultFontSize()
        objKey.m_KeysDown = 1
        objKey.m_KeysRight = 1
        objKey.m_KeyColour = cGlobalOptions.GetOption.m_ButtonColour.ToArgb
        objKey.m_TextColour = cGlobalOptions.GetOption.m_ButtonTextColour.ToArgb
    End Sub
    ''' <summary>
    ''' Replaces the main keyboard with one key per message PLU plus a final Exit key, laid out row
    ''' by row across as many pages as needed, with arrow keys to page between them. Nothing is
    ''' built unless the sign-on check passes.
    ''' </summary>
    Private Function MessagePLUS_KeyAction(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByRef objFromKey As CustomControl.KeyboardControl.cButton, ByRef objFromKeyboard As CustomControl.KeyboardControl, ByVal bFromMacro As Boolean, ByRef objRearForm As frmRearScreen, ByVal bUnattended As Boolean, ByVal objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, ByRef objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT
        Dim Retn As New KEYRETURN_STRUCT
        Retn.iRetCode = eNumRetCode.ResultOK
        Retn.szText = String.Empty
        ' The sign-on check's result replaces the defaults set above, so its code and text are
        ' what the caller gets.
        Retn = SignOnCheck(objJournal, objTrans, objFromKeyboard, bFromMacro, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objThisEcr)
        If Retn.iRetCode = eNumRetCode.ResultOK Then
            If ReInitKeybaord Then ReInitKeybaord = False
            Dim sTitle = "Messages"
            Dim iStartRow As Integer = 1
            Dim iStartCol As Integer = 1
            Dim iPageNo As Integer = 1
            Dim bNeedArrowForward As Boolean = False
            Dim bNeedArrowBack As Boolean = False
            Dim objNewKey As cKeyboardDetRec
            Dim objPlu As New cPlu
            Dim lKeyboardNo As Long

            objPlu.OrderBy = "PluNo"
            Dim PLus As New ArrayList
            ' PLUs are read in PluNo order, so message keys appear in PLU number order; each row
            ' is then checked with IsMessagePLU before a key is made.
            If objPlu.Find("PluDisabled=0 AND Flag2 >=128", True) Then
                While objPlu.EOF = False
                    Dim objPluRec As New cPluRec
                    objPluRec.InitFromDatabase(objPlu)

                    If objPluRec.IsMessagePLU Then '255
                        objNewKey = New cKeyboardDetRec()
                        SetDefaultKeyProps(objNewKey)
                        objNewKey.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePlu
                        objNewKey.m_KeyOffset = objPluRec.m_lPluNo
                        objNewKey.KeyText = objPluRec.Description
                        Plus.Add(objNewKey)
                    End If
                    objPlu.MoveNext()
                End While
            End If
            ' The PLU recordset is closed before drawing, whether or not any rows were found.
            objPlu.Close()
            ' The Exit key is always added last and keeps the offset of the key that opened this
            ' keyboard, so there is always at least one key to place.
            objNewKey = New cKeyboardDetRec()
            SetDefaultKeyProps(objNewKey)
            objNewKey.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eExit
            objNewKey.m_KeyOffset = objFromKey.KeyOffset
            objNewKey.KeyText = "Exit"
            Plus.Add(objNewKey)


            ' Sticky key outlines and background images are cleared so the generated keys are
            ' drawn plainly.
            If m_objMainKeyboard IsNot Nothing Then
                m_objMainKeyboard.OutlineStickeyKeys = False
                m_objMainKeyboard.KeyGap = KeyGap
                m_objMainKeyboard.BackgroundImageFile = String.Empty
                m_objMainKeyboard.ImageScaleFormat = KeyboardControl.eImageScaleMode.eCentre
            End If
            If m_ObjQuickServiceKeyboard IsNot Nothing Then
                m_ObjQuickServiceKeyboard.ClearPaneText()
                m_ObjQuickServiceKeyboard.Title = cUsrTxt.ProgTxt(sTitle)
                m_ObjQuickServiceKeyboard.BackgroundImageFile = String.Empty
                m_ObjQuickServiceKeyboard.ImageScaleFormat = KeyboardControl.eImageScaleMode.eCentre
            End If
            ' All keys and pages are cleared first so no keys from the earlier keyboard are left
            ' among the generated ones.
            If m_objMainKeyboard IsNot Nothing Then
                m_objMainKeyboard.ClearPaneText()  'Clear down the keyboard to redraw all
                m_objMainKeyboard.ClearAllKeys()
                m_objMainKeyboard.ClearAllPages()  'Clear all keys and pages
                m_objMainKeyboard.KeyboardTheme = gblOptions.cThisECR.ThisEcrButtonTheme
                m_objMainKeyboard.Title = cUsrTxt.ProgTxt(sTitle)
                m_objMainKeyboard.KeyboardGroupsKeyboard = True
            End If

            ' iStartRow, iStartCol and iPageNo track the next free cell; each placed key moves one
            ' column right, wrapping to column 1 of the next row past KeysAccross and to row 1 of
            ' the next page past KeysDown.
            For I As Integer = 0 To Plus.Count - 1

                ' A back arrow flagged on the previous pass takes the current cell before the next
                ' key is placed, and the cell counter moves on just as for a normal key.
                If bNeedArrowBack Then
                    'Need an Arrow back button on the 1st position of every keyboard except the 1st one
                    objNewKey = New cKeyboardDetRec()
                    objNewKey.m_KeyRow = iStartRow
                    objNewKey.m_KeyCol = iStartCol
                    SetDefaultKeyProps(objNewKey)
                    objNewKey.m_PageNo = iPageNo
                    objNewKey.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eNext
                    objNewKey.KeyText = String.Empty
                    objNewKey.m_szImageFileName = "LeftArrow.bmp"
                    objNewKey.m_BtnImagePos = CustomControl.Theme.ImagePosition.BkGround
                    ' The left-arrow eNext key uses offset 2 and the right-arrow one uses offset
                    ' 1, which is the only thing that tells the two kinds apart.
                    objNewKey.m_KeyOffset = 2
                    objNewKey.m_KeyboardNo = lKeyboardNo
                    m_objMainKeyboard.Init(gblOptions.szAppPath, objNewKey.m_KeyboardNo, objNewKey.m_PageNo, objNewKey.m_KeyCol, objNewKey.m_KeyRow, objNewKey.m_TextColour, objNewKey.m_KeyColour, objNewKey.m_KeyType, objNewKey.KeyText, objNewKey.m_KeyOffset, objNewKey.m_KeysRight, objNewKey.m_KeysDown, objNewKey.m_SecurityEnabled, objNewKey.m_SecurityGroups, objNewKey.m_BtnImagePos, objNewKey.m_szImageFileName, objNewKey.m_FontFamily, objNewKey.m_FontSize, objNewKey.m_FontStyle, objNewKey.m_UseItemDescription, objNewKey.CountDownGroup, objNewKey.ItemData, KeyboardControl.cButton.eKeyBoardType.eKeyBoardButton, String.Empty, objNewKey.m_eTextAlignment, objNewKey.m_iModifier, objNewKey.m_iPromptGroup)
                    bNeedArrowBack = False
                    iStartCol += 1
                    If iStartCol > m_objMainKeyboard.KeysAccross Then
                        iStartRow += 1
                        iStartCol = 1
                    End If
                    If iStartRow > m_objMainKeyboard.KeysDown Then
                        iStartCol = 1
                        iStartRow = 1
                        iPageNo += 1
                    End If
                End If

                ' A forward arrow is placed after any back arrow, so the pair fills two cells in
                ' that order.
                If bNeedArrowForward Then
                    objNewKey = New cKeyboardDetRec()
                    objNewKey.m_KeyRow = iStartRow
                    objNewKey.m_KeyCol = iStartCol
                    SetDefaultKeyProps(objNewKey)
                    objNewKey.m_PageNo = iPageNo
                    objNewKey.m_KeyOffset = 1
                    objNewKey.m_KeyboardNo = lKeyboardNo
                    objNewKey.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eNext
                    objNewKey.KeyText = String.Empty
                    objNewKey.m_szImageFileName = "RightArrow.bmp"
                    objNewKey.m_BtnImagePos = CustomControl.Theme.ImagePosition.BkGround
                    m_objMainKeyboard.Init(gblOptions.szAppPath, objNewKey.m_KeyboardNo, objNewKey.m_PageNo, objNewKey.m_KeyCol, objNewKey.m_KeyRow, objNewKey.m_TextColour, objNewKey.m_KeyColour, objNewKey.m_KeyType, objNewKey.KeyText, objNewKey.m_KeyOffset, objNewKey.m_KeysRight, objNewKey.m_KeysDown, objNewKey.m_SecurityEnabled, objNewKey.m_SecurityGroups, objNewKey.m_BtnImagePos, objNewKey.m_szImageFileName, objNewKey.m_FontFamily, objNewKey.m_FontSize, objNewKey.m_FontStyle, objNewKey.m_UseItemDescription, objNewKey.CountDownGroup, objNewKey.ItemData, KeyboardControl.cButton.eKeyBoardType.eKeyBoardButton, String.Empty, objNewKey.m_eTextAlignment, objNewKey.m_iModifier, objNewKey.m_iPromptGroup)
                    bNeedArrowForward = False
                    iStartCol += 1
                    If iStartCol > m_objMainKeyboard.KeysAccross Then
                        iStartRow += 1
                        iStartCol = 1
                    End If
                    If iStartRow > m_objMainKeyboard.KeysDown Then
                        iStartCol = 1
                        iStartRow = 1
                        iPageNo += 1
                    End If

                End If
                ' The stored key is given the current cell, then drawn by Init; if Init returns
                ' Nothing the cell counter does not move.
                objNewKey = Plus(I)


                objNewKey.m_PageNo = iPageNo
                objNewKey.m_KeyCol = iStartCol
                objNewKey.m_KeyRow = iStartRow


                Dim objKey As KeyboardControl.cButton = m_objMainKeyboard.Init(gblOptions.szAppPath, objNewKey.m_KeyboardNo, objNewKey.m_PageNo, objNewKey.m_KeyCol, objNewKey.m_KeyRow, objNewKey.m_TextColour, objNewKey.m_KeyColour, objNewKey.m_KeyType, objNewKey.KeyText, objNewKey.m_KeyOffset, objNewKey.m_KeysRight, objNewKey.m_KeysDown, objNewKey.m_SecurityEnabled, objNewKey.m_SecurityGroups, objNewKey.m_BtnImagePos, objNewKey.m_szImageFileName, objNewKey.m_FontFamily, objNewKey.m_FontSize, objNewKey.m_FontStyle, objNewKey.m_UseItemDescription, objNewKey.CountDownGroup, objNewKey.ItemData, KeyboardControl.cButton.eKeyBoardType.eKeyBoardButton, String.Empty, objNewKey.m_eTextAlignment, objNewKey.m_iModifier, objNewKey.m_iPromptGroup)
                If objKey IsNot Nothing Then


                    ' Arrow flags are set only from keys on the last row. With KeysAccross 4 on
                    ' page 1, a key in column 3 flags a forward arrow for column 4. On later pages
                    ' a key in column 2 flags both arrows for columns 3 and 4, so later pages end
                    ' with back then forward arrows.
                    If iStartRow = m_objMainKeyboard.KeysDown Then
                        If iStartCol = m_objMainKeyboard.KeysAccross - 2 AndAlso iPageNo > 1 Then 'Right arrow and no post on 1st keyboard page
                            bNeedArrowForward = True
                            bNeedArrowBack = True
                        End If
                        If iStartCol = m_objMainKeyboard.KeysAccross - 1 Then
                            bNeedArrowForward = True
                        End If
                    End If

                    iStartCol += 1
                    ' After the last key the column is moved past it but not wrapped, so the
                    ' closing back arrow lands in the next cell when the row still has room.
                    If I <> Plus.Count - 1 Then  'Dont increment if last Key
                        If iStartCol > m_objMainKeyboard.KeysAccross Then
                            iStartRow += 1
                            iStartCol = 1
                        End If
                        If iStartRow > m_objMainKeyboard.KeysDown Then
                            iStartCol = 1
                            iStartRow = 1
                            iPageNo += 1
                        End If
                    End If
                End If
            Next


            ' When there is more than one page, the last page gets a closing back arrow at the
            ' next free cell, wrapping to the next row if the last row used is full and another
            ' row exists.
            If iPageNo > 1 Then
                If iStartCol > m_objMainKeyboard.KeysAccross AndAlso iStartRow < m_objMainKeyboard.KeysDown Then
                    iStartRow += 1
                    iStartCol = 1
                End If
                objNewKey = New cKeyboardDetRec()
                objNewKey.m_KeyRow = iStartRow
                objNewKey.m_KeyCol = iStartCol
                SetDefaultKeyProps(objNewKey)
                objNewKey.m_PageNo = iPageNo
                objNewKey.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eNext
                objNewKey.KeyText = String.Empty
                objNewKey.m_szImageFileName = "LeftArrow.bmp"
                objNewKey.m_BtnImagePos = CustomControl.Theme.ImagePosition.BkGround
                objNewKey.m_KeyOffset = 2
                objNewKey.m_KeyboardNo = lKeyboardNo
                m_objMainKeyboard.Init(gblOptions.szAppPath, objNewKey.m_KeyboardNo, objNewKey.m_PageNo, objNewKey.m_KeyCol, objNewKey.m_KeyRow, objNewKey.m_TextColour, objNewKey.m_KeyColour, objNewKey.m_KeyType, objNewKey.KeyText, objNewKey.m_KeyOffset, objNewKey.m_KeysRight, objNewKey.m_KeysDown, objNewKey.m_SecurityEnabled, objNewKey.m_SecurityGroups, objNewKey.m_BtnImagePos, objNewKey.m_szImageFileName, objNewKey.m_FontFamily, objNewKey.m_FontSize, objNewKey.m_FontStyle, objNewKey.m_UseItemDescription, objNewKey.CountDownGroup, objNewKey.ItemData, KeyboardControl.cButton.eKeyBoardType.eKeyBoardButton, String.Empty, objNewKey.m_eTextAlignment, objNewKey.m_iModifier, objNewKey.m_iPromptGroup)
                bNeedArrowBack = False
                iStartCol += 1
                If iStartCol > m_objMainKeyboard.KeysAccross Then
                    iStartRow += 1
                    iStartCol = 1
                End If
                If iStartRow > m_objMainKeyboard.KeysDown Then
                    iStartCol = 1
                    iStartRow = 1
                    iPageNo += 1
                End If
            End If
            ' The keyboard is drawn from page 1 whatever page the layout ended on.
            m_objMainKeyboard.DrawKeyboard(False, lKeyboardNo, 1)
        End If
        Return Retn
    End Function
    ''' <summary>
    ''' Opens the keyboard group named by the pressed key's offset, after the sign-on check passes;
    ''' an offset of zero or less, or a group missing from the cache, passes Nothing to
    ''' InitGroupsKeyboard.
    ''' </summary>
    Private Function KeyboardGroup_KeyAction(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByRef objKey As CustomControl.KeyboardControl.cButton, ByRef objFromKeyboard As CustomControl.KeyboardControl, ByVal bFromMacro As Boolean, ByRef objRearForm As frmRearScreen, ByVal bUnattended As Boolean, ByVal objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, ByRef objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT
        Dim Retn As New KEYRETURN_STRUCT
        Retn.iRetCode = eNumRetCode.ResultOK
        Retn.szText = String.Empty
        Retn = SignOnCheck(objJournal, objTrans, objFromKeyboard, bFromMacro, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objThisEcr)
        If Retn.iRetCode = eNumRetCode.ResultOK Then
            Dim lKeyboardGroupNo As Long = objKey.KeyOffset
            Dim objGroupRec As cKeyboardGroupsRec = Nothing
            If lKeyboardGroupNo > 0 Then
                objGroupRec = New cKeyboardGroups().FindCache(lKeyboardGroupNo)
            End If
            InitGroupsKeyboard(objGroupRec, False, objTrans)
        End If
        Return Retn
    End Function

#End Region


#End Region
#Region "ReadOnly Properties"
    ''' <summary>
    ''' Exposes m_lNextKeyboard, which this code only reads.
    ''' </summary>
    Public ReadOnly Property NextKeyboard() As Long
        Get
            Return m_lNextKeyboard
        End Get
    End Property
#End Region

End Class
