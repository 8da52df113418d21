''' <summary>
''' A reply from a terminal's TCP server: its status and its data, whose fields are separated by
''' line feeds.
''' </summary>
Public Class cTCPDataBuffer2

    Public Enum StatusTypes
        eOK = 0
        eStatusOK = 0
        OK = 0
        eError = 1
        eNoReply = 2
    End Enum

    Public Status As StatusTypes = StatusTypes.eNoReply
    Public DataString As String = String.Empty

    ''' <summary>The fields of the data.</summary>
    Public Function GetDataArray() As String()
        Return DataString.Split(ControlChars.Lf)
    End Function

    Public ReadOnly Property DataArray() As String()
        Get
            Return GetDataArray()
        End Get
    End Property

    ''' <summary>
    ''' Field iIndex of the data, or an empty string past its end.
    ''' </summary>
    Public Function GetDataArrayValue(ByVal iIndex As Integer) As String
        Dim arrFields() As String = GetDataArray()
        If iIndex < 0 OrElse iIndex >= arrFields.Length Then Return String.Empty
        Return arrFields(iIndex)
    End Function

End Class
