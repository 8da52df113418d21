Imports System.Windows.Forms
Imports EposDatabase.cInterfaces

Namespace Classes.OrderGenie
    ''' <summary>
    ''' An instance holds only the send flag, so all other state of an export run lives in locals
    ''' and in the cache passed down the recursive extract methods.
    ''' </summary>
    Public Class cOrderGenieExport

        ''' <summary>
        ''' Returns the finished result when run inline. When bOnThread is True it returns at once
        ''' with a blank cDoExportResult (no error, empty JSON, not sent) and the thread's own
        ''' result is discarded, so a threaded caller cannot learn whether the export or the upload
        ''' failed.
        ''' </summary>
        Public Function DoExport(bSendIt As Boolean, bOnThread As Boolean) As cDoExportResult
            ' This is stored on the instance, and the export reads it only when it reaches the
            ' upload step. A threaded run uses its own instance, so a later DoExport call does not
            ' change whether that run uploads.
            m_bSendIt = bSendIt

            If bOnThread Then
                Dim objRun As New cOrderGenieExport()

                objRun.m_bSendIt = bSendIt

                ' A Thread created this way is a foreground thread by default, so it keeps the
                ' process alive until the export finishes.
                Dim t As New Threading.Thread(New Threading.ThreadStart(Sub() objRun.DoExportProc()))

                t.Start()

                Return New cDoExportResult()
            Else
                Return DoExportProc()
            End If
        End Function

        ''' <summary>
        ''' Runs the whole export and always hands back a result object; any exception along the way
        ''' is caught and reported through m_bError and m_szError rather than thrown.
        ''' </summary>
        Private Function DoExportProc() As cDoExportResult
            Dim objReturn As New cDoExportResult()

            Try
                Dim objDetTab As New EposDatabase.cKeyboardDet()
                Dim objHeadTab As New EposDatabase.cKeyboardHead()
                Dim objKeyBoardDetailsTable As New EposDatabase.cKeyboardDetRec()
                Dim objMenus As New MenusRec()
                ' create the cache of plus and prices, fast ways to get to everything we need
                Dim cache As New cOrderGenieExportCache()

                ' The cache is loaded before any keyboard is extracted, because ProcessKeyboardKey
                ' reads its PLU, master and condiment-keyboard collections and
                ' ExtractSingleKeyboard appends generated condiment lists and list numbers to it.
                cache.Load()

                ' Then we need to get all keyboards that we link as a starting point
                Dim keyboards As List(Of Long) = GetUniqueStartingKeyboards()

                ' Each starting keyboard becomes its own MenuRec with its own keyboard list, so a
                ' keyboard reachable from two starting points is extracted into both menus.
                For Each keyboardNo As Long In keyboards
                    ' up the call stack, if a keyboard has header colours, then they will be stipulated against the first page we find them on.
                    If objHeadTab.Find(keyboardNo, EposDatabase.cKeyboardHeadRec.eKeyBoardType.TYPE_PLU, True) Then
                        Dim keyboard As New MenuRec() With {.menuId = keyboardNo, .menuName = objHeadTab.StringValue("Description")}

                        ' True marks this entry as reached through a keyboard change; keyboard
                        ' links pass the flag on unchanged, while condiment lists reached from a
                        ' PLU key are extracted with False.
                        ExtractKeyboard(keyboard, keyboardNo, cache, True)
                        ' Pruning runs per menu straight after extraction, so every later step
                        ' only sees the surviving keyboards.
                        RemoveRedundantKeyboards(keyboard)

                        objMenus.menus.Add(keyboard)
                    End If

                    objHeadTab.Close()
                Next

                ' Everything below, up to the level cleanup, is skipped when no menu was built or
                ' the cache holds no PLUs; the JSON then carries only the menus.
                If objMenus.menus.Count > 0 AndAlso cache.arrAllPlus.Count > 0 Then
                    ' Filled by ConvertCPluRecToPlusRec with every positive condiment keyboard
                    ' number an exported PLU refers to; used near the end to choose which
                    ' keyboards are exported as condiment lists.
                    Dim arrCondimentListsUsed As New Hashtable()
                    ' Keyed by PLU number, this is the set of exported PLUs; the later passes over
                    ' variants, prices, allergens, suitabilities and prompt groups only touch rows
                    ' whose PLU is in it, and its sorted order becomes the order of objMenus.plus.
                    Dim arrCondPlus As New SortedList(Of Long, PlusRec)()
                    Dim objVariants As New EposDatabase.cPLUVariants()
                    Dim objPrices As New EposDatabase.cPluPrices()
                    Dim objAllergens As New EposDatabase.cPLUAllergens()
                    Dim objDietarySuitability As New EposDatabase.cPLUDietarySuitability()

                    ' Every cached PLU is exported here, not only those placed on an extracted
                    ' keyboard.
                    For Each objPosItem As EposDatabase.cPluRec In cache.arrAllPlus.Values
                        Dim objPlus As PlusRec = ConvertCPluRecToPlusRec(cache, objPosItem, arrCondimentListsUsed)

                        arrCondPlus.Add(objPlus.pluNo, objPlus)
                    Next

                    ' A PLU pulled in as a variant target is added to arrCondPlus during this
                    ' loop, so its own variant rows are still picked up when they come later in
                    ' PLUNo order, and it receives prices, allergens and suitabilities from the
                    ' passes that follow.
                    If objVariants.Open("Select * From PLUVariants Order By PLUNo", False) Then
                        Do While Not objVariants.EOF
                            If arrCondPlus.ContainsKey(objVariants.LongValue("PLUNo")) Then
                                Dim objPluModifier As PlusRec = arrCondPlus.Item(objVariants.LongValue("PLUNo"))
                                Dim objVariant As New EposDatabase.cPLUVariants.cPLUVariantsRec()

                                objVariant.InitFromDatabase(objVariants)
                                objPluModifier.AddVariant(objVariant)

                                ' The variant target is looked up and converted only when it is
                                ' not already exported; when FindCache finds nothing the target is
                                ' skipped while the variant stays on its parent.
                                If Not arrCondPlus.ContainsKey(objVariant.m_lVariantPlu) Then
                                    Dim variantPosItem As EposDatabase.cPluRec = (New EposDatabase.cPlu()).FindCache(objVariant.m_lVariantPlu)

                                    If Not variantPosItem Is Nothing Then
                                        Dim variantPlu As PlusRec = ConvertCPluRecToPlusRec(cache, variantPosItem, arrCondimentListsUsed)

                                        If Not variantPlu Is Nothing Then
                                            arrCondPlus.Add(objVariant.m_lVariantPlu, variantPlu)
                                        End If
                                    End If
                                End If
                            End If

                            objVariants.MoveNext()
                        Loop
                    End If

                    objVariants.Close()

                    ' Rows come in PLU and price-level order, so each PlusRec receives its prices
                    ' level by level, each together with the PLU's master record from the cache or
                    ' Nothing.
                    If objPrices.Open("Select * From PluPrices Order By PLUNo, PriceLevel", False) Then
                        Do While Not objPrices.EOF
                            If arrCondPlus.ContainsKey(objPrices.LongValue("PLUNo")) Then
                                Dim objPrice As New EposDatabase.cPluPricesRec()

                                objPrice.InitFromDatabase(objPrices)

                                Dim objPluModifier As PlusRec = arrCondPlus.Item(objPrices.LongValue("PLUNo"))
                                Dim objMaster As PlusRec = Nothing

                                If cache.arrPlusMaster.ContainsKey(objPrices.LongValue("PLUNo")) Then
                                    objMaster = cache.arrPlusMaster.Item(objPrices.LongValue("PLUNo"))
                                End If

                                objPluModifier.AddPrice(objPrice, objMaster)
                            End If

                            objPrices.MoveNext()
                        Loop
                    End If

                    objPrices.Close()

                    ' Allergen rows, like the suitability rows below, are keyed by the PLU column
                    ' rather than PLUNo and are attached to each exported PLU in offset order.
                    If objAllergens.Open("Select * From PLUAllergens Order By PLU, Offset", False) Then
                        Do While Not objAllergens.EOF
                            If arrCondPlus.ContainsKey(objAllergens.LongValue("PLU")) Then
                                Dim objPluModifier As PlusRec = arrCondPlus.Item(objAllergens.LongValue("PLU"))
                                Dim objAllergen As New EposDatabase.cPLUAllergens.cPluDietReqHead.cPLUAllergensRec()

                                objAllergen.InitFromDatabase(objAllergens)
                                objPluModifier.AddAllergen(objAllergen)
                            End If

                            objAllergens.MoveNext()
                        Loop
                    End If

                    objAllergens.Close()

                    If objDietarySuitability.Open("Select * From PLUDietarySuitability Order By PLU, Offset", False) Then
                        Do While Not objDietarySuitability.EOF
                            If arrCondPlus.ContainsKey(objDietarySuitability.LongValue("PLU")) Then
                                Dim objPluModifier As PlusRec = arrCondPlus.Item(objDietarySuitability.LongValue("PLU"))
                                Dim objSuitability As New EposDatabase.cPLUDietarySuitability.cPLUDietarySuitabilityRec()

                                objSuitability.InitFromDatabase(objDietarySuitability)
                                objPluModifier.AddrDietarySuitability(objSuitability)
                            End If

                            objDietarySuitability.MoveNext()
                        Loop
                    End If

                    objDietarySuitability.Close()

                    ' Condiments
                    If cache.arrApplyCondiments.Count > 0 Then
                        For Each objDummyKeyBoard As ApplyCondiment In cache.arrApplyCondiments
                            For Each objPLU As EposDatabase.cPluRec In objDummyKeyBoard.arrApplyToPLUS.Values
                                If arrCondPlus.ContainsKey(objPLU.m_lPluNo) Then
                                    arrCondPlus.Item(objPLU.m_lPluNo).AddDummyCond(objDummyKeyBoard.objDummyList)
                                End If
                            Next
                        Next
                    End If

                    If arrCondPlus.Values.Count > 0 Then
                        objMenus.plus = New List(Of PlusRec)()

                        ' FixPrices runs only after every price row has been added, and before
                        ' AddPriceLevel adds cache.defaultPriceLevels; both receive the master
                        ' record, or Nothing when the PLU has none.
                        For Each objPlus As PlusRec In arrCondPlus.Values
                            Dim objMaster As PlusRec

                            If cache.arrPlusMaster.ContainsKey(objPlus.pluNo) Then
                                objMaster = cache.arrPlusMaster.Item(objPlus.pluNo)
                            Else
                                objMaster = Nothing
                            End If

                            objPlus.FixPrices(objMaster)
                            objPlus.AddPriceLevel(cache.defaultPriceLevels, objMaster)

                            objMenus.plus.Add(objPlus)
                        Next
                    End If

                    ' Get all Dietary suitabilities
                    Dim objSuitabilities As New EposDatabase.cDietarySuitability()

                    ' Definitions with an offset of zero or less are left out, here and in the
                    ' allergen list below.
                    If objSuitabilities.Open("Select * From DietarySuitability Order By Offset", True) Then
                        Do While Not objSuitabilities.EOF
                            If objSuitabilities.LongValue("Offset") > 0 Then
                                objMenus.AddDietarySuitability(objSuitabilities.LongValue("Offset"), objSuitabilities.StringValue("Description"))
                            End If

                            objSuitabilities.MoveNext()
                        Loop
                    End If

                    objSuitabilities.Close()

                    ' Get all allergens
                    Dim objAllergenDefinitions As New EposDatabase.cAllergens()

                    If objAllergenDefinitions.Open("Select * From Allergens Order By Offset", True) Then
                        Do While Not objAllergenDefinitions.EOF
                            If objAllergenDefinitions.LongValue("Offset") > 0 Then
                                objMenus.AddAllergenData(objAllergenDefinitions.LongValue("Offset"), objAllergenDefinitions.StringValue("Description"))
                            End If

                            objAllergenDefinitions.MoveNext()
                        Loop
                    End If

                    objAllergenDefinitions.Close()

                    ' Get all the modifiers
                    Dim objMods As New EposDatabase.cModifiers()
                    ' Records which modifier numbers were exported so prompt-group lines can be
                    ' limited to them; modifiers with a Factor of zero or less are left out of
                    ' both the menu and this set.
                    Dim arrModifiersUsed As New HashSet(Of Long)()

                    If objMods.Open("Select * From Modifiers Order By ModifierNo", True) Then
                        Do While Not objMods.EOF
                            Dim objModifier As New EposDatabase.cModifiersRec()

                            objModifier.InitFromDatabase(objMods)

                            If objModifier.Factor > 0 Then
                                objMenus.AddModifier(objModifier)
                                arrModifiersUsed.Add(objMods.LongValue("ModifierNo"))
                            End If

                            objMods.MoveNext()
                        Loop
                    End If

                    objMods.Close()

                    Dim objPromptGroupsHead As New EposDatabase.cPrompGroupsHead()
                    Dim objPromptGroupsDetail As New EposDatabase.cPrompGroupsDetail()

                    If objPromptGroupsHead.Open("Select * From PromptGroupsHead Order By PromptGroupNo", True) Then
                        Do While Not objPromptGroupsHead.EOF

                            ' One detail query is run per head row, with the numeric group number
                            ' concatenated into the SQL text; lines come back in LineNum order.
                            If objPromptGroupsDetail.Open("Select * From PromptGroupsDetail Where PromptGroupNo=" & objPromptGroupsHead.LongValue("PromptGroupNo") & " Order By LineNum", True) Then
                                Do While Not objPromptGroupsDetail.EOF
                                    Dim objGroupsDetailRec As New EposDatabase.cPrompGroupsDetail.cPrompGroupsDetailRec()

                                    objGroupsDetailRec.initFromDatabase(objPromptGroupsDetail)

                                    ' Lines of any prompt type other than PLU and MODIFIER are
                                    ' always kept. A group whose lines are all filtered out never
                                    ' reaches AddPromptGroup, so it does not appear in the menu at
                                    ' all.
                                    Dim bAdd As Boolean = True

                                    ' for plus only add if the plu is on the list of all plus
                                    If objGroupsDetailRec.m_ePromptType = EposDatabase.cPrompGroupsDetail.ePromptType.PLU Then
                                        bAdd = arrCondPlus.ContainsKey(objGroupsDetailRec.m_lOffset)
                                    End If

                                    ' for modifiers only add if the offset is on the list of exported modifiers
                                    If objGroupsDetailRec.m_ePromptType = EposDatabase.cPrompGroupsDetail.ePromptType.MODIFIER Then
                                        bAdd = arrModifiersUsed.Contains(objGroupsDetailRec.m_lOffset)
                                    End If

                                    If bAdd Then
                                        objMenus.AddPromptGroup(objPromptGroupsHead.LongValue("PromptGroupNo"), objPromptGroupsHead.StringValue("Description"), objPromptGroupsHead.StringValue("DialogPrompt"), objGroupsDetailRec)
                                    End If

                                    objPromptGroupsDetail.MoveNext()
                                Loop
                            End If

                            objPromptGroupsDetail.Close()

                            objPromptGroupsHead.MoveNext()
                        Loop
                    End If

                    objPromptGroupsHead.Close()

                    ' Key-type row filter for the condiment keyboard detail query; only TYPE_PLU
                    ' keys are turned into condiment items below.
                    Dim objRows As Integer() = New Integer() {CustomControl.KeyboardControl.cButton.enumKeyTypes.TYPE_PLU, 6}

                    ' Condiment lists are exported only when at least one exported PLU refers to
                    ' one.
                    If arrCondimentListsUsed.Count > 0 Then
                        ' Deal with Next Keyboard or PLU Keys
                        If objHeadTab.Find(-1, EposDatabase.cKeyboardHeadRec.eKeyBoardType.TYPE_PLU, True) Then
                            Do While Not objHeadTab.EOF
                                ' A fresh head record per row; it is filled only for keyboards
                                ' whose detail lookup succeeds.
                                Dim objKeyBoard As New EposDatabase.cKeyboardHeadRec()

                                If arrCondimentListsUsed.ContainsKey(objHeadTab.IntValue("KeyboardNo")) Then
                                    If objDetTab.Find(objHeadTab.IntValue("KeyboardNo"), -1, -1, -1, objRows, True) Then
                                        objKeyBoard.InitFromDatabase(objHeadTab)

                                        Do While Not objDetTab.EOF
                                            objKeyBoardDetailsTable.InitFromDatabase(objDetTab)

                                            ' Only PLU keys whose PLU is exported become condiment
                                            ' entries; every other key on the list is dropped.
                                            If objKeyBoardDetailsTable.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.TYPE_PLU Then
                                                If arrCondPlus.ContainsKey(objKeyBoardDetailsTable.m_KeyOffset) Then
                                                    objMenus.AddCondiment(objKeyBoard, objKeyBoardDetailsTable)
                                                End If
                                            End If

                                            objDetTab.MoveNext()
                                        Loop
                                    End If

                                    objDetTab.Close()
                                End If

                                objHeadTab.MoveNext()
                            Loop
                        End If

                        objHeadTab.Close()
                    End If

                    ' The generated "Options" lists are added after the real condiment lists,
                    ' under the numbers they took from cache.lNextListNo.
                    If cache.arrApplyCondiments.Count > 0 Then
                        For Each dummy As ApplyCondiment In cache.arrApplyCondiments
                            objMenus.AddCondiment(dummy.objDummyList)
                        Next
                    End If
                End If

                ' Runs whether or not the PLU data above was built. Inside each MenuLevelRec, any
                ' MenuLevelsRec without a plus list is removed; removal waits for a second loop
                ' because a collection cannot be changed while For Each walks it.
                For Each keyboard As MenuRec In objMenus.menus
                    For Each level As MenuLevelRec In keyboard.menuLevels
                        If Not level Is Nothing Then
                            Dim arrKeyBoardsToDelete As New ArrayList()

                            For Each levels As MenuLevelsRec In level.menuLevels
                                If Not levels Is Nothing Then
                                    ' see if this is only a condiments dialog
                                    If levels.plus Is Nothing Then
                                        arrKeyBoardsToDelete.Add(levels)
                                    End If
                                End If
                            Next

                            ' Now get rid of all the dialogs that are only condiments!!!
                            For Each objLevelToDelete As MenuLevelsRec In arrKeyBoardsToDelete
                                level.menuLevels.Remove(objLevelToDelete)
                            Next
                        End If
                    Next
                Next

                ' An empty or null string from ToJson counts as failure, in which case nothing is
                ' written or sent.
                objReturn.m_szJson = EposDatabase.cUtilities.ToJson(Of MenusRec)(objMenus)

                If String.IsNullOrEmpty(objReturn.m_szJson) Then
                    objReturn.m_bError = True
                    objReturn.m_szError = "Failed To Create Json"
                Else
                    ' The file is written before any upload, so the JSON is saved even when
                    ' sending later fails.
                    EposDatabase.cUtilities.WriteToFile("MenuOutPut.json", objReturn.m_szJson, False)
                End If

                If objReturn.m_bError = False Then
                    ' Only runs when the caller asked to send; DirectCast means the interface must
                    ' be a cOrderGenie, otherwise an InvalidCastException goes to the catch below.
                    If m_bSendIt Then
                        Dim objInterFace As cOrderGenie = DirectCast((New EposDatabase.cInterfaces()).GetInterFace(EposDatabase.cInterfaces.eInterfaceType.OrderGenie), cOrderGenie)

                        ' With an empty URL nothing is sent and no error is set, so the result
                        ' shows both m_bError and m_bSent as False.
                        If objInterFace.URL.Length > 0 Then
                            Dim objSend As New cOrderGenieRequests(gblOptions.cThisECR, gblOptions.szAppPath, objInterFace.URL, objInterFace.TimeOut, objInterFace.APIKey, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
                            Dim objExportMenuResult As cOrderGenieRequests.cExportMenuResult = objSend.ExportMenu(objReturn.m_szJson)

                            objSend.Dispose()

                            ' A send failure is both written to the interface log and returned;
                            ' the built JSON stays in the result either way.
                            If objExportMenuResult.m_bError Then
                                objReturn.m_bError = True
                                objReturn.m_szError = objExportMenuResult.m_szError
                                EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.Interface, "Send Error: " & objExportMenuResult.m_szError)
                            Else
                                objReturn.m_bSent = True
                            End If
                        End If
                    End If
                End If

                Return objReturn
            Catch ex As Exception
                ' m_szJson keeps whatever was set before the exception, so a failure during the
                ' upload still returns the built JSON.
                objReturn.m_bError = True
                objReturn.m_szError = ex.Message
            End Try

            Return objReturn
        End Function

        ''' <summary>
        ''' Copies the fields of one cached PLU into an export record and notes the condiment
        ''' keyboards it uses in arrCondListsUsed. Prices, variants, allergens and suitabilities are
        ''' not set here; DoExportProc adds them afterwards.
        ''' </summary>
        Private Function ConvertCPluRecToPlusRec(cache As cOrderGenieExportCache, objPosPluRec As EposDatabase.cPluRec, arrCondListsUsed As Hashtable) As PlusRec
            Dim objPlus As New PlusRec()
            Dim objMasterRec As PlusRec

            ' The keyboard description comes from the PLU's master record when there is one and it
            ' is not empty; a missing master, or a master with an empty keyboardDescription, falls
            ' back to the PLU's own Description.
            If cache.arrPlusMaster.ContainsKey(objPosPluRec.m_lPluNo) Then
                objMasterRec = cache.arrPlusMaster.Item(objPosPluRec.m_lPluNo)
                objPlus.keyboardDescription = objMasterRec.keyboardDescription
            End If

            If String.IsNullOrEmpty(objPlus.keyboardDescription) Then
                objPlus.keyboardDescription = objPosPluRec.Description
            End If

            objPlus.pluNo = objPosPluRec.m_lPluNo
            objPlus.pluDescription = objPosPluRec.Description
            objPlus.pluReceiptName = objPosPluRec.ReceiptDescription
            objPlus.pluPromptGroup = objPosPluRec.m_lPromptGroup
            objPlus.ageRestriction = objPosPluRec.m_lAgeLimit
            objPlus.modifier1Prefix = objPosPluRec.Modifier1Prefix
            objPlus.modifier1Suffix = objPosPluRec.Modifier1Suffix
            objPlus.isWeightPlu = objPosPluRec.m_bIsWeightPlu
            ' A PLU is exported as unavailable when it is disabled or when StockItemIsAvailable
            ' reports that its stock countdown has run out.
            objPlus.available = (Not objPosPluRec.m_bDisabled AndAlso StockItemIsAvailable(objPosPluRec))
            objPlus.allowZeroPrice = objPosPluRec.m_bAllowZeroPriceSale
            objPlus.printGroupId = objPosPluRec.m_iPrinterGroup

            ' condiments stays unset when the PLU has no condiment lists, rather than becoming an
            ' empty list.
            If objPosPluRec.CondimentLists.Count > 0 Then
                objPlus.condiments = New List(Of Integer)()

                For Each objKeyBoard As EposDatabase.cKeyboardHeadRec In objPosPluRec.CondimentLists
                    ' Keyboard numbers of zero or less are skipped; the hashtable is used as a set
                    ' with the number as both key and value, so a list shared by many PLUs is
                    ' stored once.
                    If objKeyBoard.m_KeyboardNo > 0 Then
                        objPlus.condiments.Add(objKeyBoard.m_KeyboardNo)

                        If Not arrCondListsUsed.ContainsKey(objKeyBoard.m_KeyboardNo) Then
                            arrCondListsUsed.Add(objKeyBoard.m_KeyboardNo, objKeyBoard.m_KeyboardNo)
                        End If
                    End If
                Next
            End If

            Return objPlus
        End Function

        ''' <summary>
        ''' A PLU is unavailable only when it has a stock record with countdown enabled, sale below
        ''' zero prohibited and a countdown quantity of zero or less. For example, quantity 0 with
        ''' both flags set gives False, quantity 3 gives True, and quantity -2 with sale below zero
        ''' allowed gives True.
        ''' </summary>
        Private Function StockItemIsAvailable(objPOSPLUItem As EposDatabase.cPluRec) As Boolean
            Dim objStock As EposDatabase.cPluStockRec = (New EposDatabase.cPluStock()).FindCache(EposDatabase.cPluStockRec.eNumCountDownType.PLU, objPOSPLUItem.m_lPluNo)

            If objStock Is Nothing Then Return True
            If Not objStock.m_bEnablePluCountdown Then Return True
            If Not objStock.m_bPhohibitSaleBelowZero Then Return True
            If objStock.PluCountDownQty > 0 Then Return True

            Return False
        End Function

        ''' <summary>
        ''' Collects each distinct positive default keyboard level across all cached ECR records, in
        ''' the order the hashtable enumerates them rather than ECR order. If no ECR has one, or the
        ''' cache returns Nothing, the list is just keyboard 1. For example, levels 5, 5, 0 and 2
        ''' give 5 and 2 in some order.
        ''' </summary>
        Private Function GetUniqueStartingKeyboards() As List(Of Long)
            Dim keyboards As New List(Of Long)
            Dim arrEcrs As Hashtable = (New EposDatabase.cIRCFile()).GetAllIRCCache(False)

            If Not arrEcrs Is Nothing Then
                For Each objEcr As DictionaryEntry In arrEcrs
                    Dim objECRRec As EposDatabase.cECRRec = CType(objEcr.Value, EposDatabase.cECRRec)

                    If (objECRRec.DefaultKeyboardLevel > 0) AndAlso (Not keyboards.Contains(objECRRec.DefaultKeyboardLevel)) Then
                        keyboards.Add(objECRRec.DefaultKeyboardLevel)
                    End If
                Next
            End If

            ' Just in case default keyboard 0 was not specified!
            If keyboards.Count = 0 Then
                ' Have to cover defaultkeyboard 0 as a level
                keyboards.Add(1)
            End If

            Return keyboards
        End Function

        ''' <summary>
        ''' Looks up the head rows for a keyboard number and extracts each one not flagged
        ''' ExcludeFromMenuExport. An excluded keyboard is never added to objMenu.keyboards, so
        ''' every key linking to it calls this again and repeats the lookup.
        ''' </summary>
        Private Sub ExtractKeyboard(objMenu As MenuRec, keyboard As Long, cache As cOrderGenieExportCache, accessedThroughKeyboardChange As Boolean)
            Dim objHeadTab As New EposDatabase.cKeyboardHead()

            If objHeadTab.Find(keyboard, EposDatabase.cKeyboardHeadRec.eKeyBoardType.TYPE_PLU, True) Then
                Do While Not objHeadTab.EOF
                    ' Some keyboards that we have on POS don't replicate very well as they rely too heavily on the printer or just won't work properly as 
                    ' there are too many quirks of the POS System. IE some sites do a full keyboard with screen lines as a menu which has no context in an app.
                    ' This option enables us to not send such keyboards.
                    If Not objHeadTab.BoolValue("ExcludeFromMenuExport") Then
                        ExtractSingleKeyboard(objMenu, keyboard, objHeadTab.StringValue("Description"), cache, accessedThroughKeyboardChange)
                    End If

                    objHeadTab.MoveNext()
                Loop
            End If

            objHeadTab.Close()
        End Sub

        ''' <summary>
        ''' The keyboard joins the menu before its keys are read, so when a key links back to it,
        ''' directly or through other keyboards, ProcessKeyboardKey finds it in objMenu.keyboards
        ''' and does not recurse again; this is what stops cycles of keyboard links. Reading starts
        ''' at page 1.
        ''' </summary>
        Private Sub ExtractSingleKeyboard(objMenu As MenuRec, keyboardNo As Long, keyboardDescription As String, cache As cOrderGenieExportCache, accessedThroughKeyboardChange As Boolean)
            Dim keyboard As New KeyboardRec() With {.id = keyboardNo, .name = keyboardDescription, .backgroundColourHex = ToHexColour(EposDatabase.cGlobalOptions.GetOption.m_HeaderBackGround1)}

            objMenu.AddKeyboard(keyboard)

            ' Both lists are filled by objMenu.ProcessItem while this keyboard's PLU keys are
            ' processed, across all its pages and any keys merged in through top-left links;
            ' keyboards reached through links get their own pair.
            Dim arrTreatAsCondimentPlus As New SortedList()
            Dim arrAddedItems As New SortedList()
            Dim arrKeyboardPages As New List(Of KeyboardPageRec)

            ExtractSingleKeyboardKeys(objMenu, arrKeyboardPages, keyboardNo, 1, cache, arrTreatAsCondimentPlus, arrAddedItems, accessedThroughKeyboardChange)

            ' Pages are added in the order they were discovered, not by number: if page 1 links to
            ' page 3 and page 3 to page 2, the order is 1, 3, 2.
            For Each page As KeyboardPageRec In arrKeyboardPages
                keyboard.AddPage(page)
            Next

            ' A generated list is made only when this keyboard had both condiment-style PLUs and
            ' ordinary items to attach them to.
            If arrTreatAsCondimentPlus.Count > 0 AndAlso arrAddedItems.Count > 0 Then
                Dim newCondiment As New ApplyCondiment()

                ' The number comes from the run-wide counter, which is bumped at the end, so each
                ' generated list in the run gets its own number.
                newCondiment.objDummyList.keyboardNo = CInt(cache.lNextListNo)
                ' Zero minimum and maximum and untilClear False are fixed for every generated
                ' list; its description is the keyboard name plus " Options", e.g. "Drinks
                ' Options".
                newCondiment.objDummyList.minItems = 0
                newCondiment.objDummyList.maxItems = 0
                newCondiment.objDummyList.untilClear = False
                newCondiment.objDummyList.description = keyboardDescription & " Options"
                newCondiment.objDummyList.condPLUs = New List(Of CondPLUsRec)

                For Each objCondPlu As CondPLUsRec In arrTreatAsCondimentPlus.Values
                    newCondiment.objDummyList.condPLUs.Add(objCondPlu)

                    ' Each condiment PLU's modifier is also added to that PLU's master record in
                    ' the cache, when there is one.
                    If cache.arrPlusMaster.ContainsKey(objCondPlu.pluNo) Then
                        cache.arrPlusMaster.Item(objCondPlu.pluNo).AddModifier(objCondPlu.modifier)
                    End If
                Next

                ' The same SortedList object is stored; DoExportProc later walks its values to
                ' attach this list to those PLUs.
                newCondiment.arrApplyToPLUS = arrAddedItems

                cache.arrApplyCondiments.Add(newCondiment)

                cache.lNextListNo += 1
            End If
        End Sub

        ''' <summary>
        ''' Adds page pageNo to arrKeyboardPages before reading its keys, so a next-page key leading
        ''' back here finds the page already listed and does not recurse. Keys of the four listed
        ''' types with a positive offset are processed, and the resulting items are added sorted by
        ''' row, then column: keys at (row 2, col 1), (1, 3) and (1, 1) end up as (1, 1), (1, 3),
        ''' (2, 1).
        ''' </summary>
        Private Sub ExtractSingleKeyboardKeys(objMenu As MenuRec, arrKeyboardPages As List(Of KeyboardPageRec), keyboardNo As Long, pageNo As Object, cache As cOrderGenieExportCache, arrTreatAsCondimentPlus As SortedList, arrAddedItems As SortedList, accessedThroughKeyboardChange As Boolean)
            Dim objPage As New KeyboardPageRec() With {.pageNo = pageNo}

            arrKeyboardPages.Add(objPage)

            Dim arrKeyboardItems As New List(Of KeyboardItemRec)
            Dim objRows As Integer() = New Integer() {CustomControl.KeyboardControl.cButton.enumKeyTypes.TYPE_KEYBOARD, CustomControl.KeyboardControl.cButton.enumKeyTypes.TYPE_PLU, CustomControl.KeyboardControl.cButton.enumKeyTypes.TYPE_KEYBOARD_TOP_LEFT, CustomControl.KeyboardControl.cButton.enumKeyTypes.TYPE_NEXT_PAGE}
            Dim objDetTab As New EposDatabase.cKeyboardDet()

            If objDetTab.Find(keyboardNo, pageNo, -1, -1, objRows, True) Then
                Do While Not objDetTab.EOF
                    Dim objKeyBoardDetailsTable As New EposDatabase.cKeyboardDetRec()

                    objKeyBoardDetailsTable.InitFromDatabase(objDetTab)

                    If objKeyBoardDetailsTable.m_KeyOffset > 0 Then
                        ProcessKeyboardKey(objMenu, keyboardNo, objKeyBoardDetailsTable, arrKeyboardItems, arrKeyboardPages, cache, arrTreatAsCondimentPlus, arrAddedItems, accessedThroughKeyboardChange)
                    End If

                    objDetTab.MoveNext()
                Loop
            End If

            objDetTab.Close()

            ' List.Sort is not stable, so two items at the same row and column may come out in
            ' either order.
            arrKeyboardItems.Sort(Function(x, y)
                                      Dim rowComparison = x.row.CompareTo(y.row)

                                      If rowComparison = 0 Then
                                          Return x.column.CompareTo(y.column)
                                      Else
                                          Return rowComparison
                                      End If
                                  End Function
            )

            For Each objItem As KeyboardItemRec In arrKeyboardItems
                objPage.AddItem(objItem)
            Next
        End Sub

        ''' <summary>
        ''' Turns one detail key into at most one page item and recurses into whatever the key
        ''' reaches: a linked keyboard, a PLU's condiment lists, another keyboard's key at the same
        ''' position, or another page. arrKeyboardItems belongs to the page being read, and an item
        ''' with the same actionId and text as one already there is not added again.
        ''' </summary>
        Private Sub ProcessKeyboardKey(objMenu As MenuRec, keyboardNo As Long, objDetRec As EposDatabase.cKeyboardDetRec, arrKeyboardItems As List(Of KeyboardItemRec), arrKeyboardPages As List(Of KeyboardPageRec), cache As cOrderGenieExportCache, arrTreatAsCondimentPlus As SortedList, arrAddedItems As SortedList, accessedThroughKeyboardChange As Boolean)
            Dim objItem As New KeyboardItemRec() With {.row = objDetRec.m_KeyRow, .column = objDetRec.m_KeyCol, .text = objDetRec.KeyText, .colourHex = ToHexColour(objDetRec.m_KeyColour), .textColourHex = ToHexColour(objDetRec.m_TextColour)}

            Select Case objDetRec.m_KeyType
                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.TYPE_KEYBOARD
                    objItem.action = "keyboard"
                    objItem.actionId = objDetRec.m_KeyOffset

                    If Not arrKeyboardItems.Exists(Function(item As KeyboardItemRec)
                                                       Return item.actionId = objItem.actionId AndAlso item.text = objItem.text
                                                   End Function) Then
                        arrKeyboardItems.Add(objItem)
                    End If

                    If Not objMenu.keyboards.Exists(Function(item As KeyboardRec)
                                                        Return item.id = objDetRec.m_KeyOffset
                                                    End Function) Then
                        ' The link flag received is forwarded unchanged to the linked keyboard.
                        ExtractKeyboard(objMenu, objDetRec.m_KeyOffset, cache, accessedThroughKeyboardChange)
                    End If
                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.TYPE_PLU
                    ' The key offset is the PLU number; when the PLU is not in the cache its
                    ' condiment lists are skipped, but ProcessItem still runs and the key is still
                    ' added as a plu item.
                    Dim objPLU As EposDatabase.cPluRec = (New EposDatabase.cPlu()).FindCache(objDetRec.m_KeyOffset)

                    If Not objPLU Is Nothing Then
                        If Not objPLU.CondimentLists Is Nothing Then
                            For Each objCondDetRec As EposDatabase.cKeyboardHeadRec In objPLU.CondimentLists
                                If Not objMenu.keyboards.Exists(Function(item As KeyboardRec)
                                                                    Return item.id = objCondDetRec.m_KeyboardNo
                                                                End Function) Then
                                    ' Condiment keyboards are extracted into this same menu, with
                                    ' the link flag False, and only when not already present.
                                    ExtractKeyboard(objMenu, objCondDetRec.m_KeyboardNo, cache, False)
                                End If
                            Next
                        End If
                    End If

                    ' set the condiments / modifiers available against a plu

                    objMenu.ProcessItem(objDetRec, arrTreatAsCondimentPlus, arrAddedItems, cache.arrAllPlus, cache.arrCondimentKeyboards, cache.arrPlusMaster, accessedThroughKeyboardChange)

                    ' all condiments are automatically catered for by the menu system, we dont need to pass all this info through
                    If (Not objPLU Is Nothing AndAlso objPLU.TreatAsCondiment) OrElse (Not objPLU Is Nothing AndAlso objPLU.HideOnOrderGenie) OrElse (Not objPLU Is Nothing AndAlso Not objPLU.m_bAllowZeroPriceSale AndAlso cache.arrPlusMaster.ContainsKey(objPLU.m_lPluNo) AndAlso Not cache.arrPlusMaster.Item(objPLU.m_lPluNo).HasPrices()) Then
                        ' The key has already been through ProcessItem, so its PLU can still feed
                        ' the condiment lists, but no button is shown for a PLU that is treated as
                        ' a condiment, hidden on OrderGenie, or has a master record with no prices
                        ' while zero-price sale is off.
                        Exit Sub
                    End If

                    objItem.action = "plu"
                    objItem.actionId = objDetRec.m_KeyOffset

                    If Not arrKeyboardItems.Exists(Function(item As KeyboardItemRec)
                                                       Return item.actionId = objItem.actionId AndAlso item.text = objItem.text
                                                   End Function) Then
                        arrKeyboardItems.Add(objItem)
                    End If
                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.TYPE_KEYBOARD_TOP_LEFT
                    ' Only a key pointing at the keyboard being read is stopped here, which
                    ' prevents that key from recursing into itself.
                    If keyboardNo = objDetRec.m_KeyOffset Then Exit Sub

                    Dim objkeyboardDet As New EposDatabase.cKeyboardDet()

                    ' Reads the key at the same page, column and row on the keyboard the offset
                    ' names; each key found is processed under keyboardNo with the current item
                    ' list, so it lands on the current page as if it sat there. This Find call
                    ' takes no key-type filter.
                    If objkeyboardDet.Find(objDetRec.m_KeyOffset, objDetRec.m_PageNo, objDetRec.m_KeyCol, objDetRec.m_KeyRow, True) Then
                        Do While Not objkeyboardDet.EOF
                            Dim objKeyBoardDetailsTable As New EposDatabase.cKeyboardDetRec()

                            objKeyBoardDetailsTable.InitFromDatabase(objkeyboardDet)

                            If objKeyBoardDetailsTable.m_KeyOffset > 0 Then
                                ProcessKeyboardKey(objMenu, keyboardNo, objKeyBoardDetailsTable, arrKeyboardItems, arrKeyboardPages, cache, arrTreatAsCondimentPlus, arrAddedItems, accessedThroughKeyboardChange)
                            End If

                            objkeyboardDet.MoveNext()
                        Loop
                    End If

                    objkeyboardDet.Close()
                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.TYPE_NEXT_PAGE
                    objItem.action = "page"

                    ' Worked on page 2: offset 1 gives page 3, offset 2 gives page 1, offset 3
                    ' gives page 1, and offset 6 gives page 3. Offsets of zero or less never
                    ' arrive here because callers skip such keys.
                    Dim nextPage As Long = objDetRec.m_KeyOffset

                    ' when keyoffset = 1 we move on to the next page
                    If nextPage = 1 Then
                        nextPage = objDetRec.m_PageNo + 1
                        ' when the KeyOffset = 2 we move back to the previous page
                    ElseIf nextPage = 2 Then
                        nextPage = objDetRec.m_PageNo - 1
                        ' when KeyOffset = 3, we move back to page 1
                    ElseIf nextPage = 3 Then
                        nextPage = 1
                        ' from 4 onwards it is always the page KeyOffset - 3
                    Else
                        nextPage = nextPage - 3
                    End If

                    objItem.actionId = nextPage

                    If Not arrKeyboardItems.Exists(Function(item As KeyboardItemRec)
                                                       Return item.actionId = objItem.actionId AndAlso item.text = objItem.text
                                                   End Function) Then
                        arrKeyboardItems.Add(objItem)
                    End If

                    ' Each target page is read once per keyboard; its keys go into their own item
                    ' list, while arrKeyboardPages and the condiment lists are shared.
                    If Not arrKeyboardPages.Exists(Function(page As KeyboardPageRec)
                                                       Return page.pageNo = nextPage
                                                   End Function) Then
                        ExtractSingleKeyboardKeys(objMenu, arrKeyboardPages, keyboardNo, nextPage, cache, arrTreatAsCondimentPlus, arrAddedItems, accessedThroughKeyboardChange)
                    End If
            End Select
        End Sub

        ' removes all dialogs that have only other keyboards on them, as these are redundant and are junk we don't need to import into app / portal
        ' as much as they are a pita for our staff when managing customers, setting up pages with nothing but links to other pages are not needed
        ' in the cloud.
        Private Shared Sub RemoveRedundantKeyboards(objMenu As MenuRec)
            ' Repeats passes until one changes nothing; any removal sets the flag, so there is
            ' always a final pass that finds no work. For example, if keyboard 7 has a page 1 with
            ' only a page key to an empty page 2, the first pass drops page 2, marks 7, removes
            ' links to 7 and deletes it; the next pass drops any page those removed links left
            ' empty.
            Dim keyboardsRemoved As Boolean = True

            ' need to run the cleanup twice, the first time will remove redundant keys and blank pages, the second time will get lists that only have pages with links to other lists.
            ' they will then be removed.
            ' need to loop round as first time remove keys only pointing to pages that don't have anything on them, could end up with pages only containing page links that were pointing to null pages.
            ' this first time it pointed to a page that would have link 4 on it. But this page is empty and deleted.
            ' the 2nd time it calls remove page that only contain page links.
            While keyboardsRemoved
                keyboardsRemoved = False

                ' first see if we have any blank pages
                Dim keyboardsToDeleteWithNoButtons As New List(Of KeyboardRec)
                Dim keyboardIdsToDelete As New List(Of Long)

                For Each objKeyboard As KeyboardRec In objMenu.keyboards
                    Dim pagesToRemove As New List(Of KeyboardPageRec)

                    For Each objPage As KeyboardPageRec In objKeyboard.pages
                        ' A page emptied by the previous pass's link removal is dropped here on
                        ' the next pass.
                        If objPage.items.Count = 0 Then
                            pagesToRemove.Add(objPage)
                        End If
                    Next

                    ' get rid of all pages with nothing on them
                    For Each pageToDelete As KeyboardPageRec In pagesToRemove
                        objKeyboard.pages.Remove(pageToDelete)

                        keyboardsRemoved = True
                    Next

                    ' if we have removed all pages then add to our delete array
                    ' also if we only have pages with next keyboard / pages keys then add
                    If objKeyboard.pages.Count = 0 Or Not objKeyboard.pages.Exists(Function(page As KeyboardPageRec)
                                                                                       Return page.items.Exists(Function(item As KeyboardItemRec)
                                                                                                                    Return item.action.ToLower <> "page"
                                                                                                                End Function)
                                                                                   End Function) _
                    Then
                        ' A keyboard is marked when no pages are left or when every item on every
                        ' page has the action "page", compared case-insensitively; a keyboard
                        ' holding any plu or keyboard item is kept.
                        keyboardsToDeleteWithNoButtons.Add(objKeyboard)
                        keyboardIdsToDelete.Add(objKeyboard.id)
                    End If
                Next

                ' then remove keys that try to send us to a keyboard that has no keys
                For Each startKeyboard As KeyboardRec In objMenu.keyboards
                    Dim itemsToRemove As New List(Of KeyboardItemRec)

                    For Each page As KeyboardPageRec In startKeyboard.pages
                        For Each item As KeyboardItemRec In page.items
                            ' Links are removed from every keyboard, including those about to be
                            ' deleted; this action check is case-sensitive, unlike the "page" test
                            ' above.
                            If item.action = "keyboard" AndAlso keyboardIdsToDelete.Contains(item.actionId) Then
                                itemsToRemove.Add(item)
                            End If
                        Next

                        For Each itemToRemove As KeyboardItemRec In itemsToRemove
                            page.items.Remove(itemToRemove)
                            keyboardsRemoved = True
                        Next
                    Next
                Next

                ' finally delete the keyboards with no keys
                For Each keyboardToDelete As KeyboardRec In keyboardsToDeleteWithNoButtons
                    objMenu.keyboards.Remove(keyboardToDelete)

                    keyboardsRemoved = True
                Next
            End While
        End Sub

        ''' <summary>
        ''' Makes "#rrggbb" by dropping the first two characters of Color.Name, which for a colour
        ''' built with FromArgb is its ARGB value in lowercase hex. For -13408615 (ARGB FF336699)
        ''' Name is "ff336699" and the result "#336699". A value outside the Int32 range makes CInt
        ''' throw, which DoExportProc reports as an error.
        ''' </summary>
        Private Shared Function ToHexColour(colour As Long) As String
            Dim argbColour As Color = Color.FromArgb(CInt(colour))

            Return "#" & argbColour.Name.ToString().Substring(2)
        End Function

        ''' <summary>
        ''' Same conversion for a Color already in hand; used for the keyboard background taken from
        ''' the global options.
        ''' </summary>
        Private Shared Function ToHexColour(argbColor As Color) As String
            Return "#" & argbColor.Name.ToString().Substring(2)
        End Function

        ''' <summary>
        ''' Read by DoExportProc only at the upload step; DoExport sets it on every call, and a
        ''' threaded run gets it on its own instance.
        ''' </summary>
        Private m_bSendIt As Boolean

        ''' <summary>
        ''' Outcome of one export: m_bError and m_szError report a failure, m_szJson holds the
        ''' serialised menu once built, and m_bSent becomes True only after a successful upload.
        ''' </summary>
        Public Class cDoExportResult
            Public m_bError As Boolean
            Public m_szError As String
            Public m_szJson As String
            Public m_bSent As Boolean

            ''' <summary>
            ''' Strings start empty rather than Nothing, so an early result, such as the immediate
            ''' one from a threaded DoExport, still carries usable empty strings.
            ''' </summary>
            Public Sub New()
                m_szError = ""
                m_szJson = ""
            End Sub
        End Class
    End Class
End Namespace
