' Builds printed receipt sections and standalone slips by adding formatted lines, in order, to a
' cPrintDocument. Two statement routines add a loyalty block to a receipt the caller already
' holds, using data stored on one special line item of the transaction. PrintNotUsedSchemeText
' reads the LoyaltyScheme table and adds each scheme's configured "not used" messages, with point
' counts filled in. PrintPLUNotes and PrintBreakInBreakOut build their own document, fill it and
' send it to the terminal's receipt printer. The routines share no state; each works only on the
' document and records passed to it.
Imports EposDatabase
Imports EposComms
Imports Newtonsoft

Partial Public Class cPrinting

    ''' <summary>
    ''' Adds a points statement for the transaction's Playtech_Statement line item: optional message
    ''' lines, a heading, then opening balance, points gained, points used and the new balance
    ''' between dashed lines. It does nothing when the caller turns printing off, passes no
    ''' document, or the transaction has no such line item.
    ''' </summary>
    Public Shared Sub PrintPlaytechStatement(ByVal objPrintDoc As cPrintDocument, ByVal objTrans As cTransaction, ByVal szCurrencySymbol As String, ByVal bPrintStatement As Boolean)
        Dim objPrintDocLine As cPrintDocLine
        Dim objTotalsRec As cTotals
        Dim objPLULine As cTransItem
        Dim dNewPoints As Double
        Dim dNewBalance As Double
        Dim objLineItem As cTransItem

        ' The flag lets the caller skip the statement; with no document there is nowhere to add
        ' lines.
        If bPrintStatement = False OrElse objPrintDoc Is Nothing = True Then Exit Sub

        objLineItem = objTrans.GetLineItem(cTransItem.eLineTypes.Playtech_Statement)
        If objLineItem Is Nothing = True Then Exit Sub

        objPrintDoc.AddBlankLine()

        objPLULine = objLineItem

        ' StringData1 can hold several footer messages joined by "~", each printed on its own line
        ' before the dashed block.
        If objPLULine.StringData1.Length > 0 Then
            Dim aMessages() As String
            ' For example "Thank you~~See you soon" splits into three parts, and the empty middle
            ' part is dropped by the check below.
            aMessages = objPLULine.StringData1.Split(CChar("~"))
            Dim szMessage As String
            For Each szMessage In aMessages
                ' Empty parts come from doubled, leading or trailing "~" and would otherwise print
                ' as blank lines.
                If szMessage Is Nothing = False AndAlso szMessage.Length > 0 Then
                    objPrintDocLine = New cPrintDocLine()
                    objPrintDocLine.AddLine(szMessage, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eFooters)
                    objPrintDoc.AddLine = objPrintDocLine
                End If
            Next
        End If

        objPrintDocLine = New cPrintDocLine()
        objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eFooters)
        objPrintDoc.AddLine = objPrintDocLine

        objPrintDocLine = New cPrintDocLine()
        ' The line item's Description serves as the statement heading and is printed bold.
        objPrintDocLine.AddLine(objPLULine.Description, cPrintDocLine.enumJustify.eLeft, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
        objPrintDoc.AddLine = objPrintDocLine

        objPrintDocLine = New cPrintDocLine()
        ' The opening balance line passes the item's stored loyalty balance and its TotalValue as
        ' the two values.
        objPrintDocLine.AddPointsLine(cUsrTxt.Txt("Opening Balance") & ":", szCurrencySymbol, CStr(objPLULine.NeonPlaytechLoyaltyBalance), CStr(objPLULine.TotalValue), False, False, False, True)
        objPrintDoc.AddLine = objPrintDocLine

        ' Tender taken with the External_Redeem media counts as points used. It is deducted from
        ' the spend that earns points and also from the balance.
        objTotalsRec = objTrans.getMediaTotal(cMediaRec.eNumMediaTypes.External_Redeem, False, True)

        ' Points are 2% of the sale total less redeemed value, truncated to two decimals. Example:
        ' sale 50.00, redeem 10.00 gives 40 * 0.02 = 0.8, times 100 = 80, truncated 80, divided by
        ' 100 = 0.80. A spend of 33.33 gives 0.6666, which becomes 66.66, then 66, then 0.66.
        dNewPoints = Math.Truncate(((CDbl(objTrans.SaleTotal(False, False))) - objTotalsRec.dValue) * 0.02 * 100) / 100
        ' New balance = opening + gained - used. Example: opening 20, gained 0.80, used 10 gives
        ' 10.80.
        dNewBalance = (objPLULine.NeonPlaytechLoyaltyBalance + dNewPoints) - objTotalsRec.dValue

        objPrintDocLine = New cPrintDocLine()
        ' Points lines pass the same figure as both values, unlike the opening balance line.
        objPrintDocLine.AddPointsLine(cUsrTxt.Txt("Points Gained") & ":", szCurrencySymbol, CStr(dNewPoints), CStr(dNewPoints), False, False, False, True)
        objPrintDoc.AddLine = objPrintDocLine

        objPrintDocLine = New cPrintDocLine()
        objPrintDocLine.AddPointsLine(cUsrTxt.Txt("Points Used") & ":", szCurrencySymbol, CStr(objTotalsRec.dValue), CStr(objTotalsRec.dValue), False, False, False, True)
        objPrintDoc.AddLine = objPrintDocLine

        objPrintDocLine = New cPrintDocLine()
        objPrintDocLine.AddPointsLine(cUsrTxt.Txt("Points Balance") & ":", szCurrencySymbol, CStr(dNewBalance), CStr(dNewBalance), False, False, False, True)
        objPrintDoc.AddLine = objPrintDocLine

        objPrintDocLine = New cPrintDocLine()
        objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eFooters)
        objPrintDoc.AddLine = objPrintDocLine
    End Sub

    ''' <summary>
    ''' Adds a statement for the transaction's Print_Message line item between dashed lines. It
    ''' prints the masked card number, the item description and, when the item's encoded data
    ''' decodes to totals, the transaction type, date and time, ID, number and any discount.
    ''' </summary>
    Public Shared Sub PrintLogicGroupStatement(ByVal objPrintDoc As cPrintDocument, ByVal objTrans As cTransaction, ByVal szCurrencySymbol As String, ByVal bPrintStatement As Boolean)
        Dim objPrintDocLine As cPrintDocLine
        Dim objPLULine As cTransItem
        Dim objLineItem As cTransItem
        Dim objOnSaleResult As cLogicGroupLoyalty.cOnSaleResult


        ' Same guard as the Playtech statement: printing off or no document means no output.
        If bPrintStatement = False OrElse objPrintDoc Is Nothing = True Then Exit Sub

        objLineItem = objTrans.GetLineItem(cTransItem.eLineTypes.Print_Message)
        If objLineItem Is Nothing = True Then Exit Sub

        objPrintDoc.AddBlankLine()

        objPrintDocLine = New cPrintDocLine()
        objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eFooters)
        objPrintDoc.AddLine = objPrintDocLine

        objPrintDocLine = New cPrintDocLine()
        ' Only the masked form of the card number used is printed.
        objPrintDocLine.AddLine(cUtilities.MaskCard(objLineItem.CardNoUsed), cPrintDocLine.enumJustify.eLeft, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
        objPrintDoc.AddLine = objPrintDocLine

        objPLULine = objLineItem
        objPrintDocLine = New cPrintDocLine()
        objPrintDocLine.AddLine(objPLULine.Description, cPrintDocLine.enumJustify.eLeft, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
        objPrintDoc.AddLine = objPrintDocLine

        ' StringData1 carries the encoded sale result, which DecodeString turns back into an
        ' object here.
        objOnSaleResult = New cLogicGroupLoyalty.cOnSaleResult()
        objOnSaleResult.DecodeString(objLineItem.StringData1)

        ' When decoding leaves no totals object, the statement holds only the card, the
        ' description and the two dashed lines.
        If objOnSaleResult.m_objTotals Is Nothing = False Then


            objPrintDocLine = New cPrintDocLine()
            objPrintDocLine.AddLine(objOnSaleResult.m_objTotals.TransactionType, cPrintDocLine.enumJustify.eLeft, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objPrintDocLine

            objPrintDocLine = New cPrintDocLine()
            objPrintDocLine.AddLine(objOnSaleResult.m_objTotals.TransactionDateTime, cPrintDocLine.enumJustify.eLeft, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objPrintDocLine

            objPrintDocLine = New cPrintDocLine()
            objPrintDocLine.AddLine("Trans ID: " & objOnSaleResult.m_objTotals.TransactionID, cPrintDocLine.enumJustify.eLeft, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objPrintDocLine

            objPrintDocLine = New cPrintDocLine()
            objPrintDocLine.AddLine("Trans No: " & objOnSaleResult.m_objTotals.TransactionNumber, cPrintDocLine.enumJustify.eLeft, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objPrintDocLine


            ' The discount line is left out when the discount amount is zero.
            If objOnSaleResult.m_objTotals.DiscountAmount <> 0 Then

                objPrintDocLine = New cPrintDocLine()
                objPrintDocLine.AddLine(cUsrTxt.Txt("Total Discounts:") & " " & cPrinting.FormatVal(szCurrencySymbol, objOnSaleResult.m_objTotals.DiscountAmount), cPrintDocLine.enumJustify.eLeft, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                objPrintDoc.AddLine = objPrintDocLine

            End If
        End If

        objPrintDocLine = New cPrintDocLine()
        objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eFooters)
        objPrintDoc.AddLine = objPrintDocLine

        objPrintDocLine = Nothing

    End Sub

    ''' <summary>
    ''' Walks every loyalty scheme in SchemeNo order and, for each barcode-reduction scheme with a
    ''' nonzero spend setting that the customer has not used, prints up to five configured messages.
    ''' The messages show points that could have been earned on this transaction. It returns the
    ''' number of schemes that printed at least one message, or 0 when the transaction or document
    ''' is missing.
    ''' </summary>
    Public Shared Function PrintNotUsedSchemeText(ByRef objPrintDoc As cPrintDocument, ByVal objTrans As cTransaction, ByVal objThisECR As cECRRec, ByVal szCurrencySymbol As String) As Integer
        'prints loyalty scheme details on the receipt if not used new style
        Dim oScheme As EposDatabase.cLoyaltyScheme
        Dim bLoyaltyPresent As Boolean
        Dim bNewCardNo As Boolean = False
        Dim iLinesAdded As Integer = 0


        ' Returning 0 tells the caller that nothing was added.
        If objTrans Is Nothing Then Return 0
        If objPrintDoc Is Nothing Then Return 0

        oScheme = New EposDatabase.cLoyaltyScheme


        With oScheme
            ' The terminal's business date, not the clock time, is the date used to decide which
            ' bonus offers apply.
            Dim tTransactionDate As Date = objThisECR.BusinessDate


            ' If the query fails to open, no scheme is printed, and the recordset is still closed
            ' after the block.
            If .Open("Select * From LoyaltyScheme ORDER BY SchemeNo", True) = True Then


                Do Until .EOF

                    Dim objLoyaltyClass As EposDatabase.cLoyaltyScheme.cLoyaltySchemeRec = New EposDatabase.cLoyaltyScheme.cLoyaltySchemeRec()
                    objLoyaltyClass.InitFromDataBase(oScheme)
                    ' Schemes with a zero spend setting are skipped entirely.
                    If objLoyaltyClass.m_dAmountSpent <> 0 Then
                        ' Because of this test, the scheme-type Select further down always takes
                        ' its eBarcodeReduction case on this path.
                        If objLoyaltyClass.m_eLoyaltySchemeType = cTransactionItems.cLoyaltyInfo.eNumSchemeType.eBarcodeReduction Then
                            Dim curBalance As Double

                            ' The qualifying balance is the spend that points are worked out from.
                            ' The scheme's add-points-on-redeem setting is passed so the
                            ' transaction can decide what counts.
                            curBalance = CDbl(objTrans.LoyaltyQualifyBalance(objLoyaltyClass.m_bAddPointsOnRedeem).m_dQualBalance)
                            bLoyaltyPresent = True
                            ' Flags1 is unpacked into the booleans below. Of these, only
                            ' bNewCardNo and bLoyaltyPresent are read afterwards.
                            Dim lFlags As Long = .LongValue("Flags1")
                            Dim bStandardPoints As Boolean = False
                            Dim bPositiveBalance As Boolean = False
                            Dim bRedeemedPresent As Boolean = False
                            Dim bNegativeBalance As Boolean = False
                            Dim bZeroBalance As Boolean = False
                            Dim bBonusPoints As Boolean = False
                            Dim bPositiveBalanceAfterDisc As Boolean = False
                            Dim bNegativeBalanceAfterDisc As Boolean = False
                            Dim bZeroBalanceAfterDisc As Boolean = False
                            Dim bPositiveBalanceAfterFactor As Boolean = False
                            Dim bNegativeBalanceAfterFactor As Boolean = False
                            Dim bZeroBalanceAfterFactor As Boolean = False
                            Dim bNegZero_as_Pos_AfterDisc As Boolean = False
                            Dim bNegZero_as_Pos_AfterFactor As Boolean = False
                            EposDatabase.cRecordset.ConvertDecimalToFlag(lFlags, bStandardPoints, bNewCardNo, bPositiveBalance, bLoyaltyPresent, bRedeemedPresent, bNegativeBalance, bZeroBalance, bBonusPoints, bPositiveBalanceAfterDisc, bNegativeBalanceAfterDisc, bZeroBalanceAfterDisc, bPositiveBalanceAfterFactor, bNegativeBalanceAfterFactor, bZeroBalanceAfterFactor, bNegZero_as_Pos_AfterDisc, bNegZero_as_Pos_AfterFactor)
                            ' The scheme is suppressed in two cases: the Flags1 decode reports a
                            ' new card number, or the last loyalty card on the transaction already
                            ' belongs to this scheme, so its details are printed elsewhere.
                            If bNewCardNo = False Then 'dont print anything if customer not in place
                                If bLoyaltyPresent Then
                                    Dim objLoyaltyCardTransItem As cTransactionItems.cLoyaltyInfo
                                    objLoyaltyCardTransItem = objTrans.GetLastLoyaltyCard()
                                    If objLoyaltyCardTransItem Is Nothing = False Then
                                        If objLoyaltyCardTransItem.m_lSchemeNo = .LongValue("SchemeNo") Then
                                            'ignore scheme if its already printed
                                            bLoyaltyPresent = False
                                        End If
                                    End If
                                End If
                            Else 'also dont print anything if theres a new customer in place
                                bLoyaltyPresent = False
                            End If

                            If bLoyaltyPresent = True Then


                                Dim bBarCodeReduction As Boolean = False
                                Dim lEarnedPoints As Long
                                Dim lBonusPoints As Long = 0
                                Dim lTotalPoints As Long


                                ' Base points come from the qualifying balance, using the scheme's
                                ' spend, award and per-transaction cap settings.
                                lEarnedPoints = EposDatabase.cLoyaltyScheme.CalcPoints(curBalance, objLoyaltyClass.m_dAmountSpent, objLoyaltyClass.m_dAwardPoints, objLoyaltyClass.m_iMaxPointsPerTrans, objLoyaltyClass.m_bPointsCalcOnFraction)

                                Select Case objLoyaltyClass.m_eLoyaltySchemeType
                                    Case cTransactionItems.cLoyaltyInfo.eNumSchemeType.eBarcodeReduction
                                        bBarCodeReduction = True
                                    Case cTransactionItems.cLoyaltyInfo.eNumSchemeType.eMultiStampSchemeType
                                        bBarCodeReduction = True

                                End Select
                                Dim aBonusList As EposDatabase.cLoyaltyBonusOffer.cLoyaltyBonusRewardRec() = Nothing
                                Dim objEposLoyaltyBonusOffers As EposDatabase.cLoyaltyBonusOffer = Nothing
                                If bBarCodeReduction = True Then
                                    objEposLoyaltyBonusOffers = New EposDatabase.cLoyaltyBonusOffer()
                                    ' Bonus offers for this scheme are worked out against the
                                    ' whole transaction, the scheme's redemption value, the
                                    ' qualifying balance and the business date.
                                    aBonusList = objEposLoyaltyBonusOffers.CalcBonusOffers(objTrans, objLoyaltyClass.m_lSchemeNo, objLoyaltyClass.m_dRedValue, curBalance, tTransactionDate)
                                    If aBonusList Is Nothing = False Then
                                        Dim objBonusReward As EposDatabase.cLoyaltyBonusOffer.cLoyaltyBonusRewardRec
                                        Dim lRewardPoints As Integer = 0
                                        For Each objBonusReward In aBonusList
                                            If objBonusReward Is Nothing = False Then
                                                'in this case we accumulate an amount for each item
                                                lRewardPoints = 0
                                                ' Each reward needs a basket count above zero.
                                                ' Basket_Only scales the base points;
                                                ' Combine_Scheme_With_Basket recalculates points on
                                                ' the offer's own cash value before scaling;
                                                ' Item_Only scales the item quantity. Example: base
                                                ' 40 with factor 0.5 gives 20; quantity 3 with
                                                ' factor 2 gives 6. CInt rounds halves to even, so
                                                ' 2.5 becomes 2 and 3.5 becomes 4.
                                                Select Case objBonusReward.m_eType
                                                    Case EposDatabase.cLoyaltyBonusOffer.cLoyaltyBonusOfferRec.eNumBonusType.Basket_Only
                                                        If objBonusReward.m_lBasketCount > 0 Then
                                                            lRewardPoints = CInt(lEarnedPoints * objBonusReward.m_dRewardFactor)
                                                        End If
                                                    Case EposDatabase.cLoyaltyBonusOffer.cLoyaltyBonusOfferRec.eNumBonusType.Combine_Scheme_With_Basket
                                                        If objBonusReward.m_lBasketCount > 0 Then
                                                            Dim lBonusEarnedPoints As Long = EposDatabase.cLoyaltyScheme.CalcPoints(objBonusReward.m_dBaseCashValue, objLoyaltyClass.m_dAmountSpent, objLoyaltyClass.m_dAwardPoints, objLoyaltyClass.m_iMaxPointsPerTrans, objLoyaltyClass.m_bPointsCalcOnFraction)
                                                            lRewardPoints = CInt(lBonusEarnedPoints * objBonusReward.m_dRewardFactor)
                                                        End If
                                                    Case EposDatabase.cLoyaltyBonusOffer.cLoyaltyBonusOfferRec.eNumBonusType.Item_Only
                                                        If objBonusReward.m_lBasketCount > 0 Then
                                                            lRewardPoints = CInt(objBonusReward.m_lTransItemQty * objBonusReward.m_dRewardFactor)
                                                        End If
                                                End Select

                                                ' Rewards of unknown type, or with a zero basket
                                                ' count, leave lRewardPoints at 0 and add nothing.
                                                If lRewardPoints <> 0 Then
                                                    lBonusPoints = lBonusPoints + lRewardPoints

                                                End If


                                            End If
                                        Next
                                    End If
                                End If

                                ' Total = base points + all bonus rewards. Example: 40 base and 20
                                ' bonus gives 60.
                                lTotalPoints = lEarnedPoints + lBonusPoints
                                Dim bMessageEmpty As Boolean
                                Dim iLoyaltyMessageNumber As Integer
                                Dim szMessage As String
                                Dim objLine As cPrintDocLine

                                ' Reset for each scheme, so each scheme that prints gets one blank
                                ' line before its first message.
                                bMessageEmpty = True

                                ' The scheme record has five message columns,
                                ' SchemeNotUsedMessage1 to SchemeNotUsedMessage5. Empty ones are
                                ' skipped.
                                For iLoyaltyMessageNumber = 1 To 5

                                    szMessage = .StringValue("SchemeNotUsedMessage" & iLoyaltyMessageNumber)
                                    If szMessage.Length > 0 Then
                                        If bMessageEmpty = True Then
                                            ' Only this separator line is counted, so the return
                                            ' value counts schemes, not lines. Two schemes with
                                            ' three messages each return 2.
                                            iLinesAdded = iLinesAdded + 1
                                            objLine = New cPrintDocLine()
                                            objLine.BlankLine()
                                            objPrintDoc.AddLine = objLine
                                            bMessageEmpty = False
                                        End If
                                        ' None of the placeholders is contained in another, so the
                                        ' replacement order does not matter. Example: "Earn
                                        ' %POINTS% (%BONUSPOINTS% bonus)" with 40 base and 20
                                        ' bonus becomes "Earn 60 (20 bonus)".
                                        szMessage = szMessage.Replace("%POINTS%", lTotalPoints.ToString)
                                        szMessage = szMessage.Replace("%POINTSONLY%", lEarnedPoints.ToString)
                                        szMessage = szMessage.Replace("%BONUSPOINTS%", lBonusPoints.ToString)
                                        ' %SPEND% shows the qualifying balance formatted with the
                                        ' currency symbol passed in.
                                        szMessage = szMessage.Replace("%SPEND%", cPrinting.FormatVal(szCurrencySymbol, curBalance))
                                        objLine = New cPrintDocLine()
                                        objLine.AddLoyaltyMessageLine(szMessage, cPrintDocLine.enumJustify.eCentre, False, False, False)
                                        objPrintDoc.AddLine = objLine
                                    End If
                                Next iLoyaltyMessageNumber


                            End If
                        End If
                    End If
                    ' Advances on every pass, including skipped schemes; without this the loop
                    ' would never reach EOF.
                    .MoveNext()
                Loop

            End If

            ' The close runs whether or not the open succeeded.
            .Close()

        End With
        Return iLinesAdded
    End Function


    ''' <summary>
    ''' Prints the contents of a ReportView grid on the terminal's receipt printer. It prints
    ''' nothing unless the terminal has a receipt printer number above zero, that printer is in the
    ''' cache and a configuration is found for its model. The output order is: optional header text,
    ''' optional logo with header and advert text, grid headings, grid detail lines, optional footer
    ''' text, the standard footer line, then Print.
    ''' </summary>
    Public Shared Sub PrintPLUNotes(ByRef objCurrentClerk As cClerkRec, ByVal bPrintHeaders As Boolean, ByRef ReportView1 As CustomControl.ReportView, ByVal objThisECR As cECRRec, ByVal eHeaderTextType As cPrinterTextHead.eNumTextType, ByVal eFooterTextType As cPrinterTextHead.eNumTextType)
        Dim objPrintDoc As cPrintDocument
        Dim objPrinters As cPrinters = New cPrinters
        Dim iCurPrinterRecord As cPrintersRec
        Dim iPrinterConfigRecord As cPrinterConfig
        Dim iColumnCount As Integer
        Dim iLineCount As Integer
        ' The currency symbol for the document comes from the global currency settings.
        Dim objGlobalCurrencySettings As EposDatabase.cGlobalSettings.cCurrencySettings = New EposDatabase.cGlobalSettings().GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.Currency_Settings)
        Dim aColumns() As CustomControl.ReportViewColData
        Dim objPrintDocLine As cPrintDocLine

        If objThisECR.ReceiptPrinter > 0 Then
            iCurPrinterRecord = objPrinters.FindCache(objThisECR.ReceiptPrinter)
            If iCurPrinterRecord Is Nothing = False Then
                objPrintDoc = New cPrintDocument()
                objPrintDoc.CurrencyChar = objGlobalCurrencySettings.CurrencySymbol
                objPrintDoc.PrinterNo = iCurPrinterRecord.m_lPrinterNo
                ' The configuration supplies MaxWidth, which is used below to fit detail columns
                ' to the paper.
                iPrinterConfigRecord = objPrintDoc.FindConfig(iCurPrinterRecord.m_eModelNo, iCurPrinterRecord)
                If iPrinterConfigRecord Is Nothing = False Then
                    ' eNone means no extra header text block is wanted.
                    If eHeaderTextType <> cPrinterTextHead.eNumTextType.eNone Then
                        AddPrinterTextLines(objPrintDoc, eHeaderTextType, True, 0, objCurrentClerk, String.Empty, String.Empty, Nothing, String.Empty, Nothing)
                    End If


                    If bPrintHeaders = True Then
                        objPrintDoc.SendLogo = True
                        PrintHeaderText(objPrintDoc, ePrintType.eReceipt, objThisECR, objCurrentClerk, False)
                        PrintAdvertText(objPrintDoc, ePrintType.eReceipt, objCurrentClerk, False)
                    End If
                    ' Report lines are numbered from 1. Only the first column of each heading line
                    ' is printed.
                    For iLineCount = 1 To ReportView1.HeadingLines
                        aColumns = ReportView1.GetHeadings(iLineCount)
                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddReportHeading(aColumns(0).Text)
                        objPrintDoc.AddLine = objPrintDocLine
                    Next
                    objPrintDoc.AddBlankLine()
                    For iLineCount = 1 To ReportView1.DetailLines
                        aColumns = ReportView1.GetDetails(iLineCount)
                        Select Case ReportView1.GetLineType(iLineCount).PrinterLineType
                            ' Cancelled lines and total lines match this empty case, so they are
                            ' left off the printout.
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.eprinterCancelledLine, CustomControl.ReportViewLine.enumPrinterLineTypes.eprinterTotalLine
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.eprinterBlankLine
                                objPrintDoc.AddBlankLine()
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.eprinterHeading
                                objPrintDocLine = New cPrintDocLine
                                ' Heading rows inside the detail area are centred and keep the
                                ' first column's bold setting.
                                objPrintDocLine.AddLine(aColumns(0).Text, cPrintDocLine.enumJustify.eCentre, False, False, aColumns(0).CollInfo.FontBold, False, False, cPrintDocLine.eTemplateLineType.eNone)
                                objPrintDoc.AddLine = objPrintDocLine
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.eprinterDetailsLine
                                Dim iTotalColWidth As Integer = 0
                                Dim iColLineNumber As Integer = 0
                                Dim szExtractText As String
                                Dim iColSize As Integer
                                Dim bContainsBold As Boolean = False
                                Dim iNormalFontSize As Integer = 12
                                Dim bChangeFontSize As Boolean = False
                                Dim objPrintLine As cPrintDocLine
                                Dim szStringToPrint As String
                                ' The whole line prints bold if any column is bold, and in the
                                ' larger font if any column's font is bigger than 12.
                                For iColumnCount = 0 To aColumns.Length - 1
                                    iTotalColWidth = iTotalColWidth + aColumns(iColumnCount).CollInfo.Width
                                    If aColumns(iColumnCount).CollInfo.FontBold = True Then bContainsBold = True
                                    If aColumns(iColumnCount).CollInfo.Font.Size > iNormalFontSize Then bChangeFontSize = True
                                Next

                                If iPrinterConfigRecord.MaxWidth > 0 Then
                                    ' Column widths are shrunk by the factor total width /
                                    ' MaxWidth. Example: widths 60 and 20 total 80; with MaxWidth
                                    ' 40 the factor is 2, so the columns print 30 and 10
                                    ' characters wide.
                                    iColLineNumber = CInt(cUtilities.RoundDown(iTotalColWidth / iPrinterConfigRecord.MaxWidth, 0))
                                Else
                                    iColLineNumber = 1
                                End If
                                ' When the total width is below MaxWidth the factor can come out
                                ' as 0. Forcing 1 keeps widths unchanged and keeps the divisor
                                ' below nonzero.
                                If iColLineNumber = 0 Then iColLineNumber = 1

                                szStringToPrint = String.Empty
                                For iColumnCount = 0 To aColumns.Length - 1
                                    iColSize = CInt(cUtilities.RoundDown(aColumns(iColumnCount).CollInfo.Width / iColLineNumber, 0))
                                    szExtractText = aColumns(iColumnCount).Text
                                    ' Each column is cut or right-padded to exactly its width so
                                    ' that columns line up across lines. Mid counts from 1.
                                    If szExtractText.Length > iColSize Then
                                        szExtractText = Mid(szExtractText, 1, iColSize)
                                    Else
                                        szExtractText = szExtractText.PadRight(iColSize)
                                    End If
                                    szStringToPrint = szStringToPrint & szExtractText
                                Next
                                objPrintLine = New cPrintDocLine()
                                objPrintLine.AddLine(szStringToPrint, cPrintDocLine.enumJustify.eLeft, False, bChangeFontSize, bContainsBold, False, False, cPrintDocLine.eTemplateLineType.eNone)
                                objPrintDoc.AddLine = objPrintLine

                        End Select
                    Next

                    ' Footer text is tied to the same flag as the header and logo.
                    If bPrintHeaders = True Then
                        PrintFooterText(objPrintDoc, ePrintType.eReceipt, 0, objCurrentClerk, False)
                    End If
                    If eFooterTextType <> cPrinterTextHead.eNumTextType.eNone Then
                        AddPrinterTextLines(objPrintDoc, eFooterTextType, True, 0, objCurrentClerk, String.Empty, String.Empty, Nothing, String.Empty, Nothing)
                    End If

                    objPrintDoc.AddBlankLine()
                    ' The footer line is tagged "NI" to identify this kind of printout.
                    objPrintDoc.AddFooterLine(objCurrentClerk, objThisECR, "NI")

                    objPrintDoc.Print(gblOptions.szAppPath, objThisECR)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Prints a time and attendance slip for a break start or end. It shows the clerk and till
    ''' header, the employee ID and name, the break times, and a total for a break end, followed by
    ''' a signature line. It does nothing when the result or the terminal is missing, no receipt
    ''' printer is set, or there is no clerk.
    ''' </summary>
    Public Shared Sub PrintBreakInBreakOut(ByVal objClerk As cClerkRec, ByVal objRec As SoapApis.EposDataImport.cTaBreakInOutResult, ByVal objThisECR As cECRRec)
        Dim objPrintDoc As cPrintDocument
        Dim objPrintDocLine As cPrintDocLine
        Dim objReasonCode As EposDatabase.cReasonCodesRec
        Dim objReasonCodes As EposDatabase.cReasonCodes
        Dim dtBreakStart As Date
        Dim dtBreakEnd As Date

        If objRec Is Nothing = True OrElse objThisECR Is Nothing = True Then Exit Sub
        If objThisECR.ReceiptPrinter <= 0 Then Exit Sub
        If objClerk Is Nothing = True Then Exit Sub

        objPrintDoc = New cPrintDocument
        objReasonCodes = New cReasonCodes

        objPrintDoc.DocDesc = "Time Attendance"
        objPrintDoc.PrinterNo = objThisECR.ReceiptPrinter
        ' Two copies are requested, and OnlyPrintCopyNo is set to 2.
        objPrintDoc.NoOfCopies = 2
        objPrintDoc.OnlyPrintCopyNo = CInt(2)
        PrintHeaderText(objPrintDoc, ePrintType.eReceipt, objThisECR, objClerk, False)
        cPrinting.AddClerkTillHeader(objPrintDoc, objClerk, Nothing, objThisECR, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.Money_Printed_Zeros), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.Money_Print_Delimiters))
        objPrintDoc.AddBlankLine()

        objPrintDocLine = New cPrintDocLine
        objPrintDocLine.AddLine(cUsrTxt.Txt("Time And Attendance"), cPrintDocLine.enumJustify.eCentre, False, True, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
        objPrintDoc.AddLine = objPrintDocLine
        objPrintDoc.AddBlankLine()

        objPrintDoc.SendLogo = False

        ' The employee ID and name lines appear only when the result carries them.
        If objRec.m_szEmployeeID.Length > 0 Then
            objPrintDocLine = New cPrintDocLine
            objPrintDocLine.AddLine(objRec.m_szEmployeeID, cPrintDocLine.enumJustify.eLeft, False, True, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objPrintDocLine
        End If

        If objRec.m_szEmployeeName.Length > 0 Then
            objPrintDocLine = New cPrintDocLine
            objPrintDocLine.AddLine(objRec.m_szEmployeeName, cPrintDocLine.enumJustify.eLeft, False, True, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
            objPrintDoc.AddLine = objPrintDocLine
        End If

        ' Break_In prints only the start time. Break_Out prints the start time, end time and total
        ' break length. Any other mode adds no break details.
        Select Case objRec.m_eMode
            Case SoapApis.EposDataImport.eBreakInBreakOutMode.Break_In

                objPrintDocLine = New cPrintDocLine
                objPrintDocLine.AddLine(objClerk.Description & " " & cUsrTxt.Txt("Break On"), cPrintDocLine.enumJustify.eLeft, False, True, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                objPrintDoc.AddLine = objPrintDocLine
                ' The job line is printed only for a positive job code that is found among the
                ' cached job reason codes.
                If objRec.m_lJobCode > 0 Then
                    objReasonCode = objReasonCodes.FindCache(cReasonCodes.eReasonCodes.eJobs, objRec.m_lJobCode)
                    If objReasonCode Is Nothing = False Then
                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddLine(cUsrTxt.Txt("Job") & ": " & objReasonCode.Description, cPrintDocLine.enumJustify.eLeft, False, True, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                        objPrintDoc.AddLine = objPrintDocLine
                    End If
                End If

                objPrintDocLine = New cPrintDocLine
                ' The printed times are formatted straight from the separate day, month, year,
                ' hour, minute and second fields, not from a Date value.
                objPrintDocLine.AddLine(cUsrTxt.Txt("Break On") & ": " & cUtilities.FormatDateTime(objRec.m_iBreakInDay, objRec.m_iBreakInMonth, objRec.m_iBreakInYear, objRec.m_iBreakInHour, objRec.m_iBreakInMin, objRec.m_iBreakInSec), cPrintDocLine.enumJustify.eLeft, False, True, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                objPrintDoc.AddLine = objPrintDocLine
            Case SoapApis.EposDataImport.eBreakInBreakOutMode.Break_Out

                objPrintDocLine = New cPrintDocLine
                objPrintDocLine.AddLine(objClerk.Description & " " & cUsrTxt.Txt("Break Off"), cPrintDocLine.enumJustify.eLeft, False, True, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                objPrintDoc.AddLine = objPrintDocLine

                If objRec.m_lJobCode > 0 Then
                    objReasonCode = objReasonCodes.FindCache(cReasonCodes.eReasonCodes.eJobs, objRec.m_lJobCode)
                    If objReasonCode Is Nothing = False Then
                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddLine(cUsrTxt.Txt("Job") & ": " & objReasonCode.Description, cPrintDocLine.enumJustify.eLeft, False, True, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                        objPrintDoc.AddLine = objPrintDocLine
                    End If
                End If

                objPrintDocLine = New cPrintDocLine
                objPrintDocLine.AddLine(cUsrTxt.Txt("Break  On") & ": " & cUtilities.FormatDateTime(objRec.m_iBreakInDay, objRec.m_iBreakInMonth, objRec.m_iBreakInYear, objRec.m_iBreakInHour, objRec.m_iBreakInMin, objRec.m_iBreakInSec), cPrintDocLine.enumJustify.eLeft, False, True, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                objPrintDoc.AddLine = objPrintDocLine


                objPrintDocLine = New cPrintDocLine
                objPrintDocLine.AddLine(cUsrTxt.Txt("Break Off") & ": " & cUtilities.FormatDateTime(objRec.m_iBreakOutDay, objRec.m_iBreakOutMonth, objRec.m_iBreakOutYear, objRec.m_iBreakOutHour, objRec.m_iBreakOutMin, objRec.m_iBreakOutSec), cPrintDocLine.enumJustify.eLeft, False, True, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                objPrintDoc.AddLine = objPrintDocLine

                ' If the fields do not form a valid date, the exception is swallowed and the
                ' variable keeps the default Date value, which then goes into the total-break
                ' calculation.
                Try
                    dtBreakStart = New Date(objRec.m_iBreakInYear, objRec.m_iBreakInMonth, objRec.m_iBreakInDay, objRec.m_iBreakInHour, objRec.m_iBreakInMin, objRec.m_iBreakInSec)
                Catch ex As Exception

                End Try

                Try
                    dtBreakEnd = New Date(objRec.m_iBreakOutYear, objRec.m_iBreakOutMonth, objRec.m_iBreakOutDay, objRec.m_iBreakOutHour, objRec.m_iBreakOutMin, objRec.m_iBreakOutSec)
                Catch ex As Exception

                End Try

                objPrintDocLine = New cPrintDocLine
                ' The total break is the period from the start Date to the end Date built above.
                objPrintDocLine.AddLine(cUsrTxt.Txt("Total Break") & ": " & cUtilities.FormatTimePeriod(dtBreakStart, dtBreakEnd), cPrintDocLine.enumJustify.eLeft, False, True, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                objPrintDoc.AddLine = objPrintDocLine
        End Select

        objPrintDoc.AddBlankLine()
        objPrintDoc.AddBlankLine()

        objPrintDocLine = New cPrintDocLine
        objPrintDocLine.AddSignatureLine()
        objPrintDoc.AddLine = objPrintDocLine

        objPrintDoc.AddBlankLine()
        objPrintDoc.AddBlankLine()

        objPrintDoc.AddFooterLine(objClerk, objThisECR, "TA")
        ' The document is handed to PrintOnThread, unlike PrintPLUNotes, which calls Print.
        If objPrintDoc.Lines > 0 Then objPrintDoc.PrintOnThread(gblOptions.szAppPath, objThisECR)

    End Sub

End Class
