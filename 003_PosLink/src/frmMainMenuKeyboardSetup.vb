' Edits one main-menu keyboard layout. A shared keyboard-setup helper, built in the constructor
' from this form's controls, handles paging, key editing, saving and deleting, while the form
' itself reads the key rows for one keyboard number into the on-screen keyboard control.
' LoadRecord sets the current offset that the helper, the delete and the save all use as the
' keyboard number, so it should run before either of them. Pressing OK saves the record.
Option Explicit On

Imports EposDatabase

Public Class frmMainMenuKeyboardSetup
    Inherits frmProgramBase

    ''' <summary>
    ''' Keyboard number passed to the save; it stays -1 until LoadRecord copies the loaded offset
    ''' into it.
    ''' </summary>
    Dim m_iCurrentKeyboard As Integer = -1
    Dim m_KeyHead As cKeyboardHead = New cKeyboardHead
    ''' <summary>
    ''' Record set that LoadRecord reuses to read MainMenuKeybDet rows; the same object is also
    ''' passed to the helper's save.
    ''' </summary>
    Dim m_KeyDet As cMainMenuKeybDet = New cMainMenuKeybDet

    Dim m_objKeyboardSetup As cKeyboardSetupBase

    Public Overrides Function SaveRecord() As Boolean

        ' Only the keyboard number, description text and selected theme vary here; every other
        ' argument is fixed for a standard main-menu keyboard.
        Return m_objKeyboardSetup.SaveRecord(Me.KeyboardControl1, cKeyboardHeadRec.eKeyBoardType.eMainMenu, m_iCurrentKeyboard, Me.txtDescription.Text, Me.comtheme.SelectedItemData,
                                             0, 0, 0, m_KeyDet, False, String.Empty, String.Empty, cKeyboardHeadRec.eScreenMode.eScreenMode_Standard, 0,
                                    cKeyboardSetupBase.eImageScaleMode.eNone, False)


    End Function

    ''' <summary>
    ''' The helper is created after InitializeComponent because it takes the designer-built
    ''' controls; Nothing fills the slots for controls this screen does not have.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.m_objKeyboardSetup = New cKeyboardSetupBase(cFunctions.ScreenType.eMainMenuKeyboardSetup, Me.KeyboardControl1, Me.comtheme, Me.comboTypes, Me.lstItems, Me.btnEditKey, Me.btnMakeBig,
                                               Me.btnResetKey, Me.btnResetAllSizes, Me.btnCopyColour, Me.btnPasteColour, cKeyboardHeadRec.eKeyBoardType.eMainMenu, Me.m_lCurrentOffset,
                                               Nothing, gblOptions.szImageFolders, Nothing, Nothing, Nothing, Nothing, Me.txtDescription,
                                               Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    End Sub

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        ' The offset is stored on both the form and the helper before Load, so the helper reads
        ' the same keyboard that the query below fetches.
        Me.m_lCurrentOffset = lOffset

        Me.m_objKeyboardSetup.CurrentOffset = Me.m_lCurrentOffset
        Me.m_objKeyboardSetup.Load(cKeyboardHeadRec.eKeyBoardType.eMainMenu)

        ' Selects every key row whose KeyboardNo equals the offset; if Open fails the loop is
        ' skipped but Close below still runs.
        If Me.m_KeyDet.Open("Select * from MainMenuKeybDet where KeyboardNo = " & Me.m_lCurrentOffset, False) = True Then
            Do While Not Me.m_KeyDet.EOF

                ' Each row becomes one key on the control; TextAlignment is read through IntValue
                ' while the other columns are passed as raw field values.
                Me.KeyboardControl1.InitFromDatabase(gblOptions.szAppPath, Me.m_KeyDet.Fields("ID"),
                                         Me.m_KeyDet.Fields("KeyboardNo"),
                                         Me.m_KeyDet.Fields("PageNo"),
                                         Me.m_KeyDet.Fields("KeyCol"),
                                         Me.m_KeyDet.Fields("KeyRow"),
                                         Me.m_KeyDet.Fields("TextColour"),
                                         Me.m_KeyDet.Fields("KeyColour"),
                                         Me.m_KeyDet.Fields("KeyType"),
                                         Me.m_KeyDet.Fields("KeyText"),
                                         Me.m_KeyDet.Fields("KeyOffset"),
                                         Me.m_KeyDet.Fields("KeysRight"),
                                         Me.m_KeyDet.Fields("KeysDown"),
                                         Me.m_KeyDet.Fields("SecurityEnabled"),
                                         Me.m_KeyDet.Fields("SecurityGroups"), Me.m_KeyDet.Fields("BtnImagePos"), Me.m_KeyDet.Fields("ImageFileName"),
                                         Me.m_KeyDet.Fields("FontFamily"), Me.m_KeyDet.Fields("FontSize"), Me.m_KeyDet.Fields("FontBold"), Me.m_KeyDet.Fields("ButtonGroupNo"), Me.m_KeyDet.Fields("UseItemDescription"), Me.m_KeyDet.IntValue("TextAlignment"), CustomControl.KeyboardControl.cButton.eKeyBoardType.eMainMenu, 0, 0)

                Me.m_KeyDet.MoveNext()
            Loop
        End If
        Me.m_KeyDet.Close()

        ' Drawn only once all keys have been added, then refreshed so the new layout shows at
        ' once.
        Me.KeyboardControl1.DrawKeyboard(True, Me.m_lCurrentOffset, 1)
        Me.KeyboardControl1.Refresh()

        Me.m_iCurrentKeyboard = Me.m_lCurrentOffset

        ' Shows the page the control is on after drawing, for example "Page 1".
        Me.KeyboardControl1.Title = "Page " & Me.KeyboardControl1.CurrentPage

        Return True

    End Function

    ''' <summary>
    ''' Repaints the keyboard control whenever the form is resized.
    ''' </summary>
    Private Sub frmKeyboardSetup_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        Me.KeyboardControl1.Refresh()
    End Sub

    Public Overrides Function DeleteRecord() As Boolean
        ' A new record object is passed so the delete does not share m_KeyDet with loading.
        Dim m_Keyboard As New cMainMenuKeybDet
        Return Me.m_objKeyboardSetup.DeleteRecord(cKeyboardHeadRec.eKeyBoardType.eMainMenu, Me.m_lCurrentOffset, m_Keyboard)
    End Function

    ''' <summary>
    ''' Pressing OK saves through the same path as SaveRecord.
    ''' </summary>
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        Me.SaveRecord()
    End Sub

    ''' <summary>
    ''' Page buttons only forward to the helper, which owns the page state.
    ''' </summary>
    Private Sub btnAddPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddPage.Click
        Me.m_objKeyboardSetup.AddPage()
    End Sub

    Private Sub btnRemovePage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemovePage.Click
        Me.m_objKeyboardSetup.RemovePage()
    End Sub

    Private Sub btnPrevPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevPage.Click
        Me.m_objKeyboardSetup.PrevPage()
    End Sub

    Private Sub btnNextPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNextPage.Click
        Me.m_objKeyboardSetup.NextPage()
    End Sub

End Class
