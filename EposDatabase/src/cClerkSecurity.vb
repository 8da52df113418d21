Public Class cClerkSecurity
End Class
