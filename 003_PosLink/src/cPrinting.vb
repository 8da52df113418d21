' Builds the till's fixed-form paper documents and hands them to the printing layer. These cover
' clearing sales, floats, cash lifts, cash declarations, receipt vouchers, void and correction
' confirmations, and a room-posting block appended to a caller's document. Most routines follow
' one path: create a cPrintDocument, set PrinterNo and DocDesc, add the clerk/till header through
' AddClerkTillHeader, then assign one new cPrintDocLine per printed line to AddLine before calling
' PrintOnThread or Print. The cash lift and cash declaration take their amounts from
' RoundedListview items, with ItemData as the record and ItemData2 as the amount, and save the
' document to the journal before printing. The corrections routine also changes the transaction it
' is given, marking each item it prints so later calls skip it.
Imports EposDatabase.cGlobalFlags
Imports CustomControl


Partial Public Class cPrinting


    ''' <summary>
    ''' Prints a centred notice that all sales data was cleared. Nothing is built when objThisEcr is
    ''' Nothing or its ReceiptPrinter is zero or below, so callers need no printer check of their
    ''' own.
    ''' </summary>
    Public Overloads Shared Sub PrintClearAllSalesDoc(ByVal szAppPath As String, ByVal objThisEcr As EposDatabase.cECRRec, ByVal objCurrentClerk As EposDatabase.cClerkRec)

        '
        '   NOTE: The Clear All Sales does not use a System 80 Footer
        '

        If objThisEcr IsNot Nothing AndAlso objThisEcr.ReceiptPrinter > 0 Then

            Dim objPrintDoc As New cPrintDocument

            objPrintDoc.PrinterNo = objThisEcr.ReceiptPrinter
            objPrintDoc.DocDesc = "Clear All Sales"

            ' The header gets the clerk, no transaction (Nothing), the till, and the
            ' HEADER_CLERK_DETAILS and CLERK_TIME global options. Each header call below passes
            ' these same two options.
            AddClerkTillHeader(objPrintDoc, objCurrentClerk, Nothing, objThisEcr, GetOption(EposDatabase.cGlobalFlags.eFlagOptions.HEADER_CLERK_DETAILS), GetOption(EposDatabase.cGlobalFlags.eFlagOptions.CLERK_TIME))
            objPrintDoc.AddBlankLine()

            ' A fresh cPrintDocLine is built for every printed line, and assigning it to AddLine
            ' appends it to the document, as the Lines count checked at the end relies on.
            Dim objPrintLine As New cPrintDocLine
            '
            'Done like this so that the resource can be merged correctly
            '
            objPrintLine.AddLine(EposDatabase.cUsrTxt.Txt("CLEARED ALL SALES DATA"), _
                                 cPrintDocLine.enumJustify.eCentre, False, True, True, False, False, _
                                  cPrintDocLine.eTemplateLineType.eNone)

            objPrintDoc.AddLine = objPrintLine

            objPrintDoc.AddBlankLine()
            objPrintDoc.AddBlankLine()
            objPrintDoc.AddBlankLine()

            ' "Z" is the tag passed to AddFooterLine for this document. The other routines pass
            ' "RV", "VT" and "EC".
            objPrintDoc.AddFooterLine(objCurrentClerk, objThisEcr, "Z")

            objPrintDoc.SendLogo = False
            ' Lines counts the entries added so far. The document is handed to PrintOnThread only
            ' when that count is above zero.
            If objPrintDoc.Lines > 0 Then
                objPrintDoc.PrintOnThread(szAppPath, objThisEcr)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Prints a float slip for dFloatAmount on the till's receipt printer, ending in a signature
    ''' line. objCurrentClerk is taken ByRef but is only read here.
    ''' </summary>
    Public Overloads Shared Sub PrintFloatDoc(ByVal szAppPath As String, ByVal szCurrencySymbolFormatted As String, ByVal dFloatAmount As Double, _
                                              ByVal bTwoConfirmations As Boolean, ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                              ByVal objThisEcr As EposDatabase.cECRRec)

        ' When no receipt printer is set (ReceiptPrinter zero or less), no document is created.
        If objThisEcr.ReceiptPrinter > 0 Then
            Dim objPrintDoc As New cPrintDocument
            Dim objPrintLine As cPrintDocLine

            objPrintDoc.PrinterNo = objThisEcr.ReceiptPrinter
            objPrintDoc.DocDesc = "Print Float"

            AddClerkTillHeader(objPrintDoc, objCurrentClerk, Nothing, objThisEcr, GetOption(EposDatabase.cGlobalFlags.eFlagOptions.HEADER_CLERK_DETAILS), GetOption(EposDatabase.cGlobalFlags.eFlagOptions.CLERK_TIME))

            objPrintLine = New cPrintDocLine
            objPrintLine.AddDateTransNo(String.Empty, String.Empty)
            objPrintDoc.AddLine = objPrintLine

            objPrintDoc.AddBlankLine()

            objPrintLine = New cPrintDocLine
            objPrintLine.AddLine(EposDatabase.cUsrTxt.Txt("Float"), cPrintDocLine.enumJustify.eCentre, False, True, True, False, False, _
                                  cPrintDocLine.eTemplateLineType.eNone)

            objPrintDoc.AddLine = objPrintLine

            objPrintDoc.AddBlankLine()

            objPrintDoc.SendLogo = False
            ' bTwoConfirmations raises the copy count to two. Otherwise NoOfCopies keeps whatever
            ' value cPrintDocument starts with.
            If bTwoConfirmations Then objPrintDoc.NoOfCopies = 2
            objPrintDoc.AddBlankLine()

            objPrintLine = New cPrintDocLine
            ' The label here is the literal "Float", passed without cUsrTxt translation, unlike
            ' the centred heading above. The amount is formatted with the caller's
            ' szCurrencySymbolFormatted.
            objPrintLine.AddCashLiftTotalLine(szCurrencySymbolFormatted, "Float", dFloatAmount)
            objPrintDoc.AddLine = objPrintLine

            objPrintDoc.AddBlankLine()
            objPrintDoc.AddBlankLine()

            objPrintLine = New cPrintDocLine
            objPrintLine.AddSignatureLine()
            objPrintDoc.AddLine = objPrintLine

            If objPrintDoc.Lines > 0 Then
                objPrintDoc.PrintOnThread(szAppPath, objThisEcr)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Prints and journals a cash lift listing each media with a positive lifted amount, plus a
    ''' total. The amounts come from lstMedias: ItemData holds the cMediaRec and ItemData2 the
    ''' amount.
    ''' </summary>
    Public Overloads Shared Sub PrintDrawerLift(ByVal szAppPath As String, ByVal lSessionNo As Long, ByVal lCurrentClerk As Long, _
                                                ByVal bTwoConfirmations As Boolean, ByVal lstMedias As RoundedListview, ByVal objThisEcr As EposDatabase.cECRRec)
        Dim objPrintDoc As New cPrintDocument
        Dim objPrintLine As cPrintDocLine

        Dim objDifferentClerk As EposDatabase.cClerkRec = Nothing
        Dim objClerkCls As New EposDatabase.cClerk

        ' The currency symbol on every amount line comes from the global currency settings, not
        ' from a parameter.
        Dim objCurrSettings As EposDatabase.cGlobalSettings.cCurrencySettings = CType(New EposDatabase.cGlobalSettings().GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.CurrencySettings), EposDatabase.cGlobalSettings.cCurrencySettings)

        ' Clerk choice: a positive lCurrentClerk is looked up in the clerk cache. If that finds
        ' nothing, or the id is zero or negative, gblOptions.objCurrentClerk is used. The chosen
        ' clerk goes into both the header and the journal entry.
        If lCurrentClerk > 0 Then
            objDifferentClerk = objClerkCls.FindCache(lCurrentClerk)
        End If

        If objDifferentClerk Is Nothing Then
            objDifferentClerk = gblOptions.objCurrentClerk
        End If

        objPrintDoc.DocDesc = "CashLift"
        ' PrinterNo is set even when ReceiptPrinter is zero, because the document is still built
        ' and journaled. Only the final print step checks the printer.
        objPrintDoc.PrinterNo = objThisEcr.ReceiptPrinter

        AddClerkTillHeader(objPrintDoc, objDifferentClerk, Nothing, objThisEcr, GetOption(EposDatabase.cGlobalFlags.eFlagOptions.HEADER_CLERK_DETAILS), GetOption(EposDatabase.cGlobalFlags.eFlagOptions.CLERK_TIME))

        objPrintLine = New cPrintDocLine
        ' The session number fills the transaction-number slot of the date line and is repeated in
        ' the "Cash Lift No" line below.
        objPrintLine.AddDateTransNo("", lSessionNo.ToString)
        objPrintDoc.AddLine = objPrintLine

        objPrintDoc.AddBlankLine()

        objPrintLine = New cPrintDocLine
        objPrintLine.AddLine(EposDatabase.cUsrTxt.Txt("Cash Lift"), cPrintDocLine.enumJustify.eCentre, False, True, True, False, False, _
                             cPrintDocLine.eTemplateLineType.eNone)
        objPrintDoc.AddLine = objPrintLine

        objPrintDoc.AddBlankLine()

        objPrintDoc.SendLogo = False

        objPrintLine = New cPrintDocLine
        objPrintLine.AddLine(EposDatabase.cUsrTxt.Txt("Cash Lift No") & ": " & lSessionNo, cPrintDocLine.enumJustify.eLeft, False, True, True, False, False, _
                             cPrintDocLine.eTemplateLineType.eNone)
        objPrintDoc.AddLine = objPrintLine
        If bTwoConfirmations Then objPrintDoc.NoOfCopies = 2

        objPrintDoc.AddBlankLine()
        Dim lvItem As RoundedListview.RoundedListViewItem = Nothing
        Dim dTotal As Double = 0
        ' Rows whose amount converts to zero or less print nothing and add nothing to the total.
        ' For amounts 100, 0 and 25.5, two lines print and dTotal becomes 125.5.
        For Each lvItem In lstMedias.GetItems
            Dim objMedia As EposDatabase.cMediaRec = CType(lvItem.ItemData, EposDatabase.cMediaRec)
            ' ItemData2 is an untyped object, so it is converted with ObjectToDouble for both the
            ' test and the running total.
            If EposDatabase.cUtilities.ObjectToDouble(lvItem.ItemData2) > 0 Then
                objPrintLine = New cPrintDocLine
                objPrintLine.AddCashLiftTotalLine(objCurrSettings.CurrencySymbol, objMedia.Description, lvItem.ItemData2)
                objPrintDoc.AddLine = objPrintLine

                dTotal += EposDatabase.cUtilities.ObjectToDouble(lvItem.ItemData2)
            End If
        Next


        ' The TOTAL line appears only when at least one positive amount was listed. A lift with
        ' every amount at zero prints no total, only the signature section.
        If dTotal > 0 Then

            objPrintDoc.AddBlankLine()
            '
            '   Add the total line
            '
            objPrintLine = New cPrintDocLine
            objPrintLine.AddCashLiftTotalLine(objCurrSettings.CurrencySymbol, EposDatabase.cUsrTxt.Txt("TOTAL") & ":", dTotal)
            objPrintDoc.AddLine = objPrintLine
        End If

        objPrintDoc.AddBlankLine()
        objPrintDoc.AddBlankLine()

        objPrintLine = New cPrintDocLine
        objPrintLine.AddSignatureLine()
        objPrintDoc.AddLine = objPrintLine

        ' The journal save depends only on the document having lines, so a till without a receipt
        ' printer still records the lift. Printing also needs ReceiptPrinter above zero.
        If objPrintDoc.Lines > 0 Then
            objPrintDoc.SaveReportToJournal(objDifferentClerk)
            If objThisEcr.ReceiptPrinter > 0 Then
                objPrintDoc.PrintOnThread(szAppPath, objThisEcr)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Prints and journals a cash declaration. bUseCustom picks how the rows of lstMedias are read:
    ''' as custom declaration entries (cCustomCashDecRec) or as plain media records (cMediaRec).
    ''' </summary>
    Public Overloads Shared Sub PrintCashDec(ByVal szAppPath As String, ByVal lCurrentClerk As Long, ByVal objThisEcr As EposDatabase.cECRRec,
                          ByVal bUseCustom As Boolean, ByVal lstMedias As RoundedListview)
        Dim objPrintDoc As New cPrintDocument With
            {
                .DocDesc = "Cash Dec"
            }

        Dim objPrintLine As cPrintDocLine

        Dim objDifferentClerk As EposDatabase.cClerkRec = Nothing
        Dim objClerkCls As New EposDatabase.cClerk

        Dim objCurrSettings As EposDatabase.cGlobalSettings.cCurrencySettings = CType(New EposDatabase.cGlobalSettings().GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.CurrencySettings), EposDatabase.cGlobalSettings.cCurrencySettings)

        ' Same clerk fallback as the cash lift: cache lookup for a positive id, otherwise
        ' gblOptions.objCurrentClerk.
        If lCurrentClerk > 0 Then
            objDifferentClerk = objClerkCls.FindCache(lCurrentClerk)
        End If

        If objDifferentClerk Is Nothing Then
            objDifferentClerk = gblOptions.objCurrentClerk
        End If

        objPrintDoc.PrinterNo = objThisEcr.ReceiptPrinter

        AddClerkTillHeader(objPrintDoc, objDifferentClerk, Nothing, objThisEcr, GetOption(EposDatabase.cGlobalFlags.eFlagOptions.HEADER_CLERK_DETAILS), GetOption(EposDatabase.cGlobalFlags.eFlagOptions.CLERK_TIME))

        objPrintDoc.AddBlankLine()

        objPrintLine = New cPrintDocLine
        objPrintLine.AddLine(EposDatabase.cUsrTxt.Txt("Cash Declaration"), cPrintDocLine.enumJustify.eCentre, False, True, True, False, False, _
                             cPrintDocLine.eTemplateLineType.eNone)
        objPrintDoc.AddLine = objPrintLine

        objPrintDoc.AddBlankLine()

        objPrintDoc.SendLogo = False

        Dim dTotal As Double = 0
        Dim dValue As Double = 0

        ' In the custom branch, ItemData must hold a cCustomCashDecRec. Rows whose ItemData is
        ' Nothing are skipped without touching the total.
        If bUseCustom Then

            For Each lvItem As RoundedListview.RoundedListViewItem In lstMedias.GetItems

                Dim objCustomCashDec As EposDatabase.cCustomCashDecRec = CType(lvItem.ItemData, EposDatabase.cCustomCashDecRec)

                If objCustomCashDec IsNot Nothing Then
                    Try
                        ' An amount that cannot be converted to Double, such as non-numeric text,
                        ' is treated as zero rather than stopping the print.
                        dValue = CType(lvItem.ItemData2, Double)
                    Catch ex As Exception
                        dValue = 0
                    End Try

                    ' Any non-zero value prints here, negatives included. The plain-media branch
                    ' below keeps only values above zero.
                    If dValue <> 0 Then

                        ' When m_bEnterByValue is False, the entered figure is a count and is
                        ' multiplied by m_dFactor to get money. For example, 7 entered with a
                        ' factor of 0.2 prints and adds 1.4. Entries made by value are used as
                        ' they stand.
                        If objCustomCashDec.m_bEnterByValue = False Then

                            dValue = dValue * objCustomCashDec.m_dFactor

                        End If

                        objPrintLine = New cPrintDocLine
                        objPrintLine.AddCashLiftTotalLine(objCurrSettings.CurrencySymbol, objCustomCashDec.m_szDescription, dValue)
                        objPrintDoc.AddLine = objPrintLine

                        dTotal += dValue

                    End If
                End If

            Next

        Else

            ' In the plain-media branch, only rows with a cMediaRec and a value above zero are
            ' listed and summed.
            For Each lvItem As RoundedListview.RoundedListViewItem In lstMedias.GetItems
                Dim objMedia As EposDatabase.cMediaRec

                Try
                    dValue = CType(lvItem.ItemData2, Double)
                Catch ex As Exception
                    dValue = 0.0#
                End Try
                objMedia = CType(lvItem.ItemData, EposDatabase.cMediaRec)

                If objMedia IsNot Nothing Then
                    If dValue > 0 Then
                        objPrintLine = New cPrintDocLine
                        objPrintLine.AddCashLiftTotalLine(objCurrSettings.CurrencySymbol, objMedia.Description, dValue)
                        objPrintDoc.AddLine = objPrintLine

                        dTotal += dValue
                    End If
                End If
            Next

        End If

        objPrintDoc.AddBlankLine()
        '
        '   Add the total line
        '
        objPrintLine = New cPrintDocLine
        ' Unlike the cash lift, the TOTAL line is always added here, so an empty declaration
        ' prints a total of zero.
        objPrintLine.AddCashLiftTotalLine(objCurrSettings.CurrencySymbol, EposDatabase.cUsrTxt.Txt("TOTAL") & ":", dTotal)
        objPrintDoc.AddLine = objPrintLine

        objPrintDoc.AddBlankLine()
        objPrintDoc.AddBlankLine()

        objPrintLine = New cPrintDocLine
        objPrintLine.AddSignatureLine()
        objPrintDoc.AddLine = objPrintLine

        objPrintDoc.AddBlankLine()

        ' The document is journaled under the chosen clerk first. It is printed only when the till
        ' has a receipt printer.
        If objPrintDoc.Lines > 0 Then
            objPrintDoc.SaveReportToJournal(objDifferentClerk)
            If objThisEcr.ReceiptPrinter > 0 Then
                objPrintDoc.PrintOnThread(gblOptions.szAppPath, objThisEcr)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Prints a receipt voucher: text lines read from ReceiptVoucherDetail rows for lVoucherNo,
    ''' then a CODE39 barcode of szVoucherCode, then a footer. Failure is reported through the ByRef
    ''' szError and bError.
    ''' </summary>
    Public Overloads Shared Sub PrintVoucher(ByVal szAppPath As String, ByVal lVoucherNo As Long, ByVal szVoucherCode As String, ByVal objThisEcr As EposDatabase.cECRRec, _
                                 ByVal iReceiptPrinterNo As Integer, ByVal lCurrentTransNo As Long, ByVal szCurrencySymbol As String, _
                                 ByVal objClerkRec As EposDatabase.cClerkRec, ByVal szTrackName As String, ByVal bOnThread As Boolean, _
                                 ByVal dtExpireDate As Date, ByRef szError As String, ByRef bError As Boolean)
        '
        '   Get the details
        '
        Dim objReceiptVoucherDetail As New EposDatabase.cReceiptVoucherDetail
        Dim objReceiptVoucherDetailRec As EposDatabase.cReceiptVoucherDetailRec
        Dim objPrintLine As cPrintDocLine

        ' When Open fails, nothing prints and bError and szError are left as the caller passed
        ' them. An empty result sets them, and so does a print sent at once that fails.
        If objReceiptVoucherDetail.Open("Select * From ReceiptVoucherDetail Where VoucherNo=" & lVoucherNo, False) Then
            ' EOF straight after Open means the voucher has no detail rows. That case falls to the
            ' error branch at the end.
            If objReceiptVoucherDetail.EOF = False Then
                Dim objPrintDoc As New cPrintDocument

                objPrintDoc.PrinterNo = iReceiptPrinterNo
                objPrintDoc.NoOfCopies = 1
                objPrintDoc.CurrencyChar = szCurrencySymbol
                ' This is the only document built in this class that asks for the logo. The others
                ' set SendLogo to False or leave it alone.
                objPrintDoc.SendLogo = True
                objPrintDoc.DocDesc = "Receipt Voucher"

                AddClerkTillHeader(objPrintDoc, objClerkRec, Nothing, objThisEcr, GetOption(EposDatabase.cGlobalFlags.eFlagOptions.HEADER_CLERK_DETAILS), GetOption(EposDatabase.cGlobalFlags.eFlagOptions.CLERK_TIME))

                objPrintLine = New cPrintDocLine
                ' Here the current transaction number is passed to AddDateTransNo, whereas the
                ' float slip passes empty strings.
                objPrintLine.AddDateTransNo(String.Empty, lCurrentTransNo)
                objPrintDoc.AddLine = objPrintLine

                objPrintDoc.AddBlankLine()
                '
                '   Get Each line in turn
                '
                objReceiptVoucherDetailRec = New EposDatabase.cReceiptVoucherDetailRec
                Do Until objReceiptVoucherDetail.EOF
                    '
                    '   Get the record
                    '
                    objReceiptVoucherDetailRec.InitFromDatabase(objReceiptVoucherDetail)
                    '
                    '   Create the item
                    '
                    objPrintLine = New cPrintDocLine

                    Dim szTextLine As String = objReceiptVoucherDetailRec.TextLine

                    ' The {TRACKNAME} token in a voucher text line is swapped for szTrackName.
                    ' String.Replace is case-sensitive, so a token written as {TrackName} prints
                    ' as it is.
                    szTextLine = szTextLine.Replace("{TRACKNAME}", szTrackName)

                    ' Every voucher line gets the same dtExpireDate, along with the row's own
                    ' bold, width, height, underline and justification flags.
                    objPrintLine.AddVoucherLine(szTextLine, _
                                                objReceiptVoucherDetailRec.m_bBold, _
                                                objReceiptVoucherDetailRec.m_bDblWidth, _
                                                objReceiptVoucherDetailRec.m_bDblHeight, _
                                                objReceiptVoucherDetailRec.m_bUnderLine, _
                                                False, _
                                                objReceiptVoucherDetailRec.m_eJustification,
                                                dtExpireDate)
                    '
                    '  aDD to print
                    '
                    objPrintDoc.AddLine = objPrintLine
                    '
                    '  next detail
                    '
                    objReceiptVoucherDetail.MoveNext()
                Loop
                objPrintDoc.AddBlankLine()
                '
                '   Add the barcode
                '
                objPrintLine = New cPrintDocLine
                objPrintLine.AddBarcode(szVoucherCode, cPrintDocument.eBarcodePrintType2.CODE39, 60, -1)
                objPrintDoc.AddLine = objPrintLine
                objPrintDoc.AddBlankLine()


                objPrintDoc.AddFooterLine(objClerkRec, objThisEcr, "RV")

                ' The two branches differ in the eHowToPrint mode passed to Print. Only the
                ' one sent at once reports a failed print through bError.
                If bOnThread Then
                    objPrintDoc.Print(szAppPath, objThisEcr, True, szError, cPrintDocument.eHowToPrint.PrintOnThread_NoQuery)
                Else
                    If Not objPrintDoc.Print(szAppPath, objThisEcr, True, szError, cPrintDocument.eHowToPrint.DoNotPrint) Then bError = True
                End If

            Else
                bError = True
                szError = EposDatabase.cUsrTxt.Txt("No Details To Print")
            End If
        End If
        ' Close runs whether or not Open succeeded and whether or not any rows were found.
        objReceiptVoucherDetail.Close()
    End Sub

    ''' <summary>
    ''' Prints a confirmation listing the voided items of objTransaction, with the void reason when
    ''' one is known, and a signature line. It returns silently when the clerk or transaction is
    ''' Nothing, or when the transaction has no CorrectItem line.
    ''' </summary>
    Public Overloads Shared Sub PrintVoidTransactionReceipt(ByVal objTransaction As EposDatabase.cTransaction, ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                                            ByVal iReceiptPrinterNo As Integer, ByVal objThisECR As EposDatabase.cECRRec)

        If objCurrentClerk Is Nothing OrElse objTransaction Is Nothing Then Exit Sub

        ' The CorrectItem line is both the signal that a void happened and the holder of
        ' ErrorCorrectReason, which is used for the reason line below.
        Dim objCorrectItem As EposDatabase.cTransItem = objTransaction.GetLineItem(EposDatabase.cTransItem.eLineTypes.CorrectItem)

        If objCorrectItem Is Nothing Then Exit Sub

        Dim objCurrSettings As EposDatabase.cGlobalSettings.cCurrencySettings = CType(New EposDatabase.cGlobalSettings().GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.CurrencySettings), EposDatabase.cGlobalSettings.cCurrencySettings)

        Dim objPrintDoc As New cPrintDocument
        Dim objPrintLine As cPrintDocLine

        ' The printer comes from iReceiptPrinterNo, not from the till record.
        objPrintDoc.PrinterNo = iReceiptPrinterNo
        objPrintDoc.CurrencyChar = objCurrSettings.CurrencySymbol

        '
        '   NOTE: That this receipt does not print a header line
        '
        PrintHeaderText(objPrintDoc, ePrintType.eReceipt, objThisECR, objCurrentClerk, False)

        AddClerkTillHeader(objPrintDoc, objCurrentClerk, objTransaction, objThisECR, GetOption(EposDatabase.cGlobalFlags.eFlagOptions.HEADER_CLERK_DETAILS), GetOption(EposDatabase.cGlobalFlags.eFlagOptions.CLERK_TIME))


        objPrintDoc.AddBlankLine()

        objPrintLine = New cPrintDocLine
        objPrintLine.AddLine(EposDatabase.cUsrTxt.Txt("Void Transaction Summary"), cPrintDocLine.enumJustify.eCentre, False, True, True, False, False, _
                             cPrintDocLine.eTemplateLineType.eNone)
        objPrintDoc.AddLine = objPrintLine

        objPrintDoc.AddBlankLine()

        objPrintDoc.SendLogo = False

        ' Only items whose CorrectedStatus is eItemVoided are listed. Nothing entries in the item
        ' list are skipped.
        For Each objTransItem As EposDatabase.cTransItem In objTransaction.TransItems.Items
            If objTransItem IsNot Nothing AndAlso objTransItem.CorrectedStatus = EposDatabase.cTransItem.eCorrectionType.eItemVoided Then
                PrintItemCorrectedLine(objTransItem, objPrintDoc, True, objCurrSettings.CurrencySymbol)

            End If
        Next

        objPrintDoc.AddBlankLine()

        If objCorrectItem.ErrorCorrectReason > 0 Then

            ' A reason number above zero is looked up among the void reason codes in the cache.
            ' The reason line is added only when a record is found and its description is not
            ' empty.
            Dim objReasinRec As EposDatabase.cReasonCodesRec = (New EposDatabase.cReasonCodes).FindCache(EposDatabase.cReasonCodes.eReasonCodes.VoidReasonCode, objCorrectItem.ErrorCorrectReason)

            If objReasinRec IsNot Nothing AndAlso objReasinRec.Description.Length > 0 Then

                objPrintLine = New cPrintDocLine
                objPrintLine.AddLine("Reason: " & objReasinRec.Description, cPrintDocLine.enumJustify.eLeft, _
                                      False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                objPrintDoc.AddLine = objPrintLine

                objPrintDoc.AddBlankLine()
            End If

        End If


        objPrintLine = New cPrintDocLine
        ' This confirmation text is a literal, not passed through cUsrTxt, so it is not
        ' translated.
        objPrintLine.AddLine("I Confirm The Above Voided Items", cPrintDocLine.enumJustify.eLeft, _
                              False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
        objPrintDoc.AddLine = objPrintLine

        objPrintLine = New cPrintDocLine
        objPrintLine.AddSignatureLine()
        objPrintDoc.AddLine = objPrintLine

        objPrintDoc.AddBlankLine()
        objPrintDoc.AddBlankLine()
        objPrintDoc.AddBlankLine()

        objPrintDoc.AddFooterLine(objCurrentClerk, objThisECR, "VT")

        ' Once past the guards at the top, the document is always sent, without the Lines or
        ' printer-number checks used by the cash documents.
        objPrintDoc.PrintOnThread(gblOptions.szAppPath, objThisECR)

    End Sub

    ''' <summary>
    ''' Prints the corrections made by the current clerk on a transaction that have not yet been
    ''' printed. Corrections made before store and credits made after store are listed separately,
    ''' and each listed item is flagged as printed.
    ''' </summary>
    Public Overloads Shared Sub PrintCorrectionsReceipt(ByRef objTrans As EposDatabase.cTransaction, ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                                        ByVal iReceiptPrinterNo As Integer, ByVal objThisECR As EposDatabase.cECRRec,
                                                        ByVal eLogType As EposDatabase.cLog.eLogType)

        ' A missing transaction or clerk, or a printer number of zero or less, means nothing is
        ' checked or printed.
        If objTrans IsNot Nothing AndAlso _
                objCurrentClerk IsNot Nothing AndAlso _
                iReceiptPrinterNo > 0 Then

            '
            '   To print any corrections after the store has correctly closed, when a
            '   machine has rebooted or the tiller.dll has been re - run this routine
            '   looks for outstanding correction items
            '


            Dim objCurrSettings As EposDatabase.cGlobalSettings.cCurrencySettings = CType(New EposDatabase.cGlobalSettings().GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.CurrencySettings), EposDatabase.cGlobalSettings.cCurrencySettings)
            Dim objTransItem As EposDatabase.cTransItem

            Dim bAllCredit As Boolean
            Dim bAllItemsCorrected As Boolean
            Dim bItemAllCredit As Boolean
            Dim bItemAllItemsCorrected As Boolean

            '
            ' get out the bit where we find the print the all credit line and also restrict to clerk

            Dim arItems As New ArrayList
            Dim arItemsAfter As New ArrayList

            ' The all-credit flag is read from ItemFlag1 of each eSuspendOptions journal line
            ' through ConvertDecimalToFlag. Once one line sets it, it stays True. For flags False,
            ' True, False across three such lines, bAllCredit ends True.
            For Each objTransItem In objTrans.JournalItems
                If objTransItem.LineType = EposDatabase.cTransItem.eLineTypes.eSuspendOptions Then
                    EposDatabase.cRecordset.ConvertDecimalToFlag(objTransItem.ItemFlag1, bItemAllCredit, bItemAllItemsCorrected, False, False, False, False, False, False, False, False, False, False, False, False, False, False)

                    If Not bAllCredit Then
                        bAllCredit = bItemAllCredit
                    End If
                    If Not bAllItemsCorrected Then
                        bAllItemsCorrected = bItemAllItemsCorrected
                    End If

                End If

            Next


            Dim iCnt As Integer = 0

            ' When no suspend-options line carries the all-credit flag, the routine does nothing,
            ' even if corrected items exist.
            If bAllCredit = True Then

                For Each objTransItem In objTrans.TransItems.Items
                    If objTransItem IsNot Nothing Then
                        ' An item qualifies only when it was error-corrected, is not yet marked
                        ' printed, and was sold by the current clerk. Another clerk's corrections
                        ' are left for that clerk.
                        If objTransItem.ErrorCorrected AndAlso objTransItem.CorrectionPrinted <> True AndAlso objTransItem.ClerkSoldItem = objCurrentClerk.ClerkID Then

                            ' Statuses other than the two handled cases fall through and are
                            ' ignored, just as eNone is.
                            Select Case objTransItem.CorrectedStatus

                                Case EposDatabase.cTransItem.eCorrectionType.eNone
                                    '
                                    '   Ignore
                                    '
                                Case EposDatabase.cTransItem.eCorrectionType.eItemCorrectedBeforeStore
                                    arItems.Add(objTransItem)
                                    iCnt += 1

                                Case EposDatabase.cTransItem.eCorrectionType.eItemCreditedAfterStore
                                    arItemsAfter.Add(objTransItem)
                                    iCnt += 1

                            End Select

                        End If
                    End If
                Next


                ' iCnt counts both lists together. With no qualifying item, there is no log entry
                ' and no print.
                If iCnt > 0 Then

                    EposDatabase.cLog.Log(gblOptions.szAppPath, eLogType, "In ProcessMediaFinal TransGUID = " & objTrans.TransactionGUID & " In PrintCorrectionsReceipt")

                    Dim objPrintDoc As New cPrintDocument
                    Dim objPrintLine As cPrintDocLine

                    objPrintDoc.PrinterNo = iReceiptPrinterNo
                    objPrintDoc.CurrencyChar = objCurrSettings.CurrencySymbol

                    '
                    '   NOTE: That this receipt does not print a header line
                    '
                    PrintHeaderText(objPrintDoc, ePrintType.eReceipt, objThisECR, objCurrentClerk, False)

                    AddClerkTillHeader(objPrintDoc, objCurrentClerk, objTrans, objThisECR, GetOption(EposDatabase.cGlobalFlags.eFlagOptions.HEADER_CLERK_DETAILS), GetOption(EposDatabase.cGlobalFlags.eFlagOptions.CLERK_TIME))


                    objPrintDoc.AddBlankLine()

                    objPrintLine = New cPrintDocLine
                    objPrintLine.AddLine(EposDatabase.cUsrTxt.Txt("Corrections Summary"), cPrintDocLine.enumJustify.eCentre, False, True, True, False, False, _
                                         cPrintDocLine.eTemplateLineType.eNone)
                    objPrintDoc.AddLine = objPrintLine

                    objPrintDoc.AddBlankLine()

                    objPrintDoc.SendLogo = False

                    If arItems.Count > 0 Then
                        objPrintLine = New cPrintDocLine
                        objPrintLine.AddLine("Corrections", cPrintDocLine.enumJustify.eLeft, _
                                              False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                        objPrintDoc.AddLine = objPrintLine

                        For Each objTransItem In arItems
                            PrintItemCorrectedLine(objTransItem, objPrintDoc, True, objCurrSettings.CurrencySymbol)
                            ' -1 is the numeric value of True in Visual Basic, so this item fails
                            ' the CorrectionPrinted <> True test on any later call. The flag is
                            ' set while the lines are built, before PrintOnThread is called.
                            objTransItem.CorrectionPrinted = -1
                        Next

                        objPrintDoc.AddBlankLine()
                    End If

                    ' Credits after store get their own heading, printed after the before-store
                    ' corrections.
                    If arItemsAfter.Count > 0 Then
                        objPrintLine = New cPrintDocLine
                        objPrintLine.AddLine("Corrections After Store", cPrintDocLine.enumJustify.eLeft, _
                                              False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                        objPrintDoc.AddLine = objPrintLine

                        For Each objTransItem In arItemsAfter
                            PrintItemCorrectedLine(objTransItem, objPrintDoc, True, objCurrSettings.CurrencySymbol)
                            objTransItem.CorrectionPrinted = -1

                        Next

                        objPrintDoc.AddBlankLine()
                    End If

                    objPrintLine = New cPrintDocLine

                    objPrintLine.AddLine("I Confirm The Above Corrections", cPrintDocLine.enumJustify.eLeft, _
                                          False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                    objPrintDoc.AddLine = objPrintLine

                    objPrintLine = New cPrintDocLine
                    objPrintLine.AddSignatureLine()
                    objPrintDoc.AddLine = objPrintLine

                    objPrintDoc.AddBlankLine()
                    objPrintDoc.AddBlankLine()
                    objPrintDoc.AddBlankLine()

                    objPrintDoc.AddFooterLine(objCurrentClerk, objThisECR, "EC")

                    objPrintDoc.PrintOnThread(gblOptions.szAppPath, objThisECR)

                    ' The "In" and "Out" log lines carry the transaction GUID and bracket the
                    ' build and hand-off, so a log shows whether this routine finished.
                    EposDatabase.cLog.Log(gblOptions.szAppPath, eLogType, "In ProcessMediaFinal TransGUID = " & objTrans.TransactionGUID & " Out PrintCorrectionsReceipt")

                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Adds a rooms posting summary to the caller's objPrintDoc; it does not print on its own. Room
    ''' postings and room settlements in objTrans are grouped per room, and opening, posted, settled
    ''' and closing figures are listed for each room on one of two rooms systems.
    ''' </summary>
    Public Overloads Shared Sub PrintRoomsStatement(ByVal objPrintDoc As cPrintDocument, ByVal objTrans As EposDatabase.cTransaction, ByVal szCurrencySymbol As String)

        If objPrintDoc IsNot Nothing AndAlso objTrans IsNot Nothing Then

            Dim objTransitem As EposDatabase.cTransItem
            Dim lstRooms As New Collection
            Dim objRoomTotal As cRoomTotals
            Dim szRoomNo As String
            Dim objPrintLine As cPrintDocLine

            For Each objTransitem In objTrans.TransItems.Items
                ' Error-corrected items and items with an empty RoomNo are skipped, so voided room
                ' charges do not affect the totals.
                If objTransitem IsNot Nothing AndAlso objTransitem.ErrorCorrected = False AndAlso objTransitem.RoomNo.Length > 0 Then
                    '
                    '   Ignore voided items
                    '
                    szRoomNo = objTransitem.RoomNo & ":" & objTransitem.RoomDescription & ":" & objTransitem.RoomSiteIdOffset

                    Select Case objTransitem.LineType

                        Case EposDatabase.cTransItem.eLineTypes.ePostToRoom

                            ' The first item of a group creates its cRoomTotals and takes the
                            ' opening balance from that item's CardBalance. Later items only add
                            ' to the running totals.
                            If lstRooms.Contains(szRoomNo) = False Then
                                '
                                '   Add
                                '
                                objRoomTotal = New cRoomTotals
                                objRoomTotal.GuestName = objTransitem.RoomDescription
                                objRoomTotal.RoomSiteIdOffset = objTransitem.RoomSiteIdOffset
                                objRoomTotal.RoomNo = objTransitem.RoomNo
                                ' ePostToRoom lines add to TotalSettled, while eRoomSale lines
                                ' (below) add to TotalPosted.
                                objRoomTotal.TotalSettled = objTransitem.TotalValue
                                objRoomTotal.OpeningBalance = objTransitem.CardBalance
                                lstRooms.Add(objRoomTotal, szRoomNo, Nothing, Nothing)
                            Else
                                '
                                '   Get, update and repost
                                '
                                objRoomTotal = CType(lstRooms.Item(szRoomNo), cRoomTotals)
                                objRoomTotal.TotalSettled += objTransitem.TotalValue
                            End If

                        Case EposDatabase.cTransItem.eLineTypes.eRoomSale

                            If lstRooms.Contains(szRoomNo) = False Then
                                '
                                '   Add
                                '
                                objRoomTotal = New cRoomTotals
                                objRoomTotal.GuestName = objTransitem.RoomDescription
                                objRoomTotal.RoomNo = objTransitem.RoomNo
                                objRoomTotal.TotalPosted = objTransitem.TotalValue
                                objRoomTotal.OpeningBalance = objTransitem.CardBalance
                                objRoomTotal.RoomSiteIdOffset = objTransitem.RoomSiteIdOffset
                                lstRooms.Add(objRoomTotal, szRoomNo, Nothing, Nothing)
                            Else
                                '
                                '   Get Update and repost
                                '
                                objRoomTotal = CType(lstRooms.Item(szRoomNo), cRoomTotals)
                                objRoomTotal.TotalPosted += objTransitem.TotalValue
                            End If

                    End Select
                End If

            Next
            '
            '   Now go through and display the total sales etc
            '
            Dim iCnt As Integer = 0

            ' A Visual Basic Collection is iterated in insertion order, so rooms appear in the
            ' order they were first met in the transaction.
            For Each objRoomTotal In lstRooms

                Dim bShowSystem As Boolean = False

                ' Rooms with a site offset of zero or less are never printed. Neither are rooms
                ' whose site record is not in the cache.
                If objRoomTotal.RoomSiteIdOffset > 0 Then

                    Dim objRoomSiteIds As EposDatabase.cRoomSiteIdsDetailRec = (New EposDatabase.cRoomSiteIdsDetail).FindCache(objRoomTotal.RoomSiteIdOffset)

                    If objRoomSiteIds IsNot Nothing Then

                        ' Only these two rooms-system values print a summary. Every other system
                        ' leaves bShowSystem False.
                        Select Case objRoomSiteIds.RoomsSystem
                            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.o2Bomba_Rcl
                                bShowSystem = True
                            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.o2Bomba_RclV2
                                bShowSystem = True
                            Case Else
                                bShowSystem = False
                        End Select

                    End If

                    If bShowSystem Then

                        ' When the room's FirstForType is True, a dashed separator and the heading
                        ' are added and iCnt is counted. The flag is cleared on that room
                        ' afterwards.
                        If objRoomTotal.FirstForType = True Then

                            objPrintDoc.AddBlankLine()

                            objPrintLine = New cPrintDocLine
                            objPrintLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eFooters)
                            objPrintDoc.AddLine = objPrintLine

                            objPrintLine = New cPrintDocLine
                            objPrintLine.AddLine("Rooms Posting Summary", cPrintDocLine.enumJustify.eCentre, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                            objPrintDoc.AddLine = objPrintLine

                            objRoomTotal.FirstForType = False

                            iCnt += 1

                        End If

                        ' Closing balance = opening + posted − settled. For example, an opening
                        ' balance of 50, posted sales of 30 and settlements of 20 give 60.
                        Dim dClosingBalance As Double = objRoomTotal.OpeningBalance + objRoomTotal.TotalPosted - objRoomTotal.TotalSettled

                        objPrintLine = New cPrintDocLine
                        objPrintLine.AddLine(objRoomTotal.RoomNo & " " & objRoomTotal.GuestName, cPrintDocLine.enumJustify.eCentre, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                        objPrintDoc.AddLine = objPrintLine

                        objPrintLine = New cPrintDocLine
                        objPrintLine.AddRoomSummaryLine("Opening Balance", objRoomTotal.OpeningBalance, szCurrencySymbol, False, False, False)
                        objPrintDoc.AddLine = objPrintLine

                        ' The opening and closing lines are always printed. The sales and
                        ' settlement lines are left out when their total is zero.
                        If objRoomTotal.TotalPosted <> 0 Then

                            objPrintLine = New cPrintDocLine
                            objPrintLine.AddRoomSummaryLine("New Room Sales", objRoomTotal.TotalPosted, szCurrencySymbol, False, False, False)
                            objPrintDoc.AddLine = objPrintLine

                        End If

                        If objRoomTotal.TotalSettled <> 0 Then

                            objPrintLine = New cPrintDocLine
                            objPrintLine.AddRoomSummaryLine("New Room Settlements", objRoomTotal.TotalSettled, szCurrencySymbol, False, False, False)
                            objPrintDoc.AddLine = objPrintLine

                        End If

                        objPrintLine = New cPrintDocLine
                        objPrintLine.AddRoomSummaryLine("Closing Balance", dClosingBalance, szCurrencySymbol, False, False, False)
                        objPrintDoc.AddLine = objPrintLine

                    End If

                End If

            Next

            ' The closing dashes are added only when at least one heading was printed, so a
            ' transaction without a qualifying room adds nothing to the document.
            If iCnt > 0 Then
                objPrintLine = New cPrintDocLine
                objPrintLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eFooters)
                objPrintDoc.AddLine = objPrintLine

                objPrintDoc.AddBlankLine()

            End If

        End If

    End Sub

End Class
