''' <summary>The lines of the macros: by macro and line number, the kind of key and what it presses.</summary>
Public Class cMacroDet
    Inherits cRecordset

    Public Sub New()
        MyBase.New("MacroDet")
    End Sub

End Class
