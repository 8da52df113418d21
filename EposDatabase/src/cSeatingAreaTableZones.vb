Public Class cSeatingAreaTableZones
End Class
