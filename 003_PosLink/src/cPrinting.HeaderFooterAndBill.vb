' Builds the printed sections of a receipt or bill: header, promotional, fiscal, bottom logo,
' footer, web-order details, adjustments and subtotals. Each section appends cPrintDocLine objects
' to a cPrintDocument the caller passes in, so the lines print in the order the caller invokes
' these routines. Most sections first check the print type and a global option flag to decide
' whether to print at all. When the printer-text-replaces-header option is on and the caller asks
' for EFT, the header, footer and registered text switch to their EFT variants and the promotional
' block is left out. PrintBill and PrintBillForSeat do no printing themselves and forward to
' PrintBillReceipt with bill-specific fixed arguments.
Imports EposDatabase
Imports EposDatabase.cUtilities
Imports EposDatabase.cGlobalFlags

Partial Public Class cPrinting

#Region "Print Header Text"

    ''' <summary>
    ''' Returns the number of header lines it appended. Returns zero when objPrintDoc is Nothing or
    ''' when the header flag for this print type is off.
    ''' </summary>
    Public Shared Function PrintHeaderText(ByRef objPrintDoc As cPrintDocument, ByVal eType As ePrintType, ByVal objThisEcr As cECRRec, ByRef objCurrentClerk As cClerkRec, bForEFT As Boolean) As Integer

        Dim iLineCount As Integer = 0

        If objPrintDoc IsNot Nothing Then

            Dim szLine As String = String.Empty
            Dim objLine As cPrintDocLine
            Dim bUseGlobalFlags As Boolean = True

            ' Bills follow the bill header flag, and receipts and any unlisted type follow the
            ' receipt header flag. Givex and EFT receipts always go on to print a header.
            Select Case eType
                Case ePrintType.eReceipt
                    bUseGlobalFlags = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eReceiptHeaderText)
                Case ePrintType.eBill
                    bUseGlobalFlags = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eBillHeaderText)
                Case ePrintType.eGivex
                    bUseGlobalFlags = True
                Case ePrintType.eEFTReceipt
                    bUseGlobalFlags = True
                Case Else
                    bUseGlobalFlags = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eReceiptHeaderText)
            End Select

            If bUseGlobalFlags Then

                If objThisEcr.OverrideGlobalFlagsReceipt Then
                    For lLine As Integer = 1 To 5

                        szLine = objThisEcr.GetReceiptHeaderText(lLine)

                        If szLine.Length > 0 Then
                            objLine = New cPrintDocLine
                            ' Each ECR header line is centred and has no extra styling flags set.
                            objLine.AddHeader(szLine, False, False, False,
                            cPrintDocLine.enumJustify.eCentre)

                            objPrintDoc.AddLine = objLine
                            iLineCount += 1
                        End If

                    Next

                Else ' use global
                    ' The EFT header text is used only when both the replacement option is on and
                    ' the caller passed bForEFT. Otherwise the ordinary receipt header is used.
                    ' The count is assigned rather than added because no lines have been counted
                    ' on this path yet.
                    If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ePrinterTextReplacesHeaderText) AndAlso bForEFT Then
                        iLineCount = AddPrinterTextLines(objPrintDoc, cPrinterTextHead.eNumTextType.eEFTReceiptHeader, False, 0, objCurrentClerk, String.Empty, String.Empty, Nothing, String.Empty, Nothing)
                    Else
                        iLineCount = AddPrinterTextLines(objPrintDoc, cPrinterTextHead.eNumTextType.eReceiptHeader, False, 0, objCurrentClerk, String.Empty, String.Empty, Nothing, String.Empty, Nothing)
                    End If
                End If
            End If
        End If

        Return iLineCount

    End Function

#End Region

