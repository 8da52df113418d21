' Handles the track-name and seating-area function keys of the POS engine, and each handler
' returns a KEYRETURN_STRUCT carrying a result code, a message and whether the function bar page
' should reset. EnterTrackName takes a name, asking for one on a popup keyboard if none is passed,
' and records it on the transaction. CheckSeatingAreaCompulsons reads the transaction's seating
' area and asks for whatever that area demands: loyalty card, name, phone and collection time. It
' writes the answers back only if no prompt was cancelled. EnterSeatingArea works out an area
' number from the keypad, an argument or a pick list, applies the area's price level through
' SetPriceLevelFromSeatingArea, re-triggers the adjustment lines that the price shift collected,
' may allocate an order number and open a table, and finally swaps keyboards through
' SetKeyboardsFromSeatingArea.
Imports System.Data
Imports System.Data.SqlClient
Imports EposDatabase.cPromotions
Imports EposDatabase.FunctionFlags
Imports EposDatabase.cItemAdjustment
Imports EposDatabase.cRedeemVoucher

Imports CustomControl
Imports EposDatabase.cPresetItemsHead
Imports EposDatabase.EposEventLog.dFLogStatus
Imports EposDatabase.cMMAStockLinkDefault
Imports EposDatabase.cTransItem.eVoucherTypes
Imports EposDatabase


Partial Public Class cEposEngine
    Inherits cEngineBase


