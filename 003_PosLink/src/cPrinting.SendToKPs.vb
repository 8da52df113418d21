' Sends a transaction's items to KP and KV devices and reports the outcome in one
' cSendToKPsResult. SendToKPs first decides whether the transaction should print at all. It then
' collects the distinct intervals and KV ticket types from the items and works out the location,
' seating area and delivery location. After that it calls DoKPSendingProc and then
' DoKVSendingProc, and both fill the same ByRef result. DoKPSendingProc builds one cPrintDocument
' per KP number per interval and prints each in KP order. DoKVSendingProc builds QSR, KV2 and KV1
' documents per interval and ticket type and sends them. Afterwards sent flags may be reset and
' are copied onto the journal lines.
Imports EposDatabase
Imports CustomControl
Imports EposWebComms
Imports System.ComponentModel
Imports PosLink.cPrintDocument

Partial Public Class cPrinting
    ''' <summary>
    ''' Runs once for each interval in arrIntervals and, within that, once for each ticket type in
    ''' arrKVTicketTypes, so two intervals and two ticket types give four passes. Each pass builds
    ''' up to one QSR document, one KV2 document and any number of KV1 documents from the same item
    ''' list. It sends them in the order KV1, KV2, QSR and adds one to objRes.m_iKVDocPrinted for
    ''' each send that reports m_bOK. lHighestLineSequenceNo is ByRef and shared by every pass,
    ''' while the per-pass print sequence restarts at 0.
    ''' </summary>
    Public Shared Sub DoKVSendingProc(ByRef objRes As cPrinting.cSendToKPsResult, arrIntervals As ArrayList, objThisEcr As EposDatabase.cECRRec, objTransaction As EposDatabase.cTransaction, szCurrentIntervalTest As String, lIntervalBillNo As Long,
                                   lPrinterNo As Long, bOnlyPrintKPQtyGreaterThan1 As Boolean, bPrintIntervalsOnly As Boolean, objCurrentClerk As cClerkRec, bOnlyPrintKPCondimentQtyGreaterThan1 As Boolean, objSeatAreaKPMappingRec As cSeatingAreasPrinterAssignMentRec, szWebOrderTextDescription As String,
                                   objSeatingAreaRec As cSeatingAreasRec, objCurrencySettings As cGlobalSettings.cCurrencySettings, szDeliveryLocation As String, enumLocalOptions As eKPLocalSendOptions, iReceiptPrinterNo As Integer, bOnThread As Boolean, szAppPath As String, szLocation As String, bFinal As Boolean, ByRef lHighestLineSequenceNo As Long, bDontMerge As Boolean, arrKVTicketTypes As ArrayList)
        ' One options record is made for the whole call and handed to every document builder
        ' below.
        Dim objKPKVOptionsRecord As New cKPKVOptions
        ' Covers are read once, before the loops, and the same count goes into every document.
        Dim bCovers As Integer = objTransaction.Covers(False)
        Dim lInterval As Long
        Dim iKVTicketType As Integer
        Dim colKV1Docs As Collection
        Dim colQSRDocs As Collection
        Dim colKV1PODocs As Collection
        Dim objCurrentPODoc As cKVDocument
        Dim objQSRDoc As cKVDocument
        Dim lThisPrintSequence As Long
        Dim arrNonKVSentItems As ArrayList
        Dim objPrintGroup As cPrintGroup
        Dim arrPrintGroupCache As ArrayList
        Dim colPrintGroupCache As Collection
        Dim objPrintGroupRec As cPrintGroupRec
        Dim objCurrentKV1Doc As cKVDocument


        For Each lInterval In arrIntervals
            For Each iKVTicketType In arrKVTicketTypes
                ' Fresh collections each pass; the QSR and KV2 collections get at most one entry
                ' per pass, keyed by the interval number, so those keys cannot collide.
                colKV1Docs = New Collection
                colQSRDocs = New Collection
                colKV1PODocs = New Collection
                objCurrentPODoc = Nothing
                objQSRDoc = Nothing
                lThisPrintSequence = 0
                ' Items for this interval and ticket type; the same list feeds all three document
                ' builders.
                arrNonKVSentItems = GetKPPluArray(objThisEcr, objTransaction, lInterval, szCurrentIntervalTest, lIntervalBillNo, iKVTicketType)

                ' Nothing from MakeQSRDocument means no QSR ticket for this pass, and its
                ' collection stays empty.
                objQSRDoc = MakeQSRDocument(objTransaction, objThisEcr, bCovers, objCurrentClerk, szLocation, objSeatingAreaRec, bOnlyPrintKPQtyGreaterThan1, bOnlyPrintKPCondimentQtyGreaterThan1, objKPKVOptionsRecord, bFinal, arrNonKVSentItems, lInterval, enumLocalOptions, objSeatAreaKPMappingRec, iKVTicketType)

                If Not objQSRDoc Is Nothing Then
                    colQSRDocs.Add(objQSRDoc, CStr(lInterval))
                End If

                ' Built before the KV1 documents; lThisPrintSequence and lHighestLineSequenceNo
                ' reach this builder first and are then handed on to MakeKV1Documents.
                objCurrentPODoc = MakeKV2Document(objTransaction, objThisEcr, bCovers, objCurrentClerk, szLocation, objSeatingAreaRec, bOnlyPrintKPQtyGreaterThan1, bOnlyPrintKPCondimentQtyGreaterThan1, objKPKVOptionsRecord, bFinal, arrNonKVSentItems, lInterval, lThisPrintSequence, lHighestLineSequenceNo, enumLocalOptions, objSeatAreaKPMappingRec, False, szDeliveryLocation, bDontMerge, iKVTicketType)

                If Not objCurrentPODoc Is Nothing Then
                    colKV1PODocs.Add(objCurrentPODoc, CStr(lInterval))
                End If

                ' Adds any KV1 documents to colKV1Docs; it may add none, in which case the KV1
                ' send loop is skipped.
                MakeKV1Documents(colKV1Docs, objTransaction, objThisEcr, bCovers, objCurrentClerk, szLocation, objSeatingAreaRec, bOnlyPrintKPQtyGreaterThan1, bOnlyPrintKPCondimentQtyGreaterThan1, objKPKVOptionsRecord, bFinal, arrNonKVSentItems, lInterval, lThisPrintSequence, lHighestLineSequenceNo, enumLocalOptions, objSeatAreaKPMappingRec, iKVTicketType)

                ' Print group records are copied into a collection keyed by the group number as a
                ' string, which SortKPItems uses to order lines; the cPrintGroup stays open until
                ' the end of the pass.
                objPrintGroup = New cPrintGroup()
                arrPrintGroupCache = objPrintGroup.PrintOrderCache
                colPrintGroupCache = New Collection
                For Each objPrintGroupRec In arrPrintGroupCache
                    colPrintGroupCache.Add(objPrintGroupRec, CStr(objPrintGroupRec.m_lPrintGroupNo))
                Next

                If Not colKV1Docs Is Nothing Then
                    If colKV1Docs.Count > 0 Then
                        ' Each KV1 document is consolidated before sorting, and its KV number is
                        ' added to m_arrKVsUsed once, before sending, so it is recorded even when
                        ' the send fails.
                        For Each objCurrentKV1Doc In colKV1Docs
                            objCurrentKV1Doc.ConsolidateItems()
                            objCurrentKV1Doc.SortKPItems(colPrintGroupCache)
                            If Not objRes.m_arrKVsUsed.Contains(objCurrentKV1Doc.KVNo) Then
                                objRes.m_arrKVsUsed.Add(objCurrentKV1Doc.KVNo)
                            End If
                            ' KV1 documents pass False as the last SendToKV argument, while the
                            ' KV2 and QSR documents below pass True.
                            If objCurrentKV1Doc.SendToKV(szAppPath, objThisEcr, True, True, False).m_bOK Then
                                objRes.m_iKVDocPrinted = objRes.m_iKVDocPrinted + 1
                            End If
                        Next
                    End If
                End If

                If Not colKV1PODocs Is Nothing Then
                    ' objCurrentPODoc is reused as the loop variable; the collection holds at most
                    ' the one KV2 document of this pass.
                    For Each objCurrentPODoc In colKV1PODocs
                        If colKV1PODocs.Count > 0 Then
                            If Not objCurrentPODoc Is Nothing Then
                                If objCurrentPODoc.SendToKV(szAppPath, objThisEcr, True, True, True).m_bOK Then
                                    objRes.m_iKVDocPrinted = objRes.m_iKVDocPrinted + 1
                                End If
                            End If
                        End If
                    Next
                End If

                If Not colQSRDocs Is Nothing Then
                    If colQSRDocs.Count > 0 Then
                        For Each objQSRDoc In colQSRDocs
                            If Not objQSRDoc Is Nothing Then
                                If objQSRDoc.SendToKV(szAppPath, objThisEcr, True, True, True).m_bOK Then
                                    objRes.m_iKVDocPrinted = objRes.m_iKVDocPrinted + 1
                                End If
                            End If
                        Next
                    End If
                End If
                ' Closed only after all sends of the pass, so a new cPrintGroup is opened and
                ' closed for every interval and ticket type.
                objPrintGroup.Close()
            Next
        Next
    End Sub


    ''' <summary>
    ''' For each interval, walks the items in order and adds each one to the document of every
    ''' enabled KP that wants it, then prints the finished documents in KP order 1 to 16. Documents
    ''' are cached by KP number in colPrinterDocRec, so all lines for one KP in one interval go on
    ''' one ticket. Every item with a KPSendNo above 0 is also written onto
    ''' objRes.m_objConsolidatedDoc, which is created on first use and is not printed by this
    ''' method.
    ''' </summary>
    Public Shared Sub DoKPSendingProc(ByRef objRes As cPrinting.cSendToKPsResult, arrIntervals As ArrayList, objThisEcr As EposDatabase.cECRRec, objTransaction As EposDatabase.cTransaction, szCurrentIntervalTest As String, lIntervalBillNo As Long,
                                   lPrinterNo As Long, bOnlyPrintKPQtyGreaterThan1 As Boolean, bPrintIntervalsOnly As Boolean, objCurrentClerk As cClerkRec, bOnlyPrintKPCondimentQtyGreaterThan1 As Boolean, objSeatAreaKPMappingRec As cSeatingAreasPrinterAssignMentRec, szWebOrderTextDescription As String,
                                   objSeatingAreaRec As cSeatingAreasRec, objCurrencySettings As cGlobalSettings.cCurrencySettings, szDeliveryLocation As String, enumLocalOptions As eKPLocalSendOptions, iReceiptPrinterNo As Integer, bOnThread As Boolean, szAppPath As String)
        Dim lInterval As Long
        Dim objPrinterRec As cPrintersRec
        Dim objPrinters As cPrinters
        Dim colPrinterDocRec As Collection
        Dim objKPKVOptionsRecord As cKPKVOptions
        Dim bOK As Boolean
        Dim arrLineItems As ArrayList
        Dim iLine As Integer
        Dim objTransItem As cTransItem
        Dim iKPNo As Integer
        Dim objPrinter As cPrintDocument
        Dim objPrintGroup As cPrintGroup
        Dim arrPrintGroupCache As ArrayList
        Dim colPrintGroupCache As Collection
        Dim objPrintGroupRec As cPrintGroupRec
        Dim iKP As Integer

        For Each lInterval In arrIntervals
            ' A new printer list, document cache and options record per interval, so each interval
            ' gets its own tickets.
            objPrinters = New cPrinters
            colPrinterDocRec = New Collection
            objKPKVOptionsRecord = New cKPKVOptions
            ' The KP path asks for items with ticket type -1 for every interval, whereas the KV
            ' path passes each real ticket type.
            arrLineItems = GetKPPluArray(objThisEcr, objTransaction, lInterval, szCurrentIntervalTest, lIntervalBillNo, -1)

            For iLine = 0 To arrLineItems.Count - 1

                objTransItem = DirectCast(arrLineItems(iLine), cTransItem)
                'find out which printer to print to
                iKPNo = objTransItem.KPSendNo


                ' The consolidated document is created only once, with the KP number of the first
                ' item that reaches here; later items go onto that same document, whatever their
                ' KPSendNo.
                If iKPNo > 0 Then
                    If objRes.m_objConsolidatedDoc Is Nothing Then
                        CreateKPDoc(objRes.m_objConsolidatedDoc,
                                    lPrinterNo,
                                    objTransaction, lInterval, iKPNo,
                                    szCurrentIntervalTest,
                                    bPrintIntervalsOnly, lIntervalBillNo,
                                    objCurrentClerk, szWebOrderTextDescription,
                                    objSeatingAreaRec, objKPKVOptionsRecord, objCurrencySettings.CurrencySymbol, szDeliveryLocation)

                    End If
                    OutPutKPLine(objRes.m_objConsolidatedDoc, arrLineItems, objTransItem, objRes, iLine, iKPNo, bOnlyPrintKPQtyGreaterThan1, bOnlyPrintKPCondimentQtyGreaterThan1, objKPKVOptionsRecord, objCurrencySettings.CurrencySymbol)

                End If
                ' All 16 KP numbers are checked independently, so one item can print on several
                ' KPs; iKPNo is reused as the loop variable and no longer holds KPSendNo.
                For iKPNo = 1 To 16
                    If DeviceEnabled(objThisEcr, cKPKVOptions.ePrinterRecType.KP, iKPNo) Then
                        If objTransItem.WantKPSend(iKPNo) Then
                            ' Marked sent as soon as an enabled KP wants the item, even when no
                            ' document can be created for that KP; what the KP then holds is
                            ' recorded, so the next ticket leaves the line out until it changes (a
                            ' local copy, sent before the KPs' own send, is not recorded).
                            objTransItem.SentToKPKV = True
                            ' An error-corrected line records the negative quantity, so a send
                            ' quantity of 2 is stored as -2 for that KP.
                            If enumLocalOptions <> eKPLocalSendOptions.eSendToKPSLocal Then objTransItem.SetLastSentKPQty(iKPNo, If(objTransItem.ErrorCorrected, -objTransItem.KPSendQty, objTransItem.KPSendQty))
                            objPrinter = Nothing
                            ' A cached document is reused; otherwise the printer is resolved and
                            ' checked. When the check fails nothing is cached, so every later item
                            ' for the same KP repeats the check and is also skipped.
                            If Not colPrinterDocRec.Contains(iKPNo.ToString) Then
                                bOK = True
                                ' GetKPNo turns the KP number into a printer number, using the
                                ' seating area mapping record passed in.
                                lPrinterNo = GetKPNo(iKPNo, objThisEcr, objSeatAreaKPMappingRec)
                                ' For a local send, a KP that has a KV mapping is printed on the
                                ' receipt printer instead; with no ECR the printer becomes 0 and
                                ' the check below fails.
                                If enumLocalOptions = eKPLocalSendOptions.eSendToKPSLocal Then
                                    If GetKpKvMapping(cKPKVOptions.ePrinterRecType.KP, iKPNo, objKPKVOptionsRecord, objThisEcr) > 0 Then
                                        'need to force it to the receipt printer
                                        If Not objThisEcr Is Nothing Then
                                            lPrinterNo = iReceiptPrinterNo
                                        Else
                                            lPrinterNo = 0
                                        End If
                                    End If
                                End If

                                ' A document is made only when the printer number is above 0, the
                                ' printer is found in the printer cache and TransTypeAllowed
                                ' accepts this transaction for the KP.
                                If lPrinterNo > 0 Then
                                    objPrinterRec = objPrinters.FindCache(CInt(lPrinterNo))
                                    If Not objPrinterRec Is Nothing Then
                                        If Not TransTypeAllowed(objTransaction, cKPKVOptions.ePrinterRecType.KP, iKPNo) Then
                                            bOK = False
                                        End If
                                    Else
                                        bOK = False
                                    End If
                                Else
                                    bOK = False
                                End If

                                If bOK Then
                                    CreateKPDoc(objPrinter,
                                              lPrinterNo,
                                              objTransaction, lInterval, iKPNo,
                                              szCurrentIntervalTest,
                                              bPrintIntervalsOnly, lIntervalBillNo,
                                              objCurrentClerk, szWebOrderTextDescription,
                                              objSeatingAreaRec, objKPKVOptionsRecord, objCurrencySettings.CurrencySymbol, szDeliveryLocation)
                                    ' Cached under the KP number, not the printer number, so two
                                    ' KPs mapped to one printer still get separate documents.
                                    colPrinterDocRec.Add(objPrinter, iKPNo.ToString)
                                End If
                            Else
                                objPrinter = CType(colPrinterDocRec.Item(iKPNo.ToString), cPrintDocument)
                            End If
                            If Not objPrinter Is Nothing Then
                                OutPutKPLine(objPrinter, arrLineItems, objTransItem, objRes, iLine, iKPNo, bOnlyPrintKPQtyGreaterThan1, bOnlyPrintKPCondimentQtyGreaterThan1, objKPKVOptionsRecord, objCurrencySettings.CurrencySymbol)
                            End If
                        End If
                    End If
                Next
            Next
            ' The print group cache is built only when at least one document exists; the
            ' collection copy stays usable after the cPrintGroup is closed.
            If colPrinterDocRec.Count > 0 Then
                objPrintGroup = New cPrintGroup()
                arrPrintGroupCache = objPrintGroup.PrintOrderCache
                colPrintGroupCache = New Collection()
                For Each objPrintGroupRec In arrPrintGroupCache
                    colPrintGroupCache.Add(objPrintGroupRec, CStr(objPrintGroupRec.m_lPrintGroupNo))
                Next
                objPrintGroup.Close()

                ' Prints in ascending KP number, not in the order the documents were created.
                For iKP = 1 To 16
                    If colPrinterDocRec.Contains(iKP.ToString) Then
                        objPrinter = CType(colPrinterDocRec(iKP.ToString), cPrintDocument)
                        Dim szPrinterName As String = ""
                        ' When the printer record is missing, the name falls back to the localised
                        ' word for printer followed by the number.
                        objPrinterRec = objPrinters.FindCache(CInt(objPrinter.PrinterNo))
                        If Not objPrinterRec Is Nothing Then
                            szPrinterName = objPrinterRec.Description
                        Else
                            szPrinterName = cUsrTxt.Txt("Printer") & " " & CStr(objPrinter.PrinterNo)
                        End If
                        objPrinters.Close()
                        ' The condiment fixes run before ConsolidateItems and SortKPItems, so
                        ' consolidation and sorting work on the moved lines; both consolidation
                        ' switches come from global flags.
                        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.FlgOptCONDSTONEWGROUP) Then
                            'wants condiment moving if in different KP Groups
                            objPrinter.FixCondimentInDifferentGroups()
                        End If
                        objPrinter.FixLastCondiment()
                        objPrinter.ConsolidateItems(objCurrencySettings.CurrencySymbol,
                                                    cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.FlgOptCONCATCONSOLIDATIONS),
                                                    cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.FlgOptCONSOLIDATEKPKV2CONDSINCLUDE))

                        ' Sorted by the transaction's seats and the print group order, then a
                        ' blank line separates the items from what follows.
                        objPrinter.SortKPItems(objTransaction.GetSeats(), colPrintGroupCache)
                        objPrinter.AddBlankLine()
                        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.FlgOptPrintSpacesAboveWith) Then
                            ' With this option a second KP header is printed after the items,
                            ' passing 0, empty and False values instead of this interval's
                            ' details.
                            PrintKPHeader(objTransaction, objPrinter, 0, String.Empty, False, 0, szWebOrderTextDescription, objSeatingAreaRec, objKPKVOptionsRecord.FindCache(cKPKVOptions.ePrinterRecType.KP, iKP))
                        End If
                        ' The footer names the KP number and printer, so KP 3 on a printer
                        ' described as Grill gets "KP:3 Grill".
                        AddKPFooterLines(objPrinter, objTransaction, objThisEcr, "KP:" & iKP.ToString & " " & szPrinterName)
                        objPrinter.SendLogo = False
                        ' The result record starts as a success on the document's printer with no
                        ' redirect; only the synchronous branch below can change it.
                        Dim objOK As New cSendToKPsResult.cKPResult
                        objOK.m_szError = String.Empty
                        objOK.m_eRedirectMethodUsed = cPrinters.eNumBackupMethod.None

                        objOK.m_lPrinterUsed = objPrinter.PrinterNo
                        objOK.m_lOriginalPrinter = objPrinter.PrinterNo

                        ' On a thread only the returned Boolean is used, so a failure there adds
                        ' no error text and the record stays as initialised.
                        If bOnThread Then
                            If objPrinter.PrintOnThread(szAppPath, objThisEcr) Then
                                objRes.m_iKPDocPrinted += 1
                            End If
                        Else
                            Dim szError As String = String.Empty
                            ' The error text comes back through szError; objRes.m_szError keeps
                            ' the text of the latest failing KP.
                            If objPrinter.Print(szAppPath, objThisEcr, True, szError, 2) Then
                                objRes.m_iKPDocPrinted += 1
                            Else
                                objOK.m_bError = True
                                objOK.m_szError = szError

                                objRes.m_szError = szError
                            End If

                            ' The printer number and redirect method are read again after Print,
                            ' so any change Print made to them is reported, while
                            ' m_lOriginalPrinter keeps the value from before printing.
                            objOK.m_lPrinterUsed = objPrinter.PrinterNo
                            objOK.m_eRedirectMethodUsed = objPrinter.RedirectMethodUsed

                        End If

                        Dim iArrStart As Integer

                        ' The array grows by one per document: Nothing gives index 0 and length 1,
                        ' and a length of 3 gives index 3 and length 4.
                        If objRes.m_arrKPResults Is Nothing Then
                            iArrStart = 0
                        Else
                            iArrStart = objRes.m_arrKPResults.Length
                        End If

                        ReDim Preserve objRes.m_arrKPResults(iArrStart)
                        objRes.m_arrKPResults(iArrStart) = objOK
                        ' m_arrKPsUsed holds distinct printer numbers, so two KPs on one printer
                        ' add one entry.
                        If Not objRes.m_arrKPsUsed.Contains(objPrinter.PrinterNo) Then
                            objRes.m_arrKPsUsed.Add(objPrinter.PrinterNo)
                        End If
                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns a cSendToKPsResult whose m_bRet equals AnyThingSent at the end. Nothing is sent in
    ''' three cases: when the transaction is Nothing (m_szError becomes "No Transaction"), when it
    ''' is wastage without FlgOptPrintKPsWithWastage, or when the track type check below rejects it.
    ''' </summary>
    Public Shared Function SendToKPs(objJournal As CustomJournal, ByRef objTransaction As cTransaction, bFromQuickSend As Boolean, enumLocalOptions As eKPLocalSendOptions, iReceiptPrinterNo As Integer, bPrintIntervalsOnly As Boolean, bOnThread As Boolean, szAppPath As String, objThisEcr As cECRRec, ByRef objCurrentClerk As cClerkRec, szWebOrderTextDescription As String, bFinal As Boolean) As cSendToKPsResult
        Dim retVal As New cSendToKPsResult
        retVal.m_szError = String.Empty
        Dim bWantToPrint As Boolean = False
        Dim iKP As Integer
        Dim iKV As Integer
        Dim objTransItem As cTransItem
        Dim iLine As Integer
        Dim lPrinterNo As Long
        Dim objLoc As cLocations
        Dim objLocRec As cLocationsRec
        Dim szLocation As String
        Dim lChitNo As Long
        Dim szChitPrefix As String
        Dim objSeatingAreaRec As cSeatingAreasRec
        Dim objSeatingAreaPrinterRec As cSeatingAreasPrinterAssignMentRec
        Dim lThisPrintSequence As Long
        Dim szLocalDeliveryLocation As String
        Dim arrAllIntervals As ArrayList
        Dim arrAllTicketTypes As ArrayList
        Dim objPrintGroup As cPrintGroup
        Dim bOnlyPrintKPQtyGreaterThan1 As Boolean
        Dim bOnlyPrintKPCondimentQtyGreaterThan1 As Boolean
        Dim iKVTicketType As Integer
        Dim objCurrencySettings As cGlobalSettings.cCurrencySettings
        Dim bDeliveryLocationScenario As Boolean
        Dim objDeliveryLocationMappingsRec As cDeliveryLocationMappings.cDeliveryLocationMappingsRec

        ' Currency settings are read once, and their CurrencySymbol is handed to every KP document
        ' and line.
        objCurrencySettings = New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.IFRS)


        If Not objTransaction Is Nothing Then
            If objTransaction.WastageFlags.IsWastage Then
                'only want to print with wastage if flag set
                If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.FlgOptPrintKPsWithWastage) Then
                    bWantToPrint = True
                Else
                    bWantToPrint = False
                End If
            Else
                bWantToPrint = True
            End If
            If bWantToPrint Then
                'depenmding on the track type and the track options may want to stop P&L printing
                If Not bFromQuickSend Then

                    ' Quick sends skip this check. Otherwise printing goes ahead when none of the
                    ' three DoNotPrintAt flags is set; when any are set, it goes ahead only if the
                    ' track type matches one of the set flags. With the Bill and Table flags set,
                    ' a Covers transaction gets iCheckValue 2 and is not printed, while a Table
                    ' one is printed.
                    bWantToPrint = False
                    Dim iCheckValue As Integer = 0

                    If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.FlgOptDoNotPrintAtBill) Then
                        If objTransaction.TrackType = cTransaction.eTrackType.BillNo Then
                            bWantToPrint = True
                        End If
                        iCheckValue += 1
                    End If


                    If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.FlgOptDoNotPrintAtCovers) Then
                        If objTransaction.TrackType = cTransaction.eTrackType.Covers Then
                            bWantToPrint = True
                        End If
                        iCheckValue += 1
                    End If

                    If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.FlgOptDoNotPrintAtTable) Then
                        If objTransaction.TrackType = cTransaction.eTrackType.Table Then
                            bWantToPrint = True
                        End If
                        iCheckValue += 1
                    End If

                    If iCheckValue = 0 Then
                        bWantToPrint = True
                    End If

                End If

            End If
        Else
            retVal.m_szError = "No Transaction"
        End If

        If bWantToPrint Then
            objLoc = New cLocations
            objLocRec = Nothing
            szLocation = String.Empty
            szChitPrefix = String.Empty
            lChitNo = 0
            objSeatingAreaRec = Nothing
            objSeatingAreaPrinterRec = Nothing
            lThisPrintSequence = 0
            szLocalDeliveryLocation = String.Empty
            bDeliveryLocationScenario = False


            ' Only ECR number 95 uses the transaction's delivery location. A code found in the
            ' delivery location mappings is replaced by its mapped location, and a non-empty
            ' result sets bDeliveryLocationScenario, which is passed to the KV sending as
            ' bDontMerge.
            If Not objThisEcr Is Nothing Then
                If objThisEcr.EcrNo = 95 Then
                    szLocalDeliveryLocation = objTransaction.DeliveryLocation
                    If szLocalDeliveryLocation.Length > 0 Then
                        'lest see if this is a mapped one to a real delivery location
                        objDeliveryLocationMappingsRec = New cDeliveryLocationMappings().FindCacheFromCode(szLocalDeliveryLocation)
                        If Not objDeliveryLocationMappingsRec Is Nothing Then
                            szLocalDeliveryLocation = objDeliveryLocationMappingsRec.DeliveryLocation
                        End If
                        If szLocalDeliveryLocation.Length > 0 Then
                            bDeliveryLocationScenario = True
                        End If
                    End If
                End If
            End If

            arrAllIntervals = New ArrayList
            arrAllTicketTypes = New ArrayList

            objPrintGroup = New cPrintGroup

            ' One pass over the items collects the distinct KV ticket types, the distinct
            ' intervals and whether any KP or KV sending is needed.
            For iLine = 0 To objTransaction.TransItems.Items.Count - 1

                objTransItem = DirectCast(objTransaction.TransItems.Item(iLine), cTransItem)

                If Not objTransItem Is Nothing Then
                    ' The ticket type is 0 for an item with no print group or whose group is not
                    ' in the cache.
                    iKVTicketType = 0
                    If objTransItem.PrinterGroup > 0 Then

                        Dim objThisPrintGroupCacheRec As cPrintGroupRec = objPrintGroup.FindCache(CLng(objTransItem.PrinterGroup))
                        If Not objThisPrintGroupCacheRec Is Nothing Then
                            iKVTicketType = objThisPrintGroupCacheRec.KVTicketType
                        End If
                    End If

                    If Not arrAllTicketTypes.Contains(iKVTicketType) Then
                        arrAllTicketTypes.Add(iKVTicketType)
                    End If

                    ' With bPrintIntervalsOnly, interval numbers of 0 or below are left out of the
                    ' list, so no sending pass is made for them.
                    If bPrintIntervalsOnly Then
                        'just interavls
                        If objTransItem.IntervalNumber > 0 Then
                            If Not arrAllIntervals.Contains(objTransItem.IntervalNumber) Then
                                arrAllIntervals.Add(objTransItem.IntervalNumber)
                            End If
                        End If
                    Else
                        'want all intervals
                        If Not arrAllIntervals.Contains(objTransItem.IntervalNumber) Then
                            arrAllIntervals.Add(objTransItem.IntervalNumber)
                        End If
                    End If
                    ' Held items count only when bFinal. Each flag is set by the first item that
                    ' wants any of the 16 devices, and the scan for that flag stops there.
                    If Not retVal.m_bNeedsKVSending Then
                        If bFinal Then
                            For iKV = 1 To 16
                                If objTransItem.WantKVSend(iKV) Then
                                    retVal.m_bNeedsKVSending = True
                                    Exit For
                                End If
                            Next
                        Else
                            If Not objTransItem.ItemHeld Then
                                For iKV = 1 To 16
                                    If objTransItem.WantKVSend(iKV) Then
                                        retVal.m_bNeedsKVSending = True
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                    End If
                    If Not retVal.m_bNeedsKPSending Then
                        If bFinal Then
                            For iKP = 1 To 16
                                If objTransItem.WantKPSend(iKP) Then
                                    retVal.m_bNeedsKPSending = True
                                    Exit For
                                End If
                            Next
                        Else
                            If Not objTransItem.ItemHeld Then
                                For iKP = 1 To 16
                                    If objTransItem.WantKPSend(iKP) Then
                                        retVal.m_bNeedsKPSending = True
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
            Next

            ' With no items the ticket type list gets -1, so it is never empty; the interval list
            ' stays empty in that case, so the send loops make no passes.
            If arrAllTicketTypes.Count = 0 Then
                arrAllTicketTypes.Add(-1)
            End If

            ' A local KP send clears m_bNeedsKVSending, but DoKVSendingProc is still called below.
            Select Case enumLocalOptions
                Case eKPLocalSendOptions.eSendToKPSLocal
                    retVal.m_bNeedsKVSending = False
            End Select

            bOnlyPrintKPQtyGreaterThan1 = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.PrintOnlyKPQTYOver1)
            bOnlyPrintKPCondimentQtyGreaterThan1 = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.Print1KPCondimentOver1)

            ' The location text is the location record's description, or else the localised word
            ' for location plus the ECR's location number; without an ECR it stays empty.
            If Not objThisEcr Is Nothing Then
                objLocRec = objLoc.FindCache(objThisEcr.EcrLocation)
            End If
            If Not objLocRec Is Nothing Then
                szLocation = objLocRec.m_szDescription
            ElseIf Not objThisEcr Is Nothing Then
                szLocation = cUsrTxt.Txt("Location") & " " & objThisEcr.EcrLocation
            End If

            ' The seating area and its printer assignment, both Nothing before this call, are
            ' passed on to both send procedures.
            InitSeatingArea(objTransaction, objThisEcr, objSeatingAreaRec, objSeatingAreaPrinterRec)

            ' Arguments are positional; the quantity options fill bOnlyPrintKPQtyGreaterThan1 and
            ' bOnlyPrintKPCondimentQtyGreaterThan1, as in RealTimeKVSend. szChitPrefix and
            ' lChitNo are still empty and 0 here, and lPrinterNo has never been assigned, so it is
            ' 0.
            DoKPSendingProc(retVal, arrAllIntervals, objThisEcr, objTransaction, szChitPrefix, lChitNo, lPrinterNo, bOnlyPrintKPQtyGreaterThan1, bPrintIntervalsOnly, objCurrentClerk, bOnlyPrintKPCondimentQtyGreaterThan1, objSeatingAreaPrinterRec, szWebOrderTextDescription, objSeatingAreaRec, objCurrencySettings, szLocalDeliveryLocation, enumLocalOptions, iReceiptPrinterNo, bOnThread, szAppPath)
            ' KV sending runs after KP sending and fills the same result. lThisPrintSequence
            ' starts at 0 and is passed ByRef as the highest line sequence, and
            ' bDeliveryLocationScenario goes in as bDontMerge.
            DoKVSendingProc(retVal, arrAllIntervals, objThisEcr, objTransaction, szChitPrefix, lChitNo, lPrinterNo, bOnlyPrintKPQtyGreaterThan1, bPrintIntervalsOnly, objCurrentClerk, bOnlyPrintKPCondimentQtyGreaterThan1, objSeatingAreaPrinterRec, szWebOrderTextDescription, objSeatingAreaRec, objCurrencySettings, szLocalDeliveryLocation, enumLocalOptions, iReceiptPrinterNo, bOnThread, szAppPath, szLocation, bFinal, lThisPrintSequence, bDeliveryLocationScenario, arrAllTicketTypes)


            ' Runs after both sends, so with this option the sent flags set during sending are
            ' cleared again.
            If enumLocalOptions = eKPLocalSendOptions.eSendToNoWhereLocallyOrPrint Then
                'need to reset the sent flags from the transaction so stops partial partial scenarios.
                ResetKPSend(objTransaction)
                ResetKVSend(objTransaction)
            End If

            'change to journal items too.

            If Not objJournal Is Nothing Then
                Dim objJournalItem As CustomJournal.CJournalItem
                Dim objTransItem2 As EposDatabase.cTransItem
                ' Copies each transaction item's SentToKPKV onto its journal line, matched by
                ' VisibleKey; error-corrected lines and ALTTOTAL lines keep their current value.
                For Each objJournalItem In objJournal.Items
                    If Not objJournalItem Is Nothing Then
                        If objJournalItem.JournalLineType = CustomJournal.CJournalItem.eJournalLineType.TransLine Then
                            If Not objJournalItem.ErrorCorrected AndAlso objJournalItem.LineType <> CustomJournal.eLineTypes.ALTTOTAL Then
                                objTransItem2 = objTransaction.FindItem(objJournalItem.VisibleKey)
                                If Not objTransItem2 Is Nothing Then
                                    objJournalItem.SentToKPKV = objTransItem2.SentToKPKV
                                End If
                            End If
                        End If
                    End If

                Next
            End If

            ' Set whenever nothing was sent, replacing any printer error text stored earlier.
            If Not retVal.AnyThingSent Then
                retVal.m_szError = "No KP Docs Created"
            End If

        Else
            retVal.m_bRet = True
        End If


        ' m_bRet always ends as AnyThingSent, including when bWantToPrint was False.
        retVal.m_bRet = retVal.AnyThingSent

        Return retVal
    End Function
End Class
