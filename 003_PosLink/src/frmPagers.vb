' Edits one pager record, keyed by its offset, through the load, save and delete hooks of the
' program base form. LoadRecord stores the offset in m_lCurrentOffset and fills the controls from
' the matching record, so it must run before SaveRecord or DeleteRecord, which reuse that offset.
' Each method finds the record, acts on it, then closes the recordset.
Imports EposDatabase

Public Class frmPagers
    Inherits frmProgramBase


    Private m_rstPagers As New cPagers

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Dim oPagerTypes As New cPagerTypes

        oPagerTypes.InitCombo(comPagerType, "NONE")


    End Sub

    Public Overrides Function DeleteRecord() As Boolean

        ' Returns False when no record matches, because DeleteRecord is only assigned on a match.
        If m_rstPagers.Find("PagerOffset=" & m_lCurrentOffset, False) = True Then
            DeleteRecord = m_rstPagers.Delete
        End If
        m_rstPagers.Close()

    End Function

    Public Overrides Function SaveRecord() As Boolean

        ' An existing offset is edited in place; otherwise a new record is added with this offset
        ' as its key.
        If m_rstPagers.Find("PagerOffset = " & m_lCurrentOffset, False) = True Then
            m_rstPagers.Edit()
        Else
            m_rstPagers.AddNew()
            m_rstPagers.SetFields("PagerOffset", m_lCurrentOffset)
        End If

        m_rstPagers.SetFields("Description", txtDescription.Text)
        m_rstPagers.SetFields("PagerDeviceType", comPagerType.SelectedItemData)
        m_rstPagers.SetFields("PagerID", txtPagerID.LongValue)
        SaveRecord = m_rstPagers.Update
        m_rstPagers.Close()


    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        m_lCurrentOffset = lOffset

        txtOffset.Text = m_lCurrentOffset


        If m_rstPagers.Find("PagerOffset = " & m_lCurrentOffset, False) = True Then
            txtDescription.Text = m_rstPagers.StringValue("Description")
            comPagerType.SelectedItemData = m_rstPagers.LongValue("PagerDeviceType")
            txtPagerID.Text = m_rstPagers.LongValue("PagerID")
        Else
            ' With no stored record, the type shows item data 0 and Delete is hidden, since
            ' nothing exists yet to delete.
            comPagerType.SelectedItemData = 0
            DELETEButtonVisible = False
        End If

        m_rstPagers.Close()

        ' Reports success whether or not a record was found.
        Return True

    End Function

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnDeletePressed

        DeleteRecord()

    End Sub

    Private Sub frmPagers_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles MyBase.OnOKPressed
        SaveRecord()
    End Sub

End Class
