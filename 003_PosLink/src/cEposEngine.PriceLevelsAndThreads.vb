' Turns barcode scans and card swipes into sales or media actions and works out which price level
' is in force. It also refreshes the look of the menu pads on the UI thread and signals background
' threads to stop. SellBarCode finds a barcode record in one of three ways: by partial search with
' a pick list, by the full code, or by a zero-padded prefix for barcodes that carry a price or
' weight. MakePrice turns that embedded value into a price and weight, using the PLU's price at
' the level ThisPriceLevel picks. SellBarCode then builds a PLU key and passes it to
' PLU_Keyaction. ThisPriceLevel, GetTimedPriceLevel and UpdatePriceLevelStatus share one fallback
' order: transaction level, then timed event, then terminal default, then 1.
Imports System.Data.SqlClient
Imports System.Threading
Imports EposDatabase
Imports CustomControl

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Thread Variables"

#End Region

    ''' <summary>
    ''' Fires the media key for a swiped card, but only when a clerk is logged on both globally and
    ''' in objCurrentClerk, and the card rule's offset string is not empty; otherwise it returns
    ''' silently. Gift, voucher and iVend media can be refused outside the payment screen when
    ''' MustBeInPayModeToFireGiftCards is set. Every error popup is suppressed when bUnattended is
    ''' True, so an unattended caller gets no feedback from this method.
    ''' </summary>
    Private Sub TriggerGiftCardMediaFromSwipe(ByRef objJournal As CustomJournal, _
                                              ByRef objFromKeyboard As KeyboardControl, _
                                              ByRef objTrans As cTransaction, _
                                              ByVal bManualValueEntry As Boolean, _
                                              ByVal dMediaValue As Double, _
                                              ByRef objCurrentClerk As cClerkRec, _
                                              ByVal objMagRules As cMagCardConfig, _
                                              ByVal eMediaType As cMediaRec.eNumMediaTypes, _
                                              ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                              ByRef objRearForm As frmRearScreen, _
                                              ByVal bUnattended As Boolean, _
                                              ByVal objRearDisplay As cRearDisplay, _
                                              ByRef objSalesBroadcast As cSalesBroadcast, _
                                              ByRef objCCTVDevice As cCCTVDevice, _
                                              ByVal eSwipeType As cKeyboardWedge.ReaderTypes)


        ' ** Trigger the correct starting Media for this Gift Card **
        ' If no Starting Media Set then we must get the Swipe Offset Number - this is the Chars from the Start of the String on the Card

        If isLoggedOn() = True AndAlso objCurrentClerk IsNot Nothing AndAlso objCurrentClerk.ClerkID > 0 Then

            ' OffsetString is the text cut from the card data by the mag card rule; all later
            ' steps work on this string.
            Dim szTriggerAmount As String = objMagRules.OffsetString

            If szTriggerAmount.Length > 0 Then

                Dim bProcess As Boolean = True
                Dim bIsGiftCard As Boolean = False
                Dim bTriggerAmount As Boolean = True

                ' bIsGiftCard drives the payment-mode check, and bTriggerAmount decides whether
                ' only leading digits are used; types not listed keep bTriggerAmount True and
                ' bIsGiftCard False.
                Select Case eMediaType

                    Case cMediaRec.eNumMediaTypes.GiftCard
                        bIsGiftCard = True
                    Case cMediaRec.eNumMediaTypes.VoucherCard
                        bIsGiftCard = True
                    Case cMediaRec.eNumMediaTypes.iVend
                        bIsGiftCard = True
                    Case cMediaRec.eNumMediaTypes.AlcoholAge
                        bTriggerAmount = False
                    Case cMediaRec.eNumMediaTypes.Discount
                        bTriggerAmount = False
                    Case cMediaRec.eNumMediaTypes.RewardPoints
                        bTriggerAmount = False
                    Case Else
                        bIsGiftCard = False
                End Select

                ' The payment-mode rule applies only to the three gift-card-like media types;
                ' AlcoholAge, Discount, RewardPoints and other types are never blocked here.
                If bIsGiftCard = True Then
                    ' Gift Card Mag Swipes ***CAN*** Only be used in Payment Mode
                    If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.MustBeInPayModeToFireGiftCards) = True Then
                        If CurrentMode <> EngineEnums.eMode.ePaymentScreen Then
                            bProcess = False
                        End If
                    End If
                End If

                If bProcess = True Then

                    Dim szMediaTriggerString As String = String.Empty
                    Dim objMedia As cMediaRec

                    ' For amount-triggering media the trigger string is the run of leading digits,
                    ' e.g. "2500AB" gives "2500" and "A250" gives an empty string, because the
                    ' loop stops at the first non-digit.
                    If bTriggerAmount = True Then

                        ' ** If the String is a Number then it is the ACTAUL Voucher Amount **

                        For Each szChar As Char In szTriggerAmount
                            If cUtilities.isNumber(szChar) <> True Then Exit For
                            szMediaTriggerString &= szChar
                        Next

                    Else
                        ' Else just use the String from the Offset
                        szMediaTriggerString = szTriggerAmount
                    End If

                    ' The media record is looked up by type, so the first media of that type found
                    ' by FindMediaType is the one that fires.
                    objMedia = (New cMedia).FindMediaType(eMediaType)

                    If objMedia IsNot Nothing Then

                        Dim objResult As KEYRETURN_STRUCT

                        ' Passes the card value, trigger string, swipe reader type and
                        ' manual-entry flag through to the normal media button path, with the
                        ' GamesHouse voucher system and this terminal's ECR record.
                        objResult = HandleMediaButton(objJournal, objTrans, objMedia.m_lMediaNo, objFromKeyboard, _
                                 dMediaValue, False, szMediaTriggerString, eSwipeType, False, _
                                  bManualValueEntry, objCurrentClerk, objKeyEventArgs, _
                                  objRearForm, bUnattended, _
                                  False, objRearDisplay, objSalesBroadcast, objCCTVDevice, FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.GamesHouse, String.Empty, gblOptions.cThisECR)

                        ' Only an error result that carries text is shown; an error with empty
                        ' text is dropped without a message.
                        If objResult.iRetCode = EngineEnums.eNumRetCode.ResultError AndAlso objResult.szText.Length > 0 Then

                            Dim szMessageBoxTitle As String = objResult.szMsgBoxTitleText

                            ' A missing or empty title falls back to the translated "Error".
                            If szMessageBoxTitle Is Nothing Then szMessageBoxTitle = String.Empty

                            If szMessageBoxTitle.Length = 0 Then szMessageBoxTitle = cUsrTxt.Txt("Error")

                            If bUnattended = False Then SafeShowMsgBox( _
                                        szMessageBoxTitle, _
                                        objResult.szText, _
                                        30, _
                                        cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)

                        End If

                    Else

                        ' Reached when no media of the swiped type is set up; the type name is put
                        ' into the message.
                        If bUnattended = False Then SafeShowMsgBox( _
                                    cUsrTxt.Txt("Error"), _
                                    cUsrTxt.Txt("No #1 Media Found", cMediaRec.TypeString(eMediaType)), _
                                    30, _
                               cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)

                    End If

                Else

                    ' Reached only when a gift-card-type swipe was refused because the terminal is
                    ' not on the payment screen.
                    If bUnattended = False Then SafeShowMsgBox( _
                                cUsrTxt.Txt("Error"), _
                                cUsrTxt.Txt("Gift Card Redeem Only Allowed In Payment Mode"), _
                                30, _
                                cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, _
                                frmPopupBase.eButtonSelected.eButton1)

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' True only when the clerk security object exists and the global current clerk has an ID above
    ''' zero; an ID of 0 counts as logged off.
    ''' </summary>
    Public Function isLoggedOn() As Boolean
        If gblOptions.objClerkSecurity IsNot Nothing AndAlso gblOptions.objCurrentClerk IsNot Nothing AndAlso gblOptions.objCurrentClerk.ClerkID > 0 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Picks the price level in order: the transaction's own level, or the timed-event level when
    ''' there is no transaction, then the terminal default, then 1. For example, with a transaction
    ''' at level 0 and a terminal default of 3 the result is 3, and with a default of 0 it is 1. A
    ''' transaction whose level is below 1 skips the timed-event check and goes straight to the
    ''' terminal default.
    ''' </summary>
    Private Function ThisPriceLevel(ByVal objTrans As cTransaction, ByVal objThisEcr As cECRRec) As Integer
        ThisPriceLevel = 0
        If objTrans Is Nothing = False Then
            ThisPriceLevel = objTrans.PriceLevel
        Else
            ' ** see if we're outside a Transaction **
            Dim objPriceLevel As cPriceLevelsRec
            objPriceLevel = GetTimedPriceLevel()
            If objPriceLevel IsNot Nothing Then
                ThisPriceLevel = objPriceLevel.m_PriceLevelNo
            End If
        End If
        If ThisPriceLevel < 1 AndAlso objThisEcr IsNot Nothing Then
            ThisPriceLevel = objThisEcr.DefaultPriceLevel
        End If
        If ThisPriceLevel < 1 Then
            ThisPriceLevel = 1
        End If
    End Function

    ''' <summary>
    ''' Turns a value taken from a barcode into a price and weight for selling. dPrice starts as the
    ''' embedded value, and the PLU's unit price at the current level for a quantity of 1 is used as
    ''' dCost. If objPluRec arrives as Nothing it is filled from the cache and handed back to the
    ''' caller through ByRef. iPriceLevelUsed reports which level the unit price came from. Nothing
    ''' is changed when the PLU cannot be found.
    ''' </summary>
    Private Sub MakePrice(ByRef objTrans As cTransaction, ByVal objRes As cBarcodes.cPriceFromBarCodeResult, _
                ByRef dPrice As Decimal, ByRef dWeight As Double, ByRef bWeightOverride As Boolean, _
                ByRef objPluRec As cPluRec, ByVal lPluNo As Long, ByRef bPriceOverride As Boolean, ByRef iPriceLevelUsed As Integer)
        'Moved common code to a function that is also called from the other instance.
        dPrice = objRes.m_dPrice
        Dim objPLU As New cPlu
        If objPluRec Is Nothing Then
            objPluRec = objPLU.FindCache(lPluNo)
        End If
        If objPluRec IsNot Nothing Then
            '** get cost **
            Dim dCost As Double
            Dim objPData As cGetPluValueResult = GetPluValue(objTrans, ThisPriceLevel(objTrans, gblOptions.cThisECR), objPluRec, 1)
            dCost = objPData.m_dPrice
            iPriceLevelUsed = objPData.m_iPriceLevelUsed
            Select Case cGlobalOptions.GetOption.EmbeddedBarCodeType
                ' Embedded price: the weight is the embedded price divided by the unit price,
                ' rounded to 4 places, e.g. 3.75 at 2.50 per unit gives a weight of 1.5 while
                ' dPrice stays 3.75.
                Case cOptionsRec.eEmbeddedBarCodeType.Price
                    If dCost <> 0 Then
                        dWeight = dPrice / dCost
                        dWeight = Math.Round(dWeight, 4)
                        bWeightOverride = True
                    Else
                        ' With a zero unit price and zero-price sales not allowed, the price
                        ' override flag is raised and dPrice keeps the embedded value.
                        If objPluRec.m_bAllowZeroPriceSale = False Then
                            dCost = dPrice
                            bPriceOverride = True
                        End If
                    End If
                ' Embedded weight: the embedded value becomes the weight and dPrice is replaced by
                ' the unit price, e.g. 0.750 at 4.00 gives weight 0.75 and price 4.00.
                Case cOptionsRec.eEmbeddedBarCodeType.Weight
                    If dCost <> 0 Then
                        dWeight = dPrice
                        dWeight = Math.Round(dWeight, 4)
                        dPrice = dCost
                        bWeightOverride = True
                    Else
                        ' With a zero unit price, dPrice keeps the value read from the barcode and
                        ' only the price override flag is raised.
                        If objPluRec.m_bAllowZeroPriceSale = False Then
                            bPriceOverride = True
                        End If
                    End If
                ' Any other embedded type is treated the same as an embedded price.
                Case Else
                    If dCost <> 0 Then
                        dWeight = dPrice / dCost
                        dWeight = Math.Round(dWeight, 4)
                        bWeightOverride = True
                    Else
                        If objPluRec.m_bAllowZeroPriceSale = False Then
                            dCost = dPrice
                            bPriceOverride = True
                        End If
                    End If
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Sells the PLU behind a scanned barcode and returns the key result, which starts as ResultOK
    ''' with empty text. The lookup order is: partial search (when asked), the full barcode, then
    ''' the zero-padded prefix with its embedded price or weight. When BarcodeIsPluNumber is set and
    ''' no barcode record was found, it falls back to the PLU's own barcode field. A code that is
    ''' not found still returns ResultOK; the only feedback is the not-found prompt.
    ''' </summary>
    Public Function SellBarCode(ByRef objJournal As CustomJournal, ByRef objFromKeyboard As KeyboardControl, _
                               ByRef objTrans As cTransaction, _
                               ByVal szBarCode As String, _
                               ByVal dQty As Double, ByVal bFromMacro As Boolean, _
                               ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                               ByRef objRearForm As frmRearScreen, _
                               ByVal bUnattended As Boolean, _
                               ByRef objCurrentClerk As cClerkRec, _
                               ByRef objRearDisplay As cRearDisplay, _
                               ByRef objSalesBroadcast As cSalesBroadcast, _
                               ByRef objCCTVDevice As cCCTVDevice, _
                               ByVal bPartialSearch As Boolean) As KEYRETURN_STRUCT

        'Used when a barcode has been scanned.

        Dim objBarcodes As New cBarcodes
        Dim objPlu As New cPlu
        Dim objBarCodeRec As cBarcodeRec = Nothing
        Dim objPluRec As cPluRec = Nothing
        Dim objKey As KeyboardControl.cButton = Nothing

        Dim objKeyReturn As New KEYRETURN_STRUCT
        With objKeyReturn
            .szText = String.Empty
            .iRetCode = EngineEnums.eNumRetCode.ResultOK
        End With

        Dim szEmbeddedPATBarcode As String = String.Empty
        Dim dPrice As Decimal = 0
        Dim bPriceOverride As Boolean = False
        Dim iPriceLevelUsed As Integer = 0
        Dim dWeight As Decimal = 0
        Dim bWeightOverride As Boolean = False

        '** Look for embedded price/weight in barcode first. **
        Dim iBarCodePriceAtPosition As Integer = cGlobalOptions.GetOption.BarcodePriceAtPosition
        ' The prefix keeps the characters before the price position and pads with zeros to the
        ' full length, e.g. position 8 on a 13-character code keeps 7 characters and adds 6 zeros.
        ' There is no prefix when the position is 0 or beyond the end of the code.
        If iBarCodePriceAtPosition > 0 AndAlso szBarCode.Length >= iBarCodePriceAtPosition Then
            szEmbeddedPATBarcode = Mid(szBarCode, 1, iBarCodePriceAtPosition - 1)
            szEmbeddedPATBarcode = szEmbeddedPATBarcode.PadRight(szBarCode.Length, "0")
        End If

        ' Partial search takes a single match directly. Several matches bring up a pick list when
        ' attended, and an error when unattended. With no match, it falls through to the exact
        ' lookups below.
        If bPartialSearch = True Then
            '** find all barcodes starting with this code **
            Dim arrBarcodes As ArrayList = objBarcodes.FindBarCodes(szBarCode)
            If arrBarcodes IsNot Nothing AndAlso arrBarcodes.Count > 0 Then
                If arrBarcodes.Count = 1 Then
                    objBarCodeRec = arrBarcodes.Item(0)
                ElseIf bUnattended = False Then

                    '** display the PLU found for diplay and selection **

                    Dim objNewList As New frmListSelection
                    ' The "X" strings in the column setup size the columns; the third argument is
                    ' the header text.
                    objNewList.Title = cUsrTxt.Txt("Select PLU")
                    objNewList.AddCol(1, "PLU NoXXX", "PLU No")
                    objNewList.AddCol(2, "XXXXXXXXXXXXXXXXXXXXXXXX", "Description")
                    objNewList.ShowHeaders = True
                    objNewList.ItemPadding(24)
                    For Each objBarCodeRecord As cBarcodeRec In arrBarcodes
                        objPluRec = objPlu.FindCache(objBarCodeRecord.m_lPluNo)

                        Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem

                        objItem.SetItem(1, 1, objBarCodeRecord.m_lPluNo)

                        If objPluRec IsNot Nothing Then
                            objItem.SetItem(2, 1, objPluRec.Description)
                        Else
                            objItem.SetItem(2, 1, String.Empty)
                        End If

                        ' Each row carries its barcode record as ItemData, so SelectedItem gives
                        ' back the record itself.
                        objItem.ItemData = objBarCodeRecord
                        objNewList.AddItem(objItem)
                    Next
                    ' Modal pick list owned by the base form; cancelling sets ResultError with
                    ' empty text, so nothing more happens.
                    objNewList.ShowDialog(m_ObjBaseForm)
                    If objNewList.DialogResult = DialogResult.OK Then
                        objBarCodeRec = objNewList.SelectedItem()
                    Else
                        objKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                    End If
                    objNewList.Dispose()
                    objNewList = Nothing
                Else
                    objKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                    objKeyReturn.szText = "Not Allowed Unattended"
                End If
            End If
        End If

        ' All later lookups are skipped after a cancelled or refused partial search.
        If objKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            If objBarCodeRec Is Nothing Then
                '** See if there is such barcode - try the whole barcode first **
                objBarCodeRec = objBarcodes.FindCache(szBarCode)
            End If
            ' The embedded-value prefix is tried only when the full code matched no barcode
            ' record.
            If objBarCodeRec Is Nothing AndAlso szEmbeddedPATBarcode.Length > 0 Then
                '** look for embedded Barcode numbers **
                objBarCodeRec = objBarcodes.FindCache(szEmbeddedPATBarcode)
                If objBarCodeRec IsNot Nothing Then
                    ' The price or weight is read from the full scanned code at the configured
                    ' position. MakePrice then fills dPrice, dWeight, the override flags and
                    ' objPluRec for the PLU_Keyaction call below.
                    Dim objRes As cBarcodes.cPriceFromBarCodeResult = cBarcodes.PriceFromBarCode(gblOptions.szAppPath, iBarCodePriceAtPosition, szBarCode, objBarCodeRec.m_lPluNo, cGlobalOptions.GetOption.EmbeddedBarCodeType)
                    MakePrice(objTrans, objRes, dPrice, dWeight, bWeightOverride, objPluRec, objBarCodeRec.m_lPluNo, bPriceOverride, iPriceLevelUsed)
                Else
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.eDebug, "Scanning For Barcode: " & szEmbeddedPATBarcode & " Failed Full Barcode Was: " & szBarCode)
                End If
            End If
            ' Not-found cases are only flagged here, so the prompt is shown once at the end
            ' whichever lookup path failed.
            Dim bShowErrorMessageAfterCheckingOtherSystems As Boolean = False
            If objBarCodeRec IsNot Nothing Then
                'Found a bar code
                objPluRec = objPlu.FindCache(objBarCodeRec.m_lPluNo)
                ' A barcode that points at a PLU missing from the cache is deleted from the
                ' barcode store, then treated as not found.
                If objPluRec Is Nothing Then
                    objBarcodes.DeleteBarCode(objBarCodeRec) 'Bar code no longer exists.
                    bShowErrorMessageAfterCheckingOtherSystems = True
                Else
                    If objPluRec.m_bDisabled = False Then
                        ' A 1x1 PLU button is built with KeyOffset set to the PLU number, so the
                        ' sale goes through the same path as a PLU key press. It carries the
                        ' quantity, the embedded price and weight, and the override flags, which
                        ' stay 0 and False when the code has no embedded value.
                        objKey = New KeyboardControl.cButton(Color.LightGray, 0, 0, 1, 1, KeyboardControl.cButton.eKeyBoardType.eGeneralKeypad)
                        objKey.KeyOffset = objBarCodeRec.m_lPluNo
                        objKey.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePlu
                        objKeyReturn = PLU_Keyaction(objJournal, objTrans, objKey, objFromKeyboard, dQty, False, False, bFromMacro, _
                                                                    dPrice, bPriceOverride, dWeight, bWeightOverride, _
                                                                    objKeyEventArgs, objRearForm, bUnattended, 0, objCurrentClerk, objRearDisplay, _
                                                                    objSalesBroadcast, objCCTVDevice, String.Empty, 0, 0, 0, 0)
                    Else
                        ' A disabled PLU gives an error showing its description and "Disabled",
                        ' and the function bar page is not reset.
                        With objKeyReturn
                            .iRetCode = EngineEnums.eNumRetCode.ResultError
                            .bResetFunctionBarPage = False
                            .szText = objPluRec.DescriptionWithNumber & vbCrLf & cUsrTxt.Txt("Disabled")
                        End With
                    End If

                End If
            ElseIf cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.BarcodeIsPluNumber) Then
                'Look for a PLU with this barcode.
                objPluRec = objPlu.FindCacheBarCode(szBarCode)
                ' With BarcodeIsPluNumber, the PLU's own barcode field is searched with the full
                ' code first, then with the padded prefix, which also goes through MakePrice.
                If objPluRec Is Nothing AndAlso szEmbeddedPATBarcode.Length > 0 Then
                    'Look using left hand digits.
                    objPluRec = objPlu.FindCacheBarCode(szEmbeddedPATBarcode)
                    If objPluRec IsNot Nothing Then
                        Dim objRes As cBarcodes.cPriceFromBarCodeResult = cBarcodes.PriceFromBarCode(gblOptions.szAppPath, iBarCodePriceAtPosition, szBarCode, objPluRec.m_lPluNo, cGlobalOptions.GetOption.EmbeddedBarCodeType)
                        MakePrice(objTrans, objRes, dPrice, dWeight, bWeightOverride, objPluRec, objPluRec.m_lPluNo, bPriceOverride, iPriceLevelUsed)
                    End If
                End If
                If objPluRec IsNot Nothing Then
                    If objPluRec.m_bDisabled = False Then
                        'Do as if a PLUxxxx code is pressed.
                        objKey = New KeyboardControl.cButton(Color.LightGray, 0, 0, 1, 1, KeyboardControl.cButton.eKeyBoardType.eGeneralKeypad)
                        objKey.KeyOffset = objPluRec.m_lPluNo
                        objKey.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePlu

                        objKeyReturn = PLU_Keyaction(objJournal, objTrans, objKey, objFromKeyboard, dQty, False, False, bFromMacro, _
                                                                    dPrice, bPriceOverride, dWeight, bWeightOverride, _
                                                                    objKeyEventArgs, objRearForm, bUnattended, 0, objCurrentClerk, objRearDisplay, _
                                                                    objSalesBroadcast, objCCTVDevice, String.Empty, 0, 0, 0, 0)
                    Else
                        With objKeyReturn
                            .iRetCode = EngineEnums.eNumRetCode.ResultError
                            .bResetFunctionBarPage = False
                            .szText = objPluRec.DescriptionWithNumber & vbCrLf & cUsrTxt.Txt("Disabled")
                        End With
                    End If
                Else
                    bShowErrorMessageAfterCheckingOtherSystems = True
                End If
            Else
                bShowErrorMessageAfterCheckingOtherSystems = True
            End If
            ' The not-found prompt offers a second button, which opens the PLU editor with -1, the
            ' scanned code and the current transaction.
            If bShowErrorMessageAfterCheckingOtherSystems = True Then
                If ShowBarCodeNotFound(cUsrTxt.Txt("PLU Barcode") & " " & szBarCode & " " & cUsrTxt.Txt("Not Found")) = frmPopupBase.eButtonSelected.eButton2 Then
                    Dim objEditPlu As KeyboardControl.cButton = Nothing
                    EditPlu(-1, objEditPlu, szBarCode, Nothing, Nothing, objTrans)
                End If
            End If
        End If

        Return objKeyReturn

    End Function

    ''' <summary>
    ''' Brings the menu pad's row count, theme, font and text colour in line with the terminal and
    ''' global options. A call from another thread is passed to the control's thread with Invoke,
    ''' and any exception from that is handed to DoAssert.
    ''' </summary>
    Private Sub InitMenuPad()

        If m_objMenuPad IsNot Nothing Then

            ' Invoke runs this same method again on the control's own thread, where InvokeRequired
            ' is False, so the else branch does the work.
            If m_objMenuPad.InvokeRequired Then

                Dim objDelegate As New DelegateInitMenuPad(AddressOf InitMenuPad)

                Try
                    m_objMenuPad.Invoke(objDelegate)
                Catch ex As Exception
                    DoAssert(ex)
                End Try

            Else

                ' bSafeEndInit records whether any setting changed; the buttons are redrawn only
                ' then, so repeat calls with nothing changed cost no redraw.
                Dim bSafeEndInit As Boolean = False

                If m_objMenuPad IsNot Nothing Then

                    bSafeEndInit = False

                    ' The menu pad always has 7 rows, whatever the options say.
                    If m_objMenuPad.Rows <> 7 Then
                        m_objMenuPad.Rows = 7
                        bSafeEndInit = True
                    End If

                    If m_objMenuPad.ButtonTheme <> gblOptions.cThisECR.ButtonTheme Then
                        m_objMenuPad.ButtonTheme = gblOptions.cThisECR.ButtonTheme
                        bSafeEndInit = True
                    End If

                    If m_objMenuPad.FontName <> cGlobalOptions.GetOption.DefaultFontName Then
                        m_objMenuPad.FontName = cGlobalOptions.GetOption.DefaultFontName
                        bSafeEndInit = True
                    End If

                    ' GetDefaultFontSize is called for both the compare and the assignment, so
                    ' both use the same current value.
                    If m_objMenuPad.FontSize <> GetDefaultFontSize() Then

                        m_objMenuPad.FontSize = GetDefaultFontSize()
                        bSafeEndInit = True

                    End If

                    If m_objMenuPad.FontStyle <> cGlobalOptions.GetOption.DefaultFontStyle Then
                        m_objMenuPad.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
                        bSafeEndInit = True
                    End If

                    If m_objMenuPad.ForeColor <> cGlobalOptions.GetOption.m_ButtonTextColour Then
                        m_objMenuPad.ForeColor = cGlobalOptions.GetOption.m_ButtonTextColour
                        bSafeEndInit = True
                    End If

                    If bSafeEndInit Then SafeShowMenuPadButtons()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same pattern as InitMenuPad for the newer menu control, which has no row count; buttons are
    ''' redrawn only when a setting changed.
    ''' </summary>
    Private Sub InitNewMenuPad()

        If m_objNewMenu IsNot Nothing Then

            ' Invoke runs this method again on the control's thread, so the settings are only
            ' changed there.
            If m_objNewMenu.InvokeRequired Then

                Dim objDelegate As New DelegateInitNewMenuPad(AddressOf InitNewMenuPad)

                Try
                    m_objNewMenu.Invoke(objDelegate)
                Catch ex As Exception
                    DoAssert(ex)
                End Try

            Else

                Dim bSafeEndInit As Boolean = False

                If m_objNewMenu IsNot Nothing Then

                    bSafeEndInit = False

                    If m_objNewMenu.KeyboardTheme <> gblOptions.cThisECR.ButtonTheme Then
                        m_objNewMenu.KeyboardTheme = gblOptions.cThisECR.ButtonTheme
                        bSafeEndInit = True
                    End If

                    If m_objNewMenu.DefaultFontName <> cGlobalOptions.GetOption.DefaultFontName Then
                        m_objNewMenu.DefaultFontName = cGlobalOptions.GetOption.DefaultFontName
                        bSafeEndInit = True
                    End If

                    If m_objNewMenu.DefaultFontSize <> GetDefaultFontSize() Then

                        m_objNewMenu.DefaultFontSize = GetDefaultFontSize()
                        bSafeEndInit = True

                    End If

                    If m_objNewMenu.DefaultFontStyle <> cGlobalOptions.GetOption.DefaultFontStyle Then
                        m_objNewMenu.DefaultFontStyle = cGlobalOptions.GetOption.DefaultFontStyle
                        bSafeEndInit = True
                    End If

                    If m_objNewMenu.DefaultFontColor <> cGlobalOptions.GetOption.m_ButtonTextColour Then
                        m_objNewMenu.DefaultFontColor = cGlobalOptions.GetOption.m_ButtonTextColour
                        bSafeEndInit = True
                    End If

                    If bSafeEndInit Then SafeShowNewMenuPadButtons()

                End If

            End If

        End If

    End Sub

#Region "Thread Properties"

    '** stop thread methods **

    Public Sub StopSendFailedVouchersThread()
        ' Only clears the running flag; the caller does not wait for the thread to end.
        m_bSendFailedWebVouchersThreadRunning = False
    End Sub

    Public Sub StopSendFailedHTTPThread()
        m_bSendFailedHttpRequestsRunning = False
    End Sub

    ''' <summary>
    ''' Asks each file sender that exists to stop its thread; senders still Nothing are skipped.
    ''' </summary>
    Public Sub StopFileSendThreads()

        If m_objThankQFileSender IsNot Nothing Then m_objThankQFileSender.StopThread()
        If m_objPlaytechNeonFileSender IsNot Nothing Then m_objPlaytechNeonFileSender.StopThread()
        If m_objAtreemoFileSender IsNot Nothing Then m_objAtreemoFileSender.StopThread()
        If m_objEagleEyeSender IsNot Nothing Then m_objEagleEyeSender.StopThread()

    End Sub

    ''' <summary>
    ''' Clears the running flag, then blocks the caller until the second posting thread ends or the
    ''' deadline passes.
    ''' </summary>
    Public Sub StopPostingThread2()

        m_bPostSales2ThreadRunning = False

        If m_objPostSalesThread2 IsNot Nothing Then

            ' The wait is capped at one minute, checking every 200 ms, so it gives up after about
            ' 300 checks even if the thread is still alive.
            Dim dtFinishTime As DateTime = DateTime.Now.AddMinutes(1)

            ' The wait ends once the thread has finished, whether it was running, sleeping or
            ' blocked when the stop was requested.
            While m_objPostSalesThread2.IsAlive

                System.Threading.Thread.Sleep(200)

                If DateTime.Now > dtFinishTime Then Exit While

            End While

        End If
    End Sub

    Public Sub StopPostingThread1()
        m_bPostSales1ThreadRunning = False
    End Sub

    Public Sub StopLiveStoreThread()
        m_bLiveStoreThreadRunning = False
    End Sub

    Public Sub StopFailedTrackDataThread()
        ' The check before clearing gives the same result as setting the flag to False directly.
        If m_bFailedTrackDataThreadRunning Then m_bFailedTrackDataThreadRunning = False
    End Sub

