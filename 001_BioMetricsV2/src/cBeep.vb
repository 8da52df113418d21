' Sounds a tone with the stored frequency and duration on a new thread, so the caller returns at
' once.
Imports System.Threading
Imports BioMetricsV2.NativeMethods

Public Class cBeep
    Private m_dwFreq As Integer
    Private m_dwDuration As Integer

    ''' <summary>
    ''' Errors are swallowed because an exception escaping a worker thread would end the process.
    ''' </summary>
    Private Sub DoWork()
        Try
            BeepAPI(m_dwFreq, m_dwDuration)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub DoBeep()
        Dim threadX As Thread = New Thread(AddressOf DoWork)
        threadX.Start()
    End Sub

    Sub New(dwFreq As Integer, dwDuration As Integer)
        m_dwFreq = dwFreq
        m_dwDuration = dwDuration
    End Sub
End Class
