' Edits one play-link area record, identified by an integer offset. LoadRecord stores the offset
' and fills the controls from the matching row, or sets defaults when no row exists. SaveRecord
' and DeleteRecord then act on that same stored offset, so a record must be loaded before OK or
' Delete is pressed. The OK and Delete events call SaveRecord and DeleteRecord. Load and Save
' close the recordset when they finish.
Imports EposDatabase
Imports CustomControl

Public Class frmPlayLinkAreas

	''' <summary>
	''' The recordset wrapper used by all three record methods; each method locates its row through
	''' a Find filter on Offset.
	''' </summary>
	Dim m_rstPlayLinkAreas As New cPlayLinkAreas

	Public Sub New()

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		FlagsControl1.ClearFlagDescriptions()
		' Clearing the descriptions first leaves flag 1 as the only labelled flag. Its state is
		' stored in the Flags1 column.
		FlagsControl1.SetFlagText(1, "Allow Advance Booking")

	End Sub

	''' <summary>
	''' Deletes every row whose Offset matches the loaded offset, then removes that offset's cached
	''' entry. The result comes only from DeleteALL; the cache removal runs whether or not the
	''' delete succeeded.
	''' </summary>
	Public Overrides Function DeleteRecord() As Boolean

		Dim bSuccess As Boolean

		bSuccess = m_rstPlayLinkAreas.DeleteALL("Offset = " & m_lCurrentOffset)
		m_rstPlayLinkAreas.RemoveCacheRec(m_lCurrentOffset)

		Return bSuccess

	End Function


	''' <summary>
	''' Edits the row if one exists for the current offset. Otherwise it adds a new row and sets its
	''' Offset key. Numeric fields are taken from each control's LongValue, not its Text. The method
	''' always returns True.
	''' </summary>
	Public Overrides Function SaveRecord() As Boolean

		If m_rstPlayLinkAreas.Find("Offset = " & m_lCurrentOffset, False) = True Then
			m_rstPlayLinkAreas.Edit()

		Else
			m_rstPlayLinkAreas.AddNew()
			m_rstPlayLinkAreas.SetFields("Offset", m_lCurrentOffset)

		End If

		m_rstPlayLinkAreas.SetFields("Description", txtDescription.Text)
		m_rstPlayLinkAreas.SetFields("MaxSeatsPerTable", txtSeatsPerTable.LongValue)
		m_rstPlayLinkAreas.SetFields("MaxTables", txtMaxTables.LongValue)
		m_rstPlayLinkAreas.SetFields("MaxCapacity", txtMaxCapacity.LongValue)
		m_rstPlayLinkAreas.SetFields("PlayDuration", txtPlayDuration.LongValue)
		m_rstPlayLinkAreas.SetFields("MaxBookingsPerSlot", txtMaxBookings.LongValue)
		m_rstPlayLinkAreas.SetFields("BookingStartHour", txtBookingStartHour.LongValue)
		m_rstPlayLinkAreas.SetFields("BookingStartMin", txtBookingStartMin.LongValue)
		m_rstPlayLinkAreas.SetFields("BookingEndHour", txtBookingEndHour.LongValue)
		m_rstPlayLinkAreas.SetFields("BookingEndMin", txtBookingEndMin.LongValue)
		' Writes the bitmask from FlagsControl1. LoadRecord assigns this column back to the
		' control's Flag property.
		m_rstPlayLinkAreas.SetFields("Flags1", FlagsControl1.Flag)
		m_rstPlayLinkAreas.SetFields("MinBookingQty", txtMinBookingQty.LongValue)

		m_rstPlayLinkAreas.SetFields("ReceiptText01", txtReceiptLine1.Text)
		m_rstPlayLinkAreas.SetFields("ReceiptText02", txtReceiptLine2.Text)
		m_rstPlayLinkAreas.SetFields("ReceiptText03", txtReceiptLine3.Text)
		m_rstPlayLinkAreas.SetFields("ReceiptText04", txtReceiptLine4.Text)
		m_rstPlayLinkAreas.SetFields("ReceiptText05", txtReceiptLine5.Text)
		m_rstPlayLinkAreas.SetFields("ReceiptText06", txtReceiptLine6.Text)
		m_rstPlayLinkAreas.SetFields("ReceiptText07", txtReceiptLine7.Text)
		m_rstPlayLinkAreas.SetFields("ReceiptText08", txtReceiptLine8.Text)
		m_rstPlayLinkAreas.SetFields("ReceiptText09", txtReceiptLine9.Text)
		m_rstPlayLinkAreas.SetFields("ReceiptText10", txtReceiptLine10.Text)

		' Commits the edited or new row, then closes the recordset, as LoadRecord does.
		m_rstPlayLinkAreas.Update()
		m_rstPlayLinkAreas.Close()

		Return True

	End Function

	''' <summary>
	''' Stores lOffset for later saves and deletes and shows it on the form; szItemData is not used.
	''' If no row matches the offset, the numeric fields show 0 and the Delete button is hidden. The
	''' method always returns True.
	''' </summary>
	Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

		m_lCurrentOffset = lOffset

		txtOffset.Text = m_lCurrentOffset

		If m_rstPlayLinkAreas.Find("Offset = " & m_lCurrentOffset, False) = True Then
			txtDescription.Text = m_rstPlayLinkAreas.StringValue("Description")
			txtSeatsPerTable.Text = m_rstPlayLinkAreas.LongValue("MaxSeatsPerTable")
			txtMaxTables.Text = m_rstPlayLinkAreas.LongValue("MaxTables")
			txtMaxCapacity.Text = m_rstPlayLinkAreas.LongValue("MaxCapacity")
			txtPlayDuration.Text = m_rstPlayLinkAreas.LongValue("PlayDuration")
			txtMaxBookings.Text = m_rstPlayLinkAreas.LongValue("MaxBookingsPerSlot")
			txtBookingStartHour.Text = m_rstPlayLinkAreas.LongValue("BookingStartHour")
			txtBookingStartMin.Text = m_rstPlayLinkAreas.LongValue("BookingStartMin")
			txtBookingEndHour.Text = m_rstPlayLinkAreas.LongValue("BookingEndHour")
			txtBookingEndMin.Text = m_rstPlayLinkAreas.LongValue("BookingEndMin")
			FlagsControl1.Flag = m_rstPlayLinkAreas.LongValue("Flags1")
			txtMinBookingQty.Text = m_rstPlayLinkAreas.LongValue("MinBookingQty")

			txtReceiptLine1.Text = m_rstPlayLinkAreas.StringValue("ReceiptText01")
			txtReceiptLine2.Text = m_rstPlayLinkAreas.StringValue("ReceiptText02")
			txtReceiptLine3.Text = m_rstPlayLinkAreas.StringValue("ReceiptText03")
			txtReceiptLine4.Text = m_rstPlayLinkAreas.StringValue("ReceiptText04")
			txtReceiptLine5.Text = m_rstPlayLinkAreas.StringValue("ReceiptText05")
			txtReceiptLine6.Text = m_rstPlayLinkAreas.StringValue("ReceiptText06")
			txtReceiptLine7.Text = m_rstPlayLinkAreas.StringValue("ReceiptText07")
			txtReceiptLine8.Text = m_rstPlayLinkAreas.StringValue("ReceiptText08")
			txtReceiptLine9.Text = m_rstPlayLinkAreas.StringValue("ReceiptText09")
			txtReceiptLine10.Text = m_rstPlayLinkAreas.StringValue("ReceiptText10")
		Else
			txtDescription.Text = ""
			txtSeatsPerTable.Text = "0"
			txtMaxTables.Text = "0"
			txtMaxBookings.Text = "0"
			txtMaxCapacity.Text = "0"
			txtPlayDuration.Text = "0"
			txtMaxBookings.Text = "0"
			txtBookingStartHour.Text = "0"
			txtBookingStartMin.Text = "0"
			txtBookingEndHour.Text = "0"
			txtBookingEndMin.Text = "0"
			FlagsControl1.Flag = 0
			DELETEButtonVisible = False
		End If

		m_rstPlayLinkAreas.Close()

		Return True


	End Function

	''' <summary>
	''' The return value of DeleteRecord is ignored.
	''' </summary>
	Private Sub frmCID_OnDeletePressed(sender As Object, e As System.EventArgs) Handles Me.OnDeletePressed
		DeleteRecord()
	End Sub

	''' <summary>
	''' SaveRecord writes the controls to the row for the offset stored by LoadRecord.
	''' </summary>
	Private Sub frmCID_OnOKPressed(sender As Object, e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
		SaveRecord()
	End Sub

End Class
