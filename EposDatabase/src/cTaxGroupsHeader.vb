Public Class cTaxGroupsHeader
    Inherits cRecordset

    Public Class cTaxGroupsHeaderRec
    End Class

End Class
