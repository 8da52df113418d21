' Implements several function-key handlers on the POS engine: four attach data to a transaction
' (track number, mobile number, pager number and name), one sends a course-away KV status for a
' print group, and one locks the terminal. Each handler builds a KEYRETURN_STRUCT, returns
' ResultError with the NoTransaction text when a transaction is required and absent, and opens a
' modal dialog owned by m_ObjBaseForm when the keypad text does not supply the value. Any dialog
' result other than OK is treated as a cancel. Track, mobile and pager entries go through the
' transaction's own Add methods, and mobile and pager then call cPrinting.UpdateKVStatus. Table
' plan mode (TablePlanMode, m_objTablePlan) lets the course-away and name handlers work on the
' selected table's track instead of the current transaction, and the lock handler drives the
' shared m_objTerminalLock panel.
Imports EposDatabase

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "StringToInt"
    '**************************************************************************************************
    '*
    '*  Convert A String To An Integer, Zero If Not Valid
    '*
    '**************************************************************************************************
    Private Function StringToInt(ByVal szTemp As String) As Integer
        ' Starts at 0 so that every path that does not convert returns zero. For example, "42"
        ' gives 42, "2.5" gives 2, and "abc" or "9999999999" raises an exception that is caught
        ' below and also gives 0.
        Dim iValue As Integer = 0

        ' AndAlso keeps Length from being read on Nothing. Null and empty input return 0 without
        ' calling DoAssert, so only non-empty text that fails to convert is reported.
        If szTemp Is Nothing = False AndAlso szTemp.Length > 0 Then
            Try
                ' CInt parses numeric text and rounds to the nearest even integer on a .5
                ' fraction, so "3.5" becomes 4 and "2.5" becomes 2. Non-numeric text, or a value
                ' outside the Integer range, throws.
                iValue = CInt(szTemp)
            Catch ex As Exception
                ' The failure is reported through DoAssert, and the value is then forced back to 0
                ' so the caller sees the same result as for empty input.
                DoAssert(ex)
                iValue = 0
            End Try
        End If

        Return iValue
    End Function
#End Region

#Region "TrackNumber_Function"
    '***********************************************************************************************************************************
    '*                                                                                                                                 *
    '*  Add Track Number To Transaction                                                                                                *
    '*                                                                                                                                 *
    '***********************************************************************************************************************************
    Private Function TrackNumber_Function(ByRef objJournal As CustomControl.CustomJournal, _
                                        ByRef objTrans As cTransaction, _
                                        ByVal objRec As cFunctionsRec, _
                                        ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs, _
                                        ByRef objCurrentClerk As cClerkRec, _
                                        ByRef objRearForm As CustomControl.frmRearScreen, _
                                        ByVal bUnattended As Boolean, _
                                        ByVal szKeyPadText As String, _
                                        ByRef objRearDisplay As cRearDisplay, _
                                        ByRef objSalesBroadcast As cSalesBroadcast, _
                                        ByRef objCCTVDevice As cCCTVDevice) As KEYRETURN_STRUCT

        ' Both text fields are set to String.Empty so the caller never reads Nothing from them.
        ' Every handler in this file starts this way.
        Dim KeyReturn As New KEYRETURN_STRUCT
        KeyReturn.szJournalText = String.Empty
        KeyReturn.szText = String.Empty

        If objTrans Is Nothing = False Then
            Dim lTrackNumber As Long = 0

            ' A keypad value of 1 or more is used as it is, so keying "37" adds track 37 without a
            ' dialog. Any value below 1, such as empty text or "0", opens the prompt instead.
            lTrackNumber = cUtilities.StringToLong(szKeyPadText)
            If lTrackNumber < 1 Then
                Dim objForm As frmEntry = Nothing

                ' The prompt is captioned with the configured track number description. It accepts
                ' all card types, so a swipe or a barcode can supply the number as well as the
                ' keypad.
                objForm = New frmEntry(cGlobalOptions.GetOption.TrackNumberDescription, cMagCardConfig.eNumCardTypes.eCardAll, 5, False, False, String.Empty)
                objForm.ShowDialog(m_ObjBaseForm)

                If objForm.DialogResult = Windows.Forms.DialogResult.OK Then
                    '********************************************************************************************************
                    '* User clicked press or barcoded entered
                    '********************************************************************************************************
                    lTrackNumber = StringToLong(objForm.ReturnString)
                Else
                    '********************************************************************************************************
                    '* User clicked cancel
                    '********************************************************************************************************
                    KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                    ' A cancel sets ResultError but leaves szText empty, so the caller gets a
                    ' failure with no message. bResetFunctionBarPage is False so the current
                    ' function bar page stays in place.
                    KeyReturn.bResetFunctionBarPage = False

                End If

                ' The dialog is disposed on both the OK and cancel branches, after ReturnString
                ' has been read.
                objForm.Dispose()
                objForm = Nothing
            End If

            ' Nothing above sets ResultOK, so this test passes on the struct's initial iRetCode
            ' unless the cancel branch set ResultError.
            If KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                ' A single call hands the journal, the rear screen and rear display, the sales
                ' broadcast and the CCTV device to the transaction. The same configured
                ' description used for the prompt is passed along with the number.
                objTrans.AddTrackNumber(objJournal, CurrencySymbolFormatted, lTrackNumber, _
                    objCurrentClerk, gblOptions.cThisECR, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, cGlobalOptions.GetOption.TrackNumberDescription)
            End If
        Else
            ' Without a transaction the keypad value is ignored and only the NoTransaction message
            ' is returned.
            KeyReturn.bResetFunctionBarPage = False
            KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            KeyReturn.szText = cUsrTxt.NoTransaction
        End If


        Return KeyReturn
    End Function
