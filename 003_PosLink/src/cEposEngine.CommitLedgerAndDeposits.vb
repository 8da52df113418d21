' Takes customer deposits and ledger settlements against ledgers held by a web service, records
' each accepted posting on the media line of the current sale, writes external loyalty records to
' a sales file, and returns the POS to its home keyboards. AddNewDepositsTaken_StockNet fetches
' the deposits-taken list and lets the clerk pick an existing ledger, or find or create a customer
' and then a new ledger. It then hands the chosen ledger to CommitDepositRecieved, which posts to
' the server; CommitLedgerSettlement follows the same sequence with a settlement type. One
' KEYRETURN_STRUCT is passed ByRef through these calls, and any failure sets iRetCode to
' ResultError and bResetFunctionBarPage to False. Every web service client created here is
' disposed before its method returns.
Imports EposDatabase.cGlobalOptions
Imports PosLink.EngineEnums
Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Private Methods"

    ''' <summary>
    ''' Drives the whole deposit-taking dialog for dValToPost and returns the outcome as a
    ''' KEYRETURN_STRUCT. The server list, media and form checks run in order, and each failure
    ''' overwrites the result, so the last failing check supplies the error text. Nothing is posted
    ''' unless a ledger is finally chosen or created.
    ''' </summary>
    Private Function AddNewDepositsTaken_StockNet(ByVal objThisEcr As EposDatabase.cECRRec, ByRef objMediaItem As EposDatabase.cTransItem, ByVal objMediaRec As EposDatabase.cMediaRec, ByVal dValToPost As Decimal, _
                                                    ByRef objTrans As EposDatabase.cTransaction, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByVal bShowPrompt As Boolean, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT

        ' Starts as success carrying the amount to post. dRetValue is the amount the selection
        ' forms show and the amount CommitDepositRecieved posts.
        Dim objRetValue As New KEYRETURN_STRUCT

        objRetValue.iRetCode = eNumRetCode.ResultOK
        objRetValue.szText = String.Empty
        objRetValue.dRetValue = dValToPost

        Dim bIsRefund As Boolean = False

        ' With no transaction the deposit is treated as a sale rather than a refund.
        If Not objTrans Is Nothing Then

            bIsRefund = objTrans.RefundFlags.IsRefund

        End If

        Dim objDeposit As SoapApis.LedgerReference.cLedgerDepositListRec = Nothing

        ' The client is built from global connection options and disposed at the end of the method
        ' whatever the outcome.
        Dim objLedgerReference_Comms As New cPosLinkLedgerDepositRequests(mainModule.gblOptions.cThisECR, mainModule.gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, EposDatabase.cGlobalOptions.GetOption.WebServicePassword, mainModule.gblOptions.objLicenceInfo, mainModule.gblOptions.szVersionString, mainModule.gblOptions.objProxyDetails)
        ' The list is requested for the current wall-clock date and time, not the ECR business
        ' date that the selection form is given below.
        Dim objRes As SoapApis.LedgerReference.cGetLedgerDepositListResult = objLedgerReference_Comms.GetLedgerDepositList(Date.Now.Day, Date.Now.Month, Date.Now.Year, Date.Now.Hour, Date.Now.Minute, SoapApis.LedgerReference.enumLedgerDepositListMode.eDepositsTaken)

        ' A Nothing result with an empty LastException is not treated as an error: the result
        ' stays OK and the selection form opens with an empty list.
        If objRes Is Nothing Then

            If objLedgerReference_Comms.LastException.Length > 0 Then

                objRetValue.bResetFunctionBarPage = False
                objRetValue.iRetCode = eNumRetCode.ResultError
                objRetValue.szText = EposDatabase.cUsrTxt.Txt("Failed To Communicate To Server") & " " & objLedgerReference_Comms.LastException

            End If

        ElseIf objRes.m_eErrorCode = SoapApis.LedgerReference.eNumErrorStatus.eError Then

            objRetValue.bResetFunctionBarPage = False
            objRetValue.iRetCode = eNumRetCode.ResultError
            objRetValue.szText = objRes.m_szMessage

        End If

        ' This check runs after the server checks, so with no media item "No Media" replaces any
        ' server error text.
        If objMediaItem Is Nothing Then

            objRetValue.bResetFunctionBarPage = False
            objRetValue.iRetCode = eNumRetCode.ResultError
            objRetValue.szText = EposDatabase.cUsrTxt.Txt("No Media")

        End If

        If objRetValue.iRetCode = eNumRetCode.ResultOK Then

            'select ledger screen ....
            Dim objSelectionFrm As New frmStockNetSelectLedgerDeposit(objRetValue.dRetValue, frmStockNetSelectLedgerDeposit.enumMode.eDeposit, mainModule.gblOptions.cThisECR.BusinessDate.Day, mainModule.gblOptions.cThisECR.BusinessDate.Month, mainModule.gblOptions.cThisECR.BusinessDate.Year, frmStockNetSelectLedgerDeposit.ePrintType.eNone, bIsRefund)

            ' Scales the form to the working area. The width rule below then widens it to leave a
            ' 60 pixel margin, e.g. area 1024 and scaled width 800 gives a gap of 224, so the
            ' width becomes 964. A scaled width of 990 leaves a gap of 34 and is kept.
            Dim iBoxSize As Size = EposDatabase.cUtilities.ScaleDimensions(objSelectionFrm.Size, Me.WorkingArea, 0)

            If Me.WorkingArea.Width - iBoxSize.Width > 60 Then iBoxSize.Width = Me.WorkingArea.Width - 60

            objSelectionFrm.Size = iBoxSize

            ' objRes can still be Nothing here, in the no-exception case described above.
            If Not objRes Is Nothing Then

                objSelectionFrm.InitList(objRes.m_arrRecords)

            Else

                objSelectionFrm.InitList(Nothing)

            End If

            objSelectionFrm.BringToFront()
            objSelectionFrm.ShowDialog(m_ObjBaseForm)

            Dim bNewLedger As Boolean = False

            ' Cancelling leaves objDeposit as Nothing and bNewLedger as False, so the final Else
            ' marks an error with no text.
            If objSelectionFrm.DialogResult = Windows.Forms.DialogResult.OK Then

                bNewLedger = objSelectionFrm.NewLedgerSelected

                ' SelectedItem is read only when the clerk did not ask for a new ledger, so the
                ' two branches below never both run.
                If Not bNewLedger Then objDeposit = objSelectionFrm.SelectedItem

            End If

            objSelectionFrm.Dispose()
            objSelectionFrm = Nothing

            If Not objDeposit Is Nothing Then

                ' Posts to the chosen existing ledger. No deposit-received line is passed, so only
                ' objMediaItem and objRetValue are updated.
                CommitDepositRecieved(objThisEcr, objRetValue, objMediaItem, objMediaRec, objDeposit, objCurrentClerk, bIsRefund, bShowPrompt, Nothing, bUnattended)

            ElseIf bNewLedger Then

                Dim objCustomer As EposDatabase.cCustomerInfo = Nothing

                ' The new-ledger path first needs a membership customer, found through the loyalty
                ' customer search using the configured search type.
                Dim objSearchFrm As New frmLoyaltyCustomerSearch(SoapApis.PosLinkLoyaltyWebService.eCustomerSearchType.eCustomerMembership, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.eSearchType_ID), False, False)

                Dim bAddLedgerNow As Boolean = False

                Dim sResult As String = String.Empty

                ' If Init fails, the text it returns through sResult becomes the error message.
                If objSearchFrm.Init(m_ObjBaseForm, sResult) Then

                    objSearchFrm.ShowDialog(m_ObjBaseForm)

                    If objSearchFrm.DialogResult = Windows.Forms.DialogResult.OK Then

                        ' A selected row supplies the customer through ItemData. With no row
                        ' selected, the add-new edit mode is the only way to reach customer
                        ' creation.
                        Dim lstItem As CustomControl.RoundedListview.RoundedListViewItem = objSearchFrm.SelectedItem

                        If Not lstItem Is Nothing Then

                            If Not lstItem.ItemData Is Nothing Then objCustomer = lstItem.ItemData

                            ' A row without customer data is an error with no message.
                            If objCustomer Is Nothing Then

                                objRetValue.bResetFunctionBarPage = False
                                objRetValue.iRetCode = eNumRetCode.ResultError

                            End If

                        ElseIf objSearchFrm.EditMode = frmLoyaltyCustomerSearch.eEditMode.eAddNew Then

                            bAddLedgerNow = True

                        End If

                    Else

                        ' Closing the search without OK ends the flow as an error with no message.
                        objRetValue.bResetFunctionBarPage = False
                        objRetValue.iRetCode = eNumRetCode.ResultError

                    End If

                Else

                    objRetValue.bResetFunctionBarPage = False
                    objRetValue.iRetCode = eNumRetCode.ResultError
                    objRetValue.szText = sResult

                End If

                ' The search form is disposed before any creation form opens, so only one dialog
                ' is shown at a time.
                objSearchFrm.Dispose()
                objSearchFrm = Nothing

                If bAddLedgerNow Then

                    ' Opened with no customer, so the form starts blank for a new membership
                    ' customer.
                    Dim objEditFrm As New frmCustomerAddEdit(Nothing, EposDatabase.cGlobalOptions.GetOption.LocationCode, mainModule.gblOptions.szAppPath, SoapApis.PosLinkLoyaltyWebService.eCustomerSearchType.eCustomerMembership, EposDatabase.cGlobalOptions.GetOption.CompanyCode, mainModule.gblOptions.cThisECR, False, False, Nothing, False, SoapApis.PosLinkLoyaltyWebService.eUpdateMode.eEFTPOSUpdate)

                    objEditFrm.ShowDialog(m_ObjBaseForm)

                    If objEditFrm.DialogResult = Windows.Forms.DialogResult.OK Then

                        Dim objNewCustomer As EposDatabase.cCustomerInfo = objEditFrm.SelectedCustomer

                        ' The customer from the form is saved through the loyalty service next,
                        ' and the ledger is only created after that.
                        If Not objNewCustomer Is Nothing Then

                            'customer not saved yet !! 
                            objCustomer = objNewCustomer

                            Dim objPosLinkLoyaltyWebService As New cPosLinkLoyaltyRequests(mainModule.gblOptions.cThisECR, mainModule.gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, EposDatabase.cGlobalOptions.GetOption.WebServicePassword, mainModule.gblOptions.objLicenceInfo, mainModule.gblOptions.szVersionString, mainModule.gblOptions.objProxyDetails)

                            ' The final True and eEFTPOSUpdate are passed with the clerk and
                            ' business date; on success the returned customer number is written
                            ' into objCustomer.
                            Dim objResult As SoapApis.Loyalty.AddCustomerResult = objPosLinkLoyaltyWebService.AddEditCustomer(SoapApis.PosLinkLoyaltyWebService.eCustomerSearchType.eCustomerMembership, objCustomer, objCurrentClerk.ClerkID, mainModule.gblOptions.cThisECR.BusinessDate, True, SoapApis.PosLinkLoyaltyWebService.eUpdateMode.eEFTPOSUpdate)

                            ' A Nothing result means the call itself failed, so the client's
                            ' LastException becomes the message.
                            If Not objResult Is Nothing Then

                                If objResult.m_bError Then

                                    objRetValue.bResetFunctionBarPage = False
                                    objRetValue.iRetCode = eNumRetCode.ResultError
                                    objRetValue.szText = objResult.m_szError

                                Else

                                    objCustomer.m_lCustomerNo = objResult.m_lCustomerNo

                                End If

                            Else

                                objRetValue.bResetFunctionBarPage = False
                                objRetValue.iRetCode = eNumRetCode.ResultError
                                objRetValue.szText = objPosLinkLoyaltyWebService.LastException

                            End If

                            objPosLinkLoyaltyWebService.Dispose()
                            objPosLinkLoyaltyWebService = Nothing

                        Else

                            ' The form returned OK but gave no customer, which is an error with no
                            ' text.
                            objRetValue.bResetFunctionBarPage = False
                            objRetValue.iRetCode = eNumRetCode.ResultError

                        End If

                    Else

                        ' Cancelling the add form is an error with no text.
                        objRetValue.bResetFunctionBarPage = False
                        objRetValue.iRetCode = eNumRetCode.ResultError

                    End If

                    objEditFrm.Dispose()
                    objEditFrm = Nothing

                End If

                ' A new ledger is only offered if every step so far succeeded. The search can
                ' return OK with neither a customer nor add-new mode, which reaches the Else
                ' below.
                If objRetValue.iRetCode = eNumRetCode.ResultOK Then

                    'we have a customer ?? 
                    If Not objCustomer Is Nothing Then

                        Dim objNewLedger As SoapApis.LedgerReference.cLedgerDepositListRec = Nothing

                        ' The new-ledger form gets the location, the amount to post and the
                        ' customer, and returns the ledger record to deposit against.
                        Dim objLedgerFrm As New frmAddNewStockNetSelectLedgerDeposit(EposDatabase.cGlobalOptions.GetOption.LocationCode, objRetValue.dRetValue, frmAddNewStockNetSelectLedgerDeposit.enumMode.eDeposit, objCustomer)

                        objLedgerFrm.ShowDialog(m_ObjBaseForm)

                        If objLedgerFrm.DialogResult = Windows.Forms.DialogResult.OK Then

                            objNewLedger = objLedgerFrm.LedgerDepositListRec

                        Else

                            ' After a cancel, CommitDepositRecieved is still called below with
                            ' objNewLedger as Nothing, and it then does nothing, so the error set
                            ' here stands.
                            objRetValue.bResetFunctionBarPage = False
                            objRetValue.iRetCode = eNumRetCode.ResultError

                        End If

                        objLedgerFrm.Dispose()
                        objLedgerFrm = Nothing

                        CommitDepositRecieved(objThisEcr, objRetValue, objMediaItem, objMediaRec, objNewLedger, objCurrentClerk, bIsRefund, bShowPrompt, Nothing, bUnattended)

                    Else

                        objRetValue.bResetFunctionBarPage = False
                        objRetValue.iRetCode = eNumRetCode.ResultError

                    End If

                End If

            Else

                ' Covers the case where neither an existing deposit nor a new ledger came back
                ' from an OK selection.
                objRetValue.bResetFunctionBarPage = False
                objRetValue.iRetCode = eNumRetCode.ResultError

            End If

        End If

        ' Runs on every path, including early errors, because the client is created before any
        ' check.
        objLedgerReference_Comms.Dispose()
        objLedgerReference_Comms = Nothing

        Return objRetValue

    End Function

    ''' <summary>
    ''' Posts a ledger settlement of objRetValue.dRetValue against objDetailsRec and records it on
    ''' objMediaItem. It follows the same steps as CommitDepositRecieved but sends
    ''' eDepositSettlement and sets a different credit type. With objDetailsRec as Nothing it does
    ''' nothing and leaves objRetValue unchanged.
    ''' </summary>
    Private Sub CommitLedgerSettlement(ByVal objThisEcr As EposDatabase.cECRRec, ByRef objRetValue As KEYRETURN_STRUCT, ByRef objMediaItem As EposDatabase.cTransItem, ByVal objMediaRec As EposDatabase.cMediaRec, ByVal objDetailsRec As SoapApis.LedgerReference.cLedgerDepositListRec, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal bIsRefund As Boolean, ByVal bShowPrompt As Boolean, ByVal bUnattended As Boolean)

        If Not objDetailsRec Is Nothing Then

            Dim objLedgerReference_Comms As New cPosLinkLedgerDepositRequests(objThisEcr, mainModule.gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, EposDatabase.cGlobalOptions.GetOption.WebServicePassword, mainModule.gblOptions.objLicenceInfo, mainModule.gblOptions.szVersionString, mainModule.gblOptions.objProxyDetails)

            Dim sMsg As String = String.Empty

            Dim eMsgBoxResponse As frmPopupBase.eButtonSelected

            ' Unattended or no-prompt calls behave as if OK (eButton1) were pressed. Only the
            ' attended, prompted case asks the clerk.
            If Not bUnattended Then

                If bShowPrompt Then

                    sMsg = EposDatabase.cUsrTxt.Txt("Add Ledger Settlement Of #1 To Customer #2", New String() {FormatVal(objRetValue.dRetValue), FormatCustomerName(objDetailsRec.m_lCustomerNo, objDetailsRec.m_szTitle, objDetailsRec.m_szForename, objDetailsRec.m_szSurname, String.Empty)})

                    ' The final argument names the Cancel button. Only eButton1 (OK) lets the
                    ' posting go ahead.
                    eMsgBoxResponse = SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Add Ledger Settlement"), sMsg, 30, EposDatabase.cUsrTxt.Txt("OK"), EposDatabase.cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)

                Else

                    eMsgBoxResponse = frmPopupBase.eButtonSelected.eButton1

                End If

            Else

                eMsgBoxResponse = frmPopupBase.eButtonSelected.eButton1

            End If

            ' Any answer other than OK ends as an error with no message and nothing posted.
            If eMsgBoxResponse = frmPopupBase.eButtonSelected.eButton1 Then

                If Not objMediaRec Is Nothing Then

                    Dim dVal As Decimal = objRetValue.dRetValue

                    ' The currency code sent with the posting comes from the media record.
                    Dim sCurrencyCode As String = GetCurrencyCode(objMediaRec)

                    ' The posting date is the ECR business date, while the hour and minute come
                    ' from the wall clock.
                    Dim dtTransaction As Date = EposDatabase.cUtilities.MakeDate(objThisEcr.BusinessDate.Day, objThisEcr.BusinessDate.Month, objThisEcr.BusinessDate.Year)

                    ' This sets the flag on the caller's record before it is sent, so the caller
                    ' sees the change too.
                    objDetailsRec.m_bEnabledOnPOS = True

                    Dim objResult As SoapApis.LedgerReference.cLedgerDepositResult = objLedgerReference_Comms.AddNewLedgerDeposit(dtTransaction.Day, dtTransaction.Month, dtTransaction.Year, Date.Now.Hour, Date.Now.Minute, objCurrentClerk.ClerkID, objCurrentClerk.Description, objRetValue.dRetValue, objDetailsRec, SoapApis.LedgerReference.eLedgerDepositTakeUseType.eDepositSettlement, objMediaRec.m_lMediaNo, bIsRefund, sCurrencyCode)

                    If Not objResult Is Nothing Then

                        ' Any status other than eOK is an error, and the server's message is
                        ' shown.
                        If objResult.m_eErrorCode <> SoapApis.LedgerReference.eNumErrorStatus.eOK Then

                            objRetValue.bResetFunctionBarPage = False
                            objRetValue.iRetCode = eNumRetCode.ResultError
                            objRetValue.szText = objResult.m_szMessage

                        Else

                            If Not objMediaItem Is Nothing Then

                                ' Balance is total credits minus total debits as returned by the
                                ' server, e.g. credits 150 and debits 40 give 110.
                                Dim dOutstandingBalance As Double = objResult.m_dTotalCredits - objResult.m_dTotalDebits

                                ' Packs fifteen Chr(3)-separated fields in this order: server ref,
                                ' title, forename, surname, description, from day, month and year,
                                ' to day, month and year, party size, internal ref, amount posted
                                ' and outstanding balance.
                                objMediaItem.AltDescription3 = objResult.m_lRef & Chr(3) & objDetailsRec.m_szTitle & Chr(3) & objDetailsRec.m_szForename & Chr(3) & objDetailsRec.m_szSurname & Chr(3) & objDetailsRec.m_szDescription & Chr(3) & objDetailsRec.m_dtDateFrom.Day & Chr(3) & objDetailsRec.m_dtDateFrom.Month & Chr(3) & objDetailsRec.m_dtDateFrom.Year & Chr(3) & objDetailsRec.m_dtDateTo.Day & Chr(3) & objDetailsRec.m_dtDateTo.Month & Chr(3) & _
                                                    objDetailsRec.m_dtDateTo.Year & Chr(3) & objDetailsRec.m_iNoInParty & Chr(3) & objDetailsRec.m_szInternalRef & Chr(3) & objRetValue.dRetValue & Chr(3) & dOutstandingBalance

                                ' Settlements are marked RedeemLoyaltyInstore, while deposits
                                ' taken use CreditNoMixAndMatch.
                                objMediaItem.CreditType = EposDatabase.cTransItem.eCreditType.RedeemLoyaltyInstore
                                objMediaItem.LastTopUpValue = objRetValue.dRetValue
                                objMediaItem.Reference = objResult.m_lRef
                                ' Reference holds the server ledger ref and LongData1 the detail
                                ' id returned for this posting.
                                objMediaItem.LongData1 = objResult.m_lDetID

                            End If

                        End If

                    Else

                        ' A Nothing result means the call itself failed, so LastException becomes
                        ' the message.
                        objRetValue.bResetFunctionBarPage = False
                        objRetValue.iRetCode = eNumRetCode.ResultError
                        objRetValue.szText = objLedgerReference_Comms.LastException

                    End If

                Else

                    ' Without a media record there is no media number or currency to post with, so
                    ' nothing is sent.
                    objRetValue.bResetFunctionBarPage = False
                    objRetValue.iRetCode = eNumRetCode.ResultError
                    objRetValue.szText = EposDatabase.cUsrTxt.Txt("No Media")

                End If

            Else

                objRetValue.bResetFunctionBarPage = False
                objRetValue.iRetCode = eNumRetCode.ResultError

            End If

            objLedgerReference_Comms.Dispose()
            objLedgerReference_Comms = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Posts a deposit taken of objRetValue.dRetValue against objDetailsRec as eDepositTaken and
    ''' records it on objMediaItem. When objDepositRecievedLine is given, it also stores the updated
    ''' ledger record on that line. With objDetailsRec as Nothing it does nothing and leaves
    ''' objRetValue unchanged.
    ''' </summary>
    Private Sub CommitDepositRecieved(ByVal objThisEcr As EposDatabase.cECRRec, ByRef objRetValue As KEYRETURN_STRUCT, ByRef objMediaItem As EposDatabase.cTransItem, ByVal objMediaRec As EposDatabase.cMediaRec, ByVal objDetailsRec As SoapApis.LedgerReference.cLedgerDepositListRec, ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                      ByVal bIsRefund As Boolean, ByVal bShowPrompt As Boolean, ByRef objDepositRecievedLine As EposDatabase.cTransItem, ByVal bUnattended As Boolean)

        If Not objDetailsRec Is Nothing Then

            Dim objLedgerReference_Comms As New cPosLinkLedgerDepositRequests(objThisEcr, mainModule.gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, EposDatabase.cGlobalOptions.GetOption.WebServicePassword, mainModule.gblOptions.objLicenceInfo, mainModule.gblOptions.szVersionString, mainModule.gblOptions.objProxyDetails)

            Dim sMsg As String = String.Empty
            Dim eMsgBoxResponse As frmPopupBase.eButtonSelected

            ' Unattended or no-prompt calls skip the confirmation and go ahead as if OK were
            ' pressed.
            If Not bUnattended Then

                If bShowPrompt Then

                    sMsg = EposDatabase.cUsrTxt.Txt("Add Deposit Of #1 To Customer #2", New String() {FormatVal(objRetValue.dRetValue), FormatCustomerName(objDetailsRec.m_lCustomerNo, objDetailsRec.m_szTitle, objDetailsRec.m_szForename, objDetailsRec.m_szSurname, String.Empty)})
                    ' The party size line is added only when a positive count is present on the
                    ' ledger.
                    If objDetailsRec.m_iNoInParty > 0 Then sMsg &= vbNewLine & EposDatabase.cUsrTxt.Txt("Number In Party: #1", New String() {objDetailsRec.m_iNoInParty})
                    eMsgBoxResponse = SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Add Deposit"), sMsg, 30, EposDatabase.cUsrTxt.Txt("OK"), EposDatabase.cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)

                Else

                    eMsgBoxResponse = frmPopupBase.eButtonSelected.eButton1

                End If

            Else

                eMsgBoxResponse = frmPopupBase.eButtonSelected.eButton1

            End If

            ' Any answer other than OK ends as an error with no message and nothing posted.
            If eMsgBoxResponse = frmPopupBase.eButtonSelected.eButton1 Then
                If Not objMediaRec Is Nothing Then

                    Dim dVal As Decimal = objRetValue.dRetValue

                    Dim sCurrencyCode As String = GetCurrencyCode(objMediaRec)

                    Dim dtTransaction As Date = EposDatabase.cUtilities.MakeDate(objThisEcr.BusinessDate.Day, objThisEcr.BusinessDate.Month, objThisEcr.BusinessDate.Year)

                    ' This sets the flag on the caller's record before the post, so the caller
                    ' sees the change too.
                    objDetailsRec.m_bEnabledOnPOS = True

                    ' Uses the same date rule as the settlement: business date plus wall-clock
                    ' hour and minute.
                    Dim objResult As SoapApis.LedgerReference.cLedgerDepositResult = objLedgerReference_Comms.AddNewLedgerDeposit(dtTransaction.Day, dtTransaction.Month, dtTransaction.Year, Date.Now.Hour, Date.Now.Minute, objCurrentClerk.ClerkID, objCurrentClerk.Description, objRetValue.dRetValue, objDetailsRec, SoapApis.LedgerReference.eLedgerDepositTakeUseType.eDepositTaken, objMediaRec.m_lMediaNo, bIsRefund, sCurrencyCode)

                    If Not objResult Is Nothing Then

                        If objResult.m_eErrorCode <> SoapApis.LedgerReference.eNumErrorStatus.eOK Then

                            objRetValue.bResetFunctionBarPage = False
                            objRetValue.iRetCode = eNumRetCode.ResultError
                            objRetValue.szText = objResult.m_szMessage

                        Else

                            If Not objMediaItem Is Nothing Then

                                ' Balance is total credits minus total debits, e.g. credits 200
                                ' and debits 50 give 150.
                                Dim dOutstandingBalance As Double = objResult.m_dTotalCredits - objResult.m_dTotalDebits

                                ' Uses the same fifteen-field Chr(3) layout as the settlement
                                ' line, in the same order.
                                objMediaItem.AltDescription3 = objResult.m_lRef & Chr(3) & objDetailsRec.m_szTitle & Chr(3) & objDetailsRec.m_szForename & Chr(3) & objDetailsRec.m_szSurname & Chr(3) & objDetailsRec.m_szDescription & Chr(3) & objDetailsRec.m_dtDateFrom.Day & Chr(3) & objDetailsRec.m_dtDateFrom.Month & Chr(3) & objDetailsRec.m_dtDateFrom.Year & Chr(3) & objDetailsRec.m_dtDateTo.Day & Chr(3) & objDetailsRec.m_dtDateTo.Month & Chr(3) & _
                                                    objDetailsRec.m_dtDateTo.Year & Chr(3) & objDetailsRec.m_iNoInParty & Chr(3) & objDetailsRec.m_szInternalRef & Chr(3) & objRetValue.dRetValue & Chr(3) & dOutstandingBalance
                                objMediaItem.CreditType = EposDatabase.cTransItem.eCreditType.CreditNoMixAndMatch

                                objMediaItem.LastTopUpValue = objRetValue.dRetValue
                                objMediaItem.Reference = objResult.m_lRef
                                objMediaItem.LongData1 = objResult.m_lDetID

                                ' Only a record with no ref yet (m_lRef below 1) takes the new
                                ' server ref and is serialised into the received line's
                                ' StringData1. A record that already has a ref leaves the line
                                ' unchanged. Both callers in this file pass Nothing for the line.
                                If Not objDepositRecievedLine Is Nothing AndAlso objDetailsRec.m_lRef < 1 Then

                                    objDetailsRec.m_lRef = objResult.m_lRef
                                    objDepositRecievedLine.StringData1 = LedgerDepositListRec_ToString(objDetailsRec)

                                End If

                            End If

                        End If

                    Else

                        ' A Nothing result means the call itself failed, so LastException becomes
                        ' the message.
                        objRetValue.bResetFunctionBarPage = False
                        objRetValue.iRetCode = eNumRetCode.ResultError
                        objRetValue.szText = objLedgerReference_Comms.LastException

                    End If

                Else

                    objRetValue.bResetFunctionBarPage = False
                    objRetValue.iRetCode = eNumRetCode.ResultError
                    objRetValue.szText = EposDatabase.cUsrTxt.Txt("No Media")

                End If

            Else

                objRetValue.bResetFunctionBarPage = False
                objRetValue.iRetCode = eNumRetCode.ResultError

            End If

            objLedgerReference_Comms.Dispose()
            objLedgerReference_Comms = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Writes one loyalty sales file line for each distinct card number among the transaction's
    ''' external loyalty items that are not error-corrected. The file is named from the business
    ''' date and ECR number, and every line carries the same transaction totals.
    ''' </summary>
    Private Sub HandleExternalLoyalty(ByVal objThisEcr As EposDatabase.cECRRec, ByRef objTransaction As EposDatabase.cTransaction, ByVal lCurrentTransNo As Long, _
                                            ByVal dtBusDate As Date)

        If Not objTransaction Is Nothing Then

            Dim arrExternalLoyalty As ArrayList = objTransaction.GetLineItems(EposDatabase.cTransItem.eLineTypes.ExternalLoyalty)

            If Not arrExternalLoyalty Is Nothing Then

                ' Keys are card numbers. A card is added even when the file fails to open, so each
                ' card is tried at most once per call.
                Dim objSkipList As Hashtable = New Hashtable

                ' Totals are computed once and repeated on every card's line.
                Dim objTotals As EposDatabase.cGetTotalsResult = objTransaction.GetTotals(False)

                For Each objItem As EposDatabase.cTransItem In arrExternalLoyalty

                    If Not objItem.ErrorCorrected Then

                        If objSkipList.ContainsKey(objItem.CardNoUsed) = False Then

                            ' A new writer is opened and closed for each card, so each line is
                            ' written separately.
                            Dim filExternalLoyalty As New EposDatabase.cSalesFileWriter(EposDatabase.cSalesFileWriter.eNumType.eLoyaltyFile, mainModule.gblOptions.szAppPath, dtBusDate, objThisEcr.EcrNo, 0, "BAA")

                            If filExternalLoyalty.OpenFile Then

                                Dim sLine As String = String.Empty

                                'add to cah file 
                                sLine = Date.Now.Year & Chr(31) & Date.Now.Month & Chr(31) & Date.Now.Day & Chr(31) & Date.Now.Hour & Chr(31) & Date.Now.Minute & Chr(31) & Date.Now.Second & Chr(31) & lCurrentTransNo & Chr(31) & objItem.CardNoUsed & Chr(31) & _
                                        EposDatabase.cUtilities.BoolToNumber(objTransaction.RefundFlags.IsRefund) & Chr(31) & objTotals.m_dSaleTotal & Chr(31) & objTotals.m_dAdjustmentTotal & Chr(31) & objTotals.m_dChange & Chr(31) & objTotals.m_dTotalAddOnTax & Chr(31) & objTotals.m_dTotalDiscountsExServiceCharge & Chr(31) & objTotals.m_dTotalNonAddOnTax & Chr(31) & objTotals.m_dTotalServiceCharge & Chr(31) & objTotals.m_dTotalTakings & Chr(31) & objTotals.m_dTotalToPay & Chr(31) & _
                                        objTotals.m_eTransactionSalestype & Chr(31) & objTotals.m_iEcrOpened & Chr(31) & objTotals.m_lChangeMedia & Chr(31) & objTotals.m_lClerkIDClosed & Chr(31) & objTotals.m_lClerkIDOpened & Chr(31) & objTotals.m_lCovers & Chr(31) & objTotals.m_lMainMedia & Chr(31) & objTotals.m_lPluCount & Chr(31) & objTotals.m_lSubTotalItemsCount & Chr(31) & objTransaction.TransactionPos & Chr(31)
                                ' Adds a manual card entry flag, 1 or 0, followed by the business
                                ' year, month and day.
                                If objItem.ManualCardEntry Then
                                    sLine = sLine & "1" & Chr(31)
                                Else
                                    sLine = sLine & "0" & Chr(31)
                                End If
                                sLine = sLine & dtBusDate.Year & Chr(31) & dtBusDate.Month & Chr(31) & dtBusDate.Day & Chr(31)

                                filExternalLoyalty.WriteLine(sLine)
                                filExternalLoyalty.CloseFile()

                            End If

                            objSkipList.Add(objItem.CardNoUsed, Nothing)

                        End If

                    End If

                Next objItem

            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns the keyboards to their home level for the current POS mode. In touch mode it resets
    ''' keyboard group 0 when a main keyboard exists. Otherwise it reinitialises a keyboard only
    ''' when it is not already at the target level.
    ''' </summary>
    Private Sub ReturnToHomeScreen(ByRef objTrans As EposDatabase.cTransaction)

        If gblOptions.cThisECR.PosMode = EposDatabase.cECRRec.eNumPosMode.ePosTouch Then

            If Not MainKeyboard Is Nothing Then

                Me.SafeInitKeyboardGroupsKeyboard(0, False, False, True, objTrans)

            End If

        Else

            ' The default main keyboard level is worked out before the quick service check, and
            ' its m_lKeyboardNo is the target for the main keyboard below.
            Dim lKeyboard = Me.MainDefaultKeyboardLevel(False, objTrans)

            If gblOptions.cThisECR.PosMode = EposDatabase.cECRRec.eNumPosMode.eQuick_Service Then

                If Not Me.QuickServiceKeyboard Is Nothing Then

                    ' The quick service keyboard is reinitialised only when it has left the
                    ' configured top keyboard.
                    If Me.QuickServiceKeyboard.KeyboardLevel <> gblOptions.cThisECR.QuickServiceTopKeyboard Then

                        SafeInitQuickServiceKeyboard()

                    End If

                End If

            End If

            If Not Me.MainKeyboard Is Nothing Then

                ' The comparison skips reinitialisation when the main keyboard already shows the
                ' default level.
                If Me.MainKeyboard.KeyboardLevel <> lKeyboard.m_lKeyboardNo Then

                    Me.SafeInitMainKeyboard(lKeyboard.m_lKeyboardNo, False, False, True, objTrans, 1)

                End If

            End If

        End If

    End Sub

#End Region

End Class
