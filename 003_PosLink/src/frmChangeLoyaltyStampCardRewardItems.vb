' Edits one loyalty stamp card reward record, holding a stamp position and an adjustment number.
' Both constructors fill the adjustments combo with a "<NONE>" entry and select the first entry.
' The second constructor then loads the caller's record into the controls. The OK handler writes
' the values back into that same record object.
Imports CustomControl
Imports EposDatabase

Public Class frmChangeLoyaltyStampCardRewardItems

#Region "Members"

    Private m_objCurrentRec As cLoyaltyStampCardRewardsRec = Nothing
    Private m_bNewRecord As Boolean = False
    Private m_lOffset As Long
    Private m_objAdjustments As New cAdjustments

#End Region

#Region "Constructor / Destructor"
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        MyBase.m_bDoesNotBroadcast = True

        m_objAdjustments.InitCombo(Me.comAdjustments, "<NONE>")
        Me.comAdjustments.SelectedIndex = 0

    End Sub


    ''' <summary>
    ''' Creates and intialises the changeprograms form
    ''' </summary>
    Public Sub New(ByVal bNewRecord As Boolean, ByVal lOffset As Long, ByRef objRec As cLoyaltyStampCardRewardsRec)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        MyBase.m_bDoesNotBroadcast = True

        m_objAdjustments.InitCombo(Me.comAdjustments, "<NONE>")
        Me.comAdjustments.SelectedIndex = 0
        ' Add any initialization after the InitializeComponent() call.

        m_objCurrentRec = objRec
        m_bNewRecord = bNewRecord
        m_lOffset = lOffset
        If m_bNewRecord = True Then
            Me.DELETEButtonVisible = False
        Else
            Me.DELETEButtonVisible = True
        End If

        If Not m_objCurrentRec Is Nothing Then
            ' A position of 0 or less is shown as an empty box instead of a number.
            If m_objCurrentRec.m_iStampPos > 0 Then
                Me.txtRewardPosition.Text = m_objCurrentRec.m_iStampPos
            Else
                Me.txtRewardPosition.Text = String.Empty
            End If
            ' If the stored adjustment number matches no combo entry, the earlier selection of
            ' index 0 is the fallback.
            Me.comAdjustments.SelectedItemData = m_objCurrentRec.m_lAdjustmentNo
        End If

    End Sub

#End Region

    Private Sub frmChangeAdjustmentWatch_OnOKPressed(sender As Object, e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed

        m_objCurrentRec.m_iStampPos = Me.txtRewardPosition.IntValue

        ' An entry without item data, such as "<NONE>" if it carries none, stores adjustment 0.
        If Me.comAdjustments.SelectedItemData IsNot Nothing Then
            m_objCurrentRec.m_lAdjustmentNo = CLng(Me.comAdjustments.SelectedItemData)
        Else
            m_objCurrentRec.m_lAdjustmentNo = 0
        End If

    End Sub

End Class
