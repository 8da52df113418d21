Public Class cTaxGroupsHeader
End Class
