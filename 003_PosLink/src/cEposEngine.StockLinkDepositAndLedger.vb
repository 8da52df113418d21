' Handles several sale-time checks and external lookups for the engine: rejecting zero-priced
' items, warning when drawer media balances reach their lift threshold, choosing an EFT device,
' charging a tender against a stock-link customer deposit or ledger account, and building a
' customer display name. Each routine reports its outcome through a result object
' (KEYRETURN_STRUCT, cGetDeviceDetailsResult or cMediaCardResult) that carries a return code and
' localized text. Dialogs are shown modally over m_ObjBaseForm. Terminal-specific settings come
' from gblOptions.cThisECR. The stock-link routines first open the database connection as a probe
' and close it again before any dialog is shown.
Imports EposDatabase
Imports PosLink.EngineEnums
Imports CustomControl

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Rejects a zero price only when the item neither allows zero-price sales nor is a
    ''' manual-message item. Outside a condiment sequence the check always applies; inside one it
    ''' applies only when the global eNoZeroPricedModifiersAllowed flag is set. On rejection,
    ''' objRetValue (ByRef) gets the item description, the reason and the price level used, plus
    ''' ResultError. Otherwise objRetValue is left as the caller passed it.
    ''' </summary>
    Private Sub CheckZeroPriceFlag(ByVal dPluPrice As Double, ByVal iPriceLevelUsed As Integer, ByVal objTrans As cTransaction, ByVal objPluRec As cPluRec, ByVal objJournal As CustomControl.CustomJournal, ByRef objRetValue As KEYRETURN_STRUCT, ByVal bUnattended As Boolean)
        ' An empty MainPluKey means no condiment is active, so this is a normal item sale.
        If objTrans.ActiveCondiment.MainPluKey = String.Empty Then
            If (dPluPrice = 0) And (objPluRec.m_bAllowZeroPriceSale = False) AndAlso Not objPluRec.m_bManualMessage Then
                'Return the keyreturn structure
                objRetValue.szText = objPluRec.DescriptionWithNumber & vbNewLine & cUsrTxt.Txt("Zero Price Not Allowed") & vbNewLine & cUsrTxt.Txt("Price Level #1", iPriceLevelUsed)
                objRetValue.iRetCode = eNumRetCode.ResultError
                ' After a rejection, a modifier above 1 is reset, and the keyboard price display
                ' is refreshed for the current price level and the reset modifier. This keeps the
                ' keys from showing the modifier's prices after the failed sale.
                If objTrans.CurrentModifier.ModifierNo > 1 Then
                    objTrans.ResetModifier(objJournal)
                    SetKeyboardDisplayPrice(m_objMainKeyboard, ThisPriceLevel(objTrans, gblOptions.cThisECR), objTrans.CurrentModifier.ModifierNo, objTrans, bUnattended)
                End If
            End If
        Else
            ' Condiment and modifier items may be sold at zero unless this global option forbids
            ' it. When it is set, the same test and reset as for a normal item apply.
            If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eNoZeroPricedModifiersAllowed) Then
                If (dPluPrice = 0) And (objPluRec.m_bAllowZeroPriceSale = False) AndAlso Not objPluRec.m_bManualMessage Then
                    'Return the keyreturn structure
                    objRetValue.szText = objPluRec.DescriptionWithNumber & vbNewLine & cUsrTxt.Txt("Zero Price Not Allowed") & vbNewLine & cUsrTxt.Txt("Price Level #1", iPriceLevelUsed)
                    objRetValue.iRetCode = eNumRetCode.ResultError
                    If objTrans.CurrentModifier.ModifierNo > 1 Then
                        objTrans.ResetModifier(objJournal)
                        SetKeyboardDisplayPrice(m_objMainKeyboard, ThisPriceLevel(objTrans, gblOptions.cThisECR), objTrans.CurrentModifier.ModifierNo, objTrans, bUnattended)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Compares each media's net drawer value with its configured lift value and lists those that
    ''' have reached it. The check is skipped entirely on a manager POS and when the media settings
    ''' report that no cash-lift check is required. For example, a media with balance 500 and
    ''' cash-in 100 nets 400, so a lift value of 300 triggers a warning. Each media warns at most
    ''' once every two minutes.
    ''' </summary>
    Private Sub CheckCashLiftWarning(ByVal bunattended As Boolean)

        If gblOptions.cThisECR.PosMode <> cECRRec.eNumPosMode.ManagerPos Then
            Dim objTotals As New cReportTotals
            Dim objMedia As New cMedia
            ' Keyed by media number (the report's ReportOffset). Both report passes add into the
            ' same cReportTotalsRec, so each media ends with balance minus cash-in.
            Dim dictTransTotals As New Hashtable
            Dim arLiftsRequired As New ArrayList

            If objMedia.CashLiftCheckRequired Then
                If objTotals.FindSales(cReportTotals.eNumReports.MediaBalanceValueWithoutCashlessTips, -1, -1, -1) Then
                    Do While objTotals.EOF = False
                        Dim lMediaNo As Long = objTotals.Fields("ReportOffset")
                        Dim objTransTotalRec As cReportTotalsRec
                        If dictTransTotals.ContainsKey(lMediaNo) Then
                            objTransTotalRec = CType(dictTransTotals(lMediaNo), cReportTotalsRec)
                        Else
                            objTransTotalRec = New cReportTotalsRec
                            dictTransTotals.Add(lMediaNo, objTransTotalRec)
                        End If
                        objTransTotalRec.ReportOffset = lMediaNo
                        ' The first pass adds the RepValueL1 balance value of every row for this
                        ' media.
                        objTransTotalRec.RepValue = objTransTotalRec.RepValue + objTotals.DoubleValue("RepValueL1")
                        objTotals.MoveNext()
                    Loop
                End If
                ' The recordset is closed before objTotals is reused for the cash-in query.
                objTotals.Close()
                If objTotals.FindSales(cReportTotals.eNumReports.MediaCashIn, -1, -1, -1) Then
                    Do While objTotals.EOF = False
                        Dim lMediaNo As Long = objTotals.Fields("ReportOffset")
                        Dim objTransTotalRec As cReportTotalsRec
                        If dictTransTotals.ContainsKey(lMediaNo) Then
                            objTransTotalRec = CType(dictTransTotals(lMediaNo), cReportTotalsRec)
                        Else
                            objTransTotalRec = New cReportTotalsRec
                            dictTransTotals.Add(lMediaNo, objTransTotalRec)
                        End If
                        objTransTotalRec.ReportOffset = lMediaNo
                        ' The second pass subtracts the cash-in amounts, so the value compared
                        ' against the lift threshold excludes money put into the drawer.
                        objTransTotalRec.RepValue = objTransTotalRec.RepValue - objTotals.DoubleValue("RepValueL1")
                        objTotals.MoveNext()
                    Loop
                End If
                objTotals.Close()
                'Now check for any amounts that need lifts
                Dim objCache As Hashtable = objMedia.GetCache
                If objCache IsNot Nothing Then
                    Dim objEnumerator As IDictionaryEnumerator = objCache.GetEnumerator
                    While objEnumerator.MoveNext
                        Dim objItem As System.Collections.DictionaryEntry = CType(objEnumerator.Current, DictionaryEntry)
                        Dim objMediaRec As cMediaRec = CType(objItem.Value, cMediaRec)
                        If objMediaRec IsNot Nothing Then
                            ' Media with a lift value of zero or less are never checked. Media
                            ' with no report rows are skipped by the next test.
                            If objMediaRec.m_dDrawerLiftValue > 0 Then
                                If dictTransTotals.ContainsKey(objMediaRec.m_lMediaNo) Then
                                    Dim objTransTotalRec As cReportTotalsRec = CType(dictTransTotals(objMediaRec.m_lMediaNo), cReportTotalsRec)
                                    If objTransTotalRec.RepValue >= objMediaRec.m_dDrawerLiftValue Then
                                        ' The warning is throttled to once per two minutes per
                                        ' media. The timestamp is written onto the record held in
                                        ' the media cache before any message is shown.
                                        If objMediaRec.m_dtLastCashLiftWaring.AddMinutes(2) < Date.Now Then
                                            objMediaRec.m_dtLastCashLiftWaring = Date.Now
                                            arLiftsRequired.Add(objMediaRec)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                End If
                ' The heading is added once, before the first media description, with one
                ' description per line after it. An empty message means no lift is due.
                Dim szMessage As String = String.Empty
                For Each objMedRec As cMediaRec In arLiftsRequired
                    If szMessage.Length = 0 Then
                        szMessage = cUsrTxt.Txt("Cash Lift Required For Media") & vbNewLine
                    End If
                    szMessage = szMessage & objMedRec.Description & vbNewLine
                Next
                If szMessage.Length > 0 Then
                    ' In unattended mode no prompt appears, but the throttle timestamps have still
                    ' been set for the listed media.
                    If Not bUnattended Then
                        SafeShowMsgBox(cUsrTxt.Txt("Cash Lift"), szMessage, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Finds EFT devices of the given system and mode. With none found, the result has no device
    ''' and no cancel flag. With exactly one, it is picked without asking. With several, the user
    ''' picks one from a list. Cancelling the list sets m_bCancel and leaves the device as Nothing.
    ''' </summary>
    Private Function GetDeviceDetails(ByVal eEFTTYpe As cEFTDevices.eEFTSystem, ByVal eftMode As cEFTDevices.eEftMode) As cGetDeviceDetailsResult

        Dim objGetDetailsResult As New cGetDeviceDetailsResult

        Dim objAllDevices As ArrayList = New cEFTDevices().FindDevices(eEFTTYpe, eftMode)

        If objAllDevices.Count > 0 Then
            If objAllDevices.Count = 1 Then
                objGetDetailsResult.m_objSelectedDevice = CType(objAllDevices(0), cEFTDeviceRec)
            ElseIf objAllDevices.Count > 1 Then
                Dim frmList As New frmListSelection
                frmList.AddCol(1, "XXXXX", "EFT Device")
                frmList.AddCol(2, "XXXXXXXXXXXXXXXXXXXXXXX", "Description")
                frmList.ShowHeaders = True
                frmList.Title = cUsrTxt.Txt("Select EFT Device")
                For Each objDevices As cEFTDeviceRec In objAllDevices
                    Dim objListItem As New RoundedListview.RoundedListViewItem
                    With objListItem
                        .SetItem(1, 1, objDevices.m_EFTNo)
                        .SetItem(2, 1, objDevices.Description)
                        ' The device record is stored as the item's data, and it is cast back to
                        ' cEFTDeviceRec from SelectedItem once the dialog closes with OK.
                        .ItemData = objDevices
                        frmList.AddItem(objListItem)
                    End With
                Next
                frmList.ShowDialog(m_ObjBaseForm)
                If frmList.DialogResult = Windows.Forms.DialogResult.OK Then
                    objGetDetailsResult.m_objSelectedDevice = CType(frmList.SelectedItem, cEFTDeviceRec)
                Else
                    objGetDetailsResult.m_bCancel = True
                End If
                ' The form is disposed whichever way the dialog closed.
                frmList.Dispose()
                frmList = Nothing
            End If
        End If

        Return objGetDetailsResult

    End Function

    ''' <summary>
    ''' Picks the EFT device for a payment in stages. Media flagged NoEftDeviceSelection take the
    ''' terminal's default device, or else the first device. Otherwise, a single selectable device
    ''' is used directly, and several are offered in an enquiry dialog unless bUseDefaultEcrIfMany
    ''' is set. Anything still unresolved falls back to the default device, or to the only device
    ''' when no default is configured. Cancelling the dialog ends with m_bCancel set and no device.
    ''' </summary>
    Private Function GetDeviceDetails(ByVal objThisEcr As cECRRec, ByVal bUseDefaultEcrIfMany As Boolean, Optional ByVal objMediaRec As cMediaRec = Nothing) As cGetDeviceDetailsResult
        Dim objDevices As New cEFTDevices
        Dim objGetDetailsResult As New cGetDeviceDetailsResult
        ' The filter counts a device if it is not flagged DontShowInDeviceSelection, or if its
        ' mode is not stand-alone. The hidden flag therefore excludes only stand-alone devices.
        Dim iDevices As Long = objDevices.GetRecordCount("(DontShowInDeviceSelection<>1 or DontShowInDeviceSelection is NULL) or (EFTMode<>" & cEFTDevices.eEftMode.eStandAlone & ")")
        If objMediaRec IsNot Nothing AndAlso objMediaRec.NoEftDeviceSelection = True Then
            ' Media that skip device selection return here without any dialog. If neither the
            ' default nor a first device is found, the result has no device and no cancel flag.
            If gblOptions.cThisECR.m_lDefaultEFTDeviceNo > 0 Then
                objGetDetailsResult.m_objSelectedDevice = objDevices.FindDevice(gblOptions.cThisECR.m_lDefaultEFTDeviceNo)
            End If
            If objGetDetailsResult.m_objSelectedDevice Is Nothing Then
                objGetDetailsResult.m_objSelectedDevice = objDevices.FindFirstDevice(True)
            End If
            Return objGetDetailsResult
        End If

        If objGetDetailsResult.m_objSelectedDevice Is Nothing Then
            If iDevices = 1 Then
                objGetDetailsResult.m_objSelectedDevice = objDevices.FindFirstDevice(True)
            ElseIf iDevices > 1 And Not bUseDefaultEcrIfMany Then
                Dim objDeviceSelection As frmEnquiry = New frmEnquiry(frmEnquiry.eEnquiryType.eEFTDeviceSelection, gblOptions.cThisECR, -1, -1, False, False, Nothing)
                ' If the enquiry lists no records, nothing is shown and the cancel flag stays
                ' clear, so the fallback still runs.
                If objDeviceSelection.RecordCount > 0 Then
                    objDeviceSelection.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                    objDeviceSelection.ShowDialog(m_ObjBaseForm)
                    If objDeviceSelection.DialogResult = Windows.Forms.DialogResult.OK Then
                        'Return devices
                        objGetDetailsResult.m_objSelectedDevice = objDevices.FindDevice(objDeviceSelection.SelectedOffset)
                    Else
                        objGetDetailsResult.m_bCancel = True
                    End If
                End If
                objDeviceSelection.Dispose()
                objDeviceSelection = Nothing
            End If
        End If

        ' A cancelled selection skips the fallback, so the caller sees m_bCancel with no device.
        If objGetDetailsResult.m_bCancel = False Then
            If objGetDetailsResult.m_objSelectedDevice Is Nothing Then
                If gblOptions.cThisECR.m_lDefaultEFTDeviceNo > 0 Then
                    objGetDetailsResult.m_objSelectedDevice = objDevices.FindDevice(gblOptions.cThisECR.m_lDefaultEFTDeviceNo)
                Else
                    ' This count uses no filter, so hidden devices are included. For example, two
                    ' devices with no default configured yield no device, even if one of them is
                    ' hidden.
                    iDevices = objDevices.GetRecordCount(String.Empty)
                    If iDevices = 1 Then
                        objGetDetailsResult.m_objSelectedDevice = objDevices.FindFirstDevice(False)
                    End If
                End If
            End If
        End If
        Return objGetDetailsResult
    End Function

    ''' <summary>
    ''' Pays an amount from a stock-link customer's deposit balance. The connection is opened only
    ''' to check that the database is reachable, and it is closed again either way. A customer is
    ''' then chosen in a dialog scaled to the working area, and useDeposit takes the amount. On
    ''' success, m_dValue is replaced by the value the deposit actually used. A cancelled dialog
    ''' gives ResultError with empty text.
    ''' </summary>
    Private Function HandleStockLinkDeposit(ByVal dValue As Double) As cMediaCardResult
        Dim result As New cMediaCardResult
        result.m_szText = String.Empty
        result.m_iRetCode = eNumRetCode.ResultOK
        result.m_szEmailAddress = String.Empty
        result.m_szReference = String.Empty
        result.m_dValue = dValue
        result.m_szGuestName = String.Empty
        Dim objStockLink As New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
        ' A failed probe keeps the error text from the recordset and skips the dialog entirely.
        If Not objStockLink.OpenConnection(2) Then
            result.m_szText = objStockLink.GetLastError
            result.m_iRetCode = eNumRetCode.ResultError
        End If
        cStockLinkRecordSet.CloseConnection()
        ' Compared against zero rather than the enum. Only a probe failure has changed the code
        ' from ResultOK at this point.
        If result.m_iRetCode = 0 Then
            Dim frmSelectCustomer As New frmSelectCustomerWithBalance(cGlobalOptions.GetOption.StockLinkLocationCode, result.m_dValue, GetCurrentSession)
            Dim szNewSize As Size = cUtilities.ScaleDimensions(frmSelectCustomer.Size, WorkingArea(), 150)
            frmSelectCustomer.Size = szNewSize
            frmSelectCustomer.ShowDialog(m_ObjBaseForm)
            If frmSelectCustomer.DialogResult = Windows.Forms.DialogResult.OK Then
                Dim objRetResult As frmSelectCustomerWithBalance.UsedDepsoit_Result = frmSelectCustomer.useDeposit(result.m_dValue)
                Select Case objRetResult.eResult
                    Case frmSelectCustomerWithBalance.eUsedResult.eDataBaseUpdateError
                        result.m_iRetCode = eNumRetCode.ResultError
                        result.m_szText = cUsrTxt.Txt("Database Update Error")
                    Case frmSelectCustomerWithBalance.eUsedResult.eInsufficentFunds
                        result.m_iRetCode = eNumRetCode.ResultError
                        result.m_szText = cUsrTxt.Txt("Insufficient Funds")
                    Case frmSelectCustomerWithBalance.eUsedResult.eNoSelectedCustomer
                        result.m_iRetCode = eNumRetCode.ResultError
                        result.m_szText = cUsrTxt.Txt("No Customer Selected")
                    Case frmSelectCustomerWithBalance.eUsedResult.eNOError
                        result.m_iRetCode = eNumRetCode.ResultOK
                        result.m_dValue = objRetResult.dValueUsed
                    ' Any other use result becomes an error with no message text.
                    Case Else
                        result.m_iRetCode = eNumRetCode.ResultError
                End Select
            Else
                result.m_iRetCode = eNumRetCode.ResultError
                result.m_szText = String.Empty
            End If

            frmSelectCustomer.Dispose()
            frmSelectCustomer = Nothing
        End If
        Return result
    End Function

    ''' <summary>
    ''' Charges an amount to a stock-link customer ledger and mirrors the new total into the
    ''' Balances table. The loop repeats the customer search until a ledger is chosen and processed,
    ''' or the search itself is cancelled. Closing the ledger dialog without OK, or getting no
    ''' selected customer, starts a new search. Failures are reported in the result with the
    ''' database error appended.
    ''' </summary>
    Private Function HandleStockLinkLedger(ByVal dValue As Double, ByRef objCurrentClerk As cClerkRec) As cMediaCardResult
        Dim result As New cMediaCardResult
        result.m_szText = String.Empty
        result.m_iRetCode = eNumRetCode.ResultOK
        result.m_dValue = dValue
        result.m_szJournalText = String.Empty
        Dim objStockLink As New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
        ' Unlike the deposit path, a failed probe returns at once, with a generic message when the
        ' recordset gives none.
        If Not objStockLink.OpenConnection(1) Then
            result.m_iRetCode = eNumRetCode.ResultError
            If objStockLink.GetLastError.Length > 0 Then
                result.m_szText = objStockLink.GetLastError
            Else
                result.m_szText = cUsrTxt.Txt("Cannot Open DataBase Connection")
            End If
            Return result
        End If
        cStockLinkRecordSet.CloseConnection()
        Dim bFinished As Boolean = False
        Do Until bFinished
            Dim frmCustomerSearch As New frmCustomerSearch(cGlobalOptions.GetOption.StockLinkLocationCode)
            frmCustomerSearch.ShowDialog(m_ObjBaseForm)
            If frmCustomerSearch.DialogResult = Windows.Forms.DialogResult.OK Then
                Dim objSelCustomer As cCustomerInfo = frmCustomerSearch.SelectedCustomer
                If Not (objSelCustomer Is Nothing) Then
                    Dim frmSelectLedger As New frmSelectLedger(objSelCustomer, cGlobalOptions.GetOption.StockLinkLocationCode, dValue)
                    frmSelectLedger.ShowDialog(m_ObjBaseForm)
                    If frmSelectLedger.DialogResult = Windows.Forms.DialogResult.OK Then
                        'Process Customer Ledger
                        Dim objLedgerDetails As frmEnterLedgerDetails.cLedgerDetails = frmSelectLedger.SelectedLedger
                        'First of all check if this sale is a follow on sale ...
                        'Open the ledger table and find the best entry ....
                        Dim objDb As New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
                        Dim lInvoice As Long = objLedgerDetails.m_lBillRef
                        Dim dOLD As Double = 0
                        ' A bill reference below 1 means none was entered, so the next control
                        ' reference is taken. An existing ledger row's BillRef then overrides it.
                        If lInvoice < 1 Then
                            lInvoice = objDb.NextControlRef(cStockLinkRecordSet.enumControlType.eBillRef)
                        End If

                        ' A ledger ID matching no row creates a new open ledger entry (type L, not
                        ' complete, editable) from the entered contact and card details.
                        If objDb.Open("Select * From Ledger where id = " & objLedgerDetails.m_lLedgerID) Then
                            If Not objDb.EOF Then
                                objDb.Edit()
                                lInvoice = objDb.Fields("BillRef")
                            Else
                                objDb.AddNew()
                                objDb.SetFields("Location", objSelCustomer.m_szLocation)
                                objDb.SetFields("EntryDate", objLedgerDetails.DateTaken)
                                objDb.SetFields("Type", "L")
                                objDb.SetFields("CreatedBy", objCurrentClerk.Description)
                                objDb.SetFields("Complete", 0)
                                objDb.SetFields("Editable", 1)
                                objDb.SetFields("CustomerCode", objSelCustomer.m_lCustomerNo)
                                objDb.SetFields("ContactName", objLedgerDetails.m_szContactName)
                                objDb.SetFields("ContactNum", objLedgerDetails.m_szContactPhone)
                                objDb.SetFields("ContactEMail", objLedgerDetails.m_szContactEmail)
                                objDb.SetFields("ContactFax", objLedgerDetails.m_szContactFax)
                                objDb.SetFields("CreditCardNum", objLedgerDetails.m_szCreditCardNo)
                                objDb.SetFields("ExpiryDate", objLedgerDetails.m_szExpireDate)
                                objDb.SetFields("ValidFromDate", objLedgerDetails.m_szStartDate)
                                objDb.SetFields("NumberInParty", 0)
                                objDb.SetFields("issueNum", objLedgerDetails.m_iIssueNo)
                                objDb.SetFields("BillOutStanding", 0)
                                objDb.SetFields("BillRef", lInvoice)
                                objDb.SetFields("PayMethod", 0)
                                objDb.SetFields("WCDate", objLedgerDetails.WCDate)

                            End If
                            ' The charge is added to the stored bill total. For example, a total
                            ' of 40 plus a value of 15 writes 55.
                            dOLD = objDb.Fields("BillTotal")
                            dOLD = dOLD + dValue
                            objDb.SetFields("BillTotal", dOLD)

                            If Not objDb.Update() Then
                                result.m_iRetCode = eNumRetCode.ResultError
                                result.m_szText = cUsrTxt.Txt("Failed To Update Ledger Table") & vbNewLine & objDb.GetLastError
                            End If
                        Else
                            result.m_iRetCode = eNumRetCode.ResultError
                            result.m_szText = cUsrTxt.Txt("Cannot Open Ledger Table") & vbNewLine & objDb.GetLastError
                        End If
                        ' The same recordset object is closed here and then reused for the
                        ' Balances query.
                        objDb.Close()
                        If result.m_iRetCode = 0 Then
                            'update balances table
                            If objDb.Open("Select * From Balances where Location='" & Replace(objSelCustomer.m_szLocation, "'", "''") & "' AND CustCode=" & objSelCustomer.m_lCustomerNo & " AND Invoice=" & lInvoice & " AND LedgerType='L' AND BalanceType='-'") Then
                                If objDb.EOF Then
                                    objDb.AddNew()
                                    objDb.SetFields("Location", objSelCustomer.m_szLocation)
                                    objDb.SetFields("Invoice", lInvoice)
                                    objDb.SetFields("CustCode", objSelCustomer.m_lCustomerNo)
                                    objDb.SetFields("LedgerType", "L")
                                    objDb.SetFields("BalanceType", "-")
                                Else
                                    objDb.Edit()
                                End If
                                ' Amount receives the new ledger total, not just this charge: 55
                                ' in the example above.
                                objDb.SetFields("Amount", dOLD)
                                ' The balance date is formatted with a "/" separator from the date
                                ' entered in the ledger details.
                                objDb.SetFields("BalDate", cUtilities.FormatDateString(objLedgerDetails.DateTaken, False, "/"))
                                objDb.SetFields("PaymentType", 0)
                                If Not objDb.Update() Then
                                    result.m_iRetCode = eNumRetCode.ResultError
                                    result.m_szText = cUsrTxt.Txt("Failed To Update Balances Table") & vbNewLine & objDb.GetLastError
                                End If
                            Else
                                result.m_iRetCode = eNumRetCode.ResultError
                                result.m_szText = cUsrTxt.Txt("Cannot Open Balances Table") & " " & vbNewLine & objDb.GetLastError
                            End If
                            objDb.Close()
                        End If
                        ' The search loop ends after any ledger attempt, successful or not, and
                        ' the result carries any error.
                        bFinished = True
                    End If
                    frmSelectLedger.Dispose()
                    frmSelectLedger = Nothing
                End If
            Else
                ' Cancelling the customer search ends the loop with ResultError and empty text.
                bFinished = True
                result.m_iRetCode = eNumRetCode.ResultError
            End If
            frmCustomerSearch.Dispose()
            frmCustomerSearch = Nothing
        Loop

        Return result

    End Function

    ''' <summary>
    ''' Joins the title, first name and surname that are not empty, separated by single spaces,
    ''' treating Nothing as empty. When the joined name is empty after trimming, it falls back to
    ''' localized text built from the card number, or from the customer number when the card number
    ''' is empty. For example, customer 42 with no names and no card number gives the "Customer #1"
    ''' text filled with 42.
    ''' </summary>
    Private Function FormatCustomerName(ByVal lCustomerNo As Long, ByVal szTitle As String, ByVal szFirstName As String, ByVal szSurname As String, ByVal szCardNo As String) As String

        Dim szName As String = String.Empty

        If szTitle Is Nothing Then
            szTitle = String.Empty
        End If
        If szFirstName Is Nothing Then
            szFirstName = String.Empty
        End If
        If szSurname Is Nothing Then
            szSurname = String.Empty
        End If

        If szTitle.Length > 0 Then
            If szName.Length > 0 Then
                szName = szName & " "
            End If
            szName = szName & szTitle
        End If
        If szFirstName.Length > 0 Then
            If szName.Length > 0 Then
                szName = szName & " "
            End If
            szName = szName & szFirstName
        End If
        If szSurname.Length > 0 Then
            If szName.Length > 0 Then
                szName = szName & " "
            End If
            szName = szName & szSurname
        End If
        ' Trimming removes spaces carried in from the parts. A title of " " with first name "Ann"
        ' builds "  Ann" and trims to "Ann".
        szName = Trim(szName)
        If szName.Length = 0 Then
            If szCardNo.Length > 0 Then
                szName = cUsrTxt.Txt("Card #1", szCardNo)
            Else
                szName = cUsrTxt.Txt("Customer #1", lCustomerNo)
            End If
        End If
        Return szName
    End Function

End Class
