''' <summary>The keys of the programming keyboards (ProgramKeybDet table, the columns of KeyboardDet).</summary>
Public Class cProgramKeybDet
    Inherits cKeyboardDet

    Public Sub New()
        MyBase.New("ProgramKeybDet")
    End Sub

End Class
