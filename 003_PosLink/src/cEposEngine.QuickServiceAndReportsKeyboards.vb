' Builds the on-screen button layouts for the quick-service and reports keyboards from cached
' keyboard detail records, and records joined and split tables in TablePlanDet before passing them
' to the reservation interface. Both keyboard builders work in the same order: clear the control's
' keys and pages, choose a theme, load the paged cache, add each key through the control's Init,
' and call DrawKeyboard last so it draws the finished set. On small devices the stored key
' positions are ignored, and keys are packed one cell each in sorted cache-key order, wrapping by
' the control's KeysAccross and KeysDown. Larger devices use each record's own page, column, row
' and span. AddNextPageKey and AddExitKey share one wrapping cursor through ByRef row, column and
' page arguments, so a caller can chain them.
Imports PayCards.cPayCards

Imports EposDatabase
Imports EposDatabase.cItems
Imports EposDatabase.cOrderTypes
Imports CustomControl.KeyboardControl.cButton
Imports EposDatabase.cUser
Imports EposComms.cDriverReply

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Key Borders"

    ''' <summary>
    ''' Fills m_ObjQuickServiceKeyboard and returns True only when Init accepted at least one
    ''' configured key. When Init accepted none, a lone Exit Mode key is still added so the screen
    ''' has a way out, but the function returns False.
    ''' </summary>
    Private Function InitQuickServiceKeyboard() As Boolean
        Dim lTotalKeys As Long = 0
        Dim rstHead As EposDatabase.cKeyboardHeadRec
        Dim rstLevelHead As EposDatabase.cKeyboardHeadRec = Nothing
        Dim rstDet As EposDatabase.cKeyboardDetRec
        Dim rstQsKeyboard As New EposDatabase.cQuickServiceKeyboardDet
        Dim objKey As CustomControl.KeyboardControl.cButton
        Dim objPagedCachedDet As EposDatabase.cKeyboardDetCache
        Dim lRowNo As Integer
        Dim eKeyBoardType As CustomControl.KeyboardControl.cButton.eKeyBoardType

        ' Keys and pages are both cleared first, so a rebuild never keeps keys or a page count
        ' from the previous layout.
        m_ObjQuickServiceKeyboard.ClearAllKeys()
        m_ObjQuickServiceKeyboard.ClearAllPages()
        m_ObjQuickServiceKeyboard.QuickService = True

        ' The ECR-level button theme wins outright. Otherwise the head record of the quick-service
        ' top keyboard supplies the theme, background image and scaling, and when there is no head
        ' record the global default theme is used.
        If gblOptions.cThisECR.GetFlag2(EposDatabase.cECRRec.eFlags2.UseECRButtonTheme) = True Then
            'Use the ECR button theme
            m_ObjQuickServiceKeyboard.KeyboardTheme = gblOptions.cThisECR.ThisEcrButtonTheme
        Else
            rstHead = m_rstMainKeyboardHead.FindCache(4, gblOptions.cThisECR.QuickServiceTopKeyboard)
            If rstHead IsNot Nothing Then
                m_ObjQuickServiceKeyboard.KeyboardTheme = rstHead.m_Theme
                ' The background image is set only when a name is stored. Its path is the
                ' configured image folder plus the Keyboard subfolder and the stored file name.
                If rstHead.BackGroundImage.Length > 0 Then m_ObjQuickServiceKeyboard.BackgroundImageFile = gblOptions.szImageFolders + "Keyboard\" + rstHead.BackGroundImage
                m_ObjQuickServiceKeyboard.ImageScaleFormat = rstHead.m_eImageScale
            Else
                m_ObjQuickServiceKeyboard.KeyboardTheme = EposDatabase.cGlobalOptions.GetOption.DefaultTheme
            End If
        End If

        Dim lKeyboardLevel As Long = 0

        If m_ObjQuickServiceKeyboard IsNot Nothing Then
            lKeyboardLevel = m_ObjQuickServiceKeyboard.KeyboardLevel
        End If

        ' A level above zero looks up its own head record so that its description becomes the
        ' title. With level 0, or with no matching head, the title falls back to the translated
        ' Quick Service text.
        If lKeyboardLevel > 0 Then
            rstLevelHead = m_rstMainKeyboardHead.FindCache(4, lKeyboardLevel)
        End If

        If rstLevelHead IsNot Nothing Then
            m_ObjQuickServiceKeyboard.Title = cUsrTxt.ProgTxt(rstLevelHead.Description)
        Else
            m_ObjQuickServiceKeyboard.Title = cUsrTxt.Txt("Quick Service")
        End If

        eKeyBoardType = CustomControl.KeyboardControl.cButton.eKeyBoardType.Quickservice

        ' If FindCache returns Nothing, both layout branches are skipped, lTotalKeys stays 0 and
        ' the fallback Exit Mode key below is used instead.
        objPagedCachedDet = rstQsKeyboard.FindCache(gblOptions.cThisECR.QuickServiceTopKeyboard)  'Initializes the caching

        If objPagedCachedDet IsNot Nothing Then
            'Use the new caching
            If m_eDeviceMode = mainModule.enumDeviceMode.eSmallDevice Then
                Dim objPageNums As ArrayList
                Dim lColNo As Integer
                Dim lPage As Integer
                Dim lKeysAcross As Integer
                Dim strPage As String

                ' Sorting a copy of the page collection's keys fixes the order in which keys are
                ' packed. On small devices the layout depends only on that order, not on the
                ' stored page, column or row of each record.
                objPageNums = New ArrayList(objPagedCachedDet.m_CollPages.Keys)
                objPageNums.Sort()

                lColNo = 1  ' the first column is the only column that matters
                lRowNo = 1
                lPage = 1
                lKeysAcross = 1

                For Each strPage In objPageNums
                    rstDet = objPagedCachedDet.m_CollPages.Item(strPage)

                    ' Records that HandHeldIncludeKey rejects are skipped entirely and do not move
                    ' the cursor.
                    If rstDet.HandHeldIncludeKey(False, False) Then
                        ' Every key is given a 1 by 1 span, so the packing arithmetic below always
                        ' advances by exactly one cell per key.
                        objKey = m_ObjQuickServiceKeyboard.Init(gblOptions.szAppPath, rstDet.m_KeyboardNo, lPage, lColNo, lRowNo, rstDet.m_TextColour, rstDet.m_KeyColour, rstDet.m_KeyType, rstDet.KeyText, rstDet.m_KeyOffset, 1, 1, _
                                                                        rstDet.m_SecurityEnabled, rstDet.m_SecurityGroups, rstDet.m_BtnImagePos, rstDet.m_szImageFileName, _
                                                                        rstDet.m_FontFamily, rstDet.m_FontSize, rstDet.m_FontStyle, rstDet.m_UseItemDescription, rstDet.CountDownGroup, String.Empty, eKeyBoardType, String.Empty, rstDet.m_eTextAlignment, rstDet.m_iModifier, rstDet.m_iPromptGroup)

                        If objKey IsNot Nothing Then
                            ' Key text is passed through ProgTxt after Init, so the translated
                            ' text is what the button shows.
                            objKey.KeyText = cUsrTxt.ProgTxt(objKey.KeyText)
                            lTotalKeys += 1
                            ' Only keys that Init accepted move the cursor, so a rejected key
                            ' leaves no gap. For example, with KeysAccross 5 and KeysDown 5, the
                            ' key at column 5 of row 1 pushes the cursor to row 2, column 1. The
                            ' 25th key pushes it to row 6, which rolls over to page 2, row 1,
                            ' column 1.
                            lColNo = lColNo + 1
                            If lColNo > m_ObjQuickServiceKeyboard.KeysAccross Then
                                lRowNo = lRowNo + 1
                                lColNo = 1
                            End If
                            If lRowNo > m_ObjQuickServiceKeyboard.KeysDown Then
                                lColNo = 1
                                lRowNo = 1
                                lPage = lPage + 1
                                lKeysAcross = 0
                            End If
                            lKeysAcross = lKeysAcross + 1
                        End If
                    End If
                Next

                ' Page scroll keys are shown only when the packing spilled onto a second page.
                If m_ObjQuickServiceKeyboard.Pages > 1 Then
                    m_ObjQuickServiceKeyboard.ShowPageScrollKeys = CustomControl.KeyboardControl.ePageScrollPos.FunctionKeys
                Else
                    m_ObjQuickServiceKeyboard.ShowPageScrollKeys = CustomControl.KeyboardControl.ePageScrollPos.NoKeys
                End If
            Else
                ' Larger devices place each key at its stored page, column and row with its stored
                ' spans, so the order of the collection does not change the layout.
                For Each kvp As KeyValuePair(Of String, EposDatabase.cKeyboardDetRec) In objPagedCachedDet.m_CollPages
                    rstDet = kvp.Value
                    objKey = m_ObjQuickServiceKeyboard.Init(gblOptions.szAppPath, rstDet.m_KeyboardNo, rstDet.m_PageNo, rstDet.m_KeyCol, rstDet.m_KeyRow, rstDet.m_TextColour, rstDet.m_KeyColour, rstDet.m_KeyType, rstDet.KeyText, rstDet.m_KeyOffset, rstDet.m_KeysRight, rstDet.m_KeysDown, _
                                                                rstDet.m_SecurityEnabled, rstDet.m_SecurityGroups, rstDet.m_BtnImagePos, rstDet.m_szImageFileName, _
                                                                rstDet.m_FontFamily, rstDet.m_FontSize, rstDet.m_FontStyle, rstDet.m_UseItemDescription, rstDet.CountDownGroup, String.Empty, eKeyBoardType, String.Empty, rstDet.m_eTextAlignment, rstDet.m_iModifier, rstDet.m_iPromptGroup)

                    If objKey IsNot Nothing Then
                        objKey.KeyText = cUsrTxt.ProgTxt(objKey.KeyText)
                        lTotalKeys += 1
                    End If
                Next
            End If
        End If
        ' The fallback key is built by SetKeyDefaults with the ExitMode type and the NotSpecified
        ' keyboard type. Its Init result is not counted, so the function still returns False.
        If lTotalKeys < 1 Then
            rstDet = New EposDatabase.cKeyboardDetRec
            SetKeyDefaults(rstDet, cUsrTxt.Txt("Exit Mode"), CustomControl.KeyboardControl.cButton.enumKeyTypes.ExitMode, 13)
            m_ObjQuickServiceKeyboard.Init(gblOptions.szAppPath, rstDet.m_KeyboardNo, rstDet.m_PageNo, rstDet.m_KeyCol, rstDet.m_KeyRow, rstDet.m_TextColour, rstDet.m_KeyColour, rstDet.m_KeyType, rstDet.KeyText, rstDet.m_KeyOffset, rstDet.m_KeysRight, rstDet.m_KeysDown, _
                                                        rstDet.m_SecurityEnabled, rstDet.m_SecurityGroups, rstDet.m_BtnImagePos, rstDet.m_szImageFileName, _
                                                        rstDet.m_FontFamily, rstDet.m_FontSize, rstDet.m_FontStyle, rstDet.m_UseItemDescription, rstDet.CountDownGroup, String.Empty, CustomControl.KeyboardControl.cButton.eKeyBoardType.NotSpecified, String.Empty, rstDet.m_eTextAlignment, rstDet.m_iModifier, rstDet.m_iPromptGroup)
        End If

        ' The keyboard is drawn once, after all keys including any fallback key have been added,
        ' for the quick-service top keyboard.
        m_ObjQuickServiceKeyboard.DrawKeyboard(False, gblOptions.cThisECR.QuickServiceTopKeyboard, 1)

        If lTotalKeys > 0 Then
            InitQuickServiceKeyboard = True
        Else
            InitQuickServiceKeyboard = False
        End If
    End Function
#End Region


#Region "Reports Keyboard"

#Region "Joining and Splitting Tables"
    ''' <summary>
    ''' Points every TablePlanDet row of each given table on level lLevel at lMinTable through
    ''' TableJoinNo. The record whose table number equals lMinTable becomes the join target, and the
    ''' others have their status cleared and are listed as joined to it. If no record in arrTables
    ''' has number lMinTable, the target passed to the reservation interface is Nothing.
    ''' </summary>
    Private Sub JoinTables(ByVal arrTables As ArrayList, ByVal lLevel As Long, ByVal lMinTable As Long)
        Dim objRec As CustomControl.TablePlanDetRec
        Dim objTableOzeeRec As CustomControl.TablePlanDetRec = Nothing
        Dim rstTablePlanDet As New EposDatabase.cTablePlanDet
        Dim arrSendToMain As New ArrayList

        For Each objRec In arrTables
            Dim lID As Long
            Dim arrIDs As New ArrayList
            'Find the ID's of the tables to join together

            If rstTablePlanDet.Open("Select * From TablePlanDet Where LevelNo=" & lLevel & " AND TableNo=" & objRec.m_lTableNo, False) = True Then
                Do While rstTablePlanDet.EOF = False
                    arrIDs.Add(rstTablePlanDet.LongValue("ID"))
                    rstTablePlanDet.MoveNext()
                Loop
            End If
            rstTablePlanDet.Close()

            For Each lID In arrIDs
                ' Each row is reopened by its ID and edited on its own. A row that returns no
                ' record at that point is skipped, because EOF is checked before Edit.
                If rstTablePlanDet.Open("Select * From TablePlanDet Where ID=" & lID, False) = True AndAlso rstTablePlanDet.EOF = False Then ' Get the ID of the tables
                    rstTablePlanDet.Edit()
                    rstTablePlanDet.SetFields("TableJoinNo", lMinTable)
                    rstTablePlanDet.Update()
                End If
                rstTablePlanDet.Close()
            Next

            ' For example, joining tables 4, 7 and 9 with lMinTable 4 makes table 4 the target.
            ' Tables 7 and 9 each get m_lJoinedToTableNo 4, have their status cleared, and go into
            ' arrSendToMain.
            objRec.m_lJoinedToTableNo = lMinTable
            If objRec.m_lTableNo <> objRec.m_lJoinedToTableNo Then
                objRec.ClearStatus()
                arrSendToMain.Add(objRec)
            Else
                objTableOzeeRec = objRec
            End If
            rstTablePlanDet.Close()
        Next

        ' SendData for the level runs once, after every row has been updated and before the
        ' reservation interface is told about the join.
        Call SendData(lLevel, EposDatabase.cProgramItems.enumProgramOptions.Tablelevels)

        If m_objResInterface IsNot Nothing Then
            Call m_objResInterface.JoinTables(objTableOzeeRec, arrSendToMain)
        End If
    End Sub

    ''' <summary>
    ''' Clears TableJoinNo on every joined row of each given table on the level and sets
    ''' m_lJoinedToTableNo to 0 on each record. Unlike JoinTables, every record is passed on, none
    ''' has its status cleared, and there is no separate target record.
    ''' </summary>
    Private Sub SplitTables(ByVal arrTables As ArrayList, ByVal lLevel As Long)
        Dim objRec As CustomControl.TablePlanDetRec
        Dim rstTablePlanDet As New EposDatabase.cTablePlanDet
        Dim arrSendToMain As New ArrayList

        For Each objRec In arrTables
            Dim lID As Long
            Dim arrIDs As New ArrayList
            'Find the ID's of the tables to split

            If rstTablePlanDet.Open("Select * From TablePlanDet Where LevelNo=" & lLevel & " AND TableNo=" & objRec.m_lTableNo, True) = True Then
                Do While rstTablePlanDet.EOF = False
                    ' Only rows with a nonzero TableJoinNo are collected, so splitting a table
                    ' that is not joined writes nothing to the database, but the table is still
                    ' sent on.
                    If rstTablePlanDet.LongValue("TableJoinNo") <> 0 Then
                        arrIDs.Add(rstTablePlanDet.LongValue("ID"))
                    End If
                    rstTablePlanDet.MoveNext()
                Loop
            End If
            rstTablePlanDet.Close()

            For Each lID In arrIDs
                If rstTablePlanDet.Open("Select * From TablePlanDet Where ID=" & lID, False) = True AndAlso rstTablePlanDet.EOF = False Then ' Get the ID of the tables
                    rstTablePlanDet.Edit()
                    rstTablePlanDet.SetFields("TableJoinNo", 0)
                    rstTablePlanDet.Update()
                End If
                rstTablePlanDet.Close()
            Next

            objRec.m_lJoinedToTableNo = 0
            arrSendToMain.Add(objRec)

            rstTablePlanDet.Close()
        Next

        ' The table plan's whole selection is cleared before the level is sent and the reservation
        ' interface is told about the split.
        If m_objTablePlan IsNot Nothing Then
            m_objTablePlan.unselectALL(True)
        End If

        Call SendData(lLevel, EposDatabase.cProgramItems.enumProgramOptions.Tablelevels)

        If m_objResInterface IsNot Nothing Then
            Call m_objResInterface.SplitTables(arrSendToMain)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Rebuilds m_objMainKeyboard as the reports keyboard and returns True when Init accepted at
    ''' least one key. Unlike the quick-service builder, it adds no fallback key when nothing is
    ''' accepted.
    ''' </summary>
    Private Function InitReportsKeyboard(bForceRefresh As Boolean) As Boolean
        Dim objPagedCachedDet As EposDatabase.cKeyboardDetCache
        Dim rstCKeybDet As EposDatabase.cReportsKeybDet
        Dim rstHead As EposDatabase.cKeyboardHeadRec
        Dim bKeyboardAdded As Boolean = False
        Dim rstDet As EposDatabase.cKeyboardDetRec

        ' The grid is 8 across by 10 down on larger devices and 5 by 5 on small ones. On small
        ' devices these sizes set where the packing below wraps.
        If m_eDeviceMode <> mainModule.enumDeviceMode.eSmallDevice Then
            m_objMainKeyboard.KeysAccross = 8
            m_objMainKeyboard.KeysDown = 10
        Else
            m_objMainKeyboard.KeysAccross = 5
            m_objMainKeyboard.KeysDown = 5
        End If

        ' Title, background image and scaling are reset here, so no settings carry over from the
        ' previous main-keyboard layout.
        m_objMainKeyboard.ClearAllKeys()
        m_objMainKeyboard.ClearAllPages()
        m_objMainKeyboard.KeyGap = KeyGap
        m_objMainKeyboard.KeyboardGroupsKeyboard = False
        m_objMainKeyboard.Title = String.Empty
        m_objMainKeyboard.BackgroundImageFile = String.Empty
        m_objMainKeyboard.ImageScaleFormat = CustomControl.KeyboardControl.eImageScaleMode.NotSpecified

        rstCKeybDet = New EposDatabase.cReportsKeybDet
        ' The ECR button theme is used only when this head record is found. Without the head
        ' record, the global default theme applies even if the UseECRButtonTheme flag is set.
        rstHead = m_rstMainKeyboardHead.FindCache(2, 1)

        If rstHead IsNot Nothing Then
            If gblOptions.cThisECR.GetFlag2(EposDatabase.cECRRec.eFlags2.UseECRButtonTheme) = True Then
                'Use the ECR button theme
                m_objMainKeyboard.KeyboardTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                m_objMainKeyboard.KeyboardTheme = rstHead.m_Theme
            End If
        Else
            m_objMainKeyboard.KeyboardTheme = EposDatabase.cGlobalOptions.GetOption.DefaultTheme
        End If

        Dim lKeyboardLevel As Long = 0

        If bForceRefresh = False Then
            lKeyboardLevel = m_objMainKeyboard.KeyboardLevel
        End If

        ' The reports cache is loaded for keyboard 1. A Nothing result skips every key, so the
        ' function returns False.
        objPagedCachedDet = rstCKeybDet.FindCache(1)  'Initializes the caching

        Dim eReportsKeyboard As CustomControl.KeyboardControl.cButton.eKeyBoardType
        eReportsKeyboard = CustomControl.KeyboardControl.cButton.eKeyBoardType.ReportsKeyboard

        If objPagedCachedDet IsNot Nothing Then
            If m_eDeviceMode = mainModule.enumDeviceMode.eSmallDevice Then
                Dim objPageNums As ArrayList
                Dim lColNo As Integer = 1
                Dim lPage As Integer = 1
                Dim lRow As Integer = 1
                Dim strPage As String
                Dim lKeysAcross As Integer = 1
                Dim lKeyCount As Integer = 0
                ' On small devices every key uses the default font name at size 7 instead of the
                ' record's own font family and size, while the record's font style is kept.
                Dim szDefaultFont As String = CustomControl.cFonts.DefaultFontName()

                objPageNums = New ArrayList(objPagedCachedDet.m_CollPages.Keys)
                objPageNums.Sort()

                For Each strPage In objPageNums
                    rstDet = objPagedCachedDet.m_CollPages.Item(strPage)

                    ' Now do we add the key to this keyboard or the next ?

                    If rstDet.HandHeldIncludeKey(False, False) = True Then
                        ' In this call lRow sits in the page argument, lPage in the column
                        ' argument and lColNo in the row argument, so lRow counts pages, lPage
                        ' counts columns and lColNo counts rows. With a 5 by 5 grid, the 6th
                        ' accepted key lands on page 1, row 2, column 1, and the 26th lands on
                        ' page 2, row 1, column 1.
                        If m_objMainKeyboard.Init(gblOptions.szAppPath, rstDet.m_KeyboardNo, lRow, lPage, lColNo, rstDet.m_TextColour, rstDet.m_KeyColour, rstDet.m_KeyType, rstDet.KeyText, rstDet.m_KeyOffset, 1, 1, _
                                                        rstDet.m_SecurityEnabled, rstDet.m_SecurityGroups, rstDet.m_BtnImagePos, rstDet.m_szImageFileName, szDefaultFont, 7, rstDet.m_FontStyle, rstDet.m_UseItemDescription, rstDet.CountDownGroup, rstDet.ItemData, eReportsKeyboard, String.Empty, rstDet.m_eTextAlignment, rstDet.m_iModifier, rstDet.m_iPromptGroup) IsNot Nothing Then
                            lKeyCount = lKeyCount + 1
                            bKeyboardAdded = True
                            lPage = lPage + 1
                            If lPage > m_objMainKeyboard.KeysAccross Then
                                lColNo = lColNo + 1
                                lPage = 1
                            End If
                            If lColNo > m_objMainKeyboard.KeysDown Then ' go to the next screen
                                lPage = 1
                                lColNo = 1
                                lRow = lRow + 1
                                lKeysAcross = 0
                            End If
                            lKeysAcross = lKeysAcross + 1
                        End If
                    End If
                Next

                If m_objMainKeyboard.Pages > 1 Then
                    m_objMainKeyboard.ShowPageScrollKeys = CustomControl.KeyboardControl.ePageScrollPos.FunctionKeys
                Else
                    m_objMainKeyboard.ShowPageScrollKeys = CustomControl.KeyboardControl.ePageScrollPos.NoKeys
                End If
            Else
                For Each kvp As KeyValuePair(Of String, EposDatabase.cKeyboardDetRec) In objPagedCachedDet.m_CollPages
                    rstDet = kvp.Value
                    ' Larger devices keep each record's stored position, spans, font and size. Any
                    ' key that Init accepts is enough to make the function return True.
                    If m_objMainKeyboard.Init(gblOptions.szAppPath, rstDet.m_KeyboardNo, rstDet.m_PageNo, rstDet.m_KeyCol, rstDet.m_KeyRow, rstDet.m_TextColour, rstDet.m_KeyColour, rstDet.m_KeyType, rstDet.KeyText, rstDet.m_KeyOffset, rstDet.m_KeysRight, rstDet.m_KeysDown, _
                                                    rstDet.m_SecurityEnabled, rstDet.m_SecurityGroups, rstDet.m_BtnImagePos, rstDet.m_szImageFileName, rstDet.m_FontFamily, rstDet.m_FontSize, rstDet.m_FontStyle, rstDet.m_UseItemDescription, rstDet.CountDownGroup, rstDet.ItemData, eReportsKeyboard, String.Empty, rstDet.m_eTextAlignment, rstDet.m_iModifier, rstDet.m_iPromptGroup) IsNot Nothing Then
                        bKeyboardAdded = True
                    End If
                Next
            End If
        End If
        ' The keyboard is drawn once, after the key loop, whether or not any key was added.
        m_objMainKeyboard.DrawKeyboard(False, 1, 1)

        Return bKeyboardAdded
    End Function


#End Region

#Region "Add NextPage and AddExitKey"
    ''' <summary>
    ''' Adds a single-cell navigation key with no text at the cursor given by iRow, iCol and
    ''' iPageNo, then advances that cursor for the next key. The key offset carries the ePageKey
    ''' value. NextPage gets the right-arrow image, PreviousPage gets the left-arrow image, and any
    ''' other value gets no image.
    ''' </summary>
    Private Sub AddNextPageKey(ByVal objKeyboard As CustomControl.KeyboardControl, ByVal lKeyboardNo As Long, ByRef iRow As Integer, ByRef iCol As Integer, ByRef iPageNo As Integer, ByVal lKeyColour As Long, ByVal lTextColour As Long, ByVal ePageKey As EposDatabase.cFunctions.ePageKeys)
        Dim readerKeyboardDet As New EposDatabase.cKeyboardDetRec
        readerKeyboardDet.m_KeyRow = iRow
        readerKeyboardDet.m_KeyCol = iCol
        readerKeyboardDet.m_KeysDown = 1
        readerKeyboardDet.m_KeysRight = 1
        readerKeyboardDet.m_PageNo = iPageNo
        readerKeyboardDet.m_KeyOffset = ePageKey
        readerKeyboardDet.m_KeyboardNo = lKeyboardNo

        readerKeyboardDet.m_KeyColour = lKeyColour
        readerKeyboardDet.m_TextColour = lTextColour

        readerKeyboardDet.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.None

        readerKeyboardDet.KeyText = String.Empty
        Select Case ePageKey
            Case EposDatabase.cFunctions.ePageKeys.NextPage
                readerKeyboardDet.m_szImageFileName = "RightArrow.bmp"
            Case EposDatabase.cFunctions.ePageKeys.PreviousPage
                readerKeyboardDet.m_szImageFileName = "LeftArrow.bmp"
        End Select

        ' The arrow image is drawn as the button background, which is what shows because the key
        ' text is empty.
        readerKeyboardDet.m_BtnImagePos = CustomControl.Theme.ImagePosition.Background

        objKeyboard.Init(gblOptions.szAppPath, readerKeyboardDet.m_KeyboardNo, readerKeyboardDet.m_PageNo, readerKeyboardDet.m_KeyCol, readerKeyboardDet.m_KeyRow, readerKeyboardDet.m_TextColour, readerKeyboardDet.m_KeyColour, readerKeyboardDet.m_KeyType, readerKeyboardDet.KeyText, readerKeyboardDet.m_KeyOffset, readerKeyboardDet.m_KeysRight, readerKeyboardDet.m_KeysDown, _
                                                    readerKeyboardDet.m_SecurityEnabled, readerKeyboardDet.m_SecurityGroups, readerKeyboardDet.m_BtnImagePos, readerKeyboardDet.m_szImageFileName, _
                                                    readerKeyboardDet.m_FontFamily, readerKeyboardDet.m_FontSize, readerKeyboardDet.m_FontStyle, readerKeyboardDet.m_UseItemDescription, readerKeyboardDet.CountDownGroup, readerKeyboardDet.ItemData, CustomControl.KeyboardControl.cButton.eKeyBoardType.NotSpecified, String.Empty, readerKeyboardDet.m_eTextAlignment, readerKeyboardDet.m_iModifier, readerKeyboardDet.m_iPromptGroup)

        ' For example, with KeysAccross 8 and KeysDown 10, a key placed at row 10, column 8 of
        ' page 1 leaves the cursor at row 1, column 1 of page 2.
        iCol = iCol + 1
        If iCol > objKeyboard.KeysAccross Then
            iRow = iRow + 1
            iCol = 1
        End If
        If iRow > objKeyboard.KeysDown Then
            iCol = 1
            iRow = 1
            iPageNo = iPageNo + 1
        End If
    End Sub

    ''' <summary>
    ''' Adds an Exit key at the cursor, styled from the global button colour and font options, then
    ''' advances the cursor in the same way as AddNextPageKey.
    ''' </summary>
    Private Sub AddExitKey(ByVal objKeyboard As CustomControl.KeyboardControl, ByVal lKeyboardNo As Long, ByRef iRow As Integer, ByRef iCol As Integer, ByRef iPageNo As Integer)
        Dim readerKeyboardDet As New EposDatabase.cKeyboardDetRec
        readerKeyboardDet.m_KeyRow = iRow
        readerKeyboardDet.m_KeyCol = iCol
        readerKeyboardDet.m_KeysDown = 1
        readerKeyboardDet.m_KeysRight = 1
        ' The global colours are converted with ToArgb into the numeric form that the record's
        ' colour fields hold and that Init receives.
        readerKeyboardDet.m_KeyColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonColour.ToArgb
        readerKeyboardDet.m_TextColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour.ToArgb
        readerKeyboardDet.m_FontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
        readerKeyboardDet.m_FontFamily = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
        readerKeyboardDet.m_FontSize = GetDefaultFontSize()
        readerKeyboardDet.m_PageNo = iPageNo
        ' Offset 13 with the ExitMode key type matches the fallback key that
        ' InitQuickServiceKeyboard builds through SetKeyDefaults.
        readerKeyboardDet.m_KeyOffset = 13
        readerKeyboardDet.m_KeyboardNo = lKeyboardNo


        readerKeyboardDet.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.ExitMode

        readerKeyboardDet.KeyText = cUsrTxt.Txt("Exit")
        readerKeyboardDet.m_BtnImagePos = CustomControl.Theme.ImagePosition.Background

        objKeyboard.Init(gblOptions.szAppPath, readerKeyboardDet.m_KeyboardNo, readerKeyboardDet.m_PageNo, readerKeyboardDet.m_KeyCol, readerKeyboardDet.m_KeyRow, readerKeyboardDet.m_TextColour, readerKeyboardDet.m_KeyColour, readerKeyboardDet.m_KeyType, readerKeyboardDet.KeyText, readerKeyboardDet.m_KeyOffset, readerKeyboardDet.m_KeysRight, readerKeyboardDet.m_KeysDown, _
                                                    readerKeyboardDet.m_SecurityEnabled, readerKeyboardDet.m_SecurityGroups, readerKeyboardDet.m_BtnImagePos, readerKeyboardDet.m_szImageFileName, _
                                                    readerKeyboardDet.m_FontFamily, readerKeyboardDet.m_FontSize, readerKeyboardDet.m_FontStyle, readerKeyboardDet.m_UseItemDescription, readerKeyboardDet.CountDownGroup, readerKeyboardDet.ItemData, CustomControl.KeyboardControl.cButton.eKeyBoardType.NotSpecified, String.Empty, readerKeyboardDet.m_eTextAlignment, readerKeyboardDet.m_iModifier, readerKeyboardDet.m_iPromptGroup)

        ' The cursor wraps after the last column and rolls to a new page after the last row, so a
        ' chained call lands on the next free cell.
        iCol = iCol + 1
        If iCol > objKeyboard.KeysAccross Then
            iRow = iRow + 1
            iCol = 1
        End If
        If iRow > objKeyboard.KeysDown Then
            iCol = 1
            iRow = 1
            iPageNo = iPageNo + 1
        End If
    End Sub
#End Region
End Class