#Region "Print Advert Text"
    ''' <summary>
    ''' Returns the number of promotional lines appended, or zero when the flag for this print type
    ''' is off. Bills use the bill promotional flag, and receipts and any other type use the receipt
    ''' flag.
    ''' </summary>
    Public Shared Function PrintAdvertText(ByRef objPrintDoc As cPrintDocument, ByVal eType As ePrintType, ByRef objCurrentClerk As cClerkRec, bForEFT As Boolean) As Integer

        Dim iLineCount As Integer = 0
        Dim bUseGlobalFlags As Boolean = True

        Select Case eType
            Case ePrintType.eReceipt
                bUseGlobalFlags = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eReceiptPromotionalText)
            Case ePrintType.eBill
                bUseGlobalFlags = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eBillTempPromotionalText)
            Case Else
                bUseGlobalFlags = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eReceiptPromotionalText)
        End Select

        If bUseGlobalFlags Then
            ' On an EFT print with the replacement option on, no promotional text is added at all
            ' and the function returns zero.
            If GetOption(eFlagOptions.ePrinterTextReplacesHeaderText) AndAlso bForEFT Then
                iLineCount = 0
            Else
                iLineCount = AddPrinterTextLines(objPrintDoc, cPrinterTextHead.eNumTextType.ePromoText, True, 0, objCurrentClerk, String.Empty, String.Empty, Nothing, String.Empty, Nothing)
            End If
        End If

        Return iLineCount

    End Function
#End Region

#Region "Print Fiscal Data"
    ''' <summary>
    ''' Adds the fiscal QR code and the fiscal message stored on the transaction item at
    ''' iTransactionPos. It returns without printing if the transaction is Nothing or has no item at
    ''' that position.
    ''' </summary>
    Public Shared Sub PrintFiscalData(ByRef objPrintDoc As cPrintDocument, objTrans As cTransaction,
        iTransactionPos As Integer)

        If objTrans Is Nothing Then Exit Sub

        Dim objTransItem As cTransactionItems = Nothing

        objTransItem = objTrans.GetTransactionObject(iTransactionPos)

        If objTransItem Is Nothing Then Exit Sub

        ' The QR code and the message are independent of each other: each is added only when its
        ' own string is non-empty, so an item may print either one, both or neither. The QR code
        ' is centred with a size argument of 4.
        If objTransItem.FiscalQrCodeDataString.Length > 0 Then
            objPrintDoc.AddQRCode(objTransItem.FiscalQrCodeDataString, cPrintDocLine.enumJustify.eCentre, 4)
        End If

        If objTransItem.FiscalPrintMessage.Length > 0 Then

            Dim objLine As New cPrintDocLine
            ' The fiscal message is added as a centred footer line.
            objLine.AddFooter(objTransItem.FiscalPrintMessage, False, False, False,
            cPrintDocLine.enumJustify.eCentre, True)
            objPrintDoc.AddLine = objLine
        End If

    End Sub
#End Region

#Region "Print Bottom Logo"
    ''' <summary>
    ''' Adds a centred image only when the document exists and the file is found on disk. A missing
    ''' logo file is skipped silently.
    ''' </summary>
    Public Shared Sub PrintBottomLogo(ByRef objPrintDoc As cPrintDocument, szFile As String)

        If objPrintDoc Is Nothing Then Exit Sub

        If Not FileExists(szFile) Then Exit Sub

        objPrintDoc.AddImage(szFile, cPrintDocLine.enumJustify.eCentre)

    End Sub
#End Region

