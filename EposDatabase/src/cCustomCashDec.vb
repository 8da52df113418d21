''' <summary>The custom cash declaration lines: a description, the media it counts, and a factor or an entry by value.</summary>
Public Class cCustomCashDec
    Inherits cRecordset

    Public Sub New()
        MyBase.New("CustomCashDec")
    End Sub

End Class
