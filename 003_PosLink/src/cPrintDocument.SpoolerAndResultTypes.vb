' Spools a print document for later reprinting and declares the small result, data and enum types
' the rest of the partial class uses. SaveToSpooler first purges old spool files and picks a
' printer configuration from the terminal's receipt printer, or a default one. When no title is
' given, it builds one from the header lines. It then serializes the whole document to a
' GUID-named .Bin file, and only after that file is written does it add a spooler row that points
' at it. If either step fails, the file is deleted again.
Imports System.Drawing.Imaging
Imports EposDatabase.cPrinters

Partial Public Class cPrintDocument

    ''' <summary>
    ''' The chosen value is stored as-is in the spooler row's report type field.
    ''' </summary>
    Public Enum eSpooledReportType
        eUnknown = 0
        eTillReport = 1
        eEFTReport = 2
    End Enum

    ''' <summary>
    ''' Returns True only when both serialization and the spooler Update succeed. A Nothing objClerk
    ''' records clerk ID 0. A Nothing szTitle triggers title building, while an empty string is kept
    ''' unchanged.
    ''' </summary>
    Public Function SaveToSpooler(ByVal szAppPath As String, ByVal objThisEcr As EposDatabase.cECRRec, _
                            ByVal eType As eSpooledReportType, ByVal szTitle As String, ByRef objClerk As EposDatabase.cClerkRec) As Boolean
        Dim objSpooler As New EposDatabase.cPrintSpooler
        Dim szSpoolFileName As String, szSpoolFilePath As String
        Dim objPrinter As EposDatabase.cPrintersRec, objPrinterConfig As cPrinterConfig, objPrinterCacheDB As New EposDatabase.cPrinters
        Dim lngClerkID As Long

        SaveToSpooler = False

        ' Generate a file name
        szSpoolFileName = System.Guid.NewGuid.ToString
        ' szAppPath is concatenated directly, so it must end with a separator: "C:\Pos\" gives
        ' "C:\Pos\SpooledFiles\<guid>.Bin". Only the bare GUID, without folder or extension, goes
        ' into the spooler row.
        szSpoolFilePath = szAppPath & "SpooledFiles\" & szSpoolFileName & ".Bin"

        ' Get the printer info for the receipt printer (may help identify lines)
        objPrinter = Nothing
        objPrinterConfig = Nothing
        lngClerkID = 0

        objSpooler.DeleteOldFiles(szAppPath)

        If Not objClerk Is Nothing Then
            lngClerkID = objClerk.ClerkID
        End If

        ' A ReceiptPrinter of zero or less skips the lookup, leaving the config to the fallback
        ' below.
        If objThisEcr.ReceiptPrinter > 0 Then
            objPrinter = objPrinterCacheDB.FindCache(objThisEcr.ReceiptPrinter)
            If Not objPrinter Is Nothing Then
                If Not objPrinter Is Nothing Then
                    objPrinterConfig = FindConfig(objPrinter.m_eModelNo, objPrinter)
                End If
            End If
        End If

        If objPrinterConfig Is Nothing Then
            ' The fallback uses a fixed model with no printer record, so FormatLine is never
            ' handed a missing config.
            objPrinterConfig = FindConfig(CType(6, eNumPrinterModels), Nothing)

        End If


        ' Scan for a title - concat all 'head' lines
        Dim bisHeader As Boolean
        ' These counters are passed to FormatLine during the title scan and start at zero for it
        ' alone.
        Dim iHeaderCount As Integer = 0
        Dim iFooterCount As Integer = 0
        Dim LogoCount As Integer = 0


        If szTitle Is Nothing Then
            szTitle = String.Empty
            ' Find header lines
            For Each objLine As cPrintDocLine In Me.PrintDocLines
                If objLine.LineType = cPrintDocLine.eLineType.eHeaderLineText Then
                    With objLine.FormatLine(Nothing, Nothing, objPrinterConfig, 1, False, eFormatLineEndMarker.eNone, Me.HidePrices, WeightString, bisHeader, BillNo, PrintBillNo, TrackName, PrintTrackName, WebOrderNo, WebOrderDisplayNo, WebOrderName, WebOrderPhone, Nothing, Nothing, WebOrderNamePrintFlags, iHeaderCount, 0, LogoCount, PrintTicketCounterOnLabels, iFooterCount)
                        For Each szL As String In .GetLines
                            ' Append to title..
                            szL = szL.Trim
                            szTitle += szL & " "
                        Next
                    End With

                End If
            Next
        End If

        If szTitle.Length > 0 Then
        End If

        Dim szSerialiseError As String = String.Empty
        If Serialize(szSpoolFilePath, Me, szSerialiseError) Then


            objSpooler.Find("ID=-1", False)
            objSpooler.AddNew()
            objSpooler.SetFields("ReportFileName", szSpoolFileName)
            objSpooler.SetFields("ReporType", eType)
            objSpooler.SetFields("ReportTitle", szTitle)
            objSpooler.SetFields("ReportDateTime", Date.Now)
            objSpooler.SetFields("SpooledByClerk", lngClerkID)

            ' The Update result becomes the return value, and the spooler is closed whichever way
            ' it went.
            SaveToSpooler = objSpooler.Update

            objSpooler.Close()

        End If

        If Not SaveToSpooler Then
            ' Delete file
            EposDatabase.cUtilities.DeleteFile(szSpoolFilePath)
        End If

    End Function

    ''' <summary>
    ''' Bundles logo bytes, column and row counts, or an error text into one return value.
    ''' </summary>
    Public Class cGetLogoDataResult
        Public m_arrBytes() As Byte
        Public m_szError As String
        Public m_iCols As Integer
        Public m_iRows As Integer
    End Class

    ''' <summary>
    ''' Marked Serializable so instances can take part in binary serialization.
    ''' </summary>
    <Serializable()> _
    Private Class cLastLogoData
        Public m_LogoPackets() As Byte
        Public m_BMPLogoPackets() As Byte
        Public m_LogoRows As Integer
        Public m_LogoCols As Integer
        Public m_bSmallLogo As Boolean
        Public m_bRowPacked As Boolean
    End Class

    Public Class cSaveToFileResult
        Public m_szFileName As String = String.Empty
        Public m_bRet As Boolean
        Public m_szError As String = String.Empty
    End Class

    Private Delegate Sub DelegateSetLabelText(ByVal objControl As Label, ByVal szText As String)

    Private Delegate Sub DelegateSetProgressBarValue(ByVal objControl As ProgressBar, ByVal iVal As Integer)

    Public Enum eNumPrinterPaperStatus
        eUnknown = 0
        eOK
        ePaperLow
        ePaperOut
        eCoverOpen
    End Enum

    ''' <summary>
    ''' SaveToSpooler passes eNone, so the title text it builds carries no line terminators.
    ''' </summary>
    Public Enum eFormatLineEndMarker
        eNone = 0
        eCr = 1
        eCRLF = 2
    End Enum

#Region "Serialization"

    Public Enum eBarcodePrintType2
        NONE = 0
        UPCA = 65
        UPCE = 66
        EAN13 = 67
        EAN8 = 68
        CODE39 = 69
        ITF = 70
        CODABAR = 71
        CODE93 = 72
        CODE128 = 73
    End Enum

    ''' <summary>
    ''' AddLine wraps each text in a cPrintText2Line with its type and appends it in call order.
    ''' Because m_arrLines is an untyped ArrayList, readers must cast its items back to
    ''' cPrintText2Line.
    ''' </summary>
    Public Class cPrintText2Result
        Public m_arrLines As ArrayList = New ArrayList

        Public Sub AddLine(ByVal eType As cPrintText2Line.eLineType, ByVal szLine As String)
            Dim objItem As cPrintText2Line

            objItem = New cPrintText2Line
            objItem.m_eType = eType
            objItem.m_szText = szLine

            m_arrLines.Add(objItem)

        End Sub

        Public Class cPrintText2Line
            Public Enum eLineType
                eNONE = 0
                eText = 1
                eBarCode = 2
            End Enum
            Public m_eType As eLineType
            Public m_szText As String
        End Class
    End Class

#End Region

End Class
