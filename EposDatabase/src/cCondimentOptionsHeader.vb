''' <summary>
''' The PLU option lists (CondimentOptionsHeader, by Offset): a list's sections (CondimentOptionsSections) hold
''' rows of buttons (CondimentOptionsDetail), each selling a PLU (KeyOffset) as an option of the main PLU.
''' </summary>
Public Class cCondimentOptionsHeader
    Inherits cRecordset

    ''' <summary>
    ''' Holds the Offset and Description of one option list, copied from whichever recordset row is
    ''' current when InitFromDataBase runs.
    ''' </summary>
    Public Class cCondimentOptionsHeaderRec

        Public m_lOffset As Long
        Public m_szDescription As String = String.Empty

        ''' <summary>
        ''' Reads only the recordset's current row; the caller positions it first and moves it on
        ''' afterwards.
        ''' </summary>
        Public Sub InitFromDataBase(ByVal objRs As cRecordset)
            m_lOffset = objRs.LongValue("Offset")
            m_szDescription = objRs.StringValue("Description")
        End Sub

    End Class

    Public Sub New()
        MyBase.New("CondimentOptionsHeader")
        ' Registered under the PLU options program with the setup form, while its sections and
        ' keys are registered there as linked items.
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramPLUOptions, .Description = "PLU Options", .SetupForm = "frmPLUOptionsSetup", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "Offset"
    End Sub

    ''' <summary>Lists the option lists (ItemData their number), after szNoneText (ItemData 0) when it is given.</summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        ' A separate instance is queried, so any rows this object already has open are left
        ' untouched.
        Dim objRs As New cCondimentOptionsHeader
        objRs.OrderBy = "Offset"
        ' When Find returns False only the none entry, if given, remains, and the recordset is
        ' still closed below.
        If objRs.Find(String.Empty, True) Then
            Do While Not objRs.EOF
                AddComboItem(objCombo.Items, objRs.StringValue("Description"), objRs.LongValue("Offset"))
                objRs.MoveNext()
            Loop
        End If
        objRs.Close()
    End Sub

    ''' <summary>The sections of option list lOffset, in section order, each with its buttons by row and button number.</summary>
    Private Shared Function ReadSections(ByVal szAppPath As String, ByVal lOffset As Long, ByVal iCols As Integer) As List(Of CustomControl.ButtonOptionsList.cButtonOptionsListSection)
        ' Works in two passes, first every section of the list and then each section's buttons, so
        ' only one query is open at a time.
        Dim arrSections As New List(Of CustomControl.ButtonOptionsList.cButtonOptionsListSection)
        Dim objSections As New cCondimentOptionsSections
        Dim objButtons As New cCondimentOptionsDetail
        ' Kept index for index with arrSections, so the second pass can look up each section's
        ' SectionNo by position.
        Dim arrSectionNos As New List(Of Long)
        If objSections.FindList(lOffset) Then
            Do While Not objSections.EOF
                Dim objRec As New cCondimentOptionsSections.cCondimentOptionsSectionsRec
                objRec.InitFromDataBase(objSections)
                Dim objSection As New CustomControl.ButtonOptionsList.cButtonOptionsListSection With {
                    .GroupTitle = objRec.m_szDescription, .BackColour = objSections.ColourValue("BackColour"), .FontName = objSections.StringValue("FontFamily"),
                    .FontSize = objSections.LongValue("FontSize"), .m_bFontBold = objSections.BoolValue("FontBold"), .TextColor = objSections.ColourValue("TextColour"),
                    .ImagePosition = objSections.LongValue("BtnImagePos"), .FreeItems = objRec.m_lFreeItems, .UseSectionCounters = objRec.UseSectionCounters,
                    .OutPutNoWhenChanging = objRec.OutPutNoWhenChanging}
                objSection.SetImageFileName(szAppPath, objSections.StringValue("ImageFileName"))
                arrSections.Add(objSection)
                arrSectionNos.Add(objRec.m_lSectionNo)
                objSections.MoveNext()
            Loop
        End If
        ' Closed before any button query opens.
        objSections.Close()
        For iSection As Integer = 0 To arrSections.Count - 1
            ' Keyed by RowNo, so the buttons of one row gather in one row object and rows are
            ' added in ascending row number; a row number with no kept buttons gives no row, so
            ' rows 1 and 3 become two rows with nothing between.
            Dim colRows As New SortedList
            If objButtons.FindSection(lOffset, arrSectionNos(iSection)) Then
                Do While Not objButtons.EOF
                    Dim lRowNo As Long = objButtons.LongValue("RowNo")
                    Dim lButtonNo As Long = objButtons.LongValue("ButtonNo")
                    ' Buttons numbered past the list's column count are left out, for example
                    ' ButtonNo 5 when iCols is 4; an iCols of 0 or less keeps every button, as
                    ' BuildTree asks.
                    If iCols <= 0 OrElse lButtonNo <= iCols Then
                        If Not colRows.ContainsKey(lRowNo) Then colRows.Add(lRowNo, New CustomControl.ButtonOptionsList.cButtonOptionsListSection.cButtonOptionsRow)
                        CType(colRows(lRowNo), CustomControl.ButtonOptionsList.cButtonOptionsListSection.cButtonOptionsRow).AddButton(ReadButton(szAppPath, objButtons), lButtonNo)
                    End If
                    objButtons.MoveNext()
                Loop
            End If
            ' The one detail recordset is reused, so it is closed after each section before the
            ' next FindSection.
            objButtons.Close()
            For Each objRow As CustomControl.ButtonOptionsList.cButtonOptionsListSection.cButtonOptionsRow In colRows.Values
                arrSections(iSection).AddRow(objRow)
            Next
        Next
        ' Empty when the list has no sections or the section read fails; a section whose button
        ' read fails comes back with no rows.
        Return arrSections
    End Function

    ''' <summary>
    ''' Maps the detail recordset's current row to one option button; KeyOffset fills both m_lOffset
    ''' and KeyOffset, and OverridePLUPrice is BitSet of Flags1 with 1.
    ''' </summary>
    Private Shared Function ReadButton(ByVal szAppPath As String, ByVal objRs As cCondimentOptionsDetail) As CustomControl.ButtonOptionsList.cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem
        Dim objButton As New CustomControl.ButtonOptionsList.cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem With {
            .KeyText = objRs.StringValue("KeyText"), .m_ButtonColour = objRs.ColourValue("KeyColour"), .m_lOffset = objRs.LongValue("KeyOffset"),
            .KeyOffset = objRs.LongValue("KeyOffset"), .m_lKeysRight = objRs.LongValue("KeysRight"), .m_szFontName = objRs.StringValue("FontFamily"),
            .m_iFontSize = objRs.IntValue("FontSize"), .m_bFontBold = objRs.BoolValue("FontBold"), .m_TextColor = objRs.ColourValue("TextColour"),
            .m_iFactor = objRs.IntValue("Factor"), .m_eImagePosition = objRs.LongValue("BtnImagePos"), .m_bDefault = objRs.BoolValue("IsDefault"),
            .OptionsGroup = objRs.StringValue("GroupGUID"), .m_iModifier = objRs.IntValue("Modifier"), .m_dFactorPrice = objRs.DoubleValue("FactorPrice"),
            .OverridePLUPrice = BitSet(objRs.LongValue("Flags1"), 1)}
        ' The stored image file name is handed over with szAppPath for the button to resolve.
        objButton.SetImageFileName(szAppPath, objRs.StringValue("ImageFileName"))
        Return objButton
    End Function

    ''' <summary>
    ''' Fills the till's options screen with option list lOptionsList for PLU lPluNo: its sections, rows and buttons.
    ''' The default buttons start chosen; when the line already has options (colExistingItems, its lines by key), the
    ''' buttons those lines came from (LinkedPluModKey "group GUID:button number") are chosen instead.
    ''' </summary>
    Public Sub BuildList(ByVal szAppPath As String, ByVal objList As CustomControl.ButtonOptionsList, ByVal lOptionsList As Long, ByVal lPluNo As Long, ByVal colExistingItems As Hashtable)
        objList.Clear(False)
        ' Lines that are not cTransItem or have an empty LinkedPluModKey are skipped; the same key
        ' from two lines counts once.
        Dim colChosen As New HashSet(Of String)
        If colExistingItems IsNot Nothing Then
            For Each objLine As Object In colExistingItems.Values
                Dim objItem As cTransItem = TryCast(objLine, cTransItem)
                If objItem IsNot Nothing AndAlso objItem.LinkedPluModKey.Length > 0 Then colChosen.Add(objItem.LinkedPluModKey)
            Next
        End If
        For Each objSection As CustomControl.ButtonOptionsList.cButtonOptionsListSection In ReadSections(szAppPath, lOptionsList, objList.Cols)
            objList.AddSection(objSection)
            ' With no existing options the buttons keep the selection they were read with;
            ' otherwise every button's m_bSelected is overwritten, so a default button not among
            ' the existing lines ends unselected.
            If colChosen.Count = 0 Then Continue For
            For Each objRow As CustomControl.ButtonOptionsList.cButtonOptionsListSection.cButtonOptionsRow In objSection.m_arrRows
                For Each objButton As CustomControl.ButtonOptionsList.cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem In objRow.m_arrCols
                    ' The key is compared exactly, case included: group "A1" with button 3 matches
                    ' only a line whose LinkedPluModKey is "A1:3".
                    objButton.m_bSelected = colChosen.Contains(CStr(objButton.OptionsGroup) & ":" & objButton.m_lButtonNo)
                Next
            Next
        Next
        ' Redrawn once, after every section has been added.
        objList.Refresh()
    End Sub

    ''' <summary>
    ''' Shows option list lOptionsKey in the tree: a node a section, under it a node a button (its text and PLU),
    ''' ticked when the button is chosen by default (lPluNo, the PLU being programmed, does not change the list).
    ''' </summary>
    Public Sub BuildTree(ByVal lOptionsKey As Long, ByVal lPluNo As Long, ByVal objTree As CustomControl.TriStateTreeViewEx)
        objTree.Clear()
        ' An empty app path is passed for the images, and 0 columns so every button is listed.
        For Each objSection As CustomControl.ButtonOptionsList.cButtonOptionsListSection In ReadSections(String.Empty, lOptionsKey, 0)
            ' Section nodes start unticked whatever their buttons hold; the section object is
            ' passed along with its node.
            Dim objSectionNode As TreeNode = objTree.AddTreeNode(objTree.Nodes, CStr(objSection.GroupTitle), 0, CustomControl.CheckBoxState.UnCheckedCheckBox, objSection)
            For Each objRow As CustomControl.ButtonOptionsList.cButtonOptionsListSection.cButtonOptionsRow In objSection.m_arrRows
                For Each objButton As CustomControl.ButtonOptionsList.cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem In objRow.m_arrCols
                    Dim eState As CustomControl.CheckBoxState = If(objButton.m_bDefault, CustomControl.CheckBoxState.CheckedCheckBox, CustomControl.CheckBoxState.UnCheckedCheckBox)
                    ' A button "Ketchup" selling PLU 1203 shows as "Ketchup (1203)", the number
                    ' being m_lOffset, which holds the key's KeyOffset.
                    objTree.AddTreeNode(objSectionNode.Nodes, CStr(objButton.KeyText) & " (" & objButton.m_lOffset & ")", 0, eState, objButton)
                Next
            Next
        Next
        ' Expanded so every button node shows at once.
        objTree.ExpandAll()
    End Sub

End Class
