Public Class cTrackMasterRec
End Class
