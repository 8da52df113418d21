''' <summary>
''' The keys of the keyboards, one row a key. The function bar, main menu, payment, program, reports and quick
''' service keyboards keep their keys in tables of the same columns: their classes inherit this one and name
''' their table, and each table has its own cache of keys by keyboard.
''' </summary>
Public Class cKeyboardDet
    Inherits cRecordset

    Public Enum eKeyTypeCodes
        PluKey = CustomControl.KeyboardControl.cButton.enumKeyTypes.PLU
    End Enum

    ''' <summary>Each table's keyboards, by table name.</summary>
    Private Shared ReadOnly m_colCaches As New Dictionary(Of String, Dictionary(Of Long, cKeyboardDetCache))(StringComparer.OrdinalIgnoreCase)
    ''' <summary>Each table's writes (TableWrites) when its keys were read: a key written since is read again.</summary>
    Private Shared ReadOnly m_colCacheWrites As New Dictionary(Of String, Long)(StringComparer.OrdinalIgnoreCase)

    Public Sub New()
        MyBase.New("KeyboardDet")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.Keys, .Description = "Keyboard Keys", .HasOffsets = True, .CanSend = True})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.KeyboardLevels, .Description = "Main Keyboard Keys", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "KeyboardNo"
    End Sub

    Protected Sub New(ByVal szTableName As String)
        MyBase.New(szTableName)
    End Sub

    ''' <summary>Reads every key of the table into one cache entry a keyboard.</summary>
    Public Overrides Sub Cache()
        Dim colKeyboards As New Dictionary(Of Long, cKeyboardDetCache)
        Dim lWrites As Long = TableWrites(TableName)
        Dim objRs As New cRecordset
        If objRs.Open("SELECT * FROM " & TableName & " ORDER BY KeyboardNo, PageNo, KeyRow, KeyCol", True) Then
            Do While Not objRs.EOF
                Dim objKey As New cKeyboardDetRec
                objKey.InitFromDatabase(objRs)
                If Not colKeyboards.ContainsKey(objKey.m_KeyboardNo) Then colKeyboards(objKey.m_KeyboardNo) = New cKeyboardDetCache With {.m_lKeyboardNo = objKey.m_KeyboardNo}
                colKeyboards(objKey.m_KeyboardNo).Add(objKey)
                objRs.MoveNext()
            Loop
        End If
        objRs.Close()
        SyncLock m_colCaches
            m_colCaches(TableName) = colKeyboards
            m_colCacheWrites(TableName) = lWrites
        End SyncLock
    End Sub

    ''' <summary>Marks the table's keys changed (objKey: a keyboard, or "keyboard,page,row,col"): they are read again on next use.</summary>
    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        SyncLock m_colCaches
            m_colCaches.Remove(TableName)
        End SyncLock
    End Sub

    ''' <summary>The keys of a keyboard, Nothing when it has none.</summary>
    Public Function FindCache(ByVal lKeyboardNo As Long) As cKeyboardDetCache
        Dim colKeyboards As Dictionary(Of Long, cKeyboardDetCache) = Nothing
        Dim lWrites As Long
        SyncLock m_colCaches
            m_colCaches.TryGetValue(TableName, colKeyboards)
            m_colCacheWrites.TryGetValue(TableName, lWrites)
        End SyncLock
        If colKeyboards Is Nothing OrElse lWrites <> TableWrites(TableName) Then
            Cache()
            SyncLock m_colCaches
                colKeyboards = m_colCaches(TableName)
            End SyncLock
        End If
        Dim objKeyboard As cKeyboardDetCache = Nothing
        colKeyboards.TryGetValue(lKeyboardNo, objKeyboard)
        Return objKeyboard
    End Function

    ''' <summary>Opens the keys of a keyboard at a page, column and row (-1 any), in OrderBy's order; True when one is found.</summary>
    Public Overloads Function Find(ByVal lKeyboardNo As Long, ByVal iPage As Integer, ByVal iCol As Integer, ByVal iRow As Integer, ByVal bReadOnly As Boolean) As Boolean
        Return Find(lKeyboardNo, iPage, iCol, iRow, Nothing, bReadOnly)
    End Function

    ''' <summary>The same, only keys of the types given (all types when Nothing).</summary>
    Public Overloads Function Find(ByVal lKeyboardNo As Long, ByVal iPage As Integer, ByVal iCol As Integer, ByVal iRow As Integer, ByVal arrKeyTypes() As Integer, ByVal bReadOnly As Boolean) As Boolean
        Dim arrValues As New List(Of Object) From {lKeyboardNo, iPage, iCol, iRow}
        Dim szSql As String = "SELECT * FROM " & TableName & " WHERE (@p0 < 0 OR KeyboardNo = @p0) AND (@p1 < 0 OR PageNo = @p1) AND (@p2 < 0 OR KeyCol = @p2) AND (@p3 < 0 OR KeyRow = @p3)"
        If arrKeyTypes IsNot Nothing AndAlso arrKeyTypes.Length > 0 Then
            szSql &= " AND KeyType IN (" & String.Join(",", arrKeyTypes.Select(Function(iType, iIndex) "@p" & (iIndex + 4))) & ")"
            arrValues.AddRange(arrKeyTypes.Cast(Of Object))
        End If
        If OrderBy.Length > 0 Then szSql &= " ORDER BY " & OrderBy
        Return Query(szSql, bReadOnly, arrValues.ToArray()) AndAlso Not EOF
    End Function

    ''' <summary>
    ''' Sets up an emulated key: it takes the text, colours and image of the key at the same page, column and
    ''' row of the keyboard it names (its KeyOffset), and carries that key's record for the engine to run.
    ''' </summary>
    Public Sub InitEmulatedKey(ByVal szAppPath As String, ByVal objButton As CustomControl.KeyboardControl.cButton, ByVal iCol As Integer, ByVal iRow As Integer, ByVal iPage As Integer,
                               ByVal bProgramMode As Boolean, ByVal eKeyboardType As cKeyboardHeadRec.eKeyBoardType)
        If objButton Is Nothing Then Return
        Dim objKeyboard As cKeyboardDetCache = New cKeyboardDet().FindCache(objButton.KeyOffset)
        Dim objTarget As cKeyboardDetRec = If(objKeyboard Is Nothing, Nothing, objKeyboard.GetKey(iPage, iCol, iRow))
        objButton.FuncData = objTarget
        If objTarget Is Nothing Then Return
        If bProgramMode OrElse objButton.KeyText.Length = 0 Then objButton.KeyText = objTarget.KeyText
        objButton.ButtonColour = Color.FromArgb(objTarget.m_KeyColour)
        objButton.TextColour = Color.FromArgb(objTarget.m_TextColour)
        If objTarget.m_szImageFileName.Length > 0 Then objButton.SetImageFileName(szAppPath, objTarget.m_szImageFileName)
    End Sub

End Class
