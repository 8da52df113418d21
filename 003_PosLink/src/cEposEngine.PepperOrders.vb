' Finds tracked transactions through the TrackingMaster table and checks incoming order lines
' before they are applied to a transaction. Each lookup builds a filter, walks the matching rows,
' loads each row's transaction from the path the row gives, and adds the matching positions to a
' cGetPepperOrdersResult. The lookups report failures through the result's error flag and message
' rather than by throwing. In the single-position lookups, a match that is in use on an ECR or is
' a refund sets the error and ends the scan. The remaining routines work on one order line or one
' order: defaulting quantities, swapping the clerk, copying the held flag onto existing lines, and
' collecting validation errors.
Imports EposDatabase
Imports PosLink.cPepperRequests
Imports PosLink.cPepperRequests.cPosLinkOrder
Imports System.Drawing.Imaging

Partial Public Class cEposEngine
    Inherits cEngineBase


    ''' <summary>
    ''' Returns the single position iTransPos of the tracked transaction with this type and offset,
    ''' plus a "type:offset" map of every transaction loaded along the way. Training and live rows
    ''' are kept apart by bIsTraining. When lOffset is 0, the query does not filter on offset, but
    ''' the check on the loaded transaction still requires Offset = 0.
    ''' </summary>
    Private Function GetOrders(ByVal eTrackType As cTransaction.eTrackType, ByVal lOffset As Long, ByVal iTransPos As Integer, ByVal bIsTraining As Boolean) As cGetPepperOrdersResult
        Dim objRet As New cGetPepperOrdersResult
        Dim objDB As New cTrackingMaster
        Dim objTrack As cTrackMasterRec
        Dim objTrans As cTransaction
        Dim objFoundPos As cTransaction.cGetPepperOrderJsonResult = Nothing
        Dim szKey As String
        Dim szTrainingSql As String
        Dim iTraining As Integer = 0

        ' The Training column is compared as 0 or 1, so the flag is turned into that integer
        ' first.
        If bIsTraining Then iTraining = 1

        ' The search keys are echoed into the result so the caller can compare them with the Found
        ' fields, which are set only on a match.
        objRet.m_eSearchType = eTrackType
        objRet.m_lSearchOffset = lOffset

        ' Backup rows are always excluded. For example, a training search for type 3 at offset 12
        ' gives "IsBackup=0 AND Training=1 AND TrackType=3 AND Offset=12".
        szTrainingSql = "IsBackup=0 AND Training=" & iTraining & " AND TrackType=" & eTrackType
        ' An offset of zero or less adds no offset filter, so every row of the type and training
        ' mode is read.
        If lOffset > 0 Then
            szTrainingSql = szTrainingSql & " AND Offset=" & lOffset
        End If

        If objDB.Open("Select * From TrackingMaster Where " & szTrainingSql, True) Then
            Do Until objDB.EOF
                objTrack = New cTrackMasterRec
                objTrack.InitFromDatabase(objDB)
                ' A row with no resolvable track path is skipped, and MoveNext still runs for it.
                Dim szPath = objTrack.GetTrackPath(gblOptions.szAppPath)
                If Not String.IsNullOrEmpty(szPath) Then
                    ' A file that cannot be deserialized gives Nothing, and the row is ignored
                    ' without an error.
                    objTrans = cTransaction.Deserialize(szPath, False, Nothing)
                    If objTrans IsNot Nothing Then
                        ' Type and offset are checked again against the loaded transaction rather
                        ' than taken from the row. The position must also exist in that
                        ' transaction.
                        If objTrans.TrackType = eTrackType AndAlso objTrans.Offset = lOffset AndAlso objTrans.TransactionPosExists(iTransPos) Then
                            objFoundPos = New cTransaction.cGetPepperOrderJsonResult
                            objFoundPos.m_iPosLocation = objTrack.m_lLocation
                            objFoundPos.m_lBillNo = objTrack.m_lBillNo
                            objFoundPos.m_eTrackType = objTrack.m_Type
                            objFoundPos.m_lTrackOffset = objTrack.m_Offset
                            objFoundPos.m_iTransPos = iTransPos
                            objFoundPos.m_objTrans = objTrans
                            ' Cashed-off state is recorded here so the caller can tell a settled
                            ' position from an open one.
                            objFoundPos.m_bCashedOff = objTrans.TransactionCashedOff(iTransPos)
                            objFoundPos.m_bIsTraining = objTrack.m_bTraining
                            objFoundPos.m_bIsLocal = objTrack.m_bLocal
                            ' The lock test comes after the entry is built but before it is added.
                            ' A locked match is therefore never returned, and Exit Do leaves the
                            ' used-offsets map holding only the rows read so far.
                            If objTrack.m_iOnEcr > 0 Then
                                objRet.m_bError = True
                                objRet.m_szError = "Transaction In use on ECR " & objTrack.m_iOnEcr
                                Exit Do
                            End If
                            ' Refund transactions are rejected in the same way: the error is set,
                            ' the entry is dropped and scanning stops.
                            If objTrans.RefundFlags.IsRefund Then
                                objRet.m_bError = True
                                objRet.m_szError = "Cannot Interact With Refund Transactions"
                                Exit Do
                            End If
                            ' If more than one row matches, each one is added. The Found fields
                            ' below are overwritten each time, so they describe the last match.
                            objRet.m_arrFoundOrders.Add(objFoundPos)
                            objRet.m_eFoundType = objTrans.TrackType
                            objRet.m_lFoundOffset = objTrans.Offset
                            objRet.m_iFoundTransPOS = objFoundPos.m_iTransPos
                            objRet.m_iFoundLocation = objTrack.m_lLocation
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType._DebugTransactions, "GetOrders (postrans) Found Type: " & CInt(objTrans.TrackType) & " Offset: " & objTrans.Offset & " TransPos: " & objFoundPos.m_iTransPos & " Location: " & objTrack.m_lLocation & " BillNo: " & objTrack.m_lBillNo & " Local: " & objTrack.m_bLocal & " Training: " & objTrack.m_bTraining & " Engineer: " & objTrack.m_bEngineer & " CashedOff: " & objFoundPos.m_bCashedOff)
                        End If

                        ' The key is built from every loaded transaction, matched or not. For
                        ' example, type 2 at offset 15 gives "2:15". Only the first transaction
                        ' seen for a key is kept.
                        szKey = CInt(objTrans.TrackType) & ":" & objTrans.Offset
                        If Not objRet.m_arrUsedOffsets.ContainsKey(szKey) Then
                            objRet.m_arrUsedOffsets.Add(szKey, objTrans)
                        End If

                    End If
                End If
                objDB.MoveNext()
            Loop
        Else
            ' When the query cannot be opened, the found list stays empty and the database error
            ' text is both returned and logged.
            objRet.m_bError = True
            objRet.m_szError = "TrackMaster Database Error " & objDB.GetLastError.Description
            cLog.Log(gblOptions.szAppPath, cLog.eLogType._DebugTransactions, "TrackMaster Database Error " & objDB.GetLastError.Description)
        End If
        ' Close runs after both the success path and the failure path, including after an early
        ' Exit Do.
        objDB.Close()

        Return objRet
    End Function

    ''' <summary>
    ''' Lists every position that is not cashed off, for every matching tracked transaction. A type
    ''' of 0 means any type, and an offset of zero or less means any offset. Training is not
    ''' filtered, so training and live rows both appear. A locked row is flagged rather than treated
    ''' as an error. Found fields and used offsets are not filled in.
    ''' </summary>
    Private Function GetOrders(ByVal eTrackType As cTransaction.eTrackType, ByVal lOffset As Long) As cGetPepperOrdersResult
        Dim objRet As New cGetPepperOrdersResult
        Dim objDB As New cTrackingMaster
        Dim objTrack As cTrackMasterRec
        Dim objTrans As cTransaction
        Dim szTrainingSql As String
        Dim arrTrans As ArrayList

        szTrainingSql = "IsBackup=0"
        ' The enum is compared with 0 directly, so a caller passing 0 gets all track types.
        If eTrackType <> 0 Then szTrainingSql = szTrainingSql & " AND TrackType=" & eTrackType
        If lOffset > 0 Then
            szTrainingSql = szTrainingSql & " AND Offset=" & lOffset
        End If

        If objDB.Open("Select * From TrackingMaster Where " & szTrainingSql, True) Then
            Do Until objDB.EOF
                objTrack = New cTrackMasterRec
                objTrack.InitFromDatabase(objDB)
                ' Positions are read from the deserialized file rather than from the row, so a
                ' single row can produce several results.
                objTrans = cTransaction.Deserialize(objTrack.GetTrackPath(gblOptions.szAppPath), False, Nothing)
                If objTrans IsNot Nothing Then
                    arrTrans = objTrans.GetTransactions()
                    ' Each open position becomes its own entry, and all entries share the same
                    ' cTransaction instance. For example, a transaction with positions 1 and 2,
                    ' where 1 is cashed off, gives one entry with m_iTransPos 2.
                    For Each objTransItems As cTransactionItems In arrTrans
                        If Not objTransItems.CashedOff Then
                            Dim objFoundTrans As New cTransaction.cGetPepperOrderJsonResult
                            objFoundTrans.m_iPosLocation = objTrack.m_lLocation
                            objFoundTrans.m_lBillNo = objTrack.m_lBillNo
                            objFoundTrans.m_eTrackType = objTrack.m_Type
                            objFoundTrans.m_lTrackOffset = objTrack.m_Offset
                            objFoundTrans.m_iTransPos = objTransItems.TransPos
                            objFoundTrans.m_objTrans = objTrans
                            objFoundTrans.m_bIsTraining = objTrack.m_bTraining
                            objFoundTrans.m_bIsLocal = objTrack.m_bLocal
                            ' A row in use on an ECR is still returned, with m_bLocked set so the
                            ' caller can decide what to do.
                            If objTrack.m_iOnEcr > 0 Then objFoundTrans.m_bLocked = True
                            objRet.m_arrFoundOrders.Add(objFoundTrans)
                        End If
                    Next
                End If

                objDB.MoveNext()
            Loop
        Else
            objRet.m_bError = True
            objRet.m_szError = "TrackMaster Database Error " & objDB.GetLastError.Description
            cLog.Log(gblOptions.szAppPath, cLog.eLogType._DebugTransactions, "TrackMaster Database Error " & objDB.GetLastError.Description)
        End If
        objDB.Close()

        Return objRet
    End Function

    ''' <summary>
    ''' Finds position iTransPOS in the transaction identified by szTransGUID. The text is treated
    ''' either as a dashed GUID, matched against the TrackFileName column, or as a number, matched
    ''' against each loaded transaction's LongGUID. The result has the same shape and the same lock
    ''' and refund rules as the positional lookup, but it does not record cashed-off state.
    ''' </summary>
    Private Function GetOrdersFromTransGUID(ByVal szTransGUID As String, ByVal iTransPOS As Integer, ByVal bIsTraining As Boolean) As cGetPepperOrdersResult
        Dim objRet As New cGetPepperOrdersResult
        Dim objDB As New cTrackingMaster
        Dim objTrack As cTrackMasterRec
        Dim objTrans As cTransaction
        Dim objFoundPos As cTransaction.cGetPepperOrderJsonResult = Nothing
        Dim szKey As String
        Dim szTrainingSql As String
        Dim iTraining As Integer = 0
        Dim lGuid As Long = 0
        Dim bStringGuid As Boolean = False

        If bIsTraining Then iTraining = 1

        Try
            ' A dash selects the GUID form. The Guid constructor only validates the text, and a
            ' parse failure falls into the Catch block, which retries the text as a number. For
            ' example, "123456" has no dash and goes straight to StringToLong.
            If szTransGUID.IndexOf("-") > -1 Then
                Dim objGuid As New Guid(szTransGUID)
                bStringGuid = True
            Else
                lGuid = cUtilities.StringToLong(szTransGUID)
            End If
        Catch ex As Exception
            lGuid = cUtilities.StringToLong(szTransGUID)
        End Try


        ' For a string GUID, the match happens in the query itself, so only rows whose
        ' TrackFileName equals the text are loaded.
        If bStringGuid Then
            szTrainingSql = "IsBackup=0 AND Training=" & iTraining & " AND TrackFileName='" & szTransGUID & "'"
            If objDB.Open("Select * From TrackingMaster Where " & szTrainingSql, True) Then
                Do Until objDB.EOF
                    objTrack = New cTrackMasterRec
                    objTrack.InitFromDatabase(objDB)
                    objTrans = cTransaction.Deserialize(objTrack.GetTrackPath(gblOptions.szAppPath), False, Nothing)
                    If objTrans IsNot Nothing Then
                        ' No type or offset check is made here; the row already identifies the
                        ' transaction, so only the position must exist.
                        If objTrans.TransactionPosExists(iTransPOS) Then
                            objFoundPos = New cTransaction.cGetPepperOrderJsonResult
                            objFoundPos.m_iPosLocation = objTrack.m_lLocation
                            objFoundPos.m_lBillNo = objTrack.m_lBillNo
                            objFoundPos.m_eTrackType = objTrack.m_Type
                            objFoundPos.m_lTrackOffset = objTrack.m_Offset
                            objFoundPos.m_iTransPos = iTransPOS
                            objFoundPos.m_objTrans = objTrans
                            objFoundPos.m_bIsTraining = objTrack.m_bTraining
                            objFoundPos.m_bIsLocal = objTrack.m_bLocal
                            If objTrack.m_iOnEcr > 0 Then
                                objRet.m_bError = True
                                objRet.m_szError = "Transaction In use on ECR " & objTrack.m_iOnEcr
                                Exit Do
                            End If
                            If objTrans.RefundFlags.IsRefund Then
                                objRet.m_bError = True
                                objRet.m_szError = "Cannot Interact With Refund Transactions"
                                Exit Do
                            End If
                            objRet.m_arrFoundOrders.Add(objFoundPos)
                            objRet.m_eFoundType = objTrans.TrackType
                            objRet.m_lFoundOffset = objTrans.Offset
                            objRet.m_iFoundTransPOS = objFoundPos.m_iTransPos
                            objRet.m_iFoundLocation = objTrack.m_lLocation
                        End If

                        ' As in the positional lookup, every loaded transaction records its
                        ' "type:offset" key, keeping the first one seen.
                        szKey = CInt(objTrans.TrackType) & ":" & objTrans.Offset
                        If Not objRet.m_arrUsedOffsets.ContainsKey(szKey) Then
                            objRet.m_arrUsedOffsets.Add(szKey, objTrans)
                        End If
                    End If
                    objDB.MoveNext()
                Loop
            Else
                objRet.m_bError = True
                objRet.m_szError = "TrackMaster Database Error " & objDB.GetLastError.Description
                cLog.Log(gblOptions.szAppPath, cLog.eLogType._DebugTransactions, "TrackMaster Database Error " & objDB.GetLastError.Description)
            End If
            objDB.Close()
        ElseIf lGuid > 0 Then
            szTrainingSql = "IsBackup=0 AND Training=" & iTraining
            If objDB.Open("Select * From TrackingMaster Where " & szTrainingSql, True) Then

                Do Until objDB.EOF
                    objTrack = New cTrackMasterRec
                    objTrack.InitFromDatabase(objDB)
                    objTrans = cTransaction.Deserialize(objTrack.GetTrackPath(gblOptions.szAppPath), False, Nothing)
                    If objTrans IsNot Nothing Then
                        ' The numeric value must equal the transaction's LongGUID, and the
                        ' requested position must exist in it.
                        If objTrans.LongGUID = lGuid AndAlso objTrans.TransactionPosExists(iTransPOS) Then
                            objFoundPos = New cTransaction.cGetPepperOrderJsonResult
                            objFoundPos.m_iPosLocation = objTrack.m_lLocation
                            objFoundPos.m_lBillNo = objTrack.m_lBillNo
                            objFoundPos.m_eTrackType = objTrack.m_Type
                            objFoundPos.m_lTrackOffset = objTrack.m_Offset
                            objFoundPos.m_iTransPos = iTransPOS
                            objFoundPos.m_objTrans = objTrans
                            objFoundPos.m_bIsTraining = objTrack.m_bTraining
                            objFoundPos.m_bIsLocal = objTrack.m_bLocal
                            ' The lock and refund tests mirror the string-GUID branch: either one
                            ' ends the scan with the error set and the entry dropped.
                            If objTrack.m_iOnEcr > 0 Then
                                objRet.m_bError = True
                                objRet.m_szError = "Transaction In use on ECR " & objTrack.m_iOnEcr
                                Exit Do
                            End If
                            If objTrans.RefundFlags.IsRefund Then
                                objRet.m_bError = True
                                objRet.m_szError = "Cannot Interact With Refund Transactions"
                                Exit Do
                            End If
                            objRet.m_arrFoundOrders.Add(objFoundPos)
                            objRet.m_eFoundType = objTrans.TrackType
                            objRet.m_lFoundOffset = objTrans.Offset
                            objRet.m_iFoundTransPOS = objFoundPos.m_iTransPos
                            objRet.m_iFoundLocation = objTrack.m_lLocation
                        End If

                        szKey = CInt(objTrans.TrackType) & ":" & objTrans.Offset
                        If Not objRet.m_arrUsedOffsets.ContainsKey(szKey) Then
                            objRet.m_arrUsedOffsets.Add(szKey, objTrans)
                        End If
                    End If
                    objDB.MoveNext()
                Loop
            Else
                objRet.m_bError = True
                objRet.m_szError = "TrackMaster Database Error " & objDB.GetLastError.Description
                cLog.Log(gblOptions.szAppPath, cLog.eLogType._DebugTransactions, "TrackMaster Database Error " & objDB.GetLastError.Description)
            End If
            objDB.Close()
        Else
            ' Reached when the text is not a valid dashed GUID and its numeric value is zero or
            ' less. The database is not touched, and the error is returned and logged.
            objRet.m_bError = True
            objRet.m_szError = "Invalid Transaction Guid: " & szTransGUID
            cLog.Log(gblOptions.szAppPath, cLog.eLogType._DebugTransactions, objRet.m_szError)
        End If

        Return objRet
    End Function


    ''' <summary>
    ''' Fills in the missing values of an incoming order line before use. A price level of 0 takes
    ''' the ECR default, falling back to 1 if that default is also 0. A quantity of 0 becomes 1.
    ''' Stock quantity is derived only when it is 0.
    ''' </summary>
    Private Sub SetPepperItemDefaults(ByRef objPosLinkItem As cPosLinkOrder.cPosLinkOrderItem, ByVal objEcr As EposDatabase.cECRRec)
        If objPosLinkItem.m_iPriceLevel = 0 Then objPosLinkItem.m_iPriceLevel = objEcr.DefaultPriceLevel
        If objPosLinkItem.m_iQuantity = 0 Then objPosLinkItem.m_iQuantity = 1
        ' This second test only fires when the ECR default price level was itself 0, so level 0
        ' never survives.
        If objPosLinkItem.m_iPriceLevel = 0 Then objPosLinkItem.m_iPriceLevel = 1

        ' For a PLU line with a modifier, stock quantity is quantity times the modifier factor.
        ' For example, quantity 2 with factor 0.5 gives 1.0. An unknown modifier leaves it at 0
        ' for the fallback below.
        If objPosLinkItem.m_eLineType = cTransItem.eLineTypes._Plu AndAlso objPosLinkItem.m_dStockQty = 0 Then
            If objPosLinkItem.m_iModiferNo > 0 Then
                Dim objModifier As cModifiersRec = (New cModifiers).FindCache(objPosLinkItem.m_iModiferNo)
                If objModifier IsNot Nothing Then
                    objPosLinkItem.m_dStockQty = objPosLinkItem.m_iQuantity * objModifier.Factor
                End If
            End If
        End If

        ' Otherwise stock quantity equals quantity, for example 3 gives 3. A negative quantity is
        ' not changed above and does not pass this test, so its stock quantity keeps any value
        ' derived from the modifier, or 0.
        If objPosLinkItem.m_dStockQty = 0 AndAlso objPosLinkItem.m_iQuantity > 0 Then
            objPosLinkItem.m_dStockQty = objPosLinkItem.m_iQuantity
        End If
    End Sub


    ''' <summary>
    ''' Switches the clerk to the one named on the order line when that line carries a positive
    ''' clerk ID that differs from the current one. objClerk is read before any lookup, so it must
    ''' already be set. An ID of 0, or the current clerk's ID, leaves the clerk unchanged.
    ''' </summary>
    Private Sub InitClerk(ByVal szAppPath As String, ByVal eLogId As cLog.eLogType, ByVal objPosLinkItem As cPosLinkOrderItem, ByRef objClerk As cClerkRec, ByRef objThisEcr As cECRRec)
        If objPosLinkItem.m_lClerkId > 0 AndAlso objClerk.ClerkID <> objPosLinkItem.m_lClerkId Then
            Dim objReloadClerk As cClerkRec = (New cClerk).FindCache(objPosLinkItem.m_lClerkId)
            If objReloadClerk IsNot Nothing Then
                cLog.Log(szAppPath, eLogId, "AddJSONItemsToTransaction Swapping Clerk From " & objClerk.ClerkID & " To " & objPosLinkItem.m_lClerkId)
                ' The caller's clerk is replaced by a copy of the looked-up clerk. An unknown ID
                ' keeps the current clerk and is only logged.
                objClerk = DirectCast(objReloadClerk.Clone, cClerkRec)
            Else
                cLog.Log(szAppPath, eLogId, "AddJSONItemsToTransaction Clerk Not Found " & objPosLinkItem.m_lClerkId)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies the line's held flag onto the existing transaction line with the same Pepper line
    ''' key, and onto every condiment under that line. One edit is counted per line changed, however
    ''' many condiments follow it. For example, a change from not held to held adds 1 to
    ''' m_iItemEdits.
    ''' </summary>
    Private Sub CheckItemChanges(ByVal objTrans As cTransaction, ByVal objPosLinkItem As cPosLinkOrderItem, ByRef objRet As cAddJSONItemsToTransactionResult)
        If objPosLinkItem IsNot Nothing Then
            Dim objTransItem As cTransItem = objTrans.GetItemFromPepperLineKey(objPosLinkItem.m_szLineKey)

            ' Lines that are unknown, or already have SentToKPKV set, are left unchanged and are
            ' not counted as edits.
            If objTransItem IsNot Nothing AndAlso Not objTransItem.SentToKPKV Then
                If objTransItem.ItemHeld <> objPosLinkItem.m_bItemHeld Then
                    objTransItem.ItemHeld = objPosLinkItem.m_bItemHeld
                    objRet.m_iItemEdits += 1
                    Dim arrCondiments As ArrayList = objTrans.GetCondimentsFromLineKey(objTransItem.LineKey)
                    If arrCondiments IsNot Nothing Then
                        For Each objCondiment As cTransItem In arrCondiments
                            objCondiment.ItemHeld = objPosLinkItem.m_bItemHeld
                        Next
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks an order without changing the transaction, adding one error per failing line to
    ''' objRet so that every problem is reported together. Most rules apply only to lines whose key
    ''' is not in arrExistingKeys, meaning new lines. Vouchers are checked whatever their key, and
    ''' any line type not listed below passes without a check.
    ''' </summary>
    Private Sub ValidateOrderProc(ByRef objTrans As cTransaction, ByRef objRet As cAddJSONItemsToTransactionResult, ByRef objOrder As cPosLinkOrder, ByVal szAppPath As String, ByRef objUseClerk As cClerkRec, ByVal objUseEcr As cECRRec, ByVal arrExistingKeys As Hashtable, ByVal eLogid As cLog.eLogType, ByVal bPepperOrder As Boolean)
        ' The lookup objects are created once and reused for every FindCache call in the loop.
        Dim objPlu As New cPlu
        Dim objMedias As New cMedia
        Dim objAdjustments As New cAdjustments

        If objOrder IsNot Nothing Then
            If objOrder.m_arrItems IsNot Nothing AndAlso objOrder.m_arrItems.Length > 0 Then
                For Each objItem As cPosLinkOrderItem In objOrder.m_arrItems
                    Select Case objItem.m_eLineType
                        ' A new loyalty line is an error when the transaction already has a line
                        ' for that order ID. The message gives the existing line's key, so the
                        ' caller can resend with the right one. Nothing is reported when no such
                        ' line exists.
                        Case cTransItem.eLineTypes._AddLoyalty
                            If Not arrExistingKeys.ContainsKey(objItem.m_szLineKey) Then
                                Dim objTransItem As cTransItem = objTrans.GetItemFromOrderID(objItem.OrderID)
                                If objTransItem IsNot Nothing Then
                                    objRet.AddError(szAppPath, eLogid, objItem.m_szLineKey, "LoyaltyCustomer", "Incorrect LinkKey For Order " & objItem.OrderID & " Should Be: " & objTransItem.PepperLineKey)
                                End If
                            End If
                        ' Spend-limit lines are matched by line type rather than by order ID, so
                        ' any existing spend-limit line makes a new key an error.
                        Case cTransItem.eLineTypes._TrackSpendLimit
                            If Not arrExistingKeys.ContainsKey(objItem.m_szLineKey) Then
                                Dim objTransItem As cTransItem = objTrans.GetLineItem(cTransItem.eLineTypes._TrackSpendLimit)
                                If objTransItem IsNot Nothing Then
                                    objRet.AddError(szAppPath, eLogid, objItem.m_szLineKey, "TrackSpendLimit", "Incorrect LinkKey For LineKey " & objItem.m_szLineKey & " Should Be: " & objTransItem.PepperLineKey)
                                End If
                            End If
                        Case cTransItem.eLineTypes._TableServiceBill
                            If Not arrExistingKeys.ContainsKey(objItem.m_szLineKey) Then
                                Dim objTransItem As cTransItem = objTrans.GetItemFromOrderID(objItem.OrderID)
                                If objTransItem IsNot Nothing Then
                                    objRet.AddError(szAppPath, eLogid, objItem.m_szLineKey, "TableCode", "Incorrect LinkKey For Order " & objItem.OrderID & " Should Be: " & objTransItem.PepperLineKey)
                                End If
                            End If
                        Case cTransItem.eLineTypes._PawsPointsCustomer
                            If Not arrExistingKeys.ContainsKey(objItem.m_szLineKey) Then
                                Dim objTransItem As cTransItem = objTrans.GetItemFromOrderID(objItem.OrderID)
                                If objTransItem IsNot Nothing Then
                                    objRet.AddError(szAppPath, eLogid, objItem.m_szLineKey, "5LoyaltyCustomer", "Incorrect LinkKey For Order " & objItem.OrderID & " Should Be: " & objTransItem.PepperLineKey)
                                End If
                            End If
                        ' Deleted lines and lines flagged as other items are not checked against
                        ' the PLU cache.
                        Case cTransItem.eLineTypes._Plu
                            If Not arrExistingKeys.ContainsKey(objItem.m_szLineKey) AndAlso Not objItem.m_bDeleted AndAlso Not objItem.m_bIsOtherItem AndAlso objPlu.FindCache(objItem.m_lOffset) Is Nothing Then
                                objRet.AddError(szAppPath, eLogid, objItem.m_szLineKey, "Plu", "Plu " & objItem.m_lOffset & " Not Found")
                            End If
                            ' Condiments are checked even when their parent line already exists.
                            ' For example, an existing parent with a new condiment at offset 999
                            ' that is not in the cache gives "Plu 999 Not Found" under the
                            ' condiment's key.
                            If objItem.m_arrCondiments IsNot Nothing AndAlso objItem.m_arrCondiments.Length > 0 Then
                                For Each objCondimentItem As cPosLinkOrderItem In objItem.m_arrCondiments
                                    If Not arrExistingKeys.ContainsKey(objCondimentItem.m_szLineKey) AndAlso Not objCondimentItem.m_bDeleted AndAlso Not objCondimentItem.m_bIsOtherItem AndAlso objPlu.FindCache(objCondimentItem.m_lOffset) Is Nothing Then
                                        objRet.AddError(szAppPath, eLogid, objCondimentItem.m_szLineKey, "Plu", "Plu " & objCondimentItem.m_lOffset & " Not Found")
                                    End If
                                Next
                            End If
                        ' Media and POP media lines are both checked against the same media cache
                        ' and reported under the same category.
                        Case cTransItem.eLineTypes._Media
                            If Not arrExistingKeys.ContainsKey(objItem.m_szLineKey) AndAlso Not objItem.m_bDeleted AndAlso objMedias.FindCache(objItem.m_lOffset) Is Nothing Then
                                objRet.AddError(szAppPath, eLogid, objItem.m_szLineKey, "Medias", "Media " & objItem.m_lOffset & " Not Found")
                            End If
                        Case cTransItem.eLineTypes._POPMedia
                            If Not arrExistingKeys.ContainsKey(objItem.m_szLineKey) AndAlso Not objItem.m_bDeleted AndAlso objMedias.FindCache(objItem.m_lOffset) Is Nothing Then
                                objRet.AddError(szAppPath, eLogid, objItem.m_szLineKey, "Medias", "Media " & objItem.m_lOffset & " Not Found")
                            End If
                        ' Pepper orders skip the adjustment lookup by default. An explicit direct
                        ' flag overrides that either way: a direct discount is never looked up,
                        ' and a non-direct one always is. For example, a Pepper order with the
                        ' flag specified and no direct discount is still checked.
                        Case cTransItem.eLineTypes._Adjustment
                            If Not arrExistingKeys.ContainsKey(objItem.m_szLineKey) AndAlso Not objItem.m_bDeleted Then
                                Dim bCheckAdjustment As Boolean = True
                                If bPepperOrder Then bCheckAdjustment = False
                                If objItem.m_bDirectSpecified Then
                                    bCheckAdjustment = Not objItem.m_bDirectDiscount
                                End If
                                If bCheckAdjustment AndAlso objAdjustments.FindCache(objItem.m_lOffset) Is Nothing Then
                                    objRet.AddError(szAppPath, eLogid, objItem.m_szLineKey, "Adjustments", "Adjustment " & objItem.m_lOffset & " Not Found")
                                End If
                            End If
                    End Select
                Next
            End If
            ' Both voucher rules are tested independently, so one voucher can produce two errors.
            ' Entries that are Nothing are skipped.
            If objOrder.m_arrVoucherItems IsNot Nothing AndAlso objOrder.m_arrVoucherItems.Length > 0 Then
                For Each objItem As cPosLinkVoucherItem In objOrder.m_arrVoucherItems
                    If objItem IsNot Nothing Then
                        If objItem.m_iVoucherSystem < 1 Then
                            objRet.AddError(szAppPath, eLogid, objItem.m_szLineKey, "VOUCHERS", "Voucher System Not Specified")
                        End If
                        ' Nothing and an empty code give the same message. They are tested
                        ' separately because reading Length on Nothing would throw.
                        If objItem.m_szVoucherCode Is Nothing Then
                            objRet.AddError(szAppPath, eLogid, objItem.m_szLineKey, "VOUCHERS", "Voucher Code Not Specified")
                        ElseIf objItem.m_szVoucherCode.Length < 1 Then
                            objRet.AddError(szAppPath, eLogid, objItem.m_szLineKey, "VOUCHERS", "Voucher Code Not Specified")
                        End If
                    End If
                Next
            End If
        End If
    End Sub

End Class
