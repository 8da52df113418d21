''' <summary>
''' The LiveStore web interface that the till's engine sends its XML files to.
''' </summary>
Public Class cLiveStore

    Public Class cSendXMLResult
    End Class

End Class
