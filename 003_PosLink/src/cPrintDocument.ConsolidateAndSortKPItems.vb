' Reworks the print lines held in m_CollLines before a kitchen ticket or receipt is laid out.
' ConsolidateItems passes kitchen item lines through cPluConsolidator and rebuilds the collection
' with the merged items and their condiments. SortKPItems then regroups the item lines by seat and
' print group. It inserts headings and blank separators, and OutPutCorrectionRefund adds refund
' and correction markers. PopulateMembers copies header and total values into member strings and
' sorts lines into per-section lists. GetColMatch reads those lists by offset to fill a
' receipt-design field, so PopulateMembers must run before it.
Imports EposDatabase
Imports PosLink.cPrintDocLine

Partial Public Class cPrintDocument

#Region " Private Data "


#End Region ' Private Data

  ''' <summary>
  ''' Does nothing unless WantKPConsolidate is set. Non-item lines keep their relative order and go
  ''' first. The kitchen item lines are not kept; they are replaced by new lines built from the
  ''' consolidator's merged records, so they come after every non-item line.
  ''' </summary>
  Public Sub ConsolidateItems(ByVal szCurrSymBol As String, ByVal bCondimentsAddQty As Boolean, ByVal bConsolidateCondiments As Boolean)
    Dim objPrintLine As cPrintDocLine
    Dim arrItems As System.Collections.ArrayList
    Dim objCons As EposDatabase.cPluConsolidator
    Dim i As Integer
    Dim arrTempLines As System.Collections.ArrayList
    Dim objPlu As EposDatabase.cPluConsolidator.cPluRec
    Dim objGuiRec As EposDatabase.cPluConsolidator.cPluConsolidatedRec

    If Me.WantKPConsolidate = True Then
      arrTempLines = New System.Collections.ArrayList
      ' The consolidator is built with the seat-ordering and category flags of this document plus
      ' the two condiment options from the caller.
      objCons = New EposDatabase.cPluConsolidator(True, Me.KpSeatsInSeatingNumberOrder, Me.WantKPCats, bCondimentsAddQty, bConsolidateCondiments, True)
      For Each objPrintLine In m_CollLines
        If objPrintLine.IsKPItemLine = True Then
          ' Each item line passes its offset, quantity, description (column 1), value figures, and
          ' the formatting flags of column 0 to the consolidator, which does the merging.
          objCons.ProcessItem(objPrintLine.LineOffset, objPrintLine.Qty, objPrintLine.ColInfo(1).szText, objPrintLine.ModifierNo,
                              objPrintLine.IsCondiment, objPrintLine.HasCondiments, objPrintLine.RefundType, objPrintLine.ErrorCorrected, objPrintLine.CompedLine, objPrintLine.PrintGroup, objPrintLine.TotalValue,
                              objPrintLine.ColInfo(0).bDoubleHeight, objPrintLine.ColInfo(0).bDoubleWidth, objPrintLine.ColInfo(0).bBold, objPrintLine.ColInfo(0).bRed, objPrintLine.OnlyShowQtyGreaterThan1, objPrintLine.OnlyShowCondQtyGreaterThan1,
                              objPrintLine.PluWeight, objPrintLine.SeatNo, objPrintLine.AdHocCondiment, objPrintLine.CompValue, objPrintLine.TotalValueExcludingComps)
        Else
          arrTempLines.Add(objPrintLine)
        End If
      Next
      ' Items is read only after CompleteItemBasket, so the consolidator has seen every item line
      ' before its result is used.
      objCons.CompleteItemBasket()
      arrItems = objCons.Items

      ' When Items is Nothing, no item lines are added back, and the rebuilt document holds only
      ' the non-item lines.
      If Not arrItems Is Nothing Then
        For Each objGuiRec In arrItems
          objPlu = objGuiRec.MainPlu

          ' The main line gets the inverse of this flag, so it is True only when the group has no
          ' condiments. For example, with two condiments the main line gets False, the first
          ' condiment False and the second True; with none, the main line gets True.
          Dim bLastCondimentGrp = False

          If objGuiRec.CondimentPlus.Count > 0 Then
            bLastCondimentGrp = True
          End If

          ' A record without a MainPlu still emits its condiment lines below.
          If Not objPlu Is Nothing Then
            objPrintLine = New cPrintDocLine
            ' The main line takes the group's merged Quantity, Value and comp figures rather than
            ' the single PLU's own.
            objPrintLine.AddKPItem(szCurrSymBol, objPlu.Description, objGuiRec.Quantity, objGuiRec.Value, objPlu.IsCondiment, objPlu.PrinterGroup, objPlu.PluNo,
                                   objPlu.ErrorCorrected, objPlu.CompedItem, objPlu.RefundType, objPlu.ModifierNo, objPlu.HasCondiments,
                                   objPlu.DoubleHeight, objPlu.DoubleWidth, objPlu.Red, objPlu.OnlyShowQtyGreater1, objPlu.Bold, objPlu.OnlyShowCondQtyGreater1, Not bLastCondimentGrp, objGuiRec.PluWeight, objPlu.SeatNo, objPlu.AdHocCondiment,
                                   objGuiRec.CompValue, objGuiRec.TotalValueExcludingComps)
            arrTempLines.Add(objPrintLine)
          End If

          ' One-based position counter; the condiment whose position equals CondimentPlus.Count is
          ' the last one and gets the True flag.
          Dim iLast As Integer = 1

          For Each objPlu In objGuiRec.CondimentPlus
            If iLast = objGuiRec.CondimentPlus.Count Then
              bLastCondimentGrp = True
            Else
              bLastCondimentGrp = False
            End If
            objPrintLine = New cPrintDocLine
            ' Each condiment line uses its own quantity, value and TotalValueIgnoreComps, not the
            ' group totals.
            objPrintLine.AddKPItem(szCurrSymBol, objPlu.Description, objPlu.Quantity, objPlu.Value, objPlu.IsCondiment, objPlu.PrinterGroup, objPlu.PluNo,
                                   objPlu.ErrorCorrected, objPlu.CompedItem, objPlu.RefundType, objPlu.ModifierNo, objPlu.HasCondiments,
                                   objPlu.DoubleHeight, objPlu.DoubleWidth, objPlu.Red, objPlu.OnlyShowQtyGreater1, objPlu.Bold, objPlu.OnlyShowCondQtyGreater1, bLastCondimentGrp, objPlu.PluWeight, objPlu.SeatNo, objPlu.AdHocCondiment,
                                   objPlu.CompValue, objPlu.TotalValueIgnoreComps)
            arrTempLines.Add(objPrintLine)
            iLast += 1
          Next
        Next
      End If

      ' The collection is emptied and refilled from the temporary list in order through
      ' AddPrintDocLine, rather than being swapped for the list.
      m_CollLines.Clear()


      For i = 0 To arrTempLines.Count - 1
        AddPrintDocLine(arrTempLines(i))
      Next

    End If

  End Sub


  ''' <summary>
  ''' Rebuilds m_CollLines as non-item lines first, then item lines seat by seat. With WantKPCats,
  ''' each seat lists lines whose print group is not a key of objcollGroups under an unknown-group
  ''' heading. Each group in objcollGroups then follows in collection order under its own heading.
  ''' Without WantKPCats, item lines keep their original order inside each seat. Every item line is
  ''' followed by its refund or correction markers.
  ''' </summary>
  Public Sub SortKPItems(ByVal objcollSeats As cCollection, ByVal objcollGroups As Collection)
    Dim arrTempLines As New ArrayList
    Dim objPrintLine As cPrintDocLine
    Dim objGroup As EposDatabase.cPrintGroupRec
    Dim bFirst As Boolean = True
    Dim objNewLine As cPrintDocLine
    Dim SortedBySeat As Boolean = Me.KpSeatsInSeatingNumberOrder
    Dim collSeats As ArrayList = Nothing
    Dim bIsSeatLine As Boolean = False
    Dim objSeat As EposDatabase.cSeatInfo

    ' Seat ordering is turned off when no seats are supplied or the collection is empty, even if
    ' KpSeatsInSeatingNumberOrder is set.
    If objcollSeats Is Nothing Then
      SortedBySeat = False
    ElseIf objcollSeats.Count = 0 Then
      SortedBySeat = False
    End If

    If SortedBySeat = True Then
      Dim bNeedsSeat As Boolean = False

      If collSeats Is Nothing Then collSeats = New ArrayList

      ' Looks only for an item line with seat 0; one such line is enough to add the catch-all
      ' seat.
      For Each objPrintLine In m_CollLines
        If objPrintLine.IsKPItemLine = True Then
          If objPrintLine.SeatNo = 0 Then
            bNeedsSeat = True
            Exit For
          End If
        End If
      Next

      If bNeedsSeat = True Then
        ' Seat 0 goes first in the list, so unseated items print before every real seat.
        objSeat = New EposDatabase.cSeatInfo(0) ' catch all for those with no seat number.
        collSeats.Add(objSeat)
      End If

      For Each objSeat In objcollSeats.Items
        collSeats.Add(objSeat)
      Next

    End If

    ' Without seat ordering, the count stays 1. The seat loop then runs once with objSeat Nothing,
    ' which matches every line.
    Dim iSeats As Integer = 1

    If collSeats Is Nothing = False Then
      iSeats = collSeats.Count
    End If

    Dim bSeatInDoc As Boolean = False
    Dim lSeatQty As Integer = 0
    ' Counts item lines output across all seats. Blank separators go before headings only once at
    ' least one item has been written. For example, seat 1 gets its seat and group headings with
    ' no blank line before them, while seat 2 gets a blank before each heading.
    Dim lLineQty As Integer = 0




    If Me.WantKPCats = True Then

      'NON KP ITEMS FIRST
      For Each objPrintLine In m_CollLines
        If objPrintLine.IsKPItemLine = False Then
          arrTempLines.Add(objPrintLine)
        End If
      Next

      ' lSeatQty and bFirst reset per seat. A seat heading is written only when that seat's first
      ' item is found, so seats with no items get no heading.
      For lSeatNo As Integer = 1 To iSeats
        lSeatQty = 0
        bFirst = True

        If Not collSeats Is Nothing Then
          ' The list is zero-based while the loop counter starts at 1.
          objSeat = collSeats(lSeatNo - 1)
        Else
          objSeat = Nothing
        End If

        For Each objPrintLine In m_CollLines


          If Not objSeat Is Nothing Then
            If objPrintLine.SeatNo = objSeat.SeatNo Then
              bSeatInDoc = True
            Else
              bSeatInDoc = False
            End If
          Else
            bSeatInDoc = True
          End If

          If bSeatInDoc = True Then
            If objPrintLine.IsKPItemLine = True Then
              ' objcollGroups is keyed by the print group number as a string; any group number not
              ' present as a key falls under the unknown-group heading.
              If objcollGroups.Contains(objPrintLine.PrintGroup.ToString) = False Then

                ' lSeatQty is shared by the unknown-group pass and the group passes, so the seat
                ' heading appears once, before whichever line of the seat comes first.
                If lSeatQty = 0 Then
                  ' seat heading
                  If Not objSeat Is Nothing Then
                    If lLineQty > 0 Then
                      objNewLine = New cPrintDocLine
                      objNewLine.BlankLine()
                      arrTempLines.Add(objNewLine)
                    End If

                    objNewLine = New cPrintDocLine
                    objNewLine.AddKPCategoryLine(objSeat.SeatNo, objSeat.SeatName, cPrintDocLine.enumJustify.eLeft, True, True, True, False, False, eTemplateLineType.eItems)
                    arrTempLines.Add(objNewLine)
                  End If
                End If

                lSeatQty = lSeatQty + 1

                If bFirst = True Then
                  If lLineQty > 0 Then
                    objNewLine = New cPrintDocLine
                    objNewLine.BlankLine()
                    arrTempLines.Add(objNewLine)
                  End If

                  objNewLine = New cPrintDocLine
                  ' The unknown-group heading uses group number 0 and is written at most once per
                  ' seat, guarded by bFirst.
                  objNewLine.AddKPCategoryLine(0, "-- Unknown Group --", cPrintDocLine.enumJustify.eLeft, True, False, True, False, False, eTemplateLineType.eItems)
                  arrTempLines.Add(objNewLine)
                  bFirst = False
                End If

                arrTempLines.Add(objPrintLine)
                OutPutCorrectionRefund(objPrintLine, arrTempLines)
                lLineQty = lLineQty + 1
              End If
            End If
          End If
        Next

        ' Every group rescans all lines for the current seat, so output follows the order of
        ' objcollGroups, not the order in which the lines were entered.
        For Each objGroup In objcollGroups
          ' bFirst is reset per group so each group with at least one matching line gets exactly
          ' one heading.
          bFirst = True

          For Each objPrintLine In m_CollLines

            If Not objSeat Is Nothing Then
              If objPrintLine.SeatNo = objSeat.SeatNo Then
                bSeatInDoc = True
              Else
                bSeatInDoc = False
              End If
            Else
              bSeatInDoc = True
            End If

            If bSeatInDoc = True Then
              If objPrintLine.IsKPItemLine = True Then
                ' Here the match is by numeric group number against m_lPrintGroupNo, not by key
                ' lookup.
                If objPrintLine.PrintGroup = objGroup.m_lPrintGroupNo Then

                  If lSeatQty = 0 Then
                    ' seat heading
                    If Not objSeat Is Nothing Then
                      If lLineQty > 0 Then
                        objNewLine = New cPrintDocLine
                        objNewLine.BlankLine()
                        arrTempLines.Add(objNewLine)
                      End If

                      objNewLine = New cPrintDocLine
                      objNewLine.AddKPCategoryLine(objSeat.SeatNo, objSeat.SeatName, cPrintDocLine.enumJustify.eLeft, True, True, True, False, False, eTemplateLineType.eItems)
                      arrTempLines.Add(objNewLine)
                    End If
                  End If

                  lSeatQty = lSeatQty + 1

                  If bFirst = True Then
                    If lLineQty > 0 Then
                      objNewLine = New cPrintDocLine
                      objNewLine.BlankLine()
                      arrTempLines.Add(objNewLine)
                    End If

                    objNewLine = New cPrintDocLine
                    ' The heading takes its width, height, bold and red styling from the print
                    ' group record.
                    objNewLine.AddKPCategoryLine(objGroup.m_lPrintGroupNo, objGroup.Description, cPrintDocLine.enumJustify.eLeft, objGroup.m_bPrintDblWidth,
                                                   objGroup.m_bPrintDblHeight, objGroup.m_bPrintBold, objGroup.m_bPrintRed, False, eTemplateLineType.eItems)

                    arrTempLines.Add(objNewLine)
                    bFirst = False
                  End If

                  arrTempLines.Add(objPrintLine)
                  OutPutCorrectionRefund(objPrintLine, arrTempLines)
                  lLineQty = lLineQty + 1
                End If
              End If
            End If
          Next
        Next

      Next


    Else

      ' Without categories, only seat headings are added; item lines keep their original order
      ' within each seat.
      For Each objPrintLine In m_CollLines
        If objPrintLine.IsKPItemLine = False Then
          arrTempLines.Add(objPrintLine)
        End If
      Next

      For lSeatNo As Integer = 1 To iSeats
        lSeatQty = 0

        If Not collSeats Is Nothing Then
          objSeat = collSeats(lSeatNo - 1)
        Else
          objSeat = Nothing
        End If

        For Each objPrintLine In m_CollLines


          If Not objSeat Is Nothing Then
            If objPrintLine.SeatNo = objSeat.SeatNo Then
              bSeatInDoc = True
            Else
              bSeatInDoc = False
            End If
          Else
            bSeatInDoc = True
          End If

          If bSeatInDoc = True Then
            If objPrintLine.IsKPItemLine = True Then

              If lSeatQty = 0 Then
                ' seat heading
                If Not objSeat Is Nothing Then
                  If lLineQty > 0 Then
                    objNewLine = New cPrintDocLine
                    objNewLine.BlankLine()
                    arrTempLines.Add(objNewLine)
                  End If

                  objNewLine = New cPrintDocLine
                  objNewLine.AddKPCategoryLine(objSeat.SeatNo, objSeat.SeatName, cPrintDocLine.enumJustify.eLeft, True, True, True, False, False, eTemplateLineType.eItems)
                  arrTempLines.Add(objNewLine)
                End If
              End If

              lSeatQty = lSeatQty + 1

              arrTempLines.Add(objPrintLine)

              OutPutCorrectionRefund(objPrintLine, arrTempLines)
              lLineQty = lLineQty + 1
            End If
          End If
        Next
      Next
    End If


    ' The old list is emptied before the field is pointed at the new list. Any other reference to
    ' the old list therefore sees it empty.
    m_CollLines.Clear()


    m_CollLines = arrTempLines

  End Sub


  ''' <summary>
  ''' Applies to the item line already added to CollSortedLines, so the markers are appended
  ''' straight after it. Refund and correction are checked separately. A line with both gets the
  ''' refund marker first, then the corrected marker.
  ''' </summary>
  Private Sub OutPutCorrectionRefund(ByRef objPrintLine As cPrintDocLine, ByRef CollSortedLines As Collections.ArrayList)
    Dim objNewLine As cPrintDocLine

    If objPrintLine.Refunded Then
      If objPrintLine.GetCols Is Nothing = False Then
        ' With KPCorrectionsInRed, every column of the item line itself is switched to red in
        ' place, not only the marker line.
        If Me.KPCorrectionsInRed = True Then
          For Each x In objPrintLine.GetCols
            x.bRed = True
          Next
        End If
      End If
      objNewLine = New cPrintDocLine

      objNewLine.AddCorrectionRefundLine("^^^ REFUND ^^^", cPrintDocLine.enumJustify.eCentre, True, False, False, KPCorrectionsInRed, False, eTemplateLineType.eItems)
      CollSortedLines.Add(objNewLine)
    End If

    If objPrintLine.ErrorCorrected Then
      If objPrintLine.GetCols Is Nothing = False Then
        If Me.KPCorrectionsInRed = True Then
          For Each x In objPrintLine.GetCols
            x.bRed = True
          Next
        End If
      End If
      objNewLine = New cPrintDocLine
      objNewLine.AddCorrectionRefundLine("^^ CORRECTED ^^", cPrintDocLine.enumJustify.eCentre, True, False, False, Me.KPCorrectionsInRed, False, eTemplateLineType.eItems)
      CollSortedLines.Add(objNewLine)
    End If

  End Sub


  ''' <summary>
  ''' Appends arrToAdd to the end of arrMain, creating arrMain when it is Nothing. For example, a
  ''' 3-byte arrMain and 2 new bytes give a 5-byte array with the new bytes copied from index 3.
  ''' </summary>
  Private Sub AddToArray(ByVal arrToAdd() As Byte, ByRef arrMain() As Byte)
    Dim lOldLen As Long

    If Not (arrToAdd Is Nothing) Then

      If Not (arrMain Is Nothing) Then
        lOldLen = arrMain.Length
        ReDim Preserve arrMain(lOldLen + arrToAdd.Length - 1)
      Else
        ReDim arrMain(0 To arrToAdd.Length - 1)
      End If

      ' When arrMain was Nothing, lOldLen keeps its default of 0, so the copy starts at the
      ' beginning of the new array.
      Array.Copy(arrToAdd, 0, arrMain, lOldLen, arrToAdd.Length)

    End If
  End Sub

  ''' <summary>
  ''' Two independent selections run per line. The first stores single values in member strings, and
  ''' a later line of the same type overwrites an earlier one. The second adds the line to a section
  ''' list by template type. Lists are created only when a line of that type appears. They are never
  ''' cleared here, so each further call adds the lines again.
  ''' </summary>
  Private Sub PopulateMembers()
    Dim objPrintLine As cPrintDocLine

    For Each objPrintLine In m_CollLines
      Select Case objPrintLine.LineType
        Case eLineType.eBillNoLine
          m_szBillNo = CStr(objPrintLine.ItemData)

        Case eLineType.eChangeLine
          m_szChange = objPrintLine.ColInfo(2).szText

        Case eLineType.eCoversLine
          m_szCovers = CStr(objPrintLine.ItemData)

        Case eLineType.eHeaderLineClerkTillDesc
          m_szClerkName = objPrintLine.ColInfo(0).szText
          m_szTerminalDesc = objPrintLine.ColInfo(1).szText

        Case eLineType.eHeaderLineDateTrans
          m_szDateTime = objPrintLine.ColInfo(0).szText
          m_szTransNo = objPrintLine.ColInfo(1).szText

        Case eLineType.eItemCountLine
          m_szItemCount = CStr(objPrintLine.ItemData)

        Case eLineType.eSeatAreaLine
          m_szSeatArea = objPrintLine.ColInfo(0).szText


        Case eLineType.eDeliveryLocationLine
          m_szDeliveryLocation = objPrintLine.ColInfo(0).szText

        Case eLineType.eTableLine
          m_szTableNo = CStr(objPrintLine.ItemData)

        Case eLineType.eTrackNumberLine
          m_szTrackNumber = CStr(objPrintLine.ItemData)

        Case eLineType.eTabLine
          m_szTabNumber = CStr(objPrintLine.ItemData)

        Case eLineType.eWebOrderLine
          m_szWebOrderNo = CStr(objPrintLine.ItemData)

        Case eLineType.eRoomNoLine
          m_szRoomNo = CStr(objPrintLine.ItemData)

        Case eLineType.eTableLineWithCovers
          ' The table-with-covers line fills both the table number and the covers from its two
          ' data values.
          m_szTableNo = CStr(objPrintLine.ItemData)
          m_szCovers = CStr(objPrintLine.ItemData2)

        Case eLineType.eTotalLine
          m_szTotal = objPrintLine.ColInfo(2).szText
      End Select

      ' Heading and transaction-info sections store only the text of column 0. Item, tax, DRS and
      ' pay-method sections store the whole line object for later column lookups.
      Select Case objPrintLine.TemplateLineType
        Case eTemplateLineType.eHeadings
          If m_arrHeaders Is Nothing Then
            m_arrHeaders = New ArrayList
          End If
          m_arrHeaders.Add(objPrintLine.ColInfo(0).szText)

        Case eTemplateLineType.eTransactionInfo
          If m_arrTransInfo Is Nothing Then
            m_arrTransInfo = New ArrayList
          End If
          m_arrTransInfo.Add(objPrintLine.ColInfo(0).szText)

        Case eTemplateLineType.eItems
          If m_arrItemLines Is Nothing Then
            m_arrItemLines = New ArrayList
          End If
          m_arrItemLines.Add(objPrintLine)

        Case eTemplateLineType.eTaxLines
          If m_arrTaxLines Is Nothing Then
            m_arrTaxLines = New ArrayList
          End If
          m_arrTaxLines.Add(objPrintLine)


        Case eTemplateLineType.eDRSItem
          If m_arrDrsLines Is Nothing Then
            m_arrDrsLines = New ArrayList
          End If
          m_arrDrsLines.Add(objPrintLine)


        Case eTemplateLineType.ePayMethods
          If m_arrMediaLines Is Nothing Then
            m_arrMediaLines = New ArrayList
          End If
          m_arrMediaLines.Add(objPrintLine)
      End Select

    Next

  End Sub


  ''' <summary>
  ''' Returns the text for one receipt-design field. It uses either a stored member string, the
  ''' design record's own text, or a column of the line at zero-based position lOffset in the
  ''' section list for that field type. The section lists come from PopulateMembers.
  ''' </summary>
  Private Function GetColMatch(ByVal objDet As EposDatabase.cReceiptDesignRec, ByVal lOffset As Integer) As String
    Dim szDefault As String = String.Empty
    Dim objLine As cPrintDocLine
    Dim szMatch As String
    Dim szBlankText As String = String.Empty

    ' Field types not listed, and eLine, give an empty string.
    Select Case objDet.m_eFieldType
      Case CustomControl.ReceiptDesign.eFieldType.eChangeField
        szMatch = Me.m_szChange
      Case CustomControl.ReceiptDesign.eFieldType.eClerkField
        szMatch = Me.m_szClerkName
      Case CustomControl.ReceiptDesign.eFieldType.eDateField
        szMatch = Me.m_szDateTime
      Case CustomControl.ReceiptDesign.eFieldType.eHeaderInfo
        szMatch = m_arrHeaders(lOffset)
      Case CustomControl.ReceiptDesign.eFieldType.eItemCount
        szMatch = m_szItemCount
      Case CustomControl.ReceiptDesign.eFieldType.eLine
        szMatch = String.Empty
      Case CustomControl.ReceiptDesign.eFieldType.eTotalField
        szMatch = m_szTotal
      Case CustomControl.ReceiptDesign.eFieldType.eTillDesc
        szMatch = m_szTerminalDesc
      Case CustomControl.ReceiptDesign.eFieldType.eTransNo
        szMatch = Me.m_szTransNo
      Case CustomControl.ReceiptDesign.eFieldType.eText
        szMatch = objDet.m_szText
      Case CustomControl.ReceiptDesign.eFieldType.eTransInfo
        szMatch = m_arrTransInfo(lOffset)
      Case CustomControl.ReceiptDesign.eFieldType.eQty

        objLine = m_arrItemLines(lOffset)
        ' Quantity and description use a dash filler only when the line has a single column, but
        ' value needs at least three columns. For example, a two-column item line gives a
        ' description but dashes for its value.
        If objLine.Cols = 1 Then
          ' The filler is m_lWidth dashes, so a field of width 5 shows five dashes in place of the
          ' missing column.
          szMatch = (szBlankText.PadRight(objDet.m_lWidth, "-"c))
        Else
          szMatch = objLine.ColInfo(0).szText
        End If

      Case CustomControl.ReceiptDesign.eFieldType.eDescription
        objLine = m_arrItemLines(lOffset)

        If objLine.Cols = 1 Then
          szMatch = (szBlankText.PadRight(objDet.m_lWidth, "-"c))
        Else
          szMatch = objLine.ColInfo(1).szText
        End If

      Case CustomControl.ReceiptDesign.eFieldType.eValue
        objLine = m_arrItemLines(lOffset)

        If objLine.Cols < 3 Then
          szMatch = (szBlankText.PadRight(objDet.m_lWidth, "-"c))
        Else
          szMatch = objLine.ColInfo(2).szText
        End If

      Case CustomControl.ReceiptDesign.eFieldType.eTaxCurrAmount
        ' Tax lines give the current amount from column 1 and the total amount from column 2.
        objLine = m_arrTaxLines(lOffset)

        If objLine.Cols = 1 Then
          szMatch = (szBlankText.PadRight(objDet.m_lWidth, "-"c))
        Else
          szMatch = objLine.ColInfo(1).szText
        End If

      Case CustomControl.ReceiptDesign.eFieldType.eTaxTotalAmount
        objLine = m_arrTaxLines(lOffset)

        If objLine.Cols = 1 Then
          szMatch = (szBlankText.PadRight(objDet.m_lWidth, "-"c))
        Else
          szMatch = objLine.ColInfo(2).szText
        End If

      Case CustomControl.ReceiptDesign.eFieldType.ePayDesc
        ' Pay-method lines give the description from column 1 and the amount from column 2.
        objLine = m_arrMediaLines(lOffset)

        If objLine.Cols = 1 Then
          szMatch = (szBlankText.PadRight(objDet.m_lWidth, "-"c))
        Else
          szMatch = objLine.ColInfo(1).szText
        End If

      Case CustomControl.ReceiptDesign.eFieldType.ePayTotalAmount
        objLine = m_arrMediaLines(lOffset)

        If objLine.Cols = 1 Then
          szMatch = (szBlankText.PadRight(objDet.m_lWidth, "-"c))
        Else
          szMatch = objLine.ColInfo(2).szText
        End If

      Case Else
        szMatch = szDefault
    End Select

    Return szMatch
  End Function

End Class
