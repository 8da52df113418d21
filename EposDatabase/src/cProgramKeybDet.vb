Public Class cProgramKeybDet
End Class
