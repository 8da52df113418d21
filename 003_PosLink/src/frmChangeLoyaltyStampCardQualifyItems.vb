' Edits one loyalty stamp card qualifying-item record: an item type and the offset of one item of
' that type. The caller passes the record in, and the OK handler writes the user's choices
' straight back into that same object. Picking a type in comItemType fires
' comItemType_SelectedIndexChanged, which refills lstItems with records of that type and reselects
' the record's stored offset. The type therefore has to be chosen before an item can be matched in
' the list.
Imports CustomControl
Imports EposDatabase

Public Class frmChangeLoyaltyStampCardQualifyItems

#Region "Members"

    Private m_objCurrentRec As cLoyaltyStampCardQualifyItemsRec = Nothing
    Private m_bNewRecord As Boolean = False
    Private m_lOffset As Long
    Private m_rstLoyaltyStampCardQualifyItems As New cLoyaltyStampCardQualifyItems


#End Region

#Region "Constructor / Destructor"
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        MyBase.m_bDoesNotBroadcast = True

        ' Add any initialization after the InitializeComponent() call.
        m_rstLoyaltyStampCardQualifyItems.initItemTypeCombo(comItemType)

    End Sub


    ''' <summary>
    ''' Creates and intialises the changeprograms form
    ''' </summary>
    Public Sub New(ByVal bNewRecord As Boolean, ByVal lOffset As Long, ByRef objRec As cLoyaltyStampCardQualifyItemsRec)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        MyBase.m_bDoesNotBroadcast = True

        ' Add any initialization after the InitializeComponent() call.
        m_rstLoyaltyStampCardQualifyItems.initItemTypeCombo(comItemType)

        m_objCurrentRec = objRec
        m_bNewRecord = bNewRecord
        m_lOffset = lOffset
        ' A new record has nothing stored yet to delete, so the Delete button is shown only when
        ' editing an existing record.
        If m_bNewRecord = True Then
            Me.DELETEButtonVisible = False
        Else
            Me.DELETEButtonVisible = True
        End If

        If Not m_objCurrentRec Is Nothing Then
            ' The type is set before the item because lstItems holds only items of the selected
            ' type. Changing the type can refill the list through
            ' comItemType_SelectedIndexChanged, which also reselects the stored offset.
            Me.comItemType.SelectedItemData = m_objCurrentRec.m_eItemType
            Me.lstItems.SelectItemFromItemData(m_objCurrentRec.m_lItemOffset)
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Copies the form's choices into m_objCurrentRec, so it needs a record from the second
    ''' constructor; the parameterless one leaves it Nothing.
    ''' </summary>
    Private Sub frmChangeAdjustmentWatch_OnOKPressed(sender As Object, e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed

        Dim objCurrentSelectedItem As RoundedListview.RoundedListViewItem

        objCurrentSelectedItem = lstItems.SelectedItem()
        If (objCurrentSelectedItem Is Nothing = False) Then
            m_objCurrentRec.m_lItemOffset = CLng(objCurrentSelectedItem.ItemData)
        Else
            ' With no list selection, the record stores offset 0.
            m_objCurrentRec.m_lItemOffset = 0
        End If

        m_objCurrentRec.m_eItemType = CInt(comItemType.SelectedItemData)

    End Sub


    Private Sub comItemType_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles comItemType.SelectedIndexChanged
        Dim objComboboxItem As ComboBoxExItem

        objComboboxItem = comItemType.SelectedItem

        ' Nothing is done when there is no selection or the item carries no data, so the list
        ' keeps its old contents.
        If objComboboxItem Is Nothing = False AndAlso objComboboxItem.ItemData Is Nothing = False Then
            ' Each known type loads its own records into lstItems and then reselects the record's
            ' offset. Switching back to the original type therefore restores the saved item.
            Select Case CInt(objComboboxItem.ItemData)
                Case cLoyaltyStampCardQualifyItemsRec.eNumItemType.itPlu
                    Dim oRs As New cPlu
                    oRs.InitListView(Me.lstItems, -1, True, False, -1)

                    If Not m_objCurrentRec Is Nothing Then
                        lstItems.SelectItemFromItemData(m_objCurrentRec.m_lItemOffset)
                    End If

                Case cLoyaltyStampCardQualifyItemsRec.eNumItemType.itSalesGroup
                    Dim oRs As New cSalesGroups
                    oRs.InitListView(Me.lstItems, String.Empty, False)

                    If Not m_objCurrentRec Is Nothing Then
                        lstItems.SelectItemFromItemData(m_objCurrentRec.m_lItemOffset)
                    End If

                Case cLoyaltyStampCardQualifyItemsRec.eNumItemType.itMajorGroup
                    Dim oRs As New cMajorGroups
                    oRs.InitListView(Me.lstItems, String.Empty, False)

                    If Not m_objCurrentRec Is Nothing Then
                        lstItems.SelectItemFromItemData(m_objCurrentRec.m_lItemOffset)
                    End If

                Case cLoyaltyStampCardQualifyItemsRec.eNumItemType.itPrimaryGroup
                    Dim oRs As New cPrimaryGroups
                    oRs.InitListView(Me.lstItems, String.Empty, False)

                    If Not m_objCurrentRec Is Nothing Then
                        lstItems.SelectItemFromItemData(m_objCurrentRec.m_lItemOffset)
                    End If

                ' Any other type empties the list, so pressing OK then stores offset 0.
                Case Else
                    Me.lstItems.ClearItems()

            End Select

        End If
    End Sub

End Class
