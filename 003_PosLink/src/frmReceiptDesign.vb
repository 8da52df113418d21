' Edits one receipt layout template, identified by m_lCurrentOffset, which is stored as a header
' record plus one detail record per placed field object. The header holds the zone separator rows
' and heights, the grid size and the description. LoadRecord fills the ReceiptDesign1 designer
' from both tables and then takes a snapshot. SaveRecord writes the header first, then the
' details, and removes the detail rows of objects marked deleted. DeleteRecord clears both tables
' and their cache entries. The constructor fills the field tree, and a left-button drag from a
' field node carries that field's attributes as a Chr(2)-separated text payload.
Imports EposDatabase
Imports CustomControl
Public Class frmReceiptDesign
    Inherits frmProgramBase

    Dim m_objCurrentConfig As cPrinterConfig


    ''' <summary>
    ''' Header recordset keyed by TemplateNo. In this form every Find or AddNew on it is followed by
    ''' Close before the detail recordset is used.
    ''' </summary>
    Private m_rstReceiptDesignHead As New cReceiptDesignHead()
    Private m_rstReceiptDesignDet As New cReceiptDesignDet()
    Public Sub New()

        Me.InitializeComponent()

        Call BuildTree(Me.TriStateTreeViewEx1)

    End Sub

    ''' <summary>
    ''' Removes every header and detail row for the current template, then drops both cache entries
    ''' keyed by the template number as a string. Only the detail delete's result is returned.
    ''' </summary>
    Public Overrides Function DeleteRecord() As Boolean
        m_rstReceiptDesignHead.DeleteALL("TemplateNo=" & m_lCurrentOffset)
        Dim br As Boolean = m_rstReceiptDesignDet.DeleteALL("TemplateNo=" & m_lCurrentOffset)

        ' remove from cache
        m_rstReceiptDesignHead.RemoveCacheRec(CStr(m_lCurrentOffset))
        m_rstReceiptDesignDet.RemoveCacheRec(CStr(m_lCurrentOffset))
        Return br
    End Function

    ''' <summary>
    ''' Upserts the header by template number. TemplateNo is set only on AddNew, because a found
    ''' record already carries it.
    ''' </summary>
    Public Overrides Function SaveRecord() As Boolean
        If m_rstReceiptDesignHead.Find(m_lCurrentOffset) Then
            m_rstReceiptDesignHead.Edit()
        Else
            m_rstReceiptDesignHead.AddNew()
            m_rstReceiptDesignHead.SetFields("TemplateNo", m_lCurrentOffset)
        End If

        Dim objBar As ReceiptDesign.SepBars
        ' Counting starts at 1, so with three separators the columns written are
        ' Zone1Row/Zone1Height through Zone3Row/Zone3Height. The table needs a matching column
        ' pair for every separator the control returns.
        Dim i As Integer = 1
        Dim szField As String = ""

        'save the gubbins and sub the main records
        For Each objBar In ReceiptDesign1.GetSepObjects()


            szField = "Zone" & i & "Row"
            m_rstReceiptDesignHead.SetFields(szField, objBar.Row)
            szField = "Zone" & i & "Height"
            m_rstReceiptDesignHead.SetFields(szField, objBar.Height)

            i += 1
        Next

        m_rstReceiptDesignHead.SetFields("TotalCols", ReceiptDesign1.Cols)
        m_rstReceiptDesignHead.SetFields("TotalRows", ReceiptDesign1.Rows)
        m_rstReceiptDesignHead.SetFields("Description", txtDescription.Text)

        ' The header is committed and closed before the detail loop reuses the data layer.
        m_rstReceiptDesignHead.Update()
        m_rstReceiptDesignHead.Close()

        ' save the fields

        Dim objitem As ReceiptDesign.ObjectClass


        ' A deleted object with a DataBaseID above zero has its row removed. A deleted object
        ' without a stored ID is simply skipped. Any other object is edited in place when a row
        ' with its ID exists, and is added as a new row otherwise.
        For Each objitem In ReceiptDesign1.GetObjects

            If objitem.Deleted Then
                If objitem.DataBaseID > 0 Then
                    Call m_rstReceiptDesignDet.DeleteALL("ID=" & objitem.DataBaseID)
                End If
            Else


                If m_rstReceiptDesignDet.Find("ID=" & objitem.DataBaseID, False) Then
                    m_rstReceiptDesignDet.Edit()
                Else
                    m_rstReceiptDesignDet.AddNew()
                End If

                ' TemplateNo is written on edits as well as on new rows, so every saved detail row
                ' is tied to the current template.
                m_rstReceiptDesignDet.SetFields("TemplateNo", m_lCurrentOffset)
                m_rstReceiptDesignDet.SetFields("ObjectRow", objitem.Row)
                m_rstReceiptDesignDet.SetFields("ObjectCol", objitem.Col)
                m_rstReceiptDesignDet.SetFields("LineType", objitem.LineType)
                m_rstReceiptDesignDet.SetFields("FieldType", objitem.FieldType)
                m_rstReceiptDesignDet.SetFields("DoubleHeight", objitem.DoubleHeight)
                m_rstReceiptDesignDet.SetFields("DoubleWidth", objitem.DoubleWidth)
                m_rstReceiptDesignDet.SetFields("FontStyle", objitem.FontStyle)

                m_rstReceiptDesignDet.SetFields("ObjectWidth", objitem.MaxWidth)
                m_rstReceiptDesignDet.SetFields("ObjectText", objitem.Text)
                m_rstReceiptDesignDet.SetFields("Justification", objitem.Justification)

                m_rstReceiptDesignDet.SetFields("Orintation", objitem.Orintation)

                m_rstReceiptDesignDet.SetFields("Zone", objitem.Zone)

                m_rstReceiptDesignDet.Update()
                m_rstReceiptDesignDet.Close()
            End If
        Next

        ' Returns True whatever the individual updates did.
        Return True

    End Function

    ''' <summary>
    ''' Builds seven root groups in a fixed order: Fields (line type 0), Header, Transaction Info,
    ''' Item, Tax, Payment and Footer. Each group rescans GetFields and adds the entries whose line
    ''' type matches. A field whose line type matches none of these groups is not shown.
    ''' </summary>
    Public Sub BuildTree(ByVal objTree As TriStateTreeViewEx)

        Dim objField As cReceiptFieldsRec

        Dim objDef As New cReceiptFields(gblOptions.cThisECR, AddressOf cGlobalOptions.GetOption)

        objTree.LabelEdit = False
        objTree.FullRowSelect = True
        ' Redraw is suspended while the tree is cleared and refilled. EndUpdate must still be
        ' reached at the end.
        objTree.BeginUpdate()
        objTree.Nodes.Clear()

        Dim objNode As TreeNode = Nothing

        Dim eLineType As ReceiptDesign.eLineType = 0

        objNode = objTree.AddTreeNode(objTree.Nodes(), "Fields", 0, CheckBoxState.UnCheckedNormal, Nothing)


        For Each objField In objDef.GetFields
            If objField.m_eLineType = eLineType Then
                ' The child node's Tag holds the field record, and the MouseMove drag reads it.
                ' Group nodes get a Nothing tag, so they cannot be dragged.
                objTree.AddTreeNode(objNode.Nodes(), objField.m_szDesc, 0, CheckBoxState.UnCheckedNormal, objField)
            End If
        Next

        eLineType = ReceiptDesign.eLineType.eHeaderLine

        objNode = objTree.AddTreeNode(objTree.Nodes(), "Header Lines", 0, CheckBoxState.UnCheckedNormal, Nothing)

        For Each objField In objDef.GetFields
            If objField.m_eLineType = eLineType Then
                objTree.AddTreeNode(objNode.Nodes(), objField.m_szDesc, 0, CheckBoxState.UnCheckedNormal, objField)
            End If
        Next
        eLineType = ReceiptDesign.eLineType.eTransactionInfoLine

        objNode = objTree.AddTreeNode(objTree.Nodes(), "Transaction Info Lines", 0, CheckBoxState.UnCheckedNormal, Nothing)

        For Each objField In objDef.GetFields
            If objField.m_eLineType = eLineType Then
                objTree.AddTreeNode(objNode.Nodes(), objField.m_szDesc, 0, CheckBoxState.UnCheckedNormal, objField)
            End If
        Next

        eLineType = ReceiptDesign.eLineType.eItems   ' items

        objNode = objTree.AddTreeNode(objTree.Nodes(), "Item Fields", 0, CheckBoxState.UnCheckedNormal, Nothing)

        For Each objField In objDef.GetFields
            If objField.m_eLineType = eLineType Then
                objTree.AddTreeNode(objNode.Nodes(), objField.m_szDesc, 0, CheckBoxState.UnCheckedNormal, objField)
            End If
        Next

        eLineType = ReceiptDesign.eLineType.eTax  ' taxes

        objNode = objTree.AddTreeNode(objTree.Nodes(), "Tax Fields", 0, CheckBoxState.UnCheckedNormal, Nothing)

        For Each objField In objDef.GetFields
            If objField.m_eLineType = eLineType Then
                objTree.AddTreeNode(objNode.Nodes(), objField.m_szDesc, 0, CheckBoxState.UnCheckedNormal, objField)
            End If
        Next

        eLineType = ReceiptDesign.eLineType.ePayments  ' payment lines

        objNode = objTree.AddTreeNode(objTree.Nodes(), "Payment Fields", 0, CheckBoxState.UnCheckedNormal, Nothing)

        For Each objField In objDef.GetFields
            If objField.m_eLineType = eLineType Then
                objTree.AddTreeNode(objNode.Nodes(), objField.m_szDesc, 0, CheckBoxState.UnCheckedNormal, objField)
            End If
        Next


        eLineType = ReceiptDesign.eLineType.eFooterLine  ' footer lines

        objNode = objTree.AddTreeNode(objTree.Nodes(), "Footer Lines", 0, CheckBoxState.UnCheckedNormal, Nothing)

        For Each objField In objDef.GetFields
            If objField.m_eLineType = eLineType Then
                objTree.AddTreeNode(objNode.Nodes(), objField.m_szDesc, 0, CheckBoxState.UnCheckedNormal, objField)
            End If
        Next


        objTree.ExpandAll()
        objTree.EndUpdate()

    End Sub

    ''' <summary>
    ''' Loads the header when one exists; if none exists, the Delete button is hidden because there
    ''' is nothing stored. It then recreates each detail row as a designer object.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        m_lCurrentOffset = lOffset
        Dim i As Integer

        If m_rstReceiptDesignHead.Find(m_lCurrentOffset) Then


            Me.txtDescription.Text = m_rstReceiptDesignHead.Fields("Description")
            Dim szField As String = ""
            With ReceiptDesign1
                ' The number of separators comes from the control, not from the record. Each one
                ' gets its row and height from the matching ZoneN columns.
                Dim iCount As Integer = .GetSepObjects.Count
                For i = 1 To iCount
                    szField = "Zone" & i & "Row"
                    .SetSeperatorRow(i, m_rstReceiptDesignHead.IntValue(szField))
                    szField = "Zone" & i & "Height"
                    .SetSeperatorHeight(i, m_rstReceiptDesignHead.IntValue(szField))
                Next

            End With

            ' Only positive stored sizes replace the control's columns and rows, so zero keeps the
            ' control's current grid.
            If m_rstReceiptDesignHead.IntValue("TotalCols") > 0 Then
                ReceiptDesign1.Cols = m_rstReceiptDesignHead.IntValue("TotalCols")
            End If

            If m_rstReceiptDesignHead.IntValue("TotalRows") > 0 Then
                ReceiptDesign1.Rows = m_rstReceiptDesignHead.IntValue("TotalRows")
            End If

            m_rstReceiptDesignHead.SetFields("Description", txtDescription.Text)

        Else
            Me.DELETEButtonVisible = False
        End If


        m_rstReceiptDesignHead.Close()

        ' now load the contols


        If m_rstReceiptDesignDet.Find("TemplateNo=" & m_lCurrentOffset, False) Then

            ' Each detail row becomes an ObjectClass whose DataBaseID is the row's ID. SaveRecord
            ' uses that ID later to edit or delete the same row.
            While m_rstReceiptDesignDet.EOF = False

                Dim objPage As New ReceiptDesign.ObjectClass
                objPage.Row = m_rstReceiptDesignDet.Fields("ObjectRow")
                objPage.Col = m_rstReceiptDesignDet.Fields("ObjectCol")
                objPage.FieldType = m_rstReceiptDesignDet.Fields("FieldType")
                objPage.LineType = m_rstReceiptDesignDet.Fields("LineType")
                objPage.Zone = m_rstReceiptDesignDet.Fields("Zone")
                objPage.DoubleHeight = m_rstReceiptDesignDet.Fields("DoubleHeight")
                objPage.DoubleWidth = m_rstReceiptDesignDet.Fields("DoubleWidth")
                objPage.FontStyle = m_rstReceiptDesignDet.Fields("FontStyle")
                objPage.MaxWidth = m_rstReceiptDesignDet.Fields("ObjectWidth")
                objPage.Text = m_rstReceiptDesignDet.Fields("ObjectText")
                objPage.Justification = m_rstReceiptDesignDet.Fields("Justification")
                objPage.DataBaseID = m_rstReceiptDesignDet.Fields("ID")

                objPage.Orintation = m_rstReceiptDesignDet.Fields("Orintation")

                Me.ReceiptDesign1.AddObject(objPage)

                m_rstReceiptDesignDet.MoveNext()
            End While

        End If

        m_rstReceiptDesignDet.Close()

        ' Taken after every object is added, so the snapshot reflects the layout exactly as
        ' loaded.
        ReceiptDesign1.SaveNewSnapshot()

        Return True
    End Function

    ' forms events...

    Private Sub frmReceiptDesign_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        ' The Boolean result is ignored here.
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As ProgramOKEventArgs) Handles Me.OnOKPressed
        ' Saving is triggered only from the OK event. The True/False result is not checked.
        SaveRecord()
    End Sub

    ''' <summary>
    ''' While the left button is held, the node under the pointer is hit-tested. Only nodes tagged
    ''' with a field record start a drag.
    ''' </summary>
    Private Sub TriStateTreeViewEx1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TriStateTreeViewEx1.MouseMove

        If e.Button = Windows.Forms.MouseButtons.Left Then

            Dim treeViewAreas As Point = New Point(e.X, e.Y)

            Dim objTree As TriStateTreeViewEx = DirectCast(sender, TriStateTreeViewEx)

            Dim hti As TreeViewHitTestInfo = Me.TriStateTreeViewEx1.HitTest(treeViewAreas)

            If hti.Node IsNot Nothing Then
                Dim objField As cReceiptFieldsRec

                objField = hti.Node.Tag

                If Not objField Is Nothing Then

                    ' treenode starts the drag event - drop the button type in the dataObject
                    Dim objDataObject As New DataObject()

                    Dim iFieldType As Integer = objField.m_eFieldType
                    Dim iLineType As Integer = objField.m_eLineType
                    Dim szdata As String = ""

                    ' The payload order is line type, field type, justification, column width,
                    ' description and example text, and each value is followed by Chr(2). For
                    ' example, line type 1 and field type 5 begin the string as "1", Chr(2), "5",
                    ' Chr(2). Splitting the string on Chr(2) therefore gives six values plus an
                    ' empty trailing element.
                    szdata &= iLineType & Chr(2)
                    szdata &= iFieldType & Chr(2)
                    szdata &= objField.m_eJustfiy & Chr(2)
                    szdata &= objField.m_szColWidth & Chr(2)
                    szdata &= objField.m_szDesc & Chr(2)
                    szdata &= objField.m_szExampleText & Chr(2)

                    objDataObject.SetData(DataFormats.Text, szdata)


                    ' DoDragDrop does not return until the drop or cancel finishes, and it offers
                    ' only the Move effect.
                    objTree.DoDragDrop(objDataObject, DragDropEffects.Move)

                End If
            End If


        End If
    End Sub

    ''' <summary>
    ''' Shows the edit dialog modally for the item raised by the event. The dialog is disposed
    ''' afterwards, then a snapshot is recorded and the designer is repainted so the edit appears.
    ''' </summary>
    Private Sub ReceiptDesign1_OnItemEdit(ByVal sender As Object, ByVal e As CustomControl.ReceiptDesign.ReceiptDesignEventArgs) Handles ReceiptDesign1.OnItemEdit

        Dim frmEditField As New frmEditReceiptField(e.Item)

        frmEditField.StartPosition = FormStartPosition.CenterParent

        frmEditField.ShowDialog()

        frmEditField.Dispose()

        ReceiptDesign1.SaveSnapshot()

        Me.ReceiptDesign1.Refresh()
    End Sub

    ''' <summary>
    ''' Mirrors the designer's current column and row counts, as carried in the event args, into the
    ''' two labels.
    ''' </summary>
    Private Sub ReceiptDesign1_RowColsChanged(ByVal sender As Object, ByVal e As CustomControl.ReceiptDesign.ReceiptDesignEventArgs) Handles ReceiptDesign1.RowColsChanged
        lblCols.Text = e.Cols
        lblRows.Text = e.Rows
    End Sub
End Class
