' Runs the till functions that attach loyalty customers and vouchers to a transaction and start a
' transaction refund, and returns each outcome to the key handler as a KEYRETURN_STRUCT. The
' LogicGroup voucher path first calls InitLogicGroupClass, which creates or tears down the shared
' m_objLogicGroupLoyalty host object from the configured interface. It then uses that object to
' validate and redeem the voucher. Loyalty_Function reads its options from the function record and
' hands the entry to LoyaltyFunctionProc, which picks the provider-specific entry routine. The
' voucher and LogicGroup ID handlers then recalculate the subtotal and rebuild the payment
' keyboard when the payment screen is showing. The refund handler runs its checks, permission
' override and reference prompt in order before handing everything to RefundTransactionProc.
Imports PosLink
Imports System.Data.SqlClient
Imports EposDatabase
Imports EposDatabase.cInterfaces
Imports CustomControl
Imports EposComms.cOutofHoursControl
Imports EposComms.cArgoSoap
Imports EposComms.cArgoLoyalty
Imports EposComms.ccomoWeb
Imports System.DateTime
Imports SoapApis
Imports EposDatabase.FunctionFlags.cDisplay
Imports EposComms.cEagleEyeWeb
Imports EposComms.cAtreemoLoyalty
Imports EposComms.c5WebHost
Imports EposComms.cStockLinkHost


