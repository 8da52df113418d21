Public Class cTrackingMaster
End Class
