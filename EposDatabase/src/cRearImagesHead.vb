Public Class cRearImagesHead
    Inherits cRecordset

    Public Sub New()
        MyBase.New("RearImagesHead")
    End Sub

End Class
