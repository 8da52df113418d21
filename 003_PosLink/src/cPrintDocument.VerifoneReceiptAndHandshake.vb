' Builds a card-payment receipt as a sequence of print lines on this document, and pushes ranges
' of raw bytes out to parallel, OPOS, serial and Windows-spooler printer ports.
' CreateVerifoneReceipt appends lines through AddLine in a fixed top-to-bottom order, so the order
' of its blocks is the printed order. Each WritePortBytes overload takes a start offset and a
' length into a byte array, waits for the port's flow-control line where the handshake mode asks
' for it, writes the range in one call or one byte at a time, then pauses for the printer delay.
' The serial overload hands its waiting to CheckHandShake, which polls through the
' exception-tolerant DSRHolding and CTSHolding wrappers and logs timeouts. GetZebraImageData packs
' a bitmap into one-bit-per-pixel bytes, row by row.
Option Strict Off
Imports System.IO.Ports
Imports System.Threading
Imports System.Threading.Thread
Imports EposDatabase

Partial Public Class cPrintDocument


    ''' <summary>
    ''' Returns True once the receipt data passes the null and Unknown-type checks, whatever lines
    ''' follow; on False no lines are added and PrinterNo is left unchanged. Lines are appended to
    ''' this document in the order they are built, so moving a block moves it on paper.
    ''' </summary>
    Public Function CreateVerifoneReceipt(ByVal objVerifoneData As cEFTReceipt, ByVal lPrinterNo As Long) As Boolean
        Dim bRet As Boolean = False
        Dim szCurrencySymbol As String
        Dim objLine As cPrintDocLine

        If Not objVerifoneData Is Nothing Then
            ' An Unknown receipt type is treated the same as missing data: nothing is printed.
            If Not objVerifoneData.ReceiptType = cEFTReceipt.eReceiptType.Unknown Then

                szCurrencySymbol = (New cCurrency).GetSymbol(objVerifoneData.CurrencyAbbreviation)
                ' When no symbol is found for the abbreviation, the abbreviation itself is used as
                ' the prefix for Amount and Total.
                If szCurrencySymbol.Length = 0 Then szCurrencySymbol = objVerifoneData.CurrencyAbbreviation

                bRet = True

                ' Set before any line is added, so the whole receipt is tied to the requested
                ' printer.
                Me.PrinterNo = lPrinterNo

                ' Copy text is optional and only printed when non-empty; the blank line after it
                ' is always added.
                If objVerifoneData.CopyText.Length > 0 Then
                    objLine = New cPrintDocLine
                    objLine.AddEFTReceiptLine1(objVerifoneData.CopyText, cPrintDocLine.enumJustify.eCentre, False, False, False, False)
                    Me.AddLine = objLine
                End If

                objLine = New cPrintDocLine
                objLine.BlankLine()
                Me.AddLine = objLine

                ' The duplicate banner is framed by blank lines above and below so it stands apart
                ' from the copy text and the header.
                If objVerifoneData.m_bDuplicate = True Then
                    objLine = New cPrintDocLine
                    objLine.BlankLine()
                    Me.AddLine = objLine

                    objLine = New cPrintDocLine
                    objLine.AddEFTReceiptLine1("DUPLICATE RECEIPT", cPrintDocLine.enumJustify.eCentre, False, False, False, False)
                    Me.AddLine = objLine

                    objLine = New cPrintDocLine
                    objLine.BlankLine()
                    Me.AddLine = objLine
                End If

                ' Header lines are skipped when the collection is Nothing; each entry becomes one
                ' centred line.
                If Not objVerifoneData.HeaderLines Is Nothing Then
                    For Each Line As String In objVerifoneData.HeaderLines
                        objLine = New cPrintDocLine
                        objLine.AddEFTReceiptLine1(Line, cPrintDocLine.enumJustify.eCentre, False, False, False, False)
                        Me.AddLine = objLine
                    Next
                End If

                ' A dashed separator divides the header from the card and transaction details.
                objLine = New cPrintDocLine
                objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eItems)
                Me.AddLine = objLine

                objLine = New cPrintDocLine
                objLine.AddEFTReceiptLine2(objVerifoneData.CardScheme, String.Empty, False, False, False)
                Me.AddLine = objLine

                objLine = New cPrintDocLine
                objLine.AddEFTReceiptLine2(objVerifoneData.PAN, String.Empty, False, False, False)
                Me.AddLine = objLine

                ' Expiry is printed on the merchant copy only; a customer copy never shows it.
                If objVerifoneData.ReceiptType = cEFTReceipt.eReceiptType.MerchantReceipt Then
                    objLine = New cPrintDocLine
                    objLine.AddEFTReceiptLine2("Expiry:", objVerifoneData.ExpiryDate, False, False, False)
                    Me.AddLine = objLine
                End If

                objLine = New cPrintDocLine
                objLine.AddEFTReceiptLine2(objVerifoneData.TxnType, String.Empty, False, False, False)
                Me.AddLine = objLine

                objLine = New cPrintDocLine
                objLine.AddEFTReceiptLine2(objVerifoneData.CaptureMethod, String.Empty, False, False, False)
                Me.AddLine = objLine

                objLine = New cPrintDocLine
                objLine.AddEFTReceiptLine1(objVerifoneData.CreditDebitMessage, cPrintDocLine.enumJustify.eCentre, False, False, False, False)
                Me.AddLine = objLine

                objLine = New cPrintDocLine
                ' Amount and Total both go through FormatVal with the symbol chosen above, so both
                ' carry the same currency prefix.
                objLine.AddEFTReceiptLine2("Amount:", EposDatabase.cUtilities.FormatVal(szCurrencySymbol, objVerifoneData.m_dAmount), False, False, False)
                Me.AddLine = objLine

                objLine = New cPrintDocLine
                objLine.AddEFTReceiptLine2("Total:", EposDatabase.cUtilities.FormatVal(szCurrencySymbol, objVerifoneData.m_dTotal), False, False, False)
                Me.AddLine = objLine

                ' When a signature is needed, the CVM text is upper-cased and followed by a blank
                ' line, a left-aligned X, another blank line and a dashed rule, leaving space to
                ' sign; otherwise the CVM text is printed as it is on one centred line.
                If objVerifoneData.SignatureRequired = True Then
                    objLine = New cPrintDocLine
                    objLine.BlankLine()
                    Me.AddLine = objLine

                    objLine = New cPrintDocLine
                    objLine.AddEFTReceiptLine1(objVerifoneData.CVM.ToUpper, cPrintDocLine.enumJustify.eCentre, False, False, True, False)
                    Me.AddLine = objLine

                    objLine = New cPrintDocLine
                    objLine.BlankLine()
                    Me.AddLine = objLine

                    objLine = New cPrintDocLine
                    objLine.AddEFTReceiptLine1("X", cPrintDocLine.enumJustify.eLeft, False, False, True, False)
                    Me.AddLine = objLine

                    objLine = New cPrintDocLine
                    objLine.BlankLine()
                    Me.AddLine = objLine

                    objLine = New cPrintDocLine
                    objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eItems)
                    Me.AddLine = objLine
                Else
                    objLine = New cPrintDocLine
                    objLine.AddEFTReceiptLine1(objVerifoneData.CVM, cPrintDocLine.enumJustify.eCentre, False, False, False, False)
                    Me.AddLine = objLine
                End If

                ' Each of the two keep-text lines is printed only when it has content, so an empty
                ' one leaves no blank gap.
                If objVerifoneData.KeepText1.Length > 0 Then
                    objLine = New cPrintDocLine
                    objLine.AddEFTReceiptLine1(objVerifoneData.KeepText1, cPrintDocLine.enumJustify.eCentre, False, False, False, False)
                    Me.AddLine = objLine
                End If

                If objVerifoneData.KeepText2.Length > 0 Then
                    objLine = New cPrintDocLine
                    objLine.AddEFTReceiptLine1(objVerifoneData.KeepText2, cPrintDocLine.enumJustify.eCentre, False, False, False, False)
                    Me.AddLine = objLine
                End If

                ' PTID is optional, while MID, TID, date and time below are always printed, even
                ' when empty.
                If objVerifoneData.PTID.Length > 0 Then
                    objLine = New cPrintDocLine
                    objLine.AddEFTReceiptLine2("PTID:", objVerifoneData.PTID, False, False, False)
                    Me.AddLine = objLine
                End If

                objLine = New cPrintDocLine
                objLine.AddEFTReceiptLine2("MID:", objVerifoneData.MID, False, False, False)
                Me.AddLine = objLine

                objLine = New cPrintDocLine
                objLine.AddEFTReceiptLine2("TID:", objVerifoneData.TID, False, False, False)
                Me.AddLine = objLine

                objLine = New cPrintDocLine
                objLine.AddEFTReceiptLine2("Date:", objVerifoneData.TransactionDate, False, False, False)
                Me.AddLine = objLine

                objLine = New cPrintDocLine
                objLine.AddEFTReceiptLine2("Time:", objVerifoneData.TransactionTime, False, False, False)
                Me.AddLine = objLine

                ' EFTSN appears only on a merchant copy, and only when it is non-empty.
                If objVerifoneData.ReceiptType = cEFTReceipt.eReceiptType.MerchantReceipt Then
                    If objVerifoneData.EFTSN.Length > 0 Then
                        objLine = New cPrintDocLine
                        objLine.AddEFTReceiptLine2("EFTSN:", objVerifoneData.EFTSN, False, False, False)
                        Me.AddLine = objLine
                    End If
                End If

                ' The token block is added only when a token ID exists, under its own dashed
                ' separator with a result line and the token ID.
                If objVerifoneData.TokenID.Length > 0 Then
                    objLine = New cPrintDocLine
                    objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eItems)
                    Me.AddLine = objLine

                    objLine = New cPrintDocLine
                    objLine.AddEFTReceiptLine1("Account On File", cPrintDocLine.enumJustify.eLeft, False, False, False, False)
                    Me.AddLine = objLine

                    objLine = New cPrintDocLine
                    objLine.AddEFTReceiptLine1("Registration Details", cPrintDocLine.enumJustify.eLeft, False, False, False, False)
                    Me.AddLine = objLine

                    objLine = New cPrintDocLine
                    objLine.AddEFTReceiptLine2("Result:", objVerifoneData.TokenRegistrationResult, False, False, False)
                    Me.AddLine = objLine

                    objLine = New cPrintDocLine
                    objLine.AddEFTReceiptLine2("Token ID:", objVerifoneData.TokenID, False, False, False)
                    Me.AddLine = objLine
                End If

                ' The authorisation block needs a non-empty auth code; the reference is printed
                ' with it even if the reference is empty.
                If objVerifoneData.AuthCode.Length > 0 Then
                    objLine = New cPrintDocLine
                    objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eItems)
                    Me.AddLine = objLine

                    objLine = New cPrintDocLine
                    objLine.AddEFTReceiptLine2("Authcode:", objVerifoneData.AuthCode, False, False, False)
                    Me.AddLine = objLine

                    objLine = New cPrintDocLine
                    objLine.AddEFTReceiptLine2("Ref:", objVerifoneData.Reference, False, False, False)
                    Me.AddLine = objLine

                    ' AID and App Seq are added only for EMV transactions; App Eff is further
                    ' limited to a merchant copy with a non-empty value.
                    If objVerifoneData.TransactionType = cEFTReceipt.eTransactionType.EMV Then
                        objLine = New cPrintDocLine
                        objLine.AddEFTReceiptLine2("AID:", objVerifoneData.AID, False, False, False)
                        Me.AddLine = objLine

                        If objVerifoneData.ReceiptType = cEFTReceipt.eReceiptType.MerchantReceipt Then
                            If objVerifoneData.AppEff.Length > 0 Then
                                objLine = New cPrintDocLine
                                objLine.AddEFTReceiptLine2("App Eff:", objVerifoneData.AppEff, False, False, False)
                                Me.AddLine = objLine
                            End If
                        End If

                        objLine = New cPrintDocLine
                        objLine.AddEFTReceiptLine2("App Seq:", objVerifoneData.AppSeq, False, False, False)
                        Me.AddLine = objLine
                    End If
                End If

                ' Footer lines close the receipt, one centred line per entry.
                For Each Line As String In objVerifoneData.FooterLines
                    objLine = New cPrintDocLine
                    objLine.AddEFTReceiptLine1(Line, cPrintDocLine.enumJustify.eCentre, False, False, False, False)
                    Me.AddLine = objLine
                Next
            End If
        End If

        Return (bRet)
    End Function

    ''' <summary>
    ''' Parallel-port writer: sends arrBytes(lSent) through arrBytes(lSent + lBuff - 1). With a
    ''' Nothing or closed port it returns False; with a Nothing array it returns True, so having
    ''' nothing to send counts as success.
    ''' </summary>
    Private Function WritePortBytes(ByRef objPort As cLPT, ByVal arrBytes() As Byte, ByVal lSent As Integer, ByVal lBuff As Integer, ByVal iPrinterDelay As Integer, ByVal eHandshake As cPrinters.eHandShake, ByVal iBlockNo As Integer, ByVal bLast As Boolean, ByVal bSendWholePacket As Boolean) As Boolean
        Dim bRetVal As Boolean = True
        Dim lCount As Integer = 0

        If objPort Is Nothing Then Return (False)
        If objPort.IsOpen = False Then Return (False)

        If arrBytes Is Nothing Then Return (True)

        ' Flow control is checked once before the write in both modes; in byte mode the line is
        ' not re-checked between bytes.
        If bSendWholePacket = True Then
            'send the whole packet at a time

            If eHandshake = cPrinters.eHandShake.enum_Hardware Then
                ' Each wait polls about every millisecond and gives up after 10000 polls, at least
                ' ten seconds, returning False without writing.
                If objPort.DsrHolding = False Then
                    lCount = 0
                    While objPort.DsrHolding = False
                        System.Threading.Thread.Sleep(1)
                        lCount += 1
                        If lCount > 10000 Then
                            Return (False)
                        End If
                    End While
                End If
            End If

            If eHandshake = cPrinters.eHandShake.enum_RTSCTS Then
                If objPort.CTSHolding = False Then
                    lCount = 0
                    While objPort.CTSHolding = False
                        System.Threading.Thread.Sleep(1)
                        lCount += 1
                        If lCount > 10000 Then
                            Return (False)
                        End If
                    End While
                End If
            End If

            ' An exception from Write is treated like Write returning False.
            Try
                bRetVal = objPort.Write(arrBytes, lSent, lBuff)
            Catch ex As Exception
                bRetVal = False
            End Try

            If bRetVal = True Then
                ' After the final block only, waits 200 ms before flushing so the port can finish
                ' passing data to the printer.
                If bLast = True Then
                    System.Threading.Thread.Sleep(200)
                    objPort.Flush()
                End If
            End If
        Else
            'send the data one byte at a time

            Dim lEnd As Integer = ((lSent + lBuff) - 1)

            'handshaking
            If eHandshake = cPrinters.eHandShake.enum_Hardware Then
                If objPort.DsrHolding = False Then
                    lCount = 0
                    While objPort.DsrHolding = False
                        System.Threading.Thread.Sleep(1)
                        lCount += 1
                        If lCount > 10000 Then
                            Return (False)
                        End If
                    End While
                End If
            End If

            If eHandshake = cPrinters.eHandShake.enum_RTSCTS Then
                If objPort.CTSHolding = False Then
                    lCount = 0
                    While objPort.CTSHolding = False
                        System.Threading.Thread.Sleep(1)
                        lCount += 1
                        If lCount > 10000 Then
                            Return (False)
                        End If
                    End While
                End If
            End If

            ' Example: lSent = 10 and lBuff = 4 write bytes 10, 11, 12 and 13 one at a time; lBuff
            ' = 0 writes nothing and returns True.
            For ilp As Integer = lSent To lEnd
                Try
                    bRetVal = objPort.Write(arrBytes, ilp, 1)
                Catch ex As Exception
                    bRetVal = False
                End Try

                'check the data written - failed
                If bRetVal = False Then
                    Exit For
                End If
            Next ilp
        End If

        ' The printer delay is applied only after a fully successful write, so a failed call
        ' returns at once.
        If bRetVal = True Then
            System.Threading.Thread.Sleep(iPrinterDelay)
        End If

        Return (bRetVal)
    End Function

    ''' <summary>
    ''' OPOS writer: unlike the parallel overload, it checks the flow-control line before every
    ''' single byte and always sends byte by byte. Null and closed-port cases return as in the
    ''' parallel overload.
    ''' </summary>
    Private Function WritePortBytes(ByRef objPort As cOpos, ByVal arrBytes() As Byte, ByVal lSent As Integer, ByVal lBuff As Integer, ByVal iPrinterDelay As Integer, ByVal eHandshake As cPrinters.eHandShake) As Boolean
        Dim bRetVal As Boolean = True
        Dim lCount As Integer = 0
        Dim iWritten As Integer

        If objPort Is Nothing Then Return (False)
        If objPort.ISOpen = False Then Return (False)
        If arrBytes Is Nothing Then Return (True)

        ' Last index of the range, inclusive; for example lSent = 0 and lBuff = 3 gives 2.
        Dim lEnd As Integer = ((lSent + lBuff) - 1)

        ' A DSR or CTS timeout on any byte returns False at once, leaving the earlier bytes
        ' already sent and skipping the printer delay.
        For ilp As Integer = lSent To lEnd
            'handshaking
            If eHandshake = cPrinters.eHandShake.enum_Hardware Then
                If objPort.DsrHolding = False Then
                    lCount = 0
                    While objPort.DsrHolding = False
                        System.Threading.Thread.Sleep(1)
                        lCount += 1
                        If lCount > 10000 Then
                            Return (False)
                        End If
                    End While
                End If
            End If

            If eHandshake = cPrinters.eHandShake.enum_RTSCTS Then
                If objPort.CTSHolding = False Then
                    lCount = 0
                    While objPort.CTSHolding = False
                        System.Threading.Thread.Sleep(1)
                        lCount += 1
                        If lCount > 10000 Then
                            Return (False)
                        End If
                    End While
                End If
            End If

            ' Each byte gets up to two PrintNormal attempts; it counts as sent when no exception
            ' is raised, and two failures stop the whole loop.
            For iWritten = 1 To 2
                Try
                    objPort.PrintNormal(arrBytes, ilp, 1)
                    bRetVal = True
                Catch ex As Exception
                    bRetVal = False
                End Try

                If bRetVal = True Then Exit For
            Next

            'check the data written - failed
            If bRetVal = False Then
                Exit For
            End If
        Next ilp

        If bRetVal = True Then
            System.Threading.Thread.Sleep(iPrinterDelay)
        End If

        Return (bRetVal)
    End Function

    ''' <summary>
    ''' An exception reading DSR is reported as True (line held), so a port fault does not leave the
    ''' handshake loop waiting; the write that follows then meets the fault.
    ''' </summary>
    Private Function DSRHolding(ByRef objPort As SerialPort) As Boolean
        Dim bRet As Boolean = True

        Try
            bRet = objPort.DsrHolding
        Catch ex As Exception
            bRet = True
        End Try

        Return (bRet)
    End Function

    ''' <summary>
    ''' Returns 0 when the count cannot be read, so callers see an empty input buffer instead of an
    ''' exception.
    ''' </summary>
    Private Function BytesToRead(ByRef objPort As SerialPort) As Integer
        Dim iRet As Integer

        Try
            iRet = objPort.BytesToRead
        Catch ex As Exception
            iRet = 0
        End Try

        Return (iRet)
    End Function

    ''' <summary>
    ''' True while the serial output buffer still holds data; an exception counts as empty and gives
    ''' False.
    ''' </summary>
    Private Function BytesToWrite(ByRef objPort As SerialPort) As Boolean
        Dim i As Integer

        Try
            i = objPort.BytesToWrite
        Catch ex As Exception
            i = 0
        End Try

        If i > 0 Then
            Return (True)
        Else
            Return (False)
        End If
    End Function


    ''' <summary>
    ''' Same test for the Windows printing port, which lets the Windows writer wait until its
    ''' pending data has drained.
    ''' </summary>
    Private Function BytesToWrite(ByVal objPort As cWindowsPrinting) As Boolean
        Dim i As Integer

        Try
            i = objPort.BytesToWrite
        Catch ex As Exception
            i = 0
        End Try

        If i > 0 Then
            Return (True)
        Else
            Return (False)
        End If
    End Function

    ''' <summary>
    ''' As with DSRHolding, an exception reading CTS is reported as True so the caller does not wait
    ''' on a faulted port.
    ''' </summary>
    Private Function CTSHolding(ByRef objPort As SerialPort) As Boolean
        Dim bRet As Boolean = True

        Try
            bRet = objPort.CtsHolding
        Catch ex As Exception
            bRet = True
        End Try

        Return (bRet)
    End Function

    ''' <summary>
    ''' Returns False only when a DSR or CTS wait times out. iSendBlock is ByRef so the caller's
    ''' block counter persists between calls within one write, which the pacing branch depends on.
    ''' </summary>
    Private Function CheckHandShake(ByRef iSendBlock As Integer, ByRef objPort As SerialPort, ByVal eHandshake As cPrinters.eHandShake) As Boolean
        Dim bRetVal As Boolean = True
        Dim lCount As Integer
        Dim sMSG As String

        Select Case eHandshake
            Case cPrinters.eHandShake.enum_Hardware
                'DSR
                If DSRHolding(objPort) = False Then

                    sMSG = ""

                    ' When the line is not held, a fixed 80 ms pause comes before polling starts.
                    System.Threading.Thread.Sleep(80)

                    lCount = 0

                    Dim sometime As DateTime
                    ' Two limits guard the wait: 10000 polls of at least 10 ms (at least 100
                    ' seconds) and a 10-second wall-clock deadline, so the deadline normally ends
                    ' the wait first.
                    sometime = DateTime.Now.AddSeconds(10)

                    While DSRHolding(objPort) = False
                        System.Threading.Thread.Sleep(10)

                        lCount += 1
                        If lCount > 10000 Then
                            sMSG = "In PrintSerial CheckHandShake " + "DSRHolding FALSE - Timeout1"
                            cLog.Log(m_szAppPath, cLog.eLogType.MSRLog, sMSG)
                            bRetVal = False
                            Exit While
                        End If

                        ' The two limits log different messages, so the log shows which one ended
                        ' the wait.
                        If DateTime.Now > sometime Then
                            sMSG = "In PrintSerial CheckHandShake " + "DSRHolding FALSE - Timeout2"
                            cLog.Log(m_szAppPath, cLog.eLogType.MSRLog, sMSG)
                            bRetVal = False
                            Exit While
                        End If

                    End While

                End If

            Case cPrinters.eHandShake.enum_RTSCTS
                'CTS
                If CTSHolding(objPort) = False Then

                    sMSG = ""

                    System.Threading.Thread.Sleep(80)

                    lCount = 0

                    Dim sometime As DateTime
                    sometime = DateTime.Now.AddSeconds(10)

                    While CTSHolding(objPort) = False
                        System.Threading.Thread.Sleep(10)

                        lCount += 1
                        If lCount > 10000 Then
                            sMSG = "In PrintSerial CheckHandShake " + "CTSHolding FALSE - Timeout1"
                            cLog.Log(m_szAppPath, cLog.eLogType.MSRLog, sMSG)
                            bRetVal = False
                            Exit While
                        End If

                        If DateTime.Now > sometime Then
                            sMSG = "In PrintSerial CheckHandShake " + "CTSHolding FALSE - Timeout2"
                            cLog.Log(m_szAppPath, cLog.eLogType.MSRLog, sMSG)
                            bRetVal = False
                            Exit While
                        End If

                    End While

                End If

            Case Else
                'must check the DSR every 100 bloks
                If iSendBlock >= 100 Then
                    ' Without DSR or CTS flow control, the counter paces the output: calls one to
                    ' one hundred only count up to 100, and the next call sees 100, sleeps 100 ms
                    ' and resets. In the serial byte loop this means a 100 ms pause before every
                    ' 101st byte.
                    Thread.Sleep(100)
                    iSendBlock = 0
                Else
                    iSendBlock += 1
                End If
        End Select

        Return (bRetVal)
    End Function

    ''' <summary>
    ''' Serial writer: like the others, it returns False for a Nothing or closed port and True for a
    ''' Nothing array, but it logs each case. Reading IsOpen is wrapped because a faulted port can
    ''' throw there.
    ''' </summary>
    Private Function WritePortBytes(ByRef objPort As SerialPort, ByVal arrBytes() As Byte, ByVal lSent As Integer, ByVal lBuff As Integer, ByVal iPrinterDelay As Integer, ByVal eHandshake As cPrinters.eHandShake, ByVal bSendWholePacket As Boolean) As Boolean
        Dim bRetVal As Boolean = True
        Dim bIsOpen As Boolean = False
        Dim sMSG As String

        If objPort Is Nothing Then
            sMSG = "In PrintSerial WritePortBytes Port is NULL"
            cLog.Log(m_szAppPath, cLog.eLogType.MSRLog, sMSG)
            Return (False)
        End If

        Try
            bIsOpen = objPort.IsOpen
        Catch ex As Exception
            bIsOpen = False
        End Try

        If bIsOpen = False Then
            sMSG = "In PrintSerial WritePortBytes Port is not open"
            cLog.Log(m_szAppPath, cLog.eLogType.MSRLog, sMSG)
            Return (False)
        End If

        If arrBytes Is Nothing Then
            sMSG = "In PrintSerial WritePortBytes arrbytes is NULL"
            cLog.Log(m_szAppPath, cLog.eLogType.MSRLog, sMSG)
            Return (True)
        End If

        ' lSendBlock starts at zero on each call, so in whole-packet mode, with one CheckHandShake
        ' call, the 100 ms pacing sleep never runs.
        Dim lEnd As Integer = ((lSent + lBuff) - 1)
        Dim lSendBlock As Integer = 0

        If bSendWholePacket = True Then
            'send the whole packet at a time

            If CheckHandShake(lSendBlock, objPort, eHandshake) = True Then

                ' SerialPort.Write returns nothing, so reaching the next line without an exception
                ' is what counts as success.
                Try
                    objPort.Write(arrBytes, lSent, lBuff)
                    bRetVal = True
                Catch ex As Exception
                    sMSG = "In PrintSerial WritePortBytes SendWholePacket Write Exception: " + ex.Message
                    cLog.Log(m_szAppPath, cLog.eLogType.MSRLog, sMSG, cLog.SeverityLevel.CriticalError)
                    bRetVal = False
                End Try

            Else
                bRetVal = False
            End If

        Else

            ' In byte mode the handshake is checked before every byte; a timeout or write
            ' exception stops the loop, and the bytes already sent stay sent.
            For ilp As Integer = lSent To lEnd
                If CheckHandShake(lSendBlock, objPort, eHandshake) = True Then

                    Try
                        objPort.Write(arrBytes, ilp, 1)
                        bRetVal = True
                    Catch ex As Exception
                        sMSG = "In PrintSerial WritePortBytes Write Exception: " + ex.Message + " On Count: " + CStr(ilp)
                        cLog.Log(m_szAppPath, cLog.eLogType.MSRLog, sMSG, cLog.SeverityLevel.CriticalError)
                        bRetVal = False
                    End Try

                Else
                    bRetVal = False
                End If

                If bRetVal = False Then
                    Exit For
                End If
            Next ilp

        End If

        If bRetVal = True Then

            ' Skips the sleep call when no delay is configured; every failure is logged once more
            ' with a generic message below.
            If iPrinterDelay > 0 Then
                System.Threading.Thread.Sleep(iPrinterDelay)
            End If

        Else
            sMSG = "In PrintSerial Out WritePortBytes Error"
            cLog.Log(m_szAppPath, cLog.eLogType.MSRLog, sMSG)
        End If

        Return (bRetVal)
    End Function

    ''' <summary>
    ''' Windows-spooler writer: it takes a handshake mode but does not test any flow-control line.
    ''' In whole-packet mode the write is tried twice and then waits for the port to report no bytes
    ''' left to write.
    ''' </summary>
    Private Function WritePortBytes(ByRef objPort As cWindowsPrinting, ByVal arrBytes() As Byte, ByVal lSent As Integer, ByVal lBuff As Integer, ByVal iPrinterDelay As Integer, ByVal eHandshake As cPrinters.eHandShake, ByVal bSendWholePacket As Boolean) As Boolean
        Dim bRetVal As Boolean = True
        Dim lCount As Integer = 0
        Dim lEnd As Integer
        Dim bIsOpen As Boolean = False
        Dim ilp As Integer
        Dim iTry As Integer

        If objPort Is Nothing Then Return (False)
        Try
            bIsOpen = objPort.ISOpen
        Catch ex As Exception
            bIsOpen = False
        End Try
        If bIsOpen = False Then Return (False)
        If arrBytes Is Nothing Then Return (True)

        lEnd = ((lSent + lBuff) - 1)

        If bSendWholePacket = True Then
            'send the whole packet at a time

            For iTry = 1 To 2
                ' A second attempt is made only when the first throws; success exits the retry
                ' loop.
                Try
                    objPort.Write(arrBytes, lSent, lBuff)
                    bRetVal = True
                Catch ex As Exception
                    bRetVal = False
                End Try
                If bRetVal = True Then Exit For
            Next

            ' Drain wait: polls BytesToWrite about every millisecond up to 10000 times, and on
            ' timeout returns False without applying the printer delay.
            If bRetVal = True Then
                lCount = 0
                While BytesToWrite(objPort)
                    System.Threading.Thread.Sleep(1)
                    lCount += 1
                    If lCount > 10000 Then
                        Return (False)
                    End If
                End While
            End If
        Else
            'send the data one byte at a time
            For ilp = lSent To lEnd
                ' Byte mode retries each byte twice and does not wait for the buffer to drain
                ' before the printer delay.
                For iTry = 1 To 2
                    Try
                        objPort.Write(arrBytes, ilp, 1)
                        bRetVal = True
                    Catch ex As Exception
                        bRetVal = False
                    End Try
                    If bRetVal = True Then Exit For
                Next

                'check the data written - failed
                If bRetVal = False Then
                    Exit For
                End If
            Next ilp
        End If

        If bRetVal = True Then
            System.Threading.Thread.Sleep(iPrinterDelay)
        End If

        Return (bRetVal)
    End Function

    ''' <summary>
    ''' Only the remainder is passed back, through iRemain; the quotient is dropped. It is called
    ''' here only with a divisor of 8.
    ''' </summary>
    Private Sub DivRem(ByVal iInt1 As Integer, ByVal iInt2 As Integer, ByRef iRemain As Integer)
        Dim iDiv As Integer

        iDiv = Math.DivRem(iInt1, iInt2, iRemain)
    End Sub

    ''' <summary>
    ''' Converts the bitmap into packed monochrome bytes in objRet: each row is padded to a whole
    ''' number of bytes, a dark pixel sets a bit and a near-white one leaves it clear, with the
    ''' leftmost pixel in the high bit. Bytes are stored row by row, left to right.
    ''' </summary>
    Private Sub GetZebraImageData(ByVal objLogoBMP As Bitmap, ByRef objRet As cGetLogoDataResult)
        Dim iRemain As Integer
        Dim arrCols As ArrayList = New ArrayList
        Dim iCols As Integer = 0
        Dim iDotBit As Integer = 0
        Dim lDot As Integer = 128
        Dim lByte As Integer = 0
        Dim ilp2 As Integer
        Dim ilp3 As Integer
        Dim ilp As Integer
        Dim objColor As Color

        DivRem(objLogoBMP.Width, 8, iRemain)

        ' Rounds the width up to a multiple of 8: a width of 10 leaves remainder 2, so the loop
        ' steps 8 then 16 and each row is 16 dots, or 2 bytes.
        ilp2 = objLogoBMP.Width
        If iRemain > 0 Then
            ilp2 = 0
            While ilp2 < objLogoBMP.Width
                ilp2 += 8
            End While
        End If

        'p1 number of cols *8
        'p2 number of rows
        Try
            ' Because ilp2 is a multiple of 8 the division is exact; for a 10 by 5 image, m_iCols
            ' is 2 and m_iRows is 5, giving 10 bytes.
            objRet.m_iCols = (ilp2 / 8)
            objRet.m_iRows = (objLogoBMP.Height)
        Catch ex As Exception

        End Try
        ' Clearing the array first makes the ReDim Preserve below start from an empty buffer on
        ' every call.
        objRet.m_arrBytes = Nothing
        For ilp = 0 To objLogoBMP.Height - 1
            For ilp3 = 0 To ilp2 - 1
                ' Padding columns past the real width only yield the thread; their bits stay
                ' clear, so the padding prints as white.
                If ilp >= objLogoBMP.Height Or ilp3 >= objLogoBMP.Width Then
                    Sleep(0)
                Else
                    ' GetPixel takes x then y, so ilp3 is the column and ilp the row. A pixel
                    ' counts as white only when red, green and blue are all above 230; anything
                    ' darker adds the current bit value to the byte.
                    objColor = objLogoBMP.GetPixel(ilp3, ilp)
                    'check the colour
                    If objColor.R > 230 And objColor.G > 230 And objColor.B > 230 Then
                        'leave the dot available
                    Else
                        lByte += lDot
                    End If
                End If

                ' After the eighth dot the byte is stored and the bit state resets; because each
                ' row is a multiple of 8 dots, every row starts on a fresh byte.
                If iDotBit = 7 Then
                    arrCols.Add(lByte)
                    Dim iSize As Integer
                    If objRet.m_arrBytes Is Nothing Then
                        iSize = 0
                    Else
                        iSize = objRet.m_arrBytes.Length
                    End If
                    ' The byte array grows by one element per stored byte, keeping the earlier
                    ' bytes in place.
                    ReDim Preserve objRet.m_arrBytes(iSize)
                    objRet.m_arrBytes(iSize) = lByte
                    iDotBit = 0
                    lDot = 128
                    lByte = 0
                Else
                    iDotBit += 1
                    ' The bit value halves from 128 down to 1 across the eight dots; the reset at
                    ' bit 7 stops it before it would reach zero.
                    lDot = CInt(lDot / 2)
                End If
            Next ilp3
        Next ilp
    End Sub
End Class