Namespace Global.PosLink
Partial Public Class cEposEngine
    Inherits cEngineBase



    ''' <summary>
    ''' Prepares m_objLogicGroupLoyalty for use and reports whether it is ready; callers must check
    ''' m_bError before touching the shared object. InitHost is called on every call, not only when
    ''' the object is first created, so each voucher action reconnects using the current interface
    ''' settings.
    ''' </summary>
    Public Function InitLogicGroupClass() As cLogicGroupLoyalty.cInitHostResult
        Dim cLogicGroupInterface As cInterfaces.cLogicGroupInterface
        Dim objComms As cInterfaces
        Dim cLoyInit As cLogicGroupLoyalty.cInitHostResult

        objComms = New cInterfaces
        ' The LogicGroup interface record holds the URL, password, scheme and timeout passed to
        ' InitHost; Nothing means no such interface is configured.
        cLogicGroupInterface = objComms.GetInterFace(cInterfaces.eInterfaceType.ciLogicGroupInterface)
        If Not cLogicGroupInterface Is Nothing Then
            If cLogicGroupInterface.HasCredentials Then
                ' The host object is created lazily and kept across calls, so later functions in
                ' this class can reuse it after a successful init.
                If m_objLogicGroupLoyalty Is Nothing Then
                    m_objLogicGroupLoyalty = New cLogicGroupLoyalty
                End If
                ' The ECR number and location code from the global options identify this till to
                ' the LogicGroup host.
                cLoyInit = m_objLogicGroupLoyalty.InitHost(gblOptions.cThisECR.EcrNo, cLogicGroupInterface.URL, cLogicGroupInterface.Password, cLogicGroupInterface.Scheme, cLogicGroupInterface.TimeOut, cGlobalOptions.GetOption.LocationCode)
            Else
                ' With no credentials an error result is built locally rather than calling the
                ' host.
                cLoyInit = New cLogicGroupLoyalty.cInitHostResult
                cLoyInit.m_szError = cUsrTxt.Txt("No LogicGroup Credentials Setup")
                cLoyInit.m_bError = True
                ' Any host object left from an earlier successful setup is closed and dropped, so
                ' m_objLogicGroupLoyalty is Nothing whenever the configuration is incomplete.
                If Not m_objLogicGroupLoyalty Is Nothing Then
                    m_objLogicGroupLoyalty.CloseHost()
                    m_objLogicGroupLoyalty = Nothing
                End If
            End If
        Else
            ' Same teardown as the missing-credentials case, but for a till with no LogicGroup
            ' interface at all.
            cLoyInit = New cLogicGroupLoyalty.cInitHostResult
            cLoyInit.m_szError = cUsrTxt.Txt("No Interface Configured")
            cLoyInit.m_bError = True
            If Not m_objLogicGroupLoyalty Is Nothing Then
                m_objLogicGroupLoyalty.CloseHost()
                m_objLogicGroupLoyalty = Nothing
            End If
        End If

        Return cLoyInit
    End Function

    ''' <summary>
    ''' Redeems a LogicGroup voucher against the LogicGroup customer already on the transaction. If
    ''' szVoucherNo is empty the operator is prompted for it. If the code fails validation and
    ''' bShowVouchersIfError is set, the customer's available vouchers are listed so one can be
    ''' picked instead. A successful redemption adds a voucher line to the transaction.
    ''' </summary>
    Public Function RedeemLogicGroupVoucher_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByVal szVoucherNo As String, _
                                                     ByVal bShowVouchersIfError As Boolean, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, ByRef objCurrentClerk As cClerkRec, ByVal bUnattended As Boolean, ByRef objRearDisplay As cRearDisplay,
                                                     ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast) As KEYRETURN_STRUCT

        Dim cLogicGroupVoucherResult As cLogicGroupLoyalty.cRedeemVoucherResult
        Dim cKeyReturn As New KEYRETURN_STRUCT
        Dim objLoyalty As cTransItem
        Dim cLoyInit As cLogicGroupLoyalty.cInitHostResult


        cKeyReturn.szJournalText = String.Empty
        cKeyReturn.szText = String.Empty
        ' The result starts as ResultOK, and each failed step below switches it to ResultError;
        ' later steps run only while it is still OK.
        cKeyReturn.iRetCode = eNumRetCode.ResultOK

        ' Reinitialising here guarantees m_objLogicGroupLoyalty exists before VoucherValid,
        ' GetVouchers and RedeemVoucher are called below.
        cLoyInit = InitLogicGroupClass()
        If Not cLoyInit.m_bError Then

            If Not objTrans Is Nothing Then

                ' A voucher can only be redeemed once a LogicGroup customer line is present; that
                ' line item is what the host calls validate and redeem against.
                objLoyalty = objTrans.GetLineItem(cTransItem.eLineTypes.eLineTypeLogicGroupCustomer)

                If Not objLoyalty Is Nothing Then

                    ' An empty keypad value triggers the entry dialog; a value already typed on
                    ' the keypad skips the prompt.
                    If szVoucherNo.Length = 0 Then
                        Dim objfrmEntry As New frmEntry("Enter Voucher No", 28, 40, False, False, String.Empty)

                        ' The dialog closes itself after the configured timeout, which leaves the
                        ' voucher number empty as if cancelled.
                        objfrmEntry.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                        objfrmEntry.ShowDialog(m_ObjBaseForm)
                        ' Cancel or timeout leaves szVoucherNo empty, which the check below turns
                        ' into ResultError with no message.
                        If objfrmEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                            szVoucherNo = objfrmEntry.ReturnString
                        End If
                        objfrmEntry.Dispose()
                        objfrmEntry = Nothing
                    End If

                    If szVoucherNo.Length > 0 Then

                        ' A code that passes validation skips this whole block and goes straight
                        ' to redemption with the number as entered.
                        If Not m_objLogicGroupLoyalty.VoucherValid(objLoyalty, szVoucherNo) Then
                            ' When voucher listing is enabled, an invalid code is replaced by a
                            ' choice from the customer's vouchers instead of failing outright.
                            If bShowVouchersIfError Then
                                Dim Vouchers() As cLogicGroupLoyalty.Reward
                                ' A Nothing array and an empty array both end in the same "No
                                ' Vouchers Available" error.
                                Vouchers = m_objLogicGroupLoyalty.GetVouchers(objLoyalty)
                                If Not Vouchers Is Nothing Then
                                    If Vouchers.Length > 0 Then
                                        Dim cItem As RoundedListview.RoundedListViewItem
                                        Dim cListForm As frmListSelection
                                        Dim objSelectedVoucher As cLogicGroupLoyalty.Reward

                                        objSelectedVoucher = Nothing
                                        ' Clearing the entered code means only a voucher picked
                                        ' from the list can be redeemed from here on.
                                        szVoucherNo = String.Empty
                                        cListForm = New frmListSelection
                                        cListForm.Title = cUsrTxt.Txt("Select A Valid Voucher")
                                        ' The X strings set the width of the Code and Description
                                        ' columns in the list.
                                        cListForm.AddCol(1, "XXXXXXXXXXXXXXXXXXXXXXXX", cUsrTxt.Txt("Code"))
                                        cListForm.AddCol(2, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", cUsrTxt.Txt("Description"))
                                        cListForm.ShowHeaders = True
                                        ' Nothing entries in the returned array are skipped, so
                                        ' the list can hold fewer rows than the array has
                                        ' elements.
                                        For Each Voucher As cLogicGroupLoyalty.Reward In Vouchers
                                            If Not Voucher Is Nothing Then
                                                cItem = New RoundedListview.RoundedListViewItem
                                                ' The Reward object is stored on the row so
                                                ' SelectedItem returns it directly and its
                                                ' Identifier can be read after the dialog closes.
                                                cItem.ItemData = Voucher
                                                cItem.SetItem(1, 1, Voucher.Identifier)
                                                cItem.SetItem(2, 1, Voucher.Description)
                                                cListForm.AddItem(cItem)
                                            End If
                                        Next
                                        cListForm.ShowDialog(m_ObjBaseForm)
                                        If cListForm.DialogResult = Windows.Forms.DialogResult.OK Then
                                            objSelectedVoucher = cListForm.SelectedItem
                                        End If
                                        cListForm.Dispose()
                                        cListForm = Nothing

                                        ' Closing the list without a selection gives ResultError
                                        ' with empty text, so no message box is raised.
                                        If Not objSelectedVoucher Is Nothing Then
                                            szVoucherNo = objSelectedVoucher.Identifier
                                        Else
                                            cKeyReturn.iRetCode = eNumRetCode.ResultError
                                            cKeyReturn.szText = String.Empty
                                        End If
                                    Else
                                        cKeyReturn.iRetCode = eNumRetCode.ResultError
                                        cKeyReturn.szText = cUsrTxt.Txt("No Vouchers Available")
                                    End If
                                Else
                                    cKeyReturn.iRetCode = eNumRetCode.ResultError
                                    cKeyReturn.szText = cUsrTxt.Txt("No Vouchers Available")
                                End If
                            Else
                                ' Without listing enabled, the error text includes the rejected
                                ' code.
                                cKeyReturn.iRetCode = eNumRetCode.ResultError
                                cKeyReturn.szText = cUsrTxt.Txt("Invalid Voucher Code #1", szVoucherNo)
                            End If

                        End If

                        ' This runs for a code that was valid as entered and for one picked from
                        ' the list; any earlier error skips redemption.
                        If cKeyReturn.iRetCode = eNumRetCode.ResultOK Then
                            If szVoucherNo.Length > 0 Then
                                ' RedeemVoucher is passed the transaction and clerk as well as the
                                ' customer line and code, and returns the accepted voucher in
                                ' m_objValidVoucher.
                                cLogicGroupVoucherResult = m_objLogicGroupLoyalty.RedeemVoucher(objLoyalty, objTrans, szVoucherNo, objCurrentClerk)

                                ' Host-side refusal text is passed straight through as the message
                                ' shown to the operator.
                                If cLogicGroupVoucherResult.m_bError Then
                                    cKeyReturn.iRetCode = eNumRetCode.ResultError
                                    cKeyReturn.szText = cLogicGroupVoucherResult.m_szError
                                Else
                                    ' The voucher line records the voucher's identifier,
                                    ' description and string data, the customer's card number
                                    ' used, and any clerk who authorised an override earlier in
                                    ' this key event.
                                    objTrans.AddLogicGroupVoucher(objJournal, CurrencySymbolFormatted, cLogicGroupVoucherResult.m_objValidVoucher.Identifier, cLogicGroupVoucherResult.m_objValidVoucher.Description, objLoyalty.CardNoUsed, gblOptions.cThisECR, objCurrentClerk, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, cLogicGroupVoucherResult.m_objValidVoucher.StringData, objKeyEventArgs.SecurityClerkOverride)
                                End If
                            Else
                                ' Reached only if szVoucherNo is empty at this point; the error
                                ' carries no message.
                                cKeyReturn.iRetCode = eNumRetCode.ResultError
                                cKeyReturn.szText = String.Empty
                            End If
                        End If
                    Else
                        ' No voucher number after the prompt means the operator cancelled, so the
                        ' error has no message.
                        cKeyReturn.iRetCode = eNumRetCode.ResultError
                    End If

                Else
                    cKeyReturn.iRetCode = eNumRetCode.ResultError
                    cKeyReturn.szText = cUsrTxt.Txt("No Loyalty Customer")
                End If

            Else
                cKeyReturn.iRetCode = eNumRetCode.ResultError
                cKeyReturn.szText = cUsrTxt.NoTransaction
            End If
        Else
            cKeyReturn.iRetCode = eNumRetCode.ResultError
            cKeyReturn.szText = cLoyInit.m_szError
        End If

        ' This runs on success and on error alike. A voucher line may have changed the total, so
        ' the payment screen subtotal is recalculated whenever that screen is showing.
        If CurrentMode = eMode.ePaymentScreen Then

            ' The subtotal is recalculated while the payment screen remains open; the final flags
            ' choose how PrepareSubTotal runs in this context.
            PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, _
                            objRearForm, objRearDisplay, objCCTVDevice, gblOptions.cThisECR, _
                            objKeyEventArgs, bUnattended, False, True)
            ' Unattended tills have no operator keyboard to rebuild.
            If Not bUnattended Then
                ' CurrentMode is read again after PrepareSubTotal, so the payment keyboard is
                ' rebuilt only if the payment screen is still current at that point.
                If CurrentMode = eMode.ePaymentScreen Then
                    SafeInitPaymentKeyboard(objJournal, True, False, objTrans)
                End If
            End If
        End If

        Return cKeyReturn
    End Function

    ''' <summary>
    ''' Attaches a LogicGroup loyalty customer using the keypad value as the ID. The work is done by
    ''' EnterLogicGroupDetails, whose KEYRETURN_STRUCT replaces the one set up here, so the two
    ''' blank texts only matter if that call returns Nothing.
    ''' </summary>
    Private Function EnterLogicGroupLoyaltyID_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                               ByRef objRearForm As CustomControl.frmRearScreen, ByVal szKeyPadValue As String, ByVal bUnattended As Boolean,
                                                       ByRef objRearDisplay As cRearDisplay,
                                                       ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast) As KEYRETURN_STRUCT
        Dim szMask As String
        Dim cKeyReturn As New KEYRETURN_STRUCT

        cKeyReturn.szJournalText = String.Empty
        cKeyReturn.szText = String.Empty

        ' The keypad value is passed through StringtoString before use as the ID.
        szMask = cUtilities.StringtoString(szKeyPadValue)

        cKeyReturn = EnterLogicGroupDetails(objJournal, objTrans, szMask, objCurrentClerk, objKeyEventArgs, objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast)

        ' Same payment screen refresh as after a voucher redemption, because adding a customer can
        ' change the total.
        If CurrentMode = eMode.ePaymentScreen Then
            PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, _
                            objRearForm, objRearDisplay, objCCTVDevice, gblOptions.cThisECR, _
                            objKeyEventArgs, bUnattended, False, True)
            If Not bUnattended Then
                If CurrentMode = eMode.ePaymentScreen Then
                    SafeInitPaymentKeyboard(objJournal, True, False, objTrans)
                End If
            End If
        End If

        Return cKeyReturn
    End Function

    ''' <summary>
    ''' Adds a member record using the member type set in the function record. Only the ThankQ type
    ''' is handled here; the LogicGroup type and any other type end in an error without prompting.
    ''' </summary>
    Private Function AddMember_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec,
                                        ByRef objCurrentClerk As cClerkRec,
                                        ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                        ByRef objRearForm As CustomControl.frmRearScreen,
                                        ByVal objKey As KeyboardControl.cButton,
                                        ByVal bUnattended As Boolean,
                                        ByVal szKeyPadValue As String, _
                                        ByRef objRearDisplay As cRearDisplay,
                                        ByRef objCCTVDevice As cCCTVDevice,
                                        ByRef objSalesBroadcast As cSalesBroadcast,
                                        ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT

        Dim cKeyReturn As New KEYRETURN_STRUCT
        Dim szArgCode As String
        Dim cCustomerData As cEnterLoyaltyDetailsResult = Nothing
        ' cAddMember decodes the member type from the function record options.
        Dim cLoyalty As New FunctionFlags.cAddMember(objRec)

        cKeyReturn.iRetCode = eNumRetCode.ResultOK
        cKeyReturn.szJournalText = String.Empty
        cKeyReturn.szText = String.Empty

        ' A member can only be added to an open transaction.
        If Not objTrans Is Nothing Then

            szArgCode = cUtilities.StringtoString(szKeyPadValue)

            Select Case cLoyalty.m_eMemberType
                ' The LogicGroup member type is recognised but has no add-member routine, so it
                ' fails with its own message.
                Case FunctionFlags.cAddMember.eMemberTypes.eLogicGroupLoyalty

                    cKeyReturn.iRetCode = eNumRetCode.ResultError
                    cKeyReturn.szText = "Memeber Type Not Configured"

                ' The positional True and False arguments select how EnterThankQDetails behaves in
                ' the add-member context; its result is checked below.
                Case FunctionFlags.cAddMember.eMemberTypes.eThankQ '1

                    cCustomerData = EnterThankQDetails(objJournal, objTrans, szArgCode, False, _
                                                       objCurrentClerk, objKeyEventArgs, objRearForm, _
                                                       True, bUnattended, _
                                                       objRearDisplay, objCCTVDevice, objSalesBroadcast, objThisEcr)

                ' Any member type not listed above fails with a different message than the
                ' LogicGroup case.
                Case Else

                    cKeyReturn.iRetCode = eNumRetCode.ResultError
                    cKeyReturn.szText = "Memeber Type Not Supported"

            End Select

            ' This check is skipped when the member type was rejected, so cCustomerData is only
            ' examined after an entry routine has actually run.
            If cKeyReturn.iRetCode = eNumRetCode.ResultOK Then
                ' A Nothing result is treated as an error with "No Result", because there is no
                ' customer data to report.
                If Not cCustomerData Is Nothing Then
                    If cCustomerData.m_bError Then
                        cKeyReturn.iRetCode = eNumRetCode.ResultError
                        cKeyReturn.szText = cCustomerData.m_szText
                    End If

                Else
                    cKeyReturn.iRetCode = eNumRetCode.ResultError
                    cKeyReturn.szText = "No Result"
                End If
            End If

        Else
            ' Without an open transaction the standard no-transaction text is returned.
            cKeyReturn.iRetCode = eNumRetCode.ResultError
            cKeyReturn.szText = cUsrTxt.NoTransaction
        End If

        Return cKeyReturn
    End Function

    ''' <summary>
    ''' Routes loyalty card entry to the routine for the configured loyalty type and returns its
    ''' result unchanged; a Nothing return comes only from the selected routine. Each provider
    ''' routine takes its own argument list, so the positional -1, 0, True, False and Nothing values
    ''' belong to that routine and must be kept in step with its signature.
    ''' </summary>
    Private Function LoyaltyFunctionProc(ByRef objJournal As CustomControl.CustomJournal, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast, _
                                     ByRef objRearForm As CustomControl.frmRearScreen, ByRef objTrans As cTransaction, ByVal objCurrentClerk As cClerkRec, ByVal objKeyEventArgs As PosLinkKeyEventArgs, _
                                     ByVal bUnattended As Boolean, _
                                     ByVal objThisEcr As cECRRec, ByVal bAlphaEntry As Boolean, ByVal bCheckCheckDigit As Boolean, ByVal eLoyType As FunctionFlags.cLoyalty.eLoyaltyType, ByVal szCardNo As String) As cEnterLoyaltyDetailsResult

        Dim cCustomerData As cEnterLoyaltyDetailsResult = Nothing

        Select Case eLoyType

            ' The three Pepper variants each get a fresh local guest list that starts as Nothing.
            Case FunctionFlags.cLoyalty.eLoyaltyType.ePepperQRLoyalty
                Dim objList As cListCheckedinGuestsResult = Nothing
                cCustomerData = EnterPepperQRLoyaltyDetails(objJournal, objTrans, _
                                                            szCardNo, -1, False, _
                                                            objCurrentClerk, objKeyEventArgs, _
                                                            objRearForm, True, bUnattended, objList, _
                                                            objRearDisplay, objCCTVDevice, objSalesBroadcast)

            Case FunctionFlags.cLoyalty.eLoyaltyType.ePepperManualCheckinLoyalty
                Dim objList As cListCheckedinGuestsResult = Nothing
                cCustomerData = EnterPepperManualCheckinLoyaltyDetails(objJournal, objTrans, _
                                                            szCardNo, -1, False, _
                                                            objCurrentClerk, objKeyEventArgs, _
                                                            objRearForm, True, bUnattended, objList, _
                                                            objRearDisplay, objCCTVDevice, objSalesBroadcast)

            Case FunctionFlags.cLoyalty.eLoyaltyType.ePepperLoyalty
                Dim objList As cListCheckedinGuestsResult = Nothing
                cCustomerData = EnterPepperLoyaltyDetails(objJournal, objTrans, _
                                                            szCardNo, -1, False, _
                                                            objCurrentClerk, objKeyEventArgs, _
                                                            objRearForm, True, bUnattended, objList, _
                                                            objRearDisplay, objCCTVDevice, objSalesBroadcast)

            ' The StockLink5 routine is the only one among these that also takes the ECR record
            ' and the unattended flag together with the -1 and False pair.
            Case FunctionFlags.cLoyalty.eLoyaltyType.eStockLink5Loyalty

                cCustomerData = Enter5LoyaltyDetails(objJournal, objTrans,
                                                        szCardNo, -1, False,
                                                        objCurrentClerk, objKeyEventArgs, objRearForm, True, bUnattended, objRearDisplay,
                                                        objCCTVDevice, objSalesBroadcast, objThisEcr)

            ' The StockLink routine does not take bUnattended; its two positional False values are
            ' passed as fixed arguments instead.
            Case FunctionFlags.cLoyalty.eLoyaltyType.eStockLinkLoyalty

                cCustomerData = EnterStockLinkLoyaltyDetails(objJournal, objTrans,
                                                        szCardNo, -1, False, False,
                                                        objCurrentClerk, True, objKeyEventArgs, objRearForm, False, objRearDisplay,
                                                        objCCTVDevice, objSalesBroadcast)

            ' The Givex routine takes bUnattended as its last argument rather than after the rear
            ' form.
            Case FunctionFlags.cLoyalty.eLoyaltyType.eGivexLoyalty

                cCustomerData = EnterGivexLoyaltyDetails(objJournal, objTrans,
                                                         szCardNo, -1, False, _
                                                        objCurrentClerk, objKeyEventArgs, _
                                                        objRearForm, objRearDisplay,
                                                        objCCTVDevice, objSalesBroadcast, bUnattended)

            ' External loyalty is the only type that receives both the alpha-entry and check-digit
            ' options from the function flags.
            Case FunctionFlags.cLoyalty.eLoyaltyType.eExternalLoyalty

                cCustomerData = EnterExternalLoyaltyDetails(objJournal, _
                                                            objTrans, _
                                                            szCardNo, _
                                                            objCurrentClerk, _
                                                            objKeyEventArgs, _
                                                            objRearForm, _
                                                            bUnattended, _
                                                            bAlphaEntry, _
                                                            bCheckCheckDigit,
                                                            objRearDisplay,
                                                            objCCTVDevice, objSalesBroadcast, objThisEcr)

            ' The Eagle Eye stamp and reward routines receive the alpha-entry option but not the
            ' check-digit option.
            Case FunctionFlags.cLoyalty.eLoyaltyType.eEagleEyeStamps
                cCustomerData = EnterEagleEyeStampCardDetails(objJournal, _
                                                                 objTrans, _
                                                                 szCardNo, _
                                                                 objCurrentClerk, _
                                                                 objKeyEventArgs, _
                                                                 objRearForm, _
                                                                 bUnattended, _
                                                                 bAlphaEntry,
                                                                 objRearDisplay,
                                                                 objCCTVDevice, objSalesBroadcast, objThisEcr)

            Case FunctionFlags.cLoyalty.eLoyaltyType.eEagleEyeRewards
                cCustomerData = EnterEagleEyeReawrdCardDetails(objJournal, _
                                                                 objTrans, _
                                                                 szCardNo, _
                                                                 objCurrentClerk, _
                                                                 objKeyEventArgs, _
                                                                 objRearForm, _
                                                                 bUnattended, _
                                                                 bAlphaEntry,
                                                                 objRearDisplay,
                                                                 objCCTVDevice, objSalesBroadcast, objThisEcr)

            ' The Como routine takes the unattended flag last, after the sales broadcast device.
            Case FunctionFlags.cLoyalty.eLoyaltyType.eComoLoyalty

                cCustomerData = EnterComoLoyaltyDetails(objJournal, objTrans,
                                                        szCardNo, _
                                                        -1, False,
                                                        objCurrentClerk, objKeyEventArgs, _
                                                        objRearForm, True,
                                                        objRearDisplay,
                                                        objCCTVDevice, objSalesBroadcast, bUnattended)

            ' The Atreemo routine takes an extra fixed True before the ECR record.
            Case FunctionFlags.cLoyalty.eLoyaltyType.eAtreemoLoyalty

                cCustomerData = EnterAtreemoLoyaltyDetails(objJournal, objTrans,
                                                            szCardNo, _
                                                            -1, False,
                                                            objCurrentClerk, objKeyEventArgs,
                                                            objRearForm, True, bUnattended,
                                                            objRearDisplay,
                                                            objCCTVDevice, objSalesBroadcast, True, objThisEcr)

            ' Playtech Neon is called with 0 where most other routines get -1, with Nothing for
            ' its list argument, and with bAlphaEntry last.
            Case FunctionFlags.cLoyalty.eLoyaltyType.ePlaytechNeon

                cCustomerData = EnterPlaytechNeonCustomerDetails(objJournal,
                                                                 objTrans, _
                                                                 szCardNo, _
                                                                 0, _
                                                                 True, _
                                                                 objCurrentClerk, _
                                                                 objKeyEventArgs, _
                                                                 objRearForm, _
                                                                 True, _
                                                                 bUnattended, _
                                                                 Nothing, _
                                                                 objRearDisplay, _
                                                                 objCCTVDevice, _
                                                                 objSalesBroadcast, _
                                                                 True, _
                                                                 objThisEcr, True, bAlphaEntry)
            ' Any other loyalty type, including unset values, falls back to the StockLink routine
            ' with the same arguments as the explicit StockLink case.
            Case Else

                cCustomerData = EnterStockLinkLoyaltyDetails(objJournal, objTrans,
                                                  szCardNo, -1, False, False,
                                                  objCurrentClerk, True, objKeyEventArgs, objRearForm, False, objRearDisplay,
                                                  objCCTVDevice, objSalesBroadcast)

        End Select

        ' The result may be Nothing if the chosen routine returned Nothing; callers must check for
        ' it.
        Return cCustomerData

    End Function

    ''' <summary>
    ''' Handles the loyalty key: reads the loyalty type and entry options from the function record,
    ''' runs the matching entry routine, and converts its result into a KEYRETURN_STRUCT.
    ''' </summary>
    Private Function Loyalty_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                          ByRef objRearForm As CustomControl.frmRearScreen, ByVal objKey As KeyboardControl.cButton, ByVal bUnattended As Boolean, _
                                          ByVal szKeyPadValue As String, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast, ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT

        Dim cKeyReturn As New KEYRETURN_STRUCT
        Dim szArgCode As String
        Dim cCustomerData As cEnterLoyaltyDetailsResult = Nothing
        ' cLoyalty decodes the card type and the alpha-entry and check-digit flags from the
        ' function record.
        Dim cLoyalty As New FunctionFlags.cLoyalty(objRec)

        cKeyReturn.iRetCode = eNumRetCode.ResultOK
        cKeyReturn.szJournalText = String.Empty
        cKeyReturn.szText = String.Empty

        ' Loyalty entry needs an open transaction to attach the customer to.
        If Not objTrans Is Nothing Then

            ' The keypad value becomes the card number passed to the entry routine; an empty value
            ' is passed on as it is.
            szArgCode = cUtilities.StringtoString(szKeyPadValue)
            cCustomerData = LoyaltyFunctionProc(objJournal, objRearDisplay, objCCTVDevice, objSalesBroadcast, objRearForm, objTrans, objCurrentClerk, objKeyEventArgs, bUnattended, objThisEcr, cLoyalty.GetFlag(FunctionFlags.cLoyalty.Flags.eLoyAlphaEntry), cLoyalty.GetFlag(FunctionFlags.cLoyalty.Flags.eLoyCheckDigit), cLoyalty.m_eLoyaltyCardType, szArgCode)

            ' m_bError alone decides the return code; the text fields are copied for both
            ' outcomes.
            If Not cCustomerData Is Nothing Then
                If cCustomerData.m_bError Then
                    cKeyReturn.iRetCode = eNumRetCode.ResultError
                Else
                    cKeyReturn.iRetCode = eNumRetCode.ResultOK
                End If

                ' Copying the text on success lets the key handler show an informational message
                ' when bShowTextIfOKResult is set, using the routine's own message box title.
                cKeyReturn.szText = cCustomerData.m_szText
                cKeyReturn.szMsgBoxTitleText = cCustomerData.m_szMsgBoxTitleText
                cKeyReturn.bShowTextIfOKResult = cCustomerData.m_bShowTextIfOKResult
            Else
                ' A Nothing result from the entry routine is an error with empty text.
                cKeyReturn.iRetCode = eNumRetCode.ResultError
            End If

        Else
            ' Without an open transaction the standard no-transaction text is returned.
            cKeyReturn.iRetCode = eNumRetCode.ResultError
            cKeyReturn.szText = cUsrTxt.NoTransaction
        End If

        Return cKeyReturn
    End Function

    ''' <summary>
    ''' Starts a refund of an earlier transaction. It checks that nothing has been sold yet and that
    ''' no Pepper customer is present, and checks refund permission, with a clerk override if
    ''' needed. It then collects the reference that the search method configured in the function
    ''' record needs. Only when all of these pass does it hand over to RefundTransactionProc, whose
    ''' result becomes the return value.
    ''' </summary>
    Private Function RefundTransaction_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, _
                            ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As cClerkRec, ByVal bUnattended As Boolean, ByVal objThisECR As cECRRec, ByRef objRearDisplay As cRearDisplay, _
                                                ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, ByRef objRearForm As CustomControl.frmRearScreen) As KEYRETURN_STRUCT

        Dim cKeyReturn As New KEYRETURN_STRUCT

        Dim szOriginalRef As String = String.Empty
        Dim szPepperName As String = String.Empty


        ' The function record supplies the search method and the flags for looking up the
        ' referenced transaction and applying the out-of-date limit.
        Dim objFunctionFlag As New FunctionFlags.cRefundTransaction(objRec)
        Dim bRefund As Boolean

        ' Refunds are allowed by default when no clerk security profile is loaded; a loaded
        ' profile's refund right decides.
        bRefund = True
        If Not gblOptions.objClerkSecurity Is Nothing Then
            bRefund = gblOptions.objClerkSecurity.m_bAllowedRefund
        End If

        cKeyReturn.szJournalText = String.Empty
        cKeyReturn.szText = String.Empty

        If Not objTrans Is Nothing Then

            ' A refund must start on an empty transaction: any sold item count other than zero
            ' blocks it.
            If objTrans.SubTotalItemCount(True, False) <> 0 Then

                cKeyReturn.iRetCode = eNumRetCode.ResultError
                cKeyReturn.szText = cUsrTxt.Txt("Cannot Refund When Items Have Been Sold")
                cKeyReturn.bResetFunctionBarPage = False

            End If

            If cKeyReturn.iRetCode = eNumRetCode.ResultOK Then

                ' A Pepper present-user line on the transaction also blocks the refund.
                If Not objTrans.GetLineItem(cTransItem.eLineTypes.ePepperPresentUser) Is Nothing Then

                    cKeyReturn.iRetCode = eNumRetCode.ResultError
                    cKeyReturn.szText = cUsrTxt.Txt("Cannot Refund When Pepper Customer On Transaction")
                    cKeyReturn.bResetFunctionBarPage = False

                End If

            End If

            If cKeyReturn.iRetCode = eNumRetCode.ResultOK Then

                ' A clerk without refund rights can have another clerk authorise the refund
                ' through the security override prompt.
                If Not bRefund Then
                    Dim cClerkSecOverride As cClerkSecurityOverrideResult

                    cClerkSecOverride = ClerkSecurityOverride(objCurrentClerk, _
                                                            cUsrTxt.Txt("You Are Not Allowed To Refund Items"),
                                                           bUnattended, objTrans)
                    ' The override counts only if the authorising clerk's own profile allows
                    ' refunds. Their clerk number is stored on the key event args so later steps
                    ' can record who authorised it.
                    If Not cClerkSecOverride.m_objClerkSecurity Is Nothing Then
                        bRefund = cClerkSecOverride.m_objClerkSecurity.m_bAllowedRefund
                        If bRefund Then
                            objKeyEventArgs.SecurityClerkOverride = cClerkSecOverride.m_lClerkUsed
                        End If
                    End If
                End If

                ' A refused override falls through to the "You Are Not Allowed To Refund" error
                ' below.
                If bRefund Then
                    Dim szTmpStr As String = String.Empty

                    Select Case objFunctionFlag.m_eSearchMethod

                        ' Receipt reference search prompts for the reference. OK with an empty
                        ' entry keeps ResultOK and leaves szOriginalRef empty.
                        Case FunctionFlags.cRefundTransaction.eTransSearchType.eReceiptRefSearch

                            szTmpStr = cUsrTxt.Txt("Enter Receipt Reference")
                            Dim objfrmEntry As New frmEntry(szTmpStr, 28, 40, False, False, String.Empty)
                            objfrmEntry.ShowDialog(m_ObjBaseForm)
                            If objfrmEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                                cKeyReturn.iRetCode = eNumRetCode.ResultOK
                                If objfrmEntry.ReturnString.Length > 0 Then
                                    szOriginalRef = objfrmEntry.ReturnString
                                    If szOriginalRef.Length = 0 Then
                                        cKeyReturn.iRetCode = eNumRetCode.ResultError
                                    End If
                                End If
                            Else
                                ' Cancelling the prompt fails quietly: the function bar page is
                                ' kept and event dispatch for this key is suppressed.
                                cKeyReturn.iRetCode = eNumRetCode.ResultError
                                cKeyReturn.bResetFunctionBarPage = False
                                cKeyReturn.bIgnoreEventsDispatch = True
                            End If
                            objfrmEntry.Dispose()
                            objfrmEntry = Nothing

                        ' Pepper order number search needs at least one Pepper media type
                        ' configured. The three types are tried in turn: ticket, pre-sales ticket,
                        ' then cook printer. Only whether one exists matters here.
                        Case FunctionFlags.cRefundTransaction.eTransSearchType.ePepperOrderNumberSearch

                            Dim objMedia As New cMedia
                            Dim objMediaRec As cMediaRec

                            objMediaRec = objMedia.FindMediaType(cMediaRec.eNumMediaTypes.ePepperTicket)
                            If objMediaRec Is Nothing Then
                                objMediaRec = objMedia.FindMediaType(cMediaRec.eNumMediaTypes.ePreSalesPepperTicket)
                                If objMediaRec Is Nothing Then
                                    objMediaRec = objMedia.FindMediaType(cMediaRec.eNumMediaTypes.ePepperCookPrinter)
                                End If
                            End If

                            If Not objMediaRec Is Nothing Then
                                szTmpStr = cUsrTxt.Txt("Enter Pepper Order Number")
                                Dim objfrmEntry As New frmEntry(szTmpStr, 28, 40, False, False, String.Empty)
                                objfrmEntry.ShowDialog(m_ObjBaseForm)
                                If objfrmEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                                    cKeyReturn.iRetCode = eNumRetCode.ResultOK
                                    If objfrmEntry.ReturnString.Length > 0 Then
                                        szOriginalRef = objfrmEntry.ReturnString
                                        If szOriginalRef.Length = 0 Then
                                            cKeyReturn.iRetCode = eNumRetCode.ResultError
                                            cKeyReturn.bResetFunctionBarPage = False
                                            cKeyReturn.bIgnoreEventsDispatch = True
                                        End If
                                    End If
                                Else
                                    cKeyReturn.iRetCode = eNumRetCode.ResultError
                                    cKeyReturn.bResetFunctionBarPage = False
                                    cKeyReturn.bIgnoreEventsDispatch = True
                                End If
                                objfrmEntry.Dispose()
                                objfrmEntry = Nothing
                            Else
                                cKeyReturn.iRetCode = eNumRetCode.ResultError
                                cKeyReturn.szText = cUsrTxt.Txt("No Pepper Media Configured")
                                cKeyReturn.bResetFunctionBarPage = False
                                cKeyReturn.bIgnoreEventsDispatch = True

                            End If

                        ' Pepper present search uses the same media check, then lets the operator
                        ' pick a checked-in Pepper user instead of typing a reference.
                        Case FunctionFlags.cRefundTransaction.eTransSearchType.ePepperPresentSearch

                            Dim objMedia As New cMedia
                            Dim objMediaRec As cMediaRec

                            objMediaRec = objMedia.FindMediaType(cMediaRec.eNumMediaTypes.ePepperTicket)
                            If objMediaRec Is Nothing Then
                                objMediaRec = objMedia.FindMediaType(cMediaRec.eNumMediaTypes.ePreSalesPepperTicket)
                                If objMediaRec Is Nothing Then
                                    objMediaRec = objMedia.FindMediaType(cMediaRec.eNumMediaTypes.ePepperCookPrinter)
                                End If
                            End If

                            If Not objMediaRec Is Nothing Then
                                Dim cPepperUsers As cListCheckedinGuestsResult
                                ' The chosen user's code becomes the reference and their name is
                                ' passed on to RefundTransactionProc.
                                cPepperUsers = ListPepperUsers(objCurrentClerk, bUnattended, Nothing, False, True)
                                If Not cPepperUsers.m_bError Then
                                    szOriginalRef = cPepperUsers.m_szCode
                                    szPepperName = cPepperUsers.m_szUserName
                                    ' A selection that returns an empty code is treated as an
                                    ' error with no message.
                                    If szOriginalRef.Length = 0 Then
                                        cKeyReturn.iRetCode = eNumRetCode.ResultError
                                    End If
                                Else
                                    ' The error text from the Pepper user listing is shown to the
                                    ' operator.
                                    cKeyReturn.iRetCode = eNumRetCode.ResultError
                                    cKeyReturn.szText = cPepperUsers.m_szError
                                    cKeyReturn.bResetFunctionBarPage = False
                                    cKeyReturn.bIgnoreEventsDispatch = True
                                End If
                            Else
                                cKeyReturn.iRetCode = eNumRetCode.ResultError
                                cKeyReturn.szText = cUsrTxt.Txt("No Pepper Media Configured")
                                cKeyReturn.bResetFunctionBarPage = False
                                cKeyReturn.bIgnoreEventsDispatch = True

                            End If
                        ' Items search needs no reference, so an empty string is passed on.
                        Case FunctionFlags.cRefundTransaction.eTransSearchType.eItemsSearch
                            szOriginalRef = String.Empty

                        ' Search methods not listed above are rejected without starting the
                        ' refund.
                        Case Else
                            cKeyReturn.iRetCode = eNumRetCode.ResultError
                            cKeyReturn.szText = cUsrTxt.Txt("None Supported Refund Type")
                            cKeyReturn.bResetFunctionBarPage = False
                            cKeyReturn.bIgnoreEventsDispatch = True

                    End Select

                    ' Any failed prompt or check above skips the refund process.
                    If cKeyReturn.iRetCode = eNumRetCode.ResultOK Then

                        ' RefundTransactionProc performs the refund using the search method,
                        ' reference, Pepper name and the two lookup flags, and its
                        ' KEYRETURN_STRUCT replaces everything set so far.
                        cKeyReturn = RefundTransactionProc(objThisECR, objJournal, objCurrentClerk, objTrans,
                                                 objFunctionFlag.m_eSearchMethod, szOriginalRef, szPepperName, objFunctionFlag.GetFlag(FunctionFlags.cRefundTransaction.Flags.eLookupRefTran), objFunctionFlag.GetFlag(FunctionFlags.cRefundTransaction.Flags.eOutOfDateLimit),
                                                 objKeyEventArgs,
                                                objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, False)
                    End If

                Else
                    ' Reached when the clerk lacks refund rights and no valid override was given.
                    cKeyReturn.iRetCode = eNumRetCode.ResultError
                    cKeyReturn.szText = cUsrTxt.Txt("You Are Not Allowed To Refund")
                    cKeyReturn.bResetFunctionBarPage = False
                End If
            End If
        Else

            ' Without an open transaction the refund cannot start.
            cKeyReturn.iRetCode = eNumRetCode.ResultError
            cKeyReturn.szText = cUsrTxt.NoTransaction
            cKeyReturn.bResetFunctionBarPage = False
        End If


        Return cKeyReturn
    End Function


End Class
End Namespace
