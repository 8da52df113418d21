' Posts a tendered amount as a ledger sale through the remote ledger web service and reports the
' outcome as a cMediaCardResult; a property also tells whether the terminal is showing a
' customer-kiosk screen. HandleStockNetLedger picks one of two routes from a global flag. One
' route finds a customer's ledger by number, optionally creating it, and lets the operator choose
' among several. The other offers the day's full ledger list or lets the operator create a
' customer and a ledger through further dialogs. Both routes end in the same AddNewLedgerDeposit
' call and fill the same result fields, and each step runs only while the return code is still
' ResultOK, so the first failure skips everything after it.
Imports System.Xml.Serialization
Imports EposDatabase
Imports SingleInstancing

Partial Public Class cEposEngine
  Inherits cEngineBase

#Region "enums"
#End Region

#Region "constants"
#End Region

#Region "vars"
#End Region

#Region "properties"
#End Region

#Region "methods"

  ''' <summary>
  ''' Returns ResultOK only when a deposit was posted; then m_lTransID, m_szReference,
  ''' m_szGuestName, m_dValue, m_szEmailAddress and m_szStringData1 describe it. Every other outcome
  ''' returns ResultError, including a cancelled dialog, sometimes with empty text. bUnattended
  ''' suppresses prompts, and steps that need a dialog fail with a "Not Allowed" text instead.
  ''' objTrans is only read for its refund flag, and objCurrentClerk supplies the clerk ID and
  ''' description sent with the deposit, so it must be set whenever a post is reached.
  ''' </summary>
  Private Function HandleStockNetLedger(ByVal dValue As Double, ByVal iMediaNo As Integer, ByRef objTrans As EposDatabase.cTransaction, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal szSwipeNo As String, ByVal szCurrency As String, ByVal bUnattended As Boolean) As cMediaCardResult
    Dim objMedRes As New cMediaCardResult
    ' Ledger chosen on the list route; stays Nothing when the operator cancels or asks for a new
    ' ledger.
    Dim objLedgerDepositListRec As SoapApis.LedgerReference.cLedgerDepositListRec = Nothing
    ' Set when the list form reports that a new ledger was requested instead of an existing one.
    Dim bAddNew As Boolean = False
    Dim bRefund As Boolean = False
    ' A missing transaction counts as a sale, not a refund; the flag goes to the selection forms
    ' and to the deposit post.
    If Not objTrans Is Nothing Then
      bRefund = objTrans.RefundFlags.IsRefund
    End If

    ' Start as success with empty texts; later steps only downgrade the return code, so the
    ' ResultOK checks below work as a chain of gates.
    objMedRes.m_szText = String.Empty
    objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
    objMedRes.m_szJournalText = String.Empty
    objMedRes.m_szEmailAddress = String.Empty
    ' One request object serves every ledger call in this method and is disposed at the single
    ' exit at the end.
    Dim objLedgerReq As New cPosLinkLedgerDepositRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
    ' Ledger chosen on the customer-number route, taken from the server list, the selection form
    ' or a newly created ledger.
    Dim objLedgerRef As SoapApis.LedgerReference.cLedgerDepositListRec = Nothing
    ' When set, the swipe is read as a numeric customer number; otherwise the whole ledger list
    ' for the day is offered.
    If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eStockNetLedgerNumericCustNo) Then
      Dim lLedgerNo As Long = 0
      ' An empty or Nothing swipe leaves the number at 0, which sends the operator to the entry
      ' prompt below.
      If szSwipeNo IsNot Nothing AndAlso szSwipeNo.Length > 0 Then
        Try
          ' CLng throws on non-numeric text such as "AB12", and the catch turns that into an error
          ' naming the swipe. A parsable value such as "0" or "-5" passes here but is below 1, so
          ' it is treated like no swipe at all.
          lLedgerNo = CLng(szSwipeNo)
        Catch ex As Exception
          objMedRes.m_szText = cUsrTxt.Txt("Invalid Customer No #1", szSwipeNo)
          objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
        End Try
      End If
      If objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultOK Then
        ' Any number below 1 must be typed in, and unattended use cannot prompt, so it fails.
        If lLedgerNo < 1 Then
          If bUnattended = False Then
            Dim frmEnter As New frmEntry("Enter Customer No.", cMagCardConfig.eNumCardTypes.eEnterNumber, 18, False, False, String.Empty)
            frmEnter.ShowDialog(m_ObjBaseForm)
            ' Only OK accepts the typed number; cancelling the entry form fails the tender without
            ' text.
            If frmEnter.DialogResult = DialogResult.OK Then
              lLedgerNo = frmEnter.ReturnLong
            Else
              objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
            End If
            frmEnter.Dispose()
            frmEnter = Nothing
          Else
            objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
            objMedRes.m_szText = "Not Allowed Unattended"
          End If
        End If
        If objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultOK Then
          ' A typed value that is still 0 or below fails at the end of this block without a
          ' message.
          If lLedgerNo > 0 Then
            ' The lookup uses the wall-clock date and time, not the business date used for the
            ' post further down.
            Dim objRes As SoapApis.LedgerReference.cGetLedgerDepositListResult = objLedgerReq.GetLedgerDepositListByCustomer(lLedgerNo, Date.Now.Day, Date.Now.Month, Date.Now.Year, Date.Now.Hour, Date.Now.Minute, SoapApis.LedgerReference.enumLedgerDepositListMode.eDateAndAll)
            ' A Nothing result means no reply at all; that case is reported at the end of this
            ' block using LastException.
            If Not objRes Is Nothing Then
              If objRes.m_eErrorCode = SoapApis.LedgerReference.eNumErrorStatus.eError Then
                objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                objMedRes.m_szText = objRes.m_szMessage
              Else
                ' No records means the customer has no ledger yet. An attended operator may create
                ' one, while unattended use is treated as Cancel and fails without text.
                If objRes.m_arrRecords Is Nothing Then
                  Dim eRes As frmPopupBase.eButtonSelected
                  If bUnattended = False Then
                    eRes = SafeShowMsgBox("Create Ledger", cUsrTxt.Txt("Ledger Not Found For Customer #1", cUtilities.MakeName(0, objRes.m_szTitle, objRes.m_szForename, objRes.m_szSurname)), 30, "Create", "Cancel", String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
                  Else
                    eRes = frmPopupBase.eButtonSelected.eButton2
                  End If
                  If eRes = frmPopupBase.eButtonSelected.eButton1 Then
                    ' The ledger is created with the wall-clock date; a Nothing reply means the
                    ' request failed, and LastException gives the reason.
                    Dim objRes2 As SoapApis.LedgerReference.cCreateLedgerForCustomerResult = objLedgerReq.CreateLedgerForCustomer(lLedgerNo, Date.Now.Day, Date.Now.Month, Date.Now.Year)
                    If Not objRes2 Is Nothing Then
                      If objRes2.m_eErrorCode = SoapApis.LedgerReference.eNumErrorStatus.eOK Then
                        ' A newly created ledger goes straight to posting: the confirmation prompt
                        ' further down sits only on the branch that had existing records.
                        objLedgerRef = objRes2.m_objRec
                      Else
                        objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                        objMedRes.m_szText = objRes2.m_szMessage
                      End If
                    Else
                      objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                      objMedRes.m_szText = cUsrTxt.Txt("Failed To Communicate To Server #1", objLedgerReq.LastException)
                    End If
                  Else
                    objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                  End If
                Else
                  ' Exactly one ledger is used without asking; two or more need the selection
                  ' form, which unattended use cannot show.
                  If objRes.m_arrRecords.Length = 1 Then
                    objLedgerRef = objRes.m_arrRecords(0)
                  Else
                    If bUnattended = False Then
                      ' The form opens on the business date, and its Add-new button is switched
                      ' off below, so the operator can only pick one of the listed ledgers.
                      Dim frmLedger As New frmStockNetSelectLedgerDeposit(dValue, False, gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year, frmStockNetSelectLedgerDeposit.ePrintType.eNone, bRefund)
                      Dim szFormScaleDims = cUtilities.ScaleDimensions(frmLedger.Size, WorkingArea, 0)
                      ' This only ever widens the form, leaving exactly 60
                      ' free. A 1024 wide area with an 800 wide form gives 964. With a 1000 wide
                      ' form the gap is 24, so the width stays.
                      If WorkingArea.Width - szFormScaleDims.Width > 60 Then
                        szFormScaleDims.Width = WorkingArea.Width - 60
                      End If
                      ' Only the width is adjusted; the height keeps the scaled value.
                      frmLedger.Size = szFormScaleDims
                      ' The list is loaded before ShowDialog, because the dialog is modal and
                      ' SelectedItem is read only after it closes.
                      frmLedger.InitList(objRes.m_arrRecords)
                      frmLedger.WantAddNewButton = False
                      frmLedger.BringToFront()
                      frmLedger.ShowDialog(m_ObjBaseForm)
                      If frmLedger.DialogResult = DialogResult.OK Then
                        objLedgerRef = frmLedger.SelectedItem
                      Else
                        objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                      End If
                      frmLedger.Dispose()
                      frmLedger = Nothing
                    Else
                      objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                      objMedRes.m_szText = "Not Allowed Unattended"
                    End If
                  End If
                  ' Attended use must confirm the amount and customer. Any answer but the first
                  ' button, including the default second one, fails the tender without text.
                  If objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                    If Not objLedgerRef Is Nothing AndAlso bUnattended = False Then
                      If SafeShowMsgBox("Add Ledger", "Add Ledger Sale Of " & FormatVal(dValue) & " To Customer" & vbNewLine & FormatCustomerName(objLedgerRef.m_lCustomerNo, objLedgerRef.m_szTitle, objLedgerRef.m_szForename, objLedgerRef.m_szSurname, String.Empty), 30, cUsrTxt.Txt("OK"), cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) <> frmPopupBase.eButtonSelected.eButton1 Then
                        objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                      End If
                    End If
                  End If
                End If
              End If

              ' Shared posting step for every way a ledger can be chosen on the customer-number
              ' route.
              If objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                If Not objLedgerRef Is Nothing Then
                  ' The business date is rebuilt through MakeDate and then split again, so the
                  ' deposit carries the business day while the hour and minute still come from the
                  ' wall clock.
                  Dim dtSelBus As DateTime = cUtilities.MakeDate(gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year)
                  ' eTaken marks the value as taken against the ledger; the media number, refund
                  ' flag and currency are passed through unchanged.
                  Dim objRes2 As SoapApis.LedgerReference.cLedgerDepositResult = objLedgerReq.AddNewLedgerDeposit(dtSelBus.Day, dtSelBus.Month, dtSelBus.Year, Date.Now.Hour, Date.Now.Minute, objCurrentClerk.ClerkID, objCurrentClerk.Description, dValue, objLedgerRef, SoapApis.LedgerReference.eLedgerDepositTakeUseType.eTaken, iMediaNo, bRefund, szCurrency)
                  If Not objRes2 Is Nothing Then
                    If objRes2.m_eErrorCode <> SoapApis.LedgerReference.eNumErrorStatus.eOK Then
                      objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                      objMedRes.m_szText = objRes2.m_szMessage
                    Else
                      objMedRes.m_lTransID = objRes2.m_lRef
                      objMedRes.m_szGuestName = MakeName(objLedgerRef.m_lCustomerNo, objLedgerRef.m_szTitle, objLedgerRef.m_szForename, objLedgerRef.m_szSurname)
                      objMedRes.m_dValue = dValue
                      ' Packs the reference, detail ID, balance type and customer number as
                      ' comma-separated text: ref 501, detail 7, balance type 1 and customer 1234
                      ' give "501,7,1,1234".
                      objMedRes.m_szStringData1 = objRes2.m_lRef & "," & objRes2.m_lDetID & "," & objRes2.m_iBalType & "," & objLedgerRef.m_lCustomerNo
                      ' The numeric reference is converted to text implicitly on assignment.
                      objMedRes.m_szReference = objRes2.m_lRef
                      objMedRes.m_szEmailAddress = objLedgerRef.m_szEmail
                    End If
                  Else
                    objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                    objMedRes.m_szText = objLedgerReq.LastException
                  End If
                Else
                  ' Reaching the post with no ledger chosen still fails, without text.
                  objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                End If
              End If


            Else
              objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
              objMedRes.m_szText = cUsrTxt.Txt("Failed To Communicate To Server #1", objLedgerReq.LastException)
            End If


          Else
            objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
          End If
        End If
      End If

    Else
      ' List route: fetches the day's ledgers by wall-clock date and time. Nothing means no reply,
      ' and eError carries the server's message.
      Dim objResNew As SoapApis.LedgerReference.cGetLedgerDepositListResult = objLedgerReq.GetLedgerDepositList(Date.Now.Day, Date.Now.Month, Date.Now.Year, Date.Now.Hour, Date.Now.Minute, SoapApis.LedgerReference.enumLedgerDepositListMode.eDateAndAll)
      If objResNew Is Nothing Then
        objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
        objMedRes.m_szText = cUsrTxt.Txt("Failed To Communicate To Server #1", objLedgerReq.LastException)
      Else
        If objResNew.m_eErrorCode = SoapApis.LedgerReference.eNumErrorStatus.eError Then
          objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
          objMedRes.m_szText = objResNew.m_szMessage
        End If
      End If

      If objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultOK Then
        If bUnattended = False Then
          ' WantAddNewButton is not set here, so the form keeps its own default, and its
          ' NewLedgerSelected result drives the new-ledger path below.
          Dim frmLedger As New frmStockNetSelectLedgerDeposit(dValue, False, gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year, frmStockNetSelectLedgerDeposit.ePrintType.eNone, bRefund)
          Dim szFormScaleDims = cUtilities.ScaleDimensions(frmLedger.Size, WorkingArea, 0)
          If WorkingArea.Width - szFormScaleDims.Width > 60 Then
            szFormScaleDims.Width = WorkingArea.Width - 60
          End If
          frmLedger.Size = szFormScaleDims
          If Not objResNew Is Nothing Then
            frmLedger.InitList(objResNew.m_arrRecords)
          Else
            frmLedger.InitList(Nothing)
          End If
          frmLedger.BringToFront()
          frmLedger.ShowDialog(m_ObjBaseForm)
          ' Cancelling leaves both bAddNew and the selected record unset, which ends in the final
          ' Else and fails without text.
          If frmLedger.DialogResult = DialogResult.OK Then
            bAddNew = frmLedger.NewLedgerSelected
            If bAddNew = False Then
              objLedgerDepositListRec = frmLedger.SelectedItem
            End If
          End If
          frmLedger.Dispose()
          frmLedger = Nothing
        Else
          ' Neither selection variable is set on this path, so the checks below fall through to
          ' the final Else as well.
          objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
          objMedRes.m_szText = "Not Allowed In Unattended"
        End If

        ' An existing ledger was picked: confirm it, then post the deposit against it.
        If Not objLedgerDepositListRec Is Nothing Then
          Dim eRes As frmPopupBase.eButtonSelected
          If bUnattended = False Then
            eRes = SafeShowMsgBox("Add Ledger", "Add Ledger Sale Of " & FormatVal(dValue) & " To Customer" & vbNewLine & FormatCustomerName(objLedgerDepositListRec.m_lCustomerNo, objLedgerDepositListRec.m_szTitle, objLedgerDepositListRec.m_szForename, objLedgerDepositListRec.m_szSurname, String.Empty), 30, cUsrTxt.Txt("OK"), cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
          Else
            eRes = frmPopupBase.eButtonSelected.eButton1
          End If
          If eRes = frmPopupBase.eButtonSelected.eButton1 Then

            Dim dtSelBus As DateTime = cUtilities.MakeDate(gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year)
            Dim objRes2 As SoapApis.LedgerReference.cLedgerDepositResult = objLedgerReq.AddNewLedgerDeposit(dtSelBus.Day, dtSelBus.Month, dtSelBus.Year, Date.Now.Hour, Date.Now.Minute, objCurrentClerk.ClerkID, objCurrentClerk.Description, dValue, objLedgerDepositListRec, SoapApis.LedgerReference.eLedgerDepositTakeUseType.eTaken, iMediaNo, bRefund, szCurrency)
            If Not objRes2 Is Nothing Then
              If objRes2.m_eErrorCode <> SoapApis.LedgerReference.eNumErrorStatus.eOK Then
                objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                objMedRes.m_szText = objRes2.m_szMessage
                ' On a limit error the server message is replaced by one showing the limit and the
                ' overrun, worked out from the totals the server returned.
                If objRes2.m_eLedgerLimitError <> SoapApis.LedgerReference.enumLedgerLimitError.eOK Then
                  ' The balance after this sale is debits minus credits plus the value: debits
                  ' 150, credits 50 and a sale of 30 give 130.
                  Dim dAttemptingBalance As Double = objRes2.m_dTotalDebits - objRes2.m_dTotalCredits + dValue
                  Dim dAmountExceeded As Double = 0
                  ' Any other non-OK limit value keeps the server message already set above.
                  Select Case objRes2.m_eLedgerLimitError
                    Case SoapApis.LedgerReference.enumLedgerLimitError.eHitTotalLimit
                      ' With a total limit of 100, that balance of 130 is reported as exceeded by
                      ' 30.
                      dAmountExceeded = dAttemptingBalance - objRes2.m_dLedgerLimit
                      objMedRes.m_szText = "Ledger Limit Of " & FormatVal(objRes2.m_dLedgerLimit) & " Will Be Exceeded By " & FormatVal(dAmountExceeded)

                    Case SoapApis.LedgerReference.enumLedgerLimitError.eHitCustomerLimit
                      ' Same sum against the customer's own limit: a customer limit of 120 with a
                      ' balance of 130 is reported as exceeded by 10.
                      dAmountExceeded = dAttemptingBalance - objRes2.m_dCustomerLedgerLimit
                      objMedRes.m_szText = "Customer Ledger Limit Of " & FormatVal(objRes2.m_dCustomerLedgerLimit) & " Will Be Exceeded By " & FormatVal(dAmountExceeded)

                  End Select
                Else
                  objMedRes.m_szText = objRes2.m_szMessage


                End If

              Else
                ' The result fields use the same layout as the customer-number route, including
                ' the comma-separated string data.
                objMedRes.m_lTransID = objRes2.m_lRef
                objMedRes.m_szGuestName = MakeName(objLedgerDepositListRec.m_lCustomerNo, objLedgerDepositListRec.m_szTitle, objLedgerDepositListRec.m_szForename, objLedgerDepositListRec.m_szSurname)
                objMedRes.m_dValue = dValue
                objMedRes.m_szStringData1 = objRes2.m_lRef & "," & objRes2.m_lDetID & "," & objRes2.m_iBalType & "," & objLedgerDepositListRec.m_lCustomerNo
                objMedRes.m_szReference = objRes2.m_lRef
                objMedRes.m_szEmailAddress = objLedgerDepositListRec.m_szEmail
              End If
            Else
              objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
              objMedRes.m_szText = objLedgerReq.LastException
            End If

          Else
            objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
          End If

        ElseIf bAddNew = True Then

          ' New-ledger path: find or create a customer, create the ledger for them, then confirm
          ' and post. bAddEditCustomer records that the search form asked for a new customer
          ' instead of returning one.
          Dim bAddEditCustomer As Boolean = False
          Dim objCustomer As EposDatabase.cCustomerInfo = Nothing

          If bUnattended = False Then


            Dim objItem As CustomControl.RoundedListview.RoundedListViewItem = Nothing
            ' The search runs in ledger mode, and the eShowOldLedgerNumber flag is passed straight
            ' to the form.
            Dim frmSearch As New frmLoyaltyCustomerSearch(SoapApis.PosLinkLoyaltyWebService.eCustomerSearchType.eLedger, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowOldLedgerNumber), False, False)
            Dim szError As String = String.Empty
            ' Init can fail before the form is shown; its error text becomes the result text and
            ' the dialog is skipped.
            If frmSearch.Init(m_ObjBaseForm, szError) Then
              frmSearch.ShowDialog(m_ObjBaseForm)
              If frmSearch.DialogResult = DialogResult.OK Then
                objItem = frmSearch.SelectedItem
                ' A selected item without ItemData leaves objCustomer Nothing, which fails later
                ' without text.
                If Not objItem Is Nothing Then
                  If Not objItem.ItemData Is Nothing Then
                    objCustomer = objItem.ItemData
                  End If
                Else
                  ' No item selected while the form is in add-new mode means the operator wants to
                  ' create a customer.
                  If frmSearch.EditMode = frmLoyaltyCustomerSearch.eEditMode.eAddNew Then
                    bAddEditCustomer = True
                  End If
                End If
              Else
                objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
              End If
            Else
              objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
              objMedRes.m_szText = szError
            End If
            frmSearch.Dispose()
            frmSearch = Nothing
          Else
            objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
            objMedRes.m_szText = "Not Allowed In Unattended"
          End If

          ' The add/edit form runs only when the search asked for it, and its customer is saved
          ' through the loyalty service before any ledger is made.
          If bAddEditCustomer Then
            Dim frmAddEdit As New frmCustomerAddEdit(Nothing, cGlobalOptions.GetOption.LocationCode, gblOptions.szAppPath,
                                                   SoapApis.PosLinkLoyaltyWebService.eCustomerSearchType.eLedger, cGlobalOptions.GetOption.CompanyCode, gblOptions.cThisECR, False, False, Nothing,
                                                   False, SoapApis.PosLinkLoyaltyWebService.eUpdateMode.eCustomer)
            frmAddEdit.ShowDialog(m_ObjBaseForm)
            If frmAddEdit.DialogResult = DialogResult.OK Then
              Dim objTempCust As cCustomerInfo = frmAddEdit.SelectedCustomer
              If Not objTempCust Is Nothing Then
                objCustomer = objTempCust
                Dim objLoyaltyReq As New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                ' The customer is saved as a ledger customer under the current clerk and the
                ' terminal's business date.
                Dim objResLoyalty As SoapApis.Loyalty.AddCustomerResult = objLoyaltyReq.AddEditCustomer(SoapApis.PosLinkLoyaltyWebService.eCustomerSearchType.eLedger, objCustomer, objCurrentClerk.ClerkID, gblOptions.cThisECR.BusinessDate, True, SoapApis.PosLinkLoyaltyWebService.eUpdateMode.eCustomer)
                If Not objResLoyalty Is Nothing Then
                  If objResLoyalty.m_bError Then
                    objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                    objMedRes.m_szText = objResLoyalty.m_szError

                  Else
                    ' The server assigns the customer number, and copying it back lets the ledger
                    ' form and the confirmation prompt below show it.
                    objCustomer.m_lCustomerNo = objResLoyalty.m_lCustomerNo
                  End If
                Else
                  objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                  objMedRes.m_szText = objLoyaltyReq.LastException

                End If
                ' The loyalty request is disposed whether the save succeeded or failed.
                objLoyaltyReq.Dispose()
                objLoyaltyReq = Nothing

              Else
                objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
              End If
            Else
              objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
            End If
            frmAddEdit.Dispose()
            frmAddEdit = Nothing
          End If


          ' Posting needs a customer from either the search or the add/edit form, and a status
          ' still OK after any loyalty save.
          If objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            If Not objCustomer Is Nothing Then
              If bUnattended = False Then
                ' This form builds the new ledger record for the customer and the value;
                ' cancelling it leaves the record Nothing and fails without text.
                Dim frmLedger As New frmAddNewStockNetSelectLedgerDeposit(cGlobalOptions.GetOption.LocationCode, dValue, frmAddNewStockNetSelectLedgerDeposit.enumMode.eLedger, objCustomer)
                frmLedger.ShowDialog(m_ObjBaseForm)
                If frmLedger.DialogResult = DialogResult.OK Then
                  objLedgerDepositListRec = frmLedger.LedgerDepositListRec
                Else
                  objLedgerDepositListRec = Nothing
                End If

                frmLedger.Dispose()

                frmLedger = Nothing

                If Not objLedgerDepositListRec Is Nothing Then
                  Dim eRes As frmPopupBase.eButtonSelected
                  If bUnattended = False Then
                    ' The prompt names the customer from the customer record, while the result
                    ' fields below use the name fields of the ledger record.
                    eRes = SafeShowMsgBox("Add Ledger", "Add Ledger Sale Of " & FormatVal(dValue) & " To Customer" & vbNewLine & FormatCustomerName(objCustomer.m_lCustomerNo, objCustomer.m_szTitle, objCustomer.m_szFirstName, objCustomer.m_szLastName, String.Empty), 30, cUsrTxt.Txt("OK"), cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
                  Else
                    eRes = frmPopupBase.eButtonSelected.eButton1
                  End If
                  If eRes = frmPopupBase.eButtonSelected.eButton1 Then
                    Dim dtSelBus As DateTime = cUtilities.MakeDate(gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year)
                    Dim objRes2 As SoapApis.LedgerReference.cLedgerDepositResult = objLedgerReq.AddNewLedgerDeposit(dtSelBus.Day, dtSelBus.Month, dtSelBus.Year, Date.Now.Hour, Date.Now.Minute, objCurrentClerk.ClerkID, objCurrentClerk.Description, dValue, objLedgerDepositListRec, SoapApis.LedgerReference.eLedgerDepositTakeUseType.eTaken, iMediaNo, bRefund, szCurrency)
                    If Not objRes2 Is Nothing Then
                      If objRes2.m_eErrorCode <> SoapApis.LedgerReference.eNumErrorStatus.eOK Then
                        objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                        objMedRes.m_szText = objRes2.m_szMessage
                      Else
                        objMedRes.m_lTransID = objRes2.m_lRef
                        objMedRes.m_szGuestName = MakeName(objLedgerDepositListRec.m_lCustomerNo, objLedgerDepositListRec.m_szTitle, objLedgerDepositListRec.m_szForename, objLedgerDepositListRec.m_szSurname)
                        objMedRes.m_dValue = dValue

                        objMedRes.m_szReference = objRes2.m_lRef
                        objMedRes.m_szEmailAddress = objLedgerDepositListRec.m_szEmail
                        ' Same order as the other routes: reference, detail ID, balance type,
                        ' customer number.
                        objMedRes.m_szStringData1 = objRes2.m_lRef & "," & objRes2.m_lDetID & "," & objRes2.m_iBalType & "," & objLedgerDepositListRec.m_lCustomerNo

                      End If
                    Else
                      objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                      objMedRes.m_szText = objLedgerReq.LastException
                    End If
                  Else
                    objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                  End If
                Else
                  objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                End If
              Else
                'bunattended
                objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                objMedRes.m_szText = "Not Allowed In Unattended"
              End If
            Else
              objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
            End If
          End If


        Else
          objMedRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
        End If
      End If

    End If

    ' Reached on every path, since the method has a single return, so the request object is always
    ' disposed here.
    objLedgerReq.Dispose()
    objLedgerReq = Nothing
    Return objMedRes
  End Function

  ''' <summary>
  ''' True only when this terminal runs in customer-kiosk POS mode and the engine is not in menu,
  ''' program or report mode; with no ECR record it is False.
  ''' </summary>
  Private ReadOnly Property CustomerKioskScreen() As Boolean
    Get
      If gblOptions.cThisECR Is Nothing Then
        Return False
      Else
        If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.ePOSModeCustomerKiosk Then
          ' Every mode not listed here counts as a kiosk screen, so any new value added to eMode
          ' is treated as one unless it is added to these cases.
          Select Case CurrentMode
            Case EngineEnums.eMode.eMenu
              Return False
            Case EngineEnums.eMode.eProgramMode
              Return False
            Case EngineEnums.eMode.eReportMode
              Return False

            Case Else
              Return True
          End Select
        Else
          Return False
        End If
      End If
    End Get
  End Property

#End Region

End Class
