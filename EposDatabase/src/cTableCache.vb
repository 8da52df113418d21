''' <summary>
''' The rows of one table held in memory as records, by key: read in full on first use and read again
''' after Clear (a table's RemoveCacheRec) marks them changed, or after a recordset has written rows of the
''' table (a programming screen's save), so a row saved is served as it was saved. A table class keeps one,
''' shared by all its recordsets. Numeric keys are kept as Long, so a key passed as text finds the same record.
''' </summary>
Public Class cTableCache(Of TRec As New)

    Private ReadOnly m_fnTable As Func(Of cRecordset)
    Private ReadOnly m_fnKey As Func(Of TRec, Object)
    Private ReadOnly m_fnRead As Action(Of TRec, cRecordset)
    Private ReadOnly m_bTextKey As Boolean
    Private m_colRecs As SortedList
    Private m_szTable As String = String.Empty
    Private m_lTableWrites As Long

    ''' <param name="fnTable">A new recordset of the table.</param>
    ''' <param name="fnKey">The key of a record read.</param>
    ''' <param name="fnRead">Fills a record from the current row.</param>
    Public Sub New(ByVal fnTable As Func(Of cRecordset), ByVal fnKey As Func(Of TRec, Object), ByVal fnRead As Action(Of TRec, cRecordset), Optional ByVal bTextKey As Boolean = False)
        m_fnTable = fnTable
        m_fnKey = fnKey
        m_fnRead = fnRead
        m_bTextKey = bTextKey
    End Sub

    Private Function Key(ByVal objKey As Object) As Object
        If m_bTextKey Then Return If(objKey Is Nothing, String.Empty, objKey.ToString())
        If objKey Is Nothing OrElse Not IsNumeric(objKey) Then Return 0L
        Return CLng(objKey)
    End Function

    ''' <summary>Reads every row of the table (in its OrderBy order) into the cache.</summary>
    Public Function Load() As SortedList
        Dim colRecs As New SortedList
        Dim objRs As cRecordset = m_fnTable()
        m_szTable = objRs.TableName
        m_lTableWrites = cRecordset.TableWrites(m_szTable)
        If objRs.Find(String.Empty, True) Then
            Do While Not objRs.EOF
                Dim objRec As New TRec
                m_fnRead(objRec, objRs)
                colRecs(Key(m_fnKey(objRec))) = objRec
                objRs.MoveNext()
            Loop
        End If
        objRs.Close()
        m_colRecs = colRecs
        Return colRecs
    End Function

    ''' <summary>The records by key, read when the cache is empty. Callers must not change it.</summary>
    Public ReadOnly Property Items() As SortedList
        Get
            Dim colRecs As SortedList = m_colRecs
            If colRecs Is Nothing OrElse cRecordset.TableWrites(m_szTable) <> m_lTableWrites Then colRecs = Load()
            Return colRecs
        End Get
    End Property

    ''' <summary>The record of objKey, or Nothing when the table holds none.</summary>
    Public Function Find(ByVal objKey As Object) As TRec
        Dim colRecs As SortedList = Items
        Dim objK As Object = Key(objKey)
        If colRecs.ContainsKey(objK) Then Return CType(colRecs(objK), TRec)
        Return Nothing
    End Function

    ''' <summary>Marks the cache changed: the next use reads the table again.</summary>
    Public Sub Clear()
        m_colRecs = Nothing
    End Sub

    ''' <summary>A copy of the records in key order.</summary>
    Public Function Sorted() As SortedList
        Return New SortedList(Items)
    End Function

    ''' <summary>A copy of the records by key.</summary>
    Public Function ToHashtable() As Hashtable
        Return New Hashtable(Items)
    End Function

End Class
