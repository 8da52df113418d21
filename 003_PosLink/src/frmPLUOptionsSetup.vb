' Drives an editor for one condiment options set, identified by an offset, that groups option
' buttons into sections, rows and columns. LoadRecord reads the header, section and detail tables
' for m_lCurrentOffset and builds the sections in ButtonOptionsList1. SaveThisScreen writes them
' back: header first, then it wipes and rewrites the section and detail rows for the target
' offset. A list on the side holds PLUs or image files that can be dragged onto the grid. The copy
' command reuses SaveThisScreen to write the current layout under another offset.
Imports EposDatabase
Imports System.Drawing.Color
Imports CustomControl.Theme

Public Class frmPLUOptionsSetup
    Inherits frmProgramBase

    ''' <summary>
    ''' Recordset objects shared by load, save, copy and delete. Each Open in this form is followed
    ''' by a Close before the same object is opened again, so calls on one object must not overlap.
    ''' </summary>
    Private m_objCondimentOptionsHead As New EposDatabase.cCondimentOptionsHeader
    Private m_objCondimentOptionsSections As New EposDatabase.cCondimentOptionsSections
    Private m_objCondimentOptionsDet As New EposDatabase.cCondimentOptionsDetail
    Private m_objCondimentOptionsHeadRec As EposDatabase.cCondimentOptionsHeader.cCondimentOptionsHeaderRec
    ''' <summary>
    ''' Key type the side list currently shows. It is set in PopulateItemList and read again when
    ''' items are dragged and when the sales group filter changes.
    ''' </summary>
    Private m_eCurrentType As CustomControl.ButtonOptionsList.enumKeyTypes

