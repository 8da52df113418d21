' These function-key handlers for the point-of-sale engine switch the table plan level, toggle a
' tax shift on the current transaction, move on to the next condiment list, test whether a journal
' line can be comped, and buzz a pager. Each key handler returns a KEYRETURN_STRUCT and reports
' failure through iRetCode and szText instead of throwing. When the function record's flags supply
' no usable value, several handlers fall back to a modal enquiry or entry dialog and dispose of it
' once its result has been read. They share engine state such as m_objTablePlan,
' m_objTablePlanKey, m_objMainKeyboard, m_ObjBaseForm and CurrentMode.
Imports EposComms.cEposUsbComms
Imports PosLink.EnumsAndTypes
Imports PosLink.EngineEnums
Imports EposDatabase

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Takes the level from the function record's flags and switches the table plan to it. If the
    ''' level is not positive or has no header record, the user picks one from an enquiry instead.
    ''' If m_objTablePlan is Nothing, the result comes back with only its text fields emptied.
    ''' </summary>
    Private Function TablePlanLevel_Function(ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim resReturn As New KEYRETURN_STRUCT
        resReturn.szJournalText = String.Empty
        resReturn.szText = String.Empty

        Dim objFF As New EposDatabase.FunctionFlags.cTablePlanLevel(objRec)

        'Try and change the table plan level, firstly get the table plan header record
        If m_objTablePlan IsNot Nothing Then
            Dim lLvl As Long = objFF.m_lTablePlanLevel
            Dim objTPhR As CustomControl.cTablePlanHeadRec = Nothing
            ' Levels of zero or below are never looked up, so objTPhR stays Nothing and the
            ' enquiry dialog is shown.
            If lLvl > 0 Then objTPhR = m_objTablePlan.Header(lLvl)

            If objTPhR Is Nothing Then
                'Ask which Level we want, then get the script to reload the plan
                Dim objEnquiry As New frmEnquiry(frmEnquiry.eEnquiryType.eTablePlanHeader, gblOptions.cThisECR, -1, -1, False, False, Nothing)
                objEnquiry.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                objEnquiry.ShowDialog(m_ObjBaseForm)
                If objEnquiry.DialogResult = Windows.Forms.DialogResult.OK Then
                    Try
                        ' If reading SelectedOffset throws, lLvl keeps the flag value, so the
                        ' error text below reports the configured level rather than the chosen
                        ' one.
                        lLvl = objEnquiry.SelectedOffset
                    Catch ex As Exception
                        DoAssert(ex)
                    End Try

                    If lLvl > 0 Then objTPhR = m_objTablePlan.Header(lLvl)
                Else
                    ' -1 marks a cancelled enquiry so that the error branch below adds no message;
                    ' cancelling returns quietly with the function bar page kept.
                    lLvl = -1
                End If
                objEnquiry.Dispose()
                objEnquiry = Nothing
            End If

            If objTPhR IsNot Nothing Then
                'Go into it
                If m_objTablePlan.CurrentLevel <> lLvl Then
                    m_objTablePlan.CurrentLevel = lLvl
                    m_objTablePlanKey.LevelName = m_objTablePlan.CurrentLevelName
                    m_objTablePlanKey.TableText = String.Empty
                    m_objTablePlanKey.ClearItems()
                    ' The configured table-info display mode is re-applied for the new level, or
                    ' data is hidden outright when the option is eHide.
                    If cGlobalOptions.GetOption.ShowTableInfo <> FunctionFlags.cShowTableInfo.eMode.eHide Then
                        SetShowTableInfoMode(cGlobalOptions.GetOption.ShowTableInfo)
                    Else
                        m_objTablePlan.ShowDataMode = CustomControl.TablePlan.eShowDataMode.eHide
                    End If
                End If
            Else
                resReturn.bResetFunctionBarPage = False
                ' For example, choosing offset 7 when no header 7 exists returns ResultError with
                ' the translated text "Level 7 Does Not Exist".
                If lLvl <> -1 Then
                    resReturn.iRetCode = eNumRetCode.ResultError
                    resReturn.szText = String.Format("{0} {1} {2}", cUsrTxt.Txt("Level"), lLvl, cUsrTxt.Txt("Does Not Exist"))
                End If
            End If
        End If

        Return resReturn
    End Function
    ''' <summary>
    ''' Toggles a tax shift: if the transaction has no TaxShift line one is added, otherwise the
    ''' user is asked to remove the existing one. With no transaction, the result is a NoTransaction
    ''' error.
    ''' </summary>
    Private Function TaxShift_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, ByVal objRec As EposDatabase.cFunctionsRec, _
                                    ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, _
                                    ByVal bUnattended As Boolean, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast) As KEYRETURN_STRUCT
        Dim resReturn As New KEYRETURN_STRUCT
        resReturn.szJournalText = String.Empty
        resReturn.szText = String.Empty

        If objTrans IsNot Nothing Then
            Dim objFF As New EposDatabase.FunctionFlags.cTaxShift(objRec)
            'has to be toggled
            Dim objToRemove As EposDatabase.cTransItem = objTrans.GetLineItem(cTransItem.eLineTypes.TaxShift)
            If objToRemove Is Nothing Then

                Dim bContinue As Boolean = True
                Dim szTaxID As String = String.Empty
                Dim iDirectSale As Integer = 0

                ' The eInclude flag is passed to AddTaxShift as iDirectSale = 1; without it 0 is
                ' passed.
                If objFF.GetFlag(FunctionFlags.cTaxShift.Flags.eInclude) Then
                    iDirectSale += 1
                End If

                ' When a tax ID is required, an empty entry or a cancelled dialog stops the tax
                ' shift from being added at all.
                If objFF.GetFlag(FunctionFlags.cTaxShift.Flags.eRequestTaxID) Then
                    Dim objAlphaEntry As New frmAlphaEntry("Enter Tax ID", cMagCardConfig.eNumCardTypes.eNone, 50, False, False, True, False)
                    objAlphaEntry.ShowDialog(m_ObjBaseForm)
                    If objAlphaEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                        If objAlphaEntry.ReturnString.Length = 0 Then
                            bContinue = False
                        Else
                            szTaxID = objAlphaEntry.ReturnString
                        End If
                    Else
                        bContinue = False
                    End If
                    objAlphaEntry.Dispose()
                    objAlphaEntry = Nothing
                End If

                If bContinue Then
                    objTrans.AddTaxShift(m_ObjJournal, objFF.m_iTaxShiftNo, objCurrentClerk, gblOptions.cThisECR, CurrencySymbol, _
                                         objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, szTaxID, iDirectSale, objKeyEventArgs.SecurityClerkOverride, objRearForm)
                End If
            Else
                ' The default button is "No", so only an explicit "Yes" error-corrects the
                ' existing tax shift line; any other answer leaves it in place.
                If SafeShowMsgBox(cUsrTxt.Txt("Remove Tax Shift"), cUsrTxt.Txt("Remove Tax Shift #1", objToRemove.Offset), 30, "Yes", "No", String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton1 Then
                    objTrans.ErrorCorrect(gblOptions.szAppPath,
                                          cLog.eLogType.DebugMessage, objJournal, CurrencySymbol,
                                          objToRemove, objCurrentClerk, gblOptions.cThisECR, objSalesBroadcast, cTransItem.eCorrectionType.eError,
                                          objRearForm, objRearDisplay, objCCTVDevice, False, 0, False, False,
                                          objKeyEventArgs.SecurityClerkOverride, True, False)
                End If
            End If

            ' Adding or removing a tax shift changes the totals, so on the payment screen the
            ' subtotal lines are removed and rebuilt with PrepareSubTotal.
            If CurrentMode = eMode.ePaymentScreen Then
                objTrans.RemoveSubTotalLines(gblOptions.szAppPath, cLog.eLogType.DebugMessage, objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, gblOptions.cThisECR, objSalesBroadcast, False, objRearForm, objRearDisplay, objCCTVDevice)
                PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, gblOptions.cThisECR, objKeyEventArgs, bUnattended, False, True, False, cLog.eLogType.DebugMessage)
                If bUnattended = False Then
                    ' CurrentMode is checked again because PrepareSubTotal may have moved the
                    ' engine out of the payment screen; the payment keyboard is re-initialised
                    ' only if it is still there.
                    If CurrentMode = eMode.ePaymentScreen Then
                        SafeInitPaymentKeyboard(objJournal, True, False, objTrans)
                    End If
                End If
            End If
        Else
            resReturn.bResetFunctionBarPage = False
            resReturn.iRetCode = eNumRetCode.ResultError
            resReturn.szText = cUsrTxt.NoTransaction
        End If

        Return resReturn
    End Function
    ''' <summary>
    ''' Handles the Done &amp; Next press on a condiment list. It records how many condiment keys
    ''' are visible, then advances to the next list only when the current condiment's minimum
    ''' selection has been met.
    ''' </summary>
    Private Function CondListOK_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, ByVal objRec As EposDatabase.cFunctionsRec, _
                                     ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs, ByRef objRearform As CustomControl.frmRearScreen, _
                                             ByVal bUnattended As Boolean, ByVal objFromKeyboard As CustomControl.KeyboardControl, ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT
        Dim resReturn As New KEYRETURN_STRUCT
        resReturn.szJournalText = String.Empty
        resReturn.szText = String.Empty
        If objTrans IsNot Nothing Then

            Dim iNoOfKeysShown As Integer = 0
            Dim objTKRes As New NextCondimentList_Result
            Dim objSelectedCondiment As cCondiment
            ' The active condiment's MainPluKey names the main item the condiments belong to; if
            ' no such item exists, nothing is changed and the empty result is returned.
            Dim objThisItem As cTransItem = objTrans.Item(objTrans.ActiveCondiment.MainPluKey)
            'Fix 66063
            'get the NO of condiments that was flagged to hide from previous condimentlist (if any)
            If m_objMainKeyboard IsNot Nothing Then    'Fix 68450
                ' Counts the condiment keys that are not hidden. An exception during enumeration
                ' resets the count to 0 instead of keeping a partial count, and with no main
                ' keyboard the count also stays 0.
                Dim objKeys As Hashtable = m_objMainKeyboard.GetKeysForType(CustomControl.KeyboardControl.cButton.enumKeyTypes.eCondiments)
                If objKeys.Count > 0 Then
                    Try
                        For Each oKY In objKeys
                            Dim oKEy As DictionaryEntry = CType(oKY, DictionaryEntry)
                            With CType(oKEy.Value, CustomControl.KeyboardControl.cButton)
                                If .KeyHidden = False Then
                                    iNoOfKeysShown += 1
                                End If
                            End With
                        Next
                    Catch ex As Exception
                        iNoOfKeysShown = 0
                    End Try
                End If
            End If
            If objThisItem IsNot Nothing Then
                objSelectedCondiment = objThisItem.NewCondiments.CurrentCondiment
                If objSelectedCondiment IsNot Nothing Then
                    'Set the NO of condiments flagged to hide only when Done & Next has been pressed!
                    objSelectedCondiment.ShownPLUSCount = iNoOfKeysShown
                    ' The lists are redrawn only when NextCondimentList reports bRet; if it does
                    ' not, the result is returned without redrawing.
                    If objSelectedCondiment.MinItemsReached Then
                        objTKRes = NextCondimentList(objJournal, objTrans, objThisItem, objCurrentClerk, objKeyEventArgs, objRearform, bUnattended, objFromKeyboard, objThisEcr)
                        If objTKRes.bRet Then
                            ShowCondimentLists(objJournal, objTrans, True, True, True, objCurrentClerk, objThisEcr)
                        End If
                    Else
                        ' For example, with MinItems = 2 not yet reached, this returns ResultError
                        ' with "Minimum Of 2 Items Required" and stays on the current list.
                        resReturn.szText = String.Format("{0} {1} {2}", cUsrTxt.Txt("Minimum Of"), objSelectedCondiment.MinItems, cUsrTxt.Txt("Items Required"))
                        resReturn.iRetCode = eNumRetCode.ResultError
                    End If
                End If
            End If
        Else
            resReturn.bResetFunctionBarPage = False
            resReturn.iRetCode = eNumRetCode.ResultError
            resReturn.szText = cUsrTxt.NoTransaction
        End If
        Return resReturn
    End Function

    ''' <summary>
    ''' Decides whether the transaction item behind a journal line can be comped. If it can, the
    ''' item is returned and the journal line is highlighted. Otherwise the reason is written to the
    ''' CustomReports log and Nothing is returned.
    ''' </summary>
    Private Function GetCompItem(ByVal objJItem As CustomControl.CustomJournal.CJournalItem, ByRef objTrans As cTransaction, ByVal iBasketGroupNo As Integer) As cTransItem
        GetCompItem = Nothing

        Dim objGroup As New cAdjustMentGroupsDetail
        Dim objPlu As cPluRec
        Dim objCacher As New cPlu
        Dim BasketName As String = String.Empty

        ' The journal line's VisibleKey is the key used to look the item up in the transaction.
        Dim objItem As cTransItem = objTrans.Item(objJItem.VisibleKey)
        If objItem IsNot Nothing Then
            If objItem.ErrorCorrected = False Then
                ' Lines that are not plain items are rejected with no log entry, unlike every
                ' other rejection here.
                If objItem.LineType = cTransItem.eLineTypes.Item Then
                    Dim bAdd As Boolean = False
                    ' Only a value of exactly zero is rejected, so negative-value items can still
                    ' qualify.
                    If objItem.TotalValue <> 0 Then
                        ' A CompCode of 1 or more marks the item as not compable.
                        If objItem.CompCode < 1 Then
                            ' A positive basket group limits comps to PLUs that belong to that
                            ' basket; 0 or below accepts any item that passed the earlier checks.
                            If iBasketGroupNo > 0 Then
                                'Fix 55179 Check in the Plu has been included in the basket
                                objPlu = objCacher.FindCache(objItem.Offset)
                                If objPlu IsNot Nothing Then
                                    bAdd = objGroup.BelongsToBasket(iBasketGroupNo, objPlu, objItem.ModifierNo, BasketName, True, gblOptions.szAppPath)
                                    If bAdd = False Then
                                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.CustomReports, objItem.Description & " - Plu: " & objItem.Offset & " Not In Basket: " & iBasketGroupNo)
                                    End If
                                Else
                                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.CustomReports, objItem.Description & " - Plu Not Found: " & objItem.Offset)
                                End If
                            Else
                                bAdd = True
                            End If
                            If bAdd Then
                                ' Highlighting is set only for an accepted item, so the caller can
                                ' see the chosen line on the journal.
                                objJItem.HiLighted = True
                                GetCompItem = objItem
                                Exit Function
                            End If
                        Else
                            'can;t comp this plu master record
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.CustomReports, objItem.Description & " - CompCode > 0 = " & objItem.CompCode)
                        End If
                    Else
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.CustomReports, objItem.Description & " - TotalValue = 0")
                    End If
                End If
            Else
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.CustomReports, objItem.Description & " - ErrorCorrected")
            End If
        Else
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.CustomReports, "No TransItem")
        End If
    End Function

    ''' <summary>
    ''' Takes the pager number from the function flags, or asks for a pager through an enquiry when
    ''' the number is not positive, then pages the device in the foreground.
    ''' </summary>
    Private Function BuzzPager_Function(ByVal objRec As EposDatabase.cFunctionsRec) As KEYRETURN_STRUCT
        Dim resReturn As New KEYRETURN_STRUCT
        Dim lngPager As Long
        Dim objPager As EposDatabase.cPagers.cPagersRec = Nothing
        Dim objPagerTbl As New EposDatabase.cPagers()
        Dim objFF As New FunctionFlags.cBuzzPager(objRec)
        lngPager = objFF.m_lPager
        'Fix 54628
        If lngPager > 0 Then
            ' An unknown pager number leaves objPager as Nothing, which is reported below as
            ' "Invalid Pager".
            objPager = objPagerTbl.FindCache(lngPager)
        Else
            Dim objEnquiry As New frmEnquiry(frmEnquiry.eEnquiryType.ePagers, gblOptions.cThisECR, -1, -1, False, False, Nothing)
            objEnquiry.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
            objEnquiry.ShowDialog(m_ObjBaseForm)
            If objEnquiry.DialogResult = Windows.Forms.DialogResult.OK Then
                Dim objItem As CustomControl.RoundedListview.RoundedListViewItem = objEnquiry.SelectedItem
                If objItem IsNot Nothing AndAlso objItem.ItemData IsNot Nothing Then
                    objPager = CType(objItem.ItemData, EposDatabase.cPagers.cPagersRec)
                End If
            Else
                ' Cancelling the enquiry sets an error with no text, so the checks below skip
                ' paging and no message is shown.
                resReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            End If
            objEnquiry.Dispose()
            objEnquiry = Nothing
        End If

        ' Paging is attempted only when the pager lookup or selection did not already fail.
        If resReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            If objPager Is Nothing Then
                resReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                resReturn.szText = "Invalid Pager"
            Else
                'Run Default buzz single switch
                Dim objPagerDevice As New cPagerDeviceComms(gblOptions.szAppPath, gblOptions.szVersionString)

                'page device in forground
                Dim objResult As cPagerDeviceComms.cPagerResult = objPagerDevice.PageDevice(objPager, True, gblOptions.cThisECR, 0)
                ' A failure from the pager device is returned with the device's own error text.
                If objResult.m_bError Then
                    resReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                    resReturn.szText = objResult.m_szError
                End If
            End If
        End If
        Return resReturn
    End Function
End Class
