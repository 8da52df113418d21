' Shows the raw track data read from a card swipe or key reader so it can be inspected. Key
' presses that reach the form are fed to a keyboard handler, which raises an event when its buffer
' clears and another when a full packet arrives. The packet event fills three display fields
' according to the reader type. The handler is opened in the constructor only when device comms
' exist, and it is closed in CloseForm before the base close.
Imports EposDatabase
Imports EposDatabase.cKeyboardWedge

Public Class frmViewTrackData

    ''' <summary>
    ''' Starts as Unknown and is overwritten by each packet's swipe type, so DeviceMethod reports
    ''' the last reader seen.
    ''' </summary>
    Private m_Method As cKeyboardWedge.ReaderTypes = ReaderTypes.Unknown
    Private WithEvents m_Keyhandler As New cKeyboardInput.cKeyboardInstance

    Public Property DeviceMethod() As cKeyboardWedge.ReaderTypes
        Get
            Return m_Method
        End Get
        Set(ByVal value As cKeyboardWedge.ReaderTypes)
            m_Method = value
        End Set
    End Property
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        If HasAnyDeviceComms() = True Then
            ' Without device comms the handler is never opened, but key presses are still passed
            ' to it.
            OpenInstance(gblOptions.cThisECR, Me, Me.m_Keyhandler, False)
        End If
    End Sub

    Private Sub frmClerkEntry_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Marking the key handled keeps typed characters out of the form's own controls, so they
        ' go only to the handler.
        e.Handled = True
        If m_Keyhandler Is Nothing = False Then m_Keyhandler.AddData(e)
    End Sub

    Private Sub frmClerkEntry_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnCancelPressed
        ' Only Cancel clears ReturnString. OK leaves it as it was.
        ReturnString = String.Empty
        CloseForm(System.Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub frmClerkEntry_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnOKPressed
        CloseForm(System.Windows.Forms.DialogResult.OK)
    End Sub

    Private Sub m_Keyhandler_OnBufferCleared(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Keyhandler.OnBufferCleared
        DigiView1.Text = String.Empty
        DigiView2.Text = String.Empty
        DigiView3.Text = String.Empty
    End Sub

    Private Sub m_Keyhandler_OnPacketRecieved(ByVal sender As Object, ByVal e As EposDatabase.cKeyboardWedge.PacketRecievedEventArgs) Handles m_Keyhandler.OnPacketRecieved

        Me.m_Method = e.SwipeType
        ' Only MagTek fills all three views, while Dallas and Fargo show just TrackData(1). Any
        ' other type exits and keeps the previous text, although m_Method has already been
        ' updated.
        Select Case m_Method
            Case EposDatabase.cKeyboardWedge.ReaderTypes.Dallas
                Me.DigiView1.Text = e.TrackData(1)
                Me.DigiView2.Text = String.Empty
                Me.DigiView3.Text = String.Empty
            Case EposDatabase.cKeyboardWedge.ReaderTypes.MagTek
                Me.DigiView1.Text = e.TrackData(1)
                Me.DigiView2.Text = e.TrackData(2)
                Me.DigiView3.Text = e.TrackData(3)
            Case EposDatabase.cKeyboardWedge.ReaderTypes.Fargo
                Me.DigiView1.Text = e.TrackData(1)
                Me.DigiView2.Text = String.Empty
                Me.DigiView3.Text = String.Empty
            Case Else
                Exit Sub
        End Select
    End Sub

    Public Overrides Sub CloseForm(ByVal objResult As System.Windows.Forms.DialogResult)
        ' OK and Cancel both close through this override, so the handler is always closed first.
        CloseInstance(Me.m_Keyhandler)
        MyBase.CloseForm(objResult)
    End Sub


End Class
