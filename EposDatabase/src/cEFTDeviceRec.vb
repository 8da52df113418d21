''' <summary>An EFT payment device: its system, mode, address, logon details, printing and the Flags1 options that cEFTDevices names.</summary>
Public Class cEFTDeviceRec

    ''' <summary>
    ''' InitFromDatabase loads these four from Flags1 bits 12, 7, 6 and 5. They are public fields,
    ''' unlike the other Flags1 options, which are properties.
    ''' </summary>
    Public m_bEnablePinByPass As Boolean
    Public m_bPromptForCustomerPresent As Boolean
    Public m_bPromptForGratuityOnPED As Boolean
    Public m_bPromptForGratuityOnPOS As Boolean
    ''' <summary>
    ''' Read as a Double from IntegrationVersion. The COM port and baud rate come from the ComPort
    ''' and BaudRate columns.
    ''' </summary>
    Public m_dIntegrationVersion As Double
    Public m_iBaudRate As Integer
    Public m_iComPort As Integer

    ''' <summary>
    ''' eBuffered is 0 and ieNone is 4, so an EFTPrinting column of 0 gives buffered printing.
    ''' NeedsFilePrintMonitor tests for ieNone.
    ''' </summary>
    Public Enum eEFTPrinting
        eBuffered
        ePOSPrinter
        ePrintOnPED
        eUsePosPrinter
        ieNone
    End Enum

    ''' <summary>
    ''' Written order gives ePayAtTable 0, ePayPoint 1 and eTerminal 2; InitFromDatabase reads the
    ''' value from the WorldPayType column.
    ''' </summary>
    Public Enum eWorldPayType
        ePayAtTable
        ePayPoint
        eTerminal
    End Enum

    ''' <summary>Whether a card's account is registered on file: the device's "Not Set" (0), "Do Not Register" (1) and "Register" (2).</summary>
    Public Enum eRegAccountOnFile
        ePromptToRegisterAccount
        eDoNotPrompt
        eRegisterAccount
    End Enum

    ''' <summary>
    ''' m_EFTNo is the row key. SetLock finds the table row and calls RemoveCacheRec by this number,
    ''' so it must be loaded before SetLock is called.
    ''' </summary>
    Public m_EFTNo As Integer
    Public m_eEftSystem As cEFTDevices.eEFTSystem
    Public m_eEftPrinting As eEFTPrinting
    Public m_eRegisterAccountOnFile As eRegAccountOnFile
    Public m_eWorldPayType As eWorldPayType
    Public m_bDontShowInDeviceSelection As Boolean
    ''' <summary>
    ''' String properties start as empty strings, not Nothing, so the Length checks in
    ''' IPAddressLocalIfNone and NeedsFilePrintMonitor work on a record that has not been loaded
    ''' yet.
    ''' </summary>
    Public Property Description As String = String.Empty
    Public Property IP As String = String.Empty
    Public Property PortNo As Integer
    Public Property CommsType As cEFTDevices.eCommsType
    Public Property EftMode As cEFTDevices.eEftMode
    Public Property LogoffType As cEFTDevices.eLogoffType
    Public Property PaySenseTerminalType As cEFTDevices.ePaySenseTerminalType
    Public Property UserID As String = String.Empty
    Public Property PIN As String = String.Empty
    Public Property MgrPin As String = String.Empty
    Public Property TerminalID As String = String.Empty
    Public Property PrinterPickupFolder As String = String.Empty
    Public Property WorldPayInstanceNo As Integer
    Public Property DeviceLocked As Boolean
    Public Property PromptForCashBack As Boolean
    Public Property ConfirmCashBack As Boolean
    Public Property PromptForEFTCustomerReceipt As Boolean
    Public Property PromptForEFTMerchantReceipt As Boolean
    Public Property DisableCancelTransaction As Boolean
    Public Property DisableNewTransaction As Boolean
    Public Property SendOffLineTransactionsAtBootEOD As Boolean
    ''' <summary>No "Transaction Complete" pause before the card payment screen closes.</summary>
    Public Property DisableChipAndPinConfirm As Boolean
    ''' <summary>The card payment screen offers a keyed (card details typed on the PED) transaction.</summary>
    Public Property EnableKeyedTransaction As Boolean
    ''' <summary>What the device last said when it could not be reached, and the address it was last reached on.</summary>
    Public Property DeviceConnectError As String = String.Empty
    Public Property LastConnectedIp As String = String.Empty
    ''' <summary>The user and password the device was last logged on with.</summary>
    Public Property LastLoggedInUser As String = String.Empty
    Public Property LastLoggedInPass As String = String.Empty

    ''' <summary>
    ''' Copies the current row of objRs into this record, so objRs must already be positioned on the
    ''' device's row. Each enum takes the column's integer through CType, which keeps a number
    ''' outside the enum's members as that number.
    ''' </summary>
    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_EFTNo = objRs.IntValue("EFTNo")
        Description = objRs.StringValue("Description")
        IP = objRs.StringValue("IPAddress")
        PortNo = objRs.IntValue("PortNo")
        m_eEftSystem = CType(objRs.IntValue("EFTSystem"), cEFTDevices.eEFTSystem)
        m_eEftPrinting = CType(objRs.IntValue("EFTPrinting"), eEFTPrinting)
        m_eRegisterAccountOnFile = CType(objRs.IntValue("RegisterAccountOnFile"), eRegAccountOnFile)
        m_eWorldPayType = CType(objRs.IntValue("WorldPayType"), eWorldPayType)
        CommsType = CType(objRs.IntValue("CommsType"), cEFTDevices.eCommsType)
        EftMode = CType(objRs.IntValue("EftMode"), cEFTDevices.eEftMode)
        LogoffType = CType(objRs.IntValue("LogoffType"), cEFTDevices.eLogoffType)
        PaySenseTerminalType = CType(objRs.IntValue("PaySenseTerminal"), cEFTDevices.ePaySenseTerminalType)
        m_iComPort = objRs.IntValue("ComPort")
        m_iBaudRate = objRs.IntValue("BaudRate")
        m_dIntegrationVersion = objRs.DoubleValue("IntegrationVersion")
        m_bDontShowInDeviceSelection = objRs.BoolValue("DontShowInDeviceSelection")
        UserID = objRs.StringValue("UserID")
        PIN = objRs.StringValue("UserPin")
        MgrPin = objRs.StringValue("MgrPin")
        TerminalID = objRs.StringValue("TerminalID")
        PrinterPickupFolder = objRs.StringValue("PrinterPickupFolder")
        WorldPayInstanceNo = objRs.IntValue("WorldPayInstanceNo")
        DeviceLocked = objRs.BoolValue("DeviceLocked")
        ' Flags1 is a single Long column holding thirteen options, tested as BitSet numbers 1 to
        ' 13, and each number feeds one member. For example, when BitSet reports only 2 as set,
        ' ConfirmCashBack is True and the other twelve options are False.
        Dim lFlags As Long = objRs.LongValue("Flags1")
        PromptForCashBack = BitSet(lFlags, 1)
        ConfirmCashBack = BitSet(lFlags, 2)
        PromptForEFTCustomerReceipt = BitSet(lFlags, 3)
        PromptForEFTMerchantReceipt = BitSet(lFlags, 4)
        m_bPromptForGratuityOnPOS = BitSet(lFlags, 5)
        m_bPromptForGratuityOnPED = BitSet(lFlags, 6)
        m_bPromptForCustomerPresent = BitSet(lFlags, 7)
        DisableCancelTransaction = BitSet(lFlags, 8)
        DisableNewTransaction = BitSet(lFlags, 9)
        SendOffLineTransactionsAtBootEOD = BitSet(lFlags, 10)
        DisableChipAndPinConfirm = BitSet(lFlags, 11)
        m_bEnablePinByPass = BitSet(lFlags, 12)
        EnableKeyedTransaction = BitSet(lFlags, 13)
        LastLoggedInUser = objRs.StringValue("LastLoggedInUser")
        LastLoggedInPass = objRs.StringValue("LastLoggedInPass")
    End Sub

    ''' <summary>The device's address, this computer when none is set.</summary>
    Public ReadOnly Property IPAddressLocalIfNone() As String
        Get
            ' Only an empty string counts as no address. An address made of spaces is returned
            ' unchanged.
            If IP.Length = 0 Then Return "127.0.0.1"
            Return IP
        End Get
    End Property

    Public ReadOnly Property IsSentinel() As Boolean
        Get
            ' Two systems count as Sentinel: eSentinel and its hosted form.
            Return m_eEftSystem = cEFTDevices.eEFTSystem.eSentinel OrElse m_eEftSystem = cEFTDevices.eEFTSystem.eSentinelHosted
        End Get
    End Property

    Public ReadOnly Property IsVerifoneEngage() As Boolean
        Get
            ' Three systems count as Verifone Engage: eVerifoneEngage, its hosted form, and the
            ' Engage5 Taste Hosp system.
            Return m_eEftSystem = cEFTDevices.eEFTSystem.eVerifoneEngage OrElse m_eEftSystem = cEFTDevices.eEFTSystem.eVerifoneEngageHosted OrElse m_eEftSystem = cEFTDevices.eEFTSystem.Verifone_Engage5_Taste_Hosp
        End Get
    End Property

    ''' <summary>True when the device leaves its receipts as files (a pickup folder or a WorldPay instance) for the till to print.</summary>
    Public ReadOnly Property NeedsFilePrintMonitor() As Boolean
        Get
            ' A non-empty pickup folder makes this True whatever the printing mode. With the
            ' folder empty, WorldPay instance 3 with printing ieNone gives True, instance 3 with
            ' ePrintOnPED gives False, and instance 0 gives False.
            Return PrinterPickupFolder.Length > 0 OrElse (WorldPayInstanceNo > 0 AndAlso m_eEftPrinting = eEFTPrinting.ieNone)
        End Get
    End Property

    ''' <summary>The log the device's traffic is written to.</summary>
    Public ReadOnly Property LogID() As cLog.eLogType
        Get
            ' Ocius, PaymentSense, Adyen, Dojo and Elavon systems, including their hosted and
            ' related forms, each get their own log; every other system logs to eEFT. The result
            ' fits cEFTCardMappings.CheckSwapMedia's eLogType argument, which also defaults to
            ' eEFT.
            Select Case m_eEftSystem
                Case cEFTDevices.eEFTSystem.eOcius, cEFTDevices.eEFTSystem.eOciusHosted : Return cLog.eLogType.eOcius
                Case cEFTDevices.eEFTSystem.ePaymentSense, cEFTDevices.eEFTSystem.ePaymentSenseConnect, cEFTDevices.eEFTSystem.EFT_PAYSENSE_HOSPITALITY : Return cLog.eLogType.ePaymentSense
                Case cEFTDevices.eEFTSystem.eAdyen, cEFTDevices.eEFTSystem.eAdyenCloud : Return cLog.eLogType.eAdyen
                Case cEFTDevices.eEFTSystem.eDojo : Return cLog.eLogType.eDojo
                Case cEFTDevices.eEFTSystem.eElavon : Return cLog.eLogType.eElavon
                Case Else : Return cLog.eLogType.eEFT
            End Select
        End Get
    End Property

    ''' <summary>Locks or unlocks the device, here and in the table.</summary>
    Public Function SetLock(ByVal bLock As Boolean) As Boolean
        ' DeviceLocked takes bLock before the table is touched and keeps it whatever the return
        ' value is. The return value reports only whether the table write succeeded.
        DeviceLocked = bLock
        Dim objRs As New cEFTDevices
        ' A new cEFTDevices recordset is used for this one change. Only when MoveToRow finds the
        ' row whose EFTNo equals m_EFTNo are the DeviceLocked field and Update applied.
        Dim bOK As Boolean = MoveToRow(objRs, "EFTNo", m_EFTNo)
        If bOK Then
            objRs.SetFields("DeviceLocked", bLock)
            bOK = objRs.Update()
        End If
        ' Close and RemoveCacheRec with this device's EFTNo run on both paths, including when no
        ' row was found or the update failed.
        objRs.Close()
        objRs.RemoveCacheRec(m_EFTNo)
        Return bOK
    End Function

End Class
