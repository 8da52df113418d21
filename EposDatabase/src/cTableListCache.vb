''' <summary>
''' The rows of a detail table held in memory as lists of records, one list a parent key (a scheme, a
''' stamp card ...): read in full on first use and read again after Clear.
''' </summary>
Public Class cTableListCache(Of TRec As New)

    Private ReadOnly m_fnTable As Func(Of cRecordset)
    Private ReadOnly m_fnParent As Func(Of TRec, Long)
    Private ReadOnly m_fnRead As Action(Of TRec, cRecordset)
    Private m_colLists As Dictionary(Of Long, List(Of TRec))

    ''' <param name="fnTable">A new recordset of the table.</param>
    ''' <param name="fnParent">The parent key of a record read.</param>
    ''' <param name="fnRead">Fills a record from the current row.</param>
    Public Sub New(ByVal fnTable As Func(Of cRecordset), ByVal fnParent As Func(Of TRec, Long), ByVal fnRead As Action(Of TRec, cRecordset))
        m_fnTable = fnTable
        m_fnParent = fnParent
        m_fnRead = fnRead
    End Sub

    Private Function Load() As Dictionary(Of Long, List(Of TRec))
        Dim colLists As New Dictionary(Of Long, List(Of TRec))
        Dim objRs As cRecordset = m_fnTable()
        If objRs.Find(String.Empty, True) Then
            Do While Not objRs.EOF
                Dim objRec As New TRec
                m_fnRead(objRec, objRs)
                Dim lParent As Long = m_fnParent(objRec)
                If Not colLists.ContainsKey(lParent) Then colLists(lParent) = New List(Of TRec)
                colLists(lParent).Add(objRec)
                objRs.MoveNext()
            Loop
        End If
        objRs.Close()
        m_colLists = colLists
        Return colLists
    End Function

    ''' <summary>The records of the parent (an empty list when it has none). Callers must not change it.</summary>
    Public Function Find(ByVal lParent As Long) As List(Of TRec)
        Dim colLists As Dictionary(Of Long, List(Of TRec)) = m_colLists
        If colLists Is Nothing Then colLists = Load()
        Dim arrRecs As List(Of TRec) = Nothing
        If colLists.TryGetValue(lParent, arrRecs) Then Return arrRecs
        Return New List(Of TRec)
    End Function

    ''' <summary>Marks the cache changed: the next use reads the table again.</summary>
    Public Sub Clear()
        m_colLists = Nothing
    End Sub

End Class
