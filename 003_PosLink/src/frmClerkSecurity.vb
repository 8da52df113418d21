' Edits one clerk security level, stored as the row whose SecurityLevel equals the current offset.
' The constructor fills the keyboard, price level and floor plan combos and labels the four flag
' controls. LoadRecord then shows the stored row or new-level defaults, and the OK and Delete
' events call SaveRecord and DeleteRecord. The shared recordset is closed at the end of the
' constructor, LoadRecord and SaveRecord, so each of them does its own lookup.
Imports EposDatabase

Public Class frmClerkSecurity

    Private m_rstClerkSecurity As New cClerkSecurity

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim tkeyboard As New cKeyboardHead
        ' Only till-type keyboards are listed; each of the three combos also gets a "<DEFAULT>"
        ' entry.
        tkeyboard.InitCombo(cKeyboardHeadRec.eKeyBoardType.ekeyboard_TILL, comKeyLevel, "<DEFAULT>")
        tkeyboard.Close()

        Dim trate As New cPricelevels
        trate.InitCombo(comPriceLevel, "<DEFAULT>")
        trate.Close()

        Dim tTablePlan As New cTablePlanHead
        tTablePlan.InitCombo(comFloorPlan, "<DEFAULT>")
        tTablePlan.Close()

        ' Flag labels are looked up by the same field names that LoadRecord reads and SaveRecord
        ' writes.
        m_rstClerkSecurity.InitFlagDescriptions("Flags1", Flags1)
        m_rstClerkSecurity.InitFlagDescriptions("Flags2", Flags2)
        m_rstClerkSecurity.InitFlagDescriptions("Flags3", Flags3)
        m_rstClerkSecurity.InitFlagDescriptions("Flags4", Flags4)

        m_rstClerkSecurity.Close()
    End Sub

    Public Overrides Function DeleteRecord() As Boolean
        ' Removes every row for this level, then drops the cached record for the same level.
        DeleteRecord = m_rstClerkSecurity.DeleteALL("SecurityLevel = " & m_lCurrentOffset)
        m_rstClerkSecurity.RemoveCacheRec(m_lCurrentOffset)
    End Function

    Public Overrides Function SaveRecord() As Boolean
        ' An existing level is edited in place; otherwise a new row is added and its key is set
        ' here, once. The remaining fields are written in both cases.
        If m_rstClerkSecurity.Find("SecurityLevel = " & Me.m_lCurrentOffset, False) Then
            m_rstClerkSecurity.Edit()
        Else
            m_rstClerkSecurity.AddNew()
            m_rstClerkSecurity.SetFields("SecurityLevel", m_lCurrentOffset)
        End If

        m_rstClerkSecurity.SetFields("Description", txtDescription.Text)

        m_rstClerkSecurity.SetFields("Flags1", Flags1.Flag)
        m_rstClerkSecurity.SetFields("Flags2", Flags2.Flag)
        m_rstClerkSecurity.SetFields("Flags3", Flags3.Flag)
        m_rstClerkSecurity.SetFields("Flags4", Flags4.Flag)
        ' The combos store the item data of the selected entry, not its text.
        m_rstClerkSecurity.SetFields("KeyboardLevel", Me.comKeyLevel.SelectedItemData)
        m_rstClerkSecurity.SetFields("PriceLevel", Me.comPriceLevel.SelectedItemData)
        m_rstClerkSecurity.SetFields("FloorPlan", Me.comFloorPlan.SelectedItemData)

        m_rstClerkSecurity.Update()
        m_rstClerkSecurity.Close()

        ' Always reports success; Update's outcome isn't checked.
        Return True
    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        m_lCurrentOffset = lOffset
        ' The offset is shown before the lookup, so new levels display it too.
        txtOffset.Text = m_lCurrentOffset

        If m_rstClerkSecurity.Find("SecurityLevel=" & m_lCurrentOffset, False) Then
            txtDescription.Text = m_rstClerkSecurity.StringValue("Description")
            Flags1.Flag = m_rstClerkSecurity.LongValue("Flags1")
            Flags2.Flag = m_rstClerkSecurity.LongValue("Flags2")
            Flags3.Flag = m_rstClerkSecurity.LongValue("Flags3")
            Flags4.Flag = m_rstClerkSecurity.LongValue("Flags4")
            comKeyLevel.SelectedItemData = m_rstClerkSecurity.LongValue("KeyboardLevel")
            comPriceLevel.SelectedItemData = m_rstClerkSecurity.LongValue("PriceLevel")
            comFloorPlan.SelectedItemData = m_rstClerkSecurity.LongValue("FloorPlan")
        Else
            ' No stored row means a new level. It starts with Flags1 bits 1–9, 11 and 15 and
            ' Flags2 bits 1, 14 and 15 set. The Delete button is hidden because there is nothing
            ' to delete yet.
            Flags1.SetFlagValue(1, True)
            Flags1.SetFlagValue(2, True)
            Flags1.SetFlagValue(3, True)
            Flags1.SetFlagValue(4, True)
            Flags1.SetFlagValue(5, True)
            Flags1.SetFlagValue(6, True)
            Flags1.SetFlagValue(7, True)
            Flags1.SetFlagValue(8, True)
            Flags1.SetFlagValue(9, True)
            Flags1.SetFlagValue(11, True)
            Flags1.SetFlagValue(15, True)

            Flags2.SetFlagValue(1, True)
            Flags2.SetFlagValue(14, True)
            Flags2.SetFlagValue(15, True)

            DELETEButtonVisible = False

            comKeyLevel.SelectedItemData = 0
            comPriceLevel.SelectedItemData = 0
            comFloorPlan.SelectedItemData = 0
        End If

        m_rstClerkSecurity.Close()

        Return True
    End Function


    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        ' The Boolean result is discarded.
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub
End Class
