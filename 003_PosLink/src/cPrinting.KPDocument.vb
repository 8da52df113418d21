' Builds kitchen printer documents in two ways: from a live transaction, where the caller supplies
' item lines one at a time, or from a stored KV document record, which is printed in a single
' call. CreateKPDoc makes a new cPrintDocument for one kitchen printer. It takes the printer's
' options from the KP/KV options cache and the global flags, then writes the banner lines, the
' header and a clerk/time line. OutPutKPLine then appends one PLU line at a time to that document.
' It gets the text styling from GetPrinterFlags and raises the highest print group status kept in
' the shared cSendToKPsResult. OutPutKPLine adds nothing while PrintDoc is Nothing, so CreateKPDoc
' has to have built the document first. PrintKVDoc builds its header, detail lines and footer from
' a cKVDocHeadRec, then prints straight away.
Imports Microsoft.VisualBasic.ControlChars

Partial Public Class cPrinting

    ''' <summary>
    ''' Sets the ByRef PrintDoc to a new document only when objTransaction is set. With no
    ''' transaction, the caller's PrintDoc is left as it was, which OutPutKPLine then treats as
    ''' "nothing to print to". Lines are added in a fixed order: the TRAINING, WASTAGE and PRIORITY
    ''' banners in that order (each only when its condition holds, each after a blank line), then
    ''' the header from PrintKPHeader, then the clerk/time line, then a closing blank line.
    ''' </summary>
    Private Shared Sub CreateKPDoc(ByRef PrintDoc As cPrintDocument, _
                                   ByVal lPrinterNo As Long, _
                                   ByRef objTransaction As EposDatabase.cTransaction, _
                                   ByVal lInterVal As Long, _
                                   ByVal k As Integer, _
                                   ByVal szCurrentIntervalTest As String, _
                                   ByVal bPrintIntervalsOnly As Boolean, _
                                   ByVal lIntervalBillNo As Long, _
                                   ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                   ByVal szWebOrderTextDescription As String, _
                                   ByVal objSeatingAreaRec As EposDatabase.cSeatingAreasRec, _
                                   ByRef rstKpKvOptions As EposDatabase.cKPKVOptions, _
                                   ByVal szCurrencySymbol As String, _
                                   ByVal szDeliveryLocation As String)

        Dim objTI As EposDatabase.cTransItem
        Dim LineRec As cPrintDocLine
        Dim objFoundCacheRec As EposDatabase.cKPKVOptions.cKPKVOptionsRec

        If Not objTransaction Is Nothing Then
            ' Looks up the options for KP printer k. This may return Nothing; in that case the
            ' category, consolidate and seat-order settings below are not assigned and keep
            ' whatever cPrintDocument starts with.
            objFoundCacheRec = rstKpKvOptions.FindCache(EposDatabase.cKPKVOptions.ePrinterRecType.eKpPrinter, k)
            PrintDoc = New cPrintDocument
            PrintDoc.PrinterNo = lPrinterNo
            PrintDoc.CurrencyChar = szCurrencySymbol
            ' k is both the cache key above and the number shown in the document description, so
            ' "KP Document 3" matches options record 3.
            PrintDoc.DocDesc = "KP Document " & k

            PrintDoc.PrintTicketCounterOnLabels = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.PrintTicketCounterOnLabels)

            If Not objFoundCacheRec Is Nothing Then
                PrintDoc.WantKPCats = objFoundCacheRec.GetFlag(EposDatabase.cKPKVOptions.cKPKVOptionsRec.eFlags1.KpCategory)
                PrintDoc.WantKPConsolidate = objFoundCacheRec.GetFlag(EposDatabase.cKPKVOptions.cKPKVOptionsRec.eFlags1.KpConsolidate)
                PrintDoc.KpSeatsInSeatingNumberOrder = objFoundCacheRec.GetFlag(EposDatabase.cKPKVOptions.cKPKVOptionsRec.eFlags1.KpSeatsInSeatingNumberOrder)
            End If

            PrintDoc.KPCorrectionsInRed = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.ShowCorrectionsInRed)
            PrintDoc.WeightString = EposDatabase.cGlobalOptions.GetOption.WeightString

            PrintDoc.BillNo = objTransaction.BillNo
            PrintDoc.PrintBillNo = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.KpPrintBillNo)
            PrintDoc.TrackName = objTransaction.TrackName
            PrintDoc.DeliveryLocation = szDeliveryLocation
            ' Track name printing is forced on for every KP document here and does not depend on
            ' any flag.
            PrintDoc.PrintTrackName = True

            PrintDoc.WebOrderNo = objTransaction.WebOrderNo 'v4.14 Added
            PrintDoc.WebOrderDisplayNo = objTransaction.WebOrderDisplayNo 'v5.6 Added
            PrintDoc.WebOrderName = objTransaction.WebOrderName 'v4.14 Added
            PrintDoc.WebOrderNamePrintFlags = objTransaction.WebOrderNamePrintFlags
            PrintDoc.WebOrderPhone = objTransaction.WebOrderPhone 'v4.14 Added
            PrintDoc.TrackNumber = objTransaction.TrackNumber 'v5.7 Added
            PrintDoc.LoyaltyCustomer = objTransaction.LoyaltyCustomerName() 'v5.5 Added

            ' Uses the last mobile number line, so a later entry replaces an earlier one. If that
            ' last line has been error-corrected, no mobile number is set, even when an earlier
            ' uncorrected line exists.
            objTI = objTransaction.GetLastLineItem(EposDatabase.cTransItem.eLineTypes.MobileNo)
            If Not objTI Is Nothing Then
                If objTI.ErrorCorrected = False Then
                    PrintDoc.MobileNo = objTI.Description
                End If
            End If

            ' For the pager, GetLineItem is used rather than the last-item lookup. The pager
            ' number comes from the line's Offset and the order GUID from StringData1. Both are
            ' skipped when the line was error-corrected.
            objTI = objTransaction.GetLineItem(EposDatabase.cTransItem.eLineTypes.SendToPager)
            If Not objTI Is Nothing Then
                If objTI.ErrorCorrected = False Then
                    PrintDoc.PagerNo = objTI.Offset
                    PrintDoc.PagerOrderGUID = objTI.StringData1
                End If
            End If

            ' if a training track print training
            If objTransaction.TrainingTrack = True Then
                ' Each banner is its own line and is added independently. A transaction that is
                ' both training and priority gets two banners, TRAINING first.
                PrintDoc.AddBlankLine()
                LineRec = New cPrintDocLine
                LineRec.AddLine(EposDatabase.cUsrTxt.Txt("TRAINING"), cPrintDocLine.enumJustify.eCentre, True, False, True, True, False, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                PrintDoc.AddLine = LineRec
            End If

            ' SF3754
            ' WASTAGE
            If objTransaction.WastageFlags.IsWastage = True Then
                PrintDoc.AddBlankLine()
                LineRec = New cPrintDocLine
                LineRec.AddLine(EposDatabase.cUsrTxt.Txt("WASTAGE"), cPrintDocLine.enumJustify.eCentre, True, False, True, True, False, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                PrintDoc.AddLine = LineRec
            End If

            If objTransaction.PriorityOrder = True Then
                PrintDoc.AddBlankLine()
                LineRec = New cPrintDocLine
                LineRec.AddLine(EposDatabase.cUsrTxt.Txt("** PRIORITY **"), cPrintDocLine.enumJustify.eCentre, True, False, True, True, False, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                PrintDoc.AddLine = LineRec
            End If

            ' Header(Tkt, Track#, Table/Tab + seat area) / Trackset (L/R)
            PrintKPHeader(objTransaction, PrintDoc, lInterVal, szCurrentIntervalTest, bPrintIntervalsOnly, lIntervalBillNo, szWebOrderTextDescription, objSeatingAreaRec, objFoundCacheRec)

            ' The clerk/time line is always written, after the header, with the current time. When
            ' there is no clerk, the name is empty but the time still prints.
            If Not objCurrentClerk Is Nothing Then
                LineRec = New cPrintDocLine
                LineRec.AddKPClerkTime(objCurrentClerk.Description, Date.Now)
                PrintDoc.AddLine = LineRec
            Else
                LineRec = New cPrintDocLine
                LineRec.AddKPClerkTime(String.Empty, Date.Now)
                PrintDoc.AddLine = LineRec
            End If

            ' Separates the header block from the item lines that OutPutKPLine appends next.
            PrintDoc.AddBlankLine()
        End If
    End Sub

    ''' <summary>
    ''' Works out the KP text styling for one PLU. All five ByRef outputs are cleared first, so a
    ''' Nothing PLU record gives all-False. Condiments take the PLU's "WhenCondiment" flag set and
    ''' the KPPrintCond* global options; other items take the normal set and the KPPrintNormal*
    ''' options. Global options can only switch a style on: if the PLU has PrintDblHeight False and
    ''' KPPrintNormalDblHeight is True, the result is double height.
    ''' </summary>
    Private Shared Sub GetPrinterFlags(ByVal objPluRec As EposDatabase.cPluRec, ByVal bSoldAsCondiment As Boolean, ByRef bDblHeight As Boolean, ByRef bDblWidth As Boolean, ByRef bRed As Boolean, ByRef bBold As Boolean, ByRef bAddToStats As Boolean, ByVal bIsRefund As Boolean)
        bDblHeight = False
        bDblWidth = False
        bRed = False
        bBold = False
        bAddToStats = False

        If Not objPluRec Is Nothing Then
            ' The stats flag comes from the PLU for condiments and non-condiments alike, and no
            ' global option changes it.
            bAddToStats = objPluRec.m_bAddToKVStats
            If Not bSoldAsCondiment Then
                bDblHeight = objPluRec.PrinterControlFlags.PrintDblHeight
                bDblWidth = objPluRec.PrinterControlFlags.PrintDblWidth
                bRed = objPluRec.PrinterControlFlags.PrintInRedOnKP
                bBold = objPluRec.PrinterControlFlags.PrintInBoldOnKP
                ' v5.1.
                If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.KPPrintNormalDblHeight) = True Then
                    bDblHeight = True
                End If
                If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.KPPrintNormalDblWidth) = True Then
                    bDblWidth = True
                End If
                If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.KPPrintNormalRed) = True Then
                    bRed = True
                End If
                If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.KPPrintNormalBold) = True Then
                    bBold = True
                End If
            Else
                bDblHeight = objPluRec.PrinterControlFlags.PrintDblHeightWhenCondiment
                bDblWidth = objPluRec.PrinterControlFlags.PrintDblWidthWhenCondiment
                bRed = objPluRec.PrinterControlFlags.PrintInRedOnKPWhenCondiment
                bBold = objPluRec.PrinterControlFlags.PrintInBoldOnKPWhenCondiment
                ' v5.1.
                If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.KPPrintCondDblHeight) = True Then
                    bDblHeight = True
                End If
                If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.KPPrintCondDblWidth) = True Then
                    bDblWidth = True
                End If
                If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.KPPrintCondRed) = True Then
                    bRed = True
                End If
                If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.KPPrintCondBold) = True Then
                    bBold = True
                End If
            End If

            'Sycronising with 5.14.0
            'If the flag is false or No modification is made here
            '1.If Item is selected as refund then we will check to see if we should print in red
            '	then we will mark it as red.
            '2.If it is a normal refund and print in red option is set then again we shall set red=true
            'so everythin only enters into this Loop if the Global flag is set true else not modification
            If bRed = False Then
                ' Red for refunds is a fallback. It applies only when nothing above already set
                ' red, the line is refunded and ShowCorrectionsInRed is on. It sits inside the PLU
                ' check, so a refund with no PLU record is never turned red.
                If bIsRefund = True Then
                    If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.ShowCorrectionsInRed) Then
                        bRed = True
                    End If
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Appends one transaction line to PrintDoc. Only PLU line types produce output; every other
    ''' line type, or a Nothing PrintDoc, adds nothing. iTransLine must be TransLine's index in
    ''' arrPLUItems, because the condiment look-ahead below reads the next entry by that index.
    ''' </summary>
    Private Shared Sub OutPutKPLine(ByRef PrintDoc As cPrintDocument, _
                                ByRef arrPLUItems As ArrayList, _
                                ByVal TransLine As EposDatabase.cTransItem, _
                                ByRef objRes As cPrinting.cSendToKPsResult, _
                                ByVal iTransLine As Integer, _
                                ByVal iKPNo As Integer, _
                                ByVal bOnlyPrintKPQtyGreaterThan1 As Boolean, _
                                ByVal bOnlyPrintKPCondimentQtyGreaterThan1 As Boolean, _
                                ByRef rstKpKvOptions As EposDatabase.cKPKVOptions, _
                                ByVal szCurrencySymbol As String)

        Dim LineRec As cPrintDocLine
        Dim objPrintGroup As New EposDatabase.cPrintGroup
        Dim objPrintGroupRec As EposDatabase.cPrintGroupRec
        Dim objPlu As New EposDatabase.cPlu
        Dim objPLURec As EposDatabase.cPluRec
        Dim bAddSingleLine As Boolean = False
        Dim objFoundCacheRec As EposDatabase.cKPKVOptions.cKPKVOptionsRec
        Dim bPrintIfForced As Boolean = False

        If Not PrintDoc Is Nothing Then
            ' The printer options are looked up again on every call using iKPNo. When no record
            ' exists, bPrintIfForced stays False and the priority printer rule below can apply.
            objFoundCacheRec = rstKpKvOptions.FindCache(EposDatabase.cKPKVOptions.ePrinterRecType.eKpPrinter, iKPNo)
            If Not objFoundCacheRec Is Nothing Then
                bPrintIfForced = objFoundCacheRec.GetFlag(EposDatabase.cKPKVOptions.cKPKVOptionsRec.eFlags1.KpPrintIfForced)
            End If
            LineRec = New cPrintDocLine
            Dim bPrintDblHeight As Boolean = False
            Dim bPrintDblWidth As Boolean = False
            Dim bPrintRed As Boolean = False
            Dim bPrintBold As Boolean = False
            Dim bAddToStats As Boolean = False

            ' The Lines that SendToKP Processed are not exactly ALL the lines in Print Doc Lines
            ' iTransLine 0 follow to N which is the same iteration as the list from the transaction.
            ' This is handy so that we can quickly find the related transactions line.

            If TransLine.LineType = EposDatabase.cTransItem.eLineTypes.PLU Then

                'v5.14.0 Copying this from Trunk(7.0.9) better Pos Printer reporting
                'raised a checkpoint for printer before we invoke the print method for the document
                If TransLine.PrinterGroup > 0 Then
                    ' objRes is shared across all lines of the send and keeps only the largest
                    ' group status seen. For example, if it holds 1 and this group reports 2, it
                    ' becomes 2; a later group reporting 1 leaves it at 2. A PrinterGroup of 0, or
                    ' a group missing from the cache, is skipped.
                    objPrintGroupRec = objPrintGroup.FindCache(TransLine.PrinterGroup)
                    If Not objPrintGroupRec Is Nothing Then
                        ' Update out global print group status value if this group's status is considered more important
                        If objPrintGroupRec.ResStatusCode > objRes.m_eHighPrintGroupStatus Then
                            objRes.m_eHighPrintGroupStatus = objPrintGroupRec.ResStatusCode
                        End If
                    End If
                End If

                ' The PLU is found by the line's Offset. If it is not in the cache,
                ' GetPrinterFlags is not called and every style flag stays False.
                objPLURec = objPlu.FindCache(TransLine.Offset)
                If Not objPLURec Is Nothing Then
                    GetPrinterFlags(objPLURec, TransLine.SoldAsCondiment, bPrintDblHeight, bPrintDblWidth, bPrintRed, bPrintBold, bAddToStats, TransLine.Refunded)
                    ' if not forced to go to this KP then check priority KP's or discard (if priority KP is set)
                    If iKPNo <> 0 AndAlso bPrintIfForced = False AndAlso objPLURec.KPPriorityPrinter > 0 AndAlso objPLURec.KPPriorityPrinter <> iKPNo Then
                        bPrintDblHeight = False
                        bPrintDblWidth = False
                        bPrintRed = False
                    End If
                End If

                ' The single-line flag stays True unless the next entry in arrPLUItems is a
                ' condiment. The index check means the last item (iTransLine 4 of 5) has no
                ' look-ahead and keeps True. Entries are cast to cTransItem, so the list must hold
                ' only that type.
                bAddSingleLine = True
                If iTransLine < arrPLUItems.Count - 1 Then ' v4.9 ; Fixed Index out of range exeption
                    If CType(arrPLUItems(iTransLine + 1), EposDatabase.cTransItem).SoldAsCondiment = True Then
                        bAddSingleLine = False
                    End If
                End If

                LineRec.AddKPItem(szCurrencySymbol, TransLine.KPDescription, TransLine.KPSendQty, TransLine.TotalValue, TransLine.SoldAsCondiment, TransLine.PrinterGroup, TransLine.Offset, _
                TransLine.ErrorCorrected, TransLine.CompedItem, TransLine.RefundType, TransLine.ModifierNo, TransLine.HasCondiments, bPrintDblHeight, bPrintDblWidth, bPrintRed, bOnlyPrintKPQtyGreaterThan1, bPrintBold, bOnlyPrintKPCondimentQtyGreaterThan1, bAddSingleLine, TransLine.PluWeight, _
                TransLine.SeatNo, TransLine.AdHocCondiment, CDbl(TransLine.CompValue), TransLine.TotalValueIgnoreComps)

                ' The line, linked and main PLU keys are copied so the document can relate
                ' condiment and modifier lines back to their items. MainPLUKey is set only when
                ' the line has a MainPlu.
                LineRec.LineKey = TransLine.LineKey
                LineRec.LinkedLineKey = TransLine.LinkedLineKey
                If Not TransLine.MainPlu Is Nothing Then
                    LineRec.MainPLUKey = TransLine.MainPlu.LineKey
                End If
                PrintDoc.AddLine = LineRec
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds and prints a kitchen document from a stored KV record. Returns False without printing
    ''' when objHeaderRec is Nothing; otherwise it returns printDoc.Print's result. Unlike
    ''' CreateKPDoc, the category, consolidate, seat-order, red-correction and bill number options
    ''' are fixed to True, not read from the printer cache.
    ''' </summary>
    Public Shared Function PrintKVDoc(ByVal szAppPath As String, ByVal lPrinterNo As Long, ByVal objThisEcr As EposDatabase.cECRRec, ByVal objHeaderRec As cKVDocument.cKVDocHeadRec) As Boolean
        Dim blnRet As Boolean = False
        If Not objHeaderRec Is Nothing Then
            Dim objCurrency As New EposDatabase.cGlobalSettings
            ' The currency symbol comes from the global currency settings, not from a caller
            ' parameter, and is used both for the document and for every detail line.
            Dim ci As EposDatabase.cGlobalSettings.cCurrencySettings = CType(objCurrency.GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.eCurrencySettings), EposDatabase.cGlobalSettings.cCurrencySettings)
            Dim printDoc As New cPrintDocument
            printDoc.PrinterNo = lPrinterNo
            printDoc.CurrencyChar = ci.CurrencySymbol

            printDoc.WantKPCats = True
            printDoc.WantKPConsolidate = True
            printDoc.KpSeatsInSeatingNumberOrder = True
            printDoc.KPCorrectionsInRed = True
            printDoc.BillNo = objHeaderRec.m_lBillNo
            printDoc.PrintBillNo = True
            printDoc.TrackName = objHeaderRec.TrackName
            printDoc.PrintTrackName = True
            printDoc.SendLogo = False
            printDoc.PrintTicketCounterOnLabels = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.PrintTicketCounterOnLabels)

            Dim objLineRec As cPrintDocLine
            ' if a training track print training
            If objHeaderRec.m_eSaleType = cKVDocument.cKVDocHeadRec.eSalesType.eTraining Then

                printDoc.AddBlankLine()
                objLineRec = New cPrintDocLine
                objLineRec.AddLine(EposDatabase.cUsrTxt.Txt("TRAINING"), cPrintDocLine.enumJustify.eCentre, True, False, True, True, False, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                printDoc.AddLine = objLineRec

            End If

            'Header(Tkt, track#, Table/Tab / Trackset (L/R)
            Dim bDashesPrinted As Boolean = True
            ' bDashesPrinted starts True, which here means no opening rule has been drawn yet. The
            ' first header field that appears draws the dashes and sets it False. Every later
            ' field then skips the dashes, and the closing rule further down is drawn only when at
            ' least one field appeared. For example, table 12 with 4 covers gives dashes, Table,
            ' Covers, dashes; with no fields at all, no dashes are printed.
            If objHeaderRec.m_eTransType = cKVDocument.cKVDocHeadRec.eTrackType.eTable Then
                If bDashesPrinted Then
                    objLineRec = New cPrintDocLine
                    objLineRec.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                    objLineRec.KPLineType = cPrintDocLine.eKPLineType.eHeader
                    printDoc.AddLine = objLineRec
                    bDashesPrinted = False
                End If

                objLineRec = New cPrintDocLine
                ' The table number is the record's transaction offset, passed both as text and as
                ' a number.
                objLineRec.AddTableLine(EposDatabase.cUsrTxt.Txt("Table") & ":", CStr(objHeaderRec.m_lTransOffset), CLng(objHeaderRec.m_lTransOffset), False, True, True)
                objLineRec.KPLineType = cPrintDocLine.eKPLineType.eHeader
                printDoc.AddLine = objLineRec
            End If

            ' A tab line is printed only when the order number differs from the offset, so an
            ' order whose number equals its tab number shows no Tab line.
            If objHeaderRec.m_eTransType = cKVDocument.cKVDocHeadRec.eTrackType.eTab AndAlso objHeaderRec.m_lOrderNo <> objHeaderRec.m_lTransOffset Then
                If bDashesPrinted Then
                    objLineRec = New cPrintDocLine
                    objLineRec.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                    objLineRec.KPLineType = cPrintDocLine.eKPLineType.eHeader
                    printDoc.AddLine = objLineRec
                    bDashesPrinted = False
                End If

                objLineRec = New cPrintDocLine
                objLineRec.AddTabLine(EposDatabase.cUsrTxt.Txt("Tab") & ":", objHeaderRec.m_lTransOffset, False, True, True)
                objLineRec.KPLineType = cPrintDocLine.eKPLineType.eHeader
                printDoc.AddLine = objLineRec
            End If

            ' Zero or negative covers print no covers line.
            If objHeaderRec.m_iCovers > 0 Then
                If bDashesPrinted Then
                    objLineRec = New cPrintDocLine
                    objLineRec.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                    objLineRec.KPLineType = cPrintDocLine.eKPLineType.eHeader
                    printDoc.AddLine = objLineRec
                    bDashesPrinted = False
                End If

                objLineRec = New cPrintDocLine
                objLineRec.AddCoversLine(EposDatabase.cUsrTxt.Txt("Covers") & ":", objHeaderRec.m_iCovers, False)
                objLineRec.KPLineType = cPrintDocLine.eKPLineType.eHeader
                printDoc.AddLine = objLineRec
            End If

            If objHeaderRec.SeatingAreaDescription.Length > 0 Then
                If bDashesPrinted Then
                    objLineRec = New cPrintDocLine
                    objLineRec.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                    objLineRec.KPLineType = cPrintDocLine.eKPLineType.eHeader
                    printDoc.AddLine = objLineRec
                    bDashesPrinted = False
                End If

                objLineRec = New cPrintDocLine

                ' The seat area is always printed without the left/right trackset split, since
                ' both flags are passed as False.
                Dim bLeftRightLine As Boolean = False
                Dim bLeftRight As Boolean = False
                objLineRec.AddSeatAreaLine(objHeaderRec.SeatingAreaDescription, bLeftRightLine, bLeftRight)
                objLineRec.KPLineType = cPrintDocLine.eKPLineType.eHeader
                printDoc.AddLine = objLineRec
            End If

            If objHeaderRec.TrackName.Length > 0 Then
                If bDashesPrinted Then
                    objLineRec = New cPrintDocLine
                    objLineRec.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                    objLineRec.KPLineType = cPrintDocLine.eKPLineType.eHeader
                    printDoc.AddLine = objLineRec
                    bDashesPrinted = False
                End If

                objLineRec = New cPrintDocLine
                objLineRec.AddTrackNameLine(objHeaderRec.TrackName)
                objLineRec.KPLineType = cPrintDocLine.eKPLineType.eHeader
                printDoc.AddLine = objLineRec
            End If

            ' A bill line is printed only for a positive bill number, although PrintBillNo above
            ' is always True.
            If objHeaderRec.m_lBillNo > 0 Then
                If bDashesPrinted Then
                    objLineRec = New cPrintDocLine
                    objLineRec.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                    objLineRec.KPLineType = cPrintDocLine.eKPLineType.eHeader
                    printDoc.AddLine = objLineRec
                    bDashesPrinted = False
                End If

                objLineRec = New cPrintDocLine
                objLineRec.AddBillNoLine(EposDatabase.cUsrTxt.Txt("Bill") & ":", objHeaderRec.m_lBillNo, True)
                objLineRec.KPLineType = cPrintDocLine.eKPLineType.eHeader
                printDoc.AddLine = objLineRec
            End If

            If objHeaderRec.DeliveryLocation.Length > 0 Then
                If bDashesPrinted Then
                    objLineRec = New cPrintDocLine
                    objLineRec.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                    objLineRec.KPLineType = cPrintDocLine.eKPLineType.eHeader
                    printDoc.AddLine = objLineRec
                    bDashesPrinted = False
                End If

                objLineRec = New cPrintDocLine
                objLineRec.AddSeatDeliveryLocationLine(objHeaderRec.DeliveryLocation, False, False)
                objLineRec.KPLineType = cPrintDocLine.eKPLineType.eHeader
                printDoc.AddLine = objLineRec
            End If

            ' Closes the header block, but only when at least one field above opened it.
            If bDashesPrinted = False Then
                objLineRec = New cPrintDocLine
                objLineRec.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                objLineRec.KPLineType = cPrintDocLine.eKPLineType.eHeader
                printDoc.AddLine = objLineRec
            End If

            ' Unlike CreateKPDoc, the time shown is the ticket's arrival time, not the current
            ' time, and the line is left out entirely when the clerk description is empty.
            If objHeaderRec.ClerkDescription.Length > 0 Then
                Dim LineRec As New cPrintDocLine
                LineRec.AddKPClerkTime(objHeaderRec.ClerkDescription, objHeaderRec.m_objTicketArivalTime.MakeDate)
                printDoc.AddLine = LineRec
            End If
            printDoc.AddBlankLine()
            ' Each stored detail becomes one KP item, in the order GetLines returns them. Quantity
            ' goes through CInt, which rounds half to even, so 2.5 prints as 2 and 3.5 as 4.
            ' Value, comp and refund data are passed as zero or False, and the single-line flag is
            ' always False.
            For Each KVDet As cKVDocument.cKVDocDetRec In objHeaderRec.GetLines()
                Dim Output As New cPrintDocLine
                Output.AddKPItem(ci.CurrencySymbol, KVDet.m_szColText2, CInt(KVDet.m_dQty), 0, KVDet.CondimentItem, CInt(KVDet.m_lKPCat), KVDet.m_lLineOffset, _
                                KVDet.m_bErrorCorrected, False, 0, CInt(KVDet.m_lModifier), False, KVDet.DoubleHeight, _
                                KVDet.DoubleWidth, KVDet.Red, False, KVDet.Bold, False, False, _
                                KVDet.m_dWeight, KVDet.m_iSeatNo, False, 0, 0)
                printDoc.AddLine = Output
            Next

            printDoc.AddBlankLine()

            ' Footer lines are added only when the ECR record is present. Without it the document
            ' still prints, with no footer.
            If Not objThisEcr Is Nothing Then
                Dim szTop As String = objThisEcr.Description

                objLineRec = New cPrintDocLine
                objLineRec.AddKPFooterLine(szTop, cPrintDocLine.enumJustify.eCentre, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eFooters, False)
                objLineRec.KPLineType = cPrintDocLine.eKPLineType.eFooter
                printDoc.AddLine = objLineRec

                ' if a training track print training
                If objHeaderRec.m_eSaleType = cKVDocument.cKVDocHeadRec.eSalesType.eTraining Then
                    objLineRec = printDoc.AddBlankLine()
                    objLineRec.KPLineType = cPrintDocLine.eKPLineType.eFooter

                    objLineRec = New cPrintDocLine
                    objLineRec.AddKPFooterLine(EposDatabase.cUsrTxt.Txt("TRAINING"), cPrintDocLine.enumJustify.eCentre, True, False, True, True, False, cPrintDocLine.eTemplateLineType.eFooters, False)
                    objLineRec.KPLineType = cPrintDocLine.eKPLineType.eFooter
                    printDoc.AddLine = objLineRec
                End If

                ' Only clerk, table and tab track types give a suffix such as "TBL12"; any other
                ' type leaves it empty, so the date line ends in a bare "-".
                Dim szClerk As String = String.Empty
                Select Case objHeaderRec.m_eTransType
                    Case cKVDocument.cKVDocHeadRec.eTrackType.eClerk
                        szClerk = "CLK" & objHeaderRec.m_lTransOffset

                    Case cKVDocument.cKVDocHeadRec.eTrackType.eTable
                        szClerk = "TBL" & objHeaderRec.m_lTransOffset

                    Case cKVDocument.cKVDocHeadRec.eTrackType.eTab
                        szClerk = "TAB" & objHeaderRec.m_lTransOffset
                End Select

                Dim szDestClerk As String = CStr(objHeaderRec.m_lFromClerk)
                If objThisEcr Is Nothing = False Then
                    Dim szECR As String = CStr(objThisEcr.EcrNo)

                    ' PadLeft adds leading zeros but never shortens a value. ECR 7, from-clerk 12
                    ' and location "5" give "#007-012-0018-0005"; a five-digit location keeps all
                    ' five digits.
                    szECR = szECR.PadLeft(3, "0"c)
                    szDestClerk = szDestClerk.PadLeft(3, "0"c)
                    Dim szLocation As String = EposDatabase.cGlobalOptions.GetOption.LocationCode
                    szLocation = szLocation.PadLeft(4, "0"c)

                    objLineRec = New cPrintDocLine
                    objLineRec.AddKPFooterLine("#" & szECR & "-" & szDestClerk & "-0018-" & szLocation, cPrintDocLine.enumJustify.eCentre, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
                    objLineRec.KPLineType = cPrintDocLine.eKPLineType.eFooter
                    printDoc.AddLine = objLineRec
                End If

                objLineRec = New cPrintDocLine
                ' The closing footer line reads date, short time, "-", then the track suffix, for
                ' example date, time and "-TAB7" for tab 7.
                objLineRec.AddKPFooterLine(EposDatabase.cUtilities.FormatDateString(Date.Now, True, "/") & " " & Date.Now.ToShortTimeString & "-" & szClerk, cPrintDocLine.enumJustify.eCentre, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
                objLineRec.KPLineType = cPrintDocLine.eKPLineType.eFooter
                printDoc.AddLine = objLineRec
            End If
            blnRet = printDoc.Print(szAppPath, objThisEcr, False, Nothing, 1)
        End If
        Return blnRet
    End Function

End Class
