''' <summary>
''' Edits one dietary suitability row, picked by an offset, through the text boxes of a form built
''' on frmProgramBase. LoadRecord stores the offset and fills the boxes from that row, and
''' SaveRecord and DeleteRecord then act on the same stored offset, so LoadRecord must run first.
''' The base form's OK and Delete events trigger saving and deleting.
''' </summary>
Public Class frmDietarySuitability

    Inherits PosLink.frmProgramBase

    Dim m_rst As New EposDatabase.cDietarySuitability

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.



    End Sub


    Public Overrides Function DeleteRecord() As Boolean
        ' Removes every row with the current offset, then its cache entry; the result is
        ' DeleteALL's.
        DeleteRecord = m_rst.DeleteALL("Offset = " & m_lCurrentOffset)
        m_rst.RemoveCacheRec(m_lCurrentOffset)
    End Function

    Public Overrides Function SaveRecord() As Boolean

        ' If Open fails, nothing is written, SaveRecord returns False by default and Close still
        ' runs.
        If (m_rst.Open("Select * From " & m_rst.TableName & " Where Offset = " & Me.m_lCurrentOffset, False)) Then

            ' EOF means no row has this offset yet, so a new row carrying the offset is added
            ' instead of edited.
            If (Not m_rst.EOF) Then
                m_rst.Edit()
            Else
                m_rst.AddNew()
                m_rst.SetFields("Offset", m_lCurrentOffset)
            End If

            m_rst.SetFields("Description", Me.txtDescription.Text)
            m_rst.SetFields("Shortname", Me.txtShortname.Text)
            m_rst.SetFields("ThumbURL", Me.txtThumbURL.Text)
            m_rst.SetFields("IconURL", Me.txtIconURL.Text)
            m_rst.SetFields("Tooltip", Me.txtTooltip.Text)

            SaveRecord = m_rst.Update

        End If
        m_rst.Close()

    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset
        If (m_rst.Open("Select * From " & m_rst.TableName & " Where Offset = " & m_lCurrentOffset, False)) Then
            ' True once the query opens, even if no row matches.
            LoadRecord = True
            If (Not m_rst.EOF) Then
                txtDescription.Text = m_rst.StringValue("Description")
                txtShortname.Text = m_rst.Fields("Shortname")
                txtThumbURL.Text = m_rst.Fields("ThumbURL")
                txtIconURL.Text = m_rst.Fields("IconURL")
                txtTooltip.Text = m_rst.Fields("Tooltip")
            Else
                ' Hides Delete, since there is no stored row to remove.
                Me.DELETEButtonVisible = False     'not record in database
            End If
        Else
            Me.DELETEButtonVisible = False     'not record in database
        End If
        m_rst.Close()

    End Function

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnDeletePressed
        DeleteRecord()
    End Sub


    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles MyBase.OnOKPressed

        ' The Boolean result is not checked here.
        SaveRecord()

    End Sub


  
End Class
