''' <summary>
''' Dialog that adds or edits one time restriction record of the caller's list. OK keeps the record,
''' Abort (delete) removes it from the list.
''' </summary>
Partial Public Class frmChangeTimeRestriction
    Private m_objCurrentRec As EposDatabase.cTimeRestrictionsRec = Nothing
    Private m_bNewRecord As Boolean = False
    Private m_lOffset As Long
    Private m_eType As EposDatabase.cTimeRestrictionsRec.eNumRestrictionTypes
    Private m_bWantDescription As Boolean
    ' One box a day of the week, in DayOfWeek order (Sunday first), as the record's day bits are.
    Private m_arrDays(6) As CheckBox

    Public Sub New(ByVal bNewRecord As Boolean, ByVal lOffset As Long, ByRef objRec As EposDatabase.cTimeRestrictionsRec, ByVal eType As EposDatabase.cTimeRestrictionsRec.eNumRestrictionTypes, ByVal bWantDescription As Boolean)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.m_bDoesNotBroadcast = True
        Me.WantDeleteConfirmation = False

        m_objCurrentRec = objRec
        m_bNewRecord = bNewRecord
        m_lOffset = lOffset
        m_eType = eType
        m_bWantDescription = bWantDescription

        ' A new record has not been stored yet, so there is nothing to delete.
        If m_bNewRecord Then
            Me.DELETEButtonVisible = False
        Else
            Me.DELETEButtonVisible = True
        End If

        lblDescription.Visible = m_bWantDescription
        txtDescription.Visible = m_bWantDescription

        ' No day ticked means every day, as the record counts a 0.
        For iDay As Integer = 0 To 6
            m_arrDays(iDay) = New CheckBox
            m_arrDays(iDay).AutoSize = True
            m_arrDays(iDay).Name = "chk" & CType(iDay, DayOfWeek).ToString
            m_arrDays(iDay).Location = New Point(30 + iDay * 62, 155)
            m_arrDays(iDay).Text = EposDatabase.cUsrTxt.Txt(CType(iDay, DayOfWeek).ToString.Substring(0, 3))
            m_arrDays(iDay).Checked = (m_objCurrentRec.m_iDays And (1 << iDay)) <> 0
            Me.Controls.Add(m_arrDays(iDay))
            m_arrDays(iDay).BringToFront()
        Next

        txtDescription.Text = m_objCurrentRec.m_szDescription
        txtStartTime.DateTimeValue = m_objCurrentRec.m_dtStartTime
        txtStartTime.Text = m_objCurrentRec.m_dtStartTime.ToString("HH:mm")
        txtEndTime.DateTimeValue = m_objCurrentRec.m_dtEndTime
        txtEndTime.Text = m_objCurrentRec.m_dtEndTime.ToString("HH:mm")
    End Sub

    ''' <summary>
    ''' Writes the boxes into the record passed to the constructor; the description only when the
    ''' caller's list asks for one.
    ''' </summary>
    Private Sub frmChangeTimeRestriction_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        If m_bWantDescription Then
            m_objCurrentRec.m_szDescription = txtDescription.Text
        End If
        m_objCurrentRec.m_dtStartTime = txtStartTime.DateTimeValue
        m_objCurrentRec.m_dtEndTime = txtEndTime.DateTimeValue
        m_objCurrentRec.m_iDays = 0
        For iDay As Integer = 0 To 6
            If m_arrDays(iDay).Checked Then
                m_objCurrentRec.m_iDays = m_objCurrentRec.m_iDays Or (1 << iDay)
            End If
        Next
    End Sub
End Class
