' Drives a keyboard-layout editor. It wires a KeyboardControl grid, a list of items that can be
' assigned to keys, and a set of combos, buttons, text boxes and check boxes handed in by a host
' form, then reacts to their events. The constructor fills each combo it receives and loads the
' item list for the screen type. After that, Load copies one KeyboardHead row into the controls,
' and SaveRecord writes the head row back and walks every page so that SaveKey can add, update or
' delete KeyboardDet rows. Items are dragged from the list onto the grid as delimited text, and
' the OnDrop handler dresses page keys and highlights the dropped key so that edit, copy and paste
' act on it. The shared m_KeyHead recordset is opened and closed in turn by the constructor, Load
' and SaveRecord, so each use has to finish before the next one begins.
Imports EposDatabase

''' <summary>
''' One instance serves several setup screens. A host form may pass Nothing for controls it does not
''' show, so many of the control fields below are tested for Nothing before use.
''' </summary>
Public Class cKeyboardSetupBase

    ''' <summary>
    ''' Fixed at construction. It decides which key types the types combo offers, which key type is
    ''' selected first, which function list PopulateItemList shows, and whether AddPage copies keys
    ''' onto a new page.
    ''' </summary>
    Private m_eSetupType                As cFunctions.ScreenType

    ''' <summary>
    ''' The editable key grid. Its DoubleClick, OnButtonUp and OnDrop events are handled below to
    ''' edit keys, relabel the big-key button and dress dropped keys.
    ''' </summary>
    Private WithEvents m_objKeyboard    As CustomControl.KeyboardControl
    Private WithEvents m_objThemeCombo  As CustomControl.ComboBoxEx
    Private WithEvents m_objImageCombo  As CustomControl.ComboBoxEx
    Private WithEvents m_objImageScale  As CustomControl.ComboBoxEx
    ''' <summary>
    ''' Holds the keyboard to move to afterwards. Its items carry 0 for "No Change", -1 for "Prev
    ''' Keyboard", or a KeyboardNo read from KeyboardHead in the constructor.
    ''' </summary>
    Private WithEvents m_comNextKeyboard As CustomControl.ComboBoxEx
    Private WithEvents m_comPriceLevel  As CustomControl.ComboBoxEx
    Private WithEvents m_objTypesCombo  As CustomControl.ComboBoxEx
    ''' <summary>
    ''' Sales-group filter for the PLU list. PopulateItemList hides it for every key type except
    ''' PLU, and a change re-runs the current list so the filter takes effect.
    ''' </summary>
    Private WithEvents m_objSalesGroupFilterCombo As CustomControl.ComboBoxEx


    ''' <summary>
    ''' Source of drag-and-drop items. Its sorter is a ListViewItemComparer whose column and order
    ''' are flipped by the ColumnClick handler.
    ''' </summary>
    Private WithEvents m_objListView    As ListView
    Private WithEvents m_objEditKey     As CustomControl.fsButton
    Private WithEvents m_objResetKey    As CustomControl.fsButton
    Private WithEvents m_objResetAllSizes As CustomControl.fsButton
    ''' <summary>
    ''' The caption of this button also acts as its state: "Make Small Keys" makes a click split the
    ''' selected key, and any other caption makes a click merge the selected keys.
    ''' </summary>
    Private WithEvents m_objMakeBigKey  As CustomControl.fsButton
    Private WithEvents m_objCopyColour  As CustomControl.fsButton
    Private WithEvents m_objPasteColour As CustomControl.fsButton

    ''' <summary>
    ''' Header fields edited on the host form. Load fills these, and the host passes their values
    ''' back to SaveRecord.
    ''' </summary>
    Private m_txtDescription As CustomControl.InputBox
    Private m_txtMinItems As CustomControl.InputBox
    Private m_txtMaxItems As CustomControl.InputBox
    Private m_txtKioskText As CustomControl.InputBox
    Private m_chkStayUntilMaxItems As CheckBox
    Private m_chkExcludeFromMenuExport As CheckBox
    Private m_comScreenMode As CustomControl.ComboBoxEx

    ''' <summary>
    ''' Recordset helpers reused across calls. m_KeyHead is shared by the constructor, Load and
    ''' SaveRecord, and each of them closes it when done.
    ''' </summary>
    Private m_Functions                 As cFunctions = New cFunctions
    Private m_KeyHead                   As cKeyboardHead = New cKeyboardHead
    Private m_KeybGroups                As cKeyboardGroups = New cKeyboardGroups
    ''' <summary>
    ''' Keyboard type given at construction, passed on to frmEditKey and to InitEmulatedKey when a
    ''' key is dropped.
    ''' </summary>
    Private m_eKeybType                 As cKeyboardHeadRec.eKeyBoardType
    ''' <summary>
    ''' KeyboardNo of the keyboard being edited. Load uses it in its query and EditKey passes it to
    ''' frmEditKey.
    ''' </summary>
    Private m_lCurrentOffset            As Long
    ''' <summary>
    ''' Folder prefix used only when previewing a background image chosen in the image combo;
    ''' "Keyboard\" and the file name are appended to it.
    ''' </summary>
    Private m_szImagePath               As String = String.Empty
    Private m_colBackColour             As CustomControl.ColorPicker = Nothing
    ''' <summary>
    ''' Key type of the list currently shown, set at the start of PopulateItemList. It is written
    ''' into every drag payload and reused when the sales-group filter changes.
    ''' </summary>
    Private m_eCurrentType              As CustomControl.KeyboardControl.cButton.enumKeyTypes
    ''' <summary>
    ''' Key-detail recordset used only to set up emulated keys when they are dropped on the grid.
    ''' </summary>
    Private m_rstKeyDet                 As cKeyboardDet = New cKeyboardDet
    ''' <summary>
    ''' Source for Paste Colour. Until Copy Colour stores a highlighted key here, pasting applies
    ''' the colours and font of this freshly built default button.
    ''' </summary>
    Private m_stCopyBuffer              As CustomControl.KeyboardControl.cButton = New CustomControl.KeyboardControl.cButton(Color.AliceBlue, 0, 0, 1, CLng(1), _
                                                                        CustomControl.KeyboardControl.cButton.eKeyBoardType.eNone)

    ''' <summary>
    ''' Values offered in the image-scale combo and stored in the ImageScale column by SaveRecord.
    ''' </summary>
    Public Enum eImageScaleMode
        eNone = 0
        eStrech = 1
        eScale = 2
    End Enum
    ''' <summary>
    ''' Moves the grid back one page and retitles it with the page number the control reports after
    ''' the move.
    ''' </summary>
    Public Sub PrevPage()
        m_objKeyboard.BackPage()
        m_objKeyboard.Title = "Page " + CStr(m_objKeyboard.CurrentPage)
    End Sub
    ''' <summary>
    ''' Copies the KeyboardHead row for CurrentOffset and the given type into the form controls.
    ''' When no row exists, it sets defaults instead. It returns True whether or not a row was
    ''' found, because the result of the Open call is not passed on.
    ''' </summary>
    Public Function Load(ByVal eType As cKeyboardHeadRec.eKeyBoardType) As Boolean

        If m_objKeyboard IsNot Nothing Then
            ' The gap from global options replaces any ECR-specific gap the constructor set, so
            ' every load shows the globally configured spacing.
            m_objKeyboard.KeyGap = cGlobalOptions.GetOption.KeyGap
        End If
        ' Selects by both number and type, because the same KeyboardNo can exist under different
        ' keyboard types. For example, CurrentOffset 7 with a type whose byte value is 2 gives
        ' "KeyboardNo=7 AND KeyboardType=2".
        If m_KeyHead.Open("Select * From KeyboardHead Where KeyboardNo=" + CStr(m_lCurrentOffset) + " AND KeyboardType=" + CStr(CByte(eType))) = True Then


            ' No stored head row: the theme, next keyboard, item limits, price level and image
            ' scale are reset to 0, and the grid gets no background image.
            If m_KeyHead.EOF Then


                If m_objKeyboard IsNot Nothing Then m_objKeyboard.KeyboardTheme = 0
                If m_objThemeCombo IsNot Nothing Then m_objThemeCombo.SelectedItemData = 0
                If m_comNextKeyboard IsNot Nothing Then m_comNextKeyboard.SelectedItemData = 0


                If m_objImageCombo IsNot Nothing Then m_objImageCombo.SelectedItemData = m_KeyHead.StringValue("BackImage")
                If m_objKeyboard IsNot Nothing Then m_objKeyboard.BackgroundImageFile = String.Empty

                ' Window8 keyboard - defaults for no record.
                If m_txtMaxItems IsNot Nothing Then m_txtMaxItems.Text = "0"
                If m_txtMinItems IsNot Nothing Then m_txtMinItems.Text = "0"

                If m_comPriceLevel IsNot Nothing Then m_comPriceLevel.SelectedItemData = 0
                If m_objImageScale IsNot Nothing Then m_objImageScale.SelectedItemData = 0


            Else

                ' A head row exists: each control present on the host form is filled from its
                ' matching column, so the form shows what SaveRecord last stored.
                If m_txtMaxItems IsNot Nothing Then m_txtMaxItems.Text = m_KeyHead.IntValue("MaxItems")
                If m_txtMinItems IsNot Nothing Then m_txtMinItems.Text = m_KeyHead.IntValue("MinItems")

                If m_comPriceLevel IsNot Nothing Then m_comPriceLevel.SelectedItemData = m_KeyHead.IntValue("PriceLevel")

                If m_comScreenMode IsNot Nothing Then m_comScreenMode.SelectedItemData = m_KeyHead.IntValue("ScreenMode")

                If m_chkStayUntilMaxItems IsNot Nothing Then m_chkStayUntilMaxItems.Checked = m_KeyHead.BoolValue("ClearOnMaxItems")
                If m_chkExcludeFromMenuExport IsNot Nothing Then m_chkExcludeFromMenuExport.Checked = m_KeyHead.BoolValue("ExcludeFromMenuExport")

                If m_txtDescription IsNot Nothing Then m_txtDescription.Text = m_KeyHead.StringValue("Description")
                If m_txtKioskText IsNot Nothing Then m_txtKioskText.Text = m_KeyHead.StringValue("KioskText")

                ' The theme is applied to the grid itself as well as to the combo, so the preview
                ' matches the stored theme at once.
                If m_objKeyboard IsNot Nothing Then m_objKeyboard.KeyboardTheme = CInt(m_KeyHead.Fields("Theme"))
                If m_objThemeCombo IsNot Nothing Then m_objThemeCombo.SelectedItemData = m_KeyHead.Fields("Theme")
                If m_comNextKeyboard IsNot Nothing Then m_comNextKeyboard.SelectedItemData = m_KeyHead.Fields("NextKeyboard")

                If m_objImageCombo IsNot Nothing Then m_objImageCombo.SelectedItemData = m_KeyHead.StringValue("BackImage")
                ' The stored scale mode is applied to the grid as well as to the combo. The grid
                ' is first set to eNone and then to the stored value.
                If m_objImageScale IsNot Nothing Then
                    m_objImageScale.SelectedItemData = m_KeyHead.IntValue("ImageScale")
                    m_objKeyboard.ImageScaleFormat = CustomControl.KeyboardControl.eImageScaleMode.eNone
                    m_objKeyboard.ImageScaleFormat = m_KeyHead.IntValue("ImageScale")
                End If
                ' The stored BackImage is a bare file name. The full path is the image folder plus
                ' "Keyboard\" plus that name, so "menu.png" becomes szImageFolders +
                ' "Keyboard\menu.png".
                If m_KeyHead.StringValue("BackImage").Length > 0 Then
                    m_objKeyboard.BackgroundImageFile = gblOptions.szImageFolders + "Keyboard\" + m_KeyHead.StringValue("BackImage")
                End If
            End If
        End If
        ' Closes the shared head recordset on every path, so the constructor or SaveRecord can
        ' reopen it later.
        m_KeyHead.Close()
        Return True
    End Function

    ''' <summary>
    ''' Keyboard number used by Load and EditKey. Changing it does not reload anything; call Load
    ''' afterwards to show the new keyboard.
    ''' </summary>
    Public Property CurrentOffset() As Long
        Get
            Return m_lCurrentOffset
        End Get

        Set(ByVal Value As Long)
            m_lCurrentOffset = Value
        End Set
    End Property
    ''' <summary>
    ''' Moves the grid forward one page and retitles it with the page number the control reports
    ''' after the move.
    ''' </summary>
    Public Sub NextPage()
        m_objKeyboard.AdvancePage()
        m_objKeyboard.Title = "Page " + CStr(m_objKeyboard.CurrentPage)
    End Sub
    ''' <summary>
    ''' Asks for confirmation and then inserts a page after the current one. The message shows the
    ''' current page plus one, so on page 3 it reads "Insert New Page 4".
    ''' </summary>
    Public Sub AddPage()
        Dim iPage As Integer = m_objKeyboard.CurrentPage
        Dim bCopyKeys As Boolean = True
        Dim msgBox As frmMsgBox

        ' On the Keyboards screen a new page starts without copied keys. Every other screen type
        ' passes True so the control copies keys onto the inserted page.
        If m_eSetupType = cFunctions.ScreenType.Keyboards Then bCopyKeys = False

        iPage = iPage + 1
        msgBox = New frmMsgBox("Keyboard", "Insert New Page " + CStr(iPage))
        msgBox.initOKCancel()
        ' The dialog closes itself after the configured timeout. A timed-out dialog is treated
        ' like Cancel unless ButtonSelected reports the first button.
        msgBox.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        msgBox.ShowDialog()


        ' Only the first (OK) button inserts the page. The title is refreshed afterwards because
        ' the control may now report a different current page.
        If msgBox.ButtonSelected = frmPopupBase.eButtonSelected.eButton1 Then
            m_objKeyboard.InsertPage(gblOptions.szAppPath, bCopyKeys)
            m_objKeyboard.Title = "Page " + CStr(m_objKeyboard.CurrentPage)
        End If
        msgBox.Dispose()
    End Sub
    ''' <summary>
    ''' Removes a whole keyboard. Head rows are matched by number and type, but detail rows are
    ''' matched by number alone. The return value reflects only the detail delete.
    ''' </summary>
    Public Function DeleteRecord(ByVal eType As cKeyboardHeadRec.eKeyBoardType, ByVal lLevel As Long, ByVal objKeyDet As cRecordset) As Boolean
        Dim objRec As cKeyboardHead = New cKeyboardHead
        Dim bRet As Boolean

        objRec.DeleteALL("KeyboardNo=" + CStr(lLevel) + " AND KeyboardType=" + CStr(CByte(eType)))
        objRec.Close()

        ' Drops the cached head record. Its key is number and type byte joined by a colon, so
        ' level 5 with type byte 2 gives "5:2".
        objRec.RemoveCacheRec(CStr(lLevel) + ":" + CStr(CByte(eType)))

        ' Detail rows carry no type column in this filter, so every key row for this KeyboardNo is
        ' removed. The cache entry keyed "level,-1,-1,-1", for example "5,-1,-1,-1", is cleared
        ' after it.
        bRet = objKeyDet.DeleteALL("KeyboardNo=" + CStr(lLevel))
        objKeyDet.RemoveCacheRec(lLevel.ToString + ",-1,-1,-1")
        objKeyDet.Close()

        Return bRet
    End Function

    ''' <summary>
    ''' Writes the head row (inserting it if the number and type are new), then removes deleted
    ''' keys, saves each page's keys through SaveKey, and clears the whole-keyboard cache entry. It
    ''' returns the head Update result only, so failures from SaveKey do not show in it. If the head
    ''' query cannot open, nothing is written and False is returned.
    ''' </summary>
    Public Function SaveRecord(ByVal objKeyboard As CustomControl.KeyboardControl, _
                               ByVal eType As cKeyboardHeadRec.eKeyBoardType, ByVal iLevel As Integer, _
                               ByVal txtDesc As String, ByVal eTheme As CustomControl.fsButton.Themes, _
                               ByVal lMinItems As Long, ByVal lMaxItems As Long, ByVal lNextKeyboard As Long, _
                               ByVal objKeyDet As cRecordset, ByVal bClearOnMaxItems As Boolean, ByVal szImage As String, _
                               ByVal txtKioskDescription As String, ByVal eScreenMode As cKeyboardHeadRec.eScreenMode, _
                               ByVal iPriceLevel As Integer, ByVal eImageScale As eImageScaleMode, ByVal bExcludeFromMenuExport As Boolean) As Boolean

        Dim objKey As CustomControl.KeyboardControl.cButton
        Dim bNew As Boolean = False
        Dim bRet As Boolean = False

        ' save the keyboard head record
        If m_KeyHead.Open("Select * From KeyboardHead Where KeyboardNo=" + CStr(iLevel) + " AND KeyboardType=" + CStr(CByte(eType))) = True Then


            ' EOF means no head row for this number and type, so a new one is added with its key
            ' columns set. Otherwise the existing row is edited in place.
            If m_KeyHead.EOF Then
                'New Record
                m_KeyHead.AddNew()
                m_KeyHead.SetFields("KeyboardNo", iLevel)
                m_KeyHead.SetFields("KeyboardType", eType)
            Else
                'Update
                m_KeyHead.Edit()
            End If

            m_KeyHead.SetFields("Description", txtDesc)
            m_KeyHead.SetFields("Theme", eTheme)
            m_KeyHead.SetFields("ClearOnMaxItems", bClearOnMaxItems)
            ' MinItems may not exceed MaxItems unless MaxItems is 0. For example, min 5 and max 3
            ' stores 3, while min 5 and max 0 stores 5.
            If lMinItems <= lMaxItems Or lMaxItems = 0 Then
                m_KeyHead.SetFields("MinItems", lMinItems)
            Else
                m_KeyHead.SetFields("MinItems", lMaxItems)
            End If
            m_KeyHead.SetFields("ExcludeFromMenuExport", bExcludeFromMenuExport)
            m_KeyHead.SetFields("MaxItems", lMaxItems)
            m_KeyHead.SetFields("NextKeyboard", lNextKeyboard)
            m_KeyHead.SetFields("Backimage", szImage)
            m_KeyHead.SetFields("KioskText", txtKioskDescription)
            m_KeyHead.SetFields("ScreenMode", eScreenMode)
            m_KeyHead.SetFields("PriceLevel", iPriceLevel)
            m_KeyHead.SetFields("ImageScale", eImageScale)
            ' The head row is committed before any key rows are touched, so a failure further on
            ' still leaves the header saved.
            bRet = m_KeyHead.Update()
            m_KeyHead.Close()


            ' delete any deleted keys
            Dim iPage As Integer
            Dim bDelete As Boolean
            Dim pair As DictionaryEntry


            objKey = Nothing
            ' Keys the control removed since the last save are deleted by database ID, and their
            ' cache entries are cleared. The collection is then emptied so they are not deleted
            ' again.
            For Each pair In objKeyboard.DeletedKeys
                objKey = CType(pair.Value, CustomControl.KeyboardControl.cButton)


                ' unassigned key, remove
                objKeyDet.DeleteALL("ID=" + CStr(objKey.DatabaseID))
                ' Key-level cache entries are keyed "level,page,row,col", with row before column.
                ' For example, level 3, page 2, row 1, column 4 gives "3,2,1,4". SaveKey uses the
                ' same order.
                objKeyDet.RemoveCacheRec(CStr(iLevel) + "," + CStr(objKey.PageNo) + "," + CStr(objKey.Row) + "," + CStr(objKey.Col))
            Next pair
            objKeyboard.DeletedKeys.Clear()


            ' Pages are numbered from 1. A page with no key collection has all of its detail rows
            ' deleted by KeyboardNo and PageNo, so removed pages do not leave stale rows behind.
            For iPage = 1 To objKeyboard.Pages
                If objKeyboard.GetKeys(iPage) IsNot Nothing Then
                    For Each pair In objKeyboard.GetKeys(iPage)
                        objKey = CType(pair.Value, CustomControl.KeyboardControl.cButton)
                        If objKey Is Nothing = False Then
                            bDelete = False
                            ' A key counts as blank only when it has type eNone, no text and no
                            ' image file. Such keys are flagged so SaveKey removes any row they
                            ' already have.
                            If objKey.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eNone And objKey.KeyText.Length = 0 AndAlso objKey.ImageFileName.Length = 0 Then
                                bDelete = True
                            End If


                            ' The page loop index is passed as the page number, so a key's row is
                            ' written under the page it is on now.
                            SaveKey(iLevel, iPage, bDelete, objKey, objKeyDet, bNew)
                        End If
                    Next pair
                Else
                    ' no keys for this page - remove them
                    objKeyDet.DeleteALL("KeyboardNo=" + CStr(iLevel) + " AND PageNo=" + CStr(iPage))
                End If
            Next iPage
            ' After all pages are saved, the whole-keyboard cache entry, for example "3,-1,-1,-1",
            ' is cleared so the next read sees the new layout.
            objKeyDet.RemoveCacheRec(iLevel.ToString + ",-1,-1,-1")

        End If
        m_KeyHead.Close()

        ' Highlights are cleared even when nothing was saved, so the grid never shows a selection
        ' from before the save.
        objKeyboard.ClearHilights()

        Return bRet


    End Function

    ''' <summary>
    ''' Stores or removes one key's KeyboardDet row and returns the Update result, or False when no
    ''' row was written. On the path SaveRecord takes, a blank key with a database ID is deleted by
    ''' ID and its cache entry cleared. A changed, assigned key is written, found by its ID, or
    ''' added when that ID has no row.
    ''' </summary>
    Private Function SaveKey(ByVal iLevel As Integer, ByVal iPage As Integer, ByVal bUnassigned As Boolean, _
                             ByVal clsButton As CustomControl.KeyboardControl.cButton, ByVal objKeyDet As cRecordset, _
                             ByVal bNew As Boolean) As Boolean

        Dim bRet As Boolean
        If bNew = True Then
            If bUnassigned = False Then
                ' key text has been assigned - add a record
                If objKeyDet.Find("KeyboardNo=" + CStr(iLevel) + " AND PageNo=" + CStr(iPage) + " AND KeyCol=" _
                                + CStr(clsButton.Col) + " AND KeyRow=" + CStr(clsButton.Row), False) = True Then
                    objKeyDet.Edit()
                Else
                    objKeyDet.AddNew()
                End If
                objKeyDet.SetFields("KeyboardNo", iLevel)
                objKeyDet.SetFields("KeyCol", clsButton.Col)
                objKeyDet.SetFields("KeyRow", clsButton.Row)
                objKeyDet.SetFields("PageNo", iPage)
                objKeyDet.SetFields("KeyText", clsButton.KeyText)
                objKeyDet.SetFields("KeyColour", clsButton.ButtonColour.ToArgb)
                objKeyDet.SetFields("TextColour", clsButton.TextColour.ToArgb)
                objKeyDet.SetFields("KeyType", clsButton.KeyType)
                objKeyDet.SetFields("KeyOffset", clsButton.KeyOffset)
                objKeyDet.SetFields("KeysRight", clsButton.KeysRight)
                objKeyDet.SetFields("KeysDown", clsButton.KeysDown)
                objKeyDet.SetFields("BtnImagePos", clsButton.ImagePosition)
                objKeyDet.SetFields("SecurityGroups", clsButton.SecurityGroupsFlag)
                objKeyDet.SetFields("SecurityEnabled", clsButton.SecurityEnabled)

                objKeyDet.SetFields("ImageFileName", clsButton.ImageFileName)
                objKeyDet.SetFields("FontFamily", clsButton.FontName)
                objKeyDet.SetFields("FontSize", clsButton.FontSize)
                objKeyDet.SetFields("FontBold", clsButton.FontStyle)

                objKeyDet.SetFields("ButtonGroupNo", clsButton.ButtonGroup)
                objKeyDet.SetFields("UseItemDescription", clsButton.UseItemDescription)
                objKeyDet.SetFields("TextAlignment", clsButton.TextAlignment)

                objKeyDet.SetFields("Modifier", clsButton.Modifier)
                objKeyDet.SetFields("PromptGroup", clsButton.PromptGroup)
                bRet = objKeyDet.Update()
                objKeyDet.Close()
            End If
            ' else button not assigned
        Else
            ' not new
            If bUnassigned = True And clsButton.DatabaseID > 0 Then
                ' unassigned key, remove
                objKeyDet.DeleteALL("ID=" + CStr(clsButton.DatabaseID))
                objKeyDet.RemoveCacheRec(CStr(iLevel) + "," + CStr(clsButton.PageNo) + "," + CStr(clsButton.Row) + "," + CStr(clsButton.Col))
            Else
                ' Unchanged keys are skipped, so a save only rewrites rows for keys edited since
                ' the last save.
                If clsButton.Changed = True Then

                    If bUnassigned = False Then
                        ' assigned
                        If objKeyDet.Find("ID=" + CStr(clsButton.DatabaseID), False) = True Then
                            ' update
                            objKeyDet.Edit()
                        Else
                            ' new
                            objKeyDet.AddNew()
                        End If
                        ' Position and page are written on every update, so a key moved to another
                        ' cell or page is stored at its new place.
                        objKeyDet.SetFields("KeyboardNo", iLevel)
                        objKeyDet.SetFields("KeyCol", clsButton.Col)
                        objKeyDet.SetFields("KeyRow", clsButton.Row)
                        objKeyDet.SetFields("PageNo", iPage)
                        objKeyDet.SetFields("KeyText", clsButton.KeyText)
                        ' Colours are stored as ARGB integers from Color.ToArgb.
                        objKeyDet.SetFields("KeyColour", clsButton.ButtonColour.ToArgb)
                        objKeyDet.SetFields("TextColour", clsButton.TextColour.ToArgb)
                        objKeyDet.SetFields("KeyType", clsButton.KeyType)
                        objKeyDet.SetFields("KeyOffset", clsButton.KeyOffset)
                        objKeyDet.SetFields("KeysRight", clsButton.KeysRight)
                        objKeyDet.SetFields("KeysDown", clsButton.KeysDown)
                        objKeyDet.SetFields("BtnImagePos", clsButton.ImagePosition)
                        objKeyDet.SetFields("SecurityGroups", clsButton.SecurityGroupsFlag)
                        objKeyDet.SetFields("SecurityEnabled", clsButton.SecurityEnabled)

                        objKeyDet.SetFields("ImageFileName", clsButton.ImageFileName)
                        objKeyDet.SetFields("FontFamily", clsButton.FontName)
                        objKeyDet.SetFields("FontSize", clsButton.FontSize)
                        ' The FontBold column receives the whole FontStyle value, not just a bold
                        ' flag.
                        objKeyDet.SetFields("FontBold", clsButton.FontStyle)

                        objKeyDet.SetFields("ButtonGroupNo", clsButton.ButtonGroup)
                        objKeyDet.SetFields("UseItemDescription", clsButton.UseItemDescription)
                        objKeyDet.SetFields("TextAlignment", clsButton.TextAlignment)

                        objKeyDet.SetFields("Modifier", clsButton.Modifier)
                        objKeyDet.SetFields("PromptGroup", clsButton.PromptGroup)
                        ' Each row is committed and the recordset closed per key, so the next Find
                        ' or AddNew starts from a fresh query.
                        bRet = objKeyDet.Update()
                        objKeyDet.Close()
                    End If

                End If
                ' Changed is cleared whether or not a row was written, for example for a blank key
                ' with no database ID, so the key is not processed again until it is edited.
                clsButton.Changed = False

            End If
        End If
        Return bRet
    End Function
    ''' <summary>
    ''' Page 1 can never be removed and only shows a notice. Any later page is removed after OK, and
    ''' the title is then updated to the page the control reports.
    ''' </summary>
    Public Sub RemovePage()
        Dim iPage As Integer = m_objKeyboard.CurrentPage
        Dim msgBox As frmMsgBox


        If iPage > 1 Then
            msgBox = New frmMsgBox("Keyboard", "Remove Page " + CStr(iPage))
            msgBox.initOKCancel()
            msgBox.ShowDialog()
            If msgBox.ButtonSelected = frmPopupBase.eButtonSelected.eButton1 Then
                m_objKeyboard.RemoveCurrentPage()
                m_objKeyboard.Title = "Page " + CStr(m_objKeyboard.CurrentPage)
            End If
            msgBox.Dispose()
        Else
            msgBox = New frmMsgBox("Keyboard", "Cannot Remove Page 1")
            msgBox.initOK()
            msgBox.ShowDialog()
            msgBox.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Parameterless constructor. It wires no controls, so methods that use the grid, list or
    ''' combos need the full constructor.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Stores the host's controls, sets the grid's header style from global options, and fills each
    ''' combo that is present. It then selects a default key type and loads the item list for it.
    ''' Parameters may be Nothing where the host form lacks the control.
    ''' </summary>
    Public Sub New(ByVal eScreenType As cFunctions.ScreenType, _
                   ByRef objKeyboardControl As CustomControl.KeyboardControl, _
                   ByRef objThemeCombo As CustomControl.ComboBoxEx, _
                   ByRef objTypesCombo As CustomControl.ComboBoxEx, _
                   ByRef objItemsList As ListView, _
                   ByRef objEditKey As CustomControl.fsButton, _
                   ByRef objBigKey As CustomControl.fsButton, _
                   ByRef objResetKey As CustomControl.fsButton, _
                   ByRef objResetAllSizes As CustomControl.fsButton, _
                   ByRef objCopyColour As CustomControl.fsButton, _
                   ByRef objPasteColour As CustomControl.fsButton, _
                   ByVal eKeybType As cKeyboardHeadRec.eKeyBoardType, _
                   ByVal lCurrentOffset As Long, _
                   ByRef objImageCombo As CustomControl.ComboBoxEx, _
                   ByVal szImagePath As String, _
                   ByVal objSalesGroupFilterCombo As CustomControl.ComboBoxEx, _
                   ByVal comPriceLevel As CustomControl.ComboBoxEx, _
                   ByVal comNextKeyboard As CustomControl.ComboBoxEx, _
                   ByVal comImageScale As CustomControl.ComboBoxEx, _
                   ByVal objDescription As CustomControl.InputBox, _
                   ByVal objKioskText As CustomControl.InputBox, _
                   ByVal chkStayUntilMaxItems As CheckBox, _
                   ByVal comScreenMode As CustomControl.ComboBoxEx, _
                   ByVal txtMinItems As CustomControl.InputBox, _
                   ByVal txtMaxItems As CustomControl.InputBox, _
                   ByVal chkExcludeFromMenuExport As CheckBox)

        m_eSetupType = eScreenType
        m_objKeyboard = objKeyboardControl
        m_objListView = objItemsList
        m_eKeybType = eKeybType
        m_lCurrentOffset = lCurrentOffset
        m_szImagePath = szImagePath

        ' Header font, colours and style come from global options. The ECR-specific key gap is
        ' applied only when an ECR is configured and the screen type is SystemSettings, Functions,
        ' EposKeys, ManagerScreens or MainMenuOptions. The empty Case branches for SalesGroups,
        ' BackOffice and BatchReports leave the gap unchanged.
        If m_objKeyboard IsNot Nothing Then
            m_objKeyboard.HeaderFontSize = cGlobalOptions.GetOption.HeaderFontSize
            m_objKeyboard.HeaderBackColour = cGlobalOptions.GetOption.m_HeaderBackGround1
            m_objKeyboard.HeaderTextColour = cGlobalOptions.GetOption.m_HeaderTextColour
            m_objKeyboard.HeaderFontName = cGlobalOptions.GetOption.HeaderFontName
            m_objKeyboard.HeaderFontStyle = cGlobalOptions.GetOption.m_HeaderFontStyle

            If gblOptions.cThisECR IsNot Nothing Then
                Select Case eScreenType

                    Case EposDatabase.cFunctions.ScreenType.SalesGroups
                    Case EposDatabase.cFunctions.ScreenType.BackOffice
                    Case EposDatabase.cFunctions.ScreenType.BatchReports
                    Case EposDatabase.cFunctions.ScreenType.SystemSettings
                        m_objKeyboard.KeyGap = gblOptions.cThisECR.KeyGap

                    Case EposDatabase.cFunctions.ScreenType.Functions
                        m_objKeyboard.KeyGap = gblOptions.cThisECR.KeyGap

                    Case EposDatabase.cFunctions.ScreenType.EposKeys
                        m_objKeyboard.KeyGap = gblOptions.cThisECR.KeyGap

                    Case EposDatabase.cFunctions.ScreenType.ManagerScreens
                        m_objKeyboard.KeyGap = gblOptions.cThisECR.KeyGap

                    Case EposDatabase.cFunctions.ScreenType.MainMenuOptions
                        m_objKeyboard.KeyGap = gblOptions.cThisECR.KeyGap
                End Select
            End If
        End If

        'Default the list view to descending order
        If m_objListView IsNot Nothing Then
            ' The list starts in Descending order. The ColumnClick call at the end of this
            ' constructor flips it, so the first display is ascending by column 0.
            Dim objSorter As CustomControl.ListViewItemComparer
            objSorter = New CustomControl.ListViewItemComparer
            objSorter.SOrder = CustomControl.ListViewItemComparer.TheSortOrder.Descending

            ' Set our ListView's ListViewItemSorter property to a new ' 
            ' ListViewItemComparer object. 
            m_objListView.ListViewItemSorter = objSorter

        End If

        ' Assigning the WithEvents fields is what connects the Handles clauses below to the host's
        ' controls.
        m_objThemeCombo = objThemeCombo
        m_objTypesCombo = objTypesCombo
        m_objSalesGroupFilterCombo = objSalesGroupFilterCombo
        m_objImageCombo = objImageCombo
        m_objImageScale = comImageScale

        m_objEditKey = objEditKey
        m_objMakeBigKey = objBigKey
        m_objResetAllSizes = objResetAllSizes
        m_objResetKey = objResetKey
        m_objCopyColour = objCopyColour
        m_objPasteColour = objPasteColour


        m_comNextKeyboard = comNextKeyboard

        m_txtDescription = objDescription
        m_txtKioskText = objKioskText
        m_chkStayUntilMaxItems = chkStayUntilMaxItems
        m_chkExcludeFromMenuExport = chkExcludeFromMenuExport
        m_comScreenMode = comScreenMode
        m_comPriceLevel = comPriceLevel
        m_txtMinItems = txtMinItems
        m_txtMaxItems = txtMaxItems

        ' keyboards have a price level...
        If comPriceLevel IsNot Nothing Then
            ' Price levels come from the cPricelevels table, with a "Default" entry added by
            ' InitCombo.
            Dim rstPriceLevels As New cPricelevels
            rstPriceLevels.InitCombo(comPriceLevel, "Default")
        End If


        ' The three scale entries carry this class's eImageScaleMode values 0, 1 and 2, which
        ' SaveRecord stores and Load reads back.
        If comImageScale IsNot Nothing Then
            comImageScale.Items.Clear()

            Dim objitem As New CustomControl.ComboBoxExItem
            objitem.SetItem(1, "No Scale")
            objitem.ItemData = eImageScaleMode.eNone
            comImageScale.Items.Add(objitem)

            objitem = New CustomControl.ComboBoxExItem
            objitem.SetItem(1, "Stretch")
            objitem.ItemData = eImageScaleMode.eStrech
            comImageScale.Items.Add(objitem)

            objitem = New CustomControl.ComboBoxExItem
            objitem.SetItem(1, "Scale")
            objitem.ItemData = eImageScaleMode.eScale
            comImageScale.Items.Add(objitem)

        End If


        ' The first two entries are fixed: 0 means no change and -1 means return to the previous
        ' keyboard. Real keyboards follow, carrying their KeyboardNo.
        If comNextKeyboard IsNot Nothing Then
            comNextKeyboard.Items.Clear()

            Dim objItem As New CustomControl.ComboBoxExItem
            objItem.SetItem(1, "No Change")
            objItem.ItemData = 0
            comNextKeyboard.Items.Add(objItem)

            objitem = New CustomControl.ComboBoxExItem
            objitem.SetItem(1, "Prev Keyboard")
            objitem.ItemData = -1
            comNextKeyboard.Items.Add(objitem)

            ' 5.3.2(X) - Load "Operator" menu options from the same screen type
            Select Case eScreenType
                ' On manager screens the next-keyboard choices are quick-service keyboards. Every
                ' other screen lists menu keyboards. Each entry shows the head row's Description.
                Case cFunctions.ScreenType.ManagerScreens


                    ' list manager menus
                    If m_KeyHead.Open("Select * From KeyboardHead Where KeyboardType=" + CStr(CByte(cKeyboardHeadRec.eKeyBoardType.eQuickService)), False) = True Then

                        While m_KeyHead.EOF = False
                            objItem = New CustomControl.ComboBoxExItem
                            objItem.SetItem(1, m_KeyHead.StringValue("Description"))
                            objItem.ItemData = m_KeyHead.IntValue("KeyboardNo")
                            comNextKeyboard.Items.Add(objItem)
                            m_KeyHead.MoveNext()
                        End While
                    End If
                    m_KeyHead.Close()

                Case Else


                    ' list normal keyboards
                    If m_KeyHead.Open("Select * From KeyboardHead Where KeyboardType=" + CStr(CByte(cKeyboardHeadRec.eKeyBoardType.eMenu)), False) = True Then

                        While m_KeyHead.EOF = False

                            objItem = New CustomControl.ComboBoxExItem
                            objItem.SetItem(1, m_KeyHead.StringValue("Description"))
                            objItem.ItemData = m_KeyHead.IntValue("KeyboardNo")
                            comNextKeyboard.Items.Add(objItem)

                            m_KeyHead.MoveNext()

                        End While

                    End If
                    m_KeyHead.Close()
                    ' 5.3.2(X)
            End Select

        End If


        ' The filter starts hidden and is filled with sales groups plus an "<<ALL>>" entry.
        ' PopulateItemList shows it only when PLUs are listed.
        If m_objSalesGroupFilterCombo IsNot Nothing Then
            m_objSalesGroupFilterCombo.Visible = False
            Dim rstSalesGroups As New cSalesGroups()

            rstSalesGroups.InitCombo(m_objSalesGroupFilterCombo, "<<ALL>>")
            rstSalesGroups.Close()
        End If

        ' The theme combo opens on the global default theme until Load applies a stored one.
        If m_objThemeCombo IsNot Nothing Then
            InitThemesCombo()
            m_objThemeCombo.SelectedItemData = cGlobalOptions.GetOption.DefaultTheme
        End If


        ' The screen mode starts as Normal until Load reads the stored ScreenMode.
        If m_comScreenMode IsNot Nothing Then
            InitScreenModeCombo()
            m_comScreenMode.SelectedItemData = cKeyboardHeadRec.eScreenMode.eNormal
        End If

        ' The first entry, "<NO IMAGE>", carries an empty string. The image-change handler treats
        ' that as "clear the background".
        If m_objImageCombo IsNot Nothing Then
            m_objImageCombo.Items.Clear()

            Dim objItem As New CustomControl.ComboBoxExItem
            objItem.SetItem(1, "<NO IMAGE>")
            objItem.ItemData = String.Empty
            m_objImageCombo.Items.Add(objItem)


            ' add graphics to the image combo box.

            If IO.Directory.Exists(gblOptions.szImageFolders + "Keyboard") = True Then

                Dim szExtension As String
                ' Every file in the Keyboard image folder is read. Only bmp, jpg, jpeg, png and
                ' gif are kept, and because the extension is lowercased first, "Logo.PNG" also
                ' qualifies.
                Dim szArray As String() = cUtilities.GetFilesEx(gblOptions.szImageFolders + "Keyboard", "*.*")

                If szArray Is Nothing = False Then

                    For Each szFileName In szArray
                        ' Both the caption and the item data are the bare file name. The folder is
                        ' added back when the image is shown or loaded.
                        szExtension = System.IO.Path.GetExtension(szFileName).ToLower()
                        Dim bImageFile As Boolean

                        Select Case szExtension
                            Case ".bmp"
                                bImageFile = True
                            Case ".jpg"
                                bImageFile = True
                            Case ".jpeg"
                                bImageFile = True
                            Case ".png"
                                bImageFile = True
                            Case ".gif"
                                bImageFile = True
                            Case Else
                                bImageFile = False
                        End Select

                        If bImageFile = True Then
                            objItem = New CustomControl.ComboBoxExItem
                            objItem.SetItem(1, System.IO.Path.GetFileName(szFileName))
                            objItem.ItemData = System.IO.Path.GetFileName(szFileName)
                            m_objImageCombo.Items.Add(objItem)
                        End If
                    Next szFileName
                End If

            End If

        End If


        'Different Screens bring up different items in the combo box.
        if m_objTypesCombo IsNot Nothing Then
            ' Each screen type offers its own set of key types in this combo.
            InitTypesCombo()
        end if

        If m_objTypesCombo IsNot Nothing Then

            ' Picks the key type shown first for each screen. For example, EposKeys starts on
            ' Medias and MainMenuOptions on Main Menu Options, and any other screen falls back to
            ' PLUs.
            Select Case m_eSetupType

                Case EposDatabase.cFunctions.ScreenType.SystemSettings
                    m_objTypesCombo.SelectedItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eFunction

                Case EposDatabase.cFunctions.ScreenType.BackOffice
                    m_objTypesCombo.SelectedItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eFunction


                Case EposDatabase.cFunctions.ScreenType.EposKeys
                    m_objTypesCombo.SelectedItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eMedia


                Case EposDatabase.cFunctions.ScreenType.BatchReports
                    m_objTypesCombo.SelectedItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eBatchReports

                Case EposDatabase.cFunctions.ScreenType.SystemLastScreen
                    m_objTypesCombo.SelectedItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eProgramOptions

                Case EposDatabase.cFunctions.ScreenType.MainMenuOptions
                    m_objTypesCombo.SelectedItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eMainMenuOption

                Case Else
                    m_objTypesCombo.SelectedItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePlu

            End Select

            ' The default type's items are listed straight away, so the list is filled before the
            ' user touches the combo.
            PopulateItemList(CType(m_objTypesCombo.SelectedItemData, CustomControl.KeyboardControl.cButton.enumKeyTypes))
            ' Passing Nothing sorts by column 0 as numbers and flips the Descending order set
            ' above to Ascending.
            m_objListView_ColumnClick(Nothing, Nothing)

            ' Key defaults and the theme come from global options, and any background image is
            ' cleared. This happens only when a types combo exists.
            m_objKeyboard.DefaultFontColor = cGlobalOptions.GetOption.m_ButtonTextColour
            m_objKeyboard.DefaultButtonColor = cGlobalOptions.GetOption.m_ButtonColour
            m_objKeyboard.KeyboardTheme = cGlobalOptions.GetOption.DefaultTheme
            m_objKeyboard.DefaultFontSize = cGlobalOptions.GetOption.DefaultFontSize
            m_objKeyboard.DefaultFontStyle = cGlobalOptions.GetOption.DefaultFontStyle
            m_objKeyboard.DefaultFontName = cGlobalOptions.GetOption.DefaultFontName
            m_objKeyboard.BackgroundImageFile = string.empty
        End If
    End Sub

    ''' <summary>
    ''' Opens frmEditKey for the highlighted keys. With none highlighted, it does nothing.
    ''' </summary>
    Private Sub EditKey()
        Dim alHilightList As ArrayList


        ' Highlighting is switched off while the modal editor is open and switched back on
        ' afterwards, so the selection handed to the editor cannot change under it.
        m_objKeyboard.HilightEnabled = False
        alHilightList = m_objKeyboard.GetHilightedKeys
        If alHilightList.Count > 0 Then

            Dim frmEdit As New frmEditKey(m_objKeyboard, m_objTypesCombo, m_eSetupType, alHilightList, m_eKeybType, m_lCurrentOffset)
            frmEdit.ShowDialog()
            frmEdit.Dispose()
        End If
        m_objKeyboard.HilightEnabled = True

    End Sub
    ''' <summary>
    ''' Rebuilds the key-type combo for m_eSetupType. Each entry's ItemData is the key type that
    ''' PopulateItemList lists. The combo must not be Nothing.
    ''' </summary>
    Public Sub InitTypesCombo()
        m_objTypesCombo.Items.Clear()
        ' A taller drop-down lets the longer lists, such as the default screen's eleven types,
        ' show with less scrolling.
        m_objTypesCombo.DropDownHeight = 300
        Dim objItem As CustomControl.ComboBoxExItem
        Select Case m_eSetupType

            Case EposDatabase.cFunctions.ScreenType.SystemSettings

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Functions")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eFunction
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Page Keys")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePageKey
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Condiment List")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eCondimentList
                m_objTypesCombo.Items.Add(objItem)


            Case EposDatabase.cFunctions.ScreenType.BatchReports
                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Functions")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eFunction
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Batch Reports")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eBatchReports
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Page Keys")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePageKey
                m_objTypesCombo.Items.Add(objItem)


            Case EposDatabase.cFunctions.ScreenType.BackOffice
                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Functions")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eFunction
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Page Keys")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePageKey
                m_objTypesCombo.Items.Add(objItem)


            Case EposDatabase.cFunctions.ScreenType.MainMenuOptions
                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Main Menu Options")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eMainMenuOption
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Page Keys")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePageKey
                m_objTypesCombo.Items.Add(objItem)


                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Clerks")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eClerk
                m_objTypesCombo.Items.Add(objItem)


            Case EposDatabase.cFunctions.ScreenType.SystemLastScreen
                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Functions")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eFunction
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Program Options")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eProgramOptions
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Engineer Options")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eEngineerOptions
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Send Data")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eSendData
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Get Data")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eGetData
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Page Keys")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePageKey
                m_objTypesCombo.Items.Add(objItem)


            Case EposDatabase.cFunctions.ScreenType.EposKeys
                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Functions")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eFunction
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Medias")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eMedia
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Adjustments")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eAdjustments
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Page Keys")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePageKey
                m_objTypesCombo.Items.Add(objItem)


            ' Manager screens offer quick-service keyboards where other screens offer menu
            ' keyboards, matching the next-keyboard list built in the constructor.
            Case EposDatabase.cFunctions.ScreenType.ManagerScreens
                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Plus")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePlu
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Functions")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eFunction
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Quick Service Keyboards")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eQuickServiceKeyboard
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Keyboard Group")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eKeyboardGroup
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Adjustments")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eAdjustments
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Modifiers")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eModifiers
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Macros")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eMacro
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Clerks")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eClerk
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Page Keys")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePageKey
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Medias")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eMedia
                m_objTypesCombo.Items.Add(objItem)

            ' Any screen type not named above gets the full set, including emulated button keys
            ' and images.
            Case Else

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Plus")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePlu
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Functions")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eFunction
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Keyboards")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eKeyboard
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Keyboard Group")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eKeyboardGroup
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Adjustments")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eAdjustments
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Modifiers")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eModifiers
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Macros")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eMacro
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Clerks")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eClerk
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Page Keys")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePageKey
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Medias")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eMedia
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Emulate Button Key")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eEmulateButtonKey
                m_objTypesCombo.Items.Add(objItem)

                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, "Images")
                objItem.ItemData = CustomControl.KeyboardControl.cButton.enumKeyTypes.eImages
                m_objTypesCombo.Items.Add(objItem)
        End Select
    End Sub

    ''' <summary>
    ''' Fills the screen-mode combo with Normal, Full and Partial and selects Normal. BeginUpdate
    ''' and EndUpdate bracket the rebuild.
    ''' </summary>
    Public Sub InitScreenModeCombo()
        m_comScreenMode.BeginUpdate()
        m_comScreenMode.Items.Clear()
        Dim objitem As CustomControl.ComboBoxExItem

        objitem = New CustomControl.ComboBoxExItem
        objitem.SetItem(1, "Normal")
        objitem.ItemData = cKeyboardHeadRec.eScreenMode.eNormal
        m_comScreenMode.Items.Add(objitem)

        objitem = New CustomControl.ComboBoxExItem
        objitem.SetItem(1, "Full")
        objitem.ItemData = cKeyboardHeadRec.eScreenMode.eFull
        m_comScreenMode.Items.Add(objitem)

        objitem = New CustomControl.ComboBoxExItem
        objitem.SetItem(1, "Partial")
        objitem.ItemData = cKeyboardHeadRec.eScreenMode.ePartial
        m_comScreenMode.Items.Add(objitem)

        m_comScreenMode.SelectedItemData = cKeyboardHeadRec.eScreenMode.eNormal

        m_comScreenMode.EndUpdate()
    End Sub

    ''' <summary>
    ''' Fills the theme combo with each fsButton theme under its display name, then selects the
    ''' global default theme.
    ''' </summary>
    Public Sub InitThemesCombo()
        Dim objItem As CustomControl.ComboBoxExItem


        m_objThemeCombo.BeginUpdate()
        m_objThemeCombo.Items.Clear()

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "No Theme")
        objItem.ItemData = CustomControl.fsButton.Themes.eNoTheme
        m_objThemeCombo.Items.Add(objItem)


        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "LiquidChrome XP")
        objItem.ItemData = CustomControl.fsButton.Themes.eBlue
        m_objThemeCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "SoftGlass XP")
        objItem.ItemData = CustomControl.fsButton.Themes.eGreen
        m_objThemeCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Windows XP")
        objItem.ItemData = CustomControl.fsButton.Themes.eBrown
        m_objThemeCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Square 1")
        objItem.ItemData = CustomControl.fsButton.Themes.eSquare
        m_objThemeCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Square 2")
        objItem.ItemData = CustomControl.fsButton.Themes.eSquare2
        m_objThemeCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Square 3")
        objItem.ItemData = CustomControl.fsButton.Themes.eSquare3
        m_objThemeCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Aqua")
        objItem.ItemData = CustomControl.fsButton.Themes.eAqua
        m_objThemeCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Office 2003")
        objItem.ItemData = CustomControl.fsButton.Themes.eOffice2003
        m_objThemeCombo.Items.Add(objItem)


        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Macintosh")
        objItem.ItemData = CustomControl.fsButton.Themes.eMacintosh
        m_objThemeCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "SoftTouch")
        objItem.ItemData = CustomControl.fsButton.Themes.eSoftTouch
        m_objThemeCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Vista")
        objItem.ItemData = CustomControl.fsButton.Themes.eVista
        m_objThemeCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Simple Square")
        objItem.ItemData = CustomControl.fsButton.Themes.eOrangeSquare
        m_objThemeCombo.Items.Add(objItem)


        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Windows8")
        objItem.ItemData = CustomControl.fsButton.Themes.eWindows8Square
        m_objThemeCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Flat Rounded")
        objItem.ItemData = CustomControl.fsButton.Themes.eFlatRoundedTheme
        m_objThemeCombo.Items.Add(objItem)


        m_objThemeCombo.SelectedItemData = cGlobalOptions.GetOption.DefaultTheme
        m_objThemeCombo.EndUpdate()
    End Sub

    ''' <summary>
    ''' Double-clicking the grid opens the editor for the highlighted keys, just as the Edit button
    ''' does.
    ''' </summary>
    Private Sub m_objKeyboard_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_objKeyboard.DoubleClick
        EditKey()
    End Sub

    ''' <summary>
    ''' Relabels the big-key button after a selection. A single cell on a merged key offers "Make
    ''' Small Keys", a single normal key clears the caption, and a range of cells offers "Make Big
    ''' Key".
    ''' </summary>
    Private Sub m_objKeyboard_OnButtonUp(ByVal sender As Object, ByVal e As CustomControl.KeyboardControl.cKeyboardEventArgs) Handles m_objKeyboard.OnButtonUp


        ' A single cell with no key object leaves the caption as it was.
        If e.StartRow = e.EndRow And e.StartCol = e.EndCol Then
            If e.Key Is Nothing = False Then
                If e.Key.SingleKey = False Then
                    m_objMakeBigKey.Text = "Make Small Keys"
                Else
                    m_objMakeBigKey.Text = String.Empty
                End If
            End If
        Else
            m_objMakeBigKey.Text = "Make Big Key"
        End If
    End Sub
    ''' <summary>
    ''' Runs after an item is dropped on the grid. It gives page-navigation keys arrow images with
    ''' no text, sets up emulated keys, and highlights the dropped key.
    ''' </summary>
    Private Sub m_objKeyboard_OnDrop(ByVal sender As Object, ByVal e As CustomControl.KeyboardControl.cKeyboardEventArgs) Handles m_objKeyboard.OnDrop

        ' Only the dropped key's type is checked here. Types not listed keep whatever the control
        ' gave them.
        Select Case e.Key.KeyType

            Case CustomControl.KeyboardControl.cButton.enumKeyTypes.ePageKey


                ' page key dropped onto the keyboard

                Select Case CType(e.Key.KeyOffset, cFunctions.ePageKeys)
                    ' The page key's KeyOffset says which direction it moves. Next uses the right
                    ' arrow and Previous the left arrow, both placed to the left of the empty
                    ' text.
                    Case cFunctions.ePageKeys.eNextPageKey
                        e.Key.SetImageFileName(gblOptions.szAppPath, "RightArrow.bmp")
                        e.Key.KeyText = String.Empty
                        e.Key.ImagePosition = CustomControl.Theme.ImagePosition.eImageLeft


                    Case cFunctions.ePageKeys.ePrevPageKey
                        e.Key.SetImageFileName(gblOptions.szAppPath, "LeftArrow.bmp")
                        e.Key.KeyText = String.Empty
                        e.Key.ImagePosition = CustomControl.Theme.ImagePosition.eImageLeft
                End Select


            ' A function key can also page. The function record found in the cache by KeyOffset
            ' decides: PageDown gets the right arrow and PageUp the left arrow.
            Case CustomControl.KeyboardControl.cButton.enumKeyTypes.eFunction


                ' check if function key is a page key
                Dim objFun As cFunctionsRec

                ' If no cached function matches the offset, the key is left unchanged.
                objFun = New cFunctions().FindCache(e.Key.KeyOffset)
                If objFun Is Nothing = False Then
                    If objFun.m_eFunctionType = cFunctions.FunctionKey.PageDown Then
                        e.Key.SetImageFileName(gblOptions.szAppPath, "RightArrow.bmp")
                        e.Key.KeyText = String.Empty
                        e.Key.ImagePosition = CustomControl.Theme.ImagePosition.eImageLeft
                    End If

                    If objFun.m_eFunctionType = cFunctions.FunctionKey.PageUp Then
                        e.Key.SetImageFileName(gblOptions.szAppPath, "LeftArrow.bmp")
                        e.Key.KeyText = String.Empty
                        e.Key.ImagePosition = CustomControl.Theme.ImagePosition.eImageLeft
                    End If
                End If

            ' Emulated button keys are set up from their cell, the current page and the keyboard
            ' type, passing True as the last flag.
            Case CustomControl.KeyboardControl.cButton.enumKeyTypes.eEmulateButtonKey
                ' set the keys programmed keycode
                m_rstKeyDet.InitEmulatedKey(gblOptions.szAppPath, e.Key, e.Key.Col, e.Key.Row, m_objKeyboard.CurrentPage, True, m_eKeybType)

        End Select

        ' Leaves only the dropped key highlighted, so Edit, Copy Colour or Paste Colour next act
        ' on it alone.
        m_objKeyboard.UnHilightAllKeys()
        m_objKeyboard.KeyHilighted(e.Key, True)

    End Sub

    ''' <summary>
    ''' Applies the chosen theme to the grid at once as a preview. The value is saved only when the
    ''' host calls SaveRecord.
    ''' </summary>
    Private Sub m_objThemeCombo_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_objThemeCombo.SelectionChangeCommitted

        If m_objKeyboard IsNot Nothing Then
            m_objKeyboard.KeyboardTheme = CInt(m_objThemeCombo.SelectedItemData)
            m_objKeyboard.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Re-lists the current key type so the new sales-group choice filters it.
    ''' </summary>
    Private Sub m_objSalesGroupFilterCombo_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_objSalesGroupFilterCombo.SelectionChangeCommitted
        PopulateItemList(m_eCurrentType)
    End Sub


    ''' <summary>
    ''' Previews the chosen background image from m_szImagePath plus "Keyboard\" plus the file name.
    ''' The "&lt;NO IMAGE&gt;" entry, which carries an empty string, clears it.
    ''' </summary>
    Private Sub m_objImageCombo_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_objImageCombo.SelectionChangeCommitted

        If m_objKeyboard IsNot Nothing Then
            If cUtilities.ObjectToString(m_objImageCombo.SelectedItemData).Length > 0 Then
                m_objKeyboard.BackgroundImageFile = m_szImagePath + "Keyboard\" + cUtilities.ObjectToString(m_objImageCombo.SelectedItemData)
            Else
                m_objKeyboard.BackgroundImageFile = String.Empty
            End If
            m_objKeyboard.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Sorts the item list by the clicked column. A call with e as Nothing, as the constructor
    ''' makes, sorts column 0. The order flips on every call, whichever column is clicked.
    ''' </summary>
    Private Sub m_objListView_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles m_objListView.ColumnClick

        Dim objSorter As CustomControl.ListViewItemComparer = Nothing


        ' A sorter is created if the list has none, so this also works when the constructor's
        ' sorter was replaced or removed.
        objSorter = CType(m_objListView.ListViewItemSorter, CustomControl.ListViewItemComparer)
        If objSorter Is Nothing Then
            objSorter = New CustomControl.ListViewItemComparer
            m_objListView.ListViewItemSorter = objSorter
        End If
        If e Is Nothing = True Then
            objSorter.Column = 0
        Else
            objSorter.Column = e.Column
        End If

        ' Column 0 holds numbers such as record numbers, so it is compared as numeric. Every other
        ' column is compared as text.
        Select Case objSorter.Column
            Case 0
                objSorter.ColumnDataType = "Numeric"
            Case 1
                objSorter.ColumnDataType = "String"
            Case Else
                objSorter.ColumnDataType = "String"
        End Select

        ' Determine what the last sort order was and change it.
        If objSorter.SOrder = CustomControl.ListViewItemComparer.TheSortOrder.Ascending Then
            ' The order flips on each call. For example, Descending becomes Ascending, and a
            ' second click on any column goes back to Descending.
            objSorter.SOrder = CustomControl.ListViewItemComparer.TheSortOrder.Descending
        Else
            objSorter.SOrder = CustomControl.ListViewItemComparer.TheSortOrder.Ascending
        End If

        ' Call the sort method to manually sort.
        m_objListView.Sort()
    End Sub

    ''' <summary>
    ''' Starts a drag when the left button moves over a list item. Every selected row is packed into
    ''' one text payload.
    ''' </summary>
    Private Sub m_objListView_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
                                    Handles m_objListView.MouseMove

        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim mPoint As New Point(e.X, e.Y)
            Dim mListView As ListView
            Dim objItem As ListViewItem
            ' Separates the fields of each dragged row. Each row's record ends with this separator
            ' followed by ChrW(4).
            Const szTab As String = ChrW(3)
            Dim szData As String = ""

            mListView = CType(sender, ListView)


            ' first see if we actually have an item selected
            If mListView.HitTest(mPoint).Item Is Nothing = False Then

                Dim data As DataObject
                data = New DataObject

                ' Each selected row adds "1", the current key type as an integer, the second
                ' column's text, the first column's text and the tag, each followed by the
                ' separator, and then ChrW(4). Two selected rows give two such records joined end
                ' to end.
                For Each objItem In mListView.SelectedItems
                    szData &= "1" + szTab
                    szData &= CInt(m_eCurrentType) & szTab
                    szData &= objItem.SubItems(1).Text & szTab
                    szData &= objItem.Text & szTab
                    szData &= cUtilities.ObjectToString(objItem.Tag) & szTab & ChrW(4)

                Next


                data.SetData(DataFormats.Text, szData)
                ' The payload is offered as plain text with the Move effect.
                mListView.DoDragDrop(data, DragDropEffects.Move)
            End If
        End If
    End Sub


    Private Sub m_objEditKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_objEditKey.Click
        EditKey()
    End Sub

    ''' <summary>
    ''' Resets the highlighted keys through the control.
    ''' </summary>
    Private Sub m_objResetKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_objResetKey.Click
        m_objKeyboard.ResetHilightedKeys()
    End Sub

    Private Sub m_objResetAllSizes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_objResetAllSizes.Click
        m_objKeyboard.ResetAllSizes()
    End Sub

    ''' <summary>
    ''' Uses the button's caption as state. When it reads "Make Small Keys", the selected merged key
    ''' is split and the caption cleared on success. Otherwise the selected keys are merged and the
    ''' caption becomes "Make Small Keys" on success.
    ''' </summary>
    Private Sub m_objMakeBigKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_objMakeBigKey.Click

        If m_objMakeBigKey.Text = "Make Small Keys" Then
            If m_objKeyboard.SplitSelectedButton = True Then
                m_objMakeBigKey.Text = ""
            End If
            Return
        End If

        ' This also runs when the caption is empty or "Make Big Key". A failed merge leaves the
        ' caption unchanged.
        If m_objKeyboard.MergeSelectedButtons = True Then
            m_objMakeBigKey.Text = "Make Small Keys"
        End If


    End Sub
    ''' <summary>
    ''' Lists "&lt;NO IMAGE&gt;" followed by every bmp, jpg, jpeg, png or gif file in the Keyboard
    ''' image folder, numbered from 0 in the first column.
    ''' </summary>
    Private Sub PopulateItemListWithImages()

        m_objListView.Items.Clear()
        m_objListView.BeginUpdate()


        Dim objItem As ListViewItem
        'Fill the list view with the image files


        Dim iLine As Integer = 0
        Dim szExtension As String

        ' Make extra entry for a blank keyboard screen

        objItem = New ListViewItem()
        ' Row 0 has an empty tag, so dropping it yields an empty tag field in the drag payload.
        objItem.Text = CStr(iLine)
        objItem.SubItems.Add("<NO IMAGE>")
        objItem.Tag = String.Empty
        m_objListView.Items.Add(objItem)
        iLine = iLine + 1

        ' add graphics to the list view.
        szExtension = ""

        If IO.Directory.Exists(gblOptions.szImageFolders + "Keyboard") = True Then

            Dim szArray As String() = cUtilities.GetFilesEx(gblOptions.szImageFolders + "Keyboard", "*.*")

            If szArray Is Nothing = False Then

                For Each szFileName In szArray
                    szExtension = System.IO.Path.GetExtension(szFileName).ToLower()
                    Dim bImageFile As Boolean

                    Select Case szExtension
                        Case ".bmp"
                            bImageFile = True
                        Case ".jpg"
                            bImageFile = True
                        Case ".jpeg"
                            bImageFile = True
                        Case ".png"
                            bImageFile = True
                        Case ".gif"
                            bImageFile = True
                        Case Else
                            bImageFile = False
                    End Select

                    If bImageFile = True Then
                        objItem = New ListViewItem()
                        objItem.Text = CStr(iLine)
                        objItem.SubItems.Add(IO.Path.GetFileName(szFileName))
                        ' Image rows carry the application path as their tag, and the drag payload
                        ' passes it on with the file name.
                        objItem.Tag = gblOptions.szAppPath
                        m_objListView.Items.Add(objItem)
                        iLine = iLine + 1
                    End If
                Next szFileName
            End If
        End If

        m_objListView.EndUpdate()
    End Sub
    ''' <summary>
    ''' Records the key type and refills the item list for it. The sales-group filter is hidden
    ''' first and shown again only for PLUs. eNone leaves the list as it was.
    ''' </summary>
    Private Sub PopulateItemList(ByVal eKeyType As CustomControl.KeyboardControl.cButton.enumKeyTypes)
        Dim iSG As Integer


        ' Set before anything else, so drag payloads and filter changes use this type even when
        ' the list for it stays empty.
        m_eCurrentType = eKeyType


        If m_objSalesGroupFilterCombo IsNot Nothing Then
            m_objSalesGroupFilterCombo.Visible = False
        End If

        Select Case m_eCurrentType

            Case CustomControl.KeyboardControl.cButton.enumKeyTypes.eNone
                'do nothing

            Case CustomControl.KeyboardControl.cButton.enumKeyTypes.ePlu

                ' Group 0 is used when no group is selected. In that case the first group is
                ' selected for the next refresh, but this pass still lists with 0.
                iSG = 0
                If m_objSalesGroupFilterCombo IsNot Nothing Then
                    m_objSalesGroupFilterCombo.Visible = True

                    If m_objSalesGroupFilterCombo.SelectedItemData IsNot Nothing Then
                        iSG = CType(m_objSalesGroupFilterCombo.SelectedItemData, Integer)
                    Else
                        m_objSalesGroupFilterCombo.SelectFirstItem()
                    End If

                End If

                Dim rsMyPlu As New cPlu
                rsMyPlu.InitListView(m_objListView, iSG)
                rsMyPlu.Close()

            Case CustomControl.KeyboardControl.cButton.enumKeyTypes.eFunction

                ' Function lists depend on the screen. Screens without their own list, such as
                ' ManagerScreens, get the general Functions list.
                Select Case m_eSetupType

                    Case cFunctions.ScreenType.SystemSettings
                        m_Functions.InitListView(m_objListView, cFunctions.ScreenType.SystemSettings)

                    Case cFunctions.ScreenType.EposKeys
                        m_Functions.InitListView(m_objListView, cFunctions.ScreenType.EposKeys)

                    Case cFunctions.ScreenType.BatchReports
                        m_Functions.InitListView(m_objListView, cFunctions.ScreenType.BatchReports)

                    Case cFunctions.ScreenType.BackOffice
                        m_Functions.InitListView(m_objListView, cFunctions.ScreenType.BackOffice)

                    Case cFunctions.ScreenType.SystemLastScreen
                        m_Functions.InitListView(m_objListView, cFunctions.ScreenType.SystemLastScreen)

                    Case cFunctions.ScreenType.MainMenuOptions
                        m_Functions.InitListView(m_objListView, cFunctions.ScreenType.MainMenuOptions)


                    Case Else
                        m_Functions.InitListView(m_objListView, cFunctions.ScreenType.Functions)

                End Select

            Case CustomControl.KeyboardControl.cButton.enumKeyTypes.ePageKey

                m_Functions.InitPageKeys(m_objListView)

            Case CustomControl.KeyboardControl.cButton.enumKeyTypes.eCondimentList

                m_Functions.InitCondimentKeys(m_objListView)


            Case CustomControl.KeyboardControl.cButton.enumKeyTypes.eKeyboard

                m_KeyHead.InitListView(EposDatabase.cKeyboardHeadRec.eKeyBoardType.eMenu, m_objListView)


            ' Emulated button keys are picked from the same menu-keyboard list as keyboard keys.
            Case CustomControl.KeyboardControl.cButton.enumKeyTypes.eEmulateButtonKey

                m_KeyHead.InitListView(EposDatabase.cKeyboardHeadRec.eKeyBoardType.eMenu, m_objListView)


            Case CustomControl.KeyboardControl.cButton.enumKeyTypes.eKeyboardGroup

                m_KeybGroups.InitListView(m_objListView)


            Case CustomControl.KeyboardControl.cButton.enumKeyTypes.eQuickServiceKeyboard

                m_KeyHead.InitListView(EposDatabase.cKeyboardHeadRec.eKeyBoardType.eQuickService, m_objListView)


            Case CustomControl.KeyboardControl.cButton.enumKeyTypes.eMedia
                Dim rsMedia As New cMedia
                rsMedia.InitListView(m_objListView)
                rsMedia.Close()

            Case CustomControl.KeyboardControl.cButton.enumKeyTypes.eModifiers

                Dim rstModifiers As New cModifiers
                rstModifiers.InitListView(m_objListView)
                rstModifiers.Close()

            Case CustomControl.KeyboardControl.cButton.enumKeyTypes.eMacro

                Dim rsMac As New cMacroHead
                rsMac.InitListView(m_objListView)
                rsMac.Close()

            Case CustomControl.KeyboardControl.cButton.enumKeyTypes.eClerk

                Dim rsClerk As New cClerk
                rsClerk.InitListView(m_objListView)
                rsClerk.Close()

            Case CustomControl.KeyboardControl.cButton.enumKeyTypes.eAdjustments

                Dim rstAdjustments As New cAdjustments
                rstAdjustments.InitListView(m_objListView)
                rstAdjustments.Close()

            Case CustomControl.KeyboardControl.cButton.enumKeyTypes.eBatchReports
                ' Re-setting m_eCurrentType in these branches repeats what the start of the method
                ' already did.
                m_eCurrentType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eBatchReports
                Dim rsSales As New cBatchReportsHead
                rsSales.InitListView(m_objListView)
                rsSales.Close()


            Case CustomControl.KeyboardControl.cButton.enumKeyTypes.eEngineerOptions
                m_eCurrentType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eEngineerOptions
                Dim rstEngineerProg As New cManagerProgOptions
                rstEngineerProg.InitListView(m_objListView)


            Case CustomControl.KeyboardControl.cButton.enumKeyTypes.eProgramOptions
                m_eCurrentType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eProgramOptions
                InitProgramOptions(m_objListView)

            Case CustomControl.KeyboardControl.cButton.enumKeyTypes.eGetData
                m_eCurrentType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eGetData
                InitGetDataProgramOptions(m_objListView)

            Case CustomControl.KeyboardControl.cButton.enumKeyTypes.eSendData
                m_eCurrentType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eSendData
                InitSendDataProgramOptions(m_objListView)

            Case CustomControl.KeyboardControl.cButton.enumKeyTypes.eMainMenuOption
                m_eCurrentType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eMainMenuOption
                Dim rstMainMenuProg As New cMainMenuProgOptions
                rstMainMenuProg.InitListView(m_objListView)

            ' The image list is built from files rather than from a table.
            Case CustomControl.KeyboardControl.cButton.enumKeyTypes.eImages
                PopulateItemListWithImages()

        End Select
    End Sub

    ''' <summary>
    ''' Refills the item list only when the chosen entry carries a key type.
    ''' </summary>
    Private Sub m_objTypesCombo_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_objTypesCombo.SelectionChangeCommitted
        If m_objTypesCombo.SelectedItemData Is Nothing = False Then
            PopulateItemList(CType(m_objTypesCombo.SelectedItemData, CustomControl.KeyboardControl.cButton.enumKeyTypes))
        End If
    End Sub
    ''' <summary>
    ''' Fills a ListBoxEx with the program items every database type reports, after a "Select
    ''' Program" row carrying 0. Each row shows the item's first and second columns and keeps the
    ''' first column as ItemData.
    ''' </summary>
    Public Sub InitProgramOptions(ByVal objView As CustomControl.ListBoxEx)
        Dim sl As SortedList
        Dim objListRow As CustomControl.RoundedListview.RoundedListViewItem
        Dim d As DictionaryEntry
        Dim objItem As CustomControl.ListBoxEx.ListBoxExItem


        objView.BeginUpdate()
        objView.Items.Clear()

        ' Add entry to tell user to choose
        objItem = New CustomControl.ListBoxEx.ListBoxExItem()
        objItem.SetItem(1, 1, 0)
        objItem.SetItem(2, 1, "Select Program")
        objItem.ItemData = 0

        objView.Items.Add(objItem)

        ' Add Standard fixed available 
        sl = New SortedList

        ' Each type in arrDataBaseTypes is instantiated through its parameterless constructor and
        ' cast to cRecordset, then adds its items to sl. The SortedList keeps them ordered by key
        ' whatever order the types come in.
        For Each obtype As Type In gblOptions.arrDataBaseTypes
            CType(Activator.CreateInstance(obtype.UnderlyingSystemType), cRecordset).AddProgItem(sl, False, 0)
        Next


        For Each d In sl
            objListRow = CType(d.Value, CustomControl.RoundedListview.RoundedListViewItem)
            objItem = New CustomControl.ListBoxEx.ListBoxExItem()
            objItem.SetItem(1, 1, objListRow.Item(1, 1))
            objItem.SetItem(2, 1, objListRow.Item(2, 1))
            objItem.ItemData = objListRow.Item(1, 1)

            objView.Items.Add(objItem)
        Next

        objView.EndUpdate()

    End Sub
    ''' <summary>
    ''' ListView form of InitProgramOptions. It builds the same rows, with the first column as the
    ''' item's text and tag and the second as its subitem.
    ''' </summary>
    Public Sub InitProgramOptions(ByVal objView As ListView)
        Dim sl As SortedList
        Dim objListRow As CustomControl.RoundedListview.RoundedListViewItem
        Dim d As DictionaryEntry
        Dim objItem As ListViewItem

        objView.BeginUpdate()
        objView.Items.Clear()

        ' Add entry to tell user to choose
        objItem = New ListViewItem()
            objItem.Text = "0"
        objItem.SubItems.Add("Select Program")
        objItem.Tag = 0

        objView.Items.Add(objItem)


        ' Add Standard fixed available 
        sl = New SortedList

        For Each obtype As Type In gblOptions.arrDataBaseTypes
            CType(Activator.CreateInstance(obtype.UnderlyingSystemType), cRecordset).AddProgItem(sl, False, 0)
        Next


        For Each d In sl
            objListRow = CType(d.Value, CustomControl.RoundedListview.RoundedListViewItem)

            objItem = New ListViewItem()
            objItem.Text = objListRow.Item(1, 1)
            objItem.SubItems.Add(objListRow.Item(2, 1))
            objItem.Tag = objListRow.Item(1, 1)

            objView.Items.Add(objItem)
        Next

        objView.EndUpdate()

    End Sub
    ''' <summary>
    ''' Finds a form type by name in the executing assembly's namespace. On a small device it tries
    ''' the name with "Mini" added first and falls back to the plain name. It returns Nothing when
    ''' neither exists.
    ''' </summary>
    Private Function GetFormType(ByVal szFormName As String) As Type
        Dim szFileNamespace As String
        Dim objType As Type
        Dim szTestName As String
        Dim szName As String

        ' The namespace prefix is the assembly's simple name, the text before the first comma of
        ' FullName. An assembly named X and the form frmFoo give "X.frmFoo".
        szName = System.Reflection.Assembly.GetExecutingAssembly().FullName.Split(","c)(0)
        szName = Trim(szName)
        If szName.Length > 0 Then
            szFileNamespace = (szName) + "."
        End If

        ' on a small device first try szFormName + "Mini"
        szTestName = String.Empty
        If gblOptions.eDeviceMode = enumDeviceMode.eSmallDevice Then
            szTestName = szFormName + "Mini"
        Else
            szTestName = szFormName
        End If

        objType = Nothing
        ' The lookup does not throw and ignores case. On a small device the first attempt is
        ' "X.frmFooMini".
        objType = Type.GetType(szFileNamespace + szTestName, False, True)
        ' Falls back to the plain name only when a "Mini" name was tried and not found. On other
        ' devices one lookup is enough.
        If objType Is Nothing = True AndAlso szFormName = szTestName = False Then
            objType = Type.GetType(szFileNamespace + szFormName, False, True)
        End If

        Return objType
    End Function

    ''' <summary>
    ''' Fills a ListBoxEx with "Get Program" and the items database types report with the True flag.
    ''' Only items whose SetupForm is named and resolves through GetFormType are kept.
    ''' </summary>
    Public Sub InitGetDataProgramOptions(ByVal objView As CustomControl.ListBoxEx)
        Dim objListRow As CustomControl.RoundedListview.RoundedListViewItem
        Dim objProgInfo As cRecordset.cProgInfo
        Dim d As DictionaryEntry
        Dim objItem As CustomControl.ListBoxEx.ListBoxExItem


        Dim sl As SortedList

        objView.BeginUpdate()
        objView.Items.Clear()

        ' Add entry to tell user to choose
        objItem = New CustomControl.ListBoxEx.ListBoxExItem()
        objItem.SetItem(1, 1, 0)
        objItem.SetItem(2, 1, "Get Program")
        objItem.ItemData = 0

        objView.Items.Add(objItem)

        ' Add Standard fixed available 
        sl = New SortedList

        For Each obtype As Type In gblOptions.arrDataBaseTypes
            CType(Activator.CreateInstance(obtype.UnderlyingSystemType), cRecordset).AddProgItem(sl, True, 0)
        Next

        For Each d In sl
            objListRow = CType(d.Value, CustomControl.RoundedListview.RoundedListViewItem)

            objProgInfo = CType(objListRow.ItemData, cRecordset.cProgInfo)
            ' An empty SetupForm skips the lookup, and a form name that resolves to no type drops
            ' the item too.
            If (objProgInfo.SetupForm.Length > 0 AndAlso GetFormType(objProgInfo.SetupForm) IsNot Nothing) Then
                objItem = New CustomControl.ListBoxEx.ListBoxExItem()
                objItem.SetItem(1, 1, objListRow.Item(1, 1))
                objItem.SetItem(2, 1, objListRow.Item(2, 1))
                objItem.ItemData = objListRow.Item(1, 1)

                objView.Items.Add(objItem)
            End If
        Next

        objView.EndUpdate()


    End Sub
    ''' <summary>
    ''' ListView form of the get-data list. The same filter applies, and each caption gets a "Get "
    ''' prefix, so an item "Clerks" shows as "Get Clerks".
    ''' </summary>
    Public Sub InitGetDataProgramOptions(ByVal objView As ListView)

        Dim sl As SortedList
        Dim objListRow As CustomControl.RoundedListview.RoundedListViewItem
        Dim objProgInfo As cRecordset.cProgInfo
        Dim d As DictionaryEntry
        Dim objItem As ListViewItem

        objView.BeginUpdate()
        objView.Items.Clear()


        objItem = New ListViewItem()
            objItem.Text = "0"
            objItem.SubItems.Add("Get Program")
            objItem.Tag = 0
            objView.Items.Add(objItem)


        ' Add Standard fixed available 
        sl = New SortedList
        For Each obtype As Type In gblOptions.arrDataBaseTypes
            CType(Activator.CreateInstance(obtype.UnderlyingSystemType), cRecordset).AddProgItem(sl, True, 0)
        Next

        For Each d In sl

            ' Only add if there is a setup form and an associated database table
            objListRow = CType(d.Value, CustomControl.RoundedListview.RoundedListViewItem)
            objProgInfo = CType(objListRow.ItemData, cRecordset.cProgInfo)

            If (objProgInfo.SetupForm.Length > 0 AndAlso GetFormType(objProgInfo.SetupForm) IsNot Nothing) Then
                objListRow = CType(d.Value, CustomControl.RoundedListview.RoundedListViewItem)
                objItem = New ListViewItem()
                objItem.Text = objListRow.Item(1, 1)
                objItem.SubItems.Add("Get " + objListRow.Item(2, 1))
                objItem.Tag = objListRow.Item(1, 1)

                objView.Items.Add(objItem)
            End If

        Next

        objView.EndUpdate()
    End Sub
    ''' <summary>
    ''' Fills a ListBoxEx with "Send Program" and every item database types report with the True
    ''' flag. Unlike the get list, items without a setup form are kept.
    ''' </summary>
    Public Sub InitSendDataProgramOptions(ByVal objView As CustomControl.ListBoxEx)

        Dim sl As SortedList
        Dim objListRow As CustomControl.RoundedListview.RoundedListViewItem
        Dim d As DictionaryEntry
        Dim objItem As CustomControl.ListBoxEx.ListBoxExItem


        objView.BeginUpdate()
        objView.Items.Clear()


        objItem = New CustomControl.ListBoxEx.ListBoxExItem()
        objItem.SetItem(1, 1, 0)
        objItem.SetItem(2, 1, "Send Program")
        objItem.ItemData = 0

        objView.Items.Add(objItem)


        ' Add Standard fixed available 
        sl = New SortedList

        For Each obtype As Type In gblOptions.arrDataBaseTypes
            CType(Activator.CreateInstance(obtype.UnderlyingSystemType), cRecordset).AddProgItem(sl, True, 0)
        Next

        For Each d In sl
            objListRow = CType(d.Value, CustomControl.RoundedListview.RoundedListViewItem)
            objItem = New CustomControl.ListBoxEx.ListBoxExItem()
            objItem.SetItem(1, 1, objListRow.Item(1, 1))
            objItem.SetItem(2, 1, objListRow.Item(2, 1))
            objItem.ItemData = objListRow.Item(1, 1)

            objView.Items.Add(objItem)
        Next

        objView.EndUpdate()

    End Sub
    ''' <summary>
    ''' ListView form of the send-data list. It has the same unfiltered rows, with each caption
    ''' prefixed "Send ", so "Clerks" shows as "Send Clerks".
    ''' </summary>
    Public Sub InitSendDataProgramOptions(ByVal objView As ListView)

        objView.BeginUpdate()
        objView.Items.Clear()

        Dim objItem As New ListViewItem()
        objItem.Text = "0"
        objItem.SubItems.Add("Send Program")
        objItem.Tag = 0

        objView.Items.Add(objItem)


        Dim sl As SortedList
        Dim objListRow As CustomControl.RoundedListview.RoundedListViewItem
        Dim d As DictionaryEntry

        ' Add Standard fixed available 
        sl = New SortedList

        For Each obtype As Type In gblOptions.arrDataBaseTypes
            CType(Activator.CreateInstance(obtype.UnderlyingSystemType), cRecordset).AddProgItem(sl, True, 0)
        Next


        For Each d In sl
            objListRow = CType(d.Value, CustomControl.RoundedListview.RoundedListViewItem)
            objItem = New ListViewItem()
            objItem.Text = objListRow.Item(1, 1)
            objItem.SubItems.Add("Send " + objListRow.Item(2, 1))
            objItem.Tag = objListRow.Item(1, 1)

            objView.Items.Add(objItem)
        Next

        objView.EndUpdate()
    End Sub


    ''' <summary>
    ''' Stores the single highlighted key as the paste source and tints the Copy button with its
    ''' text and key colours. With zero keys or several keys highlighted, the buffer is unchanged.
    ''' </summary>
    Private Sub m_objCopyColour_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_objCopyColour.Click
        Dim alHilightList As ArrayList

        alHilightList = m_objKeyboard.GetHilightedKeys
        If alHilightList.Count = 1 Then
            m_stCopyBuffer = CType(alHilightList(0), CustomControl.KeyboardControl.cButton)
            m_objCopyColour.ForeColor = m_stCopyBuffer.TextColour
            m_objCopyColour.ThemeColor = m_stCopyBuffer.ButtonColour
        End If
    End Sub

    ''' <summary>
    ''' Applies the buffered key's text colour, key colour, font name, size and style to every
    ''' highlighted key. Text, type and images are not touched.
    ''' </summary>
    Private Sub m_objPasteColour_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_objPasteColour.Click

        Dim alHilightList As ArrayList

        alHilightList = m_objKeyboard.GetHilightedKeys
        If alHilightList.Count > 0 Then

            Dim objKey As CustomControl.KeyboardControl.cButton
            For Each objKey In alHilightList
                objKey.TextColour = m_stCopyBuffer.TextColour
                objKey.ButtonColour = m_stCopyBuffer.ButtonColour
                objKey.FontName = m_stCopyBuffer.FontName
                objKey.FontSize = m_stCopyBuffer.FontSize
                objKey.FontStyle = m_stCopyBuffer.FontStyle
            Next

            ' Repaints the grid once after all highlighted keys are updated, so the new colours
            ' show.
            m_objKeyboard.SafeInvalidate()
        End If
    End Sub

    ''' <summary>
    ''' Applies the chosen scale mode to the grid as a preview and repaints it. Entries without item
    ''' data are ignored.
    ''' </summary>
    Private Sub m_objImageScale_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_objImageScale.SelectionChangeCommitted
        If m_objKeyboard IsNot Nothing Then
            If m_objImageScale.SelectedItemData IsNot Nothing Then
                m_objKeyboard.ImageScaleFormat = CType(m_objImageScale.SelectedItemData, CustomControl.KeyboardControl.eImageScaleMode)
                m_objKeyboard.Refresh()
            End If
        End If
    End Sub
End Class
