' Binds a ListView and its add and delete buttons to one table reached through cRecordset, so a
' set of detail lines can be loaded, edited in the grid and written back. SetCol declares the
' columns, and its field list maps each column number to a table field. LoadListView fills rows
' filtered by the offset fields, and SaveListView updates, inserts and deletes table rows to match
' the grid using the same offsets. Column 1 is the item's own Text and each later column is a
' subitem whose Name is its column number as text, which is the key every getter and setter looks
' up. Host forms supply new rows, edits and computed columns through the three events.
Imports EposDatabase.cUtilities
Imports EposDatabase.cConversionFunctions

Public Class cListHandler
    Inherits Object

    Private WithEvents m_objListView As System.Windows.Forms.ListView
    Private WithEvents m_btnAdd As CustomControl.fsButton
    Private WithEvents m_btnDelete As CustomControl.fsButton

    Private m_objRecordSet As EposDatabase.cRecordset
    ''' <summary>
    ''' Field that orders loaded rows and identifies each line on save. SaveListView reads its value
    ''' from the column whose field name matches it, so this field should be one of the SetCol
    ''' fields.
    ''' </summary>
    Private m_szLineKeyField As String

    ''' <summary>
    ''' Fixed field values, set by LoadListView, that scope every query to the parent record and are
    ''' written into each row inserted on save.
    ''' </summary>
    Private m_arrOffsets() As FieldDef
    ''' <summary>
    ''' Holds one field name per column, with index 0 for column 1. An empty entry marks a column
    ''' that is not stored in the table.
    ''' </summary>
    Private m_arrFields As New ArrayList

    ''' <summary>
    ''' Raised by the add button. The handler assigns the ByRef item, and only a non-Nothing item is
    ''' appended to the list.
    ''' </summary>
    Public Event OnAddRow(ByVal sender As Object, ByVal objListView As System.Windows.Forms.ListView, ByRef objListItem As cListItemRec)
    Public Event OnEditRow(ByVal sender As Object, ByVal objListView As System.Windows.Forms.ListView, ByRef objListItem As ListViewItem)
    ''' <summary>
    ''' Raised while loading for each column with an empty field name, so the handler can fill
    ''' column iCol of the row being built.
    ''' </summary>
    Public Event OnAddCustomField(ByVal sender As Object, ByVal iCol As Integer, ByVal objListView As ListView, ByRef objItem As cListItemRec)

#Region "Start of Class - New"
    ''' <summary>
    ''' Only stores the references. SetCol must define the columns before LoadListView or
    ''' SaveListView has fields to work with.
    ''' </summary>
    Public Sub New(ByVal objRecordSet As EposDatabase.cRecordset, _
                    ByVal szLineKeyField As String, _
                    ByVal objListControl As System.Windows.Forms.ListView, _
                    ByVal btnAdd As CustomControl.fsButton, _
                    ByVal btnDelete As CustomControl.fsButton)
        m_objListView = objListControl
        m_btnAdd = btnAdd
        m_btnDelete = btnDelete

        m_objRecordSet = objRecordSet
        m_szLineKeyField = szLineKeyField
    End Sub
#End Region

#Region "ColValExists - Public Function"
    ''' <summary>
    ''' Returns the first row whose column iCol holds exactly szVal, or Nothing. Column 1 compares
    ''' the item text; other columns need a subitem named with the column number, so rows lacking
    ''' that name never match.
    ''' </summary>
    Public Function ColValExists(ByVal iCol As Integer, ByVal szVal As String) As ListViewItem
        If m_objListView.Items.Count > 0 Then
            For Each objListItem As ListViewItem In m_objListView.Items
                If iCol = 1 Then
                    If objListItem.Text = szVal Then Return objListItem
                Else
                    Dim szKey As String = iCol.ToString
                    If objListItem.SubItems.ContainsKey(szKey) Then
                        If objListItem.SubItems(szKey).Text = szVal Then Return objListItem
                    End If
                End If
            Next
        End If
        Return Nothing
    End Function
#End Region

