' Edits the single KV ticket type reason record identified by the offset handed to LoadRecord.
' LoadRecord stores that offset in m_lCurrentOffset and fills the form. The OK and Delete handlers
' then call SaveRecord or DeleteRecord, which reuse that stored offset, so a load must come first.
' All three methods share m_rstReasons.
Imports EposDatabase
Imports EposDatabase.cReasonCodes

Public Class frmKVTicketTypes
    Dim m_rstReasons As New EposDatabase.cReasonCodes

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed

        SaveRecord()

    End Sub

    Public Overloads Overrides Function DeleteRecord() As Boolean
        ' Removes every row matching this type and offset, then drops the matching cache entry,
        ' whose key is the type and offset joined by a colon, so offset 3 gives "<type>:3".
        DeleteRecord = m_rstReasons.DeleteALL("ReasonType=" & eReasonCodes.eKVTicketType & " AND " & "ReasonNo=" & m_lCurrentOffset)
        m_rstReasons.RemoveCacheRec(eReasonCodes.eKVTicketType & ":" & m_lCurrentOffset)
    End Function

    Public Overloads Overrides Function SaveRecord() As Boolean
        If m_rstReasons.Find(eReasonCodes.eKVTicketType, m_lCurrentOffset, False) = True Then
            m_rstReasons.Edit()
        Else
            ' Only a new row gets its key fields set; an edited row keeps the ones it has.
            m_rstReasons.AddNew()
            m_rstReasons.SetFields("ReasonType", eReasonCodes.eKVTicketType)
            m_rstReasons.SetFields("ReasonNo", m_lCurrentOffset)
        End If

        m_rstReasons.SetFields("Description", txtDescription.Text)

        m_rstReasons.Update()
        m_rstReasons.Close()

        Return True


    End Function

    Public Overloads Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset

        If m_rstReasons.Find(eReasonCodes.eKVTicketType, m_lCurrentOffset, True) = True Then

            txtDescription.Text = m_rstReasons.Fields("Description")

        Else
            ' With no stored record for this offset there is nothing to delete.
            DELETEButtonVisible = False
        End If

        m_rstReasons.Close()


        Return True
    End Function

End Class
