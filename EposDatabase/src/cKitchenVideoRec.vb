Public Class cKitchenVideoRec
End Class
