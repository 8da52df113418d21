' Event handlers and a file-writing helper for the engine. After a stock-link update, a master
' terminal with an OrderGenie URL runs a one-time export if any price or offer program changed. A
' link-server transaction result is applied to a stored track: the track is loaded, the payment is
' tendered and finalised, and the result goes back through the event args. When the result leaves
' the transaction incomplete, the track is rewritten with a verified write. Both result paths
' depend on the shared terminal settings in gblOptions.cThisECR.
Imports EposDatabase
Imports EposDatabase.cGlobalFlags
Imports EposDatabase.cGlobalSettings
Imports EposComms
Imports EposComms.cOutBatch
Imports EposComms.cTransactionAdd
Imports EposComms.cTransactionListOrder
Imports EposComms.cGetModifiers
Imports EposComms.cServiceRequest
Imports EposComms.cSuspend
Imports CustomControl.CustomJournal
Imports EposComms.cFileTagRequest
Imports EposComms.cServiceType
Imports System.Threading
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports PosLink.Classes
Imports System.Security.Policy
Imports System.Data.SqlClient
Imports PayPoint.PayPointData
Imports System.Xml.Serialization
Imports System.Web
Imports System.IO
Imports System.Web.Script.Serialization
Imports EposDatabase.PropertyReports
Imports PayPoint.PayPointData.cPPData
Imports PayPoint.PayPointData.cPurchasePickup
Imports PayPoint.PayPointData.cWithdrawal
Imports EposComms.LabFE
Imports PosLink.PepperRequests
Imports EposDatabase.cGlobalSettings.cCurrencySettings
Imports EposRegister
Imports Newtonsoft.Json


Imports PosLink.Classes.JustEat
Imports System.Net.Http


Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Global Variables"


#End Region

