' Lays out a list of keyboard records as buttons on the main keyboard control. Each record gets a
' page, row and column, and arrow keys are inserted wherever the list spills onto further pages.
' GenericAddKeys first measures every key's text to choose a one- or two-column width. It then
' walks the list in order, placing each record through m_objMainKeyboard.Init while a running
' page/row/column cursor advances. Two flags, set after a key is placed, carry the decision to
' insert arrow keys into the next iteration, before the following key is positioned. An empty list
' yields a single exit-mode key instead.
Imports CustomControl.modColorFunctions
Imports EposDatabase.modReportGlobals

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Fields"


#End Region


#Region "Properties"


#End Region


#Region "Methods"


#Region "Generic Keys"

    ''' <summary>
    ''' Every non-null record in arrKeys has its m_KeysRight, m_KeyRow, m_KeyCol and m_PageNo
    ''' overwritten, so the caller's own records end up holding the computed layout. lLevel is the
    ''' keyboard number for right arrows, the closing back arrow and the exit-mode key, while placed
    ''' keys keep their own m_KeyboardNo.
    ''' </summary>
    Private Sub GenericAddKeys(ByVal arrKeys As ArrayList, ByVal lLevel As Long)

        'arrKeys : Contains array list of buttons to add ot the keyboard
        'lLevel  : Level number of keyboard
    
        Dim lNewKey As Integer
        Dim objKeyDet As EposDatabase.cKeyboardDetRec
        Dim objKeyNext As EposDatabase.cKeyboardDetRec
        Dim lBtnRow As Integer
        Dim lBtnCol As Integer
        Dim lBtnPage As Integer

        ' An empty list skips all layout and goes to the exit-mode branch at the end.
        If arrKeys.Count > 0 Then

            ' The cursor is 1-based and is compared against the KeysAccross and KeysDown of the
            ' keyboard control. lNewKey counts list entries processed, Nothing entries included.
            lNewKey = 0
            lBtnRow = 1
            lBtnCol = 1
            lBtnPage = 1

            'check our font size 
            Dim oGraphic As Graphics

            ' The graphics object is only needed for measuring text. If creating it fails, the
            ' error goes to DoAssert and measuring carries on with Nothing.
            Try

                oGraphic = m_ObjBaseForm.CreateGraphics

            Catch ex As Exception

                DoAssert(ex)
                oGraphic = Nothing

            End Try

            ' Text is measured against one standard key cell in the default font, not against each
            ' key's own font settings.
            Dim rect As New Rectangle(0, 0, m_objMainKeyboard.KeyWidth, m_objMainKeyboard.KeyHeight)
            Dim ofont As Font = CustomControl.cFonts.GetFont(EposDatabase.cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle)
            'measure the buttons
            For Each objKeyDet In arrKeys
                If Not objKeyDet Is Nothing Then
                    ' The width is reset to one column on each call, so a width stored by an
                    ' earlier layout never carries over.
                    objKeyDet.m_KeysRight = 1 'default to 1
                    Dim strSize As MeasureStringExtend_Struct = GetSize(oGraphic, ofont, objKeyDet.KeyText, rect.Width, rect.Height, False)

                    If Not strSize.arrLines Is Nothing Then

                        ' Text that wraps onto more than one line in a single cell gets two
                        ' columns, occupying c and c+1. No key is made wider than two.
                        If strSize.arrLines.Length > 1 Then

                            objKeyDet.m_KeysRight = 2

                        End If

                    End If

                End If
            Next

            ' The font and graphics object are used only in this measuring pass, so they are
            ' released before placement starts.
            If Not ofont Is Nothing Then

                ofont.Dispose()
                ofont = Nothing

            End If

            If Not oGraphic Is Nothing Then

                oGraphic.Dispose()
                oGraphic = Nothing

            End If

            Dim bAddLeftArrow As Boolean = False 'Does an arrow need added??
            Dim bAddRightArrow As Boolean = False 'Does a rght arrow need added??
            Dim objNewKey As EposDatabase.cKeyboardDetRec

            ' The loop is indexed so the following record can be inspected, because its width
            ' decides both row wrapping and whether arrows are needed.
            For lIndex As Integer = 0 To arrKeys.Count - 1
                objKeyDet = arrKeys(lIndex)

                ' The last entry has no follower, which disables every look-ahead check below for
                ' it.
                If lIndex <> arrKeys.Count - 1 Then

                    objKeyNext = arrKeys(lIndex + 1)

                Else

                    objKeyNext = Nothing

                End If

                lNewKey = lNewKey + 1

                ' A Nothing entry places nothing and leaves the cursor unchanged, but still counts
                ' toward lNewKey.
                If Not objKeyDet Is Nothing Then
                    Dim bBtnAdded As Boolean = False
                    '++++++++++++++++++++++++++++++++++++
                    'Add the pagination arrow if needed
                    '++++++++++++++++++++++++++++++++++++
                    If bAddLeftArrow = True Then

                        ' The flags were set while placing the previous key, and that iteration's
                        ' row/page wrap has already run. The arrow therefore lands in the cursor's
                        ' current slot, at the end of the last row of the current page.
                        objNewKey = New EposDatabase.cKeyboardDetRec
                        objNewKey.m_KeyRow = lBtnRow
                        objNewKey.m_KeyCol = lBtnCol
                        objNewKey.m_KeysDown = 1
                        objNewKey.m_KeysRight = 1
                        objNewKey.m_PageNo = lBtnPage
                        objNewKey.m_KeyType = 15 'pagination button type
                        objNewKey.m_KeyColour = objKeyDet.m_KeyColour
                        objNewKey.m_TextColour = objKeyDet.m_TextColour
                        objNewKey.KeyText = String.Empty
                        objNewKey.m_szImageFileName = "LeftArrow.bmp"
                        objNewKey.m_BtnImagePos = CustomControl.Theme.ImagePosition.CentreMiddle
                        ' Both arrow kinds use key type 15 and differ only in offset (2 here, 1
                        ' for the right arrow) and image. This left arrow takes its keyboard
                        ' number and colours from the key about to be placed.
                        objNewKey.m_KeyOffset = 2
                        objNewKey.m_KeyboardNo = objKeyDet.m_KeyboardNo

                        'Add it to the keyboard
                        m_objMainKeyboard.Init(gblOptions.szAppPath, objNewKey.m_KeyboardNo, objNewKey.m_PageNo, objNewKey.m_KeyCol, _
                                               objNewKey.m_KeyRow, objNewKey.m_TextColour, objNewKey.m_KeyColour, objNewKey.m_KeyType, _
                                               objNewKey.KeyText, objNewKey.m_KeyOffset, objNewKey.m_KeysRight, objNewKey.m_KeysDown,
                                               objNewKey.m_SecurityEnabled, objNewKey.m_SecurityGroups, objNewKey.m_BtnImagePos, _
                                               objNewKey.m_szImageFileName, objNewKey.m_FontFamily, objNewKey.m_FontSize,
                                               objNewKey.m_FontStyle, objNewKey.m_UseItemDescription, objNewKey.CountDownGroup, objNewKey.ItemData, 0, String.Empty, objNewKey.m_eTextAlignment, objNewKey.m_iModifier, objNewKey.m_iPromptGroup)


                        'set it to false so it is only added once!!
                        bAddLeftArrow = False

                        bBtnAdded = True
                        lBtnCol = lBtnCol + 1
                    End If

                    '++++++++++++++++++++++++++++++++++++++++++
                    'Do we need to add a right pagination key 
                    '++++++++++++++++++++++++++++++++++++++++++
                    If bAddRightArrow = True Then

                        ' When both flags are set, the left arrow has already taken column c, so
                        ' this right arrow takes c+1 on the same row and page. Its keyboard number
                        ' comes from lLevel rather than from the key.
                        objNewKey = New EposDatabase.cKeyboardDetRec
                        objNewKey.m_KeyRow = lBtnRow
                        objNewKey.m_KeyCol = lBtnCol
                        objNewKey.m_KeysDown = 1
                        objNewKey.m_KeysRight = 1
                        objNewKey.m_PageNo = lBtnPage
                        objNewKey.m_KeyOffset = 1
                        objNewKey.m_KeyboardNo = lLevel
                        objNewKey.m_KeyColour = objKeyDet.m_KeyColour
                        objNewKey.m_TextColour = objKeyDet.m_TextColour
                        objNewKey.m_KeyType = 15
                        objNewKey.KeyText = String.Empty
                        objNewKey.m_szImageFileName = "RightArrow.bmp"
                        objNewKey.m_BtnImagePos = CustomControl.Theme.ImagePosition.CentreMiddle

                        'Add it to the keyboard
                        m_objMainKeyboard.Init(gblOptions.szAppPath, objNewKey.m_KeyboardNo, objNewKey.m_PageNo, objNewKey.m_KeyCol, _
                                               objNewKey.m_KeyRow, objNewKey.m_TextColour, objNewKey.m_KeyColour, objNewKey.m_KeyType, _
                                               objNewKey.KeyText, objNewKey.m_KeyOffset, objNewKey.m_KeysRight, objNewKey.m_KeysDown,
                                                objNewKey.m_SecurityEnabled, objNewKey.m_SecurityGroups, objNewKey.m_BtnImagePos, _
                                                objNewKey.m_szImageFileName, objNewKey.m_FontFamily, objNewKey.m_FontSize,
                                                objNewKey.m_FontStyle, objNewKey.m_UseItemDescription, objNewKey.CountDownGroup, objNewKey.ItemData, 0, String.Empty, objNewKey.m_eTextAlignment, objNewKey.m_iModifier, objNewKey.m_iPromptGroup)


                        'set it to false so it is only added once!!
                        bAddRightArrow = False
                        bBtnAdded = True
                        lBtnCol = lBtnCol + 1
                    End If

                    '+++++++++++++++++++++++++++
                    'Add a new row if required
                    '+++++++++++++++++++++++++++
                    If bBtnAdded = True Then

                        ' Placing any arrow means the current page is full, so the key that
                        ' triggered it starts a fresh page at row 1, column 1.
                        lBtnCol = 1
                        lBtnRow = 1
                        lBtnPage = lBtnPage + 1

                    End If

                    ' The computed position is written back into the record before it is passed to
                    ' Init.
                    objKeyDet.m_KeyRow = lBtnRow
                    objKeyDet.m_KeyCol = lBtnCol
                    objKeyDet.m_PageNo = lBtnPage

                    ' Init returns the created button. If it returns Nothing, none of the steps
                    ' below run and lBtnCol is not advanced.
                    Dim objBtn As CustomControl.KeyboardControl.cButton = m_objMainKeyboard.Init(gblOptions.szAppPath, objKeyDet.m_KeyboardNo, objKeyDet.m_PageNo, objKeyDet.m_KeyCol, _
                                           objKeyDet.m_KeyRow, objKeyDet.m_TextColour, objKeyDet.m_KeyColour, objKeyDet.m_KeyType, _
                                           objKeyDet.KeyText, objKeyDet.m_KeyOffset, objKeyDet.m_KeysRight, objKeyDet.m_KeysDown,
                                          objKeyDet.m_SecurityEnabled, objKeyDet.m_SecurityGroups, objKeyDet.m_BtnImagePos, _
                                          objKeyDet.m_szImageFileName, objKeyDet.m_FontFamily, objKeyDet.m_FontSize,
                                          objKeyDet.m_FontStyle, objKeyDet.m_UseItemDescription, objKeyDet.CountDownGroup, objKeyDet.ItemData, 0, String.Empty, objKeyDet.m_eTextAlignment, objKeyDet.m_iModifier, objKeyDet.m_iPromptGroup)
                    'Add the database ID to the button so it can be idenfitied as to which button it is
                    If Not objBtn Is Nothing Then

                        ' Only real keys get the database ID and user ID; arrow keys added above
                        ' have neither.
                        objBtn.DatabaseID = objKeyDet.m_ID
                        ' Translation is applied to the created button's text, so the record's own
                        ' KeyText stays untranslated.
                        objBtn.KeyText = EposDatabase.cUsrTxt.ProgTxt(objBtn.KeyText) 'needs the translated user text
                        objBtn.UserID = objKeyDet.UserID
                        '+++++++++++++++++++++++++++++++++++++
                        'Check if we need to add pagination
                        '+++++++++++++++++++++++++++++++++++++
                        If lBtnRow = m_objMainKeyboard.KeysDown AndAlso Not objKeyNext Is Nothing Then

                            ' lNextColumn is the last column the next key would occupy if it
                            ' followed directly, because the current key covers lBtnCol to
                            ' lBtnCol+KeysRight-1. For example, with KeysAccross 5, a width-1 key
                            ' at column 4 followed by a width-1 key gives 4+0+1 = 5.
                            Dim lNextColumn As Integer = lBtnCol + (objBtn.KeysRight - 1) + objKeyNext.m_KeysRight

                            'If we are adding another button are we going to run out of room
                            If lNextColumn + 2 > m_objMainKeyboard.KeysAccross AndAlso lBtnPage > 1 Then

                                '+1 to fit the right arrow in we need to add another row!!
                                bAddRightArrow = True

                                ' From page 2 onward, the last row keeps two slots free for back
                                ' and forward arrows. A width-1 key at column 3 followed by a
                                ' width-1 key gives lNextColumn 4, and 4+2 = 6 > 5 sets both
                                ' flags, so the arrows fill columns 4 and 5.
                                bAddLeftArrow = True

                            End If

                            If lNextColumn + 1 > m_objMainKeyboard.KeysAccross Then

                                ' On any page, one slot is reserved for the forward arrow. In the
                                ' column-4 example, 5+1 > 5 sets this flag, the arrow fills column
                                ' 5, and the next key moves to the next page. On page 1 this is
                                ' the only arrow that can be requested.
                                bAddRightArrow = True
                            End If

                        End If
                        ' The cursor moves past the full width of the button as created, which is
                        ' one or two columns.
                        lBtnCol = lBtnCol + objBtn.KeysRight

                    End If

                End If

                '++++++++++++++++++++++++++++++++++++++++++++++
                'Don;t add a new row if we have no keys
                '++++++++++++++++++++++++++++++++++++++++++++++
                If lNewKey <> arrKeys.Count Then
                    '++++++++++++++++++++++++++++++++++++++++++
                    'Add a new row if we go over the column limit
                    '++++++++++++++++++++++++++++++++++++++++++
                    If lBtnCol > m_objMainKeyboard.KeysAccross OrElse (lBtnRow < m_objMainKeyboard.KeysDown AndAlso Not objKeyNext Is Nothing AndAlso lBtnCol + objKeyNext.m_KeysRight - 1 > m_objMainKeyboard.KeysAccross) Then

                        ' This wrap is skipped for the final entry, which leaves the cursor just
                        ' after the last key for the closing back arrow. Above the last row, a row
                        ' also wraps when the next key won't fit. With the cursor at column 5 of 5
                        ' and a next key of width 2, 5+2-1 = 6 > 5, so column 5 is left empty. On
                        ' the last row, the arrow flags handle overflow instead.
                        lBtnRow = lBtnRow + 1

                        lBtnCol = 1

                    End If

                    '+++++++++++++++++++++++++++++++++++++++++++++++++++++
                    'Add a new page if we go over the row down limit
                    '+++++++++++++++++++++++++++++++++++++++++++++++++++++
                    If lBtnRow > m_objMainKeyboard.KeysDown Then

                        ' Overflowing the last row starts a new page from its top-left slot.
                        lBtnCol = 1
                        lBtnRow = 1
                        lBtnPage = lBtnPage + 1

                    End If

                End If
            Next


            '++++++++++++++++++++++++++++++++++++++++++++++++++++
            '   Do we need to add a page turn to go back to the original keyboard
            '+++++++++++++++++++++++++++++++++++++++++++++++++++
            If lBtnPage > 1 Then

                ' Any layout spanning more than one page ends with a back arrow in the next free
                ' slot. It only needs wrapping when the last key filled the final column, e.g. a
                ' key at column 5 of 5 leaves lBtnCol at 6.
                If lBtnCol > m_objMainKeyboard.KeysAccross Then

                    lBtnCol = 1
                    lBtnRow = lBtnRow + 1

                    If lBtnRow > m_objMainKeyboard.KeysDown Then

                        lBtnRow = 1
                        lBtnPage = lBtnPage + 1

                    End If

                End If

                objNewKey = New EposDatabase.cKeyboardDetRec
                objNewKey.m_KeyRow = lBtnRow
                objNewKey.m_KeyCol = lBtnCol
                objNewKey.m_KeysDown = 1
                objNewKey.m_KeysRight = 1
                objNewKey.m_PageNo = lBtnPage
                objNewKey.m_KeyType = 15 'pagination button type
                ' There is no neighbouring key to copy colours from, so the global button colours
                ' are used.
                objNewKey.m_KeyColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonColour.ToArgb
                objNewKey.m_TextColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour.ToArgb
                objNewKey.KeyText = String.Empty
                objNewKey.m_szImageFileName = "LeftArrow.bmp"
                objNewKey.m_BtnImagePos = CustomControl.Theme.ImagePosition.CentreMiddle
                ' Offset 2 and the left-arrow image match the left arrows inserted during
                ' placement.
                objNewKey.m_KeyOffset = 2
                objNewKey.m_KeyboardNo = lLevel

                'Add it to the keyboard
                m_objMainKeyboard.Init(gblOptions.szAppPath, objNewKey.m_KeyboardNo, objNewKey.m_PageNo, objNewKey.m_KeyCol, _
                                       objNewKey.m_KeyRow, objNewKey.m_TextColour, objNewKey.m_KeyColour, objNewKey.m_KeyType, _
                                       objNewKey.KeyText, objNewKey.m_KeyOffset, objNewKey.m_KeysRight, objNewKey.m_KeysDown,
                                        objNewKey.m_SecurityEnabled, objNewKey.m_SecurityGroups, objNewKey.m_BtnImagePos, _
                                        objNewKey.m_szImageFileName, objNewKey.m_FontFamily, objNewKey.m_FontSize,
                                        objNewKey.m_FontStyle, objNewKey.m_UseItemDescription, objNewKey.CountDownGroup, objNewKey.ItemData, 0, String.Empty, objNewKey.m_eTextAlignment, objNewKey.m_iModifier, objNewKey.m_iPromptGroup)

            End If

        Else
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            'If no keys have been defined then add a single exit mode button
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            Dim objKey As New EposDatabase.cKeyboardDetRec
            ' With no measured record to copy from, every setting of the single key is given
            ' explicitly, including a font taken from the global defaults.
            objKey.m_KeyColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonColour.ToArgb
            objKey.m_TextColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour.ToArgb
            objKey.m_KeysDown = 1
            objKey.m_KeysRight = 1
            objKey.m_PageNo = 1
            objKey.m_KeyCol = 1
            objKey.m_KeyRow = 1
            objKey.m_FontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
            objKey.m_FontFamily = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
            objKey.m_FontSize = GetDefaultFontSize()
            objKey.m_KeyType = 13 'exit mode
            objKey.m_KeyOffset = 13
            objKey.m_KeyboardNo = lLevel
            objKey.KeyText = EposDatabase.cUsrTxt.Txt("Exit Mode")

            ' Unlike the other Init calls, text alignment is passed as the literal 0 here rather
            ' than taken from the record.
            m_objMainKeyboard.Init(gblOptions.szAppPath, objKey.m_KeyboardNo, objKey.m_PageNo, objKey.m_KeyCol, _
                                       objKey.m_KeyRow, objKey.m_TextColour, objKey.m_KeyColour, objKey.m_KeyType, _
                                       objKey.KeyText, objKey.m_KeyOffset, objKey.m_KeysRight, objKey.m_KeysDown, _
                                       objKey.m_SecurityEnabled, objKey.m_SecurityGroups, objKey.m_BtnImagePos, _
                                       objKey.m_szImageFileName, objKey.m_FontFamily, objKey.m_FontSize, _
                                       objKey.m_FontStyle, objKey.m_UseItemDescription, objKey.CountDownGroup, objKey.ItemData, 0, String.Empty, 0, objKey.m_iModifier, objKey.m_iPromptGroup)


        End If

    End Sub
#End Region

#End Region

End Class
