Public Class cTaxGroupsHeader

    Public Class cTaxGroupsHeaderRec
    End Class

End Class
