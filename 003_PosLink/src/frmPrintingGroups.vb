' Loads, edits, saves and deletes one print group record in a form driven by the base class's
' load, OK and delete events. The constructor labels the kitchen printer and kitchen video flag
' controls and fills the course and ticket type combos before any record is shown. LoadRecord
' stores the offset in m_lCurrentOffset, and SaveRecord and DeleteRecord then use that value as
' the PrintGroupNo key. LoadRecord and SaveRecord each close the recordset after they finish with
' it.
Imports EposDatabase

Public Class frmPrintingGroups
    Private m_rstPrintGroups As New cPrintGroup
    Private m_rstReasonCodes As New cReasonCodes
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        Dim printers As cPrinters = New cPrinters
        Dim KitchenVideo As cKitchenVideo = New cKitchenVideo
        Dim KPKVOptions As cKPKVOptions = New cKPKVOptions
        ' Add any initialization after the InitializeComponent() call.
        KPFlags.ClearFlagDescriptions()
        KVFlags.ClearFlagDescriptions()
        ' Flag positions run from 1 to MaxKP. Each position is labelled with the description of
        ' the printer that is mapped to it by default, so the labels follow the default mapping
        ' rather than the stored record.
        For iCount As Integer = 1 To KPKVOptions.MaxKP
            KPFlags.SetFlagText(iCount, printers.GetKPMappingDesc(KPKVOptions.DefaultMapping(cKPKVOptions.ePrinterRecType.KP, iCount)))
        Next
        For iCount As Integer = 1 To KPKVOptions.MaxKV
            KVFlags.SetFlagText(iCount, KitchenVideo.GetKVMappingDesc(KPKVOptions.DefaultMapping(cKPKVOptions.ePrinterRecType.KV, iCount)))
        Next

        'Custom Defined Courses
        cResTableInterface.initCourseCombo(comResStatus)

        m_rstReasonCodes.InitCombo(cReasonCodes.eReasonCodes.KVTicketTypes, comKVTicketType, "None")
    End Sub
    Public Overrides Function DeleteRecord() As Boolean
        ' The result comes from DeleteALL alone, and the cache entry for the same number is
        ' removed whatever that result is.
        DeleteRecord = m_rstPrintGroups.DeleteALL("PrintGroupNo = " & m_lCurrentOffset)
        m_rstPrintGroups.RemoveCacheRec(m_lCurrentOffset)
    End Function
    Public Overrides Function SaveRecord() As Boolean
        ' Find decides between update and insert. Only the AddNew path sets PrintGroupNo, because
        ' an existing row already holds its key.
        If m_rstPrintGroups.Find("PrintGroupNo = " & m_lCurrentOffset, False) Then
            m_rstPrintGroups.Edit()
        Else
            m_rstPrintGroups.AddNew()
            m_rstPrintGroups.SetFields("PrintGroupNo", m_lCurrentOffset)
        End If
        m_rstPrintGroups.SetFields("Flags1", FlagsControl1.Flag)
        m_rstPrintGroups.SetFields("Description", txtDescription.Text)
        m_rstPrintGroups.SetFields("JournalText", txtJournalText.Text)
        ' The colour is stored as a signed ARGB integer, which GetColour later turns back into a
        ' Color.
        m_rstPrintGroups.SetFields("StatusColour", btnStatusColour.Color.ToArgb)
        m_rstPrintGroups.SetFields("ResStatusCode", comResStatus.SelectedItemData)
        m_rstPrintGroups.SetFields("KPFlag", KPFlags.Flag)
        m_rstPrintGroups.SetFields("KVFlag", KVFlags.Flag)
        m_rstPrintGroups.SetFields("PrintOrder", txtPrintOrder.LongValue)
        m_rstPrintGroups.SetFields("KVTicketType", comKVTicketType.SelectedItemData)
        SaveRecord = m_rstPrintGroups.Update()
        m_rstPrintGroups.Close()
    End Function

    Private Function GetColour(ByVal recSet As cRecordset, ByVal szField As String, ByVal objDefaultColor As Color) As Color
        Dim iColor As Integer = recSet.GetField(szField, objDefaultColor.ToArgb)

        ' A stored 0, which is transparent black, is shown as opaque black. For example, 0 becomes
        ' Color.Black.ToArgb, which is -16777216.
        If iColor = 0 Then iColor = Color.Black.ToArgb
        GetColour = Color.FromArgb(iColor)
    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset

        m_rstPrintGroups.InitFlagDescriptions("Flags1", FlagsControl1)

        If m_rstPrintGroups.Find("PrintGroupNo = " & m_lCurrentOffset, False) Then
            txtDescription.Text = m_rstPrintGroups.StringValue("Description")
            txtJournalText.Text = m_rstPrintGroups.StringValue("JournalText")
            comResStatus.SelectedItemData = m_rstPrintGroups.LongValue("ResStatusCode")
            FlagsControl1.Flag = m_rstPrintGroups.LongValue("Flags1")
            btnStatusColour.Color = GetColour(m_rstPrintGroups, "StatusColour", Color.LightGray)
            KPFlags.Flag = m_rstPrintGroups.LongValue("KPFlag")
            KVFlags.Flag = m_rstPrintGroups.LongValue("KVFlag")
            txtPrintOrder.Text = m_rstPrintGroups.LongValue("PrintOrder")
            comKVTicketType.SelectedItemData = m_rstPrintGroups.LongValue("KVTicketType")
        Else
            ' When no record exists at this offset, the new group starts with flag value 6,
            ' meaning bit values 2 and 4 are set. The delete button is hidden because there is
            ' nothing to delete yet.
            FlagsControl1.Flag = 6
            DELETEButtonVisible = False
        End If
        m_rstPrintGroups.Close()
        Return (True)
    End Function

    ''' <summary>
    ''' Both event handlers discard the Boolean that DeleteRecord or SaveRecord returns.
    ''' </summary>
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        Call DeleteRecord()
    End Sub
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        Call SaveRecord()
    End Sub
End Class
