Imports EposDatabase

Partial Public Class cPrinting


#Region "Stamps Card"

    ''' <summary>
    ''' Print a transactions totals for gained and used of the stamp cards which the customer purchased.
    ''' </summary>
    ''' <param name="objPrintDoc">this can be the doc if already printing something or left nothing if not</param>
    ''' <param name="objLoyaltyInfo">The loyaltyinfo required to show the current balances</param>
    ''' <param name="bPrintStatement">Wether to print balances or just the message.</param>
    ''' <param name="iReceiptPrinterNo">If the doc is to be printed then the printer number must be given.</param>
    ''' <param name="objTrans">This transaction can be nothing in some scenarios, but required for printing stamp cards balances.</param>
    ''' <param name="objCurrentClerk">Current clerk is required for the footer line print</param>
    ''' <param name="objThisEcr">This till is required by the print footer line</param>
    ''' <remarks>Can be used in printing the gained and used cards if required in the reversal method</remarks>
    Public Shared Sub PrintLoyaltyStatement(ByRef objPrintDoc As cPrintDocument, ByVal objLoyaltyInfo As cTransactionItems.cLoyaltyInfo, ByVal bPrintStatement As Boolean, ByVal iReceiptPrinterNo As Integer, ByVal objTrans As cTransaction, ByRef objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec)
        Dim objPrintDocLine As cPrintDocLine
        Dim bLoaded As Boolean = False
        Dim bFirstTime As Boolean = True
        Dim iLineCount As Integer = 0

        Dim objGlobal As New cGlobalSettings
        ' The currency symbol read here is used for the new document and for every money line
        ' below.
        Dim objCurrencySettings As cGlobalSettings.cCurrencySettings = CType(objGlobal.GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrency), cGlobalSettings.cCurrencySettings)

        ' Without loyalty info nothing prints, not even the sign-up or activation lines.
        If objLoyaltyInfo Is Nothing Then Exit Sub
        If objPrintDoc Is Nothing Then
            ' With no document and no printer number there is nowhere to print, so the method
            ' leaves before adding anything.
            If iReceiptPrinterNo < 1 Then Exit Sub 'Not printing at this stage then the doc will be sent in off something else
            objPrintDoc = New cPrintDocument
            objPrintDoc.DocDesc = "Loyalty Statement"
            objPrintDoc.PrinterNo = iReceiptPrinterNo
            objPrintDoc.CurrencyChar = objCurrencySettings.CurrencySymbol
            ' Only a document created here is footered and printed at the end. A document
            ' passed in is only added to, and the caller prints it. Because the parameter is
            ' ByRef, the new document also goes back to the caller.
            bLoaded = True
            'Print blank line and dashes to start the statement
            If bPrintStatement Then
                objPrintDocLine = New cPrintDocLine
                objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eFooters)
                objPrintDoc.AddLine = objPrintDocLine
                iLineCount += 1
            End If
            ' The statement header appears only on a document this method created, and only
            ' for a scheme other than eNone. A passed-in document gets no header.
            If bPrintStatement AndAlso objLoyaltyInfo.m_eLoyaltySchemeType <> cTransactionItems.cLoyaltyInfo.eNumSchemeType.eNone Then
                'Already had line, so just print statement for line
                objPrintDocLine = New cPrintDocLine
                objPrintDocLine.AddLine("Statement For", cPrintDocLine.enumJustify.eLeft, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                objPrintDoc.AddLine = objPrintDocLine
                iLineCount += 1
                '1st Line name
                If objLoyaltyInfo.Name.Length > 0 Then
                    objPrintDocLine = New cPrintDocLine
                    objPrintDocLine.AddLine(objLoyaltyInfo.Name, cPrintDocLine.enumJustify.eLeft, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                    objPrintDoc.AddLine = objPrintDocLine
                    iLineCount += 1
                End If
                '2nd Line is the Card plus Mag Card Checks
                objPrintDocLine = New cPrintDocLine
                ' The card number is masked on the header line.
                objPrintDocLine.AddLine("CARD: " & cUtilities.MaskCard(objLoyaltyInfo.CardNo), cPrintDocLine.enumJustify.eLeft, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                objPrintDoc.AddLine = objPrintDocLine
                iLineCount += 1
                ' This blank line is not counted in iLineCount.
                objPrintDoc.AddBlankLine()
            End If
        End If

        ' Everything up to the sign-up section prints only when bPrintStatement is set. That
        ' covers stamp totals, Givex details, balances and messages.
        If bPrintStatement Then 'only print the Old stamp card totals if we are printing the statement
            Dim bPrintPointTotals As Boolean
            Dim szLoyaltyDesc As String

            'Print in the statement for stamp card totals
            If bPrintStatement AndAlso objTrans IsNot Nothing Then
                Dim colTotals As New Hashtable
                Dim objTotal As cStampTotals
                Dim colGained As ArrayList = objTrans.GetLineItems(cTransItem.eLineTypes.eLoyStampGained)
                If colGained IsNot Nothing Then
                    For Each objTItem As cTransItem In colGained
                        ' Error-corrected lines are left out of the gained totals.
                        If objTItem.ErrorCorrected = False Then
                            ' Totals are keyed by Offset, so several gained or used lines for
                            ' the same stamp card merge into one entry. The opening balance
                            ' comes from the first gained line seen for that card, or from its
                            ' first used line when the card has no gained line.
                            If colTotals.ContainsKey(objTItem.Offset) Then
                                objTotal = CType(colTotals.Item(objTItem.Offset), cStampTotals)
                            Else
                                objTotal = New cStampTotals
                                objTotal.m_lStampOffset = objTItem.Offset
                                objTotal.m_lOpening = CLng(objTItem.OpeningBalance)
                                colTotals.Add(objTItem.Offset, objTotal)
                            End If
                            objTotal.m_lGained += objTItem.Quantity
                        End If
                    Next
                End If
                Dim colUsed As ArrayList = objTrans.GetLineItems(cTransItem.eLineTypes.eLoyStampUsed)
                If colUsed IsNot Nothing Then
                    For Each objTItem As cTransItem In colUsed
                        ' Error-corrected lines are left out of the used totals too.
                        If objTItem.ErrorCorrected = False Then
                            If colTotals.ContainsKey(objTItem.Offset) Then
                                objTotal = CType(colTotals.Item(objTItem.Offset), cStampTotals)
                            Else
                                objTotal = New cStampTotals
                                objTotal.m_lStampOffset = objTItem.Offset
                                objTotal.m_lOpening = CLng(objTItem.OpeningBalance)
                                colTotals.Add(objTItem.Offset, objTotal)
                            End If
                            objTotal.m_lUsed += objTItem.Quantity
                        End If
                    Next
                End If

                ' The stamp section is framed by dashes only when at least one stamp card had
                ' a non-corrected gained or used line.
                If colTotals.Count > 0 Then
                    objPrintDocLine = New cPrintDocLine
                    objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eFooters)
                    objPrintDoc.AddLine = objPrintDocLine

                    Dim objStamp As New cLoyaltyStampCardHeader
                    ' A Hashtable does not keep insertion order, so stamp cards may print in
                    ' any order.
                    For Each objTotalEntry As DictionaryEntry In colTotals
                        objTotal = CType(objTotalEntry.Value, cStampTotals)
                        Dim objCacheRec As cLoyaltyStampCardHeaderRec = objStamp.FindCache(objTotal.m_lStampOffset)
                        Dim szStampDescription As String
                        Dim szDescription As String
                        If objCacheRec IsNot Nothing Then
                            szStampDescription = objCacheRec.StampDescription
                            szDescription = objCacheRec.Description
                        Else
                            ' With no cached header the label falls back to "Stamp", giving
                            ' lines such as "Stamps Opening:5", and no description line is
                            ' printed.
                            szStampDescription = "Stamp"
                            szDescription = String.Empty
                        End If
                        If szDescription.Length > 0 Then
                            objPrintDocLine = New cPrintDocLine
                            objPrintDocLine.AddLine(szDescription, cPrintDocLine.enumJustify.eLeft, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                            objPrintDoc.AddLine = objPrintDocLine
                        End If

                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddLine(szStampDescription & "s Opening:" & CStr(objTotal.m_lOpening), cPrintDocLine.enumJustify.eLeft, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                        objPrintDoc.AddLine = objPrintDocLine

                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddLine(szStampDescription & "s Gained:" & CStr(objTotal.m_lGained), cPrintDocLine.enumJustify.eLeft, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                        objPrintDoc.AddLine = objPrintDocLine

                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddLine(szStampDescription & "s Used:" & CStr(objTotal.m_lUsed), cPrintDocLine.enumJustify.eLeft, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
                        objPrintDoc.AddLine = objPrintDocLine

                    Next

                    objPrintDocLine = New cPrintDocLine
                    objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eFooters)
                    objPrintDoc.AddLine = objPrintDocLine
                End If
            End If

            'print in Givex TENDR Balance
            If objTrans IsNot Nothing Then
                Dim colItems As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.eLoyGivexTenderBalance)
                If colItems.Count > 0 Then
                    Dim objInterfaces As New cInterfaces
                    Dim szGivexLoyaltyDesc As String = String.Empty
                    Dim objGivex As cInterfaces.cGivexInterface = CType(objInterfaces.GetInterFace(cInterfaces.eInterfaceType.eGivex), cInterfaces.cGivexInterface)
                    ' Without a configured Givex loyalty description, the card line shows only
                    ' the masked card number.
                    If objGivex IsNot Nothing AndAlso objGivex.LoyaltyDescription.Length > 0 Then szGivexLoyaltyDesc = objGivex.LoyaltyDescription

                    For Each objTItem As cTransItem In colItems
                        ' A Givex block prints only when both GivexReplyData and
                        ' GivexAddPointsReplyString are non-empty. A line with reply data but
                        ' no add-points reply prints nothing.
                        If objTItem.GivexReplyData.Length > 0 Then
                            Dim objGivexReply As cGivexComms.cIssuePointsRequest = Nothing

                            Dim objGivexComms As New cGivexComms
                            If objTItem.GivexAddPointsReplyString.Length > 0 Then
                                objGivexReply = CType(objGivexComms.DecodeClass(objTItem.GivexAddPointsReplyString), cGivexComms.cIssuePointsRequest)
                                ' The decoded reply's card number is replaced with the card
                                ' used on this line.
                                objGivexReply.CardNo = objTItem.CardNoUsed
                            End If
                            If objGivexReply IsNot Nothing Then
                                objPrintDoc.AddBlankLine()

                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eFooters)
                                objPrintDoc.AddLine = objPrintDocLine
                                iLineCount += 1

                                If szGivexLoyaltyDesc.Length > 0 Then
                                    objPrintDocLine = New cPrintDocLine
                                    objPrintDocLine.AddLine(szGivexLoyaltyDesc & " " & cUtilities.MaskCard(objTItem.CardNoUsed), cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
                                    objPrintDoc.AddLine = objPrintDocLine
                                    iLineCount += 1
                                Else
                                    objPrintDocLine = New cPrintDocLine
                                    objPrintDocLine.AddLine(cUtilities.MaskCard(objTItem.CardNoUsed), cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
                                    objPrintDoc.AddLine = objPrintDocLine
                                    iLineCount += 1
                                End If

                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddLine("Txn Type: " & objGivexReply.TypeDescription, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eItems)
                                objPrintDoc.AddLine = objPrintDocLine
                                iLineCount += 1
                                objPrintDoc.AddBlankLine()

                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddLine("Trans No: " & objGivexReply.TransCode, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eItems)
                                objPrintDoc.AddLine = objPrintDocLine
                                iLineCount += 1

                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddLine("Sequence: " & objGivexReply.GivexTransactionReference, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eItems)
                                objPrintDoc.AddLine = objPrintDocLine
                                iLineCount += 1
                                objPrintDoc.AddBlankLine()

                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddLine("Expiry: " & objTItem.GivexExpireDate, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eItems)
                                objPrintDoc.AddLine = objPrintDocLine
                                iLineCount += 1
                                objPrintDoc.AddBlankLine()

                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddLine(objGivexReply.AmountDescription & " Issued: " & CStr(objGivexReply.PointsAdded), cPrintDocLine.enumJustify.eCentre, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eItems)
                                objPrintDoc.AddLine = objPrintDocLine
                                iLineCount += 1

                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddLine(objGivexReply.AmountDescription & " Balance: " & CStr(objGivexReply.PointsBalance), cPrintDocLine.enumJustify.eCentre, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eItems)
                                objPrintDoc.AddLine = objPrintDocLine
                                iLineCount += 1
                                objPrintDoc.AddBlankLine()

                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddLine("APPROVED", cPrintDocLine.enumJustify.eCentre, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eItems)
                                objPrintDoc.AddLine = objPrintDocLine
                                iLineCount += 1
                                objPrintDoc.AddBlankLine()

                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eFooters)
                                objPrintDoc.AddLine = objPrintDocLine
                                iLineCount += 1
                            End If
                        End If
                    Next
                End If
            End If

            ' bPrintPointTotals records that a points section was opened with dashes, so the
            ' matching closing dashes are printed near the end.
            bPrintPointTotals = False
            If objLoyaltyInfo.m_eLoyaltySchemeType <> cTransactionItems.cLoyaltyInfo.eNumSchemeType.eNone Then
                'Already had line, so just print statement for line
                objPrintDocLine = New cPrintDocLine
                objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eFooters)
                objPrintDoc.AddLine = objPrintDocLine
                iLineCount += 1
                bPrintPointTotals = True
                objPrintDocLine = New cPrintDocLine
                objPrintDocLine.AddLoyaltyNameLine(objLoyaltyInfo.Name, False, False, False)
                objPrintDoc.AddLine = objPrintDocLine
                iLineCount += 1
            End If
            ' This is the default label. Each scheme case below replaces it, and eNone leaves
            ' it unused.
            szLoyaltyDesc = cUsrTxt.Txt("Points")

            Select Case objLoyaltyInfo.m_eLoyaltySchemeType
                Case cTransactionItems.cLoyaltyInfo.eNumSchemeType.eCash
                    szLoyaltyDesc = cUsrTxt.Txt("Cash")

                    ' Opening balance, closing balance and spending limits print only when the
                    ' card is online. The used line still prints offline when m_lUsedPoints is
                    ' non-zero.
                    If objLoyaltyInfo.m_bOffLine = False Then
                        'opening balance
                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddLoyaltyPointsLine(cUsrTxt.Txt("Opening Balance") & ":", objCurrencySettings.CurrencySymbol, objLoyaltyInfo.OpeningPoints, objLoyaltyInfo.OpeningCashBalance, False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                        objPrintDoc.AddLine = objPrintDocLine
                        iLineCount += 1
                    End If

                    'gained, only print if something was gained etc
                    If objLoyaltyInfo.m_dAwardedCash Then
                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddLoyaltyPointsLine(szLoyaltyDesc & " " & cUsrTxt.Txt("Gained") & ":", objCurrencySettings.CurrencySymbol, objLoyaltyInfo.m_lAwardedPoints, objLoyaltyInfo.CashGained, False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                        objPrintDoc.AddLine = objPrintDocLine
                        iLineCount += 1
                    End If

                    '1st Line used
                    If objLoyaltyInfo.m_bOffLine = False OrElse objLoyaltyInfo.m_lUsedPoints <> 0 Then
                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddLoyaltyPointsLine(szLoyaltyDesc & " " & cUsrTxt.Txt("Used") & ":", objCurrencySettings.CurrencySymbol, objLoyaltyInfo.m_lUsedPoints, objLoyaltyInfo.m_dUsedCash, False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                        objPrintDoc.AddLine = objPrintDocLine
                        iLineCount += 1
                    End If

                    ' Reward points used print only when non-zero, whether the card is online
                    ' or offline.
                    If objLoyaltyInfo.m_lRewardUsedPoints <> 0 Then
                        If objLoyaltyInfo.m_bOffLine = False OrElse objLoyaltyInfo.m_lRewardUsedPoints <> 0 Then
                            'reward used
                            objPrintDocLine = New cPrintDocLine
                            objPrintDocLine.AddLoyaltyPointsLine(cUsrTxt.Txt("Reward Points Used") & ":", objCurrencySettings.CurrencySymbol, objLoyaltyInfo.m_lRewardUsedPoints, Nothing, False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                            objPrintDoc.AddLine = objPrintDocLine
                            iLineCount += 1
                        End If
                    End If

                    '2nd Line Closing totals
                    If objLoyaltyInfo.m_bOffLine = False Then
                        objPrintDocLine = New cPrintDocLine
                        ' CLng rounds PointsAvailable to a whole number, with halves going to
                        ' even, so 2.5 prints as 2.
                        objPrintDocLine.AddLoyaltyPointsLine(cUsrTxt.Txt("Closing Balance") & ":", objCurrencySettings.CurrencySymbol, CLng(objLoyaltyInfo.PointsAvailable), objLoyaltyInfo.CashAvailable, False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                        objPrintDoc.AddLine = objPrintDocLine
                        iLineCount += 1
                    End If
                    ' The daily spend block needs an online card and a maximum daily spend
                    ' above zero.
                    If objLoyaltyInfo.m_bOffLine = False AndAlso objLoyaltyInfo.m_dMaxDailySpend > 0 Then

                        objPrintDoc.AddBlankLine()
                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddLoyaltyPointsLine(cUsrTxt.Txt("Maximum Daily Spend") & ":", objCurrencySettings.CurrencySymbol, 0, objLoyaltyInfo.m_dMaxDailySpend, False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                        objPrintDoc.AddLine = objPrintDocLine
                        iLineCount += 1

                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddLoyaltyPointsLine(cUsrTxt.Txt("Total Spend Today") & ":", objCurrencySettings.CurrencySymbol, 0, CDbl(objLoyaltyInfo.TodaysTotalSpend), False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                        objPrintDoc.AddLine = objPrintDocLine
                        iLineCount += 1

                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddLoyaltyPointsLine(cUsrTxt.Txt("Balance Remaining Today") & ":", objCurrencySettings.CurrencySymbol, 0, CDbl(objLoyaltyInfo.BalanceRemainingToday), False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                        objPrintDoc.AddLine = objPrintDocLine
                        iLineCount += 1
                    End If

                Case cTransactionItems.cLoyaltyInfo.eNumSchemeType.eCashFreeSpend
                    szLoyaltyDesc = cUsrTxt.Txt("Cash")

                    If objLoyaltyInfo.m_bOffLine = False Then
                        'opening balance
                        objPrintDocLine = New cPrintDocLine
                        ' This scheme reads m_dOpeningCash rather than OpeningCashBalance for
                        ' the opening line. The same value feeds the closing cash below.
                        objPrintDocLine.AddLoyaltyPointsLine(cUsrTxt.Txt("Opening Cash Balance") & ":", objCurrencySettings.CurrencySymbol, objLoyaltyInfo.OpeningPoints, objLoyaltyInfo.m_dOpeningCash, False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                        objPrintDoc.AddLine = objPrintDocLine
                        iLineCount += 1

                        ' Allowance lines appear only when the scheme has a cash daily limit
                        ' above zero.
                        If objLoyaltyInfo.CashDailyLimit > 0 Then
                            objPrintDocLine = New cPrintDocLine
                            objPrintDocLine.AddLoyaltyPointsLine(cUsrTxt.Txt("Opening #1 Allowance", objLoyaltyInfo.CashPeriodString) & ":", objCurrencySettings.CurrencySymbol, 0, objLoyaltyInfo.DailyCreditValue, False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                            objPrintDoc.AddLine = objPrintDocLine
                            iLineCount += 1
                        End If
                    End If


                    'gained, only print if something was gained etc
                    If objLoyaltyInfo.m_dAwardedCash Then
                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddLoyaltyPointsLine(cUsrTxt.Txt("Cash Gained") & ":", objCurrencySettings.CurrencySymbol, objLoyaltyInfo.m_lAwardedPoints, objLoyaltyInfo.CashGained, False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                        objPrintDoc.AddLine = objPrintDocLine
                        iLineCount += 1
                    End If

                    '1st Line used
                    Dim dCashValueBought As Double = 0
                    Dim dCreditLimitUsed As Double = 0
                    'New spec of cashback, we should have a starting amount of cash, and the option to increase during the day for changing. This is what should be
                    'printed as the used amount, and not the current credit limit of the given period. The parts below, do not work if you go into negative.
                    '#####################################################################################################################################################################
                    'the part below splits out the credit limit amount and the actual spent on whisky, a bit of a shame I have to do this here but ho hum.
                    'From now on we will use the daily credit limit part 1st and foremost, then if it goes over then it will start using the balance of their cash which was earned 
                    'in their account which can be dopbet against all the time. To keep it simple and confusing the above headings already have a split,
                    'Cash Used, will be created of everything the card was used for
                    'Credit used will be what the 'Cashback allowance' ended up costing us if any was used other that what people have earned through actually putting money into the 
                    'e-money system. This is a bit confusing at 1st glance but if it helps then please just study the code and you can see what I mean.
                    If objLoyaltyInfo.CashDailyLimit > 0 Then
                        'The scheme limit is in place so we have to split out the allowance amount from that of which the cashback was used
                        'firstly a issue which I have just come across is that if the cash back limit was hit, then the dailycreditvalue is 0 so the amount used is shown against it when it should be the normal 
                        'Cash is shown, this is making no sense but to be honest I have tried to sort this and found that it is a major re-write at this point in time.
                        If objLoyaltyInfo.DailyCreditValue > 0 Then
                            'So the daily credit value is above 0 so lets split out the amounts etc, 
                            'If we have used and amount, that is greater that that of the daily credit value then we can assume that at least some of the credit limit has gone
                            If objLoyaltyInfo.m_dUsedCash > objLoyaltyInfo.DailyCreditValue Then
                                'the amount used has being greater that the credit value so now we will build everything up now.
                                'the dailycredit will now business credit used
                                dCreditLimitUsed = objLoyaltyInfo.DailyCreditValue
                                'set the value of the cash used which will be what was hit after the credit limit was used.
                                dCashValueBought = objLoyaltyInfo.m_dUsedCash - dCreditLimitUsed
                            Else
                                'the cash used was less that the credit limit left so the part below will split them out.
                                'zero the cash part
                                dCreditLimitUsed = objLoyaltyInfo.m_dUsedCash
                                dCashValueBought = 0
                            End If
                        Else
                            'none of the daily credit limit has been left so all the cash back has being used.
                            'set the credit amount which has been used in the credit box.
                            dCashValueBought = objLoyaltyInfo.m_dUsedCash
                        End If
                    Else
                        dCashValueBought = objLoyaltyInfo.m_dUsedCash
                    End If
                    '#####################################################################################################################################################################

                    objPrintDocLine = New cPrintDocLine
                    ' Cash Used prints in this scheme whether the card is online or offline,
                    ' and even when zero.
                    objPrintDocLine.AddLoyaltyPointsLine(cUsrTxt.Txt("Cash Used") & ":", objCurrencySettings.CurrencySymbol, objLoyaltyInfo.m_lUsedPoints, dCashValueBought, False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                    objPrintDoc.AddLine = objPrintDocLine
                    iLineCount += 1

                    If objLoyaltyInfo.CashDailyLimit > 0 Then
                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddLoyaltyPointsLine(cUsrTxt.Txt("#1 Allowance Used", objLoyaltyInfo.CashPeriodString) & ":", objCurrencySettings.CurrencySymbol, 0, dCreditLimitUsed, False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                        objPrintDoc.AddLine = objPrintDocLine
                        iLineCount += 1
                    End If

                    '2nd Line Closing totals
                    If objLoyaltyInfo.m_bOffLine = False Then
                        objPrintDocLine = New cPrintDocLine
                        ' Closing cash is worked out here from the split rather than read from
                        ' CashAvailable. For example, m_dOpeningCash 20 plus m_dAwardedCash 2
                        ' less dCashValueBought 5 prints 17. This depends on the split above
                        ' having run first.
                        objPrintDocLine.AddLoyaltyPointsLine(cUsrTxt.Txt("Closing Cash Balance") & ":", objCurrencySettings.CurrencySymbol, CLng(objLoyaltyInfo.PointsAvailable), objLoyaltyInfo.m_dOpeningCash + objLoyaltyInfo.m_dAwardedCash - dCashValueBought, False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                        objPrintDoc.AddLine = objPrintDocLine
                        iLineCount += 1
                        If objLoyaltyInfo.CashDailyLimit > 0 Then
                            objPrintDocLine = New cPrintDocLine
                            ' The remaining allowance is DailyCreditValue less what the split
                            ' took. So 10 less 10 prints 0, and 10 less 6 prints 4.
                            objPrintDocLine.AddLoyaltyPointsLine(cUsrTxt.Txt("Closing #1 Allowance", objLoyaltyInfo.CashPeriodString) & ":", objCurrencySettings.CurrencySymbol, 0, objLoyaltyInfo.DailyCreditValue - dCreditLimitUsed, False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                            objPrintDoc.AddLine = objPrintDocLine
                            iLineCount += 1
                        End If
                    End If
                    If objLoyaltyInfo.m_bOffLine = False AndAlso objLoyaltyInfo.m_dMaxDailySpend > 0 Then

                        objPrintDoc.AddBlankLine()
                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddLoyaltyPointsLine(cUsrTxt.Txt("Maximum Daily Spend") & ":", objCurrencySettings.CurrencySymbol, 0, objLoyaltyInfo.m_dMaxDailySpend, False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                        objPrintDoc.AddLine = objPrintDocLine
                        iLineCount += 1

                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddLoyaltyPointsLine(cUsrTxt.Txt("Total Spend Today") & ":", objCurrencySettings.CurrencySymbol, 0, CDbl(objLoyaltyInfo.TodaysTotalSpend), False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                        objPrintDoc.AddLine = objPrintDocLine
                        iLineCount += 1

                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddLoyaltyPointsLine(cUsrTxt.Txt("Balance Remaining Today") & ":", objCurrencySettings.CurrencySymbol, 0, CDbl(objLoyaltyInfo.BalanceRemainingToday), False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                        objPrintDoc.AddLine = objPrintDocLine
                        iLineCount += 1
                    End If

                Case cTransactionItems.cLoyaltyInfo.eNumSchemeType.ePoints
                    szLoyaltyDesc = cUsrTxt.Txt("Points")

                    If objLoyaltyInfo.m_bOffLine = False Then
                        'opening balance
                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddLoyaltyPointsLine(cUsrTxt.Txt("Opening Balance") & ":", objCurrencySettings.CurrencySymbol, objLoyaltyInfo.OpeningPoints, objLoyaltyInfo.OpeningCashBalance, False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                        objPrintDoc.AddLine = objPrintDocLine
                        iLineCount += 1
                    End If

                    'Gained Points (no using points in this scheme)
                    objPrintDocLine = New cPrintDocLine
                    ' Points gained prints even when zero, and even offline.
                    objPrintDocLine.AddLoyaltyPointsLine(szLoyaltyDesc & " " & cUsrTxt.Txt("Gained") & ":", objCurrencySettings.CurrencySymbol, objLoyaltyInfo.m_lAwardedPoints, objLoyaltyInfo.CashGained, False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                    objPrintDoc.AddLine = objPrintDocLine
                    iLineCount += 1

                    'Print in Welcome bonus points gained also
                    Dim colLineItems As ArrayList = Nothing
                    ' Bonus lines such as welcome points come from the transaction, so none
                    ' print when objTrans is Nothing.
                    If objTrans IsNot Nothing Then colLineItems = objTrans.GetBonusItems
                    If colLineItems IsNot Nothing Then
                        For Each objTItem As cTransItem In colLineItems
                            If objTItem IsNot Nothing Then
                                objPrintDocLine = New cPrintDocLine
                                ' TotalValue is printed as the points figure and ItemPrice as
                                ' the cash figure. CLng rounds to the nearest whole number,
                                ' with halves going to even.
                                objPrintDocLine.AddLoyaltyPointsLine(objTItem.Description, objCurrencySettings.CurrencySymbol, CLng(objTItem.TotalValue), objTItem.ItemPrice, False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                                objPrintDoc.AddLine = objPrintDocLine
                                iLineCount += 1
                            End If
                        Next
                    End If

                    ''1st Line used
                    If objLoyaltyInfo.m_bOffLine = False OrElse objLoyaltyInfo.m_lUsedPoints <> 0 Then
                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddLoyaltyPointsLine(szLoyaltyDesc & " " & cUsrTxt.Txt("Used") & ":", objCurrencySettings.CurrencySymbol, objLoyaltyInfo.m_lUsedPoints, objLoyaltyInfo.m_dUsedCash, False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                        objPrintDoc.AddLine = objPrintDocLine
                        iLineCount += 1
                    End If

                    If objLoyaltyInfo.m_lRewardUsedPoints <> 0 Then
                        If objLoyaltyInfo.m_bOffLine = False OrElse objLoyaltyInfo.m_lRewardUsedPoints <> 0 Then
                            'reward used
                            objPrintDocLine = New cPrintDocLine
                            objPrintDocLine.AddLoyaltyPointsLine(cUsrTxt.Txt("Reward Points Used") & ":", objCurrencySettings.CurrencySymbol, objLoyaltyInfo.m_lRewardUsedPoints, Nothing, False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                            objPrintDoc.AddLine = objPrintDocLine
                            iLineCount += 1
                        End If
                    End If

                    ''2nd Line Closing totals
                    If objLoyaltyInfo.m_bOffLine = False Then
                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddLoyaltyPointsLine(cUsrTxt.Txt("Closing Balance") & ":", objCurrencySettings.CurrencySymbol, CLng(objLoyaltyInfo.PointsAvailable), objLoyaltyInfo.CashAvailable, False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                        objPrintDoc.AddLine = objPrintDocLine
                        iLineCount += 1
                    End If

                Case cTransactionItems.cLoyaltyInfo.eNumSchemeType.eRewardPoints
                    szLoyaltyDesc = cUsrTxt.Txt("Reward")

                    If objLoyaltyInfo.m_bOffLine = False Then
                        'opening balance
                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddLoyaltyPointsLine(cUsrTxt.Txt("Opening Balance") & ":", objCurrencySettings.CurrencySymbol, objLoyaltyInfo.OpeningPoints, objLoyaltyInfo.OpeningCashBalance, False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                        objPrintDoc.AddLine = objPrintDocLine
                        iLineCount += 1
                    End If

                    'Gained Reward Points...
                    objPrintDocLine = New cPrintDocLine
                    objPrintDocLine.AddLoyaltyPointsLine(szLoyaltyDesc & " " & cUsrTxt.Txt("Gained") & ":", objCurrencySettings.CurrencySymbol, objLoyaltyInfo.m_lAwardedPoints, objLoyaltyInfo.CashGained, False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                    objPrintDoc.AddLine = objPrintDocLine
                    iLineCount += 1

                    ''1st Line used
                    If objLoyaltyInfo.m_bOffLine = False OrElse objLoyaltyInfo.m_lUsedPoints <> 0 Then
                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddLoyaltyPointsLine(szLoyaltyDesc & " " & cUsrTxt.Txt("Used") & ":", objCurrencySettings.CurrencySymbol, objLoyaltyInfo.m_lUsedPoints, objLoyaltyInfo.m_dUsedCash, False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                        objPrintDoc.AddLine = objPrintDocLine
                        iLineCount += 1
                    End If

                    If objLoyaltyInfo.m_lRewardUsedPoints <> 0 Then
                        If objLoyaltyInfo.m_bOffLine = False OrElse objLoyaltyInfo.m_lRewardUsedPoints <> 0 Then
                            'reward used
                            objPrintDocLine = New cPrintDocLine
                            objPrintDocLine.AddLoyaltyPointsLine(cUsrTxt.Txt("Reward Points Used") & ":", objCurrencySettings.CurrencySymbol, objLoyaltyInfo.m_lRewardUsedPoints, Nothing, False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                            objPrintDoc.AddLine = objPrintDocLine
                            iLineCount += 1
                        End If
                    End If

                    ''2nd Line Closing totals
                    If objLoyaltyInfo.m_bOffLine = False Then

                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddLoyaltyPointsLine(cUsrTxt.Txt("Closing Balance") & ":", objCurrencySettings.CurrencySymbol, CLng(objLoyaltyInfo.PointsAvailable), objLoyaltyInfo.CashAvailable, False, False, False, objLoyaltyInfo.m_eLoyaltySchemeType, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCustomerCreditAllowance))
                        objPrintDoc.AddLine = objPrintDocLine
                        iLineCount += 1
                    End If

                Case cTransactionItems.cLoyaltyInfo.eNumSchemeType.eNone
                    ' With no scheme there is no balance section, so the first message line
                    ' gets no blank line above it.
                    bFirstTime = False

            End Select

            'Finally Print out the Message (if we got one)
            If objLoyaltyInfo IsNot Nothing Then
                ' The placeholders are replaced in the m_szMessage array itself. The caller's
                ' loyalty info therefore keeps the substituted text, and a later call finds no
                ' tokens left to replace. Empty entries are skipped and do not trigger the
                ' leading blank line.
                For iLoop As Integer = 0 To objLoyaltyInfo.m_szMessage.Length - 1
                    If objLoyaltyInfo.m_szMessage(iLoop) <> String.Empty Then
                        ' The blank line goes in once, before the first non-empty message
                        ' only.
                        If bFirstTime Then
                            objPrintDocLine = New cPrintDocLine
                            objPrintDocLine.BlankLine()
                            objPrintDoc.AddLine = objPrintDocLine
                            iLineCount += 1
                            bFirstTime = False
                        End If
                        'Must do string replace here to match Telvetor
                        objLoyaltyInfo.m_szMessage(iLoop) = objLoyaltyInfo.m_szMessage(iLoop).Replace("%NAME%", objLoyaltyInfo.Name)
                        ' The message gets the full CardNo, not the masked form used on the
                        ' statement header.
                        objLoyaltyInfo.m_szMessage(iLoop) = objLoyaltyInfo.m_szMessage(iLoop).Replace("%CARDNO%", objLoyaltyInfo.CardNo)
                        objLoyaltyInfo.m_szMessage(iLoop) = objLoyaltyInfo.m_szMessage(iLoop).Replace("%POINTSGAINED%", CStr(objLoyaltyInfo.m_lAwardedPoints))
                        objLoyaltyInfo.m_szMessage(iLoop) = objLoyaltyInfo.m_szMessage(iLoop).Replace("%POINTSUSED%", CStr(objLoyaltyInfo.m_lUsedPoints))
                        objLoyaltyInfo.m_szMessage(iLoop) = objLoyaltyInfo.m_szMessage(iLoop).Replace("%CASHGAINED%", FormatVal(objCurrencySettings.CurrencySymbol, objLoyaltyInfo.CashGained))
                        objLoyaltyInfo.m_szMessage(iLoop) = objLoyaltyInfo.m_szMessage(iLoop).Replace("%CASHUSED%", FormatVal(objCurrencySettings.CurrencySymbol, objLoyaltyInfo.m_dUsedCash))

                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddLoyaltyMessageLine(objLoyaltyInfo.m_szMessage(iLoop), cPrintDocLine.enumJustify.eCentre, False, False, False)
                        objPrintDoc.AddLine = objPrintDocLine
                        iLineCount += 1
                    End If
                Next
            End If

            If bPrintStatement Then
                'If we did a print of a statement and footer to print stamp card details
                If bPrintPointTotals Then
                    'print the old points statement footer
                    objPrintDocLine = New cPrintDocLine
                    objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eFooters)
                    objPrintDoc.AddLine = objPrintDocLine
                    iLineCount += 1
                End If
            End If

        End If

        '****************************************************************
        'Print out sign up only if we are just issuing a card (I think)
        '****************************************************************
        If objLoyaltyInfo.CardNo.Length > 0 AndAlso objLoyaltyInfo.ActivationCode.Length > 0 Then
            If objLoyaltyInfo.m_szSignUpMessage IsNot Nothing Then
                Dim szSignUpText As String
                For Each szSignUpText In objLoyaltyInfo.m_szSignUpMessage
                    ' Nothing and empty entries in the sign-up message are skipped.
                    If szSignUpText IsNot Nothing AndAlso szSignUpText.Length > 0 Then
                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddLoyaltyMessageLine(szSignUpText, cPrintDocLine.enumJustify.eCentre, False, False, False)
                        objPrintDoc.AddLine = objPrintDocLine
                        iLineCount += 1
                    End If
                Next
            End If
            ' NoActivationDetails hides only the code; the sign-up text above still prints.
            If objLoyaltyInfo.NoActivationDetails = False Then
                objPrintDocLine = New cPrintDocLine
                objPrintDocLine.AddLoyaltyMessageLine(cUsrTxt.Txt("Activation Code") & ": " & objLoyaltyInfo.ActivationCode, cPrintDocLine.enumJustify.eCentre, False, True, True)
                objPrintDoc.AddLine = objPrintDocLine
                iLineCount += 1
            End If
        End If

        ' iLineCount only decides whether to print. Stamp totals and AddBlankLine calls never
        ' add to it, so a document holding only those is neither footered nor printed here.
        If bLoaded AndAlso iLineCount > 0 Then
            ' The footer carries the clerk and till, so objCurrentClerk and objThisEcr are
            ' only needed when this method does the printing.
            objPrintDoc.AddFooterLine(objCurrentClerk, objThisEcr, "R")
            objPrintDoc.PrintOnThread(gblOptions.szAppPath, objThisEcr)
        End If

    End Sub

#End Region

End Class
