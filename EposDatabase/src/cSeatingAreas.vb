Public Class cSeatingAreas
End Class
