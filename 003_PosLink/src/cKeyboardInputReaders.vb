''' <summary>
''' Proximity card readers the till's keyboard input listens to; OnCardRead carries the card text.
''' </summary>
Public Class cProximityReaders

    Public Class cConnectResult
    End Class

    Public Event OnCardRead(ByVal sender As Object, ByVal szCardData As String)

End Class

''' <summary>
''' The magnetic-stripe reader of a Zonal terminal.
''' </summary>
Public Class cZonalMagReader

    Public Class cTrackResult
    End Class

End Class

''' <summary>
''' The magnetic-stripe reader of a Sharp UP-X500 terminal.
''' </summary>
Public Class cSharpX500MagReader

    Public Class cTrackResult
    End Class

End Class

''' <summary>
''' The reader port of a Timex terminal.
''' </summary>
Public Class cTimex

    Public Class cOpenPortResult
    End Class

    Public Class cReadPortResult
    End Class

End Class
