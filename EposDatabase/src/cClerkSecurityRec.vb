Public Class cClerkSecurityRec
End Class
