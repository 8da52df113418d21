''' <summary>The keys of one keyboard, by place: the key "PPPPRRRRCCCC" of page, row and column sorts in that order.</summary>
Public Class cKeyboardDetCache

    Public m_lKeyboardNo As Long
    Public m_CollPages As New Dictionary(Of String, cKeyboardDetRec)

    Public ReadOnly Property HasKeys() As Boolean
        Get
            Return m_CollPages.Count > 0
        End Get
    End Property

    Public Sub Add(ByVal objKey As cKeyboardDetRec)
        m_CollPages(objKey.m_PageNo.ToString("0000") & objKey.m_KeyRow.ToString("0000") & objKey.m_KeyCol.ToString("0000")) = objKey
    End Sub

    ''' <summary>The key at a place, Nothing when there is none.</summary>
    Public Function GetKey(ByVal iPage As Integer, ByVal iCol As Integer, ByVal iRow As Integer) As cKeyboardDetRec
        Dim objKey As cKeyboardDetRec = Nothing
        m_CollPages.TryGetValue(iPage.ToString("0000") & iRow.ToString("0000") & iCol.ToString("0000"), objKey)
        Return objKey
    End Function

End Class
