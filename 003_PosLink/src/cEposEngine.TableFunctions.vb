' Implements the table-plan and miscellaneous key functions of the POS engine: transferring a
' transaction to another table, marking a table to move, joining and splitting tables, entering
' tips, price-check mode, launching external programs, PLU shift, preset tenders and stepping
' through table-plan levels. Each function builds a KEYRETURN_STRUCT whose text fields start
' empty, and sets an error code, a message and a flag to keep the function bar page only when the
' action fails or is refused. Several functions work only while TablePlanMode is on and go through
' the shared m_objTablePlan and m_objTablePlanKey. MoveTable_Function only records the source
' table in MoveFromTable for a later step. JoinTables_Function is pressed twice: first to enter
' multi-select mode, then to join the highlighted tables.
Imports EposDatabase
Imports EposDatabase.FunctionFlags
Imports CustomControl
Imports EposComms.General
Imports SoapApis
Imports System.Xml.Serialization
Imports Messiah.Speech.General
Imports System.ComponentModel
Imports PosLink.cTransaction
Imports System.Windows.Forms
Imports PosLink.cEngineBase
Imports System.Drawing

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Functions"

    ''' <summary>
    ''' Lets the clerk move the current transaction onto another table. It builds a list of
    ''' destinations from the active table tracks and the table plan, shows them in a selection
    ''' dialog, checks the chosen table with CalcDestItems and then performs the move through
    ''' DoTransferMergeTrackProc. Example: the transaction is on table 7, tracking reports active
    ''' tracks 7 and 12, and the plan holds tables 5, 7 and 12. The list then shows 5 as Available,
    ''' 12 as Active with the plan's reference, and leaves out 7.
    ''' </summary>
    Private Function TransferTable_Function(ByVal objRec As EposDatabase.cFunctionsRec, ByRef objJournal As CustomJournal, _
                                            ByRef objTrans As EposDatabase.cTransaction, ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                            ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs, _
                                            ByVal bUnattended As Boolean, _
                                            ByRef objRearForm As CustomControl.frmRearScreen, _
                                            ByRef objRearDisplay As EposDatabase.cRearDisplay, _
                                            ByRef objCCTVDevice As EposDatabase.cCCTVDevice, _
                                            ByVal objSalesBroadcast As EposDatabase.cSalesBroadcast) As KEYRETURN_STRUCT
        ' Text fields start empty so callers can test their length. iRetCode stays at its default
        ' unless a failure branch below sets it.
        Dim KeyReturn As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        KeyReturn.szJournalText = String.Empty
        KeyReturn.szText = String.Empty


        ' Without a transaction there is nothing to transfer, so the else branch returns the
        ' standard no-transaction message.
        If objTrans IsNot Nothing Then
            Dim objTracking As New cTracking
            Dim objItems As New SortedList
            Dim objUpdateTerminalResult As cResTableInterface.cResult = Nothing
            ' Asks for the open tracks of table type only. The result's track array is the first
            ' source of destinations.
            Dim objTracksResult As cTracking.GetTracksListResult = objTracking.GetTracksList(cTransaction.eTrackType.eTable, False, True, False _
                                       , cLog.eLogType.Normal, objCurrentClerk, gblOptions.cThisECR, objTrans, bUnattended, gblOptions.szAppPath, -1)
            ' When the tracking call returns no array, the table plan is not read either, so
            ' objItems stays empty and the "Open Tables To Transfer To" error is returned.
            If objTracksResult.m_arrTracks IsNot Nothing Then
                Dim bAdd As Boolean
                For Each objTrack As cTrackMasterRec In objTracksResult.m_arrTracks
                    If objTrack IsNot Nothing Then
                        ' Skips the track that belongs to this transaction, because a transaction
                        ' cannot be moved onto itself.
                        If objTrack.m_Type = objTrans.TrackType And objTrack.m_Offset = objTrans.Offset Then
                            bAdd = False
                        Else
                            bAdd = True
                        End If
                        If bAdd Then
                            ' objItems is keyed by offset, so the first track seen for an offset
                            ' wins and any later one with the same offset is dropped.
                            If Not objItems.ContainsKey(objTrack.m_Offset) Then
                                objItems.Add(objTrack.m_Offset, objTrack)
                            End If
                        End If
                    End If
                Next
                Dim objTable As New cTablePlanDet
                ' Adds every table in the plan, ordered by table number, so that free tables can
                ' also be chosen as destinations.
                If objTable.Open("Select * From TablePlanDet Order By TableNo", False) Then
                    Do While Not objTable.EOF
                        bAdd = True
                        Dim objTblRec As New cTablePlanDetRec
                        objTblRec.InitFromDatabase(objTable)
                        ' The current table is excluded only when this transaction is itself a
                        ' table track. Otherwise a table whose number equals the offset is still
                        ' offered.
                        If objTrans.TrackType = cTransaction.eTrackType.eTable AndAlso objTable.LongValue("TableNo") = objTrans.Offset Then
                            bAdd = False
                        End If
                        If bAdd Then
                            ' A table with no active track gets a placeholder track whose file
                            ' name is empty. The empty file name is what later marks the row as
                            ' Available.
                            If Not objItems.ContainsKey(objTable.LongValue("TableNo")) Then
                                Dim objTrack As New cTrackMasterRec
                                objTrack.m_szFileName = ""
                                objTrack.ResBookingRef = objTblRec.ResTableRef
                                objItems.Add(objTable.LongValue("TableNo"), objTrack)
                            Else
                                ' A table that already has an active track keeps that track, which
                                ' holds the subtotal and item count. Only the reference from the
                                ' plan is copied onto it.
                                Dim objTrack As cTrackMasterRec = objItems(objTable.LongValue("TableNo"))
                                objTrack.ResBookingRef = objTblRec.ResTableRef
                            End If
                        End If
                        objTable.MoveNext()
                    Loop
                End If
                objTable.Close()
            End If
            If objItems.Count > 0 Then
                Dim objSelect As New frmListSelection
                Dim lTrack As Long = 0
                ' The sample strings passed to AddCol set each column's width. Value and Items are
                ' right-aligned.
                objSelect.AddCol(1, "XXXX", EposDatabase.cUsrTxt.Txt("TableNo"))
                objSelect.AddCol(2, "XXXXXXXXXXXXXXXXX", EposDatabase.cUsrTxt.Txt("Description"))
                objSelect.AddCol(3, "AvailableXX", EposDatabase.cUsrTxt.Txt("Status"))
                objSelect.AddCol(4, "000.00XX", EposDatabase.cUsrTxt.Txt("Value"), StringAlignment.Far)
                objSelect.AddCol(5, "ItemsXX", EposDatabase.cUsrTxt.Txt("Items"), StringAlignment.Far)
                objSelect.SizeToCols(2)
                objSelect.ShowHeaders = True
                ' The transaction's description replaces #1 in the translated title.
                objSelect.Title = cUsrTxt.Txt("Transfer #1 To Table", objTrans.TrackDescription)
                Dim DIObject As IDictionaryEnumerator = objItems.GetEnumerator()
                While DIObject.MoveNext()
                    Dim Item As DictionaryEntry = CType(DIObject.Current, DictionaryEntry)
                    If Item.Value IsNot Nothing Then
                        Dim objTrackMaster As cTrackMasterRec = Item.Value
                        Dim slItem As New RoundedListview.RoundedListViewItem
                        ' ItemData holds the table number (the list key). The selected row's
                        ' ItemData is what the code reads back as the destination track.
                        slItem.ItemData = Item.Key
                        slItem.SetItem(1, 1, Item.Key)
                        slItem.SetItem(2, 1, objTrackMaster.ResBookingRef)
                        ' Placeholders built from the table plan have an empty file name and show
                        ' as Available. Real tracks show as Active.
                        If objTrackMaster.m_szFileName.Length = 0 Then
                            slItem.SetItem(3, 1, "Available")
                        Else
                            slItem.SetItem(3, 1, "Active")
                        End If
                        slItem.SetItem(4, 1, FormatVal(objTrackMaster.m_dSubTotal))
                        slItem.SetItem(5, 1, objTrackMaster.PLUCount)
                        objSelect.AddItem(slItem)
                    End If
                End While
                ' The dialog closes on its own after the configured timeout. A timeout leaves
                ' DialogResult not OK, so lTrack stays 0.
                objSelect.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                objSelect.ShowDialog(m_ObjBaseForm)
                If objSelect.DialogResult = Windows.Forms.DialogResult.OK Then
                    lTrack = CLng(objSelect.SelectedItem)
                End If
                objSelect.Dispose()
                objSelect = Nothing
                ' A cancelled or timed-out dialog leaves lTrack at 0 and falls to the error
                ' branch, which sets no message text.
                If lTrack > 0 Then
                    ' Checks the destination table before anything is moved. A non-empty m_szError
                    ' stops the transfer and is shown to the clerk.
                    Dim objResult As cCalcDestItemsResult = CalcDestItems(gblOptions.cThisECR, objTracking, cTransaction.eTrackType.eTable _
                                                        , lTrack, objCurrentClerk, objTrans, bUnattended, cLog.eLogType.Normal)
                    If objResult.m_szError.Length > 0 Then
                        KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        KeyReturn.bResetFunctionBarPage = False
                        KeyReturn.szText = objResult.m_szError
                    Else
                        Dim cancelitem As Boolean = False
                        ' objTransferTrans points at the same transaction as objTrans, and both
                        ' are passed to the transfer procedure. cancelitem is passed by reference
                        ' and can come back set.
                        Dim objTransferTrans As cTransaction = objTrans
                        DoTransferMergeTrackProc(gblOptions.cThisECR, objTransferTrans, objTrans, objTracking, objCurrentClerk, objJournal, False, False _
                                        , objResult.m_iDestItems, cTransaction.eTrackType.eTable _
                                        , lTrack, True, objRearForm, cancelitem, objUpdateTerminalResult, True, String.Empty, String.Empty, objKeyEventArgs, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, objResult)

                        ' If the transfer procedure reports a cancel, the journal and rear display
                        ' are left untouched and an error code without text is returned.
                        If cancelitem Then
                            KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                            KeyReturn.bResetFunctionBarPage = False
                        Else
                            If objTransferTrans IsNot Nothing Then
                                objTransferTrans = Nothing
                            End If
                            If objTrans IsNot Nothing Then
                                ' Redraws the journal from the transaction (objTrans is ByRef, so
                                ' the transfer procedure can replace or clear it) and shows the
                                ' sign-on message on the rear display.
                                objTrans.FillJournal(objJournal, True, gblOptions.cThisECR, False, , objRearForm)
                                If Not cancelitem Then
                                    RearMessageSignOn(objCurrentClerk, objTrans, objRearDisplay)
                                End If
                            End If
                            ' After a successful transfer started from the table plan, the engine
                            ' leaves that mode.
                            If TablePlanMode Then
                                ExitCurrentMode(objTrans)
                            End If
                        End If
                    End If
                Else
                    KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                    KeyReturn.bResetFunctionBarPage = False
                End If
            Else
                KeyReturn.szText = EposDatabase.cUsrTxt.Txt("Open Tables To Transfer To")
                KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                KeyReturn.bResetFunctionBarPage = False
            End If
            ' The tracking connection is disconnected on every path that created it, whether or
            ' not a table was chosen.
            objTracking.Disconnect()
        Else
            KeyReturn.szText = cUsrTxt.NoTransaction
            KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            KeyReturn.bResetFunctionBarPage = False
        End If

        Return KeyReturn
    End Function


    ''' <summary>
    ''' Marks the highlighted table as the source of a move. It only sets InTransferMode and stores
    ''' the table in MoveFromTable, and some later step finishes the move. The table must be seated
    ''' and must not be open. A highlighted table whose number is 0 or less is ignored, and the
    ''' function returns without an error.
    ''' </summary>
    Private Function MoveTable_Function(ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim KeyReturn As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        KeyReturn.szJournalText = String.Empty
        KeyReturn.szText = String.Empty


        If TablePlanMode Then

            Dim objHighlightedTable As TablePlanDetRec = m_objTablePlan.SelectedTable
            If objHighlightedTable IsNot Nothing Then
                If objHighlightedTable.m_lTableNo > 0 Then
                    If objHighlightedTable.IsSeated Then
                        ' A seated table that is also open is refused, so only seated tables that
                        ' are not open can be marked for moving.
                        If objHighlightedTable.IsOpen Then
                            KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                            KeyReturn.szText = EposDatabase.cUsrTxt.Txt("Cannot Transfer Open Tables")
                        Else
                            objHighlightedTable.InTransferMode = True
                            ' MoveFromTable holds the source until the move is completed
                            ' elsewhere. A later call replaces it with the new table.
                            MoveFromTable = objHighlightedTable
                        End If
                    Else
                        KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        KeyReturn.szText = EposDatabase.cUsrTxt.Txt("Table Not Open")
                    End If
                End If
            Else
                KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                KeyReturn.szText = EposDatabase.cUsrTxt.Txt("No Table Selected")
            End If
        Else
            KeyReturn.szText = EposDatabase.cUsrTxt.Txt("Only Allowed In Table Plan Mode")
            KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            KeyReturn.bResetFunctionBarPage = False
        End If
        Return KeyReturn
    End Function

    ''' <summary>
    ''' A single key both joins and splits tables. Outside multi-select mode, if more than one table
    ''' is already highlighted, the key asks to split them. If not, the key clears the selection and
    ''' switches on multi-select so the clerk can pick tables. In multi-select mode the key joins
    ''' the highlighted tables under one number and then always leaves multi-select mode.
    ''' </summary>
    Private Function JoinTables_Function(objRec As EposDatabase.cFunctionsRec, ByRef objFromKeyboard As KeyboardControl, _
                                          objKey As KeyboardControl.cButton, ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs, _
                                          ByRef objTrans As EposDatabase.cTransaction, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
        Dim KeyReturn As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        KeyReturn.szJournalText = String.Empty
        KeyReturn.szText = String.Empty

        If TablePlanMode Then
            If m_objTablePlan IsNot Nothing Then


                Dim lNewTable As Long
                If m_objTablePlan.MultiSelectMode Then
                    ' GetHilightedTables returns the highlighted tables and sets lNewTable by
                    ' reference. lNewTable is the number proposed for the joined table, and the
                    ' join needs at least two tables and a number above 0.
                    Dim objTables As ArrayList = m_objTablePlan.GetHilightedTables(lNewTable)
                    If objTables.Count > 1 AndAlso lNewTable > 0 Then
                        Dim objTable As New cTablePlanDet
                        Dim bCanJoin As Boolean = False
                        Dim lTableCount As Integer = 0
                        Dim lTableNo As Long
                        For Each objTableDet As TablePlanDetRec In objTables

                            ' bCanJoin is true here when some occupied table (one with StatusInfo
                            ' entries) belongs to a join group other than the proposed number.
                            ' Despite its name, a true value means a conflict that blocks the
                            ' join.
                            If objTableDet.JoinedTableNo <> lNewTable Then
                                If objTableDet.StatusInfo.Count > 0 Then
                                    bCanJoin = True
                                End If
                            End If

                            ' Counts occupied join groups by watching JoinedTableNo change from
                            ' one occupied table to the next. Example: occupied tables with
                            ' JoinedTableNo 4, 4 and 5 give a count of 2, and lTableNo ends as 5.
                            If objTableDet.StatusInfo.Count > 0 Then
                                If lTableNo <> objTableDet.JoinedTableNo Then
                                    lTableCount += 1
                                    lTableNo = objTableDet.JoinedTableNo
                                End If
                            End If

                        Next

                        ' When exactly one occupied group exists, the joined table takes that
                        ' group's number instead of the proposed one, and the conflict is cleared.
                        ' Example: tables 3, 4 and 5 are highlighted with 3 proposed, and only
                        ' table 4 is occupied. The join then goes ahead as table 4, so its open
                        ' transaction keeps its number.
                        If bCanJoin AndAlso lTableCount = 1 Then
                            lNewTable = lTableNo
                            bCanJoin = False
                        End If

                        If Not bCanJoin Then
                            ' The default button is Cancel (eButton2), so a timeout does not join
                            ' anything. Only OK (eButton1) proceeds.
                            If SafeShowMsgBox("Join Tables", "Join Selected Tables as Table " & lNewTable _
                                        , cGlobalOptions.GetOption.DialogTimeoutSeconds, cUsrTxt.Txt("OK"), cUsrTxt.Txt("Cancel") _
                                        , String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton1 Then

                                ' Gathers every table already joined to any selected table, so
                                ' existing groups are merged whole rather than split apart.
                                Dim Tables As New Hashtable
                                For Each objTableDet As TablePlanDetRec In objTables
                                    m_objTablePlan.GetJoinedTables(objTableDet, Tables)
                                Next

                                If Tables.Count > 0 Then

                                    Dim TableEnum As IDictionaryEnumerator = Tables.GetEnumerator()
                                    While TableEnum.MoveNext()
                                        Dim item As DictionaryEntry = CType(TableEnum.Current, DictionaryEntry)
                                        Dim objTableDet As TablePlanDetRec = item.Value

                                        Dim bExists As Boolean = False
                                        For Each objTableDet2 As TablePlanDetRec In objTables
                                            ' A table counts as already selected only when both
                                            ' its table number and its level match. The same
                                            ' number on another level is a different table.
                                            If objTableDet2.m_lTableNo = objTableDet.m_lTableNo AndAlso objTableDet2.m_lLevelNo = objTableDet.m_lLevelNo Then
                                                bExists = True
                                            End If
                                        Next

                                        If bExists = False Then
                                            objTables.Add(item.Value)
                                        End If
                                    End While

                                End If

                                ' Joins the tables on the current level under the chosen number.
                                ' The table status is then reloaded so the plan shows the new
                                ' grouping. A failure while reloading is reported through DoAssert
                                ' and does not stop the function.
                                JoinTables(objTables, m_objTablePlan.CurrentLevel, lNewTable)

                                Try
                                    InitTableStatus(True, True, Nothing, objTrans, bUnattended)
                                Catch ex As Exception
                                    DoAssert(ex)
                                End Try

                            End If
                        Else
                            KeyReturn.szText = cUsrTxt.Txt("Cannot Join Tables")
                            KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        End If
                    End If
                    ' Runs whether or not the join happened or was refused, so every second press
                    ' ends multi-select mode.
                    m_objTablePlan.MultiSelectMode = False

                Else
                    Dim objTables As ArrayList = m_objTablePlan.GetHilightedTables(lNewTable)
                    If objTables.Count > 1 Then
                        ' Split uses a fixed 30-second timeout, with Cancel as the default button.
                        If SafeShowMsgBox("Split Tables", "Split Selected Tables ?", 30, cUsrTxt.Txt("OK"), cUsrTxt.Txt("Cancel") _
                                        , String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton1 Then
                            SplitTables(objTables, m_objTablePlan.CurrentLevel)
                            Try
                                InitTableStatus(True, True, Nothing, objTrans, bUnattended)
                            Catch ex As Exception
                                DoAssert(ex)
                            End Try
                        End If
                        ' Toggles the sticky state of the key that started the split, on both OK
                        ' and Cancel.
                        If objFromKeyboard IsNot Nothing Then
                            objFromKeyboard.ToggleStickyKey(objKey)
                        End If
                    Else
                        ' Fewer than two highlighted tables starts a new selection. The cleared
                        ' plan and the prompt are returned with an OK code, and
                        ' bShowTextIfOKResult makes the prompt visible.
                        m_objTablePlan.unselectALL(True)
                        m_objTablePlan.MultiSelectMode = True
                        KeyReturn.szText = EposDatabase.cUsrTxt.Txt("Select Tables To Join")
                        KeyReturn.bShowTextIfOKResult = True
                    End If

                End If

            End If
        Else
            KeyReturn.szText = EposDatabase.cUsrTxt.Txt("Only Allowed In Table Plan Mode")
            KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            KeyReturn.bResetFunctionBarPage = False
        End If
        Return KeyReturn
    End Function



    ''' <summary>
    ''' Asks for a tip amount and adds it to the transaction. Subtotal lines are removed first and
    ''' rebuilt afterwards, so the tip sits before any subtotal. Unattended calls never show the
    ''' entry form, so dTip stays 0 and nothing is added. A zero, cancelled or unparseable entry
    ''' also adds nothing.
    ''' </summary>
    Private Function Tips_Function(ByRef objJournal As CustomControl.CustomJournal, _
                                   ByRef objTrans As cTransaction, _
                                   ByVal objRec As EposDatabase.cFunctionsRec, _
                                   ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs, _
                                   ByRef objRearForm As frmRearScreen, _
                                   ByRef objCurrentClerk As cClerkRec, ByVal objRearDisplay As cRearDisplay _
                                   , ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice _
                                   , ByVal bUnattended As Boolean, ByVal objThisEcr As cECRRec _
                                   , ByVal szAppPath As String) As KEYRETURN_STRUCT
        Dim KeyReturn As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        KeyReturn.szJournalText = String.Empty
        KeyReturn.szText = String.Empty

        Dim dTip As Double = 0
        If Not bUnattended Then
            Dim objEntry As New frmEntry(cUsrTxt.Txt("Enter Tip"), cMagCardConfig.eNumCardTypes.eDecimal, 0, False, False, String.Empty)
            objEntry.DecimalPlaces = 2
            objEntry.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
            objEntry.ShowDialog(m_ObjBaseForm)
            If objEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                Try
                    ' Val reads the leading numeric part of the entry, so "12.50" gives 12.5. Any
                    ' conversion failure is treated as a zero tip.
                    dTip = CDbl(Val(objEntry.ReturnString))
                Catch ex As Exception
                    dTip = 0
                End Try
            Else
                dTip = 0
                ' Cancelling or a timeout keeps the current function bar page but returns no
                ' error.
                KeyReturn.bResetFunctionBarPage = False
            End If
            objEntry.Dispose()
            objEntry = Nothing
        End If

        ' A tip needs a transaction to attach to. With no transaction the entered amount is
        ' discarded and the no-transaction error is returned.
        If dTip > 0 AndAlso objTrans Is Nothing Then
            KeyReturn.bResetFunctionBarPage = False
            KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            KeyReturn.szText = EposDatabase.cUsrTxt.NoTransaction
        ElseIf dTip > 0 Then
            ' RemoveSubTotalLines reports whether subtotal lines were present. Only then is the
            ' subtotal prepared again once the tip has been added.
            Dim bHasSubTotalLine As Boolean = objTrans.RemoveSubTotalLines(szAppPath, cLog.eLogType.Normal, objJournal, CurrencySymbolFormatted _
                                , Nothing, objCurrentClerk, objThisEcr, objSalesBroadcast, False, objRearForm, objRearDisplay, objCCTVDevice)
            ' Any security-clerk override from the key event goes with the tip, along with this
            ' terminal's location.
            objTrans.AddTip(objJournal, CurrencySymbolFormatted, dTip, objCurrentClerk, gblOptions.cThisECR, objRearForm, objRearDisplay, objSalesBroadcast _
                            , objCCTVDevice, , objKeyEventArgs.SecurityClerkOverride, gblOptions.cThisECR.EcrLocation)
            If bHasSubTotalLine Then
                PrepareSubTotal(objJournal, szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, objThisEcr _
                                , objKeyEventArgs, bUnattended, False, True, False, cLog.eLogType.Normal)
            End If
            If Not bUnattended Then
                ' On the payment screen the payment keyboard is rebuilt so it reflects the new
                ' amount due.
                If Me.CurrentMode = EngineEnums.eMode.ePaymentScreen Then
                    SafeInitPaymentKeyboard(objJournal, True, False, objTrans)
                End If
            End If
        End If
        Return KeyReturn
    End Function

    ''' <summary>
    ''' Toggles price-check mode for PLU keys. The flags from the function record are stored on
    ''' every press, so the latest key's settings apply. The first press switches into PriceCheck
    ''' mode and prompts on the journal. A press while already in that mode calls Reset.
    ''' </summary>
    Private Function PriceCheck_Function(ByRef objJournal As CustomControl.CustomJournal _
                            , ByVal objRec As EposDatabase.cFunctionsRec _
                            , ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim KeyReturn As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        KeyReturn.szJournalText = String.Empty
        KeyReturn.szText = String.Empty

        m_objPluSelectMode.m_objFlags = New cPriceCheck(objRec)
        If m_objPluSelectMode.m_eMode <> EngineEnums.EnumPluSelectMode.PriceCheck Then
            m_objPluSelectMode.m_eMode = EngineEnums.EnumPluSelectMode.PriceCheck
        ElseIf m_objPluSelectMode.m_eMode = EngineEnums.EnumPluSelectMode.PriceCheck Then
            ' After Reset, the check below decides the outcome. If the mode is still PriceCheck
            ' the prompt is shown again; otherwise Reset is called once more.
            m_objPluSelectMode.Reset(objJournal)
        End If
        If m_objPluSelectMode.m_eMode = EngineEnums.EnumPluSelectMode.PriceCheck Then
            SetJournalMessage(objJournal, EposDatabase.cUsrTxt.Txt("Press PLU To Check Price"), False)
        Else
            m_objPluSelectMode.Reset(objJournal)
        End If
        Return KeyReturn
    End Function
    ''' <summary>
    ''' Starts an external program, either inside a full-screen window form or as a separate
    ''' process. The program comes from the key's own path or from this terminal's LocalApp1
    ''' setting. The tokens {COMPANYCODE}, {LOCATIONCODE}, {CLERKID} and {BUSDATE} are replaced in
    ''' both the path and the arguments before launch.
    ''' </summary>
    Private Function LaunchApplication_Function(ByVal objRec As EposDatabase.cFunctionsRec _
                                                , ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs _
                                                , ByRef objCurrentClerk As EposDatabase.cClerkRec _
                                                , ByRef objTrans As EposDatabase.cTransaction) As KEYRETURN_STRUCT
        Dim KeyReturn As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        KeyReturn.szJournalText = String.Empty
        KeyReturn.szText = String.Empty

        Dim objFlags As New cLaunchApp(objRec)
        Dim sErrorMessage As String = String.Empty
        Dim bShowMaximized As Boolean = False
        Dim bHide As Boolean
        Dim szExePath As String = String.Empty
        Dim bOSK As Boolean = False
        ' Any method other than LOCAL_APP1 uses the path stored on the key, the same as
        ' MANUAL_ENTRY.
        Select Case objFlags.m_iMethod
            Case cLaunchApp.Methods.MANUAL_ENTRY
                szExePath = objFlags.m_szAppPath
            Case cLaunchApp.Methods.LOCAL_APP1
                szExePath = gblOptions.cThisECR.LocalApp1
            Case Else
                szExePath = objFlags.m_szAppPath
        End Select


        ' A missing or empty path, for example an unset LocalApp1, returns the "No Application
        ' Executable" error without trying a launch.
        If szExePath IsNot Nothing AndAlso szExePath <> String.Empty Then
            bShowMaximized = objFlags.GetFlag(cLaunchApp.Flags.ShowMax)
            bHide = objFlags.GetFlag(cLaunchApp.Flags.Hide)
            Dim szExe As String = szExePath
            Dim szArgs As String = objFlags.m_szArgs
            Dim szClerkID As Long = 0
            ' {CLERKID} becomes 0 when no clerk is signed on or the clerk ID is not positive.
            If objCurrentClerk IsNot Nothing AndAlso objCurrentClerk.ClerkID > 0 Then
                szClerkID = objCurrentClerk.ClerkID
            End If
            Dim iYear As Integer = gblOptions.cThisECR.BusinessDate.Year
            ' Years after 2000 are reduced to their last two digits so that {BUSDATE} reads day,
            ' month, year as two digits each. For example, day 5 and month 3 become 05 and 03.
            If iYear > 2000 Then
                iYear -= 2000
            End If
            Dim szBusinessDate As String = gblOptions.cThisECR.BusinessDate.Day.ToString.PadLeft(2, "0") & gblOptions.cThisECR.BusinessDate.Month.ToString.PadLeft(2, "0") & iYear.ToString.PadLeft(2, "0")
            szExe = szExe.Replace("{COMPANYCODE}", cGlobalOptions.GetOption.CompanyCode)
            szExe = szExe.Replace("{LOCATIONCODE}", cGlobalOptions.GetOption.LocationCode)
            szExe = szExe.Replace("{CLERKID}", szClerkID)
            szExe = szExe.Replace("{BUSDATE}", szBusinessDate)

            szArgs = szArgs.Replace("{COMPANYCODE}", cGlobalOptions.GetOption.CompanyCode)
            szArgs = szArgs.Replace("{LOCATIONCODE}", cGlobalOptions.GetOption.LocationCode)
            szArgs = szArgs.Replace("{CLERKID}", szClerkID)
            szArgs = szArgs.Replace("{BUSDATE}", szBusinessDate)
            ' RunInWindow hosts the program inside a full-screen container form through KeyReturn.
            ' Otherwise it runs as a separate process.
            If objFlags.GetFlag(cLaunchApp.Flags.RunInWindow) Then
                ConstructFullScreenForm(KeyReturn, EngineEnums.eContainterForm.eWebBrowse, New frmRunAppInWindow(szExe, szArgs, bShowMaximized, bHide, objFlags.m_eOSKType, False), objTrans)
            Else
                ' One cRunProgram instance is created on first use and reused for later launches.
                If m_objRunProgram Is Nothing Then
                    m_objRunProgram = New cRunProgram
                End If
                Dim objResult As cRunProgram.cRunProgramResult = m_objRunProgram.RunProgram(gblOptions.szAppPath, szExe, szArgs, Nothing, cRunProgram.eWindowStyle.Maximized, String.Empty, bShowMaximized, bHide)
                ' The error shown to the clerk combines the translated heading, the runner's own
                ' error text and the expanded path, one per line.
                If objResult.m_bOK = False Then
                    sErrorMessage &= EposDatabase.cUsrTxt.Txt("Could Not Load Program") & vbNewLine
                    sErrorMessage &= objResult.m_szError & vbNewLine
                    sErrorMessage &= szExe
                    KeyReturn.bResetFunctionBarPage = False
                    KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                    KeyReturn.szText = sErrorMessage
                Else
                    If bOSK Then
                        Dim objProgram As New cRunProgram
                        Dim szExeApp As String = "osk.exe"
                        objProgram.RunProgram(gblOptions.szAppPath, szExeApp, String.Empty, Nothing, cRunProgram.eWindowStyle.Normal, String.Empty, True, True)
                    End If
                End If
            End If
        Else
            KeyReturn.bResetFunctionBarPage = False
            KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            KeyReturn.szText = EposDatabase.cUsrTxt.Txt("No Application Executable")
        End If
        Return KeyReturn
    End Function

    ''' <summary>
    ''' Sets or clears a PLU shift on the transaction. A shift of less than 1 always clears it.
    ''' Pressing the key for the shift that is already active also clears it, so the key acts as a
    ''' toggle. Pressing a different shift key replaces the active one. Keyboards are refreshed
    ''' after a new shift is set.
    ''' </summary>
    Private Function PluShift_Function(ByRef objJournal As CustomJournal _
                                           , ByRef objTrans As cTransaction _
                                           , ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs _
                                           , ByVal objFromKeyboard As KeyboardControl _
                                           , ByVal objFromKey As KeyboardControl.cButton) As KEYRETURN_STRUCT
        Dim KeyReturn As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        KeyReturn.szJournalText = String.Empty
        KeyReturn.szText = String.Empty

        Dim objFlags As New cPluShift(objRec)
        ' Turns off the key highlight so a shift key with no shift amount does not stay lit while
        ' down.
        If objFlags.m_lShiftBy < 1 Then
            If objFromKey IsNot Nothing Then
                objFromKey.HiglightIfDown = False
            End If
            ResetPLUShift(objTrans, False)
        Else
            If objTrans IsNot Nothing Then
                If objTrans.PluShift <> objFlags.m_lShiftBy Then
                    ' Clears any earlier shift and the function that set it before the new one is
                    ' applied.
                    If objTrans.PluShift > 0 Then
                        objTrans.PluShift = 0
                        objTrans.PluShiftFunctionNo = 0
                    End If
                    ' StaysAfterItem decides whether the shift survives after an item is entered.
                    objTrans.PluShiftStaysAfterItem = objFlags.GetFlag(cPluShift.Flags.StaysAfterItem)

                    objTrans.PluShift = objFlags.m_lShiftBy
                    If objRec IsNot Nothing Then
                        ' Records which function set the shift. This number stays 0 when the
                        ' function record is Nothing.
                        objTrans.PluShiftFunctionNo = objRec.m_lFunctionNo
                    End If
                    ' Flags the keyboards for reinitialisation before refreshing them so the
                    ' shifted layout is drawn.
                    ReInitKeybaord = True
                    RefreshKeyboards(Nothing, objTrans)
                Else
                    ResetPLUShift(objTrans, False)
                End If
            Else
                KeyReturn.bResetFunctionBarPage = False
                KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                KeyReturn.szText = EposDatabase.cUsrTxt.NoTransaction
            End If
        End If
        Return KeyReturn
    End Function
    ''' <summary>
    ''' Reads the customer, media number and preset amount from the key's function record and passes
    ''' them to HandlePresetTender, which produces the whole result.
    ''' </summary>
    Private Function PresetTender_Function(ByRef objJournal As CustomJournal _
                                                           , ByRef objTrans As cTransaction _
                                                           , ByVal objRec As EposDatabase.cFunctionsRec _
                                                           , ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs _
                                                           , ByRef objRearForm As frmRearScreen _
                                                           , ByVal bUnattended As Boolean _
                                                           , ByRef objCurrentClerk As cClerkRec _
                                                           , ByRef objFromKeyboard As KeyboardControl _
                                                           , ByVal bFromMacro As Boolean _
                                                           , ByVal objRearDisplay As cRearDisplay _
                                                           , ByRef objSalesBroadcast As cSalesBroadcast _
                                                           , ByRef objCCTVDevice As cCCTVDevice _
                                                           , ByVal exItemData As String _
                                                           , ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT
        Dim objFlags As New cPresetTender(objRec)
        Return HandlePresetTender(objJournal, objTrans, objFlags.m_lCIDNo, objFlags.m_lMediaNo, objFlags.m_dPresetAmount, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, False, objFromKeyboard, bFromMacro, objRearDisplay, objSalesBroadcast, objCCTVDevice, exItemData, objThisEcr)
    End Function

    ''' <summary>
    ''' Moves the table plan to the previous level. When PrevHeader returns Nothing the level is
    ''' unchanged and an OK result is returned. A level change renames the table plan key and clears
    ''' its table text and items so nothing from the old level stays on it.
    ''' </summary>
    Private Function TablePlanPrevLevel_Function(objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim KeyReturn As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        KeyReturn.szJournalText = String.Empty
        KeyReturn.szText = String.Empty

        If m_objTablePlan IsNot Nothing Then
            Dim objHeader As cTablePlanHeadRec = m_objTablePlan.PrevHeader()
            If objHeader IsNot Nothing Then
                m_objTablePlan.CurrentLevel = objHeader.m_Level
                m_objTablePlanKey.LevelName = m_objTablePlan.CurrentLevelName
                m_objTablePlanKey.TableText = String.Empty
                m_objTablePlanKey.ClearItems()
            End If
        Else
            KeyReturn.bResetFunctionBarPage = False
            KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            KeyReturn.szText = EposDatabase.cUsrTxt.Txt("No Table Plan")
        End If
        Return KeyReturn
    End Function
    ''' <summary>
    ''' Mirrors TablePlanPrevLevel_Function for the next level. When NextHeader returns Nothing
    ''' nothing changes, and an error is returned only when there is no table plan at all.
    ''' </summary>
    Private Function TablePlanNextLevel_Function(objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim KeyReturn As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        KeyReturn.szJournalText = String.Empty
        KeyReturn.szText = String.Empty

        If m_objTablePlan IsNot Nothing Then
            Dim objHeader As cTablePlanHeadRec = m_objTablePlan.NextHeader()
            If objHeader IsNot Nothing Then
                m_objTablePlan.CurrentLevel = objHeader.m_Level
                m_objTablePlanKey.LevelName = m_objTablePlan.CurrentLevelName
                m_objTablePlanKey.TableText = String.Empty
                m_objTablePlanKey.ClearItems()
            End If
        Else
            KeyReturn.bResetFunctionBarPage = False
            KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            KeyReturn.szText = EposDatabase.cUsrTxt.Txt("No Table Plan")
        End If
        Return KeyReturn
    End Function
#End Region


End Class