#Region "Print Footer Text"
    ''' <summary>
    ''' Prints two blocks in order, the footer text and then the registered-site text, each
    ''' controlled by its own flag. It returns the sum of their line counts; for example, 3 footer
    ''' lines and 2 registered lines return 5. dRoundedSaleTotal is passed to both printer-text
    ''' calls.
    ''' </summary>
    Public Shared Function PrintFooterText(ByRef objPrintDoc As cPrintDocument,
        ByVal eType As ePrintType,
        ByVal dRoundedSaleTotal As Double,
        ByRef objClerk As cClerkRec, bForEFT As Boolean) As Integer

        Dim iLineCount As Integer = 0
        Dim iClubCardTextLines As Integer = 0
        Dim bUseGlobalFlags As Boolean = True

        Select Case eType
            Case ePrintType.eReceipt
                ' Bills use the bill footer flag, and receipts and any unlisted type use the
                ' receipt footer flag.
                bUseGlobalFlags = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eReceiptFooterText)
            Case ePrintType.eBill
                bUseGlobalFlags = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eBillFooterText)
            Case Else
                bUseGlobalFlags = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eReceiptFooterText)
        End Select

        If bUseGlobalFlags Then
            If GetOption(eFlagOptions.ePrinterTextReplacesHeaderText) AndAlso bForEFT Then
                ' The EFT footer variant is chosen under the same condition as the EFT header: the
                ' replacement option is on and bForEFT is True.
                iLineCount = AddPrinterTextLines(objPrintDoc, cPrinterTextHead.eNumTextType.eEFTReceiptFooter, True, dRoundedSaleTotal, objClerk, String.Empty, String.Empty, Nothing, String.Empty, Nothing)
            Else
                iLineCount = AddPrinterTextLines(objPrintDoc, cPrinterTextHead.eNumTextType.eReceiptFooter, True, dRoundedSaleTotal, objClerk, String.Empty, String.Empty, Nothing, String.Empty, Nothing)
            End If
        End If


        ' bUseGlobalFlags is reassigned here, so the footer decision has no effect on whether the
        ' registered text prints.
        Select Case eType
            Case ePrintType.eReceipt
                bUseGlobalFlags = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eRegisteredSiteText)
            Case ePrintType.eBill
                bUseGlobalFlags = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eBillRegisteredText)
            Case Else
                bUseGlobalFlags = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eRegisteredSiteText)
        End Select

        If bUseGlobalFlags Then
            If GetOption(eFlagOptions.ePrinterTextReplacesHeaderText) AndAlso bForEFT Then
                ' The registered-text lines are added to the footer count with += rather than
                ' replacing it.
                iLineCount += AddPrinterTextLines(objPrintDoc, cPrinterTextHead.eNumTextType.eEFTReceiptRegistered, True, dRoundedSaleTotal, objClerk, String.Empty, String.Empty, Nothing, String.Empty, Nothing)
            Else
                iLineCount += AddPrinterTextLines(objPrintDoc, cPrinterTextHead.eNumTextType.eReceiptRegistered, True, dRoundedSaleTotal, objClerk, String.Empty, String.Empty, Nothing, String.Empty, Nothing)
            End If
        End If

        Return iLineCount + iClubCardTextLines

    End Function
#End Region


#Region "Print Bill"
    ''' <summary>
    ''' Forwards to PrintBillReceipt with the print type fixed to eBill, seat 0, the current time,
    ''' normal tax format and empty strings for the text arguments. The caller's
    ''' bCalcSubTotalAdjustments and bForEFT are passed through as the last two arguments.
    ''' </summary>
    Public Shared Function PrintBill(ByRef objJournal As CustomControl.CustomJournal,
                                        ByRef objTrans As cTransaction,
                                        lNumberofBills As Integer,
                                        bPrintBarCodeBillNo As Boolean,
                                        ByRef objClerk As cClerkRec,
                                        bReturnPrintDocOnly As Boolean,
                                        eStubOptions As eStubPrintOptions,
                                        bPrintOnThread As Boolean,
                                        iReceiptPrinterNo As Integer,
                                        lClerkManagerOverride As Long,
                                        ByRef objRearForm As CustomControl.frmRearScreen,
                                        bUnattended As Boolean,
                                        bPreview As Boolean,
                                        objThisEcr As cECRRec,
                                        eSendType As eNumSendType,
                                        bInternetOK As Boolean,
                                        objRearDisplay As cRearDisplay,
                                        objCCTVDevice As cCCTVDevice,
                                        objSalesBroadcast As cSalesBroadcast,
                                        bCalcSubTotalAdjustments As Boolean,
                                        bForEFT As Boolean) _
                                            As cPrintResult


        Return PrintBillReceipt(objJournal, objTrans, ePrintType.eBill,
                                    lNumberofBills, bPrintBarCodeBillNo, False, True, False,
                                    objClerk, bReturnPrintDocOnly, iReceiptPrinterNo, eStubOptions, bPrintOnThread, 0, 0,
                                    eNumTaxFormat.eNormal, True, String.Empty, lClerkManagerOverride, objRearForm, bUnattended,
                                    bPreview, objThisEcr, eSendType, String.Empty, True, Date.Now, bInternetOK, String.Empty,
                                    String.Empty, objRearDisplay, objCCTVDevice, objSalesBroadcast, 0, bCalcSubTotalAdjustments, bForEFT)
    End Function

    ''' <summary>
    ''' Forwards to PrintBillReceipt the same way PrintBill does, with two differences. It passes
    ''' iSeatNo where PrintBill passes 0, and it fixes the last two arguments to True and False
    ''' instead of taking them from the caller.
    ''' </summary>
    Public Shared Function PrintBillForSeat(ByRef objJournal As CustomControl.CustomJournal,
                                       ByRef objTrans As cTransaction,
                                       lNumberofBills As Integer,
                                       bPrintBarCodeBillNo As Boolean,
                                       ByRef objClerk As cClerkRec,
                                       bReturnPrintDocOnly As Boolean,
                                       eStubOptions As eStubPrintOptions,
                                       bPrintOnThread As Boolean,
                                       iReceiptPrinterNo As Integer,
                                       lClerkManagerOverride As Long,
                                       ByRef objRearForm As CustomControl.frmRearScreen,
                                       bUnattended As Boolean,
                                       bPreview As Boolean,
                                       objThisEcr As cECRRec,
                                       eSendType As eNumSendType,
                                       bInternetOK As Boolean,
                                       objRearDisplay As cRearDisplay,
                                       objCCTVDevice As cCCTVDevice,
                                       objSalesBroadcast As cSalesBroadcast,
                                       iSeatNo As Integer) _
                                           As cPrintResult


        Return PrintBillReceipt(objJournal, objTrans, ePrintType.eBill,
                                    lNumberofBills, bPrintBarCodeBillNo, False, True, False,
                                    objClerk, bReturnPrintDocOnly, iReceiptPrinterNo, eStubOptions, bPrintOnThread, 0, 0,
                                    eNumTaxFormat.eNormal, True, String.Empty, lClerkManagerOverride, objRearForm, bUnattended,
                                    bPreview, objThisEcr, eSendType, String.Empty, True, Date.Now, bInternetOK, String.Empty,
                                    String.Empty, objRearDisplay, objCCTVDevice, objSalesBroadcast, iSeatNo, True, False)
    End Function


