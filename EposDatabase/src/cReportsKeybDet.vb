''' <summary>The keys of the reports keyboards (ReportsKeybDet table, the columns of KeyboardDet).</summary>
Public Class cReportsKeybDet
    Inherits cKeyboardDet

    Public Sub New()
        MyBase.New("ReportsKeybDet")
    End Sub

End Class
