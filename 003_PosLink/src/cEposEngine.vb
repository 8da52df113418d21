' Holds the engine's state for screen controls, background threads, scheduling dates, bitmaps and
' list-view sort settings, and starts and stops the Acrelec kiosk, generic kiosk and StockNet
' listeners. Each kiosk init reloads that kiosk's interface settings from the application path. It
' starts the listener only when the port is above zero, and otherwise closes it. An init failure
' is shown in a message box and nothing closes the listener afterwards. StockNet start and stop
' share one lock, and the start first moves onto the base form's thread when called from another
' thread.
Imports CustomControl.RoundedListview
Imports adonodedb
Imports CustomControl
Imports EposDatabase
Imports EposDatabase.cConversions
Imports EposDatabase.cInterfaces
Imports EposDatabase.cRegionalVariations
Imports RedLineNet
Imports System.Threading
Imports System.ServiceProcess
Imports System.Xml.XPath
Imports System.Security.Cryptography
Imports PosLink.HoneywellOPOS
Imports System.Net.Mail
Imports System.Data.SqlClient
Imports EposComms.cNetworkComms

Partial Public Class cEposEngine
    Inherits cEngineBase


#Region "Delegates"


#End Region

#Region "Member Variables"

    Private m_objHelpCall As frmHelpCall
    Private m_objHelpAlerts() As cHelpAlert
    Private m_objSpeech As Speech.cSpeech
    Private m_ObjQuickServiceKeyboard As CustomControl.KeyboardControl
    Private m_objFunctionBar As CustomControl.KeyboardControl

    Private m_dtLastCheckBusDate_Thread As Date

    Private m_dtPollWebOrdersDate_Thread As Date
    Private m_dtLastWebOrdersPollTime As Date
    ''' <summary>
    ''' WithEvents means any Handles-clause handlers follow the field: reassigning it detaches them
    ''' from the old socket and attaches them to the new one. The same holds for every WithEvents
    ''' field below, including both servers.
    ''' </summary>
    Private WithEvents m_objWebOrdersSocket As cWebSocket
    Private m_dtLastSendSales1Date_Thread As Date
    Private m_dtLastSendSales2Date_Thread As Date
    Private m_dtLastFailedVouchersDate_Thread As Date
    Private m_dtLastHeartBeatDate_Thread As Date
    Private m_eLastMediaMethod As cMediaRec.eNumMediaTypes
    Private m_iWebOrdersQty As Integer
    Private m_iLastWebOrdersQty As Integer
    Private m_szCompanyDescription As String
    Private m_szLocationDescription As String
    Private m_objSendPassControlInfo As cKVPassControl

    Private m_objBatteryMonitorThread As Thread
    Private m_bBattMonitorThreadRunning As Boolean
    Private m_objPOSErrorsThread As Thread
    Private m_objSyncTimeThread As Thread
    Private m_bSyncTimeThreadRunning As Boolean
    Private m_objWIFIMonitorThread As Thread

    'AppInsight Crash Logging
    Private m_appInsights As IAppInsightsLogger

    'Locks

    Private Shared m_objProcessMediaFinalLock As Object = New Object()
    ''' <summary>
    ''' These lock objects are Shared, so they serialise work across every cEposEngine instance, not
    ''' just within one. The StockNet lock guards both connection objects in InitStockNetConnection
    ''' and CloseStockNetConnection.
    ''' </summary>
    Private Shared m_objSendWebOrderToKPLock As Object = New Object()
    Private Shared m_objWebPollLock As Object = New Object()
    Private Shared m_objStockNetConnectionLock As Object = New Object()

    Private m_bServerConfigRefreshRequired As Boolean


#End Region

#Region "SubClasses"

    Private WithEvents m_objNewMenu As CustomControl.KeyboardControl
    Private WithEvents m_objGetStockLinkUpdates As frmGetStockLinkUpdates
    Private WithEvents m_objSuspendTerminal As frmTerminalSuspended
    Private WithEvents m_objFunctionEngine As cFunctionEngine
    Private m_objProgPanel As Panel
    Private WithEvents m_objFishBowlService As cFishBowlRequests
    Private WithEvents m_objOciusFileMonitor As cPrintFileWatcher
    Private WithEvents m_objLogicGroupLoyalty As cLogicGroupLoyalty
    Private m_objResInterface As cResTableInterface
    Private m_obj5LoyaltyRandomCodes As cRandomCodes
    Private m_objTableRandomCodes As cRandomCodes
