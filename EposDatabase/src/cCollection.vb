''' <summary>Values by text key (keys compared without case), listed in the order they were added.</summary>
Public Class cCollection

    Private ReadOnly m_colItems As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly m_arrKeys As New List(Of String)

    ''' <summary>Adds the value under the key; a key already held takes the new value in its place.</summary>
    Public Sub AddItem(ByVal szKey As String, ByVal objValue As Object)
        If Not m_colItems.ContainsKey(szKey) Then m_arrKeys.Add(szKey)
        m_colItems(szKey) = objValue
    End Sub

    Public Function Contains(ByVal szKey As String) As Boolean
        Return szKey IsNot Nothing AndAlso m_colItems.ContainsKey(szKey)
    End Function

    ''' <summary>The value under the key, or Nothing.</summary>
    Public Function Item(ByVal szKey As String) As Object
        Dim objValue As Object = Nothing
        If szKey IsNot Nothing Then m_colItems.TryGetValue(szKey, objValue)
        Return objValue
    End Function

    ''' <summary>The value at a position (0 the first added), or Nothing past the end.</summary>
    Public Function Item(ByVal iIndex As Integer) As Object
        If iIndex < 0 OrElse iIndex >= m_arrKeys.Count Then Return Nothing
        Return m_colItems(m_arrKeys(iIndex))
    End Function

    ''' <summary>The key at a position (0 the first added), or Nothing past the end.</summary>
    Public Function GetKey(ByVal iIndex As Integer) As String
        If iIndex < 0 OrElse iIndex >= m_arrKeys.Count Then Return Nothing
        Return m_arrKeys(iIndex)
    End Function

    Public Sub Remove(ByVal szKey As String)
        If Not Contains(szKey) Then Return
        m_colItems.Remove(szKey)
        m_arrKeys.RemoveAt(m_arrKeys.FindIndex(Function(sz) String.Equals(sz, szKey, StringComparison.OrdinalIgnoreCase)))
    End Sub

    Public Sub Clear()
        m_colItems.Clear()
        m_arrKeys.Clear()
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return m_arrKeys.Count
        End Get
    End Property

    ''' <summary>The values in the order they were added (a copy: the collection may change while it is walked).</summary>
    Public Function Items() As ArrayList
        Return New ArrayList(m_arrKeys.Select(Function(sz) m_colItems(sz)).ToList)
    End Function

End Class
