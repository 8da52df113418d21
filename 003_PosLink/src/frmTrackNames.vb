' Edits the description of one gift-card name, stored as a reason-code record whose type is
' eGiftCardNames and whose number is the current offset. LoadRecord sets m_lCurrentOffset, which
' SaveRecord and DeleteRecord then use as the key, so it must run first. OK saves by editing the
' found record or creating it with both key fields. Delete removes the record and its cached copy.
Imports EposDatabase

Public Class frmTrackNames
    Inherits PosLink.frmProgramBase
    Private m_rstReasons As New cReasonCodes


    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Overrides Function DeleteRecord() As Boolean
        Dim Res As Boolean

        Res = m_rstReasons.DeleteALL("ReasonType=" & cReasonCodes.eReasonCodes.eGiftCardNames & " AND ReasonNo=" & m_lCurrentOffset)

        ' The cache key joins the reason type and number with a colon, so offset 5 gives the
        ' type's value followed by ":5".
        m_rstReasons.RemoveCacheRec((cReasonCodes.eReasonCodes.eGiftCardNames & ":" & m_lCurrentOffset))
        Return Res
    End Function

    Public Overrides Function SaveRecord() As Boolean
        If m_rstReasons.Find(cReasonCodes.eReasonCodes.eGiftCardNames, m_lCurrentOffset, False) = True Then
            m_rstReasons.Edit()
        Else
            m_rstReasons.AddNew()
            m_rstReasons.SetFields("ReasonType", cReasonCodes.eReasonCodes.eGiftCardNames)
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

        If m_rstReasons.Find(cReasonCodes.eReasonCodes.eGiftCardNames, m_lCurrentOffset, True) Then

            txtDescription.Text = m_rstReasons.Fields("Description")

        Else
            ' With no stored record there is nothing to delete, so the Delete button is hidden.
            DELETEButtonVisible = False
        End If

        m_rstReasons.Close()
        Return True
    End Function


    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub


    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()

    End Sub
End Class
