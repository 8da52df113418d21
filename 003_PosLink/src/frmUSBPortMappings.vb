''' <summary>
''' Maps a port number, taken from the current offset, to a USB device chosen in a combo box.
''' LoadRecord fills the combo with devices of every type plus an "Unassigned" entry, selects the
''' first item, and then selects the stored USBPort if a row exists for that PortNo. Pressing OK
''' calls SaveRecord, which edits that row or adds a new one and stores the combo's item data.
''' Deletion is not supported here.
''' </summary>
Public Class frmUSBPortMappings
    Inherits PosLink.frmProgramBase
    Dim m_rstUSBPortMappings As New EposDatabase.cUSBPortMappings
    Public Sub New()
        InitializeComponent()
        m_bDoesNotBroadcast = True
    End Sub

    Public Overrides Function DeleteRecord() As Boolean
        ' Always fails, so pressing delete leaves the mapping row in place.
        Return False
    End Function
    Public Overrides Function SaveRecord() As Boolean

        If m_rstUSBPortMappings.Find("PortNo = " & m_lCurrentOffset, False) Then
            m_rstUSBPortMappings.Edit()
        Else
            m_rstUSBPortMappings.AddNew()
            m_rstUSBPortMappings.SetFields("PortNo", m_lCurrentOffset)
        End If
        m_rstUSBPortMappings.SetFields("USBPort", comUSBPort.SelectedItemData)
        ' Unlike a fixed True, the caller sees whether the database update succeeded.
        SaveRecord = m_rstUSBPortMappings.Update
        m_rstUSBPortMappings.Close()
    End Function
    Public Overrides Function LoadRecord(lOffset As Long, szItemData As String) As Boolean
        Dim usb As New EposDatabase.cUSB(gblOptions.szAppPath)

        usb.InitCombo(comUSBPort, "Unassigned", EposDatabase.cUSB.cDeviceInfo.eNumDeviceType.All, True)

        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset

        ' Selected before the lookup so that a port with no saved row shows the combo's first
        ' entry.
        comUSBPort.SelectedIndex = 0
        If m_rstUSBPortMappings.Find("PortNo = " & m_lCurrentOffset, False) Then
            comUSBPort.SelectedItemData = m_rstUSBPortMappings.Fields("USBPort")
        End If
        m_rstUSBPortMappings.Close()

        Return True
    End Function
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnDeletePressed
        Call DeleteRecord()
    End Sub
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles MyBase.OnOKPressed
        Call SaveRecord()
    End Sub
End Class
