''' <summary>
''' The rows of one table held in memory grouped under a key: one head record a key, to which each row of that key
''' is added (a PLU's allergens, its variants, its prices at a level). Read in full on first use and read again after
''' Clear, or after a recordset has written rows of the table (a programming screen's save). A table class keeps one,
''' shared by all its recordsets.
''' </summary>
Public Class cGroupedTableCache(Of TKey, THead As New)

    Private ReadOnly m_objLock As New Object
    Private ReadOnly m_fnTable As Func(Of cRecordset)
    Private ReadOnly m_fnKey As Func(Of cRecordset, TKey)
    Private ReadOnly m_fnAdd As Action(Of THead, cRecordset)
    Private m_colHeads As Dictionary(Of TKey, THead)
    Private m_szTable As String = String.Empty
    Private m_lTableWrites As Long

    ''' <param name="fnTable">A new recordset of the table.</param>
    ''' <param name="fnKey">The key of the current row.</param>
    ''' <param name="fnAdd">Adds the current row to its head (a new head on the key's first row).</param>
    Public Sub New(ByVal fnTable As Func(Of cRecordset), ByVal fnKey As Func(Of cRecordset, TKey), ByVal fnAdd As Action(Of THead, cRecordset))
        m_fnTable = fnTable
        m_fnKey = fnKey
        m_fnAdd = fnAdd
    End Sub

    ''' <summary>Reads every row of the table again (in its OrderBy order) into the heads.</summary>
    Public Sub Load()
        Dim colHeads As New Dictionary(Of TKey, THead)
        Dim objRs As cRecordset = m_fnTable()
        m_szTable = objRs.TableName
        m_lTableWrites = cRecordset.TableWrites(m_szTable)
        If objRs.Find(String.Empty, True) Then
            Do While Not objRs.EOF
                Dim objKey As TKey = m_fnKey(objRs)
                Dim objHead As THead = Nothing
                If Not colHeads.TryGetValue(objKey, objHead) Then
                    objHead = New THead
                    colHeads(objKey) = objHead
                End If
                m_fnAdd(objHead, objRs)
                objRs.MoveNext()
            Loop
        End If
        objRs.Close()
        SyncLock m_objLock
            m_colHeads = colHeads
        End SyncLock
    End Sub

    ''' <summary>The head of objKey, or Nothing when the table has no row of it; reads the table when the cache is empty.</summary>
    Public Function Find(ByVal objKey As TKey) As THead
        Dim objHead As THead = Nothing
        SyncLock m_objLock
            If m_colHeads Is Nothing OrElse cRecordset.TableWrites(m_szTable) <> m_lTableWrites Then Load()
            m_colHeads.TryGetValue(objKey, objHead)
        End SyncLock
        Return objHead
    End Function

    ''' <summary>Makes objHead the cached head of objKey (when the cache is read).</summary>
    Public Sub Put(ByVal objKey As TKey, ByVal objHead As THead)
        SyncLock m_objLock
            If m_colHeads IsNot Nothing Then m_colHeads(objKey) = objHead
        End SyncLock
    End Sub

    ''' <summary>Marks the cache changed: the next use reads the table again.</summary>
    Public Sub Clear()
        SyncLock m_objLock
            m_colHeads = Nothing
        End SyncLock
    End Sub

End Class
