' Edits the table of per-PLU stock buffers as a single list. LoadRecord builds the grid through
' InitGrid, which binds a cListHandler to the cPluStockBuffer recordset and loads its rows. Adding
' a row asks for a PLU through an enquiry dialog and refuses duplicates. Editing a row asks for a
' quantity and writes it to the Buffer column. The Description column has no backing field, so its
' text is looked up from the PLU in column 1. Pressing OK saves by wiping the stored buffers and
' writing the whole list back.
Imports EposDatabase

Public Class frmStockBuffers
    Inherits PosLink.frmProgramBase
    Private m_rstStockBuffers As New cPluStockBuffer
    Private WithEvents m_objList As cListHandler
    Private m_rstPLu As New cPlu

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        btnaddRule.ButtonImage = My.Resources.AddNew
    End Sub

    Public Overrides Function DeleteRecord() As Boolean
        Return False
    End Function

    Public Overrides Function SaveRecord() As Boolean
        ' An empty filter targets every stored buffer, so the list view is then written back as
        ' the complete set. The cache is cleared only when the delete reports success.
        If m_rstStockBuffers.DeleteALL(String.Empty) = True Then
            m_rstStockBuffers.ClearCache()
        End If
        m_objList.SaveListView()
        Return True
    End Function

    Private Sub m_objList_OnAddRow(ByVal sender As Object, ByVal objListView As System.Windows.Forms.ListView, ByRef objListItem As cListHandler.cListItemRec) Handles m_objList.OnAddRow
        Dim fE As New frmEnquiry(frmEnquiry.eEnquiryType.ePlus, gblOptions.cThisECR, -1, -1, False, True, Nothing)
        Dim lOffset As Long
        Dim szNewSize As Size
        ' Get the plu to add
        szNewSize = cUtilities.ScaleDimensions(fE.Size, Me.ClientRectangle.Size, 150)
        fE.Size = szNewSize
        fE.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        fE.ShowDialog(Me)

        If fE.DialogResult = Windows.Forms.DialogResult.OK Then
            ' If reading the selection fails, lOffset is set to 0. That matches a cancelled
            ' dialog, where it keeps its default of 0, so no row is added in either case.
            Try
                lOffset = fE.SelectedOffset
            Catch ex As Exception
                lOffset = 0
            End Try
        End If
        fE.Dispose()
        fE = Nothing
        If lOffset > 0 Then

            ' Column 1 holds the PLU number, so picking a PLU already in the list is refused.
            If (m_objList.ColValExists(1, lOffset)) IsNot Nothing Then
                ShowError("Error", "Plu Already Exists")
                Exit Sub
            End If

            objListItem = New cListHandler.cListItemRec
            objListItem.AddColItem(1, lOffset)
            objListItem.AddColItem(2, m_rstPLu.GetDescription(lOffset))
            ' A new row starts with a buffer of 0 until it is edited.
            objListItem.AddColItem(3, 0)
        End If
    End Sub

    Private Sub InitGrid()
        m_objList = New cListHandler(m_rstStockBuffers, "PluNo", lstVariants, btnAddNewVariants, btnDeleteVariants)
        m_objList.SetCol(1, "PluNo", "PluNo", 100, HorizontalAlignment.Left)
        ' An empty field name means this column is not stored. OnAddCustomField fills it from the
        ' PLU in column 1.
        m_objList.SetCol(2, "Description", String.Empty, 450, HorizontalAlignment.Left)
        m_objList.SetCol(3, "Buffer", "StockBuffer", 200, HorizontalAlignment.Right)
        m_objList.LoadListView(Nothing)
    End Sub

    Private Sub m_objList_OnAddCustomField(ByVal sender As Object, ByVal iCol As Integer, ByVal objListView As System.Windows.Forms.ListView, ByRef objItem As PosLink.cListHandler.cListItemRec) Handles m_objList.OnAddCustomField
        Select Case iCol
            Case 2
                Dim lPLU As Long = objItem.GetValue(1)
                objItem.AddColItem(iCol, m_rstPLu.GetDescription(lPLU))
        End Select
    End Sub

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        InitGrid()
        Return True
    End Function

    Private Sub frmTaxGroupLinks_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub

    Private Sub m_objList_OnEditRow(ByVal sender As Object, ByVal objListView As System.Windows.Forms.ListView, ByRef objListItem As System.Windows.Forms.ListViewItem) Handles m_objList.OnEditRow
        Dim lPLU As Long = m_objList.GetListValueLong(1, objListItem)
        Dim fP As New frmEntry("Enter Qty", cMagCardConfig.eNumCardTypes.ecCASH, 6, False, False, "")
        Dim lValue As Long
        fP.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        fP.ShowDialog(Me)
        If fP.DialogResult = Windows.Forms.DialogResult.OK Then

            lValue = fP.LongValue
            ' Only a confirmed entry changes column 3; cancelling leaves the old buffer in place.
            m_objList.SetListValue(3, lValue, objListItem)

        End If

        fP.Dispose()
        fP = Nothing
    End Sub
End Class
