Partial Public Class TriStateTreeViewEx

    ''' <summary>
    ''' A text column shown beside the node text: its number, its start position and whether it is
    ''' shown.
    ''' </summary>
    Public Class TriStateTreeCol
        Public m_iCol As Integer
        Public m_iPosition As Integer
        Public m_bVisible As Boolean

        Public Sub New(ByVal iCol As Integer, ByVal iPosition As Integer, ByVal bVisible As Boolean)
            m_iCol = iCol
            m_iPosition = iPosition
            m_bVisible = bVisible
        End Sub
    End Class

End Class