#Region "SetCol - Public Sub"
    ''' <summary>
    ''' Columns must be given from 1 in rising order, because the ListView column and the field name
    ''' are both appended at the end regardless of iColNo.
    ''' </summary>
    Public Sub SetCol(ByVal iColNo As Integer, _
                       ByVal szDesc As String, _
                       ByVal szFieldName As String, _
                       ByVal iWidth As Integer, _
                       ByVal eAlign As System.Windows.Forms.HorizontalAlignment)

        ' Passing column 1 starts a fresh layout, dropping the old columns and field list.
        If iColNo = 1 Then
            m_objListView.Columns.Clear()
            m_arrFields.Clear()
        End If
        m_objListView.Columns.Add(szDesc, iWidth, eAlign)
        ' Existing rows are cleared because their subitems would no longer line up with the new
        ' columns.
        m_objListView.Items.Clear()
        m_arrFields.Add(szFieldName)
    End Sub
#End Region

#Region "AddListItem - Public Sub"
    Public Sub AddListItem(ByVal objItem As cListItemRec)
        m_objListView.Items.Add(objItem.m_objItem)
    End Sub
    ''' <summary>
    ''' Shortcut for a two-column row: the values go into the column 1 text and a subitem named "2".
    ''' </summary>
    Public Sub AddListItem(ByVal szColVal1 As String, ByVal szColVal2 As String)
        Dim objItem As New cListItemRec
        objItem.AddItem(szColVal1, szColVal2)
        m_objListView.Items.Add(objItem.m_objItem)
    End Sub
#End Region

#Region "GenOffsetWhere - Private Function"
    ''' <summary>
    ''' Builds "field = value" terms joined by AND. For example, offsets ("Site","5",False) and
    ''' ("Code","x'y",True) give "Site = 5 AND Code = 'x''y'". With no offsets it returns an empty
    ''' string, which callers test to leave out the WHERE clause.
    ''' </summary>
    Private Function GenOffsetWhere() As String
        Dim szWhere As String = ""
        If m_arrOffsets IsNot Nothing Then
            For Each objDef As FieldDef In m_arrOffsets
                Dim szApend As String = ""
                If szWhere.Length > 0 Then szWhere &= " AND "
                szWhere &= objDef.m_szFieldName & " = "
                If objDef.m_bString Then szApend = "'"
                ' Single quotes are doubled so a text value stays one quoted literal.
                szWhere &= szApend & objDef.m_szFieldVal.Replace("'", "''") & szApend
            Next
        End If
        Return szWhere
    End Function
#End Region

#Region "Rows - Public ReadOnly Property"
    Public ReadOnly Property Rows() As Integer
        Get
            Return m_objListView.Items.Count
        End Get
    End Property
#End Region

#Region "ClearRows - Public Sub"
    Public Sub ClearRows()
        m_objListView.Items.Clear()
    End Sub
#End Region

#Region "LoadListView - Public Function"
    ''' <summary>
    ''' Replaces the offsets, so they also govern the next SaveListView. Passing Nothing loads every
    ''' row of the table.
    ''' </summary>
    Public Sub LoadListView(ByVal arrOffset() As FieldDef)
        m_arrOffsets = arrOffset

        m_objListView.Items.Clear()
        Dim szWhere As String = GenOffsetWhere()

        Dim szSQL As String = "Select * From " & m_objRecordSet.TableName
        If szWhere.Length > 0 Then
            szSQL &= " Where " & szWhere
        End If

        ' Rows come back in key-field order, which is the order they are shown in.
        If m_objRecordSet.Open(szSQL & " Order By " & m_szLineKeyField, False) = True Then
            Do Until m_objRecordSet.EOF = True
                If m_arrFields.Count > 0 Then
                    Dim iCol As Integer = 1
                    Dim objItem As New cListItemRec
                    For Each szField As String In m_arrFields
                        ' Fields are read in column order, so AddColItem creates subitems in the
                        ' same order as the ListView columns. An empty field name hands the column
                        ' to the OnAddCustomField handler instead.
                        If String.IsNullOrEmpty(szField) = False Then
                            objItem.AddColItem(iCol, CStr(m_objRecordSet.Fields(szField)))
                        Else
                            'Raise Event On Add Custom Field
                            RaiseEvent OnAddCustomField(Me, iCol, m_objListView, objItem)
                        End If
                        iCol += 1
                    Next
                    AddListItem(objItem)
                End If
                m_objRecordSet.MoveNext()
            Loop
        End If
        m_objRecordSet.Close()
    End Sub
#End Region