#End Region


    ''' <summary>
    ''' The price level a timed event sets now for this terminal's location: a selected level, or
    ''' the terminal default plus an offset. Nothing when no such event is on.
    ''' </summary>
    Private Function GetTimedPriceLevel() As cPriceLevelsRec
        Dim objThisEcr As cECRRec = gblOptions.cThisECR
        If objThisEcr Is Nothing Then Return Nothing

        Dim objTimedEvent As New cTimedEvent
        Dim iLevel As Integer = 0
        ' A SelectPriceLevel event gives its level directly in Offset1, and CInt rounds it to a
        ' whole number.
        Dim objEventRec As cTimedEventRec = objTimedEvent.InEvent(cTimedEventRec.eEventTypes.SelectPriceLevel, objThisEcr.EcrLocation, objThisEcr.BusinessDate)
        If objEventRec IsNot Nothing Then iLevel = CInt(objEventRec.m_Offset1)
        ' When both event types are active, SetPriceByDefault wins because it is checked second.
        ' Its level is the terminal default plus the offset, e.g. default 2 with offset 1 gives
        ' level 3.
        objEventRec = objTimedEvent.InEvent(cTimedEventRec.eEventTypes.SetPriceByDefault, objThisEcr.EcrLocation, objThisEcr.BusinessDate)
        If objEventRec IsNot Nothing Then iLevel = CInt(objThisEcr.DefaultPriceLevel + objEventRec.m_Offset1)

        ' A level below 1 means no timed level, e.g. default 1 with offset -1 gives 0. A level not
        ' found in the cache also gives Nothing.
        If iLevel < 1 Then Return Nothing
        Return New EposDatabase.cPricelevels().FindCache(iLevel)
    End Function

    ''' <summary>
    ''' Brings the sale's price level up to date (timed events, seating area, clerk) and, with
    ''' bShowOnStatusBar, shows the level in use on the bottom status bar; outside a sale the timed
    ''' or default level is shown.
    ''' </summary>
    Private Sub UpdatePriceLevelStatus(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal bShowOnStatusBar As Boolean, ByRef objCurrentClerk As cClerkRec,
                                       ByRef objRearForm As CustomControl.frmRearScreen, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast)
        ' InitPriceLevel is run only for a live transaction; outside a sale only the status bar is
        ' updated.
        If objTrans IsNot Nothing Then
            cTracking.InitPriceLevel(objJournal, m_objStatusBarBottom, objTrans, objRearForm, objCurrentClerk, gblOptions.cThisECR, objRearDisplay, objCCTVDevice, objSalesBroadcast)
        End If

        If bShowOnStatusBar Then
            ' With no transaction, ThisPriceLevel falls to the timed level, then the terminal
            ' default, then 1. The level text is put in the system-time slot of the bottom bar,
            ' and the bar is left as it was when the level is not in the cache.
            Dim objLevelRec As cPriceLevelsRec = New EposDatabase.cPricelevels().FindCache(ThisPriceLevel(objTrans, gblOptions.cThisECR))
            If objLevelRec IsNot Nothing Then StatusBarBottomText(CustomControl.StatusBarControl.eStatusTypes.eSystemTime, objLevelRec.Description)
        End If
    End Sub
End Class
