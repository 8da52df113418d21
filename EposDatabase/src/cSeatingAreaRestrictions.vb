Public Class cSeatingAreaRestrictions
End Class
