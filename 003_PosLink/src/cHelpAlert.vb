' Shows a help-call popup for one alert and, when the user answers it, reports the answer by
' sending a UDP job tagged with the alert's GUID. ShowAlert starts a private thread that marshals
' the dialog onto the base form's UI thread and blocks there until the dialog closes. CloseAlert
' can be called from any thread to shut the dialog early. Active becomes False once the dialog has
' finished, been closed, or failed to open, so an owner can poll it and then Dispose the instance.
Imports System.Threading
Imports EposDatabase
Imports EposComms

Public Class cHelpAlert
    Implements IDisposable
    Private m_objHelpAlert As frmHelpCall = Nothing
    Private m_szGUID As String = String.Empty
    ''' <summary>
    ''' The thread is created once with the instance, so ShowAlert can be called only once; a second
    ''' Thread.Start raises a ThreadStateException.
    ''' </summary>
    Private m_objThread As New Thread(AddressOf ShowAlertProc)
    Private m_objBaseForm As frmBase
    Private m_iFromEcr As Integer
    Private m_szPrompt As String
    Private m_szTitle As String
    Private m_objFromEcr As cECRRec
    Private m_szFromIP As String
    Private m_bActive As Boolean = True
    Private m_bMsgOnly As Boolean
    Private m_objEngine As cEposEngine

    Private Delegate Sub DelegateShowAlertProc()
    Private Delegate Sub DelegateCloseAlert()

    Public ReadOnly Property GUID() As String
        Get
            Return m_szGUID
        End Get
    End Property

    Public Sub New(ByVal objBase As frmBase, ByVal szGUID As String, ByVal iFromEcr As Integer, ByVal szPrompt As String, ByVal objFromEcr As cECRRec, ByVal szFromIP As String, ByVal bMsgOnly As Boolean, ByVal szTitle As String, ByRef objEngine As cEposEngine)
        m_szGUID = szGUID
        m_objBaseForm = objBase
        m_iFromEcr = iFromEcr
        m_szPrompt = szPrompt
        m_szTitle = szTitle
        m_objFromEcr = objFromEcr
        m_szFromIP = szFromIP
        m_bMsgOnly = bMsgOnly
        m_objEngine = objEngine
    End Sub

    ReadOnly Property Active() As Boolean
        Get
            Return m_bActive
        End Get
    End Property

    ''' <summary>
    ''' Returns at once. The dialog, the reply and the clean-up all happen on the alert thread.
    ''' </summary>
    Public Sub ShowAlert()
        m_objThread.Start()
    End Sub

    Private Sub ShowAlertProc()
        Dim bInvoke As Boolean = False
        If m_objBaseForm IsNot Nothing Then bInvoke = m_objBaseForm.InvokeRequired
        ' If the base form needs marshalling, the method re-invokes itself on the form's thread.
        ' Invoke is synchronous, so the alert thread waits there until the whole dialog sequence
        ' below has finished. If the Invoke fails, the dialog is never shown and the alert is
        ' marked inactive.
        If bInvoke = True Then
            Dim d As New DelegateShowAlertProc(AddressOf ShowAlertProc)
            Try
                m_objBaseForm.Invoke(d)
            Catch ex As Exception
                cEngineBase.DoAssert(ex)
                m_bActive = False
            End Try
        Else
            ' This branch runs on the form's UI thread. It also runs on the alert thread itself
            ' when no base form was given, and then the dialog has no owner.
            m_objHelpAlert = New frmHelpCall
            m_objHelpAlert.Title = m_szTitle
            m_objHelpAlert.Prompt = m_szPrompt
            m_objHelpAlert.InitAlert(m_bMsgOnly, 30)
            m_objHelpAlert.ShowDialog(m_objBaseForm)
            Dim iRet As frmPopupBase.eButtonSelected = m_objHelpAlert.ButtonSelected
            ' The answer is sent only for a full alert, never for a message-only alert, and only
            ' when the first button was pressed. Any other button simply closes the alert without
            ' a reply.
            If m_bMsgOnly = False AndAlso iRet = frmPopupBase.eButtonSelected.eButton1 Then
                cEposEngine.RunUDPJob(gblOptions.szAppPath, cUDPSender.eIRCJobTypes.eHelpCallAnswered, m_szGUID, gblOptions.cThisECR, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eIRCHelpAlertingDoubleSend), False, False, cLog.eLogType.eNone)
            End If
            m_objHelpAlert.Dispose()
            m_objHelpAlert = Nothing
            m_bActive = False
        End If
    End Sub

    Public Sub CloseAlert()
        Dim bInvoke As Boolean = False
        If m_objBaseForm IsNot Nothing Then bInvoke = m_objBaseForm.InvokeRequired
        ' Uses the same self-marshalling pattern as ShowAlertProc, so CloseAlert can safely be
        ' called from a network or timer thread.
        If bInvoke = True Then
            Dim d As New DelegateCloseAlert(AddressOf CloseAlert)
            Try
                m_objBaseForm.Invoke(d)
            Catch ex As Exception
                cEngineBase.DoAssert(ex)
            End Try
        Else
            ' Only closes the dialog: ShowAlertProc disposes it once its ShowDialog returns. A
            ' dialog disposed in the middle of its ShowDialog, while another dialog is open over
            ' it, never returns, and neither does any dialog under it. Errors from closing are
            ' swallowed, so Active is still set False.
            If m_objHelpAlert IsNot Nothing Then
                Try
                    m_objHelpAlert.CloseForm(DialogResult.OK)
                Catch ex As Exception

                End Try
            End If
            m_bActive = False
        End If
    End Sub


#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If m_objHelpAlert IsNot Nothing Then
                m_objHelpAlert.Dispose()
                m_objHelpAlert = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region
End Class
