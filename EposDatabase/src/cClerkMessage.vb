Public Class cClerkMessage
End Class