#End Region

#Region "KVCourseAway_Function"
    '**************************************************************************************************
    '*
    '*      Course Away.
    '*
    '**************************************************************************************************
    Private Function KVCourseAway_Function(ByRef objJournal As CustomControl.CustomJournal, _
                                            ByRef objTrans As cTransaction, _
                                            ByVal objRec As cFunctionsRec, _
                                            ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs, _
                                            ByRef objRearForm As CustomControl.frmRearScreen, _
                                            ByVal bUnattended As Boolean, _
                                            ByRef objCurrentClerk As cClerkRec, _
                                            ByRef objRearDisplay As cRearDisplay, _
                                            ByRef objSalesBroadcast As cSalesBroadcast, _
                                            ByRef objCCTVDevice As cCCTVDevice, _
                                            ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT
        ' Picks a print group, works out which track it belongs to (the selected table or the
        ' current transaction), sends an eCourseAway KV status for that group, and can then log
        ' the clerk off.
        Dim KeyReturn As New KEYRETURN_STRUCT
        KeyReturn.szJournalText = String.Empty
        KeyReturn.szText = String.Empty

        '************************************************
        '* Check ther is a transaction
        '************************************************
        If objTrans Is Nothing = False Then
            ' The flags come from the pressed key's cFunctionsRec. m_lPrintGroup gives a fixed
            ' print group, and ebitLogoffClerk controls the logoff after a successful update.
            Dim objCourseAwayFlags As New FunctionFlags.cKVCourseAway(objRec)
            Dim lPrintGroupOffset As Long = 0
            Dim objEnquiry As frmEnquiry = Nothing
            '*****************************************************************************************
            '* If this function has a print group specified then use this, otherwise, prompt the user
            '*****************************************************************************************
            If objCourseAwayFlags.m_lPrintGroup < 1 Then
                '*************************************************************************************
                '* No print group specified against the function key so invoke an enquiry showing the
                '* print groups
                '*************************************************************************************
                objEnquiry = New frmEnquiry(frmEnquiry.eEnquiryType.ePrintGroups, gblOptions.cThisECR, -1, -1, False, False, Nothing)
                ' Shows the print-group enquiry as a modal dialog over the base form. A cancel
                ' leaves lPrintGroupOffset at 0.
                objEnquiry.ShowDialog(m_ObjBaseForm)
                If objEnquiry.DialogResult = System.Windows.Forms.DialogResult.OK Then
                    ' SelectedOffset is read inside a Try. A failed read is treated the same as no
                    ' selection: the offset becomes 0.
                    Try
                        lPrintGroupOffset = objEnquiry.SelectedOffset
                    Catch ex As Exception
                        lPrintGroupOffset = 0
                    End Try
                End If
                ' The enquiry is disposed whether or not the user confirmed a group.
                objEnquiry.Dispose()
                objEnquiry = Nothing
            Else
                '*************************************************************************************
                '* Print group specified against function key flags
                '*************************************************************************************
                lPrintGroupOffset = objCourseAwayFlags.m_lPrintGroup
            End If

            '**********************************************
            '* Need to ensure that we have a valid print
            '* group offset
            '**********************************************
            If lPrintGroupOffset > 0 Then
                ' Only a positive print group offset gets this far. An offset of 0, from a cancel
                ' or a failed read, skips everything and returns with no error code and no text,
                ' so nothing is shown.
                Dim lTableOffset As Long = 0
                Dim eTrackType As cTransaction.eTrackType
                ' MoveFromTable is cleared before the track is resolved; TransactionName_Function
                ' does the same.
                MoveFromTable = Nothing
                If TablePlanMode = True Then
                    '*****************************************************************************************
                    '* In table plan mode all tracks stored against the print group must be from the same
                    '* table, so check that this person is "In" a current track and hence will have a table 
                    '* selected.
                    '*****************************************************************************************
                    lTableOffset = 0
                    ' In table plan mode the target is the table selected on the plan, which need
                    ' not be the current transaction. Its table number becomes the offset and the
                    ' track type becomes eTable. With no selection the handler fails with "No
                    ' Table Selected".
                    Dim objTableRec As CustomControl.TablePlanDetRec = Me.m_objTablePlan.SelectedTable
                    If objTableRec Is Nothing = False Then
                        lTableOffset = objTableRec.m_lTableNo
                        eTrackType = cTransaction.eTrackType.eTable
                    Else
                        KeyReturn.bResetFunctionBarPage = False
                        KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        KeyReturn.szText = cUsrTxt.Txt("No Table Selected")
                    End If
                Else
                    ' Outside table plan mode the current transaction supplies both the track type
                    ' and the offset. objTrans has already been checked for Nothing above.
                    Dim objTrack As cTransaction = objTrans
                    If objTrack Is Nothing = False Then
                        eTrackType = objTrack.TrackType
                        lTableOffset = objTrack.Offset
                    Else
                        KeyReturn.bResetFunctionBarPage = False
                        KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        KeyReturn.szText = cUsrTxt.NoTransaction
                    End If
                End If

                ' The KV update is attempted only if resolving the track did not fail.
                If KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                    '*************************************************************
                    '* Ensure we have a valid track offset on the back of any
                    '* table plan mode above
                    '*************************************************************
                    If lTableOffset > 0 Then
                        ' An unknown track type skips the update and returns an error with a
                        ' message.
                        If eTrackType <> cTransaction.eTrackType.eUnknown Then

                            ' The print group offset is sent as a one-element String array, so a
                            ' Long of 3 becomes {"3"}. lTableOffset and eTrackType are not passed
                            ' here; they only gate this call and decide the logoff below. The
                            ' transaction passed is always objTrans, even in table plan mode.
                            cPrinting.UpdateKVStatus(gblOptions.szAppPath, objTrans, cKVDocument.enumQSRStatus.eCourseAway, gblOptions.cThisECR, objCurrentClerk, New String() {lPrintGroupOffset}, False)

                            ' bShowTextIfOKResult makes the caller display "Course Updated" under
                            ' the "Course Away" title even though the result is OK.
                            KeyReturn.bResetFunctionBarPage = False
                            KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
                            KeyReturn.szMsgBoxTitleText = cUsrTxt.Txt("Course Away")
                            KeyReturn.szText = cUsrTxt.Txt("Course Updated")
                            KeyReturn.bShowTextIfOKResult = True
                        Else
                            KeyReturn.bResetFunctionBarPage = False
                            KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                            KeyReturn.szText = cUsrTxt.Txt("Course Not Updated")
                        End If

                        ' A logoff is only considered after a successful KV update.
                        If KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                            ' The logoff needs the resolved track to be the current transaction,
                            ' with both the offset and the track type matching. For example, if
                            ' table 12 is selected and the current transaction is table 12 of type
                            ' eTable, the flag can log the clerk off. If table 7 is selected, no
                            ' logoff happens even with the flag set.
                            If lTableOffset = objTrans.Offset Then
                                If eTrackType = objTrans.TrackType Then
                                    If objCourseAwayFlags.GetFlag(FunctionFlags.cKVCourseAway.Flags.ebitLogoffClerk) = True Then
                                        ' The handler's name is passed as the caller string. The
                                        ' return value of LogonLogoff is ignored, so KeyReturn
                                        ' stays ResultOK with the "Course Updated" text whatever
                                        ' the logoff does.
                                        LogonLogoff(objJournal, _
                                                    String.Empty, _
                                                    cClerkRec.eLogonType.eLogoff, _
                                                    False, _
                                                    False, _
                                                    True, _
                                                    False, _
                                                    False, _
                                                    objRearForm, _
                                                    bUnattended, _
                                                    objRearDisplay, _
                                                    objSalesBroadcast, _
                                                    objCCTVDevice, _
                                                    objCurrentClerk, _
                                                    objTrans, _
                                                    "KVCourseAway_Function", _
                                                    objThisEcr, _
                                                     False)

                                    End If
                                End If
                            End If
                        End If

                    End If
                End If
            End If
        Else
            ' Without a transaction no dialog is shown and no KV status is sent.
            KeyReturn.bResetFunctionBarPage = False
            KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            KeyReturn.szText = cUsrTxt.NoTransaction
        End If

        Return KeyReturn
    End Function
#End Region

#Region "MobileNumber_Function"
    '***********************************************************************************************************************************
    '*                                                                                                                                 *
    '*  Add MobileNumber To Transaction                                                                                                          *
    '*                                                                                                                                 *
    '***********************************************************************************************************************************
    Private Function MobileNumber_Function(ByRef objJournal As CustomControl.CustomJournal, _
                                        ByRef objTrans As cTransaction, _
                                        ByVal objRec As cFunctionsRec, _
                                        ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs, _
                                        ByRef objRearForm As CustomControl.frmRearScreen, _
                                        ByRef objCurrentClerk As cClerkRec, _
                                        ByVal szKeyPadText As String, _
                                        ByRef objRearDisplay As cRearDisplay, _
                                        ByRef objSalesBroadcast As cSalesBroadcast, _
                                        ByRef objCCTVDevice As cCCTVDevice, _
                                        ByVal bUnattended As Boolean) As KEYRETURN_STRUCT

        ' Takes a mobile number from the keypad or a prompt and adds it as a line item through
        ' AddMobileNumber. It can then assign a till-roll bill number, and it sends an
        ' eSetMobileNumber KV status.
        Dim KeyReturn As New KEYRETURN_STRUCT
        KeyReturn.szJournalText = String.Empty
        KeyReturn.szText = String.Empty

        If objTrans Is Nothing = False Then
            objTrans.GetLineItem(cTransItem.eLineTypes.eMobileNumber)
            '********************************************************************************************************
            '* Get The Mobile Number, If They Didn't Key It Then Prompt For It.
            '********************************************************************************************************
            If KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                ' These flags supply the seating area and the auto-complete, work-in-progress and
                ' auto-print bits used when adding the line.
                Dim objFunctionFlags As New FunctionFlags.cMobileNumber(objRec)
                Dim szMobileNumber As String = String.Empty
                '********************************************************************************************************
                '* Get Current Mobile Number from the key entry (If any)
                '********************************************************************************************************
                szMobileNumber = cUtilities.StringtoString(szKeyPadText)

                '********************************************************************************************************
                '* If no Mobile Number was keyed then prompt for it
                '********************************************************************************************************
                If szMobileNumber.Length = 0 Then
                    Dim objForm As frmEntry = Nothing

                    ' The prompt accepts physical keyboard entry and backspace, and it closes
                    ' itself after the configured DialogTimeoutSeconds. Any result other than OK
                    ' falls into the cancel branch.
                    objForm = New frmEntry(cUsrTxt.Txt("Enter Mobile Number"), cMagCardConfig.eNumCardTypes.eCardAll, 25, False, False, String.Empty)

                    objForm.AllowKeyboardEntry = True
                    objForm.InitWithBkSpace()
                    objForm.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

                    objForm.ShowDialog(m_ObjBaseForm)

                    If objForm.DialogResult = Windows.Forms.DialogResult.OK Then
                        '********************************************************************************************************
                        '* User clicked press or barcoded entered
                        '********************************************************************************************************
                        szMobileNumber = objForm.ReturnString

                    Else
                        '********************************************************************************************************
                        '* User clicked cancel
                        '********************************************************************************************************
                        KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        ' A cancel returns ResultError with empty text, so nothing is added and no
                        ' KV status is sent.
                        KeyReturn.bResetFunctionBarPage = False

                    End If

                    objForm.Dispose()
                    objForm = Nothing
                End If

                If KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                    '********************************************************************************************************
                    '* Add the line item to the transaction
                    '********************************************************************************************************
                    Dim objReturnedLine As cTransItem = objTrans.AddMobileNumber(objJournal, _
                                                                              CurrencySymbolFormatted, _
                                                                              szMobileNumber, _
                                                                              gblOptions.cThisECR, _
                                                                              objCurrentClerk, _
                                                                              objRearForm, _
                                                                              objRearDisplay, _
                                                                              objSalesBroadcast, _
                                                                              objCCTVDevice, _
                                                                              objKeyEventArgs.SecurityClerkOverride, objFunctionFlags.m_lSeatingArea, _
objFunctionFlags.GetFlag(FunctionFlags.cMobileNumber.Flags.ebitAutoCompleteOrderEntry), _
                    objFunctionFlags.GetFlag(FunctionFlags.cMobileNumber.Flags.ebitWorkInProgress))

                    ' When no line comes back, the bill-number and KV steps are both skipped, but
                    ' the handler still returns its current result code.
                    If objReturnedLine Is Nothing = False Then

                        If objFunctionFlags.GetFlag(FunctionFlags.cMobileNumber.Flags.ebitAutoPrintComandeOrTill) = True Then

                            ' With auto-print set, the next till-roll number is taken from
                            ' cTracking. Only a positive number is used, and it is stamped on both
                            ' the new line and the transaction so that both carry the same bill
                            ' number.
                            Dim objTracking As New cTracking
                            Dim lBillNo As Long = objTracking.NextNumber(cControl.ControlTypes.eControlTillRoll, objCurrentClerk, gblOptions.cThisECR, bUnattended, gblOptions.szAppPath)
                            If lBillNo > 0 Then
                                objReturnedLine.BillNo = lBillNo
                                objTrans.BillNo = lBillNo

                                ' The journal is refilled so the display shows the transaction
                                ' with its new bill number.
                                objTrans.FillJournal(objJournal, True, gblOptions.cThisECR, False, cTransaction.eJournalAddTypes.eJournalAdd_Normal, objRearForm)

                            End If
                            ' The tracking connection is closed whether or not a number was
                            ' issued.
                            objTracking.Disconnect()

                        End If
                        ' The KV status is sent with no extra data, after any bill number has been
                        ' applied.
                        cPrinting.UpdateKVStatus(gblOptions.szAppPath, objTrans, cKVDocument.enumQSRStatus.eSetMobileNumber, gblOptions.cThisECR, objCurrentClerk, Nothing, False)
                    End If

                End If
            End If
        Else
            ' Without a transaction the keypad text is ignored.
            KeyReturn.bResetFunctionBarPage = False
            KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            KeyReturn.szText = cUsrTxt.NoTransaction
        End If

        Return KeyReturn
    End Function
#End Region

#Region "PagerNumber_Function"
    '***********************************************************************************************************************************
    '*                                                                                                                                 *
    '*  Add Pager Number To Transaction                                                                                                *
    '*                                                                                                                                 *
    '***********************************************************************************************************************************
    Private Function PagerNumber_Function(ByRef objJournal As CustomControl.CustomJournal, _
                                          ByRef objTrans As cTransaction, _
                                          ByVal objRec As cFunctionsRec, _
                                          ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs, _
                                          ByRef objRearForm As CustomControl.frmRearScreen, _
                                          ByRef objCurrentClerk As cClerkRec, _
                                          ByVal szKeyPadText As String, _
                                          ByRef objRearDisplay As cRearDisplay, _
                                          ByRef objSalesBroadcast As cSalesBroadcast, _
                                          ByRef objCCTVDevice As cCCTVDevice) As KEYRETURN_STRUCT

        ' Checks that no live pager line exists, then gets a pager number and validates it against
        ' the pager tables. For an eUrbanAirship device it creates a remote order whose UUID is
        ' stored with the line, then adds the line and sends an eSetPagerNo KV status.
        Dim KeyReturn As New KEYRETURN_STRUCT
        KeyReturn.szJournalText = String.Empty
        KeyReturn.szText = String.Empty

        If objTrans Is Nothing = False Then
            ' An existing pager line blocks the entry unless it has been error corrected, so a
            ' voided pager can be replaced but a live one cannot. That error leaves
            ' bResetFunctionBarPage unchanged.
            Dim objPagerNumber As cTransItem = objTrans.GetLineItem(cTransItem.eLineTypes.ePagerNumber)
            If objPagerNumber Is Nothing = False Then
                If objPagerNumber.ErrorCorrected = False Then
                    KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                    KeyReturn.szText = cUsrTxt.Txt("Pager Number Already On Transaction")
                End If
            End If
            '********************************************************************************************************
            '* Get The Pager Number, If They Didn't Key It Then Prompt For It.
            '********************************************************************************************************
            If KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                Dim objFunctionFlags As New FunctionFlags.cPagerNumber(objRec)
                ' A positive keypad value is used directly; anything below 1 opens the prompt.
                Dim lPagerNumber As Long = cUtilities.StringToLong(szKeyPadText)


                If lPagerNumber < 1 Then
                    Dim objForm As frmEntry = Nothing

                    objForm = New frmEntry(cUsrTxt.Txt("Enter Pager Number"), cMagCardConfig.eNumCardTypes.eCardAll, 5, False, False, String.Empty)

                    objForm.ShowDialog(m_ObjBaseForm)

                    If objForm.DialogResult = Windows.Forms.DialogResult.OK Then
                        '********************************************************************************************************
                        '* User clicked press or barcoded entered
                        '********************************************************************************************************
                        lPagerNumber = StringToLong(objForm.ReturnString)

                    Else
                        '********************************************************************************************************
                        '* User clicked cancel
                        '********************************************************************************************************
                        KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        ' A cancel returns ResultError with empty text, and none of the pager
                        ' lookups run.
                        KeyReturn.bResetFunctionBarPage = False

                    End If

                    objForm.Dispose()
                    objForm = Nothing
                End If

                ' szUUID stays empty unless an order is created or reused for the pager device. It
                ' is passed to AddPagerNumber in either case.
                Dim szUUID As String = String.Empty
                If KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                    Dim objPagersTable As New cPagers
                    Dim objPagerTypeTable As New cPagerTypes
                    Dim objPager As cPagers.cPagersRec
                    Dim objPagerType As cPagerTypes.cPagerTypesRec
                    ' The comms object is built before the device type is known, so it exists even
                    ' for pagers that never use it.
                    Dim objPagerDeviceComms As New cPagerDeviceComms(gblOptions.szAppPath, gblOptions.szVersionString)


                    ' The lookup runs only for a positive number. A number missing from the
                    ' cPagers cache fails with "Invalid Pager Number".
                    If lPagerNumber > 0 Then
                        objPager = objPagersTable.FindCache(lPagerNumber)
                        If objPager Is Nothing = False Then
                            ' A PagerDeviceType of 0 or less means no device is attached. The
                            ' pager is added with an empty UUID and no type lookup.
                            If objPager.PagerDeviceType > 0 Then
                                objPagerType = objPagerTypeTable.FindCache(objPager.PagerDeviceType)
                                If objPagerType Is Nothing = False Then
                                    ' Only the eUrbanAirship device type creates a remote order.
                                    ' Every other configured type adds the pager with an empty
                                    ' UUID.
                                    Select Case objPagerType.m_eDeviceType
                                        Case cPagerTypes.ePagerDeviceType.eUrbanAirship
                                            ' If CreateOrder reports an error but returns an
                                            ' already-active UUID, that UUID is reused and the
                                            ' error is cleared, so the line is still added. Any
                                            ' other error returns m_szError as the message.
                                            Dim objOrder As cPagerDeviceComms.cCreateOrderResult = objPagerDeviceComms.CreateOrder(objPager, gblOptions.cThisECR)
                                            If objOrder.m_bError = True Then
                                                If objOrder.m_bAlreadyActiveUUID.Length > 0 Then
                                                    KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
                                                    KeyReturn.szText = ""
                                                    szUUID = objOrder.m_bAlreadyActiveUUID
                                                Else
                                                    KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                    KeyReturn.szText = objOrder.m_szError
                                                End If
                                            Else
                                                ' On success the new order's UUID is the one stored
                                                ' with the pager line.
                                                szUUID = objOrder.m_objOrder.m_szuuID
                                            End If
                                        Case Else
                                            szUUID = ""
                                    End Select
                                Else
                                    ' A device type that has no cPagerTypes record stops the entry
                                    ' with "Invalid Pager Type Configured".
                                    KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    KeyReturn.szText = cUsrTxt.Txt("Invalid Pager Type Configured")
                                End If
                            Else
                                szUUID = ""
                            End If
                        Else
                            KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                            KeyReturn.szText = cUsrTxt.Txt("Invalid Pager Number")
                        End If
                    End If
                End If
                If KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                    '********************************************************************************************************
                    '* Add the line item to the transaction
                    '********************************************************************************************************
                    objTrans.AddPagerNumber(objJournal, _
                                              CurrencySymbolFormatted, _
                                              lPagerNumber, _
                                              gblOptions.cThisECR, _
                                              objCurrentClerk, _
                                              objRearForm, _
                                              objRearDisplay, _
                                              objSalesBroadcast, _
                                              objCCTVDevice, _
                                              objKeyEventArgs.SecurityClerkOverride, _
                                              szUUID, objFunctionFlags.m_lSeatingArea)
                    ' The KV status is sent with no extra data.
                    cPrinting.UpdateKVStatus(gblOptions.szAppPath, objTrans, cKVDocument.enumQSRStatus.eSetPagerNo, gblOptions.cThisECR, objCurrentClerk, Nothing, False)
                End If
            End If
        Else
            ' Without a transaction nothing is looked up or added.
            KeyReturn.bResetFunctionBarPage = False
            KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            KeyReturn.szText = cUsrTxt.NoTransaction
        End If


        Return KeyReturn
    End Function
#End Region

#Region "TransactionName_Function"
    '**************************************************************************************************
    '*
    '*  Enter / Change Name To Be Associated With Current Transaction.
    '*
    '**************************************************************************************************
    Private Function TransactionName_Function(ByRef objJournal As CustomControl.CustomJournal, _
                                            ByRef objCurrentTransaction As cTransaction, _
                                            ByVal objRec As cFunctionsRec, _
                                            ByRef objCurrentClerk As cClerkRec, _
                                            ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs, _
                                            ByRef objRearForm As CustomControl.frmRearScreen, _
                                            ByVal objRearDisplay As cRearDisplay, _
                                            ByVal objSalesBroadcast As cSalesBroadcast, _
                                            ByVal objCCTVDevice As cCCTVDevice, _
                                            ByVal bunattended As Boolean) As KEYRETURN_STRUCT

        ' Sets the name on a track through EnterTrackName, starting from the default name in the
        ' function flags. In table plan mode the track belongs to the selected table: it is
        ' fetched for update, edited, stored back, and its description on the plan is refreshed.
        Dim KeyReturn As New KEYRETURN_STRUCT
        KeyReturn.szJournalText = String.Empty
        KeyReturn.szText = String.Empty

        ' m_szTransactionName in the flags is the starting name handed to EnterTrackName.
        Dim objFunctionFlags As New FunctionFlags.cTransactionName(objRec)
        Dim lTableNumber As Long = 0
        Dim objTableRec As CustomControl.TablePlanDetRec
        Dim eTrackType As cTransaction.eTrackType
        Dim objTableStatusRecFromDatabase As CustomControl.cTablePlanStatusInfo = Nothing
        ' A new TrackResult is created up front, so the later check of objTrackResult.objTrans can
        ' be made even on paths that never fetch a track.
        Dim objTrackResult As New EposComms.cTCPClient2.TrackResult
        ' MoveFromTable is cleared, as in KVCourseAway_Function.
        MoveFromTable = Nothing
        ' Nothing has set iRetCode yet, so this test passes on the struct's initial value.
        If KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            Dim szTempName As String = objFunctionFlags.m_szTransactionName
            If TablePlanMode = True Then

                lTableNumber = 0
                ' In table plan mode the name applies to the selected table's track, not to
                ' objCurrentTransaction.
                objTableRec = Me.m_objTablePlan.SelectedTable
                If objTableRec Is Nothing = False Then
                    lTableNumber = objTableRec.m_lTableNo
                    eTrackType = cTransaction.eTrackType.eTable
                    ' If GetTableSelection returns Nothing, the message is built from GetTrackType
                    ' with eTable and the table number, followed by "Not Available".
                    objTableStatusRecFromDatabase = GetTableSelection(objTableRec)
                    If objTableStatusRecFromDatabase Is Nothing = False Then
                        Dim ot As New cTracking
                        ' The track is fetched for update by the FileName from the table's status.
                        ' The same cTracking object is used later to store the track, and it is
                        ' disconnected after each call.
                        objTrackResult = ot.GetTrackForUpdate(cTransaction.eTrackType.eTable, objTableStatusRecFromDatabase.FileName, objCurrentClerk, objCurrentTransaction, gblOptions.cThisECR, bunattended, gblOptions.szAppPath)
                        ot.Disconnect()
                        ' Any result other than eFound returns the tracking error text from
                        ' szError.
                        If objTrackResult.eReturn = EposComms.cTCPClient2.eNumTrackResultReturnCodes.eFound Then
                            If objTrackResult.objTrans Is Nothing = False Then
                                ' EnterTrackName works on the fetched track, and its
                                ' KEYRETURN_STRUCT becomes this handler's result.
                                KeyReturn = EnterTrackName(objJournal, szTempName, objTrackResult.objTrans, objCurrentClerk, objKeyEventArgs, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice)
                                ' The store runs whatever EnterTrackName returned, so a track
                                ' fetched for update is always passed back, with
                                ' objCurrentTransaction and the current session.
                                ot.StoreTrackAfterUpdate(objTrackResult.objTrans, objCurrentClerk, gblOptions.cThisECR, objCurrentTransaction, GetCurrentSession, bunattended, gblOptions.szAppPath)
                                ot.Disconnect()
                            End If
                        Else
                            KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                            KeyReturn.bResetFunctionBarPage = False
                            KeyReturn.szText = objTrackResult.szError
                        End If
                    Else
                        KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        KeyReturn.bResetFunctionBarPage = False
                        KeyReturn.szText = GetTrackType(eTrackType, lTableNumber) & " " & cUsrTxt.Txt("Not Available")
                    End If
                Else
                    KeyReturn.bResetFunctionBarPage = False
                    KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                    KeyReturn.szText = cUsrTxt.Txt("No Table Selected")
                End If

                ' If the track was found but objTrans was Nothing, nothing was stored and this
                ' refresh is skipped while the result stays at its initial value.
                If KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                    If objTableStatusRecFromDatabase Is Nothing = False AndAlso objTrackResult.objTrans Is Nothing = False Then
                        ' The on-screen status entry with the same FileName gets the new
                        ' TrackName, so the plan shows the name without a reload.
                        Dim objTableStatusRecOnScreen As CustomControl.cTablePlanStatusInfo = objTableRec.GetInfo(objTableStatusRecFromDatabase.FileName)
                        If objTableStatusRecOnScreen Is Nothing = False Then
                            objTableStatusRecOnScreen.m_szTrackDesc = objTrackResult.objTrans.TrackName
                        End If
                    End If
                End If

            Else
                '**********************************************************************
                '* Not in Table Mode so set the name on this transaction
                '**********************************************************************
                KeyReturn = EnterTrackName(objJournal, szTempName, objCurrentTransaction, objCurrentClerk, objKeyEventArgs, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice)

            End If
        End If

        Return KeyReturn

    End Function
#End Region

#Region "ClientRectamgleWidth"
    '**************************************************************************************************
    '*
    '*  Width Of The Base Form Client Area
    '*
    '**************************************************************************************************
    Private ReadOnly Property ClientRectamgleWidth As Integer
        Get
            ' Returns 0 when there is no base form or reading its client area throws. Used to
            ' centre the lock panel.
            If m_ObjBaseForm Is Nothing = False Then
                Try
                    Return m_ObjBaseForm.ClientRectangle.Width
                Catch ex As Exception
                End Try
            End If
            Return 0
        End Get
    End Property
#End Region

#Region "ClientRectamgleHeight"
    '**************************************************************************************************
    '*
    '*  Height Of The Base Form Client Area
    '*
    '**************************************************************************************************
    Private ReadOnly Property ClientRectamgleHeight As Integer
        Get
            ' Same rule as the width: 0 when there is no base form or the read fails.
            If m_ObjBaseForm Is Nothing = False Then
                Try
                    Return m_ObjBaseForm.ClientRectangle.Height
                Catch ex As Exception
                End Try
            End If
            Return 0
        End Get
    End Property
#End Region

#Region "LockTerminal_Function"
    '**************************************************************************************************
    '*
    '*  Lock The Terminal From Use
    '*
    '**************************************************************************************************
    Private Function LockTerminal_Function(ByRef objJournal As CustomControl.CustomJournal, _
                                        ByVal objRec As cFunctionsRec, _
                                        ByRef objKeyEventArgs As PosLink.PosLinkKeyEventArgs, _
                                        ByRef objRearForm As CustomControl.frmRearScreen, _
                                        ByVal bUnattended As Boolean, _
                                        ByRef objRearDisplay As cRearDisplay, _
                                        ByRef objSalesBroadcast As cSalesBroadcast, _
                                        ByRef objCCTVDevice As cCCTVDevice, _
                                        ByRef objCurrentClerk As cClerkRec, _
                                        ByRef objTrans As cTransaction, _
                                        ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT

        ' Builds the set of unlock codes from the key's lock code and eligible clerks. If at least
        ' one code exists and the logoff succeeds, it sizes, centres, styles and shows the lock
        ' panel, then updates the rear display.
        Dim KeyReturn As New KEYRETURN_STRUCT
        KeyReturn.szJournalText = String.Empty
        KeyReturn.szText = String.Empty

        Dim objFunctionFlags As New FunctionFlags.cLockTerminal(objRec)
        ' With no lock panel the handler does nothing and returns the initial struct.
        If m_objTerminalLock Is Nothing = False Then

            ' Codes from any earlier lock are cleared, then the function key's own LockCode is
            ' added before any clerk codes.
            m_objTerminalLock.ClearCodes()
            m_objTerminalLock.AddFunctionCode(objFunctionFlags.LockCode)

            '************************************************************************
            '* Get Codes To Reopen Terminal
            '************************************************************************
            Dim objClerk As New cClerk
            Dim objSecurityTable As New cClerkSecurity
            Dim objSecurityRec As cClerkSecurityRec
            Dim objClerkRec As cClerkRec = New cClerkRec()
            ' Every clerk row is read. Close runs below even if Open failed.
            If objClerk.Open("Select * From Clerks", True) = True Then
                While objClerk.EOF = False
                    '********************************************************************
                    '* When The Current Clerk Is Recalled A Second Time And Keyed In
                    '* Into The ClerkRec, It Erases The Next For There After.
                    '* - Needed to do this becuase New cClerkRec() or InitDeful
                    '* was set an Instance variable not a shared variable.
                    '********************************************************************
                    objClerkRec.InitFromDatabase(objClerk)

                    '   the clerk needs to be active in the system
                    If objClerkRec.ClerkDisabled = False Then
                        '************************************************************************
                        '* Is This Clerk Allowed To Unlock Terminal
                        '************************************************************************
                        objSecurityRec = objSecurityTable.FindCache(objClerkRec.SecurityLevel(gblOptions.cThisECR))
                        ' The security record is found by the clerk's security level for this ECR.
                        ' A clerk with no matching record contributes no codes.
                        If objSecurityRec Is Nothing = False Then
                            ' In QSR mode, kiosk-management rights add the sign-on, swipe-card and
                            ' Dallas codes. The unlock-terminal check below adds the same three
                            ' codes independently, so a clerk with both rights passes each code
                            ' twice.
                            Select Case gblOptions.cThisECR.PosMode
                                Case cECRRec.eNumPosMode.ePosModeQSR
                                    If objSecurityRec.m_bAllowKioskManagement = True Then
                                        m_objTerminalLock.AddClerkSignOnCode(objClerkRec.SignOnCode)
                                        m_objTerminalLock.AddSwipeCardCode(objClerkRec.SwipeCardCode)
                                        m_objTerminalLock.AddDallasCode(objClerkRec.DallasCode)
                                    End If
                            End Select


                            If objSecurityRec.m_bAllowUnlockTerminal = True Then
                                m_objTerminalLock.AddClerkSignOnCode(objClerkRec.SignOnCode)
                                m_objTerminalLock.AddSwipeCardCode(objClerkRec.SwipeCardCode)
                                m_objTerminalLock.AddDallasCode(objClerkRec.DallasCode)
                            End If
                        End If
                    End If

                    objClerk.MoveNext()
                End While
            End If
            ' Closes the clerk table after the loop, or after a failed Open.
            objClerk.Close()

            '******************************************************************
            '* Must Have At Least One Code To Unlock This Terminal
            '******************************************************************
            If m_objTerminalLock.UnlockCodes > 0 Then

                '****************************************************************************************
                '****************************************************************************************
                '* Lock The Terminal
                '****************************************************************************************
                '****************************************************************************************
                If LogonLogoff(objJournal, _
                               String.Empty, _
                               cClerkRec.eLogonType.eLogoff, _
                               False, _
                               False, _
                               True, _
                               False, _
                               True, _
                               objRearForm, _
                               bUnattended, _
                               objRearDisplay, _
                               objSalesBroadcast, _
                               objCCTVDevice, _
                               objCurrentClerk, _
                               objTrans, _
                               "LockTerminal_Function", _
                               objThisEcr, _
                                False) = True Then

                    ' Reached only when LogonLogoff returned True; a failed logoff leaves the
                    ' terminal unlocked and returns the initial struct. The main keyboard's
                    ' visibility is recorded on the lock object before the keyboard is hidden, so
                    ' the earlier state stays with the lock.
                    m_objTerminalLock.MainKeyboardVisible = MainKeyboard.Visible
                    If m_objTerminalLock.MainKeyboardVisible = True Then
                        MainKeyboard.Visible = False
                    End If

                    ' Small devices get a square panel, QSR mode can use a full-form kiosk image,
                    ' and every other case gets a fixed 406 x 411 panel with the keypad.
                    If gblOptions.eDeviceMode = mainModule.enumDeviceMode.eSmallDevice Then

                        Dim sDimension As Integer

                        ' Make it a square in a horizontal or verticle fashion
                        If gblOptions.ScreenRect.Width < gblOptions.ScreenRect.Height Then
                            ' The square uses the smaller screen side. On a 480 x 800 screen
                            ' sDimension is 480, so the panel is 476 x 476.
                            sDimension = gblOptions.ScreenRect.Width
                        Else
                            sDimension = gblOptions.ScreenRect.Height
                        End If


                        m_objTerminalLock.Size = New Drawing.Size(sDimension - 4, sDimension - 4)

                    ElseIf gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.ePosModeQSR Then

                        If Not m_ObjBaseForm Is Nothing Then

                            ' Looks for files named KioskClosed.* under Images\Kiosk in the
                            ' application path, sorted by name in ascending order. The first with
                            ' a .BMP, .JPG or .JPEG extension wins, compared case-insensitively
                            ' through ToUpper. For example, with KioskClosed.gif and
                            ' KioskClosed.jpg, the .gif is skipped and the .jpg is used.
                            Dim FilteredFiles As ArrayList = cUtilities.GetFiles(gblOptions.szAppPath, "Images\Kiosk\KioskClosed.*", clsCompareFileInfo.eSortOrder.eSortName_Asc)
                            Dim szExt As String
                            Dim szFirstBackGroundPicture As String = String.Empty
                            For Each f As String In FilteredFiles
                                szExt = IO.Path.GetExtension(f).ToUpper

                                Select Case szExt
                                    Case ".BMP", ".JPG", ".JPEG"
                                        szFirstBackGroundPicture = f
                                        Exit For
                                End Select
                            Next

                            ' When an image is found, the panel covers the whole base form with
                            ' the image as background and the keypad hidden. Otherwise it falls
                            ' back to the fixed size with the keypad shown.
                            If szFirstBackGroundPicture.Length > 0 Then
                                m_objTerminalLock.Size = New Drawing.Size(m_ObjBaseForm.Width, m_ObjBaseForm.Height)
                                m_objTerminalLock.BackImageFile = szFirstBackGroundPicture
                                m_objTerminalLock.Hidekeypad()
                            Else
                                m_objTerminalLock.Size = New Drawing.Size(406, 411)
                                m_objTerminalLock.ShowKeypad()
                            End If

                        Else
                            ' QSR mode without a base form gets the fixed size, but the keypad's
                            ' visibility is left as it was.
                            m_objTerminalLock.Size = New Drawing.Size(406, 411)
                        End If

                    Else
                        m_objTerminalLock.Size = New Drawing.Size(406, 411)
                        m_objTerminalLock.ShowKeypad()
                    End If

                    m_objTerminalLock.TerminalLocked = True

                    m_objTerminalLock.Title = cUsrTxt.Txt("Terminal Locked")

                    ' Centres the panel in the base form's client area. With a client width of
                    ' 1024 and a panel 406 wide, Left is 512 - 203 = 309. Because / produces a
                    ' Double that is rounded to even on assignment, a width of 1023 gives 308.5,
                    ' which becomes 308.
                    m_objTerminalLock.Left = (ClientRectamgleWidth / 2) - (m_objTerminalLock.Width / 2)
                    m_objTerminalLock.Top = (ClientRectamgleHeight / 2) - (m_objTerminalLock.Height / 2)

                    ' Styles the panel with the global background, button and text colours, this
                    ' ECR's button theme and bevel flag, and the default font name, size and
                    ' style.
                    m_objTerminalLock.Init(cGlobalOptions.GetOption.m_BackGround1, _
                                            cGlobalOptions.GetOption.m_BackGround2, _
                                            cGlobalOptions.GetOption.m_ButtonColour, _
                                            cGlobalOptions.GetOption.m_ButtonTextColour, _
                                            gblOptions.cThisECR.ButtonTheme, _
                                            gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.ebitUseBevelDropShadow), _
                                            cGlobalOptions.GetOption.DefaultFontName, _
                                            GetDefaultFontSize, _
                                            cGlobalOptions.GetOption.DefaultFontStyle, _
                                            cGlobalOptions.GetOption.m_TextColour)

                    ' BringToFront keeps the panel above the other controls. bLockTerminalOccured
                    ' tells the caller that the lock took place.
                    Me.m_objTerminalLock.Visible = True
                    Me.m_objTerminalLock.BringToFront()
                    KeyReturn.bLockTerminalOccured = True

                    '****************************************************************************************************
                    '* Update The Rear Screen
                    '****************************************************************************************************
                    ShowTerminalLockedMessage(objRearDisplay)


                End If

            Else
                ' With no unlock codes the terminal is not locked and no logoff is attempted.
                KeyReturn.szText = cUsrTxt.Txt("No Unlock Code Specified")
                KeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            End If
        End If

        Return KeyReturn
    End Function
#End Region
End Class
