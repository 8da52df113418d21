' Edits one primary group, a row keyed by PrimaryGroupNo taken from the current offset, holding a
' description, a room-charge reason code and two flag sets. The constructor fills the room-charge
' combo and the flag labels once. LoadRecord then fills the controls for an offset, and the OK and
' Delete events call SaveRecord and DeleteRecord with that same offset.
Imports EposDatabase

Public Class frmPrimaryGroups
    Inherits frmProgramBase

    Private m_rstPrimaryGroups As New cPrimaryGroups()

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim rstReasons As New cReasonCodes()
        Dim rsPlu As New cPlu()
        ' Lists the room-charge reason codes plus a '<<NONE>>' entry; SaveRecord stores the
        ' selected item's data as RoomChargeCode.
        rstReasons.InitCombo(cReasonCodes.eReasonCodes.ReasonRoomCharge, comRoomChargeCode, "<<NONE>>")
        m_rstPrimaryGroups.InitFlagDescriptions(FlagsControl1)
        ' The printer flag labels come from the PLU table's PrinterFlags field, which matches the
        ' PrinterFlags field this form writes to the group.
        rsPlu.InitFlagDescriptions("PrinterFlags", PrinterControlFlags)
    End Sub

    Public Overrides Function DeleteRecord() As Boolean
        DeleteRecord = m_rstPrimaryGroups.DeleteAll("PrimaryGroupNo = " & m_lCurrentOffset)
        ' Unlike the reason codes, the group cache is keyed by the bare group number.
        m_rstPrimaryGroups.RemoveCacheRec(m_lCurrentOffset)
    End Function

    Public Overrides Function SaveRecord() As Boolean
        'we need to determine if creating an item or editing an existing one
        If m_rstPrimaryGroups.Find("PrimaryGroupNo = " & m_lCurrentOffset, False) Then
            m_rstPrimaryGroups.Edit()
        Else
            m_rstPrimaryGroups.AddNew()
            m_rstPrimaryGroups.SetFields("PrimaryGroupNo", m_lCurrentOffset)
        End If
        m_rstPrimaryGroups.SetFields("RoomChargeCode", comRoomChargeCode.SelectedItemData)
        m_rstPrimaryGroups.SetFields("Description", txtDescription.Text)
        m_rstPrimaryGroups.SetFields("Flags1", FlagsControl1.Flag)
        m_rstPrimaryGroups.SetFields("PrinterFlags", PrinterControlFlags.Flag)
        m_rstPrimaryGroups.Update()
        m_rstPrimaryGroups.Close()
        Return True
    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        m_lCurrentOffset = lOffset

        txtOffset.Text = m_lCurrentOffset

        If m_rstPrimaryGroups.Find("PrimaryGroupNo = " & m_lCurrentOffset, False) Then
            comRoomChargeCode.SelectedItemData = m_rstPrimaryGroups.Fields("RoomChargeCode")
            txtDescription.Text = m_rstPrimaryGroups.Fields("Description")
            FlagsControl1.Flag = m_rstPrimaryGroups.Fields("Flags1")
            PrinterControlFlags.Flag = m_rstPrimaryGroups.LongValue("PrinterFlags")
        Else
            ' With no row, the printer flags and the room-charge selection are reset to 0 and
            ' Delete is hidden; OK then adds a new row.
            PrinterControlFlags.Flag = 0
            comRoomChargeCode.SelectedItemData = 0
            Me.DELETEButtonVisible = False
        End If

        m_rstPrimaryGroups.Close()
        LoadRecord = True
    End Function

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        ' let's delete
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        'Save the record
        SaveRecord()
    End Sub
End Class
