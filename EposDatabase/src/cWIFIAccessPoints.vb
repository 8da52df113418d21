Public Class cWIFIAccessPoints
    Inherits cRecordset

    Public Sub New()
        MyBase.New("WIFIAccessPoints")
    End Sub

End Class