#Region "Save Screen Stuff"
    ''' <summary>
    ''' Saves to the offset loaded last and returns True whatever SaveThisScreen manages to write.
    ''' </summary>
    Public Overrides Function SaveRecord() As Boolean
        SaveThisScreen(m_lCurrentOffset)
        Return True
    End Function

    ''' <summary>
    ''' Writes the editor's contents under lOffset. It upserts the header row, then deletes every
    ''' section and detail row for that offset and writes them again from SectionsArray. Sections,
    ''' rows and buttons are numbered from 1 by their list position, so rows removed in the editor
    ''' leave no stale records behind.
    ''' </summary>
    Public Sub SaveThisScreen(ByVal lOffset As Long)
        Dim bOK As Boolean = False

        ' Looks up the header by offset. If no row exists, one is added with the offset as its
        ' key; otherwise the existing row is edited.
        If m_objCondimentOptionsHead.Open("Select * From " & m_objCondimentOptionsHead.Tablename & " Where Offset=" & lOffset, False) = True Then
            If m_objCondimentOptionsHead.EOF = True Then
                m_objCondimentOptionsHead.AddNew()
                m_objCondimentOptionsHead.SetFields("Offset", lOffset)
            Else
                m_objCondimentOptionsHead.Edit()
            End If

            m_objCondimentOptionsHead.SetFields("Description", txtDescription.Text)
            ' The old children are deleted only when the header update succeeds. A failed header
            ' write therefore leaves all existing sections and buttons untouched.
            bOK = m_objCondimentOptionsHead.Update()

        End If

        m_objCondimentOptionsHead.Close()

        If bOK = True Then
            ' The rewrite runs only if both deletes report success. If the detail delete fails,
            ' the section delete is not attempted, because AndAlso short-circuits.
            If m_objCondimentOptionsDet.DeleteDet(lOffset) = True AndAlso m_objCondimentOptionsSections.DeleteDet(lOffset) = True Then
                'Save The Sections
                Dim arrData As ArrayList = ButtonOptionsList1.SectionsArray
                If arrData.Count > 0 Then
                    Dim iSectionNo As Integer
                    Dim objSection As CustomControl.ButtonOptionsList.cButtonOptionsListSection
                    ' Section numbers come from the position in SectionsArray plus one. For
                    ' example, the third section in the editor is stored with SectionNo 3.
                    For iCount As Integer = 0 To arrData.Count - 1 Step 1
                        iSectionNo = iCount + 1
                        objSection = arrData.Item(iCount)
                        ' The per-section lookup still handles an existing row by editing it.
                        ' After the delete above, it normally finds none and adds a new one.
                        If m_objCondimentOptionsSections.Open("Select * From " & m_objCondimentOptionsSections.Tablename & " Where Offset=" & lOffset & " AND SectionNo=" & iSectionNo, False) = True Then
                            If m_objCondimentOptionsSections.EOF = True Then
                                m_objCondimentOptionsSections.AddNew()
                                m_objCondimentOptionsSections.SetFields("Offset", lOffset)
                                m_objCondimentOptionsSections.SetFields("SectionNo", iSectionNo)
                            Else
                                m_objCondimentOptionsSections.Edit()
                            End If
                            m_objCondimentOptionsSections.SetFields("Description", objSection.GroupTitle)
                            m_objCondimentOptionsSections.SetFields("BackColour", objSection.BackColour.ToArgb)
                            m_objCondimentOptionsSections.SetFields("FontFamily", objSection.FontName)
                            m_objCondimentOptionsSections.SetFields("FontSize", objSection.FontSize)
                            m_objCondimentOptionsSections.SetFields("FontBold", objSection.m_bFontBold)
                            m_objCondimentOptionsSections.SetFields("TextColour", objSection.TextColor.ToArgb)
                            m_objCondimentOptionsSections.SetFields("ImageFileName", objSection.ImageFileName)
                            m_objCondimentOptionsSections.SetFields("BtnImagePos", objSection.ImagePosition)

                            ' Packs sixteen booleans into one number in argument order. Only the
                            ' first two carry section settings here; the other fourteen are stored
                            ' as False.
                            m_objCondimentOptionsSections.SetFields("Flags1", cRecordset.ConvertFlagToDecimal(objSection.UseSectionCounters, objSection.OutPutNoWhenChanging, False, False, False, False, False, False, False, False, False, False, False, False, False, False))
                            m_objCondimentOptionsSections.SetFields("FreeItems", objSection.FreeItems)

                            m_objCondimentOptionsSections.Update()
                        End If
                        ' Each section's recordset is closed before its buttons are written, even
                        ' when Open failed.
                        m_objCondimentOptionsSections.Close()
                        'do the grid
                        For iRowCount As Integer = 0 To objSection.m_arrRows.Count - 1 Step 1
                            Dim objOptionsRow As CustomControl.ButtonOptionsList.cButtonOptionsListSection.cButtonOptionsRow
                            ' Row and button numbers are also 1-based positions within the
                            ' section. For example, the second item in the third row is stored as
                            ' RowNo 3, ButtonNo 2.
                            Dim iRow As Integer = iRowCount + 1
                            objOptionsRow = objSection.m_arrRows.Item(iRowCount)
                            ' Every entry in m_arrCols gets a record, so the stored ButtonNo
                            ' follows list order rather than any column the item claims.
                            For iColCount As Integer = 0 To objOptionsRow.m_arrCols.Count - 1 Step 1
                                Dim objButtonOptionsItem As CustomControl.ButtonOptionsList.cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem
                                Dim iCol As Integer = iColCount + 1
                                objButtonOptionsItem = objOptionsRow.m_arrCols.Item(iColCount)

                                ' Detail rows are keyed by offset, section, row and button. The
                                ' same edit-or-add pattern as the header is used.
                                If m_objCondimentOptionsDet.Open("Select * From " & m_objCondimentOptionsDet.Tablename & " Where Offset=" & lOffset & " AND SectionNo=" & iSectionNo & " AND RowNo=" & iRow & " AND ButtonNo=" & iCol, False) = True Then
                                    If m_objCondimentOptionsDet.EOF = True Then
                                        m_objCondimentOptionsDet.AddNew()
                                        m_objCondimentOptionsDet.SetFields("Offset", lOffset)
                                        m_objCondimentOptionsDet.SetFields("SectionNo", iSectionNo)
                                        m_objCondimentOptionsDet.SetFields("RowNo", iRow)
                                        m_objCondimentOptionsDet.SetFields("ButtonNo", iCol)
                                    Else
                                        m_objCondimentOptionsDet.Edit()
                                    End If
                                    m_objCondimentOptionsDet.SetFields("KeyText", objButtonOptionsItem.KeyText)
                                    m_objCondimentOptionsDet.SetFields("KeyColour", objButtonOptionsItem.m_ButtonColour.ToArgb)
                                    m_objCondimentOptionsDet.SetFields("KeyOffset", objButtonOptionsItem.m_lOffset)
                                    m_objCondimentOptionsDet.SetFields("KeysRight", objButtonOptionsItem.m_lKeysRight)
                                    m_objCondimentOptionsDet.SetFields("FontFamily", objButtonOptionsItem.m_szFontName)
                                    m_objCondimentOptionsDet.SetFields("FontSize", objButtonOptionsItem.m_iFontSize)
                                    m_objCondimentOptionsDet.SetFields("FontBold", objButtonOptionsItem.m_bFontBold)
                                    m_objCondimentOptionsDet.SetFields("TextColour", objButtonOptionsItem.m_TextColor.ToArgb)
                                    m_objCondimentOptionsDet.SetFields("Factor", objButtonOptionsItem.m_iFactor)
                                    m_objCondimentOptionsDet.SetFields("ImageFileName", objButtonOptionsItem.m_szImageFileName)
                                    m_objCondimentOptionsDet.SetFields("BtnImagePos", objButtonOptionsItem.m_eImagePosition)
                                    m_objCondimentOptionsDet.SetFields("IsDefault", objButtonOptionsItem.m_bDefault)
                                    m_objCondimentOptionsDet.SetFields("GroupGUID", objButtonOptionsItem.OptionsGroup)
                                    m_objCondimentOptionsDet.SetFields("Modifier", objButtonOptionsItem.m_iModifier)
                                    m_objCondimentOptionsDet.SetFields("FactorPrice", objButtonOptionsItem.m_dFactorPrice)
                                    ' Only OverridePLUPrice is stored in the first flag position;
                                    ' LoadRecord reads it back from the same position with
                                    ' ConvertDecimalToFlag.
                                    m_objCondimentOptionsDet.SetFields("Flags1", cRecordset.ConvertFlagToDecimal(objButtonOptionsItem.OverridePLUPrice, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False))
                                    m_objCondimentOptionsDet.Update()
                                End If
                                m_objCondimentOptionsDet.Close()
                            Next iColCount
                        Next iRowCount

                    Next iCount
                End If
            End If
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Fills the theme combo with a fixed list of display names, each carrying a
    ''' CustomControl.fsButton.Themes value as its data. It then selects the entry matching the
    ''' global default theme. BeginUpdate and EndUpdate hold off repainting while the items are
    ''' added.
    ''' </summary>
    Public Sub InitThemesCombo()
        comtheme.BeginUpdate()
        comtheme.Items.Clear()
        Dim obj As CustomControl.ComboBoxExItem
        obj = New CustomControl.ComboBoxExItem
        obj.SetItem(1, "LiquidChrome XP")
        obj.ItemData = CustomControl.fsButton.Themes.LiquidChrome
        comtheme.Items.Add(obj)
        obj = New CustomControl.ComboBoxExItem
        obj.SetItem(1, "SoftGlass XP")
        obj.ItemData = CustomControl.fsButton.Themes.SoftGlassXP
        comtheme.Items.Add(obj)
        obj = New CustomControl.ComboBoxExItem
        obj.SetItem(1, "Windows XP")
        obj.ItemData = CustomControl.fsButton.Themes.WindowsXP
        comtheme.Items.Add(obj)
        obj = New CustomControl.ComboBoxExItem
        obj.SetItem(1, "Square 1")
        obj.ItemData = CustomControl.fsButton.Themes.Square
        comtheme.Items.Add(obj)
        obj = New CustomControl.ComboBoxExItem
        obj.SetItem(1, "Square 2")
        obj.ItemData = CustomControl.fsButton.Themes.Square2
        comtheme.Items.Add(obj)
        obj = New CustomControl.ComboBoxExItem
        obj.SetItem(1, "Square 3")
        obj.ItemData = CustomControl.fsButton.Themes.Square3
        comtheme.Items.Add(obj)
        obj = New CustomControl.ComboBoxExItem
        obj.SetItem(1, "Aqua")
        obj.ItemData = CustomControl.fsButton.Themes.Aqua
        comtheme.Items.Add(obj)
        obj = New CustomControl.ComboBoxExItem
        obj.SetItem(1, "Office 2003")
        obj.ItemData = CustomControl.fsButton.Themes.Office
        comtheme.Items.Add(obj)
        obj = New CustomControl.ComboBoxExItem
        obj.SetItem(1, "Macintosh")
        obj.ItemData = CustomControl.fsButton.Themes.MacOSX
        comtheme.Items.Add(obj)
        obj = New CustomControl.ComboBoxExItem
        obj.SetItem(1, "SoftTouch")
        obj.ItemData = CustomControl.fsButton.Themes.SoftTouch
        comtheme.Items.Add(obj)
        obj = New CustomControl.ComboBoxExItem
        obj.SetItem(1, "Vista")
        obj.ItemData = CustomControl.fsButton.Themes.Vista
        comtheme.Items.Add(obj)
        obj = New CustomControl.ComboBoxExItem
        obj.SetItem(1, "Simple Square")
        obj.ItemData = CustomControl.fsButton.Themes.ButtonMaxx
        comtheme.Items.Add(obj)
        obj = New CustomControl.ComboBoxExItem
        obj.SetItem(1, "Windows8")
        obj.ItemData = CustomControl.fsButton.Themes.Windows8
        comtheme.Items.Add(obj)
        comtheme.SelectedItemData = cGlobalOptions.GetOption.DefaultTheme
        comtheme.EndUpdate()
    End Sub

    ''' <summary>
    ''' Choosing another sales group reloads the side list for the key type already shown.
    ''' </summary>
    Private Sub comSalesGrpFilter_SelectionChangeCommitted(sender As System.Object, e As System.EventArgs) Handles comSalesGrpFilter.SelectionChangeCommitted
        PopulateItemList(m_eCurrentType)
    End Sub

    ''' <summary>
    ''' The filter combo starts hidden and is shown again only when PopulateItemList displays PLUs.
    ''' It is filled with the sales groups plus an "&lt;&lt;ALL&gt;&gt;" entry.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        comSalesGrpFilter.Visible = False

        Dim objsalesgrp As New EposDatabase.cSalesGroups()
        objsalesgrp.InitCombo(comSalesGrpFilter, "<<ALL>>")
        objsalesgrp.Close()

        InitThemesCombo()

        comtheme.SelectedItemData = cGlobalOptions.GetOption.DefaultTheme

        ' The type combo gets two entries: "Plus", which carries ePLU, and "Images", which carries
        ' 99. PopulateItemList recognises 99 as the image list, so both values must stay in step.
        Dim obj = New CustomControl.ComboBoxExItem()

        obj.SetItem(1, "Plus")
        obj.ItemData = CustomControl.ButtonOptionsList.enumKeyTypes.ePLU
        comboTypes.Items.Add(obj)


        obj = New CustomControl.ComboBoxExItem()
        obj.SetItem(1, "Images")
        obj.ItemData = CType(99, CustomControl.ButtonOptionsList.enumKeyTypes)
        comboTypes.Items.Add(obj)

        ' Selecting index 0 in code does not raise SelectionChangeCommitted, so the side list is
        ' filled explicitly on the next line.
        comboTypes.SelectedIndex = 0

        PopulateItemList(comboTypes.SelectedItemData)

    End Sub

    ''' <summary>
    ''' Starts a drag from the side list when the left button is held over an item. The drag carries
    ''' all selected items as text.
    ''' </summary>
    Private Sub m_objListView_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstItems.MouseMove

        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim ptCurrentPoint As Point = New Point(e.X, e.Y)
            Dim objSender As ListView = CType(sender, ListView)
            Dim szData As String = ""

            ' HitTest only checks that the pointer is over some item. The data sent comes from
            ' SelectedItems, which may include items other than the one under the pointer.
            If objSender.HitTest(ptCurrentPoint).Item IsNot Nothing Then

                Dim objData As New DataObject()

                Dim objItem As ListViewItem

                ' Each selected item becomes five fields, each ended by ChrW(3), and the record is
                ' closed by ChrW(4). The fields are the literal "1", the current key type as an
                ' integer, subitem 1's text, the item text and the tag as a string. For example,
                ' two selected items produce two ChrW(4)-terminated records in one string.
                For Each objItem In objSender.SelectedItems
                    szData &= "1" & ChrW(3)
                    szData &= (CType(m_eCurrentType, Integer)) & ChrW(3)
                    szData &= objItem.SubItems(1).Text & ChrW(3)
                    szData &= objItem.Text & ChrW(3)
                    szData &= cUtilities.ObjectToString(objItem.Tag) & ChrW(3) & ChrW(4)
                Next

                ' The payload goes out as plain text with the Move effect, so a drop target has to
                ' split it on the two separator characters.
                objData.SetData(DataFormats.Text, szData)
                objSender.DoDragDrop(objData, DragDropEffects.Move)

            End If

        End If

    End Sub

    ''' <summary>
    ''' The list is reloaded only when the chosen entry has item data.
    ''' </summary>
    Private Sub objTypesCombo_SelectionChangeCommitted(sender As System.Object, e As System.EventArgs) Handles comboTypes.SelectionChangeCommitted
        If comboTypes.SelectedItemData IsNot Nothing Then
            PopulateItemList(comboTypes.SelectedItemData)
        End If
    End Sub
    ''' <summary>
    ''' Lists the image files found in the "Keyboard" folder under gblOptions.szImageFolders. The
    ''' first row is always a "&lt;NO IMAGE&gt;" entry at position 0.
    ''' </summary>
    Private Sub PopulateItemListWithImages()

        lstItems.Items.Clear()
        lstItems.BeginUpdate()
        Dim objListViewItem As ListViewItem

        ' Item text is a running position number. The blank entry takes 0, and each accepted file
        ' takes the next number.
        Dim iPos As Integer = 0
        objListViewItem = New ListViewItem
        objListViewItem.Text = iPos
        objListViewItem.SubItems.Add("<NO IMAGE>")
        objListViewItem.Tag = String.Empty

        'Add the Blank Item to the List
        lstItems.Items.Add(objListViewItem)

        iPos += 1

        Dim szExt As String = ""


        'Get All The Images from the Image Folders
        If System.IO.Directory.Exists(gblOptions.szImageFolders & "Keyboard") = True Then    'Got our Images
            ' If the folder does not exist, or GetFilesEx returns Nothing, the list keeps only the
            ' blank entry.
            Dim arrFiles() As String = cUtilities.GetFilesEx(gblOptions.szImageFolders & "Keyboard", "*.*")
            If arrFiles IsNot Nothing Then
                Dim strFile As String
                Dim bIsValid As Boolean
                For Each strFile In arrFiles
                    ' The extension is lower-cased before matching, so names such as "A.PNG" are
                    ' accepted. Files with other extensions are skipped without using up a
                    ' position number. For example, a.PNG, b.txt and c.jpg become items 1 and 2.
                    szExt = System.IO.Path.GetExtension(strFile).ToLower
                    Select Case szExt
                        Case ".bmp", ".jpg", ".jpeg", ".png", ".gif"
                            bIsValid = True
                        Case Else
                            bIsValid = False
                    End Select

                    If bIsValid = True Then
                        objListViewItem = New ListViewItem
                        objListViewItem.Text = iPos
                        objListViewItem.SubItems.Add(System.IO.Path.GetFileName(strFile))
                        ' The tag holds gblOptions.szAppPath, not the image folder, and is carried
                        ' into the drag payload as its last field.
                        objListViewItem.Tag = gblOptions.szAppPath
                        lstItems.Items.Add(objListViewItem)
                        iPos += 1
                    End If
                Next
            End If
        End If

        lstItems.EndUpdate()

    End Sub
    ''' <summary>
    ''' Switches the side list to the given key type and records it in m_eCurrentType. The sales
    ''' group filter is visible only for PLUs. Any other type leaves the list as it was, because the
    ''' Select Case has no Else branch.
    ''' </summary>
    Private Sub PopulateItemList(ByVal eKeyType As CustomControl.ButtonOptionsList.enumKeyTypes)
        m_eCurrentType = eKeyType
        If comSalesGrpFilter IsNot Nothing Then
            comSalesGrpFilter.Visible = False
        End If

        Select Case eKeyType
            Case CustomControl.ButtonOptionsList.enumKeyTypes.ePLU
                ' The group passed to InitListView starts at 0. It takes the filter's value only
                ' when an entry is selected.
                Dim iSalesGrp As Integer = 0
                If comSalesGrpFilter IsNot Nothing Then
                    comSalesGrpFilter.Visible = True
                    ' With no selection yet, the first filter entry is selected for later use, but
                    ' this fill still passes 0.
                    If comSalesGrpFilter.SelectedItemData IsNot Nothing Then
                        iSalesGrp = comSalesGrpFilter.SelectedItemData
                    Else
                        comSalesGrpFilter.SelectFirstItem()
                    End If
                End If
                Dim objplu As New EposDatabase.cPlu()
                objplu.InitListView(lstItems, iSalesGrp)
                objplu.Close()
            ' Value 99 is the "Images" entry added in the constructor.
            Case 99
                PopulateItemListWithImages()
        End Select
    End Sub

    ''' <summary>
    ''' Resets the editor and rebuilds it from the three tables for lOffset. The szItemData argument
    ''' is not used here. It always returns True, even if nothing is found.
    ''' </summary>
    Public Overrides Function LoadRecord(lOffset As Long, szItemData As String) As Boolean

        ' SizeIt runs first so that the list heights below are worked out from the control's
        ' height for the current form size.
        m_lCurrentOffset = lOffset
        SizeIt()
        ButtonOptionsList1.Clear(False)
        ButtonOptionsList1.ItemPadding = 5
        ButtonOptionsList1.Cols = 8
        ButtonOptionsList1.ProgramMode = True
        ButtonOptionsList1.BackColor = Color.AntiqueWhite
        ButtonOptionsList1.DefaultFontBold = False
        ' Eleven list rows fit the control's height, and section headers are half a row tall. For
        ' example, a height of 753 gives rows of about 68 and headers of about 34.
        ButtonOptionsList1.ListItemHeight = ButtonOptionsList1.Height / 11
        ButtonOptionsList1.HeaderItemHeight = (ButtonOptionsList1.ListItemHeight) / 2
        ButtonOptionsList1.ButtonTextColour = cGlobalOptions.GetOption.m_ButtonTextColour
        ButtonOptionsList1.ButtonColour = cGlobalOptions.GetOption.m_ButtonColour
        ButtonOptionsList1.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme
        ButtonOptionsList1.DefaultFontSize = cGlobalOptions.GetOption.DefaultFontSize
        ButtonOptionsList1.DefaultFontName = cGlobalOptions.GetOption.DefaultFontName

        'Get The Main Record
        If m_objCondimentOptionsHead.Open("Select * From " & m_objCondimentOptionsHead.Tablename & " Where Offset=" & m_lCurrentOffset, False) = True Then
            ' The copy button is shown only when a header already exists for this offset, so a
            ' new, unsaved offset cannot be copied.
            If m_objCondimentOptionsHead.EOF = False Then
                txtDescription.Text = m_objCondimentOptionsHead.Fields("Description")
                COPYButtonVisible = True
            Else
                COPYButtonVisible = False
            End If
        End If
        m_objCondimentOptionsHead.Close()

        ' Sections are read in SectionNo order and added in that order, so the stored numbering
        ' sets the on-screen order.
        If m_objCondimentOptionsSections.Open("Select * From " & m_objCondimentOptionsSections.Tablename & " Where Offset=" & m_lCurrentOffset & " Order By Offset, SectionNo", False) = True Then
            While m_objCondimentOptionsSections.EOF = False
                Dim objSectionRec As New EposDatabase.cCondimentOptionsSections.cCondimentOptionsSectionsRec
                objSectionRec.InitFromDataBase(m_objCondimentOptionsSections)
                Dim objSection As New CustomControl.ButtonOptionsList.cButtonOptionsListSection
                objSection.GroupTitle = m_objCondimentOptionsSections.StringValue("Description")
                objSection.BackColour = m_objCondimentOptionsSections.ColourValue("BackColour")
                objSection.FontName = m_objCondimentOptionsSections.StringValue("FontFamily")
                objSection.FontSize = m_objCondimentOptionsSections.LongValue("FontSize")
                objSection.m_bFontBold = m_objCondimentOptionsSections.BoolValue("FontBold")
                objSection.TextColor = m_objCondimentOptionsSections.ColourValue("TextColour")
                objSection.SetImageFileName(gblOptions.szAppPath, m_objCondimentOptionsSections.StringValue("ImageFileName"))
                objSection.ImagePosition = m_objCondimentOptionsSections.LongValue("BtnImagePos")
                objSection.FreeItems = m_objCondimentOptionsSections.LongValue("FreeItems")
                ' The two section flags come from the record object filled from the same row, not
                ' from the raw Flags1 field.
                objSection.UseSectionCounters = objSectionRec.UseSectionCounters
                objSection.OutPutNoWhenChanging = objSectionRec.OutPutNoWhenChanging
                ' A SortedList keyed by RowNo collects the rows so they can be added in ascending
                ' order. Gaps close up: stored rows 1 and 3 become two adjacent rows.
                Dim arrSortedIndex As New SortedList
                ' Buttons are read for this offset and section only, ordered by row and then
                ' button.
                If m_objCondimentOptionsDet.Open("Select * From " & m_objCondimentOptionsDet.Tablename & " Where Offset=" & m_lCurrentOffset & " AND SectionNo=" & m_objCondimentOptionsSections.LongValue("SectionNo") & " ORDER BY Rowno, buttonno", False) = True Then
                    While m_objCondimentOptionsDet.EOF = False
                        Dim lRowNo As Long = m_objCondimentOptionsDet.LongValue("RowNo")
                        Dim lButtonNo As Long = m_objCondimentOptionsDet.LongValue("ButtonNo")
                        ' Buttons with a ButtonNo above Cols (8) are skipped entirely, and their
                        ' rows are not created.
                        If lButtonNo <= ButtonOptionsList1.Cols Then
                            Dim objOptionsRow As CustomControl.ButtonOptionsList.cButtonOptionsListSection.cButtonOptionsRow
                            ' The first button of a RowNo creates that row. Later buttons with the
                            ' same RowNo are added to it.
                            If arrSortedIndex.ContainsKey(lRowNo) = True Then
                                objOptionsRow = arrSortedIndex.Item(lRowNo)
                            Else
                                objOptionsRow = New CustomControl.ButtonOptionsList.cButtonOptionsListSection.cButtonOptionsRow
                                arrSortedIndex.Add(lRowNo, objOptionsRow)
                            End If
                            Dim objButtonOptionsItem As New CustomControl.ButtonOptionsList.cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem
                            objButtonOptionsItem.KeyText = m_objCondimentOptionsDet.StringValue("KeyText")
                            objButtonOptionsItem.m_ButtonColour = m_objCondimentOptionsDet.ColourValue("KeyColour")
                            objButtonOptionsItem.m_lOffset = m_objCondimentOptionsDet.LongValue("KeyOffset")
                            objButtonOptionsItem.m_lKeysRight = m_objCondimentOptionsDet.LongValue("KeysRight")
                            objButtonOptionsItem.m_szFontName = m_objCondimentOptionsDet.StringValue("FontFamily")
                            objButtonOptionsItem.m_iFontSize = m_objCondimentOptionsDet.LongValue("FontSize")
                            objButtonOptionsItem.m_bFontBold = m_objCondimentOptionsDet.BoolValue("FontBold")
                            objButtonOptionsItem.m_TextColor = m_objCondimentOptionsDet.ColourValue("TextColour")
                            objButtonOptionsItem.m_iFactor = m_objCondimentOptionsDet.LongValue("Factor")
                            objButtonOptionsItem.SetImageFileName(gblOptions.szAppPath, m_objCondimentOptionsDet.StringValue("ImageFileName"))
                            objButtonOptionsItem.m_eImagePosition = m_objCondimentOptionsDet.LongValue("BtnImagePos")
                            objButtonOptionsItem.m_bDefault = m_objCondimentOptionsDet.BoolValue("IsDefault")
                            objButtonOptionsItem.OptionsGroup = m_objCondimentOptionsDet.StringValue("GroupGUID")
                            objButtonOptionsItem.m_iModifier = m_objCondimentOptionsDet.IntValue("Modifier")
                            objButtonOptionsItem.m_dFactorPrice = m_objCondimentOptionsDet.DoubleValue("FactorPrice")
                            Dim lFlags1 As Long
                            lFlags1 = m_objCondimentOptionsDet.LongValue("Flags1")
                            ' Decodes the flag number in the same bit position that SaveThisScreen
                            ' used for OverridePLUPrice.
                            cRecordset.ConvertDecimalToFlag(lFlags1, _
                                                objButtonOptionsItem.OverridePLUPrice)

                            ' The stored ButtonNo is passed along so the button keeps its column.
                            objOptionsRow.AddButton(objButtonOptionsItem, lButtonNo)

                        End If
                        m_objCondimentOptionsDet.MoveNext()
                    End While
                End If

                m_objCondimentOptionsDet.Close()

                ' The enumerator walks the SortedList in key order, so rows reach the section from
                ' lowest RowNo to highest.
                If arrSortedIndex.Count > 0 Then
                    Dim de As IDictionaryEnumerator = arrSortedIndex.GetEnumerator
                    While de.MoveNext
                        Dim objEntry As DictionaryEntry = CType(de.Current, DictionaryEntry)
                        Dim objItem As CustomControl.ButtonOptionsList.cButtonOptionsListSection.cButtonOptionsRow = objEntry.Value

                        objSection.AddRow(objItem)

                    End While
                End If
                ' A section is added even if it has no rows.
                ButtonOptionsList1.AddSection(objSection)
                m_objCondimentOptionsSections.MoveNext()
            End While
        End If
        m_objCondimentOptionsSections.Close()
        ' Sizing runs again once the sections are in place, and Refresh then repaints.
        SizeIt()
        ButtonOptionsList1.Refresh()

        Return True
    End Function

    ''' <summary>
    ''' Lays out the options list from the form's size. The list takes Cols twelfths of the form's
    ''' width, less 10 pixels, and leaves a 2-pixel top margin and a 45-pixel strip at the bottom.
    ''' For example, a 1200×800 form gives 100 × 8 − 10 = 790 wide and 800 − 47 = 753 high.
    ''' </summary>
    Private Sub SizeIt()
        Dim iWidth As Single = Me.Width / 12
        ButtonOptionsList1.Width = (iWidth * ButtonOptionsList1.Cols) - 10
        Dim iTopPos As Integer = 2
        Dim iButtonHeight As Integer = 45
        ButtonOptionsList1.Top = iTopPos
        ButtonOptionsList1.Height = Me.Height - (iTopPos + iButtonHeight)

    End Sub

    ''' <summary>
    ''' Copies the layout on screen to an offset the user enters, suggesting one more than the
    ''' highest existing offset. The screen stays on its own offset afterwards.
    ''' </summary>
    Private Sub frmPLUOptionsSetup_OnCopyPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.OnCopyPressed
        Dim objComponetText As New frmEntry("Copy To",,,,, String.Empty)
        Dim lOffsetNo As Long = 0
        Dim szIdentityColumn As String = "Offset"
        Dim lMaxNo As Long

        ' MaxNo is read from the header table only. For example, if the highest offset is 12, the
        ' dialog offers 13.
        lMaxNo = m_objCondimentOptionsHead.MaxNo(szIdentityColumn) + 1
        'Update The MaxNo Box
        objComponetText.SetValue(lMaxNo.ToString)
        objComponetText.ShowDialog()

        If objComponetText.DialogResult = Windows.Forms.DialogResult.OK Then
            ' Cancelling leaves lOffsetNo at 0, and then nothing happens.
            lOffsetNo = objComponetText.ReturnLong
        End If
        objComponetText.Dispose()
        objComponetText = Nothing

        ' A target offset of 0 or less is ignored without a message.
        If lOffsetNo > 0 Then
            If lOffsetNo <> m_lCurrentOffset Then
                Dim bExists As Boolean = False
                If m_objCondimentOptionsHead.Open("Select * From " & m_objCondimentOptionsHead.Tablename & " Where " & szIdentityColumn & "=" & lOffsetNo, False) = True Then
                    ' bExists is set only when no header row exists for the target, so the save
                    ' below runs only for an unused offset. An offset that is already in use
                    ' produces the "Offset Already Exists" message.
                    If m_objCondimentOptionsHead.EOF = True Then
                        bExists = True
                    End If
                End If
                m_objCondimentOptionsHead.Close()
                If bExists = True Then
                    SaveThisScreen(lOffsetNo)
                Else
                    ShowError("Error", "Offset Already Exists")
                End If
            Else
                ShowError("Error", "Cannot Copy To The Same Offset")
            End If
        End If

    End Sub


