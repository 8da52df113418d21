' Turns tender and PLU key presses into transaction changes and returns each outcome as a
' KEYRETURN_STRUCT whose iRetCode tells the caller whether to go on. The three tender entry points
' (intelligent media, preset tender, media button) share one gate order: find the media record,
' apply time restriction and confirmation checks, run the CheckMediaFlags family, and only then
' hand the value to ProcessMediaFunction. Outside the payment screen the preset and button paths
' first run the compulsory checks and rebuild the subtotal. If the tender then fails, they remove
' the subtotal lines they added. The PLU key sells the item and then sells every PLU on its
' chained condiment lists into that item.
Imports EposDatabase.cUtilities
Imports EposDatabase.cTransaction
Imports EposDatabase.cUsrTxt

Partial Public Class cEposEngine
    Inherits cEngineBase


#Region "Functions"

    ''' <summary>
    ''' Pays the transaction to the media set on the function record, with an amount worked out from
    ''' the balance by the function's rounding type. The flow is: media lookup, a nothing-sold
    ''' guard, value calculation, confirmation prompt, CheckMediaFlags1, then ProcessMediaFunction.
    ''' Any failure stops the flow with ResultError and a message; a failed confirmation returns
    ''' empty text.
    ''' </summary>
    Private Function IntelligentMedia_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, ByVal objRec As EposDatabase.cFunctionsRec, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen _
                                                     , ByRef objFromKeyboard As CustomControl.KeyboardControl, bFromMacro As Boolean _
                                                     , bUnattended As Boolean _
                                                     , objRearDisplay As EposDatabase.cRearDisplay _
                                                     , ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast _
                                                     , ByRef objCCTVDevice As EposDatabase.cCCTVDevice _
                                                     , ByRef szSwipeNo As String) As KEYRETURN_STRUCT

        ' The function name serves as the result variable, so each Exit Function or Return hands
        ' back whatever has been set on it so far.
        IntelligentMedia_Function = New KEYRETURN_STRUCT

        IntelligentMedia_Function.szJournalText = String.Empty
        IntelligentMedia_Function.szText = String.Empty

        ' Wraps the raw function record so its media number and intelligent type can be read as
        ' typed members.
        Dim objFunc As New EposDatabase.FunctionFlags.cIntelligentMedia(objRec)

        ' A media number of 0 or below means no media is configured for this key; the final Else
        ' reports that.
        If objFunc.m_lMediaNo > 0 Then
            Dim objMedia As EposDatabase.cMediaRec = Nothing
            ' The lookup goes through the media cache. A number with no record gives Nothing and
            ' the "Media Not Found" branch.
            objMedia = New EposDatabase.cMedia().FindCache(objFunc.m_lMediaNo)
            If objMedia IsNot Nothing Then
                ' Totals are read only to count the items sold so far. The amount to pay comes
                ' from TotalToPay below.
                Dim objTotValue As EposDatabase.cGetTotalsResult = objTrans.GetTotals(False)
                'not allow anything unless some items sold Jan 28 2014
                If objMedia.PrePayMedia = False AndAlso objTotValue.m_lSubTotalItemsCount = 0 AndAlso objTrans.RecalledTransaction = False AndAlso EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.MediaOnlyIfSomeItemsSold) = True Then
                    ' Refused only when all four hold: the media is not prepay, no items are
                    ' counted, the transaction was not recalled, and the global
                    ' MediaOnlyIfSomeItemsSold option is on. A recalled transaction can be
                    ' tendered even with no items counted.
                    IntelligentMedia_Function.iRetCode = EngineEnums.eNumRetCode.ResultError
                    IntelligentMedia_Function.szText = Txt("No Items Have Been Sold")
                    Return IntelligentMedia_Function
                End If

                ' The balance is rounded to two decimals before any rounding rule is applied, so a
                ' balance of 12.3449 enters the calculation as 12.34.
                Dim dbPayment As Double = Math.Round(objTrans.TotalToPay, 2)
                ' Stays 0 if m_eType matches none of the five cases. HandlePayTotalCheck then
                ' prompts with the total to pay, and 0 is what goes on to CheckMediaFlags1 and
                ' ProcessMediaFunction.
                Dim dbValToPayMedia As Double = 0

                ' Filled only by the Exact rule, which takes it by reference; the Next rules are
                ' not given it.
                Dim dbRemainder As Double = 0

                'now get the value, check the media rec
                Select Case objFunc.m_eType
                    ' Each case asks the media record for its tender amount from the rounded
                    ' balance, and also tells it whether the sale is a negative (refund-type)
                    ' sale.
                    Case EposDatabase.FunctionFlags.cIntelligentMedia.eIntelligentTypes.Exact
                        dbValToPayMedia = objMedia.TenderAmountExact(dbPayment, dbRemainder, objTrans.NegativeTypeSale)
                    Case EposDatabase.FunctionFlags.cIntelligentMedia.eIntelligentTypes.Next100
                        dbValToPayMedia = objMedia.TenderAmountNext100(dbPayment, objTrans.NegativeTypeSale)
                    Case EposDatabase.FunctionFlags.cIntelligentMedia.eIntelligentTypes.Next10
                        dbValToPayMedia = objMedia.TenderAmountNext10(dbPayment, objTrans.NegativeTypeSale)
                    Case EposDatabase.FunctionFlags.cIntelligentMedia.eIntelligentTypes.Next500
                        dbValToPayMedia = objMedia.TenderAmountNext500(dbPayment, objTrans.NegativeTypeSale)
                    Case EposDatabase.FunctionFlags.cIntelligentMedia.eIntelligentTypes.Next1000
                        dbValToPayMedia = objMedia.TenderAmountNext1000(dbPayment, objTrans.NegativeTypeSale)
                End Select

                'now check if we case ask the user if ok to continue
                HandlePayTotalCheck(objTrans, objMedia, dbValToPayMedia, IntelligentMedia_Function, bUnattended, objCurrentClerk)

                ' HandlePayTotalCheck changes iRetCode only when the user declines, so ResultOK
                ' here means the prompt was accepted or not shown.
                If (IntelligentMedia_Function.iRetCode = EngineEnums.eNumRetCode.ResultOK) Then
                    ' CheckMediaFlags1 returns a whole new struct, which replaces the result. Its
                    ' final argument list carries True in the slot where the preset and media key
                    ' paths pass False.
                    IntelligentMedia_Function = CheckMediaFlags1(objJournal, dbValToPayMedia, objTrans, objMedia, bUnattended, gblOptions.cThisECR, szSwipeNo, True, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, objRearForm, objKeyEventArgs)
                End If

                ' Unlike HandlePresetTender, no compulsory checks or subtotal rebuild happen
                ' before paying. The media is sent with customer -1, as from the payment screen
                ' only when the till is on it, so a key pressed in sales mode stays there.
                If (IntelligentMedia_Function.iRetCode = EngineEnums.eNumRetCode.ResultOK) Then
                    'do the pay
                    ProcessMediaFunction(objJournal, gblOptions.szAppPath, gblOptions.cThisECR, objMedia, dbValToPayMedia, CurrentMode = EngineEnums.eMode.ePaymentScreen, String.Empty, EposDatabase.cKeyboardWedge.ReaderTypes.eNone, -1, False, objTrans, gblOptions.objClerkSecurity, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, 1, m_eLastMediaMethod, m_ObjBaseForm, False, gblOptions.cThisECR.EcrLocation, objFromKeyboard, bFromMacro, objRearDisplay, objSalesBroadcast, objCCTVDevice, False, False, cTransItem.eAddSource.eKeyboard, Nothing, String.Empty).CopyIn(IntelligentMedia_Function)
                End If
            Else
                ' Leaves the function bar page where it is so the operator can choose another key;
                ' the same is done when no media is configured.
                IntelligentMedia_Function.bResetFunctionBarPage = False
                IntelligentMedia_Function.iRetCode = EngineEnums.eNumRetCode.ResultError
                IntelligentMedia_Function.szText = Txt("Media Not Found")
                Exit Function
            End If
        Else
            IntelligentMedia_Function.bResetFunctionBarPage = False
            IntelligentMedia_Function.iRetCode = EngineEnums.eNumRetCode.ResultError
            IntelligentMedia_Function.szText = Txt("No Media Configured")
            Exit Function
        End If

    End Function

#End Region

#Region "Tendering"
    ''' <summary>
    ''' Pays a fixed value to a given media number, as set on a preset key. The value must pass the
    ''' time restriction, the confirmation prompt, CheckMediaFlags1 and CheckMediaFlagsA. It is then
    ''' paid through ProcessMediaFunction with the mapped customer id. A subtotal built here is
    ''' removed again if payment ends in ResultError.
    ''' </summary>
    Private Function HandlePresetTender(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, ByVal iCIDNo As Integer, ByVal lMediaNo As Long, ByVal dValue As Double _
                                                    , ByRef objCurrentClerk As EposDatabase.cClerkRec _
                                                    , ByRef objKeyEventArgs As PosLinkKeyEventArgs _
                                                    , ByRef objRearForm As CustomControl.frmRearScreen _
                                                    , bUnattended As Boolean _
                                                    , bDisplayPromptAdjustments As Boolean _
                                                    , ByRef objFromKeyboard As CustomControl.KeyboardControl _
                                                    , bFromMacro As Boolean _
                                                    , objRearDisplay As EposDatabase.cRearDisplay _
                                                    , ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast _
                                                    , ByRef objCCTVDevice As EposDatabase.cCCTVDevice _
                                                    , ByRef szSwipeNo As String _
                                                    , objThisEcr As EposDatabase.cECRRec) As KEYRETURN_STRUCT

        'Pay To Media By Media No : CIDNo is the transactions selected customer's id.. 0 they
        '                                                                  -1 ask opt in

        HandlePresetTender = New KEYRETURN_STRUCT

        ' Starting at ResultOK matters because HandlePayTotalCheck only ever downgrades the code,
        ' and the checks after it are gated on ResultOK.
        HandlePresetTender.szJournalText = String.Empty
        HandlePresetTender.szText = String.Empty
        HandlePresetTender.iRetCode = EngineEnums.eNumRetCode.ResultOK

        Dim objMediaRec As EposDatabase.cMediaRec = Nothing
        Dim objMedia As New EposDatabase.cMedia
        Dim lTargetCustID As Long = -1
        ' Goes to ProcessMediaFunction in the slot that the intelligent media key fills with the
        ' payment-screen test. It is True only when the till is on the payment screen.
        Dim bPrePayMedia As Boolean = False
        ' Set once this function has built a subtotal itself, so a failed tender removes only what
        ' it added and not a subtotal the operator already did.
        Dim bRedoST As Boolean = False

        ' The security record comes from the current clerk on this till and is what
        ' ProcessMediaFunction checks this tender against.
        Dim objThisClerkSec As EposDatabase.cClerkSecurityRec = New EposDatabase.cClerkSecurity().GetClerkSecurity(objCurrentClerk, gblOptions.cThisECR)
        objMediaRec = objMedia.FindCache(lMediaNo)

        ' These two tests swap the sentinels: -1 becomes 0, 0 becomes -1, and any other id such as
        ' 42 passes through unchanged. The result goes to ProcessMediaFunction as the target customer.
        If iCIDNo = -1 Then
            lTargetCustID = 0
        Else
            lTargetCustID = iCIDNo
        End If

        If iCIDNo = 0 Then
            lTargetCustID = -1
        End If

        If objMediaRec IsNot Nothing Then

            ' The restriction is keyed by the media number. A media outside its allowed times is
            ' refused before any prompt or subtotal work.
            If (New EposDatabase.cTimeRestrictions).IsAllowed(EposDatabase.cTimeRestrictionsRec.eNumRestrictionTypes.Media, objMediaRec.m_lMediaNo) = False Then
                HandlePresetTender.bResetFunctionBarPage = False
                HandlePresetTender.iRetCode = EngineEnums.eNumRetCode.ResultError
                HandlePresetTender.szText = Txt("No Allowed Due To Time Restriction")
                Exit Function
            End If

            ' Passes dValue, so a zero preset value makes the prompt show the transaction's total
            ' to pay instead.
            HandlePayTotalCheck(objTrans, objMediaRec, dValue, HandlePresetTender, bUnattended, objCurrentClerk)

            If (HandlePresetTender.iRetCode = EngineEnums.eNumRetCode.ResultOK) Then
                HandlePresetTender = CheckMediaFlags1(objJournal, dValue, objTrans, objMediaRec, bUnattended, objThisEcr, szSwipeNo, False, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, objRearForm, objKeyEventArgs)
            End If
            ' Each step from here replaces the whole result. A failure from any one of them skips
            ' the rest, because every later step is gated on ResultOK.
            If (HandlePresetTender.iRetCode = EngineEnums.eNumRetCode.ResultOK) Then
                'they are in payment screen just quickly pay them ,else remove subtotals
                If CurrentMode = EngineEnums.eMode.ePaymentScreen Then
                    ' On the payment screen the subtotal and adjustments already exist, so the
                    ' compulsory checks and subtotal rebuild are skipped.
                    bPrePayMedia = True
                Else
                    bPrePayMedia = False
                    'must do subtotal
                    HandlePresetTender = CheckSeatingAreaCompulsons(objJournal, objTrans, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, m_ObjBaseForm, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                    If HandlePresetTender.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                        HandlePresetTender = CheckCompulsons(objJournal, objTrans, False, Nothing, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, objThisEcr)
                    End If
                    If (HandlePresetTender.iRetCode = EngineEnums.eNumRetCode.ResultOK) Then
                        ' Soft adjustments are removed before PrepareSubTotal so they are worked
                        ' out again from the current items and not added twice.
                        If objTrans.DoneSubTotal = False Then
                            'remove subtotal soft adjustments
                            objTrans.RemoveSubTotalAdjustmentLines(gblOptions.szAppPath, , objJournal, CurrencySymbolFormatted, objCurrentClerk, gblOptions.cThisECR, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, False, objKeyEventArgs.SecurityClerkOverride)
                            PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, gblOptions.cThisECR, objKeyEventArgs, bUnattended, bDisplayPromptAdjustments, True, False)
                            bRedoST = True
                        End If
                    End If

                End If

                If HandlePresetTender.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                    ' Checks the media flags for a single tender (quantity 1), passing False where
                    ' MEDIA_KeyAction passes its prepay flag.
                    HandlePresetTender = CheckMediaFlagsA(objMediaRec, False, dValue, objTrans, 1)

                    If (HandlePresetTender.iRetCode = EngineEnums.eNumRetCode.ResultOK) Then

                        'Process media
                        ProcessMediaFunction(objJournal, gblOptions.szAppPath, gblOptions.cThisECR, objMediaRec, dValue, bPrePayMedia, String.Empty, EposDatabase.cKeyboardWedge.ReaderTypes.eNone, lTargetCustID, False, objTrans, objThisClerkSec, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, 1, m_eLastMediaMethod, m_ObjBaseForm, False, gblOptions.cThisECR.EcrLocation, objFromKeyboard, bFromMacro, objRearDisplay, objSalesBroadcast, objCCTVDevice, False, False, cTransItem.eAddSource.eKeyboard, Nothing, String.Empty).CopyIn(HandlePresetTender)
                    End If

                    ' Only a ResultError code triggers the rollback. The subtotal lines are
                    ' removed only when this call built them outside the payment screen.
                    If HandlePresetTender.iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        If bRedoST AndAlso bPrePayMedia = False Then
                            objTrans.RemoveSubTotalLines(gblOptions.szAppPath, , objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, gblOptions.cThisECR, objSalesBroadcast, True, objRearForm, objRearDisplay, objCCTVDevice)
                        End If
                    End If
                End If

            End If

        Else
            ' Reports the number as given, since no record exists to take a description from.
            HandlePresetTender.szText = Txt("Media Number") & " " & lMediaNo & " " & Txt("Does Not Exist")
            HandlePresetTender.iRetCode = EngineEnums.eNumRetCode.ResultError
        End If

    End Function

    ''' <summary>
    ''' Asks the operator to confirm the amount and media before a total is paid, when the media
    ''' asks for confirmation on this transaction's track type. It never sets ResultOK, so the
    ''' caller must set that first. Declining sets ResultError with empty text through the ByRef
    ''' result, so the caller shows no error message.
    ''' </summary>
    Private Sub HandlePayTotalCheck(ByRef objTrans As EposDatabase.cTransaction, objMediaRec As EposDatabase.cMediaRec, dMediaValue As Double, ByRef objRetValue As KEYRETURN_STRUCT, bUnAttended As Boolean, ByRef objCurrentClerk As EposDatabase.cClerkRec)
        'From a pay a total key, checks if there is a config message for the media
        If bUnAttended = False AndAlso objTrans IsNot Nothing Then
            If objMediaRec IsNot Nothing Then
                Dim bOK As Boolean = False
                ' A PromptForConfirmTrackType of -1 means confirm on every track type; any other
                ' value confirms only on the matching track.
                If objMediaRec.PromptForConfirmTrackType = -1 Then
                    bOK = True
                ElseIf objMediaRec.PromptForConfirmTrackType = objTrans.TrackType Then
                    bOK = True
                End If
                'check config value
                If bOK Then
                    Dim dbValToPay As Double = dMediaValue
                    ' A zero value means pay the whole balance. For example, with dMediaValue 0
                    ' and a total to pay of 25.50, the prompt asks about 25.50.
                    If dbValToPay = 0 Then
                        dbValToPay = objTrans.GetTotals(False).m_dTotalToPay
                    End If
                    ' If the total to pay is also 0, there is nothing to confirm and no prompt
                    ' appears.
                    If dbValToPay <> 0 Then
                        Dim szText As String = Txt("Are You Sure You Want To Pay #1 To #2", {FormatVal(dbValToPay), objMediaRec.Description})
                        ' Non-POS tracks add the track description to the message so the operator
                        ' can see which track is being paid.
                        If objTrans.TrackType <> EposDatabase.cTransaction.eTrackType.Pos Then
                            szText = Txt("Are You Sure You Want To Pay #1 To #2 On #3", {FormatVal(dbValToPay), objMediaRec.Description, objTrans.TrackDescription})
                        End If
                        ' The second button (Cancel) is the default. Any answer other than the
                        ' first button (OK) counts as declining.
                        If SafeShowMsgBox("Confirm Media", szText, eDefaultButtonTimeout.SomeUserInput,
                                      Txt("OK"), Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) <> frmPopupBase.eButtonSelected.eButton1 Then
                            objRetValue.bResetFunctionBarPage = False
                            objRetValue.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objRetValue.szText = String.Empty
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' The media key: it checks that a clerk is signed on, looks up the media, applies the time
    ''' restriction, and prompts for confirmation on non-prepay media. It then calls
    ''' MEDIA_KeyAction. From the payment screen it goes straight there; from sales mode it first
    ''' runs the compulsory checks and, for non-prepay media, rebuilds the subtotal. If the tender
    ''' then fails, that subtotal is rolled back. ResetKeyPad runs only when the function ends
    ''' without an early exit.
    ''' </summary>
    Private Function HandleMediaButton(ByRef objJournal As CustomControl.CustomJournal _
                                                    , ByRef objTrans As EposDatabase.cTransaction _
                                                    , ByVal lMediaNo As Long _
                                                    , ByRef objFromKeyboard As CustomControl.KeyboardControl _
                                                    , ByVal dMediaValue As Double _
                                                    , ByVal bFromMacro As Boolean _
                                                    , ByVal szSwipeCardNo As String _
                                                    , ByVal eReaderType As EposDatabase.cKeyboardWedge.ReaderTypes _
                                                    , ByVal bForceAsPrePay As Boolean _
                                                    , ByVal bManualValueEntry As Boolean _
                                                    , ByRef objCurrentClerk As EposDatabase.cClerkRec _
                                                    , ByRef objKeyEventArgs As PosLinkKeyEventArgs _
                                                    , ByRef objRearForm As CustomControl.frmRearScreen _
                                                    , ByVal bUnattended As Boolean _
                                                    , bDisplayPromptAdjustments As Boolean _
                                                    , objRearDisplay As EposDatabase.cRearDisplay _
                                                    , ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast _
                                                    , ByRef objCCTVDevice As EposDatabase.cCCTVDevice _
                                                    , eVoucherSystem As EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem _
                                                    , szVoucherCode As String _
                                                    , objThisEcr As EposDatabase.cECRRec) As KEYRETURN_STRUCT

        HandleMediaButton = New KEYRETURN_STRUCT

        Dim objMediaRec As EposDatabase.cMediaRec
        Dim objMedia As New EposDatabase.cMedia
        Dim bPrePayMedia As Boolean = False
        ' Records that this call built the subtotal, so the rollback after a failed
        ' MEDIA_KeyAction removes only lines added here.
        Dim bSTRedone As Boolean = False

        HandleMediaButton.iRetCode = EngineEnums.eNumRetCode.ResultOK
        HandleMediaButton.szText = String.Empty

        ' A missing clerk and a clerk id of 0 or below both count as not signed on. These early
        ' exits skip ResetKeyPad at the end.
        If objCurrentClerk Is Nothing Then
            HandleMediaButton.iRetCode = EngineEnums.eNumRetCode.ResultError
            HandleMediaButton.szText = Txt("Not Signed On")
            Exit Function
        End If

        If objCurrentClerk.ClerkID <= 0 Then
            HandleMediaButton.iRetCode = EngineEnums.eNumRetCode.ResultError
            HandleMediaButton.szText = Txt("Not Signed On")
            Exit Function
        End If

        objMediaRec = objMedia.FindCache(lMediaNo)
        ' Security comes from the clerk on the ECR record passed in, not the global one.
        ' MEDIA_KeyAction uses it for its media flag checks and for processing.
        Dim objThisClerkSec As EposDatabase.cClerkSecurityRec = New EposDatabase.cClerkSecurity().GetClerkSecurity(objCurrentClerk, objThisEcr)
        If objMediaRec IsNot Nothing Then

            If (New EposDatabase.cTimeRestrictions).IsAllowed(EposDatabase.cTimeRestrictionsRec.eNumRestrictionTypes.Media, objMediaRec.m_lMediaNo) = False Then
                HandleMediaButton.bResetFunctionBarPage = False
                HandleMediaButton.iRetCode = EngineEnums.eNumRetCode.ResultError
                HandleMediaButton.szText = Txt("No Allowed Due To Time Restriction")
                Exit Function
            End If

            If objTrans IsNot Nothing Then
                ' Forcing prepay overrides the media's own PrePayMedia setting, which in turn
                ' skips the confirmation prompt and the subtotal rebuild.
                If bForceAsPrePay Then
                    bPrePayMedia = True
                Else
                    bPrePayMedia = objMediaRec.PrePayMedia
                End If

                If bPrePayMedia = False Then
                    Dim bOK As Boolean = False
                    ' The same track-type test is applied again inside HandlePayTotalCheck.
                    If objMediaRec.PromptForConfirmTrackType = -1 Then
                        bOK = True
                    ElseIf objMediaRec.PromptForConfirmTrackType = objTrans.TrackType Then
                        bOK = True
                    End If

                    If bOK Then
                        HandlePayTotalCheck(objTrans, objMediaRec, dMediaValue, HandleMediaButton, bUnattended, objCurrentClerk)
                    End If
                End If

                If HandleMediaButton.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

                    ' From the payment screen the key goes straight to MEDIA_KeyAction with
                    ' bFromPaymentScreen True; no compulsory checks or subtotal rebuild are done.
                    If CurrentMode = EngineEnums.eMode.ePaymentScreen Then
                        HandleMediaButton = MEDIA_KeyAction(objJournal, objTrans, lMediaNo, True, objFromKeyboard, szSwipeCardNo, eReaderType, dMediaValue, objMediaRec, bFromMacro, bForceAsPrePay, objThisClerkSec, bManualValueEntry, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, eVoucherSystem, szVoucherCode, objThisEcr)
                    Else
                        ' Seating-area compulsory checks, then general compulsory checks. Each
                        ' replaces the result, and a failure skips the tender.
                        HandleMediaButton = CheckSeatingAreaCompulsons(objJournal, objTrans, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, m_ObjBaseForm, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                        If HandleMediaButton.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                            HandleMediaButton = CheckCompulsons(objJournal, objTrans, False, Nothing, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, objThisEcr)
                        End If
                        If (HandleMediaButton.iRetCode = EngineEnums.eNumRetCode.ResultOK) Then
                            ' Prepay media is taken without a subtotal, so only non-prepay media
                            ' rebuilds it when none has been done.
                            If bPrePayMedia = False Then
                                If objTrans.DoneSubTotal = False Then
                                    'remove subtotal soft adjustments
                                    objTrans.RemoveSubTotalAdjustmentLines(gblOptions.szAppPath, , objJournal, CurrencySymbolFormatted, objCurrentClerk, objThisEcr, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, False, objKeyEventArgs.SecurityClerkOverride)
                                    PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, objThisEcr, objKeyEventArgs, bUnattended, bDisplayPromptAdjustments, True, False)
                                    bSTRedone = True
                                End If
                            End If

                            ' MEDIA_KeyAction runs the remaining media flag checks and the
                            ' processing itself. Its result is what this function returns, unless
                            ' the checks before it failed.
                            HandleMediaButton = MEDIA_KeyAction(objJournal, objTrans, lMediaNo, False, objFromKeyboard, szSwipeCardNo, eReaderType, dMediaValue, objMediaRec, bFromMacro, bForceAsPrePay, objThisClerkSec, bManualValueEntry, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, eVoucherSystem, szVoucherCode, objThisEcr)

                            ' Any code other than ResultOK rolls back here, which is wider than
                            ' HandlePresetTender's rule of ResultError only.
                            If HandleMediaButton.iRetCode <> EngineEnums.eNumRetCode.ResultOK Then
                                'remove soft adjustments added
                                If objTrans IsNot Nothing Then
                                    If bSTRedone Then
                                        objTrans.RemoveSubTotalLines(gblOptions.szAppPath, , objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, objThisEcr, objSalesBroadcast, True, objRearForm, objRearDisplay, objCCTVDevice)
                                    End If
                                End If
                            End If
                        End If

                    End If
                End If

            Else
                ' Leaves the function bar page as it is when there is no open transaction to
                ' tender against.
                HandleMediaButton.bResetFunctionBarPage = False
                HandleMediaButton.iRetCode = EngineEnums.eNumRetCode.ResultError
                HandleMediaButton.szText = NoTransaction
            End If

        Else
            HandleMediaButton.iRetCode = EngineEnums.eNumRetCode.ResultError
            HandleMediaButton.szText = Txt("Media") & " " & lMediaNo & " " & Txt("Not Found")
        End If

        ' Reached on every path except the early exits for signed-off clerks and time
        ' restrictions.
        ResetKeyPad(bUnattended)

    End Function

#End Region

#Region "PLU"
    ''' <summary>
    ''' Sells the PLU on the key through ProcessPLU. If the sale asks for chained sell lists, it
    ''' then sells every PLU key on each condiment list of the item, adds each one to that item's
    ''' condiments, and ends condiment mode. A failed sale resets the keypad; a successful one
    ''' leaves it as it is.
    ''' </summary>
    Private Function PLU_Keyaction(ByRef objJournal As CustomControl.CustomJournal _
                                                     , ByRef objTrans As EposDatabase.cTransaction _
                                                     , ByRef objKey As CustomControl.KeyboardControl.cButton _
                                                     , ByRef objFromKeyboard As CustomControl.KeyboardControl _
                                                     , ByVal dUseQty As Double _
                                                     , ByVal bIgnoreCondiments As Boolean _
                                                     , Optional bFromChain As Boolean = False _
                                                     , Optional bFromMacro As Boolean = False _
                                                     , Optional dPrice As Decimal = 0 _
                                                     , Optional bPriceOverride As Boolean = False _
                                                     , Optional dWeight As Decimal = 0 _
                                                     , Optional bWeightOverride As Boolean = False _
                                                     , Optional ByRef objKeyEventArgs As PosLinkKeyEventArgs = Nothing _
                                                     , Optional ByRef objRearForm As CustomControl.frmRearScreen = Nothing _
                                                     , Optional ByVal bUnattended As Boolean = False _
                                                     , Optional ByVal lPreSalesDetID As Long = 0 _
                                                     , Optional ByRef objCurrentClerk As EposDatabase.cClerkRec = Nothing _
                                                     , Optional ByRef objRearDisplay As EposDatabase.cRearDisplay = Nothing _
                                                     , Optional ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast = Nothing _
                                                     , Optional ByRef objCCTVDevice As EposDatabase.cCCTVDevice = Nothing _
                                                     , Optional ByVal szKeypadValue As String = "" _
                                                     , Optional ByVal iUseModifier As Integer = 0 _
                                                     , Optional ByVal iUsePromptGroup As Integer = 0 _
                                                     , Optional ByVal iUsePriceLevel As Integer = 0 _
                                                     , Optional ByVal lUsePrintGroup As Long = 0) As KEYRETURN_STRUCT

        PLU_Keyaction = New KEYRETURN_STRUCT

        ' The keypad value becomes the quantity for each chained condiment PLU, with 0 read as 1.
        ' For example, an empty keypad sells one of each chained PLU, and a "2" sells two. The
        ' main item's quantity comes from dUseQty instead.
        Dim dStuff As Double = StringToInt(szKeypadValue)
        If dStuff = 0 Then dStuff = 1

        ' The transaction's current modifier wins, unless it is modifier 1 and was not set by a
        ' user key press. In that case a positive iUseModifier replaces it. So a default modifier
        ' of 1 with iUseModifier 3 sells at modifier 3, while a modifier 1 the user pressed stays
        ' 1.
        Dim iModNumber As Integer = 1
        Dim bUserKeyPress As Boolean = False
        If objTrans IsNot Nothing Then
            iModNumber = objTrans.CurrentModifier.ModifierNo
            bUserKeyPress = objTrans.CurrentModifier.UserKeyPress
        End If
        If bUserKeyPress = False AndAlso iModNumber = 1 Then
            If iUseModifier > 0 Then
                iModNumber = iUseModifier
            End If
        End If

        ' The final True and the chosen modifier, prompt group, price level and print group all go
        ' into the main sale. Its result is kept as this function's result.
        PLU_Keyaction = ProcessPLU(gblOptions.cThisECR, gblOptions.szAppPath, objJournal, objTrans, objKey, objFromKeyboard _
                     , dUseQty _
                                                            , bIgnoreCondiments, bFromChain, bFromMacro, dPrice, bPriceOverride, dWeight, bWeightOverride, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended _
                                                            , gblOptions.cThisECR.EcrLocation _
                                                            , lPreSalesDetID _
                                                            , objRearDisplay, objSalesBroadcast, objCCTVDevice, iModNumber, iUsePromptGroup, iUsePriceLevel, lUsePrintGroup, Nothing, True)

        If PLU_Keyaction.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            'now if there is chaining we need to add it in to the last item sold
            If PLU_Keyaction.bChainSellLists Then

                Dim szMainPluKey As String = String.Empty
                Dim objTransItm As EposDatabase.cTransItem = Nothing
                If objTrans IsNot Nothing Then
                    ' The active condiment's main PLU key identifies the line just sold, so the
                    ' chained PLUs attach to that line.
                    szMainPluKey = objTrans.ActiveCondiment.MainPluKey
                    objTransItm = objTrans.Item(szMainPluKey)
                End If

                Dim objCondList As EposDatabase.cKeyboardDet = New EposDatabase.cKeyboardDet
                Dim objPlu As EposDatabase.cPlu = New EposDatabase.cPlu
                Dim dbPrice As Double = 0
                Dim iPlPi As Integer = 0

                If objTransItm IsNot Nothing Then

                    'loop through each condiment
                    Dim objActCond As EposDatabase.cCondiment = objTransItm.NewCondiments.CurrentCondiment
                    Do While (objActCond IsNot Nothing)

                        If objActCond Is Nothing Then
                            Exit Do
                        End If

                        Dim nList As Integer = objActCond.ListNo
                        ' The list number indexes a keyboard layout in the cache. Each PLU key on
                        ' that layout is one PLU to sell on this list.
                        Dim objConditionPlu As EposDatabase.cKeyboardDetCache = objCondList.FindCache(nList)

                        'look thru plus, copy then all into it
                        If objConditionPlu IsNot Nothing Then
                            For Each kv As KeyValuePair(Of String, EposDatabase.cKeyboardDetRec) In objConditionPlu.m_CollPages
                                Dim objKeyRec As EposDatabase.cKeyboardDetRec = kv.Value
                                ' Only PLU keys with a positive offset (the PLU number) are sold;
                                ' other key types on the list are passed over.
                                If objKeyRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePlu Then
                                    Dim lPluNo As Long = objKeyRec.m_KeyOffset
                                    If lPluNo > 0 Then
                                        'get the plu
                                        objKey = New CustomControl.KeyboardControl.cButton(Color.AliceBlue, objKeyRec.m_KeyCol, objKeyRec.m_KeyRow, objKeyRec.m_PageNo, objKeyRec.m_KeyboardNo, CustomControl.KeyboardControl.cButton.eKeyBoardType.eKeyBoard)
                                        objKey.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePlu
                                        objKey.KeyOffset = objKeyRec.m_KeyOffset

                                        Dim objPluRec As EposDatabase.cPluRec = objPlu.FindCache(objKeyRec.m_KeyOffset)
                                        If objPluRec IsNot Nothing Then

                                            ' The price comes from the transaction's price level
                                            ' and the chosen modifier. The level actually used is
                                            ' passed to SellPlu so the line records it.
                                            Dim objPriceLevelReturn As cGetPluValueResult = GetPluValue(objTrans, objTrans.PriceLevel, objPluRec, iModNumber)
                                            iPlPi = objPriceLevelReturn.m_iPriceLevelUsed
                                            dbPrice = CDbl(objPriceLevelReturn.m_dPrice)

                                            ' Sells the condiment PLU with the keypad quantity,
                                            ' under the main item and with this list number, so it
                                            ' joins that item and is not a separate sale.
                                            Dim objSellResult As cSellPLUResult = SellPlu(objJournal, objTrans _
                                                                , dStuff _
                                                                , objPluRec _
                                                                , dbPrice _
                                                                , objTransItm _
                                                                , String.Empty _
                                                                , False _
                                                                , True _
                                                                , nList _
                                                                , False _
                                                                , -1 _
                                                                , -1 _
                                                                , 0 _
                                                                , -1 _
                                                                , String.Empty _
                                                                , False _
                                                                , False _
                                                                , iPlPi _
                                                                , 0 _
                                                                , String.Empty _
                                                                , False _
                                                                , 0 _
                                                                , 0 _
                                                                , False _
                                                                , objCurrentClerk _
                                                                , objKeyEventArgs _
                                                                , False _
                                                                , objRearForm _
                                                                , bUnattended _
                                                                , gblOptions.cThisECR.EcrLocation _
                                                                , 0 _
                                                                , String.Empty _
                                                                , gblOptions.objClerkSecurity _
                                                                , True _
                                                                , objFromKeyboard _
                                                                , Nothing _
                                                                , objSalesBroadcast _
                                                                , objRearDisplay _
                                                                , objCCTVDevice _
                                                                , gblOptions.cThisECR _
                                                                , String.Empty _
                                                                , 0 _
                                                                , True _
                                                                , objKey)

                                            ' The PLU is added to the condiment list only when
                                            ' SellPlu returned a line; a sale that produced no
                                            ' line is skipped quietly.
                                            If objSellResult.m_objTransItem IsNot Nothing Then
                                                'add condiment
                                                objActCond.AddPlu(objSellResult.m_objTransItem, objKey, Nothing)
                                            End If

                                        End If

                                    End If
                                End If
                            Next
                        End If

                        'next condiment list
                        If objTransItm.NewCondiments.NextList Then
                            ' NextList moves to the following list and reports whether one exists.
                            ' A False ends the loop by clearing objActCond.
                            objActCond = objTransItm.NewCondiments.CurrentCondiment
                        Else
                            objActCond = Nothing
                        End If
                    Loop

                    ' Called once after all lists are done, to take the till out of condiment mode
                    ' for the main item.
                    EndCondimentMode(objTrans, objJournal, objCurrentClerk, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs _
                                     , bUnattended, gblOptions.cThisECR.EcrLocation, Nothing)

                End If
            End If

        Else
            ' The keypad entry is cleared only on failure. After a successful sale it is left for
            ' the caller.
            ResetKeyPad(bUnattended)
        End If
    End Function

#End Region


    ''' <summary>
    ''' The media key: runs the tender checks, then takes the tender through ProcessMediaFunction for
    ''' this engine (its last media method, its base form, from the keyboard) and returns the outcome
    ''' as a key return. Without a media record the media number is looked up; a value of 0 pays the
    ''' balance.
    ''' </summary>
    Private Function MEDIA_KeyAction(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, ByVal lMediaNo As Long, ByVal bFromPaymentScreen As Boolean,
                                     ByRef objFromKeyboard As CustomControl.KeyboardControl, Optional ByVal szSwipeCardNo As String = "",
                                     Optional ByVal eReaderType As EposDatabase.cKeyboardWedge.ReaderTypes = Nothing, Optional ByVal dMediaValue As Double = 0,
                                     Optional ByVal objMediaRec As EposDatabase.cMediaRec = Nothing, Optional ByVal bFromMacro As Boolean = False,
                                     Optional ByVal bForceAsPrePay As Boolean = False, Optional ByVal objClerkSecurity As EposDatabase.cClerkSecurityRec = Nothing,
                                     Optional ByVal bManualValueEntry As Boolean = False, Optional ByRef objCurrentClerk As EposDatabase.cClerkRec = Nothing,
                                     Optional ByRef objKeyEventArgs As PosLinkKeyEventArgs = Nothing, Optional ByRef objRearForm As CustomControl.frmRearScreen = Nothing,
                                     Optional ByVal bUnattended As Boolean = False, Optional ByVal objRearDisplay As EposDatabase.cRearDisplay = Nothing,
                                     Optional ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast = Nothing, Optional ByRef objCCTVDevice As EposDatabase.cCCTVDevice = Nothing,
                                     Optional ByVal eVoucherSystem As EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem = Nothing, Optional ByVal szVoucherCode As String = "",
                                     Optional ByVal objThisEcr As EposDatabase.cECRRec = Nothing) As KEYRETURN_STRUCT
        ' Starts at ResultOK so that a media with no failing checks flows through to processing.
        Dim objReturn As New KEYRETURN_STRUCT
        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
        objReturn.szText = String.Empty
        objReturn.szJournalText = String.Empty

        ' A record passed in by the caller is used as it is. The cache lookup happens only when
        ' none is given.
        If objMediaRec Is Nothing Then objMediaRec = New EposDatabase.cMedia().FindCache(lMediaNo)
        If objMediaRec Is Nothing Then
            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            objReturn.szText = Txt("Media #1 Not Found", CStr(lMediaNo))
            Return objReturn
        End If
        ' With no ECR given, the global till record is used for the checks, the location and
        ' processing.
        If objThisEcr Is Nothing Then objThisEcr = gblOptions.cThisECR

        ' The tender checks of the Preset Tender path (prompt groups, deposit, ledger, seating area, nothing
        ' sold; then over and partial tender), then the media's minimum and maximum.
        Dim iMediaQty As Integer = 1
        ' Each check replaces the result, and the next one runs only on ResultOK. The first
        ' failure is returned as it is, and processing is not reached.
        objReturn = CheckMediaFlags1(objJournal, dMediaValue, objTrans, objMediaRec, bUnattended, objThisEcr, szSwipeCardNo, False, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, objRearForm, objKeyEventArgs)
        ' The prepay flag is passed here, so forced prepay tenders are checked with that flag set.
        If objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then objReturn = CheckMediaFlagsA(objMediaRec, bForceAsPrePay, dMediaValue, objTrans, iMediaQty)
        If objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then objReturn = CheckMediaFlags(objTrans, dMediaValue, objMediaRec, objKeyEventArgs, objClerkSecurity, objCurrentClerk, bUnattended)
        If objReturn.iRetCode <> EngineEnums.eNumRetCode.ResultOK Then Return objReturn

        ' Customer -1 and the caller's prepay, voucher system and voucher code go through, with a
        ' media quantity of 1 matching the flag checks above.
        Dim objResult As cProcessMediaResult = ProcessMediaFunction(objJournal, gblOptions.szAppPath, objThisEcr, objMediaRec, dMediaValue, bFromPaymentScreen, szSwipeCardNo, eReaderType, -1, bForceAsPrePay,
                                                                    objTrans, objClerkSecurity, bManualValueEntry, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, iMediaQty, m_eLastMediaMethod,
                                                                    m_ObjBaseForm, False, objThisEcr.EcrLocation, objFromKeyboard, bFromMacro, objRearDisplay, objSalesBroadcast, objCCTVDevice,
                                                                    False, False, EposDatabase.cTransItem.eAddSource.eKeyboard, eVoucherSystem, szVoucherCode)
        ' CopyIn fills objReturn with the processing outcome, so the checks' ResultOK is replaced
        ' by ProcessMediaFunction's own code and texts.
        objResult.CopyIn(objReturn)
        Return objReturn
    End Function
End Class
