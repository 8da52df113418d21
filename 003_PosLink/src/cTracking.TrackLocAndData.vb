Partial Public Class cTracking

    ''' <summary>
    ''' A track's location together with its data, as the track selection lists them.
    ''' </summary>
    Public Class cTrackLocAndData
    End Class

End Class
