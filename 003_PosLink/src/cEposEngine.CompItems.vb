' Handles a group of till function keys: complimenting (comping) transaction items, quick ticket
' printing, sending orders to kitchen and kitchen-video printers, stepping through condiment
' lists, and searching for a loyalty customer. Each handler starts a KEYRETURN_STRUCT with empty
' texts. It reports failure by setting iRetCode to ResultError, usually with a user text in szText
' and bResetFunctionBarPage set to False. The comp handler is the longest path. It strips
' subtotals on the payment screen, resolves a reason, gathers the items, optionally splits an
' entered amount or percentage across them, and applies each comp through the transaction. It then
' recalculates, and on the payment screen rebuilds the subtotal and may offer to finalise a sale
' that now totals zero. The handlers share engine state such as CurrentMode, m_ObjBaseForm as the
' owner of every dialog, m_objMainKeyboard and gblOptions.
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports CustomControl
Imports EposDatabase

Imports EposDatabase.cPromotionRec


Imports SoapApis.PosLinkLoyaltyWebService

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Function Key Methods"
    ''' <summary>
    ''' Comps the selected item or all journal items. If the selected item already has a comp code,
    ''' CompTransItem is called for it with code 0, no reason text and value 0, and no new comp is
    ''' applied. Otherwise the reason comes from the key's configuration or from a picker dialog.
    ''' Values can be the full line totals or an operator-entered amount or percentage shared across
    ''' the lines. Every failure path leaves iRetCode as ResultError, and later stages run only
    ''' while iRetCode is still ResultOK.
    ''' </summary>
    Private Function Comp_Function_NEW(ByRef objJournal As CustomJournal, ByRef objFromKeyboard As KeyboardControl, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal bUnattended As Boolean, ByVal objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT
        Dim objReturn As New KEYRETURN_STRUCT
        objReturn.szJournalText = String.Empty
        objReturn.szText = String.Empty
        objReturn.iRetCode = eNumRetCode.ResultOK

        ' With no transaction the handler returns the standard no-transaction error and does
        ' nothing else.
        If (Not objTrans Is Nothing) Then
            ' A transaction with no tracked lines cannot be comped and gets "No Items Sold".
            If (objTrans.TrackLines > 0) Then
                ' On the payment screen the subtotal lines are removed first so item lines can be
                ' edited. The matching PrepareSubTotal call near the end of the method rebuilds
                ' them, and it runs whether or not the comp succeeded.
                If (CurrentMode = eMode.ePaymentScreen) Then
                    ' Remove Any Subtotals and turn On Editing
                    objTrans.RemoveSubTotalLines(gblOptions.szAppPath, , objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, objThisEcr, objSalesBroadcast, False, objRearForm, objRearDisplay, objCCTVDevice)
                End If

                ' bAllowComp stays True unless the selected item already carries a comp code, in
                ' which case the whole new-comp block is skipped.
                Dim objTransItem As cTransItem = Nothing
                Dim bAllowComp As Boolean = True

                ' The transaction item is looked up by the journal line's VisibleKey. With no
                ' selection objTransItem stays Nothing, and the existing-comp check below is
                ' skipped.
                If (Not objJournal.SelectedItem Is Nothing) Then
                    objTransItem = objTrans.Item(objJournal.SelectedItem.VisibleKey)
                End If

                If (Not objTransItem Is Nothing) Then
                    ' A positive CompCode means the line is already comped. The call below passes
                    ' code 0, an empty reason and a value of 0 for it, and the subtotal is
                    ' recalculated straight after.
                    If (objTransItem.CompCode > 0) Then
                        objTrans.CompTransItem(gblOptions.szAppPath, , objJournal, CurrencySymbolFormatted, objTransItem, 0, objJournal.SelectedItem, String.Empty, 0, objCurrentClerk, objThisEcr, objRearForm, objSalesBroadcast, objCCTVDevice, objRearDisplay, objKeyEventArgs.SecurityClerkOverride)

                        ' Need To Recalc Things
                        objTrans.RECalcSubtotal(objJournal, objRearForm)

                        bAllowComp = False
                    End If
                End If

                If (bAllowComp) Then
                    ' Reads the key's complimentary options from the function record: the fixed
                    ' reason number m_iCompReason, the value type, and the eAllItems,
                    ' eChangeValue, ePromptForReason and ePrintEodReceipt flags used below.
                    Dim objCompRec As New FunctionFlags.cComplimentary(objRec)

                    Dim objReason As cReasonCodesRec = Nothing

                    Dim objReasonCodes As New cReasonCodes
                    Dim iReasonCount As Integer

                    ' A reason number below 1 means the key has no fixed reason, so the operator
                    ' picks one from the cached compliment reasons. If the cache holds no reasons
                    ' at all, no dialog is shown, objReason stays Nothing and the defaults further
                    ' down apply.
                    If (objCompRec.m_iCompReason < 1) Then
                        Dim hsReasons As SortedList

                        hsReasons = New cReasonCodes().GetCacheArray(cReasonCodes.eReasonCodes.enumCompliments)

                        Dim iTotCount As Integer = 0
                        If (Not hsReasons Is Nothing) Then
                            iTotCount = hsReasons.Count
                        End If

                        If (iTotCount > 0) Then
                            Dim objFrm As New frmSelectReasonCode

                            ' For an all-items comp the list is built with no item. Otherwise the
                            ' selected transaction item is passed to InitList, and an empty result
                            ' gives the item-specific "no reasons" message.
                            If (objCompRec.GetFlag(FunctionFlags.cComplimentary.Flags.eAllItems)) Then
                                iReasonCount = objFrm.InitList(cReasonCodes.eReasonCodes.enumCompliments, Nothing)
                                If (iReasonCount < 1) Then
                                    objReturn.bResetFunctionBarPage = False
                                    objReturn.iRetCode = eNumRetCode.ResultError
                                    objReturn.szText = cUsrTxt.Txt("No Complimentary Reasons Setup")
                                End If
                            Else
                                iReasonCount = objFrm.InitList(cReasonCodes.eReasonCodes.enumCompliments, objTransItem)
                                If (iReasonCount < 1) Then
                                    objReturn.bResetFunctionBarPage = False
                                    objReturn.iRetCode = eNumRetCode.ResultError
                                    objReturn.szText = cUsrTxt.Txt("No Complimentary Reasons Setup For Selected Item")
                                End If
                            End If

                            ' The picker is shown only when the list has entries and no error was
                            ' set; unattended terminals get "Not Allowed Unattended" instead.
                            If (objReturn.iRetCode = eNumRetCode.ResultOK AndAlso iReasonCount > 0) Then
                                If (Not bUnattended) Then
                                    objFrm.ShowDialog(m_ObjBaseForm)
                                    If (objFrm.DialogResult() = DialogResult.OK) Then
                                        Dim objI As RoundedListview.RoundedListViewItem = objFrm.SelectedItem
                                        If (Not objI Is Nothing) Then
                                            ' The chosen row's LongItemData is the reason key, and
                                            ' it is looked up again in the cache. A key missing
                                            ' from the cache gives an error that quotes the key.
                                            objReason = objReasonCodes.FindCache(cReasonCodes.eReasonCodes.enumCompliments, CLng(objI.LongItemData))
                                            If (objReason Is Nothing) Then
                                                objReturn.bResetFunctionBarPage = False
                                                objReturn.iRetCode = eNumRetCode.ResultError
                                                objReturn.szText = cUsrTxt.Txt("Complimentary Reason #1 Not Found", CStr(CLng(objI.LongItemData)))
                                            End If
                                        Else
                                            ' Closing the picker with no row selected, or
                                            ' cancelling it, stops the comp with ResultError and
                                            ' an empty text.
                                            objReturn.iRetCode = eNumRetCode.ResultError
                                            objReturn.szText = String.Empty
                                        End If
                                    Else
                                        objReturn.iRetCode = eNumRetCode.ResultError
                                        objReturn.szText = String.Empty
                                    End If
                                Else
                                    objReturn.iRetCode = eNumRetCode.ResultError
                                    objReturn.szText = cUsrTxt.Txt("Not Allowed Unattended")
                                End If
                            End If

                            ' The picker form is disposed here on every path that created it,
                            ' including the error paths.
                            objFrm.Dispose()
                            objFrm = Nothing
                        End If
                    Else
                        ' A fixed reason on the key is looked up directly in the cache, with no
                        ' dialog, so it also works unattended; an unknown number is reported with
                        ' that number.
                        objReason = objReasonCodes.FindCache(cReasonCodes.eReasonCodes.enumCompliments, CLng(objCompRec.m_iCompReason))
                        If (objReason Is Nothing) Then
                            objReturn.bResetFunctionBarPage = False
                            objReturn.iRetCode = eNumRetCode.ResultError
                            objReturn.szText = cUsrTxt.Txt("Complimentary Reason #1 Not Found", CStr(objCompRec.m_iCompReason))
                        End If
                    End If

                    If (objReturn.iRetCode = eNumRetCode.ResultOK) Then
                        Dim lReason As Long = 0

                        Dim lCompCodeNo As Long = 0

                        Dim szDescription As String
                        ' From the reason record, LongItemData is passed to GetCompItem,
                        ' Description becomes the default reason text and m_lCodeNo becomes the
                        ' comp code recorded on each line.
                        If (Not objReason Is Nothing) Then
                            lReason = objReason.LongItemData
                            szDescription = objReason.Description
                            lCompCodeNo = objReason.m_lCodeNo
                        Else
                            ' With no reason record (no compliment reasons in the cache), code 1,
                            ' reason 0 and the text "Complimentary" are used.
                            lCompCodeNo = 1
                            lReason = 0
                            szDescription = "Complimentary"
                        End If

                        ' All item gathering and applying happens only when a journal exists;
                        ' otherwise the result is "No Journal".
                        If (Not objJournal Is Nothing) Then
                            Dim objCompList As New ArrayList

                            Dim dItemValue As Decimal = 0
                            ' For an all-items comp, every journal line goes through GetCompItem
                            ' with the reason, and only lines that return an item are collected.
                            ' Each cCompLine starts with the item's full TotalValue, and
                            ' dItemValue accumulates the sum of those totals.
                            If (objCompRec.GetFlag(FunctionFlags.cComplimentary.Flags.eAllItems)) Then
                                Dim objItem As cTransItem

                                Dim objCompLine As cCompLine

                                For Each objJournalItem As CustomJournal.CJournalItem In objJournal.Items
                                    ' GetCompItem returns either a transaction item for this
                                    ' journal line or Nothing; a Nothing result leaves the line
                                    ' out of the comp.
                                    objItem = GetCompItem(objJournalItem, objTrans, lReason)
                                    If (Not objItem Is Nothing) Then
                                        objCompLine = New cCompLine()
                                        objCompLine.m_objItem = objItem
                                        objCompLine.m_objJournalItem = objJournalItem

                                        objCompLine.m_dCompVal = CDec(objItem.TotalValue)

                                        objCompList.Add(objCompLine)

                                        dItemValue += objItem.TotalValue
                                    End If
                                Next
                            Else
                                ' A single-item comp needs a journal selection. If GetCompItem
                                ' rejects the selected line, the list stays empty and "No Items To
                                ' Complimentary" follows.
                                If (objJournal.SelectedItem Is Nothing) Then
                                    objReturn.szText = cUsrTxt.Txt("No Item Selected")
                                    objReturn.iRetCode = eNumRetCode.ResultError
                                Else
                                    Dim objItem As cTransItem = GetCompItem(objJournal.SelectedItem, objTrans, lReason)

                                    If (Not objItem Is Nothing) Then
                                        Dim objCompLine As New cCompLine
                                        objCompLine.m_objItem = objItem
                                        objCompLine.m_objJournalItem = objJournal.SelectedItem

                                        objCompLine.m_dCompVal = CDec(objItem.TotalValue)

                                        objCompList.Add(objCompLine)

                                        dItemValue += objItem.TotalValue
                                    End If
                                End If
                            End If

                            If (objReturn.iRetCode = eNumRetCode.ResultOK) Then
                                ' An empty list gives "No Items To Complimentary", and a total
                                ' that is not above zero gives "No Value To Complimentary";
                                ' neither case changes the journal's selection mode.
                                If (objCompList.Count > 0) Then
                                    If (dItemValue > 0) Then
                                        ' Multi-select is switched on and every line about to be
                                        ' comped is highlighted before any value or reason dialog
                                        ' opens. MultiSelectMode is set back to False after
                                        ' processing, on both success and error paths inside this
                                        ' block.
                                        objJournal.MultiSelectMode = True
                                        For Each objCompItem As cCompLine In objCompList
                                            objJournal.SelectItem(objCompItem.m_objJournalItem.VisibleKey)
                                        Next
                                        objJournal.SafeInvalidate(True)

                                        ' Without eChangeValue each line is comped for its full
                                        ' TotalValue. With it, the operator enters either a
                                        ' percentage or an amount, which is then split across the
                                        ' lines.
                                        If (objCompRec.GetFlag(FunctionFlags.cComplimentary.Flags.eChangeValue)) Then
                                            Dim dValue As Double = 0
                                            Dim dPercentage As Double = 0

                                            ' A percentage is entered as a whole number of up to
                                            ' three digits, capped at 100. It is converted to
                                            ' money as RoundDown(total / 100 * percentage, 2). For
                                            ' example, a total of 12.35 at 15 percent gives 1.8525
                                            ' before RoundDown reduces it to two places.
                                            If (objCompRec.m_eValueType = FunctionFlags.cComplimentary.eCompValueType.ePercentage) Then
                                                If (Not bUnattended) Then
                                                    Dim objEntry As New frmEntry(cUsrTxt.Txt("Enter Percentage"), cMagCardConfig.eNumCardTypes.enumNone, 10, False, False, String.Empty)
                                                    objEntry.DecimalPlaces = 0
                                                    objEntry.MaxEntryLength = 3
                                                    objEntry.MaxValue = 100

                                                    objEntry.ShowDialog(m_ObjBaseForm)
                                                    If (objEntry.DialogResult() = DialogResult.OK) Then
                                                        dPercentage = objEntry.ReturnValue
                                                        If (dPercentage > 100) Then
                                                            dPercentage = 100
                                                        End If

                                                        ' Zero or a negative percentage is rejected. The
                                                        ' dValue calculation below is then skipped because
                                                        ' dPercentage is not above zero, and the error stops
                                                        ' the comp.
                                                        If (dPercentage <= 0) Then
                                                            objReturn.bResetFunctionBarPage = False
                                                            objReturn.iRetCode = eNumRetCode.ResultError
                                                        End If

                                                        If (dPercentage <> 0) Then
                                                            dValue = cUtilities.RoundDown(((dItemValue / 100) * dPercentage), 2)
                                                        End If
                                                    Else
                                                        objReturn.bResetFunctionBarPage = False
                                                        objReturn.iRetCode = eNumRetCode.ResultError
                                                    End If
                                                    objEntry.Dispose()
                                                    objEntry = Nothing
                                                Else
                                                    objReturn.bResetFunctionBarPage = False
                                                    objReturn.iRetCode = eNumRetCode.ResultError
                                                    objReturn.szText = cUsrTxt.Txt("Not Allowed Unattended")
                                                End If
                                            Else
                                                ' An amount is entered with two decimal places and
                                                ' up to six characters; zero, negative or cancelled
                                                ' entry stops the comp.
                                                If (Not bUnattended) Then
                                                    Dim objEntry As New frmEntry(cUsrTxt.Txt("Enter Value"), cMagCardConfig.eNumCardTypes.enumNone, 10, False, False, String.Empty)
                                                    objEntry.DecimalPlaces = 2
                                                    objEntry.MaxEntryLength = 6

                                                    objEntry.ShowDialog(m_ObjBaseForm)
                                                    If (objEntry.DialogResult() = DialogResult.OK) Then
                                                        dValue = objEntry.ReturnValue
                                                        If (dValue <= 0) Then
                                                            objReturn.bResetFunctionBarPage = False
                                                            objReturn.iRetCode = eNumRetCode.ResultError
                                                        End If
                                                    Else
                                                        objReturn.bResetFunctionBarPage = False
                                                        objReturn.iRetCode = eNumRetCode.ResultError
                                                    End If
                                                    objEntry.Dispose()
                                                    objEntry = Nothing
                                                Else
                                                    objReturn.bResetFunctionBarPage = False
                                                    objReturn.iRetCode = eNumRetCode.ResultError
                                                    objReturn.szText = cUsrTxt.Txt("Not Allowed Unattended")
                                                End If
                                            End If

                                            If (objReturn.iRetCode = eNumRetCode.ResultOK) Then
                                                ' The amount cannot exceed the summed value of the
                                                ' selected lines, and the error message quotes that
                                                ' maximum.
                                                If (dValue > CDbl(dItemValue)) Then
                                                    objReturn.iRetCode = eNumRetCode.ResultError
                                                    objReturn.szText = cUsrTxt.Txt("You Can Only Complementary Up to #1", FormatVal(CDbl(dItemValue)))
                                                Else
                                                    ' The amount is shared in proportion to each line's
                                                    ' value. Every line except the last gets
                                                    ' RoundDown(lineValue * ratio, 2), and the last line
                                                    ' takes whatever remains, so the parts always add up
                                                    ' to exactly dValue. For example, lines of 3.33,
                                                    ' 3.33 and 3.34 comped for 5.00 give a ratio of 0.5.
                                                    ' The first two lines get 1.66 each and the last
                                                    ' gets 5.00 - 3.32 = 1.68.
                                                    Dim dPercentBreak As Double = (dValue / CDbl(dItemValue))

                                                    Dim dNewValue As Decimal = CDec(dValue)

                                                    For i As Integer = 0 To objCompList.Count - 1
                                                        Dim objCompItem As cCompLine = CType(objCompList(i), cCompLine)

                                                        If (i = (objCompList.Count - 1)) Then
                                                            objCompItem.m_dCompVal = dNewValue
                                                        Else
                                                            objCompItem.m_dCompVal = CDec(cUtilities.RoundDown((CDbl(objCompItem.m_dCompVal) * dPercentBreak), 2))
                                                        End If

                                                        dNewValue -= objCompItem.m_dCompVal
                                                    Next
                                                End If
                                            End If
                                        End If

                                        If (objReturn.iRetCode = eNumRetCode.ResultOK) Then
                                            Dim szReason As String = String.Empty
                                            ' A free-text reason is asked for only when the key
                                            ' has ePromptForReason and the terminal is attended.
                                            ' Unattended, the prompt is silently skipped and the
                                            ' reason description is used. Cancelling the prompt
                                            ' stops the comp.
                                            If (Not bUnattended AndAlso objCompRec.GetFlag(FunctionFlags.cComplimentary.Flags.ePromptForReason)) Then
                                                Dim objFrm As New frmPopupKeyboard(CType(Nothing, TextBox), cGlobalOptions.GetOption.m_BackGround1, cGlobalOptions.GetOption.m_BackGround2, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_TextColour, objThisEcr.ButtonTheme, objThisEcr.GetFlag1(cECRRec.eFlags1.enableKeyboardSounds), 0, False, "Enter Details", cGlobalOptions.GetOption.m_ButtonTextColour, gblOptions.eLookAndFeel)

                                                objFrm.Showdialog(m_ObjBaseForm)

                                                If (objFrm.DialogResult() = DialogResult.OK) Then
                                                    szReason = objFrm.Text

                                                Else
                                                    objReturn.bResetFunctionBarPage = False
                                                    objReturn.iRetCode = eNumRetCode.ResultError
                                                End If
                                                objFrm.Dispose()
                                                objFrm = Nothing
                                            End If

                                            If (objReturn.iRetCode = eNumRetCode.ResultOK) Then
                                                ' A blank typed reason falls back to szDescription,
                                                ' which is either the reason record's description or
                                                ' "Complimentary".
                                                If (szReason.Length = 0) Then
                                                    szReason = szDescription
                                                End If

                                                ' Each collected line is comped with the same code
                                                ' and reason text but its own share of the value.
                                                ' When ePrintEodReceipt is set, the transaction is
                                                ' also flagged to print an extra receipt.
                                                For Each objCompItem As cCompLine In objCompList
                                                    objTrans.CompTransItem(gblOptions.szAppPath, , objJournal, CurrencySymbolFormatted, objCompItem.m_objItem, lCompCodeNo, objCompItem.m_objJournalItem, szReason, objCompItem.m_dCompVal, objCurrentClerk, objThisEcr, objRearForm, objSalesBroadcast, objCCTVDevice, objRearDisplay, objKeyEventArgs.SecurityClerkOverride)
                                                    If (objCompRec.GetFlag(FunctionFlags.cComplimentary.Flags.ePrintEodReceipt)) Then
                                                        objTrans.PrintExtraReceipt = True
                                                    End If
                                                Next

                                                If (Not objJournal Is Nothing) Then
                                                    ' The subtotal is recalculated once, after all lines
                                                    ' have been comped.
                                                    objTrans.RECalcSubtotal(objJournal, objRearForm)
                                                End If
                                            End If
                                        End If

                                        objJournal.MultiSelectMode = False
                                    Else
                                        objReturn.bResetFunctionBarPage = False
                                        objReturn.iRetCode = eNumRetCode.ResultError
                                        objReturn.szText = cUsrTxt.Txt("No Value To Complimentary")
                                    End If
                                Else
                                    objReturn.bResetFunctionBarPage = False
                                    objReturn.iRetCode = eNumRetCode.ResultError
                                    objReturn.szText = cUsrTxt.Txt("No Items To Complimentary")
                                End If
                            End If
                        Else
                            objReturn.bResetFunctionBarPage = False
                            objReturn.iRetCode = eNumRetCode.ResultError
                            objReturn.szText = cUsrTxt.Txt("No Journal")
                        End If
                    End If
                End If

                ' Rebuilds the subtotal that was removed at the start. The payment keyboard is
                ' re-initialised only when attended and if the mode is still the payment screen
                ' after PrepareSubTotal.
                If (CurrentMode = eMode.ePaymentScreen) Then
                    PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, objThisEcr, objKeyEventArgs, bUnattended, False, , , )
                    If (Not bUnattended AndAlso CurrentMode = eMode.ePaymentScreen) Then
                        SafeInitPaymentKeyboard(objJournal, True, False, objTrans)
                    End If

                    If (objReturn.iRetCode = eNumRetCode.ResultOK) Then
                        ' If the comp leaves nothing to pay, the media record of type enumNone is
                        ' looked up. An attended operator is asked whether to finalise the sale,
                        ' with the second button ("No") as the default. Answering "Yes" tenders
                        ' the sale through MEDIA_KeyAction with that media number. Unattended,
                        ' nothing further happens.
                        If (objTrans.TotalToPay = 0) Then
                            Dim objMediaType As cMediaRec = Nothing
                            objMediaType = (New cMedia).FindMediaType(cMediaRec.eNumMediaTypes.enumNone)
                            If (Not objMediaType Is Nothing) Then
                                If (Not bUnattended) Then
                                    Dim nReturn As frmPopupBase.eButtonSelected = SafeShowMsgBox(cUsrTxt.Txt("End Sale"), cUsrTxt.Txt("Finalise This Sale"), 30, "Yes", "No", , , frmPopupBase.eButtonSelected.eButton2)
                                    If (nReturn = frmPopupBase.eButtonSelected.eButton1) Then
                                        MEDIA_KeyAction(objJournal, objTrans, objMediaType.m_lMediaNo, True, objFromKeyboard, , , , objMediaType, , , Nothing, , objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, , , objThisEcr)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                objReturn.bResetFunctionBarPage = False
                objReturn.iRetCode = eNumRetCode.ResultError
                objReturn.szText = cUsrTxt.Txt("No Items Sold")
            End If
        Else
            objReturn.bResetFunctionBarPage = False
            objReturn.iRetCode = eNumRetCode.ResultError
            objReturn.szText = cUsrTxt.NoTransaction
        End If
        Return objReturn
    End Function

    ''' <summary>
    ''' Prints the transaction's tickets on this terminal's receipt printer through
    ''' cPrinting.PrintTickets, passing whether the key came from a macro and whether the terminal
    ''' is unattended. iRetCode is not set on success, so a successful print returns the value a new
    ''' KEYRETURN_STRUCT starts with, and a printing error returns its m_szError as the message.
    ''' </summary>
    Private Function QuickTicketPrint_Function(ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As cClerkRec, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
        Dim objReturn As New KEYRETURN_STRUCT
        objReturn.szJournalText = String.Empty
        objReturn.szText = String.Empty
        If (Not objTrans Is Nothing) Then
            Dim objResult As cPrinting.cPrintTicketsResult = cPrinting.PrintTickets(objTrans, gblOptions.cThisECR.ReceiptPrinter, gblOptions.szAppPath, gblOptions.cThisECR, objCurrentClerk, False, objKeyEventArgs.FromMacro, bUnattended)
            If (objResult.m_bError) Then
                objReturn.bResetFunctionBarPage = False
                objReturn.iRetCode = eNumRetCode.ResultError
                objReturn.szText = objResult.m_szError
            End If
        Else
            objReturn.bResetFunctionBarPage = False
            objReturn.iRetCode = eNumRetCode.ResultError
            objReturn.szText = cUsrTxt.NoTransaction
        End If
        Return objReturn
    End Function

    ''' <summary>
    ''' Sends the transaction to kitchen printers (KPs) and kitchen video (KV) and reports "No Items
    ''' To Send" if nothing was produced. A key-level track-type restriction and an optional preview
    ''' step can stop the send first. The continue checks compare iRetCode to ResultOK without
    ''' setting it first, so they rely on the starting value of a new KEYRETURN_STRUCT.
    ''' </summary>
    Private Function QuickKPSend_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As cClerkRec) As KEYRETURN_STRUCT
        Dim objReturn As New KEYRETURN_STRUCT
        objReturn.szJournalText = String.Empty
        objReturn.szText = String.Empty

        Dim objSendKP As New FunctionFlags.cSendToKPS(objRec)

        If (Not objTrans Is Nothing) Then
            Dim iTransPos As Integer = objTrans.TransactionPos
            Dim bPrinted As Boolean = False
            Dim objSentLines As New ArrayList           'Going To Store cTransItems

            Dim objTransItem As cTransactionItems

            ' A key set to eAll accepts any track type; otherwise the transaction's track type
            ' must match the key's, and the message names the allowed type.
            If (objSendKP.m_eTrackType <> cTransaction.eTrackType.eAll) Then
                If (objTrans.TrackType <> objSendKP.m_eTrackType) Then
                    objReturn.bResetFunctionBarPage = False
                    objReturn.szText = cUsrTxt.Txt("Only Allowed For") & " " & objTrans.TrackTypeDescription(objSendKP.m_eTrackType)
                    objReturn.iRetCode = eNumRetCode.ResultError
                End If
            End If

            If (objReturn.iRetCode = eNumRetCode.ResultOK) Then
                ' A preview happens if either the key flag or the global option asks for it.
                ' ShowKPPreview replaces the whole return structure, so its result code and text
                ' decide whether anything is sent.
                Dim bPreview As Boolean = objSendKP.GetFlag(FunctionFlags.cSendToKPS.Flags.ePreview)
                If (Not bPreview) Then
                    bPreview = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.enableSendToKPsPreview)
                End If
                If (bPreview) Then
                    objReturn = ShowKPPreview(objTrans, objCurrentClerk)
                End If

                If (objReturn.iRetCode = eNumRetCode.ResultOK) Then
                    ' SendToKPs is given the whole transaction, so TransactionPos is moved to each
                    ' entry that is not cashed off before each call. A single printed KP or KV
                    ' document is enough to count the send as successful.
                    For Each objTransItem In objTrans.Transactions.Items
                        If (Not objTransItem.CashedOff) Then
                            objTrans.TransactionPos = objTransItem.TransPos

                            Dim objSendKPsResult As cPrinting.cSendToKPsResult = cPrinting.SendToKPs(objJournal, objTrans, True, cPrinting.eKPLocalSendOptions.eNone, gblOptions.cThisECR.ReceiptPrinter, False, True, gblOptions.szAppPath, gblOptions.cThisECR, objCurrentClerk, String.Empty, False)

                            If (Not bPrinted) Then

                                If (objSendKPsResult.m_iKPDocPrinted > 0) Then
                                    bPrinted = True
                                End If
                                If (objSendKPsResult.m_iKVDocPrinted > 0) Then
                                    bPrinted = True
                                End If
                            End If
                        End If
                    Next

                    ' Unless disabled globally, KV pass control is built for the transaction. Any
                    ' items it holds also count as sent, and Start is called whatever the item
                    ' count.
                    If (Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.disableKPVPassControl)) Then
                        Dim objKVCheck As New cKVPassControl(gblOptions.szAppPath, gblOptions.cThisECR, objTrans, gblOptions.szVersionString)
                        If (objKVCheck.Items > 0) Then
                            bPrinted = True
                        End If
                        objKVCheck.Start()
                    End If

                    ' The saved position is restored after the loop, before the result is decided,
                    ' so the transaction's current position is the same as it was on entry.
                    objTrans.TransactionPos = iTransPos
                    If (Not bPrinted) Then
                        objReturn.bResetFunctionBarPage = False
                        objReturn.iRetCode = eNumRetCode.ResultError
                        objReturn.szText = cUsrTxt.Txt("No Items To Send")
                    End If
                End If
            End If
        Else
            objReturn.bResetFunctionBarPage = False
            objReturn.iRetCode = eNumRetCode.ResultError
            objReturn.szText = cUsrTxt.NoTransaction
        End If
        Return objReturn
    End Function

    ''' <summary>
    ''' Moves the condiment editor back one list for the main item named by
    ''' ActiveCondiment.MainPluKey. On success it clears EditLastJournalKey and redraws the lists.
    ''' When PrevList returns False the result is "No Previous List". A missing main item or current
    ''' condiment returns without an error.
    ''' </summary>
    Private Function CondListPrev_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT
        Dim objReturn As New KEYRETURN_STRUCT
        objReturn.szJournalText = String.Empty
        objReturn.szText = String.Empty

        If (Not objTrans Is Nothing) Then
            Dim objTransItem As cTransItem

            objTransItem = objTrans.Item(objTrans.ActiveCondiment.MainPluKey)

            If (Not objTransItem Is Nothing) Then
                If (Not objTransItem.NewCondiments.CurrentCondiment Is Nothing) Then
                    If (objTransItem.NewCondiments.PrevList()) Then
                        objTrans.ActiveCondiment.EditLastJournalKey = String.Empty
                        ShowCondimentLists(objJournal, objTrans, True, , , objCurrentClerk, objThisEcr)
                    Else
                        objReturn.szText = cUsrTxt.Txt("No Previous List")
                        objReturn.iRetCode = eNumRetCode.ResultError
                    End If
                End If
            End If
        Else
            objReturn.iRetCode = eNumRetCode.ResultError
            objReturn.szText = cUsrTxt.NoTransaction
            objReturn.bResetFunctionBarPage = False
        End If
        Return objReturn
    End Function

    ''' <summary>
    ''' Moves the condiment editor on to the next list, but only once the current condiment's
    ''' minimum item count is reached. Otherwise the result is a "Minimum Of n Items Required"
    ''' error. Before MinItemsReached is read, the current condiment's ShownPLUSCount is set to the
    ''' number of visible PLU keys on the main keyboard.
    ''' </summary>
    Private Function CondListNext_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT
        Dim objReturn As New KEYRETURN_STRUCT
        objReturn.szJournalText = String.Empty
        objReturn.szText = String.Empty

        If (Not objTrans Is Nothing) Then
            Dim objTransItem As cTransItem

            objTransItem = objTrans.Item(objTrans.ActiveCondiment.MainPluKey)

            Dim objCondiment As cCondiment = Nothing

            Dim iKeyCount As Integer = 0
            ' Only PLU keys that are not hidden are counted. Any exception during the enumeration
            ' resets the count to 0 instead of failing the key, and with no main keyboard the
            ' count stays 0.
            If (Not m_objMainKeyboard Is Nothing) Then
                Dim ht As Hashtable = m_objMainKeyboard.GetKeysForType(KeyboardControl.cButton.enumKeyTypes.ePLUKEY)
                If (ht.Count > 0) Then
                    Try
                        For Each de As DictionaryEntry In ht
                            If (Not CType(de.Value, KeyboardControl.cButton).KeyHidden) Then
                                iKeyCount += 1
                            End If
                        Next
                    Catch ex As Exception
                        iKeyCount = 0
                    End Try
                End If
            End If

            If (Not objTransItem Is Nothing) Then
                objCondiment = objTransItem.NewCondiments.CurrentCondiment

                If (Not objCondiment Is Nothing) Then
                    objCondiment.ShownPLUSCount = iKeyCount

                    If (objCondiment.MinItemsReached) Then
                        ' When NextList returns False nothing is redrawn and the result stays
                        ' successful.
                        If (objTransItem.NewCondiments.NextList()) Then
                            ShowCondimentLists(objJournal, objTrans, True, , , objCurrentClerk, objThisEcr)
                        End If
                    Else
                        objReturn.szText = String.Format("{0} {1} {2}", cUsrTxt.Txt("Minimum Of"), objCondiment.MinItems, cUsrTxt.Txt("Items Required"))
                        objReturn.iRetCode = eNumRetCode.ResultError
                    End If
                End If
            End If
        Else
            objReturn.iRetCode = eNumRetCode.ResultError
            objReturn.szText = cUsrTxt.NoTransaction
            objReturn.bResetFunctionBarPage = False
        End If
        Return objReturn
    End Function


