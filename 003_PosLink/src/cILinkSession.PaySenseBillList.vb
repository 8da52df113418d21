' Applies a PaySense terminal's payment result to a stored tracked transaction and builds the
' lists of open bills that a bill manager or PaySense terminal can settle.
' ProcessPaySenseBillResult holds m_TrackUpdateLock while it finds the tracking-master row by ID,
' deserializes the transaction from that row's track path, adds a media line for each split
' payment and runs final media processing. If the bill is not complete, it stores the transaction
' again at the same path. DoGetBillList and PaySenseGetBillList filter the tracking table in the
' same way, driven by m_bOnlyShowTracksWithBillPrinted, m_bShowClerks, m_bShowTables and
' m_bShowTabs. The first sends its list over the session or a connect-back socket; the second
' returns its list to the caller.
Imports EposDatabase
Imports EposComms
Imports System.Collections.Generic
Imports System.Xml.Serialization

Imports CustomControl

Partial Public Class cILinkSession


#Region "BillList & BILL RESULT"

    ''' <summary>
    ''' Builds a cProcessBillResult from the terminal's outcome. m_bUnlock is set when the
    ''' transaction was not OK, or when the stored transaction was loaded. It stays False if the
    ''' query, the row lookup or the deserialize fails, so the caller can tell that nothing was
    ''' touched.
    ''' </summary>
    Private Function ProcessPaySenseBillResult(ByVal objPaySenseRes As cPaySenseEFTResult) As cProcessBillResult
        Dim objResult As New cProcessBillResult
        Dim objKeyArgs As New PosLinkKeyEventArgs
        ' Starts empty so the caller gets an empty receipt when no split reaches
        ' ProcessMediaFinal.
        objResult.m_szReceiptText = String.Empty

        cLog.Log(m_szAppPath, cLog.eLogType.Comms, "ProcessPaySenseBillResult Status = " & objPaySenseRes.Status &
                 " TID: " & objPaySenseRes.TerminalId & " TxnType: " & objPaySenseRes.TransactionType & " PayType: " & objPaySenseRes.PaymentType &
                 " Val: " & objPaySenseRes.TotalVal & "OK: " & objPaySenseRes.m_bTransactionOK)

        ' These start at zero and the same three variables are passed to HandleTopUpServices for
        ' every split in the loop below.
        Dim iTopUpParam1 As Integer
        Dim iTopUpParam2 As Integer
        Dim iTopUpParam3 As Integer

        ' Only a successful terminal transaction changes the stored bill. A failed one skips
        ' straight to setting m_bUnlock.
        If objPaySenseRes.m_bTransactionOK Then
            ' Test result or Y result so lets see if a media has been set up.
            ' this should be populated by now  
            SyncLock m_TrackUpdateLock
                ' The lock keeps the read, the changes and the re-serialize of the track file
                ' together against other code that takes m_TrackUpdateLock.
                Dim objTrackingMaster As New EposDatabase.cTrackingMaster
                Dim objTrackMasterRec As EposDatabase.cTrackMasterRec = Nothing

                ' The currency symbol and base currency from these settings go on every line this
                ' method adds.
                Dim objGlobalSettings As cGlobalSettings.cCurrencySettings = New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.TYPE_CURRENCY)

                ' The row is found by the track master ID carried in the result. Close is called
                ' after this If whether or not Open succeeds.
                If objTrackingMaster.Open("Select * From " & objTrackingMaster.TableName & " Where ID=" & objPaySenseRes.m_lTrackMasterID, False) Then
                    If Not objTrackingMaster.EOF Then
                        objTrackMasterRec = New cTrackMasterRec
                        objTrackMasterRec.InitFromDatabase(objTrackingMaster)

                        ' Receives the deserialize error text, which is logged if the transaction
                        ' comes back as Nothing.
                        Dim szRet As String = String.Empty
                        ' Lets Test it has our EFT Payment on it 
                        Dim objTransaction As EposDatabase.cTransaction = EposDatabase.cTransaction.Deserialize(objTrackMasterRec.GetTrackPath(m_szAppPath), False, szRet)

                        If objTransaction IsNot Nothing Then
                            ' The ECR location found here is passed to the cash-back, media and
                            ' final-processing calls for every split.
                            Dim lEcrUsed As Long = objTransaction.GetLastEcrLocationUsed(m_objThisEcr)


                            ' The refund flag of the stored transaction is copied onto the result
                            ' record, so the caller sees a refund type.
                            If objTransaction.RefundFlags.IsRefund Then
                                objResult.m_objResultRec.TransactionType = cOciusBRecord.eTransactionType.eRefund

                                cLog.Log(m_szAppPath, cLog.eLogType.Comms, ClientIP & " ProcessPaySenseBillResult BILLRESULT Set TransType To REFUND")
                            End If


                            ' But at which position  ?


                            If objPaySenseRes.m_lBillPos > 0 Then
                                ' m_lBillPos is 1-based and TransactionPos is 0-based, so a bill
                                ' position of 3 sets TransactionPos to 2. Zero or a negative value
                                ' leaves the position as stored.
                                objTransaction.TransactionPos = objPaySenseRes.m_lBillPos - 1
                            End If

                            ' Do receipt check 
                            If objPaySenseRes.StatusOK Then

                                ' The receipt option is worked out once per result. Its receipt
                                ' number and on-flag are reused by ProcessMediaFinal for every
                                ' split.
                                Dim objReceiptType As cBillManager.BillManagerReceiptOption = cBillManager.GetReceiptStatus(m_szAppPath, objTransaction, m_bReceiptAlwaysOn, m_bReceiptOn, m_iBillManagerPrinterNo)

                                ' With no split records, nothing is added and the file is not
                                ' rewritten, but m_bUnlock is still set further down.
                                If objPaySenseRes.m_arrSplitTrans IsNot Nothing AndAlso objPaySenseRes.m_arrSplitTrans.Length > 0 Then
                                    Dim objMedia As New EposDatabase.cMedia
                                    ' If no clerk is found, every split is skipped by the check
                                    ' below, and the store step receives Nothing as its clerk.
                                    Dim objClerk As EposDatabase.cClerkRec = GetClerkForTrans(objTransaction, objTrackMasterRec, cLog.eLogType.Comms)

                                    ' One pickup marker is added before any payment line, whatever
                                    ' the number of splits.
                                    objTransaction.AddTrackPickupMarker(Nothing, objGlobalSettings.CurrencySymbol, objClerk, m_objThisEcr, Nothing, Nothing, "")

                                    ' Each split becomes its own payment and gets its own
                                    ' transaction reference from GetTransRef.
                                    For Each objSplit As cPaySenseEFTResult.cSplitTrans In objPaySenseRes.m_arrSplitTrans
                                        If objSplit IsNot Nothing Then
                                            If objTransaction IsNot Nothing Then

                                                Dim objPayMedia As EposDatabase.cMediaRec = Nothing
                                                Dim objCacheItem As EposDatabase.cMediaRec = Nothing

                                                ' A payment type of "OTHER" is booked to cash media.
                                                ' Every other type is booked to the EFT card media.
                                                Select Case objSplit.PaymentType
                                                    Case Is = "OTHER"
                                                        ' The configured cash media number is tried first.
                                                        ' The fallback takes the first cash-type entry met
                                                        ' while enumerating the Hashtable, and that order is
                                                        ' not defined, so it need not be the lowest media
                                                        ' number.
                                                        objPayMedia = objMedia.FindCache(m_iCashMediaNo)

                                                        If objPayMedia Is Nothing Then
                                                            ' Not got the media manual fix on media type use first instance
                                                            Dim objCashCache As Hashtable = objMedia.GetCache

                                                            If objCashCache IsNot Nothing Then
                                                                For Each objEntry As DictionaryEntry In objCashCache
                                                                    objCacheItem = objEntry.Value
                                                                    If objCacheItem.MediaType = EposDatabase.cMediaRec.eNumMediaTypes.eCash Then
                                                                        objPayMedia = objCacheItem
                                                                        Exit For
                                                                    End If
                                                                Next
                                                            End If
                                                        End If
                                                    Case Else
                                                        ' Card media follows the same rule: the configured
                                                        ' EFT media first, then the first card-type entry
                                                        ' enumerated from the cache.
                                                        objPayMedia = objMedia.FindCache(m_iEFTMediaNo)

                                                        If objPayMedia Is Nothing Then
                                                            ' Not got the media manual fix on media type use first instance
                                                            Dim objCardCache As Hashtable = objMedia.GetCache

                                                            If objCardCache IsNot Nothing Then
                                                                For Each objEntry As DictionaryEntry In objCardCache
                                                                    objCacheItem = objEntry.Value
                                                                    If objCacheItem.MediaType = EposDatabase.cMediaRec.eNumMediaTypes.eCard Then
                                                                        objPayMedia = objCacheItem
                                                                        Exit For
                                                                    End If
                                                                Next
                                                            End If
                                                        End If
                                                End Select

                                                ' A split with no clerk or no usable media adds
                                                ' nothing and logs nothing, while the loop goes on
                                                ' to the next split.
                                                If objClerk IsNot Nothing AndAlso objPayMedia IsNot Nothing Then
                                                    ' Add the payment
                                                    ' We will now use this data to populate our transaction

                                                    Dim sGUID As String = GetTransRef(ClientIP)
                                                    Dim lSwapMedia As Long = 0
                                                    Dim sGuestName As String = String.Empty

                                                    ' Cash-back gets its own line on CashBackMediaNo,
                                                    ' and its amount is also counted in the total paid
                                                    ' in below.
                                                    If objSplit.m_dCashBack <> 0 Then
                                                        objTransaction.AddEFTCashBack(Nothing, objGlobalSettings.CurrencySymbol, objSplit.m_dCashBack, objClerk, m_objThisEcr, Nothing, Nothing, Nothing, Nothing, cGlobalOptions.GetOption.CashBackMediaNo, 0, String.Empty, objPayMedia, 0, 0, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.BasketSaleAddMediaNoSigning), 0, "", lEcrUsed, cTransItem.eAddSource.SecurityPED, False, objGlobalSettings.BaseCurrency)
                                                    End If

                                                    ' The gratuity line is tagged with the same
                                                    ' reference as the media line added for this split.
                                                    If objSplit.m_dGratuityAmount <> 0 Then
                                                        ' PLEASE NOTE THIS IS COMING OUT EARLY
                                                        objTransaction.AddEFTGratuity(Nothing, objGlobalSettings.CurrencySymbol, objSplit.m_dGratuityAmount, objClerk, m_objThisEcr, Nothing, Nothing, Nothing, Nothing, cTransItem.eAddSource.SecurityPED, sGUID)
                                                    End If

                                                    ' A mapping for this payment type can swap the
                                                    ' media. When the swap media is found in the cache,
                                                    ' it replaces the card media for the top-up and
                                                    ' media lines. Either media line gets the
                                                    ' guest name.
                                                    Dim objSwapResult As cEFTCardMappings.CheckSwapMediaResult = New cEFTCardMappings().CheckSwapMedia(m_szAppPath, objSplit.PaymentType, cLog.eLogType.Comms)
                                                    ' The mapping is looked up by the split's payment
                                                    ' type. The guest name is used on the media line
                                                    ' whether or not a swap happens.
                                                    lSwapMedia = objSwapResult.m_lSwapMedia
                                                    sGuestName = objSwapResult.m_szGuestName
                                                    Dim objSwapMedia As EposDatabase.cMediaRec = Nothing

                                                    ' A swap happens only for a positive media number
                                                    ' that is also in the media cache. Otherwise the
                                                    ' cash or card media chosen above is kept.
                                                    If lSwapMedia > 0 Then
                                                        objSwapMedia = objMedia.FindCache(lSwapMedia)
                                                    End If

                                                    Dim objTrackItem As EposDatabase.cTransItem = Nothing

                                                    ' The media line carries the whole amount taken by
                                                    ' the terminal. For example, 10.00 + 5.00 cash-back
                                                    ' + 1.50 gratuity gives 16.50; rounding to 2 places
                                                    ' removes floating-point residue from the sum.
                                                    Dim dTotalPaidIn As Double = objSplit.m_dAmount + objSplit.m_dCashBack + objSplit.m_dGratuityAmount
                                                    dTotalPaidIn = Math.Round(dTotalPaidIn, 2)

                                                    If objSwapMedia Is Nothing Then
                                                        ' Top-up handling runs before the media line is
                                                        ' added, using the same media that the line will
                                                        ' carry.
                                                        m_objEngine.HandleTopUpServices(m_objThisEcr, Nothing, objTransaction, False, iTopUpParam1, iTopUpParam2, iTopUpParam3, True, objPayMedia, objClerk, objKeyArgs, Nothing, True, Nothing, Nothing, Nothing)

                                                        objTrackItem = objTransaction.AddMedia(Nothing, objGlobalSettings.CurrencySymbol, objPayMedia, dTotalPaidIn, objClerk, m_objThisEcr, Nothing, Nothing, Nothing, -1, String.Empty, 0, Nothing, Nothing, sGuestName, 0, String.Empty, String.Empty, String.Empty, 0, 0, 0, 0, sGUID, 1, False, lEcrUsed, 0, cTransItem.eAddSource.SecurityPED, String.Empty, String.Empty, 0, String.Empty, 0, 0, cKeyboardWedge.ReaderTypes.None, String.Empty, objGlobalSettings.BaseCurrency)
                                                    Else
                                                        m_objEngine.HandleTopUpServices(m_objThisEcr, Nothing, objTransaction, False, iTopUpParam1, iTopUpParam2, iTopUpParam3, True, objSwapMedia, objClerk, objKeyArgs, Nothing, True, Nothing, Nothing, Nothing)

                                                        objTrackItem = objTransaction.AddMedia(Nothing, objGlobalSettings.CurrencySymbol, objSwapMedia, dTotalPaidIn, objClerk, m_objThisEcr, Nothing, Nothing, Nothing, -1, String.Empty, 0, Nothing, Nothing, sGuestName, 0, String.Empty, String.Empty, String.Empty, 0, 0, 0, 0, sGUID, 1, False, lEcrUsed, 0, cTransItem.eAddSource.SecurityPED, String.Empty, String.Empty, 0, String.Empty, 0, 0, cKeyboardWedge.ReaderTypes.None, String.Empty, objGlobalSettings.BaseCurrency)
                                                    End If

                                                    ' The second top-up stage runs once the media line
                                                    ' exists. It receives the new line and the result
                                                    ' record's total value returned.
                                                    m_objEngine.CheckTopupStage2(m_objThisEcr, Nothing, objTransaction, objTrackItem, objPayMedia, objClerk, objKeyArgs, objResult.m_objResultRec.TotalValueReturned, Nothing, True, Nothing, Nothing, Nothing, Nothing)

                                                    ' The log suffix holds the track description and the
                                                    ' new line's offset, description and value.
                                                    Dim szLogText As String = String.Empty

                                                    If objTransaction IsNot Nothing Then
                                                        szLogText &= " " & objTransaction.TrackDescription
                                                    End If

                                                    If objTrackItem IsNot Nothing Then
                                                        szLogText &= " Media: " & objTrackItem.Offset & " - " & objTrackItem.Description & " Val: " & objTrackItem.TotalValue
                                                    End If

                                                    Dim objMediaResult As cProcessMediaFinalResult

                                                    ' Both branches call ProcessMediaFinal with the same
                                                    ' arguments and differ only in which media they
                                                    ' pass.
                                                    If objSwapMedia IsNot Nothing Then
                                                        cLog.Log(m_szAppPath, cLog.eLogType.Comms, "ProcessPaySenseBillResult Using Swap Media: " & objSwapMedia.m_lMediaNo & " " & objSwapMedia.Description)
                                                        objMediaResult = m_objEngine.ProcessMediaFinal(m_objThisEcr, m_szAppPath, Nothing, objTransaction, objSwapMedia, False, -1, objTrackItem, True, objClerk, 0, objReceiptType.ReceiptNo, Nothing, False, False, objKeyArgs, Nothing, True, False, Nothing, lEcrUsed, cTransItem.eAddSource.SecurityPED, Nothing, Nothing, Nothing, False, False, objReceiptType.ReceiptOn, m_objEngine.TabNotifications, True, cStockNetConnection.enumOrderType.eUnknown, EposDatabase.cPrinters.eNumPrinterModels.TEC_SRP_350, cPepperRequests.ePrintOption.eNone)
                                                    Else
                                                        cLog.Log(m_szAppPath, cLog.eLogType.Comms, "ProcessPaySenseBillResult Using Card Media: " & objPayMedia.m_lMediaNo & " " & objPayMedia.Description)
                                                        objMediaResult = m_objEngine.ProcessMediaFinal(m_objThisEcr, m_szAppPath, Nothing, objTransaction, objPayMedia, False, -1, objTrackItem, True, objClerk, 0, objReceiptType.ReceiptNo, Nothing, False, False, objKeyArgs, Nothing, True, False, Nothing, lEcrUsed, cTransItem.eAddSource.SecurityPED, Nothing, Nothing, Nothing, False, False, objReceiptType.ReceiptOn, m_objEngine.TabNotifications, True, cStockNetConnection.enumOrderType.eUnknown, EposDatabase.cPrinters.eNumPrinterModels.TEC_SRP_350, cPepperRequests.ePrintOption.eNone)
                                                    End If

                                                    ' Each split overwrites this, so with several splits
                                                    ' the result keeps the receipt text of the last one
                                                    ' processed.
                                                    objResult.m_szReceiptText = objMediaResult.m_szReceiptText

                                                    ' A non-zero return code is only logged. The payment
                                                    ' line stays and the next split is still processed.
                                                    If objMediaResult.m_iRetCode <> 0 Then
                                                        cLog.Log(m_szAppPath, cLog.eLogType.Comms, ClientIP & " **** WARNING  ProcessMediaFinal Returned: " & objMediaResult.m_iRetCode & " " & objMediaResult.m_szText & " ****")
                                                    Else
                                                        cLog.Log(m_szAppPath, cLog.eLogType.Comms, ClientIP & " ProcessPaySenseBillResult ProcessMediaFinal Returned OK")
                                                    End If

                                                    If objTransaction IsNot Nothing Then
                                                        cLog.Log(m_szAppPath, cLog.eLogType.Comms, ClientIP & " **** TRANS NOT YET FINAL ****" & szLogText)
                                                    Else
                                                        cLog.Log(m_szAppPath, cLog.eLogType.Comms, ClientIP & " **** TRANS FINAL ****" & szLogText)
                                                        objResult.m_bComplete = True
                                                    End If
                                                End If
                                            Else
                                                ' This branch is only reached when the transaction
                                                ' reference is Nothing at the start of a split.
                                                cLog.Log(m_szAppPath, cLog.eLogType.Comms, "Warning Trans is NULL Could be overpaid check this !! Complete: " & objResult.m_bComplete)
                                            End If
                                        End If
                                    Next

                                    ' An incomplete bill is saved back: first the subtotal lines
                                    ' are removed, then a store marker is added, then pending
                                    ' sales are written, and last the file is serialized.
                                    If objTransaction IsNot Nothing AndAlso Not objResult.m_bComplete Then
                                        ' Transaction still not complete add it back in for 
                                        ' Remove the balance when we serialize !!

                                        cLog.Log(m_szAppPath, cLog.eLogType.Comms, "Not Complete So Storing")

                                        ' Subtotal lines are removed before the store marker and
                                        ' the write, so the saved file does not carry them.
                                        objTransaction.RemoveSubTotalLines(m_szAppPath, cLog.eLogType.Comms, Nothing, objGlobalSettings.CurrencySymbol, Nothing, objClerk, m_objThisEcr, Nothing, False, Nothing, Nothing, Nothing)

                                        objTransaction.AddTrackStoreMarker(Nothing, objGlobalSettings.CurrencySymbol, objClerk, m_objThisEcr, Nothing, Nothing, Nothing)

                                        ' Pending sales are written for the session ECR's business
                                        ' date before the track file itself is rewritten.
                                        m_objEngine.WritePendingSales(objTransaction, m_szAppPath, m_objThisEcr, m_objThisEcr.BusinessDate, False, m_objThisEcr.SendSalesToTerminal, 0, objClerk, False, True, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.TrackStore_ForceGenerate_XEJ_Update))

                                        ' The transaction is written back to the path it was read
                                        ' from, tagged "BILLRESULT" for SerializeWithVerify.
                                        SerializeWithVerify("BILLRESULT", objTransaction, objTrackMasterRec.GetTrackPath(m_szAppPath))

                                    End If
                                End If
                            Else
                                ' When the status is not OK, no payment is booked, but the unlock
                                ' flag below is still set.
                                cLog.Log(m_szAppPath, cLog.eLogType.Comms, ClientIP & " ProcessPaySenseBillResult Invalid status for payment: " & objPaySenseRes.Status)
                            End If

                            ' Set whenever the stored transaction was loaded, whether or not any
                            ' payment line was added.
                            objResult.m_bUnlock = True
                        Else
                            cLog.Log(m_szAppPath, cLog.eLogType.Comms, ClientIP & " ProcessPaySenseBillResult De-Serialize Failed For BILLRESULT Err: " & szRet)
                        End If
                    Else
                        cLog.Log(m_szAppPath, cLog.eLogType.Comms, ClientIP & " ProcessPaySenseBillResult ProcessBill Result Failed To Find TrackMaster Record ID: " & objPaySenseRes.m_lTrackMasterID)
                    End If
                Else
                    cLog.Log(m_szAppPath, cLog.eLogType.Comms, ClientIP & " ProcessPaySenseBillResult Query Failed: Select * From " & objTrackingMaster.TableName & " Where ID=" & objPaySenseRes.m_lTrackMasterID)
                End If

                ' Closed inside the lock, after every outcome of the query.
                objTrackingMaster.Close()
            End SyncLock
        Else
            ' A failed terminal transaction leaves the stored bill as it was, so the caller can
            ' unlock it at once.
            objResult.m_bUnlock = True
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Builds the open-bill list, optionally for one offset taken from field 7 of the request. It
    ''' replies either on the session (header, lines, DONE) or, for a pay manager, over a new socket
    ''' back to the client.
    ''' </summary>
    Private Sub DoGetBillList(ByVal objBuffer As ciLinkDataBuffer, ByVal bPayManager As Boolean, ByVal szPEDIPAddress As String)
        Dim objTrackingMaster As New EposDatabase.cTrackingMaster
        Dim arrBillList As New ArrayList

        Dim objTrans As EposDatabase.cTransaction

        Dim bShow As Boolean = False
        Dim bAdd As Boolean
        Dim objItem As cBillItem
        Dim iCount As Integer = 0

        Dim szOffSet As String = String.Empty
        Dim lOffset As Long = 0

        Try
            ' A request with fewer fields throws here, and the empty offset means no offset filter
            ' is applied.
            szOffSet = objBuffer.DataArray(7)
        Catch ex As Exception
            szOffSet = String.Empty
        End Try

        Dim szQuery As String = "Select * From " & objTrackingMaster.TableName & " Where IsBackup=0 And Training=0 And OnEcr=0"

        If szOffSet IsNot Nothing AndAlso szOffSet.Length > 0 Then
            ' We have an offset 
            Try
                ' Text that is not a number becomes 0. Only a positive offset narrows the query:
                ' "12" adds " AND Offset=12", while "abc" or "0" lists every eligible row.
                lOffset = CLng(szOffSet)
            Catch ex As Exception
                lOffset = 0
            End Try

            If lOffset > 0 Then
                szQuery &= " AND Offset=" & lOffset
            End If
        End If

        cLog.Log(m_szAppPath, cLog.eLogType.Comms, "In DoGetBillList: " & szQuery)

        ' Rows are read in Offset order, so bills are sent in that order.
        If objTrackingMaster.Open(szQuery & " Order By Offset", False) Then
            Do While Not objTrackingMaster.EOF

                objItem = New cBillItem
                objItem.AddTrack(objTrackingMaster)

                bAdd = False

                ' With the flag set, only tracks whose TimeBillPrinted year is after 1900 are
                ' considered. A year of 1900 or earlier is treated as no bill print yet.
                If m_bOnlyShowTracksWithBillPrinted Then
                    ' Ignore this for quick bill list process we need them all
                    ' This does not need to be checked each time an initial list is created
                    If objItem.TimeBillPrinted.Year > 1900 Then
                        ' This Track has had the BILL print request sent and it is waiting to be printed by the clerk or bypassed
                        ' If the clerk then obtains a list from the TALRORA BILL MANAGER UTILITY
                        ' and decides to reprint the bill then these items should be shown in the list
                        ' Just in case they are in a long list we dont want to show the tables / tabs etc just email bills for now 
                        bAdd = True
                    End If
                Else
                    bAdd = True
                End If

                If bAdd Then
                    ' Each row's track file is read from disk here. A file that fails to load is
                    ' logged and left out, and the loop goes on.
                    objTrans = cTransaction.Deserialize(objItem.TrackRec.GetTrackPath(m_szAppPath), False)

                    If objTrans IsNot Nothing Then

                        ' Engineer and training transactions are excluded here as well as by the
                        ' Training=0 filter in the query.
                        If Not objTrans.EngineerTrack AndAlso Not objTrans.TrainingTrack Then

                            objItem.AddTrans(objTrans)

                            bShow = False

                            ' Now add this to our list

                            If objTrans.TotalToPay <> 0 Then
                                ' Bills with nothing to pay are never listed. The three show flags
                                ' are ORed together, so a track matching any enabled category is
                                ' shown.
                                If m_bShowClerks Then
                                    ' User tracks also need the track record itself not to be
                                    ' marked as an engineer track.
                                    If objItem.TrackRec.m_Type = cTransaction.eTrackType.UserTrack AndAlso Not objItem.TrackRec.IsEngineerTrack Then
                                        bShow = True
                                    End If
                                End If

                                If m_bShowTables Then
                                    If objItem.TrackRec.m_Type = cTransaction.eTrackType.TableTrack Then
                                        bShow = True
                                    End If
                                End If

                                If m_bShowTabs Then
                                    If objItem.TrackRec.m_Type = cTransaction.eTrackType.UserTab Then
                                        bShow = True
                                    End If
                                End If
                            End If


                            If bShow Then
                                cLog.Log(m_szAppPath, cLog.eLogType.Comms, "Add Item: " & objTrans.TrackDescription)
                                arrBillList.Add(objItem)
                                ' The count is the total of line counts, not the number of bills.
                                ' For example, bills of 3 and 4 lines make the header "BLH,7".
                                iCount += objItem.TotalLines
                            End If


                        End If

                    Else
                        cLog.Log(m_szAppPath, cLog.eLogType.Comms, ClientIP & " DoGetBillList Failed to deserialize in GETBILLLIST " & objItem.TrackRec.GetTrackPath(m_szAppPath))
                    End If
                End If

                objTrackingMaster.MoveNext()
            Loop
        Else
            cLog.Log(m_szAppPath, cLog.eLogType.Comms, ClientIP & " Failed to Open Tracking Table: " & objTrackingMaster.GetLastError.Description)
        End If

        ' The table is closed before any network traffic, so it is not held open while data is
        ' sent.
        objTrackingMaster.Close()

        If bPayManager Then
            ' The pay manager gets DONE on the session straight away, then the list is sent over a
            ' new connection to the client's IP on port 25000.
            SendReply("DONE", True)
            Dim objClientSocket As New ClientSocket(25000, ClientIP)

            If ConnectBack(objClientSocket, 500) Then
                ' The lines go out only after the header is sent and an OK reply is read back. A
                ' failed line is logged and sending goes on with the next one.
                If SendData(objClientSocket, "BLH," & iCount & vbCrLf) AndAlso GetData(objClientSocket, vbCrLf, 10).m_eStatus = ClientSocket.TcpReply.StatusTypes.OK Then
                    For iIndex = 0 To arrBillList.Count - 1
                        objItem = arrBillList.Item(iIndex)

                        For Each szLine As String In objItem.SendLines
                            cLog.Log(m_szAppPath, cLog.eLogType.Comms, "DoGetBillList Send Data: " & szLine)
                            If Not SendData(objClientSocket, szLine & vbCrLf) Then
                                cLog.Log(m_szAppPath, cLog.eLogType.Comms, "DoGetBillList Send Failed")
                            End If
                        Next
                    Next
                End If

                ' DONE and the disconnect follow even if the header or its reply failed, so the
                ' client always gets a terminator.
                SendData(objClientSocket, "DONE" & vbCrLf)
                Disconnect(objClientSocket)
            Else
                cLog.Log(m_szAppPath, cLog.eLogType.Comms, "Failed To Connect To: " & ClientIP)
            End If
        Else
            ' On the session path, the first failed reply stops both loops, and DONE is sent only
            ' after every line went through.
            If SendReply("BLH," & iCount, True) Then
                Dim bErr As Boolean = False

                For iIndex = 0 To arrBillList.Count - 1
                    objItem = arrBillList.Item(iIndex)

                    For Each szLine As String In objItem.SendLines
                        If Not SendReply(szLine, True) Then
                            bErr = True
                            Exit For
                        End If
                    Next

                    If bErr Then
                        Exit For
                    End If
                Next

                If Not bErr Then
                    SendReply("DONE", True)
                    ' The 240 ms pause follows only a complete send, before the method returns.
                    Threading.Thread.Sleep(240)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same filtering as DoGetBillList but without an offset filter, and returns the
    ''' bills and their total line count instead of sending them.
    ''' </summary>
    Private Function PaySenseGetBillList(ByVal szPTID As String) As cPaySenseGetBillListResult
        Dim objTrackingMaster As New EposDatabase.cTrackingMaster

        Dim objTrans As EposDatabase.cTransaction

        Dim bShow As Boolean = False
        Dim bAdd As Boolean
        Dim objItem As cBillItem
        Dim objResult As New cPaySenseGetBillListResult

        ' The query matches the unfiltered one in DoGetBillList, ordered by Offset.
        If objTrackingMaster.Open("Select * From " & objTrackingMaster.TableName & " Where IsBackup=0 And Training=0 And OnEcr=0 Order By Offset", False) Then
            Do While Not objTrackingMaster.EOF

                objItem = New cBillItem
                objItem.AddTrack(objTrackingMaster)

                bAdd = False

                ' This is the same bill-printed rule as in DoGetBillList: with the flag set, a
                ' track whose TimeBillPrinted year is 1900 or earlier is skipped.
                If m_bOnlyShowTracksWithBillPrinted Then
                    ' Ignore this for quick bill list process we need them all
                    ' This does not need to be checked each time an initial list is created
                    If objItem.TimeBillPrinted.Year > 1900 Then
                        ' This Track has had the BILL print request sent and it is waiting to be printed by the clerk or bypassed
                        ' If the clerk then obtains a list from the TALRORA BILL MANAGER UTILITY
                        ' and decides to reprint the bill then these items should be shown in the list
                        ' Just in case they are in a long list we dont want to show the tables / tabs etc just email bills for now 
                        bAdd = True
                    End If
                Else
                    bAdd = True
                End If

                If bAdd Then
                    objTrans = cTransaction.Deserialize(objItem.TrackRec.GetTrackPath(m_szAppPath), False)

                    If objTrans IsNot Nothing Then


                        If Not objTrans.EngineerTrack AndAlso Not objTrans.TrainingTrack Then

                            objItem.AddTrans(objTrans)

                            bShow = False

                            ' Now add this to our list

                            If objTrans.TotalToPay <> 0 Then
                                ' A bill is kept when it has something to pay and its track type
                                ' matches any enabled show flag, as in DoGetBillList.
                                If m_bShowClerks Then
                                    If objItem.TrackRec.m_Type = cTransaction.eTrackType.UserTrack AndAlso Not objItem.TrackRec.IsEngineerTrack Then
                                        bShow = True
                                    End If
                                End If

                                If m_bShowTables Then
                                    If objItem.TrackRec.m_Type = cTransaction.eTrackType.TableTrack Then
                                        bShow = True
                                    End If
                                End If

                                If m_bShowTabs Then
                                    If objItem.TrackRec.m_Type = cTransaction.eTrackType.UserTab Then
                                        bShow = True
                                    End If
                                End If
                            End If


                            If bShow Then
                                objResult.m_arrBills.Add(objItem)

                                ' m_iCount totals line counts across bills, matching the header
                                ' count DoGetBillList sends.
                                objResult.m_iCount += objItem.TotalLines
                            End If

                        End If

                    Else
                        ' A track file that fails to load is logged and left out of the result.
                        cLog.Log(m_szAppPath, cLog.eLogType.Comms, ClientIP & " Failed to deserialize in GETBILLLIST " & objItem.TrackRec.GetTrackPath(m_szAppPath))
                    End If
                End If
                objTrackingMaster.MoveNext()
            Loop
        Else
            ' If the table cannot be opened, the returned result has no bills and a count of zero
            ' from its defaults.
            cLog.Log(m_szAppPath, cLog.eLogType.Comms, ClientIP & " Failed to Open Tracking Table: " & objTrackingMaster.GetLastError.Description)
        End If

        ' The table is closed before returning, on both the success and the failure path.
        objTrackingMaster.Close()

        Return objResult
    End Function

#End Region

End Class
