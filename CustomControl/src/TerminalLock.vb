''' <summary>
''' The panel that covers a locked till: its title, the code keyed (as stars with Password) and a
''' number pad. The lock function's code or the sign-on, swipe card or Dallas key code of a clerk
''' allowed to unlock opens it: the panel then hides and TerminalLocked is False.
''' </summary>
Public Class TerminalLock
    Inherits UserControl
    Public Property DecimalPlaces As Integer
    Public Property MainKeyboardVisible As Object
    Public Property MaxLength As Long
    Public Property Password As Boolean = True
    Public Property PromptFontSize As Integer
    Public Property TerminalLocked As Boolean
    Private m_szBackImageFile As String = String.Empty
    Private m_objBackImage As Image
    Private m_arrFunctionCodes As New List(Of String)
    Private m_arrSignOnCodes As New List(Of String)
    Private m_arrSwipeCodes As New List(Of String)
    Private m_arrDallasCodes As New List(Of String)
    Private WithEvents m_objKeypad As New Keypad
    Private m_lblTitle As New Label With {.Dock = DockStyle.Top, .Height = 40, .TextAlign = ContentAlignment.MiddleCenter, .BackColor = Color.Transparent}
    Private m_lblValue As New Label With {.Dock = DockStyle.Top, .Height = 40, .TextAlign = ContentAlignment.MiddleCenter, .BorderStyle = BorderStyle.FixedSingle}

    Public Sub New()
        Me.DoubleBuffered = True
        m_objKeypad.Dock = DockStyle.Fill
        Me.Controls.AddRange(New Control() {m_objKeypad, m_lblValue, m_lblTitle})
    End Sub

    Public Property Title As String
        Get
            Return m_lblTitle.Text
        End Get
        Set(ByVal szValue As String)
            m_lblTitle.Text = If(szValue, String.Empty)
        End Set
    End Property

    ''' <summary>The code keyed so far.</summary>
    Public Property Value As String
        Get
            Return m_objKeypad.Value
        End Get
        Set(ByVal szValue As String)
            m_objKeypad.Value = szValue
        End Set
    End Property

    ''' <summary>A picture over the whole panel (a closed sign), drawn behind the keypad.</summary>
    Public Property BackImageFile As String
        Get
            Return m_szBackImageFile
        End Get
        Set(ByVal szValue As String)
            m_szBackImageFile = If(szValue, String.Empty)
            m_objBackImage = cImageCache.ImageFromFile(m_szBackImageFile, True)
            Invalidate()
        End Set
    End Property

    ''' <summary>Colours, theme and font of the panel and its keypad; the keypad is made ready for a code.</summary>
    Public Sub Init(ByVal objBackColour1 As Color, ByVal objBackColour2 As Color, ByVal objButtonColour As Color, ByVal objButtonTextColour As Color,
                    ByVal eTheme As fsButton.Themes, ByVal bBevel As Boolean, ByVal szFontName As String, ByVal sFontSize As Single,
                    ByVal eFontStyle As FontStyle, ByVal objTextColour As Color)
        Me.BackColor = objBackColour1
        m_lblValue.BackColor = objBackColour2
        m_lblTitle.ForeColor = objTextColour
        m_lblTitle.Font = cFonts.SharedFont(szFontName, If(PromptFontSize > 0, PromptFontSize, sFontSize), FontStyle.Bold)
        m_lblValue.BorderStyle = If(bBevel, BorderStyle.Fixed3D, BorderStyle.FixedSingle)
        m_objKeypad.InitStandardLayoutWithBkSpace(m_lblValue, objButtonColour, objButtonTextColour, False, eTheme, szFontName, sFontSize, eFontStyle, False)
        m_objKeypad.Password = Password
        m_objKeypad.MaxEntryLength = CInt(MaxLength)
        m_objKeypad.DecimalPlaces = DecimalPlaces
        m_objKeypad.Value = String.Empty
    End Sub

    Public Sub ShowKeypad()
        m_objKeypad.Visible = True
        m_lblValue.Visible = True
    End Sub

    Public Sub Hidekeypad()
        m_objKeypad.Visible = False
        m_lblValue.Visible = False
    End Sub

    Public Sub ClearCodes()
        m_arrFunctionCodes.Clear()
        m_arrSignOnCodes.Clear()
        m_arrSwipeCodes.Clear()
        m_arrDallasCodes.Clear()
    End Sub

    Private Shared Sub AddCode(ByVal arrCodes As List(Of String), ByVal szCode As String)
        If Not String.IsNullOrEmpty(szCode) AndAlso Not arrCodes.Contains(szCode) Then arrCodes.Add(szCode)
    End Sub

    Public Sub AddFunctionCode(ByVal szCode As String)
        AddCode(m_arrFunctionCodes, szCode)
    End Sub

    Public Sub AddClerkSignOnCode(ByVal szCode As String)
        AddCode(m_arrSignOnCodes, szCode)
    End Sub

    Public Sub AddSwipeCardCode(ByVal szCode As String)
        AddCode(m_arrSwipeCodes, szCode)
    End Sub

    Public Sub AddDallasCode(ByVal szCode As String)
        AddCode(m_arrDallasCodes, szCode)
    End Sub

    ''' <summary>How many codes open the lock.</summary>
    Public ReadOnly Property UnlockCodes As Integer
        Get
            Return m_arrFunctionCodes.Count + m_arrSignOnCodes.Count + m_arrSwipeCodes.Count + m_arrDallasCodes.Count
        End Get
    End Property

    Private Sub Unlock()
        TerminalLocked = False
        m_objKeypad.Value = String.Empty
        Me.Visible = False
    End Sub

    ''' <summary>A clerk's swipe card, Dallas key or sign-on code: True (and unlocked) when it is one that may unlock.</summary>
    Public Function UnlockByClerk(ByVal szCode As String) As Boolean
        If String.IsNullOrEmpty(szCode) Then Return False
        If Not (m_arrSwipeCodes.Contains(szCode) OrElse m_arrDallasCodes.Contains(szCode) OrElse m_arrSignOnCodes.Contains(szCode)) Then Return False
        Unlock()
        Return True
    End Function

    ''' <summary>A code read by a card reader or key of type iReaderType: unlocks when it is a clerk's code; a wrong one sounds the error tone.</summary>
    Public Sub ProcessKeyboard(ByVal iReaderType As Integer, ByVal szCode As String)
        If Not TerminalLocked Then Exit Sub
        If Not UnlockByClerk(szCode) Then Sounds.DoErrorBeep(1)
    End Sub

    Private Sub m_objKeypad_OnButtonEnter(ByVal sender As Object, ByVal e As Keypad.KeypadEventArgs) Handles m_objKeypad.OnButtonEnter
        Dim szCode As String = m_objKeypad.Value
        If m_arrFunctionCodes.Contains(szCode) OrElse m_arrSignOnCodes.Contains(szCode) Then
            Unlock()
        Else
            Sounds.DoErrorBeep(1)
            m_objKeypad.Value = String.Empty
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        If m_objBackImage IsNot Nothing Then e.Graphics.DrawImage(m_objBackImage, Me.ClientRectangle)
    End Sub
End Class
