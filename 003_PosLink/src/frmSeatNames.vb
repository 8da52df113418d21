' Edits the description of one seat-name entry in the reason-code table, keyed by the seat-name
' reason type and the offset given to LoadRecord, which must run first; the base form's OK and
' Delete events call SaveRecord and DeleteRecord.
Imports EposDatabase
Imports EposDatabase.cReasonCodes
Public Class frmSeatNames

    Private m_rstReasons As New cReasonCodes

    Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()


        'Add any initialization after the InitializeComponent() call

    End Sub


    Public Overrides Function DeleteRecord() As Boolean
        DeleteRecord = m_rstReasons.DeleteALL("ReasonType=" & eReasonCodes.SeatNames & " AND ReasonNo=" & m_lCurrentOffset)
        ' Also drops the cache entry keyed as type:number, so for offset 3 the key ends in ":3".
        m_rstReasons.RemoveCacheRec(eReasonCodes.SeatNames & ":" & m_lCurrentOffset)
    End Function

    Public Overrides Function SaveRecord() As Boolean

        ' An existing row is edited; otherwise a new one gets both key fields before the shared
        ' description write.
        If m_rstReasons.Find(eReasonCodes.SeatNames, m_lCurrentOffset, False) Then
            m_rstReasons.Edit()
        Else
            m_rstReasons.AddNew()
            m_rstReasons.SetFields("ReasonType", eReasonCodes.SeatNames)
            m_rstReasons.SetFields("ReasonNo", m_lCurrentOffset)
        End If

        m_rstReasons.SetFields("Description", txtDescription.Text)

        m_rstReasons.Update()
        m_rstReasons.Close()

        Return True

    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        m_lCurrentOffset = lOffset

        txtOffset.Text = m_lCurrentOffset

        If m_rstReasons.Find(eReasonCodes.SeatNames, m_lCurrentOffset, True) Then
            txtDescription.Text = m_rstReasons.Fields("Description")

        Else
            ' No stored row for this offset, so there is nothing to delete; the description box is
            ' left unchanged.
            DELETEButtonVisible = False
        End If

        m_rstReasons.Close()
        Return True

    End Function

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnDeletePressed

        DeleteRecord()

    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles MyBase.OnOKPressed

        SaveRecord()

    End Sub

End Class
