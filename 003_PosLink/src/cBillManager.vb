' Runs pay-at-table bill handling for one till by picking one payment back end from the bill
' system set on the ECR record, then creating, initialising and starting it and tracking whether
' it is listening. Init copies ECR flags, media numbers, printer and currency into fields and
' re-initialises any back end that already exists. StartServer first stops every back end,
' registers hospitality EFT devices and purges old EFT transaction rows, then starts only the
' configured back end. StopServer closes and drops every back end and clears EFT track locks.
' GetReceiptStatus decides whether a receipt prints and on which printer, and events from the
' Verifone PSDK back end are raised again with this object as sender.
Imports EposComms.cTCPServer2
Imports EposComms.cTCPServer2.IRCJobTypes
Imports EposComms.cThreadedSockets

Public Class cBillManager

    ''' <summary>
    ''' Taken from the ECR record's BillManagerPortNo in Init and passed to the WorldPay, Ingenico,
    ''' Verifone Engage and iLink back ends; PortNO exposes it.
    ''' </summary>
    Private m_iPort As Integer
    ''' <summary>
    ''' Stays Nothing until Init runs; RemoteIPAddress returns an empty string in that case.
    ''' </summary>
    Private m_szIP As String
    Private m_szAppPath As String = String.Empty
    ''' <summary>
    ''' Becomes True only when the started back end reports no error; StopServer resets it, so it is
    ''' False whenever no back end is running.
    ''' </summary>
    Private m_bServerRunning As Boolean = False
    ''' <summary>
    ''' StartServer calls StopServer, which sets all seven back-end fields to Nothing, and then
    ''' creates at most one, so after a start no more than one of them is set.
    ''' </summary>
    Private WithEvents m_objWorldPay As cWorldPayHosp
    Private WithEvents m_objSagePay As cSagePayHosp
    Private WithEvents m_objVerifoneEngage As cVerifoneEngageHosp
    Private WithEvents m_objPaymentSenseCloud As cPaymentSenseCloud
    Private WithEvents m_objIngenico As cIngenicoHosp
    Private WithEvents m_objiLinkServer As ciLinkServer
    ''' <summary>
    ''' Set by StartServer before anything starts, and passed only to the iLink back end.
    ''' </summary>
    Private m_bWantStatusEvents As Boolean
    Private m_objThisEcr As EposDatabase.cECRRec
    Private m_bShowClerks As Boolean = False
    Private m_bShowTables As Boolean = False
    Private m_bShowTabs As Boolean = False
    Private m_bOnlyShowTracksWithBillPrinted As Boolean = False
    ''' <summary>
    ''' Media numbers come from the ECR record and are handed to most back ends as the cash and EFT
    ''' media used when a bill is settled.
    ''' </summary>
    Private m_iEFTMediaNo As Integer = 0
    Private m_iCashMediaNo As Integer = 0
    Private m_bRecieptOn As Boolean = False
    Private m_eBillManagerClerkType As EposDatabase.cECRRec.eBillMgrClerkType
    Private m_bInternetOK As Boolean
    ''' <summary>
    ''' The ECR's BillManagerPrinterNo, or its ReceiptPrinter when that is 0; GetReceiptStatus gives
    ''' -1 and -2 a special meaning.
    ''' </summary>
    Private m_iBillManagerPrinterNo As Integer
    Private m_bBillManagerReceiptOnPED As Boolean
    ''' <summary>
    ''' This field and m_bSendLogo both hold the same Init argument; Ingenico gets m_bSendLogo and
    ''' iLink gets this one.
    ''' </summary>
    Private m_bBillManagerSendLogo As Boolean
    Private m_bSendLogo As Boolean
    Private m_bReceiptAlwaysOn As Boolean
    Private m_eBillManagerType As EposDatabase.cECRRec.eEFTBillSystem
    Private m_objEngine As cEposEngine = Nothing
    ''' <summary>
    ''' Init sets it to "GBP" when the caller passes an empty string.
    ''' </summary>
    Private m_szBaseCurrency As String = String.Empty
    ''' <summary>
    ''' Raised again from the Verifone PSDK back end's own event, with this object as sender.
    ''' </summary>
    Public Event OnTransactionResult(ByVal sender As Object, ByVal e As PatTransactionResult)
    ''' <summary>
    ''' Passed ByRef, so a handler that replaces the args object hands the new one back to the back
    ''' end that raised it.
    ''' </summary>
    Public Event OnPrepareSubtotal(ByVal sender As Object, ByRef e As PatSubTotalArgs)
    Private WithEvents m_objVerifonePsdk As cVerifonePsdkBillMgr

    Public Class cDecodeTableIDResult
        Public m_eTrackType As EposDatabase.cTransaction.eTrackType
        Public m_lOffset As Long
        Public m_iTransPos As Integer
    End Class

    ''' <summary>
    ''' Returned by StartServer; m_bError stays False when no back end was started, for example a
    ''' non-master till with a master-only bill system.
    ''' </summary>
    Public Class cStartServerResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class
    

    ''' <summary>
    ''' Output of GetReceiptStatus: whether to print a receipt and the printer number to print it
    ''' on.
    ''' </summary>
    Public Class BillManagerReceiptOption

        Public ReceiptOn As Boolean
        Public ReceiptNo As Integer

    End Class

    ''' <summary>
    ''' The setter returns early when the value is unchanged; only the PaymentSense cloud back end
    ''' is told of the change, while the others keep the value they got at Init or StartServer.
    ''' </summary>
    Public Property RecieptOn() As Boolean
        Get
            RecieptOn = m_bRecieptOn
        End Get
        Set(ByVal value As Boolean)
            If value = m_bRecieptOn Then Exit Property
            m_bRecieptOn = value
            If m_objPaymentSenseCloud IsNot Nothing Then
                m_objPaymentSenseCloud.RecieptOn = m_bRecieptOn
            End If
        End Set
    End Property 'RecieptOn

    ''' <summary>
    ''' Passes the call to the WorldPay back end and returns its result; returns an empty string
    ''' when WorldPay is not the active back end.
    ''' </summary>
    Public Function ProcessingTrack(ByVal szGUID As String, ByVal bProcessing As Boolean) As String
        Dim szGOTId As String

        If m_objWorldPay IsNot Nothing Then
            szGOTId = m_objWorldPay.ProcessingTrack(szGUID, bProcessing)
        Else
            szGOTId = String.Empty
        End If
        Return szGOTId
    End Function 'ProcessingTrack

    ''' <summary>
    ''' Passes the track update to the SagePay and WorldPay back ends when they exist; the others
    ''' get no track notifications here.
    ''' </summary>
    Public Sub TrackChanged(ByVal objArgs As EposComms.cTCPServer2.TrackUpdatedEventArgs)

        If Me.m_objSagePay IsNot Nothing Then m_objSagePay.TrackChanged(objArgs)

        If Me.m_objWorldPay IsNot Nothing Then m_objWorldPay.TrackChanged(objArgs)

        Select Case objArgs.JobCode
            Case H_GET_STATUS, H_GET_ESN_RESP, S_GET_STATUS
                Exit Select
            Case RE_NEW_CARD
        End Select
    End Sub

    ''' <summary>
    ''' Must run before StartServer, which reads the fields set here. Back ends are only created by
    ''' StartServer, so a first Init initialises none of them; a later call re-initialises whichever
    ''' back end is running with the new settings.
    ''' </summary>
    Public Sub Init(ByVal objEngine As cEposEngine, ByVal objThisEcr As EposDatabase.cECRRec, ByVal szAppPath As String, ByVal szBaseCurrency As String, ByVal bReceiptOn As Boolean, ByVal szLocation As String, ByVal bBillManagerSendLogo As Boolean)

        Me.m_objThisEcr = objThisEcr
        m_objEngine = objEngine
        m_bSendLogo = bBillManagerSendLogo
        m_szAppPath = szAppPath

        ' Chooses which Case in StartServer creates and starts a back end.
        m_eBillManagerType = m_objThisEcr.BillManagerEFTSystem

        m_bShowClerks = m_objThisEcr.GetFlag2(EposDatabase.cECRRec.eFlags2.FLAG2_BILLMANAGER_SHOW_CLERKS_IN_ROUNDS)

        m_bShowTables = m_objThisEcr.GetFlag2(EposDatabase.cECRRec.eFlags2.FLAG2_BILLMANAGER_SHOW_TABLES_IN_ROUNDS)

        m_bShowTabs = m_objThisEcr.GetFlag2(EposDatabase.cECRRec.eFlags2.FLAG2_BILLMANAGER_SHOW_TABNUMS_IN_ROUNDS)

        m_bOnlyShowTracksWithBillPrinted = m_objThisEcr.GetFlag2(EposDatabase.cECRRec.eFlags2.FLAG2_ONLY_SHOW_TRACKS_IN_ROUNDS_WITH_BILL_PRINTED)

        m_iCashMediaNo = m_objThisEcr.BillManagerCashMediaNo
        m_iEFTMediaNo = m_objThisEcr.BillManagerEFTMediaNo
        m_bReceiptAlwaysOn = m_objThisEcr.GetFlag2(EposDatabase.cECRRec.eFlags2.FLAG2_BILLMANAGER_RECEIPT_ALWAYS_ON)
        m_eBillManagerClerkType = m_objThisEcr.BillManagerClerkType
        m_bBillManagerReceiptOnPED = m_objThisEcr.GetFlag3(EposDatabase.cECRRec.eFlags3.FLAG3_BILLMANAGER_RECEIPT_ON_PED)
        m_bBillManagerSendLogo = bBillManagerSendLogo

        m_szBaseCurrency = szBaseCurrency
        ' For example, BillManagerPrinterNo 0 with ReceiptPrinter 3 gives printer 3, while
        ' BillManagerPrinterNo -1 is kept as -1.
        If m_objThisEcr.BillManagerPrinterNo <> 0 Then
            m_iBillManagerPrinterNo = m_objThisEcr.BillManagerPrinterNo
        Else
            m_iBillManagerPrinterNo = m_objThisEcr.ReceiptPrinter
        End If
        If m_szBaseCurrency.Length = 0 Then
            m_szBaseCurrency = "GBP"  'Hard coded default
        End If
        ' Stored before the back ends below are re-initialised, because they receive this value.
        m_bRecieptOn = bReceiptOn

        m_szIP = m_objThisEcr.BillManagerIP
        m_iPort = m_objThisEcr.BillManagerPortNo

        ' Each existing back end is re-initialised with its own argument list; SagePay and
        ' Ingenico get the caller's szBaseCurrency, not the defaulted field.
        If m_objWorldPay IsNot Nothing Then
            m_objWorldPay.InIt(m_szAppPath, m_objEngine, Me.RemoteIPAddress, m_iPort, m_objThisEcr)
        End If

        If m_objSagePay IsNot Nothing Then
            m_objSagePay.InIt(m_szAppPath, m_objEngine, m_objThisEcr, szBaseCurrency)
        End If

        If m_objIngenico IsNot Nothing Then
            m_objIngenico.InIt(m_szAppPath, m_objEngine, m_objThisEcr, szBaseCurrency, m_iPort, m_iCashMediaNo, m_iEFTMediaNo, m_bReceiptAlwaysOn, m_bRecieptOn, m_iBillManagerPrinterNo, m_bInternetOK, m_bBillManagerReceiptOnPED, m_bSendLogo)
        End If

        If m_objPaymentSenseCloud IsNot Nothing Then m_objPaymentSenseCloud.Init(m_objEngine, m_szAppPath, m_objThisEcr, m_eBillManagerClerkType, m_iBillManagerPrinterNo, m_bOnlyShowTracksWithBillPrinted, m_bReceiptAlwaysOn, m_bShowClerks, m_bRecieptOn, m_bShowTables, m_bShowTabs, m_iCashMediaNo, m_iEFTMediaNo)

        If m_objVerifoneEngage IsNot Nothing Then
            m_objVerifoneEngage.InIt(m_szAppPath, m_objEngine, m_objThisEcr, m_szBaseCurrency, m_iPort, m_iCashMediaNo, m_iEFTMediaNo, m_bReceiptAlwaysOn, m_bRecieptOn, m_iBillManagerPrinterNo)
        End If
        If (m_objiLinkServer Is Nothing) = False Then
            m_objiLinkServer.InIt(m_szAppPath, m_objEngine, m_objThisEcr, Me.m_iPort, m_iCashMediaNo, m_iEFTMediaNo, m_bReceiptAlwaysOn, m_bRecieptOn, m_iBillManagerPrinterNo, m_bWantStatusEvents, m_bBillManagerSendLogo)
        End If
        If (m_objVerifonePsdk Is Nothing) = False Then
            m_objVerifonePsdk.InIt(m_szAppPath, m_objThisEcr, m_szBaseCurrency, m_iCashMediaNo, m_iEFTMediaNo, m_bReceiptAlwaysOn, m_bRecieptOn, m_iBillManagerPrinterNo)
        End If
    End Sub

    Public ReadOnly Property ServerListening() As Boolean
        Get
            ServerListening = m_bServerRunning
        End Get
    End Property

    Private Property RemoteIPAddress() As String
        Get
            If m_szIP Is Nothing Then
                RemoteIPAddress = String.Empty
            Else
                RemoteIPAddress = m_szIP
            End If
        End Get
        Set(ByVal value As String)
            m_szIP = value
        End Set
    End Property

    Public ReadOnly Property PortNO() As Integer
        Get
            Return Me.m_iPort
        End Get
    End Property

    ''' <summary>
    ''' Reads every EFTDevices row, keeps those on the PaySense hospitality system with the
    ''' Hospitality terminal type, loads the chip-and-pin app once, then registers each kept device
    ''' for pay-at-table against this till's IP address with a zero-based index.
    ''' </summary>
    Public Sub InitEFTDevices()
        Dim objEFTDevice As EposDatabase.cEFTDeviceRec
        Dim objList As New ArrayList
        Dim objEftDevices As EposDatabase.cEFTDevices
        objEftDevices = New EposDatabase.cEFTDevices

        If objEftDevices.Open("Select * From EFTDevices") Then
            Do Until objEftDevices.EOF
                objEFTDevice = New EposDatabase.cEFTDeviceRec
                objEFTDevice.InitFromDatabase(objEftDevices)
                If objEFTDevice.m_eEftSystem = EposDatabase.cEFTDevices.eEFTSystem.EFT_PAYSENSE_HOSPITALITY Then
                    If objEFTDevice.PaySenseTerminalType = EposDatabase.cEFTDevices.ePaySenseTerminalType.Hospitality Then
                        objList.Add(objEFTDevice)
                    End If
                End If
                objEftDevices.MoveNext()
            Loop
        End If
        ' Close runs even when Open failed.
        objEftDevices.Close()

        Dim objApp As cChipAndPin.cLoadAppResult = Nothing
        If objList.Count > 0 Then
            Dim iLoop As Integer = 0
            For Each objEFTDevice In objList
                ' The app is loaded only for the first device; objApp is then set, so a failed
                ' load is not retried and no device is registered.
                If objApp Is Nothing Then
                    objApp = cChipAndPin.LoadApp(Nothing, objEFTDevice, 10000, m_szAppPath)
                End If
                If objApp.m_bLoaded = True Then
                    Call cChipAndPin.RegisterDeviceForPayAtTable(objEFTDevice, Me.m_objThisEcr.IPAddress, iLoop)
                End If
                ' The index counts every device in the list, so it matches the device's position.
                iLoop += 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes each of the three EFT transaction tables to a timestamped file under LogFiles,
    ''' collects header IDs that are deleted, complete, or sent on or before four days before
    ''' dtBusDate, and deletes each one's detail, header and completion rows.
    ''' </summary>
    Public Sub EndOfDay(ByVal dtBusDate As Date)

        Dim objHead As EposDatabase.cEFTTransactionsHead = New EposDatabase.cEFTTransactionsHead
        Dim objDet As EposDatabase.cEFTTransactionsDet = New EposDatabase.cEFTTransactionsDet
        Dim objComplete As EposDatabase.cEFTTransactionsComplete = New EposDatabase.cEFTTransactionsComplete
        Dim objIDs As ArrayList = New ArrayList
        Dim szEnder As String

        ' Builds year, month, day, hour, minute and second, each padded to two digits except the
        ' year, so the file names sort by time.
        szEnder = CStr(Now.Year) & Now.Month.ToString.PadLeft(2, "0"c) & Now.Day.ToString.PadLeft(2, "0"c) & Now.Hour.ToString.PadLeft(2, "0"c) & Now.Minute.ToString.PadLeft(2, "0"c) & Now.Second.ToString.PadLeft(2, "0"c)
        ' m_szAppPath is joined without a separator, so it has to end with one for the files to
        ' land in LogFiles.
        Dim szLogRoot As String = Me.m_szAppPath & "LogFiles\" & szEnder & "-"

        ' Runs for all three tables before any row is deleted, each file named by the timestamp
        ' prefix and the table name.
        objHead.ExportAndRedump(Nothing, True, szLogRoot & objHead.TableName & ".log")
        objDet.ExportAndRedump(Nothing, True, szLogRoot & objDet.TableName & ".log")
        objComplete.ExportAndRedump(Nothing, True, szLogRoot & objComplete.TableName & ".log")

        If objHead.Open("Select * FROM EFTTransactionsHead WHERE (Deleted = 1) OR (Complete = 1)") = True Then
            Do While objHead.EOF = False
                objIDs.Add(objHead.LongValue("ID"))
                EposDatabase.cLog.Log(Me.m_szAppPath, EposDatabase.cLog.eLogType.POS_INFO, "Deleting EFTREF: " & objHead.StringValue("EFTReference") & " Record From EFTTransactionsHead")
                objHead.MoveNext()
            Loop
        End If
        objHead.Close()

        Dim dtOld As Date
        ' StartServer passes the ECR business date minus one, so from there the cutoff is five
        ' days before the business date; business day 10 gives dtBusDate day 9 and cutoff day 5.
        dtOld = dtBusDate.AddDays(-4)
        If objHead.Open("Select * FROM EFTTransactionsHead WHERE DateTimeSent <= " & EposDatabase.cRecordset.MakeSqlDate(dtOld, True)) = True Then
            Do While objHead.EOF = False
                ' A row can match both queries, for example complete and old; Contains stops its
                ' ID being added twice.
                If objIDs.Contains(objHead.LongValue("ID")) = False Then
                    objIDs.Add(objHead.LongValue("ID"))    ' there are some things in DB dating back to 2002, which it attempts to delete every day
                    EposDatabase.cLog.Log(Me.m_szAppPath, EposDatabase.cLog.eLogType.POS_INFO, "Deleting EFTREF: " & objHead.StringValue("EFTReference") & " Record From EFTTransactionsHead")
                End If
                objHead.MoveNext()
            Loop
        End If
        objHead.Close()

        If objIDs.Count > 0 Then
            EposDatabase.cLog.Log(Me.m_szAppPath, EposDatabase.cLog.eLogType.POS_INFO, "Deleting " & CStr(objIDs.Count) & " Records From EFTTransactionsHead")
            For Each lID As Long In objIDs
                ' Detail rows are deleted first, and the header and completion rows only when that
                ' Execute returns True, so a failed detail delete leaves the header in place.
                If (objHead.Execute("Delete from EFTTransactionsDet WHERE HeaderID=" & lID)) Then
                    objHead.Execute("Delete from EFTTransactionsHead WHERE ID=" & lID)
                    objHead.Execute("Delete from EFTTransactionsComplete WHERE HeaderID=" & lID)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Order: save the status-events flag, stop every back end (which also clears track locks),
    ''' register hospitality devices, purge EFT rows, then create, initialise and start only the
    ''' configured back end and copy its error into the result.
    ''' </summary>
    Public Function StartServer(ByVal bWantStatusEvents As Boolean) As cStartServerResult
        Dim objResult As cStartServerResult = New cStartServerResult
        Me.m_bWantStatusEvents = bWantStatusEvents
        Me.StopServer()
        Me.InitEFTDevices()

        EndOfDay(Me.m_objThisEcr.BusinessDate.AddDays(-1))

        ' A bill system with no Case here starts nothing, returns no error and leaves
        ' m_bServerRunning False.
        Select Case m_eBillManagerType
            Case EposDatabase.cECRRec.eEFTBillSystem.EFT_PAYSENSE_CLOUD
                ' PaymentSense cloud starts only on the master till; on other tills the result
                ' reports no error and the server is not marked running.
                If Me.m_objThisEcr.IsMaster = True Then
                    If Me.m_objPaymentSenseCloud Is Nothing Then
                        Me.m_objPaymentSenseCloud = New cPaymentSenseCloud
                    End If
                    ' Init is called here because StopServer has just dropped the old instance, so
                    ' this is always a new object needing full setup.
                    Me.m_objPaymentSenseCloud.Init(m_objEngine, Me.m_szAppPath, Me.m_objThisEcr, m_eBillManagerClerkType, m_iBillManagerPrinterNo, Me.m_bOnlyShowTracksWithBillPrinted, m_bReceiptAlwaysOn, Me.m_bShowClerks, m_bRecieptOn, Me.m_bShowTables, Me.m_bShowTabs, m_iCashMediaNo, m_iEFTMediaNo)
                    Dim objStart As cWebSocket.cResult
                    objStart = Me.m_objPaymentSenseCloud.Start()
                    objResult.m_bError = objStart.m_bError
                    objResult.m_szError = objStart.m_szError
                    m_bServerRunning = Not objResult.m_bError
                End If

            Case EposDatabase.cECRRec.eEFTBillSystem.EFT_VERIFONE_ENGAGE
                If Me.m_objVerifoneEngage Is Nothing Then
                    Me.m_objVerifoneEngage = New cVerifoneEngageHosp
                End If
                Me.m_objVerifoneEngage.InIt(m_szAppPath, m_objEngine, Me.m_objThisEcr, m_szBaseCurrency, m_iPort, m_iCashMediaNo, m_iEFTMediaNo, m_bReceiptAlwaysOn, m_bRecieptOn, m_iBillManagerPrinterNo)
                Dim objPort As cVerifoneEngageHosp.cStartServerResult
                objPort = Me.m_objVerifoneEngage.Start()
                objResult.m_bError = objPort.m_bError
                objResult.m_szError = objPort.m_szError
                m_bServerRunning = Not objResult.m_bError

            Case EposDatabase.cECRRec.eEFTBillSystem.EFT_PAYSENSE_SAGEPAY
                ' Like PaymentSense cloud, SagePay starts only on the master till.
                If Me.m_objThisEcr.IsMaster = True Then    'Master For Now
                    If Me.m_objSagePay Is Nothing Then
                        Me.m_objSagePay = New cSagePayHosp
                    End If
                    Me.m_objSagePay.InIt(m_szAppPath, m_objEngine, m_objThisEcr, m_szBaseCurrency)
                    Dim objPort As cSagePayHosp.cStartServerResult
                    objPort = Me.m_objSagePay.Start()
                    objResult.m_bError = objPort.m_bError
                    objResult.m_szError = objPort.m_szError
                    m_bServerRunning = Not objResult.m_bError
                End If

            Case EposDatabase.cECRRec.eEFTBillSystem.EFT_PAYSENSE_INGENICO
                If Me.m_objIngenico Is Nothing Then
                    Me.m_objIngenico = New cIngenicoHosp
                End If
                Me.m_objIngenico.InIt(m_szAppPath, m_objEngine, m_objThisEcr, m_szBaseCurrency, m_iPort,
                                      m_iCashMediaNo, m_iEFTMediaNo, m_bReceiptAlwaysOn, m_bRecieptOn, m_iBillManagerPrinterNo, m_bInternetOK, m_bBillManagerReceiptOnPED, m_bSendLogo)
                Dim objStart As cIngenicoHosp.cStartServerResult
                objStart = Me.m_objIngenico.Start()
                objResult.m_bError = objStart.m_bError
                objResult.m_szError = objStart.m_szError
                m_bServerRunning = Not objResult.m_bError

            Case EposDatabase.cECRRec.eEFTBillSystem.EFT_PAYSENSE_ILINK
                If m_objiLinkServer Is Nothing Then
                    m_objiLinkServer = New ciLinkServer
                End If
                Me.m_objiLinkServer.InIt(m_szAppPath, m_objEngine, Me.m_objThisEcr, Me.m_iPort, m_iCashMediaNo, m_iEFTMediaNo, m_bReceiptAlwaysOn, m_bRecieptOn, m_iBillManagerPrinterNo, m_bWantStatusEvents, m_bBillManagerSendLogo)
                Dim objStart As ciLinkServer.cStartServerResult
                objStart = Me.m_objiLinkServer.StartServer()
                objResult.m_bError = objStart.m_bError
                objResult.m_szError = objStart.m_szError
                m_bServerRunning = Not objResult.m_bError

            Case EposDatabase.cECRRec.eEFTBillSystem.EFT_PAYSENSE_WORLDPAY
                If Me.m_objWorldPay Is Nothing Then
                    Me.m_objWorldPay = New cWorldPayHosp
                End If
                ' WorldPay is the only back end given the remote IP address, which is an empty
                ' string when the ECR record has none.
                Me.m_objWorldPay.InIt(m_szAppPath, m_objEngine, Me.RemoteIPAddress, Me.m_iPort, Me.m_objThisEcr)
                Dim objPort As cWorldPayHosp.cStartServerResult
                objPort = Me.m_objWorldPay.Start()
                objResult.m_bError = objPort.m_bError
                objResult.m_szError = objPort.m_szError
                m_bServerRunning = Not objResult.m_bError

            Case EposDatabase.cECRRec.eEFTBillSystem.EFT_VERIFONE_VX805
                If (Me.m_objVerifonePsdk Is Nothing) = True Then
                    Me.m_objVerifonePsdk = New cVerifonePsdkBillMgr
                End If

                ' 29000 is passed as given; LoadEftConnectV3 has to run before the PSDK back end's
                ' InIt.
                cChipAndPin.LoadEftConnectV3(m_szAppPath, Nothing, 29000)   'Must be before InIt

                Me.m_objVerifonePsdk.InIt(m_szAppPath, m_objThisEcr, m_szBaseCurrency, m_iCashMediaNo, m_iEFTMediaNo, m_bReceiptAlwaysOn, m_bRecieptOn, m_iBillManagerPrinterNo)
                Dim objPort As cVerifonePsdkBillMgr.cStartServerResult
                objPort = Me.m_objVerifonePsdk.Start()
                objResult.m_bError = objPort.m_bError
                objResult.m_szError = objPort.m_szError
                m_bServerRunning = Not objResult.m_bError
        End Select
        Return objResult

    End Function

    ''' <summary>
    ''' Closes or stops each back end that exists, sets its field to Nothing so StartServer builds a
    ''' new one, clears the running flag and releases track locks; it always returns True.
    ''' </summary>
    Public Function StopServer() As Boolean
        m_bServerRunning = False
        If Me.m_objWorldPay IsNot Nothing Then
            Me.m_objWorldPay.Close()
            Me.m_objWorldPay = Nothing
        End If
        If Me.m_objSagePay IsNot Nothing Then
            Me.m_objSagePay.Close()
            Me.m_objSagePay = Nothing
        End If
        If m_objVerifoneEngage IsNot Nothing Then
            m_objVerifoneEngage.Close()
            m_objVerifoneEngage = Nothing
        End If
        If m_objIngenico IsNot Nothing Then
            m_objIngenico.Close()
            m_objIngenico = Nothing
        End If
        If m_objPaymentSenseCloud IsNot Nothing Then
            m_objPaymentSenseCloud.Close()
            m_objPaymentSenseCloud = Nothing
        End If
        If Me.m_objiLinkServer IsNot Nothing Then
            Call m_objiLinkServer.StopServer()
            m_objiLinkServer = Nothing
        End If
        If m_objVerifonePsdk IsNot Nothing Then
            m_objVerifonePsdk.StopServer()
            m_objVerifonePsdk = Nothing
        End If
        m_bServerRunning = False
        ' Runs even when no back end was running, so locks are cleared on every stop.
        Me.ReleaseTrackLocks()
        Return True
    End Function 'StopServer

    ''' <summary>
    ''' Clears the EFT lock on every tracking-master row, whichever ECR set it, not only this
    ''' till's.
    ''' </summary>
    Private Sub ReleaseTrackLocks()
        Dim objTM As New EposDatabase.cTrackingMaster

        objTM.Execute("UPDATE " & objTM.TableName & " SET EFTLockedByEcr=0 Where EFTLockedByEcr <> 0")

    End Sub

    ''' <summary>
    ''' Shared, so it uses only its arguments. ReceiptAlwaysOn forces printing on. Printer -2
    ''' without always-on turns printing off and sets printer 0. Printer -1 means use the receipt
    ''' printer of the transaction's last terminal, read from the IRC table.
    ''' </summary>
    Public Shared Function GetReceiptStatus(ByVal szAppPath As String, ByVal objTrans As EposDatabase.cTransaction, ByVal bReceiptAlwaysOn As Boolean, ByVal bRecieptOn As Boolean, ByVal iBillManagerPrinterNo As Integer) As BillManagerReceiptOption
        Dim objResult As New BillManagerReceiptOption
        If bReceiptAlwaysOn = True Then
            objResult.ReceiptOn = True
        Else
            objResult.ReceiptOn = bRecieptOn
        End If
        objResult.ReceiptNo = iBillManagerPrinterNo
        ' For example: always-on False, receipt on True, printer -2 gives off and 0; with
        ' always-on True the -2 is kept and printing stays on.
        If bReceiptAlwaysOn = False AndAlso objResult.ReceiptNo = -2 Then
            objResult.ReceiptNo = 0
            objResult.ReceiptOn = False
        End If

        ' When the lookup below fails, ReceiptNo stays -1, and the caller gets -1 back.
        If objResult.ReceiptNo = -1 Then
            EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.POS_RCT, "ProcessPaySenseBillResult Using Last Till Receipt")
            Dim iTill As Integer
            iTill = objTrans.LastTerminalUsed
            EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.POS_RCT, "ProcessPaySenseBillResult Last Terminal Was: " & iTill)
            ' A last terminal of 0 or less skips the IRC lookup.
            If iTill > 0 Then
                Dim objIRC As EposDatabase.cIRCFile
                objIRC = New EposDatabase.cIRCFile
                If objIRC.Open("Select * From IRC Where EcrNo=" & iTill) = True Then
                    If objIRC.EOF = False Then
                        ' Only a positive printer number replaces the -1.
                        If objIRC.IntValue("ReceiptPrinter") > 0 Then
                            objResult.ReceiptNo = objIRC.IntValue("ReceiptPrinter")
                            EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.POS_RCT, "All Ok For Print To: " & CStr(iTill) & " Receipt On = " & CStr(objResult.ReceiptOn))
                        Else
                            EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.POS_RCT, "No Receipt Printer For Terminal")
                        End If
                    Else
                        EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.POS_RCT, "Failed To Find POS: " & iTill)
                    End If
                Else
                    EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.POS_RCT, "Failed To Open IRC")
                End If
                objIRC.Close()
            Else
                EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.POS_RCT, "No Last Terminal")
            End If
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' Chooses the clerk by the bill manager clerk type. LAST_CLERK uses the transaction's last
    ''' active clerk. TRACK_OWNER looks up the track's first selling clerk in the clerk cache. Any
    ''' other type, a missing track record or a failed lookup falls back to the last active clerk,
    ''' which may still be Nothing.
    ''' </summary>
    Public Function GetClerkForTrans(ByVal objTrans As EposDatabase.cTransaction, ByVal objTrackRec As EposDatabase.cTrackMasterRec, ByVal eLogID As EposDatabase.cLog.eLogType) As EposDatabase.cClerkRec
        Dim objClerk As EposDatabase.cClerkRec = Nothing
        Dim objClerks As New EposDatabase.cClerk

        Select Case m_eBillManagerClerkType
            Case EposDatabase.cECRRec.eBillMgrClerkType.LAST_CLERK
                EposDatabase.cLog.Log(m_szAppPath, eLogID, "Using Last Clerk")
                objClerk = objTrans.LastActiveClerk

            Case EposDatabase.cECRRec.eBillMgrClerkType.TRACK_OWNER
                If (objTrackRec Is Nothing) = False Then
                    EposDatabase.cLog.Log(m_szAppPath, eLogID, "Using TrackOwner Clerk: " & CStr(objTrackRec.m_lFirstClerkSoldItem))
                    ' A first-clerk number of 0 or less skips the cache lookup and goes straight
                    ' to the fallback.
                    If objTrackRec.m_lFirstClerkSoldItem > 0 Then
                        objClerk = objClerks.FindCache(objTrackRec.m_lFirstClerkSoldItem)
                        If objClerk Is Nothing Then
                            EposDatabase.cLog.Log(m_szAppPath, eLogID, "Clerk Not Found For TrackOwner: " & CStr(objTrackRec.m_lFirstClerkSoldItem))
                        End If
                    End If
                End If
            Case Else
        End Select
        ' With LAST_CLERK this fallback repeats the same call, so a missing last active clerk
        ' gives Nothing.
        If objClerk Is Nothing Then
            EposDatabase.cLog.Log(m_szAppPath, eLogID, "Using Last Active Clerk (defualt)")
            objClerk = objTrans.LastActiveClerk
            EposDatabase.cLog.Log(m_szAppPath, eLogID, "Clerk NULL In GetClerkForTrans")
        Else
            EposDatabase.cLog.Log(m_szAppPath, eLogID, "GetClerkForTrans = " & objClerk.ClerkNumberAndName)
        End If
        Return objClerk
    End Function

    ''' <summary>
    ''' The arguments pass through unchanged; only the sender becomes this bill manager.
    ''' </summary>
    Private Sub m_objVerifonePsdk_OnTransactionResult(ByVal sender As Object, ByVal e As PatTransactionResult) Handles m_objVerifonePsdk.OnTransactionResult
        RaiseEvent OnTransactionResult(Me, e)
    End Sub

    ''' <summary>
    ''' e is passed on ByRef, so a replacement set by a handler reaches the Verifone PSDK back end.
    ''' </summary>
    Private Sub m_objVerifonePsdk_OnPrepareSubtotal(sender As Object, ByRef e As PatSubTotalArgs) Handles m_objVerifonePsdk.OnPrepareSubtotal
        RaiseEvent OnPrepareSubtotal(Me, e)
    End Sub

End Class
