' Edits one major group record, keyed by MajorGroupNo, on a form built on frmProgramBase. The
' constructor fills the reason code and primary group combos and both flag controls before any
' record is shown, so LoadRecord can select values in them. LoadRecord stores the offset in
' m_lCurrentOffset, and SaveRecord and DeleteRecord then use it as the key. A record must
' therefore be loaded before the OK or Delete buttons act on it. LoadRecord and SaveRecord close
' the record set when they finish.
Imports EposDatabase
Imports CustomControl

Public Class frmMajorGroups
    Inherits frmProgramBase

    Private m_rstMajorGroups As New EposDatabase.cMajorGroups

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        Call InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim rstReasonCodes As New cReasonCodes
        Dim rstPrimaryGroups As New cPrimaryGroups
        Dim rstPLUs As New cPlu

        Call rstReasonCodes.InitCombo(cReasonCodes.eReasonCodes.RoomChargeCode, Me.comRoomChargeCode, "<<NONE>>")
        Call m_rstMajorGroups.InitFlagDescriptions(FlagsControl1)
        Call rstPrimaryGroups.InitCombo(Me.comPrimaryGroup, "")
        Call rstPLUs.InitFlagDescriptions("PrinterFlags", PrinterControlFlags)

    End Sub

    Public Overrides Function DeleteRecord() As Boolean

        ' Deletes every row matching this group number and returns the DeleteAll result. The
        ' cached copy is dropped afterwards, whatever that result is.
        DeleteRecord = m_rstMajorGroups.DeleteAll("MajorGroupNo = " & m_lCurrentOffset)

        Call m_rstMajorGroups.RemoveCacheRec(m_lCurrentOffset)

    End Function

    Public Overrides Function SaveRecord() As Boolean

        ' A found row is edited in place; otherwise a new row takes the current offset as its key,
        ' so saving a number with no row creates one.
        If m_rstMajorGroups.Find("MajorGroupNo = " & m_lCurrentOffset) = True Then
            m_rstMajorGroups.Edit()
        Else
            m_rstMajorGroups.AddNew()
            m_rstMajorGroups.Fields("MajorGroupNo") = m_lCurrentOffset
        End If

        m_rstMajorGroups.Fields("RoomChargeCode") = comRoomChargeCode.SelectedItemData
        m_rstMajorGroups.Fields("Description") = txtDescription.Text
        m_rstMajorGroups.Fields("Flags1") = FlagsControl1.Flag
        m_rstMajorGroups.Fields("PrimaryGroupNo") = comPrimaryGroup.SelectedItemData
        m_rstMajorGroups.Fields("PrinterFlags") = PrinterControlFlags.Flag
        m_rstMajorGroups.Update()
        m_rstMajorGroups.Close()

        ' True is returned whatever Update did.
        Return True

    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        ' Retrieve and display record from file.

        m_lCurrentOffset = lOffset

        txtOffset.Text = m_lCurrentOffset

        If m_rstMajorGroups.Find("MajorGroupNo = " & m_lCurrentOffset) = True Then

            comRoomChargeCode.SelectedItemData = m_rstMajorGroups.Fields("RoomChargeCode")
            txtDescription.Text = m_rstMajorGroups.Fields("Description")
            FlagsControl1.Flag = m_rstMajorGroups.Fields("Flags1")
            comPrimaryGroup.SelectedItemData = m_rstMajorGroups.Fields("PrimaryGroupNo")
            ' PrinterFlags is read through LongValue, unlike the other fields.
            PrinterControlFlags.Flag = m_rstMajorGroups.LongValue("PrinterFlags")

        Else
            PrinterControlFlags.Flag = 0      'Default to RECEIPT PRINTER
            comRoomChargeCode.SelectedItemData = 0
            ' No row exists yet for this number, so there is nothing to delete.
            DELETEButtonVisible = False
        End If

        m_rstMajorGroups.Close()

        Return True

    End Function
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed

        Call DeleteRecord()

    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed

        Call SaveRecord()

    End Sub

End Class
