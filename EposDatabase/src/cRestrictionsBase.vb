''' <summary>
''' A table of restrictions, each row one restriction (a record TRec) of a kind (RestrictType, a
''' TType enum value) on one item (Offset). An editor form lists an item's restrictions in a
''' ListView (each row's Tag its record), changes them there and saves the list back whole.
''' </summary>
Public MustInherit Class cRestrictionsBase(Of TRec As {Class, New}, TType As Structure)
    Inherits cRecordset

    Protected Sub New(ByVal szTableName As String)
        MyBase.New(szTableName)
    End Sub

    ''' <summary>The column titles of the editor's list.</summary>
    Protected MustOverride ReadOnly Property Columns As String()
    ''' <summary>The list row's texts of a record, one a column.</summary>
    Protected MustOverride Function ItemTexts(ByVal objRec As TRec) As String()
    Protected MustOverride Sub ReadRec(ByVal objRec As TRec)
    Protected MustOverride Sub WriteRec(ByVal objRec As TRec)

    ''' <summary>Opens the restrictions of a kind on an item; True when there is one.</summary>
    Protected Function FindRestrictions(ByVal eType As TType, ByVal lOffset As Long, ByVal bReadOnly As Boolean) As Boolean
        Return Query("SELECT * FROM " & TableName & " WHERE RestrictType=@p0 AND Offset=@p1 ORDER BY ID", bReadOnly, Convert.ToInt32(eType), lOffset) AndAlso Not EOF
    End Function

    ''' <summary>The restrictions of a kind on an item.</summary>
    Protected Function GetRestrictions(ByVal eType As TType, ByVal lOffset As Long) As List(Of TRec)
        Dim arrRecs As New List(Of TRec)
        If FindRestrictions(eType, lOffset, True) Then
            Do While Not EOF
                Dim objRec As New TRec
                ReadRec(objRec)
                arrRecs.Add(objRec)
                MoveNext()
            Loop
        End If
        Close()
        Return arrRecs
    End Function

    Public Function DeleteRestriction(ByVal eType As TType, ByVal lOffset As Long) As Boolean
        Return Query("DELETE FROM " & TableName & " WHERE RestrictType=@p0 AND Offset=@p1", False, Convert.ToInt32(eType), lOffset)
    End Function

    ''' <summary>Fills the list with the item's restrictions of that kind.</summary>
    Public Sub InitListView(ByVal lOffset As Long, ByVal objList As ListView, ByVal eType As TType)
        objList.Items.Clear()
        If objList.Columns.Count = 0 Then
            For Each szColumn As String In Columns
                objList.Columns.Add(cUsrTxt.Txt(szColumn), Math.Max(80, objList.ClientSize.Width \ Columns.Length))
            Next
        End If
        For Each objRec As TRec In GetRestrictions(eType, lOffset)
            AddListItem(objRec, objList)
        Next
    End Sub

    ''' <summary>Shows a record on its list row.</summary>
    Public Sub InitItem(ByVal objItem As ListViewItem, ByVal objRec As TRec)
        Dim arrTexts() As String = ItemTexts(objRec)
        objItem.Tag = objRec
        objItem.SubItems.Clear()
        objItem.Text = arrTexts(0)
        For iCol As Integer = 1 To arrTexts.Length - 1
            objItem.SubItems.Add(arrTexts(iCol))
        Next
    End Sub

    Public Sub AddListItem(ByVal objRec As TRec, ByVal objList As ListView)
        Dim objItem As New ListViewItem
        InitItem(objItem, objRec)
        objList.Items.Add(objItem)
    End Sub

    Public Sub RemoveItem(ByVal objItem As ListViewItem, ByVal objList As ListView)
        If objItem IsNot Nothing Then objList.Items.Remove(objItem)
    End Sub

    Public Sub RemoveSelectedItem(ByVal objList As ListView)
        For Each objItem As ListViewItem In objList.SelectedItems.Cast(Of ListViewItem).ToList
            objList.Items.Remove(objItem)
        Next
    End Sub

    ''' <summary>Replaces the item's restrictions of that kind with the list's.</summary>
    Public Function SaveListView(ByVal lOffset As Long, ByVal objList As ListView, ByVal eType As TType) As Boolean
        If Not DeleteRestriction(eType, lOffset) Then Return False
        Dim bOK As Boolean = True
        For Each objItem As ListViewItem In objList.Items
            Dim objRec As TRec = TryCast(objItem.Tag, TRec)
            If objRec Is Nothing Then Continue For
            AddNew()
            SetFields("RestrictType", Convert.ToInt32(eType))
            SetFields("Offset", lOffset)
            WriteRec(objRec)
            bOK = Update() AndAlso bOK
        Next
        Close()
        Return bOK
    End Function

End Class
