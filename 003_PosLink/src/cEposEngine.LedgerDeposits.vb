' Records customer deposits and ledger settlements taken at the till, either straight into the
' StockLink database or through the ledger-deposit web service. Each entry point builds a
' KEYRETURN_STRUCT that starts as ResultOK and carries the posted value, then steps through modal
' dialogs and data calls. The first failure overwrites the code and text, and later steps check
' iRetCode, so one failure stops the steps after it. For StockLink deposits, a Ledger row and a
' matching Balances row share one invoice reference, and the sale lines are then stamped with the
' customer number. GetDepositCustomer and AddNewLedgerSettlement_StockNet both fetch a list from
' the web service and let staff pick a record or, for deposits, create one. The _ToString and
' _ToObject helpers turn that record into a Chr(2)-delimited string and back by fixed field
' position.
Option Explicit On
Imports EposDatabase
Imports PosLink.EventEnums
Imports PosLink.EngineEnums
Imports SoapApis
Imports CustomControl.RoundedListview

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Takes or refunds a deposit against the StockLink database, depending on the transaction's
    ''' refund flag. It returns ResultOK with dRetValue set to dValToPost, or ResultError with user
    ''' text. objMediaItem and objKeyEventArgs are not read here, and objMediaRec supplies only the
    ''' pay method stored on the ledger row.
    ''' </summary>
    Private Function AddNewDepositsTaken_StockLink(ByRef objTrans As cTransaction, objMediaItem As cTransItem, objMediaRec As cMediaRec, dValToPost As Decimal, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim objRetValues As New KEYRETURN_STRUCT
        objRetValues.iRetCode = eNumRetCode.ResultOK
        objRetValues.szText = String.Empty
        ' dRetValue is a Double, so the Decimal is converted once here. That Double is the value
        ' compared with takings, refunded, and written to BillTotal and Amount.
        objRetValues.dRetValue = CDbl(dValToPost)

        Dim objTotalRet As cGetTotalsResult = objTrans.GetTotals(False)
        ' Work goes ahead only when the size of total takings is at least the size of the value. A
        ' 30.00 deposit against takings of -50.00 passes because 50 >= 30, while one against
        ' takings of 20.00 does not. When it does not pass, neither branch runs and the untouched
        ' ResultOK structure with empty text is returned.
        If Fabs(CDbl(objTotalRet.m_dTotalTakings)) >= Fabs(objRetValues.dRetValue) Then

            ' Refund transactions pay a deposit back through frmRefundDeposit; any other
            ' transaction records a new deposit.
            If objTrans.RefundFlags.IsRefund = True Then

                '----- Refund Deposit
                Dim dlgRefundDeposit As New frmRefundDeposit(cGlobalOptions.GetOption.StockLinkLocationCode, objRetValues.dRetValue, Me.GetCurrentSession)
                dlgRefundDeposit.ShowDialog(m_ObjBaseForm)
                If dlgRefundDeposit.DialogResult = Windows.Forms.DialogResult.OK Then
                    ' useDeposit is called only after the dialog returns OK. Each listed outcome
                    ' maps to an error text, and eNOError keeps ResultOK with empty text. An
                    ' outcome not listed leaves the code as ResultOK.
                    Select Case dlgRefundDeposit.useDeposit(objRetValues.dRetValue).eResult
                        Case frmRefundDeposit.eUsedResult.eDataBaseUpdateError
                            objRetValues.iRetCode = eNumRetCode.ResultError
                            objRetValues.szText = cUsrTxt.Txt("Database Update Error")
                        Case frmRefundDeposit.eUsedResult.eInsufficentFunds
                            objRetValues.iRetCode = eNumRetCode.ResultError
                            objRetValues.szText = cUsrTxt.Txt("Insufficient Funds")
                        Case frmRefundDeposit.eUsedResult.eNoSelectedCustomer
                            objRetValues.iRetCode = eNumRetCode.ResultError
                            objRetValues.szText = cUsrTxt.Txt("No Customer Selected")
                        Case frmRefundDeposit.eUsedResult.eNOError
                            objRetValues.iRetCode = eNumRetCode.ResultOK
                    End Select

                Else
                    ' Closing the refund dialog without OK is reported as a cancelled refund
                    ' rather than passing silently.
                    objRetValues.iRetCode = eNumRetCode.ResultError
                    objRetValues.szText = cUsrTxt.Txt("Deposit Refund Cancelled")
                End If

                ' The refund dialog is disposed on both the OK and the cancel path.
                dlgRefundDeposit.Dispose()
                dlgRefundDeposit = Nothing
            Else

                '----- Take Deposit
                Dim recStockLink As New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
                ' The connection is opened first to check that the StockLink database can be
                ' reached before any dialog is shown. A failure puts the database's last error
                ' into the result and skips the customer search.
                If recStockLink.OpenConnection(2) = False Then
                    objRetValues.szText = recStockLink.GetLastError
                    objRetValues.iRetCode = eNumRetCode.ResultError
                End If
                ' CloseConnection is called through the class rather than the instance, and it
                ' runs whether or not the open succeeded.
                cStockLinkRecordSet.CloseConnection()

                If objRetValues.iRetCode = eNumRetCode.ResultOK Then
                    ' The customer search is limited to the StockLink location code from the
                    ' global options.
                    Dim dlgSearch As New frmCustomerSearch(cGlobalOptions.GetOption.StockLinkLocationCode)

                    dlgSearch.ShowDialog(m_ObjBaseForm)
                    If dlgSearch.DialogResult = Windows.Forms.DialogResult.OK Then

                        Dim currCustomer As cCustomerInfo = dlgSearch.SelectedCustomer
                        ' A search confirmed with OK but with no customer selected falls to the
                        ' Customer Required error further down.
                        If currCustomer Is Nothing = False Then

                            Dim dlgAddEditDeposit As New frmEnterDepositDetails(currCustomer)
                            Dim dlgRes As DialogResult

                            ' The details dialog appears only when HasOpenBusWeek reports an open
                            ' business week. Otherwise dlgRes is forced to Cancel and a specific
                            ' error is set. The ElseIf below then leaves that error in place
                            ' instead of replacing it with Customer Required.
                            If dlgAddEditDeposit.HasOpenBusWeek() = True Then
                                dlgAddEditDeposit.ShowDialog(m_ObjBaseForm)
                                dlgRes = dlgAddEditDeposit.DialogResult
                            Else
                                dlgRes = Windows.Forms.DialogResult.Cancel
                                objRetValues.iRetCode = eNumRetCode.ResultError
                                objRetValues.szText = cUsrTxt.Txt("No Open Business Week For Location #1", {cGlobalOptions.GetOption.LocationCode})
                            End If

                            ' Only confirmed deposit details lead to database writes; any other
                            ' dialog result writes nothing.
                            If dlgRes = Windows.Forms.DialogResult.OK Then
                                Dim objDepositDetailsRet As frmEnterDepositDetails.cDepositDetails
                                objDepositDetailsRet = dlgAddEditDeposit.ReturnData

                                '--- ADD LEDGER Record
                                Dim recStockLink2 As New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
                                ' lInvoiceRef stays 0 when the Ledger open fails. In that case the
                                ' error is already set, so the Balances step and the line stamping
                                ' are both skipped.
                                Dim lInvoiceRef As Long = 0

                                ' Ledger is opened with a filter that selects only rows whose id
                                ' is -1, which gives a recordset to append to. AddNew, then
                                ' SetFields, then Update writes one new row.
                                If recStockLink2.Open("Select * From Ledger where id = -1") = True Then
                                    recStockLink2.AddNew()
                                    recStockLink2.SetFields("Location", currCustomer.m_szLocation)
                                    recStockLink2.SetFields("EntryDate", objDepositDetailsRet.DateTaken)
                                    ' Type "D" here pairs with LedgerType "D" on the Balances row,
                                    ' so both rows describe the same deposit.
                                    recStockLink2.SetFields("Type", "D")
                                    recStockLink2.SetFields("CreatedBy", objCurrentClerk.Description)
                                    ' The booking date goes through FormatDateString with a "/"
                                    ' separator. The booking time is built by hand as zero-padded
                                    ' hours and minutes, so 9:05 becomes "09:05".
                                    recStockLink2.SetFields("BookingDate", cUtilities.FormatDateString(objDepositDetailsRet.m_dtPartyDate, False, "/"))
                                    recStockLink2.SetFields("BookingTime", objDepositDetailsRet.m_dtPartyTime.Hour.ToString.PadLeft(2, "0"c) + ":" + objDepositDetailsRet.m_dtPartyTime.Minute.ToString.PadLeft(2, "0"c))

                                    ' A new deposit ledger row starts incomplete and editable.
                                    recStockLink2.SetFields("Complete", 0)
                                    recStockLink2.SetFields("Editable", 1)
                                    recStockLink2.SetFields("CustomerCode", currCustomer.m_lCustomerNo)
                                    recStockLink2.SetFields("ContactName", objDepositDetailsRet.m_szContactName)
                                    recStockLink2.SetFields("ContactNum", objDepositDetailsRet.m_szContactPhone)
                                    recStockLink2.SetFields("ContactEMail", objDepositDetailsRet.m_szContactEmail)
                                    recStockLink2.SetFields("ContactFax", objDepositDetailsRet.m_szContactFax)
                                    recStockLink2.SetFields("CreditCardNum", objDepositDetailsRet.m_szCreditCardNo)
                                    recStockLink2.SetFields("ExpiryDate", objDepositDetailsRet.m_szExpireDate)
                                    recStockLink2.SetFields("ValidFromDate", objDepositDetailsRet.m_szStartDate)
                                    recStockLink2.SetFields("NumberInParty", objDepositDetailsRet.m_iNoInParty)
                                    recStockLink2.SetFields("issueNum", objDepositDetailsRet.m_iIssueNo)

                                    ' The whole deposit is entered as the bill total, with nothing
                                    ' left outstanding.
                                    recStockLink2.SetFields("BillTotal", objRetValues.dRetValue)
                                    recStockLink2.SetFields("BillOutStanding", 0)
                                    ' NextControlRef assigns the invoice number before Update. The
                                    ' same lInvoiceRef is written here as BillRef and later as
                                    ' Invoice on the Balances row, and that shared value links the
                                    ' two rows.
                                    lInvoiceRef = recStockLink2.NextControlRef(cStockLinkRecordSet.enumControlType.eInvoice)
                                    recStockLink2.SetFields("BillRef", lInvoiceRef)
                                    ' The pay method is the media number of the tender used.
                                    recStockLink2.SetFields("PayMethod", objMediaRec.m_lMediaNo)
                                    recStockLink2.SetFields("WCDate", objDepositDetailsRet.WCDate)
                                    recStockLink2.Update()

                                Else
                                    objRetValues.iRetCode = eNumRetCode.ResultError
                                    objRetValues.szText = recStockLink2.GetLastError
                                End If
                                ' The recordset is closed before it is reused for the Balances
                                ' table.
                                recStockLink2.Close()


                                '----- ADD BALANCES Record
                                If objRetValues.iRetCode = eNumRetCode.ResultOK AndAlso recStockLink2.Open("Select * From Balances where id = -1") = True Then
                                    ' This row is added only when the ledger write succeeded. It
                                    ' records the same amount as a "+" balance entry of ledger
                                    ' type D against the same invoice and customer.
                                    recStockLink2.AddNew()
                                    recStockLink2.SetFields("Location", currCustomer.m_szLocation)
                                    recStockLink2.SetFields("Invoice", lInvoiceRef)
                                    recStockLink2.SetFields("CustCode", currCustomer.m_lCustomerNo)
                                    recStockLink2.SetFields("Amount", objRetValues.dRetValue)
                                    recStockLink2.SetFields("BalDate", objDepositDetailsRet.DateTaken)
                                    recStockLink2.SetFields("LedgerType", "D")
                                    recStockLink2.SetFields("BalanceType", "+")
                                    recStockLink2.SetFields("PaymentType", 1) '--- Cash
                                    recStockLink2.Update()
                                End If
                                ' Close runs whether or not the Balances open was attempted.
                                recStockLink2.Close()

                                '--- Update Customer Number On All Deposit Transitems
                                For Each objTransItem As cTransItem In objTrans.TransItems.Items()
                                    ' Only live sale-or-return line items are touched, and only
                                    ' when the ledger work succeeded. A line whose LastTopUpValue
                                    ' already equals its TotalValue is skipped. For example, an
                                    ' item of 25.00 with LastTopUpValue 0 gets LastTopUpValue
                                    ' 25.00 and the customer number as CardNoUsed; a second pass
                                    ' over it changes nothing.
                                    If objRetValues.iRetCode = eNumRetCode.ResultOK AndAlso objTransItem.LineType = cTransItem.eLineTypes.LineItem _
                                            AndAlso objTransItem.ErrorCorrected = False _
                                            AndAlso objTransItem.CreditType = cTransItem.eCreditType.SaleOrReturn Then
                                        If objTransItem.LastTopUpValue <> objTransItem.TotalValue Then
                                            objTransItem.LastTopUpValue = objTransItem.TotalValue
                                            objTransItem.CardNoUsed = CStr(currCustomer.m_lCustomerNo)
                                        End If
                                    End If
                                Next

                            ElseIf objRetValues.iRetCode = eNumRetCode.ResultOK Then
                                ' Reached when the details dialog was cancelled and no earlier
                                ' error exists, so the no-business-week error is never
                                ' overwritten.
                                objRetValues.iRetCode = eNumRetCode.ResultError
                                objRetValues.szText = cUsrTxt.Txt("Customer Required")
                            End If

                            dlgAddEditDeposit.Dispose()
                            dlgAddEditDeposit = Nothing

                        Else
                            ' The search returned OK but gave no customer.
                            objRetValues.iRetCode = eNumRetCode.ResultError
                            objRetValues.szText = cUsrTxt.Txt("Customer Required")
                        End If
                    Else
                        ' The customer search itself was cancelled.
                        objRetValues.iRetCode = eNumRetCode.ResultError
                        objRetValues.szText = cUsrTxt.Txt("Failed To Receive Deposit")
                    End If
                    dlgSearch.Dispose()
                    dlgSearch = Nothing
                End If

            End If

        End If

        ' On every path the result carries the original value in dRetValue; only the code and text
        ' vary.
        Return objRetValues
    End Function


    ''' <summary>
    ''' Serialises the record as 25 fields in a fixed order, each followed by Chr(2), so the text
    ''' ends with a delimiter. Dates are written as tick counts, and numbers and booleans go through
    ''' CStr. LedgerDepositListRec_ToObject reads fields back by position, so any change to the
    ''' order or count here must be made there too.
    ''' </summary>
    Private Function LedgerDepositListRec_ToString(objRec As SoapApis.LedgerReference.cLedgerDepositListRec) As String
        Dim szRet As String = String.Empty
        Dim intDelim As Integer = 2

        szRet &= CStr(objRec.m_lCustomerNo) & Chr(intDelim) 'Long
        szRet &= CStr(objRec.m_lRef) & Chr(intDelim) 'Long
        szRet &= objRec.m_szDescription & Chr(intDelim) 'String
        szRet &= objRec.m_szTitle & Chr(intDelim) 'String 
        szRet &= objRec.m_szForename & Chr(intDelim) 'String
        szRet &= objRec.m_szSurname & Chr(intDelim) 'String
        szRet &= objRec.m_szAddress1 & Chr(intDelim) 'String
        szRet &= objRec.m_szAddress2 & Chr(intDelim) 'String
        szRet &= objRec.m_szAddress3 & Chr(intDelim) 'String
        szRet &= objRec.m_szAddress4 & Chr(intDelim) 'String
        szRet &= objRec.m_szPostCode & Chr(intDelim) 'String
        ' Writing Ticks instead of a formatted date keeps the full date and time as an integer
        ' string, so reading it back does not depend on date formats.
        szRet &= CStr(objRec.m_dtDateOfBirth.Ticks) & Chr(intDelim) 'Date
        szRet &= objRec.m_szTelephoneNo & Chr(intDelim) 'String 
        szRet &= objRec.m_szMobileNo & Chr(intDelim) 'String
        szRet &= objRec.m_szEmail & Chr(intDelim) 'String
        szRet &= objRec.m_szCompanyName & Chr(intDelim) 'String

        ' CStr formats the Double with the current culture. It is read back with CDbl, which
        ' parses with the same culture settings.
        szRet &= CStr(objRec.m_dTotalCredits) & Chr(intDelim) 'Double
        szRet &= CStr(objRec.m_dTotalDebits) & Chr(intDelim) 'Double
        szRet &= CStr(objRec.m_dtDateFrom.Ticks) & Chr(intDelim) 'Date
        szRet &= CStr(objRec.m_dtDateTo.Ticks) & Chr(intDelim) 'Date

        szRet &= objRec.m_szContactName & Chr(intDelim) 'String
        szRet &= CStr(objRec.m_iNoInParty) & Chr(intDelim) 'Integer

        szRet &= objRec.m_szInternalRef & Chr(intDelim) 'String
        szRet &= CStr(objRec.m_bEnabledOnPOS) & Chr(intDelim) 'Boolean

        szRet &= objRec.m_szLocation & Chr(intDelim) 'String
        Return szRet

    End Function

    ''' <summary>
    ''' Rebuilds a record by splitting on Chr(2) and assigning each element by its index. Empty
    ''' elements are skipped and leave the new record's defaults; this includes the empty element
    ''' that follows the trailing delimiter. Elements past index 24 match no Case and are ignored. A
    ''' value that fails to convert goes to DoAssert and the loop moves on, so one bad field does
    ''' not lose the others.
    ''' </summary>
    Private Function LedgerDepositListRec_ToObject(szData As String) As SoapApis.LedgerReference.cLedgerDepositListRec
        Dim intDelim As Integer = 2
        ' Text with 25 delimited fields splits into 26 elements, and the last one is empty.
        Dim arrFld As String() = szData.Split(Chr(intDelim))

        Dim objRetRec As New SoapApis.LedgerReference.cLedgerDepositListRec
        For iPos As Integer = 0 To arrFld.Length - 1
            'For each field in the data array
            If arrFld(iPos) Is Nothing = False AndAlso arrFld(iPos).Length > 0 Then
                Try
                    Select Case iPos
                        Case 0 : objRetRec.m_lCustomerNo = CLng(arrFld(iPos)) 'Long
                        Case 1 : objRetRec.m_lRef = CLng(arrFld(iPos)) 'Long
                        Case 2 : objRetRec.m_szDescription = arrFld(iPos) 'String
                        Case 3 : objRetRec.m_szTitle = arrFld(iPos) 'String
                        Case 4 : objRetRec.m_szForename = arrFld(iPos) 'String
                        Case 5 : objRetRec.m_szSurname = arrFld(iPos) 'String
                        Case 6 : objRetRec.m_szAddress1 = arrFld(iPos) 'String
                        Case 7 : objRetRec.m_szAddress2 = arrFld(iPos) 'String
                        Case 8 : objRetRec.m_szAddress3 = arrFld(iPos) 'String
                        Case 9 : objRetRec.m_szAddress4 = arrFld(iPos) 'String
                        Case 10 : objRetRec.m_szPostCode = arrFld(iPos) 'String
                        ' DateFromTicks takes the tick string written by
                        ' LedgerDepositListRec_ToString.
                        Case 11 : objRetRec.m_dtDateOfBirth = cUtilities.DateFromTicks(arrFld(iPos)) 'Date
                        Case 12 : objRetRec.m_szTelephoneNo = arrFld(iPos) 'String
                        Case 13 : objRetRec.m_szMobileNo = arrFld(iPos) 'String
                        Case 14 : objRetRec.m_szEmail = arrFld(iPos) 'String
                        Case 15 : objRetRec.m_szCompanyName = arrFld(iPos) 'String
                        Case 16 : objRetRec.m_dTotalCredits = CDbl(arrFld(iPos)) 'Double
                        Case 17 : objRetRec.m_dTotalDebits = CDbl(arrFld(iPos)) 'Double
                        Case 18 : objRetRec.m_dtDateFrom = cUtilities.DateFromTicks(arrFld(iPos)) 'Date
                        Case 19 : objRetRec.m_dtDateTo = cUtilities.DateFromTicks(arrFld(iPos)) 'Date
                        Case 20 : objRetRec.m_szContactName = arrFld(iPos) 'String
                        Case 21 : objRetRec.m_iNoInParty = CInt(arrFld(iPos)) 'Integer
                        Case 22 : objRetRec.m_szInternalRef = arrFld(iPos) 'String
                        ' CBool accepts the "True" or "False" text that CStr produced for the
                        ' flag.
                        Case 23 : objRetRec.m_bEnabledOnPOS = CBool(arrFld(iPos)) 'Boolean
                        Case 24 : objRetRec.m_szLocation = arrFld(iPos) 'String
                    End Select
                Catch ex As Exception
                    DoAssert(ex)
                End Try
            End If
        Next

        Return objRetRec

    End Function

    ''' <summary>
    ''' Lets staff pick an existing deposit record from the web-service list, or create one for a
    ''' found or newly added customer, and returns the chosen record. Errors go into the ByRef
    ''' objRetValue. That structure must arrive with ResultOK for any dialog to appear, and its
    ''' dRetValue is passed to the dialogs as the amount. Nothing is returned on any failure or
    ''' cancel, and cancelling the first list leaves the code at ResultOK.
    ''' </summary>
    Private Function GetDepositCustomer(ByRef objRetValue As KEYRETURN_STRUCT, ByRef objCurrentClerk As cClerkRec, objTrans As cTransaction) As SoapApis.LedgerReference.cLedgerDepositListRec
        Dim retValue As SoapApis.LedgerReference.cLedgerDepositListRec = Nothing


        '---- Get List Of New Customer Deposits Available
        Dim ws As New cPosLinkLedgerDepositRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
        ' The list is requested for the current clock date and time in eAllDeposits mode, while
        ' the selection dialog below gets the ECR business date.
        Dim objGetRet As SoapApis.LedgerReference.cGetLedgerDepositListResult = ws.GetLedgerDepositList(Date.Now.Day, Date.Now.Month, Date.Now.Year, Date.Now.Hour, Date.Now.Minute, SoapApis.LedgerReference.enumLedgerDepositListMode.eAllDeposits)

        Dim bRefund As Boolean = False
        If objTrans Is Nothing = False Then
            bRefund = objTrans.RefundFlags.IsRefund
        End If

        ' A Nothing result with no exception text is not treated as an error; the dialog then
        ' opens with an empty list through InitList(Nothing).
        If objGetRet Is Nothing Then
            If ws.LastException.Length > 0 Then
                objRetValue.bResetFunctionBarPage = False
                objRetValue.iRetCode = eNumRetCode.ResultError
                objRetValue.szText = cUsrTxt.Txt("Failed To Communicate To Server") & " " & ws.LastException
            End If
        ElseIf objGetRet.m_eErrorCode = SoapApis.LedgerReference.eNumErrorStatus.eError Then
            objRetValue.bResetFunctionBarPage = False
            objRetValue.iRetCode = eNumRetCode.ResultError
            objRetValue.szText = objGetRet.m_szMessage
        End If

        Dim bUseNewCustomer As Boolean
        If objRetValue.iRetCode = eNumRetCode.ResultOK Then
            'Show list of new deposits and enable the staff to choose one to use 
            '-----------------------------------------------------------------------
            Dim dlgSelect As New frmStockNetSelectLedgerDeposit(objRetValue.dRetValue, frmStockNetSelectLedgerDeposit.enumMode.eDeposit, gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year, frmStockNetSelectLedgerDeposit.ePrintType.eNone, bRefund)
            ' The dialog is scaled to the working area. When more than 60 pixels of width would be
            ' spare, it is widened to leave exactly a 60-pixel margin. With a 1024-wide area and a
            ' scaled width of 800, 224 > 60, so the width becomes 964. With a scaled width of
            ' 1000, the spare 24 is not over 60, so 1000 is kept.
            Dim szNewSize As Size = cUtilities.ScaleDimensions(dlgSelect.Size, WorkingArea(), 0)
            If WorkingArea.Width - szNewSize.Width > 60 Then szNewSize.Width = WorkingArea.Width - 60
            dlgSelect.Size = szNewSize
            If objGetRet Is Nothing Then
                dlgSelect.InitList(Nothing)
            Else
                dlgSelect.InitList(objGetRet.m_arrRecords)
            End If
            dlgSelect.BringToFront()
            dlgSelect.ShowDialog(m_ObjBaseForm)
            If dlgSelect.DialogResult = Windows.Forms.DialogResult.OK Then
                ' NewLedgerSelected means staff chose to create a deposit; SelectedItem is read
                ' only when a listed record was chosen.
                bUseNewCustomer = dlgSelect.NewLedgerSelected
                If bUseNewCustomer = False Then
                    retValue = dlgSelect.SelectedItem
                End If
            End If
            dlgSelect.Dispose()
            dlgSelect = Nothing

            ' This runs only for the new-deposit choice, because retValue is still Nothing in that
            ' case.
            If bUseNewCustomer = True And retValue Is Nothing = True Then
                '-----------------------------------------------------------------------
                'If the user has elected to add a new deposit then allow them to
                'search for a customer to add the deposit to
                '-----------------------------------------------------------------------

                Dim objCustomer As RoundedListViewItem = Nothing
                Dim objCustomerInfo As cCustomerInfo = Nothing
                Dim dlgSelectCustomer As New frmLoyaltyCustomerSearch(SoapApis.PosLinkLoyaltyWebService.eCustomerSearchType.eLedger, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerDebitsCredits), False, False)
                Dim bShowAddCustomer As Boolean = False
                Dim szErrorMessage As String = String.Empty
                ' If Init fails, its message goes into the result and the search dialog is never
                ' shown.
                If dlgSelectCustomer.Init(m_ObjBaseForm, szErrorMessage) = True Then
                    dlgSelectCustomer.ShowDialog(m_ObjBaseForm)

                    If dlgSelectCustomer.DialogResult = Windows.Forms.DialogResult.OK Then
                        objCustomer = dlgSelectCustomer.SelectedItem
                        ' A chosen list item must carry a customer in ItemData; without one the
                        ' call fails with no message text.
                        If objCustomer Is Nothing = False Then
                            '---- Retrieved Customer
                            If objCustomer.ItemData Is Nothing = False Then
                                objCustomerInfo = CType(objCustomer.ItemData, cCustomerInfo)
                            End If
                            If objCustomerInfo Is Nothing = True Then
                                objRetValue.bResetFunctionBarPage = False
                                objRetValue.iRetCode = eNumRetCode.ResultError
                            End If

                        Else
                            ' OK with no selected item counts as an add-customer request only in
                            ' eAddNew edit mode. Otherwise objCustomerInfo stays Nothing and the
                            ' check further down reports the error.
                            If dlgSelectCustomer.EditMode = frmLoyaltyCustomerSearch.eEditMode.eAddNew Then
                                '--- Want to Add A New Customer
                                bShowAddCustomer = True
                            End If
                        End If
                    Else
                        objRetValue.bResetFunctionBarPage = False
                        objRetValue.iRetCode = eNumRetCode.ResultError
                    End If
                Else
                    objRetValue.bResetFunctionBarPage = False
                    objRetValue.iRetCode = eNumRetCode.ResultError
                    objRetValue.szText = szErrorMessage
                End If

                dlgSelectCustomer.Dispose()
                dlgSelectCustomer = Nothing

                If bShowAddCustomer = True Then
                    ' The add/edit dialog starts with no customer, so it opens in its add state
                    ' for a ledger customer.
                    Dim dlgAddEditCust As New frmCustomerAddEdit(Nothing, cGlobalOptions.GetOption.LocationCode, gblOptions.szAppPath, SoapApis.PosLinkLoyaltyWebService.eCustomerSearchType.eLedger, cGlobalOptions.GetOption.CompanyCode, gblOptions.cThisECR, False, False, Nothing, False, SoapApis.PosLinkLoyaltyWebService.eUpdateMode.eFullUpdate)

                    dlgAddEditCust.ShowDialog(m_ObjBaseForm)
                    If dlgAddEditCust.DialogResult = Windows.Forms.DialogResult.OK Then
                        Dim objCustInfo As cCustomerInfo = dlgAddEditCust.SelectedCustomer
                        If objCustInfo Is Nothing = False Then
                            objCustomerInfo = objCustInfo

                            Dim ws2 As New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                            ' The new customer is saved through the loyalty web service as a
                            ' ledger customer. On success, the number the service assigns replaces
                            ' the one on objCustomerInfo, so the deposit dialog below works with
                            ' the stored customer. A Nothing result reports the service's last
                            ' exception instead.
                            Dim objAddCusRet As SoapApis.Loyalty.AddCustomerResult = ws2.AddEditCustomer(SoapApis.PosLinkLoyaltyWebService.eCustomerSearchType.eLedger, objCustomerInfo, objCurrentClerk.ClerkID, gblOptions.cThisECR.BusinessDate, True, SoapApis.PosLinkLoyaltyWebService.eUpdateMode.eFullUpdate)

                            If objAddCusRet Is Nothing = False Then
                                If objAddCusRet.m_bError = True Then
                                    objRetValue.bResetFunctionBarPage = False
                                    objRetValue.iRetCode = eNumRetCode.ResultError
                                    objRetValue.szText = objAddCusRet.m_szError
                                Else
                                    objCustomerInfo.m_lCustomerNo = objAddCusRet.m_lCustomerNo
                                End If
                            Else
                                objRetValue.bResetFunctionBarPage = False
                                objRetValue.iRetCode = eNumRetCode.ResultError
                                objRetValue.szText = ws2.LastException
                            End If

                            ws2.Dispose()
                            ws2 = Nothing
                        Else
                            objRetValue.bResetFunctionBarPage = False
                            objRetValue.iRetCode = eNumRetCode.ResultError
                        End If
                    Else
                        objRetValue.bResetFunctionBarPage = False
                        objRetValue.iRetCode = eNumRetCode.ResultError
                    End If
                    dlgAddEditCust.Dispose()
                    dlgAddEditCust = Nothing
                End If
                ' Reached with objCustomerInfo either chosen in the search or created above. A
                ' Nothing value here means neither happened, and it is reported as an error.
                If objRetValue.iRetCode = eNumRetCode.ResultOK Then

                    '----- Add New Customer Deposit
                    If objCustomerInfo Is Nothing = False Then
                        ' The new-deposit dialog gets the location, the amount and the customer,
                        ' and on OK it supplies the record that is returned.
                        Dim dlgAddNewDeposit As New frmAddNewStockNetSelectLedgerDeposit(cGlobalOptions.GetOption.LocationCode, objRetValue.dRetValue, frmAddNewStockNetSelectLedgerDeposit.enumMode.eDeposit, objCustomerInfo)

                        dlgAddNewDeposit.ShowDialog(m_ObjBaseForm)
                        If dlgAddNewDeposit.DialogResult = Windows.Forms.DialogResult.OK Then
                            retValue = dlgAddNewDeposit.LedgerDepositListRec
                        Else
                            objRetValue.bResetFunctionBarPage = False
                            objRetValue.iRetCode = eNumRetCode.ResultError
                        End If

                        dlgAddNewDeposit.Dispose()
                        dlgAddNewDeposit = Nothing
                    Else
                        objRetValue.bResetFunctionBarPage = False
                        objRetValue.iRetCode = eNumRetCode.ResultError
                    End If
                End If
            End If
        End If
        ' The web-service object is disposed only after all dialogs, on every path through the
        ' method.
        ws.Dispose()
        ws = Nothing
        Return retValue

    End Function

    ''' <summary>
    ''' Settles against an existing ledger record. It fetches the settlement list, lets staff pick
    ''' one, and passes the record and the result structure to CommitLedgerSettlement along with the
    ''' refund, prompt and unattended flags. There is no create path: choosing a new ledger or
    ''' cancelling ends as ResultError with no text.
    ''' </summary>
    Private Function AddNewLedgerSettlement_StockNet(ByVal objThisEcr As cECRRec, ByRef objMediaItem As cTransItem,
                                                     ByVal objMediaRec As cMediaRec, ByVal dValToPost As Decimal,
                                                     ByRef objTrans As cTransaction, ByRef objCurrentClerk As cClerkRec,
                                                     ByRef objKeyEventArgs As PosLinkKeyEventArgs, bShowPrompt As Boolean,
                                                     bUnattended As Boolean) As KEYRETURN_STRUCT

        Dim objRetValues As New KEYRETURN_STRUCT
        objRetValues.iRetCode = eNumRetCode.ResultOK
        objRetValues.szText = String.Empty
        objRetValues.dRetValue = CDbl(dValToPost)

        Dim bRefund As Boolean = False
        If objTrans Is Nothing = False Then
            bRefund = objTrans.RefundFlags.IsRefund
        End If

        Dim objLedgerDepositListRec As SoapApis.LedgerReference.cLedgerDepositListRec = Nothing
        Dim ws As New cPosLinkLedgerDepositRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
        ' The list is fetched in eSettlements mode, stamped with the current clock date and time.
        Dim objGetRet As SoapApis.LedgerReference.cGetLedgerDepositListResult = ws.GetLedgerDepositList(Date.Now.Day, Date.Now.Month, Date.Now.Year, Date.Now.Hour, Date.Now.Minute, SoapApis.LedgerReference.enumLedgerDepositListMode.eSettlements)

        If objGetRet Is Nothing Then
            If ws.LastException.Length > 0 Then
                objRetValues.bResetFunctionBarPage = False
                objRetValues.iRetCode = eNumRetCode.ResultError
                objRetValues.szText = cUsrTxt.Txt("Failed To Communicate To Server") & " " & ws.LastException
            End If
        ElseIf objGetRet.m_eErrorCode = SoapApis.LedgerReference.eNumErrorStatus.eError Then
            objRetValues.bResetFunctionBarPage = False
            objRetValues.iRetCode = eNumRetCode.ResultError
            objRetValues.szText = objGetRet.m_szMessage
        End If

        ' The media check comes after the web call, so when both fail, the No Media text replaces
        ' the server error text.
        If objMediaItem Is Nothing = True Then
            objRetValues.bResetFunctionBarPage = False
            objRetValues.iRetCode = eNumRetCode.ResultError
            objRetValues.szText = cUsrTxt.Txt("No Media")
        End If

        If objRetValues.iRetCode = eNumRetCode.ResultOK Then

            '------- SHOW LIST OF Existing Ledgers AND IF ONE IS selected, USE IT
            '----------------------------------------------------------------------------------------------------
            Dim dlgSelectLedgerRef As New frmStockNetSelectLedgerDeposit(objRetValues.dRetValue, frmStockNetSelectLedgerDeposit.enumMode.eSettlement, gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year, frmStockNetSelectLedgerDeposit.ePrintType.eNone, bRefund)
            Dim szNewSize As Size = cUtilities.ScaleDimensions(dlgSelectLedgerRef.Size, WorkingArea(), 0)
            If WorkingArea.Width - szNewSize.Width > 60 Then szNewSize.Width = WorkingArea.Width - 60
            dlgSelectLedgerRef.Size = szNewSize
            If objGetRet Is Nothing Then
                dlgSelectLedgerRef.InitList(Nothing)
            Else
                dlgSelectLedgerRef.InitList(objGetRet.m_arrRecords)
            End If

            dlgSelectLedgerRef.BringToFront()
            dlgSelectLedgerRef.ShowDialog(m_ObjBaseForm)
            If dlgSelectLedgerRef.DialogResult = Windows.Forms.DialogResult.OK Then
                If dlgSelectLedgerRef.NewLedgerSelected = False Then
                    objLedgerDepositListRec = dlgSelectLedgerRef.SelectedItem
                End If
            End If

            dlgSelectLedgerRef.Dispose()
            dlgSelectLedgerRef = Nothing
            ' CommitLedgerSettlement runs only when a listed record was chosen.
            If objLedgerDepositListRec Is Nothing = False Then
                Me.CommitLedgerSettlement(objThisEcr, objRetValues, objMediaItem, objMediaRec, objLedgerDepositListRec, objCurrentClerk, bRefund, bShowPrompt, bUnattended)
            Else
                objRetValues.bResetFunctionBarPage = False
                objRetValues.iRetCode = eNumRetCode.ResultError
            End If
        End If
        ws.Dispose()
        ws = Nothing
        ' The structure is returned after the commit call or after whichever check above set the
        ' error.
        Return objRetValues
    End Function

End Class
