Public Class cMainMenuKeybDet
End Class
