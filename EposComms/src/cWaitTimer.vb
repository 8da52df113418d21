Public Class cWaitTimer
End Class
