' Edits one room site ID record in a settings form: the record's header is a reason-code row, and
' its details, shift numbers, charge codes and mappings live in tables keyed by the same site
' number. The constructor fills every combo and binds three list handlers. SaveRecord writes the
' reason row first, then the detail row, then hands the lists and the two mapping trees to their
' own save routines. DeleteRecord clears the same tables. Both methods key everything on
' m_lCurrentOffset, so it must hold the site number before either is called.
Imports EposDatabase

Partial Public Class frmRoomSiteIDS
    Inherits frmProgramBase

    ''' <summary>
    ''' The recordset fields below are shared by SaveRecord and DeleteRecord; SaveRecord closes the
    ''' reason and detail recordsets after each use.
    ''' </summary>
    Private m_rstReasons As New cReasonCodes
    Private m_rstRoomSiteIdDetails As New cRoomSiteIdsDetail
    Private m_rstRoomShiftNumbers As New cRoomShiftNumbers
    Private m_rstRoomSiteChargeCodes As New cRoomSiteChargeCodes
    Private m_rstRoomChargeCodeMappings As New cRoomChargeCodeMappings

    Private m_iStartY As Integer = 0
    Private m_iStartX As Integer = 0
    Private m_iHeight As Integer = 0
    Private m_iLabelWidth As Integer = 0
    Private m_iStartTabIndex As Integer = 0

    ''' <summary>
    ''' A table kept per form instance for POS charge codes that have already been loaded.
    ''' </summary>
    Private m_arrLoadedPosChargeCodes As New Hashtable

    Public Sub New()

        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        cRoomSiteIdsDetail.InitInterfaceCombo(comInterface)
        cRoomSiteIdsDetail.InitCommsModeCombo(comCommsMode)
        cRoomSiteIdsDetail.InitGuestLineHeaderFormat(comGuestLineHeaderFormat)

        ' "NONE" is passed as an extra COM port choice, so a site can have no serial port.
        comComPort.InitComPorts("NONE")
        comBaudRate.InitBaudRates()

        cRoomSiteIdsDetail.InitParityCombo(comParity)
        cRoomSiteIdsDetail.InitStopBitsCombo(comStopBits)
        cRoomSiteIdsDetail.InitDataBitsCombo(comDataBits)
        cRoomSiteIdsDetail.InitHandshakeCombo(comHandshake)
        cRoomSiteIdsDetail.InitEcrCombo(comConnectedToEcr)

        cRoomSiteIdsDetail.InitPostingMethodCombo(comPostingMethod)

        cRoomSiteIdsDetail.InitFlagDescriptions(FlagsControl1, 1)

        Dim objReasons As New cReasonCodes

        ' The tips, service charge and paid-out combos all list sales item codes, and each gets
        ' "<<NONE>>" as an extra choice for no posting code.
        objReasons.InitCombo(cReasonCodes.eReasonCodes.SalesItemCodes, comTipsPostingCode, "<<NONE>>")
        objReasons.InitCombo(cReasonCodes.eReasonCodes.SalesItemCodes, comServiceChargePostingCode, "<<NONE>>")
        objReasons.InitCombo(cReasonCodes.eReasonCodes.SalesItemCodes, comPaidOutPostingCode, "<<NONE>>")

        Dim objPrinters As New cPrinters

        objPrinters.InitCombo(comRoomsPrinter, "No Printer")

        ' Each list handler takes the recordset, the key field, the list view, and its add and
        ' delete buttons; SetCol gives each column's position, caption, source field, width and
        ' alignment.
        m_objShiftNumbersList = New cListHandler(m_rstRoomShiftNumbers, "ShiftNumber", lstShiftNumbers, btnAddNewShiftNo, btnDeleteShiftNo)
        m_objShiftNumbersList.SetCol(1, "ShiftNo", "ShiftNumber", 100, HorizontalAlignment.Left)
        m_objShiftNumbersList.SetCol(2, "Description", "Description", 450, HorizontalAlignment.Left)
        m_objShiftNumbersList.SetCol(3, "Start", "StartTime", 160, HorizontalAlignment.Left)
        m_objShiftNumbersList.SetCol(4, "End", "EndTime", 160, HorizontalAlignment.Left)

        ' The item and media lists share the m_rstRoomSiteChargeCodes recordset and both use
        ' RezChargeCode as the key.
        m_objPMSItemList = New cListHandler(m_rstRoomSiteChargeCodes, "RezChargeCode", lstPMSItemCodes, btnPMSItemAddNew, btnPMSItemDelete)
        m_objPMSItemList.SetCol(1, "PMS Code", "RezChargeCode", 450, HorizontalAlignment.Left)
        m_objPMSItemList.SetCol(2, "Description", "Description", 450, HorizontalAlignment.Left)

        m_objPMSMediaList = New cListHandler(m_rstRoomSiteChargeCodes, "RezChargeCode", lstPMSMediaCodes, btnPMSMediaAddNew, btnPMSMediaDelete)
        m_objPMSMediaList.SetCol(1, "PMS Code", "RezChargeCode", 450, HorizontalAlignment.Left)
        m_objPMSMediaList.SetCol(2, "Description", "Description", 450, HorizontalAlignment.Left)

    End Sub

    Public Overrides Function DeleteRecord() As Boolean
        Dim fOk As Boolean
        ' Only the result of this reason-row delete is returned; the four table deletes below run
        ' whatever it returns.
        fOk = m_rstReasons.DeleteALL("ReasonType=" & cReasonCodes.eReasonCodes.RoomSiteIDS & " AND ReasonNo=" & m_lCurrentOffset)
        ' The cache key is the reason type and the site number joined by a colon, so site 5 gives
        ' "<RoomSiteIDS value>:5". This keeps a later cache lookup from finding the deleted row.
        m_rstReasons.RemoveCacheRec(cReasonCodes.eReasonCodes.RoomSiteIDS & ":" & m_lCurrentOffset)
        m_rstRoomSiteIdDetails.DeleteAllForSiteID(m_lCurrentOffset)
        m_rstRoomShiftNumbers.DeleteAllForSiteID(m_lCurrentOffset)
        m_rstRoomSiteChargeCodes.DeleteAllForSiteID(m_lCurrentOffset)
        m_rstRoomChargeCodeMappings.DeleteAllForSiteID(m_lCurrentOffset)
        Return fOk
    End Function

    Public Overrides Function SaveRecord() As Boolean

        ' Edits the existing reason row for this site, or adds one. ReasonType and ReasonNo are
        ' set only on a new row, because they form the key that Find just matched.
        If m_rstReasons.Find(cReasonCodes.eReasonCodes.RoomSiteIDS, m_lCurrentOffset, False) Then
            ' OK
            m_rstReasons.Edit()
        Else
            m_rstReasons.AddNew()
            m_rstReasons.SetFields("ReasonType", cReasonCodes.eReasonCodes.RoomSiteIDS)
            m_rstReasons.SetFields("ReasonNo", m_lCurrentOffset)
        End If
        m_rstReasons.SetFields("Description", txtDescription.Text)
        ' The room site ID and room area ID text go into the reason row's ItemData and ItemData2
        ' columns, not into the detail table.
        m_rstReasons.SetFields("ItemData", txtRoomSiteID.Text)
        m_rstReasons.SetFields("ItemData2", txtRoomAreaID.Text)
        m_rstReasons.SetFields("Disabled", chkDisabled.Checked)
        m_rstReasons.Update()
        m_rstReasons.Close()

        ' An empty result (EOF) means the site has no detail row yet, so one is added and given
        ' its SiteId. If Open fails, no detail fields are written, but Close below still runs.
        If m_rstRoomSiteIdDetails.Open("Select * From RoomSiteIdDetail Where SiteId=" & m_lCurrentOffset, False) Then
            If m_rstRoomSiteIdDetails.EOF Then
                m_rstRoomSiteIdDetails.AddNew()
                m_rstRoomSiteIdDetails.SetFields("SiteId", m_lCurrentOffset)
            Else
                m_rstRoomSiteIdDetails.Edit()
            End If
            ' Combo values are stored from SelectedItemData, not from the displayed text, and
            ' numeric boxes are stored from IntValue.
            m_rstRoomSiteIdDetails.SetFields("Interface", comInterface.SelectedItemData)
            m_rstRoomSiteIdDetails.SetFields("CommsMode", comCommsMode.SelectedItemData)
            m_rstRoomSiteIdDetails.SetFields("PostingMethod", comPostingMethod.SelectedItemData)
            m_rstRoomSiteIdDetails.SetFields("TipsPostingCode", comTipsPostingCode.SelectedItemData)
            m_rstRoomSiteIdDetails.SetFields("ServiceChargePostingCode", comServiceChargePostingCode.SelectedItemData)
            m_rstRoomSiteIdDetails.SetFields("RoomsPrinter", comRoomsPrinter.SelectedItemData)
            m_rstRoomSiteIdDetails.SetFields("DefaultServingTime", txtDefaultServingTime.IntValue)
            m_rstRoomSiteIdDetails.SetFields("DefaultRevenueCentre", txtDefaultRevenueCentre.IntValue)
            m_rstRoomSiteIdDetails.SetFields("DefaultGuestNo", txtDefaultGuestNo.IntValue)
            m_rstRoomSiteIdDetails.SetFields("RoomNumberMask", txtRoomNumberMask.Text)
            m_rstRoomSiteIdDetails.SetFields("URL", txtURL.Text)
            m_rstRoomSiteIdDetails.SetFields("UserName", txtUserName.Text)
            m_rstRoomSiteIdDetails.SetFields("Password", txtPassword.Text)
            m_rstRoomSiteIdDetails.SetFields("TimeOut", txtTimeOut.IntValue)
            m_rstRoomSiteIdDetails.SetFields("IPPort", txtIPPort.IntValue)
            m_rstRoomSiteIdDetails.SetFields("ComPort", comComPort.SelectedItemData)
            m_rstRoomSiteIdDetails.SetFields("BaudRate", comBaudRate.SelectedItemData)
            m_rstRoomSiteIdDetails.SetFields("DataBits", comDataBits.SelectedItemData)
            m_rstRoomSiteIdDetails.SetFields("Parity", comParity.SelectedItemData)
            m_rstRoomSiteIdDetails.SetFields("StopBits", comStopBits.SelectedItemData)
            m_rstRoomSiteIdDetails.SetFields("Handshake", comHandshake.SelectedItemData)
            m_rstRoomSiteIdDetails.SetFields("ConnectedToEcr", comConnectedToEcr.SelectedItemData)
            m_rstRoomSiteIdDetails.SetFields("DTREnable", chkDTREnable.Checked)
            m_rstRoomSiteIdDetails.SetFields("RTSEnable", chkRTSEnable.Checked)

            ' FlagsControl1 was given flag set 1 in the constructor, and its combined value is
            ' stored in Flags1.
            m_rstRoomSiteIdDetails.SetFields("Flags1", FlagsControl1.Flag)

            m_rstRoomSiteIdDetails.SetFields("GuestLineHeaderFormat", comGuestLineHeaderFormat.SelectedItemData)


            m_rstRoomSiteIdDetails.SetFields("PaidOutPostingCode", comPaidOutPostingCode.SelectedItemData)


            m_rstRoomSiteIdDetails.Update()
        End If
        m_rstRoomSiteIdDetails.Close()

        ' The three lists and the two mapping trees save through their own routines after the
        ' header and detail rows are written. Item mappings and media mappings are told apart by
        ' their code type.
        m_objShiftNumbersList.SaveListView()
        m_objPMSItemList.SaveListView()
        m_objPMSMediaList.SaveListView()

        SaveTree(treeItemMappings, cRoomChargeCodeMappings.enumCodeType.ItemCode)
        SaveTree(treeMediaMappings, cRoomChargeCodeMappings.enumCodeType.MediaCode)

        ' Returns True even if the detail row could not be opened.
        Return True

    End Function


End Class