#Region "Function Codes"
    ''' <summary>
    ''' Sets the transaction's track name. A non-empty szTrackName is used directly; an empty one
    ''' opens a popup keyboard. If there is no transaction, it returns ResultError with the
    ''' NoTransaction text and keeps the function bar page.
    ''' </summary>
    Private Function EnterTrackName(ByRef objJournal As CustomJournal, ByVal szTrackName As String, ByRef objTrans As cTransaction, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, objRearDisplay As cRearDisplay, objSalesBroadcast As cSalesBroadcast, objCCTVDevice As cCCTVDevice) As KEYRETURN_STRUCT
        Dim objReturn As KEYRETURN_STRUCT

        objReturn = New KEYRETURN_STRUCT
        objReturn.szText = String.Empty
        objReturn.iRetCode = eNumRetCode.ResultOK

        ' Turns Nothing into an empty string so the Length checks below cannot throw.
        If szTrackName Is Nothing Then szTrackName = String.Empty

        If objTrans IsNot Nothing Then

            ' The dialog appears only when no name was passed, so a caller that supplies a name
            ' skips the prompt and goes straight to AddTrackName.
            If szTrackName.Length = 0 Then
                Dim objForm As New frmPopupKeyboard(Nothing, cGlobalOptions.GetOption.m_BackGround1, cGlobalOptions.GetOption.m_BackGround2, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_TextColour, _
                                                    gblOptions.cThisECR.ButtonTheme, _
                                                    gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eDisableNumPad), 0, True, , cGlobalOptions.GetOption.m_ButtonTextColour, gblOptions.eLookAndFeel)
                ' Reason codes of type eEnterTrackName become quick-pick messages on the keyboard.
                ' Entries with an empty description are skipped, and if the cache returns nothing,
                ' no caption or messages are added.
                Dim arrReasonCodes As SortedList = New cReasonCodes().GetCacheArray(cReasonCodes.eReasonCodes.eEnterTrackName)

                If arrReasonCodes IsNot Nothing AndAlso arrReasonCodes.Count > 0 Then
                    objForm.MessagesText = "Track Name"

                    For Each obj As DictionaryEntry In arrReasonCodes
                        Dim objRec As cReasonCodesRec = obj.Value
                        If objRec.Description.Length > 0 Then
                            objForm.AddMessage(objRec.Description)
                        End If
                    Next
                End If


                ' The keyboard opens pre-filled with the current TrackName, so the operator edits
                ' the existing name instead of retyping it.
                objForm.Text = objTrans.TrackName
                objForm.Showdialog(m_ObjBaseForm)
                If objForm.DialogResult = DialogResult.OK Then
                    ' If objTrans is Nothing once the dialog closes, the result is an error and
                    ' the function bar page is kept.
                    If objTrans Is Nothing Then
                        objReturn.bResetFunctionBarPage = False
                        objReturn.iRetCode = eNumRetCode.ResultError
                    Else
                        objReturn.iRetCode = eNumRetCode.ResultOK
                        szTrackName = objForm.Text
                    End If
                Else
                    ' A cancelled dialog returns ResultError without a message and keeps the
                    ' function bar page; the transaction is left untouched.
                    objReturn.bResetFunctionBarPage = False
                    objReturn.iRetCode = eNumRetCode.ResultError
                End If
                objForm.Dispose() : objForm = Nothing
            End If

            ' A name is stored only when the result is OK and the text is not empty. Confirming
            ' the dialog with an empty box therefore returns ResultOK but changes nothing.
            If objReturn.iRetCode = eNumRetCode.ResultOK AndAlso szTrackName.Length > 0 Then
                objTrans.AddTrackName(objJournal, CurrencySymbolFormatted, szTrackName, objCurrentClerk, gblOptions.cThisECR, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice)
                ' After the name is added, UpdateKVStatus is called with eSetCustomerName for this
                ' transaction, so the status reflects the new name.
                cPrinting.UpdateKVStatus(gblOptions.szAppPath, objTrans, cKVDocument.enumQSRStatus.eSetCustomerName, gblOptions.cThisECR, objCurrentClerk, Nothing, False)
            End If
        Else
            ' No transaction is open: the result is an error and the function bar page is kept.
            objReturn.bResetFunctionBarPage = False
            objReturn.iRetCode = eNumRetCode.ResultError
            objReturn.szText = cUsrTxt.NoTransaction
        End If

        Return objReturn

    End Function
    ''' <summary>
    ''' Asks for the customer details that the transaction's seating area requires. It returns
    ''' ResultOK without prompting when there is no transaction, when SeatingArea is 0 or less, or
    ''' when the area is not in the cache. Answers go into locals, and the transaction is updated
    ''' only at the end if every prompt succeeded. A cancel at any step returns ResultError, keeps
    ''' the function bar page and leaves the transaction unchanged.
    ''' </summary>
    Private Function CheckSeatingAreaCompulsons(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                           ByRef objRearForm As frmRearScreen, bUnattended As Boolean, ObjBaseForm As frmBase, ByRef objRearDisplay As cRearDisplay, _
                                           ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast) As KEYRETURN_STRUCT
        Dim objReturn As KEYRETURN_STRUCT

        objReturn = New KEYRETURN_STRUCT
        objReturn.szText = String.Empty
        objReturn.iRetCode = eNumRetCode.ResultOK


        If objTrans IsNot Nothing Then

            If objTrans.SeatingArea > 0 Then
                Dim objSeatAreaRec As cSeatingAreasRec

                ' Looks the area up in the cached seating area table; a Nothing result skips every
                ' prompt and the result stays OK.
                objSeatAreaRec = New EposDatabase.cSeatingAreas().FindCache(objTrans.SeatingArea)

                If objSeatAreaRec IsNot Nothing Then

                    ' The locals start from the transaction's current values. The bChange flags
                    ' record which values a prompt actually produced, so only those are written
                    ' back.
                    Dim szName As String = objTrans.WebOrderName
                    Dim szPhone As String = objTrans.WebOrderPhone
                    Dim dtCollection As Date = objTrans.WebOrderCollectionTimeFrom
                    Dim bChangeName As Boolean = False
                    Dim bChangePhone As Boolean = False
                    Dim bChangeCollection As Boolean = False


                    If objSeatAreaRec.PromptForLoyaltyCard AndAlso objTrans IsNot Nothing Then
                        ' only prompt if in a transaction
                        Dim bPromptLoy As Boolean = False

                        ' The loyalty prompt runs only while the transaction has no uncorrected
                        ' eOrder line items, that is, before any order lines have been rung in.
                        If objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.eOrder).Count = 0 Then
                            bPromptLoy = True
                        End If

                        If bPromptLoy Then
                            Dim objLoyResult As cEnterLoyaltyDetailsResult

                            objLoyResult = EnterStockLinkLoyaltyDetails(objJournal, objTrans, String.Empty, -1, False, False, objCurrentClerk, False, objKeyEventArgs,
                                                                        objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, eLoyaltyConfimOption.eDefault)

                            ' A usable loyalty result must exist, carry no error and hold details.
                            ' Both the name and the phone are then taken from the card details,
                            ' even if either is empty. A failed lookup does not change iRetCode;
                            ' the later prompts still run.
                            If Not objLoyResult Is Nothing AndAlso Not objLoyResult.m_bError AndAlso Not objLoyResult.m_objLoyDetails Is Nothing Then
                                bChangeName = True
                                bChangePhone = True
                                szName = objLoyResult.m_objLoyDetails.FirstName
                                szPhone = objLoyResult.m_objLoyDetails.PhoneNo
                            End If

                        End If
                    End If
                    ' This checks the transaction's WebOrderName, not szName. A name just taken
                    ' from a loyalty card therefore still triggers the name prompt, pre-filled
                    ' with that name, when the transaction had none.
                    If objReturn.iRetCode = eNumRetCode.ResultOK AndAlso objSeatAreaRec.PromptForName AndAlso objTrans.WebOrderName.Length = 0 Then
                        Dim objForm As New frmPopupKeyboard(Nothing, cGlobalOptions.GetOption.m_BackGround1, cGlobalOptions.GetOption.m_BackGround2, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_TextColour, _
                                                    gblOptions.cThisECR.ButtonTheme, _
                                                    gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eDisableNumPad), 0, True, cUsrTxt.Txt("Enter Name"), cGlobalOptions.GetOption.m_ButtonTextColour, gblOptions.eLookAndFeel)

                        objForm.Text = szName
                        objForm.Showdialog(m_ObjBaseForm)
                        If objForm.DialogResult = DialogResult.OK Then
                            bChangeName = True
                            szName = objForm.Text
                        Else
                            ' A cancel sets the error here, and every later prompt tests for
                            ' ResultOK first, so all remaining prompts are skipped.
                            objReturn.iRetCode = eNumRetCode.ResultError
                            objReturn.bResetFunctionBarPage = False
                        End If
                        objForm.Dispose() : objForm = Nothing
                    End If
                    'Phone
                    If objReturn.iRetCode = eNumRetCode.ResultOK AndAlso objSeatAreaRec.PromptForPhone AndAlso objTrans.WebOrderPhone.Length = 0 Then
                        ' The phone prompt opens pre-filled with szPhone, which may already hold a
                        ' loyalty card number. The confirmed entry replaces it.
                        Dim objPhoneForm As New frmEntry(cUsrTxt.Txt("Enter Customer Phone No"), cMagCardConfig.eNumCardTypes.eUnknown, 13, False, False, String.Empty)
                        objPhoneForm.SetValue(szPhone)
                        objPhoneForm.InitWithBkSpace()
                        objPhoneForm.ShowDialog(ObjBaseForm)
                        If objPhoneForm.DialogResult = DialogResult.OK Then
                            bChangePhone = True
                            szPhone = objPhoneForm.ReturnString
                        Else
                            objReturn.iRetCode = eNumRetCode.ResultError
                            objReturn.bResetFunctionBarPage = False
                        End If
                        objPhoneForm.Dispose() : objPhoneForm = Nothing
                    End If
                    'Collection time
                    If objReturn.iRetCode = eNumRetCode.ResultOK AndAlso objSeatAreaRec.PromptForCollectionTime Then
                        Dim arrCollectionTimes As SortedList

                        ' The preset collection times are passed to the time entry form as
                        ' selectable choices.
                        arrCollectionTimes = New cPresetItemsDetail().GetCacheArray(eNumType.ePresetCollectionTimes)

                        ' A date whose year is 1900 or earlier counts as no collection time set;
                        ' the default Date value has year 1. The prompt runs only in that case, so
                        ' an existing collection time is never re-asked.
                        If dtCollection.Year <= 1900 Then
                            Dim bValidTime As Boolean = False

                            ' Loops until an acceptable time is entered or the dialog is
                            ' cancelled.
                            While Not bValidTime
                                Dim objTimeForm As New frmTimeEntry(cUsrTxt.Txt("Enter Collection Time"),
                                                                    cMagCardConfig.eNumCardTypes.eUnknown, 13, False, False, String.Empty,
                                                                    arrCollectionTimes)

                                objTimeForm.Mask = frmTimeEntry.eMaskOptions.eTime
                                ' On the first pass dtCollection is still unset, so nothing is
                                ' pre-filled. After a rejected time, dtCollection holds that time,
                                ' so the next pass pre-fills it as HHMM, for example 09:05 becomes
                                ' "0905".
                                If dtCollection.Year > 1900 Then
                                    objTimeForm.SetValue(dtCollection.Hour.ToString.PadLeft(2, "0"c) & dtCollection.Minute.ToString.PadLeft(2, "0"c))
                                End If
                                objTimeForm.ShowDialog(ObjBaseForm)
                                If objTimeForm.DialogResult = DialogResult.OK Then
                                    Dim dtNow As Date

                                    ' Now is rebuilt with seconds set to zero, so a time in the
                                    ' current minute is accepted. At 14:05:40, dtNow is 14:05:00,
                                    ' and an entry of 14:05 passes the check below.
                                    dtNow = cUtilities.MakeDate(Date.Now.Day, Date.Now.Month, Date.Now.Year, Date.Now.Hour, Date.Now.Minute, 0)
                                    dtCollection = objTimeForm.ReturnTime
                                    If dtCollection >= dtNow Then
                                        bChangeCollection = True
                                        bValidTime = True
                                    Else
                                        ' When attended, a past time shows an error and the loop
                                        ' asks again. When unattended, the loop ends but
                                        ' bChangeCollection stays False, so the result is OK and
                                        ' the transaction keeps its collection time.
                                        If Not bUnattended Then
                                            SafeShowMsgBox("Error", "Time Cannot Be Before " & cUtilities.MakeShortTime(dtNow), 30)
                                        Else
                                            bValidTime = True
                                        End If

                                    End If
                                Else
                                    ' Cancelling the time dialog ends the loop with an error, so
                                    ' nothing collected earlier is written.
                                    objReturn.iRetCode = eNumRetCode.ResultError
                                    objReturn.bResetFunctionBarPage = False
                                    bValidTime = True
                                End If
                                objTimeForm.Dispose() : objTimeForm = Nothing
                            End While
                        End If
                    End If

                    ' Write-back happens only if every prompt succeeded, and then only for the
                    ' values flagged as changed.
                    If objReturn.iRetCode = eNumRetCode.ResultOK Then
                        'finally update transaction
                        If bChangeName Then
                            objTrans.WebOrderName = szName
                            ' The name's print flags come from the area's double-height and red
                            ' settings. They are set only when the name changed.
                            objTrans.WebOrderNamePrintFlags = cRecordset.ConvertFlagToDecimal(, , objSeatAreaRec.PrintDBLHeight, objSeatAreaRec.PrintRed)
                        End If
                        If bChangePhone Then
                            objTrans.WebOrderPhone = szPhone
                        End If
                        If bChangeCollection Then
                            ' A single collection time is entered, so the From and To times are
                            ' set to the same value.
                            objTrans.WebOrderCollectionTimeFrom = dtCollection
                            objTrans.WebOrderCollectionTimeTo = dtCollection
                        End If
                    End If
                End If
            End If
        End If

        Return objReturn

    End Function

    ''' <summary>
    ''' Applies a seating area's price level to the transaction. Nothing happens when the area has
    ''' no level (0) or the transaction already uses it. With AdjustPreviousPrices, ShiftPriceLevel
    ''' reprices the existing items and fills arrRemoveAdjustmentLines, which the caller must
    ''' re-trigger afterwards. Otherwise SetPriceLevel is called with bOnceOnly. Both objTrans and
    ''' objSeatAreaRec are used without a Nothing check, so callers must pass real objects.
    ''' </summary>
    Private Function SetPriceLevelFromSeatingArea(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction,
                                           ByVal objSeatAreaRec As cSeatingAreasRec,
                                           bOnceOnly As Boolean,
                                           ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                           ByRef objRearForm As frmRearScreen,
                                           ByRef arrRemoveAdjustmentLines As ArrayList,
                                           ByRef objSalesBroadcast As cSalesBroadcast,
                                           ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice) As KEYRETURN_STRUCT
        Dim objReturn As KEYRETURN_STRUCT

        objReturn = New KEYRETURN_STRUCT
        objReturn.szText = String.Empty
        objReturn.iRetCode = eNumRetCode.ResultOK
        ' Unlike the other handlers' error paths, this result keeps bResetFunctionBarPage True
        ' even when the shift fails.
        objReturn.bResetFunctionBarPage = True
        ' Example: if the area level is 0, or the area level is 2 and the transaction is already
        ' on 2, nothing is done. If the area level is 2 and the transaction is on 1, the level
        ' changes.
        If objSeatAreaRec.PriceLevel > 0 AndAlso objTrans.PriceLevel <> objSeatAreaRec.PriceLevel Then
            'Set Price Level.
            If objSeatAreaRec.AdjustPreviousPrices Then
                Dim arrUnchangedItems() As cTransItem = Nothing

                If Not ShiftPriceLevel(objTrans, gblOptions.szAppPath, cLog.eLogType.eEventLog, m_objStatusBarBottom, objSeatAreaRec.PriceLevel, CurrencySymbolFormatted, objJournal,
                                       gblOptions.cThisECR, objSalesBroadcast, objRearForm,
                                       objRearDisplay, objCCTVDevice,
                                       objCurrentClerk, objKeyEventArgs.SecurityClerkOverride, arrUnchangedItems, , arrRemoveAdjustmentLines) Then
                    ' If ShiftPriceLevel fails without naming any items, a general failure message
                    ' is returned. If it names items, their descriptions follow the header one per
                    ' line, for example the header, CRLF, Cola, CRLF, Chips.
                    If arrUnchangedItems Is Nothing Then
                        objReturn.iRetCode = eNumRetCode.ResultError
                        objReturn.szText = cUsrTxt.Txt("Failed To Shift Price Level")
                    Else
                        Dim objItem As cTransItem

                        objReturn.iRetCode = eNumRetCode.ResultError
                        objReturn.szText = cUsrTxt.Txt("Cannot Change Price On The Following Items")
                        For Each objItem In arrUnchangedItems
                            If objReturn.szText.Length > 0 Then
                                objReturn.szText = objReturn.szText & vbCrLf
                            End If
                            objReturn.szText = objReturn.szText & objItem.Description
                        Next
                    End If
                End If
            Else
                ' This path uses SetPriceLevel instead of ShiftPriceLevel and passes bOnceOnly
                ' through. No adjustment lines are collected.
                objTrans.SetPriceLevel(m_objStatusBarBottom, bOnceOnly, objSeatAreaRec.PriceLevel, , gblOptions.cThisECR)
            End If
        End If

        Return objReturn

    End Function
    ''' <summary>
    ''' Moves the transaction to a seating area. The area number comes from the keypad, then lArea
    ''' if it is positive, then a pick list when attended and still no number. The flow checks the
    ''' location restriction, applies the price level and seating details, and re-triggers the
    ''' adjustment lines. If the area allocates order numbers, it may send the order to a tab by
    ''' opening a table, then sets the keyboards and refreshes the journal.
    ''' </summary>
    Private Function EnterSeatingArea(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal lArea As Long,
                                      bOnceOnly As Boolean,
                                      ByRef objCurrentClerk As cClerkRec, ByRef objSalesBroadcast As cSalesBroadcast,
                                      ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ObjBaseForm As frmBase, bUnattended As Boolean,
                                      ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice) As KEYRETURN_STRUCT

        Dim objReturn As KEYRETURN_STRUCT

        objReturn = New KEYRETURN_STRUCT
        objReturn.szText = String.Empty
        objReturn.iRetCode = eNumRetCode.ResultOK

        If objTrans IsNot Nothing Then
            Dim objSeatAreaTable As EposDatabase.cSeatingAreas
            Dim lSelectedArea As Long = 0
            Dim objSeatAreaRec As cSeatingAreasRec = Nothing

            objSeatAreaTable = New EposDatabase.cSeatingAreas()
            objReturn.iRetCode = eNumRetCode.ResultOK
            objReturn.bResetFunctionBarPage = True

            ' When attended, the typed keypad number is read and the keypad is cleared, so the
            ' number is consumed even if lArea then overrides it.
            If Not bUnattended AndAlso m_ObjKeyPad IsNot Nothing Then
                lSelectedArea = m_ObjKeyPad.LongValue
                ResetKeyPad(bUnattended)
            End If

            ' A positive lArea argument takes priority over anything typed on the keypad.
            If lArea > 0 Then
                'passed number.
                lSelectedArea = lArea
            End If

            ' If no number is known and the call is attended, a list is shown. If the call is
            ' unattended with no number, nothing happens and ResultOK is returned.
            If Not (bUnattended) AndAlso lSelectedArea < 1 Then
                Dim objListForm As frmListSelection
                Dim objListItem As RoundedListview.RoundedListViewItem

                objListForm = New frmListSelection()
                objListForm.Title = cUsrTxt.Txt("Select Seating Area")
                objSeatAreaTable.OrderBy = "AreaNo"
                If objSeatAreaTable.Find() Then
                    While Not objSeatAreaTable.EOF
                        ' FindCache returns Nothing when the area is not restricted for this ECR's
                        ' location, so only allowed areas are listed, in AreaNo order.
                        If m_rstLocationRestrict.FindCache(gblOptions.cThisECR.EcrLocation, cLocationsRestrict.eRestrictType.SeatingArea, objSeatAreaTable.Fields("AreaNo")) Is Nothing Then
                            objListItem = New RoundedListview.RoundedListViewItem
                            objListItem.ItemData = objSeatAreaTable.LongValue("AreaNo")
                            objListItem.SetItem(1, 1, objSeatAreaTable.LongValue("AreaNo"))
                            objListItem.SetItem(2, 1, objSeatAreaTable.StringValue("Description"))
                            objListForm.AddItem(objListItem)
                        End If
                        objSeatAreaTable.MoveNext()
                    End While
                End If
                ' The table is closed after listing; the lookup below uses FindCache on the same
                ' object.
                objSeatAreaTable.Close()

                objListForm.SetDisplayType(3, False, 2, 0)
                objListForm.ShowDialog(ObjBaseForm)
                If objListForm.DialogResult = DialogResult.OK Then
                    ' If the dialog is cancelled, lSelectedArea is 0, so the rest is skipped. The
                    ' result is OK, but the function bar page is not reset.
                    lSelectedArea = objListForm.SelectedItem
                Else
                    'ListForm canceled
                    objReturn.bResetFunctionBarPage = False
                    lSelectedArea = 0
                End If
                objListForm.Dispose()
                objListForm = Nothing
            End If

            If lSelectedArea > 0 Then
                Dim arrRemoveAdjustmentLines As ArrayList

                arrRemoveAdjustmentLines = New ArrayList
                ' The restriction is checked again because keypad and argument numbers never
                ' passed through the filtered list.
                If m_rstLocationRestrict.FindCache(gblOptions.cThisECR.EcrLocation, cLocationsRestrict.eRestrictType.SeatingArea, lSelectedArea) IsNot Nothing Then
                    ' not allowed seating area
                    objReturn.iRetCode = eNumRetCode.ResultError
                    objReturn.szText = cUsrTxt.Txt("Seating Area Invalid Due To Location Restriction")
                    objReturn.bResetFunctionBarPage = False
                Else
                    objSeatAreaRec = objSeatAreaTable.FindCache(lSelectedArea)
                    If objSeatAreaRec IsNot Nothing Then
                        Dim lOrderNumAllocated As Long

                        lOrderNumAllocated = 0
                        'Change Price Level
                        If objReturn.iRetCode = eNumRetCode.ResultOK Then
                            ' The helper's result replaces objReturn entirely, so its
                            ' bResetFunctionBarPage value of True and any error text are carried
                            ' forward.
                            objReturn = SetPriceLevelFromSeatingArea(objJournal, objTrans, objSeatAreaRec,
                                                                     bOnceOnly,
                                                                     objCurrentClerk, objKeyEventArgs, objRearForm, arrRemoveAdjustmentLines, objSalesBroadcast, objRearDisplay, objCCTVDevice)
                            ' The seating details are applied only after the price level succeeds.
                            ' Each adjustment line that ShiftPriceLevel collected is then passed
                            ' back to TriggerAdjustment with that line's stored offset, voucher,
                            ' card, scheme, reason and points values.
                            If objReturn.iRetCode = eNumRetCode.ResultOK Then
                                'change other Seating details
                                objTrans.ChangeSeatingArea(objJournal, objSeatAreaRec, CurrencySymbolFormatted, objCurrentClerk, gblOptions.cThisECR, objSalesBroadcast, objCCTVDevice, bOnceOnly, objRearForm, False)

                                If arrRemoveAdjustmentLines.Count > 0 Then
                                    For Each objItem As cTransItem In arrRemoveAdjustmentLines
                                        objTrans.TriggerAdjustment(gblOptions.szAppPath, cLog.eLogType.eEventLog,
                                                                   objJournal, objItem.CurrencySymbol,
                                                                   objCurrentClerk, gblOptions.cThisECR,
                                                                   objItem.Offset,
                                                                   objRearForm, objRearDisplay, objSalesBroadcast, objItem.SubTotalAppliedAdjustment, objItem.CoversAppliedAdjustment, objItem.AutoAddedLine, objCCTVDevice, objItem.VoucherCodeUsed, -1, objItem.VoucherSystem, objItem.CardNoUsed, objItem.SchemeNoUsed, objItem.ClerkManagerOverride, True,
                                                                   objItem.RedeemVoucherAtEnd, objItem.AdjustmentRewardType, objItem.EcrLocationSoldAt, objItem.ReasonCode, objItem.CardPointsUsed)
                                    Next
                                End If
                            End If
                        End If

                        If objReturn.iRetCode = eNumRetCode.ResultOK Then
                            ' A number is allocated only when the transaction has none (WebOrderNo
                            ' less than 1), so entering the area again keeps the existing number.
                            ' lOrderNumAllocated is non-zero only when a number was allocated in
                            ' this call. Areas without the flag clear WebOrderNo to 0.
                            If objSeatAreaRec.AllocateOrderNumber Then
                                If objTrans.WebOrderNo < 1 Then
                                    Dim objTracking As New cTracking

                                    ' The next number comes from the SeatingWebOrderNo control
                                    ' counter, and the tracking connection is closed straight
                                    ' afterwards.
                                    objTrans.WebOrderNo = objTracking.NextNumber(cControl.ControlTypes.SeatingWebOrderNo, objCurrentClerk, gblOptions.cThisECR, bUnattended, gblOptions.szAppPath)
                                    objTracking.Disconnect()
                                    lOrderNumAllocated = objTrans.WebOrderNo
                                End If
                            Else
                                objTrans.WebOrderNo = 0
                            End If
                            'clear order num etc if send tab
                            If objSeatAreaRec.SendToTab AndAlso lOrderNumAllocated > 0 Then
                                ' For a send-to-tab area with a newly allocated number, the
                                ' customer and order fields and the seating area are cleared. The
                                ' transaction is then opened as a table under the allocated
                                ' number.
                                objTrans.WebOrderPhone = String.Empty
                                objTrans.WebOrderName = String.Empty
                                objTrans.TrackName = String.Empty
                                objTrans.WebOrderDisplayNo = String.Empty
                                objTrans.WebOrderNo = 0
                                objTrans.WebOrderCollectionTimeFrom = Nothing
                                objTrans.WebOrderCollectionTimeTo = Nothing
                                objTrans.ChangeSeatingArea(objJournal, Nothing, CurrencySymbolFormatted, objCurrentClerk, gblOptions.cThisECR, objSalesBroadcast, objCCTVDevice, bOnceOnly, objRearForm, False)
                                'if any price level change or other change to tran/subtotal, we need to SAVE the transaction!
                                'This needs to be FAST.
                                If Not OpenTable(objJournal, objTrans, , , lOrderNumAllocated, , , , objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, True, String.Empty, , , objRearDisplay, objSalesBroadcast, objCCTVDevice) Then
                                    ' If OpenTable fails, the result is an error with an empty
                                    ' message, and the function bar page is kept.
                                    objReturn.bResetFunctionBarPage = False
                                    objReturn.szText = String.Empty
                                    objReturn.iRetCode = eNumRetCode.ResultError
                                Else
                                    ' objTrans is passed ByRef to OpenTable, so it is checked
                                    ' again and the work that follows acts on whatever transaction
                                    ' OpenTable left there.
                                    If objTrans IsNot Nothing Then
                                        objTrans.WebOrderNo = lOrderNumAllocated
                                        ' The list is emptied so that only the adjustment lines
                                        ' collected by this second shift are re-triggered.
                                        arrRemoveAdjustmentLines.Clear()
                                        ' The same price-level rule as
                                        ' SetPriceLevelFromSeatingArea is applied to the opened
                                        ' transaction, whose level may differ from the one
                                        ' adjusted earlier.
                                        If objSeatAreaRec.PriceLevel > 0 AndAlso objTrans.PriceLevel <> objSeatAreaRec.PriceLevel Then
                                            'Set Price Level.
                                            If objSeatAreaRec.AdjustPreviousPrices Then
                                                Dim arrUnchangedItems() As cTransItem = Nothing

                                                If Not ShiftPriceLevel(objTrans, gblOptions.szAppPath, cLog.eLogType.eEventLog, m_objStatusBarBottom, objSeatAreaRec.PriceLevel, CurrencySymbolFormatted, objJournal,
                                                                        gblOptions.cThisECR, objSalesBroadcast, objRearForm,
                                                                        objRearDisplay, objCCTVDevice,
                                               objCurrentClerk, objKeyEventArgs.SecurityClerkOverride, arrUnchangedItems, , arrRemoveAdjustmentLines) Then
                                                    If arrUnchangedItems Is Nothing Then
                                                        objReturn.iRetCode = eNumRetCode.ResultError
                                                        objReturn.szText = cUsrTxt.Txt("Failed To Shift Price Level")
                                                    Else
                                                        Dim objItem As cTransItem

                                                        objReturn.iRetCode = eNumRetCode.ResultError
                                                        objReturn.szText = cUsrTxt.Txt("Cannot Change Price On The Following Items")
                                                        For Each objItem In arrUnchangedItems
                                                            If objReturn.szText.Length > 0 Then
                                                                objReturn.szText = objReturn.szText & vbCrLf
                                                            End If
                                                            objReturn.szText = objReturn.szText & objItem.Description
                                                        Next
                                                    End If
                                                End If
                                            Else
                                                objTrans.SetPriceLevel(m_objStatusBarBottom, bOnceOnly, objSeatAreaRec.PriceLevel, , gblOptions.cThisECR)
                                            End If
                                        End If

                                        If objReturn.iRetCode = eNumRetCode.ResultOK Then
                                            'change other Seating details
                                            objTrans.ChangeSeatingArea(objJournal, objSeatAreaRec, CurrencySymbolFormatted, objCurrentClerk, gblOptions.cThisECR, objSalesBroadcast, objCCTVDevice, bOnceOnly, objRearForm, False)
                                            For Each objItem As cTransItem In arrRemoveAdjustmentLines
                                                objTrans.TriggerAdjustment(gblOptions.szAppPath, cLog.eLogType.eEventLog,
                                                                           objJournal, objItem.CurrencySymbol,
                                                                           objCurrentClerk, gblOptions.cThisECR,
                                                                           objItem.Offset,
                                                                           objRearForm, objRearDisplay, objSalesBroadcast, objItem.SubTotalAppliedAdjustment, objItem.CoversAppliedAdjustment, objItem.AutoAddedLine, objCCTVDevice, objItem.VoucherCodeUsed, -1, objItem.VoucherSystem, objItem.CardNoUsed, objItem.SchemeNoUsed, objItem.ClerkManagerOverride, True,
                                                                           objItem.RedeemVoucherAtEnd, objItem.AdjustmentRewardType, objItem.EcrLocationSoldAt, objItem.ReasonCode, objItem.CardPointsUsed)
                                            Next
                                        End If
                                    Else
                                        ' If OpenTable leaves no transaction, the result is an
                                        ' error and the function bar page is kept.
                                        objReturn.iRetCode = eNumRetCode.ResultError
                                        objReturn.bResetFunctionBarPage = False
                                    End If
                                End If
                            End If
                        End If

                        ' When attended, the keyboards change only on success, but the journal is
                        ' refreshed in either case so it shows the transaction's current state.
                        If Not bUnattended Then
                            If objReturn.iRetCode = eNumRetCode.ResultOK Then
                                SetKeyboardsFromSeatingArea(objSeatAreaRec, bUnattended, objTrans)
                            End If
                            objTrans.FillJournal(objJournal, , gblOptions.cThisECR, , , objRearForm)
                        End If

                    Else
                        ' The message places the area number between the two translated phrases,
                        ' for example "Seating Area" 7 "Not Found".
                        objReturn.szText = cUsrTxt.Txt("Seating Area") & " " & lSelectedArea & " " & cUsrTxt.Txt("Not Found")
                        objReturn.iRetCode = eNumRetCode.ResultError
                        objReturn.bResetFunctionBarPage = False
                    End If
                End If
            End If

        Else
            ' No transaction is open: the result is an error with the NoTransaction text, and the
            ' function bar page is kept.
            objReturn.iRetCode = eNumRetCode.ResultError
            objReturn.szText = cUsrTxt.NoTransaction
            objReturn.bResetFunctionBarPage = False
        End If

        Return objReturn

    End Function


    ''' <summary>
    ''' Picks the keyboard by POS mode. Fast-food mode uses the area's QuickServiceKeyboardNo, and
    ''' standard mode uses MainKeyboardNo. A keyboard number of 0 keeps the current keyboard, and
    ''' any other POS mode changes nothing.
    ''' </summary>
    Private Sub SetKeyboardsFromSeatingArea(objSeatAreaRec As cSeatingAreasRec, bUnattended As Boolean, objTrans As cTransaction)

        If Not bUnattended Then
            If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.eFastfood Then
                If objSeatAreaRec.QuickServiceKeyboardNo > 0 Then
                    SafeInitMainKeyboard(objSeatAreaRec.QuickServiceKeyboardNo, , , , objTrans)
                End If
            End If
            If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.eStandard Then
                If objSeatAreaRec.MainKeyboardNo > 0 Then
                    SafeInitMainKeyboard(objSeatAreaRec.MainKeyboardNo, , , , objTrans)
                End If
            End If
        End If

    End Sub

#End Region

End Class
