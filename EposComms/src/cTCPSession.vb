''' <summary>
''' The track master's side of one terminal's connection: the numbers it hands out. A terminal
''' with no master (objClient Nothing) makes one for itself, so the same numbering runs locally.
''' </summary>
Public Class cTCPSession

    Private m_szAppPath As String
    Private m_bLogJobs As Boolean

    Public Sub New(ByVal szAppPath As String, ByVal objClient As TcpClient, ByVal bLogJobs As Boolean, ByVal bLogData As Boolean, ByVal objThisEcr As cECRRec)
        m_szAppPath = szAppPath
        m_bLogJobs = bLogJobs
    End Sub

    ''' <summary>
    ''' Issues the next number of counter eType (1 again after lMaxNo when one is given).
    ''' </summary>
    Public Function NextOrderNo(ByVal eType As cControl.ControlTypes, ByVal bLog As Boolean, ByVal lMaxNo As Long) As Long
        Dim lNo As Long = New cControl().NextNumber(eType, lMaxNo)
        If bLog OrElse m_bLogJobs Then cLog.Log(m_szAppPath, cLog.eLogType.eComms, "NextOrderNo " & eType.ToString & " = " & lNo)
        Return lNo
    End Function

    ''' <summary>
    ''' The next free number of a table or tab of kind eType: one past the highest number of that
    ''' kind among the tracks held, live or backup (1 when there is none).
    ''' </summary>
    Public Function NextTabTableSequenceNo(ByVal eType As cTransaction.eTrackType) As Long
        Dim objTracks As New cTrackingMaster
        Dim lMax As Long = 0
        If objTracks.FindAllTracks(False, False, True) Then
            Do While Not objTracks.EOF
                If objTracks.LongValue("TrackType") = CLng(eType) Then lMax = Math.Max(lMax, objTracks.LongValue("Offset"))
                objTracks.MoveNext()
            Loop
        End If
        objTracks.Close()
        If m_bLogJobs Then cLog.Log(m_szAppPath, cLog.eLogType.eComms, "NextTabTableSequenceNo " & eType.ToString & " = " & (lMax + 1))
        Return lMax + 1
    End Function

End Class
