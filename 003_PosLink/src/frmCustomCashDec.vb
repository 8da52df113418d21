''' <summary>
''' Edits one custom cash declaration record, keyed by CustomCashNo, on top of the shared program
''' form. LoadRecord stores the number it is given in m_lCurrentOffset and fills the controls from
''' the matching row, or hides Delete when no row exists. SaveRecord and DeleteRecord later reuse
''' that same number when OK or Delete is pressed, so LoadRecord must run first. Load and Save both
''' close the shared recordset before returning.
''' </summary>
Public Class frmCustomCashDec
    Inherits PosLink.frmProgramBase

    Private m_rstCustomCashDec As New EposDatabase.cCustomCashDec

#Region "Form Stuff"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Dim Media As New EposDatabase.cMedia
        ' Fills the media combo before any record is loaded, so LoadRecord can select an entry by
        ' its item data.
        Media.InitCombo(comMedia, "")
    End Sub
#End Region
#Region "Form Functions"

    Public Overrides Function DeleteRecord() As Boolean
        DeleteRecord = m_rstCustomCashDec.DeleteALL("CustomCashNo = " & m_lCurrentOffset)
        ' Removes the cache entry keyed by the same number as the deleted rows.
        m_rstCustomCashDec.RemoveCacheRec(m_lCurrentOffset)
    End Function

    Public Overrides Function SaveRecord() As Boolean
        ' An existing row is edited in place. Otherwise a new row is added and given its key here,
        ' because an edited row already has one.
        If m_rstCustomCashDec.Find("CustomCashNo = " & m_lCurrentOffset, False) Then
            m_rstCustomCashDec.Edit()
        Else
            m_rstCustomCashDec.AddNew()
            m_rstCustomCashDec.SetFields("CustomCashNo", m_lCurrentOffset)
        End If
        m_rstCustomCashDec.SetFields("Description", txtDescription.Text)
        m_rstCustomCashDec.SetFields("MediaNo", comMedia.SelectedItemData)
        ' Val reads only the leading number, so blank or non-numeric text such as "abc" stores 0,
        ' and "2.5x" stores 2.5.
        m_rstCustomCashDec.SetFields("Factor", Val(txtFactor.Text))
        m_rstCustomCashDec.SetFields("EnterByValue", chkEntryByValue.Checked)
        m_rstCustomCashDec.Update()
        m_rstCustomCashDec.Close()

        Return True
    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset

        If m_rstCustomCashDec.Find("CustomCashNo = " & m_lCurrentOffset, False) Then
            txtDescription.Text = m_rstCustomCashDec.Fields("Description")
            comMedia.SelectedItemData = m_rstCustomCashDec.Fields("MediaNo")
            txtFactor.Text = m_rstCustomCashDec.Fields("Factor")
            chkEntryByValue.Checked = m_rstCustomCashDec.Fields("EnterByValue")
        Else
            ' No row exists for this number yet, so there is nothing to delete, and the other
            ' controls keep whatever they already held.
            DELETEButtonVisible = False
        End If
        m_rstCustomCashDec.Close()

        Return True
    End Function

#End Region
#Region "Form Events"

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        Call DeleteRecord()
    End Sub
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        Call SaveRecord()
    End Sub
#End Region
End Class
