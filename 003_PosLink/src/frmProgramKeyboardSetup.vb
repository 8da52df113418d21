''' <summary>
''' A setup form for editing the button layout of the program keyboard. Nearly all of its work goes
''' to a cKeyboardSetupBase helper, which is built in the constructor around this form's keyboard
''' control, theme and type combos, item list and key-editing buttons. LoadRecord must run before
''' SaveRecord. It reads keyboard 1's ProgramKeybDet rows into the control, draws the layout and
''' records the keyboard number that SaveRecord later writes back. Pressing OK saves, and the page
''' buttons pass paging straight to the helper.
''' </summary>
Public Class frmProgramKeyboardSetup
    ''' <summary>
    ''' Holds -1 until LoadRecord sets it. SaveRecord passes this value as the keyboard number to
    ''' save under.
    ''' </summary>
    Private m_iCurrentKeyboard As Integer = -1
    Private m_KeyHead As New EposDatabase.cKeyboardHead
    Private m_KeyDet As New EposDatabase.cProgramKeybDet
    Private m_objKeyboardSetup As cKeyboardSetupBase

    Public Overrides Function SaveRecord() As Boolean
        ' Only the layout control, the selected theme, the current keyboard number and the detail
        ' record object come from this form. Every other argument is a fixed empty, zero, False or
        ' default value.
        Return m_objKeyboardSetup.SaveRecord(KeyboardControl1, EposDatabase.cKeyboardHeadRec.eKeyBoardType.Mbrs, m_iCurrentKeyboard, "", comtheme.SelectedItemData, 0, 0, 0, m_KeyDet, False, String.Empty, String.Empty, EposDatabase.cKeyboardHeadRec.eScreenMode.eDefault, 0, cKeyboardSetupBase.eImageScaleMode.eNone, False)
    End Function
    ''' <summary>
    ''' The helper is created after InitializeComponent because it is handed the form's controls,
    ''' which must already exist.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_objKeyboardSetup = New cKeyboardSetupBase(EposDatabase.cFunctions.ScreenType.Program, KeyboardControl1, comtheme, comboTypes, lstItems, _
                                                       btnEditKey, btnMakeBig, btnResetKey, btnResetAllSizes, _
                                                       btnCopyColour, btnPasteColour, EposDatabase.cKeyboardHeadRec.eKeyBoardType.Mbrs, 1, Nothing, gblOptions.szImageFolders, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    End Sub
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        ' The keyboard is always 1 here. Neither lOffset nor szItemData is read.
        m_lCurrentOffset = 1
        m_objKeyboardSetup.CurrentOffset = m_lCurrentOffset
        m_objKeyboardSetup.Load(EposDatabase.cKeyboardHeadRec.eKeyBoardType.Mbrs)

        ' Each detail row of keyboard 1 becomes one key in the control, with its position, span,
        ' colours, text, image, font and security settings.
        If m_KeyDet.Open("Select * from ProgramKeybDet where KeyboardNo = " & m_lCurrentOffset, False) = True Then
            Do While m_KeyDet.EOF = False
                KeyboardControl1.InitFromDatabase(gblOptions.szAppPath, m_KeyDet.Fields("ID"), m_KeyDet.Fields("KeyboardNo"), m_KeyDet.Fields("PageNo"), m_KeyDet.Fields("KeyCol"), m_KeyDet.Fields("KeyRow"), m_KeyDet.Fields("TextColour"), m_KeyDet.Fields("KeyColour"), m_KeyDet.Fields("KeyType"), m_KeyDet.Fields("KeyText"), m_KeyDet.Fields("KeyOffset"), m_KeyDet.Fields("KeysRight"), m_KeyDet.Fields("KeysDown"), m_KeyDet.Fields("SecurityEnabled"), m_KeyDet.Fields("SecurityGroups"), m_KeyDet.Fields("BtnImagePos"), m_KeyDet.Fields("ImageFileName"), m_KeyDet.Fields("FontFamily"), m_KeyDet.Fields("FontSize"), m_KeyDet.Fields("FontBold"), m_KeyDet.Fields("ButtonGroupNo"), m_KeyDet.Fields("UseItemDescription"), m_KeyDet.IntValue("TextAlignment"), CustomControl.KeyboardControl.cButton.eKeyBoardType.Mbrs, 0, 0)
                m_KeyDet.MoveNext()
            Loop

        End If
        ' This runs whether or not Open succeeded.
        m_KeyDet.Close()
        ' Drawing waits until every key has been added, so the layout is drawn once from the full
        ' set.
        KeyboardControl1.DrawKeyboard(True, m_lCurrentOffset, 1)
        KeyboardControl1.Refresh()

        m_iCurrentKeyboard = m_lCurrentOffset
        KeyboardControl1.Title = "Page " & KeyboardControl1.CurrentPage
        Return True
    End Function

    Private Sub frmKeyboardSetup_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        KeyboardControl1.Refresh()
    End Sub

    Public Overrides Function DeleteRecord() As Boolean
        Dim oRec As New EposDatabase.cProgramKeybDet
        ' The helper gets a fresh, unopened detail object together with the current keyboard
        ' number.
        Return m_objKeyboardSetup.DeleteRecord(EposDatabase.cKeyboardHeadRec.eKeyBoardType.Mbrs, m_lCurrentOffset, oRec)
    End Function

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub

    Private Sub btnAddPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddPage.Click
        ' The page buttons only forward to the helper, which acts on the keyboard control it was
        ' given.
        m_objKeyboardSetup.AddPage()
    End Sub

    Private Sub btnRemovePage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemovePage.Click
        m_objKeyboardSetup.RemovePage()
    End Sub

    Private Sub btnPrevPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevPage.Click
        m_objKeyboardSetup.PrevPage()
    End Sub

    Private Sub btnNextPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNextPage.Click
        m_objKeyboardSetup.NextPage()
    End Sub
End Class
