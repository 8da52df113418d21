' Checks the scale DLL against a fixed list of accepted checksums, normalises card numbers, and
' declares and sets up much of the engine's per-instance state. InitScaleDLLChecksum finds
' NWML.dll in the running application's folder and hashes part of it with GetCRC32. It stores the
' hash in gblOptions.ScaleDLLChecksum and compares it case-insensitively with the list. The
' constructor runs the base constructor, then InitMembers, which creates any missing keyboard,
' restriction and prompt group record holders, and then reads printer redirectors for the receipt
' printer and the first kitchen printer. InitDevicePlatform copies the small-device mode from
' gblOptions onto whichever keyboard and function bar controls already exist.
Imports EposDatabase
Imports EposDatabase.cUtilities
Imports PosLink.cRandomCodes
Imports EposDatabase.cFunctionKeys
Imports EposDatabase.cApplicationFonts
Imports PosLink.cEODDelayRec
Imports EposComms
Imports EposComms.cGivexComms
Imports PosLink.cResTableInterface
Imports EposComms.cKVPassInterface
Imports EposComms.cKVPassInterface.cKVPassControl
Imports EposWebComms.cWebCrmComms
Imports PosLink.cPepperRequests
Imports EposWebComms.cLiveStore
Imports PosLink.cWebOrdersAPI
Imports PosLink.cNOIPLastResponse
Imports Speech
Imports CustomControl

