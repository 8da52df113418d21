' Sends printer bytes over a USB port object and builds eService card-payment receipts as print
' lines for the cPrintDocument partial class. WritePortBytes writes a slice of a byte array to an
' open cUSB port. It can first wait for the DSR or CTS handshake line, then writes the slice
' either in one call or one byte at a time, and pauses for the printer delay after a successful
' write. CreateeServiceReceipt does not print anything directly. It sets PrinterNo and appends
' cPrintDocLine objects through AddLine, in receipt order, with sections chosen by the receipt
' type, the DCC currency exponent and the transaction result code. Failures and timeouts are
' logged under m_szAppPath through cLog.
Imports System.Threading
Imports EposDatabase
Imports System.Data.SqlClient
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Partial Public Class cPrintDocument

#Region "Private Variables"

#End Region

#Region "Write Ports"

    ''' <summary>
    ''' Writes arrBytes from index lSent for lBuff bytes and returns True only if every check and
    ''' write succeeded. A missing port, a closed port, a null array, a handshake timeout or a
    ''' failed write all give False. When bSendWholePacket is set, the slice goes in one Write call.
    ''' Otherwise it is sent byte by byte, so a slow device is fed one byte per call. Handshake
    ''' waits run once before the write, not before each byte.
    ''' </summary>
    Private Function WritePortBytes(ByRef objPort As cUSB, arrBytes As Byte(), lSent As Integer, lBuff As Integer, iPrinterDelay As Integer, eHandshake As cPrinters.eHandShake, iBlockNo As Integer, bLast As Boolean, bSendWholePacket As Boolean, eLogFile As cLog.eLogType) As Boolean

        ' Starts as True so a successful path needs no assignment; each failure branch sets it
        ' False or returns False directly.
        Dim bOK As Boolean = True

        Dim iWait As Integer = 0

        If objPort IsNot Nothing Then

            If objPort.IsOpen Then

                If arrBytes IsNot Nothing Then

                    ' The whole-packet and per-byte branches run the same DSR and CTS waits. Only
                    ' the way the bytes are written differs.
                    If bSendWholePacket Then

                        ' Only the DSR handshake mode waits here, and only if DSR is not already
                        ' held. Other modes skip straight to the write.
                        If eHandshake = cPrinters.eHandShake.DSR AndAlso objPort.DsrHolding = False Then

                            iWait = 0
                            ' Two limits bound the wait: an iteration counter and a ten-second
                            ' wall-clock deadline. Whichever trips first logs its own Timeout1 or
                            ' Timeout2 message and returns False without writing.
                            Dim dueTime As DateTime = DateTime.Now.AddSeconds(10)

                            Do While objPort.DsrHolding = False

                                Threading.Thread.Sleep(1)

                                iWait += 1    ' Guard against infinite loop
                                ' Thread.Sleep(1) can sleep longer than a millisecond, so the
                                ' deadline check below may end the wait before the counter passes
                                ' 10000.
                                If iWait > 10000 Then
                                    cLog.Log(m_szAppPath, eLogFile, "In PrintUSB WritePortBytes DSRHolding FALSE - Timeout1")
                                    Return False

                                ElseIf DateTime.Compare(DateTime.Now, dueTime) > 0 Then
                                    cLog.Log(m_szAppPath, eLogFile, "In PrintUSB WritePortBytes DSRHolding FALSE - Timeout2")
                                    Return False
                                End If
                            Loop

                        End If

                        ' Same wait pattern as the DSR block, applied to the CTS line when RTS/CTS
                        ' handshaking is selected.
                        If eHandshake = cPrinters.eHandShake.RTS_CTS AndAlso objPort.CTSHolding = False Then

                            iWait = 0
                            Dim dueTime As DateTime = DateTime.Now.AddSeconds(10)

                            Do While objPort.CTSHolding = False

                                Threading.Thread.Sleep(1)

                                iWait += 1    ' Guard against infinite loop
                                If iWait > 10000 Then
                                    cLog.Log(m_szAppPath, eLogFile, "In PrintUSB WritePortBytes CTSHolding FALSE - Timeout1")
                                    Return False

                                ElseIf DateTime.Compare(DateTime.Now, dueTime) > 0 Then
                                    cLog.Log(m_szAppPath, eLogFile, "In PrintUSB WritePortBytes CTSHolding FALSE - Timeout2")
                                    Return False
                                End If
                            Loop

                        End If

                        Try
                            ' An exception from Write is turned into False without being logged in
                            ' this branch, unlike the per-byte branch below.
                            bOK = objPort.Write(arrBytes, lSent, lBuff)
                        Catch ex As Exception
                            bOK = False
                        End Try

                        If bOK Then
                            If bLast Then ' Last Lets Just Flush
                                ' The 200 ms pause and the flush happen only for the final block,
                                ' and only after its write succeeded.
                                System.Threading.Thread.Sleep(200)
                                objPort.Flush()
                            End If
                        End If

                    Else

                        ' The end index is inclusive. For example, lSent = 10 and lBuff = 5 give
                        ' iE = 14, so bytes 10 through 14 are written in five calls.
                        Dim iE As Integer = lSent + lBuff - 1

                        ' Handshake state is checked once before the loop. It is not rechecked
                        ' between the individual byte writes.
                        If eHandshake = cPrinters.eHandShake.DSR AndAlso objPort.DsrHolding = False Then

                            iWait = 0
                            Dim dueTime As DateTime = DateTime.Now.AddSeconds(10)

                            Do While objPort.DsrHolding = False

                                Threading.Thread.Sleep(1)

                                iWait += 1    ' Guard against infinite loop
                                If iWait > 10000 Then
                                    cLog.Log(m_szAppPath, eLogFile, "In PrintUSB WritePortBytes DSRHolding FALSE - Timeout1")
                                    Return False

                                ElseIf DateTime.Compare(DateTime.Now, dueTime) > 0 Then
                                    cLog.Log(m_szAppPath, eLogFile, "In PrintUSB WritePortBytes DSRHolding FALSE - Timeout2")
                                    Return False
                                End If
                            Loop

                        End If

                        If eHandshake = cPrinters.eHandShake.RTS_CTS AndAlso objPort.CTSHolding = False Then

                            iWait = 0
                            Dim dueTime As DateTime = DateTime.Now.AddSeconds(10)

                            Do While objPort.CTSHolding = False

                                Threading.Thread.Sleep(1)

                                iWait += 1    ' Guard against infinite loop
                                If iWait > 10000 Then
                                    cLog.Log(m_szAppPath, eLogFile, "In PrintUSB WritePortBytes CTSHolding FALSE - Timeout1")
                                    Return False

                                ElseIf DateTime.Compare(DateTime.Now, dueTime) > 0 Then
                                    cLog.Log(m_szAppPath, eLogFile, "In PrintUSB WritePortBytes CTSHolding FALSE - Timeout2")
                                    Return False
                                End If
                            Loop

                        End If

                        ' Stops at the first failed byte and logs its index. Bytes before that
                        ' index have already gone to the port, and bOK is left False for the
                        ' caller.
                        For x As Integer = lSent To iE
                            Try
                                bOK = objPort.Write(arrBytes, x, 1)
                            Catch ex As Exception
                                cLog.Log(m_szAppPath, eLogFile, "In PrintUSB WritePortBytes WriteEx: " & ex.Message, cLog.SeverityLevel.eError)
                                bOK = False
                            End Try
                            If Not bOK Then
                                cLog.Log(m_szAppPath, eLogFile, "In PrintUSB WritePortBytes Failed x = " & x)
                                Exit For
                            End If
                        Next

                    End If

                Else
                    ' The three precondition failures log to the PrintDoc log type rather than to
                    ' the eLogFile passed in.
                    bOK = False
                    cLog.Log(m_szAppPath, cLog.eLogType.PrintDoc, "In USB WritePortBytes No Bytes")
                End If

            Else
                bOK = False
                cLog.Log(m_szAppPath, cLog.eLogType.PrintDoc, "In USB WritePortBytes Port Not Open")
            End If

        Else
            bOK = False
            cLog.Log(m_szAppPath, cLog.eLogType.PrintDoc, "In USB WritePortBytes No Port")
        End If

        If bOK Then
            ' The printer delay is applied after every successful call, including the last block,
            ' so the caller is paced between blocks.
            System.Threading.Thread.Sleep(iPrinterDelay)
        End If

        Return bOK

    End Function

#End Region

#Region "eServiceEFT Receipt"

    ''' <summary>
    ''' Builds an eService EFT receipt for printer lPrinterNo by appending lines in a fixed
    ''' top-to-bottom order. The order is terminal address, IDs, card details, amounts, a section
    ''' for the receipt type, the result, title, authorisation and cryptogram, and finally the date.
    ''' The return value only reports whether e was supplied: with e present it is always True.
    ''' </summary>
    Public Function CreateeServiceReceipt(ByVal e As ceServiceEFT.EftPrintArgs, ByVal lPrinterNo As Long) As Boolean

        Dim bPrinted As Boolean = False
        Dim bDisplayMessage As Boolean = False
        Dim bIsDCC As Boolean = False

        If e IsNot Nothing Then

            ' Set before any line is added; nothing later in the method resets it to False.
            bPrinted = True

            ' Assigns the target printer before the lines are queued through AddLine.
            PrinterNo = lPrinterNo

            Dim oPrintDocLine As cPrintDocLine

            ' Terminal Address
            If e.TerminalInfo IsNot Nothing Then
                ' Each non-null address entry becomes its own centred line. Null slots are
                ' skipped, so gaps in the array leave no blank lines.
                For x As Integer = 0 To e.TerminalInfo.m_arrAddress.Length - 1
                    If e.TerminalInfo.m_arrAddress(x) IsNot Nothing Then
                        oPrintDocLine = New cPrintDocLine
                        oPrintDocLine.AddEFTReceiptLine1(e.TerminalInfo.m_arrAddress(x), cPrintDocLine.enumJustify.eCentre)
                        AddLine = oPrintDocLine
                    End If
                Next
            End If

            ' TID and Auth Code
            oPrintDocLine = New cPrintDocLine
            ' Two-column line with the terminal ID on the left and the receipt number on the
            ' right.
            oPrintDocLine.AddEFTReceiptLine2("TID: " & e.Receipt.TID, "Receipt no: " & e.Receipt.AuthMessageNumber)
            AddLine = oPrintDocLine

            ' MID
            oPrintDocLine = New cPrintDocLine
            oPrintDocLine.AddEFTReceiptLine1("MID: " & e.Receipt.MerchantID, PosLink.cPrintDocLine.enumJustify.eLeft)
            AddLine = oPrintDocLine

            ' Header lines that are null or empty are dropped. Each remaining line is printed in
            ' the left column with an empty right column.
            For Each szLine As String In e.Receipt.HeaderInfo
                If szLine IsNot Nothing Then
                    If szLine.Length > 0 Then
                        oPrintDocLine = New cPrintDocLine
                        oPrintDocLine.AddEFTReceiptLine2(szLine, "")
                        AddLine = oPrintDocLine
                    End If
                End If
            Next

            ' The expiry caption is added only when an expiry date exists. The card number line is
            ' still printed either way, with an empty right column if no date is present.
            Dim szExpiry As String = String.Empty
            If e.Receipt.ExpireDate.Length > 0 Then
                szExpiry = "Valid to: " & e.Receipt.ExpireDate
            End If

            oPrintDocLine = New cPrintDocLine
            oPrintDocLine.AddEFTReceiptLine2(e.Receipt.CardNo, szExpiry)
            AddLine = oPrintDocLine

            ' The AID line appears only when the AID is non-empty.
            If e.Receipt.AID.Length > 0 Then
                oPrintDocLine = New cPrintDocLine
                oPrintDocLine.AddEFTReceiptLine2("AID: " & e.Receipt.AID, "")
                AddLine = oPrintDocLine
            End If

            oPrintDocLine = New cPrintDocLine
            ' Card scheme with the reader type in brackets, for example a scheme name followed by
            ' its reader type string in parentheses.
            oPrintDocLine.AddEFTReceiptLine2(e.Receipt.CardScheme & " (" & e.Receipt.ReaderTypeString & ")", "")
            AddLine = oPrintDocLine

            ' Contactless reads get an extra marker line on top of the reader type already shown
            ' above.
            If e.Receipt.ReaderType = ceServiceEFT.EndTransactionArgs.eReaderType.eContactless Then
                oPrintDocLine = New cPrintDocLine
                oPrintDocLine.AddEFTReceiptLine2("CONTACTLESS", "")
                AddLine = oPrintDocLine
            End If


            oPrintDocLine = New cPrintDocLine
            ' The transaction type heading is centred and passed three extra True flags, unlike
            ' the plain lines above it.
            oPrintDocLine.AddEFTReceiptLine1(e.Receipt.TransactionTypeString, PosLink.cPrintDocLine.enumJustify.eCentre, True, True, True)
            AddLine = oPrintDocLine

            ' The DCC layout is chosen by a string comparison with "2". Any other exponent,
            ' including an empty one, takes the plain amount layout in the Else branch. bIsDCC
            ' also controls the exchange-rate footer near the end.
            If e.Receipt.DCCCurrencyExponent = "2" Then

                ' 2dp Currency

                bIsDCC = True

                oPrintDocLine = New cPrintDocLine
                oPrintDocLine.AddEFTReceiptLine1("TRANSACTION AMOUNT:", PosLink.cPrintDocLine.enumJustify.eLeft)
                AddLine = oPrintDocLine

                oPrintDocLine = New cPrintDocLine
                ' The amount in terminal currency is printed with the currency code after the
                ' number, formatted to two decimals with the receipt's own decimal separator.
                oPrintDocLine.AddEFTReceiptLine1(cUtilities.FormatNumber(e.Receipt.TransactionAmountInTerminalCurrency, 2, e.Receipt.DecimalSeparator) & " " & e.Receipt.TerminalCurrency, PosLink.cPrintDocLine.enumJustify.eRight)
                AddLine = oPrintDocLine

                oPrintDocLine = New cPrintDocLine
                ' The rate is written as one unit of terminal currency equal to ExchangeRate units
                ' of transaction currency, using the values as supplied without reformatting.
                oPrintDocLine.AddEFTReceiptLine1("ESERVICE EXCHANGE RATE: 1 " & e.Receipt.TerminalCurrency & " = " & e.Receipt.ExchangeRate & " " & e.Receipt.TransactionCurrency, PosLink.cPrintDocLine.enumJustify.eLeft)
                AddLine = oPrintDocLine

                ' A provider caption with MarkupRate is printed when ProviderText exists.
                ' Otherwise a fixed mark-up figure is printed, but only when Version2 is False, so
                ' Version2 receipts without provider text get no mark-up line.
                If e.Receipt.ProviderText.Length > 0 Then
                    oPrintDocLine = New cPrintDocLine
                    oPrintDocLine.AddEFTReceiptLine1(e.Receipt.ProviderText & ": " & cUtilities.FormatNumber(e.Receipt.MarkupRate, 2, e.Receipt.DecimalSeparator) & "%", PosLink.cPrintDocLine.enumJustify.eLeft)
                    AddLine = oPrintDocLine
                Else
                    If e.Receipt.Version2 = False Then
                        oPrintDocLine = New cPrintDocLine
                        oPrintDocLine.AddEFTReceiptLine1("EXCHANGE RATE INCLUDES MARK-UP: " & cUtilities.FormatNumber(3, 2, e.Receipt.DecimalSeparator) & "%", PosLink.cPrintDocLine.enumJustify.eLeft)
                        AddLine = oPrintDocLine
                    End If
                End If

                If e.Receipt.MarkupText.Length > 0 Then
                    oPrintDocLine = New cPrintDocLine
                    ' Mark-up text is wrapped across lines and followed by a blank line from
                    ' AddBlankLine, rather than from a cPrintDocLine built with BlankLine.
                    oPrintDocLine.AddTextWrapLine(e.Receipt.MarkupText)
                    AddLine = oPrintDocLine
                    AddBlankLine()    ' Add a blank line
                End If

                oPrintDocLine = New cPrintDocLine
                ' Total caption and amount in transaction currency. These pass a True fifth flag,
                ' as the non-DCC amount lines do.
                oPrintDocLine.AddEFTReceiptLine1("TOTAL TRANSACTION AMOUNT:", PosLink.cPrintDocLine.enumJustify.eLeft, , , True)
                AddLine = oPrintDocLine

                oPrintDocLine = New cPrintDocLine
                oPrintDocLine.AddEFTReceiptLine1(cUtilities.FormatNumber(e.Receipt.TransactionAmount, 2, e.Receipt.DecimalSeparator) & " " & e.Receipt.TransactionCurrency, PosLink.cPrintDocLine.enumJustify.eRight, , , True)
                AddLine = oPrintDocLine

            Else

                ' The non-DCC layout prints TransactionAmountMinusDeductions with the currency
                ' before the number. For example, a currency code and 12.50 give "code 12.50",
                ' whereas the DCC branch puts the code after the amount.
                oPrintDocLine = New cPrintDocLine
                oPrintDocLine.AddEFTReceiptLine1("TRANSACTION AMOUNT", PosLink.cPrintDocLine.enumJustify.eLeft, , , True)
                AddLine = oPrintDocLine

                oPrintDocLine = New cPrintDocLine
                oPrintDocLine.AddEFTReceiptLine1(e.Receipt.TransactionCurrency & " " & cUtilities.FormatNumber(e.Receipt.TransactionAmountMinusDeductions, 2, e.Receipt.DecimalSeparator), PosLink.cPrintDocLine.enumJustify.eRight, , , True)
                AddLine = oPrintDocLine

            End If

            ' Only the customer, merchant and signature-for-merchant receipt types add a section
            ' here. Any other receipt type goes straight on to the result-code section.
            Select Case e.ReceiptType

                Case ceServiceEFT.EndTransactionArgs.eReceiptType.eCustomer

                    oPrintDocLine = New cPrintDocLine
                    oPrintDocLine.AddEFTReceiptLine1("CUSTOMER RECEIPT", cPrintDocLine.enumJustify.eCentre, False, False, True, True)
                    AddLine = oPrintDocLine

                    ' Tip and cashback lines appear only when non-zero. Either one sets
                    ' bDisplayMessage so that a SUMMARY line with the full TransactionAmount
                    ' follows. For example, a tip of 2.00 with no cashback prints TIP then
                    ' SUMMARY.
                    If e.Receipt.TipValue <> 0 Then
                        oPrintDocLine = New cPrintDocLine
                        oPrintDocLine.AddEFTReceiptLine2("TIP:", e.Receipt.TransactionCurrency & " " & cUtilities.FormatNumber(e.Receipt.TipValue, 2, e.Receipt.DecimalSeparator))
                        AddLine = oPrintDocLine
                        bDisplayMessage = True
                    End If

                    If e.Receipt.CashBackAmount <> 0 Then
                        oPrintDocLine = New cPrintDocLine
                        oPrintDocLine.AddEFTReceiptLine2("CASHBACK:", e.Receipt.TransactionCurrency & " " & cUtilities.FormatNumber(e.Receipt.CashBackAmount, 2, e.Receipt.DecimalSeparator))
                        AddLine = oPrintDocLine
                        bDisplayMessage = True
                    End If

                    If bDisplayMessage Then
                        oPrintDocLine = New cPrintDocLine
                        oPrintDocLine.AddEFTReceiptLine2("SUMMARY:", e.Receipt.TransactionCurrency & " " & cUtilities.FormatNumber(e.Receipt.TransactionAmount, 2, e.Receipt.DecimalSeparator))
                        AddLine = oPrintDocLine
                    End If


                    ' DCC text slots 1 and 2 are read. Only slot 1 is followed by a blank
                    ' separator line.
                    If e.Receipt.DCCText(1).Length > 0 Then
                        oPrintDocLine = New cPrintDocLine
                        oPrintDocLine.AddTextWrapLine(e.Receipt.DCCText(1))
                        AddLine = oPrintDocLine
                        oPrintDocLine = New cPrintDocLine
                        oPrintDocLine.BlankLine()
                        AddLine = oPrintDocLine
                    End If

                    If e.Receipt.DCCText(2).Length > 0 Then
                        oPrintDocLine = New cPrintDocLine
                        oPrintDocLine.AddTextWrapLine(e.Receipt.DCCText(2))
                        AddLine = oPrintDocLine
                    End If


                    ' The verification method line is left off refused transactions.
                    If e.Receipt.TransactionResultCode <> ceServiceEFT.EndTransactionArgs.eTransactionResultCode.eTransactionRefused Then
                        oPrintDocLine = New cPrintDocLine
                        oPrintDocLine.AddEFTReceiptLine1(e.Receipt.VerifyMethodString2, PosLink.cPrintDocLine.enumJustify.eCentre, , , True)
                        AddLine = oPrintDocLine
                    End If

                Case ceServiceEFT.EndTransactionArgs.eReceiptType.eMerchant

                    oPrintDocLine = New cPrintDocLine
                    oPrintDocLine.AddEFTReceiptLine1("MERCHANT RECEIPT", cPrintDocLine.enumJustify.eCentre, False, False, True, True)
                    AddLine = oPrintDocLine

                    If e.Receipt.TipValue <> 0 Then
                        oPrintDocLine = New cPrintDocLine
                        oPrintDocLine.AddEFTReceiptLine2("TIP:", e.Receipt.TransactionCurrency & " " & cUtilities.FormatNumber(e.Receipt.TipValue, 2, e.Receipt.DecimalSeparator))
                        AddLine = oPrintDocLine
                        bDisplayMessage = True
                    End If

                    If e.Receipt.CashBackAmount <> 0 Then
                        oPrintDocLine = New cPrintDocLine
                        oPrintDocLine.AddEFTReceiptLine2("CASHBACK:", e.Receipt.TransactionCurrency & " " & cUtilities.FormatNumber(e.Receipt.CashBackAmount, 2, e.Receipt.DecimalSeparator))
                        AddLine = oPrintDocLine
                        bDisplayMessage = True
                    End If

                    If bDisplayMessage Then
                        oPrintDocLine = New cPrintDocLine
                        oPrintDocLine.AddEFTReceiptLine2("SUMMARY:", e.Receipt.TransactionCurrency & " " & cUtilities.FormatNumber(e.Receipt.TransactionAmount, 2, e.Receipt.DecimalSeparator))
                        AddLine = oPrintDocLine
                    End If

                    If e.Receipt.DCCText(1).Length > 0 Then
                        oPrintDocLine = New cPrintDocLine
                        oPrintDocLine.AddTextWrapLine(e.Receipt.DCCText(1))
                        AddLine = oPrintDocLine
                        oPrintDocLine = New cPrintDocLine
                        oPrintDocLine.BlankLine()
                        AddLine = oPrintDocLine
                    End If

                    If e.Receipt.DCCText(2).Length > 0 Then
                        oPrintDocLine = New cPrintDocLine
                        oPrintDocLine.AddTextWrapLine(e.Receipt.DCCText(2))
                        AddLine = oPrintDocLine
                    End If

                    If e.Receipt.TransactionResultCode <> ceServiceEFT.EndTransactionArgs.eTransactionResultCode.eTransactionRefused Then

                        oPrintDocLine = New cPrintDocLine
                        oPrintDocLine.AddEFTReceiptLine1(e.Receipt.VerifyMethodString2, PosLink.cPrintDocLine.enumJustify.eCentre, , , True)
                        AddLine = oPrintDocLine

                        ' On the standard merchant copy, the debit or credit wording is printed
                        ' only when the reader type is not ICC. A refund says credit; every other
                        ' transaction type says debit.
                        If e.Receipt.ReaderType <> ceServiceEFT.EndTransactionArgs.eReaderType.eICC Then

                            If e.Receipt.TransactionType = ceServiceEFT.eTransType.eRefund Then
                                oPrintDocLine = New cPrintDocLine
                                oPrintDocLine.AddEFTReceiptLine1("Please credit my account", PosLink.cPrintDocLine.enumJustify.eCentre)
                                AddLine = oPrintDocLine
                            Else
                                oPrintDocLine = New cPrintDocLine
                                oPrintDocLine.AddEFTReceiptLine1("Please debit my account", PosLink.cPrintDocLine.enumJustify.eCentre)
                                AddLine = oPrintDocLine
                            End If

                        End If

                    End If

                ' The signature variant repeats the merchant header, tip, cashback, summary and
                ' DCC text. It prints the debit or credit wording for any reader type, and does
                ' not print the verification method line.
                Case ceServiceEFT.EndTransactionArgs.eReceiptType.eSignatureForMerchant

                    oPrintDocLine = New cPrintDocLine
                    oPrintDocLine.AddEFTReceiptLine1("MERCHANT RECEIPT", cPrintDocLine.enumJustify.eCentre, False, False, True, True)
                    AddLine = oPrintDocLine

                    If e.Receipt.TipValue <> 0 Then
                        oPrintDocLine = New cPrintDocLine
                        oPrintDocLine.AddEFTReceiptLine2("TIP:", e.Receipt.TransactionCurrency & " " & cUtilities.FormatNumber(e.Receipt.TipValue, 2, e.Receipt.DecimalSeparator))
                        AddLine = oPrintDocLine
                        bDisplayMessage = True
                    End If

                    If e.Receipt.CashBackAmount <> 0 Then
                        oPrintDocLine = New cPrintDocLine
                        oPrintDocLine.AddEFTReceiptLine2("CASHBACK:", e.Receipt.TransactionCurrency & " " & cUtilities.FormatNumber(e.Receipt.CashBackAmount, 2, e.Receipt.DecimalSeparator))
                        AddLine = oPrintDocLine
                        bDisplayMessage = True
                    End If

                    If bDisplayMessage Then
                        oPrintDocLine = New cPrintDocLine
                        oPrintDocLine.AddEFTReceiptLine2("SUMMARY:", e.Receipt.TransactionCurrency & " " & cUtilities.FormatNumber(e.Receipt.TransactionAmount, 2, e.Receipt.DecimalSeparator))
                        AddLine = oPrintDocLine
                    End If


                    If e.Receipt.DCCText(1).Length > 0 Then
                        oPrintDocLine = New cPrintDocLine
                        oPrintDocLine.AddTextWrapLine(e.Receipt.DCCText(1))
                        AddLine = oPrintDocLine
                        oPrintDocLine = New cPrintDocLine
                        oPrintDocLine.BlankLine()
                        AddLine = oPrintDocLine
                    End If

                    If e.Receipt.DCCText(2).Length > 0 Then
                        oPrintDocLine = New cPrintDocLine
                        oPrintDocLine.AddTextWrapLine(e.Receipt.DCCText(2))
                        AddLine = oPrintDocLine
                    End If


                    ' Refused transactions get no debit or credit wording, because there is
                    ' nothing to authorise.
                    If e.Receipt.TransactionResultCode <> ceServiceEFT.EndTransactionArgs.eTransactionResultCode.eTransactionRefused Then

                        If e.Receipt.TransactionType = ceServiceEFT.eTransType.eRefund Then
                            oPrintDocLine = New cPrintDocLine
                            oPrintDocLine.AddEFTReceiptLine1("Please credit my account", PosLink.cPrintDocLine.enumJustify.eCentre)
                            AddLine = oPrintDocLine
                        Else
                            oPrintDocLine = New cPrintDocLine
                            oPrintDocLine.AddEFTReceiptLine1("Please debit my account", PosLink.cPrintDocLine.enumJustify.eCentre)
                            AddLine = oPrintDocLine
                        End If

                    End If

                    ' Blank Lines
                    oPrintDocLine = New cPrintDocLine
                    ' Three blank lines leave space above the dashed signature line.
                    oPrintDocLine.BlankLine()
                    AddLine = oPrintDocLine

                    oPrintDocLine = New cPrintDocLine
                    oPrintDocLine.BlankLine()
                    AddLine = oPrintDocLine

                    oPrintDocLine = New cPrintDocLine
                    oPrintDocLine.BlankLine()
                    AddLine = oPrintDocLine

                    ' Extra Dashed Line
                    oPrintDocLine = New cPrintDocLine
                    ' The dashed line is the signing line, and the centred caption below labels
                    ' it.
                    oPrintDocLine.AddDashesLine(True)
                    AddLine = oPrintDocLine

                    ' Signature caption
                    oPrintDocLine = New cPrintDocLine
                    oPrintDocLine.AddEFTReceiptLine1("Signature", PosLink.cPrintDocLine.enumJustify.eCentre)
                    AddLine = oPrintDocLine

                    ' Blank Line
                    oPrintDocLine = New cPrintDocLine
                    oPrintDocLine.BlankLine()
                    AddLine = oPrintDocLine

            End Select

            ' Every non-success result code adds a blank line and then a result block. Success
            ' adds nothing in this section.
            Select Case e.Receipt.TransactionResultCode

                Case Is <> ceServiceEFT.EndTransactionArgs.eTransactionResultCode.eSuccess

                    oPrintDocLine = New cPrintDocLine
                    oPrintDocLine.BlankLine()
                    AddLine = oPrintDocLine

                    ' For a refusal, the terminal message is printed if present, followed by
                    ' TRANSACTION VOIDED for a reversal or REJECTED otherwise.
                    If e.Receipt.TransactionResultCode = ceServiceEFT.EndTransactionArgs.eTransactionResultCode.eTransactionRefused Then

                        If e.Receipt.Message.Length > 0 Then

                            oPrintDocLine = New cPrintDocLine
                            oPrintDocLine.AddEFTReceiptLine1(e.Receipt.Message, PosLink.cPrintDocLine.enumJustify.eCentre, , True, True, True)
                            AddLine = oPrintDocLine

                        End If

                        If e.Receipt.IsReversal Then
                            oPrintDocLine = New cPrintDocLine
                            oPrintDocLine.AddEFTReceiptLine1("TRANSACTION VOIDED", PosLink.cPrintDocLine.enumJustify.eCentre, , True, True)
                            AddLine = oPrintDocLine
                        Else
                            oPrintDocLine = New cPrintDocLine
                            oPrintDocLine.AddEFTReceiptLine1("REJECTED", PosLink.cPrintDocLine.enumJustify.eCentre, , True, True)
                            AddLine = oPrintDocLine
                        End If

                    Else
                        ' For other failure codes, each error text entry becomes a centred line.
                        ' Only the first entry gets the same extra flags as the refusal message;
                        ' later entries pass only the fifth flag. A null collection adds nothing.
                        If e.Receipt.TransactionResultErrorText IsNot Nothing Then
                            Dim iTemp As Integer = 0
                            For Each szText As String In e.Receipt.TransactionResultErrorText
                                If iTemp = 0 Then
                                    oPrintDocLine = New cPrintDocLine
                                    oPrintDocLine.AddEFTReceiptLine1(szText, PosLink.cPrintDocLine.enumJustify.eCentre, , True, True, True)
                                    AddLine = oPrintDocLine
                                    iTemp += 1
                                Else
                                    oPrintDocLine = New cPrintDocLine
                                    oPrintDocLine.AddEFTReceiptLine1(szText, PosLink.cPrintDocLine.enumJustify.eCentre, , , True)
                                    AddLine = oPrintDocLine
                                    iTemp += 1
                                End If
                            Next

                        End If
                    End If

            End Select

            ' Add transaction title
            oPrintDocLine = New cPrintDocLine
            ' This blank line is always added, whether or not a payment title follows.
            oPrintDocLine.BlankLine()
            AddLine = oPrintDocLine

            ' The title block consists of a caption, the title itself and a trailing blank line,
            ' and appears only for a non-empty title.
            If e.Receipt.Transactiontitle.Length > 0 Then

                oPrintDocLine = New cPrintDocLine
                oPrintDocLine.AddEFTReceiptLine1("PAYMENT TITLE:", PosLink.cPrintDocLine.enumJustify.eLeft)
                AddLine = oPrintDocLine

                oPrintDocLine = New cPrintDocLine
                oPrintDocLine.AddEFTReceiptLine1(e.Receipt.Transactiontitle, PosLink.cPrintDocLine.enumJustify.eLeft)
                AddLine = oPrintDocLine

                oPrintDocLine = New cPrintDocLine
                oPrintDocLine.BlankLine()
                AddLine = oPrintDocLine

            End If

            If e.Receipt.AuthCode.Length > 0 Then

                oPrintDocLine = New cPrintDocLine
                ' The auth type is bracketed and immediately followed by the code with no space
                ' between them.
                oPrintDocLine.AddEFTReceiptLine1("Authorisation code: (" & e.Receipt.AuthTypeString & ")" & e.Receipt.AuthCode, PosLink.cPrintDocLine.enumJustify.eLeft)
                AddLine = oPrintDocLine

            End If

            ' The cryptogram line is printed only when a cryptogram exists, prefixed with its type
            ' and a colon when a type is also supplied.
            If e.Receipt.EMVTransactionCryptogram.Length > 0 Then

                Dim szEMVTransactionCryptogram As String = String.Empty
                If e.Receipt.EMVCryptogramType.Length > 0 Then
                    szEMVTransactionCryptogram = e.Receipt.EMVCryptogramType & ": "
                End If

                oPrintDocLine = New cPrintDocLine
                oPrintDocLine.AddEFTReceiptLine1(szEMVTransactionCryptogram & e.Receipt.EMVTransactionCryptogram, PosLink.cPrintDocLine.enumJustify.eLeft)
                AddLine = oPrintDocLine

            End If

            oPrintDocLine = New cPrintDocLine
            oPrintDocLine.BlankLine()
            AddLine = oPrintDocLine

            ' The exchange-rate footer appears only when the DCC branch above was taken.
            If bIsDCC Then

                oPrintDocLine = New cPrintDocLine
                oPrintDocLine.AddEFTReceiptLine1("Exchange rate is based on eService", PosLink.cPrintDocLine.enumJustify.eLeft)
                AddLine = oPrintDocLine

                oPrintDocLine = New cPrintDocLine
                oPrintDocLine.AddEFTReceiptLine1("Rate as at DATE: " & e.Receipt.TransactionDateFormatted, PosLink.cPrintDocLine.enumJustify.eLeft)
                AddLine = oPrintDocLine

            End If

            oPrintDocLine = New cPrintDocLine
            oPrintDocLine.BlankLine()
            AddLine = oPrintDocLine

            oPrintDocLine = New cPrintDocLine
            ' Date and time share the final two-column line, which always closes the receipt.
            oPrintDocLine.AddEFTReceiptLine2("DATE: " & e.Receipt.TransactionDateFormatted, "HOUR: " & e.Receipt.TransactionTime)
            AddLine = oPrintDocLine

        End If

        ' False only when e was Nothing, in which case no lines were added and PrinterNo was left
        ' unchanged.
        Return bPrinted

    End Function

#End Region

End Class
