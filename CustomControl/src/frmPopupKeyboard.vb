''' <summary>
''' A dialog for typing a line of text: the title, the entry, an on-screen keyboard, and OK and
''' Cancel. Text is the entry (set it to prefill). With MessagesText set, the messages added with
''' AddMessage are listed under that heading and a press on one puts it in the entry. Enter on the
''' keyboard is OK. Given a text box, the dialog starts from its text and writes the entry back on
''' OK.
''' </summary>
Public Class frmPopupKeyboard
    Inherits Form

    Private m_objTarget As TextBox
    Private WithEvents m_txtEntry As New TextBox
    Private WithEvents m_objKeyboard As New OnScreenKeyboard
    Private WithEvents m_lstMessages As New ListBox
    Private m_lblTitle As New Label
    Private m_lblMessages As New Label
    Private WithEvents m_btnOK As New fsButton
    Private WithEvents m_btnCancel As New fsButton
    Private m_bSelectText As Boolean

    ''' <summary>
    ''' objTextBox: the box whose text is edited, or Nothing; bCapsLock starts the keyboard in
    ''' capitals; iMaxChars limits the entry (0: no limit); bSelectText selects the prefilled text
    ''' so that typing replaces it; iLookAndFeel is the till's look and feel (0 standard, 1 dialog
    ''' colours, 2 Windows 10: flat buttons).
    ''' </summary>
    Public Sub New(ByVal objTextBox As TextBox, ByVal objBackColour1 As Color, ByVal objBackColour2 As Color, ByVal objButtonColour As Color,
                   ByVal objTextColour As Color, ByVal eTheme As fsButton.Themes, ByVal bCapsLock As Boolean, Optional ByVal iMaxChars As Integer = 0,
                   Optional ByVal bSelectText As Boolean = False, Optional ByVal szTitle As String = "", Optional ByVal objButtonTextColour As Color = Nothing,
                   Optional ByVal iLookAndFeel As Integer = 0)
        m_objTarget = objTextBox
        m_bSelectText = bSelectText
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ControlBox = False
        Me.ShowInTaskbar = False
        Me.ClientSize = New Size(820, 440)
        Me.BackColor = objBackColour1
        Me.ForeColor = objTextColour
        Me.Font = cFonts.SharedFont(cFonts.DefaultFontName, 12, FontStyle.Bold)

        m_lblTitle.SetBounds(10, 8, 800, 28)
        m_lblTitle.BackColor = objBackColour2
        m_lblTitle.Text = If(szTitle, String.Empty)
        m_txtEntry.SetBounds(10, 42, 800, 30)
        m_txtEntry.MaxLength = If(iMaxChars > 0, iMaxChars, 32767)
        If m_objTarget IsNot Nothing Then m_txtEntry.Text = m_objTarget.Text
        m_lblMessages.SetBounds(560, 80, 250, 24)
        m_lstMessages.SetBounds(560, 106, 250, 150)
        m_lblMessages.Visible = False
        m_lstMessages.Visible = False
        m_objKeyboard.SetBounds(10, 80, 800, 300)
        m_objKeyboard.FocusControl = m_txtEntry
        m_objKeyboard.CapsLock = bCapsLock
        m_objKeyboard.MaxChars = iMaxChars
        m_objKeyboard.ButtonColour = objButtonColour
        m_objKeyboard.ButtonTheme = eTheme
        m_objKeyboard.ForeColor = If(objButtonTextColour.IsEmpty, objTextColour, objButtonTextColour)
        For Each objButton As fsButton In {m_btnOK, m_btnCancel}
            objButton.BackColor = objButtonColour
            objButton.ForeColor = m_objKeyboard.ForeColor
            objButton.ButtonTheme = eTheme
            If iLookAndFeel = 2 Then objButton.FlatStyle = FlatStyle.Flat
        Next
        m_btnOK.Text = "OK"
        m_btnOK.SetBounds(560, 390, 120, 42)
        m_btnCancel.Text = "Cancel"
        m_btnCancel.SetBounds(690, 390, 120, 42)
        Me.AcceptButton = m_btnOK
        Me.CancelButton = m_btnCancel
        Me.Controls.AddRange(New Control() {m_lblTitle, m_txtEntry, m_lblMessages, m_lstMessages, m_objKeyboard, m_btnOK, m_btnCancel})
    End Sub

    ''' <summary>The heading of the message list; setting it shows the list beside the keyboard.</summary>
    Public Property MessagesText As String
        Get
            Return m_lblMessages.Text
        End Get
        Set(ByVal szValue As String)
            m_lblMessages.Text = If(szValue, String.Empty)
            ' A control's Visible reads False until the form is shown, so the text decides.
            Dim bShow As Boolean = m_lblMessages.Text.Length > 0
            m_lblMessages.Visible = bShow
            m_lstMessages.Visible = bShow
            m_objKeyboard.Width = If(bShow, 540, 800)
        End Set
    End Property

    Public Property Title As String
        Get
            Return m_lblTitle.Text
        End Get
        Set(ByVal szValue As String)
            m_lblTitle.Text = If(szValue, String.Empty)
        End Set
    End Property

    ''' <summary>The entry.</summary>
    Public Overrides Property Text As String
        Get
            Return If(m_txtEntry Is Nothing, MyBase.Text, m_txtEntry.Text)
        End Get
        Set(ByVal szValue As String)
            If m_txtEntry Is Nothing Then MyBase.Text = szValue Else m_txtEntry.Text = If(szValue, String.Empty)
        End Set
    End Property

    Public Sub AddMessage(ByVal szMessage As String)
        m_lstMessages.Items.Add(If(szMessage, String.Empty))
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        m_txtEntry.Focus()
        If m_bSelectText Then m_txtEntry.SelectAll() Else m_txtEntry.Select(m_txtEntry.TextLength, 0)
    End Sub

    Private Sub m_lstMessages_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_lstMessages.Click
        If m_lstMessages.SelectedItem IsNot Nothing Then m_txtEntry.Text = CStr(m_lstMessages.SelectedItem)
    End Sub

    Private Sub m_objKeyboard_OnButtonEnter(ByVal sender As Object, ByVal e As OnScreenKeyboard.OnButtonEventArgs) Handles m_objKeyboard.OnButtonEnter
        m_btnOK.PerformClick()
    End Sub

    Private Sub m_btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_btnOK.Click
        If m_objTarget IsNot Nothing Then m_objTarget.Text = m_txtEntry.Text
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub m_btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub
End Class
