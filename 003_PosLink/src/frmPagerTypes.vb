' Edits one pager-type database record, identified by an offset, through a form that maps each
' record field to a control. LoadRecord fills the controls from the record at the offset, and
' SaveRecord writes them back, adding the record if none exists. DeleteRecord removes the record.
' The OK and delete events call SaveRecord and DeleteRecord. Each of these methods does its own
' Find and closes the shared recordset afterwards. Changing the comms type switches between the
' serial and IP controls, and committing a device type rebuilds the mode list. The token has no
' control of its own, so m_szToken carries it between loading, token generation and saving.
Imports CustomControl.InputBox
Imports EposDatabase.cPagerTypes

Public Class frmPagerTypes
    ''' <summary>
    ''' Shared by load, save, delete and token saving; every path closes it after use, so each
    ''' method searches again rather than relying on an earlier position.
    ''' </summary>
    Private m_rstPagerTypes As New EposDatabase.cPagerTypes
    ''' <summary>
    ''' Cleared on delete and when no record is found, set on load and on successful token
    ''' generation, and written by SaveRecord.
    ''' </summary>
    Private m_szToken As String = String.Empty
    Public Sub New()
        'This should be first line.
        InitializeComponent()

        ' These lists are filled here, before any LoadRecord, so the SelectedItemData assignments
        ' there have entries to match; the mode list is filled later because it depends on the
        ' device type.
        InitPagerCommsType(comCommsType)
        InitPagerTypeCombo(comPagerType)
        comCOMPort.InitComPorts("NONE")
        comBaudRate.InitBaudRates()
        comDataBits.InitDataBits()
        comHandShake.InitHandshake()
        comParity.InitParity()
        comStopBits.InitStopBits()
        Dim rstIRC As New EposDatabase.cIRCFile()
        ' The attached-device list is built from cIRCFile records plus an extra "NONE" entry
        ' passed with -1.
        rstIRC.InitCombo(comAttachedToDevice, "NONE", -1, Nothing)
    End Sub
    Public Overrides Function DeleteRecord() As Boolean
        Dim bResult As Boolean
        ' Delete runs only if a record exists at the current offset, otherwise False is returned;
        ' the recordset is closed and the token cleared either way.
        If (m_rstPagerTypes.Find("PagerTypeOffset=" & m_lCurrentOffset, False)) Then
            bResult = m_rstPagerTypes.Delete
        End If
        m_rstPagerTypes.Close()
        m_szToken = String.Empty

        Return bResult
    End Function
    Public Overrides Function SaveRecord() As Boolean
        ' A found record is edited in place; a missing one is added, and only then is its offset
        ' key set.
        If (m_rstPagerTypes.Find("PagerTypeOffset = " & m_lCurrentOffset, False)) Then
            m_rstPagerTypes.Edit()
        Else
            m_rstPagerTypes.AddNew()
            m_rstPagerTypes.SetFields("PagerTypeOffset", m_lCurrentOffset)
        End If

        m_rstPagerTypes.SetFields("Description", txtDescription.Text)
        m_rstPagerTypes.SetFields("DeviceType", comPagerType.SelectedItemData)
        m_rstPagerTypes.SetFields("CommsType", comCommsType.SelectedItemData)
        m_rstPagerTypes.SetFields("AttachedToDevice", comAttachedToDevice.SelectedItemData)
        m_rstPagerTypes.SetFields("BaudRate", comBaudRate.SelectedItemData)
        m_rstPagerTypes.SetFields("Parity", comParity.SelectedItemData)
        m_rstPagerTypes.SetFields("StopBits", comStopBits.SelectedItemData)
        m_rstPagerTypes.SetFields("Handshake", comHandShake.SelectedItemData)
        m_rstPagerTypes.SetFields("DataBits", comDataBits.SelectedItemData)
        m_rstPagerTypes.SetFields("ComPort", comCOMPort.SelectedItemData)
        m_rstPagerTypes.SetFields("IPAddress", txtIPAddress.Text)
        m_rstPagerTypes.SetFields("DTREnable", chkDTREnable.Checked)
        m_rstPagerTypes.SetFields("RTSEnable", chkRTSEnable.Checked)
        m_rstPagerTypes.SetFields("SystemID", txtSystemID.LongValue)

        m_rstPagerTypes.SetFields("PagerMode", comPagerMode.SelectedItemData)
        ' Comes from m_szToken, so a token generated after loading is kept even if the immediate
        ' save in the token handler found no record.
        m_rstPagerTypes.SetFields("Token", m_szToken)

        ' The result is whatever Update returns; the recordset is closed even when Update fails.
        SaveRecord = m_rstPagerTypes.Update
        m_rstPagerTypes.Close()
    End Function
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        ' Stored before the search so later saves, deletes and token saves use this key even when
        ' the record is new.
        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset
        If (m_rstPagerTypes.Find("PagerTypeOffset = " & m_lCurrentOffset, False)) Then
            Dim eDeviceType As ePagerDeviceType = m_rstPagerTypes.LongValue("DeviceType")
            Dim eMode As ePagerMode = m_rstPagerTypes.LongValue("PagerMode")

            ' The mode list must be rebuilt for the stored device type before PagerMode is
            ' selected below, or the stored mode may not be among its entries.
            InitPagerModeCombo(comPagerMode, eDeviceType)
            txtDescription.Text = m_rstPagerTypes.StringValue("Description")
            comPagerType.SelectedItemData = m_rstPagerTypes.LongValue("DeviceType")

            comCommsType.SelectedItemData = m_rstPagerTypes.LongValue("CommsType")

            comAttachedToDevice.SelectedItemData = m_rstPagerTypes.LongValue("AttachedToDevice")
            comBaudRate.SelectedItemData = m_rstPagerTypes.LongValue("BaudRate")
            comParity.SelectedItemData = m_rstPagerTypes.LongValue("Parity")
            comStopBits.SelectedItemData = m_rstPagerTypes.LongValue("StopBits")
            comHandShake.SelectedItemData = m_rstPagerTypes.LongValue("Handshake")
            comDataBits.SelectedItemData = m_rstPagerTypes.LongValue("DataBits")
            comCOMPort.SelectedItemData = m_rstPagerTypes.LongValue("ComPort")
            chkDTREnable.Checked = m_rstPagerTypes.BoolValue("DTREnable")
            chkRTSEnable.Checked = m_rstPagerTypes.BoolValue("RTSEnable")
            txtIPAddress.Text = m_rstPagerTypes.StringValue("IPAddress")
            txtSystemID.Text = m_rstPagerTypes.LongValue("SystemID")


            comPagerMode.SelectedItemData = m_rstPagerTypes.LongValue("PagerMode")

            m_szToken = m_rstPagerTypes.StringValue("Token")


        Else
            ' No record at this offset means a new entry: the token is cleared, device type is set
            ' to 0 and delete is hidden. True is returned in both branches.
            m_szToken = String.Empty
            Me.comPagerType.SelectedItemData = 0
            Me.DELETEButtonVisible = False
        End If
        m_rstPagerTypes.Close()

        Return True

    End Function

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub

    ''' <summary>
    ''' A Nothing selection is read as 0. Only the COM-port and IP-address values change visibility;
    ''' anything else leaves the current layout as it is.
    ''' </summary>
    Private Sub comCommsType_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comCommsType.SelectedValueChanged
        Dim eCommsType As ePagerCommsType = 0
        If (Me.comCommsType.SelectedItemData IsNot Nothing) Then
            eCommsType = Me.comCommsType.SelectedItemData
        End If
        Select Case (eCommsType)
            Case ePagerCommsType.ePagerComport
                lblIPAddress.Visible = False
                txtIPAddress.Visible = False

                lblComPort.Visible = True
                lblBaudRate.Visible = True
                lblDataBits.Visible = True
                lblStopBits.Visible = True
                lblParity.Visible = True
                lblHandshake.Visible = True
                chkDTREnable.Visible = True
                chkRTSEnable.Visible = True

                comCOMPort.Visible = True
                comBaudRate.Visible = True
                comDataBits.Visible = True
                comStopBits.Visible = True
                comParity.Visible = True
                comHandShake.Visible = True

                lblAttachedTo.Visible = True
                comAttachedToDevice.Visible = True
            Case ePagerCommsType.ePagerIPAddress
                ' The IP label and box are moved to a fixed position so they sit where the hidden
                ' serial fields were.
                lblIPAddress.Location = New System.Drawing.Point(9, 168)
                txtIPAddress.Location = New System.Drawing.Point(174, 168)
                lblIPAddress.Visible = True
                txtIPAddress.Visible = True

                lblComPort.Visible = False
                lblBaudRate.Visible = False
                lblDataBits.Visible = False
                lblStopBits.Visible = False
                lblParity.Visible = False
                lblHandshake.Visible = False
                chkDTREnable.Visible = False
                chkRTSEnable.Visible = False

                comCOMPort.Visible = False
                comBaudRate.Visible = False
                comDataBits.Visible = False
                comStopBits.Visible = False
                comParity.Visible = False
                comHandShake.Visible = False

                lblAttachedTo.Visible = False
                comAttachedToDevice.Visible = False
            Case Else
                ' Do nothing
        End Select


    End Sub

    ''' <summary>
    ''' The current mode is read before the list is rebuilt for the new device type, then selected
    ''' again so the user's choice survives the change where the new list still contains it.
    ''' </summary>
    Private Sub comPagerType_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comPagerType.SelectionChangeCommitted
        Dim eDeviceType As ePagerDeviceType = 0
        Dim eMode As ePagerMode = 0
        If (Me.comPagerMode.SelectedItemData IsNot Nothing) Then
            eMode = Me.comPagerMode.SelectedItemData
        End If
        If (Me.comPagerType.SelectedItemData IsNot Nothing) Then
            eDeviceType = Me.comPagerType.SelectedItemData
        End If
        InitPagerModeCombo(comPagerMode, eDeviceType)
        Me.comPagerMode.SelectedItemData = eMode
    End Sub

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click

        Dim deviceType As ePagerDeviceType
        ' Any exception while reading or converting the selection falls back to device type 0.
        Try
            deviceType = comPagerType.SelectedItemData
        Catch ex As Exception
            deviceType = 0
        End Try
        Dim portNum As Integer = 0
        ' The dialog is given the address box and a port: 8000 for the HoneyWellGenius type and
        ' 3700 for every other type.
        If deviceType = ePagerDeviceType.ePagerHoneyWellGenius Then
            portNum = 8000
        Else
            portNum = 3700
        End If
        Dim iPSelect As New frmIPSelect(txtIPAddress, portNum, frmIPSelect.eTestPrintType.ePagers)
        iPSelect.ShowDialog(Me)
        iPSelect.Dispose()
    End Sub

    Private Sub frmPagerTypes_OnOKPressed(sender As Object, e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub

    ''' <summary>
    ''' Requests a session token from the device; only the HoneyWellGenius type is allowed, others
    ''' get an error and nothing changes.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim deviceType As ePagerDeviceType
        Try
            deviceType = comPagerType.SelectedItemData
        Catch ex As Exception
            deviceType = 0
        End Try
        If deviceType <> ePagerDeviceType.ePagerHoneyWellGenius Then
            ShowError("Error", "Not Valid For This Pager Type")
            Return
        End If

        Dim device As New cPagerDeviceComms(gblOptions.szAppPath, gblOptions.szVersionString)

        ' Built from the current form values rather than the stored record, so an IP address
        ' edited but not yet saved is the one used.
        Dim newRecord As New cPagerTypesRec
        newRecord.ipAddress = txtIPAddress.Text
        newRecord.Token = Me.m_szToken
        newRecord.m_eCommsType = comCommsType.SelectedItemData
        newRecord.m_eDeviceType = deviceType
        Dim res As cPagerDeviceComms.cPagerResult

        res = device.GetToken(newRecord, gblOptions.cThisECR)

        If (res.m_bError) Then
            ShowError("Error", res.m_szError)
            Return
        End If

        ' An empty session GUID counts as failure even when no error flag was set.
        If (res.m_szSessionGUID.Length > 0) Then
            m_szToken = res.m_szSessionGUID
            ShowError("Result", "Token Has Been Generated OK")
            ' Save the token now
            If (m_rstPagerTypes.Find("PagerTypeOffset = " & m_lCurrentOffset, False)) Then
                m_rstPagerTypes.Edit()
                m_rstPagerTypes.SetFields("Token", m_szToken)
                m_rstPagerTypes.Update()
            End If
            m_rstPagerTypes.Close()

        Else
            ShowError("Error", "Failed To Get Token")
        End If
    End Sub
End Class
