Public Class cReportsKeybDet
    Inherits cRecordset

    Public Sub New()
        MyBase.New("ReportsKeybDet")
    End Sub

End Class
