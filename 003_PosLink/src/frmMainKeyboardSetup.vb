' Drives a setup screen for editing one main keyboard, whose number is kept in m_lCurrentOffset.
' Most loading, saving, page and key actions go to a single cKeyboardSetupBase built in the
' constructor around the form's controls. LoadRecord sets the offset and lets the helper load the
' head settings. It then reads KeyboardDet rows into KeyboardControl1 and draws the grid. Saving
' passes every field control to the helper, either under the current number or, through the copy
' button, under a new number the user enters. A copy-from list filled at construction lets the
' user pour the keys of another main or quick-service keyboard onto the current grid, repacked
' cell by cell with generated page-arrow keys.
Imports PosLink
Imports CustomControl
Imports EposDatabase

Namespace Global.PosLink
Public Class frmMainKeyboardSetup
    ''' <summary>
    ''' Shared by the constructor and the copy-to handler; each use opens a query on it and closes
    ''' it afterwards, so it holds no open result between calls.
    ''' </summary>
    Private m_KeyHead As New cKeyboardHead
    ''' <summary>
    ''' Read by LoadRecord for this keyboard's detail rows and then closed; the same object is
    ''' handed to the helper when saving.
    ''' </summary>
    Private m_KeyDet As New cKeyboardDet
    ''' <summary>
    ''' Created in the constructor and used by almost every action, so it exists before LoadRecord
    ''' or any button handler can run.
    ''' </summary>
    Private m_objKeyboardSetup As cKeyboardSetupBase

    ''' <summary>
    ''' Saves under the keyboard number last given to LoadRecord; the copy-to handler reaches the
    ''' same save path with a different number.
    ''' </summary>
    Public Overrides Function SaveRecord() As Boolean
        Return SaveThisScreen(m_lCurrentOffset)
    End Function

    ''' <summary>
    ''' Sends all form values to the helper in one call, with lOffset as the keyboard number.
    ''' Calling this with a number other than m_lCurrentOffset therefore writes the current screen
    ''' as a different keyboard, and the result is whatever the helper reports.
    ''' </summary>
    Private Function SaveThisScreen(ByVal lOffset As Long) As Boolean
        Return m_objKeyboardSetup.SaveRecord(KeyboardControl1, cKeyboardHeadRec.eKeyBoardType.MainKeyboard, CInt(lOffset), txtDescription.Text, comtheme.SelectedItemData, txtMinItems.LongValue, txtMaxItems.LongValue, comNextKeyboard.SelectedItemData, m_KeyDet, chkStayUntilMaxItems.Checked, comImage.SelectedItemData, txtKioskText.Text, CType(comScreenMode.SelectedItemData, cKeyboardHeadRec.eScreenMode), comPriceLevel.SelectedItemData, CType(comImageScale.SelectedItemData, cKeyboardSetupBase.eImageScaleMode), Me.chkExcludeFromMenuExport.Checked)
    End Function

    ''' <summary>
    ''' Wires the helper to the form's controls and the main-keyboard type, then fills the copy-from
    ''' list. m_lCurrentOffset is handed to the helper here, before any record is loaded, and
    ''' LoadRecord later sets the helper's CurrentOffset again.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_objKeyboardSetup = New cKeyboardSetupBase(cFunctions.ScreenType._Unknown, KeyboardControl1, comtheme, comboTypes, lstItems, btnEditKey, btnMakeBig, btnResetKey, btnResetAllSizes, btnCopyColour, btnPasteColour, cKeyboardHeadRec.eKeyBoardType.MainKeyboard, m_lCurrentOffset, comImage, gblOptions.szImageFolders, comSalesGrpFilter, comPriceLevel, comNextKeyboard, comImageScale, txtDescription, txtKioskText, chkStayUntilMaxItems, comScreenMode, txtMinItems, txtMaxItems, Me.chkExcludeFromMenuExport)

        Dim oItem As ComboBoxExItem
        comCopyFrom.Items.Clear()
        ' Two display columns: the keyboard number at width 30 and its description at width 300,
        ' matching SetItem(1) and SetItem(2) below.
        comCopyFrom.AddCol(1, 30)
        comCopyFrom.AddCol(2, 300)


        ' Lists only KeyboardHead rows whose type is main or quick-service, because
        ' btnCopyFrom_Click has a copy branch for just those two types.
        If m_KeyHead.Open("Select * From KeyboardHead", False) Then
            Dim eKeyBoardType As cKeyboardHeadRec.eKeyBoardType
            While m_KeyHead.EOF = False
                ' The stored type is read as an integer and narrowed through CByte before becoming
                ' the enum, the same form the copy handler uses when it rebuilds the type from
                ' ItemData.
                eKeyBoardType = CType(CByte(m_KeyHead.IntValue("KeyboardType")), cKeyboardHeadRec.eKeyBoardType)
                If (eKeyBoardType = cKeyboardHeadRec.eKeyBoardType.MainKeyboard) Or (eKeyBoardType = cKeyboardHeadRec.eKeyBoardType.QuickServiceKeyboard) Then
                    oItem = New ComboBoxExItem
                    oItem.SetItem(1, m_KeyHead.StringValue("KeyboardNo"))
                    oItem.SetItem(2, m_KeyHead.StringValue("Description"))
                    ' Packs the number and the type as number, colon, type, so btnCopyFrom_Click
                    ' can split on the colon and get both back. The number alone would not say
                    ' which detail table to read.
                    oItem.ItemData = m_KeyHead.IntValue("KeyboardNo") & ":" & m_KeyHead.IntValue("KeyboardType")
                    comCopyFrom.Items.Add(oItem)
                End If
                m_KeyHead.MoveNext()
            End While
        End If
        ' Close runs whether or not Open succeeded, which leaves m_KeyHead ready for the copy-to
        ' handler.
        m_KeyHead.Close()

    End Sub

    ''' <summary>
    ''' Order matters here. The offset must reach the helper and the column count must be set on
    ''' KeyboardControl1 before the helper loads. Keys are added only after that, so the grid they
    ''' land on already has its column count.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        m_lCurrentOffset = lOffset
        m_objKeyboardSetup.CurrentOffset = m_lCurrentOffset
        ' The column count comes from the global KeyboardCols setting, and SizeIt uses the same
        ' value when it divides the form width.
        KeyboardControl1.KeysAccross = cGlobalFlags.KeyboardCols
        m_objKeyboardSetup.Load(cKeyboardHeadRec.eKeyBoardType.MainKeyboard)

        Dim eType As CustomControl.KeyboardControl.cButton.enumKeyTypes
        Dim oButton As KeyboardControl.cButton = Nothing
        ' Reads every detail row stored under this keyboard number; an empty result adds no keys
        ' but the grid is still sized and drawn.
        If m_KeyDet.Open("Select * from KeyboardDet where KeyboardNo = " & m_lCurrentOffset, False) Then
            While m_KeyDet.EOF = False
                eType = CType(m_KeyDet.Fields("KeyType"), CustomControl.KeyboardControl.cButton.enumKeyTypes)

                ' Rebuilds one button from its stored row, keeping its database ID, page, cell,
                ' span and styling. The control may return Nothing, which is checked before any
                ' follow-up step.
                oButton = KeyboardControl1.InitFromDatabase(gblOptions.szAppPath, m_KeyDet.Fields("ID"), m_KeyDet.Fields("KeyboardNo"), m_KeyDet.Fields("PageNo"), m_KeyDet.Fields("KeyCol"), m_KeyDet.Fields("KeyRow"), m_KeyDet.Fields("TextColour"), m_KeyDet.Fields("KeyColour"), eType, m_KeyDet.Fields("KeyText"), m_KeyDet.Fields("KeyOffset"), m_KeyDet.Fields("KeysRight"), m_KeyDet.Fields("KeysDown"), CBool(m_KeyDet.Fields("SecurityEnabled")), m_KeyDet.Fields("SecurityGroups"), m_KeyDet.Fields("BtnImagePos"), m_KeyDet.Fields("ImageFileName"), m_KeyDet.Fields("FontFamily"), CSng(m_KeyDet.Fields("FontSize")), CInt(m_KeyDet.Fields("FontBold")), m_KeyDet.Fields("ButtonGroupNo"), CBool(m_KeyDet.Fields("UseItemDescription")), CType(m_KeyDet.IntValue("TextAlignment"), CustomControl.Theme.TextAlignment), KeyboardControl.cButton.eKeyBoardType.MainKeyBoard, m_KeyDet.IntValue("Modifier"), m_KeyDet.IntValue("PromptGroup"))

                If oButton Is Nothing = False Then
                    ' Emulated keys need a second step through m_KeyDet.InitEmulatedKey. It uses
                    ' the button's own column and row and reads PageNo from the current row, so it
                    ' must run before MoveNext.
                    If eType = KeyboardControl.cButton.enumKeyTypes.eEmulatedKey Then
                        m_KeyDet.InitEmulatedKey(gblOptions.szAppPath, oButton, oButton.Col, oButton.Row, CInt(m_KeyDet.Fields("PageNo")), True, cKeyboardHeadRec.eKeyBoardType.MainKeyboard)
                    End If
                End If


                m_KeyDet.MoveNext()
            End While
        End If

        m_KeyDet.Close()

        ' Sizing comes before drawing so the grid is laid out at the form's current size.
        SizeIt()

        KeyboardControl1.DrawKeyboard(True, m_lCurrentOffset, 1)
        KeyboardControl1.Refresh()

        ' The title reflects the control's current page, e.g. "Page 3" when CurrentPage is 3.
        KeyboardControl1.Title = "Page " & KeyboardControl1.CurrentPage

        Return True
    End Function

    ''' <summary>
    ''' Splits the form width into equal slots, one for each of 3 plus the keyboard columns plus the
    ''' function columns, and gives the keyboard six slots. For example, a 1200-pixel form with 8
    ''' keyboard columns and 4 function columns gives 1200 / 15 = 80 per slot, so a 480-pixel
    ''' keyboard. The height fills the form less 2 above and 45 below, so a 700-pixel form gives
    ''' 653.
    ''' </summary>
    Private Sub SizeIt()
        Dim screenWidth As Single = Me.Width / (3 + cGlobalFlags.KeyboardCols + cGlobalFlags.FunctionCols)
        KeyboardControl1.Width = screenWidth * 6
        KeyboardControl1.HeaderSize = 20
        KeyboardControl1.HeaderFontSize = 10
        Dim iTop As Integer = 2
        Dim iBottom As Integer = 45
        KeyboardControl1.Top = iTop
        KeyboardControl1.Height = Me.Height - (iTop + iBottom)
    End Sub

    ''' <summary>
    ''' Copies the current screen to another keyboard number chosen in an entry popup. The popup is
    ''' pre-filled with one more than m_KeyHead.MaxNo returns for KeyboardNo among main keyboards,
    ''' e.g. 8 when that call returns 7. A cancelled or zero entry leaves lReturn at 0, and then
    ''' nothing happens.
    ''' </summary>
    Private Sub frmMainKeyboardSetup_OnCopyPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCopyPressed
        Dim oForm As New frmEntry("Copy To", cMagCardConfig.eNumCardTypes.Custom, 12, False, False, String.Empty)
        Dim lReturn As Long = 0

        Dim szFld As String = "KeyboardNo"
        Dim lMax As Long = m_KeyHead.MaxNo(szFld, "KeyboardType=" & CByte(cKeyboardHeadRec.eKeyBoardType.MainKeyboard)) + 1
        oForm.SetValue(lMax.ToString)
        oForm.ShowDialog()
        ' ReturnLong is read only when the popup returns OK; the popup is disposed in either case.
        If oForm.DialogResult = Windows.Forms.DialogResult.OK Then
            lReturn = oForm.ReturnLong
        End If
        oForm.Dispose()
        oForm = Nothing

        If lReturn > 0 Then
            ' Copying onto the keyboard currently being edited is refused with its own message.
            If lReturn <> m_lCurrentOffset Then
                Dim bExists As Boolean = False
                ' bExists becomes True only when the lookup opens and finds no KeyboardHead row
                ' with that number. The save runs only in that case, while a found row or a failed
                ' open both show the already-exists message. The lookup matches the number across
                ' all keyboard types.
                If m_KeyHead.Open("Select * From " & m_KeyHead.TableName & " Where " & szFld & "=" & lReturn, False) Then
                    If m_KeyHead.EOF Then
                        bExists = True
                    End If
                End If
                m_KeyHead.Close()

                If bExists Then
                    ' Writes the screen under lReturn without changing m_lCurrentOffset, so the
                    ' form keeps editing the original keyboard.
                    SaveThisScreen(lReturn)
                Else
                    ShowError("Error", "Offset Already Exists")
                End If
            Else
                ShowError("Error", "Cannot Copy To The Same Offset")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Re-lays out the keyboard on every resize using the same arithmetic as LoadRecord, then
    ''' repaints.
    ''' </summary>
    Private Sub frmKeyboardSetup_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        SizeIt()
        KeyboardControl1.Refresh()
    End Sub

    ''' <summary>
    ''' Hands the helper the current keyboard number and a newly made cKeyboardDet. This local
    ''' shares its name with the field and hides it, so the field's reader is not the one passed.
    ''' </summary>
    Public Overrides Function DeleteRecord() As Boolean
        Dim m_KeyDet As New cKeyboardDet
        Return m_objKeyboardSetup.DeleteRecord(cKeyboardHeadRec.eKeyBoardType.MainKeyboard, m_lCurrentOffset, m_KeyDet)
    End Function

    ''' <summary>
    ''' The toolbar delete goes through the overridable DeleteRecord, so the same delete path runs
    ''' from either entry point.
    ''' </summary>
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub

    ''' <summary>
    ''' OK saves under the current keyboard number through SaveRecord.
    ''' </summary>
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub

    ''' <summary>
    ''' Every page action is handled by the helper, which already holds the grid and controls it was
    ''' given in the constructor.
    ''' </summary>
    Private Sub btnAddPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddPage.Click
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



    ''' <summary>
    ''' Copies the keys of the keyboard picked in comCopyFrom onto the current grid after a yes/no
    ''' prompt. It reads ItemData back as number and type, takes the description from KeyboardHead,
    ''' then walks the source detail rows and re-places each real key in the next free cell, adding
    ''' page-arrow keys whenever a page fills. Nothing is written to the database here; the copied
    ''' buttons are only marked Changed.
    ''' </summary>
    Private Sub btnCopyFrom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopyFrom.Click
        Dim oItem = CType(comCopyFrom.SelectedItem, ComboBoxExItem)
        If oItem Is Nothing Then
            Exit Sub
        End If
        Dim szItem As String = CType(oItem.ItemData, String)
        Dim iKeyboardNo As Long
        Dim iKeyBoardType As cKeyboardHeadRec.eKeyBoardType

        ' ItemData must be exactly number, colon, type; a missing value or any other number of
        ' parts leaves without prompting.
        If szItem Is Nothing Then
            Exit Sub
        Else
            Dim astrTmp As String() = szItem.Split(":"c)
            If astrTmp.Length <> 2 Then
                Exit Sub
            Else
                ' CLng and CByte throw on a part that is not numeric; both parts come from the
                ' list built in the constructor.
                iKeyboardNo = CLng(astrTmp(0))
                iKeyBoardType = CType(CByte(astrTmp(1)), cKeyboardHeadRec.eKeyBoardType)
            End If
        End If

        Dim frm As New frmMsgBox("Copy", "Copy From Keyboard " & iKeyboardNo)
        frm.initYesNo()
        frm.ShowDialog()
        ' Only the first button of the yes/no box starts the copy; any other answer just disposes
        ' the box.
        If frm.ButtonSelected = frmPopupBase.eButtonSelected.eButton1 Then
            Dim oKeyDet As cKeyboardDet = New cKeyboardDet
            Dim oQSKeyDet As cQuickServiceKeyboardDet = New cQuickServiceKeyboardDet
            Dim oKeyHead As cKeyboardHead = New cKeyboardHead
            ' Takes the description from the source head row matched on both number and type; if
            ' there is no such row, the current description is kept.
            If oKeyHead.Open("Select * From KeyboardHead Where KeyboardNo=" & iKeyboardNo & " And KeyboardType=" & CByte(iKeyBoardType), False) Then
                If oKeyHead.EOF = False Then
                    txtDescription.Text = oKeyHead.StringValue("Description")
                End If
            End If
            oKeyHead.Close()

            If iKeyBoardType = cKeyboardHeadRec.eKeyBoardType.MainKeyboard Then
                ' Source rows arrive page by page and, within a page, column by column. They are
                ' placed across the target row by row in that order, so the source positions are
                ' not kept.
                oKeyDet.OrderBy = "KeyboardNo,PageNo,KeyCol,KeyRow"
                If oKeyDet.Find(CInt(iKeyboardNo), -1, -1, -1, True) Then
                    ' Cursor for the next free target cell, starting at page 1, column 1, row 1.
                    Dim iCurCol As Integer = 1
                    Dim iCurRow As Integer = 1
                    Dim iCurPage As Integer = 1
                    Dim oKeyDetRec As cKeyboardDetRec
                    While oKeyDet.EOF = False
                        Dim bCanAdd As Boolean = True
                        Dim oButtonData As CustomControl.KeyboardControl.cButton
                        ' Keys with a type below 1 and existing page-down dummy keys are skipped,
                        ' so the source's own arrows are dropped and new ones are generated for
                        ' the new layout.
                        If oKeyDet.IntValue("KeyType") < 1 Then bCanAdd = False
                        If oKeyDet.IntValue("KeyType") = CInt(CustomControl.KeyboardControl.cButton.enumKeyTypes.ePageDownDummyKey) Then bCanAdd = False

                        If bCanAdd Then
                            ' we can add this key

                            ' we must check if we have reached the end of the page
                            If iCurRow = KeyboardControl1.KeysDown Then
                                ' The page-break check runs only on the last row. Page 1 reserves
                                ' its second-last column for one right arrow, while later pages
                                ' reserve the third-last and second-last columns for a left and a
                                ' right arrow. With 6 across and 5 down, page 1 takes 28 keys with
                                ' its arrow at column 5, and each later page takes 27 keys with
                                ' arrows at columns 4 and 5. Column 6 of the last row stays empty.
                                If iCurPage = 1 Then
                                    ' Page 1 needs only one arrow, so its break comes one column
                                    ' earlier than the grid edge.
                                    If iCurCol = KeyboardControl1.KeysAccross - 1 Then
                                        ' we need to add a page down key
                                        oKeyDetRec = New cKeyboardDetRec
                                        oKeyDetRec.m_KeyRow = iCurRow : oKeyDetRec.m_KeyCol = iCurCol
                                        oKeyDetRec.m_KeyColour = Color.Black.ToArgb : oKeyDetRec.m_KeysDown = 1 : oKeyDetRec.m_KeysRight = 1
                                        oKeyDetRec.m_PageNo = iCurPage
                                        oKeyDetRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePageDownDummyKey
                                        oKeyDetRec.m_TextColour = Color.White.ToArgb
                                        oKeyDetRec.KeyText = String.Empty
                                        oKeyDetRec.m_szImageFileName = "RightArrow.bmp"
                                        oKeyDetRec.m_BtnImagePos = 3
                                        oKeyDetRec.m_KeyOffset = 1
                                        oKeyDetRec.m_KeyboardNo = m_lCurrentOffset
                                        ' Generated arrows are placed through Init with the
                                        ' function-keyboard button type and m_lCurrentOffset as
                                        ' their keyboard number. Unlike copied keys, they are not
                                        ' flagged Changed.
                                        KeyboardControl1.Init(gblOptions.szAppPath, oKeyDetRec.m_KeyboardNo, oKeyDetRec.m_PageNo, oKeyDetRec.m_KeyCol, oKeyDetRec.m_KeyRow, oKeyDetRec.m_TextColour, oKeyDetRec.m_KeyColour, oKeyDetRec.m_KeyType, oKeyDetRec.KeyText, oKeyDetRec.m_KeyOffset, oKeyDetRec.m_KeysRight, oKeyDetRec.m_KeysDown, oKeyDetRec.m_SecurityEnabled, oKeyDetRec.m_SecurityGroups, oKeyDetRec.m_BtnImagePos, oKeyDetRec.m_szImageFileName, oKeyDetRec.m_FontFamily, oKeyDetRec.m_FontSize, oKeyDetRec.m_FontStyle, oKeyDetRec.m_UseItemDescription, oKeyDetRec.CountDownGroup, oKeyDetRec.ItemData, CustomControl.KeyboardControl.cButton.eKeyBoardType.FunctionKeyBoard, String.Empty, oKeyDetRec.m_eTextAlignment, oKeyDetRec.m_iModifier, oKeyDetRec.m_iPromptGroup)

                                        ' increment page
                                        iCurPage += 1

                                        ' The key that triggered the break is then placed at
                                        ' column 1, row 1 of the new page.
                                        iCurCol = 1
                                        iCurRow = 1
                                    End If
                                Else
                                    ' Later pages put a left arrow and then a right arrow in
                                    ' adjacent cells, and the cursor moves between the two.
                                    If iCurCol = KeyboardControl1.KeysAccross - 2 Then
                                        ' we need to add a page down key
                                        oKeyDetRec = New cKeyboardDetRec
                                        oKeyDetRec.m_KeyRow = iCurRow : oKeyDetRec.m_KeyCol = iCurCol
                                        oKeyDetRec.m_KeyColour = Color.Black.ToArgb : oKeyDetRec.m_KeysDown = 1 : oKeyDetRec.m_KeysRight = 1
                                        oKeyDetRec.m_PageNo = iCurPage
                                        oKeyDetRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePageDownDummyKey
                                        oKeyDetRec.m_TextColour = Color.White.ToArgb
                                        oKeyDetRec.KeyText = String.Empty
                                        oKeyDetRec.m_szImageFileName = "LeftArrow.bmp"
                                        oKeyDetRec.m_BtnImagePos = 3
                                        oKeyDetRec.m_KeyOffset = 2
                                        oKeyDetRec.m_KeyboardNo = m_lCurrentOffset
                                        KeyboardControl1.Init(gblOptions.szAppPath, oKeyDetRec.m_KeyboardNo, oKeyDetRec.m_PageNo, oKeyDetRec.m_KeyCol, oKeyDetRec.m_KeyRow, oKeyDetRec.m_TextColour, oKeyDetRec.m_KeyColour, oKeyDetRec.m_KeyType, oKeyDetRec.KeyText, oKeyDetRec.m_KeyOffset, oKeyDetRec.m_KeysRight, oKeyDetRec.m_KeysDown, oKeyDetRec.m_SecurityEnabled, oKeyDetRec.m_SecurityGroups, oKeyDetRec.m_BtnImagePos, oKeyDetRec.m_szImageFileName, oKeyDetRec.m_FontFamily, oKeyDetRec.m_FontSize, oKeyDetRec.m_FontStyle, oKeyDetRec.m_UseItemDescription, oKeyDetRec.CountDownGroup, oKeyDetRec.ItemData, CustomControl.KeyboardControl.cButton.eKeyBoardType.FunctionKeyBoard, String.Empty, oKeyDetRec.m_eTextAlignment, oKeyDetRec.m_iModifier, oKeyDetRec.m_iPromptGroup)
                                        iCurCol += 1

                                        oKeyDetRec = New cKeyboardDetRec
                                        oKeyDetRec.m_KeyRow = iCurRow : oKeyDetRec.m_KeyCol = iCurCol
                                        oKeyDetRec.m_KeyColour = Color.Black.ToArgb : oKeyDetRec.m_KeysDown = 1 : oKeyDetRec.m_KeysRight = 1
                                        oKeyDetRec.m_PageNo = iCurPage
                                        oKeyDetRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePageDownDummyKey
                                        oKeyDetRec.m_TextColour = Color.White.ToArgb
                                        oKeyDetRec.KeyText = String.Empty
                                        oKeyDetRec.m_szImageFileName = "RightArrow.bmp"
                                        oKeyDetRec.m_BtnImagePos = 3
                                        oKeyDetRec.m_KeyOffset = 1
                                        oKeyDetRec.m_KeyboardNo = m_lCurrentOffset
                                        KeyboardControl1.Init(gblOptions.szAppPath, oKeyDetRec.m_KeyboardNo, oKeyDetRec.m_PageNo, oKeyDetRec.m_KeyCol, oKeyDetRec.m_KeyRow, oKeyDetRec.m_TextColour, oKeyDetRec.m_KeyColour, oKeyDetRec.m_KeyType, oKeyDetRec.KeyText, oKeyDetRec.m_KeyOffset, oKeyDetRec.m_KeysRight, oKeyDetRec.m_KeysDown, oKeyDetRec.m_SecurityEnabled, oKeyDetRec.m_SecurityGroups, oKeyDetRec.m_BtnImagePos, oKeyDetRec.m_szImageFileName, oKeyDetRec.m_FontFamily, oKeyDetRec.m_FontSize, oKeyDetRec.m_FontStyle, oKeyDetRec.m_UseItemDescription, oKeyDetRec.CountDownGroup, oKeyDetRec.ItemData, CustomControl.KeyboardControl.cButton.eKeyBoardType.FunctionKeyBoard, String.Empty, oKeyDetRec.m_eTextAlignment, oKeyDetRec.m_iModifier, oKeyDetRec.m_iPromptGroup)


                                        ' increment page
                                        iCurPage += 1

                                        iCurCol = 1
                                        iCurRow = 1
                                    End If
                                End If
                            End If

                            ' Wraps to column 1 of the next row when the previous key filled the
                            ' row. This runs after the page check, so the break is tested before
                            ' the wrap.
                            If iCurCol > KeyboardControl1.KeysAccross Then
                                iCurCol = 1
                                iCurRow += 1
                            End If
                            ' Each copied key gets ID -1, the page, column and row from the
                            ' cursor, and a 1-by-1 span whatever its source span was. Its other
                            ' fields come from the source row, including the source KeyboardNo.
                            oButtonData = KeyboardControl1.InitFromDatabase(gblOptions.szAppPath, -1, oKeyDet.Fields("KeyboardNo"), iCurPage, iCurCol, iCurRow, oKeyDet.Fields("TextColour"), oKeyDet.Fields("KeyColour"), CType(oKeyDet.Fields("KeyType"), CustomControl.KeyboardControl.cButton.enumKeyTypes), oKeyDet.Fields("KeyText"), oKeyDet.Fields("KeyOffset"), 1, 1, oKeyDet.Fields("SecurityEnabled"), oKeyDet.Fields("SecurityGroups"), oKeyDet.Fields("BtnImagePos"), oKeyDet.Fields("ImageFileName"), oKeyDet.Fields("FontFamily"), oKeyDet.Fields("FontSize"), oKeyDet.Fields("FontBold"), oKeyDet.Fields("ButtonGroupNo"), CBool(oKeyDet.Fields("UseItemDescription")), CType(oKeyDet.IntValue("TextAlignment"), CustomControl.Theme.TextAlignment), CustomControl.KeyboardControl.cButton.eKeyBoardType.MainKeyBoard, oKeyDet.IntValue("Modifier"), oKeyDet.IntValue("PromptGroup"))
                            If oButtonData Is Nothing = False Then
                                ' Only copied keys are flagged Changed; the generated arrows are
                                ' left as they are.
                                oButtonData.Changed = True
                            End If

                            iCurCol += 1
                        End If

                        oKeyDet.MoveNext()
                    End While
                    oKeyDet.Close()
                    ' Repaints once, after all keys are placed, rather than after each key.
                    KeyboardControl1.SafeInvalidate()
                End If

            ElseIf iKeyBoardType = cKeyboardHeadRec.eKeyBoardType.QuickServiceKeyboard Then
                ' note we moved the dummy page down keys to the 2nd last column or 1st column
                ' we will need to skip these columns
                oQSKeyDet.OrderBy = "KeyboardNo,PageNo,KeyCol,KeyRow"
                ' Uses the same repacking as the main branch, but reads rows through
                ' cQuickServiceKeyboardDet from the quick-service detail data.
                If oQSKeyDet.Find(CInt(iKeyboardNo), -1, -1, -1, True) Then
                    Dim iCurCol As Integer = 1
                    Dim iCurRow As Integer = 1
                    Dim iCurPage As Integer = 1
                    Dim oKeyDetRec As cKeyboardDetRec
                    While oQSKeyDet.EOF = False
                        Dim bCanAdd As Boolean = True
                        Dim oButtonData As CustomControl.KeyboardControl.cButton
                        If oQSKeyDet.IntValue("KeyType") < 1 Then bCanAdd = False
                        If oQSKeyDet.IntValue("KeyType") = CInt(CustomControl.KeyboardControl.cButton.enumKeyTypes.ePageDownDummyKey) Then bCanAdd = False

                        If bCanAdd Then
                            ' we can add this key

                            ' we must check if we have reached the end of the page
                            If iCurRow = KeyboardControl1.KeysDown Then
                                If iCurPage = 1 Then
                                    If iCurCol = KeyboardControl1.KeysAccross - 1 Then
                                        ' we need to add a page down key
                                        oKeyDetRec = New cKeyboardDetRec
                                        oKeyDetRec.m_KeyRow = iCurRow : oKeyDetRec.m_KeyCol = iCurCol
                                        oKeyDetRec.m_KeyColour = Color.Black.ToArgb : oKeyDetRec.m_KeysDown = 1 : oKeyDetRec.m_KeysRight = 1
                                        oKeyDetRec.m_PageNo = iCurPage
                                        oKeyDetRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePageDownDummyKey
                                        oKeyDetRec.m_TextColour = Color.White.ToArgb
                                        oKeyDetRec.KeyText = String.Empty
                                        oKeyDetRec.m_szImageFileName = "RightArrow.bmp"
                                        oKeyDetRec.m_BtnImagePos = 3
                                        oKeyDetRec.m_KeyOffset = 1
                                        oKeyDetRec.m_KeyboardNo = m_lCurrentOffset
                                        KeyboardControl1.Init(gblOptions.szAppPath, oKeyDetRec.m_KeyboardNo, oKeyDetRec.m_PageNo, oKeyDetRec.m_KeyCol, oKeyDetRec.m_KeyRow, oKeyDetRec.m_TextColour, oKeyDetRec.m_KeyColour, oKeyDetRec.m_KeyType, oKeyDetRec.KeyText, oKeyDetRec.m_KeyOffset, oKeyDetRec.m_KeysRight, oKeyDetRec.m_KeysDown, oKeyDetRec.m_SecurityEnabled, oKeyDetRec.m_SecurityGroups, oKeyDetRec.m_BtnImagePos, oKeyDetRec.m_szImageFileName, oKeyDetRec.m_FontFamily, oKeyDetRec.m_FontSize, oKeyDetRec.m_FontStyle, oKeyDetRec.m_UseItemDescription, oKeyDetRec.CountDownGroup, oKeyDetRec.ItemData, CustomControl.KeyboardControl.cButton.eKeyBoardType.FunctionKeyBoard, String.Empty, oKeyDetRec.m_eTextAlignment, oKeyDetRec.m_iModifier, oKeyDetRec.m_iPromptGroup)

                                        ' increment page
                                        iCurPage += 1

                                        iCurCol = 1
                                        iCurRow = 1
                                    End If
                                Else
                                    If iCurCol = KeyboardControl1.KeysAccross - 2 Then
                                        ' we need to add a page down key
                                        oKeyDetRec = New cKeyboardDetRec
                                        oKeyDetRec.m_KeyRow = iCurRow : oKeyDetRec.m_KeyCol = iCurCol
                                        oKeyDetRec.m_KeyColour = Color.Black.ToArgb : oKeyDetRec.m_KeysDown = 1 : oKeyDetRec.m_KeysRight = 1
                                        oKeyDetRec.m_PageNo = iCurPage
                                        oKeyDetRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePageDownDummyKey
                                        oKeyDetRec.m_TextColour = Color.White.ToArgb
                                        oKeyDetRec.KeyText = String.Empty
                                        oKeyDetRec.m_szImageFileName = "LeftArrow.bmp"
                                        oKeyDetRec.m_BtnImagePos = 3
                                        oKeyDetRec.m_KeyOffset = 2
                                        oKeyDetRec.m_KeyboardNo = m_lCurrentOffset
                                        ' Unlike the main branch, this left arrow's alignment
                                        ' argument is fixed to Left instead of the record's own
                                        ' value.
                                        KeyboardControl1.Init(gblOptions.szAppPath, oKeyDetRec.m_KeyboardNo, oKeyDetRec.m_PageNo, oKeyDetRec.m_KeyCol, oKeyDetRec.m_KeyRow, oKeyDetRec.m_TextColour, oKeyDetRec.m_KeyColour, oKeyDetRec.m_KeyType, oKeyDetRec.KeyText, oKeyDetRec.m_KeyOffset, oKeyDetRec.m_KeysRight, oKeyDetRec.m_KeysDown, oKeyDetRec.m_SecurityEnabled, oKeyDetRec.m_SecurityGroups, oKeyDetRec.m_BtnImagePos, oKeyDetRec.m_szImageFileName, oKeyDetRec.m_FontFamily, oKeyDetRec.m_FontSize, oKeyDetRec.m_FontStyle, oKeyDetRec.m_UseItemDescription, oKeyDetRec.CountDownGroup, oKeyDetRec.ItemData, CustomControl.KeyboardControl.cButton.eKeyBoardType.FunctionKeyBoard, String.Empty, CustomControl.Theme.TextAlignment.Left, oKeyDetRec.m_iModifier, oKeyDetRec.m_iPromptGroup)
                                        iCurCol += 1

                                        oKeyDetRec = New cKeyboardDetRec
                                        oKeyDetRec.m_KeyRow = iCurRow : oKeyDetRec.m_KeyCol = iCurCol
                                        oKeyDetRec.m_KeyColour = Color.Black.ToArgb : oKeyDetRec.m_KeysDown = 1 : oKeyDetRec.m_KeysRight = 1
                                        oKeyDetRec.m_PageNo = iCurPage
                                        oKeyDetRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePageDownDummyKey
                                        oKeyDetRec.m_TextColour = Color.White.ToArgb
                                        oKeyDetRec.KeyText = String.Empty
                                        oKeyDetRec.m_szImageFileName = "RightArrow.bmp"
                                        oKeyDetRec.m_BtnImagePos = 3
                                        oKeyDetRec.m_KeyOffset = 1
                                        oKeyDetRec.m_KeyboardNo = m_lCurrentOffset
                                        KeyboardControl1.Init(gblOptions.szAppPath, oKeyDetRec.m_KeyboardNo, oKeyDetRec.m_PageNo, oKeyDetRec.m_KeyCol, oKeyDetRec.m_KeyRow, oKeyDetRec.m_TextColour, oKeyDetRec.m_KeyColour, oKeyDetRec.m_KeyType, oKeyDetRec.KeyText, oKeyDetRec.m_KeyOffset, oKeyDetRec.m_KeysRight, oKeyDetRec.m_KeysDown, oKeyDetRec.m_SecurityEnabled, oKeyDetRec.m_SecurityGroups, oKeyDetRec.m_BtnImagePos, oKeyDetRec.m_szImageFileName, oKeyDetRec.m_FontFamily, oKeyDetRec.m_FontSize, oKeyDetRec.m_FontStyle, oKeyDetRec.m_UseItemDescription, oKeyDetRec.CountDownGroup, oKeyDetRec.ItemData, CustomControl.KeyboardControl.cButton.eKeyBoardType.FunctionKeyBoard, String.Empty, oKeyDetRec.m_eTextAlignment, oKeyDetRec.m_iModifier, oKeyDetRec.m_iPromptGroup)


                                        ' increment page
                                        iCurPage += 1

                                        iCurCol = 1
                                        iCurRow = 1
                                    End If
                                End If
                            End If

                            If iCurCol > KeyboardControl1.KeysAccross Then
                                iCurCol = 1
                                iCurRow += 1
                            End If
                            ' Copied quick-service keys are created with the main-keyboard button
                            ' type, as in the main branch.
                            oButtonData = KeyboardControl1.InitFromDatabase(gblOptions.szAppPath, -1, oQSKeyDet.Fields("KeyboardNo"), iCurPage, iCurCol, iCurRow, oQSKeyDet.Fields("TextColour"), oQSKeyDet.Fields("KeyColour"), CType(oQSKeyDet.Fields("KeyType"), CustomControl.KeyboardControl.cButton.enumKeyTypes), oQSKeyDet.Fields("KeyText"), oQSKeyDet.Fields("KeyOffset"), 1, 1, oQSKeyDet.Fields("SecurityEnabled"), oQSKeyDet.Fields("SecurityGroups"), oQSKeyDet.Fields("BtnImagePos"), oQSKeyDet.Fields("ImageFileName"), oQSKeyDet.Fields("FontFamily"), oQSKeyDet.Fields("FontSize"), oQSKeyDet.Fields("FontBold"), oQSKeyDet.Fields("ButtonGroupNo"), CBool(oQSKeyDet.Fields("UseItemDescription")), CType(oQSKeyDet.IntValue("TextAlignment"), CustomControl.Theme.TextAlignment), CustomControl.KeyboardControl.cButton.eKeyBoardType.MainKeyBoard, oQSKeyDet.IntValue("Modifier"), oQSKeyDet.IntValue("PromptGroup"))
                            If oButtonData Is Nothing = False Then
                                oButtonData.Changed = True
                            End If

                            iCurCol += 1
                        End If

                        oQSKeyDet.MoveNext()
                    End While
                    oQSKeyDet.Close()
                    KeyboardControl1.SafeInvalidate()
                End If
            End If
        End If

        ' The message box is disposed on both answers; the readers are closed inside each branch
        ' that opened them.
        frm.Dispose()
        frm = Nothing
    End Sub

    Private Sub Label9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label9.Click

    End Sub
End Class
End Namespace
