' Handles one press of a PLU key for the till engine. It runs sign-on checks, applies the
' transaction's PLU shift and price level, and looks the PLU up in the cache. If a PLU select mode
' is pending, the press carries out that mode's action instead: nutrition, variants, notes, price
' check, stock quantity, enable or disable, print group, allocate, edit or price entry. Most modes
' end the press there; otherwise, or when a mode asks to continue, the item passes quantity,
' subtotal, seat, age, allergen, price, weight and prompt-group checks before SellPlu adds it and
' condiment lists open. One KEYRETURN_STRUCT is threaded through every stage and returned at the
' first error, and GetPLUWeight supplies weights from a scale or by hand to both the price check
' and the sale.
Imports EposDatabase
Imports CustomControl
Imports CustomControl.RoundedListview
Imports EposComms
Imports NWML

Partial Public Class cEposEngine
    Inherits cEngineBase

    '=========================================================================
    ' plu processing
    '=========================================================================
    Private Function ProcessPLU(ByVal objThisEcr As cECRRec, _
                                ByVal szAppPath As String,
                                ByRef objJournal As CustomJournal,
                                ByRef objTrans As cTransaction, _
                                ByRef objKey As KeyboardControl.cButton, _
                                ByRef objFromKeyboard As KeyboardControl, _
                                ByVal dUseQty As Double, _
                                ByVal bIgnoreCondiments As Boolean, _
                                ByVal bFromChain As Boolean, _
                                ByVal bFromMacro As Boolean, _
                                ByVal dPrice As Decimal, _
                                ByVal bPriceOverride As Boolean, _
                                ByVal dWeight As Decimal, _
                                ByVal bWeightOverride As Boolean, _
                                ByRef objCurrentClerk As cClerkRec, _
                                ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                ByRef objRearForm As frmRearScreen, _
                                ByVal bUnattended As Boolean, _
                                ByVal lEcrlocation As Int64, _
                                ByVal lPreSalesDetID As Int64, _
                                objRearDisplay As cRearDisplay, _
                                ByRef objSalesBroadcast As cSalesBroadcast, _
                                ByRef objCCTVDevice As cCCTVDevice, _
                                ByVal iModifierNo As Integer, _
                                ByVal iUsePromptGroup As Integer, _
                                ByVal iUsePriceLevel As Integer, _
                                ByVal lUsePrintGroup As Int64, _
                                ByVal eSource As cTransItem.eAddSource, _
                                ByVal bDeductStock As Boolean) As KEYRETURN_STRUCT

        ' Serves two roles. It is the PLU cache lookup (FindCache) used for the key's PLU and for
        ' each variant. It is also the database cursor opened by Find in the stock-quantity and
        ' edit modes, and those modes close it again before they leave.
        Dim sMainEntry As New cPlu()
        ' Starts as the key's offset, and the transaction's PLU shift is added later, so the same
        ' key can reach different PLUs. This number is the one shown in not-found messages and
        ' used as the stock and enable target in the select modes.
        Dim lFromPluNo As Long = 0
        Dim objPlu As cPluRec
        Dim dPluQty As Double
        Dim dWeightEntry As Double = 0.0#
        Dim dPriceEntry As Double = 0.0#
        Dim bContinueSale As Boolean = False
        Dim bSetModeOff As Boolean = True
        ' The running result of the whole press. Every path that leaves through ProcessPLU =
        ' bCheckMoreCompulsions returns it, and later stages overwrite it, so any iRetCode other
        ' than ResultOK set at one stage stops the checks that follow.
        Dim bCheckMoreCompulsions As New KEYRETURN_STRUCT()
        ' Kept apart from the running result because, after a successful sale, its bCoversEntered
        ' flag decides whether covers adjustments are calculated on the transaction.
        Dim bCheckCompulsons As New KEYRETURN_STRUCT()

        Dim szPrePrintItemString As String = String.Empty
        Dim szCurrentPreFix As String = String.Empty
        Dim bSellAllSame As Boolean = False
        ' Stays 0 unless a condiment is sold under a main item whose condiments are grouped. In
        ' that case it holds the main quantity, negated for a refunded main, and multiplies the
        ' condiment quantity before SellPlu receives both.
        Dim iSignMultiplier As Integer = 0
        ' Set by GetPLUWeight: True means the weight was typed in, False means it came from the
        ' scale. A scale reading ends the price-check weight loop even at zero, and in the sale it
        ' makes the receipt compulsory to print.
        Dim bNoWeightEntry As Boolean = False
        ' Format used for weight strings in the price check and in the sale's weighing path; the
        ' weight-override path passes the same pattern as a literal.
        Dim szWeightFormat As String = "#0.000"
        Dim iPriceLevelUsed As Integer = 0
        Dim dItemPrice As Double = 0.0#
        ' Passed to both CheckTopupServices calls and then to both SellPlu calls, so whichever
        ' top-up entry the checks settle on travels with the sold line.
        Dim lUsedPrice_TopUpServicesID As Long = 0
        ' Filled after a sale by the set-department and quick-service prompt types with the
        ' keyboard to return to. When no condiment lists open, it is copied into m_lNextKeyboard
        ' and cleared, and it wins over the value taken from NextKeyboard.
        Dim lNewKeyboard As Long = 0
        Dim objTimedEvent As New cTimedEvent()
        Dim objReturnKey As KEYRETURN_STRUCT
        Dim bPriceAmended As Boolean = False
        Dim iSellPriceLevel As Integer = 0
        ' Fetched once per press for the current clerk at this terminal. It decides whether the
        ' clerk may pass the maximum-quantity limit without another clerk's logon, and it is
        ' handed to SellPlu. The code below allows it to be Nothing.
        Dim objClerkSecurity As cClerkSecurityRec = (New cClerkSecurity).GetClerkSecurity(objCurrentClerk, objThisEcr)
        ' Log type given to RunUDPJob when a select-mode action broadcasts a stock or enable
        ' change to other tills.
        Dim eLogTypeUsedForKeyStockUpdate As cLog.eLogType = cLog.eLogType.KeyStockUpdates
        Dim szPluSuffix As String = String.Empty

        Dim lUseKeyboardNo As Long
        Dim iKeyboardGroupPage As Integer
        Dim lQuickServiceKeyboardNo As Long
        Dim bUseKeyboardGroupsKeyboard As Boolean
        Dim eSendCode As cUDPSender.eIRCJobTypes
        Dim bAdHocPlu As Boolean
        ' Set only when the quantity is copied from a refunded main item. This lets the negative
        ' quantity survive the later rule that turns zero and negative quantities into 1.
        Dim bQtyFromRefundedMain As Boolean = False

        ' Without a key object, lFromPluNo stays 0 here, so the number looked up comes from the
        ' transaction's PLU shift alone.
        If Not objKey Is Nothing Then

            lFromPluNo = objKey.KeyOffset

        End If

        ' Check for pre plu sign ons
        bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultOK
        bCheckMoreCompulsions.szText = String.Empty

        bCheckCompulsons.iRetCode = EngineEnums.eNumRetCode.ResultOK
        bCheckCompulsons.szText = String.Empty

        ' Cancel Any Pending Selection Actions
        If m_objJournalSelectMode.m_eMode <> EngineEnums.EnumJournalSelectMode.None Then

            ' A pending journal selection is cancelled before the press is handled, so the journal
            ' leaves selection mode whichever path follows.
            HandleJournalSelectModeChange(objJournal, EngineEnums.EnumJournalSelectMode.None, objTrans)

        End If

        Dim objPluValue As cGetPluValueResult

        ' Records where the press came from. For the main keyboard, the level and page are read
        ' from the engine's MainKeyboard rather than the passed control. A quick-serve keyboard
        ' fills only lQuickServiceKeyboardNo and leaves lUseKeyboardNo and the page at 0. These
        ' values go to SellPlu and are latched on the active condiment, so the till can return to
        ' the same keyboard after condiment lists.
        If Not objFromKeyboard Is Nothing Then
            Select Case objFromKeyboard.KeyBoardType
                Case KeyboardControl.cButton.eKeyBoardType.eMainKeyboard
                    lUseKeyboardNo = MainKeyboard.KeyboardLevel
                    iKeyboardGroupPage = MainKeyboard.CurrentPage
                Case KeyboardControl.cButton.eKeyBoardType.eQuickServe
                    lQuickServiceKeyboardNo = objFromKeyboard.KeyboardLevel
                Case Else
                    lUseKeyboardNo = objFromKeyboard.KeyboardLevel
                    iKeyboardGroupPage = objFromKeyboard.CurrentPage
            End Select

            bUseKeyboardGroupsKeyboard = objFromKeyboard.KeyboardGroupsKeyboard
        End If

        ' Sign-on checks run before the PLU is even looked up. If they fail, their result is
        ' returned unchanged, so neither a select-mode action nor a sale takes place.
        bCheckMoreCompulsions = SignOnCheck(objJournal, objTrans, objFromKeyboard, bFromMacro, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objThisEcr)

        If bCheckMoreCompulsions.iRetCode <> EngineEnums.eNumRetCode.ResultOK Then
            ProcessPLU = bCheckMoreCompulsions
            Exit Function
        End If

        ' Look for PLU keys
        If Not objTrans Is Nothing Then

            ' Price level precedence: the transaction's level, replaced by the keyboard's level
            ' when above 0, which is replaced in turn by iUsePriceLevel when above 0. For example,
            ' transaction 1 and keyboard 3 give 3, and iUsePriceLevel 2 then gives 2. Without a
            ' transaction the level starts at 0 and only iUsePriceLevel can set it.
            iSellPriceLevel = objTrans.PriceLevel

            If Not objFromKeyboard Is Nothing Then

                If objFromKeyboard.PriceLevel > 0 Then

                    iSellPriceLevel = objFromKeyboard.PriceLevel

                End If

            End If

            ' The PLU shift offsets the key's number: a key offset of 120 with a shift of 1000
            ' looks up PLU 1120.
            lFromPluNo += objTrans.PluShift

        End If

        If iUsePriceLevel > 0 Then
            iSellPriceLevel = iUsePriceLevel
        End If

        ' Only the in-memory cache is searched here; Nothing means the number is unknown to the
        ' cache.
        objPlu = sMainEntry.FindCache(lFromPluNo)

        'OK here we have a standard PLU entry so lets add to the transaction
        If Not (objPlu Is Nothing) Then 'we found it

            ' DoPLUChecks may set an error into the running result. That error is returned at
            ' once, before any select mode is looked at.
            DoPLUChecks(objPlu, objTrans, bCheckMoreCompulsions, iModifierNo, objJournal)

            If bCheckMoreCompulsions.iRetCode <> EngineEnums.eNumRetCode.ResultOK Then
                ProcessPLU = bCheckMoreCompulsions
                Exit Function
            End If
        Else

            ' A missing PLU leaves an error in the running result and clears the PLU shift, so the
            ' next press uses unshifted numbers. There is no early exit: the test below fails,
            ' nothing else runs, the error is returned at the end, and any pending select mode is
            ' left as it was.
            bCheckMoreCompulsions.bResetFunctionBarPage = False

            bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
            bCheckMoreCompulsions.szText = cUsrTxt.Txt("PLU #1 Not Found", lFromPluNo.ToString)

            ResetPLUShift(objTrans, True)

        End If

        If bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

            ' A pending select mode turns the press into that mode's action. Each case sets three
            ' flags that are read after the Select. bSendUdpJob broadcasts szUserData to other
            ' tills. bSetModeOff clears the mode. bContinueSale lets the press go on to sell the
            ' item; without it, the press ends with the running result.
            If Not m_objPluSelectMode Is Nothing AndAlso m_objPluSelectMode.m_eMode <> EngineEnums.EnumPluSelectMode.None Then

                ' Starts True. Cases that must not broadcast set it False, while the standard
                ' stock-quantity, disable and enable cases fill eSendCode and szUserData for the
                ' job sent after the Select.
                Dim bSendUdpJob As Boolean = True

                Dim szUserData As String = New String(String.Empty)

                Select Case m_objPluSelectMode.m_eMode
                    Case EngineEnums.EnumPluSelectMode.NutritionInfo

                        If Not objPlu Is Nothing Then

                            ' ShowNutrition's result replaces the running result, and this mode
                            ' never goes on to a sale.
                            bCheckMoreCompulsions = ShowNutrition(objPlu, m_objPluSelectMode.m_objFlags, objCurrentClerk, objTrans)

                        Else

                            bCheckMoreCompulsions.bResetFunctionBarPage = False

                            bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                            bCheckMoreCompulsions.szText = cUsrTxt.Txt("PLU") & " " & lFromPluNo & " " & cUsrTxt.Txt("Not Found")

                        End If

                        bSendUdpJob = False
                        bSetModeOff = True

                        m_objPluSelectMode.Reset(objJournal)

                    ' Lets the operator pick one of the PLU's variants, then sells the chosen
                    ' variant instead of the key's PLU. A disabled key, a cancelled list or a PLU
                    ' without enabled variants ends the press with an error.
                    Case EngineEnums.EnumPluSelectMode.ShowVariants
                        If Not objPlu Is Nothing Then

                            If objKey.KeyDisabled Then
                                bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                                m_objPluSelectMode.Reset(objJournal)

                                If Not objPlu Is Nothing Then
                                    bCheckMoreCompulsions.szText = objPlu.DescriptionWithNumber & vbNewLine & cUsrTxt.Txt("Disabled")
                                Else
                                    bCheckMoreCompulsions.szText = cUsrTxt.Txt("Plu Is Disabled")
                                End If

                                ProcessPLU = bCheckMoreCompulsions

                                Exit Function

                            End If

                            If Not objPlu Is Nothing Then

                                ' The variant record lists PLU numbers in m_arrPlus, and each one
                                ' is resolved through the cache below.
                                Dim objPLUVariantsCacheRec As cPLUVariants.PluVarientCacheRec = (New cPLUVariants).GetPLUVariants(objPlu.m_lPluNo)

                                'create an array of plus to allow selection off
                                Dim objArrPlus As New List(Of cPluRec)

                                If Not objPLUVariantsCacheRec Is Nothing Then

                                    If objPLUVariantsCacheRec.m_arrPlus.Count > 0 Then

                                        ' Variants missing from the cache or flagged disabled are
                                        ' left out, so three variant numbers with one disabled
                                        ' offer two choices. An empty result leads to the 'Has No
                                        ' Variants' error further down.
                                        For Each lVariantPluNo As Long In objPLUVariantsCacheRec.m_arrPlus

                                            Dim objPluRecCache As cPluRec = sMainEntry.FindCache(lVariantPluNo)

                                            If Not objPluRecCache Is Nothing Then
                                                If objPluRecCache.m_bDisabled = False Then
                                                    objArrPlus.Add(objPluRecCache)
                                                End If
                                            End If

                                        Next

                                    End If

                                End If

                                'show the user the pics
                                If objArrPlus.Count > 0 Then

                                    Dim frmList As New frmListSelection

                                    frmList.AddCol(1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", cUsrTxt.Txt("Description"))
                                    frmList.ShowHeaders = True
                                    frmList.Title = cUsrTxt.Txt("Select Plu Variant")

                                    For Each objVariantPLU As cPluRec In objArrPlus

                                        Dim objItem As New RoundedListViewItem()

                                        ' Each row carries its cPluRec in ItemData; on OK, the
                                        ' dialog's selected item is assigned straight back to
                                        ' objPlu.
                                        objItem.ItemData = objVariantPLU

                                        objItem.SetItem(1, 1, objVariantPLU.Description)

                                        frmList.AddItem(objItem)

                                    Next

                                    frmList.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

                                    frmList.SetDisplayType(eListViewType.ePic500_75_1Hor, True, 1, 3)

                                    frmList.ShowDialog(m_ObjBaseForm)

                                    ' The result is copied before the form is disposed, because
                                    ' both tests of it come after Dispose.
                                    Dim eDialogResult As DialogResult = frmList.DialogResult

                                    ' Only OK replaces objPlu. A result other than OK or Cancel
                                    ' keeps the key's own PLU, and the press still carries on to
                                    ' sell it.
                                    If eDialogResult = DialogResult.OK Then

                                        objPlu = frmList.SelectedItem

                                    End If

                                    frmList.Dispose()
                                    frmList = Nothing

                                    ' Cancel clears the mode and ends the press with an error but
                                    ' no message text.
                                    If eDialogResult = DialogResult.Cancel Then

                                        bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError

                                        m_objPluSelectMode.Reset(objJournal)

                                        'make sure this message gets full screen width
                                        bCheckMoreCompulsions.bResetFunctionBarPage = False

                                        bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError

                                        ProcessPLU = bCheckMoreCompulsions

                                        Exit Function

                                    End If

                                Else

                                    bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError

                                    m_objPluSelectMode.Reset(objJournal)

                                    'make sure this message gets full screen width
                                    bCheckMoreCompulsions.bResetFunctionBarPage = False

                                    bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    bCheckMoreCompulsions.szText = cUsrTxt.Txt("PLU") & " " & lFromPluNo & " " & cUsrTxt.Txt("Has No Variants")

                                    ProcessPLU = bCheckMoreCompulsions

                                    Exit Function

                                End If

                            End If

                            ' After a choice, the mode is cleared and the sale continues with
                            ' objPlu now holding the variant. The key-disabled and stock checks
                            ' further down still use lFromPluNo, the pressed number.
                            m_objPluSelectMode.Reset(objJournal)

                            bSendUdpJob = False
                            bContinueSale = True
                            bSetModeOff = True

                        Else

                            'make sure this message gets full screen width
                            bCheckMoreCompulsions.bResetFunctionBarPage = False

                            bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                            bCheckMoreCompulsions.szText = cUsrTxt.Txt("PLU") & " " & lFromPluNo & " " & cUsrTxt.Txt("Not Found")

                        End If

                        bSendUdpJob = False
                        bSetModeOff = True

                        'this routine will set PLU Select mode to OFF
                        m_objPluSelectMode.Reset(objJournal)

                    ' Shows the PLU's notes, with images and a QR code allowed by the pending
                    ' function's flags. Unattended tills skip the dialog. Either way the mode is
                    ' cleared and no sale follows, and a PLU with nothing to load gives a 'No
                    ' Notes For' error.
                    Case EngineEnums.EnumPluSelectMode.PluInfo

                        If Not objPlu Is Nothing Then

                            Dim bAllowPluImagesToBeShown As Boolean = False
                            Dim bAllowPluQrCodeToBeShown As Boolean = False

                            If m_objPluSelectMode.m_objFlags IsNot Nothing Then

                                With CType(m_objPluSelectMode.m_objFlags, FunctionFlags.cPLUInfo)

                                    bAllowPluImagesToBeShown = .GetFlag(FunctionFlags.cPLUInfo.Flags.PluNotes_btn_AllowPluImagesToBeShown)

                                    bAllowPluQrCodeToBeShown = .GetFlag(FunctionFlags.cPLUInfo.Flags.PluNotes_btn_AllowPluQrCodeToBeShown)

                                End With

                            End If

                            If bUnattended = False Then

                                Dim objPluNotes As frmPluNotes = New frmPluNotes(bAllowPluImagesToBeShown, objCurrentClerk, bAllowPluQrCodeToBeShown)

                                objPluNotes.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

                                If objPluNotes.LoadData(objPlu, False) = True Then

                                    objPluNotes.ShowDialog(m_ObjBaseForm)

                                Else

                                    bCheckMoreCompulsions.bResetFunctionBarPage = False

                                    bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    bCheckMoreCompulsions.szText = cUsrTxt.Txt("No Notes For") & " " & objPlu.DescriptionWithNumber

                                End If

                                objPluNotes.Dispose()
                                objPluNotes = Nothing

                            End If

                        Else

                            bCheckMoreCompulsions.bResetFunctionBarPage = False

                            bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                            bCheckMoreCompulsions.szText = cUsrTxt.Txt("PLU") & " " & lFromPluNo & " " & cUsrTxt.Txt("Not Found")

                        End If

                        bSendUdpJob = False
                        bSetModeOff = True

                        'this routine will set PLU Select mode to OFF
                        m_objPluSelectMode.Reset(objJournal)

                    ' Shows the PLU's price under each modifier in use. The mode can stay active
                    ' for further checks, or it can hand the item on to a sale.
                    Case EngineEnums.EnumPluSelectMode.PriceCheck

                        Dim bKeepPriceCheck As Boolean = False

                        Dim bCheckDisabledPrice As Boolean = False

                        ' KeepActive leaves the mode on after the check, so the next PLU press
                        ' checks again. The second flag, read into bCheckDisabledPrice, is what
                        ' adds the 'Sell Item' button below, and only for a PLU that is not
                        ' disabled.
                        If Not m_objPluSelectMode.m_objFlags Is Nothing Then

                            With CType(m_objPluSelectMode.m_objFlags, FunctionFlags.cPriceCheck)

                                bKeepPriceCheck = .GetFlag(FunctionFlags.cPriceCheck.Flags.PriceCheck_btn_KeepActive)

                                bCheckDisabledPrice = .GetFlag(FunctionFlags.cPriceCheck.Flags.PriceCheck_btn_DisabledItems)

                            End With

                        End If

                        If Not objPlu Is Nothing Then

                            Dim dPluPrice As Double

                            Dim szWeight As String = String.Empty

                            Dim objAllModifiers As SortedList = (New cModifiers).SortedCache

                            Dim objModifier As cModifiersRec

                            Dim objProposedModifierPrice As New ArrayList

                            Dim bAddModifier As Boolean = True

                            ' Modifiers numbered 1 or below are listed whatever their description
                            ' or price. Higher modifiers are listed only when they have a
                            ' description and give a non-zero price. For example, a PLU priced
                            ' 2.00 under modifier 1 and 0 under modifier 2 shows one line.
                            For Each kvListItem As DictionaryEntry In objAllModifiers

                                objModifier = kvListItem.Value

                                bAddModifier = True

                                If objModifier.ModifierNo > 1 AndAlso objModifier.Description.Length = 0 Then

                                    bAddModifier = False 'not used

                                End If

                                If bAddModifier = True Then

                                    ' Each modifier is priced at the sell level worked out above.
                                    ' iPriceLevelUsed ends up holding the level of the last
                                    ' modifier priced, and that is the level the popup title
                                    ' shows.
                                    objPluValue = GetPluValue(objTrans, iSellPriceLevel, objPlu, objModifier.ModifierNo)

                                    dItemPrice = objPluValue.m_dPrice
                                    iPriceLevelUsed = objPluValue.m_iPriceLevelUsed

                                    ' A weighed PLU is weighed only once. After the first modifier
                                    ' dWeight is non-zero, so the loop is skipped for the rest,
                                    ' and every modifier line uses the same weight.
                                    If objPlu.m_bIsWeightPlu Then

                                        Dim szWeightString As String = cGlobalOptions.GetOption.WeightString

                                        ' Repeats until a weight is obtained. It ends on an error
                                        ' (cancel, scale fault, or unattended without a scale), on
                                        ' any scale reading even of zero, or when a typed weight
                                        ' is non-zero. A typed zero shows 'Please Enter A Valid
                                        ' Weight' on attended tills and asks again.
                                        While dWeight = 0

                                            GetPLUWeight(objTrans,
                                                         bNoWeightEntry,
                                                         bCheckMoreCompulsions,
                                                         dWeight,
                                                         szWeightString,
                                                         cGlobalOptions.GetOption.Weight,
                                                         bUnattended)

                                            If bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError Then

                                                ' A weighing error also cancels KeepActive, so the
                                                ' mode is cleared after the check.
                                                bKeepPriceCheck = False

                                                Exit While

                                            End If

                                            If bNoWeightEntry = False Then

                                                Exit While

                                            End If

                                            If dWeight = 0 Then

                                                If bUnattended = False Then
                                                    SafeShowMsgBox("Weight Error", "Please Enter A Valid Weight", 30, "OK", "", "", "", frmPopupBase.eButtonSelected.eButton1)
                                                End If

                                            End If

                                        End While

                                        If bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

                                            szWeight = cNWMLFunctions.WeightString(dWeight, dItemPrice, szWeightFormat, CurrencySymbolFormatted, szWeightString)

                                            ' The line price is unit price times weight: 8.00 per
                                            ' unit at 0.250 gives 2.00.
                                            dPluPrice = dItemPrice * dWeight

                                            ' Setting the override means that if the operator then
                                            ' chooses 'Sell Item', the sale below uses this weight
                                            ' instead of weighing again.
                                            bWeightOverride = True

                                            'CHECK IF VISABLE
                                            bAddModifier = True

                                            If objModifier.ModifierNo > 1 AndAlso dPluPrice = 0.0# Then

                                                bAddModifier = False 'not used

                                            End If

                                            If bAddModifier = True Then

                                                objProposedModifierPrice.Add(objModifier.Description & " " & szWeight & FormatVal(dPluPrice))

                                            End If

                                        End If

                                    Else

                                        dPluPrice = dItemPrice

                                        'CHECK IF VISABLE
                                        bAddModifier = True

                                        If objModifier.ModifierNo > 1 AndAlso dPluPrice = 0 Then

                                            bAddModifier = False 'not used

                                        End If

                                        If bAddModifier = True Then

                                            objProposedModifierPrice.Add(objModifier.Description & " " & FormatVal(dPluPrice))

                                        End If

                                    End If

                                End If

                                ' A weighing error stops the modifier loop and suppresses the
                                ' popup. The error is then returned, since bContinueSale stays
                                ' False in this case.
                                If bCheckMoreCompulsions.iRetCode <> EngineEnums.eNumRetCode.ResultOK Then

                                    Exit For

                                End If

                            Next

                            If bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

                                Dim sPluDescriptionWithModifiers As String = String.Empty

                                Dim szCancelText As String = cUsrTxt.Txt("OK")

                                Dim szSellItemText As String = String.Empty

                                ' 'Sell Item' is offered only for an enabled PLU when the second
                                ' flag is set. Without it the popup has only OK, and bContinueSale
                                ' stays False.
                                If Not objPlu.m_bDisabled Then

                                    If bCheckDisabledPrice = True Then

                                        szSellItemText = cUsrTxt.Txt("Sell Item")

                                    End If

                                End If

                                ' The popup text is the PLU description and number followed by one
                                ' line per listed modifier, each with its weight string where
                                ' weighed and its formatted price.
                                sPluDescriptionWithModifiers = objPlu.DescriptionWithNumber

                                For Each szModifierDescPrice As String In objProposedModifierPrice

                                    sPluDescriptionWithModifiers &= vbNewLine & szModifierDescPrice

                                Next

                                ' Unattended tills never show the popup, so they never sell from a
                                ' price check. Choosing the second button carries the press on to
                                ' sell the item, and it then passes the same checks as a normal
                                ' sale.
                                If bUnattended = False AndAlso SafeShowMsgBox(cUsrTxt.Txt("Price Check") & " " & cUsrTxt.Txt("Price Level #1", CStr(iPriceLevelUsed)),
                                                                              sPluDescriptionWithModifiers,
                                                                              30,
                                                                              szCancelText,
                                                                              szSellItemText,
                                                                              String.Empty,
                                                                              String.Empty,
                                                                              frmPopupBase.eButtonSelected.eButton1) = frmPopupBase.eButtonSelected.eButton2 Then

                                    bContinueSale = True

                                End If

                            End If

                        End If

                        bSendUdpJob = False

                        ' With KeepActive the mode survives both here and after the Select, and
                        ' after any sale the journal prompts 'Press PLU To Check Price' again.
                        If bKeepPriceCheck = False Then

                            m_objPluSelectMode.Reset(objJournal)

                            bSetModeOff = True

                        Else

                            bSetModeOff = False

                        End If

                    ' Sets the stock count-down quantity for the PLU, or for the count-down group
                    ' that contains it. It then updates keyboard displays, broadcasts the change
                    ' and sends a stock instruction; the advanced form also books wastage.
                    Case EngineEnums.EnumPluSelectMode.SetPluStockQty

                        ' The AllowStockBelowZero and EnableCountDown flags are used for a stock
                        ' record created in the standard path, and the below-zero flag is also
                        ' passed to that form. An existing cached record keeps its own settings.
                        Dim bAllowStockBelowZero As Boolean = False
                        Dim bEnableCountDown As Boolean = False

                        If Not m_objPluSelectMode.m_objFlags Is Nothing Then

                            With CType(m_objPluSelectMode.m_objFlags, FunctionFlags.cSetPLUStockQty)

                                bAllowStockBelowZero = .GetFlag(FunctionFlags.cSetPLUStockQty.Flags.SetPLUStock_btn_AllowStockBelowZero)

                                bEnableCountDown = .GetFlag(FunctionFlags.cSetPLUStockQty.Flags.SetPLUStock_btn_EnableCountDown)

                            End With

                        End If

                        ' The PLU must exist in the database, not only in the cache. When Find
                        ' fails, the mode simply ends with no message and nothing is changed.
                        If sMainEntry.Find("PluNo=" & lFromPluNo, False) Then

                            Dim bBackOut As Boolean = False

                            If m_objPluSelectMode.m_bUseAdvanced Then

                                bSendUdpJob = False

                                eSendCode = Nothing

                                Dim lOffset As Long
                                Dim eType As cPluStockRec.eNumCountDownType
                                ' Stock is held per count-down group when the PLU belongs to one,
                                ' otherwise per PLU. A PLU inside group 7 is counted under Group_1
                                ' with offset 7, while a PLU in no group uses its own number with
                                ' Plu_0. The same rule picks the target in the disable and enable
                                ' cases.
                                Dim lFindGroupOffsetForPLU As Long = cPLUCountDownGroupsDet.FindGroupForPLU(lFromPluNo)

                                Dim objPluStock As New cPluStock()

                                If lFindGroupOffsetForPLU > 0 Then

                                    lOffset = lFindGroupOffsetForPLU

                                    eType = cPluStockRec.eNumCountDownType.Group_1

                                Else

                                    lOffset = lFromPluNo

                                    eType = cPluStockRec.eNumCountDownType.Plu_0

                                End If

                                ' The advanced form works on the terminal's business date and the
                                ' chosen stock target. On OK it hands back a new balance and any
                                ' wastage records.
                                Dim objfrmPLUStockQtyAdvanced As New frmSetPluStockQtyAdvanced(sMainEntry, mainModule.gblOptions.cThisECR.BusinessDate, eType, lOffset)

                                objfrmPLUStockQtyAdvanced.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

                                objfrmPLUStockQtyAdvanced.ShowDialog(m_ObjBaseForm)

                                If objfrmPLUStockQtyAdvanced.DialogResult = DialogResult.OK Then

                                    Dim objeBalanceRec As cPluStockQtyBalance.cEngine.cBalanceRec = objfrmPLUStockQtyAdvanced.m_objNewBalance

                                    If Not objeBalanceRec Is Nothing Then

                                        Dim objPluStockRec As cPluStockRec = objPluStock.FindCache(eType, lOffset)

                                        'Start off hidden balance rec for this plu
                                        If objPluStockRec Is Nothing Then
                                            objPluStockRec = New cPluStockRec()
                                            objPluStockRec.m_lOffset = lOffset
                                            objPluStockRec.m_bEnablePluCountdown = True
                                            objPluStockRec.m_bPhohibitSaleBelowZero = True 'tick as part of above statement
                                            objPluStockRec.PluCountDownQty = objeBalanceRec.m_dBalance
                                            objPluStockRec.m_eType = eType
                                        End If

                                        objPluStockRec.SetDate(DateTime.Now)

                                        ' Keyboard stock figures are refreshed from the record.
                                        ' This branch sends no UDP job, because bSendUdpJob was
                                        ' cleared above.
                                        SetKeyboardStockQtys(szAppPath, cLog.eLogType.POSVision, objPluStockRec, True)

                                        Dim objackRecords As ArrayList = objfrmPLUStockQtyAdvanced.WastageRecords

                                        'log wastage stock & or plu value here
                                        If objackRecords.Count > 0 Then

                                            Dim arrWastageRecs As cWastageBookDet.cWastageBookDetRec() = Nothing

                                            Dim iArrayCount As Integer = 0

                                            Dim lReasonCodeNo As Long = 0
                                            Dim szReasonCodeText As String = ""

                                            objPluValue = GetPluValue(objTrans, iSellPriceLevel, objPlu, iModifierNo)

                                            ' One wastage line is made per record from the form,
                                            ' and the array grows by one each time. Each line is
                                            ' valued at the key PLU's price at the current sell
                                            ' level and modifier times the record's quantity, so 3
                                            ' at 1.50 gives 4.50. Its PLU number comes from the
                                            ' record, and its description comes from the key's
                                            ' PLU.
                                            For Each oPQ As cTCPClient2.cSetAdvancedPLUStockQtyData.cAdvancePLUStockItem In objackRecords

                                                If Not (objPlu Is Nothing) Then

                                                    If arrWastageRecs Is Nothing Then
                                                        iArrayCount = 0
                                                    Else
                                                        iArrayCount = (arrWastageRecs.Length)
                                                    End If

                                                    ReDim Preserve arrWastageRecs(iArrayCount)

                                                    arrWastageRecs(iArrayCount) = New cWastageBookDet.cWastageBookDetRec()

                                                    arrWastageRecs(iArrayCount).m_dTotalValue = objPluValue.m_dPrice * oPQ.m_dQty
                                                    arrWastageRecs(iArrayCount).m_dWeight = 0

                                                    arrWastageRecs(iArrayCount).m_lPluNo = oPQ.m_lPLUNo
                                                    arrWastageRecs(iArrayCount).m_dStockQty = oPQ.m_dQty
                                                    arrWastageRecs(iArrayCount).m_iQuantity = oPQ.m_dQty
                                                    arrWastageRecs(iArrayCount).m_szDescription = objPlu.Description
                                                    arrWastageRecs(iArrayCount).m_iPriceLevel = objPluValue.m_iPriceLevelUsed
                                                    arrWastageRecs(iArrayCount).m_dRetailPrice = objPluValue.m_dPrice
                                                    arrWastageRecs(iArrayCount).m_iModifierNo = iModifierNo

                                                    ' The modifier's factor is stored with the line, and
                                                    ' 1.0 is used when the modifier number is not in the
                                                    ' cache.
                                                    Dim objModRec As cModifiersRec = (New cModifiers).FindCache(iModifierNo)
                                                    If Not objModRec Is Nothing Then
                                                        arrWastageRecs(iArrayCount).m_dModifierFactor = objModRec.Factor
                                                    Else
                                                        arrWastageRecs(iArrayCount).m_dModifierFactor = 1.0
                                                    End If

                                                    ' Only records with a reason code above 0 change the
                                                    ' reason. The last such record's code and
                                                    ' description are sent for the whole array.
                                                    If oPQ.m_lReasonCode > 0 Then

                                                        lReasonCodeNo = oPQ.m_lReasonCode

                                                        Dim lReasonRec As cReasonCodesRec = (New cReasonCodes).FindCache(cReasonCodes.eReasonCodes.ReducePLU_21, lReasonCodeNo)

                                                        If Not lReasonRec Is Nothing Then
                                                            szReasonCodeText = lReasonRec.Description
                                                        End If

                                                    End If

                                                End If

                                            Next

                                            ' All wastage lines are sent in one call after the
                                            ' loop.
                                            SendWastageBookArray(arrWastageRecs, False, bUnattended, objThisEcr, objCurrentClerk, lReasonCodeNo, szReasonCodeText, True)

                                        End If

                                    End If

                                Else

                                    bBackOut = True

                                End If

                                objfrmPLUStockQtyAdvanced.Dispose()

                                objfrmPLUStockQtyAdvanced = Nothing

                            Else

                                ' Standard path: the job code is set now and the payload is built
                                ' after the form, so the change reaches other tills unless the
                                ' form is cancelled or the quantity is refused.
                                eSendCode = cUDPSender.eIRCJobTypes.SetPluStockQty

                                Dim lOffset As Long
                                Dim eType As cPluStockRec.eNumCountDownType
                                Dim lFindGroupOffsetForPLU As Long = cPLUCountDownGroupsDet.FindGroupForPLU(lFromPluNo)

                                Dim objPluStock As New cPluStock()

                                If lFindGroupOffsetForPLU > 0 Then

                                    lOffset = lFindGroupOffsetForPLU

                                    eType = cPluStockRec.eNumCountDownType.Group_1

                                Else

                                    lOffset = lFromPluNo

                                    eType = cPluStockRec.eNumCountDownType.Plu_0

                                End If

                                Dim objPluStockRec As cPluStockRec = objPluStock.FindCache(eType, lOffset)

                                'Start off hidden balance rec for this plu
                                If objPluStockRec Is Nothing Then
                                    ' A new record takes its count-down and below-zero settings
                                    ' from the function's flags and starts at a quantity of 0.
                                    objPluStockRec = New cPluStockRec()
                                    objPluStockRec.m_lOffset = lOffset
                                    objPluStockRec.m_bEnablePluCountdown = bEnableCountDown
                                    objPluStockRec.m_bPhohibitSaleBelowZero = Not bAllowStockBelowZero 'tick as part of above statement
                                    objPluStockRec.PluCountDownQty = 0.0#
                                    objPluStockRec.m_eType = eType
                                End If

                                objPluStockRec.SetDate(DateTime.Now)

                                Dim bEnableDisableItem As Boolean = False

                                Dim EnableDisableType As CustomControl.KeyboardControl.eItemChange = Nothing

                                Dim bSetDisabled As Boolean = False

                                ' The form edits the record and returns it in m_objPluStockRec on
                                ' OK; Cancel marks the change as backed out.
                                Dim objfrmPLUStockQty As New frmSetPluStockQty(sMainEntry, objPluStockRec, bAllowStockBelowZero)

                                objfrmPLUStockQty.ShowDialog(m_ObjBaseForm)

                                If objfrmPLUStockQty.DialogResult = DialogResult.OK Then

                                    objPluStockRec = objfrmPLUStockQty.m_objPluStockRec

                                    If Not objPluStockRec Is Nothing Then

                                        ' Quantities above 9999999 are refused with an error, and
                                        ' nothing is saved or broadcast.
                                        If objPluStockRec.PluCountDownQty > 9999999 Then

                                            bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                                            bCheckMoreCompulsions.szText = "Value Must Be < 9999999"

                                            bBackOut = True
                                            bSendUdpJob = False

                                        Else

                                            ' Works out whether keys for the target are enabled or
                                            ' disabled after the change. A positive quantity
                                            ' enables. Zero or below enables when selling below
                                            ' zero is allowed. With count-down on, zero or below
                                            ' and below zero prohibited, the item is disabled.
                                            ' Count-down off enables. So with count-down on and
                                            ' prohibited, quantity 0 disables and quantity 5
                                            ' enables.
                                            If objPluStockRec.PluCountDownQty > 0 Then

                                                bEnableDisableItem = True

                                                EnableDisableType = CustomControl.KeyboardControl.eItemChange.Enabled

                                            End If

                                            If objPluStockRec.PluCountDownQty <= 0 And objPluStockRec.m_bPhohibitSaleBelowZero = False Then
                                                bEnableDisableItem = True

                                                EnableDisableType = CustomControl.KeyboardControl.eItemChange.Enabled

                                            End If

                                            If objPluStockRec.m_bEnablePluCountdown = True AndAlso objPluStockRec.PluCountDownQty <= 0 And objPluStockRec.m_bPhohibitSaleBelowZero = True Then

                                                bSetDisabled = True

                                                EnableDisableType = CustomControl.KeyboardControl.eItemChange.Disabled

                                            End If

                                            If objPluStockRec.m_bEnablePluCountdown = False Then

                                                bEnableDisableItem = True

                                                EnableDisableType = CustomControl.KeyboardControl.eItemChange.Enabled

                                            End If

                                        End If

                                    End If

                                Else

                                    bBackOut = True

                                    bSendUdpJob = False

                                End If

                                objfrmPLUStockQty.Dispose()

                                objfrmPLUStockQty = Nothing

                                ' The payload is built from the record whether or not the change
                                ' was backed out. It carries the offset, the count-down and
                                ' prohibit flags, the quantity, the type, the record's
                                ' last-updated date and time split into parts, and the enable or
                                ' disable decision.
                                szUserData = cUDPSender.FormatSetPLUStockData(m_objPluSelectMode.m_eMode,
                                                                              lOffset,
                                                                              0,
                                                                              objPluStockRec.m_bEnablePluCountdown,
                                                                              objPluStockRec.m_bPhohibitSaleBelowZero,
                                                                              objPluStockRec.PluCountDownQty,
                                                                              eType,
                                                                              objPluStockRec.LastUpdatedDate.Day,
                                                                              objPluStockRec.LastUpdatedDate.Month,
                                                                              objPluStockRec.LastUpdatedDate.Year,
                                                                              objPluStockRec.LastUpdatedDate.Hour,
                                                                              objPluStockRec.LastUpdatedDate.Minute,
                                                                              objPluStockRec.LastUpdatedDate.Second,
                                                                              False,
                                                                              False,
                                                                              False,
                                                                              False,
                                                                              0.0#,
                                                                              cPluStockQtyBalance.cEngine.cBalanceRec.eNotifyApiState.Send_0,
                                                                              EnableDisableType)

                                ' Only a confirmed change reaches the keyboards, the stock table,
                                ' the enable or disable step and the kiosk file.
                                If bBackOut = False Then

                                    '====================================================================================================
                                    'as in the plu loadrecord
                                    'depending no Countdown qty type
                                    'if 0 return PLU stock
                                    '====================================================================================================
                                    SetKeyboardStockQtys(szAppPath, cLog.eLogType.POSVision, objPluStockRec, True)

                                    'update the stock here
                                    objPluStock.UpdateRec(objPluStockRec)

                                    ' The record is written and the stock object closed before
                                    ' keys are enabled or disabled.
                                    objPluStock.Close()
                                    objPluStock = Nothing

                                    ' The two decisions cannot both be set, since disabling needs
                                    ' count-down on with a quantity of zero or below and selling
                                    ' below zero prohibited.
                                    If bEnableDisableItem Then

                                        EnableDisableItemProc(eType,
                                                              lOffset,
                                                              EngineEnums.EnumPluSelectMode.EnableItem,
                                                              True,
                                                              "ProcessPLU",
                                                              cPluStockQtyBalance.cEngine.cBalanceRec.eNotifyApiState.Send_0,
                                                              objPluStockRec.PluCountDownQty)

                                    ElseIf bSetDisabled Then

                                        EnableDisableItemProc(eType,
                                                              lOffset,
                                                              EngineEnums.EnumPluSelectMode.DisableItem,
                                                              True,
                                                              "ProcessPLU",
                                                              cPluStockQtyBalance.cEngine.cBalanceRec.eNotifyApiState.Send_0,
                                                              objPluStockRec.PluCountDownQty)

                                    End If

                                    ' When the engine holds a kiosk object, its file is created
                                    ' again after the change.
                                    If Not m_objAcrelecKiosk Is Nothing Then

                                        m_objAcrelecKiosk.CreateFile()

                                    End If

                                End If

                            End If

                            ' Both paths, unless backed out, finish with a send carrying the
                            ' StockInstruction option.
                            If bBackOut = False Then

                                Dim objOptions As New Hashtable()
                                objOptions.Add(cProgramItems.enumProgramOptions.StockInstruction, cProgramItems.enumProgramOptions.StockInstruction)

                                Me.HandleOrderGenieSend(objOptions, True)

                            End If

                        End If

                        ' Closes the cursor opened by Find, whichever branch ran.
                        sMainEntry.Close()

                        bSetModeOff = True

                    ' Disables keys for the PLU or its count-down group. Other tills are told with
                    ' a DisableEnableItem job whose payload is the mode's integer, the offset and
                    ' the type's integer, separated by line feeds.
                    Case EngineEnums.EnumPluSelectMode.DisableItem

                        Dim eType As cPluStockRec.eNumCountDownType
                        Dim lOffset As Long
                        Dim lFindGroupOffsetForPLU As Long = cPLUCountDownGroupsDet.FindGroupForPLU(lFromPluNo)

                        If lFindGroupOffsetForPLU > 0 Then

                            lOffset = lFindGroupOffsetForPLU

                            eType = cPluStockRec.eNumCountDownType.Group_1

                        Else

                            lOffset = lFromPluNo

                            eType = cPluStockRec.eNumCountDownType.Plu_0

                        End If

                        EnableDisableItemProc(eType,
                                              lOffset,
                                              EngineEnums.EnumPluSelectMode.DisableItem,
                                              True,
                                              "ProcessPLU",
                                              cPluStockQtyBalance.cEngine.cBalanceRec.eNotifyApiState.Send_0,
                                              0)

                        eSendCode = cUDPSender.eIRCJobTypes.DisableEnableItem

                        bSendUdpJob = True

                        szUserData = CInt(m_objPluSelectMode.m_eMode) & vbLf 'disabled/enabled
                        szUserData = szUserData & lOffset & vbLf & CInt(eType) 'plu and type

                        bSetModeOff = True

                    Case EngineEnums.EnumPluSelectMode.EnableItem

                        Dim eType As cPluStockRec.eNumCountDownType
                        Dim lOffset As Long
                        Dim lFindGroupOffsetForPLU As Long = cPLUCountDownGroupsDet.FindGroupForPLU(lFromPluNo)

                        If lFindGroupOffsetForPLU > 0 Then

                            lOffset = lFindGroupOffsetForPLU

                            eType = cPluStockRec.eNumCountDownType.Group_1

                        Else

                            lOffset = lFromPluNo

                            eType = cPluStockRec.eNumCountDownType.Plu_0

                        End If

                        ' Enabling passes the cached count-down quantity to EnableDisableItemProc,
                        ' or 0 when no stock record exists for the target.
                        Dim objPluStockRec As cPluStockRec = (New cPluStock).FindCache(eType, lOffset)

                        If objPluStockRec Is Nothing Then
                            objPluStockRec = New cPluStockRec()
                            objPluStockRec.m_lOffset = lOffset
                            objPluStockRec.PluCountDownQty = 0.0#
                            objPluStockRec.m_eType = eType
                        End If

                        EnableDisableItemProc(eType,
                                              lOffset,
                                              EngineEnums.EnumPluSelectMode.EnableItem,
                                              True,
                                              "ProcessPLU",
                                              cPluStockQtyBalance.cEngine.cBalanceRec.eNotifyApiState.Send_0,
                                              objPluStockRec.PluCountDownQty)

                        ' If cDeductThread still reports the target disabled after enabling, the
                        ' press ends with the 'Turn Off StockCountDown First' error, and no
                        ' payload is built.
                        If cDeductThread.IsDisabled(eType, lOffset) = True Then

                            bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                            bCheckMoreCompulsions.szText = cUsrTxt.Txt("Cannot Enable This Item Turn Off StockCountDown First")

                        Else

                            eSendCode = cUDPSender.eIRCJobTypes.DisableEnableItem

                            bSendUdpJob = True

                            szUserData = CInt(m_objPluSelectMode.m_eMode) & vbLf
                            szUserData = szUserData & lOffset & vbLf & CInt(eType)

                            bSetModeOff = True

                        End If

                    ' Sells the PLU to a different print group. A print group in the function's
                    ' flags is used directly. Otherwise an enquiry opens on the PLU's own printer
                    ' group, and a chosen offset above 0 replaces lUsePrintGroup. The sale then
                    ' continues, and a changed line is recorded with a print-group entry after
                    ' SellPlu.
                    Case EngineEnums.EnumPluSelectMode.ChangePrintGroup

                        If objKey.KeyDisabled Then
                            bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                            m_objPluSelectMode.Reset(objJournal)

                            If Not objPlu Is Nothing Then
                                bCheckMoreCompulsions.szText = objPlu.DescriptionWithNumber & vbNewLine & cUsrTxt.Txt("Disabled")
                            Else
                                bCheckMoreCompulsions.szText = cUsrTxt.Txt("Plu Is Disabled")
                            End If

                            ProcessPLU = bCheckMoreCompulsions

                            Exit Function
                        End If

                        Dim lChangePrintGroup As Long = 0

                        If Not m_objPluSelectMode.m_objFlags Is Nothing Then

                            lChangePrintGroup = CType(m_objPluSelectMode.m_objFlags, FunctionFlags.cChangePrintGroup).m_lPrintGroup

                        End If

                        If lChangePrintGroup > 0 Then

                            lUsePrintGroup = lChangePrintGroup

                        Else

                            Dim lUsePrintGroupNo As Long = 0

                            If Not objPlu Is Nothing Then

                                lUsePrintGroupNo = objPlu.m_iPrinterGroup

                                Dim objfrmEnquiry As New frmEnquiry(frmEnquiry.eEnquiryType.ePrintGroups, objThisEcr, lUsePrintGroupNo, -1, False, False, Nothing)

                                objfrmEnquiry.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

                                objfrmEnquiry.ShowDialog(m_ObjBaseForm)

                                If objfrmEnquiry.DialogResult = DialogResult.OK Then

                                    If objfrmEnquiry.SelectedOffset > 0 Then

                                        lUsePrintGroup = objfrmEnquiry.SelectedOffset

                                    End If

                                End If

                                objfrmEnquiry.Dispose()
                                objfrmEnquiry = Nothing

                            End If

                        End If

                        m_objPluSelectMode.Reset(objJournal)

                        bSendUdpJob = False
                        bContinueSale = True
                        bSetModeOff = True

                    ' Allocates the pressed PLU to a keyboard. When the function names an
                    ' adjustment group, the PLU must belong to that group's basket; otherwise
                    ' allocation is allowed. The press always ends here, with AllocatePlu's result
                    ' or an error.
                    Case EngineEnums.EnumPluSelectMode.AllocatePLU

                        objPlu = sMainEntry.FindCache(lFromPluNo)

                        If Not objPlu Is Nothing Then

                            Dim lAdjustmentGroup As Int64 = 0

                            If Not m_objPluSelectMode.m_objFlags Is Nothing Then

                                lAdjustmentGroup = CType(m_objPluSelectMode.m_objFlags, FunctionFlags.cAllocatePLUToKeyboardFlags).m_lAdjustmentGroup

                            End If

                            Dim bAllowAllocate As Boolean = False

                            If lAdjustmentGroup > 0 Then

                                Dim objGroupsAdjMentsDtl As New cAdjustMentGroupsDetail

                                Dim szBasketsExpression As String = String.Empty

                                ' BelongsToBasket is the gate: False gives the 'Does Not Belong To
                                ' Adjustment Group' error, naming the PLU and the group.
                                bAllowAllocate = objGroupsAdjMentsDtl.BelongsToBasket(CInt(lAdjustmentGroup), objPlu, 0, szBasketsExpression, False, mainModule.gblOptions.szAppPath)

                            Else

                                bAllowAllocate = True

                            End If

                            If bAllowAllocate = True Then

                                bCheckMoreCompulsions = AllocatePlu(lFromPluNo, objKey, String.Empty, m_objPluSelectMode.m_objFlags, objFromKeyboard, objTrans, bUnattended)

                            Else

                                bCheckMoreCompulsions.bResetFunctionBarPage = False

                                bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError

                                bCheckMoreCompulsions.szText = cUsrTxt.Txt("#1 Does Not Belong To Adjustment Group #2", objPlu.DescriptionWithNumber, lAdjustmentGroup)

                            End If

                        Else

                            bCheckMoreCompulsions.bResetFunctionBarPage = False

                            bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                            bCheckMoreCompulsions.szText = cUsrTxt.Txt("PLU #1 Not Found", lFromPluNo) & vbNewLine & lFromPluNo

                        End If

                        sMainEntry.Close()

                        m_objPluSelectMode.Reset(objJournal)

                        bSendUdpJob = False
                        bSetModeOff = True

                        ProcessPLU = bCheckMoreCompulsions

                        Exit Function

                    ' Opens the PLU editor for a PLU found in the database. The record is reloaded
                    ' into objPlu first, so the edit permission comes from stored data. A PLU
                    ' without edit permission can still be edited when the function's
                    ' AllowPluNoEdit flag is set. The editor's outcome is not read, so the result
                    ' stays OK unless editing was refused.
                    Case EngineEnums.EnumPluSelectMode.EditPlu

                        If sMainEntry.Find("PluNo=" & lFromPluNo, False) Then

                            objPlu.InitFromDatabase(sMainEntry)

                            Dim bAllowPluEdit As Boolean = objPlu.m_bAllowPluEditFromFunction

                            'oride for the pluqty found in stockimages
                            ' so at least allow stockimage record to be updated
                            If bAllowPluEdit = False AndAlso Not m_objPluSelectMode.m_objFlags Is Nothing AndAlso CType(m_objPluSelectMode.m_objFlags, FunctionFlags.cEditPluFlags).GetFlag(FunctionFlags.cEditPluFlags.Flags.EditPlu_btn_AllowPluNoEdit) Then

                                bAllowPluEdit = True

                            End If

                            If bAllowPluEdit Then

                                EditPlu(lFromPluNo, objKey, String.Empty, m_objPluSelectMode.m_objFlags, objFromKeyboard, objTrans)

                            Else

                                bCheckMoreCompulsions.bResetFunctionBarPage = False

                                bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                                bCheckMoreCompulsions.szText = cUsrTxt.Txt("Cannot Edit") & vbNewLine & objPlu.DescriptionWithNumber

                            End If

                        Else

                            bCheckMoreCompulsions.bResetFunctionBarPage = False

                            bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                            bCheckMoreCompulsions.szText = cUsrTxt.Txt("PLU Not Found") & vbNewLine & lFromPluNo

                        End If

                        sMainEntry.Close()

                        m_objPluSelectMode.Reset(objJournal)

                        bSendUdpJob = False
                        bSetModeOff = True

                        ProcessPLU = bCheckMoreCompulsions

                        Exit Function

                    ' Asks for a price before the sale. A price that is too low or too high, a
                    ' cancel, or a PLU that does not allow overrides all clear the mode. A valid
                    ' price keeps the mode active, so the sale below can detect it and use
                    ' dPriceEntry.
                    Case EngineEnums.EnumPluSelectMode.PriceOveride

                        'Force User To Enter PLU Price Instead Of Entering Number

                        If objKey.KeyDisabled Then
                            bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                            m_objPluSelectMode.Reset(objJournal)

                            If Not objPlu Is Nothing Then
                                bCheckMoreCompulsions.szText = objPlu.DescriptionWithNumber & vbNewLine & cUsrTxt.Txt("Disabled")
                            Else
                                bCheckMoreCompulsions.szText = cUsrTxt.Txt("Plu Is Disabled")
                            End If

                            ProcessPLU = bCheckMoreCompulsions

                            Exit Function
                        End If

                        If Not objPlu Is Nothing Then

                            If objPlu.m_bAllowPriceOveride Then

                                Dim objfrmDialogNumPad As New frmPriceEntry()

                                objfrmDialogNumPad.MaxEntryLength = 8

                                If objPlu.m_eCreditPluType <> cTransItem.eCreditType.none Then

                                    objfrmDialogNumPad.Title = cUsrTxt.Txt("Enter Value")

                                End If

                                objfrmDialogNumPad.ShowDialog(m_ObjBaseForm)

                                If objfrmDialogNumPad.DialogResult = DialogResult.OK Then

                                    dPriceEntry = objfrmDialogNumPad.ReturnValue

                                    ' Minimum and maximum apply only when above 0. With a minimum
                                    ' of 1.00, an entry of 0.50 fails with 'Price Must Be >' and
                                    ' the mode is cleared, while 1.00 itself passes.
                                    If objPlu.MinOpenValue > 0.0# Then

                                        If dPriceEntry < objPlu.MinOpenValue Then

                                            bCheckMoreCompulsions.szText = cUsrTxt.Txt("Price Must Be >") & " " & FormatVal(objPlu.MinOpenValue)

                                            dPriceEntry = 0.0#

                                            m_objPluSelectMode.Reset(objJournal)

                                            bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                                            bCheckMoreCompulsions.bResetFunctionBarPage = False

                                        End If

                                    End If

                                    If objPlu.MaxOpenValue > 0.0# Then

                                        If dPriceEntry > objPlu.MaxOpenValue Then

                                            bCheckMoreCompulsions.szText = cUsrTxt.Txt("Price Must Be <") & " " & FormatVal(objPlu.MaxOpenValue)

                                            dPriceEntry = 0.0#

                                            m_objPluSelectMode.Reset(objJournal)

                                            bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                                            bCheckMoreCompulsions.bResetFunctionBarPage = False

                                        End If

                                    End If

                                Else

                                    ' Cancelling clears the mode without an error, so the test
                                    ' after the Select returns the running result as OK.
                                    m_objPluSelectMode.Reset(objJournal)

                                End If

                                bSendUdpJob = False

                                objfrmDialogNumPad.Dispose()
                                objfrmDialogNumPad = Nothing

                            Else

                                m_objPluSelectMode.Reset(objJournal)

                                bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                                bCheckMoreCompulsions.bResetFunctionBarPage = False

                                bCheckMoreCompulsions.szText = objPlu.DescriptionWithNumber & vbNewLine & cUsrTxt.Txt("Price Override Not Allowed")

                            End If

                        Else

                            m_objPluSelectMode.Reset(objJournal)

                            bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                            bCheckMoreCompulsions.bResetFunctionBarPage = False

                            bCheckMoreCompulsions.szText = cUsrTxt.Txt("Invalid PLU")

                        End If

                        ' Every failure or cancel above clears the mode, and that is how this test
                        ' tells them apart from success. Only a valid price goes on, with the mode
                        ' kept so the sale can apply it.
                        If m_objPluSelectMode.m_eMode = EngineEnums.EnumPluSelectMode.None Then
                            ProcessPLU = bCheckMoreCompulsions
                            Exit Function
                        End If

                        bSetModeOff = False
                        bContinueSale = True 'NEED TO CONTINUE PROCESSING

                End Select 'pluselect mode

                ' The global BroadcastStockChanges flag is passed along with the job code, the
                ' payload and the log type.
                If bSendUdpJob Then

                    RunUDPJob(mainModule.gblOptions.szAppPath, eSendCode, szUserData, objThisEcr, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.BroadcastStockChanges), True, True, eLogTypeUsedForKeyStockUpdate)

                End If

                If bSetModeOff = True Then

                    m_objPluSelectMode.Reset(objJournal)

                End If

                ' Modes that did not ask to continue end the press here. The variant, print-group,
                ' price-check sell and price-entry cases go on to the sale checks below.
                If bContinueSale = False Then

                    ProcessPLU = bCheckMoreCompulsions

                    Exit Function

                End If

            End If 'plu mode

            ' Add PLU to trans
            If Not objKey Is Nothing Then

                ' A key counts as disabled if it shows disabled, or if the count-down reports the
                ' PLU number disabled. Only the Plu_0 type is checked here, using lFromPluNo; a
                ' group is not checked.
                Dim bKeyDisabled As Boolean = objKey.KeyDisabled

                If Not bKeyDisabled Then

                    bKeyDisabled = cDeductThread.IsDisabled(cPluStockRec.eNumCountDownType.Plu_0, lFromPluNo)

                End If

                If bKeyDisabled Then

                    bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError

                    If Not objPlu Is Nothing Then
                        bCheckMoreCompulsions.szText = objPlu.DescriptionWithNumber & vbNewLine & cUsrTxt.Txt("Disabled")
                    Else
                        bCheckMoreCompulsions.szText = cUsrTxt.Txt("Plu Is Disabled")
                    End If

                    ProcessPLU = bCheckMoreCompulsions

                    Exit Function

                End If

            End If

            ' The select-mode actions above can run without a transaction, but selling cannot.
            If objTrans Is Nothing Then

                bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                bCheckMoreCompulsions.szText = cUsrTxt.NoTransaction

                ProcessPLU = bCheckMoreCompulsions

                Exit Function

            End If

            ' Ask to reprint last bill
            If objTrans.BillPrintTime.Year > 1900 AndAlso objTrans.LastBillPrintTimeWarning <> objTrans.BillPrintTime Then 'got a genuine new bill print

                Dim eButtonSelected As frmPopupBase.eButtonSelected

                ' The question is asked only on attended tills with the BillPrintTimeout option;
                ' otherwise the press carries on as if OK was chosen. Cancel ends the press with
                ' an error and no text.
                If bUnattended = False Then

                    If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.BillPrintTimeout) Then

                        eButtonSelected = SafeShowMsgBox(cUsrTxt.Txt("Warning"),
                                                         cUsrTxt.Txt("Bill Has Been Printed Continue ?"),
                                                         30,
                                                         cUsrTxt.Txt("OK"),
                                                         cUsrTxt.Txt("Cancel"),
                                                         String.Empty,
                                                         String.Empty,
                                                         frmPopupBase.eButtonSelected.eButton2)

                    Else

                        eButtonSelected = frmPopupBase.eButtonSelected.eButton1

                    End If

                Else

                    eButtonSelected = frmPopupBase.eButtonSelected.eButton1

                End If

                If eButtonSelected <> frmPopupBase.eButtonSelected.eButton1 Then

                    bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                    ProcessPLU = bCheckMoreCompulsions

                    Exit Function

                End If

                objTrans.LastBillPrintTimeWarning = objTrans.BillPrintTime

            End If

            If Not objTrans Is Nothing Then

                ' cannot add to subtotaled trans
                If objTrans.DoneSubTotal Then

                    If Me.CurrentMode = EngineEnums.eMode.eSalesMode Then

                        objTrans.RemoveSubTotalLines(mainModule.gblOptions.szAppPath, cLog.eLogType.KeyStockUpdates, objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, objThisEcr, objSalesBroadcast, True, objRearForm, objRearDisplay, objCCTVDevice)

                    End If

                    If objTrans.DoneSubTotal Then
                        bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                        bCheckMoreCompulsions.szText = cUsrTxt.Txt("Not Allowed In SubTotal")

                        ProcessPLU = bCheckMoreCompulsions

                        Exit Function
                    End If

                End If

                'check whether we are about to multiply or whether we are overriding the qty
                Dim bUseQty As Boolean = True

                ' The keypad quantity is consumed and the keypad reset on every press, so a typed
                ' multiplier applies once, and 0 becomes 1. A positive dUseQty then overrides it:
                ' keypad 3 with dUseQty 0 sells 3, and with dUseQty 2 sells 2.
                If Not m_ObjKeyPad Is Nothing Then
                    dPluQty = m_ObjKeyPad.QtyValue
                    ResetKeyPad(bUnattended)
                    If dPluQty = 0 Then
                        dPluQty = 1 'default qty 1
                    End If
                Else
                    dPluQty = 1
                End If

                If dUseQty > 0 Then
                    dPluQty = dUseQty
                End If

                ' Any quantity above 32767 is refused before the other checks: 40000 gives 'Over
                ' Limitation'.
                If dPluQty > 32767 Then
                    bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                    bCheckMoreCompulsions.szText = cUsrTxt.Txt("Over Limitation")

                    ProcessPLU = bCheckMoreCompulsions

                    Exit Function
                End If

                ' Multiplied sales get two extra checks. A weighed PLU cannot be multiplied. A
                ' count-down PLU that prohibits going below zero cannot sell more than it has
                ' left: with 3 left, a quantity of 4 fails with 'PLU only has 3 available'. A
                ' single item is not tested here.
                If dPluQty > 1 AndAlso Not objPlu Is Nothing Then

                    If objPlu.m_bIsWeightPlu Then
                        'can't multiply number with weight plu
                        bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                        bCheckMoreCompulsions.szText = cUsrTxt.Txt("Max Quantity 1 On Weight Items")

                        ProcessPLU = bCheckMoreCompulsions

                        Exit Function
                    End If

                    Dim objPluStockRec As cPluStockRec = GetStockRecForPLU(objPlu.m_lPluNo)

                    If Not objPluStockRec Is Nothing Then

                        If objPluStockRec.m_bEnablePluCountdown = True Then

                            If objPluStockRec.m_bPhohibitSaleBelowZero = True Then

                                If dPluQty > objPluStockRec.PluCountDownQty Then

                                    bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    bCheckMoreCompulsions.szText = cUsrTxt.Txt("PLU only has #1 available", CStr(objPluStockRec.PluCountDownQty))

                                    ProcessPLU = bCheckMoreCompulsions

                                    Exit Function

                                End If

                            End If

                        End If

                    End If

                End If

                ' A global maximum above 0 caps multiplied quantities. With a maximum of 10, a
                ' quantity of 12 opens a popup: OK refuses, and Override needs a clerk with
                ' AllowMaxQtyCoversOverride, either the current clerk or another who logs on. The
                ' overriding clerk is recorded on the key event. Unattended tills refuse.
                If cGlobalOptions.GetOption.m_MaxMultiplyNo > 0 Then

                    If dPluQty > cGlobalOptions.GetOption.m_MaxMultiplyNo Then

                        Dim bOverrideQty As Boolean = False

                        Dim objClerkSecurityOverride As cClerkSecurityOverrideResult = Nothing

                        Dim retval As frmPopupBase.eButtonSelected

                        If bUnattended = False Then
                            retval = SafeShowMsgBox(cUsrTxt.Txt("Over Limitation"),
                                                    cUsrTxt.Txt("Max Quantity #1", cGlobalOptions.GetOption.m_MaxMultiplyNo),
                                                    30,
                                                    cUsrTxt.Txt("OK"),
                                                    cUsrTxt.Txt("Override"),
                                                    String.Empty,
                                                    String.Empty,
                                                    frmPopupBase.eButtonSelected.eButton1)
                        Else
                            retval = frmPopupBase.eButtonSelected.eButton1
                        End If

                        If retval = frmPopupBase.eButtonSelected.eButton2 Then

                            If Not objClerkSecurity Is Nothing Then

                                bOverrideQty = objClerkSecurity.m_bAllowMaxQtyCoversOverride

                            End If

                            If bOverrideQty = False Then

                                objClerkSecurityOverride = ClerkSecurityOverride(objCurrentClerk, cUsrTxt.Txt("You Are Not Allowed To Override Max Plu Quantity"), bUnattended, objTrans, False)

                                If Not objClerkSecurityOverride.m_objClerkSecurity Is Nothing Then

                                    bOverrideQty = objClerkSecurityOverride.m_objClerkSecurity.m_bAllowMaxQtyCoversOverride

                                    If bOverrideQty = True Then

                                        objKeyEventArgs.SecurityClerkOverride = objClerkSecurityOverride.m_lClerkUsed

                                    End If
                                End If

                                If bOverrideQty = False Then

                                    bCheckMoreCompulsions.bResetFunctionBarPage = False

                                    bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    bCheckMoreCompulsions.szText = cUsrTxt.Txt("Access Denied")

                                End If

                            End If

                        Else

                            ' Choosing OK refuses the quantity without adding any text of its own.
                            bCheckMoreCompulsions.bResetFunctionBarPage = False

                            bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError

                        End If

                        If bOverrideQty = False Then

                            ProcessPLU = bCheckMoreCompulsions

                            Exit Function

                        End If

                    End If

                End If

                ' Check for seat no
                If objTrans.CurrentSeatNo < 0 Then
                    bCheckMoreCompulsions.szText = cUsrTxt.Txt("Enter Table / Seat Number")
                    bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError

                    ProcessPLU = bCheckMoreCompulsions

                    Exit Function
                End If

                ' Add item to trans
                If Not objPlu Is Nothing Then

                    ' While a looping condiment list is open, a PLU flagged to use the main
                    ' quantity takes the main item's quantity instead of the keypad's. A main of 2
                    ' gives 2, and a refunded main of 2 gives -2. This comes after the keypad
                    ' limits above, so only the PLU's own limits below apply to the copied value.
                    If Not objTrans.ActiveCondiment.NonLoopCondiment AndAlso objPlu.CondimentUseMainPLUQty AndAlso objTrans.ActiveCondiment.MainPluKey.Length > 0 Then

                        Dim objMainPluItem As cTransItem = objTrans.Item(objTrans.ActiveCondiment.MainPluKey)

                        If Not objMainPluItem Is Nothing Then

                            If objMainPluItem.Refunded Then
                                dPluQty = objMainPluItem.Quantity * -1
                                bQtyFromRefundedMain = True
                            Else
                                dPluQty = objMainPluItem.Quantity
                            End If

                        End If

                    End If

                    ' Minimum and maximum multiply apply only when set above 0. With a minimum of
                    ' 2, a quantity of 1 fails; with a maximum of 6, a quantity of 8 fails.
                    If objPlu.m_lMinMultiPly > 0 AndAlso dPluQty < objPlu.m_lMinMultiPly Then

                        bCheckMoreCompulsions.szText = cUsrTxt.Txt("Quantity Must Be Greater Than") & " " & objPlu.m_lMinMultiPly
                        bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError

                        ProcessPLU = bCheckMoreCompulsions

                        Exit Function

                    End If

                    If objPlu.m_lMaxMultiPly > 0 AndAlso dPluQty > objPlu.m_lMaxMultiPly Then

                        bCheckMoreCompulsions.szText = cUsrTxt.Txt("Quantity Must Be Less Than") & " " & objPlu.m_lMaxMultiPly
                        bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError

                        ProcessPLU = bCheckMoreCompulsions

                        Exit Function

                    End If

                    ' This checks the quantity already in the transaction plus this sale. With a
                    ' limit of 2, a press is refused once two are on the bill.
                    If objPlu.m_iMaxQtyPerSale > 0 AndAlso objTrans.GetPluQty(objPlu.m_lPluNo) + dPluQty > objPlu.m_iMaxQtyPerSale Then

                        bCheckMoreCompulsions.szText = cUsrTxt.Txt("Cannot Sell More Than") & " " & objPlu.m_iMaxQtyPerSale
                        bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError

                        ProcessPLU = bCheckMoreCompulsions

                        Exit Function

                    End If

                    ' CheckEvent can refuse the item under the modifier in force, and its error is
                    ' returned unchanged.
                    CheckEvent(bCheckMoreCompulsions, objPlu, objTrans, iModifierNo)

                    If bCheckMoreCompulsions.iRetCode <> EngineEnums.eNumRetCode.ResultOK Then

                        ProcessPLU = bCheckMoreCompulsions

                        Exit Function

                    End If

                    'if unattended we are from barcode ETC So only from keyboard do we display
                    If bUnattended = False Then

                        ' Notes on selling come from the PLU's AutoShowNotes setting, not from a
                        ' select mode, so image and QR permissions are read from the PluNote
                        ' function's definition. Wastage transactions skip them. Cancel in the
                        ' notes ends the press, and a PLU with nothing to load counts as OK.
                        If objTrans.WastageFlags.IsWastage = False AndAlso objPlu.m_bAutoShowNotes = True Then

                            Dim nextButtonSelected As DialogResult

                            Dim objFunctions As New cFunctions

                            Dim bAllowPluImagesToBeShown As Boolean = False
                            Dim bAllowPluQrCodeToBeShown As Boolean = False

                            Dim objFunctionRec As cFunctionsRec = objFunctions.FindFunctionByType(cFunctions.FunctionKey.PluNote_btn)

                            If Not objFunctionRec Is Nothing Then

                                With New FunctionFlags.cPLUInfo(objFunctionRec)

                                    bAllowPluImagesToBeShown = .GetFlag(FunctionFlags.cPLUInfo.Flags.PluNotes_btn_AllowPluImagesToBeShown)

                                    bAllowPluQrCodeToBeShown = .GetFlag(FunctionFlags.cPLUInfo.Flags.PluNotes_btn_AllowPluQrCodeToBeShown)

                                End With

                            End If

                            Dim objPluNotes As frmPluNotes = New frmPluNotes(bAllowPluImagesToBeShown, objCurrentClerk, bAllowPluQrCodeToBeShown)

                            If objPluNotes.LoadData(objPlu, True) = True Then

                                objPluNotes.ShowDialog(m_ObjBaseForm)

                                nextButtonSelected = objPluNotes.DialogResult

                            Else

                                nextButtonSelected = DialogResult.OK

                            End If

                            objPluNotes.Dispose()
                            objPluNotes = Nothing

                            If nextButtonSelected = DialogResult.Cancel Then

                                bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                                ProcessPLU = bCheckMoreCompulsions

                                Exit Function

                            End If

                        End If

                    End If

                    ' Compulsory prompts run unless the DisableCompulsonsOnly flag is set. A
                    ' failure returns their own result, not the running one.
                    If Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.DisableCompulsonsOnly) Then

                        bCheckCompulsons = CheckCompulsons(objJournal, objTrans, True, objPlu, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, objThisEcr)

                        If bCheckCompulsons.iRetCode <> EngineEnums.eNumRetCode.ResultOK Then

                            ProcessPLU = bCheckCompulsons

                            Exit Function

                        End If

                    End If

                    ' A transaction without a price level yet gets the terminal's default level
                    ' before the PLU is priced.
                    If objTrans.PriceLevel < 1 Then
                        objTrans.SetPriceLevel(m_objStatusBarBottom, False, objThisEcr.DefaultPriceLevel, False, objThisEcr, True)
                    End If

                    ' check to see if transaction price level has changed.
                    If objTrans.ActiveCondiment.MainPluKey.Length = 0 Then 'Don't change price level whilst selling condiments

                        ' CheckRevertBack is given the sell level and runs only when no condiment
                        ' list is active.
                        objTrans.CheckRevertBack(m_objStatusBarBottom, objJournal, Nothing, Me.CurrencySymbol, objCurrentClerk, objThisEcr, objSalesBroadcast, objCCTVDevice, objRearForm, iSellPriceLevel)
                    End If

                    ' The price and the level actually used come from GetPluValue. Later steps may
                    ' replace the price, but iPriceLevelUsed is the level SellPlu records.
                    objPluValue = GetPluValue(objTrans, iSellPriceLevel, objPlu, iModifierNo)

                    iPriceLevelUsed = objPluValue.m_iPriceLevelUsed
                    dItemPrice = objPluValue.m_dPrice

                    ' Any zero or negative quantity reaching this point is sold as 1, except
                    ' one copied from a refunded main item.
                    If dPluQty <= 0 AndAlso Not (bQtyFromRefundedMain AndAlso dPluQty < 0) Then
                        dPluQty = 1
                    End If

                    'gets here if using PriceOveride
                    If m_objPluSelectMode.m_eMode = EngineEnums.EnumPluSelectMode.PriceOveride Then

                        ' An accepted price entry from the select mode replaces the looked-up
                        ' price, and the mode is cleared now that it has been used.
                        bPriceAmended = True
                        dItemPrice = dPriceEntry
                        m_objPluSelectMode.Reset(objJournal)

                    End If

                    If bUnattended = False Then

                        ' Refusal counters: for each RefusalCounter event active at this location
                        ' with a first offset above 0, a counter keyed by that offset is kept. The
                        ' first time an offset is seen, a counter is only created. Once its
                        ' TransCount reaches the second offset, the reason code's text is shown,
                        ' OK adds a customer validation line, and the counter restarts at 0 either
                        ' way. With a second offset of 5, counts of 5 and more trigger the prompt.
                        Dim objTimedEvent2() As cTimedEventRec = objTimedEvent.InEvents(cTimedEventRec.eEventTypes.RefusalCounter, objThisEcr.EcrLocation)

                        If Not objTimedEvent2 Is Nothing Then

                            For Each objTEV As cTimedEventRec In objTimedEvent2

                                If objTEV.m_Offset1 > 0 Then

                                    Dim objAgeCountTickers As cAgeCountTickers = Nothing

                                    If Not m_collResfusalTransCounters Is Nothing Then

                                        If m_collResfusalTransCounters.ContainsKey(objTEV.m_Offset1) Then

                                            objAgeCountTickers = CType(m_collResfusalTransCounters.Item(objTEV.m_Offset1), cAgeCountTickers)

                                            If Not objAgeCountTickers Is Nothing Then

                                                If objTEV.m_Offset2 > 0 Then

                                                    If objAgeCountTickers.TransCount >= objTEV.m_Offset2 Then

                                                        Dim objReasonCode As cReasonCodesRec = (New cReasonCodes).FindCache(cReasonCodes.eReasonCodes.RefusalTimeOut_7, objTEV.m_Offset1)

                                                        If Not objReasonCode Is Nothing Then

                                                            If bUnattended = False Then

                                                                If SafeShowMsgBox("", objReasonCode.Description, 30, "OK", "Cancel", "", "", frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton1 Then

                                                                    If objReasonCode.m_lCodeNo > 0 Then

                                                                        objTrans.AddCustomerValidation(objJournal, objThisEcr, objReasonCode.m_lCodeNo, 0, objCurrentClerk, objKeyEventArgs.SecurityClerkOverride)

                                                                    End If

                                                                End If

                                                            End If

                                                        End If

                                                        objAgeCountTickers.TransCount = 0

                                                    End If

                                                End If

                                            End If
                                        Else
                                            objAgeCountTickers = New cAgeCountTickers()

                                            m_collResfusalTransCounters.Add(objTEV.m_Offset1, objAgeCountTickers)

                                        End If

                                    End If

                                End If

                            Next

                        End If
                    End If

                    ' ask if customer is old enough
                    If objPlu.m_lAgeLimit > 0 Then

                        ' Age-restricted PLUs get a counter per age limit, created on first use,
                        ' which the AgeEvery events below read.
                        If Not m_collAgeTransCounters Is Nothing Then

                            Dim objAgeCountTickers As cAgeCountTickers

                            If m_collAgeTransCounters.ContainsKey(objPlu.m_lAgeLimit) Then

                                objAgeCountTickers = CType(m_collAgeTransCounters.Item(objPlu.m_lAgeLimit), cAgeCountTickers)

                            Else
                                objAgeCountTickers = New cAgeCountTickers()

                                m_collAgeTransCounters.Add(objPlu.m_lAgeLimit, objAgeCountTickers)

                            End If

                        End If

                        ' The age prompt is skipped on unattended tills, in wastage transactions,
                        ' and when an AgeOverride event is active. An event with first offset 0
                        ' covers every age, and one whose offset equals this PLU's limit covers
                        ' only that age.
                        Dim bAskAgeCheck As Boolean = True

                        If bUnattended = False Then

                            If objTrans.WastageFlags.IsWastage = True Then

                                bAskAgeCheck = False

                            Else

                                Dim objTimedEvent2() As cTimedEventRec = objTimedEvent.InEvents(cTimedEventRec.eEventTypes.AgeOverride, objThisEcr.EcrLocation)

                                If Not objTimedEvent2 Is Nothing Then

                                    For Each objTEV As cTimedEventRec In objTimedEvent2

                                        If objTEV.m_Offset1 > 0 Then

                                            If objTEV.m_Offset1 = objPlu.m_lAgeLimit Then

                                                bAskAgeCheck = False

                                            End If
                                        Else
                                            bAskAgeCheck = False

                                        End If

                                    Next

                                End If

                            End If

                        Else
                            bAskAgeCheck = False

                        End If

                        If bAskAgeCheck = True Then

                            ' An AgeEvery event for this exact age with a second offset above 0
                            ' asks only every so many transactions. With 3, a counter below 3
                            ' skips the prompt, and at 3 or more the prompt shows and the counter
                            ' restarts at 0.
                            Dim objTimedEvent2() As cTimedEventRec = objTimedEvent.InEvents(cTimedEventRec.eEventTypes.AgeEvery, objThisEcr.EcrLocation)

                            If Not objTimedEvent2 Is Nothing Then

                                For Each objTEV As cTimedEventRec In objTimedEvent2

                                    If objTEV.m_Offset1 > 0 Then

                                        If objTEV.m_Offset1 = objPlu.m_lAgeLimit Then
                                            Dim objAgeCountTickers As cAgeCountTickers = Nothing

                                            If Not m_collAgeTransCounters Is Nothing Then

                                                If m_collAgeTransCounters.ContainsKey(objPlu.m_lAgeLimit) Then

                                                    objAgeCountTickers = CType(m_collAgeTransCounters.Item(objPlu.m_lAgeLimit), cAgeCountTickers)

                                                    If Not objAgeCountTickers Is Nothing Then

                                                        If objTEV.m_Offset2 > 0 Then

                                                            If objAgeCountTickers.TransCount < objTEV.m_Offset2 Then

                                                                bAskAgeCheck = False

                                                            Else
                                                                objAgeCountTickers.TransCount = 0

                                                            End If

                                                        End If

                                                    End If

                                                End If

                                            End If

                                        End If

                                    End If

                                Next

                            End If

                            If bAskAgeCheck = True Then

                                ' Only an age limit above the highest one already confirmed on
                                ' this transaction is asked. After confirming 18, an item limited
                                ' to 16 is not asked, and one limited to 21 is.
                                If objPlu.m_lAgeLimit > objTrans.LastAgeCheck Then

                                    Dim szOutPut As String = String.Empty

                                    Dim dTodaysDate As DateTime = DateTime.Now

                                    ' The birth date shown is today moved back by the age limit,
                                    ' so for 18 it is the date 18 years ago; a customer born on or
                                    ' before it is old enough.
                                    Dim iValue As Integer = objPlu.m_lAgeLimit * -1
                                    dTodaysDate = dTodaysDate.AddYears(iValue)

                                    Dim eButtonSelected As frmPopupBase.eButtonSelected

                                    ' At a kiosk the customer's Yes is not enough: a staff member
                                    ' must log on with kiosk management rights, or the answer
                                    ' becomes No. Other tills accept Yes directly. No is the
                                    ' default button in both.
                                    If objThisEcr.PosMode = cECRRec.eNumPosMode.Kiosk Then

                                        Dim bAllowKioksOverride As Boolean = False

                                        szOutPut &= cUsrTxt.Txt("Is Customer Age On Or Above") & " " & objPlu.m_lAgeLimit & vbNewLine

                                        If bUnattended = False Then
                                            eButtonSelected = SafeShowMsgBox(cUsrTxt.Txt("Age Check"),
                                                                             szOutPut,
                                                                             60,
                                                                             cUsrTxt.Txt("Yes"),
                                                                             cUsrTxt.Txt("No"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
                                        Else
                                            eButtonSelected = frmPopupBase.eButtonSelected.eButton2
                                        End If

                                        If eButtonSelected = frmPopupBase.eButtonSelected.eButton1 Then

                                            Dim objClerkSecurityOverride As cClerkSecurityOverrideResult = ClerkSecurityOverride(objCurrentClerk, cUsrTxt.Txt("Enter Store Logon"), bUnattended, objTrans, False)

                                            If Not objClerkSecurityOverride.m_objClerkSecurity Is Nothing Then

                                                bAllowKioksOverride = objClerkSecurityOverride.m_objClerkSecurity.m_bAllowKioskManagement

                                                If bAllowKioksOverride = True Then

                                                    objKeyEventArgs.SecurityClerkOverride = objClerkSecurityOverride.m_lClerkUsed

                                                End If
                                            End If

                                            If bAllowKioksOverride = True Then
                                                eButtonSelected = frmPopupBase.eButtonSelected.eButton1

                                            Else
                                                eButtonSelected = frmPopupBase.eButtonSelected.eButton2

                                            End If
                                        End If

                                    Else

                                        szOutPut &= cUsrTxt.Txt("Is Customers Age On Or Above") & " " & objPlu.m_lAgeLimit & vbNewLine
                                        szOutPut &= cUsrTxt.Txt("Is Birthday On Or Before") & " " & cUtilities.FormatDateString(dTodaysDate, False, "/")

                                        If bUnattended = False Then
                                            eButtonSelected = SafeShowMsgBox(cUsrTxt.Txt("Age Check"),
                                                                             szOutPut,
                                                                             60,
                                                                             cUsrTxt.Txt("Yes"),
                                                                             cUsrTxt.Txt("No"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
                                        Else
                                            eButtonSelected = frmPopupBase.eButtonSelected.eButton2
                                        End If

                                    End If

                                    ' Both answers are logged as age verification lines. Only Yes
                                    ' raises LastAgeCheck, and No ends the press with 'Customer Is
                                    ' Not Old Enough'.
                                    If eButtonSelected = frmPopupBase.eButtonSelected.eButton1 Then

                                        objTrans.AddAgeVerifyLine(objJournal, CurrencySymbolFormatted, objPlu.m_lAgeLimit, True, objCurrentClerk, objThisEcr, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride)

                                        objTrans.LastAgeCheck = objPlu.m_lAgeLimit

                                    Else

                                        objTrans.AddAgeVerifyLine(objJournal, CurrencySymbolFormatted, objPlu.m_lAgeLimit, False, objCurrentClerk, objThisEcr, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride)

                                        bCheckMoreCompulsions.szText = cUsrTxt.Txt("Customer Is Not Old Enough")
                                        bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError

                                        ProcessPLU = bCheckMoreCompulsions

                                        Exit Function

                                    End If

                                End If

                            End If

                        End If

                    End If

                    ' DoAllergenPrompt can refuse the item through the running result.
                    DoAllergenPrompt(objTrans, objPlu, bUnattended, bCheckMoreCompulsions)

                    If bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError Then

                        ProcessPLU = bCheckMoreCompulsions

                        Exit Function

                    End If

                    ' When the last loyalty card on the transaction carries dietary data, the PLU
                    ' is checked against it. The AllergenAndDietarySuitabilityMethod option
                    ' selects the dietary-requirement table or the allergen table. Every issue
                    ' found is joined with new lines into the error, and the item is not sold.
                    Dim objLoyaltyCard As cTransactionItems.cLoyaltyInfo = objTrans.GetLastLoyaltyCard

                    If Not objLoyaltyCard Is Nothing Then

                        If objLoyaltyCard.DietReqData.Length > 0 Then

                            Dim objPluDietReq As IPluDietReq

                            If EposDatabase.cGlobalOptions.GetOption.m_eAllergenAndDietarySuitabilityMethod = cOptionsRec.eAllergenAndDietarySuitabilityMethod.EPOS_0 Then

                                objPluDietReq = (New cPLUDietReq).FindCache(objPlu.m_lPluNo)

                            Else

                                objPluDietReq = (New cPLUAllergens).FindCache(objPlu.m_lPluNo)

                            End If

                            If Not objPluDietReq Is Nothing Then
                                Dim objPluReqIssues As ArrayList = objPluDietReq.CheckRequirements(objLoyaltyCard.DietReqData)

                                If objPluReqIssues.Count > 0 Then
                                    Dim szPluReqIssues As String = String.Empty

                                    For iLoop As Integer = 0 To objPluReqIssues.Count - 1
                                        If szPluReqIssues.Length > 0 Then
                                            szPluReqIssues &= vbNewLine
                                        End If
                                        szPluReqIssues &= cUtilities.ObjectToString(objPluReqIssues(iLoop))
                                    Next

                                    bCheckMoreCompulsions.szText = szPluReqIssues
                                    bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    ProcessPLU = bCheckMoreCompulsions

                                    Exit Function
                                End If

                            End If
                        End If
                    End If

                    ' A caller-supplied price comes last and wins over both the looked-up price
                    ' and a price entered in select mode.
                    If bPriceOverride Then
                        dItemPrice = dPrice
                    End If

                    ' Top-up checks run twice: here with the fourth argument True, and again just
                    ' before SellPlu with False. Either failure ends the press with the check's
                    ' text.
                    objReturnKey = CheckTopupServices(objThisEcr, szAppPath, objPlu.m_eCreditPluType, True, dItemPrice, lUsedPrice_TopUpServicesID, objTrans)

                    If objReturnKey.iRetCode <> EngineEnums.eNumRetCode.ResultOK Then

                        bCheckMoreCompulsions.bResetFunctionBarPage = False
                        bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                        bCheckMoreCompulsions.szText = objReturnKey.szText

                        ProcessPLU = bCheckMoreCompulsions

                        Exit Function
                    End If

                    ' An open-price PLU (override allowed, price 0, zero sales not allowed) asks
                    ' for its price. Cancelling, or any unattended till, ends the press quietly
                    ' with OK and no text. An entered price is checked against the PLU's minimum
                    ' and maximum when they are above 0; with a maximum of 20.00, an entry of
                    ' 25.00 fails.
                    If objPlu.m_bAllowPriceOveride = True And dItemPrice = 0.0# AndAlso Not objPlu.m_bAllowZeroPriceSale Then

                        Dim dNewPrice As Decimal = 0D

                        Dim eDialogResult As DialogResult

                        If bUnattended = False Then

                            Dim objfrmDialogNumPad As New frmPriceEntry()
                            objfrmDialogNumPad.MaxEntryLength = 8

                            If objPlu.m_eCreditPluType <> cTransItem.eCreditType.none Then

                                objfrmDialogNumPad.Title = cUsrTxt.Txt("Enter Value")

                            End If

                            objfrmDialogNumPad.ShowDialog(m_ObjBaseForm)

                            eDialogResult = objfrmDialogNumPad.DialogResult

                            If eDialogResult = DialogResult.OK Then

                                dNewPrice = objfrmDialogNumPad.ReturnValue

                            End If

                            objfrmDialogNumPad.Dispose()
                            objfrmDialogNumPad = Nothing

                        Else

                            eDialogResult = DialogResult.Cancel

                        End If

                        If eDialogResult <> DialogResult.OK Then
                            bCheckMoreCompulsions.szText = String.Empty
                            bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultOK

                            ProcessPLU = bCheckMoreCompulsions

                            Exit Function

                        Else

                            dItemPrice = dNewPrice

                            bPriceAmended = True

                            If objPlu.MinOpenValue > 0.0# Then

                                If dItemPrice < objPlu.MinOpenValue Then

                                    bCheckMoreCompulsions.szText = cUsrTxt.Txt("Price Must Be >=") & " " & FormatVal(objPlu.MinOpenValue)
                                    bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    bCheckMoreCompulsions.bResetFunctionBarPage = False

                                    ProcessPLU = bCheckMoreCompulsions

                                    Exit Function

                                End If
                            End If

                            If objPlu.MaxOpenValue > 0.0# Then

                                If dItemPrice > objPlu.MaxOpenValue Then

                                    bCheckMoreCompulsions.szText = cUsrTxt.Txt("Price Must Be =<") & " " & FormatVal(objPlu.MaxOpenValue)
                                    bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    bCheckMoreCompulsions.bResetFunctionBarPage = False

                                    ProcessPLU = bCheckMoreCompulsions

                                    Exit Function

                                End If

                            End If

                        End If

                    End If

                    If Not objTrans Is Nothing Then

                        ' The transaction's current prefix and suffix are passed to SellPlu with
                        ' the item.
                        szCurrentPreFix = objTrans.CurrentPreFix
                        szPluSuffix = objTrans.CurrentSuffix

                    End If

                    ' A weight given by the caller, or taken during a price check, is used without
                    ' weighing again.
                    If bWeightOverride Then

                        dWeightEntry = dWeight
                        szPrePrintItemString = cNWMLFunctions.WeightString(dWeightEntry, dItemPrice, "#0.000", CurrencySymbolFormatted, cGlobalOptions.GetOption.WeightString)

                    Else

                        ' Otherwise a weighed PLU is weighed now, and an error ends the press. A
                        ' weight of 0 without an error, from a zero scale reading or a typed 0,
                        ' ends the press with the result still OK, so nothing is sold.
                        If objPlu.m_bIsWeightPlu Then

                            Dim szWeightString As String = cGlobalOptions.GetOption.WeightString

                            GetPLUWeight(objTrans,
                                         bNoWeightEntry,
                                         bCheckMoreCompulsions,
                                         dWeightEntry,
                                         szWeightString,
                                         cGlobalOptions.GetOption.Weight,
                                         bUnattended)

                            If bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError Then

                                ProcessPLU = bCheckMoreCompulsions

                                Exit Function

                            End If

                            If Not dWeightEntry = 0 Then
                                ' A scale reading makes the receipt compulsory to print; a typed
                                ' weight does not.
                                If bNoWeightEntry = False Then

                                    'we pressed the plu key so have weighed initial items
                                    objTrans.SetCompulsoryPrintReceipt(True)

                                End If

                                szPrePrintItemString = cNWMLFunctions.WeightString(dWeightEntry, dItemPrice, szWeightFormat, CurrencySymbolFormatted, szWeightString)

                            Else

                                ProcessPLU = bCheckMoreCompulsions

                                Exit Function

                            End If

                        End If

                    End If 'if weight field

                    'if zero price flagged the pop a warning.
                    CheckZeroPriceFlag(dItemPrice, iPriceLevelUsed, objTrans, objPlu, objJournal, bCheckMoreCompulsions, bUnattended)

                    ' Only an error from CheckZeroPriceFlag stops the press.
                    If bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError Then

                        ProcessPLU = bCheckMoreCompulsions

                        Exit Function

                    End If

                    'watch for negative items being entered
                    If objPlu.m_bPluIsNegativeValue AndAlso dItemPrice > 0 Then

                        dItemPrice = -dItemPrice

                    End If

                    ' Get Kitchen Print Message
                    Dim bPrintKitchenTicket As Boolean = True

                    Dim szKitchenMessage As String = New String(String.Empty)

                    If Not objKey Is Nothing Then

                        ' A sticky key pressed while in its normal state sells without a kitchen
                        ' message, and so does an unattended till.
                        If objKey.StickyKey AndAlso objKey.ButtonState = CustomControl.Theme.States.cNormal Then

                            bPrintKitchenTicket = False

                        End If

                    End If

                    If bPrintKitchenTicket = True AndAlso bUnattended = False Then

                        ' A PLU that needs a manual kitchen message cannot be sold without one. An
                        ' empty message toggles the sticky key back and ends the press with an
                        ' error and no text.
                        If objPlu.m_bManualMessage = True Then

                            szKitchenMessage = GetKPMessage(objThisEcr, bUnattended)

                            If szKitchenMessage.Length = 0 Then

                                If Not objFromKeyboard Is Nothing Then
                                    objFromKeyboard.ToggleStickyKey(objKey)
                                End If

                                bCheckMoreCompulsions.szText = String.Empty
                                bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError

                                ProcessPLU = bCheckMoreCompulsions

                                Exit Function

                            End If

                        End If

                    End If

                    Dim objSellPLUResult As cSellPLUResult = Nothing
                    Dim objFind As cPrompGroupsDetail.cPrompGroupsDetailRec = Nothing
                    Dim bLocateRecord As Boolean = True

                    Dim objPrompGroupPluRec As cPluRec = Nothing

                    Dim bIgnorePLU As Boolean = False

                    ' While a condiment list is open, a key in its normal state skips prompt
                    ' groups. Otherwise DisplayPromptGroups may refuse the item, offer a different
                    ' PLU, select a detail record, say to ignore the pressed PLU, or change the
                    ' modifier and price.
                    If Not objTrans.ActiveCondiment.MainPluKey = String.Empty Then

                        If objKey.ButtonState = CustomControl.Theme.States.cNormal Then
                            bLocateRecord = False

                        End If

                    End If

                    If bLocateRecord = True Then

                        Dim objPromptGroupDialogResult As cDisplayPromptGroupsResult

                        objPromptGroupDialogResult = DisplayPromptGroups(objJournal, dPluQty, objTrans, objPlu, iPriceLevelUsed, iModifierNo, dItemPrice, iUsePromptGroup, bUnattended)

                        If objPromptGroupDialogResult.m_szError.Length > 0 Then

                            bCheckMoreCompulsions.szText = objPromptGroupDialogResult.m_szError
                            bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError

                            ProcessPLU = bCheckMoreCompulsions

                            Exit Function

                        End If

                        objPrompGroupPluRec = objPromptGroupDialogResult.m_objUpselPluRec

                        objFind = objPromptGroupDialogResult.m_objSelItem

                        bIgnorePLU = objPromptGroupDialogResult.m_bIgnorePLU

                        iModifierNo = objPromptGroupDialogResult.m_iModifierNo
                        dItemPrice = objPromptGroupDialogResult.m_dPluPrice

                    End If 'end of locate record

                    Dim objCurrentCondimentPlu As cTransItem = Nothing

                    Dim objCurrentCondiment As cCondiment = Nothing

                    Dim objRepeatePlu As cTransItem = Nothing

                    Dim bMaxItemreached As Boolean = False

                    ' When prompt groups say to ignore the pressed PLU, nothing is sold; during a
                    ' condiment list, only the key's state is set back to normal.
                    If Not bIgnorePLU Then

                        Dim arrCond As New ArrayList

                        Dim SafeNextStep As Boolean = False

                        ' Outside a condiment list, each non-zero trigger number that matches a
                        ' condiment keyboard becomes a list to open after the sale. The triggers
                        ' come from the PLU, or from the prompt-group PLU when one was offered.
                        ' bIgnoreCondiments skips this, and SafeNextStep records that at least one
                        ' list was found and is passed to SellPlu.
                        If objTrans.ActiveCondiment.MainPluKey = String.Empty Then

                            If bIgnoreCondiments = False Then

                                If objPrompGroupPluRec Is Nothing Then ' Only add condiments if not prompting a group plu.

                                    For iIndex As Integer = 0 To objPlu.MaxlistPos

                                        If objPlu.TriggerList(iIndex) > 0 Then 'should not be zero

                                            Dim objKeyboardHead As cKeyboardHeadRec = m_rstMainKeyboardHead.FindCache(cKeyboardHeadRec.eKeyBoardType.CONDIMENTKYBD_1, objPlu.TriggerList(iIndex))

                                            If Not objKeyboardHead Is Nothing Then
                                                'then add this trig list as a new list
                                                arrCond.Add(New cCondiment(objKeyboardHead.m_KeyboardNo, objKeyboardHead.Description, objKeyboardHead.m_MinItems, objKeyboardHead.m_MaxItems, objKeyboardHead.m_ClearOnMaxItems))

                                                SafeNextStep = True

                                            End If

                                        End If

                                    Next

                                Else

                                    For iIndex As Integer = 0 To objPrompGroupPluRec.MaxlistPos

                                        If objPrompGroupPluRec.TriggerList(iIndex) > 0 Then 'should not be zero

                                            Dim objKeyboardHead As cKeyboardHeadRec = m_rstMainKeyboardHead.FindCache(cKeyboardHeadRec.eKeyBoardType.CONDIMENTKYBD_1, objPrompGroupPluRec.TriggerList(iIndex))

                                            If Not objKeyboardHead Is Nothing Then
                                                'then add this trig list as a new list
                                                arrCond.Add(New cCondiment(objKeyboardHead.m_KeyboardNo, objKeyboardHead.Description, objKeyboardHead.m_MinItems, objKeyboardHead.m_MaxItems, objKeyboardHead.m_ClearOnMaxItems))

                                                SafeNextStep = True

                                            End If

                                        End If

                                    Next

                                End If

                            End If

                        Else

                            ' Inside a condiment list, the pressed key is checked against the open
                            ' list. A key already sold in it is a repeat press and will remove
                            ' that item. Otherwise a list with a maximum refuses a quantity that
                            ' would pass it: maximum 3 with 2 sold and a quantity of 2 is over.
                            objCurrentCondimentPlu = objTrans.Item(objTrans.ActiveCondiment.MainPluKey)

                            If Not objCurrentCondimentPlu Is Nothing Then

                                'the last condiment has just been deleted so end it
                                If objCurrentCondimentPlu.NewCondiments.AllListCount = 0 Then

                                    objTrans.ActiveCondiment.EditLastJournalKey = String.Empty

                                End If

                                objCurrentCondiment = objCurrentCondimentPlu.NewCondiments.CurrentCondiment

                                If Not objCurrentCondiment Is Nothing Then

                                    objRepeatePlu = objCurrentCondiment.HasSold(objKey)

                                    If objRepeatePlu Is Nothing Then
                                        If objCurrentCondiment.MaxItems > 0 Then

                                            If objCurrentCondiment.SoldCount + dPluQty > objCurrentCondiment.MaxItems Then

                                                bMaxItemreached = True

                                            End If

                                        End If

                                    End If

                                End If

                            End If

                        End If

                        Dim bAddCondiments As Boolean = True

                        ' A multiplied main item with condiment lists can loop, prompting the
                        ' lists once per item, or sell as one line. Looping is turned off when
                        ' NonLoopCondimentAfterXItems is above 0 and below the quantity, so
                        ' after-4 with 6 items does not loop. It is also turned off when the PLU,
                        ' or the prompt-group PLU, chain-sells its lists.
                        If arrCond.Count > 0 And dPluQty > 1 Then

                            If Not objPrompGroupPluRec Is Nothing Then

                                If objPrompGroupPluRec.m_lNonLoopCondimentAfterXItems > 0 Then

                                    If dPluQty > objPrompGroupPluRec.m_lNonLoopCondimentAfterXItems Then

                                        bAddCondiments = False

                                    End If

                                End If

                                If objPrompGroupPluRec.ChainSellLists Then

                                    bAddCondiments = False

                                End If

                            Else

                                If objPlu.m_lNonLoopCondimentAfterXItems > 0 Then

                                    If dPluQty > objPlu.m_lNonLoopCondimentAfterXItems Then

                                        bAddCondiments = False

                                    End If

                                End If

                                If objPlu.ChainSellLists Then

                                    bAddCondiments = False

                                End If

                            End If

                            If bAddCondiments = True Then

                                ' More than 5 looping items asks first. OK loops, Cancel ends the
                                ' press, and 'Sell All Same' sells without looping. An unattended
                                ' till ends the press here.
                                If dPluQty > 5 Then

                                    If bUnattended = False Then

                                        Select Case SafeShowMsgBox(cUsrTxt.Txt("Warning"),
                                                                   cUsrTxt.Txt("Selling #2 x #1 Will Prompt #2 Times For Condiments Continue ?", objPlu.Description, dPluQty),
                                                                   30,
                                                                   cUsrTxt.Txt("OK"),
                                                                   cUsrTxt.Txt("Cancel"),
                                                                   cUsrTxt.Txt("Sell All Same"),
                                                                   String.Empty,
                                                                   frmPopupBase.eButtonSelected.eButton2)

                                            Case frmPopupBase.eButtonSelected.eButton1

                                            Case frmPopupBase.eButtonSelected.eButton2

                                                bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                bCheckMoreCompulsions.szText = String.Empty

                                                If Not objSellPLUResult Is Nothing Then

                                                    objSellPLUResult.m_objTransItem = Nothing

                                                End If

                                            Case frmPopupBase.eButtonSelected.eButton3

                                                bSellAllSame = True

                                                'change the behaviour so the condiments do not prompt
                                                bAddCondiments = False

                                        End Select

                                    Else

                                        bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                                        bCheckMoreCompulsions.szText = String.Empty

                                        If Not objSellPLUResult Is Nothing Then

                                            objSellPLUResult.m_objTransItem = Nothing

                                        End If

                                    End If

                                End If

                            End If

                            ' Looping sets TotalItems to the whole quantity and sells one item
                            ' now, so 6 becomes 1 with TotalItems 6. Not looping marks the
                            ' condiment as non-loop and sells the full quantity.
                            If bCheckMoreCompulsions.iRetCode <> EngineEnums.eNumRetCode.ResultError Then

                                If bAddCondiments = True Then

                                    objTrans.ActiveCondiment.TotalItems = dPluQty
                                    dPluQty = 1 'each time we set the condiments compulsion check with 1 qty
                                Else
                                    objTrans.ActiveCondiment.NonLoopCondiment = Not bAddCondiments
                                End If
                            Else

                                ProcessPLU = bCheckMoreCompulsions

                                Exit Function

                            End If

                        End If

                        Dim lFromDifferentPlu As Long = 0

                        ' A repeat press removes the condiment already sold, and nothing new is
                        ' sold. The line above it becomes the journal key to return to, the key's
                        ' multi-quantity is cleared, and the item is taken out of the list. It is
                        ' selected in the journal unless DontRemoveAmountsOnVoidCorrect is set,
                        ' then error-corrected as the previous item.
                        If Not objRepeatePlu Is Nothing Then
                            Dim OverrideKey As String = objTrans.getKeyAbove(objRepeatePlu, cTransItem.eLineTypes.PLU)

                            If OverrideKey.Length > 0 Then
                                objTrans.ActiveCondiment.EditLastJournalKey = OverrideKey 'if no key above then its the main plu failed to find above then open the condiment again
                            End If

                            objKey.MultiQty = 0 'override multpay qty
                            objCurrentCondiment.RemovePlu(objKey, objFromKeyboard)

                            If Not objJournal Is Nothing Then

                                If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.DontRemoveAmountsOnVoidCorrect) = False Then

                                    'remove above from journal
                                    objJournal.SelectAbove(objRepeatePlu.Key)

                                End If

                            End If

                            ErrorCorrectItem(objJournal, objRepeatePlu, cTransItem.eCorrectionType.PreviousItem, True, False, False, objTrans, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, False, True, objFromKeyboard, objThisEcr, objSalesBroadcast, objRearDisplay, objCCTVDevice, False, Me.CurrentMode, True)

                            If Not objSellPLUResult Is Nothing Then

                                objSellPLUResult.m_objTransItem = Nothing

                            End If

                        ElseIf bMaxItemreached Then

                            ' Reaching the maximum sells nothing. When looping, the key is set
                            ' back to normal and 'Maximum Of' is set as an error, which is
                            ' returned only at the end, after the condiment lists have been shown.
                            If bAddCondiments = True Then 'if we are looping

                                If Not objFromKeyboard Is Nothing Then
                                    objFromKeyboard.SetButtonState(objKey, CustomControl.Theme.States.cNormal)
                                End If

                                bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                                bCheckMoreCompulsions.szText = cUsrTxt.Txt("Maximum Of") & " " & objCurrentCondiment.MaxItems

                                If Not objSellPLUResult Is Nothing Then

                                    objSellPLUResult.m_objTransItem = Nothing

                                End If

                            End If

                        Else

                            ' Upgrade and set-dependant prompts replace the item being sold with
                            ' the prompt-group PLU. The pressed PLU's number is kept in
                            ' lFromDifferentPlu, and the item is repriced at the transaction's
                            ' current modifier.
                            If Not objPrompGroupPluRec Is Nothing Then

                                If Not objFind Is Nothing Then

                                    If objFind.m_ePromptType = cPrompGroupsDetail.ePromptType.PromptUpgrade_2 Then

                                        lFromDifferentPlu = objPlu.m_lPluNo

                                        objPlu = objPrompGroupPluRec

                                        'trap the new price with the changed plu
                                        objPluValue = GetPluValue(objTrans, iSellPriceLevel, objPrompGroupPluRec, objTrans.CurrentModifier.ModifierNo)

                                        iPriceLevelUsed = objPluValue.m_iPriceLevelUsed
                                        dItemPrice = objPluValue.m_dPrice

                                    End If

                                    If objFind.m_ePromptType = cPrompGroupsDetail.ePromptType.SetDependanttotallisted_8 Then

                                        lFromDifferentPlu = objPlu.m_lPluNo

                                        objPlu = objPrompGroupPluRec

                                        objPluValue = GetPluValue(objTrans, iSellPriceLevel, objPrompGroupPluRec, objTrans.CurrentModifier.ModifierNo)

                                        iPriceLevelUsed = objPluValue.m_iPriceLevelUsed
                                        dItemPrice = objPluValue.m_dPrice

                                    End If

                                End If

                            End If

                            objReturnKey = CheckTopupServices(objThisEcr, szAppPath, objPlu.m_eCreditPluType, False, dItemPrice, lUsedPrice_TopUpServicesID, objTrans)

                            If objReturnKey.iRetCode <> EngineEnums.eNumRetCode.ResultOK Then

                                bCheckMoreCompulsions.bResetFunctionBarPage = False
                                bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                                bCheckMoreCompulsions.szText = objReturnKey.szText

                                ProcessPLU = bCheckMoreCompulsions

                                Exit Function

                            End If

                            ' With a scale device in use and a quantity other than 0 or 1, an item
                            ' with no weight string gets one built from a zero weight and the item
                            ' price.
                            If Not mainModule.gblOptions.objScaleDevice Is Nothing Then

                                If Not mainModule.gblOptions.objScaleDevice.m_eCommsMode = cExternalDevicesRec.eCommsMode.None_0 Then

                                    'if no weights entered by the weights plugin then enforce
                                    If Not dPluQty = 1 Then

                                        If szPrePrintItemString.Length = 0 Then

                                            If Not dPluQty = 0 Then

                                                szPrePrintItemString = cNWMLFunctions.WeightString(0, dItemPrice, String.Empty, CurrencySymbolFormatted, String.Empty)

                                            End If

                                        End If

                                    End If

                                End If

                            End If

                            ' InitAdHocPlu runs on the final PLU and quantity just before selling,
                            ' and bAdHocPlu goes on to SellPlu.
                            InitAdHocPlu(objTrans, objJournal, objPlu, objCurrentCondimentPlu, bAdHocPlu, dPluQty)

                            Dim bHidePriceOnPrint As Boolean = False

                            ' For a condiment under a main item whose condiments are grouped, the
                            ' quantity is multiplied by the main's quantity, negated when the main
                            ' is refunded; a condiment of 1 under a main of 3 sells 3. For a main
                            ' item, the price is hidden on print when it opens no condiment lists.
                            If objTrans.ActiveCondiment.MainPluKey.Length > 0 Then

                                Dim objMainPlu As cTransItem = objTrans.Item(objTrans.ActiveCondiment.MainPluKey)

                                If Not objMainPlu Is Nothing Then

                                    If objMainPlu.CondimentsGrouped Then

                                        If objMainPlu.Refunded = True Then
                                            iSignMultiplier = objMainPlu.Quantity * -1
                                        Else
                                            iSignMultiplier = objMainPlu.Quantity
                                        End If

                                        dPluQty *= iSignMultiplier

                                    End If

                                End If

                            Else

                                If arrCond.Count > 0 Then

                                    bHidePriceOnPrint = False

                                Else

                                    bHidePriceOnPrint = True

                                End If

                            End If

                            ' SellPlu adds the line. Its result carries either the new item or an
                            ' error text, and an error ends the press below.
                            objSellPLUResult = SellPlu(objJournal,
                                                       objTrans,
                                                       dPluQty,
                                                       objPlu,
                                                       dItemPrice,
                                                       objCurrentCondimentPlu,
                                                       szKitchenMessage,
                                                       SafeNextStep,
                                                       bUseQty,
                                                       lUseKeyboardNo,
                                                       bUseKeyboardGroupsKeyboard,
                                                       lUsePrintGroup,
                                                       lFromDifferentPlu,
                                                       dWeightEntry,
                                                       iModifierNo,
                                                       szPrePrintItemString,
                                                       bNoWeightEntry,
                                                       False,
                                                       iPriceLevelUsed,
                                                       lUsedPrice_TopUpServicesID,
                                                       szCurrentPreFix,
                                                       bSellAllSame,
                                                       iSignMultiplier,
                                                       lQuickServiceKeyboardNo,
                                                       bPriceAmended,
                                                       objCurrentClerk,
                                                       objKeyEventArgs,
                                                       bAdHocPlu,
                                                       objRearForm,
                                                       bUnattended,
                                                       lEcrlocation,
                                                       lPreSalesDetID,
                                                       String.Empty,
                                                       objClerkSecurity,
                                                       bHidePriceOnPrint,
                                                       objFromKeyboard,
                                                       eSource,
                                                       objSalesBroadcast,
                                                       objRearDisplay,
                                                       objCCTVDevice,
                                                       objThisEcr,
                                                       szPluSuffix,
                                                       iKeyboardGroupPage,
                                                       bDeductStock,
                                                       objKey)

                            ' After a successful sale, a print group above 0 that changed the line
                            ' is logged. Covers entered during the compulsory prompts then trigger
                            ' covers adjustments at the location the item was sold at.
                            If Not objSellPLUResult.m_objTransItem Is Nothing Then

                                If lUsePrintGroup > 0 Then

                                    If objSellPLUResult.m_objTransItem.PrintGroupModified Then

                                        objTrans.AddChangePrintGroupEntry(objJournal, lUsePrintGroup, objSellPLUResult.m_objTransItem, objThisEcr, objKeyEventArgs.SecurityClerkOverride)

                                    End If

                                End If

                                If bCheckCompulsons.bCoversEntered = True Then

                                    objTrans.CalcOnCoversAdjustments(mainModule.gblOptions.szAppPath, cLog.eLogType.KeyStockUpdates, objJournal, CurrencySymbolFormatted, objCurrentClerk, objThisEcr, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, bUnattended, objSellPLUResult.m_objTransItem.EcrLocationSoldAt)

                                End If

                                ' An upsell prompt sells the offered PLU straight after the main
                                ' at its modifier-1 price, with no kitchen message, no weight and
                                ' its price hidden on print. Its result is not checked. The
                                ' set-department and quick-service prompts instead open the
                                ' keyboard given by the detail's offset, if no condiment lists are
                                ' pending.
                                If Not objFind Is Nothing Then

                                    Select Case objFind.m_ePromptType

                                        Case cPrompGroupsDetail.ePromptType.PromptUpsell_1

                                            If Not objPrompGroupPluRec Is Nothing Then

                                                objPluValue = GetPluValue(objTrans, iSellPriceLevel, objPrompGroupPluRec, 1)

                                                iPriceLevelUsed = objPluValue.m_iPriceLevelUsed
                                                dItemPrice = objPluValue.m_dPrice

                                                lFromDifferentPlu = objPlu.m_lPluNo

                                                InitAdHocPlu(objTrans, objJournal, objPrompGroupPluRec, objCurrentCondimentPlu, bAdHocPlu, dPluQty)

                                                SellPlu(objJournal,
                                                        objTrans,
                                                        dPluQty,
                                                        objPrompGroupPluRec,
                                                        dItemPrice,
                                                        objCurrentCondimentPlu,
                                                        String.Empty,
                                                        SafeNextStep,
                                                        bUseQty,
                                                        lUseKeyboardNo,
                                                        bUseKeyboardGroupsKeyboard,
                                                        lUsePrintGroup,
                                                        lFromDifferentPlu,
                                                        0,
                                                        1,
                                                        String.Empty,
                                                        False,
                                                        False,
                                                        iPriceLevelUsed,
                                                        lUsedPrice_TopUpServicesID,
                                                        szCurrentPreFix,
                                                        bSellAllSame,
                                                        iSignMultiplier,
                                                        lQuickServiceKeyboardNo,
                                                        False,
                                                        objCurrentClerk,
                                                        objKeyEventArgs,
                                                        bAdHocPlu,
                                                        objRearForm,
                                                        bUnattended,
                                                        lEcrlocation,
                                                        lPreSalesDetID,
                                                        String.Empty,
                                                        objClerkSecurity,
                                                        True,
                                                        objFromKeyboard,
                                                        eSource,
                                                        objSalesBroadcast,
                                                        objRearDisplay,
                                                        objCCTVDevice,
                                                        objThisEcr,
                                                        szPluSuffix,
                                                        iKeyboardGroupPage,
                                                        bDeductStock,
                                                        objKey)

                                            End If

                                        Case cPrompGroupsDetail.ePromptType.SetDeptart_6

                                            If objTrans.ActiveCondiment.MainPluKey = String.Empty Then ' Not if already sold plu and condiments

                                                If arrCond.Count = 0 Then ' Not if already got list

                                                    Dim objKeyboardHead As cKeyboardHeadRec = Nothing

                                                    If objThisEcr.PosMode <> cECRRec.eNumPosMode.QuickService Then

                                                        objKeyboardHead = m_rstMainKeyboardHead.FindCache(cKeyboardHeadRec.eKeyBoardType.CONDIMENTKYBD_1, objFind.m_lOffset)

                                                    End If

                                                    If Not objKeyboardHead Is Nothing Then

                                                        ' m_lNextKeyboard is cleared, and the keyboard to
                                                        ' return to goes into lNewKeyboard: -1 means the
                                                        ' keyboard the press came from, otherwise the head's
                                                        ' own next keyboard. It takes effect after the
                                                        ' keyboard is shown.
                                                        m_lNextKeyboard = 0

                                                        If objKeyboardHead.m_NextKeyboard = -1 Then

                                                            If Not objFromKeyboard Is Nothing Then

                                                                lNewKeyboard = objFromKeyboard.KeyboardLevel

                                                            End If

                                                        Else

                                                            lNewKeyboard = objKeyboardHead.m_NextKeyboard

                                                        End If

                                                        SafeInitMainKeyboard(objFind.m_lOffset, True, True, False, objTrans, 1)

                                                    End If

                                                End If

                                            End If

                                        Case cPrompGroupsDetail.ePromptType.QuickService_7

                                            If objTrans.ActiveCondiment.MainPluKey = String.Empty Then ' Not if already sold plu and condiments

                                                If arrCond.Count = 0 Then ' Not if already got list

                                                    Dim objKeyboardHead As cKeyboardHeadRec = Nothing

                                                    ' The quick-service prompt acts only on a till in
                                                    ' QuickService mode, and the set-department prompt
                                                    ' only on other tills.
                                                    If objThisEcr.PosMode = cECRRec.eNumPosMode.QuickService Then

                                                        objKeyboardHead = m_rstMainKeyboardHead.FindCache(cKeyboardHeadRec.eKeyBoardType.QuickServe_4, objFind.m_lOffset)

                                                    End If

                                                    If Not objKeyboardHead Is Nothing Then

                                                        m_lNextKeyboard = 0

                                                        If objKeyboardHead.m_NextKeyboard = -1 Then

                                                            If Not objFromKeyboard Is Nothing Then

                                                                lNewKeyboard = objFromKeyboard.KeyboardLevel

                                                            End If

                                                        Else

                                                            lNewKeyboard = objKeyboardHead.m_NextKeyboard

                                                        End If

                                                        SafeInitMainKeyboard(objFind.m_lOffset, True, True, False, objTrans, 1)

                                                    End If

                                                End If

                                            End If

                                    End Select

                                End If

                            Else

                                bCheckMoreCompulsions.bResetFunctionBarPage = False

                                bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                                bCheckMoreCompulsions.szText = objSellPLUResult.m_szError

                                ProcessPLU = bCheckMoreCompulsions

                                Exit Function
                            End If

                        End If 'end of max items nothing added

                        Dim objNextCondimentListResult As New NextCondimentList_Result

                        Dim bShowingCondimentList As Boolean = False
                        Dim bLocalCallNextCondimentlist As Boolean = False

                        ' After a main item with condiment lists, the new line becomes the active
                        ' condiment's main key and the lists are attached to it. Here a sale has
                        ' been made, since the repeat and maximum paths need an active condiment.
                        ' The keyboard it was sold from is latched so the till can return there
                        ' when condiments end.
                        If objTrans.ActiveCondiment.MainPluKey = String.Empty Then

                            If arrCond.Count > 0 Then

                                objTrans.ActiveCondiment.MainPluKey = objSellPLUResult.m_objTransItem.Key

                                If Not objPlu Is Nothing Then

                                    objTrans.ActiveCondiment.SetPriceFromCondiments = objPlu.PluPriceIsMaxCondimentPrice

                                End If

                                For Each objCondimentList As cCondiment In arrCond

                                    objSellPLUResult.m_objTransItem.NewCondiments.AddList(objCondimentList.ListNo, objCondimentList.ListDescription, objCondimentList.MinItems, objCondimentList.MaxItems, objCondimentList.StayDownUnitMax)

                                Next

                                ' A chain-selling PLU tells the caller through bChainSellLists,
                                ' and its lists are not shown by ShowCondimentLists below.
                                If objPlu.ChainSellLists Then

                                    bCheckMoreCompulsions.bChainSellLists = True

                                End If

                                bLocalCallNextCondimentlist = True

                                'latch the item that is issuing this condiments list
                                objTrans.ActiveCondiment.SoldFrom_GroupsKeyboard = bUseKeyboardGroupsKeyboard
                                objTrans.ActiveCondiment.SoldFrom_KeyboardNo = lUseKeyboardNo
                                objTrans.ActiveCondiment.SoldFrom_KeyboardPageNo = iKeyboardGroupPage
                                objTrans.ActiveCondiment.SoldFrom_QuickServiceKeyboardNo = lQuickServiceKeyboardNo
                                objTrans.ActiveCondiment.SoldFrom_NextKeyboardNo = Me.NextKeyboard

                            Else

                                ' With no lists, a pending next keyboard is shown. Its head is
                                ' looked up as a quick-serve or condiment keyboard according to
                                ' the till's mode, and its own next keyboard, or the current one
                                ' for -1, becomes the next. A keyboard chosen by a prompt group
                                ' then takes over.
                                If NextKeyboard > 0 Then

                                    Dim lMajNextKeyboard As Int64 = m_lNextKeyboard

                                    Dim objKeyboardHead As cKeyboardHeadRec = Nothing

                                    bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultOK

                                    If objThisEcr.PosMode = cECRRec.eNumPosMode.QuickService Then
                                        objKeyboardHead = m_rstMainKeyboardHead.FindCache(cKeyboardHeadRec.eKeyBoardType.QuickServe_4, lMajNextKeyboard)
                                    Else
                                        objKeyboardHead = m_rstMainKeyboardHead.FindCache(cKeyboardHeadRec.eKeyBoardType.CONDIMENTKYBD_1, lMajNextKeyboard)
                                    End If

                                    If Not objKeyboardHead Is Nothing Then

                                        If objKeyboardHead.m_NextKeyboard = -1 Then

                                            If Not objFromKeyboard Is Nothing Then

                                                m_lNextKeyboard = objFromKeyboard.KeyboardLevel

                                            End If
                                        Else

                                            m_lNextKeyboard = objKeyboardHead.m_NextKeyboard

                                        End If

                                        'Not applicable to relative groups
                                        SafeInitMainKeyboard(lMajNextKeyboard, False, True, False, objTrans, 1)

                                    End If

                                End If

                                If lNewKeyboard > 0 Then
                                    m_lNextKeyboard = lNewKeyboard
                                    lNewKeyboard = 0
                                End If

                            End If

                        Else

                            'Ok now we are selling a condiment item
                            If Not objSellPLUResult Is Nothing Then

                                If Not objSellPLUResult.m_objTransItem Is Nothing Then

                                    Dim objMainPlu As cTransItem = objTrans.Item(objTrans.ActiveCondiment.MainPluKey)

                                    If Not objMainPlu Is Nothing Then

                                        objCurrentCondiment = objMainPlu.NewCondiments.CurrentCondiment

                                        If Not objCurrentCondiment Is Nothing Then

                                            objKey.MultiQty = objSellPLUResult.m_objTransItem.Quantity

                                            objCurrentCondiment.AddPlu(objSellPLUResult.m_objTransItem, objKey, objFromKeyboard)

                                            If objCurrentCondiment.AutoAdvanceList = True Then

                                                bLocalCallNextCondimentlist = True

                                                'Show condiments list if nessessary.
                                                NextCondimentList(objJournal, objTrans, objMainPlu, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objFromKeyboard, objThisEcr)

                                                bShowingCondimentList = True

                                            End If

                                        End If

                                    End If

                                End If

                            End If

                        End If 'more condiments to be sold

                        'Add condimentlists from PLU
                        If objPlu.ChainSellLists = False Then
                            ' The flags tell ShowCondimentLists whether a list is already showing
                            ' and whether NextCondimentList was reached from this press.
                            ShowCondimentLists(objJournal, objTrans, False, bShowingCondimentList, bLocalCallNextCondimentlist, objCurrentClerk, objThisEcr)
                        End If

                    Else

                        If objTrans.ActiveCondiment.MainPluKey <> String.Empty Then

                            If Not objFromKeyboard Is Nothing Then
                                objFromKeyboard.SetButtonState(objKey, CustomControl.Theme.States.cNormal)
                            End If

                        End If

                    End If 'end of bignoreplu

                    ' A price check kept active prompts again once its item has been sold.
                    Select Case m_objPluSelectMode.m_eMode

                        Case EngineEnums.EnumPluSelectMode.PriceCheck

                            SetJournalMessage(objJournal, cUsrTxt.Txt("Press PLU To Check Price"), False)

                    End Select

                End If

            Else

                bCheckMoreCompulsions.iRetCode = EngineEnums.eNumRetCode.ResultError
                bCheckMoreCompulsions.szText = cUsrTxt.NoTransaction

            End If

        End If

        ' Every path that did not leave early returns the running result, including the not-found
        ' error set near the top.
        ProcessPLU = bCheckMoreCompulsions

    End Function


    ''' <summary>
    ''' Gets the weight for a weighed PLU: from the scale when the terminal has one set up, else
    ''' entered by hand (three decimals, in the unit szWeightString names). bNoWeightEntry is
    ''' False only for a scale reading. A scale error (shown), a cancelled entry or an unattended
    ''' till without a scale leave the weight at 0 and return an error in objKeyReturn.
    ''' </summary>
    Private Sub GetPLUWeight(ByRef objTrans As cTransaction, ByRef bNoWeightEntry As Boolean, ByRef objKeyReturn As KEYRETURN_STRUCT, ByRef dWeight As Double,
                             ByRef szWeightString As String, ByVal iWeightType As Integer, ByVal bUnattended As Boolean)
        ' Outputs are reset at the start so a weight from an earlier call cannot carry over;
        ' objKeyReturn is only ever set to an error here.
        bNoWeightEntry = True
        dWeight = 0
        If szWeightString Is Nothing Then szWeightString = String.Empty

        Dim objScaleDevice As cExternalDevicesRec = gblOptions.objScaleDevice
        ' The scale is used only when a device exists and its comms mode is none of eNotSetUp,
        ' eNone or eDeviceNotUsed.
        If objScaleDevice IsNot Nothing AndAlso objScaleDevice.m_eCommsMode <> cExternalDevicesRec.eCommsMode.eNotSetUp AndAlso
           objScaleDevice.m_eCommsMode <> cExternalDevicesRec.eCommsMode.eNone AndAlso objScaleDevice.m_eCommsMode <> cExternalDevicesRec.eCommsMode.eDeviceNotUsed Then
            Dim objScale As New cScaleLink(objScaleDevice)
            If objScale.Open(gblOptions.szAppPath) Then
                ' The port is closed before the reply is examined, and only a reply with eDataOK
                ' gives a weight.
                Dim objReply As cScaleLink.cDataReply = objScale.Communicate_NCIProtocol()
                objScale.Close()
                If objReply IsNot Nothing AndAlso objReply.m_eErrorCode = cScaleLink.cDataReply.eDataStatus.eDataOK Then
                    dWeight = objReply.Weight
                    bNoWeightEntry = False
                    Exit Sub
                End If
                Dim szError As String = cUsrTxt.Txt("Scale Error")
                ' The scale's own error text is preferred over the generic 'Scale Error'.
                If objReply IsNot Nothing Then szError = objReply.ErrorText
                objKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                objKeyReturn.szText = szError
                If bUnattended = False Then
                    SafeShowMsgBox(cUsrTxt.Txt("Weight Error"), szError, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                End If
                Exit Sub
            End If
            ' If the scale cannot be opened, it is closed and the weight is asked for by hand.
            objScale.Close()
        End If

        ' Without a scale an unattended till cannot weigh, and a cancelled entry ends the sale
        ' of the item: both come back as an error without text, so the callers' weight loops end.
        If bUnattended Then
            objKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            Exit Sub
        End If
        Dim objEntry As New frmEntry(cUsrTxt.Txt("Enter Weight") & " " & szWeightString, cMagCardConfig.eNumCardTypes.eDecimal, 0, False, False, String.Empty)
        objEntry.DecimalPlaces = 3
        objEntry.MaxEntryLength = 8
        objEntry.ShowDialog(m_ObjBaseForm)
        If objEntry.DialogResult = DialogResult.OK Then
            dWeight = objEntry.ReturnValue
            ' A negative entry is clamped to 0 with no error, so callers treat it like a typed
            ' zero: -1.5 becomes 0.
            If dWeight < 0 Then dWeight = 0
        Else
            objKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
        End If
        objEntry.Dispose()
        objEntry = Nothing
    End Sub
End Class
