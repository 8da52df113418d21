Public Class cProgramKeybDet
    Inherits cRecordset

    Public Sub New()
        MyBase.New("ProgramKeybDet")
    End Sub

End Class
