''' <summary>
''' A maintenance form edits one interval-area record, keyed by the AreaNo column, which matches the
''' current offset supplied to LoadRecord. LoadRecord copies the stored fields into the controls, or
''' hides Delete when no row exists. The OK and Delete events route to SaveRecord and DeleteRecord,
''' which reuse the offset that LoadRecord kept. Each KP and KV flag control is labelled in the
''' constructor from the default mapping at its position. A redirect checkbox enables its flag
''' control.
''' </summary>
Public Class frmIntervalAreas

    ''' <summary>
    ''' A single recordset is shared by the load, save and delete paths, and LoadRecord and
    ''' SaveRecord close it before returning.
    ''' </summary>
    Dim m_rstIntervalAreas As New EposDatabase.cIntervalAreas

    Public Sub New()
        MyBase.New()
        InitializeComponent()

        Dim cPrinter As New EposDatabase.cPrinters
        Dim cKV As New EposDatabase.cKitchenVideo

        Dim i As Integer
        Dim objOptions As New EposDatabase.cKPKVOptions
        KPFlags.ClearFlagDescriptions()
        KVFlags.ClearFlagDescriptions()

        ' Flag positions run from 1 to MaxKP, and each is labelled with the description of that
        ' position's default mapping, so flag 3 shows the description for DefaultMapping(KP, 3).
        For i = 1 To objOptions.MaxKP : KPFlags.SetFlagText(i, cPrinter.GetKPMappingDesc(objOptions.DefaultMapping(EposDatabase.cKPKVOptions.ePrinterRecType.KP, i))) : Next
        For i = 1 To objOptions.MaxKV : KVFlags.SetFlagText(i, cKV.GetKVMappingDesc(objOptions.DefaultMapping(EposDatabase.cKPKVOptions.ePrinterRecType.KV, i))) : Next
    End Sub

    Public Overrides Function DeleteRecord() As Boolean

        ' The DeleteALL result becomes the return value. The cache entry is then removed under the
        ' offset's string form, such as "5" for area 5.
        DeleteRecord = m_rstIntervalAreas.DeleteALL("AreaNo = " & m_lCurrentOffset)
        m_rstIntervalAreas.RemoveCacheRec(CStr(m_lCurrentOffset))

    End Function


    Public Overrides Function SaveRecord() As Boolean

        ' A found row is edited. Otherwise a new row is added and given its AreaNo key, because a
        ' new row has no key yet.
        If m_rstIntervalAreas.Find("AreaNo = " & m_lCurrentOffset, False) Then
            m_rstIntervalAreas.Edit()
        Else
            m_rstIntervalAreas.AddNew()
            m_rstIntervalAreas.SetFields("AreaNo", m_lCurrentOffset)
        End If

        m_rstIntervalAreas.SetFields("Description", txtDescription.Text)
        m_rstIntervalAreas.SetFields("KPRedirect", chkKPRedirect.Checked)
        m_rstIntervalAreas.SetFields("KVRedirect", chkKVRedirect.Checked)
        m_rstIntervalAreas.SetFields("KPFlag", KPFlags.Flag)
        m_rstIntervalAreas.SetFields("KVFlag", KVFlags.Flag)
        m_rstIntervalAreas.SetFields("AddBillNumber", chkWantBillNumbers.Checked)
        m_rstIntervalAreas.SetFields("JournalDescription", txtjournalDescription.Text)
        m_rstIntervalAreas.Update()
        m_rstIntervalAreas.Close()

        Return True

    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        m_lCurrentOffset = lOffset
        txtOffset.Text = CStr(m_lCurrentOffset)

        ' The KP redirect and flag are cleared before the lookup, so an area with no stored row
        ' starts with no KP redirect.
        chkKPRedirect.Checked = False
        KPFlags.Flag = 0

        If m_rstIntervalAreas.Find("AreaNo = " & m_lCurrentOffset, False) Then
            txtDescription.Text = CStr(m_rstIntervalAreas.Fields("Description"))
            chkKPRedirect.Checked = CBool(m_rstIntervalAreas.Fields("KPRedirect"))
            chkKVRedirect.Checked = CBool(m_rstIntervalAreas.Fields("KVRedirect"))
            KPFlags.Flag = CLng(m_rstIntervalAreas.Fields("KPFlag"))
            KVFlags.Flag = CLng(m_rstIntervalAreas.Fields("KVFlag"))
            chkWantBillNumbers.Checked = CBool(m_rstIntervalAreas.Fields("AddBillNumber"))
            txtjournalDescription.Text = CStr(m_rstIntervalAreas.Fields("JournalDescription"))

        Else

            ' With no stored row there is nothing to delete, so the Delete button is hidden.
            DELETEButtonVisible = False

        End If
        m_rstIntervalAreas.Close()

        ' The flag pickers can be edited only while their redirect box is ticked, which is the
        ' same rule the CheckStateChanged handlers below apply.
        KPFlags.Enabled = chkKPRedirect.Checked
        KVFlags.Enabled = chkKVRedirect.Checked

        Return True

    End Function

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnDeletePressed

        DeleteRecord()

    End Sub

    ''' <summary>
    ''' The OK handler ignores the Boolean that SaveRecord returns.
    ''' </summary>
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles MyBase.OnOKPressed

        SaveRecord()

    End Sub

    Private Sub chkKPRedirect_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkKPRedirect.CheckStateChanged
        KPFlags.Enabled = chkKPRedirect.Checked

    End Sub

    Private Sub chkKVRedirect_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkKVRedirect.CheckStateChanged
        KVFlags.Enabled = chkKVRedirect.Checked
    End Sub

    Private Sub Label3_Click(sender As System.Object, e As System.EventArgs) Handles Label3.Click

    End Sub
End Class
