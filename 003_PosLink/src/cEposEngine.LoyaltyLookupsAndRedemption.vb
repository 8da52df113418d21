' Handles loyalty card lookups and point redemption for the till engine across several external
' loyalty schemes. Each lookup takes a card number from the caller or asks the operator for one.
' It then refuses a card already on the transaction, calls the scheme's web service (built from
' the stored interface record), and adds or updates a customer line on the transaction. On the 5
' Loyalty path, subtotal lines are taken off before the customer line changes and the subtotal is
' rebuilt afterwards, so the totals are worked out again with the customer present. Redemption
' methods report points used, cash used or an error text through a result object instead of
' throwing. Two helpers wait on pending sales files and look up program information across the
' database record types.
Imports System.Threading
Imports PosLink.cConnectionSettings
Imports System.ComponentModel


Imports EposComms.cUDPServerBase
Imports EposComms.cTCPServerBase
Imports EposComms.cParametersSharedBase
Imports EposComms.cMessageParameters
Imports EposComms.cMessage
Imports EposComms.cCommsBase
Imports EposComms.cHeaderCodesBase
Imports EposComms.cTCPClient2
Imports System.Windows.Forms
Imports EposComms.cTCPServer
Imports SoapApis.WebRequestInterfaces.cWebRequestInterfaces

Imports EposDatabase.cPLSoftwareZoneFlags


Imports EposDatabase.cClerkRec
Imports EposDatabase.cSalesBroadcast
Imports EposDatabase.cBrowseList
Imports EposDatabase.p1TableMapping
Imports CustomControl.cBatchOptions
Imports EposDatabase.cProgramList

Imports EposDatabase.cEcrRepWiz
Imports EposDatabase.cCashDrawer
Imports EposDatabase.cReportDefs

Imports EposDatabase.cProgramItems
Imports EposDatabase.cTransaction
Imports EposDatabase.cEcrRepWiz.mainModule
Imports EposDatabase.cInterfaces
Imports EposDatabase.cProgMapping
Imports EposDatabase.cTransactionItems
Imports EposDatabase.cCustomerInfo
Imports EposDatabase.cGlobalFlags
Imports PosLink.frmEntry.eManualEntryType
Imports PosLink.frmScanEntry
Imports EposDatabase.cInterfaces.c5LoyaltyInterface
Imports PosLink.c5LoyaltyRequests
Imports PosLink.cAtreemoRequests
Imports SoapApis.WebRequests
Imports SoapApis.WebRequests.cAtreemoRequests.cCashBalanceInfoResult
Imports SoapApis.WebRequests.cAtreemoRequests.cMemberInfoResult
Imports EposDatabase.cAppInfo
Imports EposDatabase.cComoSchemes
Imports EposDatabase.cLoyaltyScheme
Imports EposDatabase.cPointsDeduction
Imports EposDatabase.cPointsOverUse
Imports EposDatabase.cReceiptHdrFtr
Imports EposDatabase.cTransLine
Imports CustomControl.frmCurrencyNotes
Imports PosLink.frmPopupBase
Imports PosLink.cVirtualGiftCard
Imports EposComms
Imports EposDatabase
Imports EposDatabase.p1TableMapping.CyclicalData
Imports SoapApis.WebRequests.cCustomerInsightRequests
Imports SoapApis.WebApplication.cEstate
Imports EposDatabase.cProgramItems.enumProgramOptions
Imports EposDatabase.cInterfaces.cComoInterface
Imports CustomControl
Imports EposDatabase.cOffLineSaleEngine

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Looks up a 5 Loyalty member and attaches them to the transaction, returning their card
    ''' number, name and points balance, or an error. szCardNo is ByRef, so when the number is
    ''' entered here the caller receives it, including any URL base added to a QR code. In
    ''' unattended mode an empty card number is an immediate error, since no entry dialog can be
    ''' shown.
    ''' </summary>
    Private Function Get5LoyaltyDetails( _
    ByRef szCardNo As String, _
    ByRef objJournal As CustomJournal, _
    ByRef objCurrentClerk As EposDatabase.cClerkRec, _
    ByRef objTrans As EposDatabase.cTransaction, _
    ByRef objRearForm As frmRearScreen, _
    ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
    ByVal bUnattended As Boolean, _
    ByVal bRemoveSubTotalLines As Boolean, _
    ByRef objRearDisplay As EposDatabase.cRearDisplay, _
    ByRef objCCTVDevice As EposDatabase.cCCTVDevice, _
    ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, objThisEcr As cECRRec) As cEnterLoyaltyDetailsResult

        Dim result As New cEnterLoyaltyDetailsResult
        With New cInterfaces
            Dim objInterFace As cInterfaces.c5LoyaltyInterface
            ' The interface record supplies the service URL, credentials and timeout. The
            ' DirectCast assumes GetInterFace returns the 5 Loyalty subtype for this interface
            ' type; any other type would raise an InvalidCastException here.
            objInterFace = DirectCast(.GetInterFace(cInterfaces.eInterfaceType.e5Loyalty, gblOptions.szAppPath), cInterfaces.c5LoyaltyInterface)
            With objInterFace
                Dim objLogic As New c5LoyaltyRequests(gblOptions.cThisECR.EcrNo, gblOptions.szAppPath, objInterFace.URL, .UserName, .Password, .TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
                Dim drEntry As Windows.Forms.DialogResult
                ' The title is set before any check, so the caller has it for every message box,
                ' including error ones.
                result.m_szMsgBoxTitleText = "5 Loyalty"

                ' Only an empty card number prompts. A non-empty number skips the dialog entirely
                ' and is handled as if OK had been pressed.
                If szCardNo.Length = 0 Then
                    If Not bUnattended Then
                        'Current no card number
                        With New frmScanEntry("5 Loyalty", cMagCardConfig.eNumCardTypes.e5Loyalty, False, 0, "Enter QR Code", "Scan QR Code On Device", eManualEntryType.eNumericCode)
                            .AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                            .ShowDialog(m_ObjBaseForm)
                            drEntry = .DialogResult
                            If drEntry = Windows.Forms.DialogResult.OK Then
                                szCardNo = .ReturnString

                                ' Only codes read by the 5 Loyalty QR reader are rewritten. A bare
                                ' code such as 12345 gets a fixed URL base put in front of it,
                                ' while a code already starting with "http" is kept as scanned, so
                                ' both forms end up stored the same way.
                                If .m_eEntryMethod = cKeyboardWedge.ReaderTypes.e_5LoyaltyQR Then
                                    If szCardNo.Length > 0 Then
                                        If Not szCardNo.StartsWith("http") Then
                                            szCardNo = "http://5qr.io/" + szCardNo
                                        End If
                                    End If
                                End If

                            End If
                            .Dispose()
                        End With
                    Else
                        ' Setting Cancel here sends the unattended case down the final Else, which
                        ' sets m_bError again and keeps the "No Card Number" text.
                        drEntry = Windows.Forms.DialogResult.Cancel
                        result.m_bError = True
                        result.m_szText = cUsrTxt.Txt("No Card Number")
                    End If
                Else
                    drEntry = System.Windows.Forms.DialogResult.OK
                End If

                ' Any result other than OK from the entry dialog ends at the final Else with
                ' m_bError set but no message text.
                If drEntry = Windows.Forms.DialogResult.OK Then
                    'Commence add as customer
                    'First check we have not added again
                    Dim objCurrentLoy As cTransItem = Nothing

                    Dim arrTransLines As ArrayList = Nothing
                    If Not objTrans Is Nothing Then

                        ' Only 5 Loyalty lines returned by GetLineItemsNotCorrected are checked
                        ' for duplicates and placeholders.
                        arrTransLines = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.e5Loyalty)

                    End If

                    If Not arrTransLines Is Nothing Then
                        For Each objLine As cTransItem In arrTransLines
                            ' A match sets the error but the loop carries on, so every line is
                            ' still checked for a placeholder. The error flag alone is what stops
                            ' the web call below.
                            If objLine.CardNoUsed = szCardNo Then

                                'Already using same card
                                result.m_bError = True
                                result.m_szText = cUsrTxt.Txt("Customer Already Added")

                            End If

                            ' A placeholder is a 5 Loyalty line with no card number but with an
                            ' order ID. The first one found is filled in with this member instead
                            ' of adding a second customer line, and this reuse happens only when
                            ' attended.
                            If Not bUnattended AndAlso objCurrentLoy Is Nothing AndAlso objLine.CardNoUsed.Length = 0 AndAlso objLine.OrderID.Length > 0 Then
                                objCurrentLoy = objLine
                            End If

                        Next
                    End If

                    If Not result.m_bError Then
                        'Call web request obj
                        Dim objResult As c5LoyaltyRequests.cUserProfileResult = objLogic.UserProfile(szCardNo)
                        If objResult.m_bError = False Then

                            ' The result carries the member details even when objTrans is Nothing,
                            ' so a caller can use this method purely as a lookup.
                            result.m_szCardNo = szCardNo
                            result.m_szName = objResult.DisplayName
                            result.m_lPointsBalance = objResult.m_iAvailableBalance

                            If Not objTrans Is Nothing Then

                                Dim blnRemovedSubTotalLine As Boolean = False
                                ' Subtotal lines are removed only when the caller asks and a
                                ' subtotal has already been done. The flag records this so the
                                ' subtotal is rebuilt at the end, after the loyalty subtotal
                                ' processing has run.
                                If bRemoveSubTotalLines AndAlso objTrans.DoneSubTotal Then
                                    blnRemovedSubTotalLine = True
                                    objTrans.RemoveSubTotalLines(gblOptions.szAppPath, EposDatabase.cLog.eLogType.ePriceInput, objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, objThisEcr, objSalesBroadcast, True, objRearForm, objRearDisplay, objCCTVDevice)
                                End If

                                'Is there a program button with no pre-set customer number, name etc - 
                                'Check using order id and inputcode?
                                If Not objCurrentLoy Is Nothing Then

                                    ' The placeholder keeps its own order ID and is updated in
                                    ' place with the member's details, token, hash, balance and
                                    ' redemption settings. The minimum redemption is passed here
                                    ' as an Integer.
                                    objTrans.Update5LoyaltyCustomer(objCurrentLoy, CurrencySymbolFormatted, szCardNo, objResult.DisplayName, objThisEcr, objCurrentClerk, objKeyEventArgs.SecurityClerkOverride, objCurrentLoy.OrderID, objResult.m_szUserToken, objResult.m_eStudentVerified, cTransItem.eVerifyMethod.e5Loyalty, objResult.m_szCardHash, objResult.m_iAvailableBalance, CInt(objResult.m_dMinRedemption), objResult.m_dPointValue)

                                    result.m_objCustomer = objCurrentLoy
                                    ' StringData1 on the customer line keeps the raw JSON profile
                                    ' returned by the service, for both the updated and the newly
                                    ' added line.
                                    result.m_objCustomer.StringData1 = objResult.m_szJSON

                                    If Not objJournal Is Nothing Then
                                        ' The journal is refilled from the whole transaction, and
                                        ' only when one was passed, so it shows the updated
                                        ' placeholder line.
                                        objTrans.FillJournal(objJournal, True, objThisEcr, False, EposDatabase.cTransaction.eJournalAddTypes.eNormal, Nothing)
                                    End If

                                Else

                                    'Add as normal
                                    Dim bEnableOfflineMode As Boolean = False
                                    Dim szRandomCode As String = String.Empty
                                    ' Offline mode needs both a regular sale and the interface's
                                    ' offline flag. In every other case szRandomCode stays empty
                                    ' when passed to Add5LoyaltyCustomer.
                                    If objTrans.TrackType = EposDatabase.cTransaction.eTrackType.eRegularSale Then
                                        If objInterFace.Flag1(cInterfaces.c5LoyaltyInterface.eNumFlags1.e5LoyaltyOffLineMode) Then
                                            bEnableOfflineMode = True
                                        End If
                                    End If

                                    If bEnableOfflineMode Then
                                        ' The random code generator is created the first time it
                                        ' is needed and kept in an engine field, so later lookups
                                        ' reuse the same instance.
                                        If m_obj5LoyaltyRandomCodes Is Nothing Then
                                            m_obj5LoyaltyRandomCodes = New cRandomCodes("5Loyalty", gblOptions.szAppPath, 1000, 9999, 4)
                                        End If
                                        szRandomCode = m_obj5LoyaltyRandomCodes.GetCode(gblOptions.cThisECR, bUnattended)
                                    End If
                                    result.m_objCustomer = objTrans.Add5LoyaltyCustomer(objJournal, CurrencySymbolFormatted, szCardNo, objResult.DisplayName, objThisEcr, objCurrentClerk, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, szRandomCode, objResult.m_szUserToken, objResult.m_eStudentVerified, cTransItem.eVerifyMethod.e5Loyalty, objResult.m_szCardHash, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.e5LoyaltyAdditionalInfoRequired), objResult.m_iAvailableBalance, objResult.m_dMinRedemption, objResult.m_dPointValue)
                                    result.m_objCustomer.StringData1 = objResult.m_szJSON

                                End If

                                ' Runs for both the placeholder and the new-line paths, passing
                                ' the member's user token, before any subtotal is rebuilt.
                                Process5LoyaltySubTotal(objJournal, objCurrentClerk, objTrans, objKeyEventArgs, _
                                                        objRearForm, bUnattended, objSalesBroadcast, _
                                                        objRearDisplay, objCCTVDevice, objThisEcr, objResult.m_szUserToken, True, objThisEcr)

                                If blnRemovedSubTotalLine Then
                                    ' Rebuilds the subtotal that was removed above, so the
                                    ' transaction ends in the same subtotal state it started in.
                                    PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, _
                                    objRearForm, objRearDisplay, objCCTVDevice, objThisEcr, objKeyEventArgs, bUnattended, False, True, False, EposDatabase.cLog.eLogType.ePriceInput)
                                End If

                            End If

                        Else
                            ' The service's error text is passed back unchanged, and the
                            ' transaction is left untouched.
                            result.m_bError = True
                            result.m_szText = objResult.m_szError
                        End If
                    End If

                Else
                    result.m_bError = True
                End If
            End With
        End With

        Return result

    End Function

    ''' <summary>
    ''' Looks up an Atreemo customer for a card number, prompting when none is supplied, and returns
    ''' the service's customer result directly. Unlike the 5 Loyalty path, it adds nothing to the
    ''' transaction. It only refuses a card already on an Atreemo customer line, then queries the
    ''' service, trying each brand in turn when the stored brand setting does not yet identify the
    ''' card.
    ''' </summary>
    Private Function GetAtreemoLoyaltyDetails( _
ByRef szCardNo As String, _
ByRef objJournal As CustomJournal, _
ByRef objCurrentClerk As EposDatabase.cClerkRec, _
ByRef objTrans As EposDatabase.cTransaction, _
ByRef objRearForm As frmRearScreen, _
ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
ByVal bUnattended As Boolean, _
ByVal bRemoveSubTotalLines As Boolean, _
ByRef objRearDisplay As EposDatabase.cRearDisplay, _
ByRef objCCTVDevice As EposDatabase.cCCTVDevice, _
ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, objThisEcr As cECRRec) As cGetCustomerResult

        Dim result As New cGetCustomerResult
        With New cInterfaces
            Dim objInterFace As cInterfaces.cAtreeMoInterface
            objInterFace = DirectCast(.GetInterFace(cInterfaces.eInterfaceType.eAtreemo, gblOptions.szAppPath), cInterfaces.cAtreeMoInterface)
            With objInterFace
                ' objLogic is disposed just before the With block ends, which every path through
                ' this method reaches.
                Dim objLogic As New cAtreemoRequests(objThisEcr, gblOptions.szAppPath, objInterFace.URL, objInterFace.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, .UserName, .Password, gblOptions.szVersionString, objInterFace.LocationID)
                Dim drEntry As Windows.Forms.DialogResult

                ' Same prompt rules as the 5 Loyalty lookup, but with a plain entry form. A
                ' scanned code is used exactly as returned.
                If szCardNo.Length = 0 Then
                    If Not bUnattended Then
                        'Current no card number
                        With New frmEntry("Atreemo", cMagCardConfig.eNumCardTypes.eAtreemo, 0, False, False, "Scan Code On Device")
                            .AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                            .ShowDialog(m_ObjBaseForm)
                            drEntry = .DialogResult
                            If drEntry = Windows.Forms.DialogResult.OK Then
                                szCardNo = .ReturnString
                            End If
                            .Dispose()
                        End With
                    Else
                        drEntry = Windows.Forms.DialogResult.Cancel
                        result.m_bError = True
                        result.m_szError = cUsrTxt.Txt("No Card Number")
                    End If
                Else
                    drEntry = System.Windows.Forms.DialogResult.OK
                End If

                If drEntry = Windows.Forms.DialogResult.OK Then
                    'Commence add as customer
                    'First check we have not added again
                    Dim arrTransLines As ArrayList = Nothing
                    If Not objTrans Is Nothing Then
                        arrTransLines = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.eAtreemoCustomer)
                    End If

                    If Not arrTransLines Is Nothing Then
                        For Each objLine As cTransItem In arrTransLines
                            ' A duplicate sets m_bError on result, which skips the web call. That
                            ' same result object is then returned.
                            If objLine.CardNoUsed = szCardNo Then
                                'Already using same card
                                result.m_bError = True
                                result.m_szError = cUsrTxt.Txt("Customer Already Added")
                            End If
                        Next
                    End If

                    If Not result.m_bError Then
                        'Call web request obj
                        result = objLogic.GetCustomer(szCardNo, objInterFace.BrandId)
                        ' The code treats response code 3 with no stored brand ID (zero or less)
                        ' as a card not yet tied to a brand, and then tries every brand the
                        ' service lists.
                        If result.m_iResponseCode = 3 Then
                            If objInterFace.BrandId <= 0 Then

                                'Not found -  need to search for brand number
                                Dim objResultBrands As cGetBrandsResult = objLogic.GetBrands()
                                If Not objResultBrands.m_arrBrands Is Nothing Then
                                    For Each objBrand As cBrandRec In objResultBrands.m_arrBrands
                                        ' Each attempt overwrites result, and the first one with
                                        ' response code 0 wins. Example: for brands 7, 9 and 12
                                        ' with the card held under 9, the loop stops after the
                                        ' second call and stores 9. If no brand matches, the
                                        ' caller gets the response from the last brand tried.
                                        result = objLogic.GetCustomer(szCardNo, objBrand.BrandID)
                                        If result.m_iResponseCode = 0 Then
                                            'Found - update 
                                            objInterFace.BrandId = result.m_lBrandID
                                            ' Saving the brand ID on the interface record makes
                                            ' BrandId positive. Later lookups then call
                                            ' GetCustomer with it directly and skip the brand
                                            ' search.
                                            objInterFace.SaveRecord(Nothing)
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        End If

                    End If

                Else
                    ' Cancel from the entry dialog sets the error without any text.
                    result.m_bError = True
                End If
                objLogic.Dispose()
            End With
        End With

        Return result

    End Function

    ''' <summary>
    ''' Identifies a Como member from an ID entered through PromptForComoID and adds them as a Como
    ''' customer line. For member-type IDs it instead lets the operator attach vouchers. On success
    ''' the result carries a cLoyaltyInfo with the card number. The following all come back with
    ''' m_bError set, with text where the code has one: training mode, a card already in use, a
    ''' cancelled entry, and a service error.
    ''' </summary>
    Private Function EnterComoLoyaltyDetails( _
  ByRef objJournal As CustomJournal, _
  ByRef objTrans As EposDatabase.cTransaction, _
  ByVal szCardNo As String, _
    ByVal lOffLineSchemeNo As Long, _
    ByVal bAlwaysShowConfirm As Boolean, _
    ByRef objCurrentClerk As EposDatabase.cClerkRec, _
  ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
  ByRef objRearForm As frmRearScreen _
  , ByVal bShowDialog As Boolean, _
  ByRef objRearDisplay As EposDatabase.cRearDisplay, _
  ByRef objCCTVDevice As EposDatabase.cCCTVDevice, _
  ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, _
  ByVal bUnattended As Boolean _
  ) As cEnterLoyaltyDetailsResult

        Dim result As New cEnterLoyaltyDetailsResult
        Dim bError As Boolean = False
        result.m_szText = String.Empty
        result.m_bError = False

        ' Turning Nothing into an empty string lets the Length checks and comparisons below work
        ' when no card number is passed.
        If szCardNo Is Nothing Then szCardNo = String.Empty
        Dim szCurrentCardNo As String = String.Empty

        Dim drEntry As DialogResult
        If Not objTrans Is Nothing Then
            'Disallow if ecr is in training mode
            If objTrans.TrainingTrack Then
                ' Training mode is refused before any prompt or web call.
                result.m_szText = cUsrTxt.NotAllowedInTrainingMode
                result.m_bError = True
            Else

                ' When the offline Como flag is set, the in-use check is skipped entirely.
                ' Otherwise the loop keeps the card number of the last Como line, which can be
                ' empty for a voucher-only member line.
                If Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eOffLineComoLoyalty) Then

                    Dim arrTransLines As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.eComoCustomer)
                    If arrTransLines.Count > 0 Then
                        For Each objLine As EposDatabase.cTransItem In arrTransLines
                            szCurrentCardNo = objLine.CardNoUsed
                        Next
                    End If

                End If
            End If

        End If

        If Not result.m_bError Then
            Dim bDuplicate As Boolean = False
            Dim eLoyaltyType As cTransItem.eComoIdentifier = Nothing

            ' Only a non-empty card on that last line blocks entry, and ResetKeyPad is called
            ' before the error returns.
            If szCurrentCardNo.Length > 0 Then
                result.m_bError = True
                result.m_szText = cUsrTxt.Txt("Already Using Card") + ": " + szCurrentCardNo
                ResetKeyPad(bUnattended)
            Else
                ' The values this call leaves in szCardNo, eLoyaltyType, bDuplicate and drEntry
                ' drive everything below, and drEntry is set nowhere else.
                PromptForComoID(szCardNo, eLoyaltyType, bDuplicate, drEntry, True, bUnattended)

                If drEntry = Windows.Forms.DialogResult.OK Then
                    'Get the interface....
                    Dim objComoInterface As cComoInterface
                    With New cInterfaces

                        objComoInterface = DirectCast(.GetInterFace(cInterfaces.eInterfaceType.eComo, gblOptions.szAppPath), cComoInterface)
                        ' One request object serves both the voucher path and the member lookup
                        ' for the rest of this block.
                        With New cComoRequests(gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.Description, cGlobalOptions.GetOption.LocationCode, gblOptions.szAppPath, objComoInterface.URL, objComoInterface.APIKey, objComoInterface.TimeOut, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)


                            ' A member-type entry does no lookup. It edits the vouchers on a Como
                            ' line that has no card number.
                            If eLoyaltyType = cTransItem.eComoIdentifier.eMember Then
                                'Special case - add vouchers to a member
                                If Not objTrans Is Nothing Then
                                    Dim objMemTransItem As cTransItem = Nothing
                                    Dim objAssets As cComoRequests.cMemerAssetsRec() = Nothing
                                    'See if we are using a member
                                    Dim arrTransLines As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.eComoCustomer)
                                    If arrTransLines.Count > 0 Then
                                        For Each objLine As EposDatabase.cTransItem In arrTransLines
                                            ' The first Como line with no card number is taken as
                                            ' the member line. Its StringData1 holds voucher
                                            ' codes, which MakeAssets turns into the asset list
                                            ' the dialog starts with.
                                            If objLine.CardNoUsed.Length = 0 Then
                                                objMemTransItem = objLine
                                                .MakeAssets(objMemTransItem.StringData1, objAssets)

                                                Exit For
                                            End If
                                        Next
                                    End If

                                    'Call member actions to allow to add...
                                    Dim objMemberAction As New frmComoMemberActions(Nothing, objAssets)
                                    objMemberAction.ShowDialog(m_ObjBaseForm)
                                    If objMemberAction.DialogResult = Windows.Forms.DialogResult.OK AndAlso Not objTrans Is Nothing Then
                                        ' With no existing member line, a new line is added with a
                                        ' blank card and name, zero points and the chosen voucher
                                        ' codes, but only when at least one code was chosen. With
                                        ' an existing line, that line's codes are simply replaced.
                                        If objMemTransItem Is Nothing Then
                                            If objMemberAction.VoucherCodes.Length > 0 Then
                                                objTrans.AddComoCustomer(objJournal, CurrencySymbolFormatted, String.Empty, cTransItem.eComoIdentifier.eMember, String.Empty, 0, gblOptions.cThisECR, objCurrentClerk, objRearForm, objRearDisplay, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eAuditTrailAssignUserNoOnComo), bError, objSalesBroadcast, objCCTVDevice, bDuplicate, False, Nothing, False, True, objKeyEventArgs.SecurityClerkOverride, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.e5LoyaltyAdditionalInfoRequired), String.Empty, objMemberAction.VoucherCodes, 0, False)
                                            End If
                                        Else
                                            'Update existing line
                                            objMemTransItem.StringData1 = objMemberAction.VoucherCodes
                                        End If

                                    End If
                                    objMemberAction.Dispose()
                                    objMemberAction = Nothing
                                End If

                            Else

                                If Not objTrans Is Nothing Then
                                    Dim arrTransLines As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.eComoCustomer)
                                    If arrTransLines.Count > 0 Then
                                        For Each objLine As EposDatabase.cTransItem In arrTransLines
                                            ' A repeat of a card already on any Como line returns
                                            ' only that card number, with no error and no service
                                            ' call. This catches repeats that the earlier check
                                            ' misses, because that check looks only at the last
                                            ' line and is off in offline Como mode.
                                            If szCardNo = objLine.CardNoUsed Then
                                                result.m_objLoyDetails = New cLoyaltyInfo
                                                result.m_objLoyDetails.CardNo = objLine.CardNoUsed
                                                ResetKeyPad(bUnattended)
                                                Return result
                                            End If
                                        Next

                                    End If

                                End If

                                If Not result.m_bError Then
                                    'Check if customer exists
                                    Dim objResult As cComoRequests.cGetMemberDetailsResult = .GetMemberDetails(szCardNo, "active", eLoyaltyType)
                                    If objResult.m_bError Then
                                        ' Only this error code gets the member-not-found handling,
                                        ' following the comment below. Every other service error
                                        ' is reported as it stands.
                                        If objResult.m_lErrorCode = 4001012 Then
                                            'Customer does not exist
                                            If Not bUnattended Then
                                                ' The popup offers Add Member as button 1 and OK as
                                                ' button 2, with button 2 as the default. Add Member
                                                ' adds a line with the entered ID, the name "NEW
                                                ' MEMBER", zero points and the final argument True,
                                                ' unlike the found-member path. The result then has
                                                ' no error and no loyalty details.
                                                Dim eButtonSelected As frmPopupBase.eButtonSelected = SafeShowMsgBox("Como Error", "Member Not Found", 30, "Add Member", cUsrTxt.Txt("OK"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
                                                If eButtonSelected = frmPopupBase.eButtonSelected.eButton1 Then
                                                    If Not objTrans Is Nothing Then objTrans.AddComoCustomer(objJournal, CurrencySymbolFormatted, szCardNo, eLoyaltyType, "NEW MEMBER", 0, gblOptions.cThisECR, objCurrentClerk, objRearForm, objRearDisplay, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eAuditTrailAssignUserNoOnComo), bError, objSalesBroadcast, objCCTVDevice, bDuplicate, False, Nothing, False, True, objKeyEventArgs.SecurityClerkOverride, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.e5LoyaltyAdditionalInfoRequired), String.Empty, String.Empty, 0, True)
                                                Else
                                                    result.m_bError = True
                                                    result.m_szText = objResult.m_szError
                                                End If
                                            Else
                                                ' Unattended runs cannot offer to add a member, so
                                                ' the not-found error goes straight back.
                                                result.m_bError = True
                                                result.m_szText = objResult.m_szError
                                            End If
                                        Else
                                            'Another things such as service not available
                                            result.m_bError = True
                                            result.m_szText = objResult.m_szError
                                        End If
                                    Else
                                        'Print info dialog
                                        Dim objMemberAction As New frmComoMemberActions(objResult, Nothing)
                                        ' When bShowDialog is False the dialog is never shown and
                                        ' its result is forced to OK, so a found member is added
                                        ' without operator confirmation.
                                        If bShowDialog Then
                                            objMemberAction.ShowDialog(m_ObjBaseForm)
                                        Else
                                            objMemberAction.DialogResult = Windows.Forms.DialogResult.OK
                                        End If
                                        'Now create as a loyalty customer

                                        If objMemberAction.DialogResult = Windows.Forms.DialogResult.OK Then
                                            'Add to transaction here...
                                            result.m_objLoyDetails = New cLoyaltyInfo
                                            ' The loyalty details carry only the card number. Name
                                            ' fields are blank, customer number is 0, and the
                                            ' clerk ID is set only when a clerk is passed. The
                                            ' line added just after takes the member name,
                                            ' non-monetary points balance, voucher codes and cash
                                            ' balance from the service result.
                                            result.m_objLoyDetails.CardNo = szCardNo
                                            result.m_objLoyDetails.ActivationCode = String.Empty
                                            result.m_objLoyDetails.Title = String.Empty
                                            result.m_objLoyDetails.FirstName = String.Empty
                                            result.m_objLoyDetails.LastName = String.Empty
                                            result.m_objLoyDetails.m_lCustomerNo = 0

                                            If Not objCurrentClerk Is Nothing Then
                                                result.m_objLoyDetails.m_lClerkID = objCurrentClerk.ClerkID
                                            End If

                                            'Here it is - add customer 
                                            If Not objTrans Is Nothing Then objTrans.AddComoCustomer(objJournal, CurrencySymbolFormatted, szCardNo, eLoyaltyType, objResult.m_objMemmberShip.Name, objResult.m_objMemmberShip.m_objPointsBalance.m_lnonMonetaryBalance, gblOptions.cThisECR, objCurrentClerk, objRearForm, objRearDisplay, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eAuditTrailAssignUserNoOnComo), bError, objSalesBroadcast, objCCTVDevice, bDuplicate, False, Nothing, False, True, objKeyEventArgs.SecurityClerkOverride, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.e5LoyaltyAdditionalInfoRequired), String.Empty, objMemberAction.VoucherCodes, objResult.CashBalance, False)

                                        Else
                                            ' A cancelled member dialog adds nothing and reports
                                            ' an error with no text.
                                            result.m_bError = True
                                        End If
                                        objMemberAction.Dispose()
                                        objMemberAction = Nothing
                                    End If
                                End If

                            End If

                        End With
                    End With
                Else
                    ' A cancelled or failed prompt returns an error without text.
                    result.m_bError = True
                End If

            End If
        End If

        Return result

    End Function

    ''' <summary>
    ''' Reports how many sales files are still waiting to be sent. For this till it polls its own
    ''' SalesDataToSend folder once a second, for up to iLoopTimes checks, stopping as soon as the
    ''' folder is empty. For any other till it asks through the TCP client instead.
    ''' </summary>
    Private Function PendingSalesFilesCount(ByVal objTcpClient As cTCPClient2, ByVal objEcr As cECRRec, ByVal iLoopTimes As Integer) As Long
        Dim lResult As Long = 0

        If objEcr.EcrMatch(gblOptions.cThisECR) Then

            ' m_bDontWaitSeconds is held True only while this polling loop runs.
            m_bDontWaitSeconds = True

            Dim aryPendingSales As String() = Nothing
            Dim szErrorSalesPath As String = gblOptions.szAppPath & "SalesDataToSend"
            ' Example: with iLoopTimes 3 and two files that never leave, it sleeps three seconds
            ' and returns 2. If the folder empties on the second check, it returns 0 after about
            ' one second. When GetFilesEx returns Nothing, the loop runs on without sleeping.
            For i As Integer = 1 To iLoopTimes
                aryPendingSales = cUtilities.GetFilesEx(szErrorSalesPath, "*.txt")
                If Not aryPendingSales Is Nothing Then
                    If aryPendingSales.Length = 0 Then
                        'Leave if nothing to send
                        Exit For
                    End If
                    'sleep 1 sec
                    System.Threading.Thread.Sleep(1000)
                End If
            Next
            ' The count comes from the last poll only. If that poll returned Nothing, the result
            ' is 0.
            If Not aryPendingSales Is Nothing Then lResult = aryPendingSales.Length
            m_bDontWaitSeconds = False
        Else
            lResult = objTcpClient.PendingSalesFilesCount(iLoopTimes)
        End If

        Return lResult
    End Function

    ''' <summary>
    ''' Redeems points against an Atreemo customer by cash amount through the burn call. It returns
    ''' the cash used, points used, new cash balance and transaction reference. No web call is made
    ''' when the transaction is missing or the customer number is not above zero.
    ''' </summary>
    Private Function RedeemAtreemoLoyaltyPoints(ByVal objThisECR As cECRRec, ByVal szAppPath As String, ByVal dValue As Double, ByVal lCustomerNo As Long, ByRef objTrans As cTransaction, ByVal lBrandId As Long, ByVal szLocationId As String) As cRedeemLoyaltyPointsResult

        Dim objResult As New cRedeemLoyaltyPointsResult
        objResult.m_szError = String.Empty   'Start
        objResult.m_iPointsUsed = 0
        objResult.m_lCustomerNo = lCustomerNo

        If Not objTrans Is Nothing Then

            ' A customer number of zero or less counts as no loyalty card on the transaction.
            If objResult.m_lCustomerNo > 0 Then
                'Use web requests interface to get amount again
                With New cInterfaces
                    Dim objInterFace As cInterfaces.cAtreeMoInterface
                    objInterFace = DirectCast(.GetInterFace(cInterfaces.eInterfaceType.eAtreemo, szAppPath), cInterfaces.cAtreeMoInterface)

                    With New cAtreemoRequests(objThisECR, szAppPath, objInterFace.URL, objInterFace.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, objInterFace.UserName, objInterFace.Password, gblOptions.szVersionString, objInterFace.LocationID)

                        'Call the web meth
                        Dim objBurnPointResult As cAtreemoRequests.cUsePointsResult = .BurnEarnPointsByAmount(cAtreemoRequests.eMethod.eBurn, CDec(dValue), lCustomerNo, objTrans.RefundFlags.IsRefund, False, szLocationId)
                        If objBurnPointResult.m_bError = False Then

                            ' The cash and points used come from the service response, not from
                            ' dValue.
                            objResult.m_dCashUsed = CDbl(objBurnPointResult.CashUsed)
                            objResult.m_iPointsUsed = CInt(objBurnPointResult.PointsUsed)

                            'Values used are returned
                            objResult.m_dNewCashBalance = objBurnPointResult.m_dCashBalance
                            objResult.m_szTransRef = objBurnPointResult.m_szTransRef

                        Else
                            objResult.m_bError = True
                            objResult.m_szError = objBurnPointResult.m_szError
                        End If

                        .Dispose()
                    End With

                End With

            Else
                objResult.m_bError = True
                objResult.m_szError = cUsrTxt.Txt("No Loyalty Card Used")

            End If
        Else

            objResult.m_bError = True
            objResult.m_szError = cUsrTxt.NoTransaction


        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Redeems points from the last loyalty card added to the transaction. It goes online through
    ''' the web service unless the card is marked offline, and otherwise falls back to a local
    ''' scheme calculation when that is allowed. Each successful redemption is added to the card's
    ''' running totals of used points and cash, so later redemptions on the same card start from
    ''' those totals.
    ''' </summary>
    Private Function RedeemStockLinkLoyaltyPoints(ByVal dValue As Double, ByRef objTrans As cTransaction, ByVal bUnattended As Boolean, ByVal bErrorCorrect As Boolean) As cRedeemLoyaltyPointsResult

        Dim objResult As New cRedeemLoyaltyPointsResult
        objResult.m_szError = String.Empty   'Start
        objResult.m_iPointsUsed = 0

        If Not objTrans Is Nothing Then

            ' The current session number is used only by the local redemption path.
            Dim lBatchNo As Integer = GetCurrentSession

            'Get last customer card added
            Dim objCard As cTransactionItems.cLoyaltyInfo = objTrans.GetLastLoyaltyCard

            If Not objCard Is Nothing Then
                objResult.m_lCustomerNo = objCard.m_lCustomerNo

                'Call the web request
                Dim iUsed As SoapApis.Loyalty.RedeemStruct = Nothing
                Dim objRequest As New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

                ' A random 64-bit code is taken from the first eight bytes of a new GUID. The same
                ' code goes to whichever of the online or local calls runs.
                Dim lUniqueCode As Long = BitConverter.ToInt64(System.Guid.NewGuid.ToByteArray, 0)
                Dim bUseOffLine As Boolean = False
                If Not objCard.m_bOffLine Then
                    ' The online call gets the till's business date split into day, month and
                    ' year, plus the hour and minute at which the customer was added.
                    iUsed = objRequest.PosLinkUsePoints(objCard.m_lCustomerNo, objCard.m_lSchemeNo, objCard.CardNo, dValue, gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year, objCard.m_bOffLine, False, lUniqueCode, objCard.CustomerAddedTime.Hour, objCard.CustomerAddedTime.Minute, objCard.IgnoreDailyCreditValue)
                Else
                    bUseOffLine = True
                End If
                'Only allow off line transaction to be done if within certain tolerance
                If cGlobalOptions.GetOption.m_dRedeemToleranceForOffLineLoyalty > 0.0# Then
                    bUseOffLine = True
                Else
                    bUseOffLine = False
                End If


                'Check for force off line for un attended here too...
                If bUnattended Then
                    bUseOffLine = True
                End If

                ' When the online call was skipped for an offline card, iUsed stays Nothing.
                ' Whenever it is Nothing, the local path below is considered.
                If Not iUsed Is Nothing Then
                    'Got online results
                    If iUsed.m_bError = False Then
                        'Works. update loyalty card
                        objResult.m_iPointsUsed = iUsed.m_iPointsUsed
                        objResult.m_dCashUsed = iUsed.m_dCashUsed

                        ' Example: a card that has already used 200 points gets a redemption of
                        ' 150, so 350 is stored. Cash used accumulates the same way.
                        objCard.m_lUsedPoints = objCard.m_lUsedPoints + iUsed.m_iPointsUsed
                        objCard.m_dUsedCash = objCard.m_dUsedCash + iUsed.m_dCashUsed

                    Else
                        'Flag error
                        objResult.m_bError = True
                        objResult.m_szError = iUsed.m_szError
                    End If
                Else
                    'Here it is - trying to off-line mode maybe
                    If bUseOffLine Then

                        ' The local calculation gets the card, amount, business date, offline
                        ' tolerance, till number, unique code and session number.
                        Dim objReturn As cLoyaltyScheme.RedeemStruct = New cLoyaltyScheme().UsePointsLocal(gblOptions.szAppPath, CurrencySymbolFormatted, objCard, dValue, gblOptions.cThisECR.BusinessDate, cGlobalOptions.GetOption.m_dRedeemToleranceForOffLineLoyalty, gblOptions.cThisECR.EcrNo, lUniqueCode, lBatchNo, bUnattended, bErrorCorrect)
                        If objReturn.bError = False Then

                            objResult.m_iPointsUsed = CInt(objReturn.lPointsUsed)
                            objResult.m_dCashUsed = objReturn.dCashUsed

                            objCard.m_lUsedPoints = objCard.m_lUsedPoints + objReturn.lPointsUsed
                            objCard.m_dUsedCash = objCard.m_dUsedCash + objReturn.dCashUsed

                        Else

                            objResult.m_bError = True
                            objResult.m_szError = objReturn.szError

                        End If

                    Else
                        'Not allowed
                        objResult.m_bError = True
                        ' The error text is the request's last exception message, or "Loyalty
                        ' OffLine" when that is empty.
                        objResult.m_szError = objRequest.LastException
                        If objResult.m_szError.Length = 0 Then
                            objResult.m_szError = "Loyalty OffLine"
                        End If
                    End If
                End If

                ' The request object is disposed on every path once a card was found, whether
                ' online, local or refused.
                objRequest.Dispose()
                objRequest = Nothing

            Else
                objResult.m_bError = True
                objResult.m_szError = cUsrTxt.Txt("No Loyalty Card Used")
            End If
        Else

            objResult.m_bError = True
            objResult.m_szError = cUsrTxt.NoTransaction

        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Finds the program information for a program number. It creates an instance of each
    ''' registered database record type and scans that instance's ProgramInfo collection, returning
    ''' the first unlinked match, or Nothing when no type lists one.
    ''' </summary>
    Private Function GetProgInfo(ByVal eProg As enumProgramOptions) As cRecordset.cProgInfo

        'Referenced by OnAccountScreen

        Dim objInfo As cRecordset.cProgInfo

        For Each objType As Type In gblOptions.arrDataBaseTypes
            Dim objOb As cRecordset = Nothing
            Try
                ' Activator.CreateInstance needs a parameterless constructor. Any exception,
                ' including a failed cast to cRecordset, leaves objOb as Nothing, and that type is
                ' skipped.
                objOb = CType(Activator.CreateInstance(objType.UnderlyingSystemType), cRecordset)
            Catch ex As Exception
                objOb = Nothing
            End Try

            If Not objOb Is Nothing Then
                Dim objCol As cCollection = objOb.ProgramInfo

                If Not objCol Is Nothing Then
                    For Each objInfo In objCol.Items
                        ' Entries flagged as linked are ignored. If two types list the same
                        ' unlinked program number, the one earlier in arrDataBaseTypes wins.
                        If objInfo.LinkedItem = False AndAlso objInfo.ProgramNo = eProg Then
                            Return objInfo
                        End If
                    Next
                End If
            End If
        Next

        Return Nothing

    End Function

End Class
