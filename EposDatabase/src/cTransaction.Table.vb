Partial Public Class cTransaction

    ' The allergens chosen for the sale's customers, by allergen number.
    Public Class cAllergenList
        Inherits Dictionary(Of Long, cAllergenRec)

        Public ReadOnly Property Items As ICollection(Of cAllergenRec)
            Get
                Return Values
            End Get
        End Property

    End Class

#Region "Seating area"
    ' The sale moves to a seating area (Nothing: none). Once only, it goes back to the area it
    ' came from when that area is chosen again.
    Public Sub ChangeSeatingArea(ByVal objJournal As CustomControl.CustomJournal, ByVal objSeatAreaRec As cSeatingAreasRec, ByVal szCurrencySymbol As String,
                                 ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal objSalesBroadcast As cSalesBroadcast,
                                 ByVal objCCTVDevice As cCCTVDevice, ByVal bOnceOnly As Boolean, ByVal objRearForm As CustomControl.frmRearScreen,
                                 ByVal bShowOnJournal As Boolean)
        Dim iPrevious As Integer = SeatingArea
        SeatingArea = If(objSeatAreaRec Is Nothing, 0, CInt(objSeatAreaRec.AreaNo))
        If bOnceOnly AndAlso RevertBackSeatingArea.BackToOffset = 0 AndAlso iPrevious <> SeatingArea Then
            RevertBackSeatingArea.BackToOffset = iPrevious
            RevertBackSeatingArea.TimesTriggerd = 0
        ElseIf Not bOnceOnly OrElse SeatingArea = RevertBackSeatingArea.BackToOffset Then
            RevertBackSeatingArea = New cRevertBackSeatingArea
        End If
        TransactionChanged = True
        If bShowOnJournal AndAlso objSeatAreaRec IsNot Nothing Then
            AddLine(NewInfoLine(cTransItem.eLineTypes.eInfoString, objSeatAreaRec.Description, objCurrentClerk, objThisEcr), objJournal, szCurrencySymbol, objRearForm, Nothing)
        End If
    End Sub
#End Region

#Region "Allergens"
    Public Sub ClearAllergens()
        Allergens.Clear()
    End Sub

    ' The allergens another sale had chosen (by number), kept where this sale has none of its own.
    Public Sub CopyInAllergens(ByVal objAllergens As Hashtable)
        If objAllergens Is Nothing Then Exit Sub
        For Each objEntry As DictionaryEntry In objAllergens
            Dim objRec As cAllergenRec = CType(objEntry.Value, cAllergenRec)
            If Not Allergens.ContainsKey(objRec.m_lOffset) Then Allergens.Add(objRec.m_lOffset, objRec)
        Next
    End Sub

    ' The allergen's state on the sale: not chosen when the sale does not hold it.
    Public Function GetAllergenState(ByVal lOffset As Long) As cAllergenRec
        Dim objRec As cAllergenRec = Nothing
        If Allergens.TryGetValue(lOffset, objRec) Then Return objRec
        Return New cAllergenRec With {.m_lOffset = lOffset}
    End Function

    ' The sale holds the allergens chosen; one no longer chosen is dropped.
    Public Sub SetAllergenState(ByVal lOffset As Long, ByVal szDescription As String, ByVal bAppliesToAll As Boolean, ByVal bSelected As Boolean)
        If bSelected Then
            Allergens(lOffset) = New cAllergenRec With {.m_lOffset = lOffset, .Desctiption = szDescription, .m_bApplysToAll = bAppliesToAll, .m_bSelected = True}
        Else
            Allergens.Remove(lOffset)
        End If
    End Sub
#End Region

#Region "Clearing"
    ' The lines go (of every bill, or of the bill being worked on), as when a track was moved into another.
    Public Sub ClearTrack(ByVal objJournal As CustomControl.CustomJournal, ByVal bAllBills As Boolean, ByVal objRearForm As CustomControl.frmRearScreen)
        If bAllBills Then
            m_colBills.Clear()
            TransactionPos = 1
        Else
            Lines.Clear()
        End If
        TransactionChanged = True
        If objJournal IsNot Nothing Then
            objJournal.ClearItems()
            objJournal.SubTotal = 0
        End If
    End Sub

    ' The items are no longer on seats (after the bill was split by seat).
    Public Sub ClearSeatAllocation()
        For Each objLine As cTransItem In AllLines()
            objLine.SeatNo = 0
        Next
        CurrentSeatNo = 0
    End Sub
#End Region

#Region "Seats"
    ' The seats set up at the table, by number.
    <Newtonsoft.Json.JsonProperty> Private m_colSeats As New SortedList(Of Integer, cSeatInfo)

    ' The seat numbers, each under its own number.
    Public ReadOnly Property Seats As SortedList
        Get
            Dim colRet As New SortedList
            For Each iSeatNo As Integer In m_colSeats.Keys
                colRet.Add(iSeatNo, iSeatNo)
            Next
            Return colRet
        End Get
    End Property

    Public Function GetSeats() As cCollection
        Return ToCollection(m_colSeats.Values, Function(o) CStr(o.SeatNo))
    End Function

    Public Function GetSeat(ByVal iSeatNo As Integer) As cSeatInfo
        Dim objSeat As cSeatInfo = Nothing
        m_colSeats.TryGetValue(iSeatNo, objSeat)
        Return objSeat
    End Function

    ' A seat is set up (or set up again, under its number).
    Public Sub SetSeat(ByVal objSeat As cSeatInfo)
        m_colSeats(objSeat.SeatNo) = objSeat
        TransactionChanged = True
    End Sub

    Public Function SeatExists(ByVal iSeatNo As Integer) As Boolean
        Return m_colSeats.ContainsKey(iSeatNo)
    End Function

    ' One past the highest seat.
    Public ReadOnly Property NextFreeSeatNo As Integer
        Get
            Return If(m_colSeats.Count = 0, 1, m_colSeats.Keys.Max + 1)
        End Get
    End Property

    ' A seat with no items goes; True when it went.
    Public Function RemoveSeatIfEmpty(ByVal iSeatNo As Integer) As Boolean
        If AllLines.Any(Function(o) o.SeatNo = iSeatNo AndAlso o.LineType = cTransItem.eLineTypes.eItem AndAlso Not o.ErrorCorrected) Then Return False
        Dim bRemoved As Boolean = m_colSeats.Remove(iSeatNo)
        If bRemoved AndAlso CurrentSeatNo = iSeatNo Then CurrentSeatNo = 0
        Return bRemoved
    End Function

    ' The seats that hold items: a bill each when the sale is split by seat.
    Public ReadOnly Property BillsFromSeats As Integer
        Get
            Return ItemLines(False).Where(Function(o) o.SeatNo > 0).Select(Function(o) o.SeatNo).Distinct.Count
        End Get
    End Property
#End Region

End Class
