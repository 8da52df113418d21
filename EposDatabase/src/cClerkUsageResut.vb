Public Class cClerkUsageResut
End Class
