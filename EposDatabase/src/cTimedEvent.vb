Public Class cTimedEvent
End Class
