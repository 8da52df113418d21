' Builds and queues the receipt for gift and stored-value card activity in a finished transaction,
' plus two small wrappers that print other receipts. PrintGiftCardSale first checks the
' transaction and the receipt printer. It then walks the transaction lines, turns each relevant
' credit, account-payment or credit-scheme line into a cCardBalance entry in one SortedList, and
' merges repeat lines for the same card number or reference. Next it prints one section per entry
' into a single document, using a service-reply layout when the entry has a service transaction
' reference and a local balance layout otherwise. FormatVal formats money for both layouts, and
' the last two functions pass fixed argument sets to PrintBillReceipt.
Imports EposDatabase

Partial Public Class cPrinting


    ''' <summary>
    ''' Returns a cPrintResult whose PrintDocument stays Nothing when nothing printable was found.
    ''' In that case no print job is started. The receipt printer number must be positive, must be
    ''' in the printer cache, and the cached record's own number must be at least 1; if any of these
    ''' checks fails, the function returns at once with Printed set to False. lCurrentTransNo is
    ''' printed in each section header, and objThisEcr is used for the header and for the final
    ''' print call.
    ''' </summary>
    Public Shared Function PrintGiftCardSale(ByVal objTransaction As cTransaction, ByRef objCurrentClerk As cClerkRec, ByVal lCurrentTransNo As Long, ByVal iReceiptPrinterNo As Integer, ByVal objThisEcr As cECRRec) As cPrintResult

        Dim objPrinters As cPrinters = New cPrinters
        ' Holds the printer number taken from the cached printer record, not the number passed in,
        ' so the document is sent to whatever printer the cache resolves.
        Dim iPrinterNo As Long = 0
        Dim objPrintResult As New cPrintResult
        Dim objPrintLine As cPrintDocLine


        If objTransaction Is Nothing Then
            objPrintResult.Printed = False
            Return objPrintResult
        End If

        If iReceiptPrinterNo > 0 Then
            ' Cache lookup only; a number with no cached record is treated the same as having no
            ' receipt printer.
            Dim objPrinter As cPrintersRec = objPrinters.FindCache(iReceiptPrinterNo)
            If objPrinter IsNot Nothing Then
                iPrinterNo = objPrinter.m_lPrinterNo
            Else
                objPrintResult.Printed = False
                Return objPrintResult
            End If
        Else
            objPrintResult.Printed = False
            Return objPrintResult
        End If

        If iPrinterNo < 1 Then
            objPrintResult.Printed = False
            Return objPrintResult
        End If

        ' Each key is either a card number, a transaction reference or a new GUID string. Lines
        ' that share a card-number or reference key merge into one entry. GUID-keyed entries never
        ' merge, so each service reply gets its own section. SortedList keeps entries ordered by
        ' key, so sections print in key order, not in the order of the transaction lines.
        Dim szAllCards As New SortedList
        Dim bHasData As Boolean = False
        Dim objCardInfo As cPrinting.cCardBalance

        ' Global currency settings. Their symbol is used for the document's currency character and
        ' for every amount in the local balance layout.
        Dim objCurrency As EposDatabase.cGlobalSettings.cCurrencySettings = New EposDatabase.cGlobalSettings().GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.gstCurrencySettings)

        For Each objTransItem As EposDatabase.cTransItem In objTransaction.TransItems.Items
            If objTransItem Is Nothing Then Continue For
            ' Error-corrected lines are skipped, so a card line that was later voided adds nothing
            ' to any entry.
            If objTransItem.ErrorCorrected Then
                Continue For
            End If
            Select Case objTransItem.LineType
                Case EposDatabase.cTransItem.eLineTypes.eCredit

                    Dim iSalesGroup As EposDatabase.cMediaRec.eNumMediaTypes
                    ' If reading SalesGroup throws, the exception is absorbed and the group
                    ' becomes 0, so one bad line does not stop the receipt.
                    Try
                        iSalesGroup = objTransItem.SalesGroup
                    Catch ex As Exception
                        iSalesGroup = 0
                    End Try

                    Select Case iSalesGroup
                        Case EposDatabase.cMediaRec.eNumMediaTypes.eGifCertificates
                            ' Only lines that stored a service reply are printed. The reply is
                            ' decoded and supplies the balance, result code, references, expiry
                            ' and amount description. The line itself supplies the card number,
                            ' value and currency symbol.
                            If objTransItem.GivexReplyData.Length > 0 Then
                                Dim objSer As New cGivexComms
                                Dim objReply As cGivexComms.cGivexBase = objSer.DecodeClass(objTransItem.GivexReplyData)
                                objCardInfo = New cPrinting.cCardBalance(objTransItem.CardNoUsed, objTransItem.TotalValue, objTransItem.CardExpireDate)
                                objCardInfo.CardType = iSalesGroup
                                objCardInfo.CashAdded = objReply.CertificateBalance
                                objCardInfo.GivexResponseCode = objReply.ResultCode
                                objCardInfo.GivexTransactionReference = objReply.GivexTransactionReference
                                objCardInfo.GivexTransCode = objReply.TransCode
                                objCardInfo.GivexExpire = objReply.ExpiryDate
                                objCardInfo.CreditAmount = objTransItem.TotalValue
                                objCardInfo.TransType = objReply.TypeDescription
                                objCardInfo.CurrencySymbol = objTransItem.CurrencySymbol
                                objCardInfo.GivexAmountDescription = objReply.AmountDescription
                                objCardInfo.IsLoyalty = objReply.IsLoyalty
                                ' The cast assumes a decoded reply with the Points_Redemption type
                                ' is always a cRedeemLoyaltyRequest. Only that type carries
                                ' PointsBalance, which the loyalty layout prints.
                                If objReply.TransType = cGivexComms.eTransactionMessages.Points_Redemption Then
                                    Dim objRedeem As cGivexComms.cRedeemLoyaltyRequest = CType(objReply, cGivexComms.cRedeemLoyaltyRequest)
                                    objCardInfo.PointsBalance = objRedeem.PointsBalance
                                    objCardInfo.PointsRedeemed = objTransItem.CardPointsUsed
                                End If
                                ' A fresh GUID key means two replies for the same card still print
                                ' as two separate sections.
                                szAllCards.Add(System.Guid.NewGuid.ToString, objCardInfo)
                            End If
                        Case EposDatabase.cMediaRec.eNumMediaTypes.eGifCertificateHouse
                            ' Same decoding and field mapping as the case above, applied to the
                            ' house certificate media type, including the points handling for
                            ' redemption replies.
                            If objTransItem.GivexReplyData.Length > 0 Then
                                Dim objSer As New cGivexComms
                                Dim objReply As cGivexComms.cGivexBase = objSer.DecodeClass(objTransItem.GivexReplyData)
                                objCardInfo = New cPrinting.cCardBalance(objTransItem.CardNoUsed, objTransItem.TotalValue, objTransItem.CardExpireDate)
                                objCardInfo.CardType = iSalesGroup
                                objCardInfo.CashAdded = objReply.CertificateBalance
                                objCardInfo.GivexResponseCode = objReply.ResultCode
                                objCardInfo.GivexTransactionReference = objReply.GivexTransactionReference
                                objCardInfo.GivexTransCode = objReply.TransCode
                                objCardInfo.GivexExpire = objReply.ExpiryDate
                                objCardInfo.CreditAmount = objTransItem.TotalValue
                                objCardInfo.TransType = objReply.TypeDescription
                                objCardInfo.CurrencySymbol = objTransItem.CurrencySymbol
                                objCardInfo.GivexAmountDescription = objReply.AmountDescription
                                objCardInfo.IsLoyalty = objReply.IsLoyalty
                                If objReply.TransType = cGivexComms.eTransactionMessages.Points_Redemption Then
                                    Dim objRedeem As cGivexComms.cRedeemLoyaltyRequest = CType(objReply, cGivexComms.cRedeemLoyaltyRequest)
                                    objCardInfo.PointsBalance = objRedeem.PointsBalance
                                    objCardInfo.PointsRedeemed = objTransItem.CardPointsUsed
                                End If
                                szAllCards.Add(System.Guid.NewGuid.ToString, objCardInfo)
                            End If
                        Case EposDatabase.cMediaRec.eNumMediaTypes.eMyBox
                            ' AddGiftArray gets the same list, so it can add or merge its own
                            ' entries before printing starts.
                            AddGiftArray(objTransItem, objTransaction, szAllCards)
                        Case EposDatabase.cMediaRec.eNumMediaTypes.import_myBox
                            AddGiftArray(objTransItem, objTransaction, szAllCards)
                        Case EposDatabase.cMediaRec.eNumMediaTypes.eItsAGift
                            ' Lines without a transaction reference are ignored. The reference is
                            ' both the merge key and the source of the printed "Ref" value.
                            If objTransItem.TransactionRef.Length > 0 Then
                                If szAllCards.ContainsKey(objTransItem.TransactionRef) = False Then
                                    Dim szSplit() As String = objTransItem.TransactionRef.Split(":"c)
                                    ' The reference must split on ':' into exactly two parts. For
                                    ' example, "ABC:1" prints as Ref "ABC", while "A:B:C" gives
                                    ' three parts and the line is skipped.
                                    If szSplit.Length <> 2 Then Continue For
                                    ' The value argument is 0 here because, for this media type,
                                    ' the spent amount goes into CashUsed rather than into the
                                    ' added amount.
                                    objCardInfo = New cPrinting.cCardBalance(objTransItem.CardNoUsed, 0.0#, objTransItem.CardExpireDate)
                                    objCardInfo.CardType = iSalesGroup
                                    If objTransaction.RefundFlags.IsRefund = True Then
                                        objCardInfo.TransType = "Redemption/Refund"
                                    Else
                                        objCardInfo.TransType = "Redemption"
                                    End If
                                    objCardInfo.Message = objTransItem.StringData1
                                    ' CardBalance holds the balance after this redemption, so the
                                    ' amount used is added back. A balance of 30 after spending 20
                                    ' prints an initial balance of 50.
                                    objCardInfo.OpeningBalance = objTransItem.CardBalance + objTransItem.TotalValue
                                    objCardInfo.CashUsed = objTransItem.TotalValue
                                    objCardInfo.TransactionReference = szSplit(0)
                                    szAllCards.Add(objTransItem.TransactionRef, objCardInfo)
                                Else
                                    ' A second line with the same reference only adds its value to
                                    ' CashUsed; the opening balance stays the one taken from the
                                    ' first line.
                                    objCardInfo = CType(szAllCards(objTransItem.TransactionRef), cPrinting.cCardBalance)
                                    objCardInfo.CashUsed = objCardInfo.CashUsed + objTransItem.TotalValue
                                End If
                            End If
                    End Select
                Case EposDatabase.cTransItem.eLineTypes.eTransAccountPayment

                    ' A zero reported balance means there is nothing to print for this line, so it
                    ' is skipped before any entry is created.
                    If objTransItem.CardBalance = 0.0# Then Continue For
                    If szAllCards.ContainsKey(objTransItem.CardNoUsed) = False Then
                        objCardInfo = New cPrinting.cCardBalance(objTransItem.CardNoUsed, objTransItem.TotalValue, objTransItem.CardExpireDate)
                        objCardInfo.CardType = EposDatabase.cMediaRec.eNumMediaTypes.eGiftCard
                        ' CardBalance is the balance after the payment, so subtracting the line
                        ' value gives the balance before it. A balance of 50 after adding 20
                        ' prints an initial balance of 30.
                        objCardInfo.OpeningBalance = objTransItem.CardBalance - objTransItem.TotalValue
                        szAllCards.Add(objTransItem.CardNoUsed, objCardInfo)
                    Else
                        ' A repeat line for the same card number only increases CashAdded. The
                        ' opening balance stays the one worked out from the first line.
                        objCardInfo = szAllCards(objTransItem.CardNoUsed)
                        objCardInfo.CashAdded = objCardInfo.CashAdded + objTransItem.TotalValue
                    End If


                Case EposDatabase.cTransItem.eLineTypes.eCreditScheme
                    Select Case objTransItem.CreditType
                        Case EposDatabase.cTransItem.eCreditType.eEposPrint
                            ' These credit lines never produce a card section.
                            Continue For
                        Case EposDatabase.cTransItem.eCreditType.eHotelAssim
                            ' Handled exactly like an account payment: keyed by card number, typed
                            ' as a gift card, opening balance worked back from the reported
                            ' balance.
                            If objTransItem.CardBalance = 0.0# Then Continue For
                            If szAllCards.ContainsKey(objTransItem.CardNoUsed) = False Then
                                objCardInfo = New cPrinting.cCardBalance(objTransItem.CardNoUsed, objTransItem.TotalValue, objTransItem.CardExpireDate)
                                objCardInfo.CardType = EposDatabase.cMediaRec.eNumMediaTypes.eGiftCard
                                objCardInfo.OpeningBalance = objTransItem.CardBalance - objTransItem.TotalValue
                                szAllCards.Add(objTransItem.CardNoUsed, objCardInfo)
                            Else
                                objCardInfo = szAllCards(objTransItem.CardNoUsed)
                                objCardInfo.CashAdded = objCardInfo.CashAdded + objTransItem.TotalValue
                            End If
                        Case EposDatabase.cTransItem.eCreditType.eTransaccountCredit
                            If objTransItem.CardBalance = 0.0# Then Continue For

                            ' Unlike the account-payment case, this entry is keyed by transaction
                            ' reference, so two top-ups on the same card with different references
                            ' print as two sections.
                            If szAllCards.ContainsKey(objTransItem.TransactionRef) = False Then
                                objCardInfo = New cPrinting.cCardBalance(objTransItem.CardNoUsed, objTransItem.TotalValue, objTransItem.CardExpireDate)
                                objCardInfo.CardType = EposDatabase.cMediaRec.eNumMediaTypes.eMyBox
                                ' The refund flag of the whole transaction, not of the line,
                                ' decides whether the label reads TopUp or TopUp/Refund.
                                If objTransaction.RefundFlags.IsRefund = True Then
                                    objCardInfo.TransType = "TopUp/Refund"
                                Else
                                    objCardInfo.TransType = "TopUp"
                                End If

                                objCardInfo.OpeningBalance = objTransItem.CardBalance - objTransItem.TotalValue
                                objCardInfo.TransactionReference = objTransItem.TransactionRef
                                objCardInfo.Message = objTransItem.StringData1
                                szAllCards.Add(objTransItem.TransactionRef, objCardInfo)
                            Else
                                objCardInfo = szAllCards(objTransItem.TransactionRef)
                                objCardInfo.CashAdded = objCardInfo.CashAdded + objTransItem.TotalValue
                            End If

                        Case EposDatabase.cTransItem.eCreditType.eMyBoxCredit
                            If objTransItem.CardBalance = 0.0# Then Continue For
                            ' Same top-up handling as the case above, keyed by transaction
                            ' reference, with its own card type stored on the entry.
                            If szAllCards.ContainsKey(objTransItem.TransactionRef) = False Then
                                objCardInfo = New cPrinting.cCardBalance(objTransItem.CardNoUsed, objTransItem.TotalValue, objTransItem.CardExpireDate)
                                objCardInfo.CardType = EposDatabase.cMediaRec.eNumMediaTypes.eItsAGift
                                If objTransaction.RefundFlags.IsRefund = True Then
                                    objCardInfo.TransType = "TopUp/Refund"
                                Else
                                    objCardInfo.TransType = "TopUp"
                                End If
                                objCardInfo.OpeningBalance = objTransItem.CardBalance - objTransItem.TotalValue
                                objCardInfo.TransactionReference = objTransItem.TransactionRef
                                objCardInfo.Message = objTransItem.StringData1
                                szAllCards.Add(objTransItem.TransactionRef, objCardInfo)
                            Else
                                objCardInfo = CType(szAllCards(objTransItem.TransactionRef), cPrinting.cCardBalance)
                                objCardInfo.CashAdded = objCardInfo.CashAdded + objTransItem.TotalValue
                            End If

                        Case EposDatabase.cTransItem.eCreditType.eGiftVoucher
                            ' Voucher lines with a stored reply print through the service layout.
                            ' The card type is set to eGifCertificates, and no points fields are
                            ' filled in here.
                            If objTransItem.GivexReplyData.Length > 0 Then
                                Dim objSer As New cGivexComms
                                Dim objReply As cGivexComms.cGivexBase = objSer.DecodeClass(objTransItem.GivexReplyData)
                                objCardInfo = New cPrinting.cCardBalance(objTransItem.CardNoUsed, objTransItem.TotalValue, objTransItem.CardExpireDate)
                                objCardInfo.CardType = EposDatabase.cMediaRec.eNumMediaTypes.eGifCertificates
                                objCardInfo.CashAdded = objReply.CertificateBalance
                                objCardInfo.GivexResponseCode = objReply.ResultCode
                                objCardInfo.GivexTransactionReference = objReply.GivexTransactionReference
                                objCardInfo.GivexTransCode = objReply.TransCode
                                objCardInfo.GivexExpire = objReply.ExpiryDate
                                objCardInfo.CreditAmount = objTransItem.TotalValue
                                objCardInfo.TransType = objReply.TypeDescription
                                objCardInfo.CurrencySymbol = objTransItem.CurrencySymbol
                                objCardInfo.GivexAmountDescription = objReply.AmountDescription
                                szAllCards.Add(System.Guid.NewGuid.ToString, objCardInfo)
                            End If
                        Case EposDatabase.cTransItem.eCreditType.eGiftChange
                            ' Gift-change lines are decoded and mapped exactly like the voucher
                            ' case above.
                            If objTransItem.GivexReplyData.Length > 0 Then
                                Dim objSer As New cGivexComms
                                Dim objReply As cGivexComms.cGivexBase = objSer.DecodeClass(objTransItem.GivexReplyData)
                                objCardInfo = New cPrinting.cCardBalance(objTransItem.CardNoUsed, objTransItem.TotalValue, objTransItem.CardExpireDate)
                                objCardInfo.CardType = EposDatabase.cMediaRec.eNumMediaTypes.eGifCertificates
                                objCardInfo.CashAdded = objReply.CertificateBalance
                                objCardInfo.GivexResponseCode = objReply.ResultCode
                                objCardInfo.GivexTransactionReference = objReply.GivexTransactionReference
                                objCardInfo.GivexTransCode = objReply.TransCode
                                objCardInfo.GivexExpire = objReply.ExpiryDate
                                objCardInfo.CreditAmount = objTransItem.TotalValue
                                objCardInfo.TransType = objReply.TypeDescription
                                objCardInfo.CurrencySymbol = objTransItem.CurrencySymbol
                                objCardInfo.GivexAmountDescription = objReply.AmountDescription
                                szAllCards.Add(System.Guid.NewGuid.ToString, objCardInfo)
                            End If
                    End Select


            End Select
        Next

        Dim oEntry As DictionaryEntry
        ' Each entry prints a complete section, with header, clerk and till details, date and
        ' transaction number, body and cut, so a receipt with three cards repeats the header three
        ' times.
        For Each oEntry In szAllCards
            objCardInfo = oEntry.Value
            ' The document is created lazily on the first entry, so an empty list leaves
            ' PrintDocument as Nothing and nothing is sent to the printer.
            If objPrintResult.PrintDocument Is Nothing Then
                objPrintResult.PrintDocument = New cPrintDocument
                objPrintResult.PrintDocument.DocDesc = "GiftCardSale"
                objPrintResult.PrintDocument.PrinterNo = iPrinterNo
                ' Each section ends with its own feed-and-partial-cut line, added at the bottom of
                ' the loop.
                objPrintResult.PrintDocument.WantFeedAndCut = False
                objPrintResult.PrintDocument.SendLogo = True
                objPrintResult.PrintDocument.CurrencyChar = objCurrency.CurrencySymbol
            End If
            ' Training transactions get a TRAINING banner before the header and again at the foot
            ' of each section.
            If objTransaction.TrainingTrack Then
                objPrintResult.PrintDocument.AddBlankLine()
                objPrintLine = New cPrintDocLine
                objPrintLine.AddLine(EposDatabase.cUsrTxt.Txt("TRAINING"), cPrintDocLine.enumJustify.eCentre, True, False, True, True, False, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                objPrintResult.PrintDocument.AddLine = objPrintLine

            End If

            PrintHeaderText(objPrintResult.PrintDocument, cPrinting.ePrintType.eReceipt, objThisEcr, objCurrentClerk, False)

            objPrintResult.PrintDocument.AddBlankLine()
            AddClerkTillHeader(objPrintResult.PrintDocument, objCurrentClerk, objTransaction, objThisEcr, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowOpTimeOnReceipts), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowCashierOnChitHeader))
            objPrintLine = New cPrintDocLine
            objPrintLine.AddDateTransNo(String.Empty, lCurrentTransNo)
            objPrintResult.PrintDocument.AddLine = objPrintLine

            objPrintResult.PrintDocument.AddBlankLine()
            objPrintLine = New cPrintDocLine
            objPrintLine.AddLine("***Please Keep For Your Records***", cPrintDocLine.enumJustify.eCentre, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eItems)

            objPrintResult.PrintDocument.AddLine = objPrintLine
            objPrintResult.PrintDocument.AddBlankLine()

            ' A non-empty service transaction reference is present only on entries built from
            ' decoded replies. It selects the service layout; every other entry uses the local
            ' balance layout in the Else branch.
            If objCardInfo.GivexTransactionReference.Length > 0 Then
                Dim objInterface As New cInterfaces
                Dim szCardType As String = String.Empty
                ' The configured interface descriptions replace the default card-type names when
                ' they are non-empty. If the interface is not found, szCardType stays empty and
                ' the balance line starts with " Balance:".
                Dim objGivex As cInterfaces.cGivexInterface = objInterface.GetInterFace(cInterfaces.eInterfaceType.givex)
                If objGivex IsNot Nothing Then
                    If objCardInfo.IsLoyalty Then
                        If objGivex.LoyaltyDescription.Length > 0 Then
                            szCardType = objGivex.LoyaltyDescription
                        Else
                            szCardType = "Loyalty Card"
                        End If
                    Else
                        If objGivex.GiftCardDescription.Length > 0 Then
                            szCardType = objGivex.GiftCardDescription
                        Else
                            szCardType = "Gift Card"
                        End If
                    End If
                End If

                objPrintLine = New cPrintDocLine
                objPrintLine.AddLine("Txn Type: " & objCardInfo.TransType, cPrintDocLine.enumJustify.eLeft, , , , , , cPrintDocLine.eTemplateLineType.eItems)
                objPrintResult.PrintDocument.AddLine = objPrintLine
                objPrintResult.PrintDocument.AddBlankLine()
                objPrintLine = New cPrintDocLine
                objPrintLine.AddLine("Trans No: " & objCardInfo.GivexTransCode, cPrintDocLine.enumJustify.eLeft, , , , , , cPrintDocLine.eTemplateLineType.eItems)
                objPrintResult.PrintDocument.AddLine = objPrintLine
                objPrintLine = New cPrintDocLine
                objPrintLine.AddLine("Sequence: " & objCardInfo.GivexTransactionReference, cPrintDocLine.enumJustify.eLeft, , , , , , cPrintDocLine.eTemplateLineType.eItems)
                objPrintResult.PrintDocument.AddLine = objPrintLine

                objPrintResult.PrintDocument.AddBlankLine()
                objPrintLine = New cPrintDocLine
                ' In this layout the card number is always printed through MaskCard.
                objPrintLine.AddLine("Card No: " & EposDatabase.cUtilities.MaskCard(objCardInfo.CardNo), cPrintDocLine.enumJustify.eLeft, , , , , , cPrintDocLine.eTemplateLineType.eItems)
                objPrintResult.PrintDocument.AddLine = objPrintLine

                ' The expiry string from the reply is printed as it was received, and only when it
                ' is non-empty.
                If objCardInfo.GivexExpire.Length > 0 Then
                    objPrintLine = New cPrintDocLine
                    objPrintLine.AddLine("Expiry: " & objCardInfo.GivexExpire, cPrintDocLine.enumJustify.eLeft, , , , , , cPrintDocLine.eTemplateLineType.eItems)
                    objPrintResult.PrintDocument.AddLine = objPrintLine
                    objPrintResult.PrintDocument.AddBlankLine()
                End If

                ' Loyalty entries print points redeemed and the points balance instead of currency
                ' amounts. Those points values are filled in only for redemption replies.
                If objCardInfo.IsLoyalty Then
                    objPrintLine = New cPrintDocLine
                    objPrintLine.AddLine("Points " & objCardInfo.GivexAmountDescription() & ": " & objCardInfo.PointsRedeemed, cPrintDocLine.enumJustify.eCentre, , , , , , cPrintDocLine.eTemplateLineType.eItems)
                    objPrintResult.PrintDocument.AddLine = objPrintLine
                    objPrintLine = New cPrintDocLine
                    objPrintLine.AddLine("Points Balance: " & objCardInfo.PointsBalance, cPrintDocLine.enumJustify.eCentre, , , , , , cPrintDocLine.eTemplateLineType.eItems)
                    objPrintResult.PrintDocument.AddLine = objPrintLine
                    objPrintResult.PrintDocument.AddBlankLine()
                Else
                    objPrintLine = New cPrintDocLine
                    ' These amounts use the entry's own currency symbol from the transaction line,
                    ' not the global one. The balance printed is the reply's certificate balance
                    ' stored in CashAdded.
                    objPrintLine.AddLine(objCardInfo.GivexAmountDescription() & " Amount: " & FormatVal(objCardInfo.CurrencySymbol, objCardInfo.CreditAmount), cPrintDocLine.enumJustify.eCentre, , , , , , cPrintDocLine.eTemplateLineType.eItems)
                    objPrintResult.PrintDocument.AddLine = objPrintLine
                    objPrintLine = New cPrintDocLine
                    objPrintLine.AddLine(szCardType & " Balance: " & FormatVal(objCardInfo.CurrencySymbol, objCardInfo.CashAdded), cPrintDocLine.enumJustify.eCentre, , , , , , cPrintDocLine.eTemplateLineType.eItems)
                    objPrintResult.PrintDocument.AddLine = objPrintLine
                    objPrintResult.PrintDocument.AddBlankLine()
                End If
                objPrintLine = New cPrintDocLine
                objPrintLine.AddLine("APPROVED", cPrintDocLine.enumJustify.eCentre, , , , , , cPrintDocLine.eTemplateLineType.eItems)
                objPrintResult.PrintDocument.AddLine = objPrintLine

                objPrintResult.PrintDocument.AddBlankLine()
                ' Footer text is added only for non-loyalty service entries.
                If objCardInfo.IsLoyalty = False Then
                    AddPrinterTextLines(objPrintResult.PrintDocument, EposDatabase.cPrinterTextHead.eNumTextType.eFooterText, , , objCurrentClerk, String.Empty, String.Empty, Nothing, String.Empty, Nothing)
                End If
            Else
                ' The transaction type line appears only when the line builder set a label, as the
                ' redemption and top-up cases do.
                If objCardInfo.TransType.Length > 0 Then
                    objPrintLine = New cPrintDocLine
                    objPrintLine.AddLine("Txn Type: " & objCardInfo.TransType, cPrintDocLine.enumJustify.eLeft, , , , , , cPrintDocLine.eTemplateLineType.eItems)
                    objPrintResult.PrintDocument.AddLine = objPrintLine
                    objPrintResult.PrintDocument.AddBlankLine()
                End If

                objPrintLine = New cPrintDocLine
                ' Card-number display depends on the entry type: gift-card entries print the full
                ' number, the import type shows only the last four digits, and every other type
                ' goes through MaskCard.
                Select Case objCardInfo.CardType
                    Case EposDatabase.cMediaRec.eNumMediaTypes.eGiftCard
                        objPrintLine.AddLine("GiftCard No: " & objCardInfo.CardNo, cPrintDocLine.enumJustify.eLeft, , , , , , cPrintDocLine.eTemplateLineType.eItems)
                    Case EposDatabase.cMediaRec.eNumMediaTypes.import_myBox
                        objPrintLine.AddLine("GiftCard No: " & EposDatabase.cUtilities.MaskCardShowLast4(objCardInfo.CardNo), cPrintDocLine.enumJustify.eLeft, , , , , , cPrintDocLine.eTemplateLineType.eItems)
                    Case Else
                        objPrintLine.AddLine("GiftCard No: " & EposDatabase.cUtilities.MaskCard(objCardInfo.CardNo), cPrintDocLine.enumJustify.eLeft, , , , , , cPrintDocLine.eTemplateLineType.eItems)
                End Select

                objPrintResult.PrintDocument.AddLine = objPrintLine


                If objCardInfo.TransactionReference.Length > 0 Then
                    objPrintLine = New cPrintDocLine
                    objPrintLine.AddLine("Ref: " & objCardInfo.TransactionReference, cPrintDocLine.enumJustify.eLeft, , , , , , cPrintDocLine.eTemplateLineType.eItems)
                    objPrintResult.PrintDocument.AddLine = objPrintLine
                End If
                objPrintLine = New cPrintDocLine
                ' All local-layout amounts use the global currency symbol through FormatVal.
                objPrintLine.AddLine("Initial Balance: " & FormatVal(objCurrency.CurrencySymbol, objCardInfo.OpeningBalance), cPrintDocLine.enumJustify.eLeft, , , , , , cPrintDocLine.eTemplateLineType.eItems)
                objPrintResult.PrintDocument.AddLine = objPrintLine
                objPrintLine = New cPrintDocLine
                objPrintLine.AddLine("Cash Added: " & FormatVal(objCurrency.CurrencySymbol, objCardInfo.CashAdded), cPrintDocLine.enumJustify.eLeft, , , , , , cPrintDocLine.eTemplateLineType.eItems)
                objPrintResult.PrintDocument.AddLine = objPrintLine

                ' The Cash Used line is left out when nothing was spent, so top-up sections show
                ' only the initial balance, the cash added and the new balance.
                If objCardInfo.CashUsed <> 0.0# Then
                    objPrintLine = New cPrintDocLine
                    objPrintLine.AddLine("Cash Used: " & FormatVal(objCurrency.CurrencySymbol, objCardInfo.CashUsed), cPrintDocLine.enumJustify.eLeft, , , , , , cPrintDocLine.eTemplateLineType.eItems)
                    objPrintResult.PrintDocument.AddLine = objPrintLine
                End If
                objPrintLine = New cPrintDocLine
                ' The new balance is worked out as opening + added − used. For example, opening
                ' 30, added 20 and used 0 prints 50.00.
                objPrintLine.AddLine("New Balance: " & FormatVal(objCurrency.CurrencySymbol, objCardInfo.OpeningBalance + objCardInfo.CashAdded - objCardInfo.CashUsed), cPrintDocLine.enumJustify.eLeft, , , , , , cPrintDocLine.eTemplateLineType.eItems)
                objPrintResult.PrintDocument.AddLine = objPrintLine

                ' A Date that was never set has year 1, so any year at or before 1900 is treated
                ' as having no expiry and no line is printed.
                If objCardInfo.Expiry.Year > 1900 Then
                    objPrintLine = New cPrintDocLine
                    ' Day and month are padded to two digits, so day 3 and month 7 print as 03/07
                    ' followed by the full year.
                    objPrintLine.AddLine("Expiry Date: " & objCardInfo.Expiry.Day.ToString.PadLeft(2, "0"c) & "/" & objCardInfo.Expiry.Month.ToString.PadLeft(2, "0"c) & "/" & objCardInfo.Expiry.Year, cPrintDocLine.enumJustify.eLeft, , , , , , cPrintDocLine.eTemplateLineType.eItems)
                    objPrintResult.PrintDocument.AddLine = objPrintLine
                End If

                If objCardInfo.Message.Length > 0 Then
                    objPrintResult.PrintDocument.AddBlankLine()
                    ' A literal backslash followed by n in the stored message is turned into a
                    ' real line feed before splitting. Empty pieces from consecutive breaks are
                    ' dropped, and each remaining piece becomes a centred footer line.
                    Dim lines() As String = objCardInfo.Message.Replace("\n", vbLf).Split(ControlChars.Lf)
                    For Each sLine As String In lines
                        If sLine Is Nothing = False AndAlso sLine.Length > 0 Then
                            objPrintLine = New cPrintDocLine
                            objPrintLine.AddFooter(sLine, False, False, False, cPrintDocLine.enumJustify.eCentre, False)
                            objPrintResult.PrintDocument.AddLine = objPrintLine
                        End If

                    Next
                End If


                objPrintResult.PrintDocument.AddBlankLine()
                ' The local layout closes with the terms text block, not the footer text used by
                ' the service layout.
                AddPrinterTextLines(objPrintResult.PrintDocument, EposDatabase.cPrinterTextHead.eNumTextType.eCCTerms, , , objCurrentClerk, String.Empty, String.Empty, Nothing, String.Empty, Nothing)
            End If

            If objTransaction.TrainingTrack Then
                objPrintResult.PrintDocument.AddBlankLine()
                objPrintLine = New cPrintDocLine
                objPrintLine.AddLine(EposDatabase.cUsrTxt.Txt("TRAINING"), cPrintDocLine.enumJustify.eCentre, True, , True, True, , cPrintDocLine.eTemplateLineType.eFooters)
                objPrintResult.PrintDocument.AddLine = objPrintLine
            End If

            objPrintResult.PrintDocument.AddFeedAndPartialCutLine()
        Next


        ' The whole document is handed over in one call, with the application path and terminal
        ' record.
        If objPrintResult.PrintDocument IsNot Nothing Then
            objPrintResult.PrintDocument.PrintOnThread(gblOptions.szAppPath, objThisEcr)
        End If

        Return objPrintResult
    End Function
    ''' <summary>
    ''' Formats a value with two decimals and an optional prefix symbol. With a symbol, negatives
    ''' move the sign in front of it: ("$", -5.5) gives "-$5.50" instead of "$-5.50". Without a
    ''' symbol, Format's own sign is kept, giving "-5.50". A Nothing symbol is treated as empty.
    ''' Positive values simply get the prefix, so ("$", 5) gives "$5.00".
    ''' </summary>
    Public Shared Function FormatVal(ByVal szCurrencySymbol As String, ByVal dValue As Double) As String
        If szCurrencySymbol Is Nothing Then szCurrencySymbol = String.Empty
        Dim szNewVal As String = szCurrencySymbol & Format(dValue, "#0.00")
        If szCurrencySymbol.Length > 0 Then
            If dValue < 0.0# Then
                ' The value is made positive here so that Format does not add a second minus sign
                ' after the symbol.
                dValue = dValue * -1
                szNewVal = "-" & szCurrencySymbol & Format(dValue, "#0.00")
            End If
        End If
        Return szNewVal
    End Function

    ''' <summary>
    ''' Thin wrapper: PrintBillReceipt does all the work with the audit-trail print type, a Nothing
    ''' first argument and a fixed set of flags. Only the transaction, clerk, printer, transaction
    ''' number, unattended flag, terminal, send type, internet flag and attached devices are passed
    ''' through. iTransPos is not forwarded.
    ''' </summary>
    Public Shared Function PrintExtraRoomsReceipt(ByVal objTrans As cTransaction, ByRef objClerk As cClerkRec, ByVal iReceiptPrinterNo As Integer, ByVal iTransPos As Integer, ByVal lCurrentTransNo As Long, ByVal bUnattended As Boolean, ByVal objThisEcr As cECRRec, ByVal eSendType As cPrinting.eNumSendType, ByVal bInterNetOK As Boolean, ByVal objRearDisplay As cRearDisplay, _
                        ByVal objCCTVDevice As cCCTVDevice, objSalesBroadcast As cSalesBroadcast) As cPrinting.cPrintResult
        'Changed 29/01/10 add bInterNetOK param
        'Changed 09/08/19 v2.7.16 add objCCTVDevice param
        'Changed 11/08/20 v3.0.10 add objSalesBroadcast param
        Return cPrinting.PrintBillReceipt(Nothing, objTrans, cPrinting.ePrintType.eAuditTrail, 1, False, False, True, False, objClerk, False, iReceiptPrinterNo, 0, True, 0, lCurrentTransNo, cPrinting.eNumTaxFormat.eNormal, True, String.Empty, 0, Nothing, bUnattended, False, objThisEcr, eSendType, String.Empty, True, Date.Now, bInterNetOK, String.Empty, String.Empty, objRearDisplay, objCCTVDevice, objSalesBroadcast, 0, True, False)
    End Function

    ''' <summary>
    ''' Thin wrapper around PrintBillReceipt with the wastage print type. Unlike the extra-rooms
    ''' wrapper, it forwards the caller's record-to-file, printer-on and print-extra flags. It also
    ''' passes the inverse of the transaction's don't-show-prices wastage flag where the extra-rooms
    ''' wrapper passes True, so objTrans must not be Nothing.
    ''' </summary>
    Public Shared Function PrintWastageReceipt(ByVal objTrans As cTransaction, ByVal bRecordTextFile As Boolean, ByVal bPrinterOn As Boolean, ByVal bPrintExtra As Boolean, ByRef objClerk As cClerkRec, ByVal iTransPos As Integer, ByVal lCurrentTransNo As Long, ByVal iReceiptPrinterNo As Integer, ByVal bUnattended As Boolean, ByVal objThisEcr As cECRRec, ByVal eSendType As cPrinting.eNumSendType, ByVal bInterNetOK As Boolean, ByVal objRearDisplay As cRearDisplay, objCCTVDevice As cCCTVDevice, objSalesBroadcast As cSalesBroadcast) As cPrinting.cPrintResult
        'Changed 29/01/10 add bInterNetOK param
        'Changed 09/08/19 v2.7.16 add objCCTVDevice param
        'Changed 11/08/20 v3.0.10 add objSalesBroadcast param
        Return cPrinting.PrintBillReceipt(Nothing, objTrans, cPrinting.ePrintType.eWastageReceipt, 1, False, bRecordTextFile, bPrinterOn, bPrintExtra, objClerk, False, iReceiptPrinterNo, 0, True, 0, lCurrentTransNo, cPrinting.eNumTaxFormat.eNormal, True, String.Empty, 0, Nothing, bUnattended, False, objThisEcr, eSendType, String.Empty, Not objTrans.WastageFlags.m_bDontShowPricesOnReceipt, Date.Now, bInterNetOK, String.Empty, String.Empty, objRearDisplay, objCCTVDevice, objSalesBroadcast, 0, True, False)
    End Function


End Class
