Imports CustomControl

''' <summary>
''' One condiment list offered with a sale (a condiment keyboard): its limits and the items sold
''' from it, each by the key (keyboard position) it was sold from. Sold keys show sticky on the
''' list's keyboard. A list that stays down until its maximum advances when full; any other
''' advances after each sale.
''' </summary>
Public Class cCondiment

    ''' <summary>By key offset: the key's type and the item sold from it.</summary>
    Private ReadOnly m_dictSold As New Dictionary(Of Integer, KeyValuePair(Of KeyboardControl.cButton.enumKeyTypes, cTransItem))
    Private m_objKeyboard As KeyboardControl

    Public Sub New(ByVal lListNo As Long, ByVal szDescription As String, ByVal iMinItems As Integer, ByVal iMaxItems As Integer, ByVal bStayDownUnitMax As Boolean)
        ListNo = lListNo
        ListDescription = szDescription
        MinItems = iMinItems
        MaxItems = iMaxItems
        StayDownUnitMax = bStayDownUnitMax
    End Sub

    ''' <summary>The condiment keyboard's number.</summary>
    Public ReadOnly Property ListNo As Long
    Public ReadOnly Property ListDescription As String
    ''' <summary>0: no minimum.</summary>
    Public ReadOnly Property MinItems As Integer
    ''' <summary>0: no maximum.</summary>
    Public ReadOnly Property MaxItems As Integer
    ''' <summary>The list stays shown until MaxItems are sold.</summary>
    Public ReadOnly Property StayDownUnitMax As Boolean
    ''' <summary>How many item keys the list showed (0 not counted); a minimum above it is lowered to it.</summary>
    Public Property ShownPLUSCount As Integer

    ''' <summary>The quantity sold from this list.</summary>
    Public ReadOnly Property SoldCount As Double
        Get
            Return m_dictSold.Values.Sum(Function(objSold) CDbl(objSold.Value.Quantity))
        End Get
    End Property

    Public ReadOnly Property MinItemsReached As Boolean
        Get
            Dim iMin As Integer = If(ShownPLUSCount > 0, Math.Min(MinItems, ShownPLUSCount), MinItems)
            Return SoldCount >= iMin
        End Get
    End Property

    Public ReadOnly Property AutoAdvanceList As Boolean
        Get
            If Not StayDownUnitMax Then Return True
            Return MaxItems > 0 AndAlso SoldCount >= MaxItems
        End Get
    End Property

    ''' <summary>The keyboard showing this list; keys already sold are marked on it.</summary>
    Public Sub SetKeyboard(ByVal objKeyboard As KeyboardControl)
        m_objKeyboard = objKeyboard
        If objKeyboard Is Nothing Then Return
        For Each objSold In m_dictSold
            objKeyboard.SetButtonState(objKeyboard.FindKey(objSold.Value.Key, objSold.Key), Theme.States.Sticky)
        Next
    End Sub

    ''' <summary>The item sold from objKey in this list, or Nothing.</summary>
    Public Function HasSold(ByVal objKey As KeyboardControl.cButton) As cTransItem
        Dim objSold As KeyValuePair(Of KeyboardControl.cButton.enumKeyTypes, cTransItem)
        If objKey Is Nothing OrElse Not m_dictSold.TryGetValue(objKey.KeyOffset, objSold) Then Return Nothing
        Return objSold.Value
    End Function

    Public Sub AddPlu(ByVal objItem As cTransItem, ByVal objKey As KeyboardControl.cButton, ByVal objFromKeyboard As KeyboardControl)
        If objItem Is Nothing OrElse objKey Is Nothing Then Return
        m_dictSold(objKey.KeyOffset) = New KeyValuePair(Of KeyboardControl.cButton.enumKeyTypes, cTransItem)(objKey.KeyType, objItem)
        Dim objKeyboard As KeyboardControl = If(objFromKeyboard, m_objKeyboard)
        If objKeyboard IsNot Nothing Then objKeyboard.SetButtonState(objKey, Theme.States.Sticky)
    End Sub

    ''' <summary>The item sold under the line key szOldKey is objNewItem now (a split bill's copy), from the same key.</summary>
    Public Sub ReplaceItemSold(ByVal szOldKey As String, ByVal objNewItem As cTransItem)
        For Each iKey As Integer In m_dictSold.Keys.ToList
            If m_dictSold(iKey).Value.Key = szOldKey Then m_dictSold(iKey) = New KeyValuePair(Of KeyboardControl.cButton.enumKeyTypes, cTransItem)(m_dictSold(iKey).Key, objNewItem)
        Next
    End Sub

    Public Sub RemovePlu(ByVal objKey As KeyboardControl.cButton, ByVal objFromKeyboard As KeyboardControl)
        If objKey Is Nothing Then Return
        m_dictSold.Remove(objKey.KeyOffset)
        Dim objKeyboard As KeyboardControl = If(objFromKeyboard, m_objKeyboard)
        If objKeyboard IsNot Nothing Then objKeyboard.SetButtonState(objKey, Theme.States.cNormal)
    End Sub

End Class
