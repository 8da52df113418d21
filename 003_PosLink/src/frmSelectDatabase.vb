' Shows a popup that lists database files in a rounded list view and returns the user's choice
' through the dialog result and SelectedItem. Most public members pass straight through to
' RoundedListview1, so callers set up columns, rows and display flags before showing the form. On
' load, the form applies DontSelectFirstItem and offers the delete button only when more than one
' row exists. Adding a name builds a cDatabaseFile, appends and selects it, then closes with OK.
' Deleting drops the selected database and removes its row only when the drop reports success.
Option Strict On

Imports EposDatabase
Imports CustomControl.RoundedListview

Public Class frmSelectDatabase
    Inherits frmPopupBase
    ''' <summary>
    ''' Column width is given as a sample string of characters rather than pixels, the row index is
    ''' fixed at 1, and text is near-aligned.
    ''' </summary>
    Public Sub AddCol(ByVal iColNo As Integer, ByVal szWidthChars As String, ByVal szHeaderText As String)
        RoundedListview1.AddCol(iColNo, 1, szWidthChars, StringAlignment.Near, szHeaderText)
    End Sub
    Public Sub AddCol(ByVal iColNo As Integer, ByVal szWidthChars As String, ByVal szHeaderText As String, ByVal eAlign As StringAlignment)
        RoundedListview1.AddCol(iColNo, 1, szWidthChars, eAlign, szHeaderText)
    End Sub
    ''' <summary>
    ''' Unlike AddCol, this lets the caller pick the row number, so one list item can span more than
    ''' one line.
    ''' </summary>
    Public Sub AddCol2(ByVal iColNo As Integer, ByVal iRowNo As Integer, ByVal szWidthChars As String, ByVal szHeaderText As String, ByVal eAlign As StringAlignment)
        RoundedListview1.AddCol(iColNo, iRowNo, szWidthChars, eAlign, szHeaderText)
    End Sub
    Public Sub AutoSetColWidths()
        RoundedListview1.AutoSetColWidths()
    End Sub
    ''' <summary>
    ''' Read only by the Load handler, so it must be set before the form is shown to have any
    ''' effect.
    ''' </summary>
    Private m_bDontSelectFirstItem As Boolean
    Public Property DontSelectFirstItem() As Boolean
        Get
            Return m_bDontSelectFirstItem
        End Get
        Set(ByVal value As Boolean)
            m_bDontSelectFirstItem = value
        End Set
    End Property
    Public Sub AddItem(ByVal exItem As CustomControl.RoundedListview.RoundedListViewItem)
        RoundedListview1.AddItem(exItem)
    End Sub

    Public Sub ItemPadding(ByVal iPad As Integer)
        RoundedListview1.ItemPadding = iPad
    End Sub
    Public Property NoRecordsText() As String
        Get
            Return RoundedListview1.NoRecordsText
        End Get
        Set(ByVal value As String)
            RoundedListview1.NoRecordsText = value
        End Set
    End Property
    Public Property ShowOkCancelKeys() As Boolean
        Get
            Return RoundedListview1.ShowOkCancelKeys
        End Get
        Set(ByVal value As Boolean)
            RoundedListview1.ShowOkCancelKeys = value
        End Set
    End Property
    Public Property ShowHeaders() As Boolean
        Get
            Return RoundedListview1.ShowHeaders
        End Get
        Set(ByVal value As Boolean)
            RoundedListview1.ShowHeaders = value
        End Set
    End Property
    Public Sub AddFooter(ByVal objItem As CustomControl.RoundedListview.RoundedListViewItem)
        RoundedListview1.AddFooterItem(objItem)
    End Sub
    Public Property ShowFooters() As Boolean
        Get
            Return RoundedListview1.ShowFooters
        End Get
        Set(ByVal value As Boolean)
            RoundedListview1.ShowFooters = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the ItemData payload rather than the list item, or Nothing when no row is selected.
    ''' For rows added through the add-new handler the payload is a cDatabaseFile.
    ''' </summary>
    Public Function SelectedItem() As Object
        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
        If objItem IsNot Nothing Then
            Return objItem.ItemData
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Ignores Nothing and selects without scrolling, whereas the SelectedListItem setter uses
    ''' SelectItemFromItem.
    ''' </summary>
    Public Sub SelectItem(ByVal exItem As CustomControl.RoundedListview.RoundedListViewItem)
        If exItem IsNot Nothing Then
            RoundedListview1.SelectItemFromItem_NoScroll(exItem)
        End If
    End Sub
    Public Sub scrollToTop()
        RoundedListview1.ScrollToTop()
    End Sub
    Public Property SelectedListItem() As CustomControl.RoundedListview.RoundedListViewItem
        Get
            Return RoundedListview1.SelectedItem
        End Get
        Set(ByVal value As CustomControl.RoundedListview.RoundedListViewItem)
            RoundedListview1.SelectItemFromItem(value)
        End Set
    End Property
    Public Sub SortCol(ByVal iCol As Integer, ByVal eOrder As CustomControl.RoundedListview.RoundedListViewItem.eSortOrder)
        RoundedListview1.Sort(iCol, eOrder)
    End Sub
    ''' <summary>
    ''' Besides marking the toggle column, this switches the list into MultiToggleMode and sets
    ''' DisableDoubleClick, so choices are read through SelectedItems, which returns the toggled
    ''' rows.
    ''' </summary>
    Public Sub SetToggleCol(ByVal iCol As Integer, ByVal szToggleOn As String, ByVal szToggleOff As String)
        RoundedListview1.SetToggleCol(iCol, szToggleOn, szToggleOff)
        RoundedListview1.MultiToggleMode = True
        RoundedListview1.DisableDoubleClick = True
    End Sub
    Public ReadOnly Property SelectedItems() As System.Collections.ArrayList
        Get
            Return RoundedListview1.GetSelectedToggledItems()
        End Get
    End Property

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Falls back to a timeout of 0 when the global options have not been initialised yet, so
        ' construction never reads options that do not exist.
        If (cGlobalOptions.OptionsInitalized) Then
            Me.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        Else
            Me.AutoCloseTimeOut = 0
        End If
        ' Two default columns are created with pixel widths of 60 and 600 and empty headers. The
        ' add-new handler writes the database name into column 1, row 1.
        RoundedListview1.AddCol(1, 1, 60, StringAlignment.Near, "")
        RoundedListview1.AddCol(2, 1, 600, StringAlignment.Near, "")

        ' Add any initialization after the InitializeComponent() call.
        If (gblOptions.cThisECR IsNot Nothing) Then
            Me.RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eFlgNoSound)
        End If
        Me.RoundedListview1.ItemPadding = 10
    End Sub

    Private m_objButtonSelectedItem As CustomControl.RoundedListview.RoundedListViewItem = Nothing

#Region " Events "

    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        CloseForm(System.Windows.Forms.DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' A double-click on empty space (e.Item is Nothing) is ignored. A hit closes with OK, and the
    ''' caller then reads the row through SelectedItem.
    ''' </summary>
    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        If e.Item IsNot Nothing Then
            CloseForm(System.Windows.Forms.DialogResult.OK)
        End If
    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        CloseForm(System.Windows.Forms.DialogResult.OK)
    End Sub

    Private Sub frmListSelection_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If DontSelectFirstItem Then
            RoundedListview1.unselectAll()
        End If
        ' The delete button is offered only when at least two rows are listed. For example, with
        ' one database listed, no delete button appears. The count is taken once, at load.
        If (RoundedListview1.Items.Count > 1) Then
            Me.WantDeleteButton = True
        End If

    End Sub

    Public Sub SizeToCols(ByVal iColNo As Integer)
        RoundedListview1.SizeToCols(iColNo)
    End Sub
#End Region
    Private Sub frmListSelection_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        CloseForm(DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' A cancelled or empty entry leaves the list unchanged and the form open. A non-empty name
    ''' becomes a cDatabaseFile with the current DatabaseType, which is added, selected, and
    ''' returned through an OK close. No database is created here; only the list entry is built.
    ''' </summary>
    Private Sub frmSelectDatabase_OnAddNewPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnAddNewPressed
        Dim bAdd As Boolean = False
        Dim frmGetString As New frmAlphaEntry("Enter Database Name", EposDatabase.cMagCardConfig.eNumCardTypes.None, 30, False, False, True, False)
        frmGetString.ShowDialog(Me)
        If (frmGetString.DialogResult = DialogResult.OK) Then
            If frmGetString.ReturnString.Length > 0 Then
                Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
                Dim sDBFile As New EposDatabase.cRecordset.cDatabaseFile
                sDBFile.m_eType = EposDatabase.cRecordset.DatabaseType
                sDBFile.m_szFileName = frmGetString.ReturnString

                objItem.ItemData = sDBFile
                objItem.SetItem(1, 1, sDBFile.m_szFileName)

                Me.AddItem(objItem)
                RoundedListview1.SelectItemFromItem(objItem)
                bAdd = True
            End If
        End If
        ' The entry form is closed and disposed before this form closes, so it does not outlive
        ' the dialog.
        frmGetString.Close()
        frmGetString.Dispose()
        If (bAdd) Then
            CloseForm(DialogResult.OK)
        End If

    End Sub

    ''' <summary>
    ''' If ItemData holds a type other than cDatabaseFile, CType throws. A Nothing payload is
    ''' skipped. When DropDatabase returns False, the row stays listed and nothing is reported.
    ''' </summary>
    Private Sub frmSelectDatabase_OnDeleteButtonPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnDeleteButtonPressed
        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
        If (objItem IsNot Nothing) Then
            Dim sDBInfo As EposDatabase.cRecordset.cDatabaseFile = CType(objItem.ItemData, EposDatabase.cRecordset.cDatabaseFile)
            If (sDBInfo IsNot Nothing) Then
                Dim bz As New EposDatabase.cRecordset
                If (bz.DropDatabase(sDBInfo.m_szFileName)) Then
                    'Success
                    RoundedListview1.RemoveItem(objItem)
                    ' Repaints the list so the removed row disappears at once.
                    RoundedListview1.SafeInvalidate()
                End If
            End If
        End If
    End Sub
End Class
