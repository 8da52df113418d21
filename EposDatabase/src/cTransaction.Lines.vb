Partial Public Class cTransaction

#Region "A new line"
    ' A new line of the bill being worked on, stamped with who sold it, where and when.
    Private Function NewLine(ByVal eType As cTransItem.eLineTypes, ByVal szDescription As String, ByVal dValue As Double, ByVal objClerk As cClerkRec,
                             ByVal objEcr As cECRRec, Optional ByVal iQty As Integer = 1, Optional ByVal bAddToSubTotal As Boolean = True) As cTransItem
        Dim objItem As New cTransItem With {.LineType = eType, .Description = If(szDescription, String.Empty), .Quantity = iQty, .TotalValue = dValue,
            .ItemPrice = If(iQty = 0, dValue, dValue / iQty), .AddToSubTotal = bAddToSubTotal, .SeatNo = CurrentSeatNo, .SeatingArea = SeatingArea,
            .PriceLevel = PriceLevel, .BillNo = BillNo, .BusDateSold = FirstBusinessDate}
        If objClerk IsNot Nothing Then
            objItem.ClerkSoldItem = objClerk.ClerkID
            LastActiveClerk = objClerk
        End If
        If objEcr IsNot Nothing Then
            objItem.EcrSoldItem = objEcr.EcrNo
            objItem.EcrLocationSoldAt = objEcr.EcrLocation
            LastTerminalUsed = objEcr.EcrNo
            m_objLastEcr = objEcr
        End If
        Return objItem
    End Function

    ' A line that only tells something (a marker, a name, a number): on the journal, not in the total.
    Private Function NewInfoLine(ByVal eType As cTransItem.eLineTypes, ByVal szDescription As String, ByVal objClerk As cClerkRec, ByVal objEcr As cECRRec) As cTransItem
        Dim objItem As cTransItem = NewLine(eType, szDescription, 0, objClerk, objEcr, 0, False)
        objItem.ValueColoumHidden = True
        objItem.QuantityColoumHidden = True
        objItem.AllowErrorCorrect = False
        Return objItem
    End Function

    ' Adds the line to the bill (after the line of szAfterKey when one is named) and shows it.
    Private Function AddLine(ByVal objItem As cTransItem, ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String,
                             ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                             Optional ByVal lSecurityClerkOverride As Long = 0, Optional ByVal szAfterKey As String = "") As cTransItem
        objItem.CurrencySymbol = If(szCurrencySymbol, String.Empty)
        If lSecurityClerkOverride <> 0 Then objItem.ClerkManagerOverride = lSecurityClerkOverride
        Dim iAfter As Integer = If(String.IsNullOrEmpty(szAfterKey), -1, Lines.FindIndex(Function(o) o.Key = szAfterKey))
        If iAfter >= 0 Then
            ' After the named line's condiments too.
            Do While iAfter + 1 < Lines.Count AndAlso Lines(iAfter + 1).SoldAsCondiment AndAlso Lines(iAfter + 1).MainPlu IsNot Nothing AndAlso Lines(iAfter + 1).MainPlu.Key = szAfterKey
                iAfter += 1
            Loop
            Lines.Insert(iAfter + 1, objItem)
        Else
            Lines.Add(objItem)
        End If
        TransactionChanged = True
        If DoneSubTotal AndAlso objItem.AddToSubTotal Then NewSubTotalItemsAdded = True
        ShowLine(objItem, objJournal, objRearForm, objRearDisplay)
        Return objItem
    End Function

    ' The journal's kind of line for a sale line; a line of a kind the journal does not name keeps its own number.
    Private Shared Function JournalLineType(ByVal objItem As cTransItem) As CustomControl.CustomJournal.eLineTypes
        Select Case objItem.LineType
            Case cTransItem.eLineTypes.eItem : Return CustomControl.CustomJournal.eLineTypes.eitemLine
            Case cTransItem.eLineTypes.eMedia, cTransItem.eLineTypes.eChange : Return CustomControl.CustomJournal.eLineTypes.MOP
            Case cTransItem.eLineTypes.ePepperCustomer : Return CustomControl.CustomJournal.eLineTypes.ltPepperCustomer
            Case cTransItem.eLineTypes.eLoyaltyCustomer, cTransItem.eLineTypes.e5LoyaltyCustomer, cTransItem.eLineTypes.eAtreemoCustomer,
                 cTransItem.eLineTypes.eComoCustomer, cTransItem.eLineTypes.eThankQCustomer, cTransItem.eLineTypes.ePlaytechNeonCustomer
                Return CustomControl.CustomJournal.eLineTypes.ltLoyaltyCard
            Case Else : Return CType(objItem.LineType, CustomControl.CustomJournal.eLineTypes)
        End Select
    End Function

    Friend Shared Function JournalItem(ByVal objItem As cTransItem) As CustomControl.CustomJournal.CJournalItem
        Return New CustomControl.CustomJournal.CJournalItem(CustomControl.CustomJournal.CJournalItem.eJournalLineType.eStandardFont, objItem.FontName,
            objItem.FontSize, objItem.FontColour, objItem.BackColour, objItem.Description, JournalLineType(objItem), objItem.CompCode, objItem.SoldAsCondiment,
            objItem.CurrencySymbol, objItem.JournalWritten, objItem.Offset, objItem.FormatValueAsLong, objItem.ValueColoumHidden, objItem.QuantityColoumHidden,
            objItem.AltDescription, objItem.SizeDescriptionOnJournal, objItem.AdjustedTimes, objItem.ItemHeld, objItem.DateTimeSold, objItem.SentToKPKV,
            objItem.LinkedPluModGUID)
    End Function

    ' Shows a line on the journal (under its key, with the bill's new total; the whole bill afresh where the
    ' journal still shows the sale before) and on the customer's displays.
    Private Sub ShowLine(ByVal objItem As cTransItem, ByVal objJournal As CustomControl.CustomJournal, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay)
        If objJournal IsNot Nothing AndAlso RefreshJournalOnNextKey Then
            FillJournal(objJournal)
        ElseIf objJournal IsNot Nothing AndAlso Not objItem.HiddenOnJournal Then
            objJournal.AddItem(JournalItem(objItem), objItem.Key, objItem.Quantity, objItem.TotalValueIgnoreComps, objItem.ErrorCorrected, True, True, False)
            objJournal.SubTotal = TotalToPay()
        End If
        ShowOnDisplays(objItem.Description, objItem.CurrencySymbol, objItem.Quantity, objItem.TotalValue, objRearForm, objRearDisplay)
    End Sub
#End Region

End Class
