Public Class cCCTVDevice
End Class
