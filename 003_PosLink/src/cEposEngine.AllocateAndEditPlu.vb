' Supports five till operations: moving a transaction's sale lines to another price level,
' allocating a PLU to a keyboard key, editing or creating a PLU from the keyboard, broadcasting
' programming changes, and showing nutrition and allergen details. ShiftPriceLevel checks every
' eligible line before it changes any of them. AllocatePlu and EditPlu write to the key and PLU
' tables, reload the on-screen keyboards in sales mode, and then call SendData or frmSendProgram
' to push the change to other ECRs. ShowNutrition combines a web-service nutrition result with
' allergen and dietary rows read from local tables. The methods share engine state: gblOptions,
' MainKeyboard, CurrentMode and m_ObjBaseForm as the dialog owner.
Imports EposDatabase.cTransaction
Imports PosLink.EngineEnums
Imports EposDatabase.cGlobalOptions
Imports EposComms
Imports SoapApis
Imports EposDatabase
Imports EposDatabase.FunctionFlags

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Repriced lines use the same filter in two passes. The first pass changes nothing and only
    ''' collects lines whose new price would be zero on a PLU that disallows zero-price sales. If
    ''' any such line exists, the method returns False with the transaction untouched. Otherwise the
    ''' second pass calls ShiftLevelProc on each line, error-corrects any adjustment lines it
    ''' reports, and updates the journal, status bar and rear displays. A level that is not
    ''' positive, or has no cached record, also returns False.
    ''' </summary>
    Private Function ShiftPriceLevel(ByVal objTrans As cTransaction, ByVal szAppPath As String, ByVal eLog As cLog.eLogType, ByVal objBottomStatusBar As CustomControl.StatusBarControl, ByVal iPriceLevel As Integer, _
                  ByVal szCurrencySymbol As String, ByVal objJournal As CustomControl.CustomJournal, ByVal objThisEcr As cECRRec, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objRearScreen As CustomControl.frmRearScreen, _
                  ByVal objRearDisplay As cRearDisplay, ByVal objCCTV As cCCTVDevice, ByRef objCurrentClerk As cClerkRec, _
                  ByVal lClerkManagerOverride As Long, ByRef arrErrorItems() As cTransItem, _
                  Optional ByVal bOnceOnly As Boolean = False, Optional ByRef arrRemoveAdjustmentLines As ArrayList = Nothing) _
                   As Boolean
        ' Used from various places, can also be called for stacking levels
        Dim bOK As Boolean = True
        ' A level of zero or below does no work and leaves arrRemoveAdjustmentLines exactly as the
        ' caller passed it.
        If iPriceLevel > 0 Then

            ' The list is ByRef and ShiftLevelProc fills it in the second pass. A caller's list is
            ' cleared so that lines from an earlier shift are not corrected again. Nothing is
            ' replaced with a new list so that the caller gets it back.
            If arrRemoveAdjustmentLines Is Nothing Then
                arrRemoveAdjustmentLines = New ArrayList
            Else
                arrRemoveAdjustmentLines.Clear()
            End If
            Dim objPriceLevel As EposDatabase.cPricelevels
            objPriceLevel = New EposDatabase.cPricelevels
            Dim objPriceLevelRec As cPriceLevelsRec
            ' An unknown level leads to the Else branch, which returns False without examining any
            ' line.
            objPriceLevelRec = objPriceLevel.FindCache(iPriceLevel)
            If objPriceLevelRec Is Nothing = False Then
                Dim objTransItem As cTransItem
                Dim objPlu As New cPlu
                Dim objPluRec As cPluRec
                Dim dPrice As Double
                Dim iNumItemsChanged As Integer
                iNumItemsChanged = 0
                ' Validation pass. Eligible lines are sale items that are not error-corrected, are
                ' not already at the target level, have no manual price override, have no weight
                ' and are not comped. This filter must stay identical to the one in the apply
                ' pass, or a line could be repriced without having been checked.
                For Each objTransItem In objTrans.TransItems.Items()
                    If objTransItem.LineType = cTransItem.eLineTypes.SaleItem Then
                        If objTransItem.ErrorCorrected = False Then
                            If objTransItem.PriceLevel <> iPriceLevel Then
                                If objTransItem.PriceWasOverride = False Then
                                    If objTransItem.PluWeight = 0 Then
                                        'chart #2000 - Add the Comp Flag
                                        If objTransItem.CompedItem = False Then
                                            'not an addition to a plu so a stranded addition
                                            objPluRec = objPlu.FindCache(objTransItem.Offset)
                                            If objPluRec Is Nothing = False Then
                                                ' For negative-value PLUs the level price is forced
                                                ' below zero before it is compared. For example, a
                                                ' configured 2.50 is compared as -2.50 against
                                                ' ItemPrice.
                                                dPrice = GetPluValue(objTrans, iPriceLevel, objPluRec, objTransItem.ModifierNo).m_dPrice
                                                If objPluRec.m_bPluIsNegativeValue Then
                                                    If dPrice > 0 Then
                                                        dPrice = dPrice * -1
                                                    End If
                                                End If
                                                ' Only a line whose price would change to exactly
                                                ' zero is checked. A line already at zero, or one
                                                ' moving to a different non-zero price, never fails.
                                                If dPrice <> objTransItem.ItemPrice Then
                                                    ' Items price is going to change
                                                    If dPrice = 0 Then
                                                        ' Example: a line at 3.00 whose target-level price
                                                        ' is 0, on a PLU with m_bAllowZeroPriceSale False,
                                                        ' is added to arrErrorItems, and the whole shift is
                                                        ' rejected.
                                                        If objPluRec.m_bAllowZeroPriceSale = False Then
                                                            bOK = False
                                                            ' The array grows by one slot for each failing line.
                                                            ' It starts at index 0 when Nothing; otherwise new
                                                            ' lines are appended after any entries the caller
                                                            ' already had. The loop keeps going so that every
                                                            ' failing line is reported, not just the first.
                                                            Dim iBound As Integer
                                                            If arrErrorItems Is Nothing Then
                                                                iBound = 0
                                                            Else
                                                                iBound = arrErrorItems.Length
                                                            End If
                                                            ReDim Preserve arrErrorItems(iBound)
                                                            arrErrorItems(iBound) = objTransItem
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
                ' The apply pass runs only if validation found no failing line, so the shift is
                ' all-or-nothing.
                If bOK Then
                    ' Process the change
                    For Each objTransItem In objTrans.TransItems.Items()
                        If objTransItem.LineType = cTransItem.eLineTypes.SaleItem Then
                            If objTransItem.ErrorCorrected = False Then
                                If objTransItem.PriceLevel <> iPriceLevel Then
                                    If objTransItem.PriceWasOverride = False Then
                                        If objTransItem.PluWeight = 0 Then
                                            'chart #2000 - Add the Comp Flag
                                            If objTransItem.CompedItem = False Then
                                                'not an addition to a plu so a stranded addition
                                                objPluRec = objPlu.FindCache(objTransItem.Offset)
                                                If objPluRec Is Nothing = False Then
                                                    ' ShiftLevelProc receives the target-level price
                                                    ' from GetPluValue and the shared adjustment list.
                                                    ' Any lines it leaves in that list are
                                                    ' error-corrected after this loop.
                                                    objTrans.ShiftLevelProc(objThisEcr, objJournal, iPriceLevel, objCurrentClerk, _
                                                                         objPluRec, objTransItem, _
                                                                         GetPluValue(objTrans, iPriceLevel, objPluRec, objTransItem.ModifierNo).m_dPrice, arrRemoveAdjustmentLines)
                                                    iNumItemsChanged += 1
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' ErrorCorrect is called only after the enumeration of TransItems has
                    ' finished, never inside it. Each call uses the PriceLevel correction type and
                    ' the caller's manager override.
                    If arrRemoveAdjustmentLines.Count > 0 Then
                        For Each objTransItem In arrRemoveAdjustmentLines
                            objTrans.ErrorCorrect(szAppPath, eLog, objJournal, szCurrencySymbol, objTransItem, objCurrentClerk, objThisEcr, objSalesBroadcast, cTransItem.eCorrectionType.PriceLevel, objRearScreen, objRearDisplay, objCCTV, False, 0, False, False, lClerkManagerOverride, True, False)
                        Next
                    End If
                    ' The journal is rebuilt once, with all items, after all repricing and
                    ' corrections are done.
                    If objJournal Is Nothing = False Then
                        objTrans.FillJournal(objJournal, True, objThisEcr, False, cTransaction.eJournalAddTypes.AllItems, objRearScreen)
                    End If
                    ' The new level is recorded on the transaction even when no line was repriced.
                    ' bOnceOnly is passed straight through to SetPriceLevel.
                    objTrans.SetPriceLevel(objBottomStatusBar, bOnceOnly, iPriceLevel, False, objThisEcr, True)
                    If iNumItemsChanged > 0 Then
                        ' Refresh the rearscreen and display
                        Dim dTotal As Decimal
                        dTotal = objTrans.SaleTotal(False, False)
                        If objRearDisplay Is Nothing = False Then
                            Dim objRearText As cRearDisplayLines
                            objRearText = New cRearDisplayLines
                            Call objRearText.AddLine1WithValue(objPriceLevelRec.Description, String.Empty, 0, 0, False, False)
                            Call objRearText.AddLine2WithValue(cUsrTxt.Txt("TOTAL") & ":", szCurrencySymbol, 1, dTotal, True, False)
                            Call objRearDisplay.AddDisplayLines(objRearText)
                        End If
                        If objRearScreen Is Nothing = False Then
                            Call objRearScreen.AddLine1WithValue(objPriceLevelRec.Description, String.Empty, 0, 0, False, CustomControl.frmRearScreen.eLineType.Regular)
                            Call objRearScreen.AddLine2WithValue(cUsrTxt.Txt("TOTAL") & ":", szCurrencySymbol, 1, dTotal, True, CustomControl.frmRearScreen.eLineType.Regular)
                        End If
                    End If
                End If
            Else
                bOK = False
            End If
        Else
            bOK = False
        End If

        ShiftPriceLevel = bOK

    End Function

    ''' <summary>
    ''' Formats to two decimals after CurrencySymbolFormatted. When a symbol is present, a negative
    ''' value has its minus sign moved in front of the symbol: -5 with "$" gives "-$5.00" rather
    ''' than "$-5.00". With no symbol, Format$ places the sign itself, giving "-5.00".
    ''' </summary>
    Private Function FormatVal(ByVal dValue As Double) As String
        Dim szCurSym As String = CurrencySymbolFormatted

        Dim szResult As String = szCurSym & Format$(dValue, "#0.00")
        If szCurSym.Length > 0 Then
            If dValue < 0 Then
                dValue = dValue * -1
                szResult = "-" & szCurSym & Format$(dValue, "#0.00")
            End If
        End If
        FormatVal = szResult
    End Function

    ''' <summary>
    ''' Works like the other overload but takes the symbol from the caller. Nothing is treated as an
    ''' empty string, so the Length check below does not throw.
    ''' </summary>
    Private Function FormatVal(ByVal szCurrencySymbol As String, ByVal dValue As Double) As String
        If szCurrencySymbol Is Nothing Then szCurrencySymbol = String.Empty

        Dim szResult As String = szCurrencySymbol & Format$(dValue, "#0.00")
        If szCurrencySymbol.Length > 0 Then
            If dValue < 0 Then
                dValue = dValue * -1
                szResult = "-" & szCurrencySymbol & Format$(dValue, "#0.00")
            End If
        End If
        FormatVal = szResult
    End Function
    ''' <summary>
    ''' Shows a PLU enquiry dialog and, if a different PLU is chosen, writes it to this key's row in
    ''' the table that matches the key's keyboard type. In sales mode it then reloads the affected
    ''' on-screen keyboards, and it broadcasts the change to other ECRs and the allocate-PLU web
    ''' call. objReturn is set to an error only when the row update fails.
    ''' </summary>
    Private Function AllocatePlu(ByVal lPluNo As Long, ByRef objKey As CustomControl.KeyboardControl.cButton, _
                                 ByVal szBarCode As String, ByVal objFlags As cAllocatePLUToKeyboardFlags, _
                                 ByVal objFromKeyboard As CustomControl.KeyboardControl, _
                                 ByRef objTrans As cTransaction, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
        ' The dialog is created before the unattended check. On the unattended path it is disposed
        ' without being shown, so lGetPluNo stays 0 and nothing on the key changes.
        Dim objEnquiry As New frmEnquiry(frmEnquiry.eEnquiryType.ePlusWithKeyboardAlloc, _
            gblOptions.cThisECR, 0, objFlags.m_lAdjustmentGroup, False, True, Nothing)
        Dim lGetPluNo As Long = 0
        Dim objReturn As New KEYRETURN_STRUCT

        If bUnattended = False Then
            Dim sz As Size
            sz = cUtilities.ScaleDimensions(objEnquiry.Size, WorkingArea, 150)
            objEnquiry.Size = sz
            ' chart 3649
            objEnquiry.ShowDialog(m_ObjBaseForm)
            If objEnquiry.DialogResult = Windows.Forms.DialogResult.OK Then
                ' Any exception while reading the selection is treated as no selection (0).
                Try
                    lGetPluNo = objEnquiry.SelectedOffset
                Catch ex As Exception
                    lGetPluNo = 0
                End Try
            End If
            objEnquiry.Dispose()
            objEnquiry = Nothing
        Else
            objEnquiry.Dispose()
            objEnquiry = Nothing
        End If

        ' Nothing happens if the dialog was cancelled, the selection failed, or the chosen PLU is
        ' already on the key. The old PLU number is kept for the web call.
        If objKey.KeyOffset <> lGetPluNo AndAlso lGetPluNo > 0 Then
            ' Set up the key
            Dim objPlu As cPlu
            objPlu = New cPlu
            Dim objPluRec As cPluRec
            Dim lOldPluNo As Long
            lOldPluNo = objKey.KeyOffset
            objPluRec = objPlu.FindCache(lGetPluNo)
            Dim eKeyProgNo As cProgramItems.enumProgramOptions
            eKeyProgNo = 0
            If objPluRec Is Nothing = False Then
                ' Each keyboard type has its own detail table, keyed by keyboard number, row,
                ' column and page. The row is edited only if it already exists; a missing row
                ' leaves eKeyProgNo at 0, so nothing is broadcast. All three tables are given the
                ' same KeyType code, taken from cKeyboardDet.
                Select Case objKey.KeyBoardType
                    Case CustomControl.KeyboardControl.cButton.eKeyBoardType.NumericKeyBoard
                        Dim objKeyboardDet As New cKeyboardDet
                        If objKeyboardDet.Open("Select * From KeyboardDet Where KeyboardNo=" & objKey.KeyboardNo & " AND KeyRow=" & objKey.Row & " AND KeyCol=" & objKey.Col & " AND PageNo=" & objKey.PageNo, False) Then
                            If objKeyboardDet.EOF = False Then
                                objKeyboardDet.Edit()
                                objKeyboardDet.SetFields("KeyText", objPluRec.Description)
                                objKeyboardDet.SetFields("KeyType", cKeyboardDet.eKeyTypeCodes.PluKey)
                                objKeyboardDet.SetFields("KeyOffset", lGetPluNo)
                                If objKeyboardDet.Update() = False Then
                                    objReturn.iRetCode = eNumRetCode.ResultError
                                    objReturn.szText = "Failed To Update " & objKeyboardDet.TableName
                                Else
                                    ' Send to Master
                                    eKeyProgNo = cProgramItems.enumProgramOptions.Keys
                                End If
                            End If
                        End If
                        objKeyboardDet.Close()
                    ' Quick-service keys use the same update but broadcast the QuickServiceKeys
                    ' program option.
                    Case CustomControl.KeyboardControl.cButton.eKeyBoardType.QuickServiceKeyboard
                        Dim objQuickServiceKeyboardDet As New cQuickServiceKeyboardDet
                        If objQuickServiceKeyboardDet.Open("Select * From QuickServiceKeyboardDet Where KeyboardNo=" & objKey.KeyboardNo & " AND KeyRow=" & objKey.Row & " AND KeyCol=" & objKey.Col & " AND PageNo=" & objKey.PageNo, False) Then
                            If objQuickServiceKeyboardDet.EOF = False Then
                                objQuickServiceKeyboardDet.Edit()
                                objQuickServiceKeyboardDet.SetFields("KeyText", objPluRec.Description)
                                objQuickServiceKeyboardDet.SetFields("KeyType", cKeyboardDet.eKeyTypeCodes.PluKey)
                                objQuickServiceKeyboardDet.SetFields("KeyOffset", lGetPluNo)
                                If objQuickServiceKeyboardDet.Update() = False Then
                                    objReturn.iRetCode = eNumRetCode.ResultError
                                    objReturn.szText = "Failed To Update " & objQuickServiceKeyboardDet.TableName
                                Else
                                    ' Send to Master
                                    eKeyProgNo = cProgramItems.enumProgramOptions.QuickServiceKeys
                                End If
                            End If
                        End If
                        objQuickServiceKeyboardDet.Close()
                    ' Function-bar keys broadcast the FunctionKey program option and, in sales
                    ' mode, reload only the function bar for that keyboard number.
                    Case CustomControl.KeyboardControl.cButton.eKeyBoardType.FunctionKey
                        Dim objFunctionBarDet As New cFunctionBarDet
                        If objFunctionBarDet.Open("Select * From FunctionBarDet Where KeyboardNo=" & objKey.KeyboardNo & " AND KeyRow=" & objKey.Row & " AND KeyCol=" & objKey.Col & " AND PageNo=" & objKey.PageNo, False) Then
                            If objFunctionBarDet.EOF = False Then
                                objFunctionBarDet.Edit()
                                objFunctionBarDet.SetFields("KeyText", objPluRec.Description)
                                objFunctionBarDet.SetFields("KeyType", cKeyboardDet.eKeyTypeCodes.PluKey)
                                objFunctionBarDet.SetFields("KeyOffset", lGetPluNo)
                                If objFunctionBarDet.Update() = False Then
                                    objReturn.iRetCode = eNumRetCode.ResultError
                                    objReturn.szText = "Failed To Update " & objFunctionBarDet.TableName
                                Else
                                    ' Send to Master
                                    eKeyProgNo = cProgramItems.enumProgramOptions.FunctionKey
                                End If
                            End If
                        End If
                        objFunctionBarDet.Close()
                End Select
                ' The reload and broadcast are skipped when a table update set a ResultError.
                If objReturn.iRetCode = eNumRetCode.ResultOK Then
                    ' Keyboards are reloaded only in sales mode. A quick-service key reloads both
                    ' the quick-service keyboard and the main keyboard, and the main keyboard
                    ' keeps its current level and page.
                    If CurrentMode = EngineEnums.eMode.eSalesMode Then
                        Select Case objKey.KeyBoardType
                            Case CustomControl.KeyboardControl.cButton.eKeyBoardType.NumericKeyBoard
                                SafeInitMainKeyboard(MainKeyboard.KeyboardLevel, True, False, False, objTrans, MainKeyboard.CurrentPage)
                            Case CustomControl.KeyboardControl.cButton.eKeyBoardType.QuickServiceKeyboard
                                SafeInitQuickServiceKeyboard()
                                SafeInitMainKeyboard(MainKeyboard.KeyboardLevel, True, False, False, objTrans, MainKeyboard.CurrentPage)
                            Case CustomControl.KeyboardControl.cButton.eKeyBoardType.FunctionKey
                                SafeInitFunctionBar(objKey.KeyboardNo, True, objTrans, False)
                        End Select
                    End If
                    ' eKeyProgNo is non-zero only after a successful Update, so only a change that
                    ' was actually written is sent. The web call receives the key position, the
                    ' new and old PLU numbers, and the business date.
                    If eKeyProgNo <> 0 Then
                        ' Send the Keyboard To Other ECRs - chart #2328
                        SendData(objKey.KeyboardNo, eKeyProgNo)

                        ' Send WebOrders Info For Allocate Plu - Order Genie
                        Dim objAllocatePLUSend As cWebOrdersAPI.cSendAllocatePLU
                        objAllocatePLUSend = New cWebOrdersAPI.cSendAllocatePLU
                        objAllocatePLUSend.SendAllocatePLU(gblOptions.cThisECR, gblOptions.szAppPath, GetOption.CompanyCode, GetOption.LocationCode, GetOption.WebServiceUserName, GetOption.WebServicePassword, _
                                                           objKey.KeyboardNo, objKey.PageNo, objKey.Row, objKey.Col, objPluRec.Description, lGetPluNo, lOldPluNo, gblOptions.cThisECR.BusinessDate, gblOptions.InstanceGUID)
                    End If
                End If
            End If
        End If

        AllocatePlu = objReturn
    End Function

    ''' <summary>
    ''' A negative lPluNo means a new PLU is being created. Its number is taken from the barcode
    ''' when that is numeric and not yet used; otherwise the next free number is used. The edit
    ''' form's sections are controlled by objFlags. On OK the barcode is linked, the key text may be
    ''' rewritten, the keyboards are refreshed and the PLU is broadcast. The method always returns
    ''' True, whether the form was cancelled or not.
    ''' </summary>
    Private Function EditPlu(ByVal lPluNo As Long, ByRef objKey As CustomControl.KeyboardControl.cButton, _
                                 ByVal szBarCode As String, ByVal objFlags As cEditPluFlags, _
                                 ByVal objFromKeyboard As CustomControl.KeyboardControl, _
                                 ByRef objTrans As cTransaction) As Boolean
        Dim objEditPlu As New frmEditPluFromMainKeyboard
        objEditPlu.StartPosition = FormStartPosition.CenterParent
        If lPluNo < 0 Then
            Dim lNewPluNo As Long
            lNewPluNo = 0
            Dim objPlu As New cPlu
            ' Example: barcode "12345" with no PLU 12345 in the table creates PLU 12345. If that
            ' PLU exists, if the query fails, or if the conversion gives 0 or less, the number
            ' falls through to NextNo.
            If szBarCode.Length > 0 Then
                lNewPluNo = StringToLong(szBarCode)
                If lNewPluNo > 0 Then
                    If objPlu.Open("Select PluNo From " & objPlu.TableName & _
                                 " Where PluNo=" & lNewPluNo, True) = True Then
                        If objPlu.EOF = False Then
                            ' Already A Table With The PLU No Preferred - So 
                            ' Go Find A New One
                            lNewPluNo = 0
                        End If
                    Else
                        lNewPluNo = 0
                    End If
                    objPlu.Close()
                End If
            End If
            If lNewPluNo < 1 Then
                lNewPluNo = objPlu.NextNo("PluNo", String.Empty)
            End If
            ' If NextNo also gives no positive number, lPluNo stays negative and is passed to
            ' LoadRecord unchanged.
            If lNewPluNo > 0 Then
                lPluNo = lNewPluNo
            End If
        End If

        objEditPlu.LoadRecord(lPluNo, String.Empty)
        ' With objFlags Nothing, none of these section settings are applied and the form keeps its
        ' own defaults.
        If objFlags Is Nothing = False Then
            objEditPlu.ShowPrices(objFlags.GetFlag(cEditPluFlags.Flags.Prices))
            objEditPlu.ShowPluStock(objFlags.GetFlag(cEditPluFlags.Flags.PLUStock))
            objEditPlu.ShowCondiments(objFlags.GetFlag(cEditPluFlags.Flags.Condiments))
            objEditPlu.DisableEditDescription(objFlags.GetFlag(cEditPluFlags.Flags.DisableDescription))
            objEditPlu.DisableEditKPDescription(objFlags.GetFlag(cEditPluFlags.Flags.DisableKitchenPrinter))
            objEditPlu.ShowEditKeyboardDescription(objFlags.GetFlag(cEditPluFlags.Flags.DisableKeyboardDesc))
        End If
        ' The sales-group section is shown only when the edit came from a scanned barcode.
        If szBarCode.Length > 0 Then
            objEditPlu.ShowSalesGroup(True)
        Else
            objEditPlu.ShowSalesGroup(False)
        End If
        ' The keyboard text is pre-filled only when both a key and flags are given. The comparison
        ' after OK relies on this starting value.
        If objKey Is Nothing = False AndAlso Not objFlags Is Nothing Then
            objEditPlu.KeyboardText = objKey.KeyText
        End If
        objEditPlu.ShowDialog(m_ObjBaseForm)
        If objEditPlu.DialogResult = Windows.Forms.DialogResult.OK Then
            ' The barcode is linked only after the form returns OK. The Find call prevents a
            ' duplicate PLU/barcode row, and single quotes are doubled to keep the SQL literal
            ' intact.
            If szBarCode.Length > 0 Then
                Dim objBarcode As cBarcodes
                objBarcode = New cBarcodes
                If objBarcode.Find("PluNo  = " & lPluNo & " AND Barcode = '" & szBarCode.Replace("'", "''") & "'", False) = False Then
                    objBarcode.AddNew()
                    objBarcode.SetFields("PluNo", lPluNo)
                    objBarcode.SetFields("Barcode", szBarCode)
                    objBarcode.Update()
                End If
                objBarcode.Close()
            End If

            ' A keyboard refresh is needed when the key shows the item description, which the edit
            ' may have changed, or when the key text is rewritten below.
            Dim blnUseItemDescription As Boolean = False
            Dim szPreviousKeyText As String = ""
            If objKey IsNot Nothing Then
                If objKey.UseItemDescription Then
                    blnUseItemDescription = True
                End If
                szPreviousKeyText = objKey.KeyText
            End If

            ' The key's own text is rewritten only when the DisableKeyboardDesc flag is set and
            ' the text in the form differs from the key's previous text.
            If objFlags IsNot Nothing _
            AndAlso objKey IsNot Nothing _
            AndAlso objFlags.GetFlag(cEditPluFlags.Flags.DisableKeyboardDesc) = True _
            AndAlso (szPreviousKeyText <> objEditPlu.KeyboardText) Then

                ' The level of the originating keyboard, falling back to the main keyboard's
                ' level, is used both as the keyboard number in Find and as the offset sent to
                ' other ECRs.
                Dim ilevel As Long = MainKeyboard.KeyboardLevel
                If objFromKeyboard IsNot Nothing Then
                    ilevel = objFromKeyboard.KeyboardLevel
                End If

                ' The table is chosen by the ECR's POS mode, not by the key's keyboard type as in
                ' AllocatePlu. The change is sent straight through frmSendProgram, so the extra
                ' send in SendData does not happen here.
                If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.QuickService Then
                    Dim objQuickServiceKeyboardDet As New cQuickServiceKeyboardDet
                    If objQuickServiceKeyboardDet.Find(ilevel, objKey.PageNo, objKey.Col, objKey.Row, False) Then
                        If objQuickServiceKeyboardDet.EOF = False Then
                            objQuickServiceKeyboardDet.Edit()
                            objQuickServiceKeyboardDet.SetFields("KeyText", objEditPlu.KeyboardText)
                            objQuickServiceKeyboardDet.Update()
                        End If
                    End If
                    objQuickServiceKeyboardDet.Close()
                    ' Send Quick Service Keyboard To Other ECRs
                    ' chart #2328
                    Dim DoSend As frmSendProgram = New frmSendProgram(ilevel, cProgramItems.enumProgramOptions.QuickServiceKeys)
                    DoSend.Start()
                    DoSend.Dispose()

                Else
                    Dim objKeyboardDet As New cKeyboardDet
                    If objKeyboardDet.Find(ilevel, objKey.PageNo, objKey.Col, objKey.Row, False) Then
                        If objKeyboardDet.EOF = False Then
                            objKeyboardDet.Edit()
                            objKeyboardDet.SetFields("KeyText", objEditPlu.KeyboardText)
                            objKeyboardDet.Update()
                        End If
                    End If
                    objKeyboardDet.Close()
                    ' Send Keyboard To Other ECR's 
                    ' chart #2328
                    Dim DoSend As frmSendProgram = New frmSendProgram(ilevel, cProgramItems.enumProgramOptions.Keys)
                    DoSend.Start()
                    DoSend.Dispose()
                End If
                blnUseItemDescription = True
            End If

            ' The main keyboard is reloaded at its current level and page only in sales mode;
            ' quick-service terminals also reload the quick-service keyboard.
            If blnUseItemDescription Then
                If CurrentMode = EngineEnums.eMode.eSalesMode Then
                    SafeInitMainKeyboard(MainKeyboard.KeyboardLevel, True, False, False, objTrans, MainKeyboard.CurrentPage)

                    If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.QuickService Then
                        SafeInitQuickServiceKeyboard()
                    End If
                End If
            End If

            ' The PLU is broadcast on every OK, even when only the barcode link changed.
            SendData(lPluNo, cProgramItems.enumProgramOptions.PLU)
        End If
        ' The form is disposed whether it was confirmed or cancelled.
        objEditPlu.Dispose()
        objEditPlu = Nothing
        EditPlu = True
    End Function
    ''' <summary>
    ''' Sends one program item to other ECRs through frmSendProgram, then passes a one-entry
    ''' Hashtable mapping the program option to itself to HandleOrderGenieSend, so both sends happen
    ''' for every call.
    ''' </summary>
    Private Sub SendData(ByVal lOffset As Long, ByVal eProgNo As cProgramItems.enumProgramOptions)
        Dim DoSend As frmSendProgram = New frmSendProgram(lOffset, eProgNo)
        DoSend.Start()
        DoSend.Dispose()
        ' Order Genie Transfer
        Dim dctReprogrammedItems As Hashtable = New Hashtable()
        dctReprogrammedItems.Add(eProgNo, eProgNo)
        HandleOrderGenieSend(dctReprogrammedItems, True)
    End Sub
    ''' <summary>
    ''' Collects the PLU numbers whose allergens apply: the active condiment's main item, the
    ''' condiments already attached to it, and the PLU itself. It reads allergens for all of these,
    ''' but dietary suitability and web nutrition for the PLU only. It then shows frmPluNotes or
    ''' returns a ResultError explaining why nothing could be shown.
    ''' </summary>
    Private Function ShowNutrition(ByVal objPluRec As EposDatabase.cPluRec, ByVal objFlags As EposDatabase.FunctionFlags.cNutritionInfo, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objTrans As EposDatabase.cTransaction) As KEYRETURN_STRUCT

        Dim objReturn As New KEYRETURN_STRUCT
        objReturn.szText = String.Empty
        objReturn.iRetCode = eNumRetCode.ResultOK

        If objPluRec Is Nothing = False Then

            Dim arrIDs As New ArrayList
            ' Add Condiment if applicable
            If objTrans Is Nothing = False AndAlso objTrans.ActiveCondiment Is Nothing = False Then
                If objTrans.ActiveCondiment.MainPluKey.Length > 0 Then
                    Dim objMainCondimentItem As cTransItem
                    objMainCondimentItem = objTrans.FindItem(objTrans.ActiveCondiment.MainPluKey)
                    If objMainCondimentItem Is Nothing = False Then
                        arrIDs.Add(objMainCondimentItem.Offset)   ' need to add allergen information to the condiment plu as well as the PLU
                    End If
                    ' ADD Condiment Items
                    Dim arr As ArrayList = objTrans.GetCondiments(objTrans.ActiveCondiment.MainPluKey)
                    Dim objCondiment As cTransItem
                    For Each objCondiment In arr
                        arrIDs.Add(objCondiment.Offset)
                    Next
                End If
            End If

            ' The PLU itself is always last, so the list is never empty when the query runs.
            arrIDs.Add(objPluRec.m_lPluNo)

            ' Builds one placeholder per id in order, matched to arrIDs.ToArray(). For example,
            ' three ids give "@p0,@p1,@p2".
            Dim szPluList As String = String.Empty
            For iID As Integer = 0 To arrIDs.Count - 1
                If szPluList.Length > 0 Then szPluList &= ","
                szPluList &= "@p" & iID
            Next

            ' Get PLU info
            Dim objEposDataImport As cEPOSDataImportRequests = New cEPOSDataImportRequests(GetOption.CompanyCode, GetOption.LocationCode, gblOptions.cThisECR, gblOptions.szAppPath, GetOption.WebServiceUserName, GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
            ' The nutrition web call is made only for the PLU itself, not for the
            ' condiment-related ids.
            Dim objNutrtionRecs As SoapApis.EposDataImport.cGetNutritionResult = objEposDataImport.GetNutrition(GetOption.CompanyCode, GetOption.LocationCode, gblOptions.cThisECR.EcrNo, GetOption.WebServiceUserName, GetOption.WebServicePassword, objPluRec.m_lPluNo)

            Dim arrAllergensPresent As New ArrayList
            ' The full id-to-description maps are loaded first and used to turn link rows into
            ' names. The present lists keep each description once, in the order it was first met.
            Dim hshAllergenId_Description As New Generic.Dictionary(Of Long, String)
            Dim arrDieataryPresent As New ArrayList
            Dim hshDieataryId_Description As New Generic.Dictionary(Of Long, String)

            Dim objAllergens As New cAllergens
            If objAllergens.Open("SELECT Description, Offset FROM Allergens", True) = True Then
                Do While objAllergens.EOF = False
                    hshAllergenId_Description.Add(objAllergens.LongValue("Offset"), objAllergens.StringValue("Description"))
                    objAllergens.MoveNext()
                Loop
            End If
            objAllergens.Close()

            Dim objPLUAllergens As New cPLUAllergens

            ' Each matching row adds its Offset allergen and, when positive, its LinkedAllergen.
            ' An allergen shared by several PLUs appears only once, because the Contains check
            ' compares descriptions.
            If objPLUAllergens.Open("SELECT Offset, LinkedAllergen FROM PLUAllergens WHERE (PLU IN (" & szPluList & ") ) AND (IsAllergenPresent = 'Yes')", True, arrIDs.ToArray()) = True Then
                Dim lAllergenID As Long
                Do While objPLUAllergens.EOF = False
                    lAllergenID = objPLUAllergens.LongValue("Offset")
                    If arrAllergensPresent.Contains(hshAllergenId_Description(lAllergenID)) = False Then
                        arrAllergensPresent.Add(hshAllergenId_Description(lAllergenID))
                    End If

                    lAllergenID = objPLUAllergens.LongValue("LinkedAllergen")
                    If lAllergenID > 0 Then
                        If arrAllergensPresent.Contains(hshAllergenId_Description(lAllergenID)) = False Then
                            arrAllergensPresent.Add(hshAllergenId_Description(lAllergenID))
                        End If
                    End If
                    objPLUAllergens.MoveNext()
                Loop
            End If
            objPLUAllergens.Close()


            Dim objDietarySuitability As New cDietarySuitability
            If objDietarySuitability.Open("SELECT Description, Offset FROM DietarySuitability", True) = True Then
                Do While objDietarySuitability.EOF = False
                    hshDieataryId_Description.Add(objDietarySuitability.LongValue("Offset"), objDietarySuitability.StringValue("Description"))
                    objDietarySuitability.MoveNext()
                Loop
            End If
            objDietarySuitability.Close()

            Dim objPLUDietarySuitability As New cPLUDietarySuitability
            ' Dietary rows are read for the main PLU only and are filtered with
            ' IsDietarySuitabilityPresent=1, unlike the 'Yes' text used for allergens.
            If objPLUDietarySuitability.Open("SELECT Offset FROM PLUDietarySuitability WHERE (PLU=" & objPluRec.m_lPluNo & " ) AND (IsDietarySuitabilityPresent=1)", True) = True Then
                Dim lDieataryID As Long
                Do While objPLUDietarySuitability.EOF = False
                    lDieataryID = objPLUDietarySuitability.LongValue("Offset")
                    If arrDieataryPresent.Contains(hshDieataryId_Description(lDieataryID)) = False Then
                        arrDieataryPresent.Add(hshDieataryId_Description(lDieataryID))
                    End If
                    objPLUDietarySuitability.MoveNext()
                Loop
            End If
            objPLUDietarySuitability.Close()

            ' A Nothing result gives the unavailable warning with no title. A service error
            ' returns the service's message, titled with the PLU. A result with all five nutrition
            ' arrays Nothing and no allergens or dietary entries returns "No Nutrition Information
            ' Configured". Anything else opens the notes dialog, which closes itself after the
            ' dialog timeout.
            If objNutrtionRecs Is Nothing = False Then
                If objNutrtionRecs.m_bError = False Then
                    ' chart #3573 - no nutrition information returned
                    ' if allergens or dietary present - treat as if something has been set
                    ' chart #3661
                    If objNutrtionRecs.m_arrBreakDownRecs Is Nothing AndAlso objNutrtionRecs.m_arrNutRecs Is Nothing AndAlso objNutrtionRecs.m_arrProductNutritionRec Is Nothing AndAlso objNutrtionRecs.m_arrRecs Is Nothing AndAlso objNutrtionRecs.m_arrPLUNutritionRec Is Nothing _
                    AndAlso arrAllergensPresent.Count = 0 AndAlso arrDieataryPresent.Count = 0 Then

                        objReturn.szText = "No Nutrition Information Configured For This PLU"
                        objReturn.szMsgBoxTitleText = objPluRec.DescriptionWithNumber
                        objReturn.iRetCode = eNumRetCode.ResultError

                    Else
                        ' load record
                        Dim frmPluNote As New frmPluNotes(False, objCurrentClerk, False) With {.AutoCloseTimeOut = GetOption.DialogTimeoutSeconds}
                        frmPluNote.LoadNutrition(objNutrtionRecs, objFlags, arrAllergensPresent, arrDieataryPresent)
                        frmPluNote.ShowDialog(m_ObjBaseForm)
                        frmPluNote.Dispose()
                    End If

                Else
                    objReturn.szText = objNutrtionRecs.m_szError
                    objReturn.szMsgBoxTitleText = objPluRec.DescriptionWithNumber
                    objReturn.iRetCode = eNumRetCode.ResultError
                End If
            Else
                Dim str As String = "Warning - Allergen information is currently unavailable, please revert to manual processes"
                objReturn.szText = str
                objReturn.iRetCode = eNumRetCode.ResultError
            End If

            ' The import requester is disposed after every web-result branch, including the error
            ' branches.
            objEposDataImport.Dispose()
            objEposDataImport = Nothing
        Else
            ' A Nothing PLU skips all database and web work and returns the translated "No PLU
            ' Record" error.
            objReturn.szText = cUsrTxt.Txt("No PLU Record")
            objReturn.iRetCode = eNumRetCode.ResultError
        End If
        Return objReturn

    End Function

End Class
