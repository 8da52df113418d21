' Sends one SMS on a background thread while this popup shows its progress modally. Start stores
' the delivery flag, starts DoWork and then blocks in ShowDialog. DoWork builds the SMS service
' from the SMS interface settings and global options, and calls SendSMS. The service's onStatus
' events update the title and prompt, and a successful final message closes the popup. Cancel
' aborts the worker and closes the popup. Callers read SMSResult after Start returns.
Imports PosLink
Namespace Global.PosLink
Public Class frmSendSMS
    Inherits PosLink.frmPopupBase


    Private m_szPhoneNo As String = String.Empty
    Private m_szMessage As String = String.Empty
    Private m_objThread As System.Threading.Thread = Nothing
    Private m_bGetDelivery As Boolean
    Private m_objRes As cSMSRequests.cSendSMSResult
    Private WithEvents m_objService As cSMSRequests = Nothing

    ''' <summary>
    ''' Stays Nothing unless SendSMS returned, for example when it threw or the worker was aborted
    ''' by cancel.
    ''' </summary>
    Public ReadOnly Property SMSResult As cSMSRequests.cSendSMSResult
        Get
            Return m_objRes
        End Get
    End Property

    Public Sub New(ByVal szPhoneNo As String, ByVal szMessage As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_szPhoneNo = szPhoneNo
        m_szMessage = szMessage
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Sub Start(ByVal objMain As IWin32Window, ByVal bGetDelivery As Boolean)
        m_bGetDelivery = bGetDelivery

        ' The thread is started before ShowDialog because ShowDialog blocks this caller until the
        ' popup closes.
        m_objThread = New System.Threading.Thread(AddressOf DoWork)
        m_objThread.Start()

        ShowDialog(objMain)
    End Sub

    ''' <summary>
    ''' If anything throws, m_objRes stays Nothing and the popup shows the error with an exit button.
    ''' </summary>
    Private Sub DoWork()
        Try
            'Fake Delay so we can always see what is going on
            System.Threading.Thread.Sleep(100)

            Dim objInterface As EposDatabase.cInterfaces.cSMSInterface = (New EposDatabase.cInterfaces).GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eSMSInterface)

            ' Assigning to the WithEvents field is what connects the service's onStatus events to
            ' the handler below.
            m_objService = New cSMSRequests(gblOptions.cThisECR.EcrNo, gblOptions.szAppPath, objInterface.URL, objInterface.APIKey, objInterface.APIPassword, objInterface.SenderName, objInterface.TimeOut, objInterface.TextService, gblOptions.szVersionString)

            m_objRes = m_objService.SendSMS(m_szPhoneNo, m_szMessage, m_bGetDelivery, False)

        Catch exAbort As System.Threading.ThreadAbortException

        Catch ex As Exception
            Prompt = ex.Message
            WantExitButton = True
        Finally
            ' Finally also runs after the abort raised by cancel, so the service is disposed on
            ' every path once it exists.
            If m_objService IsNot Nothing Then
                m_objService.Dispose()
            End If
        End Try
    End Sub

    Private Sub m_objService_onStatus(sender As Object, e As cSMSRequests.SMSEventArgs) Handles m_objService.onStatus
        Title = e.Title
        Prompt = e.Status

        ' Only a final message changes the popup's state. An error keeps it open for the user, and
        ' success waits 100 ms so the last status is visible before it closes with OK.
        If e.FinalMessage Then
            If e.ErrorMessage = True Then
                WantExitButton = True
            Else
                System.Threading.Thread.Sleep(100)
                CloseForm(Windows.Forms.DialogResult.OK)
            End If
        End If
    End Sub

    Private Sub frmSendSMS_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        If Not m_objThread Is Nothing Then
            EposDatabase.cUtilities.ThreadAbort(m_objThread)

            m_objThread = Nothing
        End If

        ' Cancel also closes with OK, so callers must check SMSResult and not the dialog result.
        CloseForm(Windows.Forms.DialogResult.OK)
    End Sub
End Class
End Namespace
