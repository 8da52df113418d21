Imports System.ServiceProcess

''' <summary>
''' A system service by name, on this machine or szMachine: whether it is installed, its state,
''' and starting it. Each state it reaches while being started or waited for is raised as
''' ServiceStateChanged. Where the platform has no service manager, the service reads as missing.
''' </summary>
Public Class cWindowsService

    Public Event ServiceStateChanged(ByVal sender As Object, szState As String)

    Private Const START_WAIT_SECONDS As Integer = 60

    Private ReadOnly m_szServiceName As String
    Private ReadOnly m_szMachine As String

    ''' <summary>
    ''' szMachine empty for this machine. The service manager is reached as the till's own account:
    ''' another account (szUser, szPassword) can't be taken on here, so one given is refused.
    ''' </summary>
    Public Sub New(ByVal szServiceName As String, ByVal szMachine As String, ByVal szUser As String, ByVal szPassword As String)
        m_szServiceName = szServiceName
        m_szMachine = If(String.IsNullOrEmpty(szMachine), ".", szMachine)
        If Not String.IsNullOrEmpty(szUser) OrElse Not String.IsNullOrEmpty(szPassword) Then
            Throw New NotSupportedException("Service access as another account")
        End If
    End Sub

    Private Function Controller() As ServiceController
        Return New ServiceController(m_szServiceName, m_szMachine)
    End Function

    Public Function ServiceExists() As Boolean
        Try
            Return ServiceController.GetServices(m_szMachine).Any(Function(s) String.Equals(s.ServiceName, m_szServiceName, StringComparison.OrdinalIgnoreCase))
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>The service's state; Stopped when it is missing or can't be read.</summary>
    Public Function ServiceState() As ServiceControllerStatus
        Try
            Using objService As ServiceController = Controller()
                Return objService.Status
            End Using
        Catch ex As Exception
            Return ServiceControllerStatus.Stopped
        End Try
    End Function

    ''' <summary>Starts the service unless it runs; with bWait, True only once it runs (within a minute).</summary>
    Public Function StartService(ByVal bWait As Boolean) As Boolean
        Try
            Using objService As ServiceController = Controller()
                If objService.Status = ServiceControllerStatus.Running Then Return True
                If objService.Status <> ServiceControllerStatus.StartPending Then objService.Start()
                RaiseEvent ServiceStateChanged(Me, m_szServiceName & " " & ServiceControllerStatus.StartPending.ToString)
                If Not bWait Then Return True
            End Using
            Return WaitForStart()
        Catch ex As Exception
            RaiseEvent ServiceStateChanged(Me, m_szServiceName & " " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>Waits up to a minute for the service to run; True once it does.</summary>
    Public Function WaitForStart() As Boolean
        Dim eLast As ServiceControllerStatus = 0
        Dim dtEnd As DateTime = DateTime.Now.AddSeconds(START_WAIT_SECONDS)
        Do
            Dim eState As ServiceControllerStatus = ServiceState()
            If eState <> eLast Then RaiseEvent ServiceStateChanged(Me, m_szServiceName & " " & eState.ToString)
            eLast = eState
            If eState = ServiceControllerStatus.Running Then Return True
            If DateTime.Now > dtEnd OrElse Not ServiceExists() Then Return False
            Threading.Thread.Sleep(500)
        Loop
    End Function

End Class
