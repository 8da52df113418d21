' Builds the raw byte sequences that cPrintDocument sends to receipt, kitchen and label printers:
' initialisation, page mode, logo download and recall, enquiry and status requests, feeds and
' cuts. It also tidies the document's line collection m_CollLines. Most builders first check
' whether the printer record's comms type is eUSSerial, then choose bytes by the config's
' PrintType (eZPL, eStar, eEscPOS) or by model number, and return Nothing when no sequence
' applies. For ZPL printers the calls fit a fixed order: SendLogoImageArray stores the graphic,
' StartPrintArray leaves a label format open, PrintLogoArray places fields inside it, and
' EndPrintArray closes it.
Imports EposDatabase
Imports EposWebComms
Imports EposComms
Imports System.IO.Ports
Imports System.Threading
Imports System.Drawing
Imports System.ServiceProcess
Imports System.IO
Imports System.Drawing.Printing

Partial Public Class cPrintDocument

#Region "Printer specific logo array"
    ''' <summary>
    ''' Returns a logo upload: a printer-specific header followed by the raw logo bytes, or, for
    ''' ZPL, a single text command with the bytes written out as hex. iColScan is the bytes per row
    ''' and iRowScan the row count. Returns Nothing when objConfig is Nothing or the print type
    ''' matches no case. Each header byte is assigned from an Integer, so with VB's default overflow
    ''' checking a column or row count above 255 raises an OverflowException.
    ''' </summary>
    Private Function SendLogoImageArray(ByVal iColScan As Integer, ByVal iRowScan As Integer, ByVal objConfig As cPrinterConfig, ByVal arrLogoBytes() As Byte) As Array
        Dim arrBytesToSend() As Byte = Nothing
        If objConfig Is Nothing = False Then
            Select Case objConfig.PrintType
                Case cPrinterConfig.ePrintType.eZPL
                    Dim arrCommands(3) As String

                    ' The ZPL download needs the total byte count and the bytes per row. For
                    ' example, 48 columns by 100 rows gives 4800, and a 4800-byte logo then
                    ' becomes 9600 hex characters.
                    Dim iBytes As Integer = iColScan * iRowScan
                    ' BitConverter.ToString gives pairs such as "1F-A0"; removing the dashes
                    ' leaves the continuous hex text that the command carries.
                    Dim szBytes As String = BitConverter.ToString(arrLogoBytes)
                    szBytes = Replace(szBytes, "-", String.Empty)
                    ' The graphic is stored on the printer as R:SAMPLE.GRF, the same name that
                    ' PrintLogoArray recalls with ^XGR. Only slot 0 of the four-slot array is
                    ' filled, and the loop skips empty slots.
                    arrCommands(0) = "~DGR:SAMPLE.GRF," & iBytes & "," & iColScan & "," & szBytes
                    For Each szVal As String In arrCommands
                        If szVal IsNot Nothing AndAlso szVal.Length > 0 Then
                            AddToArray(cUtilities.StringToByteArray(szVal), arrBytesToSend)
                        End If
                    Next
                    ' Returning here keeps the ZPL path out of the append below, because the logo
                    ' bytes are already embedded as hex text.
                    Return arrBytesToSend

                Case cPrinterConfig.ePrintType.eStar
                    arrBytesToSend = New Byte(7) {}
                    arrBytesToSend(0) = &H1B
                    arrBytesToSend(1) = &H1C
                    arrBytesToSend(2) = &H71
                    arrBytesToSend(3) = &H1

                    ' The column and row counts go in as single low bytes, each followed by a zero
                    ' high byte.
                    arrBytesToSend(4) = iColScan
                    arrBytesToSend(5) = &H0
                    arrBytesToSend(6) = iRowScan
                    arrBytesToSend(7) = &H0
                Case cPrinterConfig.ePrintType.eEscPOS
                    Select Case objConfig.ModelNo
                        Case cPrinters.eNumPrinterModels.eICSAdvanced
                            arrBytesToSend = New Byte(4) {}
                            arrBytesToSend(0) = &H1D
                            arrBytesToSend(1) = &H2A
                            arrBytesToSend(2) = &H1
                            arrBytesToSend(3) = iColScan
                            arrBytesToSend(4) = iRowScan

                        Case cPrinters.eNumPrinterModels.eICS8000 'also bixolon RP 400
                            ' The 19-byte header is a 4-byte prefix, the column and row counts,
                            ' the 7 bytes of "PosLink", and 6 zero bytes of padding. Indexes 0 to
                            ' 6 of arrName rely on "PosLink" producing at least seven bytes.
                            arrBytesToSend = New Byte(18) {}
                            arrBytesToSend(0) = &H1B
                            arrBytesToSend(1) = &H26
                            arrBytesToSend(2) = &H1
                            arrBytesToSend(3) = &H1

                            arrBytesToSend(4) = iColScan
                            arrBytesToSend(5) = iRowScan
                            Dim arrName() As Byte = ConvertStringToByteArray("PosLink")
                            arrBytesToSend(6) = arrName(0)
                            arrBytesToSend(7) = arrName(1)
                            arrBytesToSend(8) = arrName(2)
                            arrBytesToSend(9) = arrName(3)
                            arrBytesToSend(10) = arrName(4)
                            arrBytesToSend(11) = arrName(5)
                            arrBytesToSend(12) = arrName(6)
                            arrBytesToSend(13) = &H0
                            arrBytesToSend(14) = &H0
                            arrBytesToSend(15) = &H0
                            arrBytesToSend(16) = &H0
                            arrBytesToSend(17) = &H0
                            arrBytesToSend(18) = &H0

                        Case cPrinters.eNumPrinterModels.eZT410 'Citizen CPP 8001
                            ' This header carries no column or row counts.
                            arrBytesToSend = New Byte(2) {}
                            arrBytesToSend(0) = &H1D
                            arrBytesToSend(1) = &H2A
                            arrBytesToSend(2) = &H1

                        Case Else
                            ' The default ESC/POS header is two bytes followed by the column and
                            ' row counts.
                            arrBytesToSend = New Byte(3) {}
                            arrBytesToSend(0) = &H1D
                            arrBytesToSend(1) = &H2A
                            arrBytesToSend(2) = iColScan
                            arrBytesToSend(3) = iRowScan
                    End Select
            End Select
            ' Every non-ZPL branch that built a header gets the raw logo bytes appended after it,
            ' so the image data follows its own header.
            If arrBytesToSend Is Nothing = False Then
                AddToArray(arrLogoBytes, arrBytesToSend)
                Select Case objConfig.PrintType
                    Case Else
                        If objConfig.ModelNo <> cPrinters.eNumPrinterModels.eZT410 Then
                            Dim iByteCount As Integer = (iColScan * iRowScan * 8)
                            Dim iImageBytes As Integer = arrLogoBytes.Length
                        End If
                End Select
            End If
        End If

        Return arrBytesToSend
    End Function

    ''' <summary>
    ''' Returns a 3-byte request for non-serial printers and Nothing for eUSSerial ones. A Nothing
    ''' record counts as non-serial. It differs from PrinterStatusBytes only in its last byte, 2
    ''' here against 4 there.
    ''' </summary>
    Public Function PrinterOffLineBytes(objPrinterRec As cPrintersRec) As Array
        Dim arrBytesToSend() As Byte = Nothing
        Dim bSerial As Boolean = False
        If objPrinterRec Is Nothing = False Then
            If objPrinterRec.m_eCommsType = cPrinters.eNumCommsType.eUSSerial Then
                bSerial = True
            End If
        End If
        If bSerial = False Then
            arrBytesToSend = New Byte(2) {}
            arrBytesToSend(0) = &H10
            arrBytesToSend(1) = &H4
            arrBytesToSend(2) = &H2
        End If
        Return arrBytesToSend
    End Function
    ''' <summary>
    ''' Follows the same serial rule as PrinterOffLineBytes: Nothing for eUSSerial, otherwise three
    ''' bytes ending in &amp;H4.
    ''' </summary>
    Public Function PrinterStatusBytes(objPrinterRec As cPrintersRec) As Array
        Dim arrBytesToSend() As Byte = Nothing
        Dim bSerial As Boolean = False
        If objPrinterRec Is Nothing = False Then
            If objPrinterRec.m_eCommsType = cPrinters.eNumCommsType.eUSSerial Then
                bSerial = True
            End If
        End If
        If bSerial = False Then
            arrBytesToSend = New Byte(2) {}
            arrBytesToSend(0) = &H10
            arrBytesToSend(1) = &H4
            arrBytesToSend(2) = &H4
        End If
        Return arrBytesToSend
    End Function
    ''' <summary>
    ''' Builds one 5-byte command: a fixed 3-byte prefix, then the two hex strings parsed as
    ''' numbers. For example, "30" and "4A" give 48 and 74. A string that fails to parse becomes 0
    ''' instead of throwing. Two hex digits never exceed 255, so the byte stores cannot overflow.
    ''' </summary>
    Private Sub MakeZebraCommand(ByVal szCmd As String, ByVal szVal As String, ByRef arrMain() As Byte)
        Dim iCmd As Integer = 0
        Dim iVal As Integer = 0
        Try
            iCmd = CInt("&H" & szCmd)
        Catch ex As Exception
            iCmd = 0
        End Try
        Try
            iVal = CInt("&H" & szVal)
        Catch ex As Exception
            iVal = 0
        End Try
        ' arrMain is replaced with a fresh array on every call, so an array the caller has already
        ' passed to AddToArray is never overwritten by the next command.
        arrMain = New Byte(4) {}
        arrMain(0) = &H1B
        arrMain(1) = &H26
        arrMain(2) = &H50
        arrMain(3) = iCmd
        arrMain(4) = iVal

    End Sub

    ''' <summary>
    ''' Returns a single form-feed byte (&amp;HC) for non-serial printers and Nothing for eUSSerial
    ''' ones. A Nothing record counts as non-serial.
    ''' </summary>
    Public Function PrintPageMode(objPrinterRec As cPrintersRec) As Array
        Dim arrBytesToSend() As Byte = Nothing
        Dim bSerial As Boolean = False
        If objPrinterRec Is Nothing = False Then
            If objPrinterRec.m_eCommsType = cPrinters.eNumCommsType.eUSSerial Then
                bSerial = True
            End If
        End If
        If bSerial = False Then
            arrBytesToSend = New Byte(0) {}
            arrBytesToSend(0) = &HC
        End If
        Return arrBytesToSend
    End Function
    ''' <summary>
    ''' Returns a 2-byte sequence for non-serial printers and Nothing for eUSSerial ones.
    ''' </summary>
    Public Function InitPageMode(objPrinterRec As cPrintersRec) As Array
        Dim arrBytesToSend() As Byte = Nothing
        Dim bSerial As Boolean = False
        If objPrinterRec Is Nothing = False Then
            If objPrinterRec.m_eCommsType = cPrinters.eNumCommsType.eUSSerial Then
                bSerial = True
            End If
        End If
        If bSerial = False Then
            arrBytesToSend = New Byte(1) {}
            arrBytesToSend(0) = &H1B
            arrBytesToSend(1) = &H4C
        End If
        Return arrBytesToSend
    End Function
    ''' <summary>
    ''' Returns the start-of-job initialisation bytes. eUSSerial printers always get one 4-byte
    ''' sequence. Other printers get bytes by model: eH3000, eZT410 and eICS8000 have sequences, and
    ''' any other model, or a Nothing record, gets Nothing.
    ''' </summary>
    Public Function InitArray(ByVal objPrinterRec As cPrintersRec) As Array
        Dim arrBytesToSend() As Byte = Nothing
        Dim bSerial As Boolean = False
        If objPrinterRec Is Nothing = False Then
            If objPrinterRec.m_eCommsType = cPrinters.eNumCommsType.eUSSerial Then
                bSerial = True
            End If
        End If
        If bSerial = True Then
            arrBytesToSend = New Byte(3) {}
            arrBytesToSend(0) = &H1B
            arrBytesToSend(1) = &H7C
            arrBytesToSend(2) = &H30
            arrBytesToSend(3) = &H43
        Else
            ' This repeat check matters because a Nothing record reaches this branch as non-serial
            ' and has no model number to read.
            If objPrinterRec Is Nothing = False Then
                Select Case objPrinterRec.m_eModelNo
                    Case cPrinters.eNumPrinterModels.eH3000
                        arrBytesToSend = New Byte(2) {}
                        arrBytesToSend(0) = &H1B
                        arrBytesToSend(1) = &H21
                        arrBytesToSend(2) = &H0

                    Case cPrinters.eNumPrinterModels.eZT410
                        arrBytesToSend = New Byte(5) {}
                        arrBytesToSend(0) = &H1D
                        arrBytesToSend(1) = &H7C
                        arrBytesToSend(2) = &H8
                        arrBytesToSend(3) = &H1B
                        arrBytesToSend(4) = &HC1
                        arrBytesToSend(5) = &H1

                    Case cPrinters.eNumPrinterModels.eICS8000 'rollo
                        Dim arrMain() As Byte = Nothing
                        ' Seventeen MakeZebraCommand blocks of 5 bytes each, plus a 3-byte tail,
                        ' are gathered into arrBytesToSend in call order. If AddToArray appends
                        ' each one, that is 88 bytes, and the printer receives the settings in the
                        ' order written.
                        MakeZebraCommand("07", "09", arrMain) 'P1
                        AddToArray(arrMain, arrBytesToSend)
                        MakeZebraCommand("08", "13", arrMain) 'P2
                        AddToArray(arrMain, arrBytesToSend)
                        MakeZebraCommand("09", "0f", arrMain) 'P3
                        AddToArray(arrMain, arrBytesToSend)
                        MakeZebraCommand("22", "00", arrMain) '^CC Swap off
                        AddToArray(arrMain, arrBytesToSend)
                        MakeZebraCommand("24", "01", arrMain) '^CR Image2 format
                        AddToArray(arrMain, arrBytesToSend)
                        MakeZebraCommand("23", "00", arrMain) '^CT Commad prefix ~
                        AddToArray(arrMain, arrBytesToSend)
                        MakeZebraCommand("25", "00", arrMain) '^CI 437 Universal PC
                        AddToArray(arrMain, arrBytesToSend)

                        MakeZebraCommand("26", "01", arrMain) '^LL Max Label length 42 lines
                        AddToArray(arrMain, arrBytesToSend)
                        MakeZebraCommand("26", "01", arrMain) '^LH Reference Point 1,0
                        AddToArray(arrMain, arrBytesToSend)

                        MakeZebraCommand("2b", "00", arrMain) '^JF Print Quality Normal
                        AddToArray(arrMain, arrBytesToSend)
                        MakeZebraCommand("2c", "00", arrMain) '^JS Backfeed delay after label
                        AddToArray(arrMain, arrBytesToSend)
                        MakeZebraCommand("2d", "00", arrMain) '^JJ Amount of paper fed after cut
                        AddToArray(arrMain, arrBytesToSend)
                        MakeZebraCommand("2f", "00", arrMain) '^JD Print Speed Diagnostic
                        AddToArray(arrMain, arrBytesToSend)

                        MakeZebraCommand("30", "4A", arrMain) '^ML 74 lines per inch
                        AddToArray(arrMain, arrBytesToSend)
                        MakeZebraCommand("31", "00", arrMain) '^MN Media type Continuous
                        AddToArray(arrMain, arrBytesToSend)

                        MakeZebraCommand("1f", "78", arrMain) ' ^CW font p cellwidth
                        AddToArray(arrMain, arrBytesToSend)
                        MakeZebraCommand("39", "fb", arrMain) '^PP
                        AddToArray(arrMain, arrBytesToSend)

                        ' The trailing 3-byte sequence is built by hand because it does not share
                        ' MakeZebraCommand's 3-byte prefix.
                        arrMain = New Byte(2) {}
                        arrMain(0) = &H1B
                        arrMain(1) = &H4A
                        arrMain(2) = &H7A
                        AddToArray(arrMain, arrBytesToSend)


                End Select
            End If
        End If
        Return arrBytesToSend
    End Function

    ''' <summary>
    ''' For ZPL printers, whose config FindConfig looks up from the record's model number, this
    ''' returns the setup commands joined with no separators. Any other print type, a missing config
    ''' or a Nothing record gives Nothing.
    ''' </summary>
    Public Function StartPrintArray(objPrinterRec As cPrintersRec) As Array
        Dim arrBytesToSend() As Byte = Nothing
        If Not objPrinterRec Is Nothing Then
            Dim objPrinterConfig As cPrinterConfig = FindConfig(objPrinterRec.m_eModelNo, objPrinterRec)
            If Not objPrinterConfig Is Nothing Then
                Select Case objPrinterConfig.PrintType
                    Case cPrinterConfig.ePrintType.eZPL
                        Dim colCommands As New ArrayList
                        colCommands.Add("~SD20")
                        colCommands.Add("~TA000")
                        colCommands.Add("~JSB")
                        colCommands.Add("^XA")
                        colCommands.Add("^SZ2")
                        colCommands.Add("^PW639") '3.25 * 200 (now 3 places)
                        colCommands.Add("^LL1598") '6 * 200 (now 4 places)
                        colCommands.Add("^PON")
                        colCommands.Add("^PR6,6")
                        colCommands.Add("^PMN")
                        colCommands.Add("^MNV")
                        colCommands.Add("^LS0")
                        colCommands.Add("^MTD")
                        colCommands.Add("^MMT,N")
                        colCommands.Add("^MPE")
                        colCommands.Add("^MFF,F")
                        ' The settings sit between the first ^XA and this ^XZ. The next entry
                        ' saves them with ^JUS. The final ^XA opens a new label format, which
                        ' stays open for the fields PrintLogoArray adds until EndPrintArray sends
                        ' ^XZ.
                        colCommands.Add("^XZ") 'reset store
                        colCommands.Add("^XA^JUS^XZ") 'save
                        colCommands.Add("^XA")
                        For Each szCommand As String In colCommands
                            Dim arrBytes() As Byte = cUtilities.StringToByteArray(szCommand)
                            AddToArray(arrBytes, arrBytesToSend)
                        Next
                End Select
            End If
        End If
        Return arrBytesToSend
    End Function
    ''' <summary>
    ''' Closes the label format that StartPrintArray opened, by sending ^XZ for ZPL printers only.
    ''' objPrinterRec must not be Nothing, because its model number is read before any check.
    ''' </summary>
    Public Function EndPrintArray(objPrinterRec As cPrintersRec) As Array
        Dim arrBytesToSend() As Byte = Nothing
        Dim objPrinterConfig As cPrinterConfig = FindConfig(objPrinterRec.m_eModelNo, objPrinterRec)
        If Not objPrinterConfig Is Nothing Then
            Select Case objPrinterConfig.PrintType
                Case cPrinterConfig.ePrintType.eZPL
                    Dim arrBytes() As Byte = cUtilities.StringToByteArray("^XZ")
                    AddToArray(arrBytes, arrBytesToSend)
            End Select
        End If
        Return arrBytesToSend
    End Function

    ''' <summary>
    ''' In a VB Select Case the empty case blocks do not fall through. So eICSAdvanced, eICS8000 and
    ''' eNT32D get Nothing, eCDP610 gets the text "CLS" plus CR LF, and every other model gets a
    ''' 2-byte sequence. A Nothing record gives Nothing.
    ''' </summary>
    Public Function ClearPrintBufferArray(objPrinterRec As cPrintersRec) As Array
        Dim arrBytesToSend() As Byte = Nothing
        If Not objPrinterRec Is Nothing Then
            Select Case objPrinterRec.m_eModelNo
                Case cPrinters.eNumPrinterModels.eICSAdvanced
                Case cPrinters.eNumPrinterModels.eICS8000
                Case cPrinters.eNumPrinterModels.eNT32D
                Case cPrinters.eNumPrinterModels.eCDP610
                    arrBytesToSend = ConvertStringToByteArray("CLS" & vbCrLf)
                Case Else
                    arrBytesToSend = New Byte(1) {}
                    arrBytesToSend(0) = &H1B
                    arrBytesToSend(1) = &H40
            End Select
        End If
        Return arrBytesToSend
    End Function
    ''' <summary>
    ''' Does a linear scan of m_CollLines for any line of the given type. A missing collection, an
    ''' empty one, or an exception during the scan all give False.
    ''' </summary>
    Private Function DoesLineExist(ByVal eLineType As cPrintDocLine.eLineType) As Boolean
        Try
            If m_CollLines Is Nothing = False Then
                For Each objLine As cPrintDocLine In m_CollLines
                    If objLine.LineType = eLineType Then
                        Return True
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function
    ''' <summary>
    ''' Inserts the gift-receipt message and then a blank line at iInsertPos, advancing the position
    ''' past both. For example, 5 becomes 7, so the caller's next insert lands after them. Nothing
    ''' is inserted if an eGiftReceiptLine is already present, so repeated calls do not duplicate
    ''' the message.
    ''' </summary>
    Public Sub AddGiftReceiptMessage(ByRef iInsertPos As Integer)
        Dim objLine As cPrintDocLine = Nothing
        If DoesLineExist(cPrintDocLine.eLineType.eGiftReceiptLine) = False Then
            objLine = New cPrintDocLine
            objLine.AddGiftReceiptMsg("** THIS IS A GIFT RECEIPT **", False, False, True, cPrintDocLine.enumJustify.eCentre)
            InsertPrintDocLine(iInsertPos, objLine)
            iInsertPos += 1

            objLine = New cPrintDocLine
            objLine.BlankLine()
            InsertPrintDocLine(iInsertPos, objLine)
            iInsertPos += 1
        End If
    End Sub
    ''' <summary>
    ''' Works like AddGiftReceiptMessage, keyed on eDuplicateReceiptLine instead. If a
    ''' duplicate-receipt line already exists, iInsertPos is left unchanged.
    ''' </summary>
    Public Sub AddDupReceiptMessage(ByRef iInsertPos As Integer)
        Dim objLine As cPrintDocLine = Nothing
        If DoesLineExist(cPrintDocLine.eLineType.eDuplicateReceiptLine) = False Then
            objLine = New cPrintDocLine
            objLine.AddDuplicateReceiptMsg("** DUPLICATE RECEIPT **", False, False, True, cPrintDocLine.enumJustify.eCentre)
            InsertPrintDocLine(iInsertPos, objLine)
            iInsertPos += 1

            objLine = New cPrintDocLine
            objLine.BlankLine()
            InsertPrintDocLine(iInsertPos, objLine)
            iInsertPos += 1
        End If
    End Sub
    ''' <summary>
    ''' Returns a fixed 4-byte sequence with no dependence on printer or comms type.
    ''' </summary>
    Public Function SlipArray() As Array
        Return New Byte() {&H1B, &H63, &H30, &H4}
    End Function
    ''' <summary>
    ''' Returns a form feed (&amp;HC) followed by the same four bytes as SlipArray, except that the
    ''' last byte is 2 instead of 4.
    ''' </summary>
    Public Function SlipFeedArray() As Array
        Return New Byte() {&HC, &H1B, &H63, &H30, &H2}
    End Function
    ''' <summary>
    ''' Only a non-serial eICS8000 gets a 3-byte enquiry; every other case returns Nothing. For
    ''' non-serial records objPrinterConfig must not be Nothing, because its ModelNo is read without
    ''' a check.
    ''' </summary>
    Public Function SendEnquiry(objPrinterRec As cPrintersRec, objPrinterConfig As cPrinterConfig) As Array
        Dim arrBytesToSend() As Byte = Nothing
        Dim bSerial As Boolean = False
        If objPrinterRec Is Nothing = False Then
            If objPrinterRec.m_eCommsType = cPrinters.eNumCommsType.eUSSerial Then
                bSerial = True
            End If
        End If
        If bSerial = False Then
            Select Case objPrinterConfig.ModelNo
                Case cPrinters.eNumPrinterModels.eICS8000 ''citizen
                    arrBytesToSend = New Byte() {&H1B, &H5, &H1}
            End Select
        End If
        Return arrBytesToSend

    End Function
    ''' <summary>
    ''' Only eICSAdvanced gets bytes: two 3-byte sequences joined into one array. eICS8000, eNT32D,
    ''' other models and eUSSerial printers get Nothing. objPrinterConfig must be set for non-serial
    ''' records.
    ''' </summary>
    Public Function EraseLogoArray(objPrinterRec As cPrintersRec, objPrinterConfig As cPrinterConfig) As Array
        Dim arrBytesToSend() As Byte = Nothing
        Dim bSerial As Boolean = False
        If objPrinterRec Is Nothing = False Then
            If objPrinterRec.m_eCommsType = cPrinters.eNumCommsType.eUSSerial Then
                bSerial = True
            End If
        End If
        If bSerial = False Then
            Select Case objPrinterConfig.ModelNo
                Case cPrinters.eNumPrinterModels.eICSAdvanced
                    arrBytesToSend = New Byte(5) {}
                    arrBytesToSend(0) = &H1B
                    arrBytesToSend(1) = &H29
                    arrBytesToSend(2) = &H0
                    arrBytesToSend(3) = &H1B
                    arrBytesToSend(4) = &H23
                    arrBytesToSend(5) = &H1
                Case cPrinters.eNumPrinterModels.eICS8000
                Case cPrinters.eNumPrinterModels.eNT32D
            End Select


        End If
        Return arrBytesToSend
    End Function


    ''' <summary>
    ''' This method either blocks or returns bytes, depending on the model. A non-serial eICS8000
    ''' makes the calling thread sleep for 3 seconds and returns Nothing. eICSAdvanced gets a 5-byte
    ''' array whose unassigned index 3 keeps the default 0. eNT32D, other models and serial printers
    ''' get Nothing.
    ''' </summary>
    Public Function WaitForCompleteArray(objPrinterRec As cPrintersRec, objPrinterConfig As cPrinterConfig) As Array
        Dim arrBytesToSend() As Byte = Nothing
        Dim bSerial As Boolean = False
        If objPrinterRec Is Nothing = False Then
            If objPrinterRec.m_eCommsType = cPrinters.eNumCommsType.eUSSerial Then
                bSerial = True
            End If
        End If
        If bSerial = False Then
            Select Case objPrinterConfig.ModelNo
                Case cPrinters.eNumPrinterModels.eNT32D
                Case cPrinters.eNumPrinterModels.eICS8000
                    System.Threading.Thread.Sleep(3000)
                Case cPrinters.eNumPrinterModels.eICSAdvanced
                    arrBytesToSend = New Byte(4) {}
                    arrBytesToSend(0) = &H1B
                    arrBytesToSend(1) = &H0
                    arrBytesToSend(2) = &H50
                    arrBytesToSend(4) = &H0

            End Select
        End If
        Return arrBytesToSend
    End Function

