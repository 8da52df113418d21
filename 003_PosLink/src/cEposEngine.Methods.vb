Option Explicit On

Imports PosLink.EngineEnums
Imports System.Runtime.InteropServices
Imports DriverEnums
Imports EposDatabase

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Functions"
    ''' <summary>
    ''' Check if invalid from transaction.(ie missing bill no etc)
    ''' </summary>
    Public Function CheckCompulsons(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, ByVal bFromPluKeyPress As Boolean, ByVal objCurrentPlu As EposDatabase.cPluRec, ByVal bCheckLogoffOnTableXFerFlag As Boolean, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, ByVal bUnattended As Boolean, ByRef objRearDisplay As EposDatabase.cRearDisplay, ByRef objCCTVDevice As EposDatabase.cCCTVDevice, ByVal objSalesBroadcast As EposDatabase.cSalesBroadcast, ByVal objThisEcr As EposDatabase.cECRRec) As KEYRETURN_STRUCT
        ' Works through the compulsory entries a sale may need, always in the same order: bill
        ' number, track number, pager number, mobile number, opening a table, seating area, covers
        ' and track name. It prompts the operator only for the ones the rules demand and that are
        ' still missing. Only non-recalled, non-refund, non-wastage sales reach any prompt. If
        ' every step passes, or nothing applies, the result stays ResultOK with empty text.
        Dim keyReturn As New KEYRETURN_STRUCT
        Dim objVariableEntry As PosLink.frmEntry
        Dim objClerkSecurity As EposDatabase.cClerkSecurityRec
        Dim iStringResult As Long
        Dim ireturnValue As Long
        Dim objBillEntry As PosLink.frmEntry

        ' The result starts as success with no message, so a path that asks nothing returns
        ' ResultOK.
        keyReturn.iRetCode = eNumRetCode.ResultOK
        keyReturn.szText = String.Empty

        If Not objTrans Is Nothing Then

            If objTrans.RecalledTransaction = False Then

                ' Wastage, paid out, paid in, deposit taken and ledger settlement transactions are
                ' exempt; any one of these flags switches off every check below.
                Dim bCheckThisTrans As Boolean = True
                If objTrans.WastageFlags.IsWastage Then
                    bCheckThisTrans = False
                End If
                If objTrans.IsPaidOut Then
                    bCheckThisTrans = False
                End If
                If objTrans.IsPaidIn Then
                    bCheckThisTrans = False
                End If
                If objTrans.IsDepositTaken Then
                    bCheckThisTrans = False
                End If
                If objTrans.IsLedgerSettlement Then
                    bCheckThisTrans = False
                End If

                If bCheckThisTrans = True Then
                    ' Security is resolved for the current clerk on this terminal. If it comes
                    ' back Nothing, the bill, track, pager, mobile, table and seating area steps
                    ' are skipped, and the covers and track name steps test for Nothing
                    ' themselves.
                    objClerkSecurity = New EposDatabase.cClerkSecurity().GetClerkSecurity(objCurrentClerk, objThisEcr)

                    If objTrans.RefundFlags.IsRefund = False AndAlso Not objTrans.WastageFlags.IsWastage Then

                        ' Counts the lines already in the sale, plus one when called from a PLU
                        ' key press because that item is about to be added. An empty sale started
                        ' by a PLU key gives 0 + 1 = 1; an empty sale checked from elsewhere gives
                        ' 0, which never triggers the automatic table opening below.
                        Dim lExtraItems As Long = objTrans.AllTransItemsCount
                        If bFromPluKeyPress Then
                            lExtraItems += 1
                        End If

                        If Not objClerkSecurity Is Nothing Then
                            ' CompulsoryBills uses the clerk security, the PLU about to be sold
                            ' and this terminal to decide whether a bill number is needed.
                            If objTrans.CompulsoryBills(objClerkSecurity, objCurrentPlu, objThisEcr) Then
                                objBillEntry = New PosLink.frmEntry(EposDatabase.cUsrTxt.Txt("Enter Bill No"),
                                                                           EposDatabase.cMagCardConfig.eNumCardTypes.NoCardNo, 5, False, False, String.Empty)

                                ' Reset to 0 before the modal dialog, so a cancelled entry is
                                ' treated the same as an entry of zero.
                                iStringResult = 0
                                objBillEntry.ShowDialog(m_ObjBaseForm)
                                If objBillEntry.DialogResult = System.Windows.Forms.DialogResult.OK Then
                                    iStringResult = StringToLong(objBillEntry.ReturnString)
                                End If
                                objBillEntry.Dispose()
                                objBillEntry = Nothing

                                ' Only a positive number becomes BillNo. Cancel, zero or a
                                ' negative entry returns ResultError with empty text, and no later
                                ' step is reached.
                                If iStringResult > 0 Then
                                    objTrans.BillNo = iStringResult
                                Else
                                    keyReturn.iRetCode = eNumRetCode.ResultError
                                    CheckCompulsons = keyReturn
                                    Exit Function
                                End If
                            End If

                            ' CompulsoryTrackNumber also receives the global
                            ' AlwaysPromptSaleItemCode option; the pager and mobile checks below
                            ' get the same option.
                            If objTrans.CompulsoryTrackNumber(objClerkSecurity, objCurrentPlu, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.AlwaysPromptSaleItemCode), objThisEcr) = True Then

                                ' The configured TrackNumberDescription is the dialog caption and
                                ' is passed again to AddTrackNumber, so the prompt and the
                                ' recorded line share one description.
                                objVariableEntry = New PosLink.frmEntry(cGlobalOptions.GetOption.TrackNumberDescription,
                                                                               EposDatabase.cMagCardConfig.eNumCardTypes.NoCardNo, 5, False, False, String.Empty)

                                ireturnValue = 0
                                objVariableEntry.ShowDialog(m_ObjBaseForm)
                                If objVariableEntry.DialogResult = DialogResult.OK Then
                                    ireturnValue = CLng(objVariableEntry.ReturnValue)
                                End If
                                objVariableEntry.Dispose()
                                objVariableEntry = Nothing

                                ' A positive value is added through AddTrackNumber, which also
                                ' gets the journal, clerk, displays, sales broadcast and CCTV
                                ' device. Any other value, including a cancel, stops with
                                ' ResultError.
                                If ireturnValue > 0 Then
                                    objTrans.AddTrackNumber(objJournal, Me.CurrencySymbolFormatted, ireturnValue, objCurrentClerk, objThisEcr, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, cGlobalOptions.GetOption.TrackNumberDescription)
                                Else
                                    keyReturn.iRetCode = eNumRetCode.ResultError
                                    CheckCompulsons = keyReturn
                                    Exit Function
                                End If
                            End If

                            If objTrans.CompulsoryPagerNo(objClerkSecurity, objCurrentPlu, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.AlwaysPromptSaleItemCode), objThisEcr) = True Then
                                ' Pager entry is handed to PagerNumber_Function with no key and
                                ' empty preset text. Its result replaces keyReturn, so on failure
                                ' the caller sees that function's own code and message.
                                keyReturn = PagerNumber_Function(objJournal, objTrans, Nothing, objKeyEventArgs, objRearForm, objCurrentClerk, String.Empty, objRearDisplay, objSalesBroadcast, objCCTVDevice)
                                If keyReturn.iRetCode <> eNumRetCode.ResultOK Then
                                    CheckCompulsons = keyReturn
                                    Exit Function
                                End If
                            End If

                            If objTrans.CompulsoryMobileNo(objClerkSecurity, objCurrentPlu, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.AlwaysPromptSaleItemCode), objThisEcr) = True Then
                                ' Mobile number entry follows the same pattern as the pager, and
                                ' bUnattended is passed on as well.
                                keyReturn = MobileNumber_Function(objJournal, objTrans, Nothing, objKeyEventArgs, objRearForm, objCurrentClerk, String.Empty, objRearDisplay, objSalesBroadcast,
                                                                  objCCTVDevice, bUnattended)
                                If keyReturn.iRetCode <> eNumRetCode.ResultOK Then
                                    CheckCompulsons = keyReturn
                                    Exit Function
                                End If
                            End If

                            ' A table is opened automatically only when the sale is not already on
                            ' a table track, no condiment entry is in progress (MainPluKey is
                            ' empty) and the transaction is not recalled.
                            If Not objTrans.TrackType = cTransaction.eTrackType.Table Then
                                If objTrans.ActiveCondiment.MainPluKey.Length = 0 Then
                                    If objTrans.RecalledTransaction = False Then
                                        If objTrans.CompulsoryTables(objClerkSecurity, objCurrentPlu, objThisEcr) Then

                                            ' At least one existing or pending item is needed (see
                                            ' lExtraItems), so a table is not forced on an empty
                                            ' sale to which no PLU is being added.
                                            If lExtraItems > 0 Then

                                                ' OpenTable is asked to move the sale onto a table
                                                ' track, with logoff-on-transfer behaviour taken
                                                ' from bCheckLogoffOnTableXFerFlag. A False return
                                                ' ends the check with ResultError.
                                                If OpenTable(objJournal, objTrans, cTransaction.eTrackType.Table, False, 0, False, bCheckLogoffOnTableXFerFlag, False, objCurrentClerk,
                                                             objKeyEventArgs, objRearForm, bUnattended, False, String.Empty, String.Empty,
                                                             Nothing, objRearDisplay, objSalesBroadcast, objCCTVDevice) = True Then

                                                    ' The transaction is examined again after OpenTable.
                                                    ' If it is now Nothing, the function returns
                                                    ' ResultOK at once and skips every remaining step.
                                                    ' If it is still not on a table track, the function
                                                    ' returns ResultError.
                                                    If Not objTrans Is Nothing Then
                                                        If objTrans.TrackType <> cTransaction.eTrackType.Table Then
                                                            keyReturn.iRetCode = eNumRetCode.ResultError
                                                            CheckCompulsons = keyReturn
                                                            Exit Function
                                                        End If
                                                    Else
                                                        keyReturn.iRetCode = eNumRetCode.ResultOK
                                                        CheckCompulsons = keyReturn
                                                        Exit Function
                                                    End If
                                                Else
                                                    keyReturn.iRetCode = eNumRetCode.ResultError
                                                    CheckCompulsons = keyReturn
                                                    Exit Function
                                                End If
                                            End If

                                        End If
                                    End If
                                End If
                            End If

                            ' Seating areas are asked for only when this terminal lacks
                            ' DisableCompulsaryAreas. Each track type then uses its own security
                            ' flag: Check uses the clerks flag, Table the tables flag and Tab the
                            ' tabs flag.
                            If objThisEcr.GetFlag3(cECRRec.eFlags3.DisableCompulsaryAreas) = False Then

                                Select Case objTrans.TrackType

                                    Case cTransaction.eTrackType.Check
                                        If objClerkSecurity.m_bCompulsorySeatingArea_OnClerks Then
                                            ' A SeatingArea below 1 means none has been chosen
                                            ' yet. EnterSeatingArea is started with 0, and its
                                            ' result is returned unchanged when it is not
                                            ' ResultOK.
                                            If objTrans.SeatingArea < 1 Then
                                                keyReturn = EnterSeatingArea(objJournal, objTrans, 0,
                                                                             False, objCurrentClerk,
                                                                             objSalesBroadcast, objKeyEventArgs, objRearForm, m_ObjBaseForm, bUnattended,
                                                                             objRearDisplay, objCCTVDevice)
                                                If keyReturn.iRetCode <> eNumRetCode.ResultOK Then
                                                    CheckCompulsons = keyReturn
                                                    Exit Function
                                                End If
                                            End If
                                        End If

                                    Case cTransaction.eTrackType.Table
                                        If objClerkSecurity.m_bCompulsorySeatingArea_OnTables Then
                                            If objTrans.SeatingArea < 1 Then
                                                keyReturn = EnterSeatingArea(objJournal, objTrans, 0,
                                                                             False, objCurrentClerk,
                                                                             objSalesBroadcast, objKeyEventArgs, objRearForm, m_ObjBaseForm, bUnattended,
                                                                             objRearDisplay, objCCTVDevice)
                                                If keyReturn.iRetCode <> eNumRetCode.ResultOK Then
                                                    CheckCompulsons = keyReturn
                                                    Exit Function
                                                End If
                                            End If
                                        End If

                                    Case cTransaction.eTrackType.Tab
                                        If objClerkSecurity.m_bCompulsorySeatingArea_OnTabs Then
                                            If objTrans.SeatingArea < 1 Then
                                                keyReturn = EnterSeatingArea(objJournal, objTrans, 0,
                                                                             False, objCurrentClerk,
                                                                             objSalesBroadcast, objKeyEventArgs, objRearForm, m_ObjBaseForm, bUnattended,
                                                                             objRearDisplay, objCCTVDevice)
                                                If keyReturn.iRetCode <> eNumRetCode.ResultOK Then
                                                    CheckCompulsons = keyReturn
                                                    Exit Function
                                                End If
                                            End If
                                        End If

                                    ' Other track types have no seating area rule.
                                    Case Else

                                End Select

                            End If

                        End If

                        ' Covers are checked per track type, using the clerk, table or tab covers
                        ' flag that matches it; NeedCovers also sees the PLU and this terminal.
                        ' This block runs even when the earlier security-dependent steps were
                        ' skipped, but only acts when security exists.
                        Select Case objTrans.TrackType

                            Case cTransaction.eTrackType.Check
                                If Not objClerkSecurity Is Nothing Then
                                    If objTrans.NeedCovers(objClerkSecurity.m_bCompulsoryClerkCovers, objCurrentPlu, objThisEcr) Then
                                        ' On failure the result becomes ResultError and carries
                                        ' the covers function's message. On success bCoversEntered
                                        ' is set, which lets the caller tell that covers were
                                        ' entered during this check.
                                        Dim objResult As KEYRETURN_STRUCT = EnterCovers_Function(objJournal, objTrans,
                                                                                                 objKeyEventArgs,
                                                                                                 objRearForm,
                                                                                                 objCurrentClerk, bUnattended, String.Empty,
                                                                                                 objRearDisplay,
                                                                                                 objCCTVDevice, objSalesBroadcast, objThisEcr)

                                        If objResult.iRetCode <> eNumRetCode.ResultOK Then
                                            keyReturn.iRetCode = eNumRetCode.ResultError
                                            keyReturn.szText = objResult.szText
                                            CheckCompulsons = keyReturn
                                            Exit Function
                                        Else
                                            keyReturn.bCoversEntered = True
                                        End If
                                    End If
                                End If

                            Case cTransaction.eTrackType.Table

                                If Not objClerkSecurity Is Nothing Then
                                    If objTrans.NeedCovers(objClerkSecurity.m_bCompulsoryTableCovers, objCurrentPlu, objThisEcr) Then
                                        Dim objResult As KEYRETURN_STRUCT = EnterCovers_Function(objJournal, objTrans,
                                                                                                 objKeyEventArgs,
                                                                                                 objRearForm,
                                                                                                 objCurrentClerk, bUnattended, String.Empty,
                                                                                                 objRearDisplay,
                                                                                                 objCCTVDevice, objSalesBroadcast, objThisEcr)
                                        If objResult.iRetCode <> eNumRetCode.ResultOK Then
                                            keyReturn.iRetCode = eNumRetCode.ResultError
                                            keyReturn.szText = objResult.szText
                                            CheckCompulsons = keyReturn
                                            Exit Function
                                        Else
                                            keyReturn.bCoversEntered = True
                                        End If
                                    End If
                                End If

                            Case cTransaction.eTrackType.Tab

                                If Not objClerkSecurity Is Nothing Then
                                    If objTrans.NeedCovers(objClerkSecurity.m_bCompulsoryTabCovers, objCurrentPlu, objThisEcr) Then

                                        Dim objResult As KEYRETURN_STRUCT = EnterCovers_Function(objJournal, objTrans,
                                                                                                 objKeyEventArgs,
                                                                                                 objRearForm,
                                                                                                 objCurrentClerk, bUnattended, String.Empty,
                                                                                                 objRearDisplay,
                                                                                                 objCCTVDevice, objSalesBroadcast, objThisEcr)
                                        If objResult.iRetCode <> eNumRetCode.ResultOK Then
                                            keyReturn.iRetCode = eNumRetCode.ResultError
                                            keyReturn.szText = objResult.szText
                                            CheckCompulsons = keyReturn
                                            Exit Function
                                        Else
                                            keyReturn.bCoversEntered = True
                                        End If
                                    End If
                                End If

                        End Select

                        'Track Name
                        If objThisEcr.GetFlag3(cECRRec.eFlags3.DisableCompulsaryTrackNames) = False AndAlso bFromPluKeyPress = False Then

                            ' Track names are never prompted when the check comes from a PLU key
                            ' press or when this terminal has DisableCompulsaryTrackNames set.
                            ' Otherwise each track type uses its own security flag for tables,
                            ' clerks or tabs.
                            Select Case objTrans.TrackType

                                Case cTransaction.eTrackType.Table

                                    If Not objClerkSecurity Is Nothing Then
                                        If objClerkSecurity.m_bCompulsoryTrackName_OnTables Then
                                            ' Only an empty TrackName triggers the prompt, so a
                                            ' name given earlier is kept. A failed or cancelled
                                            ' entry returns ResultError with EnterTrackName's
                                            ' message.
                                            If objTrans.TrackName = String.Empty Then
                                                Dim objResult As KEYRETURN_STRUCT
                                                objResult = EnterTrackName(objJournal, String.Empty,
                                                                           objTrans, objCurrentClerk,
                                                                           objKeyEventArgs,
                                                                           objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice)

                                                If objResult.iRetCode <> eNumRetCode.ResultOK Then
                                                    keyReturn.iRetCode = eNumRetCode.ResultError
                                                    keyReturn.szText = objResult.szText
                                                    CheckCompulsons = keyReturn
                                                    Exit Function
                                                End If
                                            End If
                                        End If
                                    End If
                                Case cTransaction.eTrackType.Check

                                    If Not objClerkSecurity Is Nothing Then
                                        If objClerkSecurity.m_bCompulsoryTrackName_OnClerks Then

                                            If objTrans.TrackName = String.Empty Then
                                                Dim objResult As KEYRETURN_STRUCT
                                                objResult = EnterTrackName(objJournal, String.Empty,
                                                                           objTrans, objCurrentClerk,
                                                                           objKeyEventArgs,
                                                                           objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice)

                                                If objResult.iRetCode <> eNumRetCode.ResultOK Then
                                                    keyReturn.iRetCode = eNumRetCode.ResultError
                                                    keyReturn.szText = objResult.szText
                                                    CheckCompulsons = keyReturn
                                                    Exit Function
                                                End If
                                            End If
                                        End If
                                    End If

                                Case cTransaction.eTrackType.Tab

                                    If Not objClerkSecurity Is Nothing Then
                                        If objClerkSecurity.m_bCompulsoryTrackName_OnTabs Then
                                            If objTrans.TrackName = String.Empty Then
                                                Dim objResult As KEYRETURN_STRUCT
                                                objResult = EnterTrackName(objJournal, String.Empty,
                                                                           objTrans, objCurrentClerk,
                                                                           objKeyEventArgs,
                                                                           objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice)
                                                If objResult.iRetCode <> eNumRetCode.ResultOK Then
                                                    keyReturn.iRetCode = eNumRetCode.ResultError
                                                    keyReturn.szText = objResult.szText
                                                    CheckCompulsons = keyReturn
                                                    Exit Function
                                                End If
                                            End If
                                        End If
                                    End If

                                ' Other track types have no track name rule.
                                Case Else

                            End Select
                        End If
                    End If
                End If
            End If
        Else
            ' With no transaction at all, the result is an error carrying the NoTransaction text.
            keyReturn.iRetCode = eNumRetCode.ResultError
            keyReturn.szText = EposDatabase.cUsrTxt.NoTransaction
        End If

        CheckCompulsons = keyReturn

    End Function

    Public Function Modifier_KeyAction(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction,
                                       ByRef objKey As CustomControl.KeyboardControl.cButton, ByRef objFromKeyboard As CustomControl.KeyboardControl,
                                       ByVal bFromMacro As Boolean, ByRef objRearForm As CustomControl.frmRearScreen, ByVal bUnattended As Boolean,
                                       ByVal objRearDisplay As EposDatabase.cRearDisplay, ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast,
                                       ByRef objCCTVDevice As EposDatabase.cCCTVDevice, ByRef objCurrentClerk As EposDatabase.cClerkRec,
                                       ByVal objThisEcr As EposDatabase.cECRRec) As KEYRETURN_STRUCT
        ' Handles a modifier key. After a successful sign-on check, it either toggles off the
        ' modifier already chosen with this key or looks up and applies the modifier numbered by
        ' the key's offset. It then redraws the prices on the main keyboard.
        Dim keyReturn As New KEYRETURN_STRUCT

        ' SignOnCheck runs first and its result is the starting value. If that result is not
        ' ResultOK, it is returned unchanged and the transaction is not touched.
        keyReturn = SignOnCheck(objJournal, objTrans, objFromKeyboard, bFromMacro, objRearForm, bUnattended,
                                objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objThisEcr)

        If keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            If Not objTrans Is Nothing Then
                Dim bToggleOff As Boolean = False
                ' Only a modifier recorded as a user key press can be toggled off. With modifier 3
                ' active from a key, pressing the key with offset 3 resets it, while pressing
                ' offset 4 skips the reset and applies modifier 4.
                If objTrans.CurrentModifier.UserKeyPress Then
                    If objTrans.CurrentModifier.ModifierNo = CLng(objKey.KeyOffset) Then
                        objTrans.ResetModifier(objJournal)
                        bToggleOff = True
                    End If
                End If

                If Not bToggleOff Then

                    Dim objModifiersRec As EposDatabase.cModifiersRec
                    ' The modifier is looked up in the cache by the key offset. If none is found,
                    ' the function returns an error naming the offset and does not redraw the
                    ' keyboard prices.
                    objModifiersRec = (New EposDatabase.cModifiers).FindCache(CInt(objKey.KeyOffset))
                    If Not objModifiersRec Is Nothing Then
                        objTrans.SetModifier(objJournal, objModifiersRec, True)
                    Else
                        keyReturn.szText = EposDatabase.cUsrTxt.Txt("Cannot Find Modifier") & " " & objKey.KeyOffset
                        keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        Modifier_KeyAction = keyReturn
                        Exit Function
                    End If
                End If

                ' Prices are redrawn using the price level for this transaction and terminal and
                ' whatever modifier number is current after the toggle or set, so the keys show
                ' the prices that now apply.
                Me.SetKeyboardDisplayPrice(m_objMainKeyboard, ThisPriceLevel(objTrans, objThisEcr), objTrans.CurrentModifier.ModifierNo, objTrans, bUnattended)
            Else
                ' With no transaction, the result is an error carrying the NoTransaction text, and
                ' bResetFunctionBarPage is cleared.
                keyReturn.bResetFunctionBarPage = False
                keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                keyReturn.szText = EposDatabase.cUsrTxt.NoTransaction
            End If
        End If

        Modifier_KeyAction = keyReturn

    End Function

    ''' <summary>
    ''' Reads the keypad's quantity text as a number whose last two characters are always the
    ''' fraction. When bClearVal is True, the keypad is reset afterwards.
    ''' </summary>
    Public Function KeyPadValue(Optional ByVal bClearVal As Boolean = False) As Double

        'Returns a double value from keypad entry.
        'This allows for the quantity to have to decimal point

        Dim szValue As String = String.Empty
        Dim dReturnValue As Double = 0

        ' Without a keypad object the text "0" is used; it pads to "000" and becomes "0.00".
        If Not m_ObjKeyPad Is Nothing Then
            szValue = m_ObjKeyPad.QtyText
            ' The keypad is cleared only after its text has been read, so the returned value still
            ' reflects the entry; ResetKeyPad is given False.
            If bClearVal Then
                ResetKeyPad(False)
            End If
        Else
            szValue = "0"
        End If

        If Not szValue Is Nothing Then
            ' Text shorter than three characters gets "00" in front, so the inserted point has a
            ' digit before it. "5" becomes "005" and then "0.05"; "75" becomes "0075" and then
            ' "00.75"; "150" is left as it is and becomes "1.50".
            If szValue.Length < 3 Then
                szValue = "00" & szValue
            End If

            ' Empty text pads only to "00", which is two characters, so no point is inserted for
            ' it.
            If szValue.Length > 2 Then
                'insert decimal Point 2 characters from end
                Dim iInsertPoint As Integer = szValue.Length - 2
                szValue = szValue.Insert(iInsertPoint, ".")
            End If

            ' The padded text with its point is parsed by StringToDouble; a Nothing text skips
            ' parsing and yields 0.
            dReturnValue = EposDatabase.cUtilities.StringToDouble(szValue)
        Else
            dReturnValue = 0
        End If


        KeyPadValue = dReturnValue

    End Function

    ''' <summary>
    ''' Opens the requested cash drawers and then, if cash back is due, shows the operator the
    ''' amount to hand over.
    ''' </summary>
    Private Sub FireDrawer(ByVal bOpenDrawer1 As Boolean, ByVal bOpenDrawer2 As Boolean, ByVal dCashBackTotal As Double,
                           ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objRearDisplay As EposDatabase.cRearDisplay,
                           ByVal objThisECR As EposDatabase.cECRRec)

        'fire both cash drawers
        Dim objExternalRec As EposDatabase.cExternalDevicesRec
        Dim objExtr As New EposDatabase.cExternalDevices
        Dim bOpenThisDrawer As Boolean = False
        ' colPortsUsed lives only for this call. It is handed to OpenDrawer and cleared at the
        ' end, so port keys never carry over from one call to the next.
        Dim colPortsUsed As Hashtable = New Hashtable

        ' The drawer class is initialised on every call, with the application path, this
        ' terminal's model and the clerk, before any drawer is tried.
        m_CashDraw.InitCashDrawer(gblOptions.szAppPath, objThisECR.EcrModel, objCurrentClerk)

        ' The loop value picks the device type, CashDrawer1 or CashDrawer2. A device record is
        ' fetched only for a drawer whose flag asks for it.
        For iDrawerNo As Integer = 1 To 2 'counting device types - not decvice nos

            bOpenThisDrawer = False
            objExternalRec = Nothing
            Select Case iDrawerNo
                Case 1
                    bOpenThisDrawer = bOpenDrawer1
                    If bOpenThisDrawer Then
                        objExternalRec = objExtr.GetDeviceRec(EposDatabase.cExternalDevicesRec.eDeviceType.CashDrawer1)
                    End If
                Case 2
                    bOpenThisDrawer = bOpenDrawer2
                    If bOpenThisDrawer Then
                        objExternalRec = objExtr.GetDeviceRec(EposDatabase.cExternalDevicesRec.eDeviceType.CashDrawer2)
                    End If
            End Select

            ' A drawer is skipped when no device record exists for it or its comms mode is
            ' NotUsed.
            If objExternalRec Is Nothing Then
                bOpenThisDrawer = False
            Else
                If objExternalRec.m_eCommsMode = EposDatabase.cExternalDevicesRec.eCommsMode.NotUsed Then
                    bOpenThisDrawer = False
                End If
            End If

            If bOpenThisDrawer Then
                ' A drawer whose port key is already present in colPortsUsed, the table handed to
                ' OpenDrawer, is not fired again in this call.
                If colPortsUsed.ContainsKey(objExternalRec.PortKey) Then
                    bOpenThisDrawer = False
                End If
            End If

            If bOpenThisDrawer Then
                m_CashDraw.OpenDrawer(objExternalRec, colPortsUsed, objRearDisplay)
            End If

        Next

        ' The cash back popup appears only for a non-zero total and only after both drawers have
        ' been handled; the amount is formatted with FormatVal.
        If Not dCashBackTotal = 0 Then
            SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("CashBack"), EposDatabase.cUsrTxt.Txt("Issue Customer #1 CashBack", {FormatVal(dCashBackTotal)}), 30, EposDatabase.cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
        End If

        colPortsUsed.Clear()

    End Sub


    ''' <summary>
    ''' Validates a tender of dValue on objMediaRec before it is accepted. The checks are the
    ''' terminal tendering switch, the negative-sale rule, the media's refund usage and the media's
    ''' min/max tender limits. Each later step runs only while the result is not ResultError, so the
    ''' first failure decides the result. A granted supervisor override is recorded on
    ''' objKeyEventArgs.
    ''' </summary>
    Private Function CheckMediaFlags(ByRef objTrans As EposDatabase.cTransaction, ByVal dValue As Decimal,
                                     ByVal objMediaRec As EposDatabase.cMediaRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                     ByVal objClerkSecurity As EposDatabase.cClerkSecurityRec, ByRef objCurrentClerk As EposDatabase.cClerkRec,
                                     ByVal bUnattended As Boolean) As KEYRETURN_STRUCT

        ' Both permissions start False and are taken from clerk security when present. With no
        ' security object every rule applies in full.
        Dim bAllowOverrideMinMaxMediaTender As Boolean = False
        Dim bAllowNegativeSale As Boolean = False
        Dim eButtonSelected As frmPopupBase.eButtonSelected
        Dim objSupOverride As cClerkSecurityOverrideResult = Nothing
        Dim szErrorMessage As String = String.Empty
        Dim keyReturn As New KEYRETURN_STRUCT
        keyReturn.szText = String.Empty
        keyReturn.iRetCode = eNumRetCode.ResultOK

        ' Disable_Tendering is read from gblOptions.cThisECR and blocks every media with a
        ' message. A Nothing media record passes with ResultOK and nothing else is checked.
        If gblOptions.cThisECR.GetFlag2(EposDatabase.cECRRec.eFlags2.Disable_Tendering) = True Then
            keyReturn.iRetCode = eNumRetCode.ResultError
            keyReturn.szText = EposDatabase.cUsrTxt.Txt("Cannot Tender On This Terminal")
        ElseIf objMediaRec Is Nothing Then
            'do nothing

        Else
            If Not objClerkSecurity Is Nothing Then
                bAllowOverrideMinMaxMediaTender = objClerkSecurity.m_bOverrideMinMaxMediaTender
                bAllowNegativeSale = objClerkSecurity.m_bAllowNegativeSale
            End If

            Dim dRelevantValue As Decimal = 0
            ' The total to pay is rounded to two places. A dValue of 0 means "pay exact", so the
            ' whole rounded total becomes the amount used by the limit checks below.
            Dim dOverallTotal As Decimal = CDec(Math.Round(objTrans.TotalToPay, 2))
            If CDbl(dValue) = 0 Then    'pay exact - must take in mind any ex vat value for product
                dRelevantValue = dOverallTotal
            End If

            ' The totals are fetched here only for the m_bHasDRSPaidOut flag used by the
            ' negative-sale check.
            Dim objTotals As cGetTotalsResult = objTrans.GetTotals(False)

            'Check negative sale
            If keyReturn.iRetCode <> eNumRetCode.ResultError Then
                If bAllowNegativeSale = False Then
                    Dim bCheckNegativeSale As Boolean = False
                    ' The negative-sale check applies to Goods, HotelAccommodation, HotelPhoneCall
                    ' and Ticket sales. AccountPayment and every other type are exempt, as is any
                    ' sale whose totals show a DRS paid out.
                    Select Case objTrans.TransactionSaleType
                        Case cTransItem.eLineSaleType.Goods
                            bCheckNegativeSale = True
                        Case cTransItem.eLineSaleType.HotelAccommodation
                            bCheckNegativeSale = True
                        Case cTransItem.eLineSaleType.HotelPhoneCall
                            bCheckNegativeSale = True
                        Case cTransItem.eLineSaleType.Ticket
                            bCheckNegativeSale = True
                        Case cTransItem.eLineSaleType.AccountPayment
                            bCheckNegativeSale = False
                        Case Else
                            bCheckNegativeSale = False
                    End Select

                    If objTotals.m_bHasDRSPaidOut Then
                        bCheckNegativeSale = False
                    End If

                    If bCheckNegativeSale Then
                        If objTrans.RefundFlags.IsRefund = False Then
                            ' A refund may have a negative total. A non-refund sale of a checked
                            ' type with a total below zero, for example a goods sale at -2.00,
                            ' goes to the popup.
                            If dOverallTotal < 0 Then
                                ' In unattended mode no popup is shown and OK is assumed, so no
                                ' override is possible and the check fails.
                                If Not bUnattended Then
                                    eButtonSelected = SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Clerk Error"), EposDatabase.cUsrTxt.Txt("Negative Sale Not Allowed"), 30, EposDatabase.cUsrTxt.Txt("OK"), EposDatabase.cUsrTxt.Txt("Manager Override"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                Else
                                    eButtonSelected = frmPopupBase.eButtonSelected.eButton1
                                End If

                                ' The second button is Manager Override. The supervisor's own
                                ' security decides the outcome, and only a granted permission
                                ' writes their clerk number into SecurityClerkOverride.
                                If eButtonSelected = frmPopupBase.eButtonSelected.eButton2 Then
                                    objSupOverride = ClerkSecurityOverride(objCurrentClerk, szErrorMessage, bUnattended,
                                                                            objTrans, False)
                                    If Not objSupOverride.m_objClerkSecurity Is Nothing Then
                                        bAllowNegativeSale = objSupOverride.m_objClerkSecurity.m_bAllowNegativeSale
                                        If bAllowNegativeSale Then
                                            objKeyEventArgs.SecurityClerkOverride = objSupOverride.m_lClerkUsed
                                        End If
                                    End If
                                End If

                                ' A refused negative sale sets ResultError without message text.
                                If Not bAllowNegativeSale Then
                                    keyReturn.iRetCode = eNumRetCode.ResultError
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            'REFUND MODE
            If keyReturn.iRetCode <> eNumRetCode.ResultError Then
                ' AllowedOnlyInRefundMode media fail outside refund mode, and
                ' NotAllowedInRefundMode media fail inside it. Any other refund usage value
                ' passes.
                Select Case objMediaRec.RefundUsage
                    Case EposDatabase.cMediaRec.enumRefundUsage.AllowedOnlyInRefundMode
                        If Not objTrans.RefundFlags.IsRefund Then
                            keyReturn.iRetCode = eNumRetCode.ResultError
                            keyReturn.szText = EposDatabase.cUsrTxt.Txt("Only Allowed In Refund Mode")
                        End If

                    Case EposDatabase.cMediaRec.enumRefundUsage.NotAllowedInRefundMode
                        If objTrans.RefundFlags.IsRefund Then
                            keyReturn.iRetCode = eNumRetCode.ResultError
                            keyReturn.szText = EposDatabase.cUsrTxt.Txt("Not Allowed In Refund Mode")
                        End If

                End Select
            End If

            ' The min/max tender limits apply only outside refund mode.
            If Not objTrans.RefundFlags.IsRefund Then
                ' dTemp is the total on this media after the tender: what is already tendered to
                ' it, plus dValue, plus the pay-exact amount. With 4.00 already tendered, a 5.00
                ' tender gives 9.00; a pay-exact tender on a 12.50 total gives 4.00 + 0 + 12.50 =
                ' 16.50.
                Dim dTemp As Decimal = objTrans.TotalTenderedToMedia(objMediaRec.m_lMediaNo) + dValue + dRelevantValue
                'check min media tender limits

                If keyReturn.iRetCode <> eNumRetCode.ResultError Then

                    ' Clerks whose security allows OverrideMinMaxMediaTender skip both limit
                    ' checks without any prompt.
                    If bAllowOverrideMinMaxMediaTender = False Then
                        'check tendered amount is not exceeded by minimum tender value
                        If keyReturn.iRetCode <> eNumRetCode.ResultError Then
                            ' A MinTenderValue of 0 or less means there is no minimum. With a
                            ' minimum of 10 and dTemp at 9.00, the operator sees the minimum and
                            ' the media description and may request an override.
                            If objMediaRec.MinTenderValue > 0 Then
                                If dTemp < objMediaRec.MinTenderValue Then
                                    If bAllowOverrideMinMaxMediaTender = False Then
                                        szErrorMessage = EposDatabase.cUsrTxt.Txt("Minimum Value Of #1 For Media #2", {FormatVal(CDbl(objMediaRec.MinTenderValue)), objMediaRec.Description})
                                        If Not bUnattended Then
                                            eButtonSelected = SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Media Error"), szErrorMessage, 30, EposDatabase.cUsrTxt.Txt("OK"), EposDatabase.cUsrTxt.Txt("Manager Override"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                        Else
                                            eButtonSelected = frmPopupBase.eButtonSelected.eButton1
                                        End If

                                        If eButtonSelected = frmPopupBase.eButtonSelected.eButton2 Then
                                            objSupOverride = ClerkSecurityOverride(objCurrentClerk, szErrorMessage, bUnattended,
                                                                                   objTrans, False)
                                            If Not objSupOverride.m_objClerkSecurity Is Nothing Then
                                                ' A successful override here leaves the permission
                                                ' True, so the maximum check below also lets the
                                                ' tender through.
                                                bAllowOverrideMinMaxMediaTender = objSupOverride.m_objClerkSecurity.m_bOverrideMinMaxMediaTender
                                                If bAllowOverrideMinMaxMediaTender = True Then
                                                    objKeyEventArgs.SecurityClerkOverride = objSupOverride.m_lClerkUsed
                                                End If
                                            End If
                                        End If

                                        If bAllowOverrideMinMaxMediaTender = False Then
                                            keyReturn.iRetCode = eNumRetCode.ResultError
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        If keyReturn.iRetCode <> eNumRetCode.ResultError Then
                            'check tendered amount is not exceeded by maximum tender value
                            If objMediaRec.MaxTenderValue > 0 Then
                                ' A MaxTenderValue of 0 or less means there is no maximum. A
                                ' larger dTemp shows the limit and media description, with the
                                ' same override path as the minimum.
                                If dTemp > objMediaRec.MaxTenderValue Then
                                    If bAllowOverrideMinMaxMediaTender = False Then
                                        szErrorMessage = EposDatabase.cUsrTxt.Txt("Maximum Value Of #1 For Media #2", {FormatVal(CDbl(objMediaRec.MaxTenderValue)), objMediaRec.Description})
                                        If Not bUnattended Then
                                            eButtonSelected = SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Media Error"), szErrorMessage, 30, EposDatabase.cUsrTxt.Txt("OK"), EposDatabase.cUsrTxt.Txt("Manager Override"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                        Else
                                            eButtonSelected = frmPopupBase.eButtonSelected.eButton1
                                        End If

                                        If eButtonSelected = frmPopupBase.eButtonSelected.eButton2 Then
                                            objSupOverride = ClerkSecurityOverride(objCurrentClerk, szErrorMessage, bUnattended,
                                                                                   objTrans, False)
                                            If Not objSupOverride.m_objClerkSecurity Is Nothing Then
                                                bAllowOverrideMinMaxMediaTender = objSupOverride.m_objClerkSecurity.m_bOverrideMinMaxMediaTender
                                                If bAllowOverrideMinMaxMediaTender = True Then
                                                    objKeyEventArgs.SecurityClerkOverride = objSupOverride.m_lClerkUsed
                                                End If
                                            End If
                                        End If

                                        If bAllowOverrideMinMaxMediaTender = False Then
                                            keyReturn.iRetCode = eNumRetCode.ResultError
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    End If
                End If
            End If

        End If

        ' The result holds the first failure found, or ResultOK with empty text when every check
        ' passed.
        CheckMediaFlags = keyReturn

    End Function


    ''' <summary>
    ''' Prints one combined voucher slip for the transaction's PLU lines that have a voucher
    ''' configured. It marks lines as handled so a later call does not count them again.
    ''' </summary>
    Private Function HandleGarlarexVouchers(ByRef objTrans As EposDatabase.cTransaction) As KEYRETURN_STRUCT
        Dim objPrinterRec As EposDatabase.cPrintersRec
        Dim objPrinters As EposDatabase.cPrinters
        Dim objGarlarexVouchers As cGarlarexVouchers
        Dim objPrintDoc As cPrintDocument = Nothing
        Dim objPrintDocLine As cPrintDocLine
        Dim objReceiptLines As ArrayList
        Dim objHotelGuestVoucherTableDict As Hashtable
        Dim szDate As String

        Dim keyReturn As New KEYRETURN_STRUCT
        ' szText starts empty and is later passed to PrintGarlarexVouchers; this function never
        ' sets iRetCode.
        keyReturn.szText = String.Empty


        ' Vouchers are handled only when GarlarexLabels.txt exists in the application path and loads.
        ' The configured printer number must also be above 0 and name a FiscalBixolon_SRP_275_N
        ' printer. Otherwise an empty result is returned and nothing is printed.
        If EposDatabase.cUtilities.FileExists(gblOptions.szAppPath & "GarlarexLabels.txt") Then

            objGarlarexVouchers = New cGarlarexVouchers
            ' The voucher printer number, the prompts, the per-PLU vouchers and the print commands
            ' all come from the loaded settings object.
            If objGarlarexVouchers.LoadFile(gblOptions.szAppPath) = True Then

                'check that specified printer is of correct type for kory vouchers
                If objGarlarexVouchers.PrinterNo > 0 Then

                    objPrinters = New EposDatabase.cPrinters
                    objPrinterRec = objPrinters.FindCache(CInt(objGarlarexVouchers.PrinterNo))
                    If Not objPrinterRec Is Nothing AndAlso objPrinterRec.m_eModelNo = cPrinters.eNumPrinterModels.FiscalBixolon_SRP_275_N Then

                        ' Only PLU lines that have not been corrected are considered.
                        objReceiptLines = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.Plu)

                        ' Collects the operator's answers to the configured prompts, keyed like
                        ' the prompts themselves, for use on the printed slip.
                        objHotelGuestVoucherTableDict = New Hashtable

                        ' The date is formatted once, with "/" separators, and the same text is
                        ' used on the slip.
                        szDate = EposDatabase.cUtilities.FormatDateString(Date.Now, False, "/")

                        Dim bOperatorAborted As Boolean = False

                        'Prompt for any info - track numbers etc
                        Dim szTrackName As String

                        ' The track name is read before the loop and printed on the slip.
                        szTrackName = objTrans.TrackName()

                        If Not objReceiptLines Is Nothing AndAlso objReceiptLines.Count > 0 Then

                            Dim iVouchersPrinted As Integer = 0
                            For Each rec As cTransItem In objReceiptLines

                                ' GarlarexPrinted marks lines already processed. Every unprocessed
                                ' line is marked at the end of its pass whether or not it has a
                                ' voucher, unless the operator aborted.
                                If rec.GarlarexPrinted = False Then

                                    ' A line counts toward vouchers only when GetPLUVoucher finds
                                    ' a voucher for its Offset.
                                    If Not objGarlarexVouchers.GetPLUVoucher(rec.Offset) Is Nothing Then
                                        'Prompt for any info - track numbers etc
                                        If objPrintDoc Is Nothing Then
                                            ' Prompts are asked at most once per call. objPrintDoc
                                            ' stays Nothing only until the first voucher line, and
                                            ' it is created right after the prompts.
                                            If Not objGarlarexVouchers.GetPrompts Is Nothing Then
                                                If objGarlarexVouchers.GetPrompts.Count > 0 Then
                                                    Dim objEnum = objGarlarexVouchers.GetPrompts.GetEnumerator

                                                    While objEnum.MoveNext()
                                                        Dim entry As DictionaryEntry = objEnum.Current
                                                        If Not entry.Value Is Nothing Then
                                                            Dim szPrompt As String = CType(entry.Value, String)

                                                            ' Empty prompt texts are skipped, and each remaining
                                                            ' prompt opens a modal alpha entry form.
                                                            If szPrompt.Length > 0 Then

                                                                Dim objBillEntry As New frmAlphaEntry(szPrompt,
                                                                                   EposDatabase.cMagCardConfig.eNumCardTypes.NoCardNo, 12, False, False, True, False)

                                                                objBillEntry.ShowDialog(m_ObjBaseForm)
                                                                If objBillEntry.DialogResult = DialogResult.OK Then
                                                                    ' An existing key is removed before Add, because
                                                                    ' Hashtable.Add throws on a duplicate key.
                                                                    If objHotelGuestVoucherTableDict.ContainsKey(entry.Key) Then
                                                                        objHotelGuestVoucherTableDict.Remove(entry.Key)
                                                                    End If
                                                                    objHotelGuestVoucherTableDict.Add(entry.Key, objBillEntry.ReturnString)
                                                                Else
                                                                    ' Cancelling any prompt ends prompting and the line
                                                                    ' loop. The current line stays unmarked, and nothing
                                                                    ' is printed.
                                                                    bOperatorAborted = True
                                                                End If
                                                                objBillEntry.Dispose()
                                                                objBillEntry = Nothing

                                                            End If

                                                        End If

                                                        If bOperatorAborted = True Then
                                                            Exit While
                                                        End If
                                                    End While

                                                End If
                                            End If

                                            ' The print document is created only when every prompt
                                            ' was answered, and it is aimed at the printer number
                                            ' from the settings.
                                            If bOperatorAborted = False Then
                                                objPrintDoc = New cPrintDocument
                                                objPrintDoc.PrinterNo = objGarlarexVouchers.PrinterNo
                                            End If
                                        End If

                                        If Not bOperatorAborted Then
                                            If Not objPrintDoc Is Nothing Then
                                                ' Each voucher line adds one to the count per unit
                                                ' of Quantity: lines of quantity 2 and 1 give 3, and
                                                ' a quantity of 0 adds nothing.
                                                For i As Integer = 1 To rec.Quantity
                                                    iVouchersPrinted += 1
                                                Next
                                            End If
                                        End If
                                    End If
                                    If bOperatorAborted = False Then
                                        rec.GarlarexPrinted = True
                                    End If
                                End If

                                If bOperatorAborted Then
                                    Exit For
                                End If

                            Next
                            ' Printing happens once, after all lines, and only when nothing was
                            ' aborted, a document exists and the count is above zero.
                            If bOperatorAborted = False Then
                                If Not objPrintDoc Is Nothing Then
                                    If iVouchersPrinted > 0 Then
                                        objPrintDocLine = New cPrintDocLine

                                        ' A single slip line carries the track name, the date, the
                                        ' prompt answers and the voucher count as upper-cased
                                        ' words from GetNumberWords.
                                        objPrintDocLine.AddGarlarexVoucher(0, szTrackName, String.Empty, szDate, objHotelGuestVoucherTableDict, EposDatabase.cUtilities.GetNumberWords(iVouchersPrinted).ToUpper())
                                        objPrintDoc.AddLine = objPrintDocLine

                                        ' The print commands from the settings file and this
                                        ' terminal's record drive the print, and keyReturn.szText
                                        ' is passed along with them.
                                        objPrintDoc.PrintGarlarexVouchers(gblOptions.szAppPath, objGarlarexVouchers.PrintCommands, gblOptions.cThisECR, keyReturn.szText, False)
                                    End If
                                End If

                            End If
                        End If

                    End If
                End If
            End If
        End If

        ' When any condition above is not met, the result still has empty text and no line has
        ' been marked.
        HandleGarlarexVouchers = keyReturn

    End Function

