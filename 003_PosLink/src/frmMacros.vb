' Edits one macro: a description, twelve ordered operation lines that each pair a key type with a
' key offset, and a list of time restrictions, all keyed by MacroNo equal to m_lCurrentOffset. The
' constructor builds twelve rows of controls on TabPage1 whose combo names end in a two-digit row
' number, and every later method finds a row's combos by rebuilding those names. LoadRecord fills
' the rows from the head and detail tables, SaveRecord writes them back when OK is pressed, and
' DeleteRecord removes the head, the details and the restrictions. Choosing a key type refills
' that row's offset combo through comReportType01_SelectionChangeCommitted. Loading and the
' up/down buttons also call that handler directly, before they set an offset, because the offset
' can only be selected once its list is filled.
Imports EposDatabase
Imports EposDatabase.cDatabaseFunctions
Imports EposComms.BaseObjects
Imports EposDatabase.cDatabaseFunctions.cDBResultsList
Imports System.Globalization.CultureInfo
Imports System.Math
Imports CustomControl.KeyboardControl.cButton
Imports CustomControl.KeyboardControl.cButton.enumKeyTypes
Imports CustomControl.KeyboardControl.cButton.enumExtendedKeyTypes

Public Class frmMacros
    ''' <summary>
    ''' The head table supplies the Description and also the key-type list for every row's first
    ''' combo, through InitMacroCombo in AddControl.
    ''' </summary>
    Private m_rstMacrosHead As New cMacroHead
    Private m_rstMacrosDet As New cMacroDet
    Private m_rstTimeRestrictions As New cTimeRestrictions

    ''' <summary>
    ''' Removes the entry only from the list view; the database is changed when SaveRecord passes
    ''' this list to SaveListView.
    ''' </summary>
    Private Sub btnDeleteRestriction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteRestriction.Click
        m_rstTimeRestrictions.RemoveSelectedItem(lstRestrictions)
    End Sub

    ''' <summary>
    ''' A fresh record is handed to the dialog to fill in, and it is added to the list only on OK;
    ''' the dialog is disposed whatever the result.
    ''' </summary>
    Private Sub btnAddNewRestriction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddNewRestriction.Click
        Dim rec As New cTimeRestrictionsRec()
        Dim frm As New frmChangeTimeRestriction(True, m_lCurrentOffset, rec, cTimeRestrictionsRec.eNumRestrictionTypes.Changeable, m_rstTimeRestrictions.WantDescription)
        frm.StartPosition = FormStartPosition.CenterScreen
        frm.ShowDialog()
        If frm.DialogResult = Windows.Forms.DialogResult.OK Then
            m_rstTimeRestrictions.AddListItem(rec, lstRestrictions)
        End If
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Builds one row at height iYpos and advances iYpos by 24 (22 high plus a 2-pixel gap), so
    ''' consecutive calls stack the rows. Row 1 sits at y=10, row 2 at 34, and row 12 at
    ''' 10+11*24=274. Across the row, x runs 10, 101, 291, 559 and 595, ending at 631.
    ''' </summary>
    Private Sub AddControl(ByVal ipos As Integer, ByRef iYpos As Integer)
        Dim iXpos As Integer = 10
        Dim iYDiff As Integer = 22
        Dim Label1 As New Label
        Dim comReportType01 As New CustomControl.ComboBoxEx
        Dim comReportType02 As New CustomControl.ComboBoxEx
        Dim btnUp As New CustomControl.fsButton
        Dim btnDown As New CustomControl.fsButton


        Label1.Name = "Label" & ipos

        ' The two-digit suffix, for example "ComKeyType07", is what the selection handler strips
        ' off with its last two characters and what the load, save and move code rebuild to look
        ' these combos up.
        comReportType01.Name = "ComKeyType" & ipos.ToString.PadLeft(2, "0"c)
        comReportType02.Name = "ComKeyOffset" & ipos.ToString.PadLeft(2, "0"c)

        ' Label and button names are never looked up; the buttons find their row through Tag
        ' instead.
        btnUp.Name = "btnUp" & ipos
        btnDown.Name = "btnDown" & ipos

        Label1.Location = New Point(iXpos, iYpos)
        Label1.Size = New Size(89, iYDiff)
        iXpos = iXpos + Label1.Width + 2

        comReportType01.Location = New Point(iXpos, iYpos)
        comReportType01.Size = New Size(188, iYDiff)
        iXpos = iXpos + comReportType01.Width + 2

        comReportType02.Location = New Point(iXpos, iYpos)
        comReportType02.Size = New Size(266, iYDiff)
        iXpos = iXpos + comReportType02.Width + 2

        btnUp.Location = New Point(iXpos, iYpos)
        btnUp.Size = New Size(34, iYDiff)
        iXpos = iXpos + btnUp.Width + 2

        btnDown.Location = New Point(iXpos, iYpos)
        btnDown.Size = New Size(34, iYDiff)
        iXpos = iXpos + btnDown.Width + 2

        ' Both combos are owner-drawn drop-down lists, so the user can only pick from the items
        ' loaded into them.
        comReportType01.DrawMode = DrawMode.OwnerDrawFixed
        comReportType01.DropDownStyle = ComboBoxStyle.DropDownList
        comReportType01.FormattingEnabled = True

        comReportType02.DrawMode = DrawMode.OwnerDrawFixed
        comReportType02.DropDownStyle = ComboBoxStyle.DropDownList
        comReportType02.FormattingEnabled = True

        Label1.BackColor = Color.Transparent
        Label1.Text = "Operation " & ipos.ToString.PadLeft(2, "0"c) & ":"
        Label1.TextAlign = ContentAlignment.MiddleRight

        btnUp.BackColor = Color.Transparent
        btnUp.ButtonImage = My.Resources.Up
        btnUp.ThemeColor = SystemColors.ButtonFace
        ' The row number stored here is read back by btnUp_Click and btnDown_Click to choose which
        ' pair of rows to swap.
        btnUp.Tag = ipos

        btnDown.BackColor = Color.Transparent
        btnDown.ButtonImage = My.Resources.Left
        btnDown.ThemeColor = SystemColors.ButtonFace
        btnDown.Tag = ipos

        ' Only the key-type combo gets a handler; the offset combo's contents are always driven
        ' from it.
        AddHandler comReportType01.SelectionChangeCommitted, AddressOf comReportType01_SelectionChangeCommitted
        AddHandler btnUp.Click, AddressOf btnUp_Click
        AddHandler btnDown.Click, AddressOf btnDown_Click

        Me.TabPage1.Controls.Add(Label1)
        Me.TabPage1.Controls.Add(comReportType01)
        Me.TabPage1.Controls.Add(comReportType02)
        Me.TabPage1.Controls.Add(btnUp)
        Me.TabPage1.Controls.Add(btnDown)

        ' The offset combo is left empty here and is filled only when a key type is chosen or set
        ' by code.
        m_rstMacrosHead.InitMacroCombo(comReportType01)
        iYpos = iYpos + iYDiff + 2
    End Sub

    ''' <summary>
    ''' Opens the selected restriction for editing. OK rewrites the list item from the edited
    ''' record, and Abort removes it from the list.
    ''' </summary>
    Private Sub lstRestrictions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstRestrictions.DoubleClick
        Dim li As ListViewItem = Nothing
        Dim rec As cTimeRestrictionsRec

        ' The Try guards the read of the first selected item; any failure leaves li as Nothing and
        ' the method does nothing.
        If lstRestrictions.SelectedItems.Count > 0 Then
            Try
                li = lstRestrictions.SelectedItems(0)
            Catch ax As Exception
                li = Nothing
            End Try
        End If

        If Not li Is Nothing Then
            ' The record object travels in the item's Tag; an item without one is ignored.
            rec = CType(li.Tag, cTimeRestrictionsRec)
            If Not rec Is Nothing Then
                Dim frm As New frmChangeTimeRestriction(False, m_lCurrentOffset, rec, cTimeRestrictionsRec.eNumRestrictionTypes.Changeable, m_rstTimeRestrictions.WantDescription)
                frm.StartPosition = FormStartPosition.CenterScreen
                frm.ShowDialog()
                If frm.DialogResult = Windows.Forms.DialogResult.OK Then
                    m_rstTimeRestrictions.InitItem(li, rec)
                End If
                If frm.DialogResult = Windows.Forms.DialogResult.Abort Then m_rstTimeRestrictions.RemoveItem(li, lstRestrictions)
                frm.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Takes the row number from the last two characters of the sender's name, for example
    ''' "ComKeyType07" gives "07". It finds the offset combo with the same suffix, clears it and
    ''' refills it with the loader matching the chosen key type. Types with empty branches
    ''' (eOperation, eMediaKey, eKeyboardFunctions, eIdleScreen and any type not listed) leave the
    ''' offset list empty. Because the list is cleared, any offset selected earlier is lost, so
    ''' callers must set the offset after calling this.
    ''' </summary>
    Private Sub comReportType01_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim oCombo01 As CustomControl.ComboBoxEx
        Dim KeyType As CustomControl.KeyboardControl.cButton.enumKeyTypes
        Dim oCombo02 As CustomControl.ComboBoxEx
        Dim iPos As Integer
        Dim sPos As String
        Dim sName As String

        oCombo01 = sender
        KeyType = oCombo01.SelectedItemData

        sName = oCombo01.Name
        sPos = sName.Substring(sName.Length - 2)
        iPos = Val(sPos)

        oCombo01 = CType(sender, CustomControl.ComboBoxEx)
        oCombo02 = Nothing
        sName = "ComKeyOffset" & sPos
        ' If no offset combo matches the suffix, nothing is cleared or loaded.
        If Me.TabPage1.Controls.ContainsKey(sName) Then
            oCombo02 = DirectCast(Me.TabPage1.Controls(sName), CustomControl.ComboBoxEx)
        End If

        If Not oCombo02 Is Nothing Then
            oCombo02.Items.Clear()

            Select Case KeyType
                Case eOperation
                Case eFunctionKey
                    Dim rec As New cPlu
                    rec.InitCombo(oCombo02)
                Case eMediaKey
                Case eAdjustment
                    Dim rec As New cAdjustments
                    rec.InitCombo(oCombo02, String.Empty)
                Case ePageKey
                    Dim rec As New cFunctions
                    rec.InitCombo(oCombo02)
                Case eKeyboardKey
                    Dim rec As New cKeyboardHead
                    rec.InitCombo(cKeyboardHeadRec.eKeyBoardType.ePanel, oCombo02, "")
                Case ePageOrKeyboardKey
                    Dim rec As New cKeyboardHead
                    rec.InitCombo(cKeyboardHeadRec.eKeyBoardType.ePageOrKeyboard, oCombo02, "")
                Case eMedia
                    Dim rec As New cMedia
                    rec.InitCombo(oCombo02, "")
                Case eModifier
                    Dim rec As New cModifiers
                    rec.InitCombo(oCombo02, "")
                Case eSpecialFunction
                    Dim rec As New cFunctions
                    rec.InitPageKeysCombo(oCombo02)
                Case eMacro
                    Dim rec As New cMacroHead
                    rec.InitSpecialFunctionsCombo(oCombo02)
                Case eKeyboardFunctions, eIdleScreen
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Creates rows 1 to 12, starting 10 pixels down. The upper bound must match the 12 used by
    ''' SaveRecord and btnDown_Click.
    ''' </summary>
    Sub New()
        InitializeComponent()
        Dim iYpos As Integer = 10
        Dim lPos As Integer
        Dim lStart As Integer = 1
        Dim lEnd As Integer = 12

        For lPos = lStart To lEnd
            AddControl(lPos, iYpos)
        Next
    End Sub

    ''' <summary>
    ''' Deletes the head and all detail lines for the current macro and removes both from the cache
    ''' after the table deletes. The result reflects only the restriction deletion; the two
    ''' DeleteALL calls do not affect it.
    ''' </summary>
    Public Overrides Function DeleteRecord() As Boolean
        Dim bFlag As Boolean
        m_rstMacrosHead.DeleteALL("MacroNo = " & m_lCurrentOffset)
        m_rstMacrosDet.DeleteALL("MacroNo = " & m_lCurrentOffset)
        bFlag = m_rstTimeRestrictions.DeleteRestriction(cTimeRestrictionsRec.eNumRestrictionTypes.Changeable, m_lCurrentOffset)

        m_rstMacrosHead.RemoveCacheRec(m_lCurrentOffset)
        m_rstMacrosDet.RemoveCacheRec(m_lCurrentOffset)

        Return bFlag
    End Function

    ''' <summary>
    ''' The head is written first, as an edit if MacroNo exists or as a new row otherwise. Then a
    ''' detail line keyed by MacroNo and MacroLineNo is upserted for every row whose combo exists,
    ''' even rows left unset, and finally the restriction list is saved. It always returns True.
    ''' </summary>
    Public Overrides Function SaveRecord() As Boolean
        If m_rstMacrosHead.Find("MacroNo=" & m_lCurrentOffset, False) Then
            m_rstMacrosHead.Edit()
        Else
            m_rstMacrosHead.AddNew()
            m_rstMacrosHead.SetFields("MacroNo", m_lCurrentOffset)
        End If
        m_rstMacrosHead.SetFields("Description", txtDescription.Text)
        m_rstMacrosHead.Update()
        m_rstMacrosHead.Close()

        For i As Integer = 1 To 12
            Dim ComKeyType As CustomControl.ComboBoxEx = Nothing
            Dim ComKeyOffset As CustomControl.ComboBoxEx = Nothing
            Dim sPos As String
            sPos = i
            sPos = sPos.PadLeft(2, "0"c)
            Dim sName As String
            sName = "ComKeyOffset" & sPos
            If Me.TabPage1.Controls.ContainsKey(sName) Then ComKeyOffset = DirectCast(Me.TabPage1.Controls(sName), CustomControl.ComboBoxEx)
            sName = "ComKeyType" & sPos
            If Me.TabPage1.Controls.ContainsKey(sName) Then ComKeyType = DirectCast(Me.TabPage1.Controls(sName), CustomControl.ComboBoxEx)

            If Not ComKeyType Is Nothing Then
                Dim ikeyOffset As CustomControl.KeyboardControl.cButton.enumKeyTypes
                ' A row with no key type chosen is stored as eOperation.
                If Not ComKeyType.SelectedItemData Is Nothing Then
                    ikeyOffset = ComKeyType.SelectedItemData
                Else
                    ikeyOffset = eOperation
                End If

                If m_rstMacrosDet.Find("MacroNo=" & m_lCurrentOffset & " AND MacroLineNo=" & i, False) Then
                    m_rstMacrosDet.Edit()
                Else
                    m_rstMacrosDet.AddNew()
                    m_rstMacrosDet.SetFields("MacroNo", m_lCurrentOffset)
                    m_rstMacrosDet.SetFields("MacroLineNo", i)
                End If
                m_rstMacrosDet.SetFields("KeyType", ikeyOffset)
                ' The offset is written as the combo holds it, so a row whose offset list is
                ' empty, such as an eOperation row, stores whatever SelectedItemData gives when
                ' nothing is selected.
                m_rstMacrosDet.SetFields("KeyOffset", ComKeyOffset.SelectedItemData)
                m_rstMacrosDet.Update()
                m_rstMacrosDet.Close()
                ' Selections are cleared after each line is written, so after a save the rows show
                ' nothing until LoadRecord runs again.
                ComKeyType.SelectedIndex = -1
                ComKeyOffset.SelectedIndex = -1
            End If
        Next

        m_rstTimeRestrictions.SaveListView(m_lCurrentOffset, lstRestrictions, cTimeRestrictionsRec.eNumRestrictionTypes.Changeable)

        Return True
    End Function

    ''' <summary>
    ''' Makes lOffset the current MacroNo and shows it, then fills the description, the twelve rows
    ''' and the restriction list from the database.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset

        If m_rstMacrosHead.Find("MacroNo=" & m_lCurrentOffset, False) Then
            txtDescription.Text = m_rstMacrosHead.Fields("Description")
        Else
            DELETEButtonVisible = False
        End If
        m_rstMacrosHead.Close()

        ' The ORDER BY is appended to the Find criterion so the lines arrive sorted by
        ' MacroLineNo.
        If m_rstMacrosDet.Find("MacroNo=" & m_lCurrentOffset & " ORDER BY MacroLineNo", False) Then
            Do While Not m_rstMacrosDet.EOF
                Dim ComKeyType As CustomControl.ComboBoxEx = Nothing
                Dim ComKeyOffset As CustomControl.ComboBoxEx = Nothing
                Dim sPos As String
                ' The stored line number picks the row; 3 becomes "03". A line number outside 1 to
                ' 12 matches no control and is skipped.
                sPos = m_rstMacrosDet.LongValue("MacroLineNo")
                sPos = sPos.PadLeft(2, "0"c)
                Dim sName As String
                sName = "ComKeyOffset" & sPos
                If Me.TabPage1.Controls.ContainsKey(sName) Then ComKeyOffset = DirectCast(Me.TabPage1.Controls(sName), CustomControl.ComboBoxEx)
                sName = "ComKeyType" & sPos
                If Me.TabPage1.Controls.ContainsKey(sName) Then ComKeyType = DirectCast(Me.TabPage1.Controls(sName), CustomControl.ComboBoxEx)

                If Not ComKeyType Is Nothing Then
                    Dim iKeyType As CustomControl.KeyboardControl.cButton.enumKeyTypes
                    iKeyType = m_rstMacrosDet.Fields("KeyType")
                    ComKeyType.SelectedItemData = iKeyType
                    ' The handler is called directly because setting SelectedItemData from code
                    ' does not raise SelectionChangeCommitted, which WinForms fires only for user
                    ' changes. Without this call the offset list would still be empty and the next
                    ' line could select nothing.
                    comReportType01_SelectionChangeCommitted(ComKeyType, Nothing)
                    ComKeyOffset.SelectedItemData = m_rstMacrosDet.LongValue("KeyOffset")

                    ' When the stored offset is not in the refilled list, a row other than
                    ' eOperation gets a placeholder item so the value stays selected and is saved
                    ' unchanged. For example, a KeyOffset of 42 with no match adds and selects
                    ' "Item 42".
                    If ComKeyOffset.SelectedItemData Is Nothing Then
                        If iKeyType <> CustomControl.KeyboardControl.cButton.enumKeyTypes.eOperation Then
                            Dim cbi As New CustomControl.ComboBoxExItem()
                            cbi.SetItem(1, m_rstMacrosDet.LongValue("KeyOffset"))
                            cbi.SetItem(2, "Item " & m_rstMacrosDet.LongValue("KeyOffset"))
                            cbi.ToStringCol = 2
                            cbi.ItemData = m_rstMacrosDet.LongValue("KeyOffset")
                            ComKeyOffset.Items.Add(cbi)
                            ComKeyOffset.SelectedItemData = m_rstMacrosDet.LongValue("KeyOffset")
                        Else
                            ' For eOperation rows an offset that could not be matched is dropped
                            ' and the list is left empty.
                            ComKeyOffset.Items.Clear()
                        End If
                    End If
                End If
                m_rstMacrosDet.MoveNext()
            Loop
        End If
        m_rstMacrosDet.Close()

        m_rstTimeRestrictions.InitListView(m_lCurrentOffset, lstRestrictions, cTimeRestrictionsRec.eNumRestrictionTypes.Changeable)

        Return True
    End Function

    ''' <summary>
    ''' Neither handler uses the Boolean result of the method it calls.
    ''' </summary>
    Private Sub frmCID_OnDeletePressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As System.Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub

    ''' <summary>
    ''' Swaps row n with row n-1, where n is the button's Tag; row 1 has no row above, so it does
    ''' nothing. Both rows' type and offset are read before anything is written, so neither value is
    ''' overwritten before it is copied. Each row then has its type set, its offset list refilled by
    ''' the handler and its offset set, in that order, because the refill clears the list. For
    ''' example, Tag 5 exchanges the contents of rows 4 and 5.
    ''' </summary>
    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sPos As Integer
        sPos = CType(sender, CustomControl.fsButton).Tag

        If (sPos > 1) Then
            Dim secPos As Integer = sPos - 1
            Dim secType As CustomControl.KeyboardControl.cButton.enumKeyTypes
            Dim secOffset As Long
            Dim primType As CustomControl.KeyboardControl.cButton.enumKeyTypes
            Dim primOffset As Long

            Dim secComKeyTypeName As String
            Dim secComKeyOffsetName As String
            secComKeyTypeName = "ComKeyType" & secPos.ToString.PadLeft(2, "0"c)
            secComKeyOffsetName = "ComKeyOffset" & secPos.ToString.PadLeft(2, "0"c)

            Dim secComKeyOffset As CustomControl.ComboBoxEx = Nothing
            Dim secComKeyType As CustomControl.ComboBoxEx = Nothing

            If Me.TabPage1.Controls.ContainsKey(secComKeyTypeName) Then
                secComKeyType = DirectCast(Me.TabPage1.Controls(secComKeyTypeName), CustomControl.ComboBoxEx)
                secType = secComKeyType.SelectedItemData
            End If
            If Me.TabPage1.Controls.ContainsKey(secComKeyOffsetName) Then
                secComKeyOffset = DirectCast(Me.TabPage1.Controls(secComKeyOffsetName), CustomControl.ComboBoxEx)
                secOffset = secComKeyOffset.SelectedItemData
            End If

            Dim primComKeyTypeName As String
            Dim primComKeyOffsetName As String
            primComKeyTypeName = "ComKeyType" & sPos.ToString.PadLeft(2, "0"c)
            primComKeyOffsetName = "ComKeyOffset" & sPos.ToString.PadLeft(2, "0"c)

            Dim primComKeyOffset As CustomControl.ComboBoxEx = Nothing
            Dim primComKeyType As CustomControl.ComboBoxEx = Nothing

            If Me.TabPage1.Controls.ContainsKey(primComKeyTypeName) Then
                primComKeyType = DirectCast(Me.TabPage1.Controls(primComKeyTypeName), CustomControl.ComboBoxEx)
                primType = primComKeyType.SelectedItemData
            End If
            If Me.TabPage1.Controls.ContainsKey(primComKeyOffsetName) Then
                primComKeyOffset = DirectCast(Me.TabPage1.Controls(primComKeyOffsetName), CustomControl.ComboBoxEx)
                primOffset = primComKeyOffset.SelectedItemData
            End If

            ' Row n-1 receives row n's values and then row n receives the saved values of row n-1.
            secComKeyType.SelectedItemData = primType
            comReportType01_SelectionChangeCommitted(secComKeyType, Nothing)
            secComKeyOffset.SelectedItemData = primOffset

            primComKeyType.SelectedItemData = secType
            comReportType01_SelectionChangeCommitted(primComKeyType, Nothing)
            primComKeyOffset.SelectedItemData = secOffset
        End If
    End Sub

    ''' <summary>
    ''' Mirror of btnUp_Click that swaps row n with row n+1. Row 12 is the last row built by the
    ''' constructor, so its button does nothing.
    ''' </summary>
    Private Sub btnDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sPos As Integer
        sPos = CType(sender, CustomControl.fsButton).Tag

        If (sPos < 12) Then
            Dim secPos As Integer = sPos + 1
            Dim secType As CustomControl.KeyboardControl.cButton.enumKeyTypes
            Dim secOffset As Long
            Dim primType As CustomControl.KeyboardControl.cButton.enumKeyTypes
            Dim primOffset As Long

            Dim secComKeyTypeName As String
            Dim secComKeyOffsetName As String
            secComKeyTypeName = "ComKeyType" & secPos.ToString.PadLeft(2, "0"c)
            secComKeyOffsetName = "ComKeyOffset" & secPos.ToString.PadLeft(2, "0"c)

            Dim secComKeyOffset As CustomControl.ComboBoxEx = Nothing
            Dim secComKeyType As CustomControl.ComboBoxEx = Nothing

            If Me.TabPage1.Controls.ContainsKey(secComKeyTypeName) Then
                secComKeyType = DirectCast(Me.TabPage1.Controls(secComKeyTypeName), CustomControl.ComboBoxEx)
                secType = secComKeyType.SelectedItemData
            End If
            If Me.TabPage1.Controls.ContainsKey(secComKeyOffsetName) Then
                secComKeyOffset = DirectCast(Me.TabPage1.Controls(secComKeyOffsetName), CustomControl.ComboBoxEx)
                secOffset = secComKeyOffset.SelectedItemData
            End If

            Dim primComKeyTypeName As String
            Dim primComKeyOffsetName As String
            primComKeyTypeName = "ComKeyType" & sPos.ToString.PadLeft(2, "0"c)
            primComKeyOffsetName = "ComKeyOffset" & sPos.ToString.PadLeft(2, "0"c)

            Dim primComKeyOffset As CustomControl.ComboBoxEx = Nothing
            Dim primComKeyType As CustomControl.ComboBoxEx = Nothing

            If Me.TabPage1.Controls.ContainsKey(primComKeyTypeName) Then
                primComKeyType = DirectCast(Me.TabPage1.Controls(primComKeyTypeName), CustomControl.ComboBoxEx)
                primType = primComKeyType.SelectedItemData
            End If
            If Me.TabPage1.Controls.ContainsKey(primComKeyOffsetName) Then
                primComKeyOffset = DirectCast(Me.TabPage1.Controls(primComKeyOffsetName), CustomControl.ComboBoxEx)
                primOffset = primComKeyOffset.SelectedItemData
            End If

            ' The same order applies here: set the type, refill the offset list, then set the
            ' offset, first for the lower row and then for the clicked row.
            secComKeyType.SelectedItemData = primType
            comReportType01_SelectionChangeCommitted(secComKeyType, Nothing)
            secComKeyOffset.SelectedItemData = primOffset

            primComKeyType.SelectedItemData = secType
            comReportType01_SelectionChangeCommitted(primComKeyType, Nothing)
            primComKeyOffset.SelectedItemData = secOffset
        End If
    End Sub
End Class
