''' <summary>
''' Queues the notifications the till owes outside ordering and loyalty services (Pepper, 5Loyalty,
''' table codes) about tracks it settles or moves, and reports each one's completion.
''' </summary>
Public Class cTabNotifications

    Public Class TabNotificationArgs
        Inherits EventArgs
        Public Property IsError As Boolean
        Public Property Title As String = String.Empty
        Public Property ErrorMsg As String = String.Empty
    End Class

    ''' <summary>
    ''' Raised when a queued notification has been sent or has failed.
    ''' </summary>
    Public Event onCompleteNotification(ByVal sender As Object, ByVal e As TabNotificationArgs)

    Public Class cPepperNotificationItem
        Public PepperOrderID As String = String.Empty
    End Class

    Public Class c5LoyaltyNotificationItem
        Public m_szOrderOrderID As String = String.Empty
    End Class

    Public Class cTableCodeNotificationItem
        Public m_szOrderOrderID As String = String.Empty
    End Class

    Public Class cOnTransferTrackResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

End Class
