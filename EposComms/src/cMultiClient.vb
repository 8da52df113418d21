''' <summary>
''' Sends one TCP job to a list of tills at once. Each till's exchange is announced by OnScanStart
''' and OnScanComplete; AllComplete follows when every exchange has ended.
''' </summary>
Public Class cMultiClient
    Public Event OnScanStart(ByVal sender As Object, ByVal e As ScanEventArgs)
    Public Event OnScanComplete(ByVal sender As Object, ByVal e As ScanEventArgs)
    Public Event AllComplete(ByVal sender As Object, ByVal bError As Boolean, ByVal szError As String)

    Private m_szAppPath As String
    Private m_objThisEcr As cECRRec
    Private m_eJobCode As cTCPServer2.IRCJobTypes
    Private m_szData As String
    Private m_iTimeOut As Integer
    Private m_bAborted As Boolean

    Public Class ScanEventArgs
        Inherits EventArgs

        Public m_objClient As cScanJob

        Public Sub New(ByVal objClient As cScanJob)
            m_objClient = objClient
        End Sub
    End Class

    ''' <summary>The job as sent to one till, and its answer once IsComplete.</summary>
    Public Class cScanJob
        Public IPAddress As String
        Public JobCode As cTCPServer2.IRCJobTypes
        Public IsComplete As Boolean
        Public HasError As Boolean
        Public Result As cTCPDataBuffer2
    End Class

    Public Sub New(ByVal szAppPath As String, ByVal objThisEcr As cECRRec, ByVal eJobCode As cTCPServer2.IRCJobTypes, ByVal szData As String, ByVal iTimeOut As Integer)
        m_szAppPath = szAppPath
        m_objThisEcr = objThisEcr
        m_eJobCode = eJobCode
        m_szData = szData
        m_iTimeOut = iTimeOut
    End Sub

    ''' <summary>
    ''' Sends the job to every address in arrIPs (not to szTillIP, this till's own) at once, each
    ''' waiting up to iTimeOut seconds, and returns when all have answered or given up.
    ''' </summary>
    Public Sub Run(ByVal arrIPs As ArrayList, ByVal iTimeOut As Integer, ByVal szTillIP As String)
        m_bAborted = False
        Dim arrThreads As New List(Of Thread)
        If arrIPs IsNot Nothing Then
            For Each szIP As String In arrIPs
                If szIP = szTillIP Then Continue For
                Dim objJob As New cScanJob
                objJob.IPAddress = szIP
                objJob.JobCode = m_eJobCode
                Dim objThread As New Thread(Sub() Scan(objJob, iTimeOut))
                objThread.IsBackground = True
                arrThreads.Add(objThread)
                objThread.Start()
            Next
        End If
        For Each objThread As Thread In arrThreads
            objThread.Join()
        Next
        RaiseEvent AllComplete(Me, m_bAborted, If(m_bAborted, "Aborted", String.Empty))
    End Sub

    ''' <summary>Answers that have not come yet are not waited for.</summary>
    Public Sub Abort()
        m_bAborted = True
    End Sub

    Private Sub Scan(ByVal objJob As cScanJob, ByVal iTimeOut As Integer)
        RaiseEvent OnScanStart(Me, New ScanEventArgs(objJob))
        Dim objClient As New cTCPClient2(m_szAppPath, m_objThisEcr)
        If Not m_bAborted AndAlso objClient.ConnectWithTimeout(objJob.IPAddress, cTCPClient2.JOB_SERVER_PORT, iTimeOut) Then
            objJob.Result = objClient.InitJob(m_eJobCode, m_szData, m_iTimeOut)
            objClient.Disconnect()
        End If
        objJob.HasError = objJob.Result Is Nothing OrElse objJob.Result.Status <> cTCPDataBuffer2.StatusTypes.eOK
        objJob.IsComplete = Not m_bAborted
        RaiseEvent OnScanComplete(Me, New ScanEventArgs(objJob))
    End Sub

End Class
