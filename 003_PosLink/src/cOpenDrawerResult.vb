Partial Public Class cCashDraw2

    ''' <summary>
    ''' Outcome of one attempt to fire a cash drawer.
    ''' </summary>
    Public Class cOpenDrawerResult
        Public Property DrawerOpened As Boolean
        Public Property ErrorDescription As String = String.Empty
    End Class

End Class
