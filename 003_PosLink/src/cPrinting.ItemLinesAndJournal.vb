' Builds printable documents for transactions and sends them to a receipt printer. The two public
' wrappers pass fixed argument sets to PrintBillReceipt for a no-sale receipt and a seat view,
' while PrintJournal assembles a whole journal document itself: training marker, clerk and till
' header, a dashed block of transaction info, item lines, item count, tax, total, media, change,
' rooms and loyalty statements and card balances, then hands it to PrintOnThread. Item lines come
' from PrintItemLine, which chooses by line type whether a transaction item appears and appends
' its lines to the shared cPrintDocument; PrintItemCorrectedLine does the same but also prints
' error-corrected items with their reason code text.
Partial Public Class cPrinting


    ''' <summary>
    ''' Forwards to PrintBillReceipt with print type eReceiptPrint, the value 1, eNoStub, the
    ''' default tax format, empty strings and the current time. Only the text-file, printer-on,
    ''' clerk, transaction number, printer number, unattended, till, send type and internet
    ''' arguments and the three device objects come from the caller, so any other receipt behaviour
    ''' must be changed in PrintBillReceipt.
    ''' </summary>
    Public Shared Function PrintNoSaleReceipt(ByVal objTrans As EposDatabase.cTransaction, ByVal bRecordTextFile As Boolean, ByVal bPrinterOn As Boolean, ByRef objClerk As EposDatabase.cClerkRec,
                                              ByVal lCurrentTransNo As Long, ByVal iReceiptPrinterNo As Integer, ByVal bUnattended As Boolean, ByVal objThisEcr As EposDatabase.cECRRec,
                                              ByVal eSendType As eNumSendType, ByVal bInterNetOK As Boolean, ByVal objRearDisplay As EposDatabase.cRearDisplay, ByVal objCCTVDevice As EposDatabase.cCCTVDevice,
                                              ByVal objSalesBroadcast As EposDatabase.cSalesBroadcast) As cPrintResult

        Return PrintBillReceipt(Nothing, objTrans, ePrintType.eReceiptPrint, 1, False, bRecordTextFile, bPrinterOn, False, objClerk, False, iReceiptPrinterNo, eStubPrintOptions.eNoStub, True, 0, lCurrentTransNo, eNumTaxFormat.eDefault,
                                True, String.Empty, 0, Nothing, bUnattended, False, objThisEcr, eSendType, String.Empty, True, Date.Now, bInterNetOK, String.Empty, String.Empty, objRearDisplay, objCCTVDevice, objSalesBroadcast, 0, True, False)

    End Function

    ''' <summary>
    ''' Same call shape as PrintNoSaleReceipt but with eSeatView, and with fixed values where that
    ''' method takes arguments: text-file recording off, printer on, transaction number 0,
    ''' unattended off and internet flag True.
    ''' </summary>
    Public Shared Function PrintSeatView(ByVal objTrans As EposDatabase.cTransaction, ByRef objClerk As EposDatabase.cClerkRec,
                                         ByVal iReceiptPrinterNo As Integer, ByVal objThisEcr As EposDatabase.cECRRec, ByVal eSendType As eNumSendType,
                                         ByVal objRearDisplay As EposDatabase.cRearDisplay, ByVal objCCTVDevice As EposDatabase.cCCTVDevice,
                                         ByVal objSalesBroadcast As EposDatabase.cSalesBroadcast) As cPrintResult

        Return PrintBillReceipt(Nothing, objTrans, ePrintType.eSeatView, 1, False, False, True, False, objClerk, False, iReceiptPrinterNo, eStubPrintOptions.eNoStub, True, 0, 0, eNumTaxFormat.eDefault,
                                True, String.Empty, 0, Nothing, False, False, objThisEcr, eSendType, String.Empty, True, Date.Now, True, String.Empty, String.Empty, objRearDisplay, objCCTVDevice, objSalesBroadcast, 0, True, False)

    End Function


    ''' <summary>
    ''' Returns True only when lines were appended to PrintDoc. PrintJournal relies on this to count
    ''' quantities, so a type that prints but returns False would drop out of the item count.
    ''' </summary>
    Private Shared Function PrintItemLine(ByVal objItem As EposDatabase.cTransItem, ByVal PrintDoc As cPrintDocument, ByVal bPrintAllItems As Boolean,
                                          ByVal szCurrencySymbol As String, ByVal bPrintPrices As Boolean, ByVal bIgnoreQty As Boolean) As Boolean

        Dim bPrintLine As Boolean = False
        Dim TransPrintDocLine As cPrintDocLine
        Dim adjs As New EposDatabase.cAdjustments

        ' These checks run before the bPrintAllItems override, so error-corrected and
        ' receipt-hidden items are left out even from the journal.
        If objItem.ErrorCorrected = True Then Return False
        If objItem.HiddenOnReceipt = True Then Return False

        ' Only the listed types are selected for printing on their own; type 90 is set False
        ' explicitly, and type 14 and every unlisted type leave bPrintLine False, whatever
        ' AddToSubTotal holds.
        Select Case objItem.LineType

            Case 3  'Adjustment
                bPrintLine = True
            Case 50 'Addtional Item
                bPrintLine = True
            Case 18 'Vat Item
                bPrintLine = True
            Case 29 'Loyalty Item
                bPrintLine = True
            Case 61 'Exchange Rate Item
                bPrintLine = True
            Case 74 'Table Sales Item
                bPrintLine = True
            Case 28 'Open Price item 
                bPrintLine = True
            Case 31  'Bill Breaker
                bPrintLine = True
            Case 45  'Pay Break
                bPrintLine = True
            Case 60  'Foreign Currency used Line
                bPrintLine = True
            Case 59  'No sale
                bPrintLine = True
            Case 66  'PriceOverride
                bPrintLine = True
            Case 30  'Sublines
                bPrintLine = True
            Case 90  'Bill Info - Number of People using till
                bPrintLine = False
            Case 91  'Offline Interface Item
                bPrintLine = True
            Case 1  'Offline Descriptors
                bPrintLine = True
            Case 14
            Case Else
                If (objItem.AddToSubTotal = True) Then
                    'fine
                End If
        End Select

        ' Print-all mode replaces the choice by type: every item prints except journal-hidden ones
        ' and type 21. For example a type 90 bill info line is skipped on a receipt but printed
        ' when bPrintAllItems is True.
        If bPrintAllItems = True Then
            bPrintLine = True
            If objItem.HiddenOnJournal = True Then bPrintLine = False
            If objItem.LineType = 21 Then bPrintLine = False
        End If

        If bPrintLine = True Then

            Dim bPrintBold As Boolean = False
            Dim bPrintDBLHeight As Boolean = False
            Dim bPrintQty As Boolean = True
            Dim CurrencySymb As String = szCurrencySymbol
            ' The global NoCurrencyOnLines option blanks the symbol for every line this item adds,
            ' including the extra description lines below.
            If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.NoCurrencyOnLines) = True Then
                CurrencySymb = String.Empty
            End If
            Dim adjitem As EposDatabase.cAdjustmentsItem
            ' For adjustment lines the item's Offset is the key into the adjustment cache; the
            ' bold and double-height settings found there apply to every line added for this item.
            ' When the lookup returns Nothing, plain formatting is kept.
            If objItem.LineType = 3 Then
                adjitem = adjs.FindCache(objItem.Offset)
                If adjitem IsNot Nothing Then
                    bPrintBold = adjitem.m_bPrintBold
                    bPrintDBLHeight = adjitem.m_bPrintDBLHeight
                End If
            End If


            ' VB reads this as a nested If in the Else part: bIgnoreQty wins, and only when it is
            ' False does the item's own hidden-quantity flag decide.
            If bIgnoreQty = True Then bPrintQty = False Else If objItem.QuantityColoumHidden = True Then bPrintQty = False

            Dim szDesc As String = objItem.Description
            Dim szSecondaryDesc As String = objItem.SecondaryDesc

            ' A non-empty receipt description replaces the main description unless the item asks
            ' for it printed on its own line underneath.
            If objItem.PrintRececiptDescUnderDesc = False AndAlso objItem.ReceiptDescription.Length > 0 Then
                szDesc = objItem.ReceiptDescription
            End If

            ' Case-insensitive compare drops a secondary text that repeats the chosen description,
            ' e.g. main "Cola" and secondary "COLA" prints only "Cola". The compare uses the
            ' receipt description when it was substituted above.
            If szSecondaryDesc.ToLower = szDesc.ToLower Then szSecondaryDesc = String.Empty

            ' Only this first line carries quantity and total value; the follow-on lines pass 0
            ' for both with quantity and price hidden, so they print as plain text under the item.
            TransPrintDocLine = New cPrintDocLine
            TransPrintDocLine.AddItem(CurrencySymb, objItem.Quantity, szDesc, objItem.TotalValue,
                                                   bPrintBold, bPrintDBLHeight, bPrintQty, bPrintPrices, szSecondaryDesc)
            PrintDoc.AddLine = TransPrintDocLine

            If objItem.PrintRececiptDescUnderDesc = True AndAlso objItem.ReceiptDescription.Length > 0 Then
                TransPrintDocLine = New cPrintDocLine
                TransPrintDocLine.AddItem(CurrencySymb, 0, objItem.ReceiptDescription, 0,
                                                       bPrintBold, bPrintDBLHeight, False, False, String.Empty)
                PrintDoc.AddLine = TransPrintDocLine
            End If


            ' For type 1 items entered by manual weight the alternative description gets " MAN WT"
            ' appended, e.g. "ABC" prints as "ABC MAN WT"; other types print it unchanged.
            If objItem.AltDescription.Length > 0 Then
                Dim szDesc2 As String = objItem.AltDescription
                If (objItem.LineType = 1) AndAlso (objItem.ManualWeightEntry = True) Then
                    szDesc2 &= " MAN WT"
                End If
                TransPrintDocLine = New cPrintDocLine
                TransPrintDocLine.AddItem(CurrencySymb, 0, szDesc2, 0,
                                                       bPrintBold, bPrintDBLHeight, False, False, String.Empty)
                PrintDoc.AddLine = TransPrintDocLine
            End If
            ' Pay break (45) and bill breaker (31) lines add a second alternative description and,
            ' when Offset is positive, a reference line; Offset 42 prints "Ref: 42", while 0 adds
            ' nothing.
            If (objItem.LineType = 45) Or (objItem.LineType = 31) Then     'PayBreak line Line
                If objItem.AltDescription2.Length > 0 Then
                    TransPrintDocLine = New cPrintDocLine
                    TransPrintDocLine.AddItem(CurrencySymb, 0, objItem.AltDescription2, 0,
                                                           bPrintBold, bPrintDBLHeight, False, False, String.Empty)
                    PrintDoc.AddLine = TransPrintDocLine
                End If
                If objItem.Offset > 0 Then
                    Dim szOffset As String = "Ref: " & objItem.Offset
                    TransPrintDocLine = New cPrintDocLine
                    TransPrintDocLine.AddItem(CurrencySymb, 0, szOffset, 0,
                                                           bPrintBold, bPrintDBLHeight, False, False, String.Empty)
                    PrintDoc.AddLine = TransPrintDocLine
                End If
            End If


            ' Both eRefund and eCorrected items get the same localised REFUND text wrapped in
            ' carets; other refund types add no marker.
            Select Case objItem.RefundType

                Case EposDatabase.cTransItem.eRefundType.eRefund
                    TransPrintDocLine = New cPrintDocLine
                    TransPrintDocLine.AddRefundText("^^^ " & EposDatabase.cUsrTxt.Txt("REFUND") & " ^^^")
                    PrintDoc.AddLine = TransPrintDocLine

                Case EposDatabase.cTransItem.eRefundType.eCorrected
                    TransPrintDocLine = New cPrintDocLine
                    TransPrintDocLine.AddRefundText("^^^ " & EposDatabase.cUsrTxt.Txt("REFUND") & " ^^^")
                    PrintDoc.AddLine = TransPrintDocLine

            End Select

        End If


        Return bPrintLine

    End Function

    ''' <summary>
    ''' Differs from PrintItemLine in that error-corrected and receipt-hidden items are not skipped,
    ''' prices always print, there is no quantity override, types 50, 59, 60, 66 and 91 are not
    ''' selected by type, no refund marker or pay-break reference is added, and corrected items get
    ''' a reason line. Returns True when lines were appended.
    ''' </summary>
    Private Shared Function PrintItemCorrectedLine(ByVal objItem As EposDatabase.cTransItem, ByVal PrintDoc As cPrintDocument, ByVal bPrintAllItems As Boolean, ByVal szCurrencySymbol As String) As Boolean

        Dim bPrintLine As Boolean = False
        Dim TransPrintDocLine As cPrintDocLine
        Dim adjs As New EposDatabase.cAdjustments

        Select Case objItem.LineType

            Case 3  'Adjustment
                bPrintLine = True
            Case 18 'Vat Item
                bPrintLine = True
            Case 29 'Loyalty Item
                bPrintLine = True
            Case 61 'Exchange Rate Item
                bPrintLine = True
            Case 74 'Table Sales Item
                bPrintLine = True
            Case 28 'Open Price item 
                bPrintLine = True
            Case 31  'Bill Breaker
                bPrintLine = True
            Case 45  'Pay Break
                bPrintLine = True
            Case 30  'Sublines
                bPrintLine = True

            Case 1  'Offline Descriptors
                bPrintLine = True
                ' A type 1 item with zero value and DontShowOnReceiptIfZeroValue set is dropped,
                ' e.g. TotalValue 0 with the flag on prints nothing, unless print-all mode below
                ' turns it back on.
                If objItem.TotalValue = 0 AndAlso objItem.DontShowOnReceiptIfZeroValue Then bPrintLine = False

            Case Else
                If (objItem.AddToSubTotal = True) Then
                    'fine
                End If
        End Select

        ' Same print-all override as PrintItemLine: everything except journal-hidden items and
        ' type 21 prints.
        If bPrintAllItems = True Then
            bPrintLine = True
            If objItem.HiddenOnJournal = True Then bPrintLine = False
            If objItem.LineType = 21 Then bPrintLine = False
        End If

        If bPrintLine = True Then

            Dim bPrintBold As Boolean = False
            Dim bPrintDBLHeight As Boolean = False
            Dim bPrintQty As Boolean = True
            Dim CurrencySymb As String = szCurrencySymbol
            If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.NoCurrencyOnLines) = True Then
                CurrencySymb = String.Empty
            End If
            Dim adjitem As EposDatabase.cAdjustmentsItem
            If objItem.LineType = 3 Then
                adjitem = adjs.FindCache(objItem.Offset)
                If adjitem IsNot Nothing Then
                    bPrintBold = adjitem.m_bPrintBold
                    bPrintDBLHeight = adjitem.m_bPrintDBLHeight
                End If
            End If
            ' Only the item's own flag hides the quantity here, since this method takes no
            ' bIgnoreQty argument.
            If objItem.QuantityColoumHidden = True Then bPrintQty = False

            Dim szDesc As String = objItem.Description
            Dim szSecondaryDesc As String = objItem.SecondaryDesc

            If objItem.PrintRececiptDescUnderDesc = False AndAlso objItem.ReceiptDescription.Length > 0 Then
                szDesc = objItem.ReceiptDescription
            End If

            If szSecondaryDesc.ToLower = szDesc.ToLower Then szSecondaryDesc = String.Empty

            TransPrintDocLine = New cPrintDocLine
            ' Prices are always printed on the main line here, unlike PrintItemLine, which takes
            ' bPrintPrices from the caller.
            TransPrintDocLine.AddItem(CurrencySymb, objItem.Quantity, szDesc, objItem.TotalValue,
                                                   bPrintBold, bPrintDBLHeight, bPrintQty, True, szSecondaryDesc)
            PrintDoc.AddLine = TransPrintDocLine

            If objItem.PrintRececiptDescUnderDesc = True AndAlso objItem.ReceiptDescription.Length > 0 Then
                TransPrintDocLine = New cPrintDocLine
                TransPrintDocLine.AddItem(CurrencySymb, 0, objItem.ReceiptDescription, 0,
                                                       bPrintBold, bPrintDBLHeight, False, False, String.Empty)
                PrintDoc.AddLine = TransPrintDocLine
            End If

            If objItem.AltDescription.Length > 0 Then
                Dim szDesc2 As String = objItem.AltDescription
                If (objItem.LineType = 1) AndAlso (objItem.ManualWeightEntry = True) Then
                    szDesc2 &= " MAN WT"
                End If
                TransPrintDocLine = New cPrintDocLine
                TransPrintDocLine.AddItem(CurrencySymb, 0, szDesc2, 0,
                                                       bPrintBold, bPrintDBLHeight, False, False, String.Empty)
                PrintDoc.AddLine = TransPrintDocLine
            End If

            ' A reason line is added only for error-corrected items with a positive reason number;
            ' a reason of 0 prints nothing extra.
            If objItem.ErrorCorrected = True Then
                If objItem.ErrorCorrectReason > 0 Then

                    ' The reason list searched depends on the correction: RefundReason by default,
                    ' ErrorCorrectionReason when CorrectedStatus is eCorrected. The same number
                    ' can therefore give different text in each list.
                    Dim eReasonsCodesType As EposDatabase.cReasonCodes.eReasonCodes = EposDatabase.cReasonCodes.eReasonCodes.RefundReason 'RefundReason
                    If objItem.CorrectedStatus = EposDatabase.cTransItem.eCorrectionType.eCorrected Then eReasonsCodesType = EposDatabase.cReasonCodes.eReasonCodes.ErrorCorrectionReason     ' 10 = ErrorCorrectReason

                    Dim ReasonsCodesRec As EposDatabase.cReasonCodesRec = New EposDatabase.cReasonCodes().FindCache(eReasonsCodesType, objItem.ErrorCorrectReason)
                    ' The reason line is added only when the lookup finds a record and its
                    ' description is non-empty; otherwise the item prints without it.
                    If ReasonsCodesRec IsNot Nothing Then
                        If ReasonsCodesRec.Description IsNot Nothing Then
                            If ReasonsCodesRec.Description.Length > 0 Then
                                TransPrintDocLine = New cPrintDocLine
                                TransPrintDocLine.AddRefundText("^^^ " & ReasonsCodesRec.Description & " ^^^")
                                PrintDoc.AddLine = TransPrintDocLine
                            End If
                        End If
                    End If

                End If
            End If

        End If

        Return bPrintLine

    End Function

    ''' <summary>
    ''' Returns a cPrintResult whose Printed is True only when a printer record was found for
    ''' iReceiptPrinterNo and the document was passed to PrintOnThread. objTrans and objCurrentClerk
    ''' are ByRef but only read here.
    ''' </summary>
    Public Shared Function PrintJournal(ByRef objTrans As EposDatabase.cTransaction, ByVal lCurrentTransNo As Long,
                                        ByVal iReceiptPrinterNo As Integer, ByRef objCurrentClerk As EposDatabase.cClerkRec,
                                        ByVal objThisEcr As EposDatabase.cECRRec) As cPrintResult
        'Assume a Print error and set to OK at end.

        Dim PrintersDB As New EposDatabase.cPrinters

        Dim JournalDocument As cPrintDocument = Nothing

        Dim JournalLine As cPrintDocLine

        Dim TransItem As EposDatabase.cTransItem

        Dim PrinterRec As EposDatabase.cPrintersRec = Nothing

        Dim dtTime As Date

        Dim lPrinterNo As Long

        Dim PrintResultOut As New cPrintResult

        Dim iItemCount As Long = 0

        ' Currency settings are read before the Nothing check; their symbol is used for the
        ' document, item, tax, total and card balance lines.
        Dim CurrencySettings As EposDatabase.cGlobalSettings.cCurrencySettings = New EposDatabase.cGlobalSettings().GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.eCurrencySettings)

        ' With no transaction, a new result is returned without touching Printed or any printer.
        If objTrans Is Nothing Then Return PrintResultOut

        ' The printer is resolved through the cache only for a positive number; a zero number or
        ' an unknown printer leaves lPrinterNo at 0, which sends control to the Else branch that
        ' reports Printed False.
        If iReceiptPrinterNo > 0 Then
            PrinterRec = PrintersDB.FindCache(iReceiptPrinterNo)
        End If

        If PrinterRec IsNot Nothing Then
            lPrinterNo = PrinterRec.m_lPrinterNo
        End If

        ' Covers(True) is read once here and decides below whether a covers line is added.
        Dim lCoverCount As Long = objTrans.Covers(True)

        If lPrinterNo > 0 Then      ' i.e a receipt has to be printed

            JournalDocument = New cPrintDocument
            JournalDocument.PrinterNo = lPrinterNo
            JournalDocument.CurrencyChar = CurrencySettings.CurrencySymbol

            ' Training transactions are marked at the top here and again in the footer near the
            ' end, so both ends of the printout show it.
            If objTrans.TrainingTrack = True Then
                JournalDocument.AddBlankLine()
                JournalLine = New cPrintDocLine
                JournalLine.AddHeader(EposDatabase.cUsrTxt.Txt("TRAINING"), False, True, True, cPrintDocLine.enumJustify.eCentre)
                JournalDocument.AddLine = JournalLine
            End If

            JournalDocument.AddBlankLine()

            AddClerkTillHeader(JournalDocument, objCurrentClerk, objTrans, objThisEcr, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.ShowTillRollNoOnHeader),
                               EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.ShowDateOnHeader))

            JournalLine = New cPrintDocLine()
            ' The transaction number printed is the one the caller passes, not one read from
            ' objTrans.
            JournalLine.AddDateTransNo(String.Empty, lCurrentTransNo)
            JournalDocument.AddLine() = JournalLine

            JournalDocument.AddBlankLine()

            ' Controls the info block: the first info line that appears is preceded by a dashed
            ' line, and a closing dash is added after the block only if at least one line
            ' appeared. For example a table transaction with 4 covers prints dash, Table, Covers,
            ' dash; a transaction with no info prints neither dash.
            Dim bFirstInfoLine As Boolean = True

            If objTrans.TrackType = EposDatabase.cTransaction.eTrackType.eTable Then
                If bFirstInfoLine = True Then
                    'Add a dashline ;-)
                    JournalLine = New cPrintDocLine()
                    JournalLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                    JournalDocument.AddLine = JournalLine
                    bFirstInfoLine = False
                End If
                JournalLine = New cPrintDocLine()
                ' For tables the transaction Offset is passed as both numeric arguments of the
                ' table line.
                JournalLine.AddTableLine(EposDatabase.cUsrTxt.Txt("Table") & ":", objTrans.Offset, objTrans.Offset, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.ShowFullTillRollNoOnItems), True, True)
                JournalDocument.AddLine = JournalLine
            End If

            If objTrans.TrackType = EposDatabase.cTransaction.eTrackType.eTab Then
                If bFirstInfoLine = True Then
                    'Add a dashline ;-)
                    JournalLine = New cPrintDocLine()
                    JournalLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                    JournalDocument.AddLine = JournalLine
                    bFirstInfoLine = False
                End If
                JournalLine = New cPrintDocLine()
                JournalLine.AddTabLine(EposDatabase.cUsrTxt.Txt("Tab") & ":", objTrans.Offset, False, True, True)
                JournalDocument.AddLine = JournalLine
            End If

            If lCoverCount > 0 Then
                If bFirstInfoLine = True Then
                    'Add a dashline 
                    JournalLine = New cPrintDocLine()
                    JournalLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                    JournalDocument.AddLine = JournalLine
                    bFirstInfoLine = False
                End If
                JournalLine = New cPrintDocLine()
                ' The DontShowCoversSeatsOnJournal option is passed to the line builder, which
                ' decides what it does with the covers count.
                JournalLine.AddCoversLine(EposDatabase.cUsrTxt.Txt("Covers") & ":", lCoverCount, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.DontShowCoversSeatsOnJournal))
                JournalDocument.AddLine = JournalLine
            End If

            If objTrans.SeatingArea > 0 Then
                If bFirstInfoLine = True Then
                    'Add a dashline 
                    JournalLine = New cPrintDocLine()
                    JournalLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                    JournalDocument.AddLine = JournalLine
                    bFirstInfoLine = False
                End If
                JournalLine = New cPrintDocLine()
                ' If the seating area is not found in the cache, the line falls back to the
                ' localised "Seating Area:" label plus the area number with normal print; a found
                ' area supplies its description and its red and double-height settings.
                Dim objSeatArea As EposDatabase.cSeatingAreasRec = New EposDatabase.cSeatingAreas().FindCache(objTrans.SeatingArea)
                Dim szSeatDesc As String = EposDatabase.cUsrTxt.Txt("Seating Area") & ":" & objTrans.SeatingArea
                Dim bSeatRed As Boolean = False
                Dim bSeatDBL As Boolean = False
                If objSeatArea IsNot Nothing Then
                    szSeatDesc = objSeatArea.Description
                    bSeatRed = objSeatArea.PrintRed
                    bSeatDBL = objSeatArea.PrintDBLHeight
                End If
                JournalLine.AddSeatAreaLine(szSeatDesc, bSeatRed, bSeatDBL)
                JournalDocument.AddLine = JournalLine
            End If


            If objTrans.TrackName <> String.Empty Then
                If bFirstInfoLine = True Then
                    'Add a dashline 
                    JournalLine = New cPrintDocLine()
                    JournalLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                    JournalDocument.AddLine = JournalLine
                    bFirstInfoLine = False
                End If
                JournalLine = New cPrintDocLine()
                JournalLine.AddTrackNameLine(objTrans.TrackName)
                JournalDocument.AddLine = JournalLine
            End If

            Dim bPrintingBillNo As Boolean = False
            ' The bill number line needs both a positive BillNo and the ShowBillNoReceipt option;
            ' a bill number of 0 never prints.
            If objTrans.BillNo > 0 Then bPrintingBillNo = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.ShowBillNoReceipt)

            If bPrintingBillNo = True Then
                If bFirstInfoLine = True Then
                    'Add a dashline 
                    JournalLine = New cPrintDocLine()
                    JournalLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                    JournalDocument.AddLine = JournalLine
                    bFirstInfoLine = False
                End If
                JournalLine = New cPrintDocLine()
                JournalLine.AddBillNoLine(EposDatabase.cUsrTxt.Txt("Bill") & ":", objTrans.BillNo, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.ShowSurchargeBillNo))
                JournalDocument.AddLine = JournalLine
            End If

            If (objTrans.DeliveryLocation.Length > 0) Then
                If bFirstInfoLine = True Then
                    'Add a dashline 
                    JournalLine = New cPrintDocLine()
                    JournalLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                    JournalDocument.AddLine = JournalLine
                    bFirstInfoLine = False
                End If
                JournalLine = New cPrintDocLine
                JournalLine.AddSeatDeliveryLocationLine("Deliver to: " & objTrans.DeliveryLocation, False, False)
                ' The delivery line is tagged with the eHeader KP line type, unlike the other info
                ' lines.
                JournalLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
                JournalDocument.AddLine = JournalLine
            End If

            If bFirstInfoLine = False Then
                JournalLine = New cPrintDocLine()
                JournalLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                JournalDocument.AddLine = JournalLine
            End If

            JournalDocument.AddBlankLine()

            Dim bItemJournal As Boolean
            ' Items come consolidated and each is passed to PrintItemLine in print-all mode with
            ' prices shown and quantity not ignored. Only items that returned True add their
            ' Quantity to the count.
            For Each TransItem In objTrans.ConsolidatedItems(False, dtTime, False, False).Values
                bItemJournal = PrintItemLine(TransItem, JournalDocument, True, CurrencySettings.CurrencySymbol, True, False)
                If bItemJournal = True Then iItemCount += TransItem.Quantity

            Next

            JournalDocument.AddBlankLine()

            ' The count is made positive after summing, so a refund-only journal of -3 shows 3
            ' Items. Mixed signs cancel first: +2 and -2 give 0, and no count line is printed.
            If iItemCount < 0 Then iItemCount *= -1
            If iItemCount > 0 Then
                JournalLine = New cPrintDocLine
                Dim szItemCountText = " " & EposDatabase.cUsrTxt.Txt("Items")
                ' Counts below 2 use the singular text, so 1 prints " Item" and 3 prints " Items".
                If iItemCount < 2 Then
                    szItemCountText = " " & EposDatabase.cUsrTxt.Txt("Item")
                End If
                JournalLine.AddItemCountLine(iItemCount, szItemCountText)
                JournalDocument.AddLine = JournalLine
            End If

            Dim blnTaxNotAdded As Boolean = True
            Dim objTaxTotal As EposDatabase.cTaxRatesRec
            Dim TotalTaxNotAdded As Double = 0
            Dim TotalTaxAdded As Double = 0
            ' Add-on and non-add-on tax are summed across all rates to choose the layout below.
            For Each objTaxTotal In objTrans.GetTaxTotals.Items
                TotalTaxNotAdded += objTaxTotal.m_dTotalNonAddOnTax
                TotalTaxAdded += objTaxTotal.m_dTotalAddOnTax
            Next
            ' When both sums are non-zero, tax prints in two passes: every ADD ON line, then every
            ' NON ADD line, each only for a positive amount on a rate shown on receipts. Otherwise
            ' each shown rate prints one line with its TotalTax. For example add-on 1.50 and
            ' non-add-on 0.80 gives both sections, while add-on 0 gives the single-line layout.
            ' blnTaxNotAdded puts one blank line before the first tax line only.
            If TotalTaxNotAdded <> 0 And TotalTaxAdded <> 0 Then
                For Each objTaxTotal In objTrans.GetTaxTotals.Items
                    If objTaxTotal.ShowOnReceipt = True Then
                        If objTaxTotal.m_dTotalAddOnTax > 0 Then
                            If blnTaxNotAdded = True Then
                                JournalDocument.AddBlankLine()
                                blnTaxNotAdded = False
                            End If
                            JournalLine = New cPrintDocLine
                            JournalLine.AddTaxItem(CurrencySettings.CurrencySymbol, 0, EposDatabase.cUsrTxt.Txt("ADD ON") & " " & objTaxTotal.Description, CDbl(objTaxTotal.m_dTotalAddOnTax), False)
                            JournalDocument.AddLine = JournalLine
                        End If
                    End If
                Next
                For Each objTaxTotal In objTrans.GetTaxTotals.Items
                    If objTaxTotal.ShowOnReceipt = True Then
                        If objTaxTotal.m_dTotalNonAddOnTax > 0 Then
                            If blnTaxNotAdded = True Then
                                JournalDocument.AddBlankLine()
                                blnTaxNotAdded = False
                            End If
                            JournalLine = New cPrintDocLine
                            JournalLine.AddTaxItem(CurrencySettings.CurrencySymbol, 0, EposDatabase.cUsrTxt.Txt("NON ADD") & " " & objTaxTotal.Description, CDbl(objTaxTotal.m_dTotalNonAddOnTax), False)
                            JournalDocument.AddLine = JournalLine
                        End If
                    End If
                Next

            Else
                For Each objTaxTotal In objTrans.GetTaxTotals.Items
                    If objTaxTotal.ShowOnReceipt = True Then
                        If blnTaxNotAdded = True Then
                            JournalDocument.AddBlankLine()
                            blnTaxNotAdded = False
                        End If
                        JournalLine = New cPrintDocLine
                        JournalLine.AddTaxItem(CurrencySettings.CurrencySymbol, 0, objTaxTotal.Description, CDbl(objTaxTotal.TotalTax), False)
                        JournalDocument.AddLine = JournalLine
                    End If
                Next
            End If

            ' A blank line is added only when the last line is not already blank, so the total
            ' gets a single gap whether or not tax lines were printed.
            If JournalDocument.LastLineType <> cPrintDocLine.eLineType.eBlankLine Then JournalDocument.AddBlankLine()

            JournalLine = New cPrintDocLine
            JournalLine.AddTotalLine(EposDatabase.cUsrTxt.Txt("TOTAL"), CurrencySettings.CurrencySymbol, CDbl(objTrans.SaleTotal(False, False)), False, False)
            JournalDocument.AddLine = JournalLine

            JournalDocument.AddBlankLine()

            Dim TotalMediaNotCorrected As Double = 0
            ' Each media line that was not error corrected is printed with its own currency symbol
            ' and value.
            For Each TransItem In objTrans.Medias(False).Items
                If TransItem.ErrorCorrected = False Then
                    JournalLine = New cPrintDocLine
                    JournalLine.AddMediaItem(TransItem.Description, TransItem.CurrencySymbol, TransItem.TotalValue)
                    JournalDocument.AddLine = JournalLine
                    TotalMediaNotCorrected += TransItem.TotalValue
                End If
            Next
            If JournalDocument.LastLineType <> cPrintDocLine.eLineType.eBlankLine Then JournalDocument.AddBlankLine()


            Dim dPaidBackValue As Decimal = 0
            Dim szCurrecySymbol As String = String.Empty
            ' Change is the sum of TotalValue over payment lines that were not error corrected,
            ' and the symbol is taken from the last such line. A sum of 0 prints no change line.
            For Each TransItem In objTrans.TransItems.Items
                If TransItem IsNot Nothing AndAlso TransItem.ErrorCorrected = False AndAlso TransItem.LineType = EposDatabase.cTransItem.eLineTypes.ePayment Then
                    dPaidBackValue += TransItem.TotalValue
                    szCurrecySymbol = TransItem.CurrencySymbol
                End If
            Next
            If dPaidBackValue <> 0 Then
                JournalLine = New cPrintDocLine
                JournalLine.AddChangeLine(EposDatabase.cUsrTxt.Txt("CHANGE"), szCurrecySymbol, dPaidBackValue)
                JournalDocument.AddLine = JournalLine
            End If

            ' The rooms statement is appended after the change line.
            PrintRoomsStatement(JournalDocument, objTrans, CurrencySettings.CurrencySymbol)

            ' Loyalty printing is turned off when the HidePointValuesReceipt option is set, when
            ' there is no loyalty card, or when Spends1Pt is on and both used cash and awarded
            ' points are 0. PrintLoyaltyStatement is still called with the flag and the card info,
            ' which may be Nothing.
            Dim bPrintLoyalty As Boolean = True
            Dim LoyaltyInfo As EposDatabase.cTransactionItems.cLoyaltyInfo = objTrans.GetLastLoyaltyCard

            If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.HidePointValuesReceipt) = True Then
                bPrintLoyalty = False
            ElseIf LoyaltyInfo Is Nothing Then
                bPrintLoyalty = False
            Else

                'If we have received totals of 0 in Today Awarded and or purchasing & in valued value then
                'They REALLY dont want it printing ;-)
                If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.Spends1Pt) = True AndAlso LoyaltyInfo.m_dUsedCash = 0 AndAlso LoyaltyInfo.m_lAwardedPoints = 0 Then
                    bPrintLoyalty = False
                End If

            End If

            PrintLoyaltyStatement(JournalDocument, LoyaltyInfo, bPrintLoyalty, iReceiptPrinterNo, objTrans, objCurrentClerk, objThisEcr)

            ' Card numbers are collected from loyalty lines that were not error corrected, for
            ' gift, credit and procurement card types; Contains keeps each number once, in
            ' first-seen order. Other card types add nothing.
            Dim alCards As New ArrayList
            For Each TransItem In objTrans.TransItems.Items
                If TransItem IsNot Nothing AndAlso TransItem.ErrorCorrected = False AndAlso TransItem.LineType = EposDatabase.cTransItem.eLineTypes.eLoyalty Then
                    Select Case TransItem.CardTypeUsed
                        Case EposDatabase.cTransItem.eCardType.eGiftCard
                            If alCards.Contains(TransItem.CardNoUsed) = True Then Continue For
                            alCards.Add(TransItem.CardNoUsed)
                        Case EposDatabase.cTransItem.eCardType.eCredit
                            If alCards.Contains(TransItem.CardNoUsed) = True Then Continue For
                            alCards.Add(TransItem.CardNoUsed)
                        Case EposDatabase.cTransItem.eCardType.eProcurement
                            If alCards.Contains(TransItem.CardNoUsed) = True Then Continue For
                            alCards.Add(TransItem.CardNoUsed)
                        Case Else

                    End Select
                End If
            Next

            ' Each collected card prints one balance line; the balance and the expiry date are
            ' looked up with the gift card type for all three collected card types.
            For Each szCardNo As String In alCards
                JournalLine = New cPrintDocLine
                JournalLine.AddLoyaltyPointsLine(EposDatabase.cGlobalOptions.GetOption.GiftCardDescription & " " & EposDatabase.cUsrTxt.Txt("Balance") & ": ", CurrencySettings.CurrencySymbol, 0, objTrans.GetCardBalance(szCardNo, EposDatabase.cTransItem.eCardType.eGiftCard), False, False, False, EposDatabase.cTransactionItems.cLoyaltyInfo.eNumSchemeType.eNoLoyaltyScheme, False)
                JournalDocument.AddLine() = JournalLine
                Dim datExpireTime As Date = objTrans.GetCardExpireDate(szCardNo, EposDatabase.cTransItem.eCardType.eGiftCard)
                ' Only an expiry date with year after 1900 is printed, so a card with no real date
                ' shows its balance line alone.
                If datExpireTime.Year > 1900 Then
                    JournalLine = New cPrintDocLine
                    JournalLine.AddLoyaltyNameLine("Expire Date: " & EposDatabase.cUtilities.FormatDateString(datExpireTime, False, "/"), False, False, False)
                    JournalDocument.AddLine() = JournalLine
                End If
            Next


            If objTrans.TrainingTrack = True Then
                JournalDocument.AddBlankLine()
                JournalLine = New cPrintDocLine
                JournalLine.AddFooter(EposDatabase.cUsrTxt.Txt("TRAINING"), False, True, True, cPrintDocLine.enumJustify.eCentre, False)
                JournalDocument.AddLine = JournalLine
            End If

            ' PrintCount is increased before the document is handed to PrintOnThread.
            JournalDocument.PrintCount += 1

            ' Printed is set to True once PrintOnThread returns; this method does not examine
            ' anything from the print itself.
            JournalDocument.PrintOnThread(gblOptions.szAppPath, objThisEcr)

            PrintResultOut.Printed = True

        Else

            PrintResultOut.Printed = False

        End If

        Return PrintResultOut

    End Function

End Class