#End Region

#Region "Print Web Order Header"
    ''' <summary>
    ''' Appends the web order details in this order: order number, customer name, phone, delivery or
    ''' collection heading with its time, then any free-text lines. bNeedLine is passed ByRef. The
    ''' first section that prints adds a dashed separator and clears the flag, so only one separator
    ''' appears and the caller can see it was used.
    ''' </summary>
    Private Shared Sub PrintWebOrderHeader(ByRef objTrans As cTransaction, ByRef objPrintDoc As cPrintDocument,
        ByRef bNeedLine As Boolean,
        szWebOrderTextDescription As String, eType As ePrintType)

        Dim iLineCount As Integer = 0
        Dim objLine As cPrintDocLine

        Dim bUseGlobalFlags As Boolean = True

        ' On receipts, setting eWebOrderInformationOnReceipt suppresses the order number; on any
        ' other print type the number is always considered. The name and phone sections below
        ' follow the same pattern with their own flags.
        If eType = ePrintType.eReceipt Then
            If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eWebOrderInformationOnReceipt) Then
                bUseGlobalFlags = False
            End If
        End If

        If bUseGlobalFlags Then
            Dim szOrderNo As String = ""

            ' The display number takes precedence over the numeric number. For example, WebOrderNo
            ' 1234 with WebOrderDisplayNo "A12" prints "A12". A number of zero with an empty
            ' display number prints no order line.
            If objTrans.WebOrderNo > 0 Then
                szOrderNo = objTrans.WebOrderNo
            End If

            If objTrans.WebOrderDisplayNo.Length > 0 Then
                szOrderNo = objTrans.WebOrderDisplayNo
            End If

            If szOrderNo.Length > 0 Then

                If bNeedLine Then
                    objLine = New cPrintDocLine
                    objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                    objPrintDoc.AddLine = objLine
                    bNeedLine = False
                End If

                objLine = New cPrintDocLine

                ' The label is the caller's description followed by a colon, or the localised
                ' "Order" text when the caller passes an empty description.
                If szWebOrderTextDescription.Length > 0 Then
                    objLine.AddWebOrderLine(szWebOrderTextDescription & ":", szOrderNo, False, True, True)
                Else
                    objLine.AddWebOrderLine(cUsrTxt.Txt("Order") & ":", szOrderNo, False, True, True)
                End If
                objPrintDoc.AddLine = objLine
                iLineCount += 1
            End If
        End If


        bUseGlobalFlags = True

        If eType = ePrintType.eReceipt Then
            If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eWebOrderCustomerOnReceipt) Then
                bUseGlobalFlags = False
            End If
        End If


        If bUseGlobalFlags Then
            If objTrans.WebOrderName.Length > 0 Then
                If bNeedLine Then
                    objLine = New cPrintDocLine
                    objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                    objPrintDoc.AddLine = objLine
                    bNeedLine = False
                End If

                Dim bAddCD As Boolean = False
                Dim bBold As Boolean = False
                Dim bDouble As Boolean = False
                Dim bExtraDouble As Boolean = False

                Dim bAddMessagesAtStart As Boolean = False
                Dim bShowUserNumber As Boolean = False
                Dim bShowStoreNumber As Boolean = False
                Dim bShowMebershipNumber As Boolean = False
                Dim bShowOnAccount As Boolean = False
                Dim bShowAddress As Boolean = False
                Dim bShowPreviousAccount As Boolean = False
                Dim bShowOption3 As Boolean = False
                Dim bShowOption4 As Boolean = False
                Dim bBoldName As Boolean = False
                Dim bBoldOptions As Boolean = False
                Dim bBoldAddresses As Boolean = False

                ' The packed print flags for the name are unpacked into booleans. Only bAddCD,
                ' bBold, bDouble and bExtraDouble are used for the name line; the other unpacked
                ' values are not read here.
                cRecordset.ConvertDecimalToFlag(objTrans.WebOrderNamePrintFlags, bAddCD, bBold, bDouble, bExtraDouble,
                bAddMessagesAtStart, bShowUserNumber, bShowStoreNumber, bShowMebershipNumber, bShowOnAccount, bShowAddress,
                bShowPreviousAccount, bShowOption3, bShowOption4, bBoldName, bBoldOptions,
                bBoldAddresses)

                objLine = New cPrintDocLine
                objLine.AddLine(objTrans.WebOrderName, cPrintDocLine.enumJustify.eCentre, bBold, bDouble, bAddCD, bExtraDouble, False, cPrintDocLine.eTemplateLineType.eHeadings)
                objPrintDoc.AddLine = objLine
                iLineCount += 1
            End If

        End If

        bUseGlobalFlags = True

        If eType = ePrintType.eReceipt Then
            If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eWebOrderPhoneOnReceipt) Then
                bUseGlobalFlags = False
            End If
        End If


        If bUseGlobalFlags Then
            If objTrans.WebOrderPhone.Length > 0 Then
                If bNeedLine Then
                    objLine = New cPrintDocLine
                    objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                    objPrintDoc.AddLine = objLine
                    bNeedLine = False
                End If

                objLine = New cPrintDocLine
                ' The phone line is always centred with the same fixed styling and does not use
                ' the name's print flags.
                objLine.AddLine(objTrans.WebOrderPhone, cPrintDocLine.enumJustify.eCentre, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eHeadings)

                objPrintDoc.AddLine = objLine
                iLineCount += 1
            End If
        End If

        'Now we collect the delivery/collection info
        If objTrans.WebOrderCollectionTimeFrom.Year > 1900 Then
            ' This block runs only when the From time has a year above 1900; an earlier year is
            ' treated as no time set. It may add the separator if no earlier section printed one.
            If bNeedLine Then
                objLine = New cPrintDocLine
                objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                objPrintDoc.AddLine = objLine
                bNeedLine = False
            End If

            ' A Delivery or Collection heading is printed only for those two order types. Any
            ' other type gets the time lines with no heading.
            Select Case objTrans.WebOrderType
                Case cTransaction.eNumWebOrderType.eDelivery
                    objLine = New cPrintDocLine
                    objLine.AddLine("Delivery", cPrintDocLine.enumJustify.eCentre, True, True, True, False, False, cPrintDocLine.eTemplateLineType.eHeadings)
                    objPrintDoc.AddLine = objLine
                    iLineCount += 1
                Case cTransaction.eNumWebOrderType.eCollection
                    objLine = New cPrintDocLine
                    objLine.AddLine("Collection", cPrintDocLine.enumJustify.eCentre, True, True, True, False, False, cPrintDocLine.eTemplateLineType.eHeadings)
                    objPrintDoc.AddLine = objLine
                    iLineCount += 1
            End Select

            ' There are three cases. If From equals To, one line holds the date and the time. If
            ' To is set and differs, two lines print: the date, then the From and To times joined
            ' by a hyphen. If To is unset, a single date-and-time line prints, as in the first
            ' case.
            If objTrans.WebOrderCollectionTimeFrom = objTrans.WebOrderCollectionTimeTo Then
                objLine = New cPrintDocLine
                objLine.AddLine(MakeDate(objTrans.WebOrderCollectionTimeFrom) & " " & MakeShortTime(objTrans.WebOrderCollectionTimeFrom), cPrintDocLine.enumJustify.eCentre, True, True, True, False, False, cPrintDocLine.eTemplateLineType.eHeadings)
                objPrintDoc.AddLine = objLine
                iLineCount += 1
            ElseIf objTrans.WebOrderCollectionTimeTo.Year > 1900 Then
                objLine = New cPrintDocLine
                objLine.AddLine(MakeDate(objTrans.WebOrderCollectionTimeFrom), cPrintDocLine.enumJustify.eCentre, True, True, True, False, False, cPrintDocLine.eTemplateLineType.eHeadings)
                objPrintDoc.AddLine = objLine
                iLineCount += 1

                objLine = New cPrintDocLine
                objLine.AddLine(MakeShortTime(objTrans.WebOrderCollectionTimeFrom) & "-" & MakeShortTime(objTrans.WebOrderCollectionTimeTo), cPrintDocLine.enumJustify.eCentre, True, True, True, False, False, cPrintDocLine.eTemplateLineType.eHeadings)
                objPrintDoc.AddLine = objLine
                iLineCount += 1
            Else
                objLine = New cPrintDocLine
                objLine.AddLine(MakeDate(objTrans.WebOrderCollectionTimeFrom) & " " & MakeShortTime(objTrans.WebOrderCollectionTimeFrom), cPrintDocLine.enumJustify.eCentre, True, True, True, False, False, cPrintDocLine.eTemplateLineType.eHeadings)
                objPrintDoc.AddLine = objLine
                iLineCount += 1
            End If
        End If

        'extracted from order information which could be any text

        If objTrans.WebOrderText IsNot Nothing AndAlso objTrans.WebOrderText.Count > 0 Then
            ' Each non-empty entry is either plain text or four fields separated by character 31:
            ' the text, then three boolean fields. The three booleans are passed to AddLine in the
            ' order they were read. Nothing or empty entries print nothing.
            For Each szLine As String In objTrans.WebOrderText

                If szLine IsNot Nothing AndAlso szLine.Length > 0 Then
                    Dim aszItems() As String = szLine.Split(ChrW(31))
                    Dim szWebText As String = String.Empty
                    Dim bAddCrLf As Boolean = False
                    Dim bAddCD As Boolean = False
                    Dim bAddHashes As Boolean = False

                    ' Any field count other than four prints the whole entry unchanged as text,
                    ' with all three flags False.
                    If aszItems.Length = 4 Then
                        ' If a BoolFromString call throws, the fields already read keep their
                        ' values and the rest stay False. The line is still printed.
                        Try
                            szWebText = aszItems(0)
                            bAddCrLf = BoolFromString(aszItems(1))
                            bAddCD = BoolFromString(aszItems(2))
                            bAddHashes = BoolFromString(aszItems(3))
                            'added text can contain crlf, but not tab so reset flags then line up, then flag CD again

                        Catch ex As Exception
                        End Try
                    Else
                        szWebText = szLine
                        bAddHashes = False
                        bAddCrLf = False
                        bAddCD = False
                    End If

                    If bNeedLine Then
                        objLine = New cPrintDocLine
                        objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                        objPrintDoc.AddLine = objLine
                        bNeedLine = False
                    End If

                    objLine = New cPrintDocLine
                    objLine.AddLine(szWebText, cPrintDocLine.enumJustify.eCentre, bAddCrLf, bAddCD, bAddHashes, False, False, cPrintDocLine.eTemplateLineType.eHeadings)

                    objPrintDoc.AddLine = objLine
                    iLineCount += 1


                End If
            Next

        End If

    End Sub

