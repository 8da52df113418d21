Public Class cReportsKeybDet
End Class
