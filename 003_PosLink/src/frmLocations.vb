' Edits one location record together with the items that location prohibits in five categories:
' adjustments, seating areas, prompt groups, timed events and clerks. LoadRecord stores the
' location number in m_lCurrentOffset, shows the description, fills five toggle lists from their
' master tables and ticks each entry that has a restriction row for this location. SaveRecord
' writes the location row, then deletes every restriction row for the location and inserts one row
' per ticked entry. DeleteRecord removes the location and its restrictions. The base form's OK and
' Delete events call SaveRecord and DeleteRecord, which both act on the m_lCurrentOffset value
' last set by LoadRecord.
Imports EposDatabase
Imports CustomControl

''' <summary>
''' Class for the frmLocations Form
''' </summary>
''' <remarks>Derived from the frmProgramBase form</remarks>
Public Class frmLocations
    Inherits frmProgramBase

    ''' <summary>
    ''' Location table wrapper shared by all three overrides; each method opens it with Find and
    ''' closes it again before returning.
    ''' </summary>
    Private m_rstLocations As New EposDatabase.cLocations
    ''' <summary>
    ''' Restriction rows, each holding LocationNo, RestrictType (the category) and Offset (the
    ''' number of the prohibited item, taken from a list entry's ItemData).
    ''' </summary>
    Private m_rstLocationsRestrict As New EposDatabase.cLocationsRestrict
    ''' <summary>
    ''' Sets up the form
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Overrides for DeleteRecord
    ''' </summary>
    ''' <returns>boolean</returns>
    Public Overrides Function DeleteRecord() As Boolean
        ' Both deletes filter on the current location number. Only the restriction delete's result
        ' is returned, so a failed location delete does not change the return value.
        m_rstLocations.DeleteALL("LocationNo = " & m_lCurrentOffset)
        Dim bResult As Boolean = m_rstLocationsRestrict.DeleteALL("LocationNo=" & m_lCurrentOffset)
        ' The location cache drops only this one record, while the restriction cache is cleared as
        ' a whole.
        m_rstLocations.RemoveCacheRec(m_lCurrentOffset)
        m_rstLocationsRestrict.ClearCache()
        Return bResult
    End Function
    ''' <summary>
    ''' Override for SaveRecord
    ''' </summary>
    ''' <returns>boolean</returns>
    Public Overrides Function SaveRecord() As Boolean
        ' Find chooses between editing an existing row and adding a new one. LocationNo is set
        ' only on the add path, because a found row already carries it.
        If m_rstLocations.Find("LocationNo = " & m_lCurrentOffset) Then
            m_rstLocations.Edit()
        Else
            m_rstLocations.AddNew()
            m_rstLocations.SetFields("LocationNo", m_lCurrentOffset)
        End If
        m_rstLocations.SetFields("Description", txtDescription.Text)
        m_rstLocations.Update()
        ' The location set is closed before the restriction rows are rewritten.
        m_rstLocations.Close()

        ' Restrictions are replaced rather than merged, so unticking an entry removes its row
        ' simply by not re-adding it. For example, if location 3 had clerks 1 and 4 prohibited and
        ' clerk 4 is unticked, only the row (3, raClerk, 1) exists after saving.
        m_rstLocationsRestrict.DeleteALL("LocationNo=" & m_lCurrentOffset)
        m_rstLocationsRestrict.ClearCache()
        ' This Find with raNone runs after the delete and cache clear and before the first AddNew.
        ' Its result is not checked.
        m_rstLocationsRestrict.Find(m_lCurrentOffset, EposDatabase.cLocationsRestrict.eRestrictType.raNone)
        Dim roi As RoundedListview.RoundedListViewItem
        ' A ticked entry (ToggleState True) means prohibited. ItemData holds the item number that
        ' LoadRecord copied from the master table.
        For Each roi In lstProhibAdjustments.GetItems() 'Adjustments
            If roi.ToggleState = True Then
                m_rstLocationsRestrict.AddNew()
                m_rstLocationsRestrict.SetFields("LocationNo", m_lCurrentOffset)
                m_rstLocationsRestrict.SetFields("RestrictType", EposDatabase.cLocationsRestrict.eRestrictType.raAdjustments)
                m_rstLocationsRestrict.SetFields("Offset", roi.ItemData)
                m_rstLocationsRestrict.Update()

            End If
        Next

        ' Same pattern as the adjustments loop. Only the RestrictType differs, and LoadRecord uses
        ' that value to decide which list gets ticked.
        For Each roi In lstProhibitedSeatingAreas.GetItems()
            If roi.ToggleState = True Then
                m_rstLocationsRestrict.AddNew()
                m_rstLocationsRestrict.SetFields("LocationNo", m_lCurrentOffset)
                m_rstLocationsRestrict.SetFields("RestrictType", EposDatabase.cLocationsRestrict.eRestrictType.raSeatingAreas)
                m_rstLocationsRestrict.SetFields("Offset", roi.ItemData)
                m_rstLocationsRestrict.Update()
            End If
        Next

        For Each roi In lstProhibitedPromptGroups.GetItems()
            If roi.ToggleState = True Then
                m_rstLocationsRestrict.AddNew()
                m_rstLocationsRestrict.SetFields("LocationNo", m_lCurrentOffset)
                m_rstLocationsRestrict.SetFields("RestrictType", EposDatabase.cLocationsRestrict.eRestrictType.raPromptGroup)
                m_rstLocationsRestrict.SetFields("Offset", roi.ItemData)
                m_rstLocationsRestrict.Update()
            End If
        Next

        For Each roi In lstProhibitedTimedEvents.GetItems()
            If roi.ToggleState = True Then
                m_rstLocationsRestrict.AddNew()
                m_rstLocationsRestrict.SetFields("LocationNo", m_lCurrentOffset)
                m_rstLocationsRestrict.SetFields("RestrictType", EposDatabase.cLocationsRestrict.eRestrictType.raTimedEvents)
                m_rstLocationsRestrict.SetFields("Offset", roi.ItemData)
                m_rstLocationsRestrict.Update()
            End If
        Next

        ' Clerk entries carry ClerkID in ItemData, so the Offset stored here is a clerk ID rather
        ' than a sequence number.
        For Each roi In lstProhibitedClerks.GetItems()
            If roi.ToggleState = True Then
                m_rstLocationsRestrict.AddNew()
                m_rstLocationsRestrict.SetFields("LocationNo", m_lCurrentOffset)
                m_rstLocationsRestrict.SetFields("RestrictType", EposDatabase.cLocationsRestrict.eRestrictType.raClerk)
                m_rstLocationsRestrict.SetFields("Offset", roi.ItemData)
                m_rstLocationsRestrict.Update()
            End If
        Next


        m_rstLocationsRestrict.Close()
        ' Returns True whatever happened in the inserts above.
        Return True
    End Function
    ''' <summary>
    ''' Override for LoadRecord
    ''' </summary>
    ''' <returns>boolean</returns>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        Dim roi As RoundedListview.RoundedListViewItem
        ' Stored for SaveRecord and DeleteRecord, which have no parameter of their own.
        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset
        ' When the location is not found, the form treats it as new and hides Delete. The
        ' description box is not written in that case.
        If m_rstLocations.Find("LocationNo = " & m_lCurrentOffset) Then
            txtDescription.Text = m_rstLocations.Fields("Description")
        Else
            DELETEButtonVisible = False
        End If
        m_rstLocations.Close()

        Dim rstAdjustments As New EposDatabase.cAdjustments
        Dim rstSeatingAreas As New EposDatabase.cSeatingAreas
        Dim rstPromptGroup As New EposDatabase.cPrompGroupsHead
        Dim rstTimedEvent As New EposDatabase.cTimedEvent
        Dim rstClerk As New EposDatabase.cClerk

        ' Each list is cleared and its columns are re-added on every load, so loading another
        ' record rebuilds the lists instead of appending to them. Column 3 is the toggle column,
        ' and MultiToggleMode lets several entries be ticked at once.
        lstProhibAdjustments.ClearItems()
        lstProhibAdjustments.AddCol(1, 1, 50, StringAlignment.Near, "No")
        lstProhibAdjustments.AddCol(2, 1, 250, StringAlignment.Near, "Description")
        lstProhibAdjustments.AddCol(3, 1, 100, StringAlignment.Near, "Prohibit")

        lstProhibAdjustments.ItemPadding = 10
        lstProhibAdjustments.MultiToggleMode = True
        lstProhibAdjustments.SetToggleCol(3, "Prohibit", String.Empty)
        lstProhibAdjustments.DisableDoubleClick = True

        lstProhibitedSeatingAreas.ClearItems()
        lstProhibitedSeatingAreas.AddCol(1, 1, 50, StringAlignment.Near, "No")
        lstProhibitedSeatingAreas.AddCol(2, 1, 250, StringAlignment.Near, "Description")
        lstProhibitedSeatingAreas.AddCol(3, 1, 100, StringAlignment.Near, "Prohibit")

        lstProhibitedSeatingAreas.ItemPadding = 10
        lstProhibitedSeatingAreas.MultiToggleMode = True
        lstProhibitedSeatingAreas.SetToggleCol(3, "Prohibit", String.Empty)
        lstProhibitedSeatingAreas.DisableDoubleClick = True

        lstProhibitedPromptGroups.ClearItems()
        lstProhibitedPromptGroups.AddCol(1, 1, 50, StringAlignment.Near, "No")
        lstProhibitedPromptGroups.AddCol(2, 1, 250, StringAlignment.Near, "Description")
        lstProhibitedPromptGroups.AddCol(3, 1, 100, StringAlignment.Near, "Prohibit")

        lstProhibitedPromptGroups.ItemPadding = 10
        lstProhibitedPromptGroups.MultiToggleMode = True
        lstProhibitedPromptGroups.SetToggleCol(3, "Prohibit", String.Empty)
        lstProhibitedPromptGroups.DisableDoubleClick = True

        lstProhibitedTimedEvents.ClearItems()
        lstProhibitedTimedEvents.AddCol(1, 1, 50, StringAlignment.Near, "No")
        lstProhibitedTimedEvents.AddCol(2, 1, 250, StringAlignment.Near, "Description")
        lstProhibitedTimedEvents.AddCol(3, 1, 100, StringAlignment.Near, "Prohibit")

        lstProhibitedTimedEvents.ItemPadding = 10
        lstProhibitedTimedEvents.MultiToggleMode = True
        lstProhibitedTimedEvents.SetToggleCol(3, "Prohibit", String.Empty)
        lstProhibitedTimedEvents.DisableDoubleClick = True

        lstProhibitedClerks.ClearItems()
        lstProhibitedClerks.AddCol(1, 1, 50, StringAlignment.Near, "No")
        lstProhibitedClerks.AddCol(2, 1, 250, StringAlignment.Near, "Description")
        lstProhibitedClerks.AddCol(3, 1, 100, StringAlignment.Near, "Prohibit")

        lstProhibitedClerks.ItemPadding = 10
        lstProhibitedClerks.MultiToggleMode = True
        lstProhibitedClerks.SetToggleCol(3, "Prohibit", String.Empty)
        lstProhibitedClerks.DisableDoubleClick = True

        ' Each master table is read in number order up to EOF, one list entry per record.
        rstAdjustments.OrderBy = "AdjustmentNo"
        rstAdjustments.Find("", True)
        Do While Not rstAdjustments.EOF
            roi = New RoundedListview.RoundedListViewItem
            roi.SetItem(1, 1, rstAdjustments.Fields("AdjustmentNo"))
            roi.SetItem(2, 1, rstAdjustments.Fields("Description"))
            ' ItemData is the value SaveRecord writes as Offset and the value the ticking passes
            ' below compare against.
            roi.ItemData = rstAdjustments.Fields("AdjustmentNo")
            lstProhibAdjustments.AddItem(roi)
            rstAdjustments.MoveNext()
        Loop
        rstAdjustments.Close()

        'Load Prompt Groups
        rstPromptGroup.OrderBy = "PromptGroupNo"
        rstPromptGroup.Find("", True)
        Do While Not rstPromptGroup.EOF
            roi = New RoundedListview.RoundedListViewItem
            roi.SetItem(1, 1, rstPromptGroup.Fields("PromptGroupNo"))
            roi.SetItem(2, 1, rstPromptGroup.Fields("Description"))
            roi.ItemData = rstPromptGroup.Fields("PromptGroupNo")
            lstProhibitedPromptGroups.AddItem(roi)
            rstPromptGroup.MoveNext()
        Loop
        rstPromptGroup.Close()

        ' Seating areas are loaded after prompt groups. The order does not matter, because each
        ' table fills only its own list.
        rstSeatingAreas.OrderBy = "AreaNo"
        rstSeatingAreas.Find("", True)
        Do While Not rstSeatingAreas.EOF
            roi = New RoundedListview.RoundedListViewItem
            roi.SetItem(1, 1, rstSeatingAreas.Fields("AreaNo"))
            roi.SetItem(2, 1, rstSeatingAreas.Fields("Description"))
            roi.ItemData = rstSeatingAreas.Fields("AreaNo")
            lstProhibitedSeatingAreas.AddItem(roi)
            rstSeatingAreas.MoveNext()
        Loop
        rstSeatingAreas.Close()

        rstTimedEvent.OrderBy = "EventNo"
        rstTimedEvent.Find("", True)
        Do While Not rstTimedEvent.EOF
            roi = New RoundedListview.RoundedListViewItem
            roi.SetItem(1, 1, rstTimedEvent.Fields("EventNo"))
            roi.SetItem(2, 1, rstTimedEvent.Fields("Description"))
            roi.ItemData = rstTimedEvent.Fields("EventNo")
            lstProhibitedTimedEvents.AddItem(roi)
            rstTimedEvent.MoveNext()
        Loop
        rstTimedEvent.Close()

        rstClerk.OrderBy = "ClerkID"
        rstClerk.Find("", True)
        Do While Not rstClerk.EOF
            roi = New RoundedListview.RoundedListViewItem
            roi.SetItem(1, 1, rstClerk.Fields("ClerkID"))
            roi.SetItem(2, 1, rstClerk.Fields("Description"))
            roi.ItemData = rstClerk.Fields("ClerkID")
            lstProhibitedClerks.AddItem(roi)
            rstClerk.MoveNext()
        Loop
        rstClerk.Close()

        ' The ticking passes must run after the lists are filled. Each restriction row of the
        ' given type scans the whole list and ticks the entry whose ItemData, converted by
        ' ObjectToLong, equals the row's Offset. For example, a row with Offset 7 ticks the
        ' adjustment whose number is 7. A row whose item is no longer in the master table matches
        ' nothing, stays unticked, and is therefore dropped on the next save.
        m_rstLocationsRestrict.Find(m_lCurrentOffset, EposDatabase.cLocationsRestrict.eRestrictType.raAdjustments)
        Do Until m_rstLocationsRestrict.EOF
            For Each roi In lstProhibAdjustments.GetItems()
                If EposDatabase.cUtilities.ObjectToLong(roi.ItemData) = m_rstLocationsRestrict.LongValue("Offset") Then roi.ToggleState = True
            Next
            m_rstLocationsRestrict.MoveNext()
        Loop
        ' Each pass closes the restriction set before the next Find reopens it for another type.
        m_rstLocationsRestrict.Close()

        m_rstLocationsRestrict.Find(m_lCurrentOffset, EposDatabase.cLocationsRestrict.eRestrictType.raSeatingAreas)
        Do Until m_rstLocationsRestrict.EOF
            For Each roi In lstProhibitedSeatingAreas.GetItems()
                If EposDatabase.cUtilities.ObjectToLong(roi.ItemData) = m_rstLocationsRestrict.LongValue("Offset") Then roi.ToggleState = True
            Next
            m_rstLocationsRestrict.MoveNext()
        Loop
        m_rstLocationsRestrict.Close()

        m_rstLocationsRestrict.Find(m_lCurrentOffset, EposDatabase.cLocationsRestrict.eRestrictType.raPromptGroup)
        Do Until m_rstLocationsRestrict.EOF
            For Each roi In lstProhibitedPromptGroups.GetItems()
                If EposDatabase.cUtilities.ObjectToLong(roi.ItemData) = m_rstLocationsRestrict.LongValue("Offset") Then roi.ToggleState = True
            Next
            m_rstLocationsRestrict.MoveNext()
        Loop
        m_rstLocationsRestrict.Close()

        m_rstLocationsRestrict.Find(m_lCurrentOffset, EposDatabase.cLocationsRestrict.eRestrictType.raTimedEvents)
        Do Until m_rstLocationsRestrict.EOF
            For Each roi In lstProhibitedTimedEvents.GetItems()
                If EposDatabase.cUtilities.ObjectToLong(roi.ItemData) = m_rstLocationsRestrict.LongValue("Offset") Then roi.ToggleState = True
            Next
            m_rstLocationsRestrict.MoveNext()
        Loop
        m_rstLocationsRestrict.Close()

        ' The clerk pass compares against ClerkID, the same value loaded into the clerk list's
        ' ItemData.
        m_rstLocationsRestrict.Find(m_lCurrentOffset, EposDatabase.cLocationsRestrict.eRestrictType.raClerk)
        Do Until m_rstLocationsRestrict.EOF
            For Each roi In lstProhibitedClerks.GetItems()
                If EposDatabase.cUtilities.ObjectToLong(roi.ItemData) = m_rstLocationsRestrict.LongValue("Offset") Then roi.ToggleState = True
            Next
            m_rstLocationsRestrict.MoveNext()
        Loop
        m_rstLocationsRestrict.Close()


        ' Returns True even when the location was not found, so callers cannot tell new records
        ' from existing ones by this result.
        Return True
    End Function

    ''' <summary>
    ''' The Delete event runs DeleteRecord and discards its Boolean result.
    ''' </summary>
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub

    ''' <summary>
    ''' The OK event saves using whatever ticks and description the user left on screen. The result
    ''' of SaveRecord is ignored.
    ''' </summary>
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub

End Class
