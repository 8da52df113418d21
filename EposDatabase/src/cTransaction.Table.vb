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

End Class