#End Region

#Region "OutPut Adjustments"
    ''' <summary>
    ''' Walks the receipt items and prints every non-item line that is not error corrected. It also
    ''' adds negative adjustments to dTotalSavings and, when requested, moves service charges into
    ''' arrServiceChargeItems instead of printing them. Both of those outputs are ByRef, so the
    ''' caller sees the totals and the collected items.
    ''' </summary>
    Private Shared Sub OutPutAdjustments(ByRef objPrintDoc As cPrintDocument,
        ByRef arrReceiptItems As ArrayList,
        ByRef dTotalSavings As Double,
        bSplitOutServiceCharge As Boolean,
        ByRef arrServiceChargeItems As ArrayList,
        szCurrencySymbol As String,
        bPrintPrices As Boolean)


        Dim bNeedLine As Boolean = True

        Dim bAddToReceipt As Boolean = True


        For Each objTransItem As cTransItem In arrReceiptItems

            'should already be in array
            If objTransItem.LineType <> cTransItem.eLineTypes.eItem AndAlso Not objTransItem.ErrorCorrected Then

                ' bAddToReceipt is reset on every item, so diverting one service charge does not
                ' stop later lines from printing.
                bAddToReceipt = True

                If bNeedLine Then

                    ' One blank line is added before the first qualifying line only. If no line
                    ' qualifies, no blank line is printed.
                    objPrintDoc.AddBlankLine()

                    bNeedLine = False
                End If

                If objTransItem.LineType = cTransItem.eLineTypes.eAdjust Then
                    ' Only negative adjustment values count as savings; positive adjustments are
                    ' printed but not added. For example, savings of -2.00 plus an adjustment of
                    ' -1.50 give -3.50.
                    If objTransItem.TotalValue < 0 Then
                        dTotalSavings += objTransItem.TotalValue
                    End If

                    If bSplitOutServiceCharge Then
                        ' A service charge is collected for the caller and is not printed here.
                        ' This happens only when bSplitOutServiceCharge is set and the line is an
                        ' adjustment.
                        If objTransItem.IsServiceCharge Then
                            arrServiceChargeItems.Add(objTransItem)
                            bAddToReceipt = False
                        End If
                    End If
                End If

                If bAddToReceipt Then
                    PrintItemLine(objTransItem, objPrintDoc, False, szCurrencySymbol, bPrintPrices, False)
                End If


            End If

        Next


    End Sub