#Region "cEposEngine Events"

    ''' <summary>
    ''' Decides whether a finished update should be pushed to OrderGenie. Nothing happens when the
    ''' program table is Nothing, when this terminal is not the master, or when the OrderGenie URL
    ''' is empty.
    ''' </summary>
    Private Sub HandleOrderGenieSend(arrGotPrograms As Hashtable, bMasterTerminal As Boolean)
        If Not arrGotPrograms Is Nothing Then

            If bMasterTerminal Then
                If CType((New cInterfaces).GetInterFace(cInterfaces.eInterfaceType.OrderGenie), cInterfaces.cOrderGenie).URL.Length > 0 Then

                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.ORDERGENIE, "IN Update Complete")
                    Dim sendUpadte As Boolean = False

                    Dim oEntry As DictionaryEntry

                    ' Any key that matches one of the price, offer or product options sets the
                    ' flag, and other keys are ignored. However many keys match, the export runs
                    ' at most once. Each key must convert with CInt, or the loop throws.
                    For Each oEntry In arrGotPrograms
                        Select Case CInt(oEntry.Key)
                            Case cProgramItems.enumProgramOptions.ProductUpdated, cProgramItems.enumProgramOptions.SchedulePrices, cProgramItems.enumProgramOptions.SchedulePricesAuto, cProgramItems.enumProgramOptions.SchedulePricesCheck
                                'For Key & Stock Price Update
                                sendUpadte = True

                            Case cProgramItems.enumProgramOptions.AutoFillOffers
                                sendUpadte = True
                            Case cProgramItems.enumProgramOptions.AutoFillPriceMix
                                sendUpadte = True
                            Case cProgramItems.enumProgramOptions.AutoFillPriceOffers
                                sendUpadte = True
                            Case cProgramItems.enumProgramOptions.PriceOffers
                                sendUpadte = True
                            Case cProgramItems.enumProgramOptions.DeletePriceOffers
                                sendUpadte = True
                            Case cProgramItems.enumProgramOptions.DeletePriceBarcodes
                                sendUpadte = True
                            Case cProgramItems.enumProgramOptions.DeletePriceMix
                                sendUpadte = True
                        End Select
                    Next

                    If sendUpadte Then
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ORDERGENIE, "Got Update Type Start Process")
                        ' The export only starts after the whole table has been scanned. For
                        ' example, a table holding both AutoFillOffers and PriceOffers still
                        ' produces a single DoExport call.
                        Dim export As New global.PosLink.Classes.OrderGenie.cOrderGenieExport()
                        export.DoExport(True, True) 'Run one time upadets

                    End If


                End If


            End If
        End If
    End Sub


    ''' <summary>
    ''' Passes this terminal's master flag, so only the master terminal can start the OrderGenie
    ''' export.
    ''' </summary>
    Private Sub m_objGetStockLinkUpdates_OnUpdateComplete(sender As Object, arrGotPrograms As Collections.Hashtable) Handles m_objGetStockLinkUpdates.OnUpdateComplete

        HandleOrderGenieSend(arrGotPrograms, gblOptions.cThisECR.IsMaster)
    End Sub

    ''' <summary>
    ''' Applies a link-server payment result to its stored transaction. It reads the track record,
    ''' tenders the amount, finalises the transaction and returns the receipt text and completion
    ''' state through e. The sender must be a cBillManager, because DirectCast throws for any other
    ''' type.
    ''' </summary>
    Private Sub m_objILinkServer_OnTransactionResult(sender As Object, e As PatTransactionResult) Handles m_objILinkServer.OnTransactionResult
        Dim oKeyEvent As New PosLinkKeyEventArgs
        Dim objBillManager As cBillManager = DirectCast(sender, cBillManager)

        ' Logged before the ReturnValue test, so results that are later ignored still leave a
        ' trace.
        cLog.Log(e.AppPath, e.LogId, "ProcessPaySenseBillResult TID: " & e.TerminalId & " Val: " & e.TotalAmount)

        ' All the work below runs only for a successful result. A failed result does nothing
        ' beyond the log line above.
        If e.ReturnValue Then
            Dim o_objTrackMaster As New cTrackingMaster
            Dim o_objTrackMasterRec As cTrackMasterRec = Nothing
            Dim sz_errMsg As String
            Dim o_objTrans As cTransaction

            Dim objCurrencySettings As cGlobalSettings.cCurrencySettings = New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.CurrencySettings)

            Dim szAndWhere As String = " AND IsBackup=0 And Training=0 AND Engineer=0 AND SaleSuspend=0"
            ' Picks the one live track matching the result's offset and track type. Backup,
            ' training, engineer and suspended records are excluded. For example, Offset=42 and
            ' TrackType=1 give "... Where Offset=42 AND TrackType=1 AND IsBackup=0 ..." ordered by
            ' Offset, and only the first row is read.
            If o_objTrackMaster.Open("Select * From " & o_objTrackMaster.TableName & " Where Offset=" & e.TrackOffset & " AND TrackType=" & e.TrackType & szAndWhere & " Order By Offset", False) Then
                If Not o_objTrackMaster.EOF Then
                    'Got Track Record So Lets De-Serialize The File
                    o_objTrackMasterRec = New cTrackMasterRec
                    o_objTrackMasterRec.InitFromDatabase(o_objTrackMaster)
                    sz_errMsg = ""
                    ' The transaction comes from the track file on disk, not from the database
                    ' row. On failure sz_errMsg carries the reason, which is logged in the Else
                    ' branch further down.
                    o_objTrans = cTransaction.Deserialize(o_objTrackMasterRec.GetTrackPath(e.AppPath), False, sz_errMsg)

                    If Not o_objTrans Is Nothing Then

                        ' The clerk is resolved once and stored on e. Every later add, subtotal
                        ' and finalise call uses that clerk.
                        e.ClerkRecord = objBillManager.GetClerkForTrans(o_objTrans, o_objTrackMasterRec, e.LogId)


                        cLog.Log(e.AppPath, e.LogId, "ProcessPaySenseBillResult BILLRESULT On Ecr: " & o_objTrackMasterRec.m_iOnEcr & " On EFTLockedByECR: " & o_objTrackMasterRec.m_iEFTLockedByECR & " BillNo: " & o_objTrackMasterRec.m_lBillNo & " Desc: " & o_objTrans.TrackDescription)

                        ' An unlocked track is only logged as a warning. Processing carries on as
                        ' if it were locked.
                        If o_objTrackMasterRec.m_iEFTLockedByECR <= 0 Then
                            cLog.Log(e.AppPath, e.LogId, "ProcessPaySenseBillResult *** WARNING TRACK NOT LOCKED THEY COULD HAVE EFT UNLOCKED !! ***")
                        End If

                        ' Read before any lines are added. The same location is then passed to the
                        ' cashback, tender and finalise calls, so they all record one location.
                        Dim lLastEcrLocation As Long = o_objTrans.GetLastEcrLocationUsed(gblOptions.cThisECR)

                        'CHECK TRANS POS !!
                        o_objTrans.TransactionPos = e.TransPos
                        ' The receipt decision is made before tendering. Its ReceiptNo and
                        ' ReceiptOn values are passed to ProcessMediaFinal later.
                        Dim receiptResult As cBillManager.BillManagerReceiptOption = cBillManager.GetReceiptStatus(e.AppPath, o_objTrans, e.ReceiptAlwaysOn, RecieptOn, e.BillManagerPrinterNo)
                        ' A zero total skips tendering entirely. The track may still be stored by
                        ' the incomplete-transaction check further down.
                        If e.TotalAmount <> 0 Then


                            'WE NEED TO HANDLE EFT RESULT
                            'Add Pickup Marker
                            Dim objMedia As New cMedia
                            ' The pickup marker is added before any tender lines, so it precedes
                            ' the payment in the transaction.
                            o_objTrans.AddTrackPickupMarker(Nothing, objCurrencySettings.CurrencySymbol, e.ClerkRecord, gblOptions.cThisECR, Nothing, Nothing, "")

                            Dim objMediaRec As cMediaRec = Nothing
                            Dim objMediaRec_Indx As cMediaRec = Nothing

                            cLog.Log(e.AppPath, e.LogId, " ProcessPaySenseBillResult IsCash: " & e.IsCash & " Amt: " & e.TotalAmount & " Cashbk: " & e.CashBack & " Grat: " & e.Gratuity)

                            ' Media choice: cash results use the terminal's configured cash media
                            ' and card results use its EFT media. If that number is not in the
                            ' media cache, the first cached media of the matching type is taken.
                            ' Hashtable order is not defined, so when several qualify the one
                            ' chosen is not predictable.
                            If e.IsCash Then
                                objMediaRec = objMedia.FindCache(gblOptions.cThisECR.BillManagerCashMediaNo)
                                If objMediaRec Is Nothing Then
                                    Dim tbl As Hashtable = objMedia.GetCache
                                    If Not tbl Is Nothing Then
                                        Dim indx As DictionaryEntry
                                        For Each indx In tbl
                                            objMediaRec_Indx = DirectCast(indx.Value, cMediaRec)
                                            If objMediaRec_Indx.MediaType = cMediaRec.eNumMediaTypes.Cash Then
                                                objMediaRec = objMediaRec_Indx
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                            Else
                                objMediaRec = objMedia.FindCache(gblOptions.cThisECR.BillManagerEFTMediaNo)
                                If objMediaRec Is Nothing Then
                                    Dim tbl As Hashtable = objMedia.GetCache
                                    If Not tbl Is Nothing Then
                                        Dim indx As DictionaryEntry
                                        For Each indx In tbl
                                            objMediaRec_Indx = DirectCast(indx.Value, cMediaRec)
                                            If objMediaRec_Indx.MediaType = cMediaRec.eNumMediaTypes.Card Then
                                                objMediaRec = objMediaRec_Indx
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                            ' With no usable media, no tender is added. The transaction then falls
                            ' through to the store path, provided it is not marked complete.
                            If Not objMediaRec Is Nothing Then

                                'Do Sub  IF NEEDED

                                If Not o_objTrans.DoneSubTotal Then
                                    cLog.Log(e.AppPath, e.LogId, "PrepareSubTotal In ProcessPaySenseCloudBillResult")
                                    'THIS SHOULD REMOVE TIPS LINE PROPERLY !!
                                    o_objTrans.RemoveSubTotalAdjustmentLines(e.AppPath, e.LogId, Nothing, objCurrencySettings.CurrencySymbolFormatted, e.ClerkRecord, gblOptions.cThisECR, Nothing, Nothing, Nothing, Nothing, False, 0)
                                    PrepareSubTotal(Nothing, e.AppPath, False, o_objTrans, e.ClerkRecord, Nothing, Nothing, Nothing, Nothing, gblOptions.cThisECR, oKeyEvent, True, False, True, True, e.LogId)

                                End If


                                ' Cashback is posted to the media from the global CashBackMediaNo
                                ' option. The tender media is passed alongside it.
                                If e.CashBack <> 0 Then 'If cashback given then need to refresh trans
                                    o_objTrans.AddEFTCashBack(Nothing, objCurrencySettings.CurrencySymbol, e.CashBack, e.ClerkRecord, gblOptions.cThisECR, Nothing, Nothing, Nothing, Nothing, cGlobalOptions.GetOption.CashBackMediaNo, 0, "", objMediaRec, 0, 0, cGlobalFlags.GetOption(eFlagOptions.RemoveNewLine), 0, "", lLastEcrLocation, cTransItem.eAddSource.EftPos, False, objCurrencySettings.BaseCurrency)
                                End If

                                If e.Gratuity <> 0 Then  'If Gratuity given then need to refresh trans
                                    'tips were given
                                    o_objTrans.AddEFTGratuity(Nothing, objCurrencySettings.CurrencySymbol, e.Gratuity, e.ClerkRecord, gblOptions.cThisECR, Nothing, Nothing, Nothing, Nothing, cTransItem.eAddSource.EftPos, e.TransRef)
                                End If


                                ' A card-type mapping can redirect the payment to a different
                                ' media and supply a guest name. The guest name is written on the
                                ' tender line whether or not a swap happens.
                                Dim lSwapMedia As Long = 0
                                Dim szGuestName As String = ""

                                'WE NEED TO CHECK SWAP CARD HERE 
                                'In case result is ok but we do want to use another card !!

                                Dim cardresult As cEFTCardMappings.CheckSwapMediaResult = New cEFTCardMappings().CheckSwapMedia(e.AppPath, e.CardType, e.LogId)

                                Dim objMediaRecSwap As cMediaRec = Nothing
                                'If we get a val back then lSwapMedia must be valid

                                With cardresult
                                    lSwapMedia = .m_lSwapMedia
                                    szGuestName = .m_szGuestName
                                End With

                                ' A swap number that is not in the cache is only logged.
                                ' objMediaRecSwap stays Nothing, so the normal media is used
                                ' instead.
                                If lSwapMedia > 0 Then
                                    cLog.Log(e.AppPath, e.LogId, "Swap Media is: " & lSwapMedia)
                                    objMediaRecSwap = objMedia.FindCache(lSwapMedia)
                                    If objMediaRecSwap Is Nothing Then
                                        cLog.Log(e.AppPath, e.LogId, "Swap Media Not Found")
                                    End If

                                End If
                                'MEDIA TO USE IS ... objMediaRecSwap

                                Dim objTransItemTender As cTransItem = Nothing
                                ' The tender covers the total plus cashback plus gratuity, rounded
                                ' to pennies. For example, 10.00 + 5.00 + 1.50 gives 16.50. The
                                ' rounding removes float noise such as 16.499999999.
                                Dim valPayed As Double = e.TotalAmount + e.CashBack + e.Gratuity

                                Dim szresultMessage As String = ""
                                valPayed = Math.Round(valPayed, 2)
                                Dim result As cProcessMediaFinalResult

                                Dim bTopupBarFirst As Integer  'NOT NEEDED HERE NOT A TOPUP
                                Dim bTopupBarSecond As Integer 'NOT NEEDED HERE
                                Dim lRechargeValue As Integer   'NOT NEEDED HERE as not a topup
                                ' Top-up handling runs with the media that is about to be
                                ' tendered, and only then is the tender line added. The two
                                ' branches differ only in which media they pass.
                                If objMediaRecSwap Is Nothing Then
                                    'USE SERVICE CARD MEDIA
                                    HandleTopUpServices(gblOptions.cThisECR, Nothing, o_objTrans, False, bTopupBarFirst, bTopupBarSecond, lRechargeValue, True, objMediaRec, e.ClerkRecord, oKeyEvent, Nothing, True, Nothing, Nothing, Nothing)

                                    objTransItemTender = o_objTrans.AddMedia(Nothing, objCurrencySettings.CurrencySymbol, objMediaRec, valPayed, e.ClerkRecord, gblOptions.cThisECR, Nothing, Nothing, Nothing, -1, "", 0, Nothing, Nothing, szGuestName, 0, "", "", "", 0, 0, 0, 0, e.TransRef, 1, False, lLastEcrLocation, 0, cTransItem.eAddSource.EftPos, "", "", 0, "", 0, 0, Nothing, e.AuthCode, objCurrencySettings.BaseCurrency, Nothing, "", "", "", Nothing, "", "", "", 0, "")

                                Else
                                    HandleTopUpServices(gblOptions.cThisECR, Nothing, o_objTrans, False, bTopupBarFirst, bTopupBarSecond, lRechargeValue, True, objMediaRecSwap, e.ClerkRecord, oKeyEvent, Nothing, True, Nothing, Nothing, Nothing)
                                    'USE SWAP MEDIA
                                    objTransItemTender = o_objTrans.AddMedia(Nothing, objCurrencySettings.CurrencySymbol, objMediaRecSwap, valPayed, e.ClerkRecord, gblOptions.cThisECR, Nothing, Nothing, Nothing, -1, "", 0, Nothing, Nothing, szGuestName, 0, "", "", "", 0, 0, 0, 0, e.TransRef, 1, False, lLastEcrLocation, 0, cTransItem.eAddSource.EftPos, "", "", 0, "", 0, 0, Nothing, e.AuthCode, objCurrencySettings.BaseCurrency, Nothing, "", "", "", Nothing, "", "", "", 0, "")
                                End If

                                'Checks Topups - Display Service Charge - I Have A C/F etc

                                'NEED TO PASS MEDIA expected = CARD ONLY
                                'NOT HANDLING TOPUP CARDS HERE

                                'HERE WE DO THE PROMPT FOR Refering to tendered value to topup cards (if many on field)
                                CheckTopupStage2(gblOptions.cThisECR, Nothing, o_objTrans, objTransItemTender, objMediaRec, e.ClerkRecord, oKeyEvent, New Decimal(valPayed), Nothing, True, Nothing, Nothing, Nothing, Nothing)


                                ' Builds a summary of the track and the tender line. It is used
                                ' only in the final completion log message.
                                szresultMessage = szresultMessage & " " & o_objTrans.TrackDescription
                                If objTransItemTender Is Nothing Then
                                    'NO TENDER
                                Else
                                    szresultMessage = szresultMessage & " Media: " & objTransItemTender.Offset & " - " & objTransItemTender.Description & " Val: " & objTransItemTender.TotalValue

                                End If
                                ' The tab notifications object is passed to ProcessMediaFinal
                                ' below.
                                Dim objTabNotifications As cTabNotifications = TabNotifications


                                If Not objMediaRecSwap Is Nothing Then
                                    cLog.Log(e.AppPath, e.LogId, "ProcessPaySenseBillResult Using Swap Media: " & objMediaRecSwap.m_lMediaNo & " " & objMediaRecSwap.Description)

                                    ' Finalising uses the same media as the tender line, the
                                    ' receipt number and flag from the earlier receipt decision,
                                    ' and the EFT add source.
                                    result = ProcessMediaFinal(gblOptions.cThisECR, e.AppPath, Nothing, o_objTrans, objMediaRecSwap, False, -1, objTransItemTender, True, e.ClerkRecord, 0, receiptResult.ReceiptNo, Nothing, False, False, oKeyEvent, Nothing, True, False, Nothing, lLastEcrLocation, cTransItem.eAddSource.EftPos, Nothing, Nothing, Nothing, False, False, receiptResult.ReceiptOn, objTabNotifications, True, cStockNetConnection.enumOrderType.eUnknown, e.PrinterType, cPepperRequests.ePrintOption.eNone)
                                Else
                                    cLog.Log(e.AppPath, e.LogId, "ProcessPaySenseBillResult Using Card Media: " & objMediaRec.m_lMediaNo & " " & objMediaRec.Description)
                                    result = ProcessMediaFinal(gblOptions.cThisECR, e.AppPath, Nothing, o_objTrans, objMediaRec, False, -1, objTransItemTender, True, e.ClerkRecord, 0, receiptResult.ReceiptNo, Nothing, False, False, oKeyEvent, Nothing, True, False, Nothing, lLastEcrLocation, cTransItem.eAddSource.EftPos, Nothing, Nothing, Nothing, False, False, receiptResult.ReceiptOn, objTabNotifications, True, cStockNetConnection.enumOrderType.eUnknown, e.PrinterType, cPepperRequests.ePrintOption.eNone)
                                End If
                                'get receipt !!!
                                e.ReceiptText = result.m_szReceiptText

                                ' A non-zero return code is only logged. The completion check and
                                ' the possible store still run afterwards.
                                If result.m_iRetCode <> 0 Then
                                    cLog.Log(e.AppPath, e.LogId, " **** WARNING  ProcessMediaFinal Returned: " & result.m_iRetCode & " " & result.m_szText & " ****")
                                Else
                                    cLog.Log(e.AppPath, e.LogId, " ProcessPaySenseBillResult ProcessMediaFinal Returned OK")
                                End If

                                ' The message written here and TransactionComplete both depend on
                                ' o_objTrans, and e.TransactionComplete controls whether the track
                                ' is stored below.
                                If Not o_objTrans Is Nothing Then
                                    cLog.Log(e.AppPath, e.LogId, " **** TRANS NOT YET FINAL ****" & szresultMessage)
                                Else
                                    cLog.Log(e.AppPath, e.LogId, " **** TRANS FINAL ****" & szresultMessage)
                                    e.TransactionComplete = True
                                End If

                            End If
                        Else
                            ' Reached when the result's total amount is zero.
                            cLog.Log(e.AppPath, e.LogId, "Warning Trans is NULL Could be overpaid check this !! Complete: " & e.TransactionComplete)

                        End If

                        ' An unfinished transaction goes back to its track file so a later payment
                        ' can resume it. Its subtotal lines are stripped, a store marker is added,
                        ' pending sales are written and the file is rewritten.
                        If Not o_objTrans Is Nothing AndAlso e.TransactionComplete = False Then
                            cLog.Log(e.AppPath, e.LogId, "Not Complete So Storing")

                            'Remove all media because we have got below amount paying so remove
                            o_objTrans.RemoveSubTotalLines(e.AppPath, e.LogId, Nothing, objCurrencySettings.CurrencySymbol, Nothing, e.ClerkRecord, gblOptions.cThisECR, Nothing, False, Nothing, Nothing, Nothing)
                            ' The store marker follows the removal of subtotal lines, so the
                            ' stored track ends with this marker.
                            o_objTrans.AddTrackStoreMarker(Nothing, objCurrencySettings.CurrencySymbol, e.ClerkRecord, gblOptions.cThisECR, Nothing, Nothing, Nothing)

                            'Serialize the file
                            WritePendingSales(o_objTrans, e.AppPath, gblOptions.cThisECR, gblOptions.cThisECR.BusinessDate, False, CInt(gblOptions.cThisECR.SendSalesToTerminal), 0, e.ClerkRecord, False, True, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.TrackResetAllowOverWrite))
                            ' Rewrites the same track file the transaction was read from, using
                            ' the verified write-and-read-back helper.
                            SerializeWithVerify(o_objTrans, o_objTrackMasterRec.GetTrackPath(e.AppPath))
                        End If

                    Else
                        ' Logged when the track file could not be read back into a transaction.
                        ' The deserializer's error text is included.
                        cLog.Log(e.AppPath, e.LogId, " ProcessPaySenseBillResult De-Serialize Failed For BILLRESULT Err: " & sz_errMsg)
                    End If
                Else
                    cLog.Log(e.AppPath, e.LogId, " ProcessPaySenseBillResult ProcessBill Result Failed To Find TrackMaster Record")
                End If
            Else
                cLog.Log(e.AppPath, e.LogId, " ProcessPaySenseBillResult Query Failed: Select * From " & o_objTrackMaster.TableName)
            End If

            ' Reached whether or not the query opened or found a row, so the track table is closed
            ' on every successful-result path.
            o_objTrackMaster.Close()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the subtotal for the link server's transaction. It uses the clerk, terminal and
    ''' key-event args from e, with the same flag values used for the subtotal step in the result
    ''' handler above.
    ''' </summary>
    Private Sub m_objILinkServer_OnPrepareSubtotal(sender As Object, ByRef e As PatSubTotalArgs) Handles m_objILinkServer.OnPrepareSubtotal
        PrepareSubTotal(Nothing, e.AppPath, False, e.Transaction, e.CurrentClerk, Nothing, Nothing, Nothing, Nothing, e.CurrentEcr, e.objKeyEventArgs, True, False, True, True, e.LogId)
    End Sub

#End Region


    ''' <summary>
    ''' Writes the transaction to its track file and reads it back, up to five times, until the
    ''' file reads back whole.
    ''' </summary>
    Private Function SerializeWithVerify(ByVal objTrans As cTransaction, ByVal szFileNameForTrack As String) As Boolean
        ' Nothing to write, so it returns False at once without touching the file.
        If objTrans Is Nothing Then Return False

        ' A failed write or a failed read-back both lead to another attempt. After the fifth
        ' failure the function returns False, and the file may still hold the last partial write.
        For iTry As Integer = 1 To 5
            Dim szErr As String = String.Empty
            ' A Serialize result of 1 or more counts as a written file. Anything lower skips the
            ' read-back and moves straight to the next try.
            If objTrans.Serialize(szFileNameForTrack, szErr) >= 1 Then
                ' Success means the file deserializes into a transaction. The read-back copy is
                ' only tested for Nothing and then discarded.
                If cTransaction.Deserialize(szFileNameForTrack, False, Nothing) IsNot Nothing Then Return True
            End If
        Next
        Return False
    End Function
End Class
