' Extends the POS engine with table-reservation and PlayLink play-area features. The reservation
' side opens the reservation interface with InitResInterface, keeps it in m_objResInterface, and
' fetches booking details by the transaction's check ID and booking reference. From those details
' it builds keyboard keys or a pre-order screen. The PlayLink side takes a media payment out of a
' booking's deposit, and checks guests in after a capacity check and a confirmation popup. A
' check-in is saved to the local bookings table, written to a sales file and added to the open
' transaction. A further function lists the current check-ins.
Option Strict Off
Option Explicit On

Imports EposDatabase
Imports CustomControl
Imports SoapApis
Imports SoapApis.PlayLinkReference

Partial Public Class cEposEngine
    Inherits cEngineBase


#Region "Reservations"

    ''' <summary>
    ''' Appends key records to arrKeys for the booking linked to objTrans, and does nothing if no
    ''' reservation interface is open or the lookup reports an error. If lKeyboardNo is positive,
    ''' only the keys of the keyboard with that number are added. If it is zero or negative, one
    ''' eResKeyboard key is added per keyboard, and its key offset carries the keyboard number.
    ''' Keyboards with a null or empty key array are skipped in both modes.
    ''' </summary>
    Private Sub GetReservationKeys(ByRef objTrans As cTransaction, lKeyboardNo As Long, ByRef arrKeys As ArrayList)

        Dim objRecord As cKeyboardDetRec

        If m_objResInterface IsNot Nothing Then
            ' Runs the same lookup as InitTableReservationPreBookings, keyed on the transaction's
            ' reservation check ID and booking reference.
            Dim objResult As cResTableInterface.cGetBookingInfoResult = m_objResInterface.GetBookingInfo(objTrans.ResCheckID, objTrans.ResBookingRef)
            If Not objResult.m_bError Then
                If objResult.m_arrKeyboards IsNot Nothing Then
                    For Each objKeyboard As cRCloudRequests.cResKeyboardRec In objResult.m_arrKeyboards
                        If objKeyboard.m_arrKeys IsNot Nothing AndAlso objKeyboard.m_arrKeys.Length > 0 Then
                            If lKeyboardNo > 0 Then
                                If objKeyboard.m_lKeyboardNo = lKeyboardNo Then
                                    For Each objKey As cRCloudRequests.cResKeyboardRec.cRcloudKeyboardKey In objKeyboard.m_arrKeys
                                        objRecord = New cKeyboardDetRec
                                        ' The remote key type number is cast straight to the local
                                        ' button key type enum, so both sides must share the same
                                        ' numbering.
                                        SetKeyDefaults(objRecord, objKey.m_szDescription, CType(objKey.m_iKeyType, KeyboardControl.cButton.enumKeyTypes), objKey.m_iKeyOffset)
                                        objRecord.m_iModifier = objKey.m_iModifier
                                        ' The key's section number is stored in the record ID.
                                        objRecord.m_ID = objKey.m_iSection
                                        objRecord.m_dPrice = objKey.m_dPrice
                                        ' Price override is always set, so the price sent with the
                                        ' booking is used rather than a locally looked-up price.
                                        objRecord.m_bOverridePrice = True
                                        objRecord.m_iPriceLevel = objKey.m_iPriceLevel

                                        objRecord.m_bIgnoreCondiments = objKey.m_bIgnoreCondiments
                                        objRecord.m_lPrintGroup = objKey.m_lPrintGroup

                                        ' A zero or negative alignment maps to Unknown. The font,
                                        ' colour, bold and column settings below are copied only
                                        ' when set (non-empty, non-zero, or more than one column),
                                        ' so otherwise the values from SetKeyDefaults remain.
                                        If objKey.m_iTextAlign > 0 Then
                                            objRecord.m_eTextAlignment = CType(objKey.m_iTextAlign, CustomControl.Theme.TextAlignment)
                                        Else
                                            objRecord.m_eTextAlignment = CustomControl.Theme.TextAlignment.Unknown
                                        End If
                                        If objKey.m_szFont.Length > 0 Then
                                            objRecord.m_FontFamily = objKey.m_szFont
                                        End If
                                        If objKey.m_iFontSize > 0 Then
                                            objRecord.m_FontSize = objKey.m_iFontSize
                                        End If
                                        If objKey.m_iFontColour <> 0 Then
                                            objRecord.m_TextColour = objKey.m_iFontColour
                                        End If
                                        If objKey.m_iBackColour <> 0 Then
                                            objRecord.m_KeyColour = objKey.m_iBackColour
                                        End If
                                        If objKey.m_bFontBold Then
                                            objRecord.m_FontStyle = FontStyle.Bold
                                        End If
                                        ' A key with three columns gets m_KeysRight = 3. A key
                                        ' with one column keeps its default width.
                                        If objKey.m_iKeyCols > 1 Then
                                            objRecord.m_KeysRight = objKey.m_iKeyCols
                                        End If

                                        arrKeys.Add(objRecord)

                                    Next
                                End If
                            Else
                                ' Summary mode: one navigation key per keyboard, labelled with the
                                ' keyboard name and styled by the same rules as the individual
                                ' keys above.
                                objRecord = New cKeyboardDetRec
                                SetKeyDefaults(objRecord, objKeyboard.m_szName, KeyboardControl.cButton.enumKeyTypes.eResKeyboard, objKeyboard.m_lKeyboardNo)

                                If objKeyboard.m_iTextAlign > 0 Then
                                    objRecord.m_eTextAlignment = CType(objKeyboard.m_iTextAlign, CustomControl.Theme.TextAlignment)
                                Else
                                    objRecord.m_eTextAlignment = CustomControl.Theme.TextAlignment.Unknown
                                End If
                                If objKeyboard.m_szFont.Length > 0 Then
                                    objRecord.m_FontFamily = objKeyboard.m_szFont
                                End If
                                If objKeyboard.m_iFontSize > 0 Then
                                    objRecord.m_FontSize = objKeyboard.m_iFontSize
                                End If
                                If objKeyboard.m_iFontColour <> 0 Then
                                    objRecord.m_TextColour = objKeyboard.m_iFontColour
                                End If
                                If objKeyboard.m_iBackColour <> 0 Then
                                    objRecord.m_KeyColour = objKeyboard.m_iBackColour
                                End If
                                If objKeyboard.m_bFontBold Then
                                    objRecord.m_FontStyle = FontStyle.Bold
                                End If
                                If objKeyboard.m_iKeyCols > 1 Then
                                    objRecord.m_KeysRight = objKeyboard.m_iKeyCols
                                End If

                                arrKeys.Add(objRecord)
                            End If
                        End If
                    Next
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Handles the table-reservation function key, using its function flags to choose between the
    ''' reservation keyboard and the pre-booking screen. It returns an error when there is no
    ''' transaction, no linked booking reference or an unrecognised function type. Only objTrans and
    ''' objRec are read here.
    ''' </summary>
    Private Function TableReservationKeyboard_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, objRec As cFunctionsRec,
                                                       ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen,
                                                       bUnattended As Boolean, ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice) As KEYRETURN_STRUCT

        Dim objReturn As New KEYRETURN_STRUCT
        objReturn.szJournalText = String.Empty
        objReturn.szText = String.Empty

        Dim objFunctionFlags As New FunctionFlags.cTableReservationFunction(objRec)

        If objTrans IsNot Nothing Then

            If objTrans.ResBookingRef.Length > 0 Then
                Select Case objFunctionFlags.m_eFunctionType
                    Case FunctionFlags.cTableReservationFunction.enumFunctionType.eKeyboard
                        ' The final 0 keyboard number asks for the top-level keyboard list,
                        ' matching the zero case in GetReservationKeys.
                        objReturn = InitTableReservationKeyboard(True, objTrans, 0)
                    Case FunctionFlags.cTableReservationFunction.enumFunctionType.ePreBooking
                        objReturn = InitTableReservationPreBookings(objTrans)
                    Case Else
                        objReturn.iRetCode = eNumRetCode.ResultError
                        objReturn.szText = cUsrTxt.Txt("Unknown Type")
                End Select
            Else
                objReturn.iRetCode = eNumRetCode.ResultError
                objReturn.szText = cUsrTxt.Txt("No Reservation Linked")
            End If
        Else
            objReturn.iRetCode = eNumRetCode.ResultError
            objReturn.szText = cUsrTxt.NoTransaction
        End If


        Return objReturn

    End Function

    ''' <summary>
    ''' Opens, or reopens, the table-reservation interface and returns the interface's own result.
    ''' Any existing instance is closed first and then kept, so the same object is reopened with the
    ''' current settings rather than being replaced.
    ''' </summary>
    Public Function InitResInterface() As cResTableInterface.cResult

        If m_objResInterface IsNot Nothing Then
            m_objResInterface.CloseInterface()
        End If

        Dim objInterfaceRec As cInterfaces.cTableResInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eTableReservation)

        ' An empty location on the interface record falls back to the global location code, which
        ' is also passed separately as the final location argument.
        Dim szBranch As String = objInterfaceRec.Location
        If szBranch.Length = 0 Then
            szBranch = cGlobalOptions.GetOption.LocationCode
        End If

        If m_objResInterface Is Nothing Then
            m_objResInterface = New cResTableInterface(gblOptions.szAppPath, gblOptions.szVersionString)
        End If

        Return m_objResInterface.OpenInterface(gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, objInterfaceRec.InterfaceType, objInterfaceRec.Port, objInterfaceRec.URL, szBranch,
                                               objInterfaceRec.SecondSecret, objInterfaceRec.AppID, cGlobalOptions.GetOption.LocationCode, objInterfaceRec, gblOptions.szVersionString)

    End Function

    ''' <summary>
    ''' Shows the booking's pre-order items in a full-screen form. It returns an error when no
    ''' interface is open, when the lookup fails (using the interface's error text) or when the
    ''' booking has no pre-order item array.
    ''' </summary>
    Public Function InitTableReservationPreBookings(ByRef objTrans As cTransaction) As KEYRETURN_STRUCT

        Dim objResult As New KEYRETURN_STRUCT
        objResult.szText = String.Empty
        objResult.szJournalText = String.Empty

        If m_objResInterface IsNot Nothing Then

            Dim objBooking As cResTableInterface.cGetBookingInfoResult = m_objResInterface.GetBookingInfo(objTrans.ResCheckID, objTrans.ResBookingRef)
            If Not objBooking.m_bError Then
                If objBooking.m_arrPreOrderItems IsNot Nothing Then

                    ' objResult is handed to ConstructFullScreenForm, which fills it in with the
                    ' form type and transaction. An empty, non-null item array still opens the
                    ' form.
                    ConstructFullScreenForm(objResult, eContainterForm.eReservationPreBookings, New frmReservationPreBookings(objBooking.m_arrPreOrderItems), objTrans)

                Else
                    objResult.iRetCode = eNumRetCode.ResultError
                    objResult.szText = cUsrTxt.Txt("No Pre Order Items")
                End If
            Else
                objResult.iRetCode = eNumRetCode.ResultError
                objResult.szText = objBooking.m_szError
            End If
        Else
            objResult.iRetCode = eNumRetCode.ResultError
            objResult.szText = cUsrTxt.Txt("No Reservation Interface")
        End If

        Return objResult

    End Function

#End Region

#Region "PlayLink"

    ''' <summary>
    ''' Pays a media amount out of a PlayLink booking deposit and returns a card result whose
    ''' m_dValue is the requested value. It fetches bookings awaiting arrival and lets the operator
    ''' choose one whose deposit covers dValue. It then sends a negative media line for that booking
    ''' to the update call.
    ''' </summary>
    Private Function HandlePlayLinkDepositMedia(objThisEcr As cECRRec, ByRef objTrans As cTransaction, dValue As Double, objMediaRec As cMediaRec,
                                                ByRef objCurrentClerk As cClerkRec,
                                                ByRef objKeyEventArgs As PosLinkKeyEventArgs, bUnattended As Boolean) As cMediaCardResult


        Dim objResult As New cMediaCardResult
        objResult.m_iRetCode = eNumRetCode.ResultOK
        objResult.m_szText = String.Empty
        objResult.m_dValue = dValue
        objResult.m_szJournalText = String.Empty
        objResult.m_szEmailAddress = String.Empty

        ' Training mode and engineer mode are checked one after the other. If both apply, the
        ' engineer message is the one returned. A missing transaction sets the same text in both
        ' checks.
        If objTrans IsNot Nothing Then
            If objTrans.TrainingTrack Then
                objResult.m_iRetCode = eNumRetCode.ResultError
                objResult.m_szText = cUsrTxt.NotAllowedInTrainingMode
            End If
        Else
            objResult.m_iRetCode = eNumRetCode.ResultError
            objResult.m_szText = cUsrTxt.NoTransaction
        End If

        If objTrans IsNot Nothing Then
            If objTrans.EngineerTrack Then
                objResult.m_iRetCode = eNumRetCode.ResultError
                objResult.m_szText = cUsrTxt.Txt("Not Allowed In Engineer")
            End If
        Else
            objResult.m_iRetCode = eNumRetCode.ResultError
            objResult.m_szText = cUsrTxt.NoTransaction
        End If

        If objResult.m_iRetCode = eNumRetCode.ResultOK Then

            Dim objRequests As New cPosLinkPlayLinkRequests(objThisEcr, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName,
                                                            cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

            ' Only bookings with status await_arrival are requested.
            Dim objBookingResult As cGetPlayLinkBookingsResult = objRequests.GetPlayLinkBookings(-1, 0, 0, 0, eBookingStatus.await_arrival)

            If objBookingResult IsNot Nothing Then

                If objBookingResult.m_eErrorCode = eNumErrorStatus.error_occured Then
                    objResult.m_iRetCode = eNumRetCode.ResultError
                    objResult.m_szText = objBookingResult.m_szError
                Else

                    ' A null booking array gives an error with empty text, and an empty array
                    ' gives "No Bookings".
                    If objBookingResult.m_arrBookings IsNot Nothing Then
                        If objBookingResult.m_arrBookings.Length > 0 Then
                            ' Selection needs an operator, so unattended calls are refused before
                            ' any form is built.
                            If Not bUnattended Then
                                Dim objForm As New frmListSelection
                                Dim objAreas As New cSeatingAreas
                                objForm.Title = cUsrTxt.Txt("Select A Booking")
                                objForm.AddCol(1, "XXXXXXXX", cUsrTxt.Txt("Ref"))
                                objForm.AddCol(2, "XXXXXXXXXXXXXXXX", cUsrTxt.Txt("Customer"))
                                objForm.AddCol(3, "XXX.XXX", cUsrTxt.Txt("Deposit"))

                                For Each objBookingRec As cPlayLinkBookingHeadRec In objBookingResult.m_arrBookings

                                    ' Bookings whose paid deposit is below dValue are left out.
                                    ' With dValue 20, a booking with 15 paid is hidden and one
                                    ' with 25 paid is listed.
                                    If objBookingRec.m_dDepositPaid >= dValue Then
                                        Dim objItem As New RoundedListview.RoundedListViewItem
                                        objItem.ItemData = objBookingRec
                                        objItem.SetItem(1, 1, objBookingRec.m_lBookingRef)
                                        objItem.SetItem(2, 1, FormatCustomerName(0, objBookingRec.m_szTitle, objBookingRec.m_szFirstName, objBookingRec.m_szLastName, String.Empty))
                                        objItem.SetItem(3, 1, FormatVal(objBookingRec.m_dDepositPaid))
                                        objForm.AddItem(objItem)
                                    End If
                                Next

                                objForm.ShowDialog(m_ObjBaseForm)

                                ' If the dialog closes without OK, or with no selection, no update
                                ' is sent and the result keeps its initial ResultOK.
                                If objForm.DialogResult = Windows.Forms.DialogResult.OK Then
                                    Dim objBookingRec As cPlayLinkBookingHeadRec = objForm.SelectedItem()
                                    If objBookingRec IsNot Nothing Then

                                        ' The deposit is reduced on the selected record before it
                                        ' is sent. After a 20 payment, 25 paid becomes 5.
                                        objBookingRec.m_dDepositPaid -= dValue

                                        ' The line key is a random 64-bit number taken from the
                                        ' first 8 bytes of a new GUID.
                                        Dim objGuid = Guid.NewGuid()
                                        Dim arrBytes As Byte() = objGuid.ToByteArray()

                                        Dim objTransItem(0) As cPlayLinkBookingDetRec
                                        objTransItem(0).m_lLineKey = BitConverter.ToInt64(arrBytes, 0)
                                        objTransItem(0).m_iItemType = 2
                                        objTransItem(0).m_lOffset = objMediaRec.m_lMediaNo
                                        objTransItem(0).m_iQty = 1
                                        ' The line value is negative, so a 20 payment is recorded
                                        ' as -20 against the booking. Item type 2 and an offset
                                        ' equal to the media number tie the line to the media
                                        ' used.
                                        objTransItem(0).m_dValue = dValue * -1
                                        objTransItem(0).m_bCommited = True
                                        objTransItem(0).m_lClerkID = objCurrentClerk.ClerkID
                                        objTransItem(0).m_dtBusDate = objThisEcr.BusinessDate
                                        objTransItem(0).m_iUnits = 0
                                        objTransItem(0).m_szDescription = objMediaRec.Description

                                        ' Only an error_occured status from the update is passed
                                        ' back. Any other outcome leaves the result as ResultOK.
                                        Dim objUpdateResult As cUpdatePlayLinkBookingResult = UpdatePlayLinkBookingToStockNet(objBookingRec, objTransItem)
                                        If objUpdateResult.m_eErrorCode = eNumErrorStatus.error_occured Then
                                            objResult.m_iRetCode = eNumRetCode.ResultError
                                            objResult.m_szText = objUpdateResult.m_szError
                                        End If

                                    End If
                                End If

                                objForm.Dispose()
                                objForm = Nothing


                            Else
                                objResult.m_iRetCode = eNumRetCode.ResultError
                                objResult.m_szText = "Not Allowed Unattended"
                            End If
                        Else
                            objResult.m_iRetCode = eNumRetCode.ResultError
                            objResult.m_szText = cUsrTxt.Txt("No Bookings")
                        End If
                    Else
                        objResult.m_iRetCode = eNumRetCode.ResultError
                        objResult.m_szText = String.Empty
                    End If
                End If
            Else
                ' A null booking result is reported with the request object's last exception text.
                objResult.m_iRetCode = eNumRetCode.ResultError
                objResult.m_szText = objRequests.LastException
            End If

        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Checks guests into a PlayLink booking. When a maximum capacity is configured, it first
    ''' totals the units already checked in and warns, or refuses when unattended, if the new group
    ''' would exceed the limit. It then confirms with a popup and, on OK, inserts or updates the
    ''' local booking row as checked in. Finally it writes the row to the sales file, adds it to the
    ''' transaction and stamps the booking reference on the PlayLink PLU items.
    ''' </summary>
    Private Function HandlePlayLinkCheckIn(objThisEcr As cECRRec, ByRef objJournal As CustomJournal, iTotalUnits As Integer, objPlayLinkArea As cPlayLinkAreas.cPlayLinkAreasRec,
                                           objCustomer As cCustomerInfo, ByRef objTrans As cTransaction, objSlotRec As cPlayLinkTimeSlots.cPlayLinkSlot, lClerkID As Long,
                                           arrPlayLinkPLUS As ArrayList, lBookingRef As Long, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                           ByRef objRearForm As frmRearScreen, bAddCustomer As Boolean, objFuncRec As cFunctionsRec, bUnattended As Boolean,
                                           objRearDisplay As cRearDisplay, objSalesBroadcast As cSalesBroadcast, objCCTVDevice As cCCTVDevice) As KEYRETURN_STRUCT

        Dim objResult As New KEYRETURN_STRUCT
        objResult.iRetCode = eNumRetCode.ResultOK
        objResult.szText = String.Empty

        Dim objRecordset As New cPlayLinkBookingsHead()

        ' The capacity check runs only when the maximum capacity is positive. Zero or less turns
        ' it off.
        If cGlobalOptions.GetOption.PlayLinkMaxCapacity > 0 Then
            Dim iCapacity As Integer = 0
            Dim iMinsToExit As Integer = -1
            ' Rows are read in arrival order so that the running total gives the earliest time at
            ' which enough places should be free.
            If objRecordset.Open("Select * From " & objRecordset.TableName & " Where Status=" & cPlayLinkBookingsHead.eStatus.eCheckIn & " ORDER BY ArriveTime", True) Then
                Dim iBookingTotal As Integer = 0
                While Not objRecordset.EOF

                    Dim dtArriveTime As DateTime = objRecordset.DateValue("ArriveTime")
                    ' Minutes until this booking's play time ends, measured from now. Bookings
                    ' already past their end are clamped to 0 below.
                    Dim objDuration As TimeSpan = dtArriveTime.AddMinutes(objRecordset.LongValue("Duration")) - DateTime.Now
                    Dim iExitIn As Integer
                    Try
                        ' Rounding to one decimal place and then CInt gives whole minutes using
                        ' banker's rounding: 12.46 becomes 12.5 and then 12. A conversion failure
                        ' is asserted and treated as 0.
                        iExitIn = CInt(Math.Round(objDuration.TotalMinutes, 1))
                    Catch ex As Exception
                        DoAssert(ex)
                        iExitIn = 0
                    End Try
                    If iExitIn < 0 Then
                        iExitIn = 0
                    End If
                    iBookingTotal = objRecordset.LongValue("TotalUnits")
                    iCapacity += iBookingTotal

                    ' Records the exit time of the first booking at which the running total
                    ' reaches the requested units. For a request of 4 units and bookings of 3
                    ' units (exit in 10 minutes) and 2 units (exit in 25 minutes), the total goes
                    ' 3 and then 5, so 25 is shown.
                    If iMinsToExit = -1 AndAlso iCapacity >= iTotalUnits Then
                        iMinsToExit = iExitIn
                    End If

                    objRecordset.MoveNext()
                End While
            End If
            objRecordset.Close()

            Dim szIn As String = String.Empty
            If iMinsToExit <> -1 Then
                szIn = vbNewLine & "Next Availability Expected "
                If iMinsToExit < 1 Then
                    szIn &= "Now"
                Else
                    szIn &= iMinsToExit & " Minutes"
                End If
                szIn &= vbNewLine
            End If

            ' For example, a maximum of 20, with 18 already in and 4 arriving, gives 22 and so
            ' triggers the warning.
            Dim iNewGuests As Integer = iTotalUnits + iCapacity
            If iNewGuests > cGlobalOptions.GetOption.PlayLinkMaxCapacity Then

                If Not bUnattended Then
                    ' Choosing the second (Cancel) button stops the check-in with empty error
                    ' text, while OK continues past the limit. The availability text is appended
                    ' to the guest count.
                    If SafeShowMsgBox(cUsrTxt.Txt("Max Capacity Of #1 Reached", {cGlobalOptions.GetOption.PlayLinkMaxCapacity}), cUsrTxt.Txt("Current Guest Count Will Be #1 Continue ?", {iNewGuests & szIn}), 30, cUsrTxt.Txt("OK"), cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton2 Then
                        objResult.iRetCode = eNumRetCode.ResultError
                    End If
                Else
                    ' Unattended callers cannot confirm the override, so exceeding capacity is
                    ' always an error for them.
                    objResult.iRetCode = eNumRetCode.ResultError
                    objResult.szText = "Max Capacity Reached"
                End If
            End If

        End If


        If objResult.iRetCode = eNumRetCode.ResultOK Then
            Dim objForm As New frmMsgBox(cUsrTxt.Txt("Check In"), String.Empty)

            ' Layout for the confirmation popup: rows are the title height plus 5 pixels high, and
            ' the 100-pixel colour swatch is centred by starting it at half the form width minus
            ' 50.
            Dim iWidth As Integer = 100
            Dim iHeight As Integer = objForm.TitleHeight + 5
            Dim iX As Integer = objForm.Width / 2
            Dim iY As Integer = objForm.TitleHeight + 10
            iX -= iWidth / 2

            ' A slot without a valid colour still moves down one row, so the lines below keep the
            ' same position.
            If objSlotRec IsNot Nothing Then
                If objSlotRec.VaildColour Then
                    objForm.AddText(0, iY, objForm.Width, iHeight, cUsrTxt.Txt("Issue Colour"), StringAlignment.Center)
                    iY += iHeight
                    objForm.AddColour(iX, iY, iWidth, iHeight, objSlotRec.m_objColour, StringAlignment.Center)
                Else
                    iY += iHeight
                End If
            End If

            ' The confirmation, and everything that saves the booking, runs only when a customer
            ' is supplied. With no customer, nothing is written and the result stays ResultOK.
            If objCustomer IsNot Nothing Then
                iY += iHeight
                objForm.AddText(0, iY, objForm.Width, iHeight, objCustomer.FormattedName, StringAlignment.Center)
                iY += iHeight
                objForm.AddText(0, iY, objForm.Width, iHeight, "Confirm " & iTotalUnits & " " & cGlobalOptions.GetOption.PlayLinkUnitDescription, StringAlignment.Center)

                objForm.initOKCancel()

                ' The popup closes by itself after 30 seconds with the second button selected,
                ' which counts as cancel. Unattended calls skip the popup and act as if OK had
                ' been pressed.
                objForm.SetAutoCloseTimeOut(30, frmPopupBase.eButtonSelected.eButton2)
                If Not bUnattended Then
                    objForm.ShowDialog(m_ObjBaseForm)
                Else
                    objForm.ButtonSelected = frmPopupBase.eButtonSelected.eButton1
                End If
                If objForm.ButtonSelected = frmPopupBase.eButtonSelected.eButton1 Then

                    If bAddCustomer Then
                        AddCustomerToTrans(objFuncRec, objTrans, objCustomer, objJournal, objCurrentClerk, objRearForm, objKeyEventArgs, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice)
                    End If

                    ' Rebuilds the business date from day, month and year only, so any time part
                    ' is dropped.
                    Dim dtBusDate As Date = cUtilities.MakeDate(objThisEcr.BusinessDate.Day, objThisEcr.BusinessDate.Month, objThisEcr.BusinessDate.Year)
                    Dim objBookingsHead As New cPlayLinkBookingsHead
                    ' A booking reference of zero or less is an error, because the row is keyed on
                    ' it.
                    If lBookingRef > 0 Then
                        ' Looks for an existing local row for this booking. If none is found a new
                        ' one is created with the key fields, otherwise the found row is edited,
                        ' so a repeat check-in overwrites the earlier one.
                        If objBookingsHead.Open("Select * From " & objBookingsHead.TableName & " Where BookingRef=" & lBookingRef & " And LocalTrans=1", False) Then

                            If objBookingsHead.EOF Then
                                objBookingsHead.AddNew()
                                objBookingsHead.SetFields("BookingRef", lBookingRef)
                                objBookingsHead.SetFields("LocalTrans", 1)
                            Else
                                objBookingsHead.Edit()
                            End If
                            objBookingsHead.SetFields("CustomerID", objCustomer.m_lCustomerNo)
                            objBookingsHead.SetFields("Title", objCustomer.m_szTitle)
                            objBookingsHead.SetFields("Forename", objCustomer.m_szFirstName)
                            objBookingsHead.SetFields("Surname", objCustomer.m_szLastName)
                            objBookingsHead.SetFields("Address1", objCustomer.m_szAddress1)
                            objBookingsHead.SetFields("Address2", objCustomer.m_szAddress2)
                            objBookingsHead.SetFields("Address3", objCustomer.m_szAddress3)
                            objBookingsHead.SetFields("Address4", objCustomer.m_szAddress4)
                            objBookingsHead.SetFields("Postcode", objCustomer.m_szPostCode)
                            objBookingsHead.SetFields("Phone", objCustomer.m_szPhone)
                            ' The arrival time set here, together with Duration, is what the
                            ' capacity check above uses to estimate exit times.
                            objBookingsHead.SetFields("ArriveTime", DateTime.Now())
                            If objPlayLinkArea IsNot Nothing Then
                                objBookingsHead.SetFields("Duration", objPlayLinkArea.PlayDuration)
                                objBookingsHead.SetFields("BookingArea", objPlayLinkArea.m_iOffset)
                            Else
                                ' With no area, a zero duration means the booking counts as
                                ' exiting at once in later capacity checks.
                                objBookingsHead.SetFields("Duration", 0)
                                objBookingsHead.SetFields("BookingArea", 0)
                            End If
                            If objSlotRec IsNot Nothing Then
                                objBookingsHead.SetFields("StartTimeBand", objSlotRec.m_iBandNo)
                            Else
                                objBookingsHead.SetFields("StartTimeBand", -1)
                            End If

                            objBookingsHead.SetFields("BusDate", dtBusDate)
                            objBookingsHead.SetFields("TotalUnits", iTotalUnits)
                            objBookingsHead.SetFields("ClerkID", lClerkID)
                            objBookingsHead.SetFields("Status", cPlayLinkBookingsHead.eStatus.eCheckIn)

                            Dim objBookingRec As New cPlayLinkBookingsHead.cPlayLinkBookingsHeadRec
                            ' The record is filled from the pending field values before Update, so
                            ' its SendString matches what is saved.
                            objBookingRec.InitFromDataBase(objBookingsHead)

                            If objBookingsHead.Update() = False Then
                                objResult.iRetCode = eNumRetCode.ResultError
                                objResult.szText = "Failed To Update " & objBookingsHead.TableName & " : " & objBookingsHead.GetLastError.Description

                            Else

                                ' The sales line is the record's SendString, followed by the
                                ' current hour, minute and second, each ended by a Chr(3)
                                ' separator. It is written only if the file opens, and a failure
                                ' to open it does not change the result.
                                Dim objWriter As New cSalesFileWriter(cSalesFileWriter.eNumType.ePlayLinkBookings, gblOptions.szAppPath, objThisEcr.BusinessDate, objThisEcr.EcrNo, 0, "IN")
                                If objWriter.OpenFile() Then
                                    objWriter.WriteLine(objBookingRec.SendString & DateTime.Now.Hour & Chr(3) & DateTime.Now.Minute & Chr(3) & DateTime.Now.Second & Chr(3))
                                    objWriter.CloseFile()
                                End If

                                If objTrans IsNot Nothing Then
                                    objTrans.AddPlayLinkBooking(objJournal, CurrencySymbol, objCurrentClerk, objBookingRec.m_lCustomerID, objBookingRec.SendString, objThisEcr, objSalesBroadcast, objCCTVDevice, lBookingRef, objKeyEventArgs.SecurityClerkOverride, objRearForm)
                                End If

                                ' PLU items that have no booking reference yet (less than 1) are
                                ' given this booking's reference. Items already linked to a
                                ' reference are left unchanged.
                                If arrPlayLinkPLUS IsNot Nothing Then
                                    For Each objStockItem As cTransItem In arrPlayLinkPLUS
                                        If objStockItem.PlayLinkBookingRef < 1 Then
                                            objStockItem.PlayLinkBookingRef = lBookingRef
                                        ElseIf objStockItem.PlayLinkBookingRef <> lBookingRef Then
                                        End If
                                    Next
                                End If

                            End If
                        Else
                            objResult.iRetCode = eNumRetCode.ResultError
                            objResult.szText = "Failed To Open " & objBookingsHead.TableName & " : " & objBookingsHead.GetLastError.Description

                        End If
                    Else
                        objResult.iRetCode = eNumRetCode.ResultError
                        objResult.szText = cUsrTxt.Txt("Failed To Get Booking Ref")
                    End If
                    objBookingsHead.Close()
                Else
                    ' Cancelling the confirmation returns an error with empty text, so no message
                    ' is shown for it.
                    objResult.iRetCode = eNumRetCode.ResultError
                    objResult.szText = String.Empty
                End If
            End If
            objForm.Dispose()
            objForm = Nothing

        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Shows the PlayLink check-ins for the current business date in a selection form sized to the
    ''' screen width minus 40 pixels. The dialog result is not acted on, and the returned structure
    ''' has only its two text fields set to empty.
    ''' </summary>
    Private Function ListPlayLinkCheckins_Function(ByRef objTrans As cTransaction, objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT

        Dim objResult As New KEYRETURN_STRUCT
        objResult.szJournalText = String.Empty
        objResult.szText = String.Empty

        Dim objForm As New frmSelectPreSalesBooking(0, gblOptions.cThisECR.BusinessDate, String.Empty, frmSelectPreSalesBooking.enumDisplayMode.ePlayLinkCheckIns)
        objForm.Width = gblOptions.ScreenRect.Width - 40
        objForm.ShowDialog(m_ObjBaseForm)
        Select Case objForm.DialogResult
            Case DialogResult.OK
            Case DialogResult.Cancel
        End Select
        objForm.Dispose()

        Return objResult

    End Function


#End Region


End Class
