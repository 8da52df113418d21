' Edits one adjustment watch record: the constructor copies the record's fields into the controls,
' and the OK handler writes the edited values back into the same object reference held in
' m_objRec. The group, requirement and reward combos are filled before their selections are set
' from the record, so those selections can match loaded items. The requirement method chosen
' decides whether the item count box is editable, and the discount type given to the constructor
' decides whether the reward fields are editable.
Imports EposDatabase
Public Class frmChangeAdjustmentWatch
    Inherits PosLink.frmProgramBase

    Private m_rstAdjustmentGroups As New EposDatabase.cAdjustMentGroups
    Private m_lAdjustNo As Long
    Private m_bNewRecord As Boolean = False
    Private m_objRec As cAdjustmentWatchesItem

    Public Sub New()


        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.m_bDoesNotBroadcast = True
    End Sub
    Public Sub New(ByVal bNewRecord As Boolean, ByVal lAdjustMentNo As Long, ByRef objRec As cAdjustmentWatchesItem, ByVal eType As EposDatabase.cAdjustmentsItem.eDiscountUsingType)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.m_bDoesNotBroadcast = True
        m_objRec = objRec
        m_lAdjustNo = lAdjustMentNo
        m_bNewRecord = bNewRecord
        txtAdjID.Text = m_lAdjustNo
        cAdjustmentWatchesItem.InitRequirementCombo(comReqLevel)
        cAdjustmentWatchesItem.InitRewardMethodCombo(comRewardMethod)
        m_rstAdjustmentGroups.FillCombo(comAdjGroup)
        ' The groups recordset is only needed to fill the combo, so it is closed straight away.
        m_rstAdjustmentGroups.Close()
        If m_bNewRecord Then
            ' A new record has nothing stored yet, so there is nothing to delete.
            Me.DELETEButtonVisible = False
        Else
            Me.DELETEButtonVisible = True

        End If

        txtDescription.Text = m_objRec.m_Description
        comAdjGroup.SelectedItemData = m_objRec.m_AdjustMentGroupNumber
        comReqLevel.SelectedItemData = m_objRec.m_RequireMentMethod
        comRewardMethod.SelectedItemData = m_objRec.m_RewardMethod
        txtNoOfItems.Text = m_objRec.m_RequireMentValue
        txtReqSubTotalMin.Text = m_objRec.m_RequireMentMinValue
        txtReqSubTotalMax.Text = m_objRec.m_RequireMentMaxValue

        txtRewardValue.Text = m_objRec.m_RewardValue
        txtChargeDifference.Text = m_objRec.m_dChargeExtraOver
        txtRewardMinValue.Text = m_objRec.m_RewardMinValue
        txtRewardMaxValue.Text = m_objRec.m_RewardMaxValue


        ' Reward fields are editable only for the Quantity discount type; otherwise they keep
        ' their loaded values and are still written back on OK.
        Dim bEnable As Boolean = False
        If eType = cAdjustmentsItem.eDiscountUsingType.Quantity Then
            bEnable = True
        End If
        txtRewardValue.Enabled = bEnable
        txtRewardMinValue.Enabled = bEnable
        txtRewardMaxValue.Enabled = bEnable
        comRewardMethod.Enabled = bEnable

    End Sub

    ''' <summary>
    ''' Any text that is not a number becomes zero when written back, and a leading number is kept,
    ''' so "12abc" is stored as 12.
    ''' </summary>
    Private Sub frmChangeAdjustmentWatch_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        If txtDescription.Text.Length = 0 Then

            ' If the description is empty, use the name of the selected group
            Dim SelectedItem As CustomControl.ComboBoxExItem

            SelectedItem = comAdjGroup.SelectedItem
            ' Column 2 of the selected group item supplies the fallback description; with no group
            ' selected, the description stays empty.
            If SelectedItem IsNot Nothing Then txtDescription.Text = SelectedItem.Item(2)
        End If

        m_objRec.m_Description = txtDescription.Text
        m_objRec.m_AdjustMentGroupNumber = comAdjGroup.SelectedItemData
        m_objRec.m_RequireMentMethod = comReqLevel.SelectedItemData
        m_objRec.m_RewardMethod = comRewardMethod.SelectedItemData
        m_objRec.m_RequireMentValue = Val(txtNoOfItems.Text)
        m_objRec.m_RequireMentMinValue = Val(txtReqSubTotalMin.Text)
        m_objRec.m_RequireMentMaxValue = Val(txtReqSubTotalMax.Text)
        m_objRec.m_RewardValue = Val(txtRewardValue.Text)
        m_objRec.m_RewardMinValue = Val(txtRewardMinValue.Text)
        m_objRec.m_RewardMaxValue = Val(txtRewardMaxValue.Text)
        m_objRec.m_dChargeExtraOver = Val(txtChargeDifference.Text)
    End Sub

    Private Sub comReqLevel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comReqLevel.SelectedIndexChanged
        Dim SelectedItem As CustomControl.ComboBoxExItem

        SelectedItem = comReqLevel.SelectedItem
        If SelectedItem IsNot Nothing Then

            ' The item count box is enabled for the two item-count methods and disabled for
            ' TotalQuantity and CheapestUnitInBasket. Any other value leaves its state as it was.
            Select Case SelectedItem.ItemData
                Case cAdjustmentWatchesItem.eNumReqMethod.TotalQuantity
                    Me.txtNoOfItems.Enabled = False
                    Me.lblNoOfItems.Enabled = False
                Case cAdjustmentWatchesItem.eNumReqMethod.CheapestUnitInBasket
                    Me.txtNoOfItems.Enabled = False
                    Me.lblNoOfItems.Enabled = False
                Case cAdjustmentWatchesItem.eNumReqMethod.NumberOfItemsInBasket
                    Me.txtNoOfItems.Enabled = True
                    Me.lblNoOfItems.Enabled = True
                Case cAdjustmentWatchesItem.eNumReqMethod.NumberOfItemsInMenu
                    Me.txtNoOfItems.Enabled = True
                    Me.lblNoOfItems.Enabled = True
            End Select

        End If

    End Sub
End Class