#Region "GetList - Public Function"
    ''' <summary>
    ''' Returns one pair per row, taken from columns iCol1 and iCol2. When the list is empty the
    ''' result is Nothing rather than an empty array.
    ''' </summary>
    Public Function GetList(ByVal iCol1 As Integer, ByVal iCol2 As Integer) As cGetListItem()
        Dim arrList() As cGetListItem = Nothing
        Dim iItem As Integer
        For Each objItem As ListViewItem In m_objListView.Items
            If arrList Is Nothing Then
                iItem = 0
            Else
                iItem = arrList.Length
            End If
            ' The array grows by one element per row, so for three rows its length goes 1, 2, 3.
            ReDim Preserve arrList(iItem)
            arrList(iItem) = New cGetListItem
            arrList(iItem).m_szVal1 = GetListValue(iCol1, objItem)
            arrList(iItem).m_szVal2 = GetListValue(iCol2, objItem)
        Next
        Return arrList
    End Function
#End Region

#Region "SetListValue - Public Function"
    ''' <summary>
    ''' Unlike AddColItem, this never creates a subitem, so a column without a named subitem is left
    ''' unchanged.
    ''' </summary>
    Public Sub SetListValue(ByVal iCol As Integer, ByVal szVal As String, ByVal objItem As ListViewItem)
        If iCol = 1 Then
            objItem.Text = szVal
        Else
            Dim szKey As String = iCol.ToString
            If objItem.SubItems.ContainsKey(szKey) = True Then
                objItem.SubItems(szKey).Text = szVal
            End If
        End If
    End Sub
#End Region

