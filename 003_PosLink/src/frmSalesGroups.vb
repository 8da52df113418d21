Imports EposDatabase
Public Class frmSalesGroups
    Inherits PosLink.frmProgramBase

    ' Businss Object
    Dim m_rstSalesGroups As New EposDatabase.cSalesGroups

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim rstMajorGroups As New cMajorGroups
        Dim rstReasonCode As New cReasonCodes
        ' Only used for its "PrinterFlags" descriptions, so the printer tab takes its bit labels
        ' from the PLU definitions.
        Dim rstPLU As New cPlu

        'The Major Group List Combo
        rstMajorGroups.InitCombo(comMajor, "")

        'The Sales Group task Bits
        m_rstSalesGroups.InitFlagDescriptions("Flags1", FlagsControl1)

        'The Printer Control Bits
        rstPLU.InitFlagDescriptions("PrinterFlags", PrinterControlFlags)

        'Initialise Room Charge Code combo
        rstReasonCode.InitCombo(rstReasonCode.eReasonCodes.DAY_PARTS_BREAKFAST, comRoomChargeCode, "<MAJOR GROUP>")

    End Sub

    Public Overrides Function DeleteRecord() As Boolean

        'Delete a record using the offset
        DeleteRecord = m_rstSalesGroups.DeleteALL("SalesGroupNo = " & m_lCurrentOffset)

        ' The cached copy keyed by the same number is removed as well as the row.
        m_rstSalesGroups.RemoveCacheRec(CStr(m_lCurrentOffset))

    End Function

    Public Overrides Function SaveRecord() As Boolean

        ' An existing row is edited in place; only a new row gets its SalesGroupNo key, so an
        ' existing row's number is never changed here.
        If m_rstSalesGroups.Find("SalesGroupNo = " & m_lCurrentOffset, False) Then
            m_rstSalesGroups.Edit()
        Else
            m_rstSalesGroups.AddNew()
            m_rstSalesGroups.SetFields("SalesGroupNo", m_lCurrentOffset)
        End If

        m_rstSalesGroups.SetFields("Description", txtDescription.Text)
        m_rstSalesGroups.SetFields("MajorGroupNo", comMajor.SelectedItemData)
        m_rstSalesGroups.SetFields("Flags1", FlagsControl1.Flag)
        m_rstSalesGroups.SetFields("RoomChargeCode", comRoomChargeCode.SelectedItemData)
        m_rstSalesGroups.SetFields("PrinterFlags", PrinterControlFlags.Flag)
        m_rstSalesGroups.Update()

        ' Free up the resource and commit changes
        m_rstSalesGroups.Close()

        SaveRecord = True

    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        ' Load up the screen controls from the database
        m_lCurrentOffset = lOffset
        ' SaveRecord and DeleteRecord build their "SalesGroupNo = n" filters from this stored
        ' number.
        txtOffset.Text = CStr(m_lCurrentOffset)

        ' The set is closed on both branches, so SaveRecord has to find the row again.
        If (m_rstSalesGroups.Find("SalesGroupNo = " & m_lCurrentOffset, False)) Then
            txtDescription.Text = CStr(m_rstSalesGroups.Fields("Description"))

            comMajor.SelectedItemData = m_rstSalesGroups.Fields("MajorGroupNo")

            FlagsControl1.Flag = CLng(m_rstSalesGroups.Fields("Flags1"))


            comRoomChargeCode.SelectedItemData = m_rstSalesGroups.Fields("RoomChargeCode")

            PrinterControlFlags.Flag = CLng(m_rstSalesGroups.Fields("PrinterFlags"))
        Else
            ' No row exists for this number yet, so defaults are shown and saving will add the
            ' row.
            txtDescription.Text = "Sales Group " & lOffset
            comRoomChargeCode.SelectedItemData = 0

            ' Don't offer a delete option
            DELETEButtonVisible = False
        End If
        ' Free up the resource
        m_rstSalesGroups.Close()
        LoadRecord = True

    End Function

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub
End Class
