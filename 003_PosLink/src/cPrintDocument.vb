' Holds one print document: its raw lines plus header values about the transaction, web order,
' bill and kitchen-print options, and turns them to and from a text file. Save writes a header
' record from FileString and then one record per document line, all as Unicode text with fields
' split by ChrW(31). Load reads such a file back, unpacking a single-file zip first if needed, and
' sends each record by its first field: H to DecodeFileString, D to a new cPrintDocLine, and C to
' the most recent D line, so C records must follow their D record. The output encoding is worked
' out on first use and cached per instance. Shared members keep per-printer logo flags and lock
' objects that every instance sees.
Option Explicit On

Imports PosLink.cExtensions
Imports PosLink.cDeviceConfig.enumSettingKeys
Imports System.IO
Imports EposDatabase
Imports EposComms
Imports System.IO.Ports
Imports System.Text

<Serializable()>
Partial Public Class cPrintDocument

#Region "Constructor"

    ''' <summary>
    ''' Calls InitPrinterConfigs on every construction, then gives the instance an empty line list
    ''' and its own document name.
    ''' </summary>
    Public Sub New()

        'Initialise the shared / static values
        InitPrinterConfigs()

        'Instance values and collections - this will be called every time we create a new object
        m_CollLines = New ArrayList()

        ' A fresh GUID plus ".PRN" gives each new document a distinct name. DocumentName is
        ' read-only and nothing else here assigns the field, so Load keeps the name the
        ' constructor made.
        m_szDocumentName = Guid.NewGuid.ToString & ".PRN"

    End Sub

#End Region

