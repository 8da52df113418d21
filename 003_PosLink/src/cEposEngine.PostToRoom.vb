' Posts a transaction's charges to a hotel room account through whichever rooms system the room's
' site record names, and returns the outcome in a cPostToRoomResult. The room is resolved first,
' the transaction is grouped into cRoomSummaryItems, missing posting codes are filled, and an
' optional signature slip is printed. Only then does one Select Case branch send the charges. A
' successful send marks items through SetAsPosted. The closing loop copies every item marked that
' way onto the transaction as a room-posted line, so a partial post is still recorded when the
' result is an error.
Option Compare Binary
Option Explicit On

Imports EposDatabase
Imports System.Data.OleDb

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Post To Room Proc"

    ''' <summary>
    ''' On return, m_bError tells the caller whether the charge failed, and m_szError with
    ''' m_szMsgBoxTitleText carry the text to show. m_bError can be True with an empty m_szError
    ''' when the clerk rejects the signature, cancels a failed slip, or picks no posting code. When
    ''' bUnattended is True, no dialog is raised anywhere in the method. szRoomNo is passed only to
    ''' GetRoomDetails.
    ''' </summary>
    Private Function PostToRoom(ByVal dMediaVal As Decimal, ByVal objRoomMedia As cMediaRec, ByRef objTrans As cTransaction, ByRef objCurrentClerk As cClerkRec, ByVal objKeyEventArgs As PosLink.PosLinkKeyEventArgs, ByVal objRearDisplay As cRearDisplay, ByVal objCCTVDevice As cCCTVDevice, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objThisEcr As cECRRec, ByVal bUnattended As Boolean, ByVal szRoomNo As String) As cPostToRoomResult
        ' Scratch index shared by every array-building loop below. Each loop resets it from the
        ' current array length, so no value carries over from one branch to another.
        Dim objResult As New cPostToRoomResult
        Dim iItemCount As Integer = 0

        ' Every string field is set empty before any work, so no string in the result is left as
        ' Nothing, even on the early returns in the posting-code check.
        objResult.m_szRef = String.Empty
        objResult.m_szSiteID = String.Empty
        objResult.m_szAreaID = String.Empty
        objResult.m_bError = False
        objResult.m_szError = String.Empty
        objResult.m_szRoomNo = String.Empty
        objResult.m_szMsgBoxTitleText = String.Empty
        objResult.m_szGuestName = String.Empty

        ' Everything after this depends on the lookup result: site and area ids, room number,
        ' folio and booking references, and the site detail record. On a lookup error, only the
        ' three message fields are copied. No items are built, nothing is posted, and nothing is
        ' recorded on the transaction.
        Dim m_objEnterRoomResult As cEnterRoomResult = GetRoomDetails(objTrans, szRoomNo, objCurrentClerk, dMediaVal, objThisEcr, objRoomMedia.m_lMediaNo)
        If m_objEnterRoomResult.m_bError Then
            objResult.m_bError = True
            objResult.m_szError = m_objEnterRoomResult.m_szError
            objResult.m_szMsgBoxTitleText = m_objEnterRoomResult.m_szMsgBoxTitleText
        Else
            ' objResult is handed to every SetAsPosted call below, so the room, guest and site
            ' details are copied into it before any branch posts.
            objResult.m_szRoomNo = m_objEnterRoomResult.RoomNo
            objResult.m_szGuestName = m_objEnterRoomResult.m_szGuestName
            objResult.m_szSiteID = m_objEnterRoomResult.SiteID
            objResult.m_szAreaID = m_objEnterRoomResult.AreaID
            objResult.m_dOpeningBalance = m_objEnterRoomResult.m_dOpeningBalance
            objResult.m_iRoomsExtraPrinter = m_objEnterRoomResult.m_iRoomsExtraPrinter
            objResult.m_objRoomSiteDetailsRec = m_objEnterRoomResult.m_objRoomSiteDetailsRec
            objResult.m_lRoomsSiteIdOffset = m_objEnterRoomResult.m_lRoomsSiteIdOffset

            ' Each cRoomSummaryItems groups part of the transaction under one posting code and
            ' holds its cPostingItem sub-lines in Items. Some branches below post these summaries
            ' directly; others flatten them into one request line per sub-line.
            Dim objItems As Collection = CreateRoomItems(objTrans, dMediaVal, False, objResult.m_objRoomSiteDetailsRec)

            ' For rooms systems that need codes, every summary must have a non-empty posting code
            ' before anything is sent. A missing code therefore stops the whole charge instead of
            ' leaving part of it posted.
            If UsesPostingCodes(objResult.m_objRoomSiteDetailsRec.RoomsSystem) Then
                For Each objItem As cRoomSummaryItems In objItems
                    If objItem.PostingCode.Length = 0 Then
                        ' With nobody to choose a code, the method fails and names the item.
                        ' Returning here skips the signature slip, all posting, and the recording
                        ' loop at the end.
                        If bUnattended Then
                            objResult.m_szError = "No Posting Code For " & objItem.Description
                            objResult.m_bError = True
                            Return objResult
                        End If
                        ' When attended, SelectPostingCode is asked for a general charge code for
                        ' this site offset and item description. The RezChargeCode of that record
                        ' then becomes the item's posting code for every branch below.
                        Dim objChargeCode As cRoomSiteChargeCodesRec = SelectPostingCode(m_objEnterRoomResult.m_lRoomsSiteIdOffset, objItem.Description, cRoomSiteChargeCodes.enumCodeType.eGeneral)
                        If objChargeCode IsNot Nothing Then
                            objItem.SetPostingCode(objChargeCode.RezChargeCode)
                        Else
                            ' No code was chosen, so the method returns before anything is posted.
                            ' The error message is left empty.
                            objResult.m_bError = True
                            Return objResult
                        End If
                    End If
                Next
            End If
            ' Read once here because two branches use it. One passes it to a web-service call. In
            ' the stage-based branch, it chooses between grouped posting and posting each summary
            ' separately.
            Dim bPostToGuestline As Boolean = m_objEnterRoomResult.m_objRoomSiteDetailsRec.GetFlag1(cRoomSiteIdsDetailRec.eNumFlags1.ePostToGuestLineHotel)
            ' Used only when the stage-based branch takes its grouped path, where it is passed to
            ' AddcRezlynxItem.
            Dim eFormat As cRoomSiteIdsDetailRec.eGuestlineHeaderFormat = m_objEnterRoomResult.m_objRoomSiteDetailsRec.GuestlineHeaderFormat

            'Do Printing OF Signature Receipt Hotels
            If m_objEnterRoomResult.m_objRoomSiteDetailsRec.GetFlag1(cRoomSiteIdsDetailRec.eNumFlags1.ePrintSigRec) AndAlso objThisEcr.ReceiptPrinter > 0 Then
                ' The slip is printed only when the site flag asks for it and this terminal's
                ' ReceiptPrinter number is above zero. The loop repeats until the slip prints or
                ' the clerk decides how to treat a failed print.
                Dim bSignaturePrinted As Boolean = False
                While Not bSignaturePrinted
                    ' The slip is printed before any posting call. Rejecting it below therefore
                    ' stops the charge while nothing has yet been sent to the rooms system.
                    Dim objPrintResult As cPrinting.cPrintResult = cPrinting.PrintRoomsSignatureReceipt(objTrans, objCurrentClerk, objTrans.TransactionPos, cGlobalOptions.GetOption.m_eReceiptTaxFormat, objThisEcr.ReceiptPrinter, False, objThisEcr, cPrinting.eNumSendType.ePrinter, String.Empty, Date.Now, InterNetOK, objResult.m_szRoomNo, objResult.m_szGuestName, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                    If objPrintResult.Printed Then
                        If Not bUnattended Then
                            ' The prompt waits up to 60 seconds, with the second button (No) as
                            ' the default. Only a return of the first button (Yes) accepts the
                            ' signature. Any other return sets m_bError with an empty message,
                            ' which skips posting at the check below.
                            If SafeShowMsgBox(cUsrTxt.Txt("Signature"), cUsrTxt.Txt("Signature OK ?"), 60, cUsrTxt.Txt("Yes"), cUsrTxt.Txt("No"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) <> frmPopupBase.eButtonSelected.eButton1 Then
                                objResult.m_bError = True
                                objResult.m_szError = String.Empty
                            End If
                        End If
                        ' The loop ends whether the signature was accepted or rejected. A
                        ' rejection shows only through m_bError.
                        bSignaturePrinted = True
                    Else
                        If Not bUnattended Then
                            ' Continue ends the loop without a slip, and posting goes ahead.
                            ' Cancel ends it with an error and an empty message. Retry, or any
                            ' result not listed, leaves bSignaturePrinted False, so the slip is
                            ' printed again.
                            Select Case SafeShowMsgBox(cUsrTxt.Txt("Failed To Print Signature Receipt"), objPrintResult.ErrorMessage, 30, cUsrTxt.Txt("Continue"), cUsrTxt.Txt("Cancel"), cUsrTxt.Txt("Retry"), String.Empty, frmPopupBase.eButtonSelected.eButton2)
                                Case frmPopupBase.eButtonSelected.eButton1
                                    bSignaturePrinted = True
                                Case frmPopupBase.eButtonSelected.eButton2
                                    objResult.m_bError = True
                                    objResult.m_szError = String.Empty
                                    bSignaturePrinted = True
                            End Select
                        Else
                            ' Unattended, a failed print goes on without a slip.
                            bSignaturePrinted = True
                        End If
                    End If
                End While
            End If


            ' An error from the signature step skips every rooms system call. The recording loop
            ' after this block still runs, but it finds no posted items.
            If Not objResult.m_bError Then
                ' Each case below follows the same rule. Only a confirmed send calls SetAsPosted,
                ' and that mark is the only thing the final loop copies onto the transaction. A
                ' failed send leaves items unmarked.
                Select Case objResult.m_objRoomSiteDetailsRec.RoomsSystem
                    Case cRoomSiteIdsDetail.enumRoomsSystem.eRoomsByRef
                        ' This service takes numeric ids, so the site, room and booking strings
                        ' from the lookup are converted with StringToInt and StringToLong before
                        ' the call.
                        Dim iSiteID As Integer = StringToInt(m_objEnterRoomResult.SiteID)
                        Dim iRoomNo As Integer = StringToInt(m_objEnterRoomResult.RoomNo)
                        Dim lBookingRef As Long = StringToLong(m_objEnterRoomResult.m_szBookingRef)
                        Dim aryItems As SoapApis.RoomsReference.cRoomChargeItem() = Nothing
                        ' Flattens every sub-line of every summary into one array, grown one slot
                        ' at a time. Example: with three elements, iItemCount is 3, ReDim Preserve
                        ' aryItems(3) makes four slots, and the new line goes in index 3. On the
                        ' first pass the array is Nothing and the index is 0.
                        For Each objItem As cRoomSummaryItems In objItems
                            For Each objSubItem As cRoomSummaryItems.cPostingItem In objItem.Items
                                If aryItems Is Nothing Then
                                    iItemCount = 0
                                Else
                                    iItemCount = aryItems.Length
                                End If
                                ReDim Preserve aryItems(iItemCount)
                                aryItems(iItemCount) = New SoapApis.RoomsReference.cRoomChargeItem
                                aryItems(iItemCount).m_dTotalVal = objSubItem.TotalValue
                                aryItems(iItemCount).m_lLineKey = objSubItem.m_lLineKey  '17/01/2011 To Fix Bug With Booth Checks
                                ' The enum line type, modifier number and price level are narrowed
                                ' with CInt to fit the request's Integer fields.
                                aryItems(iItemCount).m_iItemType = CInt(objSubItem.m_eLineType)
                                aryItems(iItemCount).m_iModifier = CInt(objSubItem.m_lModifierNo)
                                aryItems(iItemCount).m_iPriceLevel = CInt(objSubItem.m_lPriceLevel)
                                aryItems(iItemCount).m_iQty = objSubItem.m_iQty
                                aryItems(iItemCount).m_lOffset = objSubItem.m_lOffset
                                aryItems(iItemCount).m_szDescription = objSubItem.Description
                            Next
                        Next
                        ' If no summary had sub-lines, the array stays Nothing. That is reported
                        ' as No Items To Post instead of sending an empty bulk request.
                        If aryItems IsNot Nothing Then
                            Dim objRoomsWebServiceCalls As cPosLinkRoomRequests = New cPosLinkRoomRequests(objThisEcr, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                            Dim objResponse As SoapApis.RoomsReference.cAddRoomChargeBulkResult = Nothing
                            ' The whole array goes in one bulk call, so this branch is all or
                            ' nothing. Either every summary is marked posted, or none are.
                            objResponse = objRoomsWebServiceCalls.PostToRoomBulk(iSiteID, iRoomNo, lBookingRef, objThisEcr.BusinessDate, objCurrentClerk.ClerkID, aryItems)
                            If objResponse.m_eErrorCode = SoapApis.RoomsReference.eNumRoomChargeStatus.eOk Then
                                For Each objItem As cRoomSummaryItems In objItems
                                    ' The room number is passed back as iRoomNo.ToString, the
                                    ' parsed number, and not the text returned by the room lookup.
                                    objItem.SetAsPosted(iRoomNo.ToString, False, objResult)
                                Next
                            Else
                                ' On failure, a type 37 journal entry and a PosLink error log
                                ' entry are written before the message is built. The service's own
                                ' error text is added to the message only when it is non-empty.
                                cJournalFile.AddJournalEntry(gblOptions.szAppPath, "Room " & iRoomNo & " Posting Error", 37, objThisEcr, objCurrentClerk, objTrans, False, 0, 0, m_objPosError, GetCurrentSession, 0)
                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePoslinkError, objResponse.m_szError)
                                objResult.m_bError = True
                                If objResponse.m_szError.Length > 0 Then
                                    objResult.m_szError = cUsrTxt.Txt("Failed To Post Items To Room #1 Error: #2", iRoomNo, objResponse.m_szError)
                                Else
                                    objResult.m_szError = cUsrTxt.Txt("Failed To Post Items To Room #1", iRoomNo)
                                End If
                            End If
                            ' The web-service client is disposed after both the success path and
                            ' the failure path.
                            objRoomsWebServiceCalls.Dispose()
                            objRoomsWebServiceCalls = Nothing
                        Else
                            objResult.m_bError = True
                            objResult.m_szError = cUsrTxt.Txt("No Items To Post")
                        End If

                    Case cRoomSiteIdsDetail.enumRoomsSystem.eKinetics
                        ' The invoice date is taken once, so every charge in this posting carries
                        ' the same timestamp.
                        Dim dtInvoiceDate As Date = System.DateTime.Now
                        If objItems.Count > 0 Then
                            Dim objLookup As cKinetics = New cKinetics(objThisEcr, gblOptions.szAppPath, objResult.m_objRoomSiteDetailsRec.URL, objResult.m_objRoomSiteDetailsRec.TimeOut, gblOptions.objProxyDetails)
                            Dim objResponse As SoapApis.KxRoomsReference.KxResult = Nothing
                            Dim bOK As Boolean = False

                            ' Sends one call per summary, using its posting code and total. bOK
                            ' records whether any earlier item went through. A failure before any
                            ' success sets the error and stops the loop. A failure after a success
                            ' only shows a dialog when attended, and the loop goes on. Example: A
                            ' posts, B fails, C posts. A and C are marked, B is only reported, and
                            ' the result is not flagged.
                            For Each objItem As cRoomSummaryItems In objItems
                                objResponse = objLookup.AddRoomCharge(m_objEnterRoomResult.m_iPersonID, m_objEnterRoomResult.m_iEventModuleID, objItem.PostingCode, objItem.Description, objItem.TotalValue, dtInvoiceDate)
                                ' A response of Nothing means the call itself did not complete.
                                ' The text is then taken from LastException and not from the
                                ' response.
                                If objResponse IsNot Nothing Then
                                    If objResponse.ErrorCode = SoapApis.KxRoomsReference.KxError.NoError Then
                                        objItem.SetAsPosted(m_objEnterRoomResult.RoomNo, False, objResult)
                                        bOK = True
                                    Else
                                        If bOK Then
                                            If bUnattended Then
                                                'do nothing
                                            Else
                                                SafeShowMsgBox(cUsrTxt.Txt("Posting Error"), cUsrTxt.Txt("Failed To Post Item") & " " & objItem.Description + vbNewLine + objResponse.ErrorText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                            End If
                                        Else
                                            objResult.m_bError = True
                                            objResult.m_szMsgBoxTitleText = cUsrTxt.Txt("Posting Error")
                                            objResult.m_szError = cUsrTxt.Txt("Failed To Post Item") & vbNewLine & objItem.Description & vbNewLine & objResponse.ErrorText
                                            Exit For
                                        End If
                                    End If
                                Else
                                    If bOK Then
                                        If Not bUnattended Then
                                            SafeShowMsgBox(cUsrTxt.Txt("Posting Error"), cUsrTxt.Txt("Failed To Post Item") & " " & objItem.Description + vbNewLine + cUsrTxt.Txt("Web Method Failed #1", objLookup.LastException), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                        End If
                                    Else
                                        objResult.m_bError = True
                                        objResult.m_szMsgBoxTitleText = cUsrTxt.Txt("Posting Error")
                                        ' On this path, the raw LastException text becomes the
                                        ' whole message, with no item description in front of it.
                                        objResult.m_szError = objLookup.LastException
                                        Exit For
                                    End If
                                End If
                            Next
                            objLookup.Dispose()
                            objLookup = Nothing
                        Else
                            objResult.m_bError = True
                            objResult.m_szError = cUsrTxt.Txt("No Items To Post")
                        End If
                    Case cRoomSiteIdsDetail.enumRoomsSystem.eTelvoLio
                        ' Uses the same first-failure rule as the previous branch, with the room
                        ' and site ids parsed to integers. The response's errorCode is checked
                        ' directly on each call.
                        If objItems.Count > 0 Then
                            Dim objLookup As cTelvoLioRooms = New cTelvoLioRooms(objThisEcr, gblOptions.szAppPath, objResult.m_objRoomSiteDetailsRec.URL, objResult.m_objRoomSiteDetailsRec.TimeOut, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, objResult.m_objRoomSiteDetailsRec.UserName, objResult.m_objRoomSiteDetailsRec.Password, gblOptions.objProxyDetails)
                            Dim objResponse As SoapApis.TelvoLio.RoomInfo = Nothing
                            Dim bOK As Boolean = False

                            Dim iRoomSiteId As Integer = StringToInt(m_objEnterRoomResult.SiteID)
                            Dim iRoomNo As Integer = StringToInt(m_objEnterRoomResult.RoomNo)
                            For Each objItem As cRoomSummaryItems In objItems
                                objResponse = objLookup.PostToRoom(iRoomNo, iRoomSiteId, objItem.Description, objItem.TotalValue)
                                If objResponse.errorCode = SoapApis.TelvoLio.ErrorCode.NoError Then
                                    objItem.SetAsPosted(m_objEnterRoomResult.RoomNo, False, objResult)
                                    bOK = True
                                Else
                                    If bOK Then
                                        If Not bUnattended Then
                                            SafeShowMsgBox(cUsrTxt.Txt("Posting Error"), cUsrTxt.Txt("Failed To Post Item") & " " & objItem.Description + vbNewLine + objResponse.errorDescription, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                        End If
                                    Else
                                        objResult.m_bError = True
                                        objResult.m_szMsgBoxTitleText = cUsrTxt.Txt("Posting Error")
                                        objResult.m_szError = cUsrTxt.Txt("Failed To Post Item") & vbNewLine & objItem.Description & vbNewLine & objResponse.errorDescription
                                        Exit For
                                    End If
                                End If
                            Next
                            objLookup.Dispose()
                            objLookup = Nothing
                        Else
                            objResult.m_bError = True
                            objResult.m_szError = cUsrTxt.Txt("No Items To Post")
                        End If
                    Case cRoomSiteIdsDetail.enumRoomsSystem.eFidelio
                        ' Groups totals by charge code number in a SortedList, so one charge line
                        ' goes out per code, in ascending order. Codes "1" to "6" map to that
                        ' number, and any other text, such as "7", goes to 6. Example: items coded
                        ' "2" at 4.50, "2" at 3.00 and "" at 2.00 give two entries: code 2 holding
                        ' both values, and code 6 holding 2.00.
                        Dim colCodes As Collections.SortedList = New Collections.SortedList()
                        For Each objItem As cRoomSummaryItems In objItems
                            Dim iChargeCodeNo As Integer = 0
                            Select Case objItem.PostingCode
                                Case "1"
                                    iChargeCodeNo = 1
                                Case "2"
                                    iChargeCodeNo = 2
                                Case "3"
                                    iChargeCodeNo = 3
                                Case "4"
                                    iChargeCodeNo = 4
                                Case "5"
                                    iChargeCodeNo = 5
                                Case "6"
                                    iChargeCodeNo = 6
                                Case Else
                                    iChargeCodeNo = 6 '7/12/2016 2017001757 - If no posting code, set to 6
                            End Select
                            Dim objCharge As cFidelioCommand.cRoomChargeItem
                            ' An existing entry for the code is reused, so AddValue adds to the
                            ' same charge item. A new entry is created with a starting value of 0.
                            If colCodes.ContainsKey(iChargeCodeNo) Then
                                objCharge = CType(colCodes(iChargeCodeNo), cFidelioCommand.cRoomChargeItem)
                            Else
                                objCharge = New cFidelioCommand.cRoomChargeItem(iChargeCodeNo, 0)
                                colCodes.Add(iChargeCodeNo, objCharge)
                            End If
                            objCharge.AddValue(objItem.TotalValue)
                        Next


                        Dim objFidelioRooms As cFidelioRoomsComms = New cFidelioRoomsComms
                        ' A counter value is drawn before the call. Each attempt uses up a number,
                        ' whether or not the post then succeeds.
                        Dim iPostingID As Integer = CInt(New cControl().NextNumber(cControl.ControlTypes.eNextFidelioPostingID))   '5/2/2014 Added in as PostingID needed to be unique at same time
                        objFidelioRooms.Init(gblOptions.szAppPath, m_objEnterRoomResult.SiteID, objResult.m_objRoomSiteDetailsRec.URL, objResult.m_objRoomSiteDetailsRec.TimeOut, CInt(objResult.m_objRoomSiteDetailsRec.IPPort))
                        ' Sends one call covering all grouped codes. The folio id is converted to
                        ' an integer first.
                        Dim objFidelioResult As cFidelioRoomsComms.cPostRoomChargeResult = objFidelioRooms.PostRoomCharge(objThisEcr.EcrNo, iPostingID, m_objEnterRoomResult.RoomNo, cUtilities.StringToInt(m_objEnterRoomResult.m_szFolioID), colCodes, 0)
                        ' Exit Select leaves every summary unmarked, so nothing from this charge
                        ' is recorded on the transaction.
                        If objFidelioResult.m_bError Then
                            objResult.m_bError = True
                            objResult.m_szError = objFidelioResult.m_szError
                            Exit Select
                        End If
                        ' The posting id returned by the call becomes the result's reference.
                        objResult.m_szRef = objFidelioResult.m_szPostingID
                        For Each objItem As cRoomSummaryItems In objItems
                            objItem.SetAsPosted(m_objEnterRoomResult.RoomNo, False, objResult)
                        Next
                    Case cRoomSiteIdsDetail.enumRoomsSystem.eWelcome
                        ' Only the eWebServices1 comms mode builds a request here. Every other
                        ' comms mode goes through HandleExternalDeviceRoomProc, the same handler
                        ' two other systems below use.
                        Select Case objResult.m_objRoomSiteDetailsRec.CommsMode
                            Case cRoomSiteIdsDetail.enumCommsMode.eWebServices1

                                Dim objItems2 As cWelcomeSystemsRooms.cPostingItem() = Nothing
                                ' The currency settings supply the base currency, which is stamped
                                ' on each line and also passed to the call.
                                Dim objCurr As cGlobalSettings.cCurrencySettings = CType(m_rstGlobalSettings.GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrencies), cGlobalSettings.cCurrencySettings)
                                Dim dTransTotal As Decimal = 0D
                                ' Flattens the sub-lines, each carrying its parent summary's
                                ' posting code and code description. dTransTotal sums the sub-line
                                ' TotalValue figures so that the header total matches the lines.
                                ' Example: lines of 10.00 and 2.50 send a total of 12.50.
                                For Each objItem As cRoomSummaryItems In objItems
                                    For Each objSubItem As cRoomSummaryItems.cPostingItem In objItem.Items
                                        If objItems2 Is Nothing Then
                                            iItemCount = 0
                                        Else
                                            iItemCount = objItems2.Length
                                        End If
                                        ReDim Preserve objItems2(iItemCount)
                                        objItems2(iItemCount) = New cWelcomeSystemsRooms.cPostingItem
                                        objItems2(iItemCount).m_dValue = objSubItem.TotalValue
                                        objItems2(iItemCount).m_szCode = objItem.PostingCode
                                        objItems2(iItemCount).m_szRevenueCodeDesription = objItem.PostingCodeDescription
                                        objItems2(iItemCount).m_szDescription = objSubItem.Description
                                        objItems2(iItemCount).m_szCurrencyCode = objCurr.BaseCurrency
                                        dTransTotal = dTransTotal + objSubItem.TotalValue
                                    Next
                                Next
                                If objItems2 IsNot Nothing Then
                                    Dim objWelcome As cWelcomeSystemsRooms = New cWelcomeSystemsRooms(objThisEcr, gblOptions.szAppPath, objResult.m_objRoomSiteDetailsRec.URL, objResult.m_objRoomSiteDetailsRec.TimeOut, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.glWelcomeTestMode), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.glWelcomeDebug), objResult.m_objRoomSiteDetailsRec.UserName, objResult.m_objRoomSiteDetailsRec.Password, m_objEnterRoomResult.SiteID, cGlobalOptions.GetOption.LocationCode)
                                    ' Sends one call with the lines, the total, the folio id, the
                                    ' base currency, the site id copied into the result, and the
                                    ' site flag read near the top.
                                    Dim objPostToRoom As cWelcomeSystemsRooms.cPostToRoomResult = objWelcome.PostToRoom(objResult.m_szRoomNo, objCurrentClerk, System.DateTime.Now, dTransTotal, 0, 0, objItems2, m_objEnterRoomResult.m_szFolioID, objCurr.BaseCurrency, objResult.m_szSiteID, bPostToGuestline)
                                    ' The client is disposed straight after the call. The returned
                                    ' result object is read afterwards, and on success its ticket
                                    ' number becomes the result's reference.
                                    objWelcome.Dispose()
                                    If Not objPostToRoom.m_bError Then
                                        objResult.m_szRef = objPostToRoom.m_szTicketNumber
                                        For Each objItem As cRoomSummaryItems In objItems
                                            objItem.SetAsPosted(m_objEnterRoomResult.RoomNo, False, objResult)
                                        Next
                                    Else
                                        objResult.m_bError = True
                                        objResult.m_szError = objPostToRoom.m_szError
                                    End If
                                Else
                                    objResult.m_bError = True
                                    objResult.m_szError = cUsrTxt.Txt("No Items To Post")
                                End If

                            Case Else
                                HandleExternalDeviceRoomProc(gblOptions.szAppPath, m_objEnterRoomResult, objTrans, objCurrentClerk, objItems, objRoomMedia.m_lMediaNo, dMediaVal, objResult, objResult.m_objRoomSiteDetailsRec, objThisEcr, bUnattended, False, System.DateTime.Now)
                        End Select

                    Case cRoomSiteIdsDetail.enumRoomsSystem.eMews
                        Dim objItems2 As cMewsRequests.cMewsItem() = Nothing

                        ' Offset of a reason code used to find a service-charge posting code. A
                        ' value of zero or less means no separate service-charge lines are built.
                        Dim lMewsCodeOffset As Long = objResult.m_objRoomSiteDetailsRec.ServiceChargePostingCode
                        Dim objReasonCodes As cReasonCodes = New cReasonCodes
                        Dim hshServiceCodes As Hashtable = New Hashtable
                        For Each objItem As cRoomSummaryItems In objItems
                            For Each objSubItem As cRoomSummaryItems.cPostingItem In objItem.Items
                                If objSubItem.m_eLineType <> cTransItem.eLineTypes.eChargePaymentDeposit Then   'Do not send Deposits on Rooms Transactions
                                    Dim szCode As String = String.Empty
                                    ' szCode is filled only when the offset is positive, a reason
                                    ' code of that type is in the cache, and GetMapping finds a
                                    ' code for this site, seating area and shift. Whether it is
                                    ' empty decides which amount is sent for the line.
                                    If lMewsCodeOffset > 0 Then
                                        If objReasonCodes.FindCache(cReasonCodes.eReasonCodes.eMewsCode, lMewsCodeOffset) IsNot Nothing Then
                                            szCode = cRoomChargeCodeMappings.GetMapping(objResult.m_objRoomSiteDetailsRec.m_lSiteID, cRoomChargeCodeMappings.enumCodeType.eServiceCharge, lMewsCodeOffset, objItem.SeatingArea, objItem.ShiftNo)
                                        End If
                                    End If
                                    ' With a service-charge code, the line carries
                                    ' ValueWithDiscount, and any service charge is split into its
                                    ' own line. Without one, AdjustedVal is sent and no separate
                                    ' line is made.
                                    If szCode.Length > 0 Then
                                        If objItems2 Is Nothing Then
                                            iItemCount = 0
                                        Else
                                            iItemCount = objItems2.Length
                                        End If
                                        ReDim Preserve objItems2(iItemCount)
                                        objItems2(iItemCount) = New cMewsRequests.cMewsItem
                                        objItems2(iItemCount).m_dAmount = objSubItem.ValueWithDiscount
                                        objItems2(iItemCount).m_iUnitCount = objSubItem.Quantity
                                        objItems2(iItemCount).m_szName = objSubItem.Description
                                        objItems2(iItemCount).m_szAccountingCategoryId = objItem.PostingCode
                                        ' The tax rate is stored as a percentage and sent as a
                                        ' fraction, so 20 becomes 0.2. A rate of zero or less
                                        ' leaves the field at its default.
                                        If objSubItem.m_dTaxRateUsed > 0 Then
                                            objItems2(iItemCount).m_dTaxRate = objSubItem.m_dTaxRateUsed / 100
                                        End If
                                        ' Service charges are summed per mapped code in a
                                        ' Hashtable. The first sub-line seen for a code fixes that
                                        ' entry's shift number. Example: 1.50 and 2.00 mapping to
                                        ' the same code become one entry of 3.50.
                                        If objSubItem.TotalService <> 0 Then
                                            Dim objSC As cServiceChargeRoomItems
                                            If hshServiceCodes.ContainsKey(szCode) Then
                                                objSC = CType(hshServiceCodes(szCode), cServiceChargeRoomItems)
                                            Else
                                                objSC = New cServiceChargeRoomItems
                                                objSC.m_szPostingCode = szCode
                                                objSC.m_iShiftNo = objSubItem.ShiftNo
                                                hshServiceCodes.Add(szCode, objSC)
                                            End If
                                            objSC.m_dServiceCharge += objSubItem.TotalService
                                        End If
                                    Else
                                        If objItems2 Is Nothing Then
                                            iItemCount = 0
                                        Else
                                            iItemCount = objItems2.Length
                                        End If
                                        ReDim Preserve objItems2(iItemCount)
                                        objItems2(iItemCount) = New cMewsRequests.cMewsItem
                                        objItems2(iItemCount).m_dAmount = objSubItem.AdjustedVal
                                        objItems2(iItemCount).m_iUnitCount = objSubItem.Quantity
                                        objItems2(iItemCount).m_szName = objSubItem.Description
                                        objItems2(iItemCount).m_szAccountingCategoryId = objItem.PostingCode
                                        If objSubItem.m_dTaxRateUsed > 0 Then
                                            objItems2(iItemCount).m_dTaxRate = objSubItem.m_dTaxRateUsed / 100
                                        End If
                                    End If
                                End If
                            Next
                        Next

                        ' Each code collected above is appended after all item lines as a single
                        ' line with a unit count of 1, the name Service Charge, and no tax rate.
                        If hshServiceCodes.Count > 0 Then
                            For Each objSC As cServiceChargeRoomItems In hshServiceCodes.Values
                                If objItems2 Is Nothing Then
                                    iItemCount = 0
                                Else
                                    iItemCount = objItems2.Length
                                End If
                                ReDim Preserve objItems2(iItemCount)
                                objItems2(iItemCount) = New cMewsRequests.cMewsItem
                                objItems2(iItemCount).m_dAmount = objSC.m_dServiceCharge
                                objItems2(iItemCount).m_iUnitCount = 1
                                objItems2(iItemCount).m_szName = "Service Charge"
                                objItems2(iItemCount).m_szAccountingCategoryId = objSC.m_szPostingCode
                            Next
                        End If


                        If objItems2 IsNot Nothing Then
                            ' The base currency is required here. An empty setting is replaced by
                            ' a fixed default code before the request is built.
                            Dim lpzBaseCurrencyShortName As String = CType(m_rstGlobalSettings.GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrencies), cGlobalSettings.cCurrencySettings).BaseCurrency
                            If lpzBaseCurrencyShortName.Length = 0 Then  '29/01/2015 Mews Requires Currency
                                lpzBaseCurrencyShortName = "GBP"
                            End If
                            Dim objMews1 As cMewsRequests = New cMewsRequests(objThisEcr, gblOptions.szAppPath, objResult.m_objRoomSiteDetailsRec.URL, objResult.m_objRoomSiteDetailsRec.TimeOut, _
                                                cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.glWelcomeTestMode), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.glWelcomeDebug), objResult.m_objRoomSiteDetailsRec.UserName, objResult.m_objRoomSiteDetailsRec.Password, cGlobalOptions.GetOption.LocationCode, gblOptions.szVersionString)
                            Dim objMewsResponse As cMewsRequests.cPostToRoomResult = Nothing
                            ' This system is addressed by the area id and the folio id from the
                            ' room lookup, not by the room number.
                            objMewsResponse = objMews1.PostToRoom(m_objEnterRoomResult.AreaID, m_objEnterRoomResult.m_szFolioID, System.DateTime.Now, objItems2, lpzBaseCurrencyShortName)
                            If Not objMewsResponse.m_bError Then
                                For Each objItem As cRoomSummaryItems In objItems
                                    ' This branch passes True as the second argument of
                                    ' SetAsPosted, where every other branch passes False.
                                    objItem.SetAsPosted(m_objEnterRoomResult.RoomNo, True, objResult)
                                Next
                            Else
                                ' Failure handling matches the bulk branch: a journal entry, a
                                ' PosLink log entry, and a message with the server text when
                                ' present. It also sets the Rooms Comms Fail title.
                                cJournalFile.AddJournalEntry(gblOptions.szAppPath, "Room " & m_objEnterRoomResult.RoomNo & " Posting Error", 37, objThisEcr, objCurrentClerk, objTrans, False, 0, 0, m_objPosError, GetCurrentSession, 0)
                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePoslinkError, objMewsResponse.m_szError)
                                objResult.m_bError = True
                                objResult.m_szMsgBoxTitleText = cUsrTxt.Txt("Rooms Comms Fail")
                                If objMewsResponse.m_szError.Length > 0 Then
                                    objResult.m_szError = cUsrTxt.Txt("Failed To Post To Room #1 #2", m_objEnterRoomResult.RoomNo, objMewsResponse.m_szError)
                                Else
                                    objResult.m_szError = cUsrTxt.Txt("Failed To Post To Room #1", m_objEnterRoomResult.RoomNo)
                                End If
                            End If
                            objMews1.Dispose()
                            objMews1 = Nothing
                        Else
                            objResult.m_bError = True
                            objResult.m_szError = cUsrTxt.Txt("No Items To Post")
                        End If
                    Case cRoomSiteIdsDetail.enumRoomsSystem.eHighLevelSoftware
                        ' Flattens the sub-lines as the other bulk branches do, but each line also
                        ' carries its sales group number.
                        Dim objItems2 As cHighLevelSoftware.cRoomChargeItem() = Nothing
                        Dim objSalesGroups As cSalesGroups = New cSalesGroups()
                        For Each objItem As cRoomSummaryItems In objItems
                            For Each objSubItem As cRoomSummaryItems.cPostingItem In objItem.Items
                                If objItems2 Is Nothing Then
                                    iItemCount = 0
                                Else
                                    iItemCount = objItems2.Length
                                End If
                                ReDim Preserve objItems2(iItemCount)
                                objItems2(iItemCount) = New cHighLevelSoftware.cRoomChargeItem
                                objItems2(iItemCount).m_dTotalVal = objSubItem.TotalValue
                                objItems2(iItemCount).m_iQty = objSubItem.Quantity
                                objItems2(iItemCount).m_lOffset = objSubItem.Offset
                                objItems2(iItemCount).m_szDescription = objSubItem.Description
                                objItems2(iItemCount).m_iSalesGroupNo = objSubItem.SalesGroupNo
                                ' The group description comes from the sales-group cache. A group
                                ' that is not found leaves the description unset, and the line is
                                ' still sent.
                                Dim objSalesGroup As cSalesGroupRec = objSalesGroups.FindCache(objSubItem.SalesGroupNo)
                                If objSalesGroup IsNot Nothing Then
                                    objItems2(iItemCount).m_szSalesGroupDescription = objSalesGroup.Description
                                End If
                            Next
                        Next

                        If objItems2 IsNot Nothing Then
                            Dim objHlsRooms As cHighLevelSoftware = New cHighLevelSoftware(objThisEcr, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, objResult.m_objRoomSiteDetailsRec.UserName, objResult.m_objRoomSiteDetailsRec.Password, objResult.m_objRoomSiteDetailsRec.URL, m_objEnterRoomResult.SiteID, objResult.m_objRoomSiteDetailsRec.TimeOut, gblOptions.szVersionString)
                            Dim objPostToRoomResult As cHighLevelSoftware.cPostToRoomResult = Nothing
                            ' Sends one call with the room number, the terminal's business date
                            ' and the clerk id. On success every summary is marked; on failure
                            ' none are.
                            objPostToRoomResult = objHlsRooms.PostToRoom(m_objEnterRoomResult.RoomNo, objThisEcr.BusinessDate, objCurrentClerk.ClerkID, objItems2)
                            If Not objPostToRoomResult.m_bError Then
                                For Each objItem As cRoomSummaryItems In objItems
                                    objItem.SetAsPosted(m_objEnterRoomResult.RoomNo, False, objResult)
                                Next
                            Else
                                cJournalFile.AddJournalEntry(gblOptions.szAppPath, "Room " & m_objEnterRoomResult.RoomNo & " Posting Error", 37, objThisEcr, objCurrentClerk, objTrans, False, 0, 0, m_objPosError, GetCurrentSession, 0)
                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePoslinkError, objPostToRoomResult.m_szError)
                                objResult.m_bError = True
                                objResult.m_szMsgBoxTitleText = cUsrTxt.Txt("Rooms Comms Fail")
                                If objPostToRoomResult.m_szError.Length > 0 Then
                                    objResult.m_szError = cUsrTxt.Txt("Failed To Post To Room #1 #2", m_objEnterRoomResult.RoomNo, objPostToRoomResult.m_szError)
                                Else
                                    objResult.m_szError = cUsrTxt.Txt("Failed To Post To Room #1", m_objEnterRoomResult.RoomNo)
                                End If
                            End If
                            objHlsRooms.Dispose()
                            objHlsRooms = Nothing
                        Else
                            objResult.m_bError = True
                            objResult.m_szError = cUsrTxt.Txt("No Items To Post")
                        End If

                    Case cRoomSiteIdsDetail.enumRoomsSystem.eSHL
                        ' This system is handled entirely by the shared external-device procedure,
                        ' with the same arguments used for the C3 case and for non-web-service
                        ' comms modes.
                        HandleExternalDeviceRoomProc(gblOptions.szAppPath, m_objEnterRoomResult, objTrans, objCurrentClerk, objItems, objRoomMedia.m_lMediaNo, dMediaVal, objResult, objResult.m_objRoomSiteDetailsRec, objThisEcr, bUnattended, False, System.DateTime.Now)

                    Case cRoomSiteIdsDetail.enumRoomsSystem.eRezlynx
                        ' The session id starts empty and is passed to the login and to every
                        ' later call in this branch.
                        Dim lpzRezSessionID As String = New String(CType(String.Empty, Char()))
                        Dim objResponse As cRezlynxSoapRequests.cResponse = New cRezlynxSoapRequests.cResponse
                        ' bDone becomes True once any entry or summary is posted. After that,
                        ' later failures are only reported to the clerk and do not fail the
                        ' charge.
                        Dim bDone As Boolean = False
                        Dim objRezlynx As cRezlynx = New cRezlynx(objThisEcr, gblOptions.szAppPath, objResult.m_objRoomSiteDetailsRec.URL, objResult.m_objRoomSiteDetailsRec.TimeOut, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.glWelcomeTestMode), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.glWelcomeDebug))
                        ' A stage loop: logon, post items, log off. The stage advances by adding
                        ' one at the bottom, so the order of the enum members sets the sequence.
                        ' The loop continues only while the last response's ExceptionCode is 0.
                        Dim eRezLynxStage As EngineEnums.eRoomsCommsStagePostItems = EngineEnums.eRoomsCommsStagePostItems.eLogon
                        Do While objResponse.ExceptionCode = 0
                            Select Case eRezLynxStage
                                Case EngineEnums.eRoomsCommsStagePostItems.eLogon
                                    objResponse = RezLynxLogin(objRezlynx, m_objEnterRoomResult.SiteID, m_objEnterRoomResult.AreaID, objResult.m_objRoomSiteDetailsRec.UserName, objResult.m_objRoomSiteDetailsRec.Password, lpzRezSessionID)
                                Case EngineEnums.eRoomsCommsStagePostItems.ePostItems
                                    ' With no items, the error is set but ExceptionCode stays 0.
                                    ' The loop therefore still advances to the log-off stage
                                    ' normally.
                                    If objItems.Count > 0 Then
                                        If bPostToGuestline Then
                                            ' Grouped path: AddcRezlynxItem merges the sub-lines
                                            ' into Hashtable entries. Hashtable enumeration order
                                            ' is not defined, so which entry posts first, and
                                            ' therefore which failure counts as fatal, is not
                                            ' fixed.
                                            Dim hshRezlynxItems As Hashtable = New Hashtable
                                            Dim objRezItem As cRezlynx.cRezTransaction
                                            For Each objItem As cRoomSummaryItems In objItems
                                                For Each objSubItem As cRoomSummaryItems.cPostingItem In objItem.Items
                                                    AddcRezlynxItem(objTrans, eFormat, hshRezlynxItems, objThisEcr, objItem.PostingCode, objItem.PostingCodeDescription, objSubItem.Quantity, objItem.ShiftNo, CDbl(objSubItem.TotalValueOf1), objSubItem.Description)

                                                Next
                                            Next
                                            Dim objWebDicEnumrator As IDictionaryEnumerator = hshRezlynxItems.GetEnumerator
                                            While objWebDicEnumrator.MoveNext
                                                Dim objValue As System.Collections.DictionaryEntry = CType(objWebDicEnumrator.Current, System.Collections.DictionaryEntry)
                                                objRezItem = objValue.Value
                                                ' Each grouped entry is sent with its quantity
                                                ' forced to 1.
                                                objRezItem.m_objTransaction.Quantity = 1
                                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePoslinkError, "Start PostTransactionToRoom BookingRef: " & m_objEnterRoomResult.m_szBookingRef)
                                                objResponse = objRezlynx.PostTransactionToRoom(lpzRezSessionID, cRezlynxSoapRequests.epmsbkg_RoomFreePostingMethod.EMPOSTM_WITH_AUTHORISATION, m_objEnterRoomResult.m_szBookingRef, cUtilities.StringToInt(m_objEnterRoomResult.m_szFolioID), objRezItem)
                                                If objResponse.ExceptionCode = 0 Then
                                                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePoslinkError, "End PostTransactionToRoom BookingRef: " & m_objEnterRoomResult.m_szBookingRef & " OK")
                                                    ' A success marks every summary whose posting code
                                                    ' equals the entry's code. Summaries that share a
                                                    ' code are therefore posted together by one call.
                                                    For Each objItem As cRoomSummaryItems In objItems
                                                        If objItem.PostingCode = objRezItem.PostingCode Then
                                                            objItem.SetAsPosted(m_objEnterRoomResult.RoomNo, False, objResult)
                                                        End If
                                                    Next
                                                    bDone = True
                                                Else
                                                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePoslinkError, "End PostTransactionToRoom ERROR Failed To Post Item " & objRezItem.PostingCodeDescription & " " & objResponse.ExceptionDescription & " Timeout: " & objRezlynx.WebServiceTimeout)
                                                    ' A failure after a success shows a dialog when
                                                    ' attended, and the loop goes on to the next entry.
                                                    ' A failure before any success sets the error and
                                                    ' leaves the loop. The stage check below then
                                                    ' replaces that title and message with the exception
                                                    ' code and description, and logs off.
                                                    If bDone Then
                                                        If Not bUnattended Then
                                                            SafeShowMsgBox(cUsrTxt.Txt("Rezlynx Error"), cUsrTxt.Txt("Failed To Post Item") & " " & objRezItem.PostingCodeDescription + vbNewLine + objResponse.ExceptionDescription, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                                        End If
                                                    Else
                                                        objResult.m_bError = True
                                                        objResult.m_szError = cUsrTxt.Txt("Failed To Post Item") & vbNewLine & objRezItem.PostingCodeDescription & vbNewLine & objResponse.ExceptionDescription
                                                        objResult.m_szMsgBoxTitleText = cUsrTxt.Txt("Rezlynx Error")
                                                        Exit While
                                                    End If
                                                End If
                                            End While
                                        Else
                                            ' Per-summary path: each summary is posted on its own
                                            ' with its own posting code.
                                            For Each objItem As cRoomSummaryItems In objItems
                                                Dim bItemPosted As Boolean = False

                                                objResponse = RezLynxPostItemProc(lpzRezSessionID, objRezlynx, m_objEnterRoomResult, objItem, objItem.PostingCode)

                                                ' If the rejection text mentions an analysis code
                                                ' (compared in lower case), the post is retried once
                                                ' with the site's service-charge mapping for this
                                                ' seating area and shift. If there is no mapping,
                                                ' the first failure stands.
                                                If objResponse.ExceptionCode <> 0 AndAlso objResponse.ExceptionDescription.ToLower.IndexOf("analysis code") > -1 Then  '28/08/2014 Incomming mapping
                                                    Dim szPostingCode As String = cRoomChargeCodeMappings.GetMapping(objResult.m_objRoomSiteDetailsRec.m_lSiteID, cRoomChargeCodeMappings.enumCodeType.eServiceCharge, 0, objItem.SeatingArea, objItem.ShiftNo)
                                                    If szPostingCode.Length > 0 Then
                                                        objResponse = RezLynxPostItemProc(lpzRezSessionID, objRezlynx, m_objEnterRoomResult, objItem, szPostingCode)
                                                    End If
                                                End If

                                                If objResponse.ExceptionCode = 0 Then
                                                    objItem.SetAsPosted(m_objEnterRoomResult.RoomNo, False, objResult)
                                                    bDone = True
                                                    bItemPosted = True
                                                End If

                                                ' Same first-failure rule as the grouped path. If
                                                ' the last summary fails after an earlier success,
                                                ' objResponse keeps its nonzero code, and the stage
                                                ' check only logs off, because bDone is True.
                                                If Not bItemPosted Then
                                                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePoslinkError, "Failed To Post Item " & objItem.Description & " " & objResponse.ExceptionDescription)
                                                    If bDone Then   '11/03/2012 Lastly Post Customer Error Again
                                                        If Not bUnattended Then
                                                            SafeShowMsgBox(cUsrTxt.Txt("Posting Error"), cUsrTxt.Txt("Failed To Post Item") & " " & objItem.Description + vbNewLine + objResponse.ExceptionDescription, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                                        End If
                                                    Else
                                                        objResult.m_bError = True
                                                        objResult.m_szError = cUsrTxt.Txt("Failed To Post Item") & vbNewLine & objItem.Description & vbNewLine & objResponse.ExceptionDescription
                                                        objResult.m_szMsgBoxTitleText = cUsrTxt.Txt("Rezlynx Error")
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If
                                    Else
                                        objResult.m_bError = True
                                        objResult.m_szError = cUsrTxt.Txt("No Items To Post")
                                    End If
                                Case EngineEnums.eRoomsCommsStagePostItems.eLogoff
                                    ' The normal log-off after posting. The loop exits whatever
                                    ' the log-off response is.
                                    objResponse = RezLynxLogOff(lpzRezSessionID, objRezlynx)
                                    Exit Do
                            End Select

                            ' A nonzero code at any stage lands here. A logon failure is always an
                            ' error, with its code in the title. A posting failure is an error
                            ' only if nothing was posted. A log-off is attempted even after a
                            ' failed logon.
                            If objResponse.ExceptionCode <> 0 Then
                                Select Case eRezLynxStage
                                    Case EngineEnums.eRoomsCommsStagePostItems.eLogon
                                        objResult.m_bError = True
                                        objResult.m_szMsgBoxTitleText = "Logon To Room Error #" & objResponse.ExceptionCode
                                        objResult.m_szError = objResponse.ExceptionDescription
                                    Case EngineEnums.eRoomsCommsStagePostItems.ePostItems
                                        If Not bDone Then
                                            objResult.m_bError = True
                                            objResult.m_szMsgBoxTitleText = "Post To Room Error #" & objResponse.ExceptionCode
                                            objResult.m_szError = objResponse.ExceptionDescription
                                        End If
                                    Case EngineEnums.eRoomsCommsStagePostItems.eLogoff
                                End Select
                                objResponse = RezLynxLogOff(lpzRezSessionID, objRezlynx)
                                Exit Do
                            End If
                            eRezLynxStage = eRezLynxStage + 1
                        Loop
                        ' Reached on every exit from the loop, so the client is disposed after
                        ' success and after failure.
                        objRezlynx.Dispose()
                        objRezlynx = Nothing
                    Case cRoomSiteIdsDetail.enumRoomsSystem.eManual
                        ' No external system is contacted. Every summary is marked posted against
                        ' the looked-up room number.
                        For Each objItem As cRoomSummaryItems In objItems
                            objItem.SetAsPosted(m_objEnterRoomResult.RoomNo, False, objResult)
                        Next
                    Case cRoomSiteIdsDetail.enumRoomsSystem.eC3
                        HandleExternalDeviceRoomProc(gblOptions.szAppPath, m_objEnterRoomResult, objTrans, objCurrentClerk, objItems, objRoomMedia.m_lMediaNo, dMediaVal, objResult, objResult.m_objRoomSiteDetailsRec, objThisEcr, bUnattended, False, System.DateTime.Now)
                    ' A rooms system value with no case here posts nothing and reports that none
                    ' is configured.
                    Case Else
                        objResult.m_bError = True
                        objResult.m_szError = cUsrTxt.Txt("No Rooms System Configured")
                End Select
            End If

            ' Runs whether or not posting failed. A charge where only some items went through, as
            ' in the per-item branches, still records those items. Items never marked contribute
            ' nothing.
            Dim lSecurityClerkID As Long = 0
            ' The security override clerk from the key event is stamped on every recorded line. It
            ' is 0 when no key event was passed.
            If objKeyEventArgs IsNot Nothing Then
                lSecurityClerkID = objKeyEventArgs.SecurityClerkOverride
            End If
            For Each objItem As cRoomSummaryItems In objItems
                Dim objItems2 As Collections.ArrayList = objItem.ItemsPosted
                If objItems2 IsNot Nothing AndAlso objItems2.Count > 0 Then
                    For Each objPostedItem As cRoomSummaryItems.cPostedItem In objItems2
                        ' Adds one room-posted line to the transaction for each posted record,
                        ' with its quantity, reason code, description and value.
                        objTrans.AddRoomPostedItem(objCurrentClerk, objThisEcr, objPostedItem.m_iQty, objPostedItem.m_lReasonCode, objPostedItem.m_szDesc, objPostedItem.m_dValue, lSecurityClerkID)
                    Next
                End If
            Next
        End If
        ' The only return outside the posting-code check. It is reached after both a lookup
        ' failure and a completed posting attempt.
        Return objResult
    End Function

#End Region
End Class
