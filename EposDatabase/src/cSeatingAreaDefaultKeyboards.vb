''' <summary>
''' The keyboards a seating area offers by position (SeatingAreaDefaultKeyboards table: AreaNo,
''' Position, KeyboardNo), for the function that loads "the area's keyboard at position n". The
''' area's editor lists positions 1 to MAX_POSITIONS and sets each one's keyboard.
''' </summary>
Public Class cSeatingAreaDefaultKeyboards
    Inherits cRecordset

    ''' <summary>
    ''' InitListView shows positions 1 to this value only, so keyboards saved at higher positions
    ''' are not listed.
    ''' </summary>
    Public Const MAX_POSITIONS As Integer = 10

    Public Class cSeatingAreaDefaultKeyboardsRec

        Public m_lAreaNo As Long
        Public m_lKeyboardNo As Long
        Public m_iPosition As Integer

    End Class

    ''' <summary>
    ''' Records are keyed by area and position through Key, so each area has at most one keyboard
    ''' per position in the cache.
    ''' </summary>
    Private Shared ReadOnly m_objCache As New cTableCache(Of cSeatingAreaDefaultKeyboardsRec)(Function() New cSeatingAreaDefaultKeyboards, Function(objRec) Key(objRec.m_lAreaNo, objRec.m_iPosition),
        Sub(objRec, objRs)
            objRec.m_lAreaNo = objRs.LongValue("AreaNo")
            objRec.m_iPosition = objRs.IntValue("Position")
            objRec.m_lKeyboardNo = objRs.LongValue("KeyboardNo")
        End Sub, True)

    Public Sub New()
        MyBase.New("SeatingAreaDefaultKeyboards")
    End Sub

    ''' <summary>
    ''' The comma keeps keys distinct: area 1 at position 12 gives "1,12", and area 11 at position 2
    ''' gives "11,2".
    ''' </summary>
    Private Shared Function Key(ByVal lAreaNo As Long, ByVal iPosition As Integer) As String
        Return lAreaNo & "," & iPosition
    End Function

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    ''' <summary>
    ''' The whole cache is cleared, whatever key is passed.
    ''' </summary>
    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>The keyboard set for the area's position, or Nothing.</summary>
    Public Function FindCache(ByVal lAreaNo As Long, ByVal iPosition As Integer) As cSeatingAreaDefaultKeyboardsRec
        ' Uses the same Key as the cache's key function, so lookups match the stored records.
        Return m_objCache.Find(Key(lAreaNo, iPosition))
    End Function

    ''' <summary>Lists the area's positions, each with its keyboard (none shown as 0).</summary>
    Public Sub InitListView(ByVal lAreaNo As Long, ByVal objList As ListView)
        objList.Items.Clear()
        ' Columns are added only on the first call, so refilling the list does not add them again.
        ' With a client width of 500, the keyboard column is 390 wide; it is never narrower than
        ' 200.
        If objList.Columns.Count = 0 Then
            objList.Columns.Add(cUsrTxt.Txt("Position"), 100)
            objList.Columns.Add(cUsrTxt.Txt("Keyboard"), Math.Max(200, objList.ClientSize.Width - 110))
        End If
        For iPosition As Integer = 1 To MAX_POSITIONS
            Dim objRec As cSeatingAreaDefaultKeyboardsRec = FindCache(lAreaNo, iPosition)
            ' A position with no saved keyboard gets a blank record (keyboard 0). Every position
            ' from 1 to MAX_POSITIONS is therefore listed, and every Tag holds a record that
            ' SaveListView can read.
            If objRec Is Nothing Then objRec = New cSeatingAreaDefaultKeyboardsRec With {.m_lAreaNo = lAreaNo, .m_iPosition = iPosition}
            Dim objItem As New ListViewItem
            InitItem(objItem, objRec)
            objList.Items.Add(objItem)
        Next
    End Sub

    Public Sub InitItem(ByVal objItem As ListViewItem, ByVal objRec As cSeatingAreaDefaultKeyboardsRec)
        ' The keyboard is looked up only when its number is above 0, and only as a normal
        ' keyboard. If it is not found, the number is shown alone.
        Dim objHead As cKeyboardHeadRec = If(objRec.m_lKeyboardNo > 0, (New cKeyboardHead).FindCache(cKeyboardHeadRec.eKeyBoardType.eNormal, objRec.m_lKeyboardNo), Nothing)
        objItem.Tag = objRec
        ' Clearing first lets an existing row be refreshed after its keyboard changes, without sub
        ' items piling up.
        objItem.SubItems.Clear()
        objItem.Text = CStr(objRec.m_iPosition)
        objItem.SubItems.Add(If(objHead Is Nothing, CStr(objRec.m_lKeyboardNo), objRec.m_lKeyboardNo & " " & objHead.Description))
    End Sub

    ''' <summary>Replaces the area's keyboards with the list's (positions without one are left out).</summary>
    Public Function SaveListView(ByVal lAreaNo As Long, ByVal objList As ListView) As Boolean
        ' If the delete fails, nothing is saved. If it succeeds, positions whose keyboard is 0 or
        ' less are skipped below, so clearing a keyboard removes that position.
        If Not Query("DELETE FROM " & TableName & " WHERE AreaNo=@p0", False, lAreaNo) Then Return False
        Dim bOK As Boolean = True
        For Each objItem As ListViewItem In objList.Items
            Dim objRec As cSeatingAreaDefaultKeyboardsRec = TryCast(objItem.Tag, cSeatingAreaDefaultKeyboardsRec)
            If objRec Is Nothing OrElse objRec.m_lKeyboardNo <= 0 Then Continue For
            AddNew()
            SetFields("AreaNo", lAreaNo)
            SetFields("Position", objRec.m_iPosition)
            SetFields("KeyboardNo", objRec.m_lKeyboardNo)
            ' Update runs before AndAlso, so every row is still attempted after a failure, and bOK
            ' ends False if any row failed.
            bOK = Update() AndAlso bOK
        Next
        Close()
        ' Clears the cache so that later FindCache calls are not answered from the old records;
        ' this happens whether or not every row saved.
        RemoveCacheRec(Nothing)
        Return bOK
    End Function

End Class
