Public Class cPriceLevelRestrictions
End Class
