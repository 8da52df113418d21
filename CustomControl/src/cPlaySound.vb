''' <summary>
''' Plays a sound file (WAV) on a background thread: once, a given number of times, or (repeat
''' with no count) until StopSound.
''' </summary>
Public Class cPlaySound

    Private m_objPlayer As System.Media.SoundPlayer = Nothing
    Private m_objThread As Threading.Thread = Nothing
    Private m_bStop As Boolean = False
    Private ReadOnly m_objLock As New Object

    Public Sub StartSound(ByVal szFileName As String, ByVal bRepeat As Boolean, ByVal iRepeatTimes As Integer)
        StopSound()
        If String.IsNullOrEmpty(szFileName) OrElse Not IO.File.Exists(szFileName) Then Exit Sub
        Dim iTimes As Integer = If(bRepeat, iRepeatTimes, 1)
        SyncLock m_objLock
            m_bStop = False
            m_objPlayer = New System.Media.SoundPlayer(szFileName)
            Dim objPlayer As System.Media.SoundPlayer = m_objPlayer
            m_objThread = New Threading.Thread(Sub() PlayLoop(objPlayer, iTimes))
            m_objThread.IsBackground = True
            m_objThread.Start()
        End SyncLock
    End Sub

    ''' <summary>Plays the sound iTimes times; 0 or less plays it until StopSound.</summary>
    Private Sub PlayLoop(ByVal objPlayer As System.Media.SoundPlayer, ByVal iTimes As Integer)
        Dim iPlayed As Integer = 0
        Try
            While Not m_bStop AndAlso (iTimes <= 0 OrElse iPlayed < iTimes)
                objPlayer.PlaySync()
                iPlayed += 1
            End While
        Catch ex As Exception
            ' The file is not a sound this machine can play: nothing is heard.
        End Try
    End Sub

    Public Sub StopSound()
        SyncLock m_objLock
            m_bStop = True
            If m_objPlayer IsNot Nothing Then
                m_objPlayer.Stop()
                m_objPlayer.Dispose()
                m_objPlayer = Nothing
            End If
            m_objThread = Nothing
        End SyncLock
    End Sub

End Class
