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

    Private Shared Sub Beep(ByVal iFrequency As Integer, ByVal iDuration As Integer)
        Try
            Console.Beep(Math.Max(37, Math.Min(32767, iFrequency)), Math.Max(1, iDuration))
        Catch ex As Exception
            ' No speaker on this machine: the tone is skipped.
        End Try
    End Sub
End Class