#End Region

#Region "OutPut SubTotal"

    ''' <summary>
    ''' Prints a subtotal between two dashed lines. Nothing is printed when lCount is zero or
    ''' negative, when the document is Nothing, or when the option to leave subtotals off receipts
    ''' is set.
    ''' </summary>
    Private Shared Sub OutPutSubTotal(ByRef objPrintDoc As cPrintDocument,
        lCount As Long,
        dSubTotal As Double,
        szDesc As String, szCurrencySymbol As String)

        Dim objLine As cPrintDocLine

        If lCount > 0 Then
            If objPrintDoc IsNot Nothing Then

                If Not GetOption(eFlagOptions.eLeaveSubTotalsOffReceipts) Then
                    objLine = New cPrintDocLine
                    objLine.AddDashesLine(False, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eItems)
                    objPrintDoc.AddLine = objLine

                    objLine = New cPrintDocLine
                    ' lCount is shown as the quantity and the description gets the localised
                    ' "SubTotal" word appended after a space. For example, szDesc "Food" becomes
                    ' "Food SubTotal" with dSubTotal as the value.
                    objLine.AddItem(szCurrencySymbol, lCount, szDesc & " " & cUsrTxt.Txt("SubTotal"), dSubTotal, 0, False)
                    objPrintDoc.AddLine = objLine

                    objLine = New cPrintDocLine
                    objLine.AddDashesLine(False, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eItems)
                    objPrintDoc.AddLine = objLine

                End If
            End If
        End If

    End Sub


#End Region


End Class
