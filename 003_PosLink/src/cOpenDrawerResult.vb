Partial Public Class cCashDraw2

    ''' <summary>
    ''' Outcome of one attempt to fire a cash drawer.
    ''' </summary>
    Public Class cOpenDrawerResult
        Public Property DrawerOpened As Boolean
        Public Property ErrorDescription As String = String.Empty
        ''' <summary>The device's comms mode has no way to fire a drawer here.</summary>
        Public Property NotSupported As Boolean
    End Class

End Class
