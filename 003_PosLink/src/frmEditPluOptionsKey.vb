''' <summary>
''' Edits the options of one or more PLU keyboard keys held in the ArrayList passed to the
''' constructor. The constructor fills the modifier and image lists, Load fills the remaining lists
''' and compares every selected key, and OK writes the controls back to the keys. Load disables any
''' control whose value differs between the keys, and OK skips disabled controls, so mixed values
''' are left untouched. With a single key, m_objKey is that key itself; with several it is a
''' separate working item. The preview image is loaded from the keyboard image folder whenever the
''' image combo changes.
''' </summary>
Public Class frmEditPluOptionsKey

    ''' <summary>
    ''' The keys being edited, in selection order. Load reads element 0 without a count check, so a
    ''' non-Nothing list must hold at least one key.
    ''' </summary>
    Private m_arrKeys As ArrayList
    ''' <summary>
    ''' The item the controls are shown from. For one key it is the key itself; for several it is a
    ''' new item that ends up holding the last key's values. OK writes only to m_arrKeys, so this
    ''' separate item is not updated in the multi-key case.
    ''' </summary>
    Private m_objKey As CustomControl.ButtonOptionsList.cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem = Nothing
    Private m_comKeyTypes As CustomControl.ComboBoxEx
    Private m_objKeybControl As CustomControl.ButtonOptionsList
    Private m_lKeyboardOffset As Long
    ''' <summary>
    ''' Used only to fill comModifier. The first entry, "&lt;&lt;NONE&gt;&gt;", is added by
    ''' InitCombo.
    ''' </summary>
    Private m_rstModifiers As New EposDatabase.cModifiers

    Public Sub New(ByRef objKeybControl As CustomControl.ButtonOptionsList, ByRef comKeyTypes As CustomControl.ComboBoxEx, arrKeys As ArrayList, lKeyboardOffset As Long)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        m_bDoesNotBroadcast = True
        ' Add any initialization after the InitializeComponent() call.
        m_comKeyTypes = comKeyTypes
        m_arrKeys = arrKeys
        m_objKeybControl = objKeybControl
        m_lKeyboardOffset = lKeyboardOffset

        ' Only flag 1 is defined. OK reads it back as the PLU price override.
        FlagsControl1.ClearFlagDescriptions()
        FlagsControl1.SetFlagText(1, "Override Price")

        'Initialise the modifiers combo box.
        m_rstModifiers.InitCombo(comModifier, "<<NONE>>")

        'Get the image files that may be used.
        Dim comItem As New CustomControl.ComboBoxExItem
        ' This first entry maps to an empty file name. OK passes that to SetImageFileName when no
        ' image is wanted.
        comItem.SetItem(1, "<NO IMAGE>")
        comItem.ItemData = ""
        comImage.Items.Add(comItem)

        Dim szFile As String
        Dim szFileExt As String = ""
        Dim bCanUse As Boolean

        ' The folder setting is joined directly to "Keyboard" with no separator, so it is expected
        ' to end in a path separator. The same rule holds where the preview path is built.
        If System.IO.Directory.Exists(gblOptions.szImageFolders & "Keyboard") Then
            Dim aFiles() As String
            aFiles = EposDatabase.cUtilities.GetFilesEx(gblOptions.szImageFolders & "Keyboard", "*.*")

            If aFiles IsNot Nothing Then
                For Each szFile In aFiles
                    ' Lower-casing makes the filter case-insensitive, so "LOGO.PNG" matches
                    ' ".png". Any other extension is skipped.
                    szFileExt = System.IO.Path.GetExtension(szFile).ToLower()
                    Select Case szFileExt
                        Case ".bmp"
                            bCanUse = True
                        Case ".jpg"
                            bCanUse = True
                        Case ".jpeg"
                            bCanUse = True
                        Case ".png"
                            bCanUse = True
                        Case ".gif"
                            bCanUse = True
                        Case Else
                            bCanUse = False
                    End Select
                    If bCanUse = True Then
                        comItem = New CustomControl.ComboBoxExItem
                        comItem.SetItem(1, System.IO.Path.GetFileName(szFile))
                        ' Only the bare file name is stored. comImage_SelectedIndexChanged
                        ' rebuilds the full path from the folder setting, so the images must stay
                        ' directly in that folder.
                        comItem.ItemData = System.IO.Path.GetFileName(szFile)
                        comImage.Items.Add(comItem)
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Nothing until Load has run with a key list. After Load it is the same object as the edited
    ''' key when exactly one key was passed.
    ''' </summary>
    Public ReadOnly Property Key As CustomControl.ButtonOptionsList.cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem
        Get
            Key = m_objKey
        End Get
    End Property

    ''' <summary>
    ''' Fills lstOffsets for the given key type. PLU loads the PLU list and selects m_objKey's
    ''' current offset, so m_objKey must be set first. None empties the list, and other types leave
    ''' it unchanged.
    ''' </summary>
    Private Sub PopulateItemList(ByVal eKeyType As CustomControl.ButtonOptionsList.enumKeyTypes)
        lstOffsets.BeginUpdate()

        Select Case eKeyType
            Case CustomControl.ButtonOptionsList.enumKeyTypes.None
                lstOffsets.Items.Clear()
            Case CustomControl.ButtonOptionsList.enumKeyTypes.PLU
                Dim rstLibraryItems As New EposDatabase.cPlu
                rstLibraryItems.InitListView(lstOffsets)
                lstOffsets.SelectedItemData = m_objKey.m_lOffset
                rstLibraryItems.Close()
        End Select

        lstOffsets.EndUpdate()

    End Sub

    ''' <summary>
    ''' Clears only the preview. The key's stored image file name is unchanged.
    ''' </summary>
    Private Sub FsButton3_Click(sender As Object, e As EventArgs)
        PicImage.Image = Nothing
    End Sub

    ''' <summary>
    ''' Resets colours and fonts to the keyboard control's defaults on every selected key, then
    ''' refreshes the controls from m_objKey. Text, factor, factor price, offset and modifier on the
    ''' keys are not changed here.
    ''' </summary>
    Private Sub frmEditKey_OnDeletePressed(sender As Object, e As EventArgs) Handles Me.OnDeletePressed
        If m_arrKeys IsNot Nothing Then

            'reset all items in array list to default colours.
            For Each objKey As CustomControl.ButtonOptionsList.cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem In m_arrKeys
                objKey.m_ButtonColour = m_objKeybControl.ButtonColour
                objKey.m_szFontName = m_objKeybControl.DefaultFontName
                objKey.m_iFontSize = m_objKeybControl.DefaultFontSize
                objKey.m_bFontBold = m_objKeybControl.DefaultFontBold
                objKey.m_TextColor = m_objKeybControl.ButtonTextColour
            Next

            ' In the multi-key case m_objKey is not in m_arrKeys, so it needs its own reset for
            ' the controls below to show the defaults.
            m_objKey.m_ButtonColour = m_objKeybControl.ButtonColour
            m_objKey.m_szFontName = m_objKeybControl.DefaultFontName
            m_objKey.m_iFontSize = m_objKeybControl.DefaultFontSize
            m_objKey.m_bFontBold = m_objKeybControl.DefaultFontBold
            m_objKey.m_TextColor = m_objKeybControl.ButtonTextColour

            txtKeyText.Text = m_objKey.KeyText
            txtFactor.Text = m_objKey.m_iFactor
            txtFactorPrice.Text = m_objKey.m_dFactorPrice
            colButtonColour.Color = m_objKey.m_ButtonColour
            colTextColour.Color = m_objKey.m_TextColor
            Try
                PicImage.Image = m_objKey.ButtonImage
            Catch ex As Exception

            End Try

            comImagePosition.SelectedItemData = m_objKey.m_eImagePosition
            comModifier.SelectedItemData = m_objKey.m_iModifier
            ' Index 0 is the "<NO IMAGE>" entry. Its empty ItemData makes the preview path a
            ' folder, which File.Exists rejects, so the preview is cleared. The keys' image file
            ' name only changes if OK later writes this selection back.
            comImage.SelectedIndex = 0
            FontComboBox1.SelectedItem = m_objKey.m_szFontName
            comFontSize.SelectedItemData = m_objKey.m_iFontSize
            chkFontBold.Checked = m_objKey.m_bFontBold

        End If
    End Sub

    ''' <summary>
    ''' Copies the control values onto each selected key. Controls disabled by Load, where the keys'
    ''' values differed, are skipped, so each key keeps its own value for those options.
    ''' </summary>
    Private Sub frmEditKey_OnOKPressed(sender As Object, e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        If m_arrKeys IsNot Nothing Then
            For Each objKey As CustomControl.ButtonOptionsList.cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem In m_arrKeys

                If colButtonColour.Enabled = True Then
                    objKey.m_ButtonColour = colButtonColour.Color
                End If

                If colTextColour.Enabled = True Then
                    objKey.m_TextColor = colTextColour.Color
                End If

                If FontComboBox1.Enabled = True Then
                    ' The font combo holds the font name as its selected item, not as item data.
                    objKey.m_szFontName = CType(FontComboBox1.SelectedItem, String)
                End If

                If comFontSize.Enabled = True Then
                    ' The stored sizes are whole numbers from 8 to 72, converted to Single here.
                    objKey.m_iFontSize = CSng(comFontSize.SelectedItemData)
                End If

                If chkFontBold.Enabled = True Then
                    objKey.m_bFontBold = chkFontBold.Checked
                End If

                If comImage.Enabled = True Then
                    ' SetImageFileName gets the application path together with the bare name
                    ' chosen in comImage. An empty name comes from the "<NO IMAGE>" entry.
                    objKey.SetImageFileName(gblOptions.szAppPath, CType(comImage.SelectedItemData, String))
                End If

                If comModifier.Enabled = True Then
                    objKey.m_iModifier = comModifier.SelectedItemData
                End If

                If comImagePosition.Enabled = True Then
                    objKey.m_eImagePosition = comImagePosition.SelectedItemData
                End If

                If txtKeyText.Enabled = True Then
                    objKey.KeyText = txtKeyText.Text
                End If

                If txtFactor.Enabled = True Then
                    ' LongValue and DoubleValue take the numeric value from the text box. The
                    ' factor is stored into m_iFactor.
                    objKey.m_iFactor = txtFactor.LongValue
                End If

                If txtFactorPrice.Enabled = True Then
                    objKey.m_dFactorPrice = txtFactorPrice.DoubleValue
                End If

                If lstOffsets.Enabled = True Then
                    ' The offset is the item data of the selected row in the PLU list, which
                    ' PopulateItemList filled.
                    objKey.m_lOffset = lstOffsets.SelectedItemData
                End If

                If FlagsControl1.Enabled = True Then
                    objKey.OverridePLUPrice = FlagsControl1.FlagValue(1)
                End If

            Next
        End If

    End Sub

    Private Sub frmEditKey_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim comItem As CustomControl.ComboBoxExItem

        ' Each entry carries a Theme.ImagePosition value, so SelectedItemData maps directly to and
        ' from m_eImagePosition.
        comImagePosition.BeginUpdate()
        comImagePosition.AddCol(1, 200)
        comItem = New CustomControl.ComboBoxExItem
        comItem.SetItem(1, "Full Button")
        comItem.ItemData = CustomControl.Theme.ImagePosition.FullButton
        comImagePosition.Items.Add(comItem)

        comItem = New CustomControl.ComboBoxExItem
        comItem.SetItem(1, "Left Of Text")
        comItem.ItemData = CustomControl.Theme.ImagePosition.LeftOfText
        comImagePosition.Items.Add(comItem)

        comItem = New CustomControl.ComboBoxExItem
        comItem.SetItem(1, "Right Of Text")
        comItem.ItemData = CustomControl.Theme.ImagePosition.RightOfText
        comImagePosition.Items.Add(comItem)

        comItem = New CustomControl.ComboBoxExItem
        comItem.SetItem(1, "Centre No Sizing")
        comItem.ItemData = CustomControl.Theme.ImagePosition.CentreNoSizing
        comImagePosition.Items.Add(comItem)

        comItem = New CustomControl.ComboBoxExItem
        comItem.SetItem(1, "Top Of Text")
        comItem.ItemData = CustomControl.Theme.ImagePosition.TopOfText
        comImagePosition.Items.Add(comItem)

        comImagePosition.EndUpdate()

        lstOffsets.BeginUpdate()
        lstOffsets.AddCol(1, 1, 50, StringAlignment.Near)
        lstOffsets.AddCol(2, 1, 300, StringAlignment.Near)
        lstOffsets.LinePadding = 8
        lstOffsets.EndUpdate()

        Dim rstFontFamily As New EposDatabase.cFontFamily(gblOptions.szAppPath)
        rstFontFamily.InitCombo(FontComboBox1)

        ' Sixteen fixed sizes. A key whose FontSize is not in this list gets no matching entry
        ' when selected below.
        comFontSize.BeginUpdate()
        comFontSize.Items.Clear()
        comFontSize.AddCol(1, 100)
        comFontSize.Items.Add(New CustomControl.ComboBoxExItem("8", 8))
        comFontSize.Items.Add(New CustomControl.ComboBoxExItem("9", 9))
        comFontSize.Items.Add(New CustomControl.ComboBoxExItem("10", 10))
        comFontSize.Items.Add(New CustomControl.ComboBoxExItem("11", 11))
        comFontSize.Items.Add(New CustomControl.ComboBoxExItem("12", 12))
        comFontSize.Items.Add(New CustomControl.ComboBoxExItem("14", 14))
        comFontSize.Items.Add(New CustomControl.ComboBoxExItem("16", 16))
        comFontSize.Items.Add(New CustomControl.ComboBoxExItem("18", 18))
        comFontSize.Items.Add(New CustomControl.ComboBoxExItem("20", 20))
        comFontSize.Items.Add(New CustomControl.ComboBoxExItem("22", 22))
        comFontSize.Items.Add(New CustomControl.ComboBoxExItem("24", 24))
        comFontSize.Items.Add(New CustomControl.ComboBoxExItem("26", 26))
        comFontSize.Items.Add(New CustomControl.ComboBoxExItem("28", 28))
        comFontSize.Items.Add(New CustomControl.ComboBoxExItem("36", 36))
        comFontSize.Items.Add(New CustomControl.ComboBoxExItem("48", 48))
        comFontSize.Items.Add(New CustomControl.ComboBoxExItem("72", 72))
        comFontSize.EndUpdate()

        If m_arrKeys IsNot Nothing Then
            Dim objMultiSelect As New CustomControl.ButtonOptionsList.cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem
            Dim objKey As CustomControl.ButtonOptionsList.cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem

            ' The first key's values seed objMultiSelect as the baseline for the first comparison
            ' in the loop. This read fails if the list is empty.
            objKey = m_arrKeys.Item(0)
            objMultiSelect.m_lOffset = objKey.m_lOffset
            objMultiSelect.KeyText = objKey.KeyText
            objMultiSelect.m_ButtonColour = objKey.m_ButtonColour
            objMultiSelect.m_TextColor = objKey.m_TextColor
            objMultiSelect.SetImageFileName(gblOptions.szAppPath, objKey.m_szImageFileName)
            objMultiSelect.m_eImagePosition = objKey.m_eImagePosition
            objMultiSelect.m_szFontName = objKey.m_szFontName
            objMultiSelect.m_iFontSize = objKey.m_iFontSize
            objMultiSelect.m_bFontBold = objKey.m_bFontBold
            objMultiSelect.m_iFactor = objKey.m_iFactor
            objMultiSelect.m_iModifier = objKey.m_iModifier
            objMultiSelect.OverridePLUPrice = objKey.OverridePLUPrice
            objMultiSelect.m_dFactorPrice = objKey.m_dFactorPrice

            ' A single key is edited in place through m_objKey. Several keys get a fresh working
            ' item, and the offset box shows "{Multi}" instead of a value.
            If m_arrKeys.Count = 1 Then
                m_objKey = m_arrKeys(0)
            Else
                m_objKey = New CustomControl.ButtonOptionsList.cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem
                txtOffset.Text = "{Multi}"
            End If

            ' For each key, its value is copied into m_objKey and compared with the previous key's
            ' value held in objMultiSelect, which is then moved on. Any neighbouring mismatch
            ' disables the control, so a control stays enabled only if all keys agree. Example:
            ' factors 1, 1, 2 compare 1=1, 1=1, then 2<>1, and txtFactor is disabled.
            For Each objCompare As CustomControl.ButtonOptionsList.cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem In m_arrKeys
                ' In the single-key case this assigns each key's values to itself. The loop then
                ' only decides which controls stay enabled.
                m_objKey.KeyText = objCompare.KeyText

                If objCompare.KeyText <> objMultiSelect.KeyText Then
                    txtKeyText.Enabled = False
                End If
                objMultiSelect.KeyText = objCompare.KeyText

                m_objKey.m_iFactor = objCompare.m_iFactor
                If objCompare.m_iFactor <> objMultiSelect.m_iFactor Then
                    txtFactor.Enabled = False
                End If
                objMultiSelect.m_iFactor = objCompare.m_iFactor

                m_objKey.m_dFactorPrice = objCompare.m_dFactorPrice
                If objCompare.m_dFactorPrice <> objMultiSelect.m_dFactorPrice Then
                    txtFactorPrice.Enabled = False
                End If
                objMultiSelect.m_dFactorPrice = objCompare.m_dFactorPrice

                m_objKey.m_ButtonColour = objCompare.m_ButtonColour
                If objCompare.m_ButtonColour <> objMultiSelect.m_ButtonColour Then
                    colButtonColour.Enabled = False
                End If
                objMultiSelect.m_ButtonColour = objCompare.m_ButtonColour

                m_objKey.m_TextColor = objCompare.m_TextColor
                If objCompare.m_TextColor <> objMultiSelect.m_TextColor Then
                    colTextColour.Enabled = False
                End If
                objMultiSelect.m_TextColor = objCompare.m_TextColor

                m_objKey.SetImageFileName(gblOptions.szAppPath, objCompare.m_szImageFileName)
                If objCompare.m_szImageFileName <> objMultiSelect.m_szImageFileName Then
                    comImage.Enabled = False
                End If
                objMultiSelect.SetImageFileName(gblOptions.szAppPath, objCompare.m_szImageFileName)

                m_objKey.m_eImagePosition = objCompare.m_eImagePosition
                If objCompare.m_eImagePosition <> objMultiSelect.m_eImagePosition Then
                    comImagePosition.Enabled = False
                End If
                objMultiSelect.m_eImagePosition = objCompare.m_eImagePosition

                m_objKey.m_iModifier = objCompare.m_iModifier
                If objCompare.m_iModifier <> objMultiSelect.m_iModifier Then
                    comModifier.Enabled = False
                End If
                objMultiSelect.m_iModifier = objCompare.m_iModifier

                m_objKey.FontName = objCompare.FontName
                If objCompare.FontName <> objMultiSelect.FontName Then
                    FontComboBox1.Enabled = False
                End If
                objMultiSelect.FontName = objCompare.FontName

                m_objKey.FontSize = objCompare.FontSize
                If objCompare.FontSize <> objMultiSelect.FontSize Then
                    comFontSize.Enabled = False
                End If
                objMultiSelect.FontSize = objCompare.FontSize

                m_objKey.m_bFontBold = objCompare.m_bFontBold
                If objCompare.m_bFontBold <> objMultiSelect.m_bFontBold Then
                    chkFontBold.Enabled = False
                End If
                objMultiSelect.m_bFontBold = objCompare.m_bFontBold

                m_objKey.KeyOffset = objCompare.KeyOffset
                If objCompare.KeyOffset <> objMultiSelect.KeyOffset Then
                    lstOffsets.Enabled = False
                End If
                objMultiSelect.KeyOffset = objCompare.KeyOffset

                m_objKey.OverridePLUPrice = objCompare.OverridePLUPrice
                If objCompare.OverridePLUPrice <> objMultiSelect.OverridePLUPrice Then
                    FlagsControl1.Enabled = False
                End If
                objMultiSelect.OverridePLUPrice = objCompare.OverridePLUPrice
            Next

            If m_objKey IsNot Nothing Then
                ' This call must come after m_objKey is assigned, because it selects
                ' m_objKey.m_lOffset in the PLU list.
                PopulateItemList(CustomControl.ButtonOptionsList.enumKeyTypes.PLU)
                txtKeyText.Text = m_objKey.KeyText
                txtFactor.Text = m_objKey.m_iFactor
                txtFactorPrice.Text = m_objKey.m_dFactorPrice
                colButtonColour.Color = m_objKey.ButtonColour
                colTextColour.Color = m_objKey.TextColour
                FlagsControl1.SetFlagValue(1, m_objKey.OverridePLUPrice)
                ' Any error from reading ButtonImage is ignored and the preview keeps its previous
                ' image. comImage's change handler below may still replace it.
                Try
                    PicImage.Image = m_objKey.ButtonImage
                Catch ex As Exception

                End Try
                ' Where several keys differ, these controls show the last key's value but stay
                ' disabled, so OK does not write them.
                comImagePosition.SelectedItemData = m_objKey.ImagePosition
                comModifier.SelectedItemData = m_objKey.m_iModifier
                FontComboBox1.SelectedItem = m_objKey.FontName
                comFontSize.SelectedItemData = m_objKey.FontSize
                chkFontBold.Checked = m_objKey.m_bFontBold
                FontComboBox1.SampleString = m_objKey.KeyText
                ' If this changes the selection, comImage_SelectedIndexChanged reloads the preview
                ' from the image folder.
                comImage.SelectedItemData = m_objKey.ImageFileName
            End If
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the preview from the chosen file in the keyboard image folder. A missing file or
    ''' one that cannot be read clears the preview. Nothing selected leaves the preview as it is.
    ''' </summary>
    Private Sub comImage_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comImage.SelectedIndexChanged
        If comImage.SelectedItemData IsNot Nothing Then
            Dim szFile As String = gblOptions.szImageFolders & "Keyboard\" & EposDatabase.cUtilities.ObjectToString(comImage.SelectedItemData)
            If System.IO.File.Exists(szFile) Then
                Dim pFileStream As System.IO.FileStream
                pFileStream = EposDatabase.cUtilities.OpenFileStream(szFile)
                If pFileStream IsNot Nothing Then
                    Try
                        ' Image.FromStream needs its stream to stay open for the life of the
                        ' image. Copying into a new Bitmap lets the stream be closed straight
                        ' after.
                        Using pTemp As System.Drawing.Image = System.Drawing.Image.FromStream(pFileStream)
                            PicImage.Image = New System.Drawing.Bitmap(pTemp)
                        End Using
                    Catch ex As Exception
                        PicImage.Image = Nothing
                    End Try
                    ' The stream is closed whether the load succeeded or failed, because the Catch
                    ' does not leave the block.
                    EposDatabase.cUtilities.CloseFileStream(pFileStream)
                End If
            Else
                PicImage.Image = Nothing
            End If
        End If
    End Sub
End Class
