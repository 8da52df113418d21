Public Class cWIFIAccessPoints
End Class
