' Turns the clerk's picks on the button options screen into priced condiment lines, and relays
' stock link update events to the rest of the engine. When OK is pressed, the options handler
' prices each selected button against a free allowance. It then matches the results against the
' lines already on the order, cancels lines that are no longer chosen and chains the new ones onto
' the main item. Disabled status from the stock link goes through InitDisabledKeyboardKeys to the
' main keyboard, the function bar and the quick service keyboard, which the countdown helpers also
' update. The order lookups return a cGetPepperOrdersResult whose m_bError and m_szError flags
' carry any failure. The options handler reads everything it works on from
' m_objButtonOptionScreen, so that screen state must be filled in before OK arrives.
Imports System.Collections.Generic
Imports CustomControl.KeyboardControl
Imports EposDatabase
Imports System.Net.Sockets
Imports SoapApis
Imports System.Text.RegularExpressions
Partial Public Class cEposEngine
    Inherits PosLink.cEngineBase


#Region "Events"

#End Region

#Region "Variables"

#End Region

#Region "Properties"

#End Region

    ''' <summary>
    ''' Only a key whose text is OK, in any letter case, does the pricing and reconcile work. Every
    ''' other key, and an OK with no groups, skips straight to ExitCurrentMode at the end, so any
    ''' button press closes the options mode.
    ''' </summary>
    Private Sub m_objButtonOptionsListControl_OnButton(sender As Object, e As CustomControl.ButtonOptionsList.ButtonOptionEventArgs) Handles m_objButtonOptionsListControl.OnButton
        If (e.OptionsButton.KeyText.ToUpper() = "OK") Then
            Dim colErrors As New ArrayList
            Dim arrGroups As SortedList = m_objButtonOptionsListControl.GetGroups
            If (arrGroups.Count > 0) Then
                Dim objGroup As CustomControl.ButtonOptionsList.cButtonOptionsGroup, objButton As CustomControl.ButtonOptionsList.cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem
                Dim dicEntry As DictionaryEntry, objItem As cPluOptionsChargeItems, iLocalPos As Integer
                Dim objPluPrices As New cPluPrices, objPluPriceRec As cPluPricesRec, dPrice As Double
                Dim arrOptions As New Hashtable, objGroupItem As CustomControl.ButtonOptionsList.cButtonOptionsGroup.cGroup, objChargeItem As cPluOptionsChargeItems
                Dim arrAllowedGroupItems As SortedList, objTransLineItem As cTransItem

                For Each dicEntry In arrGroups
                    objGroup = dicEntry.Value
                    ' iLocalPos is the number of picks the group gives free. The section's
                    ' FreeItems wins when it is positive, otherwise the group's DefaultCount is
                    ' used. Each priced unit later takes one off it, and once it is zero or below
                    ' the units carry the charge price.
                    iLocalPos = 0
                    'Use Free Items If We Have Any Otherwise Default To Set Default Number
                    If objGroup.m_objSection.FreeItems > 0 Then
                        iLocalPos = objGroup.m_objSection.FreeItems
                    Else
                        iLocalPos = objGroup.DefaultCount
                    End If
                    Dim arrSelected As SortedList = objGroup.SelectedItems
                    Dim arrSorted As SortedList = objGroup.SortGroups

                    If Not arrSorted Is Nothing AndAlso arrSorted.Count > 0 Then
                        'Reduce Our Count To Only Be For The Avaliable Selected Items, Not Those That The Clerk Has Selected
                        Dim bDoDefaultMaths As Boolean = False
                        ' First pass, only with section counters. A sub-group whose default button
                        ' is still selected, or which has no unselected default, produces no
                        ' charge lines. Its selected factors still use up the free allowance, so
                        ' later sub-groups get fewer free units. Example: FreeItems 3 and a kept
                        ' default with factor 1 leaves iLocalPos at 2.
                        If objGroup.m_objSection.UseSectionCounters Then
                            For Each dicSortEntry As DictionaryEntry In arrSorted
                                objGroupItem = dicSortEntry.Value
                                If Not objGroupItem.m_arrButtons Is Nothing AndAlso objGroupItem.m_arrButtons.Count > 0 Then
                                    bDoDefaultMaths = False
                                    ' The scan stops at a selected default, which forces False. An
                                    ' unselected default only sets True and keeps scanning, so a
                                    ' later selected default still wins.
                                    For Each objButton In objGroupItem.m_arrButtons
                                        If objButton.m_bSelected Then
                                            If objButton.m_bDefault Then
                                                bDoDefaultMaths = False
                                                Exit For
                                            End If
                                        Else
                                            If objButton.m_bDefault Then bDoDefaultMaths = True
                                        End If
                                    Next
                                    If bDoDefaultMaths = False Then
                                        For Each objButton In objGroupItem.m_arrButtons
                                            If objButton.m_bSelected AndAlso objButton.m_iFactor > 0 Then
                                                iLocalPos = iLocalPos - objButton.m_iFactor
                                            End If
                                        Next
                                    End If
                                End If
                            Next
                        End If

                        ' Second pass over the same sub-groups. Only those where the clerk moved
                        ' off the default (an unselected default is met before any selected one)
                        ' get charge items. The others keep their default without writing any
                        ' line.
                        For Each dicSortEntry As DictionaryEntry In arrSorted
                            objGroupItem = dicSortEntry.Value
                            If Not objGroupItem.m_arrButtons Is Nothing AndAlso objGroupItem.m_arrButtons.Count > 0 Then
                                bDoDefaultMaths = False
                                For Each objButton In objGroupItem.m_arrButtons
                                    'Default/Selected Logic
                                    If objButton.m_bSelected Then
                                        If objButton.m_bDefault Then
                                            bDoDefaultMaths = False
                                            Exit For
                                        End If
                                    Else
                                        If objButton.m_bDefault Then
                                            'We Have A Default Button So Handle Default Maths
                                            bDoDefaultMaths = True
                                            'Write Out Default Item If We Need To
                                            If objButton.m_iFactor > 0 AndAlso objGroup.m_objSection.OutPutNoWhenChanging Then
                                                'Only OutPut If We Have Selected An Item And It Has A Factor!!
                                                Dim bOutPutNo As Boolean = True
                                                If Not objGroupItem.m_objSelected Is Nothing AndAlso objGroupItem.m_objSelected.m_iFactor = 0 Then
                                                    bOutPutNo = False
                                                End If
                                                If bOutPutNo Then AddChargeItem(objGroupItem, arrOptions, objButton, 0, True)
                                            End If
                                            Exit For
                                        End If
                                    End If
                                Next
                                ' Each selected button in a changed sub-group is priced: its own
                                ' factor price when it overrides the PLU, otherwise the condiment
                                ' price for its modifier from the cached PLU price record. If no
                                ' record is found, the price stays 0.
                                If bDoDefaultMaths Then
                                    For Each objButton In objGroupItem.m_arrButtons
                                        If objButton.m_bSelected Then
                                            Dim dChargePrice As Double = 0
                                            'Calculate PLU Price
                                            If objButton.OverridePLUPrice Then
                                                dChargePrice = objButton.m_dFactorPrice
                                            Else
                                                objPluPriceRec = objPluPrices.FindCache(objButton.m_lOffset, 1, False)
                                                If Not objPluPriceRec Is Nothing Then
                                                    dChargePrice = objPluPriceRec.CondimentPrice(objButton.m_iModifier)
                                                End If
                                            End If
                                            'Add To Selected List
                                            If objGroup.m_objSection.UseSectionCounters Then
                                                ' With counters, a button with a factor adds one
                                                ' line per unit, and each unit draws on the free
                                                ' allowance. A factor of 0 adds a single full-price
                                                ' line and leaves the allowance alone. Without
                                                ' counters, every selected button is charged in
                                                ' full.
                                                If objButton.m_iFactor > 0 Then
                                                    'We Need To Add The Factor Price In
                                                    Dim dUsedPrice As Double = 0
                                                    ' Example: iLocalPos 2, factor 3, charge 0.50. Unit
                                                    ' 1 sees 2 and is priced 0, unit 2 sees 1 and is
                                                    ' priced 0, unit 3 sees 0 and is priced 0.50,
                                                    ' leaving iLocalPos at -1. Later buttons in the
                                                    ' group are then charged for every unit.
                                                    For o = 1 To objButton.m_iFactor
                                                        dUsedPrice = 0
                                                        'If Pos Is < 1 Then
                                                        If iLocalPos <= 0 Then
                                                            dUsedPrice = dChargePrice
                                                        Else
                                                            dUsedPrice = 0
                                                        End If
                                                        'Add Item In With Price
                                                        AddChargeItem(objGroupItem, arrOptions, objButton, dUsedPrice, False)
                                                        iLocalPos -= 1
                                                    Next
                                                Else
                                                    AddChargeItem(objGroupItem, arrOptions, objButton, dChargePrice, False)
                                                End If
                                            Else
                                                'Add Item With Full Price
                                                AddChargeItem(objGroupItem, arrOptions, objButton, dChargePrice, False)
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        Next
                    End If
                Next
                ' arrOptions now holds every charge item under the key AddChargeItem gave it. The
                ' sorted list later orders them by m_iPos, and a repeated m_iPos would make
                ' SortedList.Add throw.
                Dim arrOptionsSorted As New SortedList
                Dim arrTransLineItemsToRemove As New ArrayList
                If arrOptions.Count > 0 Then
                    ' When the screen was opened on lines already in the order, each existing line
                    ' that has a LinkedPluModKey is matched against the new items by group GUID
                    ' and button number. A match drops the new item so it isn't added twice. No
                    ' match marks the existing line for cancelling. Lines with an empty key are
                    ' left alone.
                    If Not m_objButtonOptionScreen.m_arrExistingItems Is Nothing AndAlso m_objButtonOptionScreen.m_arrExistingItems.Count > 0 Then
                        For Each dicEntry In m_objButtonOptionScreen.m_arrExistingItems
                            objTransLineItem = dicEntry.Value
                            If objTransLineItem.LinkedPluModKey.Length > 0 Then
                                Dim strLookingForKey As String = String.Empty
                                ' The removal from arrOptions happens only after this inner loop
                                ' has exited, so the Hashtable is never changed while it is being
                                ' enumerated. Each existing line absorbs at most one new item. If
                                ' a factor of 3 gave three items with the same group and button,
                                ' one existing line removes one of them and the other two are
                                ' still added.
                                For Each dicEntry2 As DictionaryEntry In arrOptions
                                    objChargeItem = dicEntry2.Value
                                    Dim szTempKey As String = objChargeItem.m_szGroupGUID & ":" & objChargeItem.m_lButtonNo
                                    If objTransLineItem.LinkedPluModKey = szTempKey Then
                                        strLookingForKey = dicEntry2.Key
                                        Exit For
                                    End If
                                Next
                                If strLookingForKey.Length = 0 Then
                                    'This Is A Condiment On The Main/Charge Itme That Needs Deleting As It No Longer Exists
                                    arrTransLineItemsToRemove.Add(objTransLineItem)
                                Else
                                    'We Have Found A Cnodiment Already Existing
                                    If arrOptions.ContainsKey(strLookingForKey) Then
                                        'Remove From Options Array List AS It Already Exists In The Order
                                        arrOptions.Remove(strLookingForKey)
                                    End If
                                End If
                            End If
                        Next
                    End If
                Else
                    ' With no option chosen at all, every existing item is cancelled, including
                    ' lines without a link key such as the main item.
                    If Not m_objButtonOptionScreen.m_arrExistingItems Is Nothing AndAlso m_objButtonOptionScreen.m_arrExistingItems.Count > 0 Then
                        'No Options Selected So Delete Main Item And Any Condiments
                        For Each dicEntry In m_objButtonOptionScreen.m_arrExistingItems
                            objTransLineItem = dicEntry.Value
                            arrTransLineItemsToRemove.Add(objTransLineItem)
                        Next
                    End If
                End If
                If arrTransLineItemsToRemove.Count > 0 Then
                    For Each objTransLineItem In arrTransLineItemsToRemove
                        ' Each marked line is error corrected as a cancel of the mix, in the order
                        ' it was collected, against the screen's own transaction, journal and
                        ' clerk.
                        ErrorCorrectItem(m_objButtonOptionScreen.m_objJournal, objTransLineItem, cTransItem.eCorrectionType.eCancelUndoMix, True, False, False, m_objButtonOptionScreen.m_objTransaction, False, m_objButtonOptionScreen.m_objClerk, m_objButtonOptionScreen.m_objKeyEventArgs, Nothing, False, False, False, Nothing, gblOptions.cThisECR, gblOptions.objSalesBroadcast, gblOptions.objRearDisplay, gblOptions.objCCTVDevice, False, CurrentMode, True)
                    Next
                End If
                Dim objTransLine As cTransItem
                For Each dicEntry In arrOptions
                    objItem = dicEntry.Value
                    ' Re-keying by m_iPos makes the new lines go into the order in button position
                    ' order, rather than in the Hashtable's order.
                    arrOptionsSorted.Add(objItem.m_iPos, objItem)
                Next

                If arrOptionsSorted.Count > 0 Then
                    ' The options GUID is made only once and reused when the screen is reopened.
                    ' It is stamped on the main PLU and passed with every condiment, which ties
                    ' them together as one set.
                    If m_objButtonOptionScreen.m_szOptionsGUID.Length = 0 Then m_objButtonOptionScreen.m_szOptionsGUID = System.Guid.NewGuid.ToString
                    m_objButtonOptionScreen.m_objMainPlu.PluModGUID = m_objButtonOptionScreen.m_szOptionsGUID
                    ' The parent key starts as the main item's key and moves to each newly added
                    ' line (see below). Each condiment is therefore linked to the line before it,
                    ' forming a chain from the main item.
                    Dim szMainPluKey As String = m_objButtonOptionScreen.m_objMainPlu.Key
                    For Each dicEntry In arrOptionsSorted
                        objItem = dicEntry.Value
                        ' Each item is added at quantity 1, with its computed value as both the
                        ' price and the amount, and with its own modifier, prefix, suffix and
                        ' text.
                        objTransLine = AddPLUToTransaction(m_objButtonOptionScreen.m_objTransaction, m_objButtonOptionScreen.m_objJournal, CurrencySymbolFormatted, 1, objItem.m_dValue, objItem.m_objPluRec, objItem.m_dValue, m_objButtonOptionScreen.m_objClerk, gblOptions.cThisECR, szMainPluKey, Nothing, String.Empty, False, True, Nothing, 1, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, 0, False, -1, 0, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eCondimentsOnSeparateLines), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eCondimentPriceOnKP), String.Empty, 0, 0, objItem.m_iModifier, gblOptions.objCCTVDevice, String.Empty, False, m_objStatusBarBottom, objItem.m_szPrefix, False, 0, 0, False, DateTime.MinValue, String.Empty, String.Empty, m_objButtonOptionScreen.m_objKeyEventArgs.SecurityClerkOverride, True, objItem.m_szText, False, gblOptions.cThisECR.EcrLocation, cTransItem.eAddSource.eNormal, 0, False, m_objButtonOptionScreen.m_szOptionsGUID, objItem.m_dValue, DateTime.MinValue, False, False, objItem.m_szSuffix, 0, 0, False)
                        If Not objTransLine Is Nothing Then
                            ' The new line's link key is what the reconcile above matches next
                            ' time. The condiment flag, printer group and KP/KV properties are
                            ' taken from the main item so the line goes with it.
                            objTransLine.LinkedPluModKey = objItem.Key
                            objTransLine.SoldAsCondiment = True
                            objTransLine.PrinterGroup = m_objButtonOptionScreen.m_objMainPlu.PrinterGroup
                            m_objButtonOptionScreen.m_objTransaction.SetKPKVProperties(m_objButtonOptionScreen.m_objMainPlu, objTransLine)
                            ' If AddPLUToTransaction returns Nothing, this step is skipped, and
                            ' the next condiment is linked to the last line that was added.
                            szMainPluKey = objTransLine.Key
                            'Reset The Qty's
                            m_objButtonOptionScreen.m_objTransaction.ResetModifier(m_objButtonOptionScreen.m_objJournal)
                            m_objButtonOptionScreen.m_objTransaction.ResetPrefix(m_objButtonOptionScreen.m_objJournal)
                            m_objButtonOptionScreen.m_objTransaction.ResetSuffix(m_objButtonOptionScreen.m_objJournal)
                            'Do The Deduct Proc
                            DoDeductProc(m_objButtonOptionScreen.m_objTransaction, gblOptions.cThisECR, objTransLine, objItem.m_objPluRec, Nothing, "ButtonOptionsList_OnButton", False, Nothing)
                        End If
                    Next
                End If
            End If
        End If
        ' This runs on every path through the handler, including non-OK keys and an OK that
        ' changed nothing.
        ExitCurrentMode(gblOptions.objCurrentTransaction)
    End Sub

    ''' <summary>
    ''' Maps the key's offset onto the main menu options. A failed conversion becomes eNONE, so
    ''' OnMainMenuSelection is still raised for every button up.
    ''' </summary>
    Private Sub m_objNewMenu_OnButtonUp(sender As Object, e As CustomControl.KeyboardControl.cKeyboardEventArgs) Handles m_objNewMenu.OnButtonUp
        Dim eOffset As EngineEnums.eNumMainMenuOptions
        Try
            eOffset = CType(e.Key.KeyOffset, EngineEnums.eNumMainMenuOptions)
        Catch ex As Exception
            eOffset = EngineEnums.eNumMainMenuOptions.eNONE
        End Try
        RaiseEvent OnMainMenuSelection(Me, New MainMenuSelectionEventArgs(eOffset))
    End Sub

    Private Sub m_objGetStockLinkUpdates_CheckAfterProgramEdit(sender As Object, objProg As EposDatabase.cRecordset.cProgInfo) Handles m_objGetStockLinkUpdates.CheckAfterProgramEdit

        ' The stock link only supplies the program number. Every other argument is a fixed
        ' default.
        CheckAfterProgramEdit(objProg.ProgramNo, 0, False, Nothing, True, Nothing, Nothing, Nothing)

    End Sub

    Private Sub m_objGetStockLinkUpdates_CheckForReInit(sender As Object, objRecordset As EposDatabase.cRecordset, bShow As Boolean) Handles m_objGetStockLinkUpdates.CheckForReInit

        ' bShow decides whether the reinit check is given the current transaction and clerk, or
        ' Nothing for both.
        If bShow Then
            CheckForReinits(objRecordset, gblOptions.objCurrentTransaction, gblOptions.objCurrentClerk)
        Else
            CheckForReinits(objRecordset, Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Adds or removes one disabled key, by countdown type and offset, on each keyboard that
    ''' exists. It returns how many keyboards reported a change, from 0 to 3. Example: the main
    ''' keyboard returns False, the function bar returns True and there is no quick service
    ''' keyboard, giving 1. A keyboard that is Nothing is skipped and not logged.
    ''' </summary>
    Private Function InitDisabledKeyboardKeys(eCountDownType As CustomControl.KeyboardControl.eNumCountDownType, lOffset As Long, bRedraw As Boolean, bDisabled As Boolean, eLogFile As cLog.eLogType, szCallingProc As String) As Integer
        ' bEnabdledChanged is assigned afresh in each keyboard block before it is read, so no
        ' keyboard's result carries into the next one.
        Dim iNoOfChanges As Integer, bEnabdledChanged As Boolean
        If Not Me.m_objMainKeyboard Is Nothing Then
            If bDisabled Then
                bEnabdledChanged = Me.m_objMainKeyboard.AddDisabledKey(eCountDownType, lOffset, bRedraw)
            Else
                bEnabdledChanged = Me.m_objMainKeyboard.RemoveDisabledKey(eCountDownType, lOffset, bRedraw)
            End If
            If bEnabdledChanged Then iNoOfChanges += 1
            cLog.Log(gblOptions.szAppPath, eLogFile, "MainKeyBoard: Changes: " & bEnabdledChanged & " Type: " & eCountDownType & " Offset: " & lOffset & " Redraw: " & bRedraw & " Disabled: " & bDisabled & " Proc: " & szCallingProc)
        End If

        If Not Me.m_objFunctionBar Is Nothing Then
            If bDisabled Then
                bEnabdledChanged = Me.m_objFunctionBar.AddDisabledKey(eCountDownType, lOffset, bRedraw)
            Else
                bEnabdledChanged = Me.m_objFunctionBar.RemoveDisabledKey(eCountDownType, lOffset, bRedraw)
            End If
            If bEnabdledChanged Then iNoOfChanges += 1
            cLog.Log(gblOptions.szAppPath, eLogFile, "FunctionBar: Changes: " & bEnabdledChanged & " Type: " & eCountDownType & " Offset: " & lOffset & " Redraw: " & bRedraw & " Disabled: " & bDisabled & " Proc: " & szCallingProc)
        End If
        If Not Me.m_ObjQuickServiceKeyboard Is Nothing Then
            If bDisabled Then
                bEnabdledChanged = Me.m_ObjQuickServiceKeyboard.AddDisabledKey(eCountDownType, lOffset, bRedraw)
            Else
                bEnabdledChanged = Me.m_ObjQuickServiceKeyboard.RemoveDisabledKey(eCountDownType, lOffset, bRedraw)
            End If
            If bEnabdledChanged Then iNoOfChanges += 1
            cLog.Log(gblOptions.szAppPath, eLogFile, "QSR: Changes: " & bEnabdledChanged & " Type: " & eCountDownType & " Offset: " & lOffset & " Redraw: " & bRedraw & " Disabled: " & bDisabled & " Proc: " & szCallingProc)
        End If
        Return iNoOfChanges
    End Function


    ''' <summary>
    ''' Applies each item's disabled flag from the extract to the keyboards, without redrawing. This
    ''' happens only while the engine is running. When it isn't, the entries are neither applied nor
    ''' cleared.
    ''' </summary>
    Private Sub m_objGetStockLinkUpdates_HandlePluStock(sender As Object, ByRef objExtract As cStockNetUpdateFile) Handles m_objGetStockLinkUpdates.HandlePluStock
        If m_bRunning Then
            If objExtract.GetPluDisabledStatus.Count > 0 Then
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.StockNetCommsExtended, "We Have " & objExtract.GetPluDisabledStatus.ToString & " GetPluDisabledStatus")
                For Each dicEntry As DictionaryEntry In objExtract.GetPluDisabledStatus
                    Dim lPluNo As Long = CType(dicEntry.Key, Long)
                    Dim objPlu As cPluRec = CType(dicEntry.Value, cPluRec)
                    Dim lGroupNo As Long = cPLUCountDownGroupsDet.FindGroupForPLU(objPlu.m_lPluNo)
                    Dim eCountDownType As cPluStockRec.eNumCountDownType
                    Dim lOffset As Long
                    ' A PLU that belongs to a countdown group is switched through its group
                    ' number, otherwise through its own PLU number. So the key offset depends on
                    ' whether FindGroupForPLU returns a number above 0.
                    If lGroupNo > 0 Then
                        'Group Has Been Found So Use The Group Method To Figure Out If We Need To Be Disbaled Or NOT
                        eCountDownType = cPluStockRec.eNumCountDownType.eGroupNo
                        lOffset = lGroupNo
                    Else
                        'We Have No Group Or Group Information Is Innacurate And Not Transmitted/Replicated Quickly Enough
                        eCountDownType = cPluStockRec.eNumCountDownType.ePLu
                        lOffset = objPlu.m_lPluNo
                    End If
                    InitDisabledKeyboardKeys(eCountDownType, lOffset, False, objPlu.m_bDisabled, cLog.eLogType.KeyboardControl, "HandlePLUStock")
                Next
                ' Clearing the extract's list after applying it stops the same entries from being
                ' applied again.
                objExtract.GetPluDisabledStatus.Clear()
            End If
        End If
    End Sub

    Private Sub m_objGetStockLinkUpdates_ReadBackGroundImages(sender As Object) Handles m_objGetStockLinkUpdates.ReadBackGroundImages

        ' Ignored while the engine is not running.
        If m_bRunning Then
            RaiseEvent ReadBackGroundImages(Me, EventArgs.Empty)
        End If

    End Sub

    Private Sub m_objGetStockLinkUpdates_SendPrinterLogo(sender As Object) Handles m_objGetStockLinkUpdates.SendPrinterLogo

        ' Ignored while the engine is not running.
        If m_bRunning Then
            SendPrinterLogosOnThread()
        End If

    End Sub


    Private Sub m_objGetStockLinkUpdates_SetHeartbeat(sender As Object) Handles m_objGetStockLinkUpdates.SetHeartbeat
        ' Setting the due time to now makes the heartbeat due at once for whatever compares
        ' against m_dtNextHeartbeatDue.
        m_dtNextHeartbeatDue = DateTime.Now
    End Sub


