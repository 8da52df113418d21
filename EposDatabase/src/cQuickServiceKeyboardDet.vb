''' <summary>The keys of the quick service keyboards (QuickServiceKeyboardDet table, the columns of KeyboardDet).</summary>
Public Class cQuickServiceKeyboardDet
    Inherits cKeyboardDet

    Public Sub New()
        MyBase.New("QuickServiceKeyboardDet")
    End Sub

End Class
