' Shows a blocking popup while the terminal is suspended and polls a web service in the background
' until the suspension is lifted. Loading the form starts a worker thread. After a five-second
' delay, the thread asks the service for this ECR's suspended status about every 30 seconds and
' shows any new server message as the prompt. The loop ends when the server reports the terminal
' is not suspended, when the Suspended.txt marker file disappears, after more than 40 error
' results without a success in between, or when the shared running flag is cleared. The worker
' then disposes the service client and closes the form with OK.
Imports System.Threading
Imports EposDatabase

Public Class frmTerminalSuspended

    Inherits PosLink.frmPopupBase

    ''' <summary>
    ''' Shared between the UI thread and the worker thread; clearing it stops the loop within about
    ''' a second.
    ''' </summary>
    Private m_bCheckServerRunning As Boolean
    Private m_objCheckServerThread As Thread = Nothing
    Private m_szCompanyCode As String = String.Empty
    Private m_szLocationCode As String = String.Empty
    Private m_szWebServiceUserName As String = String.Empty
    Private m_szWebServicePassword As String = String.Empty

    Private m_objThisECR As cECRRec
    Private m_szAppPath As String = String.Empty

    Private m_szCheckFile As String = String.Empty

    Private m_objServ As cEPOSFileImportRequests = Nothing

    Private Sub frmPaymentCodeEntry_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Call StartCheckServer()

    End Sub

    Private Sub frmTableEntry_OnCancelPressed(sender As Object, e As EventArgs) Handles Me.OnCancelPressed

        Call CloseForm(DialogResult.Cancel)

    End Sub

    Public Overrides Sub CloseForm(objResult As DialogResult)

        Call StopCheckServer()

        MyBase.CloseForm(objResult)

    End Sub

    Private Sub frmTableEntry_OnOKPressed(sender As Object, e As EventArgs) Handles Me.OnOKPressed

        Call CloseForm(DialogResult.OK)

    End Sub

    Public Sub New(ByVal objThisEcr As cECRRec, _
                   ByVal szWebServiceUserName As String, _
                   ByVal szWebservicePassword As String, _
                   ByVal szCompanyCode As String, _
                   ByVal szLocationCode As String, _
                   ByVal szAppPath As String)

        Call InitializeComponent()

        m_objThisECR = objThisEcr
        m_szWebServiceUserName = szWebServiceUserName
        m_szWebServicePassword = szWebservicePassword
        m_szCompanyCode = szCompanyCode
        m_szLocationCode = szLocationCode
        m_szAppPath = szAppPath
        ' The path is built by plain concatenation, so the app path must end with a separator,
        ' e.g. "C:\Pos\" gives "C:\Pos\Suspended.txt".
        m_szCheckFile = m_szAppPath & "Suspended.txt"

        m_objServ = New cEPOSFileImportRequests(m_szCompanyCode, _
                                                m_szLocationCode, _
                                                m_szWebServiceUserName, _
                                                m_szWebServicePassword, _
                                                m_objThisECR, _
                                                m_szAppPath, _
                                                gblOptions.szVersionString, gblOptions.objProxyDetails)

        Prompt = "This Terminal Has Been Suspended.  Please Contact Support Team to Restore Sales Operation."

    End Sub
    Private Sub StartCheckServer()

        m_bCheckServerRunning = True

        ' At most one worker thread is created per form instance; a repeated call only sets the
        ' flag again.
        If m_objCheckServerThread Is Nothing Then
            m_objCheckServerThread = New Thread(AddressOf CheckServer)
            m_objCheckServerThread.Name = "frmTerminalSuspended.CheckServer"
            m_objCheckServerThread.Start()
        End If

    End Sub
    Private Sub StopCheckServer()

        ' Only signals the loop and returns without waiting for the thread to finish.
        m_bCheckServerRunning = False

    End Sub
    Public Property CheckServerRunning() As Boolean
        Get
            Return m_bCheckServerRunning
        End Get
        Set(ByVal Value As Boolean)
            m_bCheckServerRunning = Value
        End Set
    End Property

    Private Sub CheckServer()

        Dim objRes As cEPOSFileImportRequests.CheckSuspendedStatusResult = Nothing
        Dim iErrorCount As Integer

        Thread.Sleep(5000)


        iErrorCount = 0

        While m_bCheckServerRunning


            objRes = m_objServ.CheckSuspendedStatus(m_objThisECR.EcrNo)

            ' A Nothing result leaves both the error count and the prompt unchanged, so the check
            ' is simply retried on the next cycle.
            If Not (objRes Is Nothing) Then

                If objRes.IsError = False Then

                    iErrorCount = 0

                    If objRes.Status = cEPOSFileImportRequests.SuspendedStatus.NotSuspended Then

                        cUtilities.DeleteFile(m_szCheckFile)
                        m_bCheckServerRunning = False

                    ElseIf (Not (objRes.Message Is Nothing OrElse objRes.Message.Length = 0)) AndAlso (objRes.Message <> Prompt) Then

                        Prompt = objRes.Message

                    End If

                Else
                    iErrorCount = iErrorCount + 1


                End If

            End If

            ' At about 30 seconds per cycle, 41 error results without a success take roughly 20
            ' minutes before the worker gives up.
            If iErrorCount > 40 Then
                m_bCheckServerRunning = False
            End If

            ' Waits up to 30 seconds in one-second steps, so a cleared flag or a removed marker
            ' file is noticed quickly.
            For i As Integer = 1 To 30

                If m_bCheckServerRunning = False Then Exit For

                If Not (cUtilities.FileExists(m_szCheckFile)) Then
                    m_bCheckServerRunning = False
                    Exit For

                End If

                Thread.Sleep(1000)
            Next


        End While

        ' Reached on every exit from the loop, so the service client is disposed exactly once
        ' here.
        If Not (m_objServ Is Nothing) Then
            m_objServ.Dispose()
            m_objServ = Nothing
        End If
        ' Returns OK whichever condition ended the loop.
        Call CloseForm(DialogResult.OK)

    End Sub
End Class
