''' <summary>
''' Shows the detail lines of a prompt group as text buttons on a keypad and records which one the
''' user taps. The detail constructor reads the group's detail rows in LineNum order and drops note
''' lines and condiments depending on the condiment context and the terminal's POS mode. It then
''' lays the remaining records out left to right, row by row. Each button's "col:row" position is
''' the key into m_collRecs, which the button handler uses to find the tapped record. A PLU choice
''' must pass the timed-event check before the form closes with OK, and the chosen record is then
''' available through SelectedItem.
''' </summary>
Public Class frmPromptGroupMsgBox
    Private m_objSelected As EposDatabase.cPrompGroupsDetail.cPrompGroupsDetailRec
    Public ReadOnly Property SelectedItem() As EposDatabase.cPrompGroupsDetail.cPrompGroupsDetailRec
        Get
            Return m_objSelected
        End Get
    End Property

    ''' <summary>
    ''' Builds one row of text buttons, one call per button. A call with 1 resets the keypad to a
    ''' single column, so calls must start at 1. Buttons placed here get no entry in m_collRecs, so
    ''' tapping one closes the form with OK and leaves SelectedItem unchanged.
    ''' </summary>
    Public Sub ButtonText(ByVal iButton As Long, ByVal szCaption As String)
        If iButton = 1 Then
            Me.KeyPadControl1.Cols = 1
            Me.KeyPadControl1.ResetButtons()
        End If
        ' Columns only ever grow, so calls with 1, 2 and 3 leave the keypad three columns wide.
        If Me.KeyPadControl1.Cols < iButton Then
            Me.KeyPadControl1.Cols = CInt(iButton)
        End If
        Me.KeyPadControl1.InitKey(CInt(iButton), 1, EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, True, CustomControl.Keypad.Keypadkey.enumButtonType.BUTTON_TEXT, szCaption, Nothing, CustomControl.Theme.ImagePosition.POS_CENTER, False, 1, String.Empty, Nothing, 0)
    End Sub
    ''' <summary>
    ''' Maps a "col:row" key such as "2:1" to the detail record shown on that button.
    ''' </summary>
    Dim m_collRecs As New Collection
    ''' <summary>
    ''' Counts the records that passed the filter; it sets the grid size and tells the layout loop
    ''' which button is last.
    ''' </summary>
    Dim m_iAvailableButtons As Integer = 0
    Dim m_rstPromptGroupDet As New EposDatabase.cPrompGroupsDetail
    Dim m_objTrans As EposDatabase.cTransaction = Nothing

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public ReadOnly Property AvailableButtons() As Integer
        Get
            Return m_iAvailableButtons
        End Get
    End Property

    ''' <summary>
    ''' An empty szMainCondimentPluKey means a main PLU is being sold. objTrans is kept so that
    ''' CheckEvent can read the current modifier later.
    ''' </summary>
    Public Sub New(ByVal objPromptRec As EposDatabase.cPrompGroupsHead.cPrompGroupsHeadRec, ByVal szMainCondimentPluKey As String, ByVal objPluRec As EposDatabase.cPluRec, ByVal objTrans As EposDatabase.cTransaction)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        m_objTrans = objTrans

        If Not mainModule.gblOptions.cThisECR Is Nothing Then
            If mainModule.gblOptions.cThisECR.GetFlag2(EposDatabase.cECRRec.eFlags2.USE_OWN_THEME) = True Then
                Me.KeyPadControl1.ButtonTheme = mainModule.gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                Me.KeyPadControl1.ButtonTheme = EposDatabase.cGlobalOptions.GetOption.DefaultTheme
            End If
            Me.KeyPadControl1.BeepDisabled = mainModule.gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.DISBALE_BEEP)
        Else
            Me.KeyPadControl1.ButtonTheme = EposDatabase.cGlobalOptions.GetOption.DefaultTheme
        End If

        Me.KeyPadControl1.FontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
        Me.KeyPadControl1.FontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
        Me.KeyPadControl1.FontSize = GetDefaultFontSize()

        Me.KeyPadControl1.ForeColor = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour
        'set to true if a main plu has condiment lists which would be displayed after this 
        Dim bLoadingMainCondimentList As Boolean = False
        ' The flag is true when the main PLU has condiment lists still to show, or when the caller
        ' is already inside a condiment list.
        If szMainCondimentPluKey.Length = 0 Then
            'main plu 
            If objPluRec.HasCondimentLists Then
                'plu has condiment lists set to true
                bLoadingMainCondimentList = True
            End If
        Else
            'in a note or condiment list so set to true
            bLoadingMainCondimentList = True
        End If
        Dim bAllow As Boolean
        'Load Detail ...
        Dim arlList As New ArrayList
        Dim objDetailRec As EposDatabase.cPrompGroupsDetail.cPrompGroupsDetailRec

        m_rstPromptGroupDet.OrderBy = "LineNum"
        If m_rstPromptGroupDet.Find("PromptGroupNo=" & CStr(objPromptRec.m_lPromptGroupNo), False) Then
            Do While Not m_rstPromptGroupDet.EOF
                ' Each filter below can only clear bAllow, so any single rejection drops the
                ' record.
                bAllow = True
                objDetailRec = New EposDatabase.cPrompGroupsDetail.cPrompGroupsDetailRec
                objDetailRec.initFromDatabase(m_rstPromptGroupDet)
                If bLoadingMainCondimentList Then
                    If objDetailRec.m_ePromptType = EposDatabase.cPrompGroupsDetail.ePromptType.eNOTE_LINE Then
                        bAllow = False
                    End If
                    If objDetailRec.m_ePromptType = EposDatabase.cPrompGroupsDetail.ePromptType.eCONDIMENT Then
                        bAllow = False
                    End If
                End If
                ' In SERVER mode note lines are never offered; in every other mode condiments are
                ' never offered.
                If mainModule.gblOptions.cThisECR.PosMode = EposDatabase.cECRRec.eNumPosMode.SERVER Then
                    If objDetailRec.m_ePromptType = EposDatabase.cPrompGroupsDetail.ePromptType.eNOTE_LINE Then
                        bAllow = False
                    End If
                Else
                    If objDetailRec.m_ePromptType = EposDatabase.cPrompGroupsDetail.ePromptType.eCONDIMENT Then
                        bAllow = False
                    End If
                End If
                If Not szMainCondimentPluKey = String.Empty Then
                    'in a condiment list  so dont show
                    If objDetailRec.m_ePromptType = EposDatabase.cPrompGroupsDetail.ePromptType.eNOTE_LINE Then
                        bAllow = False
                    End If
                    If objDetailRec.m_ePromptType = EposDatabase.cPrompGroupsDetail.ePromptType.eCONDIMENT Then
                        bAllow = False
                    End If

                End If
                If bAllow Then
                    arlList.Add(objDetailRec)
                    m_iAvailableButtons += 1
                End If

                m_rstPromptGroupDet.MoveNext()
            Loop
        End If
        ' The recordset is closed once all matching rows are read, because only the copied records
        ' in arlList are used from here on.
        m_rstPromptGroupDet.Close()

        '  Set up the key pad
        ' with the buttons based on the NUMBER of Names ..
        KeyPadControl1.FormatRowsCols(m_iAvailableButtons)

        ' The keypad height is multiplied by the row count. For example, 3 rows triple its height,
        ' the form becomes 310 plus that height, and the keypad is placed 10 above the bottom.
        If KeyPadControl1.Rows > 1 Then
            ' extend the height 
            KeyPadControl1.Height = KeyPadControl1.Height * Me.KeyPadControl1.Rows
            Me.Height = 310 + KeyPadControl1.Height
            ' set top to be the original height - the new one 
            KeyPadControl1.Top = Me.Height - KeyPadControl1.Height - 10
        End If


        Dim iCol As Integer
        Dim iRow As Integer

        Dim iBWidth As Integer
        Dim iControlId As Integer

        iCol = 1
        iRow = 1
        iBWidth = 0

        iControlId = 0

        ' Records are placed in LineNum order, filling each row before wrapping to column 1 of the
        ' next row.
        For Each objItem As EposDatabase.cPrompGroupsDetail.cPrompGroupsDetailRec In arlList
            iControlId = iControlId + 1
            ' The last button stretches over the rest of its row. With 5 buttons and 3 columns,
            ' the fifth lands at column 2 of row 2 with width 3+1-2=2.
            If m_iAvailableButtons = iControlId Then
                iBWidth = KeyPadControl1.Cols + 1 - iCol
            Else
                iBWidth = 1
            End If
            ' The clamp keeps the width at least 1 if the last button ends up beyond the column
            ' count.
            If iBWidth < 1 Then
                iBWidth = 1
            End If
            KeyPadControl1.InitKey(iCol, iRow, EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, True, CustomControl.Keypad.Keypadkey.enumButtonType.BUTTON_TEXT, objItem.m_szButtonText, Nothing, CustomControl.Theme.ImagePosition.POS_CENTER, False, iBWidth, String.Empty, Nothing, 0)
            Dim szKey As String
            szKey = iCol.ToString() & ":" & iRow.ToString()
            ' Collection.Add throws on a duplicate key; each (col,row) pair is used once, so every
            ' key is unique.
            m_collRecs.Add(objItem, szKey)
            iCol = iCol + 1
            If iCol > KeyPadControl1.Cols Then
                iCol = 1
                iRow = iRow + 1
            End If
        Next

        KeyPadControl1.SafeInvalidate()

        ' The prompt text comes from the group head record, passed through the user-text lookup.
        Me.Prompt = EposDatabase.cUsrTxt.ProgTxt(objPromptRec.m_szPrompt)
        Me.Title = String.Empty
    End Sub

    ''' <summary>
    ''' Returns True unless the PLU belongs to the adjustment basket of a PLU-type timed event
    ''' active at this terminal's location. m_Offset1 of the event is passed as the basket number.
    ''' On the first match it shows an error and returns False.
    ''' </summary>
    Private Function CheckEvent(ByVal objPluRec As EposDatabase.cPluRec, ByVal objTrans As EposDatabase.cTransaction) As Boolean
        Dim objTevent As EposDatabase.cTimedEvent
        Dim objEventRecs() As EposDatabase.cTimedEventRec
        Dim objEventItem As EposDatabase.cTimedEventRec
        objTevent = New EposDatabase.cTimedEvent

        CheckEvent = True

        objEventRecs = objTevent.InEvents(EposDatabase.cTimedEventRec.eEventTypes.ePLU, mainModule.gblOptions.cThisECR.EcrLocation)
        ' With no active events the default True stands.
        If Not objEventRecs Is Nothing Then
            Dim objSalesGroups As New EposDatabase.cSalesGroups
            Dim objSalesGrpRec As EposDatabase.cSalesGroupRec = objSalesGroups.FindCache(objPluRec.m_iSalesGroup)

            Dim objGroupDetailObj As EposDatabase.cAdjustMentGroupsDetail
            objGroupDetailObj = New EposDatabase.cAdjustMentGroupsDetail

            Dim m_szBasketguid2 As String = String.Empty

            For Each objEventItem In objEventRecs
                Dim bDiscountable As Boolean
                bDiscountable = objGroupDetailObj.BelongsToBasket(CInt(objEventItem.m_Offset1), objPluRec, objTrans.CurrentModifier.ModifierNo, m_szBasketguid2, False, mainModule.gblOptions.szAppPath)
                If bDiscountable Then
                    ShowError("Error", EposDatabase.cUsrTxt.Txt("Plu Sale Restricted By Event") & " " & objEventItem.m_Description)
                    Return False
                End If
            Next
        End If

    End Function

    ''' <summary>
    ''' The key is built in the same "col:row" form as in the constructor, so a tap maps straight
    ''' back to its record.
    ''' </summary>
    Private Sub KeyPadControl1_OnButton(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton
        'find the record 
        Dim szKey As String
        Dim bValid As Boolean = True
        szKey = e.Col.ToString() & ":" & e.Row.ToString()
        If m_collRecs.Contains(szKey) Then
            m_objSelected = CType(m_collRecs.Item(szKey), EposDatabase.cPrompGroupsDetail.cPrompGroupsDetailRec)
            'if a plu then check event
            If m_objSelected.m_ePromptType = EposDatabase.cPrompGroupsDetail.ePromptType.ePLU Then
                ' Only PLU-type choices are checked. A PLU that is not found in the cache skips
                ' the check and is accepted.
                Dim objPluRec As EposDatabase.cPluRec = New EposDatabase.cPlu().FindCache(m_objSelected.m_lOffset)
                If Not objPluRec Is Nothing Then
                    If Not CheckEvent(objPluRec, m_objTrans) Then
                        bValid = False
                    End If
                End If
            End If
        End If
        ' When the event check fails, the form stays open so the user can choose another button.
        If bValid Then
            Me.CloseForm(DialogResult.OK)
        End If
    End Sub
End Class
