Public Class cLastMaster
End Class
