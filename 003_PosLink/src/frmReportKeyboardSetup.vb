' Edits the layout of the reports keyboard, keyboard number 1, through a shared keyboard-setup
' helper that the constructor wires to this form's grid, theme, type, item and key-editing
' controls. LoadRecord has the helper load the head record, then feeds each ReportsKeybDet row
' into the grid and draws it. OK saves through the same helper, passing the grid, the chosen theme
' and m_KeyDet. The page buttons pass straight to the helper, and delete does nothing.
Imports CustomControl
Imports EposDatabase

Public Class frmReportKeyboardSetup
    Inherits PosLink.frmProgramBase

    ''' <summary>
    ''' Holds -1 until LoadRecord sets it, so a save before a load passes -1 to the helper.
    ''' </summary>
    Private m_iCurrentKeyboard As Integer = -1
    Private m_KeyHead As New cKeyboardHead()
    Private m_KeyDet As New cReportsKeybDet
    Private m_objKeyboardSetup As cKeyboardSetupBase

    Public Overrides Function SaveRecord() As Boolean
        ' The theme comes from the combo's item data, cast first to an integer and then to the
        ' button theme enum.
        Return m_objKeyboardSetup.SaveRecord(KeyboardControl1, cKeyboardHeadRec.eKeyBoardType.eMenusButtonsKeyboard, m_iCurrentKeyboard, "", CType(CInt(comtheme.SelectedItemData), CustomControl.fsButton.Themes), 0, 0, 0, m_KeyDet, False, String.Empty, String.Empty, cKeyboardHeadRec.eScreenMode.eDefault, 0, cKeyboardSetupBase.eImageScaleMode.eNone, False)
    End Function

    Public Sub New()
        InitializeComponent()
        m_objKeyboardSetup = New cKeyboardSetupBase(cFunctions.ScreenType.eReportsKeyboard, KeyboardControl1, comtheme, comboTypes, lstItems, btnEditKey, btnMakeBig, btnResetKey, btnResetAllSizes, btnCopyColour, btnPasteColour, cKeyboardHeadRec.eKeyBoardType.eMenusButtonsKeyboard, 1, Nothing, gblOptions.szImageFolders, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        ' The lOffset argument is not used, so every load opens keyboard 1.
        m_lCurrentOffset = 1
        m_objKeyboardSetup.CurrentOffset = m_lCurrentOffset

        'For a menu keyboard there is only a head record at present 
        m_objKeyboardSetup.Load(cKeyboardHeadRec.eKeyBoardType.eMenusButtonsKeyboard)

        ' Only rows for keyboard 1 are read; if Open returns False, no keys are added, but the
        ' grid is still drawn from whatever it already holds.
        If (m_KeyDet.Open("Select * from ReportsKeybDet where KeyboardNo = " & m_lCurrentOffset, False) = True) Then
            While Not m_KeyDet.EOF
                ' TextAlignment, Modifier and PromptGroup are read with IntValue, while every
                ' other column is converted from Fields.
                KeyboardControl1.InitFromDatabase(gblOptions.szAppPath, CLng(m_KeyDet.Fields("ID")), CLng(m_KeyDet.Fields("KeyboardNo")), CInt(m_KeyDet.Fields("PageNo")), CInt(m_KeyDet.Fields("KeyCol")), CInt(m_KeyDet.Fields("KeyRow")), CLng(m_KeyDet.Fields("TextColour")), CLng(m_KeyDet.Fields("KeyColour")), CType(CInt(m_KeyDet.Fields("KeyType")), CustomControl.KeyboardControl.cButton.enumKeyTypes), CStr(m_KeyDet.Fields("KeyText")), CLng(m_KeyDet.Fields("KeyOffset")), CInt(m_KeyDet.Fields("KeysRight")), CInt(m_KeyDet.Fields("KeysDown")), CBool(m_KeyDet.Fields("SecurityEnabled")), CStr(m_KeyDet.Fields("SecurityGroups")), CInt(m_KeyDet.Fields("BtnImagePos")), CStr(m_KeyDet.Fields("ImageFileName")), CStr(m_KeyDet.Fields("FontFamily")), CSng(m_KeyDet.Fields("FontSize")), CInt(m_KeyDet.Fields("FontBold")), CLng(m_KeyDet.Fields("ButtonGroupNo")), CBool(m_KeyDet.Fields("UseItemDescription")), CType(m_KeyDet.IntValue("TextAlignment"), CustomControl.Theme.TextAlignment), CustomControl.KeyboardControl.cButton.eKeyBoardType.eReportsKeyboard, m_KeyDet.IntValue("Modifier"), m_KeyDet.IntValue("PromptGroup"))
                m_KeyDet.MoveNext()
            End While
        End If

        ' Runs whether or not Open succeeded.
        m_KeyDet.Close()

        KeyboardControl1.DrawKeyboard(True, m_lCurrentOffset, 1)
        KeyboardControl1.Refresh()
        m_iCurrentKeyboard = CInt(m_lCurrentOffset)
        ' Shows the page the grid is on after drawing, for example "Page 1".
        KeyboardControl1.Title = "Page " & KeyboardControl1.CurrentPage

        Return (True)
    End Function

	Public Overrides Function DeleteRecord() As Boolean
		' Always returns False, so this form deletes nothing.
		Return (False)
	End Function

	Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnDeletePressed
		DeleteRecord()
	End Sub

	Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles MyBase.OnOKPressed
		' The result of the save is discarded.
		SaveRecord()
	End Sub

	Private Sub btnAddPage_Click(sender As Object, e As EventArgs) Handles btnAddPage.Click
		m_objKeyboardSetup.AddPage()
	End Sub

	Private Sub btnRemovePage_Click(sender As Object, e As EventArgs) Handles btnRemovePage.Click
		m_objKeyboardSetup.RemovePage()
	End Sub

	Private Sub btnPrevPage_Click(sender As Object, e As EventArgs) Handles btnPrevPage.Click
		m_objKeyboardSetup.PrevPage()
	End Sub

	Private Sub btnNextPage_Click(sender As Object, e As EventArgs) Handles btnNextPage.Click
		m_objKeyboardSetup.NextPage()
	End Sub
End Class
