' Holds one printable line of a receipt or kitchen document as an array of column cells plus
' metadata: line and template type, quantity, values, condiment and refund flags, and linking
' keys. Builder methods (AddItem, AddRefundText, AddNoSaleLine, BlankLine and the cut lines)
' replace the whole column array and set the line type together, while AddCol appends one cell at
' a time. FileString writes the metadata as one record of ChrW(31)-separated fields led by "D",
' ends it with CRLF, and then appends each column's own record. DecodeFileString reads those
' header fields back by position, so any field added, removed or moved in one must be matched in
' the other.
<Serializable()> _
Partial Public Class cPrintDocLine
  ''' <summary>
  ''' Column cells in print order; stays Nothing until AddCol or a builder method allocates it.
  ''' </summary>
  Private m_Colls() As cPrinterCol
  Private m_LineType As eLineType
  Private m_bWrapText As Boolean

  Private m_eTemplateLineType As eTemplateLineType
  Private m_eKPLineType As cPrintDocLine.eKPLineType
  Private m_iPrintGroup As Integer
  Private m_iSeatNo As Integer

  ' Line Keys used to link saved pItems lines to Back Office Lines
  Private m_lLineKey As Long
  ' For items that were changed linkedline key holds the new lines linekey
  Private m_lLinkedLineKey As Long
  ''' <summary>
  ''' Written as field 32 and read back with the utility string-to-long conversion rather than CLng.
  ''' </summary>
  Private m_lMainPLUKey As Long

  Private m_bErrorCorrected As Boolean
  ''' <summary>
  ''' The three numeric item-data values and the string below are written as fields 6, 20, 27 and 28
  ''' and exposed read-only.
  ''' </summary>
  Private m_lItemData As Long = 0
  Private m_lItemData2 As Long = 0
  Private m_lItemData3 As Long = 0
  Private m_szItemDataString As String = String.Empty

  Private m_bCompedItem As Boolean = False

  Private m_bIsCondiment As Boolean = False
  Private m_bAdHocCondiment As Boolean = False
  Private m_bHasCondiments As Boolean = False
  Private m_bOnlyShowQtyGreaterThan1 As Boolean = False
  Private m_bOnlyShowCondQtyGreaterThan1 As Boolean = False

  ''' <summary>
  ''' Written as field 21 and read back with CDbl, so it round-trips under the same culture's number
  ''' format.
  ''' </summary>
  Private m_dPluWeight As Double

  Private m_eRefundType As EposDatabase.cTransItem.eRefundType
  Private m_iModifierNo As Integer
  ''' <summary>
  ''' Read-only outside the class; its only source here is field 10 of a decoded record.
  ''' </summary>
  Private m_lLineOffset As Long
  Private m_bNonConsolidateItem As Boolean

  ' Line values
  Private m_iQty As Integer = 0
  ''' <summary>
  ''' Line amount exposed as TotalValue; FormatVal receives amounts as a parameter and does not read
  ''' this field.
  ''' </summary>
  Private m_dValue As Double = 0

  Private m_dTotalValueExcludingComps As Double = 0

  Private m_dCompValue As Double = 0

  ' Financial Receipt condiment totaling
  Private m_bLastCondiment As Boolean

  ''' <summary>
  ''' True for the line kinds that carry an amount: item, change, media, tax, DRS, total, other
  ''' total and subtotal lines.
  ''' </summary>
  Private ReadOnly Property IsValueLine() As Boolean
    Get
      Select Case m_LineType
        Case eLineType.eItemLine, eLineType.eChangeLine, eLineType.eMediaLine, eLineType.eTaxItem, eLineType.eDRSItem, eLineType.eTotalLine, eLineType.eOtherTotalLine, eLineType.eSubTotalLine
          Return True
      End Select
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Grows the array by one slot per call, so columns keep the order they were added in. For
  ''' example, with three columns the length 3 becomes the new index, ReDim Preserve m_Colls(3)
  ''' gives four slots, and the new cell goes in slot 3.
  ''' </summary>
  Public Sub AddCol(ByVal objPrinterCol As cPrinterCol)
    Dim iIndex As Integer = 0

    ' The first call has no array to preserve, so it allocates a one-slot array at index 0.
    If m_Colls Is Nothing Then
      iIndex = 0
      ReDim m_Colls(iIndex)
    Else
      iIndex = m_Colls.Length
      ReDim Preserve m_Colls(iIndex)
    End If

    m_Colls(iIndex) = objPrinterCol
  End Sub

  Public ReadOnly Property FileString() As String
    Get
      Dim szOutput As String = String.Empty

      ' "D" marks a line-header record; DecodeFileString ignores this field and the column count
      ' at index 1.
      szOutput &= "D" & ChrW(31)

      '1
      szOutput &= m_Colls.Length & ChrW(31)
      '2
      szOutput &= CInt(m_LineType) & ChrW(31)
      '3
      szOutput &= CInt(m_eTemplateLineType) & ChrW(31)
      '4
      szOutput &= CInt(m_iPrintGroup) & ChrW(31)
      '5
      szOutput &= m_bErrorCorrected & ChrW(31)
      '6
      szOutput &= m_lItemData & ChrW(31)
      '7
      szOutput &= m_bCompedItem & ChrW(31)
      '8
      szOutput &= CInt(m_eRefundType) & ChrW(31)
      '9
      szOutput &= m_iModifierNo & ChrW(31)
      '10
      szOutput &= m_lLineOffset & ChrW(31)
      '11
      szOutput &= m_bNonConsolidateItem & ChrW(31)
      '12
      szOutput &= m_iQty & ChrW(31)
      '13
      szOutput &= m_dValue & ChrW(31)
      '14
      szOutput &= m_bLastCondiment & ChrW(31)
      '15
      szOutput &= ChrW(31)
      '16
      szOutput &= m_bOnlyShowQtyGreaterThan1 & ChrW(31)
      '17
      szOutput &= m_bHasCondiments & ChrW(31)
      '18
      szOutput &= m_bIsCondiment & ChrW(31)
      '19
      szOutput &= m_bOnlyShowCondQtyGreaterThan1 & ChrW(31)

      '20
      szOutput &= m_lItemData2 & ChrW(31)
      '21
      szOutput &= m_dPluWeight & ChrW(31)
      '22
      szOutput &= m_iSeatNo & ChrW(31)
      '23
      szOutput &= m_bAdHocCondiment & ChrW(31)
      '24
      szOutput &= CInt(m_eKPLineType) & ChrW(31)
      '25
      szOutput &= m_lLineKey & ChrW(31)
      '26
      szOutput &= m_lLinkedLineKey & ChrW(31)
      '27
      szOutput &= m_lItemData3 & ChrW(31)
      '28
      szOutput &= m_szItemDataString & ChrW(31)
      '29
      szOutput &= m_dCompValue & ChrW(31)
      '30
      szOutput &= m_dTotalValueExcludingComps & ChrW(31)
      '31
      szOutput &= m_bWrapText & ChrW(31)
      '32
      szOutput &= m_lMainPLUKey & ChrW(31)


      ' CRLF ends the header record, so the column records that follow start on new lines.
      szOutput &= vbCrLf

      ' Slots left as Nothing produce no column record.
      For Each objPrinterCol As cPrinterCol In m_Colls
        If objPrinterCol IsNot Nothing Then
          szOutput &= objPrinterCol.FileString
        End If
      Next

      Return szOutput
    End Get
  End Property

  ''' <summary>
  ''' Expects the header record already split on ChrW(31), so arrData(i) is the i-th field
  ''' FileString wrote, with index 0 being "D". Each field is parsed in its own Try, so unparsable
  ''' text resets only that field to its default. A shorter array leaves the fields it lacks
  ''' unchanged, and extra entries are ignored.
  ''' </summary>
  Public Sub DecodeFileString(ByVal arrData() As String)
    If arrData Is Nothing = False Then
      Dim iIndex As Integer

      For iIndex = 0 To arrData.Length - 1
        Select Case iIndex
          ' Marker and column count are not stored by this method.
          Case 0, 1
          '1
          Case 2
            Try
              ' CInt then CType accepts any integer, even one with no named enum member; only
              ' non-numeric text falls back to eDefault.
              m_LineType = CType(CInt(arrData(iIndex)), eLineType)
            Catch exLT As Exception
              m_LineType = eLineType.eDefault
            End Try
                    '2
          Case 3
            Try
              m_eTemplateLineType = CType(CInt(arrData(iIndex)), eTemplateLineType)
            Catch exTLT As Exception
              m_eTemplateLineType = eTemplateLineType.eNone
            End Try
                    '3
          Case 4
            Try
              m_iPrintGroup = CInt(arrData(iIndex))
            Catch exTLT As Exception
              m_iPrintGroup = 0
            End Try
                    '4
          Case 5
            Try
              ' Booleans were written by string concatenation as "True" or "False", which CBool
              ' reads back.
              m_bErrorCorrected = CBool(arrData(iIndex))
            Catch exTLT As Exception
              m_bErrorCorrected = False
            End Try
                    '5
          Case 6
            Try
              m_lItemData = CLng(arrData(iIndex))
            Catch exTLT As Exception
              m_lItemData = 0
            End Try
                    '6
          Case 7
            Try
              m_bCompedItem = CBool(arrData(iIndex))
            Catch exTLT As Exception
              m_bCompedItem = False
            End Try
                    '7
          Case 8
            Try
              m_eRefundType = CType(CInt(arrData(iIndex)), EposDatabase.cTransItem.eRefundType)
            Catch exTLT As Exception
              m_eRefundType = EposDatabase.cTransItem.eRefundType.enumNone
            End Try
                    '8
          Case 9
            Try
              m_iModifierNo = CInt(arrData(iIndex))
            Catch exTLT As Exception
              m_iModifierNo = 0
            End Try
                    '9
          Case 10
            Try
              m_lLineOffset = CLng(arrData(iIndex))
            Catch exTLT As Exception
              m_lLineOffset = 0
            End Try
                    '10
          Case 11
            Try
              m_bNonConsolidateItem = CBool(arrData(iIndex))
            Catch exTLT As Exception
              m_bNonConsolidateItem = False
            End Try
                    '11
          Case 12
            Try
              m_iQty = CInt(arrData(iIndex))
            Catch exTLT As Exception
              m_iQty = 0
            End Try
                    '12
          Case 13
            Try
              m_dValue = CDbl(arrData(iIndex))
            Catch exTLT As Exception
              m_dValue = 0
            End Try
                    '13
          Case 14
            Try
              m_bLastCondiment = CBool(arrData(iIndex))
            Catch exTLT As Exception
              ' Unlike the other flags, unreadable text here defaults to True, so the line is
              ' treated as the last condiment.
              m_bLastCondiment = True
            End Try

                    '15
          Case 16
            Try
              m_bOnlyShowQtyGreaterThan1 = CBool(arrData(iIndex))
            Catch exTLT As Exception
              m_bOnlyShowQtyGreaterThan1 = False
            End Try
                    '16
          Case 17
            Try
              m_bHasCondiments = CBool(arrData(iIndex))
            Catch exTLT As Exception
              m_bHasCondiments = False
            End Try
                    '17
          Case 18
            Try
              m_bIsCondiment = CBool(arrData(iIndex))
            Catch exTLT As Exception
              m_bIsCondiment = False
            End Try
                    '18
          Case 19
            Try
              m_bOnlyShowCondQtyGreaterThan1 = CBool(arrData(iIndex))
            Catch exTLT As Exception
              m_bOnlyShowCondQtyGreaterThan1 = False
            End Try
                    '19
          Case 20
            Try
              m_lItemData2 = CLng(arrData(iIndex))
            Catch exTLT As Exception
              m_lItemData2 = 0
            End Try
                    '20
          Case 21
            Try
              m_dPluWeight = CDbl(arrData(iIndex))
            Catch exTLT As Exception
              m_dPluWeight = 0
            End Try
                    '21
          Case 22
            Try
              m_iSeatNo = CInt(arrData(iIndex))
            Catch exTLT As Exception
              m_iSeatNo = 0
            End Try

                    '22
          Case 23
            Try
              m_bAdHocCondiment = CBool(arrData(iIndex))
            Catch exX As Exception
              m_bAdHocCondiment = False
            End Try

                    '23
          Case 24
            Try
              m_eKPLineType = CType(CInt(arrData(iIndex)), eKPLineType)
            Catch exTLT As Exception
              m_eKPLineType = eKPLineType.eNone
            End Try
                    '24
          Case 25
            ' Line keys use the utility conversion without a Try, so any failure handling is left
            ' to that utility.
            m_lLineKey = EposDatabase.cUtilities.StringToLong(arrData(iIndex))
          Case 26
            m_lLinkedLineKey = EposDatabase.cUtilities.StringToLong(arrData(iIndex))

          Case 27
            Try
              m_lItemData3 = CLng(arrData(iIndex))
            Catch
              m_lItemData3 = 0
            End Try
                    '27
          Case 28
            Try
              m_szItemDataString = arrData(iIndex)
            Catch
              m_szItemDataString = String.Empty
            End Try
                    '28
          Case 29
            Try
              m_dCompValue = CDbl(arrData(iIndex))
            Catch
              m_dCompValue = 0
            End Try
                    '29
          Case 30
            Try
              m_dTotalValueExcludingComps = CDbl(arrData(iIndex))
            Catch
              m_dTotalValueExcludingComps = 0
            End Try
                    '30
          Case 31
            Try
              m_bWrapText = EposDatabase.cUtilities.StringToBool(arrData(iIndex))
            Catch
              m_bWrapText = False
            End Try
                    '31
          Case 32
            m_lMainPLUKey = EposDatabase.cUtilities.StringToLong(arrData(iIndex))
          ' Index 33 and anything beyond belongs to derived record layouts and is not read here.
          Case 33
            ' Extra data items for child classes to use

          Case Else
            'Skip all other values as they are the parent classes values
        End Select
      Next
    End If
  End Sub

  Public Property TotalValue() As Double
    Get
      ' Same value that FileString writes as field 13.
      Return m_dValue
    End Get
    Set(ByVal value As Double)
      m_dValue = value
    End Set
  End Property

  Public Property TotalValueExcludingComps() As Double
    Get
      Return m_dTotalValueExcludingComps
    End Get
    Set(ByVal value As Double)
      m_dTotalValueExcludingComps = value
    End Set
  End Property

  Public Property CompValue() As Double
    Get
      Return m_dCompValue
    End Get
    Set(ByVal value As Double)
      m_dCompValue = value
    End Set
  End Property

  Public Property Qty() As Integer
    Get
      Return m_iQty
    End Get
    Set(ByVal value As Integer)
      m_iQty = value
    End Set
  End Property

  Public Property PluWeight() As Double
    Get
      Return m_dPluWeight
    End Get
    Set(ByVal value As Double)
      m_dPluWeight = value
    End Set
  End Property

  Public Property SeatNo() As Integer
    Get
      Return m_iSeatNo
    End Get
    Set(ByVal value As Integer)
      m_iSeatNo = value
    End Set
  End Property

  Public Property LastCondiment() As Boolean
    Get
      Return m_bLastCondiment
    End Get
    Set(ByVal value As Boolean)
      m_bLastCondiment = value
    End Set
  End Property

  ''' <summary>
  ''' Read-only; its value comes from field 11 of a decoded record.
  ''' </summary>
  Public ReadOnly Property NonConsolidateItem() As Boolean
    Get
      Return m_bNonConsolidateItem
    End Get
  End Property

  Public ReadOnly Property ModifierNo() As Integer
    Get
      Return m_iModifierNo
    End Get
  End Property

  ''' <summary>
  ''' Compared against enumNone by Refunded.
  ''' </summary>
  Public ReadOnly Property RefundType() As EposDatabase.cTransItem.eRefundType
    Get
      Return m_eRefundType

    End Get
  End Property

  Public ReadOnly Property CompedLine() As Boolean
    Get
      Return m_bCompedItem

    End Get
  End Property

  Public Property IsCondiment() As Boolean
    Get
      Return m_bIsCondiment
    End Get
    Set(ByVal value As Boolean)
      m_bIsCondiment = value
    End Set
  End Property

  Public ReadOnly Property AdHocCondiment() As Boolean
    Get
      Return m_bAdHocCondiment
    End Get
  End Property

  Public Property KPLineType() As cPrintDocLine.eKPLineType
    Get
      Return m_eKPLineType
    End Get
    Set(ByVal value As cPrintDocLine.eKPLineType)
      m_eKPLineType = value
    End Set
  End Property

  Public ReadOnly Property OnlyShowQtyGreaterThan1() As Boolean
    Get
      Return m_bOnlyShowQtyGreaterThan1
    End Get
  End Property

  Public ReadOnly Property OnlyShowCondQtyGreaterThan1() As Boolean
    Get
      Return m_bOnlyShowCondQtyGreaterThan1
    End Get
  End Property

  Public ReadOnly Property HasCondiments() As Boolean
    Get
      Return m_bHasCondiments
    End Get
  End Property

  Public ReadOnly Property LineOffset() As Long
    Get
      Return m_lLineOffset
    End Get
  End Property

  Public ReadOnly Property ItemData() As Long
    Get
      Return m_lItemData
    End Get
  End Property

  Public ReadOnly Property ItemData2() As Long
    Get
      Return m_lItemData2
    End Get
  End Property

  Public ReadOnly Property ItemData3() As Long
    Get
      Return m_lItemData3
    End Get
  End Property

  ''' <summary>
  ''' Returns an empty string instead of Nothing, so callers can use the result without a null
  ''' check.
  ''' </summary>
  Public ReadOnly Property ItemDataString() As String
    Get
      If m_szItemDataString Is Nothing Then
        Return String.Empty
      Else
        Return m_szItemDataString
      End If
    End Get
  End Property

  ''' <summary>
  ''' Sets up a line with a single empty left-justified cell, so FileString still writes a column
  ''' count of one and one column record.
  ''' </summary>
  Public Sub BlankLine()
    ReDim m_Colls(0)
    m_Colls(0) = New cPrinterCol(String.Empty, False, enumJustify.eLeft, False, False, False, False, False, False)
    m_LineType = eLineType.eBlankLine
    m_eTemplateLineType = eTemplateLineType.eNone
  End Sub

  ''' <summary>
  ''' Same single empty cell as BlankLine; only the line type differs, telling the printer to make a
  ''' partial cut.
  ''' </summary>
  Public Sub PartialCutLine()
    ReDim m_Colls(0)
    m_Colls(0) = New cPrinterCol(String.Empty, False, enumJustify.eLeft, False, False, False, False, False, False)
    m_LineType = eLineType.ePartialCutterLine
    m_eTemplateLineType = eTemplateLineType.eNone
  End Sub

  ''' <summary>
  ''' Same shape as PartialCutLine but marks a full cut.
  ''' </summary>
  Public Sub TotalCutLine()
    ReDim m_Colls(0)
    m_Colls(0) = New cPrinterCol(String.Empty, False, enumJustify.eLeft, False, False, False, False, False, False)
    m_LineType = eLineType.eTotalCutterLine
    m_eTemplateLineType = eTemplateLineType.eNone
  End Sub

  Public ReadOnly Property ErrorCorrected() As Boolean
    Get
      Return m_bErrorCorrected
    End Get
  End Property

  ''' <summary>
  ''' True for every refund type except enumNone.
  ''' </summary>
  Public ReadOnly Property Refunded() As Boolean
    Get
      If m_eRefundType = EposDatabase.cTransItem.eRefundType.enumNone Then
        Return False
      Else
        Return True
      End If
    End Get
  End Property

  Public ReadOnly Property PrintGroup() As Integer
    Get
      Return m_iPrintGroup
    End Get
  End Property

  Public ReadOnly Property LineType() As eLineType
    Get
      Return m_LineType
    End Get
  End Property

  ''' <summary>
  ''' Joins the column texts with "|" and skips Nothing slots. A separator is added only once some
  ''' text has gathered, so leading empty cells leave no pipe. For example, cells "", "Burger" and
  ''' "3.50" give "Burger|3.50", while "Burger", "" gives "Burger|".
  ''' </summary>
  Public ReadOnly Property LineString() As String
    Get
      Dim szReturn As String = String.Empty

      If m_Colls Is Nothing = False Then
        For Each objCol As cPrinterCol In m_Colls
          If objCol Is Nothing = False Then
            If szReturn.Length > 0 Then
              szReturn &= "|"
            End If
            szReturn &= objCol.szText
          End If
        Next
      End If

      Return szReturn
    End Get
  End Property

  ''' <summary>
  ''' Counts both ordinary item lines and kitchen item lines as item lines.
  ''' </summary>
  Public ReadOnly Property IsKPItemLine() As Boolean
    Get
      Select Case m_LineType
        Case eLineType.eItemLine, eLineType.eKPItemLine
          Return True
      End Select

      Return False
    End Get
  End Property

  Public ReadOnly Property TemplateLineType() As eTemplateLineType
    Get
      Return m_eTemplateLineType
    End Get
  End Property

  ''' <summary>
  ''' Formats with two decimals after turning underscores in the symbol into spaces. Format would
  ''' place the minus sign after the symbol, so a negative amount with a symbol is formatted again
  ''' as a positive number behind a leading "-". For example, "$" and -2.5 give "-$2.50" instead of
  ''' "$-2.50". With no symbol, Format's own "-2.50" is kept.
  ''' </summary>
  Public Function FormatVal(ByVal szCurrencySymbol As String, ByVal dValue As Double) As String
    If szCurrencySymbol Is Nothing Then
      szCurrencySymbol = String.Empty
    End If

    szCurrencySymbol = szCurrencySymbol.Replace("_", " ")

    Dim szVal As String = szCurrencySymbol & Format(dValue, "#0.00")
    If szCurrencySymbol.Length > 0 AndAlso dValue < 0 Then
      dValue *= -1
      szVal = "-" & szCurrencySymbol & Format(dValue, "#0.00")
    End If
    Return szVal
  End Function

  Public Function FormatVal(ByVal szCurrencySymbol As String, ByVal dValue As Double, ByVal iDP As Integer) As String
    If szCurrencySymbol Is Nothing Then
      szCurrencySymbol = String.Empty
    End If

    szCurrencySymbol = szCurrencySymbol.Replace("_", " ")

    Dim szDP As String = String.Empty
    ' Pads an empty string to iDP zeros, so iDP = 3 builds "#0.000"; a negative iDP makes PadLeft
    ' throw.
    szDP = szDP.PadLeft(iDP, "0"c)
    Dim szFormat As String = "#0." & szDP

    Dim szVal As String = szCurrencySymbol & Format(dValue, szFormat)
    ' Same sign rule as the two-decimal overload: with a symbol, the minus sign is moved in front
    ' of it.
    If szCurrencySymbol.Length > 0 AndAlso dValue < 0 Then
      dValue *= -1
      szVal = "-" & szCurrencySymbol & Format(dValue, szFormat)
    End If
    Return szVal
  End Function

  ''' <summary>
  ''' Replaces any existing columns with three cells: quantity on the left, description, and value
  ''' on the right. The layout is the same as the refund and no-sale lines, so their columns line up
  ''' on the printout.
  ''' </summary>
  Public Sub AddItem(ByVal szCurrencySymbol As String, ByVal dQty As Double, _
                     ByVal szDesc As String, ByVal dValue As Double, _
                     Optional ByVal bBold As Boolean = False, Optional ByVal bDBLHeight As Boolean = False, Optional ByVal bShowQty As Boolean = True, _
                     Optional ByVal bShowValue As Boolean = True, Optional ByVal szSecondaryDesc As String = "")

    ReDim m_Colls(2)
    Dim szQty As String = String.Empty
    Dim szVal As String = String.Empty

    szCurrencySymbol = szCurrencySymbol.Replace("_", " ")

    ' A zero quantity prints as blank; other quantities use CStr, so 2 gives "2" and 1.5 gives
    ' "1.5".
    If dQty <> 0 Then
      szQty = CStr(dQty)
    End If

    If bShowQty = False Then
      szQty = String.Empty
    End If
    If bShowValue Then
      szVal = FormatVal(szCurrencySymbol, dValue)
    End If

    m_Colls(0) = New cPrinterCol(szQty, bBold, enumJustify.eLeft, False, bDBLHeight, False, False, False, False)
    m_Colls(1) = New cPrinterCol(szDesc, bBold, enumJustify.eLeft, False, bDBLHeight, False, False, True, False)
    m_Colls(2) = New cPrinterCol(szVal, bBold, enumJustify.eRight, False, bDBLHeight, False, False, False, False)

    ' The secondary description is kept as item data and travels in field 28 of FileString.
    m_szItemDataString = szSecondaryDesc

    ' Builders set the line type and template type together so the line prints in the items
    ' section.
    m_LineType = eLineType.eItemLine
    m_eTemplateLineType = eTemplateLineType.eItems
  End Sub

  ''' <summary>
  ''' Keeps the three-cell item layout with empty quantity and value cells, so the text sits in the
  ''' description column.
  ''' </summary>
  Public Sub AddRefundText(ByVal szDesc As String)

    ReDim m_Colls(2)

    m_Colls(0) = New cPrinterCol(String.Empty, False, enumJustify.eLeft, False, False, False, False, False, False)
    m_Colls(1) = New cPrinterCol(szDesc, False, enumJustify.eLeft, False, False, False, False, True, False)
    m_Colls(2) = New cPrinterCol(String.Empty, False, enumJustify.eRight, False, False, False, False, False, False)

    m_LineType = eLineType.eItemLine
    m_eTemplateLineType = eTemplateLineType.eItems
  End Sub

  Public Sub AddNoSaleLine()
    ReDim m_Colls(2)
    m_Colls(0) = New cPrinterCol(String.Empty, False, enumJustify.eLeft, False, False, False, False, False, False)
    ' The "NO SALE" text comes from cUsrTxt.Txt and is wrapped in asterisks; the constructor flags
    ' differ from plain item text only in the fourth and fifth arguments.
    m_Colls(1) = New cPrinterCol("** " & EposDatabase.cUsrTxt.Txt("NO SALE") & " **", False, enumJustify.eLeft, True, True, False, False, True, False)
    m_Colls(2) = New cPrinterCol(String.Empty, False, enumJustify.eRight, False, False, False, False, False, False)

    m_LineType = eLineType.eItemLine
    m_eTemplateLineType = eTemplateLineType.eItems
  End Sub


End Class
