' Turns a finished transaction, or a set of list rows, into printed statement blocks added to a
' cPrintDocument. There is one shared method per kind of statement: card fund balances, booking
' receipt text, room sales and settlements, deposits taken and stamp balances. Each method reads
' only its own kind of line item or row and adds cPrintDocLine objects through AddLine, in the
' order they should appear. For the transaction-based methods, opening dashes or a header are
' added only before the first printed item, and closing dashes only if something printed, so a
' transaction with no matching lines adds nothing. The methods share no state, and each one
' appends after whatever the document already holds.
Imports EposDatabase.cUtilities

Partial Public Class cPrinting


    'This data, if present, indicates that a card was either debited or credited for a Torsanex Cashless Topup here
    'This procedure is called for all Torsanex cards, not just those used for Cashless

    Private Shared Sub PrintCashLessStateMents(ByVal objPrintDoc As cPrintDocument, _
                                               ByVal objTrans As EposDatabase.cTransaction)

        ' Builds one block per card key from two kinds of line: OtherMedia lines in sales group 18
        ' add to CashUsed, and TorsanexCredit media lines add to CashAdded. Error-corrected lines
        ' are ignored.
        If objPrintDoc IsNot Nothing AndAlso objTrans IsNot Nothing Then

            Dim objLine As cPrintDocLine
            Dim objCard As cCardBalance
            Dim colCards As SortedList


            ' cardData holds the comma-split fields of the current line's StringData1 and is
            ' overwritten for each qualifying line.
            Dim cardData() As String
            Dim szKey As String

            ' colCards is a SortedList keyed by the card number and field 0 joined with a colon,
            ' so blocks print in sorted key order rather than transaction order; e.g. card 5001
            ' with field 0 "A" gives key "5001:A".
            colCards = New SortedList
            szKey = String.Empty

            ' When TransItems is Nothing the dictionary stays empty and the method prints nothing.
            If objTrans.TransItems IsNot Nothing Then

                For Each objLineItem As EposDatabase.cTransItem In objTrans.TransItems.Items()

                    ' Both checks below run on the same item, so a line that met both conditions
                    ' would feed both CashUsed and CashAdded; in practice the line types differ.
                    If objLineItem IsNot Nothing AndAlso Not objLineItem.ErrorCorrected Then

                        'COMPARING EXTRA DATA FIELD VERY IMPORTANT
                        'This denotes the line as being a TORSANEX TOPUP line (sets up the Given values)
                        'Stringdata1 := btrim(TerminalCode,Refcode) and Topup Amount & Fundvalue & Balance

                        If objLineItem.LineType = EposDatabase.cTransItem.eLineTypes.OtherMedia AndAlso _
                            objLineItem.StringData1.Length > 0 AndAlso objLineItem.SalesGroup = 18 Then

                            ' StringData1 must hold at least seven comma-separated fields, because
                            ' fields 4 and 6 are read. Field 4 is parsed with a point as its
                            ' decimal separator, as it is written.
                            cardData = objLineItem.StringData1.Split(","c)

                            'GIVEX TERMINAL CODE : value for card no used

                            'SORT INTO LIST BY CARD FUND - EG. CASH ONLY OR WINTER WARMER

                            szKey = objLineItem.CardNoUsed & ":" & cardData(0)

                            ' The first line seen for a key fixes the opening balance, customer
                            ' name and fund text; later lines with the same key only add their
                            ' TotalValue to the running totals.
                            If Not colCards.ContainsKey(szKey) Then
                                ' The card is created with a zero starting amount and the line's
                                ' expiry date; OpeningBalance is then set separately from field 4.
                                objCard = New cCardBalance(objLineItem.CardNoUsed, 0.0, objLineItem.CardExpireDate)

                                objCard.OpeningBalance = Double.Parse(cardData(4), System.Globalization.CultureInfo.InvariantCulture)
                                objCard.CustomerName = objLineItem.RoomDescription
                                objCard.GivexTransCode = cardData(6)

                                colCards.Add(szKey, objCard)

                            Else
                                objCard = CType(colCards(szKey), cCardBalance)
                            End If

                            'CASH USED ON CARD
                            objCard.CashUsed += objLineItem.TotalValue

                        End If


                        'This data, if present, indicates that a card was  credited with CASH for a Torsanex Cashless Topup here
                        'This procedure is called for all Torsanex cards, not just those used for Cashless

                        If objLineItem.LineType = EposDatabase.cTransItem.eLineTypes.Media AndAlso _
                            objLineItem.CreditType = EposDatabase.cTransItem.eCreditType.TorsanexCredit AndAlso _
                            objLineItem.StringData1.Length > 0 Then

                            'TORSANEX TOPUP ON CARD
                            'Each TopUp Line will have special stringdata 1 with :
                            '
                            'Stringdata1 := TerminalCode,TopupAmount,FundValue,BalanceOnCard 

                            cardData = objLineItem.StringData1.Split(","c)

                            'GIVEX TERMINAL CODE : ** value for card no used and the ref code
                            szKey = objLineItem.CardNoUsed & ":" & cardData(0)

                            ' A top-up line also needs at least seven comma-separated fields,
                            ' since fields 4 and 6 are read. It shares the dictionary with the
                            ' spent lines, so a key already created by a spent line only gains
                            ' CashAdded here.
                            If Not colCards.ContainsKey(szKey) Then
                                objCard = New cCardBalance(objLineItem.CardNoUsed, 0.0, objLineItem.CardExpireDate)

                                objCard.OpeningBalance = CDbl(cardData(4))
                                objCard.CustomerName = objLineItem.RoomDescription
                                objCard.GivexTransCode = cardData(6)

                                colCards.Add(szKey, objCard)
                            Else
                                objCard = CType(colCards(szKey), cCardBalance)
                            End If

                            'CASH ADDED TO CARD
                            objCard.CashAdded += objLineItem.TotalValue

                        End If

                    End If

                Next

            End If


            ' Nothing is printed unless at least one card key was collected.
            If colCards IsNot Nothing AndAlso colCards.Count > 0 Then

                Dim iNumPrinted As Integer = 0

                ' Iterating a SortedList yields DictionaryEntry pairs, so each card is recovered
                ' from Value by a cast.
                Dim objKeypair As DictionaryEntry

                For Each objKeypair In colCards

                    objCard = CType(objKeypair.Value, cCardBalance)

                    ' The blank line and opening dashes go only before the first card block; later
                    ' cards follow straight on.
                    If iNumPrinted = 0 Then

                        objPrintDoc.AddBlankLine()

                        ''1
                        objLine = New cPrintDocLine
                        objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eFooters)
                        objPrintDoc.AddLine = objLine
                    End If


                    ''2
                    objLine = New cPrintDocLine()
                    objLine.AddDepositTakenStatementItem("Card No:", objCard.CardNo)
                    objPrintDoc.AddLine = objLine

                    ' The expiry line is printed only when the expiry year is later than 2000, so
                    ' an unset or early date is left off the block.
                    If objCard.Expiry.Year > 2000 Then
                        ''3
                        objLine = New cPrintDocLine()
                        objLine.AddDepositTakenStatementItem("Expire:", FormatDateString(objCard.Expiry, True, "/"))
                        objPrintDoc.AddLine = objLine
                    End If

                    ''4
                    objLine = New cPrintDocLine()
                    objLine.AddDepositTakenStatementItem("Name:", objCard.CustomerName)
                    objPrintDoc.AddLine = objLine

                    ''5
                    objLine = New cPrintDocLine()
                    ' The Fund caption shows GivexTransCode, which came from field 6 of the first
                    ' line for this key.
                    objLine.AddDepositTakenStatementItem("Fund:", objCard.GivexTransCode)
                    objPrintDoc.AddLine = objLine

                    ''6
                    objLine = New cPrintDocLine()
                    objLine.AddDepositTakenStatementItem("Opening:", FormatVal(String.Empty, objCard.OpeningBalance))
                    objPrintDoc.AddLine = objLine

                    ''7
                    objLine = New cPrintDocLine()
                    objLine.AddDepositTakenStatementItem("Added:", FormatVal(String.Empty, objCard.CashAdded))
                    objPrintDoc.AddLine = objLine

                    ''8
                    objLine = New cPrintDocLine()
                    objLine.AddDepositTakenStatementItem("CashUsed:", FormatVal(String.Empty, objCard.CashUsed))
                    objPrintDoc.AddLine = objLine

                    ''9
                    objLine = New cPrintDocLine()
                    ' The closing balance is worked out here rather than read from the line:
                    ' opening plus added minus used. For example, opening 10.00, added 5.00 and
                    ' used 3.50 prints 11.50.
                    objLine.AddDepositTakenStatementItem("Balance:", FormatVal(String.Empty, objCard.OpeningBalance + objCard.CashAdded - objCard.CashUsed))
                    objPrintDoc.AddLine = objLine

                    iNumPrinted += 1

                Next

                ' The closing dashes follow the last card block and appear only if at least one
                ' block printed.
                If iNumPrinted > 0 Then

                    ''21
                    objLine = New cPrintDocLine
                    objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eFooters)
                    objPrintDoc.AddLine = objLine
                End If

            End If


        End If

    End Sub
    ''' <summary>
    ''' Prints a separate dashed block for each qualifying booking line. The block holds the receipt
    ''' text configured for that booking's area, with placeholders filled from the decoded booking.
    ''' </summary>
    Public Shared Sub PrintPlayLinkStatement(ByVal objPrintDoc As cPrintDocument, _
                                             ByVal objTrans As EposDatabase.cTransaction)

        If objPrintDoc IsNot Nothing AndAlso objTrans IsNot Nothing Then

            Dim objLine As cPrintDocLine

            Dim objBookings As EposDatabase.cPlayLinkBookingsHead.cPlayLinkBookingsHeadRec
            Dim objAreaRec As EposDatabase.cPlayLinkAreas.cPlayLinkAreasRec

            Dim objCaption As String

            ' A single booking record is created once and refilled by DecodeSendString for each
            ' booking line that reaches the decode step.
            objBookings = New EposDatabase.cPlayLinkBookingsHead.cPlayLinkBookingsHeadRec

            ' TransItems is read here without a check, so objTrans.TransItems must not be Nothing.
            For Each objLineItem As EposDatabase.cTransItem In objTrans.TransItems.Items()


                If objLineItem IsNot Nothing Then
                    If Not objLineItem.ErrorCorrected Then

                        ' Because AndAlso short-circuits, DecodeSendString runs only for booking
                        ' lines with data. The depart time and area checks run only after a decode
                        ' that returned True.
                        If objLineItem.LineType = EposDatabase.cTransItem.eLineTypes.PLBooking AndAlso _
                                objLineItem.StringData1.Length > 0 AndAlso _
                                objBookings.DecodeSendString(objLineItem.StringData1) AndAlso _
                                objBookings.FormatDepartTime.Length > 0 AndAlso _
                                objBookings.m_iBookingArea > 0 Then

                            ' The area record is looked up through FindCache for each booking; if
                            ' it returns Nothing, that booking prints nothing.
                            objAreaRec = New EposDatabase.cPlayLinkAreas().FindCache(objBookings.m_iBookingArea)

                            If objAreaRec IsNot Nothing Then

                                Dim iNumPrinted As Integer = 0

                                For iTextLine As Integer = 1 To 10

                                    Dim bPrint As Boolean = False

                                    If iNumPrinted = 0 Then
                                        If objAreaRec.ReceiptText(iTextLine).Length > 0 Then
                                            bPrint = True
                                        Else
                                            bPrint = False
                                        End If
                                    Else
                                        bPrint = True
                                    End If


                                    If bPrint Then

                                        ' The blank line and opening dashes are added just before
                                        ' the first printed text line of this booking, so each
                                        ' booking gets its own header.
                                        If iNumPrinted = 0 Then
                                            objPrintDoc.AddBlankLine()

                                            ''1
                                            objLine = New cPrintDocLine
                                            objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eFooters)
                                            objPrintDoc.AddLine = objLine
                                        End If


                                        ' Each placeholder is replaced in turn with the booking's
                                        ' values; a placeholder that is not in the text leaves it
                                        ' unchanged, and an unknown token is printed as written.
                                        objCaption = objAreaRec.ReceiptText(iTextLine)

                                        objCaption = objCaption.Replace("%NAME%", objBookings.GuestName)
                                        objCaption = objCaption.Replace("%TIMEOUT%", objBookings.FormatDepartTime)
                                        objCaption = objCaption.Replace("%TIMEIN%", objBookings.FormatAriveTime)
                                        objCaption = objCaption.Replace("%DURATION%", CStr(objBookings.m_iPlayDurationMin))
                                        objCaption = objCaption.Replace("%REF%", CStr(objBookings.m_lBookingRef))
                                        objCaption = objCaption.Replace("%DEPOSITDUE%", FormatVal(String.Empty, objBookings.m_dDepositDue))
                                        objCaption = objCaption.Replace("%DEPOSITPAID%", FormatVal(String.Empty, objBookings.m_dDepositPaid))
                                        objCaption = objCaption.Replace("%TOTALCOST%", FormatVal(String.Empty, objBookings.m_dTotalCost))
                                        objCaption = objCaption.Replace("%TOTALUNITS%", FormatVal(String.Empty, objBookings.m_iTotalUnits))
                                        ' The booking date uses FormatDateString with the same
                                        ' False flag and slash separator as the deposit dates,
                                        ' while card expiry elsewhere passes True.
                                        objCaption = objCaption.Replace("%BOOKINGDATE%", FormatDateString(objBookings.m_dtBookingMadeOn, False, "/"))

                                        objLine = New cPrintDocLine
                                        ' Each caption is added as one centred line.
                                        objLine.AddLine(objCaption, cPrintDocLine.enumJustify.eCentre, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                                        objPrintDoc.AddLine = objLine

                                        iNumPrinted += 1
                                    End If

                                Next

                                ' The closing blank line and dashes are added only if this booking
                                ' printed at least one text line.
                                If iNumPrinted > 0 Then

                                    objPrintDoc.AddBlankLine()

                                    ''21
                                    objLine = New cPrintDocLine
                                    objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eFooters)
                                    objPrintDoc.AddLine = objLine
                                End If

                            End If
                        End If

                    End If
                End If

            Next

        End If

    End Sub
    ''' <summary>
    ''' Prints a room account from two lists of rows: a Sales section and then a Settlements
    ''' section, each with its own heading, rows, supplied total and dashes, followed by the balance
    ''' to pay and the clerk footer. szRoomNo is not read.
    ''' </summary>
    Public Shared Sub PrintRoomStateMent(ByVal objPrintDoc As cPrintDocument, _
        ByVal arrSales As ArrayList, _
        ByVal arrSettlements As ArrayList, _
        ByVal szTitle As String, _
        ByVal dBalanceToPay As Double, _
        ByVal szRoomNo As String, _
        ByVal szGuestName As String, _
        ByVal dTotalSales As Double, _
        ByVal dTotalSettlements As Double, _
        ByRef objCurrentClerk As EposDatabase.cClerkRec, _
        ByVal objThisECR As EposDatabase.cECRRec)


        Dim iItemsPrinted As Integer = 0
        Dim objLine As cPrintDocLine

        ' The currency settings are fetched once, and their symbol is used for both section totals
        ' and the final balance.
        Dim objGbl As New EposDatabase.cGlobalSettings
        Dim objCurr As EposDatabase.cGlobalSettings.cCurrencySettings

        objCurr = CType(objGbl.GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.Currency), EposDatabase.cGlobalSettings.cCurrencySettings)

        'IGNORE the room number, it seems not many people use it and they just use 991 and 9912

        If objPrintDoc IsNot Nothing Then

            ' Either list may be Nothing; that section is then skipped entirely, with no heading
            ' and no total.
            If arrSales IsNot Nothing Then


                Dim objItem As CustomControl.RoundedListview.RoundedListViewItem
                Dim bFirstLine As Boolean

                bFirstLine = True


                For Each objItem In arrSales

                    ' iItemsPrinted counts rows across both sections. As a result, the title and
                    ' guest name print once, before the first row of whichever list has one.
                    If iItemsPrinted = 0 Then

                        'ADD TITLE
                        'lets hope we have a title
                        objLine = New cPrintDocLine()
                        objLine.AddFooter(szTitle, False, False, True, cPrintDocLine.enumJustify.eCentre, False)
                        objPrintDoc.AddLine = objLine

                        objLine = New cPrintDocLine()
                        objLine.AddFooter(szGuestName, False, False, True, cPrintDocLine.enumJustify.eCentre, False)
                        objPrintDoc.AddLine = objLine

                        objPrintDoc.AddBlankLine()

                    End If

                    ' bFirstLine belongs to this section: it puts the Sales heading before the
                    ' first row, and once False it tells the code below that the section had rows,
                    ' so its total is printed.
                    If bFirstLine Then

                        objLine = New cPrintDocLine
                        objLine.AddRoomStatementItem(EposDatabase.cUsrTxt.Txt("Sales"), String.Empty, String.Empty)
                        objPrintDoc.AddLine = objLine

                        bFirstLine = False
                    End If

                    'add this bloody item now
                    objLine = New cPrintDocLine
                    ' Each row is cast to RoundedListViewItem by the For Each, and its cells
                    ' (1,1), (3,1) and (4,1) fill the three columns; a row of another type would
                    ' throw an invalid cast.
                    objLine.AddRoomStatementItem(CStr(objItem.Item(1, 1)), CStr(objItem.Item(3, 1)), CStr(objItem.Item(4, 1)))
                    objPrintDoc.AddLine = objLine
                    iItemsPrinted += 1

                Next

                ' The section total prints only if the section had rows, and it shows the
                ' dTotalSales passed in, not a sum of the printed rows.
                If Not bFirstLine Then

                    ''20
                    objLine = New cPrintDocLine
                    objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eFooters)
                    objPrintDoc.AddLine = objLine

                    objLine = New cPrintDocLine
                    objLine.AddRoomSummaryLine(EposDatabase.cUsrTxt.Txt("Total Sales"), dTotalSales, objCurr.CurrencySymbol, False, False, False)
                    objPrintDoc.AddLine = objLine

                    objLine = New cPrintDocLine
                    objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eFooters)
                    objPrintDoc.AddLine = objLine

                    objPrintDoc.AddBlankLine()

                End If

            End If


            If arrSettlements IsNot Nothing Then

                Dim objItem As CustomControl.RoundedListview.RoundedListViewItem
                Dim bFirstLine As Boolean

                bFirstLine = True

                'SETTLEMENTS

                For Each objItem In arrSettlements

                    ' The title is added here only if the Sales section printed no rows.
                    If iItemsPrinted = 0 Then

                        'ADD TITLE
                        'lets hope we have a title
                        objLine = New cPrintDocLine()
                        objLine.AddFooter(szTitle, False, False, True, cPrintDocLine.enumJustify.eCentre, False)
                        objPrintDoc.AddLine = objLine

                        objLine = New cPrintDocLine()
                        objLine.AddFooter(szGuestName, False, False, True, cPrintDocLine.enumJustify.eCentre, False)
                        objPrintDoc.AddLine = objLine

                        objPrintDoc.AddBlankLine()

                    End If

                    ' A separate bFirstLine gives Settlements its own heading, even when Sales
                    ' already printed.
                    If bFirstLine Then

                        objLine = New cPrintDocLine()
                        objLine.AddRoomStatementItem(EposDatabase.cUsrTxt.Txt("Settlements"), String.Empty, String.Empty)
                        objPrintDoc.AddLine = objLine

                        bFirstLine = False
                    End If
                    objLine = New cPrintDocLine()
                    objLine.AddRoomStatementItem(CStr(objItem.Item(1, 1)), CStr(objItem.Item(3, 1)), CStr(objItem.Item(4, 1)))
                    objPrintDoc.AddLine = objLine
                    iItemsPrinted += 1

                Next

                'Print the totals line after all totals printed
                If Not bFirstLine Then

                    ''20
                    objLine = New cPrintDocLine
                    objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eFooters)
                    objPrintDoc.AddLine = objLine

                    objLine = New cPrintDocLine
                    ' As with sales, the settlements total is the caller's dTotalSettlements
                    ' value.
                    objLine.AddRoomSummaryLine(EposDatabase.cUsrTxt.Txt("Total Settlements"), dTotalSettlements, objCurr.CurrencySymbol, False, False, False)
                    objPrintDoc.AddLine = objLine

                    objLine = New cPrintDocLine
                    objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eFooters)
                    objPrintDoc.AddLine = objLine


                    objPrintDoc.AddBlankLine()

                End If

            End If

        End If

        'PRINT FINAL BALANCE

        If iItemsPrinted > 0 Then

            ''20
            objLine = New cPrintDocLine
            ' The final balance block follows only if either section printed a row. When
            ' objPrintDoc is Nothing the counter stays zero, so this block never uses it.
            objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eFooters)
            objPrintDoc.AddLine = objLine

            objLine = New cPrintDocLine
            objLine.AddRoomSummaryLine(EposDatabase.cUsrTxt.Txt("Balance To Pay"), dBalanceToPay, objCurr.CurrencySymbol, False, False, False)
            objPrintDoc.AddLine = objLine

            objLine = New cPrintDocLine
            objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eFooters)
            objPrintDoc.AddLine = objLine
            objPrintDoc.AddBlankLine()

            ' The clerk and terminal footer is added last, with the "R" argument, and only
            ' together with the balance.
            objPrintDoc.AddFooterLine(objCurrentClerk, objThisECR, "R")

        End If

    End Sub
    ''' <summary>
    ''' Prints a room statement straight from a RoundedListview's rows under one title, with no
    ''' section headings or totals, followed by the balance to pay and the clerk footer.
    ''' </summary>
    Public Shared Sub PrintRoomStateMent(ByVal objPrintDoc As cPrintDocument, _
        ByVal objRoundedListView As CustomControl.RoundedListview, _
        ByVal szTitle As String, _
        ByVal dBalanceToPay As Double, _
        ByVal szRoomNo As String, _
        ByVal szGuestName As String, _
        ByRef objCurrentClerk As EposDatabase.cClerkRec, _
        ByVal objThisECR As EposDatabase.cECRRec)

        Dim iItemsPrinted As Integer = 0
        Dim objLine As cPrintDocLine
        Dim colLIstItems As ArrayList

        Dim objGbl As New EposDatabase.cGlobalSettings
        Dim objCurr As EposDatabase.cGlobalSettings.cCurrencySettings

        objCurr = CType(objGbl.GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.Currency), EposDatabase.cGlobalSettings.cCurrencySettings)

        'IGNORE the room number, it seems not many people use it and they just use 991 and 9912


        If objPrintDoc IsNot Nothing Then

            ' objRoundedListView is read without a check, so it must not be Nothing when
            ' objPrintDoc is set.
            colLIstItems = objRoundedListView.GetItems

            If colLIstItems IsNot Nothing Then
                ' iItemsPrinted is still zero at this point, so the title and guest name are
                ' printed whenever GetItems returns a list.
                If iItemsPrinted = 0 Then


                    'ADD TITLE
                    'lets hope we have a title

                    objLine = New cPrintDocLine()
                    objLine.AddFooter(szTitle, False, False, True, cPrintDocLine.enumJustify.eCentre, False)
                    objPrintDoc.AddLine = objLine

                    objLine = New cPrintDocLine
                    objLine.AddFooter(szGuestName, False, False, True, cPrintDocLine.enumJustify.eCentre, False)
                    objPrintDoc.AddLine = objLine

                    objPrintDoc.AddBlankLine()

                End If

                For Each objItem As CustomControl.RoundedListview.RoundedListViewItem In colLIstItems

                    objLine = New cPrintDocLine
                    ' This overload reads cells (1,1), (2,1) and (3,1), unlike the other overload,
                    ' which reads cells 1, 3 and 4.
                    objLine.AddRoomStatementItem(CStr(objItem.Item(1, 1)), CStr(objItem.Item(2, 1)), CStr(objItem.Item(3, 1)))
                    objPrintDoc.AddLine = objLine

                Next


                ' The counter is raised once after the loop, not once per row. The balance and
                ' footer therefore follow any non-null list, including an empty one.
                iItemsPrinted += 1

            End If

        End If

        If iItemsPrinted > 0 Then

            objPrintDoc.AddBlankLine()

            ''20
            objLine = New cPrintDocLine
            objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eFooters)
            objPrintDoc.AddLine = objLine

            objLine = New cPrintDocLine
            ' This label is passed as literal text with a colon, not through cUsrTxt.Txt as in the
            ' other overload.
            objLine.AddRoomSummaryLine("Balance To Pay:", dBalanceToPay, objCurr.CurrencySymbol, False, False, False)
            objPrintDoc.AddLine = objLine

            objLine = New cPrintDocLine
            objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eFooters)
            objPrintDoc.AddLine = objLine

            objPrintDoc.AddBlankLine()

            objPrintDoc.AddFooterLine(objCurrentClerk, objThisECR, "R")

        End If


    End Sub
    ''' <summary>
    ''' Prints a block for each deposit-taken media line whose AltDescription3 holds packed deposit
    ''' details, then one closing dash line after all blocks.
    ''' </summary>
    Public Shared Sub PrintDepositTakenStateMent(ByVal objPrintDoc As cPrintDocument, _
                                                 ByVal objTrans As EposDatabase.cTransaction, _
                                                 ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                                 ByVal szCurrencySymbol As String)

        Dim objLine As cPrintDocLine
        ' objDepRec is only a holder for the unpacked fields of the current line; a new one is
        ' made per line.
        Dim objDepRec As SoapApis.PosLinkLedgerDepositWebService.cLedgerDepositListRec

        Dim iNumPrinted As Integer = 0

        Dim sDataFields() As String
        Dim sData As String

        ' These date parts and dBalance are declared outside the media loop and reset for each
        ' deposit line, so a line that lacks them prints zero values.
        Dim iDayFrom As Integer
        Dim iMonthFrom As Integer
        Dim iYearFrom As Integer
        Dim iDayTo As Integer
        Dim iMonthTo As Integer
        Dim iYearTo As Integer

        Dim iTransItemLOopCount As Integer
        Dim dBalance As Double

        ' objTrans is used without a check, so it must not be Nothing.
        For Each objTransItem As EposDatabase.cTransItem In objTrans.Medias(False).Items()

            If Not objTransItem.ErrorCorrected AndAlso _
            objTransItem.CreditType = EposDatabase.cTransItem.eCreditType.DepositTakenTP AndAlso _
            objTransItem.AltDescription3.Length > 0 Then

                ' The fields are split on character code 3, and each field's position gives its
                ' meaning: 0 ref, 1 to 3 name parts, 4 description, 5 to 7 start day, month and
                ' year, 8 to 10 end day, month and year, 11 party size, 12 internal ref, 13 total
                ' credits and 14 balance. Fields beyond 14 are ignored.
                sDataFields = objTransItem.AltDescription3.Split(Microsoft.VisualBasic.ChrW(3))


                ' The string fields are set to empty so that the Length checks below work on an
                ' empty string when a field is absent.
                objDepRec = New SoapApis.PosLinkLedgerDepositWebService.cLedgerDepositListRec
                objDepRec.m_szInternalRef = String.Empty
                objDepRec.m_szTitle = String.Empty
                objDepRec.m_szForename = String.Empty
                objDepRec.m_szSurname = String.Empty
                objDepRec.m_szDescription = String.Empty
                iDayFrom = 0
                iMonthFrom = 0
                iYearFrom = 0
                iDayTo = 0
                iMonthTo = 0
                iYearTo = 0
                dBalance = 0.0


                For iTransItemLOopCount = 0 To sDataFields.Length - 1
                    sData = sDataFields(iTransItemLOopCount)
                    ' An empty field is skipped and keeps the default set above.
                    If sData IsNot Nothing AndAlso sData.Length > 0 Then
                        ' Conversion errors are swallowed field by field: for example, a
                        ' non-numeric field 6 leaves iMonthFrom at 0 while the other fields still
                        ' load.
                        Try
                            Select Case iTransItemLOopCount
                                Case 0
                                    objDepRec.m_lRef = CLng(sData)
                                Case 1
                                    objDepRec.m_szTitle = sData
                                Case 2
                                    objDepRec.m_szForename = sData
                                Case 3
                                    objDepRec.m_szSurname = sData
                                Case 4
                                    objDepRec.m_szDescription = sData

                                Case 5
                                    iDayFrom = CInt(sData)
                                Case 6
                                    iMonthFrom = CInt(sData)
                                Case 7
                                    iYearFrom = CInt(sData)
                                Case 8
                                    iDayTo = CInt(sData)
                                Case 9
                                    iMonthTo = CInt(sData)
                                Case 10
                                    iYearTo = CInt(sData)
                                Case 11
                                    objDepRec.m_iNoInParty = CInt(sData)
                                Case 12
                                    objDepRec.m_szInternalRef = sData

                                Case 13
                                    objDepRec.m_dTotalCredits = CDbl(sData)

                                Case 14
                                    dBalance = CDbl(sData)


                            End Select

                        Catch ex As Exception

                        End Try

                    End If

                Next

                ' Only lines with nonzero total credits print. A line whose field 13 is missing,
                ' zero or unparseable adds nothing, not even the header.
                If objDepRec.m_dTotalCredits <> 0 Then
                    ' The dates are built from the parsed parts with the time set to midnight;
                    ' missing parts stay zero and are passed to MakeDate as they are.
                    objDepRec.m_dtDateFrom = MakeDate(iDayFrom, iMonthFrom, iYearFrom, 0, 0, 0)
                    objDepRec.m_dtDateTo = MakeDate(iDayTo, iMonthTo, iYearTo, 0, 0, 0)

                    ' The blank line, dashes and statement title are added only before the first
                    ' printed deposit.
                    If iNumPrinted = 0 Then

                        objPrintDoc.AddBlankLine()

                        ''1
                        objLine = New cPrintDocLine
                        objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eFooters)
                        objPrintDoc.AddLine = objLine

                        objLine = New cPrintDocLine
                        objLine.AddFooter("Deposit Taken Statement", False, False, True, cPrintDocLine.enumJustify.eCentre, False)
                        objPrintDoc.AddLine = objLine

                    End If
                    ' The Deposit Ref line appears only for a positive ref. The blank line that
                    ' separates deposits comes with it, so a later deposit without a ref runs
                    ' straight on from the one before.
                    If objDepRec.m_lRef > 0 Then
                        If iNumPrinted > 0 Then
                            objPrintDoc.AddBlankLine()
                        End If

                        objLine = New cPrintDocLine
                        objLine.AddDepositTakenStatementItem("Deposit Ref:", CStr(objDepRec.m_lRef))
                        objPrintDoc.AddLine = objLine

                    End If

                    objLine = New cPrintDocLine
                    objLine.AddDepositTakenStatementItem("Customers Name:", MakeName(0, objDepRec.m_szTitle, objDepRec.m_szForename, objDepRec.m_szSurname))
                    objPrintDoc.AddLine = objLine

                    If objDepRec.m_szDescription.Length > 0 Then
                        objLine = New cPrintDocLine
                        objLine.AddDepositTakenStatementItem("Description:", objDepRec.m_szDescription)
                        objPrintDoc.AddLine = objLine
                    End If

                    ' Equal start and end dates print one Date line. Otherwise, an end year after
                    ' 1900 prints Active From and Active To, and any other end date prints only
                    ' the start as Party Date. For example, from 3/5 to 7/5 gives the two Active
                    ' lines.
                    If objDepRec.m_dtDateFrom = objDepRec.m_dtDateTo Then
                        objLine = New cPrintDocLine
                        objLine.AddDepositTakenStatementItem("Date:", FormatDateString(objDepRec.m_dtDateFrom, False, "/"))
                        objPrintDoc.AddLine = objLine
                    Else
                        If objDepRec.m_dtDateTo.Year > 1900 Then
                            objLine = New cPrintDocLine
                            objLine.AddDepositTakenStatementItem("Active From:", FormatDateString(objDepRec.m_dtDateFrom, False, "/"))
                            objPrintDoc.AddLine = objLine
                            objLine = New cPrintDocLine
                            objLine.AddDepositTakenStatementItem("Active To:", FormatDateString(objDepRec.m_dtDateTo, False, "/"))
                            objPrintDoc.AddLine = objLine
                        Else
                            objLine = New cPrintDocLine
                            objLine.AddDepositTakenStatementItem("Party Date:", FormatDateString(objDepRec.m_dtDateFrom, False, "/"))
                            objPrintDoc.AddLine = objLine
                        End If


                    End If
                    If objDepRec.m_iNoInParty > 0 Then
                        objLine = New cPrintDocLine
                        objLine.AddDepositTakenStatementItem("No In Party:", CStr(objDepRec.m_iNoInParty))
                        objPrintDoc.AddLine = objLine
                    End If

                    If objDepRec.m_szInternalRef.Length > 0 Then
                        objLine = New cPrintDocLine
                        objLine.AddDepositTakenStatementItem("Internal Ref:", objDepRec.m_szInternalRef)
                        objPrintDoc.AddLine = objLine
                    End If

                    'CLAUSE TO PREVENT ZERO Deposit TAKEN PRINTS
                    If objDepRec.m_dTotalCredits <> 0.0 Then

                        objLine = New cPrintDocLine
                        objLine.AddDepositTakenStatementItem("Deposit Taken:", FormatVal(szCurrencySymbol, objDepRec.m_dTotalCredits))
                        objPrintDoc.AddLine = objLine

                    End If

                    objLine = New cPrintDocLine
                    ' The balance from field 14 is always printed for a printed deposit, showing
                    ' zero when the field was absent.
                    objLine.AddDepositTakenStatementItem("Deposit Balance:", FormatVal(szCurrencySymbol, dBalance))
                    objPrintDoc.AddLine = objLine

                    ' The configured deposit statement text lines are appended after each deposit
                    ' block, not once at the end.
                    AddPrinterTextLines(objPrintDoc, EposDatabase.cPrinterTextHead.eNumTextType.DepositStatementLines, True, 0.0, objCurrentClerk, String.Empty, String.Empty, objTrans, String.Empty, Nothing)

                    iNumPrinted += 1

                End If


            End If

        Next

        ' The closing dashes and blank line are added once, after the last deposit block.
        If iNumPrinted > 0 Then

            ''21
            objLine = New cPrintDocLine
            objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eFooters)
            objPrintDoc.AddLine = objLine
            objPrintDoc.AddBlankLine()

        End If

    End Sub
    ''' <summary>
    ''' For each line of the given type that is not error corrected and whose ApiStatus is Redeemed,
    ''' prints a self-contained dashed block with the opening and new stamp counts.
    ''' </summary>
    Public Shared Sub PrintEagleEyeStatement(ByVal objPrintDoc As cPrintDocument, _
                                             ByVal objTrans As EposDatabase.cTransaction, _
                                             ByVal szCurrencySymbol As String, _
                                             ByVal eLineType As EposDatabase.cTransItem.eLineTypes)

        Dim objLine As cPrintDocLine

        If objPrintDoc IsNot Nothing Then


            ' objTrans must not be Nothing, and the returned list is used directly.
            Dim colItems As ArrayList = objTrans.GetLineItemsNotCorrected(eLineType)

            If colItems.Count > 0 Then


                For Each objTransItem As EposDatabase.cTransItem In colItems
                    'lets hope there is only one PLU for Eagle Eye on a sale

                    If objTransItem.ApiStatus = EposDatabase.cTransItem.eApiStatus.Redeemed Then

                        ' Each redeemed line gets its own block with dashes at both ends, so two
                        ' redeemed lines print two complete blocks.
                        objLine = New cPrintDocLine()
                        objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eFooters)
                        objPrintDoc.AddLine = objLine

                        objPrintDoc.AddBlankLine()


                        objLine = New cPrintDocLine
                        objLine.AddCardPointsLine("Stamps", String.Empty, False, False, True)
                        objPrintDoc.AddLine = objLine


                        objLine = New cPrintDocLine
                        ' Which fields feed the two lines depends on the line type. For the
                        ' redeem-points type, the opening stamps come from OpeningBalance and the
                        ' new balance from CardBalance; for any other type, CardBalance is the
                        ' opening figure and CardPointsGained the new one.
                        If eLineType = EposDatabase.cTransItem.eLineTypes.EagleEyeRedeemPoints Then
                            objLine.AddCardPointsLine(EposDatabase.cUsrTxt.Txt("Opening Stamps") & ":", CStr(objTransItem.OpeningBalance), False, False, False)
                        Else
                            objLine.AddCardPointsLine(EposDatabase.cUsrTxt.Txt("Opening Stamps") & ":", CStr(objTransItem.CardBalance), False, False, False)

                        End If

                        objPrintDoc.AddLine = objLine

                        objLine = New cPrintDocLine
                        If eLineType = EposDatabase.cTransItem.eLineTypes.EagleEyeRedeemPoints Then
                            objLine.AddCardPointsLine(EposDatabase.cUsrTxt.Txt("New Stamp Balance") & ":", CStr(objTransItem.CardBalance), False, False, False)
                        Else
                            objLine.AddCardPointsLine(EposDatabase.cUsrTxt.Txt("New Stamp Balance") & ":", CStr(objTransItem.CardPointsGained), False, False, False)

                        End If
                        objPrintDoc.AddLine = objLine

                        objLine = New cPrintDocLine()
                        objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eFooters)
                        objPrintDoc.AddLine = objLine

                    End If

                Next

            End If

        End If

    End Sub

End Class
