' Holds the application's shared state and its start-up routine. main makes up to five attempts to
' create a single-instance tracker. If every attempt fails it runs frmBase with no instance check.
' Otherwise the first instance runs the tracker's form, and any later instance sends a message to
' it and returns. Process-wide option values live in the gblOptions structure, and cCommsCheck
' records whether a link is up and when it went down.
Imports Microsoft.VisualBasic
Imports System.ServiceProcess
Imports System.ServiceProcess.ServiceController
Imports EposDatabase

Public Module modGlobal

    ''' <summary>
    ''' Factory given to the tracker. Each call builds a new frmBase, separate from the default
    ''' frmBase instance that main runs when no tracker could be made.
    ''' </summary>
    Private Function GetSingleInstanceEnforcer() As SingleInstancing.SingleInstancing.ISingleInstanceEnforcer 'Returns an ISingleInstanceEnforcer
        Return New frmBase
    End Function

    ''' <summary>
    ''' Tracks whether a link is up and when it last went down. Built with bResetDownTime True, a
    ''' failure clears itself once ten minutes have passed and CommsOK is next read.
    ''' </summary>
    Public Class cCommsCheck
        Private m_bCommsOK As Boolean
        Private m_dtCommsDownTime As Date
        Private m_bResetDownTime As Boolean

        ''' <summary>
        ''' Minutes since the last change to False. Before any failure the stored time is
        ''' Date.MinValue, so the result is a very large number, not zero.
        ''' </summary>
        Public ReadOnly Property DownTimeMins() As Double
            Get
                Dim dbUp As Double = 0
                Dim dtSpan As TimeSpan
                Try
                    dtSpan = Date.Now - m_dtCommsDownTime
                    dbUp = dtSpan.TotalMinutes
                Catch ex As Exception
                    dbUp = 0
                End Try
                Return dbUp
            End Get
        End Property
        Public Property CommsOK() As Boolean
            Get
                ' Example: with reset enabled, set False, then read eleven minutes later: the
                ' getter turns the flag back to True and returns True, leaving the down time
                ' unchanged.
                If (m_bResetDownTime = True) AndAlso m_bCommsOK = False AndAlso (Date.Now > m_dtCommsDownTime.AddMinutes(10)) Then m_bCommsOK = True
                Return m_bCommsOK
            End Get
            Set(ByVal value As Boolean)
                ' Only a change from True to False records the time, so repeated False assignments
                ' keep the first down time and DownTimeMins keeps growing.
                If m_bCommsOK <> value Then
                    m_bCommsOK = value
                    If m_bCommsOK = False Then m_dtCommsDownTime = Date.Now
                End If
            End Set
        End Property

        Public Sub New(ByVal bResetDownTime As Boolean)
            m_bResetDownTime = bResetDownTime
            m_bCommsOK = True
        End Sub
    End Class

    ''' <summary>
    ''' A Structure, so assigning gblOptions or copying it into a local makes a copy; changes made
    ''' to the copy are not seen through gblOptions.
    ''' </summary>
    Public Structure OPTIONS_STRUCT

        Public objCurrentTransaction As cTransaction
        Public objCurrentClerk As cClerkRec
        Public cThisECR As cECRRec

        Public bbWireLessPresent As Boolean
        Public objClerkSecurity As cClerkSecurityRec
        Public bHaveConnectedToMaster As Boolean
        Public szAppPath As String
        ''' <summary>
        ''' Defaults to eNotChecked, the enum's 0 member, until code assigns it.
        ''' </summary>
        Public eTLS12Status As eTLSStatus

        Public bWindowMode As Boolean
        Public bSystemInLocalMode As Boolean
        Public objLicenceInfo As cLicenceInfo
        Public szLatestFrameWork As String
        Public szOSVersion As String

        'Database Types
        Public arrDataBaseTypes As System.Collections.ArrayList
        Public szImageFolders As String
        Public szVersionString As String
        Public objRearDisplay As cRearDisplay
        Public objSalesBroadcast As cSalesBroadcast
        Public objCCTVDevice As cCCTVDevice
        Public objScaleDevice As cExternalDevicesRec
        ''' <summary>
        ''' Both cCommsCheck members are Nothing in a fresh structure until code assigns them.
        ''' </summary>
        Public objLoyaltyCommsStatus As cCommsCheck
        Public objInternetCommsStatus As cCommsCheck

        Public eLookAndFeel As enumLookAndFeel
        Public bShowAllBookings As Boolean
        Public ScreenRect As Drawing.Rectangle
        Public eDeviceMode As enumDeviceMode
        Public ScaleDLLChecksum As String
        Public InstanceGUID As String
        Public bNetworkFailure As Boolean
        Public bLowSpecMachine As Boolean
        Public szPosUpdatesDomain As String
        Public iSalesFilesToSendCount As Integer
        Public iLiveStoreFilesToSendCount As Integer
        Public iReportFilesToSendCount As Integer
        Public iJournalFilesToSendCount As Integer
        Public iTransactionFilesToSendCount As Integer
        Public iLoyaltyFilesToSendCount As Integer
        Public iCashLessFilesToSendCount As Integer
        Public iSendStockEnabledDisabledSendCount As Integer
        Public iWebOrderStatusToSendCount As Integer
        Public iPlayLinkFilesToSendCount As Integer
        Public iHandHeldFilesToSendCount As Integer
        Public iSendReceiptToMasterCount As Integer
        Public iClerkMessagesToSendCount As Integer
        Public iRoomSalesFilesCount As Integer
        Public bRDPSession As Boolean
        Public iActiveRDPSessions As Integer
        Public szMotherboardManufacturer As String
        Public szMotherboardSerialNo As String
        Public bDotNet4Compatable As Boolean
        Public szMotherboardProductID As String
        Public szBiosSerial As String
        Public szBiosManufacturer As String
        Public szBiosVersion As String
        Public lFailedTrackCommsCount As Long
        Public bBeta As Boolean
        Public bUseNewFileImportService As Boolean
        Public szAPIDomain As String
        Public bCheckNewAPIs As Boolean

    End Structure
    Public Enum eTLSStatus
        eNotChecked = 0
        eValid = 1
        eInvalid = 2
    End Enum

    Public gblOptions As OPTIONS_STRUCT

    Public Enum enumLookAndFeel

        eStandard
        eVisaDialog
        eWindows10

    End Enum
    Public Enum enumDeviceMode

        eNormal
        eSmallDevice
        ePortrait ' 1024 x 768

    End Enum
    Public CommandLineArgs() As String = Nothing
    <STAThread()>
    Public Sub main()

        Dim sf As SingleInstancing.SingleInstancing.SingleInstanceTracker = Nothing

        If cSendMessage.WindowOpenCount > 1 Then Exit Sub

        ' Up to five tries with a 400 ms pause after each failure, so at most about two seconds of
        ' waiting before the fallback below.
        For i As Integer = 1 To 5
            Try
                sf = New SingleInstancing.SingleInstancing.SingleInstanceTracker(My.Application.Info.AssemblyName, AddressOf GetSingleInstanceEnforcer)
            Catch ex As Exception
                sf = Nothing
            End Try

            If Not (sf Is Nothing) Then
                Exit For
            Else
                Threading.Thread.Sleep(400)
            End If
        Next

        ' With no tracker the form runs anyway, without the single-instance check, after setting
        ' the unhandled exception handler not to end the process.
        If sf Is Nothing Then
            UnhandledExceptionManager.KillAppOnException = False
            UnhandledExceptionManager.AddHandler(False)
            Application.Run(frmBase)
        End If

        If Not (sf Is Nothing) Then
            Dim bDispose As Boolean = False
            Try
                If sf.IsFirstInstance Then
                    UnhandledExceptionManager.KillAppOnException = False
                    UnhandledExceptionManager.AddHandler(False)
                    Application.Run(CType(sf.Enforcer, frmBase))
                Else ' send information to first instance
                    ' A later instance only sends this text, then goes on to dispose the tracker
                    ' and returns from main.
                    sf.SendMessageToFirstInstance("Hello first instance! this is the new instance!" & Microsoft.VisualBasic.vbLf & "I will now terminate if you don't mind...")
                End If
            Catch ex As SingleInstancing.SingleInstancing.SingleInstancingException
            Finally
                ' Finally marks the tracker for disposal after Run returns, after the message is
                ' sent, or after a swallowed SingleInstancingException. Any other exception passes
                ' on after Finally and skips the disposal below.
                bDispose = True
            End Try
            If bDispose Then
                If Not (sf Is Nothing) Then
                    Try
                        sf.Dispose()
                    Catch ex As Exception

                    End Try
                End If
            End If
        End If

    End Sub
End Module
