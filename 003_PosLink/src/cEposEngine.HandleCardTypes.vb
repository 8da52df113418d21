' Routes one card swipe or barcode scan to the sales, tender, loyalty, voucher, table, clocking or
' kiosk action chosen by its card type. A mag reader swipe with no matched rule first falls back
' to the global default card type, and objMagRules supplies the extracted offset string. Each
' branch checks its own mix of logon state, current clerk, screen mode and global flags, then
' calls one engine method. That method works on the live transaction, and its result is checked
' for errors. Failures mostly become message boxes, most of them suppressed when bUnattended is
' set, and nothing is returned to the caller.
Imports EposDatabase
Imports System.IO
Imports System.Xml.Serialization
Imports PosLink.MiFare
Imports PosLink.cStockLink
Imports PosLink.cIntegratedPump
Imports System.ComponentModel
Imports PosLink.cWebEpos
Imports CustomControl.KeyboardControl
Imports PosLink.FunctionFlags
Imports EposDatabase.FunctionFlags.cRedeemWebVoucher
Imports PosLink.cPayCode
Imports System.Net.Http
Imports PosLink.cPayCode.PayCodeJsonObjects
Imports PosLink.cPaymentSense
Imports PosLink.cPaymentSense.CommsErrorResponse


Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "HandleCardTypes"

    ''' <summary>
    ''' Dispatches a decoded swipe by eCardType. objMagRules must already hold the rule matched for
    ''' this read, because almost every branch takes its data from OffsetString, and one also uses
    ''' Offset2String. The raw track strings are only used to set the default offset and, for
    ''' unmatched barcode reads, as the barcode itself. The transaction, clerk, key event args and
    ''' display objects are passed through ByRef to the engine methods, so any changes those methods
    ''' make to them reach the caller. The engine's mode and logon state may change as a result.
    ''' </summary>
    Private Sub HandleCardTypes(
                               ByRef objJournal As CustomControl.CustomJournal,
                               ByRef objTrans As cTransaction,
                               ByVal eSwipeType As cKeyboardWedge.ReaderTypes,
                               ByVal eCardType As cMagCardConfig.eNumCardTypes,
                               ByVal objMagRules As cMagCardConfig,
                               ByVal szTrack1Data As String,
                               ByVal szTrack2Data As String,
                               ByVal szTrack3Data As String,
                               ByRef objCurrentClerk As cClerkRec,
                               ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                               ByRef objRearForm As CustomControl.frmRearScreen,
                               ByVal bUnattended As Boolean,
                               ByVal szRuleDesc As String,
                               ByVal objRearDisplay As cRearDisplay,
                               ByRef objSalesBroadcast As cSalesBroadcast,
                               ByRef objCCTVDevice As cCCTVDevice,
                               objThisEcr As cECRRec)

        ' Records whether an amount was keyed on the keypad before the swipe. Every branch that
        ' builds a media tender receives it together with the amount.
        Dim bBuiltMedia As Boolean = False
        ' Holds the offset string for the branches that test or transform it before use: presales
        ' barcode, open media and the GetCardNo branch.
        Dim szOffset As String = String.Empty

        ' A synthetic keyboard button. The PLU, price-key and macro branches build it so that
        ' HandleKey can process the card exactly as if that key had been pressed.
        Dim objKey As CustomControl.KeyboardControl.cButton
        ' The sale quantity for barcode sales, taken from the keypad when one exists.
        Dim QtyValue As Double = 0
        If Not m_ObjKeyPad Is Nothing Then
            QtyValue = m_ObjKeyPad.QtyValue
        End If
        ' Any quantity below 1 is raised to 1, so a blank or zero keypad still sells one item. For
        ' example, 0 becomes 1 and 0.5 becomes 1, while 2 stays 2.
        If QtyValue < 1 Then QtyValue = 1

        ' The keypad amount, read before dispatch so the tender branches can use a value keyed
        ' ahead of the swipe.
        Dim dMediaAmount As Double = KeyPadValue(True)

        ' A nonzero amount marks the media as built from the keypad. For example, an entry of
        ' 10.00 sets the flag and an empty entry leaves it False. A negative amount also counts,
        ' because the test is for anything other than zero.
        If dMediaAmount <> 0 Then
            bBuiltMedia = True
        End If

        ' Only mag reader swipes that matched no rule get the default card type. The rule object
        ' is then told to set its default offset from the three tracks, so the chosen branch still
        ' finds an OffsetString. Barcode reads with no rule stay unset and end up in Case Else.
        If eSwipeType = cKeyboardWedge.ReaderTypes.eMagReaderType AndAlso eCardType = cMagCardConfig.eNumCardTypes.eUnset Then
            eCardType = cGlobalOptions.GetOption.m_eDefaultCardType
            objMagRules.SetDefaultOffsetString(szTrack1Data, szTrack2Data, szTrack3Data)
        End If

        ' Each card type has its own guard clause. Nothing here returns a result, so error text is
        ' shown locally and the caller only sees the side effects.
        Select Case eCardType

            ' This reward lookup needs an active logon, a nonempty offset, a real clerk (ClerkID
            ' above 0) and any screen other than the menu. If any check fails, the swipe is
            ' ignored silently.
            Case cMagCardConfig.eNumCardTypes.eEmployeeRewards
                If isLoggedOn() AndAlso objMagRules.OffsetString.Length > 0 AndAlso Not objCurrentClerk Is Nothing AndAlso objCurrentClerk.ClerkID > 0 AndAlso CurrentMode <> eMode.eMenu Then
                    EmployeeRewards_Function(Nothing, objKeyEventArgs, objMagRules.OffsetString, objCurrentClerk, objTrans, objRearForm, objJournal, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                End If

            Case cMagCardConfig.eNumCardTypes.eEagleEyeRewards
                If isLoggedOn() AndAlso objMagRules.OffsetString.Length > 0 AndAlso Not objCurrentClerk Is Nothing AndAlso objCurrentClerk.ClerkID > 0 AndAlso CurrentMode <> eMode.eMenu Then
                    ' Uses the same guard as the previous branch. Errors are shown with the title
                    ' and text the loyalty result supplies, and a Nothing result is ignored.
                    Dim objeagleEyeResult As cEnterLoyaltyDetailsResult = EnterEagleEyeReawrdCardDetails(objJournal, objTrans, objMagRules.OffsetString, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, True, objRearDisplay, objCCTVDevice, objSalesBroadcast, objThisEcr)
                    If Not objeagleEyeResult Is Nothing Then
                        If objeagleEyeResult.m_bError Then
                            If Not bUnattended Then SafeShowMsgBox(objeagleEyeResult.m_szMsgBoxTitleText, objeagleEyeResult.m_szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                        End If
                    End If
                End If

            ' Shares the guard above. The call passes the offset as the card number along with
            ' fixed arguments whose meaning lies in the called method.
            Case cMagCardConfig.eNumCardTypes.eAtreemoLoyalty
                If isLoggedOn() AndAlso objMagRules.OffsetString.Length > 0 AndAlso Not objCurrentClerk Is Nothing AndAlso objCurrentClerk.ClerkID > 0 AndAlso CurrentMode <> eMode.eMenu Then

                    Dim objeagleEyeResult As cEnterLoyaltyDetailsResult = EnterAtreemoLoyaltyDetails(objJournal, objTrans, objMagRules.OffsetString, -1, False, objCurrentClerk, objKeyEventArgs, objRearForm, True, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, True, objThisEcr)
                    If Not objeagleEyeResult Is Nothing Then
                        If objeagleEyeResult.m_bError Then
                            If Not bUnattended Then SafeShowMsgBox(objeagleEyeResult.m_szMsgBoxTitleText, objeagleEyeResult.m_szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                        End If
                    End If

                End If

            ' Tender branches like this one all hand the swipe to TriggerGiftCardMediaFromSwipe
            ' with identical arguments except the media type. That includes the keypad amount and
            ' its built flag. Any clerk or mode checks live in that method, not here.
            Case cMagCardConfig.eNumCardTypes.eGiftMediaCard2
                TriggerGiftCardMediaFromSwipe(objJournal, Nothing, objTrans, bBuiltMedia, dMediaAmount, objCurrentClerk, objMagRules, cMediaRec.eNumMediaTypes.eGiftMediaCard2, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, eSwipeType)

            Case cMagCardConfig.eNumCardTypes.ePayRunnerCard
                TriggerGiftCardMediaFromSwipe(objJournal, Nothing, objTrans, bBuiltMedia, dMediaAmount, objCurrentClerk, objMagRules, cMediaRec.eNumMediaTypes.ePayRunnerMedia, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, eSwipeType)

            Case cMagCardConfig.eNumCardTypes.eAutologPlatinum
                TriggerGiftCardMediaFromSwipe(objJournal, Nothing, objTrans, bBuiltMedia, dMediaAmount, objCurrentClerk, objMagRules, cMediaRec.eNumMediaTypes.eAutologPlatinum, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, eSwipeType)

            ' Needs only a real clerk, not a full logon check. The offset goes to
            ' SwipeTrackPickupCard, and the shared error pattern below reports failures.
            Case cMagCardConfig.eNumCardTypes.eCollectionDelivery
                If Not objCurrentClerk Is Nothing AndAlso objCurrentClerk.ClerkID > 0 Then
                    Dim objKEyResult As KEYRETURN_STRUCT = SwipeTrackPickupCard(objJournal, objCurrentClerk, objTrans, objMagRules.OffsetString, objRearForm, bUnattended, objKeyEventArgs, objRearDisplay, objSalesBroadcast, objCCTVDevice)
                    ' The shared error pattern: a box appears only for ResultError with nonempty
                    ' text. A Nothing or empty title falls back to the localized "Error", so the
                    ' dialog always has a caption.
                    If objKEyResult.iRetCode = eNumRetCode.ResultError AndAlso objKEyResult.szText.Length > 0 Then
                        Dim szCaption As String = objKEyResult.szMsgBoxTitleText
                        If szCaption Is Nothing Then szCaption = String.Empty
                        If szCaption.Length = 0 Then szCaption = cUsrTxt.Txt("Error")
                        If Not bUnattended Then SafeShowMsgBox(szCaption, objKEyResult.szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If
                End If

            ' When eFunctionKeysOnChangeScreen is set, this swipe is refused and the user is told
            ' a function key is needed first. Otherwise the stamp-card details are entered against
            ' objTrans.
            Case cMagCardConfig.eNumCardTypes.ePowerBoardLoyalty
                If Not objCurrentClerk Is Nothing AndAlso objCurrentClerk.ClerkID > 0 Then
                    If Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eFunctionKeysOnChangeScreen) Then
                        Dim objeagleEyeResult As cEnterLoyaltyDetailsResult = EnterEagleEyeStampCardDetails(objJournal, objTrans, objMagRules.OffsetString, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, True, objRearDisplay, objCCTVDevice, objSalesBroadcast, objThisEcr)
                        ' Only m_bError triggers the message. The title is always the localized
                        ' "Error" rather than the one from the result.
                        If objeagleEyeResult.m_bError Then
                            If Not bUnattended Then SafeShowMsgBox(cUsrTxt.Txt("Error"), objeagleEyeResult.m_szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                        End If
                    Else
                        If Not bUnattended Then SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Function Key Required First"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If
                End If

            ' Uses the same flag gate and clerk check as the previous branch, but calls the
            ' external loyalty entry with two extra False flags.
            Case cMagCardConfig.eNumCardTypes.eExternalLoyaltyCard
                If Not objCurrentClerk Is Nothing AndAlso objCurrentClerk.ClerkID > 0 Then
                    If Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eFunctionKeysOnChangeScreen) Then
                        Dim objeagleEyeResult As cEnterLoyaltyDetailsResult = EnterExternalLoyaltyDetails(objJournal, objTrans, objMagRules.OffsetString, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, False, False, objRearDisplay, objCCTVDevice, objSalesBroadcast, objThisEcr)
                        If objeagleEyeResult.m_bError Then
                            If Not bUnattended Then SafeShowMsgBox(cUsrTxt.Txt("Error"), objeagleEyeResult.m_szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                        End If
                    Else
                        If Not bUnattended Then SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Function Key Required First"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If
                End If

            Case cMagCardConfig.eNumCardTypes.eGiftCard
                TriggerGiftCardMediaFromSwipe(objJournal, Nothing, objTrans, bBuiltMedia, dMediaAmount, objCurrentClerk, objMagRules, cMediaRec.eNumMediaTypes.eGiftCard, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, eSwipeType)

            ' Sends the offset to HandlePreSalesBarcodeScan. An empty offset means the matched
            ' rule extracted nothing, and that is reported with a fixed, unlocalized message.
            Case cMagCardConfig.eNumCardTypes.ePreSalesBarcode
                If Not objCurrentClerk Is Nothing AndAlso objCurrentClerk.ClerkID > 0 Then
                    szOffset = objMagRules.OffsetString
                    If szOffset.Length > 0 Then
                        Dim objKEyResult As KEYRETURN_STRUCT = HandlePreSalesBarcodeScan(objJournal, objTrans, szOffset, objRearForm, bUnattended, objCurrentClerk, Nothing, False, objRearDisplay, objSalesBroadcast, objCCTVDevice)
                        If objKEyResult.iRetCode = eNumRetCode.ResultError AndAlso objKEyResult.szText.Length > 0 Then
                            Dim szCaption As String = objKEyResult.szMsgBoxTitleText
                            If szCaption Is Nothing Then szCaption = String.Empty
                            If szCaption.Length = 0 Then szCaption = cUsrTxt.Txt("Error")
                            If Not bUnattended Then SafeShowMsgBox(szCaption, objKEyResult.szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                        End If
                    Else
                        If Not bUnattended Then SafeShowMsgBox("Error", "No PreSales Barcode From Rule", 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If
                End If

            Case cMagCardConfig.eNumCardTypes.eGiftMediaCard
                TriggerGiftCardMediaFromSwipe(objJournal, Nothing, objTrans, bBuiltMedia, dMediaAmount, objCurrentClerk, objMagRules, cMediaRec.eNumMediaTypes.eGiftMediaCard, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, eSwipeType)

            Case cMagCardConfig.eNumCardTypes.ePayCard
                TriggerGiftCardMediaFromSwipe(objJournal, Nothing, objTrans, bBuiltMedia, dMediaAmount, objCurrentClerk, objMagRules, cMediaRec.eNumMediaTypes.ePayCard, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, eSwipeType)

            ' Clocking cards do three jobs: unlocking a locked kiosk, opening kiosk admin for
            ' permitted clerks, and otherwise clocking the clerk on or off. bDoLogon starts True
            ' and is cleared by every path that has already consumed the swipe.
            Case cMagCardConfig.eNumCardTypes.eClockingCard
                Dim bDoLogon As Boolean = True
                ' Kiosk-only handling. On any other POS mode the card goes straight to the clock
                ' logon at the end of this branch.
                If mainModule.gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.eKiosk Then
                    ' A locked terminal always consumes the swipe here, whether or not the unlock
                    ' succeeds, so a locked kiosk never runs a clock logon.
                    If Not m_objTerminalLock Is Nothing AndAlso m_objTerminalLock.TerminalLocked Then
                        ' The offset string is offered as the clerk's unlock credential. On
                        ' success, if the engine is still in the menu, the kiosk clerk is logged
                        ' on automatically.
                        If m_objTerminalLock.UnlockByClerk(objMagRules.OffsetString) Then
                            bDoLogon = False
                            If CurrentMode = eMode.eMenu Then
                                If CanClerkOnOffMode(False) Then
                                    ' Logs on with a fixed clerk code, the kiosk auto-logon type
                                    ' and a caller tag used by LogonLogoff. The mode only changes
                                    ' if that logon reports success.
                                    If LogonLogoff(objJournal,
                                       CStr(999999998L),
                                       cClerkRec.eLogonType.eKioskAutoLogon,
                                       False,
                                       False,
                                       True,
                                       False,
                                       True,
                                       objRearForm,
                                       bUnattended,
                                       objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "HandleCardTypes",
                                       objThisEcr, False) Then
                                        ' The mode is switched before the relayout, and
                                        ' SafeDoLayout is given the previous mode, eMenu,
                                        ' alongside the transaction.
                                        CurrentMode = eMode.eSalesMode
                                        SafeDoLayout(eMode.eMenu, objTrans)
                                    End If
                                End If
                            End If
                        Else
                            ' A failed unlock leaves the terminal locked and the swipe unused, so
                            ' no clock logon happens either.
                            bDoLogon = False
                        End If
                    End If
                    ' An unlocked kiosk in sales mode treats the card as a request for kiosk
                    ' admin. The clerk is looked up by swipe code and must have a security record
                    ' that allows kiosk management.
                    If bDoLogon AndAlso CurrentMode = eMode.eSalesMode Then
                        Dim objClerk As cClerkRec = New cClerk().FindClerkBySwipeCardCode(objMagRules.OffsetString)
                        If Not objClerk Is Nothing Then
                            ' The security level is resolved for this ECR, because a clerk's level
                            ' can depend on the terminal.
                            Dim objSecurity As cClerkSecurityRec = New cClerkSecurity().FindCache(objClerk.SecurityLevel(mainModule.gblOptions.cThisECR))
                            If Not objSecurity Is Nothing Then
                                If objSecurity.m_bAllowKioskManagement Then
                                    LoadKioskAdmin(objJournal, objClerk.ClerkID, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, objThisEcr)
                                Else
                                    If Not bUnattended Then
                                        SafeShowMsgBox(cUsrTxt.Txt("Clerk Error"), cUsrTxt.Txt("Kiosk Management Not Permitted"), 20, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                    End If
                                End If
                            Else
                                If Not bUnattended Then
                                    SafeShowMsgBox(cUsrTxt.Txt("Clerk Error"), cUsrTxt.Txt("No Clerk Security"), 20, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                End If
                            End If
                        Else
                            If Not bUnattended Then
                                SafeShowMsgBox(cUsrTxt.Txt("Clerk Error"), cUsrTxt.Txt("Clerk Not Found"), 20, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                            End If
                        End If
                        ' The admin path always consumes the swipe, whatever the lookup finds. An
                        ' unlocked kiosk outside sales mode keeps bDoLogon and falls through to
                        ' the clock logon.
                        bDoLogon = False
                    End If
                End If

                ' Clock logon runs only when no kiosk path consumed the swipe, clerk mode changes
                ' are currently allowed, and the offset is nonempty. Its return value is not
                ' checked.
                If bDoLogon AndAlso CanClerkOnOffMode(False) Then
                    If objMagRules.OffsetString.Length > 0 Then
                        LogonLogoff(objJournal,
                                    objMagRules.OffsetString,
                                    cClerkRec.eLogonType.eClockMode,
                                    False,
                                    False,
                                    True,
                                    False,
                                    False,
                                    objRearForm,
                                    bUnattended,
                                    objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "HandleCardTYpes2",
                                    objThisEcr, False)
                    End If
                End If

            Case cMagCardConfig.eNumCardTypes.eGiftCard1
                TriggerGiftCardMediaFromSwipe(objJournal, Nothing, objTrans, bBuiltMedia, dMediaAmount, objCurrentClerk, objMagRules, cMediaRec.eNumMediaTypes.eGiftCard1, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, eSwipeType)

            ' Tenders the swipe as the media record of type eMedia7. The offset is passed as the
            ' card data and the keypad amount as the tender value.
            Case cMagCardConfig.eNumCardTypes.eOpenMedia
                If isLoggedOn() AndAlso Not objCurrentClerk Is Nothing AndAlso objCurrentClerk.ClerkID > 0 Then
                    szOffset = objMagRules.OffsetString
                    If szOffset.Length > 0 Then

                        ' FindMediaType returns Nothing when no media of this type is configured.
                        ' The else branch reports that case, naming the type.
                        Dim Type As cMediaRec.eNumMediaTypes = cMediaRec.eNumMediaTypes.eMedia7
                        Dim objMedia As cMediaRec = New cMedia().FindMediaType(Type)

                        If Not objMedia Is Nothing Then
                            ' HandleMediaButton receives the reader type and the built flag, so it
                            ' can tell a keyed amount from an unkeyed one. Voucher system eNone
                            ' marks this as a plain media tender.
                            Dim objKEyResult As KEYRETURN_STRUCT = HandleMediaButton(objJournal, objTrans,
                                                          objMedia.m_lMediaNo, Nothing, dMediaAmount,
                                                          False, szOffset, eSwipeType, False, bBuiltMedia, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, False, objRearDisplay, objSalesBroadcast, objCCTVDevice, enumVoucherSystem.eNone, String.Empty, mainModule.gblOptions.cThisECR)
                            If objKEyResult.iRetCode = eNumRetCode.ResultError AndAlso objKEyResult.szText.Length > 0 Then
                                Dim szCaption As String = objKEyResult.szMsgBoxTitleText
                                If szCaption Is Nothing Then szCaption = String.Empty
                                If szCaption.Length = 0 Then szCaption = cUsrTxt.Txt("Error")
                                If Not bUnattended Then SafeShowMsgBox(szCaption, objKEyResult.szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                            End If
                        Else
                            If Not bUnattended Then SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("No #1 Media Found", cMediaRec.TypeString(Type)), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                        End If

                    End If
                End If

            ' The offset must convert to a positive table number. For example, an offset
            ' converting to 12 opens table 12, and a result of 0 or less does nothing.
            Case cMagCardConfig.eNumCardTypes.eOpenTable
                If Not objCurrentClerk Is Nothing AndAlso objCurrentClerk.ClerkID > 0 Then
                    Dim lTableNo As Long = 0

                    lTableNo = StringToLong((objMagRules.OffsetString))
                    If lTableNo > 0 Then
                        OpenTable(objJournal, objTrans, cTransaction.eTrackType.eTTOpenTable, True, lTableNo, False, True, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, False, String.Empty, String.Empty, Nothing, objRearDisplay, objSalesBroadcast, objCCTVDevice)
                    End If
                End If

            ' Differs from the open-table branch only in the running-total track type and one flag
            ' argument passed as True instead of False.
            Case cMagCardConfig.eNumCardTypes.eRunningTotalTable
                If Not objCurrentClerk Is Nothing AndAlso objCurrentClerk.ClerkID > 0 Then
                    Dim lTableNo As Long = 0

                    lTableNo = StringToLong((objMagRules.OffsetString))
                    If lTableNo > 0 Then
                        OpenTable(objJournal, objTrans, cTransaction.eTrackType.eTTRunningTotal, True, lTableNo, False, True, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, True, String.Empty, String.Empty, Nothing, objRearDisplay, objSalesBroadcast, objCCTVDevice)
                    End If
                End If

            ' Voucher branches like this one pass the offset to RedeemWebVoucherProc, along with
            ' the enumVoucherSystem value for that card type. The shared error pattern then
            ' reports failures. None of them checks the clerk here.
            Case cMagCardConfig.eNumCardTypes.eWebVoucher2
                If isLoggedOn() AndAlso objMagRules.OffsetString.Length > 0 Then
                    Dim objKEyResult As cRedeemVoucherResult = RedeemWebVoucherProc(enumVoucherSystem.eWebVoucher2, objJournal, Nothing, objTrans, False, objMagRules.OffsetString, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, mainModule.gblOptions.cThisECR, False)
                    If objKEyResult.iRetCode = eNumRetCode.ResultError AndAlso objKEyResult.szText.Length > 0 Then
                        Dim szCaption As String = objKEyResult.szMsgBoxTitleText
                        If szCaption Is Nothing Then szCaption = String.Empty
                        If szCaption.Length = 0 Then szCaption = cUsrTxt.Txt("Error")
                        If Not bUnattended Then SafeShowMsgBox(szCaption, objKEyResult.szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If
                End If

            Case cMagCardConfig.eNumCardTypes.eGenieMediaCard
                TriggerGiftCardMediaFromSwipe(objJournal, Nothing, objTrans, bBuiltMedia, dMediaAmount, objCurrentClerk, objMagRules, cMediaRec.eNumMediaTypes.eGenieMediaCard, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, eSwipeType)

            ' Sells the offset as a barcode, but only in sales mode with a real clerk and an
            ' active logon. The keypad quantity, raised to at least 1 above, is passed as the
            ' quantity.
            Case cMagCardConfig.eNumCardTypes.eOpenBarcode
                If CurrentMode = eMode.eSalesMode AndAlso Not objCurrentClerk Is Nothing AndAlso objCurrentClerk.ClerkID > 0 Then
                    Dim szBarCode As String = objMagRules.OffsetString
                    If szBarCode.Length > 0 AndAlso isLoggedOn() Then
                        ' The last argument is True here, while the unmatched-barcode path in Case
                        ' Else passes False for the raw scan.
                        Dim objKEyResult As KEYRETURN_STRUCT = SellBarCode(objJournal, Nothing, objTrans, szBarCode, QtyValue, False, objKeyEventArgs, objRearForm, bUnattended, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, True)
                        If objKEyResult.iRetCode = eNumRetCode.ResultError AndAlso objKEyResult.szText.Length > 0 Then
                            If Not bUnattended Then SafeShowMsgBox(cUsrTxt.Txt("Error"), objKEyResult.szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                        End If
                    End If
                End If

            Case cMagCardConfig.eNumCardTypes.ePluPrice ' when plu range set in plu file. - swipe as plu, if price set ok if set on keypad then price on keypad
                ' The offset must convert to a positive PLU number before a key is built. For
                ' example, a value of 1234 makes an eAssignPlu key with offset 1234.
                If CurrentMode = eMode.eSalesMode AndAlso Not objCurrentClerk Is Nothing AndAlso objCurrentClerk.ClerkID > 0 Then
                    Dim lPlu As Long = 0
                    lPlu = StringToLong((objMagRules.OffsetString))
                    If lPlu > 0 Then
                        ' The fixed 1 values are only layout placeholders needed by the button
                        ' constructor. What matters to HandleKey is KeyType and KeyOffset, and
                        ' KeyText labels the action.
                        objKey = New CustomControl.KeyboardControl.cButton(cGlobalOptions.GetOption.m_ButtonColour, 1, 1, 1, 1, cButton.eKeyBoardType.eNum)
                        objKey.KeyType = cButton.enumKeyTypes.eAssignPlu
                        objKey.KeyOffset = lPlu
                        objKey.KeyText = "MagCard Sell Plu: " & lPlu
                        ' The keypad's quantity text is forwarded, or an empty string when there
                        ' is no keypad. A quantity keyed before the swipe is applied just as it
                        ' would be for a real key press.
                        HandleKey(objJournal, objTrans, objKey, False, Nothing, False, If(m_ObjKeyPad Is Nothing, String.Empty, m_ObjKeyPad.QtyText), String.Empty, eSwipeType, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objThisEcr)
                    End If
                End If

            Case cMagCardConfig.eNumCardTypes.eSellPluAsPriceKey
                ' Unlike the PLU branch, this one is also allowed on the payment screen. The
                ' converted offset becomes the KeyOffset of an eSellPriceKey button.
                If (CurrentMode = eMode.eSalesMode Or CurrentMode = eMode.ePaymentScreen) AndAlso Not objCurrentClerk Is Nothing AndAlso objCurrentClerk.ClerkID > 0 Then
                    Dim lPrice As Long = 0
                    lPrice = StringToLong((objMagRules.OffsetString))
                    If lPrice > 0 Then
                        objKey = New CustomControl.KeyboardControl.cButton(cGlobalOptions.GetOption.m_ButtonColour, 1, 1, 1, 1, cButton.eKeyBoardType.eNum)
                        objKey.KeyType = cButton.enumKeyTypes.eSellPriceKey
                        objKey.KeyOffset = lPrice
                        objKey.KeyText = "MagCard Sell Adjustment: " & lPrice
                        HandleKey(objJournal, objTrans, objKey, False, Nothing, False, If(m_ObjKeyPad Is Nothing, String.Empty, m_ObjKeyPad.QtyText), String.Empty, eSwipeType, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objThisEcr)
                    End If
                End If

            Case cMagCardConfig.eNumCardTypes.eMacro
                ' The offset is read as a macro number and played through HandleKey as an eMacro
                ' key. Non-positive values are ignored.
                If Not objCurrentClerk Is Nothing AndAlso objCurrentClerk.ClerkID > 0 Then
                    Dim lMacro As Long = 0
                    lMacro = StringToLong((objMagRules.OffsetString))
                    If lMacro > 0 Then
                        objKey = New CustomControl.KeyboardControl.cButton(cGlobalOptions.GetOption.m_ButtonColour, 1, 1, 1, 1, cButton.eKeyBoardType.eNum)
                        objKey.KeyType = cButton.enumKeyTypes.eMacro
                        objKey.KeyOffset = lMacro
                        objKey.KeyText = "MagCard Sell Macro: " & lMacro
                        HandleKey(objJournal, objTrans, objKey, False, Nothing, False, If(m_ObjKeyPad Is Nothing, String.Empty, m_ObjKeyPad.QtyText), String.Empty, eSwipeType, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objThisEcr)
                    End If
                End If


            ' Uses the same redemption pattern as the other voucher branches, with the guest
            ' voucher system selected.
            Case cMagCardConfig.eNumCardTypes.eGuestVoucher
                If isLoggedOn() AndAlso objMagRules.OffsetString.Length > 0 Then
                    Dim objKEyResult As cRedeemVoucherResult = RedeemWebVoucherProc(enumVoucherSystem.eGuestVoucher, objJournal, Nothing, objTrans, False, objMagRules.OffsetString, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, mainModule.gblOptions.cThisECR, False)
                    If objKEyResult.iRetCode = eNumRetCode.ResultError AndAlso objKEyResult.szText.Length > 0 Then
                        Dim szCaption As String = objKEyResult.szMsgBoxTitleText
                        If szCaption Is Nothing Then szCaption = String.Empty
                        If szCaption.Length = 0 Then szCaption = cUsrTxt.Txt("Error")
                        If Not bUnattended Then SafeShowMsgBox(szCaption, objKEyResult.szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If
                End If

            Case cMagCardConfig.eNumCardTypes.ePepperTaflovnaRezervation
                ' When the function-key flag is off, the offset is entered as QR loyalty details
                ' against objTrans. Any returned text is treated as an error, whether or not
                ' m_bError is set.
                If isLoggedOn() Then
                    If Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eFunctionKeysOnChangeScreen) Then
                        If objMagRules.OffsetString.Length > 0 Then
                            Dim objResult As cListCheckedinGuestsResult = Nothing
                            ' objResult is passed in as Nothing; the call's own result decides
                            ' what is reported here.
                            Dim objeagleEyeResult As cEnterLoyaltyDetailsResult = EnterPepperQRLoyaltyDetails(objJournal, objTrans, objMagRules.OffsetString, -1, False, objCurrentClerk, objKeyEventArgs, objRearForm, True, bUnattended, objResult, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                            If objeagleEyeResult.m_szText.Length > 0 Then
                                If Not bUnattended Then SafeShowMsgBox(cUsrTxt.Txt("Error"), objeagleEyeResult.m_szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                            End If
                        End If
                    Else
                        If Not bUnattended Then SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Function Key Required First"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If
                End If

            Case cMagCardConfig.eNumCardTypes.eRPSVoucher
                If isLoggedOn() AndAlso objMagRules.OffsetString.Length > 0 Then
                    Dim objKEyResult As cRedeemVoucherResult = RedeemWebVoucherProc(enumVoucherSystem.eRPSVoucher, objJournal, Nothing, objTrans, False, objMagRules.OffsetString, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, mainModule.gblOptions.cThisECR, False)
                    If objKEyResult.iRetCode = eNumRetCode.ResultError AndAlso objKEyResult.szText.Length > 0 Then
                        Dim szCaption As String = objKEyResult.szMsgBoxTitleText
                        If szCaption Is Nothing Then szCaption = String.Empty
                        If szCaption.Length = 0 Then szCaption = cUsrTxt.Txt("Error")
                        If Not bUnattended Then SafeShowMsgBox(szCaption, objKEyResult.szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If
                End If

            Case cMagCardConfig.eNumCardTypes.eEventBrite
                If isLoggedOn() AndAlso objMagRules.OffsetString.Length > 0 Then
                    Dim objKEyResult As cRedeemVoucherResult = RedeemWebVoucherProc(enumVoucherSystem.eEventBrite, objJournal, Nothing, objTrans, False, objMagRules.OffsetString, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, mainModule.gblOptions.cThisECR, False)
                    If objKEyResult.iRetCode = eNumRetCode.ResultError AndAlso objKEyResult.szText.Length > 0 Then
                        Dim szCaption As String = objKEyResult.szMsgBoxTitleText
                        If szCaption Is Nothing Then szCaption = String.Empty
                        If szCaption.Length = 0 Then szCaption = cUsrTxt.Txt("Error")
                        If Not bUnattended Then SafeShowMsgBox(szCaption, objKEyResult.szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If
                End If

            Case cMagCardConfig.eNumCardTypes.eHighroadsTP
                If isLoggedOn() AndAlso objMagRules.OffsetString.Length > 0 Then
                    Dim objKEyResult As cRedeemVoucherResult = RedeemWebVoucherProc(enumVoucherSystem.eHighroadsTP, objJournal, Nothing, objTrans, False, objMagRules.OffsetString, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, mainModule.gblOptions.cThisECR, False)
                    If objKEyResult.iRetCode = eNumRetCode.ResultError AndAlso objKEyResult.szText.Length > 0 Then
                        Dim szCaption As String = objKEyResult.szMsgBoxTitleText
                        If szCaption Is Nothing Then szCaption = String.Empty
                        If szCaption.Length = 0 Then szCaption = cUsrTxt.Txt("Error")
                        If Not bUnattended Then SafeShowMsgBox(szCaption, objKEyResult.szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If
                End If

            Case cMagCardConfig.eNumCardTypes.eChubbies
                If isLoggedOn() AndAlso objMagRules.OffsetString.Length > 0 Then
                    Dim objKEyResult As cRedeemVoucherResult = RedeemWebVoucherProc(enumVoucherSystem.eChubbs, objJournal, Nothing, objTrans, False, objMagRules.OffsetString, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, mainModule.gblOptions.cThisECR, False)
                    If objKEyResult.iRetCode = eNumRetCode.ResultError AndAlso objKEyResult.szText.Length > 0 Then
                        Dim szCaption As String = objKEyResult.szMsgBoxTitleText
                        If szCaption Is Nothing Then szCaption = String.Empty
                        If szCaption.Length = 0 Then szCaption = cUsrTxt.Txt("Error")
                        If Not bUnattended Then SafeShowMsgBox(szCaption, objKEyResult.szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If
                End If

            Case cMagCardConfig.eNumCardTypes.eWebVoucher
                If isLoggedOn() AndAlso objMagRules.OffsetString.Length > 0 Then
                    Dim objKEyResult As cRedeemVoucherResult = RedeemWebVoucherProc(enumVoucherSystem.eWebVoucher, objJournal, Nothing, objTrans, False, objMagRules.OffsetString, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, mainModule.gblOptions.cThisECR, False)
                    If objKEyResult.iRetCode = eNumRetCode.ResultError AndAlso objKEyResult.szText.Length > 0 Then
                        Dim szCaption As String = objKEyResult.szMsgBoxTitleText
                        If szCaption Is Nothing Then szCaption = String.Empty
                        If szCaption.Length = 0 Then szCaption = cUsrTxt.Txt("Error")
                        If Not bUnattended Then SafeShowMsgBox(szCaption, objKEyResult.szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If
                End If

            Case cMagCardConfig.eNumCardTypes.ePayMedia
                TriggerGiftCardMediaFromSwipe(objJournal, Nothing, objTrans, bBuiltMedia, dMediaAmount, objCurrentClerk, objMagRules, cMediaRec.eNumMediaTypes.ePayMedia, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, eSwipeType)

            ' Coupon cards are first looked up remotely to learn the voucher type. The type then
            ' decides whether the code is redeemed as an adjustment voucher or tendered as coupon
            ' media.
            Case cMagCardConfig.eNumCardTypes.eiCouponVoucher
                If isLoggedOn() AndAlso objMagRules.OffsetString.Length > 0 Then
                    Dim _eVoucherTypex As cICouponRequests.eVoucherType = cICouponRequests.eVoucherType.eUnknown
                    Dim objVouchersResult As cICouponRequests.cGetVouchersResult = GetiCouponVouchers(objThisEcr, objMagRules.OffsetString)
                    If Not objVouchersResult Is Nothing Then
                        If Not objVouchersResult.m_arrCoupons Is Nothing Then
                            If objVouchersResult.m_arrCoupons.Length > 0 Then
                                ' The loop keeps only the type of the last coupon in the array.
                                ' For example, coupons typed Media then Adjustment lead to the
                                ' adjustment path.
                                For Each item In objVouchersResult.m_arrCoupons
                                    _eVoucherTypex = item.m_eVoucherType
                                Next
                            Else
                                If Not bUnattended Then SafeShowMsgBox("iCoupon Error", "No Vouchers Found", 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                            End If
                        Else
                            If Not bUnattended Then SafeShowMsgBox("iCoupon Error", "No Vouchers Found", 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                        End If
                    Else
                        If Not bUnattended Then SafeShowMsgBox("iCoupon Error", "Failed To Get Voucher", 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If
                    ' eUnknown covers a failed lookup, an empty or missing coupon list, and an
                    ' unknown type. In those cases only the message above appears and nothing is
                    ' redeemed.
                    Select Case _eVoucherTypex
                        Case cICouponRequests.eVoucherType.eUnknown
                        Case cICouponRequests.eVoucherType.eAdjustment
                            Dim objKEyResult As cRedeemVoucherResult = RedeemWebVoucherProc(enumVoucherSystem.eiCouponVoucher, objJournal, Nothing, objTrans, False, objMagRules.OffsetString, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, mainModule.gblOptions.cThisECR, False)
                            If objKEyResult.iRetCode = eNumRetCode.ResultError AndAlso objKEyResult.szText.Length > 0 Then
                                Dim szCaption As String = objKEyResult.szMsgBoxTitleText
                                If szCaption Is Nothing Then szCaption = String.Empty
                                If szCaption.Length = 0 Then szCaption = cUsrTxt.Txt("Error")
                                If Not bUnattended Then SafeShowMsgBox(szCaption, objKEyResult.szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                            End If
                        Case cICouponRequests.eVoucherType.eMedia
                            ' Media-typed coupons go through the same swipe tender path as gift
                            ' cards, using the eiCouponMedia media type.
                            TriggerGiftCardMediaFromSwipe(objJournal, Nothing, objTrans, bBuiltMedia, dMediaAmount, objCurrentClerk, objMagRules, cMediaRec.eNumMediaTypes.eiCouponMedia, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, eSwipeType)
                    End Select
                End If

            Case cMagCardConfig.eNumCardTypes.eTopUpVoucher1
                If isLoggedOn() AndAlso objMagRules.OffsetString.Length > 0 Then
                    Dim objKEyResult As cRedeemVoucherResult = RedeemWebVoucherProc(enumVoucherSystem.eTopUpVoucher1, objJournal, Nothing, objTrans, False, objMagRules.OffsetString, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, mainModule.gblOptions.cThisECR, False)
                    If objKEyResult.iRetCode = eNumRetCode.ResultError AndAlso objKEyResult.szText.Length > 0 Then
                        Dim szCaption As String = objKEyResult.szMsgBoxTitleText
                        If szCaption Is Nothing Then szCaption = String.Empty
                        If szCaption.Length = 0 Then szCaption = cUsrTxt.Txt("Error")
                        If Not bUnattended Then SafeShowMsgBox(szCaption, objKEyResult.szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If
                End If

            Case cMagCardConfig.eNumCardTypes.eLoyaltyMediaCard
                ' With a clerk logged on, the card is attached as loyalty to the live transaction,
                ' subject to the function-key flag. Without a logon, the else path can run a
                ' complete self-contained loyalty sale.
                If isLoggedOn() Then
                    If Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eFunctionKeysOnChangeScreen) Then
                        If objMagRules.OffsetString.Length > 0 Then
                            Dim objeagleEyeResult As cEnterLoyaltyDetailsResult = EnterStockLinkLoyaltyDetails(objJournal, objTrans, objMagRules.OffsetString, -1, False, False, objCurrentClerk, True, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, EngineEnums.eLoyaltyConfimOption.eDefault)
                            If objeagleEyeResult.m_szText.Length > 0 Then
                                If Not bUnattended Then SafeShowMsgBox(cUsrTxt.Txt("Loyalty Error"), objeagleEyeResult.m_szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                            End If
                        End If
                    Else
                        If Not bUnattended Then SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Function Key Required First"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If
                Else 'Handle loyalty media presentation
                    ' That self-contained sale needs the eAutoLoadLoyaltyMedia flag, a nonempty
                    ' offset, and the engine sitting in the menu.
                    If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eAutoLoadLoyaltyMedia) AndAlso objMagRules.OffsetString.Length > 0 Then
                        If CurrentMode = eMode.eMenu Then 'Only load if in menu.
                            ' The details are fetched with no transaction, because the customer is
                            ' attached to a temporary transaction built below, not to objTrans.
                            Dim objeagleEyeResult As cEnterLoyaltyDetailsResult = EnterStockLinkLoyaltyDetails(objJournal, Nothing, objMagRules.OffsetString, -1, False, False, objCurrentClerk, True, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, EngineEnums.eLoyaltyConfimOption.eDefault)
                            If objeagleEyeResult.m_szText.Length > 0 Then
                                SafeShowMsgBox(cUsrTxt.Txt("Error"), objeagleEyeResult.m_szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                            Else
                                ' Continues only when the lookup reported no error and returned
                                ' loyalty details. The card holder's email is read from the card
                                ' details when present, and otherwise stays empty.
                                If Not objeagleEyeResult.m_bError AndAlso Not objeagleEyeResult.m_objLoyDetails Is Nothing Then
                                    Dim szEmail As String = String.Empty
                                    If Not objeagleEyeResult.m_objCardDetails Is Nothing Then
                                        If Not objeagleEyeResult.m_objCardDetails.LoyaltyCard.CustomerDetails Is Nothing Then
                                            szEmail = objeagleEyeResult.m_objCardDetails.LoyaltyCard.CustomerDetails.Email
                                        End If
                                    End If
                                    ' A fresh transaction carries the loyalty customer and any
                                    ' allowance sale, so the live objTrans is left unchanged. The
                                    ' email and the loyalty email-receipt flag are passed along
                                    ' with the customer.
                                    Dim objTempTrans As cTransaction = New cTransaction()
                                    objTempTrans.AddStockLinkLoyaltyCustomer(Nothing,
                                                                    CurrencySymbolFormatted,
                                                                    objeagleEyeResult.m_objLoyDetails,
                                                                    mainModule.gblOptions.cThisECR,
                                                                    objCurrentClerk,
                                                                    objRearForm,
                                                                    objRearDisplay,
                                                                    cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eBarcodeHouseAccounts),
                                                                    False,
                                                                    objSalesBroadcast,
                                                                    objCCTVDevice,
                                                                    False,
                                                                    String.Empty,
                                                                    False,
                                                                    Nothing,
                                                                    False,
                                                                    True,
                                                                    objKeyEventArgs.SecurityClerkOverride,
                                                                    cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eLoyaltyEmailReceipts),
                                                                    szEmail)

                                    ' The number and position are captured after the customer is
                                    ' added and before any item is sold. SendLoyaltyInfo then
                                    ' receives the values from that point.
                                    Dim lTransNo As Long = objTempTrans.GenerateTransactionNo()
                                    Dim lPos As Integer = objTempTrans.TransactionPos

                                    Dim dPrice As Double = 0.0
                                    ' A positive PeriodAllowancePlu means an allowance item must
                                    ' be sold and tendered with loyalty media. Zero or less skips
                                    ' straight to sending the loyalty info.
                                    If objeagleEyeResult.m_objLoyDetails.PeriodAllowancePlu > 0 Then
                                        Dim objPlu As cPluRec = New cPlu().FindCache(objeagleEyeResult.m_objLoyDetails.PeriodAllowancePlu)
                                        If Not objPlu Is Nothing Then
                                            Dim objMedia As cMediaRec = Nothing
                                            ' Scans the cached media table for a record of type
                                            ' eLoyalty and stops at the first one found. Hashtable
                                            ' enumeration order is not defined, so with several
                                            ' such records the one chosen is not fixed.
                                            Dim objMediaList As Hashtable = New cMedia().GetCache
                                            If Not objMediaList Is Nothing Then
                                                Dim Enumerator As IDictionaryEnumerator = objMediaList.GetEnumerator()
                                                Do While (Enumerator.MoveNext())
                                                    Dim de As DictionaryEntry
                                                    de = Enumerator.Current
                                                    Dim objMed As cMediaRec = CType(de.Value, cMediaRec)
                                                    If objMed.MediaType = cMediaRec.eNumMediaTypes.eLoyalty Then
                                                        objMedia = objMed
                                                        Exit Do
                                                    End If
                                                Loop
                                            End If
                                            If Not objMedia Is Nothing Then
                                                ' The price for a quantity of 1 is taken at this
                                                ' terminal's price level before selling, so the same
                                                ' value goes to both the sale and the loyalty
                                                ' tender.
                                                dPrice = GetPluValue(objTrans, ThisPriceLevel(objTrans, mainModule.gblOptions.cThisECR), objPlu, 1).m_dPrice
                                                ' A Nothing m_objTransItem means the PLU was not
                                                ' added. Only a successful add continues to the
                                                ' tender.
                                                If Not SellPlu(objJournal, objTempTrans, 1, objPlu, dPrice, Nothing, String.Empty, False, False, 0, False, -1, -1, 0, 0, String.Empty, False, True,
                                                               ThisPriceLevel(objTrans, mainModule.gblOptions.cThisECR), 0, String.Empty, False, 0, 0, False,
                                                               objCurrentClerk, objKeyEventArgs, False, objRearForm, bUnattended, mainModule.gblOptions.cThisECR.EcrLocation, 0, String.Empty,
                                                               mainModule.gblOptions.objClerkSecurity, True, Nothing, cTransItem.eAddSource.eNone, objSalesBroadcast, objRearDisplay, objCCTVDevice,
                                                               mainModule.gblOptions.cThisECR, String.Empty, 0, True, Nothing).m_objTransItem Is Nothing Then
                                                    ' The loyalty media is tendered for exactly the
                                                    ' item's price, which settles the temporary sale.
                                                    Dim objMediaCardResult As cMediaCardResult = HandleStockLinkLoyaltyMedia(mainModule.gblOptions.cThisECR, objJournal, objTempTrans, dPrice, objMedia, True, objCurrentClerk, objKeyEventArgs, objRearForm,
                                        bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                                                    If objMediaCardResult.m_iRetCode = eNumRetCode.ResultOK Then
                                                        ' Loyalty info is sent only after the tender returns
                                                        ' ResultOK. A failed tender shows its text, if any,
                                                        ' and sends nothing.
                                                        SendLoyaltyInfo(mainModule.gblOptions.cThisECR, objTempTrans, lPos, lTransNo, False, cLog.eLogType.eNone, GetCurrentSession)
                                                    Else
                                                        If objMediaCardResult.m_szText.Length > 0 Then
                                                            SafeShowMsgBox(cUsrTxt.Txt("Error"), objMediaCardResult.m_szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                                        End If
                                                    End If
                                                Else
                                                    ' Each failure here sets m_bError on the result. The
                                                    ' confirmation dialog below can still appear,
                                                    ' because it only checks m_bConfirmationShown.
                                                    objeagleEyeResult.m_bError = True
                                                    SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Failed To Add Plu #1", objPlu.Description), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                                End If
                                            Else
                                                objeagleEyeResult.m_bError = True
                                                SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("No Loyalty Media Found"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                            End If
                                        Else
                                            objeagleEyeResult.m_bError = True
                                            SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Plu Not Found #1", CStr(objeagleEyeResult.m_objLoyDetails.PeriodAllowancePlu)), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                        End If
                                    Else
                                        'No plu & media to sell - just add loyalty info to trans.
                                        SendLoyaltyInfo(mainModule.gblOptions.cThisECR, objTempTrans, lPos, lTransNo, False, cLog.eLogType.eNone, GetCurrentSession)
                                    End If
                                    ' Shows the customer's card confirmation picture unless the
                                    ' lookup already displayed it or the swipe is unattended. The
                                    ' form is disposed once the modal dialog closes.
                                    If Not objeagleEyeResult.m_bConfirmationShown Then
                                        If Not bUnattended Then
                                            Dim objForm As New frmConfirmLoyaltyPicture(objeagleEyeResult.m_objCardDetails, False)
                                            objForm.ShowDialog(m_ObjBaseForm)
                                            objForm.Dispose()
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

            Case cMagCardConfig.eNumCardTypes.eThankQCard
                ' Needs only a logon and a nonempty offset. Any returned text is shown as an
                ' error.
                If isLoggedOn() AndAlso objMagRules.OffsetString.Length > 0 Then
                    Dim objeagleEyeResult As cEnterLoyaltyDetailsResult = EnterThankQDetails(objJournal, objTrans, objMagRules.OffsetString, False, objCurrentClerk, objKeyEventArgs, objRearForm, True, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, objThisEcr)
                    If objeagleEyeResult.m_szText.Length > 0 Then
                        SafeShowMsgBox(cUsrTxt.Txt("Error"), objeagleEyeResult.m_szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If
                End If

            Case cMagCardConfig.eNumCardTypes.ePlaytechNeonCard
                ' Follows the same structure as the other flag-gated loyalty branches: a logon is
                ' required, the function-key flag blocks the swipe, and an empty offset is
                ' ignored.
                If isLoggedOn() Then
                    If Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eFunctionKeysOnChangeScreen) Then
                        If objMagRules.OffsetString.Length > 0 Then
                            Dim objeagleEyeResult As cEnterLoyaltyDetailsResult = EnterPlaytechNeonCustomerDetails(objJournal, objTrans, objMagRules.OffsetString, -1, False, objCurrentClerk, objKeyEventArgs, objRearForm, True, bUnattended, Nothing, objRearDisplay, objCCTVDevice, objSalesBroadcast, True, objThisEcr, True, False)
                            If objeagleEyeResult.m_szText.Length > 0 Then
                                SafeShowMsgBox(cUsrTxt.Txt("Error"), objeagleEyeResult.m_szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                            End If
                        End If
                    Else
                        SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Function Key Required First"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If
                End If

            Case cMagCardConfig.eNumCardTypes.eBallyHooLoyalty
                If isLoggedOn() Then
                    If Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eFunctionKeysOnChangeScreen) Then
                        If objMagRules.OffsetString.Length > 0 Then
                            Dim objeagleEyeResult As cEnterLoyaltyDetailsResult = Enter5LoyaltyDetails(objJournal, objTrans, objMagRules.OffsetString, -1, False, objCurrentClerk, objKeyEventArgs, objRearForm, True, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, objThisEcr)
                            If objeagleEyeResult.m_szText.Length > 0 Then
                                SafeShowMsgBox(cUsrTxt.Txt("Error"), objeagleEyeResult.m_szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                            End If
                        End If
                    Else
                        SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Function Key Required First"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If
                End If

            Case cMagCardConfig.eNumCardTypes.eCOMOLoyaltyCard
                If isLoggedOn() Then
                    If Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eFunctionKeysOnChangeScreen) Then
                        If objMagRules.OffsetString.Length > 0 Then
                            Dim objeagleEyeResult As cEnterLoyaltyDetailsResult = EnterComoLoyaltyDetails(objJournal, objTrans, objMagRules.OffsetString, -1, False, objCurrentClerk, objKeyEventArgs, objRearForm, True, objRearDisplay, objCCTVDevice, objSalesBroadcast, bUnattended)
                            If objeagleEyeResult.m_szText.Length > 0 Then
                                SafeShowMsgBox(cUsrTxt.Txt("Error"), objeagleEyeResult.m_szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                            End If
                        End If
                    Else
                        SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Function Key Required First"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If
                End If

            ' Here the card number is extracted from the offset with GetCardNo, and a second rule
            ' offset supplies the loyalty PLU.
            Case cMagCardConfig.eNumCardTypes.eMedia7

                If Not objCurrentClerk Is Nothing AndAlso objCurrentClerk.ClerkID > 0 Then
                    If Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eFunctionKeysOnChangeScreen) Then
                        If objMagRules.OffsetString.Length > 0 Then
                            szOffset = GetCardNo(objMagRules.OffsetString)
                            Dim lLoyaltyPlu As Long = -1
                            ' The -1 default is always replaced by the converted second offset, so
                            ' the PLU passed on is whatever StringToLong returns for
                            ' Offset2String.
                            lLoyaltyPlu = StringToLong((objMagRules.Offset2String))

                            Dim objeagleEyeResult As cEnterLoyaltyDetailsResult = EnterStockLinkLoyaltyDetails(objJournal, objTrans, szOffset, lLoyaltyPlu, False, False, objCurrentClerk, True, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, EngineEnums.eLoyaltyConfimOption.eDefault)
                            ' Unlike the neighbouring loyalty branches, text is shown only when
                            ' m_bError is also set.
                            If objeagleEyeResult.m_bError AndAlso objeagleEyeResult.m_szText.Length > 0 Then
                                SafeShowMsgBox(cUsrTxt.Txt("Error"), objeagleEyeResult.m_szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                            End If
                        End If
                    Else
                        SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Function Key Required First"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If

                End If

            Case cMagCardConfig.eNumCardTypes.eMedia3
                TriggerGiftCardMediaFromSwipe(objJournal, Nothing, objTrans, bBuiltMedia, dMediaAmount, objCurrentClerk, objMagRules, cMediaRec.eNumMediaTypes.eMedia3, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, eSwipeType)

            Case cMagCardConfig.eNumCardTypes.eMedia2
                TriggerGiftCardMediaFromSwipe(objJournal, Nothing, objTrans, bBuiltMedia, dMediaAmount, objCurrentClerk, objMagRules, cMediaRec.eNumMediaTypes.eMedia2, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, eSwipeType)

            Case cMagCardConfig.eNumCardTypes.eMedia8
                TriggerGiftCardMediaFromSwipe(objJournal, Nothing, objTrans, bBuiltMedia, dMediaAmount, objCurrentClerk, objMagRules, cMediaRec.eNumMediaTypes.eMedia8, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, eSwipeType)

            Case cMagCardConfig.eNumCardTypes.eMedia9
                TriggerGiftCardMediaFromSwipe(objJournal, Nothing, objTrans, bBuiltMedia, dMediaAmount, objCurrentClerk, objMagRules, cMediaRec.eNumMediaTypes.eMedia9, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, eSwipeType)

            ' The offset holds a logic group code followed by voucher barcodes, separated by
            ' semicolons. The group is loaded first and each voucher is then redeemed against it.
            Case cMagCardConfig.eNumCardTypes.eLogicGroup
                Dim arrSplit() As String

                If isLoggedOn() Then

                    If Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eFunctionKeysOnChangeScreen) Then
                        If objMagRules.OffsetString.Length > 0 Then
                            ' For example, "G1;V1;;V2" splits into G1, V1, an empty entry and V2.
                            ' G1 is loaded, V1 and V2 are redeemed, and the empty entry is
                            ' skipped.
                            arrSplit = objMagRules.OffsetString.Split(";"c)
                            Dim bLogicGroupLoaded As Boolean = False
                            Dim lFailedVouchers As Integer = 0
                            For m As Integer = 0 To arrSplit.Length - 1
                                If Not arrSplit(m) Is Nothing AndAlso arrSplit(m).Length > 0 Then
                                    ' Only index 0 loads the group. If the offset starts with ";",
                                    ' index 0 is empty, the group is never loaded, and every
                                    ' voucher is skipped without a message.
                                    If m = 0 Then    'Load Logic Group and show details pop up.
                                        Dim objResult As KEYRETURN_STRUCT = EnterLogicGroupDetails(objJournal, objTrans, arrSplit(m), objCurrentClerk, objKeyEventArgs, objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                                        If objResult.iRetCode = eNumRetCode.ResultError Then
                                            If objResult.szText.Length > 0 Then
                                                SafeShowMsgBox(cUsrTxt.Txt("Error"), objResult.szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                            End If
                                            ' A failed group load ends the whole method, so none
                                            ' of the following vouchers are tried.
                                            Return
                                        Else
                                            bLogicGroupLoaded = True
                                        End If

                                    Else 'Not 'm' 0 so a voucher barcode.
                                        If bLogicGroupLoaded = True Then 'The logic group is loaded, so redeem the voucher.
                                            Dim objRedeemResult As KEYRETURN_STRUCT = RedeemLogicGroupVoucher_Function(objJournal, objTrans, Nothing, arrSplit(m), False, objKeyEventArgs, objRearForm, objCurrentClerk, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                                            If objRedeemResult.iRetCode = eNumRetCode.ResultError Then
                                                ' Only the first failed voucher produces a message,
                                                ' so a run of failures leads to a single box. Later
                                                ' failures are only counted.
                                                If lFailedVouchers = 0 Then 'Just show the first result - it'll usually say insufficient credit or no treatmedia found.
                                                    SafeShowMsgBox(cUsrTxt.Txt("Error"), objRedeemResult.szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                                End If
                                                lFailedVouchers += 1 'Add one to failed vouchers,
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Else
                        SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Function Key Required First"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If

                End If

            ' Reached for any card type without its own branch, including an unset type from a
            ' barcode reader. Barcode reads are sold as items, and other reader types report that
            ' no rule matched.
            Case Else
                If eSwipeType = cKeyboardWedge.ReaderTypes.eBarReaderType Then
                    ' Unmatched barcodes are acted on only in sales mode. In any other mode the
                    ' scan is ignored without a message.
                    If CurrentMode = eMode.eSalesMode Then
                        ' A kiosk that is not logged on first logs on the kiosk clerk with the
                        ' fixed code, so an unattended scan can start a sale.
                        If mainModule.gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.eKiosk Then
                            If Not isLoggedOn() Then
                                LogonLogoff(objJournal,
                                            CStr(999999998L),
                                            cClerkRec.eLogonType.eKioskAutoLogon,
                                            False,
                                            False,
                                            False,
                                            True,
                                            True,
                                            objRearForm,
                                            bUnattended,
                                            objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "HandleCardTypes3",
                                            objThisEcr, False)
                            End If
                            ' Logon is checked again because the auto-logon above may have failed.
                            ' That failure is reported instead of selling.
                            If isLoggedOn() Then 'The bar code scanning wedge rule has no offset, so the raw track data is sold.
                                Dim objKEyResult As KEYRETURN_STRUCT = SellBarCode(objJournal, Nothing, objTrans, szTrack1Data, QtyValue, False, objKeyEventArgs, objRearForm, bUnattended, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, False)
                                If objKEyResult.iRetCode = eNumRetCode.ResultError AndAlso objKEyResult.szText.Length > 0 Then
                                    SafeShowMsgBox(cUsrTxt.Txt("Error"), objKEyResult.szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                End If
                            Else
                                SafeShowMsgBox("Error", "Cannot Logon kiosk Clerk", 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                            End If
                        Else
                            If isLoggedOn() Then
                                ' Outside kiosk mode there is no auto-logon, so a scan with no
                                ' logged-on clerk does nothing.
                                Dim objKEyResult As KEYRETURN_STRUCT = SellBarCode(objJournal, Nothing, objTrans, szTrack1Data, QtyValue, False, objKeyEventArgs, objRearForm, bUnattended, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, False)
                                If objKEyResult.iRetCode = eNumRetCode.ResultError AndAlso objKEyResult.szText.Length > 0 Then
                                    SafeShowMsgBox(cUsrTxt.Txt("Error"), objKEyResult.szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                End If
                            End If
                        End If
                    End If
                Else
                    ' The message names the swipe type and shows the extracted offset, giving the
                    ' operator the data that failed to match a rule.
                    SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("No Mag Rule Set For This " & cKeyboardWedge.SwipeTypeDescription(eSwipeType)) & vbNewLine & objMagRules.OffsetString, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                End If
        End Select


    End Sub

#End Region

End Class
