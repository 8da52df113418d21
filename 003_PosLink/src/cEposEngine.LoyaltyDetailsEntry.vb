' Each function resolves a loyalty or guest customer for one external scheme and reports the
' outcome in a cEnterLoyaltyDetailsResult, where m_bError and m_szText carry failures back to the
' caller instead of exceptions. Several follow the same sequence. They refuse training-mode
' transactions, block a second card when the transaction already has an uncorrected customer line
' of the same type, and then get the customer either by a card lookup through a per-call request
' object or by a pick from ListCheckedinGuests. They finish by adding a customer line to the
' transaction. Functions that use the checked-in guest list return its raw result through the
' ByRef objGetCheckedInCustomer argument, so the caller can read the selection as well as
' objResult.
Option Strict Off
Option Explicit On

Imports EposDatabase
Imports EposDatabase.FunctionFlags
Imports CustomControl

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Foods"

    ''' <summary>
    ''' Links a checked-in guest from the eCheckPepper list to the transaction, but only when the
    ''' transaction has no named-guest line yet. Otherwise it returns an error naming the guest
    ''' already linked. The card number is passed to the guest lookup, and it is also echoed back in
    ''' m_szCardNo.
    ''' </summary>
    Private Function EnterPepperQRLoyaltyDetails(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal szCardNo As String, ByVal lOffLineSchemeNo As Long, ByVal bAlwaysShowConfirm As Boolean, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal bShowDialog As Boolean, ByVal bUnattended As Boolean, ByRef objGetCheckedInCustomer As cListCheckedinGuestsResult, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast) As cEnterLoyaltyDetailsResult
        ' The result starts as a non-error with empty text, so every path that sets no error
        ' reports success to the caller.
        Dim objResult As New cEnterLoyaltyDetailsResult
        objResult.m_szText = String.Empty
        objResult.m_bError = False
        objResult.m_szCardNo = szCardNo

        Dim objTransItem As cTransItem = Nothing
        If objTrans IsNot Nothing Then
            ' One named-guest line is enough to block linking. When objTrans is Nothing there is
            ' no line to find, so the guest lookup still runs.
            objTransItem = objTrans.GetLineItem(cTransItem.eLineTypes.eNamedGuest)
        End If
        If objTransItem Is Nothing Then
            ' The lookup result goes into the ByRef argument, so the caller receives it even when
            ' it carries an error.
            objGetCheckedInCustomer = ListCheckedinGuests(0, cMediaRec.eNumMediaTypes.eCheckPepper, objCurrentClerk, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, szCardNo, False)
            ' A Nothing lookup result leaves objResult as a non-error result, and no customer is
            ' added.
            If objGetCheckedInCustomer IsNot Nothing Then
                If Not objGetCheckedInCustomer.m_bError Then
                    ' Without a tab object nothing is added, yet the result still reports no
                    ' error.
                    If objGetCheckedInCustomer.m_objPepperTab IsNot Nothing Then
                        ' The guest's id, name, balance, points, rewards, order, location and
                        ' photo are passed through from the lookup result. objKeyEventArgs is
                        ' dereferenced here, so it must not be Nothing on this path.
                        AddPepperCustomerProc(objTrans, objJournal, cMediaRec.eNumMediaTypes.eCheckPepper,
                                              objGetCheckedInCustomer.m_objPepperTab.UserId,
                                              objGetCheckedInCustomer.m_objPepperTab.FullName,
                                              objGetCheckedInCustomer.m_dBalance,
                                              objGetCheckedInCustomer.m_lPoints,
                                              objGetCheckedInCustomer.m_objPepperTab.m_szid,
                                              gblOptions.cThisECR,
                                              objCurrentClerk, objRearForm,
                                              objRearDisplay, objSalesBroadcast, objCCTVDevice,
                                              objKeyEventArgs.SecurityClerkOverride,
                                              objGetCheckedInCustomer.m_objPepperTab.m_arrRewards,
                                              objGetCheckedInCustomer.m_szOrderID, String.Empty, objGetCheckedInCustomer.m_szLocationID, String.Empty, bUnattended,
                                              objGetCheckedInCustomer.m_objPepperTab.PhotoBase64)
                    End If
                Else
                    ' The lookup's own error text is passed through unchanged, under a fixed
                    ' title.
                    objResult.m_szText = objGetCheckedInCustomer.m_szError
                    objResult.m_bError = True
                    objResult.m_szMsgBoxTitleText = cUsrTxt.Txt("Pepper Error")
                End If
            End If
        Else
            objResult.m_bError = True
            ' The #1 placeholder in the text is filled with the description of the existing
            ' named-guest line.
            objResult.m_szText = cUsrTxt.Txt("Already Linked To Checked In Customer #1", objTransItem.Description)
        End If


        Return objResult
    End Function

    ''' <summary>
    ''' Same flow as the previous function. The only difference is the media type eLoyaltyPepper,
    ''' which goes both to the guest lookup and to the add-customer call.
    ''' </summary>
    Private Function EnterPepperLoyaltyDetails(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal szCardNo As String, ByVal lOffLineSchemeNo As Long, ByVal bAlwaysShowConfirm As Boolean, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal bShowDialog As Boolean, ByVal bUnattended As Boolean, ByRef objGetCheckedInCustomer As cListCheckedinGuestsResult, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast) As cEnterLoyaltyDetailsResult
        Dim objResult As New cEnterLoyaltyDetailsResult
        objResult.m_szText = String.Empty
        objResult.m_bError = False
        objResult.m_szCardNo = szCardNo
        'see if there is a checked in customer first
        Dim objTransItem As cTransItem = Nothing
        If objTrans IsNot Nothing Then
            objTransItem = objTrans.GetLineItem(cTransItem.eLineTypes.eNamedGuest)
        End If
        If objTransItem Is Nothing Then
            ' The media type chosen here decides which guest list is shown and how the added line
            ' is classified.
            objGetCheckedInCustomer = ListCheckedinGuests(0, cMediaRec.eNumMediaTypes.eLoyaltyPepper, objCurrentClerk, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, szCardNo, False)
            If objGetCheckedInCustomer IsNot Nothing Then
                If Not objGetCheckedInCustomer.m_bError Then
                    If objGetCheckedInCustomer.m_objPepperTab IsNot Nothing Then
                        AddPepperCustomerProc(objTrans, objJournal, cMediaRec.eNumMediaTypes.eLoyaltyPepper,
                                              objGetCheckedInCustomer.m_objPepperTab.UserId,
                                              objGetCheckedInCustomer.m_objPepperTab.FullName,
                                              objGetCheckedInCustomer.m_dBalance,
                                              objGetCheckedInCustomer.m_lPoints,
                                              objGetCheckedInCustomer.m_objPepperTab.m_szid,
                                              gblOptions.cThisECR,
                                              objCurrentClerk, objRearForm,
                                              objRearDisplay, objSalesBroadcast, objCCTVDevice,
                                              objKeyEventArgs.SecurityClerkOverride,
                                              objGetCheckedInCustomer.m_objPepperTab.m_arrRewards,
                                              objGetCheckedInCustomer.m_szOrderID, String.Empty, objGetCheckedInCustomer.m_szLocationID, String.Empty, bUnattended,
                                              objGetCheckedInCustomer.m_objPepperTab.PhotoBase64)
                    End If
                Else
                    objResult.m_szText = objGetCheckedInCustomer.m_szError
                    objResult.m_bError = True
                    objResult.m_szMsgBoxTitleText = cUsrTxt.Txt("Pepper Error")
                End If
            End If
        Else
            ' As in the previous function, an existing named-guest line stops the lookup entirely.
            objResult.m_bError = True
            objResult.m_szText = cUsrTxt.Txt("Already Linked To Checked In Customer #1", objTransItem.Description)
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' Resolves a customer in one of two ways. When bCardEntry is set, the card number is looked up
    ''' through a request object. Otherwise the customer is picked from the ePlaytechNeonCustomer
    ''' checked-in list. The customer then passes a membership-status check and an optional picture
    ''' confirmation, and is added only when bAddToTransaction is set. If adding is not requested, a
    ''' successful result carries no customer details.
    ''' </summary>
    Private Function EnterPlaytechNeonCustomerDetails(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal szCardNo As String, ByVal lOffLineSchemeNo As Long, ByVal bAlwaysShowConfirm As Boolean, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal bShowDialog As Boolean, ByVal bUnattended As Boolean, ByRef objGetCheckedInCustomer As cListCheckedinGuestsResult, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast, ByVal bCardEntry As Boolean, ByVal objThisEcr As cECRRec, ByVal bAddToTransaction As Boolean, ByVal bAlphaEntry As Boolean) As cEnterLoyaltyDetailsResult
        Dim objResult As New cEnterLoyaltyDetailsResult
        objResult.m_szText = String.Empty
        objResult.m_bError = False
        Dim objCustomer As cPlaytechNeonRequests.CustomerData = Nothing

        ' A Nothing card number becomes empty so the later Length checks and comparisons cannot
        ' fail on Nothing.
        If szCardNo Is Nothing Then
            szCardNo = String.Empty
        End If

        ' szUsedCardNo stays empty unless an existing customer line supplies a card number. A
        ' non-empty value blocks the whole entry further down.
        Dim szUsedCardNo = New String(CStr(String.Empty).ToCharArray)

        ' The training-mode and existing-card checks run only when the customer is to be added to
        ' a transaction.
        If bAddToTransaction AndAlso Not objTrans Is Nothing Then
            If objTrans.TrainingTrack Then
                objResult.m_szText = cUsrTxt.NotAllowedInTrainingMode
                objResult.m_bError = True
            ElseIf cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eAllowRedeemingPointsTwice) = False Then
                Dim oItems = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.ePlaytechNeonCustomer)
                If oItems.Count > 0 Then
                    Dim oTransitem As cTransItem
                    For Each oTransitem In oItems
                        szUsedCardNo = oTransitem.CardNoUsed
                    Next

                End If
            End If
        End If

        If Not objResult.m_bError Then
            ' Any card already on the transaction stops this entry, whatever card is now being
            ' offered.
            If szUsedCardNo.Length > 0 Then
                objResult.m_bError = True
                objResult.m_szText = cUsrTxt.Txt("Already Using Card") & ": " & szUsedCardNo
                ' ResetKeyPad is called on each "Already Using Card" rejection in this function.
                ResetKeyPad(bUnattended)
            Else
                If bCardEntry Then
                    'need to ask for card number 
                    If szCardNo.Length = 0 AndAlso Not bUnattended Then
                        Dim objResultCardNo = GetLoyaltyCardNo(cUsrTxt.Txt("Enter Card Number"), bAlphaEntry, cMagCardConfig.eNumCardTypes.ePlaytechNeon)
                        szCardNo = objResultCardNo.m_szCardNo
                        ' Cancelling the prompt sets the error without any text, so the caller
                        ' gets a silent failure.
                        If objResultCardNo.m_bCancel Then objResult.m_bError = True
                    End If

                    If Not objResult.m_bError Then
                        If bAddToTransaction AndAlso Not objTrans Is Nothing Then
                            ' This duplicate check runs even when redeeming points twice is
                            ' allowed. The exact same card can therefore never be added twice.
                            Dim oItems = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.ePlaytechNeonCustomer)
                            For Each oTransItem As cTransItem In oItems
                                If oTransItem.CardNoUsed = szCardNo Then
                                    objResult.m_bError = True
                                    objResult.m_szText = cUsrTxt.Txt("Already Using Card") & ": " & szCardNo
                                    ResetKeyPad(bUnattended)
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    If Not objResult.m_bError Then
                        ' Connection settings come from the interface configuration. A fresh
                        ' request object is built for each call and disposed after the lookup.
                        Dim oPlaytechNeonOptions As cInterfaces.cPlaytechNeonInterface = (New cInterfaces).GetInterFace(cInterfaces.eInterfaceType.ePlaytechNeon)
                        Dim objPlaytechNeon = New cPlaytechNeonRequests(objThisEcr, gblOptions.szAppPath, oPlaytechNeonOptions.URL, oPlaytechNeonOptions.TimeOut, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eUseRedirect), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ePlaytechNeonDoNotAccessDB), oPlaytechNeonOptions.UserName, oPlaytechNeonOptions.Password, cGlobalOptions.GetOption.LocationCode, oPlaytechNeonOptions.CasinoID)
                        Dim objCardInfo = objPlaytechNeon.GetCustomer(szCardNo)
                        ' A successful call that returns no customer is handled like a failed
                        ' call. Both produce the same error text and title, and both set
                        ' m_bShowTextIfOKResult.
                        If objCardInfo.m_bSuccess Then
                            If Not objCardInfo.m_objCustomer Is Nothing Then
                                objCustomer = objCardInfo.m_objCustomer
                            Else
                                objResult.m_bError = True
                                objResult.m_szText = cUsrTxt.Txt("Error: ") & objCardInfo.m_szError
                                objResult.m_szMsgBoxTitleText = cUsrTxt.Txt("Playtech Neon Info")
                                objResult.m_bShowTextIfOKResult = True
                            End If
                        Else
                            objResult.m_bError = True
                            objResult.m_szText = cUsrTxt.Txt("Error: ") & objCardInfo.m_szError
                            objResult.m_szMsgBoxTitleText = cUsrTxt.Txt("Playtech Neon Info")
                            objResult.m_bShowTextIfOKResult = True
                        End If
                        objPlaytechNeon.Dispose()
                    End If
                Else
                    'need to ask for checked in customer
                    objGetCheckedInCustomer = ListCheckedinGuests(0, cMediaRec.eNumMediaTypes.ePlaytechNeonCustomer, objCurrentClerk, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, szCardNo, False)
                    If objGetCheckedInCustomer IsNot Nothing Then
                        If Not objGetCheckedInCustomer.m_bError Then
                            If objGetCheckedInCustomer.m_objPlayTechNeonTab IsNot Nothing Then
                                ' The guest tab object is used directly as the customer data, so
                                ' both paths feed the same checks below.
                                objCustomer = objGetCheckedInCustomer.m_objPlayTechNeonTab
                                If Not objResult.m_bError Then
                                    If bAddToTransaction AndAlso Not objTrans Is Nothing Then
                                        Dim oItems = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.ePlaytechNeonCustomer)
                                        For Each oTransItem As cTransItem In oItems
                                            ' A guest whose card is already on an uncorrected line
                                            ' is rejected, just as on the card-entry path.
                                            If oTransItem.CardNoUsed = objCustomer.CardNumber Then
                                                objResult.m_bError = True
                                                objResult.m_szText = cUsrTxt.Txt("Already Using Card") & ": " & objCustomer.CardNumber
                                                ResetKeyPad(bUnattended)
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Else
                            ' The lookup's error text is passed through unchanged under a fixed
                            ' title.
                            objResult.m_szText = objGetCheckedInCustomer.m_szError
                            objResult.m_bError = True
                            objResult.m_szMsgBoxTitleText = cUsrTxt.Txt("Playtech Neon Error")
                        End If
                    Else
                        ' Unlike the two earlier guest-linking functions, a Nothing lookup result
                        ' here counts as an error, with empty text.
                        objResult.m_bError = True
                    End If

                End If
            End If
            ' When no customer was found but no error was raised, for example a guest result
            ' without a tab, nothing further happens and success is returned.
            If Not objResult.m_bError AndAlso Not objCustomer Is Nothing Then
                ' Any status other than "active", compared case-insensitively, counts as
                ' suspended. An attended user may override it, but an unattended call always
                ' fails.
                If objCustomer.ValidMembership.ToLower <> "active" Then
                    If Not bUnattended Then
                        ' Choosing the second button, "No", cancels with an empty message. "Yes"
                        ' lets processing continue.
                        If SafeShowMsgBox(cUsrTxt.Txt("Playtech Neon Info"), cUsrTxt.Txt("Member Suspended. Would you like to proceed?"), 30, cUsrTxt.Txt("Yes"), cUsrTxt.Txt("No"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton2 Then
                            objResult.m_bError = True
                        End If
                    Else
                        objResult.m_bError = True
                        ' This text is a literal and does not go through cUsrTxt.Txt, unlike the
                        ' other messages here.
                        objResult.m_szText = "Member Suspended"
                    End If
                End If
                If Not objResult.m_bError Then
                    If Not bUnattended Then
                        ' The picture confirmation is shown only when attended and bShowDialog is
                        ' set. Any dialog result other than OK cancels with empty text.
                        If bShowDialog Then
                            Dim frmThisForm As New frmConfirmLoyaltyPicture(objCustomer)
                            frmThisForm.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                            frmThisForm.ShowDialog(m_ObjBaseForm)
                            If frmThisForm.DialogResult <> Windows.Forms.DialogResult.OK Then
                                objResult.m_szText = ""
                                objResult.m_bError = True
                            End If
                            frmThisForm.Dispose()
                        End If
                    End If

                    If Not objResult.m_bError Then
                        If bAddToTransaction Then
                            ' The add procedure's result replaces objResult completely. Whatever
                            ' it returns is what the caller sees, and a literal "photo" is passed
                            ' in place of an image.
                            objResult = AddPlaytechNeonCustomerProc(objTrans, objJournal, cMediaRec.eNumMediaTypes.ePlaytechNeonCustomer, objThisEcr, objCurrentClerk, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, bUnattended, "photo", objCustomer.CardNumber, objCustomer.CashBalance, objCustomer.CompBalance, objCustomer.FreeplayBalance, objCustomer.HideCompBalance, objCustomer.LoyaltyBalance, objCustomer.Points, objCustomer.MembershipTypeName, objCustomer.Number, objCustomer.PlayerTierName, objCustomer.Title, objCustomer.Forename, objCustomer.Middlename, objCustomer.Surname)
                        End If

                    End If
                End If
            End If
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' Shows the eLoke checked-in guest list with no card filter and passes any lookup error back
    ''' under a fixed title. It adds nothing to the transaction itself, so the caller must act on
    ''' the selection returned in objGetCheckedInCustomer.
    ''' </summary>
    Private Function EnterLokeDetails(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal szCardNo As String, ByVal lOffLineSchemeNo As Long, ByVal bAlwaysShowConfirm As Boolean, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal bShowDialog As Boolean, ByVal bUnattended As Boolean, ByRef objGetCheckedInCustomer As cListCheckedinGuestsResult, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast) As cEnterLoyaltyDetailsResult
        Dim objResult As New cEnterLoyaltyDetailsResult
        objResult.m_szText = String.Empty
        objResult.m_bError = False
        objGetCheckedInCustomer = ListCheckedinGuests(0, cMediaRec.eNumMediaTypes.eLoke, objCurrentClerk, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, String.Empty, False)
        If objGetCheckedInCustomer IsNot Nothing Then
            If objGetCheckedInCustomer.m_bError Then
                objResult.m_szText = objGetCheckedInCustomer.m_szError
                objResult.m_bError = True
                objResult.m_szMsgBoxTitleText = cUsrTxt.Txt("Loke Error")
            End If
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' Adds a member to an existing transaction. The card comes from the argument, or from a scan
    ''' prompt when no card is supplied, and member details are fetched with it. A Nothing
    ''' transaction fails at once with the NoTransaction text. There is no bAddToTransaction switch,
    ''' so success always adds the customer line.
    ''' </summary>
    Private Function EnterThankQDetails(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal szCardNo As String, ByVal bAlwaysShowConfirm As Boolean, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal bShowDialog As Boolean, ByVal bUnattended As Boolean, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast, ByVal objThisEcr As cECRRec) As cEnterLoyaltyDetailsResult
        Dim objResult As New cEnterLoyaltyDetailsResult
        objResult.m_szText = String.Empty
        objResult.m_bError = False

        If szCardNo Is Nothing Then
            szCardNo = String.Empty
        Else
            ' Surrounding spaces are trimmed here so they cannot defeat the duplicate comparison
            ' later on.
            szCardNo = Trim(szCardNo)
        End If

        Dim szUsedCardNo = New String(CStr(String.Empty).ToCharArray)
        If Not objTrans Is Nothing Then
            If objTrans.TrainingTrack = True Then
                objResult.m_szText = cUsrTxt.NotAllowedInTrainingMode
                objResult.m_bError = True
            ElseIf cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eAllowRedeemingPointsTwice) = False Then
                Dim oItems = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.eThankQCustomer)
                If oItems.Count > 0 Then
                    Dim oTransitem As cTransItem
                    For Each oTransitem In oItems
                        szUsedCardNo = oTransitem.CardNoUsed
                    Next

                End If
            End If

            ' As in the other functions, any card on an existing uncorrected line blocks the entry
            ' before any request object is created.
            If Not objResult.m_bError Then
                If szUsedCardNo.Length > 0 Then
                    objResult.m_bError = True
                    objResult.m_szText = cUsrTxt.Txt("Already Using Card") & ": " & szUsedCardNo
                    ResetKeyPad(bUnattended)
                Else
                    ' Interface settings for this scheme are read with the application path, and
                    ' the request object built here is disposed at the end of this branch on both
                    ' success and failure.
                    Dim oThankQOptions As cInterfaces.cThankQInterface = (New cInterfaces).GetInterFace(cInterfaces.eInterfaceType.eThankQ, gblOptions.szAppPath)
                    Dim oThankQRequests = New cThankQRequests(gblOptions.cThisECR, gblOptions.szAppPath, oThankQOptions.URL, oThankQOptions.TimeOut, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eUseRedirect), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ePlaytechNeonDoNotAccessDB), oThankQOptions.APIKey, oThankQOptions.UserName, oThankQOptions.Password, cGlobalOptions.GetOption.LocationCode)
                    ' eDialogResult decides whether the lookup goes ahead. It is forced to OK when
                    ' a card was supplied and to Cancel when unattended with no card.
                    Dim eDialogResult As DialogResult

                    If szCardNo.Length = 0 Then
                        If Not bUnattended Then
                            ' Only an OK result stores the scanned string. Cancel or any other
                            ' close leaves the card empty and ends in an error with no text.
                            Dim objCardInput As New frmEntry("ThankQ", cMagCardConfig.eNumCardTypes.eThankQ_ScannedCard, 0, False, False, "Scan Card")
                            With objCardInput
                                .AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                                .ShowDialog(m_ObjBaseForm)
                                eDialogResult = .DialogResult
                                Select Case eDialogResult
                                    Case DialogResult.OK
                                        szCardNo = .ReturnString
                                End Select
                                .Dispose()
                                objCardInput = Nothing
                            End With
                        Else
                            eDialogResult = DialogResult.Cancel
                            objResult.m_bError = True
                            objResult.m_szText = cUsrTxt.Txt("No Card Number")
                        End If
                    Else
                        eDialogResult = DialogResult.OK
                    End If

                    If eDialogResult = DialogResult.OK Then
                        ' This runs even when redeeming twice is allowed, so the same card is
                        ' always refused, with "Member Already Added".
                        Dim oItems = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.eThankQCustomer)
                        If Not oItems Is Nothing Then
                            For Each oTransItem As cTransItem In oItems
                                If oTransItem.CardNoUsed = szCardNo Then
                                    objResult.m_bError = True
                                    objResult.m_szText = cUsrTxt.Txt("Member Already Added")
                                End If
                            Next
                        End If

                        If Not objResult.m_bError Then
                            ' The member is looked up with the trimmed card number, but the line
                            ' is added with the membership card number that the lookup returns.
                            Dim objMemberDetailsResult = oThankQRequests.GetMemberDetails(szCardNo)

                            If Not objMemberDetailsResult.m_bError Then
                                Dim bOK As Boolean = False

                                If Not objTrans Is Nothing Then

                                    ' If a subtotal was already taken, its lines are removed first
                                    ' and bOK records this. The subtotal is prepared again after
                                    ' the customer line is added, so the subtotal includes the new
                                    ' line.
                                    If objTrans.DoneSubTotal Then
                                        bOK = True
                                        objTrans.RemoveSubTotalLines(gblOptions.szAppPath, cLog.eLogType.eNone, objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, objThisEcr, objSalesBroadcast, True, objRearForm, objRearDisplay, objCCTVDevice)
                                    End If
                                    ' The added customer line is returned in m_objCustomer, along
                                    ' with the serial number and scheme id from the member lookup.
                                    objResult.m_objCustomer = objTrans.AddThankQCustomer(objJournal, CurrencySymbolFormatted, objMemberDetailsResult.m_szMembershipCardNumber, objMemberDetailsResult.DisplayName, objThisEcr, objCurrentClerk, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eAllowTransactionRewind), objMemberDetailsResult.m_szSerialNumber, objMemberDetailsResult.m_szSchemeId)
                                    If bOK Then
                                        PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, objThisEcr, objKeyEventArgs, bUnattended, False, True, False, cLog.eLogType.eNone)
                                    End If


                                End If
                            Else
                                objResult.m_bError = True
                                ' The lookup's error text is passed through unchanged.
                                objResult.m_szText = objMemberDetailsResult.m_szError
                            End If
                        End If
                    Else
                        objResult.m_bError = True
                    End If

                    oThankQRequests.Dispose()
                    oThankQRequests = Nothing
                End If
            End If

        Else
            ' This scheme needs a transaction. Without one no prompt or lookup is attempted.
            objResult.m_bError = True
            objResult.m_szText = cUsrTxt.NoTransaction
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Applies the same training-mode and existing-card guards, then delegates the lookup and add
    ''' to Get5LoyaltyDetails. On success it updates the "REWARD" notification count with the number
    ''' of allowed adjustments for this loyalty type.
    ''' </summary>
    Private Function Enter5LoyaltyDetails(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal szCardNo As String, ByVal lOffLineSchemeNo As Long, ByVal bAlwaysShowConfirm As Boolean, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal bShowDialog As Boolean, ByVal bUnattended As Boolean, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast, ByVal objThisEcr As cECRRec) As cEnterLoyaltyDetailsResult
        Dim objResult As New cEnterLoyaltyDetailsResult
        ' The card number is echoed before Nothing is normalised, so m_szCardNo can still be
        ' Nothing.
        objResult.m_szCardNo = szCardNo
        objResult.m_szText = String.Empty
        objResult.m_bError = False

        If szCardNo Is Nothing Then
            szCardNo = String.Empty
        End If

        Dim szUsedCardNo = New String(CStr(String.Empty).ToCharArray)

        If Not objTrans Is Nothing Then
            If objTrans.TrainingTrack Then
                objResult.m_szText = cUsrTxt.NotAllowedInTrainingMode
                objResult.m_bError = True
            ElseIf cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eAllowRedeemingPointsTwice) = False Then
                Dim oItems = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.e5LoyaltyCustomer)
                If oItems.Count > 0 Then
                    Dim oTransitem As cTransItem
                    For Each oTransitem In oItems
                        szUsedCardNo = oTransitem.CardNoUsed
                    Next
                End If
            End If
        End If
        If Not objResult.m_bError Then
            If szUsedCardNo.Length > 0 Then
                objResult.m_bError = True
                objResult.m_szText = cUsrTxt.Txt("Already Using Card") & ": " & szUsedCardNo
                ResetKeyPad(bUnattended)
            Else
                ' The delegated call's result replaces objResult completely, including the card
                ' number echoed above.
                objResult = Get5LoyaltyDetails(szCardNo, objJournal, objCurrentClerk, objTrans, objRearForm, objKeyEventArgs, bUnattended, True, objRearDisplay, objCCTVDevice, objSalesBroadcast, objThisEcr)
                If objResult.m_bError = False Then
                    ' Rewards are counted only after a successful lookup, and the count comes from
                    ' the transaction's allowed adjustments for this loyalty type.
                    Dim objRewards As cGetAllowedAdjustmentsResult = GetAllowedAdjustments(objTrans, False, cLoyaltyRewards.eLoyaltyType.e5Loyalty)
                    SetNotificationQty("REWARD", objRewards.m_iQty)
                End If
            End If
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' Applies the same training-mode and existing-card guards, fetches customer data for the card,
    ''' and copies it into the result. A customer line is added only when bAddToTransaction is set
    ''' and a transaction exists. Otherwise the call just confirms that the customer exists and
    ''' returns their details.
    ''' </summary>
    Private Function EnterAtreemoLoyaltyDetails(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal szCardNo As String, ByVal lOffLineSchemeNo As Long, ByVal bAlwaysShowConfirm As Boolean, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal bShowDialog As Boolean, ByVal bUnattended As Boolean, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast, ByVal bAddToTransaction As Boolean, ByVal objThisEcr As cECRRec) As cEnterLoyaltyDetailsResult
        Dim objResult As New cEnterLoyaltyDetailsResult
        objResult.m_szText = String.Empty
        objResult.m_bError = False
        ' The title is preset once, so every error from this function is shown under it.
        objResult.m_szMsgBoxTitleText = "Atreemo"

        If szCardNo Is Nothing Then
            szCardNo = String.Empty
        End If

        Dim szUsedCardNo = New String(CStr(String.Empty).ToCharArray)

        If Not objTrans Is Nothing Then
            If objTrans.TrainingTrack = True Then
                objResult.m_szText = cUsrTxt.NotAllowedInTrainingMode
                objResult.m_bError = True
            ElseIf cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eAllowRedeemingPointsTwice) = False Then
                Dim oItems = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.eAtreemoCustomer)
                If oItems.Count > 0 Then
                    Dim oTransitem As cTransItem
                    For Each oTransitem In oItems
                        szUsedCardNo = oTransitem.CardNoUsed
                    Next
                End If
            End If
        End If
        If Not objResult.m_bError Then
            ' Any card already on an uncorrected customer line stops the lookup. The message
            ' quotes that existing card, not the one offered.
            If szUsedCardNo.Length > 0 Then
                objResult.m_bError = True
                objResult.m_szText = cUsrTxt.Txt("Already Using Card") & ": " & szUsedCardNo
                ResetKeyPad(bUnattended)
            Else
                ' The lookup gets the possibly empty card number. Any prompting for a card is left
                ' to that call.
                Dim objCustomerDataResult As cAtreemoRequests.cGetCustomerResult = GetAtreemoLoyaltyDetails(szCardNo, objJournal, objCurrentClerk, objTrans, objRearForm, objKeyEventArgs, bUnattended, True, objRearDisplay, objCCTVDevice, objSalesBroadcast, gblOptions.cThisECR)
                If objCustomerDataResult.m_bError Then
                    objResult.m_bError = True
                    objResult.m_szText = objCustomerDataResult.m_szError
                Else
                    ' The field mapping is not one-to-one by name. m_lCtcID becomes the customer
                    ' number and m_szCardToken becomes m_szCardNoHash.
                    objResult.m_szCardNo = objCustomerDataResult.m_szCardNo
                    objResult.m_lCustomerNo = objCustomerDataResult.m_lCtcID
                    objResult.m_lBrandId = objCustomerDataResult.m_lBrandID
                    objResult.m_szName = objCustomerDataResult.DisplayName
                    objResult.m_lPointsBalance = objCustomerDataResult.m_lPointBalance
                    ' The cash balance is held as a Decimal in the result and converted back to
                    ' Double when the customer line is added.
                    objResult.m_dCashBalance = CDec(objCustomerDataResult.m_dCashBalance)
                    objResult.m_lLocationID = objCustomerDataResult.m_lLocationID
                    objResult.m_szCardNoHash = objCustomerDataResult.m_szCardToken
                    objResult.m_szExternalId = objCustomerDataResult.m_szExternalID
                    objResult.m_szExternalSource = objCustomerDataResult.m_szExternalSource
                End If
                If objResult.m_bError = False Then
                    If bAddToTransaction AndAlso Not objTrans Is Nothing Then ' Atreemo does not have an add customer option, just wish to see if the customer with this card number exist
                        ' The added line is built from the copied result fields, not from the
                        ' lookup object, so any change to the mapping above changes what is stored
                        ' on the transaction.
                        objResult.m_objCustomer = objTrans.AddAtreemoLoyaltyCustomer(objJournal, CurrencySymbolFormatted, objResult.m_szCardNo, objResult.m_szName, objThisEcr, objCurrentClerk, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eAllowTransactionRewind), objResult.m_lPointsBalance, CDbl(objResult.m_dCashBalance), objResult.m_lCustomerNo, objResult.m_lLocationID, objResult.m_lBrandId, objResult.m_szCardNoHash, objResult.m_szExternalId, objResult.m_szExternalSource)
                    End If
                End If
            End If
        End If
        Return objResult
    End Function

#End Region

End Class
