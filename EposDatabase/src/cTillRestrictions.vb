Public Class cTillRestrictions
End Class
