Public Class cClerk
End Class
