''' <summary>
''' Sends requests to a service URL (the menu manager's item availability among them).
''' </summary>
Public Class cURLSender

    ''' <summary>
    ''' One request to send: its method among others.
    ''' </summary>
    Public Class cSendRequest
        Public m_szContentType As String = String.Empty
        Public m_szData As String = String.Empty
        Public m_szURL As String = String.Empty
        Public m_arrHeaders As EposWebComms.cWebRequest.cHeaderInfo

        Public Enum enumMethod
            ePost
        End Enum

        Public m_eMethod As enumMethod
    End Class

    Private ReadOnly m_arrQueue As New List(Of cSendRequest)
    Private m_objTimer As System.Threading.Timer
    Private m_objWebRequest As EposWebComms.cWebRequest
    Private m_szAppPath As String = String.Empty
    Private m_eLogType As EposDatabase.cLog.eLogType
    Private m_iMaxQueued As Integer
    Private m_bSending As Boolean

    ''' <summary>The send timer is running.</summary>
    Public ReadOnly Property IsRunning As Boolean
        Get
            Return m_objTimer IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Starts sending: every iSeconds the queued requests are sent in order, each allowed
    ''' iTimeOut seconds; one that fails stays queued for the next pass, and the rest wait behind
    ''' it. At most iMaxQueued requests are kept (the oldest go first).
    ''' </summary>
    Public Sub StartTimer(ByVal szAppPath As String, ByVal szVersionString As String, ByVal objThisEcr As EposDatabase.cECRRec, ByVal iTimeOut As Integer, ByVal eLogType As EposDatabase.cLog.eLogType, ByVal iSeconds As Integer, ByVal iMaxQueued As Integer)
        ' Disposing any running timer first means a second StartTimer call replaces the old timer,
        ' so two timers never drain the same queue.
        StopTimer()
        m_szAppPath = szAppPath
        m_eLogType = eLogType
        ' A cap of zero or less becomes 1; before StartTimer runs the cap is 0, and AddRequest
        ' then trims nothing.
        m_iMaxQueued = Math.Max(iMaxQueued, 1)
        m_objWebRequest = New EposWebComms.cWebRequest(szAppPath, szVersionString)
        m_objWebRequest.Terminal = objThisEcr.EcrNo
        ' A timeout of zero or less keeps the cWebRequest's own default.
        If iTimeOut > 0 Then m_objWebRequest.TimeOutSeconds = iTimeOut
        ' For example, iSeconds 0 gives 1000 ms and 30 gives 30000 ms; the first pass runs after
        ' one period, not at start.
        Dim iPeriod As Integer = Math.Max(iSeconds, 1) * 1000
        m_objTimer = New System.Threading.Timer(AddressOf SendQueued, Nothing, iPeriod, iPeriod)
    End Sub

    Public Sub StopTimer()
        If m_objTimer IsNot Nothing Then
            m_objTimer.Dispose()
            m_objTimer = Nothing
        End If
    End Sub

    Public Sub AddRequest(ByVal objRequest As cSendRequest)
        SyncLock m_arrQueue
            m_arrQueue.Add(objRequest)
            ' Trimming drops entries from the front, so with a cap of 3 and 4 queued,
            ' RemoveRange(0, 1) drops the oldest request.
            If m_iMaxQueued > 0 AndAlso m_arrQueue.Count > m_iMaxQueued Then m_arrQueue.RemoveRange(0, m_arrQueue.Count - m_iMaxQueued)
        End SyncLock
    End Sub

    Private Sub SendQueued(ByVal objState As Object)
        ' A tick that arrives while an earlier pass is still posting returns at once, so passes do
        ' not overlap.
        If m_bSending Then Exit Sub
        m_bSending = True
        Try
            Do
                Dim objRequest As cSendRequest
                SyncLock m_arrQueue
                    ' The lock is held only to read the head, so AddRequest is not blocked while a
                    ' post is in progress.
                    If m_arrQueue.Count = 0 Then Exit Do
                    objRequest = m_arrQueue(0)
                End SyncLock
                Dim objHeaders As EposWebComms.cWebRequest.cHeaderInfo = If(objRequest.m_arrHeaders, New EposWebComms.cWebRequest.cHeaderInfo)
                Dim objReply As EposWebComms.cWebRequest.cWebRequestResult = m_objWebRequest.DoPostRequest(objRequest.m_szURL, objHeaders, objRequest.m_szData, objRequest.m_szContentType)
                If objReply.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                    EposDatabase.cLog.Log(m_szAppPath, m_eLogType, "URLSender " & objRequest.m_szURL & " Error: " & objReply.m_szError)
                    ' A failed request stays at the head, and the requests behind it wait until a
                    ' later tick retries it.
                    Exit Do
                End If
                EposDatabase.cLog.Log(m_szAppPath, m_eLogType, "URLSender " & objRequest.m_szURL & " Sent")
                SyncLock m_arrQueue
                    ' The request is removed by reference rather than by index 0, because
                    ' AddRequest may have trimmed it during the post; Remove then finds nothing.
                    m_arrQueue.Remove(objRequest)
                End SyncLock
            Loop
        Catch ex As Exception
            ' An exception ends this pass and leaves the current request queued.
            EposDatabase.cUtilities.DoAssert(ex, m_eLogType, m_szAppPath, "URLSender")
        Finally
            ' Clearing the flag in Finally lets the next tick send again even after an exception.
            m_bSending = False
        End Try
    End Sub

End Class
