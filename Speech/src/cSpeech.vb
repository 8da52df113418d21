''' <summary>
''' The till's speech object: the engine holds one (cEposEngine.m_objSpeech) and speaks a kiosk
''' keyboard's text to the customer. It speaks through the platform's speech synthesizer
''' (System.Speech, on Windows); where the platform has none (Mono) Speak reports so and says
''' nothing.
''' </summary>
Public Class cSpeech
    Private m_objSynthesizer As Object
    Private m_bNoSynthesizer As Boolean

    ''' <summary>Starts saying szText and returns at once; False when there is no speech synthesizer here or the text is empty.</summary>
    Public Function Speak(ByVal szText As String) As Boolean
        If String.IsNullOrEmpty(szText) OrElse m_bNoSynthesizer Then Return False
        Try
            If m_objSynthesizer Is Nothing Then
                Dim objType As Type = Type.GetType("System.Speech.Synthesis.SpeechSynthesizer, System.Speech, Version=4.0.0.0, Culture=neutral, PublicKeyToken=31bf3856ad364e35")
                If objType Is Nothing Then
                    m_bNoSynthesizer = True
                    Return False
                End If
                m_objSynthesizer = Activator.CreateInstance(objType)
            End If
            m_objSynthesizer.SpeakAsyncCancelAll()
            m_objSynthesizer.SpeakAsync(szText)
            Return True
        Catch ex As Exception
            ' The synthesizer failed (no audio device or voice): nothing is said.
            Return False
        End Try
    End Function
End Class
