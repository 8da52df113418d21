Public Class cTimeRestrictions
End Class
