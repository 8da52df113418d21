Public Class cCustomerInfo

    Public Class cDietRequirementsRec
    End Class

End Class
