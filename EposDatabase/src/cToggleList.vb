''' <summary>A RoundedListview of numbered rows (a price level, a seating area ...) each ticked on or off.</summary>
Friend NotInheritable Class cToggleList

    Private Sub New()
    End Sub

    ''' <summary>The number and description of every row of a table, by number.</summary>
    Public Shared Function ReadNumbers(ByVal objRs As cRecordset, ByVal szNumberField As String) As SortedList(Of Long, String)
        Dim arrRows As New SortedList(Of Long, String)
        If objRs.Find(String.Empty, True) Then
            Do While Not objRs.EOF
                arrRows(objRs.LongValue(szNumberField)) = objRs.StringValue("Description")
                objRs.MoveNext()
            Loop
        End If
        objRs.Close()
        Return arrRows
    End Function

    ''' <summary>Lists the rows (ItemData the number), ticked where colTicked holds the number.</summary>
    Public Shared Sub Fill(ByVal objList As CustomControl.RoundedListview, ByVal szTickText As String, ByVal arrRows As SortedList(Of Long, String), ByVal colTicked As ICollection(Of Long))
        objList.ClearItems()
        objList.ClearCols()
        objList.AddCol(1, 1, "0000", StringAlignment.Near, cUsrTxt.Txt("No"))
        objList.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, cUsrTxt.Txt("Description"))
        objList.AddCol(3, 1, "XXXXXXXXXX", StringAlignment.Near, cUsrTxt.Txt(szTickText))
        objList.SetToggleCol(3, cUsrTxt.Txt(szTickText), String.Empty)
        For Each objRow In arrRows
            Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem With {.ItemData = objRow.Key, .ToggleState = colTicked.Contains(objRow.Key)}
            objItem.SetItem(1, 1, objRow.Key)
            objItem.SetItem(2, 1, objRow.Value)
            objItem.OriginalToggleState = objItem.ToggleState
            objList.AddItem(objItem)
        Next
    End Sub

    ''' <summary>The numbers of the ticked rows.</summary>
    Public Shared Function Ticked(ByVal objList As CustomControl.RoundedListview) As List(Of Long)
        Return objList.GetItems.Cast(Of CustomControl.RoundedListview.RoundedListViewItem).Where(Function(o) o.ToggleState).Select(Function(o) CLng(o.ItemData)).ToList
    End Function

End Class