#Region "GetListValueLong - Public Function"
    ''' <summary>
    ''' A missing subitem gives 0; otherwise the text is converted with StringToLong.
    ''' </summary>
    Public Function GetListValueLong(ByVal iCol As Integer, ByVal objItem As ListViewItem) As Long
        Dim lValue As Long
        If iCol = 1 Then
            lValue = StringToLong(objItem.Text)
        Else
            Dim szKey As String = iCol.ToString
            If objItem.SubItems.ContainsKey(szKey) = True Then
                lValue = StringToLong(objItem.SubItems(szKey).Text)
            Else
                lValue = 0
            End If
        End If
        Return lValue
    End Function
#End Region

#Region "GetListValueInt - Public Function"
    Public Function GetListValueInt(ByVal iCol As Integer, ByVal objItem As ListViewItem) As Integer
        Dim iValue As Integer
        If iCol = 1 Then
            iValue = StringToInt(objItem.Text)
        Else
            Dim szKey As String = iCol.ToString
            If objItem.SubItems.ContainsKey(szKey) = True Then
                iValue = StringToInt(objItem.SubItems(szKey).Text)
            Else
                iValue = 0
            End If
        End If
        Return iValue
    End Function
#End Region

#Region "GetListValue - Public Function"
    ''' <summary>
    ''' Finds the column by field name, ignoring case, and then reads it. For fields {"Code", "",
    ''' "Desc"} the name "desc" maps to column 3. An unknown name gives "".
    ''' </summary>
    Public Function GetListValue(ByVal szField As String, ByVal objItem As ListViewItem) As String
        Dim iCol As Integer = 1
        Dim iFoundCol As Integer = 0
        For Each szF As String In m_arrFields
            If szF.ToLower = szField.ToLower Then
                iFoundCol = iCol
                Exit For
            End If
            iCol += 1
        Next
        If iFoundCol > 0 Then
            Return GetListValue(iFoundCol, objItem)
        Else
            Return ""
        End If
    End Function

    Public Function GetListValue(ByVal iCol As Integer, ByVal objItem As ListViewItem) As String
        If iCol = 1 Then
            Return objItem.Text
        Else
            Dim szKey As String = iCol.ToString
            If objItem.SubItems.ContainsKey(szKey) = True Then
                Return objItem.SubItems(szKey).Text
            Else
                Return ""
            End If
        End If
    End Function
#End Region

#Region "SaveListView - Public Function"
    ''' <summary>
    ''' Makes the table rows under the current offsets match the grid in three passes. It first
    ''' gathers the existing key values, then inserts or edits one record per grid row, then deletes
    ''' each record whose key no grid row used. It returns False if any Update failed, and the
    ''' deletions still run.
    ''' </summary>
    Public Function SaveListView() As Boolean
        Dim bSuccess As Boolean = True
        Dim szWhere As String = GenOffsetWhere()
        Dim iItemNo As Integer
        Dim objItem As ListViewItem

        ' Holds the keys present in the table before saving. Only the keys are used; every value
        ' added is 0.
        Dim objListOfIndex As New Dictionary(Of String, Long)

        Dim szSQL As String = "Select * From " & m_objRecordSet.TableName
        If szWhere.Length > 0 Then
            szSQL &= " Where " & szWhere
        End If
        If m_objRecordSet.Open(szSQL, True) = True Then
            Do Until m_objRecordSet.EOF
                If objListOfIndex.ContainsKey(m_objRecordSet.StringValue(m_szLineKeyField)) = False Then
                    objListOfIndex.Add(m_objRecordSet.StringValue(m_szLineKeyField), 0)
                End If
                m_objRecordSet.MoveNext()
            Loop
        End If
        m_objRecordSet.Close()

        ' The key field's separator wraps the key value in the per-row queries and the deletions.
        ' Without field info the value is written bare.
        Dim objFieldInfo As EposDatabase.cFieldInfo = m_objRecordSet.GetFieldInfo(m_szLineKeyField)
        Dim szSep As String = ""
        If objFieldInfo IsNot Nothing Then szSep = objFieldInfo.Seperator

        For iItemNo = 0 To m_objListView.Items.Count - 1
            objItem = m_objListView.Items(iItemNo)

            ' The key is read by field name, so a row whose key column is empty or absent gets ""
            ' as its key.
            Dim szIndex As String = GetListValue(m_szLineKeyField, objItem)
            Dim szIndexSQL As String = szIndex.Replace("'", "''")
            Dim szRecSQL As String = "Select * From " & m_objRecordSet.TableName
            If szWhere.Length > 0 Then
                szRecSQL &= " Where " & szWhere & " AND " & m_szLineKeyField & " = " & szSep & szIndexSQL & szSep
            Else
                szRecSQL &= " Where " & m_szLineKeyField & " = " & szSep & szIndexSQL & szSep
            End If

            ' When Open returns False the row is not written and its key is not removed from
            ' objListOfIndex.
            If m_objRecordSet.Open(szRecSQL, False) = True Then
                ' No match means a new line, so the offset fields and the key are set first to tie
                ' the record to the parent and give it its key.
                If m_objRecordSet.EOF = True Then
                    m_objRecordSet.AddNew()

                    If m_arrOffsets IsNot Nothing Then
                        For Each objSet As FieldDef In m_arrOffsets
                            m_objRecordSet.SetFields(objSet.m_szFieldName, objSet.m_szFieldVal)
                        Next
                    End If
                    m_objRecordSet.SetFields(m_szLineKeyField, szIndex)
                Else
                    m_objRecordSet.Edit()
                End If

                ' Every stored column is written, whether the record is new or existing. Columns
                ' with an empty field name are skipped.
                Dim iCol As Integer = 1
                For Each szFieldName As String In m_arrFields
                    If String.IsNullOrEmpty(szFieldName) = False Then
                        m_objRecordSet.SetFields(szFieldName, GetListValue(iCol, objItem))
                    End If
                    iCol += 1
                Next

                If m_objRecordSet.Update() = False Then
                    bSuccess = False
                End If

                ' Removing the key keeps the record out of the delete pass. A second grid row with
                ' the same key finds and edits that same record.
                If objListOfIndex.ContainsKey(szIndex) = True Then objListOfIndex.Remove(szIndex)
            End If
            m_objRecordSet.Close()
        Next

        ' The keys that remain belong to records no longer in the grid, and they are deleted under
        ' the same offset filter.
        If objListOfIndex.Count > 0 Then
            For Each szKey As String In objListOfIndex.Keys
                m_objRecordSet.DeleteALL(If(szWhere.Length > 0, szWhere & " AND ", "") & m_szLineKeyField & " = " & szSep & szKey.Replace("'", "''") & szSep)
            Next
        End If

        Return bSuccess
    End Function
#End Region

#Region "Add Row - Private Sub"
    ''' <summary>
    ''' Nothing is written to the table here; new rows reach it only through SaveListView.
    ''' </summary>
    Private Sub m_btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_btnAdd.Click
        Dim objListItem As cListItemRec = Nothing
        RaiseEvent OnAddRow(Me, m_objListView, objListItem)
        If objListItem IsNot Nothing Then
            AddListItem(objListItem)
        End If
    End Sub
#End Region

