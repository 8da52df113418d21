' Lets the user pick a program from every configured database type and, when asked for, then a
' record (an offset) inside that program, using one rounded list view that InitList refills for
' the current mode. OK, double-click, the list's OK key and the keyboard's Enter all pass the
' chosen item into the selected-program and selected-offset fields. The form then either switches
' to offset mode or closes the popup with OK. Cancel steps back from offsets to programs unless
' CancelQuits is set. Sort column, sort order, top row and selected row are kept separately for
' each mode, so switching back and forth restores the view. In offset mode a filter field and
' value narrow the list, Add New proposes a next number, and Delete removes a record through the
' program's setup form; callers set SelectedProgram, CurrentMode and the view properties before
' InitList and read SelectedOffset and SelectedItemData2 afterwards.
Option Strict On
Option Explicit On

Imports System.Threading
Imports System.Runtime.InteropServices

Imports CustomControl
Imports EposDatabase

''' <summary>
''' Inherits the popup base, whose Add New, Delete and OK events are handled below and whose
''' WantAddNewButton and WantDeleteButton switches this form turns on and off as the mode and
''' selection change.
''' </summary>
Public Class frmSelectProgram
	Inherits frmPopupBase
	''' <summary>
	''' eSelectProgram lists programs and eSelectOffset lists the records of m_objSelectedProg;
	''' InitList, the OK and Cancel handlers and OnSort all branch on this value.
	''' </summary>
	Public Enum eMode
		eSelectProgram
		eSelectOffset
	End Enum
	''' <summary>The list's columns, numbered as AddCol adds them.</summary>
	Public Enum ProgramColumns
		eNumber = 1
		eDescription = 2
	End Enum

	''' <summary>
	''' Program chosen in program mode or set by the caller; offset mode lists its records, and Add
	''' New and Delete use its limits and flags.
	''' </summary>
	Private m_objSelectedProg As EposDatabase.cRecordset.cProgInfo
	Private m_eCurrentMode As eMode
	''' <summary>
	''' When True, offset lists and filter fields come from cClerk, limited by ClerkSecurityLevel,
	''' instead of from the matched recordset.
	''' </summary>
	Private m_bUserClerkSelection As Boolean = False
	Private m_lClerkSecurityLevel As Long

	''' <summary>
	''' Stays -1 until the user picks a record or Add New accepts a number; a record whose ItemData
	''' cannot be converted to Long gives 0.
	''' </summary>
	Private m_lSelectedOffset As Long = -1
	''' <summary>
	''' ItemData2 of the chosen record, passed on unchanged; StringItemData exposes it only when it
	''' is a String.
	''' </summary>
	Private m_objSelectedItemData2 As Object = Nothing
	''' <summary>
	''' Recordset instance whose program matched in offset mode; Add New, the filter combo and the
	''' filter button use it, so they depend on InitList having run in offset mode.
	''' </summary>
	Private m_CurrentRecSet As cRecordset
	''' <summary>
	''' When False, choosing a program closes the form at once and offset mode is never entered from
	''' the list.
	''' </summary>
	Private m_bWantSelectOffset As Boolean
	'Holds sort order for program list and offset list
	Private m_Prog_ListSortCol As Integer
	Private m_Prog_ListSortOrder As CustomControl.RoundedListview.RoundedListViewItem.eSortOrder
	''' <summary>
	''' Top row and selected row saved when leaving the program list, restored by InitList on
	''' return.
	''' </summary>
	Private m_Prog_ListTopIndex As Long
	Private m_Prog_ListSelectedIndex As Long
	Private m_Prog_OffsetSortCol As Integer
	Private m_Prog_OffsetSortOrder As CustomControl.RoundedListview.RoundedListViewItem.eSortOrder
	''' <summary>
	''' Offset-mode counterparts, saved on every record choice and restored only when the rebuilt
	''' list still has that index.
	''' </summary>
	Private m_Prog_OffsetTopIndex As Long
	Private m_Prog_OffsetSelectedIndex As Long

    ''' <summary>
    ''' Field name and value of the active filter; empty strings mean no filter. The value is handed
    ''' on through CStr, so it must convert to a String.
    ''' </summary>
    Private m_szFilterField As String = String.Empty
    Private m_objFilterVal As Object = String.Empty
    ''' <summary>
    ''' Owner window for the entry, message and confirmation dialogs this form opens.
    ''' </summary>
    Private m_objMainForm As Form

    ''' <summary>
    ''' When True, Cancel closes with DialogResult.Cancel even in offset mode instead of returning
    ''' to the program list.
    ''' </summary>
    Private m_bCancelQuits As Boolean
    Private m_bHideDeleteButton As Boolean
    Private m_bHideAddNewButton As Boolean

    ''' <summary>
    ''' Raised only after a record has been deleted successfully and its row removed, carrying the
    ''' deleted offset.
    ''' </summary>
    Public Event OnDelete(sender As Object, e As SelectProgramEventArgs)
    ''' <summary>
    ''' Carries a program info object and a Long; OnDelete passes the deleted offset, while
    ''' OnBeforeInitList passes the matched program number.
    ''' </summary>
    Public Class SelectProgramEventArgs
        Inherits EventArgs

        Private m_eProgNo As EposDatabase.cRecordset.cProgInfo
        Private m_lOffset As Long
        Public ReadOnly Property ProgNo() As EposDatabase.cRecordset.cProgInfo
            Get
                Return m_eProgNo
            End Get
        End Property
        Public ReadOnly Property Offset() As Long
            Get
                Return m_lOffset
            End Get
        End Property
        Public Sub New(ByVal eProgNo As EposDatabase.cRecordset.cProgInfo, ByVal lOffset As Long)
            m_lOffset = lOffset
            m_eProgNo = eProgNo
        End Sub

    End Class

    ''' <summary>
    ''' Raised in offset mode just before the list view is filled, so a handler can prepare the view
    ''' for that program.
    ''' </summary>
    Public Event OnBeforeInitList(sender As Object, e As SelectProgramEventArgs)

    Public Property CancelQuits() As Boolean
        Get
            Return m_bCancelQuits
        End Get
        Set(ByVal value As Boolean)
            m_bCancelQuits = value
        End Set
    End Property

    ''' <summary>
    ''' Setting True turns the Delete button off at once; setting False does not turn it back on,
    ''' which only happens on the next InitList or selection change.
    ''' </summary>
    Public Property HideDeleteButton() As Boolean
        Get
            Return m_bHideDeleteButton
        End Get
        Set(ByVal value As Boolean)
            m_bHideDeleteButton = value
            If m_bHideDeleteButton = True Then
                WantDeleteButton = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setting True turns Add New off at once; setting False leaves it off until InitList decides
    ''' again.
    ''' </summary>
    Public Property HideAddNewButton() As Boolean
        Get
            Return m_bHideAddNewButton
        End Get
        Set(ByVal value As Boolean)
            m_bHideAddNewButton = value
            If m_bHideAddNewButton = True Then
                WantAddNewButton = False
            End If
        End Set
    End Property

    Public Property CurrentMode() As eMode
        Get
            Return m_eCurrentMode
        End Get
        Set(ByVal value As eMode)
            m_eCurrentMode = value
        End Set
    End Property

	''' <summary>
	''' Sets only the owner form; it adds no columns, title or filter image and leaves
	''' m_bWantSelectOffset False, so choosing a program closes the form directly.
	''' </summary>
	Public Sub New(ByVal objMainForm As Form)

		' This call is required by the Windows Form Designer.
		InitializeComponent()
		SetControlFonts()
        m_objMainForm = objMainForm

		' Add any initialization after the InitializeComponent() call.

	End Sub

    Public Sub New(ByVal bWantSelectOffset As Boolean, ByVal objMainForm As Form)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        SetControlFonts()
        m_objMainForm = objMainForm


        ' A filter image that fails to load is ignored and the button simply shows no picture.
        Try
            btnFilter.Image = CustomControl.cImageCache.LoadResource(My.Resources.Filter)
        Catch ex As Exception
        End Try
        Title = cUsrTxt.Txt("Select Program")
        m_bWantSelectOffset = bWantSelectOffset
        RoundedListview1.MultiSelectMode = False
        ' Column 1 holds the number and column 2 the description, matching ProgramColumns;
        ' InitList sets these widths again after any sort.
        RoundedListview1.AddCol(1, 1, 90, StringAlignment.Near, cUsrTxt.Txt("Num"))
        RoundedListview1.AddCol(2, 1, 600, StringAlignment.Near, cUsrTxt.Txt("Description"))
        RoundedListview1.ItemPadding = 10
        RoundedListview1.UseFilteredSearch = True
        ' Button sounds follow the terminal flag only when the current terminal record is loaded;
        ' otherwise the controls keep their default.
        If (Not mainModule.gblOptions.cThisECR Is Nothing) Then
            RoundedListview1.BeepDisabled = mainModule.gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.Flag_NoButtonSounds)
            OnScreenKeyboard1.BeepDisabled = mainModule.gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.Flag_NoButtonSounds)
        End If

        ' Keys typed on the screen keyboard go to the list, which with UseFilteredSearch narrows
        ' on its search column.
        OnScreenKeyboard1.FocusControl = RoundedListview1
    End Sub

    Public Property ClerkSecurityLevel() As Long
        Get
            Return m_lClerkSecurityLevel
        End Get
        Set(value As Long)
            m_lClerkSecurityLevel = value
        End Set
    End Property

    Public Property UserClerkSelection() As Boolean
        Get
            Return m_bUserClerkSelection
        End Get
        Set(ByVal value As Boolean)
            m_bUserClerkSelection = value
        End Set
    End Property

    ''' <summary>
    ''' Clears the list and rebuilds it for the current mode; in offset mode with no selected
    ''' program it only clears.
    ''' </summary>
    Public Sub InitList()
        RoundedListview1.ClearItems()
        Select Case m_eCurrentMode
            Case eMode.eSelectProgram
                WantAddNewButton = False
                WantDeleteButton = False
                btnFilter.Visible = False
                comFilterField.Visible = False
                comFilterValue.Visible = False
                ' Programs from all database types go into one SortedList, so they come out in key
                ' order whichever type added them.
                Dim htProgs As New SortedList
                Dim objRecordSet As cRecordset
                Dim szKey As String = String.Empty
                Dim CurrentItem As System.Collections.DictionaryEntry
                Dim objRoundedListViewItem As RoundedListview.RoundedListViewItem
                Dim objProgInfo As cRecordset.cProgInfo
                Title = cUsrTxt.Txt("Select Program")
                For Each eType As Type In mainModule.gblOptions.arrDataBaseTypes
                    ' Each database type is instantiated only to ask it for its programs;
                    ' AddProgItem adds them into the shared list.
                    objRecordSet = CType(System.Activator.CreateInstance(eType.UnderlyingSystemType), cRecordset)
                    objRecordSet.AddProgItem(htProgs, False, 0)
                Next
                szKey = String.Empty
                For Each CurrentItem In htProgs
                    objRoundedListViewItem = CType(CurrentItem.Value, RoundedListview.RoundedListViewItem)
                    objProgInfo = CType(objRoundedListViewItem.ItemData, cRecordset.cProgInfo)
                    ' Only programs whose setup form name resolves to a form type in this assembly
                    ' are listed; entries without a name or with an unknown form are left out.
                    If objProgInfo.SetupForm.Length > 0 Then
                        If Not GetFormType(objProgInfo.SetupForm) Is Nothing Then
                            RoundedListview1.AddItem(objRoundedListViewItem)
                        Else
                            'Happens on new entry
                            Thread.Sleep(0)
                        End If
                    End If
                Next CurrentItem
                ' A sort column of 0 means no sort was chosen, so the SortedList key order is
                ' kept.
                If m_Prog_ListSortCol > 0 Then
                    RoundedListview1.Sort(m_Prog_ListSortCol, m_Prog_ListSortOrder)
                End If
                RoundedListview1.SetColSize(1, 90)
                RoundedListview1.SetColSize(2, 600)

                ' Restores the row and scroll position saved when the user moved on to offsets.
                RoundedListview1.SelectedIndex = CInt(m_Prog_ListSelectedIndex)
                RoundedListview1.TopIndex = m_Prog_ListTopIndex

                RoundedListview1.Refresh()

            Case eMode.eSelectOffset

                ' With no program selected the list stays empty and the buttons keep their
                ' previous state.
                If Not m_objSelectedProg Is Nothing Then
                    Dim dbType As Type
                    Dim objRecordSet As cRecordset
                    Dim objProgInfoCol As EposDatabase.cCollection
                    Dim objProgInfo As cRecordset.cProgInfo
                    For Each dbType In mainModule.gblOptions.arrDataBaseTypes
                        objRecordSet = CType(System.Activator.CreateInstance(dbType.UnderlyingSystemType), cRecordset)

                        objProgInfoCol = objRecordSet.ProgramInfo
                        If Not objProgInfoCol Is Nothing Then
                            For Each objProgInfo In objProgInfoCol.Items
                                ' Linked entries are skipped; a non-linked program info with the
                                ' same program number decides which recordset builds the list.
                                If objProgInfo.LinkedItem = False AndAlso objProgInfo.ProgramNo = m_objSelectedProg.ProgramNo Then
                                    ' The Exit For below leaves only the inner loop, so the
                                    ' remaining database types are still scanned and a later match
                                    ' would run this block again.
                                    m_CurrentRecSet = objRecordSet


                                    Dim objFilterField As cFilterField
									Dim iSelectID As Integer
									Dim bFilterExists As Boolean = False
                                    ' iNoneCount tracks the index the next combo item will get, so
                                    ' it gives the index of a matching field directly.
                                    Dim iNoneCount As Integer = 0
                                    'populate filters combobox
                                    comFilterField.Items.Clear()
                                    comFilterValue.Items.Clear()
                                    Dim objComboItem As CustomControl.ComboBoxExItem
                                    If UserClerkSelection Then
                                        Dim pClerk As New cClerk
                                        If Not pClerk.ClerkFilterFields Is Nothing Then
                                            For Each objFilterField In pClerk.ClerkFilterFields

                                                ' The <<NONE>> entry, whose ItemData is Nothing, is
                                                ' inserted before the first field, so a source
                                                ' without filter fields leaves the combo empty and
                                                ' the filter controls hidden.
                                                If comFilterField.Items.Count = 0 Then
                                                    objComboItem = New CustomControl.ComboBoxExItem()
                                                    objComboItem.SetItem(1, cUsrTxt.Txt("<<NONE>>"))
                                                    objComboItem.ItemData = Nothing
                                                    comFilterField.Items.Add(objComboItem)
                                                    iNoneCount = iNoneCount + 1
                                                End If
                                                ' add
                                                objComboItem = New CustomControl.ComboBoxExItem()
                                                objComboItem.SetItem(1, objFilterField.m_szDesc)
                                                objComboItem.ItemData = objFilterField
                                                comFilterField.Items.Add(objComboItem)
                                                ' Worked example: with fields A and B and a saved
                                                ' filter on B, <<NONE>> is index 0 and A index 1;
                                                ' iNoneCount is 2 when B is added, so index 2 is
                                                ' selected.
                                                If m_szFilterField = objFilterField.m_szFieldName Then
                                                    bFilterExists = True
                                                    iSelectID = iNoneCount
                                                    comFilterField.SelectedIndex = iSelectID
                                                End If
                                                iNoneCount = iNoneCount + 1
                                            Next
                                        End If
                                    Else
                                        ' Same combo building as the clerk branch, but from the
                                        ' filter fields of the matched recordset.
                                        If Not m_CurrentRecSet.FilterFields Is Nothing Then
                                            For Each objFilterField In m_CurrentRecSet.FilterFields

                                                If comFilterField.Items.Count = 0 Then
                                                    objComboItem = New CustomControl.ComboBoxExItem()
                                                    objComboItem.SetItem(1, cUsrTxt.Txt("<<NONE>>"))
                                                    objComboItem.ItemData = Nothing
                                                    comFilterField.Items.Add(objComboItem)
                                                    iNoneCount = iNoneCount + 1
                                                End If
                                                ' add
                                                objComboItem = New CustomControl.ComboBoxExItem()
                                                objComboItem.SetItem(1, objFilterField.m_szDesc)
                                                objComboItem.ItemData = objFilterField
                                                comFilterField.Items.Add(objComboItem)
                                                If m_szFilterField = objFilterField.m_szFieldName Then
                                                    bFilterExists = True
                                                    iSelectID = iNoneCount
                                                    comFilterField.SelectedIndex = iSelectID
                                                End If
                                                iNoneCount = iNoneCount + 1
                                            Next
                                        End If
                                    End If

									' A saved filter field that this source does not offer is
									' dropped together with its value, so the list is built
									' unfiltered.
									If bFilterExists Then
										' set the value if previously set
										comFilterField.SelectedItemData = m_szFilterField
										comFilterValue.SelectedItemData = m_objFilterVal
									Else
										m_szFilterField = String.Empty
										m_objFilterVal = String.Empty
                                    End If


                                    RoundedListview1.SetColSize(1, 90)
									RoundedListview1.SetColSize(2, 600)
									' Handlers get the selected program info and the matched
									' program number before the view is filled.
									RaiseEvent OnBeforeInitList(Me, New SelectProgramEventArgs(m_objSelectedProg, objProgInfo.ProgramNo))
                                    ' Clerk selection lists records through cClerk at
                                    ' ClerkSecurityLevel; otherwise the recordset fills the view
                                    ' itself. Both receive the filter field and value, which are
                                    ' empty when no filter applies.
                                    If UserClerkSelection Then
                                        Dim cClerk As New EposDatabase.cClerk
                                        cClerk.InitProgramViewWithSecurity(RoundedListview1, objProgInfo.ProgramNo, m_szFilterField, CStr(m_objFilterVal), mainModule.gblOptions.szAppPath, ClerkSecurityLevel)
                                    Else
                                        m_CurrentRecSet.InitProgramView(RoundedListview1, objProgInfo.ProgramNo, m_szFilterField, CStr(m_objFilterVal), mainModule.gblOptions.szAppPath)

                                    End If
                                    Exit For
                                End If
                            Next
                        End If
                        Continue For
                    Next
                    Title = cUsrTxt.Txt("Select") & " " & m_objSelectedProg.Description

                    ' Offset mode has its own saved sort, independent of the program list's sort.
                    If m_Prog_OffsetSortCol > 0 Then
                        RoundedListview1.Sort(m_Prog_OffsetSortCol, m_Prog_OffsetSortOrder)
                    End If

                    ' The saved offset index can lie beyond the rebuilt list, for example after a
                    ' delete or a filter change; then the first row is selected and shown.
                    If RoundedListview1.HasIndex(CInt(m_Prog_OffsetSelectedIndex)) Then
                        RoundedListview1.SelectedIndex = CInt(m_Prog_OffsetSelectedIndex)
                        RoundedListview1.TopIndex = m_Prog_OffsetTopIndex
                    Else
                        'JIC
                        RoundedListview1.SelectedIndex = 0
                        RoundedListview1.TopIndex = 0
                    End If
                    RoundedListview1.Refresh()
                    ' All optional controls are hidden first and then turned on again only for
                    ' programs that have offsets.
                    WantAddNewButton = False
                    btnFilter.Visible = False
                    comFilterField.Visible = False
                    comFilterValue.Visible = False
					If Not m_objSelectedProg Is Nothing AndAlso m_objSelectedProg.HasOffsets Then
                        ' Add New needs the program to allow additions and the caller not to have
                        ' hidden the button.
                        If m_objSelectedProg.CanAddTo AndAlso (m_bHideAddNewButton = False) Then
                            WantAddNewButton = True
                        End If
                        ' Delete is offered only when there is at least one row, the program
                        ' allows deletion and the caller has not hidden the button.
                        If RoundedListview1.ItemsCount > 0 Then
                            If m_objSelectedProg.CanDelete Then
                                If (m_bHideDeleteButton = False) Then
                                    WantDeleteButton = True
                                Else
                                    WantDeleteButton = False
                                End If
                            Else
                                WantDeleteButton = False
                            End If
                        Else
                            WantDeleteButton = False
                        End If
                        ' The filter controls appear only when the combo received entries, that is
                        ' when the source has filter fields.
                        If comFilterField.Items.Count > 0 Then
                            btnFilter.Visible = True
                            comFilterField.Visible = True
                            comFilterValue.Visible = True
                        End If
                    End If
                End If

        End Select

    End Sub

    ''' <summary>
    ''' The sort and position properties let a caller keep the list view after the dialog closes and
    ''' give it to the next instance before InitList.
    ''' </summary>
    Public Property ListSortCol() As Integer
        Get
            Return m_Prog_ListSortCol

        End Get
        Set(ByVal value As Integer)
            m_Prog_ListSortCol = value
        End Set
    End Property
    Public Property ListSortOrder() As CustomControl.RoundedListview.RoundedListViewItem.eSortOrder
        Get
            Return m_Prog_ListSortOrder
        End Get
        Set(ByVal value As CustomControl.RoundedListview.RoundedListViewItem.eSortOrder)
            m_Prog_ListSortOrder = value
        End Set
    End Property
    Public Property OffsetSortCol() As Integer
        Get
            Return m_Prog_OffsetSortCol

        End Get
        Set(ByVal value As Integer)
            m_Prog_OffsetSortCol = value
        End Set
    End Property
    Public Property OffsetSortOrder() As CustomControl.RoundedListview.RoundedListViewItem.eSortOrder
        Get
            Return m_Prog_OffsetSortOrder
        End Get
        Set(ByVal value As CustomControl.RoundedListview.RoundedListViewItem.eSortOrder)
            m_Prog_OffsetSortOrder = value
        End Set
    End Property
    Public Property OffsetTopIndex() As Long
        Get
            Return m_Prog_OffsetTopIndex
        End Get
        Set(ByVal value As Long)
            m_Prog_OffsetTopIndex = value
        End Set
    End Property
    Public Property ListTopIndex() As Long
        Get
            Return m_Prog_ListTopIndex
        End Get
        Set(ByVal value As Long)
            m_Prog_ListTopIndex = value
        End Set
    End Property
    Public Property FilterField() As String
        Get
            Return m_szFilterField
        End Get
        Set(ByVal value As String)
            m_szFilterField = value
        End Set
    End Property
    Public Property FilterVal() As Object
        Get
            Return m_objFilterVal
        End Get
        Set(ByVal value As Object)
            m_objFilterVal = value
        End Set
    End Property
    Public Property OffsetSelectedIndex() As Long
        Get
            Return m_Prog_OffsetSelectedIndex
        End Get
        Set(ByVal value As Long)
            m_Prog_OffsetSelectedIndex = value
        End Set
    End Property
    ''' <summary>
    ''' Passes through to the list view's incremental search column; OnSort sets it to the sorted
    ''' column.
    ''' </summary>
    Public Property SearchCol() As Integer
        Get
            Return RoundedListview1.SearchCol
        End Get
        Set(ByVal value As Integer)
            RoundedListview1.SearchCol = value
        End Set
    End Property
    Public Property ListSelectedIndex() As Long
        Get
            Return m_Prog_ListSelectedIndex
        End Get
        Set(ByVal value As Long)
            m_Prog_ListSelectedIndex = value
        End Set
    End Property
    Public Property SelectedProgram() As EposDatabase.cRecordset.cProgInfo
        Get
            Return m_objSelectedProg
        End Get
        Set(ByVal value As EposDatabase.cRecordset.cProgInfo)
            m_objSelectedProg = value
        End Set
    End Property

    ''' <summary>
    ''' Gives the chosen record's ItemData2 as a String, or an empty string when it is Nothing or of
    ''' another type.
    ''' </summary>
    Public ReadOnly Property StringItemData() As String
        Get
            Dim szReturn As String = String.Empty
            If Not m_objSelectedItemData2 Is Nothing AndAlso TypeOf m_objSelectedItemData2 Is String Then
                Try
                    szReturn = CStr(m_objSelectedItemData2)
                Catch ex As Exception
                End Try
            End If
            If szReturn Is Nothing Then
                Return String.Empty
            End If
            Return szReturn
        End Get
    End Property

    Public Property SelectedOffset() As Long
		Get
			Return m_lSelectedOffset
		End Get
		Set(ByVal value As Long)
			m_lSelectedOffset = value
		End Set
	End Property

    Public Property SelectedItemData2() As Object
        Get
            Return m_objSelectedItemData2
        End Get
        Set(ByVal value As Object)
            m_objSelectedItemData2 = value
        End Set
    End Property

    Private Sub frmSelectProgram_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		RoundedListview1.Focus()
	End Sub


    ''' <summary>
    ''' Proposes the next free number, lets the user edit it, checks it against MaxEntrys and closes
    ''' with OK, returning the number as SelectedOffset.
    ''' </summary>
    Private Sub frmSelectProgram_OnAddNewPressed(sender As Object, e As EventArgs) Handles MyBase.OnAddNewPressed
        Dim lNextNo As Long = 0
        ' Programs without an offset field close with OK straight away, and SelectedOffset keeps
        ' its current value.
        If m_CurrentRecSet.OffsetField.Length > 0 Then
            Try
                ' Any failure while reading the next number proposes 0 instead.
                lNextNo = m_CurrentRecSet.NextNo(m_CurrentRecSet.OffsetField, m_objSelectedProg.szWhereClause)
            Catch
                lNextNo = 0
            End Try
            ' Worked example: MaxEntrys 50 and NextNo 51 means every number is used, so 0 is
            ' proposed; MaxEntrys 0 means no limit is checked.
            If m_objSelectedProg.MaxEntrys > 0 AndAlso lNextNo > m_objSelectedProg.MaxEntrys Then
                lNextNo = 0
            End If
            ' Entry form for up to 8 digits, prefilled with the proposed number.
            Dim objEntryform As New frmEntry(cUsrTxt.Txt("Next Number"), cMagCardConfig.eNumCardTypes.No7LenNumberOnly, 8, False, False, String.Empty)
            objEntryform.Text = CStr(lNextNo)
            objEntryform.StartPosition = FormStartPosition.CenterParent
            objEntryform.ShowDialog(m_objMainForm)

            ' A cancelled entry gives 0, which keeps this form open.
            If objEntryform.DialogResult = DialogResult.OK Then
                lNextNo = objEntryform.LongValue
            Else
                lNextNo = 0
            End If
            objEntryform.Dispose()
            objEntryform = Nothing
            ' A typed number above the limit shows an error and is discarded; like 0 or a
            ' cancelled entry, it leaves the form open for another choice.
            If lNextNo > 0 AndAlso m_objSelectedProg.MaxEntrys > 0 AndAlso lNextNo > m_objSelectedProg.MaxEntrys Then
                Dim objMsgBox As New frmMsgBox("Error", "Max Number Is " & CStr(m_objSelectedProg.MaxEntrys))
                objMsgBox.initOK()
                objMsgBox.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                objMsgBox.ShowDialog(m_objMainForm)
                objMsgBox.Dispose()
                lNextNo = 0
            End If
            If lNextNo > 0 Then
                m_lSelectedOffset = lNextNo
                CloseForm(Windows.Forms.DialogResult.OK)
            End If
        Else
            CloseForm(Windows.Forms.DialogResult.OK)
        End If


    End Sub
    ''' <summary>
    ''' Asks for confirmation, then lets the program's setup form delete the record selected in the
    ''' list.
    ''' </summary>
    Private Sub frmSelectProgram_OnDeleteButtonPressed(sender As Object, e As EventArgs) Handles MyBase.OnDeleteButtonPressed
        'Locate the item
        Dim objRoundedListViewItem As RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
        Dim objProgramForm As frmProgramBase
        If Not m_objSelectedProg Is Nothing AndAlso m_objSelectedProg.HasOffsets AndAlso Not objRoundedListViewItem Is Nothing Then
            ' The setup form instance is created only to perform the delete, and it is closed and
            ' disposed at the end whatever the user answered.
            objProgramForm = GetProgramForm(m_objSelectedProg.SetupForm)
            'Determine the offset 
            If Not objProgramForm Is Nothing Then
                ' The row's column 2, the description, is named in the confirmation text.
                Dim objMsgBox As New frmMsgBox(cUsrTxt.Txt("Delete"), cUsrTxt.Txt("Delete") & " " & objRoundedListViewItem.Item(2, 1).ToString & vbCrLf & cUsrTxt.Txt("Are You Sure") & " ?")
                objMsgBox.initOKCancel()
                objMsgBox.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                objMsgBox.ShowDialog(m_objMainForm)
                Dim eSel As frmPopupBase.eButtonSelected = objMsgBox.ButtonSelected
                objMsgBox.Dispose()


                ' eButton1 is the OK button of the OK/Cancel box; Cancel or the timeout leaves the
                ' record in place.
                If eSel = frmPopupBase.eButtonSelected.eButton1 Then
                    ' Errors during deletion or sending are caught here, leaving the list as it
                    ' was at the point of failure.
                    Try
                        Try
                            If Not objRoundedListViewItem.ItemData Is Nothing Then
                                ' The row's ItemData is the record offset; a value that does not
                                ' convert leaves the setup form's current offset unchanged.
                                objProgramForm.m_lCurrentOffset = CLng(objRoundedListViewItem.ItemData)
                            End If
                        Catch ex As Exception
                        End Try
                        Try
                            If Not objRoundedListViewItem.ItemData2 Is Nothing AndAlso TypeOf objRoundedListViewItem.ItemData2 Is String Then
                                objProgramForm.m_szStringItemData = CStr(objRoundedListViewItem.ItemData2)
                            End If
                        Catch ex As Exception
                        End Try
                        ' The row is removed and OnDelete raised only when DeleteRecord reports
                        ' success.
                        If objProgramForm.DeleteRecord() Then
                            RoundedListview1.RemoveItem(objRoundedListViewItem)
                            RoundedListview1.SafeInvalidate()
                            RaiseEvent OnDelete(Me, New SelectProgramEventArgs(m_objSelectedProg, objProgramForm.m_lCurrentOffset))
                            ' For programs that can be sent, the deletion is passed on through
                            ' frmSendProgram with a one-item list holding the program info.
                            If m_objSelectedProg.CanSend Then
                                Dim objitems As New ArrayList
                                Dim pitm As New RoundedListview.RoundedListViewItem
                                pitm.ItemData = m_objSelectedProg
                                objitems.Add(pitm)
                                Dim objSendProgram As New frmSendProgram(objProgramForm.m_lCurrentOffset, True, objitems, Nothing)
                                objSendProgram.Start()
                                objSendProgram.Dispose()
                            End If
                        End If
                    Catch ex As Exception
                    End Try

                End If

                objProgramForm.Close()
                objProgramForm.Dispose()
                objProgramForm = Nothing
            End If

        End If
    End Sub

    ''' <summary>
    ''' Resolves a setup form name to a type in this assembly, preferring the Mini variant on small
    ''' devices and falling back to the plain name.
    ''' </summary>
    Private Function GetFormType(ByVal szFormName As String) As Type
        ' The namespace prefix is the assembly's simple name, the text before the first comma of
        ' its full name. With a simple name PosLink and form frmX on a small device,
        ' PosLink.frmXMini is tried first and then PosLink.frmX.
        Dim szNamespace As String = Reflection.Assembly.GetExecutingAssembly.FullName.Split(CChar(","))(0)
        szNamespace = Trim(szNamespace)
        If szNamespace.Length > 0 Then
            szNamespace &= "."
        End If

        Dim szSetupForm As String = String.Empty
        If gblOptions.eDeviceMode = enumDeviceMode.eSmallDevice Then
            szSetupForm = szFormName & "Mini"
        Else
            szSetupForm = szFormName
        End If
        Dim objReqObjType As Type = Nothing
        ' The lookup ignores case and returns Nothing instead of throwing when the name is
        ' unknown.
        objReqObjType = Type.GetType(szNamespace & szSetupForm, False, True)
        If objReqObjType Is Nothing AndAlso szFormName <> szSetupForm Then
            objReqObjType = Type.GetType(szNamespace & szFormName, False, True)
        End If
        Return objReqObjType
    End Function

    ''' <summary>
    ''' Creates an instance of the setup form; returns Nothing when the type is unknown, is not a
    ''' frmProgramBase, or fails to construct.
    ''' </summary>
    Private Function GetProgramForm(ByVal szFormName As String) As frmProgramBase
        Dim objPrograMForm As frmProgramBase = Nothing
        Dim objReqObjType As Type = GetFormType(szFormName)
        If Not objReqObjType Is Nothing Then
            Try
                objPrograMForm = CType(System.Activator.CreateInstance(objReqObjType.UnderlyingSystemType), frmProgramBase)
            Catch ex As Exception
            End Try
        End If
        Return objPrograMForm
    End Function


    ''' <summary>
    ''' Handles the popup's OK button with the same steps as OnSelect, except that choosing a
    ''' program without offsets does not save the list position.
    ''' </summary>
    Private Sub frmSelectProgram_OnOKPressed(sender As Object, e As EventArgs) Handles MyBase.OnOKPressed
        Dim objRoundedListViewItem As RoundedListview.RoundedListViewItem
        objRoundedListViewItem = RoundedListview1.SelectedItem
        If objRoundedListViewItem Is Nothing = False Then
            Select Case m_eCurrentMode
                Case eMode.eSelectProgram
                    m_objSelectedProg = CType(objRoundedListViewItem.ItemData, cRecordset.cProgInfo)
                    If m_bWantSelectOffset Then

                        ' Saves the program list position so that Cancel from offset mode can
                        ' restore it, then rebuilds the list for offsets.
                        If m_objSelectedProg.HasOffsets Then
                            m_Prog_ListTopIndex = RoundedListview1.TopIndex
                            m_Prog_ListSelectedIndex = RoundedListview1.SelectedIndex
                            m_eCurrentMode = eMode.eSelectOffset
                            InitList()
                        Else
                            CloseForm(DialogResult.OK)

                        End If
                    Else

                        CloseForm(DialogResult.OK)
                    End If
                Case eMode.eSelectOffset
                    ' Saves the offset list position, then takes the record's offset and ItemData2
                    ' as the result; a non-numeric ItemData gives offset 0.
                    m_Prog_OffsetTopIndex = RoundedListview1.TopIndex
                    m_Prog_OffsetSelectedIndex = RoundedListview1.SelectedIndex
                    m_objSelectedItemData2 = objRoundedListViewItem.ItemData2
                    Try
                        m_lSelectedOffset = CLng(objRoundedListViewItem.ItemData)
                    Catch ex As Exception
                        m_lSelectedOffset = 0
                    End Try
                    CloseForm(DialogResult.OK)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Shared by double-click, the list's OK key and the keyboard's Enter; a Nothing item, such as
    ''' Enter with no row selected, is ignored.
    ''' </summary>
    Private Sub OnSelect(ByVal objItem As RoundedListview.RoundedListViewItem)
        If objItem Is Nothing = False Then
            Select Case m_eCurrentMode
                Case eMode.eSelectProgram
                    m_objSelectedProg = CType(objItem.ItemData, cRecordset.cProgInfo)
                    If m_bWantSelectOffset Then
                        If m_objSelectedProg.HasOffsets Then
                            m_Prog_ListTopIndex = RoundedListview1.TopIndex
                            m_Prog_ListSelectedIndex = RoundedListview1.SelectedIndex
                            m_eCurrentMode = eMode.eSelectOffset
                            InitList()
                        Else
                            m_Prog_ListTopIndex = RoundedListview1.TopIndex
                            m_Prog_ListSelectedIndex = RoundedListview1.SelectedIndex
                            CloseForm(DialogResult.OK)
                        End If
                    Else

                        CloseForm(DialogResult.OK)
                    End If
                Case eMode.eSelectOffset
                    m_Prog_OffsetTopIndex = RoundedListview1.TopIndex
                    m_Prog_OffsetSelectedIndex = RoundedListview1.SelectedIndex
                    m_objSelectedItemData2 = objItem.ItemData2
                    Try
                        m_lSelectedOffset = CLng(objItem.ItemData)
                    Catch ex As Exception
                        m_lSelectedOffset = 0
                    End Try
                    CloseForm(DialogResult.OK)
            End Select
        End If
    End Sub


    ''' <summary>
    ''' Cancel first returns from offsets to the program list, where InitList restores its sort and
    ''' position; in program mode, or with CancelQuits set, it closes with Cancel.
    ''' </summary>
    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        If m_bCancelQuits Then
            CloseForm(DialogResult.Cancel)
            Return
        End If
        If m_eCurrentMode = eMode.eSelectOffset Then
            m_eCurrentMode = eMode.eSelectProgram
            InitList()
        Else
            CloseForm(DialogResult.Cancel)
        End If
	End Sub

    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        OnSelect(e.Item)
	End Sub

    ''' <summary>
    ''' Keeps Delete in step with the selection in offset mode; when the conditions hold but the
    ''' caller hid the button, its state is left as it is.
    ''' </summary>
    Private Sub RoundedListview1_OnItemSelChanged(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemSelChanged
        'No delete button in select a program mode, cannot delete a program from this screen
        If ((Not e.Item Is Nothing) AndAlso (m_eCurrentMode = eMode.eSelectOffset) AndAlso (Not m_objSelectedProg Is Nothing) AndAlso (m_objSelectedProg.HasOffsets) AndAlso (m_objSelectedProg.CanDelete)) Then
            If (m_bHideDeleteButton = False) Then
                WantDeleteButton = True
            End If

        Else
            WantDeleteButton = False
        End If


    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        OnSelect(e.Item)
    End Sub

	Private Sub OnScreenKeyboard1_OnButtonEnter(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles OnScreenKeyboard1.OnButtonEnter
		Dim objRoundedListViewItem As RoundedListview.RoundedListViewItem
		objRoundedListViewItem = RoundedListview1.SelectedItem
        OnSelect(objRoundedListViewItem)

	End Sub
    ''' <summary>
    ''' Choosing a filter field loads that field's distinct values into the value combo and
    ''' reselects the saved value; &lt;&lt;NONE&gt;&gt; clears the value combo and the saved filter.
    ''' </summary>
    Private Sub comFilterField_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comFilterField.SelectedIndexChanged
        Dim objFieldInfo As cFilterField = CType(comFilterField.SelectedItemData, cFilterField)
        If objFieldInfo Is Nothing Then
            comFilterValue.Items.Clear()
            Me.m_objFilterVal = String.Empty
            Me.m_szFilterField = String.Empty
            Return
        End If

        If m_CurrentRecSet Is Nothing = False Then
            m_CurrentRecSet.InitDistinctValues(objFieldInfo, comFilterValue)
            comFilterValue.SelectedItemData = m_objFilterVal

        End If
    End Sub
    ''' <summary>
    ''' Applies the chosen field and value and refills the offset list; without a field, a value or
    ''' a recordset the list is refilled unfiltered. The saved offset sort is not reapplied here.
    ''' </summary>
    Private Sub btnFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilter.Click
        'Set filter values for offsets list
        m_szFilterField = String.Empty
        m_objFilterVal = String.Empty
        Dim objFieldInfo As cFilterField
        objFieldInfo = CType(comFilterField.SelectedItemData, cFilterField)
        If Not objFieldInfo Is Nothing Then
            Dim objValue As Object
            objValue = comFilterValue.SelectedItemData
            If Not objValue Is Nothing Then
                If Not m_CurrentRecSet Is Nothing Then
                    m_szFilterField = objFieldInfo.m_szFieldName

                    m_objFilterVal = objValue

                End If

            End If
        End If
        If UserClerkSelection Then
            Dim cClerk As New EposDatabase.cClerk
            cClerk.InitProgramViewWithSecurity(RoundedListview1, m_objSelectedProg.ProgramNo, m_szFilterField, CStr(m_objFilterVal), mainModule.gblOptions.szAppPath, ClerkSecurityLevel)
        Else
            m_CurrentRecSet.InitProgramView(RoundedListview1, m_objSelectedProg.ProgramNo, m_szFilterField, CStr(m_objFilterVal), mainModule.gblOptions.szAppPath)
        End If
        RoundedListview1.Refresh()

    End Sub
    ''' <summary>
    ''' Stores the sort for the current mode so InitList reapplies it, and makes the sorted column
    ''' the search column.
    ''' </summary>
    Private Sub RoundedListview1_OnSort(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListViewSortArgs) Handles RoundedListview1.OnSort
        Select Case m_eCurrentMode
            Case eMode.eSelectProgram
                m_Prog_ListSortOrder = e.SortOrder
                m_Prog_ListSortCol = e.SortCol
            Case eMode.eSelectOffset
                m_Prog_OffsetSortOrder = e.SortOrder
                m_Prog_OffsetSortCol = e.SortCol
        End Select
        RoundedListview1.SearchCol = e.SortCol
    End Sub


End Class
