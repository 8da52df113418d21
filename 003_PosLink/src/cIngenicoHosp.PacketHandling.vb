' Handles each packet received from the card terminal for a session, only in builds where PocketPC
' is False. The packet's type picks the handler: pay-at-table requests for the table list, a
' receipt, or a table lock or unlock; transaction outcomes; split-sale and ticket reports;
' additional-data requests; keep-alives; and status broadcasts. Replies go back through SendData
' on the same transport the packet came on. Handlers share session fields, chiefly m_eMethod, the
' track master fields, m_arrAditionalReports and m_szLastPacket, so order matters: a lock sets the
' bill that later outcomes and receipts use, and an outcome fills the report list that a later
' additional-data request returns. The caller gets iTimeoutSeconds back by reference as the wait
' for the next packet.
#If PocketPC = False Then
Imports EposDatabase

Partial Public Class cIngenicoHosp

   Partial Public Class cSession


#Region "Packet Handling"
      ''' <summary>
      ''' Entry point for one received packet. objPacket holds the raw text, its checksum result and
      ''' whether it came over TCP. iTimeoutSeconds is only written on some paths (split-sale,
      ''' ticket, additional-data, broadcast, and 20 for a successful pay-at-counter outcome), so
      ''' any other packet leaves the caller's value unchanged. Nothing is returned; the results are
      ''' session fields, raised events and data sent back to the terminal.
      ''' </summary>
      Private Sub HandlePacket(ByRef objPacket As cGetClientPacketResult,
                               ByRef iTimeoutSeconds As Integer)
         ' All session state read and written below is changed under m_objLock, so other code that
         ' takes the same lock never sees a half-updated bill or outcome. The early Exit Sub in
         ' the pay-at-counter branch still releases the lock, because leaving a SyncLock block by
         ' any route releases it.
         SyncLock m_objLock
            ' Logs the raw packet before the checksum test, so rejected packets are still traced.
            LogData("HandlePacket ->> " + objPacket.DataString)
            ' A packet with a bad checksum is only logged in the Else branch at the end. No reply
            ' is sent, so the terminal gets no acknowledgement.
            If objPacket.CheckSumValid = True Then
               ' IdentifyPacket sorts the packet by its text. A type with no Case below falls
               ' through and is dropped without a reply.
               Select Case IdentifyPacket(objPacket.DataString)
                  Case ePacketType.eMessageFrame1
                     Dim objFrame As New MessageFrame1
                     objFrame.Decode(objPacket.DataString)
                     If objFrame.FrameValid = True Then
                        ' A valid request frame clears the last outcome packet. A new request
                        ' therefore cannot make the next outcome look like a duplicate of one from
                        ' an earlier transaction.
                        m_szLastPacket = String.Empty
                        LogData("HandlePacket Message Frame 1")
                        Select Case objFrame.PaymentMode
                           Case ePaymentMode.TableListRequestMessage
                              ' Table requests switch the session to pay-at-table. The outcome
                              ' handler later uses this to send a confirmation frame and build the
                              ' additional report list.
                              m_eMethod = eMethod.ePayAtTable
                              LogData("HandlePacket TableListRequestMessage")
                              Dim szData As String
                              szData = objFrame.PrivateData
                              ' With a private data length of 55, the data is read as tag-value
                              ' pairs and only tag "O" sets the clerk PIN. Tags L, T and C are
                              ' read and ignored. With any other length, the whole private data is
                              ' taken as the PIN.
                              If objFrame.PrivDataLen = 55 Then
                                 'Extended request for available tables using tlv
                                 LogData("Using Extended Table List Request TermParam 21 - 805")
                                 ' The loop ends only when GetTVL has used up szData, so each call
                                 ' must remove the pair it returns from the string.
                                 Do While szData.Length > 0
                                    Dim szTVL As String = ""
                                    Dim szValue As String
                                    szValue = EposDatabase.cUtilities.GetTVL(szData, szTVL)
                                    If szTVL.Length > 0 Then
                                       Select Case szTVL.ToUpper
                                          Case "O"
                                             m_lClerkPinEntered = StringToLong(szValue)
                                          Case "L", "T", "C"
                                       End Select
                                    End If
                                 Loop
                              Else
                                 m_lClerkPinEntered = StringToLong(szData)
                              End If
                              ' Builds the table list as XML text. Each bill becomes one TABLE
                              ' element under EPOS_TABLE_LIST. If there are no tracks, an empty
                              ' list is still sent, so the terminal always gets a reply.
                              Dim szTableData As String = "<?xml version=""1.0"" encoding=""ISO-8859-1""?>"
                              szTableData += "<EPOS_TABLE_LIST>"
                              ' GetTracks returns all track types, filtered using the clerk PIN
                              ' found above. The SortedList's values are bill item records, and
                              ' each may hold several bills.
                              Dim arrBillItems As SortedList = GetTracks(EposDatabase.cTransaction.eTrackType.eAll,
                                                                         m_lClerkPinEntered,
                                                                         True)
                              If arrBillItems.Count > 0 Then
                                 For Each objBillItem As cIngenicoHosp.cSession.BillItemRec In arrBillItems.Values
                                    ' Items with no bill array add nothing. An item whose array is
                                    ' empty also adds nothing.
                                    If objBillItem.m_arrBills IsNot Nothing Then
                                       For Each objBill As cIngenicoHosp.cSession.BillItemRec.BillRec In objBillItem.m_arrBills
                                          ' Angle brackets in the display text become spaces so
                                          ' that a bill name cannot open or close an element
                                          ' inside the list.
                                          szTableData += "<TABLE>" & objBill.DisplayText.Replace("<", " ").Replace(">", " ") & "</TABLE>"
                                       Next
                                    End If
                                 Next
                              End If
                              szTableData += "</EPOS_TABLE_LIST>"
                              SendData(szTableData, objPacket.m_bTCPPacket)

                           Case ePaymentMode.ReceiptRequestMessage
                              ' Receipt request: reads the current track into the log, then builds
                              ' an EPOS_RECEIPT document with all receipt text inside one DT
                              ' element.
                              LogData("In HandlePacket ReceiptRequestMessage " + CurrentTrack())

                              Dim szReceipt As String = "<?xml version=""1.0"" encoding=""ISO-8859-1""?>"
                              szReceipt += "<EPOS_RECEIPT>"
                              szReceipt += "<DT>"
                              ' CompleteTrans runs before m_szReceiptData is checked. If receipt
                              ' data is then present it is used as is; if not, the bill is rebuilt
                              ' from the track master file.
                              CompleteTrans()
                              If m_szReceiptData.Length > 0 Then
                                 MakeReceiptData(m_szReceiptData, szReceipt)
                              Else
                                 ' Each fallback step that fails (no file name, no transaction, no
                                 ' print result, no print document) only logs. The empty DT
                                 ' element is still closed and sent, so the terminal always gets a
                                 ' receipt reply.
                                 If m_szTrackMasterFileName.Length > 0 Then
                                    Dim szError As String = String.Empty
                                    ' Reads the locked bill from the file name saved when the
                                    ' table was locked. The transaction position saved with it is
                                    ' applied before printing, so the bill is printed at that
                                    ' position.
                                    Dim objTransaction As cTransaction = cTransaction.Deserialize(m_szTrackMasterFileName, False, szError)
                                    If objTransaction IsNot Nothing Then
                                       objTransaction.TransactionPos = m_iTransPos
                                       Dim objPrintResult As cPrinting.cPrintResult = Nothing
                                       ' Asks the printing code to render the bill for the receipt
                                       ' printer number set for this session. Only the resulting
                                       ' print document is used here; nothing is sent to a
                                       ' physical printer by this code.
                                       objPrintResult = cPrinting.PrintBill(Nothing,
                                                                            objTransaction,
                                                                            1,
                                                                            False,
                                                                            objTransaction.LastActiveClerk,
                                                                            True,
                                                                            0,
                                                                            True,
                                                                            m_iReceiptPrinterNo,
                                                                            0,
                                                                            Nothing,
                                                                            True,
                                                                            False,
                                                                            m_objThisEcr,
                                                                            cPrinting.eNumSendType.ePrinter,
                                                                            m_bInternetOK,
                                                                            Nothing,
                                                                            Nothing,
                                                                            Nothing,
                                                                            False,
                                                                            True)
                                       If objPrintResult IsNot Nothing Then
                                          If objPrintResult.PrintDocument IsNot Nothing Then
                                             Dim szPrintData As String
                                             ' Turns the print document into plain text in the
                                             ' label-printer model's layout, with CR line endings.
                                             ' MakeReceiptData then places that text into the
                                             ' receipt XML.
                                             szPrintData = objPrintResult.PrintDocument.PrintText(Nothing,
                                                                                                  EposDatabase.cPrinters.eNumPrinterModels.SII_LabelPrinter,
                                                                                                  False,
                                                                                                  cPrintDocument.eFormatLineEndMarker.eCr)
                                             MakeReceiptData(szPrintData, szReceipt)
                                          Else
                                             LogData("ReceiptRequestMessage No PrintDocument")
                                          End If
                                       Else
                                          LogData("ReceiptRequestMessage No Print Result")
                                       End If
                                    Else
                                       LogData("ReceiptRequestMessage No Transaction")
                                    End If
                                 Else
                                    LogData("ReceiptRequestMessage No TrackMaster File Name")
                                 End If
                              End If
                              szReceipt += "</DT>"
                              szReceipt += "</EPOS_RECEIPT>"
                              ' Sends the receipt over the same transport as the request.
                              SendData(szReceipt, objPacket.m_bTCPPacket)
                              LogData("Out HandlePacket ReceiptRequestMessage")

                           Case ePaymentMode.TableLockRequestMessage
                              ' Lock request: the session fields for any earlier bill are reset
                              ' first, so a failed lock leaves no stale track details for the next
                              ' outcome or receipt.
                              m_eMethod = eMethod.ePayAtTable
                              LogData("HandlePacket TableLockRequestMessage")
                              ResetMemberVars()
                              Dim objConfirmFrame As New MessageFrame2
                              Dim objBillRecord As BillItemRec.BillRec

                              Dim szTVL As String = String.Empty
                              Dim szValue As String = String.Empty
                              Dim szData As String = objFrame.PrivateData
                              ' By default the whole private data is the table number. In the
                              ' extended form (length 55) it is replaced by the value of tag "L",
                              ' and tags O, T and C are ignored.
                              Dim szTableNo As String = objFrame.PrivateData
                              If objFrame.PrivDataLen = 55 Then
                                 'Extended request for a table at the POS using tlv
                                 LogData("Using Extended Lock Request TermParam 21 - 540")
                                 Do While szData.Length > 0
                                    szValue = EposDatabase.cUtilities.GetTVL(szData, szTVL)
                                    If szTVL.Length > 0 Then
                                       Select Case szTVL.ToUpper
                                          Case "O"
                                          Case "L"
                                             szTableNo = szValue
                                          Case "T", "C"
                                       End Select
                                    End If
                                 Loop
                              End If
                              ' Finds the bill for the table. The confirmation frame defaults to
                              ' status OK, amount "0" and no payment mode, and only its private
                              ' data and amount depend on whether the lock succeeds.
                              objBillRecord = GetBillRec(szTableNo, True)
                              objConfirmFrame.EposNo = objFrame.EposNo
                              objConfirmFrame.TransactionStatus = eTransactionStatus.eOK
                              objConfirmFrame.Amount = "0"
                              objConfirmFrame.PaymentMode = ePaymentMode.None
                              objConfirmFrame.Currency = m_szCurrencyNumberCode
                              If objBillRecord IsNot Nothing Then
                                 ' Locks the bill's transaction for this ECR number. On success,
                                 ' the bill's file, position, ID, track type and offset become the
                                 ' session's current track, which later outcome, receipt and
                                 ' unlock handling use.
                                 m_objLockRes = LockTransaction(objBillRecord.m_lID,
                                                                objBillRecord.m_szFileName,
                                                                objBillRecord.m_iTransPos,
                                                                m_iThisEcrNo)
                                 If m_objLockRes.m_bLocked Then
                                    m_szTrackMasterFileName = objBillRecord.m_szFileName
                                    m_iTransPos = objBillRecord.m_iTransPos
                                    m_lTrackMasterID = objBillRecord.m_lID
                                    m_eTrackMasterType = objBillRecord.m_eTrackMasterType
                                    m_lTrackMasterOffset = objBillRecord.m_lTrackMasterOffset
                                    ' Converts the total to pay into minor units. For example, a
                                    ' total of 12.34 becomes 1234, which is sent as the frame
                                    ' amount with CONF_OK.
                                    Dim lAmount As Long = m_objLockRes.m_dTotalToPay * 100
                                    objConfirmFrame.Amount = lAmount
                                    objConfirmFrame.PrivateData = "CONF_OK"
                                 Else
                                    ' A bill that is already held or cannot be locked gets
                                    ' CONF_NOK with amount 0. The session track stays as reset
                                    ' above.
                                    objConfirmFrame.PrivateData = "CONF_NOK"
                                    LogData("HandlePacket Failed To Lock Bill : " & objFrame.PrivateData & " " & "Bill: " & objBillRecord.DisplayText)
                                 End If
                              Else
                                 LogData("HandlePacket No Bill Found For : " & objFrame.PrivateData)
                                 objConfirmFrame.PrivateData = "CONF_NOK"
                              End If
                              ' One confirmation frame is sent on every path: found and locked,
                              ' found but not locked, or not found.
                              SendData(objConfirmFrame.ResponseString(), objPacket.m_bTCPPacket)
                           Case ePaymentMode.TableUnlockRequestMessage
                              m_eMethod = eMethod.ePayAtTable
                              LogData("HandlePacket TableUnlockRequestMessage " + CurrentTrack())
                              ' Unlock uses the track saved by the last successful lock and passes
                              ' 0 where the lock passed this ECR's number. If no track ID was set,
                              ' nothing is unlocked and no reply is sent.
                              If m_lTrackMasterID > 0 Then
                                 LockTransaction(m_lTrackMasterID,
                                                 m_szTrackMasterFileName,
                                                 m_iTransPos,
                                                 0)
                              End If

                           Case Else
                              LogData("HandlePacket Unknown Request Message")
                        End Select
                     End If

                  Case ePacketType.eTransactionOutCome
                     ' The pending-outcome flag is cleared as soon as an outcome packet arrives,
                     ' even if the frame then fails to decode.
                     m_bPendingTransactionOutCome = False
                     LogData("HandlePacket Transaction OutCome Message " + CurrentTrack())
                     Dim objFrame1 As New MessageFrame2
                     Dim bValidFrame As Boolean = True
                     Try
                        ' A decode that throws marks the frame invalid. Such an outcome is only
                        ' logged and gets no reply.
                        objFrame1.Decode(objPacket.DataString, m_szAppPath, m_eLogID, m_szClientIP, m_iClientPort)
                     Catch ex As Exception
                        bValidFrame = False
                     End Try
                     If bValidFrame = True Then
                        Dim bGotDuplicate As Boolean = False
                        ' Only non-TCP packets are checked for duplicates. An identical outcome
                        ' arriving again over that transport is acknowledged but not processed a
                        ' second time.
                        If objPacket.m_bTCPPacket = False Then
                           If m_szLastPacket = objPacket.DataString Then
                              bGotDuplicate = True
                           End If
                        End If

                        If bGotDuplicate = False Then
                           ' Saves this packet for the next duplicate check and clears the
                           ' processed flag before any state is changed.
                           m_szLastPacket = objPacket.DataString
                           m_bProcessedTransResult = False

                           ResetValues()

                           If m_eMethod = eMethod.ePayAtTable Then
                              If objFrame1.TransactionStatus = eTransactionStatus.eOK Then
                                 ' The authorised total is the final amount plus any split-sale
                                 ' amount already paid. For example, 20.00 final plus 10.00 paid
                                 ' gives 30.00, which is non-zero, so reports are queued.
                                 Dim dAuthAmount As Decimal = objFrame1.ResponseData.FinalTransactionAmount_Value +
                                                              objFrame1.ResponseData.SplitSalePaidAmount_Value
                                 If dAuthAmount <> 0 Then
                                    ' For a non-zero approval the response frame's payment mode is
                                    ' set to the lock-request value. A split sale (subtype "S")
                                    ' queues SPLITSALE_REPORT instead of TICKET, and FINAL_REPORT
                                    ' is added when receipts are printed on the PED.
                                    objFrame1.PaymentMode = ePaymentMode.TableLockRequestMessage
                                    If objFrame1.ResponseData.TransactionSubType = "S" Then
                                       m_arrAditionalReports.Add("SPLITSALE_REPORT")
                                    Else
                                       m_arrAditionalReports.Add("TICKET")
                                    End If
                                    If m_bBillManagerReceiptOnPED = True Then
                                       m_arrAditionalReports.Add("FINAL_REPORT")
                                    End If
                                 Else
                                    ' A zero amount or a non-OK status clears the list, so the
                                    ' next additional-data request returns only END.
                                    m_arrAditionalReports.Clear()
                                 End If
                              Else
                                 m_arrAditionalReports.Clear()
                              End If
                              ' Pay-at-table outcomes are always confirmed with CONF_OK, whatever
                              ' the transaction status.
                              objFrame1.PrivateData = "CONF_OK"

                              SendData(objFrame1.ResponseString(), objPacket.m_bTCPPacket)
                           End If
                           ' This status handling runs for both pay-at-table and pay-at-counter.
                           ' Only an OK outcome stores the amounts and auth code, so other
                           ' statuses keep whatever ResetValues left.
                           Select Case objFrame1.TransactionStatus
                              Case eTransactionStatus.eOK
                                 m_dAuthAmount = objFrame1.ResponseData.FinalTransactionAmount_Value +
                                                 objFrame1.ResponseData.SplitSalePaidAmount_Value
                                 m_dGratuityValue = objFrame1.ResponseData.GratuityAmount_Value
                                 m_dCashBackValue = objFrame1.ResponseData.CashbackAmount_Value
                                 m_szAuthCode = objFrame1.ResponseData.AuthCode

                                 Dim bValidate As Boolean = False
                                 ' A table number in the outcome is checked against the current
                                 ' track. If the track is not a table, its offset differs, or no
                                 ' track ID is set, the bill is looked up again by that number.
                                 ' For example, offset 5 with table 7 in the response causes table
                                 ' "7" to be looked up and loaded.
                                 If objFrame1.ResponseData.TableNo > 0 Then
                                    If m_eTrackMasterType <> EposDatabase.cTransaction.eTrackType.eTable Then
                                       LogData("Warning: Transaction is not table but outcome shows table no " & objFrame1.ResponseData.TableNo & " Current type is : " & m_eTrackMasterType)
                                       bValidate = True
                                    End If
                                    If m_lTrackMasterOffset <> objFrame1.ResponseData.TableNo Then
                                       LogData("Warning: current offset of " & m_lTrackMasterOffset & " does not match table no in response: " & objFrame1.ResponseData.TableNo)
                                       bValidate = True
                                    End If
                                    If m_lTrackMasterID < 1 Then
                                       LogData("Warning: TrackmasterID not set but we have table: " & objFrame1.ResponseData.TableNo & " in response")
                                       bValidate = True
                                    End If
                                 End If
                                 If bValidate = True Then
                                    LogData("Finding Table From Outcome Request Table: " & objFrame1.ResponseData.TableNo)
                                    Dim objBillRec As BillItemRec.BillRec = GetBillRec(objFrame1.ResponseData.TableNo.ToString, False)
                                    ' If the lookup fails, the existing track is kept and the
                                    ' mismatch is only logged.
                                    If objBillRec IsNot Nothing Then
                                       m_szTrackMasterFileName = objBillRec.m_szFileName
                                       m_iTransPos = objBillRec.m_iTransPos
                                       m_lTrackMasterID = objBillRec.m_lID
                                       m_eTrackMasterType = objBillRec.m_eTrackMasterType
                                       m_lTrackMasterOffset = objBillRec.m_lTrackMasterOffset
                                    Else
                                       LogData("Failed To Find BillRec For Table: " & objFrame1.ResponseData.TableNo)
                                    End If
                                 End If
                                 LogData("HandlePacket TransactionStatus OK AuthAmount: " & m_dAuthAmount & " GratuityValue: " & m_dGratuityValue & " CashBackValue: " & m_dCashBackValue & " AuthCode: " & m_szAuthCode & " Track: " + CurrentTrack())

                              Case eTransactionStatus.eTransactionCancelled
                                 LogData("HandlePacket TransactionStatus Cancelled")
                              Case eTransactionStatus.eTransactionNotSuccessful
                                 LogData("HandlePacket TransactionStatus Not Successful")
                              Case eTransactionStatus.eRequestReceived
                                 LogData("HandlePacket TransactionStatus RequestReceived")
                              Case Else
                                 LogData("HandlePacket TransactionStatus Unknown")
                           End Select
                           ' Pay-at-counter outcomes raise events instead of sending a
                           ' confirmation frame. Only cancelled and not-successful statuses set
                           ' IsError and a message.
                           If m_eMethod = eMethod.ePayAtCounter Then
                              Dim objArgs As New PacketArgs
                              objArgs.PayAtCounter = True
                              objArgs.m_bIsRefund = m_bIsRefund
                              Select Case objFrame1.TransactionStatus
                                 Case eTransactionStatus.eTransactionCancelled
                                    objArgs.IsError = True
                                    objArgs.Message = "Transaction Cancelled"
                                 Case eTransactionStatus.eTransactionNotSuccessful
                                    objArgs.IsError = True
                                    objArgs.Message = "Transaction Not Successful"
                              End Select
                              If objFrame1.TransactionStatus = eTransactionStatus.eOK Then
                                 ' On approval the session asks for the ticket with a frame
                                 ' carrying CMD=TICKET, sets the next wait to 20 seconds and
                                 ' returns without raising OnTransactionResult. The ticket report
                                 ' branch then finishes the transaction.
                                 Dim objConfirmFrame As New MessageFrame3
                                 objConfirmFrame.Amount = 0
                                 objConfirmFrame.Currency = m_szCurrencyNumberCode
                                 objConfirmFrame.EposNo = m_iThisEcrNo
                                 objConfirmFrame.PaymentMode = eTransPayMode.EFTApplicationWillDecideTransactionHandling
                                 objConfirmFrame.PaymentType = eTransPayType.Sale
                                 objConfirmFrame.AddExParam("CMD", "TICKET")
                                 SendData(objConfirmFrame.SendString(), objPacket.m_bTCPPacket)
                                 iTimeoutSeconds = 20
                                 Exit Sub
                              Else
                                 ' A non-approved counter outcome sets the broadcast flag and
                                 ' raises the result event straight away.
                                 m_bGotBroadcatPkt = True

                                 RaiseEvent OnTransactionResult(Me, objArgs)
                              End If
                           End If
                        Else
                           LogData("Duplicate Packet")
                           ' The duplicate reply is a plain OK acknowledgement with no payment
                           ' mode, so the terminal stops resending without session state being
                           ' changed again.
                           objFrame1.TransactionStatus = eTransactionStatus.eOK
                           objFrame1.PaymentMode = ePaymentMode.None
                           objFrame1.PrivateData = "CONF_OK"
                           SendData(objFrame1.ResponseString(), objPacket.m_bTCPPacket)
                        End If
                     Else
                        LogData("Frame Not Valid")
                     End If

                  Case ePacketType.eSplitSaleReport
                     iTimeoutSeconds = DEFAULT_TIMEOUT_SECONDS
                     LogData("SplitSaleReport " + CurrentTrack())
                     ' Each split-sale report replaces the previous records. If the XML cannot be
                     ' parsed, the list stays empty.
                     m_arrSplitRecords.Clear()
                     Dim objXMLDoc As New Xml.XmlDocument
                     Dim objPacketResults As Xml.XmlNodeList
                     ' With no resolver, the parser does not fetch external DTDs or entities named
                     ' in the packet.
                     objXMLDoc.XmlResolver = Nothing
                     Try
                        objXMLDoc.LoadXml(objPacket.DataString)
                     Catch ex As Exception
                        objXMLDoc = Nothing
                     End Try
                     If objXMLDoc IsNot Nothing Then
                        objPacketResults = objXMLDoc.GetElementsByTagName("Transaction")
                        If objPacketResults IsNot Nothing Then
                           For Each objNode As Xml.XmlNode In objPacketResults
                              ' Only Transaction elements that have child nodes become records.
                              ' Child names are lowercased, so tag case does not matter, and
                              ' unknown tags are ignored.
                              If objNode.HasChildNodes = True Then
                                 Dim objNewRec As New SplitDetailRec
                                 For Each objChildNode As Xml.XmlNode In objNode.ChildNodes
                                    Select Case objChildNode.Name.ToLower
                                       Case "amount"
                                          Dim lAmount As Long = StringToLong(objChildNode.InnerText)
                                          ' Amounts arrive in minor units and are divided by 100.
                                          ' For example, "1250" gives 12.5.
                                          objNewRec.m_dAmount = lAmount / 100
                                       Case "gratuity_amount"
                                          Dim lAmount As Long = StringToLong(objChildNode.InnerText)
                                          objNewRec.m_dGratuityAmount = lAmount / 100
                                       Case "payment_type"
                                          objNewRec.m_szPaymentType = StringtoString(objChildNode.InnerText)
                                       Case "auth_code"
                                          objNewRec.m_szAuthCode = StringtoString(objChildNode.InnerText)
                                       Case "transaction_type"
                                          objNewRec.m_szTransactionType = StringtoString(objChildNode.InnerText)
                                    End Select
                                 Next
                                 ' The stored amount includes the tip. For example, amount 12.50
                                 ' and gratuity 1.50 are stored as 14.00, with the gratuity also
                                 ' kept separately.
                                 objNewRec.m_dAmount += objNewRec.m_dGratuityAmount
                                 m_arrSplitRecords.Add(objNewRec)
                              End If
                           Next
                        End If
                     End If


                  Case ePacketType.eTicketReport
                     iTimeoutSeconds = DEFAULT_TIMEOUT_SECONDS
                     LogData("Start Processing TicketReport " + CurrentTrack())

                     Dim objXMLDoc As New Xml.XmlDocument
                     Dim objPacketResults As Xml.XmlNodeList
                     objXMLDoc.XmlResolver = Nothing
                     Try
                        objXMLDoc.LoadXml(objPacket.DataString)
                     Catch ex As Exception
                        objXMLDoc = Nothing
                     End Try
                     If objXMLDoc IsNot Nothing Then
                        objPacketResults = objXMLDoc.GetElementsByTagName("RECEIPT")
                        If objPacketResults IsNot Nothing Then
                           ' Only RECEIPT elements whose STYPE is MERCHANT or CUSTOMER are passed
                           ' to GetTicketNodeValues. Other types and elements without STYPE are
                           ' skipped.
                           For Each objNode As Xml.XmlNode In objPacketResults
                              Dim objAttrib As Xml.XmlAttribute = objNode.Attributes.GetNamedItem("STYPE")
                              If objAttrib IsNot Nothing Then
                                 If objAttrib.Value IsNot Nothing Then
                                    Select Case objAttrib.Value
                                       Case "MERCHANT"
                                          GetTicketNodeValues(objNode,
                                                              objAttrib.Value)
                                       Case "CUSTOMER"
                                          GetTicketNodeValues(objNode,
                                                              objAttrib.Value)
                                    End Select
                                 End If
                              End If
                           Next
                        End If
                     End If
                     LogData("End Processing TicketReport")
                     ' Printing prompts apply only to pay-at-counter. Pay-at-table ticket reports
                     ' stop after the values are read.
                     If m_eMethod = eMethod.ePayAtCounter Then
                        LogData("Start Processing TicketReport PayAtCounter")
                        If m_objDevice IsNot Nothing Then
                           ' Prompts are shown only when EFT receipts go to the POS printer and
                           ' the device record is present. Otherwise the terminal's own printing
                           ' is assumed and only a log line is written.
                           If m_objDevice.m_eEftPrinting = EposDatabase.cEFTDeviceRec.eEFTPrinting.ePOSPrinter Then
                              If m_arrMerchantLines.Count > 0 Then
                                 If m_objDevice.PromptForEFTMerchantReceipt = True Then
                                    ' The OnQuestion handler must fill m_eResponseBtn before
                                    ' returning. Only the first button (OK) leads to printing, and
                                    ' the default is the second (Cancel) with a 30-second timeout.
                                    Dim objQuestionArgs As New QuestionArgs
                                    objQuestionArgs.m_ePromptType = QuestionArgs.ePromptType.eDialog
                                    objQuestionArgs.m_iTimeOut = 30
                                    objQuestionArgs.m_eDefaultBtn = frmPopupBase.eButtonSelected.eButton2
                                    objQuestionArgs.m_szTitle = "Merchant Receipt"
                                    objQuestionArgs.m_szPrompt = "Print Merchant Receipt"
                                    objQuestionArgs.m_arrButtons.Add("OK")
                                    objQuestionArgs.m_arrButtons.Add("Cancel")
                                    objQuestionArgs.m_eDefaultBtn = frmPopupBase.eButtonSelected.eButton2
                                    RaiseEvent OnQuestion(Me, objQuestionArgs)
                                    If objQuestionArgs.m_eResponseBtn = frmPopupBase.eButtonSelected.eButton1 Then
                                       ' Merchant and customer lines are printed through separate
                                       ' OnPrint events, each tagged with its receipt type.
                                       RaiseEvent OnPrint(Me, New PrintArgs(m_arrMerchantLines, "MERCHANT"))
                                    End If
                                 End If
                              Else
                                 LogData("No Merchant Receipt Lines")
                              End If
                              If m_arrCustomerLines.Count > 0 Then
                                 If m_objDevice.PromptForEFTCustomerReceipt = True Then
                                    Dim objQuestionArgs As New QuestionArgs
                                    objQuestionArgs.m_ePromptType = QuestionArgs.ePromptType.eDialog
                                    objQuestionArgs.m_iTimeOut = 30
                                    objQuestionArgs.m_eDefaultBtn = frmPopupBase.eButtonSelected.eButton2
                                    objQuestionArgs.m_szTitle = "Customer Receipt"
                                    objQuestionArgs.m_szPrompt = "Print Customer Receipt"
                                    objQuestionArgs.m_arrButtons.Add("OK")
                                    objQuestionArgs.m_arrButtons.Add("Cancel")
                                    RaiseEvent OnQuestion(Me, objQuestionArgs)
                                    If objQuestionArgs.m_eResponseBtn = frmPopupBase.eButtonSelected.eButton1 Then
                                       RaiseEvent OnPrint(Me, New PrintArgs(m_arrCustomerLines, "CUSTOMER"))
                                    End If
                                 End If
                              Else
                                 LogData("No Customer Receipt Lines")
                              End If
                           Else
                              LogData("EFT Printing is PDQ")
                           End If
                        End If
                        ' CompleteTrans runs for every pay-at-counter ticket report, even when no
                        ' device is set or nothing was printed. This ends the counter flow that
                        ' the approved outcome began.
                        CompleteTrans()
                        LogData("End Processing TicketReport PayAtCounter")
                     End If
                  Case ePacketType.eAdditionalDataRequest
                     iTimeoutSeconds = DEFAULT_TIMEOUT_SECONDS

                     LogData("AdditionalDataRequest " + CurrentTrack())

                     Dim szOutData As String = "<?xml version=""1.0"" encoding=""ISO-8859-1""?>"
                     szOutData += "<ADDITIONAL_DATA>"
                     ' Returns the report types queued by the last pay-at-table outcome, then a
                     ' closing END entry. For example, an approved non-split sale with PED
                     ' receipts gives TICKET, FINAL_REPORT, END.
                     For Each szItem As String In m_arrAditionalReports
                        szOutData += "<TYPE>" & szItem & "</TYPE>"
                     Next
                     szOutData += "<TYPE>END</TYPE>"
                     szOutData += "</ADDITIONAL_DATA>"
                     SendData(szOutData, objPacket.m_bTCPPacket)

                  Case ePacketType.eKeepAlive
                     Dim objXMLDoc As New Xml.XmlDocument
                     Dim objPacketResults As Xml.XmlNodeList
                     objXMLDoc.XmlResolver = Nothing
                     Try
                        objXMLDoc.LoadXml(objPacket.DataString)
                     Catch ex As Exception
                        objXMLDoc = Nothing
                     End Try
                     ' The TID code defaults to eight zeros when the packet cannot be parsed or
                     ' has no CODE attribute. With several TID elements, the last code found is
                     ' echoed.
                     Dim szIngenicoNo As String = "00000000"
                     If objXMLDoc IsNot Nothing Then
                        objPacketResults = objXMLDoc.GetElementsByTagName("TID")
                        If objPacketResults IsNot Nothing Then
                           For Each objNode As Xml.XmlNode In objPacketResults
                              Dim objAttrib As Xml.XmlAttribute = objNode.Attributes.GetNamedItem("CODE")
                              If objAttrib IsNot Nothing Then
                                 szIngenicoNo = objAttrib.Value
                              End If
                           Next
                        End If
                     End If
                     Dim szData As String = "<?xml version=""1.0"" encoding=""ISO-8859-1""?>"
                     ' The keep-alive reply echoes the terminal ID with OK and changes no session
                     ' state.
                     szData += "<TID CODE=""" + szIngenicoNo + """>OK</TID>"
                     SendData(szData, objPacket.m_bTCPPacket)

                  Case ePacketType.eBroadcastPacket
                     Dim objXMLDoc As New Xml.XmlDocument
                     Dim objPacketResults As Xml.XmlNodeList
                     Dim objArgs As StatusArgs = Nothing
                     objXMLDoc.XmlResolver = Nothing
                     Try
                        objXMLDoc.LoadXml(objPacket.DataString)
                     Catch ex As Exception
                        objXMLDoc = Nothing
                     End Try
                     iTimeoutSeconds = DEFAULT_TIMEOUT_SECONDS
                     ' Any broadcast switches the session to pay-at-counter, even one whose XML
                     ' fails to parse.
                     m_eMethod = eMethod.ePayAtCounter
                     If objXMLDoc IsNot Nothing Then
                        objPacketResults = objXMLDoc.GetElementsByTagName("BROADCAST")
                        If objPacketResults IsNot Nothing Then
                           For Each objNode As Xml.XmlNode In objPacketResults
                              Dim objAttrib1 As Xml.XmlAttribute = objNode.Attributes.GetNamedItem("CODE")
                              If objAttrib1 IsNot Nothing Then
                                 ' Each code maps to a status text passed on with the code. The
                                 ' third StatusArgs argument is True only for A9 and AA. Unknown
                                 ' codes leave the previous result in place, so the last
                                 ' recognised code among the BROADCAST elements is raised.
                                 Select Case objAttrib1.Value
                                    Case "A0"
                                       objArgs = New StatusArgs("CONNECTING", objAttrib1.Value, False)
                                    Case "A1"
                                       objArgs = New StatusArgs("CONNECTION MADE", objAttrib1.Value, False)
                                    Case "A2"
                                       objArgs = New StatusArgs("APPROVED", objAttrib1.Value, False)
                                    Case "A3"
                                       objArgs = New StatusArgs("DECLINED", objAttrib1.Value, False)
                                    Case "A4"
                                       objArgs = New StatusArgs("INSERT CARD", objAttrib1.Value, False)
                                    Case "A5"
                                       objArgs = New StatusArgs("CARD ERROR", objAttrib1.Value, False)
                                    Case "A6"
                                       objArgs = New StatusArgs("PROCESSING ERROR", objAttrib1.Value, False)
                                    Case "A7"
                                       objArgs = New StatusArgs("REMOVE CARD", objAttrib1.Value, False)
                                    Case "A8"
                                       objArgs = New StatusArgs("TRY AGAIN", objAttrib1.Value, False)
                                    Case "A9"
                                       objArgs = New StatusArgs("PRESENT CARD", objAttrib1.Value, True)
                                    Case "AA"
                                       objArgs = New StatusArgs("RE-PRESENT CARD", objAttrib1.Value, True)
                                    Case "AB"
                                       objArgs = New StatusArgs("CARD NOT SUPPORTED", objAttrib1.Value, False)
                                    Case "AC"
                                       objArgs = New StatusArgs("PRESENT ONLY ONE CARD", objAttrib1.Value, False)
                                    Case "AD"
                                       objArgs = New StatusArgs("PLEASE WAIT", objAttrib1.Value, False)
                                    Case "AE"
                                       objArgs = New StatusArgs("BAD SWIPE", objAttrib1.Value, False)
                                    Case "AF"
                                       objArgs = New StatusArgs("CARD EXPIRED", objAttrib1.Value, False)
                                    Case "B0"
                                       objArgs = New StatusArgs("DECLINED BY CARD", objAttrib1.Value, False)
                                    Case "B1"
                                       objArgs = New StatusArgs("PIN ENTRY", objAttrib1.Value, False)
                                    Case "B2"
                                       objArgs = New StatusArgs("CASHBACK AMOUNT ENTRY", objAttrib1.Value, False)
                                    Case "B3"
                                       objArgs = New StatusArgs("PAPER OUT", objAttrib1.Value, False)
                                 End Select
                              End If
                           Next
                        End If
                     End If
                     ' Only a recognised code raises OnBroadCastPacket and sets the broadcast
                     ' flag. Otherwise the packet is dropped without a reply.
                     If objArgs IsNot Nothing Then
                        RaiseEvent OnBroadCastPacket(Me, objArgs)
                        Me.m_bGotBroadcatPkt = True
                     End If

               End Select
            Else
               ' The log line shows the data, its length, and the computed and received checksums,
               ' for comparing a rejected packet.
               LogData("Invalid Checksum Data: " & objPacket.DataString & " Len: " & objPacket.DataString.Length & " calcd:" & objPacket.m_bCalcCheckSum & " got: " & objPacket.m_bCheckSumByte)
            End If
         End SyncLock
      End Sub

#End Region

   End Class ' cSession


End Class ' cIngenicoHosp
#End If
