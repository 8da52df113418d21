Public Class cOposRes
End Class
