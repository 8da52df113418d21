' Re-sells and reorders existing transaction lines, adds PLUs to a transaction, and checks a track
' spend limit for the cEposEngine class. ReSellPlu repeats one line and DoReorder repeats a
' selection of main lines with their condiments. Both copy each line's stored quantity, value,
' weight and sale details into AddPLUToTransaction. AddPLUToTransaction applies any meal-deal
' price difference to the parent line, calls cTransaction.AddPlu, then runs the Pepper subtotal
' hook and an optional real-time kitchen send. CheckTrackSpendLimit is separate: it returns a
' result object that tells its caller whether the sale may go on and by how much the limit was
' raised.
Imports System.ServiceProcess

Imports Standard_Methods
Imports PosLink.mainModule
Imports Newtonsoft.Json
Imports EposDatabase.cRestaurantBookingRec
Imports PosLink.cCashDrawerEngine
Imports EposDatabase
Imports Newtonsoft

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Passes zero to each of the ECR's three override setters. The call is skipped when running
    ''' unattended or when no ECR record is given.
    ''' </summary>
    Private Sub ResetOverrides(objThisECR As cECRRec, bUnattended As Boolean)
        If Not bUnattended Then
            If Not objThisECR Is Nothing Then
                With objThisECR
                    .OverrideQuickService(0, 0)
                    .OverrideDefaultKeyboardLevel(0)
                    .OverrideDefaultFunctionBarPage(0)
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sells another copy of an existing PLU line, using the original line's quantity, price, value
    ''' and sale details, and returns the new line. It returns Nothing when the source is missing,
    ''' is not a PLU line, has no cached PLU record, or cannot be added. When a rear screen is
    ''' present, it may first show up-sell suggestions for the PLU.
    ''' </summary>
    Private Function ReSellPlu(ByRef objJournal As CustomControl.CustomJournal, _
                               ByRef objTrans As cTransaction, _
                               ByVal objTransItem As cTransItem, _
                               ByRef objCurrentClerk As cClerkRec, _
                               ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                               ByRef objRearForm As CustomControl.frmRearScreen, _
                               ByVal bUnattended As Boolean, _
                               ByRef objFromKeyboard As CustomControl.KeyboardControl, _
                               ByRef objRearDisplay As cRearDisplay, _
                               ByRef objCCTVDevice As cCCTVDevice, _
                               ByRef objSalesBroadcast As cSalesBroadcast, _
                               ByVal objThisEcr As cECRRec, _
                               ByVal bDeductStock As Boolean) As cTransItem

        ' A null source line ends the call before any up-sell or add work is done.
        If objTransItem Is Nothing Then Return Nothing

        ' Only PLU lines can be re-sold; every other line type returns Nothing.
        If objTransItem.LineType <> cTransItem.eLineTypes.PluLine Then Return Nothing

        Dim objPlu As New cPlu
        Dim objPluRec As cPluRec
        Dim lQty As Integer
        Dim dTotalVal As Double
        Dim dPluWeight As Double
        Dim objNewPLUTransItem As cTransItem

        ' The line's Offset is the key into the PLU cache. Without a cached record there is
        ' nothing to pass to AddPLUToTransaction.
        objPluRec = objPlu.FindCache(objTransItem.Offset)
        If objPluRec Is Nothing Then Return Nothing

        ' Up-sell suggestions are shown only when a rear screen is present, GetUpSellList returns
        ' a list, and the time restrictions allow that list's rule number. Otherwise the re-sell
        ' goes ahead without any display.
        If Not objRearForm Is Nothing Then
            Dim objUpSellList As GetUpSellListResult = cUpSellRulesDet.GetUpSellList(objPluRec, objTrans)
            If Not objUpSellList Is Nothing Then
                If m_rstTimeRestrictions.IsAllowed(cTimeRestrictionsRec.eNumRestrictionTypes.UpSell, objUpSellList.m_lRuleNo) Then
                    Dim objPluInfo As New cPluInfo
                    Dim szPluDesc As String = String.Empty
                    Dim szPluImageFile As String = String.Empty

                    If Not objUpSellList.m_arrPlus Is Nothing Then
                        ' The rear screen's item limit is taken from the global rear display
                        ' settings before the up-sell records are loaded.
                        Dim objRearDisplaySettings As cGlobalSettings.cRearDisplaySettings = CType(m_rstGlobalSettings.GetInterFace(cGlobalSettings.eGlobalSettingsType.enumRearDisplaySettings), cGlobalSettings.cRearDisplaySettings)
                        objRearForm.MaxRearItems(objRearDisplaySettings.RearLCDItems)

                        ' Old up-sell records are cleared first so that suggestions from an
                        ' earlier sale do not mix with this list.
                        objRearForm.ClearUpSellRecs()

                        For Each objUpSellPluRec As cPluRec In objUpSellList.m_arrPlus

                            ' The notes and image path come from the PLU info cache. Both are
                            ' reset to empty when there is no info record, so a PLU never shows
                            ' the previous PLU's text or image.
                            Dim objPluInfoRec As cPluInfoRec = objPluInfo.FindCache(objUpSellPluRec.m_lPluNo)
                            If Not objPluInfoRec Is Nothing Then
                                szPluDesc = objPluInfoRec.m_szPluNotes
                                szPluImageFile = objPluInfoRec.m_szPluImage
                            Else
                                szPluDesc = String.Empty
                                szPluImageFile = String.Empty
                            End If

                            ' The price comes from GetPluValue at the transaction's price level
                            ' with the source line's modifier. Up-sell PLUs priced at zero or less
                            ' are left off the rear screen.
                            Dim objGetPluValueResult As cGetPluValueResult = GetPluValue(objTrans, objTrans.PriceLevel, objUpSellPluRec, objTransItem.ModifierNo)
                            If objGetPluValueResult.m_dPrice > 0 Then
                                objRearForm.AddUpSellPlu(objUpSellPluRec.m_lPluNo, szPluImageFile, objUpSellPluRec.Description, objGetPluValueResult.m_dPrice, szPluDesc)
                            End If
                        Next

                        ' The up-sell display is shown with the rule count, description, font
                        ' sizes, item cap and display time from the up-sell list.
                        objRearForm.DisplayUpSelling(objUpSellList.m_lRulesFound, objUpSellList.m_szRuleDesc, False, _
                                                     objUpSellList.m_iTitleFontSize, _
                                                     objUpSellList.m_iItemFontSize, _
                                                     objUpSellList.m_iMaxToShow, _
                                                     objUpSellList.m_iSecondsToShow)

                    End If
                End If
            End If
        End If

        ' The quantity, total value and weight are taken from the source line. The set-menu total
        ' (TotalValueIgnoreSetMenu) is used so that set-menu adjustments are not carried into the
        ' new line.
        lQty = objTransItem.Quantity
        dTotalVal = objTransItem.TotalValueIgnoreSetMenu
        dPluWeight = objTransItem.PluWeight

        ' A refunded line is replayed as a refund by flipping the sign of quantity, value and
        ' weight. For example, qty 2, value 5.00 and weight 0.5 become -2, -5.00 and -0.5.
        ' ItemPrice is passed with its sign unchanged.
        If objTransItem.Refunded Then
            lQty = lQty * -1
            dTotalVal = dTotalVal * -1
            dPluWeight = dPluWeight * -1
        End If

        ' The new line is added after no particular key and with no main PLU, so it is always
        ' added as a main line. The print group is passed as -1, whereas DoReorder passes the
        ' source line's PrinterGroup. Any manager override clerk already on the key event args is
        ' passed on as the clerk manager override.
        objNewPLUTransItem = AddPLUToTransaction(objTrans, objJournal, _
                                                 objTransItem.CurrencySymbol, _
                                                 lQty, objTransItem.ItemPrice, _
                                                 objPluRec, _
                                                 dTotalVal, _
                                                 objCurrentClerk, _
                                                 objThisEcr, String.Empty, Nothing, _
                                                 String.Empty, _
                                                 objTransItem.HasCondiments, _
                                                 objTransItem.AllowErrorCorrect, _
                                                 objRearForm, objTransItem.PriceLevel, _
                                                 objRearDisplay, objSalesBroadcast, objTransItem.SoldFrom_KeyboardNo, objTransItem.SoldFrom_GroupsKeyboard, -1, objTransItem.UpSoldFromPLU, _
                                                 cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.MaxPriceReplayGoesToKP), _
                                                 cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.WastageGoesToKP), _
                                                 objTransItem.CardNoUsed, _
                                                 objTransItem.SchemeNoUsed, _
                                                 dPluWeight, objTransItem.ModifierNo, _
                                                 objCCTVDevice, objTransItem.AltDescription, _
                                                 bManualWeightEntry:=objTransItem.ManualWeightEntry, _
                                                 objStatusBarBottom:=m_objStatusBarBottom, _
                                                 szPLUPrefix:=objTransItem.PLUPrefix, _
                                                 bCondimentsGrouped:=objTransItem.CondimentsGrouped, _
                                                 iQtyMultiplyer:=objTransItem.QtyMultiplyer, _
                                                 lSoldFromQuickServiceKeyboardNo:=objTransItem.SoldFrom_QuickServiceKeyboardNo, _
                                                 bPriceWasOverride:=objTransItem.PriceWasOverride, _
                                                 dtCardExpireDate:=objTransItem.CardExpireDate, _
                                                 szStringData1:=objTransItem.StringData1, _
                                                 szGuestName:=objTransItem.RoomDescription, _
                                                 lClerkManagerOverride:=objKeyEventArgs.SecurityClerkOverride, _
                                                 bAdHocCondiment:=objTransItem.AdHocCondiment, bUnattended:=bUnattended, lEcrLocation:=objThisEcr.EcrLocation, eSource:=objTransItem.AddSource, dCondimentValue:=objTransItem.CondimentValue, dtCardIssuedDate:=objTransItem.CardIssuedDate, bCardEnabled:=objTransItem.CardEnabled, _
                                                 szPLUSuffix:=objTransItem.PLUSuffix, iSoldFromKeyboardPageNo:=objTransItem.SoldFrom_KeyboardPageNo, iSeatingArea:=objTransItem.SeatingArea)

        ' When the add fails, stock is not deducted and no condiment lists are attached.
        If objNewPLUTransItem Is Nothing Then Return Nothing

        ' Stock is deducted only on request, and against the newly added line rather than the
        ' source line.
        If bDeductStock Then DoDeductProc(objTrans, objThisEcr, objNewPLUTransItem, objPluRec, objFromKeyboard, "ReSellPLU", False, Nothing)

        ' The trigger list is scanned from index 0 up to and including MaxlistPos.
        For lIndex As Integer = 0 To objPluRec.MaxlistPos
            ' Only positive entries are looked up, as main keyboard numbers. Each keyboard found
            ' is attached to the new line as a condiment list with that keyboard's min and max
            ' item counts and its clear-on-max setting.
            If objPluRec.TriggerList(lIndex) > 0 Then
                Dim objKeyboardGroup As cKeyboardHeadRec = m_rstMainKeyboardHead.FindCache(cKeyboardHeadRec.eKeyBoardType.Main, objPluRec.TriggerList(lIndex))
                If Not objKeyboardGroup Is Nothing Then
                    objNewPLUTransItem.NewCondiments.AddList(objKeyboardGroup.m_KeyboardNo, objKeyboardGroup.Description, objKeyboardGroup.m_MinItems, objKeyboardGroup.m_MaxItems, objKeyboardGroup.m_ClearOnMaxItems)
                End If
            End If
        Next

        Return objNewPLUTransItem

    End Function

    ''' <summary>
    ''' Re-adds the journal items the user selected to the same transaction. Each selected main PLU
    ''' line is added again, followed by those of its selected condiments. Nothing happens when the
    ''' selection is null.
    ''' </summary>
    Private Sub DoReorder(ByVal arrSelected As ArrayList, _
                          ByRef objTrans As cTransaction, _
                          ByRef objCurrentClerk As cClerkRec, _
                          ByRef objRearDisplay As cRearDisplay, _
                          ByRef objCCTVDevice As cCCTVDevice, _
                          ByRef objSalesBroadcast As cSalesBroadcast, _
                          ByVal objThisEcr As cECRRec)

        If Not arrSelected Is Nothing Then

            Dim objPlu As New cPlu
            Dim objItemRec As cTransItem
            Dim objPluRec As cPluRec
            Dim objNewPLUTransItem As cTransItem
            ' Main lines and condiment lines are split into two lists first, so that condiments
            ' can be re-added directly after their own re-added main line, whatever order they
            ' were selected in.
            Dim arrMainItems As New ArrayList
            Dim arrCondimentItems As New ArrayList
            Dim lQty As Integer
            Dim dPluValue As Decimal
            Dim dPluWeight As Double

            For Each objItem As CustomControl.CustomJournal.CJournalItem In arrSelected

                ' Each journal item is matched to its transaction line by its VisibleKey. Keys
                ' with no matching line, and non-PLU lines, are dropped.
                objItemRec = objTrans.Item(objItem.VisibleKey)

                If Not objItemRec Is Nothing Then
                    If objItemRec.LineType = cTransItem.eLineTypes.PluLine Then
                        ' A line with no MainPlu counts as a main line, and one with a MainPlu
                        ' counts as a condiment.
                        If objItemRec.MainPlu Is Nothing Then
                            arrMainItems.Add(objItemRec)
                        Else
                            arrCondimentItems.Add(objItemRec)
                        End If
                    End If
                End If

            Next

            ' Only main lines start a re-add. A selected condiment whose main line was not also
            ' selected is never matched below, so it is not re-added.
            For Each objItemRec In arrMainItems

                objPluRec = objPlu.FindCache(objItemRec.Offset)
                If Not objPluRec Is Nothing Then
                    ' The work is done on a clone of the line. Its set-menu fields are zeroed on
                    ' the clone, not on the original line.
                    objNewPLUTransItem = objItemRec.Clone
                    ' The value is read before the set-menu fields are zeroed, and it comes from
                    ' TotalValueIgnoreSetMenu, so set-menu pricing is not carried over.
                    dPluValue = objNewPLUTransItem.TotalValueIgnoreSetMenu
                    objNewPLUTransItem.SetMenuDeductionValueForCondiment = 0
                    objNewPLUTransItem.SetMenuAdjustments = 0

                    ' Refunded lines are replayed as refunds by negating quantity, value and
                    ' weight. lQty and dPluWeight are set in both branches, so no value carries
                    ' over from the previous item.
                    If objNewPLUTransItem.Refunded Then
                        lQty = objNewPLUTransItem.Quantity * -1
                        dPluValue = dPluValue * -1
                        dPluWeight = objNewPLUTransItem.PluWeight * -1
                    Else
                        lQty = objNewPLUTransItem.Quantity
                        dPluWeight = objNewPLUTransItem.PluWeight
                    End If

                    ' Main lines are added with no journal, rear form or rear display, and with
                    ' bUnattended False. The source line's PrinterGroup is kept.
                    Dim objNewMainTransItem As cTransItem = AddPLUToTransaction(objTrans, Nothing, _
                                                                                objNewPLUTransItem.CurrencySymbol, _
                                                                                lQty, objNewPLUTransItem.ItemPrice, _
                                                                                objPluRec, _
                                                                                dPluValue, _
                                                                                objCurrentClerk, _
                                                                                objThisEcr, String.Empty, _
                                                                                Nothing, _
                                                                                String.Empty, _
                                                                                objNewPLUTransItem.HasCondiments, _
                                                                                objNewPLUTransItem.AllowErrorCorrect, _
                                                                                Nothing, objNewPLUTransItem.PriceLevel, Nothing, objSalesBroadcast, objNewPLUTransItem.SoldFrom_KeyboardNo, objNewPLUTransItem.SoldFrom_GroupsKeyboard, _
                                                                                objNewPLUTransItem.PrinterGroup, _
                                                                                objNewPLUTransItem.UpSoldFromPLU, _
                                                                                cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.MaxPriceReplayGoesToKP), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.WastageGoesToKP), _
                                                                                objNewPLUTransItem.CardNoUsed, _
                                                                                objNewPLUTransItem.SchemeNoUsed, _
                                                                                dPluWeight, _
                                                                                objNewPLUTransItem.ModifierNo, objCCTVDevice, objNewPLUTransItem.AltDescription, objNewPLUTransItem.ManualWeightEntry, Nothing, objNewPLUTransItem.PLUPrefix, _
                                                                                objNewPLUTransItem.CondimentsGrouped, _
                                                                                objNewPLUTransItem.QtyMultiplyer, _
                                                                                objNewPLUTransItem.SoldFrom_QuickServiceKeyboardNo, _
                                                                                objNewPLUTransItem.PriceWasOverride, _
                                                                                objNewPLUTransItem.CardExpireDate, _
                                                                                objNewPLUTransItem.StringData1, _
                                                                                objNewPLUTransItem.RoomDescription, _
                                                                                bAdHocCondiment:=objNewPLUTransItem.AdHocCondiment, _
                                                                                bUnattended:=False, lEcrLocation:=objThisEcr.EcrLocation, eSource:=objNewPLUTransItem.AddSource, dCondimentValue:=objNewPLUTransItem.CondimentValue, dtCardIssuedDate:=objNewPLUTransItem.CardIssuedDate, bCardEnabled:=objNewPLUTransItem.CardEnabled, _
                                                                                szPLUSuffix:=objNewPLUTransItem.PLUSuffix, iSoldFromKeyboardPageNo:=objNewPLUTransItem.SoldFrom_KeyboardPageNo, iSeatingArea:=objNewPLUTransItem.SeatingArea)

                    ' Condiments are re-added only when their main line was added.
                    If Not objNewMainTransItem Is Nothing Then
                        ' szMainPluKey is the key the next condiment is inserted after. It starts
                        ' at the new main line and moves to each condiment as it is added, so
                        ' condiments keep their selection order directly under the new main line.
                        Dim szMainPluKey As String = objNewMainTransItem.Key
                        Dim szPluDescription As String = String.Empty
                        For Each objItem2 As cTransItem In arrCondimentItems
                            ' A condiment belongs to this main line when its MainPlu's LineKey
                            ' equals the LineKey of the cloned main line.
                            If objItem2.MainPlu.LineKey = objNewPLUTransItem.LineKey Then
                                Dim objNewCondimentTransItem As cTransItem = objItem2.Clone
                                objPluRec = objPlu.FindCache(objNewCondimentTransItem.Offset)
                                If Not objPluRec Is Nothing Then
                                    ' Only manual-message condiments pass their own description
                                    ' on. Every other condiment passes an empty description.
                                    If objNewCondimentTransItem.ManualMessage Then
                                        szPluDescription = objNewCondimentTransItem.Description
                                    Else
                                        szPluDescription = String.Empty
                                    End If
                                    ' The condiment value has its set-menu deduction removed
                                    ' before that field is cleared. For example, 1.50 with a 0.50
                                    ' deduction gives 1.00, and a refunded condiment then becomes
                                    ' -1.00.
                                    dPluValue = objNewCondimentTransItem.TotalValueIgnoreSetMenu
                                    objNewCondimentTransItem.SetMenuAdjustments = 0
                                    dPluValue = dPluValue - objNewCondimentTransItem.SetMenuDeductionValueForCondiment
                                    objNewCondimentTransItem.SetMenuDeductionValueForCondiment = 0
                                    If objNewCondimentTransItem.Refunded Then
                                        lQty = objNewCondimentTransItem.Quantity * -1
                                        dPluValue = dPluValue * -1
                                        dPluWeight = objNewCondimentTransItem.PluWeight * -1
                                    Else
                                        lQty = objNewCondimentTransItem.Quantity
                                        dPluWeight = objNewCondimentTransItem.PluWeight
                                    End If

                                    ' The condiment is added after szMainPluKey, with the new main
                                    ' line as its parent. Passing the parent lets
                                    ' AddPLUToTransaction apply any meal-deal price difference to
                                    ' it.
                                    Dim objAddPLUTransItem As cTransItem = AddPLUToTransaction(objTrans, Nothing, _
                                                                                               objNewCondimentTransItem.CurrencySymbol, _
                                                                                               lQty, _
                                                                                               objNewCondimentTransItem.ItemPrice, _
                                                                                               objPluRec, _
                                                                                               dPluValue, _
                                                                                               objCurrentClerk, _
                                                                                               objThisEcr, _
                                                                                               szMainPluKey, _
                                                                                               objNewMainTransItem, _
                                                                                               String.Empty, _
                                                                                               objNewCondimentTransItem.HasCondiments, _
                                                                                               objNewCondimentTransItem.AllowErrorCorrect, _
                                                                                               Nothing, _
                                                                                               objNewCondimentTransItem.PriceLevel, _
                                                                                               Nothing, _
                                                                                               objSalesBroadcast, objNewCondimentTransItem.SoldFrom_KeyboardNo, objNewCondimentTransItem.SoldFrom_GroupsKeyboard, _
                                                                                               objNewCondimentTransItem.PrinterGroup, _
                                                                                               objNewCondimentTransItem.UpSoldFromPLU, _
                                                                                               cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.MaxPriceReplayGoesToKP), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.WastageGoesToKP), _
                                                                                               objNewCondimentTransItem.CardNoUsed, _
                                                                                               objNewCondimentTransItem.SchemeNoUsed, _
                                                                                               dPluWeight, _
                                                                                               objNewCondimentTransItem.ModifierNo, objCCTVDevice, objNewCondimentTransItem.AltDescription, objNewCondimentTransItem.ManualWeightEntry, Nothing, objNewCondimentTransItem.PLUPrefix, _
                                                                                               objNewCondimentTransItem.CondimentsGrouped, _
                                                                                               objNewCondimentTransItem.QtyMultiplyer, _
                                                                                               objNewCondimentTransItem.SoldFrom_QuickServiceKeyboardNo, _
                                                                                               objNewCondimentTransItem.PriceWasOverride, _
                                                                                               objNewCondimentTransItem.CardExpireDate, _
                                                                                               objNewCondimentTransItem.StringData1, _
                                                                                               objNewCondimentTransItem.RoomDescription, _
                                                                                               bAdHocCondiment:=objNewCondimentTransItem.AdHocCondiment, _
                                                                                               szDescription:=szPluDescription, bUnattended:=False, _
                                                                                               lEcrLocation:=objThisEcr.EcrLocation, eSource:=objNewCondimentTransItem.AddSource, dCondimentValue:=objNewCondimentTransItem.CondimentValue, dtCardIssuedDate:=objNewCondimentTransItem.CardIssuedDate, bCardEnabled:=objNewCondimentTransItem.CardEnabled, _
                                                                                               szPLUSuffix:=objNewCondimentTransItem.PLUSuffix, iSoldFromKeyboardPageNo:=objNewCondimentTransItem.SoldFrom_KeyboardPageNo)
                                    ' The chain moves on only when the add succeeded. After a
                                    ' failed add, the next condiment still follows the last line
                                    ' that was added.
                                    If Not objAddPLUTransItem Is Nothing Then
                                        szMainPluKey = objAddPLUTransItem.Key
                                    End If

                                End If
                            End If
                        Next
                    End If
                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Adds one PLU line to the transaction through cTransaction.AddPlu and returns the new line,
    ''' or Nothing. Before the add, a condiment sold under a meal-deal main PLU has its meal-deal
    ''' modifier price difference added both to the main line and to its own value. After the add,
    ''' the Pepper subtotal hook and the real-time kitchen send may run. A null transaction returns
    ''' Nothing at once.
    ''' </summary>
    Private Function AddPLUToTransaction(ByRef objTrans As cTransaction, _
                               ByVal objJournal As CustomControl.CustomJournal, _
                               ByVal szCurrSymbol As String, _
                               ByVal iQty As Integer, _
                               ByVal dPluPrice As Double, _
                               ByVal objPluRec As cPluRec, _
                               ByVal dTotalValue As Double, _
                               ByRef objClerk As cClerkRec, _
                               ByVal objThisEcr As cECRRec, _
                               Optional ByVal szAfterKey As String = "", _
                               Optional ByVal objMainPlu As cTransItem = Nothing, _
                               Optional ByVal szKPMessage As String = "", _
                               Optional ByVal bThisMainPluHasCondiments As Boolean = False, _
                               Optional ByVal bCanBeErrorCorrected As Boolean = False, _
                               Optional ByRef objRearForm As CustomControl.frmRearScreen = Nothing, _
                               Optional ByVal lPriceLevel As Integer = 0, _
                               Optional ByVal objRearDisplay As cRearDisplay = Nothing, _
                               Optional ByRef objSalesBroadcast As cSalesBroadcast = Nothing, _
                               Optional ByVal lSoldFromKeyboardNo As Long = 0, _
                               Optional ByVal bSoldFromGroupsKeyboard As Boolean = False, _
                               Optional ByVal lUsePrintGroup As Long = 0, _
                               Optional ByVal lUpSoldFromPLUNo As Long = 0, _
                               Optional ByVal bRefundsGotoKP As Boolean = False, _
                               Optional ByVal bWastageGotoKP As Boolean = False, _
                               Optional ByVal szCardNoUsed As String = "", _
                               Optional ByVal lSchemeNoUsed As Long = 0, _
                               Optional ByVal dPluWeight As Double = 0, _
                               Optional ByVal iModifierNo As Integer = 0, _
                               Optional ByVal objCCTV As cCCTVDevice = Nothing, _
                               Optional ByVal szAltDescription As String = "", _
                               Optional ByVal bManualWeightEntry As Boolean = False, _
                               Optional ByRef objStatusBarBottom As CustomControl.StatusBarControl = Nothing, _
                               Optional ByVal szPLUPreFix As String = "", _
                               Optional ByVal bCondimentsGrouped As Boolean = False, _
                               Optional ByVal iQtyMultiplyer As Integer = 1, _
                               Optional ByVal lSoldFromQuickServiceKeyboardNo As Long = 0, _
                               Optional ByVal bPriceWasOverride As Boolean = False, _
                               Optional ByVal dtCardExpireDate As Date = Nothing, _
                               Optional ByVal szStringData1 As String = "", _
                               Optional ByVal szGuestName As String = "", _
                               Optional ByVal lClerkManagerOverride As Long = 0, _
                               Optional ByVal bAdHocCondiment As Boolean = False, _
                               Optional ByVal szDescription As String = Nothing, _
                               Optional ByVal bUnattended As Boolean = False, _
                               Optional ByVal lEcrLocation As Long = 0, _
                               Optional ByVal eSource As cTransItem.eAddSource = Nothing, _
                               Optional ByVal lPreSalesDetID As Long = 0, _
                               Optional ByVal bCheckAdjustmentTrigger As Boolean = True, _
                               Optional ByVal szLinkedPluModGUID As String = "", _
                               Optional ByVal dCondimentValue As Double = 0, _
                               Optional ByVal dtCardIssuedDate As Date = Nothing, _
                               Optional ByVal bCardEnabled As Boolean = False, _
                               Optional ByVal bCheckPepperAdjTrigger As Boolean = True, _
                               Optional ByVal szPLUSuffix As String = "", _
                               Optional ByVal iSoldFromKeyboardPageNo As Integer = 0, _
                               Optional ByVal iSeatingArea As Integer = 0, _
                               Optional ByVal bIgnoreDeductions As Boolean = False) As cTransItem

        Dim objTransItem As cTransItem = Nothing
        If objTrans Is Nothing Then Return Nothing

        ' Holds the meal-deal price difference times the quantity. It stays zero when any of the
        ' meal-deal conditions below fail.
        Dim cAddedAnyValueFromMealDealIncrease As Decimal = 0

        ' The meal-deal step runs only when deductions are not being ignored, a main PLU is given,
        ' the global MealDealModifier is above zero, the main PLU is cached and marked as a meal
        ' deal, and this PLU has a price record at lPriceLevel.
        If Not bIgnoreDeductions Then
            If Not objMainPlu Is Nothing Then
                Dim lMealDealModifier As Integer = cGlobalOptions.GetOption.MealDealModifier
                If lMealDealModifier > 0 Then
                    Dim cPlu As New cPlu
                    Dim objMainPluRec As cPluRec = cPlu.FindCache(objMainPlu.Offset)
                    If Not objMainPluRec Is Nothing Then
                        If objMainPluRec.IsMealDeal Then
                            Dim cPluPrices As New cPluPrices
                            Dim objThisPluPriceRec As cPluPricesRec = cPluPrices.FindCache(objPluRec.m_lPluNo, lPriceLevel, False)
                            If Not objThisPluPriceRec Is Nothing Then
                                ' The difference is this PLU's condiment price for the meal-deal
                                ' modifier, multiplied by the quantity. For example, 0.75 times a
                                ' quantity of 2 adds 1.50 to the main line's total here, and the
                                ' same 1.50 is added to this line's value in the AddPlu call
                                ' below.
                                Dim cThisPriceDifference As Decimal = objThisPluPriceRec.CondimentPrice(lMealDealModifier)
                                If cThisPriceDifference <> 0 Then
                                    cAddedAnyValueFromMealDealIncrease = cThisPriceDifference * iQty
                                    ' The main line's total is changed before AddPlu is called for
                                    ' the condiment.
                                    objTrans.ChangeTotalValue(objMainPlu, cAddedAnyValueFromMealDealIncrease, objJournal, False)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' The value passed in is dTotalValue plus the meal-deal difference. The difference is also
        ' passed as the last argument, so AddPlu receives both the combined value and the amount
        ' added.
        objTransItem = objTrans.AddPlu(gblOptions.szAppPath, objJournal, _
                            szCurrSymbol, _
                            iQty, dPluPrice, _
                            objPluRec, dTotalValue + cAddedAnyValueFromMealDealIncrease, _
                            objClerk, _
                            objThisEcr, szAfterKey, _
                            objMainPlu, _
                            szKPMessage, _
                            bThisMainPluHasCondiments, _
                            bCanBeErrorCorrected, _
                           objRearForm, lPriceLevel, objRearDisplay, objSalesBroadcast, lSoldFromKeyboardNo, bSoldFromGroupsKeyboard, lUsePrintGroup, lUpSoldFromPLUNo, bRefundsGotoKP, bWastageGotoKP, szCardNoUsed, lSchemeNoUsed, dPluWeight, iModifierNo, objCCTV, szAltDescription, bManualWeightEntry, objStatusBarBottom, szPLUPreFix, bCondimentsGrouped, iQtyMultiplyer, lSoldFromQuickServiceKeyboardNo, bPriceWasOverride, dtCardExpireDate, szStringData1, szGuestName, lClerkManagerOverride, bAdHocCondiment, szDescription, bUnattended, lEcrLocation, eSource, lPreSalesDetID, bCheckAdjustmentTrigger, szLinkedPluModGUID, dCondimentValue, False, dtCardIssuedDate, bCardEnabled, szPLUSuffix, iSoldFromKeyboardPageNo, iSeatingArea, cAddedAnyValueFromMealDealIncrease)
        If Not objTransItem Is Nothing Then

            ' After a successful add, the Pepper subtotal check runs with the AddItem apply method
            ' and a fresh key event args object, unless the caller turns it off with
            ' bCheckPepperAdjTrigger.
            If bCheckPepperAdjTrigger Then
                Dim objKeyEventArgs As New PosLinkKeyEventArgs
                ProcessPepperSubTotal(objJournal, objClerk, objTrans, objKeyEventArgs, objRearForm, bUnattended, objSalesBroadcast, objRearDisplay, objCCTV, objThisEcr, cInterfaces.cPepperInterface.eNumAutoApplyMetods.AddItem, String.Empty)
            End If

        End If

        ' When the Suffix global flag is on, the new line is sent on its own to RealTimeKVSend as
        ' a one-item list. A failed add is never sent.
        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.Suffix) AndAlso Not objTransItem Is Nothing Then
            Dim cTransItemsColl As New ArrayList
            cTransItemsColl.Add(objTransItem)
            cPrinting.RealTimeKVSend(objTrans, cTransItemsColl, objThisEcr, objClerk)
        End If

        Return objTransItem

    End Function

    ''' <summary>
    ''' Checks whether adding dTotalVal to dDestSubTotal goes over the track spend limit. When it
    ''' does, the user may raise the limit after a clerk security check and an amount entry. When it
    ''' does not, a percentage warning may be shown once. The caller reads m_bContinue to decide
    ''' whether to sell, and m_dIncreateLimitVal for any increase.
    ''' </summary>
    Private Function CheckTrackSpendLimit(ByVal objJournal As CustomControl.CustomJournal, _
                                          ByRef objMaxSpendLine As cTransItem, _
                                          ByVal objCurrentClerk As cClerkRec, _
                                          ByVal objKeyEventArgs As PosLinkKeyEventArgs, _
                                          ByVal dTotalVal As Decimal, _
                                          ByVal bUnattended As Boolean, _
                                          ByVal dMaxTrackSpendLimitVal As Decimal, _
                                          ByVal dDestSubTotal As Decimal, _
                                          ByRef objTrans As cTransaction) As cCheckTrackSpendLimitResult

        Dim objResult As New cCheckTrackSpendLimitResult
        ' The default is to continue, so a zero limit or a total under the limit lets the sale go
        ' on.
        objResult.m_bContinue = True

        ' A limit of zero turns off the whole check, and m_dNewVal is then left unset.
        If dMaxTrackSpendLimitVal <> 0 Then
            objResult.m_dNewVal = dDestSubTotal + dTotalVal
            ' Only a total strictly above the limit prompts. For example, limit 50, subtotal 45
            ' and item 8 give 53, which prompts, while a total of exactly 50 does not.
            If objResult.m_dNewVal > dMaxTrackSpendLimitVal Then

                Dim eResult As frmPopupBase.eButtonSelected
                ' Unattended tills cannot show the prompt, so they take Cancel and the sale stops.
                If Not bUnattended Then
                    eResult = SafeShowMsgBox(cUsrTxt.Txt("Max Spend"), _
                                                   cUsrTxt.Txt("Selling This Item Will Exceed The Max Spend Limit Of") & " " & FormatVal(dMaxTrackSpendLimitVal), 30, cUsrTxt.Txt("Increase Limit"), cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
                Else
                    eResult = frmPopupBase.eButtonSelected.eButton2
                End If

                ' Recording that the dialog was shown stops the approaching-limit warning further
                ' down from also showing.
                objResult.m_bDialogShown = True
                If eResult = frmPopupBase.eButtonSelected.eButton2 Then
                    objResult.m_bContinue = False
                Else
                    Dim bCanIncreaseTrackSpendLimit As Boolean = False
                    Dim objClerkSecurityOverrideResult As cClerkSecurityOverrideResult

                    ' The current clerk's own security record decides first. When it does not
                    ' allow raising the limit, another clerk can authorise through
                    ' ClerkSecurityOverride.
                    Dim objClerkSecurity As cClerkSecurityRec = (New cClerkSecurity).GetClerkSecurity(objCurrentClerk, mainModule.gblOptions.cThisECR)
                    If Not objClerkSecurity Is Nothing Then
                        bCanIncreaseTrackSpendLimit = objClerkSecurity.m_bAllowincreaseTrackSpendLimit
                    End If

                    If Not bCanIncreaseTrackSpendLimit Then
                        objClerkSecurityOverrideResult = ClerkSecurityOverride(objCurrentClerk, cUsrTxt.Txt("You Are Not Allowed To Increase Track Spend Limit"), bUnattended, objTrans, False)
                        If Not objClerkSecurityOverrideResult.m_objClerkSecurity Is Nothing Then
                            bCanIncreaseTrackSpendLimit = objClerkSecurityOverrideResult.m_objClerkSecurity.m_bAllowincreaseTrackSpendLimit
                            If bCanIncreaseTrackSpendLimit Then
                                ' When the overriding clerk is allowed to raise the limit, that
                                ' clerk's number is stored on the key event args for later use.
                                objKeyEventArgs.SecurityClerkOverride = objClerkSecurityOverrideResult.m_lClerkUsed
                            End If
                        End If

                        If Not bCanIncreaseTrackSpendLimit Then objResult.m_bContinue = False

                    End If

                    If objResult.m_bContinue Then

                        ' The amount entry is shown only when attended. The unattended path has
                        ' already ended at Cancel, so it never reaches this point.
                        If Not bUnattended Then
                            ' The entry accepts up to 8 characters of item value, with 2 decimal
                            ' places.
                            Dim objEntry As New frmEntry(cUsrTxt.Txt("Enter Increase Value"), cMagCardConfig.eNumCardTypes.ItemValue, 8, False, False, String.Empty)
                            objEntry.DecimalPlaces = 2
                            objEntry.ShowDialog(m_ObjBaseForm)

                            If objEntry.DialogResult = Windows.Forms.DialogResult.Cancel Then
                                objResult.m_bContinue = False
                            Else
                                ' The amount entered is kept in the result so the caller can see
                                ' how much the limit was raised.
                                objResult.m_dIncreateLimitVal = objEntry.ReturnValue
                            End If

                            objEntry.Dispose()
                            objEntry = Nothing

                        End If

                        If objResult.m_bContinue Then
                            ' A zero increase leaves the spend line unchanged.
                            If objResult.m_dIncreateLimitVal <> 0 Then
                                If Not objMaxSpendLine Is Nothing Then
                                    ' The spend line's TotalValue holds the limit shown to the
                                    ' user, so raising the limit adds to it. MajorGroup is reset
                                    ' to 0 so the approaching-limit warning can show again.
                                    objMaxSpendLine.TotalValue = objMaxSpendLine.TotalValue + objResult.m_dIncreateLimitVal
                                    objMaxSpendLine.MajorGroup = 0
                                    If Not objJournal Is Nothing Then
                                        ' The journal is refreshed only when one is given; the
                                        ' line is changed either way.
                                        objJournal.UpDateTotalValue(objMaxSpendLine.Key, objMaxSpendLine.TotalValue)
                                    End If
                                End If
                            End If
                        End If
                    End If

                End If
            End If

            ' The warning check runs only when the over-limit dialog did not show. It needs a
            ' spend line with a positive SalesGroup, used as a percentage, and a MajorGroup of 0,
            ' which marks that no warning has been given yet.
            If Not objResult.m_bDialogShown Then
                If Not objMaxSpendLine Is Nothing Then
                    If objMaxSpendLine.SalesGroup > 0 Then
                        If objMaxSpendLine.MajorGroup = 0 Then
                            ' The warning threshold is SalesGroup percent of the limit. For
                            ' example, limit 50 with SalesGroup 80 gives 40, so a new total of 42
                            ' warns.
                            Dim dWarningVal As Decimal = objMaxSpendLine.TotalValue / 100 * objMaxSpendLine.SalesGroup
                            If objResult.m_dNewVal >= dWarningVal Then
                                If Not bUnattended Then
                                    SafeShowMsgBox(cUsrTxt.Txt("Max Spend"), _
                                                   cUsrTxt.Txt("Approaching Max Spend Limit Of") & " " & FormatVal(objMaxSpendLine.TotalValue), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                End If
                                ' The line is marked as warned even when unattended and no message
                                ' was shown, so the warning is not checked again until a limit
                                ' increase resets MajorGroup.
                                objMaxSpendLine.MajorGroup = 1
                            End If
                        End If
                    End If
                End If
            End If

        End If

        Return objResult

    End Function

End Class
