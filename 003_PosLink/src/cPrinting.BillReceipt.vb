' Builds a bill, receipt or related slip (EFT, rooms, seat view, no-sale, wastage and others) for
' one transaction as a cPrintDocument and, unless the caller only wants the document, prints or
' emails it. Before building anything, PrintBillReceipt reads the cover and service-charge
' options. On bills it may also recalculate subtotal adjustments and deposit charges, split the
' amount due into per-bill shares and stamp first bill-print times on the items. It then loops
' once per requested bill, adding the header, transaction-info block, items, taxes, totals,
' medias, statements, footers and barcodes through the class's other Print, Add and OutPut
' helpers. The returned cPrintResult says whether the transaction was changed, whether printing or
' emailing failed, and holds the last document built.
Imports System.IO
Imports EposDatabase

Partial Public Class cPrinting

    ''' <summary>
    ''' The caller should check TransactionAdjusted on the result: it is raised when this method
    ''' changed the transaction through subtotal adjustments, deposit charges or new bill-print
    ''' stamps, so the caller knows to persist it. objTrans must be non-null; otherwise only an
    ''' error message comes back. lNumberofBills sets how many documents are built; each pass
    ''' replaces the previous one, so PrintDocument holds only the last. With lNumberofBills of zero
    ''' or less the bill loop never runs and PrintDocument stays Nothing. szRoomNo and szRoomName
    ''' are ByVal, so overwriting them from a room line affects only this call.
    ''' </summary>
    Private Shared Function PrintBillReceipt(ByRef objJournal As CustomControl.CustomJournal _
                             , ByRef objTrans As EposDatabase.cTransaction _
                             , ByVal eType As cPrinting.ePrintType _
                             , ByVal lNumberofBills As Integer _
                             , ByVal bPrintBarCodeBillNo As Boolean _
                             , ByVal bRecordTextFile As Boolean _
                             , ByVal bReceiptIsOn As Boolean _
                             , ByVal bPrintExtra As Boolean _
                             , ByRef objCurrentClerk As EposDatabase.cClerkRec _
                             , ByVal bReturnPrintDocOnly As Boolean _
                             , ByVal iReceiptPrinterNo As Integer _
                             , ByVal eStubOptions As cPrinting.eStubPrintOptions _
                             , ByVal bPrintOnThread As Boolean _
                             , ByVal iDuplicateCopies As Integer _
                             , ByVal lCurrentTransNo As Long _
                             , ByVal eTaxFormat As cPrinting.eNumTaxFormat _
                             , ByVal bPrintLoyalty As Boolean _
                             , ByVal szWebOrderTextDescription As String _
                             , ByVal lClerkManagerOverride As Long _
                             , ByRef objRearForm As CustomControl.frmRearScreen _
                             , ByVal bUnattended As Boolean _
                             , ByVal bPreview As Boolean _
                             , ByVal objThisEcr As EposDatabase.cECRRec _
                             , ByVal eSendType As eNumSendType _
                             , ByVal szEmailAddress As String _
                             , ByVal bPrintPrices As Boolean _
                             , ByVal dtDateTime As Date _
                             , ByVal bInternetOK As Boolean _
                             , ByVal szRoomNo As String _
                             , ByVal szRoomName As String _
                             , ByVal objRearDisplay As EposDatabase.cRearDisplay _
                             , ByVal objCCTVDevice As EposDatabase.cCCTVDevice _
                             , ByVal objSalesBroadcast As EposDatabase.cSalesBroadcast _
                             , ByVal iSeatNo As Integer _
                             , ByVal bCalcSubTotalAdjustments As Boolean _
                             , ByVal bForEFT As Boolean) As cPrintResult

        ' Bill loop counter. It doubles as the index into col_BillTotals, a VB Collection whose
        ' Item is 1-based, so bill 1 reads the first share and bill N the last.
        Dim Count As Integer
        ' Holds the default Date value unless a real (not document-only) bill with stub printing
        ' sets it below. It is then passed unchanged into ConsolidatedItems or
        ' ConsolidatedItemsForSeat for every bill in the loop.
        Dim dTailTime As Date
        ' Declared outside the bill loop, so the area found for one bill is still held when the
        ' next bill is built, unless that bill's lookup overwrites it.
        Dim iBarAreaNo As Integer
        Dim objPrinters As New EposDatabase.cPrinters
        ' A fresh document is created at the top of every bill iteration. Whatever this holds
        ' after the loop is what the result returns.
        Dim objPrintDoc As cPrintDocument = Nothing
        Dim objLine As cPrintDocLine
        Dim objItem As EposDatabase.cTransItem
        ' One amount due per bill, added in bill order. It is read back by position for the "BILL
        ' n Of m" footer, the foreign-currency bill lines and the Zapper QR amount.
        Dim col_BillTotals As New Collection
        Dim objPrintResult As New cPrintResult
        ' Declared outside the bill loop and changed only by the media-flag decoding further down.
        ' Once it becomes True it stays True for every later bill, which suppresses the
        ' age-restriction text on all of them.
        Dim bAdultStatement As Boolean = False
        ' When True, service-charge lines are held back from the item list in consolidated mode
        ' and printed after a Sub Total line instead.
        Dim bShowServiceAdjAtEnd As Boolean = False
        ' Cover count shown on the document. It is forced to zero when the option for this
        ' document type hides covers, which in turn removes every covers line further down.
        Dim lCustomerCovers As Long = 0
        ' Set when a bill has a room line. A bill with this set ends with the room-charge
        ' signature block.
        Dim bFoundSignature As Boolean = False

        ' Fetched once per call; its CurrencySymbol and BaseCurrency are reused by every money
        ' line on every bill built here.
        Dim objCurrencySettings As EposDatabase.cGlobalSettings.cCurrencySettings = New EposDatabase.cGlobalSettings().GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.Currency)

        'Get print settings
        If Not objTrans Is Nothing Then

            ' Starts as True so that document types other than bill and receipt always keep the
            ' cover count from the transaction.
            Dim bShowCovers As Boolean
            bShowCovers = True
            lCustomerCovers = objTrans.Covers(True)

            Dim eSingle As cPrinting.ePrintType = eType
            Select Case eSingle

                Case cPrinting.ePrintType.eBill
                    bShowCovers = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.Bill_PrintCovers)

                    Dim objRoomLine As EposDatabase.cTransItem

                    ' Only bills look for a room line. Finding one both switches on the signature
                    ' block and supplies the room number and name used in its wording.
                    objRoomLine = objTrans.GetLineItem(EposDatabase.cTransItem.eLineTypes.Room)
                    If Not objRoomLine Is Nothing Then

                        bFoundSignature = True

                        ' Replaces whatever room number and name the caller passed, for bills
                        ' only. Rooms-signature receipts keep the caller's values.
                        szRoomNo = objRoomLine.RoomNo
                        szRoomName = objRoomLine.RoomDescription

                    End If

                    'Set KVStatus
                    cPrinting.UpdateKVStatus(gblOptions.szAppPath, objTrans, cKVDocument.enumQSRStatus.eBillPrinted, objThisEcr, objCurrentClerk, Nothing, False)

                Case cPrinting.ePrintType.eReceipt
                    bShowCovers = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.Receipt_PrintCovers)

            End Select

            ' Example: a bill with 4 covers and the bill-covers option off gives lCustomerCovers =
            ' 0, so neither the table/tab covers field nor the standalone covers line is shown.
            If bShowCovers = False Then lCustomerCovers = 0

            Select Case eType
                Case cPrinting.ePrintType.eBill
                    ' The bill and receipt each have their own service-charge-at-end option; other
                    ' document types leave it False and print service charges inline.
                    bShowServiceAdjAtEnd = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.Bill_ShowServiceChargeTotals)
                    ' Recalculation is opt-in through bCalcSubTotalAdjustments. Subtotal
                    ' adjustments are rebuilt only when the transaction says it needs it and a
                    ' clerk is present, in a fixed order: first remove the old adjustment lines,
                    ' then show any adjustment prompts, then calculate them again. Running the
                    ' calculation without the removal step would stack new adjustment lines on top
                    ' of the old ones.
                    If bCalcSubTotalAdjustments = True Then
                        If objTrans.Transaction.NeedSubAdjustmentRecalc = True Then
                            If Not objCurrentClerk Is Nothing Then
                                objTrans.RemoveSubTotalAdjustmentLines(gblOptions.szAppPath, EposDatabase.cLog.eLogType.Normal, objJournal, objCurrencySettings.CurrencySymbol, objCurrentClerk, objThisEcr, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, False, lClerkManagerOverride)
                                cEposEngine.DisplayPromptAdjustments(objJournal, objTrans, objCurrentClerk, Nothing, objRearForm, Nothing, Nothing, objThisEcr, Nothing, bUnattended)
                                ' CalcSubtotalAdjustments returning True means lines were added or
                                ' changed, so the caller is told the transaction was adjusted.
                                If objTrans.CalcSubtotalAdjustments(gblOptions.szAppPath, EposDatabase.cLog.eLogType.Normal, objJournal, objCurrencySettings.CurrencySymbol, objCurrentClerk, objThisEcr, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, lClerkManagerOverride, bUnattended, False, False) = True Then
                                    objPrintResult.TransactionAdjusted = True
                                End If
                            End If
                        End If
                        ' Deposit charges are recalculated whenever bCalcSubTotalAdjustments is
                        ' set, even when no subtotal recalculation was needed and even with no
                        ' clerk.
                        If objTrans.CalcDRSCharges(objJournal, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objThisEcr, objRearDisplay, objRearForm, objCurrencySettings.CurrencySymbol) = True Then
                            objPrintResult.TransactionAdjusted = True
                        End If
                    End If
                Case cPrinting.ePrintType.eReceipt
                    bShowServiceAdjAtEnd = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.Receipt_ShowServiceChargeTotals)
            End Select

            'Totals.
            Dim iPosTables As Integer
            ' Captured once before the loop. It is later fed to PrintFiscalData and to the
            ' receipt-reference barcode.
            iPosTables = objTrans.TransactionPos

            ' Totals are read once, before any bill is built. The later tax recalculation on bills
            ' does not refresh dTakings, dSaleTotal or objTotals; only dGrandTotal is reread
            ' inside the loop.
            Dim objTotals As EposDatabase.cGetTotalsResult = objTrans.GetTotals(False)
            Dim dTakings As Decimal = objTotals.m_dTotalTakings
            Dim dSaleTotal As Decimal = objTotals.m_dSaleTotal

            ' Amount still owed = sale total minus what has already been taken, rounded to 2
            ' places. Example: sale 48.50 with 20.00 paid gives 28.50.
            Dim dTotalToPay As Decimal = Decimal.Subtract(dSaleTotal, dTakings)
            dTotalToPay = Math.Round(dTotalToPay, 2)


            ' The amount due is split into equal shares rounded to 2 places, and the rounding
            ' remainder goes to the last bill so the shares add back to the total. Example: 100.00
            ' over 3 bills gives dSplitBy 33.33, dHold 99.99 and dRest 0.01, so the shares are
            ' 33.33, 33.33 and 33.34.
            If lNumberofBills > 1 Then
                Dim dSplitBy As Double = Math.Round(CDbl(dTotalToPay / lNumberofBills), 2)
                Dim dHold As Double = dSplitBy * lNumberofBills
                Dim dRest As Double = dTotalToPay - dHold

                For Count = 1 To lNumberofBills
                    If Count = lNumberofBills Then
                        col_BillTotals.Add(dSplitBy + dRest)
                    Else
                        col_BillTotals.Add(dSplitBy)
                    End If
                Next

            Else
                ' A single bill carries the whole amount due as its one share. When lNumberofBills
                ' is zero or negative the single share is still added, but the bill loop below
                ' never runs.
                col_BillTotals.Add(dTotalToPay)
            End If

            ' Bill-print stamping happens only for real bills, not when the caller asks just for
            ' the document, so previews and document-only requests leave print times untouched.
            If eType = cPrinting.ePrintType.eBill Then

                If bReturnPrintDocOnly = False Then
                    Dim i As Integer = 0

                    objTrans.BillPrintTime = dtDateTime
                    For Each objItem In objTrans.TransItems.Items
                        If Not objItem Is Nothing Then
                            ' A year of 1900 or earlier means the item has never been on a printed
                            ' bill. Only those items get dtDateTime, so items keep the time of the
                            ' first bill that showed them.
                            If objItem.LastBillPrintTime.Year <= 1900 Then
                                objItem.LastBillPrintTime = dtDateTime
                                i += 1

                            End If
                        End If
                    Next
                    ' The transaction's last-bill time moves only when at least one item was newly
                    ' stamped. Reprinting an unchanged bill therefore neither changes it nor flags
                    ' the transaction as adjusted.
                    If i > 0 Then
                        objTrans.Transaction.LastBillPrintTime = dtDateTime
                        objPrintResult.TransactionAdjusted = True
                    End If
                    ' Stub printing sets dTailTime to this bill's time, giving the consolidation
                    ' calls a time to work against. Without stub printing it stays at the default
                    ' Date.
                    If eStubOptions = eStubPrintOptions.ePrintStub Then
                        dTailTime = dtDateTime
                    End If


                End If
            End If
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.Printing, "In PrintBillReceipt Start Bill No = " & Count & " Of " & lNumberofBills)
            ' Builds one complete document per bill. Everything from here to Next Count is
            ' repeated, with Count picking this bill's share of the total.
            For Count = 1 To lNumberofBills

                cLog.Log(gblOptions.szAppPath, cLog.eLogType.Printing, "PrintBillReceipt Start Bill No = " & Count)
                ' Each bill gets its own document, so lines from one bill never leak into the
                ' next.
                objPrintDoc = New cPrintDocument

                Select Case eType
                    Case cPrinting.ePrintType.eBill
                        objPrintDoc.DocDesc = "Bill"
                    Case cPrinting.ePrintType.eEFTReceipt
                        objPrintDoc.DocDesc = "EFT Receipt"
                    Case cPrinting.ePrintType.eExtraRoomsReceipt
                        objPrintDoc.DocDesc = "Extra Rooms Receipt"
                    Case cPrinting.ePrintType.eRoomsSignatureReceipt
                        objPrintDoc.DocDesc = "Room Signature Receipt"
                    Case cPrinting.ePrintType.eGivex
                        objPrintDoc.DocDesc = "Givex Receipt"
                    Case cPrinting.ePrintType.eNoSaleReceipt
                        objPrintDoc.DocDesc = "NoSale Receipt"
                    Case cPrinting.ePrintType.eReceipt
                        objPrintDoc.DocDesc = "Receipt"
                    Case cPrinting.ePrintType.eSeatView
                        objPrintDoc.DocDesc = "SeatView"
                    Case cPrinting.ePrintType.eWastage
                        objPrintDoc.DocDesc = "Wastage Receipt"
                End Select

                'Set the print unit
                objPrintDoc.PrinterNo = iReceiptPrinterNo
                'set currency symbol
                objPrintDoc.CurrencyChar = objCurrencySettings.CurrencySymbol
                'set the track name
                objPrintDoc.TrackName = objTrans.TrackName
                'Allow trackname to be printed on Bill with a global flag
                objPrintDoc.PrintTrackName = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.General_EnableReceiptTrackName)

                ' Duplicates apply to customer receipts only. The copy count is the duplicates
                ' plus the original, so 1 duplicate gives 2 copies.
                If iDuplicateCopies > 0 AndAlso eType = cPrinting.ePrintType.eReceipt Then
                    objPrintDoc.NoOfCopies = iDuplicateCopies + 1
                End If

                ' Unused until the extra-footer section, where it serves as the loop variable over
                ' ExtraFooterDetails.
                Dim strSlipSpooler As String = String.Empty

                'add this to a new print doc
                PrintHeaderText(objPrintDoc, eType, objThisEcr, objCurrentClerk, bForEFT)

                'Print advert text
                PrintAdvertText(objPrintDoc, eType, objCurrentClerk, bForEFT)

                ' Training transactions are marked at the top here and again in the footer, so the
                ' marking is seen whichever end of the slip is read.
                If objTrans.TrainingTrack = True Then
                    objPrintDoc.AddBlankLine()
                    objLine = New cPrintDocLine
                    objLine.AddHeader(cUsrTxt.Txt("TRAINING"), False, True, True, cPrintDocLine.enumJustify.eCentre)
                    objPrintDoc.AddLine = objLine
                End If


                Dim bWastage As Boolean
                bWastage = objTrans.WastageFlags.IsWastage
                ' Wastage documents get a heading, then the chosen reason (only if a reason number
                ' is set and its text is non-empty), then the wastage number if it is positive.
                If bWastage = True Then
                    objPrintDoc.AddBlankLine()
                    objLine = New cPrintDocLine
                    objLine.AddHeader(cUsrTxt.Txt("WASTAGE"), True, True, True, cPrintDocLine.enumJustify.eCentre)
                    objPrintDoc.AddLine = objLine

                    If objTrans.WastageFlags.m_lSelectedReason > 0 AndAlso objTrans.WastageFlags.m_szReasonDesc.Length > 0 Then
                        objLine = New cPrintDocLine
                        objLine.AddHeader(objTrans.WastageFlags.m_szReasonDesc, True, True, True, cPrintDocLine.enumJustify.eCentre)
                        objPrintDoc.AddLine = objLine
                    End If

                    If objTrans.WastageFlags.m_lWastageNo > 0 Then
                        objLine = New cPrintDocLine
                        objLine.AddHeader("Wastage No: " & objTrans.WastageFlags.m_lWastageNo, True, True, True, cPrintDocLine.enumJustify.eCentre)
                        objPrintDoc.AddLine = objLine
                    End If
                End If

                'Check if one blank line is needed
                If objPrintDoc.LastLineType <> cPrintDocLine.eLineType.eBlankLine Then objPrintDoc.AddBlankLine()

                'double line spacing needed because we are overlapping data on first column
                If objPrintDoc.LastLineType <> cPrintDocLine.eLineType.eBlankLine Then objPrintDoc.AddBlankLine()

                ' The last two arguments are global options that decide whether the clerk/till
                ' header uses the "here server" layout and whether the clerk name appears.
                AddClerkTillHeader(objPrintDoc, objCurrentClerk, objTrans, objThisEcr, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.Printing_PrintHereServerReceiptHeader), EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.Printing_PrintClerkNameOnBill))

                ' The date comes from cUtilities.Make2DigitYear, followed by the hour and minute
                ' each zero-padded to two digits. For example, 9:05 prints as "09:05".
                Dim strDateTime As String = cUtilities.Make2DigitYear(dtDateTime) & " " & dtDateTime.Hour.ToString.PadLeft(2, "0"c) & ":" & dtDateTime.Minute.ToString.PadLeft(2, "0"c)
                objLine = New cPrintDocLine
                objLine.AddDateTransNo(strDateTime, CStr(lCurrentTransNo))
                objPrintDoc.AddLine = objLine
                objPrintDoc.AddBlankLine()

                ' Tracks whether the transaction-info block has started. The first info line to
                ' print adds an opening dashes line and clears this flag, and a closing dashes
                ' line is added only when the flag was cleared. So the block is framed only when
                ' it contains at least one line.
                Dim bDividingLineNeeded As Boolean = True

                'Extra Rooms
                If eType = cPrinting.ePrintType.eExtraRoomsReceipt Then

                    ' Extra-rooms receipts list the room number of every room-card account media
                    ' that is not error-corrected and has a non-empty room number.
                    Dim lstLines As ArrayList = objTrans.GetLineItems(EposDatabase.cTransItem.eLineTypes.Account)

                    If Not lstLines Is Nothing Then
                        If lstLines.Count > 0 Then
                            For Each objItem In lstLines
                                If objItem.ErrorCorrected = False Then
                                    If objItem.CardTypeUsed = EposDatabase.cTransItem.eCardType.Room Then
                                        If objItem.RoomNo.Length > 0 Then
                                            If bDividingLineNeeded = True Then
                                                objLine = New cPrintDocLine
                                                objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                                                objPrintDoc.AddLine = objLine
                                                bDividingLineNeeded = False
                                            End If

                                            objLine = New cPrintDocLine
                                            objLine.AddRoomNoLine(cUsrTxt.Txt("Room") & ":", objItem.RoomNo, False, True, True)
                                            objPrintDoc.AddLine = objLine
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If

                End If

                ' What identifies the order depends on the track type: tables print a table line,
                ' tabs a tab line, and QSR only a covers line.
                Select Case objTrans.TrackType

                    Case EposDatabase.cTransaction.eTrackType.Table

                        If bDividingLineNeeded = True Then
                            objLine = New cPrintDocLine
                            objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                            objPrintDoc.AddLine = objLine
                            bDividingLineNeeded = False
                        End If

                        objLine = New cPrintDocLine
                        ' The table offset is printed by default. With the plan-description option
                        ' on, a cached table-plan entry with a non-empty description replaces it.
                        Dim szPrintString As String = objTrans.Offset

                        If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.Tables_ShowPlanDescription) = True Then
                            Dim objPlan As EposDatabase.cTablePlanDetRec
                            objPlan = New EposDatabase.cTablePlanDet().FindCache(objTrans.Offset)

                            If Not objPlan Is Nothing Then
                                If objPlan.Description.Length > 0 Then
                                    szPrintString = objPlan.Description
                                End If
                            End If
                        End If

                        ' With the takings option on, table and tab lines carry the covers count
                        ' on the same line. Otherwise a separate covers line is added after the
                        ' Select.
                        If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.General_ShowTakings) = True Then
                            objLine.AddTableLineWithCovers(cUsrTxt.Txt("Table") & ":", szPrintString, objTrans.Offset, cUsrTxt.Txt("Covers") & ":", lCustomerCovers, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.General_FormatBillTotals), EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.General_ShowTotalsWhenZero), EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.General_ShowCoversWhenZero))
                        Else
                            objLine.AddTableLine(cUsrTxt.Txt("Table") & ":", szPrintString, objTrans.Offset, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.General_FormatBillTotals), EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.General_ShowTotalsWhenZero), EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.General_ShowCoversWhenZero))
                        End If

                        objPrintDoc.AddLine = objLine

                    Case EposDatabase.cTransaction.eTrackType.Tab

                        'IF bringing a bill up by name 2,2 then don't show the offset

                        If objTrans.WebOrderNo <> objTrans.Offset Then

                            If bDividingLineNeeded = True Then
                                objLine = New cPrintDocLine
                                objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                                objPrintDoc.AddLine = objLine
                                bDividingLineNeeded = False
                            End If

                            objLine = New cPrintDocLine
                            ' Tab lines pass False for bill-total formatting, where the table
                            ' branch passes the global format-bill-totals option.
                            If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.General_ShowTakings) = True Then
                                objLine.AddTabLineWithCovers(cUsrTxt.Txt("Tab") & ":", objTrans.Offset, cUsrTxt.Txt("Covers") & ":", lCustomerCovers, False, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.General_ShowTotalsWhenZero), EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.General_ShowCoversWhenZero))
                            Else
                                objLine.AddTabLine(cUsrTxt.Txt("Tab") & ":", objTrans.Offset, False, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.General_ShowTotalsWhenZero), EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.General_ShowCoversWhenZero))
                            End If
                            objPrintDoc.AddLine = objLine

                        End If
                    Case EposDatabase.cTransaction.eTrackType.QSR
                        ' QSR has no table or tab line, so with the takings option on it prints
                        ' covers on their own line, and only when there is at least one cover.
                        If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.General_ShowTakings) = True AndAlso lCustomerCovers > 0 Then
                            If bDividingLineNeeded = True Then
                                objLine = New cPrintDocLine
                                objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                                objPrintDoc.AddLine = objLine
                                bDividingLineNeeded = False
                            End If

                            objLine = New cPrintDocLine
                            objLine.AddCoversLine(cUsrTxt.Txt("Covers") & ":", lCustomerCovers, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.General_FormatCovers))
                            objPrintDoc.AddLine = objLine
                        End If
                End Select

                ' This is the covers line for the takings-off case, and it runs for every track
                ' type. Example: a table with 3 covers and takings off prints a plain table line
                ' followed by "Covers: 3". With takings on, covers appear only on the table, tab
                ' or QSR lines above.
                If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.General_ShowTakings) = False AndAlso lCustomerCovers > 0 Then

                    If bDividingLineNeeded = True Then
                        objLine = New cPrintDocLine
                        objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                        objPrintDoc.AddLine = objLine
                        bDividingLineNeeded = False
                    End If

                    objLine = New cPrintDocLine
                    objLine.AddCoversLine(cUsrTxt.Txt("Covers") & ":", lCustomerCovers, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.General_FormatCovers))
                    objPrintDoc.AddLine = objLine
                End If

                ' The transaction's own seating area wins. The terminal's default area is used
                ' only when the transaction has none and a terminal record was supplied.
                If objTrans.SeatingArea > 0 Then
                    iBarAreaNo = objTrans.SeatingArea
                Else
                    If Not objThisEcr Is Nothing Then
                        iBarAreaNo = objThisEcr.DefaultSeatArea
                    End If
                End If

                If iBarAreaNo > 0 Then

                    ' An area is printed only if it is found in the cache and is not marked to
                    ' stay off receipts; the area record sets its red and double-height styling.
                    Dim objSeatingArea As EposDatabase.cSeatingAreasRec = New EposDatabase.cSeatingAreas().FindCache(iBarAreaNo)
                    If objSeatingArea Is Nothing = False Then
                        If objSeatingArea.DontPrintOnReceipt = False Then
                            If bDividingLineNeeded = True Then
                                objLine = New cPrintDocLine
                                objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                                objPrintDoc.AddLine = objLine
                                bDividingLineNeeded = False
                            End If

                            objLine = New cPrintDocLine
                            objLine.AddSeatAreaLine(objSeatingArea.Description, objSeatingArea.PrintRed, objSeatingArea.PrintDBLHeight)
                            objPrintDoc.AddLine = objLine
                        End If
                    End If

                End If

                ' The web order description header is added on customer receipts only, and
                ' PrintWebOrderHeader is handed the dividing-line flag.
                If eType = ePrintType.eReceipt Then
                    'Print Web Order Desc 
                    PrintWebOrderHeader(objTrans, objPrintDoc, bDividingLineNeeded, szWebOrderTextDescription, eType)
                End If

                ' The track name is printed only when it is non-empty, the option is on, and it
                ' differs from the web order name, so the same name is never printed twice.
                If objTrans.TrackName <> String.Empty AndAlso EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.General_EnableReceiptTrackName) = True AndAlso objTrans.WebOrderName <> objTrans.TrackName Then
                    If bDividingLineNeeded = True Then
                        objLine = New cPrintDocLine
                        objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                        objPrintDoc.AddLine = objLine
                        bDividingLineNeeded = False
                    End If

                    objLine = New cPrintDocLine
                    objLine.AddTrackNameLine(objTrans.TrackName)
                    objPrintDoc.AddLine = objLine
                End If

                Dim bPrintBillNumber As Boolean = False

                ' Bill numbers are considered only when positive, and then only on bills or
                ' receipts, each controlled by its own option.
                If objTrans.BillNo > 0 Then

                    Select Case eType
                        Case cPrinting.ePrintType.eBill
                            bPrintBillNumber = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.Bill_PrintBillNumber)
                        Case cPrinting.ePrintType.eReceipt
                            bPrintBillNumber = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.Receipt_PrintBillNumber)
                    End Select

                End If

                ' If the bill number is the first info line, its opening dashes line is
                ' left-justified, whereas the other opening dashes lines are centred.
                If bPrintBillNumber = True Then

                    If bDividingLineNeeded = True Then
                        objLine = New cPrintDocLine
                        objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                        objPrintDoc.AddLine = objLine
                        bDividingLineNeeded = False
                    End If

                    objLine = New cPrintDocLine
                    objLine.AddBillNoLine(cUsrTxt.Txt("Bill") & ":", objTrans.BillNo, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.General_FormatBillNo))
                    objPrintDoc.AddLine = objLine

                End If

                ' A cleared flag means the info block printed something, so it is closed with a
                ' dashes line.
                If bDividingLineNeeded = False Then
                    objLine = New cPrintDocLine
                    objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                    objPrintDoc.AddLine = objLine
                End If

                'Line break required
                If objPrintDoc.LastLineType <> cPrintDocLine.eLineType.eBlankLine Then objPrintDoc.AddBlankLine()


                ' Total item quantity counted while items are printed, later shown as the "n
                ' Items" line.
                Dim dItemCount As Long
                ' Collects negative service-charge values printed in consolidated mode. When
                ' non-zero, it feeds the adjustment-saving line in the change section.
                Dim dVatAddReducer As Double
                ' Service-charge lines held back from the item list, printed later under a Sub
                ' Total. The three group modes pass it to OutPutAdjustments rather than filling it
                ' here.
                Dim col_VatAddBills As New ArrayList
                Dim dGrandTotal As Double
                Dim dTotalTakings As Double


                dItemCount = 0
                dVatAddReducer = 0

                ' Reread on every bill. It is the TOTAL printed and the base for the
                ' second-currency figures; the seat path passes it into the seat consolidation.
                dGrandTotal = objTrans.SaleTotal(False, False)
                dTotalTakings = objTotals.m_dTotalTakings

                ' Kept outside the item Select because, for a single seat, the media section takes
                ' its account lines from these same consolidated items.
                Dim objSortedItems As SortedList(Of Integer, EposDatabase.cTransItem) = Nothing

                'multi pass tables
                Select Case eType

                    ' Seat view prints a heading per seat followed by that seat's uncorrected sale
                    ' items. It is followed by a table or track name line and the items with no
                    ' seat, and prints no prices.
                    Case cPrinting.ePrintType.eSeatView

                        Dim objSeat As EposDatabase.cSeatInfo
                        For Each objSeat In objTrans.GetSeats().Items

                            Dim bLabelUsed As Boolean = True

                            For Each objItem In objTrans.TransItems.Items
                                If objItem IsNot Nothing Then
                                    If objItem.SeatNo = objSeat.SeatNo Then

                                        ' The seat heading is emitted on the first line of any
                                        ' type that belongs to the seat. A seat with no
                                        ' transaction lines gets no heading.
                                        If bLabelUsed = True Then
                                            objLine = New cPrintDocLine
                                            objLine.AddLine(objSeat.SeatName, cPrintDocLine.enumJustify.eCentre, False, True, True, False, False, cPrintDocLine.eTemplateLineType.eItems)
                                            objPrintDoc.AddLine = objLine
                                            bLabelUsed = False
                                        End If

                                        If objItem.LineType = EposDatabase.cTransItem.eLineTypes.Item Then
                                            If objItem.ErrorCorrected = False Then
                                                objLine = New cPrintDocLine
                                                objLine.AddItem(objItem.Quantity, objItem.Description)
                                                objPrintDoc.AddLine = objLine
                                            End If
                                        End If

                                    End If
                                End If
                            Next

                        Next

                        ' The table offset is shown only when the transaction has no track name;
                        ' otherwise the track name replaces it.
                        objLine = New cPrintDocLine
                        If objTrans.TrackName = "" Then
                            objLine.AddLine(cUsrTxt.Txt("For Table") & ": " & objTrans.Offset, cPrintDocLine.enumJustify.eCentre, False, True, True, False, False, cPrintDocLine.eTemplateLineType.eItems)
                        Else
                            objLine.AddLine(objTrans.TrackName, cPrintDocLine.enumJustify.eCentre, False, True, True, False, False, cPrintDocLine.eTemplateLineType.eItems)
                        End If
                        objPrintDoc.AddLine = objLine

                        'Print Items without seat no
                        For Each objItem In objTrans.TransItems.Items
                            ' Items with seat number 0 are the unassigned ones. They are listed
                            ' after the seat sections so nothing is left off the seat view.
                            If objItem IsNot Nothing AndAlso objItem.SeatNo = 0 AndAlso objItem.LineType = EposDatabase.cTransItem.eLineTypes.Item AndAlso objItem.ErrorCorrected = False Then
                                objLine = New cPrintDocLine
                                objLine.AddItem(objItem.Quantity, objItem.Description)
                                objPrintDoc.AddLine = objLine
                            End If
                        Next

                    ' A no-sale slip has no items, just the single no-sale line, and it also skips
                    ' the whole tax and total section below.
                    Case cPrinting.ePrintType.eNoSaleReceipt
                        objLine = New cPrintDocLine
                        objLine.AddNoSaleLine()
                        objPrintDoc.AddLine = objLine

                    Case Else
                        Dim objPrintables As New ArrayList

                        'Print Items
                        If iSeatNo > 0 Then

                            ' A positive seat number restricts the items to that seat. dGrandTotal
                            ' and dTotalTakings are passed into the seat consolidation call along
                            ' with the append and sort options.
                            objSortedItems = objTrans.ConsolidatedItemsForSeat(EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.Append_Items), dTailTime, True, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.General_SortItemsByType), iSeatNo, dGrandTotal, dTotalTakings)
                            ' The amount due is recomputed from those two values and rounded to 2
                            ' places, so the seat path uses them in place of the transaction-wide
                            ' amount due worked out before the loop.
                            dTotalToPay = Math.Round(dGrandTotal - dTotalTakings, 2)

                        Else

                            ' Without a seat, the whole transaction is consolidated using the
                            ' append-items and sort-by-type options.
                            objSortedItems = objTrans.ConsolidatedItems(EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.Append_Items), dTailTime, True, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.General_SortItemsByType))

                        End If

                        ' The consolidated items are copied in key order into a plain list that
                        ' every print mode below walks.
                        If Not objSortedItems Is Nothing Then
                            For Each objItem In objSortedItems.Values
                                objPrintables.Add(objItem)
                            Next
                        End If

                        ' The global receipt print system picks the layout: items grouped under
                        ' primary, major or sales groups with subtotals, or the consolidated list
                        ' when none of these applies.
                        Dim eReceiptSystem As cOptionsRec.eReceiptPrintSystem = EposDatabase.cGlobalOptions.GetOption.m_eReceiptPrintSystem
                        Select Case eReceiptSystem

                            ' A "No Primary Group" entry with number 0 is added first, so
                            ' ungrouped items print before the cached groups. The cached groups
                            ' follow in sorted-cache order, and entries with number 0 or less are
                            ' skipped.
                            Case cOptionsRec.eReceiptPrintSystem.PrimaryGroups
                                Dim dbPrimarys As New EposDatabase.cPrimaryGroups
                                Dim objPrimaryGroups As New EposDatabase.cCollection
                                Dim objPrimaryRec As New EposDatabase.cPrimaryGroupsRec
                                objPrimaryRec.m_lPrimaryGroup = 0
                                objPrimaryRec.Description = cUsrTxt.Txt("No Primary Group")
                                objPrimaryGroups.AddItem("0", objPrimaryRec)
                                Dim clnCache As SortedList = dbPrimarys.SortedCache
                                If Not clnCache Is Nothing Then
                                    For Each entryCache As DictionaryEntry In clnCache
                                        objPrimaryRec = entryCache.Value
                                        If Not objPrimaryRec Is Nothing Then
                                            If objPrimaryRec.m_lPrimaryGroup > 0 Then
                                                objPrimaryGroups.AddItem(objPrimaryRec.m_lPrimaryGroup.ToString, objPrimaryRec)
                                            End If
                                        End If
                                    Next
                                End If
                                ' The group table is closed once the list is built; everything
                                ' after this works from the in-memory collection.
                                dbPrimarys.Close()
                                dbPrimarys = Nothing

                                Dim iNoMatchingItem As Long = 0
                                ' Assigning Nothing to a Decimal gives zero, so each group's total
                                ' starts at 0 on every pass.
                                Dim dItemTotal As Decimal = Nothing
                                For Each objPrimaryRec In objPrimaryGroups.Items()
                                    iNoMatchingItem = 0
                                    dItemTotal = Nothing
                                    For Each objItem In objPrintables
                                        If objItem.LineType = EposDatabase.cTransItem.eLineTypes.Item Then
                                            If objItem.PrimaryGroup = objPrimaryRec.m_lPrimaryGroup Then
                                                ' Quantity and value are added only when
                                                ' PrintItemLine reports it printed the line.
                                                ' Example: a group with 2 × 3.50 and 1 × 4.00
                                                ' printed gives a subtotal of 3 items and 11.00.
                                                If PrintItemLine(objItem, objPrintDoc, False, objCurrencySettings.CurrencySymbol, bPrintPrices, False) = True Then
                                                    iNoMatchingItem += objItem.Quantity
                                                    dItemTotal += objItem.TotalValue
                                                    If objItem.LineType = EposDatabase.cTransItem.eLineTypes.Item Then
                                                        dItemCount += objItem.Quantity
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                    ' Every group gets an OutPutSubTotal call, including groups
                                    ' where nothing matched; OutPutSubTotal then receives a count
                                    ' of 0.
                                    OutPutSubTotal(objPrintDoc, iNoMatchingItem, dItemTotal, objPrimaryRec.Description, objCurrencySettings.CurrencySymbol)
                                Next
                                ' After all groups, OutPutAdjustments receives the full list
                                ' together with the saving total, the service-at-end option and
                                ' the held-back list.
                                OutPutAdjustments(objPrintDoc, objPrintables, dVatAddReducer, bShowServiceAdjAtEnd, col_VatAddBills, objCurrencySettings.CurrencySymbol, bPrintPrices)


                            ' Same layout as primary groups, but keyed by major group number with
                            ' a "No Major Group" entry first.
                            Case cOptionsRec.eReceiptPrintSystem.MajorGroups
                                Dim dbMajors As New EposDatabase.cMajorGroups
                                Dim objMajorGroups As New EposDatabase.cCollection
                                Dim objMajorRec As New EposDatabase.cMajorGroupRec
                                objMajorRec.m_iMajorGroup = 0
                                objMajorRec.Description = cUsrTxt.Txt("No Major Group")
                                objMajorGroups.AddItem("0", objMajorRec)
                                Dim clnCache As SortedList = dbMajors.SortedCache
                                If Not clnCache Is Nothing Then
                                    For Each entryCache As DictionaryEntry In clnCache
                                        objMajorRec = entryCache.Value
                                        If Not objMajorRec Is Nothing Then
                                            If objMajorRec.m_iMajorGroup > 0 Then
                                                objMajorGroups.AddItem(objMajorRec.m_iMajorGroup.ToString, objMajorRec)
                                            End If
                                        End If
                                    Next
                                End If
                                dbMajors.Close()
                                dbMajors = Nothing

                                Dim iNoMatchingItem As Long = 0
                                Dim dItemTotal As Decimal = Nothing
                                For Each objMajorRec In objMajorGroups.Items()
                                    iNoMatchingItem = 0
                                    dItemTotal = Nothing
                                    For Each objItem In objPrintables
                                        If objItem.LineType = EposDatabase.cTransItem.eLineTypes.Item Then
                                            If objItem.MajorGroup = objMajorRec.m_iMajorGroup Then
                                                If PrintItemLine(objItem, objPrintDoc, False, objCurrencySettings.CurrencySymbol, bPrintPrices, False) = True Then
                                                    iNoMatchingItem += objItem.Quantity
                                                    dItemTotal += objItem.TotalValue
                                                    If objItem.LineType = EposDatabase.cTransItem.eLineTypes.Item Then
                                                        dItemCount += objItem.Quantity
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                    OutPutSubTotal(objPrintDoc, iNoMatchingItem, dItemTotal, objMajorRec.Description, objCurrencySettings.CurrencySymbol)
                                Next
                                OutPutAdjustments(objPrintDoc, objPrintables, dVatAddReducer, bShowServiceAdjAtEnd, col_VatAddBills, objCurrencySettings.CurrencySymbol, bPrintPrices)


                            ' Sales groups are read straight from the database in group-number
                            ' order rather than from a cache, after a "No Sales Group" entry is
                            ' added.
                            Case cOptionsRec.eReceiptPrintSystem.SalesGroups
                                Dim dbSales As New EposDatabase.cSalesGroups
                                Dim objSalesGroups As New EposDatabase.cCollection
                                Dim objSalesRec As New EposDatabase.cSalesGroupRec
                                objSalesRec.m_iSalesGroup = 0
                                objSalesRec.Description = cUsrTxt.Txt("No Sales Group")
                                objSalesGroups.AddItem("0", objSalesRec)
                                If dbSales.Open("Select * From SalesGroups Order By SalesGroupNo", True) Then
                                    Do While dbSales.EOF = False
                                        objSalesRec = New EposDatabase.cSalesGroupRec()
                                        objSalesRec.InitFromDatabase(dbSales)
                                        objSalesGroups.AddItem(objSalesRec.m_iSalesGroup.ToString, objSalesRec)
                                        dbSales.MoveNext()
                                    Loop
                                End If
                                dbSales.Close()
                                dbSales = Nothing

                                Dim iNoMatchingItem As Long = 0
                                Dim dItemTotal As Decimal = Nothing
                                For Each objSalesRec In objSalesGroups.Items()
                                    iNoMatchingItem = 0
                                    dItemTotal = Nothing
                                    For Each objItem In objPrintables
                                        If objItem.LineType = EposDatabase.cTransItem.eLineTypes.Item Then
                                            If objItem.SalesGroup = objSalesRec.m_iSalesGroup Then
                                                If PrintItemLine(objItem, objPrintDoc, False, objCurrencySettings.CurrencySymbol, bPrintPrices, False) = True Then
                                                    iNoMatchingItem += objItem.Quantity
                                                    dItemTotal += objItem.TotalValue
                                                    If objItem.LineType = EposDatabase.cTransItem.eLineTypes.Item Then
                                                        dItemCount += objItem.Quantity
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                    OutPutSubTotal(objPrintDoc, iNoMatchingItem, dItemTotal, objSalesRec.Description, objCurrencySettings.CurrencySymbol)
                                Next
                                OutPutAdjustments(objPrintDoc, objPrintables, dVatAddReducer, bShowServiceAdjAtEnd, col_VatAddBills, objCurrencySettings.CurrencySymbol, bPrintPrices)

                            ' Consolidated mode prints each uncorrected line in order, handling
                            ' service charges as a special case.
                            Case Else
                                'Assume Consolidated

                                Dim bPrintLine As Boolean = True

                                For Each objItem In objPrintables
                                    If Not objItem.ErrorCorrected Then
                                        bPrintLine = True

                                        ' With the service-at-end option, true service-charge
                                        ' lines are moved to col_VatAddBills instead of printing
                                        ' here, so they appear after the Sub Total.
                                        If objItem.LineType = EposDatabase.cTransItem.eLineTypes.ServiceCharge Then
                                            If bShowServiceAdjAtEnd = True Then
                                                If objItem.IsServiceCharge = True Then
                                                    col_VatAddBills.Add(objItem)
                                                    bPrintLine = False
                                                End If
                                            End If
                                        End If
                                        If bPrintLine = True Then
                                            If PrintItemLine(objItem, objPrintDoc, False, objCurrencySettings.CurrencySymbol, bPrintPrices, False) = True Then
                                                If objItem.LineType = EposDatabase.cTransItem.eLineTypes.Item Then
                                                    dItemCount += objItem.Quantity
                                                End If
                                                ' Printed negative service-charge lines (reductions)
                                                ' are summed. Example: lines of -2.00 and -1.50 give
                                                ' dVatAddReducer = -3.50.
                                                If objItem.LineType = EposDatabase.cTransItem.eLineTypes.ServiceCharge Then
                                                    If objItem.TotalValue < 0 Then
                                                        dVatAddReducer += objItem.TotalValue
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If 'objItem.ErrorCorrected = False
                                Next
                        End Select


                End Select

                objPrintDoc.AddBlankLine()

                ' Quantities are made positive so refunds show a positive count. For example, -3
                ' becomes "3 Items".
                If dItemCount < 0 Then dItemCount = dItemCount * -1

                If dItemCount > 0 Then
                    objLine = New cPrintDocLine
                    Dim strItemString As String = " " & cUsrTxt.Txt("Items")
                    ' "Item" is used for a count of exactly 1. Counts of 0 never reach here, and 2
                    ' or more use "Items".
                    If dItemCount < 2 Then
                        strItemString = " " & cUsrTxt.Txt("Item")
                    End If
                    objLine.AddItemCountLine(dItemCount, strItemString)
                    objPrintDoc.AddLine = objLine
                End If

                'Print Tax ID lines
                If eType = cPrinting.ePrintType.eReceipt Then

                    Dim bPrintedTaxIDItem As Boolean = True

                    For Each objItem In objTrans.TransItems.Items

                        If Not objItem Is Nothing Then

                            If objItem.ErrorCorrected = False Then

                                If objItem.LineType = EposDatabase.cTransItem.eLineTypes.TaxID Then

                                    If objItem.AltDescription.Length > 0 Then

                                        If bPrintedTaxIDItem = True Then
                                            objPrintDoc.AddBlankLine()
                                            bPrintedTaxIDItem = False
                                        End If

                                        objLine = New cPrintDocLine
                                        objLine.AddTaxIDItem(cUsrTxt.Txt("Tax ID"), objItem.AltDescription)
                                        objPrintDoc.AddLine = objLine

                                    End If

                                End If

                            End If

                        End If

                    Next

                    If bPrintedTaxIDItem = False Then
                        objPrintDoc.AddBlankLine()
                    End If

                End If

                'VatAdds
                Dim fForeignVatPrices As Boolean = False
                ' Read once per bill. It controls both the second-currency lines under TOTAL and
                ' the base-currency line under each foreign media.
                Dim fShowSecondCurrencies As Boolean = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.CurrencyConversion_DisplayTotalInSecondCurrency)
                Dim dAdjustmentTotals As Double = 0
                Dim bFirstTotal As Boolean = True
                Dim dTotalNonAddons As Double = 0
                Dim dTotalAddons As Double = 0
                Dim bPerLineTaxTotal As Boolean = False
                Dim objTaxes As EposDatabase.cTaxRatesRec


                ' Everything up to the matching End If (deposits, taxes, sub total, total) is
                ' skipped for no-sale slips.
                If Not eType = cPrinting.ePrintType.eNoSaleReceipt Then

                    'Deposit
                    OutPutDRSLines(objCurrencySettings, objTrans, objPrintDoc)

                    If eType = cPrinting.ePrintType.eBill Then
                        ' Bills recalculate taxes before the tax totals are read. This reads
                        ' objThisEcr.DefaultSeatArea, so a bill needs a terminal record here.
                        objTrans.CalcTaxes(Nothing, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.SmartPriceAdjustment_AdjustPrice), objThisEcr.DefaultSeatArea, EposDatabase.cGlobalOptions.GetOption.m_eTaxCalcSystem, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.General_CalcExtraVatOnOffer), False, EposDatabase.cGlobalOptions.GetOption.m_iDefaultTaxRate, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.Dolphin_ShiftMasterNumberIsZero), objThisEcr, String.Empty, objCurrentClerk, Nothing, Nothing, Nothing, Nothing, String.Empty)
                    End If

                    bFirstTotal = True

                    ' Summing add-on and non-add-on tax across all rates decides below whether
                    ' per-line tax totals are shown and which layout is used.
                    For Each objTaxes In objTrans.GetTaxTotals.Items
                        dTotalNonAddons += objTaxes.m_dTotalNonAddOnTax
                        dTotalAddons += objTaxes.m_dTotalAddOnTax
                    Next

                    ' Receipts always show tax totals. Bills show them only when some add-on tax
                    ' exists, and other document types never do.
                    Select Case eType
                        Case cPrinting.ePrintType.eBill
                            If dTotalAddons <> 0 Then bPerLineTaxTotal = True
                        Case cPrinting.ePrintType.eReceipt
                            bPerLineTaxTotal = True
                    End Select

                    If bPerLineTaxTotal = True Then

                        ' When both kinds of tax are present, each shown rate with a positive
                        ' add-on amount prints as an "ADD ON" line first. The positive non-add-on
                        ' amounts follow as "NON ADD" lines, all under one blank line.
                        If dTotalNonAddons <> 0.0 And dTotalAddons <> 0.0 Then

                            'Only if Addon exists then show all tax levels
                            For Each objTaxes In objTrans.GetTaxTotals.Items
                                If objTaxes.ShowOnReceipt AndAlso objTaxes.m_dTotalAddOnTax > 0 Then
                                    If bFirstTotal = True Then
                                        objPrintDoc.AddBlankLine()
                                        bFirstTotal = False
                                    End If
                                    objLine = New cPrintDocLine
                                    objLine.AddTaxItem(objCurrencySettings.CurrencySymbol, 0.0, cUsrTxt.Txt("ADD ON") & " " & objTaxes.Description, objTaxes.m_dTotalAddOnTax, False)
                                    objPrintDoc.AddLine = objLine
                                End If
                            Next
                            For Each objTaxes In objTrans.GetTaxTotals.Items
                                If objTaxes.ShowOnReceipt AndAlso objTaxes.m_dTotalNonAddOnTax > 0 Then
                                    If bFirstTotal = True Then
                                        objPrintDoc.AddBlankLine()
                                        bFirstTotal = False
                                    End If
                                    objLine = New cPrintDocLine
                                    objLine.AddTaxItem(objCurrencySettings.CurrencySymbol, 0.0, cUsrTxt.Txt("NON ADD") & " " & objTaxes.Description, objTaxes.m_dTotalNonAddOnTax, False)
                                    objPrintDoc.AddLine = objLine
                                End If
                            Next
                        Else
                            ' Otherwise the tax format decides the layout. eRateNetVatTotal prints
                            ' nothing here and instead sets fForeignVatPrices, so a
                            ' rate/net/VAT/total table is added later in the change section.
                            Select Case eTaxFormat
                                Case cPrinting.eNumTaxFormat.eRateNetVatTotal
                                    fForeignVatPrices = True
                                Case cPrinting.eNumTaxFormat.eNormalNetVat
                                    ' Non-add-on rates print first and add-on rates second, each
                                    ' as a "Net Sales" line followed by the tax line. Add-on rates
                                    ' take their net from TotalTaxSub instead of TotalNet.
                                    Dim col_AddOns As New ArrayList
                                    Dim col_SubAddons As New ArrayList
                                    For Each objTaxes In objTrans.GetTaxTotals.Items
                                        If objTaxes.ShowOnReceipt = True Then
                                            If objTaxes.m_bAddOn Then
                                                col_AddOns.Add(objTaxes)
                                            Else
                                                col_SubAddons.Add(objTaxes)
                                            End If
                                        End If
                                    Next
                                    For Each objTaxes In col_SubAddons
                                        If bFirstTotal = True Then
                                            objPrintDoc.AddBlankLine()
                                            bFirstTotal = False
                                        End If
                                        objLine = New cPrintDocLine
                                        objLine.AddTaxItem(objCurrencySettings.CurrencySymbol, 0.0, objTaxes.Description & " Net Sales", objTaxes.TotalNet, False)
                                        objPrintDoc.AddLine = objLine

                                        objLine = New cPrintDocLine
                                        objLine.AddTaxItem(objCurrencySettings.CurrencySymbol, 0.0, objTaxes.Description, objTaxes.TotalTax, True)
                                        objPrintDoc.AddLine = objLine

                                    Next
                                    For Each objTaxes In col_AddOns
                                        If bFirstTotal = True Then
                                            objPrintDoc.AddBlankLine()
                                            bFirstTotal = False
                                        End If
                                        objLine = New cPrintDocLine
                                        objLine.AddTaxItem(objCurrencySettings.CurrencySymbol, 0.0, objTaxes.Description & " Net Sales", objTaxes.TotalTaxSub, False)
                                        objPrintDoc.AddLine = objLine

                                        objLine = New cPrintDocLine
                                        objLine.AddTaxItem(objCurrencySettings.CurrencySymbol, 0.0, objTaxes.Description, objTaxes.TotalTax, True)
                                        objPrintDoc.AddLine = objLine

                                    Next
                                Case cPrinting.eNumTaxFormat.eConsolidatedNetVat
                                    Dim dNett As Double = 0.0
                                    Dim dTax As Double = 0.0

                                    ' Net and tax are summed over every rate, shown or not, and
                                    ' rounded to 2 places. The two summary lines print only if at
                                    ' least one rate is marked to show on receipts.
                                    Dim iTotalRates As Integer = 0

                                    For Each objTaxes In objTrans.GetTaxTotals.Items

                                        dNett += objTaxes.TotalNet
                                        dTax += objTaxes.TotalTax
                                        If objTaxes.ShowOnReceipt = True Then
                                            iTotalRates += 1
                                        End If
                                    Next
                                    dNett = Math.Round(dNett, 2)
                                    dTax = Math.Round(dTax, 2)

                                    If iTotalRates > 0 Then
                                        objPrintDoc.AddBlankLine()
                                        objLine = New cPrintDocLine
                                        objLine.AddTaxItem(objCurrencySettings.CurrencySymbol, 0.0, "Net Sales", dNett, False)
                                        objPrintDoc.AddLine = objLine

                                        objLine = New cPrintDocLine
                                        objLine.AddTaxItem(objCurrencySettings.CurrencySymbol, 0.0, "Vat", dTax, True)
                                        objPrintDoc.AddLine = objLine
                                    End If

                                Case Else
                                    ' The default format prints one tax amount per shown rate,
                                    ' under a single blank line.
                                    For Each objTaxes In objTrans.GetTaxTotals.Items
                                        If objTaxes.ShowOnReceipt = True Then
                                            If bFirstTotal = True Then
                                                objPrintDoc.AddBlankLine()
                                                bFirstTotal = False
                                            End If
                                            objLine = New cPrintDocLine
                                            objLine.AddTaxItem(objCurrencySettings.CurrencySymbol, 0.0, objTaxes.Description, objTaxes.TotalTax, False)
                                            objPrintDoc.AddLine = objLine

                                        End If
                                    Next
                            End Select
                        End If
                    End If

                    Dim bShowServiceCharge As Boolean = False
                    ' Held-back service charges are summed and taken off the grand total for the
                    ' Sub Total, then listed beneath it. Example: a 55.00 grand total with a 5.00
                    ' service charge prints Sub Total 50.00, then the 5.00 line.
                    If col_VatAddBills.Count > 0 Then
                        For Each objItem In col_VatAddBills
                            dAdjustmentTotals += objItem.TotalValue
                        Next

                        objPrintDoc.AddBlankLine()

                        objLine = New cPrintDocLine
                        objLine.AddSubTotalLine(cUsrTxt.Txt("Sub Total"), objCurrencySettings.CurrencySymbol, dGrandTotal - dAdjustmentTotals, False, False)
                        objPrintDoc.AddLine = objLine

                        For Each objItem In col_VatAddBills
                            Dim bPrintNormalQty As Boolean
                            ' PrintItemLine is told to use its normal quantity style only when the
                            ' held-back line's quantity is exactly 1.
                            If objItem.Quantity = 1 Then
                                bPrintNormalQty = True
                            Else
                                bPrintNormalQty = False
                            End If
                            PrintItemLine(objItem, objPrintDoc, False, objCurrencySettings.CurrencySymbol, bPrintPrices, bPrintNormalQty)
                        Next

                        'Line break required
                        objPrintDoc.AddBlankLine()

                    End If

                    ' Decides whether the plain TOTAL line is printed. Seat view never prints it.
                    ' An unpaid bill gets OutPutTotalToPay with the grand total instead; a
                    ' part-paid bill prints TOTAL here and its amount due near the end of the
                    ' bill.
                    Select Case eType

                        Case cPrinting.ePrintType.eBill
                            If dTotalTakings = 0 Then
                                OutPutTotalToPay(objPrintDoc, dGrandTotal, eType, objTrans, dTotalTakings, objCurrencySettings.CurrencySymbol, iSeatNo)
                            Else
                                bShowServiceCharge = True
                            End If

                        Case cPrinting.ePrintType.eSeatView
                            bShowServiceCharge = False

                        Case Else
                            bShowServiceCharge = True

                    End Select

                    If bShowServiceCharge = True Then

                        objPrintDoc.AddBlankLine()
                        objLine = New cPrintDocLine
                        objLine.AddTotalLine(cUsrTxt.Txt("TOTAL"), objCurrencySettings.CurrencySymbol, dGrandTotal, False, False)
                        objPrintDoc.AddLine = objLine


                        ' One line per distinct foreign currency among uncorrected medias with a
                        ' non-zero rate; the hashtable stops repeats. The inverse rate is rounded
                        ' to 6 places. Example: a rate of 0.85 gives 1.176471, and a 20.00 total
                        ' prints 23.52942 before line formatting.
                        If fShowSecondCurrencies Then

                            Dim oShowedMedias As New Hashtable
                            For Each objItem In objTrans.Medias(False).Items
                                If objItem.ErrorCorrected = False Then
                                    If objItem.OtherCurrencyCode.Length > 0 AndAlso objItem.ExchRate <> 0 Then
                                        If oShowedMedias.ContainsKey(objItem.OtherCurrencyCode) = False Then
                                            Dim dInverseRate As Double = Math.Round(1 / objItem.ExchRate, 6)
                                            Dim dOtherCurrency As Double = dGrandTotal * dInverseRate
                                            objLine = New cPrintDocLine
                                            objLine.AddOtherTotalLine("(" & objItem.OtherCurrencyCode & " @" & FormatVal(String.Empty, objItem.ExchRate) & ")", objItem.CurrencySymbol, dOtherCurrency, False, False)
                                            objPrintDoc.AddLine = objLine

                                            oShowedMedias.Add(objItem.OtherCurrencyCode, Nothing)
                                        End If
                                    End If
                                End If
                            Next


                        End If

                    End If

                End If 'If Not eType = cPrinting.ePrintType.eNoSaleReceipt

                ' Medias are split into cashback and normal lists so that cashback prints as one
                ' combined line before the individual payments.
                Dim dCashBackMedias As New ArrayList 'cashback
                Dim dNormalMedias As New ArrayList 'cashback
                ' For a single seat, payments come from the seat's consolidated account lines;
                ' otherwise from the transaction's uncorrected medias.
                If iSeatNo > 0 Then
                    If Not objSortedItems Is Nothing Then
                        For Each objItem In objSortedItems.Values
                            If objItem.LineType = EposDatabase.cTransItem.eLineTypes.Account AndAlso objItem.ErrorCorrected = False Then
                                If objItem.CashBackMedia Then
                                    'new cash back bit 286 flag 3
                                    dCashBackMedias.Add(objItem)
                                Else
                                    dNormalMedias.Add(objItem)
                                End If

                                ' Media flags are decoded only until bAdultStatement is set; the
                                ' decode call is the only place it can change. After that, the
                                ' remaining medias are not decoded, and the flag later suppresses
                                ' the age-restriction text.
                                If Not bAdultStatement Then

                                    Dim cFlags48 As Long = objItem.ItemFlag1

                                    Dim fFlag1 As Boolean = False
                                    Dim fFlag2 As Boolean = False
                                    Dim fFlag3 As Boolean = False
                                    Dim fFlag4 As Boolean = False
                                    Dim fFlag5 As Boolean = False
                                    Dim fFlag6 As Boolean = False
                                    Dim fFlag7 As Boolean = False
                                    Dim fFlag296 As Boolean = False
                                    Dim fFlag297 As Boolean = False
                                    Dim fFlag298 As Boolean = False
                                    Dim fFlag299 As Boolean = False
                                    Dim fFlag300 As Boolean = False
                                    Dim fFlag301 As Boolean = False
                                    Dim fFlag302 As Boolean = False
                                    Dim fFlag303 As Boolean = False

                                    EposDatabase.cRecordset.ConvertDecimalToFlag(cFlags48, bAdultStatement, fFlag1, fFlag2, fFlag3, fFlag4, fFlag5, fFlag6, fFlag7, fFlag296, fFlag297, fFlag298, fFlag299, fFlag300, fFlag301, fFlag302, fFlag303)

                                End If
                            End If
                        Next
                    End If
                Else
                    For Each objItem In objTrans.Medias(False).Items
                        If objItem.ErrorCorrected = False Then
                            If objItem.CashBackMedia Then
                                'new cash back bit 286 flag 3
                                dCashBackMedias.Add(objItem)
                            Else
                                dNormalMedias.Add(objItem)
                            End If

                            If Not bAdultStatement Then

                                Dim cFlags48 As Long = objItem.ItemFlag1

                                Dim fFlag1 As Boolean = False
                                Dim fFlag2 As Boolean = False
                                Dim fFlag3 As Boolean = False
                                Dim fFlag4 As Boolean = False
                                Dim fFlag5 As Boolean = False
                                Dim fFlag6 As Boolean = False
                                Dim fFlag7 As Boolean = False
                                Dim fFlag296 As Boolean = False
                                Dim fFlag297 As Boolean = False
                                Dim fFlag298 As Boolean = False
                                Dim fFlag299 As Boolean = False
                                Dim fFlag300 As Boolean = False
                                Dim fFlag301 As Boolean = False
                                Dim fFlag302 As Boolean = False
                                Dim fFlag303 As Boolean = False

                                EposDatabase.cRecordset.ConvertDecimalToFlag(cFlags48, bAdultStatement, fFlag1, fFlag2, fFlag3, fFlag4, fFlag5, fFlag6, fFlag7, fFlag296, fFlag297, fFlag298, fFlag299, fFlag300, fFlag301, fFlag302, fFlag303)

                            End If
                        End If
                    Next
                End If


                ' Example: cashback medias of -10.00 and -5.00 sum to -15.00, which is negated and
                ' rounded to print CASHBACK 15.00. The symbol is taken from the last cashback
                ' media, and nothing prints if the sum is zero.
                If dCashBackMedias.Count > 0 Then

                    objPrintDoc.AddBlankLine()
                    Dim dTotalCash As Double = 0
                    Dim strCashbackCurrencySymbol As String = String.Empty
                    For Each objItem In dCashBackMedias
                        'cashback negative
                        dTotalCash += objItem.TotalValue
                        strCashbackCurrencySymbol = objItem.CurrencySymbol
                    Next
                    ' Total media comes out as a credit so we need to flip, ie take the absolute value of the total
                    dTotalCash = dTotalCash * -1
                    dTotalCash = Math.Round(dTotalCash, 2)
                    If dTotalCash <> 0 Then
                        objLine = New cPrintDocLine
                        objLine.AddMediaItem(
                        cUsrTxt.Txt("CASHBACK"), strCashbackCurrencySymbol, dTotalCash)
                        objPrintDoc.AddLine = objLine

                        ' Whenever a cashback line is printed, the configured refund printer text
                        ' follows it.
                        AddPrinterTextLines(objPrintDoc, cPrinterTextHead.eNumTextType.Refund, True, dSaleTotal, objCurrentClerk, String.Empty, String.Empty, objTrans, String.Empty, objThisEcr)

                    End If

                End If

                ' Each normal media prints its own description, symbol and value, followed by any
                ' extra detail lines beneath it.
                If dNormalMedias.Count > 0 Then
                    objPrintDoc.AddBlankLine()

                    For Each objItem In dNormalMedias

                        objLine = New cPrintDocLine
                        objLine.AddMediaItem(
                             objItem.Description, objItem.CurrencySymbol, objItem.TotalValue)
                        objPrintDoc.AddLine = objLine

                        ' Foreign medias with a non-zero rate also show their base-currency value
                        ' when the second-currency option is on.
                        If objItem.OtherCurrencyCode.Length > 0 AndAlso objItem.ExchRate <> 0 Then

                            ' Display
                            If fShowSecondCurrencies Then
                                objLine = New cPrintDocLine
                                objLine.AddOtherTotalLine("(" & objCurrencySettings.BaseCurrency & ")", objCurrencySettings.CurrencySymbol, objItem.MediaBaseValue, False, False)
                                objPrintDoc.AddLine = objLine
                            End If

                        End If

                        ' A guest line is added for any media that carries a room description.
                        If objItem.RoomDescription.Length > 0 Then
                            objLine = New cPrintDocLine
                            objLine.AddMediaGuestItem(
                                 objItem.RoomDescription)
                            objPrintDoc.AddLine = objLine
                        End If

                        Dim strRef As String = String.Empty
                        Dim dRef As Long = 0

                        ' Room-card medias prefer the text transaction reference and fall back to
                        ' LongData1 only when it is positive. Other medias can print only a
                        ' positive LongData1 as their reference.
                        If objItem.CardTypeUsed = EposDatabase.cTransItem.eCardType.Room Then

                            If objItem.TransactionRef.Length > 0 Then
                                strRef = objItem.TransactionRef
                            ElseIf objItem.LongData1 > 0 Then
                                dRef = objItem.LongData1
                            End If
                            If strRef.Length > 0 Then
                                objLine = New cPrintDocLine
                                objLine.AddMediaGuestItem("Ref: " & strRef)
                                objPrintDoc.AddLine = objLine

                            ElseIf dRef > 0 Then
                                objLine = New cPrintDocLine
                                objLine.AddMediaGuestItem("Ref: " & dRef)
                                objPrintDoc.AddLine = objLine
                            End If
                        Else
                            If objItem.LongData1 > 0 Then
                                objLine = New cPrintDocLine
                                objLine.AddMediaGuestItem("Ref: " & objItem.LongData1)
                                objPrintDoc.AddLine = objLine
                            End If
                        End If
                    Next
                End If

                objPrintDoc.AddBlankLine()
                Dim bShowChange As Boolean = False


                ' Only customer receipts and extra-rooms receipts get the change section and the
                ' statements that follow it. Rooms-signature receipts and all other types skip it.
                Select Case eType

                    Case cPrinting.ePrintType.eReceipt
                        bShowChange = True

                    Case cPrinting.ePrintType.eExtraRoomsReceipt
                        bShowChange = True

                    Case cPrinting.ePrintType.eRoomsSignatureReceipt
                        'N/A
                    Case Else
                        bShowChange = False
                End Select

                ' Feedback IDs are allocated for receipts and bills only when this is not a
                ' preview and the internet is available.
                If eType = cPrinting.ePrintType.eReceipt Then
                    If bPreview = False Then
                        If bInternetOK = True Then
                            AllocateFeedBackID(objTrans, objThisEcr)
                        End If
                    End If
                End If


                'Print to qrcode
                If eType = cPrinting.ePrintType.eBill Then
                    If bPreview = False Then

                        If bInternetOK = True Then
                            ' Bills with a feedback ID also create a send transaction tagged "BIL"
                            ' for the current transaction number, with the compression option
                            ' taken from global flags.
                            AllocateFeedBackID(objTrans, objThisEcr)
                            If objTrans.CustomerFeedBackID.Length > 0 Then
                                objTrans.CreateSendTransaction(gblOptions.szAppPath, objThisEcr, lCurrentTransNo, True, "BIL", EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.Anywhere_SendTransFileCompressed), False, 0, cTransItem.eAddSource.Unknown)
                            End If
                        End If

                        '------------------------------------generate zapper qr code ----------------------------------------------
                        If objTrans.TrackType = EposDatabase.cTransaction.eTrackType.Table Then
                            ' The Zapper payment QR is built only for table bills. It also needs
                            ' the interface configured with a positive media number, a non-refund
                            ' transaction, and a positive master-terminal value.
                            Dim objZapperSettings As EposDatabase.cInterfaces.cZapperInterface
                            objZapperSettings = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.Zapper)
                            Dim objZapperRequests As cZapperRequests
                            If Not objZapperSettings Is Nothing Then
                                If objZapperSettings.MediaNo > 0 AndAlso objTrans.RefundFlags.IsRefund = False AndAlso objTrans.CreatedOnMasterTerminal > 0 Then
                                    objZapperRequests = New cZapperRequests(objThisEcr, gblOptions.szAppPath, objZapperSettings.URL, objZapperSettings.MechantID, objZapperSettings.SiteID, objZapperSettings.Key, objZapperSettings.Secret, objZapperSettings.TimeOut, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString, objThisEcr.MACAddress)
                                    ' The QR amount is this bill's share, so on a split bill each
                                    ' bill carries its own amount.
                                    Dim dBillTotal As Double = CType(col_BillTotals.Item(Count), Double)
                                    Dim objMakeQRCodeResult As cZapperRequests.cMakeQRCodeResult = objZapperRequests.MakeQRCode(dBillTotal, objTrans, objCurrentClerk, objZapperSettings.CurrencyCode, objZapperSettings.RestaurantName, objZapperSettings.TipOption, objZapperSettings.ZapperFlag(EposDatabase.cInterfaces.cZapperInterface.eNumZapperFlags.DontShowReturnURL), CStr(objTrans.Offset))
                                    ' The QR is printed only when a code came back and the bill
                                    ' details were sent without error. The optional image follows
                                    ' unless its name is "<NO IMAGE>" in any case.
                                    If objMakeQRCodeResult.m_szQrCode.Length > 0 AndAlso objZapperRequests.SendBillDetails(objMakeQRCodeResult.m_szPosReference, dBillTotal, objTrans).m_bError = False Then
                                        objPrintDoc.AddQRCode(objMakeQRCodeResult.m_szQrCode, cPrintDocLine.enumJustify.eCentre, 4)

                                        If objZapperSettings.ImageName.Length > 0 AndAlso objZapperSettings.ImageName.ToUpper <> "<NO IMAGE>" Then
                                            objPrintDoc.AddImage(gblOptions.szAppPath & "Images\ReceiptImages\" & objZapperSettings.ImageName, cPrintDocLine.enumJustify.eCentre)
                                        End If
                                    End If

                                    ' The request object is disposed whether or not the QR
                                    ' succeeded.
                                    objZapperRequests.Dispose()
                                    objZapperRequests = Nothing
                                End If
                            End If
                        End If

                    End If

                End If


                If bShowChange = True Then
                    ' Zero through Nothing. The uncorrected Change lines are summed and the symbol
                    ' of the last one is used. A zero total prints no CHANGE line.
                    Dim dChangeTotal As Decimal = Nothing
                    Dim sChangeCurrencySymbol As String = String.Empty

                    'get the change line item total
                    For Each objItem In objTrans.TransItems.Items()
                        If Not objItem Is Nothing Then
                            If objItem.ErrorCorrected = False Then
                                If objItem.LineType = EposDatabase.cTransItem.eLineTypes.Change Then
                                    dChangeTotal += objItem.TotalValue
                                    sChangeCurrencySymbol = objItem.CurrencySymbol
                                End If
                            End If
                        End If
                    Next

                    If dChangeTotal <> Nothing Then
                        objLine = New cPrintDocLine
                        objLine.AddChangeLine(cUsrTxt.Txt("CHANGE"), sChangeCurrencySymbol, dChangeTotal)

                        objPrintDoc.AddLine = objLine
                    End If

                    ' Set only by the eRateNetVatTotal tax format. It prints a header once and
                    ' then one rate/net/VAT line per shown rate.
                    If fForeignVatPrices Then

                        'Line break required
                        Dim bFirstLine As Boolean = True


                        For Each objTaxes In objTrans.GetTaxTotals.Items
                            If objTaxes.ShowOnReceipt Then
                                If bFirstLine = True Then
                                    objPrintDoc.AddBlankLine()
                                    objLine = New cPrintDocLine
                                    objLine.AddTaxItemNewHeader("Rate", "NET", "VAT", "TOTAL")
                                    objPrintDoc.AddLine = objLine
                                    bFirstLine = False
                                End If

                                objLine = New cPrintDocLine
                                objLine.AddTaxItemNew(objCurrencySettings.CurrencySymbol, objTaxes.TaxRate, objTaxes.TotalNet, objTaxes.TotalTax)
                                objPrintDoc.AddLine = objLine

                            End If
                        Next

                    End If


                    ' The saving line needs both configured saving text and a non-zero sum of
                    ' negative service charges. It can therefore appear only when the consolidated
                    ' print mode collected them.
                    If EposDatabase.cGlobalOptions.GetOption.AdjustmentSavingText.Length > 0 AndAlso dVatAddReducer <> 0 Then

                        objPrintDoc.AddBlankLine()

                        objLine = New cPrintDocLine
                        objLine.AddAdjustmentSavingLine(objCurrencySettings.CurrencySymbol, EposDatabase.cGlobalOptions.GetOption.AdjustmentSavingText, dVatAddReducer, EposDatabase.cGlobalOptions.GetOption.m_bSavingTextBold, EposDatabase.cGlobalOptions.GetOption.m_bSavingTextDBLWidth, EposDatabase.cGlobalOptions.GetOption.m_bSavingTextDBLHeight)
                        objPrintDoc.AddLine = objLine

                    End If

                    'add zero total comp value printing
                    Dim dTotalCompValue As Decimal
                    ' Comp values of uncorrected item lines are summed as Decimal, and a "Total
                    ' Comp Value" line is printed when the sum is non-zero.
                    dTotalCompValue = Nothing

                    For Each objItem In objTrans.TransItems.Items
                        If Not objItem Is Nothing Then
                            If objItem.ErrorCorrected = False Then
                                If objItem.LineType = EposDatabase.cTransItem.eLineTypes.Item Then
                                    If objItem.CompValue <> 0 Then
                                        dTotalCompValue = Decimal.Add(dTotalCompValue, objItem.CompValue)
                                    End If
                                End If
                            End If
                        End If
                    Next

                    If dTotalCompValue <> 0 Then
                        objPrintDoc.AddBlankLine()
                        objLine = New cPrintDocLine
                        objLine.AddTextValueLine(objCurrencySettings.CurrencySymbol, cUsrTxt.Txt("Total Comp Value"), dTotalCompValue, False, False, False)
                        objPrintDoc.AddLine = objLine
                    End If

                    ' The statement helpers run in a fixed order, which is the order their
                    ' sections appear on the slip.
                    PrintCashLessStateMents(objPrintDoc, objTrans)

                    PrintRoomsStatement(objPrintDoc, objTrans, objCurrencySettings.CurrencySymbol)

                    PrintPlayLinkStatement(objPrintDoc, objTrans)

                    ' Loyalty details are suppressed when points-adds are used, when there is no
                    ' loyalty card, or, with the only-if-awarded option, when no cash was used and
                    ' no points were awarded. Otherwise the caller's bPrintLoyalty stands.
                    Dim objLoyaltyInfo As EposDatabase.cTransactionItems.cLoyaltyInfo
                    objLoyaltyInfo = objTrans.GetLastLoyaltyCard()
                    If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.Loyalty_UsePointsAdds) = True Then
                        bPrintLoyalty = False
                    ElseIf objLoyaltyInfo Is Nothing Then
                        bPrintLoyalty = False
                    ElseIf EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.Loyalty_PrintLoyaltyDetailsOnReceiptOnlyIfValuesAwarded) AndAlso objLoyaltyInfo.m_dUsedCash = 0 AndAlso objLoyaltyInfo.m_lAwardedPoints = 0 Then
                        bPrintLoyalty = False
                    End If

                    ' The employee-sale section receives the receipt printer number and the
                    ' current transaction number.
                    PrintEmployeeSale(objTrans, lCurrentTransNo, objPrintDoc, objCurrentClerk, objThisEcr, iReceiptPrinterNo)
                    PrintDepositTakenStateMent(objPrintDoc, objTrans, objCurrentClerk, objCurrencySettings.CurrencySymbol)

                    PrintPlaytechStatement(objPrintDoc, objTrans, objCurrencySettings.CurrencySymbol, bPrintLoyalty)

                    PrintLogicGroupStatement(objPrintDoc, objTrans, objCurrencySettings.CurrencySymbol, bPrintLoyalty)

                    PrintNotUsedSchemeText(objPrintDoc, objTrans, objThisEcr, objCurrencySettings.CurrencySymbol)

                    'Loyalty
                    PrintLoyaltyStatement(objPrintDoc, objLoyaltyInfo, bPrintLoyalty, iReceiptPrinterNo, objTrans, objCurrentClerk, objThisEcr)

                    ' Eagle Eye voucher lines and member lines are printed by two separate calls,
                    ' vouchers first.
                    PrintEagleEyeStatement(objPrintDoc, objTrans, objCurrencySettings.CurrencySymbol, EposDatabase.cTransItem.eLineTypes.EagleEyeVoucher)
                    PrintEagleEyeStatement(objPrintDoc, objTrans, objCurrencySettings.CurrencySymbol, EposDatabase.cTransItem.eLineTypes.EagleEyeMember)

                    'Calculate balance to use in Givex balance ?
                    Dim col_CardNoUsed As New Hashtable
                    Dim objCardBalance As cCardBalance
                    Dim bPrint As Boolean
                    ' Balances are gathered for Givex, Quartzeo and HyPay account lines that carry
                    ' a card number. Each card number gets one cCardBalance, and a card used twice
                    ' keeps the balance of its last line.
                    For Each objitem In objTrans.TransItems.Items
                        If Not objitem Is Nothing Then
                            If objitem.ErrorCorrected = False AndAlso objitem.CardNoUsed.Length > 0 Then
                                'decimal Balance off Cash Medias
                                bPrint = False
                                If objitem.LineType = EposDatabase.cTransItem.eLineTypes.Account Then
                                    Select Case objitem.CardTypeUsed
                                        'update in Oct2008 request Number 9
                                        Case EposDatabase.cTransItem.eCardType.Givex
                                            bPrint = True
                                        Case EposDatabase.cTransItem.eCardType.Quartzeo
                                            bPrint = True
                                        Case EposDatabase.cTransItem.eCardType.HyPay
                                            bPrint = True
                                        Case Else
                                            bPrint = False
                                    End Select

                                    If bPrint = True Then
                                        If col_CardNoUsed.Contains(objitem.CardNoUsed) = False Then
                                            objCardBalance = New cCardBalance(objitem.CardNoUsed, Nothing, New Date)
                                            col_CardNoUsed.Add(objitem.CardNoUsed, objCardBalance)
                                        Else
                                            objCardBalance = col_CardNoUsed.Item(objitem.CardNoUsed)
                                        End If

                                        ' An expiry year of 1900 or earlier counts as no expiry
                                        ' date, and the expiry line is then omitted.
                                        If objitem.CardExpireDate.Year > 1900 Then
                                            objCardBalance.GivexExpire = cUtilities.FormatDateString(objitem.CardExpireDate, False, "/")
                                        End If

                                        objCardBalance.CashUsed = objitem.CardBalance
                                    End If

                                End If
                            End If
                        End If
                    Next

                    Dim iCtr As Integer = 0
                    ' A blank line goes before the first balance only. Cards print in hashtable
                    ' enumeration order, which is not the order they were used.
                    For Each entry As DictionaryEntry In col_CardNoUsed
                        objCardBalance = entry.Value

                        If iCtr = 0 Then
                            objLine = New cPrintDocLine
                            objLine.BlankLine()
                            objPrintDoc.AddLine = objLine
                        End If

                        objLine = New cPrintDocLine
                        objLine.AddLoyaltyPointsLine(EposDatabase.cGlobalOptions.GetOption.GiftCardDescription & " " & cUsrTxt.Txt("Balance") & ": ", objCurrencySettings.CurrencySymbol, 0, objCardBalance.CashUsed, False, False, False, EposDatabase.cTransactionItems.cLoyaltyInfo.eNumSchemeType.Unknown, False)
                        objPrintDoc.AddLine = objLine

                        If objCardBalance.GivexExpire.Length > 0 Then
                            objLine = New cPrintDocLine
                            objLine.AddLoyaltyNameLine("Expire Date: " & objCardBalance.GivexExpire, False, False, False)
                            objPrintDoc.AddLine = objLine
                        End If

                        iCtr += 1
                    Next

                    ' The extra-copy path adds, for refunds, the reason text and the
                    ' manager-override printer text, then a signature line for every extra-copy
                    ' document.
                    If bPrintExtra = True Then


                        If objTrans.RefundFlags.IsRefund = True Then

                            If objTrans.RefundFlags.m_lSelectedReason > 0 Then

                                ' The reason is looked up among payment reason codes; a missing
                                ' record or empty description prints nothing.
                                Dim objReason As EposDatabase.cReasonCodesRec = New EposDatabase.cReasonCodes().FindCache(EposDatabase.cReasonCodes.eReasonCodes.ReasonForPayment, objTrans.RefundFlags.m_lSelectedReason)

                                If Not objReason Is Nothing Then

                                    If objReason.Description.Length > 0 Then

                                        Dim objReasonLine As New cPrintDocLine
                                        objReasonLine.AddLine("Reason: " & objReason.Description, cPrintDocLine.enumJustify.eLeft, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                                        objPrintDoc.AddLine = objReasonLine
                                        objPrintDoc.AddBlankLine()

                                    End If
                                End If

                            End If

                            ' Add Refund
                            AddPrinterTextLines(objPrintDoc, cPrinterTextHead.eNumTextType.ManagerOverride, True, dSaleTotal, objCurrentClerk, String.Empty, String.Empty, objTrans, String.Empty, objThisEcr)

                        End If

                        objPrintDoc.AddBlankLine()
                        objPrintDoc.AddSignatureLine()

                    End If

                    ' The age-restriction text needs both the option on and no media having set
                    ' the adult statement flag on any bill built so far in this call.
                    If bAdultStatement = False Then
                        If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.Receipt_ShowAgeRestriction) Then
                            AddPrinterTextLines(objPrintDoc, cPrinterTextHead.eNumTextType.AgeRestriction, True, dSaleTotal, objCurrentClerk, String.Empty, String.Empty, objTrans, String.Empty, objThisEcr)
                        End If
                    End If
                End If

                ' Split bills end with "BILL n Of m" and this bill's share. Bills also get one
                ' line per other-currency media marked for bills with a positive rate, showing the
                ' share divided by the rate. Example: 33.34 at 1.25 prints 26.672.
                If lNumberofBills > 1 Then
                    objPrintDoc.AddBlankLine()
                    objLine = New cPrintDocLine
                    objLine.AddBillTotalLine(cUsrTxt.Txt("BILL") & " " & Count & " " & cUsrTxt.Txt("Of") & " " & lNumberofBills, objCurrencySettings.CurrencySymbol, CDbl(col_BillTotals.Item(Count)))
                    objPrintDoc.AddLine = objLine

                    If eType = cPrinting.ePrintType.eBill Then

                        Dim rsMedia As New EposDatabase.cMedia
                        Dim objMediaRec As New EposDatabase.cMediaRec
                        If rsMedia.Find("OtherCurrency=1 and PrintOnBills=1 Order By MediaNo", False) = True Then
                            Do Until rsMedia.EOF = True
                                objMediaRec.InitFromDatabase(rsMedia)
                                If objMediaRec.m_dExchRate > 0 Then
                                    Dim dBillAmount As Double = CDbl(col_BillTotals.Item(Count))
                                    objLine = New cPrintDocLine
                                    objLine.AddTotalLine("", objMediaRec.CurrencySymbol, dBillAmount / objMediaRec.m_dExchRate, False, False)
                                    objPrintDoc.AddLine = objLine
                                End If
                                rsMedia.MoveNext()
                            Loop
                        End If
                        rsMedia.Close()
                    End If
                Else
                    ' For a single part-paid bill, the amount still due (rounded sale minus
                    ' takings) is printed here; an unpaid bill had its total to pay printed
                    ' earlier.
                    If eType = cPrinting.ePrintType.eBill Then
                        If Not dTotalTakings = 0 Then
                            OutPutTotalToPay(objPrintDoc, dTotalToPay, eType, objTrans, dTotalTakings, objCurrencySettings.CurrencySymbol, iSeatNo)
                        End If
                    End If
                End If

                ' Bills end with loyalty printer text by default. The Tax text replaces it when
                ' there is a service charge and Tax text lines exist, and merchant gratuity text
                ' replaces both for EFT copies when the cut-gratuity option is on.
                If eType = cPrinting.ePrintType.eBill Then

                    'Print Loyalty Text Lines if Loyalty File is Present
                    Dim ePrinterTextType As EposDatabase.cPrinterTextHead.eNumTextType = cPrinterTextHead.eNumTextType.Loyalty
                    If objTotals Is Nothing = False AndAlso objTotals.m_dTotalServiceCharge <> 0 AndAlso HasPrintTextLines(EposDatabase.cPrinterTextHead.eNumTextType.Tax) = True Then
                        ePrinterTextType = EposDatabase.cPrinterTextHead.eNumTextType.Tax
                    End If

                    'eft slip update
                    If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.Cards_CutGratuityOnDuplicateStatement) AndAlso bForEFT = True Then
                        AddPrinterTextLines(objPrintDoc, EposDatabase.cPrinterTextHead.eNumTextType.GratuityMerchant, True, dSaleTotal, objCurrentClerk, String.Empty, String.Empty, objTrans, String.Empty, objThisEcr)
                    Else
                        AddPrinterTextLines(objPrintDoc, ePrinterTextType, True, dSaleTotal, objCurrentClerk, String.Empty, String.Empty, objTrans, String.Empty, objThisEcr)
                    End If

                End If


                If eType = cPrinting.ePrintType.eRoomsSignatureReceipt Then

                    ' If no signature-bill printer text is configured (zero lines added), a
                    ' built-in authorisation, room number and signature block is printed instead.
                    Dim iTextLines As Integer = AddPrinterTextLines(objPrintDoc, EposDatabase.cPrinterTextHead.eNumTextType.SignatureBill, True, dSaleTotal, objCurrentClerk, szRoomNo, szRoomName, objTrans, String.Empty, objThisEcr)
                    If iTextLines = 0 Then
                        objPrintDoc.AddBlankLine()

                        objLine = New cPrintDocLine
                        objLine.AddLine("I " & cUsrTxt.AuthorizedString(objCurrencySettings.BaseCurrency) & " The Above", cPrintDocLine.enumJustify.eCentre, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eFooters)
                        objPrintDoc.AddLine = objLine

                        objLine = New cPrintDocLine
                        objLine.AddLine("To Be Charged To Room " & szRoomNo, cPrintDocLine.enumJustify.eCentre, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eFooters)
                        objPrintDoc.AddLine = objLine

                        objPrintDoc.AddBlankLine()
                        objPrintDoc.AddBlankLine()
                        objPrintDoc.AddBlankLine()


                        objLine = New cPrintDocLine
                        objLine.AddLine("Signature:", cPrintDocLine.enumJustify.eLeft, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eFooters)
                        objPrintDoc.AddLine = objLine

                        objLine = New cPrintDocLine
                        objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eFooters)
                        objPrintDoc.AddLine = objLine
                    End If
                End If

                If eType = cPrinting.ePrintType.eBill Then

                    ' Bills with a room line get the same signature block as rooms-signature
                    ' receipts, with the room number from that line.
                    If bFoundSignature = True Then

                        Dim iTextLines As Integer = AddPrinterTextLines(objPrintDoc, EposDatabase.cPrinterTextHead.eNumTextType.SignatureBill, True, dSaleTotal, objCurrentClerk, szRoomNo, szRoomName, objTrans, String.Empty, objThisEcr)
                        If iTextLines = 0 Then
                            objPrintDoc.AddBlankLine()

                            objLine = New cPrintDocLine
                            objLine.AddLine("I " & cUsrTxt.AuthorizedString(objCurrencySettings.BaseCurrency) & " The Above", cPrintDocLine.enumJustify.eCentre, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eFooters)
                            objPrintDoc.AddLine = objLine

                            objLine = New cPrintDocLine
                            objLine.AddLine("To Be Charged To Room " & szRoomNo, cPrintDocLine.enumJustify.eCentre, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eFooters)
                            objPrintDoc.AddLine = objLine

                            objPrintDoc.AddBlankLine()
                            objPrintDoc.AddBlankLine()
                            objPrintDoc.AddBlankLine()


                            objLine = New cPrintDocLine
                            objLine.AddLine("Signature:", cPrintDocLine.enumJustify.eLeft, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eFooters)
                            objPrintDoc.AddLine = objLine

                            objLine = New cPrintDocLine
                            objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eFooters)
                            objPrintDoc.AddLine = objLine
                        End If

                    End If


                    ' Bills repeat the not-used-scheme text only under this option. Receipts
                    ' already printed it in the change section.
                    If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.Tables_NotUsedSchemeExcludeFromSales) = True Then
                        PrintNotUsedSchemeText(objPrintDoc, objTrans, objThisEcr, objCurrencySettings.CurrencySymbol)
                    End If

                End If

                ' A closing training marker mirrors the one at the top.
                If objTrans.TrainingTrack = True Then
                    objPrintDoc.AddBlankLine()
                    objLine = New cPrintDocLine
                    objLine.AddFooter(cUsrTxt.Txt("TRAINING"), False, True, True, cPrintDocLine.enumJustify.eCentre, False)
                    objPrintDoc.AddLine = objLine
                End If

                PrintCustomerAddress(objPrintDoc, objTrans, objThisEcr)


                ' Reused below as "blank line still needed before extra footers"; it is reset to
                ' True before that loop.
                Dim fPrintFooter As Boolean
                fPrintFooter = True

                'Clerk is the last line of the receipt
                If eType = cPrinting.ePrintType.eReceipt Then
                    ' On receipts the "your server is" section comes just after the customer
                    ' address; the last three options pick its layout.
                    AddYourServerIs(objPrintDoc, objCurrentClerk, objTrans, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.Printing_PrintHereServerReceiptHeader), EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.General_PrintDayTimeInsteadOfClerk), EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.Printing_PrintClerkNameOnBill))
                End If

                If eType = cPrinting.ePrintType.eReceipt Then

                    Dim col_PrinterTextItems As ArrayList
                    Dim objPrinterText As EposDatabase.cTransItem


                    ' Each uncorrected printer-text line holds several entries split on Chr(30).
                    ' Each non-empty entry is decoded into text plus size, bold and justification
                    ' settings and printed as a footer.
                    col_PrinterTextItems = objTrans.GetLineItemsNotCorrected(EposDatabase.cTransItem.eLineTypes.PrinterText)
                    If Not col_PrinterTextItems Is Nothing Then
                        If col_PrinterTextItems.Count > 0 Then
                            objPrintDoc.AddBlankLine()
                            For Each objPrinterText In col_PrinterTextItems
                                If objPrinterText.PrintText1.Length > 0 Then
                                    Dim ArrText() As String = objPrinterText.PrintText1.Split(Chr(30))
                                    Dim X As Integer = 0
                                    For X = 0 To ArrText.Length - 1

                                        Dim szTextData As String = ArrText(X)

                                        If Not szTextData Is Nothing Then
                                            If szTextData.Length > 0 Then
                                                Dim objPrinterOption As New EposDatabase.cTransaction.cPrintText
                                                objPrinterOption.DecodeDataString(szTextData)

                                                objLine = New cPrintDocLine
                                                'Set Textline.
                                                objLine.AddFooter(objPrinterOption.m_szText, objPrinterOption.m_bDBLHeight, objPrinterOption.m_bDBLWidth, objPrinterOption.m_bBold, ToJustify(objPrinterOption.m_eJustify), True)
                                                objPrintDoc.AddLine = objLine

                                            End If
                                        End If
                                    Next
                                End If
                            Next

                        End If
                    End If


                End If

                'footer test here to allow servers name at start
                PrintFooterText(objPrintDoc, eType, dSaleTotal, objCurrentClerk, bForEFT)

                ' Ensures a single blank line precedes the first extra footer.
                fPrintFooter = True
                'Show Extra Details
                If objTrans.ExtraFooterDetails.Count > 0 Then
                    For Each strSlipSpooler In objTrans.ExtraFooterDetails
                        If Not strSlipSpooler Is Nothing Then
                            ' Entries must have exactly four Chr(3)-separated fields (text, bold,
                            ' double width, double height); any other count is skipped. AddFooter
                            ' takes height before width, so the fields are passed in that order.
                            Dim arr() As String = strSlipSpooler.Split(Chr(3))
                            If arr.Length = 4 Then
                                Dim bBold As Boolean = cUtilities.BoolFromString(arr(1))
                                Dim bDBLWidth As Boolean = cUtilities.BoolFromString(arr(2))
                                Dim bDBLHeight As Boolean = cUtilities.BoolFromString(arr(3))

                                If fPrintFooter = True Then
                                    objPrintDoc.AddBlankLine()
                                    fPrintFooter = False
                                End If
                                objLine = New cPrintDocLine
                                objLine.AddFooter(arr(0), bDBLHeight, bDBLWidth, bBold, cPrintDocLine.enumJustify.eCentre, False)
                                objPrintDoc.AddLine = objLine
                            End If
                        End If
                    Next
                End If

                ' Fiscal data goes after all footers and uses the transaction position captured
                ' before the loop.
                PrintFiscalData(objPrintDoc, objTrans, iPosTables)


                'Print the bottom logo
                Select Case eType
                    ' Only bills and receipts get the bottom logo image from the application's
                    ' printer-logo folder.
                    Case cPrinting.ePrintType.eBill
                        PrintBottomLogo(objPrintDoc, gblOptions.szAppPath & "Images\PrinterLogo\BottomLogo.bmp")

                    Case cPrinting.ePrintType.eReceipt
                        PrintBottomLogo(objPrintDoc, gblOptions.szAppPath & "Images\PrinterLogo\BottomLogo.bmp")
                End Select


                ' The first real bill resets BillPrintTime to the current clock time, replacing
                ' the dtDateTime set before the loop.
                If Count = 1 AndAlso bReturnPrintDocOnly = False Then
                    If eType = cPrinting.ePrintType.eBill Then
                        objTrans.BillPrintTime = Now
                    End If
                End If

                Dim fAddCustomerFeedBack As Boolean = False

                ' The feedback option decides the trailing block. CustomerFeedBack prints a QR (if
                ' a URL template is set) plus the ID on receipts and bills that have an ID.
                ' TransactionRef prints a terminal/transaction reference on receipts only.
                Select Case EposDatabase.cGlobalOptions.GetOption.FeedBackIDType
                    Case cOptionsRec.eFeedBackIDType.Off


                    Case cOptionsRec.eFeedBackIDType.CustomerFeedBack
                        If objTrans.CustomerFeedBackID.Length > 0 Then
                            If eType = cPrinting.ePrintType.eReceipt Then fAddCustomerFeedBack = True
                            If eType = cPrinting.ePrintType.eBill Then fAddCustomerFeedBack = True

                            If fAddCustomerFeedBack = True Then

                                If objPrintDoc.LastLineType <> cPrintDocLine.eLineType.eBlankLine Then objPrintDoc.AddBlankLine()

                                If EposDatabase.cGlobalOptions.GetOption.FeedBackQRCode.Length > 0 Then

                                    ' Placeholders in the template are replaced with the feedback
                                    ' ID, location and company codes, the terminal location, table
                                    ' offset, bill position and track type before the URL is
                                    ' encoded as a QR.
                                    Dim szURL As String = EposDatabase.cGlobalOptions.GetOption.FeedBackQRCode

                                    cUtilities.ReplaceString2(szURL, "{code}", objTrans.CustomerFeedBackID)
                                    cUtilities.ReplaceString2(szURL, "{locationcode}", EposDatabase.cGlobalOptions.GetOption.LocationCode)
                                    cUtilities.ReplaceString2(szURL, "{companycode}", EposDatabase.cGlobalOptions.GetOption.CompanyCode)
                                    cUtilities.ReplaceString2(szURL, "{poslocation}", objThisEcr.EcrLocation)
                                    cUtilities.ReplaceString2(szURL, "{tableno}", objTrans.Offset)
                                    cUtilities.ReplaceString2(szURL, "{billpos}", objTrans.TransactionPos)
                                    cUtilities.ReplaceString2(szURL, "{tracktype}", objTrans.TrackType)

                                    objLine = New cPrintDocLine
                                    objLine.AddQRCode(szURL, cPrintDocLine.enumJustify.eCentre, 4)
                                    objPrintDoc.AddLine = objLine

                                End If

                                objLine = New cPrintDocLine
                                objLine.AddFooter(objTrans.CustomerFeedBackID, False, False, False, cPrintDocLine.enumJustify.eCentre, False)
                                objPrintDoc.AddLine = objLine

                                'Print  Text
                                AddPrinterTextLines(objPrintDoc, cPrinterTextHead.eNumTextType.FeedBack, True, dSaleTotal, objCurrentClerk, String.Empty, String.Empty, objTrans, String.Empty, objThisEcr)
                            End If

                        End If

                    Case cOptionsRec.eFeedBackIDType.TransactionRef

                        If eType = cPrinting.ePrintType.eReceipt Then

                            If objPrintDoc.LastLineType <> cPrintDocLine.eLineType.eBlankLine Then objPrintDoc.AddBlankLine()

                            ' The terminal number is zero-padded to two digits and the transaction
                            ' number appended. For example, terminal 3 and transaction 1234 give
                            ' "031234".
                            Dim strTransRef As String = objThisEcr.EcrNo.ToString.PadLeft(2, "0"c) & lCurrentTransNo

                            objLine = New cPrintDocLine
                            objLine.AddFooter(strTransRef, False, False, False, cPrintDocLine.enumJustify.eCentre, False)
                            objPrintDoc.AddLine = objLine

                            'Print  Text
                            AddPrinterTextLines(objPrintDoc, cPrinterTextHead.eNumTextType.FeedBack, True, dSaleTotal, objCurrentClerk, String.Empty, String.Empty, objTrans, String.Empty, objThisEcr)
                        End If

                End Select

                If bPrintBarCodeBillNo = True Then
                    If objTrans.BillNo > 0 Then

                        ' The bill barcode is the translated "BILL" text followed by the bill
                        ' number padded to 8 digits, e.g. 42 becomes "00000042". It is printed
                        ' only when the bill number is positive.
                        Dim strBillNo As String = CStr(objTrans.BillNo)
                        'add bill no bar code
                        objLine = New cPrintDocLine
                        objLine.AddBarcode(cUsrTxt.Txt("BILL") & strBillNo.PadLeft(8, "0"c), cPrintDocument.eBarcodePrintType2.CODE39, 60, -1)
                        objPrintDoc.AddLine = objLine
                    End If
                End If

                If eType = ePrintType.eReceipt Then
                    If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.Printing_UseReceiptRefAsBarCode) = True Then
                        ' On receipts, the receipt reference built from location, terminal,
                        ' position, transaction number and business date can be printed as an ITF
                        ' barcode.
                        Dim strRefCode As String = objTrans.ReceiptRef(EposDatabase.cGlobalOptions.GetOption.LocationCode, objThisEcr.EcrNo, iPosTables, lCurrentTransNo, objThisEcr.BusinessDate)

                        'Add Bar Code
                        objLine = New cPrintDocLine
                        objLine.AddBarcode(strRefCode, cPrintDocument.eBarcodePrintType2.ITF, 80, 2)
                        objPrintDoc.AddLine = objLine

                    End If
                End If

                ' An extra copy forces two copies and, when receipts are off, prints only copy 2.
                ' It also turns bReceiptIsOn on for this and every later bill in the loop.
                If bPrintExtra = True Then
                    objPrintDoc.NoOfCopies = 2
                    If bReceiptIsOn = False Then
                        objPrintDoc.OnlyPrintCopyNo = 2
                    End If
                    bReceiptIsOn = True
                End If

                If bReceiptIsOn = True Then
                    'if the printing off do not incremnt
                    If eType = cPrinting.ePrintType.eReceipt Then
                        ' Only customer receipts increase the document's print count.
                        objPrintDoc.PrintCount = objPrintDoc.PrintCount + 1
                    End If

                    ' Printed starts as True whenever output is wanted. A synchronous Print
                    ' overwrites it with its own outcome; threaded printing leaves it True.
                    objPrintResult.Printed = True

                    If bReturnPrintDocOnly = False Then
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.Printing, "PrintOnThread Start PrintOnThread = " & bPrintOnThread)
                        ' Nothing is sent when no printer number is set, though the document is
                        ' still built and returned.
                        If objPrintDoc.PrinterNo > 0 Then
                            Select Case eSendType
                                Case cPrinting.eNumSendType.ePrinter
                                    If bPrintOnThread Then
                                        objPrintDoc.PrintOnThread(gblOptions.szAppPath, objThisEcr)
                                    Else
                                        objPrintResult.Printed = objPrintDoc.Print(gblOptions.szAppPath, objThisEcr, False, objPrintResult.ErrorMessage, 2)
                                    End If
                                ' Email-only sends fall back to printing when emailing fails, and
                                ' EmailFailed is set.
                                Case cPrinting.eNumSendType.eEmail
                                    If EmailDocument(gblOptions.szAppPath, objPrintDoc, szEmailAddress) Then

                                    Else
                                        objPrintResult.EmailFailed = True

                                        If bPrintOnThread Then
                                            objPrintDoc.PrintOnThread(gblOptions.szAppPath, objThisEcr)
                                        Else
                                            objPrintResult.Printed = objPrintDoc.Print(gblOptions.szAppPath, objThisEcr, False, objPrintResult.ErrorMessage, 2)
                                        End If
                                    End If
                                ' Printer-and-email always prints first and then emails; an email
                                ' failure only sets EmailFailed.
                                Case cPrinting.eNumSendType.ePrinterAndEmail
                                    If bPrintOnThread Then
                                        objPrintDoc.PrintOnThread(gblOptions.szAppPath, objThisEcr)
                                    Else
                                        objPrintResult.Printed = objPrintDoc.Print(gblOptions.szAppPath, objThisEcr, False, objPrintResult.ErrorMessage, 2)
                                    End If
                                    If EmailDocument(gblOptions.szAppPath, objPrintDoc, szEmailAddress) Then

                                    Else
                                        objPrintResult.EmailFailed = True
                                    End If
                                Case Else
                                    If bPrintOnThread Then
                                        objPrintDoc.PrintOnThread(gblOptions.szAppPath, objThisEcr)
                                    Else
                                        objPrintResult.Printed = objPrintDoc.Print(gblOptions.szAppPath, objThisEcr, False, objPrintResult.ErrorMessage, 2)
                                    End If
                            End Select
                        End If
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.Printing, "PrintOnThread End")
                    End If
                End If

                cLog.Log(gblOptions.szAppPath, cLog.eLogType.Printing, "PrintBillReceipt Type = " & eType & " PrinterNo = " & iReceiptPrinterNo & " Unattended = " & bUnattended)
            Next Count

            objPrinters.Close()

            ' Only the last bill's document is returned, including when bReturnPrintDocOnly asked
            ' for no output.
            objPrintResult.PrintDocument = objPrintDoc

        Else
            ' No transaction means no document, no printing and no adjustments; only this message
            ' is set.
            objPrintResult.ErrorMessage = "No Transaction"
        End If

        cLog.Log(gblOptions.szAppPath, cLog.eLogType.Printing, "Out PrintBillReceipt Type = " & eType & " PrinterNo = " & iReceiptPrinterNo & " Unattended = " & bUnattended)

        ' The result is returned whether or not a document was built, so callers must check it
        ' rather than assume output was produced.
        Return objPrintResult

    End Function

End Class
