' Checks the balance of a gift card or voucher for one of ten provider systems and returns the
' outcome as a cCheckGiftBalanceResult instead of showing it. Control runs in two passes over the
' same eGiftCardType. First an attended call with no number opens a provider-specific entry dialog
' (Givex uses its own prompt). Then a matching branch builds a request object from stored
' interface settings or global options, calls the provider, and copies the balance, dates, message
' lines, title and print flags into the result. Dialogs are owned by m_ObjBaseForm, and the Givex
' lookup depends on m_objGivexServ, which InitGiveEx must set up first.
Imports System.Threading
Imports System.Windows.Forms
Imports System.ServiceProcess
Imports System.ComponentModel
Imports EposDatabase
Imports EposDatabase.FunctionFlags
Imports EposDatabase.cUtilities
Imports EposDatabase.cEposDB
Imports EposDatabase.cDataset
Imports EposDatabase.MatchAlgos.BJC
Imports System.Drawing.Printing
Imports EposDatabase.cMacros

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Works in two phases. First it gets a card number, prompting only when none is passed in.
    ''' Then it asks the provider chosen by eGiftCardType. Failures, including a cancelled dialog,
    ''' come back as iRetCode = ResultError, and a cancel sets no szError text.
    ''' </summary>
    Private Function CheckGiftBalanceProc(ByVal objThisEcr As cECRRec, ByVal szGiftCardNo As String, ByVal bUnattended As Boolean, ByVal eGiftCardType As cCheckGiftCardBalance.eGiftCardSystem, ByVal objCurrentClerk As cClerkRec) As cCheckGiftBalanceResult
        ' Only the dialog branches assign this. When the caller supplies the number, or the Givex
        ' prompt runs, it keeps DialogResult.None, and the ColloLink lookup reads it later.
        Dim eDlgResult As DialogResult
        ' Both phases fill this one object, and it is returned as is. A failure in either phase is
        ' recorded in its iRetCode and szError, not raised to the caller.
        Dim objResult As New cCheckGiftBalanceResult
        ' Starts as ResultOK. Each later phase runs only while it is still OK, so the first
        ' failure decides the outcome and later steps are skipped.
        objResult.iRetCode = eNumRetCode.ResultOK
        ' Set before either phase runs, so even an early failure reports which provider was asked
        ' for.
        objResult.eGiftType = eGiftCardType
        ' Starts as the caller's number, which may be empty. It is replaced only when a non-empty
        ' number reaches the lookup phase, so a failed or cancelled prompt returns the original
        ' value.
        objResult.szCardNo = szGiftCardNo

        objResult.eGiftType = eGiftCardType

        ' Goes to the Como lookup as an empty string.
        Dim szMerchantCode As String = ""
        ' Goes to the Como lookup with the enum's default value.
        Dim eComoIdentifier As cTransItem.eComoIdentifier

        ' Stays Nothing, the enum's zero value, unless a dialog supplies the entry method. It is
        ' passed on to the EagleEye check.
        Dim eEntryMethod As cKeyboardWedge.ReaderTypes = Nothing

        ' An unattended call cannot show a dialog, so an empty number fails at once without a
        ' prompt.
        If bUnattended AndAlso szGiftCardNo.Length = 0 Then
            ' With ResultError set here, both the prompt phase and the lookup phase are skipped,
            ' and szCardNo stays empty in the returned result.
            objResult.iRetCode = eNumRetCode.ResultError
            objResult.szError = "No Giftcard Number"
        End If

        ' An attended call that supplies a number passes this test but skips the inner block, so
        ' it goes straight on to the lookup.
        If objResult.iRetCode = eNumRetCode.ResultOK Then

            ' A number supplied by the caller skips every dialog, so eEntryMethod and eDlgResult
            ' keep their defaults for the lookup below.
            If szGiftCardNo.Length = 0 Then

                ' Each case chooses the prompt text, form class and card-type value that the entry
                ' form should accept for that provider. Every dialog branch then follows the same
                ' steps: show the form modally on m_ObjBaseForm, read DialogResult, copy the
                ' number and entry method on OK, and dispose.
                Select Case eGiftCardType
                    Case cCheckGiftCardBalance.eGiftCardSystem.eGiftGuestVoucher
                        Dim szDescription As String = "Enter / Swipe Gift Card/Voucher"

                        ' Uses the same form settings as the Gamma and Soda prompts, except for
                        ' the last constructor argument, which is True only here, and the exit
                        ' button enabled below.
                        Dim objEntryForm As New frmAlphaEntry(szDescription, cMagCardConfig.eNumCardTypes.eCardTypeNonGivex, 30, False, False, True, True)
                        objEntryForm.WantExitButton = True
                        objEntryForm.ShowDialog(Me.m_ObjBaseForm)

                        eDlgResult = objEntryForm.DialogResult
                        Select Case eDlgResult
                            Case DialogResult.OK
                                szGiftCardNo = objEntryForm.ReturnString
                                eEntryMethod = objEntryForm.EntryMethodUsed

                            Case Else
                                szGiftCardNo = String.Empty
                                ' Any result other than OK counts as a failure. The number is
                                ' cleared so the lookup phase is never entered for this call.
                                objResult.iRetCode = eNumRetCode.ResultError

                        End Select
                        ' A modal form is only hidden when it closes, so it is disposed here.
                        ' ReturnString and EntryMethodUsed must be read before this point.
                        objEntryForm.Dispose()
                        objEntryForm = Nothing


                    Case cCheckGiftCardBalance.eGiftCardSystem.eGiftGamma
                        ' Gamma uses the alphanumeric form without an exit button. Its entry
                        ' method is captured, but the Gamma lookup never reads it.
                        Dim objEntryForm As New frmAlphaEntry("Enter / Swipe Gamma Gift Card", cMagCardConfig.eNumCardTypes.eCardTypeNonGivex, 30, False, False, True, False)
                        objEntryForm.ShowDialog(Me.m_ObjBaseForm)

                        eDlgResult = objEntryForm.DialogResult
                        Select Case eDlgResult
                            Case DialogResult.OK
                                szGiftCardNo = objEntryForm.ReturnString
                                eEntryMethod = objEntryForm.EntryMethodUsed

                            Case Else
                                szGiftCardNo = String.Empty
                                objResult.iRetCode = eNumRetCode.ResultError

                        End Select
                        objEntryForm.Dispose()
                        objEntryForm = Nothing

                    Case cCheckGiftCardBalance.eGiftCardSystem.eGiftCardLink

                        ' The prompt is built from localised words around the configured
                        ' GiftCardDescription. The CardLink, ColloLink, Toggle, M10 and
                        ' GiftCardDef prompts share this wording and constructor settings and
                        ' differ only in the card-type value.
                        Dim frmEntry As New frmEntry(cUsrTxt.Txt("Enter") & " " & cGlobalOptions.GetOption.GiftCardDescription & " " & cUsrTxt.Txt("Card Number"), cMagCardConfig.eNumCardTypes.eCardTypeGiftFresh, 0, False, False, String.Empty)
                        ' When the flag is on, KeyPadHiddenText is replaced with "Swipe" plus the
                        ' description. When it is off, the property is left as the form sets it.
                        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eHideKeypadHintGiftCardNumber) Then
                            frmEntry.KeyPadHiddenText = cUsrTxt.Txt("Swipe") & " " & cGlobalOptions.GetOption.GiftCardDescription
                        End If

                        frmEntry.ShowDialog(Me.m_ObjBaseForm)

                        eDlgResult = frmEntry.DialogResult
                        Select Case eDlgResult
                            Case DialogResult.OK
                                szGiftCardNo = frmEntry.ReturnString
                                ' Of all the captured entry methods, only this one is used later.
                                ' It becomes the reader-type argument of the EagleEye CheckGift
                                ' call.
                                eEntryMethod = frmEntry.EntryMethodUsed

                            Case Else
                                szGiftCardNo = String.Empty
                                objResult.iRetCode = eNumRetCode.ResultError

                        End Select
                        frmEntry.Dispose()
                        frmEntry = Nothing

                    Case cCheckGiftCardBalance.eGiftCardSystem.eGiftSoda
                        ' Soda codes use the same alphanumeric form settings as Gamma; only the
                        ' prompt text differs.
                        Dim objEntryForm As New frmAlphaEntry("Enter Soda Voucher Code", cMagCardConfig.eNumCardTypes.eCardTypeNonGivex, 30, False, False, True, False)
                        objEntryForm.ShowDialog(Me.m_ObjBaseForm)

                        eDlgResult = objEntryForm.DialogResult
                        Select Case eDlgResult
                            Case DialogResult.OK
                                szGiftCardNo = objEntryForm.ReturnString
                                eEntryMethod = objEntryForm.EntryMethodUsed
                            Case Else
                                szGiftCardNo = String.Empty
                                objResult.iRetCode = eNumRetCode.ResultError
                        End Select
                        objEntryForm.Dispose()
                        objEntryForm = Nothing

                    Case cCheckGiftCardBalance.eGiftCardSystem.eGiftColloLink
                        ' ColloLink accepts the alphanumeric card type, where CardLink accepts the
                        ' GiftFresh type. Both use the same hint-hiding flag.
                        Dim frmEntry As New frmEntry(cUsrTxt.Txt("Enter") & " " & cGlobalOptions.GetOption.GiftCardDescription & " " & cUsrTxt.Txt("Card Number"), cMagCardConfig.eNumCardTypes.eCardTypeAphaNumeric, 0, False, False, String.Empty)
                        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eHideKeypadHintGiftCardNumber) Then
                            frmEntry.KeyPadHiddenText = cUsrTxt.Txt("Swipe") & " " & cGlobalOptions.GetOption.GiftCardDescription
                        End If

                        frmEntry.ShowDialog(Me.m_ObjBaseForm)

                        eDlgResult = frmEntry.DialogResult
                        Select Case eDlgResult
                            Case DialogResult.OK
                                szGiftCardNo = frmEntry.ReturnString
                                eEntryMethod = frmEntry.EntryMethodUsed

                            Case Else
                                szGiftCardNo = String.Empty
                                objResult.iRetCode = eNumRetCode.ResultError

                        End Select
                        frmEntry.Dispose()
                        frmEntry = Nothing

                    Case cCheckGiftCardBalance.eGiftCardSystem.eGiftToggle
                        ' Toggle uses its own card-type value on the shared frmEntry prompt.
                        Dim frmEntry As New frmEntry(cUsrTxt.Txt("Enter") & " " & cGlobalOptions.GetOption.GiftCardDescription & " " & cUsrTxt.Txt("Card Number"), cMagCardConfig.eNumCardTypes.eCardTypeToggle, 0, False, False, String.Empty)
                        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eHideKeypadHintGiftCardNumber) Then
                            frmEntry.KeyPadHiddenText = cUsrTxt.Txt("Swipe") & " " & cGlobalOptions.GetOption.GiftCardDescription
                        End If

                        frmEntry.ShowDialog(Me.m_ObjBaseForm)

                        eDlgResult = frmEntry.DialogResult
                        Select Case eDlgResult
                            Case DialogResult.OK
                                szGiftCardNo = frmEntry.ReturnString
                                eEntryMethod = frmEntry.EntryMethodUsed

                            Case Else
                                szGiftCardNo = String.Empty
                                objResult.iRetCode = eNumRetCode.ResultError

                        End Select
                        frmEntry.Dispose()
                        frmEntry = Nothing

                    Case cCheckGiftCardBalance.eGiftCardSystem.eGiftM10
                        ' M10 limits entry to the numeric card type.
                        Dim frmEntry As New frmEntry(cUsrTxt.Txt("Enter") & " " & cGlobalOptions.GetOption.GiftCardDescription & " " & cUsrTxt.Txt("Card Number"), cMagCardConfig.eNumCardTypes.eCardTypeNumeric, 0, False, False, String.Empty)
                        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eHideKeypadHintGiftCardNumber) Then
                            frmEntry.KeyPadHiddenText = cUsrTxt.Txt("Swipe") & " " & cGlobalOptions.GetOption.GiftCardDescription
                        End If

                        frmEntry.ShowDialog(Me.m_ObjBaseForm)

                        eDlgResult = frmEntry.DialogResult
                        Select Case eDlgResult
                            Case DialogResult.OK
                                szGiftCardNo = frmEntry.ReturnString
                                eEntryMethod = frmEntry.EntryMethodUsed

                            Case Else
                                szGiftCardNo = String.Empty
                                objResult.iRetCode = eNumRetCode.ResultError

                        End Select
                        frmEntry.Dispose()
                        frmEntry = Nothing

                    Case cCheckGiftCardBalance.eGiftCardSystem.eGiftCodeGiftCardDef
                        ' GiftCardDef has its own card-type value. Its lookup uses the same
                        ' cGiftCardRequests class as M10 but calls GetGiftCardDetails, not the
                        ' partner enquiry.
                        Dim frmEntry As New frmEntry(cUsrTxt.Txt("Enter") & " " & cGlobalOptions.GetOption.GiftCardDescription & " " & cUsrTxt.Txt("Card Number"), cMagCardConfig.eNumCardTypes.eCardTypeGiftCardDef, 0, False, False, String.Empty)
                        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eHideKeypadHintGiftCardNumber) Then
                            frmEntry.KeyPadHiddenText = cUsrTxt.Txt("Swipe") & " " & cGlobalOptions.GetOption.GiftCardDescription
                        End If

                        frmEntry.ShowDialog(Me.m_ObjBaseForm)

                        eDlgResult = frmEntry.DialogResult
                        Select Case eDlgResult
                            Case DialogResult.OK
                                szGiftCardNo = frmEntry.ReturnString
                                eEntryMethod = frmEntry.EntryMethodUsed

                            Case Else
                                szGiftCardNo = String.Empty
                                objResult.iRetCode = eNumRetCode.ResultError

                        End Select
                        frmEntry.Dispose()
                        frmEntry = Nothing


                    Case cCheckGiftCardBalance.eGiftCardSystem.eGiftGivex

                        ' Passed as the first argument of PromptForGivexNumber. This method never
                        ' reads it afterwards.
                        Dim bChanged As Boolean = False
                        ' The Givex prompt reports its own errors, and its m_szError is passed
                        ' through as the result text.
                        Dim objCardNo As cGetCardTypeResult = PromptForGivexNumber(bChanged, True, bUnattended, False)

                        If objCardNo.m_bError = False Then
                            ' A successful prompt that returns an empty m_szCardNo still ends in
                            ' the No GiftCard Number Entered error below.
                            szGiftCardNo = objCardNo.m_szCardNo
                        Else
                            objResult.iRetCode = eNumRetCode.ResultError
                            objResult.szError = objCardNo.m_szError
                        End If

                    Case cCheckGiftCardBalance.eGiftCardSystem.eGiftViva
                        ' Viva uses its own voucher card type on the alphanumeric form, with no
                        ' exit button.
                        Dim objEntryForm As New frmAlphaEntry("Enter Viva Money Card Media code", cMagCardConfig.eNumCardTypes.eCardTypeVivaVoucher, 30, False, False, True, False)
                        objEntryForm.ShowDialog(Me.m_ObjBaseForm)

                        eDlgResult = objEntryForm.DialogResult
                        Select Case eDlgResult
                            Case DialogResult.OK
                                szGiftCardNo = objEntryForm.ReturnString
                                eEntryMethod = objEntryForm.EntryMethodUsed
                            Case Else
                                szGiftCardNo = String.Empty
                                objResult.iRetCode = eNumRetCode.ResultError
                        End Select
                        objEntryForm.Dispose()
                        objEntryForm = Nothing

                    ' Unknown gift types fail here, before any provider is contacted.
                    Case Else
                        objResult.iRetCode = eNumRetCode.ResultError
                        objResult.szError = cUsrTxt.Txt("Unsupported Gift Type")
                End Select
            End If
        End If

        ' Runs only if the number phase succeeded, so a cancelled or failed prompt never reaches a
        ' provider.
        If objResult.iRetCode = eNumRetCode.ResultOK Then
            ' A dialog can return OK with an empty string. That case ends in "No GiftCard Number
            ' Entered" below.
            If szGiftCardNo.Length > 0 Then
                ' Replaces the caller's value with the number actually entered, so the result
                ' reports the number that was looked up.
                objResult.szCardNo = szGiftCardNo
                ' Lists the same ten types as the prompt phase. So even without a Case Else, every
                ' type that reaches here has a lookup, because unknown types were rejected
                ' earlier. Each branch sets iRetCode explicitly, so success here overwrites
                ' nothing meaningful and failure replaces the ResultOK set at the start.
                Select Case eGiftCardType

                    Case cCheckGiftCardBalance.eGiftCardSystem.eGiftGuestVoucher
                        ' The guest voucher interface settings supply the URL, timeout, API key
                        ' and site ID. The company code and version string come from the global
                        ' options.
                        Dim objInterface As cInterfaces.cGuestVoucherInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eGuestVoucher)
                        Dim objGuestVoucherServer As New cGuestVoucherRequests(objThisEcr, gblOptions.szAppPath, objInterface.URL, objInterface.TimeOut, objInterface.ApiKey, objInterface.SiteID, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
                        ' The number is sent exactly as entered or passed; this method does no
                        ' trimming or formatting.
                        Dim objCheckStatus As cGuestVoucherRequests.CheckVoucherResult = objGuestVoucherServer.CheckVoucher(szGiftCardNo)

                        If objCheckStatus.m_bError = False Then
                            objResult.iRetCode = eNumRetCode.ResultOK

                            ' CDec converts the provider's balance for dBalance, while the message
                            ' line below formats the unconverted value.
                            objResult.dBalance = CDec(objCheckStatus.m_dBalance)

                            objResult.szMsgBoxTitleText = cGlobalOptions.GetOption.GiftCardDescription & " " & cUsrTxt.Txt("Balance")
                            ' Every provider here uses print type 0 except Gamma, which sets 2.
                            objResult.iPrintType = 0
                            objResult.bAskToPrint = True
                            objResult.arrMsgLines.Add(cUsrTxt.Txt("Balance") & ": " & FormatVal(objCheckStatus.m_dBalance))
                        Else
                            objResult.iRetCode = eNumRetCode.ResultError
                            ' The provider's own error text is passed through unchanged, as in
                            ' most branches.
                            objResult.szError = objCheckStatus.m_szError

                        End If

                    Case cCheckGiftCardBalance.eGiftCardSystem.eGiftColloLink
                        ' The Como lookup runs when the number was entered in this call's dialog
                        ' (eDlgResult is OK) or passed in by the caller, which leaves eDlgResult
                        ' at its default, DialogResult.None.
                        If eDlgResult = DialogResult.OK OrElse eDlgResult = DialogResult.None Then

                            ' The Como interface lookup takes the application path as an extra
                            ' argument. Its request object is identified by this ECR's number and
                            ' description plus the configured location code.
                            Dim objInterface As cInterfaces.cComoInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eColloCard, gblOptions.szAppPath)
                            Dim objComoServer As New cComoRequests(objThisEcr.EcrNo, objThisEcr.Description, cGlobalOptions.GetOption.LocationCode, gblOptions.szAppPath, objInterface.URL, objInterface.APIKey, objInterface.TimeOut, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)


                            ' szMerchantCode and eComoIdentifier are passed as declared; nothing
                            ' in this method assigns them.
                            Dim objResp As cComoRequests.cGetGiftCardDetailsResult = objComoServer.GetGiftCardDetails(szGiftCardNo, szMerchantCode, eComoIdentifier)


                            ' The outcome is read from m_bError. On success the balance comes from
                            ' m_dNewBalance.
                            If objResp.m_bError = True Then
                                objResult.iRetCode = eNumRetCode.ResultError
                                objResult.szError = objResp.m_szError
                            Else
                                objResult.iRetCode = eNumRetCode.ResultOK
                                objResult.dBalance = CDec(objResp.m_dNewBalance)
                                objResult.iPrintType = 0
                                objResult.bAskToPrint = True

                                objResult.arrMsgLines.Add(cUsrTxt.Txt("Balance") & ": " & FormatVal(objResp.m_dNewBalance))
                                objResult.szMsgBoxTitleText = cGlobalOptions.GetOption.GiftCardDescription & " " & cUsrTxt.Txt("Balance")

                            End If
                            ' Disposed only after the response fields have been copied, on both
                            ' outcomes.
                            objComoServer.Dispose()
                        End If

                    Case cCheckGiftCardBalance.eGiftCardSystem.eGiftGamma
                        ' Besides the interface's URL, timeout, user name and password, the Gamma
                        ' request object takes two global flags about customer IDs.
                        Dim objInterface As cInterfaces.cGammaInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eGammaRewards)
                        Dim objResp As cGammaRequests.cCheckGiftCardResult

                        Dim objGammaServer As New cGammaRequests(objThisEcr, gblOptions.szAppPath, objInterface.URL, objInterface.TimeOut, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eAddCustomerDetailsUsingID), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eBlockIfNoCustomerID), objInterface.UserName, objInterface.Password)
                        objResp = objGammaServer.CheckGiftCard(szGiftCardNo)


                        If objResp.m_bError Then
                            objResult.iRetCode = eNumRetCode.ResultError
                            objResult.szError = objResp.m_szError
                        Else
                            ' Gamma's card allowance is used as the balance. Its expiry goes into
                            ' dtValidTo but is not added to the message lines.
                            objResult.arrMsgLines.Add(cUsrTxt.Txt("Balance") & ": " & FormatVal(CDbl(objResp.m_dCardAllowance)))
                            ' Assigned without CDec, unlike the guest voucher and Como branches,
                            ' while the message line above converts it with CDbl for FormatVal.
                            objResult.dBalance = objResp.m_dCardAllowance
                            objResult.dtValidTo = objResp.m_dtValidTo

                            objResult.iRetCode = eNumRetCode.ResultOK
                            objResult.szMsgBoxTitleText = cGlobalOptions.GetOption.GiftCardDescription & " " & cUsrTxt.Txt("Balance")
                            objResult.bAskToPrint = True

                            objResult.iPrintType = 2

                        End If

                    Case cCheckGiftCardBalance.eGiftCardSystem.eGiftSoda
                        Dim objInterface As cInterfaces.cSodaVouchersInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eSodaVoucher)

                        ' Soda credentials and the environment value come from the interface
                        ' settings; location and company codes come from the global options.
                        Dim objReq As New cSodaRequests(objThisEcr, gblOptions.szAppPath, objInterface.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, objInterface.UserName, objInterface.Password, objInterface.Enviroment, gblOptions.szVersionString)

                        Dim objResp As cSodaRequests.cCheckVouchersResult
                        objResp = objReq.CheckVoucher(szGiftCardNo, True)

                        If objResp.m_bError = True Then
                            objResult.iRetCode = eNumRetCode.ResultError
                            objResult.szError = objResp.m_szError
                        Else
                            objResult.iRetCode = eNumRetCode.ResultOK

                            ' Balance, both validity dates and the issued value are copied
                            ' straight from the response. The message lines convert the two
                            ' amounts with CDbl for FormatVal.
                            objResult.dBalance = objResp.m_dBalance
                            objResult.dtValidFrom = objResp.m_dtValidFrom
                            objResult.dtValidTo = objResp.m_dtValidTo
                            objResult.dIssuedValue = objResp.m_dIssuedValue

                            objResult.szMsgBoxTitleText = cGlobalOptions.GetOption.GiftCardDescription & " " & cUsrTxt.Txt("Balance")
                            objResult.iPrintType = 0
                            objResult.bAskToPrint = True

                            ' Soda is the only branch that shows the issued value, and it is
                            ' listed before the balance.
                            objResult.arrMsgLines.Add(cUsrTxt.Txt("Initial Value") & ":  " & FormatVal(CDbl(objResp.m_dIssuedValue)))
                            objResult.arrMsgLines.Add(cUsrTxt.Txt("Balance") & ": " & FormatVal(CDbl(objResp.m_dBalance)))
                            ' A Date left at its default of 1 January 0001 (year 1) fails this
                            ' test, so no line is shown. dtValidFrom and dtValidTo above are
                            ' copied to the result whatever their year.
                            If objResp.m_dtValidFrom.Year > 1900 Then
                                objResult.arrMsgLines.Add(cUsrTxt.Txt("Valid From") & ": " & FormatDateString(objResp.m_dtValidFrom, False, "/"))
                            End If
                            If objResp.m_dtValidTo.Year > 1900 Then
                                objResult.arrMsgLines.Add(cUsrTxt.Txt("Expiry Date") & ": " & FormatDateString(objResp.m_dtValidTo, False, "/"))
                            End If
                        End If

                    Case cCheckGiftCardBalance.eGiftCardSystem.eGiftCardLink
                        Dim objInterface As cInterfaces.cEagleEyeInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eEagleEyeGiftCards)
                        ' Besides the standard URL and merchant ID, the EagleEye request object
                        ' takes the POSConnect URL, client ID and secret from the interface
                        ' settings.
                        Dim objReq As New cEagleEyeRequests(objThisEcr, gblOptions.szAppPath, objInterface.URL, objInterface.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, objInterface.UserName, objInterface.Password, objInterface.MerchantID, gblOptions.szVersionString, objInterface.POSConnect_URL, objInterface.POSConnect_ClientID, objInterface.POSConnect_Secret)

                        Dim objResp As cEagleEyeRequests.cCheckGiftResult

                        Dim szPIN As String = String.Empty
                        ' The PIN is asked for only when the interface flag is set and the call is
                        ' attended; otherwise an empty PIN is sent. Cancelling the PIN dialog
                        ' stops the lookup and sets no error text.
                        If objInterface.Flag1(cInterfaces.cEagleEyeInterface.eNumFlags.eEnterPinWhenCheckGift) AndAlso bUnattended = False Then
                            ' The PIN form uses the non-Givex card type on frmEntry. Whatever it
                            ' returns on OK, including an empty string, is sent as the PIN.
                            Dim frmEntry As New frmEntry("Enter Pin", cMagCardConfig.eNumCardTypes.eCardTypeNonGivex, 30, False, False, String.Empty)
                            frmEntry.ShowDialog(Me.m_ObjBaseForm)

                            If frmEntry.DialogResult = DialogResult.OK Then
                                szPIN = frmEntry.ReturnString
                            Else
                                objResult.iRetCode = eNumRetCode.ResultError
                            End If
                            frmEntry.Dispose()
                            frmEntry = Nothing
                        End If

                        ' Checked again because a cancelled PIN dialog sets ResultError inside
                        ' this branch.
                        If objResult.iRetCode = eNumRetCode.ResultOK Then
                            ' eEntryMethod is still its default here when the number came from the
                            ' caller.
                            objResp = objReq.CheckGift(szGiftCardNo, objCurrentClerk, eEntryMethod, cEagleEyeRequests.eNumMessageType.eVerify, String.Empty, 0D, szPIN, BaseCurrency)

                            If objResp.m_bError = True Then
                                objResult.iRetCode = eNumRetCode.ResultError
                                objResult.szError = objResp.m_szError
                            Else
                                objResult.dBalance = objResp.m_dBalance
                                objResult.iRetCode = eNumRetCode.ResultOK
                                objResult.bAskToPrint = True
                                objResult.iPrintType = 0
                                objResult.arrMsgLines.Add(cUsrTxt.Txt("Balance") & ": " & FormatVal(CDbl(objResp.m_dBalance)))
                                objResult.szMsgBoxTitleText = cGlobalOptions.GetOption.GiftCardDescription & " " & cUsrTxt.Txt("Balance")
                            End If
                        End If

                    Case cCheckGiftCardBalance.eGiftCardSystem.eGiftToggle
                        Dim objToggleServer As cToggleRequests


                        ' Toggle is the only provider whose interface result is tested for Nothing
                        ' before it is used.
                        Dim objToggleInterface As cInterfaces.cToggleInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eToggle)
                        ' GetInterFace can return Nothing for Toggle. In that case no request is
                        ' made and "No Interface Configured" is returned.
                        If objToggleInterface IsNot Nothing Then
                            objToggleServer = New cToggleRequests(objThisEcr, gblOptions.szAppPath, objToggleInterface.URL, objToggleInterface.UserName, objToggleInterface.Password, objToggleInterface.MerchantRef, objToggleInterface.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, objToggleInterface.UnitID, gblOptions.szVersionString)

                            Dim objResp As cToggleRequests.cGetGiftCardDetailsResult = objToggleServer.GetGiftCardDetails(szGiftCardNo)

                            ' The server is disposed straight after the call, and only the
                            ' returned objResp is read afterwards. Success is judged by
                            ' m_iErrorCode, not by an m_bError flag.
                            objToggleServer.Dispose()
                            ' Any code other than eNoErrorSuccess gives ResultError with the
                            ' response's m_szError as the text, even when that text is empty.
                            If objResp.m_iErrorCode = cToggleRequests.eErrorCodes.eNoErrorSuccess Then
                                objResult.iRetCode = eNumRetCode.ResultOK
                                objResult.dBalance = CDec(objResp.m_dBalance)

                                objResult.arrMsgLines.Add(cUsrTxt.Txt("Balance") & ": " & FormatVal(objResp.m_dBalance))
                                objResult.szMsgBoxTitleText = cGlobalOptions.GetOption.GiftCardDescription & " " & cUsrTxt.Txt("Balance")
                                objResult.bAskToPrint = True
                                objResult.iPrintType = 0
                            Else
                                objResult.iRetCode = eNumRetCode.ResultError
                                objResult.szError = objResp.m_szError
                            End If
                        Else
                            objResult.iRetCode = eNumRetCode.ResultError
                            objResult.szError = cUsrTxt.Txt("No Interface Configured")
                        End If

                    Case cCheckGiftCardBalance.eGiftCardSystem.eGiftM10
                        Dim objPromoServer As cGiftCardRequests
                        Dim objPartnerBalanceResult As SoapApis.GiftCardReference.cPartnerCheckBalanceResult

                        ' Built with gblOptions.cThisECR.EcrNo rather than objThisEcr.
                        objPromoServer = New cGiftCardRequests(gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.cThisECR.EcrNo, cGlobalOptions.GetOption.LoyaltyWebServiceURL, cGlobalOptions.GetOption.LoyaltyWebServiceTimeout, gblOptions.objProxyDetails)

                        'Force a partner enquiry on the Giftcard no to check the balance
                        objPartnerBalanceResult = objPromoServer.PartnetGetGiftCardDetails(szGiftCardNo, String.Empty, SoapApis.GiftCardReference.eNumPartnerType.eMcashPartner, objCurrentClerk.ClerkID)
                        ' Stays at its default (year 1) when no expiry year above 1900 comes back,
                        ' so the check below skips it. For example, an expire year of 0 gives no
                        ' expiry line and leaves dtValidTo unset.
                        Dim dtExpireDate As Date
                        ' A Nothing result is reported with the server's LastException as the
                        ' error text.
                        If objPartnerBalanceResult IsNot Nothing Then
                            If objPartnerBalanceResult.m_bError Then
                                objResult.iRetCode = eNumRetCode.ResultError
                                objResult.szError = objPartnerBalanceResult.m_szError
                            Else
                                ' A card that is found but not active counts as an error, and no
                                ' balance is returned for it.
                                If objPartnerBalanceResult.m_bActive Then
                                    ' The cash balance becomes dBalance through CDec, while the
                                    ' message line formats the raw value.
                                    objResult.dBalance = CDec(objPartnerBalanceResult.m_dCashBal)
                                    objResult.iRetCode = eNumRetCode.ResultOK
                                    objResult.arrMsgLines.Add(cUsrTxt.Txt("Balance") & ": " & FormatVal(objPartnerBalanceResult.m_dCashBal))
                                    objResult.szMsgBoxTitleText = cGlobalOptions.GetOption.GiftCardDescription & " " & cUsrTxt.Txt("Balance")
                                    objResult.iPrintType = 0
                                    objResult.bAskToPrint = True

                                    ' The arguments are passed as day, month, year.
                                    If objPartnerBalanceResult.m_iExpireYear > 1900 Then
                                        dtExpireDate = cUtilities.MakeDate(objPartnerBalanceResult.m_iExpireDay, objPartnerBalanceResult.m_iExpireMonth, objPartnerBalanceResult.m_iExpireYear)
                                    End If
                                    ' Tested again because MakeDate's result must also pass the
                                    ' year test before it is stored or shown. When the first test
                                    ' fails, dtExpireDate is still at year 1 and fails here too.
                                    If dtExpireDate.Year > 1900 Then
                                        objResult.dtValidTo = dtExpireDate
                                        objResult.arrMsgLines.Add(cUsrTxt.Txt("Expiry Date") & ": " & FormatDateString(dtExpireDate, False, "/"))
                                    End If
                                Else
                                    objResult.iRetCode = eNumRetCode.ResultError
                                    objResult.szError = cUsrTxt.Txt("Card Is Not Active")
                                End If
                            End If
                        Else
                            objResult.iRetCode = eNumRetCode.ResultError
                            ' LastException is read from the server object before it is disposed
                            ' below.
                            objResult.szError = objPromoServer.LastException
                        End If
                        ' Disposed on both the success and the error paths of the enquiry.
                        objPromoServer.Dispose()
                        objPromoServer = Nothing

                    Case cCheckGiftCardBalance.eGiftCardSystem.eGiftCodeGiftCardDef
                        ' Same request class and global settings as M10, but built with
                        ' objThisEcr.EcrNo.
                        Dim objGiftRequest As New cGiftCardRequests(gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, objThisEcr.EcrNo, cGlobalOptions.GetOption.LoyaltyWebServiceURL, cGlobalOptions.GetOption.LoyaltyWebServiceTimeout, gblOptions.objProxyDetails)

                        Dim objResp As cGiftCardRequests.cGetGiftCardDetailsResult = objGiftRequest.GetGiftCardDetails(szGiftCardNo)
                        ' Disposed before objResp is read, so only the returned result object is
                        ' used afterwards.
                        objGiftRequest.Dispose()

                        ' Only ecNoError counts as success; every other code leads to the error
                        ' branch.
                        If objResp.m_eErrorCode = cGiftCardRequests.eGiftCardErrorCodes.ecNoError Then
                            objResult.iRetCode = eNumRetCode.ResultOK

                            objResult.bAskToPrint = True
                            objResult.iPrintType = 0
                            objResult.dBalance = CDec(objResp.m_dBalance)

                            objResult.arrMsgLines.Add(cUsrTxt.Txt("Balance") & ": " & FormatVal(objResp.m_dBalance))
                            ' An expiry in year 1900 or earlier, including an unset Date in year
                            ' 1, is neither stored in dtValidTo nor shown.
                            If objResp.m_dtExpireDate.Year > 1900 Then
                                objResult.dtValidTo = objResp.m_dtExpireDate
                                objResult.arrMsgLines.Add(cUsrTxt.Txt("Expiry Date") & ": " & FormatDateString(objResp.m_dtExpireDate, False, "/"))
                            End If
                            objResult.szMsgBoxTitleText = cGlobalOptions.GetOption.GiftCardDescription & " " & cUsrTxt.Txt("Balance")


                        Else
                            objResult.iRetCode = eNumRetCode.ResultError
                            ' Card-not-found gets a localised text, where #1 is the gift card
                            ' description and #2 is the card number. Any other code passes the
                            ' server's text through.
                            Select Case objResp.m_eErrorCode
                                Case cGiftCardRequests.eGiftCardErrorCodes.eCardNotFound
                                    objResult.szError = cUsrTxt.Txt("#1 #2 Not Found", cGlobalOptions.GetOption.GiftCardDescription, szGiftCardNo)
                                Case Else
                                    objResult.szError = objResp.m_szError
                            End Select
                        End If

                    Case cCheckGiftCardBalance.eGiftCardSystem.eGiftGivex

                        ' m_objGivexServ is used only after InitGiveEx returns ResultOK. Otherwise
                        ' InitGiveEx's szText becomes the error.
                        Dim objRet As KEYRETURN_STRUCT = InitGiveEx()

                        If objRet.iRetCode = eNumRetCode.ResultOK Then

                            ' A new balance-enquiry request is built for each call, holding only
                            ' the card number set below.
                            Dim objReq As New cGivexComms.cBalanceEnquiry
                            objReq.CardNo = szGiftCardNo

                            ' MakeRequest fills the request object itself: on success the balance,
                            ' expiry date and print lines are read from objReq, not from objResp.
                            Dim objResp As cGivexComms.cMakeRequestResult = m_objGivexServ.MakeRequest(objReq)

                            If objResp.m_bError = True Then
                                objResult.iRetCode = eNumRetCode.ResultError
                                objResult.szError = objResp.m_szError


                                ' The error title shows the card number only through MaskCard.
                                objResult.szMsgBoxTitleText = cUsrTxt.Txt("Givex Error Card: #1", cUtilities.MaskCard(szGiftCardNo))

                            Else
                                objResult.iRetCode = eNumRetCode.ResultOK
                                ' Labelled "Gift Balance", not the "Balance" the other providers
                                ' use.
                                objResult.arrMsgLines.Add(cUsrTxt.Txt("Gift Balance") & ": " & FormatVal(objReq.CertificateBalance))
                                ' ExpiryDate is added as it stands, without the FormatDateString
                                ' and Year > 1900 handling used by the other providers.
                                objResult.arrMsgLines.Add(cUsrTxt.Txt("Expiry Date") & ": " & objReq.ExpiryDate)

                                ' The title uses the Givex service's own card description, not the
                                ' global GiftCardDescription.
                                objResult.szMsgBoxTitleText = cUsrTxt.Txt("#1 Balance", m_objGivexServ.GivexGiftCardDescription)
                                ' CertificateBalance from the filled request object, converted
                                ' with CDec, is the balance reported to the caller.
                                objResult.dBalance = CDec(objReq.CertificateBalance)

                                ' Only the Givex branch sets arrPrintDocLines.
                                objResult.arrPrintDocLines = objReq.PrintDocLines()
                                objResult.bAskToPrint = True
                                objResult.iPrintType = 0

                            End If
                        Else
                            objResult.iRetCode = eNumRetCode.ResultError
                            objResult.szError = objRet.szText
                            ' When initialisation fails, the title uses the same masked-card
                            ' wording as a failed request, so both Givex failure paths look alike
                            ' to the caller.
                            objResult.szMsgBoxTitleText = cUsrTxt.Txt("Givex Error Card: #1", cUtilities.MaskCard(szGiftCardNo))

                        End If

                    Case cCheckGiftCardBalance.eGiftCardSystem.eGiftViva
                        ' The Viva settings include a workstation code, passed last to the request
                        ' constructor.
                        Dim objInterface As cInterfaces.cVivaInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eVivaVouchers)
                        Dim objReq As New cVivaRequests(objThisEcr, gblOptions.szAppPath, objInterface.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, objInterface.UserName, objInterface.Password, objInterface.URL, gblOptions.szVersionString, objInterface.WorkstationCode)
                        Dim objResp As cVivaRequests.cCheckVouchersResult

                        objResp = objReq.CheckBalance(szGiftCardNo)

                        If objResp.m_bError = True Then
                            objResult.iRetCode = eNumRetCode.ResultError
                            objResult.szError = objResp.m_szError
                        Else
                            objResult.iRetCode = eNumRetCode.ResultOK

                            ' Balance and both dates are copied straight from the response. Unlike
                            ' Soda, no issued value is recorded or shown.
                            objResult.dBalance = objResp.m_dBalance
                            objResult.dtValidFrom = objResp.m_dtValidFrom
                            objResult.dtValidTo = objResp.m_dtValidTo

                            objResult.iPrintType = 0
                            objResult.bAskToPrint = True

                            objResult.arrMsgLines.Add(cUsrTxt.Txt("Balance") & ": " & FormatVal(CDbl(objResp.m_dBalance)))
                            objResult.szMsgBoxTitleText = cGlobalOptions.GetOption.GiftCardDescription & " " & cUsrTxt.Txt("Balance")
                            ' Uses the same year test as the Soda branch: dates in 1900 or earlier
                            ' are stored but not shown.
                            If objResp.m_dtValidFrom.Year > 1900 Then
                                objResult.arrMsgLines.Add(cUsrTxt.Txt("Valid From") & ": " & FormatDateString(objResp.m_dtValidFrom, False, "/"))
                            End If
                            If objResp.m_dtValidTo.Year > 1900 Then
                                objResult.arrMsgLines.Add(cUsrTxt.Txt("Expiry Date") & ": " & FormatDateString(objResp.m_dtValidTo, False, "/"))
                            End If
                        End If

                End Select
            Else
                ' Only a call that started with an empty number can reach here, because a
                ' caller-supplied number is never replaced by an empty one. So szCardNo still
                ' holds that empty value.
                objResult.iRetCode = eNumRetCode.ResultError
                objResult.szError = cUsrTxt.Txt("No GiftCard Number Entered")

            End If
        End If

        ' Single exit point: callers read iRetCode, szError and the message lines from the
        ' returned object.
        Return objResult

    End Function

End Class
