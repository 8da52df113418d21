' Looks up a cashless card through the cashless web service and checks that the customer exists,
' the account is enabled and not expired, and a profile with fund records is present. It then
' filters the funds by POS permission, business weekday, location, lockout rules and basket
' eligibility, building one list row per usable fund. When several funds qualify, or one fund does
' not auto-apply, the operator picks through a confirmation dialog. With a transaction present,
' the chosen fund is debited for the lesser of the requested value and what the fund may cover,
' and the service reply fills the result. The result starts as an error, and only a successful
' debit reply sets resultOK.
Option Strict On
Option Explicit On

Imports EposDatabase.cUtilities
Imports EposDatabase.cUsrTxt
Imports EposDatabase.cGlobalOptions
Imports EposComms.cECRConfig
Imports EposComms.cPrintMap
Imports EposDatabase.cWeatherData
Imports EposDatabase
Imports EposWebComms
Imports EposComms.cEJData
Imports EposComms
Imports SoapApis
Imports Newtonsoft.Json
Imports zxing
Imports zxing.common
Imports zxing.oned
Imports zxing.qrcode.decoder


Imports System.Drawing.Imaging
Imports System.Data.SqlClient
Imports Speech
Imports CustomControl.RoundedListview
Partial Public Class cEposEngine
    Inherits cEngineBase

  ''' <summary>
  ''' Returns a cMediaCardResult whose m_dValue is the amount actually debited, or the requested
  ''' dValue when no debit happens. With objTrans Nothing, funds are only listed and optionally
  ''' picked, and no debit is made, so the result stays an error.
  ''' </summary>
  Private Function ShowCashLessTotals(ByVal objThisEcr As EposDatabase.cECRRec, ByVal szCardNo As String, ByVal dValue As Double, ByRef objTrans As EposDatabase.cTransaction, ByVal bDisplayOnly As Boolean, ByVal bUnattended As Boolean) As cMediaCardResult
    Dim objResult As New cMediaCardResult

    ' Defaults hold for every early exit: error code, empty texts and the requested value. Each
    ' failing branch below only replaces the code and text.
    objResult.m_szJournalText = String.empty
    objResult.m_iRetCode = EngineEnums.eNumRetCode.resultError
    objResult.m_szText = String.empty
    objResult.m_dValue = dValue
    objResult.m_szGuestName = String.Empty
    objResult.m_szEmailAddress = String.empty

    Dim bCashLessRes As Boolean = False

    ' This request object serves only the card lookup and is disposed just before the method
    ' returns. The debit further down builds its own request object.
    Dim objReq As New cCashLessRequests(objThisEcr, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objProxyDetails)

    Dim objCardRes As CashLessReference.cGetCardDetailsResult
    ' The lookup uses the till's business date, not the clock date. A Nothing reply means the
    ' request itself failed, so the request's LastException text becomes the message. A reply
    ' flagged m_bError carries the service's own message.
    objCardRes = objReq.GetCardDetails(szCardNo, objThisEcr.BusinessDate)

    If (objCardRes Is Nothing) Then
      objResult.m_iRetCode = EngineEnums.eNumRetCode.resultError
      objResult.m_szText = objReq.LastException
    ElseIf (objCardRes.m_bError) Then
      objResult.m_iRetCode = EngineEnums.eNumRetCode.resultError
      objResult.m_szText = objCardRes.m_szError
    Else
      ' dBasketBal is the requested amount as Decimal. dBasketTotal is refreshed per fund and
      ' again for the selected fund, and stays 0 when there is no transaction.
      Dim dBasketTotal As Decimal = 0
      Dim dBasketBal As Decimal = CDec(dValue)
      Dim bAllowed As Boolean
      Dim bOnSite As Boolean = False
      ' Each nested check below has its own Else near the end of the method that sets the matching
      ' error text. The order gives customer, account enabled, expiry, profile, record array, then
      ' non-empty array.
      If (Not objCardRes.m_objCustomer Is Nothing) Then
        If (objCardRes.m_objCustomer.m_bAccountEnabled) Then
          If (Not cUtilities.Expired(objCardRes.m_objCustomer.m_iExpireDay, objCardRes.m_objCustomer.m_iExpireMonth, objCardRes.m_objCustomer.m_iExpireYear)) Then
            If (Not objCardRes.m_objCustomer.m_objCashLessProfileRec Is Nothing) Then
              If (Not objCardRes.m_objCustomer.m_objCashLessProfileRec.m_arrRecs Is Nothing) Then
                If (objCardRes.m_objCustomer.m_objCashLessProfileRec.m_arrRecs.Length > 0) Then
                  Dim aryData As New ArrayList
                  Dim lvData As RoundedListViewItem
                  ' Only funds with a fund record that is flagged m_bAllowedOnPOS are considered
                  ' further. Others are skipped silently and can lead to the "No Available Funds"
                  ' error.
                  For Each posPro As CashLessReference.cCashLessProfileDetRec In objCardRes.m_objCustomer.m_objCashLessProfileRec.m_arrRecs
                    If (Not posPro.m_objCashLessFund Is Nothing) Then
                      If (posPro.m_objCashLessFund.m_bAllowedOnPOS) Then

                        ' bAllowed is reset for each fund and keyed on the business date's
                        ' weekday. For example, a business date falling on a Saturday lets the
                        ' fund through only when m_bSat is set, whatever the wall clock says.
                        bAllowed = False
                        Select Case objThisEcr.BusinessDate.DayOfWeek
                          Case DayOfWeek.Friday
                            If (posPro.m_objCashLessFund.m_bFri) Then
                              bAllowed = True
                            End If
                          Case DayOfWeek.Monday
                            If (posPro.m_objCashLessFund.m_bMon) Then
                              bAllowed = True
                            End If
                          Case DayOfWeek.Saturday
                            If (posPro.m_objCashLessFund.m_bSat) Then
                              bAllowed = True
                            End If
                          Case DayOfWeek.Sunday
                            If (posPro.m_objCashLessFund.m_bSun) Then
                              bAllowed = True
                            End If
                          Case DayOfWeek.Thursday
                            If (posPro.m_objCashLessFund.m_bThr) Then
                              bAllowed = True
                            End If
                          Case DayOfWeek.Tuesday
                            If (posPro.m_objCashLessFund.m_bTue) Then
                              bAllowed = True
                            End If
                          Case DayOfWeek.Wednesday
                            If (posPro.m_objCashLessFund.m_bWed) Then
                              bAllowed = True
                            End If
                        End Select

                        If (bAllowed) Then
                          ' A Nothing location list means the fund is valid everywhere. Otherwise
                          ' the configured LocationCode must match one entry case-insensitively,
                          ' with Nothing entries skipped. For example, "Main" matches "MAIN".
                          bOnSite = False
                          If (Not posPro.m_objCashLessFund.m_arrAllowedLocations Is Nothing) Then
                            For Each l As String In posPro.m_objCashLessFund.m_arrAllowedLocations
                              If (Not l Is Nothing) Then
                                If (l.ToLower = cGlobalOptions.GetOption.LocationCode.ToLower) Then
                                  bOnSite = True
                                  Exit For
                                End If
                              End If
                            Next
                          Else
                            bOnSite = True
                          End If

                          If (bOnSite) Then

                            ' These are per-fund values starting at zero. In refund mode they are
                            ' never filled, so the Balance and OverDraft columns show 0 there.
                            Dim dFundBal As Decimal = 0
                            Dim dOverDraftBal As Decimal = 0
                            Dim bLockOut As Boolean = False

                            If (Not objTrans Is Nothing) Then
                              ' The basket total per fund comes from GetAllowedUseTotal for this
                              ' transaction and fund. It feeds the Basket Total column and, for
                              ' sales, decides whether the fund is offered at all.
                              dBasketTotal = Me.GetAllowedUseTotal(objTrans, posPro.m_objCashLessFund)

                              ' Refund mode lists the fund whenever its available-to-spend is zero
                              ' or more. Neither lockout rule nor the basket total is checked
                              ' here.
                              If (objTrans.RefundFlags.IsRefund) Then
                                If (posPro.m_objCashLessFund.m_dBalanceAvailableToSpend >= 0) Then
                                  ' Row columns are 1 description, 2 basket total, 3 balance, 4
                                  ' overdraft, 5 available. ItemData keeps the fund record so the
                                  ' dialog's SelectedItem can be cast back to it.
                                  lvData = New RoundedListViewItem
                                  lvData.SetItem(1, 1, posPro.m_objCashLessFund.m_szDescription)
                                  lvData.SetItem(2, 1, FormatVal(dBasketTotal))
                                  lvData.SetItem(3, 1, FormatVal(dFundBal))
                                  lvData.SetItem(4, 1, FormatVal(dOverDraftBal))
                                  lvData.SetItem(5, 1, FormatVal(posPro.m_objCashLessFund.m_dBalanceAvailableToSpend))
                                  lvData.ItemData = posPro.m_objCashLessFund
                                  aryData.Add(lvData)
                                End If
                              Else
                                ' In a sale, a fund whose allowed basket total is zero or negative
                                ' is left out entirely.
                                If (dBasketTotal > 0) Then
                                  If (Not posPro.m_objCashLessFund.m_objFundBalance Is Nothing) Then
                                    dFundBal = CDec(dFundBal + posPro.m_objCashLessFund.m_objFundBalance.m_dAvailable)
                                  End If
                                  If (Not posPro.m_objCashLessFund.m_objOverDraftBalance Is Nothing) Then
                                    dOverDraftBal = CDec(dOverDraftBal + posPro.m_objCashLessFund.m_objOverDraftBalance.m_dAvailable)
                                  End If

                                  ' Redemption cap lockout applies when a cap is set and already
                                  ' exceeded. For example, max 50 with 60 redeemed locks the fund,
                                  ' while a max of 0 means no cap.
                                  If (posPro.m_objCashLessFund.m_dMaxRedemptionValue > 0 AndAlso posPro.m_objCashLessFund.m_dTotalRedeptionValue > posPro.m_objCashLessFund.m_dMaxRedemptionValue) Then
                                    bLockOut = True
                                  End If
                                  ' Overdraft lockout applies when a limit is set and the fund
                                  ' balance is at or below minus that limit. For example, with
                                  ' limit 20, a balance of -20 locks the fund and -19.99 does not.
                                  If (posPro.m_objCashLessFund.m_dOverDraftLimit > 0 AndAlso dFundBal < 0 AndAlso dFundBal * -1 >= posPro.m_objCashLessFund.m_dOverDraftLimit) Then
                                    bLockOut = True
                                  End If
                                  If (Not bLockOut) Then
                                    lvData = New RoundedListViewItem
                                    lvData.SetItem(1, 1, posPro.m_objCashLessFund.m_szDescription)
                                    lvData.SetItem(2, 1, FormatVal(dBasketTotal))
                                    lvData.SetItem(3, 1, FormatVal(dFundBal))
                                    lvData.SetItem(4, 1, FormatVal(dOverDraftBal))
                                    lvData.SetItem(5, 1, FormatVal(posPro.m_objCashLessFund.m_dBalanceAvailableToSpend))
                                    lvData.ItemData = posPro.m_objCashLessFund
                                    aryData.Add(lvData)
                                  End If
                                End If
                              End If

                            Else
                              ' Without a transaction the same two lockout rules apply. The fund
                              ' is then listed only when available-to-spend is above zero, and the
                              ' basket total column shows 0.
                              If (Not posPro.m_objCashLessFund.m_objFundBalance Is Nothing) Then
                                dFundBal = CDec(dFundBal + posPro.m_objCashLessFund.m_objFundBalance.m_dAvailable)
                              End If
                              If (Not posPro.m_objCashLessFund.m_objOverDraftBalance Is Nothing) Then
                                dOverDraftBal = CDec(dOverDraftBal + posPro.m_objCashLessFund.m_objOverDraftBalance.m_dAvailable)
                              End If

                              If (posPro.m_objCashLessFund.m_dMaxRedemptionValue > 0 AndAlso posPro.m_objCashLessFund.m_dTotalRedeptionValue > posPro.m_objCashLessFund.m_dMaxRedemptionValue) Then
                                bLockOut = True
                              End If
                              If (posPro.m_objCashLessFund.m_dOverDraftLimit > 0 AndAlso dFundBal < 0 AndAlso dFundBal * -1 >= posPro.m_objCashLessFund.m_dOverDraftLimit) Then
                                bLockOut = True
                              End If
                              If (Not bLockOut) Then
                                If (posPro.m_objCashLessFund.m_dBalanceAvailableToSpend > 0) Then
                                  lvData = New RoundedListViewItem
                                  lvData.SetItem(1, 1, posPro.m_objCashLessFund.m_szDescription)
                                  lvData.SetItem(2, 1, FormatVal(dBasketTotal))
                                  lvData.SetItem(3, 1, FormatVal(dFundBal))
                                  lvData.SetItem(4, 1, FormatVal(dOverDraftBal))
                                  lvData.SetItem(5, 1, FormatVal(posPro.m_objCashLessFund.m_dBalanceAvailableToSpend))
                                  lvData.ItemData = posPro.m_objCashLessFund
                                  aryData.Add(lvData)
                                End If
                              End If
                            End If

                          End If 'on-site
                        End If 'allowed day
                      End If
                    End If
                  Next
                  ' An empty list covers all filter outcomes: wrong day, wrong location, locked
                  ' out, no basket share or no balance.
                  If (aryData.Count = 0) Then
                    objResult.m_iRetCode = EngineEnums.eNumRetCode.resultError
                    objResult.m_szText = cUsrTxt.Txt("No Available Funds")
                  Else
                    Dim objSel As CashLessReference.cCashLessFundRec = Nothing

                    ' With several candidates the operator must always choose, and the dialog
                    ' auto-closes after the configured timeout. Any result other than OK leaves
                    ' objSel Nothing.
                    If (aryData.Count > 1) Then
                      Dim fnewDataTotals As New FrmConfirmCashlessFund(objCardRes.m_objCustomer)
                      fnewDataTotals.AddCol(1, "XXXXXXXXXXXXXXXXXXXXXX", "Fund")
                      fnewDataTotals.AddCol(2, "XXXXX.XXZ", "Basket Total")
                      fnewDataTotals.AddCol(3, "XXXXX,XXZ", "Balance")
                      fnewDataTotals.AddCol(4, "XXXXX,XXZ", "OverDraft")
                      fnewDataTotals.AddCol(5, "XXXXX,XXZ", "Available")
                      fnewDataTotals.ShowHeaders = True
                      For Each l As RoundedListViewItem In aryData
                        fnewDataTotals.AddItem(l)
                      Next
                      fnewDataTotals.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                      fnewDataTotals.ShowDialog(m_ObjBaseForm)
                      If (fnewDataTotals.DialogResult = System.Windows.Forms.DialogResult.OK) Then
                        objSel = CType(fnewDataTotals.SelectedItem, CashLessReference.cCashLessFundRec)
                      Else
                        objSel = Nothing
                      End If
                      fnewDataTotals.Dispose()
                      fnewDataTotals = Nothing
                    Else
                      ' With one candidate, that fund is pre-selected. It is used without a dialog
                      ' only when it is flagged m_bAutoUseBalance and a transaction exists.
                      ' Otherwise the operator confirms it.
                      lvData = CType(aryData(0), RoundedListViewItem)
                      objSel = CType(lvData.ItemData, CashLessReference.cCashLessFundRec)
                      ' Confirmation for a single fund that does not auto-apply. Cancelling clears
                      ' the selection.
                      If (Not objSel.m_bAutoUseBalance) Then
                        Dim fnewData As New FrmConfirmCashlessFund(objCardRes.m_objCustomer)
                        fnewData.AddCol(1, "XXXXXXXXXXXXXXXXXXXXXX", "Description")
                        fnewData.AddCol(2, "XXXXX.XXZ", "Basket Total")
                        fnewData.AddCol(3, "XXXXX.XXZ", "Balance")
                        fnewData.AddCol(4, "XXXXX.XXZ", "OverDraft")
                        fnewData.AddCol(5, "XXXXX.XXZ", "Available")
                        fnewData.ShowHeaders = True
                        For Each l As RoundedListViewItem In aryData
                          fnewData.AddItem(l)
                        Next
                        fnewData.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                        fnewData.ShowDialog(m_ObjBaseForm)
                        If (fnewData.DialogResult = System.Windows.Forms.DialogResult.OK) Then
                          objSel = CType(fnewData.SelectedItem, CashLessReference.cCashLessFundRec)
                        Else
                          objSel = Nothing
                        End If
                        fnewData.Dispose()
                        fnewData = Nothing
                      ElseIf (objTrans Is Nothing) Then
                        Dim fnewData As New FrmConfirmCashlessFund(objCardRes.m_objCustomer)
                        fnewData.AddCol(1, "XXXXXXXXXXXXXXXXXXXXXX", "Description")
                        fnewData.AddCol(2, "XXXXX.XXZ", "Basket Total")
                        fnewData.AddCol(3, "XXXXX.XXZ", "Balance")
                        fnewData.AddCol(4, "XXXXX.XXZ", "OverDraft")
                        fnewData.AddCol(5, "XXXXX.XXZ", "Available")
                        fnewData.ShowHeaders = True
                        For Each l As RoundedListViewItem In aryData
                          fnewData.AddItem(l)
                        Next
                        fnewData.ShowDialog(m_ObjBaseForm)
                        If (fnewData.DialogResult = System.Windows.Forms.DialogResult.OK) Then
                          objSel = CType(fnewData.SelectedItem, CashLessReference.cCashLessFundRec)
                        Else
                          objSel = Nothing
                        End If
                        fnewData.Dispose()
                        fnewData = Nothing
                      End If
                    End If
                    ' Only a transaction leads to a debit. With no fund selected, for example
                    ' after a cancelled dialog, the result is an error with empty text.
                    If (Not objTrans Is Nothing) Then
                      If (Not objSel Is Nothing) Then

                        Dim dAvailable As Decimal = CDec(objSel.m_dBalanceAvailableToSpend)
                        ' The basket total is recomputed for the selected fund, because
                        ' dBasketTotal still holds the value from the last fund visited in the
                        ' loop.
                        dBasketTotal = Me.GetAllowedUseTotal(objTrans, objSel)

                        ' dAvailable becomes the smaller of the fund's spendable balance and its
                        ' allowed basket share. For example, balance 30 with basket share 25 gives
                        ' 25.
                        If (dAvailable > dBasketTotal) Then
                          dAvailable = dBasketTotal
                        End If


                        ' If the requested amount exceeds dAvailable, only a partial redemption is
                        ' possible. For example, request 40 against 25 prompts "Redeem 25.00",
                        ' while request 20 falls to the Else branch and debits 20 in full.
                        If (dBasketBal > dAvailable) Then
                          Dim szRedeem As String = String.empty
                          ' When nothing is available, szRedeem stays empty, so the popup's second
                          ' button has no caption.
                          If (dAvailable <> 0) Then
                            szRedeem = cUsrTxt.Txt("Redeem") & " " & FormatVal(dAvailable)
                          End If
                          ' Attended tills get a popup. When dAvailable is zero or less, only an
                          ' OK button is offered, so the partial path cannot be taken. Unattended
                          ' tills fail straight away without prompting.
                          If (Not bUnattended) Then
                            Dim eRes As frmPopupBase.eButtonSelected
                            If (dAvailable <= 0) Then
                              eRes = SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("No Balance Available"), 30, cUsrTxt.Txt("OK"), String.empty, String.empty, String.empty, frmPopupBase.eButtonSelected.eButton1)
                            Else
                              eRes = SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("You Can Only Redeem Upto #1", FormatVal(dAvailable)), 30, cUsrTxt.Txt("Cancel"), szRedeem, String.empty, String.empty, frmPopupBase.eButtonSelected.eButton1)
                            End If
                            ' Only the second button, "Redeem", accepts the partial amount by
                            ' lowering m_dValue to dAvailable. Any other button leaves an error
                            ' with empty text.
                            If (eRes = frmPopupBase.eButtonSelected.eButton2) Then
                              objResult.m_dValue = CDbl(dAvailable)
                              bCashLessRes = True
                            Else
                              objResult.m_szText = String.empty
                              objResult.m_iRetCode = EngineEnums.eNumRetCode.resultError
                            End If
                          Else
                            objResult.m_szText = "Insufficent Funds"
                            objResult.m_iRetCode = EngineEnums.eNumRetCode.resultError
                          End If
                        Else
                          bCashLessRes = True
                          objResult.m_dValue = CDbl(dBasketBal)
                        End If
                        ' Past this point m_dValue holds the amount to debit: the full request or
                        ' the capped partial amount.
                        If (bCashLessRes) Then

                          Dim szLinkedReference As String = String.Empty
                          ' A fresh GUID identifies this debit. It is sent to the service and also
                          ' written into m_szStringData1.
                          Dim sztransguid As String = System.Guid.NewGuid.ToString
                          ' The linked reference comes from a sales line in group 18 that has no
                          ' link yet and belongs to this customer. The loop does not stop early,
                          ' so the last matching line wins. It stays empty when none matches.
                          Dim aryItems As ArrayList = objTrans.GetLineItems(EposDatabase.cTransItem.eLineTypes.salesItem)
                          If (aryItems.Count > 0) Then
                            For Each objLine As EposDatabase.cTransItem In aryItems
                              If (objLine.SalesGroup = 18) AndAlso (objLine.LinkedReference.Length = 0) AndAlso (objCardRes.m_objCustomer.m_lCustomer = objLine.CustomerNo) Then
                                szLinkedReference = objLine.Reference
                              End If
                            Next
                          End If


                          Dim objCashLessReqCredit As cCashLessRequests
                          ' A separate request object is built for the debit and disposed right
                          ' after the call, whatever the outcome.
                          objCashLessReqCredit = New cCashLessRequests(objThisEcr, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objProxyDetails)

                          Dim objFundRes As CashLessReference.cCreditDebitFundResult
                          ' The debit is posted as a sale from POS using the business date's day,
                          ' month and year with the current wall-clock hour and minute. It is
                          ' booked for the customer and sub-customer, and the amount is
                          ' objResult.m_dValue.
                          objFundRes = objCashLessReqCredit.CreditDebitFund(sztransguid, objSel.m_iFundNo, objThisEcr.BusinessDate.Day, objThisEcr.BusinessDate.Month, objThisEcr.BusinessDate.Year, Date.Now.Hour, Date.Now.Minute, objCardRes.m_objCustomer.m_lCustomer, objCardRes.m_objCustomer.m_lSubCustomerNo, CashLessReference.enumTransType.enumSale, CashLessReference.enumTransSource.enumPOS, 0, objResult.m_dValue, 0, szLinkedReference)
                          ' A Nothing reply means the call failed, so the credit request's
                          ' LastException is reported. An m_bError reply reports the service's
                          ' text. Only the remaining case is a success.
                          If (Not objFundRes Is Nothing) Then
                            If (objFundRes.m_bError) Then
                              objResult.m_iRetCode = EngineEnums.eNumRetCode.resultError
                              objResult.m_szText = objFundRes.m_szError
                            Else
                              objResult.m_iRetCode = EngineEnums.eNumRetCode.resultOK
                              ' The guest name is formatted from forename and surname with an
                              ' empty first argument.
                              objResult.m_szGuestName = cUtilities.FormatName(String.Empty, objCardRes.m_objCustomer.m_szForeName, objCardRes.m_objCustomer.m_szSurName)

                              objResult.m_szCardRedeemedOn = szCardNo
                              ' The comma-joined record holds fund number, customer, sub-customer,
                              ' transaction GUID, balance before, balance after and description.
                              ' The two balances use the invariant culture, so the decimal
                              ' separator is always a point. The description comes last and is not
                              ' escaped.
                              objResult.m_szStringData1 = objFundRes.m_iFundNo & "," & objCardRes.m_objCustomer.m_lCustomer & "," & objCardRes.m_objCustomer.m_lSubCustomerNo & "," & sztransguid & "," & objSel.m_dBalanceAvailableToSpend.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & objFundRes.m_objNewBalance.m_dAvailable.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & objSel.m_szDescription
                              ' The reference is the transaction GUID returned by the service,
                              ' while sztransguid appears only in m_szStringData1.
                              objResult.m_szReference = objFundRes.m_szTransGUID
                              objResult.m_szLinkedReference = szLinkedReference
                              objResult.m_lCustomerNo = objCardRes.m_objCustomer.m_lCustomer
                              ' The expiry date is filled only when the year is above 1900 and
                              ' month and day are positive. Otherwise m_dtExpireDate keeps its
                              ' default.
                              If (objCardRes.m_objCustomer.m_iExpireYear > 1900) AndAlso (objCardRes.m_objCustomer.m_iExpireMonth > 0) AndAlso (objCardRes.m_objCustomer.m_iExpireDay > 0) Then
                                objResult.m_dtExpireDate = cUtilities.MakeDate(objCardRes.m_objCustomer.m_iExpireDay, objCardRes.m_objCustomer.m_iExpireMonth, objCardRes.m_objCustomer.m_iExpireYear)
                              End If
                            End If
                          Else
                            objResult.m_iRetCode = EngineEnums.eNumRetCode.resultError
                            objResult.m_szText = objCashLessReqCredit.LastException
                          End If
                          objCashLessReqCredit.Dispose()
                          objCashLessReqCredit = Nothing
                        End If

                      Else
                        objResult.m_iRetCode = EngineEnums.eNumRetCode.resultError
                      End If
                    End If
                  End If
                Else
                  ' An empty record array and a missing array both give the same "No Cashless
                  ' Profile Records" message.
                  objResult.m_iRetCode = EngineEnums.eNumRetCode.resultError
                  objResult.m_szText = cUsrTxt.Txt("No Cashless Profile Records")
                End If
              Else
                objResult.m_iRetCode = EngineEnums.eNumRetCode.resultError
                objResult.m_szText = cUsrTxt.Txt("No Cashless Profile Records")
              End If
            Else
              objResult.m_iRetCode = EngineEnums.eNumRetCode.resultError
              objResult.m_szText = cUsrTxt.Txt("No Profile")
            End If
          Else
            objResult.m_iRetCode = EngineEnums.eNumRetCode.resultError
            ' The message embeds the expiry date, formatted from the same day, month and year
            ' fields that Expired tested.
            objResult.m_szText = cUsrTxt.Txt("Card Expired On #1", cUtilities.FormatDate(objCardRes.m_objCustomer.m_iExpireDay, objCardRes.m_objCustomer.m_iExpireMonth, objCardRes.m_objCustomer.m_iExpireYear))
          End If
        Else
          objResult.m_iRetCode = EngineEnums.eNumRetCode.resultError
          objResult.m_szText = cUsrTxt.Txt("Account Disabled")
        End If
      Else
        objResult.m_iRetCode = EngineEnums.eNumRetCode.resultError
        objResult.m_szText = cUsrTxt.Txt("No Customer")
      End If
    End If
    ' The lookup request is released on every normal path, after all branches have finished using
    ' objCardRes.
    objReq.Dispose()

    Return objResult
  End Function


End Class
