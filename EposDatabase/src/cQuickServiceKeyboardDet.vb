Public Class cQuickServiceKeyboardDet
    Inherits cRecordset

    Public Sub New()
        MyBase.New("QuickServiceKeyboardDet")
    End Sub

End Class