#End Region


#Region "Private Property Declarations"

    Private WithEvents m_objTablePlanKey As CustomControl.TablePlanKey
    Private WithEvents m_objReportViewer As CustomControl.ReportView
    Private WithEvents m_objTerminalLock As CustomControl.TerminalLock
    Private WithEvents m_objScreenSaver As CustomControl.ScreenSaver
    Private WithEvents m_objButtonOptionsListControl As CustomControl.ButtonOptionsList
    Private WithEvents m_objILinkServer As cBillManager
    Private WithEvents m_objBillLodege As cBillLodgeProcess
		Private WithEvents m_UDPServer As EposComms.cUDPServer
		Private WithEvents m_TCPServer As EposComms.cSimpleTCPServer
    Private m_objGivexServ As cGivexComms
    Private WithEvents m_ObjJournal As CustomControl.CustomJournal
    Private WithEvents m_objRearForm As CustomControl.frmRearScreen
    Private WithEvents m_objTablePlan As CustomControl.TablePlan
    Private WithEvents m_objPrinterErrors As cPrinterErrors
    Private WithEvents m_objStatusBarTop As CustomControl.StatusBarControl
    Private WithEvents m_objStatusBarBottom As CustomControl.StatusBarControl

    Private WithEvents m_objRunProgram As cRunProgram

    Private m_rstMainKeyboardHead As cKeyboardHead
    Private m_rstTimeRestrictions As cTimeRestrictions
    Private m_rstLocationRestrict As cLocationsRestrict
    Private m_rstPromptGroupHead As cPrompGroupsHead
    Private m_rstMediaPromptGroupHead As cMediaPrompGroupsHead
#End Region

#Region "Public Property Declarations"

    Private m_frmChangeDlg As frmMsgBox

