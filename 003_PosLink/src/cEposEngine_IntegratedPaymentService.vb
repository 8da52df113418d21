' Turns web orders into till transactions and prints them. MakeTransactionFromWebOrder builds the
' sale by feeding each order line through AddWebItemProc and then adding the order's payments.
' PrintWebOrderRecieptProc calls it twice: once for the customer receipt on the printer picked by
' order type, and once for a kitchen printer copy built against an ECR record carrying the KP app
' configuration. A caller-held hashtable of faulty printer numbers is passed ByRef, so a printer
' that failed once is skipped by any later call given the same table. WebAddressPrintFlags builds
' a separator-delimited string of three flags.
Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Prints one web order's receipt and, when the receipt is printed or there is no usable
    ''' receipt printer, sends it to the kitchen printer configured for its order type. It then
    ''' optionally reports the receipt status. bProcessed is only ever assigned True, so the caller
    ''' gets True on every path.
    ''' </summary>
    Private Function PrintWebOrderRecieptProc(objRec As SoapApis.WebOrdersReference.cWebOrderRec, bSetNotifications As Boolean, objThisEcr As EposDatabase.cECRRec, szFromFunction As String, objRearDisplay As EposDatabase.cRearDisplay, objCCTVDevice As EposDatabase.cCCTVDevice, objSalesBroadcast As EposDatabase.cSalesBroadcast, iSessionNo As Integer, ByRef arrFaultyPrinters As Hashtable) As Boolean
        Dim objPrinterToUse As Long
        Dim lKPNo As Long
        Dim objPrinters As New EposDatabase.cPrinters
        Dim arrPrinted As New ArrayList
        Dim arrPrintFailed As New ArrayList
        Dim bProcessed As Boolean = True
        ' The copy count read here goes only to the customer receipt print; the kitchen copy does
        ' not use it.
        Dim iCopiesToPrint As Integer = EposDatabase.cGlobalOptions.GetOption.WebOrderReceiptCopies
        ' Because the table is ByRef, a table created here is handed back to the caller, and
        ' faulty printers found now carry over to later calls that pass it on.
        If arrFaultyPrinters Is Nothing Then arrFaultyPrinters = New Hashtable

        Select Case objRec.m_eNumOrderType
            Case SoapApis.WebOrdersReference.eOrderType.eDelivery
                objPrinterToUse = EposDatabase.cGlobalOptions.GetOption.DeliveriesWebOrdersPrinterNo
                lKPNo = EposDatabase.cGlobalOptions.GetOption.DeliveriesWebOrdersKPNo
            Case SoapApis.WebOrdersReference.eOrderType.eCollect
                objPrinterToUse = EposDatabase.cGlobalOptions.GetOption.CollectionsWebOrdersPrinterNo
                lKPNo = EposDatabase.cGlobalOptions.GetOption.CollectionsWebOrdersKPNo
            Case SoapApis.WebOrdersReference.eOrderType.eAtTable
                objPrinterToUse = EposDatabase.cGlobalOptions.GetOption.AtTableWebOrdersPrinterNo
                lKPNo = EposDatabase.cGlobalOptions.GetOption.AtTableWebOrdersKPNo
            ' Order types not listed get 0 for both numbers. The order then goes to
            ' arrPrintFailed, but nothing reaches a kitchen printer because lKPNo is 0.
            Case Else
                objPrinterToUse = 0
                lKPNo = 0
        End Select
        Dim bSendToKP As Boolean = False

        If objPrinterToUse > 0 Then 'only send if we have somewhere to send it!
            EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.DEBUG, "In PrintWebOrderRecieptProc Web Order: " & objRec.m_lOrderNo & " Printer = " & objPrinterToUse & " Type = " & objRec.m_eNumOrderType & " FromFunc: " & szFromFunction & " Copies: " & iCopiesToPrint)
            ' Receipt printer numbers and KP numbers are held in the same table, so a number that
            ' failed as either kind is skipped as both.
            If Not arrFaultyPrinters.ContainsKey(objPrinterToUse) Then
                Dim objPrinter As EposDatabase.cPrinterRec = objPrinters.FindCache(CInt(objPrinterToUse))
                If Not objPrinter Is Nothing Then
                    ' The receipt transaction is built against gblOptions.cThisECR, not the
                    ' KP-adjusted copy made further down. If MakeTransactionFromWebOrder returns
                    ' Nothing (no lines, or an error), that Nothing is passed straight to
                    ' PrintWebReceipt.
                    Dim objPrintResult As cPrinting.cPrintResult = cPrinting.PrintWebReceipt(MakeTransactionFromWebOrder(objRec, False, Nothing, gblOptions.cThisECR, EposDatabase.cTransItem.eAddSource.eNone, gblOptions.szAppPath, EposDatabase.cTransaction.eNumTransactionSource.eWebOrder), True, True, False, Nothing, 0, iCopiesToPrint, 0, EposDatabase.cGlobalOptions.GetOption.m_eReceiptTaxFormat, CInt(objPrinterToUse), False, True, EposDatabase.cUsrTxt.Txt("Web Order"), True, objThisEcr, cPrinting.eNumSendType.ePrinter, Me.InterNetOK, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                    If objPrintResult.Printed Then
                        arrPrinted.Add(objRec)
                        bSendToKP = True
                    Else
                        ' A failed print marks the printer faulty and leaves the order in neither
                        ' list, so no status is sent for it and no kitchen copy is printed.
                        bProcessed = True
                        EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.DEBUG, "In PrintWebOrderRecieptProc Web Order: " & objRec.m_lOrderNo & " *** FAILED TO PRINT TO PRINTER: " & objPrinterToUse & " ERROR: " & objPrintResult.ErrorMessage & " ***")
                        If Not arrFaultyPrinters.ContainsKey(objPrinterToUse) Then arrFaultyPrinters.Add(objPrinterToUse, objPrinterToUse)
                    End If
                Else
                    ' A printer number that has no cached record counts as a print failure but
                    ' still lets the order go to the kitchen printer.
                    arrPrintFailed.Add(objRec)
                    bSendToKP = True
                End If
            Else
                ' A printer already known to be faulty is skipped silently: no status, no kitchen
                ' copy.
                bProcessed = True
                EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.DEBUG, "In PrintWebOrderRecieptProc Web Order: " & objRec.m_lOrderNo & " *** Skipping Faulty printer: " & objPrinterToUse & " ***")
            End If
        Else
            arrPrintFailed.Add(objRec)
            bSendToKP = True
        End If

        If bSendToKP AndAlso lKPNo > 0 Then
            ' The KP app configuration, when found, is applied through UpdateEcrRec to the record
            ' returned by CreateCopy. That record, not objThisEcr, is used to build and print the
            ' kitchen transaction.
            Dim objECR As EposDatabase.cECRRec = gblOptions.cThisECR.CreateCopy
            Dim objAppConfiguration As EposDatabase.cExternalAppConfiguration.cExterNalAppConfigRec = (New EposDatabase.cExternalAppConfiguration).FindCache(EposDatabase.cExternalAppConfiguration.cExterNalAppConfigRec.eAppType.eKPApp)
            If Not objAppConfiguration Is Nothing Then
                objAppConfiguration.UpdateEcrRec(objECR)
            End If
            EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.DEBUG, "In PrintWebOrderRecieptProc Web Order: " & objRec.m_lOrderNo & " KP = " & lKPNo & " Type = " & objRec.m_eNumOrderType & " FromFunc: " & szFromFunction & " Copies: " & iCopiesToPrint)
            If Not arrFaultyPrinters.ContainsKey(lKPNo) Then

                Dim objChosenPrinter As EposDatabase.cPrinterRec = objPrinters.FindCache(CInt(lKPNo))
                If Not objChosenPrinter Is Nothing Then
                    Dim objTransaction As EposDatabase.cTransaction = MakeTransactionFromWebOrder(objRec, False, Nothing, objECR, EposDatabase.cTransItem.eAddSource.eNone, gblOptions.szAppPath, EposDatabase.cTransaction.eNumTransactionSource.eWebOrder)
                    ' KPPreview gathers the kitchen output into a consolidated document, and this
                    ' branch prints only that document. When the result holds no document, nothing
                    ' is printed and only a log line is written.
                    Dim objConsolidatedResult As cPrinting.cSendToKPsResult = cPrinting.KPPreview(objTransaction, True, cPrinting.eKPLocalSendOptions.eSendIfAnyPrinter, CInt(lKPNo), Nothing, objThisEcr, String.Empty)
                    If Not objConsolidatedResult.m_objConsolidatedDoc Is Nothing Then
                        objConsolidatedResult.m_objConsolidatedDoc.Print(gblOptions.szAppPath, objECR, True, Nothing, 2)
                    Else
                        EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.DEBUG, "In PrintWebOrderRecieptProc Web Order: " & objRec.m_lOrderNo & " KP = " & lKPNo & " Type = " & objRec.m_eNumOrderType & " FromFunc: " & szFromFunction & "*** NO COLSOLIDATED DOC ***")
                    End If
                Else
                    EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.DEBUG, "In PrintWebOrderRecieptProc Web Order: " & objRec.m_lOrderNo & " KP = " & lKPNo & " Type = " & objRec.m_eNumOrderType & " FromFunc: " & szFromFunction & "*** PRINTER NOT FOUND ***")
                End If
            End If
        End If
        ' Each list holds at most this one order. Missing or unconfigured printers report
        ' ePrintFailed, a successful print reports ePrinted, and the other outcomes report
        ' nothing.
        If bSetNotifications Then
            For Each tempRec As SoapApis.WebOrdersReference.cWebOrderRec In arrPrintFailed
                UpdateReceiptPrintedStatus(tempRec, SoapApis.WebOrdersReference.ePrintOrderStatus.ePrintFailed)
            Next

            For Each tempRec As SoapApis.WebOrdersReference.cWebOrderRec In arrPrinted
                UpdateReceiptPrintedStatus(tempRec, SoapApis.WebOrdersReference.ePrintOrderStatus.ePrinted)
            Next
        End If
        Return bProcessed
    End Function

    ''' <summary>
    ''' Each flag is written as ChrW(31) followed by "true" or "false", in the order width, height,
    ''' bold. For example (True, False, True) gives US"true"US"false"US"true", where US is ChrW(31).
    ''' </summary>
    Private Function WebAddressPrintFlags(bDblWith As Boolean, bDblHeight As Boolean, bBold As Boolean) As String
        Dim szReturn As String = ""
        If bDblWith Then
            szReturn &= ChrW(31) & "true"
        Else
            szReturn &= ChrW(31) & "false"
        End If
        If bDblHeight Then
            szReturn &= ChrW(31) & "true"
        Else
            szReturn &= ChrW(31) & "false"
        End If
        If bBold Then
            szReturn &= ChrW(31) & "true"
        Else
            szReturn &= ChrW(31) & "false"
        End If
        Return szReturn
    End Function

    ''' <summary>
    ''' Adds one web order line to the sale and records it in arrTransItems, tagged with its web
    ''' line number in LongData1. That tag is how later child lines find their parent, so the caller
    ''' must add parents first.
    ''' </summary>
    Private Sub AddWebItemProc(objRec As SoapApis.WebOrdersReference.cWebOrderRec, objThisEcr As EposDatabase.cECRRec, objTrans As EposDatabase.cTransaction, objDetRec As SoapApis.WebOrdersReference.cWebOrderDetailRec, ByRef arrTransItems As ArrayList, objCurrencySettings As EposDatabase.cGlobalSettings.cCurrencySettings, eFromSource As EposDatabase.cTransItem.eAddSource, objClerk As EposDatabase.cClerkRec)
        Dim bLinkedLine As Boolean = False
        Dim objLinkedTransItem As EposDatabase.cTransItem = Nothing
        ' A child line looks up its parent by the LongData1 tag among items already added. If the
        ' parent is absent, objLinkedTransItem stays Nothing and the line is added unlinked.
        If objDetRec.m_lLinkedLineNum > 0 Then
            For Each objExistingItem As EposDatabase.cTransItem In arrTransItems
                If objExistingItem.LongData1 = objDetRec.m_lLinkedLineNum Then
                    objLinkedTransItem = objExistingItem
                    Exit For
                End If
            Next
        Else
            ' For a top-level line, bLinkedLine becomes True when any other line in the order
            ' names it as parent. The flag is passed on to AddPLUToTransaction.
            For Each objWebDetRec As SoapApis.WebOrdersReference.cWebOrderDetailRec In objRec.m_arrDetails
                If objWebDetRec.m_lLinkedLineNum = objDetRec.m_lLineNum Then
                    bLinkedLine = True
                    Exit For
                End If
            Next
        End If
        Dim szUseDesc As String = String.Empty
        Dim objPlu As EposDatabase.cPluRec = (New EposDatabase.cPlu).FindCache(objDetRec.m_lPluNo)
        ' An unknown PLU number still gets a line: a PLU record is built from the web line's
        ' number and description, and that description is used. Known PLUs keep their own
        ' description unless they take a manual message.
        If objPlu Is Nothing Then
            objPlu = New EposDatabase.cPluRec(objDetRec.m_lPluNo, objDetRec.m_szDescription)
            szUseDesc = objDetRec.m_szDescription
        ElseIf objPlu.m_bManualMessage Then
            szUseDesc = objDetRec.m_szDescription
        End If

        Dim dUnitPrice As Double
        If objDetRec.m_dQty <> 0 Then
            Try
                dUnitPrice = objDetRec.m_dGross / objDetRec.m_dQty
            Catch ex As Exception
                DoAssert(ex)
            End Try
        End If

        ' CInt rounds the quantity to the nearest whole number, with halves going to the even
        ' neighbour, so 2.5 becomes 2. The line's gross total is passed as the price.
        Dim objTransItem As EposDatabase.cTransItem = AddPLUToTransaction(objTrans, Nothing, objCurrencySettings.CurrencySymbol, CInt(objDetRec.m_dQty), objDetRec.m_dGross, objPlu, objDetRec.m_dGross, objClerk, objThisEcr, String.Empty, objLinkedTransItem, String.Empty, bLinkedLine, False, Nothing, 0, Nothing, Nothing, 0, False, -1, 0, False, False, String.Empty, 0, 0, objDetRec.m_iModifierNo, Nothing, String.Empty, False, Nothing, String.Empty, False, 0, 0L, False, Nothing, String.Empty, String.Empty, 0L, False, szUseDesc, True, objThisEcr.EcrLocation, eFromSource, 0L, False, String.Empty, objDetRec.m_dGross, Date.MinValue, False, False, String.Empty, 0, 0, True)
        objTransItem.LongData1 = objDetRec.m_lLineNum
        arrTransItems.Add(objTransItem)
    End Sub

    ''' <summary>
    ''' Builds a transaction from a web order: its lines through AddWebItemProc, parents before the
    ''' lines linked to them, and the payments the order already has. bAtTill is set where this
    ''' till's clerk takes a payment on the order; the sale is then made under that clerk, and
    ''' otherwise under none. Nothing when the order has no lines.
    ''' </summary>
    Public Function MakeTransactionFromWebOrder(ByVal objRec As SoapApis.WebOrdersReference.cWebOrderRec, ByVal bAtTill As Boolean, ByVal objClerk As EposDatabase.cClerkRec,
                                                ByVal objThisEcr As EposDatabase.cECRRec, ByVal eFromSource As EposDatabase.cTransItem.eAddSource, ByVal szAppPath As String,
                                                ByVal eSource As EposDatabase.cTransaction.eNumTransactionSource) As EposDatabase.cTransaction
        ' An empty order yields Nothing instead of an empty transaction, the same result as a
        ' failure further down.
        If objRec Is Nothing OrElse objRec.m_arrDetails Is Nothing OrElse objRec.m_arrDetails.Length = 0 Then Return Nothing

        Dim objUseClerk As EposDatabase.cClerkRec = Nothing
        If bAtTill Then objUseClerk = objClerk

        Dim objTrans As New EposDatabase.cTransaction
        objTrans.TransactionSource = eSource
        Dim objCurrencySettings As EposDatabase.cGlobalSettings.cCurrencySettings = New EposDatabase.cGlobalSettings().GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.CurrencySettings)
        Dim arrTransItems As New ArrayList
        Try
            ' Top-level lines first, then linked lines pass by pass, so each line's parent is on the
            ' sale before it; a line whose parent never comes is added last without one.
            Dim arrLeft As New List(Of SoapApis.WebOrdersReference.cWebOrderDetailRec)
            For Each objDetRec As SoapApis.WebOrdersReference.cWebOrderDetailRec In objRec.m_arrDetails
                If objDetRec IsNot Nothing Then arrLeft.Add(objDetRec)
            Next
            Dim colAdded As New HashSet(Of Long)
            Do While arrLeft.Count > 0
                Dim arrThisPass As List(Of SoapApis.WebOrdersReference.cWebOrderDetailRec) = arrLeft.FindAll(Function(o) o.m_lLinkedLineNum <= 0 OrElse colAdded.Contains(o.m_lLinkedLineNum))
                ' When no remaining line qualifies, every remaining line is taken at once. Each
                ' pass removes at least one line, so the loop always ends.
                If arrThisPass.Count = 0 Then arrThisPass = New List(Of SoapApis.WebOrdersReference.cWebOrderDetailRec)(arrLeft)
                For Each objDetRec As SoapApis.WebOrdersReference.cWebOrderDetailRec In arrThisPass
                    AddWebItemProc(objRec, objThisEcr, objTrans, objDetRec, arrTransItems, objCurrencySettings, eFromSource, objUseClerk)
                    colAdded.Add(objDetRec.m_lLineNum)
                    arrLeft.Remove(objDetRec)
                Next
            Loop

            If objRec.m_arrPayments IsNot Nothing Then
                Dim objMedia As New EposDatabase.cMedia
                For Each objPayment As SoapApis.WebOrdersReference.cWebOrderPaymentsRec In objRec.m_arrPayments
                    If objPayment Is Nothing Then Continue For
                    ' A payment whose media number has no cached record is logged and left off, so
                    ' the sale can then hold less than the order's takings.
                    Dim objMediaRec As EposDatabase.cMediaRec = objMedia.FindCache(objPayment.m_lMediaNo)
                    If objMediaRec Is Nothing Then
                        EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.eWebOrdersEngine, "Web Order " & objRec.m_lOrderNo & " Media Not Found: " & objPayment.m_lMediaNo)
                    Else
                        objTrans.AddMedia(Nothing, CurrencySymbolFormatted, objMediaRec, objPayment.m_dTakings, objUseClerk, objThisEcr, Nothing, Nothing, Nothing,
                                          szCardRedeemedOn:=EposDatabase.cUtilities.StringtoString(objPayment.m_szCardNo), bPaymentFromWebOrder:=True,
                                          lEcrLocation:=objThisEcr.EcrLocation, eFromSource:=eFromSource)
                    End If
                Next
            End If
        Catch ex As Exception
            ' Any failure while adding lines or payments drops the whole transaction, so a caller
            ' never receives one that is only partly built.
            EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.eWebOrdersEngine, "MakeTransactionFromWebOrder Order " & objRec.m_lOrderNo & ": " & ex.Message)
            DoAssert(ex)
            Return Nothing
        End Try
        Return objTrans
    End Function
End Class
