''' <summary>
''' The till's speech object: the engine holds one (cEposEngine.m_objSpeech).
''' </summary>
Public Class cSpeech

End Class
