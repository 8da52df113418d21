' Estimates download speed by timing a GET of a web page and dividing the bytes received by the
' elapsed time. The constructor runs one check at once on the calling thread, and Start runs a
' short series of checks on a worker thread. Each successful check updates LastRecorded and raises
' OnResult, which runs on the worker thread when the check was started that way.
Imports EposWebComms

Public Class cNetworkSppedCheck

    Private m_bRunning As Boolean
    Private m_objThread As Threading.Thread = Nothing

    Private m_dLast As Double

    Public Event OnResult(sender As Object, e As SppedEventArgs)

    Public Class SppedEventArgs
        Inherits System.EventArgs

        Public m_dBytesPerSecond As Double
    End Class

    Public Sub New()
        ' Runs synchronously, so construction waits for one request, and LastRecorded is set
        ' before Start is ever called.
        DoCheck()
    End Sub

    Public Sub Start()
        If m_objThread Is Nothing Then
            m_objThread = New Threading.Thread(AddressOf DoWork)
            m_objThread.Start()
        End If
    End Sub

    Public ReadOnly Property LastRecorded As Double
        Get
            Return m_dLast
        End Get
    End Property

    Private Sub DoCheck()
        Dim objWebRequest As New cWebRequest(mainModule.gblOptions.szAppPath, mainModule.gblOptions.szVersionString)

        Dim objWatch As Stopwatch = Stopwatch.StartNew()
        Dim objResult = objWebRequest.DoGETRequest("https://www.google.com", Nothing, String.Empty, String.Empty)
        objWatch.Stop()

        If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError AndAlso objResult.m_arrBytes IsNot Nothing Then
            If objWatch.Elapsed.TotalSeconds > 0.0 Then
                Dim objPayload As New SppedEventArgs
                ' The value is in kilobytes per second to two decimals: 50,000 bytes in 0.25 s
                ' gives 200,000 bytes per second, reported as 200.
                objPayload.m_dBytesPerSecond = objResult.m_arrBytes.Length / objWatch.Elapsed.TotalSeconds
                objPayload.m_dBytesPerSecond = objPayload.m_dBytesPerSecond * 0.001
                objPayload.m_dBytesPerSecond = Math.Round(objPayload.m_dBytesPerSecond, 2)
                m_dLast = objPayload.m_dBytesPerSecond

                RaiseEvent OnResult(Me, objPayload)
            End If
        End If
    End Sub

    Public Sub DoWork()
        m_bRunning = True

        Dim iCount As Integer = 0

        While m_bRunning
            DoCheck()
            System.Threading.Thread.Sleep(500)
            ' iCount reaches 6 after six passes, so the loop performs seven checks about half a
            ' second apart unless Close clears the flag sooner.
            If iCount > 5 Then
                m_bRunning = False
            Else
                iCount += 1
            End If
        End While

        m_bRunning = False
        ' Cleared so that Start can launch a new series once this one ends.
        m_objThread = Nothing
    End Sub

    Public Sub Close()
        ' The worker stops after the check and sleep in progress; the thread is not interrupted.
        m_bRunning = False
    End Sub

End Class
