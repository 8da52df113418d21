' Sends the sales files queued in the NoneRoomsSales folder to the configured rooms system, and
' holds helpers for room posting. SendNoneRoomSalesFiles checks the interface and posting code,
' then walks the folder and routes each file by extension: .mew files become a Mews outlet bill
' here, .rez files go to SendRezLynxFile, and .trn files go to SendOperaFile. Each path reads the
' file, groups its lines through CreateRoomItems and InitDefaultCodes, and reports back through a
' ByRef flag. That flag decides whether the caller deletes the file or ends the pass. One Rezlynx
' session is opened for the first .rez file, shared by later ones, and logged off after the loop.
Imports EposDatabase
Imports EposComms
Imports SoapApis
Imports System.IO

Partial Public Class cEposEngine
   Inherits cEngineBase

   ''' <summary>
   ''' Files are sent only when three things hold: a non-room sales site id is set, its interface
   ''' record is in the cache, and its posting reason code exists and is enabled. If any check
   ''' fails, the folder is not touched.
   ''' </summary>
   Private Function SendNoneRoomSalesFiles() As Boolean
      Dim bResult As Boolean = True

      If cGlobalOptions.GetOption.m_lNonRoomSalesSiteId > 0 Then
         'Retrieve the Rooms Interface Settings
         Dim objRoomsInterface As New cRoomSiteIdsDetail
         ' The interface record supplies the URL, timeout, credentials and site id used by every
         ' posting path below.
         Dim objRoomsInterfaceRec As cRoomSiteIdsDetailRec = objRoomsInterface.FindCache(cGlobalOptions.GetOption.m_lNonRoomSalesSiteId)

         If objRoomsInterfaceRec IsNot Nothing Then
            Dim objTmpSiteIdRec As New cReasonCodes
            ' The reason code is looked up by its kind and the interface's site id. Its ItemData
            ' is the site id sent to Mews and Rezlynx, and its code number seeds InitDefaultCodes.
            Dim objSiteIdRec As cReasonCodesRec = objTmpSiteIdRec.FindCache(cReasonCodes.eReasonCodes.eNonRoomSalesPostingCode, objRoomsInterfaceRec.m_lSiteID)
            If objSiteIdRec IsNot Nothing AndAlso objSiteIdRec.m_bDisabled = False Then
               Dim szData As String = objSiteIdRec.ItemData
               Dim szData2 As String = objSiteIdRec.ItemData2

               ' In program mode the queued files stay in the folder untouched.
               If CurrentMode <> EngineEnums.eMode.eProgramMode Then
                  'Get all the files out of the none rooms sales dir
                  Dim arrFiles As ArrayList = cUtilities.GetFiles(gblOptions.szAppPath & "NoneRoomsSales", "*.*", clsCompareFileInfo.eSortOrder.eNoOrder)
                  Dim szFile As String
                  If arrFiles IsNot Nothing Then
                     ' The count is stored on the shared options, so it stays visible outside this
                     ' method after the pass.
                     gblOptions.iRoomSalesFilesCount = arrFiles.Count
                     If arrFiles IsNot Nothing AndAlso gblOptions.iRoomSalesFilesCount > 0 Then
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eDragonBoxDebug, "In SendNoneRoomSalesFiles = " & gblOptions.iRoomSalesFilesCount & " SiteID = " & szData)
                        ' The session state is declared outside the loop. A Rezlynx login made for
                        ' the first .rez file is handed back ByRef and reused by later .rez files,
                        ' then closed once after the loop.
                        Dim szSessionId As String = New String("")
                        Dim objLogonResponse As cRezlynxSoapRequests.cResponse = Nothing
                        Dim objlsService As cRezlynx = Nothing
                        Dim bDeleteFile As Boolean
                        Dim bTransError As Boolean
                        Dim szFileFailedMove As String = String.Empty
                        For iFileCount As Integer = 0 To arrFiles.Count - 1
                           ' Both flags are reset for each file. The check after the Select Case
                           ' reads them to choose between deleting the file and ending the pass.
                           bDeleteFile = False
                           bTransError = False
                           ' This check runs before each file, so stopping the posting thread ends
                           ' the pass between files and never partway through one.
                           If m_bPostSales1ThreadRunning = False Then Exit For
                           szFile = arrFiles.Item(iFileCount)
                           ' This is where a file goes when the Mews post fails. The file name is
                           ' kept, so a later failure with the same name targets the same path.
                           szFileFailedMove = gblOptions.szAppPath & "NoneRoomsSales\Failed\" & Path.GetFileName(szFile)
                           Dim szExt As String = Path.GetExtension(szFile).ToLower()
                           Dim iShiftNo As Integer = 0
                           Dim dtClose As DateTime = DateTime.Now
                           Dim dTotal As Decimal = 0.0
                           Dim lTransNo As Long = 0
                           Dim oMEwsInterface As cMewsRequests = Nothing
                           Select Case szExt.ToLower
                              ' The Mews client is built fresh for each .mew file from the
                              ' interface URL, timeout, credentials, location code and two global
                              ' flags.
                              Case ".mew"
                                 bDeleteFile = True
                                 oMEwsInterface = New cMewsRequests(gblOptions.cThisECR, gblOptions.szAppPath, objRoomsInterfaceRec.URL, objRoomsInterfaceRec.TimeOut,
                                                                      cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eMewsUseTypeAsRevenueCenter),
                                                                      cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eMewsUseFirstKeyValueAsServiceDeliveredBy),
                                                                      objRoomsInterfaceRec.UserName, objRoomsInterfaceRec.Password, cGlobalOptions.GetOption.LocationCode,
                                                                      gblOptions.szVersionString)
                                 ' iShiftNo receives ReadNonRoomsFile's count of added lines, not
                                 ' a shift number, so a value above 0 means at least one line to
                                 ' post. dTotal receives the media total that CreateRoomItems
                                 ' groups against.
                                 Dim oTrans As cTransaction = ReadNonRoomsFile(szFile, iShiftNo, lTransNo, dtClose, dTotal)
                                 ' When the file cannot be deserialized, bTransError stays False
                                 ' while bDeleteFile is True. The pass then stops and the file
                                 ' stays for the next pass.
                                 If oTrans IsNot Nothing Then
                                    If iShiftNo > 0 Then
                                       Dim arrItems As Collection = CreateRoomItems(oTrans, dTotal, True, objRoomsInterfaceRec)
                                       InitDefaultCodes(gblOptions.szAppPath, objSiteIdRec.m_lCodeNo, arrItems)
                                       If arrItems.Count > 0 Then
                                          Dim dTotalPayments As Decimal = 0.0
                                          Dim dTotalRevenues As Decimal = 0.0
                                          Dim iIndex As Integer
                                          Dim arrMEwsItems() As cMewsRequests.cMewsItem = Nothing
                                          ' Each media summary line becomes one Payment item at
                                          ' its total. Every other summary line is split into one
                                          ' Revenue item per posting item whose value is not zero.
                                          ' Both kinds carry the posting code and the close time.
                                          For Each objSummaryItem As cRoomSummaryItems In arrItems
                                             If objSummaryItem.LineType = cTransItem.eLineTypes.eMediaType Then
                                                If arrMEwsItems Is Nothing Then
                                                   iIndex = 0
                                                Else
                                                   iIndex = arrMEwsItems.Length
                                                End If
                                                ' The array grows by one slot for each item. ReDim
                                                ' Preserve keeps the items already added.
                                                ReDim Preserve arrMEwsItems(iIndex)
                                                arrMEwsItems(iIndex) = New cMewsRequests.cMewsItem()
                                                arrMEwsItems(iIndex).m_szType = "Payment"
                                                arrMEwsItems(iIndex).m_szName = objSummaryItem.Description
                                                arrMEwsItems(iIndex).m_iUnitCount = 1
                                                arrMEwsItems(iIndex).m_dAmount = objSummaryItem.TotalValue
                                                arrMEwsItems(iIndex).m_dtConsumedUtc = dtClose
                                                arrMEwsItems(iIndex).m_szAccountingCategoryId = objSummaryItem.PostingCode
                                                dTotalPayments += objSummaryItem.TotalValue()
                                             Else
                                                For Each oItem As cRoomSummaryItems.cPostingItem In objSummaryItem.Items()
                                                   If oItem.TotalValueOfItem <> 0 Then
                                                      If arrMEwsItems Is Nothing Then iIndex = 0 Else iIndex = arrMEwsItems.Length
                                                      ReDim Preserve arrMEwsItems(iIndex)
                                                      arrMEwsItems(iIndex) = New cMewsRequests.cMewsItem()
                                                      arrMEwsItems(iIndex).m_szAccountingCategoryId = objSummaryItem.PostingCode
                                                      arrMEwsItems(iIndex).m_szName = oItem.Description
                                                      arrMEwsItems(iIndex).m_dAmount = oItem.TotalValueOfItem
                                                      arrMEwsItems(iIndex).m_iUnitCount = oItem.Quantity
                                                      arrMEwsItems(iIndex).m_szType = "Revenue"
                                                      arrMEwsItems(iIndex).m_dtConsumedUtc = dtClose
                                                      ' The stored rate is a percentage and is sent as a
                                                      ' fraction, so 20 becomes 0.2. A rate of zero or
                                                      ' less leaves the item's default tax rate.
                                                      If oItem.m_dTaxRateUsed > 0 Then
                                                         arrMEwsItems(iIndex).m_dTaxRate = oItem.m_dTaxRateUsed / 100
                                                      End If
                                                      dTotalRevenues += oItem.TotalValueOfItem
                                                   End If
                                                Next oItem
                                             End If
                                          Next objSummaryItem
                                          ' A mismatch is logged and marks the file for deletion,
                                          ' but the bill is still sent. For example, payments of
                                          ' 12.50 against revenues of 12.00 log both figures.
                                          If dTotalRevenues <> dTotalPayments Then
                                             bTransError = True
                                             cLog.Log(gblOptions.szAppPath, cLog.eLogType.eMewsError, "Non Room Sales Do Not Match Pay: " & dTotalPayments & " vs  Sales: " & dTotalRevenues)
                                          End If
                                          ' The currency comes from the global currency settings.
                                          ' An unset base currency falls back to GBP.
                                          Dim szCurrencyCode As String = CType(New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrencySettings), cGlobalSettings.cCurrencySettings).BaseCurrency
                                          If szCurrencyCode.Length = 0 Then
                                             szCurrencyCode = "GBP"
                                          End If
                                          ' The bill is keyed by the reason code's ItemData and
                                          ' the transaction number from the file, and it is dated
                                          ' with the last line's sale time.
                                          Dim oResult As cMewsRequests.cPostToRoomResult = oMEwsInterface.AddOutLetBill(szData, lTransNo, dtClose, arrMEwsItems, szCurrencyCode)
                                          ' Success marks the file for deletion and clears the
                                          ' last stored service exception. On error the message is
                                          ' logged and the file is moved to Failed. It is marked
                                          ' for deletion only if the move succeeds, otherwise the
                                          ' pass stops and the file is kept.
                                          If oResult.m_bError = False Then
                                             bTransError = True
                                             m_szLastNonRoomsPosting_ServiceException = String.Empty
                                          Else
                                             cLog.Log(gblOptions.szAppPath, cLog.eLogType.eMewsError, oResult.m_szError)
                                             If cUtilities.MoveFileEx(szFile, szFileFailedMove) Then
                                                bTransError = True
                                             End If
                                          End If
                                       Else
                                          ' When no summary items are produced there is nothing to
                                          ' send, so the file is deleted.
                                          bTransError = True
                                       End If
                                    Else
                                       ' A file with no added lines is deleted without any post.
                                       bTransError = True
                                    End If
                                 End If
                              ' The service, the logon response and the session id are passed
                              ' ByRef, so a session opened for the first .rez file serves every
                              ' later .rez file in this pass.
                              Case ".rez"
                                 bDeleteFile = True
                                 SendRezLynxFile(objlsService, objLogonResponse, szSessionId, objRoomsInterfaceRec, objSiteIdRec,
                                                    szFile, bTransError)
                              Case ".trn"
                                 bDeleteFile = True
                                 SendOperaFile(objRoomsInterfaceRec, objSiteIdRec, szFile, bTransError)
                              ' A file with any other extension is deleted unread.
                              Case Else
                                 'Delete Not Posting Code Files
                                 bTransError = True
                           End Select
                           ' Every branch sets either bTransError or bDeleteFile, so a file that
                           ' is not deleted always ends the pass. For example, a failed move to
                           ' Failed or a Rezlynx login error leaves the file in the folder, and
                           ' the next pass retries it first.
                           If bTransError = True Then
                              cUtilities.DeleteFile(szFile)
                           ElseIf bDeleteFile = True Then
                              Exit For
                           End If
                        Next
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eDragonBoxDebug, "Out SendNoneRoomSalesFiles")
                        ' Log-off is sent only when a login was attempted. The service is disposed
                        ' whether or not the login succeeded.
                        If objlsService IsNot Nothing Then
                           If objLogonResponse IsNot Nothing Then
                              'Log Off
                              RezLynxLogOff(szSessionId, objlsService)
                           End If
                           objlsService.Dispose()
                           objlsService = Nothing
                        End If
                     End If
                  End If
               End If
            End If
         End If
      End If

      Return bResult
   End Function
   ''' <summary>
   ''' The caller passes its bTransError as bDeleteFile, so True here means the caller deletes the
   ''' file. Left False, it means the caller keeps the file and ends the pass. The service and logon
   ''' response are created on the first call and then reused.
   ''' </summary>
   Private Sub SendRezLynxFile(ByRef objService As cRezlynx, ByRef objLogonResponse As cRezlynxSoapRequests.cResponse,
                               ByRef szSessionID As String, objRoomsInterface As cRoomSiteIdsDetailRec,
                               objSiteIdRec As cReasonCodesRec, szFile As String, ByRef bDeleteFile As Boolean)
      ' ItemData and ItemData2 of the reason code act as the Rezlynx site and area ids for the
      ' login.
      Dim szSiteID As String = objSiteIdRec.ItemData
      Dim szAreaID As String = objSiteIdRec.ItemData2
      If objService Is Nothing Then
         objService = New cRezlynx(gblOptions.cThisECR, gblOptions.szAppPath, objRoomsInterface.URL, objRoomsInterface.TimeOut,
                                      cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eMewsUseTypeAsRevenueCenter),
                                      cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eMewsUseFirstKeyValueAsServiceDeliveredBy))
      End If
      If objLogonResponse Is Nothing Then
         ' The response is kept for the rest of the pass, so later files reuse it and do not log
         ' in again.
         objLogonResponse = RezLynxLogin(objService, szSiteID, szAreaID, objRoomsInterface.UserName, objRoomsInterface.Password, szSessionID)
      End If

      ' On a login error the details are logged and bDeleteFile is left unchanged, so the caller
      ' keeps the file and stops the pass.
      If objLogonResponse.ExceptionCode = 0 Then
         ' An empty session id skips posting and leaves bDeleteFile as it came in.
         If szSessionID.Length > 0 Then
            Dim iShiftNo As Integer = 0
            Dim lTransNo As Long = 0
            Dim dtClose As DateTime = Nothing
            Dim dTotal As Decimal = 0.0
            Dim oTrans As cTransaction = ReadNonRoomsFile(szFile, iShiftNo, lTransNo, dtClose, dTotal)

            If oTrans IsNot Nothing Then
               If iShiftNo > 0 Then
                  Dim arrItems As Collection = CreateRoomItems(oTrans, dTotal, True, objRoomsInterface)
                  InitDefaultCodes(gblOptions.szAppPath, objSiteIdRec.m_lCodeNo, arrItems)

                  Dim objSales As New cRezlynxSoapRequests.ZReadSales
                  Dim objPayments As New cRezlynxSoapRequests.ZReadPayments
                  Dim dSalesTotal As Decimal = 0.0
                  Dim dPayTotal As Decimal = 0.0

                  If arrItems.Count > 0 Then
                     Dim iIndex As Integer
                     ' Nothing entries are skipped. Media lines become payments keyed by posting
                     ' code, and other lines with a non-zero total become sales. A quantity above
                     ' 1 is prefixed, so 3 of "Coffee" reads "3 x Coffee".
                     For Each oSummartItem As cRoomSummaryItems In arrItems
                        If oSummartItem Is Nothing Then Continue For

                        Select Case oSummartItem.LineType
                           Case cTransItem.eLineTypes.eMediaType
                              'Payments
                              If objPayments.Payments Is Nothing Then iIndex = 0 Else iIndex = objPayments.Payments.Length
                              ReDim Preserve objPayments.Payments(iIndex)
                              objPayments.Payments(iIndex) = New cRezlynxSoapRequests.ZReadPayment
                              objPayments.Payments(iIndex).PayTypeCode = oSummartItem.PostingCode
                              objPayments.Payments(iIndex).Description = oSummartItem.Description
                              objPayments.Payments(iIndex).Amount = oSummartItem.TotalValue
                              dPayTotal += oSummartItem.TotalValue
                           Case Else
                              'Sales
                              If oSummartItem.TotalValue <> 0 Then
                                 If objSales.Sales Is Nothing Then iIndex = 0 Else iIndex = objSales.Sales.Length
                                 ReDim Preserve objSales.Sales(iIndex)
                                 objSales.Sales(iIndex) = New cRezlynxSoapRequests.ZReadSale
                                 objSales.Sales(iIndex).AnalysisCode = oSummartItem.PostingCode
                                 If oSummartItem.Quantity > 1 Then
                                    objSales.Sales(iIndex).Description = (oSummartItem.Quantity & " x " & oSummartItem.Description)
                                 Else
                                    objSales.Sales(iIndex).Description = oSummartItem.Description
                                 End If
                                 objSales.Sales(iIndex).Amount = oSummartItem.TotalValue
                                 dSalesTotal += oSummartItem.TotalValue
                              End If
                        End Select
                     Next

                     ' A mismatch marks the file for deletion and is logged, but the Z read is
                     ' still posted.
                     If dPayTotal <> dSalesTotal Then
                        bDeleteFile = True
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eMewsError, "Non Room Sales Do Not Match Pay: " & dPayTotal & " vs  Sales: " & dSalesTotal)
                     End If

                     cLog.Log(gblOptions.szAppPath, cLog.eLogType.eMewsError, "Starting PostZRead PayTotal: " & dPayTotal & " Sales Total: " & dSalesTotal)
                     ' Sales and payments go together in one Z read call under the shared session
                     ' id.
                     Dim objrespSales As cRezlynxSoapRequests.cResponse = objService.PostZRead(szSessionID, objSales, objPayments)
                     If objrespSales.ExceptionCode = 0 Then
                        bDeleteFile = True
                        m_szLastNonRoomsPosting_ServiceException = String.Empty
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eMewsError, "Complete PostZRead OK")
                     Else
                        ' The service's exception text is kept in
                        ' m_szLastNonRoomsPosting_ServiceException until a later successful post
                        ' clears it.
                        m_szLastNonRoomsPosting_ServiceException = objrespSales.ExceptionDescription
                        Dim szMsg As String = "Complete PostZRead Error: " & objrespSales.ExceptionCode & " - " & objrespSales.ExceptionDescription
                        szMsg &= " Timeout: " & objService.WebServiceTimeout
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eMewsError, szMsg)
                        ' If the move fails, the flag keeps its earlier value. When totals matched
                        ' it is still False, so the caller keeps the file and stops. When totals
                        ' differed it is already True, so the file is deleted.
                        If cUtilities.MoveFileEx(szFile, gblOptions.szAppPath & "NoneRoomsSales\Failed\" & Path.GetFileName(szFile)) Then
                           bDeleteFile = True
                        Else
                           cLog.Log(gblOptions.szAppPath, cLog.eLogType.eMewsError, "Failed To Move File: " & szFile)
                        End If
                     End If
                  Else
                     ' No summary items means nothing to post, so the file is deleted.
                     bDeleteFile = True
                  End If
               Else
                  ' A file with no added lines is deleted without any post.
                  bDeleteFile = True
               End If
            End If
         End If
      Else
         cLog.Log(gblOptions.szAppPath, cLog.eLogType.eMewsError, "PostToRoom LogIn Error " & objLogonResponse.ExceptionDescription & " Code: " & objLogonResponse.ExceptionCode & " SiteID: " & szSiteID & " AreaID: " & szAreaID & " User: " & objRoomsInterface.UserName)
      End If
   End Sub
   ''' <summary>
   ''' bDeleteFile True means the caller deletes the file. It is raised per media total, and a
   ''' failed total lowers it and ends the loop, so the file is kept unless it went to Failed.
   ''' </summary>
   Private Sub SendOperaFile(objRoomsInterface As cRoomSiteIdsDetailRec, objSiteIdRec As cReasonCodesRec, szFile As String, ByRef bDeleteFile As Boolean)
      'Handle Opera File 
      Dim szFullPath As String = szFile
      'Open file up as a transaction object
      Dim oTransaction As cTransaction = cTransaction.Deserialize(szFullPath, False, String.Empty)
      If oTransaction IsNot Nothing Then
         Dim objClerk As cClerkRec = Nothing
         Dim oClerk As New cClerk
         Dim arrCodes As New Hashtable
         Dim arrItems As Collection = Nothing
         ' Corrected lines are ignored, and the clerk is taken from the first uncorrected line.
         ' Media lines add MediaBaseValue to the total for their Offset, and rounding lines
         ' subtract it. For example, 10.00 of media and 0.02 of rounding on offset 2 give 9.98.
         For Each oitem As cTransItem In oTransaction.TransItems.Items
            If oitem.ErrorCorrected = True Then Continue For

            If objClerk Is Nothing Then
               objClerk = oClerk.FindCache(oitem.ClerkSoldItem)
            End If
            Dim oTotals As cTotals
            If oitem.LineType = cTransItem.eLineTypes.eMediaType Then
               ' Totals are keyed by Offset. The media type is taken from the SalesGroup of the
               ' first line seen for that offset.
               If arrCodes.ContainsKey(oitem.Offset) Then
                  oTotals = arrCodes(oitem.Offset)
               Else
                  oTotals = New cTotals
                  oTotals.lOffset = oitem.Offset
                  oTotals.eMediaType = oitem.SalesGroup
                  arrCodes.Add(oitem.Offset, oTotals)
               End If
               oTotals.dValue += oitem.MediaBaseValue
            End If
            If oitem.LineType = cTransItem.eLineTypes.eMediaRound Then
               If arrCodes.ContainsKey(oitem.Offset) Then
                  oTotals = arrCodes(oitem.Offset)
               Else
                  oTotals = New cTotals
                  oTotals.lOffset = oitem.Offset
                  oTotals.eMediaType = oitem.SalesGroup
                  arrCodes.Add(oitem.Offset, oTotals)
               End If
               oTotals.dValue -= oitem.MediaBaseValue
            End If
         Next
         If arrCodes.Count > 0 Then
            ' One request record with hotel id 1 is reused for every total posted from this file.
            Dim RoomPostingRec As New cEnterRoomResult
            RoomPostingRec.m_iRequestType = cEnterRoomResult.eRequestType.ePostToRoom
            RoomPostingRec.m_lHotelID = 1
            ' Hashtable enumeration order is not fixed, so the order in which totals are posted
            ' does not follow the file.
            Dim arrTotals As IDictionaryEnumerator = arrCodes.GetEnumerator
            Dim oTotalEntry As DictionaryEntry
            Dim oTotal As cTotals
            Do While arrTotals.MoveNext
               oTotalEntry = arrTotals.Current
               oTotal = oTotalEntry.Value
               ' Loyalty totals are not posted and leave bDeleteFile unchanged.
               If oTotal.eMediaType <> cMediaRec.eNumMediaTypes.eLoyaltyRec Then
                  ' Each total rebuilds its item collection from the whole transaction, scaled to
                  ' that total's value.
                  arrItems = CreateRoomItems(oTransaction, oTotal.dValue, False, objRoomsInterface)
                  InitDefaultCodes(gblOptions.szAppPath, objSiteIdRec.m_lCodeNo, arrItems)
                  If arrItems IsNot Nothing Then
                     If arrItems.Count > 0 Then
                        Dim oPostingResult As New cPostToRoomResult
                        ' Each call posts one total under its own offset and value, stamped with
                        ' the transaction's last sale time.
                        HandleExternalDeviceRoomProc(gblOptions.szAppPath, RoomPostingRec, oTransaction, objClerk, arrItems, oTotal.lOffset, oTotal.dValue, oPostingResult, objRoomsInterface, gblOptions.cThisECR, True, True, oTransaction.LastDateTimeSold)
                        ' Connection and interface errors keep the file for a retry. Any other
                        ' error moves it to Failed. Either way the remaining totals are not posted.
                        If oPostingResult.m_bError Then
                           bDeleteFile = False
                           cLog.Log(gblOptions.szAppPath, cLog.eLogType.eMewsError, "SendNoneRoomSales Error: " & oPostingResult.m_szError)
                           If Not oPostingResult.m_bConnectionError AndAlso Not oPostingResult.m_bInterfaceError Then
                              ' If the move fails, the file is kept for a retry.
                              If cUtilities.MoveFileEx(szFile, gblOptions.szAppPath & "NoneRoomsSales\Failed\" & Path.GetFileName(szFile)) Then
                                 bDeleteFile = True
                                 Exit Sub
                              End If
                           End If
                           Exit Do
                        Else
                           bDeleteFile = True
                        End If
                     Else
                        bDeleteFile = True
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eMewsError, "SendNoneRoomSales No Room Items")
                     End If
                  Else
                     bDeleteFile = True
                     cLog.Log(gblOptions.szAppPath, cLog.eLogType.eMewsError, "SendNoneRoomSales No Room Items")
                  End If
               End If
            Loop
         Else
            bDeleteFile = True
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eMewsError, "SendNoneRoomSales No Media Lines")
         End If
      Else
         bDeleteFile = True
         cLog.Log(gblOptions.szAppPath, cLog.eLogType.eMewsError, "SendNoneRoomSales Failed To Open File")
      End If
   End Sub
   ''' <summary>
   ''' Deserializes the file and, when it opens, sums the room-post totals of its uncorrected lines.
   ''' iLineCount is only incremented, so callers pass 0. dtClosedDate ends as the last line's sale
   ''' time, or now when there are no lines. For example, a media line of 20.00 and change of 5.00
   ''' give 15.00. When the file cannot be opened it returns Nothing and leaves the ByRef values as
   ''' passed.
   ''' </summary>
   Private Function ReadNonRoomsFile(szFile As String, ByRef iLineCount As Integer, ByRef lTransNo As Long, ByRef dtClosedDate As Date, ByRef dMediaTotal As Decimal) As cTransaction
      'Handle Posting To Room Files
      Dim szFullPath = szFile
      'Open file up as a transaction object
      Dim oTransaction As cTransaction = cTransaction.Deserialize(szFullPath, False, String.Empty)

      If oTransaction IsNot Nothing Then
         dtClosedDate = Date.Now
         dMediaTotal = 0.0
         lTransNo = oTransaction.TransNo
         Dim arrItemsNotCorrected As ArrayList = oTransaction.GetLineItemsNotCorrected
         For Each oTransItem As cTransItem In arrItemsNotCorrected
            dtClosedDate = oTransItem.DateTimeSold
            ' Only lines whose room-post totals set bAddLine are counted. Change lines reduce the
            ' media total so that it reflects what was actually tendered.
            With oTransItem.GetRoomPostTotals(True)
               If .bAddLine Then
                  iLineCount += 1
                  If .bIsMediaType Then
                     If .IsChange Then
                        dMediaTotal -= .dPostVal
                     Else
                        dMediaTotal += .dPostVal
                     End If
                  End If
               End If
            End With
         Next
      End If
      Return oTransaction
   End Function
   ''' <summary>
   ''' Looks up the shift for this time in the site's shift table. A result of zero or less falls
   ''' back to the interface's default shift.
   ''' </summary>
   Private Function GetShiftNo(objRoomsInterface As cRoomSiteIdsDetailRec, dtDateTime As DateTime) As Integer
      GetShiftNo = cRoomShiftNumbers.GetShiftNo(objRoomsInterface.m_lSiteID, dtDateTime)
      If GetShiftNo <= 0 Then GetShiftNo = objRoomsInterface.DefaultShiftNo
   End Function
   ''' <summary>
   ''' Keeps one Rezlynx transaction per posting code in arrPostTransactions, and builds the header
   ''' only when a code is first seen. Each unit is added separately, so a quantity of 3 at 2.50
   ''' makes three AddItem calls of 1 at 2.50. A quantity of zero or less adds nothing but still
   ''' creates or returns the transaction.
   ''' </summary>
   Private Function AddcRezlynxItem(objTrans As cTransaction,
                                    eGuestlineHeaderFormat As cRoomSiteIdsDetailRec.eGuestlineHeaderFormat,
                                 ByRef arrPostTransactions As Hashtable, _
                                 objThisEcr As cECRRec, _
                                 szPostingCode As String, _
                                 szPostingCodeDescription As String, _
                                 iQuantity As Integer, _
                                 iShiftNo As Integer, _
                                 dPostingValueOf1 As Double, _
                                 szItemDescription As String _
                                 ) As cRezlynx.cRezTransaction
      Dim objRezTrans As cRezlynx.cRezTransaction

      If arrPostTransactions.ContainsKey(szPostingCode) Then
         objRezTrans = arrPostTransactions(szPostingCode)
      Else
         Dim szDescription As String = ""
         ' The Pos number format and the fallback both give, for example, "Bar (Pos #3)".
         ' Keeps_Whole_Text appends the till's description instead, plus the bill number when it
         ' is above 0.
         Select Case eGuestlineHeaderFormat
            Case cRoomSiteIdsDetailRec.eGuestlineHeaderFormat.eAdds_Pos_Number
               szDescription = szPostingCodeDescription & " (Pos #" & objThisEcr.EcrNo & ")"
            Case cRoomSiteIdsDetailRec.eGuestlineHeaderFormat.eKeeps_Whole_Text
               szDescription = szPostingCodeDescription & " " & objThisEcr.Description
               If objTrans IsNot Nothing Then
                  If objTrans.BillNo > 0 Then
                     szDescription = szDescription & " - Bill Number: " & objTrans.BillNo
                  End If
               End If
            Case Else
               szDescription = szPostingCodeDescription & " (Pos #" & objThisEcr.EcrNo & ")"
         End Select

         ' The constructor receives the plain code description, and Description is then replaced
         ' with the built header.
         objRezTrans = New cRezlynx.cRezTransaction(szPostingCode, szPostingCodeDescription)
         objRezTrans.m_objTransaction.Description = szDescription
         objRezTrans.m_objTransaction.AnalysisCode = szPostingCode
         arrPostTransactions.Add(szPostingCode, objRezTrans)
      End If

      For iIndex As Integer = 1 To iQuantity
         objRezTrans.AddItem(1, iShiftNo, dPostingValueOf1, szItemDescription, szPostingCode)
      Next

      Return objRezTrans
   End Function
   ''' <summary>
   ''' A Nothing list shows a message and returns Nothing. An empty list that is not Nothing still
   ''' opens the selection dialog.
   ''' </summary>
   Private Function SelectPostingCode(lSiteId As Long, szDesc As String, eType As cRoomSiteChargeCodes.enumCodeType) As cRoomSiteChargeCodesRec
      Dim objCodes As New cRoomSiteChargeCodes
      Dim arrDefaultCodes As List(Of cRoomSiteChargeCodesRec) = objCodes.GetCodes(lSiteId, eType)
      Dim objResult As cRoomSiteChargeCodesRec
      If arrDefaultCodes IsNot Nothing Then
         objResult = ShowSelectPostingCode(szDesc, arrDefaultCodes)
      Else
         SafeShowMsgBox(cUsrTxt.Txt("Rooms Error"), cUsrTxt.Txt("No Posting Codes Configured"), _
                     frmPopupBase.enumDialogButtons.eCancel, cUsrTxt.Txt("Cancel"), _
                     "", "", "", frmPopupBase.eButtonSelected.eButton1)
         objResult = Nothing
      End If
      Return objResult
   End Function
   ''' <summary>
   ''' Shows the codes in a modal list and returns the chosen one. It returns Nothing on cancel or
   ''' when the list is Nothing, and in that case the dialog is never shown.
   ''' </summary>
   Private Function ShowSelectPostingCode(szDesc As String, arrItems As List(Of cRoomSiteChargeCodesRec)) As cRoomSiteChargeCodesRec
      Dim frmList As New frmListSelection
      Dim objResult As cRoomSiteChargeCodesRec = Nothing
      frmList.Size = cUtilities.ScaleDimensions(frmList.Size, WorkingArea, 250)
      frmList.Title = cUsrTxt.Txt("Select Posting Code For " & szDesc)
      frmList.ShowHeaders = True
      frmList.AddCol(1, "XXXXXXXXXXXXXX", cUsrTxt.Txt("Code"))
      frmList.AddCol(2, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", cUsrTxt.Txt("Description"))
      frmList.ItemPadding(20)
      ' No row is preselected, so pressing OK returns a code only when the user has actually
      ' picked one.
      frmList.DontSelectFirstItem = True
      With frmList
         Dim objItem As CustomControl.RoundedListview.RoundedListViewItem
         If arrItems IsNot Nothing Then
            For Each objrec As cRoomSiteChargeCodesRec In arrItems
               objItem = New CustomControl.RoundedListview.RoundedListViewItem
               ' Each row carries its whole code record in ItemData, and the code and description
               ' are shown in the two columns.
               objItem.ItemData = objrec
               objItem.SetItem(1, 1, objrec.RezChargeCode)
               objItem.SetItem(2, 1, objrec.Description)
               .AddItem(objItem)
            Next

            .ShowDialog(m_ObjBaseForm)
            If .DialogResult = Windows.Forms.DialogResult.OK Then
               objResult = .SelectedItem()
            Else
               objResult = Nothing
            End If
         End If
      End With
      ' The form is disposed only after its result has been read.
      frmList.Dispose()
      frmList = Nothing

      Return objResult
   End Function
   ''' <summary>
   ''' Returns True for the six rooms systems listed, which work with posting codes, and False for
   ''' any other system.
   ''' </summary>
   Private Function UsesPostingCodes(eRoomsSystem As cRoomSiteIdsDetail.enumRoomsSystem) As Boolean
      Select Case eRoomsSystem
         Case cRoomSiteIdsDetail.enumRoomsSystem.eRezlynx_Web_Service_Hotels : Return True
         Case cRoomSiteIdsDetail.enumRoomsSystem.eGuestLine_Interface : Return True
         Case cRoomSiteIdsDetail.enumRoomsSystem.eOpera : Return True
         Case cRoomSiteIdsDetail.enumRoomsSystem.ePros_UK_Ltd : Return True
         Case cRoomSiteIdsDetail.enumRoomsSystem.eShiji : Return True
         Case cRoomSiteIdsDetail.enumRoomsSystem.eMews_WebService : Return True
         Case Else : Return False
      End Select
   End Function
End Class
