' A diagnostic form that shows keyboard input in two ways: device details from cRawKeyboardInput
' in ListBox1, and a timed list of typed characters in ListView1. The constructor opens the raw
' reader against this form's window handle. WndProc passes every window message to the reader,
' which raises KeyPressed. That event is moved onto the UI thread before the list box is refilled.
' CloseForm shuts the reader down before the base close runs.
Imports EposDatabase

Public Class frmviewRawTrackData
    Private m_lPos As Integer = 1
    ''' <summary>
    ''' Gap in milliseconds after which the next KeyPress starts a fresh listing in ListView1.
    ''' </summary>
    Const KEYINPUTTIMEOUT As Integer = 800
    Dim m_Due As Date
    Private WithEvents m_objKeyboard As cRawKeyboardInput = Nothing
    Dim m_dtLastTime As Date

    Public Sub AddListBoxItem(e As cRawKeyboardInput.KeyControlEventArgs)
        ' When raised off the UI thread, this re-invokes itself through the delegate; if Invoke
        ' throws, that event is simply not shown.
        If Me.ListBox1.InvokeRequired Then
            Dim d As New DelegateSafeAddMessage(AddressOf AddListBoxItem)
            Try
                Me.ListBox1.Invoke(d, New Object() {e})
            Catch ex As Exception
            End Try
        Else
            ' Each event replaces the previous details, so only the latest key is listed.
            Me.ListBox1.Items.Clear()
            Me.ListBox1.Items.Add("Device Handle: " & e.Keyboard.deviceHandle.ToString)
            Me.ListBox1.Items.Add("Device Name: " & e.Keyboard.deviceName)
            Me.ListBox1.Items.Add("Device Type: " & e.Keyboard.deviceType)
            Me.ListBox1.Items.Add("Name: " & e.Keyboard.Name)
            Me.ListBox1.Items.Add("Source: " & e.Keyboard.source)
            Me.ListBox1.Items.Add("Key: " & e.Keyboard.vKey & " (" & e.Keyboard.key & ") ASCII: " & e.Keyboard.AsciiVal)
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        If Not IsNothing(m_objKeyboard) Then
            m_objKeyboard.ProcessMessage(m)
        End If
        Try
            MyBase.WndProc(m)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub frmviewRawTrackData_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim dtNow As Date = DateTime.Now
        ' m_Due starts at the Date default, so the first key always starts a listing. For example,
        ' keys at 0, 500 and 1400 ms: the second shows a 500 ms gap, and the third (after the 1300
        ' ms due time) clears the list.
        If Now >= m_Due Then
            ListView1.Items.Clear()
            m_lPos = 1
            ' Setting the last time to now makes the first row of a listing show a 0 ms gap.
            m_dtLastTime = dtNow
        End If
        Dim tmSPan As TimeSpan = dtNow - m_dtLastTime
        m_dtLastTime = dtNow
        Dim objLI As New ListViewItem
        objLI.Text = m_lPos
        objLI.SubItems.Add(e.KeyChar)
        objLI.SubItems.Add(Asc(e.KeyChar))
        objLI.SubItems.Add(tmSPan.TotalMilliseconds.ToString)
        ListView1.Items.Add(objLI)
        m_lPos = m_lPos + 1
        m_Due = Now.AddMilliseconds(KEYINPUTTIMEOUT)
    End Sub

    Private Sub frmClerkEntry_OnCancelPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        Me.ReturnString = String.Empty
        Me.CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub frmClerkEntry_OnOKPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        CloseForm(Windows.Forms.DialogResult.OK)
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()

        m_objKeyboard = New cRawKeyboardInput
        ' Reading Handle creates the window, so raw input messages reach WndProc from here on.
        m_objKeyboard.Open(Me.Handle, "ViewTrackData", gblOptions.szAppPath)

    End Sub

    Public Overrides Sub CloseForm(objResult As DialogResult)
        ' Clearing the reader also stops WndProc forwarding messages after close.
        If Not IsNothing(m_objKeyboard) Then
            m_objKeyboard.Close()
            m_objKeyboard = Nothing
        End If
        MyBase.CloseForm(objResult)
    End Sub

    Private Sub m_objKeyboard_KeyPressed(sender As Object, e As cRawKeyboardInput.KeyControlEventArgs) Handles m_objKeyboard.KeyPressed
        AddListBoxItem(e)
    End Sub

    Private Delegate Sub DelegateSafeAddMessage(ByVal e As EposDatabase.cRawKeyboardInput.KeyControlEventArgs)

End Class