#Region " Pepper Ordering "
    ''' <summary>
    ''' Searches every saved transaction listed in the tracking master for orders with this ID and
    ''' line type. An empty ID returns an error without touching the database.
    ''' </summary>
    Private Function GetOrders(szOrderID As String, eLineType As cTransItem.eLineTypes, bIsTraining As Boolean) As cGetPepperOrdersResult
        Dim objGetPepperOrdersResult As New cGetPepperOrdersResult
        If szOrderID.Length > 0 Then
            Dim objTrackingMaster As New cTrackingMaster, objTrackMasterRec As cTrackMasterRec, objTransaction As cTransaction, objJSONResult As cTransaction.cGetPepperOrderJsonResult = Nothing
            Dim szUsedKey As String
            Dim iTrainingVal As Integer = 0
            ' The training flag is matched as 0 or 1, and backup rows are always excluded.
            If bIsTraining Then iTrainingVal = 1
            If objTrackingMaster.Open("Select * From TrackingMaster Where IsBackup=0 AND Training=" & iTrainingVal, True) = True Then
                ' Each row's transaction file is deserialized in turn. A file that can't be read
                ' is skipped, and the scan continues.
                Do Until objTrackingMaster.EOF
                    objTrackMasterRec = New cTrackMasterRec
                    objTrackMasterRec.InitFromDatabase(objTrackingMaster)
                    objTransaction = cTransaction.Deserialize(objTrackMasterRec.GetTrackPath(gblOptions.szAppPath), False, Nothing)
                    If Not objTransaction Is Nothing Then
                        objJSONResult = objTransaction.GetOrders(szOrderID, eLineType)
                        If objJSONResult.m_bFound Then
                            objJSONResult.m_iPosLocation = objTrackMasterRec.m_lLocation
                            objJSONResult.m_lBillNo = objTrackMasterRec.m_lBillNo
                            objJSONResult.m_eTrackType = objTrackMasterRec.m_Type
                            objJSONResult.m_lTrackOffset = objTrackMasterRec.m_Offset
                            objJSONResult.m_bIsTraining = objTrackMasterRec.m_bTraining
                            objJSONResult.m_bIsLocal = objTrackMasterRec.m_bLocal
                            ' The in-use and refund checks come after the match is filled in but
                            ' before it is added. Either one stops the whole scan at once, keeping
                            ' any orders found earlier. Close below still runs after Exit Do.
                            If objTrackMasterRec.m_iOnEcr > 0 Then
                                'Transaction Is Curently Being Used On An ECR
                                objGetPepperOrdersResult.m_bError = True
                                objGetPepperOrdersResult.m_szError = "Transaction In use on ECR " & objTrackMasterRec.m_iOnEcr
                                Exit Do
                            End If
                            If objTransaction.RefundFlags.IsRefund Then
                                objGetPepperOrdersResult.m_bError = True
                                objGetPepperOrdersResult.m_szError = "Cannot Interact With Refund Transactions"
                                Exit Do
                            End If
                            'We Need To Add This Result To The Array
                            objGetPepperOrdersResult.m_arrFoundOrders.Add(objJSONResult)
                            ' The found type, offset, position and location are overwritten by
                            ' every match, so they describe the last match, while m_arrFoundOrders
                            ' keeps all of them.
                            objGetPepperOrdersResult.m_eFoundType = objTransaction.TrackType
                            objGetPepperOrdersResult.m_lFoundOffset = objTransaction.Offset
                            objGetPepperOrdersResult.m_iFoundTransPOS = objJSONResult.m_iTransPos
                            objGetPepperOrdersResult.m_iFoundLocation = objTrackMasterRec.m_lLocation
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.PepperOrdering, "GetOrders Found" & " Type: " & objTransaction.TrackType & " Offset: " & objTransaction.Offset & " TransPos: " & objJSONResult.m_iTransPos & " Location: " & objTrackMasterRec.m_lLocation & " BillNo: " & objTrackMasterRec.m_lBillNo & " Local: " & objTrackMasterRec.m_bLocal & " Training: " & objTrackMasterRec.m_bTraining & " Engineer: " & objTrackMasterRec.m_bEngineer)
                        End If
                        ' Every transaction that loads is recorded under its type and offset,
                        ' whether it matched or not. A repeated key keeps the first one.
                        szUsedKey = objTransaction.TrackType & ":" & objTransaction.Offset
                        If Not objGetPepperOrdersResult.m_arrUsedOffsets.ContainsKey(szUsedKey) Then
                            objGetPepperOrdersResult.m_arrUsedOffsets.Add(szUsedKey, objTransaction)
                        End If
                    End If
                    objTrackingMaster.MoveNext()
                Loop
            Else
                objGetPepperOrdersResult.m_bError = True
                objGetPepperOrdersResult.m_szError = "TrackMaster Database Error " & objTrackingMaster.GetLastError.Description
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.PepperOrdering, "TrackMaster Database Error " & objTrackingMaster.GetLastError.Description)
            End If
            objTrackingMaster.Close()
        Else
            objGetPepperOrdersResult.m_bError = True
            objGetPepperOrdersResult.m_szError = "No Order ID"
        End If
        Return objGetPepperOrdersResult
    End Function
    ''' <summary>
    ''' Resolves a table reference to a table number and searches that table's orders through the
    ''' GetOrders overload that takes a track type and offset.
    ''' </summary>
    Private Function GetOrdersFromTableRef(szTableRef As String, iTransPos As Integer, bIsTraining As Boolean) As cGetPepperOrdersResult
        Dim objGetPepperOrdersResult As New cGetPepperOrdersResult
        If szTableRef.Length > 0 Then
            Dim objTableDet As New cTablePlanDet, objTableDetRec As cTablePlanDetRec
            objTableDetRec = objTableDet.FindWithTableRef(szTableRef)
            ' When the text matches no table reference, it is tried as a number and looked up
            ' directly. Example: "12" with no such reference parses to 12, and FindCache(12) is
            ' used. A parse of 0 or below does no lookup and gives the not-found error.
            If objTableDetRec Is Nothing Then
                'Lets Try As An Offset
                Dim lOffset As Long = cUtilities.StringToLong(szTableRef)
                If lOffset > 0 Then
                    objTableDetRec = objTableDet.FindCache(lOffset)
                End If
            End If
            If Not objTableDetRec Is Nothing Then
                ' The search type and offset set here stay on this local result. On success the
                ' overload's own result is returned in its place.
                objGetPepperOrdersResult.m_lSearchOffset = objTableDetRec.m_TableNo
                objGetPepperOrdersResult.m_eSearchType = cTransaction.eTrackType.eTablePlan
                If objGetPepperOrdersResult.m_lSearchOffset > 0 Then
                    Return GetOrders(objGetPepperOrdersResult.m_eSearchType, objGetPepperOrdersResult.m_lSearchOffset, iTransPos, bIsTraining)
                Else
                    objGetPepperOrdersResult.m_bError = True
                    objGetPepperOrdersResult.m_szError = "No Table Number Associated With Reference"
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.PepperOrdering, objGetPepperOrdersResult.m_szError)
                End If
            Else
                objGetPepperOrdersResult.m_bError = True
                objGetPepperOrdersResult.m_szError = "Failed To Find Table With Reference"
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.PepperOrdering, objGetPepperOrdersResult.m_szError)
            End If
        Else
            objGetPepperOrdersResult.m_bError = True
            objGetPepperOrdersResult.m_szError = "No TableRef In Payload"
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.PepperOrdering, objGetPepperOrdersResult.m_szError)
        End If
        Return objGetPepperOrdersResult
    End Function

    ''' <summary>
    ''' Finds an in-store order by its order ID, as GetOrders finds tracked ones: the order's row
    ''' gives the file that holds its sale, and the sale is returned as the one found order. An
    ''' order open on a terminal, a refund, or one whose sale can't be read gives an error.
    ''' </summary>
    Private Function GetInStoreOrders(ByVal szOrderID As String, ByVal bIsTraining As Boolean) As cGetPepperOrdersResult
        Dim objResult As New cGetPepperOrdersResult
        ' Nothing and an empty string both give the No Order ID error.
        If szOrderID Is Nothing OrElse szOrderID.Length = 0 Then
            objResult.m_bError = True
            objResult.m_szError = "No Order ID"
            Return objResult
        End If
        Dim objRec As cInStoreOrders.cInStoreOrdersRec = New cInStoreOrders().GetOrder(szOrderID, bIsTraining)
        If objRec Is Nothing Then
            objResult.m_bError = True
            objResult.m_szError = "Order Not Found"
            Return objResult
        End If
        ' The sale file is read before the in-use and refund checks. An unreadable file therefore
        ' reports Failed To Get Transaction, even for an order open on a terminal.
        Dim objTrans As cTransaction = cTransaction.Deserialize(cInStoreOrders.GetFileName(gblOptions.szAppPath, objRec.TrackGUID), False, Nothing)
        If objTrans Is Nothing Then
            objResult.m_bError = True
            objResult.m_szError = "Failed To Get Transaction"
            Return objResult
        End If
        If objRec.m_iOnEcr > 0 Then
            objResult.m_bError = True
            objResult.m_szError = "Transaction In use on ECR " & objRec.m_iOnEcr
            Return objResult
        End If
        If objTrans.RefundFlags.IsRefund Then
            objResult.m_bError = True
            objResult.m_szError = "Cannot Interact With Refund Transactions"
            Return objResult
        End If
        Dim objFound As New cTransaction.cGetPepperOrderJsonResult
        ' The location is this terminal's own, and m_bIsLocal is always True here, unlike
        ' GetOrders, which copies both from the tracking row.
        objFound.m_iPosLocation = gblOptions.cThisECR.EcrLocation
        objFound.m_lBillNo = objRec.m_lBillNo
        objFound.m_eTrackType = objRec.m_eTrackType
        objFound.m_lTrackOffset = objRec.m_lTrackOffset
        objFound.m_iTransPos = objTrans.TransactionPos
        objFound.m_objTrans = objTrans
        objFound.m_bIsTraining = objRec.m_bTraining
        objFound.m_bIsLocal = True
        objResult.m_arrFoundOrders.Add(objFound)
        objResult.m_eFoundType = objTrans.TrackType
        objResult.m_lFoundOffset = objTrans.Offset
        objResult.m_iFoundTransPOS = objFound.m_iTransPos
        objResult.m_iFoundLocation = objFound.m_iPosLocation
        Return objResult
    End Function

#End Region


    ''' <summary>
    ''' Shows a stock record's countdown on the keys of the main keyboard, the function bar and the
    ''' quick service keyboard. A record whose countdown is off shows no count.
    ''' </summary>
    Private Sub SetKeyboardStockQtys(ByVal szAppPath As String, ByVal eLogFile As cLog.eLogType, ByVal objPluStockRec As cPluStockRec, ByVal bRedraw As Boolean)
        If objPluStockRec Is Nothing Then Exit Sub

        ' The three keyboard fields are walked together, and any that is Nothing is skipped. Each
        ' keyboard is invalidated only when bRedraw is set. The log line is written once, even if
        ' no keyboard exists.
        For Each objKeyboard As CustomControl.KeyboardControl In New CustomControl.KeyboardControl() {m_objMainKeyboard, m_objFunctionBar, m_ObjQuickServiceKeyboard}
            If objKeyboard IsNot Nothing Then
                Dim objQty As CustomControl.KeyboardControl.cStockQty = objKeyboard.GetStockRec(objPluStockRec.m_lOffset, True, objPluStockRec.m_eType)
                objQty.m_dQty = objPluStockRec.PluCountDownQty
                objQty.m_bEnabled = objPluStockRec.m_bEnablePluCountdown
                If bRedraw Then objKeyboard.SafeInvalidate()
            End If
        Next
        cLog.Log(szAppPath, eLogFile, "SetKeyboardStockQtys Type: " & objPluStockRec.m_eType & " Offset: " & objPluStockRec.m_lOffset & " Qty: " & objPluStockRec.PluCountDownQty & " Enabled: " & objPluStockRec.m_bEnablePluCountdown)
    End Sub

    ''' <summary>
    ''' Takes a removed stock record's countdown off the keys of every keyboard.
    ''' </summary>
    Private Sub RemoveStockRec(ByVal lOffset As Long, ByVal eType As CustomControl.KeyboardControl.eNumCountDownType, ByVal bRedraw As Boolean)
        For Each objKeyboard As CustomControl.KeyboardControl In New CustomControl.KeyboardControl() {m_objMainKeyboard, m_objFunctionBar, m_ObjQuickServiceKeyboard}
            If objKeyboard IsNot Nothing Then
                ' False is passed here, and a keyboard that has no record for this offset is left
                ' untouched and is not redrawn.
                Dim objQty As CustomControl.KeyboardControl.cStockQty = objKeyboard.GetStockRec(lOffset, False, eType)
                If objQty IsNot Nothing Then
                    ' The record stays on the keyboard, zeroed and disabled, rather than being
                    ' removed.
                    objQty.m_dQty = 0
                    objQty.m_bEnabled = False
                    If bRedraw Then objKeyboard.SafeInvalidate()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Enables or disables an item's keys on every keyboard. With bCallAPI the stock API is told,
    ''' unless eSetAPIState says the deduct thread has told it already.
    ''' </summary>
    Public Sub EnableDisableItemProc(ByVal eType As cPluStockRec.eNumCountDownType, ByVal lOffset As Long, ByVal eMode As EngineEnums.EnumPluSelectMode, ByVal bCallAPI As Boolean, ByVal szCallingModule As String,
                                     Optional ByVal eSetAPIState As cPluStockQtyBalance.cEngine.cBalanceRec.eNotifyApiState = cPluStockQtyBalance.cEngine.cBalanceRec.eNotifyApiState.None,
                                     Optional ByVal dQty As Double = 0)
        ' Any mode other than DisableItem enables the item.
        Dim bDisable As Boolean = (eMode = EngineEnums.EnumPluSelectMode.DisableItem)

        ' Keys are always redrawn here, unlike the stock link path, which passes False.
        InitDisabledKeyboardKeys(eType, lOffset, True, bDisable, cLog.eLogType.PLUCountDown, szCallingModule)

        ' The API is skipped when eSetAPIState is Disabled or Enabled. It is called for None or
        ' any other state.
        If bCallAPI AndAlso eSetAPIState <> cPluStockQtyBalance.cEngine.cBalanceRec.eNotifyApiState.Disabled AndAlso eSetAPIState <> cPluStockQtyBalance.cEngine.cBalanceRec.eNotifyApiState.Enabled Then
            Dim arrOffsets As New ArrayList
            arrOffsets.Add(lOffset)
            ' The offset goes in the second list to disable and in the first list to enable, with
            ' dQty passed through either way.
            If bDisable Then
                CallStockAPI(Nothing, arrOffsets, False, True, dQty)
            Else
                CallStockAPI(arrOffsets, Nothing, False, True, dQty)
            End If
        End If
    End Sub
End Class