#Region "Generic Stuff"
    ''' <summary>
    ''' Re-lays out the list whenever the form is resized.
    ''' </summary>
    Private Sub frmKeyboardSetup_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        SizeIt()
        ButtonOptionsList1.Refresh()
    End Sub

    ''' <summary>
    ''' Deletes the header for the current offset, then the detail rows, then the sections.
    ''' </summary>
    Public Overrides Function DeleteRecord() As Boolean
        Dim bResult As Boolean

        bResult = m_objCondimentOptionsHead.Execute("Delete From " & m_objCondimentOptionsHead.Tablename & " Where Offset=" & m_lCurrentOffset, True)
        If bResult = True Then
            ' Sections are deleted only if the detail delete succeeded. The result returned
            ' reflects the header delete alone.
            If m_objCondimentOptionsDet.DeleteDet(m_lCurrentOffset) = True Then
                m_objCondimentOptionsSections.DeleteDet(m_lCurrentOffset)
            End If
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' The delete and OK buttons route straight to DeleteRecord and SaveRecord, and their return
    ''' values are ignored.
    ''' </summary>
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub
#End Region

    ''' <summary>
    ''' Toggles the selected keys between big and small, depending on whether big keys are currently
    ''' selected.
    ''' </summary>
    Private Sub btnMakeBig_Click(sender As System.Object, e As System.EventArgs) Handles btnMakeBig.Click
        If ButtonOptionsList1.BigKeysSelected = True Then
            ButtonOptionsList1.MakeSmall()
        Else
            ButtonOptionsList1.MakeBig()
        End If
    End Sub

    Private Sub btnResetAllSizes_Click(sender As System.Object, e As System.EventArgs) Handles btnResetAllSizes.Click
        ButtonOptionsList1.ResetAllSizes()
    End Sub

    ''' <summary>
    ''' These buttons pass the editing actions (add grouping, add row, delete row, add section)
    ''' straight to the options list control.
    ''' </summary>
    Private Sub FsButton1_Click(sender As System.Object, e As System.EventArgs) Handles FsButton1.Click
        ButtonOptionsList1.AddGrouping()
    End Sub

    Private Sub FsButton2_Click(sender As System.Object, e As System.EventArgs) Handles FsButton2.Click
        ButtonOptionsList1.AddRow()
    End Sub

    Private Sub FsButton3_Click(sender As System.Object, e As System.EventArgs) Handles FsButton3.Click
        ButtonOptionsList1.DeleteRow()
    End Sub

    Private Sub FsButton4_Click(sender As System.Object, e As System.EventArgs) Handles FsButton4.Click
        ButtonOptionsList1.AddSection()
    End Sub

    ''' <summary>
    ''' Opens the key editor when one or more keys are selected. Otherwise, it opens the section
    ''' editor for a selected section. If both are selected, keys take precedence.
    ''' </summary>
    Private Sub btnEditKey_Click(sender As System.Object, e As System.EventArgs) Handles btnEditKey.Click
        Dim objSelected As CustomControl.ButtonOptionsList.cGetSelectedResult = ButtonOptionsList1.GetSelected()
        If objSelected.m_arrSelected.Count > 0 Then
            Dim objform As New frmEditPluOptionsKey(ButtonOptionsList1, comboTypes, objSelected.m_arrSelected, m_lCurrentOffset)
            objform.ShowDialog()
            objform.Dispose()
        ElseIf objSelected.m_objSelectedSection IsNot Nothing Then
            Dim objform As New frmEditPluOptionsSection(ButtonOptionsList1, objSelected.m_objSelectedSection, m_lCurrentOffset)
            objform.ShowDialog()
            objform.Dispose()
            ' The section editor is followed by a repaint of the list so that any changes show up.
            ButtonOptionsList1.SafeInvalidate()
        End If

    End Sub

    ''' <summary>
    ''' Double-clicking the list does the same as the edit button: it picks the key editor if keys
    ''' are selected, otherwise the section editor.
    ''' </summary>
    Private Sub ButtonOptionsList1_DoubleClick(sender As Object, e As System.EventArgs) Handles ButtonOptionsList1.DoubleClick
        Dim objSelected As CustomControl.ButtonOptionsList.cGetSelectedResult = ButtonOptionsList1.GetSelected()
        If objSelected.m_arrSelected.Count > 0 Then
            Dim objform As New frmEditPluOptionsKey(ButtonOptionsList1, comboTypes, objSelected.m_arrSelected, m_lCurrentOffset)
            objform.ShowDialog()
            objform.Dispose()
        ElseIf objSelected.m_objSelectedSection IsNot Nothing Then
            Dim objform As New frmEditPluOptionsSection(ButtonOptionsList1, objSelected.m_objSelectedSection, m_lCurrentOffset)
            objform.ShowDialog()
            objform.Dispose()
            ButtonOptionsList1.SafeInvalidate()
        End If
    End Sub

    ''' <summary>
    ''' Asks the list control to make the current selection the default within its group.
    ''' </summary>
    Private Sub FsButton5_Click(sender As System.Object, e As System.EventArgs) Handles FsButton5.Click

        ButtonOptionsList1.SetDefaultInGroup()

    End Sub

    ''' <summary>
    ''' Asks the list control to reset the selected key.
    ''' </summary>
    Private Sub btnResetKey_Click(sender As System.Object, e As System.EventArgs) Handles btnResetKey.Click
        ButtonOptionsList1.ResetKey()
    End Sub
End Class