#Region "Delete Row - Private Sub"
    ''' <summary>
    ''' Removes only the first selected row, and only from the grid. Its record is deleted on the
    ''' next SaveListView.
    ''' </summary>
    Private Sub m_btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_btnDelete.Click
        If m_objListView.SelectedItems.Count > 0 Then
            Dim cItem As ListViewItem = m_objListView.SelectedItems.Item(0)
            If cItem IsNot Nothing Then
                RemoveItem(cItem)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ignores Nothing, so a lookup result such as one from ColValExists can be passed directly.
    ''' </summary>
    Public Sub RemoveItem(ByVal cItem As ListViewItem)
        If cItem IsNot Nothing Then
            m_objListView.Items.Remove(cItem)
        End If
    End Sub
#End Region

#Region "m_objListView_DoubleClick - Private Sub"
    ''' <summary>
    ''' Raises OnEditRow for the first selected row, and the handler works on that ListViewItem
    ''' directly.
    ''' </summary>
    Private Sub m_objListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_objListView.DoubleClick
        Dim objItem As ListViewItem = Nothing
        If m_objListView.SelectedItems.Count > 0 Then
            Try
                objItem = m_objListView.SelectedItems.Item(0)
            Catch ex As Exception
                objItem = Nothing
            End Try

            If objItem IsNot Nothing Then
                RaiseEvent OnEditRow(Me, m_objListView, objItem)
            End If
        End If
    End Sub
#End Region

#Region "FieldDef - Public CLass"
    ''' <summary>
    ''' The value is kept as the text given, so a text field's offset (m_bString set) may hold
    ''' any text. m_bString only controls quoting in the WHERE clause.
    ''' </summary>
    Public Class FieldDef
        Public m_szFieldName As String
        Public m_szFieldVal As String
        Public m_bString As Boolean

        Public Sub New(ByVal szFieldName As String, ByVal szVal As String, ByVal bString As Boolean)
            m_szFieldName = szFieldName
            m_szFieldVal = szVal
            m_bString = bString
        End Sub
    End Class
#End Region

#Region "cListItemRec - Puclic Class"
    ''' <summary>
    ''' Wraps a new ListViewItem so columns can be set by number before the item is added to a list.
    ''' </summary>
    Public Class cListItemRec
        Public m_objItem As ListViewItem

#Region "New - Public Sub"
        Public Sub New()
            m_objItem = New ListViewItem
        End Sub
        Public Sub AddItem(ByVal szCol1 As String, ByVal szCol2 As String, ByVal szCol3 As String, ByVal szCol4 As String)
            AddColItem(1, szCol1)
            AddColItem(2, szCol2)
            AddColItem(3, szCol3)
            AddColItem(4, szCol4)
        End Sub

        ''' <summary>
        ''' Same numeric lookup as GetListValueLong, applied to the wrapped item. A missing column
        ''' gives 0.
        ''' </summary>
        Public Function GetValue(ByVal iCol As Integer) As Long
            Dim lValue As Long = 0
            If iCol = 1 Then
                lValue = StringToLong(m_objItem.Text)
            Else
                Dim szKey As String = iCol.ToString
                If m_objItem.SubItems.ContainsKey(szKey) Then
                    lValue = StringToLong(m_objItem.SubItems(szKey).Text)
                End If
            End If
            Return lValue
        End Function

        Public Sub AddItem(ByVal szCol1 As String, ByVal szCol2 As String)
            AddColItem(1, szCol1)
            AddColItem(2, szCol2)
        End Sub
        ''' <summary>
        ''' Column 1 sets the item text. Any other column updates the subitem named with its number,
        ''' or appends a new one. Appended subitems take the next display position, so columns
        ''' should be added in rising order, as AddItem and LoadListView do.
        ''' </summary>
        Public Sub AddColItem(ByVal iCol As Integer, ByVal szText As String)
            If iCol = 1 Then
                m_objItem.Text = szText
            Else
                Dim szKey As String = iCol.ToString

                If m_objItem.SubItems.ContainsKey(szKey) Then
                    m_objItem.SubItems(szKey).Text = szText
                Else
                    Dim newSubItem As New ListViewItem.ListViewSubItem()
                    newSubItem.Text = szText
                    newSubItem.Name = szKey
                    m_objItem.SubItems.Add(newSubItem)
                End If

            End If
        End Sub
#End Region

    End Class
#End Region

#Region "cGetListItem - Puclic Class"
    ''' <summary>
    ''' Pair of column values returned by GetList, in the order of its two column arguments.
    ''' </summary>
    Public Class cGetListItem
        Public m_szVal1 As String
        Public m_szVal2 As String
    End Class
#End Region

End Class
