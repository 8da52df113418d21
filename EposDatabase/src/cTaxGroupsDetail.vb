Public Class cTaxGroupsDetail
    Inherits cRecordset
End Class
