Public Class Sounds
    ''' <summary>Sounds a tone of the given pitch (Hz) and length (ms); with bAsync the caller does not wait.</summary>
    Public Shared Sub DoBeep(ByVal iFrequency As Integer, ByVal iDuration As Integer, ByVal bAsync As Boolean)
        If bAsync Then
            Threading.ThreadPool.QueueUserWorkItem(Sub(o) Beep(iFrequency, iDuration))
        Else
            Beep(iFrequency, iDuration)
        End If
    End Sub

    ''' <summary>Sounds the error tone iCount times.</summary>
    Public Shared Sub DoErrorBeep(ByVal iCount As Integer)
        Threading.ThreadPool.QueueUserWorkItem(
            Sub(o)
                For iLoop As Integer = 1 To iCount
                    Beep(400, 150)
                    Threading.Thread.Sleep(50)
                Next
            End Sub)
    End Sub

    Private Shared m_objClick As IO.MemoryStream
    Private Shared m_objClickPlayer As Media.SoundPlayer

    ''' <summary>
    ''' The sound a key press makes, as a WAV stream in memory (a short 1 kHz tone: the till ships
    ''' no sound file for it). It is made once, on the first call, and kept for KeyClick.
    ''' </summary>
    Public Shared Function GetSoundStream() As IO.Stream
        SyncLock GetType(Sounds)
            If m_objClick Is Nothing Then
                Const RATE As Integer = 22050
                Dim iSamples As Integer = RATE * 30 \ 1000
                m_objClick = New IO.MemoryStream()
                Dim objWriter As New IO.BinaryWriter(m_objClick)
                objWriter.Write(Text.Encoding.ASCII.GetBytes("RIFF")) : objWriter.Write(36 + iSamples * 2)
                objWriter.Write(Text.Encoding.ASCII.GetBytes("WAVEfmt ")) : objWriter.Write(16) : objWriter.Write(CShort(1)) : objWriter.Write(CShort(1))
                objWriter.Write(RATE) : objWriter.Write(RATE * 2) : objWriter.Write(CShort(2)) : objWriter.Write(CShort(16))
                objWriter.Write(Text.Encoding.ASCII.GetBytes("data")) : objWriter.Write(iSamples * 2)
                For iSample As Integer = 0 To iSamples - 1
                    objWriter.Write(CShort(Math.Sin(2 * Math.PI * 1000 * iSample / RATE) * 8000))
                Next
                objWriter.Flush()
                m_objClick.Position = 0
                m_objClickPlayer = New Media.SoundPlayer(m_objClick)
            End If
            Return m_objClick
        End SyncLock
    End Function

    Private Shared ReadOnly m_objHasSoundDevice As New Lazy(Of Boolean)(AddressOf FindSoundDevice)

    ''' <summary>
    ''' Whether this machine has a sound device to play on: Windows always has its wave output; elsewhere a
    ''' sound card's playback device (/dev/snd/pcm...p) must be there, as the player, given none, never ends
    ''' and keeps the pool thread it plays on.
    ''' </summary>
    Private Shared Function FindSoundDevice() As Boolean
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then Return True
        Try
            Return IO.Directory.Exists("/dev/snd") AndAlso IO.Directory.GetFiles("/dev/snd", "pcm*p").Length > 0
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Plays the key press sound (see GetSoundStream); with no sound device it is skipped.</summary>
    Friend Shared Sub KeyClick()
        If Not m_objHasSoundDevice.Value Then Return
        GetSoundStream()
        Try
            m_objClick.Position = 0
            m_objClickPlayer.Play()
        Catch ex As Exception
            ' The device would not play: the click is skipped.
        End Try
    End Sub

    Private Shared Sub Beep(ByVal iFrequency As Integer, ByVal iDuration As Integer)
        Try
            Console.Beep(Math.Max(37, Math.Min(32767, iFrequency)), Math.Max(1, iDuration))
        Catch ex As Exception
            ' No speaker on this machine: the tone is skipped.
        End Try
    End Sub
End Class
