' Edits one modifier record, keyed by the current offset. LoadRecord fills the text boxes and must
' run first, since it sets m_lCurrentOffset, which SaveRecord and DeleteRecord use as ModifierNo.
' Saving inserts or updates the record, and loading and saving close the recordset afterwards. The
' base form's OK and Delete events route to SaveRecord and DeleteRecord.
Imports EposDatabase
Imports EposComms.Units
Imports EposComms

Public Class frmModifers
    Inherits frmProgramBase

    Private m_rstModifiers As New cModifiers

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Overrides Function DeleteRecord() As Boolean
        ' Removes every row matching the key, then drops the cache entry keyed by the offset as
        ' text.
        DeleteRecord = m_rstModifiers.DeleteALL("ModifierNo = " & m_lCurrentOffset)
        m_rstModifiers.RemoveCacheRec(CStr(m_lCurrentOffset))
    End Function

    Public Overrides Function SaveRecord() As Boolean

        ' A match edits the existing row, and no match adds one. Only a new row gets ModifierNo
        ' set: for example, offset 7 with no match adds a row with ModifierNo 7.
        If m_rstModifiers.Find("ModifierNo = " & m_lCurrentOffset, False) Then
            m_rstModifiers.Edit()
        Else
            m_rstModifiers.AddNew()
            m_rstModifiers.SetFields("ModifierNo", m_lCurrentOffset)
        End If

        m_rstModifiers.SetFields("Description", txtDescription.Text)
        m_rstModifiers.SetFields("Factor", txtFactor.DoubleValue)
        m_rstModifiers.SetFields("ItemPrefix", txtItemPrefix.Text)
        m_rstModifiers.SetFields("ItemSuffix", txtItemSuffix.Text)
        m_rstModifiers.Update()
        m_rstModifiers.Close()
        SaveRecord = True

    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        m_lCurrentOffset = lOffset
        txtOffset.Text = CStr(m_lCurrentOffset)

        ' Delete is offered only when a stored modifier exists for this offset.
        If m_rstModifiers.Find("ModifierNo = " & m_lCurrentOffset, False) Then
            txtDescription.Text = m_rstModifiers.StringValue("Description")
            txtFactor.Text = CStr(m_rstModifiers.DoubleValue("Factor"))
            txtItemPrefix.Text = m_rstModifiers.StringValue("ItemPrefix")
            txtItemSuffix.Text = m_rstModifiers.StringValue("ItemSuffix")

            DELETEButtonVisible = True
        Else
            DELETEButtonVisible = False
        End If

        m_rstModifiers.Close()
        ' Returns True whether or not a record was found.
        LoadRecord = True

    End Function

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        Call DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        Call SaveRecord()
    End Sub

    Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label3.Click

    End Sub
End Class
