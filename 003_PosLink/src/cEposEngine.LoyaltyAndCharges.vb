' Handles till function keys for a sale's loyalty points, kitchen-printer notes, cashback, charity
' donations, extra charges and employee rewards. Each function reads its settings from the
' function record through a FunctionFlags wrapper. Where needed it asks the operator for a value
' or a choice, then adds a line to or changes the transaction and reports back in a
' KEYRETURN_STRUCT. The donation and extra-charge functions share one order of steps: they strip
' subtotal adjustment lines if a subtotal was already taken, add the new line, rebuild the
' subtotal and then recalculate. The caller reads iRetCode, szText and the display flags in the
' returned struct to decide what to show.
Option Explicit On
Option Strict On

Imports System.Net.Sockets
Imports System.Threading
Imports EposDatabase
Imports EposComms
Imports CustomControl
Imports CustomControl.RoundedListview
Imports System.Drawing.Printing
Imports Newtonsoft.Json

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Adds loyalty points to the customer tied to the current sale, using whichever points system
    ''' the function record selects. An unknown system or a missing transaction returns ResultError
    ''' with a message. Some early exits, such as no card found or no points entered, leave the
    ''' return code as CheckNormalTransaction set it, so no error text is shown.
    ''' </summary>
    Private Function AddLoyaltyPoints_Function(ByRef objTrans As cTransaction, _
                                               ByVal objRec As cFunctionsRec, _
                                               ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                               ByRef objCurrentClerk As cClerkRec, _
                                               ByVal bUnattended As Boolean, _
                                               ByVal objJournal As CustomJournal, _
                                               ByVal objRearForm As CustomControl.frmRearScreen, _
                                               ByRef objRearDisplay As cRearDisplay, _
                                               ByRef objCCTVDevice As cCCTVDevice, _
                                               ByRef objSalesBroadcast As cSalesBroadcast) As KEYRETURN_STRUCT
        Dim res As KEYRETURN_STRUCT

        Dim ret As New KEYRETURN_STRUCT
        ret.szJournalText = String.Empty
        ret.szText = String.Empty
        'ok must be midway through the sale
        ret = CheckNormalTransaction(objTrans, True)
        If ret.iRetCode = eNumRetCode.ResultError Then
            Return ret
        End If

        ' Wraps the function record so that m_ePointsSystem can pick which branch runs below.
        Dim func As New FunctionFlags.cAddLoyaltyPoints(objRec)

        If objTrans IsNot Nothing Then
            Dim lPoints As Long = 0
            Select Case func.m_ePointsSystem

                Case FunctionFlags.cAddLoyaltyPoints.enumPointsSystem.WiserCard
                    ' A card already swiped in this sale is stored as a Loyalty line item, and
                    ' that line supplies the card number for the top-up.
                    Dim objLineItem = objTrans.GetLineItem(cTransItem.eLineTypes.Loyalty)
                    If objLineItem Is Nothing Then
                        ' With no loyalty line, the operator is asked for card details. The line
                        ' is looked up again only if the call returned a result with no error and
                        ' with loyalty details, since a successful entry is expected to have added
                        ' the line to the transaction.
                        Dim res1 = EnterStockLinkLoyaltyDetails(objJournal, objTrans, String.Empty, -1, False, False, objCurrentClerk, True, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, EngineEnums.eLoyaltyConfimOption.eDefault)
                        If Not res1 Is Nothing Then
                            If Not res1.m_bError Then
                                If Not res1.m_objLoyDetails Is Nothing Then
                                    objLineItem = objTrans.GetLineItem(cTransItem.eLineTypes.Loyalty)
                                End If
                            End If
                        End If
                    End If

                    ' No card was given or found, so nothing is topped up and ret keeps its
                    ' earlier result.
                    If objLineItem Is Nothing Then
                        Exit Select
                    End If

                    ' Asks for a whole number of points. The dialog closes by itself after the
                    ' configured timeout. ReturnLong is read only on OK, so a cancel or a timeout
                    ' leaves lPoints at 0 and the check below ends the branch.
                    Dim f As New frmEntry("Enter Points", cMagCardConfig.eNumCardTypes.None, frmEntry.eNumeric.Long, False, False, String.Empty)
                    f.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                    f.ShowDialog(m_ObjBaseForm)
                    If f.DialogResult = Windows.Forms.DialogResult.OK Then
                        lPoints = f.ReturnLong
                    End If
                    f.Dispose()
                    f = Nothing

                    If lPoints <= 0 Then
                        Exit Select
                    End If

                    ' Builds the loyalty request client from this terminal, the company and
                    ' location codes, the web service login, the licence, the version and the
                    ' proxy settings held in the global options.
                    Dim cPoints As New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, _
                                                          cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                    ' CInt narrows the Long entered, so a point count outside the Integer range
                    ' raises an OverflowException here instead of being sent.
                    Dim resGet = cPoints.TopUpPointsByCard(objLineItem.CardNoUsed, CInt(lPoints))
                    If resGet IsNot Nothing Then
                        If Not (resGet.m_bError) Then

                            ' The points and cash value gained from the top-up are added to the
                            ' transaction's loyalty record for this card, so that later totals and
                            ' receipts include the award.
                            Dim objLoyInfo = objTrans.GetLoyaltyInfo(objLineItem.CardNoUsed, True)
                            If Not objLoyInfo Is Nothing Then
                                objLoyInfo.m_dAwardedCash += resGet.m_dCashGained
                                objLoyInfo.m_lAwardedPoints += resGet.m_iPointsGained
                            End If
                            ' Records the line's current total as the last top-up value, which
                            ' marks what has already been credited for this card.
                            objLineItem.LastTopUpValue = objLineItem.TotalValue
                        Else
                            ret.iRetCode = eNumRetCode.ResultError
                            ret.szText = cUsrTxt.Txt("Failed To TopUp Loyalty")
                            ' A reply that reports an error has its own error text added under the
                            ' general failure message when that text is not empty.
                            If Not resGet.m_szError Is Nothing AndAlso resGet.m_szError.Length > 0 Then
                                ret.szText &= vbCrLf & resGet.m_szError
                            End If
                        End If
                    Else
                        ' A Nothing reply means the request itself failed, so the client's
                        ' LastException text is shown instead.
                        ret.iRetCode = eNumRetCode.ResultError
                        ret.szText = cUsrTxt.Txt("Failed To TopUp Loyalty")
                        If cPoints.LastException.Length > 0 Then
                            ret.szText &= vbCrLf & cPoints.LastException
                        End If
                    End If
                    cPoints.Dispose()
                    cPoints = Nothing
                    Exit Select

                Case FunctionFlags.cAddLoyaltyPoints.enumPointsSystem.Pepper
                    ' Holds the guest whose points will be credited, built either from the sale or
                    ' from the guest list.
                    Dim objPeppers As cListCheckedinGuestsResult = Nothing

                    ' If the customer is already checked in on this sale, the check-in line holds
                    ' the user, tab and location ids. A guest record is rebuilt from that line so
                    ' that no list lookup is needed.
                    Dim objLineItem = objTrans.GetLineItem(cTransItem.eLineTypes.PepperCheckIn)
                    If Not objLineItem Is Nothing Then
                        objPeppers = New cListCheckedinGuestsResult
                        objPeppers.m_objPepperTab = New cPepperRequests.cPepperCheckinRec
                        objPeppers.m_objPepperTab.FullName = objLineItem.Description
                        objPeppers.m_objPepperTab.UserId = objLineItem.UserID
                        objPeppers.m_objPepperTab.m_szid = objLineItem.TabID
                        objPeppers.m_objPepperTab.LocationID = objLineItem.PepperLocationID
                        objPeppers.m_szLocationID = objLineItem.PepperLocationID

                    End If
                    If objPeppers Is Nothing Then
                        ' With no check-in line, the operator picks from the checked-in guest
                        ' list. Returning no tab without an error still counts as a failure, but
                        ' it has no message, so nothing extra is shown.
                        objPeppers = ListCheckedinGuests(0, cMediaRec.eNumMediaTypes.PepperCardPayment, objCurrentClerk, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, String.Empty, False)
                        If Not (objPeppers.m_bError) Then
                            If objPeppers.m_objPepperTab Is Nothing Then
                                ret.iRetCode = eNumRetCode.ResultError
                            End If
                        Else
                            ret.iRetCode = eNumRetCode.ResultError
                            ret.szText = objPeppers.m_szError
                        End If
                    End If

                    ' Stops on any earlier failure. Reaching the prompt needs both a success code
                    ' and a guest record.
                    If ret.iRetCode <> eNumRetCode.ResultOK OrElse objPeppers Is Nothing Then
                        Exit Select
                    End If

                    ' Same points prompt as the card branch. A cancel, a timeout or a zero entry
                    ' ends the branch without error.
                    Dim f As New frmEntry("Enter Points", cMagCardConfig.eNumCardTypes.None, frmEntry.eNumeric.Long, False, False, String.Empty)
                    f.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                    f.ShowDialog(m_ObjBaseForm)
                    If f.DialogResult = Windows.Forms.DialogResult.OK Then
                        lPoints = f.ReturnLong
                    End If
                    f.Dispose()
                    f = Nothing

                    If lPoints <= 0 Then
                        Exit Select
                    End If

                    Dim cFact As New cInterfaces
                    ' Reads the interface settings from the application path through the
                    ' cInterfaces factory. The URL, application id, API token, location id and
                    ' timeout in those settings configure the request client below.
                    Dim objInter As cInterfaces.cPepperInterface = CType(cFact.GetInterFace(cInterfaces.eInterfaceType.Pepper, gblOptions.szAppPath), cInterfaces.cPepperInterface)
                    Dim cPoints As New cPepperRequests(gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.Description, gblOptions.cThisECR.PepperTerminalCode, gblOptions.szAppPath, objInter.URL, objInter.ApplicationID, objInter.APIToken, objInter.LocationID, objInter.TimeOut, _
                                                          cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
                    ' Credits the points to the guest's user id with the fixed reason "Manual
                    ' Credit". The reply's m_lNumber is shown to the operator as the points added.
                    Dim resGet = cPoints.AddPoints(lPoints, "Manual Credit", objPeppers.m_objPepperTab.UserId)
                    If resGet.m_bError Then
                        ret.iRetCode = eNumRetCode.ResultError
                        ret.szText = resGet.m_szError
                    Else
                        ret.iRetCode = eNumRetCode.ResultOK
                        ret.szMsgBoxTitleText = "Pepper"
                        ret.szText = "Points Added : " & resGet.m_lNumber
                        ' Makes the caller show the success text in a message box. Normally text
                        ' is shown only on error.
                        ret.bShowTextIfOKResult = True
                    End If
                    cPoints.Dispose()
                    Exit Select
                ' Follows the same steps as the branch above: reuse a check-in line or list the
                ' checked-in guests, prompt for points, then call AddPoints with the same
                ' interface settings and message title. Only the media type passed to
                ' ListCheckedinGuests differs.
                Case FunctionFlags.cAddLoyaltyPoints.enumPointsSystem.Birdi
                    Dim objPeppers As cListCheckedinGuestsResult = Nothing

                    Dim objLineItem = objTrans.GetLineItem(cTransItem.eLineTypes.PepperCheckIn)
                    If Not objLineItem Is Nothing Then
                        objPeppers = New cListCheckedinGuestsResult
                        objPeppers.m_objPepperTab = New cPepperRequests.cPepperCheckinRec
                        objPeppers.m_objPepperTab.FullName = objLineItem.Description
                        objPeppers.m_objPepperTab.UserId = objLineItem.UserID
                        objPeppers.m_objPepperTab.m_szid = objLineItem.TabID
                        objPeppers.m_objPepperTab.LocationID = objLineItem.PepperLocationID
                        objPeppers.m_szLocationID = objLineItem.PepperLocationID

                    End If
                    If objPeppers Is Nothing Then
                        ' A guest list that returns an error, or returns no tab, sets ResultError
                        ' before the check below.
                        objPeppers = ListCheckedinGuests(0, cMediaRec.eNumMediaTypes.BirdiCardPayment, objCurrentClerk, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, String.Empty, False)
                        If Not (objPeppers.m_bError) Then
                            If objPeppers.m_objPepperTab Is Nothing Then
                                ret.iRetCode = eNumRetCode.ResultError
                            End If
                        Else
                            ret.iRetCode = eNumRetCode.ResultError
                            ret.szText = objPeppers.m_szError
                        End If
                    End If

                    If ret.iRetCode <> eNumRetCode.ResultOK OrElse objPeppers Is Nothing Then
                        Exit Select
                    End If

                    Dim f As New frmEntry("Enter Points", cMagCardConfig.eNumCardTypes.None, frmEntry.eNumeric.Long, False, False, String.Empty)
                    f.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                    f.ShowDialog(m_ObjBaseForm)
                    If f.DialogResult = Windows.Forms.DialogResult.OK Then
                        lPoints = f.ReturnLong
                    End If
                    f.Dispose()
                    f = Nothing

                    If lPoints <= 0 Then
                        Exit Select
                    End If

                    Dim cFact As New cInterfaces
                    Dim objInter As cInterfaces.cPepperInterface = CType(cFact.GetInterFace(cInterfaces.eInterfaceType.Pepper, gblOptions.szAppPath), cInterfaces.cPepperInterface)
                    Dim cPoints As New cPepperRequests(gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.Description, gblOptions.cThisECR.PepperTerminalCode, gblOptions.szAppPath, objInter.URL, objInter.ApplicationID, objInter.APIToken, objInter.LocationID, objInter.TimeOut, _
                                                          cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
                    ' The points entered go to the selected guest's user id, and the reply's error
                    ' text or points count becomes the message.
                    Dim resGet = cPoints.AddPoints(lPoints, "Manual Credit", objPeppers.m_objPepperTab.UserId)
                    If resGet.m_bError Then
                        ret.iRetCode = eNumRetCode.ResultError
                        ret.szText = resGet.m_szError
                    Else
                        ret.iRetCode = eNumRetCode.ResultOK
                        ret.szMsgBoxTitleText = "Pepper"
                        ret.szText = "Points Added : " & resGet.m_lNumber
                        ret.bShowTextIfOKResult = True
                    End If
                    cPoints.Dispose()
                    Exit Select

                Case Else
                    ' Any other points system value is rejected with a "Not Supported" message.
                    ret.iRetCode = eNumRetCode.ResultError
                    ret.szText = cUsrTxt.Txt("Not Supported")
            End Select
        Else
            ret.iRetCode = eNumRetCode.ResultError
            ret.szText = cUsrTxt.NoTransaction
        End If
        res = ret
        Return res
    End Function

    ''' <summary>
    ''' Prints a free-standing note to the kitchen printers. The text comes from the configured
    ''' reason code or from the operator. The function's 16 flag bits travel with it as a
    ''' comma-separated list.
    ''' </summary>
    Private Function InstantKPMessage_Function(ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, _
                                               ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, _
                                               ByVal bunattended As Boolean) As KEYRETURN_STRUCT
        Dim res As New KEYRETURN_STRUCT
        res.szJournalText = String.Empty
        res.szText = String.Empty

        Dim objval As New FunctionFlags.cInstantKPMessage(objRec)
        Dim szKPMessage As String = String.Empty
        ' A positive message number in the function record means a fixed message, so its text is
        ' taken from the cached KP message reason codes. An unknown number is an error.
        If objval.m_iKPMessageNo > 0 Then
            Dim objReason = (New cReasonCodes).FindCache(cReasonCodes.eReasonCodes.KPMessage, objval.m_iKPMessageNo)
            If Not objReason Is Nothing Then
                szKPMessage = objReason.Description
            Else
                res.szText = cUsrTxt.Txt("Reason Not Found")
                res.iRetCode = eNumRetCode.ResultError
            End If
        Else
            'enter or select a reason and use it
            szKPMessage = GetKPMessage(objThisEcr, bunattended)
            ' An empty reply from GetKPMessage means the operator cancelled. The function bar page
            ' is left where it is, and the error carries no text.
            If szKPMessage.Length = 0 Then
                res.bResetFunctionBarPage = False 'Don't reset if no change made and reason entered
                res.iRetCode = eNumRetCode.ResultError
            End If
        End If

        ' Printing needs both a success code and non-empty text, so every failure above skips it.
        If res.iRetCode = eNumRetCode.ResultOK AndAlso Not szKPMessage Is Nothing AndAlso szKPMessage.Length > 0 Then
            Dim szFlags As String = String.Empty
            Dim i As Integer = 1
            ' Builds one "1" or "0" per flag for flags 1 to 16 in order. For example, with only
            ' flags 1 and 3 set the string starts "1,0,1,0" and holds 16 values in all.
            Do
                If szFlags.Length > 0 Then
                    szFlags &= ","
                End If
                If objval.GetFlag(CType(i, FunctionFlags.cInstantKPMessage.Flags)) Then
                    szFlags &= "1"
                Else
                    szFlags &= "0"
                End If
                i += 1
            Loop Until i > 16

            ' The loop always runs at least once, so after it szFlags always holds all 16 values.
            If szFlags.Length > 0 Then
                'allow printing of KP note
                cPrinting.PrintInstantKPMessage(objTrans, szFlags, objCurrentClerk, szKPMessage, gblOptions.cThisECR, objval.m_iOverridePrinterEnablement)
            End If
        End If

        Return res
    End Function

    ''' <summary>
    ''' Adds a cashback amount to the sale as an EFT cashback line, on the media number set in the
    ''' global options. The amount comes from a preset list, from the keypad text or from a prompt,
    ''' tried in that order. Cancelling, or ending with a value of zero, returns ResultError with no
    ''' text.
    ''' </summary>
    Private Function Cashback_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As cClerkRec, ByVal objRearForm As frmRearScreen, ByVal szKeyPadText As String, ByRef objRearDisplay As cRearDisplay, _
                                   ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
        Dim res As New KEYRETURN_STRUCT

        res.szJournalText = String.Empty
        res.szText = String.Empty

        If Not objTrans Is Nothing Then
            Dim dVal As Double
            ' Cashback presets are shown only when at least one is set up. With none, dVal stays 0
            ' and the keypad or prompt path below supplies the value.
            Dim ListItems = (New cPresetItemsDetail).GetCacheArray(cPresetItemsHead.eNumType.Cashbacks)
            If ListItems.Count > 0 Then
                Dim f As New frmListSelection
                f.Title = cUsrTxt.Txt("Select Cashback Value")
                Dim def As cPresetItemsDetail.cPresetItemsDetailRec
                Dim objLViewItem As RoundedListViewItem
                Dim objEntry As DictionaryEntry
                For Each objEntry In ListItems
                    def = CType(objEntry.Value, cPresetItemsDetail.cPresetItemsDetailRec)
                    objLViewItem = New RoundedListViewItem
                    objLViewItem.ItemData = def
                    ' Each row shows the preset's line number in the first column and its text in
                    ' the second. The whole record is kept as ItemData so that the chosen row
                    ' gives back its value.
                    objLViewItem.SetItem(1, 1, (def.m_iLineNum))
                    objLViewItem.SetItem(2, 1, (def.ItemText))
                    f.AddItem(objLViewItem)
                Next
                f.SetDisplayType(6, True, 2, 0)
                f.ShowDialog(m_ObjBaseForm)
                If f.DialogResult = Windows.Forms.DialogResult.OK Then
                    def = CType(f.SelectedItem, cPresetItemsDetail.cPresetItemsDetailRec)
                    If Not def Is Nothing Then
                        ' The preset's first value string holds the cashback amount and is parsed
                        ' as a Double.
                        dVal = cUtilities.StringToDouble(def.ItemValueString1)
                    Else
                        res.iRetCode = eNumRetCode.ResultError
                    End If
                Else
                    ' Cancelling the preset list ends the function. It does not fall through to
                    ' the manual prompt.
                    res.iRetCode = eNumRetCode.ResultError
                End If
                f.Dispose()
                f = Nothing
            End If   'If ListItems.Count > 0 Then

            If res.iRetCode = eNumRetCode.ResultOK Then

                Dim res2 As Windows.Forms.DialogResult
                ' A positive preset value is used as it stands. A zero or negative one is treated
                ' like no preset, and the keypad text and prompt are tried.
                If dVal > 0 Then
                    res2 = System.Windows.Forms.DialogResult.OK
                Else
                    ' A value typed on the keypad before pressing the key is used directly. Only
                    ' when it parses to 0 is the operator prompted, to two decimal places.
                    dVal = cUtilities.LongStringToDouble(szKeyPadText)
                    If dVal = 0 Then
                        Dim f As New frmEntry(cUsrTxt.Txt("Enter Cashback"), cMagCardConfig.eNumCardTypes.None, frmEntry.eNumeric.Decimal, False, False, String.Empty)
                        f.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                        f.DecimalPlaces = 2
                        f.ShowDialog(m_ObjBaseForm)
                        res2 = f.DialogResult
                        dVal = f.ReturnValue
                        f.Dispose()
                        'Else - dVal is sent in by split btn
                    Else
                        res2 = System.Windows.Forms.DialogResult.OK
                    End If
                End If

                If res2 = System.Windows.Forms.DialogResult.OK Then 'valid value
                    If dVal <> 0 Then
                        If objTrans.RefundFlags.RefundType <> cTransaction.cRefundFlags.eRefundTypes.None Then
                            ' In a refund the cashback is stored as a negative amount, so an entry
                            ' of 20.00 becomes -20.00.
                            dVal *= -1
                        End If
                        objTrans.AddEFTCashBack(objJournal, CurrencySymbolFormatted, dVal, _
                                               objCurrentClerk, gblOptions.cThisECR, _
                                                objRearForm, objRearDisplay, objSalesBroadcast, _
                                                objCCTVDevice, cGlobalOptions.GetOption.CashBackMediaNo, _
                                                0, String.Empty, Nothing, 0, _
                                                0, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ForceNetwork), _
                                                objKeyEventArgs.SecurityClerkOverride, String.Empty, gblOptions.cThisECR.EcrLocation, , True, BaseCurrency)
                        ' The subtotal is recalculated after the line is added, so totals and
                        ' displays include the cashback.
                        objTrans.RECalcSubtotal(objJournal, objRearForm)
                        If Not bUnattended AndAlso CurrentMode = eMode.ePaymentScreen Then
                            ' When attended and already on the payment screen, the payment
                            ' keyboard is rebuilt so that it reflects the new amount due.
                            SafeInitPaymentKeyboard(objJournal, True, False, objTrans)
                        End If
                    Else
                        res.iRetCode = eNumRetCode.ResultError
                    End If
                Else
                    res.iRetCode = eNumRetCode.ResultError
                End If

            End If
        Else
            res.iRetCode = eNumRetCode.ResultError
            res.szText = cUsrTxt.NoTransaction
        End If

        Return res
    End Function

    ''' <summary>
    ''' Adds a single charity donation line to a sale that has an amount to pay. The amount is
    ''' either a set or entered value, or the amount needed to round the total up. A second donation
    ''' is refused while a donation line that has not been corrected remains on the sale.
    ''' </summary>
    Private Function CharityDonation_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As cClerkRec, ByVal objRearForm As frmRearScreen, _
                                                  ByVal bUnattended As Boolean, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast) As KEYRETURN_STRUCT
        Dim res As New KEYRETURN_STRUCT

        res.szJournalText = String.Empty
        res.szText = String.Empty

        If Not objTrans Is Nothing Then
            ' Only donation lines that have not been corrected count, so a donation that was
            ' voided can be added again.
            Dim plitems = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.CharityDonation)
            If plitems.Count = 0 Then
                Dim objTotals = objTrans.GetTotals(False)
                ' A total to pay of zero leaves nothing to donate against, in either the add or
                ' the round-up method.
                If objTotals.m_dTotalToPay <> 0 Then
                    Dim func As New FunctionFlags.cCharityDonation(objRec)

                    Dim res2 As Windows.Forms.DialogResult
                    Dim dVal As Double = 0
                    ' Only AddValue and RoundUp set res2 to OK. Any other round method, or RoundUp
                    ' on a total that is not positive, leaves res2 unset and falls to the error
                    ' below.
                    Select Case func.m_eRoundMethod
                        Case FunctionFlags.cCharityDonation.eRoundMethod.AddValue
                            ' A positive value in the function record is donated without a prompt.
                            ' Otherwise the operator enters the amount, to two decimal places.
                            If func.m_dValue > 0 Then
                                dVal = func.m_dValue
                                res2 = Windows.Forms.DialogResult.OK
                            Else
                                Dim f As New frmEntry(cUsrTxt.Txt("Enter Charity Donation"), cMagCardConfig.eNumCardTypes.None, frmEntry.eNumeric.Decimal, False, False, String.Empty)
                                f.DecimalPlaces = 2
                                f.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                                f.ShowDialog(m_ObjBaseForm)
                                res2 = f.DialogResult
                                dVal = f.ReturnValue
                                f.Dispose()
                            End If
                        Case FunctionFlags.cCharityDonation.eRoundMethod.RoundUp
                            If objTotals.m_dTotalToPay > 0 Then
                                ' The donation is the gap between the total and RoundNext100 of
                                ' that total, rounded to two places. For example, if RoundNext100
                                ' gives 13.00 for a total of 12.34, the donation is 0.66. A total
                                ' already at its rounded value gives 0 and is refused below.
                                dVal = CDbl(Math.Round(cUtilities.RoundNext100(CDec(objTotals.m_dTotalToPay)) - objTotals.m_dTotalToPay, 2))
                                res2 = Windows.Forms.DialogResult.OK
                            End If
                    End Select

                    If res2 = System.Windows.Forms.DialogResult.OK Then 'valid value
                        If dVal <> 0 Then
                            If objTrans.RefundFlags.RefundType <> cTransaction.cRefundFlags.eRefundTypes.None Then
                                ' Refund sales store the donation as a negative amount, the same
                                ' as cashback does.
                                dVal *= -1
                            End If
                            Dim bDoneSubTot As Boolean
                            ' If a subtotal was already taken, its adjustment lines are removed
                            ' before the donation is added. They are rebuilt after it, so that any
                            ' adjustments are worked out on a total that includes the donation.
                            If objTrans.DoneSubTotal Then
                                objTrans.RemoveSubTotalAdjustmentLines(gblOptions.szAppPath, cLog.eLogType.None, objJournal, CurrencySymbolFormatted, objCurrentClerk, gblOptions.cThisECR, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, False, objKeyEventArgs.SecurityClerkOverride)
                                bDoneSubTot = True
                            End If
                            ' The round method is passed as its integer value along with the
                            ' amount, and it is stored with the donation line.
                            objTrans.AddEFTCharityDonation(objJournal, CurrencySymbolFormatted, dVal, _
                                                   objCurrentClerk, gblOptions.cThisECR, _
                                                    objRearForm, objRearDisplay, objSalesBroadcast, _
                                                    objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, , _
                                                    True, CInt(func.m_eRoundMethod))
                            If bDoneSubTot Then
                                ' Redoes the subtotal that was taken before, but only if the
                                ' adjustment lines were removed above.
                                PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, _
                                                        objCCTVDevice, gblOptions.cThisECR, objKeyEventArgs, bUnattended, False, True, False, cLog.eLogType.None)
                            End If
                            objTrans.RECalcSubtotal(objJournal, objRearForm)
                        Else
                            res.iRetCode = eNumRetCode.ResultError
                        End If
                    Else
                        res.iRetCode = eNumRetCode.ResultError
                    End If
                Else
                    res.iRetCode = eNumRetCode.ResultError
                    res.szText = cUsrTxt.Txt("No Sales Total")
                End If
            Else
                res.iRetCode = eNumRetCode.ResultError
                res.szText = cUsrTxt.Txt("Charity Donation Already Added")
            End If
        Else
            res.iRetCode = eNumRetCode.ResultError
            res.szText = cUsrTxt.NoTransaction
        End If
        Return res
    End Function

    ''' <summary>
    ''' Adds an extra charge line named after the function record's description. The charge is
    ''' either the function's fixed value, an entered value, or the fixed value times a quantity the
    ''' operator enters. Cancelling, or ending with a value of zero, returns ResultError with no
    ''' text.
    ''' </summary>
    Private Function ExtraCharge_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                              ByRef objCurrentClerk As cClerkRec, ByVal objRearForm As frmRearScreen, ByVal bUnattended As Boolean, _
                                              ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast) As KEYRETURN_STRUCT
        Dim res As New KEYRETURN_STRUCT

        res.szJournalText = String.Empty
        res.szText = String.Empty

        If Not objTrans Is Nothing Then
            Dim func As New FunctionFlags.cExtraCharge(objRec)
            ' The description is used both in the prompts and as the charge line's text, with
            ' "Extra Charge" when no function record is given.
            Dim szFunctionDescription As String = "Extra Charge"
            If Not objRec Is Nothing Then
                szFunctionDescription = objRec.m_szDescription
            End If
            Dim res2 As Windows.Forms.DialogResult
            ' dVal starts as the function's configured value and is changed only by the prompts
            ' below.
            Dim dVal As Double = func.m_dValue
            Dim iQty As Integer = 0
            Select Case func.m_eValueType
                ' Fixed-value mode always charges a quantity of 1. A value of zero or less in the
                ' function record makes the operator enter the amount instead.
                Case FunctionFlags.cExtraCharge.ePromptType.AlwaysUseFunctionValue
                    iQty = 1
                    If dVal > 0 Then
                        res2 = Windows.Forms.DialogResult.OK
                    Else
                        Dim f As New frmEntry(cUsrTxt.Txt("Enter " & szFunctionDescription & " Value"), cMagCardConfig.eNumCardTypes.None, frmEntry.eNumeric.Decimal, False, False, String.Empty)
                        f.DecimalPlaces = 2
                        f.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                        f.ShowDialog(m_ObjBaseForm)
                        res2 = f.DialogResult
                        dVal = f.ReturnValue
                        f.Dispose()
                    End If
                Case FunctionFlags.cExtraCharge.ePromptType.PromptQty
                    Dim f As New frmEntry(cUsrTxt.Txt("Enter " & szFunctionDescription & " Quantity"), cMagCardConfig.eNumCardTypes.None, frmEntry.eNumeric.Integer, False, False, String.Empty)
                    f.DecimalPlaces = 0
                    f.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                    f.ShowDialog(m_ObjBaseForm)
                    res2 = f.DialogResult
                    iQty = f.ReturnInt
                    f.Dispose()
                    ' The charge is the unit value times the quantity, rounded to two places. For
                    ' example, 1.25 times 3 gives 3.75. A quantity of 0 gives 0, which is refused
                    ' below.
                    dVal = Math.Round(func.m_dValue * iQty, 2)
            End Select

            ' A prompt type other than the two above leaves res2 unset, so the function returns an
            ' error.
            If res2 = System.Windows.Forms.DialogResult.OK Then 'valid value
                If dVal <> 0 Then
                    Dim bDoneSubTot As Boolean
                    ' As with donations, any subtotal adjustments are stripped before the charge
                    ' is added and rebuilt after it, so that they apply to the new total.
                    If objTrans.DoneSubTotal Then
                        objTrans.RemoveSubTotalAdjustmentLines(gblOptions.szAppPath, cLog.eLogType.None, objJournal, CurrencySymbolFormatted, objCurrentClerk, gblOptions.cThisECR, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, False, objKeyEventArgs.SecurityClerkOverride)
                        bDoneSubTot = True
                    End If
                    objTrans.AddExtraCharge(objJournal, CurrencySymbolFormatted, iQty, dVal, szFunctionDescription, _
                                                    objCurrentClerk, gblOptions.cThisECR, _
                                                                         objRearForm, objRearDisplay, objSalesBroadcast, _
                                                                         objCCTVDevice, objKeyEventArgs.SecurityClerkOverride)
                    If bDoneSubTot Then
                        PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, _
                                               objCCTVDevice, gblOptions.cThisECR, objKeyEventArgs, bUnattended, False, True, False, cLog.eLogType.None)
                    End If

                    objTrans.RECalcSubtotal(objJournal, objRearForm)
                    ' Refreshes the payment keyboard if the operator is on the payment screen, so
                    ' the amount due shown there includes the charge.
                    If Not bUnattended AndAlso CurrentMode = eMode.ePaymentScreen Then
                        SafeInitPaymentKeyboard(objJournal, True, False, objTrans)
                    End If
                Else
                    res.iRetCode = eNumRetCode.ResultError
                End If
            Else
                res.iRetCode = eNumRetCode.ResultError
            End If
        Else
            res.iRetCode = eNumRetCode.ResultError
            res.szText = cUsrTxt.NoTransaction
        End If
        Return res
    End Function


    ''' <summary>
    ''' Shows the employee adjustment screen for the sale. An employee must be on the transaction
    ''' and must have at least one reward. Otherwise a message explains why nothing is shown.
    ''' </summary>
    Private Function ShowEmployeeRewards_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As cClerkRec, ByRef objRearForm As frmRearScreen) As KEYRETURN_STRUCT
        Dim res As KEYRETURN_STRUCT

        Dim ret As New KEYRETURN_STRUCT
        ret.szJournalText = String.Empty
        ret.szText = String.Empty


        ' A return code that nothing has changed yet counts as success in the check below. Every
        ' failure sets ResultError explicitly.
        If Not objTrans Is Nothing Then
            'do it
            If ret.iRetCode = eNumRetCode.ResultOK Then
                ' Rewards are tied to the employee line on the sale. With none, the function
                ' returns straight away with an error.
                Dim objEmp = objTrans.GetLineItem(cTransItem.eLineTypes.Employee)
                If objEmp Is Nothing Then
                    ret.iRetCode = eNumRetCode.ResultError
                    ret.szText = cUsrTxt.Txt("No Employee")

                    res = ret
                    Return res
                End If
                Dim lEmpRewards As New ArrayList
                ' GetEmployeeAdjustments fills the list passed in. The list is used here only to
                ' find out whether any rewards apply before the screen is opened.
                GetEmployeeAdjustments(objTrans, lEmpRewards)

                If lEmpRewards.Count > 0 Then
                    ShowEmployeeAdjustmentScreen(objTrans)
                Else
                    ret.iRetCode = eNumRetCode.ResultError
                    ret.szText = cUsrTxt.Txt("No Employee Rewards")
                End If
            End If
        Else
            ret.iRetCode = eNumRetCode.ResultError
            ret.szText = cUsrTxt.NoTransaction
        End If

        res = ret
        Return res
    End Function

End Class
