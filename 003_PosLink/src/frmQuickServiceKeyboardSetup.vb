' Edits a quick-service keyboard layout as an 8-by-5 grid of keys. The keys are loaded from
' QuickServiceKeyboardDet rows for the chosen keyboard number. Saving, deleting and page
' navigation are passed to a shared keyboard-setup helper built in the constructor. LoadRecord has
' to run before the other actions, because it sets the current offset on both the form and the
' helper and records the keyboard number that saving and copying use. A copy button refills the
' grid from the main keyboard's keys, packing them cell by cell and adding page-arrow keys
' whenever a page fills.
Option Explicit On
Imports EposDatabase
Imports CustomControl

Public Class frmQuickServiceKeyboardSetup
    Inherits frmProgramBase

    ''' <summary>
    ''' Holds -1 until LoadRecord stores the loaded offset here; SaveRecord sends it to the helper,
    ''' and the copy routine uses it to find the matching main keyboard head.
    ''' </summary>
    Private m_iCurrentKeyboard As Integer = -1
    Private m_KeyHead As cKeyboardHead = New cKeyboardHead
    ''' <summary>
    ''' Reused as the record set that LoadRecord reads key rows through, and also passed to the
    ''' helper when saving.
    ''' </summary>
    Private m_KeyDet As cQuickServiceKeyboardDet = New cQuickServiceKeyboardDet
    Private m_objKeyboardSetup As cKeyboardSetupBase

    Public Overrides Function SaveRecord() As Boolean
        ' Returns the helper's result after passing it the grid, the current keyboard number and
        ' the description, theme, next-keyboard, image, price-level and image-scale selections,
        ' with portrait screen mode; the other arguments are fixed zero, False or empty values.
        Return m_objKeyboardSetup.SaveRecord(KeyboardControl1, cKeyboardHeadRec.eKeyBoardType.QuickServiceKeyboard, m_iCurrentKeyboard, txtDescription.Text, comtheme.SelectedItemData, _
                                             0, 0, comNextKeyboard.SelectedItemData, m_KeyDet, False, comImage.SelectedItemData, String.Empty, cKeyboardHeadRec.eScreenMode.Portrait, _
                                             comPriceLevel.SelectedItemData, comImageScale.SelectedItemData, False)
    End Function
    Public Sub New()
        InitializeComponent()
        ' InitializeComponent must come first so the controls exist before they are handed to the
        ' helper; Nothing fills the helper's slots for controls this form does not have.
        m_objKeyboardSetup = New cKeyboardSetupBase(EposDatabase.cFunctions.ScreenType.QuickServiceKeyboard, KeyboardControl1, comtheme, comboTypes, lstItems, btnEditKey, btnMakeBig, btnResetKey, btnResetAllSizes, btnCopyColour, btnPasteColour, cKeyboardHeadRec.eKeyBoardType.QuickServiceKeyboard, 0, comImage, gblOptions.szImageFolders, Nothing, comPriceLevel, comNextKeyboard, comImageScale, txtDescription, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        ' The offset is copied to the helper before its Load call below, so the helper works on
        ' the same keyboard number as the form.
        m_lCurrentOffset = lOffset
        m_objKeyboardSetup.CurrentOffset = m_lCurrentOffset
        ' An offset of 0 hides the description box; any other offset shows it.
        If (m_lCurrentOffset = 0) Then
            txtDescription.Visible = False
        Else
            txtDescription.Visible = True
        End If

        ' The grid takes half of the form height less 50 and fills the width to the right of the
        ' tab control; for example a form 850 high gives iHt 800 and a grid 400 high.
        Dim iHt As Integer = Me.Height - 50
        KeyboardControl1.Height = CInt(iHt / 2)
        KeyboardControl1.Top = TabControl1.Top
        KeyboardControl1.Width = Me.Width - (TabControl1.Left + TabControl1.Width)
        KeyboardControl1.Left = TabControl1.Left + TabControl1.Width
        ' The copy routine places its page arrows from these two counts, so changing them moves
        ' where arrows appear and how many keys fit on a page.
        KeyboardControl1.KeysAccross = 8
        KeyboardControl1.KeysDown = 5
        ' The helper loads its part before the key rows are read, and the grid is drawn only after
        ' every key has been added.
        m_objKeyboardSetup.Load(cKeyboardHeadRec.eKeyBoardType.QuickServiceKeyboard)

        'Get all keys
        If m_KeyDet.Open("Select * from QuickServiceKeyboardDet where KeyboardNo = " & m_lCurrentOffset, False) = True Then
            ' Each detail row for this keyboard becomes one key, keeping its stored ID, page,
            ' column, row, spans, colours, font and security settings.
            Do Until m_KeyDet.EOF

                KeyboardControl1.InitFromDatabase(gblOptions.szAppPath, m_KeyDet.Fields("ID"), m_KeyDet.Fields("KeyboardNo"), m_KeyDet.Fields("PageNo"), m_KeyDet.Fields("KeyCol"), m_KeyDet.Fields("KeyRow"), _
                                                  m_KeyDet.Fields("TextColour"), m_KeyDet.Fields("KeyColour"), m_KeyDet.Fields("KeyType"), m_KeyDet.Fields("KeyText"), _
                                                  m_KeyDet.Fields("KeyOffset"), m_KeyDet.Fields("KeysRight"), m_KeyDet.Fields("KeysDown"), _
                                                  m_KeyDet.Fields("SecurityEnabled"), m_KeyDet.Fields("SecurityGroups"), m_KeyDet.Fields("BtnImagePos"), _
                                                  m_KeyDet.Fields("ImageFileName"), m_KeyDet.Fields("FontFamily"), m_KeyDet.Fields("FontSize"), _
                                                  m_KeyDet.Fields("FontBold"), m_KeyDet.Fields("ButtonGroupNo"), m_KeyDet.Fields("UseItemDescription"), m_KeyDet.IntValue("TextAlignment"),
                                                  KeyboardControl.cButton.eKeyBoardType.QuickServiceKeyboard, m_KeyDet.IntValue("Modifier"), m_KeyDet.IntValue("PromptGroup"))
                m_KeyDet.MoveNext()
            Loop
        End If
        ' Close runs whether or not Open succeeded.
        m_KeyDet.Close()

        KeyboardControl1.DrawKeyboard(True, m_lCurrentOffset, 1)
        KeyboardControl1.Refresh()
        ' From here on, save and copy work against the offset just loaded.
        m_iCurrentKeyboard = m_lCurrentOffset
        KeyboardControl1.Title = "Page " & KeyboardControl1.CurrentPage
        Return True
    End Function

    Private Sub frmKeyboardSetup_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' Resizing only repaints the grid; the size and position set in LoadRecord are not
        ' recalculated.
        KeyboardControl1.Refresh()
    End Sub

    Public Overrides Function DeleteRecord() As Boolean
        ' Offsets below 1 are never deleted and report failure to the caller.
        If m_lCurrentOffset < 1 Then
            Return False
        End If
        ' A new detail object is handed to the helper together with the keyboard type and offset
        ' for the delete.
        Dim objDetail As New cQuickServiceKeyboardDet
        DeleteRecord = m_objKeyboardSetup.DeleteRecord(cKeyboardHeadRec.eKeyBoardType.QuickServiceKeyboard, m_lCurrentOffset, objDetail)
    End Function

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.OnDeletePressed
        ' The result of DeleteRecord is not checked here.
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        ' OK saves the layout; the result of SaveRecord is not checked here.
        SaveRecord()
    End Sub

    Private Sub btnCopyFromMain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopyFromMain.Click
        'Copy details from the main keyboard into this one
        Dim objDet As cKeyboardDet = New cKeyboardDet
        ' The description is taken from the main-keyboard head with the same number as the loaded
        ' keyboard, and is left unchanged if no such head is found.
        Dim objHead As cKeyboardHead = New cKeyboardHead
        If (objHead.Open("Select * From KeyboardHead Where KeyboardNo=" & m_iCurrentKeyboard & " And KeyboardType=" & cKeyboardHeadRec.eKeyBoardType.MainKeyboard, False)) Then
            If Not objHead.EOF Then
                txtDescription.Text = objHead.StringValue("Description")
            End If
        End If

        objHead.Close()
        ' Sorting by page, then column, then row sets the order in which source keys are packed
        ' into the new grid.
        objDet.OrderBy = "KeyboardNo,PageNo,KeyCol,KeyRow"
        If (objDet.Find(m_lCurrentOffset, -1, -1, -1, True)) Then

            Dim objBtn As KeyboardControl.cButton
            ' Target cells start at page 1, column 1, row 1. Each copied key takes the next free
            ' cell and a 1-by-1 span, so its original position and size are not kept.
            Dim iCol As Integer = 1
            Dim iRow As Integer = 1
            Dim iPage As Integer = 1

            Do Until objDet.EOF
                Dim bAdd As Boolean = True
                ' Skipped keys take no cell, so the keys that follow close up the gap.
                If objDet.IntValue("KeyType") < 1 Then bAdd = False 'dont add ant keys not set
                If objDet.IntValue("KeyType") = 15 Then bAdd = False 'dont add ant arrow keys

                If bAdd = True Then
                    ' Arrows are added only while filling the bottom row. With an 8-by-5 grid,
                    ' page 1 gets a right arrow at column 7, row 5, after 38 keys. Column 8 of
                    ' that row stays empty, and the next key goes to page 2, column 1, row 1.
                    If (iRow = KeyboardControl1.KeysDown) Then
                        If (iPage = 1) Then
                            If (iCol = (KeyboardControl1.KeysAccross - 1)) Then
                                'We are on the first page so add the right arror key
                                Dim objDetail As New cKeyboardDetRec
                                objDetail.m_KeyRow = iRow
                                objDetail.m_KeyCol = iCol
                                objDetail.m_KeyColour = Color.Black.ToArgb()
                                objDetail.m_KeysDown = 1
                                objDetail.m_KeysRight = 1
                                objDetail.m_PageNo = iPage
                                objDetail.m_KeyType = KeyboardControl.cButton.enumKeyTypes.NextPageKey
                                objDetail.m_TextColour = Color.White.ToArgb()
                                objDetail.KeyText = String.Empty
                                objDetail.m_szImageFileName = "RightArrow.bmp"
                                objDetail.m_BtnImagePos = Theme.ImagePosition.Center
                                objDetail.m_KeyOffset = 1
                                objDetail.m_KeyboardNo = m_lCurrentOffset
                                KeyboardControl1.Init(gblOptions.szAppPath, objDetail.m_KeyboardNo, objDetail.m_PageNo, objDetail.m_KeyCol, objDetail.m_KeyRow, _
                                                      objDetail.m_TextColour, objDetail.m_KeyColour, objDetail.m_KeyType, objDetail.KeyText, objDetail.m_KeyOffset, _
                                                      objDetail.m_KeysRight, objDetail.m_KeysDown, objDetail.m_SecurityEnabled, _
                                                      objDetail.m_SecurityGroups, objDetail.m_BtnImagePos, objDetail.m_szImageFileName, objDetail.m_FontFamily, _
                                                      objDetail.m_FontSize, objDetail.m_FontStyle, objDetail.m_UseItemDescription, objDetail.CountDownGroup, objDetail.ItemData, , _
                                                      String.Empty, objDetail.m_eTextAlignment, objDetail.m_iModifier, objDetail.m_iPromptGroup)
                                ' Moving to a new page resets the cell to the top-left, so the key
                                ' being copied lands there.
                                iPage = iPage + 1
                                iCol = 1
                                iRow = 1
                            End If
                        Else
                            ' Later pages stop at column 6 of the bottom row. A left arrow (offset
                            ' 2) goes at column 6 and a right arrow (offset 1) at column 7, so
                            ' such a page holds 37 keys and leaves column 8 empty.
                            If (iCol = (KeyboardControl1.KeysAccross - 2)) Then
                                'Not the first page, so add the left arrow, add a cell and add the right error
                                Dim objDetail As New cKeyboardDetRec
                                objDetail.m_KeyRow = iRow
                                objDetail.m_KeyCol = iCol
                                objDetail.m_KeyColour = Color.Black.ToArgb()
                                objDetail.m_KeysDown = 1
                                objDetail.m_KeysRight = 1
                                objDetail.m_PageNo = iPage
                                objDetail.m_KeyType = KeyboardControl.cButton.enumKeyTypes.NextPageKey
                                objDetail.m_TextColour = Color.White.ToArgb()
                                objDetail.KeyText = String.Empty
                                objDetail.m_szImageFileName = "LeftArrow.bmp"
                                objDetail.m_BtnImagePos = Theme.ImagePosition.Center
                                objDetail.m_KeyOffset = 2
                                objDetail.m_KeyboardNo = m_lCurrentOffset
                                KeyboardControl1.Init(gblOptions.szAppPath, objDetail.m_KeyboardNo, objDetail.m_PageNo, objDetail.m_KeyCol, objDetail.m_KeyRow, _
                                                      objDetail.m_TextColour, objDetail.m_KeyColour, objDetail.m_KeyType, objDetail.KeyText, objDetail.m_KeyOffset, _
                                                      objDetail.m_KeysRight, objDetail.m_KeysDown, objDetail.m_SecurityEnabled, _
                                                      objDetail.m_SecurityGroups, objDetail.m_BtnImagePos, objDetail.m_szImageFileName, objDetail.m_FontFamily, _
                                                      objDetail.m_FontSize, objDetail.m_FontStyle, objDetail.m_UseItemDescription, objDetail.CountDownGroup, objDetail.ItemData, , String.Empty, Theme.TextAlignment.Center, objDetail.m_iModifier, objDetail.m_iPromptGroup)
                                ' The right arrow takes the cell next to the left arrow, on the
                                ' same page and row.
                                iCol = iCol + 1
                                objDetail = New cKeyboardDetRec
                                objDetail.m_KeyRow = iRow
                                objDetail.m_KeyCol = iCol
                                objDetail.m_KeyColour = Color.Black.ToArgb()
                                objDetail.m_KeysDown = 1
                                objDetail.m_KeysRight = 1
                                objDetail.m_PageNo = iPage
                                objDetail.m_KeyType = KeyboardControl.cButton.enumKeyTypes.NextPageKey
                                objDetail.m_TextColour = Color.White.ToArgb()
                                objDetail.KeyText = String.Empty
                                objDetail.m_szImageFileName = "RightArrow.bmp"
                                objDetail.m_BtnImagePos = Theme.ImagePosition.Center
                                objDetail.m_KeyOffset = 1
                                objDetail.m_KeyboardNo = m_lCurrentOffset
                                KeyboardControl1.Init(gblOptions.szAppPath, objDetail.m_KeyboardNo, objDetail.m_PageNo, objDetail.m_KeyCol, objDetail.m_KeyRow, _
                                          objDetail.m_TextColour, objDetail.m_KeyColour, objDetail.m_KeyType, objDetail.KeyText, objDetail.m_KeyOffset, _
                                          objDetail.m_KeysRight, objDetail.m_KeysDown, objDetail.m_SecurityEnabled, _
                                          objDetail.m_SecurityGroups, objDetail.m_BtnImagePos, objDetail.m_szImageFileName, objDetail.m_FontFamily, _
                                          objDetail.m_FontSize, objDetail.m_FontStyle, objDetail.m_UseItemDescription, objDetail.CountDownGroup, objDetail.ItemData, , String.Empty, Theme.TextAlignment.Center, objDetail.m_iModifier, objDetail.m_iPromptGroup)
                                ' After both arrows the copy continues at the top-left of the next
                                ' page.
                                iPage = iPage + 1
                                iCol = 1
                                iRow = 1
                            End If
                        End If
                    End If
                    ' Passing the last column wraps to column 1 of the next row; for example
                    ' column 9 of row 2 becomes column 1 of row 3.
                    If (iCol > KeyboardControl1.KeysAccross) Then
                        iCol = 1
                        iRow = iRow + 1
                    End If
                    ' An ID of -1 is passed for the new key, and both spans are fixed at 1
                    ' whatever the source key's spans were.
                    objBtn = KeyboardControl1.InitFromDatabase(gblOptions.szAppPath, -1, objDet.Fields("KeyboardNo"), iPage, iCol, iRow, objDet.Fields("TextColour"), objDet.Fields("KeyColour"), objDet.Fields("KeyType"), objDet.Fields("KeyText"), _
                                                objDet.Fields("KeyOffset"), 1, 1, objDet.Fields("SecurityEnabled"), objDet.Fields("SecurityGroups"), objDet.Fields("BtnImagePos"), _
                                              objDet.Fields("ImageFileName"), objDet.Fields("FontFamily"), objDet.Fields("FontSize"), _
                                              objDet.Fields("FontBold"), objDet.Fields("ButtonGroupNo"), objDet.Fields("UseItemDescription"), objDet.IntValue("TextAlignment"), KeyboardControl.cButton.eKeyBoardType.QuickServiceKeyboard, objDet.IntValue("Modifier"), objDet.IntValue("PromptGroup"))
                    ' Each copied button that comes back is flagged Changed.
                    If objBtn IsNot Nothing Then
                        objBtn.Changed = True
                    End If
                    ' The cell advances only when a key was actually placed.
                    iCol = iCol + 1
                End If
                objDet.MoveNext()
            Loop
            objDet.Close()
            ' The grid is redrawn once, after all copied keys have been added.
            KeyboardControl1.SafeInvalidate()
        End If
    End Sub

    Private Sub btnAddPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddPage.Click
        ' Adding a page is handled entirely by the helper.
        m_objKeyboardSetup.AddPage()

    End Sub

    Private Sub btnRemovePage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemovePage.Click
        ' Removing a page is handled entirely by the helper.
        m_objKeyboardSetup.RemovePage()

    End Sub

    Private Sub btnPrevPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevPage.Click
        ' Page navigation is handled by the helper, which was given the grid control when the form
        ' was built.
        m_objKeyboardSetup.PrevPage()
    End Sub

    Private Sub btnNextPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNextPage.Click
        ' Moves to the next page through the helper, just as the previous-page button does.
        m_objKeyboardSetup.NextPage()
    End Sub

End Class