Partial Public Class cEposEngine
    Inherits cEngineBase


    ''' <summary>
    ''' Computes a reflected CRC-32 (polynomial EDB88320, start and final XOR all ones) over the
    ''' file from byte offset 20480 to the end, or from 19968 if nothing can be read at 20480. The
    ''' result is uppercase hex with no leading zeros, so a value of 0A1B2C3D comes back as A1B2C3D.
    ''' If no bytes are read at either offset, the loop never runs, Not of FFFFFFFF gives 0 and the
    ''' result is "0". Any exception is passed to DoAssert, and the function returns String.Empty.
    ''' </summary>
    Private Shared Function GetCRC32(ByVal sFileName As String) As String
        Dim fs As System.IO.FileStream = Nothing
        Try
            ' Opened read-only with read sharing, so the file can still be opened for reading
            ' elsewhere while it is hashed.
            fs = New System.IO.FileStream(sFileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read, 8192)
            Dim CRC32Result, BufferSize As Integer
            Dim Crc32Table(256), DWPolynomial As Integer
            Dim Count, Crc, I, J As Integer
            Dim Buffer() As Byte
            Dim Size As Integer
            CRC32Result = &HFFFFFFFF
            ' ReDim gives 4097 elements, but each Read asks for at most BufferSize (4096) bytes,
            ' and only the first Size bytes of each block are hashed.
            ReDim Buffer(4096)
            BufferSize = 4096
            ' Seeking past the end of a shorter file does not fail. Read then returns 0, which
            ' triggers the retry at offset 19968.
            fs.Seek(20480, IO.SeekOrigin.Begin)
            Size = fs.Read(Buffer, 0, BufferSize)
            If Size = 0 Then
                fs.Seek(19968, IO.SeekOrigin.Begin)
                Size = fs.Read(Buffer, 0, BufferSize)
            End If
            DWPolynomial = &HEDB88320
            ' Builds the lookup table: each entry is its index shifted right eight times, XORed
            ' with the polynomial whenever the bit shifted out is 1. Entry 0 stays 0. For entry
            ' 128, seven even shifts leave 1, and the eighth shift drops that bit and XORs, giving
            ' EDB88320. Only indexes 0 to 255 are filled or read.
            For I = 0 To 255
                Crc = I
                For J = 8 To 1 Step -1
                    If (Crc And 1) Then
                        ' Integer is signed, so a plain \ 2 of a negative value would keep the
                        ' sign. Clearing bit 0, widening to Long, halving and masking with
                        ' 7FFFFFFF gives a logical right shift by one. For example, FFFFFFFE (-2)
                        ' becomes -1 as a Long and 7FFFFFFF after the mask.
                        Crc = CType((CType((Crc And &HFFFFFFFE), Long) \ 2) And &H7FFFFFFFL, Integer)
                        Crc = Crc Xor DWPolynomial
                    Else
                        Crc = CType((CType((Crc And &HFFFFFFFE), Long) \ 2) And &H7FFFFFFFL, Integer)
                    End If
                Next
                Crc32Table(I) = Crc
            Next
            Do While (Size > 0)
                For Count = 0 To Size - 1
                    ' The low byte of the running CRC XORed with the data byte picks the table
                    ' entry. Masking with FF keeps the index within 0 to 255.
                    Crc = (CRC32Result And &HFF) Xor Buffer(Count)
                    ' The same unsigned-shift technique, by eight bits. The FFFFFF mask keeps the
                    ' top byte zero, so a negative running value does not carry sign bits down.
                    CRC32Result = CType((CType((CRC32Result And &HFFFFFF00), Long) \ 256) And &HFFFFFFL, Integer)
                    CRC32Result = CRC32Result Xor Crc32Table(Crc)
                Next
                ' Reads the next block; the loop ends when Read returns 0 at end of file.
                Size = fs.Read(Buffer, 0, BufferSize)
            Loop
            CloseFileStream(fs)
            ' Not applies the final XOR with FFFFFFFF before formatting.
            Return Hex(Not (CRC32Result))
        Catch ex As Exception
            DoAssert(ex)
            CloseFileStream(fs)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Hashes NWML.dll from the application folder and compares the hash with the accepted values.
    ''' A missing file sets m_bError with a message naming the full path and leaves
    ''' gblOptions.ScaleDLLChecksum empty.
    ''' </summary>
    Public Shared Function InitScaleDLLChecksum() As cInitScaleDLLChecksumResult
        Dim objRet As New cInitScaleDLLChecksumResult()
        Dim szFilename As String = GetRunningAppPath() + "NWML.dll"
        Dim szDLLCheckSum As String = String.Empty

        ' Cleared first, so a missing file or a failed hash leaves no earlier checksum behind.
        gblOptions.ScaleDLLChecksum = String.Empty
        Dim arrScaleList As New ArrayList
        ' Compared as text with GetCRC32's output, so entries use the same unpadded hex form. A
        ' seven-character entry matches a checksum whose top hex digit is zero.
        arrScaleList.Add("5F67E566")
        arrScaleList.Add("BB13B7DB")
        arrScaleList.Add("C71C0011")
        arrScaleList.Add("444030CB")
        arrScaleList.Add("8A63ACE6")
        arrScaleList.Add("D3F4F2D")

        If FileExists(szFilename) = True Then
            gblOptions.ScaleDLLChecksum = GetCRC32(szFilename)
        Else
            objRet.m_bError = True
            objRet.m_szError = "DLL " + szFilename + " Does Not Exist"
        End If

        If objRet.m_bError = False Then
            Dim bValidCheckSum As Boolean = False

            For Each szItem As String In arrScaleList
                ' Both sides are upper-cased, so letter case in the list does not matter. An empty
                ' checksum from a failed hash matches no entry.
                If gblOptions.ScaleDLLChecksum.ToUpper = szItem.ToUpper Then
                    bValidCheckSum = True
                    Exit For
                End If
            Next

            If bValidCheckSum = True Then
                objRet.m_bError = False
            End If
        End If

        Return objRet
    End Function

    ''' <summary>
    ''' Binds a delegate to SafeUpdateSoftWare once, when the engine instance is created.
    ''' </summary>
    Private InvokeUpdateSoftWare As New DelegateUpdateSoftware(AddressOf SafeUpdateSoftWare)
    Private m_iBrightnessLevel As Integer = 0
    Private m_objNextDataDumpCheck As Date = Date.Now
    Private m_objNextBusDateCheck As Date = Date.Now
    Private m_iLastIncorrectBusDateErrorDay As Integer = -1
    Private m_bShowBatteryIcon As Boolean = False
    Private m_szPostSalesDataException1 As String = String.Empty
    Private m_szPostSalesDataException2 As String = String.Empty
    Private m_bIgnoreCertErrors As Boolean = False
    Private m_rstGlobalSettings As New cGlobalSettings
    ''' <summary>
    ''' The upper bound is 5, so the array holds six bitmaps, indexes 0 to 5.
    ''' </summary>
    Private m_arrWiFiBitmaps(5) As System.Drawing.Bitmap
    Private m_objBattStat As New NativeMethods.SYSTEM_POWER_STATUS_EX
    Private m_bBatteryWarningShown As Boolean = False
    Private m_eStrength As StrengthType = StrengthType.En_US_NONE
    Private m_objEODDelayRec As New cEODDelayRec
    Private m_objIRCUpdateLock As New Object
    Private m_objInitTablePlanLock As New Object
    Private m_objOpenTableSyncLock As New Object
    Private m_objNetCommsLock As New Object
    Private m_objProcessingKeyboardInputLock As New Object
    Private m_iStaggerDayMin As Integer = 0
    Private m_objAdjustmentsRewardKeyboard As New cAdjustmentsRewardKeyboard
    ' The payment keyboard's page per keyboard level, read when the payment screen is not forced
    ' to refresh.
    Private tpLevelInt As Dictionary(Of Long, Integer)
    Private m_bInactiveTimerEnabled As Boolean = True
    Private m_bPrinterErrorsShown As Boolean = False
    Private m_objPluSelectMode As New cPluSelectMode
    Private m_objJournalSelectMode As New cJournalSelectMode
    Private m_bNeedCreateSelectProg As Boolean = True
    Private m_objLastSize As Rectangle = New Rectangle
    Private m_collAgeTransCounters As New Hashtable
    Private m_collResfusalTransCounters As New Hashtable
    Private m_eTablePlanFunctionView As EngineEnums.eTablePlanFunctionView = EngineEnums.eTablePlanFunctionView.eFunctionBar
    Private m_bCodecCheck As Boolean = False
    Private WithEvents m_objKeyboardInstance As New cKeyboardInput.cKeyboardInstance
    Private WithEvents m_objBioMetricInstance As New cBioMetric.cBioMetricInstance
    Private m_collKeyboardHistory As ArrayList = New ArrayList()
    Private m_lNextKeyboard As Long = 0


    Private m_objCurrentProgram As New CurrentProg_Struct
    Private m_objCurrentSplitBill As New CurrentSplitBill_Struct
    ''' <summary>
    ''' Field initialisers run during construction, so this records when this engine instance was
    ''' created.
    ''' </summary>
    Private m_dtPosStartupTime As Date = Date.Now

    Private WithEvents m_CashDraw As New cCashDraw2

    Private WithEvents m_objTabNotifications As New cTabNotifications

    Private WithEvents m_objAdvancedPLUStock As New cPLUStockAdvanced

    Private WithEvents m_objGenericKiosk As New cGenericKiosk
    ' The last order a generic kiosk call ran, for the voucher reply.
    Private m_objLastKioskOrderResult As ProcessKioskOrderProcResult

    Private WithEvents m_objXMLSender_1 As New cSendXMLFile
    Private WithEvents m_objXMLSender_2 As New cSendXMLFile
    Private WithEvents m_objMenuManagerSender As New cURLSender

    Private WithEvents m_objSteltronic As New cSteltronicInterface
    Private WithEvents m_objStockNetWebSocket As New cWebSocket("StockNet")
    Private WithEvents m_objDrinksExchange As New cDrinksExchangeSending

    Private m_objNOIPLastResponse As New cNOIPLastResponse

    Private m_bPostSales1ThreadRunning As Boolean = True
    Private m_bLiveStoreThreadRunning As Boolean = True
    Private m_bPostSales2ThreadRunning As Boolean = True
    Private m_bSendFailedWebVouchersThreadRunning As Boolean = True
    Private m_bSendFailedHttpRequestsRunning As Boolean = True

    Private WithEvents m_objEagleEyeSender As New cFileSender
    Private WithEvents m_objAtreemoFileSender As New cFileSender
    Private WithEvents m_objPlaytechNeonFileSender As New cFileSender
    Private WithEvents m_objThankQFileSender As New cFileSender

    Private m_bFailedTrackDataThreadRunning As Boolean = True
    Private m_dtLastAutoDiscoverCheck As Date = Date.Now
    Private m_bDontWaitSeconds As Boolean = False
    Private m_bBreakWait1 As Boolean = False
    Private m_bBreakWait2 As Boolean = False
    Private m_bAdvancedStockCountDown As Boolean = False
    Private m_bBreakWaitOnLineOrders As Boolean = False
    Private m_bWebOrdersArrived As Boolean = False

    ''' <summary>
    ''' Each field binds one delegate to one engine method at construction, so the same delegate
    ''' object is reused every time it is passed on.
    ''' </summary>
    Private InvokeStatusBarBottomText As New DelegateStatusBarBottomText(AddressOf StatusBarBottomText)
    Private InvokeStatusBarAltBottomText As New DelegateStatusBarAltBottomText(AddressOf StatusBarAltBottomText)
    Private InvokeStatusBarTopText As New DelegateStatusBarTopText(AddressOf StatusBarTopText)
    Private InvokeInitKeyboard As New DelegateInitKeyboard(AddressOf SafeInitMainKeyboard)
    Private InvokeInitKeyboardGroupsKeyboard As New DelegateInitKeyboardGroupsKeyboard(AddressOf SafeInitKeyboardGroupsKeyboard)
    Private InvokeDisplayReservationError As New DelegateDisplayReservationError(AddressOf DisplayReservationError)
    Private InvokeRestoreProgram As New DelegateRestoreProgram(AddressOf RestoreProgram)
    Private InvokeHandleSimTrans As New DelegateHandleSimTrans(AddressOf HandleSimTrans)
    Private InvokeShowBarCodeNotFound As New DelegateShowBarCodeNotFound(AddressOf ShowBarCodeNotFound)
    Private InvokeShowLicencePopup As New DelegateShowLicencePopup(AddressOf SafeShowLicencePopup)
    Private InvokeShowSuspended As New DelegateShowSuspended(AddressOf SafeShowSuspended)
    Private InvokeSelectDefaultSeatingArea As New DelegateSelectDefaultSeatingArea(AddressOf SelectDefaultSeatingArea)
    Private InvokeDoLayout As New DelegateDoLayout(AddressOf SafeDoLayout)
    Private InvokeSizeControls As New DelegateSizeControls(AddressOf SafeSizeControls)
    Private InvokeSafeShowMenuPadButtons As New DelegateSafeShowMenuPadButtons(AddressOf SafeShowMenuPadButtons)
    Private InvokeSafeShowNewMenuPadButtons As New DelegateSafeShowNewMenuPadButtons(AddressOf SafeShowNewMenuPadButtons)

    ''' <summary>
    ''' Creates each record holder only when it is Nothing, so calling this again keeps objects that
    ''' already exist. The numbered LockingManager log entries show how far initialisation got.
    ''' </summary>
    Private Sub InitMembers()
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.LockingManager, "InitMembers 1")

        If m_rstMainKeyboardHead Is Nothing Then
            m_rstMainKeyboardHead = New cKeyboardHead
        End If

        cLog.Log(gblOptions.szAppPath, cLog.eLogType.LockingManager, "InitMembers 2")

        If m_rstTimeRestrictions Is Nothing Then
            m_rstTimeRestrictions = New cTimeRestrictions
        End If

        cLog.Log(gblOptions.szAppPath, cLog.eLogType.LockingManager, "InitMembers 3")

        If m_rstLocationRestrict Is Nothing Then
            m_rstLocationRestrict = New cLocationsRestrict
        End If

        cLog.Log(gblOptions.szAppPath, cLog.eLogType.LockingManager, "InitMembers 4")

        If m_rstPromptGroupHead Is Nothing Then
            m_rstPromptGroupHead = New cPrompGroupsHead
        End If

        cLog.Log(gblOptions.szAppPath, cLog.eLogType.LockingManager, "InitMembers 5")

        If m_rstMediaPromptGroupHead Is Nothing Then
            m_rstMediaPromptGroupHead = New cMediaPrompGroupsHead
        End If
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.LockingManager, "InitMembers 6")
    End Sub

    ''' <summary>
    ''' Returns an empty string for Nothing. With the WigleyDepartment flag set, leading '0'
    ''' characters are removed and everything from the first other character on is kept, so "00120"
    ''' gives "120" and "000" gives an empty string. Without the flag, the input comes back
    ''' unchanged.
    ''' </summary>
    Public Shared Function GetCardNo(ByVal szCardNo As String) As String
        If szCardNo Is Nothing Then
            szCardNo = String.Empty
        End If
        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.WigleyDepartment) = True Then
            Dim szRet As String = String.Empty
            If szCardNo.Length() > 0 Then
                Dim c As Char
                Dim bFoundStart As Boolean = True
                ' bFoundStart only ever moves from True to False, so zeros inside or at the end of
                ' the number are kept.
                For Each c In szCardNo
                    If c <> "0" Then
                        bFoundStart = False
                    End If
                    If bFoundStart = False Then
                        szRet = szRet + c
                    End If
                Next
            End If
            Return szRet
        Else
            Return szCardNo
        End If
    End Function

    ''' <summary>
    ''' Pushes the small-device flag to each control that exists. Controls that are still Nothing
    ''' are skipped and get nothing from this call.
    ''' </summary>
    Private Sub InitDevicePlatform()
        Dim bSmallDevice As Boolean = False

        If gblOptions.eDeviceMode = enumDeviceMode.eSmallDevice Then
            bSmallDevice = True
        End If

        If m_ObjKeyPad Is Nothing = False Then
            m_ObjKeyPad.SmallDevice = bSmallDevice
        End If

        If m_objMainKeyboard Is Nothing = False Then
            m_objMainKeyboard.SmallDevice = bSmallDevice
        End If

        If m_objFunctionBar Is Nothing = False Then
            m_objFunctionBar.SmallDevice = bSmallDevice
        End If

        If m_ObjQuickServiceKeyboard Is Nothing = False Then
            m_ObjQuickServiceKeyboard.SmallDevice = bSmallDevice
        End If
    End Sub

    Private m_bRunning As Boolean = True

    Private m_iLastInternetCommsMode As Integer = -1

    Private m_lLastResSendDay As Integer = -1

    Private m_iProcessingPaymentCount As Integer = 0
    Private m_objPaymentLock As New Object
    Private m_objHandleUDPPacketLock As New Object
    Private m_objStockNetUpdatesLock As New Object
    Private m_objLogonLogoffLock As New Object
    Private m_bDoingStockNetUpdate As Boolean = False

    Private m_lHandleKeyCount As Long = 0

    Private m_arrEventsTriggered As New Hashtable

    Private m_szLastJournalSelectedKey As String = String.Empty

    Private m_bProcessingKeyboardInput As Boolean = False

    Private m_Prog_FilterField As String = String.Empty

    Private m_lLoadedReservationKeyboard As Long = 0

    ''' <summary>
    ''' InitMembers runs after the base constructor and before the redirectors are read. Both
    ''' redirector reads use gblOptions.szAppPath, so it needs to be set before an engine is
    ''' constructed.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitMembers()
        cKPKVOptions.ReadRedirectors(gblOptions.szAppPath, cKPKVOptions.ePrinterRecType.ReceiptPrinter)
        cKPKVOptions.ReadRedirectors(gblOptions.szAppPath, cKPKVOptions.ePrinterRecType.Kitchen1)
    End Sub

    Private m_szMacroKeyPadText As String = String.Empty
End Class
