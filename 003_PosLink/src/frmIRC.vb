' Edits one terminal record in an IRC table, keyed by EcrNo through the shared m_lCurrentOffset.
' LoadRecord must run first: it sets that offset, fills the controls from the matching record and
' hides Delete when none exists. SaveRecord then updates or adds the record under the same offset,
' and DeleteRecord removes it. The OK and Delete events route to SaveRecord and DeleteRecord.
Imports EposDatabase
Public Class frmIRC
    ''' <summary>
    ''' Record set shared by all three methods; LoadRecord and SaveRecord close it after each use.
    ''' </summary>
    Private m_Rst As New cIRCFile
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Dim loc As New cLocations
        ' The combo is filled here so LoadRecord can later select an entry by its item data.
        loc.InitCombo(comLocation, String.Empty)

        ' Add any initialization after the InitializeComponent() call.
        loc.Close()
    End Sub
    Public Overrides Function DeleteRecord() As Boolean
        Dim bDel As Boolean

        ' Uses the offset stored by LoadRecord, and the cache entry is removed whether or not the
        ' delete succeeded.
        bDel = m_Rst.Execute("DELETE FROM " & m_Rst.TableName & " WHERE EcrNo=" & m_lCurrentOffset, True)
        m_Rst.RemoveCacheRec(m_lCurrentOffset)
        Return bDel
    End Function
    Public Overrides Function SaveRecord() As Boolean
        Dim bOk As Boolean
        If m_Rst.Find(m_lCurrentOffset, False) = True Then       'Check if record exists
            m_Rst.Edit()
        Else
            m_Rst.AddNew()
            ' VLanNo is written only for new records, so an edit keeps the record's existing VLan.
            Call m_Rst.SetFields("VLanNo", gblOptions.cThisECR.VLan)
        End If
        ' EcrNo is written in both branches, keeping the key equal to the offset that was loaded.
        Call m_Rst.SetFields("EcrNo", m_lCurrentOffset)
        Call m_Rst.SetFields("Description", txtDescription.Text)
        Call m_Rst.SetFields("IPAddress", txtIP.Text)
        Call m_Rst.SetFields("EcrOnLine", chkOnline.Checked)
        Call m_Rst.SetFields("Location", comLocation.SelectedItemData)
        Call m_Rst.SetFields("IsMaster", chkMaster.Checked)
        Call m_Rst.SetFields("IsHandHeld", chkisHandheld.Checked)
        bOk = m_Rst.Update

        m_Rst.Close()
        Return bOk
    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        ' The offset is stored before the lookup, so saving after a failed find adds a new record
        ' under this number.
        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset

        If m_Rst.Find(lOffset, True) = True Then
            Dim osTerminal As New cECRRec
            osTerminal.InitFromIRCDatabase(m_Rst)
            txtDescription.Text = m_Rst.StringValue("Description")
            txtIP.Text = m_Rst.StringValue("IpAddress")
            chkOnline.Checked = m_Rst.BoolValue("EcrOnLine")
            chkMaster.Checked = m_Rst.BoolValue("IsMaster")
            comLocation.SelectedItemData = m_Rst.IntValue("Location")
            lblHostName.Text = m_Rst.StringValue("HostName")
            chkisHandheld.Checked = m_Rst.BoolValue("IsHandHeld")

            lblPlatform.Text = osTerminal.PlatFormString
            lblFrameWork.Text = osTerminal.FrameWorkString
            lblVLanNo.Text = m_Rst.IntValue("VLanNo")
            lblLicenseNo.Text = m_Rst.IntValue("LicenceNo")
            lblLastTrackStoredTime.Text = m_Rst.DateValue("LastTrackStoredTime").ToString
            lblVersion.Text = m_Rst.StringValue("PosLinkVersion")
            lblDeviceType.Text = osTerminal.DeviceTypeString
            lblReceiptPrinter.Text = m_Rst.IntValue("ReceiptPrinter")
            lblPosMode.Text = osTerminal.PosModeDescription
            txtDefaultKeyboard.Text = osTerminal.DefaultKeyboardLevel
            txtDefaultPriceLevel.Text = osTerminal.DefaultPriceLevel
        Else
            ' With no record there is nothing to delete, yet the method still returns True.
            Me.DELETEButtonVisible = False
        End If
        m_Rst.Close()
        Return True
    End Function

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        Call DeleteRecord()

    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        ' The handler ignores SaveRecord's success flag.
        Call SaveRecord()
    End Sub

End Class
