Public Class cTaxGroupsDetail
End Class
