' Adds numbered tickets for transaction item lines to one receipt-printer document and closes each
' ticket copy with kitchen-printer footer lines. It also resets the per-slot last-sent kitchen
' quantities of a transaction, and forwards bill, web and room receipt requests to
' PrintBillReceipt with fixed arguments. Gift card redemption lines are gathered into a sorted
' list keyed by transaction reference. PrintTickets checks the printer first, builds the document
' lazily ticket by ticket with AddKPFooterLines, and only then sends it on a thread.
Imports EposDatabase
Imports System.Drawing.Imaging

Partial Public Class cPrinting

  ''' <summary>
  ''' Appends these to objPrintDoc in order: an allergen block, the decoded control text of footer
  ''' lines still awaiting a kitchen send, a line with the terminal description and szKPDesc, an
  ''' optional training banner, a coded terminal/location line and a date-time-tracking line.
  ''' Nothing is added when the document or the transaction is Nothing. Everything after the control
  ''' lines needs objThisEcr. Each added line is tagged as a header or a footer through KPLineType.
  ''' </summary>
  Private Shared Sub AddKPFooterLines(ByRef objPrintDoc As cPrintDocument,
                               ByRef objTransaction As cTransaction,
                               objThisEcr As cECRRec,
                               szKPDesc As String)
    Dim objThisLine As cPrintDocLine
    Dim arrControlLines As ArrayList
    Dim arrPrintLines As ArrayList
    Dim bFirstAllergen As Boolean
    Dim objLineItem As cTransItem
    Dim objAllergen As cAllergenRec

    If (objPrintDoc IsNot Nothing AndAlso objTransaction IsNot Nothing) Then
      If (objTransaction.Allergens IsNot Nothing AndAlso objTransaction.Allergens.Count > 0) Then
        ' bFirstAllergen makes the heading appear once, before the first allergen. After the loop
        ' it tells whether any allergen was printed, so the closing dashes appear only when the
        ' heading did.
        bFirstAllergen = True
        For Each objAllergen In objTransaction.Allergens.Items
          If (bFirstAllergen) Then
            objThisLine = New cPrintDocLine
            objThisLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
            objThisLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
            objPrintDoc.AddLine = objThisLine
            objThisLine = New cPrintDocLine
            objThisLine.AddLine("** Customer Allergens **", cPrintDocLine.enumJustify.eCentre, False, False, True, True, False, cPrintDocLine.eTemplateLineType.eHeadings)
            objThisLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
            objPrintDoc.AddLine = objThisLine
            bFirstAllergen = False
          End If
          objThisLine = New cPrintDocLine
          ' Each allergen description becomes its own centred header line in the same style as the
          ' heading above it.
          objThisLine.AddLine(objAllergen.Desctiption, cPrintDocLine.enumJustify.eCentre, False, False, True, True, False, cPrintDocLine.eTemplateLineType.eHeadings)
          objThisLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
          objPrintDoc.AddLine = objThisLine
        Next
        If Not bFirstAllergen Then      'As one has been printed:
          objThisLine = New cPrintDocLine
          objThisLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
          objThisLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
          objPrintDoc.AddLine = objThisLine
          'and finish with a blank line
          objPrintDoc.AddBlankLine()
        End If
      End If

      'Control Lines
      arrControlLines = New ArrayList
      ' Only footer KP lines that are not corrected and still need a kitchen send are kept. The
      ' block below, bracketed by blank lines, is written only when at least one line qualifies.
      arrPrintLines = objTransaction.GetLineItemsNotCorrected(cTransItem.eLineTypes.eFooterKP)
      If (arrPrintLines IsNot Nothing AndAlso arrPrintLines.Count > 0) Then
        For Each objLineItem In arrPrintLines
          If (objLineItem.NeedKPSend) Then arrControlLines.Add(objLineItem)
        Next
      End If

      If (arrControlLines.Count > 0) Then
        objPrintDoc.AddBlankLine()
        For Each objLineItem In arrControlLines
          If (objLineItem.PrintText1.Length > 0) Then
            ' PrintText1 can hold several encoded entries joined by character &H1E. Each non-empty
            ' piece is decoded by cPrintText into text, justification and width, height and bold
            ' flags, and becomes one footer line. For example, a value holding A, an empty piece
            ' and B gives two lines.
            Dim arrText() As String = objLineItem.PrintText1.Split(ChrW(&H1E))
            For Each szThisText As String In arrText
              If (szThisText IsNot Nothing AndAlso szThisText.Length > 0) Then
                Dim objPrintText As New EposDatabase.cTransaction.cPrintText
                objPrintText.DecodeDataString(szThisText)
                objThisLine = New cPrintDocLine
                ' ToJustify maps the decoded justification onto the print line's enum. These lines
                ' pass True as the last argument, while the fixed footer lines further down pass
                ' False.
                objThisLine.AddKPFooterLine(objPrintText.m_szText, ToJustify(objPrintText.m_eJustify),
                                            objPrintText.m_bDBLWidth, objPrintText.m_bDBLHeight, objPrintText.m_bBold, False, False, cPrintDocLine.eTemplateLineType.eFooters, True)
                objThisLine.KPLineType = cPrintDocLine.eKPLineType.eFooter
                objPrintDoc.AddLine = objThisLine
              End If
            Next
          End If
        Next
        objPrintDoc.AddBlankLine()
      End If

      'Add line to show KP number and Description
      If (objThisEcr IsNot Nothing) Then
        ' Example: terminal description "Bar" with szKPDesc "Kitchen" prints "Bar->Kitchen". When
        ' szKPDesc is Nothing or empty, only "Bar" is printed.
        Dim szThisPrintText As String = objThisEcr.Description
        If (szKPDesc IsNot Nothing AndAlso szKPDesc.Length > 0) Then
          szThisPrintText &= "->" & szKPDesc
        End If

        objThisLine = New cPrintDocLine
        objThisLine.AddKPFooterLine(szThisPrintText, cPrintDocLine.enumJustify.eCentre, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eFooters, False)
        objThisLine.KPLineType = cPrintDocLine.eKPLineType.eFooter
        objPrintDoc.AddLine = objThisLine

        If (objTransaction.TrainingTrack) Then
          ' AddBlankLine returns the line it added, which lets this blank line also be tagged as a
          ' footer, unlike the other blank lines in this method.
          objThisLine = objPrintDoc.AddBlankLine
          objThisLine.KPLineType = cPrintDocLine.eKPLineType.eFooter
          objThisLine = New cPrintDocLine
          objThisLine.AddKPFooterLine(cUsrTxt.Txt("TRAINING"), cPrintDocLine.enumJustify.eCentre, True, False, True, True, False, cPrintDocLine.eTemplateLineType.eFooters, False)
          objThisLine.KPLineType = cPrintDocLine.eKPLineType.eFooter
          objPrintDoc.AddLine = objThisLine
        End If
        Dim szTracking As String = String.Empty
        ' Tracking text comes from TrackType and Offset: clerk 12 gives "CLK12", table 5 gives
        ' "TBL5" and tab 7 gives "TAB7". Any other track type leaves the text empty, so the last
        ' line ends in a bare dash.
        Select Case objTransaction.TrackType
          Case cTransaction.eTrackType.eClerk
            ' Under clerk tracking, an Offset of exactly 999999999 prints "ENGINEER" instead of a
            ' clerk number.
            If (objTransaction.Offset = 999999999) Then
              szTracking = "ENGINEER"
            Else
              szTracking = "CLK" & objTransaction.Offset
            End If
          Case cTransaction.eTrackType.eTable
            szTracking = "TBL" & objTransaction.Offset
          Case cTransaction.eTrackType.eTab
            szTracking = "TAB" & objTransaction.Offset
        End Select

        ' szSkipText starts empty, so padding turns it into "000". Example: EcrNo "5" and location
        ' code "12" give "#005-000-0018-0012". PadLeft never shortens, so longer values print in
        ' full.
        Dim szSkipText As String = String.Empty
        If (objThisEcr IsNot Nothing) Then
          Dim szECRNo As String = objThisEcr.EcrNo
          szECRNo = szECRNo.PadLeft(3, "0"c)
          szSkipText = szSkipText.PadLeft(3, "0"c)
          Dim szLocationCode As String = cGlobalOptions.GetOption.LocationCode
          szLocationCode = szLocationCode.PadLeft(4, "0"c)
          objThisLine = New cPrintDocLine
          'Passing boolean on End of Line option to exclude extra blank line at end of printout.
          objThisLine.AddKPFooterLine("#" & szECRNo & "-" & szSkipText & "-0018-" & szLocationCode, cPrintDocLine.enumJustify.eCentre, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
          objThisLine.KPLineType = cPrintDocLine.eKPLineType.eFooter
          objPrintDoc.AddLine = objThisLine
        End If

        'end
        objThisLine = New cPrintDocLine
        'Passing boolean on End of Line option to exclude extra blank line at end of printout.
        objThisLine.AddKPFooterLine(cUtilities.FormatDateString(Date.Now, True, "/") & " " & Date.Now().ToShortTimeString & "-" & szTracking, cPrintDocLine.enumJustify.eCentre, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
        objThisLine.KPLineType = cPrintDocLine.eKPLineType.eFooter
        objPrintDoc.AddLine = objThisLine
      End If
    End If

  End Sub

  ''' <summary>
  ''' Writes each non-held item line's current KVSendQty, negated when the line is error corrected,
  ''' as the last-sent value for slots 1 to 16. Later comparisons then find nothing pending. Footer
  ''' KP lines that are not held are brought to their own send quantity as well, but only when at
  ''' least one item line actually changed.
  ''' </summary>
  Private Shared Sub ResetKVSend(objTransaction As cTransaction)
    'Need not to print control lines, but to reset the 'sent' flag:
    Dim i As Integer
    Dim objTransItem As cTransItem
    Dim iKVQty As Integer
    Dim ii As Integer
    Dim bReset As Boolean = False
    Dim arrToReset As New ArrayList
    ' Lines are read by index through Item(i), and Nothing entries are skipped.
    For i = 0 To objTransaction.TransItems.Items.Count - 1
      objTransItem = objTransaction.TransItems.Item(i)
      If (objTransItem IsNot Nothing) Then
        Select Case (objTransItem.LineType)
          Case cTransItem.eLineTypes.eItem
            If (objTransItem.ItemHeld) Then Continue For
            iKVQty = objTransItem.KVSendQty
            ' Example: KVSendQty 2 on an error-corrected line gives -2. A slot whose last-sent
            ' value is 2 then differs, so it is set to -2 and bReset becomes True.
            If (objTransItem.ErrorCorrected) Then iKVQty *= -1
            For ii = 1 To 16
              If (objTransItem.GetLastSentKVQty(ii) <> iKVQty) Then
                objTransItem.SetLastSentKVQty(ii, iKVQty)
                bReset = True
              End If
            Next
          Case cTransItem.eLineTypes.eFooterKP
            ' Footer lines are only collected here. Their update waits until every item line has
            ' been checked, so that bReset is final.
            If (Not objTransItem.ItemHeld) Then arrToReset.Add(objTransItem)
        End Select
      End If
    Next
    ' If no item slot needed a change, the footer lines keep their last-sent values even when they
    ' differ.
    If (bReset AndAlso arrToReset.Count > 0) Then
      For Each objTransItem In arrToReset
        iKVQty = objTransItem.KVSendQty
        If (objTransItem.ErrorCorrected) Then iKVQty *= -1
        For ii = 1 To 16
          If (objTransItem.GetLastSentKVQty(ii) <> iKVQty) Then
            objTransItem.SetLastSentKVQty(ii, iKVQty)
          End If
        Next
      Next
    End If

  End Sub

  ''' <summary>
  ''' Same steps as ResetKVSend, but on KPSendQty and the KP last-sent values. A change to one of
  ''' the two methods usually needs the same change in the other.
  ''' </summary>
  Private Shared Sub ResetKPSend(objTransaction As cTransaction)
    'Need not to print control lines, but to reset the 'sent' flag:
    Dim i As Integer
    Dim objTransItem As cTransItem
    Dim iKPQty As Integer
    Dim ii As Integer
    Dim bReset As Boolean = False
    Dim arrToReset As New ArrayList
    For i = 0 To objTransaction.TransItems.Items.Count - 1
      objTransItem = objTransaction.TransItems.Item(i)
      If (objTransItem IsNot Nothing) Then
        Select Case (objTransItem.LineType)
          Case cTransItem.eLineTypes.eItem
            If (objTransItem.ItemHeld) Then Continue For
            iKPQty = objTransItem.KPSendQty
            If (objTransItem.ErrorCorrected) Then iKPQty *= -1
            For ii = 1 To 16
              If (objTransItem.GetLastSentKPQty(ii) <> iKPQty) Then
                objTransItem.SetLastSentKPQty(ii, iKPQty)
                bReset = True
              End If
            Next
          Case cTransItem.eLineTypes.eFooterKP
            If (Not objTransItem.ItemHeld) Then arrToReset.Add(objTransItem)
        End Select
      End If
    Next
    If (bReset AndAlso arrToReset.Count > 0) Then
      For Each objTransItem In arrToReset
        iKPQty = objTransItem.KPSendQty
        If (objTransItem.ErrorCorrected) Then iKPQty *= -1
        For ii = 1 To 16
          If (objTransItem.GetLastSentKPQty(ii) <> iKPQty) Then
            objTransItem.SetLastSentKPQty(ii, iKPQty)
          End If
        Next
      Next
    End If

  End Sub

  ''' <summary>
  ''' Outcome of PrintTickets. m_bError can be True while m_szError is empty, when a macro call
  ''' produced no tickets.
  ''' </summary>
  Public Structure cPrintTicketsResult
    Public m_bError As Boolean
    Public m_szError As String         'Error Text
  End Structure

  ''' <summary>
  ''' Checks that the receipt printer number resolves through the cPrinters cache. Then it walks
  ''' item lines that are not error corrected and still have tickets outstanding (TicketsToPrint
  ''' minus TicketsPrinted). For each unit of Quantity it draws one ticket number from cTracking and
  ''' prints that number once per outstanding ticket, each copy ending in footer lines and a partial
  ''' cut. All copies share one document, which is printed on a thread; if no copy was built, the
  ''' result is an error.
  ''' </summary>
  Public Shared Function PrintTickets(objTransaction As cTransaction,
                               iReceiptPrinterNo As Integer,
                               szAppPath As String,
                               objThisEcr As cECRRec,
                               ByRef objCurrentClerk As cClerkRec,
                               bFinal As Boolean,
                               bFromMacro As Boolean,
                               bUnattended As Boolean) As cPrintTicketsResult
    Dim objResult As New cPrintTicketsResult
    ' Starts as an empty string, so callers never receive Nothing as the error text.
    objResult.m_szError = String.Empty

    If (objTransaction Is Nothing) Then
      objResult.m_szError = cUsrTxt.NoTransaction
      objResult.m_bError = True
    Else
      'Check the printers are setup (required for PrintTickets):
      Dim objReceiptPrinter As cPrintersRec = Nothing
      Dim objPrinters As New cPrinters
      Dim lReceiptPrinterNo As Long
      ' A zero or negative iReceiptPrinterNo and a number missing from the cache get different
      ' messages. A found record whose own printer number is below 1 is rejected next as "No
      ' Printer".
      If (iReceiptPrinterNo > 0) Then
        objReceiptPrinter = objPrinters.FindCache(iReceiptPrinterNo)
        If (objReceiptPrinter IsNot Nothing) Then
          lReceiptPrinterNo = objReceiptPrinter.m_lPrinterNo
        Else
          objResult.m_szError = cUsrTxt.Txt("Receipt Printer #1 Not Found", iReceiptPrinterNo)
          objResult.m_bError = True
        End If
      Else
        objResult.m_szError = cUsrTxt.Txt("Receipt Printer Not Configured")
        objResult.m_bError = True
      End If
      If (Not objResult.m_bError AndAlso lReceiptPrinterNo < 1) Then
        objResult.m_szError = cUsrTxt.Txt("No Printer")
        objResult.m_bError = True
      End If

      'Good condition, so print the tickets:
      If (Not objResult.m_bError) Then
        Dim objLine As cTransItem
        Dim objThisLine As cPrintDocLine
        Dim iThisQty As Integer
        Dim iLine As Integer
        Dim objTracking As cTracking = Nothing
        Dim lTicketNo As Long
        Dim iTicketReprintQty As Integer
        Dim iThisEntry As Integer
        Dim szPrinterText As String

        Dim objPrintDoc As cPrintDocument = Nothing
        For Each objLine In objTransaction.TransItems.Items
          If (objLine IsNot Nothing) AndAlso (objLine.LineType = cTransItem.eLineTypes.eItem AndAlso Not objLine.ErrorCorrected) Then
            ' Example: TicketsToPrint 3, TicketsPrinted 1 and Quantity 2 give 2 outstanding. Two
            ' ticket numbers are drawn and each is printed twice, giving four blocks, after which
            ' TicketsPrinted becomes 3.
            iTicketReprintQty = objLine.TicketsToPrint - objLine.TicketsPrinted
            If (iTicketReprintQty > 0) Then
              Dim bTicketAdded As Boolean = False
              For iThisEntry = 1 To objLine.Quantity
                ' The cTracking object is created only when the first ticket is needed. It is then
                ' reused for all lines and disconnected once after the loop.
                If (objTracking Is Nothing) Then
                  objTracking = New cTracking
                End If
                lTicketNo = objTracking.NextNumber(cControl.ControlTypes.eTicket, objCurrentClerk, objThisEcr, bUnattended, gblOptions.szAppPath)
                ' A ticket number of 0 or less adds nothing for that unit. If every unit fails,
                ' bTicketAdded stays False and TicketsPrinted is left unchanged, so the tickets
                ' remain outstanding.
                If (lTicketNo > 0) Then
                  bTicketAdded = True
                  For iThisQty = 1 To iTicketReprintQty
                    ' The document is created lazily, so whether it exists after the loop shows
                    ' whether any ticket block was built.
                    If (objPrintDoc Is Nothing) Then
                      objPrintDoc = New cPrintDocument
                      objPrintDoc.DocDesc = "Print Tickets"
                      objPrintDoc.PrinterNo = lReceiptPrinterNo
                    End If

                    If (objTransaction.TrainingTrack) Then    '20141219 
                      objPrintDoc.AddBlankLine()
                      objThisLine = New cPrintDocLine
                      objThisLine.AddLine(cUsrTxt.Txt("TRAINING"), cPrintDocLine.enumJustify.eCentre, True, False, True, True, False, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                      objPrintDoc.AddLine = objThisLine
                    End If

                    If (objCurrentClerk IsNot Nothing) Then
                      objThisLine = New cPrintDocLine
                      objThisLine.AddKPClerkTime(objCurrentClerk.Description, Date.Now)
                      objPrintDoc.AddLine = objThisLine
                    End If

                    objPrintDoc.AddBlankLine()
                    objThisLine = New cPrintDocLine
                    objThisLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                    objPrintDoc.AddLine = objThisLine

                    objThisLine = New cPrintDocLine
                    objThisLine.AddTicketNoLine(lTicketNo)
                    objPrintDoc.AddLine = objThisLine

                    objThisLine = New cPrintDocLine
                    objThisLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                    objPrintDoc.AddLine = objThisLine

                    ' The printer description becomes szKPDesc for the footer. When the printer is
                    ' not in the cache, "Printer" plus the number is used instead.
                    objReceiptPrinter = objPrinters.FindCache(objPrintDoc.PrinterNo)
                    If (objReceiptPrinter IsNot Nothing) Then
                      szPrinterText = objReceiptPrinter.Description
                    Else
                      szPrinterText = cUsrTxt.Txt("Printer") & " " & objPrintDoc.PrinterNo
                    End If

                    objPrintDoc.AddBlankLine()

                    ' Optional per-line text is read from a file named from the app path and the
                    ' line's Offset; for example, Offset 42 reads "Ticket-42.txt". A blank line
                    ' follows only when AddLinesFromFile returns True.
                    Dim szFilename As String = szAppPath & "Ticket-" & objLine.Offset & ".txt"
                    If (objPrintDoc.AddLinesFromFile(szFilename, Nothing)) Then
                      objPrintDoc.AddBlankLine()
                    End If
                    AddKPFooterLines(objPrintDoc, objTransaction, objThisEcr, szPrinterText)
                    objPrintDoc.AddFeedAndPartialCutLine()

                  Next
                End If
              Next
              ' When any ticket was added, the outstanding count is recorded as printed before the
              ' document is sent, so a later call for the same line finds nothing left to print.
              If (bTicketAdded) Then objLine.TicketsPrinted = objLine.TicketsPrinted + iTicketReprintQty
            End If
          End If
        Next
        If (objTracking IsNot Nothing) Then objTracking.Disconnect()
        If (objPrintDoc IsNot Nothing) Then
          ' bFinal only controls the two log entries around the send. It does not change what is
          ' printed.
          If (bFinal) Then cLog.Log(szAppPath, cLog.eLogType.eOutput, "In PrintTickets")


          ' Each ticket copy already ends with its own feed and partial cut. The document-level
          ' logo and feed-and-cut are therefore switched off before printing.
          objPrintDoc.SendLogo = False
          objPrintDoc.WantFeedAndCut = False
          objPrintDoc.PrintOnThread(szAppPath, objThisEcr)
          If (bFinal) Then cLog.Log(szAppPath, cLog.eLogType.eOutput, "Out PrintTickets")

        Else
          ' Reached when no line had outstanding tickets or no ticket number could be obtained.
          objResult.m_bError = True
          If Not bFromMacro Then
            objResult.m_szError = cUsrTxt.Txt("No Tickets To Print")
          Else
            objResult.m_szError = ""    ' To prevent displaying error message in SalesScreenPrintServiceA.vb
          End If
        End If
      End If
    End If

    Return objResult
  End Function

  ''' <summary>
  ''' Prints a rooms signature receipt by calling PrintBillReceipt with the rooms print type, one
  ''' copy and fixed flags. The room number, room name, send type, email address and date are
  ''' forwarded. The text-file record flag is passed as False through a local.
  ''' </summary>
  Public Shared Function PrintRoomsSignatureReceipt(objTrans As cTransaction,
                                                    ByRef objCurrentClerk As cClerkRec,
                                                    iTransPos As Integer,
                                                    eTaxFormat As eNumTaxFormat,
                                                    iReceiptPrinterNo As Integer,
                                                    bPrintOnThread As Boolean,
                                                    objThisEcr As cECRRec,
                                                    eSendType As eNumSendType,
                                                    szEmailAddress As String,
                                                    dtDateTime As Date,
                                                    bInternetOK As Boolean,
                                                    szRoomNo As String,
                                                    szRoomName As String,
                                                    objRearDisplay As cRearDisplay,
                                                    objCCTVDevice As cCCTVDevice,
                                                    objSalesBroadcast As cSalesBroadcast) As cPrintResult
    Dim bRecordTextFile = False
    Return PrintBillReceipt(Nothing, objTrans, ePrintType.ePrintRoomsSignatureReceipt, 1, False, bRecordTextFile, True, _
                     False, objCurrentClerk, False, iReceiptPrinterNo, eStubPrintOptions.eNone, bPrintOnThread, 0, 0, _
                     eTaxFormat, False, "", 0, Nothing, False, False, objThisEcr, eSendType, szEmailAddress, True, dtDateTime, _
                     bInternetOK, szRoomNo, szRoomName, objRearDisplay, objCCTVDevice, objSalesBroadcast, 0, True, False)
  End Function

  ''' <summary>
  ''' Prints a standard bill receipt through PrintBillReceipt with print type ePrintBillReceipt and
  ''' empty web order text. The caller's printing, copy, loyalty, preview and EFT flags are
  ''' forwarded unchanged.
  ''' </summary>
  Public Shared Function PrintReceipt(objTrans As cTransaction, bRecordTextFile As Boolean, _
                                      bPrinterOn As Boolean, _
                                      bPrintExtra As Boolean, _
                                      ByRef objCurrentClerk As cClerkRec, _
                                      iTransPos As Integer, _
                                      iDuplicateCopies As Integer, _
                                      lCurrentTransNo As Long, _
                                      eTaxFormat As eNumTaxFormat, _
                                      iReceiptPrinterNo As Integer, _
                                      bPrintOnThread As Boolean, _
                                      bPrintLoyalty As Boolean, _
                                      bPreview As Boolean, _
                                      objThisEcr As cECRRec, _
                                      eSendType As eNumSendType, _
                                      szEmailAddress As String, _
                                      dtDateTime As Date, _
                                      bInternetOK As Boolean, _
                                      objRearDisplay As cRearDisplay,
                                      objCCTVDevice As cCCTVDevice,
                                      objSalesBroadcast As cSalesBroadcast,
                                      bForEFT As Boolean) As cPrintResult
    Return PrintBillReceipt(Nothing, objTrans, ePrintType.ePrintBillReceipt, 1, False, bRecordTextFile, _
                            bPrinterOn, bPrintExtra, objCurrentClerk, False, iReceiptPrinterNo, eStubPrintOptions.eNone, _
                            bPrintOnThread, iDuplicateCopies, lCurrentTransNo, eTaxFormat, bPrintLoyalty, "", 0, _
                            Nothing, False, bPreview, objThisEcr, eSendType, szEmailAddress, True, dtDateTime, bInternetOK, _
                            String.Empty, String.Empty, objRearDisplay, objCCTVDevice, objSalesBroadcast, 0, True, bForEFT)
  End Function
  ''' <summary>
  ''' Works like PrintReceipt but passes the web order description and the unattended flag. It fixes
  ''' preview to False, the email address to empty and the receipt date to the current time.
  ''' </summary>
  Public Shared Function PrintWebReceipt(objTrans As cTransaction, bRecordTextFile As Boolean, _
                                      bPrinterOn As Boolean, _
                                      bPrintExtra As Boolean, _
                                      ByRef objCurrentClerk As cClerkRec, _
                                      iTransPos As Integer, _
                                      iDuplicateCopies As Integer, _
                                      lCurrentTransNo As Long, _
                                      eTaxFormat As eNumTaxFormat, _
                                      iReceiptPrinterNo As Integer, _
                                      bPrintOnThread As Boolean, _
                                      bPrintLoyalty As Boolean, _
                                      szWebOrderTextDescription As String, _
                                      bUnattended As Boolean, _
                                      objThisEcr As cECRRec, _
                                      eSendType As eNumSendType, _
                                      bInternetOK As Boolean, _
                                        objRearDisplay As cRearDisplay,
                                      objCCTVDevice As cCCTVDevice,
                                      objSalesBroadcast As cSalesBroadcast) As cPrintResult
    Return PrintBillReceipt(Nothing, objTrans, ePrintType.ePrintBillReceipt, 1, False, bRecordTextFile, _
                            bPrinterOn, bPrintExtra, objCurrentClerk, False, iReceiptPrinterNo, eStubPrintOptions.eNone, _
                            bPrintOnThread, iDuplicateCopies, lCurrentTransNo, eTaxFormat, bPrintLoyalty, szWebOrderTextDescription, 0, _
                            Nothing, bUnattended, False, objThisEcr, eSendType, String.Empty, True, Date.Now, bInternetOK, _
                            String.Empty, String.Empty, objRearDisplay, objCCTVDevice, objSalesBroadcast, 0, True, False)


  End Function


  ''' <summary>
  ''' Collects gift card redemptions into arrGiftCardsUsed keyed by TransactionRef, so several lines
  ''' with one reference merge into one cCardBalance. Lines with an empty reference are ignored.
  ''' </summary>
  Private Shared Sub AddGiftArray(objTransLine As EposDatabase.cTransItem, objTransaction As EposDatabase.cTransaction, ByRef arrGiftCardsUsed As SortedList)
    Dim eMedia As cMediaRec.eNumMediaTypes
    Dim objBalance As cCardBalance
    If (objTransLine.TransactionRef.Length > 0) Then
      Try
        ' SalesGroup supplies the media type. When it doesn't convert to an integer, the card type
        ' falls back to eNone instead of raising an error.
        eMedia = CInt(objTransLine.SalesGroup)
      Catch ex As Exception
        eMedia = cMediaRec.eNumMediaTypes.eNone
      End Try
      If (Not arrGiftCardsUsed.ContainsKey(objTransLine.TransactionRef)) Then
        objBalance = New cCardBalance(objTransLine.CardNoUsed, 0, objTransLine.CardExpireDate)
        objBalance.CardType = eMedia
        'Right-click > refund
        If (objTransaction.RefundFlags().IsRefund()) Then
          objBalance.TransType = "Redemption/Refund"
        Else
          objBalance.TransType = "Redemption"
        End If
        objBalance.Message = objTransLine.StringData1
        ' The opening balance is rebuilt by adding this line's value back onto the balance left
        ' after use. Example: CardBalance 15 and TotalValue 5 give an opening balance of 20 and
        ' cash used of 5.
        objBalance.OpeningBalance = objTransLine.CardBalance + objTransLine.TotalValue
        objBalance.CashUsed = objTransLine.TotalValue
        objBalance.TransactionReference = objTransLine.TransactionRef
        arrGiftCardsUsed.Add(objTransLine.TransactionRef, objBalance)
      Else
        objBalance = arrGiftCardsUsed.Item(objTransLine.TransactionRef)
        ' A later line on the same reference only adds its value to CashUsed; a further 3 makes it
        ' 8. The opening balance, message and card details stay as taken from the first line.
        objBalance.CashUsed = objBalance.CashUsed + objTransLine.TotalValue
      End If
    End If
  End Sub

End Class
