Imports System.Windows
Imports EposDatabase.cUtilities

''' <summary>
''' Edits the description of one room charge code record; the caller reads CurrentRecord after OK.
''' </summary>
Public Class frmChangeRoomPMSCode
    Inherits PosLink.frmProgramBase

#Region "Form Variables"
    Private m_objCurrentRec As EposDatabase.cRoomSiteChargeCodesRec = Nothing
    Private m_bNewRecord As Boolean = False
#End Region

#Region "CurrentRecord - Public Object"
    Public ReadOnly Property CurrentRecord() As EposDatabase.cRoomSiteChargeCodesRec
        Get
            Return m_objCurrentRec
        End Get
    End Property
#End Region

#Region "New - Public Sub"
    ''' <summary>
    ''' objRec must not be Nothing, because it feeds the title and the description. bNewRecord hides
    ''' the delete button.
    ''' </summary>
    Public Sub New(ByVal bNewRecord As Boolean, ByVal objRec As EposDatabase.cRoomSiteChargeCodesRec)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        '
        'Prevents the save of this screen being sent via WebSockets
        m_bDoesNotBroadcast = True

        'Do not check for deletion
        Me.WantDeleteConfirmation = False


        m_objCurrentRec = objRec
        m_bNewRecord = bNewRecord

        'Only show delete button for an existing record
        Title = "PMS Code: " & objRec.RezChargeCode
        If m_bNewRecord = True Then
            Me.DELETEButtonVisible = False
        Else
            Me.DELETEButtonVisible = True
        End If
        txtDescription.Text = m_objCurrentRec.Description


    End Sub
#End Region

#Region "frmChangeAdjustmentWatch_OnOKPressed - Private Sub"
    ''' <summary>
    ''' No checks are made, so OK always succeeds and leaves e.bSuccess unchanged.
    ''' </summary>
    Private Sub frmChangeAdjustmentWatch_OnOKPressed(sender As Object, e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        'All checks must past if not set e.bSuccess to false and gset e.szMessage value...
        m_objCurrentRec.Description = txtDescription.Text
    End Sub
#End Region

End Class
