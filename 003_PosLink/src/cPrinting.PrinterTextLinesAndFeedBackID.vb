' Builds receipt output pieces. It emails a rendered document, appends the configured printer text
' lines for one text type to a cPrintDocument, and allocates a customer feedback ID from the web
' service plus a local counter. It also writes the total-to-pay block with foreign currency
' conversions, and holds the result classes for kitchen sends. AllocateFeedBackID stores the ID on
' the transaction, and AddPrinterTextLines reads that field for footer substitution. If the
' allocation has not run first, the feedback ID is substituted as an empty string. The print
' helpers only append lines, so the order in which a caller invokes them is the order of the
' printed sections.
Imports PosLink
Imports EposDatabase.cTouchKey
Imports System.Drawing.Printing
Imports System.IO
Imports SoapApis.EposDataImport
Imports EposDatabase.cTransaction
Imports HoneywellDriver.basPrinter
Imports EposDatabase.cMedia

Namespace Global.PosLink
Partial Public Class cPrinting
    ''' <summary>
    ''' Saves the document as a bitmap in the application folder, or as plain text if the bitmap
    ''' save fails, then mails that file. The file is deleted afterwards whether or not sending
    ''' worked. Returns the result of SendMail, or False when no file exists to attach.
    ''' </summary>
    Private Shared Function EmailDocument(ByVal szAppPath As String, ByVal objPrintDoc As cPrintDocument, ByVal szEmailAddress As String) As Boolean
        Dim objInterface As New EposDatabase.cInterfaces
        Dim objMailInterface As EposDatabase.cInterfaces.ceMailInterface
        Dim bRet As Boolean = False
        Dim szFilename As String
        Dim objFont As System.Drawing.Font

        objMailInterface = objInterface.GetInterFace(EposDatabase.cInterfaces.eInterfaceType.emailInterface)
        ' The file name is fixed, so each call overwrites the previous call's file, and the delete
        ' at the end removes it again.
        szFilename = gblOptions.szAppPath & "EmailReceipt.bmp"
        objFont = CustomControl.cFonts.GetFont("Courier New", 11, FontStyle.Regular)
        ' SaveGraphic returning False is the only way into the text fallback; szFilename is
        ' switched to the .txt name so the later checks look at the text file.
        If Not objPrintDoc.SaveGraphic(szAppPath, objFont, szFilename) Then
            szFilename = gblOptions.szAppPath & "EmailReceipt.txt"
            ' The text is written only when DeleteFile returns True; otherwise no text file is
            ' produced and the existence check below decides whether anything is mailed.
            If EposDatabase.cUtilities.DeleteFile(szFilename) Then
                ' ANSI model with CRLF line ends renders the receipt as plain text suitable for a
                ' .txt attachment.
                Dim szPrintedBill As String = objPrintDoc.PrintText(Nothing, EposDatabase.cPrinters.eNumPrinterModels.eANSI, False, cPrintDocument.eFormatLineEndMarker.eCRLF)

                Dim swToFile As StreamWriter = EposDatabase.cUtilities.OpenStreamWriter(szFilename, False, False)
                ' If the writer could not be opened nothing is written, and CloseStreamWriter is
                ' still called with whatever was returned.
                If swToFile IsNot Nothing Then
                    swToFile.Write(szPrintedBill)
                End If
                EposDatabase.cUtilities.CloseStreamWriter(swToFile)
            End If
        End If
        ' The font is disposed on both paths, after SaveGraphic no longer needs it.
        objFont.Dispose()
        objFont = Nothing
        ' When neither the bitmap nor the text file exists, no mail object is created and the
        ' method returns False.
        If EposDatabase.cUtilities.FileExists(szFilename) Then
            Dim objMail As cEMail
            ' The SSL setting comes from the msgFlg_SSL flag of the configured email interface,
            ' alongside its sender address, server and port.
            objMail = New cEMail(objMailInterface.FromAddress, objMailInterface.SMTPServer, _
                                    objMailInterface.Port, _
                                    objMailInterface.Flag1(EposDatabase.cInterfaces.ceMailInterface.eEmailFlags.msgFlg_SSL))
            objMail.SetToAddress(szEmailAddress)
            objMail.MailServerUserName = objMailInterface.Username
            objMail.MailServerPassword = objMailInterface.Password
            objMail.AddAttachment(szFilename)
            objMail.Subject = "Attached is your email receipt"
            ' The subject is fixed and the receipt travels only as the attachment; SendMail's
            ' Boolean becomes the method's result.
            bRet = objMail.SendMail(False)
        End If
        ' Runs even after a failed send, so the receipt file does not remain in the application
        ' folder.
        EposDatabase.cUtilities.DeleteFile(szFilename)
        Return bRet
    End Function

    ''' <summary>
    ''' Returns True only when the cache for this text type exists, its list is not Nothing and it
    ''' holds at least one entry; a missing cache, a Nothing list or an empty list all give False.
    ''' </summary>
    Private Shared Function HasPrintTextLines(ByVal eType As EposDatabase.cPrinterTextHead.eNumTextType) As Boolean
        Dim objPrinterText As New EposDatabase.cPrinterTextDetail
        Dim objDetList As EposDatabase.cPrinterTextDetail.cPrinterTextDetCacheRec
        Dim bRet As Boolean = False

        objDetList = objPrinterText.FindCache(eType)
        If objDetList IsNot Nothing Then
            Dim colDetails As SortedList

            colDetails = objDetList.GetCache
            If colDetails IsNot Nothing Then
                If colDetails.Count > 0 Then
                    bRet = True
                End If
            End If
        End If
        Return bRet
    End Function

    ''' <summary>
    ''' Turns each cached text detail for eType into one cPrintDocLine and appends it to
    ''' objPrintDoc, in the cache's key order. The text type picks the section (header, footer,
    ''' normal, VAT number or QR code) and whether placeholders are substituted. Returns how many
    ''' lines were appended: 0 when the document is Nothing, the cache is missing, or every entry is
    ''' Nothing.
    ''' </summary>
    Private Shared Function AddPrinterTextLines(ByRef objPrintDoc As cPrintDocument, _
                                    ByVal eType As EposDatabase.cPrinterTextHead.eNumTextType, _
                                    Optional ByVal bWantBlankLine As Boolean = False, _
                                    Optional ByVal dRoundedSaleTotal As Double = 0, _
                                    Optional ByRef objClerk As EposDatabase.cClerkRec = Nothing, _
                                    Optional ByVal szRoomNo As String = "", _
                                    Optional ByVal szRoomName As String = "", _
                                    Optional ByVal objTrans As EposDatabase.cTransaction = Nothing, _
                                    Optional ByVal szLocationDesc As String = "", _
                                    Optional ByVal objThisEcr As EposDatabase.cECRRec = Nothing) As Integer

        Dim objDetList As EposDatabase.cPrinterTextDetail.cPrinterTextDetCacheRec
        Dim iRunNo As Integer = 0
        Dim objDoc As cPrintDocLine
        Dim objDetail As EposDatabase.cPrinterTextDetail.cPrinterTextDetailRec
        Dim eSection As eNumPrintSection = eNumPrintSection.eNone
        Dim szPrint As String

        ' A Nothing document is left alone and the count stays 0.
        If objPrintDoc IsNot Nothing Then
            Dim objPrinterText As New EposDatabase.cPrinterTextDetail
            objDetList = objPrinterText.FindCache(eType)
            Dim _szClerk As String = String.Empty
            Dim _lClerkID As Long = 0
            ' The clerk name and ID are used only for a clerk with ClerkID above 0; otherwise an
            ' empty name and ID 0 go into the substitutions.
            If objClerk IsNot Nothing Then
                If objClerk.ClerkID > 0 Then
                    _szClerk = objClerk.Description
                    _lClerkID = objClerk.ClerkID
                End If
            End If
            ' The feedback ID is empty unless a transaction is supplied; it is filled only if
            ' AllocateFeedBackID has already set CustomerFeedBackID.
            Dim szFeedBackID As String = ""
            If objTrans IsNot Nothing Then
                szFeedBackID = objTrans.CustomerFeedBackID
            End If
            If objDetList IsNot Nothing Then
                If objDetList.GetCache IsNot Nothing Then
                    ' GetCache is a SortedList, so its enumerator yields entries in key order,
                    ' which becomes the printed line order.
                    Dim iloop As IDictionaryEnumerator = objDetList.GetCache.GetEnumerator
                    While iloop.MoveNext
                        Dim objrec As DictionaryEntry = iloop.Current
                        objDetail = DirectCast(objrec.Value, EposDatabase.cPrinterTextDetail.cPrinterTextDetailRec)
                        If objDetail IsNot Nothing Then
                            ' The blank separator goes in only before the first appended line, and
                            ' only if the document does not already end with a blank line, so
                            ' sections never get two blank lines in a row.
                            If iRunNo = 0 Then
                                If bWantBlankLine Then
                                    If objPrintDoc.LastLineType <> cPrintDocLine.eLineType.eBlankLine Then
                                        objPrintDoc.AddBlankLine()
                                    End If
                                End If
                            End If

                            ' Maps the stored alignment to the print line justification; any
                            ' alignment not listed stays eNone.
                            Dim eJustify As cPrintDocLine.enumJustify = cPrintDocLine.enumJustify.eNone
                            Select Case objDetail.m_eJustification
                                Case EposDatabase.cPrinterTextDetail.ePrintAlign.ePrintCenter
                                    eJustify = cPrintDocLine.enumJustify.eCentre
                                Case EposDatabase.cPrinterTextDetail.ePrintAlign.ePrintLeft
                                    eJustify = cPrintDocLine.enumJustify.eLeft
                                Case EposDatabase.cPrinterTextDetail.ePrintAlign.ePrintRight
                                    eJustify = cPrintDocLine.enumJustify.eRight
                            End Select

                            ' A fresh line object per detail record; the eNormal and default
                            ' branches below replace it with another new one before filling it.
                            objDoc = New cPrintDocLine()
                            szPrint = String.Empty

                            ' Every type except eKVHeading ends up with one section and either the
                            ' raw text or the footer-style substitution; eKVHeading builds its own
                            ' named value list instead.
                            Select Case eType
                                Case EposDatabase.cPrinterTextHead.eNumTextType.eKVHeading
                                    ' Starts as eNormal and may be switched to eQRCODE below.
                                    eSection = eNumPrintSection.eNormal
                                    Dim _szTableNo As String = String.Empty
                                    Dim _szSeatingArea As String = String.Empty
                                    Dim _byoECR As Integer = 0
                                    Dim _bySiteNo As Integer = 0
                                    Dim _szLocationName As String

                                    If objTrans IsNot Nothing Then
                                        ' The table number is filled only for transactions tracked
                                        ' by table number, taken from Offset; other tracking types
                                        ' leave TABLENO empty.
                                        If objTrans.TrackType = EposDatabase.cTransaction.eTrackType.eTrackTableNo Then
                                            _szTableNo = objTrans.Offset
                                        End If
                                        Dim objSeatings As New EposDatabase.cSeatingAreas
                                        Dim objSeatingRec As EposDatabase.cSeatingAreasRec = Nothing
                                        ' A seating area above 0 on the transaction is looked up
                                        ' directly; otherwise the ECR's default seating area is
                                        ' used.
                                        If objTrans.SeatingArea > 0 Then
                                            objSeatingRec = objSeatings.FindCache(objTrans.SeatingArea)
                                        Else
                                            '   GET DEFAUL FORM ECR
                                            objSeatingRec = objSeatings.FindCache(objThisEcr.DefaultSeatArea)
                                        End If
                                        ' An unknown seating area leaves SEATINGAREA empty rather
                                        ' than failing.
                                        If objSeatingRec IsNot Nothing Then
                                            _szSeatingArea = objSeatingRec.Description
                                        End If
                                    End If

                                    _szLocationName = String.Empty
                                    ' Without an ECR, TERMINALNO and POSLOCATION become "0" and
                                    ' TERMINALDESC is empty.
                                    If objThisEcr IsNot Nothing Then
                                        _byoECR = objThisEcr.EcrNo
                                        _szLocationName = objThisEcr.Description
                                        _bySiteNo = objThisEcr.EcrLocation
                                    End If

                                    ' The search is case-insensitive. A line containing {QRCODE}
                                    ' is printed entirely as a QR code whose payload is
                                    ' szRoomName, because the {QRCODE=...} parse below is skipped
                                    ' for lines already marked eQRCODE.
                                    If objDetail.m_szText.ToUpper.IndexOf("{QRCODE}") > -1 Then
                                        eSection = eNumPrintSection.eQRCODE
                                    Else
                                        ' Each item pairs a placeholder name with its value; how
                                        ' the names appear inside the text is decided by
                                        ' cStringVarReplacer.
                                        Dim ValueList As New ArrayList
                                        ValueList.Add(New CustomControl.cStringVarReplacer.cReplaceItem("LOCATIONCODE", EposDatabase.cGlobalOptions.GetOption.LocationCode))
                                        ValueList.Add(New CustomControl.cStringVarReplacer.cReplaceItem("COMPANYCODE", EposDatabase.cGlobalOptions.GetOption.CompanyCode))
                                        ' TRANSCODE is filled from szRoomNo, the same argument the
                                        ' footer-style substitution receives as the room number.
                                        ValueList.Add(New CustomControl.cStringVarReplacer.cReplaceItem("TRANSCODE", szRoomNo))
                                        ValueList.Add(New CustomControl.cStringVarReplacer.cReplaceItem("TABLENO", _szTableNo))
                                        ValueList.Add(New CustomControl.cStringVarReplacer.cReplaceItem("LOCATIONDESC", szLocationDesc))
                                        ValueList.Add(New CustomControl.cStringVarReplacer.cReplaceItem("TERMINALDESC", _szLocationName))
                                        ValueList.Add(New CustomControl.cStringVarReplacer.cReplaceItem("TERMINALNO", CStr(_byoECR)))
                                        ValueList.Add(New CustomControl.cStringVarReplacer.cReplaceItem("POSLOCATION", CStr(_bySiteNo)))
                                        ' DATETIME is the current clock time when printing, not
                                        ' the ECR business date.
                                        ValueList.Add(New CustomControl.cStringVarReplacer.cReplaceItem("DATETIME", EposDatabase.cUtilities.FormatDateTime(Date.Now)))
                                        ValueList.Add(New CustomControl.cStringVarReplacer.cReplaceItem("SEATINGAREA", _szSeatingArea))
                                        ValueList.Add(New CustomControl.cStringVarReplacer.cReplaceItem("CLERKDESC", _szClerk))
                                        szPrint = CustomControl.cStringVarReplacer.ReplaceString(objDetail.m_szText, ValueList)
                                    End If
                                ' Footer-style substitution receives the rounded sale total, clerk
                                ' ID and name, room number and name, and feedback ID; most text
                                ' types below share this exact call and differ only in the section
                                ' they set.
                                Case EposDatabase.cPrinterTextHead.eNumTextType.ePrintTotals
                                    szPrint = CustomControl.cStringVarReplacer.ReplaceString(CustomControl.cStringVarReplacer.eStringReplaceType.eStrReplace_Footer, objDetail.m_szText, _
                                                                        dRoundedSaleTotal, _
                                                                        _lClerkID, _
                                                                        _szClerk, _
                                                                        szRoomNo, _
                                                                        szRoomName, _
                                                                        szFeedBackID)
                                    eSection = eNumPrintSection.eFooter
                                Case EposDatabase.cPrinterTextHead.eNumTextType.eKPFooter
                                    szPrint = CustomControl.cStringVarReplacer.ReplaceString(CustomControl.cStringVarReplacer.eStringReplaceType.eStrReplace_Footer, objDetail.m_szText, _
                                                                        dRoundedSaleTotal, _
                                                                        _lClerkID, _
                                                                        _szClerk, _
                                                                        szRoomNo, _
                                                                        szRoomName, _
                                                                        szFeedBackID)
                                    eSection = eNumPrintSection.eFooter
                                Case EposDatabase.cPrinterTextHead.eNumTextType.eFooter, EposDatabase.cPrinterTextHead.eNumTextType.TransCode
                                    szPrint = CustomControl.cStringVarReplacer.ReplaceString(CustomControl.cStringVarReplacer.eStringReplaceType.eStrReplace_Footer, objDetail.m_szText, _
                                                                        dRoundedSaleTotal, _
                                                                        _lClerkID, _
                                                                        _szClerk, _
                                                                        szRoomNo, _
                                                                        szRoomName, _
                                                                        szFeedBackID)
                                    eSection = eNumPrintSection.eFooter
                                Case EposDatabase.cPrinterTextHead.eNumTextType.eClockOffFooter
                                    szPrint = CustomControl.cStringVarReplacer.ReplaceString(CustomControl.cStringVarReplacer.eStringReplaceType.eStrReplace_Footer, objDetail.m_szText, _
                                                                        dRoundedSaleTotal, _
                                                                        _lClerkID, _
                                                                        _szClerk, _
                                                                        szRoomNo, _
                                                                        szRoomName, _
                                                                        szFeedBackID)
                                    eSection = eNumPrintSection.eFooter
                                Case EposDatabase.cPrinterTextHead.eNumTextType.eHeading
                                    szPrint = CustomControl.cStringVarReplacer.ReplaceString(CustomControl.cStringVarReplacer.eStringReplaceType.eStrReplace_Footer, objDetail.m_szText, _
                                                                        dRoundedSaleTotal, _
                                                                        _lClerkID, _
                                                                        _szClerk, _
                                                                        szRoomNo, _
                                                                        szRoomName, _
                                                                        szFeedBackID)
                                    eSection = eNumPrintSection.eFooter
                                Case EposDatabase.cPrinterTextHead.eNumTextType.eDeliveryHeader
                                    szPrint = CustomControl.cStringVarReplacer.ReplaceString(CustomControl.cStringVarReplacer.eStringReplaceType.eStrReplace_Footer, objDetail.m_szText, _
                                                                        dRoundedSaleTotal, _
                                                                        _lClerkID, _
                                                                        _szClerk, _
                                                                        szRoomNo, _
                                                                        szRoomName, _
                                                                        szFeedBackID)
                                    eSection = eNumPrintSection.eFooter
                                ' Kitchen headings are printed verbatim; no placeholder
                                ' substitution is applied.
                                Case EposDatabase.cPrinterTextHead.eNumTextType.eKPHeading
                                    eSection = eNumPrintSection.eHeading
                                    szPrint = objDetail.m_szText
                                ' eTailor text is printed verbatim, whereas eKPTailor below goes
                                ' through the footer substitution.
                                Case EposDatabase.cPrinterTextHead.eNumTextType.eTailor
                                    eSection = eNumPrintSection.eFooter
                                    szPrint = objDetail.m_szText
                                Case EposDatabase.cPrinterTextHead.eNumTextType.eKPTailor
                                    eSection = eNumPrintSection.eFooter
                                    szPrint = CustomControl.cStringVarReplacer.ReplaceString(CustomControl.cStringVarReplacer.eStringReplaceType.eStrReplace_Footer, objDetail.m_szText, _
                                                                        dRoundedSaleTotal, _
                                                                        _lClerkID, _
                                                                        _szClerk, _
                                                                        szRoomNo, _
                                                                        szRoomName, _
                                                                        szFeedBackID)
                                ' Clocked-on texts, plain or kitchen, print verbatim as headers.
                                Case EposDatabase.cPrinterTextHead.eNumTextType.eClockedOn
                                    eSection = eNumPrintSection.eHeading
                                    szPrint = objDetail.m_szText
                                Case EposDatabase.cPrinterTextHead.eNumTextType.eClockedOnKP
                                    eSection = eNumPrintSection.eHeading
                                    szPrint = objDetail.m_szText
                                Case EposDatabase.cPrinterTextHead.eNumTextType.eHeadingOfflineBill
                                    eSection = eNumPrintSection.eFooter
                                    szPrint = CustomControl.cStringVarReplacer.ReplaceString(CustomControl.cStringVarReplacer.eStringReplaceType.eStrReplace_Footer, objDetail.m_szText, _
                                                                        dRoundedSaleTotal, _
                                                                        _lClerkID, _
                                                                        _szClerk, _
                                                                        szRoomNo, _
                                                                        szRoomName, _
                                                                        szFeedBackID)
                                Case EposDatabase.cPrinterTextHead.eNumTextType.eSubHead
                                    eSection = eNumPrintSection.eHeading
                                    szPrint = objDetail.m_szText
                                ' The VAT number text is verbatim but rendered through
                                ' AddVatNoLine rather than as a header or footer.
                                Case EposDatabase.cPrinterTextHead.eNumTextType.eAddVatNo
                                    eSection = eNumPrintSection.eAddVatNoLine
                                    szPrint = objDetail.m_szText
                                Case EposDatabase.cPrinterTextHead.eNumTextType.eKPSubHead
                                    eSection = eNumPrintSection.eHeading
                                    szPrint = objDetail.m_szText
                                Case EposDatabase.cPrinterTextHead.eNumTextType.eKPClockOff
                                    eSection = eNumPrintSection.eFooter
                                    szPrint = objDetail.m_szText
                                ' From/To text is substituted but printed as a normal line, not as
                                ' a footer.
                                Case EposDatabase.cPrinterTextHead.eNumTextType.eFromTo
                                    eSection = eNumPrintSection.eNormal
                                    szPrint = CustomControl.cStringVarReplacer.ReplaceString(CustomControl.cStringVarReplacer.eStringReplaceType.eStrReplace_Footer, objDetail.m_szText, _
                                                                        dRoundedSaleTotal, _
                                                                        _lClerkID, _
                                                                        _szClerk, _
                                                                        szRoomNo, _
                                                                        szRoomName, _
                                                                        szFeedBackID)
                                Case EposDatabase.cPrinterTextHead.eNumTextType.ePreCheckHeader
                                    eSection = eNumPrintSection.eFooter
                                    szPrint = CustomControl.cStringVarReplacer.ReplaceString(CustomControl.cStringVarReplacer.eStringReplaceType.eStrReplace_Footer, objDetail.m_szText, _
                                                                        dRoundedSaleTotal, _
                                                                        _lClerkID, _
                                                                        _szClerk, _
                                                                        szRoomNo, _
                                                                        szRoomName, _
                                                                        szFeedBackID)
                                Case EposDatabase.cPrinterTextHead.eNumTextType.eKPOrderListHeader
                                    eSection = eNumPrintSection.eFooter
                                    szPrint = CustomControl.cStringVarReplacer.ReplaceString(CustomControl.cStringVarReplacer.eStringReplaceType.eStrReplace_Footer, objDetail.m_szText, _
                                                                        dRoundedSaleTotal, _
                                                                        _lClerkID, _
                                                                        _szClerk, _
                                                                        szRoomNo, _
                                                                        szRoomName, _
                                                                        szFeedBackID)
                                Case EposDatabase.cPrinterTextHead.eNumTextType.eKPDeliveryHeader
                                    szPrint = CustomControl.cStringVarReplacer.ReplaceString(CustomControl.cStringVarReplacer.eStringReplaceType.eStrReplace_Footer, objDetail.m_szText, _
                                                                                            dRoundedSaleTotal, _
                                                                                            _lClerkID, _
                                                                                            _szClerk, _
                                                                                            szRoomNo, _
                                                                                            szRoomName, _
                                                                                            szFeedBackID)
                                    eSection = eNumPrintSection.eFooter

                                ' Any text type not listed prints its stored text verbatim as a
                                ' footer.
                                Case Else
                                    eSection = eNumPrintSection.eFooter
                                    szPrint = objDetail.m_szText
                            End Select
                            'found {QRCODE=
                            Dim szQRPayload As String = szRoomName

                            ' Finds an inline {QRCODE=payload} token. Example: "Scan
                            ' {QRCODE=AB12}" gives idx 5, Mid from position 5+8+1=14 gives
                            ' "AB12}", iy 4, payload "AB12". Because iy must exceed 1, a payload
                            ' of 0 or 1 characters leaves the line as text. The payload keeps the
                            ' original case, since only the search uses the upper-cased copy.
                            If Not (eSection = eNumPrintSection.eQRCODE) Then
                                Dim ky As String = "{QRCODE="
                                Dim idx As Integer = szPrint.ToUpper.IndexOf(ky)
                                Dim iy As Integer = 0
                                If idx > -1 Then
                                    Dim sub_str As String = Mid(szPrint, idx + ky.Length + 1)
                                    iy = sub_str.IndexOf("}")
                                    If iy > 1 Then
                                        eSection = eNumPrintSection.eQRCODE
                                        ' The payload is stored in szQRPayload for this line only,
                                        ' so szRoomName keeps its value for later lines.
                                        szQRPayload = Mid(sub_str, 1, iy)
                                    End If
                                End If
                            End If


                            ' Renders the line according to the section chosen above.
                            Select Case eSection
                                Case eNumPrintSection.eQRCODE
                                    ' QR codes default to centre, and the same alignment mapping
                                    ' applies, but here an unlisted alignment stays centred
                                    ' instead of eNone.
                                    Dim eJ As cPrintDocLine.enumJustify = cPrintDocLine.enumJustify.eCentre
                                    Select Case objDetail.m_eJustification
                                        Case EposDatabase.cPrinterTextDetail.ePrintAlign.ePrintCenter
                                            eJ = cPrintDocLine.enumJustify.eCentre
                                        Case EposDatabase.cPrinterTextDetail.ePrintAlign.ePrintLeft
                                            eJ = cPrintDocLine.enumJustify.eLeft
                                        Case EposDatabase.cPrinterTextDetail.ePrintAlign.ePrintRight
                                            eJ = cPrintDocLine.enumJustify.eRight
                                    End Select

                                    ' Only the payload is passed, so any other text on a QR line
                                    ' is not printed.
                                    objDoc.AddQRCode(szQRPayload, eJ, 5)
                                Case eNumPrintSection.eFooter
                                    ' Footers, headers and VAT lines carry the detail's double
                                    ' height, double width and bold settings together with the
                                    ' mapped justification.
                                    objDoc.AddFooter(szPrint, objDetail.m_bDBLHeight, objDetail.m_bDBLWidth, objDetail.m_bBold, eJustify, False)
                                Case eNumPrintSection.eHeading
                                    objDoc.AddHeader(szPrint, objDetail.m_bDBLHeight, objDetail.m_bDBLWidth, objDetail.m_bBold, eJustify)
                                Case eNumPrintSection.eAddVatNoLine
                                    objDoc.AddVatNoLine(szPrint, eJustify, objDetail.m_bDBLWidth, objDetail.m_bDBLHeight, objDetail.m_bBold)
                                Case eNumPrintSection.eNormal
                                    objDoc = New cPrintDocLine()
                                    ' Normal lines are tagged with the footer template line type,
                                    ' the same as the default branch.
                                    objDoc.AddLine(szPrint, eJustify, objDetail.m_bDBLWidth, objDetail.m_bDBLHeight, objDetail.m_bBold, False, False, cPrintDocLine.eTemplateLineType.eFooters)
                                Case Else
                                    objDoc = New cPrintDocLine()
                                    objDoc.AddLine(szPrint, eJustify, objDetail.m_bDBLWidth, objDetail.m_bDBLHeight, objDetail.m_bBold, False, False, cPrintDocLine.eTemplateLineType.eFooters)
                            End Select
                            ' Assigning AddLine appends the finished line to the document.
                            objPrintDoc.AddLine = objDoc
                            ' Counts only records that were not Nothing, which makes the return
                            ' value the number of lines added.
                            iRunNo = iRunNo + 1
                        End If
                    End While
                End If
            End If
        End If
        Return iRunNo
    End Function
    ''' <summary>
    ''' Builds an 8-character hyphenated code of the form XXXX-XXXX from a day number, an ID and a
    ''' sequence number. Returns an empty string when lID exceeds 9999 or the encoding does not come
    ''' out at 8 characters.
    ''' </summary>
    Private Shared Function GenFeedBackID(ByVal iDayOfYear As Integer, ByVal iNext As Integer, ByVal lID As Long) As String
        Dim sz As String = String.Empty
        ' lID must fit the 4-digit field built below; larger IDs give an empty string.
        If lID <= 9999 Then
            Dim szString As String = String.Empty
            ' The listed day numbers are replaced by 367 to 388, values no real day of the year
            ' reaches, so their codes cannot equal those of any unmapped day. For example, day 120
            ' becomes 374 and day 340 becomes 388.
            Select Case iDayOfYear
                Case 10
                    iDayOfYear = 367
                Case 20
                    iDayOfYear = 368
                Case 30
                    iDayOfYear = 369
                Case 40
                    iDayOfYear = 370
                Case 50
                    iDayOfYear = 371
                Case 100
                    iDayOfYear = 372
                Case 110
                    iDayOfYear = 373
                Case 120
                    iDayOfYear = 374
                Case 130
                    iDayOfYear = 375
                Case 140
                    iDayOfYear = 376
                Case 150
                    iDayOfYear = 377
                Case 200
                    iDayOfYear = 378
                Case 210
                    iDayOfYear = 379
                Case 220
                    iDayOfYear = 380
                Case 230
                    iDayOfYear = 381
                Case 240
                    iDayOfYear = 382
                Case 250
                    iDayOfYear = 383
                Case 300
                    iDayOfYear = 384
                Case 310
                    iDayOfYear = 385
                Case 320
                    iDayOfYear = 386
                Case 330
                    iDayOfYear = 387
                Case 340
                    iDayOfYear = 388
            End Select
            ' Each field is zero-padded to a fixed width, then reversed. Example: day 45, ID 12,
            ' sequence 7 give "045" to "540", "0012" to "2100", "0007" to "7000", so szString is
            ' "54021007000".
            Dim szNo As String = CStr(iDayOfYear)
            szNo = szNo.PadLeft(3, "0"c)
            szNo = EposDatabase.cUtilities.ReverseString(szNo)
            szString = szString & szNo
            Dim szEcr As String = CStr(lID)
            szEcr = szEcr.PadLeft(4, "0"c)
            szEcr = EposDatabase.cUtilities.ReverseString(szEcr)
            szString = szString & szEcr
            Dim szEventNo As String = CStr(iNext)
            szEventNo = szEventNo.PadLeft(4, "0"c)
            szEventNo = EposDatabase.cUtilities.ReverseString(szEventNo)
            szString = szString & szEventNo
            ' A mod-10 check digit over the 11 digits is appended, and the 12-digit decimal string
            ' is converted to a number and then base-34 encoded in upper case.
            Dim szMod10 As String = EposDatabase.cUtilities.Mod10Checkdigit2(szString, "")
            Dim szPLU As String = EposDatabase.cUtilities.Base34Encode(EposDatabase.cUtilities.StringToLong(szString & szMod10)).ToUpper
            ' Only an 8-character encoding is split into two groups of four with a hyphen; any
            ' other length leaves the result empty.
            If szPLU.Length = 8 Then
                Dim sz1 As String = Mid(szPLU, 1, 4)
                Dim sz2 As String = Mid(szPLU, 5)
                sz = sz1 & "-" & sz2
            End If
        End If
        Return sz
    End Function

    ''' <summary>
    ''' Gives the transaction a customer feedback ID according to the global FeedBackIDType option,
    ''' but only when it has none yet. Both generating modes first fetch an ID for this ECR and
    ''' business date from the web service, then take the next local eFeedBackID number, and then
    ''' format the two differently. Any failed step leaves CustomerFeedBackID unchanged, and eNone
    ''' does nothing.
    ''' </summary>
    Private Shared Sub AllocateFeedBackID(ByRef objTrans As EposDatabase.cTransaction, ByVal objThisECR As EposDatabase.cECRRec)
        Dim eType As EposDatabase.cOptionsRec.eFeedBackIDType = EposDatabase.cGlobalOptions.GetOption.FeedBackIDType
        Select Case eType
            Case EposDatabase.cOptionsRec.eFeedBackIDType.eGetFeedBackIDFromOnline
                ' An existing ID is never replaced, so repeated calls for the same transaction
                ' neither change it nor consume another counter number.
                If objTrans.CustomerFeedBackID.Length = 0 Then
                    Dim Requests As New cEPOSDataImportRequests(EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, objThisECR, gblOptions.szAppPath, _
                                                                          EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, _
                                                                          EposDatabase.cGlobalOptions.GetOption.WebServicePassword, _
                                                                          gblOptions.objLicenceInfo, _
                                                                          gblOptions.szVersionString, _
                                                                          gblOptions.objProxyDetails)
                    ' The request carries the company and location codes, the ECR number and the
                    ' ECR business date split into day, month and year.
                    Dim objWebResult As cGetCustomerFeedBackIDResult = Requests.GetCustomerFeedBackID(gblOptions.szAppPath, _
                       EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                       EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                       objThisECR.EcrNo, _
                       objThisECR.BusinessDate.Day, _
                       objThisECR.BusinessDate.Month, _
                       objThisECR.BusinessDate.Year)
                    ' The request object is disposed before the result is examined; only the
                    ' returned result object is used after this.
                    Requests.Dispose()
                    If objWebResult IsNot Nothing Then
                        If objWebResult.m_bError = False Then
                            ' The web ID must fit GenFeedBackID's 4-digit field.
                            If objWebResult.m_lID <= 9999 Then
                                ' The local counter is advanced only after a successful web reply;
                                ' a number above 9999 is consumed but produces no ID.
                                Dim iNext As Integer = New EposDatabase.cControl().NextNumber(EposDatabase.cControl.ControlTypes.eFeedBackID)
                                If iNext > 0 Then
                                    ' The sequence must also fit its 4-digit field, so this mode
                                    ' accepts 1 to 9999.
                                    If iNext <= 9999 Then
                                        objTrans.CustomerFeedBackID = GenFeedBackID(objThisECR.BusinessDate.DayOfYear, iNext, objWebResult.m_lID)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Case EposDatabase.cOptionsRec.eFeedBackIDType.eSystemGenerated
                If EposDatabase.cGlobalOptions.GetOption.FeedBackIDType = EposDatabase.cOptionsRec.eFeedBackIDType.eSystemGenerated Then
                    If objTrans.CustomerFeedBackID.Length = 0 Then
                        Dim Requests As New cEPOSDataImportRequests(EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, objThisECR, gblOptions.szAppPath, _
                                                                              EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, _
                                                                              EposDatabase.cGlobalOptions.GetOption.WebServicePassword, _
                                                                              gblOptions.objLicenceInfo, _
                                                                              gblOptions.szVersionString, _
                                                                              gblOptions.objProxyDetails)
                        Dim objWebResult As cGetCustomerFeedBackIDResult = Requests.GetCustomerFeedBackID(gblOptions.szAppPath, _
                           EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                           EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                           objThisECR.EcrNo, _
                           objThisECR.BusinessDate.Day, _
                           objThisECR.BusinessDate.Month, _
                           objThisECR.BusinessDate.Year)
                        Requests.Dispose()
                        If objWebResult IsNot Nothing Then
                            If objWebResult.m_bError = False Then
                                If objWebResult.m_lID <= 9999 Then
                                    Dim iNext As Integer = New EposDatabase.cControl().NextNumber(EposDatabase.cControl.ControlTypes.eFeedBackID)
                                    If iNext > 0 Then
                                        ' This mode accepts sequence numbers up to 10000, one more
                                        ' than the online mode.
                                        If iNext <= 10000 Then
                                            ' Builds an ID of the form [company-]XXXXX-XXX
                                            ' followed by a check digit. Each part is base-36
                                            ' encoded, and the check digit is computed over the
                                            ' parts' decimal digits concatenated.
                                            Dim iCompanyCode As Integer = 0
                                            Dim szCCode As String
                                            Dim szFeedID As String = String.Empty
                                            Dim szMod10 As String = String.Empty
                                            If EposDatabase.cGlobalOptions.GetOption.CompanyCode.Length > 0 Then
                                                ' A "6" is prefixed to the company code before
                                                ' conversion. Example: company code "123" becomes
                                                ' 6123, which is base-36 encoded and followed by a
                                                ' hyphen.
                                                szCCode = "6" & EposDatabase.cGlobalOptions.GetOption.CompanyCode
                                                ' A non-numeric code, or one too large for an
                                                ' Integer, throws inside the Try and leaves
                                                ' iCompanyCode at 0, so the company part and its
                                                ' digits are left out of the ID.
                                                Try
                                                    iCompanyCode = CLng(szCCode)
                                                Catch ex As Exception

                                                End Try
                                                If iCompanyCode > 0 Then
                                                    szFeedID = EposDatabase.cUtilities.Base36Encode(iCompanyCode) & "-"
                                                    szMod10 = szMod10 & CStr(iCompanyCode)
                                                End If
                                            End If
                                            ' The day of year is padded to 3 digits and appended
                                            ' to the web ID. Example: web ID 57 on day 9 gives
                                            ' "57" & "009" = "57009".
                                            Dim szXID As String = CStr(objThisECR.BusinessDate.DayOfYear)
                                            If szXID.Length < 3 Then
                                                szXID = szXID.PadLeft(3, "0"c)
                                            End If
                                            Dim szID As String = objWebResult.m_lID & szXID
                                            Dim lID As Long
                                            Try
                                                ' A value that cannot convert sets lID to 0, and
                                                ' then no ID is assigned at all.
                                                lID = CLng(szID)
                                            Catch ex As Exception
                                                lID = 0
                                            End Try
                                            If lID > 0 Then
                                                szMod10 = szMod10 & CStr(lID)
                                                Dim sz As String = EposDatabase.cUtilities.Base36Encode(lID)
                                                ' Padding sets minimum widths of 5 characters for
                                                ' the ID part and 3 for the sequence part; longer
                                                ' encodings are not truncated.
                                                If sz.Length < 5 Then
                                                    sz = sz.PadLeft(5, "0"c)
                                                End If
                                                ' The check string is the decimal company number,
                                                ' lID and sequence number joined. Example: 6123,
                                                ' 57009 and 42 give "61235700942".
                                                szMod10 = szMod10 & CStr(iNext)
                                                Dim sz2 As String = EposDatabase.cUtilities.Base36Encode(iNext)
                                                If sz2.Length < 3 Then
                                                    sz2 = sz2.PadLeft(3, "0"c)
                                                End If
                                                szFeedID = szFeedID & sz & "-" & sz2

                                                Dim szMod As String = EposDatabase.cUtilities.Mod10Checkdigit2(szMod10, "")
                                                ' The check digit follows the sequence part
                                                ' directly, with no hyphen.
                                                objTrans.CustomerFeedBackID = szFeedID & szMod
                                            End If

                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Case EposDatabase.cOptionsRec.eFeedBackIDType.eNone
        End Select
    End Sub

    ''' <summary>
    ''' Appends the total-to-pay block in the local currency, plus converted totals for each foreign
    ''' currency medium marked to print on the bill. The translations flag decides whether those
    ''' converted lines come before or after the local total. dTotalToPay only decides the leading
    ''' blank line.
    ''' </summary>
    Private Shared Sub OutPutTotalToPay(ByVal objDoc As cPrintDocument, _
                                              ByVal dToPay As Double, _
                                              ByVal eDocType As cPrinting.ePrintType, _
                                              ByVal objTrans As EposDatabase.cTransaction, _
                                              ByVal dTotalToPay As Decimal, _
                                              ByVal szCurrencySymbol As String, _
                                              ByVal iSeatNo As Integer)

        Dim objMedias As EposDatabase.cMedia
        Dim itmX As EposDatabase.cMediaRec
        Dim dicObject As DictionaryEntry
        Dim szTotal As String
        Dim objLine As cPrintDocLine
        Dim colMedia As SortedList

        objMedias = New EposDatabase.cMedia
        colMedia = objMedias.SortedCache

        ' The label goes through cUsrTxt, so its printed wording may differ from the key.
        szTotal = EposDatabase.cUsrTxt.Txt("Total To Pay")

        If objTrans IsNot Nothing Then
            ' The leading blank line is added only when a transaction is present and dTotalToPay
            ' is exactly zero.
            If dTotalToPay = 0 Then
                objDoc.AddBlankLine()
            End If
        End If
        ' A medium qualifies when it is another currency, its rate is above 0 and not 1, and it is
        ' marked to print on the bill. The first qualifying medium adds a single total-to-pay
        ' label line and the loop stops, so at most one such line is added, regardless of the flag
        ' or document type.
        If colMedia IsNot Nothing Then
            For Each dicObject In colMedia
                itmX = CType(dicObject.Value, EposDatabase.cMediaRec)
                If itmX IsNot Nothing Then
                    If itmX.OtherCurrency Then
                        If itmX.m_dExchRate > 0 Then
                            If itmX.m_dExchRate <> 1 Then
                                If itmX.m_bPrintOnBill Then
                                    objLine = New cPrintDocLine()
                                    objLine.AddTotalToPayLine(szTotal, True, True, False)
                                    objDoc.AddLine = objLine
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        End If
        ' With translations on, bills list the converted totals first, then a blank line and the
        ' local total. Without translations, the local total comes first and the converted totals
        ' follow after one blank line.
        If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.eFlagBillTotalTranslations) Then
            If eDocType = ePrintType.eBill Then
                If colMedia IsNot Nothing Then
                    For Each dicObject In colMedia
                        itmX = CType(dicObject.Value, EposDatabase.cMediaRec)
                        If itmX IsNot Nothing Then
                            If itmX.OtherCurrency Then
                                If itmX.m_dExchRate > 0 Then
                                    If itmX.m_dExchRate <> 1 Then
                                        If itmX.m_bPrintOnBill Then
                                            objLine = New cPrintDocLine()
                                            ' Converts by division. Example: dToPay 20 at rate
                                            ' 1.25 prints 16 in that currency. The rate checks
                                            ' above rule out division by zero and skip rates equal
                                            ' to the local currency.
                                            objLine.AddTotalLine(itmX.Description, itmX.CurrencySymbol, dToPay / itmX.m_dExchRate, False, False)
                                            objDoc.AddLine = objLine
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If

            ' In the translations layout the blank line and local total are added for every
            ' document type; only the converted lines are limited to bills.
            objDoc.AddBlankLine()
            objLine = New cPrintDocLine()
            objLine.AddBillTotalLine(szTotal, szCurrencySymbol, dToPay)
            objDoc.AddLine = objLine
        Else
            ' Ensures exactly one blank line before the first converted total, and none when no
            ' medium qualifies.
            Dim bFirst As Boolean = True

            objLine = New cPrintDocLine()
            objLine.AddBillTotalLine(szTotal, szCurrencySymbol, dToPay)
            objDoc.AddLine = objLine

            If eDocType = ePrintType.eBill Then
                If colMedia IsNot Nothing Then
                    For Each dicObject In colMedia
                        itmX = CType(dicObject.Value, EposDatabase.cMediaRec)
                        If itmX IsNot Nothing Then
                            If itmX.OtherCurrency Then
                                If itmX.m_dExchRate > 0 Then
                                    If itmX.m_dExchRate <> 1 Then
                                        If itmX.m_bPrintOnBill Then
                                            If bFirst Then
                                                objDoc.AddBlankLine()
                                                bFirst = False
                                            End If
                                            objLine = New cPrintDocLine()
                                            objLine.AddTotalLine(itmX.Description, itmX.CurrencySymbol, dToPay / itmX.m_dExchRate, False, False)
                                            objDoc.AddLine = objLine
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Collects the outcome of sending to kitchen printers and kitchen video. The constructor
    ''' creates both used lists and an empty error text so they can be read without Nothing checks;
    ''' m_arrKPResults and m_objConsolidatedDoc start as Nothing until assigned.
    ''' </summary>
    Public Class cSendToKPsResult

        Public m_bRet As Boolean
        Public m_eHighPrintGroupStatus As EposDatabase.cTransaction.eNumResStatus
        Public m_szError As String
        Public m_bNeedsKVSending As Boolean
        Public m_bNeedsKPSending As Boolean
        Public m_objConsolidatedDoc As cPrintDocument
        Public m_arrKPsUsed As ArrayList
        Public m_arrKVsUsed As ArrayList
        Public m_iKPDocPrinted As Integer
        Public m_iKVDocPrinted As Integer
        Public m_arrKPResults() As cKPResult

        Public Sub New()
            m_szError = String.Empty
            m_arrKPsUsed = New ArrayList
            m_arrKVsUsed = New ArrayList
        End Sub

        ''' <summary>
        ''' True when either the KP used list or the KV used list has at least one entry; the other
        ''' fields are not consulted.
        ''' </summary>
        Public ReadOnly Property AnyThingSent() As Boolean
            Get
                If Me.m_arrKPsUsed.Count > 0 Then
                    Return True
                ElseIf Me.m_arrKVsUsed.Count > 0 Then
                    Return True
                End If
                Return False
            End Get
        End Property
        ''' <summary>
        ''' Per-printer entry type for m_arrKPResults; its constructor sets the error text to an
        ''' empty string rather than Nothing.
        ''' </summary>
        Public Class cKPResult
            Public Sub New()
                m_szError = String.Empty
            End Sub
            Public m_bError As Boolean
            Public m_szError As String
            Public m_lPrinterUsed As Long
            Public m_lOriginalPrinter As Long
            Public m_eRedirectMethodUsed As EposDatabase.cPrinters.eNumBackupMethod


        End Class
    End Class
    Partial Public Class cPrintResult

        ''' <summary>
        ''' Starts every result with an empty error message instead of Nothing, so callers can read
        ''' or append to it directly.
        ''' </summary>
        Public Sub New()
            m_szErrorMessage = String.Empty
        End Sub

    End Class
End Class
End Namespace
