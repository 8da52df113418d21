' Posts a transaction's charges to a guest room account through an external rooms interface, and
' formats room numbers with a site mask. HandleExternalDeviceRoomProc copies the room enquiry
' result, transaction, clerk and terminal details into a cPostToRoomData. For one rooms system it
' first checks the credit limit, with an optional manager override. It then fills posting lines
' from the cRoomSummaryItems collection using rules that differ by rooms system, and sends them
' either through another terminal over TCP or through a locally opened device. Every outcome is
' reported through the ByRef objRetValue, whose m_bError flag gates each later stage; each summary
' is marked as posted only on success.
Partial Public Class cEposEngine
  Inherits cEngineBase

  ''' <summary>
  ''' objRetValue is the only result. On failure m_bError and m_szError are set; on success m_szRef
  ''' is set; m_bConnectionError and m_bInterfaceError are set only on the local-device path. If
  ''' objRetValue.m_bError is already True on entry, no lines are built or sent and m_szError is
  ''' left unchanged.
  ''' </summary>
  Private Sub HandleExternalDeviceRoomProc(ByVal szAppPath As String, ByRef objRoomDetails As cEnterRoomResult, ByRef objTrans As EposDatabase.cTransaction, ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                           ByVal arrRoomItems As Collection, ByVal lMediaNo As Long, ByVal dMediaVal As Decimal, ByRef objRetValue As cPostToRoomResult, ByVal objRoomsInterface As EposDatabase.cRoomSiteIdsDetailRec, _
                                           ByVal objThisEcr As EposDatabase.cECRRec, ByVal bUnattended As Boolean, ByVal bNonRoomPosting As Boolean, ByVal dtDateTime As Date)


    ' Stays False unless a clerk whose security record allows the rooms credit limit override
    ' approves. False after the limit check blocks the post.
    Dim bOverrideRoomCreditLimit As Boolean
    Dim objEcr As EposDatabase.cECRRec = Nothing
    ' objIrcFile looks up the relay terminal's record by number. objControl issues the next room
    ' posting sequence number just before each send.
    Dim objIrcFile As New EposDatabase.cIRCFile
    Dim objControl As New EposDatabase.cControl
    ' Set True only for the rooms system whose summaries are later marked with SetAsPostedPLU. The
    ' SetAsPosted calls therefore always receive False.
    Dim bPluSalesPending As Boolean = False


    ' A year before 2000, such as an unset Date whose year is 1, is treated as missing and
    ' replaced by the current time. The result feeds both the shift number and the business date.
    If dtDateTime.Year < 2000 Then dtDateTime = Date.Now

    Dim bRoomNoEntered As Boolean = False
    ' A non-room posting needs no room number. Otherwise an empty RoomNo skips everything and ends
    ' in the "Room Not Entered" error.
    If bNonRoomPosting = True Then
      bRoomNoEntered = True
    Else
      If objRoomDetails.RoomNo.Length > 0 Then bRoomNoEntered = True
    End If

    If bRoomNoEntered = True Then

      ' The header is filled from the enquiry result, the transaction, the terminal and the
      ' interface settings. All of this happens before Init and before any AddItem call.
      Dim objRoomDetailsToPost As New EposDatabase.cPostToRoomData(objRoomDetails.RoomNo)
      ' The clerk is optional; without one, m_lClerkID keeps whatever value the constructor gave
      ' it.
      If objCurrentClerk Is Nothing = False Then objRoomDetailsToPost.m_lClerkID = objCurrentClerk.ClerkID
      objRoomDetailsToPost.m_bNonRoomSale = bNonRoomPosting
      objRoomDetailsToPost.m_iProfitCenter = objRoomsInterface.ProfitCentre
      objRoomDetailsToPost.m_lCheckNo = objTrans.BillNo
      objRoomDetailsToPost.m_lMediaNo = lMediaNo
      objRoomDetailsToPost.m_iEcrNo = objThisEcr.EcrNo
      objRoomDetailsToPost.m_dMediaTotal = CDbl(dMediaVal)
      objRoomDetailsToPost.m_iGuestNumber = objRoomDetails.m_iPersonID
      objRoomDetailsToPost.m_szExpDate = String.Empty
      objRoomDetailsToPost.SiteID = objRoomDetails.SiteID
      objRoomDetailsToPost.AreaID = objRoomDetails.AreaID
      ' The shift number comes from the interface settings and the date as corrected above.
      objRoomDetailsToPost.m_iServingTime = GetShiftNo(objRoomsInterface, dtDateTime)
      objRoomDetailsToPost.m_iGuestsOnCheck = objTrans.Covers(False)
      objRoomDetailsToPost.m_iPosLocation = objThisEcr.EcrLocation
      objRoomDetailsToPost.m_dtBusinessDate = dtDateTime
      objRoomDetailsToPost.m_bPostItemValuesAfterDiscount = objRoomsInterface.GetFlag1(EposDatabase.cRoomSiteIdsDetailRec.eNumFlags1.PostItemValuesToRoomAfterDiscount)
      objRoomDetailsToPost.m_szFolioData = objRoomDetails.m_szGuestName
      objRoomDetailsToPost.m_szSurname = objRoomDetails.m_szSurname
      objRoomDetailsToPost.m_lHotelID = objRoomDetails.m_lHotelID
      objRoomDetailsToPost.m_lReservationID = objRoomDetails.m_lReservationID
      objRoomDetailsToPost.m_iProfileID = objRoomDetails.m_iProfileID
      objRoomDetailsToPost.m_bCreditLimitOverride = objRoomDetails.m_bCreditLimitOverride
      objRoomDetailsToPost.m_lSeatingArea = objTrans.SeatingArea
      objRoomDetailsToPost.m_iPosTimeout = objRoomsInterface.TimeOut
      'NRO sales from transaction without shelf print then seat area is not created then assign default area of terminal.

      If objRoomDetailsToPost.m_lSeatingArea < 1 AndAlso objThisEcr Is Nothing = False Then
        objRoomDetailsToPost.m_lSeatingArea = objThisEcr.DefaultSeatArea
      End If

      objRoomDetailsToPost.m_iRequestType = objRoomDetails.m_iRequestType
      objRoomDetailsToPost.m_iMaximumReturnedMatches = objRoomDetails.m_iMaximumReturnedMatches
      objRoomDetailsToPost.m_szInquiryInformation = objRoomDetails.m_szInquiryInformation

      ' Init runs exactly once, after every header field is set and before any posting line is
      ' added.
      objRoomDetailsToPost.Init(objRoomsInterface)

      ' Only this rooms system runs the credit limit check and the refund covers sign change. A
      ' refund with 4 covers is sent as -4.
      If objRoomsInterface.RoomsSystem = EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.AurenaRooms Then

        bPluSalesPending = True

        'Credit limit in PLU.
        If objTrans.RefundFlags.IsRefund AndAlso objRoomDetailsToPost.m_iGuestsOnCheck > 0 Then objRoomDetailsToPost.m_iGuestsOnCheck = objRoomDetailsToPost.m_iGuestsOnCheck * -1

        ' The comparison is strict and skipped for non-room postings. With a limit of 100, a media
        ' value of 120 triggers the check, while a value of exactly 100 does not.
        If bNonRoomPosting = False AndAlso CDbl(dMediaVal) > objRoomDetails.m_dCreditLimit Then

          Dim eOption As frmPopupBase.eButtonSelected
          ' When attended, the prompt offers Cancel as the first and default button and Manager
          ' Override as the second. When unattended, it behaves as if the override was chosen, and
          ' bUnattended is passed on to the security check.
          If bUnattended = False Then
            eOption = SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Credit Limit"), _
                                           EposDatabase.cUsrTxt.Txt("Credit Limit #1", FormatVal(objRoomDetails.m_dCreditLimit)), _
                                           30, EposDatabase.cUsrTxt.Txt("Cancel"), EposDatabase.cUsrTxt.Txt("Manager Override"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
          Else
            eOption = frmPopupBase.eButtonSelected.eButton2
          End If

          If eOption = frmPopupBase.eButtonSelected.eButton2 Then
            ' The override counts only if a security record comes back with
            ' m_bAllowRoomsCreditLimitOverride set. Then m_bCreditLimitOverride is also set on the
            ' data sent to the interface.
            Dim objOverrideRes As cClerkSecurityOverrideResult = ClerkSecurityOverride(objCurrentClerk, "Override Rooms Credit Limit", bUnattended, objTrans, False)
            If objOverrideRes.m_objClerkSecurity Is Nothing = False Then
              bOverrideRoomCreditLimit = objOverrideRes.m_objClerkSecurity.m_bAllowRoomsCreditLimitOverride
              If bOverrideRoomCreditLimit Then objRoomDetailsToPost.m_bCreditLimitOverride = True
            End If
          End If
          ' Cancel, a failed security check or a clerk without the permission all end here.
          ' m_bError becomes True with no message text, which skips the rest.
          If bOverrideRoomCreditLimit = False Then objRetValue.m_bError = True
        End If

      End If


      If objRetValue.m_bError = False Then


        ' Posting lines are built with rules that depend on the rooms system. Entries whose
        ' m_objItem is Nothing are skipped in every branch.
        Select Case objRoomsInterface.RoomsSystem

          ' NODISPLAY lines are dropped. ITEM lines post AdjustedVal rather than TotalValue. Any
          ' other line posts TotalValue only when AddToSubTotal is set, with discount and service
          ' passed as 0.
          Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.IntershopUSA
            For Each objSum As cRoomSummaryItems In arrRoomItems
              For Each objPostItem As cRoomSummaryItems.cPostingItem In objSum.Items
                If objPostItem.m_objItem Is Nothing = False Then
                  Select Case objPostItem.m_objItem.LineType
                    Case EposDatabase.cTransItem.eLineTypes.NODISPLAY
                    Case EposDatabase.cTransItem.eLineTypes.ITEM
                      objRoomDetailsToPost.AddItem(objPostItem.m_objItem.LineType, objSum.PostingCode, String.Empty, objPostItem.Quantity, CDbl(objPostItem.AdjustedVal), _
                                                   CDbl(objPostItem.TotalNonAddOnTax), True, objRoomsInterface, 0, CDbl(objPostItem.TotalAddOnTax), 0)
                    Case Else
                      If objPostItem.m_objItem.AddToSubTotal = True Then
                        objRoomDetailsToPost.AddItem(objPostItem.m_objItem.LineType, objSum.PostingCode, String.Empty, objPostItem.Quantity, CDbl(objPostItem.TotalValue), _
                                                    CDbl(objPostItem.TotalNonAddOnTax), True, objRoomsInterface, 0, CDbl(objPostItem.TotalAddOnTax), 0)
                      End If
                  End Select
                End If
              Next
            Next

          ' NODISPLAY and SERVICETOTAKEAWAY lines are dropped. Tip-like lines go to m_dTipTotal
          ' instead of becoming items. Both FOC types post even when AddToSubTotal is False.
          Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.AurenaRooms

            For Each objSum As cRoomSummaryItems In arrRoomItems
              For Each objPostItem As cRoomSummaryItems.cPostingItem In objSum.Items
                If objPostItem.m_objItem Is Nothing = False Then
                  Select Case objPostItem.m_objItem.LineType
                    Case EposDatabase.cTransItem.eLineTypes.NODISPLAY
                    Case EposDatabase.cTransItem.eLineTypes.SERVICETOTAKEAWAY
                    Case EposDatabase.cTransItem.eLineTypes.ITEM

                      ' With the interface flag set, ITEM lines post AdjustedVal with a discount
                      ' argument of 0. Otherwise they post TotalValue and pass TotalDiscount
                      ' separately. Service is passed in both cases.
                      If objRoomDetailsToPost.m_bPostItemValuesAfterDiscount Then
                        objRoomDetailsToPost.AddItem(objPostItem.m_objItem.LineType, objSum.PostingCode, String.Empty, objPostItem.Quantity, CDbl(objPostItem.AdjustedVal), _
                                                     CDbl(objPostItem.TotalNonAddOnTax), True, objRoomsInterface, 0, CDbl(objPostItem.TotalAddOnTax), CDbl(objPostItem.TotalService))
                      Else
                        objRoomDetailsToPost.AddItem(objPostItem.m_objItem.LineType, objSum.PostingCode, String.Empty, objPostItem.Quantity, CDbl(objPostItem.TotalValue), _
                                                     CDbl(objPostItem.TotalNonAddOnTax), True, objRoomsInterface, CDbl(objPostItem.TotalDiscount), CDbl(objPostItem.TotalAddOnTax), CDbl(objPostItem.TotalService))

                      End If
                    ' AutoGratuity, TipTransfer and TakeawayDeposit lines all add their TotalValue
                    ' to the same m_dTipTotal. Two tips of 5 and 3 are sent as one total of 8.
                    Case EposDatabase.cTransItem.eLineTypes.AutoGratuity
                      'Send tip data to PMS.
                      objRoomDetailsToPost.m_dTipTotal += CDbl(objPostItem.TotalValue)

                    Case EposDatabase.cTransItem.eLineTypes.TipTransfer
                      'Send tip data to PMS.
                      objRoomDetailsToPost.m_dTipTotal += CDbl(objPostItem.TotalValue)

                    Case EposDatabase.cTransItem.eLineTypes.TakeawayDeposit
                      'Send tip data to PMS.
                      objRoomDetailsToPost.m_dTipTotal += CDbl(objPostItem.TotalValue)
                    ' RequiredFOC and OptionalFOC post identically, with no AddToSubTotal check.
                    Case EposDatabase.cTransItem.eLineTypes.RequiredFOC
                      objRoomDetailsToPost.AddItem(objPostItem.m_objItem.LineType, objSum.PostingCode, String.Empty, objPostItem.Quantity, CDbl(objPostItem.TotalValue), _
                                                   CDbl(objPostItem.TotalNonAddOnTax), True, objRoomsInterface, 0, CDbl(objPostItem.TotalAddOnTax), 0)

                    Case EposDatabase.cTransItem.eLineTypes.OptionalFOC
                      objRoomDetailsToPost.AddItem(objPostItem.m_objItem.LineType, objSum.PostingCode, String.Empty, objPostItem.Quantity, CDbl(objPostItem.TotalValue), _
                                                   CDbl(objPostItem.TotalNonAddOnTax), True, objRoomsInterface, 0, CDbl(objPostItem.TotalAddOnTax), 0)

                    Case Else
                      If objPostItem.m_objItem.AddToSubTotal = True Then

                        objRoomDetailsToPost.AddItem(objPostItem.m_objItem.LineType, objSum.PostingCode, String.Empty, objPostItem.Quantity, CDbl(objPostItem.TotalValue), _
                                                     CDbl(objPostItem.TotalNonAddOnTax), True, objRoomsInterface, 0, CDbl(objPostItem.TotalAddOnTax), 0)

                      End If
                  End Select
                End If
              Next
            Next

          ' NODISPLAY has no case of its own here, so it falls to the AddToSubTotal check.
          Case Else

            For Each objSum As cRoomSummaryItems In arrRoomItems
              For Each objPostItem As cRoomSummaryItems.cPostingItem In objSum.Items
                If objPostItem.m_objItem Is Nothing = False Then
                  Select Case objPostItem.m_objItem.LineType
                    Case EposDatabase.cTransItem.eLineTypes.ITEM
                      objRoomDetailsToPost.AddItem(objPostItem.m_objItem.LineType, objSum.PostingCode, String.Empty, objPostItem.Quantity, CDbl(objPostItem.TotalValue), CDbl(objPostItem.TotalNonAddOnTax), True, objRoomsInterface, 0, CDbl(objPostItem.TotalAddOnTax), 0)
                    ' Service charge lines never become items. Their value is summed into
                    ' m_dCalcServiceCharge when IsServiceCharge is True, and into m_dDiscTotal
                    ' otherwise.
                    Case EposDatabase.cTransItem.eLineTypes.SERVICE_CHARGE
                      If objPostItem.m_objItem.IsServiceCharge = True Then
                        objRoomDetailsToPost.m_dCalcServiceCharge += CDbl(objPostItem.TotalValue)
                      Else
                        objRoomDetailsToPost.m_dDiscTotal += CDbl(objPostItem.TotalValue)
                      End If
                    Case Else
                      If objPostItem.m_objItem.AddToSubTotal = True Then
                        objRoomDetailsToPost.AddItem(objPostItem.m_objItem.LineType, objSum.PostingCode, String.Empty, objPostItem.Quantity, CDbl(objPostItem.TotalValue), CDbl(objPostItem.TotalNonAddOnTax), True, objRoomsInterface, 0, CDbl(objPostItem.TotalAddOnTax), 0)
                      End If
                  End Select
                End If
              Next
            Next

        End Select

        'Must be connected to peripheral device OR be in Terminal Mode.
        Dim ePt As Integer = objRoomsInterface.ConnectedToEcr
        ' ePt is the terminal that relays the post, and 0 means use a local device. In
        ' pass-through mode a relay pointing at this terminal becomes local: if ConnectedToEcr is
        ' 3 and this terminal is 3, then ePt is 0; if this terminal is 5, the post goes via
        ' terminal 3. SOAP/HTTP is always local, and any other mode is an error.
        Select Case objRoomsInterface.CommsMode
          Case EposDatabase.cRoomSiteIdsDetail.enumCommsMode.DriverPassThrough
            If ePt = mainModule.gblOptions.cThisECR.EcrNo Then ePt = 0
          Case EposDatabase.cRoomSiteIdsDetail.enumCommsMode.SoapHttp
            ePt = 0
          Case Else
            objRetValue.m_bError = True
            objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("Comms Method Not Supported")
        End Select

        If objRetValue.m_bError = False Then

          ' Relay path: the target terminal's record is found by number and the post is sent to it
          ' over TCP.
          If ePt > 0 Then

            objEcr = objIrcFile.FindCache(ePt)

            If objEcr Is Nothing = False Then

              Dim objDevice As New EposComms.cTCPClient2(mainModule.gblOptions.szAppPath, mainModule.gblOptions.cThisECR)

              If objDevice.Connect(objEcr, 16000) Then

                ' The sequence number and transaction number are drawn only after the connection
                ' succeeds, so a failed connection consumes neither.
                objRoomDetailsToPost.m_lRoomPostingSequence = objControl.NextNumber(EposDatabase.cControl.ControlTypes.RoomPostingSequence)
                objRoomDetailsToPost.m_lTransNo = objTrans.GenerateLongMediaSeqNo(0) 'Generate Sequ

                Dim res As EposComms.cTCPClient2.cPostToRoomResult = objDevice.PostToRoom(objRoomDetailsToPost, objRoomsInterface)

                ' The connection is closed after each post; the folio retry below opens a new one.
                objDevice.Disconnect()

                ' An error that comes with a folio list means the room needs a folio chosen. The
                ' interface's DefaultGuestNo is matched first when it is above 0; the first
                ' matching guest wins. Only when none matches is the user shown a list.
                If res.m_bError = True Then
                  Dim Folios() As EposDatabase.cExternalDeviceRoomComms.cPostToRoomResult.cFolioResult = res.GetFolios
                  If Folios Is Nothing = False Then
                    Dim Folio As EposDatabase.cExternalDeviceRoomComms.cPostToRoomResult.cFolioResult = Nothing
                    Dim objFolioTest As EposDatabase.cExternalDeviceRoomComms.cPostToRoomResult.cFolioResult
                    If objRoomsInterface.DefaultGuestNo > 0 Then
                      For Each objFolioTest In Folios
                        If objFolioTest.m_iGuestNo = objRoomsInterface.DefaultGuestNo Then
                          Folio = objFolioTest
                          Exit For
                        End If
                      Next
                    End If
                    If Folio Is Nothing Then
                      Dim objFrm As New frmListSelection
                      objFrm.Title = EposDatabase.cUsrTxt.Txt("Select Folio For Room #1", objRoomDetails.RoomNo)
                      For Each objFolioTest In Folios
                        Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
                        objItem.ItemData = objFolioTest
                        objItem.SetItem(1, 1, objFolioTest.m_iGuestNo)
                        objItem.SetItem(2, 1, objFolioTest.m_szDesc)
                        objFrm.AddItem(objItem)
                      Next
                      objFrm.ShowDialog(m_ObjBaseForm)
                      ' On a cancelled list, Folio stays Nothing and the error text is cleared.
                      ' The post then fails with an empty message.
                      If objFrm.DialogResult = DialogResult.OK Then
                        Folio = objFrm.SelectedItem
                      Else
                        res.m_szErrorDesc = String.Empty
                      End If
                      objFrm.Dispose()
                      objFrm = Nothing
                    End If
                    ' The retry replaces m_szFolioData, which held the guest name, with the chosen
                    ' folio's item data. Its result overwrites res, so the final check below
                    ' judges the retry.
                    If Folio Is Nothing = False Then
                      If objDevice.Connect(objEcr, 16000) Then
                        objRoomDetailsToPost.m_szFolioData = Folio.m_szItemData
                        res = objDevice.PostToRoom(objRoomDetailsToPost, objRoomsInterface)
                        objDevice.Disconnect()
                        If res.m_bError = True Then
                          objRetValue.m_bError = True
                          objRetValue.m_szError = res.m_szErrorDesc
                        End If
                      Else
                        ' If the reconnect fails, the message is the first attempt's error text.
                        ' res.m_bError is still True, so the check below sets the same values
                        ' again.
                        objRetValue.m_bError = True
                        objRetValue.m_szError = res.m_szErrorDesc
                      End If
                      objDevice.Disconnect()
                    Else
                      res.m_szErrorDesc = String.Empty
                    End If
                  End If
                End If

                If res.m_bError = True Then
                  objRetValue.m_bError = True
                  objRetValue.m_szError = res.m_szErrorDesc
                Else

                  ' On success the interface reference is returned and every summary is marked as
                  ' posted. Summaries for the PLU-pending rooms system use SetAsPostedPLU.
                  objRetValue.m_szRef = res.m_szReference

                  For Each objSum As cRoomSummaryItems In arrRoomItems

                    If objRoomsInterface.RoomsSystem = EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.AurenaRooms Then
                      objSum.SetAsPostedPLU(objRoomDetails.RoomNo, objRetValue)
                    Else
                      objSum.SetAsPosted(objRoomDetails.RoomNo, bPluSalesPending, objRetValue)
                    End If

                  Next

                End If
              Else
                ' The message names the relay terminal by its description and IP address.
                objRetValue.m_bError = True
                objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("Failed To Connect To Terminal #1", objEcr.FormattedDescriptionWithIP)
              End If

              objDevice.Disconnect()

              Exit Sub
            Else
              ' When the relay terminal is not in the cache, the message shows RoomsPrinter rather
              ' than ePt.
              objRetValue.m_bError = True
              objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("Terminal #1 Not Found", objRoomsInterface.RoomsPrinter.ToString)
              Exit Sub
            End If
          Else 'If ePt > 0 Then

            ' Local path: the port is opened for this post only, because KeepPortOpen is False,
            ' and it is closed after each send.
            Dim objDevice As New EposDatabase.cExternalDeviceRoomComms(mainModule.gblOptions.szAppPath)
            objDevice.Init(objRoomsInterface)
            objDevice.KeepPortOpen = False
            Dim objRes As EposDatabase.cExternalDeviceRoomComms.cOpenPortResult = objDevice.OpenPort()

            If objRes.m_bOpen Then

              ' As on the relay path, the sequence numbers are drawn only once the port is open.
              objRoomDetailsToPost.m_lRoomPostingSequence = objControl.NextNumber(EposDatabase.cControl.ControlTypes.RoomPostingSequence)
              objRoomDetailsToPost.m_lTransNo = objTrans.GenerateLongMediaSeqNo(0) 'Generate Sequ

              Dim resPostToRoom As EposDatabase.cExternalDeviceRoomComms.cPostToRoomResult = objDevice.PostToRoom(mainModule.gblOptions.szAppPath, objRoomDetailsToPost, mainModule.gblOptions.cThisECR.EcrNo)

              objDevice.Close()

              ' The folio handling matches the relay path: first DefaultGuestNo, then a user
              ' choice, then one retry with the port reopened.
              If resPostToRoom.m_bError = True Then
                Dim Folios() As EposDatabase.cExternalDeviceRoomComms.cPostToRoomResult.cFolioResult = resPostToRoom.GetFolios
                If Folios Is Nothing = False Then
                  Dim Folio As EposDatabase.cExternalDeviceRoomComms.cPostToRoomResult.cFolioResult = Nothing
                  Dim objFolioTest As EposDatabase.cExternalDeviceRoomComms.cPostToRoomResult.cFolioResult
                  If objRoomsInterface.DefaultGuestNo > 0 Then
                    For Each objFolioTest In Folios
                      If objFolioTest.m_iGuestNo = objRoomsInterface.DefaultGuestNo Then
                        Folio = objFolioTest
                        Exit For
                      End If
                    Next
                  End If
                  If Folio Is Nothing Then
                    Dim objFrm As New frmListSelection
                    objFrm.Title = EposDatabase.cUsrTxt.Txt("Select Folio For Room #1", objRoomDetails.RoomNo)
                    For Each objFolioTest In Folios
                      Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
                      objItem.ItemData = objFolioTest
                      objItem.SetItem(1, 1, objFolioTest.m_iGuestNo)
                      objItem.SetItem(2, 1, objFolioTest.m_szDesc)
                      objFrm.AddItem(objItem)
                    Next
                    objFrm.ShowDialog(m_ObjBaseForm)
                    If objFrm.DialogResult = DialogResult.OK Then
                      Folio = objFrm.SelectedItem
                    Else
                      resPostToRoom.m_szErrorDesc = String.Empty
                    End If
                    objFrm.Dispose()
                    objFrm = Nothing
                  End If
                  If Folio Is Nothing = False Then
                    ' If reopening the port fails, the port's error text becomes the result.
                    ' resPostToRoom still carries the first error, so the check below overwrites
                    ' the message with that error's text.
                    objRes = objDevice.OpenPort()
                    If objRes.m_bOpen Then
                      objRoomDetailsToPost.m_szFolioData = Folio.m_szItemData
                      resPostToRoom = objDevice.PostToRoom(szAppPath, objRoomDetailsToPost, mainModule.gblOptions.cThisECR.EcrNo)
                      objDevice.Close()
                      If resPostToRoom.m_bError = True Then
                        objRetValue.m_bError = True
                        objRetValue.m_szError = resPostToRoom.m_szErrorDesc
                      End If
                    Else
                      objRetValue.m_bError = True
                      objRetValue.m_szError = objRes.m_szError
                    End If
                    objDevice.Close()
                  Else
                    resPostToRoom.m_szErrorDesc = String.Empty
                  End If
                End If
              End If

              ' Success and failure here are decided by the last PostToRoom result, whether first
              ' attempt or retry.
              If resPostToRoom.m_bError = False Then

                objRetValue.m_szRef = resPostToRoom.m_szReference

                For Each objSum As cRoomSummaryItems In arrRoomItems

                  If objRoomsInterface.RoomsSystem = EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.AurenaRooms Then
                    objSum.SetAsPostedPLU(objRoomDetails.RoomNo, objRetValue)
                  Else
                    objSum.SetAsPosted(objRoomDetails.RoomNo, bPluSalesPending, objRetValue)
                  End If

                Next

              Else
                ' Only this path reports m_bInterfaceError, which is copied from the device
                ' result.
                objRetValue.m_bError = True
                objRetValue.m_szError = resPostToRoom.m_szErrorDesc
                objRetValue.m_bInterfaceError = resPostToRoom.m_bInterfaceError
              End If

            Else
              ' A port that will not open is flagged as a connection error, separate from an
              ' interface error.
              objRetValue.m_bError = True
              objRetValue.m_szError = objRes.m_szError
              objRetValue.m_bConnectionError = True
            End If
            ' Close runs on every outcome of the local path, before the device is disposed.
            objDevice.Close()
            objDevice.Dispose()
            objDevice = Nothing

          End If 'If ePt > 0 Then

        End If 'Comms Method Supported
      End If 'If objRetValue.m_bError = False Then

    Else 'No Room Number Entered...
      ' Reached only for a room posting with an empty room number.
      objRetValue.m_bError = True
      objRetValue.m_szError = EposDatabase.cUsrTxt.Txt("Room Not Entered")
    End If

  End Sub

  ''' <summary>
  ''' Applies the interface's room number mask. With a mask containing {{ROOMNO}}, every occurrence
  ''' of the token is replaced: mask "RM-{{ROOMNO}}" and room "12" give "RM-12". Otherwise, a room
  ''' shorter than the mask is left-padded from the mask: mask "0000" and room "12" give
  ''' Mid("000012", 3), which is "0012". An empty mask, or a room at least as long as the mask,
  ''' returns the room number unchanged.
  ''' </summary>
  Private Function FormatRoomNo(ByVal szRoomNo As String, ByVal objRoomsInterface As EposDatabase.cRoomSiteIdsDetailRec) As String
    
    If objRoomsInterface.RoomNoMask.Length > 0 Then
      If objRoomsInterface.RoomNoMask.IndexOf("{{ROOMNO}}") > -1 Then
        Return objRoomsInterface.RoomNoMask.Replace("{{ROOMNO}}", szRoomNo)
      ElseIf szRoomNo.Length < objRoomsInterface.RoomNoMask.Length Then
        ' The start position skips as many mask characters as the room has, so the result is
        ' exactly as long as the mask. An empty room with mask "0000" returns "0000".
        Return Mid(objRoomsInterface.RoomNoMask & szRoomNo, szRoomNo.Length + 1)
      End If
    End If
    Return szRoomNo

  End Function


End Class
