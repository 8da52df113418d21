Public Class cSeatingAreaRestrictions

    Public Class cIsAllowedResult
    End Class

End Class
