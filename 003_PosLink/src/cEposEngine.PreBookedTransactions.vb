' Loads pre-sold bookings from the data import web service into the current sale, and sells the
' PLUs that booked items resolve to. PreBookedTransaction_Function gets a booking header in one of
' three ways: from the caller, from a typed reference, or from a selection list. It rejects
' completed bookings and checks the booking's date and time window. It then either lets the clerk
' tick remaining units and records them, plus any deposit offset, through UpdatePreSalesBooking,
' or downloads the whole booking after a Yes/No confirm. Both routes end in HandlePreSalesDetRecs
' on success. SellPluPreSalesBooking sells one booked PLU at a per-unit price, runs it through the
' prompt-group upsell step first, and can then sell a relay-group PLU or switch keyboard. Each web
' call builds its own cEPOSDataImportRequests and disposes it after use.
Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Booking Selected"
    ''' <summary>
    ''' Returns the result of HandlePreSalesDetRecs when a booking is loaded and accepted. Otherwise
    ''' it returns KeyRet with ResultError and a message, or an untouched KeyRet when the clerk
    ''' backs out of the selection list, a popup or the item list.
    ''' </summary>
    Private Function PreBookedTransaction_Function(ByRef objJournal As CustomControl.CustomJournal, _
                                                   ByRef objTrans As EposDatabase.cTransaction, _
                                                   ByVal objRec As EposDatabase.cFunctionsRec, _
                                                   ByVal objExistingResult As SoapApis.EposDataImport.cPreSalesHeader, _
                                                   ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                                   ByRef objRearForm As CustomControl.frmRearScreen, _
                                                   ByVal bUnattended As Boolean, _
                                                   ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                                   ByRef objFromKeyboard As CustomControl.KeyboardControl, _
                                                   ByVal bFromMacro As Boolean, _
                                                   ByVal objRearDisplay As EposDatabase.cRearDisplay, _
                                                   ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, _
                                                   ByRef objCCTVDevice As EposDatabase.cCCTVDevice) As KEYRETURN_STRUCT
        ' Starts empty; each failure branch fills iRetCode and szText, and success replaces the
        ' whole value with the result of HandlePreSalesDetRecs.
        Dim KeyRet As New KEYRETURN_STRUCT
        Dim rstHeader As SoapApis.EposDataImport.cPreSalesHeader = Nothing
        ' Passed into GetPreSalesBookingDetail and read straight after it, so the call is what
        ' fills it; its m_eErrorCode decides whether the detail records are used.
        Dim objBookRef As SoapApis.EposDataImport.cPreSalesBookingResult = Nothing
        Dim arDetailRecs() As SoapApis.EposDataImport.cPreSalesDetail
        Dim szCustomerName As String = String.Empty
        ' Set only when the clerk picks Upgrade for a booking outside its window. It switches each
        ' row's description offset and displayed price to the upgrade fields, and is handed on to
        ' HandlePreSalesDetRecs.
        Dim bIsCrruptedBooking As Boolean = False
        'Filter Voucher/bookings by ?

        If Not objExistingResult Is Nothing Then
            ' A header supplied by the caller skips both the reference prompt and the selection
            ' list and goes straight to the completion and window checks.
            rstHeader = objExistingResult
        Else
            ' The flag object built from the function record supplies the search mode, the
            ' FilterRef prefix and the date range for the selection list.
            Dim objFlag As New EposDatabase.FunctionFlags.cPreBookedTransaction(objRec)
            Dim szBookingRef As String = String.Empty

            ' Two lookup modes: a typed reference sent to the web service, or a list the clerk
            ' picks from.
            If objFlag.GetFlag(EposDatabase.FunctionFlags.cPreBookedTransaction.Flags.SearchByBookingRef) = True Then
                Dim objEntry As New frmEntry(EposDatabase.cUsrTxt.Txt("Enter Voucher No"), EposDatabase.cMagCardConfig.eNumCardTypes.eTextType, 18, False, False, String.Empty)
                objEntry.ShowDialog(m_ObjBaseForm)
                ' Cancel leaves szBookingRef empty, which the length test below turns into an
                ' error with no text.
                If objEntry.DialogResult <> Windows.Forms.DialogResult.Cancel Then
                    szBookingRef = objEntry.ReturnString
                End If
                objEntry.Dispose()
                objEntry = Nothing

                If szBookingRef.Length > 0 Then
                    ' The configured prefix is put in front of what the clerk typed; for example,
                    ' prefix "AB" and entry "123" are sent as "AB123".
                    szBookingRef = objFlag.FilterRef & szBookingRef 'Add Filter Ref
                    Dim objRequests As New cEPOSDataImportRequests(EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                                                                   EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                                                                   mainModule.gblOptions.cThisECR, _
                                                                   mainModule.gblOptions.szAppPath, _
                                                                   EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, _
                                                                   EposDatabase.cGlobalOptions.GetOption.WebServicePassword, _
                                                                   mainModule.gblOptions.objLicenceInfo, _
                                                                   mainModule.gblOptions.szVersionString, _
                                                                   mainModule.gblOptions.objProxyDetails)
                    ' The header call returns a wrapper; the header is taken only when its error
                    ' code is eNoError, otherwise the service's own error text is reported.
                    Dim rstBooking As SoapApis.EposDataImport.cGetPreSalesHeaderResult = objRequests.GetPreSalesBookingHeader(EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                                                                                                                              EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                                                                                                                              szBookingRef, _
                                                                                                                              mainModule.gblOptions.cThisECR.EcrNo)
                    ' A Nothing wrapper means the call itself failed, so the request object's
                    ' LastException text becomes the message.
                    If Not rstBooking Is Nothing Then
                        If rstBooking.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.eNoError Then
                            rstHeader = rstBooking.m_objHeader
                        Else
                            KeyRet.bResetFunctionBarPage = False
                            KeyRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                            KeyRet.szText = rstBooking.m_szError
                        End If

                    Else
                        KeyRet.bResetFunctionBarPage = False
                        KeyRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                        KeyRet.szText = objRequests.LastException
                    End If
                    objRequests.Dispose()
                    objRequests = Nothing
                Else
                    ' Reached on Cancel or an empty entry; the error carries an empty message.
                    KeyRet.bResetFunctionBarPage = False
                    KeyRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                    KeyRet.szText = String.Empty
                End If

            Else
                'Let The User Select The Booking

                Dim objSelection As New frmSelectPreSalesBooking(objFlag.m_lDatesRange, _
                                                                mainModule.gblOptions.cThisECR.BusinessDate, _
                                                                objFlag.FilterRef, _
                                                                frmSelectPreSalesBooking.enumDisplayMode.ePreSalesBookings)
                ' The selection list is sized from the screen width, keeping 40 pixels clear.
                objSelection.Width = mainModule.gblOptions.ScreenRect.Width - 40

                objSelection.ShowDialog(m_ObjBaseForm)

                ' Only OK with a selected row sets rstHeader. Any other outcome leaves it Nothing,
                ' so the function returns KeyRet with no error set, unlike the typed-reference
                ' path.
                If objSelection.DialogResult = Windows.Forms.DialogResult.OK Then
                    If Not objSelection.SelectedListItem Is Nothing Then
                        rstHeader = objSelection.SelectedListItem.ItemData
                    End If
                End If

                objSelection.Dispose()
                objSelection = Nothing

            End If
        End If

        'Return Details Records
        If Not rstHeader Is Nothing Then
            ' A completed booking is rejected before any detail records are fetched or any web
            ' call is made.
            If rstHeader.m_bIsCompleted = True Then
                KeyRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                KeyRet.szText = EposDatabase.cUsrTxt.Txt("Booking #1 Is Already Complete", rstHeader.m_szBookingRef)

            Else
                'Make Sure Departure Date and Party Dates + times Are Correct
                'Party Dates And Party Time 000000 to 999999
                'Depart Dates And Departtime 000000

                If rstHeader.m_dtDepartDateTime < rstHeader.m_dtPartyDateTime Then
                    ' Pulls the depart time up to the party time so the window is never reversed;
                    ' for example, party on the 10th and depart on the 8th becomes a window of the
                    ' 10th only.
                    rstHeader.m_dtDepartDateTime = rstHeader.m_dtPartyDateTime
                End If

                ' Stays empty when the booking passes its date and time checks; otherwise it holds
                ' the allowed range as text, and that text both drives the alert below and fills
                ' its message.
                Dim szBetweenString As String = String.Empty

                ' After the clamp at 120, equal date-times also pass this test, so their date and
                ' time window is enforced as well.
                If rstHeader.m_dtDepartDateTime >= rstHeader.m_dtPartyDateTime Then
                    'ok Within The same Day? Or a peiod Of date ?
                    If EposDatabase.cUtilities.inDateRange(rstHeader.m_dtPartyDateTime, rstHeader.m_dtDepartDateTime) = True Then
                        'See If the Tiems Are correct
                        If EposDatabase.cUtilities.inTimeRange(rstHeader.m_iTimeFrom, rstHeader.m_iTimeTo) = False Then
                            ' The time range is tested only once the date range passes; a failure
                            ' reports the booking's m_iTimeFrom and m_iTimeTo formatted as times.
                            szBetweenString = EposDatabase.cUtilities.FormatTime(rstHeader.m_iTimeFrom) & " And " & _
                                              EposDatabase.cUtilities.FormatTime(rstHeader.m_iTimeTo)
                        End If

                    Else
                        ' On a date failure the message shows the party and depart dates, and the
                        ' time range is not checked.
                        szBetweenString = EposDatabase.cUtilities.FormatDateString(rstHeader.m_dtPartyDateTime, False, "/") & " And " & _
                                          EposDatabase.cUtilities.FormatDateString(rstHeader.m_dtDepartDateTime, False, "/")

                    End If
                End If

                'Alert USer ?

                Dim bEnableUpgradeMode As Boolean = True

                ' A non-empty range string means the booking failed its window; whether the clerk
                ' can still go on depends on m_bHasUpgradeItems.
                If szBetweenString.Length > 0 Then
                    If rstHeader.m_bHasUpgradeItems = True Then
                        ' Button 1 is Cancel and button 2 is Upgrade; the chosen button decides
                        ' whether loading stops or goes on in upgrade mode.
                        Select Case SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Error"), EposDatabase.cUsrTxt.Txt("Booking #1 Is Only Allowed Between #2 Upgrade This Ticket ?", rstHeader.m_szBookingRef, szBetweenString), 30, _
                                                               EposDatabase.cUsrTxt.Txt("Cancel"), EposDatabase.cUsrTxt.Txt("Upgrade"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)

                            Case frmPopupBase.eButtonSelected.eButton1
                                ' Cancel stops loading; KeyRet is left untouched, so no error text
                                ' is returned.
                                bEnableUpgradeMode = False

                            Case frmPopupBase.eButtonSelected.eButton2
                                ' Upgrade continues loading with bIsCrruptedBooking set, so
                                ' upgrade offsets and upgrade values are used when the rows are
                                ' built.
                                bIsCrruptedBooking = True
                                bEnableUpgradeMode = True
                                'Just continue loading

                        End Select
                    Else
                        ' Without upgrade items the clerk can only acknowledge the message, and
                        ' the booking is not loaded.
                        SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Error"), EposDatabase.cUsrTxt.Txt("Booking #1 Is Only Allowed Between #2", rstHeader.m_szBookingRef, szBetweenString), 30, _
                                                       EposDatabase.cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                        bEnableUpgradeMode = False
                    End If
                End If

                ' Acts as the go-ahead to load. It is true when the window check passed or the
                ' clerk chose Upgrade, and false after Cancel or the plain message.
                If bEnableUpgradeMode = True Then
                    ' Joins the names with a single space only when both are present; for example,
                    ' "Ann" and "Lee" give "Ann Lee", and an empty first name gives "Lee".
                    szCustomerName = rstHeader.m_szFirstName
                    If rstHeader.m_szLastName.Length > 0 Then
                        If szCustomerName.Length > 0 Then
                            szCustomerName &= " "
                        End If
                        szCustomerName &= rstHeader.m_szLastName
                    End If

                    'Voucher Already Downloaded ?
                    If rstHeader.m_bAllowPartialTrans = True Then
                        'Has Already Been Downloaded
                        Dim objRequests As New cEPOSDataImportRequests(EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                                                                       EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                                                                       mainModule.gblOptions.cThisECR, _
                                                                       mainModule.gblOptions.szAppPath, _
                                                                       EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, _
                                                                       EposDatabase.cGlobalOptions.GetOption.WebServicePassword, _
                                                                       mainModule.gblOptions.objLicenceInfo, _
                                                                       mainModule.gblOptions.szVersionString, _
                                                                       mainModule.gblOptions.objProxyDetails)
                        ' Partial mode fetches the details with False as the last argument, while
                        ' the full download path passes True; objBookRef carries the call's error
                        ' status back.
                        arDetailRecs = objRequests.GetPreSalesBookingDetail(EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                                                                               EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                                                                               rstHeader.m_szBookingRef, _
                                                                               objCurrentClerk.ClerkID, objBookRef, False)

                        ' A Nothing status object means the detail call failed, so LastException
                        ' is reported instead of a service error.
                        If Not objBookRef Is Nothing Then
                            If objBookRef.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.eNoError Then
                                Dim lItemCount As Integer = 0

                                ' With no detail records nothing is shown or updated, and KeyRet
                                ' stays empty.
                                If Not arDetailRecs Is Nothing AndAlso arDetailRecs.Length > 0 Then
                                    Dim frmList As New frmListSelection()
                                    Dim iTotalRemain As Integer = 0
                                    Dim dItemValue As Double = 0
                                    Dim dActualUnitPrice As Double = 0

                                    ' Four columns are set up, and column 4 is the toggle column
                                    ' that shows SELL on ticked rows. Only the selected rows are
                                    ' collected after the dialog closes.
                                    frmList.AddCol(1, "XXXXXX", "Item")
                                    frmList.AddCol(2, "XXXXXXXXXXXXXXXXXXXXXXXX", "Description")
                                    frmList.AddCol(3, "XXXXXX", "Value")
                                    frmList.AddCol(4, "XXXXXX", "Sell ?")
                                    frmList.ShowHeaders = True
                                    frmList.DisableDoubleClick = True
                                    frmList.SetToggleCol(4, "SELL", "")

                                    ' Only booking items become rows here; payment and header
                                    ' records are left for the deposit allocation after the
                                    ' selection.
                                    For Each DItem As SoapApis.EposDataImport.cPreSalesDetail In arDetailRecs
                                        Select Case DItem.m_eItemType
                                            Case SoapApis.EposDataImport.enumPreSalesItemType.ePreSalesBookingItem
                                                ' Remaining units are the quantity less
                                                ' m_dTotalValueUsed, and CInt rounds any fraction;
                                                ' for example, qty 5 with 2 used gives 3 rows.
                                                iTotalRemain = CInt(DItem.m_iQty - DItem.m_dTotalValueUsed)

                                                If iTotalRemain > 0 Then
                                                    Dim lOptToUse As Long
                                                    ' In upgrade mode the description comes from
                                                    ' m_lUpgradeOffset, falling back to m_lOffset when
                                                    ' that is below 1. The Item column always shows
                                                    ' m_lOffset.
                                                    If bIsCrruptedBooking = True Then
                                                        lOptToUse = DItem.m_lUpgradeOffset
                                                        If lOptToUse < 1 Then
                                                            lOptToUse = DItem.m_lOffset
                                                        End If

                                                    Else
                                                        lOptToUse = DItem.m_lOffset
                                                    End If

                                                    ' Worked before the row loop so it stays the
                                                    ' original per-unit value even though the loop
                                                    ' overwrites m_dTotalValue; for example, total 20
                                                    ' and qty 4 give 5.
                                                    dItemValue = DItem.m_dTotalValue / DItem.m_iQty

                                                    If bIsCrruptedBooking = True Then
                                                        ' This is only the price shown in the Value column.
                                                        ' In upgrade mode it comes from m_dUpgradeValue,
                                                        ' while the amount later summed and posted is
                                                        ' m_dTotalValue.
                                                        dActualUnitPrice = DItem.m_dUpgradeValue / DItem.m_iQty
                                                    Else
                                                        dActualUnitPrice = DItem.m_dTotalValue / DItem.m_iQty
                                                    End If


                                                    ' Adds one row per remaining unit so the clerk can
                                                    ' untick single units rather than a whole line.
                                                    For iLoop As Integer = 1 To iTotalRemain
                                                        Dim lstItem As New CustomControl.RoundedListview.RoundedListViewItem
                                                        lstItem.SetItem(1, 1, DItem.m_lOffset)
                                                        lstItem.SetItem(2, 1, GetItemDescription(lOptToUse, DItem.m_eItemType))
                                                        lstItem.SetItem(3, 1, FormatVal(dActualUnitPrice))
                                                        lstItem.SetItem(4, 1, String.Empty)
                                                        ' Every unit starts ticked, so pressing OK without
                                                        ' changes sells everything that remains.
                                                        lstItem.ToggleState = True 'Auto Tick
                                                        ' Every row for this detail holds the same DItem
                                                        ' object, which now carries the per-unit value. For
                                                        ' example, total 20 and qty 4 leave m_dTotalValue at
                                                        ' 5, and each ticked row later adds 5.
                                                        DItem.m_dTotalValue = dItemValue 'Make sure it is adjusted by 1 item
                                                        lstItem.ItemData = DItem
                                                        frmList.AddItem(lstItem)
                                                        lItemCount += 1
                                                    Next
                                                End If


                                            Case Else

                                        End Select
                                    Next


                                    ' When no rows were added, DialogResult is forced to OK
                                    ' without showing the list, so the update and hand-off below
                                    ' still run rather than being skipped.
                                    If lItemCount = 0 Then
                                        SafeShowMsgBox("Error", "There Are No Items For This Booking", 20, EposDatabase.cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                        frmList.DialogResult = Windows.Forms.DialogResult.OK
                                    Else
                                        frmList.ShowDialog(m_ObjBaseForm)  'GET The list Of Items Selected To sell
                                    End If

                                    ' Cancel on the item list skips the update entirely and leaves
                                    ' KeyRet untouched.
                                    If frmList.DialogResult = Windows.Forms.DialogResult.OK Then
                                        'OK Only Send The Ones that are selected !
                                        Dim objDetailItem As SoapApis.EposDataImport.cPreSalesDetail
                                        ' Totals the per-unit m_dTotalValue of the ticked rows,
                                        ' converted from Double to Decimal; it is also the amount
                                        ' sent to UpdatePreSalesBooking.
                                        Dim dTotalPayment As Decimal = 0

                                        ' Starts as Nothing and is built up through AddPostItem,
                                        ' first with the ticked units and then with any deposit
                                        ' entries; it is then sent both to the service and to
                                        ' HandlePreSalesDetRecs.
                                        Dim arSelectedItems() As SoapApis.EposDataImport.cPreSalesDetail = Nothing

                                        ' Each ticked row adds a separate entry with quantity 1
                                        ' and its per-unit value, so several units of one detail
                                        ' appear as several entries that point to the same object.
                                        For Each lstItem As CustomControl.RoundedListview.RoundedListViewItem In frmList.SelectedItems
                                            objDetailItem = lstItem.ItemData
                                            dTotalPayment += objDetailItem.m_dTotalValue
                                            AddPostItem(arSelectedItems, objDetailItem, 1, _
                                                        1, objDetailItem.m_dTotalValue)
                                        Next

                                        'Check Header For Deposits
                                        Dim dDepositPayments As Decimal = 0
                                        Dim objBalPayAvailable As SoapApis.EposDataImport.cPreSalesBookingResult

                                        ' dDepositPayments sums the remaining value of every
                                        ' payment and header record to decide whether 296 runs.
                                        ' It acts only as a gate; the actual amounts are worked
                                        ' out again in the loop at 304.
                                        For Each objDetailItem In arDetailRecs
                                            ' Both payment records and the header record count as
                                            ' money already taken, each by its unused part (total
                                            ' less used).
                                            Select Case objDetailItem.m_eItemType
                                                Case SoapApis.EposDataImport.enumPreSalesItemType.ePreSalesPayment 'PayAll
                                                    dDepositPayments += objDetailItem.m_dTotalValue - objDetailItem.m_dTotalValueUsed

                                                Case SoapApis.EposDataImport.enumPreSalesItemType.ePreSalesHeader 'Deposits
                                                    dDepositPayments += objDetailItem.m_dTotalValue - objDetailItem.m_dTotalValueUsed

                                                Case Else

                                            End Select

                                        Next

                                        ' Spreads the ticked total over the unused deposit amounts
                                        ' in record order. For example, a total of 30 with
                                        ' deposits of 20 and 15 unused posts 20, then 10, and then
                                        ' stops.
                                        If dDepositPayments > 0 Then
                                            '(PayAll Account Only
                                            'changed to ePreSalesPayment
                                            Dim dTotalRemainingBalance As Decimal = dTotalPayment
                                            Dim dPayItemValUsed, dBalLeft As Decimal

                                            dBalLeft = 0

                                            For Each objDetailItem In arDetailRecs

                                                ' Reset for every record so that booking items and
                                                ' other record types post nothing in this loop.
                                                dBalLeft = 0

                                                Select Case objDetailItem.m_eItemType
                                                    Case SoapApis.EposDataImport.enumPreSalesItemType.ePreSalesPayment
                                                        dPayItemValUsed = objDetailItem.m_dTotalValue - objDetailItem.m_dTotalValueUsed
                                                        If dPayItemValUsed > 0 Then
                                                            ' Takes the smaller of the deposit's unused part and
                                                            ' the balance still to cover, so no deposit entry is
                                                            ' ever larger than what remains.
                                                            If dPayItemValUsed >= dTotalRemainingBalance Then
                                                                dBalLeft = dTotalRemainingBalance
                                                            Else
                                                                dBalLeft = dPayItemValUsed
                                                            End If
                                                        End If

                                                    Case SoapApis.EposDataImport.enumPreSalesItemType.ePreSalesHeader
                                                        dPayItemValUsed = objDetailItem.m_dTotalValue - objDetailItem.m_dTotalValueUsed
                                                        If dPayItemValUsed > 0 Then
                                                            If dPayItemValUsed >= dTotalRemainingBalance Then
                                                                dBalLeft = dTotalRemainingBalance
                                                            Else
                                                                dBalLeft = dPayItemValUsed
                                                            End If
                                                        End If


                                                    Case Else

                                                End Select


                                                If dBalLeft > 0 Then
                                                    ' Each deposit entry is posted with its used amount
                                                    ' as both the fourth and fifth arguments, and the
                                                    ' balance still to cover is reduced by the same
                                                    ' amount.
                                                    dTotalRemainingBalance -= dBalLeft
                                                    AddPostItem(arSelectedItems, objDetailItem, 1, _
                                                                dBalLeft, dBalLeft)
                                                End If

                                                ' Stops once the ticked total is covered. With a
                                                ' zero total this fires on the first record, so no
                                                ' deposit entries are posted.
                                                If dTotalRemainingBalance = 0 Then
                                                    Exit For
                                                End If
                                            Next

                                        End If

                                        ' Sends the header, the ticked units plus any deposit
                                        ' entries, and the ticked total before any deposit is
                                        ' taken off.
                                        objBalPayAvailable = objRequests.UpdatePreSalesBooking(EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                                                                                               rstHeader, arSelectedItems, dTotalPayment)

                                        If Not objBalPayAvailable Is Nothing Then
                                            If objBalPayAvailable.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.eNoError Then
                                                ' On success only the selected and deposit entries
                                                ' are handed on, not the full detail list.
                                                KeyRet = HandlePreSalesDetRecs(mainModule.gblOptions.cThisECR, objJournal, objTrans, rstHeader, szCustomerName, arSelectedItems, bIsCrruptedBooking, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objFromKeyboard, bFromMacro, objRearDisplay, objSalesBroadcast, objCCTVDevice)

                                            Else
                                                KeyRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                KeyRet.szText = objBalPayAvailable.m_szError
                                            End If

                                        Else
                                            KeyRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                            ' A Nothing update result means the call failed, so
                                            ' LastException is reported.
                                            KeyRet.szText = objRequests.LastException
                                        End If

                                    End If

                                    frmList.Dispose()
                                    frmList = Nothing
                                End If

                            Else
                                KeyRet.bResetFunctionBarPage = False
                                KeyRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                KeyRet.szText = objBookRef.m_szError

                            End If

                        Else
                            KeyRet.bResetFunctionBarPage = False
                            KeyRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                            KeyRet.szText = objRequests.LastException

                        End If
                        ' The same request object serves both the detail fetch and the update, so
                        ' it is disposed only after both are done.
                        objRequests.Dispose()
                        objRequests = Nothing

                    Else
                        ' Used when partial selling is off. The whole booking is downloaded only
                        ' after a Yes on this confirm, which shows the customer name on a second
                        ' line; No leaves KeyRet untouched.
                        If SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Confirm"), EposDatabase.cUsrTxt.Txt("Download Booking #1", _
                                                                                                         rstHeader.m_szBookingRef) & vbNewLine & szCustomerName, 30, EposDatabase.cUsrTxt.Txt("Yes"), _
                                                                                                         EposDatabase.cUsrTxt.Txt("No"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton1 Then
                            Dim objRequests As New cEPOSDataImportRequests(EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                                                                           EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                                                                           mainModule.gblOptions.cThisECR, _
                                                                           mainModule.gblOptions.szAppPath, _
                                                                           EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, _
                                                                           EposDatabase.cGlobalOptions.GetOption.WebServicePassword, _
                                                                           mainModule.gblOptions.objLicenceInfo, _
                                                                           mainModule.gblOptions.szVersionString, _
                                                                           mainModule.gblOptions.objProxyDetails)
                            ' Fetched with True as the last argument; every returned record goes
                            ' to HandlePreSalesDetRecs with no item list and no
                            ' UpdatePreSalesBooking call.
                            arDetailRecs = objRequests.GetPreSalesBookingDetail(EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                                                                                EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                                                                                rstHeader.m_szBookingRef, _
                                                                                objCurrentClerk.ClerkID, objBookRef, True)

                            If Not objBookRef Is Nothing Then
                                If objBookRef.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.eNoError Then
                                    KeyRet = HandlePreSalesDetRecs(mainModule.gblOptions.cThisECR, objJournal, objTrans, rstHeader, szCustomerName, arDetailRecs, bIsCrruptedBooking, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objFromKeyboard, bFromMacro, objRearDisplay, objSalesBroadcast, objCCTVDevice)

                                Else
                                    KeyRet.bResetFunctionBarPage = False
                                    KeyRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    KeyRet.szText = objBookRef.m_szError

                                End If

                            Else
                                KeyRet.bResetFunctionBarPage = False
                                KeyRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                KeyRet.szText = objRequests.LastException
                            End If

                            objRequests.Dispose()
                            objRequests = Nothing
                        End If

                    End If
                End If
            End If
        End If

        ' Reached by every path through the function; earlier branches set KeyRet but never return
        ' early.
        Return KeyRet
    End Function
#End Region

    ''' <summary>
    ''' Sells iQty of one booked PLU at dTotalValue shared over the units, tagged with
    ''' lPreSalesDetID. It first runs the prompt-group step, which can swap in an upsell PLU and
    ''' price, add a relay-group PLU, or open a linked keyboard.
    ''' </summary>
    Private Function SellPluPreSalesBooking(ByVal objThisEcr As EposDatabase.cECRRec, _
                                            ByRef objJournal As CustomControl.CustomJournal, _
                                            ByRef objTrans As EposDatabase.cTransaction, _
                                            ByVal lPluNo As Long, ByVal iQty As Integer, ByVal dTotalValue As Double, _
                                            ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                            ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                            ByRef objRearForm As CustomControl.frmRearScreen, _
                                            ByVal bUnattended As Boolean, _
                                            ByVal lPreSalesDetID As Long, _
                                            ByVal objClerkSecurity As EposDatabase.cClerkSecurityRec, _
                                            ByRef objFromKeyboard As CustomControl.KeyboardControl, _
                                            ByVal objSalesBroadcast As EposDatabase.cSalesBroadcast, _
                                            ByVal objRearDisplay As EposDatabase.cRearDisplay, _
                                            ByVal objCCTVDevice As EposDatabase.cCCTVDevice) As KEYRETURN_STRUCT


        ' The PLU comes from the cache by number; if none is found the function returns an empty
        ' KeyRet and sells nothing.
        Dim objPluRec As EposDatabase.cPluRec = New EposDatabase.cPlu().FindCache(lPluNo)
        Dim dSinglePrice As Double
        ' Starts at the transaction's price level and is replaced by the level reported by
        ' GetPluValue whenever another PLU is priced.
        Dim lPriceLevelUsed As Integer = objTrans.PriceLevel
        Dim objupsell As cDisplayPromptGroupsResult

        Dim KeyRet As New KEYRETURN_STRUCT

        ' A zero or negative quantity sells nothing, and this check also keeps the price division
        ' below from dividing by zero.
        If iQty > 0 Then
            If Not objPluRec Is Nothing Then

                If dTotalValue = 0 Then
                    dSinglePrice = 0
                Else
                    ' The per-unit price is rounded to 2 places; for example, 10 over 3 units
                    ' gives 3.33.
                    dSinglePrice = Math.Round(dTotalValue / iQty, 2)
                End If

                '----- Check for upsell --------
                objupsell = DisplayPromptGroups(objJournal, iQty, objTrans, objPluRec, lPriceLevelUsed, 1, dSinglePrice, 0, bUnattended)

                ' Any error text from the prompt groups stops the sale before anything is added to
                ' the transaction.
                If objupsell.m_szError.Length > 0 Then
                    KeyRet.szText = objupsell.m_szError
                    KeyRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                    Return KeyRet
                End If

                ' The price returned by the prompt-group step replaces the computed price even
                ' when no upsell PLU was chosen.
                dSinglePrice = objupsell.m_dPluPrice
                If Not objupsell.m_objUpselPluRec Is Nothing Then
                    'we are upselling
                    'The new price is being passed in, so we can ignore the price level by calling sellplu with price level 0

                    If Not objupsell.m_objSelItem Is Nothing Then
                        ' UpSell and VoucherUpsell are handled the same way: the chosen PLU
                        ' replaces the booked one and is repriced at the transaction's price
                        ' level.
                        If objupsell.m_objSelItem.m_ePromptType = EposDatabase.cPrompGroupsDetail.ePromptType.UpSell Then
                            'swap the plu
                            objPluRec = objupsell.m_objUpselPluRec
                            'get the price of the new plu
                            Dim dResult As cGetPluValueResult = GetPluValue(objTrans, objTrans.PriceLevel, objupsell.m_objUpselPluRec, 0)
                            lPriceLevelUsed = dResult.m_iPriceLevelUsed
                            dSinglePrice = dResult.m_dPrice
                        End If

                        If objupsell.m_objSelItem.m_ePromptType = EposDatabase.cPrompGroupsDetail.ePromptType.VoucherUpsell Then
                            'swap the plu
                            objPluRec = objupsell.m_objUpselPluRec
                            'get the price of the new plu
                            Dim dResult As cGetPluValueResult = GetPluValue(objTrans, objTrans.PriceLevel, objupsell.m_objUpselPluRec, 0)
                            lPriceLevelUsed = dResult.m_iPriceLevelUsed
                            dSinglePrice = dResult.m_dPrice
                        End If
                    End If
                End If

                ' When m_bIgnorePLU is set the main sale is skipped, but the relay-group and
                ' keyboard handling below still runs.
                If objupsell.m_bIgnorePLU = False Then
                    'if we are upselling then the price is the new price being passed in
                    SellPlu(objJournal, objTrans, iQty, objPluRec, dSinglePrice, Nothing, _
                            String.Empty, False, True, 0, False, -1, -1, 0, objupsell.m_iModifierNo, String.Empty, False, True, _
                            lPriceLevelUsed, 0, String.Empty, False, 0, 0, False, objCurrentClerk, objKeyEventArgs, False, _
                            objRearForm, bUnattended, objThisEcr.EcrLocation, lPreSalesDetID, String.Empty, objClerkSecurity, True, _
                            objFromKeyboard, EposDatabase.cTransItem.eAddSource.eNone, objSalesBroadcast, objRearDisplay, objCCTVDevice, _
                            objThisEcr, String.Empty, 0, True, Nothing)
                End If

                If Not objupsell.m_objSelItem Is Nothing Then
                    Select Case objupsell.m_objSelItem.m_ePromptType
                        ' Sells one unit of the relay PLU, priced by GetPluValue with 1 as the
                        ' last argument. The swap above happens only for UpSell and VoucherUpsell,
                        ' so objPluRec here is still the cached PLU, and its number is passed in
                        ' this call. 0 takes the place of lPreSalesDetID, so only the main sale
                        ' carries the detail ID.
                        Case EposDatabase.cPrompGroupsDetail.ePromptType.RelayPluGrp
                            'going to groups
                            If Not objupsell.m_objUpselPluRec Is Nothing Then
                                'swap the plu
                                'get the price of the new plu
                                Dim dResult As cGetPluValueResult = GetPluValue(objTrans, objTrans.PriceLevel, objupsell.m_objUpselPluRec, 1)
                                lPriceLevelUsed = dResult.m_iPriceLevelUsed
                                dSinglePrice = dResult.m_dPrice

                                SellPlu(objJournal, objTrans, 1, objupsell.m_objUpselPluRec, dSinglePrice, Nothing, _
                                        String.Empty, False, True, 0, False, -1, objPluRec.m_lPluNo, 0, objupsell.m_iModifierNo, _
                                        String.Empty, False, True, _
                                        lPriceLevelUsed, 0, String.Empty, False, 0, 0, False, objCurrentClerk, objKeyEventArgs, False, _
                                        objRearForm, bUnattended, objThisEcr.EcrLocation, 0, String.Empty, objClerkSecurity, True, _
                                        objFromKeyboard, EposDatabase.cTransItem.eAddSource.eNone, objSalesBroadcast, objRearDisplay, objCCTVDevice, _
                                        objThisEcr, String.Empty, 0, True, Nothing)

                                'get the first item in the relay group
                            End If

                        Case EposDatabase.cPrompGroupsDetail.ePromptType.LinkToMainKeyboardGrp
                            ' The keyboard switch is skipped while a condiment main key is active
                            ' on the transaction.
                            If objTrans.ActiveCondiment.MainPluKey = String.Empty Then
                                'going to main keyboard
                                Dim objKeybHeader As EposDatabase.cKeyboardHeadRec = Nothing
                                ' The main keyboard header is looked up only when the terminal is
                                ' not in SingleStep mode, so in SingleStep mode this link type
                                ' never switches keyboard.
                                If objThisEcr.PosMode <> EposDatabase.cECRRec.eNumPosMode.SingleStep Then
                                    'use the main keyboard
                                    objKeybHeader = m_rstMainKeyboardHead.FindCache(EposDatabase.cKeyboardHeadRec.eKeyBoardType.eMainKeyb, CInt(objupsell.m_objSelItem.m_lOffset))
                                End If

                                If Not objKeybHeader Is Nothing Then
                                    ' The header only decides whether the switch happens;
                                    ' SafeInitMainKeyboard gets the offset, not the header.
                                    SafeInitMainKeyboard(CLng(objupsell.m_objSelItem.m_lOffset), True, True, False, objTrans, 1)
                                End If
                            End If

                        Case EposDatabase.cPrompGroupsDetail.ePromptType.LinkToCondimentGrp
                            If objTrans.ActiveCondiment.MainPluKey = String.Empty Then
                                'going to condiment keyboard
                                Dim objKeybHeader As EposDatabase.cKeyboardHeadRec = Nothing
                                ' The reverse of the main keyboard case: the condiment header is
                                ' looked up only in SingleStep mode, and the same
                                ' SafeInitMainKeyboard call follows when it is found.
                                If objThisEcr.PosMode = EposDatabase.cECRRec.eNumPosMode.SingleStep Then
                                    'use the Condiment keyboard
                                    objKeybHeader = m_rstMainKeyboardHead.FindCache(EposDatabase.cKeyboardHeadRec.eKeyBoardType.eCondimentKeyb, CInt(objupsell.m_objSelItem.m_lOffset))
                                End If

                                If Not objKeybHeader Is Nothing Then
                                    SafeInitMainKeyboard(CLng(objupsell.m_objSelItem.m_lOffset), True, True, False, objTrans, 1)
                                End If
                            End If

                    End Select
                End If
            End If
        End If
        ' KeyRet is filled only on a prompt-group error; every other path returns it as a fresh,
        ' unset structure.
        Return KeyRet

    End Function

End Class