#End Region

    ''' <summary>
    ''' Returns the bytes that print the stored logo. eUSSerial printers get a fixed 4-byte
    ''' sequence; everything else is chosen by print type and model. iYpos is the current vertical
    ''' position in a ZPL label and is only moved on the ZPL path. eJustify only affects the ESC/POS
    ''' fallback models.
    ''' </summary>
    Public Function PrintLogoArray(objPrinterRec As cPrintersRec, objPrinterConfig As cPrinterConfig,
                                   ByVal eJustify As cPrintDocLine.enumJustify, ByRef iYpos As Integer) As Array
        Dim arrBytesToSend() As Byte = Nothing
        If Not objPrinterRec Is Nothing Then
            Select Case objPrinterRec.m_eCommsType
                Case cPrinters.eNumCommsType.eUSSerial
                    arrBytesToSend = New Byte(3) {}
                    arrBytesToSend(0) = &H1B
                    arrBytesToSend(1) = &H7C
                    arrBytesToSend(2) = &H31
                    arrBytesToSend(3) = &H42
                Case Else
                    If Not objPrinterConfig Is Nothing Then
                        Select Case objPrinterConfig.PrintType
                            Case cPrinterConfig.ePrintType.eZPL 'ZEBRA everything else is ZPL
                                Dim colCommands As New ArrayList
                                ' The field is placed at x 10 and the current iYpos, and it
                                ' recalls the SAMPLE.GRF graphic that SendLogoImageArray
                                ' downloaded.
                                colCommands.Add("^FO10," & iYpos)
                                colCommands.Add("^XGR:SAMPLE.GRF,1,1")
                                colCommands.Add("^FS")
                                For Each szCommand As String In colCommands
                                    Dim arrBytes() As Byte = cUtilities.StringToByteArray(szCommand)
                                    AddToArray(arrBytes, arrBytesToSend)
                                Next

                                ' After the logo field, iYpos moves down by the logo's pixel
                                ' height plus one character height, so the next field starts below
                                ' it. For example, 20 + 120 + 30 gives 170. If the file is missing
                                ' or fails to load, iYpos stays as it was.
                                If System.IO.File.Exists(m_szAppPath & "Images\PrinterLogo\Logo.bmp") Then

                                    Dim bmpLogo As Bitmap = Nothing
                                    Try
                                        bmpLogo = New Bitmap(m_szAppPath & "Images\PrinterLogo\LOGO.BMP")
                                    Catch ex As Exception
                                        bmpLogo = Nothing

                                    End Try
                                    If Not bmpLogo Is Nothing Then
                                        iYpos += bmpLogo.Height
                                        If Not objPrinterConfig Is Nothing Then
                                            iYpos += objPrinterConfig.CharHeight
                                        End If

                                        ' Disposing the bitmap releases the file it was loaded
                                        ' from. Only its height was needed.
                                        bmpLogo.Dispose()
                                        bmpLogo = Nothing
                                    End If

                                End If
                            Case cPrinterConfig.ePrintType.eStar
                                ' The first and last four-byte groups share the same prefix and
                                ' differ only in their final byte, 1 then 0. Together they bracket
                                ' the 5-byte group in the middle.
                                arrBytesToSend = New Byte(12) {}
                                arrBytesToSend(0) = &H1B
                                arrBytesToSend(1) = &H1D
                                arrBytesToSend(2) = &H61
                                arrBytesToSend(3) = &H1
                                arrBytesToSend(4) = &H1B
                                arrBytesToSend(5) = &H1C
                                arrBytesToSend(6) = &H70
                                arrBytesToSend(7) = &H1
                                arrBytesToSend(8) = &H0
                                arrBytesToSend(9) = &H1B
                                arrBytesToSend(10) = &H1D
                                arrBytesToSend(11) = &H61
                                arrBytesToSend(12) = &H0
                            Case cPrinterConfig.ePrintType.eEscPOS
                                Select Case objPrinterConfig.ModelNo
                                    ' In this model's empty case, eNT32D gets Nothing.
                                    Case cPrinters.eNumPrinterModels.eNT32D
                                    Case cPrinters.eNumPrinterModels.eICSAdvanced
                                        ' The 3-byte wrapper ending in 1 before the logo bytes,
                                        ' and the one ending in 0 after them, match the wrapper
                                        ' that the fallback below uses only for centred logos. For
                                        ' this model it is always sent.
                                        arrBytesToSend = New Byte(9) {}
                                        arrBytesToSend(0) = &H1B
                                        arrBytesToSend(1) = &H61
                                        arrBytesToSend(2) = &H1
                                        arrBytesToSend(3) = &H1D
                                        arrBytesToSend(4) = &H2F
                                        arrBytesToSend(5) = &H0
                                        arrBytesToSend(6) = &H1
                                        arrBytesToSend(7) = &H1B
                                        arrBytesToSend(8) = &H61
                                        arrBytesToSend(9) = &H0
                                    Case cPrinters.eNumPrinterModels.eZT410 'rollo
                                        arrBytesToSend = New Byte(9) {}
                                        arrBytesToSend(0) = &H1B
                                        arrBytesToSend(1) = &H61
                                        arrBytesToSend(2) = &H1
                                        arrBytesToSend(3) = &H1D
                                        arrBytesToSend(4) = &H70
                                        arrBytesToSend(5) = &H1
                                        arrBytesToSend(6) = &H0
                                        arrBytesToSend(7) = &H1B
                                        arrBytesToSend(8) = &H61
                                        arrBytesToSend(9) = &H0

                                    Case cPrinters.eNumPrinterModels.eICS8000
                                        arrBytesToSend = New Byte(9) {}
                                        arrBytesToSend(0) = &H1B
                                        arrBytesToSend(1) = &H4E
                                        arrBytesToSend(2) = &H1
                                        arrBytesToSend(3) = &H1B
                                        arrBytesToSend(4) = &H4C
                                        arrBytesToSend(5) = &H1
                                        arrBytesToSend(6) = &HA
                                        arrBytesToSend(7) = &H1B
                                        arrBytesToSend(8) = &H4E
                                        arrBytesToSend(9) = &H0

                                    Case Else
                                        ' The fallback sends the 3-byte logo command alone, or
                                        ' wraps it in the 1/0 bracket when eJustify is eCentre.
                                        ' That gives 9 bytes for a centred logo and 3 bytes
                                        ' otherwise.
                                        If eJustify = cPrintDocLine.enumJustify.eCentre Then
                                            Dim arrBytes() As Byte = New Byte(2) {}
                                            arrBytes(0) = &H1B
                                            arrBytes(1) = &H61
                                            arrBytes(2) = &H1
                                            AddToArray(arrBytes, arrBytesToSend)
                                        End If
                                        Dim arrTemp() As Byte = Nothing
                                        arrTemp = New Byte(2) {}
                                        arrTemp(0) = &H1D
                                        arrTemp(1) = &H2F
                                        arrTemp(2) = &H0
                                        AddToArray(arrTemp, arrBytesToSend)
                                        If eJustify = cPrintDocLine.enumJustify.eCentre Then
                                            Dim arrBytes() As Byte = New Byte(2) {}
                                            arrBytes(0) = &H1B
                                            arrBytes(1) = &H61
                                            arrBytes(2) = &H0
                                            AddToArray(arrBytes, arrBytesToSend)
                                        End If


                                End Select
                        End Select
                    End If
            End Select
        End If
        Return arrBytesToSend
    End Function

    ''' <summary>
    ''' eUSSerial printers get a fixed 3-byte cut, the same one TotalCut uses. Other printers get
    ''' the config's PartialCutterBytes, or Nothing if there is no config.
    ''' </summary>
    Public Function PartialCut(objPrinterRec As cPrintersRec, objPrinterConfig As cPrinterConfig) As Array
        Dim arrPCutterBytes() As Byte = Nothing
        Dim bSerial As Boolean = False
        If objPrinterRec Is Nothing = False Then
            If objPrinterRec.m_eCommsType = cPrinters.eNumCommsType.eUSSerial Then
                bSerial = True
            End If
        End If
        If bSerial = True Then
            arrPCutterBytes = New Byte(2) {}
            arrPCutterBytes(0) = &H1B
            arrPCutterBytes(1) = &H7C
            arrPCutterBytes(2) = &H50
        Else
            If objPrinterConfig Is Nothing = False Then
                arrPCutterBytes = objPrinterConfig.PartialCutterBytes
            End If
        End If
        Return arrPCutterBytes
    End Function

    ''' <summary>
    ''' Follows the same rule as PartialCut, but takes the config's TotalCutterBytes for non-serial
    ''' printers.
    ''' </summary>
    Public Function TotalCut(objPrinterRec As cPrintersRec, objPrinterConfig As cPrinterConfig) As Array
        Dim arrTCutterBytes() As Byte = Nothing
        Dim bSerial As Boolean = False
        If objPrinterRec Is Nothing = False Then
            If objPrinterRec.m_eCommsType = cPrinters.eNumCommsType.eUSSerial Then
                bSerial = True
            End If
        End If
        If bSerial = True Then
            arrTCutterBytes = New Byte(2) {}
            arrTCutterBytes(0) = &H1B
            arrTCutterBytes(1) = &H7C
            arrTCutterBytes(2) = &H50
        Else
            If objPrinterConfig Is Nothing = False Then
                arrTCutterBytes = objPrinterConfig.TotalCutterBytes
            End If
        End If
        Return arrTCutterBytes
    End Function
    ''' <summary>
    ''' Returns iLines line-feed bytes (&amp;HA); for example, 3 gives three bytes. Zero or a
    ''' negative count returns Nothing rather than an empty array.
    ''' </summary>
    Public Function LineFeed(ByVal iLines As Integer) As Array
        Dim arrBytesToSend() As Byte = Nothing
        If iLines > 0 Then
            ReDim arrBytesToSend(iLines - 1)
            For iLine As Integer = 0 To arrBytesToSend.Length - 1
                arrBytesToSend(iLine) = &HA
            Next
        End If
        Return arrBytesToSend

    End Function

    ''' <summary>
    ''' Puts two line feeds before the cut bytes, except for ZPL printers. A serial printer's own
    ''' 6-byte sequence already holds three feeds, so it gets 8 bytes with five feeds before the
    ''' cut. objPrinterConfig must not be Nothing, because PrintType is read without a check.
    ''' </summary>
    Public Function FeedAndTotalCut(objPrinterRec As cPrintersRec, objPrinterConfig As cPrinterConfig) As Array


        Dim arrTCutterBytes() As Byte = Nothing
        Dim bSerial As Boolean = False
        If objPrinterRec Is Nothing = False Then
            If objPrinterRec.m_eCommsType = cPrinters.eNumCommsType.eUSSerial Then
                bSerial = True
            End If
        End If
        If bSerial = True Then
            arrTCutterBytes = New Byte(5) {}
            arrTCutterBytes(0) = &HA
            arrTCutterBytes(1) = &HA
            arrTCutterBytes(2) = &HA
            arrTCutterBytes(3) = &H1B
            arrTCutterBytes(4) = &H7C
            arrTCutterBytes(5) = &H50
            Dim iLength As Integer = arrTCutterBytes.Length
        Else
            If objPrinterConfig Is Nothing = False Then
                arrTCutterBytes = objPrinterConfig.TotalCutterBytes
            End If
        End If
        Dim arrFinal() As Byte = Nothing
        If objPrinterConfig.PrintType <> cPrinterConfig.ePrintType.eZPL Then
            Dim arrLines(1) As Byte
            arrLines(0) = 10
            arrLines(1) = 10
            AddToArray(arrLines, arrFinal)
        End If
        AddToArray(arrTCutterBytes, arrFinal)
        Return arrFinal
    End Function
    ''' <summary>
    ''' A Nothing config counts as eEscPOS here, and serial printers never touch the config. The
    ''' non-serial branch still reads PartialCutterBytes directly, so it needs a config.
    ''' </summary>
    Public Function FeedAndPartialCut(objPrinterRec As cPrintersRec, objPrinterConfig As cPrinterConfig) As Array
        Dim arrTCutterBytes() As Byte = Nothing
        Dim bSerial As Boolean = False
        Dim ePrinterType As cPrinterConfig.ePrintType = cPrinterConfig.ePrintType.eEscPOS
        If Not objPrinterConfig Is Nothing Then
            ePrinterType = objPrinterConfig.PrintType
        End If

        If objPrinterRec Is Nothing = False Then
            If objPrinterRec.m_eCommsType = cPrinters.eNumCommsType.eUSSerial Then
                bSerial = True
            End If
        End If
        If bSerial = True Then
            arrTCutterBytes = New Byte(5) {}
            arrTCutterBytes(0) = 10
            arrTCutterBytes(1) = 10
            arrTCutterBytes(2) = 10
            arrTCutterBytes(3) = &H1B
            arrTCutterBytes(4) = &H7C
            arrTCutterBytes(5) = &H50
        Else
            arrTCutterBytes = objPrinterConfig.PartialCutterBytes
        End If
        Dim arrFinal() As Byte = Nothing
        If ePrinterType <> cPrinterConfig.ePrintType.eZPL Then
            Dim arrLines(1) As Byte
            arrLines(0) = 10
            arrLines(1) = 10
            AddToArray(arrLines, arrFinal)
        End If
        If arrTCutterBytes Is Nothing = False Then
            AddToArray(arrTCutterBytes, arrFinal)
        End If
        ' For non-ZPL printers one more line feed follows the cut, unless the model is eZT410. For
        ' example, a serial ESC/POS printer gets 2 + 6 + 1 = 9 bytes.
        If ePrinterType <> cPrinterConfig.ePrintType.eZPL _
            AndAlso (objPrinterConfig Is Nothing OrElse objPrinterConfig.ModelNo <> cPrinters.eNumPrinterModels.eZT410) Then
            Dim arrLines(0) As Byte
            arrLines(0) = 10
            AddToArray(arrLines, arrFinal)
        End If
        Return arrFinal
    End Function
    ''' <summary>
    ''' Returns one line-feed byte, the same as LineFeed(1).
    ''' </summary>
    Public Function BlankLine() As Array
        Return New Byte() {10}
    End Function
    ''' <summary>
    ''' Runs only when WantKPCats is set. For each condiment line with a MainPLUKey above 0, it
    ''' finds the first line whose LineKey equals that key. If the two lines have different print
    ''' groups, the condiment is demoted to an ordinary line with IsCondiment False and RemoveRed. A
    ''' condiment whose main line is not found stays as it is. Running this before FixLastCondiment
    ''' lets the demotions count when LastCondiment is set.
    ''' </summary>
    Public Sub FixCondimentInDifferentGroups()
        If WantKPCats = True Then
            If Not m_CollLines Is Nothing Then
                If m_CollLines.Count > 0 Then
                    For iLine As Integer = 0 To m_CollLines.Count - 1
                        Dim objMainLine As cPrintDocLine = m_CollLines(iLine)
                        If objMainLine.IsCondiment AndAlso objMainLine.MainPLUKey > 0 Then
                            For iSearch As Integer = 0 To m_CollLines.Count - 1
                                Dim objCheckMainLine As cPrintDocLine = m_CollLines.Item(iSearch)
                                If objCheckMainLine.LineKey = objMainLine.MainPLUKey Then
                                    If objCheckMainLine.PrintGroup = objMainLine.PrintGroup Then
                                        Exit For
                                    Else
                                        objMainLine.IsCondiment = False
                                        objMainLine.RemoveRed()
                                        Exit For
                                    End If
                                End If
                            Next
                        End If

                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets LastCondiment on every line, not only on condiments. It is True unless the next line is
    ''' a condiment, and the final line is always True. For example, Burger, Cheese (condiment),
    ''' Onion (condiment), Fries gives False, False, True, True.
    ''' </summary>
    Public Sub FixLastCondiment()
        If Not m_CollLines Is Nothing Then
            If m_CollLines.Count > 0 Then
                Dim objLine As cPrintDocLine
                For iLine As Integer = 0 To m_CollLines.Count - 1
                    objLine = m_CollLines(iLine)
                    If iLine < m_CollLines.Count - 1 Then
                        If CType(m_CollLines(iLine + 1), cPrintDocLine).IsCondiment Then
                            objLine.LastCondiment = False
                        Else
                            objLine.LastCondiment = True
                        End If
                    Else
                        objLine.LastCondiment = True
                    End If
                Next
            End If
        End If
    End Sub


End Class
