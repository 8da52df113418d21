' Holds the settings for one printer model and label size: control byte sequences for cutting,
' margins, print width and font, barcode layout, send buffering and currency characters, plus a
' table of column widths. The widths are keyed by the numeric line type and a column number.
' SetColWidth fills fixed widths, CalcAutoWidth grows auto-calc widths from the text of each line,
' ClearAutoCalcWidths resets them, and ColWidth reads them back with MaxWidth as the fallback. Key
' identifies the configuration by model and label size.
Option Explicit On

Public Class cPrinterConfig

    Private m_MaxWidth As Integer
    Private m_MaxHeight As Integer
    Private m_Model As EposDatabase.cPrinters.eNumPrinterModels
    Private m_eLabelSize As EposDatabase.cPrintersRec.eNumLabelSize
    ''' <summary>
    ''' Maps "lineType:col" to a width. The line type is the enum's numeric value as CStr gives it,
    ''' so the key for an eAutoCalcLine in column 2 is that number, a colon and 2.
    ''' </summary>
    Private m_CollWidths As New EposDatabase.cCollection
    Private m_szPoundChar As String = String.Empty
    Private m_szEuroChar As String = String.Empty
    Private m_bLabel As Boolean
    Private m_bSlipPrinter As Boolean
    Private m_bSupportsGraphicLogo As Boolean
    Private m_arrPartialCutterBytes() As Byte
    Private m_arrTotalCutterBytes() As Byte
    Private m_arrRollNextLabelBytes() As Byte
    Private m_arrLeftMarginBytes() As Byte
    Private m_arrPrintAreaWidth() As Byte
    Private m_arrFontSize() As Byte
    Private m_bSupportsBarCode As Boolean
    Private m_szPrinterName As String = String.Empty
    ''' <summary>
    ''' Defaults used when the setters are never called: ShowInCombo True, a send buffer of 1023, no
    ''' printer delay, barcode width 2 and ESC/POS output.
    ''' </summary>
    Private m_bShowInCombo As Boolean = True
    Private m_iSendBufferSize As Integer = 1023
    Private m_iPrinterDelay As Integer = 0
    Private m_iBarCodeStartPos As Integer = 0
    Private m_iBarCodeHeight As Integer = 0
    Private m_bSupportsStatus As Boolean = False
    Private m_SendWholePacket As Boolean = False
    Private m_iBarCodeWidth As Integer = 2
    Private m_ePrintType As ePrintType = ePrintType.eEscPOS
    Private m_iCharHeight As Integer
    Private m_iCharWidth As Integer
    Public Property CharHeight() As Integer
        Get
            Return m_iCharHeight
        End Get
        Set(ByVal value As Integer)
            m_iCharHeight = value
        End Set
    End Property
    Public Property CharWidth() As Integer
        Get
            Return m_iCharWidth
        End Get
        Set(ByVal value As Integer)
            m_iCharWidth = value
        End Set
    End Property
    Public ReadOnly Property LabelSize() As EposDatabase.cPrintersRec.eNumLabelSize
        Get
            Return m_eLabelSize
        End Get
    End Property
    Public Property PrintType() As ePrintType
        Get
            Return m_ePrintType
        End Get
        Set(ByVal value As ePrintType)
            m_ePrintType = value
        End Set
    End Property
    ''' <summary>
    ''' Selects the printer command language; a new configuration starts at eEscPOS.
    ''' </summary>
    Public Enum ePrintType
        eEscPOS = 0
        eStar = 1
        eGARLAREXLabel = 2
        eZPL = 3
    End Enum
    Public Property BarCodeWidth() As Integer
        Get
            ' A width below 1 is clamped to 1 and stored, so a zero or negative value set earlier
            ' reads back as 1 from then on.
            If m_iBarCodeWidth < 1 Then
                m_iBarCodeWidth = 1
                Return 1
            Else
                Return m_iBarCodeWidth
            End If
        End Get
        Set(ByVal value As Integer)
            m_iBarCodeWidth = value
        End Set
    End Property
    Public ReadOnly Property Key() As String
        Get
            ' Built from the enum names, so two configurations for the same model and label size
            ' produce the same key.
            Return m_Model.ToString & ":" & m_eLabelSize.ToString
        End Get
    End Property
    ''' <summary>
    ''' The byte array properties keep the array passed in, not a copy, so changing that array later
    ''' changes what this configuration holds.
    ''' </summary>
    Public Property PartialCutterBytes() As Byte()
        Get
            Return m_arrPartialCutterBytes
        End Get
        Set(ByVal Value() As Byte)
            m_arrPartialCutterBytes = Value
        End Set
    End Property

    Public Property TotalCutterBytes() As Byte()
        Get
            Return m_arrTotalCutterBytes
        End Get
        Set(ByVal Value() As Byte)
            m_arrTotalCutterBytes = Value
        End Set
    End Property

    Public Property RollNextLabelBytes() As Byte()
        Get
            Return m_arrRollNextLabelBytes
        End Get
        Set(ByVal Value() As Byte)
            m_arrRollNextLabelBytes = Value
        End Set
    End Property
    Public Property BarCodeStartPos() As Integer
        Get
            Return m_iBarCodeStartPos
        End Get
        Set(ByVal Value As Integer)
            m_iBarCodeStartPos = Value
        End Set
    End Property
    Public Property BarCodeHeight() As Integer
        Get
            Return m_iBarCodeHeight
        End Get
        Set(ByVal Value As Integer)
            m_iBarCodeHeight = Value
        End Set
    End Property
    Public Property SupportsStatus() As Boolean
        Get
            Return m_bSupportsStatus
        End Get
        Set(ByVal Value As Boolean)
            m_bSupportsStatus = Value
        End Set
    End Property

    Public Property SendBufferSize() As Integer
        Get
            Return m_iSendBufferSize
        End Get
        Set(ByVal Value As Integer)
            m_iSendBufferSize = Value
        End Set
    End Property
    Public Property PrinterDelay() As Integer
        Get
            Return m_iPrinterDelay
        End Get
        Set(ByVal Value As Integer)
            m_iPrinterDelay = Value
        End Set
    End Property
    Public Property SendWholePacket() As Boolean
        Get
            Return m_SendWholePacket
        End Get
        Set(ByVal Value As Boolean)
            m_SendWholePacket = Value
        End Set
    End Property
    Public Property ShowInCombo() As Boolean
        Get
            Return m_bShowInCombo
        End Get
        Set(ByVal Value As Boolean)
            m_bShowInCombo = Value
        End Set
    End Property
    Public Property PrinterName() As String
        Get
            Return m_szPrinterName
        End Get
        Set(ByVal Value As String)
            m_szPrinterName = Value
        End Set
    End Property
    ''' <summary>
    ''' Removes stored auto-calc widths for columns 1 to 20 only. A width stored for a higher column
    ''' number survives and is still reported by ColWidth.
    ''' </summary>
    Public Sub ClearAutoCalcWidths()
        Dim arrToRemove As New ArrayList
        For i As Integer = 1 To 20
            Dim szKey As String = CStr(cPrintDocLine.eLineType.eAutoCalcLine) & ":" & i
            If m_CollWidths.Contains(szKey) Then
                arrToRemove.Add(szKey)
            End If
        Next i
        For Each szKey As String In arrToRemove
            m_CollWidths.Remove(szKey)
        Next
    End Sub

    ''' <summary>
    ''' Widens each auto-calc column to fit its text plus one, never narrowing it, so calling this
    ''' for every line of a document leaves the widest entry per column. Other line types are
    ''' ignored.
    ''' </summary>
    Public Sub CalcAutoWidth(ByVal objPritDocLine As cPrintDocLine)
        If objPritDocLine.LineType = cPrintDocLine.eLineType.eAutoCalcLine Then
            For iCol As Integer = 0 To objPritDocLine.Cols - 1
                Dim objColInfo As cPrintDocLine.cPrinterCol = objPritDocLine.ColInfo(iCol)
                If objColInfo IsNot Nothing Then
                    ' Keys are 1-based here, so column index 0 is stored under column 1, and
                    ' ColWidth must be asked for column 1 to read it back.
                    Dim szKey As String = CStr(objPritDocLine.LineType) & ":" & CStr(iCol + 1)
                    Dim iVal As Integer
                    If m_CollWidths.Contains(szKey) Then
                        iVal = CInt(m_CollWidths.Item(szKey))
                    Else
                        m_CollWidths.AddItem(szKey, 0)
                        iVal = 0
                    End If
                    If objColInfo.szText IsNot Nothing Then
                        ' For example, texts "Total" then "Subtotal" in the same column store 6
                        ' and then 9, and a later "Tax" leaves 9. A Nothing text leaves the stored
                        ' width unchanged, which is 0 if the key was new.
                        If objColInfo.szText.Length + 1 > iVal Then
                            m_CollWidths.Remove(szKey)
                            m_CollWidths.AddItem(szKey, objColInfo.szText.Length + 1)
                        End If
                    End If
                End If
            Next iCol
        End If
    End Sub
    Public Property SupportsGraphicLogo() As Boolean
        Get
            Return m_bSupportsGraphicLogo
        End Get
        Set(ByVal Value As Boolean)
            m_bSupportsGraphicLogo = Value
        End Set
    End Property
    Public Property LabelPrinter() As Boolean
        Get
            Return m_bLabel
        End Get
        Set(ByVal Value As Boolean)
            m_bLabel = Value
        End Set
    End Property
    Public Property SupportsBarcode() As Boolean
        Get
            Return m_bSupportsBarCode
        End Get
        Set(ByVal Value As Boolean)
            m_bSupportsBarCode = Value
        End Set
    End Property

    Public Property SlipPrinter() As Boolean
        Get
            Return m_bSlipPrinter
        End Get
        Set(ByVal Value As Boolean)
            m_bSlipPrinter = Value
        End Set
    End Property
    Public Property LeftMarginBytes() As Byte()
        Get
            Return m_arrLeftMarginBytes
        End Get
        Set(ByVal Value() As Byte)
            m_arrLeftMarginBytes = Value
        End Set
    End Property
    Public Property PrintAreaWidth() As Byte()
        Get
            Return m_arrPrintAreaWidth
        End Get
        Set(ByVal Value() As Byte)
            m_arrPrintAreaWidth = Value
        End Set
    End Property

    Public Property FontSize() As Byte()
        Get
            Return m_arrFontSize
        End Get
        Set(ByVal Value() As Byte)
            m_arrFontSize = Value
        End Set
    End Property

    Public Property MaxWidth() As Integer
        Get
            Return m_MaxWidth
        End Get
        Set(ByVal Value As Integer)
            m_MaxWidth = Value
        End Set
    End Property

    Public Property MaxHeight() As Integer
        Get
            Return m_MaxHeight
        End Get
        Set(ByVal Value As Integer)
            m_MaxHeight = Value
        End Set
    End Property
    Public Property PoundChar() As String
        Get
            Return m_szPoundChar
        End Get
        Set(ByVal Value As String)
            m_szPoundChar = Value
        End Set
    End Property
    Public Property EuroChar() As String
        Get
            Return m_szEuroChar
        End Get
        Set(ByVal Value As String)
            m_szEuroChar = Value
        End Set
    End Property
    ''' <summary>
    ''' Cutter lines take no width and report 0. Any other line type reports its stored width for
    ''' the column, or MaxWidth when none was stored, so an unset column spans the whole line.
    ''' </summary>
    Public Function ColWidth(ByVal eLineType As cPrintDocLine.eLineType, ByVal iCol As Integer) As Integer
        If eLineType = cPrintDocLine.eLineType.ePartialCutterLine Then
            Return 0
        ElseIf eLineType = cPrintDocLine.eLineType.eTotalCutterLine Then
            Return 0
        Else
            ' Auto-calc lines report the width CalcAutoWidth has stored for their columns,
            ' or MaxWidth when none is stored.
            If eLineType = cPrintDocLine.eLineType.eAutoCalcLine Then
                Dim szAutoKey As String = CStr(eLineType) & ":" & iCol
                If m_CollWidths.Contains(szAutoKey) Then
                    Return CInt(m_CollWidths.Item(szAutoKey))
                End If
                Return m_MaxWidth
            Else
                Dim szKey As String = CStr(eLineType) & ":" & iCol
                If m_CollWidths.Contains(szKey) Then
                    Return CInt(m_CollWidths.Item(szKey))
                Else
                    Return m_MaxWidth
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Only the first width stored for a line type and column is kept; later calls with the same
    ''' pair are ignored.
    ''' </summary>
    Public Sub SetColWidth(ByVal eLineType As cPrintDocLine.eLineType, ByVal iCol As Integer, ByVal iVal As Integer)
        Dim szKey As String = CStr(eLineType) & ":" & iCol
        If Not m_CollWidths.Contains(szKey) Then
            m_CollWidths.AddItem(szKey, iVal)
        End If
    End Sub
    Public ReadOnly Property ModelNo() As EposDatabase.cPrinters.eNumPrinterModels
        Get
            Return m_Model
        End Get
    End Property
    ''' <summary>
    ''' Model and label size are set only here and are read-only afterwards, so Key does not change
    ''' over the object's life.
    ''' </summary>
    Public Sub New(ByVal eModel As EposDatabase.cPrinters.eNumPrinterModels, ByVal szPrinterName As String, ByVal bShowInCombo As Boolean, ByVal eLabelSize As EposDatabase.cPrintersRec.eNumLabelSize)
        m_szPrinterName = szPrinterName
        m_bShowInCombo = bShowInCombo
        m_Model = eModel
        m_eLabelSize = eLabelSize
    End Sub
    ''' <summary>
    ''' Leaves the model and label size at their enum defaults and the printer name empty. The model
    ''' and label size cannot be set later because their properties are read-only.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