#End Region

    Public Event ReadBackGroundImages As ReadBackGroundImagesEventHandler
    Public Event InitEftDevices As InitEftDevicesEventHandler
    Public Event OnMainMenuSelection As OnMainMenuSelectionEventHandler
    Public Event TerminalConfigChanged As TerminalConfigChangedEventHandler
    Public Event OnkioskModeSaleComplete As OnkioskModeSaleCompleteEventHandler
    Public Event OnExitApp As OnExitAppEventHandler

		' TD-54290
    Private m_eCurrentFunctionBarType As cFunctionBarDet.eFunctionBarTypes

    ''' <summary>
    ''' A Dim at class level gives a Private field, the same access as the fields around it.
    ''' </summary>
    Dim m_bRestoringProgram As Boolean
    Private m_bReInitKeybaord As Boolean
    Private m_bReInitTablePan As Boolean
    Private m_bReInitfunctionBar As Boolean


    Private m_objWebOrderService As cWebOrdersAPI
    Private m_objLiveStoreService As cLiveStore

    Private WithEvents m_objCurrentProgForm As frmProgramBase
    Private WithEvents m_objCurrentSplitBillForm As Form

    Private m_objPostSalesThread1 As Thread
    Private m_objLiveStoreSendThread As Thread
    Private m_objPostSalesThread2 As Thread
    Private m_objSendFailedVouchersThread As Thread
    Private m_objSendFailedHttpRequestsThread As Thread
    Private m_FailedTracksThread As Thread
    Private m_UDPMessages As Thread
    Private m_CheckUpdatesThread As Thread
    Private m_FailedPLUStockThread As Thread
    Private m_objCurrencyUpdatesThread As Thread
    Private m_objStartPollWebOrdersThread As Thread
    Private m_objKioskOrdersKPSendThread As Thread
    Private m_objStartPollZapperThread As Thread
    Private m_objStartPollCheckinsThread As Thread

#Region "Invoke Delegates"


    'Shows a menu pad button using an invoke
    'Shows a new menu pad button using an invoke

#End Region

    Private m_bCommsOn As Boolean
    Private m_bWebOrdersAtTableVisible As Boolean

    Private m_objPepperCheckinsResult As cPepperRequests.cGetPepperTabsResult

    Private m_dtNextHeartbeatDue As Date
    Private m_dtNextAPICheckDue As Date
    Private m_dtNextCurrencyUpdateDue As Date
    Private m_dtNextSyncTimeDue As Date

    Private m_objLastActive As cLastActive

    Private m_objTransferFromTable As CustomControl.TablePlanDetRec

    'These are not used, but they should be
    Private m_arrScripts As ArrayList

#Region "Bitmaps"

    Private m_objClockBMP As Bitmap
    Private m_objRemoteSupportBMP As Bitmap
    Private m_objImgInComms As Bitmap
    Private m_objImgNoComms As Bitmap
    Private m_objImgCommsFail As Bitmap
    Private m_objBattery0 As Bitmap
    Private m_objBattery1 As Bitmap
    Private m_objBattery2 As Bitmap
    Private m_objBattery3 As Bitmap
    Private m_objBattery4 As Bitmap
    Private m_objBattery5 As Bitmap

    Private m_objImgInDataComms As Bitmap
    Private m_objImgOffDataComms As Bitmap

    Private m_objSalesBMP As Bitmap
    Private m_objShutDownBMP As Bitmap
    Private m_objReportsBMP As Bitmap
    Private m_objPOSBMP As Bitmap

    Private m_objExitAppBMP As Bitmap

    Private m_objcalblank48x48BMP As Bitmap
    Private m_objTimedKeyboardBMP As Bitmap

    Private m_objLEDGreen As Bitmap
    Private m_objLEDRed As Bitmap

#End Region

    Private m_eDeviceMode As enumDeviceMode
    Private m_ePlatForm As cECRRec.eNumPlatform
    Private m_eDeviceType As cECRRec.eNumDeviceType
    Private m_bReceiptOn As Boolean

#Region "ListView enums and properties"

    'list view sorting properties  - used by the sort routine
    Private m_Prog_ListSortCol As Integer
    Private m_Prog_ListSortOrder As CustomControl.RoundedListview.RoundedListViewItem.eSortOrder
    Private m_Prog_ListSelectedIndex As Long
    Private m_Prog_ListTopIndex As Long

    ''' <summary>
    ''' This is a separate set of the same four sort and position values as the list set above, so
    ''' storing the offset list's state never overwrites the main list's.
    ''' </summary>
    Private m_Prog_OffsetSortCol As Integer
    Private m_Prog_OffsetSortOrder As CustomControl.RoundedListview.RoundedListViewItem.eSortOrder
    Private m_Prog_OffsetSelectedIndex As Long
    Private m_Prog_OffsetTopIndex As Long

    Private m_Prog_FilterVal As Object

#End Region

    Private m_objButtonOptionScreen As cButtonOptionsScreen
    Private m_iLastWastageReasonCheck As Date

    Public Sub InitAcrelecKiosk()
        ' Nothing happens when no Acrelec kiosk object exists, so callers can run this at start-up
        ' whether or not one was created.
        If m_objAcrelecKiosk IsNot Nothing Then
            ' The interface settings are read again on every call, so a changed port, price level
            ' or seating area takes effect on the next init.
            Dim objInterface As cAcrelecKioskInterface = CType((New cInterfaces).GetInterFace(cInterfaces.eInterfaceType.eAcrelecKiosk, gblOptions.szAppPath), cAcrelecKioskInterface)
            ' A port of zero or below switches the kiosk off. For example, PortNo 0 leads to
            ' Close, while PortNo 8080 leads to Init on that port.
            If objInterface.PortNo > 0 Then
                ' Eat-in and take-out each pass their own price level and seating area, along with
                ' the export folder and media number. The engine hands itself over as the last
                ' argument.
                Dim objResult As cAcrelecKiosk.cResult = m_objAcrelecKiosk.Init(objInterface.PortNo, gblOptions.szAppPath, CurrencySymbol, gblOptions.cThisECR, BaseCurrency, objInterface.EatInPriceLevel, objInterface.TakeOutPriceLevel, objInterface.ExportFoler, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, objInterface.SSLFriendlyName, objInterface.MediaNo, objInterface.EatInSeatingArea, objInterface.TakeOutInSeatingArea, Me)
                ' The message text comes from the result object. Exit Sub is the last step either
                ' way, so no further setup depends on success here.
                If objResult.m_bError Then
                    SafeShowMsgBox("Acrelec Error", objResult.m_szError, 30, "OK", String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    Exit Sub
                End If
            Else
                ' Closing here means that clearing the port and re-running init stops a listener
                ' an earlier call had started.
                m_objAcrelecKiosk.Close()
            End If
        End If
    End Sub

    Public Sub CloseAcrelecKiosk()
        ' The Nothing check lets shutdown code call this whether or not an Acrelec kiosk object
        ' was created.
        If m_objAcrelecKiosk IsNot Nothing Then
            m_objAcrelecKiosk.Close()
        End If
    End Sub


    ''' <summary>
    ''' Starts the generic kiosk's web listener on the port its interface names; with no port the
    ''' listener is closed.
    ''' </summary>
    Public Sub InitGenericKiosk()
        ' The early exit keeps both the interface read and the Close call away from a kiosk object
        ' that was never created.
        If m_objGenericKiosk Is Nothing Then Exit Sub

        Dim objInterface As cGenericKioskInterface = CType((New cInterfaces).GetInterFace(cInterfaces.eInterfaceType.GenericKioskInterface, gblOptions.szAppPath), cGenericKioskInterface)
        ' Here a missing interface record is treated like a zero port, so the listener is closed
        ' rather than started.
        If objInterface IsNot Nothing AndAlso objInterface.PortNo > 0 Then
            ' The generic kiosk takes only the port, application path, currency, terminal record,
            ' web service credentials, SSL name and the engine. It takes no price levels, seating
            ' areas, export folder or media number.
            Dim objResult As cGenericKiosk.cResult = m_objGenericKiosk.Init(objInterface.PortNo, gblOptions.szAppPath, CurrencySymbol, gblOptions.cThisECR, BaseCurrency, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, objInterface.SSLFriendlyName, Me)
            If objResult.m_bError Then
                ' A failure is only reported. The listener is not closed, so the kiosk stays in
                ' whatever state the failed Init left it.
                SafeShowMsgBox("Kiosk Error", objResult.m_szError, 30, "OK", String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
            End If
        Else
            m_objGenericKiosk.Close()
        End If
    End Sub

    ''' <summary>
    ''' Closes the generic kiosk's web listener, if there is one.
    ''' </summary>
    Public Sub CloseGenericKiosk()
        If m_objGenericKiosk IsNot Nothing Then
            m_objGenericKiosk.Close()
        End If
    End Sub

    ''' <summary>
    ''' (Re)starts both StockNet listening connections, on the form's thread (the delegate for it is
    ''' declared with the others) and under the shared connection lock. Each connection knows its
    ''' own version; the interface it answers for is read when a job comes in.
    ''' </summary>
    Public Sub InitStockNetConnection()
        ' When m_ObjBaseForm is Nothing the AndAlso short-circuits and the restart runs on the
        ' caller's thread. Invoke blocks the caller until the form's thread has finished the
        ' re-entrant call, so on return the connections are already restarted.
        If m_ObjBaseForm IsNot Nothing AndAlso m_ObjBaseForm.InvokeRequired Then
            m_ObjBaseForm.Invoke(New DelegateInitStockNetConnection(AddressOf InitStockNetConnection))
            Exit Sub
        End If
        SyncLock m_objStockNetConnectionLock
            ' Both connections are closed before either is re-initialised, so every call starts
            ' from stopped connections and a repeated call acts as a restart.
            m_objStockNetConnectionV1.Close()
            m_objStockNetConnectionV2.Close()
            m_objStockNetConnectionV1.Init(gblOptions.szAppPath, gblOptions.cThisECR)
            m_objStockNetConnectionV2.Init(gblOptions.szAppPath, gblOptions.cThisECR)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Stops both StockNet listening connections, under the shared connection lock.
    ''' </summary>
    Public Sub CloseStockNetConnection()
        ' Taking the same lock as InitStockNetConnection means a stop cannot interleave with a
        ' restart running on the form's thread. Once the lock is free, both connections are either
        ' fully closed or fully re-initialised.
        SyncLock m_objStockNetConnectionLock
            m_objStockNetConnectionV1.Close()
            m_objStockNetConnectionV2.Close()
        End SyncLock
    End Sub
End Class
