''' <summary>
''' A command record sent to the card terminal's integration service.
''' </summary>
Public Class cOciusZRecord
End Class
