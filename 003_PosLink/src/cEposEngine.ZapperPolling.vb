' Polls a Zapper payment service in a background loop and applies each paid order to the stored
' track transaction it names. For each payment it adds the tip, voucher and discount, tenders the
' paid amount, saves the track and then acknowledges the payment back to the service. The loop
' reads the Zapper interface record and the shared gblOptions settings, and it reuses one request
' client across passes. The file also has three helpers. One marks today's web orders as accepted
' after showing a notice. One sends accepted kiosk orders to kitchen printers and records how each
' send went. One downloads a server folder, which the poll loop uses once to fetch the Zapper
' images.
Imports CustomControl
Imports EposDatabase
Imports EposDatabase.FunctionFlags.cRedeemWebVoucher
Imports EposNetDefine
Imports EposWebComms.cZapperResults
Imports NWML
Imports SoapApis
Imports WebComms

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Runs until m_bRunning is cleared. On each pass it fetches the images once, polls for
    ''' payments, applies and acknowledges them, and then waits: 3 seconds after a pass that polled,
    ''' 30 seconds otherwise. The client is disposed only after the loop ends.
    ''' </summary>
    Private Sub PollZapperProc()
        ' lTransPos and lTransGUID are declared outside the loop, so they keep the last payment's
        ' values. Any parse failure moves the status away from eUNKNOWN, which stops those old
        ' values from being used.
        Dim lTransPos As Long
        Dim lTransGUID As Long
        ' Chooses the wait interval at the bottom of the loop. It is set only on passes where this
        ' terminal actually polled.
        Dim bHandled As Boolean
        ' Kept across passes and replaced only when the credential string built below differs from
        ' the client's CredString.
        Dim cZaproClient As cZapperRequests = Nothing
        Dim sCredentails As String = String.Empty

        ' Read once before the loop, so every pass tests the same interface record.
        Dim zapperRec As cInterfaces.cZapperInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eZapperWebInterface)
        ' Set after the first download attempt whatever its outcome, so the image folder is
        ' requested at most once per run of this loop.
        Dim bSentLogo As Boolean = False
        Dim szAppPath As String = gblOptions.szAppPath
        While m_bRunning

            bHandled = False

            Try
                ' Needs URL, SiteID, Key, Secret and MechantID to be non-empty and MediaNo to be
                ' positive. Unlike the polling test below, it does not require the master
                ' terminal, so any terminal with a complete configuration fetches the images.
                If Not zapperRec Is Nothing AndAlso zapperRec.URL.Length > 0 AndAlso zapperRec.SiteID.Length > 0 AndAlso
                                zapperRec.Key.Length > 0 AndAlso zapperRec.Secret.Length > 0 AndAlso zapperRec.MechantID.Length > 0 AndAlso
                                zapperRec.MediaNo > 0 AndAlso Not bSentLogo Then
                    ' bOverwrite is False, so image files already on disk are kept and only new
                    ' ones are downloaded.
                    GetServerFiles("ZapperImages", cImages.GetImagePath(gblOptions.szAppPath, cImages.eImageType.eZapperImages), False)
                    bSentLogo = True
                End If

                ' Only the master terminal polls, and only while no program restore is running.
                ' This means a single terminal applies each payment.
                If gblOptions.cThisECR.IsMaster AndAlso Not RestoringProgram AndAlso
                                             Not zapperRec Is Nothing AndAlso zapperRec.URL.Length > 0 AndAlso zapperRec.SiteID.Length > 0 AndAlso
                                zapperRec.Key.Length > 0 AndAlso zapperRec.Secret.Length > 0 AndAlso zapperRec.MechantID.Length > 0 AndAlso
                                zapperRec.MediaNo > 0 Then
                    bHandled = True
                    ' Joins every connection setting with colons. A change to any of them,
                    ' including the ECR number or the timeout, makes the comparison below rebuild
                    ' the client.
                    sCredentails = cGlobalOptions.GetOption.CompanyCode & ":" & cGlobalOptions.GetOption.LocationCode & ":" & gblOptions.cThisECR.EcrNo & ":" & zapperRec.URL & ":" & zapperRec.MechantID & ":" & zapperRec.SiteID & ":" & zapperRec.Key & ":" & zapperRec.Secret & ":" & zapperRec.TimeOut
                    ' The old client is disposed before its reference is dropped, so a settings
                    ' change never leaves two clients open.
                    If Not cZaproClient Is Nothing AndAlso cZaproClient.CredString <> sCredentails Then
                        cZaproClient.Dispose()
                        cZaproClient = Nothing
                    End If

                    If cZaproClient Is Nothing Then
                        cZaproClient = New cZapperRequests(gblOptions.cThisECR, gblOptions.szAppPath, zapperRec.URL,
                                                 zapperRec.MechantID, zapperRec.SiteID, zapperRec.Key, zapperRec.Secret, zapperRec.TimeOut,
                                                 cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode,
                                                 gblOptions.szVersionString, gblOptions.cThisECR.MACAddress)
                        sCredentails = cZaproClient.CredString
                    End If

                    ' A poll that reports an error, or returns no records, does nothing further on
                    ' this pass.
                    Dim cPayments = cZaproClient.PollPayments

                    If Not cPayments.m_bError AndAlso Not cPayments.m_arrRecords Is Nothing AndAlso cPayments.m_arrRecords.Length > 0 Then
                        Dim szError As String
                        Dim eStatus As cZapperRequests.eACKStatus
                        Dim cTrackMaster As New cTrackingMaster
                        Dim htTrackNames As New Hashtable()
                        Dim cTRec As cTrackMasterRec
                        Dim lTrackGuid As Long
                        Dim szTrackName As String
                        Dim cTran As cTransaction
                        Dim cTI As cTransItem
                        Dim cZapperMedia As New cMedia()

                        ' Builds a lookup of non-backup tracking master records keyed by LongGUID,
                        ' and keeps the first record for any duplicate GUID. It is loaded once per
                        ' poll, so the m_iOnEcr in-use flag reflects the state at poll time.
                        If cTrackMaster.Open("Select * From TrackingMaster Where IsBackup=0", True) Then
                            While Not cTrackMaster.EOF
                                cTRec = New cTrackMasterRec()
                                cTRec.InitFromDatabase(cTrackMaster)
                                lTrackGuid = cTRec.LongGUID

                                If Not htTrackNames.ContainsKey(lTrackGuid) Then
                                    htTrackNames.Add(lTrackGuid, cTRec)
                                End If
                                cTrackMaster.MoveNext()
                            End While
                        End If
                        ' Close runs whether or not Open succeeded.
                        cTrackMaster.Close()

                        For Each cPayment In cPayments.m_arrRecords
                            ' Reset for each payment. eUNKNOWN means no decision has been made
                            ' yet, and it stays the marker for "do not acknowledge".
                            szError = String.Empty
                            eStatus = cZapperRequests.eACKStatus.eUNKNOWN

                            ' Only payments whose receipt status equals 2 are applied to a
                            ' transaction. Every other payment falls to the final Else and is
                            ' acknowledged as eSuccessful with no error and no change to any
                            ' track.
                            If cPayment.m_iReceiptStatus = 2 Then
                                ' The merchant order id is expected as "<track GUID>-<position>".
                                ' For example, "1234-5" gives lTransGUID 1234 and lTransPos 5.
                                ' "1234-5-6" splits into 3 parts and is expired as "Invalid Bit
                                ' Length". If both conversions fail, the GUID message wins because
                                ' it is assigned last.
                                Dim arrParts = cPayment.m_szMerchantOrderId.Split("-"c)
                                If arrParts.Length = 2 Then
                                    Try
                                        lTransPos = CLng(arrParts(1))
                                    Catch ex As Exception
                                        eStatus = cZapperRequests.eACKStatus.eExpired
                                        szError = "Failed To Get TransPOS"
                                    End Try
                                    Try
                                        lTransGUID = CLng(arrParts(0))
                                    Catch ex As Exception
                                        eStatus = cZapperRequests.eACKStatus.eExpired
                                        szError = "Failed To Get TransGUID"
                                    End Try
                                Else
                                    eStatus = cZapperRequests.eACKStatus.eExpired
                                    szError = "Invalid Bit Length"
                                End If

                                ' Continues only when both parts parsed. Otherwise the expired
                                ' status set above is acknowledged.
                                If eStatus = cZapperRequests.eACKStatus.eUNKNOWN Then
                                    If htTrackNames.ContainsKey(lTransGUID) Then
                                        cTRec = CType(htTrackNames(lTransGUID), cTrackMasterRec)
                                        ' A track with m_iOnEcr other than zero is open elsewhere.
                                        ' It gets "Track In Use" with eUNKNOWN, so the payment is
                                        ' left unacknowledged on this pass instead of being
                                        ' applied.
                                        If cTRec.m_iOnEcr = 0 Then
                                            szTrackName = cTRec.GetTrackPath(gblOptions.szAppPath)

                                            If szTrackName.Length > 0 Then
                                                Dim szError2 As String = String.Empty
                                                ' Loads the track file without holding it open. A
                                                ' failure text comes back in szError2 and is
                                                ' appended to the "Failed To Deserialise Track"
                                                ' message.
                                                cTran = cTransaction.Deserialize(szTrackName, False, szError2)
                                                If Not cTran Is Nothing Then
                                                    ' The position taken from the order id must exist in
                                                    ' the transaction and must not be cashed off yet.
                                                    ' Otherwise the payment is expired, so a part that
                                                    ' is already settled is never paid twice.
                                                    If cTran.TransactionPosExists(lTransPos) Then
                                                        If Not cTran.TransactionCashedOff(lTransPos) Then
                                                            ' Makes the paid part current, so the tip, discounts
                                                            ' and media below all land on that position.
                                                            cTran.TransactionPos = lTransPos
                                                            Dim szTrackDescription As String = cTran.TrackDescription
                                                            Dim cClerk = cTran.LastActiveClerk
                                                            Dim pArgs As New PosLinkKeyEventArgs()
                                                            Dim cMediaCache As cMediaRec
                                                            Dim cDiscounts As New cAdjustments
                                                            Dim cDisc As cAdjustmentsItem
                                                            Dim lLocationUsed As Long = cTran.GetLastEcrLocationUsed(gblOptions.cThisECR)

                                                            ' The Zapper tender is the media cache entry
                                                            ' numbered zapperRec.MediaNo. If it is missing, the
                                                            ' status stays eUNKNOWN with "No Zapper Media", and
                                                            ' the payment is not acknowledged.
                                                            cMediaCache = cZapperMedia.FindCache(zapperRec.MediaNo)
                                                            If Not cMediaCache Is Nothing Then
                                                                ' Success is set before the adds. Only a failed
                                                                ' AddMedia later turns it into eFailed.
                                                                eStatus = cZapperRequests.eACKStatus.eSuccessful
                                                                'do Tip
                                                                If cPayment.m_dTipAmount <> 0 Then
                                                                    ' The tip becomes its own transaction item, tagged
                                                                    ' eZapperAdd. It is balanced by the larger tender
                                                                    ' computed below.
                                                                    cTran.AddTip(Nothing, CurrencySymbol, cPayment.m_dTipAmount, cClerk, gblOptions.cThisECR, Nothing, Nothing, Nothing, Nothing, 0, 0, lLocationUsed, cTransItem.eAddSource.eZapperAdd)
                                                                End If
                                                                'do Voucher
                                                                If cPayment.m_dTotalVoucherAmount <> 0 Then
                                                                    ' The voucher is applied as a negative adjustment,
                                                                    ' so a voucher of 5.00 becomes AddDiscount with
                                                                    ' -5.00. Adjustment 99999 is taken from the cache,
                                                                    ' and when it is absent an in-memory item with that
                                                                    ' number and a fixed description is used.
                                                                    cDisc = cDiscounts.FindCache(99999)
                                                                    If cDisc Is Nothing Then
                                                                        cDisc = New cAdjustmentsItem()
                                                                        cDisc.m_lAdjustMentNo = 99999
                                                                        cDisc.SetDescription("Zapper Voucher")
                                                                    End If
                                                                    cTran.AddDiscount(Nothing, cClerk, cDisc.m_lAdjustMentNo, cDisc.Description(False), cPayment.m_dTotalVoucherAmount * -1,
                                                                                            gblOptions.cThisECR, Nothing, Nothing, Nothing, Nothing, Nothing, lLocationUsed,
                                                                                            cTransItem.eAddSource.eZapperAdd, CurrencySymbolFormatted, String.Empty, enumVoucherSystem.eNone, String.Empty, cTransItem.enumAdjustmentRewardType.eNone, False, szAppPath, "PollZapperProc")
                                                                End If
                                                                'do Zapper discount
                                                                If cPayment.m_dZapperDiscountAmount <> 0 Then
                                                                    ' Same pattern as the voucher, but with adjustment
                                                                    ' number 99998 and the Zapper discount amount
                                                                    ' negated.
                                                                    cDisc = cDiscounts.FindCache(99998)
                                                                    If cDisc Is Nothing Then
                                                                        cDisc = New cAdjustmentsItem()
                                                                        cDisc.m_lAdjustMentNo = 99998
                                                                        cDisc.SetDescription("Zapper Discount")
                                                                    End If
                                                                    cTran.AddDiscount(Nothing, cClerk, cDisc.m_lAdjustMentNo, cDisc.Description(False), cPayment.m_dZapperDiscountAmount * -1,
                                                                                            gblOptions.cThisECR, Nothing, Nothing, Nothing, Nothing, Nothing, lLocationUsed,
                                                                                            cTransItem.eAddSource.eZapperAdd, CurrencySymbolFormatted, String.Empty, enumVoucherSystem.eNone, String.Empty, cTransItem.enumAdjustmentRewardType.eNone, False, szAppPath, "PollZapperProc")
                                                                End If
                                                                ' The tender covers the paid amount plus the tip
                                                                ' added above. For example, paid 20.00 and tip 2.00
                                                                ' give a media of 22.00. The voucher and discount
                                                                ' are not added here, because they already reduce
                                                                ' the balance as adjustments.
                                                                Dim dPaid As Decimal = cPayment.m_dPaidAmount + cPayment.m_dTipAmount

                                                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.eZapperEvents, "Got Payment For " & szTrackName & " Table: " & cTran.Offset & " Paid: " & cPayment.m_dPaidAmount & " Tip: " & cPayment.m_dTipAmount & " Voucher: " & cPayment.m_dTotalVoucherAmount & " Disc: " & cPayment.m_dZapperDiscountAmount & " PayID: " & cPayment.m_szPaymentId)
                                                                'do Media
                                                                HandleTopUpServices(gblOptions.cThisECR, Nothing, cTran, False, 0, 0, 0, True, cMediaCache, cClerk, pArgs, Nothing, True, Nothing, Nothing, Nothing)
                                                                ' The Zapper payment id is passed with the media as
                                                                ' its reference. A Nothing result means the tender
                                                                ' was not added, and the payment is acknowledged as
                                                                ' eFailed.
                                                                cTI = cTran.AddMedia(Nothing, CurrencySymbol, cMediaCache, dPaid, cClerk, gblOptions.cThisECR,
                                                                                         Nothing, Nothing, Nothing, -1, cPayment.m_szPaymentId, 0, Nothing,
                                                                                         Date.MinValue, String.Empty, 0, String.Empty, String.Empty, String.Empty, 0, 0, 0, 0, String.Empty,
                                                                                         1, False, lLocationUsed, 0, cTransItem.eAddSource.eZapperAdd, String.Empty, String.Empty, 0, String.Empty, 0, 0,
                                                                                         cKeyboardWedge.ReaderTypes.eNone, String.Empty, BaseCurrency, enumVoucherSystem.eNone, String.Empty, String.Empty, "",
                                                                                         Date.MinValue, String.Empty, String.Empty, String.Empty, 0, String.Empty)
                                                                If Not cTI Is Nothing Then
                                                                    ' Finalises the media just added on the same
                                                                    ' position and location. Its return code decides
                                                                    ' below whether staff are notified.
                                                                    Dim cProcessMediaFinalResult As cProcessMediaFinalResult = ProcessMediaFinal(gblOptions.cThisECR, gblOptions.szAppPath, Nothing, cTran, cMediaCache, False, -1, cTI, True, cClerk, 0, 0, Nothing, False, False, pArgs, Nothing, False, False, Nothing, lLocationUsed, cTransItem.eAddSource.eZapperAdd, Nothing, Nothing, Nothing, False, False, RecieptOn, m_objTabNotifications, False, cStockNetConnection.enumOrderType.eUnknown, cPrinters.eNumPrinterModels.eUnknownPrinter, cPepperRequests.ePrintOption.eNone)
                                                                    Dim szRet As String = String.Empty
                                                                    If Not cTran Is Nothing Then
                                                                        ' Pending sales are written first, and then the
                                                                        ' transaction is saved back to the track path of the
                                                                        ' record found in the lookup. This persists the tip,
                                                                        ' discounts and tender before the acknowledgement is
                                                                        ' sent.
                                                                        WritePendingSales(cTran, gblOptions.szAppPath, gblOptions.cThisECR, gblOptions.cThisECR.BusinessDate, True, gblOptions.cThisECR.SendSalesToTerminal, 0, cClerk, False, False, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eChainStoresAreClusters))
                                                                        SerializeWithVerify(cTran, cTRec.GetTrackPath(gblOptions.szAppPath))
                                                                        szRet = "Transaction Part Paid"
                                                                    Else
                                                                        szRet = "Transaction Paid"
                                                                    End If

                                                                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.eZapperEvents, "Media Ret Code: " & CInt(cProcessMediaFinalResult.m_iRetCode) & " " & szRet)

                                                                    ' Only a ResultOK finalisation sends the local help
                                                                    ' call. Its text carries the track description, the
                                                                    ' result text and the formatted paid amount,
                                                                    ' including the tip.
                                                                    If cProcessMediaFinalResult.m_iRetCode = eNumRetCode.ResultOK Then
                                                                        'Throw local B2B HelpRequest
                                                                        SendUDPHelpCall(Guid.NewGuid.ToString(), szTrackDescription & " " & szRet & " " & FormatVal("", dPaid), cUsrTxt.Txt("Customer Paid"), True, True, cTransItem.eAddSource.eZapperAdd)
                                                                    End If
                                                                Else
                                                                    ' An AddMedia failure is acknowledged as eFailed,
                                                                    ' even though the tip and any adjustments were
                                                                    ' already added in memory. The track file is not
                                                                    ' saved on this path.
                                                                    eStatus = cZapperRequests.eACKStatus.eFailed
                                                                    szError = "Failed To Add Payment"
                                                                End If
                                                            Else
                                                                eStatus = cZapperRequests.eACKStatus.eUNKNOWN
                                                                szError = "No Zapper Media"
                                                            End If
                                                        Else
                                                            eStatus = cZapperRequests.eACKStatus.eExpired
                                                            szError = "Transaction Pos: " & lTransPos & " Already Finalised"
                                                        End If
                                                    Else
                                                        eStatus = cZapperRequests.eACKStatus.eExpired
                                                        szError = "TransPos Not Valid"
                                                    End If
                                                Else
                                                    eStatus = cZapperRequests.eACKStatus.eFailed
                                                    szError = "Failed To Deserialise Track " & szError2
                                                End If
                                            Else
                                                eStatus = cZapperRequests.eACKStatus.eExpired
                                                szError = "No FileName For Track"
                                            End If
                                        Else
                                            ' Unlike the expired cases, an in-use track produces
                                            ' no acknowledgement.
                                            eStatus = cZapperRequests.eACKStatus.eUNKNOWN
                                            szError = "Track In Use"
                                        End If
                                    Else
                                        eStatus = cZapperRequests.eACKStatus.eExpired
                                        szError = "Track Not Found"
                                    End If
                                End If
                            Else
                                eStatus = cZapperRequests.eACKStatus.eSuccessful
                            End If

                            ' Only a status other than eUNKNOWN is acknowledged. A payment left at
                            ' eUNKNOWN stays unacknowledged on this pass.
                            If eStatus <> cZapperRequests.eACKStatus.eUNKNOWN Then cZaproClient.AckPayment(cPayment.m_szPaymentId, szError, eStatus)
                            ' Logs every payment, including the ones not acknowledged, with the
                            ' status as its numeric enum value.
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eZapperEvents, "Payment End Status: " & eStatus & " Error: " & szError)
                        Next
                    End If
                End If
            Catch ex As Exception
                ' An exception anywhere in a pass is passed to DoAssert and the loop continues.
                ' Payments acknowledged before the exception stay acknowledged.
                DoAssert(ex)
            End Try

            If Not bHandled Then
                WaitSeconds(30)
            Else
                WaitSeconds(3)
            End If
        End While

        ' The client is disposed only when m_bRunning turns false and the loop exits.
        If Not cZaproClient Is Nothing Then
            cZaproClient.Dispose()
            cZaproClient = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Collects the IDs of today's web order headers that are waiting to be accepted and flagged
    ''' ConfirmOnPos. It shows one notice with their count and then marks each one accepted. The
    ''' notice comes before the updates, so an exception partway through leaves the remaining orders
    ''' unaccepted for a later call.
    ''' </summary>
    Private Sub HandleNewOrdersAtTable()
        Dim csData As New cWebOrdersHead()
        Dim arrId As New ArrayList
        Try
            ' The date range is built with Date.Now for both ends, and the status value comes from
            ' LocalAppAcceptSatus. Only the ID column is collected, so the recordset can be closed
            ' before any update runs.
            If csData.Open("Select * From WebOrdersHeader Where DeliveryDate " & cRecordset.MakeSqlRange(Date.Now, Date.Now) & " AND AcceptStatus = " & cWebOrdersHead.LocalAppAcceptSatus.enumToBeAccepted & " AND ConfirmOnPos=1", False) Then
                While Not csData.EOF
                    arrId.Add(csData.LongValue("ID"))
                    csData.MoveNext()
                End While
            End If
            ' Close runs whether or not Open succeeded, and it frees the same object that is then
            ' used for Execute.
            csData.Close()

            If arrId.Count > 0 Then
                ' One message covers all the orders found. For example, three matching rows
                ' produce "You have 3 New Orders".
                SafeShowNewOrdersArrive("New Orders", "You have " & arrId.Count & " New Orders")

                For Each lTranId As Long In arrId
                    ' Each order is updated separately by ID, so a failure stops the remaining
                    ' updates but keeps the ones already done.
                    csData.Execute("UPDATE WebOrdersHeader SET AcceptStatus = " & cWebOrdersHead.LocalAppAcceptSatus.enumAccepted & " Where ID = " & lTranId, True)
                Next
            End If
        Catch ex As Exception
            DoAssert(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Prints a kiosk or web order to the kitchen printers only when its status is eAccepted. It
    ''' logs each printer's result and records a send status for order lId in arrUpdateOrders.
    ''' Dictionary.Add throws on a duplicate lId, and that exception reaches the caller because this
    ''' method has no handler.
    ''' </summary>
    Private Sub DoPrintKioskOrderProc(eStatusCode As cKioskOrders.cKioskOrdersRec.eStatusCode, szTrackFile As String, iTerminalNo As Integer, lId As Long, szOrderRef As String, ByRef arrUpdateOrders As Dictionary(Of Long, cKioskOrders.cKioskOrdersRec.eKPSendStatus), eLogId As cLog.eLogType)
        Dim bPrint As Boolean = True

        Select Case eStatusCode
            Case cKioskOrders.cKioskOrdersRec.eStatusCode.eAccepted
                bPrint = True
            Case Else
                bPrint = False
        End Select

        If bPrint Then
            Dim szError As String = String.Empty
            ' An empty track path is logged. A path whose file does not exist, or a track that
            ' fails to load, ends the method silently without any update entry.
            If szTrackFile.Length > 0 Then
                If cUtilities.FileExists(szTrackFile) Then
                    Dim cTran = cTransaction.Deserialize(szTrackFile, False, szError)

                    If Not cTran Is Nothing Then
                        ' Works on a copy, so the terminal number, description and the settings
                        ' overlaid from the app configuration never change the shared ECR record.
                        Dim cECR As cECRRec = gblOptions.cThisECR.CreateCopy()
                        Dim cEAF As New cExternalAppConfiguration
                        Dim cRec As cExternalAppConfiguration.cExterNalAppConfigRec
                        ' Terminal 95 uses the kiosk app configuration and is renumbered 95 with
                        ' the description "App". Any other terminal number uses the web app
                        ' configuration and keeps this ECR's number.
                        Select Case iTerminalNo
                            Case 95
                                cRec = cEAF.FindCache(cExternalAppConfiguration.cExterNalAppConfigRec.eAppType.eAppKiosk)
                                cECR.EcrNo = 95
                                cECR.Description = "App"
                            Case Else
                                cRec = cEAF.FindCache(cExternalAppConfiguration.cExterNalAppConfigRec.eAppType.eAppWeb)
                        End Select

                        ' When no app configuration is cached, the copied ECR is used unchanged.
                        If Not cRec Is Nothing Then
                            cRec.UpdateEcrRec(cECR)
                        End If

                        ' Sends the order to the kitchen printers with the copy's receipt printer
                        ' and the "Kiosk Order" caption. The result gives per-printer details and
                        ' counts of kitchen printer and kitchen video documents.
                        Dim cKP = cPrinting.SendToKPs(Nothing, cTran, True, cPrinting.eKPLocalSendOptions.eDefault, cECR.ReceiptPrinter, False, False, gblOptions.szAppPath, cECR, Nothing, cUsrTxt.Txt("Kiosk Order"), False)

                        If Not cKP Is Nothing Then
                            If Not cKP.m_arrKPResults Is Nothing Then
                                For Each cKPPrint In cKP.m_arrKPResults
                                    If Not cKPPrint Is Nothing Then
                                        cLog.Log(gblOptions.szAppPath, eLogId, "KP Print Result Order: " & szOrderRef & " Prn: " & cKPPrint.m_lPrinterUsed & " Orig: " & cKPPrint.m_lOriginalPrinter & " Redir: " & cKPPrint.m_eRedirectMethodUsed & " Err: " & cKPPrint.m_szError & " bErr: " & cKPPrint.m_bError)
                                    End If
                                Next
                            End If
                            ' Starts as eNotSent. Only statuses other than eNotSent are added to
                            ' arrUpdateOrders, so an order with no entry can be picked up by a
                            ' later pass.
                            Dim eKPSendStatus As cKioskOrders.cKioskOrdersRec.eKPSendStatus = cKioskOrders.cKioskOrdersRec.eKPSendStatus.eNotSent
                            ' When nothing was flagged to send, the order is recorded as
                            ' eNotSendAsNotHot. That gives it an entry, so it is not offered
                            ' again.
                            If cKP.AnyThingSent Then
                                ' A print that reached neither a kitchen printer nor a kitchen video stays pending, so
                                ' the next pass tries it again.
                                If cKP.m_iKPDocPrinted > 0 OrElse cKP.m_iKVDocPrinted > 0 Then eKPSendStatus = cKioskOrders.cKioskOrdersRec.eKPSendStatus.eSentToPrinter
                                If cKP.m_iKPDocPrinted > 0 Then
                                    cLog.Log(gblOptions.szAppPath, eLogId, "KP Print OK Order: " & szOrderRef & " Printed = " & cKP.m_iKPDocPrinted)
                                Else
                                    cLog.Log(gblOptions.szAppPath, eLogId, "KP Print Fail Order: " & szOrderRef & " " & cKP.m_szError)
                                End If
                                ' Kitchen video status updates only follow a kitchen video send. A
                                ' named web order is marked as customer collected, and a non-zero
                                ' tender is marked as paid. Both can apply to the same order.
                                If cKP.m_iKVDocPrinted > 0 Then
                                    If cTran.WebOrderName.Length > 0 Then
                                        cPrinting.UpdateKVStatus(gblOptions.szAppPath, cTran, cKVDocument.enumQSRStatus.eCustomerCollected, cECR, Nothing, Nothing, False)
                                    End If
                                    If cTran.TenderedAmount(0) <> 0 Then
                                        cPrinting.UpdateKVStatus(gblOptions.szAppPath, cTran, cKVDocument.enumQSRStatus.eCustomerPaid, cECR, Nothing, Nothing, False)
                                    End If
                                End If
                            Else
                                cLog.Log(gblOptions.szAppPath, eLogId, "(SendKioskOrdersToKPProc) KP Print Not Sent as no items flagged to send Order: " & szOrderRef)
                                eKPSendStatus = cKioskOrders.cKioskOrdersRec.eKPSendStatus.eNotSendAsNotHot
                            End If

                            If eKPSendStatus <> cKioskOrders.cKioskOrdersRec.eKPSendStatus.eNotSent Then
                                arrUpdateOrders.Add(lId, eKPSendStatus)
                            End If
                        End If
                    End If
                End If
            Else
                ' An accepted order with no track path is only logged and gets no status entry.
                cLog.Log(gblOptions.szAppPath, eLogId, "KP Print Error No Track File: " & szOrderRef)
            End If
        Else
            ' Orders not in eAccepted are logged with their numeric status and skipped, with no
            ' status entry.
            cLog.Log(gblOptions.szAppPath, eLogId, "KP Print Not Printing Order: " & szOrderRef & " as status = " & eStatusCode)
        End If
    End Sub


    ''' <summary>
    ''' Downloads the files of a folder on the updates server into szLocalPath, through the proxy
    ''' settings as CheckForChkDsk uses them. A file already held locally is fetched again only
    ''' when bOverwrite is set. Failures are logged and leave what was fetched.
    ''' </summary>
    Private Sub GetServerFiles(ByVal szServerFolder As String, ByVal szLocalPath As String, ByVal bOverwrite As Boolean)
        Try
            ' An empty or Nothing path returns before any folder is created or any server contact
            ' is made.
            If szLocalPath Is Nothing OrElse szLocalPath.Length = 0 Then Exit Sub
            ' File names are appended directly to this path below, so it must end with a
            ' backslash.
            If szLocalPath.EndsWith("\") = False Then szLocalPath &= "\"
            cCheckForUpdates.CreateFolder(szLocalPath)

            ' The proxy interface supplies the address, credentials, port and flags. The SSL
            ' choice comes from this ECR's flags.
            Dim udtPrxInterface As EposDatabase.cInterfaces.cProxyInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eProxyInterface)
            Dim objUpdatesChecker As New cCheckForUpdates(gblOptions.cThisECR.GetFlag2(EposDatabase.cECRRec.eFlags2.ConnectionToUpdateServerUsesSSL),
                                                          udtPrxInterface.Address, udtPrxInterface.UserName, udtPrxInterface.Password, udtPrxInterface.Domain, udtPrxInterface.Port,
                                                          gblOptions.szVersionString,
                                                          udtPrxInterface.Flag1(EposDatabase.cInterfaces.cProxyInterface.eProxyFlags.eUsesSocks5),
                                                          udtPrxInterface.Flag1(EposDatabase.cInterfaces.cProxyInterface.eProxyFlags.eUseSystemWideProxy),
                                                          udtPrxInterface.Flag1(EposDatabase.cInterfaces.cProxyInterface.eProxyFlags.eUseSysLoginDetails),
                                                          False)
            Dim szDomain As String = gblOptions.szPosUpdatesDomain
            ' The configured updates domain is used first. When it is empty, the domain is taken
            ' from the application path.
            If szDomain Is Nothing OrElse szDomain.Length = 0 Then szDomain = cCheckForUpdates.PosUpdatesDomain(gblOptions.szAppPath)

            Dim objList As cCheckForUpdates.cGetFilesResult = objUpdatesChecker.GetFilesOnServer("https://" & szDomain & "/PosLink/" & szServerFolder & "/", 30, Nothing)
            ' If the listing fails, nothing is downloaded. The log entry carries the listing
            ' error, or an empty string when no result came back.
            If objList Is Nothing OrElse objList.m_bError OrElse objList.m_arrFiles Is Nothing Then
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.eGeneral, "GetServerFiles " & szServerFolder & ": " & If(objList Is Nothing, String.Empty, objList.m_szError))
                Exit Sub
            End If
            For Each objFile As cCheckForUpdates.cGetFilesResult.cServerListFileInfo In objList.m_arrFiles
                ' Entries with no file name are skipped. Existing files are kept unless bOverwrite
                ' is set.
                If objFile Is Nothing OrElse String.IsNullOrEmpty(objFile.m_szFileName) Then Continue For
                If bOverwrite = False AndAlso System.IO.File.Exists(szLocalPath & objFile.m_szFileName) Then Continue For
                Dim objResult As cCheckForUpdates.cGetFileResult = objUpdatesChecker.GetFile(objFile.m_szFileName, szServerFolder, szLocalPath, Nothing, objFile.m_szFileName, String.Empty, Nothing,
                                                                                             szDomain, 30, cCheckForUpdates.cServerFileInfo.eFileType.eUnknown)
                ' A failed file is logged and the loop moves on, so one bad file does not stop the
                ' others.
                If objResult.m_eStatus <> cCheckForUpdates.cGetFileResult.eStatus.eOK Then
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.eGeneral, "GetServerFiles " & szServerFolder & "/" & objFile.m_szFileName & ": " & objResult.m_szError)
                End If
            Next
        Catch ex As Exception
            ' Any exception, including one from folder creation, ends the download and keeps the
            ' files already fetched.
            DoAssert(ex)
        End Try
    End Sub
End Class
