''' <summary>
''' Edits one user text translation entry, keyed by the offset LoadRecord receives and stores in
''' m_lCurrentOffset. LoadRecord fetches the entry through cUsrTxt.GetTextRec: when one exists, its
''' original text is shown read-only beside its translation; otherwise both boxes are cleared and
''' the original text stays editable so a new entry can be typed. The base form's OK and delete
''' events call SaveRecord and DeleteRecord, which pass that stored offset back to cUsrTxt, so
''' LoadRecord must run first. Saving also writes the shared learn mode flag from the check box.
''' </summary>
Public Class frmUserText
    Inherits frmProgramBase
    Private m_objTextRec As EposDatabase.cUsrTxt.cUserTextRec = Nothing

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub



    Public Overrides Function DeleteRecord() As Boolean
        Return EposDatabase.cUsrTxt.DeleteUserTextRec(m_lCurrentOffset)
    End Function


    Public Overrides Function SaveRecord() As Boolean
        EposDatabase.cUsrTxt.UpdateUserTextRec(m_lCurrentOffset, txtOriginalText.Text, txtTranslation.Text)
        EposDatabase.cUsrTxt.LearnModeActive = chkLearnMode.Checked
        Return True
    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        m_lCurrentOffset = lOffset

        m_objTextRec = EposDatabase.cUsrTxt.GetTextRec(lOffset)
        chkLearnMode.Checked = EposDatabase.cUsrTxt.LearnModeActive

        txtKey.Text = CStr(lOffset)

        If m_objTextRec IsNot Nothing Then
            txtOriginalText.Text = m_objTextRec.m_szOrigText
            txtOriginalText.Enabled = False
            txtTranslation.Text = m_objTextRec.m_szTranslation
        Else
            txtOriginalText.Text = String.Empty
            txtOriginalText.Enabled = True
            txtTranslation.Text = String.Empty
        End If

        Return True
    End Function

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub
End Class
