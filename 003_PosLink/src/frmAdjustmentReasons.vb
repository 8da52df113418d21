''' <summary>
''' Edits one adjustment reason code, keyed by the adjustment reason type and the number held in
''' m_lCurrentOffset. LoadRecord must run first: it sets that number, fills the adjustment combo and
''' shows either the stored record or blank defaults. SaveRecord and DeleteRecord use the same
''' type-and-number key, and they are reached through the OK and Delete events. The shared recordset
''' is closed after each load and save.
''' </summary>
Public Class frmAdjustmentReasons


    Private m_rstReasons As New EposDatabase.cReasonCodes

    Public Sub New()

      InitializeComponent()

    End Sub

    Public Overrides Function DeleteRecord() As Boolean

      Dim bDeleteViaDBAction As Boolean

      ' The filter matches on both type and number, so offset 4 removes only ReasonType=adjustment
      ' rows with ReasonNo=4.
      bDeleteViaDBAction = m_rstReasons.DeleteALL("ReasonType=" & CStr(EposDatabase.cReasonCodes.eReasonCodes.ADJUSTMENT_REASON_CODE) & " AND ReasonNo=" & m_lCurrentOffset)
      ' The cached entry is keyed "type:number", the same pair used by the delete filter.
      m_rstReasons.RemoveCacheRec(CStr(EposDatabase.cReasonCodes.eReasonCodes.ADJUSTMENT_REASON_CODE) & ":" & m_lCurrentOffset)
      Return (bDeleteViaDBAction)

    End Function

    Public Overrides Function SaveRecord() As Boolean

      ' An existing row is edited in place; otherwise a new row is added and gets its key fields
      ' set first.
      If m_rstReasons.Find(EposDatabase.cReasonCodes.eReasonCodes.ADJUSTMENT_REASON_CODE, m_lCurrentOffset, False) Then
        m_rstReasons.Edit()
      Else
        m_rstReasons.AddNew()
        m_rstReasons.SetFields("ReasonType", EposDatabase.cReasonCodes.eReasonCodes.ADJUSTMENT_REASON_CODE)
        m_rstReasons.SetFields("ReasonNo", m_lCurrentOffset)
      End If

      m_rstReasons.SetFields("Description", txtDescription.Text)
      m_rstReasons.SetFields("ItemData", comAdjustment.SelectedItemData)
      m_rstReasons.SetFields("Disabled", chkDisabled.Checked)
      m_rstReasons.Update()
      m_rstReasons.Close()

      Return (True)

    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

      Dim rtcRecord As EposDatabase.cReasonCodesRec

      m_lCurrentOffset = lOffset
      txtOffset.Text = CStr(m_lCurrentOffset)

      Dim oAdjustment As New EposDatabase.cAdjustments

      oAdjustment.InitCombo(comAdjustment, "All")
      If m_rstReasons.Find(EposDatabase.cReasonCodes.eReasonCodes.ADJUSTMENT_REASON_CODE, m_lCurrentOffset, True) Then
        rtcRecord = New EposDatabase.cReasonCodesRec
        rtcRecord.InitFromDatabase(m_rstReasons)
        ' Delete is offered only when a stored record was found.
        DELETEButtonVisible = True
      Else

        ' DEFAULT FOR A NEW RECORD

        rtcRecord = New EposDatabase.cReasonCodesRec
        DELETEButtonVisible = False
      End If

      m_rstReasons.Close()


      With rtcRecord

        txtDescription.Text = .Description
        comAdjustment.SelectedItemData = .LongItemData
        chkDisabled.Checked = .m_bDisabled

      End With

      Return (True)

    End Function

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.OnDeletePressed

      Call DeleteRecord()

    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed

      Call SaveRecord()

    End Sub

End Class
