' Edits a single date restriction record. The full constructor keeps the caller's record, adds the
' restriction type to the title, hides Delete for new records and loads the record's dates and
' enabled flag into the controls. When OK is pressed, the control values are written back into
' that same record object, so the caller sees the edits through its own reference.
Imports EposDatabase

Public Class frmChangeDateRestriction

    Private m_objCurrentRec As cDateRestrictionsRec = Nothing
    Private m_bNewRecord As Boolean = False
    Private m_lOffset As Long
    Private m_eType As cDateRestrictionsRec.eNumRestrictionTypes

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.m_bDoesNotBroadcast = True
        Me.WantDeleteConfirmation = False
    End Sub

    Public Sub New(ByVal bNewRecord As Boolean, ByVal lOffset As Long, ByRef objRec As cDateRestrictionsRec, ByVal eType As cDateRestrictionsRec.eNumRestrictionTypes)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.m_bDoesNotBroadcast = True
        Me.WantDeleteConfirmation = False

        m_objCurrentRec = objRec
        m_bNewRecord = bNewRecord
        m_lOffset = lOffset
        m_eType = eType

        Dim sMessage As String = String.Empty
        ' Any restriction type other than these two leaves the message empty, so the title stays
        ' unchanged.
        Select Case (eType)
            Case cDateRestrictionsRec.eNumRestrictionTypes.enumAdjustments
                sMessage = "Adjustment"
            Case cDateRestrictionsRec.eNumRestrictionTypes.enumRearImageCapture
                sMessage = "Rear Images"
        End Select

        If sMessage.Length > 0 Then
            Me.Title = Me.Title & " For " & sMessage
        End If

        If m_bNewRecord Then
            Me.DELETEButtonVisible = False
        Else
            Me.DELETEButtonVisible = True
        End If

        If m_objCurrentRec IsNot Nothing Then

            Me.txtStartTime.DateTimeValue = m_objCurrentRec.m_dtFromDate
            Me.txtEndTime.DateTimeValue = m_objCurrentRec.m_dtToDate
            Me.chkEventEnabled.Checked = m_objCurrentRec.m_Enabled

            ' A new record always starts enabled, whatever flag it carries.
            If (bNewRecord) Then
                Me.chkEventEnabled.Checked = True
            End If
        Else
            ' With no record, only the checkbox is set and the times keep their designer defaults.
            Me.chkEventEnabled.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Copies the checkbox and both times into the record kept since construction.
    ''' </summary>
    Private Sub frmChangeAdjustmentWatch_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        m_objCurrentRec.m_Enabled = Me.chkEventEnabled.Checked
        m_objCurrentRec.m_dtFromDate = Me.txtStartTime.DateTimeValue
        m_objCurrentRec.m_dtToDate = Me.txtEndTime.DateTimeValue
    End Sub
End Class
