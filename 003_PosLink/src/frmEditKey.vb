' Dialog that edits one or several keyboard buttons at once. The constructor receives the buttons
' and fills the text-position and image lists. Load fills the remaining lists and merges the
' buttons' settings into m_objKey, and the OK and Delete handlers write back to every button in
' m_arrKeys. When the buttons passed in differ on a setting, that setting's control is disabled
' and OK leaves the setting untouched on each button. Choosing a key type rebuilds lstOffsets from
' the matching data class and selects the offset held in m_objKey, so m_objKey has to be set
' before a key type is chosen.
Imports CustomControl
Imports EposDatabase

Public Class frmEditKey
    Inherits PosLink.frmProgramBase

#Region "Member Variables"
    ''' <summary>
    ''' Buttons being edited. Load reads element 0, so the list needs at least one button, and OK
    ''' and Delete write to every entry.
    ''' </summary>
    Private m_arrKeys As ArrayList
    ''' <summary>
    ''' The button whose values the controls display. With one button selected this is that same
    ''' button object. With several it is a separate button left holding the last button's values
    ''' after Load.
    ''' </summary>
    Private m_objKey As KeyboardControl.cButton = Nothing
    ''' <summary>
    ''' Passed to cFunctions.InitListView when the HOTKEYS key type fills lstOffsets.
    ''' </summary>
    Private m_eScreenType As cFunctions.ScreenType
    ''' <summary>
    ''' Caller's key-type combo. Load copies its entries into comKeyType after an Unassigned entry.
    ''' </summary>
    Private m_comKeyTypes As ComboBoxEx
    ''' <summary>
    ''' Supplies the default colours and fonts used by Delete, and the current page passed when an
    ''' emulated key is set up on OK.
    ''' </summary>
    Private m_objKeybControl As KeyboardControl
    ''' <summary>
    ''' Used on OK to set up each button whose key type ends up as EMULATED.
    ''' </summary>
    Private m_RstKeyDet As New cKeyboardDet
    ''' <summary>
    ''' Keyboard type handed to InitEmulatedKey on OK.
    ''' </summary>
    Private m_eKeybType As cKeyboardHeadRec.eKeyBoardType
    Private m_lKeyboardOffset As Long
#End Region

#Region "Constructor"

    '------------------------------------------------------------------------------------
    ' Method: New()
    ' Type: Sub
    '
    ' Class constructor
    '------------------------------------------------------------------------------------
    Public Sub New(ByRef objKeybControl As KeyboardControl, _
                   ByRef comKeyTypes As ComboBoxEx, _
                   ByVal eScreen As cFunctions.ScreenType, _
                   ByVal arrKeys As ArrayList, _
                   ByVal eKeybType As cKeyboardHeadRec.eKeyBoardType, _
                   ByVal lKeyboardOffset As Long)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.m_bDoesNotBroadcast = True

        m_eKeybType = eKeybType

        ' Initialise controls/class
        m_eScreenType = eScreen
        m_comKeyTypes = comKeyTypes
        m_arrKeys = arrKeys

        m_objKeybControl = objKeybControl

        m_lKeyboardOffset = lKeyboardOffset

        ' Each text-position entry carries its Theme.TextAlignment value as item data, so OK can
        ' store CInt(SelectedItemData) directly on the button.
        Dim objItem As ComboBoxExItem
        comTextPosition.Items.Clear()
        comTextPosition.Items.Add(New ComboBoxExItem("Centre", Theme.TextAlignment.CENTRE))
        comTextPosition.Items.Add(New ComboBoxExItem("Left", Theme.TextAlignment.LEFT))
        comTextPosition.Items.Add(New ComboBoxExItem("Right", Theme.TextAlignment.RIGHT))

        'Add <NO IMAGE> to Image dropdown
        objItem = New ComboBoxExItem
        ' Added ahead of the folder's files, with empty item data, so the first entry means no
        ' image. Delete selects index 0 to pick it.
        objItem.SetItem(1, "<NO IMAGE>")
        objItem.ItemData = ""
        comImage.Items.Add(objItem)

        'Add images
        If System.IO.Directory.Exists(gblOptions.szImageFolders & "Keyboard") Then
            Dim xFiles() As String = cUtilities.GetFilesEx(gblOptions.szImageFolders & "Keyboard", "*.*")
            If xFiles IsNot Nothing Then
                For Each szFileName As String In xFiles
                    ' Only files that cFileItem.GetFileType accepts are listed. Item text and item
                    ' data are both the bare file name, which OK passes to SetImageFileName and
                    ' the preview handler joins back onto the folder.
                    If cFileItem.GetFileType(szFileName) Then
                        objItem = New ComboBoxExItem
                        objItem.SetItem(1, System.IO.Path.GetFileName(szFileName))
                        objItem.ItemData = System.IO.Path.GetFileName(szFileName)
                        comImage.Items.Add(objItem)
                    End If
                Next
            End If
        End If
    End Sub
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Returns the button the dialog displays. For a multi-selection it is the separate merged
    ''' button, not one of the edited buttons. It is Nothing until Load has run.
    ''' </summary>
    Public ReadOnly Property [Key]() As KeyboardControl.cButton
        Get
            Return m_objKey
        End Get
    End Property
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' The selected key type's item data is an enumKeyTypes value, so it is passed straight through
    ''' to rebuild the offset list.
    ''' </summary>
    Private Sub comKeyType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comKeyType.SelectedIndexChanged
        PopulateItemList(comKeyType.SelectedItemData)
    End Sub

    ''' <summary>
    ''' Fills lstOffsets with the records valid for the given key type and selects the entry
    ''' matching m_objKey.KeyOffset, so m_objKey must not be Nothing when this runs. A key type with
    ''' no Case below leaves lstOffsets as it was.
    ''' </summary>
    Private Sub PopulateItemList(ByVal eKeyType As KeyboardControl.cButton.enumKeyTypes)
        lstOffsets.BeginUpdate()

        ' Modifier and prompt-group pickers start hidden for every type and are shown again only
        ' in the PLU case. They keep their Enabled state, so OK still writes them when enabled.
        comModifier.Visible = False
        lblModifier.Visible = False
        comPromptGroup.Visible = False
        lblPromptGroup.Visible = False

        Select Case eKeyType
            ' PLU keys also get the modifier and prompt-group combos filled, each with a "Default"
            ' entry, so a PLU button can carry both values.
            Case KeyboardControl.cButton.enumKeyTypes.PLU
                Dim objPlu As New cPlu
                objPlu.InitListView(lstOffsets)
                lstOffsets.SelectedItemData = m_objKey.KeyOffset
                objPlu.Close()

                Dim objModifiers As New cModifiers
                objModifiers.InitCombo(comModifier, "Default")
                comModifier.Visible = True
                lblModifier.Visible = True

                Dim objPromptGroupsHead As New cPrompGroupsHead
                objPromptGroupsHead.InitCombo(comPromptGroup, "Default")
                comPromptGroup.Visible = True
                lblPromptGroup.Visible = True

            Case KeyboardControl.cButton.enumKeyTypes.FUNCTION_KEY
                Dim objFunction As New cFunctions
                objFunction.InitPageKeys(lstOffsets)
                lstOffsets.SelectedItemData = m_objKey.KeyOffset
                objFunction.Close()

            Case KeyboardControl.cButton.enumKeyTypes.HOTKEYS
                Dim objFunction As New cFunctions
                objFunction.InitListView(lstOffsets, m_eScreenType)
                lstOffsets.SelectedItemData = m_objKey.KeyOffset
                objFunction.Close()

            Case KeyboardControl.cButton.enumKeyTypes.KEYBOARD
                Dim objKeyboard As New cKeyboardHead
                ' KEYBOARD and EMULATED keys both choose from the table-key keyboards. The two
                ' cases are identical.
                objKeyboard.InitListView(cKeyboardHeadRec.eKeyBoardType.eTableKeys, lstOffsets)
                lstOffsets.SelectedItemData = m_objKey.KeyOffset
                objKeyboard.Close()

            Case KeyboardControl.cButton.enumKeyTypes.EMULATED
                Dim objKeyboard As New cKeyboardHead
                objKeyboard.InitListView(cKeyboardHeadRec.eKeyBoardType.eTableKeys, lstOffsets)
                lstOffsets.SelectedItemData = m_objKey.KeyOffset
                objKeyboard.Close()

            Case KeyboardControl.cButton.enumKeyTypes.KEYPAD_KEY
                Dim objKeyboard As New cKeyboardHead
                ' Keypad keys choose from the keypad keyboards instead of the table-key keyboards.
                objKeyboard.InitListView(cKeyboardHeadRec.eKeyBoardType.eKeypadKeys, lstOffsets)
                lstOffsets.SelectedItemData = m_objKey.KeyOffset
                objKeyboard.Close()

            Case KeyboardControl.cButton.enumKeyTypes.KEY_GROUP_KEY
                Dim objKeyboardGroups As New cKeyboardGroups
                objKeyboardGroups.InitListView(lstOffsets)
                lstOffsets.SelectedItemData = m_objKey.KeyOffset
                objKeyboardGroups.Close()

            Case KeyboardControl.cButton.enumKeyTypes.MEDIALOOK
                Dim objMedia As New cMedia
                objMedia.InitListView(lstOffsets)
                lstOffsets.SelectedItemData = m_objKey.KeyOffset
                objMedia.Close()

            Case KeyboardControl.cButton.enumKeyTypes.MODIFIER
                Dim objModifiers As New cModifiers
                objModifiers.InitListView(lstOffsets)
                lstOffsets.SelectedItemData = m_objKey.KeyOffset
                objModifiers.Close()

            Case KeyboardControl.cButton.enumKeyTypes.MACRO
                Dim objMacroHead As New cMacroHead
                objMacroHead.InitListView(lstOffsets)
                lstOffsets.SelectedItemData = m_objKey.KeyOffset
                objMacroHead.Close()

            Case KeyboardControl.cButton.enumKeyTypes.CLERK
                Dim objClerk As New cClerk
                objClerk.InitListView(lstOffsets)
                lstOffsets.SelectedItemData = m_objKey.KeyOffset
                objClerk.Close()

            Case KeyboardControl.cButton.enumKeyTypes.ADJUSTMENTS
                Dim objAdjustments As New cAdjustments
                objAdjustments.InitListView(lstOffsets)
                lstOffsets.SelectedItemData = m_objKey.KeyOffset
                objAdjustments.Close()

            Case KeyboardControl.cButton.enumKeyTypes.REPORTS
                Dim objBatchReports As New cBatchReportsHead
                objBatchReports.InitListView(lstOffsets)
                lstOffsets.SelectedItemData = m_objKey.KeyOffset
                objBatchReports.Close()

            Case KeyboardControl.cButton.enumKeyTypes.MANAGER_SETTINGS
                Dim objProgOptions As New cManagerProgOptions
                objProgOptions.InitListView(lstOffsets)
                lstOffsets.SelectedItemData = m_objKey.KeyOffset

            Case KeyboardControl.cButton.enumKeyTypes.MAIN_MENU_OPTIONS
                Dim objProgOptions As New cMainMenuProgOptions
                objProgOptions.InitListView(lstOffsets)
                lstOffsets.SelectedItemData = m_objKey.KeyOffset

            Case KeyboardControl.cButton.enumKeyTypes.PROGRAMMING_OPTIONS_FUNCTION_KEY
                Dim objProgOptions As New cKeyboardSetupBase
                objProgOptions.InitProgramOptions(lstOffsets)
                lstOffsets.SelectedItemData = m_objKey.KeyOffset

            Case KeyboardControl.cButton.enumKeyTypes.GET_DATA_PROGRAMMING_OPTIONS
                Dim objProgOptions As New cKeyboardSetupBase
                objProgOptions.InitGetDataProgramOptions(lstOffsets)
                lstOffsets.SelectedItemData = m_objKey.KeyOffset

            Case KeyboardControl.cButton.enumKeyTypes.SEND_DATA_PROGRAMMING_OPTIONS
                Dim objProgOptions As New cKeyboardSetupBase
                objProgOptions.InitSendDataProgramOptions(lstOffsets)
                lstOffsets.SelectedItemData = m_objKey.KeyOffset

            Case KeyboardControl.cButton.enumKeyTypes.CONDIMENTS
                Dim objFunction As New cFunctions
                objFunction.InitCondimentKeys(lstOffsets)
                lstOffsets.SelectedItemData = m_objKey.KeyOffset
                objFunction.Close()

            ' An unassigned key has no target record, so the list is emptied and nothing is
            ' selected.
            Case KeyboardControl.cButton.enumKeyTypes.UNASSIGNED
                lstOffsets.Items.Clear()

        End Select

        lstOffsets.EndUpdate()

    End Sub

    ''' <summary>
    ''' Clears only the preview picture. The image name stored on the buttons comes from comImage
    ''' when OK is pressed.
    ''' </summary>
    Private Sub FsButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PicImage.Image = Nothing
    End Sub

    ''' <summary>
    ''' Resets every edited button to the keyboard control's default colours and font, centred text,
    ''' and modifier and prompt group 0. It then reloads the controls from m_objKey so the form
    ''' shows the reset state.
    ''' </summary>
    Private Sub frmEditKey_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnDeletePressed
        For Each objKey As KeyboardControl.cButton In m_arrKeys
            objKey.ResetKey(False)
            objKey.ButtonColour = m_objKeybControl.DefaultButtonColor
            objKey.FontName = m_objKeybControl.DefaultFontName
            objKey.FontSize = m_objKeybControl.DefaultFontSize
            objKey.FontStyle = m_objKeybControl.DefaultFontStyle
            objKey.TextColour = m_objKeybControl.DefaultFontColor
            objKey.TextAlignment = Theme.TextAlignment.CENTRE
            objKey.Modifier = 0
            objKey.PromptGroup = 0
        Next
        ' With one button this is the same object as m_arrKeys(0) and simply repeats the reset.
        ' With several it resets the separate display button so the controls show defaults.
        m_objKey.ResetKey(False)
        m_objKey.ButtonColour = m_objKeybControl.DefaultButtonColor
        m_objKey.FontName = m_objKeybControl.DefaultFontName
        m_objKey.FontSize = m_objKeybControl.DefaultFontSize
        m_objKey.FontStyle = m_objKeybControl.DefaultFontStyle
        m_objKey.TextColour = m_objKeybControl.DefaultFontColor
        m_objKey.TextAlignment = Theme.TextAlignment.CENTRE
        m_objKey.Modifier = 0
        m_objKey.PromptGroup = 0

        txtKeyText.Text = m_objKey.KeyText
        colButtonColour.Color = m_objKey.ButtonColour
        colTextColour.Color = m_objKey.TextColour
        ' ButtonImage may throw for a missing or unreadable file. The preview is then left as it
        ' was rather than failing the reset.
        Try
            PicImage.Image = m_objKey.ButtonImage
        Catch ex As Exception
        End Try
        comImagePosition.SelectedItemData = m_objKey.ImagePosition
        comTextPosition.SelectedItemData = m_objKey.TextAlignment
        ' Selects the first image entry, the no-image entry the constructor adds before any files.
        comImage.SelectedIndex = 0
        FontComboBox1.SelectedItem = m_objKey.FontName
        comFontSize.SelectedItemData = m_objKey.FontSize
        comFontStyle.SelectedItemData = m_objKey.FontStyle
        ' If this changes the selection, comKeyType_SelectedIndexChanged rebuilds lstOffsets for
        ' the reset key type.
        comKeyType.SelectedItemData = m_objKey.KeyType
        comModifier.SelectedItemData = m_objKey.Modifier
        comPromptGroup.SelectedItemData = m_objKey.PromptGroup
    End Sub

    ''' <summary>
    ''' Writes the form's values back to every edited button, but only for controls that are
    ''' enabled. Load disables a control when the buttons disagree, so those differing values
    ''' survive untouched.
    ''' </summary>
    Private Sub frmEditKey_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles MyBase.OnOKPressed
        Dim szSecurityFlag As String = ""
        Dim szLevel As String
        For Each lstItem As ListViewItem In lstSecurity.Items
            If lstItem.Checked Then
                ' Each checked security level is padded to two digits and the results are
                ' concatenated in list order. For example, checked levels 3 and 12 give "0312". A
                ' tag already two or more characters long is used as it is.
                szLevel = CStr(lstItem.Tag)
                If (szLevel.Length < 2) Then
                    szLevel = szLevel.PadLeft(2, "0"c)
                End If
                szSecurityFlag = szSecurityFlag & szLevel
            End If
        Next lstItem

        For Each objKey As KeyboardControl.cButton In m_arrKeys
            If chkSecurityEnabled.Enabled Then objKey.SecurityEnabled = chkSecurityEnabled.Checked
            If chkUseItemsDescription.Enabled Then objKey.UseItemDescription = chkUseItemsDescription.Checked

            If lstSecurity.Enabled Then objKey.SecurityGroupsFlag = szSecurityFlag
            If colButtonColour.Enabled Then objKey.ButtonColour = colButtonColour.Color
            If colTextColour.Enabled Then objKey.TextColour = colTextColour.Color
            If FontComboBox1.Enabled Then objKey.FontName = CStr(FontComboBox1.SelectedItem)
            If comFontSize.Enabled Then objKey.FontSize = CSng(comFontSize.SelectedItemData)
            If comFontStyle.Enabled Then objKey.FontStyle = CInt(comFontStyle.SelectedItemData)

            If comImage.Enabled Then objKey.SetImageFileName(gblOptions.szAppPath, CStr(comImage.SelectedItemData))

            If comTextPosition.Enabled Then objKey.TextAlignment = CInt(comTextPosition.SelectedItemData)
            If comImagePosition.Enabled Then objKey.ImagePosition = CInt(comImagePosition.SelectedItemData)
            If txtKeyText.Enabled Then objKey.KeyText = txtKeyText.Text
            ' The key type is assigned before the offset, so the EMULATED test below sees the
            ' newly chosen type.
            If comKeyType.Enabled Then objKey.KeyType = CInt(comKeyType.SelectedItemData)
            If lstOffsets.Enabled Then objKey.KeyOffset = CLng(lstOffsets.SelectedItemData)
            If comModifier.Enabled Then objKey.Modifier = CInt(comModifier.SelectedItemData)
            If comPromptGroup.Enabled Then objKey.PromptGroup = CInt(comPromptGroup.SelectedItemData)

            ' Emulated buttons get extra setup through cKeyboardDet, using the button's column,
            ' row, the keyboard control's current page and the keyboard type given to the
            ' constructor.
            If objKey.KeyType = KeyboardControl.cButton.enumKeyTypes.EMULATED Then
                m_RstKeyDet.InitEmulatedKey(gblOptions.szAppPath, objKey, objKey.Col, objKey.Row, m_objKeybControl.CurrentPage, True, m_eKeybType)
            End If
        Next objKey
    End Sub

    ''' <summary>
    ''' Fills the remaining pickers and security list, then merges the settings of all edited
    ''' buttons into m_objKey. It disables every control whose setting is not shared by all of them,
    ''' then loads the controls from m_objKey.
    ''' </summary>
    Private Sub frmEditKey_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim objItem As ComboBoxExItem

        'Populate imagePosition dropdown
        comImagePosition.BeginUpdate()
        ' Each image-position entry carries its Theme.ImagePosition value as item data, which OK
        ' stores with CInt.
        comImagePosition.AddCol(1, 200)

        objItem = New ComboBoxExItem
        objItem.SetItem(1, "Full Button")
        objItem.ItemData = Theme.ImagePosition.FULL_BUTTON
        comImagePosition.Items.Add(objItem)

        objItem = New ComboBoxExItem
        objItem.SetItem(1, "Left Of Text")
        objItem.ItemData = Theme.ImagePosition.LEFT_OF_TEXT
        comImagePosition.Items.Add(objItem)

        objItem = New ComboBoxExItem
        objItem.SetItem(1, "Right Of Text")
        objItem.ItemData = Theme.ImagePosition.RIGHT_OF_TEXT
        comImagePosition.Items.Add(objItem)

        objItem = New ComboBoxExItem
        objItem.SetItem(1, "Centre No Sizing")
        objItem.ItemData = Theme.ImagePosition.CENTRE_NO_SIZING
        comImagePosition.Items.Add(objItem)

        objItem = New ComboBoxExItem
        objItem.SetItem(1, "Top Of Text")
        objItem.ItemData = Theme.ImagePosition.TOP_OF_TEXT
        comImagePosition.Items.Add(objItem)

        comImagePosition.EndUpdate()

        comKeyType.BeginUpdate()

        objItem = New ComboBoxExItem
        objItem.SetItem(1, "Unassigned")
        objItem.ItemData = KeyboardControl.cButton.enumKeyTypes.UNASSIGNED
        comKeyType.Items.Add(objItem)

        ' New items are built from the caller's entries, copying text and item data, so this combo
        ' holds its own list with Unassigned first.
        For Each objItem2 As ComboBoxExItem In m_comKeyTypes.Items
            objItem = New ComboBoxExItem
            objItem.SetItem(1, objItem2.Item(1))
            objItem.ItemData = objItem2.ItemData
            comKeyType.Items.Add(objItem)
        Next objItem2

        comKeyType.EndUpdate()

        lstOffsets.BeginUpdate()
        ' Two columns for the offset list. The data classes' InitListView calls fill them when a
        ' key type is chosen.
        lstOffsets.AddCol(1, 1, 50, StringAlignment.Near)
        lstOffsets.AddCol(2, 1, 300, StringAlignment.Near)
        lstOffsets.LinePadding = 8
        lstOffsets.EndUpdate()

        'Populate Clerk Security Levels
        lstSecurity.BeginUpdate()
        lstSecurity.View = View.Details
        lstSecurity.Columns.Add("LevelNo", 200, HorizontalAlignment.Left)
        Dim objSecurity As New cClerkSecurity
        ' Each clerk security record becomes a checkable row whose Tag holds its SecurityLevel. OK
        ' pads that tag into the flag string, and the security section below passes it to
        ' SecurityPermitted.
        If objSecurity.Find("", False) Then
            While Not objSecurity.EOF
                Dim objItem3 As New ListViewItem
                objItem3.Tag = objSecurity.Fields("SecurityLevel")
                objItem3.Text = CStr(objSecurity.Fields("Description"))
                lstSecurity.Items.Add(objItem3)
                objSecurity.MoveNext()
            End While
        End If
        objSecurity.Close()
        lstSecurity.EndUpdate()

        Dim objFontFamily As New cFontFamily(gblOptions.szAppPath)
        objFontFamily.InitCombo(FontComboBox1)
        comFontSize.BeginUpdate()
        comFontSize.Items.Clear()
        comFontSize.AddCol(1, 100)
        ' Fixed list of sizes. The item data is the numeric size, which OK converts with CSng.
        comFontSize.Items.Add(New ComboBoxExItem("8", 8))
        comFontSize.Items.Add(New ComboBoxExItem("9", 9))
        comFontSize.Items.Add(New ComboBoxExItem("10", 10))
        comFontSize.Items.Add(New ComboBoxExItem("11", 11))
        comFontSize.Items.Add(New ComboBoxExItem("12", 12))
        comFontSize.Items.Add(New ComboBoxExItem("14", 14))
        comFontSize.Items.Add(New ComboBoxExItem("16", 16))
        comFontSize.Items.Add(New ComboBoxExItem("18", 18))
        comFontSize.Items.Add(New ComboBoxExItem("20", 20))
        comFontSize.Items.Add(New ComboBoxExItem("22", 22))
        comFontSize.Items.Add(New ComboBoxExItem("24", 24))
        comFontSize.Items.Add(New ComboBoxExItem("26", 26))
        comFontSize.Items.Add(New ComboBoxExItem("28", 28))
        comFontSize.Items.Add(New ComboBoxExItem("36", 36))
        comFontSize.Items.Add(New ComboBoxExItem("48", 48))
        comFontSize.Items.Add(New ComboBoxExItem("72", 72))
        comFontSize.EndUpdate()

        comFontStyle.BeginUpdate()
        comFontStyle.Items.Clear()
        comFontStyle.AddCol(1, 200)
        ' Item data is the FontStyle value, stored on the button with CInt on OK.
        comFontStyle.Items.Add(New ComboBoxExItem("Regular", FontStyle.Regular))
        comFontStyle.Items.Add(New ComboBoxExItem("Bold", FontStyle.Bold))
        comFontStyle.EndUpdate()

        'Get a default key to set default values off of
        Dim objDefaultKey As New KeyboardControl.cButton(System.Drawing.Color.AliceBlue, 1, 1, 1, 1, KeyboardControl.cButton.eKeyBoardType.eMainKeys)
        Dim objForCheck As KeyboardControl.cButton = m_arrKeys(0)
        objDefaultKey.KeyOffset = objForCheck.KeyOffset
        objDefaultKey.ButtonGroup = objForCheck.ButtonGroup
        objDefaultKey.KeyType = objForCheck.KeyType
        objDefaultKey.KeyText = objForCheck.KeyText
        objDefaultKey.ButtonColour = objForCheck.ButtonColour
        objDefaultKey.TextColour = objForCheck.TextColour
        objDefaultKey.SetImageFileName(gblOptions.szAppPath, objForCheck.ImageFileName)
        objDefaultKey.ImagePosition = objForCheck.ImagePosition
        objDefaultKey.FontName = objForCheck.FontName
        objDefaultKey.FontSize = objForCheck.FontSize
        objDefaultKey.FontStyle = objForCheck.FontStyle
        objDefaultKey.UseItemDescription = objForCheck.UseItemDescription
        objDefaultKey.SecurityEnabled = objForCheck.SecurityEnabled
        objDefaultKey.SecurityGroupsFlag = objForCheck.SecurityGroupsFlag
        objDefaultKey.TextAlignment = objForCheck.TextAlignment
        objDefaultKey.Modifier = objForCheck.Modifier
        objDefaultKey.PromptGroup = objForCheck.PromptGroup

        ' A single button is edited in place, and txtOffset shows its column and row. Several
        ' buttons share a separate display button, and txtOffset shows {Multi}.
        If m_arrKeys.Count = 1 Then
            m_objKey = CType(m_arrKeys(0), KeyboardControl.cButton)
            txtOffset.Text = CStr(m_objKey.Col) & "," & CStr(m_objKey.Row)
        Else
            m_objKey = New KeyboardControl.cButton(System.Drawing.Color.AliceBlue, 1, 1, 1, 1, KeyboardControl.cButton.eKeyBoardType.eMainKeys)
            txtOffset.Text = "{Multi}"
        End If

        ' For each setting, m_objKey takes the current button's value and is compared with the
        ' previous button's value held in objDefaultKey. Any change disables the control. For
        ' texts "A","A","B", the third differs from the second, so txtKeyText is disabled and
        ' m_objKey ends with "B".
        For Each objKey As KeyboardControl.cButton In m_arrKeys
            m_objKey.KeyText = objKey.KeyText
            If objKey.KeyText <> objDefaultKey.KeyText Then txtKeyText.Enabled = False
            objDefaultKey.KeyText = objKey.KeyText

            m_objKey.ButtonColour = objKey.ButtonColour
            If objKey.ButtonColour <> objDefaultKey.ButtonColour Then colButtonColour.Enabled = False
            objDefaultKey.ButtonColour = objKey.ButtonColour

            m_objKey.TextColour = objKey.TextColour
            If objKey.TextColour <> objDefaultKey.TextColour Then colTextColour.Enabled = False
            objDefaultKey.TextColour = objKey.TextColour

            m_objKey.SetImageFileName(gblOptions.szAppPath, objKey.ImageFileName)
            If objKey.ImageFileName <> objDefaultKey.ImageFileName Then comImage.Enabled = False
            objDefaultKey.SetImageFileName(gblOptions.szAppPath, objKey.ImageFileName)

            m_objKey.ImagePosition = objKey.ImagePosition
            If objKey.ImagePosition <> objDefaultKey.ImagePosition Then comImagePosition.Enabled = False
            objDefaultKey.ImagePosition = objKey.ImagePosition

            m_objKey.FontName = objKey.FontName
            If objKey.FontName <> objDefaultKey.FontName Then FontComboBox1.Enabled = False
            objDefaultKey.FontName = objKey.FontName

            m_objKey.TextAlignment = objKey.TextAlignment
            If objKey.TextAlignment <> objDefaultKey.TextAlignment Then comTextPosition.Enabled = False
            objDefaultKey.TextAlignment = objKey.TextAlignment

            m_objKey.FontSize = objKey.FontSize
            If objKey.FontSize <> objDefaultKey.FontSize Then comFontSize.Enabled = False
            objDefaultKey.FontSize = objKey.FontSize

            m_objKey.FontStyle = objKey.FontStyle
            If objKey.FontStyle <> objDefaultKey.FontStyle Then comFontStyle.Enabled = False
            objDefaultKey.FontStyle = objKey.FontStyle

            m_objKey.KeyType = objKey.KeyType
            If objKey.KeyType <> objDefaultKey.KeyType Then comKeyType.Enabled = False
            objDefaultKey.KeyType = objKey.KeyType

            m_objKey.KeyOffset = objKey.KeyOffset
            If objKey.KeyOffset <> objDefaultKey.KeyOffset Then lstOffsets.Enabled = False
            objDefaultKey.KeyOffset = objKey.KeyOffset

            m_objKey.Modifier = objKey.Modifier
            If objKey.Modifier <> objDefaultKey.Modifier Then comModifier.Enabled = False
            objDefaultKey.Modifier = objKey.Modifier

            m_objKey.PromptGroup = objKey.PromptGroup
            If objKey.PromptGroup <> objDefaultKey.PromptGroup Then comPromptGroup.Enabled = False
            objDefaultKey.PromptGroup = objKey.PromptGroup

            ' ButtonGroup is carried across but has no control, so it is never compared and never
            ' written back on OK.
            m_objKey.ButtonGroup = objKey.ButtonGroup
            objDefaultKey.ButtonGroup = objKey.ButtonGroup

            m_objKey.UseItemDescription = objKey.UseItemDescription
            If objKey.UseItemDescription <> objDefaultKey.UseItemDescription Then chkUseItemsDescription.Enabled = False
            objDefaultKey.UseItemDescription = objKey.UseItemDescription

            m_objKey.SecurityEnabled = objKey.SecurityEnabled
            If objKey.SecurityEnabled <> objDefaultKey.SecurityEnabled Then chkSecurityEnabled.Enabled = False
            objDefaultKey.SecurityEnabled = objKey.SecurityEnabled

            m_objKey.SecurityGroupsFlag = objKey.SecurityGroupsFlag
            If objKey.SecurityGroupsFlag <> objDefaultKey.SecurityGroupsFlag Then lstSecurity.Enabled = False
            objDefaultKey.SecurityGroupsFlag = objKey.SecurityGroupsFlag
        Next objKey

        ' Loads the controls from the merged values. For a disabled control the value shown is the
        ' last button's.
        If m_objKey IsNot Nothing Then
            txtKeyText.Text = m_objKey.KeyText
            colButtonColour.Color = m_objKey.ButtonColour
            colTextColour.Color = m_objKey.TextColour
            Try
                PicImage.Image = m_objKey.ButtonImage
            Catch ex As Exception
            End Try
            comImagePosition.SelectedItemData = m_objKey.ImagePosition
            FontComboBox1.SelectedItem = m_objKey.FontName
            comFontSize.SelectedItemData = m_objKey.FontSize
            comFontStyle.SelectedItemData = m_objKey.FontStyle
            ' Selecting the key type can trigger comKeyType_SelectedIndexChanged, which needs
            ' m_objKey, already set above, to pick the matching offset.
            comKeyType.SelectedItemData = m_objKey.KeyType
            FontComboBox1.SampleString = m_objKey.KeyText
            ' Selecting the stored image name can trigger comImage_SelectedIndexChanged, which
            ' reloads the preview from the image folder.
            comImage.SelectedItemData = m_objKey.ImageFileName
            comTextPosition.SelectedItemData = m_objKey.TextAlignment
            comModifier.SelectedItemData = m_objKey.Modifier
            comPromptGroup.SelectedItemData = m_objKey.PromptGroup

            'Security
            If m_objKey.SecurityGroupsFlag.Length > 0 Then
                For Each objSecurityItem As ListViewItem In lstSecurity.Items
                    Dim iSecurityLevel As Long = CLng(objSecurityItem.Tag)
                    objSecurityItem.Checked = m_objKey.SecurityPermitted(iSecurityLevel)
                Next
            Else
                For Each objSecurityItem As ListViewItem In lstSecurity.Items
                    objSecurityItem.Checked = False
                Next
            End If
            chkSecurityEnabled.Checked = m_objKey.SecurityEnabled
            chkUseItemsDescription.Checked = m_objKey.UseItemDescription
        End If

    End Sub

    ''' <summary>
    ''' Loads a preview of the chosen file from the Keyboard image folder. When the file is missing
    ''' or cannot be decoded the preview is cleared.
    ''' </summary>
    Private Sub comImage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comImage.SelectedIndexChanged
        If comImage.SelectedItemData IsNot Nothing Then
            Dim szFullImageFileName As String = gblOptions.szImageFolders & "Keyboard" & "\" & cUtilities.ObjectToString((comImage.SelectedItemData))
            If System.IO.File.Exists(szFullImageFileName) Then
                Dim fs As System.IO.FileStream = cUtilities.OpenFileStream(szFullImageFileName)
                If fs IsNot Nothing Then
                    Try
                        ' The decoded image is copied into a new Bitmap so the original can be
                        ' disposed and the stream closed afterwards. GDI+ needs the source stream
                        ' to stay open for an image loaded from it.
                        Using imgLoaded As Image = Image.FromStream(fs)
                            PicImage.Image = New Bitmap(imgLoaded)
                        End Using
                    Catch ex As Exception
                        PicImage.Image = Nothing
                    End Try
                    cUtilities.CloseFileStream(fs)
                End If
            Else
                PicImage.Image = Nothing
            End If
        End If
    End Sub

#End Region

End Class
