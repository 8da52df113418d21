''' <summary>
''' Edits one allergen row keyed by the current offset. LoadRecord stores the offset, fills the
''' linked-allergen list, copies the row into the fields and hides Delete when no row exists.
''' SaveRecord reopens that offset and updates or inserts it, and the OK and Delete events run
''' SaveRecord and DeleteRecord, so LoadRecord must run first.
''' </summary>
Public Class frmAllergens
	Dim m_rst As New EposDatabase.cAllergens

	Public Overrides Function DeleteRecord() As Boolean
		DeleteRecord = m_rst.DeleteALL("Offset = " & m_lCurrentOffset)
		m_rst.RemoveCacheRec(m_lCurrentOffset)
	End Function

	Public Overrides Function SaveRecord() As Boolean
		Dim bOK As Boolean
		' Save acts as update or insert: a missing row is added with the current offset. bOK stays
		' False if the query fails to open.
		If m_rst.Open("Select * From " & m_rst.TableName & " Where Offset = " & m_lCurrentOffset, False) Then
			If Not m_rst.EOF Then
				m_rst.Edit()
			Else
				m_rst.AddNew()
				m_rst.SetFields("Offset", m_lCurrentOffset)
			End If

			m_rst.SetFields("LinkedAllergen", comLinkedAllergen.LongSelectedItemData)
			m_rst.SetFields("Description", txtDescription.Text)
			m_rst.SetFields("Shortname", txtShortname.Text)
			m_rst.SetFields("ThumbURL", txtThumbURL.Text)
			m_rst.SetFields("IconURL", txtIconURL.Text)
			m_rst.SetFields("Tooltip", txtTooltip.Text)

			bOK = m_rst.Update()
		End If

		m_rst.Close()

		SaveRecord = bOK
	End Function

	Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
		Dim bOK As Boolean
		' Keep the current offset for record
		m_lCurrentOffset = lOffset

		' Show the offset of the record
		txtOffset.Text = m_lCurrentOffset
		m_rst.InitLinkedAllergens(lOffset, comLinkedAllergen, "Not Linked")

		' Put the record into the edit fields
		If m_rst.Open("Select * From " & m_rst.TableName & " Where Offset = " & m_lCurrentOffset, False) Then
			' True once the query opens, even with no row, so a new offset loads as an empty form.
			bOK = True
			If Not m_rst.EOF Then
				txtDescription.Text = m_rst.StringValue("Description")
				comLinkedAllergen.SelectedItemData = m_rst.LongValue("LinkedAllergen")
				txtShortname.Text = m_rst.StringValue("Shortname")
				txtThumbURL.Text = m_rst.StringValue("ThumbURL")
				txtIconURL.Text = m_rst.StringValue("IconURL")
				txtTooltip.Text = m_rst.StringValue("Tooltip")
			Else
				DELETEButtonVisible = False
				comLinkedAllergen.SelectedItemData = 0
			End If
		Else
			DELETEButtonVisible = False
		End If

		' If the stored linked value matches no list entry, the first entry is selected.
		If comLinkedAllergen.SelectedItemData Is Nothing Then
			comLinkedAllergen.SelectedIndex = 0
		End If

		m_rst.Close()

		LoadRecord = bOK
	End Function

	Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnDeletePressed
		DeleteRecord()
	End Sub

	Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles MyBase.OnOKPressed
		SaveRecord()
	End Sub
End Class
