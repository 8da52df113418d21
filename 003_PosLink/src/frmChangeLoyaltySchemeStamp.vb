Imports CustomControl
Imports EposDatabase

''' <summary>
''' Lets staff choose which stamp card header a scheme stamp offer uses. On OK the choice is written
''' straight into the record passed to the constructor.
''' </summary>
Public Class frmChangeLoyaltySchemeStamp

#Region "Members"

    Private m_objCurrentRec As cLoyaltySchemeStampOffersRec = Nothing
    Private m_bNewRecord As Boolean = False
    Private m_lOffset As Long
    Private m_rstLoyaltyStampCardHeader As New cLoyaltyStampCardHeader

#End Region

#Region "Constructor / Destructor"
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        MyBase.m_bDoesNotBroadcast = True

        ' Add any initialization after the InitializeComponent() call.
        m_rstLoyaltyStampCardHeader.initCombo(comStampCard, "<<NONE>>")

    End Sub


    ''' <summary>
    ''' Creates and intialises the changeprograms form
    ''' </summary>
    Public Sub New(ByVal bNewRecord As Boolean, ByVal lOffset As Long, ByRef objRec As cLoyaltySchemeStampOffersRec)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        MyBase.m_bDoesNotBroadcast = True

        ' Add any initialization after the InitializeComponent() call.
        m_rstLoyaltyStampCardHeader.initCombo(comStampCard, "<<NONE>>")

        m_objCurrentRec = objRec
        m_bNewRecord = bNewRecord
        m_lOffset = lOffset
        ' A new record has not been stored yet, so there is nothing to delete.
        If m_bNewRecord = True Then
            Me.DELETEButtonVisible = False
        Else
            Me.DELETEButtonVisible = True
        End If

        If Not m_objCurrentRec Is Nothing Then
            ' This must come after initCombo, because the stored offset can only be selected once
            ' the combo has its entries.
            Me.comStampCard.SelectedItemData = m_objCurrentRec.m_lLoyaltyStampOffset
        End If

    End Sub

#End Region

    Private Sub frmChangeAdjustmentWatch_OnOKPressed(sender As Object, e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed

        ' The caller holds the same record object, so it sees this change without any return
        ' value.
        m_objCurrentRec.m_lLoyaltyStampOffset = CInt(Me.comStampCard.SelectedItemData)

    End Sub

End Class
