''' <summary>
''' Edits one DRS value record keyed by its offset, holding a rate and a description through the
''' cDRSValues recordset. LoadRecord stores the offset in the shared m_lCurrentOffset field and
''' fills the controls, so it must run before the OK or Delete handlers, which save or delete using
''' that same offset. Load and save close the recordset after each use.
''' </summary>
Public Class frmDRSValues
    Inherits PosLink.frmProgramBase
    Private m_rst As New EposDatabase.cDRSValues
    Public Overloads Overrides Function DeleteRecord() As Boolean

        DeleteRecord = m_rst.DeleteALL("Offset = " & m_lCurrentOffset)
        ' The cached copy for the same offset is removed right after its rows are deleted.
        m_rst.RemoveCacheRec(m_lCurrentOffset)
    End Function

    Public Overloads Overrides Function SaveRecord() As Boolean


        ' An existing row is edited in place; otherwise a new row is added and its Offset key is
        ' set once, so Rate and Description are written the same way in both cases.
        If (m_rst.Find("Offset = " & m_lCurrentOffset, False)) Then
            m_rst.Edit()
        Else
            m_rst.AddNew()
            m_rst.SetFields("Offset", m_lCurrentOffset)
        End If
        m_rst.SetFields("Rate", txtRate.DoubleValue)
        m_rst.SetFields("Description", txtDescription.Text)
        m_rst.Update()
        m_rst.Close()
        Return True
    End Function

    Public Overloads Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset
        If (m_rst.Find("Offset = " & m_lCurrentOffset, False)) Then
            txtDescription.Text = m_rst.StringValue("Description")
            txtRate.Text = m_rst.DoubleValue("Rate")
            DELETEButtonVisible = True
        Else
            ' No row exists yet, so the form acts as a new record and Delete stays hidden.
            DELETEButtonVisible = False
        End If
        m_rst.Close()
        Return True
    End Function
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed

        DeleteRecord()

    End Sub


    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed

        SaveRecord()

    End Sub
End Class