#End Region


#Region "Cash Drawer Events"

    ''' <summary>
    ''' A cash drawer has been left open past its alarm time (the drawer class sounds the alarm).
    ''' </summary>
    Private Sub m_CashDraw_OnCashDrawAlarm(ByVal sender As Object, ByVal e As cCashDraw2.CashDrawerEventArgs) Handles m_CashDraw.OnCashDrawAlarm
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.Hardware, "Cash Drawer Alarm")
        ' The prompt goes into the cash management area of the status bar, the same area the other
        ' drawer handlers write to.
        StatusBarBottomText(CustomControl.StatusBarControl.eStatusTypes.eCashManagement, cUsrTxt.Txt("Close Cash Drawer"))
    End Sub

    ''' <summary>
    ''' The drawer stayed open past the alarm's time-out: the journal records it against the clerk.
    ''' </summary>
    Private Sub m_CashDraw_OnCashDrawAlarmTimeOut(ByVal sender As Object, ByVal e As cCashDraw2.CashDrawerEventArgs) Handles m_CashDraw.OnCashDrawAlarmTimeOut
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.Hardware, "Cash Drawer Alarm Time Out")
        StatusBarBottomText(CustomControl.StatusBarControl.eStatusTypes.eCashManagement, cUsrTxt.Txt("Cash Drawer Left Open"))
        ' The journal entry is made against the clerk carried in the event args and the session
        ' from GetCurrentSession, so the record names the clerk the drawer event reports.
        cJournalFile.AddJournalEntry(gblOptions.szAppPath, cUsrTxt.Txt("Cash Drawer Left Open"), cTransaction.eManualJournalTypes.eGeneralMsg, gblOptions.cThisECR, e.Clerk, Nothing, True, 0, 0, m_objPosError, GetCurrentSession, 0)
    End Sub

    ''' <summary>
    ''' The drawers are shut again, which clears the drawer message.
    ''' </summary>
    Private Sub m_CashDraw_OnCashDrawClosed(ByVal sender As Object, ByVal e As cCashDraw2.CashDrawerEventArgs) Handles m_CashDraw.OnCashDrawClosed
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.Hardware, "Cash Drawer Closed")
        ' Empty text clears the cash management message left by either alarm handler.
        StatusBarBottomText(CustomControl.StatusBarControl.eStatusTypes.eCashManagement, String.Empty)
    End Sub

#End Region
End Class