#End Region

    ''' <summary>
    ''' Opens the loyalty customer search form, with the key's eOverridePluFunction flag passed in,
    ''' and takes the card number of the chosen customer. A non-empty card number is passed to
    ''' EnterStockLinkLoyaltyDetails, whose error flag and text become this key's result. If the
    ''' form's Init fails, its failure message is returned and no card is entered. A cancelled
    ''' search, or a row without customer data, returns with empty text and no card entered.
    ''' </summary>
    Private Function LoyaltyCustomerSearch_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByRef objCurrentClerk As cClerkRec, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast) As KEYRETURN_STRUCT
        Dim objReturn As New KEYRETURN_STRUCT
        objReturn.szJournalText = String.Empty
        objReturn.szText = String.Empty

        Dim objFlag As New FunctionFlags.cLoyaltyCustomerSearch(objRec)
        Dim bOverride As Boolean = objFlag.GetFlag(FunctionFlags.cLoyaltyCustomerSearch.Flags.eOverridePluFunction)
        Dim objFrm As New frmLoyaltyCustomerSearch(eCustomerSearchType.eAll, False, bOverride, False)

        Dim szCardNo As String = String.Empty
        Dim szFailedMessage As String = String.Empty

        If (objFrm.Init(m_ObjBaseForm, szFailedMessage)) Then
            objFrm.ShowDialog(m_ObjBaseForm)
            If (objFrm.DialogResult() = DialogResult.OK) Then
                Dim objSelectedItem As RoundedListview.RoundedListViewItem = objFrm.SelectedItem
                ' The selected row's ItemData is cast to cCustomerInfo. Only its CardNo is used,
                ' and an empty card number skips the loyalty step below.
                If (Not objSelectedItem Is Nothing AndAlso Not objSelectedItem.ItemData Is Nothing) Then
                    Dim ci As cCustomerInfo = CType((objSelectedItem.ItemData), cCustomerInfo)

                    If (Not ci Is Nothing) Then
                        szCardNo = ci.CardNo
                    End If
                End If
            End If
        Else
            objReturn.bResetFunctionBarPage = False
            objReturn.iRetCode = eNumRetCode.ResultError
            objReturn.szText = szFailedMessage
        End If
        ' The search form is disposed on every path, before any loyalty details are entered.
        objFrm.Dispose()
        objFrm = Nothing

        If (szCardNo.Length > 0) Then
            ' The card number is passed with -1 and True in the other leading positions. The
            ' result's m_szText is copied to the key's text whether or not it reports an error.
            Dim objRet As cEnterLoyaltyDetailsResult = EnterStockLinkLoyaltyDetails(objJournal, objTrans, szCardNo, -1, , , objCurrentClerk, True, objKeyEventArgs, objRearForm, , objRearDisplay, objCCTVDevice, objSalesBroadcast)
            If (objRet.m_bError) Then
                objReturn.iRetCode = eNumRetCode.ResultError
            Else
                objReturn.iRetCode = eNumRetCode.ResultOK
            End If

            objReturn.szText = objRet.m_szText
        End If
        Return objReturn
    End Function

End Class
