Public Class cSeatingAreasRec
End Class