#Region "Variables"

    'Raw Lines
    Private m_CollLines As ArrayList

    Private m_lPrinterNo As Long = 0
    Private m_bPrintTicketCounterOnLabels As Boolean
    Private m_arrGarlarexVouchersLines As ArrayList

    Private m_lBillNo As Long = 0
    Private m_lWebOrderNo As Long = 0
    Private m_szWebOrderName As String                          'Stripped Order name from EPOS eg; 'Mr BILL Smith' 
    Private m_szWebOrderDisplayNo As String                     'Display order no from garlarex web eg; #100
    Private m_szDeliveryLocation As String                      'Garlarex station name if this is a delivery order
    Private m_iWebOrderNamePrintFlags As Integer
    Private m_lClerkIDPrinted As Long
    Private m_lTransactionNo As Long
    Private m_iTransactionPos As Integer
    Private m_lTransactionOffset As Long
    Private m_iTransactionType As Integer
    Private m_dtBusDate As DateTime
    Private m_szWebOrderPhone As String
    Private m_bPrintBillNo As Boolean
    Private m_bPrintTrackName As Boolean
    ''' <summary>
    ''' Defaults to one copy. It is saved as header field 1, so a loaded header with an empty field
    ''' 1 leaves this default in place.
    ''' </summary>
    Private m_lNoOfCopies As Long = 1
    Private m_lMainMedia As Long
    Private m_szAllMediaString As String = String.Empty
    Private m_dTotalDiscount As Double
    Private m_bHidePrices As Boolean = False
    Private m_lTemplateNo As Long = 0
    ''' <summary>
    ''' Read and written through ComRetrys, with a default of 10.
    ''' </summary>
    Private m_iComRetrys As Integer = 10
    Private m_dThisSubTotal As Double
    Private m_szDocumentName As String = String.Empty
    Private m_szDocDesc As String = String.Empty
    Private m_bSendLogo As Boolean = True
    Private m_szLastError As String = String.Empty
    Private m_bWantKpCats As Boolean
    Private m_szWeightString As String
    Private m_bWantKpConsolidate As Boolean
    Private m_bKpSeatsInSeatingNumberOrder As Boolean
    Private m_bKPCorrectionsInRed As Boolean                'Mark Corrections in red ink if RPT:KPColours is set
    Private m_bIsLabelPrinter As Boolean                    ' Dont set to False or True or we will override the value on the printer record
    'Values entered in the web editor -also loaded into the template
    Private m_szClerkName As String = String.Empty
    Private m_szTerminalDesc As String = String.Empty
    Private m_szDateTime As String = String.Empty
    Private m_szTransNo As String = String.Empty
    Private m_szChange As String = String.Empty
    Private m_szTotal As String = String.Empty
    Private m_szItemCount As String = String.Empty
    Private m_szBillNo As String = String.Empty
    Private m_szCovers As String = String.Empty
    Private m_szTableNo As String = String.Empty
    Private m_szTrackNumber As String = String.Empty
    Private m_szTabNumber As String = String.Empty
    Private m_szWebOrderNo As String = String.Empty
    Private m_szRoomNo As String = String.Empty
    Private m_szSeatArea As String = String.Empty
    Private m_szTrackName As String = String.Empty
    Private m_szTransactionGUID As String = String.Empty

    'Templates arrays
    Private m_arrHeaders As New ArrayList
    Private m_arrTransInfo As New ArrayList
    Private m_arrItemLines As New ArrayList
    Private m_arrTaxLines As New ArrayList
    Private m_arrDrsLines As New ArrayList
    Private m_arrMediaLines As New ArrayList

    Private m_szCurrencyChar As String = String.Empty
    Private m_iPrintCount As Integer
    Private m_bWantFeedAndCut As Boolean = True
    Private m_iOnlyPrintCopyNo As Integer = 0

    Private m_szAppPath As String = String.Empty
    ''' <summary>
    ''' Default timeout of 3 seconds. The connection-try count defaults to 2, and MaxConnectionTrys
    ''' raises any value below 1 to 1.
    ''' </summary>
    Private m_iTimeOutSeconds As Integer = 3
    Private m_iMaxConnectionTrys As Integer = 2

    Private m_bInitPrinter As Boolean
    Private m_bPageMode As Boolean
    Private m_ePrinterPaperStatus As eNumPrinterPaperStatus
    Private m_lTrackNumber As Long
    Private m_lPagerNo As Long
    Private m_szPagerOrderGUID As String
    Private m_szLoyaltyCustomer As String
    Private m_szMobileNo As String

    '***************************
    ' These values are not included in the serialisation - see the class ctor for values used 
    <NonSerialized()>
    Private m_eRedirectMethodUsed As cPrinters.eNumBackupMethod
    ''' <summary>
    ''' Nothing means "not yet resolved", and GetEncoding fills it on first call. Because the field
    ''' is NonSerialized, a deserialized copy has Nothing here and works out its encoding again.
    ''' </summary>
    <NonSerialized()>
    Private m_objEncoding As Encoding = Nothing                 'so we can detect changes here
    <NonSerialized()>
    Private m_objCusomEncoding As cPrinters.cCustomEncoding = Nothing
    <NonSerialized()>
    Private m_objThisEcr As cECRRec                             'The ECR that printed the document - Assigned on send 
    '***************************

    Public Shared m_CollLogoSentToPrinter As cCollection        'Shared collection of printers where we have sent the GARLAREX logo


    ''' <summary>
    ''' Shared lock objects. Because they are Shared, every document instance in the process locks
    ''' on the same object.
    ''' </summary>
    Private Shared m_objPrintLock As New Object
    Private m_objLastLogoData As New cLastLogoData

    <NonSerialized()>
    Private Shared m_CollModelConfig As cCollection = Nothing
    Private Shared m_CollSerialLocks As New Hashtable
    Private Shared m_objTempLock As New Object

#End Region

#Region "Properties"

    ''' <summary>
    ''' Set or get the Document Description
    ''' </summary>
    Public Property DocDesc() As String
        Get
            ' Returns an empty string when the description is Nothing, so callers never get
            ' Nothing back.
            If m_szDocDesc Is Nothing Then
                Return String.Empty
            End If
            Return m_szDocDesc
        End Get
        Set(ByVal value As String)
            m_szDocDesc = value
        End Set
    End Property

    ''' <summary>
    ''' Set or get the number of retrys to make when sending a document
    ''' </summary>
    Public Property ComRetrys() As Integer
        Get
            Return m_iComRetrys
        End Get
        Set(ByVal value As Integer)
            m_iComRetrys = value
        End Set
    End Property

    ''' <summary>
    ''' Document Name - which is also the Filename
    ''' </summary>
    Public ReadOnly Property DocumentName() As String
        Get
            Return m_szDocumentName
        End Get
    End Property

    ''' <summary>
    ''' The status of the printer when print was requested
    ''' </summary>
    Public Property PrinterPaperStatus() As cPrintDocument.eNumPrinterPaperStatus
        Get
            Return Me.m_ePrinterPaperStatus
        End Get
        Set(ByVal Value As cPrintDocument.eNumPrinterPaperStatus)
            Me.m_ePrinterPaperStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' Short printer status desc
    ''' </summary>
    Public ReadOnly Property PrinterStatusString() As String
        Get
            ' Maps each known paper status to a short label. A value outside the five listed cases
            ' gives an empty string.
            Select Case PrinterPaperStatus
                Case eNumPrinterPaperStatus.eCoverOpen
                    Return "Cover Open"
                Case eNumPrinterPaperStatus.eOK
                    Return "OK"
                Case eNumPrinterPaperStatus.ePaperLow
                    Return "Paper Low"
                Case eNumPrinterPaperStatus.ePaperOut
                    Return "Paper Out"
                Case eNumPrinterPaperStatus.eUnknown
                    Return "Unknown"
                Case Else
                    Return String.Empty
            End Select
        End Get
    End Property

    ''' <summary>
    ''' longer printer status desc
    ''' </summary>
    Public ReadOnly Property PrinterStatusErrorString() As String
        Get
            ' Gives text only for the fault states: cover open, paper low and paper out. OK,
            ' Unknown and any other value give an empty string, so a non-empty result means there
            ' is something to report.
            Select Case PrinterPaperStatus
                Case eNumPrinterPaperStatus.eCoverOpen
                    Return "Cover Open"
                Case eNumPrinterPaperStatus.ePaperLow
                    Return "Paper Low"
                Case eNumPrinterPaperStatus.ePaperOut
                    Return "Paper Out"
                Case Else
                    Return String.Empty
            End Select
        End Get
    End Property

    ''' <summary>
    ''' can have at least 1 try to print the document
    ''' </summary>
    Public Property MaxConnectionTrys() As Integer
        Get
            ' Clamps on read and stores the clamped value. For example, setting 0 or -3 reads back
            ' as 1, so callers always get at least one try.
            If m_iMaxConnectionTrys < 1 Then
                m_iMaxConnectionTrys = 1
            End If
            Return m_iMaxConnectionTrys
        End Get
        Set(ByVal Value As Integer)
            m_iMaxConnectionTrys = Value
        End Set
    End Property


    Public Property PageMode() As Boolean
        Get
            Return Me.m_bPageMode
        End Get
        Set(ByVal Value As Boolean)
            Me.m_bPageMode = Value
        End Set
    End Property

    Public Property InitPrinter() As Boolean
        Get
            Return Me.m_bInitPrinter
        End Get
        Set(ByVal Value As Boolean)
            Me.m_bInitPrinter = Value
        End Set
    End Property

    ''' <summary>
    ''' Get the string to save to a file, or send for EL
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property FileString() As String
        Get
            ' Builds the header record as "H" followed by 37 fields, each ending in ChrW(31), then
            ' a newline. The positions must stay in step with the Case numbers in
            ' DecodeFileString. BusinessDate is split into six integer fields (18 to 23), and
            ' PrintCount is field 37. Any text value written here must not contain ChrW(31) or a
            ' line break, because Load splits records on both and every later field would shift.
            Return String.Empty & "H" & ChrW(31) &
                Me.NoOfCopies & ChrW(31) &
                Me.SendLogo & ChrW(31) &
                Me.WantKPCats & ChrW(31) &
                Me.WantKPConsolidate & ChrW(31) &
                Me.KPCorrectionsInRed & ChrW(31) &
                Me.IsLabelPrinter & ChrW(31) &
                Me.WantFeedAndCut & ChrW(31) &
                Me.WeightString & ChrW(31) &
                Me.KpSeatsInSeatingNumberOrder & ChrW(31) &
                Me.BillNo & ChrW(31) &
                Me.PrintBillNo & ChrW(31) &
                Me.TrackName & ChrW(31) &
                Me.PrintTrackName & ChrW(31) &
                Me.WebOrderNo & ChrW(31) &
                Me.WebOrderName & ChrW(31) &
                Me.WebOrderPhone & ChrW(31) &
                Me.ClerkIDPrinted & ChrW(31) &
                Me.BusinessDate.Year & ChrW(31) &
                Me.BusinessDate.Month & ChrW(31) &
                Me.BusinessDate.Day & ChrW(31) &
                Me.BusinessDate.Hour & ChrW(31) &
                Me.BusinessDate.Minute & ChrW(31) &
                Me.BusinessDate.Second & ChrW(31) &
                Me.TransactionNo & ChrW(31) &
                Me.TransactionPos & ChrW(31) &
                Me.TransactionType & ChrW(31) &
                Me.TransactionOffset & ChrW(31) &
                Me.SaleTotal & ChrW(31) &
                Me.TransactionGUID & ChrW(31) &
                Me.MainMedia & ChrW(31) &
                Me.DiscountTotal & ChrW(31) &
                Me.WebOrderNamePrintFlags & ChrW(31) &
                Me.PrintTicketCounterOnLabels & ChrW(31) &
                Me.WebOrderDisplayNo & ChrW(31) &
                Me.DeliveryLocation & ChrW(31) &
                Me.AllMediaString & ChrW(31) &
                Me.PrintCount & ChrW(31) & vbNewLine
        End Get
    End Property

    ''' <summary>
    ''' Restores header values by position: element 0 is the "H" marker, and elements 1 to 37 match
    ''' the order in FileString. Empty fields are skipped, so the matching property keeps its
    ''' current value. The array must hold at least two elements. Extra elements, such as the empty
    ''' one left by the trailing separator, fall through the Select and are ignored.
    ''' </summary>
    Public Sub DecodeFileString(ByVal arrData() As String)

        Dim szData As String
        Dim iDay As Integer
        Dim iMonth As Integer
        Dim iYear As Integer
        Dim iHour As Integer
        Dim iMinute As Integer
        Dim iSecond As Integer

        If arrData IsNot Nothing AndAlso arrData.Length > 1 Then
            For iLoop = 0 To arrData.Length - 1
                szData = arrData(iLoop)
                If szData IsNot Nothing AndAlso szData.Length > 0 Then
                    Select Case iLoop

                        Case 0 'Control Char
                        Case 1 : NoOfCopies = szData.StringToLong
                        Case 2 : SendLogo = szData.StringToBool
                        Case 3 : WantKPCats = szData.StringToBool
                        Case 4 : WantKPConsolidate = szData.StringToBool
                        Case 5 : KPCorrectionsInRed = szData.StringToBool
                        Case 6 : IsLabelPrinter = szData.StringToBool
                        Case 7 : WantFeedAndCut = szData.StringToBool
                        Case 8 : WeightString = szData
                        Case 9 : KpSeatsInSeatingNumberOrder = szData.StringToBool
                        Case 10 : BillNo = szData.StringToLong
                        Case 11 : PrintBillNo = szData.StringToBool
                        Case 12 : TrackName = szData
                        Case 13 : PrintTrackName = szData.StringToBool
                        Case 14 : WebOrderNo = szData.StringToLong
                        Case 15 : WebOrderName = szData
                        Case 16 : WebOrderPhone = szData
                        Case 17 : ClerkIDPrinted = szData.StringToLong

                        ' The date parts are gathered into locals because BusinessDate can only be
                        ' built once all six are known.
                        Case 18 : iYear = szData.StringToInt
                        Case 19 : iMonth = szData.StringToInt
                        Case 20 : iDay = szData.StringToInt
                        Case 21 : iHour = szData.StringToInt
                        Case 22 : iMinute = szData.StringToInt
                        Case 23 : iSecond = szData.StringToInt

                        Case 24 : TransactionNo = szData.StringToLong
                        Case 25 : TransactionPos = szData.StringToInt
                        Case 26 : TransactionType = szData.StringToInt
                        Case 27 : TransactionOffset = szData.StringToLong
                        Case 28 : SaleTotal = szData.StringToDouble
                        Case 29 : TransactionGUID = szData
                        Case 30 : MainMedia = szData.StringToLong
                        Case 31 : DiscountTotal = szData.StringToDouble
                        Case 32 : WebOrderNamePrintFlags = szData.StringToInt
                        Case 33 : PrintTicketCounterOnLabels = szData.StringToBool
                        Case 34 : WebOrderDisplayNo = szData.StringtoString
                        Case 35 : DeliveryLocation = szData.StringtoString  ' Garlarex station name if this is a delivery order
                        Case 36 : AllMediaString = szData.StringtoString
                        Case 37 : PrintCount = szData.StringToInt

                    End Select
                End If
            Next

            ' Runs once after the loop, whatever fields were present. Any date part whose field
            ' was empty is passed as 0.
            BusinessDate = cUtilities.MakeDate(iDay, iMonth, iYear, iHour, iMinute, iSecond)

        End If

    End Sub

    ''' <summary>
    ''' Set TRUE - Tell the printer that it shouldnt Feed and Cut after receiving a docked allowed to perform the Feed and Cut
    ''' </summary>
    Public Property WantFeedAndCut() As Boolean
        Get
            Return m_bWantFeedAndCut
        End Get
        Set(ByVal value As Boolean)
            m_bWantFeedAndCut = value
        End Set
    End Property

    ''' <summary>
    ''' Resolves the encoding once and caches it, so the printer record passed on the first call
    ''' decides the result for the life of the instance. It tries the code page ID from the
    ''' printer's code page record first, then the current culture's ANSI code page. If
    ''' Encoding.GetEncoding rejects that ID, it loads a custom encoding for the same ID, keeping it
    ''' only when LoadEncoding returns True, and falls back to Encoding.Default.
    ''' </summary>
    Private Function GetEncoding(ByVal objPrinterRec As cPrintersRec) As Encoding

        If m_objEncoding Is Nothing Then

            Dim iEncoding As Integer = 0

            If objPrinterRec IsNot Nothing Then
                Dim rec As cPrinters.cCodePageRec = cPrinters.GetCodePageRec(objPrinterRec.m_eCodePage)
                If rec IsNot Nothing Then
                    iEncoding = rec.m_iPCCodePageID
                End If
            End If

            ' A value of 0 here means there was no printer record, no code page record, or a
            ' record whose PC code page ID is 0.
            If iEncoding = 0 Then
                'Grab the default ANSI page that we are running on
                iEncoding = Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage

            End If

            'Get the encoding
            Try
                ' Encoding.GetEncoding throws for IDs the runtime does not support. The catch
                ' turns that into Nothing, which sends control to the custom-encoding path below.
                m_objEncoding = Encoding.GetEncoding(iEncoding)
            Catch ex As Exception
                'Get the current encoding
                m_objEncoding = Nothing
            End Try

            If m_objEncoding Is Nothing Then

                'If this fails then we need to grab our custom encoding class
                'This will provide encoding for code page 437 only at this point
                m_objCusomEncoding = New cPrinters.cCustomEncoding(m_szAppPath, iEncoding)
                If Not m_objCusomEncoding.LoadEncoding Then
                    m_objCusomEncoding = Nothing
                End If

                'Use the default here
                Try
                    ' Encoding.Default is still assigned, so callers get a usable Encoding object
                    ' even when the custom encoding did load.
                    m_objEncoding = Encoding.Default
                Catch ex As Exception
                    'Get the current encoding
                    m_objEncoding = Nothing
                End Try

            End If

        End If

        Return m_objEncoding

    End Function

    ''' <summary>
    ''' Save this file to the requested filename
    ''' </summary>
    ''' <param name="szFileName"></param>
    ''' <returns>Return TRUE if successful</returns>
    Public Function Save(ByVal szFileName As String) As Boolean

        ' Writes the file as Unicode so that Load, which opens it with the same encoding, reads it
        ' back unchanged. The header record goes first, then each line's own FileString. When
        ' PrintDocLines is Nothing, no file is opened and the result stays True.
        Dim sw As StreamWriter = Nothing
        Dim doclin As cPrintDocLine
        Dim bSuccess As Boolean = True

        If PrintDocLines IsNot Nothing Then

            'Open the file
            sw = cUtilities.OpenStreamWriter(szFileName, False, False, System.Text.Encoding.Unicode)
            If sw IsNot Nothing Then

                Try
                    sw.Write(Me.FileString)
                Catch ex As Exception
                    bSuccess = False
                End Try

                'Loop through the lines
                If bSuccess Then

                    ' A failed write on one line sets the result to False but the loop carries on.
                    ' Later lines are still written, and the caller only sees the overall result.
                    For Each doclin In PrintDocLines

                        If doclin IsNot Nothing Then
                            Try
                                sw.Write(doclin.FileString)
                            Catch ex As Exception
                                bSuccess = False
                            End Try
                        End If
                    Next
                End If

            Else
                bSuccess = False
            End If

            ' The writer is closed whether or not the writes succeeded.
            cUtilities.CloseStreamWriter(sw)

        End If

        Return bSuccess

    End Function

    ''' <summary>
    ''' Appends the records in a saved file to this document. A .zip is unpacked into its own folder
    ''' and accepted only if extraction reports no error and yields exactly one file. Otherwise
    ''' every extracted file is deleted and False is returned. The result is False only in that zip
    ''' case or when the file cannot be opened; every other path returns True.
    ''' </summary>
    Public Function Load(ByVal szFileName As String) As Boolean

        Dim sr As StreamReader = Nothing
        Dim bIsScript As Boolean = False
        Dim szClientLine As String
        Dim doclin As cPrintDocLine = Nothing
        Dim bFileExtracted As Boolean = False
        Dim bSuccess As Boolean = False
        Dim szSourcePath As String

        'Is this a compressed ZIP file?
        If IO.Path.GetExtension(szFileName).ToLower = ".zip" Then

            'Decompress or copy the file now to the working folder
            szSourcePath = IO.Path.GetDirectoryName(szFileName)

            'Extract all or get a list of files now
            Dim objCmp As New cZIPUtilitiy
            Dim objExtractResult As cZIPUtilitiy.cExtractArchiveResult
            objExtractResult = objCmp.ExtractArchive(szFileName, szSourcePath)
            If objExtractResult.m_bError = False AndAlso objExtractResult.m_arrFiles IsNot Nothing AndAlso objExtractResult.m_arrFiles.Count = 1 Then
                'Remember the only file
                szFileName = CStr(objExtractResult.m_arrFiles(0))
                bFileExtracted = True
            Else
                'Remove anything that was extracted and do not load the archive
                If objExtractResult.m_arrFiles IsNot Nothing Then
                    For Each objFile As Object In objExtractResult.m_arrFiles
                        cUtilities.DeleteFile(CStr(objFile))
                    Next
                End If
                Return False
            End If
        End If

        ' Opened as Unicode to match the encoding that Save writes.
        sr = cUtilities.OpenFileStreamReader(szFileName, System.Text.Encoding.Unicode)
        If sr IsNot Nothing Then

            szClientLine = New String(String.Empty)
            Dim arrLineData() As String
            Dim szControlChar As String
            Dim iLinesLoaded As Integer = 0

            'Data is held as; 
            '   H - Header
            '   D - Data Line
            '   C - Detailed character 

            Do
                szClientLine = sr.ReadLine

                If szClientLine Is Nothing Then Exit Do

                If szClientLine.Length > 0 Then
                    ' A record needs at least one ChrW(31) so that it splits into two or more
                    ' parts. A non-empty line without one marks the file as a script and triggers
                    ' the second read below.
                    arrLineData = szClientLine.Split(ChrW(31))
                    If arrLineData.Length >= 2 Then
                        szControlChar = arrLineData(0)
                        Select Case szControlChar

                            Case "H" 'Header line
                                iLinesLoaded += 1
                                DecodeFileString(arrLineData)

                            Case "D" 'Data Line
                                iLinesLoaded += 1
                                doclin = New cPrintDocLine
                                doclin.DecodeFileString(arrLineData)
                                AddPrintDocLine(doclin)

                            Case "C" 'Detailed Character objects
                                iLinesLoaded += 1
                                Dim objCol As New cPrintDocLine.cPrinterCol
                                objCol.DecodeFileString(arrLineData)
                                ' A C record is attached to the most recent D line. A C record
                                ' that comes before any D record is decoded and then dropped.
                                If doclin IsNot Nothing Then
                                    doclin.AddCol(objCol)
                                End If

                            Case Else
                                'Just chuck this line
                        End Select

                    Else
                        bIsScript = True
                    End If

                End If

            Loop Until szClientLine Is Nothing

            cUtilities.CloseStreamReader(sr)

            ' When the Unicode pass found no records but did see non-empty lines without
            ' separators, the file is read again with the reader's default encoding and parsed the
            ' same way. This handles files that were not written in Unicode.
            If iLinesLoaded = 0 Then
                If bIsScript Then
                    sr = cUtilities.OpenFileStreamReader(szFileName)
                    If sr IsNot Nothing Then

                        Do
                            szClientLine = sr.ReadLine

                            If szClientLine Is Nothing Then Exit Do

                            If szClientLine.Length > 0 Then
                                arrLineData = szClientLine.Split(ChrW(31))
                                If arrLineData.Length >= 2 Then
                                    szControlChar = arrLineData(0)
                                    Select Case szControlChar

                                        Case "H" 'Header line
                                            iLinesLoaded += 1
                                            DecodeFileString(arrLineData)

                                        Case "D" 'Data Line
                                            iLinesLoaded += 1
                                            doclin = New cPrintDocLine
                                            doclin.DecodeFileString(arrLineData)
                                            AddPrintDocLine(doclin)

                                        Case "C" 'Detailed Character objects
                                            iLinesLoaded += 1
                                            Dim objCol As New cPrintDocLine.cPrinterCol
                                            objCol.DecodeFileString(arrLineData)
                                            If doclin IsNot Nothing Then
                                                doclin.AddCol(objCol)
                                            End If

                                        Case Else
                                            'Just chuck this line
                                    End Select

                                Else
                                    bIsScript = True
                                End If

                            End If

                        Loop Until szClientLine Is Nothing

                        cUtilities.CloseStreamReader(sr)
                    End If

                End If

                ' After the second pass the result is True even if nothing was loaded. It is also
                ' True for an empty file.
                bSuccess = True
            Else
                bSuccess = True ' if we loaded anything then we HAVE to be successful
            End If

        End If

        ' Removes the extracted copy only; the archive itself is left in place.
        If bFileExtracted Then
            cUtilities.DeleteFile(szFileName)
        End If

        Return bSuccess

    End Function

    ''' <summary>
    ''' Each non-Nothing string becomes its own left-justified line, with every style flag False and
    ''' template type eNone, added through the AddLine setter. Nothing entries are skipped. An empty
    ''' list returns True, and only a Nothing list returns False.
    ''' </summary>
    Public Function AddLinesFromArray(ByVal arrLines As ArrayList) As Boolean

        If arrLines IsNot Nothing Then

            Dim szLine As String = New String(String.Empty)
            Dim doclin As cPrintDocLine

            For Each szLine In arrLines

                If szLine IsNot Nothing Then

                    doclin = New cPrintDocLine
                    doclin.AddLine(szLine, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
                    AddLine = doclin
                End If
            Next
        Else
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Add the file lines but do NOT modify them in any way
    ''' </summary>
    Public Function AddLinesFromFile(ByVal szFileName As String, ByVal objEncoding As System.Text.Encoding) As Boolean

        ' Every line read becomes one document line, including empty lines, which Load would skip.
        ' The caller picks the encoding. The result is False when the file is missing or cannot be
        ' opened.
        Dim bSuccess As Boolean

        If cUtilities.FileExists(szFileName) Then

            Dim sr As System.IO.StreamReader = Nothing
            Dim szClientLine As String = String.Empty
            Dim doclin As cPrintDocLine

            sr = cUtilities.OpenFileStreamReader(szFileName, objEncoding)
            If sr IsNot Nothing Then

                Do
                    szClientLine = sr.ReadLine
                    If szClientLine Is Nothing Then Exit Do
                    doclin = New cPrintDocLine
                    doclin.AddLine(szClientLine, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
                    AddLine = doclin
                Loop

                cUtilities.CloseStreamReader(sr)

            Else
                Return False
            End If

            bSuccess = True

        Else
            bSuccess = False
        End If

        Return bSuccess

    End Function

    ''' <summary>
    ''' IP Printing will set this to the number of copies to be printed
    ''' </summary>
    Public Property PrintCount() As Integer
        Get
            ' Saved as header field 37, so the value survives a Save and Load round trip.
            Return m_iPrintCount
        End Get
        Set(ByVal Value As Integer)
            m_iPrintCount = Value
        End Set
    End Property

    ''' <summary>
    ''' If this is not necessarily the last copy then do not feed and cut on this one
    ''' </summary>
    Public Property OnlyPrintCopyNo() As Integer
        Get
            ' Defaults to 0. It is not part of FileString, so a saved and reloaded document loses
            ' any value set here.
            Return m_iOnlyPrintCopyNo
        End Get
        Set(ByVal Value As Integer)
            m_iOnlyPrintCopyNo = Value
        End Set
    End Property

    Public Property CurrencyChar() As String
        Get
            Return m_szCurrencyChar
        End Get
        Set(ByVal Value As String)
            ' Setting the currency also seeds the change text when it is empty. For example, "$"
            ' gives "$0.00", while change text that is already present is left as it is.
            m_szCurrencyChar = Value
            If m_szChange Is Nothing Then
                m_szChange = String.Empty
            End If
            If m_szChange.Length = 0 Then
                m_szChange = Me.m_szCurrencyChar & "0.00"
            End If
        End Set
    End Property

    Public Property LastError() As String
        Get
            Return m_szLastError
        End Get
        Set(ByVal Value As String)
            m_szLastError = Value
        End Set
    End Property

    ''' <summary>
    ''' Set TRUE if Kitchen Printouts should be categorised by station
    ''' </summary>
    Public Property WantKPCats() As Boolean
        Get
            Return m_bWantKpCats
        End Get
        Set(ByVal Value As Boolean)
            m_bWantKpCats = Value
        End Set
    End Property

    Public Property WeightString() As String
        Get
            ' Nothing reads as an empty string, so FileString writes an empty field 8 instead of
            ' failing on a missing value.
            If m_szWeightString Is Nothing Then
                Return String.Empty
            End If
            Return m_szWeightString
        End Get
        Set(ByVal Value As String)
            m_szWeightString = Value
        End Set
    End Property

    ''' <summary>
    ''' Group kitchen printer repeat orders
    ''' </summary>
    Public Property WantKPConsolidate() As Boolean
        Get
            Return m_bWantKpConsolidate
        End Get
        Set(ByVal Value As Boolean)
            m_bWantKpConsolidate = Value
        End Set
    End Property

    ''' <summary>
    ''' Pass True if we want to sort KP Printed seats in seat number order instead of seat category order
    ''' </summary>
    Public Property KpSeatsInSeatingNumberOrder() As Boolean
        Get
            Return m_bKpSeatsInSeatingNumberOrder
        End Get
        Set(ByVal Value As Boolean)
            m_bKpSeatsInSeatingNumberOrder = Value
        End Set
    End Property

    ''' <summary>
    ''' Mark Corrections in red ink if RPT:KPColours is set
    ''' </summary>
    Public Property KPCorrectionsInRed() As Boolean
        Get
            Return m_bKPCorrectionsInRed
        End Get
        Set(ByVal Value As Boolean)
            m_bKPCorrectionsInRed = Value
        End Set
    End Property

#End Region

#Region "Logo Sent to Printer"

    ''' <summary>
    ''' Looks up the flag by the printer number as a string, for example printer 3 uses key "3". It
    ''' returns False when the shared collection has not been created yet or holds no entry for that
    ''' printer.
    ''' </summary>
    Public Shared Function LogoSentToPrinter(ByVal lPrinterNo As Long) As Boolean

        Dim bResult As Boolean
        Dim szKey As String = lPrinterNo.ToString

        If m_CollLogoSentToPrinter Is Nothing Then
            bResult = False
        Else
            If m_CollLogoSentToPrinter.Contains(szKey) Then
                bResult = CBool(m_CollLogoSentToPrinter.Item(szKey))
            Else
                bResult = False
            End If
        End If

        Return bResult

    End Function

    ''' <summary>
    ''' Creates the shared collection on first use. An existing entry is removed before the new one
    ''' is added, so each printer keeps exactly one flag, and setting it twice just replaces the
    ''' value.
    ''' </summary>
    Public Shared Sub SetLogoSentToPrinter(ByVal lPrinterNo As Long, ByVal value As Boolean)

        Dim szKey As String = lPrinterNo.ToString

        If m_CollLogoSentToPrinter Is Nothing Then
            m_CollLogoSentToPrinter = New cCollection
        End If

        If m_CollLogoSentToPrinter.Contains(szKey) Then
            m_CollLogoSentToPrinter.Remove(szKey)
        End If

        m_CollLogoSentToPrinter.AddItem(szKey, value)

    End Sub

    ''' <summary>
    ''' Picks the code-page bytes to send to the printer from its code page record, based on the
    ''' print type. Star printers get PrinterSendArray_Star and ESC/POS printers get
    ''' PrinterSendArray. Label, ZPL and any other print type return Nothing.
    ''' </summary>
    Public Function CharSetArray(ByVal objPrinterRec As cPrintersRec, ByVal objPrinterConfig As cPrinterConfig) As Array


        Dim arrReturnSet As Array = Nothing
        Dim arrByte() As Byte

        If objPrinterRec IsNot Nothing Then
            ' KitchenVision comms types never get a character-set array. A missing code page
            ' record or printer config also returns Nothing.
            If objPrinterRec.m_eCommsType <> cPrinters.eNumCommsType.iPrinterKitchenVision Then

                Dim rec As cPrinters.cCodePageRec = cPrinters.GetCodePageRec(objPrinterRec.m_eCodePage)
                If rec IsNot Nothing Then

                    If objPrinterConfig IsNot Nothing Then
                        Select Case objPrinterConfig.PrintType
                            Case cPrinterConfig.ePrintType.eGARLAREXLabel
                            Case cPrinterConfig.ePrintType.eZPL
                            Case cPrinterConfig.ePrintType.eStar
                                arrByte = CType(rec.PrinterSendArray_Star, Byte())
                                arrReturnSet = CType(arrByte, Array)
                            Case cPrinterConfig.ePrintType.eEscPOS
                                arrByte = CType(rec.PrinterSendArray, Byte())
                                arrReturnSet = CType(arrByte, Array)
                            Case Else
                        End Select

                    End If
                End If

            End If

        End If
        Return arrReturnSet

    End Function

#End Region

End Class
