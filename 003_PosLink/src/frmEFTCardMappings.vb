Public Class frmEFTCardMappings

    Dim m_rstCardMappings As New EposDatabase.cEFTCardMappings

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

        Dim oMedia As New EposDatabase.cMedia

        oMedia.InitCombo(comMedias, "Not Set")

        m_rstCardMappings.InitFlags(1, FlagsControl1)

    End Sub

    Public Overrides Function DeleteRecord() As Boolean

        Dim blnResult As Boolean

        ' Deletes by the current mapping number and returns only this result; the cache entry is
        ' removed whether or not the delete succeeded.
        blnResult = m_rstCardMappings.DeleteALL("MappingNo = " & m_lCurrentOffset)

        'Remove this card mapping from the cache
        m_rstCardMappings.RemoveCacheRec(m_lCurrentOffset)

        Return blnResult

    End Function

    ''' <summary>
    ''' Always returns True; MappingNo is written only when adding, so an edit keeps its existing
    ''' key.
    ''' </summary>
    Public Overrides Function SaveRecord() As Boolean

        'Find the card mapping we want to change
        If m_rstCardMappings.Find("MappingNo = " & m_lCurrentOffset, False) Then
            m_rstCardMappings.Edit()
        Else
            m_rstCardMappings.AddNew()

            ' As we are adding a record set the index key fields
            m_rstCardMappings.SetFields("MappingNo", m_lCurrentOffset)

        End If

        m_rstCardMappings.SetFields("Flags1", FlagsControl1.Flag)
        m_rstCardMappings.SetFields("MediaString", txtDescription.Text)
        m_rstCardMappings.SetFields("MediaNo", comMedias.SelectedItemData)

        m_rstCardMappings.Update()
        ' Closed after every save, as LoadRecord does after every load.
        m_rstCardMappings.Close()


        Return True

    End Function

    ''' <summary>
    ''' The current offset is stored first because SaveRecord and DeleteRecord build their MappingNo
    ''' filter from it.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset
        If m_rstCardMappings.Find("MappingNo = " & m_lCurrentOffset, False) Then

            txtDescription.Text = m_rstCardMappings.StringValue("MediaString")

            comMedias.SelectedItemData = m_rstCardMappings.LongValue("MediaNo")


            'Sets up the flags
            FlagsControl1.Flag = m_rstCardMappings.LongValue("Flags1")

        Else
            ' Not there so cannot delete it
            DELETEButtonVisible = False
        End If

        m_rstCardMappings.Close()

        Return True

    End Function

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed

        DeleteRecord()

    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed

        SaveRecord()

    End Sub

End Class
