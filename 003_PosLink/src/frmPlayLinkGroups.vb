''' <summary>
''' Edits one play link group row, keyed by the offset kept in m_lCurrentOffset. LoadRecord sets
''' that offset first, then fills the controls from the matching row, or blanks them and hides
''' delete when no row exists. The OK handler runs SaveRecord, which edits that row or adds one with
''' the offset. The delete handler removes every row with the offset and drops its cache entry.
''' Loading and saving both close the recordset when done.
''' </summary>
Public Class frmPlayLinkGroups
    Private m_rstPlayLinkGroups As New EposDatabase.cPlayLinkGroups

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        FlagsControl1.ClearFlagDescriptions()

        ' The combo is filled here so that LoadRecord can later select the stored deposit type by
        ' its item data.
        EposDatabase.cPlayLinkGroups.InitDepositTypeCombo(comDepositType)
    End Sub

	Public Overrides Function DeleteRecord() As Boolean
		DeleteRecord = m_rstPlayLinkGroups.DeleteALL("Offset = " & m_lCurrentOffset)
		' The cache key is the offset as text, so offset 5 drops the entry "5".
		Call m_rstPlayLinkGroups.RemoveCacheRec(CStr(m_lCurrentOffset))
	End Function
	
	Public Overrides Function SaveRecord() As Boolean
		SaveRecord = False

		' An existing row is edited in place and keeps its offset, while a new row is given the
		' offset.
		If (m_rstPlayLinkGroups.Find("Offset = " & m_lCurrentOffset, False) = True) Then
			Call m_rstPlayLinkGroups.Edit()
		Else
			Call m_rstPlayLinkGroups.AddNew()
			Call m_rstPlayLinkGroups.SetFields("Offset", m_lCurrentOffset)
		End If

        Call m_rstPlayLinkGroups.SetFields("DepositPerc", txtDepositPerc.DoubleValue)
        Call m_rstPlayLinkGroups.SetFields("Description", txtDescription.Text)
        Call m_rstPlayLinkGroups.SetFields("CapacityUnit", txtCapacityUnit.LongValue)
        Call m_rstPlayLinkGroups.SetFields("Flags1", FlagsControl1.Flag)
        Call m_rstPlayLinkGroups.SetFields("DepositType", comDepositType.SelectedItemData)

        ' Update writes the buffered field values before the recordset is closed.
        Call m_rstPlayLinkGroups.Update()

		Call m_rstPlayLinkGroups.Close()
		SaveRecord = True
	End Function
	
	Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
		LoadRecord = True
		m_lCurrentOffset = lOffset
		txtOffset.Text = CStr(m_lCurrentOffset)

        If (m_rstPlayLinkGroups.Find("Offset = " & m_lCurrentOffset, False) = True) Then
            txtDescription.Text = m_rstPlayLinkGroups.StringValue("Description")
            txtCapacityUnit.Text = m_rstPlayLinkGroups.LongValue("CapacityUnit")
            txtDepositPerc.Text = m_rstPlayLinkGroups.DoubleValue("DepositPerc")
            FlagsControl1.Flag = m_rstPlayLinkGroups.LongValue("Flags1")
            comDepositType.SelectedItemData = m_rstPlayLinkGroups.IntValue("DepositType")
        Else
            ' Only the description and capacity are reset. The deposit percent, flags and deposit
            ' type keep whatever values the controls already held.
            txtDescription.Text = ""
            txtCapacityUnit.Text = "0"
            DELETEButtonVisible = False
        End If

		Call m_rstPlayLinkGroups.Close()
	End Function
	
	Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
		Call DeleteRecord()
	End Sub
	
	Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
		Call SaveRecord()
	End Sub
	
End Class
