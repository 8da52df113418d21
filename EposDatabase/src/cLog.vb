''' <summary>
''' Application log. Each entry is appended, with its time, to one file per log type:
''' szAppPath + "LogFiles\" + the type's name + ".log". szAppPath ends with a path separator, as
''' every caller passes it. A failure to write is swallowed, so logging never stops the caller.
''' </summary>
Partial Public Class cLog

    ''' <summary>
    ''' Each member's name, through ToString, becomes both the log file name and the prefix of the
    ''' syslog copy. Renaming a member therefore sends its entries to a new file. Similar names such
    ''' as Err, Errors and eErrors still write to separate files.
    ''' </summary>
    Public Enum eLogType
        _DebugTransactions
        ActualDebug
        AdjustmentKey
        All
        API
        Application
        BackOffice
        Basic
        BillManager
        CardEntry
        ChipAndPin
        cLogNetTrack
        CollinsJSON
        Comms
        COMMS_LOG
        Communication
        Communications
        cOthers_WebSockets
        Critical
        CRM
        CustomerKiosk
        CustomReports
        DEBUG
        DebugLog
        DebugLogging
        DebugMessage
        DeductPLUStock
        DeleteSubtotalLines
        DojoUK
        DrinksExchange
        DrinksExchangeSending
        eAdyen
        EAGLEEYE
        eAllErrors
        eAudit
        eBarcodeScanner
        eCards
        eCleanErrors
        eClerksP
        eCLogTypePepper
        eComms
        ecrs
        ecrToPepper
        eDataTrace
        eDebug
        eDiagnosticData
        eDLL
        eDojo
        eDragonBoxDebug
        eEagleEyeXML
        eEFT
        eEftMercuryPayments
        eElavon
        eEngine
        eError
        eErrors
        eEventCallTracking
        eEventLog
        eException
        eFiscal
        eFishbowl
        eForConnectBackendDebug
        EFTIngenico
        EFTIngenico2
        EftIntegration
        eGeneral
        eGeneral_Trace
        eGenericWebsocket
        eGettingKioskOrders
        eGettingWaitingList
        eGlobal
        eGuestPay
        eHTTPS
        eILinkDataCollection
        eiLinkVerifone
        eInformation
        eIntegrations
        eIRC
        eIRCMessages
        eKeyLog
        eKioskOrder
        eKioskOrders
        eKitchenVideoComms
        elcProgram
        eLogMessage
        eLogPosLink4
        eLogPrintSerial
        eLogPrintUSB
        eLogSignOn
        eLogType_6
        eLogTypeNone
        eLogUSB
        eLokeDebug
        eLoyalty
        eltLoyalty
        eMessages
        eMewsError
        eMisc_General2
        eNone
        eNotset
        eOcius
        EODIMPORT
        eOpenTable
        eOther
        eOtherError
        eOutput
        ePaymentSense
        ePepper
        ePepperAPI
        ePepperCheckinCriteria
        ePepperLog
        ePos
        ePosLink
        ePoslinkError
        ePosLinkLog
        ePosMethodTrace
        ePostingCmds
        ePriceInput
        Err
        ErrorLog
        ErrorMsg
        Errors
        ErrorsOnly
        eServerExLog
        eServices
        eSetStockCountData
        eSoapProcessing
        eSplitBill
        eSquare
        eSTOCK
        eStockQty
        eSubTotal
        eSumUp
        eSync
        eSys
        eSystemLogError
        eTables
        eTerminalLock
        eTeya
        eTrace
        eTrackInfo
        eTracking
        eTypeError
        eTyro
        eUnknown
        eVerifone
        eVoucherComms
        eVoucherPrinting
        eWebOrders
        eWebOrdersEngine
        eWebRequest
        eWebSocket
        Exceptions
        eXMLCalls
        eZapperEvents
        eZettle
        fennezaVouchers
        FidelioRooms
        FileImport
        FlyPay
        ForBasket
        Galtatia
        General
        GeneralError1
        GlobalError
        GuestPay
        Hardware
        Hidkeys
        HighLevel
        HospButtons
        Huuugg
        ICOUPONWEB
        ilink
        Information
        [Interface]
        Interfaces
        InterserverCommunications
        JOURNALIMPORT
        JustFileAppend
        KeyboardControl
        KeyboardStockQtys
        KeypadHits
        KeyStockUpdates
        Kitchen
        KitchenBrains
        KitchenVideoLog
        lgInfo
        LinkCommsDebug
        LiveStore
        LockingManager
        Loyalty
        LOYALTYSOAP
        Manual
        MEKO_ORDER_RECEIVED_PRINT
        MenuManager
        METO_ORDER_SHOPADMIN
        MiscErrors
        Monitor
        MonitorAndLiveLog
        MSRLog
        Multimedia
        NetStockLinkAPI
        NETWORK
        None
        Normal
        NoService
        NotDefined
        NotSet
        NWML
        Open_Track
        ORDERGENIE
        Pager
        PassBook
        PEPPER
        PepperLink
        PepperOrdering
        PLUCountDown
        PoleDisplay_Bill_Manager
        PortOpenClose
        POS_INFO
        POS_RCT
        PosLink
        PosLink_Error
        PostSales
        PostSalesData1
        PostSalesData2
        POSVision
        PrepareSubtotal
        PrintDoc
        Printing
        ProgressLog
        R_Cloud
        REPORTS
        RESTAPI
        RestFulClientHTTP
        RetailForce
        RippleEffect
        RM
        ROOM_LOG
        SaleInformation
        SalesLog
        SendFailedVouchers
        SendTransXML
        SendTransXML_Debug
        SerialChar
        SerialDeviceDebugging
        SerialScanner1
        SessionLog
        SocketTrace
        SodaVouchers
        SPLIT_BILL
        StockAPI
        StockNetCommsExtended
        StockNetError
        SupportOnly
        TCPComms
        TextLocal
        TimeDateAdjust
        Timex
        Trace
        TraceLog
        TrackAdd
        Tracking
        Tracks
        TrackTransfer
        TrackUpdate
        TransactionLog
        Unknown
        USB
        UsbComms
        VerifonePsdkBillManager
        VivaWallet
        VoidOnTable
        WEB_ORDER_CONNECT_FAILED
        Web_Services
        WebSale
        WebSocket
        WorldPay
        YOYOTrace
        Zapper
    End Enum

    ''' <summary>
    ''' Serialises directory creation and file appends across threads in this process; the syslog
    ''' send happens after the lock is released.
    ''' </summary>
    Private Shared ReadOnly m_objLock As New Object

    ''' <summary>
    ''' A host ("192.168.1.20", or "host:port") that each entry is also sent to as a syslog UDP
    ''' message (port 514 unless given); empty sends nothing.
    ''' </summary>
    Public Shared Property LogToIP As String = String.Empty

    ''' <summary>Log files are kept this many days after they were last written.</summary>
    Private Const LOG_KEEP_DAYS As Integer = 30

    ''' <summary>
    ''' szAppPath "C:\Epos\" with eType ErrorMsg gives the folder "C:\Epos\LogFiles" and the file
    ''' "C:\Epos\LogFiles\ErrorMsg.log"; the separator before the file name is always a backslash.
    ''' </summary>
    Public Shared Sub Log(ByVal szAppPath As String, ByVal eType As eLogType, ByVal szText As String, Optional ByVal eSeverity As SeverityLevel = SeverityLevel.Information)

        Dim szFolder As String = szAppPath + "LogFiles"
        ' The line is the local time to the millisecond, a space, "[Warning] " for severity
        ' Warning but nothing for Information, then the text and CRLF.
        Dim szLine As String = Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss.fff") + " " + If(eSeverity = SeverityLevel.Information, "", "[" + eSeverity.ToString() + "] ") + szText + vbCrLf

        ' Background requests log from their own threads, so writes are taken one at a time.
        SyncLock m_objLock
            ' Any failure to create the folder or append loses only the file entry; the syslog
            ' copy below is still sent.
            Try
                ' Creating the folder on first use means a fresh install needs no LogFiles folder
                ' in advance.
                If System.IO.Directory.Exists(szFolder) = False Then
                    System.IO.Directory.CreateDirectory(szFolder)
                End If
                ' AppendAllText creates the file when it is missing, so each type's file appears
                ' with its first entry.
                System.IO.File.AppendAllText(szFolder + "\" + eType.ToString() + ".log", szLine)
            Catch ex As Exception

            End Try
        End SyncLock

        ' The copy is prefixed with the type name and has its trailing CRLF removed, so "ErrorMsg:
        ' " plus the timed line goes out as one datagram.
        If String.IsNullOrEmpty(LogToIP) = False Then SendToIP(eType.ToString() + ": " + szLine.TrimEnd())

    End Sub

    ''' <summary>As Log, with the text's line breaks turned into spaces so the entry stays on one line.</summary>
    Public Shared Sub LogWithoutLineFeeds(ByVal szAppPath As String, ByVal eType As eLogType, ByVal szText As String)
        ' CRLF is replaced before lone CR and LF, so "a" CRLF "b" becomes "a b" with one space,
        ' not two; Nothing is logged as an empty text.
        Log(szAppPath, eType, If(szText, String.Empty).Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " "))
    End Sub

    ''' <summary>Deletes log files not written to for LOG_KEEP_DAYS days.</summary>
    Public Shared Sub ClearOldLogFiles(ByVal szAppPath As String)
        ' The cutoff is now less 30 days, including the time of day: a file last written 31 days
        ' ago is deleted, one written 29 days ago is kept.
        Dim dtBefore As Date = Date.Now.AddDays(-LOG_KEEP_DAYS)
        ' Only files ending in .log in the LogFiles folder are considered, which is where Log
        ' writes them.
        For Each szFile As String In cUtilities.GetFiles(szAppPath + "LogFiles", "*.log")
            If System.IO.File.GetLastWriteTime(szFile) < dtBefore Then cUtilities.DeleteFile(szFile)
        Next
    End Sub

    ''' <summary>
    ''' Sends one UDP datagram per call, starting with the same "&lt;14&gt;" priority prefix
    ''' whatever the entry's severity.
    ''' </summary>
    Private Shared Sub SendToIP(ByVal szText As String)
        Try
            Dim arrParts() As String = LogToIP.Split(":"c)
            Dim iPort As Integer = If(arrParts.Length > 1, cUtilities.StringToInt(arrParts(1)), 514)
            ' A new client is made and disposed for each entry, and any failure, such as a host
            ' that cannot be resolved, is swallowed so logging never throws.
            Using objClient As New System.Net.Sockets.UdpClient
                Dim arrBytes() As Byte = System.Text.Encoding.UTF8.GetBytes("<14>" + szText)
                ' Passing the host name rather than a resolved address means it is looked up again
                ' on every entry.
                objClient.Send(arrBytes, arrBytes.Length, arrParts(0), iPort)
            End Using
        Catch ex As Exception

        End Try
    End Sub

End Class
