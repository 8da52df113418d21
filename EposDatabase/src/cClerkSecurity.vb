Public Class cClerkSecurity
    Inherits cRecordset
End Class
