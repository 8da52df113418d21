Public Class cTaxGroupsDetail
    Inherits cRecordset

    Public Sub New()
        MyBase.New("TaxGroupsDetail")
    End Sub

End Class
