''' <summary>
''' Proximity card readers the till's keyboard input listens to; OnCardRead carries the card text.
''' </summary>
Public Class cProximityReaders

    Public Class cConnectResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    Public Event OnCardRead(ByVal sender As Object, ByVal szCardData As String)

End Class

''' <summary>
''' The magnetic-stripe reader of a Zonal terminal.
''' </summary>
Public Class cZonalMagReader

    ''' <summary>One read: tracks 1 to 3 (index 0 to 2), empty where the card had none.</summary>
    Public Class cTrackResult
        Public m_arrTrackData() As String = {String.Empty, String.Empty, String.Empty}

        Public ReadOnly Property HasData As Boolean
            Get
                Return m_arrTrackData.Any(Function(t) Not String.IsNullOrEmpty(t))
            End Get
        End Property
    End Class

End Class

''' <summary>
''' The magnetic-stripe reader of a Sharp UP-X500 terminal.
''' </summary>
Public Class cSharpX500MagReader

    ''' <summary>One read: tracks 1 to 3 (index 0 to 2), each with its data.</summary>
    Public Class cTrackResult
        Public Class cTrackData
            Public m_szData As String = String.Empty
        End Class

        Public m_bHasData As Boolean
        Public m_arrTrackData() As cTrackData = {New cTrackData, New cTrackData, New cTrackData}
    End Class

End Class

''' <summary>
''' The reader port of a Timex terminal.
''' </summary>
Public Class cTimex

    Public Class cOpenPortResult
        Public m_bError As Boolean
        Public m_iPortNum As Integer
        Public m_iPortType As Integer
        Public m_szError As String = String.Empty
        Public m_szSerialNo As String = String.Empty
    End Class

    Public Class cReadPortResult
        Public m_bDallasKeyOff As Boolean
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_szReturn As String = String.Empty
    End Class

End Class
