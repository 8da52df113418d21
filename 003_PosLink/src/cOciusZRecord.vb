''' <summary>
''' A command record sent to the card terminal's integration service.
''' </summary>
Public Class cOciusZRecord

    ''' <summary>The command's number (the reader functions: activate, deactivate, read track 2).</summary>
    Public Property Command As Integer

    ''' <summary>The command record: "Z" and the command's number, ending CR LF.</summary>
    Public Function SendString() As String
        Return "Z," & Command & vbCrLf
    End Function

End Class
