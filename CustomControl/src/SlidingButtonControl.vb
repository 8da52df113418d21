Public Class SlidingButtonControl
    Inherits UserControl
    Public Class SlidingButtonEventArgs
        Inherits EventArgs
        Public Property Button As cSlidingButton
    End Class

    Public Class cSlidingButton
        Public m_bHilight As Boolean
        Public m_objItemData As Object
        Public m_szKeyText As String
    End Class

    Public Event OnButtonClick(ByVal sender As Object, ByVal e As SlidingButtonEventArgs)

    Public Sub New()
    End Sub

    Public Sub New(ByVal objContainer As System.ComponentModel.IContainer)
        Me.New()
        objContainer.Add(Me)
    End Sub
End Class
