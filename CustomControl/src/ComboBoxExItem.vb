Public Class ComboBoxExItem
    Public Property ItemData As Integer
    Public Property ItemData2 As Integer
    Public m_bSelected As Boolean
    Public m_iButton As Integer
    Public m_objItemData As Boolean
    Public m_szDescription As String
    Public Property ToStringCol As Integer
End Class
