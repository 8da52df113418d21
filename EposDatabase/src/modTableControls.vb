''' <summary>Fills the lists of the programming screens (combos, list views) from table rows and enums.</summary>
Friend Module modTableControls

    ''' <summary>Empties a combo's items and adds szNoneText first (ItemData 0) when it is given.</summary>
    Public Sub StartCombo(ByVal colItems As IList, ByVal szNoneText As String)
        colItems.Clear()
        If Not String.IsNullOrEmpty(szNoneText) Then AddComboItem(colItems, szNoneText, 0L)
    End Sub

    Public Sub AddComboItem(ByVal colItems As IList, ByVal szText As String, ByVal objData As Object)
        colItems.Add(New CustomControl.ComboBoxExItem(szText, objData))
    End Sub

    ''' <summary>Adds each member of an enum, named in words, with its value as ItemData.</summary>
    Public Sub AddEnumItems(ByVal colItems As IList, ByVal objEnum As Type)
        ' Names that share a value (one meaning under several names) make one item.
        For Each objValue As Object In [Enum].GetValues(objEnum).Cast(Of Object).Distinct()
            AddComboItem(colItems, EnumText(objValue), CInt(objValue))
        Next
    End Sub

    ''' <summary>An enum member's name in words: "eCashBack" reads "Cash Back".</summary>
    Public Function EnumText(ByVal objValue As Object) As String
        Dim szName As String = [Enum].GetName(objValue.GetType(), objValue)
        If szName Is Nothing Then Return CStr(Convert.ToInt64(objValue))
        szName = System.Text.RegularExpressions.Regex.Replace(szName, "^(enum|e|en)(?=[A-Z0-9_])", String.Empty)
        szName = System.Text.RegularExpressions.Regex.Replace(szName.Replace("_"c, " "c), "(?<=[a-z0-9])(?=[A-Z])", " ")
        Return cUsrTxt.Txt(szName.Trim())
    End Function

    ''' <summary>
    ''' Empties a list: a ListView, a ListBoxEx or a RoundedListview. bLayOutCols, for a screen that lays out no columns
    ''' of its own, lays out a RoundedListview's columns for AddListItem's cells: 1 the number, 2 the description.
    ''' </summary>
    Public Sub StartList(ByVal objList As Object, Optional ByVal bLayOutCols As Boolean = False)
        If TypeOf objList Is CustomControl.RoundedListview Then
            With CType(objList, CustomControl.RoundedListview)
                .ClearItems()
                If bLayOutCols Then
                    .ClearCols()
                    .AddCol(1, 1, "0000", StringAlignment.Near, cUsrTxt.Txt("No"))
                    .AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, cUsrTxt.Txt("Description"))
                End If
            End With
        Else
            objList.Items.Clear()
        End If
    End Sub

    ''' <summary>Adds a row of a number (also the row's data) and a description to a list.</summary>
    Public Sub AddListItem(ByVal objList As Object, ByVal lNo As Long, ByVal szText As String)
        If TypeOf objList Is ListView Then
            Dim objItem As New ListViewItem(CStr(lNo))
            objItem.SubItems.Add(szText)
            objItem.Tag = lNo
            CType(objList, ListView).Items.Add(objItem)
        ElseIf TypeOf objList Is CustomControl.RoundedListview Then
            Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
            objItem.SetItem(1, 1, lNo)
            objItem.SetItem(2, 1, szText)
            objItem.ItemData = lNo
            CType(objList, CustomControl.RoundedListview).AddItem(objItem)
        Else
            Dim objItem As New CustomControl.ListBoxEx.ListBoxExItem
            objItem.SetItem(1, 1, lNo)
            objItem.SetItem(2, 1, szText)
            objItem.ItemData = lNo
            objList.Items.Add(objItem)
        End If
    End Sub

    ''' <summary>
    ''' Opens every row of the recordset's table and makes current the first whose szField holds objValue
    ''' (compared as text, case ignored); False, past the last row, when none does.
    ''' </summary>
    Public Function MoveToRow(ByVal objRs As cRecordset, ByVal szField As String, ByVal objValue As Object, Optional ByVal bReadOnly As Boolean = False) As Boolean
        Dim szValue As String = If(objValue Is Nothing, String.Empty, objValue.ToString())
        Return MoveToMatch(objRs, Function(objRow) String.Equals(objRow.GetField(szField, String.Empty).ToString(), szValue, StringComparison.OrdinalIgnoreCase), bReadOnly)
    End Function

    ''' <summary>Opens every row of the recordset's table and makes current the first that fnMatch takes; False when none does.</summary>
    Public Function MoveToMatch(ByVal objRs As cRecordset, ByVal fnMatch As Func(Of cRecordset, Boolean), Optional ByVal bReadOnly As Boolean = False) As Boolean
        If Not objRs.Find(String.Empty, bReadOnly) Then Return False
        Do While Not objRs.EOF
            If fnMatch(objRs) Then Return True
            objRs.MoveNext()
        Loop
        Return False
    End Function

    ''' <summary>Bit iBit (1 = lowest) of a flags value.</summary>
    Public Function BitSet(ByVal lFlags As Long, ByVal iBit As Integer) As Boolean
        Return (lFlags And (1L << (iBit - 1))) <> 0
    End Function

    ''' <summary>Shows szDescriptions(0) beside bit 1 of a flags control, and so on.</summary>
    Public Sub SetFlagTexts(ByVal objFlags As CustomControl.FlagsControl, ByVal arrDescriptions() As String)
        objFlags.ClearFlagDescriptions()
        For iBit As Integer = 1 To arrDescriptions.Length
            objFlags.SetFlagText(iBit, cUsrTxt.Txt(arrDescriptions(iBit - 1)))
        Next
    End Sub

End Module
