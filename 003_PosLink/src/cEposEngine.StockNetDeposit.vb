' Draws a payment against a deposit balance held on a remote ledger service for the current
' transaction. HandleStockNetDeposit fetches the business day's deposit list once, then chooses
' one record in this order: a match on the caller's reference, a booking-linked "DMN-" record, a
' deposit from the refund's allowed media, and finally the operator's pick in a selection form. It
' then bounds the amount by the deposit balance, and in unattended mode by the amount still to
' pay. It applies the age rule for deposits and asks for confirmation before posting a "use" entry
' through the same request object. Any failure stops later steps by setting ResultError on the
' shared result. MakeName builds the guest name stored on a successful result.
Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Returns a cMediaCardResult whose m_dValue starts as dValue and may be lowered, raised to the
    ''' balance, or negated when a refund voucher is picked. Each stage after the list fetch runs
    ''' only while m_iRetCode is still ResultOK, so the first error set wins and later steps are
    ''' skipped. In unattended mode every prompt is replaced by an automatic accept, and the
    ''' selection form is never shown. RefLookupType decides which field of a ledger record
    ''' szDescriptionRef is compared to.
    ''' </summary>
    Private Function HandleStockNetDeposit(ByVal dValue As Double, ByVal iMediaNo As Integer, ByRef objTrans As EposDatabase.cTransaction, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal bUnattended As Boolean, ByRef objKeyEventArgs As PosLinkKeyEventArgs, objEcrRec As EposDatabase.cECRRec, ByVal szDescriptionRef As String, ByVal RefLookupType As EngineEnums.eRefLookupType, Optional szCurrency As String = "", Optional bUseFullDepositBalance As Boolean = False) As cMediaCardResult
        Dim objResult As New cMediaCardResult
        objResult.m_szText = String.Empty
        objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
        objResult.m_szReference = String.Empty
        objResult.m_dValue = dValue
        If (objTrans Is Nothing = False) Then
            Dim bRefund As Boolean = False
            If (objTrans Is Nothing = False) Then
                bRefund = objTrans.RefundFlags.IsRefund
            End If
            ' The media record is needed later for its PrePayMedia flag; if it is not found, the
            ' whole lookup is skipped and a "not found" error is returned.
            Dim objMedia As EposDatabase.cMediaRec = (New EposDatabase.cMedia).FindCache(iMediaNo)
            If (objMedia Is Nothing = False) Then
                ' An unattended call has no operator to pick a deposit, so an empty reference
                ' marks the result as an error at once. The list is still fetched, but every later
                ' stage is gated on ResultOK and so does nothing.
                If (bUnattended = True) AndAlso (szDescriptionRef.Length = 0) Then
                    objResult.m_szText = "No Reference For Deposit"
                    objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                End If

                ' One request object serves both the list fetch and the final AddNewLedgerDeposit
                ' call, so it must stay alive until the post is done; it is disposed after both.
                Dim objWebCommsStockNet As New cPosLinkLedgerDepositRequests(objEcrRec, _
                                                                       gblOptions.szAppPath, _
                                                                       EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                                                                       EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                                                                       EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, _
                                                                       EposDatabase.cGlobalOptions.GetOption.WebServicePassword, _
                                                                       gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

                Dim objDepositRequired As SoapApis.LedgerReference.cLedgerDepositListRec = Nothing

                ' Asks for the deposit list as at the ECR business date and the current wall-clock
                ' hour and minute, in the mode that returns both kinds of list entry.
                Dim objResponseList As SoapApis.LedgerReference.cGetLedgerDepositListResult = objWebCommsStockNet.GetLedgerDepositList(objEcrRec.BusinessDate.Day, _
                                                                                                                    objEcrRec.BusinessDate.Month, _
                                                                                                                    objEcrRec.BusinessDate.Year, _
                                                                                                                    Date.Now.Hour, _
                                                                                                                    Date.Now.Minute, _
                                                                                                                    SoapApis.LedgerReference.enumLedgerDepositListMode.eboth)


                If (objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultOK) Then
                    ' A null response with an empty LastException leaves the result OK; the later
                    ' stages then run with no records, which leads to the refund path or the
                    ' selection form.
                    If (objResponseList Is Nothing) Then
                        If (objWebCommsStockNet.LastException.Length > 0) Then
                            objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                            objResult.m_szText = EposDatabase.cUsrTxt.Txt("Failed To Communicate To Server") + " " + objWebCommsStockNet.LastException
                        End If
                    ElseIf (objResponseList.m_eErrorCode = SoapApis.LedgerReference.eNumErrorStatus.Status_Errors) Then
                        objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                        objResult.m_szText = objResponseList.m_szMessage
                    End If
                End If
                If (objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultOK) Then
                    ' This block runs only when the service returned at least one record. With an
                    ' empty list, control goes straight to the refund and selection stages below.
                    If (objResponseList IsNot Nothing) AndAlso (objResponseList.m_arrRecords IsNot Nothing) AndAlso (objResponseList.m_arrRecords.Length > 0) Then

                        ' With no reference supplied the loop is skipped, leaving
                        ' objDepositRequired empty for the later fallbacks.
                        If (szDescriptionRef.Length > 0) Then
                            For Each objRec As SoapApis.LedgerReference.cLedgerDepositListRec In objResponseList.m_arrRecords
                                If (objRec Is Nothing = False) Then
                                    ' Description and InternalRef are compared without regard to
                                    ' case. For example, "Smith Party" matches "smith party". The
                                    ' first matching record is kept and the loop ends.
                                    Select Case RefLookupType
                                        Case EngineEnums.eRefLookupType.Description
                                            If (objRec.m_szDescription IsNot Nothing) Then
                                                If (objRec.m_szDescription.ToLower = szDescriptionRef.ToLower) Then
                                                    Dim dTotalCredits As Double = objRec.m_dTotalCredits
                                                    Dim iTotalDebits As Double = objRec.m_dTotalDebits
                                                    objDepositRequired = objRec
                                                    Exit For
                                                End If
                                            End If
                                        Case EngineEnums.eRefLookupType.InternalRef
                                            If (objRec.m_szInternalRef IsNot Nothing) Then
                                                If (objRec.m_szInternalRef.ToLower = szDescriptionRef.ToLower) Then
                                                    Dim dTotalCredits As Double = objRec.m_dTotalCredits
                                                    Dim iTotalDebits As Double = objRec.m_dTotalDebits
                                                    objDepositRequired = objRec
                                                    Exit For
                                                End If
                                            End If
                                        Case EngineEnums.eRefLookupType.Reference
                                            ' Records whose numeric reference is zero or less
                                            ' never match, so a reference that converts to zero
                                            ' cannot select such a record.
                                            If (objRec.m_lRef > 0) Then
                                                If (objRec.m_lRef = EposDatabase.cUtilities.StringToLong(szDescriptionRef)) Then
                                                    Dim dTotalCredits As Double = objRec.m_dTotalCredits
                                                    Dim iTotalDebits As Double = objRec.m_dTotalDebits
                                                    objDepositRequired = objRec
                                                    Exit For
                                                End If
                                            End If
                                    End Select
                                End If
                            Next
                        End If

                        ' Booking fallback: used only when no reference match was found, the
                        ' transaction carries a reservation booking reference, and the reservation
                        ' interface is of the Matrix type.
                        If (objDepositRequired Is Nothing) Then
                            If (objTrans.ResBookingRef.Length > 0) Then
                                If (m_objResInterface IsNot Nothing) Then
                                    If (m_objResInterface.InterfaceType = EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface.eMatrixReservations) Then
                                        ' The ledger record is expected to be described as "DMN-"
                                        ' plus the booking reference. For example, booking 5521 is
                                        ' looked up as "DMN-5521". This comparison is
                                        ' case-sensitive, unlike the reference lookup above.
                                        Dim szLook As String = "DMN-" + objTrans.ResBookingRef
                                        For Each objRec As SoapApis.LedgerReference.cLedgerDepositListRec In objResponseList.m_arrRecords
                                            If (objRec Is Nothing = False) Then
                                                If (objRec.m_szDescription = szLook) Then
                                                    ' Balance is credits minus debits. For example, 150
                                                    ' credits and 50 debits give 100. A balance of zero
                                                    ' or less ends the search without choosing anything.
                                                    Dim iBal As Double = objRec.m_dTotalCredits - objRec.m_dTotalDebits
                                                    If (iBal <= 0) Then
                                                        Exit For
                                                    End If
                                                    Dim eRes As frmPopupBase.eButtonSelected
                                                    ' An operator can decline the found deposit, while
                                                    ' an unattended call accepts it automatically.
                                                    ' Either way the loop stops at the first record with
                                                    ' this description.
                                                    If (bUnattended = False) Then
                                                        eRes = SafeShowMsgBox("Use Deposit", "Deposit Ref " + objRec.m_szDescription + " Found For Booking Use Amount " + FormatVal(iBal) + "?", 30, "OK", "Cancel", String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
                                                    Else
                                                        eRes = frmPopupBase.eButtonSelected.eButton1
                                                    End If
                                                    If (eRes = frmPopupBase.eButtonSelected.eButton1) Then
                                                        objDepositRequired = objRec
                                                    End If
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    End If

                    If (objDepositRequired Is Nothing) Then
                        ' For a refund made against an earlier transaction, the deposit comes from
                        ' that transaction's allowed medias. Only deposit-type entries with a
                        ' non-zero value are candidates.
                        If (objTrans.RefundFlags.m_bRefundnByTransaction = True) Then
                            Dim objValid As New ArrayList
                            For Each objRefRec As EposDatabase.cTransaction.cRefundMediaRec In objTrans.RefundFlags.AllowedMedias
                                If (objRefRec.m_eMediaType = EposDatabase.cMediaRec.eNumMediaTypes.eDeposit) AndAlso (objRefRec.m_dValue <> 0) Then
                                    objValid.Add(objRefRec)
                                End If
                            Next
                            ' With exactly one candidate, its reference is used directly and the
                            ' amount is left as passed in.
                            If (objValid.Count = 1) Then
                                Dim objRefRec As EposDatabase.cTransaction.cRefundMediaRec = objValid.Item(0)
                                objDepositRequired = New SoapApis.LedgerReference.cLedgerDepositListRec
                                objDepositRequired.m_lRef = EposDatabase.cUtilities.StringToLong(objRefRec.m_szReference)
                            ElseIf (objValid.Count > 0) Then
                                ' A refund amount arrives as a negative value, so it is negated to
                                ' compare with the stored voucher values. For example, -25.00
                                ' becomes 25.00 and matches a voucher recorded at 25.00.
                                Dim iUseRefund As Decimal = New Decimal(objResult.m_dValue * -1)
                                For Each objRefRec As EposDatabase.cTransaction.cRefundMediaRec In objValid
                                    If (objRefRec.m_dValue = iUseRefund) Then
                                        objDepositRequired = New SoapApis.LedgerReference.cLedgerDepositListRec
                                        objDepositRequired.m_lRef = EposDatabase.cUtilities.StringToLong(objRefRec.m_szReference)
                                        Exit For
                                    End If
                                Next
                                ' When no voucher value equals the refund amount, the operator
                                ' picks one from a list. Cancelling the list turns the result into
                                ' an error.
                                If (objDepositRequired Is Nothing) Then
                                    Dim objRefund As New frmListSelection
                                    objRefund.AddCol(1, "XXXXXXXXXXXXXXX", "Reference")
                                    objRefund.AddCol(2, "£XXXX.XX", "Value")
                                    objRefund.ShowHeaders = True
                                    objRefund.Title = EposDatabase.cUsrTxt.Txt("Select Voucher To Refund")
                                    For Each objRefRec As EposDatabase.cTransaction.cRefundMediaRec In objValid
                                        Dim objLvtItem As New CustomControl.RoundedListview.RoundedListViewItem
                                        objLvtItem.SetItem(1, 1, objRefRec.m_szReference)
                                        objLvtItem.SetItem(2, 1, objRefRec.m_dValue)
                                        objLvtItem.ItemData = objRefRec
                                        objRefund.AddItem(objLvtItem)
                                    Next
                                    objRefund.ShowDialog(m_ObjBaseForm)
                                    If (objRefund.DialogResult = System.Windows.Forms.DialogResult.OK) Then
                                        Dim objRefRec As EposDatabase.cTransaction.cRefundMediaRec = objRefund.SelectedItem()
                                        If (objRefRec Is Nothing = False) Then
                                            objDepositRequired = New SoapApis.LedgerReference.cLedgerDepositListRec
                                            objDepositRequired.m_lRef = EposDatabase.cUtilities.StringToLong(objRefRec.m_szReference)
                                            ' The picked voucher's value replaces the requested
                                            ' amount, negated back to a refund figure. For
                                            ' example, a 40.00 voucher sets m_dValue to -40.00.
                                            objResult.m_dValue = objRefRec.m_dValue * -1
                                        End If
                                    Else
                                        objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                    End If
                                    objRefund.Dispose()
                                    objRefund = Nothing
                                End If
                            Else
                                ' No deposit candidates on a refund-by-transaction is an error, so
                                ' the selection form below is not offered.
                                objResult.m_szText = "No Deposits Available For Refund"
                                objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                            End If
                        End If

                        ' Last fallback for an operator: if the result is still OK and nothing was
                        ' chosen, the full list is shown for a manual pick. Unattended calls get
                        ' only a message, and the empty choice becomes an error further down.
                        If (bUnattended = False) Then
                            If (objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultOK) Then
                                If (objDepositRequired Is Nothing) Then
                                    ' The form is opened in take-amount mode for the business
                                    ' date, with no printing, and is passed the refund flag.
                                    Dim objDeposit As New frmStockNetSelectLedgerDeposit(objResult.m_dValue, frmStockNetSelectLedgerDeposit.enumMode.eTakeAmount, objEcrRec.BusinessDate.Day, objEcrRec.BusinessDate.Month, objEcrRec.BusinessDate.Year, frmStockNetSelectLedgerDeposit.ePrintType.eNone, bRefund)
                                    ' After scaling, the width is widened to leave a 60-pixel
                                    ' margin whenever the gap is larger. For example, with a
                                    ' 1920-pixel working area and a 1000-pixel scaled form, the
                                    ' width becomes 1860.
                                    Dim objSiz As Size = EposDatabase.cUtilities.ScaleDimensions(objDeposit.Size, WorkingArea(), 0)
                                    If (WorkingArea.Width - objSiz.Width > 60) Then
                                        objSiz.Width = WorkingArea.Width - 60
                                    End If
                                    objDeposit.Size = objSiz
                                    If (objResponseList IsNot Nothing) Then
                                        objDeposit.InitList(objResponseList.m_arrRecords)
                                    Else
                                        objDeposit.InitList(Nothing)
                                    End If
                                    objDeposit.BringToFront()
                                    objDeposit.ShowDialog(m_ObjBaseForm)
                                    If (objDeposit.DialogResult = System.Windows.Forms.DialogResult.OK) Then
                                        ' Cancelling the form leaves objDepositRequired empty,
                                        ' which ends in the error at the bottom of this block.
                                        objDepositRequired = objDeposit.SelectedItem
                                    End If
                                    objDeposit.Dispose()
                                    objDeposit = Nothing
                                End If
                            End If
                        Else
                            If (szDescriptionRef.Length > 0) Then
                                objResult.m_szText = "No Deposits Available For Reference " + szDescriptionRef
                            Else
                                objResult.m_szText = "No Deposits Available"
                            End If
                        End If
                    End If

                    If (objDepositRequired IsNot Nothing) Then
                        ' The balance is rounded to two decimals before it bounds the amount. For
                        ' example, 100.004 credits and 30 debits give 70.00.
                        Dim iBal As Double = objDepositRequired.m_dTotalCredits - objDepositRequired.m_dTotalDebits
                        iBal = Math.Round(iBal, 2)

                        ' A zero amount means "take the balance" only when the caller asked for
                        ' the full deposit balance; otherwise it stays zero here.
                        If (objResult.m_dValue = 0) Then
                            If (bUseFullDepositBalance = True) Then
                                objResult.m_dValue = iBal
                            End If
                        End If

                        ' The amount is capped at the balance. For example, asking for 90 against
                        ' a balance of 70 takes 70. Negative refund amounts are normally below the
                        ' balance and so pass through unchanged.
                        If (iBal < objResult.m_dValue) Then
                            objResult.m_dValue = iBal
                        End If
                        ' For pre-pay media a still-zero amount is set to the whole balance.
                        If (objResult.m_dValue = 0) AndAlso (objMedia.PrePayMedia = True) Then
                            objResult.m_dValue = iBal
                        End If

                        ' An unattended, non-full, non-pre-pay use never takes more than the
                        ' transaction still owes. For example, a balance of 70 against 45 to pay
                        ' takes 45.
                        If (bUnattended = True AndAlso bUseFullDepositBalance = False AndAlso objMedia.PrePayMedia = False) Then
                            Dim objTotals As EposDatabase.cGetTotalsResult = objTrans.GetTotals(False)
                            If (objResult.m_dValue > objTotals.m_dTotalToPay) Then
                                objResult.m_dValue = objTotals.m_dTotalToPay
                            End If
                        End If

                        ' Reaching zero here means no usable balance, so nothing is posted to the
                        ' ledger.
                        If (objResult.m_dValue = 0) Then
                            objResult.m_szMsgBoxTitleText = EposDatabase.cUsrTxt.Txt("Deposit Balance")
                            objResult.m_szText = EposDatabase.cUsrTxt.Txt("No Balance Available")
                            objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                        End If

                        If (objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultOK) Then
                            ' Age rule: when the option is set above zero, a deposit may not be
                            ' used from DateFrom plus that many days onward. For example, with
                            ' DateFrom 10 June and 14 days, a business date of 24 June or later is
                            ' expired. A DateFrom in year 2000 or earlier skips the check.
                            If (EposDatabase.cGlobalOptions.GetOption.DontUseDepositsAfterXDaysOfPartyDate > 0) Then
                                If (objDepositRequired.m_dtDateFrom.Year > 2000) Then
                                    Dim dtUseBalanceUntil As Date = objDepositRequired.m_dtDateFrom.AddDays(EposDatabase.cGlobalOptions.GetOption.DontUseDepositsAfterXDaysOfPartyDate)
                                    If (objEcrRec.BusinessDate >= dtUseBalanceUntil) Then
                                        Dim szExpiredDate As String = EposDatabase.cUtilities.FormatDateString(objDepositRequired.m_dtDateFrom, True, "/")
                                        Dim bOk As Boolean = False
                                        Dim objClerkSecurity As New EposDatabase.cClerkSecurity
                                        Dim objClerkOverride As cClerkSecurityOverrideResult = Nothing
                                        ' The current clerk's security level for this ECR decides
                                        ' whether they may pass the age rule themselves.
                                        Dim objSecRec As EposDatabase.cClerkSecurityRec = objClerkSecurity.FindCache(objCurrentClerk.SecurityLevel(objEcrRec))
                                        If (objSecRec Is Nothing = False) Then
                                            ' A clerk with the override right is asked only to
                                            ' confirm when attended, and passes automatically when
                                            ' unattended.
                                            If (objSecRec.m_bOverrideDepositDayRestrictions = True) Then
                                                If (bUnattended = False) Then
                                                    If (SafeShowMsgBox("Warning", EposDatabase.cUsrTxt.Txt("Deposit " + EposDatabase.cUtilities.FormatDaysString(EposDatabase.cGlobalOptions.GetOption.DontUseDepositsAfterXDaysOfPartyDate) + " After " + szExpiredDate), 30, EposDatabase.cUsrTxt.Txt("Continue"), EposDatabase.cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1) = frmPopupBase.eButtonSelected.eButton1) Then
                                                        bOk = True
                                                    Else
                                                        bOk = False
                                                    End If
                                                Else
                                                    bOk = True
                                                End If
                                            Else
                                                If (bUnattended = False) Then
                                                    ' Without the right, an operator must obtain another
                                                    ' clerk's override. It counts only if that clerk's
                                                    ' security also carries the deposit-day override,
                                                    ' and that clerk's number is recorded on the key
                                                    ' event args.
                                                    objClerkOverride = ClerkSecurityOverride(objCurrentClerk, EposDatabase.cUsrTxt.Txt("Cannot Use Deposit " + EposDatabase.cUtilities.FormatDaysString(EposDatabase.cGlobalOptions.GetOption.DontUseDepositsAfterXDaysOfPartyDate) + " After " + szExpiredDate), bUnattended, objTrans, True)
                                                    If (objClerkOverride.m_objClerkSecurity Is Nothing = False) Then
                                                        bOk = objClerkOverride.m_objClerkSecurity.m_bOverrideDepositDayRestrictions
                                                        If (bOk = True) Then
                                                            objKeyEventArgs.SecurityClerkOverride = objClerkOverride.m_lClerkUsed
                                                        End If
                                                    Else
                                                        bOk = False
                                                    End If
                                                Else
                                                    ' Unattended calls cannot obtain an override, so an
                                                    ' expired deposit always fails here with an
                                                    ' explanatory message.
                                                    bOk = False
                                                    objResult.m_szText = EposDatabase.cUsrTxt.Txt("Cannot Use Deposit " + EposDatabase.cUtilities.FormatDaysString(EposDatabase.cGlobalOptions.GetOption.DontUseDepositsAfterXDaysOfPartyDate) + " After " + szExpiredDate)
                                                End If
                                            End If
                                        End If

                                        ' bOk starts False, so a clerk whose security record is
                                        ' not found also ends with an error.
                                        If (bOk = True) Then
                                            objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
                                        Else
                                            objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        If (objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultOK) Then
                            Dim eRes As frmPopupBase.eButtonSelected
                            If (bUnattended = False) Then
                                ' The confirmation shows the customer name only when the record
                                ' carries a positive customer number.
                                If (objDepositRequired.m_lCustomerNo > 0) Then
                                    eRes = SafeShowMsgBox("Use Deposit", "Use Deposit Of " + FormatVal(objResult.m_dValue) + " For Customer" + Chr(13) + Chr(10) + FormatCustomerName(objDepositRequired.m_lCustomerNo, objDepositRequired.m_szTitle, objDepositRequired.m_szForename, objDepositRequired.m_szSurname, String.Empty), 30, EposDatabase.cUsrTxt.Txt("OK"), EposDatabase.cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
                                Else
                                    eRes = SafeShowMsgBox("Use Deposit", "Use Deposit Of " + FormatVal(objResult.m_dValue), 30, EposDatabase.cUsrTxt.Txt("OK"), EposDatabase.cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
                                End If
                            Else
                                eRes = frmPopupBase.eButtonSelected.eButton1
                            End If


                            If (eRes = frmPopupBase.eButtonSelected.eButton1) Then
                                ' The business date is rebuilt from its day, month and year parts
                                ' before posting.
                                Dim dtBus As Date = EposDatabase.cUtilities.MakeDate(objEcrRec.BusinessDate.Day, objEcrRec.BusinessDate.Month, objEcrRec.BusinessDate.Year)
                                ' Posts a "use" entry for the final amount against the chosen
                                ' record, tagged with the clerk, the media number, the refund flag
                                ' and the optional currency.
                                Dim objResponse As SoapApis.LedgerReference.cLedgerDepositResult = objWebCommsStockNet.AddNewLedgerDeposit(dtBus.Day, _
                                                                                                    dtBus.Month, _
                                                                                                    dtBus.Year, _
                                                                                                    Date.Now.Hour, _
                                                                                                    Date.Now.Minute, _
                                                                                                    objCurrentClerk.ClerkID, _
                                                                                                    objCurrentClerk.Description, _
                                                                                                    objResult.m_dValue, _
                                                                                                    objDepositRequired, _
                                                                                                    SoapApis.LedgerReference.eLedgerDepositTakeUseType.eDEP_TUSE_USE, _
                                                                                                    iMediaNo, _
                                                                                                    bRefund, _
                                                                                                    szCurrency)
                                If (objResponse IsNot Nothing) Then
                                    ' On a service error the ledger reference and the customer
                                    ' email are still copied to the result, alongside the
                                    ' service's message.
                                    If (objResponse.m_eErrorCode <> EngineEnums.eNumRetCode.ResultOK) Then
                                        objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                        objResult.m_szText = objResponse.m_szMessage
                                        objResult.m_szTransRef = CStr(objResponse.m_lRef)
                                        objResult.m_szEmailAddress = objDepositRequired.m_szEmail
                                    Else
                                        objResult.m_lTransID = objResponse.m_lRef
                                        objResult.m_szGuestName = MakeName(objDepositRequired.m_lCustomerNo, _
                                                                           objDepositRequired.m_szTitle, objDepositRequired.m_szForename, objDepositRequired.m_szSurname)

                                        ' Packs the posting details as comma-separated text:
                                        ' ledger reference, detail ID, balance type, customer
                                        ' number. For example: "1234,56,1,789".
                                        objResult.m_szStringData1 = CStr(objResponse.m_lRef) + "," + CStr(objResponse.m_lDetID) + "," + CStr(objResponse.m_iBalType) + "," + CStr(objDepositRequired.m_lCustomerNo)
                                        objResult.m_szReference = CStr(objResponse.m_lRef)
                                        objResult.m_szEmailAddress = objDepositRequired.m_szEmail

                                    End If
                                Else
                                    ' A null posting response is reported with the request
                                    ' object's last exception text.
                                    objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                    objResult.m_szText = objWebCommsStockNet.LastException
                                End If
                            Else
                                ' Declining the confirmation is reported as an error with no
                                ' message text.
                                objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                            End If
                        End If
                    Else
                        ' Reached when no deposit was chosen by any route, including a cancelled
                        ' selection form or an unattended call that found nothing.
                        objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                    End If
                End If
                ' Disposed only after both service calls, and only on the path where the media
                ' record was found.
                objWebCommsStockNet.Dispose()
                objWebCommsStockNet = Nothing
            Else
                objResult.m_szText = EposDatabase.cUsrTxt.Txt("Media #1 Not Found", iMediaNo.ToString())
                objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
            End If
        Else
            ' Without a transaction, nothing is looked up or posted.
            objResult.m_szText = EposDatabase.cUsrTxt.NoTransaction
            objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Joins title, first name and last name with single spaces, skipping any that are null or
    ''' empty. For example, "Mrs", Nothing and "Smith" give "Mrs Smith".
    ''' </summary>
    Private Function MakeName(ByVal iCustomerNo As Long, ByVal szTitle As String, ByVal szFirstName As String, ByVal szLastName As String) As String
        Dim szName As String = String.Empty
        If ((szTitle Is Nothing) = False) AndAlso (szTitle.Length > 0) Then
            If (szName.Length > 0) Then
                szName = szName + " "
            End If
            szName = szName + szTitle
        End If
        If ((szFirstName Is Nothing) = False) AndAlso (szFirstName.Length > 0) Then
            If (szName.Length > 0) Then
                szName = szName + " "
            End If
            szName = szName + szFirstName
        End If
        If ((szLastName Is Nothing) = False) AndAlso (szLastName.Length > 0) Then
            If (szName.Length > 0) Then
                szName = szName + " "
            End If
            szName = szName + szLastName
        End If
        ' When no name part is present, a positive customer number is passed to the "Customer #1"
        ' user text. Otherwise the result is an empty string, for example when the customer number
        ' is 0.
        If (szName.Length = 0) Then
            If (iCustomerNo > 0) Then
                szName = EposDatabase.cUsrTxt.Txt("Customer #1", CStr(iCustomerNo))
            Else
                szName = ""
            End If
        End If
        Return szName
    End Function

End Class
