' Runs the PlayLink booking key. It loads the bookings for the business date and lets the clerk
' create a booking, edit one or check one in, sending each change to the booking service through
' UpdatePlayLinkBookingToStockNet. The PLUs that belong to a PlayLink group are priced once and
' passed to the availability form. A confirmed booking can add a deposit sale to the open
' transaction. Checking in a pulled booking sells its products and payments into the transaction,
' stores a local completed header and writes a line to the PlayLink sales file. A second function
' only shows the current guests on a full-screen form, and both return their outcome in a
' KEYRETURN_STRUCT.
Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Runs the whole booking flow through modal forms and returns its outcome; failures set
    ''' iRetCode to ResultError, with a message in szText on most paths. The screens follow a fixed
    ''' order: the booking list chooses a new booking (Yes), an existing one (OK) or nothing
    ''' (Cancel), and then an availability form yields objBookingRec. Only a non-Nothing
    ''' objBookingRec reaches the service update, deposit and check-in steps.
    ''' </summary>
    Private Function PlayLinkBookings_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, bUnattended As Boolean, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objFromKeyboard As CustomControl.KeyboardControl, ByVal objSalesBroadcast As EposDatabase.cSalesBroadcast, ByVal objRearDisplay As EposDatabase.cRearDisplay, ByVal objCCTVDevice As EposDatabase.cCCTVDevice) As KEYRETURN_STRUCT

        Dim objPlayLinkArea As New EposDatabase.cPlayLinkAreas
        Dim lAreaCount As Long
        Dim objReturn As KEYRETURN_STRUCT
        Dim objFrmBookings As frmPlayLinkBooking
        Dim objReturnBook As SoapApis.PlayLinkReference.cGetPlayLinkBookingsResult
        ' objBookingRec is the single hand-off between the forms and the service calls; it stays
        ' Nothing when a dialog is cancelled or fails to load, and that skips every later step.
        Dim objBookingRec As EposDatabase.cPlayLinkBookingsHead.cPlayLinkBookingAvailabilityRec
        Dim objHeader As SoapApis.PlayLinkReference.cPlayLinkBookingHeadRec = Nothing
        Dim objDialogRet As DialogResult
        ' Marks an edit of a booking picked from the list; it skips the confirmation prompt and
        ' changes which service results are reported to the clerk.
        Dim bExisting As Boolean = False
        ' Set only when the edit form closes with Abort, which sends the booking down the check-in
        ' update instead of the save path.
        Dim bCheckIn As Boolean = False
        Dim objPlu As New EposDatabase.cPlu
        ' Keyed by PLU number, with one cPlayLinkPluRec per PlayLink PLU; the same lookup is
        ' passed to both availability forms.
        Dim objPluLookUp As SortedList = New SortedList
        Dim objNewRow As EposDatabase.cPluRec

        Dim objNewPlu As frmPlayLinkBookingAvailability.cPlayLinkPluRec

        Dim objPlayLinkGroup As New EposDatabase.cPlayLinkGroups

        Dim objPlayLinkGroupRec As EposDatabase.cPlayLinkGroups.cPlayLinkGroupsRec = Nothing

        Dim objValue As cGetPluValueResult

        objReturn = New KEYRETURN_STRUCT

        objReturn.szJournalText = String.Empty
        objReturn.szText = String.Empty

        ' Starts as success; later stages test it before going on, so any step that sets
        ' ResultError stops the deposit and check-in stages.
        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK

        ' Counts all area rows; with none there is nothing to book against, and the function
        ' returns an error without showing any form.
        lAreaCount = objPlayLinkArea.Count("*")

        If lAreaCount > 0 Then
            ' The list form is built for this ECR's business date and must load its bookings
            ' through InitBookings before it is shown; if the load fails it is disposed without
            ' being shown.
            objFrmBookings = New frmPlayLinkBooking(True, gblOptions.cThisECR.BusinessDate)

            objReturnBook = objFrmBookings.InitBookings()

            If objReturnBook.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.eNumSuccess Then
                objHeader = Nothing

                objFrmBookings.ShowDialog(m_ObjBaseForm)

                ' The dialog result, selected header and chosen date are read before Dispose
                ' because they are needed after the form is gone: the date seeds the availability
                ' form and the header is required for an edit.
                objDialogRet = objFrmBookings.DialogResult

                objHeader = objFrmBookings.SelectedHeader
                Dim dtSel As DateTime = objFrmBookings.SelDate

                objFrmBookings.Dispose()

                objFrmBookings = Nothing

                objBookingRec = Nothing

                ' Builds the PLU lookup after the list form closes, even when it was cancelled;
                ' only PLUs with a PlayLink group above zero are read.
                If objPlu.Open("Select * From Plus Where PlayLinkGroup > 0") Then

                    Do Until objPlu.EOF

                        ' SortedList.Add throws on a duplicate key, so a PLU number that appears
                        ' twice is taken from its first row only.
                        If objPluLookUp.ContainsKey(objPlu.LongValue("PLUNo")) = False Then

                            ' Only PLUs found in the cache are used; a row without a cached record
                            ' is skipped and never offered on the availability form.
                            objNewRow = objPlu.FindCache(objPlu.LongValue("PLUNo"))

                            If Not objNewRow Is Nothing Then

                                ' Prices one unit at the price level in force for this transaction
                                ' and ECR; the price and the level actually used are stored, and
                                ' the price is also formatted as the text for the bottom-left
                                ' corner.
                                objValue = GetPluValue(Nothing, ThisPriceLevel(objTrans, gblOptions.cThisECR), objNewRow, 1)

                                objNewPlu = New frmPlayLinkBookingAvailability.cPlayLinkPluRec
                                objNewPlu.m_lPluNo = objPlu.LongValue("PLUNo")
                                objNewPlu.m_szDescription = objPlu.StringValue("Description")
                                objNewPlu.m_dPrice = objValue.m_dPrice
                                objNewPlu.m_iPriceLevel = objValue.m_iPriceLevelUsed
                                objNewPlu.m_lPlayLinkGroup = objNewRow.PlayLinkGroup

                                objNewPlu.m_szBottomLeftText = FormatVal((objValue.m_dPrice))

                                ' Capacity unit, deposit value and deposit type come from the
                                ' cached group record; if the group is not found, those fields
                                ' keep the defaults of a new cPlayLinkPluRec.
                                objPlayLinkGroupRec = objPlayLinkGroup.FindCache(objNewRow.PlayLinkGroup)

                                If objPlayLinkGroupRec IsNot Nothing Then

                                    objNewPlu.m_iCapacityUnit = objPlayLinkGroupRec.CapacityUnit
                                    objNewPlu.m_dDepositValue = objPlayLinkGroupRec.DepositValue
                                    objNewPlu.m_eDepositType = objPlayLinkGroupRec.DepositType

                                End If

                                objPluLookUp.Add(objNewPlu.m_lPluNo, objNewPlu)

                            End If

                        End If

                        objPlu.MoveNext()

                    Loop

                End If

                ' Close is called whether or not Open succeeded; objPlu is reopened later for the
                ' deposit PLU and reused for product lookups at check-in.
                objPlu.Close()

                ' Dialog results other than Cancel, Yes and OK leave objBookingRec Nothing, so
                ' nothing further happens.
                Select Case objDialogRet

                    Case DialogResult.Cancel

                        objBookingRec = Nothing

                    ' Yes means a new booking: the availability form gets no header, so it starts
                    ' empty on the date chosen in the list.
                    Case DialogResult.Yes
                        Dim objFrmAvailability As frmPlayLinkBookingAvailability
                        Dim objAvailabiityDataReturn As SoapApis.PlayLinkReference.cGetPlayLinkBookingsDetailResult
                        Dim lArea As Long
                        Dim iQty As Integer
                        Dim dtSlot As DateTime

                        ' Passes the PLU lookup, the current session, journal and main keyboard to
                        ' the form; the edit path uses the same arguments with the selected header
                        ' added.
                        objFrmAvailability = New frmPlayLinkBookingAvailability(dtSel, Nothing, gblOptions.cThisECR.BusinessDate, objPluLookUp, GetCurrentSession, objJournal, MainKeyboard)

                        objAvailabiityDataReturn = objFrmAvailability.InitBooking()

                        Const cnMinimumWidth As Integer = 150

                        ' Scales the form to fit the working area, keeping a width of at least
                        ' 150, before it is shown.
                        Dim objSizeControls As Size = EposDatabase.cUtilities.ScaleDimensions(objFrmAvailability.Size, WorkingArea, cnMinimumWidth)

                        objFrmAvailability.Size = objSizeControls

                        ' If the availability data cannot be loaded, the service's error text is
                        ' returned and the form is never shown.
                        If objAvailabiityDataReturn.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.eNumSuccess Then

                            objFrmAvailability.ShowDialog(m_ObjBaseForm)

                            objDialogRet = objFrmAvailability.DialogResult

                            Select Case objDialogRet

                                Case DialogResult.OK

                                    ' Only an OK close yields a booking record to save; any other
                                    ' close leaves objBookingRec Nothing.
                                    objBookingRec = objFrmAvailability.ReturnData

                                    lArea = objFrmAvailability.SelectedArea.m_iOffset
                                    iQty = objFrmAvailability.Quantity
                                    dtSlot = objFrmAvailability.SelectedSlot.m_dtStartTime

                            End Select

                        Else

                            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objReturn.szText = objAvailabiityDataReturn.m_szError

                        End If

                        objFrmAvailability.Dispose()

                        objFrmAvailability = Nothing

                    ' OK from the list means a booking was selected for editing; with no selected
                    ' header there is nothing to edit, and the function returns success without
                    ' doing anything.
                    Case DialogResult.OK

                        bExisting = True

                        If Not objHeader Is Nothing Then
                            Dim objEditBooking As frmPlayLinkBookingAvailability
                            Dim objAvailabiityDataReturn As SoapApis.PlayLinkReference.cGetPlayLinkBookingsDetailResult

                            objEditBooking = New frmPlayLinkBookingAvailability(dtSel, objHeader, gblOptions.cThisECR.BusinessDate, objPluLookUp, GetCurrentSession, objJournal, MainKeyboard)

                            objAvailabiityDataReturn = objEditBooking.InitBooking()

                            If objAvailabiityDataReturn.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.eNumSuccess Then

                                objEditBooking.ShowDialog(m_ObjBaseForm)

                                ' OK returns the edited booking for saving and Abort returns it
                                ' for check-in; any other close discards it.
                                Select Case objEditBooking.DialogResult

                                    Case DialogResult.OK

                                        objBookingRec = objEditBooking.ReturnData

                                    Case DialogResult.Abort
                                        objBookingRec = objEditBooking.ReturnData

                                        bCheckIn = True

                                End Select

                            Else
                                objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                objReturn.szText = objAvailabiityDataReturn.m_szError

                            End If

                            objEditBooking.Dispose()

                            objEditBooking = Nothing

                        End If

                End Select

                If Not objBookingRec Is Nothing Then

                    ' Abort from the edit form only sends the booking with the True flag, and an
                    ' error from the service is returned. No deposit, confirmation or till sale
                    ' follows on this path.
                    If bCheckIn Then

                        Dim objRetCheckIn As SoapApis.PlayLinkReference.cUpdatePlayLinkBookingResult = UpdatePlayLinkBookingToStockNet(objBookingRec, True)

                        ' Only eNumError counts as a failure here; any other status leaves the
                        ' result as success.
                        If objRetCheckIn.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.eNumError Then
                            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objReturn.szText = objRetCheckIn.m_szError
                        End If

                    Else

                        Dim szPrompt As String = String.Empty
                        Dim objReturnSet As SoapApis.PlayLinkReference.cUpdatePlayLinkBookingResult
                        Dim objPassed As frmPopupBase.eButtonSelected

                        ' The summary lists arrival date, total units, total cost and, when not
                        ' zero, the deposit due; for example, 4 units costing 40.00 with a 10.00
                        ' deposit give four lines.
                        szPrompt += "Date: " & CStr(objBookingRec.m_objHeader.m_dtArriveTime) & vbNewLine
                        szPrompt += "Qty: " & objBookingRec.m_objHeader.m_iTotalUnits & vbNewLine
                        szPrompt += "Total Cost: " & FormatVal(objBookingRec.m_objHeader.m_dTotalCost) & vbNewLine

                        If objBookingRec.m_objHeader.m_dDepositDue <> 0 Then

                            szPrompt += "Deposit Due: " & FormatVal(objBookingRec.m_objHeader.m_dDepositDue) & vbNewLine

                        End If

                        ' Edits are saved without asking, treated as if Confirm had been pressed.
                        If bExisting Then

                            objPassed = frmPopupBase.eButtonSelected.eButton2

                        Else

                            ' Cancel is button 1 and the default, and Confirm is button 2; only
                            ' button 2 leads on to the save.
                            objPassed = SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Add New Booking"), _
                                                                szPrompt, _
                                                                30, _
                                                                EposDatabase.cUsrTxt.Txt("Cancel"), _
                                                                EposDatabase.cUsrTxt.Txt("Confirm"), _
                                                                String.Empty, _
                                                                String.Empty, _
                                                                frmPopupBase.eButtonSelected.eButton1)
                        End If

                        If objPassed = frmPopupBase.eButtonSelected.eButton2 Then

                            Dim objDepositDummy As EposDatabase.cPluRec = Nothing

                            ' Finds the PLU used to sell deposits by its credit type and takes
                            ' only the first row; if none exists the booking is still saved, but
                            ' no deposit is sold.
                            If objPlu.Open("Select * From PLUS Where CreditPluType = " & EposDatabase.cTransItem.eCreditType.ePlayLinkBooking) Then

                                If objPlu.EOF = False Then

                                    objDepositDummy = New EposDatabase.cPluRec

                                    objDepositDummy.InitFromDatabase(objPlu)

                                End If

                            End If

                            objPlu.Close()

                            ' Sends the booking to the service with the False flag, as for a
                            ' normal save.
                            objReturnSet = UpdatePlayLinkBookingToStockNet(objBookingRec, False)

                            ' A reference below 1 marks a booking the service has not yet
                            ' numbered; the reference it returns is copied into the local record,
                            ' so the deposit line, the check-in prompt and the local header all
                            ' use it.
                            If objBookingRec.m_objHeader.m_lBookingRef < 1 Then

                                If Not objReturnSet.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.eNumError Then
                                    If Not objReturnSet.m_objBooking Is Nothing Then

                                        objBookingRec.m_objHeader.m_lBookingRef = objReturnSet.m_objBooking.m_lBookingRef

                                    End If

                                End If

                            End If

                            If bExisting = False Then

                                szPrompt = String.Empty

                                ' For a new booking, success shows "Saved OK" only when no deposit
                                ' is due, because with a deposit the reference appears in the
                                ' deposit prompt instead; any status other than success is shown
                                ' and ends the flow as an error.
                                If objReturnSet.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.eNumSuccess Then

                                    If objBookingRec.DepositToPay <= 0 Then

                                        szPrompt += "Booking Reference: " & objReturnSet.m_objBooking.m_lBookingRef & vbNewLine
                                        szPrompt += "Saved OK"

                                    End If

                                Else

                                    szPrompt += "Booking Error" & vbNewLine
                                    szPrompt += objReturnSet.m_szError

                                    objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError

                                End If

                                If szPrompt.Length > 0 Then

                                    SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Booking"), _
                                                   szPrompt, _
                                                   30, _
                                                   EposDatabase.cUsrTxt.Txt("OK"), _
                                                   String.Empty, _
                                                   String.Empty, _
                                                   String.Empty, _
                                                   frmPopupBase.eButtonSelected.eButton1)

                                End If

                            Else

                                ' For an edit, only eNumError is shown and treated as a failure.
                                If objReturnSet.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.eNumError Then

                                    szPrompt += "Update Error" & vbNewLine
                                    szPrompt += objReturnSet.m_szError

                                    SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Booking Error"), _
                                                   szPrompt, _
                                                   30, _
                                                   EposDatabase.cUsrTxt.Txt("OK"), _
                                                   String.Empty, _
                                                   String.Empty, _
                                                   String.Empty, _
                                                   frmPopupBase.eButtonSelected.eButton1)

                                    objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError

                                End If

                            End If

                            If objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

                                ' Pulled bookings never sell a deposit here; they go on to the
                                ' check-in offer below instead.
                                If objBookingRec.m_bPullTransaction = False Then

                                    If objBookingRec.DepositToPay > 0 Then

                                        If Not objDepositDummy Is Nothing Then

                                            szPrompt = String.Empty

                                            szPrompt += "Booking Reference: " & objReturnSet.m_objBooking.m_lBookingRef & vbNewLine
                                            szPrompt += "Pay Deposit Of: " & FormatVal(objBookingRec.DepositToPay)

                                            ' Yes is button 1 and No is button 2, which is the
                                            ' default; only Yes sells the deposit.
                                            If SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Pay Deposit"), _
                                                              szPrompt, _
                                                              30, _
                                                              EposDatabase.cUsrTxt.Txt("Yes"), _
                                                              EposDatabase.cUsrTxt.Txt("No"), String.Empty, String.Empty, _
                                                              frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton1 Then

                                                ' Sells one unit of the deposit PLU at DepositToPay
                                                ' as its price; for example, a 10.00 deposit adds
                                                ' one line of 10.00 to the current transaction.
                                                Dim objPassed1 As cSellPLUResult = SellPlu(m_ObjJournal, objTrans, 1, objDepositDummy, objBookingRec.DepositToPay, Nothing, _
                                                                                    String.Empty, False, True, 0, False, -1, -1, 0, -1, String.Empty, False, True, 0, _
                                                                                    0, String.Empty, False, 0, 0, False, objCurrentClerk, objKeyEventArgs, False, m_objRearForm, False, _
                                                                                    gblOptions.cThisECR.EcrLocation, 0, String.Empty, gblOptions.objClerkSecurity, True, objFromKeyboard, _
                                                                                    EposDatabase.cTransItem.eAddSource.eCode, objSalesBroadcast, objRearDisplay, objCCTVDevice, gblOptions.cThisECR, _
                                                                                    String.Empty, 0, True, Nothing)

                                                If Not objPassed1.m_objTransItem Is Nothing Then

                                                    ' Tags the sold line with the booking reference,
                                                    ' linking the deposit in the transaction to its
                                                    ' booking.
                                                    objPassed1.m_objTransItem.PlayLinkBookingRef = objBookingRec.m_objHeader.m_lBookingRef

                                                End If

                                            End If

                                        End If


                                    End If

                                End If

                            End If

                        End If

                        ' frmMsgBox is disposed and cleared after the prompts above, on every path
                        ' except the Abort check-in update.
                        frmMsgBox.Dispose()

                        frmMsgBox = Nothing

                        ' For bookings pulled into the transaction, check-in is offered with No as
                        ' the default, once the booking was confirmed and saved without error.
                        If objBookingRec.m_bPullTransaction AndAlso objPassed = frmPopupBase.eButtonSelected.eButton2 AndAlso objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

                            If SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Check In"), EposDatabase.cUsrTxt.Txt("Check In Booking #1", CStr(objBookingRec.m_objHeader.m_lBookingRef)), 30, EposDatabase.cUsrTxt.Txt("Yes"), EposDatabase.cUsrTxt.Txt("No"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton1 Then
                                Dim objRecSet As EposDatabase.cMediaRec
                                Dim objMedia As New EposDatabase.cMedia
                                Dim cur As Double
                                Dim objMediaRet As cSellPLUResult
                                Dim ht As Hashtable
                                Dim iTot As Integer = 0
                                Dim objPlMed As EposDatabase.cMediaRec = Nothing
                                Dim bFound As Boolean = False

                                If objBookingRec.m_arrDetails IsNot Nothing Then

                                    ' Counts the payment lines in the booking details; a booking
                                    ' with payments needs a PlayLink media to carry them into the
                                    ' transaction.
                                    For Each objTemp As EposDatabase.cPlayLinkBookingsDet.cPlayLinkBookingsDetRec In objBookingRec.m_arrDetails

                                        If objTemp.m_eItemType = EposDatabase.cTransItem.eLineTypes.eLinePayment Then

                                            iTot += 1

                                        End If

                                    Next

                                End If

                                If iTot > 0 Then

                                    ht = objMedia.GetCache

                                    If Not ht Is Nothing Then

                                        bFound = False

                                        ' Takes the first cached media whose type is the PlayLink
                                        ' booking type; Hashtable order is not defined, so if
                                        ' several exist, which one is used is not fixed.
                                        For Each d As DictionaryEntry In ht
                                            objRecSet = d.Value
                                            If Not (objRecSet Is Nothing) Then
                                                If objRecSet.MediaType = EposDatabase.cMediaRec.eNumMediaTypes.ePlayLinkBooking Then

                                                    objPlMed = objRecSet
                                                    bFound = True

                                                    Exit For
                                                End If
                                            End If
                                        Next

                                    End If
                                Else

                                    ' With no payment lines no media is needed, so check-in goes
                                    ' ahead without one.
                                    bFound = True

                                End If

                                If bFound Then

                                    ' Marks the booking complete and sends it to the service
                                    ' before anything is added to the transaction; if the service
                                    ' reports eNumError, no items are sold and no local record is
                                    ' written.
                                    objBookingRec.m_objHeader.m_eStatus = EposDatabase.cPlayLinkBookingsHead.eStatus.eComplete

                                    Dim objRetUpdate As SoapApis.PlayLinkReference.cUpdatePlayLinkBookingResult = UpdatePlayLinkBookingToStockNet(objBookingRec, False)

                                    If objRetUpdate.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.eNumError Then

                                        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError

                                        objReturn.szJournalText = String.Empty
                                        objReturn.szText = objRetUpdate.m_szError

                                    Else

                                        If objBookingRec.m_arrDetails IsNot Nothing Then

                                            For Each objTemp As EposDatabase.cPlayLinkBookingsDet.cPlayLinkBookingsDetRec In objBookingRec.m_arrDetails

                                                Select Case objTemp.m_eItemType

                                                    Case EposDatabase.cTransItem.eLineTypes.eLineProduct

                                                        ' Zero-quantity product lines are skipped, which
                                                        ' also keeps the division below from dividing by
                                                        ' zero.
                                                        If objTemp.m_iQty <> 0 Then

                                                            objNewRow = objPlu.FindCache(objTemp.m_lOffset)

                                                            If Not objNewRow Is Nothing Then

                                                                If objTemp.m_dValue = 0 Then

                                                                    cur = 0

                                                                Else

                                                                    ' The unit price is the line value spread over the
                                                                    ' quantity; for example, 15.00 for 3 units sells
                                                                    ' each at 5.00, while a zero value sells at 0.
                                                                    cur = (objTemp.m_dValue / objTemp.m_iQty)

                                                                End If

                                                                objMediaRet = SellPlu(m_ObjJournal, objTrans, objTemp.m_iQty, objNewRow, cur, _
                                                                                          Nothing, String.Empty, False, True, 0, False, -1, -1, 0, -1, String.Empty, _
                                                                                           False, True, 0, 0, String.Empty, False, 0, 0, False, objCurrentClerk, _
                                                                                           objKeyEventArgs, False, m_objRearForm, False, gblOptions.cThisECR.EcrLocation, 0, _
                                                                                           String.Empty, gblOptions.objClerkSecurity, True, objFromKeyboard, EposDatabase.cTransItem.eAddSource.eCode, objSalesBroadcast, objRearDisplay, objCCTVDevice, gblOptions.cThisECR, _
                                                                                           String.Empty, 0, True, Nothing)

                                                                If Not objMediaRet.m_objTransItem Is Nothing Then

                                                                    ' Clears the group and credit type on the sold line,
                                                                    ' so it carries no PlayLink group or credit type in
                                                                    ' the transaction.
                                                                    objMediaRet.m_objTransItem.PlayLinkGroup = 0

                                                                    objMediaRet.m_objTransItem.CreditType = EposDatabase.cTransItem.eCreditType.eNone

                                                                End If

                                                            End If

                                                        End If
                                                    Case EposDatabase.cTransItem.eLineTypes.eLinePayment


                                                        If Not objPlMed Is Nothing Then

                                                            ' Adds each payment line's value as a tender of the
                                                            ' PlayLink media, with the add source set to
                                                            ' PlayLink booking; the subtotal is recalculated
                                                            ' after each successful add.
                                                            Dim objMediaItem As EposDatabase.cTransItem = objTrans.AddMedia(m_ObjJournal, CurrencySymbolFormatted, objPlMed, objTemp.m_dValue, objCurrentClerk, _
                                                                             gblOptions.cThisECR, m_objRearForm, objRearDisplay, objSalesBroadcast, -1, String.Empty, 0, objCCTVDevice, _
                                                                             EposDatabase.cUtilities.MakeDate(1, 1, 1900), String.Empty, 0, String.Empty, String.Empty, String.Empty, 0, 0, 0, _
                                                                             objKeyEventArgs.SecurityClerkOverride, String.Empty, 1, False, gblOptions.cThisECR.EcrLocation, 0, _
                                                                             EposDatabase.cTransItem.eAddSource.ePlayLinkBooking, String.Empty, String.Empty, 0, String.Empty, 0, 0, _
                                                                             EposDatabase.cKeyboardWedge.ReaderTypes.eNone, String.Empty, BaseCurrency, _
                                                                             EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eNone, String.Empty, String.Empty, String.Empty, _
                                                                             Date.MinValue, String.Empty, String.Empty, String.Empty, 0, String.Empty)

                                                            If Not objMediaItem Is Nothing Then

                                                                objTrans.RECalcSubtotal(m_ObjJournal, Nothing)

                                                            End If

                                                        End If

                                                End Select

                                            Next

                                        End If

                                        If objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

                                            ' Rebuilds the business date from its day, month and
                                            ' year, to be stored as BusDate.
                                            Dim dtBusDate As Date = EposDatabase.cUtilities.MakeDate(gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year)
                                            Dim objCheckedInRec As New EposDatabase.cPlayLinkBookingsHead

                                            ' Looks up the local header for this reference with
                                            ' LocalTrans=0; if none exists a new row is added with
                                            ' that reference, otherwise the existing row is
                                            ' edited, so repeated check-ins reuse one row.
                                            If objCheckedInRec.Open("Select * From " & objCheckedInRec.TableName & " Where BookingRef=" & objBookingRec.m_objHeader.m_lBookingRef & " And LocalTrans=0") Then

                                                If objCheckedInRec.EOF Then

                                                    objCheckedInRec.AddNew()

                                                    objCheckedInRec.SetFields("BookingRef", objBookingRec.m_objHeader.m_lBookingRef)

                                                    objCheckedInRec.SetFields("LocalTrans", False)

                                                Else

                                                    objCheckedInRec.Edit()

                                                End If

                                                ' Customer, address, duration, area, start band and
                                                ' units are copied from the booking header,
                                                ' overwriting any values already in an existing row.
                                                objCheckedInRec.SetFields("CustomerID", objBookingRec.m_objHeader.m_lCustomerID)
                                                objCheckedInRec.SetFields("Title", objBookingRec.m_objHeader.m_szTitle)
                                                objCheckedInRec.SetFields("Forename", objBookingRec.m_objHeader.m_szFirstName)
                                                objCheckedInRec.SetFields("Surname", objBookingRec.m_objHeader.m_szLastName)
                                                objCheckedInRec.SetFields("Address1", objBookingRec.m_objHeader.m_szAddress1)
                                                objCheckedInRec.SetFields("Address2", objBookingRec.m_objHeader.m_szAddress2)
                                                objCheckedInRec.SetFields("Address3", objBookingRec.m_objHeader.m_szAddress3)
                                                objCheckedInRec.SetFields("Address4", objBookingRec.m_objHeader.m_szAddress4)
                                                objCheckedInRec.SetFields("Postcode", objBookingRec.m_objHeader.m_szPostcode)
                                                objCheckedInRec.SetFields("Phone", objBookingRec.m_objHeader.m_szTelephone)
                                                ' ArriveTime is the moment of check-in, not the
                                                ' booked arrival time shown in the earlier summary.
                                                objCheckedInRec.SetFields("ArriveTime", Date.Now)
                                                objCheckedInRec.SetFields("Duration", objBookingRec.m_objHeader.m_iPlayDurationMin)
                                                objCheckedInRec.SetFields("BookingArea", objBookingRec.m_objHeader.m_iBookingArea)
                                                objCheckedInRec.SetFields("StartTimeBand", objBookingRec.m_objHeader.m_iStartTimeBand)
                                                objCheckedInRec.SetFields("BusDate", dtBusDate)
                                                objCheckedInRec.SetFields("TotalUnits", objBookingRec.m_objHeader.m_iTotalUnits)
                                                objCheckedInRec.SetFields("ClerkID", objCurrentClerk.ClerkID)
                                                objCheckedInRec.SetFields("Status", EposDatabase.cPlayLinkBookingsHead.eStatus.eComplete)

                                                ' The snapshot is taken from the fields just set,
                                                ' before Update, and it is what gets written to the
                                                ' sales file.
                                                Dim objRecBook As New EposDatabase.cPlayLinkBookingsHead.cPlayLinkBookingsHeadRec()

                                                objRecBook.InitFromDataBase(objCheckedInRec)

                                                If Not objCheckedInRec.Update Then

                                                    objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError

                                                    objReturn.szText = EposDatabase.cUsrTxt.Txt("Failed To Update #1 #2", _
                                                                                                objCheckedInRec.TableName, objCheckedInRec.GetLastError.Description)

                                                Else

                                                    ' After a successful update, writes one "IN" line to
                                                    ' the PlayLink sales file for this ECR and business
                                                    ' date: the record's send string followed by the
                                                    ' current hour, minute and second, each ended by
                                                    ' ChrW(3).
                                                    Dim objCheckOutFile As New EposDatabase.cSalesFileWriter(EposDatabase.cSalesFileWriter.eNumType.ePlayLink,
                                                                       gblOptions.szAppPath, gblOptions.cThisECR.BusinessDate, _
                                                                       gblOptions.cThisECR.EcrNo, 0, "IN")

                                                    If objCheckOutFile.OpenFile Then

                                                        objCheckOutFile.WriteLine(objRecBook.SendString & Date.Now.Hour & ChrW(3) & Date.Now.Minute & ChrW(3) & Date.Now.Second & ChrW(3))


                                                        objCheckOutFile.CloseFile()

                                                    End If

                                                End If

                                                objCheckedInRec.Close()

                                            End If

                                        End If

                                    End If

                                Else

                                    ' There are payment lines but no media of the PlayLink booking
                                    ' type, so nothing is sent to the service or sold.
                                    objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError

                                    objReturn.szJournalText = String.Empty
                                    objReturn.szText = EposDatabase.cUsrTxt.Txt("No PlayLink Deposit Media Configured")

                                End If

                            Else

                                ' Declining check-in returns ResultError with empty text.
                                objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError

                                objReturn.szText = String.Empty

                            End If

                        End If

                    End If


                End If

            Else

                ' The booking list could not be loaded: the service error is returned and the
                ' form, never shown, is disposed.
                objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError

                objReturn.szJournalText = String.Empty
                objReturn.szText = objReturnBook.m_szError

                objFrmBookings.Dispose()

                objFrmBookings = Nothing

            End If

        Else

            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError

            objReturn.szJournalText = String.Empty
            objReturn.szText = EposDatabase.cUsrTxt.Txt("No PlayLink Areas Configured")

        End If

        Return objReturn

    End Function

    ''' <summary>
    ''' Shows the current PlayLink guests on a form sized to the full screen rectangle and waits
    ''' until it closes. The returned struct has empty texts, and iRetCode keeps the struct's
    ''' default value because it is never set here.
    ''' </summary>
    Private Function ViewCurrentPlayLinkGuests_Function(ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim objReturn As KEYRETURN_STRUCT
        Dim objfrmView As frmPlayLinkView

        objReturn = New KEYRETURN_STRUCT

        objReturn.szJournalText = String.Empty
        objReturn.szText = String.Empty

        objfrmView = New frmPlayLinkView(GetCurrentSession)

        objfrmView.Width = gblOptions.ScreenRect.Width
        objfrmView.Height = gblOptions.ScreenRect.Height

        objfrmView.ShowDialog(m_ObjBaseForm)

        objfrmView.Dispose()

        objfrmView = Nothing

        Return objReturn

    End Function

End Class
