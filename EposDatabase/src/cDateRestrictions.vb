Public Class cDateRestrictions
End Class
