' Gathers end-of-day totals from Chr(4)-delimited records passed one at a time to DecodeData. The
' first field names the record kind. A remoteStationeod record sets the grand totals, while each
' textline, issuerTotals or transactions record appends one object to m_arrReceiptLines,
' m_arrIssuerTotals or m_arrTransTotals. Repeated calls therefore build up lines and per-scheme
' totals, while each non-empty grand-total field overwrites the value from an earlier record.
' cReceiptLine also has its own Decode for a single Chr(2)-delimited line.
Imports EposDatabase

Public Class cPaySenseEODResult

    Public m_arrIssuerTotals() As cIssuerTotals
    Public m_arrReceiptLines() As cReceiptLine
    Public m_arrTransTotals() As cTransactionsTotals
    Public m_dSalesTotal As Double
    Public m_dTotal As Double
    Public m_dRefundsTotal As Double
    Public m_dCashBackTotal As Double


    Public Sub New()

    End Sub

    ''' <summary>
    ''' Ignores Nothing, empty input and records with two or fewer fields. A record kind matching
    ''' none of the cases is also dropped silently, because the Select has no Case Else.
    ''' </summary>
    Public Sub DecodeData(szData As String)
        If szData Is Nothing Then Exit Sub
        If szData.Length = 0 Then Exit Sub
        Dim szErrorMessage As String
        szErrorMessage = String.Empty


        Dim p() As String
        p = szData.Split(Chr(4))
        Dim iFields As Integer = p.Length
        If iFields <= 2 Then Exit Sub

        Dim szType As String
        ' Lower-casing both the kind and each literal makes the match case-insensitive, so
        ' "TEXTLINE" and "textLine" both reach the textline case.
        szType = p(0).ToLower
        Select Case szType
            Case "remoteStationeod".ToLower
                'totals form datalink->Datarec
                'totals         != null) "remoteStationeod");//char 3 = 0x1E
                'textLine + (char)vbEOT + totals.TotalSales() + (char)vbEOT +
                'totals.TotalRefunds() + (char)vbEOT + totals.TotalCashBack() + (char)vbEOT +
                'totals.GrandTotal());

                'cashback can mean some cards not at the terminal.!!
                'so we will ignore it.
                For i = 0 To (iFields - 1)
                    Dim s As String
                    s = p(i)
                    If s IsNot Nothing Then
                        If s.Length > 0 Then
                            ' Positions map as 1 sales, 2 refunds, 3 cashback, 4 grand total. An
                            ' empty field keeps the previous value of that total.
                            Select Case i
                                Case 0
                                    Continue For    'sales type 
                                Case 1
                                    m_dSalesTotal = cUtilities.StringToDouble(s)
                                Case 2
                                    m_dRefundsTotal = cUtilities.StringToDouble(s)
                                Case 3
                                    m_dCashBackTotal = cUtilities.StringToDouble(s)
                                Case 4
                                    m_dTotal = cUtilities.StringToDouble(s)
                            End Select
                        End If
                    End If

                Next

            Case "textline".ToLower
                Dim i As Integer
                Dim s As String
                ' Fields are shifted by one compared with cReceiptLine.Decode because index 0
                ' holds the kind: 1 text, 2 line id, 3 barcode type, 4 content type, 5 graphic
                ' type, 6 sort id. Empty fields stay at 0 or empty text, and the line is appended
                ' anyway.
                Dim lt As New cReceiptLine

                For i = 0 To (iFields - 1)
                    s = p(i)
                    If s IsNot Nothing Then
                        If s.Length > 0 Then
                            Select Case i
                                Case 0
                                    Continue For    'textline type 
                                Case 1
                                    lt.TextLine = cUtilities.StringValue(s)
                                Case 2
                                    lt.m_lLineID = cUtilities.StringToLong(s)
                                Case 3
                                    lt.m_eBarCodeType = cUtilities.StringToInt(s)
                                Case 4
                                    lt.m_eContentType = cUtilities.StringToInt(s)
                                Case 5
                                    lt.m_eGraphicType = cUtilities.StringToInt(s)
                                Case 6
                                    lt.m_iSortID = cUtilities.StringToInt(s)
                            End Select

                        End If
                    End If
                Next
                Dim iLines As Integer
                ' Appends the receipt line as the new last element; the first record creates a
                ' one-element array.
                If m_arrReceiptLines Is Nothing Then
                    iLines = 0
                Else
                    iLines = m_arrReceiptLines.Length
                End If
                ReDim Preserve m_arrReceiptLines(iLines)
                m_arrReceiptLines(iLines) = lt


            Case "issuerTotals".ToLower
                ' Positions 0 and 1 are skipped. Note the order: 2 card scheme, 3 refunds, 4
                ' sales, 5 total; refunds come before sales.
                Dim objCard As New cIssuerTotals
                Dim s As String
                Dim i As Integer
                For i = 0 To (iFields - 1)
                    s = p(i)
                    If s IsNot Nothing Then
                        If s.Length > 0 Then
                            Select Case i
                                Case 0
                                    'textLine type
                                    Continue For
                                Case 1
                                    'index
                                    Continue For
                                Case 2
                                    objCard.m_szCardScheme = cUtilities.StringValue(s)
                                Case 3
                                    objCard.m_dRefunds = cUtilities.StringToDouble(s)
                                Case 4
                                    objCard.m_dSales = cUtilities.StringToDouble(s)
                                Case 5
                                    objCard.m_dTotal = cUtilities.StringToDouble(s)
                            End Select
                        End If
                    End If
                Next
                Dim iLines As Integer

                ' Appends the issuer totals as the new last element, one per record received.
                If m_arrIssuerTotals Is Nothing Then
                    iLines = 0
                Else
                    iLines = m_arrIssuerTotals.Length
                End If
                ReDim Preserve m_arrIssuerTotals(iLines)
                m_arrIssuerTotals(iLines) = objCard


            Case "transactions".ToLower
                ' Positions 0 and 1 are skipped; then 2 transaction number, 3 outcome, 4 amount, 5
                ' auth code.
                Dim objRec As New cTransactionsTotals
                Dim s As String
                Dim i As Integer
                For i = 0 To (iFields - 1)
                    s = p(i)
                    If s IsNot Nothing Then
                        If s.Length > 0 Then
                            Select Case i
                                Case 0
                                    'textline type
                                    Continue For
                                Case 1
                                    'index
                                    Continue For
                                Case 2
                                    objRec.m_szTransactionNumber = cUtilities.StringValue(s)
                                Case 3
                                    objRec.m_szTransactionOutcome = cUtilities.StringValue(s)
                                Case 4
                                    objRec.m_dTransactionAmount = cUtilities.StringToDouble(s)
                                Case 5
                                    objRec.m_szAuthCode = cUtilities.StringValue(s)
                            End Select
                        End If
                    End If
                Next
                Dim iLines As Integer

                ' Appends the transaction as the new last element, in the order the records
                ' arrive.
                If m_arrTransTotals Is Nothing Then
                    iLines = 0
                Else
                    iLines = m_arrTransTotals.Length
                End If

                ReDim Preserve m_arrTransTotals(iLines)
                m_arrTransTotals(iLines) = objRec

        End Select


    End Sub

    ''' <summary>
    ''' Totals for one card scheme. These are plain public fields, so m_szCardScheme stays Nothing
    ''' when its field was empty.
    ''' </summary>
    Public Class cIssuerTotals
        Public m_szCardScheme As String
        Public m_dRefunds As Double
        Public m_dSales As Double
        Public m_dTotal As Double

        Public Sub New()

        End Sub

    End Class

    Public Class cTransactionsTotals
        Public m_szTransactionNumber As String
        Public m_szTransactionOutcome As String
        Public m_dTransactionAmount As Double
        Public m_szAuthCode As String

        Public Sub New()

        End Sub

    End Class

    ''' <summary>
    ''' One receipt line. The display kinds are held as plain Integers, so any number is accepted
    ''' without checking it against the enums named in the comments.
    ''' </summary>
    Public Class cReceiptLine
        Private m_szText As String
        Public m_lLineID As Long
        Public m_eBarCodeType As Integer    'EFTPOS_BARCODE_ENUM
        Public m_eContentType As Integer    ' EFTPOS_MESSAGECONTENT - used if m_eBarCodeType    = EFTPOS_BARCODE_NONE

        Public m_eGraphicType As Integer    'EFTPOS_MESSAGEGRAPHIC
        Public m_iSortID As Integer

        Public Sub New()

        End Sub

        Public Property TextLine As String
            Get
                If m_szText Is Nothing Then Return String.Empty
                Return m_szText
            End Get
            Set(value As String)
                m_szText = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the textline case of DecodeData, the text is at index 0 and the separator is
        ''' Chr(2). Values are converted with CLng/CInt, so an empty or non-numeric number field
        ''' raises a conversion exception instead of defaulting to 0. Fields past index 5 are
        ''' ignored.
        ''' </summary>
        Public Sub Decode(szData As String)
            Dim p() As String
            p = szData.Split(Chr(2))
            Dim iFields As Integer = p.Length
            For i = 0 To (iFields - 1)
                Select Case i
                    Case 0
                        m_szText = p(i)
                    Case 1
                        m_lLineID = CLng(p(i))
                    Case 2
                        m_eBarCodeType = CInt(p(i))
                    Case 3
                        m_eContentType = CInt(p(i))
                    Case 4
                        m_eGraphicType = CInt(p(i))
                    Case 5
                        m_iSortID = CInt(p(i))

                End Select
            Next
        End Sub
    End Class
End Class
