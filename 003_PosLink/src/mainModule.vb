Imports System.Reflection, System.IO

Imports EposDatabase
Imports System.Threading
Imports System.ServiceProcess

Imports System.IO.File
Imports SoapApis.SoapApis

Imports EposDatabase.EposDatabase
Imports SingleInstancing.SingleInstancing

Imports vb = Microsoft.VisualBasic
Imports cc = System.Console
Imports io = System.IO
Imports sc = System.Collections
Imports sec = System.ComponentModel 'A useful namespace for component-related entities.
Imports sdg = System.Drawing
Imports sdi = System.Diagnostics
Imports sl = System.Linq 'Used for database data queries
Imports sq = System.Data.SqlClient
Imports sw = System.Windows.Forms


Public Module mainModule

    ''' <summary>
    ''' Till-wide settings and status, held once in gblOptions for the whole process.
    ''' </summary>
    Public Structure OPTIONS_STRUCT
        Dim bNoPopups As Boolean
        Dim bNoBackup As Boolean
        Dim objCurrentTransaction As EposDatabase.cTransaction 'this is the full transcation of the erst time item to payment
        Dim objCurrentClerk As EposDatabase.cClerkRec 'need to keep it here as the clerk that sells the product is responsible for the transaction
        Dim cThisECR As EposDatabase.cECRRec
        Dim bbWireLessPresent As Boolean
        Dim objClerkSecurity As EposDatabase.cClerkSecurityRec   'THIS IS THE SECURITY RIGHTS OF THE CURRENT CLERK
        Dim bHaveConnectedToMaster As Boolean
        Dim szAppPath As String
        Dim eTLS12Status As eTLSStatus
        Dim bWindowMode As Boolean
        Dim bSystemInLocalMode As Boolean
        Dim objLicenceInfo As EposDatabase.cLicenceInfo
        Dim szLatestFrameWork As String
        Dim szOSVersion As String
        Dim iOSNo As Integer
        Dim arrDataBaseTypes As sc.ArrayList
        Dim szImageFolders As String
        Dim szVersionString As String
        Dim objRearDisplay As EposDatabase.cRearDisplay
        Dim objSalesBroadcast As EposDatabase.cSalesBroadcast
        Dim objCCTVDevice As EposDatabase.cCCTVDevice
        Dim objScaleDevice As EposDatabase.cExternalDevicesRec
        Dim objLoyaltyCommsStatus As cCommsCheck
        Dim objInternetCommsStatus As cCommsCheck
        Dim eLookAndFeel As enumLookAndFeel
        Dim bShowAllBookings As Boolean
        Dim ScreenRect As Rectangle
        Dim eDeviceMode As enumDeviceMode

        Dim ScaleDLLChecksum As String
        Dim InstanceGUID As String
        Dim bNetworkFailure As Boolean
        Dim bLowSpecMachine As Boolean
        Dim szPosUpdatesDomain As String
        Dim iSalesFilesToSendCount As Integer
        Dim iLiveStoreFilesToSendCount As Integer
        Dim iReportFilesToSendCount As Integer
        Dim iJournalFilesToSendCount As Integer
        Dim iTransactionFilesToSendCount As Integer
        Dim iLoyaltyFilesToSendCount As Integer
        Dim iCashLessFilesToSendCount As Integer
        Dim iWebOrderStatusToSendCount As Integer
        Dim iPlayLinkFilesToSendCount As Integer
        Dim iHandHeldFilesToSendCount As Integer
        Dim iSendReceiptToMasterCount As Integer
        Dim iClerkMessagesToSendCount As Integer
        Dim iRoomSalesFilesCount As Integer
        Dim bRDPSession As Boolean
        Dim iActiveRDPSessions As Integer
        Dim szMotherboardManufacturer As String
        Dim szMotherboardSerialNo As String
        Dim bDotNet4Compatable As Boolean
        Dim szMotherboardProductID As String
        Dim szBiosSerial As String
        Dim szBiosManufacturer As String
        Dim szBiosVersion As String
        Dim lFailedTrackCommsCount As Long
        Dim bBeta As Boolean
        Dim bUseNetCoreApi As Boolean
        Dim IsPreProd As Boolean


        Dim objProxyDetails As cProxy.cGetProxyResult

    End Structure

    ''' <summary>
    ''' This is a Structure, so copying gblOptions into a local variable copies every field. Changes
    ''' made to the copy never reach the global, so write through gblOptions itself.
    ''' </summary>
    Public gblOptions As OPTIONS_STRUCT


    Public Enum eTLSStatus
        eNotChecked = 0
        eValid = 1
        eInvalid = 2
    End Enum

    Public Enum enumLookAndFeel
        eStandard = 0         'Normal colours
        eVisaDialog = 1       'Colours for Payment Service/Visa (i.e. Red/Blue/Grey)
        eWindows10 = 2
    End Enum

    ''' <summary>
    ''' No explicit values are given, so eNormal is 0 and is what an unset field holds.
    ''' </summary>
    Public Enum enumDeviceMode
        eNormal               'default device resolutions
        eSmallDevice          'Smaller devices - will adjust to their resolutions
        ePortrait             'Portrait mode
    End Enum

    Public CommandLineArgs() As String = Nothing

    ''' <summary>
    ''' State of this till process that any thread may read.
    ''' </summary>
    Public Class cCurrentServer
        ''' <summary>
        ''' Set when Windows asks to end the session or the till begins to exit; never cleared.
        ''' </summary>
        Public SystemShuttingDown As Boolean
    End Class

    Public CurrentServer As New cCurrentServer


    ''' <summary>
    ''' Tracks whether one network link is up and, if not, since when.
    ''' </summary>
    Public Class cCommsCheck
        Private m_bCommsOK As Boolean
        Private m_bResetDownTime As Boolean
        'Use this to record how long comms is down (cleared when comms works).
        Private m_dtCommsDownTime As Date
        ''' <summary>
        ''' Counts from the last change from up to down. If the link has never gone down, the stamp
        ''' is still the Date default, so the result is very large.
        ''' </summary>
        Public ReadOnly Property DownTimeMins() As Double
            Get
                Dim dTimeSpan As TimeSpan
                Dim dMins As Double = 0

                Try
                    dTimeSpan = Date.Now - m_dtCommsDownTime
                    dMins = dTimeSpan.TotalMinutes
                Catch ex As Exception
                    dMins = 0
                End Try

                Return dMins
            End Get
        End Property

        Public Property CommsOK() As Boolean
            Get
                'If we're allowed to reset the downtime and the down time is more than 10mins, reset the downtime.
                If m_bResetDownTime AndAlso (m_bCommsOK = False) AndAlso Date.Now > m_dtCommsDownTime.AddMinutes(10) Then
                    m_bCommsOK = True
                End If
                Return m_bCommsOK
            End Get
            Set(ByVal value As Boolean)
                'Track when the comms went down first time (used for email about downtime)
                If m_bCommsOK <> value Then
                    m_bCommsOK = value
                    If m_bCommsOK = False Then
                        m_dtCommsDownTime = Date.Now
                    End If
                End If
            End Set
        End Property


        Public Sub New(ByVal bResetDownTime As Boolean)

            'Set up the comms check object

            'Reset downtime?
            m_bResetDownTime = bResetDownTime

            'Comms ok.
            m_bCommsOK = True

        End Sub

    End Class

    ''' <summary>
    ''' Each call builds a new main form. The tracker keeps it as its Enforcer, and the first
    ''' instance runs that same form.
    ''' </summary>
    Private Function GetSingleInstanceEnforcer() As ISingleInstanceEnforcer

        Return New frmBase

    End Function
    ''' <summary>
    ''' Used as the single-instance key. Returns empty text if the module name cannot be read.
    ''' </summary>
    Private Function AssemblyName() As String
        Dim szName As String = ""

        Try
            szName = Assembly.GetCallingAssembly().ManifestModule.Name
            If szName IsNot Nothing Then
                szName = Path.GetFileNameWithoutExtension(szName)
            End If
        Catch ex As Exception

        End Try

        Return szName
    End Function

    ''' <summary>
    ''' Windows Forms needs the main thread to be single-threaded apartment.
    ''' </summary>
    <STAThread()>
    Sub Main()
        Dim objTrack As SingleInstanceTracker = Nothing

        ' Start-up goes ahead only when at most one window is counted. Otherwise Main returns and
        ' nothing runs.
        If cSendMessage.WindowOpenCount() <= 1 Then
            Dim iCount As Integer

            ' Tracker creation can fail briefly, so it is retried up to 5 times with 400 ms
            ' pauses, about 2 seconds in all.
            For iCount = 1 To 5

                Try
                    objTrack = New SingleInstanceTracker(AssemblyName(), New SingleInstanceEnforcerRetriever(AddressOf GetSingleInstanceEnforcer))
                Catch ex As Exception
                    objTrack = Nothing
                End Try

                If objTrack IsNot Nothing Then Exit For

                Thread.Sleep(400)
            Next

            ' If no tracker could be made, the till still starts, using the form's default
            ' instance and no single-instance check.
            If objTrack Is Nothing Then
                UnhandledExceptionManager.KillAppOnException = False
                UnhandledExceptionManager.AddHandler(False)
                sw.Application.Run(frmBase)
            End If

            If objTrack IsNot Nothing Then
                ' At this point we know if this is the first instance or not. 
                ' Get the first instance window if it is not this instance... 

                Try

                    If objTrack.IsFirstInstance Then

                        ' If it is the first instace, execute normally. 
                        UnhandledExceptionManager.KillAppOnException = False
                        ' The handler is installed before Application.Run, so it covers the whole
                        ' message loop.
                        UnhandledExceptionManager.AddHandler(False)
                        sw.Application.Run(CType(objTrack.Enforcer, frmBase))
                    Else

                        ' If it is not the first instace, send arguments to first instance... 
                        objTrack.SendMessageToFirstInstance("Hello first instance! this is the new instance!" & vbLf & "I will now terminate if you don't mind...")

                        'This instance ends here... 
                    End If
                Catch ex As SingleInstancingException
                    ' Do we care? This usually just happens when trying to send a message to the first instance but it is busy (doing other syncronous message stuff) OR blocked OR has not registered to receive a message. This is where the calling instance determines if it cares, retries etc... At this stage, it is out of scope...
                Finally

                End Try

                ' Dispose the tracker... Note - don't dispose until the end as this removes the window... 
                If objTrack IsNot Nothing Then
                    ' Errors here are ignored because the process is ending anyway.
                    Try
                        objTrack.Dispose()

                    Catch ex As Exception
                    End Try
                End If

            End If
        End If
    End Sub

End Module
