Public Class cDRSValues
    Inherits cRecordset

    Public Sub New()
        MyBase.New("DRSValues")
    End Sub

End Class
